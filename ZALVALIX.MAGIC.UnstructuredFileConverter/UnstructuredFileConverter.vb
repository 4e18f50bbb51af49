Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports ZALVALIX.MAGIC.Common
Imports System.Threading
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.OleDb

''' <summary>
''' The public read/write properties below are what SaveToFile's XmlSerializer writes, and every
''' conversion reloads them from the definition file before they are used.
''' </summary>
<Serializable()> Public Class UnstructuredFileConverter

#Region "Private Members"

    ''' <summary>
    ''' Backing fields for the eight definition settings. ReadXml, WriteXml and Clone all handle
    ''' them in this same order, so a new setting has to be added to all three as well as to the
    ''' properties.
    ''' </summary>
    Private _curCreatedDate As String
    Private _curDefinitionFile As String
    Private _curDefinitionDesc As String
    Private _curSourceFileType As String
    Private _curSourceFile As String
    ''' <summary>
    ''' For text sources this holds a brace token such as {tab}, {,} or {;} that GetDelimiterCode
    ''' decodes. For Excel sources ReadWorkSheet2 reads it as the worksheet name instead, and the
    ''' delimited converter ignores it and splits on tab.
    ''' </summary>
    Private _curDelimiter As String
    ''' <summary>
    ''' A brace token decoded by GetTextQualifierCode; {none} means fields are not wrapped in a
    ''' qualifier.
    ''' </summary>
    Private _curTextQualifier As String
    ''' <summary>
    ''' Read only by DelimitedAndExcelFileConverter, where the exact value N skips the first source
    ''' line and any other value keeps it. The fixed-width converter does not look at it.
    ''' </summary>
    Private _curImportFirstLine As String
    ''' <summary>
    ''' Identifiers are matched against source lines and columns refer to them by IDNo.
    ''' ReadDefinationFile turns both collections into DataTables before each conversion.
    ''' </summary>
    Private _IdentifierCollection As IdentifierCollection
    Private _ColumnCollection As ColumnCollection

#End Region

#Region "Construct Methods"

    ''' <summary>
    ''' Starts with empty collections so that ReadXml and the serializer have objects to fill;
    ''' LoadFromFile later replaces them with the loaded definition's collections through Clone.
    ''' </summary>
    Public Sub New()
        Me._IdentifierCollection = New IdentifierCollection
        Me._ColumnCollection = New ColumnCollection
    End Sub

#End Region

