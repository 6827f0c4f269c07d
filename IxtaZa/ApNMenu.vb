Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' This class is needed so that our Menu has a Menu Name specified
''' for the About ArcMap dialog
''' </summary>
<ComClass("4A28EB28-D906-4DDC-BEA7-87B13FCF43DE", "8C82A306-CC88-4816-B337-E920451A5FAF", "042F619C-B2F5-4958-A983-E7F2D566A1C3")> Public Class ApNMenu
    Implements ESRI.ArcGIS.SystemUI.IMenuDef

    Public Sub New()
        MyBase.New()
    End Sub

    ' Name of the Menu
    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Caption
        Get
            Return "Additional Utilities"
        End Get
    End Property

    ''' <summary>
    ''' Positions 0 to 3 are queried, one per ItemCount. Each ID is a command ProgID, so renaming a
    ''' command class breaks its entry.
    ''' </summary>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IMenuDef.GetItemInfo
        Select Case pos
            Case 0
                itemDef.ID = "IxtaZa.ApNFunctionConfig"
                itemDef.Group = False
            Case 1
                itemDef.ID = "IxtaZa.ApNExportToExcel"
                itemDef.Group = False
            Case 2
                ' This entry points to a command from another component, not this namespace.
                itemDef.ID = "ArcMapExportXMLGUI9.ClsArcMapExchange"
                itemDef.Group = False
            Case 3
                itemDef.ID = "IxtaZa.ApNResetTargets"
                ' Group True starts a new group, so a separator appears above Reset Targets.
                itemDef.Group = True
        End Select
    End Sub

    ' Number of items in the sub-menu
    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IMenuDef.ItemCount
        Get
            ' Must equal the number of cases handled in GetItemInfo.
            Return 4
        End Get
    End Property

    ' Menu default name
    ' MenuName is used by ArcCatalog to restore context menus
    ' if Caption is dynamic then MenuName should be the constant
    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Name
        Get
            Return "ApNMenu"
        End Get
    End Property

    <ComRegisterFunction()> _
            Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Register(regKey)

        'Add the PremierToolbars entry 
        Dim subKey As String = "Software\ESRI\ArcCatalog\Settings\PremierToolbars\"
        ' Keeps the text after the last backslash, e.g. "HKEY_CLASSES_ROOT\CLSID\{4A28EB28-...}"
        ' gives "{4A28EB28-...}". With no backslash it keeps the whole string.
        Dim keyID As String = regKey.Substring(regKey.LastIndexOf("\") + 1)
        Dim CmdKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subKey, True)
        ' If the key is absent, no entry is made and registration still succeeds.
        If Not CmdKey Is Nothing Then
            CmdKey.CreateSubKey(keyID)
            CmdKey.Close()
        End If
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Unregister(regKey)

        Dim subKey As String = "Software\ESRI\ArcCatalog\Settings\PremierToolbars\"
        Dim keyID As String = regKey.Substring(regKey.LastIndexOf("\") + 1)
        Dim CmdKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subKey, True)
        If Not CmdKey Is Nothing Then
            ' DeleteSubKey throws when the entry does not exist, e.g. when Reg found no
            ' PremierToolbars key.
            CmdKey.DeleteSubKey(keyID)
            CmdKey.Close()
        End If
    End Sub

End Class
