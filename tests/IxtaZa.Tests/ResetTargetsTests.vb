Imports IxtaZa

''' <summary>Reset Target Locations. The shipped configuration is reloaded after each test.</summary>
<TestFixture>
Public Class ResetTargetsTests
    <TearDown>
    Public Sub ReloadConfiguration()
        ' The tests overwrite locations and remove an application node, so each test starts from a
        ' fresh load.
        ListAndComboTests.Reload()
    End Sub

    ''' <summary>A location as stored, at the application level or of sMapElement; Nothing when absent.</summary>
    Private Shared Function Location(ByVal sApp As String, ByVal sKind As String, Optional ByVal sMapElement As String = "") As String
        ' Looks in the application's ProgParams, or in the MapView whose TagName is sMapElement.
        Dim pNode As MSXML2.IXMLDOMNode = ApConfig.apProgMgr.pXMLMgr.GetNodeByName("ApApplications/" & sApp & "/" &
            If(sMapElement = "", "ProgParams", "MapViews/MapView[@TagName='" & sMapElement & "']") & "/" & sKind)
        Return If(pNode Is Nothing, Nothing, pNode.text)
    End Function

    Private Shared Sub AssertReset(ByVal sApp As String)
        For Each sKind In New String() {"VectorLocation", "RasterLocation", "TimeSeriesLocation"}
            ' A reset writes LocationFolder both at the application level and in its Layers map
            ' view.
            Assert.AreEqual("LocationFolder", Location(sApp, sKind), sApp & " " & sKind)
            Assert.AreEqual("LocationFolder", Location(sApp, sKind, "Layers"), sApp & " Layers " & sKind)
        Next
    End Sub

    ''' <summary>The command (the configuration loaded), Watersheds and FloodReports given other locations.</summary>
    Private Shared Function CommandAndOtherLocations() As ApNResetTargets
        Dim cmd As ApNResetTargets = Session.Command(Of ApNResetTargets)()
        For Each sApp In New String() {"Watersheds", "FloodReports"}
            ' Other locations make any reset of these applications visible.
            ApConfig.apProgMgr.SetVectorLocation(sApp, "E:\" & sApp & "\Vector", "")
            ApConfig.apProgMgr.SetRasterLocation(sApp, "E:\" & sApp & "\Raster", "")
            ApConfig.apProgMgr.SetTimeSeriesLocation(sApp, "E:\" & sApp & "\TimeSeries", "")
        Next
        Return cmd
    End Function

    <Test>
    Public Sub OneApplicationThenAllApplicationsAreReset()
        Dim cmd As ApNResetTargets = CommandAndOtherLocations()
        ' The list offers the three applications in configuration order, followed by All
        ' Applications.
        Dim apps() As String = {"HydroConfig", "Watersheds", "FloodReports", "All Applications"}
        Dim shown As New List(Of String), pre As New List(Of Integer)
        ' The list dialog is answered with FloodReports and the confirmation with OK.
        Using d As New Dialogs(ListAndComboTests.ListAnswer(shown, pre, "FloodReports"), Dialogs.Click("OK"))
            cmd.OnClick()
            Assert.AreEqual(2, d.Seen.Count, String.Join(" | ", d.Seen))
            StringAssert.StartsWith("Reset Target Locations:", d.Seen(1))
        End Using
        CollectionAssert.AreEqual(apps, shown)
        AssertReset("FloodReports")
        ' HydroConfig keeps its location, and its Layers view gets no VectorLocation.
        Assert.AreEqual("D:\HydroData\Vector", Location("HydroConfig", "VectorLocation"))
        Assert.IsNull(Location("HydroConfig", "VectorLocation", "Layers"))
        Assert.AreEqual("E:\Watersheds\Raster", Location("Watersheds", "RasterLocation"))
        ' The list is made afresh, the last choice preselected.
        shown.Clear()
        Using d As New Dialogs(ListAndComboTests.ListAnswer(shown, pre, "All Applications"), Dialogs.Click("OK"))
            cmd.OnClick()
        End Using
        CollectionAssert.AreEqual(apps, shown)
        ' The first list preselected index 0; the second preselects 2, the previous choice.
        CollectionAssert.AreEqual(New Integer() {0, 2}, pre)
        For Each sApp In ApConfig.GetApplicationNames()
            AssertReset(sApp)
        Next
    End Sub

    <Test>
    Public Sub NothingIsResetOnCancelAndTwoApplicationsAreOfferedToo()
        Dim cmd As ApNResetTargets = CommandAndOtherLocations()
        ' Cancelling the list ends the command with no confirmation.
        Using d As New Dialogs(Dialogs.Click("Cancel"))
            cmd.OnClick()
            Assert.AreEqual(1, d.Seen.Count, "no message")
        End Using
        Assert.AreEqual("D:\HydroData\Vector", Location("HydroConfig", "VectorLocation"))
        Assert.IsNull(Location("HydroConfig", "VectorLocation", "Layers"))
        ' Two applications: the list and the reset as with three.
        Dim pFlood As MSXML2.IXMLDOMNode = ApConfig.apProgMgr.pXMLMgr.GetNodeByName("ApApplications/FloodReports")
        ' With FloodReports removed, only two applications are left.
        pFlood.parentNode.removeChild(pFlood)
        Using d As New Dialogs(Dialogs.Choose("HydroConfig"), Dialogs.Click("OK"))
            cmd.OnClick()
            Assert.AreEqual(2, d.Seen.Count)
        End Using
        AssertReset("HydroConfig")
        Assert.AreEqual("E:\Watersheds\Vector", Location("Watersheds", "VectorLocation"))
    End Sub

    <Test>
    Public Sub ResetDefaultLocationNeedsTheManagerAndDefaultsToHydroConfig()
        CommandAndOtherLocations()
        ' No manager: the user is told.
        Using d As New Dialogs(Dialogs.Click("OK"))
            ' With no manager, only a message is shown and nothing is reset.
            ApNFunctions.ResetDefaultLocation(Session.App, Nothing, "Watersheds")
            StringAssert.StartsWith("Reset Target Locations:", d.Seen(0))
        End Using
        ' No name: HydroConfig.
        ApNFunctions.ResetDefaultLocation(Session.App, ApConfig.apProgMgr, "")
        AssertReset("HydroConfig")
        Assert.AreEqual("E:\Watersheds\Vector", Location("Watersheds", "VectorLocation"))
    End Sub
End Class
