' Defines a one-item ArcMap toolbar whose only entry is the IxtaZa.ApNMenu command bar, and
' handles its COM registration. Registering adds the class to the ArcMap command bars category and
' creates a current-user PremierToolbars subkey named after the class; unregistering undoes both
' steps. ItemCount and GetItemInfo must agree, since the host asks for each position from 0 to
' ItemCount minus one.
Imports Microsoft.Win32
Imports ESRI.ArcGIS.Utility
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices

<ComClass("17EC5BA0-3FBE-4713-ADA8-4E31844590FF", "7D0AD0E6-D3EE-47D2-806E-3D61AE68804F", "B0A569EA-5690-454F-9E23-83A15AC2CCB0")> _
Public Class ApNToolBar
    Implements ESRI.ArcGIS.SystemUI.IToolBarDef

    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommandBars.Register(regKey)

        'Add the PremierToolbars entry 
        Dim subKey As String = "Software\ESRI\ArcCatalog\Settings\PremierToolbars\"
        ' Takes the text after the last backslash, so a key ending in "\{GUID}" gives "{GUID}";
        ' with no backslash, LastIndexOf returns -1 and the whole string is used.
        Dim keyID As String = regKey.Substring(regKey.LastIndexOf("\") + 1)
        Dim CmdKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subKey, True)
        ' If PremierToolbars does not exist for this user, nothing is written and registration
        ' continues.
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
            CmdKey.DeleteSubKey(keyID)
            CmdKey.Close()
        End If
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IToolBarDef.Caption
        Get
            Return "IxtaZa"
        End Get
    End Property

    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IToolBarDef.GetItemInfo
        ' Any position other than 0 leaves itemDef untouched.
        Select Case pos
            Case 0
                itemDef.ID = "IxtaZa.ApNMenu"
                itemDef.Group = False
                Exit Sub
        End Select
        Exit Sub
    End Sub

    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IToolBarDef.ItemCount
        Get
            ' Must equal the number of positions GetItemInfo fills.
            Return 1
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IToolBarDef.Name
        Get
            Return "IxtaZa"

        End Get
    End Property
End Class
