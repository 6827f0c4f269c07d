// Stand-in for ArcObjects ESRI.ArcGIS.Geodatabase over shapefiles and dBASE files: the workspaces, tables,
// feature classes, fields, rows, cursors and selection sets behind the interfaces of Geodatabase.cs,
// see README.md. A dataset is read into memory when it is opened (NetTopologySuite.IO.Esri.Shapefile).
// Object ids are record numbers from 0; the OID field ("FID" for shapefiles, "OID" for dBASE tables) is
// field 0, Shape is field 1 of a feature class, then the dBASE fields.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf;
using NetTopologySuite.IO.Esri.Shapefiles.Readers;
using Nts = NetTopologySuite.Geometries;

namespace ESRI.ArcGIS.Geodatabase
{
    /// <summary>A folder of shapefiles and dBASE tables (one instance per folder, as ArcObjects keeps them),
    /// with its domains held in memory.</summary>
    internal class FileWorkspace : IWorkspace, IFeatureWorkspace, IWorkspaceDomains, IDataset
    {
        static readonly Dictionary<string, FileWorkspace> Open = new Dictionary<string, FileWorkspace>(StringComparer.OrdinalIgnoreCase);
        internal readonly Dictionary<string, TableData> Datasets = new Dictionary<string, TableData>(StringComparer.OrdinalIgnoreCase);
        readonly List<IDomain> domains = new List<IDomain>();

        protected FileWorkspace(string folder) { PathName = folder; Dir = Native(folder); }
        internal readonly string Dir;   // PathName with the platform's separators
        /// <summary>On Unix, backslashes (the callers join paths with them) become slashes.</summary>
        internal static string Native(string path) => System.IO.Path.DirectorySeparatorChar == '/' ? path?.Replace('\\', '/') : path;

        internal static T Get<T>(string folder, Func<string, T> create) where T : FileWorkspace
        {
            if (string.IsNullOrEmpty(folder) || !Directory.Exists(Native(folder)))
                throw new COMException("The workspace folder does not exist: " + folder, unchecked((int)0x80040228));
            string key = typeof(T).Name + "|" + Path.GetFullPath(Native(folder)).TrimEnd('/', '\\');
            lock (Open)
            {
                if (!Open.TryGetValue(key, out var ws)) Open[key] = ws = create(folder);
                return (T)ws;
            }
        }
        internal static FileWorkspace OpenShapefileFolder(string folder) => Get(folder, f => new FileWorkspace(f));

        public string PathName { get; }
        public esriWorkspaceType Type => esriWorkspaceType.esriFileSystemWorkspace;
        public string Name => System.IO.Path.GetFileName(Dir.TrimEnd('/', '\\'));
        public IWorkspace Workspace => this;
        public void Delete() => throw new COMException("A workspace cannot be deleted through IDataset.", unchecked((int)0x80004001));

        internal static COMException NotFound(string name) => new COMException("The dataset was not found: " + name, unchecked((int)0x80040351));

        public virtual IFeatureClass OpenFeatureClass(string name)
        {
            string shp = System.IO.Path.Combine(Dir, StripExt(name, ".shp") + ".shp");
            return (IFeatureClass)Cached(shp, () => File.Exists(shp) ? new ShapefileClass(shp, this, null) : throw NotFound(name));
        }

        public virtual ITable OpenTable(string name)
        {
            string bare = StripExt(StripExt(name, ".dbf"), ".shp");
            string shp = System.IO.Path.Combine(Dir, bare + ".shp"), dbf = System.IO.Path.Combine(Dir, bare + ".dbf");
            if (File.Exists(shp)) return (ITable)OpenFeatureClass(bare);
            return Cached(dbf, () => File.Exists(dbf) ? new TableData(dbf, this) : throw NotFound(name));
        }

        public virtual IFeatureDataset OpenFeatureDataset(string name) => throw NotFound(name);

        protected TableData Cached(string file, Func<TableData> open)
        {
            lock (Datasets)
            {
                if (Datasets.TryGetValue(file, out var t) && File.Exists(file) && File.GetLastWriteTimeUtc(file) == t.Stamp) return t;
                return Datasets[file] = open();
            }
        }

        static string StripExt(string name, string ext) =>
            name != null && name.EndsWith(ext, StringComparison.OrdinalIgnoreCase) ? name.Substring(0, name.Length - ext.Length) : name ?? "";

