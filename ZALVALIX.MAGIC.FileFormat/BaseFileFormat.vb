' Converts customer source data into bank output formats through a pipeline that the format
' subclasses share. DoPreview copies the field mapping and master template settings into
' TblBankFields and into the columns of _PreviewTable. It reads one preview row per source row,
' then applies translation, lookup, calculation and string settings before calling the format's
' own hooks for output, header, trailer and validation. DoConvert reruns the output and validation
' steps on the _PreviewTable that DoPreview left, so the same instance must be previewed first.
' Results collect in _ValidationErrors and _ErrorAtMandatoryField, while CreateFileFormat and
' GetEditableFields pick a subclass by its OutputFormatString.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Public MustInherit Class BaseFileFormat

    ''' <summary>
    ''' Gives the message texts looked up by code, such as E00000050, from the Common resources; the
    ''' texts are used as String.Format patterns, with field names and record numbers as arguments.
    ''' </summary>
    Public Shared MsgReader As New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", _
                              GetType(ZALVALIXExceptionManager).Assembly)

    Public Shared GnuPG_Home As String
    Public Shared GnuPG147 As String
    Public Shared GnuPG147_PubKey As String
    Public Shared GIROENGnu147 As String
    Public Shared GIRONormPubKey As String
    Public Shared GIROConfPubKey As String
    ''' <summary>
    ''' Set through IsConsolidated; DoConvert resets _consolidatedRecordCount only when this is
    ''' False.
    ''' </summary>
    Protected _isConsolidated As Boolean
    Protected _paymentOption As String
    Protected _isPositivePaymentOption As Boolean
    Protected _isNegativePaymentOption As Boolean
    Protected _isQuickConversion As Boolean
    Protected _isCheckedSumAmount As Boolean
    Protected _sourceFormat As String
    Protected _masterTemplateName As String
    Protected _commonTemplateName As String
    Protected _definitionFile As String
    Protected _sourceFileName As String
    Protected _worksheetName As String
    Protected _EliminatedChar As String
    Protected _valueDate As Date
    Protected _useValueDate As Boolean
    Protected _transactionEndRow As Integer
    Protected _removeRowsFromEnd As Integer
    ''' <summary>
    ''' Stored by DoPreview and used by GetLookupValue and GetLookupValueGCPVietnam for every lookup
    ''' query; DoConvert leaves it as the last preview set it.
    ''' </summary>
    Private dbConnectionString As String
    ''' <summary>
    ''' Source rows in the data model's filtered order; ApplyLookup and ApplyCalculation index it by
    ''' the same position as the matching _PreviewTable row.
    ''' </summary>
    Protected _SourceData As DataView
    ''' <summary>
    ''' Supplies the mapping, translator, lookup, calculation, string manipulation and editable
    ''' settings that the preview steps read.
    ''' </summary>
    Protected _DataModel As ICommonTemplate
    Protected _MasterTemplateList As MasterTemplateList
    Protected _Header As String
    Protected _Trailer As String
    ''' <summary>
    ''' Holds one string column per TblBankFields key; DoPreview builds it, and DoConvert and
    ''' TrimData change it in place.
    ''' </summary>
    Protected _PreviewTable As DataTable
    Protected _consolidatedDataView As DataView
    Protected _consolidatedData As DataTable

    ''' <summary>
    ''' Cleared at the start of DoPreview, DoConvert and TrimData; ValidateDataLength,
    ''' ValidateMandatoryFields, Validate and AddValidationError append to it.
    ''' </summary>
    Protected _ValidationErrors As FileFormatErrorCollection = New FileFormatErrorCollection
    ''' <summary>
    ''' Set True by mandatory-field errors, by length errors on fields that are not auto-trimmable,
    ''' and by AddValidationError when asked; only DoConvert resets it, so DoPreview and TrimData
    ''' keep any earlier True.
    ''' </summary>
    Protected _ErrorAtMandatoryField As Boolean

    ''' <summary>
    ''' Preview row count; DoPreview takes it before GenerateOutputFormat and DoConvert takes it
    ''' after all output and validation steps.
    ''' </summary>
    Protected _totalRecordCount As Integer
    Protected _consolidatedRecordCount As Integer

    ' Amount decimal length per currency
    Protected TblDecimalLengthForCurrency As New Generic.Dictionary(Of String, Integer)

    Protected _autoGenerateTaxNo As Boolean
    Protected _w1Exist As Boolean
    Protected _w2Exist As Boolean
    Protected _w3Exist As Boolean
    Protected _w1TaxExist As Boolean
    Protected _w2TaxExist As Boolean
    Protected _w3TaxExist As Boolean

    Protected _consolidatedInvoiceData As DataTable
    Protected _groupbyFieldList As String
    Protected _PreviewTable_Original As DataTable
    ''' <summary>
    ''' Keyed by bank field name, holding copies of the data model's MapBankField entries with
    ''' master template settings laid over them. CopyMapping rebuilds it on every preview, and its
    ''' keys match the preview column names, which each per-field loop here relies on. The 25 is
    ''' only the initial capacity.
    ''' </summary>
    Public TblBankFields As New Generic.Dictionary(Of String, MapBankField)(25)

    ''' <summary>
    ''' Each of these is replaced by a space in the SWIFT cleaning helpers and flagged by the
    ''' checking helpers; the set includes &amp; and @, so helpers that spell those out must do so
    ''' before this set is applied.
    ''' </summary>
    Friend Shared NonSWIFTCharacters As Char() = {"!"c, """"c, "#"c, "$"c, "%"c, "&"c, "*"c, ";"c, _
                                                  "<"c, "="c, ">"c, "@"c, "["c, "\"c, "]"c, "^"c, _
                                                  "_"c, "`"c, "{"c, "|"c, "}"c, "~"c, ChrW(127)}
    ''' <summary>
    ''' Positions at which RemoveNonSWIFTCharacters and RemoveHyphenColon turn a hyphen or colon
    ''' into a space; positions at or past the end of the value are skipped.
    ''' </summary>
    Friend Shared ReplaceCharLocs() As Integer = {0, 35, 70, 105}

    ''' <summary>
    ''' Protected, so instances come from subclasses, for example through CreateFileFormat.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Each format supplies its own grouping; ValidateGroupByAndReferenceFields is available to
    ''' check the group-by and reference lists against the fields the format allows.
    ''' </summary>
    Public MustOverride Sub GenerateConsolidatedData(ByVal _groupByFields As List(Of String), ByVal _referenceFields As List(Of String), ByVal _appendText As List(Of String))

    Public Property SourceFormat() As String
        Get
            Return _sourceFormat
        End Get
        Set(ByVal Value As String)
            _sourceFormat = Value
        End Set
    End Property

    Public Property CommonTemplateName() As String
        Get
            Return _commonTemplateName
        End Get
        Set(ByVal Value As String)
            _commonTemplateName = Value
        End Set
    End Property

    Public Property MasterTemplateName() As String
        Get
            Return _masterTemplateName
        End Get
        Set(ByVal Value As String)
            _masterTemplateName = Value
        End Set
    End Property

    Public Property SourceFileName() As String
        Get
            Return _sourceFileName
        End Get
        Set(ByVal Value As String)
            _sourceFileName = Value
        End Set
    End Property

    Public Property WorksheetName() As String
        Get
            Return _worksheetName
        End Get
        Set(ByVal Value As String)
            _worksheetName = Value
        End Set
    End Property

    Private _intermediaryFileName As String
    Public Property IntermediaryFileName() As String
        Get
            Return _intermediaryFileName
        End Get
        Set(ByVal Value As String)
            _intermediaryFileName = Value
        End Set
    End Property

    Public Property TransactionEndRow() As Integer
        Get
            Return _transactionEndRow
        End Get
        Set(ByVal Value As Integer)
            _transactionEndRow = Value
        End Set
    End Property

    Public Property RemoveRowsFromEnd() As Integer
        Get
            Return _removeRowsFromEnd
        End Get
        Set(ByVal Value As Integer)
            _removeRowsFromEnd = Value
        End Set
    End Property

    Public Property EliminatedCharacter() As String
        Get
            Return _EliminatedChar
        End Get
        Set(ByVal Value As String)
            _EliminatedChar = Value
        End Set
    End Property

    Private _saveLocation As String
    Public Property SaveLocation() As String
        Get
            Return _saveLocation
        End Get
        Set(ByVal Value As String)
            _saveLocation = Value
        End Set
    End Property

    Private _outputFileName As String
    Public Property OutputFileName() As String
        Get
            Return _outputFileName
        End Get
        Set(ByVal Value As String)
            _outputFileName = Value
        End Set
    End Property

    Public Property UseValueDate() As Boolean
        Get
            Return _useValueDate
        End Get
        Set(ByVal Value As Boolean)
            _useValueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Checked against today by ValidateBeforeConversion and applied through ApplyValueDate only
    ''' when UseValueDate is True.
    ''' </summary>
    Public Property ValueDate() As Date
        Get
            Return _valueDate
        End Get
        Set(ByVal Value As Date)
            _valueDate = Value
        End Set
    End Property

    Public Property DefinitionFile() As String
        Get
            Return _definitionFile
        End Get
        Set(ByVal Value As String)
            _definitionFile = Value
        End Set
    End Property

    Public Property IsConsolidated() As Boolean
        Get
            Return _isConsolidated
        End Get
        Set(ByVal Value As Boolean)
            _isConsolidated = Value
        End Set
    End Property

    Public Property PaymentOption() As String
        Get
            Return _paymentOption
        End Get
        Set(ByVal Value As String)
            _paymentOption = Value
        End Set
    End Property

    Public Property IsPositivePaymentOption() As Boolean
        Get
            Return _isPositivePaymentOption
        End Get
        Set(ByVal Value As Boolean)
            _isPositivePaymentOption = Value
        End Set
    End Property

    Public Property IsNegativePaymentOption() As Boolean
        Get
            Return _isNegativePaymentOption
        End Get
        Set(ByVal Value As Boolean)
            _isNegativePaymentOption = Value
        End Set
    End Property

    Public Property IsCheckedSumAmount() As Boolean
        Get
            Return _isCheckedSumAmount
        End Get
        Set(ByVal Value As Boolean)
            _isCheckedSumAmount = Value
        End Set
    End Property

    Public Property PreviewDataTable() As DataTable
        Get
            Return _PreviewTable
        End Get
        Set(ByVal Value As DataTable)
            _PreviewTable = Value
        End Set
    End Property

    Public Property PreviewDataTable_Original() As DataTable
        Get
            Return _PreviewTable_Original
        End Get
        Set(ByVal value As DataTable)
            _PreviewTable_Original = value
        End Set
    End Property

    Public ReadOnly Property ConsolidatedData() As DataTable
        Get
            Return _consolidatedData
        End Get
    End Property

    Public ReadOnly Property Header() As String
        Get
            Return _Header
        End Get
    End Property

    Public ReadOnly Property Trailer() As String
        Get
            Return _Trailer
        End Get
    End Property

    ''' <summary>
    ''' Counts each entry in _ValidationErrors, so it includes errors from subclass Validate
    ''' overrides and AddValidationError as well as the common checks.
    ''' </summary>
    Public ReadOnly Property TotalErrors() As Integer
        Get
            Return _ValidationErrors.Count
        End Get
    End Property

    Public ReadOnly Property TotalRecords() As Integer
        Get
            Return _totalRecordCount
        End Get
    End Property

    Public ReadOnly Property ConsolidatedRecords() As Integer
        Get
            Return _consolidatedRecordCount
        End Get
    End Property

    Public Property IsErrorWithMandatoryFields() As Boolean
        Get
            Return _ErrorAtMandatoryField
        End Get
        Set(ByVal Value As Boolean)
            _ErrorAtMandatoryField = Value
        End Set
    End Property

    Public ReadOnly Property ValidationErrors() As FileFormatErrorCollection
        Get
            Return _ValidationErrors
        End Get
    End Property

    ''' <summary>
    ''' Goes through the overridable ValidGroupByFields, so a subclass can narrow the allowed
    ''' grouping fields without changing callers.
    ''' </summary>
    Public ReadOnly Property GroupByFields() As String()
        Get
            Return ValidGroupByFields
        End Get
    End Property

    Public ReadOnly Property ReferenceFields() As String()
        Get
            Return ValidReferenceFields
        End Get
    End Property


    Public Property AutoGenerateTaxNo() As Boolean
        Get
            Return _autoGenerateTaxNo
        End Get
        Set(ByVal Value As Boolean)
            _autoGenerateTaxNo = Value
        End Set
    End Property


    Public Property W1Exist() As Boolean
        Get
            Return _w1Exist
        End Get
        Set(ByVal Value As Boolean)
            _w1Exist = Value
        End Set
    End Property

    Public Property W2Exist() As Boolean
        Get
            Return _w2Exist
        End Get
        Set(ByVal Value As Boolean)
            _w2Exist = Value
        End Set
    End Property

    Public Property W3Exist() As Boolean
        Get
            Return _w3Exist
        End Get
        Set(ByVal Value As Boolean)
            _w3Exist = Value
        End Set
    End Property

    Public Property W1TaxExist() As Boolean
        Get
            Return _w1TaxExist
        End Get
        Set(ByVal Value As Boolean)
            _w1TaxExist = Value
        End Set
    End Property

    Public Property W2TaxExist() As Boolean
        Get
            Return _w2TaxExist
        End Get
        Set(ByVal Value As Boolean)
            _w2TaxExist = Value
        End Set
    End Property

    Public Property W3TaxExist() As Boolean
        Get
            Return _w3TaxExist
        End Get
        Set(ByVal Value As Boolean)
            _w3TaxExist = Value
        End Set
    End Property

    Public Property groupbyFieldList() As String
        Get
            Return _groupbyFieldList
        End Get
        Set(ByVal value As String)
            _groupbyFieldList = value

        End Set
    End Property

    ''' <summary>
    ''' Does nothing here; DoPreview calls it only when UseValueDate is True, after sector selection
    ''' and before the record count is taken.
    ''' </summary>
    Protected Overridable Sub ApplyValueDate()
    End Sub

    ''' <summary>
    ''' Hook called by DoPreview and DoConvert after eliminated characters are removed and before
    ''' the header and trailer are built.
    ''' </summary>
    Protected Overridable Sub FormatOutput()
    End Sub

    ''' <summary>
    ''' Names the preview column holding the amount; WriteActivityLog sums it and ValidateDataLength
    ''' gives it its own mandatory-flag rule.
    ''' </summary>
    Protected MustOverride ReadOnly Property AmountFieldName() As String

    ''' <summary>
    ''' Compared with format strings in WriteActivityLog, ValidateMandatoryFields and
    ''' ValidateDataLength, and shown in the group-by and reference error messages.
    ''' </summary>
    Protected MustOverride ReadOnly Property FileFormatName() As String

    ''' <summary>
    ''' By default every bank field name, copied from the TblBankFields keys in the dictionary's
    ''' enumeration order; it is empty until CopyMapping has filled the table.
    ''' </summary>
    Protected Overridable ReadOnly Property ValidGroupByFields() As String()
        Get
            Dim _strFields(TblBankFields.Keys.Count - 1) As String
            TblBankFields.Keys.CopyTo(_strFields, 0)
            Return _strFields
        End Get
    End Property

    ''' <summary>
    ''' By default the same list as ValidGroupByFields, so overriding only the group-by list also
    ''' changes the reference list.
    ''' </summary>
    Protected Overridable ReadOnly Property ValidReferenceFields() As String()
        Get
            Return ValidGroupByFields
        End Get
    End Property

    Public MustOverride Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _masterTemplate As Object) As Boolean

    ''' <summary>
    ''' Turns the prepared preview rows into the format's output rows; DoPreview throws when
    ''' _PreviewTable has no rows after it returns.
    ''' </summary>
    Protected MustOverride Sub GenerateOutputFormat()

    ''' <summary>
    ''' Runs the full preview in a fixed order. Mapping and template settings come first, then the
    ''' source rows, then the customer settings, then the format's output hooks, then validation.
    ''' Each step reads what the one before it wrote, so reordering them changes the result.
    ''' </summary>
    Public Sub DoPreview(ByRef ObjDataModel As ICommonTemplate, ByRef ObjMasterTemplateList As MasterTemplateList, ByVal dbConnectionString As String)

        ' Keeps the data model's two unit flags opposite: cents on means dollars off, and the
        ' reverse.
        If ObjDataModel.IsAmountInCents = True Then
            ObjDataModel.IsAmountInDollars = False
        Else
            ObjDataModel.IsAmountInDollars = True
        End If

        ' The parameter has the same name as the field, so Me. is needed to store it for the
        ' lookup queries.
        Me.dbConnectionString = dbConnectionString

        _SourceData = ObjDataModel.FilteredSourceData
        _DataModel = ObjDataModel
        _MasterTemplateList = ObjMasterTemplateList
        ' A new table on each preview drops columns from any earlier preview on this instance
        ' before CopyMapping adds the current mapping's columns.
        _PreviewTable = New DataTable("PreviewData")
        _ValidationErrors.Clear()

        ' Must precede ReadAllSourceData, which writes each row by the TblBankFields keys that
        ' CopyMapping adds as columns; PopulateDecimalLengthForCurrency also reads the Currency
        ' entry that CopyMapping fills.
        CopyMapping()

        PopulateDecimalLengthForCurrency()
        ReadAllSourceData()
        ' An empty source stops the preview before any setting is applied.
        If (_PreviewTable.Rows.Count = 0) Then
            Throw New MagicException("There is no Source data for preview.")
        End If
        ' Clears DBNull cells so that translation and string settings can compare and cut the
        ' text.
        TranslateDBNullToEmptyString()
        ApplyTranslation()
        ' A contains test, so any output template name with "MTS" in it sets the W flags here.
        If (ObjDataModel.OutputTemplateName.Contains("MTS")) Then
            ChekWValuesExist()
        End If
        ' Lookup and calculation read raw source values by row position and run after translation,
        ' so they overwrite any translated value in the fields they target.
        ApplyLookup()
        ApplyCalculation()

        ' SWIFT character replacement is skipped for GCMS Plus output; for other formats it goes
        ' to the ReplaceSWIFTCharacters override, which does nothing in this class.
        If Not (_MasterTemplateList.OutputFormat.Equals(GCMSPlusFormat.OutputFormatString)) Then
            ReplaceSWIFTCharacters()
        End If

        ' String settings run after lookup and calculation, so they also cut those results.
        ApplyStringManipulation()

        BeneAddressStringManipulation()

        TranslateDBNullToEmptyString()

        ' A FixNumericData result of -1 ends the preview quietly after the string steps, with no
        ' output, counts, header, trailer or validation; the base version always returns 0.
        If Not (FixNumericData() = -1) Then

            GenerateSectorSelection()

            If UseValueDate = True Then
                ApplyValueDate()
            End If

            ' Counted before GenerateOutputFormat, which may change the number of rows; the
            ' consolidated count starts at zero for each preview.
            _totalRecordCount = _PreviewTable.Rows.Count
            _consolidatedRecordCount = 0

            GenerateOutputFormat()

            If (_PreviewTable.Rows.Count = 0) Then
                Throw New MagicException("There is no converted data for Preview.")
            End If
            TranslateDBNullToEmptyString()
            ' Empty or Nothing skips removal, since String.Replace rejects an empty search string.
            If Not (_EliminatedChar = String.Empty) Then
                RemoveEliminatedCharacter()
            End If
            FormatOutput()

            GenerateHeader()

            GenerateTrailer()
            ' Length errors are added before mandatory errors and the format's own checks, and
            ' that order shows in _ValidationErrors.
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()

            ' The limit is 0 unless the mapping has a "File Splitting Record Limit" field; a
            ' numeric sample value wins over a numeric default. For example, sample "500" gives
            ' 500; sample "" with default "200" gives 200; sample "abc" with default "" leaves 0.
            OutputFileSplittingRecordLimit = 0
            If _DataModel.MapBankFields.IndexOf("File Splitting Record Limit") > -1 Then
                Dim mapBankField As MapBankField = _DataModel.MapBankFields(_DataModel.MapBankFields.IndexOf("File Splitting Record Limit"))
                If mapBankField.BankSampleValue <> "" AndAlso IsNumeric(mapBankField.BankSampleValue) Then
                    OutputFileSplittingRecordLimit = CType(mapBankField.BankSampleValue, Integer)
                ElseIf mapBankField.DefaultValue <> "" AndAlso IsNumeric(mapBankField.DefaultValue) Then
                    OutputFileSplittingRecordLimit = CType(mapBankField.DefaultValue, Integer)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reruns output generation on the existing _PreviewTable without reading the source again, so
    ''' changes made to preview rows after DoPreview reach the output. TblBankFields, the decimal
    ''' table and the connection string stay as the last DoPreview left them.
    ''' </summary>
    Public Sub DoConvert(ByRef ObjDataModel As ICommonTemplate, ByRef ObjMasterTemplateList As MasterTemplateList)

        If ObjDataModel.IsAmountInCents = True Then
            ObjDataModel.IsAmountInDollars = False
        Else
            ObjDataModel.IsAmountInDollars = True
        End If

        _DataModel = ObjDataModel
        _MasterTemplateList = ObjMasterTemplateList
        ' Both validation results start fresh for this run.
        _ErrorAtMandatoryField = False
        _ValidationErrors.Clear()
        TranslateDBNullToEmptyString()
        GenerateSectorSelection()
        ' Calls GenerateOutputFormat1, not the GenerateOutputFormat used by the preview; the base
        ' version does nothing.
        GenerateOutputFormat1()

        TranslateDBNullToEmptyString()

        If Not (_EliminatedChar = String.Empty) Then
            RemoveEliminatedCharacter()
        End If

        FormatOutput()

        GenerateHeader()

        GenerateTrailer()

        ValidateDataLength()

        ValidateMandatoryFields()

        ' An exact match on "MTS" here, while DoPreview uses a contains test.
        If ObjDataModel.OutputTemplateName.Equals("MTS") Then
            ChekWValuesExist()
        End If

        Validate()

        ' Runs after every other check, so it sees the full error list.
        ConversionValidation()

        ' When consolidated, the consolidated count already held is kept.
        _totalRecordCount = _PreviewTable.Rows.Count
        If _isConsolidated = False Then
            _consolidatedRecordCount = 0
        End If

    End Sub

    Protected Overridable Sub GenerateOutputFormat1()
        'To be overridden
    End Sub

    ''' <summary>
    ''' The base versions of these hooks do nothing, so formats without a header, trailer or extra
    ''' conversion check need not override them.
    ''' </summary>
    Protected Overridable Sub GenerateHeader()
        'To be overridden
    End Sub

    Protected Overridable Sub GenerateTrailer()
        'To be overridden
    End Sub

    Protected Overridable Sub ConversionValidation()
        'To be overridden
    End Sub

    ''' <summary>
    ''' WriteAllText creates or overwrites the file. The function returns True when the file exists
    ''' afterward and the default False otherwise; write failures throw from WriteAllText rather
    ''' than returning False.
    ''' </summary>
    Public Function SaveTextToFile(ByRef strData As String, ByVal fileName As String) As Boolean
        System.IO.File.WriteAllText(fileName, strData)
        If System.IO.File.Exists(fileName) = True Then
            SaveTextToFile = True
        End If
    End Function

    ''' <summary>
    ''' Cuts each auto-trimmable field to its template DataLength in every preview row, then
    ''' rebuilds the validation list. For example, DataLength 10 turns "ABCDEFGHIJKL" into
    ''' "ABCDEFGHIJ". Each name in AutoTrimmableFields must be a preview column and a TblBankFields
    ''' key with a DataLength value; otherwise a MagicException is thrown.
    ''' </summary>
    Public Overridable Sub TrimData()

        Try
            For Each DTRow As DataRow In _PreviewTable.Rows

                For Each _autoTrimField As String In Me.AutoTrimmableFields

                    If DTRow.Item(_autoTrimField).ToString.Length > Me.TblBankFields.Item(_autoTrimField).DataLength.Value Then
                        DTRow.Item(_autoTrimField) = DTRow.Item(_autoTrimField).ToString.Substring(0, Me.TblBankFields.Item(_autoTrimField).DataLength.Value)
                    End If

                Next
            Next

        Catch ex As Exception
            Throw New MagicException("Error while Trimming Trimmable Fields: " & ex.Message.ToString)
        End Try

        ' Clearing first keeps length errors that trimming removed from lingering, but
        ' _ErrorAtMandatoryField is not reset, so an earlier True stays.
        _ValidationErrors.Clear()

        ValidateDataLength()

        ValidateMandatoryFields()

        Validate()
    End Sub

    ''' <summary>
    ''' Logs the conversion with the row count and, when a Currency field is mapped, the amount
    ''' total per listed currency; Carrot customer data and mappings without a Currency field log
    ''' the count only.
    ''' </summary>
    Public Sub WriteActivityLog(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String)
        Try

            Dim _SortedCurrencyAmount As New SortedList(Of String, Decimal)
            Dim _currencyCodeList As New List(Of String)
            If (Me.FileFormatName.Equals(CarrotCustomerDataFormat.OutputFormatString, StringComparison.InvariantCultureIgnoreCase)) Then
                Log_ConvertSourceFile(_userName, _sourceFile, _outputFile, _PreviewTable.Rows.Count, Nothing)
            ElseIf TblBankFields.ContainsKey("Currency") Then
                ' Each comma-separated entry, exactly as written, becomes a key and a filter
                ' value; a repeated entry makes SortedList.Add throw, which comes out as the
                ' wrapped error.
                _currencyCodeList.AddRange(TblBankFields("Currency").DefaultValue.Split(","c))
                For Each eachCurrCode As String In _currencyCodeList
                    _SortedCurrencyAmount.Add(eachCurrCode, 0)
                Next
                Dim _dvPreview As DataView = _PreviewTable.DefaultView
                Dim _tempAmount As Decimal
                For Each eachCurrCode As String In _currencyCodeList
                    _tempAmount = 0
                    ' Single quotes are doubled so that a code containing one still compares as
                    ' text in the filter; the filter stays on the table's DefaultView after the
                    ' method returns.
                    _dvPreview.RowFilter = "Currency='" & eachCurrCode.Replace("'", "''") & "'"
                    If _dvPreview.Count > 0 Then
                        For Each _row As DataRowView In _dvPreview
                            ' Sums the amount column of the matching rows, for example USD rows of
                            ' 10 and 5.5 giving 15.5; a currency with no rows keeps 0, and a
                            ' non-numeric amount throws.
                            _tempAmount = _tempAmount + Convert.ToDecimal(_row.Item(AmountFieldName).ToString)
                            _SortedCurrencyAmount.Item(eachCurrCode) = _tempAmount
                        Next
                    End If
                Next

                Log_ConvertSourceFile(_userName, _sourceFile, _outputFile, _PreviewTable.Rows.Count, _SortedCurrencyAmount)
            Else
                Log_ConvertSourceFile(_userName, _sourceFile, _outputFile, _PreviewTable.Rows.Count, Nothing)
            End If
        Catch ex As Exception
            Throw New Exception("Error writing to Activity Log(WriteActivityLog) : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the settings in a fixed order and throws on the first failure. The order is common
    ''' template name, source file, value date, save location, then the settings of the source
    ''' format.
    ''' </summary>
    Public Sub ValidateBeforeConversion()
        Try
            If IsNothingOrEmptyString(CommonTemplateName) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E00000050"), "Common Template Name"))
            Else
                If IsNothingOrEmptyString(SourceFileName) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E00000050"), "Source File Name"))
                Else

                    If UseValueDate = True Then
                        If IsDate(ValueDate) Then
                            ' Only dates before today fail; today itself passes.
                            If ValueDate < Date.Today Then
                                Throw New MagicException(String.Format(MsgReader.GetString("E03000010"), "Value Date"))
                            End If
                        Else
                            Throw New MagicException(String.Format(MsgReader.GetString("E03000010"), "Value Date"))
                        End If
                    End If
                    If IsNothingOrEmptyString(SaveLocation) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E00000050"), "Save Location"))
                    Else

                        ' ToUpper makes the format name case-insensitive; SWIFT and unlisted
                        ' formats need no further settings, and a Nothing SourceFormat throws and
                        ' comes out as the general error.
                        Select Case SourceFormat.ToUpper()
                            Case "TXT"
                                If Not IsNumeric(RemoveRowsFromEnd) Then
                                    Throw New MagicException("Please enter a valid Transaction End Row")
                                Else
                                    ' Zero is allowed; only negative counts are rejected.
                                    If RemoveRowsFromEnd < 0 Then
                                        Throw New MagicException(String.Format(MsgReader.GetString("E00000050"), "Remove Rows from End"))
                                    End If
                                End If

                            Case "EXCEL"
                                If IsNothingOrEmptyString(WorksheetName) Then
                                    Throw New MagicException(String.Format(MsgReader.GetString("E00000050"), "Worksheet Name"))
                                Else
                                    If Not IsNumeric(TransactionEndRow) Then
                                        Throw New MagicException("Please enter a valid Transaction End Row")
                                    Else
                                        If TransactionEndRow < 0 Then
                                            Throw New MagicException(String.Format(MsgReader.GetString("E00000050"), "Transaction ends at Row"))
                                        End If
                                    End If
                                End If

                            Case "SWIFT"
                        End Select
                    End If
                End If
            End If
        Catch exMagic As MagicException
            ' MagicException messages pass up unchanged, while other exceptions get the
            ' method-name prefix.
            Throw New MagicException(exMagic.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Conversion Validation(ValidateBeforeConversion) : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Maps an exact output format string to that format class's editable field list; an unmatched
    ''' name throws a MagicException that lists format names.
    ''' </summary>
    Public Shared Function GetEditableFields(ByVal FileFormatName As String) As String()
        Select Case FileFormatName
            Case EPSFormat.OutputFormatString
                Return EPSFormat.EditableFields

            Case VPSFormat.OutputFormatString
                Return VPSFormat.EditableFields

            Case iFTSFormat.OutputFormatString
                Return iFTSFormat.EditableFields

            Case iFTS2MultiLineFormat.OutputFormatString
                Return iFTS2MultiLineFormat.EditableFields

            Case MTSFormat.OutputFormatString
                Return MTSFormat.EditableFields

            Case OMAKASEFormat.OutputFormatString
                Return OMAKASEFormat.EditableFields

            Case CWSFormat.OutputFormatString
                Return CWSFormat.EditableFields

            Case BULKVNFormat.OutputFormatString
                Return BULKVNFormat.EditableFields

            Case GCMSFormat.OutputFormatString
                Return GCMSFormat.EditableFields

            Case iRTMSCIFormat.OutputFormatString
                Return iRTMSCIFormat.EditableFields

            Case iRTMSGCFormat.OutputFormatString
                Return iRTMSGCFormat.EditableFields

            Case iRTMSGDFormat.OutputFormatString
                Return iRTMSGDFormat.EditableFields

            Case iRTMSRMFormat.OutputFormatString
                Return iRTMSRMFormat.EditableFields

            Case OiRTMSCIFormat.OutputFormatString
                Return OiRTMSCIFormat.EditableFields

            Case OiRTMSGCFormat.OutputFormatString
                Return OiRTMSGCFormat.EditableFields

            Case OiRTMSGDFormat.OutputFormatString
                Return OiRTMSGDFormat.EditableFields

            Case OiRTMSRMFormat.OutputFormatString
                Return OiRTMSRMFormat.EditableFields

            Case OMAKASEFormatII.OutputFormatString
                Return OMAKASEFormatII.EditableFields

            Case GCMSPlusFormat.OutputFormatString
                Return GCMSPlusFormat.EditableFields

            Case GCMSPlusISOFormat.OutputFormatString
                Return GCMSPlusISOFormat.EditableFields

            Case CMSSFormat.OutputFormatString
                Return CMSSFormat.EditableFields

            Case MalaysiaGIROFormat.OutputFormatString
                Return MalaysiaGIROFormat.EditableFields

            Case BACHOFormat.OutputFormatString
                Return BACHOFormat.EditableFields

            Case CarrotCustomerDataFormat.OutputFormatString
                Return CarrotCustomerDataFormat.EditableFields

            Case CarrotInvoiceDataFormat.OutputFormatString
                Return CarrotInvoiceDataFormat.EditableFields

            Case OmakaseFundsTransferFormat.OutputFormatString
                Return OmakaseFundsTransferFormat.EditableFields

            Case OmakaseCustomDuty.OutputFormatString
                Return OmakaseCustomDuty.EditableFields

            Case OmakaseCheque.OutputFormatString
                Return OmakaseCheque.EditableFields

            Case OmakaseCheque2.OutputFormatString
                Return OmakaseCheque2.EditableFields

            Case MYGIROEmail.OutputFormatString
                Return MYGIROEmail.EditableFields

            Case MYGIROReconciliation.OutputFormatString
                Return MYGIROReconciliation.EditableFields

            Case GCPFormat.OutputFormatString
                Return GCPFormat.EditableFields

            Case G3BulkFormat.OutputFormatString
                Return G3BulkFormat.EditableFields

            Case G3RealtimeFormat.OutputFormatString
                Return G3RealtimeFormat.EditableFields

            Case OmakaseFundsTransferInvFormat.OutputFormatString
                Return OmakaseFundsTransferInvFormat.EditableFields

            Case CWS2_Format.OutputFormatString
                Return CWS2_Format.EditableFields

            Case CWS2B2_Format.OutputFormatString
                Return CWS2_Format.EditableFields

            Case GCPInvoiceFormat.OutputFormatString
                Return GCPInvoiceFormat.EditableFields

            Case IndiaNACHFormat.OutputFormatString
                Return IndiaNACHFormat.EditableFields

            Case Else
                Throw New MagicException("Undefined Output File Format! Valid Output File Formats: " & _
                                                              " BACHO, BULKVN, CARROTCUSTOMER, CARROTINVOICE, CWS, EPS, GCMS, GCMS Plus, GCP, G3 Bulk, G3 Realtime, MTS, iRTMSCI, iRTMSGC, iRTMSGD, iRTMSRM, Mr.Omakase India, Mr.Omakase India II, Malaysia GIRO, OiRTMSCI, " & _
                                                              "OiRTMSGC, OiRTMSGD, OiRTMSRM, Omakase Funds Transfer, Omakase Custom Duty, VPS,  Omakase Cheque,  Omakase Cheque 2, MYGIROEmail, MYGIROReconciliation, Omakase Funds Transfer Invoice, CWS2, GCP_INV")

        End Select
    End Function

    ''' <summary>
    ''' Returns a new instance for each call, so TblBankFields, _PreviewTable and the validation
    ''' state are never shared between instances it creates; an unmatched name throws a
    ''' MagicException.
    ''' </summary>
    Public Shared Function CreateFileFormat(ByVal FileFormatName As String) As BaseFileFormat

        Select Case FileFormatName

            Case EPSFormat.OutputFormatString
                Return New EPSFormat

            Case VPSFormat.OutputFormatString
                Return New VPSFormat

            Case iFTSFormat.OutputFormatString
                Return New iFTSFormat

            Case iFTS2MultiLineFormat.OutputFormatString
                Return New iFTS2MultiLineFormat

            Case MTSFormat.OutputFormatString
                Return New MTSFormat

            Case OMAKASEFormat.OutputFormatString
                Return New OMAKASEFormat

            Case CWSFormat.OutputFormatString
                Return New CWSFormat

            Case BULKVNFormat.OutputFormatString
                Return New BULKVNFormat

            Case GCMSFormat.OutputFormatString
                Return New GCMSFormat

            Case iRTMSCIFormat.OutputFormatString
                Return New iRTMSCIFormat

            Case iRTMSGCFormat.OutputFormatString
                Return New iRTMSGCFormat

            Case iRTMSGDFormat.OutputFormatString
                Return New iRTMSGDFormat

            Case iRTMSRMFormat.OutputFormatString
                Return New iRTMSRMFormat

            Case OiRTMSCIFormat.OutputFormatString
                Return New OiRTMSCIFormat

            Case OiRTMSGCFormat.OutputFormatString
                Return New OiRTMSGCFormat

            Case OiRTMSGDFormat.OutputFormatString
                Return New OiRTMSGDFormat

            Case OiRTMSRMFormat.OutputFormatString
                Return New OiRTMSRMFormat

            Case OMAKASEFormatII.OutputFormatString
                Return New OMAKASEFormatII

            Case GCMSPlusFormat.OutputFormatString
                Return New GCMSPlusFormat

            Case GCMSPlusISOFormat.OutputFormatString
                Return New GCMSPlusISOFormat

            Case CMSSFormat.OutputFormatString
                Return New CMSSFormat

            Case MalaysiaGIROFormat.OutputFormatString
                Return New MalaysiaGIROFormat

            Case BACHOFormat.OutputFormatString
                Return New BACHOFormat

            Case CarrotCustomerDataFormat.OutputFormatString
                Return New CarrotCustomerDataFormat

            Case CarrotInvoiceDataFormat.OutputFormatString
                Return New CarrotInvoiceDataFormat

            Case OmakaseFundsTransferFormat.OutputFormatString
                Return New OmakaseFundsTransferFormat

            Case OmakaseCustomDuty.OutputFormatString
                Return New OmakaseCustomDuty

            Case OmakaseCheque.OutputFormatString
                Return New OmakaseCheque

            Case OmakaseCheque2.OutputFormatString
                Return New OmakaseCheque2

            Case MYGIROEmail.OutputFormatString
                Return New MYGIROEmail

            Case MYGIROReconciliation.OutputFormatString
                Return New MYGIROReconciliation

            Case GCPFormat.OutputFormatString
                Return New GCPFormat

            Case G3BulkFormat.OutputFormatString
                Return New G3BulkFormat

            Case G3RealtimeFormat.OutputFormatString
                Return New G3RealtimeFormat

            Case OmakaseFundsTransferInvFormat.OutputFormatString
                Return New OmakaseFundsTransferInvFormat

            Case IndiaNACHFormat.OutputFormatString
                Return New IndiaNACHFormat

            Case CWS2_Format.OutputFormatString
                Return New CWS2_Format

            Case CWS2B2_Format.OutputFormatString
                Return New CWS2B2_Format

            Case GCPInvoiceFormat.OutputFormatString
                Return New GCPInvoiceFormat

            Case Else
                Throw New MagicException("Undefined Output File Format! Valid Output File Formats: " & _
                                                              " BACHO, BULKVN, CARROTCUSTOMER, CARROTINVOICE, CWS, EPS, GCMS, GCMS Plus, GCP, G3 Bulk, G3 Realtime, MTS, iRTMSCI, iRTMSGC, iRTMSGD, iRTMSRM, Mr.Omakase India, Mr.Omakase India II, Malaysia GIRO, OiRTMSCI, " & _
                                                              "OiRTMSGC, OiRTMSGD, OiRTMSRM, Omakase Funds Transfer, Omakase Custom Duty, VPS, Omakase Cheque, Omakase Cheque 2, MYGIROEmail, MYGIROReconciliation, Omakase Funds Transfer Invoice, CWS2, GCP_INV")
        End Select
    End Function

    ''' <summary>
    ''' Builds TblBankFields and the preview columns from the data model's mapping, then overwrites
    ''' each field's template settings from the master template file. Fixed and non-fixed templates
    ''' are loaded by the same path rule.
    ''' </summary>
    Private Sub CopyMapping()

        Try

            Dim _tmpMapField As MapBankField

            ' Clearing allows a second preview on the same instance; Add would otherwise throw on
            ' names already present.
            TblBankFields.Clear()
            For Each eachBankField As MapBankField In _DataModel.MapBankFields
                _tmpMapField = New MapBankField
                ' The template settings below are written to these new copies, which are what
                ' TblBankFields holds; the data model's own entries are not written to here.
                eachBankField.CopyTo(_tmpMapField)
                TblBankFields.Add(_tmpMapField.BankField, _tmpMapField)
                _PreviewTable.Columns.Add(New DataColumn(_tmpMapField.BankField, GetType(String)))
            Next

            Dim _MasterTemplateSharedFunction As MasterTemplateSharedFunction = New MasterTemplateSharedFunction

            If _MasterTemplateList.IsFixed Then

                Dim _template As MasterTemplateFixed = New MasterTemplateFixed
                ' The file path is the template name combined with the template folder, with the
                ' extension appended as plain text.
                _template = _template.LoadFromFile2(String.Format( _
                                                   "{0}{1}", _
                                                      System.IO.Path.Combine( _
                                                        _MasterTemplateSharedFunction.MasterTemplateViewFolder, _
                                                        _MasterTemplateList.TemplateName), _
                                                    _MasterTemplateSharedFunction.MasterTemplateFileExtension))

                ' Each template field must already be a key; a missing one raises
                ' KeyNotFoundException, which becomes the compatibility message below.
                For Each eachField As MasterTemplateFixedDetail In _template.MasterTemplateFixedDetailCollection
                    TblBankFields(eachField.FieldName).DefaultValue = eachField.DefaultValue
                    TblBankFields(eachField.FieldName).DataLength = eachField.DataLength
                    TblBankFields(eachField.FieldName).Mandatory = eachField.Mandatory
                    TblBankFields(eachField.FieldName).MapSeparator = eachField.MapSeparator
                    ' Only fixed templates carry IncludeDecimal and DecimalSeparator; the
                    ' non-fixed branch leaves the copied values for these.
                    TblBankFields(eachField.FieldName).IncludeDecimal = eachField.IncludeDecimal
                    TblBankFields(eachField.FieldName).DecimalSeparator = eachField.DecimalSeparator
                    TblBankFields(eachField.FieldName).Header = eachField.Header
                    TblBankFields(eachField.FieldName).Detail = eachField.Detail
                    TblBankFields(eachField.FieldName).Trailer = eachField.Trailer
                    ' A blank sample is stored as "" so that DoPreview's split-limit check can
                    ' compare it with "".
                    If IsNothingOrEmptyString(eachField.DataSample) Then
                        TblBankFields(eachField.FieldName).BankSampleValue = ""
                    Else
                        TblBankFields(eachField.FieldName).BankSampleValue = eachField.DataSample
                    End If
                Next
            Else

                Dim _template As MasterTemplateNonFixed = New MasterTemplateNonFixed
                _template = _template.LoadFromFile2(String.Format( _
                                                   "{0}{1}", _
                                                      System.IO.Path.Combine( _
                                                        _MasterTemplateSharedFunction.MasterTemplateViewFolder, _
                                                        _MasterTemplateList.TemplateName), _
                                                    _MasterTemplateSharedFunction.MasterTemplateFileExtension))

                ' Adds the "Consolidate Field" key and column when the mapping has exactly one
                ' field fewer than the template, for example 30 mapped fields against 31 template
                ' fields; other count differences are left to the key lookups below.
                If TblBankFields.Count = _template.MasterTemplateNonFixedDetailCollection.Count - 1 Then
                    TblBankFields.Add("Consolidate Field", New MapBankField)
                    _PreviewTable.Columns.Add(New DataColumn("Consolidate Field", GetType(String)))
                End If
                For Each eachField As MasterTemplateNonFixedDetail In _template.MasterTemplateNonFixedDetailCollection
                    TblBankFields(eachField.FieldName).DefaultValue = eachField.DefaultValue
                    TblBankFields(eachField.FieldName).DataLength = eachField.DataLength
                    TblBankFields(eachField.FieldName).Mandatory = eachField.Mandatory
                    TblBankFields(eachField.FieldName).MapSeparator = eachField.MapSeparator
                    TblBankFields(eachField.FieldName).Header = eachField.Header
                    TblBankFields(eachField.FieldName).Detail = eachField.Detail
                    TblBankFields(eachField.FieldName).Trailer = eachField.Trailer
                    If IsNothingOrEmptyString(eachField.DataSample) Then
                        TblBankFields(eachField.FieldName).BankSampleValue = ""
                    Else
                        TblBankFields(eachField.FieldName).BankSampleValue = eachField.DataSample
                    End If
                Next

            End If

        Catch ex As System.Collections.Generic.KeyNotFoundException
            Throw New Exception("Error on Mapping(CopyMapping) : " & vbCrLf & _
                                "Common Template or Master Template used is not compatible with this version. Please check the followings:" & vbCrLf & _
                                "1.) Ensure the program version is later than 3.13." & vbCrLf & _
                                "2.) Ensure the 'Consolidate Field' field is defined in master template." & vbCrLf & _
                                "3.) Ensure the'Consolidate Field' is listed at the end of bank fields list in Common template mapping.")
        Catch ex As Exception
            Throw New Exception("Error on Mapping(CopyMapping) : " & ex.Message.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Builds one preview row per source row. Each mapped source field gets this row's value first,
    ''' then each bank field's MappedValues is read into the matching column.
    ''' </summary>
    Protected Overridable Sub ReadAllSourceData()

        Dim PreviewRow As DataRow
        Try
            For Each SourceRow As DataRowView In _SourceData

                PreviewRow = _PreviewTable.NewRow()

                For Each eachBankField As MapBankField In TblBankFields.Values

                    For Each eachMapSourceField As MapSourceField In eachBankField.MappedSourceFields

                        ' Convert.ToString turns DBNull into an empty string; a mapped column
                        ' missing from the source view throws, and the error is wrapped.
                        eachMapSourceField.SourceFieldValue = Convert.ToString(SourceRow(eachMapSourceField.SourceFieldName))

                    Next

                Next
                ' MappedValues is read only after every SourceFieldValue for this row is set, so
                ' the two loops must keep this order.
                For Each _key As String In TblBankFields.Keys
                    PreviewRow(_key) = TblBankFields(_key).MappedValues
                Next
                _PreviewTable.Rows.Add(PreviewRow)
            Next

        Catch ex As Exception
            Throw New Exception("Error reading Source Data(ReadAllSourceData) : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the translator settings in list order, so a later setting sees the output of an
    ''' earlier one on the same field.
    ''' </summary>
    Protected Overridable Sub ApplyTranslation()
        Try
            For Each _previewRow As DataRow In _PreviewTable.Rows
                For Each eachTranslator As TranslatorSetting In _DataModel.TranslatorSettings
                    ' An empty customer value sets the bank value on every row, whatever the cell
                    ' holds.
                    If (eachTranslator.CustomerValue = String.Empty) Then
                        _previewRow(eachTranslator.BankFieldName) = eachTranslator.BankValue
                    ElseIf eachTranslator.CustomerValue.Equals("_*_*_") Then
                        ' Translate if the value is blank in the file
                        If String.IsNullOrEmpty(_previewRow(eachTranslator.BankFieldName)) Then
                            _previewRow(eachTranslator.BankFieldName) = eachTranslator.BankValue
                        End If
                    ElseIf eachTranslator.CustomerValue.Equals(_previewRow(eachTranslator.BankFieldName).ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        _previewRow(eachTranslator.BankFieldName) = eachTranslator.BankValue
                    End If
                Next
            Next
        Catch ex As Exception
            Throw New Exception(String.Format("Error applying Translation Settings(ApplyTranslation) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills each lookup field from the lookup table, keyed by the raw source value of the row at
    ''' the same position, so translated preview values do not affect the key.
    ''' </summary>
    Protected Overridable Sub ApplyLookup()
        Try
            Dim _rowIdx As Integer = 0
            For Each previewRow As DataRow In _PreviewTable.Rows
                For Each lookUp As LookupSetting In _DataModel.LookupSettings
                    ' Only the part before the first "-" of the value and key settings is used as
                    ' a column name; for example, "C02-Name" gives "C02".
                    previewRow(lookUp.BankFieldName) = GetLookupValue(lookUp.TableName, _SourceData(_rowIdx)(lookUp.SourceFieldName), _
                                                                      lookUp.LookupValue.Split("-"c)(0), lookUp.LookupKey.Split("-"c)(0), _rowIdx)
                Next
                _rowIdx = _rowIdx + 1
            Next

        Catch ex As Exception
            Throw New Exception(String.Format("Error applying Lookup Settings(ApplyLookup) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both lookup functions for the life of the instance: only the first call runs the
    ''' blank-key check, against that call's table and columns.
    ''' </summary>
    Dim _isVLookupValidated As Boolean = False

    ''' <summary>
    ''' Doubles each single quote, which SQL reads as one quote inside a quoted literal; Nothing
    ''' passes through unchanged.
    ''' </summary>
    Private Shared Function EscapeSqlLiteral(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Doubles each "]" so the name can sit inside [ ] brackets as one identifier.
    ''' </summary>
    Private Shared Function EscapeSqlIdentifier(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("]", "]]")
    End Function

    ''' <summary>
    ''' Returns the selectColumn value of the row whose conditionColumn equals conditionValue, taken
    ''' from the string that QueryTable returns.
    ''' </summary>
    Protected Function GetLookupValue(ByVal tableName As String, ByVal conditionValue As String, ByVal selectColumn As String, ByVal conditionColumn As String, ByVal rowNo As Integer) As String
        Dim _output As String = ""

        ' All three names are required before any query runs.
        If tableName.Trim = "" Then
            Throw New MagicException(" Table Name is Empty!, Please ensure there exists a Lookup Table")
        ElseIf selectColumn.Trim = "" Then
            Throw New MagicException(" Lookup Value Column Name is empty!, Please specify a lookup Value Column Name")
        ElseIf conditionColumn.Trim = "" Then
            Throw New MagicException(" Lookup Key Column name is empty!, Please specify a Lookup Key Column Name")
        End If

        ' The first lookup on an instance checks that no row has a blank key and throws if one is
        ' found.
        If Not _isVLookupValidated Then
            Dim _strVLookupValidate As Object = String.Format(" SELECT [{0}] FROM [{1}] WHERE [{2}] = '' ", EscapeSqlIdentifier(selectColumn), EscapeSqlIdentifier(tableName), EscapeSqlIdentifier(conditionColumn))
            _output = HelperModule.QueryTable(_strVLookupValidate, Me.dbConnectionString)
            _isVLookupValidated = True
            If Not _output.Contains("#No Row") Then
                Throw New MagicException(String.Format(" Blank lookup Key ({0}) in {1} has been detected. Please check Lookup table.", conditionColumn, tableName))
            End If
        End If

        Dim sql As Object = String.Format(" SELECT [{0}] FROM [{1}] WHERE [{2}] = '{3}' ", EscapeSqlIdentifier(selectColumn), EscapeSqlIdentifier(tableName), EscapeSqlIdentifier(conditionColumn), EscapeSqlLiteral(conditionValue))

        ' No query runs when the condition value is blank.
        If Not String.IsNullOrEmpty(conditionValue.Trim) Then
            _output = HelperModule.QueryTable(sql, Me.dbConnectionString)

            ' QueryTable's markers decide the outcome: "#Multiple Row" throws with a one-based
            ' record number (rowNo 4 shows "[Record 5]"), and "#No Row" gives an empty string.
            If _output.Contains("#Multiple Row") Then
                Throw New MagicException(String.Format(" Duplicate value exists in Lookup table for specific source data.Please rectify.[Record {0}]", rowNo + 1))
            ElseIf _output.Contains("#No Row") Then
                _output = ""
            End If
        End If

        Return _output
    End Function

    ''' <summary>
    ''' Works like GetLookupValue, but without the table name check, with the blank-key check on
    ''' column C04 rather than conditionColumn, and with the query run even for a blank condition
    ''' value.
    ''' </summary>
    Protected Function GetLookupValueGCPVietnam(ByVal tableName As String, ByVal conditionValue As String, ByVal selectColumn As String, ByVal conditionColumn As String, ByVal rowNo As Integer) As String
        Dim _output As String = ""

        If selectColumn.Trim = "" Then
            Throw New MagicException(" Lookup Value Column Name is empty!, Please specify a lookup Value Column Name")
        ElseIf conditionColumn.Trim = "" Then
            Throw New MagicException(" Lookup Key Column name is empty!, Please specify a Lookup Key Column Name")
        End If

        If Not _isVLookupValidated Then
            Dim _strVLookupValidate As Object = String.Format(" SELECT [{0}] FROM [{1}] WHERE [C04] = '' ", EscapeSqlIdentifier(selectColumn), EscapeSqlIdentifier(tableName))
            _output = HelperModule.QueryTable(_strVLookupValidate, Me.dbConnectionString)
            _isVLookupValidated = True
            If Not _output.Contains("#No Row") Then
                Throw New MagicException(String.Format(" Blank lookup Key(C04) has been detected. Please check Lookup table.", conditionColumn, tableName))
            End If
        End If

        Dim sql As Object = String.Format(" SELECT [{0}] FROM [{1}] WHERE [{2}] = '{3}' ", EscapeSqlIdentifier(selectColumn), EscapeSqlIdentifier(tableName), EscapeSqlIdentifier(conditionColumn), EscapeSqlLiteral(conditionValue))

        _output = HelperModule.QueryTable(sql, Me.dbConnectionString)

        If _output.Contains("#Multiple Row") Then
            Throw New MagicException(String.Format(" Duplicate value exists in Lookup table for specific source data.Please rectify.[Record {0}]", rowNo + 1))
        ElseIf _output.Contains("#No Row") Then
            _output = String.Empty
        End If

        Return _output
    End Function


    ''' <summary>
    ''' Computes each calculated field from raw source values at the same row position and writes
    ''' the result as text.
    ''' </summary>
    Protected Overridable Sub ApplyCalculation()
        Dim _tmpValue As Decimal = 0
        Dim _rowCount As Integer = 0
        Try
            For Each previewRow As DataRow In _PreviewTable.Rows
                For Each calculatedField As CalculatedField In _DataModel.CalculatedFields
                    ' Any first operator other than "+" subtracts.
                    If calculatedField.Operator1 = "+" Then
                        _tmpValue = Convert.ToDecimal(_SourceData(_rowCount)(calculatedField.Operand1)) + Convert.ToDecimal(_SourceData(_rowCount)(calculatedField.Operand2))
                    Else
                        _tmpValue = Convert.ToDecimal(_SourceData(_rowCount)(calculatedField.Operand1)) - Convert.ToDecimal(_SourceData(_rowCount)(calculatedField.Operand2))
                    End If

                    ' A second operator other than "+" or "-" leaves Operand3 unused; for example,
                    ' 100 + 20 - 5 gives "115".
                    If calculatedField.Operator2 = "+" Then
                        _tmpValue = _tmpValue + Convert.ToDecimal(_SourceData(_rowCount)(calculatedField.Operand3))
                    ElseIf calculatedField.Operator2 = "-" Then
                        _tmpValue = _tmpValue - Convert.ToDecimal(_SourceData(_rowCount)(calculatedField.Operand3))
                    End If

                    previewRow(calculatedField.BankFieldName) = _tmpValue.ToString
                Next
                _rowCount = _rowCount + 1
            Next

        Catch exFormat As FormatException
            Throw New Exception(String.Format("Error applying Calculation Settings(ApplyCalculation) at Row no: {0}, The value is not a number !", _rowCount))
        Catch ex As Exception
            Throw New Exception(String.Format("Error applying Calculation Settings(ApplyCalculation) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' True when any lookup setting targets the field, comparing the trimmed setting name without
    ''' regard to case.
    ''' </summary>
    Protected Function LookupFieldCheck(ByVal BankField As String) As Boolean
        Try


            Dim bResult As Boolean = False
            For Each lookUp As LookupSetting In _DataModel.LookupSettings

                If lookUp.BankFieldName.ToString.Trim.Equals(BankField, StringComparison.InvariantCultureIgnoreCase) Then
                    bResult = True
                End If
            Next
            Return bResult
        Catch ex As Exception
            Throw New Exception(String.Format("Error validating Lookup Settings(ApplyLookup) : {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Applies the string settings in list order to non-empty cells; a function name not listed
    ''' below leaves the value as it was.
    ''' </summary>
    Protected Overridable Sub ApplyStringManipulation()
        Try
            For Each previewRow As DataRow In _PreviewTable.Rows
                For Each stringManipulation As StringManipulation In _DataModel.StringManipulations
                    Dim _tempValue As String = previewRow(stringManipulation.BankFieldName)

                    If _tempValue <> String.Empty Then
                        Select Case stringManipulation.FunctionName
                            Case "LEFT"
                                ' Left and Right return the whole value when it is shorter than
                                ' the count.
                                _tempValue = Left(_tempValue, stringManipulation.NumberOfCharacters.Value)
                            Case "RIGHT"
                                _tempValue = Right(_tempValue, stringManipulation.NumberOfCharacters.Value)
                            Case "SUBSTRING"
                                ' Mid is one-based: "ABCDEF" with start 2 and count 3 gives "BCD".
                                _tempValue = Mid(_tempValue, stringManipulation.StartingPosition.Value, stringManipulation.NumberOfCharacters.Value)
                            Case "REMOVE"
                                ' Removes every occurrence of the selected text, not only the one
                                ' at the position: "ABCABC" with start 1 and count 2 removes "AB"
                                ' twice, giving "CC".
                                _tempValue = Replace(_tempValue, Mid(_tempValue, stringManipulation.StartingPosition.Value, stringManipulation.NumberOfCharacters.Value), "")
                            Case "REMOVE LAST"
                                ' Drops the last N characters: "12345" with 2 gives "123", and
                                ' "12" with 2 gives "".
                                If _tempValue.Length > stringManipulation.NumberOfCharacters.Value Then
                                    _tempValue = _tempValue.Substring(0, _tempValue.Length - stringManipulation.NumberOfCharacters.Value)
                                Else
                                    _tempValue = ""
                                End If

                        End Select
                        previewRow(stringManipulation.BankFieldName) = _tempValue
                    End If
                Next
            Next

        Catch ex As Exception
            Throw New Exception(String.Format("Error applying String Manipulation Settings(ApplyStringManipulation) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Turns each empty or DBNull cell in every preview column into String.Empty, including columns
    ''' that are not in TblBankFields; it is rerun after steps that write cells.
    ''' </summary>
    Private Sub TranslateDBNullToEmptyString()
        For Each previewrow As DataRow In _PreviewTable.Rows
            For Each previewColumn As DataColumn In _PreviewTable.Columns
                If IsNothingOrEmptyString(previewrow(previewColumn.ColumnName)) Then
                    previewrow(previewColumn.ColumnName) = String.Empty
                Else
                    If previewrow(previewColumn.ColumnName) Is DBNull.Value Then
                        previewrow(previewColumn.ColumnName) = String.Empty
                    End If
                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' A result of -1 makes DoPreview stop after the string steps.
    ''' </summary>
    Protected Overridable Function FixNumericData() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Hook that both DoPreview and DoConvert call before output generation.
    ''' </summary>
    Protected Overridable Sub GenerateSectorSelection()
    End Sub

    Protected Overridable Sub BeneAddressStringManipulation()
    End Sub

    Public Overridable Sub Apply_Transaction_Splitting()
    End Sub

    ''' <summary>
    ''' Removes the eliminated text as a whole string wherever it appears in each bank field, for
    ''' example "-" turning "12-34-56" into "123456".
    ''' </summary>
    Private Sub RemoveEliminatedCharacter()
        For Each _row As DataRow In _PreviewTable.Rows
            For Each _field As String In TblBankFields.Keys
                If (_row.Item(_field)) <> "" Then
                    _row.Item(_field) = _row.Item(_field).ToString.Replace(_EliminatedChar, "")
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds one error for each empty mandatory cell, with a one-based column ordinal, and sets
    ''' _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overridable Sub ValidateMandatoryFields()
        Try


            Dim _recordNo As Integer = 0
            For Each PreviewRow As DataRow In _PreviewTable.Rows
                For Each _field As String In TblBankFields.Keys
                    ' EPS "Indicator" and MYGIROReconciliation "File Name" are never checked as
                    ' mandatory.
                    If (FileFormatName = "EPS" And _field = "Indicator") Or (FileFormatName = "MYGIROReconciliation" And _field = "File Name") Then
                    Else
                        If TblBankFields(_field).Mandatory = True Then
                            If IsNothingOrEmptyString(PreviewRow(_field).ToString) Then
                                Dim _error As New FileFormatError
                                _error.ColumnName = _field
                                _error.ColumnOrdinalNo = _PreviewTable.Columns(_field).Ordinal + 1
                                ' A header field is labelled Header, with RecordNo 0, only on the
                                ' first row, and the same field empty on later rows is reported as
                                ' an ordinary record. Trailer-field errors are labelled Trailer on
                                ' every row and carry the zero-based row index.
                                If TblBankFields(_field).Header = True AndAlso _recordNo = 0 Then
                                    _error.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", _field)
                                    _error.RecordNo = _recordNo
                                ElseIf TblBankFields(_field).Trailer = True Then
                                    _error.Description = String.Format(MsgReader.GetString("E09030160"), "Trailer", "", _field)
                                    _error.RecordNo = _recordNo
                                Else
                                    _error.Description = String.Format(MsgReader.GetString("E09030160"), "Record", _recordNo + 1, _field)
                                    _error.RecordNo = _recordNo + 1
                                End If
                                _ValidationErrors.Add(_error)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                Next
                _recordNo = _recordNo + 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an error for each cell longer than its field's DataLength; a field with no DataLength
    ''' value throws, and the error is wrapped.
    ''' </summary>
    Protected Overridable Sub ValidateDataLength()
        Try
            Dim _recordNo As Integer = 0
            For Each PreviewRow As DataRow In _PreviewTable.Rows
                Dim _columnNo As Integer = 0
                For Each _field As String In TblBankFields.Keys
                    If PreviewRow(_field).ToString.Length > TblBankFields(_field).DataLength.Value Then
                        ' _columnNo counts positions in TblBankFields key order; for GCMS Plus
                        ' output, positions 35 to 43 and "Information To Remitting Bank" get no
                        ' length error.
                        If _MasterTemplateList.OutputFormat.Equals(GCMSPlusFormat.OutputFormatString) AndAlso ((_columnNo >= 35 AndAlso _columnNo < 44) OrElse _field.Equals("Information To Remitting Bank")) Then
                            ' No length error for these fields in this format
                        Else
                            Dim _error As New FileFormatError
                            _error.ColumnName = _field
                            _error.ColumnOrdinalNo = _PreviewTable.Columns(_field).Ordinal + 1
                            ' The Trailer label applies only on the last row; both Header and
                            ' Trailer errors carry RecordNo 0.
                            If TblBankFields(_field).Header = True AndAlso _recordNo = 0 Then
                                _error.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", _field, TblBankFields(_field).DataLength.Value)
                                _error.RecordNo = 0
                            ElseIf TblBankFields(_field).Trailer = True AndAlso _recordNo + 1 = _PreviewTable.Rows.Count Then
                                _error.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", _field, TblBankFields(_field).DataLength.Value)
                                _error.RecordNo = 0
                            Else
                                _error.Description = String.Format(MsgReader.GetString("E09020050"), "Record", _recordNo + 1, _field, TblBankFields(_field).DataLength.Value)
                                _error.RecordNo = _recordNo + 1
                            End If
                            ' Header-field errors are recorded only for the first row, so a long
                            ' header value repeated on each row gives one error.
                            If TblBankFields(_field).Header = False OrElse _recordNo = 0 Then
                                _ValidationErrors.Add(_error)
                            End If
                            ' check mandatory field
                            If _field.Equals(AmountFieldName, StringComparison.InvariantCultureIgnoreCase) Then
                                Select Case FileFormatName
                                    Case GCMSFormat.OutputFormatString, BULKVNFormat.OutputFormatString, iFTSFormat.OutputFormatString
                                    Case Else
                                        If Me.IsAutoTrimmable(_field) = False Then
                                            _ErrorAtMandatoryField = True
                                        End If
                                End Select
                            ElseIf Me.IsAutoTrimmable(_field) = False Then
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                    _columnNo = _columnNo + 1
                Next
                _recordNo = _recordNo + 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub


    Protected Overridable Sub ReplaceSWIFTCharacters()
    End Sub

    ''' <summary>
    ''' Reads the MapBankFields entries at positions 15, 42 and 69, so the mapping must have at
    ''' least 70 entries. A flag is set when its entry maps a source field or its tax number is
    ''' translated, and is never set back to False here. AutoGenerateTaxNo is True only when none of
    ''' the three flags is True.
    ''' </summary>
    Private Sub ChekWValuesExist()
        Dim _w1 As MapBankField = _DataModel.MapBankFields(15)
        Dim _w2 As MapBankField = _DataModel.MapBankFields(42)
        Dim _w3 As MapBankField = _DataModel.MapBankFields(69)
        If _w1.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", False) Then
            W1TaxExist = True
        End If

        If _w2.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", False) Then
            W2TaxExist = True
        End If

        If _w3.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", False) Then
            W3TaxExist = True
        End If
        If W1TaxExist OrElse W2TaxExist OrElse W3TaxExist Then
            AutoGenerateTaxNo = False
        Else
            AutoGenerateTaxNo = True
        End If
    End Sub

    'Check The required W-Value is translated or not.
    Private Function IsWTranslated(ByVal wRec As String, ByVal isRecordType As Boolean) As Boolean
        'Check W-Record Type is required to be translated or not?
        If _DataModel.TranslatorSettings.Count > 0 Then
            ' Names are matched exactly and with case, for example "W2-W/H Tax No."; with no
            ' translator settings the function returns the default False.
            For Each eachTranslator As TranslatorSetting In _DataModel.TranslatorSettings
                If isRecordType Then 'Check Record type
                    If eachTranslator.BankFieldName.Equals(String.Format("{0}-Record Type-W", wRec)) Then
                        Return True
                    End If
                Else 'Check tax no.
                    If eachTranslator.BankFieldName.Equals(String.Format("{0}-W/H Tax No.", wRec)) Then
                        Return True
                    End If
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive check for membership of AutoTrimmableFields.
    ''' </summary>
    Protected Function IsAutoTrimmable(ByVal field As String) As Boolean
        For Each item As String In AutoTrimmableFields
            If item.Equals(field, StringComparison.InvariantCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Format-specific checks, run after the common length and mandatory checks in DoPreview,
    ''' DoConvert and TrimData.
    ''' </summary>
    Protected MustOverride Sub Validate()
    Protected MustOverride ReadOnly Property AutoTrimmableFields() As String()

    ' Stores currency decimal lengths in a table before previewing
    ' for amount decimal length checking
    Private Sub PopulateDecimalLengthForCurrency()
        ' Reads entries such as "USD-2,JPY-0" to store USD as 2 and JPY as 0. Entries without
        ' exactly one "-" are skipped, and a non-numeric length or a repeated code is ignored, so
        ' the first value stays. The table is not cleared between previews.
        If TblBankFields.ContainsKey("Currency") Then
            Dim arrCurrWithDecLen() As String = TblBankFields("Currency").DefaultValue.Split(","c)
            For Each itmCurrWithDecLen As String In arrCurrWithDecLen
                Dim arrCurrWithDec() As String = itmCurrWithDecLen.Split("-"c)
                If arrCurrWithDec.Length = 2 Then
                    Try
                        TblDecimalLengthForCurrency.Add(arrCurrWithDec(0), Convert.ToInt32(arrCurrWithDec(1)))
                    Catch ex As Exception
                        ' ingore error as this could be caused by duplicate currencies

                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Check the supplied list for duplicate values.
    ''' </summary>
    ''' <param name="values">List to be checked</param>        
    ''' <returns>True if list does not contain duplicates</returns>
    ''' <remarks></remarks>
    Private Function IsUnique(ByRef values As List(Of String)) As Boolean
        ' Compares each pair without regard to case, so {"Currency", "currency"} gives False;
        ' lists of zero or one item are unique.
        If values.Count <= 1 Then Return True
        Dim i As Integer
        For i = 0 To values.Count - 2
            For j As Integer = i + 1 To values.Count - 1
                If (values(i).Equals(values(j), StringComparison.InvariantCultureIgnoreCase)) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Check if a field can be used as a group by field
    ''' </summary>
    ''' <param name="afield">Field to Check</param>   
    Private Function IsValidGroupByField(ByVal afield As String) As Boolean
        ' Case-insensitive test against the format's allowed group-by fields.
        For Each item As String In ValidGroupByFields
            If item.Equals(afield, StringComparison.InvariantCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Function IsValidReferenceField(ByVal afield As String) As Boolean
        For Each item As String In ValidReferenceFields
            If item.Equals(afield, StringComparison.InvariantCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks for duplicates in both lists before it checks validity, throwing on the first problem
    ''' found; the lists are not changed.
    ''' </summary>
    Protected Sub ValidateGroupByAndReferenceFields(ByRef _groupBys As List(Of String), ByRef _ReferenceBys As List(Of String))
        Dim _fieldName As String = ""
        'validate that the group by fields only contain unique fields
        If (Not IsUnique(_groupBys)) Then
            Throw New MagicException("Duplicate Group By Fields were found!, Group By Fields must be unique.")
        End If

        'validate that the reference fields only contain unique fields
        If (Not IsUnique(_ReferenceBys)) Then
            Throw New MagicException("Duplicate Reference Fields were found!, Reference Fields must be unique.")
        End If

        'check that each Group By field is valid
        For Each _fieldName In _groupBys
            If (Not IsValidGroupByField(_fieldName)) Then
                Throw New MagicException(String.Format("Group by field ""{0}"" is not a valid Group By Field for ""{1}""", _fieldName, Me.FileFormatName))
            End If
        Next
        'check that each Reference field is a valid field
        For Each _fieldName In _ReferenceBys
            If (Not IsValidReferenceField(_fieldName)) Then
                Throw New MagicException(String.Format("Reference field ""{0}"" is not a valid Reference Field for ""{1}""", _fieldName, Me.FileFormatName))
            End If
        Next
    End Sub

    ''' <summary>
    ''' A currency not listed in the Currency default value gives 0, as does one whose entry was
    ''' skipped.
    ''' </summary>
    Protected Function GetDecimalLengthForCurrency(ByVal CurrencyCode As String) As Integer
        If TblDecimalLengthForCurrency.ContainsKey(CurrencyCode) Then
            Return TblDecimalLengthForCurrency(CurrencyCode)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Position and record number are stored as given, so callers choose their numbering; the
    ''' built-in checks use one-based values.
    ''' </summary>
    Protected Sub AddValidationError(ByVal strField As String, ByVal intFieldPosition As Integer, ByVal strErrorDesc As String, ByVal intRecordNo As Integer, Optional ByVal IsErrorAtMandatoryField As Boolean = False)
        Dim _error As New FileFormatError
        _error.ColumnName = strField
        _error.ColumnOrdinalNo = intFieldPosition
        _error.Description = strErrorDesc
        _error.RecordNo = intRecordNo
        _ValidationErrors.Add(_error)
        If IsErrorAtMandatoryField = True Then Me._ErrorAtMandatoryField = True
    End Sub

    Friend Shared Function RemoveNonSWIFTCharacters(ByVal sFieldValue As String) As String
        ' These two must run before the loop, because & and @ are in NonSWIFTCharacters and would
        ' otherwise become spaces: "A & B" gives "A AND B".
        sFieldValue = sFieldValue.Replace("&", "AND")
        sFieldValue = sFieldValue.Replace("@", "AT")

        For Each c In BaseFileFormat.NonSWIFTCharacters : sFieldValue = sFieldValue.Replace(CStr(c), " ") : Next

        Dim _StringBuilder As Text.StringBuilder = New Text.StringBuilder(sFieldValue)
        For Each c As Integer In BaseFileFormat.ReplaceCharLocs
            ' Example: "-REF" becomes " REF", while a hyphen at position 5 is kept.
            If c < _StringBuilder.Length Then : If (_StringBuilder(c) = "-") Or (_StringBuilder(c) = ":") Then : _StringBuilder(c) = " " : End If : End If
        Next
        sFieldValue = _StringBuilder.ToString()
        _StringBuilder = Nothing

        Return sFieldValue
    End Function

    ''' <summary>
    ''' Unlike RemoveNonSWIFTCharacters, &amp; and @ become spaces and no position rule applies.
    ''' </summary>
    Friend Shared Function RemoveGCMSPlusInvalidCharacters(ByVal sFieldValue As String) As String
        For Each c In BaseFileFormat.NonSWIFTCharacters : sFieldValue = sFieldValue.Replace(CStr(c), " ") : Next
        Return sFieldValue
    End Function

    Friend Shared Function ValidateGCMSPlusInvalidCharacters(ByVal sFieldValue As String) As Boolean
        ' True means a character was found outside the allowed set of digits, letters, whitespace
        ' and / ? ( ) , . ' + : -; for example, "ABC/123" gives False and "A#B" gives True.
        Dim invalidRegEx As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("[^0-9A-Za-z/?(),.'+:\-\s]", Text.RegularExpressions.RegexOptions.Compiled)
        For Each c In BaseFileFormat.NonSWIFTCharacters
            If sFieldValue.Contains(CStr(c)) Or invalidRegEx.IsMatch(sFieldValue) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Applies only the hyphen and colon position rule of RemoveNonSWIFTCharacters.
    ''' </summary>
    Friend Shared Function RemoveHyphenColon(ByVal sFieldValue As String) As String
        Dim _StringBuilder As Text.StringBuilder = New Text.StringBuilder(sFieldValue)
        For Each c As Integer In BaseFileFormat.ReplaceCharLocs
            If c < _StringBuilder.Length Then : If (_StringBuilder(c) = "-") Or (_StringBuilder(c) = ":") Then : _StringBuilder(c) = " " : End If : End If
        Next
        sFieldValue = _StringBuilder.ToString()
        _StringBuilder = Nothing

        Return sFieldValue
    End Function

    ''' <summary>
    ''' Spells out &amp; and @, then blanks the other listed characters, with no position rule.
    ''' </summary>
    Friend Shared Function RemoveIRTMSNonSWIFTCharacters(ByVal sFieldValue As String) As String
        sFieldValue = sFieldValue.Replace("&", "AND")
        sFieldValue = sFieldValue.Replace("@", "AT")
        For Each c In BaseFileFormat.NonSWIFTCharacters
            sFieldValue = sFieldValue.Replace(CStr(c), " ")
        Next
        Return sFieldValue
    End Function

    Friend Shared Function ValidateIRTMSInvalidCharacters(ByVal sFieldValue As String) As Boolean

        ' Also allows letters in the U+00C0 to U+00FF block, apart from U+00D7 and U+00F7; True
        ' again means an invalid character was found.
        Dim invalidRegEx As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("[^0-9A-Za-z/?(),.'+:\-\u00C0-\u00D6\u00D8-\u00f6\u00f8-\u00ff\s]", Text.RegularExpressions.RegexOptions.Compiled)

        For Each c In BaseFileFormat.NonSWIFTCharacters
            If sFieldValue.Contains(CStr(c)) Or invalidRegEx.IsMatch(sFieldValue) Then
                Return True
            End If
        Next

        If sFieldValue.Contains("&") Or sFieldValue.Contains("@") Then
            Return True
        Else
            Return False
        End If

    End Function

    'We determined the whether this validation exists by comparing part of the string rather than the full string from the template
    Public Function ValidationErrorExists(ByVal asErrorMessage As String) As Boolean
        ' The match is case-sensitive, and the first hit returns True.
        For Each _error As FileFormatError In _ValidationErrors
            If _error.Description.IndexOf(asErrorMessage) >= 0 Then
                Return True
            End If
        Next
        Return False
    End Function
    'We are check if Exist the column already setup.
    Public Function ValidationErrorColumnExists(ByVal colName As String) As Boolean
        ' A substring match on column names, so "Amount" also matches a column whose name contains
        ' "Amount".
        For Each _error As FileFormatError In _ValidationErrors
            If _error.ColumnName.IndexOf(colName) >= 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when any editable setting names the field; the argument is an Object, so = compares
    ''' late-bound, and it is not changed.
    ''' </summary>
    Public Function IsEditable(ByRef FieldName As Object) As Boolean
        Try


            Dim iRow As Integer = 0

            Dim bResult As Boolean = False
            For Each edit As EditableSetting In _DataModel.EditableSettings
                If FieldName = edit.BankFieldName Then
                    bResult = True
                End If
            Next
            iRow = iRow + 1
            Return bResult
        Catch ex As Exception
            Throw New Exception(String.Format("Error while checking for Editable fields : {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' The part number of a split output file: the run of digits after the last "_", so
    ''' "PAY_3.txt" gives "3" and "PAY_10.txt" gives "10". A non-digit there gives that one
    ''' character, and the caller's conversion of it throws.
    ''' </summary>
    Protected Shared Function SplitPartNumber(ByVal outputFile As String) As String
        ' With no "_" the search starts at the name's first character, so "PAY.txt" gives "P"; a
        ' name ending in "_" leaves an empty string, and Substring(0, 1) throws.
        Dim partText As String = outputFile.Substring(outputFile.LastIndexOf("_") + 1)
        Dim digitCount As Integer = 0
        While digitCount < partText.Length AndAlso Char.IsDigit(partText(digitCount))
            digitCount += 1
        End While
        Return partText.Substring(0, Math.Max(digitCount, 1))
    End Function
End Class
