' An ArcMap command that opens a modal dialog for configuring function parameters when clicked.
' OnCreate receives the application hook from ArcMap and builds an ApNConfig from it, which is
' kept in a field. OnClick creates the dialog, passes it fixed section names through init, and
' shows it. Any exception is reported through ApConfigG.ShowMsg, and the Finally block disposes
' the dialog whether or not display succeeded.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.Utility.CATIDs
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.Utility.BaseClasses

''' <summary>
''' Command that works in ArcMap/Map/PageLayout
''' </summary>
<ComClass(ApNFunctionConfig.ClassId, ApNFunctionConfig.InterfaceId, ApNFunctionConfig.EventsId)> _
Public Class ApNFunctionConfig
    Inherits BaseCommand

    'private variables
    Private m_app As IApplication
    Private m_doc As IMxDocument
    Private m_map As IMap
    Private m_activeview As IActiveView
    Private m_apnConfig As ApNConfig

    Private m_helpTopic As String

#Region "Inports Guid"
    ''' <summary>
    ''' These GUIDs feed the ComClass attribute and form the command's COM identity, so changing
    ''' them registers it as a different command.
    ''' </summary>
    Public Const ClassId As String = "E16B68EC-3647-4D83-881A-A3774E7EBDA4"
    Public Const InterfaceId As String = "3D7BE082-F207-4F1B-B588-6BEE2416B174"
    Public Const EventsId As String = "5A00623C-2455-46AA-B466-E527B16D562B"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property Bitmap() As Integer
        Get
        End Get
    End Property

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return "Configure Function Parameters"
        End Get
    End Property
    Public Overrides ReadOnly Property Category() As String
        Get
            Return "ApUtilsNet"
        End Get
    End Property


    Public Overrides ReadOnly Property Checked() As Boolean
        Get
        End Get
    End Property

    ''' <summary>
    ''' Always True, so the command is available whatever the current document state.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub OnClick()
        Dim frmConfig As ApNFrmConfig

        Try
            frmConfig = New ApNFrmConfig()

            'VB Config
            frmConfig.init("HydroConfig", "DFHARBB-Application", "Function Configurations", 2)

            ' ShowDialog blocks until the user closes the form, so disposal in Finally runs only
            ' after the dialog is dismissed.
            frmConfig.ShowDialog()
        Catch ex As Exception
            ' The message includes the full exception text, prefixed with the method name so the
            ' source is identifiable.
            ApConfigG.ShowMsg("ApNFunctionConfig.Click: " & ex.ToString, MsgBoxStyle.OkOnly, "")
        Finally
            'close and release dialog
            If Not frmConfig Is Nothing Then frmConfig.Dispose()
            frmConfig = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' ArcMap passes the application object as hook.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        'define global application and interogate for document reference
        m_app = hook

        m_apnConfig = New ApNConfig(m_app, True, "ApN")

    End Sub

End Class
