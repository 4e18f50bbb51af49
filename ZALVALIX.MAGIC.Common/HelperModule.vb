Imports System.Data.SqlServerCe
Imports System.Globalization
Imports System.IO
Imports System.Management
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Resources
Imports System.Xml
Imports System.Globalization.NumberFormatInfo
Imports System.Globalization.NumberStyles


''' <summary>
''' Helper routines for a tool that converts source files into output files. They validate and split
''' delimited text, check dates, decimals and characters, hash and encrypt strings, keep encrypted
''' daily activity logs, tie the installation to hardware through a license file, and look values up
''' in XML reference files beside the executable. Module state is shared by every caller: public
''' configuration fields, a regex cache reused by Split, and DataSets for the IFSC and bank holiday
''' checks that load on first use and are released by DisposeXMLValidationData. Log entries pass
''' through AESEncrypt when written and AESDecrypt when read, one encrypted entry per line, so both
''' sides must keep identical parameters. License files are produced and checked from the same WMI
''' hardware query, so any change to its output format affects both.
''' </summary>
Public Module HelperModule

#Region " Global variables "
    ''' <summary>
    ''' Used with fixed formats for log file names, the archive cut-off names and the activity
    ''' timestamp, so digits and the '/' date separator do not change with the machine's regional
    ''' settings. The date validation functions declare a local of the same name holding the
    ''' invariant culture, which hides this field inside them.
    ''' </summary>
    Public enUSCulture As CultureInfo = New CultureInfo("en-US")
    Public isOldMagicXMLFile As Boolean = False
    Public GIROMSTName As String = "MalaysiaGIRO"
    Public Enum OFTVALSelection
        DWNLDFILE
        SKIPVAL
        CONTVAL
    End Enum
    Public GCMSPLUSCOUNTRY As String = ""
    Public GCMSPLUS_IN_AMT As Double = -1
    Public GCMSPLUSISOCOUNTRY As String = ""
    Public CMSSCOUNTRY As String = ""
    Public GCPCOUNTRY As String = ""
    Public GCP_INV_COUNTRY As String = ""
    Public OFTMSTName As String = "OMAFundsTransfer"
    Public IFSCURL As String = ""
    Public BKHOLIDAYSURL As String = ""
    Public IFSSelection As Integer = -1
    Public BKHDAYSelection As Integer = -1
    Public OutputFileSplittingRecordLimit As Integer = 0
#End Region
#Region " Private Cache Regex Object "
    ''' <summary>
    ''' Compiled Regex objects used by Split, keyed by the pattern text followed by "True" or
    ''' "False" for the ignoreCase flag, so each delimiter and qualifier combination is built and
    ''' compiled once per process and then reused for every line.
    ''' </summary>
    Private _cacheRegexList As New SortedDictionary(Of String, Regex)
#End Region

#Region " Array function "
    ''' <summary>
    ''' Despite its name this is a linear scan, not a binary search, and the array needs no order.
    ''' It returns 1 (not an index) on the first element equal to uvalue after trimming both sides
    ''' and ignoring case under invariant rules, and -1 when none matches; for {" abc ", "X"} and
    ''' "ABC" the result is 1. Every element is cast to String, and uvalue must not be Nothing
    ''' because Trim is called on it.
    ''' </summary>
    Public Function BinarySearchCI(ByVal uarray As Array, ByVal uvalue As String) As Integer
        For Each val As String In uarray
            If uvalue.Trim.Equals(val.Trim, StringComparison.InvariantCultureIgnoreCase) = True Then
                Return 1
            End If
        Next
        Return -1
    End Function
#End Region
#Region " GnuPG Execution Method "
    ''' <summary>
    ''' Signs and encrypts sInputString through the GnuPG wrapper with fixed originator and
    ''' recipient identities, using the caller's directory as the GnuPG home, and returns the
    ''' wrapper's output text. A non-zero exit code becomes an ApplicationException, so callers get
    ''' either the finished output or an exception; the catch block rethrows without altering the
    ''' exception.
    ''' </summary>
    Public Function EncrypteClientFileUsingGnuPGWrapper(ByVal sInputString As String, ByVal shomeDirectory As String) As String
        Try
            Dim sOutputString As String = ""


            Dim iGnupg As New Cryptography.GnuPG.GnuPGWrapper
            iGnupg.homedirectory = shomeDirectory
            iGnupg.passphrase = "<GNUPG_PASSPHRASE>"
            iGnupg.originator = "EPS_Client"
            iGnupg.recipient = "EPS_Centre"
            iGnupg.command = Cryptography.GnuPG.Commands.SignAndEncrypt

            iGnupg.ExecuteCommand(sInputString, sOutputString)

            ' Checked before returning so a failed run throws instead of handing back whatever
            ' text the wrapper produced.
            If iGnupg.exitcode <> 0 Then
                Throw New ApplicationException("Error found during the payment transmission encryption")
            End If

            Return sOutputString
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region " XML escape/unescape method"
    ''' <summary>
    ''' Wraps the text in a value element and reads it back as XML text, so entity references are
    ''' turned into characters: "a &amp;amp; b" comes back as "a &amp; b". ReadString stops at the
    ''' next tag, which ends the text; a literal '&lt;' in the input is read as markup and ends it
    ''' early or makes the reader throw. Nothing, empty and whitespace-only input is returned
    ''' unchanged without parsing.
    ''' </summary>
    Public Function XMLDecode(ByVal xmlstring As String) As String
        If IsNothingOrEmptyString(xmlstring) Then
            Return xmlstring
        Else
            Dim xmlrdr As New XmlTextReader(New StringReader(String.Format("<value>{0}<value>", xmlstring)))
            ' Read moves onto the opening element, after which ReadString collects the text
            ' content that follows it.
            xmlrdr.Read()
            Dim retvalue As String = xmlrdr.ReadString()
            xmlrdr.Close()
            Return retvalue
        End If
    End Function
#End Region
#Region " Archive Log File Sub "
    ''' <summary>
    ''' Moves every .log file in the log folder whose full path sorts before the path a file named
    ''' for the same day one year ago would have. Because log names are eight-digit yyyyMMdd dates
    ''' (see GetCurrentFileName) and all paths share the same folder prefix, comparing the strings
    ''' compares the dates: a file for the day before the cut-off moves, while the cut-off day
    ''' itself stays. File.Move throws if the Archive folder is missing or already holds a file of
    ''' that name.
    ''' </summary>
    Public Sub ArchiveLogFile()
        Dim logFolder As String = GetLogFolder()
        Dim archiveLogFolder As String = Path.Combine(GetLogFolder(), GetArchieveLogFolder())
        Dim fileNameList As String() = Directory.GetFiles(logFolder, "*.log")
        Dim NameList As List(Of String) = New List(Of String)(fileNameList)
        ' Built with the same separator that Directory.GetFiles and Path.Combine use, so curFile
        ' shares the prefix of every listed path and the comparison comes down to the file names.
        Dim delem As String = Path.DirectorySeparatorChar
        Dim curFile As String
        Dim prevYearAgo As DateTime
        prevYearAgo = DateTime.Now
        prevYearAgo = prevYearAgo.AddYears(-1)
        curFile = logFolder + delem + prevYearAgo.ToString("yyyyMMdd", enUSCulture) + ".log"
        NameList.Sort()
        For Each Str As String In NameList
            If Str < curFile Then
                Dim fi As FileInfo = New FileInfo(Str)
                File.Move(Str, Path.Combine(archiveLogFolder, fi.Name))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies the same cut-off scheme to the Archive folder with a two-year offset, and deletes
    ''' matching files rather than moving them, so an entry spends about a year in the log folder
    ''' and another year in the archive before removal. Directory.GetFiles throws if the archive
    ''' folder does not exist yet.
    ''' </summary>
    Public Sub DeleteArchiveLogFile()
        Dim archiveLogFolder As String = Path.Combine(GetLogFolder(), GetArchieveLogFolder())
        Dim fileNameList As String() = Directory.GetFiles(archiveLogFolder, "*.log")
        Dim NameList As List(Of String) = New List(Of String)(fileNameList)
        Dim delem As String = Path.DirectorySeparatorChar
        Dim curFile As String
        Dim prevYears2Ago As DateTime
        prevYears2Ago = DateTime.Now
        prevYears2Ago = prevYears2Ago.AddYears(-2)
        ' The cut-off name has the form Archive followed by the yyyyMMdd date two years back; any
        ' archived name sorting lower is an older day.
        curFile = archiveLogFolder + delem + prevYears2Ago.ToString("yyyyMMdd", enUSCulture) + ".log"
        NameList.Sort()
        For Each Str As String In NameList
            If Str < curFile Then
                File.Delete(Str)
            End If
        Next
    End Sub
    ''' <summary>
    ''' One log file per calendar day, named by the local date in eight digits; the en-US culture
    ''' keeps the digits and the calendar fixed whatever the regional settings.
    ''' </summary>
    Private Function GetCurrentFileName() As String
        Return DateTime.Now.ToString("yyyyMMdd", enUSCulture) + ".log"
    End Function
#End Region

#Region " Format Source Fields for Duplicates and Spaces "
    ''' <summary>
    ''' Normalises a list of column names in place. A blank or whitespace-only name becomes "Field
    ''' n", with n its 1-based position, and then each later repeat of a name gets a running suffix.
    ''' For {"A", "", "A", "A"} the result is {"A", "Field 2", "A_1", "A_2"}. Comparison is
    ''' case-sensitive, so "a" and "A" both stay as they are.
    ''' </summary>
    Public Sub FormatMapSourceFields(ByRef SourceFields As List(Of String))
        Dim i As Integer
        For i = 0 To SourceFields.Count - 1
            If IsNothingOrEmptyString(SourceFields(i)) Then
                SourceFields(i) = String.Format("Field {0}", (i + 1))
            End If
        Next
        Dim dupCntr As Integer = 0
        ' Only entries after position i are renamed, so a suffixed name that collides with an
        ' existing one is caught when the outer loop reaches it: {"A", "A", "A_1"} becomes {"A",
        ' "A_1", "A_1"} on the first pass and {"A", "A_1", "A_1_1"} on the second. The counter
        ' restarts at 1 for every i.
        For i = 0 To SourceFields.Count - 2
            dupCntr = 1
            For LCtr As Integer = i + 1 To SourceFields.Count - 1
                If SourceFields(i) = SourceFields(LCtr) Then
                    SourceFields(LCtr) = String.Format("{0}_{1}", SourceFields(LCtr), dupCntr)
                    dupCntr += 1
                End If
            Next
        Next
    End Sub
#End Region

#Region " Single Quote and Special CHR escape for DB Operations"
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted literal. IsBankHolidayNew
    ''' uses it to build a DataTable filter, where it's becomes it''s. Blank input is returned as it
    ''' is.
    ''' </summary>
    Public Function EscapeSingleQuote(ByVal StringValue As String) As String
        If IsNothingOrEmptyString(StringValue) Then Return StringValue
        Return StringValue.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Returns the name in square brackets with every ']' written as "\]", so Amount] becomes
    ''' [Amount\]]. Blank names are returned without brackets.
    ''' </summary>
    Public Function EscapeSpecialCharsForColumnName(ByVal ColumnName As String) As String
        If IsNothingOrEmptyString(ColumnName) Then Return ColumnName
        Return String.Format("[{0}]", ColumnName.Replace("]", "\]"))
    End Function
