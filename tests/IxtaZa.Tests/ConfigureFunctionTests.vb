Imports System.Linq
Imports IxtaZa

''' <summary>Configure Function Parameters. The shipped configuration is reloaded after each test.</summary>
<TestFixture>
Public Class ConfigureFunctionTests
    ''' <summary>
    ''' Paths into the loaded configuration, built down from the HydroConfig node; MapView selects
    ''' the map view whose TagName is Layers.
    ''' </summary>
    Private Const HydroConfig As String = "ApApplications/HydroConfig/"
    Private Const MapView As String = HydroConfig & "MapViews/MapView[@TagName='Layers']/"
    ''' <summary>
    ''' The dataset list of the DFHARBB-Application group; its ActiveNode attribute names the chosen
    ''' configuration.
    ''' </summary>
    Private Const Datasets As String = HydroConfig & "ProgParams/ApFunctionConfigs/ApFunctionConfig[@TagName='DFHARBB-Application']/ApFunctionDatasets"

    <TearDown>
    Public Sub ReloadConfiguration()
        ' Every test changes the shared configuration in memory, so the shipped XML is reloaded,
        ' through the helper of ListAndComboTests, before the next test runs.
        ListAndComboTests.Reload()
    End Sub

    ''' <summary>What the function reads for the map element ("": the application).</summary>
    Private Shared Function MinLength(ByVal sMapElement As String) As String
        ' Callers pass "" and "Layers" to tell the application's value from the map's.
        Return ApConfig.apProgMgr.GetFunctionParam("HydroConfig", "DrainageLines", "MINLENGTH", sMapElement)
    End Function

    ''' <summary>An attribute of each child of the node at sPath; none when it is missing.</summary>
    Private Shared Function Children(ByVal sPath As String, Optional ByVal sAttr As String = "id") As String()
        Dim x As ApFramework9.ApXmlMgr = ApConfig.apProgMgr.pXMLMgr
        Dim pNode As MSXML2.IXMLDOMNode = x.GetNodeByName(sPath)
        If pNode Is Nothing Then Return New String() {}
        ' Maps each child, by position, to its attribute, giving "" where the attribute is absent,
        ' so a child without it still fills a place in the array.
        Return Enumerable.Range(0, pNode.childNodes.length).Select(Function(i) x.GetAttributeValue(pNode.childNodes.item(i), sAttr, "")).ToArray()
    End Function

    Private Shared Function ActiveNode(ByVal sPath As String) As String
        ' Gives "" when the node has no ActiveNode attribute.
        Return ApConfig.apProgMgr.pXMLMgr.GetAttributeValue(ApConfig.apProgMgr.pXMLMgr.GetNodeByName(sPath), "ActiveNode", "")
    End Function

    Private Shared Function Combo(ByVal f As Form, ByVal sName As String) As ComboBox
        Return Dialogs.FindControl(Of ComboBox)(f, Function(c) c.Name = sName)
    End Function

    ''' <summary>Notes each list ("text: items"), chooses configuration and level, clicks OK.</summary>
    Private Shared Function ChooseAndOK(ByVal sConfig As String, ByVal sLevel As String, Optional ByVal shown As List(Of String) = Nothing) As Action(Of Form)
        Return Sub(f)
                   ' When no list is passed, the loop runs over an empty array, so shown is never
                   ' touched while it is Nothing.
                   For Each c In If(shown Is Nothing, {}, {"cboApplications", "cboFunctions", "cboConfigs", "cboLevels"})
                       shown.Add(Combo(f, c).Text & ": " & String.Join(", ", Combo(f, c).Items.Cast(Of String)()))
                   Next
                   Combo(f, "cboConfigs").SelectedItem = sConfig
                   ' Nothing keeps the level that the form preselects.
                   If sLevel IsNot Nothing Then Combo(f, "cboLevels").SelectedItem = sLevel
                   ' OK is clicked last, so both selections are in place when it is pressed.
                   Dialogs.Click("OK")(f)
               End Sub
    End Function

    <Test>
    Public Sub OkCopiesTheChosenConfigurationToTheMapAndTheFunctionReadsIt()
        Dim shown As New List(Of String)
        ' The first handler drives the form and the second answers the follow-up question with
        ' Yes; d.Seen records each dialog in the order it appears.
        Using d As New Dialogs(ChooseAndOK("Streams and gauges", Nothing, shown), Dialogs.Click("Yes"))
            Session.Command(Of ApNFunctionConfig)().OnClick()
            ' Two dialogs: the form, then the confirmation, whose recorded text begins with
            ' "Function Configurations:".
            Assert.AreEqual(2, d.Seen.Count, String.Join(" | ", d.Seen))
            StringAssert.StartsWith("Function Configurations:", d.Seen(1))
        End Using
        ' The active configuration and the map level are preselected.
        CollectionAssert.AreEqual(New String() {"HydroConfig: HydroConfig, Watersheds, FloodReports",
            "DFHARBB-Application: DFHARBB-Application", "Streams: Streams, Streams and gauges",
            "Map: Application, Map, Both Application and Map"}, shown)
        ' With the map level preselected, only the map copy changes: 250 at Layers, while the
        ' application still reads 100.
        Assert.AreEqual("250", MinLength("Layers"))
        Assert.AreEqual("100", MinLength(""))
        Assert.AreEqual("Streams and gauges", ActiveNode(Datasets))
        Assert.AreEqual("DFHARBB-Application", ActiveNode(HydroConfig & "ProgParams/ApFunctionConfigs"))
        Assert.AreEqual("Configuration update is completed.", Session.App.StatusMessage)
    End Sub

    <Test>
    Public Sub TheCopyRemovesEveryLayerIdOfTheConfigurationFromTheMapViews()
        ' One command object serves both clicks, so the second copy runs on the same instance.
        Dim cmd As ApNFunctionConfig = Session.Command(Of ApNFunctionConfig)()
        ' "Streams" uses layer 201 only, "Streams and gauges" 201 and 202.
        Using d As New Dialogs(ChooseAndOK("Streams", "Application"), Dialogs.Click("Yes"))
            cmd.OnClick()
        End Using
        ' After copying Streams, its layer 201 is gone from the map view and 202 remains.
        CollectionAssert.AreEqual(New String() {"202"}, Children(MapView & "ApLayers"))
        Using d As New Dialogs(ChooseAndOK("Streams and gauges", "Application"), Dialogs.Click("Yes"))
            cmd.OnClick()
        End Using
        ' Even at the Application level, the map view loses every layer id of the copied
        ' configuration, including 202.
        CollectionAssert.IsEmpty(Children(MapView & "ApLayers"))
        ' The application's DrainageLines is replaced; the map element reads it.
        CollectionAssert.AreEqual(New String() {"ExportToExcel", "DrainageLines"}, Children(HydroConfig & "ProgParams/FunctionConfigs", "TagName"))
        ' With no FunctionConfigs left under the map view, the map element reads the application's
        ' value, so both levels give 250.
        CollectionAssert.IsEmpty(Children(MapView & "FunctionConfigs"))
        Assert.AreEqual("250", MinLength(""))
        Assert.AreEqual("250", MinLength("Layers"))
    End Sub

    <Test>
    Public Sub HelpCancelNoAndAnApplicationWithoutConfigurationsCopyNothing()
        Dim cmd As ApNFunctionConfig = Session.Command(Of ApNFunctionConfig)()
        ' Starts True, so the final assert passes only if the Watersheds handler ran and found
        ' both lists disabled.
        Dim bEnabled As Boolean = True
        ' Help shows its message over the form; then Cancel.
        Using d As New Dialogs(Sub(f)
                                   Combo(f, "cboConfigs").SelectedItem = "Streams and gauges"
                                   ' The second handler answers Help's message box with OK, so
                                   ' Cancel runs on the form afterwards.
                                   Dialogs.Click("Help")(f)
                                   Dialogs.Click("Cancel")(f)
                               End Sub, Dialogs.Click("OK"))
            cmd.OnClick()
            Assert.AreEqual(2, d.Seen.Count, String.Join(" | ", d.Seen))
            StringAssert.StartsWith("Set configuration to a function.:", d.Seen(1))
        End Using
        ' Answering No at the confirmation must leave the configuration as it was, which the
        ' checks at the end confirm.
        Using d As New Dialogs(ChooseAndOK("Streams and gauges", "Both Application and Map"), Dialogs.Click("No"))
            cmd.OnClick()
            Assert.AreEqual(2, d.Seen.Count)
        End Using
        ' Watersheds has no configurations: the lists are disabled and OK only closes the form.
        Using d As New Dialogs(Sub(f)
                                   Combo(f, "cboApplications").SelectedItem = "Watersheds"
                                   ' Read straight after switching the application, before OK
                                   ' closes the form.
                                   bEnabled = Combo(f, "cboFunctions").Enabled OrElse Combo(f, "cboConfigs").Enabled
                                   Dialogs.Click("OK")(f)
                               End Sub)
            cmd.OnClick()
            ' Only the form is seen; no confirmation or error follows.
            Assert.AreEqual(1, d.Seen.Count)
        End Using
        Assert.IsFalse(bEnabled)
        ' A function group without configurations: OK copies nothing and shows no error.
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<ApFunctionConfig TagName='Empty'><ApFunctionDatasets/></ApFunctionConfig>")
        ' The group is built with System.Xml and wrapped so it can be appended to the
        ' configuration's own node type; TearDown reloads the file, so the addition does not
        ' outlive this test.
        ApConfig.apProgMgr.pXMLMgr.GetNodeByName(HydroConfig & "ProgParams/ApFunctionConfigs").appendChild(MSXML2.DomNode.Wrap(doc.DocumentElement))
        Using d As New Dialogs(Sub(f)
                                   Combo(f, "cboFunctions").SelectedItem = "Empty"
                                   Dialogs.Click("OK")(f)
                               End Sub)
            cmd.OnClick()
            Assert.AreEqual(1, d.Seen.Count, String.Join(" | ", d.Seen))
        End Using
        ' All four checks give the shipped values: none of the runs above changed the
        ' configuration.
        Assert.AreEqual("100", MinLength(""))
        Assert.AreEqual("100", MinLength("Layers"))
        Assert.AreEqual("Streams", ActiveNode(Datasets))
        CollectionAssert.AreEqual(New String() {"201", "202"}, Children(MapView & "ApLayers"))
    End Sub
End Class
