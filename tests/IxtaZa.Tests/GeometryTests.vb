Imports IxtaZa
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

' Polygons built from points (clockwise exterior = positive area).
Friend Module Polygons
    ''' <summary>
    ''' Values are read in x, y pairs, so the argument count must be even.
    ''' </summary>
    Public Function Ring(ParamArray xy() As Double) As RingClass
        Dim r As New RingClass
        For k = 0 To xy.Length - 1 Step 2
            r.AddPoint(New PointClass With {.X = xy(k), .Y = xy(k + 1)})
        Next
        Return r
    End Function
    Public Function Poly(ParamArray rings() As RingClass) As PolygonClass
        Dim p As New PolygonClass
        For Each r In rings
            ' Rings keep the order given, and that order decides the ring indexes that getPolygons
            ' and the clean-up functions report.
            CType(p, IGeometryCollection).AddGeometry(r)
        Next
        Return p
    End Function
    ''' <summary>
    ''' The default order goes up the left side first, which is clockwise and gives a positive area;
    ''' bHole reverses it and gives a negative area, e.g. -100 for d = 10.
    ''' </summary>
    Public Function Square(x As Double, y As Double, d As Double, Optional bHole As Boolean = False) As RingClass
        If bHole Then Return Ring(x, y, x + d, y, x + d, y + d, x, y + d)
        Return Ring(x, y, x, y + d, x + d, y + d, x + d, y)
    End Function
End Module

' Jobs 11 and 12: units, and the polygon clean-up functions.
<TestFixture>
Public Class GeometryTests
    ' Basins copied with this .prj ("" for none).
    Private Shared Function WithPrj(sPrj As String) As IGeoDataset
        Dim sFolder As String = Session.NewFolder("units")
        CopyShapefile("Basins", sFolder, "b")
        ' The copied .prj is removed so that only the text written here, or none at all, sets the
        ' units.
        File.Delete(Path.Combine(sFolder, "b.prj"))
        If sPrj <> "" Then File.WriteAllText(Path.Combine(sFolder, "b.prj"), sPrj)
        Return CType(ApConfig.apProgMgr.pUtils.OpenVectorWorkSpace(sFolder, 0), IFeatureWorkspace).OpenFeatureClass("b")
    End Function

    <Test>
    Public Sub ConvertsDatasetUnits()
        Dim cfg = DataConfig.Make()
        Dim dConv, dZ As Double
        Dim sMsg As String = "", sZMsg As String = ""
        ' projected in feet, Z in feet
        Dim ds = WithPrj("COMPD_CS[""c"",PROJCS[""p"",UNIT[""Foot"",0.3048]],VERT_CS[""v"",UNIT[""Foot"",0.3048]]]")
        ' Foot to kilometre is 0.3048 / 1000 = 0.0003048, while the Z factor stays the foot in
        ' metres, 0.3048.
        Assert.IsTrue(cfg.getDatasetLinearUnitConv(ds, ApConfig.OtherUnit.Kilometer, dConv, dZ, sMsg, sZMsg))
        Assert.AreEqual(0.0003048, dConv, 1.0E-12)
        Assert.AreEqual(0.3048, dZ, 1.0E-12)
        Assert.IsTrue(ApFunctions.GetDatasetZFactor(ds, dZ))
        Assert.AreEqual(0.3048, dZ, 1.0E-12)
        ' geographic, no Z unit
        ds = WithPrj("GEOGCS[""g"",UNIT[""Degree"",0.0174532925199433]]")
        ' For a geographic system the factor is the unit value from the .prj; with no VERT_CS, dZ
        ' falls back to 1 and sZMsg explains why.
        Assert.IsTrue(cfg.getDatasetLinearUnitConv(ds, ApConfig.OtherUnit.Meter, dConv, dZ, sMsg, sZMsg))
        Assert.AreEqual(0.0174532925199433, dConv, 1.0E-15)
        Assert.AreEqual(1.0, dZ)
        StringAssert.StartsWith("Z-unit is not set", sZMsg)
        ' unknown: False, factor 1
        Assert.IsFalse(cfg.getDatasetLinearUnitConv(WithPrj(""), ApConfig.OtherUnit.Kilometer, dConv, dZ, sMsg, sZMsg))
        Assert.AreEqual(1.0, dConv)
        StringAssert.StartsWith("XY coordinate unit is not set", sMsg)
        ' no dataset: no unit either
        Assert.IsFalse(cfg.getDatasetLinearUnitConv(Nothing, ApConfig.OtherUnit.Kilometer, dConv, dZ, sMsg, sZMsg), "no dataset")
        Assert.AreEqual(1.0, dConv, "no dataset")
        ' The second argument asks for the abbreviation; an undefined enum value gives "".
        Assert.AreEqual("ft", ApFunctions.GetMapUnitsName(esriUnits.esriFeet, True))
        Assert.AreEqual("", ApFunctions.GetMapUnitsName(CType(99, esriUnits)))
    End Sub

    <Test>
    Public Sub SimplifiesAtACoarseResolutionFirst()
        Dim cfg = DataConfig.Make()
        ' anticlockwise 10 x 10 square, a vertex 0.1 out of its right side
        Dim make = Function() New PolygonClass With {.SpatialReference = New ProjectedCoordinateSystemClass}
        Dim p = make()
        p.AddGeometry(Ring(0, 0, 10, 0, 10.1, 5, 10, 10, 0, 10))
        ' With the default resolution, x = 10.1 snaps to 10 on a 0.25 grid, so the spike vanishes;
        ' the anticlockwise ring is then reoriented, giving +100.
        Assert.AreEqual(100.0, CType(cfg.SimplifyGeometry(p), IArea).Area, 0.000001, "snapped to 1/4, then oriented")
        Dim fx, fy, u As Double
        p.SpatialReference.GetFalseOriginAndUnits(fx, fy, u)
        ' The spatial reference's units are changed for the snap and must be back at 1000
        ' afterwards.
        Assert.AreEqual(1000, u, "units restored")
        p = make()
        p.AddGeometry(Ring(0, 0, 10, 0, 10.1, 5, 10, 10, 0, 10))
        ' Passing 0 skips the coarse snap, so the spike stays: 100 + 10 × 0.1 / 2 = 100.5.
        Assert.AreEqual(100.5, CType(cfg.SimplifyGeometry(p, 0), IArea).Area, 0.000001)
        Assert.IsNull(cfg.SimplifyGeometry(Poly(Square(0, 0, 10))), "no spatial reference")
    End Sub

    <Test>
    Public Sub CleanUpKeepsTheRingsOfTheLongestRoundedLength()
        Dim cfg = DataConfig.Make()
        ' rings of length 120, 120.1 (both round to 120) and 8
        For Each cleanUp In New Func(Of IGeometry, IGeometry)() {AddressOf cfg.polygonCleanUp, AddressOf ApFunctions.polygonCleanUp}
            ' Perimeters are 120, about 120.1 and 8; both first two round to 120, the maximum, so
            ' the 2 x 2 hole is dropped and the same object is changed in place.
            Dim p = Poly(Square(0, 0, 30), Ring(100, 0, 100, 30, 130.1, 30, 130, 0), Square(10, 10, 2, True))
            Assert.AreSame(p, cleanUp(p))
            Assert.AreEqual(2, p.GeometryCount)
            Assert.AreEqual(120, CType(p.Geometry(0), ICurve).Length, 0.000001)
        Next
    End Sub

    <Test>
    Public Sub RemovesTrailingPointsUpToTheFirstPoint()
        DataConfig.Make()
        ' The ring comes back to (0, 0) at index 4, and three more points trail after it.
        Dim p = Poly(Ring(0, 0, 0, 10, 10, 10, 10, 0, 0, 0, 3, -1, 4, -2, 5, -3))
        Dim r As IPointCollection = ApFunctions.removePoints(p)
        ' Points are kept up to and including the first return to the start point: indexes 0 to 4.
        Assert.AreEqual(5, r.PointCount)
        Assert.AreEqual({0.0, 0.0}, {r.Point(4).X, r.Point(4).Y})
        Assert.AreEqual(8, p.PointCount, "the input is not changed")
        Assert.AreEqual(6, CType(ApFunctions.removePoints(p, 1), IPointCollection).PointCount, "stops after nMaxPoints + 1")
        p = Poly(Ring(0, 0, 0, 10, 10, 10, 10, 0, 0.5, 0.2, 3, -1))
        ' (0.5, 0.2) lies within the tolerance 1.0 of the first point, so it counts as the return
        ' point and 5 points remain.
        Assert.AreEqual(5, CType(ApFunctions.removePoints(p, 400, 1.0), IPointCollection).PointCount, "within the tolerance")
    End Sub

    <Test>
    Public Sub SplitsRingsAndRemovesInteriorOnes()
        ' exterior 30 x 30, a 10 x 10 hole, a second exterior 5 x 5
        Dim p = Poly(Square(0, 0, 30), Square(10, 10, 10, True), Square(40, 0, 5))
        Dim sMax As String = ""
        ' sMax receives the key of the longest ring; ring 0, with perimeter 120, is the longest
        ' here.
        Dim parts = ApFunctions.getPolygons(p, sMax)
        Assert.AreEqual("0", sMax)
        Dim areas As New List(Of Double)
        For Each part As IArea In parts
            areas.Add(part.Area)
        Next
        ' Ring 0 (900) comes first, then the rest from the last ring back: ring 2 (25), then the
        ' hole, ring 1 (-100).
        Assert.AreEqual({900.0, 25.0, -100.0}, areas.ToArray(), "longest first, then from the last ring")
        Dim oneRing = Poly(Square(0, 0, 30))
        ' A single-ring polygon is returned itself, under key "0".
        Assert.AreSame(oneRing, ApFunctions.getPolygons(oneRing, sMax)("0"))
        Dim g As IGeometry = p
        ' The hole is dropped and 1 is returned; the two exteriors give 900 + 25 = 925.
        Assert.AreEqual(1, ApFunctions.PolygonCleanUpInternal(g))
        Assert.AreEqual(2, p.GeometryCount)
        Assert.AreEqual(925.0, p.Area)
    End Sub
End Class
