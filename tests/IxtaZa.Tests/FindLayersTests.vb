Imports System.Xml
Imports IxtaZa
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

''' <summary>ApConfig.findLayers and ApConfig.allLayersOk.</summary>
<TestFixture>
Public Class FindLayersTests
    ''' <summary>ApLayers read by the manager from an ApLayers element of our own.</summary>
    Private Shared Function LayersFrom(ByVal sXml As String) As ApFramework9.ApLayers
        Dim doc As New XmlDocument
        ' Wrapping the fragment in one ApLayers root lets it hold several ApLayer elements; the
        ' manager then reads each child, keyed by its TagName attribute.
        doc.LoadXml("<ApLayers>" & sXml & "</ApLayers>")
        Return ApConfig.apProgMgr.GetApLayers(MSXML2.DomNode.Wrap(doc.DocumentElement), "TagName")
    End Function

    ''' <summary>
    ''' One entry with TagName Rivers and map name Rios; its Desc text is what the choose-a-layer
    ''' prompt shows.
    ''' </summary>
    Private Const Rivers As String = "<ApLayer TagName=""Rivers"" Name=""Rios"" Desc=""Rivers to use"" LayerType=""FeatureLayer""/>"

    <Test>
    Public Sub ConfiguredLayersAreMatchedInTheMap()
        ' The command loads the shipped configuration and sets ApConfig.apProgMgr, which every
        ' later call in the test reads.
        Session.Command(Of ApNExportToExcel)()
        Dim aLayers As ApFramework9.ApLayers = ApConfig.apProgMgr.GetApLayers(ApConfig.apProgMgr.GetProgramParamNode("HydroConfig", "ApLayers", "Layers"), "TagName")
        Dim ex As ApplicationException
        ' iDebug: the layers found are shown
        Using d As New Dialogs(Dialogs.Click("OK"))
            ' findLayers does not throw for a failed search: it returns Nothing when every entry
            ' was matched and an ApplicationException otherwise.
            ex = ApConfig.findLayers(aLayers, "Find", "Topic", 1, "IxtaZa.chm", 1)
            Assert.AreEqual(1, d.Seen.Count)
            ' The debug message counts the entries found and lists them; Gauges shows up as a
            ' MapTable, not as a layer.
            StringAssert.StartsWith("2 returned.: ", d.Seen(0))
            StringAssert.Contains("MapTable=""Gauges""", d.Seen(0))
        End Using
        Assert.IsNull(ex)
        Dim found As New List(Of ApFramework9.ApLayer)
        For Each l As ApFramework9.ApLayer In aLayers
            found.Add(l)
        Next
        Assert.AreEqual(2, found.Count)
        Assert.AreEqual("Streams", found(0).pLayer.Name)
        ' Gauges matched a standalone table, so only pTable is set and pLayer stays Nothing.
        Assert.IsNull(found(1).pLayer)
        Assert.AreEqual("Gauges", CType(found(1).pTable, IDataset).Name)
        Dim sMsg As String = ""
        ' allLayersOk accepts an entry that has either pLayer or pTable, and leaves sMsg untouched
        ' when all pass.
        Assert.IsTrue(ApConfig.allLayersOk(aLayers, sMsg))
        Assert.AreEqual("", sMsg)
    End Sub

    <Test>
    Public Sub UnmatchedLayerIsPickedByTheUserOrCancelled()
        Session.Command(Of ApNExportToExcel)()
        Dim aLayers As ApFramework9.ApLayers = LayersFrom(Rivers)
        ' Rios is not in the map, so the user is asked to pick a layer; Choose answers with
        ' Basins.
        Using d As New Dialogs(Dialogs.Choose("Basins"))
            Assert.IsNull(ApConfig.findLayers(aLayers, "Find", "", 1, ""))
            Assert.AreEqual(1, d.Seen.Count)
            StringAssert.StartsWith("Find: Rivers to use: ", d.Seen(0))
        End Using
        For Each l As ApFramework9.ApLayer In aLayers
            ' The chosen map layer replaces the unmatched entry's pLayer.
            Assert.AreEqual("Basins", l.pLayer.Name)
        Next
        ' A fresh list is needed because the previous one is now matched and would not prompt
        ' again.
        aLayers = LayersFrom(Rivers)
        Dim ex As ApplicationException
        Using d As New Dialogs(Dialogs.Click("Cancel"))
            ex = ApConfig.findLayers(aLayers, "Find", "", 1, "")
        End Using
        Assert.IsNotNull(ex)
        Assert.AreEqual("No layer was chosen for 'Rivers to use'.", ex.Message)
        ' On Cancel, findLayers also sets the list it was given to Nothing, so it takes that
        ' argument ByRef.
        Assert.IsNull(aLayers)
    End Sub

    <Test>
    Public Sub AllLayersOkReportsTheFirstBadEntry()
        Session.Command(Of ApNExportToExcel)()
        Dim sMsg As String = "pre:"
        ' For Nothing the message is appended, so the "pre:" prefix is kept.
        Assert.IsFalse(ApConfig.allLayersOk(Nothing, sMsg))
        Assert.AreEqual("pre:apLayers is nothing.", sMsg)
        sMsg = ""
        Assert.IsFalse(ApConfig.allLayersOk(New ApFramework9.ApLayers, sMsg))
        Assert.AreEqual("apLayers.count=0.", sMsg)
        ' neither layer nor table; only the first bad entry is reported
        Dim aLayers = LayersFrom(Rivers & "<ApLayer TagName=""Lakes"" Name=""Lagos"" LayerType=""FeatureLayer""/>")
        sMsg = ""
        ' Lakes is bad too, but only the first failing entry is named, by its Name and with a
        ' leading space.
        Assert.IsFalse(ApConfig.allLayersOk(aLayers, sMsg))
        Assert.AreEqual(" Rios's pLayer/pTable is nothing.", sMsg)
        ' a layer without data is not valid
        For Each l As ApFramework9.ApLayer In aLayers
            ' A new FeatureLayer has no feature class, so pLayer is set but still fails the check.
            l.pLayer = New FeatureLayerClass With {.Name = "Ghost"}
        Next
        sMsg = ""
        Assert.IsFalse(ApConfig.allLayersOk(aLayers, sMsg))
        Assert.AreEqual(" Rios's pLayer is not valid.", sMsg)
    End Sub
End Class