        public IEnumDomain Domains => new EnumDomain(domains.ToList());
        public IDomain DomainByName(string domainName) => domains.FirstOrDefault(d => string.Equals(d.Name, domainName, StringComparison.OrdinalIgnoreCase));
        public int AddDomain(IDomain domain)
        {
            if (domain == null) throw new ArgumentNullException(nameof(domain));
            if (DomainByName(domain.Name) != null) throw new COMException("A domain with this name already exists: " + domain.Name, unchecked((int)0x80040309));
            domains.Add(domain);
            return domains.Count - 1;
        }
    }

    /// <summary>An ArcInfo workspace: a folder whose sub-folders are coverages, each holding one shapefile
    /// per feature class named by the class's alias (arc.shp, polygon.shp, point.shp, ...).</summary>
    internal class CoverageWorkspace : FileWorkspace
    {
        CoverageWorkspace(string folder) : base(folder) { }
        internal static CoverageWorkspace OpenFolder(string folder) => Get(folder, f => new CoverageWorkspace(f));

        public override IFeatureDataset OpenFeatureDataset(string name)
        {
            string dir = System.IO.Path.Combine(Dir, name ?? "");
            if (string.IsNullOrEmpty(name) || !Directory.Exists(dir)) throw NotFound(name);
            return new Coverage(name, dir, this);
        }
        /// <summary>name is "coverage:class", e.g. "roads:arc".</summary>
        public override IFeatureClass OpenFeatureClass(string name)
        {
            var parts = (name ?? "").Split(':');
            if (parts.Length != 2) throw NotFound(name);
            return ((Coverage)OpenFeatureDataset(parts[0])).Open(parts[1]) ?? throw NotFound(name);
        }
        public override ITable OpenTable(string name) => (ITable)OpenFeatureClass(name);

        internal sealed class Coverage : IFeatureDataset, IDataset
        {
            readonly string dir; readonly CoverageWorkspace ws;
            internal Coverage(string name, string folder, CoverageWorkspace w) { Name = name; dir = folder; ws = w; }
            public string Name { get; }
            public IWorkspace Workspace => ws;
            public void Delete()
            {
                lock (ws.Datasets) foreach (var k in ws.Datasets.Keys.Where(k => k.StartsWith(dir, StringComparison.OrdinalIgnoreCase)).ToList()) ws.Datasets.Remove(k);
                Directory.Delete(dir, true);
            }
            internal IFeatureClass Open(string alias)
            {
                string shp = Directory.GetFiles(dir, "*.shp").FirstOrDefault(f => string.Equals(System.IO.Path.GetFileNameWithoutExtension(f), alias, StringComparison.OrdinalIgnoreCase));
                return shp == null ? null : (IFeatureClass)ws.Cached(shp, () => new ShapefileClass(shp, ws, this));
            }
            public IEnumDataset Subsets => new EnumDataset(Directory.GetFiles(dir, "*.shp").OrderBy(f => f, StringComparer.OrdinalIgnoreCase)
                .Select(f => (IDataset)Open(System.IO.Path.GetFileNameWithoutExtension(f))).ToList());
        }
    }

    internal sealed class EnumDataset : IEnumDataset
    {
        readonly List<IDataset> items; int next;
        internal EnumDataset(List<IDataset> list) { items = list; }
        public IDataset Next() => next < items.Count ? items[next++] : null;
        public void Reset() => next = 0;
    }

    internal sealed class EnumDomain : IEnumDomain
    {
        readonly List<IDomain> items; int next;
        internal EnumDomain(List<IDomain> list) { items = list; }
        public IDomain Next() => next < items.Count ? items[next++] : null;
        public void Reset() => next = 0;
    }

    internal sealed class FieldDef : IField
    {
        internal FieldDef(string name, esriFieldType type, int column) { Name = name; AliasName = name; Type = type; Column = column; }
        public string Name { get; }
        public string AliasName { get; }
        public esriFieldType Type { get; }
        internal int Column { get; }   // index into a row's stored values
    }

    internal sealed class FieldSet : IFields
    {
        internal readonly List<FieldDef> List = new List<FieldDef>();
        public int FieldCount => List.Count;
        public IField Field(int index) => List[index];
        public int FindField(string name) => List.FindIndex(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
        public int FindFieldByAliasName(string name) => List.FindIndex(f => string.Equals(f.AliasName, name, StringComparison.OrdinalIgnoreCase));
    }

