// Stand-in for the ApFramework9 COM server's collection classes: dCollection, ApLayers/ApLayer,
// ApFields/ApField and ApError, managed so that VB's `New` (through the interfaces' CoClass attributes)
// can create them; see README.md. Members the interop interfaces carry but nobody calls throw.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using MSXML2;

namespace ApFramework9
{
    /// <summary>An ordered collection of values under keys (compared ignoring case, as VBA does).</summary>
    public class dCollectionStandIn : dCollection
    {
        readonly List<string> keys = new List<string>();
        readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        /// <summary>False when the key is already there.</summary>
        public bool Add(ref object objNewMember, ref string sKey)
        {
            string key = sKey ?? "";
            if (values.ContainsKey(key)) return false;
            keys.Add(key);
            values[key] = objNewMember;
            return true;
        }

        internal void Put(string key, object value) { object v = value; Add(ref v, ref key); }

        public object GetValue(ref string sKey)
        {
            object v;
            return sKey != null && values.TryGetValue(sKey, out v) ? v : null;
        }

        /// <summary>The value as text; "" when the key is missing.</summary>
        public object GetValueString(ref string sKey) => Convert.ToString(GetValue(ref sKey), CultureInfo.InvariantCulture) ?? "";

        public VBA.Collection ReturnKeys()
        {
            var c = new VBA.Collection();
            foreach (string k in keys) c.Add(k);
            return c;
        }

        public IEnumerator GetEnumerator() { foreach (string k in keys) yield return values[k]; }

        /// <summary>Parses "KEY=VALUE;KEY=VALUE" (for ApLayer and ApField GetAdditionalParams).</summary>
        internal static dCollection Parse(string text, string pairSep, string keyValueSep)
        {
            var c = new dCollectionStandIn();
            if (string.IsNullOrEmpty(pairSep)) pairSep = ";";
            if (string.IsNullOrEmpty(keyValueSep)) keyValueSep = "=";
            foreach (string pair in (text ?? "").Split(new[] { pairSep }, StringSplitOptions.RemoveEmptyEntries))
            {
                int i = pair.IndexOf(keyValueSep, StringComparison.Ordinal);
                if (i < 0) c.Put(pair.Trim(), "");
                else c.Put(pair.Substring(0, i).Trim(), pair.Substring(i + keyValueSep.Length).Trim());
            }
            return c;
        }
    }

    public class ApErrorClass : ApError
    {
        public ApErrorClass() : this("") { }
        internal ApErrorClass(string description) { Description = description; }
        public string Description { get; }
    }

    /// <summary>A keyed collection of ApLayer, in the order of adding.</summary>
    public class ApLayersStandIn : ApLayers
    {
        readonly List<ApLayer> layers = new List<ApLayer>();
        readonly HashSet<string> keys = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Adds under sKey (the TagName when none); False when the key is taken.</summary>
        public bool Add(ref ApLayer oApLayer, ref string sKey)
        {
            if (oApLayer == null) return false;
            string key = string.IsNullOrEmpty(sKey) ? oApLayer.TagName : sKey;
            if (!keys.Add(key ?? "")) return false;
            layers.Add(oApLayer);
            return true;
        }

        internal void Add(ApLayer layer) { string key = layer.TagName; Add(ref layer, ref key); }

        public int Count => layers.Count;
        public IEnumerator GetEnumerator() => layers.GetEnumerator();

        public ApLayer Create(ref string TagName, ref bool ForInput, ref ApLayerType LayerType, ref ApLayerCreation CanCreate,
            ref ApFields Fields, ref esriGeometryType ShapeType, ref esriFeatureType FeatureType, ref bool AllowNull,
            ref string Name, ref string Desc, ref string Alias, ref string SubTypeName, ref ApHas hasZ, ref ApHas hasM,
            ref string strLayerKey, ref bool AllowNullWhenExistIn)
        {
            return new ApLayerStandIn
            {
                TagName = TagName ?? "", ForInput = ForInput, LayerType = LayerType, CanCreate = CanCreate,
                Fields = Fields ?? new ApFieldsClass(), ShapeType = ShapeType, Name = Name ?? "", Desc = Desc ?? "",
                Alias = Alias ?? ""
            };
        }

        /// <summary>The layers as an XML element ApLayers, as the configuration holds them.</summary>
        public string toString(ref string LeadingSpaces)
        {
            var doc = new XmlDocument();
            XmlElement e = doc.CreateElement("ApLayers");
            foreach (ApLayerStandIn l in layers) e.AppendChild(l.ToXml(doc));
            return Indented(e, LeadingSpaces);
        }

