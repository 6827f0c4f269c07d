Imports IxtaZa
Imports System.Linq
Imports System.Reflection
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

' extractByPolygon on a 10 x 10 grid of 10-unit cells, values 1 to 100.
<TestFixture>
Public Class RasterTests
    ' The cell values of a result (the stand-in grid keeps them row by row, NaN = NoData).
    Private Shared Function Cells(g As IGeoDataset) As Double()
        Return CType(g.GetType().GetField("V", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(g), Double())
    End Function

    Private Shared Function OpenGrid() As IGeoDataset
        Dim sFolder As String = Session.NewFolder("grids")
        WriteGrid(Path.Combine(sFolder, "elev.asc"), 10, 10, Enumerable.Range(1, 100).ToArray())
        Dim ws As IRasterWorkspace = ApConfig.apProgMgr.pUtils.OpenRasterWorkspace(sFolder)
        Return ApConfig.apProgMgr.pUtils.OpenRasterDataset("elev", "", ws)
    End Function

    ' Exactly the cells whose centres pass inside keep their values.
    Private Shared Sub AssertKept(result As IGeoDataset, inside As Func(Of Double, Double, Boolean), nKept As Integer)
        Dim v = Cells(result)
        Dim n As Integer = 0
        For k = 0 To 99
            Dim x As Double = (k Mod 10) * 10 + 5, y As Double = 100 - (k \ 10) * 10 - 5
            If inside(x, y) Then
                Assert.AreEqual(k + 1, v(k))
                n += 1
            Else
                Assert.IsNaN(v(k))
            End If
        Next
        Assert.AreEqual(nKept, n)
    End Sub

    <Test>
    Public Sub ExtractsCellsInsideOneOrSeveralRings()
        DataConfig.Make()
        Dim grid = OpenGrid()
        AssertKept(ApFunctions.extractByPolygon(grid, Poly(Square(20, 20, 30))), Function(x, y) x > 20 And x < 50 And y > 20 And y < 50, 9)
        ' 60 x 60 exterior with a 20 x 20 hole, and a second 20 x 20 exterior: the longest ring is
        ' extracted with a buffer of 2 x sqrt(400) = 40 (over the floor of one cell), the hole stays out
        Dim p = Poly(Square(0, 0, 60), Square(20, 20, 20, True), Square(70, 70, 20))
        AssertKept(ApFunctions.extractByPolygon(grid, p, 1), Function(x, y) Math.Max(0, x - 60) ^ 2 + Math.Max(0, y - 60) ^ 2 < 1600 And _
            Not (x > 20 And x < 40 And y > 20 And y < 40), 93)
    End Sub
End Class
