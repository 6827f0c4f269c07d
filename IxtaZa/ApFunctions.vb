' Shared helper routines for an ArcGIS desktop extension. They fill and select Windows Forms combo
' boxes from geodatabase tables, copy attribute domains between workspaces, and delete files,
' folders and datasets. They also repair polygon geometry, extract raster cells under a multi-ring
' polygon, read Z factors, pick colours, remove named map graphics and turn map units into names.
' None of the routines reads or writes the shared field s; each works only on its parameters.
' extractByPolygon relies on getPolygons to split a polygon into one polygon per ring, keyed by
' ring index with the longest ring first, and populateCombo passes its display text on to
' cboSetText. Most failures are caught and written through ApConfigG.write2Log, so callers usually
' get a default result rather than an exception.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.SpatialAnalyst
Imports System.IO
Imports ApFramework9
Imports stdole

Public Class ApFunctions
    Public Shared s As String

    '  Functions:
    '           populateCombo()
    '           cboSetText()
    '           CopyAllDomains()
    '           DeleteFolder()
    '           DeleteFile()
    '           DeleteDataset()
    '           extractByPolygon
    '           removePoints()
    '           PolygonCleanUpInternal  
    '           getPolygons
    '           polygonCleanUp
    '           GetDatasetZFactor
    '           getAColor()
    '           removeElementsByName

