' Shared helpers for an ArcMap extension cover four jobs: copying function-configuration XML
' between application sections, exporting layers, tables and cursors to Excel through late-bound
' automation, picking an entry from a list dialog, and resetting data-location settings. Layer
' export runs from ExportApLayers2Excel through GetHtParamsLocal, which merges a layer's own
' parameters over the caller's. It then goes to ExportFeatureLayer2Excel or ExportTable2Excel, and
' both pass a cursor and a record count to ExportCursor2Excel. ExportCursor2Excel relies on
' GetExcelParams and GetFormat to decide where each value lands and how it is formatted. Several
' methods read the shared manager in ApConfig.apProgMgr, so it must be set before they run. Option
' Strict Off lets Excel be driven as Object and lets hashtable values convert to strings and
' integers implicitly.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SpatialAnalyst
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports Microsoft.Win32
Imports System.Resources
Imports IxtaZa.ApNConfig
Public Class ApNFunctions : Inherits ApFunctions
    ''' <summary>
    ''' Appends the separator only when strOrg does not already end with it, so with slash "/" both
    ''' "a/b" and "a/b/" give "a/b/". A Nothing strOrg throws inside the Try and comes back
    ''' unchanged.
    ''' </summary>
    Public Shared Function AddSlash(ByVal strOrg As String, Optional ByVal slash As String = "\") As String
        Try
            If strOrg.EndsWith(slash) Then
                AddSlash = strOrg
            Else
                AddSlash = strOrg & slash
            End If
        Catch ex As Exception
            AddSlash = strOrg
        End Try
    End Function
    ''' <summary>
    ''' Copies every child of one named function dataset configuration from the source application's
    ''' ApFunctionConfigs into the function-config container of the target application, its active
    ''' map, or both, after the user confirms. ConfigLevel is a bit mask: bit 1 selects the
    ''' application level and bit 2 the map level, so 3 copies to both. A target entry with the same
    ''' id, or failing that the same name, is removed before the clone is appended, so repeated
    ''' copies replace rather than duplicate. sMsg receives the copied names and the target paths.
    ''' </summary>
    Public Shared Function CopyConfigNodes(ByVal pProgMgr As ApFramework9.ApProgWorkMgr, ByVal AppNodeS As String, ByVal FunctionName As String, ByVal FunctionConfigName As String, ByVal AppNodeT As String, Optional ByVal ConfigLevel As Integer = 0, Optional ByRef sMsg As String = "") As Integer
        Dim i As Integer, j As Integer, k As Integer, cnt As Integer
        Dim pXElem As MSXML2.IXMLDOMNode, pXLayer As MSXML2.IXMLDOMNode, pXNodes As MSXML2.IXMLDOMNodeList
        Dim pXElemN As MSXML2.IXMLDOMNode, pXNodesN As MSXML2.IXMLDOMNodeList
        Dim pXLayers As MSXML2.IXMLDOMNode, pXLayerNodes As MSXML2.IXMLDOMNodeList
        Dim pXNodeN As MSXML2.IXMLDOMNode, pXElemMapViews As MSXML2.IXMLDOMNode, pXNodesMapViews As MSXML2.IXMLDOMNodeList
        Dim pXElemC As MSXML2.IXMLDOMNode, FunctionTN As MSXML2.IXMLDOMNode, pTNode As MSXML2.IXMLDOMNode
        Dim pXElemApp As MSXML2.IXMLDOMNode, pXElemMap As MSXML2.IXMLDOMNode
        Dim pXNode As MSXML2.IXMLDOMNode, pXChild As MSXML2.IXMLDOMNode
        Dim pXNodeDs As MSXML2.IXMLDOMNodeList
        Dim sfxmlConfig As String, sName As String, sNameS As String, sId As String, sMsgLocal As String = ""
        Dim sTemp As String
        Dim ex As System.Exception
        '
        Try
            ' Whatever manager the caller passes, the rest of the method uses the shared one from
            ' ApConfig.
            pProgMgr = ApConfig.apProgMgr
            '
            'Get all parameter configs node
            '
            sfxmlConfig = pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_TAG_NODE_CONST)
            ' Builds the path root/AppNodeS/ProgParams/ApFunctionConfigs; AddSlash keeps a single
            ' "/" between parts even when the root string already ends with one.
            sfxmlConfig = AddSlash(sfxmlConfig, "/")
            sfxmlConfig = sfxmlConfig & AppNodeS
            sfxmlConfig = AddSlash(sfxmlConfig, "/")
            sfxmlConfig = sfxmlConfig & _
                "ProgParams" & _
                "/" & _
                "ApFunctionConfigs"
            ' The ApFunctionConfigs node is kept so its ActiveNode attribute can later be set to
            ' FunctionName.
            FunctionTN = pProgMgr.pXMLMgr.GetNodeByName(sfxmlConfig, Nothing)
            ' Narrows the path by name predicates built from the ApNConfig delimiters;
            ' FunctionName and FunctionConfigName are placed between single quotes, so they must
            ' not themselves contain one.
            sfxmlConfig = sfxmlConfig & _
                "/" & _
                "ApFunctionConfig" & ApNConfig.K_AttrStart & _
                pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_TAG_NAME_CONST) & _
                "='" & _
                FunctionName & ApNConfig.K_AttrEnd
            sfxmlConfig = sfxmlConfig & _
                "/" & _
                "ApFunctionDatasets" & _
                "/" & _
                "ApFunctionDataset" & ApNConfig.K_AttrStart & _
                pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_TAG_NAME_CONST) & _
                "='" & _
                FunctionConfigName & ApNConfig.K_AttrEnd
            ' The children of this dataset configuration are what gets copied, and its parent
            ' later receives ActiveNode=FunctionConfigName.
            pXElemC = pProgMgr.pXMLMgr.GetNodeByName(sfxmlConfig, Nothing)
            ' The target application's map views are fetched up front; their layer lists are
            ' pruned below of any layer id that the copied configurations carry.
            pXElemMapViews = pProgMgr.GetMapViewsNode(AppNodeT)
            If pXElemMapViews IsNot Nothing Then
                pXNodesMapViews = pXElemMapViews.childNodes()
            End If
            ' When the dataset configuration is missing or has no children, nothing happens, not
            ' even the prompt.
            If pXElemC Is Nothing = False Then
                pTNode = pXElemC.parentNode
                pXNodeDs = pXElemC.childNodes
                If pXNodeDs Is Nothing = False Then
                    If pXNodeDs.length > 0 Then

                        ' Bit 1 selects the application-level container, with an empty map element
                        ' name; sMsgLocal collects the full target paths for the prompt.
                        If (ConfigLevel And 1) = 1 Then
                            pXElemApp = pProgMgr.GetProgramParamNode(AppNodeT, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_FUNCTIONCONFIGS_CONST), "")
                            sMsgLocal = pProgMgr.pXMLMgr.GetFullPath(pXElemApp)
                        End If

                        If (ConfigLevel And 2) = 2 Then
                            ' Bit 2 selects the container for the active map, named through
                            ' GetMapElementName; its path goes on a new line after any application
                            ' path.
                            pXElemMap = pProgMgr.GetProgramParamNode(AppNodeT, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_FUNCTIONCONFIGS_CONST), _
                                pProgMgr.pUtils.GetMapElementName(pProgMgr.pMxDoc, pProgMgr.pMap.Name, Nothing))
                            If sMsgLocal = "" Then
                                sMsgLocal = pProgMgr.pXMLMgr.GetFullPath(pXElemMap)
                            Else
                                sMsgLocal = sMsgLocal & vbCrLf & pProgMgr.pXMLMgr.GetFullPath(pXElemMap)
                            End If
                        End If

                        sName = pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_TAG_NAME_CONST)

                        ' Builds the numbered list for the prompt, so children named A and B give
                        ' "1. A" and "2. B" on separate lines.
                        For i = 0 To pXNodeDs.length - 1
                            pXNode = pXNodeDs.Item(i)
                            If i = 0 Then
                                s = i + 1 & _
                                ". " & _
                                pProgMgr.pXMLMgr.GetAttributeValue(pXNode, sName, Nothing)
                            Else
                                s = s & vbCrLf & _
                                CStr(i + 1) & ". " & pProgMgr.pXMLMgr.GetAttributeValue(pXNode, sName, Nothing)
                            End If
                        Next
                        ' Only Yes goes on; No leaves the XML untouched and sMsg unchanged.
                        j = MsgBox("Confirm to copy (update) the following function configurations: " & vbCrLf & _
                            s & vbCrLf & _
                            "to " & sMsgLocal, MsgBoxStyle.YesNo, "Function Configurations")

                        If j = MsgBoxResult.Yes Then
                            ' Recording the active dataset and function on the source nodes is
                            ' best effort; a failure is swallowed and the copy still proceeds.
                            Try
                                'Add active node
                                ApConfig.setAttribute(pTNode, "ActiveNode", FunctionConfigName)
                                ApConfig.setAttribute(FunctionTN, "ActiveNode", FunctionName)
                            Catch ex
                            End Try

                            'Create configurations for this App

                            sMsg = s & vbCrLf & "Under " & sMsgLocal

                            ' Each child is looked up in each chosen container by id first and
                            ' then by name, so an entry renamed in the source still replaces its
                            ' older copy when the ids agree.
                            For i = 0 To pXNodeDs.length - 1
                                'Copy function configurations
                                pXNode = pXNodeDs.Item(i)
                                sNameS = pProgMgr.pXMLMgr.GetAttributeValue(pXNode, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_TAG_NAME_CONST), Nothing)
                                sId = pProgMgr.pXMLMgr.GetAttributeValue(pXNode, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_ID_CONST), Nothing)

                                If pXElemApp Is Nothing = False Then
                                    sTemp = pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_FUNCTIONCONFIG_CONST) & _
                                        ApNConfig.K_AttrStart & pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_ID_CONST) & _
                                        "='" & sId & ApNConfig.K_AttrEnd
                                    pXChild = pProgMgr.pXMLMgr.GetChildNodeByName(pXElemApp, sTemp, True)
                                    If pXChild Is Nothing Then
                                        sTemp = pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_FUNCTIONCONFIG_CONST) & _
                                            ApNConfig.K_AttrStart & pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_TAG_NAME_CONST) & _
                                            "='" & sNameS & ApNConfig.K_AttrEnd
                                        pXChild = pProgMgr.pXMLMgr.GetChildNodeByName(pXElemApp, sTemp, True)
                                    End If
                                    If pXChild Is Nothing = False Then
                                        pProgMgr.SetMsg("Replacing Node: " & pXChild.nodeName & " Name=" & sNameS)
                                        pXElemApp.removeChild(pXChild)
                                    End If
                                    ' cloneNode(True) copies the whole subtree and leaves the
                                    ' source in place; appending the node itself would move it out
                                    ' of the source configuration.
                                    pXElemApp.appendChild(pXNode.cloneNode(True))
                                End If

                                ' The map-level container gets the same id-then-name replacement,
                                ' independently of the application-level one.
                                If pXElemMap IsNot Nothing Then
                                    sTemp = pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_FUNCTIONCONFIG_CONST) & _
                                        ApNConfig.K_AttrStart & pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_ID_CONST) & _
                                        "='" & sId & ApNConfig.K_AttrEnd
                                    pXChild = pProgMgr.pXMLMgr.GetChildNodeByName(pXElemMap, sTemp, True)
                                    If pXChild Is Nothing Then
                                        sTemp = pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_FUNCTIONCONFIG_CONST) & _
                                            ApNConfig.K_AttrStart & pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_TAG_NAME_CONST) & _
                                            "='" & sNameS & ApNConfig.K_AttrEnd
                                        pXChild = pProgMgr.pXMLMgr.GetChildNodeByName(pXElemMap, sTemp, True)
                                    End If
                                    If pXChild Is Nothing = False Then
                                        pProgMgr.SetMsg("Replacing Node: " & pXChild.nodeName & " Name=" & sNameS)
                                        pXElemMap.removeChild(pXChild)
                                    End If
                                    pXElemMap.appendChild(pXNode.cloneNode(True))
                                End If

                                ' For each layer entry under the copied configuration's ApLayers
                                ' children, any layer with the same id is removed from the
                                ' ApLayers list of every target map view. Failures here are only
                                ' logged, so the copied configuration stands even if pruning stops
                                ' partway.
                                Try
                                    pXNodesN = pProgMgr.pXMLMgr.GetChildNodesByName(pXNode, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_APLAYERS_CONST))
                                    If pXNodesN Is Nothing = False Then
                                        ' nextNode walks the list from its current position and
                                        ' returns Nothing at the end, which ends each While.
                                        pXElemN = pXNodesN.nextNode()
                                        While pXElemN Is Nothing = False
                                            pXNodes = pXElemN.childNodes
                                            pXElem = pXNodes.nextNode()
                                            While pXElem Is Nothing = False
                                                s = pProgMgr.pXMLMgr.GetAttributeValue(pXElem, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_ID_CONST), Nothing)
                                                ' Layer entries without an id attribute prune
                                                ' nothing.
                                                If s <> "" Then
                                                    If pXNodesMapViews Is Nothing = False Then
                                                        ' A fresh list of the map views for each layer id,
                                                        ' since the walk below uses the list up.
                                                        pXNodesMapViews = pXElemMapViews.childNodes()
                                                        pXNodeN = pXNodesMapViews.nextNode()
                                                        While pXNodeN Is Nothing = False
                                                            pXLayers = pProgMgr.pXMLMgr.GetChildNodeByName(pXNodeN, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_T_APLAYERS_CONST), True)
                                                            If pXLayers Is Nothing = False Then
                                                                pXLayerNodes = pXLayers.childNodes
                                                                cnt = pXLayerNodes.length
                                                                ' Walks the live child list from the end so removals
                                                                ' do not shift indices still to be visited; with 3
                                                                ' layers and a match at index 1, the loop next reads
                                                                ' index 0 unaffected.
                                                                For k = cnt - 1 To 0 Step -1
                                                                    pXLayer = pXLayerNodes.Item(k)
                                                                    If pXLayer Is Nothing = False Then
                                                                        If s = pProgMgr.pXMLMgr.GetAttributeValue(pXLayer, pProgMgr.GetResString(ApFramework9.ApKeyConstants.K_STR_ID_CONST), Nothing) Then
                                                                            pXLayers.removeChild(pXLayer)
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If
                                                            pXNodeN = pXNodesMapViews.nextNode()
                                                        End While
                                                    End If
                                                End If
                                                pXElem = pXNodes.nextNode()
                                            End While
                                            pXElemN = pXNodesN.nextNode()
                                        End While
                                    End If
                                Catch exn As System.Exception
                                    ApConfigG.write2Log("ApNFunction.copyConfigNodes, {TryToRemoveApLayers]" & exn.ToString, True, -1)
                                End Try

                            Next
                        End If

                    End If
                End If
            End If
        Catch exg As Exception
            ' Any other error ends the whole operation with a message showing the exception; nodes
            ' already appended stay in the document.
            ApConfigG.ShowMsg("ApNFunctions.CopyConfigNodes, " & exg.ToString, MsgBoxStyle.OkOnly, System.Reflection.Assembly.GetExecutingAssembly().FullName)
        End Try

    End Function
    ''' <summary>
    ''' Exports each layer wrapper in turn: feature layers through their feature class, and wrappers
    ''' without a layer through their table. Before each export, the MDBPATH and LAYERNAME fields
    ''' are filled with the workspace path and dataset name when present, so they can be written as
    ''' constant values. A layer that exists but is not a feature layer is skipped, and the first
    ''' error silently ends the loop.
    ''' </summary>
    Public Shared Function ExportApLayers2Excel(ByVal cApLayers As ApFramework9.ApLayers, Optional ByVal htParams As System.Collections.Hashtable = Nothing)
        Dim htParamsLocal As System.Collections.Hashtable
        Dim pApField As ApFramework9.ApField
        Dim pApLayerTemp As ApFramework9.ApLayer
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, pDs As ESRI.ArcGIS.Geodatabase.IDataset, pLayer As ESRI.ArcGIS.Carto.ILayer
        Dim pTable As ESRI.ArcGIS.Geodatabase.ITable
        Dim pworkspace As ESRI.ArcGIS.Geodatabase.IWorkspace
        Dim ex As System.Exception
        Try
            For Each pApLayerTemp In cApLayers
                ' Each layer starts from a fresh table, so one layer's keys never carry into the
                ' next.
                htParamsLocal = New System.Collections.Hashtable
                pLayer = pApLayerTemp.pLayer
                If Not pLayer Is Nothing Then
                    If TypeOf pLayer Is IFeatureLayer Then
                        pFLayer = pLayer
                        pDs = pFLayer.FeatureClass
                        pworkspace = pDs.Workspace

                        pApField = pApLayerTemp.Fields.GetApFieldByTagName("MDBPATH")
                        If Not pApField Is Nothing Then
                            pApField.Value = pworkspace.PathName
                        End If
                        pApField = pApLayerTemp.Fields.GetApFieldByTagName("LAYERNAME")
                        If Not pApField Is Nothing Then
                            pApField.Value = pDs.Name
                        End If
                        htParamsLocal = GetHtParamsLocal(pApLayerTemp, htParams)
                        ExportFeatureLayer2Excel(pFLayer, htParamsLocal, _
                            pApLayerTemp.Fields())
                    End If
                Else
                    pTable = pApLayerTemp.pTable
                    htParamsLocal = GetHtParamsLocal(pApLayerTemp, htParams)
                    ' The table is used as an IDataset to reach its workspace and name, so the
                    ' table object must implement that interface.
                    pDs = pTable
                    pworkspace = pDs.Workspace
                    pApField = pApLayerTemp.Fields.GetApFieldByTagName("MDBPATH")
                    If Not pApField Is Nothing Then
                        pApField.Value = pworkspace.PathName
                    End If
                    pApField = pApLayerTemp.Fields.GetApFieldByTagName("LAYERNAME")
                    If Not pApField Is Nothing Then
                        pApField.Value = pDs.Name
                    End If
                    ExportTable2Excel(pTable, htParamsLocal, _
                        pApLayerTemp.Fields())
                End If
            Next
        Catch ex
        End Try
    End Function
    ''' <summary>
    ''' Exports only the selected features when the layer has a selection, otherwise the whole
    ''' feature class, with the matching count passed on for progress and RECCNT. Returns
    ''' ExportCursor2Excel's result, or 0 when no cursor was obtained or an error occurred.
    ''' </summary>
    Public Shared Function ExportFeatureLayer2Excel(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal htParams As System.Collections.Hashtable, Optional ByVal pApFields As ApFramework9.ApFields = Nothing) As Integer
        Dim nCnt As Integer
        Try
            Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
            Dim pFSelection As ESRI.ArcGIS.Carto.IFeatureSelection
            Dim pSelSet As ESRI.ArcGIS.Geodatabase.ISelectionSet
            pFC = pFLayer.FeatureClass
            pFSelection = pFLayer
            pSelSet = pFSelection.SelectionSet
            nCnt = pSelSet.Count
            If nCnt > 0 Then
                ' The selection set returns its cursor through the ByRef argument; recycling False
                ' gives each row its own object.
                pSelSet.Search(Nothing, False, pCursor)
            Else
                pCursor = pFC.Search(Nothing, False)
                ' FeatureCount(Nothing) counts every feature, matching the unfiltered search
                ' above.
                nCnt = pFC.FeatureCount(Nothing)
            End If
            If Not pCursor Is Nothing Then
                ExportFeatureLayer2Excel = ExportCursor2Excel(pCursor, htParams, nCnt, True, pApFields)
            End If
        Catch ex As System.Exception
            ApConfigG.ShowMsg("ExportFeatureLayer2Excel" & ex.ToString & vbCrLf & "166,459.50", MsgBoxStyle.OkOnly, "")
        End Try
    End Function
    ''' <summary>
    ''' Exports every row of the table with its full row count; no selection is considered.
    ''' </summary>
    Public Shared Function ExportTable2Excel(ByVal pTable As ESRI.ArcGIS.Geodatabase.ITable, ByVal htParams As System.Collections.Hashtable, Optional ByVal pApFields As ApFramework9.ApFields = Nothing) As Integer
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor, nCnt As Integer
        Try
            pCursor = pTable.Search(Nothing, False)
            nCnt = pTable.RowCount(Nothing)
            ExportTable2Excel = ExportCursor2Excel(pCursor, htParams, nCnt, True, pApFields)
        Catch ex As System.Exception
            ApConfigG.ShowMsg("ExportTable2Excel: " & ex.ToString, MsgBoxStyle.OkOnly, "")
        End Try
    End Function
    ''' <summary>
    ''' Writes cursor rows into an Excel sheet. Each output field has either a field index, which is
    ''' a row number when bFldAsRow is True and a column number otherwise, or a fixed ROW/COL cell.
    ''' Record k lands at position nStartRecIndex+k, after an optional header of aliases. When no
    ''' field has usable settings, every non-blob, non-geometry field is exported in order. After
    ''' writing, an optional macro named by CODE2RUN is run.
    ''' </summary>
    Public Shared Function ExportCursor2Excel(ByVal pCursor As ESRI.ArcGIS.Geodatabase.ICursor, _
        ByVal htParams As System.Collections.Hashtable, _
        ByVal nCnt As Integer, _
        Optional ByVal bFldAsRow As Boolean = True, _
        Optional ByVal pApFields As ApFramework9.ApFields = Nothing) As Integer
        Dim bFound As Boolean
        Dim i As Integer, pField As ESRI.ArcGIS.Geodatabase.IField, pFieldType As ESRI.ArcGIS.Geodatabase.esriFieldType
        Dim nFldIndex As Integer = 1, nColumnIndex As Integer = -1, nRowIndex As Integer = -1
        Dim htColIndex As Hashtable, htRowIndex As Hashtable, htFldIndex As Hashtable, htFormat As Hashtable
        Dim sFormat As String = ""
        Dim j As Integer, pApField As ApFramework9.ApField, pRow As ESRI.ArcGIS.Geodatabase.IRow
        Dim xlDoc As Object, xlBook As Object, xlsheet As Object, sheetName As String, sXLFile As String
        Dim bMakeVisible As Boolean = True
        Dim sExpValue As String, bExpField As Boolean
        Dim bDoSaveAs As Boolean
        Dim nStartRecIndex As Integer = 1
        Dim bDoNotRun As Boolean = False
        Dim sFileName As String, sPath As String, sBaseName As String, sExt As String
        Try
            htRowIndex = New Hashtable
            htColIndex = New Hashtable
            htFormat = New Hashtable
            htFldIndex = New Hashtable


            ' FLDASROW "1" or "0" overrides the argument and other values leave it as passed; a
            ' Nothing htParams throws here, which also blocks the macro at the end.
            Try
                s = htParams("FLDASROW")
                If s = "1" Then
                    bFldAsRow = True
                ElseIf s = "0" Then
                    bFldAsRow = False
                End If
            Catch ex As Exception
                bDoNotRun = True
            End Try

            Try
                ' RECINDEX gives the first row or column used for output. A missing key converts
                ' to 0, which fails the greater-than-zero test for the header line.
                nStartRecIndex = htParams("RECINDEX")
            Catch ex As Exception
                nStartRecIndex = -1
                bDoNotRun = True
            End Try
            bFound = False
            If Not pApFields Is Nothing Then
                If pApFields.Count > 0 Then
                    ' RECCNT, when configured, receives the record count so it can be written as a
                    ' constant value.
                    pApField = pApFields.GetApFieldByTagName("RECCNT")
                    If Not pApField Is Nothing Then pApField.Value = CStr(nCnt)
                    For Each pApField In pApFields
                        ' Each configured field is matched against the cursor by name, then by
                        ' alias, then by alias lookup on the alias and on the name. An index of -1
                        ' means the field is not in the cursor, so its own Value is written
                        ' instead.
                        pApField.index = pCursor.Fields.FindField(pApField.Name)
                        If pApField.index < 0 Then pApField.index = pCursor.Fields.FindField(pApField.Alias)
                        If pApField.index < 0 Then pApField.index = pCursor.Fields.FindFieldByAliasName(pApField.Alias)
                        If pApField.index < 0 Then pApField.index = pCursor.Fields.FindFieldByAliasName(pApField.Name)

                        ' GetExcelParams fills (field index, row, col, format). Add throws on a
                        ' repeated TagName, which ends the export in the outer handler.
                        If GetExcelParams(pApField, nFldIndex, nRowIndex, nColumnIndex, sFormat) Then
                            htFormat.Add(pApField.TagName, sFormat)
                            htRowIndex.Add(pApField.TagName, nRowIndex)
                            htColIndex.Add(pApField.TagName, nColumnIndex)
                            htFldIndex.Add(pApField.TagName, nFldIndex)
                            bFound = True
                        End If
                    Next
                End If
            End If

            ' Fallback used when no configured field has a field index or a cell.
            If Not bFound Then
                'Setup pApfields
                pApFields = New ApFramework9.ApFieldsClass
                j = pCursor.Fields.FieldCount
                nFldIndex = 1
                For i = 0 To j - 1
                    pField = pCursor.Fields.Field(i)
                    pFieldType = pField.Type
                    ' Blob and geometry fields are left out; with fields OBJECTID, Shape and NAME,
                    ' OBJECTID gets index 1 and NAME index 2.
                    If pFieldType <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob And pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then
                        pApField = pApFields.Create(pField.Name, ApFramework9.ApFieldMustExist.K_TRUE, pFieldType, pField.Name, Nothing, Nothing, Nothing, Nothing, 1)
                        pApField.index = i
                        pApField.AdditionalParams = "FLDINDEX=" & CStr(nFldIndex)
                        pApFields.Add(pApField, pApField.TagName)
                        ' No row or column entries are made, so positions here come only from the
                        ' field index.
                        htFldIndex.Add(pApField.TagName, nFldIndex)
                        htFormat.Add(pApField.TagName, "")
                        nFldIndex = nFldIndex + 1
                    End If
                Next
            End If
            '
            'get to it
            s = ""
            i = 0
            ' Starts a new Excel instance through COM on every call, so Excel must be installed on
            ' this machine.
            xlDoc = CreateObject("Excel.Application", "")
            Try
                ' Only EXCELVISIBLE "0" hides Excel; a missing key or any other value shows it.
                s = htParams("EXCELVISIBLE")
                If s = "0" Then
                    bMakeVisible = False
                Else
                    bMakeVisible = True
                End If
            Catch ex As Exception
                bMakeVisible = True
            End Try

            xlDoc.Visible = bMakeVisible
            If Not htParams Is Nothing Then
                sXLFile = htParams("EXCELFILELOCATION")
                sheetName = htParams("EXCELWORKSHEET")
                sExpValue = htParams("EXPORTFIELDNAME")

                ' EXPORTFIELDNAME "0" turns off the header; a missing key reads as Nothing, which
                ' is not equal to "0", so headers are written.
                bExpField = Not (sExpValue = "0")
            Else
                bExpField = True
            End If
            ' With no file location, including when htParams is Nothing, output goes to Sheet1 of
            ' a new workbook.
            If sXLFile = "" Then
                xlBook = xlDoc.Workbooks.Add
                xlsheet = xlBook.Sheets("Sheet1")
            Else
                Try
                    ' A file not found at its given path is looked for by file name in the
                    ' application folder.
                    If Not ApConfigG.fileExist(sXLFile) Then
                        sFileName = ApConfigG.getFileName(sXLFile, "", "", "")
                        sXLFile = ApConfigG.getAppPath() & sFileName
                    End If
                    ' When opening the book or finding the sheet fails, a second try uses the
                    ' application folder; if that also fails, the outer handler below takes over.
                    Try
                        xlBook = xlDoc.Workbooks.Open(sXLFile)
                        xlsheet = xlBook.Sheets(sheetName)
                    Catch ex As Exception
                        sFileName = ApConfigG.getFileName(sXLFile, "", "", "")
                        sXLFile = ApConfigG.getAppPath() & sFileName

                        xlBook = xlDoc.Workbooks.Open(sXLFile)
                        xlsheet = xlBook.Sheets(sheetName)
                    End Try
                    'Look for option to set for save as
                    Try
                        ' Builds a timestamped copy path in an xlsFiles folder under the map
                        ' document path: base name, timestamp text, then the original extension.
                        ' MXDPATH and SAVEDFILE get these values even when DOSAVEAS is not "1".
                        bDoSaveAs = IIf(htParams("DOSAVEAS") = "1", True, False)
                        s = _
                            ApConfig.apProgMgr.pUtils.GetMxdPath(ApConfig.apProgMgr.pApp)

                        pApField = pApFields.GetApFieldByTagName("MXDPATH")
                        If pApField Is Nothing = False Then pApField.Value = s
                        sPath = s & "xlsFiles\"

                        ApConfig.MakeSureDirectoryPathExists(sPath)
                        ApConfigG.getFileName(sXLFile, s, sBaseName, sExt)
                        sPath = sPath & sBaseName & _
                            ApConfigG.getDateTimeAsString(Date.Now, True, 0, 0, 0, 0, 0, 0, 0) & "." & sExt
                        pApField = pApFields.GetApFieldByTagName("SAVEDFILE")
                        If pApField Is Nothing = False Then pApField.Value = sPath

                        If bDoSaveAs Then
                            ' SaveAs makes the open workbook refer to the new path, so the rows
                            ' written below belong to that copy.
                            xlBook.SaveAs(sPath)
                        End If
                    Catch ex As Exception
                        ApConfigG.ShowMsg(("Exportcursor2Excel - Try2GetDoSaveAs " & ex.ToString), MsgBoxStyle.OkOnly, "")
                    End Try

                Catch ex As Exception
                    ' When the workbook or sheet cannot be opened, the export still fills Sheet1
                    ' of a new workbook, but the macro is suppressed.
                    ApConfigG.ShowMsg(("Excel File: " & sXLFile & " is not found or " & vbCrLf & "Worksheet: " & sheetName & " does not exist."), MsgBoxStyle.OkOnly, "")
                    xlBook = xlDoc.Workbooks.Add
                    xlsheet = xlBook.Sheets("Sheet1")
                    bDoNotRun = True
                End Try
            End If


            ' The header row of aliases goes at nStartRecIndex and records start one position
            ' later. Only fields with a field index get a header, since ROW/COL fields are stored
            ' with -1.
            If bExpField Then
                For Each pApField In pApFields
                    ' A field with no Excel settings has no entry; the lookup gives Nothing, read
                    ' as 0, so it is never written.
                    nFldIndex = htFldIndex.Item(pApField.TagName)
                    If nFldIndex > 0 And nStartRecIndex > 0 Then
                        If bFldAsRow Then
                            ' With FLDINDEX=2 and RECINDEX=3 and fields as rows, the alias goes to
                            ' row 2, column 3, and the first record to column 4.
                            xlsheet.Cells(nFldIndex, nStartRecIndex) = pApField.Alias

                        Else
                            xlsheet.Cells(nStartRecIndex, nFldIndex) = pApField.Alias
                        End If
                    End If
                Next
                nStartRecIndex = nStartRecIndex + 1
            End If

            pRow = pCursor.NextRow

            While Not pRow Is Nothing
                For Each pApField In pApFields
                    If pApField.index >= 0 Then
                        ' Prefixing "" turns a null value into "", and empty values are not
                        ' written, leaving whatever the cell held.
                        s = "" & pRow.Value(pApField.index)
                    Else
                        s = "" & pApField.Value
                    End If
                    If s <> "" Then
                        nFldIndex = htFldIndex.Item(pApField.TagName)
                        ' A field index of zero or more selects positional placement. ROW/COL
                        ' fields carry -1 and use their fixed cell, which each record overwrites,
                        ' so it ends with the last record's value.
                        If nFldIndex >= 0 Then
                            If bFldAsRow Then
                                nRowIndex = nFldIndex
                                nColumnIndex = nStartRecIndex
                            Else
                                nRowIndex = nStartRecIndex
                                nColumnIndex = nFldIndex
                            End If
                        Else

                            Try
                                nRowIndex = htRowIndex.Item(pApField.TagName)
                                nColumnIndex = htColIndex.Item(pApField.TagName)
                            Catch ex As System.Exception
                                nRowIndex = 2
                                nColumnIndex = 2
                            End Try
                        End If

                        If nRowIndex > 0 And nColumnIndex > 0 Then
                            ' Numeric text goes through Format with the field's FORMAT setting, so
                            ' FORMAT=0.00 turns 3.14159 into "3.14".
                            If IsNumeric(s) Then
                                sFormat = GetFormat(htFormat, pApField.TagName)
                                If sFormat <> "" Then
                                    xlsheet.Cells(nRowIndex, nColumnIndex) = Format(CDbl(s), sFormat)
                                Else
                                    xlsheet.Cells(nRowIndex, nColumnIndex) = s
                                End If
                            Else
                                xlsheet.Cells(nRowIndex, nColumnIndex) = s
                            End If
                        End If
                    End If
                Next
                nStartRecIndex = nStartRecIndex + 1
                pRow = pCursor.NextRow
                i = i + 1
                ' Progress reads, for example, "Exporting 5 of 120 records", where the total is
                ' the selection, feature or row count passed in.
                ApConfig.apProgMgr.SetMsg("Exporting " & i & " of " & nCnt & " records -> " & xlBook.Name)
            End While

            ' CODE2RUN names a macro run through Application.Run. It is skipped when FLDASROW or
            ' RECINDEX could not be read or when the workbook could not be opened.
            s = htParams("CODE2RUN")
            If Not s = "" And Not bDoNotRun Then
                Try
                    xlDoc.Run(s)

                Catch ex As Exception
                    ApConfigG.ShowMsg("ExportCursor2Excel: " & ex.ToString, MsgBoxStyle.OkOnly, "")
                End Try
            End If
        Catch ex As System.Exception
            ApConfigG.ShowMsg("From ExportCursor2Excel:" & ex.ToString, MsgBoxStyle.OkOnly, "")
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored format, Nothing when the key is absent (callers read that as ""), or ""
    ''' when the lookup itself throws.
    ''' </summary>
    Public Shared Function GetFormat(ByVal htFormats As System.Collections.Hashtable, ByVal sKey As String) As String
        Try
            GetFormat = htFormats(sKey)
        Catch ex As System.Exception
            GetFormat = ""
        End Try
    End Function
    ''' <summary>
    ''' A missing key returns Nothing, which converts to 0 rather than -1; -1 comes only from a
    ''' failed lookup or conversion.
    ''' </summary>
    Public Function GetRowIndex(ByVal htRows As System.Collections.Hashtable, ByVal sKey As String) As Integer
        Try
            GetRowIndex = htRows(sKey)
        Catch ex As System.Exception
            GetRowIndex = -1
        End Try
    End Function
    ''' <summary>
    ''' Same rule as GetRowIndex: an absent key gives 0, and -1 comes only from a failed lookup or
    ''' conversion.
    ''' </summary>
    Public Function GetColIndex(ByVal htCols As System.Collections.Hashtable, ByVal sKey As String) As Integer
        Try
            GetColIndex = htCols(sKey)
        Catch ex As System.Exception
            GetColIndex = -1
        End Try

    End Function
    ''' <summary>
    ''' Reads a field's AdditionalParams as ";"-separated key=value pairs for FORMAT, FLDINDEX, ROW
    ''' and COL. FLDINDEX wins, and ROW and COL are read only when it is absent or not a number; if
    ''' either of them fails to convert, both are reset. For example, "FLDINDEX=3;FORMAT=0.0" gives
    ''' index 3, while "ROW=2;COL=5" gives index -1 with cell (2,5).
    ''' </summary>
    Public Shared Function GetExcelParams(ByVal pApField As ApFramework9.ApField, ByRef nFldIndex As Integer, ByRef nRow As Integer, ByRef nCol As Integer, ByRef sFormat As String) As Boolean
        Dim sValue As String
        GetExcelParams = False
        Try
            nFldIndex = -1
            nCol = -1
            nRow = -1
            sFormat = ""

            Dim pAddParams As ApFramework9.dCollection
            pAddParams = pApField.GetAdditionalParams("", ";", "=", False)
            sFormat = pAddParams.GetValueString("FORMAT")
            sValue = pAddParams.GetValueString("FLDINDEX")
            Try
                'Try to get field index first as we are more interested in 
                'this than trying to put the value into a specific cell
                nFldIndex = CInt(sValue)
            Catch ex As Exception
                ' CInt throws on empty or non-numeric text, which leaves the field index at -1.
                nFldIndex = -1
            End Try
            Try
                If nFldIndex < 0 Then
                    sValue = pAddParams.GetValueString("ROW")
                    nRow = CInt(sValue)
                    sValue = pAddParams.GetValueString("COL")
                    nCol = CInt(sValue)
                End If
            Catch ex As Exception
                nCol = -1
                nRow = -1
            End Try
            ' Only all three at -1 means no placement, so FLDINDEX=0 still counts as found.
            GetExcelParams = Not ((nFldIndex = -1) And (nCol = -1) And (nRow = -1))
        Catch ex As Exception
            GetExcelParams = False
        End Try
    End Function
    ''' <summary>
    ''' Starts from the layer's own additional parameters, then adds each htParams key not already
    ''' present, so layer settings override the caller's. A layer with EXCELWORKSHEET=Data beats a
    ''' caller's EXCELWORKSHEET=Main. Errors are logged and the entries merged so far are returned.
    ''' </summary>
    Public Shared Function GetHtParamsLocal(ByVal pApLayer As ApFramework9.ApLayer, ByVal htParams As System.Collections.Hashtable) As System.Collections.Hashtable
        GetHtParamsLocal = New System.Collections.Hashtable
        Dim varKeys As Object
        Dim sKey As String
        Dim ex As Exception
        Try
            Dim pAddParams As ApFramework9.dCollection
            pAddParams = pApLayer.GetAdditionalParams("", ";", "=", False)
            If Not pAddParams Is Nothing Then
                For Each varKeys In pAddParams.ReturnKeys
                    sKey = varKeys
                    GetHtParamsLocal.Add(sKey, pAddParams.GetValueString(sKey))
                Next
            End If
            If Not htParams Is Nothing Then
                Dim oEnum As IDictionaryEnumerator = htParams.GetEnumerator
                While oEnum.MoveNext
                    Dim de As DictionaryEntry = CType(oEnum.Current(), DictionaryEntry)
                    sKey = de.Key
                    ' A default Hashtable compares string keys case-sensitively, so keys differing
                    ' only in case both survive the merge.
                    If GetHtParamsLocal.ContainsKey(sKey) = False Then
                        GetHtParamsLocal.Add(de.Key, de.Value)
                    End If
                End While
            End If

        Catch ex
            ApConfigG.write2Log("getHTParamsLocal, " & ex.ToString, False, -1)
        End Try
    End Function
    ''' <summary>
    ''' Shows the strings in an ArcGIS list dialog parented to the application window and returns
    ''' the chosen entry, or "" on cancel or error. selectedItem pre-selects its last matching
    ''' position and defaults to the first entry.
    ''' </summary>
    Public Shared Function GetInputFromList(ByVal strArray As System.Collections.ArrayList, _
                             Optional ByVal sMsg As String = "This list", _
                             Optional ByVal pApp As IApplication = Nothing, _
                             Optional ByVal selectedItem As String = "") As String
        Dim hWnd2Use As Long
        Dim i As Integer, nSelected As Integer = 0, nCnt As Integer
        Dim dlgList As IListDialog
        GetInputFromList = ""
        Try
            If Not pApp Is Nothing Then
                hWnd2Use = pApp.hWnd
            Else
                hWnd2Use = 0
            End If
            nCnt = strArray.Count
            If nCnt >= 0 Then
                dlgList = New ListDialog
                For i = 0 To nCnt - 1
                    s = strArray.Item(i)
                    If s = selectedItem Then
                        nSelected = i
                    End If
                    dlgList.AddString(s)
                Next
                If dlgList.DoModal(sMsg, nSelected, CInt(hWnd2Use)) Then
                    ' Choice is a position in the dialog, which matches strArray because the
                    ' strings were added in list order.
                    GetInputFromList = strArray.Item(dlgList.Choice)
                End If

            End If
        Catch ex As Exception
            GetInputFromList = ""
        End Try
    End Function
    ''' <summary>
    ''' Calls the vector, raster and time-series location setters for one configuration, or for each
    ''' name in arAppNodes (by default every application) when sConfigName is "All Applications".
    ''' The application-level entry is set first, then one entry per map in the document. An empty
    ''' name means "HydroConfig".
    ''' </summary>
    Public Shared Sub ResetDefaultLocation(ByVal pApp As IApplication, ByVal pApProgMgr As ApFramework9.ApProgWorkMgr, _
                                           Optional ByVal sConfigName As String = "All Applications", _
                                           Optional ByVal arAppNodes As ArrayList = Nothing)
        Dim nMap As Integer, nElem As Integer, sLocationFolder As String, sMapElementName As String
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        ' The document is read before the Try, so a Nothing pApp or a document that is not an
        ' ArcMap document throws to the caller.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document
        If sConfigName = "" Then sConfigName = "HydroConfig"
        Try
            If pApProgMgr Is Nothing = False Then
                ' Every entry is set to the same folder value read from the resources.
                sLocationFolder = pApProgMgr.GetResString(ApFramework9.ApKeyConstants.K_LOCATIONFOLDER)
                If sConfigName.Equals("All Applications") Then
                    ' Without arAppNodes every application of the configuration is reset. Any
                    ' failure stops the rest silently.
                    If arAppNodes Is Nothing Then arAppNodes = ApConfig.GetApplicationNames
                    For nElem = 0 To arAppNodes.Count - 1
                        sConfigName = arAppNodes.Item(nElem)
                        pApProgMgr.SetVectorLocation(sConfigName, sLocationFolder, "")
                        pApProgMgr.SetRasterLocation(sConfigName, sLocationFolder, "")
                        pApProgMgr.SetTimeSeriesLocation(sConfigName, sLocationFolder, "")
                        ' Each data frame gets its own entry, keyed by the name GetMapElementName
                        ' builds from the map.
                        For nMap = 0 To pMxDoc.Maps.Count - 1
                            pMap = pMxDoc.Maps.Item(nMap)
                            sMapElementName = pApProgMgr.pUtils.GetMapElementName(pMxDoc, pMap.Name, Nothing)
                            pApProgMgr.SetVectorLocation(sConfigName, sLocationFolder, sMapElementName)
                            pApProgMgr.SetRasterLocation(sConfigName, sLocationFolder, sMapElementName)
                            pApProgMgr.SetTimeSeriesLocation(sConfigName, sLocationFolder, sMapElementName)
                        Next
                    Next
                Else
                    pApProgMgr.SetVectorLocation(sConfigName, sLocationFolder, "")
                    pApProgMgr.SetRasterLocation(sConfigName, sLocationFolder, "")
                    pApProgMgr.SetTimeSeriesLocation(sConfigName, sLocationFolder, "")
                    For nMap = 0 To pMxDoc.Maps.Count - 1
                        pMap = pMxDoc.Maps.Item(nMap)
                        sMapElementName = pApProgMgr.pUtils.GetMapElementName(pMxDoc, pMap.Name, Nothing)
                        pApProgMgr.SetVectorLocation(sConfigName, sLocationFolder, sMapElementName)
                        pApProgMgr.SetRasterLocation(sConfigName, sLocationFolder, sMapElementName)
                        pApProgMgr.SetTimeSeriesLocation(sConfigName, sLocationFolder, sMapElementName)
                    Next
                End If

            Else
                ' Reached only when the manager is missing; any other error below is swallowed
                ' without a message.
                ApConfigG.ShowMsg("apframework9 is not loaded.", MsgBoxStyle.OkOnly, "Reset Target Locations")
            End If
        Catch ex As Exception
        End Try

    End Sub
End Class
