Imports System.IO
Imports System.Reflection
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.FileFormat

''' <summary>
''' Output formats of part 006: a master template saved in a temporary master template folder and a
''' common template over a small source table go through BaseFileFormat.CreateFileFormat,
''' DoPreview, DoConvert and GenerateFile, as the conversion screens join them. The master template
''' folder is a Shared setting, so tests that set it run in one collection.
''' </summary>
<Collection("MasterTemplateFolder")>
Public Class FileFormatTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the system temp path. The GUID in "N" form is
    ''' 32 hex digits with no hyphens, so two tests never share saved templates, output files, split
    ''' parts or the gpg key folder. Everything the tests write goes here, and Dispose removes all
    ''' of it.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "p006-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs before each one. It creates the
    ''' folder and points the Shared master template folder and extension at it. The templates
    ''' Prepare saves as name &amp; ".mtf" then sit where those settings name. Dispose does not
    ''' restore the settings; the next test's constructor sets them again.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' This is a Shared field, so the value stays set for any later code in the same process
        ' until another constructor overwrites it.
        MasterTemplateSharedFunction._masterTemplateViewFolder = _folder
        MasterTemplateSharedFunction._masterTemplateFileExtension = ".mtf"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so it also removes the numbered part files, the PAY_n files and
        ' the keys folder the encryption test creates.
        Directory.Delete(_folder, True)
    End Sub

#Region "Template builder"

    ''' <summary>
    ''' A master template and its mapping, built from "|"-separated field specifications: "Name" or
    ''' "Name:length", then "*" for mandatory, "!H" header, "!T" trailer, "!N" Detail "No", "!t"
    ''' Detail "Transaction", "@DDMMYYYY" the mapped date format and "=value" the default value
    ''' (also the sample value). Example: "Value Date:8*@DDMMYYYY". Each bank field is mapped to a
    ''' source column of the same name.
    ''' </summary>
    Private Class Template
        ''' <summary>
        ''' The output format name. DoPreview passes it to BaseFileFormat.CreateFileFormat. Prepare
        ''' and DoPreview also turn it into the template name by removing spaces and appending
        ''' "Test", so "Malaysia GIRO" becomes "MalaysiaGIROTest".
        ''' </summary>
        Public Format As String
        ''' <summary>
        ''' Chooses between MasterTemplateFixed and MasterTemplateNonFixed in Prepare. It is also
        ''' sent as IsFixed in every MasterTemplateList, so both places agree for one template.
        ''' </summary>
        Public Fixed As Boolean
        ''' <summary>
        ''' Copied into EncryptCustomerOutputFile when Prepare builds the master template. It must
        ''' be set before Prepare runs to have any effect on the saved file.
        ''' </summary>
        Public Encrypt As Boolean
        ''' <summary>
        ''' Build fills each entry with six strings in this order. Prepare reads them back by index.
        ''' The mandatory entry holds Boolean.ToString text, which CBool turns back into a Boolean,
        ''' and the length entry must parse with CInt.
        ''' </summary>
        Public Fields As New List(Of String())   ' name, length, mandatory, flags, default, date format
        ''' <summary>
        ''' Declared as Object because it holds either the fixed or the non-fixed master template.
        ''' Generate hands it to GenerateFile, and tests cast it back to change or resave it.
        ''' </summary>
        Public Master As Object
        ''' <summary>
        ''' Set only by DoPreview. Convert and Generate use it, so a test must preview before
        ''' converting or generating.
        ''' </summary>
        Public Preview As BaseFileFormat
        ''' <summary>
        ''' Set only by Prepare. It carries the mapping and the source table that DoPreview, Convert
        ''' and GenerateConsolidatedData all read.
        ''' </summary>
        Public DataModel As CommonTemplateExcelDetail
    End Class

    ''' <summary>
    ''' The markers are cut off from the right in a fixed order: "=" first, then "@", then "!", then
    ''' "*", then ":". Because the default value is removed first, it may itself contain ":", "*",
    ''' "!" or "@". Tracing "Value Date:6*!HN@DDMMYY": there is no "=", the date format is "DDMMYY",
    ''' the flags are "HN", the field is mandatory, the length is "6" and the name is "Value Date".
    ''' A spec with no ":" gets length 35.
    ''' </summary>
    Private Function Build(ByVal format As String, ByVal fixed As Boolean, ByVal fields As String) As Template
        Dim t As New Template With {.Format = format, .Fixed = fixed}
        ' The pipe ends each specification, so no field name, default or date format can contain
        ' "|".
        For Each spec As String In fields.Split("|"c)
            Dim defaultValue As String = ""
            ' IndexOf finds the first "=", so everything after it, including any further "=",
            ' becomes the default. For "Indicator:1= ,N,W,X,Y" the default is " ,N,W,X,Y", leading
            ' space kept.
            If spec.Contains("=") Then defaultValue = spec.Substring(spec.IndexOf("="c) + 1) : spec = spec.Substring(0, spec.IndexOf("="c))
            Dim dateFormat As String = ""
            If spec.Contains("@") Then dateFormat = spec.Substring(spec.IndexOf("@"c) + 1) : spec = spec.Substring(0, spec.IndexOf("@"c))
            Dim flags As String = ""
            ' The flag letters are checked with a case-sensitive Contains in Prepare. "T" marks a
            ' trailer field and "t" a Detail "Transaction" field, so the two must not be confused.
            If spec.Contains("!") Then flags = spec.Substring(spec.IndexOf("!"c) + 1) : spec = spec.Substring(0, spec.IndexOf("!"c))
            ' The "*" only counts when it is the last character left after the default, date
            ' format and flags are removed. That is why "Name:40*!HN" is still read as mandatory.
            Dim mandatory As Boolean = spec.EndsWith("*")
            spec = spec.TrimEnd("*"c)
            Dim length As String = "35"
            ' LastIndexOf splits at the last colon. A name containing ":" keeps everything before
            ' the final one, and the text after it must be an integer or Prepare's CInt throws.
            If spec.Contains(":") Then length = spec.Substring(spec.LastIndexOf(":"c) + 1) : spec = spec.Substring(0, spec.LastIndexOf(":"c))
            t.Fields.Add(New String() {spec, length, mandatory.ToString, flags, defaultValue, dateFormat})
        Next
        Return t
    End Function

    ''' <summary>
    ''' Saves the master template, maps every bank field to its own source column, fills the
    ''' source table with rows ("Field=value;Field=value", other fields empty) and runs DoPreview.
    ''' </summary>
    Private Function RunPreview(ByVal t As Template, ByVal ParamArray rows() As String) As BaseFileFormat
        ' Tests that must change the data model between the two steps call Prepare and DoPreview
        ' themselves. The GCP with Invoices test does this to set IsAmountInCents.
        Prepare(t, rows)
        Return DoPreview(t)
    End Function

    ''' <summary>
    ''' Builds and saves the master template for t, then builds the mapping and the source table on
    ''' a new CommonTemplateExcelDetail. Apart from reading the source files, this mirrors the state
    ''' a conversion screen would have before its preview.
    ''' </summary>
    Private Sub Prepare(ByVal t As Template, ByVal rows() As String)
        ' DoPreview and Convert build the same name for the MasterTemplateList they pass, so all
        ' three places must change together.
        Dim name As String = t.Format.Replace(" ", "") & "Test"
        If t.Fixed Then
            ' TemplateStatus is set True on every saved template.
            Dim master As New MasterTemplateFixed With {.TemplateName = name, .OutputFormat = t.Format, .TemplateStatus = True, .EncryptCustomerOutputFile = t.Encrypt}
            ' For fixed templates, Position is a 1-based character offset, and each field starts
            ' where the previous one ends. In EPS, "Record Type H:1" is at 1, "Blank Field H1:17"
            ' at 2 and "Reel Sequence:2" at 19.
            Dim position As Integer = 1
            For Each f As String() In t.Fields
                ' The default value doubles as DataSample. A flag "N" gives Detail "No"; any other
                ' field is Detail "Yes". The "t" flag is not looked at for fixed templates.
                master.MasterTemplateFixedDetailCollection.Add(New MasterTemplateFixedDetail With { _
                    .Position = position, .FieldName = f(0), .DataType = "Text", .DataLength = CInt(f(1)), .Mandatory = CBool(f(2)), _
                    .DefaultValue = f(4), .DataSample = f(4), .Header = f(3).Contains("H"), .Trailer = f(3).Contains("T"), _
                    .Detail = IIf(f(3).Contains("N"), "No", "Yes"), .IncludeDecimal = "No", .DecimalSeparator = "", .MapSeparator = ""})
                position += CInt(f(1))
            Next
            master.SaveToFile2(Path.Combine(_folder, name & ".mtf"), "")
            t.Master = master
        Else
            ' Non-fixed templates are saved with no enclosure character.
            Dim master As New MasterTemplateNonFixed With {.TemplateName = name, .OutputFormat = t.Format, .TemplateStatus = True, .EnclosureCharacter = "", .EncryptCustomerOutputFile = t.Encrypt}
            ' For delimited templates, Position is the field's ordinal (1, 2, 3, …), not a
            ' character offset.
            Dim position As Integer = 1
            For Each f As String() In t.Fields
                ' The nested IIf gives "N" precedence over "t": a field flagged both ways gets
                ' Detail "No". Otherwise "t" gives "Transaction" and anything else gives "Yes".
                master.MasterTemplateNonFixedDetailCollection.Add(New MasterTemplateNonFixedDetail With { _
                    .Position = position, .FieldName = f(0), .DataType = "Text", .DataLength = CInt(f(1)), .Mandatory = CBool(f(2)), _
                    .DefaultValue = f(4), .DataSample = f(4), .Header = f(3).Contains("H"), .Trailer = f(3).Contains("T"), _
                    .Detail = IIf(f(3).Contains("N"), "No", IIf(f(3).Contains("t"), "Transaction", "Yes")), .MapSeparator = ""})
                position += 1
            Next
            ' Saved under the same name & ".mtf" as the fixed branch, inside the folder the
            ' constructor set as the master template folder.
            master.SaveToFile2(Path.Combine(_folder, name & ".mtf"))
            t.Master = master
        End If

        ' OutputTemplate is the format name. The separators are fixed at "." for decimals and ","
        ' for thousands.
        Dim model As New CommonTemplateExcelDetail
        model.OutputTemplate = t.Format
        model.DecimalSeparator = "."
        model.ThousandSeparator = ","
        ' One string column is created per template field, in template order, so every mapped
        ' source field exists even when no row fills it.
        Dim source As New DataTable("SourceData")
        For Each f As String() In t.Fields
            source.Columns.Add(f(0), GetType(String))
            ' Each bank field copies its length, mandatory flag, default and date format from the
            ' same spec. The default also becomes the bank sample value.
            Dim bankField As New MapBankField With {.BankField = f(0), .DataLength = CInt(f(1)), .Mandatory = CBool(f(2)), _
                                                    .DefaultValue = f(4), .BankSampleValue = f(4), .MapSeparator = "", .DateFormat = f(5), .DataType = "Text"}
            ' Each bank field maps to exactly one source column of the same name, so a row value
            ' keyed by a field's name reaches that field unchanged.
            bankField.MappedSourceFields.Add(New MapSourceField With {.SourceFieldName = f(0)})
            model.MapBankFields.Add(bankField)
        Next
        ' Each row string is split on ";" and then at the first "=" of each pair. A value may
        ' contain "=" but not ";". A pair without "=" makes Substring(0, -1) throw.
        For Each row As String In rows
            ' Columns a row does not name stay DBNull. A pair such as "Beneficiary Name=" stores
            ' an empty string instead, and the two cases are not the same value in the table.
            Dim sourceRow As DataRow = source.NewRow
            For Each pair As String In row.Split(";"c)
                ' Names outside the template, such as "ID" in the iFTS-2 rows, get an extra
                ' untyped column. The pair is then kept rather than failing.
                If Not source.Columns.Contains(pair.Substring(0, pair.IndexOf("="c))) Then source.Columns.Add(pair.Substring(0, pair.IndexOf("="c)))
                sourceRow(pair.Substring(0, pair.IndexOf("="c))) = pair.Substring(pair.IndexOf("="c) + 1)
            Next
            source.Rows.Add(sourceRow)
        Next
        ' The source table stands where PrepareForPreview leaves the rows it read from the file.
        GetType(CommonTemplateExcelDetail).GetField("_SourceData", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(model, source)
        ' The filtered view is the table's DefaultView, which has no row filter, so every source
        ' row counts as selected.
        GetType(CommonTemplateExcelDetail).GetField("_FilteredSourceData", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(model, source.DefaultView)
        t.DataModel = model
    End Sub

    ''' <summary>
    ''' A new format object is created on each call, and the template list is built from t's fields.
    ''' The empty third argument goes straight to DoPreview. The object is kept in t.Preview for
    ''' Convert and Generate.
    ''' </summary>
    Private Function DoPreview(ByVal t As Template) As BaseFileFormat
        Dim list As New MasterTemplateList With {.TemplateName = t.Format.Replace(" ", "") & "Test", .OutputFormat = t.Format, .IsFixed = t.Fixed}
        t.Preview = BaseFileFormat.CreateFileFormat(t.Format)
        t.Preview.DoPreview(t.DataModel, list, "")
        Return t.Preview
    End Function

    ''' <summary>DoConvert on the previewed table, as the preview screen's Convert does.</summary>
    Private Sub Convert(ByVal t As Template)
        ' The list is built the same way DoPreview builds it. Tests edit PreviewDataTable cells
        ' before calling this, as a user would in the grid. They then read ValidationErrors, which
        ' DoConvert fills again for the edited table.
        Dim list As New MasterTemplateList With {.TemplateName = t.Format.Replace(" ", "") & "Test", .OutputFormat = t.Format, .IsFixed = t.Fixed}
        t.Preview.DoConvert(t.DataModel, list)
    End Sub

    ''' <summary>
    ''' Converts (unless done already), runs GenerateFile into the temporary folder and returns the
    ''' lines written.
    ''' </summary>
    Private Function Generate(ByVal t As Template, Optional ByVal convertFirst As Boolean = True) As String()
        ' Tests that call GenerateConsolidatedData after converting pass False. Generate then
        ' writes the consolidated table as it stands instead of converting it again.
        If convertFirst Then Convert(t)
        Dim output As String = Path.Combine(_folder, "output.txt")
        ' Both the save folder and the output name are set on the format object, and the same path
        ' is also passed to GenerateFile.
        t.Preview.SaveLocation = _folder
        t.Preview.OutputFileName = output
        ' A False result fails the test here, before ReadAllLines could read a missing or stale
        ' file.
        Assert.True(t.Preview.GenerateFile("tester", "source.xls", output, t.Master))
        Return File.ReadAllLines(output)
    End Function

    ''' <summary>Today, or the next Monday when today falls on a weekend.</summary>
    Private Shared Function NextWeekday() As Date
        ' Saturday moves forward two days and Sunday one, both landing on a Monday. Other days
        ' return today unchanged.
        Dim day As Date = Today
        While day.DayOfWeek = DayOfWeek.Saturday OrElse day.DayOfWeek = DayOfWeek.Sunday
            day = day.AddDays(1)
        End While
        Return day
    End Function

    ''' <summary>
    ''' Returns each column name once, in the order it first appears in ValidationErrors. Assertions
    ''' on this array therefore check the order of validation as well as which columns failed.
    ''' </summary>
    Private Shared Function ErrorColumns(ByVal preview As BaseFileFormat) As String()
        Dim columns As New List(Of String)
        For Each e As FileFormatError In preview.ValidationErrors
            If Not columns.Contains(e.ColumnName) Then columns.Add(e.ColumnName)
        Next
        Return columns.ToArray
    End Function

    ''' <summary>
    ''' Used as the message of Assert.True, so a failing test prints each error as "Column:
    ''' description" on its own line.
    ''' </summary>
    Private Shared Function Errors(ByVal preview As BaseFileFormat) As String
        Dim text As String = ""
        For Each e As FileFormatError In preview.ValidationErrors
            text &= e.ColumnName & ": " & e.Description & vbLf
        Next
        Return text
    End Function

