// Stand-in for ArcObjects ESRI.ArcGIS.Geometry: points, rings, polygons, envelopes and spatial references
// (from .prj WKT), with Buffer/Intersect done by NetTopologySuite, see README.md.
// Ring orientation follows ArcObjects: a clockwise ring has positive area (exterior), a counter-clockwise
// ring negative area (interior).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ESRI.ArcGIS.esriSystem;
using Nts = NetTopologySuite.Geometries;

namespace ESRI.ArcGIS.Geometry
{
    public enum esriGeometryType
    {
        esriGeometryNull = 0, esriGeometryPoint = 1, esriGeometryMultipoint = 2, esriGeometryPolyline = 3,
        esriGeometryPolygon = 4, esriGeometryEnvelope = 5, esriGeometryPath = 6, esriGeometryAny = 7,
        esriGeometryMultiPatch = 9, esriGeometryLine = 13, esriGeometryCircularArc = 14,
        esriGeometryBezier3Curve = 15, esriGeometryEllipticArc = 16, esriGeometryBag = 17, esriGeometryRay = 20
    }
    public enum esriGeometryDimension
    {
        /// <summary>
        /// ArcObjects also defines the 1-, 2-, 2.5- and 3-dimension values, which are missing here.
        /// Intersect treats any value other than this one as a request for an area result.
        /// </summary>
        esriGeometry0Dimension = 1
    }

    public interface IGeometry
    {
        bool IsEmpty { get; }
        IEnvelope Envelope { get; }
        ISpatialReference SpatialReference { get; set; }
    }
    public interface IPnt { double X { get; } double Y { get; } }
    public interface IPoint : IGeometry { double X { get; set; } double Y { get; set; } }
    public interface IEnvelope : IGeometry
    {
        double XMin { get; set; }
        double YMin { get; set; }
        double XMax { get; set; }
        double YMax { get; set; }
        void Union(IEnvelope inEnvelope);
    }
    public interface IEnvelope2 : IEnvelope { }
    public interface ICurve : IGeometry { double Length { get; } }
    public interface IRing : ICurve { }
    public interface ILine : ICurve { }
    public interface IPolyline : ICurve { }
    public interface IPolygon : ICurve { }
    public interface IArea { double Area { get; } }
    public interface IGeometryCollection
    {
        int GeometryCount { get; }
        IGeometry Geometry(int index);
        void AddGeometry(IGeometry inGeometry);
        void RemoveGeometries(int index, int count);
    }
    public interface IPointCollection
    {
        int PointCount { get; }
        IPoint Point(int index);
        void AddPoint(IPoint inPoint);
        void RemovePoints(int index, int count);
    }
    public interface ITopologicalOperator
    {
        IGeometry Buffer(double distance);
        IGeometry Intersect(IGeometry other, esriGeometryDimension resultDimension);
        void Simplify();
    }
    public interface ITopologicalOperator2 : ITopologicalOperator { bool IsKnownSimple { get; set; } }

    public interface ILinearUnit { double MetersPerUnit { get; } double ConversionFactor { get; } }
    public interface IAngularUnit { double ConversionFactor { get; } }
    public interface ISpatialReference
    {
        ILinearUnit ZCoordinateUnit { get; }
        void GetFalseOriginAndUnits(out double falseX, out double falseY, out double xyUnits);
        void SetFalseOriginAndUnits(double falseX, double falseY, double xyUnits);
    }
    public interface IProjectedCoordinateSystem : ISpatialReference { ILinearUnit CoordinateUnit { get; } }
    public interface IProjectedCoordinateSystem2 : IProjectedCoordinateSystem { }
    public interface IProjectedCoordinateSystem3 : IProjectedCoordinateSystem2 { }
    public interface IGeographicCoordinateSystem : ISpatialReference { IAngularUnit CoordinateUnit { get; } }
    public interface IGeographicCoordinateSystem2 : IGeographicCoordinateSystem { }
    public interface IUnknownCoordinateSystem : ISpatialReference { }

