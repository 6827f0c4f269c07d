Imports System.Xml
Imports IxtaZa
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto

''' <summary>Export To Excel; GetExcelParams and GetHtParamsLocal.</summary>
<TestFixture>
Public Class ExportToExcelTests
    Private Const Fn As String = "ExportToExcel"
    ''' <summary>
    ''' The XML Spreadsheet namespace, used as both the default namespace and the ss prefix in
    ''' WriteWorkbook and in the XPath checks of the saved file.
    ''' </summary>
    Private Const SS As String = "urn:schemas-microsoft-com:office:spreadsheet"

    ''' <summary>The sheets of the Excel stand-in's windows, as "book - sheet" and sheet; closes the windows.</summary>
    Private Shared Function ShownSheets() As List(Of KeyValuePair(Of String, Object))
        ' Forms are collected first and closed afterwards, because closing a form changes
        ' OpenForms while it is being enumerated.
        Dim sheets As New List(Of KeyValuePair(Of String, Object))
        Dim forms As New List(Of Form)
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            If f.Text.EndsWith(" - Excel") Then forms.Add(f)
        Next
        For Each f In forms
            ' Each tab page of the form's first TabControl is one sheet: its Text becomes the key
            ' and its Tag is the object whose Cells the tests read.
            For Each page As TabPage In Dialogs.FindControl(Of TabControl)(f, Function(t) True).TabPages
                sheets.Add(New KeyValuePair(Of String, Object)(page.Text, page.Tag))
            Next
            f.Close()
        Next
        Return sheets
    End Function

    ''' <summary>Answers a message box with OK and keeps its text (drawn by Mono, so read from the form's fields).</summary>
    Private Shared Function OkAndKeep(ByVal texts As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   Dim s As String = ""
                   ' Joins every private string field of the box with "|" separators; callers only
                   ' check that the message text appears somewhere in the result.
                   For Each fi In f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                       If fi.FieldType Is GetType(String) Then s &= CStr(fi.GetValue(f)) & "|"
                   Next
                   texts.Add(s)
                   Dialogs.Click("OK")(f)
               End Sub
    End Function

    <TearDown>
    Public Sub CloseExcel()
        ' Closes any workbook windows left open, so the next test's ShownSheets sees only its own.
        ShownSheets()
    End Sub

    Private Shared Function Param(ByVal sName As String) As String
        ' Reads at the application level ("" as the map element) of the HydroConfig configuration.
        Return ApConfig.apProgMgr.GetFunctionParam("HydroConfig", Fn, sName, "")
    End Function

    Private Shared Sub SetParam(ByVal sName As String, ByVal sValue As String)
        ' Asserting the result makes a misnamed parameter fail the test at once.
        Assert.IsTrue(ApConfig.apProgMgr.SetFunctionParam("HydroConfig", Fn, sName, sValue, ""))
    End Sub

    Private Shared Function Layer(ByVal sName As String) As ILayer
        Dim pMap As IMap = CType(Session.App.Document, IMxDocument).FocusMap
        For i As Integer = 0 To pMap.LayerCount - 1
            If pMap.Layer(i).Name = sName Then Return pMap.Layer(i)
        Next
        ' Nothing when no layer in the focus map has that name.
        Return Nothing
    End Function

    ''' <summary>A workbook file with the sheets Cover and Report (A1 = "River").</summary>
    Private Shared Function WriteWorkbook() As String
        Dim sFile As String = Path.Combine(Session.NewFolder("xls"), "Report.xls")
        ' Two sheets in file order, Cover then Report; only A1 of Report holds a value.
        File.WriteAllText(sFile, "<?xml version=""1.0""?><Workbook xmlns=""" & SS & """ xmlns:ss=""" & SS & """>" &
            "<Worksheet ss:Name=""Cover""><Table/></Worksheet><Worksheet ss:Name=""Report""><Table><Row><Cell>" &
            "<Data ss:Type=""String"">River</Data></Cell></Row></Table></Worksheet></Workbook>")
        Return sFile
    End Function

    <Test>
    Public Sub ConfiguredLayersGoRecordAsRowWithHeaderAndSelectionHonoured()
        ' The layer is used through IFeatureSelection; features 1 and 3 are selected, so the
        ' Streams export must contain only those records.
        Dim sel As IFeatureSelection = Layer("Streams")
        sel.SelectFeatures(New Integer() {1, 3})
        Try
            Session.Command(Of ApNExportToExcel)().OnClick()
        Finally
            ' Cleared in Finally, so later tests see the layer with nothing selected.
            sel.Clear()
        End Try
        Dim sheets = ShownSheets()
        ' Two sheets: one for the Streams layer and one for the table.
        Assert.AreEqual(2, sheets.Count)
        Dim st As Object = sheets(0).Value, ga As Object = sheets(1).Value
        ' Row 1 is the header of field names; each record follows in its own row, one field per
        ' column.
        CollectionAssert.AreEqual(New Object() {"FID", "NAME", "LENGTH_KM", "TYPE"}, New Object() {st.Cells(1, 1), st.Cells(1, 2), st.Cells(1, 3), st.Cells(1, 4)})
        CollectionAssert.AreEqual(New Object() {1.0, "Arroyo Seco", 5.56, "Creek"}, New Object() {st.Cells(2, 1), st.Cells(2, 2), st.Cells(2, 3), st.Cells(2, 4)})
        Assert.AreEqual("Canal Norte", st.Cells(3, 2))
        ' Row 4 is empty: only the two selected records were written, in rows 2 and 3.
        Assert.IsNull(st.Cells(4, 2))
        ' the table is exported whole
        CollectionAssert.AreEqual(New Object() {"OID", "ID", "NAME", "FLOW"}, New Object() {ga.Cells(1, 1), ga.Cells(1, 2), ga.Cells(1, 3), ga.Cells(1, 4)})
        Assert.AreEqual("El Salto", ga.Cells(2, 3))
        ' Row 5 holds the fourth record, because row 1 is the header.
        Assert.AreEqual(41.2, ga.Cells(5, 4))
    End Sub

    <Test>
    Public Sub ConfiguredFieldsGoFieldAsRowIntoNamedSheetSavedUnderXlsFiles()
        Session.Command(Of ApNExportToExcel)()
        Dim sBook As String = WriteWorkbook()
        ' The function's ApLayers node is taken as System.Xml, so its inner XML can be replaced
        ' here and restored in Finally.
        Dim xLayers As XmlElement = MSXML2.DomNode.Unwrap(ApConfig.apProgMgr.GetFunctionParamNode("HydroConfig", Fn, "ApLayers", ""))
        Dim sLayers As String = xLayers.InnerXml
        Dim names() As String = {"EXCELFILELOCATION", "EXCELWORKSHEET", "EXPORTFIELDNAME", "FLDASROW", "DOSAVEAS", "CODE2RUN"}
        ' Paired by index with names; each old value is read before it is overwritten, so Finally
        ' can restore it.
        Dim values() As String = {sBook, "Report", "0", "1", "1", "FormatReport"}
        Dim saved(names.Length - 1) As String
        Dim xlsFolder As String = Path.Combine(Session.DocFolder, "xlsFiles")
        Dim msgs As New List(Of String)
        Try
            ' With fields as rows, RECINDEX=2 starts the records in column 2 and FLDINDEX gives
            ' each field's row; fields with ROW and COL fill a single cell each, which rows 10 to
            ' 12 are checked against below.
            xLayers.InnerXml = "<ApLayer TagName=""Streams"" Name=""Streams"" LayerType=""FeatureLayer"" AdditionalParams=""RECINDEX=2""><ApFields>" &
                "<ApField TagName=""NAME"" AdditionalParams=""FLDINDEX=1""/><ApField TagName=""LEN"" Name=""LENGTH_KM"" AdditionalParams=""FLDINDEX=2;FORMAT=0.0""/>" &
                "<ApField TagName=""LAYERNAME"" AdditionalParams=""ROW=10;COL=1""/><ApField TagName=""RECCNT"" AdditionalParams=""ROW=10;COL=2""/>" &
                "<ApField TagName=""MDBPATH"" AdditionalParams=""ROW=11;COL=1""/><ApField TagName=""MXDPATH"" AdditionalParams=""ROW=11;COL=2""/>" &
                "<ApField TagName=""SAVEDFILE"" AdditionalParams=""ROW=12;COL=1""/></ApFields></ApLayer>"
            For i As Integer = 0 To names.Length - 1
                saved(i) = Param(names(i))
                SetParam(names(i), values(i))
            Next
            Using New Dialogs(OkAndKeep(msgs))
                Session.Command(Of ApNExportToExcel)().OnClick()
            End Using
        Finally
            xLayers.InnerXml = sLayers
            For i As Integer = 0 To names.Length - 1
                ' Only the values actually read are written back; if the loop failed part way, the
                ' later entries are still Nothing and are skipped.
                If saved(i) IsNot Nothing Then SetParam(names(i), saved(i))
            Next
        End Try
        ' the macro cannot be found: reported
        Assert.AreEqual(1, msgs.Count)
        StringAssert.Contains("Cannot run the macro 'FormatReport'", msgs(0))
        Dim files() As String = Directory.GetFiles(xlsFolder)
        ' Exactly one copy was saved, into DocFolder\xlsFiles.
        Assert.AreEqual(1, files.Length)
        Dim sSaved As String = Path.GetFileName(files(0))
        ' The saved name is the workbook's name followed by eight digits, an underscore and six
        ' digits.
        StringAssert.IsMatch("^Report\d{8}_\d{6}\.xls$", sSaved)
        Dim sheets = ShownSheets()
        ' The window title is the saved file name, so the sheet is found under the key "file -
        ' Report".
        Dim ws As Object = sheets.Find(Function(p) p.Key = sSaved & " - Report").Value
        Assert.IsNotNull(ws)
        ' no header; records from column 2; FORMAT applied; the template's cell kept
        CollectionAssert.AreEqual(New Object() {"River", "Rio Amacuzac", "Arroyo Seco", "Rio Chalma", "Canal Norte"},
            New Object() {ws.Cells(1, 1), ws.Cells(1, 2), ws.Cells(1, 3), ws.Cells(1, 4), ws.Cells(1, 5)})
        ' A1 of the template stays in column 1; FORMAT=0.0 rounds each length to one decimal, so
        ' 5.56 for Arroyo Seco becomes 5.6.
        CollectionAssert.AreEqual(New Object() {Nothing, 10.4, 5.6, 5.1, 3.8},
            New Object() {ws.Cells(2, 1), ws.Cells(2, 2), ws.Cells(2, 3), ws.Cells(2, 4), ws.Cells(2, 5)})
        Assert.AreEqual("Streams", ws.Cells(10, 1))
        ' RECCNT gives 4, the number of records in Streams.
        Assert.AreEqual(4.0, ws.Cells(10, 2))
        Assert.AreEqual(Session.DocFolder, ws.Cells(11, 1))
        ' MXDPATH is the document folder with a trailing backslash; MDBPATH is the same folder
        ' without one.
        Assert.AreEqual(Session.DocFolder & "\", ws.Cells(11, 2))
        Assert.AreEqual(Session.DocFolder & "\xlsFiles\" & sSaved, ws.Cells(12, 1))
        ' the saved file: the opened workbook, saved before the records
        Dim doc As New XmlDocument
        doc.Load(files(0))
        Dim nsm As New XmlNamespaceManager(doc.NameTable)
        nsm.AddNamespace("ss", SS)
        ' Both template sheets survive in the copy.
        Assert.AreEqual(2, doc.SelectNodes("//ss:Worksheet", nsm).Count)
        Assert.AreEqual("River", doc.SelectSingleNode("//ss:Worksheet[@ss:Name='Report']/ss:Table/ss:Row/ss:Cell/ss:Data", nsm).InnerText)
        ' Removes the saved copy so the count of one still holds on the next run.
        Directory.Delete(xlsFolder, True)
    End Sub

    <Test>
    Public Sub MissingWorkbookOrSheetIsReportedAndSheet1OfNewBookTakesTheRecords()
        Session.Command(Of ApNExportToExcel)()
        Dim sBook As String = WriteWorkbook()
        ' The current workbook and sheet names are kept so Finally can put them back.
        Dim sFile As String = Param("EXCELFILELOCATION"), sSheet As String = Param("EXCELWORKSHEET")
        Dim msgs1 As New List(Of String), msgs2 As New List(Of String)
        Dim sheets1, sheets2 As List(Of KeyValuePair(Of String, Object))
        Try
            SetParam("EXCELFILELOCATION", Path.Combine(Session.NewFolder("none"), "Missing.xls"))
            ' Two boxes are expected in each run, each answered with OK and recorded.
            Using New Dialogs(OkAndKeep(msgs1), OkAndKeep(msgs1))
                Session.Command(Of ApNExportToExcel)().OnClick()
            End Using
            ' Windows are read and closed between the runs, so sheets2 holds only the second run's
            ' books.
            sheets1 = ShownSheets()
            SetParam("EXCELFILELOCATION", sBook)
            SetParam("EXCELWORKSHEET", "Summary")
            Using New Dialogs(OkAndKeep(msgs2), OkAndKeep(msgs2))
                Session.Command(Of ApNExportToExcel)().OnClick()
            End Using
            sheets2 = ShownSheets()
        Finally
            SetParam("EXCELFILELOCATION", sFile)
            SetParam("EXCELWORKSHEET", sSheet)
        End Try
        ' one message a layer; the path tried last is the file name under the application folder
        Assert.AreEqual(2, msgs1.Count)
        StringAssert.Contains("Excel File: " & ApConfig.getAppPath() & "Missing.xls is not found or", msgs1(0))
        ' The same message reports the missing file and the missing sheet Sheet1.
        StringAssert.Contains("Worksheet: Sheet1 does not exist.", msgs1(0))
        Assert.AreEqual(2, msgs2.Count)
        StringAssert.Contains("Worksheet: Summary does not exist.", msgs2(1))
        ' A new book, Book1, takes the records in Sheet1.
        Assert.AreEqual("Book1 - Sheet1", sheets1(0).Key)
        Assert.AreEqual("Rio Amacuzac", sheets1(0).Value.Cells(2, 2))
        ' Found by key because the second run can show more than one window.
        Dim ws As Object = sheets2.Find(Function(p) p.Key = "Book1 - Sheet1").Value
        ' The header NAME is in row 1 and the fourth record in row 5, so this run writes records
        ' as rows.
        Assert.AreEqual("NAME", ws.Cells(1, 2))
        Assert.AreEqual("Canal Norte", ws.Cells(5, 2))
    End Sub

    <Test>
    Public Sub UnconfiguredFunctionExportsTheLayerTheUserPicks()
        ' configNodeName is shared state, so Finally restores it.
        Dim sConfig As String = ApConfig.configNodeName
        Dim d As Dialogs
        Try
            ' Watersheds configures no ExportToExcel
            ApConfig.configNodeName = "Watersheds"
            ' Choose picks Gauges in the one dialog that lists the layers.
            d = New Dialogs(Dialogs.Choose("Gauges"))
            Using d
                Session.Command(Of ApNExportToExcel)().OnClick()
            End Using
        Finally
            ApConfig.configNodeName = sConfig
        End Try
        Assert.AreEqual(1, d.Seen.Count)
        StringAssert.StartsWith("Export To Excel: Layer to export: ", d.Seen(0))
        Dim sheets = ShownSheets()
        Assert.AreEqual(1, sheets.Count)
        Dim ws As Object = sheets(0).Value
        ' no parameters: fields as rows, header in column 1
        CollectionAssert.AreEqual(New Object() {"OID", "ID", "NAME", "FLOW"}, New Object() {ws.Cells(1, 1), ws.Cells(2, 1), ws.Cells(3, 1), ws.Cells(4, 1)})
        Assert.AreEqual("El Salto", ws.Cells(3, 2))
        Assert.AreEqual(41.2, ws.Cells(4, 5))
    End Sub

    <Test>
    Public Sub ExcelParamsOfAField()
        Dim flds As New ApFramework9.ApFieldsClass
        Dim fld As ApFramework9.ApField = flds.Create("F", ApFramework9.ApFieldMustExist.K_TRUE, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, "F", "", 0, 0, "F", 1)
        Dim nFld, nRow, nCol As Integer, sFmt As String = ""
        ' With FLDINDEX present, ROW and COL come back as -1 although they are set, while FORMAT
        ' is still read.
        fld.AdditionalParams = "ROW=5;COL=6;FLDINDEX=3;FORMAT=0.00"
        Assert.IsTrue(ApNFunctions.GetExcelParams(fld, nFld, nRow, nCol, sFmt))
        CollectionAssert.AreEqual(New Object() {3, -1, -1, "0.00"}, New Object() {nFld, nRow, nCol, sFmt})
        fld.AdditionalParams = "ROW=5;COL=6"
        ' Without FLDINDEX, ROW and COL are used, nFld is -1, and sFmt is reset to "".
        Assert.IsTrue(ApNFunctions.GetExcelParams(fld, nFld, nRow, nCol, sFmt))
        CollectionAssert.AreEqual(New Object() {-1, 5, 6, ""}, New Object() {nFld, nRow, nCol, sFmt})
        fld.AdditionalParams = "ROW=5;FORMAT=0"
        ' ROW without COL gives False with all three numbers at -1, yet FORMAT is still returned.
        Assert.IsFalse(ApNFunctions.GetExcelParams(fld, nFld, nRow, nCol, sFmt))
        CollectionAssert.AreEqual(New Object() {-1, -1, -1, "0"}, New Object() {nFld, nRow, nCol, sFmt})
    End Sub

    <Test>
    Public Sub LayerParamsWinOverSharedOnes()
        Dim lyrs As New ApFramework9.ApLayers
        Dim lyr As ApFramework9.ApLayer = lyrs.Create("L", True)
        Dim htShared As New Hashtable From {{"RECINDEX", "2"}, {"EXCELVISIBLE", "0"}}
        ' RECINDEX appears twice and the first value, 3, is the one kept; together with FLDASROW
        ' and the shared EXCELVISIBLE that makes three keys.
        lyr.AdditionalParams = "RECINDEX=3;FLDASROW=1;RECINDEX=4"
        Dim ht As Hashtable = ApNFunctions.GetHtParamsLocal(lyr, htShared)
        Assert.AreEqual(3, ht.Count)
        CollectionAssert.AreEqual(New Object() {"3", "1", "0"}, New Object() {ht("RECINDEX"), ht("FLDASROW"), ht("EXCELVISIBLE")})
        ' The shared table keeps its own RECINDEX, so the result is a separate table.
        Assert.AreEqual("2", htShared("RECINDEX"))
    End Sub
End Class
