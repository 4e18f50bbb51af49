' Reads one worksheet of an Excel workbook into a DataTable through Excel interop, with helpers
' for column letters, file locks and OLE DB connection strings. ExcelOpenSpreadsheets switches the
' thread to en-US, starts Excel, opens the workbook and hands it to one of two scanners. Its
' Finally block closes the workbook unsaved, releases the COM objects and restores the culture.
' Both scanners find the sheet by trimmed, case-insensitive name, copy its value array into string
' columns named Column0, Column1 and so on, and drop trailing blank rows. The common-template
' scanner first widens the range to start at A1.
Imports Microsoft.Office.Interop


Imports System.Globalization
Imports System.Threading


Public Class ExcelReaderInterop

    ''' <summary>
    ''' This function will extract a datatable from excel file using Microsoft interop libraries (Microsoft Excel Prerequisite)
    ''' </summary>
    ''' <param name="fileName">The excel filename to open and read data from</param>
    ''' <param name="worksheetName">The worksheet inside the excel file to read </param>
    ''' <returns>A datatable containing the information from the excel file</returns>
    ''' <remarks></remarks>
    Public Shared Function ExcelOpenSpreadsheets(fileName As String, worksheetName As String, Optional FromCommonTemplate As Boolean = False) As DataTable
        Dim appExcel As Excel.Application = Nothing
        Dim wkBook As Excel.Workbook = Nothing
        ' The caller's culture is saved here and restored in Finally, so en-US applies only while
        ' Excel is open, including the CType date-to-string conversions in the scanners.
        Dim culture As System.Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim newCulture As New CultureInfo("en-US")
        Thread.CurrentThread.CurrentCulture = newCulture
        Try

            ' Starts a new Excel instance for this call; the workbook opens with every optional
            ' argument left as Missing, so Excel's defaults apply.
            appExcel = New Excel.ApplicationClass()
            wkBook = appExcel.Workbooks.Open(fileName, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Type.Missing, _
                                            System.Reflection.Missing.Value, _
                                            System.Reflection.Missing.Value)

            ' The workbook is passed on still open; either scanner returns Nothing when no sheet
            ' matches worksheetName.
            If FromCommonTemplate Then
                Return ExcelScanIntenalForCommonTemplate(wkBook, worksheetName)
            Else
                Return ExcelScanIntenal(wkBook, worksheetName)

            End If

        Catch ex As Exception
            ' Failures go back to the caller, but the Finally block still runs first.
            Throw ex
        Finally

            If Not wkBook Is Nothing Then
                ' Closes without saving, then releases the runtime wrapper for the workbook.
                wkBook.Close(False, fileName)
                If System.Runtime.InteropServices.Marshal.IsComObject(wkBook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wkBook)
            End If

            If Not appExcel Is Nothing Then

                If System.Runtime.InteropServices.Marshal.IsComObject(appExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(appExcel)
                appExcel = Nothing

                ' Forcing a collection and waiting for finalizers lets remaining COM wrappers,
                ' such as the Worksheet and Range objects the scanners obtained, be released as
                ' well.
                GC.Collect()
                GC.WaitForPendingFinalizers()

            End If

            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Function


    ''' <summary>
    ''' Sheets are 1-based and tried in order; the first whose trimmed name matches
    ''' case-insensitively is read and returned, and Nothing means no sheet matched.
    ''' </summary>
    Private Shared Function ExcelScanIntenal(ByVal wkBook As Excel.Workbook, _
                                             ByVal worksheetName As String) As DataTable

        Dim y As Integer
        Dim ctWkSheets As Integer = wkBook.Sheets.Count
        For y = 1 To ctWkSheets

            Dim currSheet As Excel.Worksheet = CType(wkBook.Sheets(y), Excel.Worksheet)

            If currSheet.Name.Trim().Equals(worksheetName.Trim(), StringComparison.InvariantCultureIgnoreCase) Then

                ' UsedRange starts at the first used cell, so blank rows and columns above and to
                ' the left of the data are not in this 1-based array.
                Dim wkArr(,) As Object = CType(currSheet.UsedRange.Value(Excel.XlRangeValueDataType.xlRangeValueDefault), Object(,))
                Dim myTable As New DataTable()
                If (Not wkArr Is Nothing) Then


                    Dim iRowCnt, iColCnt As Integer
                    ' The upper bounds are the row and column counts. A 5-row by
                    ' 3-column range gives bounds (1..5, 1..3), which become Column0..Column2 and
                    ' five rows.
                    Dim columnCount As Integer = wkArr.GetUpperBound(1)
                    Dim rowCount As Integer = wkArr.GetUpperBound(0)

                    For iColCnt = 0 To columnCount - 1
                        myTable.Columns.Add("Column" & iColCnt, GetType(String))
                    Next

                    For iRowCnt = 0 To rowCount - 1
                        Dim nr As DataRow = myTable.NewRow()

                        For iColCnt = 0 To columnCount - 1
                            ' The +1 offsets map the 0-based table indexes onto the 1-based array.
                            Dim wkData As Object = wkArr(iRowCnt + 1, iColCnt + 1)
                            ' Blank cells come back as Nothing and leave the field as DBNull.
                            If (Not wkData Is Nothing) Then
                                Dim dttype As Type = wkData.GetType()
                                ' Dates become text through CType, which uses the en-US culture
                                ' set by the caller; other values go straight into the String
                                ' column.
                                If dttype IsNot GetType(DateTime) Then
                                    nr(iColCnt) = wkData
                                Else
                                    nr(iColCnt) = CType(wkData, String)
                                End If
                            End If

                        Next

                        myTable.Rows.Add(nr)
                    Next

                    '--- remove any rows at the end of table that are empty
                    Dim iRowEnd As Integer = myTable.Rows.Count - 1
                    Dim iColEnd As Integer = 0
                    Dim fEmpty As Boolean = False

                    ' Walks up from the last row and removes it while every cell's text is empty
                    ' per IsNothingOrEmptyString; fEmpty turns True at the first non-empty cell
                    ' and ends the walk. Example: with five rows where rows 3 and 4 are blank, it
                    ' removes 4, then 3, and stops at 2. Blank rows between data rows are kept,
                    ' and with no columns every row is removed.
                    While iRowEnd >= 0
                        iColEnd = 0
                        While iColEnd <= myTable.Columns.Count - 1
                            If (Not IsNothingOrEmptyString(myTable.Rows(iRowEnd)(iColEnd).ToString())) Then
                                fEmpty = True
                                Exit While
                            Else
                                fEmpty = False
                            End If
                            iColEnd = iColEnd + 1
                        End While

                        If fEmpty = True Then
                            Exit While
                        End If

                        myTable.Rows.RemoveAt(iRowEnd)
                        iRowEnd = iRowEnd - 1
                    End While

                    Return myTable
                Else 'There is no Data in Sheet
                    ' No array gives an empty table with no columns, which differs from the
                    ' Nothing returned when the sheet is missing.
                    Return myTable
                End If

            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Special Function for importing common template to account for common template empty last row
    ''' </summary>
    ''' <param name="wkBook"></param>
    ''' <param name="worksheetName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ExcelScanIntenalForCommonTemplate(ByVal wkBook As Excel.Workbook, _
                                        ByVal worksheetName As String) As DataTable

        Dim y As Integer
        Dim ctWkSheets As Integer = wkBook.Sheets.Count
        For y = 1 To ctWkSheets

            Dim currSheet As Excel.Worksheet = CType(wkBook.Sheets(y), Excel.Worksheet)

            If currSheet.Name.Trim().Equals(worksheetName.Trim(), StringComparison.InvariantCultureIgnoreCase) Then

                ' Starts from UsedRange. When that has more than one row it is replaced below by a
                ' range anchored at A1, so leading blank rows and columns stay in the table and
                ' Column0 lines up with column A. A single-row used range is read as is.
                Dim xlRange As Excel.Range = currSheet.UsedRange
                'Apply work around
                If currSheet.UsedRange.Rows.Count > 1 Then
                    ' Widens the range to start at A1, which keeps rows above the used area.
                    ' Example: a used range A3:C10 has Row 3 and 8 rows, so the last row is 8+3-1
                    ' = 10 and the range is A1:C10. The end column is found the same way from
                    ' Column and the used column count.
                    xlRange = currSheet.Range("A1", GetColumnString(currSheet.UsedRange.Rows.Columns.Count + currSheet.UsedRange.Column - 1) & (currSheet.UsedRange.Rows.Count + currSheet.UsedRange.Row - 1).ToString())
                End If

                Dim wkArr(,) As Object = CType(xlRange.Value(Excel.XlRangeValueDataType.xlRangeValueDefault), Object(,))
                Dim myTable As New DataTable()
                If Not wkArr Is Nothing Then


                    Dim iRowCnt, iColCnt As Integer
                    Dim columnCount As Integer = wkArr.GetUpperBound(1)
                    Dim rowCount As Integer = wkArr.GetUpperBound(0)

                    For iColCnt = 0 To columnCount - 1
                        myTable.Columns.Add("Column" & iColCnt, GetType(String))
                    Next

                    For iRowCnt = 0 To rowCount - 1
                        Dim nr As DataRow = myTable.NewRow()

                        For iColCnt = 0 To columnCount - 1
                            Dim wkData As Object = wkArr(iRowCnt + 1, iColCnt + 1)
                            If Not wkData Is Nothing Then

                                Dim dttype As Type = wkData.GetType()
                                If dttype IsNot GetType(DateTime) Then
                                    nr(iColCnt) = wkData
                                Else
                                    nr(iColCnt) = CType(wkData, String)
                                End If
                            End If

                        Next

                        myTable.Rows.Add(nr)
                    Next

                    '--- remove any rows at the end of table that are empty
                    Dim iRowEnd As Integer = myTable.Rows.Count - 1
                    Dim iColEnd As Integer = 0
                    Dim iCountColEmpty As Integer = 0
                    Dim fEmpty As Boolean = False

                    ' A row is removed only when iCountColEmpty reaches the column count, meaning
                    ' every cell is empty. The first row with any text ends the walk and keeps it
                    ' and all rows above. Example: with 3 columns, a row of three blanks counts 3
                    ' and is removed, while a row with only its second cell filled sets fEmpty and
                    ' stops.
                    While iRowEnd >= 0
                        iCountColEmpty = 0
                        iColEnd = 0
                        While iColEnd <= myTable.Columns.Count - 1
                            If Not IsNothingOrEmptyString(myTable.Rows(iRowEnd)(iColEnd).ToString()) Then
                                fEmpty = True
                                Exit While
                            Else
                                iCountColEmpty = iCountColEmpty + 1
                            End If
                            iColEnd = iColEnd + 1
                        End While

                        If iCountColEmpty = myTable.Columns.Count AndAlso (Not fEmpty) Then

                            myTable.Rows.RemoveAt(iRowEnd)

                        Else
                            Exit While

                        End If

                        iRowEnd = iRowEnd - 1

                    End While

                    Return myTable
                Else 'There is no Data in Sheet
                    ' As in ExcelScanIntenal, no data gives an empty table and a missing sheet
                    ' gives Nothing.
                    Return myTable

                End If

            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Converts a 1-based column number into its letter name, using Chr(64 + n) for A to Z. Above
    ''' 26 it builds two letters: the first from the quotient by 26 and the second from the
    ''' remainder. A remainder of 0 borrows one from the quotient and becomes Z. Examples: 28 gives
    ''' quotient 1 and remainder 2, so AB; 52 gives quotient 2, reduced to 1, with remainder 0 as Z,
    ''' so AZ. Two letters reach up to 702, ZZ.
    ''' </summary>
    Public Shared Function GetColumnString(ByVal iColumnIndex As Integer) As String
        Dim rtnStr As String = String.Empty

        Select Case iColumnIndex
            Case Is <= 26
                rtnStr = Chr(iColumnIndex + 64)
            Case Is > 26
                Dim iDiv As Integer = CType(Int(iColumnIndex / 26), Integer)
                If iColumnIndex Mod 26 = 0 Then iDiv = iDiv - 1
                Dim firstChar As String = Chr(iDiv + 64)
                Dim iMod As Integer = iColumnIndex Mod 26
                Dim secondChar As String
                If iMod = 0 Then
                    secondChar = Chr(iMod + 64 + 26)
                Else
                    secondChar = Chr(iMod + 64)
                End If

                rtnStr = firstChar & secondChar

            Case Else
                rtnStr = ""
        End Select

        Return rtnStr
    End Function

    ''' <summary>
    ''' Returns False when the file opens for read/write, and the stream is closed at once. An I/O
    ''' failure, such as a lock held by another process, returns True; others are rethrown.
    ''' </summary>
    Public Shared Function IsFileOpen(ByVal FileName As String)
        Dim fs As System.IO.FileStream = Nothing
        Try
            ' Try to open the FileStream.
            fs = System.IO.File.Open(FileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
            Return False
        Catch ex As System.IO.IOException
            Return True
        Finally
            ' fs is Nothing if File.Open generated an exception.
            If Not fs Is Nothing Then
                ' The File.Open method succeeded, so close the FileStream.
                fs.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The value "2007" selects the ACE 12.0 provider with the Excel 12.0 Xml format. Any other
    ''' value, including Nothing, falls to Jet 4.0 with Excel 8.0, where IMEX=1 is added. HDR=No in
    ''' both makes the first sheet row data rather than column names.
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal excelFile As String, ByVal ExcelVersion As String) As String
        Dim constr As String = String.Empty
        Select Case ExcelVersion
            Case "2007"
                constr = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended properties=""Excel 12.0 Xml;HDR=No""", excelFile)
            Case Else
                constr = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";", excelFile)
        End Select
        Return constr
    End Function

    ''' <summary>
    ''' The provider is chosen from the extension alone: a name ending in .xlsx in any letter case
    ''' gets ACE 12.0, and everything else gets Jet 4.0. The file counts as valid only when a
    ''' connection opens; any exception, such as a missing provider, a bad path or an unreadable
    ''' file, returns False.
    ''' </summary>
    Public Shared Function IsValidExcelFile(ByVal excelFile As String) As Boolean
        Try

            Dim constr As String = CType(IIf(excelFile.EndsWith(".xlsx", StringComparison.InvariantCultureIgnoreCase), _
                                    String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended properties=""Excel 12.0 Xml;HDR=No""", excelFile), _
                                    String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";", excelFile)), String)

            Dim myConnection As New OleDb.OleDbConnection(constr)
            myConnection.Open()
            myConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
