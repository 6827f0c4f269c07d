Imports IxtaZa
Imports ESRI.ArcGIS.SystemUI
Imports Microsoft.Win32

''' <summary>
''' Job 1: the toolbar IxtaZa and its menu Additional Utilities (items, order, groups, captions), and
''' their registration in the component category MxCommandBars and under PremierToolbars.
''' </summary>
<TestFixture>
Public Class ToolbarTests
    Private Const PremierToolbars As String = "Software\ESRI\ArcCatalog\Settings\PremierToolbars"

    ''' <summary>The items of a menu or toolbar definition, as the host reads them: "ID|Group" per position.</summary>
    Private Shared Function ItemsOf(ByVal count As Integer, ByVal getItemInfo As Action(Of Integer, IItemDef)) As String()
        Dim a As New List(Of String)
        For pos As Integer = 0 To count - 1
            Dim def As New ItemDefClass
            getItemInfo(pos, def)
            a.Add(def.ID & "|" & def.Group)
        Next
        Return a.ToArray()
    End Function

    Private Shared Function ClsidOf(ByVal t As Type) As String
        Return ArcMap.Host.ClassIdOf(t)
    End Function

    Private Shared Function RegKeyOf(ByVal t As Type) As String
        Return "HKEY_CLASSES_ROOT\CLSID\" & ClsidOf(t)
    End Function

    Private Shared Function IsRegistered(ByVal t As Type) As Boolean
        For Each id In ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.RegisteredClasses()
            If String.Equals(id, ClsidOf(t), StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ' ------------------------------------------------------------------ toolbar

    <Test>
    Public Sub TheToolbarIsIxtaZaWithTheMenuAsItsOnlyItem()
        Dim bar As IToolBarDef = New ApNToolBar()
        Assert.AreEqual("IxtaZa", bar.Caption)
        Assert.AreEqual("IxtaZa", bar.Name)
        Assert.AreEqual(1, bar.ItemCount)
        CollectionAssert.AreEqual(New String() {"IxtaZa.ApNMenu|False"}, ItemsOf(bar.ItemCount, AddressOf bar.GetItemInfo))
    End Sub

    <Test>
    Public Sub TheToolbarLeavesTheItemUnsetForAPositionItDoesNotHave()
        Dim bar As IToolBarDef = New ApNToolBar()
        Dim def As New ItemDefClass With {.ID = "unchanged", .Group = True}
        bar.GetItemInfo(1, def)
        Assert.AreEqual("unchanged", def.ID)
        Assert.IsTrue(def.Group)
    End Sub

    <Test>
    Public Sub TheToolbarItemIsTheProgIdOfTheMenuClass()
        Dim def As New ItemDefClass
        CType(New ApNToolBar(), IToolBarDef).GetItemInfo(0, def)
        Assert.AreEqual(ArcMap.Host.ProgIdOf(GetType(ApNMenu)), def.ID)
        Assert.IsInstanceOf(Of ApNMenu)(ArcMap.Host.CreateObject(def.ID))
    End Sub

    ' ------------------------------------------------------------------ menu

    <Test>
    Public Sub TheMenuIsAdditionalUtilitiesWithFourItemsInOrder()
        Dim menu As IMenuDef = New ApNMenu()
        Assert.AreEqual("Additional Utilities", menu.Caption)
        Assert.AreEqual("ApNMenu", menu.Name)
        Assert.AreEqual(4, menu.ItemCount)
        CollectionAssert.AreEqual(New String() {
            "IxtaZa.ApNFunctionConfig|False",
            "IxtaZa.ApNExportToExcel|False",
            "ArcMapExportXMLGUI9.ClsArcMapExchange|False",
            "IxtaZa.ApNResetTargets|True"}, ItemsOf(menu.ItemCount, AddressOf menu.GetItemInfo))
    End Sub

    <Test>
    Public Sub OnlyResetTargetLocationsStartsANewGroup()
        Dim menu As IMenuDef = New ApNMenu()
        Dim groups As New List(Of Integer)
        For pos As Integer = 0 To menu.ItemCount - 1
            Dim def As New ItemDefClass
            menu.GetItemInfo(pos, def)
            If def.Group Then groups.Add(pos)
        Next
        CollectionAssert.AreEqual(New Integer() {3}, groups)
    End Sub

    <Test>
    Public Sub TheMenuItemsOfIxtaZaAreItsCommandsWithTheirCaptions()
        Dim menu As IMenuDef = New ApNMenu()
        Dim captions As New List(Of String)
        For pos As Integer = 0 To menu.ItemCount - 1
            Dim def As New ItemDefClass
            menu.GetItemInfo(pos, def)
            If Not def.ID.StartsWith("IxtaZa.") Then Continue For
            ' The host creates the item by ProgID and hands it the application.
            Dim cmd = TryCast(ArcMap.Host.CreateObject(def.ID), ESRI.ArcGIS.Utility.BaseClasses.BaseCommand)
            Assert.IsNotNull(cmd, def.ID)
            Assert.AreEqual(def.ID, ArcMap.Host.ProgIdOf(cmd.GetType()))
            cmd.OnCreate(Session.App)
            captions.Add(cmd.Caption)
            Assert.AreEqual("ApUtilsNet", cmd.Category, def.ID)
            Assert.IsTrue(cmd.Enabled, def.ID)
        Next
        CollectionAssert.AreEqual(New String() {"Configure Function Parameters", "Export To Excel", "Reset Target Locations"}, captions)
    End Sub

    <Test>
    Public Sub TheThirdMenuItemIsACommandOfAnotherComponent()
        Dim def As New ItemDefClass
        CType(New ApNMenu(), IMenuDef).GetItemInfo(2, def)
        Assert.AreEqual("ArcMapExportXMLGUI9.ClsArcMapExchange", def.ID)
        Assert.IsNull(ArcMap.Host.CreateObject(def.ID), "no class of IxtaZa provides it")
    End Sub

    <Test>
    Public Sub ResetTargetLocationsDescribesItself()
        Dim cmd As ApNResetTargets = Session.Command(Of ApNResetTargets)()
        Assert.AreEqual("Reset target locations.", cmd.Tooltip)
        Assert.AreEqual("Reset target locations of a selected application.", cmd.Message)
    End Sub

    ' ------------------------------------------------------------------ registration

    ''' <summary>
    ''' Runs body with the PremierToolbars key present (created here when missing) and the class's
    ''' registrations as they were afterwards.
    ''' </summary>
    Private Shared Sub WithPremierToolbars(ByVal t As Type, ByVal reg As Action(Of String), ByVal unreg As Action(Of String),
                                           ByVal body As Action)
        Dim bWasRegistered As Boolean = IsRegistered(t)
        Dim bKeyExisted As Boolean
        Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars)
            bKeyExisted = k IsNot Nothing
        End Using
        Dim bEntryExisted As Boolean = bKeyExisted AndAlso PremierEntryExists(ClsidOf(t))
        Registry.CurrentUser.CreateSubKey(PremierToolbars).Close()
        Try
            If bEntryExisted Then unreg(RegKeyOf(t))
            body()
        Finally
            ' Back as it was: the category registration and the PremierToolbars entry and key.
            If IsRegistered(t) Then ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Unregister(RegKeyOf(t))
            If bWasRegistered Then ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Register(RegKeyOf(t))
            If bKeyExisted Then
                Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars, True)
                    If bEntryExisted Then
                        k.CreateSubKey(ClsidOf(t)).Close()
                    ElseIf PremierEntryExists(ClsidOf(t)) Then
                        k.DeleteSubKeyTree(ClsidOf(t))
                    End If
                End Using
            Else
                Registry.CurrentUser.DeleteSubKeyTree(PremierToolbars, False)
            End If
        End Try
    End Sub

    Private Shared Function PremierEntryExists(ByVal sClsid As String) As Boolean
        Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars & "\" & sClsid)
            Return k IsNot Nothing
        End Using
    End Function

    <Test>
    Public Sub ToolbarRegAddsItToMxCommandBarsAndPremierToolbarsAndUnregRemovesIt()
        Dim sClsid As String = ClsidOf(GetType(ApNToolBar))
        Assert.AreEqual("{17EC5BA0-3FBE-4713-ADA8-4E31844590FF}", sClsid)
        WithPremierToolbars(GetType(ApNToolBar), AddressOf ApNToolBar.Reg, AddressOf ApNToolBar.Unreg,
            Sub()
                ApNToolBar.Reg(RegKeyOf(GetType(ApNToolBar)))
                Assert.IsTrue(IsRegistered(GetType(ApNToolBar)), "in MxCommandBars")
                CollectionAssert.Contains(ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.RegisteredClasses(), sClsid)
                Assert.IsTrue(PremierEntryExists(sClsid), "under PremierToolbars")

                ApNToolBar.Unreg(RegKeyOf(GetType(ApNToolBar)))
                Assert.IsFalse(IsRegistered(GetType(ApNToolBar)), "out of MxCommandBars")
                Assert.IsFalse(PremierEntryExists(sClsid), "out of PremierToolbars")
                Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars)
                    Assert.IsNotNull(k, "the PremierToolbars key itself stays")
                End Using
            End Sub)
    End Sub

    <Test>
    Public Sub MenuRegAddsItToMxCommandBarsAndPremierToolbarsAndUnregRemovesIt()
        Dim sClsid As String = ClsidOf(GetType(ApNMenu))
        Assert.AreEqual("{4A28EB28-D906-4DDC-BEA7-87B13FCF43DE}", sClsid)
        WithPremierToolbars(GetType(ApNMenu), AddressOf ApNMenu.Reg, AddressOf ApNMenu.Unreg,
            Sub()
                ApNMenu.Reg(RegKeyOf(GetType(ApNMenu)))
                Assert.IsTrue(IsRegistered(GetType(ApNMenu)), "in MxCommandBars")
                Assert.IsTrue(PremierEntryExists(sClsid), "under PremierToolbars")

                ApNMenu.Unreg(RegKeyOf(GetType(ApNMenu)))
                Assert.IsFalse(IsRegistered(GetType(ApNMenu)), "out of MxCommandBars")
                Assert.IsFalse(PremierEntryExists(sClsid), "out of PremierToolbars")
            End Sub)
    End Sub

    <Test>
    Public Sub ToolbarAndMenuRegisterSideBySide()
        WithPremierToolbars(GetType(ApNToolBar), AddressOf ApNToolBar.Reg, AddressOf ApNToolBar.Unreg,
            Sub()
                WithPremierToolbars(GetType(ApNMenu), AddressOf ApNMenu.Reg, AddressOf ApNMenu.Unreg,
                    Sub()
                        ApNToolBar.Reg(RegKeyOf(GetType(ApNToolBar)))
                        ApNMenu.Reg(RegKeyOf(GetType(ApNMenu)))
                        Assert.IsTrue(IsRegistered(GetType(ApNToolBar)))
                        Assert.IsTrue(IsRegistered(GetType(ApNMenu)))

                        ' Unregistering the menu leaves the toolbar registered.
                        ApNMenu.Unreg(RegKeyOf(GetType(ApNMenu)))
                        Assert.IsTrue(IsRegistered(GetType(ApNToolBar)))
                        Assert.IsTrue(PremierEntryExists(ClsidOf(GetType(ApNToolBar))))
                        Assert.IsFalse(IsRegistered(GetType(ApNMenu)))
                        Assert.IsFalse(PremierEntryExists(ClsidOf(GetType(ApNMenu))))
                        ApNToolBar.Unreg(RegKeyOf(GetType(ApNToolBar)))
                    End Sub)
            End Sub)
    End Sub

    <Test>
    Public Sub RegWithoutThePremierToolbarsKeyOnlyRegistersInMxCommandBars()
        Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars)
            Assume.That(k, [Is].Null, "PremierToolbars exists on this machine: not touched by this test")
        End Using
        Dim bWasRegistered As Boolean = IsRegistered(GetType(ApNToolBar))
        Try
            ApNToolBar.Reg(RegKeyOf(GetType(ApNToolBar)))
            Assert.IsTrue(IsRegistered(GetType(ApNToolBar)))
            Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars)
                Assert.IsNull(k, "Reg does not create the PremierToolbars key")
            End Using
            ' Unreg finds no key either and removes the category registration.
            ApNToolBar.Unreg(RegKeyOf(GetType(ApNToolBar)))
            Assert.IsFalse(IsRegistered(GetType(ApNToolBar)))
        Finally
            If bWasRegistered Then ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Register(RegKeyOf(GetType(ApNToolBar)))
        End Try
    End Sub

    <Test>
    Public Sub MenuRegWithoutThePremierToolbarsKeyStillSucceeds()
        Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars)
            Assume.That(k, [Is].Null, "PremierToolbars exists on this machine: not touched by this test")
        End Using
        Dim bWasRegistered As Boolean = IsRegistered(GetType(ApNMenu))
        Try
            Assert.DoesNotThrow(Sub() ApNMenu.Reg(RegKeyOf(GetType(ApNMenu))))
            Assert.IsTrue(IsRegistered(GetType(ApNMenu)))
            Using k = Registry.CurrentUser.OpenSubKey(PremierToolbars)
                Assert.IsNull(k)
            End Using
            Assert.DoesNotThrow(Sub() ApNMenu.Unreg(RegKeyOf(GetType(ApNMenu))))
            Assert.IsFalse(IsRegistered(GetType(ApNMenu)))
        Finally
            If bWasRegistered Then ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Register(RegKeyOf(GetType(ApNMenu)))
        End Try
    End Sub

    <Test>
    Public Sub TheRegisteredToolbarIsWhatTheHostShows()
        ' The host shows the toolbars registered in MxCommandBars, found by CLSID through the class registration.
        Dim sDll As String = GetType(ApNToolBar).Assembly.Location
        Dim bWasRegistered As Boolean = IsRegistered(GetType(ApNToolBar))
        Try
            ArcMap.Host.Register(sDll, False)
            Dim bars = ArcMap.Host.BuildCommandBars(Session.App)
            Dim bar = bars.Find(Function(b) b.Name = "IxtaZa")
            Assert.IsNotNull(bar, "toolbar IxtaZa shown")
            Assert.AreEqual("IxtaZa", bar.Text)
            Dim menu As ToolStripDropDownItem = Nothing
            For Each item As ToolStripItem In bar.Items
                If TypeOf item Is ToolStripDropDownItem Then menu = CType(item, ToolStripDropDownItem)
            Next
            Assert.IsNotNull(menu, "the menu on the toolbar")
            Assert.AreEqual("Additional Utilities", menu.Text)
            Dim texts As New List(Of String)
            For Each item As ToolStripItem In menu.DropDownItems
                texts.Add(If(TypeOf item Is ToolStripSeparator, "-", item.Text))
            Next
            CollectionAssert.AreEqual(New String() {"Configure Function Parameters", "Export To Excel",
                                                    "ArcMapExportXMLGUI9.ClsArcMapExchange", "-", "Reset Target Locations"}, texts)
        Finally
            ArcMap.Host.Register(sDll, True)
            If bWasRegistered Then ArcMap.Host.Register(sDll, False)
        End Try
    End Sub
End Class
