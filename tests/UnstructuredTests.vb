Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.Magic.UI

''' <summary>
''' Part 007: definitions built the way the editor screens build them, saved with SaveToFile and
''' run through Preview and the conversion call the Convert screens make.
''' </summary>
Public Class UnstructuredTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own temporary
    ''' folder; the Guid in the name keeps parallel or repeated runs from sharing files.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "unstructured-tests-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>
    ''' Fills every Identifier field from strings, as the editor stores them; idType "H", "D" and
    ''' "T" are the values used here for header, detail and trailer lines.
    ''' </summary>
    Private Shared Function NewIdentifier(ByVal idNo As String, ByVal idString As String, ByVal idType As String, ByVal lineOffset As String) As Identifier
        Dim id As New Identifier
        id.IDNo = idNo
        id.IDString = idString
        id.IDType = idType
        id.LineOffset = lineOffset
        Return id
    End Function

    ''' <summary>
    ''' A column as the property box leaves it: Start 0-based, ColNo the field of a delimited line.
    ''' </summary>
    Private Shared Function NewColumn(ByVal name As String, ByVal idNo As String, ByVal start As String, ByVal length As String, _
                                      Optional ByVal repeat As String = "0", Optional ByVal dataType As String = "T", _
                                      Optional ByVal colNo As String = "0") As Column
        ' Only name, identifier, start, length, repeat, data type and field number vary between
        ' tests; the remaining properties get one fixed set of defaults, which a test overrides on
        ' the returned Column when it needs, for example, a Clip format or a line offset.
        Dim col As New Column
        col.ColName = name
        col.IDNo = idNo
        col.Start = start
        col.ColLength = length
        col.Repeat = repeat
        col.ColDataType = dataType
        col.ColNo = colNo
        col.DataFormat = "Trim"
        col.ColLineNo = "0"
        col.DelimColNo = "0"
        col.MultiLineEnd = ""
        col.Delimiter = ""
        col.TextQualifier = ""
        Return col
    End Function

    ''' <summary>
    ''' Lines are joined with CRLF and a final CRLF is added, so every written line, the last
    ''' included, ends with a line break; an existing file of the same name is overwritten.
    ''' </summary>
    Private Function WriteSource(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim file As String = Path.Combine(_dir, name)
        System.IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf)
        Return file
    End Function

    ''' <summary>
    ''' Saves the definition beside the source and previews it with a fresh converter, as frmMA5002
    ''' does.
    ''' </summary>
    Private Function SaveAndPreview(ByVal converter As UnstructuredFileConverter.UnstructuredFileConverter, ByVal source As String, ByRef errlog As String) As DataTable
        ' The definition is named after the source, so two calls with the same source file
        ' overwrite one .mdt, while calls with different sources keep separate ones.
        Dim definition As String = Path.Combine(_dir, Path.GetFileNameWithoutExtension(source) & ".mdt")
        converter.SourceFile = source
        converter.DefinitionFile = definition
        ' The preview below runs on a new converter that only reads this saved file, so a passing
        ' test shows that the saved .mdt, not the in-memory converter, carries the definition.
        converter.SaveToFile(definition)
        Return New UnstructuredFileConverter.UnstructuredFileConverter().Preview(definition, source, errlog)
    End Function

    ''' <summary>
    ''' Each row becomes its values joined by "|", starting with the Line No column; a DBNull value
    ''' prints as an empty string, which is why blank cells show as "||" or a trailing "|".
    ''' </summary>
    Private Shared Function Rows(ByVal table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(o) o.ToString))).ToArray()
    End Function

    ''' <summary>
    ''' Start is 0-based here: in "HDR BATCH01 20260101", Start 4 and length 7 take characters 4 to
    ''' 10, "BATCH01"; in "DTL ACC001 00100.50", 4/6 gives "ACC001" and 11/8 gives "00100.50". The
    ''' repeat argument applies to the header and trailer columns only.
    ''' </summary>
    Friend Shared Function FixedWidthBatch(ByVal repeat As String) As UnstructuredFileConverter.UnstructuredFileConverter
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "F"
        converter.IdentifierCollection.Add(NewIdentifier("ID1", "HDR", "H", "0"))
        converter.IdentifierCollection.Add(NewIdentifier("ID2", "DTL", "D", "0"))
        converter.IdentifierCollection.Add(NewIdentifier("ID3", "TRL", "T", "0"))
        converter.ColumnCollection.Add(NewColumn("Batch", "ID1", "4", "7", repeat))
        converter.ColumnCollection.Add(NewColumn("Account", "ID2", "4", "6"))
        converter.ColumnCollection.Add(NewColumn("Amount", "ID2", "11", "8", "0", "N"))
        converter.ColumnCollection.Add(NewColumn("Count", "ID3", "4", "3", repeat))
        Return converter
    End Function

    ''' <summary>
    ''' Runs the batch definition with repeat "1" on a file with one header, two details and a
    ''' trailer.
    ''' </summary>
    <Fact>
    Public Sub FixedWidth_HeaderDetailAndTrailerColumnsByStartAndLength()
        Dim source As String = WriteSource("fixed.txt", "HDR BATCH01 20260101", "DTL ACC001 00100.50", "DTL ACC002 00200.00", "TRL 002")
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(FixedWidthBatch("1"), source, errlog)

        Assert.Equal("", errlog)
        ' The output starts with a Line No column, followed by the columns in the order they were
        ' added to ColumnCollection, header and trailer columns included.
        Assert.Equal(New String() {"Line No", "Batch", "Account", "Amount", "Count"}, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray())
        ' One row per detail line, none for the HDR or TRL lines: the numeric Amount "00100.50"
        ' comes out as 100.5, while the text Count keeps "002" with its leading zeros and appears
        ' on both rows.
        Assert.Equal(New String() {"1|BATCH01|ACC001|100.5|002", "2|BATCH01|ACC002|200|002"}, Rows(table))
    End Sub

    ''' <summary>
    ''' A second header with a blank batch: No leaves the value on the first row of the header,
    ''' 1 spreads it over the header's details, 2 also carries it past the blank header.
    ''' </summary>
    <Theory>
    <InlineData("0", "BATCH01,,")>
    <InlineData("1", "BATCH01,BATCH01,")>
    <InlineData("2", "BATCH01,BATCH01,BATCH01")>
    Public Sub FixedWidth_RepeatModesOfHeaderColumns(ByVal repeat As String, ByVal expectedBatches As String)
        ' The fourth line is a header whose characters 4 to 10 are blanks, so its Batch value is
        ' empty; ACC003 is the only detail after it.
        Dim source As String = WriteSource("repeat" & repeat & ".txt", "HDR BATCH01 20260101", "DTL ACC001 00100.50", "DTL ACC002 00200.00", _
                                           "HDR         20260102", "DTL ACC003 00300.00", "TRL 003")
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(FixedWidthBatch(repeat), source, errlog)

        Assert.Equal("", errlog)
        Assert.Equal(expectedBatches, String.Join(",", table.Rows.Cast(Of DataRow)().Select(Function(r) r("Batch").ToString)))
        ' Account comes from the detail lines and is unaffected by the repeat mode, so every mode
        ' gives the same three accounts.
        Assert.Equal("ACC001,ACC002,ACC003", String.Join(",", table.Rows.Cast(Of DataRow)().Select(Function(r) r("Account").ToString)))
    End Sub

    ''' <summary>
    ''' "_" a blank, "?" any non-blank, "@" a letter, "#" a digit, a space any character; the
    ''' pattern is a prefix test from the start of the line, which a shorter line does not pass.
    ''' </summary>
    <Theory>
    <InlineData("@#", "X,Y,W")>
    <InlineData("?_", "Z")>
    <InlineData("#", "V")>
    <InlineData(" #", "X,Y,W,V")>
    <InlineData("@", "X,Y,Z,W")>
    <InlineData("B2", "Y")>
    <InlineData("B2 Y#", "")>
    <InlineData(" 2 Y#", "")>
    Public Sub FixedWidth_IdentifierPatternRules(ByVal pattern As String, ByVal expected As String)
        ' Value is the single character at 0-based Start 3, so the lines yield X, Y, Z, W and V.
        ' For example, "@#" matches "A1", "B2" and "D3" but not "C " or "99"; "B2 Y#" is five
        ' characters long while "B2 Y" has only four, so no line matches.
        Dim source As String = WriteSource("pattern.txt", "A1 X", "B2 Y", "C  Z", "D3 W", "99 V")
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "F"
        converter.IdentifierCollection.Add(NewIdentifier("ID1", pattern, "D", "0"))
        ' One detail identifier whose pattern is the theory's parameter; the column reads one
        ' character after the two-character prefix and the blank.
        converter.ColumnCollection.Add(NewColumn("Value", "ID1", "3", "1"))
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(converter, source, errlog)

        Assert.Equal("", errlog)
        Assert.Equal(expected, String.Join(",", table.Rows.Cast(Of DataRow)().Select(Function(r) r("Value").ToString)))
    End Sub

    <Fact>
    Public Sub Delimited_FieldsByColumnNoWithQualifierAndHeaderRepeat()
        ' The quoted field "ACC,001" contains the delimiter, so it comes out as one field only
        ' because the text qualifier is set.
        Dim source As String = WriteSource("delimited.csv", "HDR,BATCH01,20260101", "DTL,""ACC,001"",100.50", "DTL,ACC002,200", "TRL,2")
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "D"
        ' Delimiter and qualifier are written wrapped in braces, the same form the grid editor's
        ' delimiter list uses.
        converter.Delimiter = "{,}"
        converter.TextQualifier = "{""}"
        converter.ImportFirstLine = "Y"
        converter.IdentifierCollection.Add(NewIdentifier("ID1", "HDR", "H", "1"))
        converter.IdentifierCollection.Add(NewIdentifier("ID2", "DTL", "D", "1"))
        ' In delimited files Start and length are 0 and ColNo picks the field, counted from 1:
        ' field 2 of "HDR,BATCH01,20260101" is "BATCH01", and fields 2 and 3 of a DTL line are the
        ' account and amount.
        converter.ColumnCollection.Add(NewColumn("Batch", "ID1", "0", "0", "1", "T", "2"))
        converter.ColumnCollection.Add(NewColumn("Account", "ID2", "0", "0", "0", "T", "2"))
        converter.ColumnCollection.Add(NewColumn("Amount", "ID2", "0", "0", "0", "N", "3"))
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(converter, source, errlog)

        Assert.Equal("", errlog)
        Assert.Equal(New String() {"1|BATCH01|ACC,001|100.5", "2|BATCH01|ACC002|200"}, Rows(table))

        ' A header line with one field fewer: the detail's Amount is not read from it.
        table = SaveAndPreview(converter, WriteSource("shorthdr.csv", "HDR,BATCH01", "DTL,ACC001,100.50"), errlog)
        Assert.Equal("", errlog)
        Assert.Equal(New String() {"1|BATCH01|ACC001|100.5"}, Rows(table))

        ' No line matches an identifier: a serial column with Repeat 1 leaves the table empty.
        converter.ColumnCollection.Add(NewColumn("Serial", "ID1", "0", "0", "1", "S"))
        ' The Serial column is added to the same converter, so this definition carries all four
        ' columns; the file's only line, "REF,R001", matches neither HDR nor DTL.
        table = SaveAndPreview(converter, WriteSource("nomatch.csv", "REF,R001"), errlog)
        Assert.Equal("", errlog)
        Assert.Empty(table.Rows)
    End Sub

    ''' <summary>
    ''' A column read from the line below its identifier line: the last identifier line has none
    ''' below it, and its value is blank.
    ''' </summary>
    <Fact>
    Public Sub Delimited_ColumnFromTheLineBelowTheLastIdentifierLine()
        Dim source As String = Path.Combine(_dir, "nextline.csv")
        ' Written directly, without the trailing CRLF that WriteSource adds, so "DTL,ACC002" is
        ' the final line of the file with nothing after it.
        File.WriteAllText(source, "DTL,ACC001" & vbCrLf & "REF,R001" & vbCrLf & "DTL,ACC002")
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "D"
        converter.Delimiter = "{,}"
        converter.TextQualifier = "{none}"
        converter.ImportFirstLine = "Y"
        converter.IdentifierCollection.Add(NewIdentifier("ID1", "DTL", "D", "1"))
        converter.ColumnCollection.Add(NewColumn("Account", "ID1", "0", "0", "0", "T", "2"))
        Dim reference As Column = NewColumn("Reference", "ID1", "0", "0", "0", "T", "2")
        ' ColLineNo 1 reads field 2 from the line below the identifier line: below "DTL,ACC001" is
        ' "REF,R001", which gives "R001".
        reference.ColLineNo = "1"
        converter.ColumnCollection.Add(reference)
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(converter, source, errlog)

        Assert.Equal("", errlog)
        ' "REF,R001" matches no identifier, so it produces no row of its own.
        Assert.Equal(New String() {"1|ACC001|R001", "2|ACC002|"}, Rows(table))
    End Sub

    ''' <summary>
    ''' Column names repeated over two detail identifiers; the first detail line comes after more
    ''' lines than the output has columns, and its multi-line memo runs on to the next line.
    ''' </summary>
    <Fact>
    Public Sub FixedWidth_RepeatedColumnNamesWithAMultilineColumn()
        ' The three opening lines match no identifier and produce no rows; the first row comes
        ' from the fourth line of the file.
        Dim source As String = WriteSource("repeated.txt", "TRANSFER FILE", "CREATED 20260101", "BANK 001", _
                                           "DTL ACC001 Pay for", "           goods", "PAY ACC002")
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "F"
        converter.IdentifierCollection.Add(NewIdentifier("ID1", "DTL", "D", "0"))
        converter.IdentifierCollection.Add(NewIdentifier("ID2", "PAY", "D", "0"))
        converter.ColumnCollection.Add(NewColumn("Account", "ID1", "4", "6"))
        ' Start 11 with length 8 runs past the end of "DTL ACC001 Pay for", which has only 7
        ' characters from there ("Pay for"); on the next line the same span holds "goods".
        Dim memo As Column = NewColumn("Memo", "ID1", "11", "8", "0", "M")
        memo.DataFormat = "Clip"
        ' The memo ends at the next line that matches any identifier, here "PAY ACC002", which
        ' also starts the second row.
        memo.MultiLineEnd = "Any Identifier"
        converter.ColumnCollection.Add(memo)
        ' The second Account column has the same name under ID2, and the expected rows show a
        ' single Account column that holds values from both identifiers.
        converter.ColumnCollection.Add(NewColumn("Account", "ID2", "4", "6"))
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(converter, source, errlog)

        Assert.Equal("", errlog)
        ' The PAY row has no memo column of its own, so its Memo is blank.
        Assert.Equal(New String() {"1|ACC001|Pay for goods ", "2|ACC002|"}, Rows(table))
    End Sub

    ''' <summary>
    ''' A definition with header and trailer columns run on a file of detail lines only.
    ''' </summary>
    <Fact>
    Public Sub FixedWidth_DetailLinesWithoutHeaderOrTrailer()
        Dim source As String = WriteSource("detailonly.txt", "DTL ACC001 00100.50", "DTL ACC002 00200.00")
        Dim errlog As String = ""

        ' Repeat "1" has no header value to spread, because the file has no HDR or TRL line; Batch
        ' and Count stay empty on every row.
        Dim table As DataTable = SaveAndPreview(FixedWidthBatch("1"), source, errlog)

        Assert.Equal("", errlog)
        Assert.Equal(New String() {"1||ACC001|100.5|", "2||ACC002|200|"}, Rows(table))
    End Sub

    ''' <summary>
    ''' Walks up from the test assembly's folder through every parent until parts, joined as a
    ''' relative path, names an existing file; reaching the root without a match throws
    ''' FileNotFoundException with that relative path.
    ''' </summary>
    Friend Shared Function FindDataFile(ByVal ParamArray parts() As String) As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until dir Is Nothing
            Dim candidate As String = Path.Combine(dir.FullName, Path.Combine(parts))
            If File.Exists(candidate) Then Return candidate
            dir = dir.Parent
        Loop
        Throw New FileNotFoundException(Path.Combine(parts))
    End Function

    ''' <summary>
    ''' For source type "E", Delimiter holds the worksheet name, and fields are chosen by ColNo just
    ''' as in the delimited definition above.
    ''' </summary>
    Private Shared Function ExcelDefinition() As UnstructuredFileConverter.UnstructuredFileConverter
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "E"
        converter.Delimiter = "Sheet1"
        converter.ImportFirstLine = "Y"
        converter.IdentifierCollection.Add(NewIdentifier("ID1", "HDR", "H", "1"))
        converter.IdentifierCollection.Add(NewIdentifier("ID2", "DTL", "D", "1"))
        converter.ColumnCollection.Add(NewColumn("Batch", "ID1", "0", "0", "1", "T", "2"))
        converter.ColumnCollection.Add(NewColumn("Account", "ID2", "0", "0", "0", "T", "2"))
        converter.ColumnCollection.Add(NewColumn("Amount", "ID2", "0", "0", "0", "N", "3"))
        Return converter
    End Function

    <Fact>
    Public Sub Excel_WorksheetReadThroughTheExcelStandIn()
        Dim source As String = Path.Combine(_dir, "transfers.xlsx")
        ' The workbook is copied into the test folder, so the .mdt that SaveAndPreview writes
        ' lands beside it and not in the shared data folder.
        File.Copy(FindDataFile("data", "unstructured", "transfers.xlsx"), source)
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(ExcelDefinition(), source, errlog)

        Assert.Equal("", errlog)
        Assert.Equal(New String() {"1|BATCH01|ACC001|100.5", "2|BATCH01|ACC002|200"}, Rows(table))
    End Sub

    <Fact>
    Public Sub Excel_WorkbookThatDoesNotOpenIsReported()
        ' A text file given an .xlsx name cannot be opened as a workbook.
        Dim source As String = WriteSource("broken.xlsx", "not a workbook")
        Dim errlog As String = ""

        Dim table As DataTable = SaveAndPreview(ExcelDefinition(), source, errlog)

        ' The failure comes back through errlog as one line ending in vbNewLine, with an empty
        ' table rather than an exception.
        Assert.Equal(0, table.Rows.Count)
        Assert.Equal("Invalid source file." & vbNewLine, errlog)
    End Sub

    <Fact>
    Public Sub Definition_SavedEncryptedAndLoadedBack()
        Dim definition As String = Path.Combine(_dir, "saved.mdt")
        Dim converter As UnstructuredFileConverter.UnstructuredFileConverter = FixedWidthBatch("2")
        ' The "^" inside the description is checked below to come back unchanged after the save
        ' and load round trip.
        converter.DefinitionDesc = "Batch^file"
        converter.SourceFile = "batch.txt"

        converter.SaveToFile(definition)

        Dim text As String = File.ReadAllText(definition)
        ' The saved file is unreadable as plain text, yet AESDecrypt of its contents exposes the
        ' serialized collections; no ".tmp" file is left beside it after the save.
        Assert.DoesNotContain("IdentifierCollection", text)
        Assert.Contains("IdentifierCollection", HelperModule.AESDecrypt(text))
        Assert.False(File.Exists(definition & ".tmp"))

        ' Loads into a fresh converter, so every value asserted below can only have come from the
        ' file.
        Dim loaded As New UnstructuredFileConverter.UnstructuredFileConverter
        loaded.LoadFromFile(definition)
        Assert.Equal("F", loaded.SourceFileType)
        Assert.Equal("Batch^file", loaded.DefinitionDesc)
        Assert.Equal(3, loaded.IdentifierCollection.Count)
        ' Index 2 is the third identifier and the third column as FixedWidthBatch added them, so
        ' these checks also show that order is kept; Repeat "2" comes back as the string that was
        ' saved.
        Assert.Equal("TRL", loaded.IdentifierCollection(2).IDString)
        Assert.Equal("T", loaded.IdentifierCollection(2).IDType)
        Assert.Equal(4, loaded.ColumnCollection.Count)
        Assert.Equal("Amount", loaded.ColumnCollection(2).ColName)
        Assert.Equal("11", loaded.ColumnCollection(2).Start)
        Assert.Equal("8", loaded.ColumnCollection(2).ColLength)
        Assert.Equal("N", loaded.ColumnCollection(2).ColDataType)
        Assert.Equal("2", loaded.ColumnCollection(0).Repeat)
    End Sub

    <Fact>
    Public Sub Convert_WritesTheIntermediateFileAndLogsIt()
        Dim source As String = WriteSource("convert.txt", "HDR BATCH01 20260101", "DTL ACC001 00100.50", "DTL ACC002 00200.00", "TRL 002")
        Dim definition As String = Path.Combine(_dir, "convert.mdt")
        Dim output As String = Path.Combine(_dir, "convert-out.txt")
        ' The definition is saved without SourceFile; the source path is passed to the conversion
        ' call instead.
        FixedWidthBatch("1").SaveToFile(definition)

        ' The conversion method has the same name as its class; it is given the user ID,
        ' definition, source and output paths plus a type code, a separator and a qualifier, and
        ' it returns True when it succeeds.
        Dim converted As Boolean = New UnstructuredFileConverter.UnstructuredFileConverter().UnstructuredFileConverter( _
            "BKMASTER", definition, source, output, "D", ";", "{""}")

        Assert.True(converted)
        ' Empty lines are dropped before counting, so the check does not depend on blank lines;
        ' the three left are a line naming the columns and one line per detail.
        Dim lines() As String = File.ReadAllLines(output).Where(Function(l) l <> "").ToArray()
        Assert.Equal(3, lines.Length)
        Assert.Contains("Account", lines(0))
        Assert.Contains("ACC001", lines(1))
        Assert.Contains("ACC002", lines(2))
        ' The activity log file is named after today's date in yyyyMMdd form with the en-US
        ' culture and is read for user BKMASTER; the output path must be recorded in it.
        Dim todayLog As String = DateTime.Now.ToString("yyyyMMdd", HelperModule.enUSCulture) & ".log"
        Assert.Contains(output, HelperModule.ReadActivityLog(todayLog, False, "BKMASTER"))
    End Sub

