// Stand-in for the layer types of ArcObjects ESRI.ArcGIS.Carto: feature and raster layers, selections,
// renderers (simple, unique value) and label classes, see README.md.
using System;
using System.Collections.Generic;
using System.Linq;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public interface ILayer { string Name { get; set; } bool Valid { get; } }
    public interface IFeatureLayer : ILayer { IFeatureClass FeatureClass { get; set; } }
    public interface IGeoFeatureLayer : IFeatureLayer
    {
        IFeatureRenderer Renderer { get; set; }
        IAnnotateLayerPropertiesCollection AnnotationProperties { get; }
        string DisplayField { get; set; }
        bool DisplayAnnotation { get; set; }
    }
    /// <summary>The coclass name (a TypeOf target).</summary>
    public interface FeatureLayer : IGeoFeatureLayer { }
    public interface IFeatureSelection
    {
        ISelectionSet SelectionSet { get; }
        IColor SelectionColor { get; set; }
        void Clear();
        /// <summary>Stand-in: selects the features with these object ids (added to the selection).</summary>
        void SelectFeatures(IEnumerable<int> oids);
    }
    public interface IRasterLayer : ILayer { void CreateFromDataset(IRasterDataset rasterDataset); }
    public interface IFeatureRenderer { }
    public interface IUniqueValueRenderer : IFeatureRenderer { int FieldCount { get; } string Field(int index); }
    /// <summary>The coclass name (a TypeOf target).</summary>
    public interface UniqueValueRenderer : IUniqueValueRenderer { }
    public interface IAnnotateLayerProperties { string Class { get; set; } string WhereClause { get; set; } }
    public interface ILabelEngineLayerProperties { string Expression { get; set; } object Symbol { get; set; } }
    public interface IAnnotateLayerPropertiesCollection
    {
        void QueryItem(int index, out IAnnotateLayerProperties properties, out object placedElements, out object unplacedElements);
    }

    /// <summary>The simple renderer (one symbol for all features).</summary>
    public class SimpleRendererClass : IFeatureRenderer { }

    public class UniqueValueRendererClass : UniqueValueRenderer
    {
        internal readonly List<string> Fields = new List<string>();
        public int FieldCount => Fields.Count;
        public string Field(int index) => Fields[index];
    }

    /// <summary>A label class: annotation class name, where clause, label expression and text symbol.</summary>
    public class LabelEngineLayerPropertiesClass : IAnnotateLayerProperties, ILabelEngineLayerProperties
    {
        public string Class { get; set; } = "Default";
        public string WhereClause { get; set; } = "";
        public string Expression { get; set; } = "";
        public object Symbol { get; set; }
    }

    public class AnnotateLayerPropertiesCollectionClass : IAnnotateLayerPropertiesCollection
    {
        internal readonly List<IAnnotateLayerProperties> Items = new List<IAnnotateLayerProperties>();
        public void QueryItem(int index, out IAnnotateLayerProperties properties, out object placed, out object unplaced)
        {
            properties = Items[index]; placed = null; unplaced = null;
        }
    }

    /// <summary>A feature layer over a feature class, with its selection (kept as object ids).</summary>
    public class FeatureLayerClass : FeatureLayer, IFeatureSelection, IGeoDataset
    {
        readonly SortedSet<int> selected = new SortedSet<int>();
        IFeatureClass featureClass;
        string name;

        public FeatureLayerClass()
        {
            var ann = new AnnotateLayerPropertiesCollectionClass();
            ann.Items.Add(new LabelEngineLayerPropertiesClass());
            AnnotationProperties = ann;
        }
        /// <summary>Defaults to the feature class's name, as when a layer is created from a class.</summary>
        public string Name { get => name ?? (featureClass as IDataset)?.Name ?? ""; set => name = value; }
        public bool Valid => featureClass != null;
        public IFeatureClass FeatureClass { get => featureClass; set { featureClass = value; selected.Clear(); } }
        public IFeatureRenderer Renderer { get; set; } = new SimpleRendererClass();
        public IAnnotateLayerPropertiesCollection AnnotationProperties { get; }
        public string DisplayField { get; set; } = "";
        public bool DisplayAnnotation { get; set; }

        public IColor SelectionColor { get; set; }
        public ISelectionSet SelectionSet => featureClass is TableData t ? new SelectionSetClass(t, selected.ToList()) : null;
        public void Clear() => selected.Clear();
        public void SelectFeatures(IEnumerable<int> oids) { foreach (int o in oids) selected.Add(o); }

        public IEnvelope Extent => (featureClass as IGeoDataset)?.Extent ?? new EnvelopeClass();
        public ISpatialReference SpatialReference => (featureClass as IGeoDataset)?.SpatialReference;
    }

    /// <summary>A raster layer over a raster dataset; as IDataset it gives that dataset's name and workspace.</summary>
    public class RasterLayerClass : IRasterLayer, IGeoDataset, IDataset
    {
        IRasterDataset dataset;
        string name;
        public void CreateFromDataset(IRasterDataset rasterDataset) => dataset = rasterDataset ?? throw new ArgumentNullException(nameof(rasterDataset));
        public string Name { get => name ?? (dataset as IDataset)?.Name ?? ""; set => name = value; }
        public bool Valid => dataset != null;
        public IEnvelope Extent => (dataset as IGeoDataset)?.Extent ?? new EnvelopeClass();
        public ISpatialReference SpatialReference => (dataset as IGeoDataset)?.SpatialReference;
        string IDataset.Name => (dataset as IDataset)?.Name;
        IWorkspace IDataset.Workspace => (dataset as IDataset)?.Workspace;
        void IDataset.Delete() => (dataset as IDataset)?.Delete();
    }
}
