// Stand-in for ArcObjects ESRI.ArcGIS.Catalog: GxLayerClass reads a layer file (.lyr), see README.md.
// A real .lyr is ESRI's binary format, which nothing here reads; the stand-in reads this XML form instead:
//
//   <Layer displayField="NAME" displayAnnotation="true">
//     <Renderer type="UniqueValue" fields="TYPE,CLASS"/>   type: "UniqueValue" or "Simple"; fields comma separated
//     <LabelClass class="Default" expression="[NAME]" where="" symbol="Arial 8"/>   one or more; the first
//                                                   is label class 0; symbol is kept as text (the Symbol object)
//   </Layer>
//
// Every element and attribute is optional (defaults: no display field, annotation off, simple renderer,
// one label class with empty expression and where clause). Layer returns a FeatureLayerClass without a
// feature class that carries these properties.
using System;
using System.Linq;
using System.Xml;
using ESRI.ArcGIS.Carto;

namespace ESRI.ArcGIS.Catalog
{
    public interface IGxFile { string Path { get; set; } }
    public interface IGxLayer { ILayer Layer { get; } }

    public class GxLayerClass : IGxLayer, IGxFile
    {
        string path;
        FeatureLayerClass layer;

        /// <summary>Setting the path reads the layer file; an unreadable file throws.</summary>
        public string Path
        {
            get => path;
            set { layer = Read(ESRI.ArcGIS.Geodatabase.FileWorkspace.Native(value)); path = value; }
        }

        public ILayer Layer => layer;

        static FeatureLayerClass Read(string file)
        {
            var doc = new XmlDocument();
            doc.Load(file);
            var root = doc.DocumentElement;
            if (root == null || root.Name != "Layer") throw new FormatException("Not a layer file: " + file);
            var fl = new FeatureLayerClass
            {
                DisplayField = root.GetAttribute("displayField"),
                DisplayAnnotation = string.Equals(root.GetAttribute("displayAnnotation"), "true", StringComparison.OrdinalIgnoreCase)
            };
            if (root.SelectSingleNode("Renderer") is XmlElement r && string.Equals(r.GetAttribute("type"), "UniqueValue", StringComparison.OrdinalIgnoreCase))
            {
                var uvr = new UniqueValueRendererClass();
                uvr.Fields.AddRange(r.GetAttribute("fields").Split(',').Select(f => f.Trim()).Where(f => f != ""));
                fl.Renderer = uvr;
            }
            var labels = root.SelectNodes("LabelClass").Cast<XmlElement>().ToList();
            if (labels.Count > 0)
            {
                var coll = (AnnotateLayerPropertiesCollectionClass)fl.AnnotationProperties;
                coll.Items.Clear();
                foreach (var l in labels)
                    coll.Items.Add(new LabelEngineLayerPropertiesClass
                    {
                        Class = l.HasAttribute("class") ? l.GetAttribute("class") : "Default",
                        Expression = l.GetAttribute("expression"),
                        WhereClause = l.GetAttribute("where"),
                        Symbol = l.HasAttribute("symbol") ? l.GetAttribute("symbol") : null
                    });
            }
            return fl;
        }
    }
}