    internal class RowData : IRow
    {
        protected readonly TableData Owner; internal readonly object[] Values;
        internal RowData(TableData t, object[] values) { Owner = t; Values = values; }
        public int OID => (int)Values[0];
        public object Value(int index) => Values[Owner.FieldList.List[index].Column] ?? DBNull.Value;
    }

    internal sealed class FeatureData : RowData, IFeature
    {
        internal FeatureData(TableData t, object[] values) : base(t, values) { }
        public IGeometry Shape => Values[1] as IGeometry;
    }

    internal sealed class RowCursor : IFeatureCursor
    {
        readonly List<RowData> rows; int next;
        internal RowCursor(IFields fields, List<RowData> list) { Fields = fields; rows = list; }
        public IFields Fields { get; }
        public IRow NextRow() => next < rows.Count ? rows[next++] : null;
    }

    internal sealed class SelectionSetClass : ISelectionSet
    {
        readonly TableData table; readonly List<int> oids;
        internal SelectionSetClass(TableData t, List<int> ids) { table = t; oids = ids; }
        public int Count => table.Rows.Count(r => oids.Contains(r.OID));
        /// <summary>
        /// As in TableData.Search, recycling is ignored here and every row the cursor returns is a
        /// separate object, where ArcObjects would reuse one row object for a recycling cursor.
        /// </summary>
        public void Search(IQueryFilter filter, bool recycling, out ICursor cursor) =>
            cursor = new RowCursor(table.FieldList, table.Select(filter).Where(r => oids.Contains(r.OID)).ToList());
    }

    /// <summary>A standalone dBASE table; FeatureClass adds the shapes of a shapefile.</summary>
    internal class TableData : ITable, IDataset
    {
        internal readonly FieldSet FieldList = new FieldSet();
        internal readonly List<RowData> Rows = new List<RowData>();
        protected readonly string File;
        internal readonly DateTime Stamp;   // the file's write time when it was read
        readonly IWorkspace ws;

        internal TableData(string file, IWorkspace workspace)
        {
            File = file; ws = workspace; Stamp = System.IO.File.GetLastWriteTimeUtc(file);
            if (GetType() == typeof(TableData))
            {
                FieldList.List.Add(new FieldDef("OID", esriFieldType.esriFieldTypeOID, 0));
                using (var r = new DbfReader(file, null))
                {
                    AddDbfFields(r.Fields, 1);
                    int oid = 0;
                    while (r.Read(out bool deleted))
                    {
                        if (!deleted) Rows.Add(new RowData(this, new object[] { oid }.Concat(DbfValues(r.Fields)).ToArray()));
                        oid++;
                    }
                }
            }
        }

        protected void AddDbfFields(NetTopologySuite.IO.Esri.Dbf.Fields.DbfFieldCollection fields, int first)
        {
            for (int i = 0; i < fields.Count; i++) FieldList.List.Add(new FieldDef(fields[i].Name, FieldType(fields[i]), first + i));
        }

        static esriFieldType FieldType(NetTopologySuite.IO.Esri.Dbf.Fields.DbfField f)
        {
            switch (f.FieldType)
            {
                case DbfType.Character: return esriFieldType.esriFieldTypeString;
                case DbfType.Date: return esriFieldType.esriFieldTypeDate;
                case DbfType.Logical: return esriFieldType.esriFieldTypeSmallInteger;
                case DbfType.Numeric when f.NumericScale == 0:
                    return f.Length <= 4 ? esriFieldType.esriFieldTypeSmallInteger : f.Length <= 9 ? esriFieldType.esriFieldTypeInteger : esriFieldType.esriFieldTypeDouble;
                case DbfType.Float when f.NumericScale == 0 && f.Length <= 9: return esriFieldType.esriFieldTypeInteger;
                default: return esriFieldType.esriFieldTypeDouble;
            }
        }

        /// <summary>The record's values as the field types give them (null for a null value).</summary>
        protected IEnumerable<object> DbfValues(NetTopologySuite.IO.Esri.Dbf.Fields.DbfFieldCollection fields)
        {
            for (int i = 0; i < fields.Count; i++)
            {
                var v = fields[i].Value;
                if (v == null || v is DBNull) { yield return null; continue; }
                switch (FieldType(fields[i]))
                {
                    case esriFieldType.esriFieldTypeSmallInteger: yield return v is bool b ? (short)(b ? 1 : 0) : Convert.ToInt16(v, CultureInfo.InvariantCulture); break;
                    case esriFieldType.esriFieldTypeInteger: yield return Convert.ToInt32(v, CultureInfo.InvariantCulture); break;
                    case esriFieldType.esriFieldTypeDouble: yield return Convert.ToDouble(v, CultureInfo.InvariantCulture); break;
                    case esriFieldType.esriFieldTypeString: yield return ((string)v).TrimEnd(); break;
                    default: yield return v; break;
                }
            }
        }