End Class

''' <summary>
''' Template > Create Definition File: frmMA5001 writes the draft, frmMA5003 edits it the way a
''' user clicks through the tree and the property boxes, and saves the .mdt.
''' </summary>
<Collection("WinForms")>
Public Class UnstructuredScreenTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder per test instance, just like in UnstructuredTests; _forms collects every form
    ''' a test creates so Dispose can free them.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "unstructured-screen-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _forms As New List(Of Form)
    ''' <summary>
    ''' Designer controls in Visual Basic are declared WithEvents, which compiles them to
    ''' properties, often non-public, so Part and Click look members up with these flags.
    ''' </summary>
    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Closes any modal box the code opens and keeps its text.
    ''' </summary>
    Private WithEvents _modalTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' Each entry is a modal form's caption followed by the Text of each of its top-level controls,
    ''' separated by " | "; tests assert it is empty when no dialog should appear.
    ''' </summary>
    Private ReadOnly _modalTexts As New List(Of String)

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, and a modal loop keeps pumping messages, so
    ''' this runs even while ShowDialog blocks the test. OpenForms is copied first because Close
    ''' removes the form from that collection during the loop.
    ''' </summary>
    Private Sub CloseModal(ByVal sender As Object, ByVal e As EventArgs) Handles _modalTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal Then
                _modalTexts.Add(f.Text & " | " & String.Join(" | ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                f.Close()
            End If
        Next
    End Sub

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' Started in the constructor so that any modal form opened during the test is closed after
        ' about 100 ms instead of hanging the run.
        _modalTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer first so it does not tick while the forms are being disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _modalTimer.Stop()
        For Each f As Form In _forms
            f.Dispose()
        Next
        UiStart.DisposeDefaultForms()
    End Sub

    Private Shared Function Part(Of T)(ByVal target As Object, ByVal name As String) As T
        ' Reads a property by name through reflection; a misspelt name makes GetProperty return
        ' Nothing and the call fails with NullReferenceException.
        Return CType(target.GetType().GetProperty(name, AnyMember).GetValue(target, Nothing), T)
    End Function

    Private Shared Sub Click(ByVal target As Object, ByVal handler As String)
        ' Calls an event handler by name with the target as sender and EventArgs.Empty, the same
        ' arguments a button click would pass.
        target.GetType().GetMethod(handler, AnyMember).Invoke(target, New Object() {target, EventArgs.Empty})
    End Sub

    Private Function WriteSource(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim file As String = Path.Combine(_dir, name)
        System.IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf)
        Return file
    End Function

    ''' <summary>
    ''' frmMA5001 as New opens it: the source is picked and Next writes the ".mdt.new" draft.
    ''' </summary>
    Private Function NewDraft(ByVal source As String, Optional ByVal fileType As String = Nothing) As UnstructuredFileConverter.UnstructuredFileConverter
        ' With no fileType, the type combo box is left as the form sets it; the tests expect "F"
        ' for a .txt source and "E" for an .xlsx one.
        Dim setup As New frmMA5001
        _forms.Add(setup)
        Part(Of TextBox)(setup, "SourceFileTextBox").Text = source
        If fileType IsNot Nothing Then Part(Of ComboBox)(setup, "SourceFileTypeComboBox").Text = fileType
        Part(Of TextBox)(setup, "DefinitionDescriptionTextBox").Text = "Transfers"
        Click(setup, "btnNext_Click")
        ' Next must close the setup with OK; the returned converter is the draft the editor then
        ' works on.
        Assert.Equal(DialogResult.OK, setup.DialogResult)
        Return setup.unstructuredFileConverter
    End Function

    ''' <summary>
    ''' frmMA5003 opened as frmMA5000 opens it, shown so that its controls load.
    ''' </summary>
    Private Function OpenEditor(ByVal converter As UnstructuredFileConverter.UnstructuredFileConverter, _
                                ByVal original As UnstructuredFileConverter.UnstructuredFileConverter) As frmMA5003
        ' Show followed by DoEvents lets the form's Load handler run and its controls fill in
        ' before the test touches them; original is Nothing for a new definition and a clone of
        ' the loaded one when editing.
        Dim editor As New frmMA5003
        _forms.Add(editor)
        editor.UserID = "BKMASTER"
        editor.definationFilePath = converter.DefinitionFile
        editor.unstructuredFileConverter = converter
        editor.originalUnstructuredFileConverter = original
        editor.Show()
        Application.DoEvents()
        Return editor
    End Function

    Private Shared Sub AddIdentifier(ByVal editor As frmMA5003, ByVal pattern As String, ByVal typeName As String)
        ' CreateNewIdentifier adds the identifier and makes it current, and the pattern and type
        ' are then keyed into the boxes it shows.
        editor.CreateNewIdentifier()
        Part(Of TextBox)(Part(Of Object)(editor, "UcTextEditor1"), "patternTextBox").Text = pattern
        Part(Of ComboBox)(Part(Of Object)(editor, "UcIdentifierProperty1"), "TypeComboBox").Text = typeName
    End Sub

    ''' <summary>
    ''' A column of the current identifier, with its start (as shown, from 1) and length keyed in.
    ''' </summary>
    Private Shared Sub AddColumn(ByVal editor As frmMA5003, ByVal idNo As String, ByVal name As String, ByVal start As String, ByVal length As String, _
                                 Optional ByVal dataType As String = "Text")
        ' Start as keyed here is counted from 1: "5" for Batch becomes the same 0-based Start 4
        ' that FixedWidthBatch uses, taking "BATCH01".
        editor.CreateNewColumn(idNo)
        Dim box As Object = Part(Of Object)(editor, "UcColumnsProperty1")
        Part(Of TextBox)(box, "NameTextBox").Text = name
        Part(Of ComboBox)(box, "DataTypeComboBox").Text = dataType
        Part(Of TextBox)(box, "StartTextBox").Text = start
        Part(Of TextBox)(box, "LengthTextBox").Text = length
    End Sub

    Private Shared Function Rows(ByVal table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(o) o.ToString))).ToArray()
    End Function

    <Fact>
    Public Sub FixedWidthDefinition_CreatedSavedEditedAndPreviewed()
        Dim source As String = WriteSource("batch.txt", "HDR BATCH01 20260101", "DTL ACC001 00100.50", "DTL ACC002 00200.00", "TRL 002")
        ' The draft must be written as "batch.mdt.new" beside the source; the final "batch.mdt"
        ' only appears once the editor saves.
        Dim converter As UnstructuredFileConverter.UnstructuredFileConverter = NewDraft(source)
        Assert.Equal("F", converter.SourceFileType)
        Assert.True(File.Exists(Path.Combine(_dir, "batch.mdt.new")))

        ' Create: a header and a detail identifier with their columns, then Save.
        Dim editor As frmMA5003 = OpenEditor(converter, Nothing)
        ' The identifiers get the numbers ID1 and ID2 in the order they are created, which the
        ' AddColumn calls rely on.
        AddIdentifier(editor, "HDR", "Header")
        AddColumn(editor, "ID1", "Batch", "5", "7")
        ' The repeat text is set right after AddColumn, while the Batch column is still the one
        ' being edited.
        Part(Of ComboBox)(Part(Of Object)(editor, "UcColumnsProperty1"), "RepeatComboBox").Text = "Yes, repeat when imported value is blank"
        AddIdentifier(editor, "DTL", "Detail")
        AddColumn(editor, "ID2", "Account", "5", "6")
        AddColumn(editor, "ID2", "Amount", "12", "8", "Numeric")
        ' CloseEditing must accept the open edits and CheckDefinition must return "" before the
        ' save goes ahead.
        Assert.True(editor.CloseEditing())
        Assert.Equal("", editor.CheckDefinition())
        Dim definition As String = editor.GetTargetFile()
        editor.SaveDefinition(definition)

        Assert.Equal(Path.Combine(_dir, "batch.mdt"), definition)
        Assert.False(File.Exists(Path.Combine(_dir, "batch.mdt.new")))
        Dim errlog As String = ""
        Dim table As DataTable = New UnstructuredFileConverter.UnstructuredFileConverter().Preview(definition, source, errlog)
        Assert.Equal("", errlog)
        Assert.Equal(New String() {"1|BATCH01|ACC001|100.5", "2|BATCH01|ACC002|200"}, Rows(table))
        Dim todayLog As String = DateTime.Now.ToString("yyyyMMdd", HelperModule.enUSCulture) & ".log"
        Assert.Contains(definition, HelperModule.ReadActivityLog(todayLog, False, "BKMASTER"))

        ' Edit: frmMA5000 works on a ".edit" copy; the account column is shortened and saved.
        Dim edited As New UnstructuredFileConverter.UnstructuredFileConverter
        edited.LoadFromFile(definition)
        Dim original As New UnstructuredFileConverter.UnstructuredFileConverter
        ' The untouched clone is passed as the original, while the editor works on the copy whose
        ' DefinitionFile points at the ".edit" file.
        CloneUnstructuredFileConverter(edited, original)
        File.Copy(definition, definition & ".edit")
        edited.DefinitionFile = definition & ".edit"
        Dim editor2 As frmMA5003 = OpenEditor(edited, original)
        ' ColumnCollection(1) is Account, the second column created; its length becomes 3, so
        ' "ACC001" is cut to "ACC".
        editor2.SelectObject(edited.ColumnCollection(1))
        Part(Of TextBox)(Part(Of Object)(editor2, "UcColumnsProperty1"), "LengthTextBox").Text = "3"
        Assert.True(editor2.CloseEditing())
        editor2.SaveDefinition(editor2.GetTargetFile())

        ' Saving from the ".edit" copy writes back to batch.mdt and removes the copy.
        Assert.False(File.Exists(definition & ".edit"))
        table = New UnstructuredFileConverter.UnstructuredFileConverter().Preview(definition, source, errlog)
        Assert.Equal(New String() {"1|BATCH01|ACC|100.5", "2|BATCH01|ACC|200"}, Rows(table))
        Assert.Empty(_modalTexts)
    End Sub

    <Fact>
    Public Sub FixedWidthDefinition_OverlappingColumnsAreReported()
        ' Shown start 5 with length 6 covers positions 5 to 10, and Amount starts at 10, so the
        ' two columns share position 10.
        Dim source As String = WriteSource("overlap.txt", "DTL ACC001 00100.50")
        Dim editor As frmMA5003 = OpenEditor(NewDraft(source), Nothing)
        AddIdentifier(editor, "DTL", "Detail")
        AddColumn(editor, "ID1", "Account", "5", "6")
        AddColumn(editor, "ID1", "Amount", "10", "8")
        Assert.True(editor.CloseEditing())

        Assert.Contains("Column 'Account' overlaps column 'Amount'", editor.CheckDefinition())
    End Sub

    <Fact>
    Public Sub FixedWidthDefinition_NewColumnAfterTheIdentifierWasRenamed()
        Dim editor As frmMA5003 = OpenEditor(NewDraft(WriteSource("renamed.txt", "DTL ACC001 00100.50")), Nothing)
        ' Here the buttons are clicked instead of calling CreateNewIdentifier and CreateNewColumn
        ' directly, going through the same path a user takes.
        Part(Of Button)(editor, "btnNewIdentifier").PerformClick()
        Part(Of TextBox)(Part(Of Object)(editor, "UcTextEditor1"), "patternTextBox").Text = "DTL"
        ' The identifier's number is changed from the generated one to "DETAIL" before any column
        ' exists.
        Part(Of TextBox)(Part(Of Object)(editor, "UcIdentifierProperty1"), "IdNoTextBox").Text = "DETAIL"

        Part(Of Button)(editor, "btnNewColumn").PerformClick()

        ' The new column must carry the renamed number, and closing must raise no dialog.
        Assert.Equal("DETAIL", editor.unstructuredFileConverter.ColumnCollection.Single().IDNo)
        Assert.True(editor.CloseEditing())
        Assert.Empty(_modalTexts)
    End Sub

    <Fact>
    Public Sub DelimitedDefinition_GridEditorMakesTheColumns()
        Dim source As String = WriteSource("transfers.csv", "DTL,ACC001,100.50", "DTL,ACC002,200")
        Dim converter As UnstructuredFileConverter.UnstructuredFileConverter = NewDraft(source, "Delimited File")
        Assert.Equal("D", converter.SourceFileType)
        Dim editor As frmMA5003 = OpenEditor(converter, Nothing)
        Dim grid As Object = Part(Of Object)(editor, "UcGridEditor1")

        Dim delimiter As ComboBox = Part(Of ComboBox)(grid, "DelimiterComboBox")
        ' Choosing the comma makes the grid editor build one identifier and one column per field
        ' of the source, three here.
        delimiter.SelectedIndex = delimiter.Items.IndexOf("{,}")
        Assert.Equal(1, converter.IdentifierCollection.Count)
        Assert.Equal(3, converter.ColumnCollection.Count)
        Part(Of TextBox)(grid, "PatternTextBox").Text = "DTL"
        ' The source has no heading line, so its first line is data.
        Part(Of CheckBox)(grid, "IncludeFirstLineCheckBox").Checked = True
        Assert.True(editor.CloseEditing())
        editor.SaveDefinition(editor.GetTargetFile())

        Dim errlog As String = ""
        Dim table As DataTable = New UnstructuredFileConverter.UnstructuredFileConverter().Preview(editor.GetTargetFile(), source, errlog)
        Assert.Equal("", errlog)
        ' The grid-made columns return "100.50" unchanged, and the first field "DTL" appears as a
        ' column of its own.
        Assert.Equal(New String() {"1|DTL|ACC001|100.50", "2|DTL|ACC002|200"}, Rows(table))
    End Sub

    <Fact>
    Public Sub ExcelDefinition_GridEditorReadsTheWorksheet()
        Dim source As String = Path.Combine(_dir, "transfers.xlsx")
        File.Copy(UnstructuredTests.FindDataFile("data", "unstructured", "transfers.xlsx"), source)
        Dim converter As UnstructuredFileConverter.UnstructuredFileConverter = NewDraft(source)
        Assert.Equal("E", converter.SourceFileType)
        Dim editor As frmMA5003 = OpenEditor(converter, Nothing)
        Dim grid As Object = Part(Of Object)(editor, "UcGridEditor1")

        ' The sheet box must pick up the workbook's sheet by itself, and three columns are made
        ' from its fields.
        Assert.Equal("Sheet1", Part(Of ComboBox)(grid, "SheetComboBox").Text)
        Assert.Equal(1, converter.IdentifierCollection.Count)
        Assert.Equal(3, converter.ColumnCollection.Count)
        Part(Of TextBox)(grid, "PatternTextBox").Text = "DTL"
        Assert.True(editor.CloseEditing())
        editor.SaveDefinition(editor.GetTargetFile())

        Dim errlog As String = ""
        Dim table As DataTable = New UnstructuredFileConverter.UnstructuredFileConverter().Preview(editor.GetTargetFile(), source, errlog)
        Assert.Equal("", errlog)
        Assert.Equal(New String() {"1|DTL|ACC001|100.5", "2|DTL|ACC002|200"}, Rows(table))
    End Sub

    ''' <summary>
    ''' Preview as frmMA5000 opens it: frmMA5002 lists the rows the converter extracts.
    ''' </summary>
    <Fact>
    Public Sub Preview_ScreenShowsTheExtractedRows()
        Dim source As String = WriteSource("preview.txt", "HDR BATCH01 20260101", "DTL ACC001 00100.50", "DTL ACC002 00200.00", "TRL 002")
        Dim definition As String = Path.Combine(_dir, "preview.mdt")
        UnstructuredTests.FixedWidthBatch("1").SaveToFile(definition)

        Dim preview As New frmMA5002
        _forms.Add(preview)
        preview.UserID = "BKMASTER"
        ' lblConvertMessage is assigned a new Label before Show, along with the other values the
        ' screen reads.
        preview.lblConvertMessage = New Label
        preview.DefinitionFile = definition
        preview.SourceFile = source
        preview.Show()
        Application.DoEvents()

        ' Two detail lines give two records and none in error; the grid's second row holds the
        ' second account.
        Assert.Equal("2", Part(Of TextBox)(preview, "TotalRecordsTextBox").Text)
        Assert.Equal("0", Part(Of TextBox)(preview, "ErrorRecordTextBox").Text)
        Assert.Equal("ACC002", Part(Of DataGridView)(preview, "OutputDataGirdView").Rows(1).Cells("Account").Value)
        Assert.Empty(_modalTexts)
    End Sub

    ''' <summary>
    ''' frmMA5000's Preview runs on the source file the user chose after loading the definition.
    ''' </summary>
    <Fact>
    Public Sub Preview_UsesTheSourceChosenAfterTheDefinition()
        Dim source As String = WriteSource("monday.txt", "HDR BATCH01 20260101", "DTL ACC001 00100.50", "TRL 001")
        Dim definition As String = Path.Combine(_dir, "daily.mdt")
        Dim converter As UnstructuredFileConverter.UnstructuredFileConverter = UnstructuredTests.FixedWidthBatch("1")
        converter.SourceFile = source
        converter.DefinitionDesc = "Daily batch"
        ' The definition is saved with monday.txt as its source, which the screen fills in when
        ' the definition is loaded.
        converter.SaveToFile(definition)

        Dim screen As New frmMA5000
        _forms.Add(screen)
        screen.Show()
        Part(Of TextBox)(screen, "DefinationFileTextBox").Text = definition
        Assert.Equal(source, Part(Of TextBox)(screen, "SourceFileTextBox").Text)
        ' The source is then replaced by a file with three details, and the preview must count
        ' those three.
        Part(Of TextBox)(screen, "SourceFileTextBox").Text = WriteSource("tuesday.txt", "HDR BATCH02 20260102", "DTL ACC001 00100.50", "DTL ACC002 00200.00", "DTL ACC003 00300.00", "TRL 003")
        Click(screen, "btnPreview_Click")

        ' The preview's result appears in a modal form that the timer closes; Single requires
        ' exactly one, and its control texts must show 3 followed by "Total Records:".
        Assert.Contains("| 3 | Total Records:", _modalTexts.Single())
    End Sub

End Class
