''' <summary>
''' Stand-in for Microsoft Excel and its interop assembly, which cannot run here (no Excel, no COM).
''' It holds only the members that XLSAccount calls, and reads and writes real .xls and .xlsx
''' workbooks through NPOI.
''' </summary>
Public Enum XlFileFormat
    xlWorkbookNormal = -4143
End Enum

Public Enum XlSaveAsAccessMode
    xlExclusive = 3
End Enum

Public Class ApplicationClass
    Private ReadOnly books As New Workbooks
    Private ended As Boolean

    ''' <summary>
    ''' As with Excel, an instance that has quit can no longer open or add workbooks.
    ''' </summary>
    Public ReadOnly Property Workbooks As Workbooks
        Get
            If ended Then
                Throw New InvalidOperationException("This Excel instance has quit.")
            End If
            Return books
        End Get
    End Property

    Public Sub Quit()
        ended = True
    End Sub
End Class

Public Class Workbooks
    Public Function Open(Filename As String) As Workbook
        Using stream As New FileStream(Filename, FileMode.Open, FileAccess.Read)
            Return New WorkbookClass(WorkbookFactory.Create(stream), Filename)
        End Using
    End Function

    ''' <summary>
    ''' A new workbook, as Excel in Portuguese makes it: one sheet named "Folha1".
    ''' </summary>
    Public Function Add(Optional Template As Object = Nothing) As Workbook
        Dim book As New HSSFWorkbook
        book.CreateSheet("Folha1")
        Return New WorkbookClass(book, Nothing)
    End Function
End Class

Public Class Workbook
    Private ReadOnly book As IWorkbook
    Private path As String

    Public Sub New(book As IWorkbook, path As String)
        Me.book = book
        Me.path = path
    End Sub

    Public ReadOnly Property Sheets As Sheets
        Get
            Return New Sheets(book)
        End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return Sheets
        End Get
    End Property

    ''' <summary>
    ''' Writes the workbook in the format it was made in; a workbook from Add is .xls, which is
    ''' xlWorkbookNormal.
    ''' </summary>
    Public Sub SaveAs(Filename As Object, FileFormat As Object, Password As Object, WriteResPassword As Object, ReadOnlyRecommended As Object, CreateBackup As Object, AccessMode As XlSaveAsAccessMode, ConflictResolution As Object, AddToMru As Object, TextCodepage As Object, TextVisualLayout As Object, Local As Object)
        path = Filename
        Save()
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
        If TypeOf SaveChanges Is Boolean AndAlso SaveChanges AndAlso path IsNot Nothing Then
            Save()
        End If
        book.Close()
    End Sub

    Private Sub Save()
        Using stream As New FileStream(path, FileMode.Create)
            book.Write(stream)
        End Using
    End Sub
End Class

Public Class WorkbookClass
    Inherits Workbook

    Public Sub New(book As IWorkbook, path As String)
        MyBase.New(book, path)
    End Sub
End Class

Public Class Sheets
    Implements IEnumerable
    Private ReadOnly book As IWorkbook

    Public Sub New(book As IWorkbook)
        Me.book = book
    End Sub

    Default Public ReadOnly Property Item(Index As String) As Worksheet
        Get
            Dim sheet As ISheet = book.GetSheet(Index)
            If sheet Is Nothing Then
                Throw New ArgumentException("Subscript out of range: no sheet named " & Index)
            End If
            Return New Worksheet(sheet)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Enumerable.Range(0, book.NumberOfSheets).Select(Function(i) New Worksheet(book.GetSheetAt(i))).GetEnumerator()
    End Function
End Class

Public Class Worksheet
    Private ReadOnly sheet As ISheet

    Public Sub New(sheet As ISheet)
        Me.sheet = sheet
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return sheet.SheetName
        End Get
    End Property

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(sheet, 0, 0, sheet.Workbook.SpreadsheetVersion.MaxRows, sheet.Workbook.SpreadsheetVersion.MaxColumns)
        End Get
    End Property

    ''' <summary>
    ''' From the first to the last used row and column; A1 alone on an empty sheet.
    ''' </summary>
    Public ReadOnly Property UsedRange As Range
        Get
            Dim left As Integer = Integer.MaxValue
            Dim right As Integer = 0
            For r As Integer = sheet.FirstRowNum To sheet.LastRowNum
                Dim row As IRow = sheet.GetRow(r)
                If row IsNot Nothing AndAlso row.FirstCellNum >= 0 Then
                    left = Math.Min(left, row.FirstCellNum)
                    right = Math.Max(right, row.LastCellNum)
                End If
            Next
            If left >= right Then
                Return New Range(sheet, 0, 0, 1, 1)
            End If
            Return New Range(sheet, sheet.FirstRowNum, left, sheet.LastRowNum - sheet.FirstRowNum + 1, right - left)
        End Get
    End Property
End Class

''' <summary>
''' A block of cells; Cells, Rows and Columns count from its top-left cell.
''' </summary>
Public Class Range
    Private ReadOnly sheet As ISheet
    Private ReadOnly row, column, rowCount, columnCount As Integer

    Public Sub New(sheet As ISheet, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
        Me.sheet = sheet
        Me.row = row
        Me.column = column
        Me.rowCount = rowCount
        Me.columnCount = columnCount
    End Sub

    Public ReadOnly Property Cells As Range
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Rows As Range
        Get
            Return New Range(sheet, row, column, rowCount, 1)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return New Range(sheet, row, column, 1, columnCount)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return rowCount * columnCount
        End Get
    End Property

    ''' <summary>
    ''' Gets the cell at the 1-based row and column; setting it writes that cell's value.
    ''' </summary>
    Default Public Property Item(RowIndex As Integer, ColumnIndex As Integer) As Object
        Get
            Return New Range(sheet, row + RowIndex - 1, column + ColumnIndex - 1, 1, 1)
        End Get
        Set(value As Object)
            Dim cellRow As IRow = If(sheet.GetRow(row + RowIndex - 1), sheet.CreateRow(row + RowIndex - 1))
            Dim cell As ICell = If(cellRow.GetCell(column + ColumnIndex - 1), cellRow.CreateCell(column + ColumnIndex - 1))
            cell.SetCellValue(CStr(value))
        End Set
    End Property

    ''' <summary>
    ''' The top-left cell's value: Date, Double, String, Boolean, or Nothing for a blank.
    ''' </summary>
    Public ReadOnly Property Value As Object
        Get
            Dim cellRow As IRow = sheet.GetRow(row)
            Dim cell As ICell = If(cellRow Is Nothing, Nothing, cellRow.GetCell(column))
            If cell Is Nothing Then
                Return Nothing
            End If
            Select Case If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(cell) Then
                        Return cell.DateCellValue
                    End If
                    Return cell.NumericCellValue
                Case CellType.String
                    Return cell.StringCellValue
                Case CellType.Boolean
                    Return cell.BooleanCellValue
            End Select
            Return Nothing
        End Get
    End Property
End Class