    public class LinearUnitClass : ILinearUnit
    {
        public double MetersPerUnit { get; set; } = 1.0;
        public double ConversionFactor => MetersPerUnit;
    }
    public class AngularUnitClass : IAngularUnit
    {
        public double ConversionFactor { get; set; } = Math.PI / 180.0;
    }

    /// <summary>Common part of the coordinate systems: Z unit, false origin and units.</summary>
    public abstract class SpatialReferenceBase : ISpatialReference
    {
        double falseX = -100000, falseY = -100000, units = 1000;
        public ILinearUnit ZCoordinateUnit { get; set; }
        public void GetFalseOriginAndUnits(out double fx, out double fy, out double u) { fx = falseX; fy = falseY; u = units; }
        public void SetFalseOriginAndUnits(double fx, double fy, double u)
        {
            if (!(u > 0)) throw new ArgumentException("The xy units must be positive.");
            falseX = fx; falseY = fy; units = u;
        }
        /// <summary>Places the false origin below the data (whole thousands under the envelope's lower left).</summary>
        internal void FitTo(IEnvelope env)
        {
            if (env == null || env.IsEmpty) return;
            falseX = Math.Floor(env.XMin / 1000.0) * 1000.0 - 1000.0;
            falseY = Math.Floor(env.YMin / 1000.0) * 1000.0 - 1000.0;
        }

        /// <summary>Builds a spatial reference from the WKT text of a .prj file (null or empty: unknown).</summary>
        internal static ISpatialReference FromWkt(string wkt)
        {
            // Only the units are taken from the WKT. The projection, the datum and their
            // parameters are not kept, whereas ArcObjects builds the full coordinate system from a
            // .prj file.
            var nodes = WktNode.ParseAll(wkt ?? "");
            SpatialReferenceBase sr = null;
            WktNode vert = null;
            foreach (var n in nodes.SelectMany(x => x.Name == "COMPD_CS" ? x.Children : new List<WktNode> { x }))
            {
                if (sr == null && n.Name == "PROJCS")
                {
                    var u = n.Child("UNIT");
                    sr = new ProjectedCoordinateSystemClass { CoordinateUnit = new LinearUnitClass { MetersPerUnit = u?.Number(1) ?? 1.0 } };
                }
                else if (sr == null && n.Name == "GEOGCS")
                {
                    var u = n.Child("UNIT");
                    sr = new GeographicCoordinateSystemClass { CoordinateUnit = new AngularUnitClass { ConversionFactor = u?.Number(1) ?? Math.PI / 180.0 } };
                }
                else if (n.Name == "VERTCS" || n.Name == "VERT_CS") vert = n;
            }
            if (sr == null) sr = new UnknownCoordinateSystemClass();
            var zu = vert?.Child("UNIT");
            if (zu != null) sr.ZCoordinateUnit = new LinearUnitClass { MetersPerUnit = zu.Number(1) };
            return sr;
        }

