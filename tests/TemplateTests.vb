Imports System.ComponentModel
Imports System.IO
Imports Xunit
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

''' <summary>
''' Master and common templates: saved as .mmt/.mct through SaveToFile2, loaded back, listed,
''' validated, and a common template's bank fields refreshed from its master on load.
''' </summary>
Public Class TemplateTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named with a GUID in "N" form
    ''' (32 hex digits, no dashes), so runs do not share saved templates; Dispose removes it.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "p001-templates-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so this constructor and Dispose run
    ''' around every test.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_folder)
        ' frmMain hands these folder settings to the master template functions the same way.
        MasterTemplateSharedFunction._masterTemplateViewFolder = _folder
        ' The extension includes its dot, matching the file names the tests build as name &
        ' ".mmt".
        MasterTemplateSharedFunction._masterTemplateFileExtension = ".mmt"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing True deletes the folder recursively, taking every template and source file the
        ' test wrote with it.
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Saves a fixed master with one detail row per given name, in the given order. Every row gets
    ''' Text, length 12, default "9" and mandatory, and the file is named after TemplateName, which
    ''' is how the tests later look the master up.
    ''' </summary>
    Private Function SaveFixedMaster(ByVal name As String, ByVal ParamArray fieldNames() As String) As MasterTemplateFixed
        Dim master As New MasterTemplateFixed
        master.TemplateName = name
        master.Description = "Fixed master"
        master.OutputFormat = "VPS"
        master.CustomerOutputExtension = "txt"
        For Each fieldName As String In fieldNames
            Dim detail As New MasterTemplateFixedDetail
            detail.FieldName = fieldName
            detail.DataType = "Text"
            detail.DataLength = 12
            detail.DefaultValue = "9"
            detail.Mandatory = True
            detail.Detail = "Yes"
            master.MasterTemplateFixedDetailCollection.Add(detail)
        Next
        master.SaveToFile2(Path.Combine(_folder, name & ".mmt"), "")
        Return master
    End Function

    ''' <summary>
    ''' Length 3 and no default differ from SaveFixedMaster's 12 and "9". The refresh test's checks
    ''' on 12 and "9" can therefore only pass if those values came from the master.
    ''' </summary>
    Private Shared Function NewBankField(ByVal name As String) As MapBankField
        Dim field As New MapBankField
        field.BankField = name
        field.DataType = "Text"
        field.DataLength = 3
        field.Detail = "Yes"
        Return field
    End Function

    ''' <summary>
    ''' The preview tests pass an empty value and use only the name, as a source column name.
    ''' </summary>
    Private Shared Function NewSourceField(ByVal name As String, ByVal value As String) As MapSourceField
        Dim field As New MapSourceField
        field.SourceFieldName = name
        field.SourceFieldValue = value
        Return field
    End Function

    ''' <summary>
    ''' Reads a validation message through the IDataErrorInfo indexer, as data binding would; the
    ''' DirectCast throws if the model does not implement that interface.
    ''' </summary>
    Private Shared Function ErrorOf(ByVal model As Object, ByVal propertyName As String) As String
        Return DirectCast(model, IDataErrorInfo)(propertyName)
    End Function

    <Fact>
    Public Sub MasterTemplates_RoundTripAndAreListedAsFixedOrNonFixed()
        SaveFixedMaster("Fixed One", "Amount")

        Dim nonFixed As New MasterTemplateNonFixed
        nonFixed.TemplateName = "Loose One"
        nonFixed.Description = "Non-fixed master"
        nonFixed.OutputFormat = "GCMS Plus"
        nonFixed.CustomerOutputExtension = "csv"
        Dim detail As New MasterTemplateNonFixedDetail
        detail.FieldName = "Beneficiary"
        detail.DataType = "Text"
        detail.DataLength = 35
        detail.Detail = "Yes"
        nonFixed.MasterTemplateNonFixedDetailCollection.Add(detail)
        ' Unlike the fixed master's call, this SaveToFile2 takes only the path.
        nonFixed.SaveToFile2(Path.Combine(_folder, "Loose One.mmt"))

        ' LoadFromFile2 is called on a new instance, and the test uses the object it returns.
        Dim fixedBack As MasterTemplateFixed = New MasterTemplateFixed().LoadFromFile2(Path.Combine(_folder, "Fixed One.mmt"))
        Assert.Equal("Fixed master", fixedBack.Description)
        Assert.Equal("Amount", fixedBack.MasterTemplateFixedDetailCollection(0).FieldName)
        Assert.Equal(12, fixedBack.MasterTemplateFixedDetailCollection(0).DataLength)

        Dim nonFixedBack As MasterTemplateNonFixed = New MasterTemplateNonFixed().LoadFromFile2(Path.Combine(_folder, "Loose One.mmt"))
        Assert.Equal("csv", nonFixedBack.CustomerOutputExtension)
        Assert.Equal("Beneficiary", nonFixedBack.MasterTemplateNonFixedDetailCollection(0).FieldName)

        ' The count is 2 because the folder holds only the two masters saved above.
        Dim listed As MasterTemplateListCollection = MasterTemplateSharedFunction.ListAllMasterTemplateList()
        Assert.Equal(2, listed.Count)
        For Each listItem As MasterTemplateList In listed
            ' The comparison is True only for "Fixed One", so each listed item's IsFixed must
            ' match how it was saved: True for Fixed One, False for Loose One.
            Assert.Equal(listItem.TemplateName = "Fixed One", listItem.IsFixed)
        Next
        Assert.True(MasterTemplateSharedFunction.IsFixedMasterTemplate("Fixed One"))
        Assert.False(MasterTemplateSharedFunction.IsFixedMasterTemplate("Loose One"))
        Assert.Equal("GCMS Plus", MasterTemplateSharedFunction.GetMasterTemplateOutputFormat("Loose One"))
    End Sub

    <Fact>
    Public Sub ExcelTemplate_RoundTripKeepsItsFieldsUnderTheJoinedNames()
        ' Values are set under one property name and read back through ICommonTemplate under
        ' another: OutputTemplate is read as OutputTemplateName, ReferenceField1 as
        ' TransactionReferenceField1, and AdviceRecChar as AdviceRecordChar.
        Dim template As New CommonTemplateExcelDetail
        template.CommonTemplateName = "Payroll"
        ' No master of this name is saved in the folder, yet the load must still succeed and keep
        ' the saved bank field "Amount".
        template.OutputTemplate = "No Such Master"
        template.WorksheetName = "Sheet1$"
        template.ReferenceField1 = "Ref"
        template.IsAdviceRecordAfterChar = True
        template.AdviceRecChar = "40"
        template.MapBankFields.Add(NewBankField("Amount"))
        template.MapSourceFields.Add(NewSourceField("Field1", "100"))
        Dim calc As New CalculatedField
        calc.BankFieldName = "Amount"
        calc.Operand1 = "Field1"
        calc.Operator1 = "+"
        calc.Operand2 = "Field1"
        template.CalculatedFields.Add(calc)
        template.SaveToFile2(Path.Combine(_folder, "Payroll.mct"))

        ' The Excel template is loaded through an instance call, while the Text and Swift
        ' templates below use shared LoadFromFile2.
        Dim loaded As ICommonTemplate = New CommonTemplateExcelDetail().LoadFromFile2(Path.Combine(_folder, "Payroll.mct"))
        Assert.Equal("No Such Master", loaded.OutputTemplateName)
        Assert.Equal("Ref", loaded.TransactionReferenceField1)
        Assert.Equal("40", loaded.AdviceRecordChar)
        Assert.Equal("Sheet1$", DirectCast(loaded, CommonTemplateExcelDetail).WorksheetName)
        Assert.Equal("Amount", loaded.MapBankFields(0).BankField)
        Assert.Equal("Field1", loaded.CalculatedFields(0).Operand2)
        Assert.Equal("+", loaded.CalculatedFields(0).Operator1)
    End Sub

    <Fact>
    Public Sub TextTemplate_RoundTripKeepsItsFields()
        Dim template As New CommonTemplateTextDetail
        template.CommonTemplateName = "Salaries"
        template.OutputTemplateName = "No Such Master"
        ' "Other" as the delimiter makes OtherSeparator carry the real one, here "|".
        template.DelimiterCharacter = "Other"
        template.OtherSeparator = "|"
        template.IsFixedWidthFile = True
        template.SampleRow = "AB;CDE;F"
        ' DuplicateTxnRef2 is read back through the interface as TransactionReferenceField2, and
        ' IsZeroInDate as IsZerosInDate.
        template.DuplicateTxnRef2 = "Field 2"
        template.IsZeroInDate = True
        template.PIndicator = "P"
        template.MapSourceFields.Add(NewSourceField("Field 1", "x"))
        Dim manipulation As New StringManipulation
        manipulation.BankFieldName = "Amount"
        manipulation.FunctionName = "LEFT"
        manipulation.NumberOfCharacters = 2
        template.StringManipulations.Add(manipulation)
        template.SaveToFile2(Path.Combine(_folder, "Salaries.mct"))

        Dim loaded As CommonTemplateTextDetail = CommonTemplateTextDetail.LoadFromFile2(Path.Combine(_folder, "Salaries.mct"))
        ' The shared load also keeps the loaded object in the shared DataContainer. Assert.Same
        ' checks reference identity, so a copy there would fail.
        Assert.Same(loaded, CommonTemplateTextDetail.DataContainer)
        Assert.Equal("Salaries", loaded.CommonTemplateName)
        Assert.Equal("|", loaded.OtherSeparator)
        Assert.True(loaded.IsFixedWidthFile)
        Assert.Equal("AB;CDE;F", loaded.SampleRow)
        Assert.Equal("Field 2", DirectCast(loaded, ICommonTemplate).TransactionReferenceField2)
        Assert.True(DirectCast(loaded, ICommonTemplate).IsZerosInDate)
        Assert.Equal("P", loaded.PIndicator)
        Assert.Equal("x", loaded.MapSourceFields(0).SourceFieldValue)
        Assert.Equal(2, loaded.StringManipulations(0).NumberOfCharacters)
    End Sub

    <Fact>
    Public Sub SwiftTemplate_RoundTripKeepsItsFieldsUnderTheJoinedNames()
        ' The Swift names map too: DuplicateTxnRef1 becomes TransactionReferenceField1,
        ' IsAdviceRecordAfterCharacter becomes IsAdviceRecordAfterChar, and AdviceRecordCharPos
        ' becomes AdviceRecordChar.
        Dim template As New SwiftTemplate
        template.SwiftTemplateName = "MT103"
        template.OutputTemplateName = "No Such Master"
        template.SourceFileName = "in.swift"
        template.DuplicateTxnRef1 = "20-1"
        template.IsAdviceRecordAfterCharacter = True
        template.AdviceRecordCharPos = "35"
        template.SaveToFile2(Path.Combine(_folder, "MT103.mct"))

        Dim loaded As ICommonTemplate = SwiftTemplate.LoadFromFile2(Path.Combine(_folder, "MT103.mct"))
        Assert.Equal("MT103", DirectCast(loaded, SwiftTemplate).SwiftTemplateName)
        Assert.Equal("20-1", loaded.TransactionReferenceField1)
        Assert.True(loaded.IsAdviceRecordAfterChar)
        Assert.Equal("35", loaded.AdviceRecordChar)
    End Sub

    <Fact>
    Public Sub SwiftTemplate_PreviewFiltersAndChecksDuplicatesWhenAMessageLacksTheTag()
        Dim source As String = Path.Combine(_folder, "mt.txt")
        Dim template As New SwiftTemplate
        ' Source fields are named tag-occurrence, so "20-1" is the first :20: of a message and
        ' "21-1" the first :21:.
        template.MapSourceFields.Add(NewSourceField("20-1", ""))
        template.MapSourceFields.Add(NewSourceField("21-1", ""))
        template.DuplicateTxnRef1 = "21-1"
        template.DecimalSeparator = "."
        template.DateType = "YYMMDD"
        ' The second message has no :21:, so its reference is empty.
        File.WriteAllText(source, String.Join(vbCrLf, {":20:A", ":21:11", "-", ":20:B", "-", ":20:C", ":21:12", "-"}) & vbCrLf)
        template.PrepareForPreview("", source)
        ' B still becomes a row, with an empty "21-1".
        Assert.Equal(3, template.SourceData.Rows.Count)

        ' A numeric filter on that tag leaves the message out.
        Dim filter As New RowFilter
        ' Numeric greater than 11 keeps only C (12): A's 11 is not greater, and B's empty value is
        ' dropped.
        filter.FilterField = "21-1" : filter.FilterType = "Numeric" : filter.FilterOperator = ">" : filter.FilterValue = "11"
        template.Filters.Add(filter)
        template.PrepareForPreview("", source)
        ' Single throws unless exactly one row is left, so this also checks that A and B were
        ' removed.
        Assert.Equal("C", template.SourceData.Rows.Cast(Of DataRow).Single()("20-1"))
        ' Without its value the filter is refused, and the thread's culture is left as it was.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        filter.FilterValue = ""
        ' The culture is compared by reference, so the preview must restore the thread's original
        ' culture even when the filter throws.
        Assert.ThrowsAny(Of Exception)(Sub() template.PrepareForPreview("", source))
        Assert.Same(culture, Threading.Thread.CurrentThread.CurrentCulture)
        ' Clearing the filters lets the duplicate check below see all three messages.
        template.Filters.Clear()

        ' A and C now share the reference 11 in "21-1", while B's value is empty, so one duplicate
        ' pair exists.
        File.WriteAllText(source, String.Join(vbCrLf, {":20:A", ":21:11", "-", ":20:B", "-", ":20:C", ":21:11", "-"}) & vbCrLf)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() template.PrepareForPreview("", source))
        Assert.Contains("Reference Field", ex.Message)
    End Sub

    <Fact>
    Public Sub CommonTemplate_BankFieldsAreRefreshedFromItsMasterOnLoad()
        ' Master fields in order: Amount, then Consolidate Field.
        SaveFixedMaster("Fixed Two", "Amount", "Consolidate Field")
        Dim template As New CommonTemplateTextDetail
        template.CommonTemplateName = "Refreshed"
        ' This name links the common template to the master saved just above, which the load
        ' refreshes from.
        template.OutputTemplateName = "Fixed Two"
        template.MapBankFields.Add(NewBankField("Amount"))
        template.SaveToFile2(Path.Combine(_folder, "Refreshed.mct"))

        Dim loaded As CommonTemplateTextDetail = CommonTemplateTextDetail.LoadFromFile2(Path.Combine(_folder, "Refreshed.mct"))
        ' One field short of the master: the missing Consolidate Field is added, then every
        ' bank field takes the master's settings.
        Assert.Equal(2, loaded.MapBankFields.Count)
        ' IndexOf is looked up by field name; the added field lands at position 1, after the saved
        ' Amount.
        Assert.Equal(1, loaded.MapBankFields.IndexOf("Consolidate Field"))
        ' "9", 12 and mandatory all come from the master, replacing NewBankField's length 3.
        Assert.Equal("9", loaded.MapBankFields(0).DefaultValue)
        Assert.Equal(12, loaded.MapBankFields(0).DataLength)
        Assert.True(loaded.MapBankFields(0).Mandatory)
    End Sub

    <Fact>
    Public Sub Rules_RequiredAndPatternAndRenamedPropertiesFail()
        Dim template As New CommonTemplateExcelDetail
        ' A new template has no name, so it is invalid.
        Assert.False(template.IsValid)
        Assert.NotEqual("", ErrorOf(template, "CommonTemplateName"))
        ' The dot makes the name fail the pattern rule, while "Payroll" passes.
        template.CommonTemplateName = "Pay.roll"
        Assert.NotEqual("", ErrorOf(template, "CommonTemplateName"))
        template.CommonTemplateName = "Payroll"
        Assert.Equal("", ErrorOf(template, "CommonTemplateName"))

        ' The advice rule reads its property by name: after-char mode needs a character count.
        template.AdviceRecChar = "40"
        template.IsAdviceRecordAfterChar = True
        template.AdviceRecChar = ""
        Assert.NotEqual("", ErrorOf(template, "AdviceRecChar"))

        Dim text As New CommonTemplateTextDetail
        ' "/" fails the text template's name rule too, and SourceFileName is required but never
        ' set here.
        text.CommonTemplateName = "Bad/Name"
        Assert.NotEqual("", ErrorOf(text, "CommonTemplateName"))
        Assert.NotEqual("", ErrorOf(text, "SourceFileName"))

        Dim manipulation As New StringManipulation
        manipulation.FunctionName = "SUBSTRING"
        ' For SUBSTRING a starting position of 0 is refused.
        manipulation.StartingPosition = 0
        Assert.NotEqual("", ErrorOf(manipulation, "StartingPosition"))

        Dim calc As New CalculatedField
        calc.Operator2 = "-"
        ' This model needs Validate called before its errors are read. With Operator2 set,
        ' Operand3 is required, and Operand1 is required as well.
        calc.Validate()
        Assert.NotEqual("", ErrorOf(calc, "Operand3"))
        Assert.NotEqual("", ErrorOf(calc, "Operand1"))
    End Sub

    <Fact>
    Public Sub TextTemplate_PreviewSplitsDelimitedAndFixedWidthRecords()
        Dim source As String = Path.Combine(_folder, "pay.txt")
        ' Lines: a header, Ann, a quoted name holding a comma, an empty line and a TOTAL line.
        File.WriteAllLines(source, New String() {"Name,Amount,Ref", "Ann,10,R1", "'B,en',20,R2", "", "TOTAL,30,"})

        Dim template As New CommonTemplateTextDetail
        template.DelimiterCharacter = ","
        template.EnclosureCharacter = "Single Quote(')"
        template.IsCarriageReturn = True
        ' Start row 2 skips the header line.
        template.TransactionStartRowNumber = "2"
        For Each name As String In New String() {"Name", "Amount", "Ref"}
            template.MapSourceFields.Add(NewSourceField(name, ""))
        Next
        template.PrepareForPreview("", source, "", 0, 1)
        ' Only Ann and B,en are expected as rows; the empty line and the TOTAL line are not.
        Assert.Equal(2, template.SourceData.Rows.Count)
        ' The single quotes are removed and the comma inside them stays part of the value.
        Assert.Equal("B,en", template.SourceData.Rows(1)("Name"))
        Assert.Equal("R2", template.FilteredSourceData(1)("Ref"))

        File.WriteAllLines(source, New String() {"AB123X", "CD45"})
        template.IsFixedWidthFile = True
        ' The pieces between semicolons give widths 2, 3 and 1. So "AB123X" splits into AB / 123 /
        ' X, and the short "CD45" into CD / 45 / an empty Ref.
        template.SampleRow = "AB;123;X"
        ' This file has no header, so transactions start at row 1.
        template.TransactionStartRowNumber = "1"
        template.PrepareForPreview("", source, "", 0, 0)
        Assert.Equal("123", template.SourceData.Rows(0)("Amount"))
        Assert.Equal("45", template.SourceData.Rows(1)("Amount"))
        Assert.Equal("", template.SourceData.Rows(1)("Ref"))
    End Sub

    <Fact>
    Public Sub TextTemplate_RecordTypesGiveSampleFieldsAndPaymentTables()
        Dim source As String = Path.Combine(_folder, "pwi.txt")
        File.WriteAllLines(source, New String() {"P;Ann;10", "W;5", "I;INV1;7", "P;Ben;20", "I;INV2;8"})

        Dim template As New CommonTemplateTextDetail
        template.SourceFileName = source
        template.DelimiterCharacter = ";"
        template.EnclosureCharacter = "None"
        template.IsCarriageReturn = True
        template.SampleRowNumber = "1"
        template.TransactionStartRowNumber = "1"
        template.PColumn = "1" : template.PIndicator = "P"
        template.WColumn = "1" : template.WIndicator = "W"
        template.IColumn = "1" : template.IIndicator = "I"

        Assert.Equal("P;Ann;10" & vbCrLf & "W;5" & vbCrLf & "I;INV1;7", template.PopulateSampleTransactionSet())

        Dim names As New List(Of String), values As New List(Of String)
        Assert.True(template.SeparateNonFixedWidthFileWithRecordTypes(source, names, values, "iFTS-2 MultiLine"))
        ' Names are type-FieldN per record of the sample set (P 3, W 2, I 3), and values follow
        ' the same order. So values(6) is I-Field2, which is "INV1".
        Assert.Equal(New String() {"P-Field1", "P-Field2", "P-Field3", "W-Field1", "W-Field2", "I-Field1", "I-Field2", "I-Field3"}, names.ToArray())
        Assert.Equal("INV1", values(6))

        template.PrepareForPreview("iFTS-2 MultiLine", source, "", 0, 0)
        ' Two P lines give two payment rows, and the single W line gives one tax row.
        Assert.Equal(2, template._tblPaymentSrc.Rows.Count)
        Assert.Equal(1, template._tblTaxSrc.Rows.Count)
        Assert.Equal("2", template._tblInvoiceSrc.Rows(1)("ID"))
        Assert.Equal("INV2", template._tblInvoiceSrc.Rows(1)("I-Field2"))
    End Sub

End Class
