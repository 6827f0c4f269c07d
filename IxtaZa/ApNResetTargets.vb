' A toolbar command that asks the user to choose one application name, or an added "All
' Applications" entry, from a list and resets target locations for that choice through
' ApNFunctions.ResetDefaultLocation. OnCreate stores the application hook, which OnClick passes to
' the list prompt and the reset, so OnCreate must run before OnClick. The last chosen name is kept
' in sLastConfig and passed to the list prompt on the next click.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports Microsoft.VisualBasic

<ComClass(ApNResetTargets.ClassId, ApNResetTargets.InterfaceId, ApNResetTargets.EventsId)> Public Class ApNResetTargets : Inherits ESRI.ArcGIS.Utility.BaseClasses.BaseCommand

#Region "Class Constants"
    Public Const ClassId As String = "A1E53D8F-3CCC-442D-B9F3-F309B5195684"
    Public Const InterfaceId As String = "A5C1F135-BF3C-4362-BE25-E98DB2D5A8EE"
    Public Const EventsId As String = "4AA2199A-8682-4FA2-A5E6-312A73251C68"

    Private m_app As IApplication
    Private m_apnConfig As ApNConfig
    Private m_helpTopic As String
    Private m_ConfigNodeName As String

    Private s As String 'temp storage
    Private sLastConfig As String = "" 'most recently chosen application
#End Region

    Public Sub New()
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        m_app = CType(hook, ESRI.ArcGIS.Framework.IApplication)
        m_apnConfig = New ApNConfig(m_app, True, "ApN")
    End Sub

    Public Overrides Sub OnClick()
        Dim al As ArrayList
        Try
            al = ApConfig.GetApplicationNames
            ' With no application names nothing happens and no message is shown.
            If al.Count > 0 Then
                ' The extra entry is appended to the returned list itself, so it must be taken out
                ' again before the list is passed on as the set of names.
                al.Add("All Applications")
                Dim sApp As String = ApNFunctions.GetInputFromList(al, "Select an application to reset target locations", m_app, sLastConfig)
                ' A blank or whitespace-only result skips both the reset and the confirmation
                ' message.
                If Not Trim(sApp) = vbNullString Then
                    If sApp.Equals("All Applications") Then
                        ' After removal, al holds only the real application names, and the reset
                        ' receives them as the list to process.
                        al.Remove("All Applications")
                        ApNFunctions.ResetDefaultLocation(m_app, ApConfig.apProgMgr, sApp, al)
                    Else
                        ' Passing Nothing instead of a list limits the reset to the one selected
                        ' application.
                        ApNFunctions.ResetDefaultLocation(m_app, ApConfig.apProgMgr, sApp, Nothing)
                    End If
                    sLastConfig = sApp
                    ApConfigG.ShowMsg("Target Locations for " & sApp & " have been reset.", , "Reset Target Locations")
                End If
            End If
        Catch exc As Exception
            ' Any exception is reported in full, including its stack trace, instead of being
            ' rethrown.
            ApConfigG.ShowMsg("ApNResetTarget.Click: " & exc.ToString, , "")
        End Try
    End Sub

    Public Overrides ReadOnly Property Category() As String
        Get
            Return "ApUtilsNet"
        End Get
    End Property
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Reset target locations of a selected application."
        End Get
    End Property
    Public Overrides ReadOnly Property Tooltip() As String
        Get
            Return "Reset target locations."
        End Get
    End Property
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Reset Target Locations"
        End Get
    End Property

End Class