        internal static string Indented(XmlNode node, string leading)
        {
            var sb = new System.Text.StringBuilder();
            using (var w = XmlWriter.Create(sb, new XmlWriterSettings { Indent = true, OmitXmlDeclaration = true, IndentChars = "  ", NewLineChars = "\n" }))
                node.WriteTo(w);
            return (leading ?? "") + sb.ToString().Replace("\n", "\n" + (leading ?? ""));
        }
    }

    /// <summary>A configured layer, read from an ApLayer element of the configuration or made by Create.</summary>
    public class ApLayerStandIn : ApLayer
    {
        public string TagName { get; internal set; } = "";
        public string Name { get; internal set; } = "";
        public string Alias { get; internal set; } = "";
        public string Desc { get; internal set; } = "";
        public ApLayerType LayerType { get; internal set; }
        public esriGeometryType ShapeType { get; internal set; } = esriGeometryType.esriGeometryPoint;
        public bool ForInput { get; set; }
        public string AdditionalParams { get; set; } = "";
        public ILayer pLayer { get; set; }
        public ITable pTable { get; internal set; }
        internal ApFields Fields = new ApFieldsClass();
        internal ApLayerCreation CanCreate;

        ApFields ApLayer.Fields => Fields;
        public ApFields get_Fields() => Fields;
        public void set_Fields(object p0) => Fields = (ApFields)p0;
        public ApLayerCreation get_CanCreate() => CanCreate;
        public void set_CanCreate(ref ApLayerCreation p0) => CanCreate = p0;

        public dCollection GetAdditionalParams(ref string sParams, ref string ParameterSep, ref string KeyValueSep, ref bool bRecalculate) =>
            dCollectionStandIn.Parse(string.IsNullOrEmpty(sParams) ? AdditionalParams : sParams, ParameterSep, KeyValueSep);

        public string toString(ref string LeadingSpaces) => ApLayersStandIn.Indented(ToXml(new XmlDocument()), LeadingSpaces);

        static bool Has(string a, string b) => !string.IsNullOrEmpty(a) && string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

        /// <summary>Whether a map layer is of this layer's type.</summary>
        internal bool Fits(ILayer layer)
        {
            switch (LayerType)
            {
                case ApLayerType.FeatureLayer:
                case ApLayerType.FeatureLayerOrTable: return layer is IFeatureLayer;
                case ApLayerType.RasterLayer:
                case ApLayerType.RasterLayerOrTable: return layer is IRasterLayer;
                case ApLayerType.AnyLayer: return true;
                default: return false;
            }
        }

        internal bool TakesTables => LayerType == ApLayerType.TableLayer || LayerType == ApLayerType.FeatureLayerOrTable
                                     || LayerType == ApLayerType.RasterLayerOrTable || LayerType == ApLayerType.AnyLayer;

        /// <summary>
        /// Looks for this layer in the map: a layer of its type whose name or dataset name is the value of
        /// ByName ("Name" or "Alias"), or, with bTable, a standalone table of that name. Sets pLayer/pTable.
        /// </summary>
        public bool FindpLayerInMap(ref IMap pMap, ref ApUtilsGen pUtils, ref string ByName, ref bool bTable)
        {
            string name = string.Equals(ByName, "Alias", StringComparison.OrdinalIgnoreCase) ? Alias : Name;
            if (string.IsNullOrEmpty(name) || pMap == null) return false;
            if (bTable)
            {
                for (int i = 0; i < pMap.StandaloneTableCount; i++)
                    if (Has(name, (pMap.StandaloneTable(i) as IDataset)?.Name)) { pTable = pMap.StandaloneTable(i); pLayer = null; return true; }
                return false;
            }
            object caseSensitive = false;
            ILayer found = pUtils.GetpLayerByName(ref pMap, name, ref caseSensitive);
            if (found == null || !Fits(found)) found = pUtils.GetpLayerByDatasetName(ref pMap, ref name, "");
            if (found == null || !Fits(found)) return false;
            pLayer = found;
            pTable = null;
            return true;
        }

        /// <summary>The layers and standalone tables of the map that are of this layer's type, as ApLayers named after them.</summary>
        public ApLayers FindCandidateLayersInMap(ref IMap pMap)
        {
            var found = new ApLayersStandIn();
            for (int i = 0; i < pMap.LayerCount; i++)
            {
                ILayer l = pMap.Layer(i);
                if (Fits(l)) found.Add(Candidate(l.Name, l, null));
            }
            if (TakesTables)
                for (int i = 0; i < pMap.StandaloneTableCount; i++)
                {
                    ITable t = pMap.StandaloneTable(i);
                    found.Add(Candidate((t as IDataset)?.Name ?? "", null, t));
                }
            return found;
        }

