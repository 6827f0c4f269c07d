Imports IxtaZa
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

' Zoom, selection and graphics on the document's focus map.
<TestFixture>
Public Class MapTests
    Private Shared Sub AssertExtent(expected As IEnvelope, actual As IEnvelope)
        ' All four bounds are compared exactly, with no tolerance.
        Assert.AreEqual({expected.XMin, expected.YMin, expected.XMax, expected.YMax}, {actual.XMin, actual.YMin, actual.XMax, actual.YMax})
    End Sub

    <Test>
    Public Sub ZoomsToLayerSelectionAndFullExtentAndClearsSelection()
        Dim cfg = DataConfig.Make()
        Dim pMap As IMap = ApConfig.pMap
        Dim view As IActiveView = pMap
        Dim oldExtent As IEnvelope = view.Extent
        Dim basins As IFeatureLayer = ApConfig.apProgMgr.pUtils.GetpLayerByName(pMap, "Basins", False)
        Dim streams As IFeatureLayer = ApConfig.apProgMgr.pUtils.GetpLayerByName(pMap, "Streams", False)
        Dim sel As IFeatureSelection = streams
        Try
            cfg.zoom2Layer(basins)
            ' zoom2Layer sets the view to exactly the layer's extent.
            AssertExtent(CType(basins, IGeoDataset).Extent, view.Extent)
            sel.SelectFeatures({0})
            cfg.zoom2Selected()
            ' Feature 0 is the first row the search returns, so the view must match its envelope.
            AssertExtent(CType(streams.FeatureClass.Search(Nothing, False).NextRow(), IFeature).Shape.Envelope, view.Extent)
            cfg.zoom2FullExtent()
            ' Union changes the envelope it is called on, so the basins extent is cloned before
            ' the streams extent is added.
            Dim full As IEnvelope = CType(CType(basins, IGeoDataset).Extent, ESRI.ArcGIS.esriSystem.IClone).Clone()
            full.Union(CType(streams, IGeoDataset).Extent)
            AssertExtent(full, view.Extent)
            ' clearSelection is shared and clears the streams selection without being given the
            ' layer.
            ApConfig.clearSelection()
            Assert.AreEqual(0, sel.SelectionSet.Count)
            cfg.setSelectionColor(streams)
            ' RGB packs red + green × 256: 255 + 65280 = 65535, full red and green.
            Assert.AreEqual(255 + 255 * 256, sel.SelectionColor.RGB, "yellow")
        Finally
            ' Restores the selection and extent for the other tests.
            sel.Clear()
            view.Extent = oldExtent
        End Try
    End Sub

    <Test>
    Public Sub RemovesElementsByExactOrPartialName()
        DataConfig.Make()
        Dim pMap As IMap = ApConfig.pMap
        Dim gc As IGraphicsContainer = CType(pMap, IActiveView).GraphicsContainer
        For Each s In {"Label A", "label", "Other", "labelled B", "LABEL"}
            gc.AddElement(New ElementClass With {.Name = s})
        Next
        Try
            ' An exact match ignores case: "label" and "LABEL" are removed, "Label A" and
            ' "labelled B" are not.
            Assert.AreEqual(2, ApFunctions.removeElementsByName(pMap, "Label", True))
            ' A partial match then removes "Label A" and "labelled B", leaving "Other".
            Assert.AreEqual(2, ApFunctions.removeElementsByName(pMap, "LABEL", False))
            Assert.AreEqual(0, ApFunctions.removeElementsByName(pMap, "label", True))
            Assert.AreEqual(0, ApFunctions.removeElementsByName(Nothing, "Other", True))
        Finally
            ' An empty partial name matches whatever is left, so it also clears the test's
            ' elements.
            Assert.AreEqual(1, ApFunctions.removeElementsByName(pMap, "", False), "Other left")
        End Try
    End Sub
End Class
