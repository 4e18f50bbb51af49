Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.Magic.UI

''' <summary>
''' Convert menu and Quick Conversion: each job runs through the forms the menu opens
''' and the UI's ConversionModule, with a helper that answers the modal boxes the code shows.
''' </summary>
<Collection("WinForms")>
Public Class ConvertTests
    Implements IClassFixture(Of ConvertTests.TempFolder), IDisposable

#Region "Helpers"

    ''' <summary>Removes the test folder tree once the class has run.</summary>
    Public Class TempFolder
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' xUnit disposes a class fixture once, after all tests of the class. The tree is
            ' removed only if Root was read, and so created, at some point.
            If _root IsNot Nothing AndAlso Directory.Exists(_root) Then Directory.Delete(_root, True)
        End Sub
    End Class

    ''' <summary>Closes a form shown without a message loop, so that My.Forms makes a new one next time.</summary>
    Friend Shared Sub CloseForm(ByVal f As Form)
        ' The form is disposed as well as closed, because the My.Forms default-instance property
        ' hands out a new form only once the old one is disposed. DoEvents then handles messages
        ' the close posted, since no message loop runs here.
        f.Close()
        f.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This is the UI project's assembly. ApplyFolders uses it to reach a module of that project by
    ''' name through reflection.
    ''' </summary>
    Friend Shared ReadOnly UiAssembly As Assembly = GetType(frmQuickConversion).Assembly

    ''' <summary>A folder tree standing in for C:\ZALVALIX\..., set once before any module reads it.</summary>
    Friend Shared ReadOnly Property Root As String
        Get
            ' The first read builds the tree and points the settings at it. Every later read, from
            ' any test in this process, returns the same folder.
            If _root Is Nothing Then _root = InitRoot()
            Return _root
        End Get
    End Property
    Private Shared _root As String

    ''' <summary>
    ''' Maps a setting key to a folder below Root. InitRoot creates each folder and ApplyFolders
    ''' points each setting at it, so an entry added here gets both.
    ''' </summary>
    Private Shared ReadOnly Folders As New Dictionary(Of String, String) From {
            {"MasterTemplateViewFolder", "master"}, {"MasterTemplateViewDraftFolder", Path.Combine("master", "draft")},
            {"CommonTemplateTextFolder", "common"}, {"CommonTemplateTextDraftFolder", Path.Combine("common", "draft")},
            {"CommonTemplateExcelFolder", "common excel"}, {"CommonTemplateExcelDraftFolder", Path.Combine("common excel", "draft")},
            {"SwiftFolder", "SWIFT"}, {"SwiftDraftFolder", Path.Combine("SWIFT", "Draft")},
            {"ConvertCommonFolder", "Converted Common"}, {"ConvertSWIFTFolder", "Converted SWIFT"},
            {"DefinitionFileFolder", "Definition"}, {"SampleSourceFolder", "Sample source"}}

    Private Shared Function InitRoot() As String
        ' The process id in the folder name keeps two test processes running at once from sharing
        ' one tree.
        Dim r As String = Path.Combine(Path.GetTempPath(), "uiconvert-tests-" & Process.GetCurrentProcess().Id)
        For Each kv In Folders
            Directory.CreateDirectory(Path.Combine(r, kv.Value))
        Next
        ' This folder is not listed in Folders, because its setting, IntermediateFile, names a
        ' file inside it rather than the folder itself.
        Directory.CreateDirectory(Path.Combine(r, "Intermediary"))
        ApplyFolders(r)
        ' Writes, once for all tests, the master template that every common template below names
        ' as its output.
        SaveGcmsMaster(r)
        Return r
    End Function

    ''' <summary>
    ''' Points the settings, the modules that took them and what frmMain's InitAppSettings hands on
    ''' at the test folders; again before each test, as other tests point them elsewhere.
    ''' </summary>
    Private Shared Sub ApplyFolders(ByVal r As String)
        For Each kv In Folders
            ' Each setting receives an absolute path under r.
            SetSetting(kv.Key, Path.Combine(r, kv.Value))
        Next
        SetSetting("IntermediateFile", Path.Combine(r, "Intermediary", "MDTOutput.txt"))
        ' These modules hold their own copies of the folders. Changing the settings alone would
        ' leave them pointing at the earlier places.
        CommonTemplateModule.CommonTemplateTextFolder = Path.Combine(r, "common")
        CommonTemplateModule.CommonTemplateExcelFolder = Path.Combine(r, "common excel")
        CommonTemplateModule.SwiftFolder = Path.Combine(r, "SWIFT")
        ' The module is reached by name through reflection rather than by type. Its fields take
        ' the folder with a closing directory separator, unlike the settings above.
        Dim masterModule As Type = UiAssembly.GetType("ZALVALIX.Magic.UI.MasterTemplateModule")
        masterModule.GetField("MasterTemplateViewFolder").SetValue(Nothing, Path.Combine(r, "master") & Path.DirectorySeparatorChar)
        masterModule.GetField("MasterTemplateViewDraftFolder").SetValue(Nothing, Path.Combine(r, "master", "draft") & Path.DirectorySeparatorChar)
        ' The shared-function fields get the same separator-ended folders as the module. Their
        ' extension comes from HelperModule, the same extension SaveGcmsMaster uses for the file
        ' it writes.
        MasterTemplateSharedFunction._masterTemplateViewFolder = Path.Combine(r, "master") & Path.DirectorySeparatorChar
        MasterTemplateSharedFunction._masterTemplateViewDraftFolder = Path.Combine(r, "master", "draft") & Path.DirectorySeparatorChar
        MasterTemplateSharedFunction._masterTemplateFileExtension = HelperModule.GetMasterTemplateFileExtension
    End Sub

    Public Sub New()
        ' xUnit makes a new instance for each test. The folders are therefore re-pointed before
        ' every test, even after another test class moved them.
        ApplyFolders(Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposes the UI's default forms after each test, so the next test starts with new forms.
        UiStart.DisposeDefaultForms()
    End Sub

#End Region

#Region "Templates"

    ''' <summary>
    ''' This name is used both as the file name of the saved master template and as the
    ''' OutputTemplateName of every common template below.
    ''' </summary>
    Friend Const Master As String = "GCMS Test"

    ''' <summary>The fields of a GCMS master template: name, data type, length, default value.</summary>
    Private Shared ReadOnly GcmsFields As String()() = {
        ({"Settlement Account No", "Text", "34", ""}), ({"Value Date", "DateTime", "8", ""}),
        ({"Customer Reference", "Text", "16", ""}), ({"Sector Selection", "Text", "20", ""}),
        ({"Currency", "Text", "3", "USD,SGD"}), ({"Remittance Amount", "Number", "15", ""}),
        ({"Exchange Method", "Text", "4", ""}), ({"Contract Number", "Text", "16", ""}),
        ({"Intermediary Bank/Branch", "Text", "35", ""}), ({"Intermediary Bank Master Code", "Text", "11", ""}),
        ({"Beneficiary Bank", "Text", "35", ""}), ({"Beneficiary Bank Master Code", "Text", "11", ""}),
        ({"Beneficiary A/C No", "Text", "34", ""}), ({"Beneficiary Name", "Text", "35", ""}),
        ({"Message To Beneficiary", "Text", "140", ""}), ({"Purpose of Remittance", "Text", "35", ""}),
        ({"Information To Remitting Bank", "Text", "140", ""}), ({"Bank Charges", "Text", "3", ""}),
        ({"Charges Account Number", "Text", "34", ""}), ({"Consolidate Field", "Text", "35", ""})}

    ''' <summary>Source field mapped to each bank field by the test templates.</summary>
    Friend Shared ReadOnly Mapping As New Dictionary(Of String, String) From {
        {"Settlement Account No", "Account"}, {"Currency", "Currency"}, {"Remittance Amount", "Amount"},
        {"Customer Reference", "Reference"}, {"Beneficiary Name", "Beneficiary"}, {"Bank Charges", "Charges"}}

    Private Shared Sub SaveGcmsMaster(ByVal r As String)
        ' The master is built field by field from GcmsFields, in that order. A DateTime field gets
        ' the YYYYMMDD layout; every other field gets an empty date format.
        Dim masterTemplate As New MasterTemplateNonFixed
        masterTemplate.TemplateName = Master
        masterTemplate.Description = "GCMS output"
        masterTemplate.OutputFormat = "GCMS"
        masterTemplate.CustomerOutputExtension = "txt"
        masterTemplate.TemplateStatus = True
        For Each f As String() In GcmsFields
            Dim detail As New MasterTemplateNonFixedDetail
            detail.FieldName = f(0)
            detail.DataType = f(1)
            ' Lengths are stored as strings in GcmsFields and parsed here, so a value that is not
            ' a number would throw when Root is first read.
            detail.DataLength = CInt(f(2))
            detail.DefaultValue = f(3)
            detail.DateFormat = If(f(1) = "DateTime", "YYYYMMDD", "")
            detail.Detail = "Yes"
            masterTemplate.MasterTemplateNonFixedDetailCollection.Add(detail)
        Next
        ' Saved as the template name plus the master extension, in the master folder, which is the
        ' folder ApplyFolders hands the modules.
        masterTemplate.SaveToFile2(Path.Combine(r, "master", Master & HelperModule.GetMasterTemplateFileExtension))
    End Sub

    ''' <summary>Source fields of a SWIFT template mapped to the same bank fields.</summary>
    Friend Shared ReadOnly SwiftMapping As New Dictionary(Of String, String) From {
        {"Settlement Account No", "50K-1"}, {"Currency", "32A-2"}, {"Remittance Amount", "32A-3"},
        {"Customer Reference", "20-1"}, {"Beneficiary Name", "59-2"}, {"Bank Charges", "71A-1"}}

    ''' <summary>Fills a common template's fields from the source names and maps them to GCMS.</summary>
    Friend Shared Sub MapToGcms(ByVal template As ICommonTemplate, ByVal sourceFields As String(), Optional ByVal map As Dictionary(Of String, String) = Nothing)
        ' With no map given, the bank-field-to-source map of the text and workbook templates is
        ' used.
        If map Is Nothing Then map = Mapping
        ' Every name passed becomes a source field, whether or not any bank field maps to it.
        For Each name As String In sourceFields
            Dim source As New MapSourceField
            source.SourceFieldName = name
            template.MapSourceFields.Add(source)
        Next
        For Each f As String() In GcmsFields
            Dim bank As New MapBankField
            bank.BankField = f(0)
            bank.DataType = f(1)
            bank.DataLength = CInt(f(2))
            bank.DateFormat = If(f(1) = "DateTime", "YYYYMMDD", "")
            bank.Detail = "Yes"
            ' A bank field is mapped only when the map names it and the mapped source name was
            ' passed. For example, Currency maps to Currency, while Value Date has no entry and
            ' stays unmapped.
            If map.ContainsKey(f(0)) AndAlso sourceFields.Contains(map(f(0))) Then
                Dim mapped As New MapSourceField
                mapped.SourceFieldName = map(f(0))
                bank.MappedSourceFields.Add(mapped)
            End If
            ' All twenty master fields are added as bank fields in the master's order, whether
            ' mapped or not.
            template.MapBankFields.Add(bank)
        Next
    End Sub

    ''' <summary>
    ''' A Text template of comma-separated payments; with a definition file, it reads the
    ''' converter's intermediate file instead: a header line, then ";"-ended fields in double quotes.
    ''' </summary>
    Friend Shared Function SaveTextTemplate(ByVal name As String, Optional ByVal definitionFile As String = "") As CommonTemplateTextDetail
        Dim template As New CommonTemplateTextDetail
        template.CommonTemplateName = name
        template.OutputTemplateName = Master
        template.IsEnabled = True
        template.DelimiterCharacter = ","
        template.EnclosureCharacter = "None"
        ' The source has no header line, so transactions start on row 1.
        template.TransactionStartRowNumber = "1"
        template.DecimalSeparator = "."
        template.ThousandSeparator = "No Separator"
        template.DateSeparator = "No Space"
        template.DateType = "YYYYMMDD"
        template.IsAmountInDollars = True
        template.DefinitionFileName = definitionFile
        ' With a definition file, the template reads the converter's intermediate file instead of
        ' the source. Delimiter, enclosure and first row then follow that file's layout: ';',
        ' double quotes, and payments starting after the header line.
        If definitionFile <> "" Then
            template.DelimiterCharacter = ";"
            template.EnclosureCharacter = "Double Quote"
            template.TransactionStartRowNumber = "2"
            ' Passes seven source names, one more than the map uses. End is listed but maps to no
            ' bank field.
            MapToGcms(template, {"Account", "Currency", "Amount", "Reference", "Beneficiary", "Charges", "End"})
            template.SaveToFile2(Path.Combine(Root, "common", name & HelperModule.GetCommonTemplateFileExtension))
            Return template
        End If
        MapToGcms(template, {"Account", "Currency", "Amount", "Reference", "Beneficiary", "Charges"})
        ' Both branches save under the common text folder with the common template extension,
        ' overwriting any template of the same name.
        template.SaveToFile2(Path.Combine(Root, "common", name & HelperModule.GetCommonTemplateFileExtension))
        Return template
    End Function

    ''' <summary>Two payments that pass GCMS validation, one line each.</summary>
    Friend Shared Function WriteTextSource(ByVal name As String) As String
        Dim file As String = Path.Combine(Root, name)
        ' The fields come in the order Account, Currency, Amount, Reference, Beneficiary, Charges,
        ' which matches the names SaveTextTemplate maps. BEN is one of the charge codes the master
        ' accepts.
        IO.File.WriteAllLines(file, {"1234567890USD,USD,100.50,REF001,JOHN TAN,BEN", "2234567890USD,USD,250.00,REF002,MARY LIM,BEN"})
        Return file
    End Function

    Friend Shared Function ConvertedFiles(ByVal folder As String) As String()
        ' Leaves out the name-plus-HASH.txt file that hashing writes beside the output, so it does
        ' not count as a converted file.
        Return Directory.GetFiles(folder).Where(Function(f) Not f.EndsWith("HASH.txt")).ToArray()
    End Function