#End Region

    ''' <summary>
    ''' Twenty delimited fields. The Currency default and sample is the text "USD,SGD".
    ''' </summary>
    Private Const GCMSFields As String = "Settlement Account No:20*|Value Date:8*@DDMMYYYY|Customer Reference:16|Sector Selection:15*|Currency:3*=USD,SGD|Remittance Amount:15*|Exchange Method:3|Contract Number:16|Intermediary Bank/Branch:35|Intermediary Bank Master Code:11|Beneficiary Bank:35|Beneficiary Bank Master Code:11|Beneficiary A/C No:34*|Beneficiary Name:35*|Message To Beneficiary:35|Purpose of Remittance:35|Information To Remitting Bank:35|Bank Charges:3|Charges Account Number:20|Consolidate Field:35"

    ''' <summary>
    ''' A single-row GCMS preview must raise no validation errors, and the generated file must hold
    ''' one comma-separated line.
    ''' </summary>
    <Fact>
    Public Sub GCMS_PreviewAndGenerateFile_WritesOneCommaSeparatedLinePerRow()
        Dim t As Template = Build("GCMS", False, GCMSFields)
        Dim preview As BaseFileFormat = RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & Today.ToString("ddMMyyyy") & ";Customer Reference=REF1;Sector Selection=Domestic;Currency=USD;" & _
                                                      "Remittance Amount=150.5;Beneficiary Bank=BANK A;Beneficiary A/C No=9876543210;Beneficiary Name=JOHN DOE;Message To Beneficiary=THANKS;Bank Charges=OUR")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t)
        Assert.Equal(1, lines.Length)
        ' The line has 19 values for the first 19 fields; Consolidate Field is not written, and
        ' the trailing comma leaves Charges Account Number empty. "150.5" is written as "150.50",
        ' and fields with no value stay empty.
        Assert.Equal("1234USD890," & Today.ToString("ddMMyyyy") & ",REF1,Domestic,USD,150.50,,,,,BANK A,,9876543210,JOHN DOE,THANKS,,,OUR,", lines(0))
    End Sub

    ''' <summary>
    ''' Header fields are flagged "HN" and trailer fields "TN", so neither is a detail field.
    ''' Consolidate Field is "N" only.
    ''' </summary>
    <Fact>
    Public Sub CWS_Preview_GroupsTheInvoicesOfEachPayeeIntoOneCheque()
        Dim t As Template = Build("CWS", False, "Record Type (H):1!HN|Customer Code (H):10!HN|Total No. of Checks (H):5!HN|Total Check Amount (H):15!HN|" & _
                                                "Record Type (D):1|Reference ID (D):20|Beneficiary Code:10|Payee Name:60|Check Amount:15|Total Invoice No.:5|Total Invoice Amount:15|" & _
                                                "Reference ID (I):20|Invoice No.:20|Invoice Date:8@DDMMYYYY|Invoice Amount:15|" & _
                                                "Record Type (T):1!TN|Customer Code (T):10!TN|Total No. of Checks (T):5!TN|Total Check Amount (T):15!TN|Consolidate Field:35!N")
        Dim preview As BaseFileFormat = RunPreview(t, _
            "Customer Code (H)=C001;Beneficiary Code=B1;Payee Name=ALPHA;Invoice No.=I1;Invoice Date=01122026;Invoice Amount=100.00;Consolidate Field=X", _
            "Customer Code (H)=C001;Beneficiary Code=B2;Payee Name=BETA;Invoice No.=I2;Invoice Date=01122026;Invoice Amount=20.00;Consolidate Field=X", _
            "Customer Code (H)=C001;Beneficiary Code=B1;Payee Name=ALPHA;Invoice No.=I3;Invoice Date=02122026;Invoice Amount=50.50;Consolidate Field=Y")
        ' The preview places the two ALPHA rows first, ahead of BETA, even though BETA was the
        ' second source row.
        Dim rows As DataRowCollection = preview.PreviewDataTable.Rows
        ' Two payees give two cheques.
        Assert.Equal("2", rows(0)("Total No. of Checks (H)").ToString.Trim)
        ' The total is 100.00 + 50.50 for ALPHA plus 20.00 for BETA, which is 170.5.
        Assert.Equal(170.5D, CDec(rows(0)("Total Check Amount (H)")))
        ' Each row carries the cheque amount of its payee rather than its own invoice: both ALPHA
        ' rows show 100.00 + 50.50 = 150.5, and BETA shows 20.
        Assert.Equal(New Decimal() {150.5D, 150.5D, 20D}, New Decimal() {CDec(rows(0)("Check Amount")), CDec(rows(1)("Check Amount")), CDec(rows(2)("Check Amount"))})
        ' Consolidated by Beneficiary Code and Consolidate Field, ALPHA's two invoices are two cheques.
        preview.PaymentOption = "+"
        ' The two empty lists mean no other fields are passed in the second and third arguments.
        preview.GenerateConsolidatedData(New List(Of String) From {"Beneficiary Code", "Consolidate Field"}, New List(Of String), New List(Of String))
        rows = preview.PreviewDataTable.Rows
        ' The groups are (B1, X), (B2, X) and (B1, Y), so three distinct Reference IDs are
        ' expected.
        Assert.Equal(3, rows.Cast(Of DataRow).Select(Function(r) r("Reference ID (D)").ToString).Distinct.Count)
    End Sub

    ''' <summary>
    ''' Every record is 120 characters. The header is 1+17+2+3+7+26+6+12+6+40, the detail is
    ''' 1+7+9+1+2+10+32+18+7+9+16+8, and the trailer is 1+7+12+10+10+10+24+6+40. Consolidate Field
    ''' is in none of them.
    ''' </summary>
    Private Const EPSFields As String = "Record Type H:1!HN|Blank Field H1:17!HN|Reel Sequence:2!HN|Financial Institution:3!HN|Blank Field H2:7!HN|Customer Name:26*!HN|APCA ID:6*!HN|Description of file:12*!HN|Value Date:6*!HN@DDMMYY|Blank Field H3:40!HN|" & _
        "Record Type D:1|BSB:7*|ACNO:9*|Indicator:1= ,N,W,X,Y|Transaction Code:2*=13,50,53|Amount:10*|Beneficiary:32*|Lodgement Reference:18*|Settlement Account BSB:7*|Settlement Account:9*|Remitter:16*|WHT:8|" & _
        "Record Type T:1!TN|Filler 1:7!TN|Blank Field T1:12!TN|Total Amount:10!TN|Credit Amount:10!TN|Debit Amount:10!TN|Blank Field T2:24!TN|Record Count:6!TN|Blank Field T3:40!TN|Consolidate Field:35!N"

    ''' <summary>
    ''' One source row yields a header, a detail and a trailer record, each 120 characters.
    ''' </summary>
    <Fact>
    Public Sub EPS_PreviewAndGenerateFile_WritesHeaderDetailAndTrailerRecords()
        Dim t As Template = Build("EPS", True, EPSFields)
        ' The Value Date header field is six characters, so the two-digit-year form is used.
        Dim valueDate As String = NextWeekday().ToString("ddMMyy")
        Dim preview As BaseFileFormat = RunPreview(t, "Reel Sequence=01;Financial Institution=WBC;Customer Name=ACME PTY LTD;APCA ID=123456;Description of file=PAYROLL;Value Date=" & valueDate & ";" & _
                                                      "BSB=062000;ACNO=12345678;Transaction Code=50;Amount=150.50;Beneficiary=JOHN CITIZEN;Lodgement Reference=SALARY;" & _
                                                      "Settlement Account BSB=062001;Settlement Account=87654321;Remitter=ACME;WHT=00000000;Filler 1=999-999")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t)
        Assert.Equal(3, lines.Length)
        ' Record type "0" appears although the template gives Record Type H no default. Fields not
        ' filled in are spaces, and the last 40 characters are the blank H3 field.
        Assert.Equal("0                 01WBC       ACME PTY LTD              123456PAYROLL     " & valueDate & Space(40), lines(0))
        ' The BSB "062000" is written as "062-000" in 7 characters. ACNO is right-aligned in its 9
        ' characters, the indicator is a space, and the amount 150.50 becomes 10 digits of cents,
        ' "0000015050".
        Assert.Equal("1062-000 12345678 500000015050JOHN CITIZEN                    SALARY            062-00187654321 ACME            00000000", lines(1))
        ' The trailer repeats Filler 1 and holds the total and credit amount, both 0000015050. The
        ' debit amount is ten zeros and the record count is 000001.
        Assert.Equal("7999-999            000001505000000150500000000000                        000001" & Space(40), lines(2))
    End Sub

    ''' <summary>
    ''' Header and trailer totals come in pairs ("-H" and "-T"). Invoice Line Limit, File Split
    ''' Index and Consolidate Field are "N" only, so they are not written in any record.
    ''' </summary>
    Private Const CWS2Fields As String = "Record Type-H:1!HN|Total No. of Checks-H:5!HN|Total Check Amount-H:15!HN|Total Invoice Amount-H:15!HN|Total Taxable Amount-H:15!HN|Total Tax Amount-H:15!HN|" & _
        "Record Type-D:1|Payee Name:60|Beneficiary Name:60|Zip Code:10|Contact Person:35|Address1:35|Address2:35|Address3:35|Pickup Location Code:10|Telephone No.:20|Mobile No.:20|TIN:15|" & _
        "Check Amount:15|Total Invoice Amount:15|Total Invoice Data Record:5|Invoice Line Limit:5!N|File Split Index:5!N|Consolidate Field:35!N|" & _
        "Invoice No.:20|Invoice Date:8@DDMMYYYY|Invoice Amount:15|Taxable Amount:15|ATC Code:5|Tax Amount:15|" & _
        "Record Type-T:1!TN|Total No. of Checks-T:5!TN|Total Check Amount-T:15!TN|Total Invoice Amount-T:15!TN|Total Taxable Amount-T:15!TN|Total Tax Amount-T:15!TN"

    ''' <summary>
    ''' Consolidating by payee name must turn three invoices into two cheques. The test also checks
    ''' how the File Split Index default decides between one output file and one file per cheque.
    ''' </summary>
    <Fact>
    Public Sub CWS2_ConsolidatedPreviewAndGenerateFile_WritesEachCheckWithItsInvoices()
        ' Expected lines are ";"-separated. A detail line ends with the cheque amount, invoice
        ' total and invoice count (2 for ALPHA), and is followed by its invoice lines.
        Dim alpha As String() = {"D;ALPHA;ALPHA;;;;;;;;;;150.50;150.50;2", "I1;01122026;100.00;0.00;;0.0000", "I3;02122026;50.50;0.00;;0.0000"}
        Dim beta As String() = {"D;BETA;BETA;;;;;;;;;;20.00;20.00;1", "I2;01122026;20.00;0.00;;0.0000"}
        ' Wraps the detail lines in a header and a trailer that carry the cheque count and the
        ' total twice. With no tax, the cheque total and the invoice total are the same number.
        Dim cws2File As Func(Of Integer, String, IEnumerable(Of String), String()) = _
            Function(checks, total, details) {String.Format("H;{0};{1};{1};00.00;00.0000", checks, total)}.Concat(details).Concat({String.Format("T;{0};{1};{1};00.00;00.0000", checks, total)}).ToArray
        ' A blank File Split Index writes one file; 1 writes one check a file, with its own totals.
        For Each split As String In New String() {"", "1"}
            ' The Replace only changes the File Split Index spec, giving it the loop's value as
            ' its default.
            Dim t As Template = Build("CWS2", False, CWS2Fields.Replace("File Split Index:5!N", "File Split Index:5!N=" & split))
            Dim preview As BaseFileFormat = RunPreview(t, _
                "Payee Name=ALPHA;Beneficiary Name=ALPHA;Invoice No.=I1;Invoice Date=01122026;Invoice Amount=100.00;Taxable Amount=0;Tax Amount=0", _
                "Payee Name=BETA;Beneficiary Name=BETA;Invoice No.=I2;Invoice Date=01122026;Invoice Amount=20.00;Taxable Amount=0;Tax Amount=0", _
                "Payee Name=ALPHA;Beneficiary Name=ALPHA;Invoice No.=I3;Invoice Date=02122026;Invoice Amount=50.50;Taxable Amount=0;Tax Amount=0")
            Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
            ' The order matters: convert, set IsCheckedSumAmount, consolidate, then generate
            ' without converting again.
            Convert(t)
            preview.IsCheckedSumAmount = True
            preview.GenerateConsolidatedData(New List(Of String) From {"Payee Name"}, New List(Of String), New List(Of String))
            Dim lines As String() = Generate(t, False)
            If split = "" Then
                ' One file: 2 cheques and 150.50 + 20.00 = 170.50.
                Assert.Equal(cws2File(2, "170.50", alpha.Concat(beta)), lines)
            Else
                ' One cheque per file: each part has its own header and trailer with a count of 1
                ' and only its own cheque's total.
                Assert.Equal(cws2File(1, "150.50", alpha), File.ReadAllLines(Path.Combine(_folder, "output_1.txt")))
                Assert.Equal(cws2File(1, "20.00", beta), File.ReadAllLines(Path.Combine(_folder, "output_2.txt")))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fields 1 to 30 end with Option 10 and are the ones written. Everything from Bene Country on
    ''' is "N" only and feeds other fields.
    ''' </summary>
    Private Const GCMSPlusFields As String = "Settlement Account No:20*|Value Date:8*@DDMMYYYY|Customer Reference:16|Payment Type/Sector Selection:15*|Currency:3*=USD,SGD|Remittance Amount:15*|Exchange Method:3|Forward Contract Number:16|" & _
        "Intermediary Bank/Branch/Address:140|Intermediary Bank Master Code:11|Beneficiary Bank/Branch/Address:140|Beneficiary Bank Master Code:11|Beneficiary Account No:34*|Beneficiary Name/Address:140*|Message To Beneficiary:140|" & _
        "Purpose of Remittance:35|Information To Remitting Bank:140|Bank Charges:3*=OUR,BEN,SHA|Charges Account Number:20|IBAN Flag:1|Option 1:35|Option 2:35|Option 3:35|Option 4:35|Option 5:35|Option 6:35|Option 7:35|Option 8:35|Option 9:35|Option 10:35|" & _
        "Bene Country:35!N|Bene Name:35!N|Bene Address:105!N|Bene Bank Name:35!N|Bene Bank Address:105!N|Bene Bank Country:35!N|Bene SWIFT BIC:11!N|Intermediary Bank Name:35!N|Intermediary Bank Address:105!N|Intermediary Bank Country:35!N|" & _
        "Intm SWIFT BIC:11!N|Local Country:35!N|Local Currency:3!N|Temp1:35!N|Temp2:35!N|Holidays URL:35!N|Consolidate Field:35!N"

    ''' <summary>
    ''' A single row must produce one line with 30 values, upper-cased, with the beneficiary's name,
    ''' address and country combined into one field.
    ''' </summary>
    <Fact>
    Public Sub GCMSPlus_PreviewAndGenerateFile_WritesTheFirstThirtyFieldsUpperCased()
        Dim t As Template = Build("GCMSPlus", False, GCMSPlusFields)
        Dim valueDate As String = Today.ToString("ddMMyyyy")
        ' The row fills Bene Name, Bene Address and Bene Country but not the combined Beneficiary
        ' Name/Address field.
        Dim preview As BaseFileFormat = RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & valueDate & ";Customer Reference=Ref1;Payment Type/Sector Selection=International;Currency=USD;" & _
                                                      "Remittance Amount=150.5;Beneficiary Account No=9876543210;Bene Name=John Doe;Bene Address=1 Main Street;Bene Country=Singapore;" & _
                                                      "Bene Bank Name=Bank A;Bene Bank Country=Singapore;Bene SWIFT BIC=ABCDSGSGXXX;Bank Charges=OUR")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t)
        Assert.Equal(1, lines.Length)
        ' Name, address and country of the beneficiary go into one field, 35 characters a line.
        Assert.Equal("1234USD890," & valueDate & ",REF1,INTERNATIONAL,USD,150.50,,,,,A:ABCDSGSGXXX,,9876543210," & _
                     "JOHN DOE".PadRight(35) & "1 MAIN STREET".PadRight(70) & "SINGAPORE,,,,OUR,,,,,,,,,,,,", lines(0))
    End Sub

    <Fact>
    Public Sub GCMSPlus_LowerCaseCurrencyOfTheSettlementAccount_NeedsNoExchangeMethod()
        ' "usd" is the currency at characters 5-7 of the account, so Exchange Method stays blank,
        ' in GCMS Plus and in its ISO format alike.
        Dim t As Template = Build("GCMSPlus", False, GCMSPlusFields)
        ' Exchange Method is left unmapped, so the row passes only if the lower-case currency is
        ' accepted as the account's currency.
        Dim preview As BaseFileFormat = RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & Today.ToString("ddMMyyyy") & ";Payment Type/Sector Selection=International;Currency=usd;" & _
                                                      "Remittance Amount=150.5;Beneficiary Account No=9876543210;Bene Name=John Doe;Bene Country=Singapore;Bene SWIFT BIC=ABCDSGSGXXX;Bank Charges=OUR")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' The Replace puts the full Option 1 to Option 10 set and Holidays URL in place of the two
        ' neighbouring Option 8 and Option 9 specs, keeping both.
        t = Build("GCMSPlusISO", False, CMSSFields.Replace("|Option 8:35!N|Option 9:35!N|", "|Option 1:35!N|Option 2:35!N|Option 3:35!N|Option 4 (LEI):35!N|Option 5:35!N|Option 6:35!N|Option 7:35!N|Option 8:35!N|Option 9:35!N|Option 10:35!N|Holidays URL:35!N|"))
        ' The ISO row uses the CMSS field names, and the account number carries "USD" at
        ' characters 5 to 7, matching the lower-case "usd".
        preview = RunPreview(t, "Settlement Account No. Other Identification=1234USD890;Value Date=" & NextWeekday().ToString("ddMMyyyy") & ";Payment Type=International;Currency=usd;Amount=150.5;" & _
                                "Beneficiary Account No.=9876543210;Beneficiary Name=John Doe;Beneficiary City / Town Name=Singapore;Beneficiary Country=SG;Beneficiary Bank BIC=ABCDSGSGXXX;" & _
                                "Beneficiary Bank Name=Bank A;Beneficiary Bank City / Town Name=Singapore;Beneficiary Bank Country=SG;Bank Charges=OUR")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
    End Sub

    <Fact>
    Public Sub GCMSPlus_IndiaDomesticBankCodeShorterThanAnIFSC_IsReportedInvalid()
        ' With IFSC checking on, an India domestic beneficiary bank holds a listed IFSC of 11
        ' characters, after an "A:" prefix if it has one; 9 or 10 after the prefix are no IFSC.
        Dim t As Template = Build("GCMSPlus", False, GCMSPlusFields.Replace("|Local Country:35!N|", "|Local Country:35!N=India|").Replace("|Remittance Amount:15*|", "|Remittance Amount:15*=200000|"))
        ' Both are Shared settings. The Finally restores them so later tests see the values from
        ' before this one.
        Dim selection As Integer = HelperModule.IFSSelection, country As String = HelperModule.GCMSPLUSCOUNTRY
        HelperModule.IFSSelection = 2
        Try
            ' After the "A:" prefix these codes are 11, 9 and 10 characters long.
            For Each bank As String In New String() {"A:ABCD0000001", "A:ABCD00001", "A:ABCD000001"}
                Dim preview As BaseFileFormat = RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & NextWeekday().ToString("ddMMyyyy") & ";Payment Type/Sector Selection=Domestic;Currency=USD;" & _
                                                              "Remittance Amount=150.5;Beneficiary Bank/Branch/Address=" & bank & ";Beneficiary Account No=9876543210;Bene Name=John Doe;Bene Country=India;Bank Charges=OUR")
                ' The IFSC error must appear exactly for the two codes that are not 11 characters.
                Assert.Equal(bank <> "A:ABCD0000001", Errors(preview).Contains("Invalid IFSC Code is mapped"))
            Next
            ' An RTGS row (Option 1 = 1) without an amount is reported as such, and validation goes on.
            Assert.Contains("'Remittance Amount' must be numeric", Errors(RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & NextWeekday().ToString("ddMMyyyy") & _
                ";Payment Type/Sector Selection=Domestic;Currency=USD;Remittance Amount=;Option 1=1;Beneficiary Account No=9876543210;Bene Name=John Doe;Bene Country=India;Bank Charges=OUR")))
        Finally
            HelperModule.IFSSelection = selection
            HelperModule.GCMSPLUSCOUNTRY = country
        End Try
    End Sub

    ''' <summary>
    ''' The twelve "t" fields are Detail "Transaction" and are the ones written. The "N" fields feed
    ''' validation and other fields only.
    ''' </summary>
    Private Const CMSSFields As String = "Settlement Account No. Other Identification:35*!t|Value Date:8*!t@DDMMYYYY|End to End Identification:35!t|Payment Type:35*!t|Currency:35*!t=USD,SGD|Amount:35*!t|" & _
        "Beneficiary Account No.:35*!t|Beneficiary Name:35*!t|Beneficiary Country:35*!t|Beneficiary Bank BIC:35!t|Beneficiary Bank Country:35*!t|Bank Charges:35*!t=OUR,BEN,SHA|" & _
        "Advice Contents:35!N|Advice Record:35!N|Beneficiary Address / Street Name:35!N|Beneficiary Bank Address / Street Name:35!N|Beneficiary Bank City / Town Name:35!N|" & _
        "Beneficiary Bank Country Sub Division:35!N|Beneficiary Bank Department:35!N|Beneficiary Bank District Name:35!N|Beneficiary Bank NCC:35!N|Beneficiary Bank Name:35!N|" & _
        "Beneficiary Bank Post Code:35!N|Beneficiary Bank Sub Department:35!N|Beneficiary Bank Town Location Name:35!N|Beneficiary City / Town Name:35!N|" & _
        "Beneficiary Country Of Residence:35!N|Beneficiary Country Sub Division:35!N|Beneficiary Department:35!N|Beneficiary District Name:35!N|Beneficiary LEI:35!N|" & _
        "Beneficiary Post Code:35!N|Beneficiary Sub Department:35!N|Beneficiary Town Location Name:35!N|Charge Account IBAN:35!N|Charge Account Other Identification:35!N|" & _
        "Email Address:35!N|Exchange Method:35!N|Forward Contract No.:35!N|IBAN Flag:35!N|Instruction for Debtor Agent:35!N|Intermediary Bank BIC:35!N|" & _
        "Intermediary Bank City / Town Name:35!N|Intermediary Bank Country:35!N|Intermediary Bank Country Sub Division:35!N|Intermediary Bank Department:35!N|" & _
        "Intermediary Bank District Name:35!N|Intermediary Bank Name:35!N|Intermediary Bank Post Code:35!N|Intermediary Bank Sub Department:35!N|" & _
        "Intermediary Bank Town Location Name:35!N|Local Country:35!N|Local Currency:35!N|Message To Beneficiary:35!N|Option 8:35!N|Option 9:35!N|" & _
        "Purpose Type Intermediary Trade:35!N|Purpose Type Non Trade:35!N|Purpose Type Trade:35!N|Purpose of Remittance (Contents):35!N|Purpose of Remittance (ISO Code):35!N|" & _
        "Regulatory Reporting (Creditor Agent)1:35!N|Regulatory Reporting (Creditor Agent)10:35!N|Regulatory Reporting (Creditor Agent)2:35!N|" & _
        "Regulatory Reporting (Creditor Agent)3:35!N|Regulatory Reporting (Creditor Agent)4:35!N|Regulatory Reporting (Creditor Agent)5:35!N|" & _
        "Regulatory Reporting (Creditor Agent)6:35!N|Regulatory Reporting (Creditor Agent)7:35!N|Regulatory Reporting (Creditor Agent)8:35!N|" & _
        "Regulatory Reporting (Creditor Agent)9:35!N|Regulatory Reporting (DebtorAgent)1:35!N|Regulatory Reporting (DebtorAgent)10:35!N|Regulatory Reporting (DebtorAgent)11:35!N|" & _
        "Regulatory Reporting (DebtorAgent)12:35!N|Regulatory Reporting (DebtorAgent)13:35!N|Regulatory Reporting (DebtorAgent)14:35!N|Regulatory Reporting (DebtorAgent)2:35!N|" & _
        "Regulatory Reporting (DebtorAgent)3:35!N|Regulatory Reporting (DebtorAgent)4:35!N|Regulatory Reporting (DebtorAgent)5:35!N|Regulatory Reporting (DebtorAgent)6:35!N|" & _
        "Regulatory Reporting (DebtorAgent)7:35!N|Regulatory Reporting (DebtorAgent)8:35!N|Regulatory Reporting (DebtorAgent)9:35!N|Relationship:35!N|Temp1:35!N|Temp2:35!N|" & _
        "Temp3:35!N|Temp4:35!N|Ultimate Creditor Address / Street Name:35!N|Ultimate Creditor City / Town Name:35!N|Ultimate Creditor Country:35!N|" & _
        "Ultimate Creditor Country Of Residence:35!N|Ultimate Creditor Country Sub Division:35!N|Ultimate Creditor Department:35!N|Ultimate Creditor District Name:35!N|" & _
        "Ultimate Creditor LEI:35!N|Ultimate Creditor Name:35!N|Ultimate Creditor Post Code:35!N|Ultimate Creditor Sub Department:35!N|Ultimate Creditor Town Location Name:35!N|" & _
        "Ultimate Debtor Address / Street Name:35!N|Ultimate Debtor City / Town Name:35!N|Ultimate Debtor Country:35!N|Ultimate Debtor Country Of Residence:35!N|" & _
        "Ultimate Debtor Country Sub Division:35!N|Ultimate Debtor Department:35!N|Ultimate Debtor District Name:35!N|Ultimate Debtor LEI:35!N|Ultimate Debtor Name:35!N|" & _
        "Ultimate Debtor Post Code:35!N|Ultimate Debtor Sub Department:35!N|Ultimate Debtor Town Location Name:35!N|Urgent:35!N|Consolidate Field:35!N"

    ''' <summary>
    ''' One CMSS row must produce exactly the twelve transaction fields, in template order and
    ''' upper-cased.
    ''' </summary>
    <Fact>
    Public Sub CMSS_PreviewAndGenerateFile_WritesTheTransactionFieldsUpperCased()
        Dim t As Template = Build("CMSS", False, CMSSFields)
        Dim valueDate As String = NextWeekday().ToString("ddMMyyyy")
        Dim preview As BaseFileFormat = RunPreview(t, "Settlement Account No. Other Identification=1234567890;Value Date=" & valueDate & ";End to End Identification=Ref1;" & _
                                                      "Payment Type=International;Currency=USD;Amount=150.5;Beneficiary Account No.=9876543210;Beneficiary Name=John Doe;" & _
                                                      "Beneficiary City / Town Name=Singapore;Beneficiary Country=SG;Beneficiary Bank BIC=ABCDSGSGXXX;Beneficiary Bank Name=Bank A;" & _
                                                      "Beneficiary Bank City / Town Name=Singapore;Beneficiary Bank Country=SG;Bank Charges=OUR")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t)
        ' "Ref1" and "John Doe" come out upper-cased, and 150.5 becomes "150.50". Bank name and
        ' city fields, which are not transaction fields, do not appear.
        Assert.Equal(New String() {"1234567890," & valueDate & ",REF1,INTERNATIONAL,USD,150.50,9876543210,JOHN DOE,SG,ABCDSGSGXXX,SG,OUR"}, lines)
    End Sub

    ''' <summary>
    ''' Fixed-width. The header is 2+6+40+8+6+13 = 75 characters. The trailer is the default
    ''' "9999999", and Currency, flagged "N" only, is not written.
    ''' </summary>
    Private Const MalaysiaGIROFields As String = "Record Type (H):2!HN=01|AccNo:6*!HN|Name:40*!HN|Value Date:8*!HN@DDMMYYYY|GrandNo:6!HN|GrandAmt:13!HN|" & _
        "Record Type (D):2=02|Paymode:2=CR|Segment Code:1|Beneficiary Bank:8*|Beneficiary Account Number:17*|Beneficiary Name:40*|Payment Amount:13*=99999999900|Beneficiary ID:20|Payment Description:20|Recipient Reference:20|Consolidate Field:35|" & _
        "Record Type (A):2=03|New IC No:12|Old IC No:8|EPF Member ID:19|Batch Date:8|Four Spaces:4|Business Number:20|Police/Army ID/Passport:20|Record Type (T):7!TN=9999999|Currency:3!N=MYR"

    ''' <summary>
    ''' A fixed-width Malaysia GIRO file must hold header, detail, addenda and trailer records with
    ''' the widths below.
    ''' </summary>
    <Fact>
    Public Sub MalaysiaGIRO_PreviewAndGenerateFile_WritesHeaderDetailAndAddendaRecords()
        Dim t As Template = Build("Malaysia GIRO", True, MalaysiaGIROFields)
        Dim valueDate As String = NextWeekday().ToString("ddMMyyyy")
        Dim preview As BaseFileFormat = RunPreview(t, "AccNo=123456;Name=Acme Sdn Bhd;Value Date=" & valueDate & ";Segment Code=N;Beneficiary Bank=12345678;" & _
                                                      "Beneficiary Account Number=98765432101234567;Beneficiary Name=Ali bin Abu;Payment Amount=150.50;New IC No=800101015555;EPF Member ID=12345678;Batch Date=" & valueDate)
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' Segment N takes its Recipient Reference from SegmentCodeDescription.xml and leaves out the
        ' Business Number from its addenda record.
        Dim expected As String() = {"01123456" & "ACME SDN BHD".PadRight(40) & valueDate & "000001" & "0000000015050", _
                                    "02CRN12345678" & "98765432101234567" & "ALI BIN ABU".PadRight(40) & "0000000015050" & Space(40) & "PAYMENT".PadRight(20), _
                                    "03800101015555" & Space(8) & "12345678".PadRight(19) & valueDate & Space(24), _
                                    "9999999"}
        Assert.Equal(expected, Generate(t))
        ' RemoveAddenda keeps the lines as they are but for an addenda record of other than 62 characters.
        Assert.Equal(String.Join(vbCrLf, expected(0), expected(1), expected(3)), CType(preview, MalaysiaGIROFormat).RemoveAddenda(String.Join(vbCrLf, expected)))
        ' A master template named as the format has no key to encrypt for: its output stays as written.
        Dim masterName As String = HelperModule.GIROMSTName
        ' The flag is changed on the in-memory master only. The file Prepare saved is not
        ' rewritten.
        CType(t.Master, MasterTemplateFixed).EncryptCustomerOutputFile = True
        HelperModule.GIROMSTName = MalaysiaGIROFormat.OutputFormatString
        Try
            ' Generate is called without converting again, so the same converted rows are written
            ' a second time with encryption requested.
            Assert.Equal(expected, Generate(t, False))
        Finally
            HelperModule.GIROMSTName = masterName
        End Try
    End Sub

    ''' <summary>
    ''' Header fields are "HN". Debit Type defaults to "1,2", Transaction Type to "NEFT,RTGS,BOOK"
    ''' and Commission Charge To to "OUR,BEN,SHA". Group Sequence No, Branch Code and Consolidate
    ''' Field are "N" only.
    ''' </summary>
    Private Const OmakaseFTInvFields As String = "File Type-H:4!HN|Customer ID:8*!HN|Settlement A/C No.:19*!HN|Value Date:8*!HN@DDMMYYYY|No. of Record:5!HN|Currency-H:3!HN=INR|Total Amount:21!HN|" & _
        "Debit Type:1!HN=1,2|Transaction Code:5!HN|Confidential Flag:1!HN|Confidential Password:20!HN|Notification Method:3!HN|Applicant Email Address:100!HN|Applicant Mobile No.:20!HN|" & _
        "File Type-D:4|Entry Number:5|Transaction Type:4=NEFT,RTGS,BOOK|IFSC Code:11|Beneficiary Bank Name:35|Beneficiary Branch Name:35|Currency-D:3=INR|Transaction Amount:15*|" & _
        "Beneficiary A/C No.:34*|Beneficiary Name:35*|Beneficiary Address:105|Beneficiary Email Address:100|Customer Reference:35|Purpose of Remittance:35|Message to Beneficiary:140|" & _
        "Commission Charge To:3=OUR,BEN,SHA|File Type-I:4|Invoice Sequence No:5|Invoice No:20|Invoice Date:8@DDMMYYYY|Invoice Description:50|Invoice Amount:15|TDS Amount:15|" & _
        "Discount Amount:15|Net Amount:15|Reserve 1-I:35|Reserve 2-I:35|Group Sequence No:10!N|Branch Code:4!N=001|Consolidate Field:35!N"

    <Fact>
    Public Sub OmakaseFundsTransferInv_RowsWithAndWithoutInvoice_PreviewAndGenerateFileWriteBothGroups()
        ' With "Group Sequence No" mapped, the preview consolidates the rows: one group has an
        ' invoice, the other none.
        Dim t As Template = Build("OMAFundsTransferInv", False, OmakaseFTInvFields)
        Dim valueDate As String = NextWeekday().ToString("ddMMyyyy")
        ' Only the first row carries header fields. The second row has no invoice fields and a
        ' different Group Sequence No.
        Dim preview As BaseFileFormat = RunPreview(t, _
            "Customer ID=12345678;Settlement A/C No.=12345678;Value Date=" & valueDate & ";Confidential Flag=0;Transaction Type=NEFT;IFSC Code=ABCD0123456;Currency-D=INR;" & _
            "Transaction Amount=100.00;Beneficiary A/C No.=10001;Beneficiary Name=ALPHA;Beneficiary Address=MUMBAI;Branch Code=001;Invoice No=INV1;Invoice Date=01122026;Invoice Amount=100.00;Group Sequence No=1", _
            "Group Sequence No=2;Transaction Type=NEFT;IFSC Code=ABCD0123456;Currency-D=INR;Transaction Amount=50.00;Beneficiary A/C No.=10002;Beneficiary Name=BETA;Beneficiary Address=PUNE;Branch Code=001")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' Payment 1 is written with its invoice line, payment 2 alone.
        Assert.Equal(New String() {"HEAD|12345678|12345678|" & valueDate & "|00002|INR|150.00|1||0||||", _
                                   "PFT1|00001|NEFT|ABCD0123456|||INR|100.00|10001|ALPHA|MUMBAI|||||OUR", _
                                   "INV1|I0001|INV1|01122026||100.00|||100.00||", _
                                   "PFT1|00002|NEFT|ABCD0123456|||INR|50.00|10002|BETA|PUNE|||||OUR"}, Generate(t))
    End Sub

    ''' <summary>
    ''' Fixed-width over three detail groups. PayDate is read as YYYYMMDD and is 10 characters wide.
    ''' Currency defaults to "SGD-2", but the row gives "SGD".
    ''' </summary>
    Private Const VPSFields As String = "RECP (H):1!HN=1|ACNO:10!HN|Name:30!HN|PayType:2!HN=1|PayDate:10!HN@YYYYMMDD|" & _
        "RECP1.1:1|RECP1.2:3|RECP1.3:3|PayMode:2=1|TotInvAmt:13|TotInvAmtSign:1|VenCode:10|DocNum:10|VenName1:20|VenName2:30|VenAdd1:30|VenAdd2:30|VenAdd3:30|VenAdd4:30|DeliveryMode:1|" & _
        "RECP2.1:1|RECP2.2:3|RECP2.3:3|InvAmt:13|InvAmtSign:1|InvNum:15|Currency:3=SGD-2|RECP (T):1!TN=9|GrandNo:6!TN|GrandAmt:15!TN|GrandAmtSign:1!TN|Consolidate Field:35!N"

    ''' <summary>
    ''' One row must produce a header, two detail lines and a trailer, with widths and defaults as
    ''' traced below.
    ''' </summary>
    <Fact>
    Public Sub VPS_PreviewAndGenerateFile_WritesHeaderTwoDetailLinesAndTrailer()
        Dim t As Template = Build("VPS", True, VPSFields)
        ' The pay date starts from tomorrow, not today, and is pushed past a weekend in the same
        ' way as NextWeekday.
        Dim payDate As Date = Today.AddDays(1)
        While payDate.DayOfWeek = DayOfWeek.Saturday OrElse payDate.DayOfWeek = DayOfWeek.Sunday
            payDate = payDate.AddDays(1)
        End While
        ' VenName1 is given more text than its 20 characters hold, to check the overflow into
        ' VenName2.
        Dim preview As BaseFileFormat = RunPreview(t, "ACNO=1234567890;Name=ACME;PayDate=" & payDate.ToString("yyyyMMdd") & ";VenCode=V001;" & _
                                                      "VenName1=ALPHA TRADING INTERNATIONALHOLDINGS CO;InvAmt=150.50;InvNum=INV1;Currency=SGD")
        ' PayType and PayMode take their defaults, which are shorter than their fields.
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' A vendor name longer than VenName1 goes on in VenName2 from the first word that does not fit.
        Assert.Equal(New String() {"11234567890" & "ACME".PadRight(30) & "1 " & payDate.ToString("yyyy-MM-dd"), _
                                   "10010011 0000000015050+" & "V001".PadRight(20) & "ALPHA TRADING".PadRight(20) & "INTERNATIONALHOLDINGS CO".PadRight(30) & Space(121) & "2001001", _
                                   "0000000015050+" & "INV1".PadRight(15) & "SGD", _
                                   "9000001000000000015050+"}, Generate(t))
    End Sub

    ''' <summary>
    ''' Payment record fields. Record Type-P is the first field after ID, and it decides which
    ''' source rows count as payments.
    ''' </summary>
    Private Const iFTS2PaymentFields As String = "Record Type-P:1*|Beneficiary Name:70*|Account No.:20*|Bank Code:3*|Branch Code:4|Bank Charge:3|Service Type:2|Gross Amount:15*|Fax No.:20|E-mail Address:50|Attention:35|Message to Beneficiary:100|WHT Delivery Method:1|Consolidate Field:35"
    ''' <summary>
    ''' Tax record fields for up to three incomes. No row in these tests fills Record Type-W, so the
    ''' tax table ends up empty.
    ''' </summary>
    Private Const iFTS2TaxFields As String = "Record Type-W:1|W/H Tax No.:10|Name:70|Address:140|Tax ID/ID Card No.:13|No. (in the form):10|Tax Form:2|The Payer of Income:1|The Payer of Income Description:35|" & _
        "Type of Income (1):2|Type of Income (1) Description:35|Date (1):8|Amount Paid (1):15|Tax Rate (1):6|WHT Amount (1):15|Type of Income (2):2|Type of Income (2) Description:35|Date (2):8|Amount Paid (2):15|Tax Rate (2):6|WHT Amount (2):15|" & _
        "Type of Income (3):2|Type of Income (3) Description:35|Date (3):8|Amount Paid (3):15|Tax Rate (3):6|WHT Amount (3):15"
    ''' <summary>
    ''' Invoice record fields. Record Type-I is the field that decides which source rows count as
    ''' invoices.
    ''' </summary>
    Private Const iFTS2InvoiceFields As String = "Record Type-I:1|Invoice No.:20|Invoice Date:8@DDMMYYYY|Description:50|Invoice Amount:15|VAT:15|Net Amount:15"

    ''' <summary>
    ''' iFTS-2 MultiLine reads payment, tax and invoice rows from three source tables joined by ID, as
    ''' PrepareForPreview leaves them; the rows of the source table are split there by their fields.
    ''' </summary>
    Private Function PreviewRecordTypes(ByVal t As Template, ByVal ParamArray rows() As String) As BaseFileFormat
        Prepare(t, rows)
        Dim source As DataTable = t.DataModel.SourceData
        Dim tables As New List(Of DataTable)
        For Each fields As String In New String() {iFTS2PaymentFields, iFTS2TaxFields, iFTS2InvoiceFields}
            Dim names As New List(Of String) From {"ID"}
            For Each f As String() In Build("", False, fields).Fields : names.Add(f(0)) : Next
            ' names(1) is the record-type column, because names(0) is "ID".
            Dim view As New DataView(source, "[" & names(1) & "] <> ''", "", DataViewRowState.CurrentRows)
            tables.Add(view.ToTable(names(1), False, names.ToArray))
        Next
        ' The tables are assigned in the same order as the field lists were read: payment, tax,
        ' invoice.
        t.DataModel._tblPaymentSrc = tables(0)
        t.DataModel._tblTaxSrc = tables(1)
        t.DataModel._tblInvoiceSrc = tables(2)
        ' DoPreview runs only after all three tables are in place.
        Return DoPreview(t)
    End Function

    ''' <summary>
    ''' Two payments to one beneficiary must be consolidated into one payment, followed by both of
    ''' their invoices.
    ''' </summary>
    <Fact>
    Public Sub iFTS2MultiLine_ConsolidatedPreviewAndGenerateFile_WritesOnePaymentWithBothInvoices()
        ' "File Format Type:2" comes first, followed by the payment, tax and invoice fields.
        Dim t As Template = Build("iFTS-2 MultiLine", False, "File Format Type:2|" & iFTS2PaymentFields & "|" & iFTS2TaxFields & "|" & iFTS2InvoiceFields)
        Dim preview As BaseFileFormat = PreviewRecordTypes(t, _
            "ID=1;Record Type-P=P;Beneficiary Name=Somchai;Account No.=1234567890;Bank Code=002;Branch Code=0001;Bank Charge=OUR;Service Type=01;Gross Amount=100.00", _
            "ID=1;Record Type-I=I;Invoice No.=INV1;Invoice Date=01122026;Invoice Amount=100.00;Net Amount=100.00", _
            "ID=2;Record Type-P=P;Beneficiary Name=Somchai;Account No.=1234567890;Bank Code=002;Branch Code=0001;Bank Charge=OUR;Service Type=01;Gross Amount=50.25", _
            "ID=2;Record Type-I=I;Invoice No.=INV2;Invoice Date=02122026;Invoice Amount=50.25;Net Amount=50.25")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Convert(t)
        preview.IsCheckedSumAmount = True
        ' Consolidating by beneficiary name groups payments 1 and 2, whose names match.
        preview.GenerateConsolidatedData(New List(Of String) From {"Beneficiary Name"}, New List(Of String), New List(Of String))
        ' Validation is checked again because consolidation changes the table.
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t, False)
        ' The two payments to one beneficiary become one payment of the summed amount, followed by
        ' the invoices of both.
        Assert.Equal(New String() {"F2", "", "", "", "P,Somchai,1234567890,002,0001,OUR,01,150.25,,,,,", _
                                   "I,INV1,01122026,,100.00,,100.00", "I,INV2,02122026,,50.25,,50.25"}, lines)
    End Sub

    ''' <summary>
    ''' Errors found during conversion must name the row they belong to, even after the first row
    ''' has been rejected.
    ''' </summary>
    <Fact>
    Public Sub iFTS2MultiLine_Convert_AfterARejectedFirstRowNumbersEachErrorByItsOwnRow()
        Dim t As Template = Build("iFTS-2 MultiLine", False, "File Format Type:2|" & iFTS2PaymentFields & "|" & iFTS2TaxFields & "|" & iFTS2InvoiceFields)
        Dim preview As BaseFileFormat = PreviewRecordTypes(t, _
            "ID=1;Record Type-P=P;Beneficiary Name=Somchai;Account No.=1234567890;Bank Code=002;Branch Code=0001;Bank Charge=OUR;Service Type=01;Gross Amount=100.00", _
            "ID=1;Record Type-I=I;Invoice No.=INV1;Invoice Date=01122026;Invoice Amount=100.00;Net Amount=100.00", _
            "ID=2;Record Type-P=P;Beneficiary Name=Somchai;Account No.=1234567890;Bank Code=002;Branch Code=0001;Bank Charge=OUR;Service Type=01;Gross Amount=50.25")
        ' In the preview, an invoice Description typed into the first (payment) row rejects it; the
        ' invoice row after it is not checked as the header, and the third row's error names row 3.
        preview.PreviewDataTable.Rows(0)("Description") = "X"
        ' "XYZ" fits the 3-character Bank Charge field, so it does not fail on length.
        preview.PreviewDataTable.Rows(2)("Bank Charge") = "XYZ"
        Convert(t)
        ' The first error has RecordNo 1 and an empty column name, and the second names row 3 and
        ' Bank Charge. No error is reported for the invoice row between them.
        Assert.Equal(New String() {"1:", "3:Bank Charge"}, preview.ValidationErrors.Cast(Of FileFormatError).Select(Function(e) e.RecordNo & ":" & e.ColumnName).ToArray)
    End Sub

    ''' <summary>
    ''' Consolidating by Gross Amount must keep each original amount as its own group.
    ''' </summary>
    <Fact>
    Public Sub iFTS_ConsolidatedByGrossAmount_WritesEachAmountOnce()
        ' Twenty-four delimited fields. Consolidate Field, the last one, is not written.
        Dim t As Template = Build("iFTS", False, "Beneficiary Name:70*|Account No.:20*|Bank Code:3*|Branch Code:4*|Less Charge:1|Service Type:2|Gross Amount:15*|Fax Notice:1|Fax No.:20|" & _
                                                 "Message To Beneficiary:100|W/H Tax No.:10|Name (TH):70|Address (TH):140|Tax ID:13|No. in the form:10|Tax Form:2|The Payer of Income:1|" & _
                                                 "Other Payer of Income:35|Type of Income:2|Other Type of Income:35|Date:6|Amount Paid:15|WHT Amount:15|Consolidate Field:35")
        Dim preview As BaseFileFormat = RunPreview(t, _
            "Beneficiary Name=A;Account No.=1234567890;Bank Code=002;Branch Code=0001;Gross Amount=100.00", _
            "Beneficiary Name=B;Account No.=1234567890;Bank Code=002;Branch Code=0001;Gross Amount=100.00", _
            "Beneficiary Name=C;Account No.=1234567890;Bank Code=002;Branch Code=0001;Gross Amount=200.00")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Convert(t)
        ' Rows A and B share Gross Amount 100.00 and group together; C at 200.00 is its own group.
        preview.GenerateConsolidatedData(New List(Of String) From {"Gross Amount"}, New List(Of String), New List(Of String))
        ' The total of the first group does not join the group of 200.
        Assert.Equal(New String() {"", "A,1234567890,002,0001,,,200.00" & New String(","c, 16), "C,1234567890,002,0001,,,200.00" & New String(","c, 16)}, Generate(t, False))
    End Sub

    ''' <summary>
    ''' Grouping by Group Sequence Number and Amount must total each amount group once.
    ''' </summary>
    <Fact>
    Public Sub GCP_ConsolidatedByAmount_TotalsEachAmountOnce()
        Dim t As Template = Build("GCP", False, GCPFields)
        Dim rows As New List(Of String)
        ' A and B share amount 100 and C has 200, in the same pattern as the iFTS test above.
        For Each payee As String() In New String()() {({"A", "100"}), ({"B", "100"}), ({"C", "200"})}
            rows.Add("Value Date=" & NextWeekday().ToString("ddMMyy") & ";Debit Type=0;Confidential=0;Settlement Account No.=1234567890;Currency=USD;Payment System=RTGS;" & _
                     "Amount=" & payee(1) & ";Beneficiary Account No.=9876543210;Beneficiary Name=" & payee(0) & ";Beneficiary Bank Code=ABCD0001")
        Next
        Dim preview As BaseFileFormat = RunPreview(t, rows.ToArray)
        Convert(t)
        ' The consolidation screen puts Group Sequence Number first.
        preview.GenerateConsolidatedData(New List(Of String) From {"Group Sequence Number", "Amount"}, New List(Of String) From {"Beneficiary Name"}, New List(Of String))
        ' The group of two 100s becomes "A,B=200", and C's single row stays "C=200".
        Assert.Equal(New String() {"A,B=200", "C=200"}, preview.PreviewDataTable.Rows.Cast(Of DataRow).Select(Function(r) r("Beneficiary Name") & "=" & r("Amount")).ToArray)
    End Sub

    ''' <summary>
    ''' File header fields are "HN". Value Date is six characters read as DDMMYY, and Currency
    ''' defaults to "USD,INR,MYR".
    ''' </summary>
    Private Const GCPFields As String = "File Record ID:35!HN|File Creation Date:35!HN|Total Instructions:35!HN|Group Record ID:35|Group Sequence Number:35|Group Name:35|Value Date:6*@DDMMYY|Debit Type:35*|" & _
        "Confidential:35*|Settlement Account No.:35*|Currency:35*=USD,INR,MYR|Total Transactions:35|Total Amount:35|Trans Record ID:35|TGroup Sequence Number:35|Transaction Sequence Number:35|" & _
        "Payment System:35*|Amount:35*|Customer Reference:35|Beneficiary Account No.:35*|Beneficiary Name:35*|Beneficiary Short Name:35|Beneficiary Address:35|" & _
        "Beneficiary Bank Code:35*|Purpose of Remittance:35|Segment Code:35|Identification Type:35|Identification Number:35|Beneficiary ID:35|Other Payment Details:35|" & _
        "Recipient Reference:35|Beneficiary Email Address (India, Malaysia):35|Contents (India):35|Message to Beneficiary:35|Information to Remitting Bank:35|" & _
        "Beneficiary Email Address:35|Contents:35|Applicant E-mail Address (Malaysia):35|Other 2:35|Other 3:35|Other 4:35|Other 5:35|Other 6:35|Other 7:35|Other 8:35|Other 9:35|" & _
        "Other 10:35|Other 11:35|Other 12:35|Other 13:35|Other 14:35|Other 15:35|Other 16:35|Other 17:35|Other 18:35|Other 19:35|Other 20:35|Consolidate Field:35!N"
    ''' <summary>
    ''' One GCP row must produce a file record, a group record and a transaction record.
    ''' </summary>
    <Fact>
    Public Sub GCP_PreviewAndGenerateFile_WritesGroupAndTransactionLines()
        Dim t As Template = Build("GCP", False, GCPFields)
        Dim valueDate As String = NextWeekday().ToString("ddMMyy")
        Dim preview As BaseFileFormat = RunPreview(t, "Value Date=" & valueDate & ";Debit Type=0;Confidential=0;Settlement Account No.=1234567890;Currency=USD;Payment System=RTGS;" & _
                                                      "Amount=150.5;Beneficiary Account No.=9876543210;Beneficiary Name=John Doe;Beneficiary Bank Code=ABCD0001")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t)
        ' A file record, then a group record for the group and its transaction record.
        Assert.Equal(New String() {"""0001"",""" & Today.ToString("ddMMyy") & """,""00001""", _
                                   "0010,00001,," & valueDate & ",0,0,1234567890,USD,00001,150.5", _
                                   "0100,00001,00001,RTGS,150.5,,9876543210,John Doe,,,ABCD0001" & New String(","c, 33)}, lines)
    End Sub

    ''' <summary>
    ''' Shared ReadOnly rather than Const, because it is built at run time from
    ''' GCPInvoiceFormat.EditableFields. The Replace patterns include the pipes on both sides, so
    ''' they only match a field that has neighbours on both sides. Fields without ":" take length
    ''' 35.
    ''' </summary>
    Private Shared ReadOnly GCPInvoiceFields As String = "File Record ID!HN|File Creation Date!HN|Total Instructions!HN|" & _
        String.Join("|", GCPInvoiceFormat.EditableFields).Replace("|Value Date|", "|Value Date:6@DDMMYY|").Replace("|Amount|", "|Amount=1000|").Replace("|Currency|", "|Currency=USD,INR,MYR|") & "|Grouping Field!N|Consolidate Field!N"

    ''' <summary>A GCP with Invoices source row of group G1: beneficiary, amount and its invoice.</summary>
    Private Shared Function GCPInvoiceRow(ByVal name As String, ByVal amount As String, ByVal invoice As String) As String
        ' Every row is in group G1, so the group record totals all rows. Each invoice carries its
        ' payment's amount.
        Return "Group Name=G1;Value Date=" & NextWeekday().ToString("ddMMyy") & ";Debit Type=0;Confidential=0;Settlement Account No.=1234567890;Currency=USD;Payment System=RTGS;" & _
               "Amount=" & amount & ";Beneficiary Account No.=9876543210;Beneficiary Name=" & name & ";Beneficiary Bank Code=ABCD0001;Invoice Number=INV" & invoice & ";Invoice Amount=" & amount
    End Function

    ''' <summary>
    ''' With amounts given in cents, the preview and the file must show each amount and the group
    ''' total in dollars.
    ''' </summary>
    <Fact>
    Public Sub GCPInvoice_AmountsInCents_PreviewAndFileTotalTheGroupInDollars()
        Dim t As Template = Build("GCP_INV", False, GCPInvoiceFields)
        ' Prepare and DoPreview are called separately so the cents flag is set before the preview
        ' reads the amounts.
        Prepare(t, {GCPInvoiceRow("A", "12345", "1"), GCPInvoiceRow("B", "100", "2")})
        t.DataModel.IsAmountInCents = True
        Dim preview As BaseFileFormat = DoPreview(t)
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' The amounts 12345 and 100 in cents show as 123.45 and 1, and the group total is 124.45
        ' on both rows.
        Assert.Equal(New String() {"123.45 of 124.45", "1 of 124.45"}, preview.PreviewDataTable.Rows.Cast(Of DataRow).Select(Function(r) r("Amount") & " of " & r("Total Amount")).ToArray)
        Assert.EndsWith(",USD,00002,124.45", Generate(t)(1))
    End Sub

    ''' <summary>
    ''' File Splitting Record Limit is "N" only, and its default of 2 is the part size this test
    ''' expects.
    ''' </summary>
    Private Const IndiaNACHFields As String = "File Type-H:4!HN|Customer ID:8*!HN|Settlement A/C No.:19*!HN|Value Date:8*!HN@DDMMYYYY|No. of Record:5!HN|Currency-H:3!HN|Total Amount:18!HN|" & _
        "Credit Type:1!HN|Utility Code:18!HN|Utility Name:40!HN|Confidential Flag:1!HN|Confidential Password:20!HN|File Type-D:4|Entry Number:5|Transaction Type:4|IFSC/MICR:11*|" & _
        "Destination Bank:35|Destination Branch:35|Currency-D:3=INR|Transaction Amount:18*|Debtor A/C No:35*|Debtor Name:40*|Debtor Address:35*|Debtor Email ID:150|Customer Reference:35|" & _
        "UMRN:20*|Message to Debtor:35|Commission Charge To:3|File Type-I:4|Invoice Sequence No:5|Invoice No:20|Invoice Date:8@DDMMYYYY|Invoice Description:35|Invoice Amount:18|" & _
        "TDS Amount:18|Discount Amount:18|Net Amount:18|Reserve 1:35|Reserve 2:35|Branch Code:3!N|Consolidate Field:35!N|File Splitting Record Limit:5!N=2"

    ''' <summary>The header line and the Entry Number and Debtor A/C No of each detail line of an output part.</summary>
    Private Function NACHPart(ByVal name As String) As String()
        Dim lines As String() = File.ReadAllLines(Path.Combine(_folder, name))
        Return New String() {lines(0)}.Concat(lines.Where(Function(l) l.StartsWith("DBT1|")).Select(Function(l) l.Split("|"c)(1) & " " & l.Split("|"c)(8))).ToArray
    End Function

    ''' <summary>
    ''' Two formats are checked for splitting output into numbered part files. IndiaNACH splits by
    ''' the template's record limit, and GCMS Plus splits through the UI's conversion module.
    ''' </summary>
    <Fact>
    Public Sub GenerateFile_WithFileSplitting_WritesNumberedPartFiles()
        ' IndiaNACH splits at the template's File Splitting Record Limit: 5 entries, 2 a part.
        Dim t As Template = Build("IndiaNACH", False, IndiaNACHFields)
        Dim valueDate As String = NextWeekday().ToString("ddMMyyyy")
        Dim rows As New List(Of String)
        For i As Integer = 1 To 5
            ' Only row 1 carries the header fields. Amounts run 100 to 500, debtor accounts
            ' "00001" to "00005", and each UMRN is 19 fixed characters plus the row number,
            ' filling its 20 characters.
            rows.Add(IIf(i = 1, "Customer ID=12345678;Settlement A/C No.=12345678;Value Date=" & valueDate & ";Credit Type=1;Utility Code=NACH00000000012345;Utility Name=ACME;Confidential Flag=0;", "") & _
                     "IFSC/MICR=ABCD0123456;Currency-D=INR;Transaction Amount=" & (i * 100).ToString & ";Debtor A/C No=0000" & i & ";Debtor Name=DEBTOR " & i & ";Debtor Address=MUMBAI;UMRN=UMRN000000000000000" & i)
        Next
        ' FileSplittingLimit is Shared. It is restored in the Finally so a later test starts from
        ' the value held before this one.
        Dim limit As Integer = IndiaNACHFormat.FileSplittingLimit
        Try
            Dim preview As BaseFileFormat = RunPreview(t, rows.ToArray)
            Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
            Convert(t)
            ' GenerateFile is called directly rather than through Generate, because the lines are
            ' read from the numbered parts and not from output.txt.
            Dim output As String = Path.Combine(_folder, "output.txt")
            t.Preview.OutputFileName = output
            Assert.True(t.Preview.GenerateFile("tester", "source.xls", output, t.Master))
            ' Five entries at two per part give 2, 2 and 1 entries, so three part files.
            Assert.Equal(New String() {"output_1.txt", "output_2.txt", "output_3.txt"}, Directory.GetFiles(_folder, "output*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
            Assert.Equal(3, IndiaNACHFormat.NumFiles)
            ' The Shared output setting lists the part paths joined with commas, in part order.
            Assert.Equal(String.Join(",", {1, 2, 3}.Select(Function(n) Path.Combine(_folder, "output_" & n & ".txt"))), IndiaNACHFormat.IndiaNACHOutputFile)
            ' Each part's header carries its own record count and total, its entries are numbered from 00001.
            Dim header As String = "CLCT|12345678|12345678|" & valueDate & "|{0}|INR|{1}|1|NACH00000000012345|ACME|0|"
            ' Part totals are 100 + 200 = 300.00, 300 + 400 = 700.00 and 500.00. Entry numbers
            ' restart at 00001 in each part, while debtor accounts run on from 00001 to 00005.
            Assert.Equal(New String() {String.Format(header, "00002", "300.00"), "00001 00001", "00002 00002"}, NACHPart("output_1.txt"))
            Assert.Equal(New String() {String.Format(header, "00002", "700.00"), "00001 00003", "00002 00004"}, NACHPart("output_2.txt"))
            Assert.Equal(New String() {String.Format(header, "00001", "500.00"), "00001 00005"}, NACHPart("output_3.txt"))
            ' A debtor email address ending in "@" is reported.
            preview.PreviewDataTable.Rows(0)("Debtor Email ID") = "ann@"
            Convert(t)
            ' Only the edited column is reported after the second conversion.
            Assert.Equal(New String() {"Debtor Email ID"}, ErrorColumns(preview))
        Finally
            IndiaNACHFormat.FileSplittingLimit = limit
        End Try

        ' GCMS Plus splits in the UI's ConversionModule, 1000 rows a part: 9001 rows give ten parts.
        ' DoConvert is left out, as it takes minutes on 2000 rows under Mono; it keeps the rows.
        t = Build("GCMSPlus", False, GCMSPlusFields)
        rows.Clear()
        For i As Integer = 1 To 9001
            rows.Add("Settlement Account No=1234USD890;Value Date=" & Today.ToString("ddMMyyyy") & ";Customer Reference=REF" & i & ";Payment Type/Sector Selection=International;Currency=USD;" & _
                     "Remittance Amount=150.5;Beneficiary Account No=9876543210;Bene Name=John Doe;Bene Country=Singapore;Bene SWIFT BIC=ABCDSGSGXXX;Bank Charges=OUR")
        Next
        ' RunPreview is not used, because the master template has to be resaved with its extension
        ' before the preview.
        Prepare(t, rows.ToArray)
        CType(t.Master, MasterTemplateNonFixed).CustomerOutputExtension = "txt"
        ' Resaved under the same file name so the file on disk holds the "txt" extension.
        CType(t.Master, MasterTemplateNonFixed).SaveToFile2(Path.Combine(_folder, "GCMSPlusTest.mtf"))
        DoPreview(t)
        Dim masterModule As Type = ConvertTests.UiAssembly.GetType("ZALVALIX.Magic.UI.MasterTemplateModule")
        Dim folder As Object = masterModule.GetField("MasterTemplateViewFolder").GetValue(Nothing)
        Dim extension As Object = masterModule.GetField("MasterTemplateFileExtension").GetValue(Nothing)
        ' The UI module's folder and extension are separate Shared fields from
        ' MasterTemplateSharedFunction's. The folder is given a trailing separator here, and the
        ' original values are restored in the Finally.
        masterModule.GetField("MasterTemplateViewFolder").SetValue(Nothing, _folder & Path.DirectorySeparatorChar)
        masterModule.GetField("MasterTemplateFileExtension").SetValue(Nothing, ".mtf")
        t.Preview.SaveLocation = _folder
        t.Preview.OutputFileName = "PAY"
        t.Preview.SourceFileName = Path.Combine(_folder, "GCMSPlusTest.mtf")
        Dim list As New MasterTemplateList With {.TemplateName = "GCMSPlusTest", .OutputFormat = "GCMSPlus", .IsFixed = False}
        Try
            ' Each message box shown during generation gets an answer: "Yes" to the proceed
            ' question and "OK" to anything else. AssertSaw then checks that the split notice
            ' appeared.
            Using answers As New ModalAnswerer(Function(text) If(text.Contains("Do you want to proceed"), "Yes", "OK"))
                Dim generateFile As MethodInfo = ConvertTests.UiAssembly.GetType("ZALVALIX.Magic.UI.ConversionModule").GetMethod("GenerateFile")
                ' GenerateFile is Shared, so it is invoked with no target. The arguments are the
                ' data model, the template list, True and the previewed format object.
                Assert.True(CBool(generateFile.Invoke(Nothing, New Object() {t.DataModel, list, True, t.Preview})))
                answers.AssertSaw("will be split into several files")
            End Using
        Finally
            ' The Finally clears SplitFile so later tests do not generate split output.
            GCMSPlusFormat.SplitFile = False
            masterModule.GetField("MasterTemplateViewFolder").SetValue(Nothing, folder)
            masterModule.GetField("MasterTemplateFileExtension").SetValue(Nothing, extension)
        End Try
        ' 9001 rows at 1000 a part make nine full parts and a tenth with one row. Both arrays are
        ' sorted the same way, so "PAY_10.txt" sorting before "PAY_2.txt" does not matter.
        Assert.Equal(Enumerable.Range(1, 10).Select(Function(n) "PAY_" & n & ".txt").OrderBy(Function(f) f).ToArray, Directory.GetFiles(_folder, "PAY*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        Dim part2 As String() = File.ReadAllLines(Path.Combine(_folder, "PAY_2.txt"))
        Assert.Equal(1000, File.ReadAllLines(Path.Combine(_folder, "PAY_1.txt")).Length)
        ' Field 2 of each line is Customer Reference. Part 2 runs from row 1001 to row 2000.
        Assert.Equal(New String() {"REF1001", "REF2000"}, {part2(0).Split(","c)(2), part2(999).Split(","c)(2)})
        ' Part 10 holds the last row, not a repeat of part 1.
        Assert.Equal(New String() {"REF9001"}, File.ReadAllLines(Path.Combine(_folder, "PAY_10.txt")).Select(Function(l) l.Split(","c)(2)).ToArray)
    End Sub

    ''' <summary>
    ''' The layout is like OmakaseFTInv without invoice records. Applicant Mobile No. is 15 here,
    ''' and Branch Code is "N" only.
    ''' </summary>
    Private Const OmakaseFundsTransferFields As String = "File Type-H:4!HN|Customer ID:8*!HN|Settlement A/C No.:19*!HN|Value Date:8*!HN@DDMMYYYY|No. of Record:5!HN|Currency-H:3!HN|Total Amount:18!HN|" & _
        "Debit Type:1!HN|Transaction Code:5!HN|Confidential Flag:1!HN|Confidential Password:20!HN|Notification Method:3!HN|Applicant Email Address:100!HN|Applicant Mobile No.:15!HN|" & _
        "File Type-D:4|Entry Number:5|Transaction Type:4|IFSC Code:11|Beneficiary Bank Name:35|Beneficiary Branch Name:35|Currency-D:3|Transaction Amount:18*|Beneficiary A/C No.:35*|" & _
        "Beneficiary Name:35*|Beneficiary Address:105|Beneficiary Email Address:70|Customer Reference:35|Purpose of Remittance:35|Message to Beneficiary:35|Commission Charge To:3|Branch Code:4!N|Consolidate Field:35!N"

    ''' <summary>An Omakase funds transfer source row; the first row carries the header fields.</summary>
    Private Shared Function OmakaseFundsTransferRow(ByVal n As Integer) As String
        Return IIf(n = 1, "Customer ID=12345678;Settlement A/C No.=1234567890123456INR;Value Date=" & NextWeekday().ToString("ddMMyyyy") & ";Confidential Flag=0;", "") & _
               "Transaction Type=AUTO;IFSC Code=ABCD0123456;Currency-D=INR;Transaction Amount=100;Beneficiary A/C No.=5000" & n & ";Beneficiary Name=PAYEE " & n & ";Beneficiary Address=MUMBAI;Customer Reference=REF" & n & ";Branch Code=0001"
    End Function

    ''' <summary>
    ''' With splitting switched on, 10000 rows must be written as two parts of 5000, each with its
    ''' own header.
    ''' </summary>
    <Fact>
    Public Sub OmakaseFundsTransfer_SplitOfTenThousandRows_WritesTwoFullPartFiles()
        ' Past 5000 rows the preview screen sets SplitFile: 10000 rows are exactly two parts.
        Dim t As Template = Build("OMAFundsTransfer", False, OmakaseFundsTransferFields)
        ' The rows are numbered 1 to 10000, so each Customer Reference is unique and shows where a
        ' row landed.
        Dim preview As BaseFileFormat = RunPreview(t, Enumerable.Range(1, 10000).Select(Function(n) OmakaseFundsTransferRow(n)).ToArray)
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Convert(t)
        Dim output As String = Path.Combine(_folder, "output.txt")
        ' Shared flag, set only around GenerateFile and cleared in the Finally.
        OmakaseFundsTransferFormat.SplitFile = True
        Try
            Assert.True(t.Preview.GenerateFile("tester", "source.xls", output, t.Master))
        Finally
            OmakaseFundsTransferFormat.SplitFile = False
        End Try
        ' The part files are named with an upper-case ".TXT", although the output name passed ends
        ' in ".txt".
        Assert.Equal(New String() {"output_1.TXT", "output_2.TXT"}, Directory.GetFiles(_folder, "output*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        ' The second part keeps its 5000 rows under its own header.
        Dim part2 As String() = File.ReadAllLines(Path.Combine(_folder, "output_2.TXT"))
        ' One header line plus 5000 detail lines.
        Assert.Equal(5001, part2.Length)
        ' The header counts only this part's 05000 rows, at 100 each: 500000.00.
        Assert.StartsWith("HEAD|12345678|1234567890123456INR|" & NextWeekday().ToString("ddMMyyyy") & "|05000|INR|500000.00|", part2(0))
        Assert.Equal(New String() {"REF5001", "REF10000"}, {part2(1).Split("|"c)(12), part2(5000).Split("|"c)(12)})
    End Sub

    ''' <summary>
    ''' Two email addresses separated by a comma must pass validation in the Beneficiary Email
    ''' Address field.
    ''' </summary>
    <Fact>
    Public Sub OmakaseFundsTransfer_TwoBeneficiaryAddressesSeparatedByAComma_AreValid()
        Dim t As Template = Build("OMAFundsTransfer", False, OmakaseFundsTransferFields)
        Dim preview As BaseFileFormat = RunPreview(t, OmakaseFundsTransferRow(1))
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' Keyed into the editable column of the preview grid, then converted.
        preview.PreviewDataTable.Rows(0)("Beneficiary Email Address") = "ann@example.com,bob@example.com"
        ' The edited value is only validated once the table is converted.
        Convert(t)
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
    End Sub

    ''' <summary>
    ''' A delimited template must report a missing mandatory field and a field longer than its
    ''' length.
    ''' </summary>
    <Fact>
    Public Sub DelimitedFormat_MissingMandatoryAndTooLongFields_AreValidationErrors()
        Dim t As Template = Build("GCMS", False, GCMSFields)
        Dim preview As BaseFileFormat = RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & Today.ToString("ddMMyyyy") & ";Customer Reference=REFERENCE-LONGER-THAN-16;" & _
                                                      "Sector Selection=Domestic;Currency=USD;Remittance Amount=150.5;Beneficiary A/C No=9876543210;Beneficiary Name=;Bank Charges=OUR")
        ' Customer Reference holds 24 characters against a length of 16, and the mandatory
        ' Beneficiary Name is empty. The errors come in template order.
        Assert.Equal(New String() {"Customer Reference", "Beneficiary Name"}, ErrorColumns(preview))
        Assert.True(preview.IsErrorWithMandatoryFields)
    End Sub

    ''' <summary>
    ''' A fixed-width template must report a missing mandatory field and a field longer than its
    ''' length.
    ''' </summary>
    <Fact>
    Public Sub FixedWidthFormat_MissingMandatoryAndTooLongFields_AreValidationErrors()
        Dim t As Template = Build("EPS", True, EPSFields)
        Dim preview As BaseFileFormat = RunPreview(t, "Reel Sequence=01;Financial Institution=WBC;Customer Name=ACME PTY LTD;APCA ID=123456;Description of file=PAYROLL;Value Date=" & NextWeekday().ToString("ddMMyy") & ";" & _
                                                      "BSB=062000;ACNO=12345678;Transaction Code=50;Amount=150.50;Beneficiary=JOHN CITIZEN;Lodgement Reference=SALARY;" & _
                                                      "Settlement Account BSB=062001;Settlement Account=87654321;Remitter=;WHT=000000001;Filler 1=999-999")
        ' WHT holds 9 characters against a length of 8, and the mandatory Remitter is empty. WHT
        ' is reported first, although Remitter comes before it in the template.
        Assert.Equal(New String() {"WHT", "Remitter"}, ErrorColumns(preview))
    End Sub

    ''' <summary>Runs a program and returns what it writes; a failure ends the test.</summary>
    Private Shared Function Run(ByVal program As String, ByVal arguments As String) As String
        ' The shell is not used, so program and arguments go straight to the process. Both output
        ' streams are redirected so they can be read back.
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(info)
            ' Standard output is read to its end first, then standard error, and only then does
            ' the wait for exit happen.
            Dim output As String = p.StandardOutput.ReadToEnd
            Dim errors As String = p.StandardError.ReadToEnd
            p.WaitForExit()
            ' A non-zero exit fails the test with the command line and whatever it wrote to
            ' standard error.
            Assert.True(p.ExitCode = 0, program & " " & arguments & ": " & errors)
            Return output
        End Using
    End Function

    ''' <summary>
    ''' An output file from a template with encryption on must be written as a PGP message that the
    ''' key folder's gpg can decrypt.
    ''' </summary>
    <Fact>
    Public Sub GCMSPlus_EncryptedOutput_IsEncryptedWithTheGpgBesideTheKeyring()
        ' The key folder holds the keyring and the gpg program, as the GIROENGnu147 setting names it.
        Dim keys As String = Path.Combine(_folder, "keys")
        Directory.CreateDirectory(keys)
        ' gpg expects its home directory to be private to the user, hence mode 700 before any key
        ' is made.
        Run("chmod", "700 """ & keys & """")
        ' In batch mode with loopback pinentry, an empty passphrase lets the key be made without
        ' any prompt. The user ID and "never" expiry are given on the command line.
        Run("gpg", "--batch --homedir """ & keys & """ --pinentry-mode loopback --passphrase """" --quick-gen-key mygiro_normal default default never")
        ' The symbolic link lets the setting below name a gpg inside the key folder while running
        ' the system's /usr/bin/gpg.
        Run("ln", "-s /usr/bin/gpg """ & Path.Combine(keys, "gpg") & """")
        ' The Shared setting is saved here and restored in the Finally.
        Dim setting As String = BaseFileFormat.GIROENGnu147
        BaseFileFormat.GIROENGnu147 = Path.Combine(keys, "gpg")
        Try
            Dim t As Template = Build("GCMSPlus", False, GCMSPlusFields)
            ' Encrypt must be set before RunPreview, because Prepare copies it into the saved
            ' master template.
            t.Encrypt = True
            RunPreview(t, "Settlement Account No=1234USD890;Value Date=" & Today.ToString("ddMMyyyy") & ";Payment Type/Sector Selection=International;Currency=USD;" & _
                          "Remittance Amount=150.5;Beneficiary Account No=9876543210;Bene Name=John Doe;Bene Country=Singapore;Bene SWIFT BIC=ABCDSGSGXXX;Bank Charges=OUR")
            Convert(t)
            Dim output As String = Path.Combine(_folder, "GCMSP20261215120000.txt")
            t.Preview.OutputFileName = output
            Assert.True(t.Preview.GenerateFile("tester", "source.xls", output, t.Master))
            ' The output starts with the ASCII-armor header of an encrypted message, not with the
            ' plain CSV line.
            Assert.StartsWith("-----BEGIN PGP MESSAGE-----", File.ReadAllText(output))
            ' Decrypting with the same home directory must give back the plain line, which starts
            ' with the settlement account.
            Assert.StartsWith("1234USD890,", Run("gpg", "--batch --homedir """ & keys & """ --decrypt """ & output & """"))
        Finally
            BaseFileFormat.GIROENGnu147 = setting
            ' Stops the gpg-agent that the gpg calls started for this home directory.
            Run("gpgconf", "--homedir """ & keys & """ --kill gpg-agent")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other templates, the header fields here are flagged "H" without "N", so they are
    ''' also Detail "Yes". Branch Code and Consolidate Field are "N" only.
    ''' </summary>
    Private Const OMACheque2Fields As String = "File Type-H:4!H|Customer ID:8!H|Payer Name:40!H|Settlement A/C No.:19!H|Cheque Printing Date:8!H@DDMMYYYY|Printing Method:6!H|" & _
        "No. of Cheque:5!H|Currency-H:3!H|Total Amount:18!H|Payer Address:100!H|Reserve 1-H:35!H|Reserve 2-H:35!H|" & _
        "File Type-D:4|Cheque Sequence Number:5|Cheque Number:6|Cheque Description:35|Cheque Type:4|Customer Reference:35|Cheque Date:8@DDMMYYYY|Digital Signatures:1|" & _
        "Delivery Option:3|ZALVALIX Printing Location:3|Currency-D:3|Net Amount-D:16|Addressee:35|Payee Name:35|Payee Address:100|Message to Printing Branch:35|Reserve 2-D:35|" & _
        "File Type-I:4|Invoice Sequence No:5|Invoice Number:20|Invoice Date:8@DDMMYYYY|Invoice Description:35|Invoice Amount:15|TDS Amount:15|Net Amount-I:15|Reserve 1-I:35|Reserve 2-I:35|" & _
        "Branch Code:3!N|Consolidate Field:35!N"

    ''' <summary>
    ''' Two invoice rows that both carry one cheque's amount must produce a single cheque of that
    ''' amount with both invoices under it.
    ''' </summary>
    <Fact>
    Public Sub OMACheque2_GroupedRowsCarryingTheChequeAmount_WriteOneChequeOfThatAmount()
        ' Both invoice rows of cheque G1 carry its amount, 1500.00, which their invoices add up to.
        Dim t As Template = Build("OMACheque2", False, OMACheque2Fields)
        ' Both rows share this cheque text, including Consolidate Field G1, so they belong to one
        ' cheque.
        Dim cheque As String = "Cheque Date=" & Today.ToString("ddMMyyyy") & ";Digital Signatures=N;Net Amount-D=1500.00;Payee Name=JOHN DOE;Consolidate Field=G1;"
        Dim preview As BaseFileFormat = RunPreview(t, _
            "Payer Name=ACME;Printing Method=PAYERO;Payer Address=MUMBAI;" & cheque & "Invoice Number=INV1;Invoice Amount=1000.00;TDS Amount=0;Net Amount-I=1000.00", _
            cheque & "Invoice Number=INV2;Invoice Amount=500.00;TDS Amount=0;Net Amount-I=500.00")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        Dim lines As String() = Generate(t)
        ' The header counts 1 cheque for 1500.00, not 3000.00, so the amount the two rows share is
        ' counted once. The currency is written as INR although no row gives one. The cheque line
        ' has Cheque Type "XCHQ" and repeats the payee name as Addressee. The invoices are
        ' numbered I0001 and I0002, with TDS written as "0.00".
        Assert.Equal(New String() {"PCP1||ACME|||PAYERO|1|INR|1500.00|MUMBAI||", _
                                   "CHQ1|C0001|||XCHQ||" & Today.ToString("ddMMyyyy") & "|N|||INR|1500.00|JOHN DOE|JOHN DOE|||", _
                                   "INV1|I0001|INV1|||1000.00|0.00|1000.00||", _
                                   "INV1|I0002|INV2|||500.00|0.00|500.00||"}, lines)
    End Sub

    ''' <summary>
    ''' Address third lines a user fills in the preview must be written only once in the output.
    ''' </summary>
    <Fact>
    Public Sub iRTMSRM_AddressThirdLinesFilledInThePreview_AreWrittenOnce()
        ' Every editable field is flagged "t", so all of them are written. Value Date gets length
        ' 8 and a DDMMYYYY format, and Currency defaults to USD. The Currency Replace only matches
        ' when Currency has fields on both sides.
        Dim fields As String = String.Join("|", iRTMSRMFormat.EditableFields.Select(Function(f) f & "!t")).Replace("Value Date!t", "Value Date:8!t@DDMMYYYY").Replace("|Currency!t|", "|Currency!t=USD|")
        Dim t As Template = Build("iRTMSRM", False, fields)
        ' Both addresses are longer than 35 characters, and the bank address is the longer of the
        ' two.
        Dim preview As BaseFileFormat = RunPreview(t, "Serial No. TR=1;Value Date=" & Today.ToString("ddMMyyyy") & ";Currency=USD;Amount=100;Beneficiary Name 1=JOHN DOE;" & _
                                                      "Beneficiary Address 1=10 ANSON ROAD INTERNATIONAL PLAZA UNIT 2001;Beneficiary Account No.=9876543210;" & _
                                                      "Beneficiary Bank Name=BANK A;Beneficiary Bank Address 1=ZALVALIX BANK TOWER 1 RAFFLES PLACE LEVEL 9")
        Assert.True(preview.ValidationErrors.Count = 0, Errors(preview))
        ' The preview splits each address at 35 characters; the user then fills the third lines.
        preview.PreviewDataTable.Rows(0)("Beneficiary Address 3") = "SINGAPORE 079903"
        preview.PreviewDataTable.Rows(0)("Beneficiary Bank Address 3") = "SINGAPORE"
        ' Only the first generated line is split on commas.
        Dim written As String() = Generate(t)(0).Split(","c)
        ' Conversion reflows all three lines into the first two, leaving the third empty.
        Assert.Equal(New String() {"10 ANSON ROAD INTERNATIONAL PLAZA U", "NIT 2001SINGAPORE 079903", ""}, written.Skip(12).Take(3).ToArray)
        ' Fields 21 to 23 are the bank address, reflowed the same way: 35 characters, then 8
        ' characters joined to the typed third line, then an empty field.
        Assert.Equal(New String() {"ZALVALIX BANK TOWER 1 RAFFLES PLACE", " LEVEL 9SINGAPORE", ""}, written.Skip(21).Take(3).ToArray)
    End Sub

    ''' <summary>
    ''' An unknown format name passed to CreateFileFormat must raise MagicException.
    ''' </summary>
    <Fact>
    Public Sub CreateFileFormat_UnknownName_Fails()
        Assert.Throws(Of MagicException)(Function() BaseFileFormat.CreateFileFormat("NO SUCH FORMAT"))
    End Sub

End Class
