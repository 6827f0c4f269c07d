' Stand-in for Microsoft Excel's automation object Excel.Application, which IxtaZa creates with
' CreateObject("Excel.Application", "") and drives late-bound (ApNFunctions.ExportCursor2Excel), see README.md.
' Only the called members exist: Application.Visible/Workbooks/Run, Workbooks.Add/Open,
' Workbook.Sheets(name)/Name/SaveAs, Worksheet.Cells(r, c). Workbook files are in Excel's XML
' Spreadsheet 2003 format. Visible = True shows the workbooks in a plain, non-modal window.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

<ComVisible(True), ProgId("Excel.Application")>
Public Class Application
    ' Excel reports automation failures as COM errors with this HRESULT (0x800A03EC).
    Friend Const E_EXCEL As Integer = &H800A03EC
    Friend Const DISP_E_BADINDEX As Integer = &H8002000B

    Private ReadOnly m_workbooks As Workbooks
    Private m_visible As Boolean
    Private m_window As WorkbookWindow

    Public Sub New()
        m_workbooks = New Workbooks(Me)
    End Sub

    Public ReadOnly Property Workbooks() As Workbooks
        Get
            Return m_workbooks
        End Get
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal value As Boolean)
            m_visible = value
            If value Then
                If LiveWindow() Is Nothing Then
                    m_window = New WorkbookWindow()
                    For Each wb As Workbook In m_workbooks.List
                        m_window.AddWorkbook(wb)
                    Next
                End If
                m_window.Show()
            Else
                LiveWindow()?.Hide()
            End If
        End Set
    End Property

    ''' <summary>Runs a macro. The workbooks here hold no macros, so this fails as Excel does for a
    ''' macro it cannot find.</summary>
    Public Function Run(ByVal Macro As Object, ByVal ParamArray Args() As Object) As Object
        ' Throws for every macro name and ignores Args, unlike Excel, which runs a macro of that
        ' name from an open workbook.
        Throw New COMException("Cannot run the macro '" & CStr(Macro) & "'. The macro may not be available in this workbook or all macros may be disabled.", E_EXCEL)
    End Function

    ''' <summary>The window while it is open, else Nothing.</summary>
    Private Function LiveWindow() As WorkbookWindow
        Return If(m_window IsNot Nothing AndAlso Not m_window.IsDisposed, m_window, Nothing)
    End Function

    Friend Sub WorkbookAdded(ByVal wb As Workbook)
        LiveWindow()?.AddWorkbook(wb)
    End Sub

    Friend Sub CellChanged(ByVal ws As Worksheet, ByVal row As Integer, ByVal col As Integer)
        If m_visible Then LiveWindow()?.CellChanged(ws, row, col)
    End Sub

    Friend Sub Renamed(ByVal wb As Workbook)
        LiveWindow()?.Renamed(wb)
    End Sub
End Class

Public Class Workbooks
    Private ReadOnly m_app As Application
    Friend ReadOnly List As New List(Of Workbook)
    Private m_newCount As Integer

    Friend Sub New(ByVal app As Application)
        m_app = app
    End Sub

    ''' <summary>A new workbook "BookN" with one empty sheet, Sheet1.</summary>
    Public Function Add() As Workbook
        m_newCount += 1
        Dim wb As New Workbook(m_app, "Book" & m_newCount)
        wb.AddSheet("Sheet1")
        Return Register(wb)
    End Function

    ''' <summary>Opens a workbook file in XML Spreadsheet 2003 format.</summary>
    Public Function Open(ByVal Filename As String) As Workbook
        ' Only files in XML Spreadsheet 2003 format can be opened here. Anything else fails as
        ' "not in a recognizable format", whereas Excel also opens its binary, OpenXML and CSV
        ' formats.
        If Not File.Exists(Filename) Then
            Throw New COMException("'" & Filename & "' could not be found. Check the spelling of the file name, and verify that the file location is correct.", Application.E_EXCEL)
        End If
        Dim wb As New Workbook(m_app, Path.GetFileName(Filename))
        Try
            wb.Load(Filename)
        Catch ex As XmlException
            Throw New COMException("'" & Filename & "' is not in a recognizable format: " & ex.Message, Application.E_EXCEL)
        End Try
        Return Register(wb)
    End Function

    Private Function Register(ByVal wb As Workbook) As Workbook
        List.Add(wb)
        m_app.WorkbookAdded(wb)
        Return wb
    End Function
End Class

Public Class Workbook
    Private Const NS As String = "urn:schemas-microsoft-com:office:spreadsheet"
    Private ReadOnly m_app As Application
    Private m_name As String
    Friend ReadOnly SheetList As New List(Of Worksheet)

    Friend Sub New(ByVal app As Application, ByVal name As String)
        m_app = app
        m_name = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property

    Friend ReadOnly Property App() As Application
        Get
            Return m_app
        End Get
    End Property

    ''' <summary>A sheet by name (case-insensitive); "Subscript out of range" when there is none.</summary>
    Public ReadOnly Property Sheets(ByVal Index As Object) As Worksheet
        Get
            ' Matches by name only. A numeric index such as 1 is compared as the text "1", so it
            ' fails unless a sheet has that name, whereas Excel takes it as the first sheet.
            For Each ws As Worksheet In SheetList
                If String.Equals(ws.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return ws
            Next
            Throw New COMException("Subscript out of range", Application.DISP_E_BADINDEX)
        End Get
    End Property

    Friend Function AddSheet(ByVal name As String) As Worksheet
        Dim ws As New Worksheet(Me, name)
        SheetList.Add(ws)
        Return ws
    End Function

    ''' <summary>Writes the workbook to Filename in XML Spreadsheet 2003 format; the workbook then
    ''' takes that file's name.</summary>
    Public Sub SaveAs(ByVal Filename As String)
        Dim settings As New XmlWriterSettings With {.Indent = True, .Encoding = New System.Text.UTF8Encoding(False)}
        Try
            ' Always writes XML Spreadsheet 2003, whatever the file's extension. An existing file
            ' is overwritten without a prompt, whereas Excel asks before replacing a file while
            ' its alerts are on.
            Using w As XmlWriter = XmlWriter.Create(Filename, settings)
                w.WriteStartDocument()
                w.WriteProcessingInstruction("mso-application", "progid=""Excel.Sheet""")
                w.WriteStartElement("", "Workbook", NS)
                w.WriteAttributeString("xmlns", "ss", Nothing, NS)
                For Each ws As Worksheet In SheetList
                    w.WriteStartElement("", "Worksheet", NS)
                    w.WriteAttributeString("ss", "Name", NS, ws.Name)
                    w.WriteStartElement("", "Table", NS)
                    Dim lastRow As Integer = 0
                    For Each row As KeyValuePair(Of Integer, SortedDictionary(Of Integer, Object)) In ws.Rows
                        w.WriteStartElement("", "Row", NS)
                        If row.Key <> lastRow + 1 Then w.WriteAttributeString("ss", "Index", NS, CStr(row.Key))
                        lastRow = row.Key
                        Dim lastCol As Integer = 0
                        For Each cell As KeyValuePair(Of Integer, Object) In row.Value
                            w.WriteStartElement("", "Cell", NS)
                            If cell.Key <> lastCol + 1 Then w.WriteAttributeString("ss", "Index", NS, CStr(cell.Key))
                            lastCol = cell.Key
                            w.WriteStartElement("", "Data", NS)
                            Dim v As Object = cell.Value
                            If TypeOf v Is Boolean Then
                                w.WriteAttributeString("ss", "Type", NS, "Boolean")
                                w.WriteString(If(CBool(v), "1", "0"))
                            ElseIf TypeOf v Is Double Then
                                w.WriteAttributeString("ss", "Type", NS, "Number")
                                w.WriteString(CDbl(v).ToString("R", CultureInfo.InvariantCulture))
                            Else
                                w.WriteAttributeString("ss", "Type", NS, "String")
                                w.WriteString(CStr(v))
                            End If
                            w.WriteEndElement()
                            w.WriteEndElement()
                        Next
                        w.WriteEndElement()
                    Next
                    w.WriteEndElement()
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
        Catch ex As IOException
            Throw New COMException("Cannot save '" & Filename & "': " & ex.Message, Application.E_EXCEL)
        Catch ex As UnauthorizedAccessException
            Throw New COMException("Cannot save '" & Filename & "': " & ex.Message, Application.E_EXCEL)
        End Try
        m_name = Path.GetFileName(Filename)
        m_app.Renamed(Me)
    End Sub

    ''' <summary>Reads Worksheet/Table/Row/Cell/Data, honouring ss:Index (skipped rows and cells).</summary>
    Friend Sub Load(ByVal filename As String)
        Dim doc As New XmlDocument()
        doc.Load(filename)
        Dim nsm As New XmlNamespaceManager(doc.NameTable)
        nsm.AddNamespace("ss", NS)
        If doc.DocumentElement Is Nothing OrElse doc.DocumentElement.LocalName <> "Workbook" OrElse doc.DocumentElement.NamespaceURI <> NS Then
            Throw New XmlException("not an XML Spreadsheet 2003 workbook")
        End If
        For Each wsNode As XmlElement In doc.DocumentElement.SelectNodes("ss:Worksheet", nsm)
            Dim ws As Worksheet = AddSheet(wsNode.GetAttribute("Name", NS))
            Dim r As Integer = 0
            For Each rowNode As XmlElement In wsNode.SelectNodes("ss:Table/ss:Row", nsm)
                r = IndexOf(rowNode, r)
                Dim c As Integer = 0
                For Each cellNode As XmlElement In rowNode.SelectNodes("ss:Cell", nsm)
                    c = IndexOf(cellNode, c)
                    Dim data As XmlElement = CType(cellNode.SelectSingleNode("ss:Data", nsm), XmlElement)
                    If data IsNot Nothing Then
                        Dim text As String = data.InnerText
                        Dim d As Double
                        Select Case data.GetAttribute("Type", NS)
                            Case "Number"
                                If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then ws.SetValue(r, c, d) Else ws.SetValue(r, c, text)
                            Case "Boolean"
                                ws.SetValue(r, c, text = "1" OrElse text.ToLowerInvariant() = "true")
                            Case Else
                                ws.SetValue(r, c, text)
                        End Select
                    End If
                Next
            Next
        Next
        If SheetList.Count = 0 Then Throw New XmlException("the workbook has no worksheet")
    End Sub

    Private Shared Function IndexOf(ByVal node As XmlElement, ByVal previous As Integer) As Integer
        Dim s As String = node.GetAttribute("Index", NS)
        Return If(s = "", previous + 1, Integer.Parse(s, CultureInfo.InvariantCulture))
    End Function
End Class

Public Class Worksheet
    Private ReadOnly m_book As Workbook
    Private ReadOnly m_name As String
    Friend ReadOnly Rows As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))
    Friend MaxRow As Integer, MaxCol As Integer

    Friend Sub New(ByVal book As Workbook, ByVal name As String)
        m_book = book
        m_name = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property

    Friend ReadOnly Property Book() As Workbook
        Get
            Return m_book
        End Get
    End Property

    ''' <summary>The value of the cell at (Row, Column), both 1-based. As when text is typed into
    ''' Excel, a value that reads as a number (current culture) is kept as a number.</summary>
    Public Property Cells(ByVal Row As Object, ByVal Column As Object) As Object
        Get
            ' Returns the stored value itself, or Nothing for an empty cell, unlike Excel, where
            ' Cells gives a Range object with members such as Value and Font.
            Dim rowCells As SortedDictionary(Of Integer, Object) = Nothing
            Dim v As Object = Nothing
            Dim c As Integer = CheckIndex(Column, 16384)
            If Rows.TryGetValue(CheckIndex(Row, 1048576), rowCells) AndAlso rowCells.TryGetValue(c, v) Then Return v
            Return Nothing
        End Get
        Set(ByVal value As Object)
            Dim r As Integer = CheckIndex(Row, 1048576), c As Integer = CheckIndex(Column, 16384)
            Dim d As Double
            ' Text starting with "=" is stored as plain text, whereas Excel makes it a formula and
            ' stores the computed result. Date-like text also stays text here, where Excel would
            ' convert it.
            If TypeOf value Is String AndAlso Double.TryParse(CStr(value), NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, d) Then
                value = d
            ElseIf value IsNot Nothing AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Boolean AndAlso IsNumeric(value) Then
                value = CDbl(value)
            ElseIf value IsNot Nothing AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Boolean Then
                value = CStr(value)
            End If
            SetValue(r, c, value)
            m_book.App.CellChanged(Me, r, c)
        End Set
    End Property

    Private Shared Function CheckIndex(ByVal index As Object, ByVal max As Integer) As Integer
        If IsNumeric(index) Then
            Dim i As Integer = CInt(index)
            If i >= 1 AndAlso i <= max Then Return i
        End If
        Throw New COMException("Application-defined or object-defined error", Application.E_EXCEL)
    End Function

    Friend Sub SetValue(ByVal r As Integer, ByVal c As Integer, ByVal value As Object)
        Dim cells As SortedDictionary(Of Integer, Object) = Nothing
        If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
            If Rows.TryGetValue(r, cells) Then
                cells.Remove(c)
                If cells.Count = 0 Then Rows.Remove(r)
            End If
            Return
        End If
        If Not Rows.TryGetValue(r, cells) Then
            cells = New SortedDictionary(Of Integer, Object)
            Rows.Add(r, cells)
        End If
        cells(c) = value
        MaxRow = Math.Max(MaxRow, r)
        MaxCol = Math.Max(MaxCol, c)
    End Sub
End Class

''' <summary>The window of a visible Excel: one tab per worksheet, each a grid that reads the
''' sheet's cells (virtual mode), with row numbers in the first column and letters above.</summary>
Friend Class WorkbookWindow
    Inherits Form

    Private ReadOnly m_tabs As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly m_grids As New Dictionary(Of Worksheet, DataGridView)

    Public Sub New()
        Text = "Excel"
        Width = 700
        Height = 450
        Controls.Add(m_tabs)
    End Sub

    Public Sub AddWorkbook(ByVal wb As Workbook)
        For Each ws As Worksheet In wb.SheetList
            Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .VirtualMode = True, .ReadOnly = True,
                .AllowUserToAddRows = False, .RowHeadersVisible = False, .Tag = ws}
            AddHandler grid.CellValueNeeded, AddressOf ValueNeeded
            Dim page As New TabPage(wb.Name & " - " & ws.Name) With {.Tag = ws}
            page.Controls.Add(grid)
            m_tabs.TabPages.Add(page)
            m_grids(ws) = grid
            Fit(grid, ws, 20, 10)
        Next
        Text = wb.Name & " - Excel"
    End Sub

    Public Sub Renamed(ByVal wb As Workbook)
        For Each page As TabPage In m_tabs.TabPages
            Dim ws As Worksheet = CType(page.Tag, Worksheet)
            If ws.Book Is wb Then page.Text = wb.Name & " - " & ws.Name
        Next
        Text = wb.Name & " - Excel"
    End Sub

    Public Sub CellChanged(ByVal ws As Worksheet, ByVal row As Integer, ByVal col As Integer)
        Dim grid As DataGridView = Nothing
        If Not m_grids.TryGetValue(ws, grid) Then Return
        Fit(grid, ws, row, col)
        grid.InvalidateCell(col, row - 1)
    End Sub

    Private Shared Sub Fit(ByVal grid As DataGridView, ByVal ws As Worksheet, ByVal rows As Integer, ByVal cols As Integer)
        rows = Math.Max(rows, ws.MaxRow)
        cols = Math.Max(cols, ws.MaxCol)
        If grid.ColumnCount = 0 Then grid.Columns(grid.Columns.Add("n", "")).Width = 45
        While grid.ColumnCount <= cols
            grid.Columns.Add("c" & grid.ColumnCount, ColumnLetters(grid.ColumnCount))
        End While
        If grid.RowCount < rows Then grid.RowCount = rows
    End Sub

    Private Shared Function ColumnLetters(ByVal col As Integer) As String
        Dim s As String = ""
        While col > 0
            s = Chr(Asc("A"c) + (col - 1) Mod 26) & s
            col = (col - 1) \ 26
        End While
        Return s
    End Function

    Private Sub ValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs)
        Dim ws As Worksheet = CType(CType(sender, DataGridView).Tag, Worksheet)
        If e.ColumnIndex = 0 Then
            e.Value = e.RowIndex + 1
        Else
            Dim v As Object = ws.Cells(e.RowIndex + 1, e.ColumnIndex)
            If TypeOf v Is Double Then e.Value = CDbl(v).ToString(CultureInfo.CurrentCulture) Else e.Value = v
        End If
    End Sub
End Class
