' Adds an ArcMap command that exports configured layers to Excel, driven by an XML configuration
' that ApNConfig names and keys. OnCreate stores the application, builds an ApNConfig and sets the
' caption. OnClick resolves the configuration node and reads the export parameters into a
' hashtable, or falls back to one default layer with no parameters. It then marks every layer and
' field for input and hands the layers to FindLayers, which matches them against the current map.
' Only when that match succeeds are the layers and parameters passed to
' ApNFunctions.ExportApLayers2Excel. FindLayers reads m_helpTopic and m_ConfigNodeName, so OnClick
' must set them before calling it.
Imports ESRI.ArcGIS.Utility.BaseClasses
Imports ESRI.ArcGIS.Utility.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto

''' <summary>
''' The three GUID constants below give this attribute the COM class, interface and events
''' identifiers, so changing any of them changes the identity under which the command is registered.
''' </summary>
<ComClass(ApNExportToExcel.ClassId, ApNExportToExcel.InterfaceId, ApNExportToExcel.EventsId)> _
Public Class ApNExportToExcel
    Inherits BaseCommand

#Region "Component Category Registration"
    Private m_app As IApplication
    Private m_doc As IMxDocument
    Private m_map As IMap
    Private m_activeview As IActiveView
    Private m_apnConfig As ApNConfig
    Private m_helpTopic As String    'Help topic
    ''' <summary>
    ''' Empty until the first click resolves it; later clicks skip the base/target resolution and
    ''' read every parameter under this cached name.
    ''' </summary>
    Private m_ConfigNodeName As String
    ''' <summary>
    ''' Holds each parameter as OnClick reads it; after the With block it holds the help-topic
    ''' value.
    ''' </summary>
    Private s As String

    Public Const ClassId As String = "39B7CBA4-F86E-41EC-B369-29189DDFE913"
    Public Const InterfaceId As String = "C335C1D0-1158-4551-B183-FA09466AF12E"
    Public Const EventsId As String = "38183AAD-D554-4FF3-B82E-3351907F27E3"

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property Bitmap() As Integer
        Get
            ' Nothing converts to 0 for an Integer property, so the command supplies no bitmap.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' m_caption is the BaseCommand field that OnCreate sets; it is empty before OnCreate
            ' runs.
            Return m_caption
        End Get
    End Property

    Public Overrides ReadOnly Property Category() As String
        Get
            Return "ApUtilsNet"
        End Get
    End Property

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            ' Nothing converts to False, so the command never shows as checked.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' The command is enabled even with no map loaded; any failure then shows up through
            ' the catch in OnClick.
            Return True
        End Get
    End Property

    Public Overrides Sub OnClick()
        Dim aLayers As ApFramework9.ApLayers
        Dim htParameters As Hashtable
        Dim lRes As Integer
        Dim pApLayer As ApFramework9.ApLayer
        Dim aField As ApFramework9.ApField

        Try
            Dim aProg As ApFramework9.ApProgWorkMgr = ApConfig.apProgMgr
            Dim oThisNode, oProgParamNodes, oApFunctionConfigNode, oSaveLayersNode As MSXML2.IXMLDOMNode
            ' On the first click the base configuration may name another configuration through
            ' TARGETCONFIG; an empty value falls back to the base name itself.
            If (m_ConfigNodeName = "") Then
                oThisNode = aProg.GetFunctionNode(ApConfig.configNodeName, "ExportToExcel", "")
                m_ConfigNodeName = aProg.GetFunctionParam(ApConfig.configNodeName, "ExportToExcel", "TARGETCONFIG", "")
                If (m_ConfigNodeName = "") Then m_ConfigNodeName = ApConfig.configNodeName
                oApFunctionConfigNode = aProg.GetFunctionNode(m_ConfigNodeName, "ExportToExcel", "")
                If (oApFunctionConfigNode Is Nothing) AndAlso (oThisNode IsNot Nothing) Then
                    oProgParamNodes = aProg.GetProgramParamNode(m_ConfigNodeName, aProg.GetResString(ApFramework9.ApKeyConstants.strFunctionKeyWord), "")
                    ' When the target configuration has no ExportToExcel node and the base has
                    ' one, the base node is deep-copied (cloneNode True) under the target's
                    ' function parameters, so later lookups by m_ConfigNodeName find it.
                    oApFunctionConfigNode = oProgParamNodes.appendChild(oThisNode.cloneNode(True))
                End If
            Else
                ' oApFunctionConfigNode is declared inside the Try, so it is Nothing on every
                ' click and this lookup always runs under the cached name.
                If (oApFunctionConfigNode Is Nothing) Then
                    oApFunctionConfigNode = aProg.GetFunctionNode(m_ConfigNodeName, "ExportToExcel", "")
                End If
            End If

            ' With a function node, parameters and layers come from configuration; without one, a
            ' single default layer is built and no parameter table is passed.
            If (oApFunctionConfigNode Is Nothing) = False Then
                htParameters = New Hashtable
                With aProg
                    ' Each read uses an empty default, so a missing parameter is stored as an
                    ' empty string rather than left out; the table always gets these seven keys
                    ' plus the help-topic key.
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "EXCELFILELOCATION", "")
                    htParameters.Add("EXCELFILELOCATION", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "EXCELWORKSHEET", "")
                    htParameters.Add("EXCELWORKSHEET", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "EXPORTFIELDNAME", "")
                    htParameters.Add("EXPORTFIELDNAME", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "FLDASROW", "")
                    htParameters.Add("FLDASROW", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "EXCELVISIBLE", "")
                    htParameters.Add("EXCELVISIBLE", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "DOSAVEAS", "")
                    htParameters.Add("DOSAVEAS", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", "CODE2RUN", "")
                    htParameters.Add("CODE2RUN", s)
                    s = .GetFunctionParam(m_ConfigNodeName, "ExportToExcel", .GetResString(ApFramework9.ApKeyConstants.strHelpTopicParam), "")
                End With
                ' Add Help topic info
                If s = "" Then s = m_caption
                ' FindLayers also reads m_helpTopic; the default-layer branch never assigns it, so
                ' there it keeps whatever an earlier click left, or Nothing on the first.
                m_helpTopic = s
                htParameters.Add(aProg.GetResString(ApFramework9.ApKeyConstants.strHelpTopicParam), m_helpTopic)
                ' Layer definitions sit under the function's Layers parameter and are keyed by
                ' their TagName attribute.
                oSaveLayersNode = aProg.GetFunctionParamNode(m_ConfigNodeName, "ExportToExcel", aProg.GetResString(ApFramework9.ApKeyConstants.strLayers), "")
                aLayers = aProg.GetApLayers(oSaveLayersNode, "TagName")
            Else
                ' A Nothing table means the export routine gets no file, worksheet or other
                ' settings from this command.
                htParameters = Nothing
                aLayers = New ApFramework9.ApLayers
                With aLayers
                    'define a layer to be exported
                    pApLayer = .Create("Export2Excel", True, ApFramework9.ApLayerType.FeatureLayerOrTable, _
                            ApFramework9.ApLayerCreation.E_CanNotCreate, Nothing, esriGeometryType.esriGeometryAny, _
                            esriFeatureType.esriFTSimple, False, "", "Layer to export", "", "", ApFramework9.ApHas.E_HasNot, _
                            ApFramework9.ApHas.E_HasNot, "", True)
                    ' RECINDEX is the same key as ApNConfig.K_RecIndex, passed to the layer as an
                    ' additional parameter.
                    pApLayer.AdditionalParams = "RECINDEX=1"
                    .Add(pApLayer, pApLayer.TagName)
                End With
            End If

            ' Do for all found catalogs
            ' Set ForInput=True to use in-Excel Catalogs for updates
            For Each pApLayer In aLayers
                ' Each layer becomes an input layer, and each field must exist but is not
                ' required, before FindLayers matches them against the map.
                pApLayer.ForInput = True
                For Each aField In pApLayer.Fields
                    aField.MustExist = ApFramework9.ApFieldMustExist.K_TRUE
                    aField.Required = False
                Next
            Next pApLayer
            ' Save updated catalogs if required
            lRes = FindLayers(aLayers)
            ' FindLayers returns only 0 or 2; 2 converts to True and skips the export, so the
            ' export runs only after a successful match.
            If lRes Then
                ' Else if no existing layer found at current -> export
            Else
                ApNFunctions.ExportApLayers2Excel(aLayers, htParameters)
            End If
        Catch ex As Exception
            ' Any exception, including a failed configuration lookup or a missing node for the
            ' clone, ends the click with the full exception text.
            ApConfigG.ShowMsg("ApNExportToExcel.Click: " & ex.ToString, MsgBoxStyle.OkOnly, "")
        Finally
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' ArcMap passes the application as the hook; building ApNConfig here also sets the shared
        ' ApConfig.m_App.
        m_app = CType(hook, IApplication)
        m_apnConfig = New ApNConfig(m_app)
        m_caption = "Export To Excel"
    End Sub

    ''' <summary>
    ''' Replaces cApLayers with the layers found in the current map. Returns 0 on success, 2 on any
    ''' error, whose description is shown.
    ''' </summary>
    Private Function FindLayers(ByRef cApLayers As ApFramework9.ApLayers) As Integer
        ' Starts at 0 for success; only the catch below changes it, to 2.
        FindLayers = 0
        Try
            Dim aProg As ApFramework9.ApProgWorkMgr = ApConfig.apProgMgr

            Dim lDebug As Integer = IIf(aProg.iProgDebug = 0, 0, 1)
            Dim pMap As IMap

            ' Create collection wdColl for info used to find layers

            Dim wdColl As New ApFramework9.dCollection
            With wdColl
                ' Each value is stored under a key taken from the program manager's resource
                ' strings, together describing which layers to look for and where.
                .Add(m_caption, aProg.GetResString(ApFramework9.ApKeyConstants.strLayerName))
                .Add(ApConfig.helpFileName, aProg.GetResString(ApFramework9.ApKeyConstants.strHelpFileNameParam))
                .Add(m_helpTopic, aProg.GetResString(ApFramework9.ApKeyConstants.strHelpTopicParam))
                .Add(1, aProg.GetResString(ApFramework9.ApKeyConstants.strCheckByLayer))
                ' The map comes from the program manager's pMap, not from the m_map field; a
                ' Nothing map throws on the next line and yields 2.
                pMap = aProg.pMap
                .Add(pMap.Name, aProg.GetResString(ApFramework9.ApKeyConstants.strCheckByMap))
                .Add(m_ConfigNodeName, aProg.GetResString(ApFramework9.ApKeyConstants.strConfigNodeName))
            End With

            ' Check if info for found layers already is available -> cApLayer
            Dim cColl As ApFramework9.dCollection = aProg.GetApLayersByCollection( _
                    cApLayers, wdColl)
            ' Slot "0" holds the matched layers and slot "1" an ApError; on failure the caller
            ' receives Nothing, but it does not export when the result is 2.
            cApLayers = cColl.GetValue("0")
            If cApLayers Is Nothing Then
                Dim lError As ApFramework9.ApError = cColl.GetValue("1")
                ' A reported ApError supplies the message the catch displays; without one the
                ' empty message suppresses the display.
                If Not (lError Is Nothing) Then
                    Throw New ApplicationException(lError.Description)
                Else
                    ' Thrown only to reach the catch below, which sets the result to 2 and
                    ' shows no message for it.
                    Throw New ApplicationException("")
                End If
            End If


        Catch ex As Exception
            FindLayers = 2
            ' Empty messages are not shown, so a failure with no ApError ends silently with result
            ' 2.
            If ex.Message <> "" Then ApConfigG.ShowMsg(ex.Message, MsgBoxStyle.OkOnly, m_caption)

        Finally

        End Try
    End Function
End Class

''' <summary>
''' Extends ApConfig with this module's XML file name and the key names used in its configuration;
''' OnCreate builds one for each command instance.
''' </summary>
Public Class ApNConfig
    Inherits ApConfig
    ''XML config file name
    Public Const XML_CONFIG As String = "ApNConfig.xml"
    'Constant to access the main desktop functionality installed to ArcGIS
    Public Const K_ApCatName As String = "ApUtilsNet"
    ' Application codes
    Public Const K_AppS As String = "APPS"    'Code of application using this function
    ''' <summary>
    ''' APPS names the calling application and APPT the configuration node holding the target
    ''' application's settings.
    ''' </summary>
    Public Const K_AppT As String = "APPT"    'Configuration node for target application configuration

    Public Const K_FunctionS As String = "FunctionS"
    ' Function codes are given in formf
    '       K_ApCatName & dL & K_FunctionS & dL & {target Function} & tL & K_FDS & ...
    ' The next keyword defines feature datasets in the dataset that are used by the target 
    '       Function to input, create, or update data
    Public Const K_FunctionDatasetS As String = "FDS"    'Datasets to work with in the target function
    ' Common parameters used in the workings of ApNet methods

    'File
    Public Const K_ExcelFileLocation As String = "EXCELFILELOCATION"
    ''' <summary>
    ''' OnClick reads these parameters by literal strings, not through these constants, so changing
    ''' a value here does not change what OnClick reads.
    ''' </summary>
    Public Const K_ExcelWorksheet As String = "EXCELWORKSHEET"
    Public Const K_ExportFieldName As String = "EXPORTFIELDNAME"
    Public Const K_KeyField As String = "KEYFIELD"
    Public Const K_FldIndex As String = "FLDINDEX"
    Public Const K_RecIndex As String = "RECINDEX"
    Public Const K_ExcelVisible As String = "EXCELVISIBLE"
    Public Const K_Row As String = "ROW"
    Public Const K_Col As String = "COL"
    Public Const K_Format As String = "FORMAT"
    Public Const K_FldAsRow As String = "FLDASROW"
    Public Const K_DoSaveAs As String = "DOSAVEAS"
    Public Const K_Code2Run As String = "CODE2RUN"
    Public Const K_MDBPath As String = "MDBPATH"

    Public Const K_LyrName As String = "LAYERNAME"
    Public Const K_RecCnt As String = "RECCNT"
    Public Const K_SavedFile As String = "SAVEDFILE"
    Public Const K_MXDPath As String = "MXDPATH"

    'Function
    Public Const FUN_ExportToExcel As String = "ExportToExcel"
    Public Const FUN_FunctionConfig As String = "ApFunctionConfig"

    Public Const K_ProgParams As String = "ProgParams"
    Public Const K_ApFunctionConfigs As String = "ApFunctionConfigs"
    Public Const K_ApFunctionConfig As String = "ApFunctionConfig"
    Public Const K_ApFunctionDatasets As String = "ApFunctionDatasets"
    Public Const K_ApFunctionDataset As String = "ApFunctionDataset"
    Public Const K_ActiveNode As String = "ActiveNode"

    ''' <summary>
    ''' Unlike the constants above, these are Shared fields, so any code can reassign them for every
    ''' instance at once.
    ''' </summary>
    Public Shared K_AttrStart As String = "[@"
    Public Shared K_AttrEnd As String = "']"

    Public Sub New(Optional ByVal App As ESRI.ArcGIS.Framework.IApplication = Nothing, Optional ByVal bCreateLog As Boolean = True, Optional ByVal LogFileHd As String = "ApN")
        ' The base class receives the fixed file name ApNConfig.xml along with the logging flag
        ' and log-file prefix.
        MyBase.New(App, XML_CONFIG, bCreateLog, LogFileHd)

        ' The shared ApConfig.m_App is replaced only when an application is given, so a
        ' construction without one keeps the earlier value.
        If Not (App Is Nothing) Then
            ApConfig.m_App = App
        End If
    End Sub


End Class
