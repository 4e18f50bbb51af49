' Converts between spreadsheet column letters and 1-based column numbers, and lists the worksheet
' names of an Excel file through OLE DB. The column helpers are pure arithmetic on character codes
' and handle at most two letters. GetWorksheetNames picks a provider by file extension and falls
' back to a newer ACE provider if opening fails. It reads the table schema, keeps only sheet
' entries and strips their quoting and trailing "$". The connection is closed in a Finally block.
Option Explicit On
Option Infer Off

Imports ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager
Imports System.Reflection
Imports System.Data.OleDb
Imports System.IO

Public Module ExcelHelperModule

    ''' <summary>
    ''' Accepts one or two letters in either case: "c" gives 3 and "AB" gives 1*26+2 = 28. Any other
    ''' length gives -1, and an exception returns 0 after logging.
    ''' </summary>
    Public Function GetColumnIndex(ByVal columnLetter As String) As Integer
        Dim ColumnIndex As Integer
        Try
            Select Case Len(columnLetter)
                Case 1
                    ' Asc of an uppercase letter minus 64 maps A..Z to 1..26.
                    ColumnIndex = Asc(UCase(columnLetter)) - 64
                Case 2
                    Dim FirstLetter As String
                    Dim FirstNumber As Integer
                    Dim SecondLetter As String
                    Dim SecondNumber As Integer

                    ' Asc returns a number that is stored in a String and converted back with
                    ' CDbl, which Option Strict being off in this file allows.
                    FirstLetter = Asc(columnLetter.Trim.ToUpper.Substring(0, 1))
                    FirstNumber = CDbl(FirstLetter) - 64

                    ' The second letter is the last character of the trimmed text.
                    SecondLetter = Asc(columnLetter.Trim.ToUpper.Substring(columnLetter.Trim.Length - 1, 1))
                    SecondNumber = CDbl(SecondLetter) - 64


                    ' The largest two-letter result is "ZZ" = 26*26+26 = 702.
                    ColumnIndex = (FirstNumber * 26 + SecondNumber)

                Case Else
                    ColumnIndex = -1
            End Select

        Catch ex As Exception
            LogAndShowError("Error getting Column Index : ", ex.Message)
        End Try

        Return ColumnIndex
    End Function

    ''' <summary>
    ''' Inverse of GetColumnIndex for up to two letters: 3 gives "C", and 28 gives Int(28/26)=1
    ''' -&gt; "A" plus 28 Mod 26=2 -&gt; "B", so "AB".
    ''' </summary>
    Public Function GetColumnString(ByVal iColumnIndex As Integer) As String

        Dim sColumnAlphabets As String = String.Empty

        Dim sFirstChar As String
        Dim iFirstCharIndex As Integer
        Dim sSecondChar As String
        Dim iSecondCharIndex As Integer

        Select Case iColumnIndex
            Case Is <= 26
                sColumnAlphabets = Chr(iColumnIndex + 64)
            Case Is > 26
                ' The / operator yields a Double, and Int floors it to the leading letter's
                ' number.
                iFirstCharIndex = Int(iColumnIndex / 26)
                ' Multiples of 26 end in "Z", so the leading letter drops by one: 52 gives 2-1=1
                ' -> "A" and remainder 0 -> "Z", so "AZ".
                If iColumnIndex Mod 26 = 0 Then
                    iFirstCharIndex = iFirstCharIndex - 1
                End If
                sFirstChar = Chr(iFirstCharIndex + 64)

                iSecondCharIndex = iColumnIndex Mod 26
                If iSecondCharIndex = 0 Then
                    sSecondChar = Chr(iSecondCharIndex + 64 + 26)
                Else
                    sSecondChar = Chr(iSecondCharIndex + 64)
                End If

                sColumnAlphabets = sFirstChar & sSecondChar

            Case Else
                sColumnAlphabets = ""
        End Select

        Return sColumnAlphabets

    End Function

    ''' <summary>
    ''' Returns a table with one WorksheetName column. It throws if the file is missing and returns
    ''' the empty table when IsFileOpen reports the file as open.
    ''' </summary>
    Public Function GetWorksheetNames(ByVal excelFile As String) As DataTable
        Dim oleDBConn As OleDbConnection
        Dim dtTable As DataTable
        Dim rowSchemaRow As DataRow
        Dim dtWorksheets As DataTable

        Dim rowWorksheetName As DataRow

        ' The OLE DB Tables schema restrictions are catalog, schema, name and type, so only the
        ' fourth slot is set, which limits results to tables.
        Dim restrictions(3) As String

        restrictions(3) = "TABLE"

        dtWorksheets = New DataTable
        dtWorksheets.Columns.Add("WorksheetName")

        If Not File.Exists(excelFile) Then
            Throw New Common.MagicException(String.Format("Excel File '{0}' doesnot exists. Please check the file path.", excelFile))
        End If

        If Common.ExcelReaderInterop.IsFileOpen(excelFile) Then Return dtWorksheets

        Try
            ' An .xlsx file (case-insensitive check) uses ACE 12 with Excel 12.0 Xml; any other
            ' extension uses Jet 4.0 with Excel 8.0 and IMEX=1. Both use HDR=No.
            oleDBConn = New OleDbConnection(CStr(IIf(excelFile.EndsWith(".xlsx", StringComparison.InvariantCultureIgnoreCase) _
                                                        , String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended properties=""Excel 12.0 Xml;HDR=No""", excelFile) _
                                                        , String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";", excelFile))))
            oleDBConn.Open()

        Catch ex As Exception When TypeOf ex Is OleDbException OrElse TypeOf ex Is InvalidOperationException
            Try
                oleDBConn = New OleDbConnection(String.Format("Provider=Microsoft.ACE.OLEDB.16.0;Data Source={0};Extended properties=""Excel 16.0 Xml;HDR=No""", excelFile))
                oleDBConn.Open()
            Catch exp As Exception When TypeOf exp Is OleDbException OrElse TypeOf exp Is InvalidOperationException
                Throw New Common.MagicException("Invalid excel format(OLEDB Version) or the excel file is password-protected!")
            End Try

        Catch ex As Exception
            Throw New Common.MagicException(ex.Message)

        End Try

        Try
            Try
                dtTable = oleDBConn.GetSchema( _
                         "Tables", restrictions)

                dtWorksheets.Rows.Clear()
                ' Sheet entries end in "$", and names with spaces are wrapped in single quotes, so
                ' the quotes are dropped before the check and entries without "$" are skipped.
                For Each rowSchemaRow In dtTable.Rows
                    If Not rowSchemaRow("TABLE_NAME").ToString().Replace("'", "").EndsWith("$") Then
                    Else
                        rowWorksheetName = dtWorksheets.NewRow
                        ' Trace: "'Bob''s Sheet$'" loses its leading and trailing quotes, then ''
                        ' becomes ', then the final "$" is removed, giving "Bob's Sheet".
                        If rowSchemaRow("TABLE_NAME").ToString().StartsWith("'") Then
                            rowSchemaRow("TABLE_NAME") = rowSchemaRow("TABLE_NAME").ToString().Remove(0, 1)
                        End If
                        If rowSchemaRow("TABLE_NAME").ToString().EndsWith("'") Then
                            rowSchemaRow("TABLE_NAME") = rowSchemaRow("TABLE_NAME").ToString().Remove(rowSchemaRow("TABLE_NAME").ToString().Length - 1, 1)
                        End If
                        rowSchemaRow("TABLE_NAME") = rowSchemaRow("TABLE_NAME").ToString().Replace("''", "'")
                        ' This runs after the quotes are stripped, so the last character here is
                        ' always the "$".
                        rowSchemaRow("TABLE_NAME") = rowSchemaRow("TABLE_NAME").ToString().Remove(rowSchemaRow("TABLE_NAME").ToString().Length - 1, 1)
                        rowWorksheetName("WorksheetName") = rowSchemaRow("TABLE_NAME")
                        dtWorksheets.Rows.Add(rowWorksheetName)
                    End If
                Next

            Catch ex As Exception
                Throw New Exception(String.Format("Error on getting Worksheet Names(GetWorksheetNames) : {0}", ex.Message.ToString))
            End Try

        Finally
            ' Closes the connection on every path once it was opened, including when schema
            ' reading throws.
            If oleDBConn.State = ConnectionState.Open Then
                oleDBConn.Close()
            End If
            oleDBConn = Nothing
        End Try

        Return dtWorksheets

    End Function

End Module