        sealed class WktNode
        {
            public string Name; public List<string> Values = new List<string>(); public List<WktNode> Children = new List<WktNode>();
            public double Number(int i) => double.Parse(Values[i], NumberStyles.Float, CultureInfo.InvariantCulture);
            public WktNode Child(string name) => Children.LastOrDefault(c => c.Name == name);
            public static List<WktNode> ParseAll(string s)
            {
                int p = 0; var list = new List<WktNode>();
                while (true)
                {
                    while (p < s.Length && !char.IsLetter(s[p])) p++;
                    if (p >= s.Length) return list;
                    list.Add(Parse(s, ref p));
                }
            }
            static WktNode Parse(string s, ref int p)
            {
                var n = new WktNode(); int st = p;
                while (p < s.Length && (char.IsLetterOrDigit(s[p]) || s[p] == '_')) p++;
                n.Name = s.Substring(st, p - st).ToUpperInvariant();
                while (p < s.Length && char.IsWhiteSpace(s[p])) p++;
                if (p >= s.Length || (s[p] != '[' && s[p] != '(')) return n;
                p++;
                while (p < s.Length)
                {
                    char c = s[p];
                    if (c == ']' || c == ')') { p++; break; }
                    if (c == ',' || char.IsWhiteSpace(c)) { p++; continue; }
                    if (c == '"') { int e = s.IndexOf('"', p + 1); if (e < 0) e = s.Length; n.Values.Add(s.Substring(p + 1, e - p - 1)); p = e + 1; }
                    else if (char.IsLetter(c))
                    {
                        int save = p; var child = Parse(s, ref p);
                        if (child.Values.Count == 0 && child.Children.Count == 0 && (p >= s.Length || s[p - 1] != ']')) n.Values.Add(s.Substring(save, p - save).Trim());
                        else n.Children.Add(child);
                    }
                    else { int st2 = p; while (p < s.Length && ",])".IndexOf(s[p]) < 0 && !char.IsWhiteSpace(s[p])) p++; n.Values.Add(s.Substring(st2, p - st2)); }
                }
                return n;
            }
        }
    }
    public class ProjectedCoordinateSystemClass : SpatialReferenceBase, IProjectedCoordinateSystem3
    {
        public ILinearUnit CoordinateUnit { get; set; } = new LinearUnitClass();
    }
    public class GeographicCoordinateSystemClass : SpatialReferenceBase, IGeographicCoordinateSystem2
    {
        public IAngularUnit CoordinateUnit { get; set; } = new AngularUnitClass();
    }
    public class UnknownCoordinateSystemClass : SpatialReferenceBase, IUnknownCoordinateSystem { }

    /// <summary>Read-only X/Y pair (IRasterProps.MeanCellSize).</summary>
    internal sealed class Pnt : IPnt
    {
        public Pnt(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
    }

    public class EnvelopeClass : IEnvelope2, IClone
    {
        public double XMin { get; set; } = double.NaN;
        public double YMin { get; set; } = double.NaN;
        public double XMax { get; set; } = double.NaN;
        public double YMax { get; set; } = double.NaN;
        public bool IsEmpty => double.IsNaN(XMin) || double.IsNaN(YMin) || double.IsNaN(XMax) || double.IsNaN(YMax);
        public IEnvelope Envelope => (IEnvelope)Clone();
        public ISpatialReference SpatialReference { get; set; }
        public void Union(IEnvelope e)
        {
            if (e == null || e.IsEmpty) return;
            if (IsEmpty) { XMin = e.XMin; YMin = e.YMin; XMax = e.XMax; YMax = e.YMax; return; }
            XMin = Math.Min(XMin, e.XMin); YMin = Math.Min(YMin, e.YMin);
            XMax = Math.Max(XMax, e.XMax); YMax = Math.Max(YMax, e.YMax);
        }
        public IClone Clone() => new EnvelopeClass { XMin = XMin, YMin = YMin, XMax = XMax, YMax = YMax, SpatialReference = SpatialReference };
        internal static EnvelopeClass Of(IEnumerable<Nts.Coordinate> pts, ISpatialReference sr)
        {
            var e = new EnvelopeClass { SpatialReference = sr };
            foreach (var c in pts) e.Union(new EnvelopeClass { XMin = c.X, XMax = c.X, YMin = c.Y, YMax = c.Y });
            return e;
        }
    }

    public class PointClass : IPoint, ITopologicalOperator, IClone
    {
        double x = double.NaN, y = double.NaN;
        public PointClass() { }
        internal PointClass(double px, double py, ISpatialReference sr) { x = px; y = py; SpatialReference = sr; }
        public double X { get => x; set => x = value; }
        public double Y { get => y; set => y = value; }
        public bool IsEmpty => double.IsNaN(x) || double.IsNaN(y);
        public IEnvelope Envelope => IsEmpty ? new EnvelopeClass { SpatialReference = SpatialReference } : new EnvelopeClass { XMin = x, XMax = x, YMin = y, YMax = y, SpatialReference = SpatialReference };
        public ISpatialReference SpatialReference { get; set; }
        public IClone Clone() => new PointClass(x, y, SpatialReference);
        public IGeometry Buffer(double distance) => GeometryOps.Buffer(this, distance);
        public IGeometry Intersect(IGeometry other, esriGeometryDimension dim) => GeometryOps.Intersect(this, other, dim);
        public void Simplify() { }
    }