#End Region

#Region " File Encoding"

    ''' <summary>
    ''' Validate the given text file encoding.
    ''' </summary>
    ''' <param name="FileName">file path - text file to be validated</param>
    ''' <returns>
    ''' <para>Valid types of text file encoding can be determined by verifying the returned value as follows:</para>
    ''' <para>Thai - CP874</para>
    ''' <para>Big-Endian (Unicode) - UTF-16BE</para>
    ''' <para>Little-Endian (Unicode) - UTF-16LE</para>
    ''' <para>UTF8 (Unicode) - UTF-8</para>
    ''' <para>JP - Shift-JIS</para>
    ''' </returns>
    Public Function GetFileEncoding(ByVal FileName As String) As Encoding
        ' Looks for a byte-order mark. Each candidate's preamble is compared with the first bytes
        ' of the file, rewinding the stream for every candidate, and the first candidate whose
        ' whole preamble matches is kept while later ones are skipped. ReadByte returns -1 at end
        ' of file, which equals no byte value, so a file shorter than a preamble cannot match it.
        ' Any IOException, including a missing file, is swallowed and the result falls back to
        ' UTF-8.
        Dim FEncoding As Encoding = Nothing
        Dim FInfo As New FileInfo(FileName)

        Dim FStream As FileStream = Nothing
        Try
            FStream = FInfo.OpenRead
            ' The order of this array decides which encoding wins when more than one preamble
            ' matches the start of the file.
            Dim Encodings() As Encoding = New Encoding() {Encoding.GetEncoding(874), Encoding.BigEndianUnicode, Encoding.Unicode, Encoding.UTF8, Encoding.GetEncoding("Shift-JIS")}
            For cnt As Integer = 0 To Encodings.Length - 1 ' Loop through the encodings until found one...
                If FEncoding Is Nothing Then
                    ' Loop through preamble bytes.
                    FStream.Position = 0
                    Dim Preamble() As Byte = Encodings(cnt).GetPreamble
                    Dim Found As Boolean = True
                    For b As Integer = 0 To Preamble.Length - 1
                        ' And (not AndAlso) evaluates both sides, so every preamble byte is read
                        ' even after a mismatch; the result is True only when all bytes matched.
                        Found = Found And (Preamble(b) = FStream.ReadByte)
                    Next
                    If Found Then ' Found it asssign the found encoding and exit loop...
                        FEncoding = Encodings(cnt)
                    End If
                End If
            Next
        Catch ioEx As IOException
        Finally
            ' Closing in Finally releases the file whether or not the loop threw.
            If FStream IsNot Nothing Then FStream.Close()
        End Try

        ' If Nothing found return the default generic file encoding used by windows notepad UTF-8.
        If FEncoding Is Nothing Then FEncoding = Encoding.UTF8

        Return FEncoding
    End Function

#End Region

    ''' <summary>
    ''' Runs a query against a SQL Server Compact database and returns the first column of the
    ''' single result row as a string. Zero rows or several rows are reported as the marker strings
    ''' "#No Row" and "#Multiple Row", so callers must test for those before using the value. A
    ''' single row whose first cell is DBNull makes CStr throw.
    ''' </summary>
    Public Function QueryTable(ByVal strQuery As String, ByVal strConnectionString As String) As String
        Dim dtResult As New DataTable
        Dim alDbList As New List(Of String)

        Dim scnSdf As New SqlCeConnection(strConnectionString)
        ' Opened before the Try, so a failure to open propagates directly, and only a connection
        ' that opened is closed in the Finally.
        scnSdf.Open()

        Try

            Dim sqlCmd As SqlCeCommand = scnSdf.CreateCommand()
            sqlCmd.CommandText = strQuery
            ' Loading the whole reader into a DataTable lets the row count be checked after the
            ' connection is closed.
            dtResult.Load(sqlCmd.ExecuteReader())

        Catch ex As Exception
            Throw ex
        Finally
            scnSdf.Close()
        End Try


        If dtResult.Rows.Count = 1 Then
            'management is require only per row 1st cell be read
            Return CStr(dtResult.Rows(0).Item(0))
        ElseIf dtResult.Rows.Count > 1 Then
            Return "#Multiple Row"
        ElseIf dtResult.Rows.Count < 1 Then
            Return "#No Row"
        End If

        Return ""
    End Function

#Region " Check data null or empty "

    ''' <summary>
    ''' Whitespace-only text counts as empty: "   " returns True, " x " returns False.
    ''' </summary>
    Public Function IsNothingOrEmptyString(ByVal text As String) As Boolean
        If text Is Nothing Then
            Return True
        ElseIf text.Trim().Length = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Object overload: Nothing and DBNull.Value count as empty, and any other value is judged by
    ''' its ToString text, so the number 0 ("0") is not empty. String arguments bind to the String
    ''' overload instead.
    ''' </summary>
    Public Function IsNothingOrEmptyString(ByVal text As Object) As Boolean
        If text Is Nothing Then
            Return True
        ElseIf text Is DBNull.Value Then
            Return True
        ElseIf IsNothingOrEmptyString(text.ToString) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region " GIRO CCP Split "
    ''' <summary>
    ''' Splits one line on a delimiter, leaving delimiters inside qualifier-enclosed sections alone,
    ''' then strips the qualifiers from each field. Whitespace-only input returns Nothing rather
    ''' than an empty array, and a Nothing expression throws on Trim. With a qualifier, an odd
    ''' number of qualifier characters in the line throws before any splitting.
    ''' </summary>
    Public Function Split(ByVal expression As String, ByVal delimiter As String, ByVal qualifier As String, ByVal ignoreCase As Boolean) As String()
        Dim res() As String = Nothing
        Dim icnt As Integer
        Dim regex_options As RegexOptions = RegexOptions.Compiled Or RegexOptions.Multiline
        Dim pattern As String
        Dim regex_key As String
        If expression.Trim.Length > 0 Then
            If IsNothingOrEmptyString(qualifier) Then
                pattern = String.Format("{0}", Regex.Escape(delimiter))
            Else
                ' CharOccurrence takes a Char, so only the first character of qualifier is
                ' counted; the lookahead pattern below depends on qualifiers being balanced.
                If (CharOccurrence(expression, qualifier) <> True) Then
                    Throw New Exception("There is an extra enclosure character found in the line no: ")
                End If
                ' The lookahead lets the delimiter match only when the rest of the line holds an
                ' even number of qualifier characters, meaning the delimiter lies outside any
                ' enclosed section. For a,"b,c",d with delimiter "," and qualifier '"', the first
                ' comma sees two quotes ahead and splits, the comma inside sees one and does not,
                ' and the last sees none and splits, giving a / "b,c" / d.
                pattern = String.Format("{0}(?=(?:[^{1}]*{1}[^{1}]*{1})*(?![^{1}]*{1}))", Regex.Escape(delimiter), Regex.Escape(qualifier))
            End If
            If ignoreCase Then regex_options = regex_options Or RegexOptions.IgnoreCase Or RegexOptions.Compiled


            ' The key includes ignoreCase because the same pattern compiled with different options
            ' is a different Regex; a cached entry is never replaced.
            regex_key = String.Format("{0}{1}", pattern, ignoreCase.ToString())
            If _cacheRegexList.ContainsKey(regex_key) = False Then _cacheRegexList.Add(regex_key, New Regex(pattern, regex_options))
            res = _cacheRegexList(regex_key).Split(expression)
            For icnt = 0 To UBound(res)
                res(icnt) = res(icnt)
                If Not res(icnt) = "" Then
                    ' A Nothing qualifier skips this pass; an empty qualifier string enters it but
                    ' cannot match, because Left of a non-empty field is never empty.
                    If Not qualifier Is Nothing Then ' Do another round of parsing on the field
                        ' A field that both starts and ends with the qualifier loses the outer
                        ' pair, and for double or single quotes each doubled quote inside
                        ' collapses to one: the field "say ""hi""" becomes say "hi". Fields that
                        ' are only partly enclosed keep all their characters.
                        If Left(res(icnt), 1) = qualifier And Right(res(icnt), 1) = qualifier Then
                            res(icnt) = Mid(res(icnt), 2, Len(res(icnt)) - 2)
                            If qualifier = """" Then
                                res(icnt) = Replace(res(icnt), """""", """")
                            ElseIf qualifier = "'" Then
                                res(icnt) = Replace(res(icnt), "''", "'")
                            End If
                        End If
                    End If
                End If
            Next icnt
        End If
        Return res
    End Function
#End Region

