Imports System.Linq
Imports IxtaZa
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile

''' <summary>The list and combo helpers, AddSlash, setAttribute, GetApplicationNames.</summary>
<TestFixture>
Public Class ListAndComboTests
    ''' <summary>The shipped configuration again, as the program loaded it.</summary>
    Friend Shared Sub Reload()
        Assert.AreEqual("HydroConfig", ApConfig.apProgMgr.LoadXml(ApConfig.getAppPath() & "ApNConfig.xml"))
    End Sub

    ''' <summary>Notes the list dialog's entries and preselected index, picks sItem (Nothing: Cancel).</summary>
    Friend Shared Function ListAnswer(ByVal shown As List(Of String), ByVal preselected As List(Of Integer), ByVal sItem As String) As Action(Of Form)
        Return Sub(f)
                   Dim lst = Dialogs.FindControl(Of ListBox)(f, Function(l) True)
                   shown.AddRange(lst.Items.Cast(Of String)())
                   preselected.Add(lst.SelectedIndex)
                   If sItem Is Nothing Then Dialogs.Click("Cancel")(f) Else Dialogs.Choose(sItem)(f)
               End Sub
    End Function

    <Test>
    Public Sub PopulateComboListsTheFieldsValuesWithTheirFirstOidAndSelectsTheDisplayText()
        ' The document's Streams: NAME, TYPE River, Creek, River, Canal (OIDs 0..3).
        Dim pTable As ITable = CType(New ShapefileWorkspaceFactoryClass().OpenFromFile(Session.DocFolder, 0), IFeatureWorkspace).OpenTable("Streams")
        ' Every row, repeats too; bReset (default) clears what was there.
        Dim cbo As New ComboBox
        cbo.Items.Add("<all>")
        ApFunctions.populateCombo(cbo, pTable, "TYPE")
        CollectionAssert.AreEqual(New String() {"River", "Creek", "River", "Canal"}, cbo.Items)
        ' Without bReset the values follow; a repeated value keeps its first OID.
        Dim ht As New Hashtable
        ApFunctions.populateCombo(cbo, pTable, "TYPE", Nothing, "", False, False, ht)
        Assert.AreEqual(8, cbo.Items.Count)
        Assert.AreEqual(0, ht("River"))
        Assert.AreEqual(3, ht("Canal"))
        ' A filter keeps its rows; the display text is selected whatever its case.
        Dim pQF As IQueryFilter = New QueryFilterClass()
        pQF.WhereClause = "TYPE = 'River'"
        ApFunctions.populateCombo(cbo, pTable, "NAME", pQF, "rio chalma")
        CollectionAssert.AreEqual(New String() {"Rio Amacuzac", "Rio Chalma"}, cbo.Items)
        Assert.AreEqual("Rio Chalma", cbo.Text)
        ' An unknown field leaves the list cleared; no error reaches the caller.
        Assert.DoesNotThrow(Sub() ApFunctions.populateCombo(cbo, pTable, "NO_SUCH_FIELD"))
        Assert.AreEqual(0, cbo.Items.Count)
    End Sub

    <Test>
    Public Sub CboSetTextSelectsTheMatchOrTheFirstItemOrAddsTheText()
        Dim cbo As New ComboBox
        cbo.Items.AddRange(New Object() {"Creek", "  River ", "Canal"})
        ' Case is ignored unless asked for; no match selects the first item.
        ApFunctions.cboSetText(cbo, "cAnAl")
        Assert.AreEqual(2, cbo.SelectedIndex)
        ApFunctions.cboSetText(cbo, "canal", True)
        Assert.AreEqual(0, cbo.SelectedIndex)
        ' Spaces count unless trimmed.
        ApFunctions.cboSetText(cbo, "river", False, False, True)
        Assert.AreEqual(1, cbo.SelectedIndex)
        ApFunctions.cboSetText(cbo, "river")
        Assert.AreEqual(0, cbo.SelectedIndex)
        ' bAdd adds a missing text (upper-cased unless case-sensitive, trimmed when asked) and selects it.
        ApFunctions.cboSetText(cbo, "canal", False, True)
        ApFunctions.cboSetText(cbo, "Lake", False, True)
        ApFunctions.cboSetText(cbo, "  Pond ", True, True, True)
        CollectionAssert.AreEqual(New String() {"Creek", "  River ", "Canal", "LAKE", "Pond"}, cbo.Items)
        Assert.AreEqual(4, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub GetInputFromListPreselectsTheLastOfTheSelectedItemAndReturnsTheChoiceOrEmpty()
        Dim shown As New List(Of String), pre As New List(Of Integer)
        Using d As New Dialogs(ListAnswer(shown, pre, "Tehuixtla"), ListAnswer(shown, pre, Nothing))
            Assert.AreEqual("Tehuixtla", ApNFunctions.GetInputFromList(New ArrayList From {"Chalma", "Amacuzac", "Chalma", "Tehuixtla"}, "Pick a basin", Session.App, "Chalma"))
            StringAssert.StartsWith("Pick a basin:", d.Seen(0))
            ' Cancelled, with an item not in the list (the first is preselected); no list: no dialog.
            Assert.AreEqual("", ApNFunctions.GetInputFromList(New ArrayList From {"Salto", "Tula"}, "Pick", Nothing, "Chalma"))
            Assert.AreEqual("", ApNFunctions.GetInputFromList(Nothing))
            Assert.AreEqual(2, d.Seen.Count)
        End Using
        CollectionAssert.AreEqual(New String() {"Chalma", "Amacuzac", "Chalma", "Tehuixtla", "Salto", "Tula"}, shown)
        CollectionAssert.AreEqual(New Integer() {2, 0}, pre)
    End Sub

    <Test>
    Public Sub AddSlashAddsTheSeparatorOnlyWhenMissing()
        Assert.AreEqual("C:\data\", ApNFunctions.AddSlash("C:\data"))
        Assert.AreEqual("C:\data\", ApNFunctions.AddSlash("C:\data\"))
        ' Another separator at the end is not the one asked for.
        Assert.AreEqual("ApApplications\/", ApNFunctions.AddSlash("ApApplications\", "/"))
        Assert.IsNull(ApNFunctions.AddSlash(Nothing))
    End Sub

    <Test>
    Public Sub SetAttributeSetsTheAttributeOfAnElementOnly()
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml("<ApFunctionDatasets ActiveNode=""Streams"">text</ApFunctionDatasets>")
        Dim pNode As MSXML2.IXMLDOMNode = MSXML2.DomNode.Wrap(doc.DocumentElement)
        ApConfig.setAttribute(pNode, "ActiveNode", "Streams and gauges")
        ' A text node or Nothing: nothing happens, no error.
        ApConfig.setAttribute(pNode.childNodes.item(0), "ActiveNode", "x")
        ApConfig.setAttribute(Nothing, "ActiveNode", "x")
        Assert.AreEqual("<ApFunctionDatasets ActiveNode=""Streams and gauges"">text</ApFunctionDatasets>", doc.OuterXml)
    End Sub

    <Test>
    Public Sub GetApplicationNamesListsTheApplicationsInOrderOrNoneWithoutAManager()
        Session.Command(Of ApNResetTargets)()
        CollectionAssert.AreEqual(New String() {"HydroConfig", "Watersheds", "FloodReports"}, ApConfig.GetApplicationNames())
        Dim pMgr As ApFramework9.ApProgWorkMgr = ApConfig.apProgMgr
        Try
            ApConfig.apProgMgr = Nothing
            CollectionAssert.IsEmpty(ApConfig.GetApplicationNames())
        Finally
            ApConfig.apProgMgr = pMgr
        End Try
    End Sub
End Class