    /// <summary>A ring of vertices. Rings read from files or simplified repeat the first vertex at the end;
    /// a ring built with AddPoint holds just the points added (its closing segment is implied).</summary>
    public class RingClass : IRing, IPointCollection, IClone
    {
        internal readonly List<Nts.Coordinate> Pts = new List<Nts.Coordinate>();
        public bool IsEmpty => Pts.Count == 0;
        public IEnvelope Envelope => EnvelopeClass.Of(Pts, SpatialReference);
        public ISpatialReference SpatialReference { get; set; }
        public double Length
        {
            get
            {
                double len = 0;
                for (int i = 1; i < Pts.Count; i++) len += Pts[i - 1].Distance(Pts[i]);
                if (Pts.Count > 2) len += Pts[Pts.Count - 1].Distance(Pts[0]);
                return len;
            }
        }
        /// <summary>Signed area, clockwise positive.</summary>
        internal double SignedArea
        {
            get
            {
                double s = 0;
                for (int i = 0; i < Pts.Count; i++) { var a = Pts[i]; var b = Pts[(i + 1) % Pts.Count]; s += a.X * b.Y - b.X * a.Y; }
                return -s / 2.0;
            }
        }
        public int PointCount => Pts.Count;
        public IPoint Point(int index) => new PointClass(Pts[index].X, Pts[index].Y, SpatialReference);
        public void AddPoint(IPoint p) => Pts.Add(new Nts.Coordinate(p.X, p.Y));
        public void RemovePoints(int index, int count) => Pts.RemoveRange(index, count);
        public IClone Clone() { var r = new RingClass { SpatialReference = SpatialReference }; r.Pts.AddRange(Pts.Select(c => c.Copy())); return r; }
        internal Nts.Coordinate[] Closed()
        {
            var l = new List<Nts.Coordinate>(Pts);
            if (l.Count > 0 && !l[0].Equals2D(l[l.Count - 1])) l.Add(l[0].Copy());
            return l.ToArray();
        }
    }

    /// <summary>A polygon: a list of rings. As an IPointCollection its points are the rings' points in order;
    /// AddPoint appends to the last ring (a new polygon gets one ring from its points).</summary>
    public class PolygonClass : IPolygon, IGeometryCollection, IPointCollection, IArea, ITopologicalOperator2, IClone
    {
        internal readonly List<RingClass> Rings = new List<RingClass>();
        ISpatialReference sr;
        public bool IsEmpty => Rings.All(r => r.IsEmpty);
        public IEnvelope Envelope => EnvelopeClass.Of(Rings.SelectMany(r => r.Pts), sr);
        public ISpatialReference SpatialReference { get => sr; set { sr = value; foreach (var r in Rings) r.SpatialReference = value; } }
        public double Length => Rings.Sum(r => r.Length);
        public double Area => Rings.Sum(r => r.SignedArea);
        public bool IsKnownSimple { get; set; }

        public int GeometryCount => Rings.Count;
        public IGeometry Geometry(int index) => Rings[index];
        public void AddGeometry(IGeometry g)
        {
            if (g is RingClass r) { r.SpatialReference = sr; Rings.Add(r); }
            else if (g is PolygonClass p) foreach (var pr in p.Rings) AddGeometry((RingClass)pr.Clone());
            else throw new ArgumentException("Only rings can be added to a polygon.");
            IsKnownSimple = false;
        }
        public void RemoveGeometries(int index, int count) { Rings.RemoveRange(index, count); IsKnownSimple = false; }

