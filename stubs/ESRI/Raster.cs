// Stand-in for ArcObjects rasters: ESRI.ArcGIS.DataSourcesRaster (a folder of ESRI ASCII grids, *.asc, is a
// raster workspace), the raster interfaces of ESRI.ArcGIS.Geodatabase, and the Spatial Analyst operators
// (ESRI.ArcGIS.SpatialAnalyst: extraction by polygon, IsNull, Con) over grids held in memory, see README.md.
// A raster is a grid of doubles in which NaN is NoData.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using NetTopologySuite.Geometries.Prepared;
using Nts = NetTopologySuite.Geometries;

namespace ESRI.ArcGIS.Geodatabase
{
    public interface IRaster { }
    public interface IRasterDataset { }
    public interface IRasterProps { IPnt MeanCellSize(); }

    /// <summary>A grid raster: columns, rows, lower-left corner, square cells, values (NaN = NoData).</summary>
    internal sealed class Grid : IRaster, IRasterDataset, IGeoDataset, IRasterProps, IDataset
    {
        internal int Cols, Rows;
        internal double XLL, YLL, Cell;
        internal double[] V;   // row-major, row 0 at the top
        readonly string file;

        internal Grid(string name, IWorkspace ws, string path) { Name = name; Workspace = ws; file = path; }

        /// <summary>A new grid with the same shape and georeference, its values from f(index).</summary>
        internal Grid Derive(string name, Func<int, double> f)
        {
            var g = new Grid(name, null, null) { Cols = Cols, Rows = Rows, XLL = XLL, YLL = YLL, Cell = Cell, SpatialReference = SpatialReference };
            g.V = new double[V.Length];
            for (int i = 0; i < V.Length; i++) g.V[i] = f(i);
            return g;
        }

        /// <summary>Reads an ESRI ASCII grid (header ncols, nrows, xllcorner|xllcenter, yllcorner|yllcenter,
        /// cellsize, optional NODATA_value, then the values row by row from the top).</summary>
        internal static Grid Read(string path, IWorkspace ws)
        {
            var tokens = File.ReadAllText(path).Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            var head = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
            int p = 0;
            while (p + 1 < tokens.Length && char.IsLetter(tokens[p][0]))
            {
                head[tokens[p]] = double.Parse(tokens[p + 1], NumberStyles.Float, CultureInfo.InvariantCulture);
                p += 2;
            }
            double Need(string k) => head.TryGetValue(k, out var v) ? v : throw new FormatException("ASCII grid without " + k + ": " + path);
            var g = new Grid(Path.GetFileNameWithoutExtension(path), ws, path) { Cols = (int)Need("ncols"), Rows = (int)Need("nrows"), Cell = Need("cellsize") };
            g.XLL = head.ContainsKey("xllcenter") ? head["xllcenter"] - g.Cell / 2 : Need("xllcorner");
            g.YLL = head.ContainsKey("yllcenter") ? head["yllcenter"] - g.Cell / 2 : Need("yllcorner");
            double nodata = head.TryGetValue("NODATA_value", out var nd) ? nd : double.NaN;
            g.V = new double[g.Cols * g.Rows];
            if (tokens.Length - p < g.V.Length) throw new FormatException("ASCII grid with too few values: " + path);
            for (int i = 0; i < g.V.Length; i++)
            {
                double v = double.Parse(tokens[p + i], NumberStyles.Float, CultureInfo.InvariantCulture);
                g.V[i] = v == nodata ? double.NaN : v;
            }
            string prj = Path.ChangeExtension(path, ".prj");
            var sr = SpatialReferenceBase.FromWkt(File.Exists(prj) ? File.ReadAllText(prj) : null);
            g.SpatialReference = sr;
            (sr as SpatialReferenceBase)?.FitTo(g.Extent);
            return g;
        }

        internal double CenterX(int i) => XLL + (i % Cols + 0.5) * Cell;
        internal double CenterY(int i) => YLL + (Rows - i / Cols - 0.5) * Cell;

        public string Name { get; }
        public IWorkspace Workspace { get; }
        public void Delete()
        {
            if (file == null) return;
            foreach (var f in new[] { file, Path.ChangeExtension(file, ".prj") }) if (File.Exists(f)) File.Delete(f);
        }
        public IEnvelope Extent => new EnvelopeClass { XMin = XLL, YMin = YLL, XMax = XLL + Cols * Cell, YMax = YLL + Rows * Cell, SpatialReference = SpatialReference };
        public ISpatialReference SpatialReference { get; private set; }
        public IPnt MeanCellSize() => new Pnt(Cell, Cell);

