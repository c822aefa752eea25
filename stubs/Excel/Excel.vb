' Stand-in for Microsoft Excel driven through its COM interop (Microsoft.Office.Interop.Excel,
' ProgId "Excel.Application"). Only the members the add-in calls are here. Workbooks are read,
' changed and saved with NPOI, so the cells, fonts and borders really land in the .xls/.xlsx file.
Namespace Microsoft.Office.Interop.Excel
    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks

        ' Quitting drops the open workbooks without saving them, as Excel does with alerts off.
        Public Sub Quit()
            Workbooks.Opened.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Opened As New System.Collections.Generic.List(Of Workbook)

        ''' <summary>
        ''' UpdateLinks is ignored here, unlike Excel, which uses it to decide whether links to
        ''' other workbooks are refreshed.
        ''' </summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing) As Workbook
            Dim wb As New Workbook(Me, Filename)
            Opened.Add(wb)
            Return wb
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly owner As Workbooks
        Private ReadOnly path As String
        Friend ReadOnly Book As IWorkbook
        Friend ReadOnly Styles As New System.Collections.Generic.Dictionary(Of String, ICellStyle)

        Friend Sub New(owner As Workbooks, path As String)
            Me.owner = owner
            Me.path = path
            Book = WorkbookFactory.Create(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(path)))
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public Sub Save()
            Using fs As New System.IO.FileStream(path, System.IO.FileMode.Create)
                Book.Write(fs)
            End Using
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            owner.Opened.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly wb As Workbook

        Friend Sub New(wb As Workbook)
            Me.wb = wb
        End Sub

        ' Excel answers an unknown sheet name with "Subscript out of range" (DISP_E_BADINDEX).
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                ' Only sheet names are looked up here. A number is turned into its text, so 1
                ' finds a sheet named "1", whereas Excel takes a number as the 1-based position of
                ' the sheet.
                Dim sh As ISheet = wb.Book.GetSheet(CStr(Index))
                If sh Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Invalid index.", &H8002000B)
                Return New Worksheet(wb, sh)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly wb As Workbook
        Private ReadOnly sheet As ISheet

        Friend Sub New(wb As Workbook, sheet As ISheet)
            Me.wb = wb
            Me.sheet = sheet
        End Sub

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                ' Cell1 and Cell2 must be A1-style address strings here, while Excel also accepts
                ' Range objects for them.
                Dim a As New NPOI.SS.Util.CellReference(CStr(Cell1))
                Dim b As NPOI.SS.Util.CellReference = If(Cell2 Is Nothing, a, New NPOI.SS.Util.CellReference(CStr(Cell2)))
                Dim cells As New System.Collections.Generic.List(Of ICell)
                For r As Integer = Math.Min(a.Row, b.Row) To Math.Max(a.Row, b.Row)
                    Dim row As IRow = If(sheet.GetRow(r), sheet.CreateRow(r))
                    For c As Integer = Math.Min(a.Col, b.Col) To Math.Max(a.Col, b.Col)
                        cells.Add(If(row.GetCell(c), row.CreateCell(c)))
                    Next
                Next
                Return New Range(wb, cells)
            End Get
        End Property

        Public Sub Delete()
            ' The sheet is removed at once whatever DisplayAlerts holds, unlike Excel, which asks
            ' for confirmation while alerts are on.
            wb.Book.RemoveSheetAt(wb.Book.GetSheetIndex(sheet))
        End Sub
    End Class

    Public Class Range
        Private ReadOnly wb As Workbook
        Private ReadOnly cells As System.Collections.Generic.List(Of ICell)

        Friend Sub New(wb As Workbook, cells As System.Collections.Generic.List(Of ICell))
            Me.wb = wb
            Me.cells = cells
        End Sub

        ' A single value goes into every cell of the range, as in Excel.
        Public WriteOnly Property Value As Object
            Set(v As Object)
                For Each cell As ICell In cells
                    If v Is Nothing OrElse TypeOf v Is DBNull Then
                        cell.SetBlank()
                    ElseIf TypeOf v Is String Then
                        cell.SetCellValue(CStr(v))
                    ElseIf TypeOf v Is Date Then
                        cell.SetCellValue(CDate(v))
                    ElseIf TypeOf v Is Boolean Then
                        cell.SetCellValue(CBool(v))
                    Else
                        ' An array, which Excel spreads over the range, fails in CDbl here.
                        cell.SetCellValue(CDbl(v))
                    End If
                Next
            End Set
        End Property

        Public ReadOnly Property Font As New Font(Me)
        Public ReadOnly Property Borders As New Borders(Me)

        ' Gives each cell a copy of its style with one change; copies are shared per workbook,
        ' keyed by the original style and the change, so a large range adds only a few styles.
        Friend Sub Restyle(change As String, apply As Action(Of ICellStyle, IWorkbook))
            For Each cell As ICell In cells
                Dim key As String = cell.CellStyle.Index & "|" & change
                Dim style As ICellStyle = Nothing
                If Not wb.Styles.TryGetValue(key, style) Then
                    style = wb.Book.CreateCellStyle()
                    style.CloneStyleFrom(cell.CellStyle)
                    apply(style, wb.Book)
                    wb.Styles(key) = style
                End If
                cell.CellStyle = style
            Next
        End Sub
    End Class

    Public Class Font
        Private ReadOnly range As Range

        Friend Sub New(range As Range)
            Me.range = range
        End Sub

        Public WriteOnly Property Size As Object
            Set(v As Object)
                range.Restyle("size" & CDbl(v),
                    Sub(style, book)
                        Dim old As IFont = style.GetFont(book)
                        Dim f As IFont = book.CreateFont()
                        f.FontName = old.FontName
                        f.IsBold = old.IsBold
                        f.IsItalic = old.IsItalic
                        f.Underline = old.Underline
                        f.Color = old.Color
                        f.Charset = old.Charset
                        f.FontHeightInPoints = CDbl(v)
                        style.SetFont(f)
                    End Sub)
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly range As Range

        Friend Sub New(range As Range)
            Me.range = range
        End Sub

        ' xlContinuous, the one line style the add-in sets, is a thin solid line on every edge.
        Public WriteOnly Property LineStyle As Object
            Set(v As Object)
                ' Any value other than xlContinuous clears the borders here, where Excel would
                ' draw the style it names.
                Dim b As BorderStyle = If(CInt(v) = XlLineStyle.xlContinuous, BorderStyle.Thin, BorderStyle.None)
                range.Restyle("border" & CInt(b),
                    Sub(style, book)
                        style.BorderTop = b
                        style.BorderBottom = b
                        style.BorderLeft = b
                        style.BorderRight = b
                    End Sub)
            End Set
        End Property
    End Class
End Namespace
