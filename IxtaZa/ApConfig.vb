' Holds ArcMap-wide state in shared fields: the application, the framework manager found as an
' extension, the editor, the loaded configuration node and the help file name. It supplies helpers
' around them for finding and loading layers, copying and applying .lyr symbology, editing
' sessions, unit conversion, geometry clean-up and map navigation. The constructor stores the
' application and runs initConfig once; most shared members then read m_App, m_ApProgMgr or
' m_editor directly, so calls made before initialization fail inside their own error handling.
' loadLayers chains copyLayerFiles, the layer-opening helpers, setApLayerRenders and refreshMap
' into one workflow.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Most state here is Shared, so every instance, including ones built later with a Nothing
''' application, sees the same application, manager, editor and configuration.
''' </summary>
Public Class ApConfig
    Inherits ApConfigG
    Public Const K_ApFramework9PROGID As String = "ApFramework9.ApProgWorkMgr"
    Public Const lyrFilePathWBS As String = "lyrfiles\"
    Public Const xlsFilePathWBS As String = "xlsFiles\"
    Public Const lyrFileExt As String = ".lyr"
    Public Const MetersPerAcreD As Double = 63.6155999489085
    Public Const K_BS As String = "\"
    Public Const K_FS As String = "/"
    Public Const K_NOLOG As String = "NOLOG"
    Public Const C_HandledErr As String = "HANDLEDERR"

    '============================================================
    Public Enum DebugType
        ''' <summary>
        ''' Values are powers of two, so flags can be combined, e.g. 3 means LogDSTime and ShowMsg1
        ''' together.
        ''' </summary>
        LogDSTime = 1
        ShowMsg1 = 2
        ShowMsg2 = 4
    End Enum
    Public bCreateLogFile As Boolean = True
    ''' <summary>
    ''' Shared scratch variables: initConfig puts the LogFile parameter in s and loadLayers puts a
    ''' backslash position in i. Any instance's call can overwrite them.
    ''' </summary>
    Public Shared s As String
    Public Shared i As Integer
    Public Shared j As Integer
    Public Enum OtherUnit
        Inch = 0
        Foot = 1
        Mile = 2
        Millimeter = 3
        Centimeter = 4
        Kilometer = 5
        Meter = 6
        AcreD = 7
    End Enum
    ''' <summary>
    ''' Returns the factor that turns a length in meters into nOtherUnit, so length × factor gives
    ''' the result. Every OtherUnit member has a Case, so only an integer outside the enum reaches
    ''' End Select and returns 0.
    ''' </summary>
    Public Function Meter2OtherUnit(ByVal nOtherUnit As OtherUnit) As Double
        Select Case nOtherUnit
            ' The F suffix and FeetPerMeter are Single, so the widened Double returned carries
            ' single-precision rounding and is not exactly 39.372 or 3.281.
            Case OtherUnit.Inch : Return 39.372F
            Case OtherUnit.Foot : Return FeetPerMeter
            Case OtherUnit.Mile : Return 0.000621401472017169
            Case OtherUnit.Kilometer : Return 0.001
            Case OtherUnit.Millimeter : Return 1000.0
            Case OtherUnit.Centimeter : Return 100.0
            Case OtherUnit.Meter : Return 1.0
            Case OtherUnit.AcreD : Return 0.0157194147473753
        End Select
    End Function

    ''' <summary>
    ''' Set from the manager's pUtils in initConfig and exposed through the instance property
    ''' apUtilsGen.
    ''' </summary>
    Protected Shared m_utilsGen As ApFramework9.ApUtilsGen
    Protected Shared m_appPath As String
    Protected Shared m_ConfigNodeName As String
    Protected Shared m_HelpFileName As String
    Protected Shared m_editor As IEditor ' ESRI.ArcGIS.Editor.IEditor
    Protected Shared m_ApProgMgr As ApFramework9.ApProgWorkMgr
    Protected Shared m_App As IApplication
    Private Const FeetPerMeter As Single = 3.281
    Public Declare Function MakeSureDirectoryPathExists Lib "IMAGEHLP.DLL" (ByVal Dirpath As String) As Long
    ''' <summary>
    ''' True only after a constructor's initConfig call succeeds. It stops later constructors from
    ''' loading the configuration again.
    ''' </summary>
    Protected Shared m_xmlLoaded As Boolean = False
    ''' <summary>
    ''' Makes the log file open at most once per process, whichever instance's initConfig runs
    ''' first.
    ''' </summary>
    Protected Shared m_logFileOpened As Boolean = False
    ''' <summary>
    ''' The folder last chosen in loadLayers' dialog. It is used as the next starting folder and
    ''' begins as the map document's folder.
    ''' </summary>
    Protected Shared lastPath As String = ""

    Public Shared Shadows Property configNodeName() As String
        Get
            Return m_ConfigNodeName
        End Get
        Set(ByVal Value As String)
            m_ConfigNodeName = Value
        End Set
    End Property
    Shared iProgDebug As Int32 = 0
    ''' <summary>
    ''' The getter reads the level from the manager whenever one exists and falls back to the cached
    ''' value. The setter writes both, so the two stay in step once a manager is set.
    ''' </summary>
    Public Shared Property ProgDebug() As Integer
        Get
            If Not apProgMgr Is Nothing Then _
                iProgDebug = apProgMgr.iProgDebug
            Return iProgDebug
        End Get
        Set(ByVal Value As Integer)
            iProgDebug = Value
            If Not apProgMgr Is Nothing Then _
                apProgMgr.iProgDebug = iProgDebug
        End Set
    End Property

    Public Shared Property apProgMgr() As ApFramework9.ApProgWorkMgr
        Get
            Return m_ApProgMgr
        End Get
        Set(ByVal value As ApFramework9.ApProgWorkMgr)
            m_ApProgMgr = value
        End Set
    End Property
    Public ReadOnly Property apUtilsGen() As ApFramework9.ApUtilsGen
        Get
            Return m_utilsGen
        End Get
    End Property
    Public Shared ReadOnly Property appPath() As String
        Get
            Return m_appPath
        End Get
    End Property
    ''' <summary>
    ''' Lazily takes the application from the manager when the constructor didn't get one; the value
    ''' stays cached afterwards.
    ''' </summary>
    Public Shared ReadOnly Property pApp() As IApplication
        Get
            If m_App Is Nothing Then
                If Not m_ApProgMgr Is Nothing Then _
                    m_App = m_ApProgMgr.pApp
            End If
            Return m_App
        End Get
    End Property
    Public Shared ReadOnly Property pMap() As IMap
        Get
            Return pDoc.FocusMap
        End Get
    End Property
    ''' <summary>
    ''' Reads m_App directly, not pApp, so it throws if neither the constructor nor a pApp call has
    ''' set the application; pMap and refreshMap inherit this.
    ''' </summary>
    Public Shared ReadOnly Property pDoc() As IMxDocument
        Get
            Return m_App.Document
        End Get
    End Property
    Public Shared ReadOnly Property xmlFileRead() As Boolean
        Get
            Return m_xmlLoaded
        End Get
    End Property

    Public Shared ReadOnly Property helpFileName() As String
        Get
            Return m_HelpFileName
        End Get
    End Property

    ''' <summary>
    ''' The first read looks up the editor extension by its ProgID string and caches it; initConfig
    ''' also fills the cache, and the setter can replace it.
    ''' </summary>
    Public Shared Property Editor() As IEditor
        Get
            If m_editor Is Nothing Then
                Dim pUID As UID = New UID
                pUID.Value = "esriCore.editor"
                m_editor = m_App.FindExtensionByCLSID(pUID)
                pUID = Nothing
            End If
            Return m_editor
        End Get
        Set(ByVal value As ESRI.ArcGIS.Editor.IEditor)
            m_editor = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing on success and leaves apLayers set to the collection the manager returns. On
    ''' failure it returns an ApplicationException, carrying the manager's error description when
    ''' one exists, and apLayers may then be Nothing.
    ''' </summary>
    Public Shared Function findLayers(ByRef apLayers As ApFramework9.ApLayers, ByVal sTitle As String, _
                 ByVal sHelpTopic As String, ByVal iVerify As Integer, ByVal sHelpFileName As String, _
                                 Optional ByVal iDebug As Integer = 0, Optional ByVal sMapName As String = "") As ApplicationException

        ' Each parameter goes in under a key read from the manager's resource strings, which is
        ' how GetApLayersByCollection is expected to find it.
        Dim vCollection As ApFramework9.dCollection = New ApFramework9.dCollection
        Dim err As ApFramework9.ApError
        Dim msg As String
        Try
            ' An empty map name defaults to the name of the focus map.
            If sMapName = "" Then sMapName = apProgMgr.GetElementName(pMap)
            vCollection.Add(sTitle, apProgMgr.GetResString(ApFramework9.ApKeyConstants.lb_MapFileName))
            vCollection.Add(sHelpFileName, apProgMgr.GetResString(ApFramework9.ApKeyConstants.tb_HelpFileName))
            vCollection.Add(sHelpTopic, apProgMgr.GetResString(ApFramework9.ApKeyConstants.lb_HelpTopic))
            vCollection.Add(iVerify, apProgMgr.GetResString(ApFramework9.ApKeyConstants.lb_ReturnValueOptions))
            vCollection.Add(sMapName, apProgMgr.GetResString(ApFramework9.ApKeyConstants.lb_MapName))
            vCollection.Add(configNodeName, apProgMgr.GetResString(ApFramework9.ApKeyConstants.tb_ConfigNodeName))
            Dim rtnLayers As ApFramework9.dCollection
            rtnLayers = apProgMgr.GetApLayersByCollection(apLayers, vCollection)

            ' The returned collection holds the layers at index 0 and, when they are Nothing, an
            ' ApError at index 1.
            apLayers = rtnLayers.GetValue(0)
            If apLayers Is Nothing Then
                err = rtnLayers.GetValue(1)
                If Not err Is Nothing Then
                    Return New ApplicationException(err.Description)
                Else
                    Return New ApplicationException("")
                End If
            End If

            ' The debug dialog appears when the manager's debug level is exactly 1 or the caller
            ' passes any non-zero iDebug.
            If apProgMgr.iProgDebug = 1 Or Not iDebug = 0 Then
                Dim xml As String = apLayers.toString("")
                msg = apLayers.Count & " returned."
                apProgMgr.ShowMsgBox(xml, msg, Nothing, VBRUN.FormShowConstants.vbModal)
            End If
        Catch ex As Exception
            ' Exceptions that are already ApplicationException are returned as they are; others
            ' are wrapped with the original as the inner exception.
            If TypeOf ex Is ApplicationException Then
                findLayers = ex
            Else
                findLayers = New ApplicationException(ex.Message, ex)
            End If
            If iDebug <> 0 Then ShowMsg(ex.ToString & ", " & ex.Source, MsgBoxStyle.OkOnly, "WBDConfig.findLayers")
        End Try
    End Function
    ''' <summary>
    ''' Stops at the first bad entry. An entry passes with a valid pLayer, or with no pLayer but a
    ''' non-Nothing pTable. Messages are appended to sMsg, so the caller's existing text is kept.
    ''' </summary>
    Public Shared Function allLayersOk(ByVal apLayers As ApFramework9.ApLayers, _
            Optional ByRef sMsg As String = "") As Boolean
        Dim rtnValue As Boolean = True
        If apLayers Is Nothing Then
            sMsg = sMsg & "apLayers is nothing."
            Return False
        End If
        If apLayers.Count = 0 Then
            sMsg = sMsg & "apLayers.count=0."
            Return False
        End If
        Dim pApLayer As ApFramework9.ApLayer
        Dim ApTable As ITable
        Dim ApLyr As ILayer
        For Each pApLayer In apLayers
            ApLyr = pApLayer.pLayer
            If ApLyr Is Nothing Then
                ApTable = pApLayer.pTable
                If ApTable Is Nothing Then
                    sMsg = sMsg & " " & pApLayer.Name & "'s pLayer/pTable is nothing."
                    rtnValue = False
                    Exit For
                End If
            Else
                If Not ApLyr.Valid Then
                    sMsg = sMsg & " " & pApLayer.Name & "'s pLayer is not valid."
                    rtnValue = False
                    Exit For
                End If
            End If
        Next
        Return rtnValue
    End Function
    ''' <summary>
    ''' Returns True straight away once loaded. Otherwise m_App must already be set, because the
    ''' manager and editor are found as its extensions. Success means a non-empty configuration node
    ''' name came back from LoadXml, and any exception gives False.
    ''' </summary>
    Public Overloads Function initConfig(ByVal configFileName As String, Optional ByVal bCreateLog As Boolean = True, Optional ByVal LogFileHd As String = "Ap") As Boolean '
        Dim bInitConfigOk As Boolean = True
        Try
            If m_xmlLoaded Then Return True '' only initialize the configuration once
            Dim lStart As Long = System.DateTime.Now.Ticks
            bCreateLogFile = bCreateLog
            Dim appPath As String = ApConfig.getAppPath()
            Dim pUID As UID = New UID
            pUID.Value = K_ApFramework9PROGID
            m_ApProgMgr = m_App.FindExtensionByCLSID(pUID)
            m_utilsGen = m_ApProgMgr.pUtils
            m_appPath = appPath '
            If Not m_ApProgMgr Is Nothing Then
                ' A missing configuration file is only reported; LoadXml is still called with the
                ' same path.
                If Not fileExist(m_appPath & configFileName) Then
                    m_ApProgMgr.Write2LogFile("File:" & m_appPath & configFileName & " is not found. [ApConfig.initConfig]", True)
                    m_ApProgMgr.SetMsg("File:" & m_appPath & configFileName & " is not found. [ApConfig.initConfig]")
                End If
                configNodeName() = m_ApProgMgr.LoadXml(m_appPath & configFileName)
                m_HelpFileName = m_ApProgMgr.GetHelpFileName(m_ConfigNodeName)
                Try
                    '' only overwrite the Log file header when it's defined in the xml file
                    s = m_ApProgMgr.GetProgramParam(configNodeName, "LogFile")
                    If s <> "" Then LogFileHd = s
                    bCreateLog = UCase(Trim(s)) <> K_NOLOG
                Catch ex As Exception
                    bCreateLog = True
                End Try
                bInitConfigOk = m_ConfigNodeName <> ""
            End If
            ' The file opens only when this process has no open log yet. The flag records whether
            ' openLogFile succeeded, so a failed open is tried again by a later initConfig.
            If Not m_logFileOpened And bCreateLog Then
                m_logFileOpened = openLogFile(LogFileHd)
            End If
            ' Reuses the same UID object, now pointing at the editor ProgID, to refresh the cached
            ' editor.
            pUID.Value = "esriCore.editor"
            m_editor = m_App.FindExtensionByCLSID(pUID) ' IEditor

            ' lStart is passed so the log entry can relate to the time initialization began.
            ApConfig.write2Log(appPath & " started with xml node=" & configNodeName, True, lStart)
        Catch ex As Exception
            bInitConfigOk = False
        Finally


        End Try
        Return bInitConfigOk
    End Function
    ''' <summary>
    ''' Copies the files matching pattern (all when empty) from the application's lyrFiles folder
    ''' to the lyrFiles folder beside the map document. Because of the rule in copyFiles, existing
    ''' files there are overwritten whenever that folder already exists.
    ''' </summary>
    Public Shared Sub copyLayerFiles(Optional ByVal srcLocation As String = "", _
                  Optional ByVal targetLocation As String = "", _
                  Optional ByVal pattern As String = "", _
                  Optional ByVal bOverwrite As Boolean = False)
        If srcLocation = "" Then srcLocation = ApConfig.getAppPath() & lyrFilePathWBS
        ' By default the target is the lyrfiles folder beside the map document, as resolved by the
        ' manager's utilities.
        If targetLocation = "" Then targetLocation = apProgMgr.pUtils.GetMxdPath(apProgMgr.pApp) & lyrFilePathWBS
        copyFiles(srcLocation, targetLocation, pattern, bOverwrite)
    End Sub
    Public Function getMXDPath() As String
        Return apProgMgr.pUtils.GetMxdPath(apProgMgr.pApp)
    End Function
    ''' <summary>
    ''' Copies files matching pattern from srcLocation into targetLocation and creates the target
    ''' when needed. Errors are logged and end the copying, so files after a failing one are not
    ''' copied.
    ''' </summary>
    Public Shared Sub copyFiles(ByVal srcLocation As String, ByVal targetLocation As String, _
                    Optional ByVal pattern As String = "*.*", _
                    Optional ByVal bOverwrite As Boolean = False)
        Try
            Dim bCreated As Boolean
            Call makeSureDirExist(targetLocation, bCreated)
            ' A trailing backslash is added so file names can be appended directly.
            targetLocation = IIf(Right(targetLocation, 1) = "\", targetLocation, targetLocation & "\")
            ' bOverwrite can only stay False for a folder created just now, so files in an
            ' existing target are always overwritten. For example, if lyrfiles already holds
            ' a.lyr, copying a.lyr replaces it even when the caller passes False.
            If Not bCreated Then bOverwrite = True
            Dim objDirInfo As New DirectoryInfo(srcLocation)
            Dim fInfo As FileInfo
            If objDirInfo.Exists Then
                If pattern = "" Then pattern = "*.*"
                Dim fInfoS() As FileInfo = objDirInfo.GetFiles(pattern)
                ' This local i hides the shared field i, so the loop doesn't disturb it.
                Dim i As Integer
                Dim nFiles As Integer = fInfoS.Length
                Dim bCopyIt As Boolean
                If nFiles > 0 Then
                    For i = 0 To nFiles - 1
                        fInfo = fInfoS(i)
                        If bOverwrite Then
                            bCopyIt = True
                        Else
                            ' The existence check only matters with bOverwrite False, which
                            ' happens only for a newly created and normally empty folder.
                            If fileExist(targetLocation & fInfo.Name) Then
                                bCopyIt = False
                            Else
                                bCopyIt = True
                            End If
                        End If
                        If bCopyIt Then fInfo.CopyTo(targetLocation & fInfo.Name, bOverwrite)
                    Next
                End If
            End If
        Catch ex As Exception
            write2Log("Apconfig.copyFiles. " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' For each entry with a pLayer, picks a .lyr file and hands it to setLayerRenderer, which may
    ''' also look in alternatePath. A layerFilesPath that doesn't exist is replaced by the
    ''' application's lyrfiles folder, which is created if needed.
    ''' </summary>
    Public Shared Sub setApLayerRenders(ByVal apLayers As ApFramework9.ApLayers, Optional ByVal layerFilesPath As String = "", _
                    Optional ByVal alternatePath As String = "")
        Try
            Dim bCreated As Boolean
            ' Despite its name, mxdPath holds the application's lyrfiles folder. It is both the
            ' default search folder and the second folder tried.
            Dim mxdPath As String = getAppPath() & lyrFilePathWBS
            If layerFilesPath = "" Then
                layerFilesPath = mxdPath
            Else
                If Not dirExist(layerFilesPath) Then
                    layerFilesPath = ApConfig.getAppPath() & lyrFilePathWBS
                    Call makeSureDirExist(layerFilesPath, bCreated)
                End If
            End If
            Dim fullFileName As String
            Dim pApLayer As ApFramework9.ApLayer
            For Each pApLayer In apLayers
                If Not pApLayer.pLayer Is Nothing Then
                    ' Search order is Alias, Name, then TagName in layerFilesPath, then the same
                    ' three in mxdPath. For Alias "Streams", Name "STRM" and TagName "stm" it
                    ' tries Streams.lyr, STRM.lyr and stm.lyr in each folder. If none exists, the
                    ' last candidate is still passed on.
                    fullFileName = layerFilesPath & pApLayer.Alias & lyrFileExt
                    If Not fileExist(fullFileName) Then
                        fullFileName = layerFilesPath & pApLayer.Name & lyrFileExt
                        If Not fileExist(fullFileName) Then
                            fullFileName = layerFilesPath & pApLayer.TagName & lyrFileExt
                            If Not fileExist(fullFileName) Then
                                fullFileName = mxdPath & pApLayer.Alias & lyrFileExt
                                If Not fileExist(fullFileName) Then
                                    fullFileName = mxdPath & pApLayer.Name & lyrFileExt
                                    If Not fileExist(fullFileName) Then
                                        fullFileName = mxdPath & pApLayer.TagName & lyrFileExt
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Call setLayerRenderer(pApLayer.pLayer, fullFileName, Nothing, alternatePath)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the renderer and the first annotation class from a .lyr file onto a feature layer.
    ''' Returns True when there is nothing to apply: no file is found or the target layer is
    ''' invalid. Returns False only when an exception is caught and logged.
    ''' </summary>
    Public Shared Function setLayerRenderer(ByVal pLayerIn As ESRI.ArcGIS.Carto.ILayer, _
                                            ByVal fullFileName As String, _
                                            Optional ByVal layerFile As IGxLayer = Nothing, _
                                            Optional ByVal alternatePath As String = "") As Boolean
        Dim pLayerToRender As IGeoFeatureLayer
        Dim pFLayerSymbology As IGeoFeatureLayer

        Dim pCLayerSymbology, pCLayerSymbologyTmp As IAnnotateLayerPropertiesCollection
        Dim pAnnoProps1, pAnnoProps2 As IAnnotateLayerProperties
        Dim iRenderFieldCount As Integer
        Try
            If layerFile Is Nothing Then
                Dim bExist As Boolean
                bExist = fileExist(fullFileName)
                If Not bExist Then
                    ' When the named file is missing, the same file name is tried in
                    ' alternatePath. fullFileName is switched to that folder even if the file
                    ' isn't there either.
                    If dirExist(alternatePath) Then
                        alternatePath = IIf(Right(alternatePath, 1) = "\", alternatePath, alternatePath & "\")
                        Dim sFileName As String = getFileName(fullFileName)
                        bExist = fileExist(alternatePath & sFileName)
                        fullFileName = alternatePath & sFileName
                    End If
                End If
                If bExist Then
                    ' The .lyr file is opened through the catalog's GxLayer by setting its file
                    ' path, and its Layer supplies the symbology.
                    layerFile = New ESRI.ArcGIS.Catalog.GxLayerClass
                    DirectCast(layerFile, IGxFile).Path = fullFileName
                End If
            End If
            If Not layerFile Is Nothing Then
                Try
                    If TypeOf pLayerIn Is ESRI.ArcGIS.Carto.FeatureLayer Then
                        pLayerToRender = pLayerIn
                        pFLayerSymbology = layerFile.Layer
                        If pLayerToRender.Valid Then
                            Dim pRenderer As IFeatureRenderer = pFLayerSymbology.Renderer
                            ' A unique value renderer is copied only when its last field exists in
                            ' the target feature class, e.g. a renderer on field CLASS is skipped
                            ' for a class with no CLASS field. A renderer with zero fields is
                            ' never copied.
                            If TypeOf pRenderer Is UniqueValueRenderer Then
                                Dim pUvr As IUniqueValueRenderer = pRenderer
                                iRenderFieldCount = pUvr.FieldCount
                                If iRenderFieldCount > 0 Then
                                    If pLayerToRender.FeatureClass.FindField(pUvr.Field(iRenderFieldCount - 1)) >= 0 Then _
                                        pLayerToRender.Renderer = pFLayerSymbology.Renderer
                                End If
                            Else
                                pLayerToRender.Renderer = pFLayerSymbology.Renderer
                            End If

                            'annotation
                            pCLayerSymbologyTmp = pFLayerSymbology.AnnotationProperties
                            pCLayerSymbology = pLayerToRender.AnnotationProperties
                            ' Only annotation class index 0 is used on each side: the target's
                            ' first class gets the source's where clause, label expression and
                            ' symbol, and is renamed to Default.
                            pCLayerSymbologyTmp.QueryItem(0, pAnnoProps2, Nothing, Nothing)
                            pCLayerSymbology.QueryItem(0, pAnnoProps1, Nothing, Nothing)
                            pAnnoProps1.Class = "Default"
                            pAnnoProps1.WhereClause = pAnnoProps2.WhereClause
                            Dim pLabelEngineLayerProperties1 As ILabelEngineLayerProperties = pAnnoProps2
                            Dim pLabelEngineLayerProperties2 As ILabelEngineLayerProperties = pAnnoProps1
                            pLabelEngineLayerProperties2.Expression = pLabelEngineLayerProperties1.Expression
                            pLabelEngineLayerProperties2.Symbol = pLabelEngineLayerProperties1.Symbol
                            pLayerToRender.DisplayField = pFLayerSymbology.DisplayField
                            pLayerToRender.DisplayAnnotation = pFLayerSymbology.DisplayAnnotation
                        End If
                    Else
                        pFLayerSymbology.Renderer = pFLayerSymbology.Renderer
                    End If
                Catch ex As Exception
                    write2Log("ApConfig.setLayerRenderer: " & ex.ToString, False)
                    Return False
                End Try
            End If
            Return True
        Catch ex As Exception
            write2Log("ApConfig.setLayerRenderer: " & ex.ToString, False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens a folder through the ArcInfo workspace factory. It returns Nothing when the open
    ''' fails, and the feature workspace is returned typed as IWorkspace.
    ''' </summary>
    Public Function openAIWorkspace(ByVal sPath As String) As IWorkspace
        Dim pFWorkspace As IFeatureWorkspace
        Try
            Dim p As IWorkspaceFactory = New ArcInfoWorkspaceFactoryClass
            pFWorkspace = p.OpenFromFile(sPath, 0)
        Catch ex As Exception

        End Try
        Return pFWorkspace
    End Function
    ''' <summary>
    ''' Opens the coverage sCoverName as a feature dataset. It first looks for a feature class whose
    ''' alias matches sCovFCName in any case, then falls back to one whose alias equals sType in
    ''' lower case. Returns Nothing when neither matches or any step fails.
    ''' </summary>
    Public Function openAICoverage(ByVal sCoverName As String, _
                                   ByVal sPath As String, _
                                   ByVal sType As String, _
                                   ByVal sCovFCName As String, _
                                   Optional ByVal pWorkspace As IFeatureWorkspace = Nothing _
                                   ) As IFeatureClass
        Dim pCovFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pFDS As IFeatureDataset
            Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim FClasses As IEnumDataset
            ' A supplied workspace takes priority; sPath is used only when none is given.
            If pWorkspace Is Nothing Then
                If sPath <> "" Then
                    pWorkspace = openAIWorkspace(sPath)
                End If
            End If
            If Not pWorkspace Is Nothing Then
                pFDS = pWorkspace.OpenFeatureDataset(sCoverName)
                If sCovFCName <> "" Then
                    sCovFCName = UCase(sCovFCName)
                    FClasses = pFDS.Subsets
                    pFeatureClass = FClasses.Next
                    Do Until pFeatureClass Is Nothing
                        If sCovFCName = UCase(pFeatureClass.AliasName) Then
                            pCovFeatureClass = pFeatureClass
                            Exit Do
                        End If
                        pFeatureClass = FClasses.Next
                    Loop
                End If
                If pCovFeatureClass Is Nothing Then
                    ' An empty type, including Nothing from getTypeName, becomes "point". The
                    ' comparison lowercases only the alias, so sType is trimmed and lowercased
                    ' first.
                    If sType = "" Then sType = "point"
                    sType = LCase(Trim(sType))
                    If FClasses Is Nothing Then FClasses = pFDS.Subsets
                    ' Reset is needed because the first search may have advanced or used up the
                    ' same enumerator.
                    FClasses.Reset()
                    pFeatureClass = FClasses.Next
                    Do Until pFeatureClass Is Nothing
                        If sType = LCase(pFeatureClass.AliasName) Then
                            pCovFeatureClass = pFeatureClass
                            Exit Do
                        End If
                        pFeatureClass = FClasses.Next
                    Loop
                End If
            End If
        Catch ex As Exception
        End Try
        Return pCovFeatureClass
    End Function

    ''' <summary>
    ''' Reduces a geometry type to the words "arc", "polygon" or "point", which loadLayers passes to
    ''' openAICoverage as the fallback alias. Types not listed return Nothing, which openAICoverage
    ''' treats as "point".
    ''' </summary>
    Public Function getTypeName(ByVal geomType As ESRI.ArcGIS.Geometry.esriGeometryType) As String
        Select Case geomType
            Case esriGeometryType.esriGeometryPath, _
                        esriGeometryType.esriGeometryLine, _
                        esriGeometryType.esriGeometryRay, _
                        esriGeometryType.esriGeometryCircularArc, _
                        esriGeometryType.esriGeometryEllipticArc, _
                        esriGeometryType.esriGeometryBezier3Curve, _
                        esriGeometryType.esriGeometryPolyline
                Return "arc"
            Case esriGeometryType.esriGeometryBag, esriGeometryType.esriGeometryPolygon, _
            esriGeometryType.esriGeometryEnvelope
                Return "polygon"
            Case esriGeometryType.esriGeometryPoint, esriGeometryType.esriGeometryMultipoint
                Return "point"
        End Select
    End Function
    ''' <summary>
    ''' Does nothing and returns True for file-system workspaces or when an edit session is already
    ''' active. Otherwise it tries to register the class, or its feature dataset when it has one, as
    ''' versioned, then starts editing and an edit operation. It uses m_editor directly, so
    ''' initConfig must have set it.
    ''' </summary>
    Public Shared Function startEditor(ByRef pWorkspace As IWorkspace, _
           Optional ByVal pFC As IFeatureClass = Nothing) As Boolean
        Dim rtnVal As Boolean = True
        Try
            If pWorkspace.Type <> esriWorkspaceType.esriFileSystemWorkspace Then
                If m_editor.EditState = esriEditState.esriStateNotEditing Then
                    If Not pFC Is Nothing Then
                        Dim ApFdset As ESRI.ArcGIS.Geodatabase.IFeatureDataset = pFC.FeatureDataset
                        If ApFdset Is Nothing Then
                            apProgMgr.pUtils.Try2RegisterAsVersioned(pFC, True)
                        Else
                            apProgMgr.pUtils.Try2RegisterAsVersioned(ApFdset, True)
                        End If
                    End If
                    m_editor.StartEditing(pWorkspace)
                    m_editor.StartOperation()
                End If
            End If

        Catch ex As Exception
            write2Log("startEditor: " & ex.ToString, True)
            rtnVal = False
        End Try
        Return rtnVal
    End Function
    ''' <summary>
    ''' Pairs with startEditor: ends the open operation, with sMsg as its label, and then the
    ''' session, saving only when bSave is True. Returns True also when there was nothing to stop.
    ''' </summary>
    Public Shared Function stopEditor(ByRef pWorkspace As IWorkspace, _
     ByVal bSave As Boolean, _
     ByVal sMsg As String) As Boolean
        Dim rtnVal As Boolean = True
        Try
            If pWorkspace.Type <> esriWorkspaceType.esriFileSystemWorkspace Then
                If m_editor.EditState = esriEditState.esriStateEditing Then
                    m_editor.StopOperation(sMsg)
                    m_editor.StopEditing(bSave)
                End If
            End If
        Catch ex As Exception
            rtnVal = False
        End Try
        Return rtnVal
    End Function
    ''' <summary>
    ''' Finds a command by a fixed UID in the document's command bars and executes it. There is no
    ''' error handling here, so a command that isn't found makes this throw to the caller.
    ''' </summary>
    Public Sub zoom2Selected()
        Dim pDoc As IDocument = apProgMgr.pApp.Document
        Dim pUID As UID
        pUID = New UID
        pUID.Value = "{AB073B49-DE5E-11D1-AA80-00C04FA37860}"
        Dim pCmdItem As ICommandItem = pDoc.CommandBars.Find(pUID, False, False)
        pCmdItem.Execute()
    End Sub
    ''' <summary>
    ''' Sets dMapUnit2OutUnit to the factor from map units to eOutUnit: meters per map unit times
    ''' Meter2OtherUnit. For a projection in units of 0.3048 m and eOutUnit Meter the result is
    ''' 0.3048; for Foot it is 0.3048 × 3.281 ≈ 1.0. Returns False, with the factor 1.0 and a
    ''' message in sMsg, when the XY unit can't be found.
    ''' </summary>
    Public Function getDatasetLinearUnitConv(ByRef pDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset, _
                                             ByRef eOutUnit As OtherUnit, _
                                             ByRef dMapUnit2OutUnit As Double, _
                                             Optional ByRef zFactor As Double = 1.0, _
                                             Optional ByRef sMsg As String = "", _
                                             Optional ByRef sZUnitMsg As String = "") As Boolean
        On Error GoTo L1
        Dim pColl As ApFramework9.dCollection
        Dim dMapUnits As Double
        Dim rtnVal As Boolean
        Dim sMapUnitName As String
        Dim iCount As Integer = 0
        zFactor = 1.0
        dMapUnit2OutUnit = 1.0
        getDatasetLinearUnitConv = True
        sMsg = ""
        sZUnitMsg = ""
        ' This -1 replaces the 1.0 set just before and marks "unit not found" until a coordinate
        ' system case sets a real value.
        dMapUnit2OutUnit = -1
        If Not pDataset Is Nothing Then
            Dim pSpaRef As ESRI.ArcGIS.Geometry.ISpatialReference = pDataset.SpatialReference
            If Not pSpaRef Is Nothing Then '
                ' get map unit projection/geographic coordinate system
                Select Case True
                    Case TypeOf pSpaRef Is IProjectedCoordinateSystem, _
                         TypeOf pSpaRef Is IProjectedCoordinateSystem2, _
                         TypeOf pSpaRef Is IProjectedCoordinateSystem3 '

                        Dim pPrjCoordSys As IProjectedCoordinateSystem = pSpaRef '
                        Dim pLineUnit As ILinearUnit = pPrjCoordSys.CoordinateUnit
                        If pLineUnit Is Nothing Then
                        Else
                            ' For projected systems the factor is the coordinate unit's length in
                            ' meters.
                            dMapUnit2OutUnit = pLineUnit.MetersPerUnit
                        End If
                    Case TypeOf pSpaRef Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem, _
                         TypeOf pSpaRef Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem2 '

                        Dim pGeoSpaRef As IGeographicCoordinateSystem = pSpaRef
                        Dim pAngUnit As ESRI.ArcGIS.Geometry.IAngularUnit = pGeoSpaRef.CoordinateUnit
                        If pAngUnit Is Nothing Then
                        Else
                            ' For geographic systems the angular unit's conversion factor is used
                            ' in the same place and then scaled as if it were a length.
                            dMapUnit2OutUnit = pAngUnit.ConversionFactor
                        End If
                    Case TypeOf pSpaRef Is IUnknownCoordinateSystem
                        dMapUnit2OutUnit = -1.0
                    Case Else
                End Select
                ' The Z factor comes from the Z unit's conversion factor. A missing Z unit gives
                ' 1.0 and a note in sZUnitMsg, but it doesn't make the function return False.
                Dim pLinearUnit As ESRI.ArcGIS.Geometry.ILinearUnit = pSpaRef.ZCoordinateUnit
                If pLinearUnit Is Nothing Then
                    zFactor = 1.0
                    sZUnitMsg = "Z-unit is not set: XY coordinate is used as Z-unit "
                Else
                    zFactor = pLinearUnit.ConversionFactor
                End If

            End If
        End If
        ' Reached with -1 for a Nothing dataset, a Nothing spatial reference, an unknown
        ' coordinate system or a unit that can't be read.
        If dMapUnit2OutUnit = -1 Then        '
            If sMsg = "" Then
                sMsg = "XY coordinate unit is not set "
            Else
                sMsg = sMsg & vbCrLf & "XY coordinate unit is not set "
            End If
            dMapUnit2OutUnit = 1.0
            getDatasetLinearUnitConv = False
            Exit Function
        End If
        dMapUnit2OutUnit = dMapUnit2OutUnit * Meter2OtherUnit(eOutUnit)
        Exit Function

L1:         '
        ' Any runtime error jumps here and returns False, with the outputs left as they were when
        ' the error happened.
        getDatasetLinearUnitConv = False
        Exit Function '
    End Function
    ''' <summary>
    ''' Does nothing until the application is known; it clears the focus map's selection.
    ''' </summary>
    Public Shared Sub clearSelection()
        If Not m_App Is Nothing Then
            Dim pMap As IMap = CType(m_App.Document, IMxDocument).FocusMap
            pMap.ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Redraws the focus map and refreshes the table of contents as requested. Both depend on m_App
    ''' through pMap and pDoc.
    ''' </summary>
    Public Shared Sub refreshMap(Optional ByVal bMapRefresh As Boolean = True, Optional ByVal bTOCRefresh As Boolean = True)
        If bMapRefresh Then DirectCast(pMap, IActiveView).Refresh()
        If bTOCRefresh Then pDoc.UpdateContents()
    End Sub
    ''' <summary>
    ''' Sets the focus map's extent to the layer's extent without redrawing, so callers need
    ''' refreshMap to see the change. A layer that isn't an IGeoDataset makes the cast throw, and
    ''' the error is logged.
    ''' </summary>
    Public Sub zoom2Layer(ByVal flTarget As ESRI.ArcGIS.Carto.ILayer)
        Try
            If flTarget Is Nothing Then Exit Sub
            Dim pGeoDset As IGeoDataset = flTarget
            Dim pEnv As IEnvelope = pGeoDset.Extent

            CType(pMap, IActiveView).Extent = pEnv '
        Catch ex As Exception
            write2Log(Me.[GetType]().ToString() & ": " + ex.ToString, False)
        End Try
    End Sub
    ''' <summary>
    ''' Like zoom2Selected, but with a different command UID; errors here are logged.
    ''' </summary>
    Public Sub zoom2FullExtent()
        Dim pUID As New UID
        Try
            Dim pDoc As IDocument = apProgMgr.pApp.Document
            pUID.Value = "{0830FB35-7EE6-11D0-87EC-080009EC732A}"
            Dim pCmdItem As ICommandItem = pDoc.CommandBars.Find(pUID, False, False)
            pCmdItem.Execute()
        Catch ex As Exception
            write2Log(Me.[GetType]().ToString() & ", " + ex.ToString, False)
        End Try
    End Sub
    ''' <summary>
    ''' A Nothing pApp keeps the application stored by an earlier instance. m_xmlLoaded takes
    ''' initConfig's result, so a failed load is tried again by the next constructor.
    ''' </summary>
    Public Sub New(ByVal pApp As IApplication, ByVal configFileName As String, Optional ByVal bCreateLog As Boolean = True, Optional ByVal LogFileHd As String = "Ap")
        If Not pApp Is Nothing Then m_App = pApp
        If Not m_xmlLoaded Then m_xmlLoaded = initConfig(configFileName, bCreateLog, LogFileHd)
    End Sub
    Public Function SimplifyGeometry(ByVal inGeom As IGeometry) As IGeometry
        ' Uses the default factor of 250.
        Return SimplifyGeometry(inGeom, 250.0)
    End Function
    ''' <summary>
    ''' Simplifies the geometry once with its spatial reference's units divided by nFactor, e.g.
    ''' 1000 / 250 = 4. It then restores the original units and simplifies twice more. A negative
    ''' factor is treated as 250, and 0 skips the unit change. Returns Nothing on any error.
    ''' </summary>
    Public Function SimplifyGeometry(ByVal inGeom As IGeometry, ByVal nFactor As Double) As IGeometry
        Dim pArea As IArea
        Dim dFalseX, dUnits, dNewUnits, dFalseY As Double
        Dim pSpatialRef As ISpatialReference
        Try
            If nFactor < 0 Then nFactor = 250.0
            If nFactor <> 0 Then
                pSpatialRef = inGeom.SpatialReference
                pSpatialRef.GetFalseOriginAndUnits(dFalseX, dFalseY, dUnits)
                dNewUnits = dUnits / nFactor
                pSpatialRef.SetFalseOriginAndUnits(dFalseX, dFalseY, dNewUnits)
            End If
            Dim pTopoOp As ITopologicalOperator2 = inGeom
            pArea = pTopoOp
            ' IsKnownSimple is reset before each pass so Simplify actually runs instead of
            ' trusting an earlier result.
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()
            ' Restores the original units; the Catch restores them when the first Simplify throws.
            If nFactor <> 0 Then pSpatialRef.SetFalseOriginAndUnits(dFalseX, dFalseY, dUnits)
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()
            SimplifyGeometry = pTopoOp
        Catch ex As Exception
            ' dNewUnits is non-zero only after the units were changed, so the original units are
            ' put back only when they were actually altered.
            If dNewUnits <> 0 Then pSpatialRef.SetFalseOriginAndUnits(dFalseX, dFalseY, dUnits)
            SimplifyGeometry = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Keeps only the ring or rings whose length, rounded to a whole number by CLng, equals the
    ''' largest rounded length. It changes the polygon passed in and returns it; a single-ring
    ''' polygon is returned unchanged.
    ''' </summary>
    Public Function polygonCleanUp(ByVal pGeom As IGeometry) As IGeometry
        Dim pGeomColl As IGeometryCollection
        Dim iIdx As Integer
        Dim lMaxLen, lLen As Long
        Dim pPolygon As IPolygon
        Dim pRing, pMaxRing As IRing
        Try
            pPolygon = pGeom
            pGeomColl = pPolygon
            If pGeomColl.GeometryCount > 1 Then
                For iIdx = 0 To pGeomColl.GeometryCount - 1
                    pRing = pGeomColl.Geometry(iIdx)
                    If iIdx = 0 Then
                        pMaxRing = pRing
                        lMaxLen = CLng(pRing.Length)
                    Else
                        ' Ring lengths are compared with the rounded maximum. For rings of 120.7,
                        ' 35.2 and 120.2 the maximum becomes 121, and 120.2 doesn't beat it. Rings
                        ' of 100.4 and 99.6 both round to 100, so both are kept.
                        If pRing.Length > lMaxLen Then
                            pMaxRing = pRing
                            lMaxLen = CLng(pRing.Length)
                        End If
                    End If
                Next
                ' Runs backwards so removing a ring doesn't shift the indices of rings still to be
                ' checked.
                For iIdx = pGeomColl.GeometryCount - 1 To 0 Step -1
                    pRing = pGeomColl.Geometry(iIdx)
                    lLen = CLng(pRing.Length)
                    If lLen <> lMaxLen Then pGeomColl.RemoveGeometries(iIdx, 1)
                Next
            End If
        Catch ex As Exception
        End Try
        Return pPolygon
    End Function
    ''' <summary>
    ''' With no color given, a new RGB color with red and green at 255 is used as the layer's
    ''' selection color.
    ''' </summary>
    Public Sub setSelectionColor(ByVal pFeatureLayer As IFeatureLayer, Optional ByVal pColor As IRgbColor = Nothing)
        Try
            If pColor Is Nothing Then
                pColor = New RgbColorClass
                pColor.Red = 255
                pColor.Green = 255
            End If
            Dim pFeatSel As IFeatureSelection = pFeatureLayer
            pFeatSel.SelectionColor = pColor
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' An explicit pField takes priority over sFieldName. Returns False when the name isn't found
    ''' or the delete throws; a throw is also logged.
    ''' </summary>
    Public Function deleteField(ByVal pFC As IFeatureClass, ByVal sFieldName As String, Optional ByVal pField As IField = Nothing) As Boolean
        Try
            Dim pFields As IFields = pFC.Fields
            If pField Is Nothing Then
                Dim iField As Integer = pFields.FindField(sFieldName)
                If iField >= 0 Then pField = pFields.Field(iField)
            End If
            If Not pField Is Nothing Then
                pFC.DeleteField(pField)
                deleteField = True
            Else
                deleteField = False
            End If
        Catch ex As Exception
            deleteField = False
            write2Log(Me.GetType().Name & ", " & ex.ToString, False)
        End Try
    End Function
    ''' <summary>
    ''' Matches each configured layer to the map by dataset name. If any is missing, asks for a data
    ''' folder and loads the missing layers from rasters, a vector workspace, a .mdb named after the
    ''' folder, or coverages. It then saves the folder name as the function's location parameter and
    ''' applies .lyr symbology. Returns False on cancel or error.
    ''' </summary>
    Public Function loadLayers(ByVal pMap As IMap, ByVal pNode As MSXML2.IXMLDOMNode, ByVal sConfigNodeNameIn As String, _
                               ByVal apFunctionName As String, ByVal sLocationNodeName As String, _
                               ByRef sMsg As String, Optional ByVal bRefreshMap As Boolean = True) As Boolean
        Dim apLayers As ApFramework9.ApLayers
        Dim bAllFound As Boolean = True
        Dim pApLayer As ApFramework9.ApLayer
        Dim bOk As Boolean
        Dim pFolderDlg As FolderBrowserDialog
        Dim iResult As Integer
        Dim lStep As Long
        Dim nLoaded As Integer = 0
        bOk = False
        If sConfigNodeNameIn = "" Then sConfigNodeNameIn = configNodeName
        Dim pFC As IFeatureClass
        Dim pFLayer As IFeatureLayer
        Dim pLayer As ILayer
        Dim pMouseCursor As IMouseCursor
        Dim pLocNode As MSXML2.IXMLDOMNode
        Dim pRasterDS As IRasterDataset
        Dim pRasterLayer As IRasterLayer
        Dim pRasterWS As IRasterWorkspace
        Dim pVectorWS, pCoverWS, pAccessWS As IWorkspace
        Dim sName, sHUC, sPath, sType As String
        Try
            ' Layer files are copied to the map document's lyrfiles folder first, so
            ' setApLayerRenders finds them there later.
            copyLayerFiles()
            lStep = 2
            ' With pNode Nothing, bAllFound stays True, so nothing is loaded and the function
            ' returns True.
            If Not pNode Is Nothing Then
                apLayers = apProgMgr.GetApLayers(pNode, "TagName")
                bAllFound = True
                For Each pApLayer In apLayers
                    pLayer = apProgMgr.pUtils.GetpLayerByDatasetName(pMap, pApLayer.Name, "")
                    If Not pLayer Is Nothing Then
                        pApLayer.pLayer = pLayer
                    Else
                        bAllFound = False
                    End If
                Next
            End If
            If Not bAllFound Then
                sName = apProgMgr.pUtils.GetMxdPath(apProgMgr.pApp)
                If lastPath = "" Then lastPath = sName
                pFolderDlg = New FolderBrowserDialog
                pFolderDlg.Description = "Select the 8-digit HUC directory"
                pFolderDlg.SelectedPath = lastPath
                pFolderDlg.ShowNewFolderButton = False
                iResult = pFolderDlg.ShowDialog()
                If iResult = DialogResult.Cancel Then
                    pFolderDlg = Nothing
                    Return bOk
                End If
                sPath = pFolderDlg.SelectedPath
                lastPath = sPath
                pRasterWS = apProgMgr.pUtils.OpenRasterWorkspace(sPath)
                pVectorWS = apProgMgr.pUtils.OpenVectorWorkSpace(sPath, m_App.hWnd)
                ' The folder's last path component becomes both the .mdb base name and the default
                ' location value. For example, C:\data\07080205\ gives 07080205.
                sName = IIf(Right(sPath, 1) = "\", Left(sPath, Len(sPath) - 1), sPath)
                i = InStrRev(sName, "\")
                sName = Right(sName, Len(sName) - i)
                sHUC = sName
                ' A folder name that isn't numeric makes the user type a number. An empty answer,
                ' as on cancel, ends the function with False, and invalid text asks again.
                If Not IsNumeric(sHUC) Then
                    Do
                        sHUC = InputBox("Please enter a base HUC number:", "Draft Lines Definition", sHUC)
                        If sHUC = "" Then Return bOk
                        If Not IsNumeric(sHUC) Then
                            ShowMsg("Invalid base HUC number is entered.", MsgBoxStyle.OkOnly, "")
                        Else
                            Exit Do
                        End If
                    Loop
                End If
                pMouseCursor = New MouseCursorClass
                pMouseCursor.SetCursor(2)
                ' The .mdb name uses the folder name sName, not a number the user may have typed.
                pAccessWS = apProgMgr.pUtils.OpenAccessWorkSpace(IIf(Right(sPath, 1) = "\", sPath, sPath & "\") & sName & ".mdb", m_App.hWnd)
                pCoverWS = openAIWorkspace(sPath)
                ' Every entry is matched again by alias, which also clears pLayer for entries
                ' whose alias isn't in the map. Only those entries are loaded below.
                For Each pApLayer In apLayers
                    pApLayer.pLayer = apProgMgr.pUtils.GetpLayerByName(pMap, pApLayer.Alias, False)
                Next
                ' Rasters are tried first, so a name that opens as a raster is never tried as a
                ' feature class.
                For Each pApLayer In apLayers
                    If pApLayer.pLayer Is Nothing Then
                        pRasterDS = apProgMgr.pUtils.OpenRasterDataset(pApLayer.Name, "", pRasterWS)
                        If Not pRasterDS Is Nothing Then
                            pRasterLayer = New RasterLayerClass
                            pRasterLayer.CreateFromDataset(pRasterDS)
                            pRasterLayer.Name = pApLayer.Name
                            pApLayer.pLayer = pRasterLayer
                            pMap.AddLayer(pRasterLayer)
                            nLoaded = nLoaded + 1
                        End If
                    End If
                Next
                For Each pApLayer In apLayers
                    If pApLayer.pLayer Is Nothing Then
                        apProgMgr.SetMsg("Loading " & pApLayer.Name)
                        ' Feature classes are searched in the vector workspace, then the .mdb,
                        ' then as a coverage, where Desc is the feature class alias and the
                        ' geometry type word is the fallback.
                        If pApLayer.LayerType = ApFramework9.ApLayerType.FeatureLayer Then
                            pFC = apProgMgr.pUtils.OpenFeatureClass(pVectorWS, pApLayer.Name)
                            If pFC Is Nothing Then
                                pFC = apProgMgr.pUtils.OpenFeatureClass(pAccessWS, pApLayer.Name)
                                If pFC Is Nothing Then
                                    sType = getTypeName(pApLayer.ShapeType)
                                    pFC = openAICoverage(pApLayer.Name, sPath, sType, pApLayer.Desc, pCoverWS)
                                End If
                            End If
                            If Not pFC Is Nothing Then
                                pFLayer = New FeatureLayerClass
                                pFLayer.FeatureClass = pFC
                                pMap.AddLayer(pFLayer)
                                pApLayer.pLayer = pFLayer
                                sName = pApLayer.Alias
                                ' The new layer is named by its alias, or by TagName when the
                                ' alias is empty.
                                sName = IIf(sName = "", pApLayer.TagName, sName)
                                pFLayer.Name = sName
                                nLoaded = nLoaded + 1
                            End If
                        End If
                    Else
                        apProgMgr.SetMsg("Layer " & pApLayer.Name & " already exists.")
                    End If
                Next
                ' When the location parameter can't be set, a new element named sLocationNodeName
                ' holding the value is inserted under the function's node.
                bOk = apProgMgr.SetFunctionParam(sConfigNodeNameIn, apFunctionName, sLocationNodeName, sHUC, "")
                If Not bOk Then
                    pNode = apProgMgr.GetFunctionNode(sConfigNodeNameIn, apFunctionName, "")
                    pLocNode = apProgMgr.pXMLMgr.CreateNode(sLocationNodeName, Nothing, MSXML2.tagDOMNodeType.NODE_ELEMENT, Nothing)
                    pLocNode.text = sHUC
                    apProgMgr.pXMLMgr.InsertNodeUnder(pNode, pLocNode, True)
                    apProgMgr.SetMsg("Save the data location ...")
                End If
                ' Symbology comes from the map document's lyrfiles folder, with the application's
                ' lyrfiles folder as the alternate for missing files.
                setApLayerRenders(apLayers, apProgMgr.pUtils.GetMxdPath(apProgMgr.pApp) & lyrFilePathWBS, getAppPath() & lyrFilePathWBS)
                If bRefreshMap Then refreshMap(True, True)
                sMsg = nLoaded & " layer(s) loaded" & IIf(sPath = "", ".", " from " & sPath)
            End If
            bOk = True
        Catch ex As Exception
            write2Log(Me.GetType().Name & ". " & ex.ToString, False)
            bOk = False
        End Try
        Return bOk
    End Function
    ''' <summary>
    ''' Sets an attribute only when pNode is an element; for other node types the cast throws, and
    ''' the exception is dropped without effect.
    ''' </summary>
    Public Shared Sub setAttribute(ByVal pNode As MSXML2.IXMLDOMNode, ByVal sName As String, ByVal sValue As String)
        Try
            CType(pNode, MSXML2.IXMLDOMElement).setAttribute(sName, sValue)
        Catch ex As Exception
        End Try
    End Sub

#Region "getApplicationNames"

    ''' <summary>
    ''' Returns the names of the child nodes under the node found by a resource-string key, in
    ''' document order. The list is empty when there is no manager or no such node, and on an
    ''' exception it holds the names gathered so far.
    ''' </summary>
    Public Shared Function GetApplicationNames() As ArrayList
        Dim lStart As Long = System.DateTime.Now.Ticks()
        getApplicationNames = New ArrayList
        Dim sKey As String
        Try
            If Not apProgMgr Is Nothing Then
                sKey = apProgMgr.GetResString(ApFramework9.ApKeyConstants.tvKey_Application_Program)
                Dim tmpNode As MSXML2.IXMLDOMNode = apProgMgr.pXMLMgr.GetNodeByName(sKey)
                If Not tmpNode Is Nothing Then
                    Dim pNodeList As MSXML2.IXMLDOMNodeList = tmpNode.childNodes
                    Dim pNode As MSXML2.IXMLDOMNode
                    If Not pNodeList Is Nothing Then
                        pNode = pNodeList.nextNode
                        Do Until pNode Is Nothing
                            getApplicationNames.Add(pNode.nodeName)
                            pNode = pNodeList.nextNode
                        Loop
                    End If
                End If
            End If
        Catch ex As Exception
            Return getApplicationNames
        End Try
    End Function
#End Region
End Class