        internal static Grid Of(object o, string what) =>
            o as Grid ?? throw new ArgumentException("Not a raster of this stand-in: " + what, what);
    }
}

namespace ESRI.ArcGIS.DataSourcesRaster
{
    public interface IRasterWorkspace { IRasterDataset OpenRasterDataset(string name); }

    /// <summary>Opens a folder of ESRI ASCII grids; throws when the folder does not exist.</summary>
    public class RasterWorkspaceFactoryClass : IWorkspaceFactory
    {
        public IWorkspace OpenFromFile(string fileName, int hWnd)
        {
            if (string.IsNullOrEmpty(fileName) || !Directory.Exists(FileWorkspace.Native(fileName)))
                throw new COMException("The workspace folder does not exist: " + fileName, unchecked((int)0x80040228));
            return new RasterWorkspace(fileName);
        }
    }

    internal sealed class RasterWorkspace : IWorkspace, IRasterWorkspace
    {
        internal RasterWorkspace(string folder) { PathName = folder; }
        public string PathName { get; }
        public esriWorkspaceType Type => esriWorkspaceType.esriFileSystemWorkspace;
        /// <summary>Reads &lt;name&gt;.asc (name with or without the extension); throws when it is missing.</summary>
        public IRasterDataset OpenRasterDataset(string name)
        {
            string bare = name != null && name.EndsWith(".asc", StringComparison.OrdinalIgnoreCase) ? name.Substring(0, name.Length - 4) : name;
            string path = Path.Combine(FileWorkspace.Native(PathName), (bare ?? "") + ".asc");
            if (string.IsNullOrEmpty(bare) || !File.Exists(path))
                throw new COMException("The raster dataset was not found: " + name, unchecked((int)0x80040351));
            return Grid.Read(path, this);
        }
    }
}

namespace ESRI.ArcGIS.GeoAnalyst
{
    public interface IRasterAnalysisEnvironment { }
}

namespace ESRI.ArcGIS.SpatialAnalyst
{
    public interface IExtractionOp { IGeoDataset Polygon(IGeoDataset inRaster, IPolygon polygon, bool selectInside); }
    public interface ILogicalOp { IGeoDataset IsNull(IGeoDataset geoDataset); }
    public interface IConditionalOp { IGeoDataset Con(IGeoDataset conditionalRaster, IGeoDataset trueRaster, object falseRaster = null); }

    /// <summary>Keeps the cells whose centres fall inside the polygon (outside when selectInside is false); the others become NoData.</summary>
    public class RasterExtractionOp : IExtractionOp
    {
        public IGeoDataset Polygon(IGeoDataset inRaster, IPolygon polygon, bool selectInside)
        {
            var g = Grid.Of(inRaster, nameof(inRaster));
            if (polygon == null) throw new ArgumentNullException(nameof(polygon));
            var area = PreparedGeometryFactory.Prepare(GeometryOps.ToNts(polygon));
            return g.Derive("Extract_" + g.Name, i =>
                area.Covers(new Nts.Point(g.CenterX(i), g.CenterY(i))) == selectInside ? g.V[i] : double.NaN);
        }
    }

    /// <summary>IsNull: 1 where the raster is NoData, else 0.</summary>
    public class RasterMathOps : ILogicalOp
    {
        public IGeoDataset IsNull(IGeoDataset geoDataset)
        {
            var g = Grid.Of(geoDataset, nameof(geoDataset));
            return g.Derive("IsNull_" + g.Name, i => double.IsNaN(g.V[i]) ? 1 : 0);
        }
    }

    /// <summary>Con: where the condition is non-zero (and not NoData) the true raster's value, elsewhere the
    /// false raster's value, or NoData when there is no false raster.</summary>
    public class RasterConditionalOp : IConditionalOp
    {
        public IGeoDataset Con(IGeoDataset conditionalRaster, IGeoDataset trueRaster, object falseRaster = null)
        {
            var c = Grid.Of(conditionalRaster, nameof(conditionalRaster));
            var t = Grid.Of(trueRaster, nameof(trueRaster));
            var f = falseRaster == null || falseRaster is DBNull || falseRaster == Type.Missing || falseRaster is System.Reflection.Missing ? null : Grid.Of(falseRaster, nameof(falseRaster));
            foreach (var o in new[] { t, f }.Where(x => x != null))
                if (o.Cols != c.Cols || o.Rows != c.Rows) throw new ArgumentException("The rasters do not have the same rows and columns.");
            return c.Derive("Con_" + t.Name, i =>
                !double.IsNaN(c.V[i]) && c.V[i] != 0 ? t.V[i] : f != null ? f.V[i] : double.NaN);
        }
    }
}