#End Region

#Region "Convert Common Transaction (Text)"

    Private Shared Function LogFile(ByVal name As String) As String
        ' Convert logs are kept beside the program, outside Root. The TempFolder fixture does not
        ' remove them, so each test deletes them itself.
        Return Path.Combine(Application.StartupPath, name)
    End Function

    ''' <summary>Opens the Text conversion screen and fills it as a user would.</summary>
    Private Shared Function OpenTextScreen(ByVal template As String, ByVal source As String, ByVal saveLocation As String) As Form
        Dim screen As Form = DefaultForm("frmConvertCommonTransactionText")
        screen.Show()
        FillTextScreen(screen, template, source, saveLocation)
        Return screen
    End Function

    ''' <summary>Leaving the template box clears the source file and value date, so all are filled again.</summary>
    Private Shared Sub FillTextScreen(ByVal screen As Form, ByVal template As String, ByVal source As String, ByVal saveLocation As String)
        Dim combo = Find(Of ComboBox)(screen, "CommonTemplateComboBox")
        ' The template is chosen through SelectedValue, and the LostFocus handler is run by hand
        ' because no focus moves without a user. It must run before the other boxes are filled,
        ' since it clears the source file and the value date.
        combo.SelectedValue = template
        UiStart.Run(screen, "CommonTemplateComboBox_LostFocus", combo, EventArgs.Empty)
        Find(Of TextBox)(screen, "SourceFileTextBox").Text = source
        Find(Of TextBox)(screen, "SaveLocationTextBox").Text = saveLocation
        ' The value date comes from the picker, set to today, rather than from the file.
        Find(Of CheckBox)(screen, "ValueDateCheckBox").Checked = True
        Find(Of DateTimePicker)(screen, "ValueDatePicker").Value = Date.Today
    End Sub

    ''' <summary>Preview, then Convert in the preview (not consolidated, generated file name).</summary>
    Private Shared Sub PreviewAndConvert(ByVal screen As Form, ByVal previewButton As String)
        Find(Of Button)(screen, previewButton).PerformClick()
        Dim preview As Form = DefaultForm("frmPreview")
        ' Find here searches all nested controls; index 0 throws if the preview holds no such
        ' control.
        Dim uc = preview.Controls.Find("UcCommonTemplatePreview1", True)(0)
        ' The Convert handler of the preview's user control is invoked directly rather than
        ' through a button click.
        UiStart.Run(uc, "btnConvert_Click", uc, EventArgs.Empty)
    End Sub

    Private Shared Function ConvertAnswers(ByVal text As String) As String
        ' Answers No to the consolidation question, so payments are converted one by one. Answers
        ' No to the repeat-source question, so nothing more is written, and OK to anything else.
        If text.Contains("consolidate the data") Then Return "No"
        If text.Contains("already been converted") Then Return "No"
        Return "OK"
    End Function

    <Fact>
    Public Sub TextConversion_WritesOutputConvertLogAndActivityLog()
        Dim template As String = "Text Payments"
        SaveTextTemplate(template)
        Dim source As String = WriteTextSource("payments.txt")
        Dim output As String = Path.Combine(Root, "text-out")
        Directory.CreateDirectory(output)
        ' Removes any log left from an earlier run, so the log check below can pass only on this
        ' run's entry.
        File.Delete(LogFile("ConvertCommon.log"))
        Using answers As New ModalAnswerer(AddressOf ConvertAnswers)
            Dim screen As Form = OpenTextScreen(template, source, output)
            Try
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("successfully done")
                Dim written As String() = ConvertedFiles(output)
                Assert.Single(written)
                Dim lines As String() = File.ReadAllLines(written(0))
                Assert.Contains(lines, Function(l) l.Contains("1234567890USD") AndAlso l.Contains("100.50"))
                Assert.Contains(lines, Function(l) l.Contains("2234567890USD") AndAlso l.Contains("250.00"))
                ' The convert log beside the program names the source; the activity log the output.
                Dim logged As DataTable = HelperModule.ReadConvertLog(Application.StartupPath, LogFile("ConvertCommon.log"))
                ' ReadConvertLog returns a table with a FileName column, and the full source path
                ' is expected among its rows.
                Assert.Contains(logged.Rows.Cast(Of DataRow), Function(r) CStr(r("FileName")) = source)
                ' The activity log is the file named by today's date as yyyyMMdd in the en-US
                ' culture. Its text must contain the output's file name.
                Assert.Contains(Path.GetFileName(written(0)), HelperModule.ReadActivityLog(Date.Now.ToString("yyyyMMdd", HelperModule.enUSCulture) & ".log", False, "BKMASTER"))

                ' The same source again: the user is asked, says No, and nothing more is written.
                FillTextScreen(screen, template, source, output)
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("already been converted")
                ' Still only one file, because the No answer stopped the second conversion.
                Assert.Single(ConvertedFiles(output))

                ' Data the GCMS master refuses (Bank Charges not BEN, OUR or SHA) is not converted.
                Dim refused As String = Path.Combine(Root, "refused.txt")
                ' Only the first line has a refused charge code, yet the whole file is refused: no
                ' second output file appears.
                File.WriteAllLines(refused, {"1234567890USD,USD,100.50,REF003,JOHN TAN,XYZ", "2234567890USD,USD,250.00,REF004,MARY LIM,BEN"})
                FillTextScreen(screen, template, refused, output)
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("cannot be converted as there are errors")
                Assert.Single(ConvertedFiles(output))

                ' No source file chosen: Preview names the missing field and stops.
                Find(Of TextBox)(screen, "SourceFileTextBox").Text = ""
                ' Clears earlier captions, so whatever Seen holds afterwards comes from this click
                ' alone.
                answers.Seen.Clear()
                Find(Of Button)(screen, "btnPreview").PerformClick()
                answers.AssertSaw("Source File Name")
            Finally
                ' Runs even when an assert fails, so the next test gets new default forms.
                ' frmPreview is closed whether or not a preview opened.
                CloseForm(screen)
                CloseForm(DefaultForm("frmPreview"))
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TextConversion_AShortSettlementAccountIsRefusedWithTheErrorsMessage()
        Dim template As String = "Short Account"
        SaveTextTemplate(template)
        ' Builds a second template with a Date source field mapped to Value Date. It is saved
        ' again over the file that SaveTextTemplate has just written for it.
        Dim dated As CommonTemplateTextDetail = SaveTextTemplate("Dated Payments")
        dated.MapSourceFields.Add(New MapSourceField With {.SourceFieldName = "Date"})
        dated.MapBankFields.Cast(Of MapBankField).Single(Function(b) b.BankField = "Value Date").MappedSourceFields.Add(New MapSourceField With {.SourceFieldName = "Date"})
        dated.SaveToFile2(Path.Combine(Root, "common", "Dated Payments" & HelperModule.GetCommonTemplateFileExtension))
        Dim source As String = Path.Combine(Root, "short-account.txt")
        ' The settlement account here has only five digits, and the test expects validation to
        ' refuse it.
        File.WriteAllLines(source, {"12345,USD,100.50,REF005,JOHN TAN,BEN"})
        Dim output As String = Path.Combine(Root, "short-out")
        Directory.CreateDirectory(output)
        Using answers As New ModalAnswerer(AddressOf ConvertAnswers)
            Dim screen As Form = OpenTextScreen(template, source, output)
            Try
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("cannot be converted as there are errors")
                ' GetFiles is used rather than ConvertedFiles, so not even a hash file may be
                ' present.
                Assert.Empty(Directory.GetFiles(output))

                ' A value date taken from the file, but written in another layout than the
                ' template's date type (YYYYMMDD), is refused too.
                File.WriteAllLines(source, {"1234567890USD,USD,100.50,REF005,JOHN TAN,BEN,2026-12-18"})
                FillTextScreen(screen, "Dated Payments", source, output)
                ' Unchecked after FillTextScreen checked it, so the value date comes from the
                ' mapped Date column instead of the picker.
                Find(Of CheckBox)(screen, "ValueDateCheckBox").Checked = False
                Find(Of Button)(screen, "btnPreview").PerformClick()
                answers.AssertSaw("not a valid date")
                Assert.Empty(Directory.GetFiles(output))
            Finally
                CloseForm(screen)
                CloseForm(DefaultForm("frmPreview"))
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GcmsHashing_ShowsTheSourceHashAndWritesTheOutputHash()
        Dim template As String = "Hashed Payments"
        SaveTextTemplate(template)
        Dim source As String = WriteTextSource("hashed.txt")
        Dim output As String = Path.Combine(Root, "hash-out")
        Directory.CreateDirectory(output)
        ' The source hash is SHA512 over the file's bytes, as hex. The box shown before the
        ' preview must contain this hash.
        Dim sourceHash As String = HelperModule.ComputeHashAsHexString(File.ReadAllBytes(source), "SHA512")
        ' The lambda below closes over this variable, so assigning it later changes how the next
        ' hash box is answered.
        Dim answerHash As String = "Cancel"
        ' Turned back off in Finally, so later tests convert without the hash step.
        SetSetting("GCMSHashing", "True")
        ' Boxes whose text begins with Source Hash Value receive the current answerHash; all other
        ' boxes go to ConvertAnswers.
        Using answers As New ModalAnswerer(Function(t) If(t.StartsWith("Source Hash Value"), answerHash, ConvertAnswers(t)))
            Dim screen As Form = OpenTextScreen(template, source, output)
            Try
                ' Cancel in the hash view stops before the preview.
                Find(Of Button)(screen, "btnPreview").PerformClick()
                answers.AssertSaw(sourceHash)
                ' Nothing is written, not even a hash file.
                Assert.Empty(Directory.GetFiles(output))

                answerHash = "Proceed"
                ' The screen is refilled before the second attempt, which answers Proceed.
                FillTextScreen(screen, template, source, output)
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("Output Hash File")
                Dim written As String = Assert.Single(ConvertedFiles(output))
                ' The hash file takes the output's name without its extension, followed by
                ' HASH.txt, in the same folder.
                Dim hashFile As String = Path.Combine(output, Path.GetFileNameWithoutExtension(written) & "HASH.txt")
                ' The output hash is computed over the file read as text, not as bytes, and is
                ' compared with the hash file after trimming.
                Assert.Equal(HelperModule.ComputeHashAsHexString(File.ReadAllText(written), "SHA512"), File.ReadAllText(hashFile).Trim())
            Finally
                SetSetting("GCMSHashing", "False")
                CloseForm(screen)
                CloseForm(DefaultForm("frmPreview"))
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A definition file that takes the payments out of a fixed-width report: lines starting
    ''' "PAY", one column per field by start (0-based) and length.
    ''' </summary>
    Private Shared Function SaveDefinition(ByVal name As String) As String
        Dim converter As New UnstructuredFileConverter.UnstructuredFileConverter
        converter.SourceFileType = "F"
        Dim id As New UnstructuredFileConverter.Identifier
        id.IDNo = "ID1"
        id.IDString = "PAY"
        id.IDType = "D"
        id.LineOffset = "0"
        converter.IdentifierCollection.Add(id)
        For Each c As String() In {({"Account", "4", "13"}), ({"Currency", "18", "3"}), ({"Amount", "22", "8"}),
                                   ({"Reference", "31", "6"}), ({"Beneficiary", "38", "10"}), ({"Charges", "49", "3"})}
            ' Start and length follow the report line "PAY " plus padded fields: Account 4–16,
            ' space at 17, Currency 18–20, Amount 22–29, Reference 31–36, Beneficiary 38–47,
            ' Charges 49–51.
            Dim col As New UnstructuredFileConverter.Column
            col.ColName = c(0)
            col.IDNo = "ID1"
            col.Start = c(1)
            col.ColLength = c(2)
            col.Repeat = "0"
            col.ColDataType = "T"
            col.ColNo = "0"
            ' Trim strips the padding, so an amount written as 100.50 and padded to eight
            ' characters comes out as 100.50.
            col.DataFormat = "Trim"
            col.ColLineNo = "0"
            col.DelimColNo = "0"
            col.MultiLineEnd = ""
            col.Delimiter = ""
            col.TextQualifier = ""
            converter.ColumnCollection.Add(col)
        Next
        ' The definition is saved under the Definition folder with the .mdt extension, and
        ' DefinitionFile is set to the same path before saving.
        Dim definition As String = Path.Combine(Root, "Definition", name & ".mdt")
        converter.DefinitionFile = definition
        converter.SaveToFile(definition)
        Return definition
    End Function

    <Fact>
    Public Sub TextConversion_ATemplateWithADefinitionFileGoesThroughTheUnstructuredConverter()
        Dim template As String = "Report Payments"
        SaveTextTemplate(template, SaveDefinition("payments-report"))
        Dim source As String = Path.Combine(Root, "payments-report.txt")
        ' The title line and the page line do not begin with PAY, so only the two PAY lines should
        ' become records. String.Format pads each field to its column width.
        File.WriteAllLines(source, {"REPORT OF PAYMENTS 15/12/2026",
                                    String.Format("PAY {0,-13} {1,-3} {2,-8} {3,-6} {4,-10} {5,-3}", "1234567890USD", "USD", "100.50", "REF001", "JOHN TAN", "BEN"),
                                    "  page 1",
                                    String.Format("PAY {0,-13} {1,-3} {2,-8} {3,-6} {4,-10} {5,-3}", "2234567890USD", "USD", "250.00", "REF002", "MARY LIM", "BEN")})
        Dim output As String = Path.Combine(Root, "report-out")
        Directory.CreateDirectory(output)
        Using answers As New ModalAnswerer(AddressOf ConvertAnswers)
            Dim screen As Form = OpenTextScreen(template, source, output)
            Try
                ' The screen is expected to fill the definition file box from the chosen template
                ' by itself.
                Assert.EndsWith("payments-report.mdt", Find(Of TextBox)(screen, "txtDefinitionFile").Text)
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("successfully done")
                ' The converter wrote the intermediate file the template reads.
                Assert.Contains("""JOHN TAN"";", File.ReadAllText(Path.Combine(Root, "Intermediary", "MDTOutput.txt")))
                Dim lines As String() = File.ReadAllLines(Assert.Single(ConvertedFiles(output)))
                ' Exactly two lines contain USD, which shows that the title and page lines
                ' produced no records.
                Assert.Equal(2, lines.Count(Function(l) l.Contains("USD")))
                Assert.Contains(lines, Function(l) l.Contains("1234567890USD") AndAlso l.Contains("JOHN TAN"))
                Assert.Contains(lines, Function(l) l.Contains("2234567890USD") AndAlso l.Contains("250.00"))
            Finally
                CloseForm(screen)
                CloseForm(DefaultForm("frmPreview"))
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PreviewAndConsolidate_SumsThePaymentsOfOneBeneficiary()
        Dim template As String = "Consolidated Payments"
        SaveTextTemplate(template)
        Dim source As String = Path.Combine(Root, "one-beneficiary.txt")
        File.WriteAllLines(source, {"1234567890USD,USD,100.50,REF001,JOHN TAN,BEN", "1234567890USD,USD,250.00,REF002,JOHN TAN,BEN", "2234567890USD,USD,70.00,REF003,MARY LIM,BEN"})
        Using answers As New ModalAnswerer(AddressOf ConvertAnswers)
            ' Root is given as the save location, but nothing is converted in this test.
            Dim screen As Form = OpenTextScreen(template, source, Root)
            ' The default instance is taken before the click. The asserts rely on the Preview
            ' button filling this same instance.
            Dim preview As Form = DefaultForm("frmPreview")
            Try
                Find(Of Button)(screen, "btnPreview").PerformClick()
                ' The preview's MDI parent, frmMain, stays hidden behind its licence check: the preview is shown on its own.
                preview.MdiParent = Nothing
                preview.Show()
                Find(Of Button)(preview, "btnConsolidate").PerformClick()
                ' The group-by grid lives in the user control of frmConsolidate, which the
                ' preview's Consolidate button opens.
                Dim consolidate As Control = Find(Of Control)(DefaultForm("frmConsolidate"), "UcCommonTemplateConlidate1")
                Dim groupBy = Find(Of DataGridView)(consolidate, "dgvGroupBy")
                ' Column 1 of the first row holds the grouping field, preset to Consolidate Field,
                ' and the test switches it to Beneficiary Name.
                Assert.Equal("Consolidate Field", groupBy.Item(1, 0).Value)
                groupBy.Item(1, 0).Value = "Beneficiary Name"
                ' The handler is invoked directly on the user control, as with Convert in
                ' PreviewAndConvert.
                UiStart.Run(consolidate, "btnConsolidate_Click", consolidate, EventArgs.Empty)
                Dim rows = Find(Of DataGridView)(preview, "dgvPreview").Rows.Cast(Of DataGridViewRow).ToList()
                ' Three payments become two rows. The first beneficiary's 100.50 and 250.00 make
                ' one row of 350.50, and the 70.00 payment stays alone.
                Assert.Equal(2, rows.Count)
                Dim john As DataGridViewRow = Assert.Single(rows, Function(r) CStr(r.Cells("Beneficiary Name").Value) = "JOHN TAN")
                Assert.Equal(350.5D, CDec(john.Cells("Remittance Amount").Value))
                Assert.Equal("2", Find(Of Label)(preview, "labelValueConsolidatedRecords").Text)
                ' No box was shown through the preview and the consolidation.
                Assert.Empty(answers.Seen)
            Finally
                CloseForm(screen)
                CloseForm(preview)
                CloseForm(DefaultForm("frmConsolidate"))
            End Try
        End Using
    End Sub

#End Region

#Region "Convert Common Transaction (Excel)"

    ''' <summary>A workbook with the sheet Payments: a header row and two payments.</summary>
    Private Const PaymentsXlsx As String =
        "UEsDBBQAAAAIAKwqj11uYbgN/gAAAC0CAAATAAAAW0NvbnRlbnRfVHlwZXNdLnhtbK2RzU7DMBCEX8XytYqdckAIJe2BnyNwKA+w" &
        "2JvEiv/kdUv69jhp4YAKXDit7JnZb2Q328lZdsBEJviWr0XNGXoVtPF9y193j9UNZ5TBa7DBY8uPSHy7aXbHiMRK1lPLh5zjrZSk" &
        "BnRAIkT0RelCcpDLMfUyghqhR3lV19dSBZ/R5yrPO/imuccO9jazh6lcn3oktMTZ3ck4s1oOMVqjIBddHrz+RqnOBFGSi4cGE2lV" &
        "DFxeJMzKz4Bz7rk8TDIa2Quk/ASuuORk5XtI41sIo/h9yYWWoeuMQh3U3pWIoJgQNA2I2VmxTOHA+NXf/MVMchnrfy7ytf+zh1y+" &
        "e/MBUEsDBBQAAAAIAKwqj12Y2uuLrgAAACcBAAALAAAAX3JlbHMvLnJlbHONz8EOgjAMBuBXWXqXgQdjDIOLMeFq8AHmVgYB1mWb" &
        "Cm/vjmI8eGz69/vTsl7miT3Rh4GsgCLLgaFVpAdrBNzay+4ILERptZzIooAVA9RVecVJxnQS+sEFlgwbBPQxuhPnQfU4y5CRQ5s2" &
        "HflZxjR6w51UozTI93l+4P7TgK3JGi3AN7oA1q4O/7Gp6waFZ1KPGW38UfGVSLL0BqOAZeIv8uOdaMwSCrwq+ebB6g1QSwMEFAAA" &
        "AAgArCqPXSZIMZK9AAAAHQEAAA8AAAB4bC93b3JrYm9vay54bWyNj8tuwkAMRX9l5D1M6AJVURI2CIldF+0HuBmHjMjYkT0U+PsO" &
        "rz0rv3Su7202lzS5P1KLwi2slhU44l5C5EMLP9+7xSc4y8gBJ2Fq4UoGm645ix5/RY6u4GwtjDnPtffWj5TQljITl8sgmjCXUQ/e" &
        "ZiUMNhLlNPmPqlr7hJHhoVDrOxoyDLGnrfSnRJwfIkoT5mLexjgbdM39gz2rY0zF9Bdeb4CVKLftPpSk4LSOpdF9WIHvGv8C/Stb" &
        "9w9QSwMEFAAAAAgArCqPXVr9gmuxAAAAKAEAABoAAAB4bC9fcmVscy93b3JrYm9vay54bWwucmVsc43PyQrCQAwG4FcZcrdpPYhI" &
        "p15E6FXqAwzTdKGdhcm49O0dPIgFD55C8pMvpDw+zSzuFHh0VkKR5SDIateOtpdwbc6bPQiOyrZqdpYkLMRwrMoLzSqmFR5GzyIZ" &
        "liUMMfoDIuuBjOLMebIp6VwwKqY29OiVnlRPuM3zHYZvA9amqFsJoW4LEM3i6R/bdd2o6eT0zZCNP07gw4WJB6KYUBV6ihI+I8Z3" &
        "KbKkAlYlrj6sXlBLAwQUAAAACACsKo9dodlWVU8BAABwBAAAGAAAAHhsL3dvcmtzaGVldHMvc2hlZXQxLnhtbIWUXU/DIBSG/wrh" &
        "3kI7N6dpu3RfUeNqso8LL0l3thJbWIA59+9li2k04egdHHh4D08C6eizbcgHGCu1ymgccUpAVXor1T6jm/X8ZkiJdUJtRaMVZPQM" &
        "lo7y9KTNu60BHPG8shmtnTs8MGarGlphI30A5Vd22rTC+anZM3swILZXqG1YwvmAtUIqmqfX2lQ4kadGn4jxffhqdRkUMSUuo1I1" &
        "UsHKGV+XNk9dXlSVPiqXMpen7FJi1TcyxpDJ0Rh/t3OAmaAxLZIyxYgl7OASAwFohkFjULCTlRQm1N0cvVEtzB7sb4R5h53IpBOZ" &
        "IGfESe+2P7gb3vPNahrSiYHh7RM0h/Ooz0MmMWI5m3MehzRixPPrY0nWRRlyiDHjWfmHv17nr4fwyX/+MBDxh+b0ecSD/jDi6i8J" &
        "+cOIRbF8Iy9Pi5A/jEH8sR+PmnW/Rf4FUEsBAhQDFAAAAAgArCqPXW5huA3+AAAALQIAABMAAAAAAAAAAAAAAIABAAAAAFtDb250" &
        "ZW50X1R5cGVzXS54bWxQSwECFAMUAAAACACsKo9dmNrri64AAAAnAQAACwAAAAAAAAAAAAAAgAEvAQAAX3JlbHMvLnJlbHNQSwEC" &
        "FAMUAAAACACsKo9dJkgxkr0AAAAdAQAADwAAAAAAAAAAAAAAgAEGAgAAeGwvd29ya2Jvb2sueG1sUEsBAhQDFAAAAAgArCqPXVr9" &
        "gmuxAAAAKAEAABoAAAAAAAAAAAAAAIAB8AIAAHhsL19yZWxzL3dvcmtib29rLnhtbC5yZWxzUEsBAhQDFAAAAAgArCqPXaHZVlVP" &
        "AQAAcAQAABgAAAAAAAAAAAAAAIAB2QMAAHhsL3dvcmtzaGVldHMvc2hlZXQxLnhtbFBLBQYAAAAABQAFAEUBAABeBQAAAAA="

    Friend Shared Function SaveExcelTemplate(ByVal name As String) As CommonTemplateExcelDetail
        Dim template As New CommonTemplateExcelDetail
        template.CommonTemplateName = name
        template.OutputTemplate = Master
        template.IsEnabled = True
        ' Worksheet Payments, columns A to F for the six source fields, the header on row 1 naming
        ' the fields, and payments from row 2.
        template.WorksheetName = "Payments"
        template.StartColumn = "A"
        template.EndColumn = "F"
        template.HeaderAtRow = "1"
        template.TransactionStartingRow = "2"
        template.HeaderAsFieldName = True
        template.DecimalSeparator = "."
        template.ThousandSeparator = "No Separator"
        template.DateSeparator = "No Space"
        template.DateType = "YYYYMMDD"
        template.IsAmountInDollars = True
        ' Uses the same six source names and map as the text templates.
        MapToGcms(template, {"Account", "Currency", "Amount", "Reference", "Beneficiary", "Charges"})
        template.SaveToFile2(Path.Combine(Root, "common excel", name & HelperModule.GetCommonTemplateFileExtension))
        Return template
    End Function

    <Fact>
    Public Sub ExcelConversion_ConvertsTheWorksheetThroughTheExcelStandIn()
        Dim template As String = "Excel Payments"
        SaveExcelTemplate(template)
        Dim source As String = Path.Combine(Root, "payments.xlsx")
        ' The workbook is written out from the Base64 constant on each run.
        File.WriteAllBytes(source, Convert.FromBase64String(PaymentsXlsx))
        Dim output As String = Path.Combine(Root, "excel-out")
        Directory.CreateDirectory(output)
        Using answers As New ModalAnswerer(AddressOf ConvertAnswers)
            Dim screen As Form = DefaultForm("frmConvertCommonTransactionExcel")
            screen.Show()
            Try
                ' No source file chosen: Preview names the missing field.
                Dim combo = Find(Of ComboBox)(screen, "CommonTemplateNameComboBox")
                combo.SelectedValue = template
                ' LostFocus is run by hand, as in FillTextScreen. The source box is still empty,
                ' so Preview must name the missing Source File.
                UiStart.Run(screen, "CommonTemplateNameComboBox_LostFocus", combo, EventArgs.Empty)
                Find(Of Button)(screen, "btnPreview").PerformClick()
                answers.AssertSaw("Source File")

                Find(Of TextBox)(screen, "SourceFileNameTextBox").Text = source
                ' Run by hand after the path is set, so the worksheet list comes from this
                ' workbook before Preview.
                UiStart.Run(screen, "PopulateWorksheetNames")
                Find(Of TextBox)(screen, "SaveLocationTextBox").Text = output
                Find(Of CheckBox)(screen, "UseValueDateCheckBox").Checked = True
                Find(Of DateTimePicker)(screen, "ValueDatePicker").Value = Date.Today
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("successfully done")
                Dim lines As String() = File.ReadAllLines(Assert.Single(ConvertedFiles(output)))
                Assert.Contains(lines, Function(l) l.Contains("1234567890USD") AndAlso l.Contains("JOHN TAN"))
                Assert.Contains(lines, Function(l) l.Contains("2234567890USD") AndAlso l.Contains("MARY LIM"))
                ' The header row must not reach the output as a payment.
                Assert.DoesNotContain(lines, Function(l) l.Contains("Beneficiary"))
            Finally
                CloseForm(screen)
                CloseForm(DefaultForm("frmPreview"))
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