#Region " Data type validation "
    ''' <summary>
    ''' Checks value against a format written in INI style: YYYY, YY and DD become the .NET tokens
    ''' yyyy, yy and dd, while MM already means month. With isLeadingZero True, dd and MM become d
    ''' and M, which also accept a one-digit day or month. ParseExact with the invariant culture
    ''' must consume the whole value, and any exception, including a Nothing value or format, gives
    ''' False.
    ''' </summary>
    Public Function IsDateDataType(ByVal value As String, ByVal dateFormat As String, Optional ByVal isLeadingZero As Boolean = False) As Boolean
        Dim enUSCulture As CultureInfo = CultureInfo.InvariantCulture
        Try
            'Change date format depend on INI file format
            dateFormat = dateFormat.Replace("YYYY", "yyyy").Replace("YY", "yy").Replace("DD", "dd")
            If isLeadingZero = True Then
                dateFormat = dateFormat.Replace("dd", "d").Replace("MM", "M")
            End If
            Dim parsedDate As DateTime = DateTime.ParseExact(value, dateFormat, enUSCulture)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same check as the full overload, but the parsed date is thrown away.
    ''' </summary>
    Public Function IsDateDataType(ByVal value As String, ByVal dateSeparator As String, ByVal dateFormat As String, ByVal isLeadingZero As Boolean) As Boolean
        Dim output As DateTime = Nothing
        Return IsDateDataType(value, dateSeparator, dateFormat, output, isLeadingZero)
    End Function

    ''' <summary>
    ''' Builds a .NET format from a format code and separator setting, then parses value exactly
    ''' with the invariant culture, storing the date in output only on success. "&lt;Space&gt;"
    ''' strips every space from value and uses no separator; in the leading-zero branch "No Space"
    ''' also means no separator. Any exception returns False with output left as it was.
    ''' </summary>
    Public Function IsDateDataType(ByVal value As Object, ByVal dateSeparator As String, ByVal dateFormat As String, ByRef output As DateTime, Optional ByVal isLeadingZero As Boolean = True) As Boolean
        Dim enUSCulture As CultureInfo = CultureInfo.InvariantCulture

        ' value is an Object here, so Replace is resolved at run time and value must be a String
        ' for it to succeed.
        If dateSeparator = "<Space>" Then
            value = value.Replace(" ", "")
            dateSeparator = ""
        End If
        Try
            ' True selects fixed two-digit day and month tokens; False selects single-letter
            ' tokens that accept values with or without leading zeros. A format code that is not
            ' listed passes through unchanged and is used as the .NET pattern exactly as given.
            If (isLeadingZero) Then
                Select Case dateFormat
                    Case "DDMMYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "ddMMyy"
                        Else
                            dateFormat = "dd" & dateSeparator & "MM" & dateSeparator & "yy"
                        End If
                    Case "DDMMMYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "ddMMMyy"
                        Else
                            dateFormat = "dd" & dateSeparator & "MMM" & dateSeparator & "yy"
                        End If
                    Case "DDMMYYYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "ddMMyyyy"
                        Else
                            dateFormat = "dd" & dateSeparator & "MM" & dateSeparator & "yyyy"
                        End If
                    Case "DDMMMYYYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "ddMMMyyyy"
                        Else
                            dateFormat = "dd" & dateSeparator & "MMM" & dateSeparator & "yyyy"
                        End If
                    Case "MMDDYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "MMddyy"
                        Else
                            dateFormat = "MM" & dateSeparator & "dd" & dateSeparator & "yy"
                        End If
                    Case "MMMDDYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "MMMddyy"
                        Else
                            dateFormat = "MMM" & dateSeparator & "dd" & dateSeparator & "yy"
                        End If
                    Case "MMDDYYYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "MMddyyyy"
                        Else
                            dateFormat = "MM" & dateSeparator & "dd" & dateSeparator & "yyyy"
                        End If
                    Case "MMMDDYYYY"
                        If dateSeparator = "No Space" Then
                            dateFormat = "MMMddyyyy"
                        Else
                            dateFormat = "MMM" & dateSeparator & "dd" & dateSeparator & "yyyy"
                        End If
                    Case "YYMMDD"
                        If dateSeparator = "No Space" Then
                            dateFormat = "yyMMdd"
                        Else
                            dateFormat = "yy" & dateSeparator & "MM" & dateSeparator & "dd"
                        End If
                    Case "YYYYDDMM"
                        If dateSeparator = "No Space" Then
                            dateFormat = "yyyyddMM"
                        Else
                            dateFormat = "yyyy" & dateSeparator & "dd" & dateSeparator & "MM"
                        End If
                    Case "YYYYMMDD"
                        If dateSeparator = "No Space" Then
                            dateFormat = "yyyyMMdd"
                        Else
                            dateFormat = "yyyy" & dateSeparator & "MM" & dateSeparator & "dd"
                        End If
                    ' This code always yields slashes, whatever separator was chosen.
                    Case "YYYY/MM/DD"
                        If dateSeparator = "No Space" Then
                            dateFormat = "yyyy/MM/dd"
                        Else
                            dateFormat = "yyyy/MM/dd"
                        End If
                End Select
            Else
                Select Case dateFormat
                    Case "DDMMYY"
                        dateFormat = "d" & dateSeparator & "M" & dateSeparator & "y"
                    Case "DDMMMYY"
                        dateFormat = "d" & dateSeparator & "MMM" & dateSeparator & "y"
                    Case "DDMMYYYY"
                        dateFormat = "d" & dateSeparator & "M" & dateSeparator & "yyyy"
                    Case "DDMMMYYYY"
                        dateFormat = "d" & dateSeparator & "MMM" & dateSeparator & "yyyy"
                    Case "MMDDYY"
                        dateFormat = "M" & dateSeparator & "d" & dateSeparator & "y"
                    Case "MMMDDYY"
                        dateFormat = "MMM" & dateSeparator & "d" & dateSeparator & "y"
                    Case "MMDDYYYY"
                        dateFormat = "M" & dateSeparator & "d" & dateSeparator & "yyyy"
                    Case "MMMDDYYYY"
                        dateFormat = "MMM" & dateSeparator & "d" & dateSeparator & "yyyy"
                    Case "YYMMDD"
                        dateFormat = "y" & dateSeparator & "M" & dateSeparator & "d"
                    Case "YYYYDDMM"
                        dateFormat = "yyyy" & dateSeparator & "d" & dateSeparator & "M"
                    Case "YYYYMMDD"
                        dateFormat = "yyyy" & dateSeparator & "M" & dateSeparator & "d"
                    Case "YYYY/MM/DD"
                        dateFormat = "yyyy" & dateSeparator & "M" & dateSeparator & "d"
                End Select
            End If
            Dim formatedDateString As String
            ' When value already reads as a date under IsDate, it is parsed with the target format
            ' and written back out in that format before the final parse; otherwise its text is
            ' used as is.
            If (IsDate(value)) Then
                Dim dateValue As DateTime
                If Date.TryParseExact(value.ToString(), dateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue) Then
                    formatedDateString = dateValue.ToString(dateFormat)
                Else
                    formatedDateString = value.ToString()
                End If
            Else
                formatedDateString = value.ToString()
            End If

            ' Quotes are removed and the text trimmed so quoted field values parse; the final
            ' ParseExact then requires the text to match dateFormat exactly.
            formatedDateString = formatedDateString.Replace("""", "").Replace("'", "").Trim()
            Dim parsedDate As DateTime = DateTime.ParseExact(formatedDateString, dateFormat, enUSCulture)
            output = parsedDate
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Strips at most one leading and one trailing quote (" or '), then parses with the caller's
    ''' separators and NumberStyles.Number, which allows surrounding spaces, a sign, a decimal
    ''' separator and group separators. For '1,234.50' with decimal "." and thousand "," the output
    ''' is 1234.50 and the result is True. Only the quote stripping is guarded against Nothing; a
    ''' Nothing value goes on to reach Contains.
    ''' </summary>
    Public Function IsDecimalDataType(ByVal value As String, ByVal decimalSeparator As String, _
                ByVal thousandSeparator As String, ByRef output As Decimal) As Boolean
        If Not (IsNothingOrEmptyString(value)) Then
            If (value.StartsWith("""") Or value.StartsWith("'")) Then
                value = value.Remove(0, 1)
            End If
            If (value.EndsWith("""") Or value.EndsWith("'")) Then
                value = value.Remove(value.Length - 1, 1)
            End If
        End If
        ' With "No Separator" as the decimal setting, any '.' rejects the value at once, so only
        ' whole numbers can pass under that setting.
        If (value.Contains(".")) Then
            If decimalSeparator = "No Separator" Or decimalSeparator = "" Then
                Return False
            End If
        End If
        Dim numberFormat As New NumberFormatInfo
        numberFormat.NumberDecimalSeparator = IIf(decimalSeparator = "No Separator", ".", decimalSeparator)
        numberFormat.NumberGroupSeparator = IIf(thousandSeparator = "No Separator", String.Empty, thousandSeparator)

        Try
            ' TryParse reports a failed parse through its return value; the catch only covers
            ' exceptions raised by the call itself.
            Return Decimal.TryParse(value, Globalization.NumberStyles.Number, numberFormat, output)
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "AES Encryption/Decryption"

    ''' <summary>
    ''' AES Encryption of Text
    ''' </summary>
    Public Function AESEncrypt(ByVal plainText As String) As String
        Dim passPhrase As String = "<AES_PASSPHRASE>"    ' can be any string
        Dim saltValue As String = "<AES_SALT>"        ' can be any string
        Dim hashAlgorithm As String = "SHA1" ' can be "MD5"
        Dim passwordIterations As Integer = 2 ' can be any number
        Dim initVector As String = "PLACEHOLDER_IV16" ' must be 16 bytes
        Dim keySize As Integer = 256                ' can be 192 or 128
        Return AESRijndael.Encrypt(plainText, _
                                    passPhrase, _
                                    saltValue, _
                                    hashAlgorithm, _
                                    passwordIterations, _
                                    initVector, _
                                    keySize)
    End Function

    ''' <summary>
    ''' AES Decryption of Text
    ''' </summary>
    Public Function AESDecrypt(ByVal cipherText As String) As String
        ' Mirror of AESEncrypt; it only recovers text encrypted with exactly these parameters.
        Dim passPhrase As String = "<AES_PASSPHRASE>"        ' can be any string
        Dim saltValue As String = "<AES_SALT>"        ' can be any string
        Dim hashAlgorithm As String = "SHA1"             ' can be "MD5"
        Dim passwordIterations As Integer = 2 ' can be any number
        Dim initVector As String = "PLACEHOLDER_IV16" ' must be 16 bytes
        Dim keySize As Integer = 256                ' can be 192 or 128
        Return AESRijndael.Decrypt(cipherText, _
                                    passPhrase, _
                                    saltValue, _
                                    hashAlgorithm, _
                                    passwordIterations, _
                                    initVector, _
                                    keySize)
    End Function

#End Region

#Region " Encryption using Hashing - Base64 results "

    ''' <summary>
    ''' Compute hash value of specified plain text using specified hash algorithm and salt value.
    ''' 
    ''' If salt value is Null, random salt value will be generated
    ''' 
    ''' Hash values are represented as Base64 encoded string.
    ''' </summary>
    Public Function ComputeHash(ByVal plainText As String, _
                                ByVal hashAlgorithm As String, _
                                ByVal saltBytes As Byte()) As String
        ' If salt is not specified, generate it.
        ' Define length restrictions for generated salt, if salt is Null.
        Dim minSaltSize As Integer
        Dim maxSaltSize As Integer
        ' Passing a salt in, as VerifyHash does, makes the result repeatable; passing Nothing
        ' draws a fresh salt, so two calls on the same text differ. Random.Next excludes its upper
        ' bound, so the generated salt has 4 to 7 bytes, never 8, and GetNonZeroBytes leaves no
        ' zero byte in it.
        If saltBytes Is Nothing Then

            ' Define min size
            minSaltSize = 4

            ' Define max size
            maxSaltSize = 8

            ' Generate a random number for the size of the salt
            Dim saltSizeRandom As New Random()

            ' Allocate a byte array, to hold the salt
            saltBytes = New Byte(saltSizeRandom.Next(minSaltSize, maxSaltSize) - 1) {}

            ' Initialize a random number generator
            Dim rng As New RNGCryptoServiceProvider()

            ' Fill the salt with cryptographically strong byte values
            rng.GetNonZeroBytes(saltBytes)
        End If

        ' Convert plain text into a byte array.
        Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(plainText)

        ' Allocate array, which will hold plain text and salt.
        Dim plainTextWithSaltBytes As Byte() = New Byte(plainTextBytes.Length + saltBytes.Length - 1) {}

        ' Copy plain text bytes into resulting array.
        Dim i As Integer
        ' Plain text bytes come first and salt bytes after; VerifyHash reproduces the same order
        ' by calling this function with the recovered salt.
        For i = 0 To plainTextBytes.Length - 1
            plainTextWithSaltBytes(i) = plainTextBytes(i)
        Next i

        ' Append salt bytes to the resulting array.
        For i = 0 To saltBytes.Length - 1
            plainTextWithSaltBytes(plainTextBytes.Length + i) = saltBytes(i)
        Next i

        ' Because we support multiple hashing algorithms, we must define
        ' hash object as a common (abstract) base class. We will specify the
        ' actual hashing algorithm class later during object creation.
        Dim hash As HashAlgorithm

        ' Make sure hashing algorithm name is specified.
        If hashAlgorithm Is Nothing Then hashAlgorithm = ""

        ' Initialize appropriate hashing algorithm class.
        Select Case hashAlgorithm.ToUpper()

            Case "SHA1"
                hash = New SHA1Managed()

            Case "SHA256"
                hash = New SHA256Managed()

            Case "SHA384"
                hash = New SHA384Managed()

            Case "SHA512"
                hash = New SHA512Managed()

            ' Any name other than the four SHA variants, including Nothing or an unknown name,
            ' hashes with MD5; VerifyHash assumes the same fallback by using 128 bits for those
            ' names.
            Case Else
                hash = New MD5CryptoServiceProvider()

        End Select

        ' Compute hash value of our plain text with appended salt.
        Dim hashBytes As Byte() = hash.ComputeHash(plainTextWithSaltBytes)

        ' Create array which will hold hash and original salt bytes.
        Dim hashWithSaltBytes() As Byte = New Byte(hashBytes.Length + _
                                                        saltBytes.Length - 1) {}

        ' Copy hash bytes into resulting array.
        For i = 0 To hashBytes.Length - 1
            hashWithSaltBytes(i) = hashBytes(i)
        Next i

        ' Append salt bytes to the result.
        For i = 0 To saltBytes.Length - 1
            ' The result is the hash bytes followed by the salt, encoded as Base64. SHA256 gives
            ' 32 bytes, and with a 5-byte salt that makes 37 bytes, which encode to 52 characters.
            ' VerifyHash finds the salt by skipping the known hash length.
            hashWithSaltBytes(hashBytes.Length + i) = saltBytes(i)
        Next i

        ' Convert result into a base64-encoded string.
        Dim hashValue As String = Convert.ToBase64String(hashWithSaltBytes)

        ' Return the result.
        Return hashValue
    End Function

    ''' <summary>
    ''' Unsalted digest of the text returned as lowercase hex, two characters per byte: 32
    ''' characters for MD5, 64 for SHA256. Encoding.ASCII turns each character above 127 into '?',
    ''' so the digest covers that replaced text and differs from one taken over UTF-8 bytes.
    ''' </summary>
    Public Function ComputeHashAsHexString(ByVal plainText As String, _
                                ByVal hashAlgorithm As String) As String

        ' Convert plain text into a byte array.
        Dim plainTextBytes As Byte() = Encoding.ASCII.GetBytes(plainText)

        ' Because we support multiple hashing algorithms, we must define
        ' hash object as a common (abstract) base class. We will specify the
        ' actual hashing algorithm class later during object creation.
        Dim hash As HashAlgorithm

        ' Make sure hashing algorithm name is specified.
        If hashAlgorithm Is Nothing Then hashAlgorithm = ""

        ' Initialize appropriate hashing algorithm class.
        Select Case hashAlgorithm.ToUpper()

            Case "SHA1"
                hash = New SHA1Managed()

            Case "SHA256"
                hash = New SHA256Managed()

            Case "SHA384"
                hash = New SHA384Managed()

            Case "SHA512"
                hash = New SHA512Managed()

            Case Else
                hash = New MD5CryptoServiceProvider()

        End Select

        ' Compute hash value of our plain text with appended salt.
        Dim hashBytes As Byte() = hash.ComputeHash(plainTextBytes)

        ' X2 gives two upper-case, zero-padded hex digits per byte, so 0x0A becomes "0A", and the
        ' final ToLower makes it "0a".
        Dim sbResult As New StringBuilder
        For Each b As Byte In hashBytes
            sbResult.Append(b.ToString("X2"))
        Next

        Return sbResult.ToString.ToLower
    End Function

    ''' <summary>
    ''' Byte-array form of the same digest; for ASCII-only text it returns the same hex as the
    ''' String overload when given Encoding.ASCII.GetBytes of that text.
    ''' </summary>
    Public Function ComputeHashAsHexString(ByVal plainTextBytes As Byte(), _
                               ByVal hashAlgorithm As String) As String

        ' Because we support multiple hashing algorithms, we must define
        ' hash object as a common (abstract) base class. We will specify the
        ' actual hashing algorithm class later during object creation.
        Dim hash As HashAlgorithm

        ' Make sure hashing algorithm name is specified.
        If hashAlgorithm Is Nothing Then hashAlgorithm = ""

        ' Initialize appropriate hashing algorithm class.
        Select Case hashAlgorithm.ToUpper()

            Case "SHA1"
                hash = New SHA1Managed()

            Case "SHA256"
                hash = New SHA256Managed()

            Case "SHA384"
                hash = New SHA384Managed()

            Case "SHA512"
                hash = New SHA512Managed()

            Case Else
                hash = New MD5CryptoServiceProvider()

        End Select

        ' Compute hash value of our plain text with appended salt.
        Dim hashBytes As Byte() = hash.ComputeHash(plainTextBytes)

        Dim sbResult As New StringBuilder
        For Each b As Byte In hashBytes
            sbResult.Append(b.ToString("X2"))
        Next

        Return sbResult.ToString.ToLower
    End Function
    ''' <summary>
    ''' Compares a hash of the specified plain text value to a given hash
    ''' value. 
    ''' </summary>
    ''' <param name="plainText">plain text to be verified against the specified hash</param>
    ''' <param name="hashAlgorithm">
    ''' name of the hash algorithm. Allowed values are: "MD5", "SHA1", 
    ''' "SHA256", "SHA384", and "SHA512" (if any other value is
    ''' specified, MD5 hashing algorithm will be used). 
    ''' </param>
    ''' <param name="hashValue">
    ''' base64-encoded hash value produced by ComputeHash function. This value 
    ''' includes the original salt appended to it.
    ''' </param>
    ''' <returns>
    ''' Boolean indicator which determines if the given hash value corresponds to 
    ''' the specified password.
    ''' </returns>
    Public Function VerifyHash(ByVal plainText As String, _
                           ByVal hashAlgorithm As String, _
                           ByVal hashValue As String) As Boolean
        ' Convert base64-encoded hash value into a byte array.
        Dim hashWithSaltBytes As Byte() = Convert.FromBase64String(hashValue)

        ' We must know size of hash (without salt).
        Dim hashSizeInBits As Integer
        ' Splits the stored value into hash and salt by the digest length implied by the algorithm
        ' name, rehashes the plain text with that salt through ComputeHash, and compares the two
        ' Base64 strings. A hashValue that is not valid Base64 makes FromBase64String throw. If
        ' the decoded length equals the digest length, the salt is an empty array rather than
        ' Nothing, so ComputeHash hashes the text alone.
        Dim hashSizeInBytes As Integer

        ' Make sure that hashing algorithm name is specified.
        If hashAlgorithm Is Nothing Then hashAlgorithm = ""

        ' Size of hash is based on the specified algorithm.
        Select Case hashAlgorithm.ToUpper()

            Case "SHA1"
                hashSizeInBits = 160

            Case "SHA256"
                hashSizeInBits = 256

            Case "SHA384"
                hashSizeInBits = 384

            Case "SHA512"
                hashSizeInBits = 512

            Case Else ' Must be MD5
                hashSizeInBits = 128

        End Select

        ' Convert size of hash from bits to bytes.
        hashSizeInBytes = CInt(hashSizeInBits / 8)

        ' Make sure that the specified hash value is long enough.
        If hashWithSaltBytes.Length < hashSizeInBytes Then Return False

        ' Allocate array to hold original salt bytes retrieved from hash.
        Dim saltBytes As Byte() = _
                      New Byte(hashWithSaltBytes.Length - hashSizeInBytes - 1) {}

        ' Copy salt from the end of the hash to the new array.
        For i As Integer = 0 To saltBytes.Length - 1
            ' For SHA1 the digest is 20 bytes, so a 26-byte decoded value yields a 6-byte salt
            ' taken from positions 20 to 25.
            saltBytes(i) = hashWithSaltBytes(hashSizeInBytes + i)
        Next i

        ' Compute a new hash string.
        Dim expectedHashString As String = _
                      ComputeHash(plainText, hashAlgorithm, saltBytes)

        ' If the computed hash matches the specified hash,
        ' the plain text value must be correct.
        Return (hashValue = expectedHashString)
    End Function

#End Region

#Region " Currency"
    ''' <summary>
    ''' Number of minor-unit digits for a currency code: 0 for the listed codes, 3 for KWD and TND,
    ''' and 2 for anything else. Matching is exact and case-sensitive, so "jpy" or a code with
    ''' spaces gets 2.
    ''' </summary>
    Public Function GetCurrencyDecimalPoint(ByVal strCurrency As String) As Int16
        Select Case strCurrency
            Case "JPY", "KRW", "TWD", "WON"
                Return 0
            Case "KWD", "TND"
                Return 3
            Case Else
                Return 2
        End Select
    End Function
#End Region

#Region " Log "
    ''' <summary>
    ''' Logs live in a Log folder under the application base directory, not the current working
    ''' directory, so the location stays the same however the program is started.
    ''' </summary>
    Private Function GetLogFolder() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")
    End Function
    Private Function GetArchieveLogFolder() As String
        Return "Archive"
    End Function
    ''' <summary>
    ''' The label helpers return fixed captions padded with tabs so the colons of the entry lines
    ''' roughly line up when the log is read back.
    ''' </summary>
    Private Function GetActivityName() As String
        Return "Activity Name" & ControlChars.Tab & ControlChars.Tab & ": "
    End Function
    Private Function GetSourceFile() As String
        Return "Source File Name" & ControlChars.Tab & ": "
    End Function
    Private Function GetOutputFile() As String
        Return "Output File Name" & ControlChars.Tab & ": "
    End Function
    Private Function GetActivityDate() As String
        ' In a custom format '/' stands for the culture's date separator; passing en-US keeps it a
        ' slash.
        Return "Activity Date" & ControlChars.Tab & ControlChars.Tab & ": " + DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss", enUSCulture)
    End Function
    ''' <summary>
    ''' Maps the four built-in user ids, ignoring case, to the display names written into log
    ''' entries. Any other id gives an empty string, so the entry reads "... by " with nothing after
    ''' it.
    ''' </summary>
    Public Function GetUserName(ByVal _user As String) As String
        If UCase(_user) = "BKMASTER" Then Return "Administrator"
        If UCase(_user) = "SUPER" Then Return "Common Admin"
        If UCase(_user) = "COMMON2" Then Return "Common User 2"
        If UCase(_user) = "COMMON" Then Return "Common User"
        Return ""
    End Function
    ''' <summary>
    ''' Appends one encrypted entry to today's log file, in the form userid|message. ReadActivityLog
    ''' decrypts one line at a time, so each encrypted entry must occupy a single line, and it
    ''' splits on '|', so a user id containing '|' would be read as a different user. The log and
    ''' archive folders are created first so later reads and archiving find them.
    ''' </summary>
    Public Sub WriteActivityLog(ByVal _message As String, ByVal _userid As String)
        Dim fs As FileStream
        Dim info As Byte()
        Dim di As DirectoryInfo = New DirectoryInfo(GetLogFolder())
        If Not di.Exists = True Then
            di.Create()
        End If
        ' The Archive folder is created here as well, so ArchiveLogFile has a destination once
        ' anything has been logged.
        di = New DirectoryInfo(Path.Combine(GetLogFolder(), GetArchieveLogFolder()))
        If Not di.Exists = True Then
            di.Create()
        End If
        If File.Exists(Path.Combine(GetLogFolder(), GetCurrentFileName())) Then
            fs = File.Open(Path.Combine(GetLogFolder(), GetCurrentFileName()), FileMode.Append)
        Else
            fs = File.Create(Path.Combine(GetLogFolder(), GetCurrentFileName()))
        End If
        _message = _userid + "|" + _message 'append user id before log
        ' The whole multi-line message is encrypted as one unit, followed by CRLF and written as
        ' ASCII bytes.
        info = System.Text.Encoding.ASCII.GetBytes(AESEncrypt(_message) + vbCrLf)
        fs.Write(info, 0, info.Length)
        fs.Close()
    End Sub
    ''' <summary>
    ''' Appends one encrypted file;created;modified; record to the log file the caller names.
    ''' ReadConvertLog reads it back by splitting on ';', so none of the three values may contain a
    ''' semicolon.
    ''' </summary>
    Public Sub WriteConvertLog(ByVal _fileName As String, ByVal dateCreated As String, ByVal dateModified As String, ByVal logFileName As String)
        Dim fs As FileStream
        Dim info As Byte()
        If File.Exists(logFileName) Then
            fs = File.Open(logFileName, FileMode.Append)
        Else
            fs = File.Create(logFileName)
        End If
        Dim tmpmsg As String = _fileName + ";" + dateCreated + ";" + dateModified + ";"
        info = System.Text.Encoding.ASCII.GetBytes(AESEncrypt(tmpmsg) + vbCrLf)
        fs.Write(info, 0, info.Length)
        fs.Close()
    End Sub
    ''' <summary>
    ''' Returns, as one string, the decrypted entries of one daily log file that this user may see.
    ''' Unknown user ids see nothing and get an empty string. A missing file returns the text "No
    ''' activity log found." instead of throwing; the folders are created first so a missing folder
    ''' cannot raise DirectoryNotFoundException, which this catch would not handle.
    ''' </summary>
    Public Function ReadActivityLog(ByVal _fileName As String, ByVal _isArchive As Boolean, ByVal _userid As String) As String
        Dim sr As StreamReader = Nothing
        Dim str As String = ""
        Dim revstr As String = ""
        Dim splitWord() As String
        Dim di As DirectoryInfo = New DirectoryInfo(GetLogFolder())
        If Not di.Exists = True Then
            di.Create()
        End If
        di = New DirectoryInfo(Path.Combine(GetLogFolder(), GetArchieveLogFolder()))
        If Not di.Exists = True Then
            di.Create()
        End If
        Try
            If _isArchive Then
                sr = File.OpenText(Path.Combine(GetLogFolder(), GetArchieveLogFolder(), _fileName))
            Else
                sr = File.OpenText(Path.Combine(GetLogFolder(), _fileName))
            End If
            str = sr.ReadLine
            While Not (str Is Nothing)
                ' CRLF is appended before splitting, so splitWord(1) is the message up to the next
                ' '|', if any, and still carries that CRLF; with the CRLF added below, each
                ' returned entry ends in two line breaks, leaving a blank line between entries.
                splitWord = (AESDecrypt(str) & vbCrLf).Split("|"c)
                'common view common log
                'common2 view common2 log
                'super view common log, super log
                'admin view admin log
                If UCase(_userid) = "COMMON" AndAlso UCase(splitWord(0)) = "COMMON" Then
                    revstr &= splitWord(1) + vbCrLf
                ElseIf UCase(_userid) = "COMMON2" AndAlso UCase(splitWord(0)) = "COMMON2" Then
                    revstr &= splitWord(1) + vbCrLf
                ElseIf UCase(_userid) = "SUPER" Then
                    If (UCase(splitWord(0)) = "SUPER") OrElse (UCase(splitWord(0)) = "COMMON") OrElse (UCase(splitWord(0)) = "COMMON2") Then
                        revstr &= splitWord(1) + vbCrLf
                    End If
                ElseIf UCase(_userid) = "BKMASTER" Then
                    revstr &= splitWord(1) + vbCrLf
                End If
                str = sr.ReadLine
            End While
            sr.Close()
            Return revstr
        Catch ex As FileNotFoundException
            Return "No activity log found."
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Decrypts every line of the named log file into a three-column table of strings. The
    ''' decrypted text ends in ';', so a.txt;x;y; plus the appended CRLF splits into four parts, and
    ''' the fourth, holding only the CRLF, is dropped. A missing file gives an empty table with the
    ''' columns in place.
    ''' </summary>
    Public Function ReadConvertLog(ByVal filePath As String, ByVal _fileName As String) As DataTable
        Dim sr As StreamReader = Nothing
        Dim str As String = ""
        Dim table As New DataTable
        table.Columns.Add("FileName", GetType(String))
        table.Columns.Add("DateCreated", GetType(String))
        table.Columns.Add("DateModified", GetType(String))

        Try
            sr = File.OpenText(_fileName)
            str = sr.ReadLine
            While Not (str Is Nothing)
                Dim splitWord As String() = (AESDecrypt(str) & vbCrLf).Split(";"c)
                Dim row As DataRow = table.NewRow()
                row(0) = splitWord(0)
                row(1) = splitWord(1)
                row(2) = splitWord(2)
                table.Rows.Add(row)
                str = sr.ReadLine
            End While
            sr.Close()
        Catch ex As FileNotFoundException
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
        Return table
    End Function
    ''' <summary>
    ''' Each Log_ routine assembles caption and value lines in a fixed order and passes the acting
    ''' user to WriteActivityLog, which decides who can later read the entry.
    ''' </summary>
    Public Sub Log_CreateMasterTemplate(ByVal _user As String, ByVal _templateFile As String)
        WriteActivityLog(GetActivityName() + "Create Master Template by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _templateFile & vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Public Sub Log_ModifyMasterTemplate(ByVal _user As String, ByVal _templateFile As String)
        WriteActivityLog(GetActivityName() + "Modify Master Template by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _templateFile & vbCrLf + _
                          GetActivityDate(), _user)
    End Sub
    Public Sub Log_CreateCommonTemplate(ByVal _user As String, ByVal _templateFile As String)
        WriteActivityLog(GetActivityName() + "Create Common Template by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _templateFile & vbCrLf + _
                          GetActivityDate(), _user)
    End Sub
    Public Sub Log_ModifyCommonTemplate(ByVal _user As String, ByVal _templateFile As String)
        WriteActivityLog(GetActivityName() + "Modify Common Template by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _templateFile & vbCrLf + _
                          GetActivityDate(), _user)
    End Sub
    Public Sub Log_EnableCommonTemplate(ByVal _user As String, ByVal _templateFile As String)
        WriteActivityLog(GetActivityName() + "Common Template Enabled by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _templateFile & vbCrLf + _
                          GetActivityDate(), _user)
    End Sub
    Public Sub Log_DisableCommonTemplate(ByVal _user As String, ByVal _templateFile As String)
        WriteActivityLog(GetActivityName() + "Common Template Disabled by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _templateFile & vbCrLf + _
                          GetActivityDate(), _user)
    End Sub

    Public Sub Log_ChangePassword(ByVal _user As String)
        WriteActivityLog(GetActivityName() + "Change Password by " & GetUserName(_user) + vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Public Sub Log_ResetPassword(ByVal _user As String)
        WriteActivityLog(GetActivityName() + "Reset Password by " & GetUserName(_user) + vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Public Sub Log_Login(ByVal _user As String)
        WriteActivityLog(GetActivityName() + "Login by " & GetUserName(_user) + vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Public Sub Log_Logout(ByVal _user As String)
        WriteActivityLog(GetActivityName() + "Logout by " & GetUserName(_user) + vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    ''' <summary>
    ''' _savMode is shown in parentheses ahead of the action text.
    ''' </summary>
    Public Sub Log_CreateMoneyTransfer(ByVal _user As String, ByVal _savMode As String, ByVal _newFile As String)
        WriteActivityLog(GetActivityName() + "(" & _savMode & ") Create Money Transfer Instruction by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _newFile & vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Public Sub Log_EditMoneyTransfer(ByVal _user As String, ByVal _savMode As String, ByVal _editFile As String)
        WriteActivityLog(GetActivityName() + "(" & _savMode & ") Edit Money Transfer Instruction by " & GetUserName(_user) + vbCrLf + _
                         GetOutputFile() & _editFile & vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Public Sub Log_CreateDefinitionFile(ByVal _user As String, ByVal _sourceFile As String, ByVal _definitionFile As String)
        WriteActivityLog(GetActivityName() + "Create Definition File by " & GetUserName(_user) + vbCrLf + _
                         GetSourceFile() & _sourceFile & vbCrLf + _
                         GetOutputFile() & _definitionFile & vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
    Private Function GetTotalConvertedTransaction() As String
        Return "Total Converted Transaction" & ControlChars.Tab & ": "
    End Function
    ''' <summary>
    ''' The record ends with one line per currency in the SortedList's key order, so totals appear
    ''' sorted by currency code; the amounts use Decimal.ToString with the current culture.
    ''' </summary>
    Public Sub Log_ConvertSourceFile(ByVal _user As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _totalRecord As String, Optional ByVal _currencyAmt As Generic.SortedList(Of String, Decimal) = Nothing)
        Dim record As String = GetActivityName() + "Convert Source File into Output File by " & GetUserName(_user) + vbCrLf + _
                               GetSourceFile() & _sourceFile & vbCrLf + _
                               GetOutputFile() & _outputFile & vbCrLf + _
                               GetActivityDate() & vbCrLf + _
                               GetTotalConvertedTransaction() & _totalRecord & " transactions" & vbCrLf
        If _currencyAmt IsNot Nothing Then
            For Each key As String In _currencyAmt.Keys
                record &= "Total Amount (" & key & ")" & ControlChars.Tab & ControlChars.Tab & " : " & _currencyAmt(key).ToString & vbCrLf
            Next
        End If
        WriteActivityLog(record, _user)
    End Sub
#End Region

#Region "   DPAPI wrapper functions "
    ''' <summary>
    ''' UTF-8 bytes go through DPAPI.Protect and come out as Base64 text; DPAPIUnProtect reverses
    ''' the three steps in the opposite order.
    ''' </summary>
    Private Function DPAPIProtect(ByVal plainText As String) As String
        Return Convert.ToBase64String(DPAPI.Protect(Encoding.UTF8.GetBytes(plainText)))
    End Function
    Private Function DPAPIUnProtect(ByVal encryptedTextBase64 As String) As String
        Dim data() As Byte = DPAPI.Unprotect(Convert.FromBase64String(encryptedTextBase64))
        Return Encoding.UTF8.GetString(data)
    End Function
#End Region
#Region "   Hardware Locking Mechanisms"
    ''' <summary>
    ''' Generate Hardware License.
    ''' </summary>
    ''' <remarks>
    ''' License file contains:
    ''' CPU ID or your CPU serial number.
    ''' SerialNumber From Win32_OperatingSystem.
    ''' MBSerialNumber From Win32_BaseBoard.
    ''' </remarks>
    Private Function GenerateLicenseData() As String
        ' Builds Key = value lines from three WMI classes in a fixed order: one CPU ID line per
        ' processor, then board serial lines, then operating system serial lines.
        ' CompareHardwareData reads only the first line for each key, so with several processors
        ' only the first listed id is compared. A property with no value prints as nothing after
        ' "= ".
        Dim sbHardwareData As New StringBuilder()

        Dim searchCpu As New ManagementObjectSearcher("Select * From Win32_Processor")
        Dim cpuQuery As ManagementObjectCollection = searchCpu.Get()

        For Each cpu As ManagementObject In cpuQuery
            sbHardwareData.AppendLine(String.Format("CPU ID = {0}", cpu("ProcessorID")))
            cpu.Dispose()
            cpu = Nothing
        Next

        searchCpu = New ManagementObjectSearcher("Select * From Win32_BaseBoard")
        cpuQuery = searchCpu.Get()

        For Each cpu As ManagementObject In cpuQuery
            sbHardwareData.AppendLine(String.Format("MBSerialNumber = {0}", cpu("SerialNumber")))
        Next

        searchCpu = New ManagementObjectSearcher("Select * From Win32_OperatingSystem")
        cpuQuery = searchCpu.Get()

        For Each cpu As ManagementObject In cpuQuery
            sbHardwareData.AppendLine(String.Format("SerialNumber = {0}", cpu("SerialNumber")))
        Next
        searchCpu.Dispose()
        searchCpu = Nothing

        Return sbHardwareData.ToString()
    End Function

    ''' <summary>
    ''' Store Hardware License.
    ''' </summary>
    ''' <remarks>
    ''' Call this method to generate the license file.
    ''' </remarks>
    Public Sub GenerateLicense(ByVal file As String)
        ' The license is the hardware text passed through DPAPIProtect and written as Base64, so
        ' VerifyLicense can only read it where DPAPIUnProtect succeeds.
        Dim data As String = GenerateLicenseData()
        Dim cipher As String = DPAPIProtect(data)
        System.IO.File.WriteAllText(file, cipher)
    End Sub

    ''' <summary>
    ''' Verify license file.
    ''' </summary>
    ''' <remarks>
    ''' Call this method to verify the generated license file.
    ''' </remarks>
    Public Function VerifyLicense(ByVal file As String) As Boolean
        ' A missing file throws, and so does a file that cannot be unprotected or compared, while
        ' readable data that does not match the current hardware returns False. Hardware data is
        ' gathered before the Try, so a WMI failure surfaces as its own exception rather than the
        ' license-file one.
        If System.IO.File.Exists(file) Then
            Dim cipher As String = System.IO.File.ReadAllText(file)
            Dim licenseData As String = GenerateLicenseData()
            Try
                Dim decrypt As String = DPAPIUnProtect(cipher)
                If CompareHardwareData(decrypt, licenseData) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("System do not able to continue. License file is tempered")
            End Try
        Else
            Throw New Exception("System do not able to continue. License file is missing")
        End If
    End Function

    ''' <summary>
    ''' The processor id and board serial must match exactly and case-sensitively. The operating
    ''' system serial is compared only on its first 15 characters, and both serials must be at least
    ''' that long: two serials that share their first 15 characters but differ after them still
    ''' match, while a missing or short serial fails. A key missing from both texts gives two empty
    ''' strings, which compare as equal.
    ''' </summary>
    Public Function CompareHardwareData(ByVal fileDataInPlain As String, ByVal licenseData As String) As Boolean
        Dim fileDataCPUID As String = GetValue(fileDataInPlain, "CPU ID")
        Dim fileDataMBSerialNumber As String = GetValue(fileDataInPlain, "MBSerialNumber")
        Dim fileDataOSSerialNumber As String = GetValue(fileDataInPlain, "SerialNumber")

        Dim licenseDataCPUID As String = GetValue(licenseData, "CPU ID")
        Dim licenseDataMBSerialNumber As String = GetValue(licenseData, "MBSerialNumber")
        Dim licenseDataOSSerialNumber As String = GetValue(licenseData, "SerialNumber")

        If String.Compare(fileDataCPUID, licenseDataCPUID) <> 0 Then
            Return False
        End If
        If String.Compare(fileDataMBSerialNumber, licenseDataMBSerialNumber) <> 0 Then
            Return False
        End If
        If fileDataOSSerialNumber.Length < 15 Or licenseDataOSSerialNumber.Length < 15 Then
            Return False
        End If

        If String.Compare(fileDataOSSerialNumber.Substring(0, 15), licenseDataOSSerialNumber.Substring(0, 15)) <> 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the trimmed text between the first and any second '=' on the first line whose
    ''' trimmed text starts with the whole key followed by " ="; a missing key gives an empty
    ''' string. Lines are split on Environment.NewLine, the same break AppendLine writes in
    ''' GenerateLicenseData.
    ''' </summary>
    Private Function GetValue(ByVal data As String, ByVal key As String) As String
        Dim lines() As String = data.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
        For Each item As String In lines
            If item.Trim().StartsWith(key & " =") Then
                Return item.Split("="c)(1).Trim()
            End If
        Next
        Return String.Empty
    End Function
#End Region
#Region " Date format validation "
    ''' <summary>
    ''' Turns a date format code and separator setting into a .NET pattern. The code's YYYY, YY and
    ''' DD become yyyy, yy and dd; "No Space" returns that pattern unchanged, "&lt;Space&gt;"
    ''' inserts a space, and any other separator goes between the three parts, so "-" with
    ''' "DDMMYYYY" gives "dd-MM-yyyy". A code that is not listed returns an empty string unless the
    ''' separator is "No Space".
    ''' </summary>
    Public Function GetDateFormatPattern(ByVal dtseparator As String, ByVal dttype As String) As String
        Dim strOutput As String = ""

        dttype = dttype.Replace("DD", "dd").Replace("YYYY", "yyyy").Replace("YY", "yy")

        If dtseparator = "No Space" Then
            strOutput = dttype
        Else
            If dtseparator = "<Space>" Then
                dtseparator = " "
            End If

            Select Case dttype
                Case "ddMMyy"
                    strOutput = String.Format("dd{0}MM{0}yy", dtseparator)

                Case "ddMMMyy"
                    strOutput = String.Format("dd{0}MMM{0}yy", dtseparator)

                Case "ddMMyyyy"
                    strOutput = String.Format("dd{0}MM{0}yyyy", dtseparator)

                Case "ddMMMyyyy"
                    strOutput = String.Format("dd{0}MMM{0}yyyy", dtseparator)

                Case "MMddyy"
                    strOutput = String.Format("MM{0}dd{0}yy", dtseparator)

                Case "MMMddyy"
                    strOutput = String.Format("MMM{0}dd{0}yy", dtseparator)

                Case "MMddyyyy"
                    strOutput = String.Format("MM{0}dd{0}yyyy", dtseparator)

                Case "MMMddyyyy"
                    strOutput = String.Format("MMM{0}dd{0}yyyy", dtseparator)

                Case "yyMMdd"
                    strOutput = String.Format("yy{0}MM{0}dd", dtseparator)

                Case "yyyyddMM"
                    strOutput = String.Format("yyyy{0}dd{0}MM", dtseparator)

                Case "yyyyMMdd"
                    strOutput = String.Format("yyyy{0}MM{0}dd", dtseparator)

                Case Else
            End Select
        End If

        Return strOutput
    End Function
#End Region

#Region " File Preferences File Path Function"
    ''' <summary>
    ''' The password files and the help file are found under the application base directory, like
    ''' the logs.
    ''' </summary>
    Public Function GetFilePasswordAdmin() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "default", "pAdm.dat")
    End Function
    Public Function GetFilePasswordSuperUser() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "default", "pSuper.dat")
    End Function
    Public Function GetFilePasswordCommonUser() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "default", "pCommon.dat")
    End Function
    Public Function GetFilePasswordCommon2User() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "default", "pCommon2.dat")
    End Function
    Public Function GetHelpFile() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "help", "zalvalix-magic-help.chm")
    End Function
    Public Function GetMasterTemplateFileExtension() As String
        Return ".mmt"
    End Function
    Public Function GetCommonTemplateFileExtension() As String
        Return ".mct"
    End Function
#End Region

#Region " Trim data "
    ''' <summary>
    ''' Nothing passes through as Nothing instead of failing on Trim.
    ''' </summary>
    Public Function TrimmedString(ByVal Data As String) As String
        If Data Is Nothing Then Return Data
        Return Data.Trim()
    End Function
#End Region

#Region " Log "
    Public Sub Log_ModifyDefinitionFile(ByVal _user As String, ByVal _sourceFile As String, ByVal _definitionFile As String)
        WriteActivityLog(GetActivityName() + "Modify Definition File by " & GetUserName(_user) + vbCrLf + _
                         GetSourceFile() & _sourceFile & vbCrLf + _
                         GetOutputFile() & _definitionFile & vbCrLf + _
                         GetActivityDate(), _user)
    End Sub
#End Region
#Region "File Using Records To determine Total Transaction"
    ''' <summary>
    ''' True only when format equals one of two fixed format names, ignoring case; a Nothing format
    ''' returns False.
    ''' </summary>
    Public Function IsFileFormatUsingRecordTypes(ByVal format As String) As Boolean
        Dim listFileFormat() As String = {"iFTS-2 MultiLine", "Mr.Omakase India"}
        For Each item As String In listFileFormat
            If item.Equals(format, StringComparison.InvariantCultureIgnoreCase) = True Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Compares against "MTS" ignoring case; format must not be Nothing, since Equals is called on
    ''' it.
    ''' </summary>
    Public Function IsIFTS2SingleLine(ByVal format As String) As Boolean
        If format.Equals("MTS", StringComparison.InvariantCultureIgnoreCase) = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Flags only characters with a code above 255, so Latin-1 letters such as 'é' (233) do not
    ''' count, whereas ContainsNonPrintableChar uses 127 as its limit and would flag 'é'. Blank or
    ''' whitespace-only text returns False.
    ''' </summary>
    Public Function ContainsNonASCIIChar(ByVal fieldValue As String) As Boolean
        If IsNothingOrEmptyString(fieldValue) Then
            Return False
        End If
        For Each c As Char In fieldValue
            'non ascii char = character that has ascii value greater than 255
            If Convert.ToInt32(c) > 255 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Flags any character above 127; control characters below 32, such as tab, are not flagged.
    ''' </summary>
    Public Function ContainsNonPrintableChar(ByVal fieldValue As String) As Boolean
        If IsNothingOrEmptyString(fieldValue) Then
            Return False
        End If
        For Each c As Char In fieldValue
            '127= DEL (Delete)
            If Convert.ToInt32(c) > 127 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Replaces every character above 127 with a space, keeping the length; a character outside the
    ''' Basic Multilingual Plane is two surrogate chars and becomes two spaces. String.Replace
    ''' changes all copies of a character at once, so later repeats of it change nothing.
    ''' </summary>
    Public Function ReplacePrintableChar(ByVal fieldValue As String) As String
        Dim strNewValue As String
        strNewValue = fieldValue
        If IsNothingOrEmptyString(strNewValue) Then
            Return strNewValue
        End If
        For Each c As Char In fieldValue
            '127=DEL (Delete)
            If Convert.ToInt32(c) > 127 Then
                strNewValue = strNewValue.Replace(c, " ")
            End If
        Next
        Return strNewValue
    End Function
    ''' <summary>
    ''' True when ch occurs an even number of times, including zero: a,"b" has two quotes and
    ''' passes, a,"b has one and fails. Split uses it to reject lines with an unbalanced qualifier.
    ''' </summary>
    Public Function CharOccurrence(ByVal value As String, ByVal ch As Char) As Boolean
        Dim count As Integer = 0

        For Each c As Char In value
            If c = ch Then count = count + 1
        Next

        If Val(count Mod 2) = 0 Then Return True

        Return False
    End Function
#End Region

#Region "Read GIRO Segment Code"
    ''' <summary>
    ''' Reads SegmentCodeDescription.xml from the application folder and returns the segmentcode
    ''' values of its first table joined by commas, in file order. Any failure, including a missing
    ''' file or a table with no rows (where removing the last comma fails), is replaced by a plain
    ''' Exception with the default message. A value containing a comma cannot be told apart from two
    ''' values in the result.
    ''' </summary>
    Public Function ReadGIROSegCode() As String
        Dim giroSegCode As String = ""
        Dim giroSegCodeMapping As New DataSet
        Dim row As DataRow

        Try
            giroSegCodeMapping.ReadXml(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SegmentCodeDescription.xml"))

            For Each row In giroSegCodeMapping.Tables(0).Rows
                giroSegCode = giroSegCode & row.Item("segmentcode").ToString.Trim & ","
            Next

            giroSegCode = giroSegCode.Remove(giroSegCode.Length - 1, 1)

        Catch
            Throw New Exception


        Finally
            giroSegCodeMapping = Nothing

        End Try

        Return giroSegCode

    End Function
#End Region


#Region "Read GIRO Payment Description"
    ''' <summary>
    ''' Same file and row order as ReadGIROSegCode but the description column, so the n-th
    ''' description belongs to the n-th segment code.
    ''' </summary>
    Public Function ReadGIROPaymentDesc() As String
        Dim giroPaymentDesc As String = ""
        Dim giroPaymentDescMapping As New DataSet
        Dim row As DataRow

        Try
            giroPaymentDescMapping.ReadXml(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SegmentCodeDescription.xml"))
            For Each row In giroPaymentDescMapping.Tables(0).Rows
                giroPaymentDesc = giroPaymentDesc & row.Item("description").ToString.Trim & ","
            Next

            giroPaymentDesc = giroPaymentDesc.Remove(giroPaymentDesc.Length - 1, 1)

        Catch
            Throw New Exception

        Finally
            giroPaymentDescMapping = Nothing

        End Try

        Return giroPaymentDesc

    End Function
#End Region

#Region "Read GIRO Beneficiary Bank"
    ''' <summary>
    ''' Comma-joined routing_number values from beneficiary.xml; unlike the two readers above,
    ''' failures keep the original message.
    ''' </summary>
    Public Function ReadGIROBeneficiaryBank() As String
        Dim giroBeneBank As String = ""
        Dim giroBeneBankSortCode As New DataSet
        Dim row As DataRow

        Try
            giroBeneBankSortCode.ReadXml(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "beneficiary.xml"))

            For Each row In giroBeneBankSortCode.Tables(0).Rows
                giroBeneBank = giroBeneBank & row.Item("routing_number").ToString.Trim & ","
            Next

            giroBeneBank = giroBeneBank.Remove(giroBeneBank.Length - 1, 1)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        Finally
            giroBeneBankSortCode = Nothing
        End Try

        Return giroBeneBank

    End Function
#End Region

#Region "Structure XML for Bank Holiday and IFSC"
    ''' <summary>
    ''' Streams BankHolidayPC.xml and returns True when a holiday Date attribute equal to d as
    ''' ddMMyyyy appears while the most recent Branch element's Code equals bcode. The branch code
    ''' carries over until the next Branch element, so holidays must follow their own Branch
    ''' element. The file value is trimmed but bcode is not, and the match is case-sensitive. Errors
    ''' are rethrown as a plain Exception with the original message.
    ''' </summary>
    Public Function IsBankHoliday(ByVal d As Date, ByVal bcode As String) As Boolean
        Dim bankholidayXML As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BankHolidayPC.xml")
        Dim BankHolidayReader As New XmlTextReader(bankholidayXML)
        ' With no resolver, the reader does not fetch external DTDs or entities referenced by the
        ' file.
        BankHolidayReader.XmlResolver = Nothing
        Dim bankHolidayBranchCode As String = ""

        Try
            Do While BankHolidayReader.Read()
                If BankHolidayReader.Name.ToString = "Branch" Then
                    If BankHolidayReader.HasAttributes Then
                        Do While (BankHolidayReader.MoveToNextAttribute())
                            If BankHolidayReader.Name = "Code" Then
                                bankHolidayBranchCode = BankHolidayReader.Value
                            End If
                        Loop
                    End If
                End If

                'Checking the Bank Code
                If bankHolidayBranchCode.Trim.Equals(bcode) Then
                    If BankHolidayReader.Name.ToString = "holiday" Then
                        If BankHolidayReader.HasAttributes Then
                            Do While (BankHolidayReader.MoveToNextAttribute())
                                If BankHolidayReader.Name = "Date" Then
                                    ' Day, month and year with leading zeros, so a date matches
                                    ' only if the file stores it in that same eight-digit form.
                                    If (BankHolidayReader.Value.Equals(d.ToString("ddMMyyyy"))) Then
                                        Return True
                                    End If
                                End If
                            Loop
                        End If
                    End If
                End If
            Loop
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            BankHolidayReader.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Scans IFSCPC.xml on every call for an IFSC element whose IFSC attribute equals ifsc,
    ''' ignoring case; IsValidIFSCNew answers the same question from a cached, sorted view.
    ''' </summary>
    Public Function IsValidIFSC(ByVal ifsc As String) As Boolean
        Dim IFSCXML As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IFSCPC.xml")
        Dim IFSCReader As New XmlTextReader(IFSCXML)
        IFSCReader.XmlResolver = Nothing

        Try
            Do While IFSCReader.Read()
                If IFSCReader.Name.ToString = "IFSC" Then
                    If IFSCReader.HasAttributes Then
                        Do While (IFSCReader.MoveToNextAttribute())
                            If IFSCReader.Name = "IFSC" Then
                                If ifsc.ToUpper.Equals(IFSCReader.Value.ToUpper) Then
                                    Return True
                                End If
                            End If
                        Loop
                    End If
                End If
            Loop
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            IFSCReader.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True when country equals either the NAME or the Code attribute of any COUNTRY element,
    ''' ignoring case, so both a full name and a code are accepted.
    ''' </summary>
    Public Function IsValidCountry(ByVal country As String) As Boolean
        Dim CountryXML As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BankCountry.xml")
        Dim CountryReader As New XmlTextReader(CountryXML)
        CountryReader.XmlResolver = Nothing

        Try
            Do While CountryReader.Read()
                If CountryReader.Name.ToString = "COUNTRY" Then
                    If CountryReader.HasAttributes Then
                        Do While (CountryReader.MoveToNextAttribute())
                            'check fullname
                            If CountryReader.Name = "NAME" Then
                                If country.ToUpper.Equals(CountryReader.Value.ToUpper) Then
                                    Return True
                                End If
                            ElseIf CountryReader.Name = "Code" Then
                                If country.ToUpper.Equals(CountryReader.Value.ToUpper) Then
                                    Return True
                                End If
                            End If
                        Loop
                    End If
                End If
            Loop
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            CountryReader.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Every COUNTRY NAME value in upper case, joined by '|'. With no names the final Remove gets
    ''' -1 and throws, and this is rethrown as a plain Exception with the same message.
    ''' </summary>
    Public Function ReadBeneCountry() As String
        Dim CountryXML As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BankCountry.xml")
        Dim CountryReader As New XmlTextReader(CountryXML)
        CountryReader.XmlResolver = Nothing
        Dim Value As String = ""
        Try
            Do While CountryReader.Read()
                If CountryReader.Name.ToString = "COUNTRY" Then
                    If CountryReader.HasAttributes Then
                        Do While (CountryReader.MoveToNextAttribute())
                            If CountryReader.Name = "NAME" Then
                                Value = Value & CountryReader.Value.ToUpper & "|"
                            End If
                        Loop
                    End If
                End If
            Loop
            Value = Value.Remove(Value.Length - 1, 1)

        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        Finally
            CountryReader.Close()
        End Try
        Return Value
    End Function

#Region "New methods to validate IFSC and Bank Holidays"
    ''' <summary>
    ''' Cached DataSets for the IFSC and bank holiday checks. They start as empty DataSets with no
    ''' tables, which the loaders treat like Nothing, so the first call reads the file; after
    ''' DisposeXMLValidationData sets them to Nothing, the next call reads it again.
    ''' </summary>
    Private ldsIFSCCodes As DataSet = New DataSet
    Private ldvIFSCCodes As DataView = Nothing
    Private ldsBankHolidays As DataSet = New DataSet
    ''' <summary>
    ''' On first use, reads IFSCPC.xml into a DataSet, where schema inference gives a table and a
    ''' column both named IFSC, and builds a view sorted on that column; later calls only run
    ''' DataView.Find, which searches on the sort key. Errors are rethrown as a plain Exception with
    ''' the original message.
    ''' </summary>
    Public Function IsValidIFSCNew(ByVal ifsc As String) As Boolean

        Dim ldsrIFSC As XmlReader = Nothing


        Try
            If (ldsIFSCCodes Is Nothing OrElse ldsIFSCCodes.Tables.Count = 0) Then
                ldsIFSCCodes = New DataSet
                ldsrIFSC = XmlReader.Create(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IFSCPC.xml"), New XmlReaderSettings())
                ldsIFSCCodes.ReadXml(ldsrIFSC)

                ' The view is kept in ldvIFSCCodes beside the DataSet, so the sort is built once
                ' per load.
                ldvIFSCCodes = New DataView(ldsIFSCCodes.Tables("IFSC"))
                ldvIFSCCodes.Sort = "IFSC"
            End If


            If (ldvIFSCCodes.Find(ifsc) = -1) Then
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            Throw New Exception(ex.Message)

        Finally
            If Not (ldsrIFSC Is Nothing) Then ldsrIFSC.Close()

            ldsrIFSC = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Loads BankHolidayPC.xml once into ldsBankHolidays, finds the first Branch row with the given
    ''' Code, then looks for a holiday row of that branch whose Date equals d as ddMMyyyy. Nested
    ''' holiday elements are linked to their Branch through the Branch_Id column that DataSet
    ''' inference adds. This compares the stored Code as read, without the trim IsBankHoliday
    ''' applies, so padded codes in the file do not match here.
    ''' </summary>
    Public Function IsBankHolidayNew(ByVal d As Date, ByVal bcode As String) As Boolean

        Dim ldsrBankHolidays As XmlReader = Nothing
        Dim ldvfindBankHoliday As DataView = Nothing
        Dim bankHolidayBranchID As String = ""

        Try
            If (ldsBankHolidays Is Nothing OrElse ldsBankHolidays.Tables.Count = 0) Then
                ldsBankHolidays = New DataSet
                ldsrBankHolidays = XmlReader.Create(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BankHolidayPC.xml"), New XmlReaderSettings())
                ldsBankHolidays.ReadXml(ldsrBankHolidays)
            End If

            ' EscapeSingleQuote keeps a quote in bcode from ending the filter literal: it's
            ' becomes 'it''s'.
            Dim rowarr() As DataRow = ldsBankHolidays.Tables("Branch").Select("Code = '" + EscapeSingleQuote(bcode) + "'")

            If (rowarr.Length > 0) Then
                bankHolidayBranchID = rowarr(0)("Branch_Id")
            Else
                Return False
            End If

            ' The view filters to the branch and sorts on Date, which lets Find search by the
            ' formatted date.
            ldvfindBankHoliday = New DataView(ldsBankHolidays.Tables("holiday"), "Branch_Id = '" + bankHolidayBranchID + "'", "Date", DataViewRowState.CurrentRows)
            If (ldvfindBankHoliday.Find(d.ToString("ddMMyyyy")) = -1) Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        Finally
            If Not (ldsrBankHolidays Is Nothing) Then ldsrBankHolidays.Close()

            ldsrBankHolidays = Nothing

            ' The per-call view is disposed, while the cached DataSet stays loaded for later
            ' calls.
            If (Not ldvfindBankHoliday Is Nothing) Then ldvfindBankHoliday.Dispose()

            ldvfindBankHoliday = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Releases the cached IFSC and bank holiday data; the fields are set to Nothing, so the next
    ''' IsValidIFSCNew or IsBankHolidayNew call reloads its file.
    ''' </summary>
    Public Sub DisposeXMLValidationData()

        If (Not ldsIFSCCodes Is Nothing) Then ldsIFSCCodes.Dispose()

        ldsIFSCCodes = Nothing

        If (Not ldsBankHolidays Is Nothing) Then ldsBankHolidays.Dispose()

        ldsBankHolidays = Nothing

        If (Not ldvIFSCCodes Is Nothing) Then ldvIFSCCodes.Dispose()

        ldvIFSCCodes = Nothing

    End Sub

#End Region

#End Region
End Module
