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
''' DoPreview and GenerateFile, as the conversion screens join them.
''' </summary>
Public Class FileFormatTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "p006-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
        MasterTemplateSharedFunction._masterTemplateViewFolder = _folder
        MasterTemplateSharedFunction._masterTemplateFileExtension = ".mtf"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

#Region "Template builder"

    ''' <summary>
    ''' One bank field of the master template: "Name", "Name:length", with "*" for mandatory,
    ''' "!H" for a header field, "!T" for a trailer field, "!N" for Detail "No" and "=value" for the
    ''' default value (the master template's DataSample takes the same value). Example:
    ''' "Value Date:10*=DD/MM/YYYY". The source table has one column per bank field, same name.
    ''' </summary>
    Private Class Template
        Public Format As String
        Public Fixed As Boolean
        Public Fields As New List(Of String())   ' name, length, mandatory, flags, default
        Public Master As Object
        Public Preview As BaseFileFormat
        Public DataModel As CommonTemplateExcelDetail
    End Class

    Private Function Build(ByVal format As String, ByVal fixed As Boolean, ByVal fields As String) As Template
        Dim t As New Template With {.Format = format, .Fixed = fixed}
        For Each spec As String In fields.Split("|"c)
            Dim defaultValue As String = ""
            If spec.Contains("=") Then defaultValue = spec.Substring(spec.IndexOf("="c) + 1) : spec = spec.Substring(0, spec.IndexOf("="c))
            Dim flags As String = ""
            If spec.Contains("!") Then flags = spec.Substring(spec.IndexOf("!"c) + 1) : spec = spec.Substring(0, spec.IndexOf("!"c))
            Dim mandatory As Boolean = spec.EndsWith("*")
            spec = spec.TrimEnd("*"c)
            Dim length As String = "35"
            If spec.Contains(":") Then length = spec.Substring(spec.LastIndexOf(":"c) + 1) : spec = spec.Substring(0, spec.LastIndexOf(":"c))
            t.Fields.Add(New String() {spec, length, mandatory.ToString, flags, defaultValue})
        Next
        Return t
    End Function

    ''' <summary>
    ''' Saves the master template, maps every bank field to its own source column, fills the
    ''' source table with rows (values in field order, "|"-separated) and runs DoPreview.
    ''' </summary>
    Private Function RunPreview(ByVal t As Template, ByVal ParamArray rows() As String) As BaseFileFormat
        Dim name As String = t.Format.Replace(" ", "") & "Test"
        If t.Fixed Then
            Dim master As New MasterTemplateFixed With {.TemplateName = name, .OutputFormat = t.Format, .TemplateStatus = True}
            Dim position As Integer = 1
            For Each f As String() In t.Fields
                master.MasterTemplateFixedDetailCollection.Add(New MasterTemplateFixedDetail With { _
                    .Position = position, .FieldName = f(0), .DataType = "Text", .DataLength = CInt(f(1)), .Mandatory = CBool(f(2)), _
                    .DefaultValue = f(4), .DataSample = f(4), .Header = f(3).Contains("H"), .Trailer = f(3).Contains("T"), _
                    .Detail = IIf(f(3).Contains("N"), "No", "Yes"), .IncludeDecimal = "No", .DecimalSeparator = "", .MapSeparator = ""})
                position += CInt(f(1))
            Next
            master.SaveToFile2(Path.Combine(_folder, name & ".mtf"), "")
            t.Master = master
        Else
            Dim master As New MasterTemplateNonFixed With {.TemplateName = name, .OutputFormat = t.Format, .TemplateStatus = True, .EnclosureCharacter = ""}
            Dim position As Integer = 1
            For Each f As String() In t.Fields
                master.MasterTemplateNonFixedDetailCollection.Add(New MasterTemplateNonFixedDetail With { _
                    .Position = position, .FieldName = f(0), .DataType = "Text", .DataLength = CInt(f(1)), .Mandatory = CBool(f(2)), _
                    .DefaultValue = f(4), .DataSample = f(4), .Header = f(3).Contains("H"), .Trailer = f(3).Contains("T"), _
                    .Detail = IIf(f(3).Contains("N"), "No", "Yes"), .MapSeparator = ""})
                position += 1
            Next
            master.SaveToFile2(Path.Combine(_folder, name & ".mtf"))
            t.Master = master
        End If

        Dim model As New CommonTemplateExcelDetail
        model.OutputTemplateName = t.Format
        Dim source As New DataTable("SourceData")
        For Each f As String() In t.Fields
            source.Columns.Add(f(0), GetType(String))
            Dim bankField As New MapBankField With {.BankField = f(0), .DataLength = CInt(f(1)), .Mandatory = CBool(f(2)), _
                                                    .DefaultValue = f(4), .BankSampleValue = f(4), .MapSeparator = ""}
            bankField.MappedSourceFields.Add(New MapSourceField With {.SourceFieldName = f(0)})
            model.MapBankFields.Add(bankField)
        Next
        For Each row As String In rows
            source.Rows.Add(row.Split("|"c))
        Next
        ' The source table stands where PrepareForPreview leaves the rows it read from the file.
        GetType(CommonTemplateExcelDetail).GetField("_SourceData", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(model, source)
        GetType(CommonTemplateExcelDetail).GetField("_FilteredSourceData", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(model, source.DefaultView)
        t.DataModel = model

        Dim list As New MasterTemplateList With {.TemplateName = name, .OutputFormat = t.Format, .IsFixed = t.Fixed}
        t.Preview = BaseFileFormat.CreateFileFormat(t.Format)
        t.Preview.DoPreview(model, list, "")
        Return t.Preview
    End Function

    ''' <summary>Runs GenerateFile into the temporary folder and returns the lines written.</summary>
    Private Function Generate(ByVal t As Template) As String()
        Dim output As String = Path.Combine(_folder, "output.txt")
        Assert.True(t.Preview.GenerateFile("tester", "source.xls", output, t.Master))
        Return File.ReadAllLines(output)
    End Function

    Private Shared Function Errors(ByVal preview As BaseFileFormat) As String
        Dim text As String = ""
        For Each e As FileFormatError In preview.ValidationErrors
            text &= e.ColumnName & ": " & e.Description & vbLf
        Next
        Return text
    End Function

#End Region

    Private Const GCMSFields As String = "Settlement Account No:20*|Value Date:10*=DD/MM/YYYY|Customer Reference:16|Sector Selection:15*|Currency:3*|Remittance Amount:15*|Exchange Method:3|Contract Number:16|Intermediary Bank/Branch:35|Intermediary Bank Master Code:11|Beneficiary Bank:35|Beneficiary Bank Master Code:11|Beneficiary A/C No:34*|Beneficiary Name:35*|Message To Beneficiary:35|Purpose of Remittance:35|Information To Remitting Bank:35|Bank Charges:3|Charges Account Number:20|Consolidate Field:35"

    <Fact>
    Public Sub GCMS_PreviewAndGenerateFile_WritesOneCommaSeparatedLinePerRow()
        Dim t As Template = Build("GCMS", False, GCMSFields)
        Dim preview As BaseFileFormat = RunPreview(t, "1234567890|" & Today.ToString("dd/MM/yyyy") & "|REF1|Domestic|USD|150.5|SPOT||||BANK A||9876543210|JOHN DOE|THANKS|||OUR|||")
        Assert.Equal("", Errors(preview))
        Dim lines As String() = Generate(t)
        Assert.Equal(1, lines.Length)
        Assert.Equal("1234567890," & Today.ToString("dd/MM/yyyy") & ",REF1,Domestic,USD,150.50,SPOT,,,,BANK A,,9876543210,JOHN DOE,THANKS,,,OUR,", lines(0))
    End Sub

    <Fact>
    Public Sub CreateFileFormat_UnknownName_Fails()
        Assert.Throws(Of MagicException)(Function() BaseFileFormat.CreateFileFormat("NO SUCH FORMAT"))
    End Sub

End Class