#End Region

#Region "Convert Common Transaction (SWIFT)"

    Friend Shared Function SaveSwiftTemplate(ByVal name As String) As SwiftTemplate
        Dim template As New SwiftTemplate
        template.SwiftTemplateName = name
        template.OutputTemplateName = Master
        template.IsEnabled = True
        ' The decimal separator is a comma, as in the amounts of the MT lines, such as 100,50. The
        ' output is expected to show 100.50.
        template.DecimalSeparator = ","
        template.ThousandSeparator = "No Separator"
        template.DateSeparator = "No Space"
        ' Six-digit dates with a two-digit year, as the 32A lines begin.
        template.DateType = "YYMMDD"
        template.IsAmountInDollars = True
        ' The map's values are passed as the source names, so all six mapped bank fields find
        ' their source field.
        MapToGcms(template, SwiftMapping.Values.ToArray(), SwiftMapping)
        ' Saved in the SWIFT folder, but with the common template extension.
        template.SaveToFile2(Path.Combine(Root, "SWIFT", name & HelperModule.GetCommonTemplateFileExtension))
        Return template
    End Function

    ''' <summary>An MT file of two messages, each ended by a line "-".</summary>
    Friend Shared Function WriteSwiftSource(ByVal name As String) As String
        Dim file As String = Path.Combine(Root, name)
        ' The lines are joined with CRLF, and a closing CRLF follows the last dash line.
        IO.File.WriteAllText(file, String.Join(vbCrLf, {
            ":20:REF001", ":32A:261215USD100,50", ":50K:/1234567890USD", ":59:/BEN0001", "JOHN TAN", ":71A:BEN", "-",
            ":20:REF002", ":32A:261215USD250,00", ":50K:/2234567890USD", ":59:/BEN0002", "MARY LIM", ":71A:BEN", "-"}) & vbCrLf)
        Return file
    End Function

    <Fact>
    Public Sub SwiftConversion_ConvertsAnMtFile()
        Dim template As String = "MT Payments"
        SaveSwiftTemplate(template)
        Dim source As String = WriteSwiftSource("payments.mt")
        ' A comma text file, used to see a file that is not MT refused.
        Dim notSwift As String = WriteTextSource("not-mt.txt")
        Dim output As String = Path.Combine(Root, "swift-out")
        Directory.CreateDirectory(output)
        File.Delete(LogFile("ConvertSWIFT.log"))
        Using answers As New ModalAnswerer(AddressOf ConvertAnswers)
            Dim screen As Form = DefaultForm("frmConvertCommonTransactionSWIFT")
            screen.Show()
            Try
                ' Fills every box again on each call, since LostFocus clears the file and the
                ' value date.
                Dim fill = Sub(file As String)
                               Dim combo = Find(Of ComboBox)(screen, "SWIFTTemplateComboBox")
                               combo.SelectedValue = template
                               UiStart.Run(screen, "SWIFTTemplateComboBox_LostFocus", combo, EventArgs.Empty)
                               Find(Of TextBox)(screen, "SWIFTFileTextBox").Text = file
                               Find(Of TextBox)(screen, "SaveLocationTextBox").Text = output
                               Find(Of CheckBox)(screen, "ValueDateCheckBox").Checked = True
                               Find(Of DateTimePicker)(screen, "ValueDatePicker").Value = Date.Today
                           End Sub
                ' A file that is no MT message is refused at preview.
                fill(notSwift)
                Find(Of Button)(screen, "btnPreview").PerformClick()
                answers.AssertSaw("not a valid SWIFT file")
                ' The file is refused at preview, so the output folder stays empty.
                Assert.Empty(Directory.GetFiles(output))

                fill(source)
                PreviewAndConvert(screen, "btnPreview")
                answers.AssertSaw("successfully done")
                Dim lines As String() = File.ReadAllLines(Assert.Single(ConvertedFiles(output)))
                Assert.Contains(lines, Function(l) l.Contains("1234567890USD") AndAlso l.Contains("100.50") AndAlso l.Contains("REF001"))
                Assert.Contains(lines, Function(l) l.Contains("2234567890USD") AndAlso l.Contains("250.00") AndAlso l.Contains("MARY LIM"))
                ' This screen writes its own convert log, ConvertSWIFT.log, beside the program.
                Dim logged As DataTable = HelperModule.ReadConvertLog(Application.StartupPath, LogFile("ConvertSWIFT.log"))
                Assert.Contains(logged.Rows.Cast(Of DataRow), Function(r) CStr(r("FileName")) = source)
            Finally
                CloseForm(screen)
                CloseForm(DefaultForm("frmPreview"))
                File.Delete(LogFile("ConvertSWIFT.log"))
            End Try
        End Using
    End Sub

#End Region

#Region "Quick Conversion window"

    Private Shared Function QuickSetup(ByVal button As String, ByVal label As String, ByVal template As String, ByVal source As String, ByVal saveLocation As String) As QCSetup
        Dim setup As New QCSetup
        setup.SetupButton = button
        setup.QcItem.TemplateName = label
        ' The setup names the common template by file name: the template name plus .mct.
        setup.QcItem.CommonTemplateName = template & ".mct"
        setup.QcItem.SourceFormat = "TXT"
        setup.QcItem.SourceFileName = source
        setup.QcItem.SaveLocation = saveLocation
        ' With the master's txt output extension, this gives quick_payments.txt, the file the
        ' tests read back.
        setup.QcItem.OutputFileName = "quick_payments"
        setup.QcItem.RemoveRowsFromEnd = "0"
        setup.QcItem.TransactionEndsRow = "0"
        setup.QcItem.ValueDateCheck = True
        setup.QcItem.ValueDate = "0"
        Return setup
    End Function

    <Fact>
    Public Sub QuickConversion_RunsTheConversionOfAConfiguredButton()
        Dim template As String = "Quick Payments"
        SaveTextTemplate(template)
        Dim source As String = WriteTextSource("quick.txt")
        Dim output As String = Path.Combine(Root, "quick-out")
        Directory.CreateDirectory(output)
        Dim config As New QuickConversionConfigMaster
        config.SetupList.Add(QuickSetup("Setup1", "Daily Payments", template, source, output))
        ' Setup2 names a template that was never saved.
        config.SetupList.Add(QuickSetup("Setup2", "Missing Template", "No Such Template", source, output))
        ' A setup that leaves the definition file blank: its template's definition file is used.
        SaveTextTemplate("Quick Report", SaveDefinition("quick-report"))
        Dim report As String = Path.Combine(Root, "quick-report.txt")
        File.WriteAllLines(report, {"REPORT OF PAYMENTS", String.Format("PAY {0,-13} {1,-3} {2,-8} {3,-6} {4,-10} {5,-3}", "1234567890USD", "USD", "100.50", "REF001", "JOHN TAN", "BEN")})
        Dim reportOutput As String = Path.Combine(Root, "quick-report-out")
        Directory.CreateDirectory(reportOutput)
        ' Only setups 1, 2 and 4 are added, so the window is expected to show the third button
        ' disabled.
        config.SetupList.Add(QuickSetup("Setup4", "Report Payments", "Quick Report", report, reportOutput))
        ' The configuration is written, encrypted, to both magic.xml paths before the window is
        ' made, and the window's buttons are expected to show these setups.
        WriteMagicXml(config)
        ' Today's value date may fall on a non-working day; answering Yes lets the conversion go
        ' on.
        Using answers As New ModalAnswerer(Function(t) If(t.Contains("non-working day"), "Yes", ConvertAnswers(t)))
            ' COMMON users get this window at sign-in.
            Dim quick As Form = DefaultForm("frmQuickConversion")
            quick.Show()
            Try
                ' The button text is the setup's label.
                Assert.Equal("Daily Payments", Find(Of Button)(quick, "btnSetup1").Text)
                Assert.False(Find(Of Button)(quick, "btnSetup3").Enabled)

                ' A setup whose common template does not exist is refused before any conversion.
                Find(Of Button)(quick, "btnSetup2").PerformClick()
                answers.AssertSaw("Common Template does not exist")
                Assert.Empty(Directory.GetFiles(output))

                Find(Of Button)(quick, "btnSetup1").PerformClick()
                answers.AssertSaw("successfully done")
                ' The output is named by OutputFileName rather than by a generated name.
                Dim lines As String() = File.ReadAllLines(Path.Combine(output, "quick_payments.txt"))
                Assert.Contains(lines, Function(l) l.Contains("1234567890USD") AndAlso l.Contains("100.50"))
                Assert.Contains(lines, Function(l) l.Contains("2234567890USD") AndAlso l.Contains("250.00"))

                Find(Of Button)(quick, "btnSetup4").PerformClick()
                ' No message is checked for Setup4, only its output, which is read through its
                ' template's definition file.
                Assert.Contains(File.ReadAllLines(Path.Combine(reportOutput, "quick_payments.txt")), Function(l) l.Contains("1234567890USD") AndAlso l.Contains("JOHN TAN"))
            Finally
                CloseForm(quick)
                CloseForm(DefaultForm("frmPreview"))
                ' Removes magic.xml, so no other test finds these setups.
                DeleteMagicXml()
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub QuickConversion_ConsolidatesByTheConfiguredFieldsInAnyCase()
        Dim template As String = "Quick Consolidated"
        SaveTextTemplate(template)
        Dim source As String = Path.Combine(Root, "quick-same-account.txt")
        File.WriteAllLines(source, {"1234567890USD,USD,100.50,REF001,JOHN TAN,BEN", "1234567890USD,USD,250.00,REF001,JOHN TAN,BEN"})
        Dim output As String = Path.Combine(Root, "quick-consolidated")
        Directory.CreateDirectory(output)
        Dim config As New QuickConversionConfigMaster
        Dim setup As QCSetup = QuickSetup("Setup1", "Consolidated Payments", template, source, output)
        setup.QcItem.ConsolidateData = True
        ' The group fields are in lower case with a space after the comma, yet the output is
        ' expected grouped by the two fields.
        setup.QcItem.ConsolidateGroupFields = "settlement account no, customer reference"
        setup.QcItem.ConsolidationAmount = True
        setup.QcItem.ConsolidationPaymentMode = "+"
        config.SetupList.Add(setup)
        WriteMagicXml(config)
        Using answers As New ModalAnswerer(Function(t) If(t.Contains("non-working day"), "Yes", ConvertAnswers(t)))
            Dim quick As Form = DefaultForm("frmQuickConversion")
            quick.Show()
            Try
                Find(Of Button)(quick, "btnSetup1").PerformClick()
                answers.AssertSaw("successfully done")
                Dim lines As String() = File.ReadAllLines(Path.Combine(output, "quick_payments.txt"))
                ' Both lines share account and reference, so they make one line of 100.50 + 250.00
                ' = 350.50.
                Assert.Equal(1, lines.Count(Function(l) l.Contains("1234567890USD")))
                Assert.Contains(lines, Function(l) l.Contains("350.50"))
            Finally
                CloseForm(quick)
                CloseForm(DefaultForm("frmPreview"))
                DeleteMagicXml()
                File.Delete(LogFile("ConvertCommon.log"))
            End Try
        End Using
    End Sub

#End Region

#Region "Quick Conversion configuration (magic.xml)"

    ''' <summary>
    ''' magic.xml beside the program, as the editor names it (BaseDirectory followed by the name).
    ''' Under the test runner BaseDirectory has no closing separator, so the Quick Conversion window
    ''' (Path.Combine) names another file there: both are written and removed.
    ''' </summary>
    Private Shared ReadOnly MagicXml As String = AppDomain.CurrentDomain.BaseDirectory & "magic.xml"
    ''' <summary>
    ''' Both paths are written and deleted. When BaseDirectory ends with a separator they name the
    ''' same file, which is then written twice.
    ''' </summary>
    Private Shared ReadOnly MagicXmlPaths As String() = {MagicXml, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "magic.xml")}

    ''' <summary>
    ''' Generic, so that both the current setup list and the old layout with fixed slots can be
    ''' written.
    ''' </summary>
    Private Shared Sub WriteMagicXml(Of T)(ByVal config As T)
        Using ms As New MemoryStream
            Call New Xml.Serialization.XmlSerializer(GetType(T)).Serialize(ms, config)
            For Each p As String In MagicXmlPaths
                ' Serialized to UTF-8 bytes, turned back into a string and encrypted with
                ' HelperModule.AESEncrypt; the same text goes to each path.
                File.WriteAllText(p, HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(ms.ToArray())))
            Next
        End Using
    End Sub

    Private Shared Sub DeleteMagicXml()
        For Each p As String In MagicXmlPaths
            ' File.Delete does nothing for a missing file, so this also runs when no file was
            ' written.
            File.Delete(p)
        Next
    End Sub

    Private Shared Function OpenEditor() As Form
        ' The menu opens it as an MDI child of frmMain; frmMain stays behind its licence check here,
        ' so the form is shown on its own.
        Dim editor As Form = DefaultForm("frmQucikConversionEditor")
        editor.Show()
        Return editor
    End Function

    Private Shared Function ListedLabels(ByVal editor As Form) As List(Of String)
        Dim grid = Find(Of DataGridView)(editor, "QuickConvSettingDatagridView")
        ' Reads the label column of each grid row, in grid order.
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
    End Function

    Private Shared Sub AddSetup(ByVal editor As Form, ByVal label As String, ByVal button As String)
        ' Clicks New, fills the fields, then clicks Save. The common template is the label plus
        ' .mct, and the save location is Root.
        Find(Of Button)(editor, "btnNew").PerformClick()
        Find(Of TextBox)(editor, "txtQCLable").Text = label
        Find(Of ComboBox)(editor, "cboQCButton").SelectedItem = button
        Find(Of TextBox)(editor, "txtCommonTemplate").Text = label & ".mct"
        Find(Of RadioButton)(editor, "rbSourceTypeText").Checked = True
        Find(Of TextBox)(editor, "txtSaveLocation").Text = Root
        Find(Of Button)(editor, "btnSave").PerformClick()
    End Sub

    Private Shared Function SavedSetups() As QuickConversionConfigMaster
        ' Reads back only the editor's path, which is the file the editor itself writes.
        Dim xml As String = HelperModule.AESDecrypt(File.ReadAllText(MagicXml))
        Using ms As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml))
            Return CType(New Xml.Serialization.XmlSerializer(GetType(QuickConversionConfigMaster)).Deserialize(ms), QuickConversionConfigMaster)
        End Using
    End Function

    <Fact>
    Public Sub ConfigurationEditor_SavesListsAndDeletesSetups()
        ' Starts with no file at all, as a new user would.
        DeleteMagicXml()
        ' Answers Yes to the delete question, No to any save-changes question, and OK to the rest.
        Using answers As New ModalAnswerer(Function(t) If(t.Contains("delete this setup"), "Yes", If(t.Contains("want to save"), "No", "OK")))
            Dim editor As Form = OpenEditor()
            Try
                ' A new user has no magic.xml yet: the list says so and stays empty.
                answers.AssertSaw("magic.xml")
                Assert.Empty(ListedLabels(editor))

                AddSetup(editor, "Payroll", "Setup1")
                AddSetup(editor, "Vendors", "Setup2")
                Assert.Equal({"Payroll", "Vendors"}, ListedLabels(editor))
                Dim saved = SavedSetups()
                Assert.Equal({"Setup1", "Setup2"}, saved.SetupList.Select(Function(s) s.SetupButton))
                Assert.Equal("Payroll.mct", saved.SetupList(0).QcItem.CommonTemplateName)
                Assert.Equal("TXT", saved.SetupList(0).QcItem.SourceFormat)

                ' A label already used (in any case) is refused, and nothing is added.
                AddSetup(editor, "PAYROLL", "Setup3")
                answers.AssertSaw("already existed")
                ' Cancel drops the refused entry, and the file still holds two setups.
                Find(Of Button)(editor, "btnCancel").PerformClick()
                Assert.Equal(2, SavedSetups().SetupList.Count)

                ' View the first setup and delete it.
                Dim grid = Find(Of DataGridView)(editor, "QuickConvSettingDatagridView")
                ' The row is selected before View, which loads that setup into the edit boxes.
                grid.Rows(0).Selected = True
                Find(Of Button)(editor, "btnView").PerformClick()
                Assert.Equal("Payroll", Find(Of TextBox)(editor, "txtQCLable").Text)
                Find(Of Button)(editor, "btnDelete").PerformClick()
                answers.AssertSaw("deleted successfully")
                Assert.Equal({"Vendors"}, ListedLabels(editor))
                Assert.Equal({"Vendors"}, SavedSetups().SetupList.Select(Function(s) s.QcItem.TemplateName))
            Finally
                CloseForm(editor)
                DeleteMagicXml()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationEditorAndQuickConversion_ReadOldLayoutMagicXml()
        ' The old layout has fixed Setup1, Setup2 and Setup3 slots instead of a list; only the
        ' first and third slots are filled here.
        Dim old As New ConfigurationMaster
        old.Setup1.TemplateName = "Old Payroll"
        old.Setup1.CommonTemplateName = "Payroll.mct"
        old.Setup1.SourceFormat = "TXT"
        old.Setup3.TemplateName = "Old Vendors"
        old.Setup3.SourceFormat = "Excel"
        WriteMagicXml(old)
        Using answers As New ModalAnswerer(Function(t) "OK")
            Dim editor As Form = OpenEditor()
            Dim quick As Form = DefaultForm("frmQuickConversion")
            Try
                ' Only the filled slots are listed.
                Assert.Equal({"Old Payroll", "Old Vendors"}, ListedLabels(editor))
                Dim grid = Find(Of DataGridView)(editor, "QuickConvSettingDatagridView")
                ' In the last row, the first cell that starts with Setup holds the button name,
                ' Setup3, kept from the slot.
                Assert.Equal("Setup3", grid.Rows.Cast(Of DataGridViewRow).Last().Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).First(Function(v) v IsNot Nothing AndAlso v.StartsWith("Setup")))

                ' The Quick Conversion window fills its buttons from the same old file.
                quick.Show()
                Assert.Equal("Old Payroll", Find(Of Button)(quick, "btnSetup1").Text)
                Assert.True(Find(Of Button)(quick, "btnSetup1").Enabled)
                ' The empty second slot leaves its button disabled.
                Assert.False(Find(Of Button)(quick, "btnSetup2").Enabled)
                Assert.Equal("Old Vendors", Find(Of Button)(quick, "btnSetup3").Text)
                ' Reading the old file shows no box.
                Assert.Empty(answers.Seen)
            Finally
                CloseForm(quick)
                CloseForm(editor)
                DeleteMagicXml()
            End Try
        End Using
    End Sub

#End Region

End Class