#Region "Public Properties"

    Public Property CreatedDate() As String
        Get
            Return Me._curCreatedDate
        End Get

        Set(ByVal Value As String)

            Me._curCreatedDate = Value
        End Set
    End Property

    Public Property DefinitionFile() As String
        Get
            Return Me._curDefinitionFile
        End Get
        Set(ByVal Value As String)

            Me._curDefinitionFile = Value
        End Set
    End Property

    Public Property DefinitionDesc() As String
        Get
            Return Me._curDefinitionDesc
        End Get
        Set(ByVal Value As String)

            Me._curDefinitionDesc = Value
        End Set
    End Property

    ''' <summary>
    ''' FileConverter branches on this value: F for fixed width, D for delimited text, E for Excel.
    ''' Any other value leaves the result with its header columns and no rows.
    ''' </summary>
    Public Property SourceFileType() As String
        Get
            Return Me._curSourceFileType
        End Get
        Set(ByVal Value As String)

            Me._curSourceFileType = Value
        End Set
    End Property

    Public Property SourceFile() As String
        Get
            Return Me._curSourceFile
        End Get
        Set(ByVal Value As String)

            Me._curSourceFile = Value
        End Set
    End Property

    Public Property Delimiter() As String
        Get
            Return Me._curDelimiter
        End Get
        Set(ByVal Value As String)

            Me._curDelimiter = Value
        End Set
    End Property

    Public Property TextQualifier() As String
        Get
            Return Me._curTextQualifier
        End Get
        Set(ByVal Value As String)

            Me._curTextQualifier = Value
        End Set
    End Property

    Public Property ImportFirstLine() As String
        Get
            Return Me._curImportFirstLine
        End Get
        Set(ByVal Value As String)

            Me._curImportFirstLine = Value
        End Set
    End Property

    Public Property IdentifierCollection() As IdentifierCollection
        Get
            Return Me._IdentifierCollection
        End Get
        Set(ByVal Value As IdentifierCollection)

            Me._IdentifierCollection = Value
        End Set
    End Property

    Public Property ColumnCollection() As ColumnCollection
        Get
            Return Me._ColumnCollection
        End Get
        Set(ByVal Value As ColumnCollection)

            Me._ColumnCollection = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Reads an element of the form &lt;elementName&gt;text&lt;/elementName&gt;, returns the text
    ''' and consumes the end tag. ReadStartElement throws XmlException when the reader is not on
    ''' that element. When no text node follows the start tag, as for an empty element, it returns
    ''' Nothing, so a missing setting becomes Nothing rather than an empty string.
    ''' </summary>
    Protected Function ReadXMLElement(ByVal reader As XmlReader, ByVal elementName As String) As String
        Dim strValue As String

        reader.ReadStartElement(elementName)
        If reader.HasValue Then

            strValue = reader.ReadContentAsString()
            reader.ReadEndElement()
            Return strValue
        Else

            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The value is written as element text, and XmlWriter escapes characters such as &lt; and
    ''' &amp;, so the text reads back unchanged through ReadXMLElement.
    ''' </summary>
    Protected Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, ByVal elementName As String, ByVal value As String)

        writer.WriteStartElement(elementName)
        writer.WriteString(value)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the reader on a wrapper element: consumes its start tag, the eight setting elements
    ''' in exactly the order WriteXml writes them, the two collections, then the wrapper's end tag.
    ''' Any exception stops reading and is discarded, so settings read before the failure keep their
    ''' new values and the rest keep their old ones.
    ''' </summary>
    Protected Sub ReadXml(ByVal reader As XmlReader)

        Try

            reader.ReadStartElement()
            Me.CreatedDate = ReadXMLElement(reader, "CreatedDate")
            Me.DefinitionFile = ReadXMLElement(reader, "DefinitionFile")
            Me.DefinitionDesc = ReadXMLElement(reader, "DefinitionDesc")
            Me.SourceFileType = ReadXMLElement(reader, "SourceFileType")
            Me.SourceFile = ReadXMLElement(reader, "SourceFile")
            Me.Delimiter = ReadXMLElement(reader, "Delimiter")
            Me.TextQualifier = ReadXMLElement(reader, "TextQualifier")
            Me.ImportFirstLine = ReadXMLElement(reader, "ImportFirstLine")
            ' The collections parse their own XML after the settings; their order here has to
            ' match WriteXml.
            Me.IdentifierCollection.ReadXml(reader)
            Me.ColumnCollection.ReadXml(reader)

            reader.ReadEndElement()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the settings and collections without an enclosing element, so the wrapper element
    ''' that ReadXml consumes first has to be written by whoever calls this.
    ''' </summary>
    Protected Sub WriteXml(ByVal writer As System.Xml.XmlWriter)

        WriteXmlElement(writer, "CreatedDate", Me.CreatedDate)
        WriteXmlElement(writer, "DefinitionFile", Me.DefinitionFile)
        WriteXmlElement(writer, "DefinitionDesc", Me.DefinitionDesc)
        WriteXmlElement(writer, "SourceFileType", Me.SourceFileType)
        WriteXmlElement(writer, "SourceFile", Me.SourceFile)
        WriteXmlElement(writer, "Delimiter", Me.Delimiter)
        WriteXmlElement(writer, "TextQualifier", Me.TextQualifier)
        WriteXmlElement(writer, "ImportFirstLine", Me.ImportFirstLine)

        Me.IdentifierCollection.WriteXml(writer)
        Me.ColumnCollection.WriteXml(writer)
    End Sub

    Public Sub ApplyEdit()
        'Stub
    End Sub

    Public Sub BeginEdit()
        'Stub
    End Sub

    ''' <summary>
    ''' Clears errlog and returns FileConverter's table. The table is returned even when errors were
    ''' logged, so callers have to check errlog to tell an error-free result from a partial one.
    ''' </summary>
    Public Function Preview(ByVal dfilename As String, ByVal sourcefilename As String, ByRef errlog As String) As DataTable
        errlog = ""
        Preview = FileConverter(dfilename, sourcefilename, errlog)
    End Function

    ''' <summary>
    ''' Converts and exports in one call. It returns True only when FileConverter logged nothing;
    ''' then it writes the output file and records the user, source, target and row count through
    ''' HelperModule.Log_ConvertSourceFile. Any logged text, even a single non-numeric warning,
    ''' returns False without creating the output file. The definition file is loaded twice on the
    ''' way, once by FileConverter and once by OutputfileCreation.
    ''' </summary>
    Public Function UnstructuredFileConverter(ByVal user As String, ByVal dfilename As String, ByVal sourcefilename As String, _
                               ByVal outputfilepath As String, ByVal fileformat As String, _
                               ByVal delimitertext As String, ByVal txtqualifier As String) As Boolean
        Dim dtable As New DataTable
        Dim errortext As String
        UnstructuredFileConverter = False
        errortext = ""
        dtable = FileConverter(dfilename, sourcefilename, errortext)
        ' Every error path below FileConverter leaves text in errortext, so this test alone
        ' decides whether output is written.
        If errortext = "" Then
            OutputfileCreation(dfilename, dtable, outputfilepath, fileformat, delimitertext, txtqualifier)

            UnstructuredFileConverter = True
            ' The row count is passed as text, and the last argument is Nothing.
            HelperModule.Log_ConvertSourceFile(user, sourcefilename,
                                outputfilepath, dtable.Rows.Count.ToString, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Writes the converted table to filepath. fileformat D gives delimited text and E gives an
    ''' HTML table; any other value writes nothing. The header row comes from the definition's
    ''' distinct column names, which FileConverter also used to create convertedDataTable's columns
    ''' after Line No, so header cells and data cells line up.
    ''' </summary>
    Private Sub OutputfileCreation(ByVal dfilename As String, ByVal convertedDataTable As DataTable, _
                                   ByVal filepath As String, ByVal fileformat As String, _
                                   ByVal delimitertext As String, ByVal txtqualifier As String)

        Dim fs As System.IO.FileStream
        Dim sw As System.IO.StreamWriter
        Dim str As String = ""

        Dim output As New StringBuilder()

        Dim xmlCol As New DataTable
        Dim xmlId As New DataTable

        Dim xmlColDataTable As New DataTable
        Dim dupcolname As Boolean = False

        ' Reloads the definition only to get xmlCol, the distinct column names in definition
        ' order; the identifier and full column tables it also fills are not used here.
        ReadDefinationFile(dfilename, xmlId, xmlCol, xmlColDataTable, dupcolname)

        Select Case fileformat
            Case "D"

                ' FileMode.Create truncates any existing file at filepath.
                fs = New IO.FileStream(filepath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                sw = New System.IO.StreamWriter(fs)

                str = ""
                For Each dr As DataRow In xmlCol.Rows

                    ' Qualifier tokens: {"} and {'} wrap the value and double any embedded
                    ' qualifier, {none} writes it bare, and any other string is used literally as
                    ' the qualifier. For example, He said "hi" with {"} becomes "He said ""hi""",
                    ' which SplitString turns back into the original text.
                    Select Case txtqualifier
                        Case "{""}"
                            str = str & """" & dr.Item("ColName").ToString.Replace("""", """""") & """"
                        Case "{'}"
                            str = str & "'" & dr.Item("ColName").ToString.Replace("'", "''") & "'"
                        Case "{none}"
                            str = str & dr.Item("ColName").ToString
                        Case Else
                            str = str & txtqualifier & dr.Item("ColName").ToString.Replace(txtqualifier, txtqualifier + txtqualifier) & txtqualifier
                    End Select
                    ' The delimiter is appended after every field, including the last, so with {,}
                    ' and columns A and B the line reads A,B, with a trailing comma. {new line}
                    ' appends a bare LF, putting each field on its own physical line, and an
                    ' unrecognised token is written literally, braces included.
                    Select Case delimitertext
                        Case "{tab}"
                            str = str + vbTab
                        Case "{space}"
                            str = str + " "
                        Case "{new line}"
                            str = str + vbLf
                        Case "{,}"
                            str = str + ","
                        Case "{none}"
                            str = str
                        Case Else
                            str = str + delimitertext
                    End Select
                Next

                ' WriteLine ends each record with the environment newline, separate from any
                ' delimiter appended above.
                sw.WriteLine(str)
                For i As Integer = 0 To convertedDataTable.Rows.Count - 1
                    str = ""
                    ' Starts at 1 because column 0 is Line No, which FileConverter adds and the
                    ' header row does not name.
                    For j As Integer = 1 To convertedDataTable.Columns.Count - 1
                        Select Case txtqualifier
                            Case "{""}"
                                str = str & """" & convertedDataTable.Rows(i)(j).ToString.Replace("""", """""") & """"
                            Case "{'}"
                                str = str & "'" & convertedDataTable.Rows(i)(j).ToString.Replace("'", "''") & "'"
                            Case "{none}"
                                str = str & convertedDataTable.Rows(i)(j).ToString
                            Case Else
                                str = str & txtqualifier & convertedDataTable.Rows(i)(j).ToString.Replace(txtqualifier, txtqualifier + txtqualifier) & txtqualifier
                        End Select

                        Select Case delimitertext
                            Case "{tab}"
                                str = str + vbTab
                            Case "{space}"
                                str = str + " "
                            Case "{new line}"
                                str = str + vbLf
                            Case "{,}"
                                str = str + ","
                            Case "{none}"
                                str = str
                            Case Else
                                str = str + delimitertext
                        End Select
                    Next
                    sw.WriteLine(str)
                Next

                ' Closing the StreamWriter also closes the FileStream underneath it.
                sw.Flush()
                sw.Close()
            ' Builds a one-table HTML document in memory. Each value is wrapped in the qualifier
            ' and followed by the delimiter as in the D format, but here embedded qualifiers are
            ' not doubled and the text goes into the cell as it is.
            Case "E"
                output.Append("<html>")
                output.Append("<head>")
                output.Append("<title>")
                output.Append("Export To Excel")
                output.Append("</title>")
                output.Append("</head>")
                output.Append("<body>")
                output.Append("<table cellpadding='5' cellspacing='0'>")
                output.Append("<tr align='left' valign='top'>")
                ' One header cell per distinct column name; str is reset for each cell.
                For Each dr As DataRow In xmlCol.Rows
                    str = ""
                    Select Case txtqualifier
                        Case "{""}"
                            str = str & """" & dr.Item("ColName").ToString & """"
                        Case "{'}"
                            str = str & "'" & dr.Item("ColName").ToString & "'"
                        Case "{none}"
                            str = str & dr.Item("ColName").ToString
                        Case Else
                            str = str & txtqualifier & dr.Item("ColName").ToString & txtqualifier
                    End Select
                    Select Case delimitertext
                        Case "{tab}"
                            str = str + vbTab
                        Case "{space}"
                            str = str + " "
                        Case "{new line}"
                            str = str + vbLf
                        Case "{,}"
                            str = str + ","
                        Case "{none}"
                            str = str
                        Case Else
                            str = str + delimitertext
                    End Select
                    output.Append("<td align='left' valign='top'>")
                    output.Append(str)
                    output.Append("</td>")
                Next
                output.Append("</tr>")
                ' One table row per converted row, again skipping the Line No column.
                For i As Integer = 0 To convertedDataTable.Rows.Count - 1
                    str = ""
                    output.Append("<tr align='left' valign='top'>")
                    For j As Integer = 1 To convertedDataTable.Columns.Count - 1
                        str = ""
                        Select Case txtqualifier
                            Case "{""}"
                                str = str & """" & (convertedDataTable.Rows(i)(j).ToString) & """"
                            Case "{'}"
                                str = str & "'" & (convertedDataTable.Rows(i)(j).ToString) & "'"
                            Case "{none}"
                                str = str & (convertedDataTable.Rows(i)(j).ToString)
                            Case Else
                                str = str & txtqualifier & (convertedDataTable.Rows(i)(j).ToString) & txtqualifier
                        End Select

                        Select Case delimitertext
                            Case "{tab}"
                                str = str + vbTab
                            Case "{space}"
                                str = str + " "
                            Case "{new line}"
                                str = str + vbLf
                            Case "{,}"
                                str = str + ","
                            Case "{none}"
                                str = str
                            Case Else
                                str = str + delimitertext
                        End Select

                        output.Append("<td align='left' valign='top'>")
                        output.Append(str)
                        output.Append("</td>")
                    Next
                    output.Append("</tr>")
                Next
                output.Append("</table>")
                output.Append("</body>")
                output.Append("</html>")

                ' The document is written in a single WriteLine after it is fully built, so a
                ' failure while building leaves the target file untouched.
                fs = New IO.FileStream(filepath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                sw = New System.IO.StreamWriter(fs)
                sw.WriteLine(output.ToString)
                sw.Flush()
                sw.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Produces the converted table for dfilename and sourcefilename. It reads the source text,
    ''' loads the definition (which also refreshes this object's settings), creates a Line No column
    ''' plus one column per distinct defined name, and lets the converter for SourceFileType fill
    ''' the rows. Errors are appended to errlog; when no column is defined it returns an empty table
    ''' without columns.
    ''' </summary>
    Private Function FileConverter(ByVal dfilename As String, ByVal sourcefilename As String, ByRef errlog As String) As DataTable

        ' The RichTextBox serves only as a line splitter: the converters read its Lines array and
        ' it is never shown.
        Dim textfile As New RichTextBox
        ' The encoding chosen by HelperModule.GetFileEncoding is used for this read and again in
        ' ReadSourceFile.
        Dim fileEncoding As Encoding = HelperModule.GetFileEncoding(sourcefilename)
        Dim Reader As StreamReader = New StreamReader(sourcefilename, fileEncoding)
        textfile.Text = Reader.ReadToEnd()
        Reader.Close()
        Reader.Dispose()
        textfile.Font = New Font("Courier New", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

        Dim xmlCol As New DataTable
        Dim xmlId As New DataTable
        Dim xmlColDataTable As New DataTable
        Dim xmlDataTable As New DataTable

        Dim sourceType As String = ""
        Dim errlogtxt As String = ""
        Dim dupcolname As Boolean = False

        ' This call loads the definition into this object, so SourceFileType has to be read after
        ' it. xmlCol gets the distinct column names and xmlColDataTable the full column definitions.
        ReadDefinationFile(dfilename, xmlId, xmlCol, xmlColDataTable, dupcolname)

        xmlDataTable = New DataTable

        ' A definition without columns returns an empty table and an error message, so UnstructuredFileConverter
        ' writes nothing.
        If xmlCol.Rows.Count = 0 Then
            errlog = "No column is defined." & vbNewLine
            Return xmlDataTable
        End If

        ' Column 0 receives the 1-based output row number set by the converters. Names come from
        ' xmlCol, so a name defined twice appears once; a defined column literally named Line No
        ' would make this Add throw DuplicateNameException.
        xmlDataTable.Columns.Add("Line No")
        For Each dr As DataRow In xmlCol.Rows
            xmlDataTable.Columns.Add(dr.Item("ColName"))
        Next

        ' Read only now because ReadDefinationFile has just reloaded it from the definition file.
        sourceType = Me.SourceFileType
        Select Case sourceType
            Case "F"
                ' Fixed-width and delimited sources are read a second time through ReadSourceFile,
                ' which collapses CR CR LF sequences and replaces the text loaded above.
                ReadSourceFile(sourcefilename, textfile)
                FixedWidthFileConverter(textfile, xmlId, xmlColDataTable, xmlDataTable, errlog, dupcolname)
            Case "D"
                ReadSourceFile(sourcefilename, textfile)
                Dim tmpexcelDataTable As DataTable = Nothing
                ' There is no worksheet table for delimited text; the converter reads the text box
                ' lines instead.
                DelimitedAndExcelFileConverter(textfile, tmpexcelDataTable, xmlId, xmlColDataTable, xmlDataTable, errlog)
            Case "E"
                ' ReadWorkSheet2 returns Nothing when the workbook cannot be opened, after adding
                ' a message to errlogtxt; the result then has columns but no rows.
                Dim tmpexcelDataTable As DataTable = ReadWorkSheet2(sourcefilename, errlogtxt)
                errlog = errlog & errlogtxt
                ' The delimited converter picks its Excel branch from SourceFileType and does not
                ' touch the text box in that case.
                textfile = Nothing
                If tmpexcelDataTable IsNot Nothing Then
                    DelimitedAndExcelFileConverter(textfile, tmpexcelDataTable, xmlId, xmlColDataTable, xmlDataTable, errlog)
                End If
        End Select


        FileConverter = xmlDataTable

    End Function

    ''' <summary>
    ''' Reads one worksheet through Excel automation into a DataTable of text columns Field1 to
    ''' FieldN, one DataRow per used row. The worksheet name comes from the Delimiter property. The
    ''' thread culture is set to en-US for the duration and restored in Finally, so numbers and
    ''' dates read from cells turn into text the en-US way whatever the user's settings.
    ''' </summary>
    Private Function ReadWorkSheet2(ByVal sourcefilename As String, ByRef errlog As String) As DataTable

        Dim excelDataTable As New DataTable

        Dim xLApp As Excel.Application
        Dim xLWkb As Excel.Workbook
        Dim xLSht As Excel.Worksheet   'xLSht Is Worksheet as object
        Dim X As Int32
        Dim xLRow As Int32  'Row is defined as an INTEGER because otherwise caused compile warnings
        Dim xLCol As Int32  'Same as above
        Dim xLRng As Excel.Range
        Dim rowdata() As String
        Dim myWorkSheet As String = ""

        ' Store the Current Culture
        Dim userCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

        'Set the culture to "en-US".
        Dim englishCulture As New CultureInfo("en-US")
        Thread.CurrentThread.CurrentCulture = englishCulture

        Try
            Try
                ' For Excel sources the definition keeps the sheet name in Delimiter; a name that
                ' no sheet has makes the Worksheets lookup below throw.
                myWorkSheet = Me.Delimiter
            Catch ex As Exception
                errlog = errlog & ex.Message.ToString & vbNewLine
                MessageBox.Show(ex.Message.ToString)
            End Try

            ' Starts a new Excel instance through COM; the Quit call after reading ends it on the
            ' normal path.
            xLApp = New Excel.Application

            Try
                ' A file Excel cannot open is reported as Invalid source file. and Nothing is
                ' returned, so FileConverter skips conversion.
                xLWkb = xLApp.Workbooks.Open(sourcefilename)
            Catch exc As Exception
                errlog = errlog & "Invalid source file." & vbNewLine
                excelDataTable = Nothing
                Return excelDataTable
            End Try

            Dim xWktCount As Integer
            xWktCount = xLWkb.Worksheets.Count

            xLWkb = xLApp.Workbooks.Open(sourcefilename)
            ' Worksheets is indexed by sheet name; an unknown name throws, and the outer Catch
            ' rethrows it as a plain Exception with the same message.
            xLSht = xLWkb.Worksheets(myWorkSheet)

            X = X + 1
            ' Row and column counts come from the sheet's UsedRange; a sheet with one used cell
            ' gives 1 and 1.
            xLRow = xLSht.UsedRange.Rows.Count ' Get row and column count
            xLCol = xLSht.UsedRange.Columns.Count
            ' One buffer is reused for every row. Rows.Add with an array copies the values into a
            ' new DataRow, so overwriting the buffer for the next row does not change rows already
            ' added.
            ReDim rowdata(xLCol - 1)
            For k As Integer = 0 To xLCol - 1
                ' Generic names are enough because the converter only uses column positions,
                ' joining each row with tabs.
                excelDataTable.Columns.Add("Field" + (k + 1).ToString)
            Next


            ' Excel's Cells is 1-based in both directions, and every cell is fetched with its own
            ' COM call.
            For Row As Integer = 1 To xLRow
                For Col As Integer = 1 To xLCol
                    xLRng = CType(xLSht.Cells(Row, Col), Excel.Range)
                    ' Value is Nothing for an empty cell, which reads as an empty string later;
                    ' numbers and dates are turned into text under the en-US culture set above.
                    rowdata(Col - 1) = xLRng.Value
                Next
                excelDataTable.Rows.Add(rowdata)
            Next

            ' Quit and clean up
            xLWkb.Close()
            xLApp.Quit()

            Return excelDataTable

        Catch ex As Exception
            ' Any Excel or COM failure is rethrown as a plain Exception carrying only the message;
            ' the Finally still restores the caller's culture.
            Throw New Exception(ex.Message)
        Finally
            Thread.CurrentThread.CurrentCulture = userCulture
        End Try

    End Function

    Private Function ReadWorkSheet3(ByVal sourcefilename As String, ByRef errlog As String) As DataTable
        Dim excelDataTable As New DataTable

        Try
            Dim myWorkSheet As String = Me.Delimiter
        Catch ex As Exception
            errlog = errlog & ex.Message.ToString & vbNewLine
            MessageBox.Show(ex.Message.ToString)
        End Try

        Dim connStr As String
        connStr = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";", sourcefilename)
        Dim conn As New OleDbConnection(connStr)


        Try


        Finally
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
        End Try


        Return excelDataTable

    End Function

    ''' <summary>
    ''' Converts delimited text lines, or Excel rows joined with tabs, into rows of xmlDataTable.
    ''' Each line is split into fields and the identifiers are tried in order, each testing the
    ''' field at its LineOffset. A matching line fills the pending row dsrow with the columns of
    ''' that identifier, plus those of any later H identifier that also matches the line. D rows are
    ''' added at once, while an H row waits for the next D line unless the definition has no D
    ''' identifiers. After all lines, serial-number passes and a Repeat fill pass complete the
    ''' table.
    ''' </summary>
    Private Sub DelimitedAndExcelFileConverter(ByVal textdatafile As RichTextBox, ByVal excelDataTable As DataTable, ByVal xmlIdDataTable As DataTable, ByVal xmlColDataTable As DataTable, ByRef xmlDataTable As DataTable, ByRef errlog As String)

        Dim delimiterCode As String = ""
        Dim qualifierCode As String = ""
        Dim sourceType As String = ""
        Dim dataformat As String = ""
        Dim colName As String = ""
        Dim colNo As String = ""
        Dim colDataType As String = ""
        Dim multilineEnd As String = ""
        Dim repeat As String = ""
        Dim idNo As String = ""
        Dim idnostr As String = ""
        Dim tmpId As String = ""
        Dim idtype As String = ""
        Dim tmpIdType As String = ""
        Dim startPos As Integer = 0
        Dim lineOffset As String = "0"
        Dim dataLength As Integer = 0
        Dim delimColNo As String = ""
        Dim tmpstring As String = ""
        Dim delimitstring() As String
        Dim dsrow As DataRow = Nothing
        Dim colLineNo As String = "0"
        Dim delimstring As String = ""
        Dim textqstring As String = ""
        Dim idString As String = ""

        Dim idFound As Boolean = False
        Dim existingData As Boolean = False
        Dim startidrow As Integer = 0
        Dim lineNo As Integer = 0
        Dim detailIdCount As Integer = 0
        Dim addCheck As Boolean = False
        Dim startLinestring As String = ""
        Dim lineDiff As String = ""
        Dim idString1() As String
        Dim idLineString As String = ""
        Dim idIndex As Integer = 0
        Dim headercount As Integer = 0

        Dim tmptextDataTable As New DataTable
        Dim dr2 As DataRow

        ' Read from the definition FileConverter has just loaded; it decides where the lines come
        ' from.
        sourceType = SourceFileType
        tmptextDataTable.Columns.Add("TextData")

        Select Case sourceType
            Case "D"
                ' One work row per text line, so the row indexes below are 0-based source line
                ' numbers.
                For Each textsrc As String In textdatafile.Lines

                    dr2 = tmptextDataTable.NewRow()
                    dr2(0) = textsrc.ToString
                    tmptextDataTable.Rows.Add(dr2)
                Next
            Case "E"
                For j1 As Integer = 0 To excelDataTable.Rows.Count - 1
                    dr2 = tmptextDataTable.NewRow()
                    Dim exstrng As String = ""
                    For z As Integer = 0 To excelDataTable.Columns.Count - 1
                        ' Each Excel row becomes one tab-joined line with a trailing tab, so a row
                        ' with cells A and 1 becomes A, tab, 1, tab and later splits into A, 1 and
                        ' an empty last field.
                        exstrng = exstrng + excelDataTable.Rows(j1)(z).ToString + vbTab
                    Next

                    dr2(0) = exstrng
                    tmptextDataTable.Rows.Add(dr2)
                Next

        End Select

        lineNo = -1

        startidrow = 0

        ' Only the exact value N skips the first line; an empty or missing setting keeps it.
        If ImportFirstLine = "N" Then
            startidrow = 1
            lineNo = 0
        End If

        '--------HEADER LINE CHECK--------------
        For i As Integer = 0 To xmlIdDataTable.Rows.Count - 1
            ' detailIdCount counts D identifiers and headercount counts all others (H and T). Together
            ' they decide whether a lone H row is added and whether the serial and fill passes
            ' run.
            idtype = xmlIdDataTable.Rows(i)("IDType").ToString
            If idtype = "D" Then
                detailIdCount = detailIdCount + 1
            Else
                headercount = headercount + 1
            End If
        Next

        ' addCheck is True while a row created for a D or H line is pending and not yet added to
        ' xmlDataTable.
        addCheck = False
        For i As Integer = startidrow To tmptextDataTable.Rows.Count - 1

            lineNo = lineNo + 1
            If lineNo = tmptextDataTable.Rows.Count Then
                Exit For
            End If

            idFound = False
            startLinestring = tmptextDataTable.Rows(lineNo)(0).ToString
            If sourceType = "E" Then
                ' Excel rows were joined with tabs and carry no qualifiers, so the Delimiter
                ' property, which holds the sheet name for Excel, is not used here.
                delimiterCode = GetDelimiterCode("{tab}")
                qualifierCode = GetTextQualifierCode("{none}")
            Else
                delimiterCode = GetDelimiterCode(Me.Delimiter)
                qualifierCode = GetTextQualifierCode(Me.TextQualifier)
            End If

            ' SplitString splits outside qualifier pairs, trims the pieces and removes their
            ' qualifiers; the same codes are reused for ColLineNo lines further down.
            delimitstring = SplitString(startLinestring, delimiterCode, qualifierCode, True)
            If lineDiff <> "" Then
                errlog = errlog & "Source File Line No " & (lineNo + 1).ToString & lineDiff
            End If
            If delimitstring.Length = 0 Then 'check startlinestring blank or not
                idFound = False

            Else 'checkstart line string have header in source

                ' Identifiers are tried in definition order and the first match wins, so an
                ' identifier with LineOffset 0 placed early shadows every identifier after it.
                If xmlIdDataTable.Rows.Count >= 1 Then 'Check ID strings found in xml

                    idIndex = -1

                    ' idIndex follows j so the secondary header search below can start after the
                    ' matched identifier.
                    For j As Integer = 0 To xmlIdDataTable.Rows.Count - 1

                        idIndex = idIndex + 1

                        idnostr = xmlIdDataTable.Rows(j)("IDNo").ToString
                        idString = xmlIdDataTable.Rows(j)("IDString").ToString
                        idtype = xmlIdDataTable.Rows(j)("IDType").ToString
                        lineOffset = xmlIdDataTable.Rows(j)("LineOffset").ToString 'row
                        ' LineOffset is compared as a number; 0 accepts the line without testing
                        ' IDString at all.
                        If lineOffset = 0 Then
                            idFound = True
                            Exit For
                        Else
                            Try
                                ' LineOffset is the 1-based field holding the identifier text. For
                                ' the line H,INV01,5 with LineOffset 2 the field INV01 is tested;
                                ' a line with too few fields tests an empty string, which matches
                                ' nothing but <EMPTY LINE>.
                                If delimitstring.Length > lineOffset - 1 Then

                                    startLinestring = delimitstring(lineOffset - 1)
                                Else
                                    startLinestring = ""
                                End If
                            Catch ex As Exception
                                errlog = errlog & "Source File Line No " & (lineNo + 1).ToString & ":" & ex.Message.ToString & vbNewLine
                            End Try
                        End If
                        ' After this loop, idnostr, idtype and idIndex describe the last
                        ' identifier tested. That is the matched one whenever idFound is True,
                        ' and the column pass below relies on it.
                        idFound = CheckSourceFileWithIdentifierType(idString, startLinestring)

                        If idFound Then Exit For

                    Next

                End If

                ' A D or H match with no pending row opens a new row. A T match never opens one,
                ' and neither does a D or H match while a row is pending, so their fields go into
                ' the row already open or, after an Add, into the row added last, which dsrow
                ' still refers to.
                If idFound Then 'this is the first header source file
                    If Not addCheck Then
                        If idtype = "D" And xmlIdDataTable.Rows.Count >= 1 Then
                            dsrow = xmlDataTable.NewRow
                            addCheck = True
                        ElseIf idtype = "H" And xmlIdDataTable.Rows.Count >= 1 Then
                            dsrow = xmlDataTable.NewRow
                            addCheck = True
                        End If
                    End If

                    ' existingData records whether any column was filled from this line; only then
                    ' is the pending row considered for adding.
                    existingData = False

                    ' Every column definition is visited for each matched line. Columns of the
                    ' matched identifier take their value from this line, and any other column
                    ' triggers the search for a further H identifier on the same line.
                    For Each dr As DataRow In xmlColDataTable.Rows

                        colName = dr("ColName")
                        colNo = IIf(dr("ColNo") Is DBNull.Value, "", dr("ColNo"))
                        colDataType = dr("ColDataType")
                        dataformat = IIf(dr("DataFormat") Is DBNull.Value, "", dr("DataFormat"))
                        multilineEnd = IIf(dr("MultiLineEnd") Is DBNull.Value, "", dr("MultiLineEnd"))
                        repeat = dr("Repeat")
                        idNo = dr("IDNo")
                        ' ColLineNo is a line offset from the identifier line; a missing value
                        ' means the field lies on the identifier line itself.
                        If dr("ColLineNo") Is DBNull.Value Then
                            colLineNo = 0
                        Else
                            colLineNo = dr("ColLineNo")
                        End If
                        If dr("Start") IsNot DBNull.Value Then
                            startPos = dr("Start").ToString()
                        End If
                        If dr("ColLength") IsNot DBNull.Value Then
                            dataLength = dr("ColLength")
                        End If
                        delimColNo = IIf(dr("DelimColNo") Is DBNull.Value, "", dr("DelimColNo"))
                        delimstring = IIf(dr("Delimiter") Is DBNull.Value, "", dr("Delimiter"))
                        textqstring = IIf(dr("TextQualifier") Is DBNull.Value, "", dr("TextQualifier"))

                        ' idnostr, left by the identifier loop, is the matched identifier's
                        ' number.
                        If idnostr = idNo Then 'match column idNo with header idNo 
                            If colLineNo = 0 Then 'check column line no is blank or not

                                Try
                                    ' ColNo is the 1-based field number; an empty or out-of-range
                                    ' ColNo throws inside the Try and leaves an empty value.
                                    startLinestring = delimitstring(colNo - 1)
                                Catch ex As Exception
                                    startLinestring = ""
                                End Try


                            Else  'column have line no so get column data from another line

                                If lineNo + colLineNo < tmptextDataTable.Rows.Count Then
                                    idLineString = tmptextDataTable.Rows(lineNo + colLineNo)(0).ToString
                                Else
                                    idLineString = ""
                                End If

                                idString1 = SplitString(idLineString, delimiterCode, qualifierCode, True)

                                Try
                                    startLinestring = idString1(colNo - 1)
                                Catch ex As Exception
                                    startLinestring = ""
                                End Try

                            End If 'check column line no blank or not

                            ' VB string equality treats Nothing and an empty string as equal, so
                            ' this covers both. Repeat 1 takes the value from the last added
                            ' output row and Repeat 3 stores the marker Empty, which the final
                            ' fill pass can turn back into an empty cell for header columns;
                            ' neither applies before the first row is added.
                            If startLinestring = Nothing Then
                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                    startLinestring = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                End If
                                If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                    startLinestring = "Empty"
                                End If
                            End If

                            ' Repeat 2 ignores the line and copies the last added row's value,
                            ' except for columns read under a trailer identifier.
                            If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                If idtype <> "T" Then
                                    startLinestring = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                End If
                            End If

                            ' ColDataType T keeps text, trimmed when DataFormat is Trim, and N
                            ' checks numbers. Other types, such as S, are stored as read here and
                            ' handled by the serial passes.
                            Select Case colDataType

                                Case "T"
                                    If startLinestring = Nothing Then
                                        startLinestring = ""
                                    Else
                                        If dataformat = "Trim" Then
                                            startLinestring = startLinestring.ToString.Trim
                                        Else
                                            startLinestring = startLinestring.ToString
                                        End If
                                    End If

                                Case "N"
                                    If IsNumeric(startLinestring) Then
                                        If dataformat = "," Then
                                            ' DataFormat , formats with digit grouping and two
                                            ' decimals in the current culture, so 1234.5 becomes
                                            ' 1,234.50 under en-US.
                                            startLinestring = Format(CDbl(startLinestring.ToString.Trim), "###,##0.00")
                                        Else
                                            ' Without a format the Double is turned back into
                                            ' text, which drops padding and insignificant zeros:
                                            ' 007.50 becomes 7.5.
                                            startLinestring = CDbl(startLinestring.ToString.Trim)
                                        End If
                                    Else
                                        ' Non-numeric text is kept as it is. It is logged against
                                        ' the output row number it will get (Count + 1), not the
                                        ' source line number. Any logged message makes UnstructuredFileConverter
                                        ' skip the export.
                                        errlog = errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colName & "' should be numeric." & vbNewLine
                                        startLinestring = startLinestring.ToString
                                    End If
                            End Select

                            existingData = True
                            dsrow(colName) = startLinestring

                            ' Line No is 1 for the first row. With a new row pending it is the
                            ' next number, Count + 1; otherwise dsrow is the row added last, which
                            ' already holds number Count, so the rewrite leaves it unchanged.
                            If xmlDataTable.Rows.Count = 0 Then
                                dsrow("Line No") = 1
                            ElseIf addCheck Then
                                dsrow("Line No") = xmlDataTable.Rows.Count + 1
                            Else
                                dsrow("Line No") = xmlDataTable.Rows.Count
                            End If

                        Else  '------------Multi line header-----------

                            ' idFound is reused for the secondary search; its earlier value is not
                            ' needed once filling has started.
                            idFound = False
                            ' Only identifiers after the matched one are searched, and only H
                            ' identifiers other than the matched one count. The same search is
                            ' repeated for every column that belongs to another identifier.
                            If xmlIdDataTable.Rows.Count >= 1 And idIndex < (xmlIdDataTable.Rows.Count - 1) Then 'Check ID strings found in xml

                                For j As Integer = idIndex + 1 To xmlIdDataTable.Rows.Count - 1

                                    tmpId = xmlIdDataTable.Rows(j)("IDNo").ToString
                                    idString = xmlIdDataTable.Rows(j)("IDString").ToString
                                    tmpIdType = xmlIdDataTable.Rows(j)("IDType").ToString
                                    lineOffset = xmlIdDataTable.Rows(j)("LineOffset").ToString

                                    ' A later H identifier with LineOffset 0 is accepted without
                                    ' testing the line.
                                    If lineOffset = 0 And tmpId <> idnostr And tmpIdType = "H" Then
                                        idFound = True
                                        Exit For
                                    End If

                                    If tmpId <> idnostr And tmpIdType = "H" Then
                                        'Check startLinestring header with source file or not
                                        Try
                                            If delimitstring.Length > lineOffset - 1 Then
                                                tmpstring = delimitstring(lineOffset - 1)
                                            Else
                                                tmpstring = ""
                                            End If
                                        Catch ex As Exception
                                            errlog = errlog & "Source File Line No " & (lineNo + 1).ToString & ":" & ex.Message.ToString & vbNewLine
                                        End Try

                                        idFound = CheckSourceFileWithIdentifierType(idString, tmpstring)
                                        If idFound Then Exit For
                                    End If
                                Next
                            End If ' check identifier multi line header

                            ' When a second H identifier matches this line, all of its columns are
                            ' filled from the same line into the same pending row, so one line can
                            ' carry two header identifiers.
                            If idFound Then

                                existingData = False

                                ' All columns are visited again, and only those of the second
                                ' identifier are filled, with the same rules as the primary pass.
                                For Each hdrDr As DataRow In xmlColDataTable.Rows 'Check headers for multiline increment line count with offset

                                    colName = hdrDr("ColName")
                                    colNo = IIf(hdrDr("ColNo") Is DBNull.Value, "", hdrDr("ColNo"))
                                    colDataType = hdrDr("ColDataType")
                                    dataformat = IIf(hdrDr("DataFormat") Is DBNull.Value, "", hdrDr("DataFormat"))
                                    multilineEnd = IIf(hdrDr("MultiLineEnd") Is DBNull.Value, "", hdrDr("MultiLineEnd"))
                                    repeat = hdrDr("Repeat")
                                    idNo = hdrDr("IDNo")
                                    If hdrDr("ColLineNo") Is DBNull.Value Then
                                        colLineNo = 0
                                    Else
                                        colLineNo = hdrDr("ColLineNo")
                                    End If
                                    If hdrDr("Start") IsNot DBNull.Value Then
                                        startPos = hdrDr("Start").ToString()
                                    End If
                                    If hdrDr("ColLength") IsNot DBNull.Value Then
                                        dataLength = hdrDr("ColLength")
                                    End If
                                    delimColNo = IIf(hdrDr("DelimColNo") Is DBNull.Value, "", hdrDr("DelimColNo"))
                                    delimstring = IIf(hdrDr("Delimiter") Is DBNull.Value, "", hdrDr("Delimiter"))
                                    textqstring = IIf(hdrDr("TextQualifier") Is DBNull.Value, "", hdrDr("TextQualifier"))

                                    If tmpId = idNo Then 'find column which has same header identifier
                                        If colLineNo = 0 Then 'check column line no empty or not

                                            Try
                                                startLinestring = delimitstring(colNo - 1)
                                            Catch ex As Exception
                                                startLinestring = ""
                                            End Try


                                        Else  'multiple header line -> create new row 

                                            If lineNo + colLineNo < tmptextDataTable.Rows.Count Then
                                                idLineString = tmptextDataTable.Rows(lineNo + colLineNo)(0).ToString
                                            Else
                                                idLineString = ""
                                            End If
                                            idString1 = SplitString(idLineString, delimiterCode, qualifierCode, True)

                                            Try
                                                startLinestring = idString1(colNo - 1)
                                            Catch ex As Exception
                                                startLinestring = ""
                                            End Try


                                        End If 'check column line no empty or not

                                        If startLinestring = Nothing Then

                                            If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                                startLinestring = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                            End If

                                            If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                                startLinestring = "Empty"
                                            End If

                                        End If

                                        ' Unlike the primary pass, Repeat 2 here applies whatever
                                        ' the identifier type.
                                        If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                            startLinestring = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                        End If

                                        Select Case colDataType

                                            Case "T"
                                                If startLinestring = Nothing Then
                                                    startLinestring = ""
                                                Else
                                                    If dataformat = "Trim" Then
                                                        startLinestring = startLinestring.ToString.Trim
                                                    Else
                                                        startLinestring = startLinestring.ToString
                                                    End If
                                                End If

                                            Case "N"
                                                If IsNumeric(startLinestring) Then
                                                    If dataformat = "," Then
                                                        startLinestring = Format(CDbl(startLinestring.ToString.Trim), "###,##0.00")
                                                    Else
                                                        startLinestring = CDbl(startLinestring.ToString.Trim)
                                                    End If
                                                Else
                                                    errlog = errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colName & "' should be numeric." & vbNewLine
                                                    startLinestring = startLinestring.ToString
                                                End If
                                        End Select


                                        existingData = True
                                        dsrow(colName) = startLinestring

                                    End If


                                Next
                            End If

                        End If 'find column which has same header identifier

                    Next

                    'CHECK EXISTING DATA IS FOUND IN SOURCE FILE OR NOT

                    If existingData Then
                        ' A D row is added as soon as its line is processed. An H row is added by
                        ' itself only when the definition has no D identifiers; otherwise it stays
                        ' pending and the next D line fills the same row and adds it. Lines H, D1,
                        ' D2 therefore give two rows, header plus D1 and then D2 alone, whose
                        ' header columns the fill pass completes.
                        If addCheck And idtype = "D" Then
                            xmlDataTable.Rows.Add(dsrow)
                            addCheck = False
                        ElseIf addCheck And idtype = "H" Then
                            If detailIdCount = 0 And headercount > 0 Then
                                xmlDataTable.Rows.Add(dsrow)
                                addCheck = False
                            Else
                                addCheck = True
                            End If
                        End If

                    End If

                End If

            End If

        Next


        Dim seqno As Integer = 1 'sequence no.
        Dim startfound As Boolean = False
        Dim serialcolrow() As DataRow

        'Check sequence numbers set or not

        serialcolrow = xmlColDataTable.Select("ColDataType = 'S' AND Repeat = 0")

        ' ColDataType S with Repeat 0 numbers every output row 1, 2, 3 and so on, padded to ten
        ' digits, so the third row gets 0000000003. seqno ends one past the last number used.
        If serialcolrow.Length > 0 Then

            For i As Integer = 0 To xmlDataTable.Rows.Count - 1

                For j As Integer = 0 To serialcolrow.Length - 1
                    colName = serialcolrow(j).Item("ColName")
                    xmlDataTable.Rows(i)(colName) = seqno.ToString.PadLeft(10, "0")
                Next
                seqno = seqno + 1
            Next
        End If

        ' S columns with any other Repeat get only row 0 set here. The value is the next number
        ' after the per-row sequence, or 1 if there was none. Without output rows it sets
        ' nothing.
        serialcolrow = xmlColDataTable.Select("ColDataType = 'S' AND Repeat <> 0")

        If serialcolrow.Length > 0 And xmlDataTable.Rows.Count > 0 Then

            For j As Integer = 0 To serialcolrow.Length - 1
                colName = serialcolrow(j).Item("ColName")
                xmlDataTable.Rows(0)(colName) = seqno.ToString.PadLeft(10, "0")

            Next
        End If

        'NEW SERIAL NO HANDLE
        If headercount > 0 Then
            ' With header identifiers present, S columns with Repeat 1 are renumbered per header
            ' group: the counter advances on each row where a non-S, non-Repeat-2 column of the
            ' first H identifier has a value, and rows without one get no number in this pass.
            ' Rows holding INV1, blank, INV2 in that column get 1, nothing, 2.
            serialcolrow = xmlColDataTable.Select("ColDataType = 'S' AND Repeat = 1")


            If serialcolrow.Length > 0 Then

                Dim tmpserialrows() As DataRow
                Dim serialhIDNo As String
                ' The first H identifier in definition order decides the grouping.
                tmpserialrows = xmlIdDataTable.Select("IDTYpe = 'H'")

                If tmpserialrows.Length > 0 Then
                    serialhIDNo = tmpserialrows(0).Item("IDNO")
                Else
                    serialhIDNo = "X"
                End If

                tmpserialrows = xmlColDataTable.Select("IDNo = '" & serialhIDNo & "' AND Repeat <> 2 AND ColDataType <> 'S'")
                existingData = False
                ' existingData is reused here: True when the first H identifier has no non-S
                ' columns at all, in which case every row gets the next number.
                If xmlColDataTable.Select("IDNo = '" & serialhIDNo & "' AND ColDataType <> 'S'").Length = 0 Then
                    existingData = True
                End If

                ' Numbering restarts at 0 and is incremented before use, so the first group is
                ' 0000000001.
                seqno = 0

                For i As Integer = 0 To xmlDataTable.Rows.Count - 1

                    If tmpserialrows.Length > 0 Then


                        For j As Integer = 0 To tmpserialrows.Length - 1
                            colName = tmpserialrows(j).Item("ColName")


                            If xmlDataTable.Rows(i)(colName).ToString.Trim <> "" Then
                                seqno = seqno + 1

                                For k As Integer = 0 To serialcolrow.Length - 1
                                    colName = serialcolrow(k).Item("ColName")
                                    xmlDataTable.Rows(i)(colName) = seqno.ToString.PadLeft(10, "0")
                                Next
                                Exit For
                            End If
                        Next
                    Else
                        ' Without any such column the counter advances once per row; whether it is
                        ' written depends on existingData.
                        seqno = seqno + 1
                    End If

                    If existingData Then

                        For k As Integer = 0 To serialcolrow.Length - 1
                            colName = serialcolrow(k).Item("ColName")
                            xmlDataTable.Rows(i)(colName) = seqno.ToString.PadLeft(10, "0")
                        Next

                    End If

                Next

                tmpserialrows = Nothing

            End If

            ' Final fill pass over the rows from the second one. For columns of H identifiers,
            ' Repeat 1 fills a blank cell from the row above, Repeat 2 always copies the row
            ' above, and Repeat 3 fills a blank cell but turns the marker Empty into an empty
            ' string. Working top-down lets one value run down a block: A, blank, blank becomes A,
            ' A, A.
            For i As Integer = 1 To xmlDataTable.Rows.Count - 1
                For j As Integer = 0 To xmlDataTable.Columns.Count - 1


                    repeat = 0
                    For Each dr As DataRow In xmlColDataTable.Rows
                        colName = dr("ColName")
                        idNo = dr("IDNo")
                        existingData = False

                        For k As Integer = 0 To xmlIdDataTable.Rows.Count - 1

                            idtype = xmlIdDataTable.Rows(k)("IDType").ToString
                            tmpId = xmlIdDataTable.Rows(k)("IDNo").ToString

                            ' A column counts as a header column when an H identifier has its
                            ' IDNo; the table column is matched by its trimmed name.
                            If idtype = "H" And tmpId = idNo And xmlDataTable.Columns(j).ColumnName.ToString.Trim = colName Then

                                repeat = dr("Repeat")
                                If repeat >= 1 Then
                                    Select Case repeat

                                        Case 1
                                            If xmlDataTable.Rows(i)(j).ToString = "" Then
                                                xmlDataTable.Rows(i)(j) = xmlDataTable.Rows(i - 1)(j).ToString
                                            End If
                                        Case 2
                                            xmlDataTable.Rows(i)(j) = xmlDataTable.Rows(i - 1)(j).ToString
                                        Case 3
                                            If xmlDataTable.Rows(i)(j).ToString = "" Then
                                                xmlDataTable.Rows(i)(j) = xmlDataTable.Rows(i - 1)(j).ToString
                                            ElseIf xmlDataTable.Rows(i)(j).ToString.Equals("Empty", StringComparison.CurrentCultureIgnoreCase) Then
                                                xmlDataTable.Rows(i)(j) = ""
                                            End If
                                    End Select
                                End If
                            ElseIf idtype = "T" And tmpId = idNo And xmlDataTable.Columns(j).ColumnName.ToString.Trim = colName Then

                                ' Trailer columns spread upward instead: a non-blank value at row
                                ' i is copied into the earlier rows, only into blank cells for
                                ' Repeat 1 and into all of them for Repeat 2 and 3. A later
                                ' trailer value therefore overwrites what an earlier one wrote
                                ' under Repeat 2 or 3.
                                repeat = dr("Repeat")
                                If repeat >= 1 Then
                                    Select Case repeat
                                        Case 1
                                            If xmlDataTable.Rows(i)(j).ToString <> "" Then
                                                For k1 As Integer = i - 1 To 0 Step -1
                                                    If xmlDataTable.Rows(k1)(j).ToString = "" Then
                                                        xmlDataTable.Rows(k1)(j) = xmlDataTable.Rows(i)(j).ToString
                                                    End If
                                                Next
                                            End If
                                        Case 2
                                            If xmlDataTable.Rows(i)(j).ToString <> "" Then
                                                For k1 As Integer = i - 1 To 0 Step -1
                                                    xmlDataTable.Rows(k1)(j) = xmlDataTable.Rows(i)(j).ToString
                                                Next
                                            End If
                                        Case 3
                                            If xmlDataTable.Rows(i)(j).ToString <> "" Then
                                                For k1 As Integer = i - 1 To 0 Step -1
                                                    xmlDataTable.Rows(k1)(j) = xmlDataTable.Rows(i)(j).ToString
                                                Next
                                            End If
                                    End Select
                                End If
                            End If
                        Next
                    Next
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' Used by the fixed-width scan after one column has been read from a matching line: fills
    ''' every other column with the same IDNo from that line, skipping the column at index columnno,
    ''' so one identifier match completes all of its fields. Each value goes through the same
    ''' slicing, Repeat, sub-field split, type formatting and multi-line handling as in the caller
    ''' and is written straight into xmlDataRow.
    ''' </summary>
    Private Sub GetDuplicateData(ByVal columnno As Integer, ByVal hdridno As String, ByVal xmlColDataTable As DataTable, _
                                 ByVal tmpstring As String, ByVal xmlDataTable As DataTable, ByVal idString As String, _
                                 ByVal xmlIdDataTable As DataTable, ByVal startLineNo As Integer, ByVal endLineNo As Integer, _
                                 ByVal textdataString() As String, ByRef xmlDataRow As DataRow, ByRef Errlog As String)

        Dim tmpColdata As String = ""
        Dim idx As Integer = -1

        Dim tmpcolName As String = ""
        Dim colNo As String = ""
        Dim coldataType As String = ""
        Dim dataformat As String = ""
        Dim multilineEnd As String = ""
        Dim repeat As String = ""
        Dim idNo As String = ""
        Dim colLineNo As String = ""
        Dim startPosition As Integer = 0
        Dim collengthPositon As Integer = 0
        Dim delimcolumnNo As String = ""
        Dim delimstring As String = ""
        Dim textqstring As String = ""
        Dim delimitstring() As String
        Dim delimiterCode As String = ""
        Dim qualifierCode As String = ""

        For Each dr As DataRow In xmlColDataTable.Rows

            idx = idx + 1

            idNo = dr("IDNo")

            ' idx is the column's position in xmlColDataTable, matching the caller's colcount.
            If idx <> columnno And hdridno = idNo Then
                tmpcolName = dr("ColName")
                colNo = IIf(dr("ColNo") Is DBNull.Value, "", dr("ColNo"))
                coldataType = dr("ColDataType")
                dataformat = IIf(dr("DataFormat") Is DBNull.Value, "", dr("DataFormat"))
                multilineEnd = IIf(dr("MultiLineEnd") Is DBNull.Value, "", dr("MultiLineEnd"))
                repeat = dr("Repeat")
                idNo = dr("IDNo")
                colLineNo = dr("ColLineNo")
                startPosition = dr("Start").ToString()
                collengthPositon = dr("ColLength")
                delimcolumnNo = IIf(dr("DelimColNo") Is DBNull.Value, "", dr("DelimColNo"))
                delimstring = IIf(dr("Delimiter") Is DBNull.Value, "", dr("Delimiter"))
                textqstring = IIf(dr("TextQualifier") Is DBNull.Value, "", dr("TextQualifier"))

                Try
                    ' Start is 0-based and ColLength is a character count. When the field runs
                    ' past the end of the line the rest of the line is taken: Start 5 and
                    ' ColLength 10 on a 12-character line give 7 characters. A Start beyond the
                    ' line throws, and the Catch leaves an empty value.
                    If (startPosition + collengthPositon) > (tmpstring.Length) Then
                        tmpColdata = tmpstring.Substring(startPosition, (tmpstring.Length - startPosition))
                    Else
                        tmpColdata = textdataString(startLineNo).Substring(startPosition, collengthPositon)
                    End If

                    ' Repeat 1 substitutes the last added row's value only when the slice is
                    ' blank; Repeat 3 gets no substitution here.
                    If tmpColdata.ToString.Trim = "" And repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                        tmpColdata = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(tmpcolName).ToString
                    End If

                    ' Repeat 2 takes the previous row's value whenever a row exists, whatever the
                    ' slice held.
                    If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                        tmpColdata = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(tmpcolName).ToString
                    End If

                Catch ex As Exception
                    tmpColdata = ""
                End Try

                ' A fixed-width slice can hold several sub-fields: with Delimiter {;} and
                ' DelimColNo 2, the slice ABC;12 yields 12. An out-of-range DelimColNo gives an
                ' empty value.
                If delimstring <> "" And tmpColdata <> "" Then

                    delimiterCode = GetDelimiterCode(delimstring)
                    qualifierCode = GetTextQualifierCode(textqstring)
                    delimitstring = SplitString(tmpColdata, delimiterCode, qualifierCode, True)

                    Try
                        tmpColdata = delimitstring(delimcolumnNo - 1)
                    Catch ex As Exception
                        tmpColdata = ""
                    End Try

                End If

                Select Case coldataType

                    Case "T"
                        ' DataFormat Line trims just as Trim does.
                        If dataformat = "Trim" Or dataformat = "Line" Then
                            tmpColdata = tmpColdata.ToString.Trim
                        Else
                            tmpColdata = tmpColdata.ToString
                        End If


                    Case "N"
                        If IsNumeric(tmpColdata) Then
                            If dataformat = "," Then
                                tmpColdata = Format(CDbl(tmpColdata.ToString.Trim), "###,##0.00")
                            Else
                                tmpColdata = CDbl(tmpColdata.ToString.Trim)
                            End If
                        Else
                            Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & tmpcolName & "' should be numeric." & vbNewLine
                            tmpColdata = tmpColdata.ToString
                        End If

                    ' M extends the value over following lines; startLineNo is ByVal here, so the
                    ' line position CheckMultilineEnd moves does not reach the caller.
                    Case "M"
                        tmpColdata = CheckMultilineEnd(idString, xmlIdDataTable, textdataString, xmlDataTable, tmpcolName, startLineNo, endLineNo, startPosition, collengthPositon, dataformat, multilineEnd, repeat, tmpColdata)

                End Select

                ' Written directly into the caller's pending row, replacing any earlier value for
                ' that column.
                xmlDataRow.Item(tmpcolName) = tmpColdata

            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts fixed-width text lines into rows by one of three routes. If no column belongs to a
    ''' D identifier, the lines before each D-identifier line are gathered into one row per block.
    ''' Otherwise, if the definition repeats a column name, each D identifier yields a single row
    ''' from its first matching line. Otherwise every D line, or every line chosen by a &lt;LINE
    ''' n,m&gt; identifier, becomes a row, and columns of header and trailer identifiers are filled
    ''' from the values ReadHeaderDataAll captured, with a running serial number in serialVal.
    ''' </summary>
    Private Sub FixedWidthFileConverter(ByVal textdatafile As RichTextBox, ByVal xmlIdDataTable As DataTable, ByVal xmlColDataTable As DataTable, ByRef xmlDataTable As DataTable, ByRef Errlog As String, ByVal duplicateColName As Boolean)
        Dim serialVal As Integer
        Dim colname As String = ""
        Dim colNo As String = ""
        Dim colDataType As String = ""
        Dim dataformat As String = ""
        Dim multilineEnd As String = ""
        Dim repeat As String = ""
        Dim idNo As String = ""
        Dim colLineNo As String = ""
        Dim startPosition As Integer = 0
        Dim collength As Integer = 0
        Dim delimColNo As String = ""
        Dim delimstring As String = ""
        Dim textqstring As String = ""
        Dim tmpId As String = ""
        Dim idString As String = ""
        Dim idType As String = ""
        Dim lineOffset As String = ""
        Dim tmpdatavalue As String = ""
        Dim tmpdatarow As DataRow
        Dim errlogdetail As String = ""
        Dim tmpIdString As String = ""
        Dim tmpHeaderIdNo As String = ""
        Dim tmpstring As String = ""
        Dim idLineNo As Integer = 0
        Dim exsitData As Boolean = False
        Dim tmpIdFound As Boolean = False
        Dim lineNo As Integer = 0
        Dim startcount As Integer = 0
        Dim tmpdatacheck As Boolean = False
        Dim delimiterCode As String = ""
        Dim qualifierCode As String = ""
        Dim delimitstring() As String
        Dim startidstring1 As String = ""
        Dim idLineArr() As String
        Dim startIdno As String = ""
        Dim headerSupress As Boolean = False
        Dim textDataArray() As String
        Dim idLineString1 As String = ""
        Dim colcount As Integer = 0
        Dim tmptextDataTable As New DataTable
        Dim dr2 As DataRow
        Dim tmpHdrDataTable As New DataTable
        Dim hdrRepeat As String = ""
        Dim chkRecordExist As Boolean = False
        Dim dr As DataRow

        ' tmptextDataTable and textDataArray hold the same lines in the same order and are indexed
        ' interchangeably below.
        tmptextDataTable.Columns.Add("TextData")
        For Each textsrc As String In textdatafile.Lines

            dr2 = tmptextDataTable.NewRow()
            dr2(0) = textsrc.ToString
            tmptextDataTable.Rows.Add(dr2)
        Next

        textDataArray = textdatafile.Lines

        ' Header and trailer values are collected first. chkRecordExist is set when any column belongs
        ' to a D identifier.
        ReadHeaderDataAll(tmpHdrDataTable, textDataArray,
            tmptextDataTable, xmlIdDataTable, xmlColDataTable, chkRecordExist)
        ' loop xml identifier

        If Not chkRecordExist Then
            For Each dr1 As DataRow In xmlIdDataTable.Rows

                tmpId = dr1("IDNo")
                idString = dr1("IDString")
                idType = dr1("IDType")
                lineOffset = dr1("LineOffset")

                ' Only D identifiers define blocks; H and T lines are recognised through each
                ' column's own identifier.
                If idType = "D" Then

                    idLineNo = -1
                    exsitData = False

                    For j As Integer = 0 To tmptextDataTable.Rows.Count - 1

                        idLineNo = idLineNo + 1

                        If idLineNo = tmptextDataTable.Rows.Count Then Exit For

                        tmpIdFound = False
                        tmpstring = tmptextDataTable.Rows(idLineNo).Item(0).ToString

                        tmpIdFound = CheckSourceFileWithIdentifierType(idString, tmptextDataTable.Rows(idLineNo).Item(0).ToString())

                        If idLineNo = tmptextDataTable.Rows.Count - 1 And Not tmpIdFound Then

                            tmpIdFound = True
                            startcount = idLineNo
                        Else
                            startcount = idLineNo - 1
                        End If

                        If tmpIdFound Then


                            ' One new row per block; it is added even when no column found a
                            ' value.
                            tmpdatarow = xmlDataTable.NewRow

                            tmpstring = textDataArray(lineNo).ToString
                            tmpHeaderIdNo = ""

                            ' Lines from lineNo up to, but not including, startcount are scanned.
                            ' Each column takes its value from the current line when that line
                            ' matches the column's identifier.
                            While lineNo < startcount

                                ' colcount tracks the column's index so GetDuplicateData can skip
                                ' the column already read.
                                colcount = -1

                                For Each dr In xmlColDataTable.Rows
                                    colcount = colcount + 1

                                    ' Several columns can each consume a line in one pass, so the
                                    ' pass stops once lineNo moves beyond startcount.
                                    If lineNo > startcount Then Exit For

                                    colname = dr("ColName")
                                    colNo = IIf(dr("ColNo") Is DBNull.Value, "", dr("ColNo"))
                                    colDataType = dr("ColDataType")
                                    dataformat = IIf(dr("DataFormat") Is DBNull.Value, "", dr("DataFormat"))
                                    multilineEnd = IIf(dr("MultiLineEnd") Is DBNull.Value, "", dr("MultiLineEnd"))
                                    repeat = dr("Repeat")
                                    idNo = dr("IDNo")
                                    colLineNo = dr("ColLineNo")
                                    startPosition = dr("Start").ToString()
                                    collength = dr("ColLength")
                                    delimColNo = IIf(dr("DelimColNo") Is DBNull.Value, "", dr("DelimColNo"))
                                    delimstring = IIf(dr("Delimiter") Is DBNull.Value, "", dr("Delimiter"))
                                    textqstring = IIf(dr("TextQualifier") Is DBNull.Value, "", dr("TextQualifier"))
                                    tmpIdString = ""

                                    ' The column's identifier text; if several identifiers share
                                    ' the IDNo, the last one wins.
                                    For Each dr4 As DataRow In xmlIdDataTable.Rows
                                        If idNo = dr4("IDNo") Then
                                            tmpIdString = dr4("IDString")
                                        End If
                                    Next


                                    tmpstring = textDataArray(lineNo).ToString

                                    tmpIdFound = CheckSourceFileWithIdentifierType(tmpIdString, tmpstring)

                                    ' Once a column of an identifier has matched, later columns of
                                    ' the same identifier with a nonzero ColLineNo accept the
                                    ' following lines without a new match.
                                    If tmpHeaderIdNo = idNo And Not tmpIdFound And colLineNo > 0 Then  'get multi header line no
                                        tmpIdFound = True
                                    End If

                                    ' A matching line gives this column's value; GetDuplicateData
                                    ' then fills the identifier's other columns from the same
                                    ' line, and lineNo moves on one line.
                                    If tmpIdFound Then

                                        tmpHeaderIdNo = idNo
                                        Try

                                            If (startPosition + collength) > tmpstring.Length Then
                                                tmpdatavalue = tmpstring.Substring(startPosition, (tmpstring.Length - startPosition))
                                            Else
                                                tmpdatavalue = textDataArray(lineNo).Substring(startPosition, collength)
                                            End If

                                            If tmpdatavalue.ToString.Trim = "" Then
                                                ' Here Repeat 3 also copies the previous row's value
                                                ' for a blank slice, whereas the delimited converter
                                                ' stores the marker Empty.
                                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                                If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                            End If

                                            If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                                tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                            End If
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try

                                        ' The same sub-field split as in GetDuplicateData.
                                        If delimstring <> "" And tmpdatavalue <> "" Then
                                            delimiterCode = GetDelimiterCode(delimstring)
                                            qualifierCode = GetTextQualifierCode(textqstring)
                                            delimitstring = SplitString(tmpdatavalue, delimiterCode, qualifierCode, True)
                                            Try
                                                tmpdatavalue = delimitstring(delimColNo - 1)
                                            Catch ex As Exception
                                                tmpdatavalue = ""
                                            End Try
                                            If errlogdetail <> "" Then
                                                Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & errlogdetail
                                            End If
                                        End If

                                        Select Case colDataType

                                            Case "T"
                                                If dataformat = "Trim" Or dataformat = "Line" Then
                                                    tmpdatavalue = tmpdatavalue.ToString.Trim
                                                Else
                                                    tmpdatavalue = tmpdatavalue.ToString
                                                End If


                                            Case "N"
                                                If IsNumeric(tmpdatavalue) Then
                                                    If dataformat = "," Then
                                                        tmpdatavalue = Format(CDbl(tmpdatavalue.ToString.Trim), "###,##0.00")
                                                    Else
                                                        tmpdatavalue = CDbl(tmpdatavalue.ToString.Trim)
                                                    End If
                                                Else
                                                    Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & "' should be numeric." & vbNewLine
                                                    tmpdatavalue = tmpdatavalue.ToString
                                                End If

                                            Case "M"
                                                tmpdatavalue = CheckMultilineEnd(idString, xmlIdDataTable, textDataArray, xmlDataTable, colname, lineNo, startcount, startPosition, collength, dataformat, multilineEnd, repeat, tmpdatavalue)
                                        End Select

                                        tmpdatarow(colname) = tmpdatavalue
                                        GetDuplicateData(colcount, idNo, xmlColDataTable, tmpstring, xmlDataTable, idString, xmlIdDataTable, lineNo, startcount, textDataArray, tmpdatarow, Errlog)

                                        lineNo = lineNo + 1
                                    End If

                                    ' A line that matched no column's identifier is checked
                                    ' against all identifiers. If it matches one that owns
                                    ' columns, lineNo stays so a later column in this pass can
                                    ' read it; a line of an identifier without columns, or of no
                                    ' identifier, is skipped.
                                    If Not tmpIdFound Then 'Multi line header
                                        tmpIdFound = False
                                        tmpIdString = ""
                                        For Each dr3 As DataRow In xmlIdDataTable.Rows
                                            tmpIdString = dr3("IDString")
                                            tmpIdFound = CheckSourceFileWithIdentifierType(tmpIdString, tmpstring)


                                            If tmpIdFound Then
                                                startIdno = dr3("IDNo")
                                                Exit For
                                            End If

                                        Next

                                        If tmpIdFound Then

                                            headerSupress = False
                                            For Each dr5 As DataRow In xmlColDataTable.Rows
                                                If startIdno = dr5("IDNo").ToString Then
                                                    headerSupress = True
                                                End If
                                            Next


                                            If Not headerSupress Then
                                                lineNo = lineNo + 1
                                            End If

                                        Else
                                            lineNo = lineNo + 1
                                        End If

                                    End If

                                Next

                            End While


                            ' Line No is the 1-based position the row takes in xmlDataTable.
                            If xmlDataTable.Rows.Count = 0 Then
                                tmpdatarow("Line No") = 1
                            Else
                                tmpdatarow("Line No") = xmlDataTable.Rows.Count + 1
                            End If

                            xmlDataTable.Rows.Add(tmpdatarow)
                            ' The next block starts right after the D line that closed this one.
                            lineNo = idLineNo + 1

                        End If

                    Next


                End If ' end of header identifier

            Next

            'get the duplicated information

            For i As Integer = 1 To xmlDataTable.Rows.Count - 1
                ' Fill pass for the block route: unlike the later routes it considers every
                ' column, taking the Repeat of the first definition with this name whose Repeat is
                ' 1 or more. The rules match the delimited converter's header fill: 1 fills
                ' blanks, 2 copies, 3 fills blanks and clears Empty.
                For j As Integer = 0 To xmlDataTable.Columns.Count - 1
                    repeat = 0
                    For Each dr In xmlColDataTable.Rows
                        colname = dr("ColName")
                        If xmlDataTable.Columns(j).ColumnName.ToString.Trim = colname Then
                            repeat = dr("Repeat")
                            If repeat >= 1 Then
                                Exit For
                            End If
                        End If
                    Next
                    If repeat >= 1 Then
                        Select Case repeat

                            Case 1
                                If xmlDataTable.Rows(i)(j).ToString = "" Then
                                    xmlDataTable.Rows(i)(j) = xmlDataTable.Rows(i - 1)(j).ToString
                                End If
                            Case 2
                                xmlDataTable.Rows(i)(j) = xmlDataTable.Rows(i - 1)(j).ToString
                            Case 3
                                If xmlDataTable.Rows(i)(j).ToString = "" Then
                                    xmlDataTable.Rows(i)(j) = xmlDataTable.Rows(i - 1)(j).ToString
                                ElseIf xmlDataTable.Rows(i)(j).ToString.Equals("Empty", StringComparison.CurrentCultureIgnoreCase) Then
                                    xmlDataTable.Rows(i)(j) = ""
                                End If
                        End Select
                    End If
                Next

            Next

            ' The block route does not use the captured header values, so the remaining routes are
            ' skipped.
            Exit Sub

        End If

        Dim idrow() As DataRow

        ' Route for definitions that repeat a column name: the first line matching each D
        ' identifier gives one row, filled from that identifier's columns only.
        If duplicateColName Then
            For Each dr1 As DataRow In xmlIdDataTable.Rows

                tmpId = dr1("IDNo")
                idString = dr1("IDString")
                idType = dr1("IDType")
                lineOffset = dr1("LineOffset")

                If idType = "D" Then

                    idLineNo = -1
                    exsitData = False

                    For j As Integer = 0 To tmptextDataTable.Rows.Count - 1

                        idLineNo = idLineNo + 1

                        If idLineNo = tmptextDataTable.Rows.Count Then Exit For

                        tmpIdFound = False
                        tmpstring = tmptextDataTable.Rows(idLineNo).Item(0).ToString

                        tmpIdFound = CheckSourceFileWithIdentifierType(idString, tmptextDataTable.Rows(idLineNo).Item(0).ToString())

                        ' Lines are matched by content only; positional <LINE> patterns are
                        ' handled only on the main route.
                        If tmpIdFound Then

                            tmpdatarow = xmlDataTable.NewRow
                            tmpdatacheck = False

                            For Each dr In xmlColDataTable.Rows

                                colname = dr("ColName")
                                colNo = IIf(dr("ColNo") Is DBNull.Value, "", dr("ColNo"))
                                colDataType = dr("ColDataType")
                                dataformat = IIf(dr("DataFormat") Is DBNull.Value, "", dr("DataFormat"))
                                multilineEnd = IIf(dr("MultiLineEnd") Is DBNull.Value, "", dr("MultiLineEnd"))
                                repeat = dr("Repeat")
                                idNo = dr("IDNo")
                                colLineNo = dr("ColLineNo")
                                startPosition = dr("Start").ToString()
                                collength = dr("ColLength")
                                delimColNo = IIf(dr("DelimColNo") Is DBNull.Value, "", dr("DelimColNo"))
                                delimstring = IIf(dr("Delimiter") Is DBNull.Value, "", dr("Delimiter"))
                                textqstring = IIf(dr("TextQualifier") Is DBNull.Value, "", dr("TextQualifier"))

                                If tmpId = idNo Then 'get column information
                                    ' ColLineNo 0 reads the identifier line; otherwise the field
                                    ' lies ColLineNo lines below it, and a Start past that line's
                                    ' end gives an empty value rather than an exception.
                                    If colLineNo = 0 Then

                                        Try

                                            tmpstring = textDataArray(idLineNo).ToString

                                            If (startPosition + collength) > tmpstring.Length Then
                                                tmpdatavalue = tmpstring.Substring(startPosition, (tmpstring.Length - startPosition))
                                            Else
                                                tmpdatavalue = textDataArray(idLineNo).Substring(startPosition, collength)
                                            End If

                                            If tmpdatavalue.ToString.Trim = "" Then
                                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                                If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                            End If

                                            If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                                tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                            End If
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try

                                    Else
                                        exsitData = True
                                        Try
                                            idLineString1 = textDataArray(idLineNo + colLineNo).ToString

                                            If startPosition > idLineString1.Length Then
                                                tmpdatavalue = ""
                                            ElseIf (startPosition + collength) > idLineString1.Length Then
                                                tmpdatavalue = textDataArray(idLineNo + colLineNo).Substring(startPosition, (idLineString1.Length - startPosition))
                                            Else
                                                tmpdatavalue = textDataArray(idLineNo + colLineNo).Substring(startPosition, collength)
                                            End If

                                            If tmpdatavalue.ToString.Trim = "" Then
                                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                                If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                            End If

                                            If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                                tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                            End If
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try


                                    End If

                                    If delimstring <> "" And tmpdatavalue <> "" Then
                                        delimiterCode = GetDelimiterCode(delimstring)
                                        qualifierCode = GetTextQualifierCode(textqstring)
                                        delimitstring = SplitString(tmpdatavalue, delimiterCode, qualifierCode, True)
                                        Try
                                            tmpdatavalue = delimitstring(delimColNo - 1)
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try
                                        If errlogdetail <> "" Then
                                            Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & errlogdetail
                                        End If
                                    End If


                                    Select Case colDataType

                                        Case "T"
                                            If dataformat = "Trim" Then
                                                tmpdatavalue = tmpdatavalue.ToString.Trim
                                            Else
                                                tmpdatavalue = tmpdatavalue.ToString
                                            End If


                                        Case "N"
                                            If IsNumeric(tmpdatavalue) Then
                                                If dataformat = "," Then
                                                    tmpdatavalue = Format(CDbl(tmpdatavalue.ToString.Trim), "###,##0.00")
                                                Else
                                                    tmpdatavalue = CDbl(tmpdatavalue.ToString.Trim)
                                                End If
                                            Else
                                                Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & "' should be numeric." & vbNewLine
                                                tmpdatavalue = tmpdatavalue.ToString
                                            End If

                                        Case "M"
                                            ' Multi-line values may run from the identifier line
                                            ' to the end of the file.
                                            lineNo = idLineNo
                                            startcount = tmptextDataTable.Rows.Count - 1
                                            tmpdatavalue = CheckMultilineEnd(idString, xmlIdDataTable, textDataArray, xmlDataTable, colname, lineNo, startcount, startPosition, collength, dataformat, multilineEnd, repeat, tmpdatavalue)
                                    End Select

                                    If Not tmpdatacheck Then
                                        tmpdatacheck = True
                                    End If

                                    tmpdatarow(colname) = tmpdatavalue

                                End If

                            Next

                            ' tmpdatacheck is True when at least one column belongs to this
                            ' identifier; an identifier without columns adds no row and scanning
                            ' goes on.
                            If tmpdatacheck Then

                                If xmlDataTable.Rows.Count = 0 Then
                                    tmpdatarow("Line No") = 1
                                Else
                                    tmpdatarow("Line No") = xmlDataTable.Rows.Count + 1
                                End If

                                xmlDataTable.Rows.Add(tmpdatarow)

                                ' After the first row for this identifier the scan stops, so each
                                ' D identifier contributes at most one row on this route.
                                Exit For
                            End If
                        End If

                    Next

                End If ' end of header identifier

            Next

        Else

            ' Main route: every D line becomes a row. idrow holds the non-S columns of the first H
            ' identifier and is empty when there are none; the serial handling below depends on
            ' that.
            Dim serialhIDNo As String = ""

            idrow = xmlIdDataTable.Select("IDTYpe = 'H'")

            If idrow.Length > 0 Then
                serialhIDNo = idrow(0).Item("IDNO")
            Else
                serialhIDNo = "X"
            End If

            idrow = xmlColDataTable.Select("IDNo = '" & serialhIDNo & "' AND ColDataType <> 'S'")

            For Each dr1 As DataRow In xmlIdDataTable.Rows

                tmpId = dr1("IDNo")
                idString = dr1("IDString")
                idType = dr1("IDType")
                lineOffset = dr1("LineOffset")

                If idType = "D" Then

                    idLineNo = -1
                    exsitData = False

                    For i As Integer = 0 To tmptextDataTable.Rows.Count - 1

                        If Mid(idString.Trim, 1, 5) = "<LINE" Then

                            startidstring1 = idString.Trim
                            startidstring1 = Mid(startidstring1, 6, (startidstring1.Length - 6))
                            idLineArr = Strings.Split(startidstring1, ",")

                            If i = 0 Then
                                Try
                                    idLineNo = CInt(idLineArr(0).ToString) - 1
                                Catch ex As Exception
                                    idLineNo = 0
                                End Try
                            Else
                                Try
                                    ' For pass i the line is n + m times i, made 0-based by the
                                    ' next statement.
                                    idLineNo = CInt(idLineArr(0).ToString) + CInt(idLineArr(1).ToString) * i
                                    idLineNo = idLineNo - 1
                                Catch ex As Exception
                                    idLineNo = 0
                                End Try
                            End If

                            tmpIdFound = True

                        Else
                            ' Otherwise every line is tested in order; idLineNo may also move
                            ' ahead by one after a row, as exsitData below decides.
                            idLineNo = idLineNo + 1
                            tmpIdFound = False
                        End If

                        ' Positional identifiers can point past the end, and the scan stops there.
                        If idLineNo >= tmptextDataTable.Rows.Count Then
                            Exit For
                        End If

                        tmpstring = tmptextDataTable.Rows(idLineNo)(0).ToString

                        If Not tmpIdFound Then
                            ' Positional matches skip the content test.
                            tmpIdFound = CheckSourceFileWithIdentifierType(idString, tmptextDataTable.Rows(idLineNo)(0).ToString())
                        End If

                        If tmpIdFound Then

                            tmpdatarow = xmlDataTable.NewRow

                            For Each dr In xmlColDataTable.Rows

                                colname = dr("ColName")
                                colNo = IIf(dr("ColNo") Is DBNull.Value, "", dr("ColNo"))
                                colDataType = dr("ColDataType")
                                dataformat = IIf(dr("DataFormat") Is DBNull.Value, "", dr("DataFormat"))
                                multilineEnd = IIf(dr("MultiLineEnd") Is DBNull.Value, "", dr("MultiLineEnd"))
                                repeat = dr("Repeat")
                                idNo = dr("IDNo")
                                colLineNo = dr("ColLineNo")
                                startPosition = dr("Start").ToString()
                                collength = dr("ColLength")
                                delimColNo = IIf(dr("DelimColNo") Is DBNull.Value, "", dr("DelimColNo"))
                                delimstring = IIf(dr("Delimiter") Is DBNull.Value, "", dr("Delimiter"))
                                textqstring = IIf(dr("TextQualifier") Is DBNull.Value, "", dr("TextQualifier"))

                                ' Columns of the D identifier are read from the identifier line
                                ' itself, or from ColLineNo lines below it.
                                If tmpId = idNo Then 'get column information
                                    If colLineNo = 0 Then


                                        Try

                                            tmpstring = textDataArray(idLineNo).ToString

                                            If (startPosition + collength) > tmpstring.Length Then
                                                tmpdatavalue = tmpstring.Substring(startPosition, (tmpstring.Length - startPosition))
                                            Else
                                                tmpdatavalue = textDataArray(idLineNo).Substring(startPosition, collength)
                                            End If

                                            If tmpdatavalue.ToString.Trim = "" Then
                                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                                If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                            End If

                                            If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                                tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                            End If
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try

                                    Else
                                        ' exsitData turns True as soon as a D column reads a line
                                        ' below the identifier line, and stays True for the rest
                                        ' of this identifier's scan.
                                        exsitData = True
                                        Try
                                            idLineString1 = textDataArray(idLineNo + colLineNo).ToString

                                            If startPosition > idLineString1.Length Then
                                                tmpdatavalue = ""
                                            ElseIf (startPosition + collength) > idLineString1.Length Then
                                                tmpdatavalue = textDataArray(idLineNo + colLineNo).Substring(startPosition, (idLineString1.Length - startPosition))
                                            Else
                                                tmpdatavalue = textDataArray(idLineNo + colLineNo).Substring(startPosition, collength)
                                            End If

                                            If tmpdatavalue.ToString.Trim = "" Then
                                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                                If repeat = 3 And xmlDataTable.Rows.Count > 0 Then
                                                    tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                                End If
                                            End If

                                            If repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                                tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                            End If
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try

                                    End If


                                    If delimstring <> "" And tmpdatavalue <> "" Then
                                        delimiterCode = GetDelimiterCode(delimstring)
                                        qualifierCode = GetTextQualifierCode(textqstring)
                                        delimitstring = SplitString(tmpdatavalue, delimiterCode, qualifierCode, True)
                                        Try
                                            tmpdatavalue = delimitstring(delimColNo - 1)
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try
                                        If errlogdetail <> "" Then
                                            Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & errlogdetail
                                        End If
                                    End If

                                    Select Case colDataType

                                        Case "T"
                                            If dataformat = "Trim" Then
                                                tmpdatavalue = tmpdatavalue.ToString.Trim
                                            Else
                                                tmpdatavalue = tmpdatavalue.ToString
                                            End If


                                        Case "N"
                                            If IsNumeric(tmpdatavalue) Then
                                                If dataformat = "," Then
                                                    tmpdatavalue = Format(CDbl(tmpdatavalue.ToString.Trim), "###,##0.00")
                                                Else
                                                    tmpdatavalue = CDbl(tmpdatavalue.ToString.Trim)
                                                End If
                                            Else
                                                Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & "' should be numeric." & vbNewLine
                                                tmpdatavalue = tmpdatavalue.ToString
                                            End If

                                        Case "M"
                                            ' A multi-line value may run from the identifier line
                                            ' to the end of the file, and CheckMultilineEnd moves
                                            ' lineNo.
                                            lineNo = idLineNo
                                            startcount = tmptextDataTable.Rows.Count - 1
                                            tmpdatavalue = CheckMultilineEnd(idString, xmlIdDataTable, textDataArray, xmlDataTable, colname, lineNo, startcount, startPosition, collength, dataformat, multilineEnd, repeat, tmpdatavalue)
                                    End Select

                                    tmpdatarow(colname) = tmpdatavalue

                                ElseIf chkRecordExist Then  ''----------------Check existing data but they have different identifyfier.

                                    ' On this route chkRecordExist is always True, since the block
                                    ' route returned earlier otherwise, so every column of another
                                    ' identifier gets its value and Repeat code from the captured
                                    ' header and trailer entries that apply to data line idLineNo.
                                    ReadHeaderAndTrialerDataById(xmlIdDataTable, tmpHdrDataTable, idNo, colname, tmpdatavalue, idLineNo, hdrRepeat)
                                    ' The captured text is the whole fixed-width slice, so the
                                    ' sub-field split is applied here.
                                    If delimstring <> "" AndAlso tmpdatavalue <> "" Then
                                        delimiterCode = GetDelimiterCode(delimstring)
                                        qualifierCode = GetTextQualifierCode(textqstring)
                                        delimitstring = SplitString(tmpdatavalue, delimiterCode, qualifierCode, True)
                                        Try
                                            tmpdatavalue = delimitstring(delimColNo - 1)
                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try
                                    End If

                                    Select Case colDataType

                                        Case "T"
                                            If dataformat = "Trim" Then
                                                tmpdatavalue = tmpdatavalue.ToString.Trim
                                            Else
                                                tmpdatavalue = tmpdatavalue.ToString
                                            End If

                                        Case "N"
                                            If IsNumeric(tmpdatavalue) Then
                                                If dataformat = "," Then
                                                    tmpdatavalue = Format(CDbl(tmpdatavalue.ToString.Trim), "###,##0.00")
                                                Else
                                                    tmpdatavalue = CDbl(tmpdatavalue.ToString.Trim)
                                                End If
                                            Else
                                                Errlog = Errlog & "Line " & (xmlDataTable.Rows.Count + 1).ToString & " Column '" & colname & "' should be numeric." & vbNewLine
                                                tmpdatavalue = tmpdatavalue.ToString
                                            End If

                                        ' S values captured by ReadHeaderDataAll are zero-padded
                                        ' counts, and Val reads them back, 0000000003 giving 3.
                                        Case "S"
                                            ' Repeat 0, or Repeat 1 without any non-S header
                                            ' column, sets serialVal only once and then counts up
                                            ' per row; other Repeat values resynchronise serialVal
                                            ' whenever a captured value is present.
                                            If repeat = 0 Or (repeat = 1 And idrow.Length = 0) Then
                                                'INITIALIZE SERIAL NO
                                                If serialVal = 0 Then
                                                    serialVal = CInt(Val(tmpdatavalue))
                                                End If
                                            Else
                                                'SET SERIAL NO WHEN DATA VALUE IS NOT EMPTY
                                                If tmpdatavalue <> "" Then
                                                    serialVal = CInt(Val(tmpdatavalue))
                                                End If
                                            End If

                                    End Select

                                    'ADD/REPEAT SERIAL COLUMN
                                    If hdrRepeat = 1 Then
                                        ' hdrRepeat 1 means a captured entry was handed out:
                                        ' Repeat 1 entries, and Repeat 0 entries on their first
                                        ' use. S columns get the running serial and other columns
                                        ' the captured value.
                                        If colDataType = "S" Then
                                            tmpdatarow(colname) = serialVal.ToString.PadLeft(10, "0")
                                            If repeat = 0 Or (repeat = 1 And idrow.Length = 0) Then
                                                serialVal = serialVal + 1
                                            End If
                                        Else
                                            tmpdatarow(colname) = tmpdatavalue
                                        End If
                                    ElseIf repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                        ' Repeat 2 copies the previous output row's value for
                                        ' every row after the first.
                                        tmpdatavalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colname).ToString
                                        tmpdatarow(colname) = tmpdatavalue
                                    ElseIf repeat = 3 Then
                                        If tmpdatavalue.Trim <> "Empty" Then
                                            tmpdatarow(colname) = tmpdatavalue

                                        Else
                                            If tmpdatavalue.ToString.Equals("Empty", StringComparison.CurrentCultureIgnoreCase) Then
                                                tmpdatarow(colname) = ""

                                            End If

                                        End If
                                    ElseIf repeat = 2 And xmlDataTable.Rows.Count = 0 Then
                                        ' The first row has no previous row to copy, so Repeat 2
                                        ' uses the captured value.
                                        If colDataType = "S" Then
                                            tmpdatarow(colname) = serialVal.ToString.PadLeft(10, "0")
                                        Else
                                            tmpdatarow(colname) = tmpdatavalue
                                        End If
                                    Else
                                        ' Remaining cases, such as a Repeat 0 entry already used
                                        ' by an earlier row: S columns still get and advance the
                                        ' serial, and other columns stay unset.
                                        If colDataType = "S" Then
                                            tmpdatarow(colname) = serialVal.ToString.PadLeft(10, "0")
                                            serialVal = serialVal + 1
                                        End If
                                    End If
                                End If

                            Next


                            If xmlDataTable.Rows.Count = 0 Then
                                tmpdatarow("Line No") = 1
                            Else
                                tmpdatarow("Line No") = xmlDataTable.Rows.Count + 1
                            End If

                            xmlDataTable.Rows.Add(tmpdatarow)
                            ' Skips one extra line when ColLineNo lines were used, so a
                            ' continuation line is not tested as a new D line.
                            If exsitData Then
                                idLineNo = idLineNo + 1
                            End If

                        End If

                    Next

                End If

            Next

        End If ' end of header identifier

    End Sub

    ''' <summary>
    ''' Extends a multi-line value over the lines after startlineno, up to endLineNo inclusive, and
    ''' returns it. Only DataFormat Clip or Line do anything; otherwise tmpdatavalue comes back
    ''' unchanged. MultiLineEnd chooses where the value ends: Any Identifier stops at a line
    ''' matching another identifier, Blank Line at a whitespace-only line, and any other text lists
    ''' IDNos after its first 11 characters. startlineno is ByRef and is moved so the caller can
    ''' resume after the collected lines.
    ''' </summary>
    Private Function CheckMultilineEnd(ByVal xmlCuridString As String, ByVal xmlIdDataTable As DataTable, ByVal textdataString() As String, ByVal xmlDataTable As DataTable, ByVal colName As String, ByRef startlineno As Integer, ByVal endLineNo As Integer, ByVal start As Integer, ByVal collength As Integer, ByVal dataFormat As String, ByVal multilineEnd As String, ByVal repeat As String, ByVal tmpdatavalue As String) As String
        Dim protovalue As String = ""
        Dim tmpstring As String = ""
        Dim idString1 As String = ""
        Dim idNostr As String = ""
        Dim Idfound As Boolean = False
        Dim multilineEndarr() As String
        Dim i As Integer = 0


        ' protovalue starts from the caller's value, so whatever the caller already read from the
        ' identifier line stays at the front.
        protovalue = tmpdatavalue


        If dataFormat = "Clip" Or dataFormat = "Line" Then

            ' Clip joins pieces with a space, so a non-blank first piece gets one before the next
            ' is appended.
            If Not protovalue.Trim = "" And dataFormat = "Clip" Then
                protovalue = protovalue + " "
            End If

            If multilineEnd = "Any Identifier" Then
                For k As Integer = startlineno + 1 To endLineNo
                    tmpstring = textdataString(k).ToString
                    idString1 = ""
                    Idfound = False

                    For Each dr As DataRow In xmlIdDataTable.Rows

                        idString1 = dr("IDString")

                        ' The identifier that started the value is skipped by comparing IDString,
                        ' so lines matching it do not end the value.
                        If xmlCuridString <> idString1 Then
                            Idfound = CheckSourceFileWithIdentifierType(idString1, tmpstring)
                            If Idfound Then
                                Exit For
                            End If
                        End If

                    Next

                    If Not Idfound Then

                        Try
                            tmpstring = textdataString(k).ToString

                            ' Line takes the line from column 0 up to the end of the field, Start
                            ' + ColLength, keeping any text to its left; with Start 10 and
                            ' ColLength 20 that is the first 30 characters. No separator is added
                            ' between lines in this mode.
                            If dataFormat = "Line" Then

                                If (start + collength) > tmpstring.Length Then
                                    protovalue = protovalue + tmpstring.Substring(0, tmpstring.Length)
                                Else
                                    protovalue = protovalue + textdataString(k).Substring(0, start + collength)
                                End If
                            Else
                                ' Clip takes just the field slice plus a separating space. A line
                                ' shorter than Start throws, and the Catch resets the whole
                                ' accumulated value to empty.
                                If (start + collength) > tmpstring.Length Then
                                    protovalue = protovalue + tmpstring.Substring(start, (tmpstring.Length - start))
                                Else
                                    protovalue = protovalue + textdataString(k).Substring(start, collength)
                                End If

                                protovalue = protovalue + " "
                            End If

                            ' Repeat rules on the growing value: Repeat 1 appends the previous
                            ' output row's value while nothing has been collected, and Repeat 2
                            ' replaces the value with the previous row's after every line.
                            If protovalue.ToString.Trim = "" Then
                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                    protovalue = protovalue + xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                    If dataFormat = "Clip" Then
                                        protovalue = protovalue + " "
                                    End If
                                End If

                            ElseIf repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                protovalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                If dataFormat = "Clip" Then
                                    protovalue = protovalue + " "
                                End If
                            End If

                        Catch ex As Exception
                            protovalue = ""
                        End Try
                    Else
                        ' Leaves startlineno on the last line that belonged to the value; if no
                        ' stopping line is found, startlineno stays unchanged.
                        startlineno = k - 1
                        Exit For
                    End If
                Next

            ElseIf multilineEnd = "Blank Line" Then
                For k As Integer = startlineno + 1 To endLineNo
                    tmpstring = textdataString(k).ToString
                    idString1 = ""
                    Idfound = False

                    ' Uses the same <EMPTY LINE> pattern as identifiers, which matches any
                    ' whitespace-only line.
                    Idfound = CheckSourceFileWithIdentifierType("<EMPTY LINE>", tmpstring)

                    If Not Idfound Then

                        Try
                            tmpstring = textdataString(k).ToString

                            If dataFormat = "Line" Then

                                If (start + collength) > tmpstring.Length Then
                                    protovalue = protovalue + tmpstring.Substring(0, tmpstring.Length)
                                Else
                                    protovalue = protovalue + textdataString(k).Substring(0, start + collength)
                                End If
                            Else
                                If (start + collength) > tmpstring.Length Then
                                    protovalue = protovalue + tmpstring.Substring(start, (tmpstring.Length - start))
                                Else
                                    protovalue = protovalue + textdataString(k).Substring(start, collength)
                                End If

                                protovalue = protovalue + " "
                            End If

                            If protovalue.ToString.Trim = "" Then
                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                    protovalue = protovalue + xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                    If dataFormat = "Clip" Then
                                        protovalue = protovalue + " "
                                    End If
                                End If

                            ElseIf repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                protovalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                If dataFormat = "Clip" Then
                                    protovalue = protovalue + " "
                                End If
                            End If

                        Catch ex As Exception
                            protovalue = ""
                        End Try
                    Else
                        startlineno = k - 1
                        Exit For
                    End If
                Next

            Else
                ' Drops the first 11 characters of MultiLineEnd and splits the rest on commas into
                ' the IDNos that end the value; the length argument runs past the end, and Mid
                ' then returns the rest of the text.
                multilineEndarr = Strings.Split(Mid(multilineEnd, 12, (multilineEnd.Length - 10)), ",")

                If multilineEndarr.Length = 0 Then
                    multilineEndarr(0) = Mid(multilineEnd, 12, (multilineEnd.Length - 10))
                End If

                For k As Integer = startlineno + 1 To endLineNo
                    tmpstring = textdataString(k).ToString
                    idString1 = ""
                    Idfound = False

                    For Each dr As DataRow In xmlIdDataTable.Rows

                        idString1 = dr("IDString")
                        idNostr = dr("IDNo")

                        ' The starting identifier is excluded as in the other modes, and a line
                        ' matching another identifier that is not listed is still appended.
                        If xmlCuridString <> idString1 Then
                            Idfound = CheckSourceFileWithIdentifierType(idString1, tmpstring)
                            If Idfound Then
                                ' i records the line before the first line that matches any other
                                ' identifier, listed or not, and becomes startlineno after the
                                ' loop; if there is none, startlineno ends as 0.
                                If i = 0 Then
                                    i = k - 1
                                End If
                                Idfound = False
                                ' Listed IDNos are trimmed before comparison, so 3, 4 and 3,4
                                ' behave alike.
                                For j As Integer = 0 To multilineEndarr.Length - 1
                                    If multilineEndarr(j).ToString.Trim = idNostr Then
                                        Idfound = True
                                        Exit For
                                    End If
                                Next
                                If Idfound Then
                                    Exit For
                                End If

                            End If
                        End If

                    Next

                    If Not Idfound Then
                        Try
                            tmpstring = textdataString(k).ToString

                            If dataFormat = "Line" Then

                                If (start + collength) > tmpstring.Length Then
                                    protovalue = protovalue + tmpstring.Substring(0, tmpstring.Length)
                                Else
                                    protovalue = protovalue + textdataString(k).Substring(0, start + collength)
                                End If
                            Else
                                If (start + collength) > tmpstring.Length Then
                                    protovalue = protovalue + tmpstring.Substring(start, (tmpstring.Length - start))
                                Else
                                    protovalue = protovalue + textdataString(k).Substring(start, collength)
                                End If

                                protovalue = protovalue + " "
                            End If

                            If protovalue.ToString.Trim = "" Then
                                If repeat = 1 And xmlDataTable.Rows.Count > 0 Then
                                    protovalue = protovalue + xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                    If dataFormat = "Clip" Then
                                        protovalue = protovalue + " "
                                    End If
                                End If

                            ElseIf repeat = 2 And xmlDataTable.Rows.Count > 0 Then
                                protovalue = xmlDataTable.Rows(xmlDataTable.Rows.Count - 1)(colName).ToString
                                If dataFormat = "Clip" Then
                                    protovalue = protovalue + " "
                                End If
                            End If


                        Catch ex As Exception
                            protovalue = ""
                        End Try

                    Else
                        Exit For
                    End If

                Next
                startlineno = i
            End If
        End If

        Return protovalue
    End Function

    ''' <summary>
    ''' Turns a brace token into the delimiter text SplitString uses. {space}, {tab}, {new line} (CR
    ''' LF) and {,} are named and {} maps to a backquote; other text containing both braces has them
    ''' removed, so {;} gives ; and {none}, which is not named, gives the literal text none. Text
    ''' without braces gives an empty string.
    ''' </summary>
    Private Function GetDelimiterCode(ByVal delimitertext As String) As String
        Dim delimiterCode As String = ""

        Select Case delimitertext
            Case "{space}"
                delimiterCode = " "
            Case "{tab}"
                delimiterCode = vbTab
            Case "{new line}"
                delimiterCode = vbCrLf
            Case "{,}"
                delimiterCode = ","
            Case "{}"
                delimiterCode = "`"
            Case Else
                If delimitertext.IndexOf("{") > -1 And delimitertext.IndexOf("}") > -1 Then
                    delimiterCode = delimitertext.Replace("{", "").Replace("}", "")
                Else
                    delimiterCode = ""
                End If

        End Select

        Return delimiterCode
    End Function

    ''' <summary>
    ''' Same scheme for qualifiers: {"} and {'} are named, {none} gives an empty string, other
    ''' braced text is unwrapped, and text without braces gives an empty string, which SplitString
    ''' treats as no qualifier.
    ''' </summary>
    Private Function GetTextQualifierCode(ByVal txtQualifier As String) As String
        Dim qualifier As String = ""

        Select Case txtQualifier
            Case "{""}"
                qualifier = """"
            Case "{'}"
                qualifier = "'"
            Case "{none}"
                qualifier = ""
            Case Else
                If txtQualifier.IndexOf("{") <> -1 And txtQualifier.IndexOf("}") <> -1 Then
                    qualifier = txtQualifier.Replace("{", "").Replace("}", "")
                Else
                    qualifier = ""
                End If

        End Select

        Return qualifier
    End Function

    ''' <summary>
    ''' Returns, through hdrdatavalue and repeat, the captured header or trailer value of column
    ''' colName under identifier idNo that applies to data line rowNo. For a header it finds the
    ''' first captured entry lying after rowNo and steps back to the previous entry with the same
    ''' column name; past the last captured line it searches back from the end. The first data row
    ''' to use an entry marks it Read and gets Repeat 0 reported as 1 so the caller writes it; later
    ''' rows get an empty value for Repeat 0 entries.
    ''' </summary>
    Private Sub ReadHeaderAndTrialerDataById(ByVal xmlIDDataTable As DataTable, ByVal tmpHdrDataTable As DataTable, ByVal idNo As String, ByVal colName As String, ByRef hdrdatavalue As String, ByVal rowNo As Integer, ByRef repeat As String)
        ' tmpHdrDataTable includes only H type data 
        hdrdatavalue = ""
        Dim hdrRowNo As Integer = 0
        Dim hdrrowCnt As Integer = 0
        Dim defValue As String = ""
        Dim ColumnName As String = ""
        Dim idType As String = ""
        Dim hdrLastRowNo As Integer = 0
        Dim lastNewRecord As Boolean = False
        Dim hdrLastRowIdx As Integer = 0
        Dim lastHdrRowCntIdx As Integer = 0

        ' Repeat 0 is reported when nothing applies.
        repeat = 0

        ' With no captured entry the value stays blank. The last entry's RowNo bounds the case of a
        ' data line after the last header.
        If tmpHdrDataTable.Rows.Count = 0 Then Exit Sub
        hdrLastRowNo = CInt(tmpHdrDataTable.Rows(tmpHdrDataTable.Rows.Count - 1)("RowNo").ToString)

        lastHdrRowCntIdx = (tmpHdrDataTable.Rows.Count - 1)

        For i As Integer = 0 To tmpHdrDataTable.Rows.Count - 1

            Dim tmpidNo As String = tmpHdrDataTable.Rows(i)("IDNo")
            ColumnName = tmpHdrDataTable.Rows(i)("ColName")

            If tmpidNo = idNo And ColumnName = colName Then

                ' get idtype
                idType = ""
                ' idType is taken from the first identifier with this IDNo.
                For k As Integer = 0 To xmlIDDataTable.Rows.Count - 1
                    If idNo = xmlIDDataTable.Rows(k)("IDNo").ToString Then
                        idType = xmlIDDataTable.Rows(k)("IDType")
                        Exit For
                    End If
                Next

                hdrrowCnt = hdrrowCnt + 1

                'check header identifier exists in current row
                hdrLastRowIdx = i
                hdrRowNo = CInt(tmpHdrDataTable.Rows(i)("RowNo").ToString)

                ' Trailer entries are resolved after the loop: the loop stops at the first trailer
                ' entry lying after rowNo, which is then hdrLastRowIdx.
                If idType <> "T" Then

                    If rowNo < hdrRowNo Then

                        If i > 0 Then
                            lastNewRecord = False
                            For j As Integer = 1 To tmpHdrDataTable.Rows.Count - 1

                                If (i - j) < 0 Then
                                    Exit For
                                End If

                                ' The step back compares column names only, so the previous entry
                                ' may come from another identifier that has a column of the same
                                ' name.
                                If ColumnName = tmpHdrDataTable.Rows(i - j)("ColName").ToString Then
                                    defValue = ""
                                    hdrdatavalue = tmpHdrDataTable.Rows(i - j)("DataValue").ToString
                                    repeat = tmpHdrDataTable.Rows(i - j)("Repeat").ToString

                                    ' Read N means first use; Repeat 0 is reported as 1 so the
                                    ' fixed-width converter writes the value on this row.
                                    If tmpHdrDataTable.Rows(i - j)("Read") = "N" Then

                                        If repeat = 0 Then
                                            repeat = 1
                                        End If

                                        tmpHdrDataTable.Rows(i - j)("Read") = "Y"


                                    ElseIf tmpHdrDataTable.Rows(i - j)("Read") = "Y" And repeat = 0 Then
                                        ' A Repeat 0 entry already used gives an empty value, so
                                        ' that header value appears only on the first data row
                                        ' that uses it.
                                        hdrdatavalue = ""
                                    End If
                                    lastNewRecord = True
                                    Exit For
                                End If
                            Next

                            If lastNewRecord = True Then
                                Exit For
                            End If
                        End If

                    ElseIf rowNo > hdrLastRowNo Then


                        ' A data line after the last captured line: search backwards from the last
                        ' entry for this column name, with the same Read rules.
                        lastNewRecord = False
                        For j As Integer = 0 To tmpHdrDataTable.Rows.Count - 1

                            If ColumnName = tmpHdrDataTable.Rows(lastHdrRowCntIdx - j)("ColName").ToString Then
                                defValue = ""
                                hdrdatavalue = tmpHdrDataTable.Rows(lastHdrRowCntIdx - j)("DataValue").ToString
                                repeat = tmpHdrDataTable.Rows(lastHdrRowCntIdx - j)("Repeat").ToString

                                If tmpHdrDataTable.Rows(lastHdrRowCntIdx - j)("Read") = "N" Then

                                    If repeat = 0 Then
                                        repeat = 1
                                    End If

                                    tmpHdrDataTable.Rows(lastHdrRowCntIdx - j)("Read") = "Y"


                                ElseIf tmpHdrDataTable.Rows(lastHdrRowCntIdx - j)("Read") = "Y" And repeat = 0 Then
                                    hdrdatavalue = ""
                                End If
                                lastNewRecord = True
                                Exit For
                            End If
                        Next

                        If lastNewRecord = True Then
                            Exit For
                        End If
                    End If
                Else
                    ' For trailers, stop at the first entry after the data line.
                    If rowNo < hdrRowNo Then
                        Exit For
                    End If
                End If
            End If
        Next

        ' Fallback when exactly one entry exists for this column: it applies wherever it lies,
        ' under the same Read rules, and Repeat 1 and 3 entries keep returning it after first use.
        If hdrrowCnt = 1 And hdrdatavalue = "" Then

            defValue = tmpHdrDataTable.Rows(hdrLastRowIdx)("DataValue").ToString
            repeat = tmpHdrDataTable.Rows(hdrLastRowIdx)("Repeat").ToString

            If tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "N" Then


                If repeat = 0 Then
                    repeat = 1
                End If

                tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y"
                hdrdatavalue = defValue
                Exit Sub

            ElseIf tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y" And repeat = 0 Then

                hdrdatavalue = ""
                Exit Sub
            ElseIf tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y" And repeat = 1 Then
                hdrdatavalue = defValue
                Exit Sub
            ElseIf tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y" And repeat = 3 Then
                hdrdatavalue = defValue
                Exit Sub
            End If

        ElseIf hdrrowCnt > 1 And hdrdatavalue = "" Then
            ' Several entries but none chosen: a header column gets an empty value with the last
            ' entry's Repeat, while a trailer column uses the entry at hdrLastRowIdx under the
            ' Read rules.
            hdrdatavalue = defValue

            If idType <> "T" Then
                repeat = tmpHdrDataTable.Rows(tmpHdrDataTable.Rows.Count - 1)("Repeat").ToString
                Exit Sub
            Else
                defValue = tmpHdrDataTable.Rows(hdrLastRowIdx)("DataValue").ToString
                repeat = tmpHdrDataTable.Rows(hdrLastRowIdx)("Repeat").ToString
                If tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "N" Then

                    If repeat = 0 Then
                        repeat = 1
                    End If

                    tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y"
                    hdrdatavalue = defValue
                    Exit Sub
                ElseIf tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y" And repeat = 0 Then
                    hdrdatavalue = ""
                    Exit Sub
                ElseIf tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y" And repeat = 1 Then
                    hdrdatavalue = defValue
                    Exit Sub
                ElseIf tmpHdrDataTable.Rows(hdrLastRowIdx)("Read") = "Y" And repeat = 3 Then
                    hdrdatavalue = defValue
                    Exit Sub
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets chkRecordExist when any column belongs to a D identifier and, only in that case,
    ''' captures every header and trailer value in the source into tmpHdrDataTable for
    ''' ReadHeaderAndTrialerDataById. Each H or T identifier is tested against every line; on a
    ''' match each of its columns is sliced from that line or ColLineNo lines below, typed, and
    ''' stored with its line number, Repeat and a Read flag of N. chkRecordExist is only ever set to
    ''' True here, so the caller has to pass it in as False.
    ''' </summary>
    Private Sub ReadHeaderDataAll(ByRef tmpHdrDataTable As DataTable, ByVal textdatastring() As String, ByVal tmpDataTable As DataTable, ByVal xmlIdDataTable As DataTable, ByVal xmlColDataTable As DataTable, ByRef chkRecordExist As Boolean)
        Dim colname As String = ""
        Dim colNo As String = ""
        Dim coldataType As String = ""
        Dim dataformat As String = ""
        Dim multilineEnd As String = ""
        Dim repeat As String = ""
        Dim idNo As String = ""
        Dim colLineNo As String = ""
        Dim startPosition As Integer = 0
        Dim collength As Integer = 0
        Dim delimColNo As String
        Dim delimstring As String = ""
        Dim textqstring As String = ""
        Dim hdrIdNo As String = ""
        Dim hdrIdstr As String = ""
        Dim hdrIdtype As String = ""
        Dim hdrLinoff As String = ""
        Dim chkSourceString As String = ""
        Dim tmpdatavalue As String = ""
        Dim hdrRow As DataRow
        Dim startlineno As Integer = 0
        Dim endlineno As Integer = 0
        Dim serialcnt As Integer = 0

        ' chkRecordExist becomes True when any column's IDNo names a D identifier.
        For Each dr1 As DataRow In xmlIdDataTable.Rows
            hdrIdNo = dr1("IDNo")
            hdrIdtype = dr1("IDType")
            If hdrIdtype = "D" Then
                For Each dr2 As DataRow In xmlColDataTable.Rows
                    idNo = dr2("IDNo")
                    If hdrIdNo = idNo Then
                        chkRecordExist = True
                    End If
                Next
            End If
        Next
        If chkRecordExist Then

            Dim serialcolrows() As DataRow
            Dim serialhIDNo As String = ""

            serialcolrows = xmlIdDataTable.Select("IDTYpe = 'H'")

            If serialcolrows.Length > 0 Then
                serialhIDNo = serialcolrows(0).Item("IDNO")
            Else
                serialhIDNo = "X"
            End If

            ' S counting: when the first H identifier has any non-S, non-Repeat-2 column, each
            ' captured S value takes the next count, so three header lines give 0000000001,
            ' 0000000002 and 0000000003; otherwise every captured S value is 0000000001.
            serialcolrows = xmlColDataTable.Select("IDNo = '" & serialhIDNo & "' AND Repeat <> 2 AND ColDataType <> 'S'")

            ' Columns of the capture table; all of them, RowNo and Repeat included, hold text.
            tmpHdrDataTable.Columns.Add("IDNo")
            tmpHdrDataTable.Columns.Add("DataValue")
            tmpHdrDataTable.Columns.Add("RowNo")
            tmpHdrDataTable.Columns.Add("ColName")
            tmpHdrDataTable.Columns.Add("Repeat")
            tmpHdrDataTable.Columns.Add("Read")

            For Each dr As DataRow In xmlIdDataTable.Rows

                hdrIdNo = dr("IDNo")
                hdrIdstr = dr("IDString")
                hdrIdtype = dr("IDType")
                hdrLinoff = dr("LineOffset")
                ' D identifiers are skipped; only header and trailer values are captured.
                If hdrIdtype = "H" Or hdrIdtype = "T" Then 'check identifier is header or trailer

                    Dim rowCnt As Integer = -1

                    For j As Integer = 0 To tmpDataTable.Rows.Count - 1
                        rowCnt = rowCnt + 1
                        If rowCnt = tmpDataTable.Rows.Count Then
                            Exit For
                        End If

                        chkSourceString = tmpDataTable.Rows(rowCnt)(0).ToString
                        'check each Header identifier
                        If CheckSourceFileWithIdentifierType(hdrIdstr, tmpDataTable.Rows(rowCnt)(0).ToString()) Then
                            ' Every column is visited, but only those owned by this identifier are
                            ' captured.
                            For Each dr1 As DataRow In xmlColDataTable.Rows


                                colname = dr1("ColName")
                                colNo = IIf(dr1("ColNo") Is DBNull.Value, "", dr1("ColNo"))
                                coldataType = dr1("ColDataType")
                                dataformat = IIf(dr1("DataFormat") Is DBNull.Value, "", dr1("DataFormat"))
                                multilineEnd = IIf(dr1("MultiLineEnd") Is DBNull.Value, "", dr1("MultiLineEnd"))
                                repeat = dr1("Repeat")
                                idNo = dr1("IDNo")
                                colLineNo = dr1("ColLineNo")
                                startPosition = dr1("Start").ToString()
                                collength = dr1("ColLength")
                                delimColNo = IIf(dr1("DelimColNo") Is DBNull.Value, "", dr1("DelimColNo"))
                                delimstring = IIf(dr1("Delimiter") Is DBNull.Value, "", dr1("Delimiter"))
                                textqstring = IIf(dr1("TextQualifier") Is DBNull.Value, "", dr1("TextQualifier"))

                                If hdrIdNo = idNo Then 'get column information with header identifier id

                                    ' Same slicing rule as elsewhere: the rest of the line when
                                    ' the field overruns it, an empty value when Start lies past
                                    ' the end.
                                    If colLineNo = 0 Then  'check column has line no or not and get data from same line
                                        'read header data from same identifier 

                                        Try

                                            chkSourceString = textdatastring(rowCnt).ToString

                                            If (startPosition + collength) > chkSourceString.Length Then
                                                tmpdatavalue = chkSourceString.Substring(startPosition, (chkSourceString.Length - startPosition))
                                            Else
                                                tmpdatavalue = textdatastring(rowCnt).Substring(startPosition, collength)
                                            End If


                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try

                                    Else 'column has line no then get column data from another line no
                                        Try

                                            ' A ColLineNo pointing past the end throws and gives
                                            ' an empty value.
                                            chkSourceString = textdatastring(rowCnt + colLineNo).ToString()


                                            If (startPosition + collength) > chkSourceString.Length Then
                                                tmpdatavalue = chkSourceString.Substring(startPosition, (chkSourceString.Length - startPosition))
                                            Else
                                                tmpdatavalue = textdatastring(rowCnt + colLineNo).Substring(startPosition, collength)
                                            End If

                                        Catch ex As Exception
                                            tmpdatavalue = ""
                                        End Try


                                    End If


                                    Select Case coldataType

                                        Case "T"
                                            ' Text is trimmed here whatever DataFormat says.
                                            tmpdatavalue = tmpdatavalue.ToString.Trim

                                        Case "N"
                                            ' Numbers are normalised through Double, 0012.50
                                            ' becoming 12.5, with no comma formatting; non-numeric
                                            ' text is kept and no error is logged.
                                            If IsNumeric(tmpdatavalue) Then
                                                tmpdatavalue = CDbl(tmpdatavalue)
                                            End If

                                        Case "M"
                                            ' Multi-line header values are collected from the
                                            ' lines after the identifier line; the starting value
                                            ' is empty, so the identifier line's own slice is not
                                            ' part of the result.
                                            endlineno = tmpDataTable.Rows.Count - 1
                                            startlineno = rowCnt
                                            tmpdatavalue = ""
                                            ' The arguments run from rowCnt (the start) to the
                                            ' last line (the end).
                                            tmpdatavalue = CheckMultilineEnd(hdrIdstr, xmlIdDataTable, textdatastring, tmpDataTable, colname, startlineno, endlineno, startPosition, collength, dataformat, multilineEnd, repeat, tmpdatavalue)

                                        Case "S"
                                            If serialcolrows.Length > 0 Then
                                                serialcnt = serialcnt + 1
                                            End If
                                            If serialcnt = 0 Then
                                                serialcnt = serialcnt + 1
                                            End If
                                            tmpdatavalue = serialcnt.ToString.PadLeft(10, "0")
                                    End Select

                                    'SAVE HEADER DATA

                                    hdrRow = tmpHdrDataTable.NewRow
                                    hdrRow("IDNo") = idNo

                                    ' Repeat 3 records a blank header value as Empty, so data rows
                                    ' can tell a blank header apart from no header and clear the
                                    ' cell.
                                    If repeat = 3 And tmpdatavalue.Trim = "" Then
                                        hdrRow("DataValue") = "Empty"
                                    Else
                                        hdrRow("DataValue") = tmpdatavalue
                                    End If

                                    ' RowNo is the 0-based line where the identifier matched, even
                                    ' when the value came from a ColLineNo line below it.
                                    hdrRow("RowNo") = rowCnt
                                    hdrRow("ColName") = colname
                                    hdrRow("Repeat") = repeat
                                    ' N until ReadHeaderAndTrialerDataById hands the entry to a
                                    ' data row.
                                    hdrRow("Read") = "N"
                                    tmpHdrDataTable.Rows.Add(hdrRow)

                                End If

                            Next

                        End If

                    Next
                End If

            Next


        End If

    End Sub

    ''' <summary>
    ''' Tests a source line against an identifier pattern, character by character from the start of
    ''' the line. _ matches a space, ? any non-space, # a digit, @ an ASCII letter, a space any
    ''' character, and any other character itself; &lt;EMPTY LINE&gt; matches a whitespace-only
    ''' line. Once the pattern is used up after a match, the rest of the line is accepted, so the
    ''' pattern works as a prefix: H## matches H12 ABC but not HX2.
    ''' </summary>
    Private Function CheckSourceFileWithIdentifierType(ByVal idString As String, ByVal txtdata As String) As Boolean
        Dim chkOK As Boolean = False
        Dim i As Integer = -1
        Dim asciivalue As Integer = 0
        Dim idstr As String = ""

        If idString.Trim = "<EMPTY LINE>" Then
            If txtdata.ToString.Trim = "" Then
                chkOK = True
            Else
                chkOK = False
            End If

            Return chkOK

        Else

            ' Empty text matches no pattern other than <EMPTY LINE>, and an empty pattern matches
            ' no text.
            If String.IsNullOrEmpty(txtdata) Then
                chkOK = False
            Else
                ' check source is same as idstring
                If idString.TrimEnd.Length > txtdata.Length Then
                    ' Text shorter than the trimmed pattern is padded with spaces, so pattern
                    ' positions beyond the text meet spaces: INV against IN fails at V, while IN_
                    ' against IN matches.
                    Dim strlength = idString.TrimEnd.Length
                    txtdata = txtdata.PadRight(strlength, " ")
                End If

                Dim idLen As Integer = idString.Length - 1
                For j As Integer = 0 To txtdata.Length - 1
                    asciivalue = 0

                    ' <NEW PAGE> is compared with every character of the text, each of which has
                    ' to be a form feed.
                    If idString.Trim = "<NEW PAGE>" Then
                        idstr = idString.Trim
                    Else
                        i = i + 1
                        ' Past the end of the pattern the remaining characters are treated as
                        ' matched by a space, which accepts anything.
                        If i > (idString.Length - 1) Then
                            If chkOK Then
                                idstr = " "
                            Else
                                Exit For
                            End If

                        Else
                            idstr = idString.Chars(i)
                        End If
                    End If

                    Select Case idstr
                        Case "_" 'underscore
                            If txtdata.Chars(j) = " " Then ' an underscore matches a blank
                                chkOK = True
                                Continue For
                            Else
                                chkOK = False
                                Exit For
                            End If
                        Case "?"
                            If txtdata.Chars(j) <> " " Then 'any char but blank is ok
                                chkOK = True
                                Continue For
                            Else
                                chkOK = False
                                Exit For
                            End If
                        Case " "
                            ' A space in the pattern accepts any character, since every
                            ' character's string form has length 1.
                            If txtdata.Chars(j).ToString.Length <> 0 Then
                                chkOK = True
                                Continue For
                            Else
                                chkOK = False
                                Exit For
                            End If
                        Case "@"
                            asciivalue = Asc(txtdata.Chars(j))
                            ' Only ASCII A to Z and a to z count as letters; accented letters
                            ' fail.
                            If ((asciivalue >= 65) And (asciivalue <= 90)) Or ((asciivalue >= 97) And (asciivalue <= 122)) Then
                                chkOK = True
                                Continue For
                            Else
                                chkOK = False
                                Exit For
                            End If
                        Case "#"
                            If IsNumeric(txtdata.Chars(j).ToString) Then
                                chkOK = True
                                Continue For
                            Else
                                chkOK = False
                                Exit For
                            End If
                            ' New Page
                        Case "<NEW PAGE>"
                            If txtdata.Chars(j).ToString = vbFormFeed Then
                                chkOK = True
                                Continue For
                            Else
                                chkOK = False
                                Exit For
                            End If
                        Case "<Line n,m>"
                            Continue For
                        Case Else
                            ' Any other pattern character has to equal the text character.
                            If txtdata.Chars(j).ToString = idstr Then
                                chkOK = True
                            Else
                                chkOK = False
                                Exit For
                            End If
                    End Select
                Next

                Return chkOK

            End If

            Return False

        End If
    End Function

    ''' <summary>
    ''' Loads filename into this object through LoadFromFile, which replaces every setting and both
    ''' collections, then exposes the definition as three DataTables: identifiers (IDNo, IDString,
    ''' IDType, LineOffset), the distinct column names in order of first appearance, and every
    ''' column definition in collection order. duplicateColName reports whether any column name
    ''' occurs more than once, which sends fixed-width conversion down a different route.
    ''' </summary>
    Private Sub ReadDefinationFile(ByVal filename As String, _
                                   ByRef idDataTable As DataTable, _
                                   ByRef hdrDataTable As DataTable, _
                                   ByRef colDataTable As DataTable, _
                                   ByRef duplicateColName As Boolean)
        LoadFromFile(filename)
        With Me.IdentifierCollection
            idDataTable = New DataTable
            idDataTable.Columns.Add("IDNo")
            idDataTable.Columns.Add("IDString")
            idDataTable.Columns.Add("IDType")
            idDataTable.Columns.Add("LineOffset")
            Dim Row As DataRow
            For Each id As Identifier In Me.IdentifierCollection
                Row = idDataTable.NewRow
                Row.Item(0) = id.IDNo
                Row.Item(1) = id.IDString
                Row.Item(2) = id.IDType
                Row.Item(3) = id.LineOffset
                idDataTable.Rows.Add(Row)
            Next
        End With

        With Me.ColumnCollection

            Dim chkdupName As Boolean = False
            duplicateColName = False
            hdrDataTable = New DataTable
            hdrDataTable.Columns.Add("ColName")

            Dim Row As DataRow
            For Each col As Column In Me.ColumnCollection
                Row = hdrDataTable.NewRow
                Row.Item(0) = col.ColName

                If hdrDataTable.Rows.Count = 0 Then
                    hdrDataTable.Rows.Add(Row)
                Else
                    chkdupName = False
                    For dupcol As Integer = 0 To hdrDataTable.Rows.Count - 1
                        ' A repeated name is left out of the name table and sets duplicateColName;
                        ' the full definition table below still keeps every entry.
                        If hdrDataTable.Rows(dupcol)("ColName") = col.ColName Then
                            chkdupName = True
                            If Not duplicateColName Then
                                duplicateColName = True
                            End If
                            Exit For
                        End If
                    Next
                    If Not chkdupName Then
                        hdrDataTable.Rows.Add(Row)
                    End If
                End If
            Next

            ' All columns are untyped text; the converters rely on VB's implicit conversions when
            ' they compare or compute with these values.
            colDataTable = New DataTable
            colDataTable.Columns.Add("ColName")
            colDataTable.Columns.Add("ColNo")
            colDataTable.Columns.Add("ColDataType")
            colDataTable.Columns.Add("DataFormat")
            colDataTable.Columns.Add("MultiLineEnd")
            colDataTable.Columns.Add("Repeat")

            colDataTable.Columns.Add("IDNo")
            colDataTable.Columns.Add("ColLineNo")
            colDataTable.Columns.Add("Start")
            colDataTable.Columns.Add("ColLength")
            colDataTable.Columns.Add("DelimColNo")
            colDataTable.Columns.Add("Delimiter")
            colDataTable.Columns.Add("TextQualifier")
            Dim dr As DataRow
            For Each col As Column In Me.ColumnCollection
                dr = colDataTable.NewRow
                dr.Item(0) = col.ColName
                dr.Item(1) = col.ColNo
                dr.Item(2) = col.ColDataType
                dr.Item(3) = col.DataFormat
                dr.Item(4) = col.MultiLineEnd
                dr.Item(5) = col.Repeat

                dr.Item(6) = col.IDNo
                dr.Item(7) = col.ColLineNo
                dr.Item(8) = col.Start
                dr.Item(9) = col.ColLength
                dr.Item(10) = col.DelimColNo
                dr.Item(11) = col.Delimiter
                dr.Item(12) = col.TextQualifier
                colDataTable.Rows.Add(dr)
            Next

        End With

    End Sub

    ''' <summary>
    ''' Rereads filename into the given text box, collapsing each CR CR LF into a single CR: a, CR,
    ''' CR, LF, b becomes a, CR, b.
    ''' </summary>
    Private Sub ReadSourceFile(ByVal filename As String, ByRef textfile As RichTextBox)
        Dim textdatafile As New RichTextBox

        Dim fileEncoding As Encoding = HelperModule.GetFileEncoding(filename)
        Dim Reader As StreamReader = New StreamReader(filename, fileEncoding)
        textfile.Text = Reader.ReadToEnd().Replace(vbCr & vbCr & vbLf, vbCr) 'Replace Double CR to Single CR
        Reader.Close()
        Reader.Dispose()

    End Sub

#Region " Serializer / DeSerializer "

    ''' <summary>
    ''' Serializes this object with XmlSerializer into filename.tmp, reads the XML back, passes it
    ''' through HelperModule.AESEncrypt, writes the result to filename and deletes the temporary
    ''' file. LoadFromFile reverses these steps, so the two have to change together.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)
        Dim file As String
        Dim p As System.IO.FileStream
        Dim sr As System.IO.StreamReader
        Dim fin As String, fin1 As String

        ' FileMode.Create overwrites an existing filename.tmp.
        file = filename & ".tmp"
        Dim XmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(UnstructuredFileConverter))
        p = System.IO.File.Open(file, IO.FileMode.Create)

        ' XmlSerializer writes the public read/write properties, both collections included.
        XmlSerializer.Serialize(p, Me)
        p.Close()

        sr = System.IO.File.OpenText(file)
        fin = sr.ReadToEnd()
        fin1 = HelperModule.AESEncrypt(fin)
        sr.Close()

        ' WriteAllText replaces any existing file at filename.
        System.IO.File.WriteAllText(filename, fin1)
        System.IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' Reads the whole file, passes it through HelperModule.AESDecrypt, encodes the XML as UTF-8
    ''' and deserializes it into a new object whose values Clone copies into this instance. Any
    ''' failure in reading, decrypting or deserializing propagates to the caller; ReadDefinationFile
    ''' calls this on every conversion.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)
        ' Open the file containing the data that you want to deserialize.
        Dim tfilei As String = filename & ".tmpRead"
        Dim p As StreamReader
        Dim fin As String, asStream As MemoryStream, fin1 As String
        p = System.IO.File.OpenText(filename)
        fin1 = p.ReadToEnd()
        fin = HelperModule.AESDecrypt(fin1)

        p.Close()
        Dim b() As Byte
        b = System.Text.Encoding.UTF8.GetBytes(fin)
        asStream = New MemoryStream(b)
        asStream.Position = 0

        Dim XmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(UnstructuredFileConverter))
        Dim converter As UnstructuredFileConverter
        ' Deserialize returns Object, and the assignment converts it implicitly.
        converter = XmlSerializer.Deserialize(asStream)
        ' Clone is what makes the loaded settings visible on this instance.
        Clone(converter)
    End Sub

    ''' <summary>
    ''' Copies the eight settings and both collections from obj into this instance; obj has to be an
    ''' UnstructuredFileConverter, otherwise CType throws InvalidCastException.
    ''' </summary>
    Protected Sub Clone(ByVal obj As Object)

        Dim converter As UnstructuredFileConverter = CType(obj, UnstructuredFileConverter)
        Me.CreatedDate = converter.CreatedDate
        Me.DefinitionFile = converter.DefinitionFile
        Me.DefinitionDesc = converter.DefinitionDesc
        Me.SourceFileType = converter.SourceFileType
        Me.SourceFile = converter.SourceFile
        Me.Delimiter = converter.Delimiter
        Me.TextQualifier = converter.TextQualifier
        Me.ImportFirstLine = converter.ImportFirstLine
        Me.IdentifierCollection = converter.IdentifierCollection
        Me.ColumnCollection = converter.ColumnCollection

    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' True for Nothing and for text that is empty after trimming.
    ''' </summary>
    Public Function IsNothingOrEmptyString(ByVal text As String) As Boolean
        If (text Is Nothing) Then
            Return True

        End If

        If (text.Trim().Length = 0) Then
            Return True

        End If
        Return False

    End Function

    ''' <summary>
    ''' Splits expression on delimiter while ignoring delimiters inside qualifier pairs, then trims
    ''' each piece and strips one pair of surrounding qualifiers. With delimiter , and qualifier ",
    ''' the line a, "b,c" ,d gives a, b,c and d. An empty qualifier splits on every delimiter.
    ''' </summary>
    Public Function SplitString(ByVal expression As String, ByVal delimiter As String, ByVal qualifier As String, ByVal ignoreCase As Boolean) As String()
        Dim options As Global.System.Text.RegularExpressions.RegexOptions = (RegexOptions.Multiline Or RegexOptions.Compiled)
        Dim expressionout As String
        If (Me.IsNothingOrEmptyString(qualifier)) Then
            expressionout = String.Format("{0}", Regex.Escape(delimiter))
        Else
            ' The lookahead requires an even number of qualifier characters between the delimiter
            ' and the end of the text, which holds only for a delimiter outside a quoted field.
            expressionout = String.Format("{0}(?=(?:[^{1}]*{1}[^{1}]*{1})*(?![^{1}]*{1}))", Regex.Escape(delimiter), Regex.Escape(qualifier))
        End If

        ' IgnoreCase only matters for delimiters or qualifiers containing letters.
        If (ignoreCase) Then
            options = (options Or RegexOptions.IgnoreCase)
        End If

        Dim expression2 As New Regex(expressionout, options)
        Dim strArray As String() = expression2.Split(expression)

        Dim z As Integer
        For z = 0 To UBound(strArray, 1)
            ' Each piece is trimmed, and after the qualifiers are stripped the inner text is
            ' trimmed again.
            strArray(z) = Trim(strArray(z))
            If strArray(z) <> "" Then
                If qualifier IsNot Nothing Then
                    If Left(strArray(z), 1) = qualifier And Right(strArray(z), 1) = qualifier Then
                        strArray(z) = Trim(Mid(strArray(z), 2, Len(strArray(z)) - 2))
                        ' Doubled qualifiers inside a field collapse to one, but only for " and ';
                        ' other qualifiers keep their doubled form.
                        If qualifier = """" Then
                            strArray(z) = Replace(strArray(z), """""", """")
                        ElseIf qualifier = "'" Then
                            strArray(z) = Replace(strArray(z), "''", "'")
                        End If
                    End If
                End If
            End If
        Next

        Return strArray
    End Function