        public int PointCount => Rings.Sum(r => r.PointCount);
        (RingClass, int) Locate(int index)
        {
            foreach (var r in Rings) { if (index < r.PointCount) return (r, index); index -= r.PointCount; }
            throw new ArgumentOutOfRangeException(nameof(index));
        }
        public IPoint Point(int index) { var (r, i) = Locate(index); return r.Point(i); }
        public void AddPoint(IPoint p)
        {
            if (Rings.Count == 0) Rings.Add(new RingClass { SpatialReference = sr });
            Rings[Rings.Count - 1].AddPoint(p);
            IsKnownSimple = false;
        }
        public void RemovePoints(int index, int count)
        {
            for (int k = 0; k < count; k++) { var (r, i) = Locate(index); r.Pts.RemoveAt(i); }
            IsKnownSimple = false;
        }
        public IClone Clone()
        {
            var p = new PolygonClass { sr = sr, IsKnownSimple = IsKnownSimple };
            foreach (var r in Rings) p.Rings.Add((RingClass)r.Clone());
            return p;
        }
        public IGeometry Buffer(double distance) => GeometryOps.Buffer(this, distance);
        public IGeometry Intersect(IGeometry other, esriGeometryDimension dim) => GeometryOps.Intersect(this, other, dim);

        /// <summary>Snaps vertices to the resolution (1/units from the false origin) of the spatial reference,
        /// drops repeated vertices and degenerate rings, and orients rings (exterior clockwise, holes anticlockwise).</summary>
        public void Simplify()
        {
            // Unlike ArcObjects Simplify, this one does not split self-intersecting rings or merge
            // overlapping ones. A figure-eight ring keeps all its vertices, and its two lobes wind
            // in opposite directions, so their areas partly cancel in SignedArea and can flip the
            // orientation chosen below.
            double fx = 0, fy = 0, u = 0;
            sr?.GetFalseOriginAndUnits(out fx, out fy, out u);
            foreach (var r in Rings)
            {
                var snapped = new List<Nts.Coordinate>();
                foreach (var c in r.Pts)
                {
                    var s = u > 0 ? new Nts.Coordinate(fx + Math.Round((c.X - fx) * u) / u, fy + Math.Round((c.Y - fy) * u) / u) : c.Copy();
                    if (snapped.Count == 0 || !snapped[snapped.Count - 1].Equals2D(s)) snapped.Add(s);
                }
                while (snapped.Count > 1 && snapped[0].Equals2D(snapped[snapped.Count - 1])) snapped.RemoveAt(snapped.Count - 1);
                r.Pts.Clear(); r.Pts.AddRange(snapped);   // open while simplifying, closed again below
            }
            Rings.RemoveAll(r => r.Pts.Count < 3 || r.SignedArea == 0);
            var gf = new Nts.GeometryFactory();
            var nts = Rings.Select(r => gf.CreatePolygon(r.Closed())).ToList();
            for (int i = 0; i < Rings.Count; i++)
            {
                int depth = 0;
                for (int j = 0; j < Rings.Count; j++)
                    if (i != j && Math.Abs(Rings[j].SignedArea) > Math.Abs(Rings[i].SignedArea) && nts[j].Covers(nts[i].InteriorPoint)) depth++;
                bool exterior = depth % 2 == 0;
                if ((Rings[i].SignedArea > 0) != exterior) Rings[i].Pts.Reverse();
            }
            foreach (var r in Rings) r.Pts.Add(r.Pts[0].Copy());
            IsKnownSimple = true;
        }
    }

    /// <summary>Conversion between the stand-in geometries and NetTopologySuite.</summary>
    internal static class GeometryOps
    {
        static readonly Nts.GeometryFactory Gf = new Nts.GeometryFactory();

