// Stand-in for ArcObjects ESRI.ArcGIS.Carto map-level types (a map or data frame, its view and its
// graphics), see README.md. The layer types are in the layer files of this project.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public interface IMap
    {
        string Name { get; set; }
        void AddLayer(ILayer layer);
        void ClearSelection();
        // Stand-in members (the ApFramework9 stand-in walks the map's layers and tables).
        int LayerCount { get; }
        ILayer Layer(int index);
        int StandaloneTableCount { get; }
        ITable StandaloneTable(int index);
        void AddTable(ITable table);
    }

    public interface IMaps
    {
        int Count { get; }
        IMap Item(int index);
    }

    public interface IActiveView
    {
        IEnvelope Extent { get; set; }
        void Refresh();
        IGraphicsContainer GraphicsContainer { get; }
    }

    public interface IGraphicsContainer
    {
        void Reset();
        IElement Next();
        void DeleteElement(IElement element);
        /// <summary>Stand-in: adds an element on top of the others.</summary>
        void AddElement(IElement element);
    }

    public interface IElement { }

    public interface IElementProperties
    {
        string Name { get; set; }
    }

    /// <summary>A plain named graphic element.</summary>
    public class ElementClass : IElement, IElementProperties
    {
        public string Name { get; set; }
    }

    // Named only in 002 signatures.
    public interface ILineElement { }
    public interface IMarkerElement { }
    public interface IPolygonElement { }

    public enum esriSelectionResultEnum
    {
        esriSelectionResultAdd = 1
    }

    /// <summary>A map (data frame): layers (index 0 on top), standalone tables, the visible extent and graphics.</summary>
    public class Map : IMap, IActiveView
    {
        private readonly List<ILayer> layers = new List<ILayer>();
        private readonly List<ITable> tables = new List<ITable>();
        private readonly ElementList graphics = new ElementList();
        private IEnvelope extent;

        /// <summary>Stand-in: raised by IActiveView.Refresh.</summary>
        public event EventHandler Refreshed;

        public string Name { get; set; }

        public int LayerCount { get { return layers.Count; } }

        public ILayer Layer(int index) { return layers[index]; }

        public int StandaloneTableCount { get { return tables.Count; } }

        public ITable StandaloneTable(int index) { return tables[index]; }

        /// <summary>Adds the layer on top, as ArcMap does.</summary>
        public void AddLayer(ILayer layer)
        {
            if (layer == null)
                throw new ArgumentNullException("layer");
            layers.Insert(0, layer);
        }

        public void AddTable(ITable table)
        {
            if (table == null)
                throw new ArgumentNullException("table");
            tables.Add(table);
        }

        public void ClearSelection()
        {
            foreach (ILayer layer in layers)
            {
                IFeatureSelection selection = layer as IFeatureSelection;
                if (selection != null)
                    selection.Clear();
            }
        }

        public IEnvelope Extent
        {
            get { return extent; }
            set { extent = value; }
        }

        public void Refresh()
        {
            EventHandler handler = Refreshed;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }

        public IGraphicsContainer GraphicsContainer { get { return graphics; } }

        /// <summary>Full Extent: the union of the extents of all layers; unchanged when no layer has one.</summary>
        internal void ZoomToFullExtent()
        {
            IEnvelope union = null;
            foreach (ILayer layer in layers)
            {
                IGeoDataset geo = layer as IGeoDataset;
                if (geo != null)
                    union = Union(union, geo.Extent);
            }
            if (union != null)
                extent = union;
        }

        /// <summary>Zoom To Selected Features: the union of the envelopes of the selected features
        /// of the feature layers; unchanged when nothing is selected.</summary>
        internal void ZoomToSelectedFeatures()
        {
            IEnvelope union = null;
            foreach (ILayer layer in layers)
            {
                IFeatureSelection selection = layer as IFeatureSelection;
                if (selection == null || selection.SelectionSet == null)
                    continue;
                ICursor cursor;
                selection.SelectionSet.Search(null, false, out cursor);
                if (cursor == null)
                    continue;
                for (IRow row = cursor.NextRow(); row != null; row = cursor.NextRow())
                {
                    IFeature feature = row as IFeature;
                    if (feature != null && feature.Shape != null)
                        union = Union(union, feature.Shape.Envelope);
                }
            }
            if (union != null)
                extent = union;
        }

        /// <summary>Adds env to the union so far, never changing env itself.</summary>
        private static IEnvelope Union(IEnvelope union, IEnvelope env)
        {
            if (env == null || env.IsEmpty)
                return union;
            if (union == null)
                return (IEnvelope)((ESRI.ArcGIS.esriSystem.IClone)env).Clone();
            union.Union(env);
            return union;
        }

        /// <summary>Elements in drawing order; Next walks them from the first after Reset.</summary>
        private class ElementList : IGraphicsContainer
        {
            private readonly List<IElement> elements = new List<IElement>();
            private int next;

            public void Reset() { next = 0; }

            public IElement Next()
            {
                return next < elements.Count ? elements[next++] : null;
            }

            public void DeleteElement(IElement element)
            {
                int index = elements.IndexOf(element);
                if (index < 0)
                    throw new ArgumentException("The element is not in this graphics container.", "element");
                elements.RemoveAt(index);
                if (index < next)
                    next--;
            }

            public void AddElement(IElement element)
            {
                if (element == null)
                    throw new ArgumentNullException("element");
                elements.Add(element);
            }
        }
    }
}