#Region "other functions"
    ''' <summary>
    ''' Every row the filter selects adds one combo item, so a value that repeats in the table also
    ''' repeats in the list. With htName2OID given, each value is also mapped to its row OID; a
    ''' repeated value makes Hashtable.Add throw, and that error is logged while the first OID is
    ''' kept.
    ''' </summary>
    Public Overloads Shared Function populateCombo( _
            ByRef cbobox As System.Windows.Forms.ComboBox, _
            ByVal pTable As ESRI.ArcGIS.Geodatabase.ITable, _
            ByVal valueField As String, _
            Optional ByVal pQF As ESRI.ArcGIS.Geodatabase.IQueryFilter = Nothing, _
            Optional ByVal dispText As String = "", _
            Optional ByVal bAdd As Boolean = False, _
            Optional ByVal bReset As Boolean = True, _
            Optional ByRef htName2OID As Hashtable = Nothing _
            ) As Integer
        '---------------------------------------------------------
        ' populateCombo: populate comboBox with values of given field unique value
        ' htName2OID: hastable with key as aValue of given valueField, item is OID
        ' note: switched to ReadOnly: Adds combobox values must be in select value styles
        ' note: once AddItem is used, the combo is no longer Alphabetic sorting. 
        ' Set bReset=False if you do not want to clear out existing values
        ' and set dispText to current value if you do not want to lose the original value
        '---------------------------------------------------------
        Dim pCursor As ICursor
        Dim pRow As IRow
        Dim j, fldIndex As Integer
        Dim aValue As String
        Try
            ' Passing False asks for a non-recycling cursor, so each NextRow gives a separate row
            ' object. A Nothing filter selects all rows.
            pCursor = pTable.Search(pQF, False)
            pRow = pCursor.NextRow

            ' FindField gives -1 for a field name it does not know; reading Value(-1) then throws,
            ' and the outer handler logs the error.
            fldIndex = pCursor.Fields.FindField(valueField)
            ' The combo is cleared only after the search has worked, so a failing search leaves
            ' the existing items in place.
            If (bReset) Then
                cbobox.Items.Clear()
            End If

            Do While Not pRow Is Nothing
                ' Concatenating with "" turns a DBNull field value into an empty string instead of
                ' throwing.
                aValue = "" & pRow.Value(fldIndex)
                If (Not htName2OID Is Nothing) Then
                    Try
                        htName2OID.Add(aValue, pRow.OID)
                    Catch ex As Exception
                        Call ApConfigG.write2Log("apFunctions.populateCombo," & ex.ToString & ", oid=" & pRow.OID & ", " & valueField & "=" & aValue)
                    End Try
                End If
                j = cbobox.Items.Add(aValue)
                pRow = pCursor.NextRow
            Loop
            If dispText <> "" Then
                ' Uses the default case-insensitive match. With bAdd False, an unmatched dispText
                ' selects the first item instead.
                cboSetText(cbobox, dispText, , bAdd)
            End If
        Catch ex As Exception
            Call ApConfigG.write2Log("ApConfig.populateCombo, " & ex.ToString, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Selects the first item that equals aText. Case is ignored unless bCaseSensitive is set, and
    ''' surrounding spaces are ignored if bTrimSpaces is set. If no item matches, bAdd appends aText
    ''' and selects it; otherwise item 0 is selected when the list is not empty.
    ''' </summary>
    Public Shared Function cboSetText(ByRef cbobox As System.Windows.Forms.ComboBox, _
                    ByVal aText As String, Optional ByVal bCaseSensitive As Boolean = False, _
                     Optional ByVal bAdd As Boolean = False, _
                     Optional ByVal bTrimSpaces As Boolean = False) As Integer
        '------------------------------------------------------
        'process: set current contents of cboBox ; if not found, add new
        Dim j As Integer
        Dim bfound As Boolean
        Dim temp As String
        Try
            bfound = False
            ' aText is upper-cased before matching, so a text added later by bAdd is stored in
            ' upper case. For example, "abc" with default options is added as "ABC".
            If Not bCaseSensitive Then aText = UCase(aText)
            If bTrimSpaces Then aText = Trim(aText)
            ' A blank or space-only text skips the search entirely and goes straight to the
            ' not-found handling.
            If Len(Trim(aText)) > 0 Then
                For j = 0 To cbobox.Items.Count - 1
                    ' Each item is read back as a String, so the list is expected to hold text
                    ' items such as the ones populateCombo adds.
                    temp = cbobox.Items(j)
                    If bTrimSpaces Then temp = Trim(temp)
                    If Not bCaseSensitive Then temp = UCase(temp)

                    If (temp) = aText Then
                        cbobox.SelectedIndex = j
                        bfound = True
                        Exit For
                    End If
                Next

            End If
            If Not bfound Then
                If bAdd Then
                    j = cbobox.Items.Add(aText)
                    cbobox.SelectedIndex = j
                Else
                    If cbobox.Items.Count > 0 Then cbobox.SelectedIndex = 0
                End If
            End If
        Catch ex As System.Exception
            Call ApConfigG.write2Log("cboSetText: " & ex.ToString, True)
        End Try

    End Function


    ''' <summary>
    ''' Each source domain is cloned and added to the destination only when no domain of that name
    ''' exists there yet. A destination domain with the same name is left as it is, not overwritten.
    ''' </summary>
    Public Shared Function CopyAllDomains(ByVal fromWorkspace As IWorkspace, _
            ByVal toWorkSpace As IWorkspace) As Boolean
        'SUMMARY
        '  Copies domains from one workspace to another.
        'PARAMETERS
        'fromWorkspace (IWorkspace) - domains workspace
        '  toWorkspace - workspace that domains will be copied to
        Dim pEnumDomains As IEnumDomain
        Dim pDom As IDomain
        Dim pClone As IClone
        Dim pWspDomFrom As IWorkspaceDomains
        Dim pWspDomTo As IWorkspaceDomains
        ' Returns False only when an exception is raised. Domains added before the failure stay in
        ' the destination workspace.
        CopyAllDomains = True

        Try
            'get the domains
            pWspDomFrom = CType(fromWorkspace, IWorkspaceDomains)

            pWspDomTo = CType(toWorkSpace, IWorkspaceDomains)
            pEnumDomains = pWspDomFrom.Domains

            If Not pEnumDomains Is Nothing Then
                pDom = pEnumDomains.Next
                Do Until pDom Is Nothing
                    ' The clone keeps the source domain object itself out of the destination
                    ' workspace.
                    pClone = CType(pDom, IClone)
                    ' Give the new domain object the same properties as the existing one
                    pDom = CType(pClone.Clone, IDomain)

                    ' Add the domain to the destination workspace
                    If pWspDomTo.DomainByName(pDom.Name) Is Nothing Then pWspDomTo.AddDomain(pDom)

                    ' Iterate to the next domain in the collection
                    pDom = pEnumDomains.Next
                Loop
            End If 'pEDomains

            CopyAllDomains = True
        Catch ex As System.Exception
            Call ApConfigG.write2Log("ApFunctions.CopyAllDomains, " & ex.ToString)
            CopyAllDomains = False
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Delete(True) removes the folder with all its files and subfolders. Any failure, including a
    ''' folder that does not exist, gives False without logging.
    ''' </summary>
    Public Shared Function DeleteFolder(ByVal pathName As String) As Boolean
        'SUMMARY
        '  Deletes the folder in the specified path.
        'PARAMETERS
        ' pathName - path of the folder.
        Dim dirInfo As DirectoryInfo
        Try
            'create a DirectoryInfo
            dirInfo = New DirectoryInfo(pathName)

            'delete the folder.
            dirInfo.Delete(True)
            Return True
        Catch ex As System.Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The FileInfo is built outside the Try, so a malformed path throws to the caller.
    ''' FileInfo.Delete does not throw for a file that does not exist, so a missing file still
    ''' returns True.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal fileNameFull As String) As Boolean
        Dim fileInfo As FileInfo
        'Create a file info object
        fileInfo = New FileInfo(fileNameFull)
        'Delete the file.
        Try
            fileInfo.Delete()
            DeleteFile = True
        Catch ex As System.Exception
            DeleteFile = False
        End Try
    End Function
    ''' <summary>
    ''' Delegates to IDataset.Delete; any COM or .NET error is swallowed and reported only as False.
    ''' </summary>
    Public Shared Function DeleteDataset(ByVal dataset As ESRI.ArcGIS.Geodatabase.IDataset) As Boolean
        Try
            dataset.Delete()
            DeleteDataset = True
        Catch ex As System.Exception
            DeleteDataset = False
        End Try
    End Function

    ''' <summary>
    ''' Works on a clone of the polygon and drops points from the end until the last point coincides
    ''' with the first point, or lies within dSearchTol of it. The input is returned unchanged if an
    ''' error occurs.
    ''' </summary>
    Public Shared Function removePoints(ByVal pPoly As IPolygon, _
                Optional ByVal nMaxPoints As Integer = 400, _
                Optional ByVal dSearchTol As Double = 0.0) As IPolygon
        ' remove starting point; if more than 400 points are removed, stop (limitation)
        ' input: dSearchTol: tolerance of a distance from the first point
        '---------------------------------------------------------------------------
        Dim pPointColl As IPointCollection
        Dim pPoint, fPoint, sPoint As IPoint
        Dim pArea As IArea
        Dim cnt As Integer
        Dim pClone As ESRI.ArcGIS.esriSystem.IClone
        Dim pOper As ITopologicalOperator
        Dim pGeom As IGeometry
        Dim tickStart As Long = System.DateTime.Now.Ticks
        Try
            pArea = CType(pPoly, IArea)
            pClone = CType(pPoly, ESRI.ArcGIS.esriSystem.IClone)
            ' The clone is also the function's result, so the point removals below change only the
            ' copy.
            removePoints = CType(pClone.Clone, IPolygon)

            pPointColl = removePoints
            fPoint = pPointColl.Point(0)
            pPoint = pPointColl.Point(pPointColl.PointCount - 1)

            ' The first point acts as the test shape. With a positive tolerance it is replaced by
            ' a buffer of that radius, so "matching" then means lying inside that circle.
            pOper = CType(fPoint, ITopologicalOperator)  'equivlent to ITopology
            If dSearchTol > 0 Then
                pGeom = pOper.Buffer(dSearchTol)
                pOper = CType(pGeom, ITopologicalOperator)
            End If
            ' Intersecting at dimension 0 gives an empty result when the last point misses the
            ' test shape, and that empty result keeps the loop running.
            sPoint = pOper.Intersect(pPoint, esriGeometryDimension.esriGeometry0Dimension)

            cnt = 0
            If (sPoint.IsEmpty) Then '1st/last point does not match
                Do While (sPoint.IsEmpty)
                    cnt = cnt + 1
                    pPointColl.RemovePoints(pPointColl.PointCount - 1, 1)
                    pPoint = pPointColl.Point(pPointColl.PointCount - 1)
                    sPoint = pOper.Intersect(pPoint, esriGeometryDimension.esriGeometry0Dimension)
                    ' The count is checked after a removal, so at most nMaxPoints + 1 points are
                    ' dropped. With the default of 400, the loop stops after the 401st removal
                    ' even if the ends still differ.
                    If (cnt > nMaxPoints) Then
                        Call ApConfigG.write2Log("removePoints: limitation of " & nMaxPoints & " point reached.", True, tickStart)
                        Exit Do
                    End If
                Loop
            End If

        Catch ex As Exception
            removePoints = pPoly
            Call ApConfigG.write2Log("removePoints: " & ex.ToString, False)

        Finally
            Try
                If (ApConfig.apProgMgr.iProgDebug <> 0) Then Call ApConfigG.write2Log("removePoints finished.", False, tickStart)
            Catch ex As Exception
            End Try
        End Try
    End Function


    ''' <summary>
    ''' Keeps only the longest ring or rings by perimeter and removes the rest from the geometry in
    ''' place. The same geometry object is returned. A single-ring polygon, or any error, leaves the
    ''' geometry as it was.
    ''' </summary>
    Public Shared Function polygonCleanUp(ByVal pGeom As IGeometry) As IGeometry
        'remove all but largest polygon geometry in a polygon feature geometry
        Dim pGeomColl As IGeometryCollection
        Dim i As Integer

        ' Ring lengths are held in Long variables, so they are rounded to whole map units before
        ' being compared. Every ring whose rounded length equals the maximum is kept; for example,
        ' rings of length 10.2 and 9.8 both round to 10 and both survive.
        Dim tlength As Long, tlengthOk As Long
        Dim pRing, pMaxRing As ESRI.ArcGIS.Geometry.IRing
        Dim pPolygon As IPolygon

        polygonCleanUp = pGeom
        Try
            pPolygon = CType(pGeom, IPolygon)
            pGeomColl = CType(pPolygon, IGeometryCollection)
            If pGeomColl.GeometryCount > 1 Then
                For i = 0 To pGeomColl.GeometryCount - 1
                    pRing = CType(pGeomColl.Geometry(i), ESRI.ArcGIS.Geometry.IRing)  'dim as IRing
                    If ((i = 0)) Then
                        pMaxRing = pRing
                        tlengthOk = pRing.Length
                    Else
                        If ((pRing.Length > tlengthOk)) Then
                            pMaxRing = pRing
                            tlengthOk = pRing.Length
                        End If
                    End If
                Next
                ' Removal runs from the last index down, so taking a ring out does not shift the
                ' indexes still to be visited.
                For i = pGeomColl.GeometryCount - 1 To 0 Step -1
                    pRing = CType(pGeomColl.Geometry(i), ESRI.ArcGIS.Geometry.IRing)  'dim as IRing
                    tlength = pRing.Length
                    If tlength = tlengthOk Then
                    Else
                        pGeomColl.RemoveGeometries(i, 1)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns a Collection with one new polygon per ring, each keyed by its ring index as a
    ''' string. The longest ring comes first, and the others follow from the highest index down.
    ''' indexOfMaxPoly receives the key of the first entry. A single-ring input, or any error, gives
    ''' a one-item collection holding the input itself under key "0".
    ''' </summary>
    Public Shared Function getPolygons(ByVal pPolygon As IPolygon, ByRef indexOfMaxPoly As String) As Collection
        '{process} create polygons from input polygon that containis polygon rings; if >1 polygon ring, separate them
        ' indexOfMaxPoly: key (ring index) of the largest polygon
        '========================================================
        Dim pGeomColl As IGeometryCollection
        Dim tickStart As Long = System.DateTime.Now.Ticks
        getPolygons = New Collection
        Try
            pGeomColl = CType(pPolygon, IGeometryCollection)
            If pGeomColl.GeometryCount > 1 Then
                Dim pPolygon1 As IPolygon
                Dim nPoints, i, j As Integer
                Dim maxRingIndex As Integer
                ' Lengths are stored as Long, so the longest ring is found by rounded length, just
                ' as in polygonCleanUp.
                Dim tlength, tLengthOk As Long
                Dim pRing, pMaxRing As IRing
                Dim pPointColl0, pPointColl1 As IPointCollection
                Dim pPoint As IPoint

                For i = 0 To pGeomColl.GeometryCount - 1
                    pRing = CType(pGeomColl.Geometry(i), IRing)
                    If ((i = 0)) Then
                        pMaxRing = pRing
                        tLengthOk = pRing.Length
                    Else
                        If ((pRing.Length > tLengthOk)) Then
                            pMaxRing = pRing
                            tLengthOk = pRing.Length
                        End If
                    End If
                Next

                ' all rings not largest ring is interior
                For i = pGeomColl.GeometryCount - 1 To 0 Step -1
                    pRing = CType(pGeomColl.Geometry(i), IRing)
                    tlength = pRing.Length
                    If tlength = tLengthOk Then
                        maxRingIndex = i 'determine if it is largest polygon
                        ' A fresh PolygonClass is filled with the ring's vertices in their
                        ' original order. The resulting polygon's area sign therefore follows the
                        ' ring's orientation, which extractByPolygon and PolygonCleanUpInternal
                        ' use to tell exterior rings from interior ones.
                        pPolygon1 = New PolygonClass
                        pPointColl0 = CType(pPolygon1, IPointCollection)
                        pPointColl1 = CType(pRing, IPointCollection)
                        nPoints = pPointColl1.PointCount
                        For j = 0 To nPoints - 1
                            pPoint = pPointColl1.Point(j)
                            pPointColl0.AddPoint(pPoint)
                        Next
                        getPolygons.Add(pPolygon1, CStr(maxRingIndex))
                        indexOfMaxPoly = CStr(maxRingIndex)
                        Exit For
                    End If
                Next
                ' Adds every remaining ring, whatever its orientation. Interior rings end up here
                ' too, despite the label on the next comment.
                For i = pGeomColl.GeometryCount - 1 To 0 Step -1
                    pRing = CType(pGeomColl.Geometry(i), IRing)
                    If Not (i = maxRingIndex) Then
                        ' Exterior Ring
                        pPolygon1 = New PolygonClass
                        pPointColl0 = CType(pPolygon1, IPointCollection)
                        pPointColl1 = CType(pRing, IPointCollection)
                        nPoints = pPointColl1.PointCount
                        For j = 0 To nPoints - 1
                            pPoint = pPointColl1.Point(j)
                            pPointColl0.AddPoint(pPoint)
                        Next
                        getPolygons.Add(pPolygon1, CStr(i))
                    End If
                Next
            Else
                getPolygons = New Collection
                getPolygons.Add(pPolygon, CStr(0))
                indexOfMaxPoly = CStr(0)
            End If
        Catch ex As Exception
            getPolygons = New Collection
            getPolygons.Add(pPolygon, CStr(0))
            indexOfMaxPoly = CStr(0)
            Call ApConfigG.write2Log("ApFunctions.getPolygons: " & ex.ToString, True, tickStart)

        End Try
    End Function


    ''' <summary>
    ''' Extracts raster cells under a polygon. With one ring this is a plain polygon extraction.
    ''' With several rings, the longest ring is extracted through a buffer, other positive-area
    ''' rings fill its NoData cells, and cells under negative-area rings are then set to NoData.
    ''' Returns Nothing if an error occurs before a result raster is built.
    ''' </summary>
    Public Shared Function extractByPolygon(ByVal pRaster As IGeoDataset, _
            ByVal pPolygon As IPolygon, _
            Optional ByVal nBufferDist As Integer = 6 _
            ) As IGeoDataset
        '{process}: create a raster object 
        '{purpose}: remove a null-holes inside boundary in case the given polygon has >1 polygon geometries (exterior and interior polygons ..)


        Dim pRasterExtractOp As IExtractionOp
        Dim pRasterMathOp As ILogicalOp
        Dim pRasCondOp As IConditionalOp
        Dim i As Integer
        Dim pArea As IArea
        Dim pPolygon1 As IPolygon
        Dim pRasterDst1, pRasterDst1a, pRasterDst2 As IRaster
        Dim indexOfMaxPoly As String
        Dim pPolygons As Collection
        Dim bFoundInner As Boolean = False
        Dim mapRingDist As Double
        mapRingDist = 0
        Dim pTopoOp As ITopologicalOperator
        Dim pPolygonBuffered As IPolygon
        Dim tickStart As Long = System.DateTime.Now.Ticks
        Dim pRasterProps As IRasterProps
        Dim meanCellSize As Double
        Dim pObj As Object
        '{process A}create polygons from input polygon that containis polygon rings; if >1 polygon ring, separate them

        Try
            bFoundInner = False
            pPolygons = getPolygons(pPolygon, indexOfMaxPoly)
            pRasterExtractOp = New RasterExtractionOp()
            ' getPolygons gives one entry only for a single-ring polygon or after an error, and
            ' both cases extract by the original polygon.
            If pPolygons.Count = 1 Then
                'single region raster
                pRasterDst1 = CType(pRasterExtractOp.Polygon(pRaster, pPolygon, True), IRaster)
            Else
                '{multiple rings} add tiny buffer around each ring and merge them
                pRasterMathOp = New RasterMathOps()
                pRasCondOp = New RasterConditionalOp
                ' A negative buffer factor falls back to 5 cell sizes; zero is kept as given.
                If (nBufferDist < 0) Then nBufferDist = 5
                ' calculate tolerance distance: nBufferDist times average cell size
                pRasterProps = CType(pRaster, IRasterProps)
                meanCellSize = pRasterProps.MeanCellSize.X
                i = 0
                ' Item 0 is skipped because getPolygons always places the longest ring first.
                ' mapRingDist becomes twice the sum of the square roots of the other rings'
                ' positive areas.
                For Each pObj In pPolygons
                    If (i <> 0) Then
                        pPolygon1 = CType(pObj, IPolygon)
                        pArea = CType(pPolygon1, IArea)
                        If (pArea.Area > 0) Then
                            mapRingDist = mapRingDist + (pArea.Area ^ 0.5)
                        End If
                    End If
                    i = i + 1
                Next
                mapRingDist = mapRingDist * 2.0
                ' Worked example: smaller rings of area 100 and 400 give (10 + 20) * 2 = 60. With
                ' a mean cell size of 30 and the default factor of 6, the floor is 180, so the
                ' buffer distance becomes 180.
                If (mapRingDist < (nBufferDist * meanCellSize)) Then
                    mapRingDist = (nBufferDist * meanCellSize)
                End If
                '{process B} loop thru the polygons(save exterior ring into raster object)
                i = 0
                For Each pObj In pPolygons
                    pPolygon1 = CType(pObj, IPolygon)
                    i = i + 1
                    pArea = CType(pPolygon1, IArea)
                    If (pArea.Area > 0) Then
                        ' Extraction keeps the cells inside the polygon (True) and sets the rest
                        ' to NoData.
                        pRasterDst2 = CType(pRasterExtractOp.Polygon(pRaster, pPolygon1, True), IRaster)
                        ' The first positive-area polygon, which is the longest ring, seeds the
                        ' result. Cells inside it come from its own extraction, and the remaining
                        ' cells within the buffer come from the buffered extraction.
                        If pRasterDst1 Is Nothing Then
                            pTopoOp = pPolygon1
                            pPolygonBuffered = CType(pTopoOp.Buffer(mapRingDist), IPolygon)
                            pRasterDst1a = CType(pRasterExtractOp.Polygon(pRaster, pPolygonBuffered, True), IRaster)


                            pRasterDst1 = pRasCondOp.Con(pRasterMathOp.IsNull(pRasterDst2), pRasterDst1a, pRasterDst2)
                        Else
                            ' Later exterior pieces only fill cells that are still NoData, so
                            ' earlier values always win where the pieces overlap.
                            pRasterDst1 = pRasCondOp.Con(pRasterMathOp.IsNull(pRasterDst1), pRasterDst2, pRasterDst1)
                        End If
                    Else
                        ' A zero or negative area marks the ring as interior, so process C has to
                        ' run.
                        bFoundInner = True
                    End If
                Next
                '{process C} update interior holes (inside boundary) use first exterior ring as default value
                If bFoundInner Then
                    For Each pObj In pPolygons
                        pPolygon1 = CType(pObj, IPolygon)
                        pArea = CType(pPolygon1, IArea)
                        If (pArea.Area < 0) Then
                            pRasterDst2 = CType(pRasterExtractOp.Polygon(pRaster, pPolygon1, True), IRaster)
                            ' Con with no false raster gives NoData wherever its condition is
                            ' false. Cells where this interior polygon's extraction has data
                            ' therefore become NoData, and all other cells keep the current
                            ' result.
                            pRasterDst1 = pRasCondOp.Con(pRasterMathOp.IsNull(pRasterDst2), pRasterDst1)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call ApConfigG.write2Log("ApFunction.extractByPolygon, i=" & i & ", " & ex.ToString, True, tickStart)
        Finally
            ' Spatial Analyst operators that are COM objects are released here, which frees them
            ' without waiting for garbage collection.
            If System.Runtime.InteropServices.Marshal.IsComObject(pRasterExtractOp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pRasterExtractOp)
            ' The Spatial Analyst operators are released whether or not the extraction succeeded.
            ' Only the returned raster outlives the call.
            pRasterExtractOp = Nothing
            If Not pRasterMathOp Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(pRasterMathOp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pRasterMathOp)
            If Not pRasCondOp Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(pRasCondOp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pRasCondOp)
        End Try
        Try
            If (ApConfig.apProgMgr.iProgDebug <> 0) Then
                Call ApConfigG.write2Log("ApFunctions.extractByPolygon. finished: ", True, tickStart)
            End If
        Catch ex As Exception
        End Try
        Return pRasterDst1
    End Function

    ''' <summary>
    ''' Removes, in place, every ring whose vertices form a polygon with negative area when copied
    ''' into a new polygon. Returns how many rings were removed. Single-ring geometries are never
    ''' changed. Errors are logged with the count reached so far, and the count is still returned.
    ''' </summary>
    Public Shared Function PolygonCleanUpInternal(ByRef pPolygon As IGeometry) As Integer ' IGeometry
        'remove interior polygon geometry whose area < 0
        Dim pGeomColl As IGeometryCollection
        Dim pPointColl0, pPointColl1 As IPointCollection
        Dim pArea As IArea
        Dim j, i, nPoints As Integer
        Dim pPoint As IPoint
        Dim pOriGeom As IRing
        Dim pRingGeom As IPolygon
        Dim tickStart As Long = System.DateTime.Now.Ticks
        Dim nPolyCleaned As Integer = 0
        Try
            pGeomColl = CType(pPolygon, IGeometryCollection)
            If pGeomColl.GeometryCount > 1 Then
                ' Walking from the last ring down keeps the indexes of unvisited rings valid after
                ' RemoveGeometries.
                For i = pGeomColl.GeometryCount - 1 To 0 Step -1
                    pOriGeom = CType(pGeomColl.Geometry(i), IRing)
                    pRingGeom = New PolygonClass
                    pPointColl0 = CType(pRingGeom, IPointCollection)
                    pPointColl1 = CType(pOriGeom, IPointCollection)
                    nPoints = pPointColl1.PointCount

                    For j = 0 To nPoints - 1
                        pPoint = pPointColl1.Point(j)
                        pPointColl0.AddPoint(pPoint)
                    Next
                    pArea = CType(pRingGeom, IArea)
                    ' The sign of a polygon built from the ring's own vertex order tells interior
                    ' rings from exterior ones. Only negative-area rings are dropped; a zero-area
                    ' ring stays.
                    If (pArea.Area < 0) Then
                        pGeomColl.RemoveGeometries(i, 1)
                        nPolyCleaned = nPolyCleaned + 1
                    End If
                Next
            End If

        Catch ex As Exception
            Call ApConfigG.write2Log("PolygonCleaned: " & ex.ToString & ",  nPolyCleaned=" & CStr(nPolyCleaned), True, tickStart)
        End Try
        Try
            ' Logged on every call, not only in debug mode.
            Call ApConfigG.write2Log("ApFunctions.PolygonCleanUpInternal. finished: nPolyCleaned=" & CStr(nPolyCleaned), True, tickStart)
            Return nPolyCleaned
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets zFactor to the Z unit's conversion factor, which is meters per unit (0.3048 for feet).
    ''' It stays 1.0 when the dataset, its spatial reference or its Z unit is Nothing. A missing Z
    ''' unit also sets sZUnitMsg. Returns False only when reading these properties throws.
    ''' </summary>
    Public Shared Function GetDatasetZFactor(ByVal pDataset As IGeoDataset, ByRef zFactor As Double, Optional ByRef sZUnitMsg As String = "") As Boolean
        ' {process}: read Z-factor of given dataset (raster or feature class)
        '========================================================================
        Dim pLinearUnit As ILinearUnit
        Dim pSpatialReference As ISpatialReference
        Dim tickStart As Long = System.DateTime.Now.Ticks
        GetDatasetZFactor = True
        Try
            ' Resetting both outputs first means a Nothing dataset still returns True with factor
            ' 1.0 and an empty message.
            zFactor = 1.0
            sZUnitMsg = ""
            If Not pDataset Is Nothing Then
                'used in Bearing Angle, slope, aspect 
                pSpatialReference = pDataset.SpatialReference
                If Not pSpatialReference Is Nothing Then
                    pLinearUnit = pSpatialReference.ZCoordinateUnit

                    If pLinearUnit Is Nothing Then
                        'do we want to use the XY Unit?
                        sZUnitMsg = "Z-unit is not set: XY coordinate is used as Z-unit "
                    Else
                        zFactor = pLinearUnit.ConversionFactor
                    End If
                End If
            End If
            GetDatasetZFactor = True
        Catch ex As Exception
            GetDatasetZFactor = False
        Finally
            Try
                If (ApConfig.apProgMgr.iProgDebug <> 0) Then Call ApConfigG.write2Log("ApFunctions.GetDatasetZFactor: ", True, tickStart)

            Catch ex As System.Exception
            End Try
            pSpatialReference = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Maps iBase, clamped to 0..51, to one pure red, green or blue shade. iBase Mod 3 picks the
    ''' channel, and the intensity is 255 - 5 * iBase.
    ''' </summary>
    Public Shared Function getAColor(ByVal pUtils As ApFramework9.ApUtilsGen, _
                        ByVal iBase As Integer) As RgbColor
        'return a unique color with given input base
        ' iBase  0 <= Base <= 51
        '=================================================================
        Dim pRGBColor As IRgbColor
        Dim tmpValue As Integer
        Const BMAX As Integer = 255
        Const BSTEP As Integer = 5

        If (iBase > 51) Then iBase = 51
        If (iBase < 0) Then iBase = 0
        ' Example: iBase 4 gives 255 - 20 = 235 and 4 Mod 3 = 1, so the result is green (0, 235,
        ' 0). iBase 51 gives intensity 0, which is black. Inputs above 51 all give that same
        ' black.
        tmpValue = BMAX - (iBase * BSTEP)
        Select Case iBase Mod 3
            Case 0 ' red
                pRGBColor = pUtils.GetRGBColor(tmpValue, 0, 0)
            Case 1 '  green
                pRGBColor = pUtils.GetRGBColor(0, tmpValue, 0)
            Case 2 '  blue
                pRGBColor = pUtils.GetRGBColor(0, 0, tmpValue)
        End Select
        Return pRGBColor
    End Function


    ''' <summary>
    ''' Removes the graphics elements in the map's active view whose name equals sName, or contains
    ''' it when bExact is False, ignoring case. Returns the number deleted, or the count so far if
    ''' an error is logged. A Nothing map returns 0.
    ''' </summary>
    Public Shared Function removeElementsByName(ByVal pMap As ESRI.ArcGIS.Carto.IMap, _
                                ByVal sName As String, _
                                ByVal bExact As Boolean) As Integer
        '{process}: remove all elements of map object whose name is matched with sName
        'second argument: bExact (true: exact match, false: partial match (instr))
        '=============================================================
        Dim bFound As Boolean
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pEle As IElement
        Dim pEleProp As IElementProperties
        Dim pActiveView As IActiveView
        Dim cnt As Integer
        Try
            sName = UCase(sName)
            If Not pMap Is Nothing Then
                pActiveView = CType(pMap, IActiveView)
                pGraphicsContainer = pActiveView.GraphicsContainer
                pGraphicsContainer.Reset()
                pEle = pGraphicsContainer.Next
                cnt = 0
                Do While Not pEle Is Nothing
                    pEleProp = CType(pEle, IElementProperties)
                    bFound = False
                    If bExact Then
                        If UCase(pEleProp.Name) = sName Then
                            bFound = True
                        End If
                    Else
                        ' An empty sName never matches here, because InStr returns 0 for an empty
                        ' search string in VB; so a partial match on "" removes nothing.
                        If InStr(UCase(pEleProp.Name), sName) > 0 Then
                            bFound = True
                        End If
                    End If
                    If bFound Then
                        cnt = cnt + 1
                        pGraphicsContainer.DeleteElement(pEle)
                        ' Deleting changes the container, so enumeration restarts from the first
                        ' element. Elements already passed are checked again but still do not
                        ' match, so the loop stays correct, at the cost of rescanning.
                        pGraphicsContainer.Reset()
                    End If
                    pEle = pGraphicsContainer.Next
                Loop
            End If
        Catch ex As Exception
            Call ApConfigG.write2Log("ApFunctions.removeElementsByName: " & ex.ToString, True)
        End Try
        Return cnt

    End Function
    ''' <summary>
    ''' Gives a full or abbreviated name for the unit values listed. Any other esriUnits value gives
    ''' an empty string. UnknownUnits and NauticalMiles have no short form and return the same text
    ''' in both modes.
    ''' </summary>
    Public Shared Function GetMapUnitsName(ByVal intMapUnits As esriUnits, Optional ByVal bAbbreviated As Boolean = False) As String
        ' {purpose}: convert integer map unit into string name 
        '===============================================================
        Dim tickStart As Long = System.DateTime.Now.Ticks
        GetMapUnitsName = ""
        Try
            If bAbbreviated = False Then
                Select Case intMapUnits
                    Case esriUnits.esriUnknownUnits
                        GetMapUnitsName = "UnknownUnits"
                    Case esriUnits.esriInches
                        GetMapUnitsName = "Inches"
                    Case esriUnits.esriPoints
                        GetMapUnitsName = "Points"
                    Case esriUnits.esriFeet
                        GetMapUnitsName = "Feet"
                    Case esriUnits.esriYards
                        GetMapUnitsName = "Yards"
                    Case esriUnits.esriMiles
                        GetMapUnitsName = "Miles"
                    Case esriUnits.esriNauticalMiles
                        GetMapUnitsName = "NauticalMiles"
                    Case esriUnits.esriMillimeters
                        GetMapUnitsName = "Millimeters"
                    Case esriUnits.esriCentimeters
                        GetMapUnitsName = "Centimeters"
                    Case esriUnits.esriMeters
                        GetMapUnitsName = "Meters"
                    Case esriUnits.esriKilometers
                        GetMapUnitsName = "Kilometers"
                    Case esriUnits.esriDecimalDegrees
                        GetMapUnitsName = "DecimalDegrees"
                    Case esriUnits.esriDecimeters
                        GetMapUnitsName = "Decimeters"
                End Select
            Else

                ' Abbreviated names are lower-case symbols such as "ft" and "km"; "points" is
                ' spelled out in full.
                Select Case intMapUnits
                    Case esriUnits.esriUnknownUnits
                        GetMapUnitsName = "UnknownUnits"
                    Case esriUnits.esriInches
                        GetMapUnitsName = "in"
                    Case esriUnits.esriPoints
                        GetMapUnitsName = "points"
                    Case esriUnits.esriFeet
                        GetMapUnitsName = "ft"
                    Case esriUnits.esriYards
                        GetMapUnitsName = "yd"
                    Case esriUnits.esriMiles
                        GetMapUnitsName = "mi"
                    Case esriUnits.esriNauticalMiles
                        GetMapUnitsName = "NauticalMiles"
                    Case esriUnits.esriMillimeters
                        GetMapUnitsName = "mm"
                    Case esriUnits.esriCentimeters
                        GetMapUnitsName = "cm"
                    Case esriUnits.esriMeters
                        GetMapUnitsName = "m"
                    Case esriUnits.esriKilometers
                        GetMapUnitsName = "km"
                    Case esriUnits.esriDecimalDegrees
                        GetMapUnitsName = "dd"
                    Case esriUnits.esriDecimeters
                        GetMapUnitsName = "dm"
                End Select

            End If
        Catch ex As Exception
            GetMapUnitsName = ""
            Call ApConfigG.write2Log("GetMapUnitsName: " & ex.ToString, True)
        End Try

    End Function

#End Region
End Class