        internal static Nts.Geometry ToNts(IGeometry g)
        {
            switch (g)
            {
                case null: return Gf.CreateGeometryCollection();
                case IPoint p: return p.IsEmpty ? (Nts.Geometry)Gf.CreatePoint() : Gf.CreatePoint(new Nts.Coordinate(p.X, p.Y));
                case PolygonClass poly: return PolygonToNts(poly.Rings);
                case RingClass r: return PolygonToNts(new[] { r });
                case IEnvelope e: return e.IsEmpty ? (Nts.Geometry)Gf.CreatePolygon() : Gf.ToGeometry(new Nts.Envelope(e.XMin, e.XMax, e.YMin, e.YMax));
                // Polylines, multipoints and every other geometry type throw here. As a result,
                // Buffer and Intersect in this stub work only on points, rings, polygons and
                // envelopes, while ArcObjects accepts lines and multipoints as well.
                default: throw new NotSupportedException("Geometry type not supported: " + g.GetType().Name);
            }
        }

        static Nts.Geometry PolygonToNts(IEnumerable<RingClass> rings)
        {
            var list = rings.Where(r => r.Pts.Count >= 3).ToList();
            var shells = list.Where(r => r.SignedArea > 0).ToList();
            var holes = list.Where(r => r.SignedArea < 0).ToList();
            if (shells.Count == 0) { shells = holes; holes = new List<RingClass>(); }
            var shellPolys = shells.Select(s => Gf.CreatePolygon(s.Closed())).ToList();
            var holeSets = shells.Select(s => new List<Nts.LinearRing>()).ToList();
            foreach (var h in holes)
            {
                var hr = Gf.CreateLinearRing(h.Closed());
                int k = shellPolys.FindIndex(sp => sp.Covers(hr));
                if (k >= 0) holeSets[k].Add(hr);
            }
            var polys = shells.Select((s, i) => Gf.CreatePolygon(Gf.CreateLinearRing(s.Closed()), holeSets[i].ToArray())).ToArray();
            return polys.Length == 1 ? (Nts.Geometry)polys[0] : Gf.CreateMultiPolygon(polys);
        }

        /// <summary>A stand-in geometry from an NTS one: points give PointClass, areas PolygonClass.</summary>
        internal static IGeometry FromNts(Nts.Geometry g, ISpatialReference sr)
        {
            if (g is Nts.Point pt) return pt.IsEmpty ? new PointClass { SpatialReference = sr } : new PointClass(pt.X, pt.Y, sr);
            var poly = new PolygonClass { SpatialReference = sr };
            for (int i = 0; i < g.NumGeometries; i++)
                if (g.GetGeometryN(i) is Nts.Polygon p && !p.IsEmpty)
                {
                    poly.Rings.Add(MakeRing(p.ExteriorRing.Coordinates, true, sr));
                    foreach (var h in p.InteriorRings) poly.Rings.Add(MakeRing(h.Coordinates, false, sr));
                }
            poly.IsKnownSimple = true;
            return poly;
        }

        internal static RingClass MakeRing(Nts.Coordinate[] cs, bool exterior, ISpatialReference sr)
        {
            var r = new RingClass { SpatialReference = sr };
            r.Pts.AddRange(cs.Select(c => new Nts.Coordinate(c.X, c.Y)));
            if ((r.SignedArea > 0) != exterior) r.Pts.Reverse();
            return r;
        }

        internal static IGeometry Buffer(IGeometry g, double distance) => FromNts(ToNts(g).Buffer(distance), g.SpatialReference);

        internal static IGeometry Intersect(IGeometry a, IGeometry b, esriGeometryDimension dim)
        {
            var res = ToNts(a).Intersection(ToNts(b));
            if (dim == esriGeometryDimension.esriGeometry0Dimension)
            {
                // ArcObjects returns a multipoint of every intersection point when asked for
                // dimension 0. This stub keeps only the first coordinate of the result as a single
                // point. For example, a line crossing a polygon's boundary twice yields one point
                // here, and an empty result yields an empty point.
                var c = res.IsEmpty ? null : res.Coordinates.FirstOrDefault();
                return c == null ? new PointClass { SpatialReference = a.SpatialReference } : new PointClass(c.X, c.Y, a.SpatialReference);
            }
            return FromNts(res, a.SpatialReference);
        }
    }
}