        ApLayerStandIn Candidate(string name, ILayer layer, ITable table) => new ApLayerStandIn
        {
            TagName = (layer != null ? "Layer " : "Table ") + name, Name = name, Alias = name, Desc = Desc,
            LayerType = LayerType, pLayer = layer, pTable = table
        };

        /// <summary>Takes the matched map layer or table of a candidate.</summary>
        internal void Take(ApLayer candidate) { pLayer = candidate.pLayer; pTable = candidate.pTable; }

        internal static ApLayerStandIn FromXml(XmlElement e)
        {
            var l = new ApLayerStandIn
            {
                TagName = e.GetAttribute("TagName"), Name = e.GetAttribute("Name"), Alias = e.GetAttribute("Alias"),
                Desc = e.GetAttribute("Desc"), AdditionalParams = e.GetAttribute("AdditionalParams"),
                LayerType = Parse(e, "LayerType", ApLayerType.FeatureLayer),
                ShapeType = Parse(e, "ShapeType", esriGeometryType.esriGeometryPoint),
                CanCreate = Parse(e, "CanCreate", ApLayerCreation.E_CanNotCreate),
                ForInput = e.GetAttribute("ForInput") == "1" || string.Equals(e.GetAttribute("ForInput"), "true", StringComparison.OrdinalIgnoreCase)
            };
            var fields = new ApFieldsClass();
            if (e["ApFields"] != null)
                foreach (XmlNode n in e["ApFields"].ChildNodes)
                    if (n is XmlElement f) fields.Add(ApFieldClass.FromXml(f));
            l.Fields = fields;
            return l;
        }

        internal static T Parse<T>(XmlElement e, string attr, T fallback) where T : struct
        {
            T v;
            return Enum.TryParse(e.GetAttribute(attr), true, out v) ? v : fallback;
        }

        internal XmlElement ToXml(XmlDocument doc)
        {
            XmlElement e = doc.CreateElement("ApLayer");
            e.SetAttribute("TagName", TagName);
            e.SetAttribute("Name", Name);
            e.SetAttribute("Alias", Alias);
            e.SetAttribute("Desc", Desc);
            e.SetAttribute("LayerType", LayerType.ToString());
            e.SetAttribute("ShapeType", ShapeType.ToString());
            e.SetAttribute("CanCreate", CanCreate.ToString());
            e.SetAttribute("ForInput", ForInput ? "1" : "0");
            if (AdditionalParams != "") e.SetAttribute("AdditionalParams", AdditionalParams);
            if (pLayer != null) e.SetAttribute("MapLayer", pLayer.Name);
            if (pTable != null) e.SetAttribute("MapTable", (pTable as IDataset)?.Name ?? "");
            XmlElement fields = doc.CreateElement("ApFields");
            foreach (ApFieldClass f in Fields) fields.AppendChild(f.ToXml(doc));
            e.AppendChild(fields);
            return e;
        }

        internal static Exception Unused() => new NotSupportedException("Not used by IxtaZa; the ApFramework9 stand-in does not provide it.");
        short _ApLayer.Save2XML(ref ApXmlMgr oXMLMgr) => throw Unused();
        IXMLDOMNode _ApLayer.AsXmlNode() => throw Unused();
        IXMLDOMNode _ApLayer.UpdateNode() => throw Unused();
        bool _ApLayer.SetTagValue(string sKey, string sValue) => throw Unused();
        string _ApLayer.GetTagValue(ref string sKey) => throw Unused();
    }

    /// <summary>A keyed collection of ApField, in the order of adding.</summary>
    public class ApFieldsClass : ApFields
    {
        readonly List<ApField> fields = new List<ApField>();

        /// <summary>Adds under sKey (the TagName when none); False when the key is taken.</summary>
        public bool Add(ref ApField oApField, ref string sKey)
        {
            if (oApField == null) return false;
            string key = string.IsNullOrEmpty(sKey) ? oApField.TagName : sKey;
            if (fields.Exists(f => string.Equals(f.TagName, key, StringComparison.OrdinalIgnoreCase))) return false;
            fields.Add(oApField);
            return true;
        }

        internal void Add(ApField field) { string key = field.TagName; Add(ref field, ref key); }

        public int Count => fields.Count;
        public IEnumerator GetEnumerator() => fields.GetEnumerator();

