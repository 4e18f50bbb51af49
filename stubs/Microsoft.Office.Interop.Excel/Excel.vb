' Stand-in for Microsoft.Office.Interop.Excel (Excel's automation library; Excel itself is not on
' this machine). Workbooks.Open reads the whole .xls/.xlsx file through the NuGet package
' ExcelDataReader; sheets, ranges and cells then give the values Excel would: text as String,
' numbers as Double, dates as DateTime, empty cells as Nothing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ExcelDataReader

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlRangeValueDataType
        xlRangeValueDefault = 10
    End Enum

    Public Class Application

        Private ReadOnly _workbooks As New Workbooks()

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property

        ''' <summary>
        ''' Closes every workbook still open.
        ''' </summary>
        Public Sub Quit()
            _workbooks.CloseAll()
        End Sub

    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks

        Private ReadOnly _open As New List(Of Workbook)

        ''' <summary>
        ''' Reads every sheet of the file at once; the file is not kept open. Only Filename is used.
        ''' </summary>
        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing,
                             Optional ByVal Format As Object = Nothing, Optional ByVal Password As Object = Nothing, Optional ByVal WriteResPassword As Object = Nothing,
                             Optional ByVal IgnoreReadOnlyRecommended As Object = Nothing, Optional ByVal Origin As Object = Nothing, Optional ByVal Delimiter As Object = Nothing,
                             Optional ByVal Editable As Object = Nothing, Optional ByVal Notify As Object = Nothing, Optional ByVal Converter As Object = Nothing,
                             Optional ByVal AddToMru As Object = Nothing, Optional ByVal Local As Object = Nothing, Optional ByVal CorruptLoad As Object = Nothing) As Workbook
            Dim book As New Workbook(Me, Path.GetFullPath(Filename))
            _open.Add(book)
            Return book
        End Function

        Friend Sub Remove(ByVal book As Workbook)
            _open.Remove(book)
        End Sub

        Friend Sub CloseAll()
            _open.Clear()
        End Sub

    End Class

    Public Class Workbook

        Private ReadOnly _owner As Workbooks
        Private ReadOnly _sheets As New Sheets()

        Friend Sub New(ByVal owner As Workbooks, ByVal fileName As String)
            _owner = owner
            ' A missing or unreadable file throws the .NET exception from FileStream or
            ' ExcelDataReader here, where Excel's Open raises a COMException.
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Do
                        Dim rows As New List(Of Object())
                        While reader.Read()
                            Dim values(reader.FieldCount - 1) As Object
                            For i As Integer = 0 To reader.FieldCount - 1
                                values(i) = reader.GetValue(i)
                            Next
                            rows.Add(values)
                        End While
                        _sheets.Add(New Worksheet(reader.Name, rows))
                    Loop While reader.NextResult()
                End Using
            End Using
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        ''' <summary>
        ''' Closes the workbook; nothing is ever saved.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing, Optional ByVal RouteWorkbook As Object = Nothing)
            _owner.Remove(Me)
        End Sub

    End Class

    Public Class Sheets

        Private ReadOnly _list As New List(Of Worksheet)

        Friend Sub Add(ByVal sheet As Worksheet)
            _list.Add(sheet)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>
        ''' A sheet by its 1-based position or by its name (case-insensitive).
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    For Each sheet As Worksheet In _list
                        If String.Equals(sheet.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return sheet
                    Next
                Else
                    Dim position As Integer = Convert.ToInt32(Index)
                    If position >= 1 AndAlso position <= _list.Count Then Return _list(position - 1)
                End If
                Throw New COMException("Invalid index.", &H8002000B)
            End Get
        End Property

    End Class

    Public Class Worksheet

        ' The sheet's cells from A1, 0-based: _cells(row)(column).
        Private ReadOnly _cells As List(Of Object())

        Friend Sub New(ByVal name As String, ByVal cells As List(Of Object()))
            Me.Name = name
            _cells = cells
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>
        ''' The 1-based value of one cell, Nothing when empty.
        ''' </summary>
        Friend Function CellValue(ByVal row As Integer, ByVal column As Integer) As Object
            If row < 1 OrElse row > _cells.Count Then Return Nothing
            Dim values As Object() = _cells(row - 1)
            If column < 1 OrElse column > values.Length Then Return Nothing
            Dim value As Object = values(column - 1)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Return value
        End Function

        ''' <summary>
        ''' The smallest block holding every non-empty cell; A1 alone for an empty sheet.
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim firstRow As Integer = 0, lastRow As Integer = 0, firstCol As Integer = 0, lastCol As Integer = 0
                For r As Integer = 0 To _cells.Count - 1
                    For c As Integer = 0 To _cells(r).Length - 1
                        Dim value As Object = _cells(r)(c)
                        ' Only cells holding a value count here; Excel's UsedRange also takes in
                        ' empty cells that carry formatting, so it can be larger.
                        If value Is Nothing OrElse TypeOf value Is DBNull Then Continue For
                        If firstRow = 0 OrElse r + 1 < firstRow Then firstRow = r + 1
                        If r + 1 > lastRow Then lastRow = r + 1
                        If firstCol = 0 OrElse c + 1 < firstCol Then firstCol = c + 1
                        If c + 1 > lastCol Then lastCol = c + 1
                    Next
                Next
                If firstRow = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, firstRow, firstCol, lastRow, lastCol)
            End Get
        End Property

        ''' <summary>
        ''' Every cell of the sheet; Cells(row, column) gives one.
        ''' </summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Global.Microsoft.Office.Interop.Excel.Range(Me, 1, 1, Global.Microsoft.Office.Interop.Excel.Range.MaxRows, Global.Microsoft.Office.Interop.Excel.Range.MaxColumns)
            End Get
        End Property

        ''' <summary>
        ''' The block between two A1-style addresses (or one address such as "A1:C10").
        ''' </summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                ' Cell1 and Cell2 must be address strings here; Excel also takes Range objects, as
                ' in Range(Cells(1, 1), Cells(3, 3)), which CStr cannot convert.
                Dim first As Range = ParseAddress(CStr(Cell1))
                If Cell2 Is Nothing Then Return first
                Dim last As Range = ParseAddress(CStr(Cell2))
                Return New Range(Me, Math.Min(first.Row, last.Row), Math.Min(first.Column, last.Column),
                                 Math.Max(first.LastRow, last.LastRow), Math.Max(first.LastColumn, last.LastColumn))
            End Get
        End Property

        Private Function ParseAddress(ByVal address As String) As Range
            Dim parts As String() = address.Replace("$", "").Split(":"c)
            Dim r1 As Integer, c1 As Integer
            ParseCell(parts(0), r1, c1)
            If parts.Length = 1 Then Return New Range(Me, r1, c1, r1, c1)
            Dim r2 As Integer, c2 As Integer
            ParseCell(parts(1), r2, c2)
            Return New Range(Me, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        Private Shared Sub ParseCell(ByVal cell As String, ByRef row As Integer, ByRef column As Integer)
            Dim text As String = cell.Trim().ToUpperInvariant()
            Dim i As Integer = 0
            column = 0
            While i < text.Length AndAlso Char.IsLetter(text(i))
                column = column * 26 + (AscW(text(i)) - AscW("A"c) + 1)
                i += 1
            End While
            ' Only cell addresses such as "B2" parse; whole columns or rows such as "A:A" or "3:5"
            ' and defined names, which Excel accepts, throw here.
            If column = 0 OrElse i = text.Length OrElse Not Integer.TryParse(text.Substring(i), row) OrElse row < 1 Then
                Throw New COMException("Exception from HRESULT: 0x800A03EC", &H800A03EC)
            End If
        End Sub

    End Class

    Public Class Range

        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384

        Private ReadOnly _sheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet, ByVal firstRow As Integer, ByVal firstColumn As Integer, ByVal lastRow As Integer, ByVal lastColumn As Integer)
            _sheet = sheet
            Me.Row = firstRow
            Me.Column = firstColumn
            Me.LastRow = lastRow
            Me.LastColumn = lastColumn
        End Sub

        ''' <summary>First row number of the range (1-based).</summary>
        Public ReadOnly Property Row As Integer
        ''' <summary>First column number of the range (1-based).</summary>
        Public ReadOnly Property Column As Integer
        Friend ReadOnly Property LastRow As Integer
        Friend ReadOnly Property LastColumn As Integer

        ''' <summary>The same range, counted by rows.</summary>
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(_sheet, Row, Column, LastRow, LastColumn) With {._countBy = 1}
            End Get
        End Property

        ''' <summary>The same range, counted by columns.</summary>
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(_sheet, Row, Column, LastRow, LastColumn) With {._countBy = 2}
            End Get
        End Property

        ' 0: cells, 1: rows, 2: columns (what Count counts).
        Private _countBy As Integer

        Public ReadOnly Property Count As Integer
            Get
                Select Case _countBy
                    Case 1
                        Return LastRow - Row + 1
                    Case 2
                        Return LastColumn - Column + 1
                    Case Else
                        Return (LastRow - Row + 1) * (LastColumn - Column + 1)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' The cell at row and column counted from the range's top left corner (1-based).
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Dim r As Integer = Convert.ToInt32(RowIndex)
                ' With one index this picks that row in column 1 and always returns one cell;
                ' Excel counts across then down (Range("A1:C3").Item(2) is B1) and gives a whole
                ' row or column from Rows or Columns.
                Dim c As Integer = If(ColumnIndex Is Nothing, 1, Convert.ToInt32(ColumnIndex))
                Return New Range(_sheet, Row + r - 1, Column + c - 1, Row + r - 1, Column + c - 1)
            End Get
        End Property

        ''' <summary>
        ''' One cell's value, or a 1-based Object(row, column) array for a block. Dates stay DateTime.
        ''' </summary>
        Public ReadOnly Property Value(Optional ByVal RangeValueDataType As Object = Nothing) As Object
            Get
                ' RangeValueDataType is ignored, so every type gives the plain values; in Excel
                ' other types, such as xlRangeValueXMLSpreadsheet, give the range as XML text.
                Return GetValues()
            End Get
        End Property

        Private Function GetValues() As Object
            If Row = LastRow AndAlso Column = LastColumn Then
                Return ToExcelValue(_sheet.CellValue(Row, Column))
            End If
            Dim values(,) As Object = DirectCast(Array.CreateInstance(GetType(Object), New Integer() {LastRow - Row + 1, LastColumn - Column + 1}, New Integer() {1, 1}), Object(,))
            For r As Integer = Row To LastRow
                For c As Integer = Column To LastColumn
                    values(r - Row + 1, c - Column + 1) = ToExcelValue(_sheet.CellValue(r, c))
                Next
            Next
            Return values
        End Function

        ' Excel keeps numbers as Double; a time is a date.
        Private Shared Function ToExcelValue(ByVal value As Object) As Object
            If value Is Nothing Then Return Nothing
            If TypeOf value Is TimeSpan Then
                Return DateTime.FromOADate(DirectCast(value, TimeSpan).TotalDays)
            End If
            If TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse
               TypeOf value Is Single OrElse TypeOf value Is Decimal OrElse TypeOf value Is Byte Then
                ' Excel's Value gives Decimal for currency-formatted cells; here every number,
                ' Decimal included, becomes Double.
                Return Convert.ToDouble(value)
            End If
            Return value
        End Function

    End Class

End Namespace