#End Region

    ''' <summary>
    ''' Looks up an identifier by IDNo after locating it in rawData, a comma-separated list of
    ''' entries such as IDNo_lineNumber. The first entry starting with currentID supplies the line
    ''' number after its first underscore: for D1 in H1_4,D1_7 it is 7. StartsWith is a prefix test,
    ''' so D1 also matches an earlier D10_3. No matching entry throws; otherwise the result is the
    ''' first identifier with that IDNo, or Nothing.
    ''' </summary>
    Public Function FindIdentifierObject(ByVal currentID As String, ByVal rawData As String, ByVal lineOffset As Integer, ByRef tmpTable As DataTable) As Identifier
        Dim ret As Identifier = Nothing
        Dim foundLineNo As Integer = -1
        Dim strlines() As String

        strlines = rawData.Split(",")
        For Lineno As Integer = 0 To strlines.Length - 1
            If strlines(Lineno).StartsWith(currentID) Then
                ' An entry without an underscore yields the whole entry, which then has to convert
                ' to a number.
                foundLineNo = strlines(Lineno).Substring(strlines(Lineno).IndexOf("_") + 1)
                Exit For
            End If
        Next

        Dim curRowString As String
        ' The matched line is read from tmpTable, and a line number beyond its rows throws.
        If foundLineNo > -1 Then
            curRowString = tmpTable.Rows(foundLineNo).Item(0).ToString()

        Else
            Throw New Exception("Curren Row Header ID is not found in source file!")
        End If

        For i As Integer = 0 To _IdentifierCollection.Count - 1
            Dim tmpID As Identifier = _IdentifierCollection.Item(i)
            If tmpID.IDNo = currentID Then
                ret = tmpID
                Exit For
            End If
        Next

        Return ret
    End Function

End Class
