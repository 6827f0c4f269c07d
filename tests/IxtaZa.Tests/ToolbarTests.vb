Imports IxtaZa
Imports Microsoft.Win32

''' <summary>The toolbar and its menu, registered (Reg/Unreg) in MxCommandBars and PremierToolbars.</summary>
<TestFixture>
Public Class ToolbarTests
    ''' <summary>
    ''' The key lies under HKEY_CURRENT_USER, since every lookup and creation goes through
    ''' Registry.CurrentUser. A class id appended after a backslash gives that class's own subkey.
    ''' </summary>
    Private Const PremierToolbars As String = "Software\ESRI\ArcCatalog\Settings\PremierToolbars"
    ''' <summary>
    ''' Registered compares this id with the MxCommandBars entries ignoring case, so the host's
    ''' casing of the id does not matter.
    ''' </summary>
    Private Shared ReadOnly Bar As String = ArcMap.Host.ClassIdOf(GetType(ApNToolBar))
    Private Shared ReadOnly Menu As String = ArcMap.Host.ClassIdOf(GetType(ApNMenu))

    ''' <summary>Both classes in MxCommandBars (bInKey: and under PremierToolbars).</summary>
    Private Shared Function Registered(ByVal bInKey As Boolean) As Boolean
        Dim ids() As String = ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.RegisteredClasses()
        ' True only when both ids are listed under MxCommandBars and, if bInKey is set, each also
        ' has its own subkey under PremierToolbars; with bInKey False the registry is never read.
        Return Array.TrueForAll({Bar, Menu}, Function(c) Array.Exists(ids, Function(id) String.Equals(id, c, StringComparison.OrdinalIgnoreCase)) AndAlso
                                    (Not bInKey OrElse KeyExists(PremierToolbars & "\" & c)))
    End Function

    Private Shared Function KeyExists(ByVal sPath As String) As Boolean
        ' OpenSubKey gives Nothing for a missing key, so absence becomes False instead of an
        ' exception; Using closes any key it opened.
        Using k = Registry.CurrentUser.OpenSubKey(sPath)
            Return k IsNot Nothing
        End Using
    End Function

    <Test>
    Public Sub TheHostShowsTheRegisteredToolbarAndMenuAndUnregRemovesThem()
        ' bWasRegistered keeps the state found before the test, so the Finally block can restore
        ' it.
        Dim sDll As String = GetType(ApNToolBar).Assembly.Location, bWasRegistered As Boolean = Registered(False)
        ' The first missing key of the path, deleted afterwards.
        Dim sMissing As String = Nothing, parts() As String = PremierToolbars.Split("\"c)
        ' Each missing prefix overwrites sMissing, so it ends as the shortest missing one, the
        ' topmost key the test creates. Example: if Software\ESRI exists but ArcCatalog does not,
        ' n = 5, 4 and 3 all miss, and sMissing is Software\ESRI\ArcCatalog.
        For n As Integer = parts.Length To 1 Step -1
            If Not KeyExists(String.Join("\", parts, 0, n)) Then sMissing = String.Join("\", parts, 0, n)
        Next
        Try
            ' Runs only when part of the path was absent at the start, which is the only case
            ' where registering without the key can be checked.
            If sMissing IsNot Nothing Then
                ' Without the PremierToolbars key: MxCommandBars only, and no key made.
                ArcMap.Host.Register(sDll, False)
                Assert.IsTrue(Registered(False))
                Assert.IsFalse(KeyExists(PremierToolbars))
                ' A True second argument undoes the registration, as the assertion after it shows.
                ArcMap.Host.Register(sDll, True)
                Assert.IsFalse(Registered(False))
            End If
            ' CreateSubKey makes every missing level of the path at once; Close frees the handle
            ' straight away.
            Registry.CurrentUser.CreateSubKey(PremierToolbars).Close()
            ArcMap.Host.Register(sDll, False)
            Assert.IsTrue(Registered(True))
            ' The host shows the toolbar with the menu: the commands' captions, a separator above Reset.
            Dim tb = ArcMap.Host.BuildCommandBars(Session.App).Find(Function(b) b.Name = "IxtaZa")
            Assert.AreEqual("IxtaZa", tb.Text)
            ' The menu is expected to be the toolbar's last item.
            Dim dd = CType(tb.Items(tb.Items.Count - 1), ToolStripDropDownItem)
            Assert.AreEqual("ApNMenu", dd.Name)
            Assert.AreEqual("Additional Utilities", dd.Text)
            Dim texts As New List(Of String)
            For Each item As ToolStripItem In dd.DropDownItems
                ' Separators become "-" so the expected list shows where the separator sits.
                texts.Add(If(TypeOf item Is ToolStripSeparator, "-", item.Text))
            Next
            CollectionAssert.AreEqual(New String() {"Configure Function Parameters", "Export To Excel",
                "ArcMapExportXMLGUI9.ClsArcMapExchange", "-", "Reset Target Locations"}, texts)

            ArcMap.Host.Register(sDll, True)
            ' Unregistering with the key present must remove both per-class subkeys as well as the
            ' MxCommandBars entries.
            Assert.IsFalse(KeyExists(PremierToolbars & "\" & Bar) OrElse KeyExists(PremierToolbars & "\" & Menu))
            Assert.IsFalse(Registered(False))
            Assert.IsTrue(KeyExists(PremierToolbars), "the key itself stays")
        Finally
            ' Only the subtree this test created is deleted; False means no exception is thrown if
            ' it is already gone.
            If sMissing IsNot Nothing Then Registry.CurrentUser.DeleteSubKeyTree(sMissing, False)
            ' Undo whatever registration is left, then register again only if it was registered
            ' before the test.
            If Registered(False) Then ArcMap.Host.Register(sDll, True)
            If bWasRegistered Then ArcMap.Host.Register(sDll, False)
        End Try
    End Sub
End Class