        public string Name => System.IO.Path.GetFileNameWithoutExtension(File);
        public IWorkspace Workspace => ws;
        public IFields Fields => FieldList;
        public int FindField(string name) => FieldList.FindField(name);
        public int RowCount(IQueryFilter filter) => Select(filter).Count();
        /// <summary>
        /// The recycling argument has no effect in this stub: each row is its own object, unlike
        /// ArcObjects, where a recycling cursor hands back the same row object refilled on each
        /// NextRow call.
        /// </summary>
        public ICursor Search(IQueryFilter filter, bool recycling) => new RowCursor(FieldList, Select(filter).ToList());

        /// <summary>The rows that meet the filter's where clause, which may be empty or "FIELD = value".</summary>
        internal IEnumerable<RowData> Select(IQueryFilter filter)
        {
            // Only the filter's WhereClause is read: a spatial filter's geometry and spatial
            // relation and the SubFields list change nothing in this stub, unlike ArcObjects,
            // which applies them when it selects rows.
            string where = filter?.WhereClause?.Trim();
            if (string.IsNullOrEmpty(where)) return Rows;
            int eq = where.IndexOf('=');
            string fname = eq > 0 ? where.Substring(0, eq).Trim().Trim('"', '[', ']') : "";
            string value = eq > 0 ? where.Substring(eq + 1).Trim() : "";
            int fi = FieldList.FindField(fname);
            // Only an empty clause or a single FIELD = value comparison is understood here, unlike
            // ArcObjects, which evaluates full SQL. A clause such as "POP > 3" has no equals sign
            // and throws this error. In "A = 1 AND B = 2", everything after the first equals sign
            // ("1 AND B = 2") is compared to the field as one whole value.
            if (fi < 0 || value == "") throw new COMException("An invalid SQL statement was used: " + where, unchecked((int)0x80040358));
            bool quoted = value.Length >= 2 && value[0] == '\'' && value[value.Length - 1] == '\'';
            if (quoted) value = value.Substring(1, value.Length - 2).Replace("''", "'");
            double num = 0;
            bool numeric = !quoted && double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out num);
            return Rows.Where(r =>
            {
                var v = r.Value(fi);
                if (v is DBNull || v is IGeometry) return false;
                if (numeric && !(v is string)) return Convert.ToDouble(v, CultureInfo.InvariantCulture) == num;
                return string.Equals(Convert.ToString(v, CultureInfo.InvariantCulture), value, StringComparison.Ordinal);
            });
        }

        /// <summary>Removes the field and rewrites the .dbf without its column; the other columns and all records
        /// keep their values.</summary>
        public void DeleteField(IField field)
        {
            var list = FieldList.List;
            int at = list.IndexOf(field as FieldDef);
            if (at < 0) throw new COMException("The field is not in this table.", unchecked((int)0x80040655));
            if (list[at].Type == esriFieldType.esriFieldTypeOID || list[at].Type == esriFieldType.esriFieldTypeGeometry)
                throw new COMException("The OID and Shape fields cannot be deleted.", unchecked((int)0x80040653));
            list.RemoveAt(at);
            string name = field.Name;
            string dbf = System.IO.Path.ChangeExtension(File, ".dbf");
            var records = new List<object[]>();
            NetTopologySuite.IO.Esri.Dbf.Fields.DbfField[] keep;
            System.Text.Encoding encoding;
            using (var r = new DbfReader(dbf, null))
            {
                keep = r.Fields.Where(f => !string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)).ToArray();
                encoding = r.Encoding;
                while (r.Read(out bool deleted)) records.Add(keep.Select(f => f.Value).ToArray());
            }
            using (var w = new DbfWriter(dbf, keep, encoding))
                foreach (var values in records)
                {
                    for (int i = 0; i < keep.Length; i++) keep[i].Value = values[i];
                    w.Write();
                }
        }