        public ApField GetApFieldByTagName(ref string sTagName)
        {
            string tag = sTagName;
            return fields.Find(f => string.Equals(f.TagName, tag, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>A new field (not added); Alias defaults to Name, Name to TagName.</summary>
        public ApField Create(ref string TagName, ref ApFieldMustExist MustExist, ref esriFieldType FieldType, ref string Name,
            ref string Desc, ref short FieldWidth, ref short Decimals, ref string Alias, ref short AllowNull)
        {
            string name = string.IsNullOrEmpty(Name) ? TagName ?? "" : Name;
            return new ApFieldClass
            {
                TagName = TagName ?? "", MustExist = MustExist, FieldType = FieldType, Name = name, Desc = Desc ?? "",
                Alias = string.IsNullOrEmpty(Alias) ? name : Alias, AllowNull = AllowNull
            };
        }

        static Exception Unused() => ApLayerStandIn.Unused();
        void _ApFields.Remove(ref object vntIndexKey) => throw Unused();
        ApField _ApFields.GetApFieldByName(ref string sName) => throw Unused();
        VBA.Collection _ApFields.GetApFieldsByName(ref string sName) => throw Unused();
        ApField _ApFields.GetApFieldByAlias(ref string sAlias) => throw Unused();
        VBA.Collection _ApFields.GetApFieldsByAlias(ref string sAlias) => throw Unused();
        VBA.Collection _ApFields.GetApFieldsByTagName(ref string sTagName) => throw Unused();
        VBA.Collection _ApFields.GetApFieldsByDesc(ref string sDesc) => throw Unused();
        ApField _ApFields.GetApFieldByDesc(ref string sDesc) => throw Unused();
        VBA.Collection _ApFields.GetTagNames() => throw Unused();
        VBA.Collection _ApFields.GetNames() => throw Unused();
        VBA.Collection _ApFields.GetDescs() => throw Unused();
        VBA.Collection _ApFields.GetAliases() => throw Unused();
        string _ApFields.toString() => throw Unused();
        short _ApFields.UpdateFieldsIndex(ref IFeatureClass pFeatureClass) => throw Unused();
        short _ApFields.UpdateFieldsIndex2(ref ITable pTable) => throw Unused();
        short _ApFields.GetValues(ref IRow pRow) => throw Unused();
    }

    /// <summary>A configured field: an ApField element of the configuration, or made by ApFields.Create.</summary>
    public class ApFieldClass : ApField
    {
        public string TagName { get; internal set; } = "";
        public string Name { get; internal set; } = "";
        public string Alias { get; internal set; } = "";
        internal string Desc { get; set; } = "";
        internal esriFieldType FieldType { get; set; } = esriFieldType.esriFieldTypeString;
        internal short AllowNull = 1;
        public ApFieldMustExist MustExist { get; set; }
        public bool Required { get; set; }
        public object Value { get; set; }
        public int index { get; set; } = -1;
        public string AdditionalParams { get; set; } = "";

        public short get_AllowNull() => AllowNull;
        public void set_AllowNull(ref short p0) => AllowNull = p0;

        public dCollection GetAdditionalParams(ref string sParams, ref string ParameterSep, ref string KeyValueSep, ref bool bRecalculate) =>
            dCollectionStandIn.Parse(string.IsNullOrEmpty(sParams) ? AdditionalParams : sParams, ParameterSep, KeyValueSep);

        public string toString(ref string LeadingSpaces) => ApLayersStandIn.Indented(ToXml(new XmlDocument()), LeadingSpaces);

        IXMLDOMNode _ApField.UpdateNode() => throw ApLayerStandIn.Unused();

        internal static ApFieldClass FromXml(XmlElement e)
        {
            string name = e.GetAttribute("Name") == "" ? e.GetAttribute("TagName") : e.GetAttribute("Name");
            return new ApFieldClass
            {
                TagName = e.GetAttribute("TagName"), Name = name, Alias = e.GetAttribute("Alias") == "" ? name : e.GetAttribute("Alias"),
                Desc = e.GetAttribute("Desc"), AdditionalParams = e.GetAttribute("AdditionalParams"),
                MustExist = ApLayerStandIn.Parse(e, "MustExist", ApFieldMustExist.K_FALSE),
                FieldType = ApLayerStandIn.Parse(e, "FieldType", esriFieldType.esriFieldTypeString),
                Required = e.GetAttribute("Required") == "1",
                Value = e.HasAttribute("Value") ? e.GetAttribute("Value") : null
            };
        }

        internal XmlElement ToXml(XmlDocument doc)
        {
            XmlElement e = doc.CreateElement("ApField");
            e.SetAttribute("TagName", TagName);
            e.SetAttribute("Name", Name);
            e.SetAttribute("Alias", Alias);
            e.SetAttribute("MustExist", MustExist.ToString());
            e.SetAttribute("FieldType", FieldType.ToString());
            e.SetAttribute("Required", Required ? "1" : "0");
            if (AdditionalParams != "") e.SetAttribute("AdditionalParams", AdditionalParams);
            if (Value != null) e.SetAttribute("Value", Convert.ToString(Value, CultureInfo.InvariantCulture));
            return e;
        }
    }
}
