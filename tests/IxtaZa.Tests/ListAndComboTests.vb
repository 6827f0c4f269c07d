Imports IxtaZa
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile

''' <summary>
''' Job 15 (part): the combo and list helpers of ApFunctions/ApNFunctions (populateCombo, cboSetText,
''' GetInputFromList, AddSlash) and ApConfig.setAttribute / ApConfig.GetApplicationNames.
''' </summary>
<TestFixture>
Public Class ListAndComboTests
    ''' <summary>The sample's Streams table: NAME, LENGTH_KM, TYPE; TYPE is River, Creek, River, Canal (OIDs 0..3).</summary>
    Private m_streams As ITable

    <OneTimeSetUp>
    Public Sub OpenSampleTable()
        ' A copy of our own, so that nothing another test does to the document's data matters here.
        Dim sFolder As String = Session.NewFolder("combo")
        For Each f In Directory.GetFiles(Path.Combine(Session.BinFolder, "..", "stubs", "ArcMap", "sample"))
            File.Copy(f, Path.Combine(sFolder, Path.GetFileName(f)))
        Next
        Dim pWs As IFeatureWorkspace = CType(New ShapefileWorkspaceFactoryClass().OpenFromFile(sFolder, 0), IFeatureWorkspace)
        m_streams = pWs.OpenTable("Streams")
        ' The configuration is loaded by the first command created (ApConfig keeps it shared).
        Session.Command(Of ApNResetTargets)()
    End Sub

    Private Shared Function Items(ByVal cbo As ComboBox) As String()
        Dim a As New List(Of String)
        For Each o In cbo.Items
            a.Add(CStr(o))
        Next
        Return a.ToArray()
    End Function

    Private Shared Function NewCombo(ByVal ParamArray values() As String) As ComboBox
        Dim cbo As New ComboBox
        For Each v In values
            cbo.Items.Add(v)
        Next
        Return cbo
    End Function

    ' ------------------------------------------------------------------ populateCombo

    <Test>
    Public Sub PopulateComboListsEveryValueOfTheFieldInRowOrderWithRepeats()
        Dim cbo As ComboBox = NewCombo("old entry")
        ApFunctions.populateCombo(cbo, m_streams, "TYPE")
        ' bReset (default True) clears what was there; a repeated value is listed again.
        CollectionAssert.AreEqual(New String() {"River", "Creek", "River", "Canal"}, Items(cbo))
        Assert.AreEqual(-1, cbo.SelectedIndex, "no dispText: nothing selected")
    End Sub

    <Test>
    Public Sub PopulateComboWithAQueryFilterListsOnlyTheMatchingRows()
        Dim cbo As New ComboBox
        Dim pQF As IQueryFilter = New QueryFilterClass()
        pQF.WhereClause = "TYPE = 'River'"
        ApFunctions.populateCombo(cbo, m_streams, "NAME", pQF)
        CollectionAssert.AreEqual(New String() {"Rio Amacuzac", "Rio Chalma"}, Items(cbo))
    End Sub

    <Test>
    Public Sub PopulateComboFillsNameToOidWithTheFirstOidOfARepeatedValue()
        Dim cbo As New ComboBox
        Dim ht As New Hashtable
        ApFunctions.populateCombo(cbo, m_streams, "TYPE", Nothing, "", False, True, ht)
        Assert.AreEqual(3, ht.Count)
        Assert.AreEqual(0, ht("River"), "the second River (OID 2) does not replace the first")
        Assert.AreEqual(1, ht("Creek"))
        Assert.AreEqual(3, ht("Canal"))
        ' The repeat still reaches the list.
        Assert.AreEqual(4, cbo.Items.Count)
    End Sub

    <Test>
    Public Sub PopulateComboWithAFilterAndNameToOidKeepsTheFilteredOids()
        Dim cbo As New ComboBox
        Dim ht As New Hashtable
        Dim pQF As IQueryFilter = New QueryFilterClass()
        pQF.WhereClause = "TYPE = 'River'"
        ApFunctions.populateCombo(cbo, m_streams, "NAME", pQF, "", False, True, ht)
        Assert.AreEqual(2, ht.Count)
        Assert.AreEqual(0, ht("Rio Amacuzac"))
        Assert.AreEqual(2, ht("Rio Chalma"))
    End Sub

    <Test>
    Public Sub PopulateComboSelectsTheDisplayTextWhateverItsCase()
        Dim cbo As New ComboBox
        ApFunctions.populateCombo(cbo, m_streams, "TYPE", Nothing, "canal")
        Assert.AreEqual(3, cbo.SelectedIndex)
        Assert.AreEqual("Canal", cbo.Text)
    End Sub

    <Test>
    Public Sub PopulateComboAddsAMissingDisplayTextOnlyWithBAdd()
        Dim cbo As New ComboBox
        ApFunctions.populateCombo(cbo, m_streams, "TYPE", Nothing, "Lake")
        Assert.AreEqual(4, cbo.Items.Count, "without bAdd nothing is added")
        Assert.AreEqual(0, cbo.SelectedIndex, "without bAdd the first entry is selected")

        ApFunctions.populateCombo(cbo, m_streams, "TYPE", Nothing, "Lake", True)
        Assert.AreEqual(5, cbo.Items.Count)
        ' The search upper-cases the text, and that is what is added.
        Assert.AreEqual("LAKE", cbo.Items(4))
        Assert.AreEqual(4, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub PopulateComboWithoutResetAppendsToTheList()
        Dim cbo As ComboBox = NewCombo("<all>")
        ApFunctions.populateCombo(cbo, m_streams, "TYPE", Nothing, "", False, False)
        CollectionAssert.AreEqual(New String() {"<all>", "River", "Creek", "River", "Canal"}, Items(cbo))
    End Sub

    <Test>
    Public Sub PopulateComboWithAnUnknownFieldLeavesTheListClearedAndDoesNotThrow()
        Dim cbo As ComboBox = NewCombo("old entry")
        Assert.DoesNotThrow(Sub() ApFunctions.populateCombo(cbo, m_streams, "NO_SUCH_FIELD"))
        Assert.AreEqual(0, cbo.Items.Count)
    End Sub

    ' ------------------------------------------------------------------ cboSetText

    <Test>
    Public Sub CboSetTextIgnoresCaseByDefault()
        Dim cbo As ComboBox = NewCombo("River", "Creek", "Canal")
        ApFunctions.cboSetText(cbo, "cReEk")
        Assert.AreEqual(1, cbo.SelectedIndex)
        Assert.AreEqual(3, cbo.Items.Count)
    End Sub

    <Test>
    Public Sub CboSetTextCaseSensitiveNeedsTheExactCase()
        Dim cbo As ComboBox = NewCombo("River", "Creek", "Canal")
        ApFunctions.cboSetText(cbo, "Canal", True)
        Assert.AreEqual(2, cbo.SelectedIndex)
        ' Not found in this case: the first item is selected.
        ApFunctions.cboSetText(cbo, "canal", True)
        Assert.AreEqual(0, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub CboSetTextWithNoMatchSelectsTheFirstItem()
        Dim cbo As ComboBox = NewCombo("River", "Creek", "Canal")
        cbo.SelectedIndex = 2
        ApFunctions.cboSetText(cbo, "Lake")
        Assert.AreEqual(0, cbo.SelectedIndex)
        Assert.AreEqual(3, cbo.Items.Count)
    End Sub

    <Test>
    Public Sub CboSetTextWithBlankTextSelectsTheFirstItem()
        Dim cbo As ComboBox = NewCombo("River", "Creek")
        cbo.SelectedIndex = 1
        ApFunctions.cboSetText(cbo, "   ")
        Assert.AreEqual(0, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub CboSetTextOnAnEmptyListWithNoMatchDoesNothing()
        Dim cbo As New ComboBox
        Assert.DoesNotThrow(Sub() ApFunctions.cboSetText(cbo, "River"))
        Assert.AreEqual(-1, cbo.SelectedIndex)
        Assert.AreEqual(0, cbo.Items.Count)
    End Sub

    <Test>
    Public Sub CboSetTextWithBAddAddsTheUpperCasedTextAndSelectsIt()
        Dim cbo As ComboBox = NewCombo("River", "Creek")
        ApFunctions.cboSetText(cbo, "Lake", False, True)
        Assert.AreEqual(3, cbo.Items.Count)
        Assert.AreEqual("LAKE", cbo.Items(2))
        Assert.AreEqual(2, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub CboSetTextCaseSensitiveWithBAddAddsTheTextAsGiven()
        Dim cbo As ComboBox = NewCombo("River", "Creek")
        ApFunctions.cboSetText(cbo, "river", True, True)
        Assert.AreEqual(3, cbo.Items.Count)
        Assert.AreEqual("river", cbo.Items(2))
        Assert.AreEqual(2, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub CboSetTextWithBAddDoesNotAddAnExistingEntry()
        Dim cbo As ComboBox = NewCombo("River", "Creek")
        ApFunctions.cboSetText(cbo, "creek", False, True)
        Assert.AreEqual(2, cbo.Items.Count)
        Assert.AreEqual(1, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub CboSetTextTrimsSpacesOfTheTextAndTheItemsOnlyWhenAsked()
        Dim cbo As ComboBox = NewCombo("  River ", " Creek  ")
        ApFunctions.cboSetText(cbo, " creek ", False, False, True)
        Assert.AreEqual(1, cbo.SelectedIndex)

        ' Without bTrimSpaces the padded texts differ: no match, the first item.
        ApFunctions.cboSetText(cbo, "creek", False, False, False)
        Assert.AreEqual(0, cbo.SelectedIndex)
    End Sub

    <Test>
    Public Sub CboSetTextWithBAddAndBTrimSpacesAddsTheTrimmedText()
        Dim cbo As ComboBox = NewCombo("River")
        ApFunctions.cboSetText(cbo, "  Lake  ", True, True, True)
        Assert.AreEqual("Lake", cbo.Items(1))
        Assert.AreEqual(1, cbo.SelectedIndex)
    End Sub

    ' ------------------------------------------------------------------ GetInputFromList

    ''' <summary>Checks what the list dialog shows, then picks sItem (or cancels when sItem is Nothing).</summary>
    Private Shared Function ListAnswer(ByVal shown As List(Of String), ByVal selectedShown As List(Of Integer),
                                       ByVal sItem As String) As Action(Of Form)
        Return Sub(f)
                   Dim lst = Dialogs.FindControl(Of ListBox)(f, Function(l) True)
                   For Each o In lst.Items
                       shown.Add(CStr(o))
                   Next
                   selectedShown.Add(lst.SelectedIndex)
                   If sItem Is Nothing Then
                       Dialogs.Click("Cancel")(f)
                   Else
                       Dialogs.Choose(sItem)(f)
                   End If
               End Sub
    End Function

    <Test>
    Public Sub GetInputFromListShowsTheListWithTheSelectedItemPreselectedAndReturnsTheChoice()
        Dim shown As New List(Of String), sel As New List(Of Integer)
        Dim sResult As String
        Using d As New Dialogs(ListAnswer(shown, sel, "Chalma"))
            sResult = ApNFunctions.GetInputFromList(New ArrayList From {"Amacuzac", "Chalma", "Tehuixtla"},
                                                    "Pick a basin", Session.App, "Tehuixtla")
            Assert.AreEqual(1, d.Seen.Count)
            StringAssert.StartsWith("Pick a basin:", d.Seen(0))
        End Using
        CollectionAssert.AreEqual(New String() {"Amacuzac", "Chalma", "Tehuixtla"}, shown)
        Assert.AreEqual(2, sel(0), "the selected item is preselected")
        Assert.AreEqual("Chalma", sResult)
    End Sub

    <Test>
    Public Sub GetInputFromListPreselectsTheFirstItemWhenTheSelectedItemIsNotInTheList()
        Dim shown As New List(Of String), sel As New List(Of Integer)
        Dim sResult As String
        Using d As New Dialogs(ListAnswer(shown, sel, "Tehuixtla"))
            sResult = ApNFunctions.GetInputFromList(New ArrayList From {"Amacuzac", "Chalma", "Tehuixtla"}, "Pick", Nothing, "Salto")
        End Using
        Assert.AreEqual(0, sel(0))
        Assert.AreEqual("Tehuixtla", sResult)
    End Sub

    <Test>
    Public Sub GetInputFromListPreselectsTheLastOfRepeatedSelectedItems()
        Dim shown As New List(Of String), sel As New List(Of Integer)
        Using d As New Dialogs(ListAnswer(shown, sel, Nothing))
            ApNFunctions.GetInputFromList(New ArrayList From {"A", "B", "A", "C"}, "Pick", Nothing, "A")
        End Using
        Assert.AreEqual(2, sel(0))
    End Sub

    <Test>
    Public Sub GetInputFromListReturnsEmptyWhenTheUserCancels()
        Dim shown As New List(Of String), sel As New List(Of Integer)
        Dim sResult As String = "unset"
        Using d As New Dialogs(ListAnswer(shown, sel, Nothing))
            sResult = ApNFunctions.GetInputFromList(New ArrayList From {"Amacuzac", "Chalma"}, "Pick", Session.App, "Chalma")
        End Using
        Assert.AreEqual(2, shown.Count, "the dialog was shown")
        Assert.AreEqual("", sResult)
    End Sub

    <Test>
    Public Sub GetInputFromListWithAnEmptyListStillOpensTheDialogAndReturnsEmpty()
        Dim shown As New List(Of String), sel As New List(Of Integer)
        Dim sResult As String = "unset"
        Using d As New Dialogs(ListAnswer(shown, sel, Nothing))
            sResult = ApNFunctions.GetInputFromList(New ArrayList, "Nothing to pick")
            Assert.AreEqual(1, d.Seen.Count)
        End Using
        Assert.AreEqual(0, shown.Count)
        Assert.AreEqual("", sResult)
    End Sub

    <Test>
    Public Sub GetInputFromListWithNoListReturnsEmptyWithoutADialog()
        Dim sResult As String = "unset"
        Using d As New Dialogs()
            sResult = ApNFunctions.GetInputFromList(Nothing)
            Assert.AreEqual(0, d.Seen.Count)
        End Using
        Assert.AreEqual("", sResult)
    End Sub

    ' ------------------------------------------------------------------ AddSlash

    <Test>
    Public Sub AddSlashAddsTheSlashOnlyWhenItIsMissing()
        Assert.AreEqual("C:\data\", ApNFunctions.AddSlash("C:\data"))
        Assert.AreEqual("C:\data\", ApNFunctions.AddSlash("C:\data\"))
        Assert.AreEqual("ApApplications/", ApNFunctions.AddSlash("ApApplications", "/"))
        Assert.AreEqual("ApApplications/", ApNFunctions.AddSlash("ApApplications/", "/"))
        ' Another separator at the end is not the one asked for.
        Assert.AreEqual("a\/", ApNFunctions.AddSlash("a\", "/"))
        Assert.AreEqual("\", ApNFunctions.AddSlash(""))
    End Sub

    <Test>
    Public Sub AddSlashOfNothingGivesNothing()
        Assert.IsNull(ApNFunctions.AddSlash(Nothing))
    End Sub

    ' ------------------------------------------------------------------ ApConfig.setAttribute

    <Test>
    Public Sub SetAttributeSetsAndReplacesTheAttributeOfAnElement()
        Try
            Dim pNode As MSXML2.IXMLDOMNode = ApConfig.apProgMgr.pXMLMgr.GetNodeByName("ApApplications/HydroConfig/ProgParams/FunctionConfigs")
            Assert.IsNotNull(pNode)
            ApConfig.setAttribute(pNode, "ActiveNode", "DrainageLines")
            Assert.AreEqual("DrainageLines", ApConfig.apProgMgr.pXMLMgr.GetAttributeValue(pNode, "ActiveNode", "none"))
            ApConfig.setAttribute(pNode, "ActiveNode", "ExportToExcel")
            Assert.AreEqual("ExportToExcel", ApConfig.apProgMgr.pXMLMgr.GetAttributeValue(pNode, "ActiveNode", "none"))
            ' The node found by the path is the one changed.
            Assert.IsNotNull(ApConfig.apProgMgr.pXMLMgr.GetNodeByName("ApApplications/HydroConfig/ProgParams/FunctionConfigs[@ActiveNode='ExportToExcel']"))
        Finally
            Reload()
        End Try
    End Sub

    <Test>
    Public Sub SetAttributeOfANodeThatIsNoElementDoesNothing()
        Try
            Dim pLog As MSXML2.IXMLDOMNode = ApConfig.apProgMgr.pXMLMgr.GetNodeByName("ApApplications/HydroConfig/ProgParams/LogFile")
            Dim pText As MSXML2.IXMLDOMNode = pLog.childNodes.item(0)
            Assert.AreEqual("#text", pText.nodeName)
            Assert.DoesNotThrow(Sub() ApConfig.setAttribute(pText, "ActiveNode", "x"))
            Assert.AreEqual("ApN", pLog.text)
            Assert.AreEqual("none", ApConfig.apProgMgr.pXMLMgr.GetAttributeValue(pLog, "ActiveNode", "none"))
            Assert.AreEqual("ApN", ApConfig.apProgMgr.GetProgramParam("HydroConfig", "LogFile"))
            ' Nothing is no element either.
            Assert.DoesNotThrow(Sub() ApConfig.setAttribute(Nothing, "ActiveNode", "x"))
        Finally
            Reload()
        End Try
    End Sub

    ' ------------------------------------------------------------------ ApConfig.GetApplicationNames

    <Test>
    Public Sub GetApplicationNamesListsTheApplicationsOfTheConfigurationInOrder()
        Dim al As ArrayList = ApConfig.GetApplicationNames()
        CollectionAssert.AreEqual(New String() {"HydroConfig", "ArcHydro", "FloodReports"}, al)
        ' A new list each time: changing one does not change the next.
        al.Add("All Applications")
        Assert.AreEqual(3, ApConfig.GetApplicationNames().Count)
    End Sub

    <Test>
    Public Sub GetApplicationNamesFollowsTheConfigurationThatIsLoaded()
        Dim sFile As String = Path.Combine(Session.NewFolder("apps"), "TwoApps.xml")
        File.WriteAllText(sFile, "<ApApplications ConfigNodeName=""Beta""><Alpha><ProgParams/></Alpha><Beta><ProgParams/></Beta></ApApplications>")
        Try
            Assert.AreEqual("Beta", ApConfig.apProgMgr.LoadXml(sFile))
            CollectionAssert.AreEqual(New String() {"Alpha", "Beta"}, ApConfig.GetApplicationNames())
        Finally
            Reload()
        End Try
        CollectionAssert.AreEqual(New String() {"HydroConfig", "ArcHydro", "FloodReports"}, ApConfig.GetApplicationNames())
    End Sub

    <Test>
    Public Sub GetApplicationNamesIsEmptyWithoutAManager()
        Dim pMgr As ApFramework9.ApProgWorkMgr = ApConfig.apProgMgr
        Try
            ApConfig.apProgMgr = Nothing
            Dim al As ArrayList = ApConfig.GetApplicationNames()
            Assert.IsNotNull(al)
            Assert.AreEqual(0, al.Count)
        Finally
            ApConfig.apProgMgr = pMgr
        End Try
    End Sub

    ''' <summary>The shipped configuration again, as the program loaded it.</summary>
    Friend Shared Sub Reload()
        Assert.AreEqual("HydroConfig", ApConfig.apProgMgr.LoadXml(ApConfig.getAppPath() & "ApNConfig.xml"))
    End Sub
End Class