        /// <summary>Deletes the dataset's files and forgets it in its workspace.</summary>
        public void Delete()
        {
            string dir = System.IO.Path.GetDirectoryName(File), bare = System.IO.Path.GetFileNameWithoutExtension(File);
            var exts = this is ShapefileClass ? new[] { ".shp", ".shx", ".dbf", ".prj", ".cpg", ".sbn", ".sbx", ".shp.xml" } : new[] { ".dbf", ".cpg", ".dbf.xml" };
            foreach (var e in exts)
            {
                string f = System.IO.Path.Combine(dir, bare + e);
                if (System.IO.File.Exists(f)) System.IO.File.Delete(f);
            }
            if (ws is FileWorkspace fw) lock (fw.Datasets) fw.Datasets.Remove(File);
        }
    }

    /// <summary>A shapefile: its .dbf fields plus FID and Shape, its shapes, and the .prj's spatial reference.</summary>
    internal sealed class ShapefileClass : TableData, IFeatureClass, IGeoDataset
    {
        readonly IFeatureDataset dataset;
        internal ShapefileClass(string shp, IWorkspace workspace, IFeatureDataset featureDataset) : base(shp, workspace)
        {
            dataset = featureDataset;
            string prj = System.IO.Path.ChangeExtension(shp, ".prj");
            var sr = SpatialReferenceBase.FromWkt(System.IO.File.Exists(prj) ? System.IO.File.ReadAllText(prj) : null);
            FieldList.List.Add(new FieldDef("FID", esriFieldType.esriFieldTypeOID, 0));
            FieldList.List.Add(new FieldDef("Shape", esriFieldType.esriFieldTypeGeometry, 1));
            var opts = new ShapefileReaderOptions { GeometryBuilderMode = GeometryBuilderMode.IgnoreInvalidShapes };
            using (var r = Shapefile.OpenRead(shp, opts))
            {
                ShapeType = ToEsri(r.ShapeType);
                AddDbfFields(r.Fields, 2);
                int oid = 0;
                while (r.Read(out bool deleted))
                {
                    if (!deleted)
                    {
                        var g = r.Geometry == null || r.Geometry.IsEmpty ? null : Shape(r.Geometry, sr);
                        Rows.Add(new FeatureData(this, new object[] { oid, g }.Concat(DbfValues(r.Fields)).ToArray()));
                    }
                    oid++;
                }
            }
            var env = new EnvelopeClass { SpatialReference = sr };
            foreach (var row in Rows) if (row.Values[1] is IGeometry g) env.Union(g.Envelope);
            Extent = env;
            (sr as SpatialReferenceBase)?.FitTo(env);
            SpatialReference = sr;
        }

        static esriGeometryType ToEsri(ShapeType t)
        {
            string n = t.ToString();   // Point, PointM, PointZM, MultiPoint..., PolyLine..., Polygon..., MultiPatch
            return n.StartsWith("MultiPatch") ? esriGeometryType.esriGeometryMultiPatch : n.StartsWith("MultiPoint") ? esriGeometryType.esriGeometryMultipoint
                : n.StartsWith("Point") ? esriGeometryType.esriGeometryPoint : n.StartsWith("PolyLine") ? esriGeometryType.esriGeometryPolyline
                : n.StartsWith("Polygon") ? esriGeometryType.esriGeometryPolygon : esriGeometryType.esriGeometryNull;
        }

        static IGeometry Shape(Nts.Geometry g, ISpatialReference sr)
        {
            if (g is Nts.Point || g is Nts.Polygon || g is Nts.MultiPolygon) return GeometryOps.FromNts(g, sr);
            // Polylines and multipoints alike come back as this IPolyline wrapper, unlike
            // ArcObjects, where the shape of a multipoint feature class is an IMultipoint.
            return new OtherShape(g, sr);
        }

        public string AliasName => Name;
        public esriGeometryType ShapeType { get; }
        public IFeatureDataset FeatureDataset => dataset;
        public int FeatureCount(IQueryFilter filter) => RowCount(filter);
        IFeatureCursor IFeatureClass.Search(IQueryFilter filter, bool recycling) => (IFeatureCursor)Search(filter, recycling);
        public IEnvelope Extent { get; }
        public ISpatialReference SpatialReference { get; }
    }

    /// <summary>A line or multipoint shape, which the callers only measure and locate.</summary>
    internal sealed class OtherShape : IPolyline
    {
        readonly Nts.Geometry g;
        internal OtherShape(Nts.Geometry geometry, ISpatialReference sr) { g = geometry; SpatialReference = sr; }
        public bool IsEmpty => g.IsEmpty;
        public IEnvelope Envelope => EnvelopeClass.Of(g.Coordinates, SpatialReference);
        public ISpatialReference SpatialReference { get; set; }
        public double Length => g.Length;
    }
}
