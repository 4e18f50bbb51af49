Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Text file import template: how the records are cut (delimited or fixed width, one per line
''' or one after another), row settings, separators, filters, mappings and record-type
''' indicators. Each setting is kept as _cur, _old (the BeginEdit snapshot) and _ori (the
''' ApplyEdit snapshot).
''' </summary>
<Serializable()> _
Public Class CommonTemplateTextDetail

    Inherits BusinessBase
    Implements ZALVALIX.MAGIC.CommonTemplate.ICommonTemplate

    ''' <summary>
    ''' Holds the last constructed or loaded instance and is shared by the whole process. Every
    ''' New repoints it, including the New that XmlSerializer performs while loading.
    ''' </summary>
    <NonSerialized()> Public Shared DataContainer As CommonTemplateTextDetail

    ''' <summary>
    ''' Error texts in this class come from this resource manager by key, such as E02010070 or
    ''' E0005100. Several of them are passed through String.Format with a row number, a column name
    ''' or a record label. Because the field is Shared, one manager serves every template object in
    ''' the process.
    ''' </summary>
    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

#Region "Public fields"

    ''' <summary>
    ''' Filled by PrepareForPreview for record-type formats and linked through the text ID
    ''' column. Runtime only: WriteXml does not write them.
    ''' </summary>
    <System.NonSerialized()> Public _tblPaymentSrc As DataTable
    ''' <summary>
    ''' Holds the rows that came from W records. After PrepareForPreview runs in record-type mode,
    ''' this table keeps only the rows whose ID matches a payment that survived filtering. Its date
    ''' and number cells have also been rewritten into bank formats by then.
    ''' </summary>
    <System.NonSerialized()> Public _tblTaxSrc As DataTable
    <System.NonSerialized()> Public _tblInvoiceSrc As DataTable

    ''' <summary>
    ''' Working table for the preview. PrepareForPreview replaces it several times. The private
    ''' checking and formatting methods read and write this field instead of taking a table
    ''' argument, so the table it holds when they run is the one they change.
    ''' </summary>
    <System.NonSerialized()> Private _SourceData As DataTable
    ''' <summary>
    ''' This is the view exposed as FilteredSourceData. It is the DefaultView of the table
    ''' _SourceData held when it was last assigned. After ApplyRowFilters it views the already
    ''' reduced table and has no RowFilter of its own.
    ''' </summary>
    <System.NonSerialized()> Private _FilteredSourceData As DataView

#End Region

#Region "Input or Current Parameters"

    ''' <summary>
    ''' Every setting below follows this three-field pattern. A new setting must be added, in
    ''' matching order, to ApplyEdit, BeginEdit, CancelEdit, ReadXml, WriteXml and Clone. ReadXml
    ''' and WriteXml must use the same element names in the same sequence, or saved templates will
    ''' not read back into the right fields.
    ''' </summary>
    Private _curIsDraft As Boolean
    Private _oldIsDraft As Boolean
    Private _oriIsDraft As Boolean

    Private _curOutputTemplateName As String
    Private _oldOutputTemplateName As String
    Private _oriOutputTemplateName As String

    Private _curCommonTemplateName As String
    Private _oldCommonTemplateName As String
    Private _oriCommonTemplateName As String

    ''' <summary>
    ''' Read by SaveToFile2 into the TextTemplateList summary, together with the two name settings,
    ''' the source file name and the draft flag.
    ''' </summary>
    Private _curIsEnabled As Boolean
    Private _oldIsEnabled As Boolean
    Private _oriIsEnabled As Boolean

    ''' <summary>
    ''' Names the file that PopulateSampleTransactionSet reads. PrepareForPreview reads its
    ''' SourceFile argument instead, so the two can differ.
    ''' </summary>
    Private _curSourceFileName As String
    Private _oldSourceFileName As String
    Private _oriSourceFileName As String

    ''' <summary>
    ''' Read by ReadSourceLines only to choose the encoding. When it is empty, the encoding is
    ''' detected from the source file; otherwise UTF-8 is used.
    ''' </summary>
    Private _curDefinitionFileName As String
    Private _oldDefinitionFileName As String
    Private _oriDefinitionFileName As String

    ''' <summary>
    ''' Holds the fixed-width layout as the user typed it. SplitRecord only uses the positions of
    ''' the ";" marks in it. Characters other than ";" matter only because they count toward those
    ''' positions.
    ''' </summary>
    Private _curSampleRow As String
    Private _oldSampleRow As String
    Private _oriSampleRow As String

    Private _curIsFixedWidthFile As Boolean
    Private _oldIsFixedWidthFile As Boolean
    Private _oriIsFixedWidthFile As Boolean

    Private _curIsCarriageReturn As Boolean
    Private _oldIsCarriageReturn As Boolean
    Private _oriIsCarriageReturn As Boolean

    ''' <summary>
    ''' When True, ReadSourceRecords joins all lines and cuts records by length instead of taking
    ''' one record per line. The transaction row settings are then not used to pick records.
    ''' </summary>
    Private _curIsDelimited As Boolean
    Private _oldIsDelimited As Boolean
    Private _oriIsDelimited As Boolean

    ''' <summary>
    ''' A 1-based line number kept as text. It is turned into an Integer with Convert.ToInt32 when a
    ''' sample is read, so non-numeric text makes that conversion throw.
    ''' </summary>
    Private _curSampleRowNumber As String
    Private _oldSampleRowNumber As String
    Private _oriSampleRowNumber As String

    Private _curHeaderRowNumber As String
    Private _oldHeaderRowNumber As String
    Private _oriHeaderRowNumber As String

    ''' <summary>
    ''' The 1-based line of the first record. FirstTransactionRowNumber treats an empty value as 1.
    ''' The same number also shifts the row numbers shown in error messages.
    ''' </summary>
    Private _curTransactionStartRowNumber As String
    Private _oldTransactionStartRowNumber As String
    Private _oriTransactionStartRowNumber As String

    ''' <summary>
    ''' A 1-based character position in the joined file content where the first record starts.
    ''' Together with LenOfStartingCharacter, which gives each record's length, it drives the
    ''' length-based cutting in ReadSourceRecords.
    ''' </summary>
    Private _curStartingCharacterPos As String
    Private _oldStartingCharacterPos As String
    Private _oriStartingCharacterPos As String

    Private _curLenOfStartingCharacter As String
    Private _oldLenOfStartingCharacter As String
    Private _oriLenOfStartingCharacter As String

    Private _curIsHeaderAField As Boolean
    Private _oldIsHeaderAField As Boolean
    Private _oriIsHeaderAField As Boolean

    ''' <summary>
    ''' Holds the entry picked from a list, such as "&lt;Tab&gt;", "&lt;Space&gt;" or "Other", and
    ''' not always the character itself. GetDelimiter turns it into the character that is actually
    ''' split on.
    ''' </summary>
    Private _curDelimiterCharacter As String
    Private _oldDelimiterCharacter As String
    Private _oriDelimiterCharacter As String

    Private _curOtherSeparator As String
    Private _oldOtherSeparator As String
    Private _oriOtherSeparator As String

    Private _curEnclosureCharacter As String
    Private _oldEnclosureCharacter As String
    Private _oriEnclosureCharacter As String

    ''' <summary>
    ''' Holds either a single character or the entry "No Separator". ApplyRowFilters maps "No
    ''' Separator" to ".". DecimalSep leaves it out of its clash check because its length is not 1.
    ''' </summary>
    Private _curDecimalSeparator As String
    Private _oldDecimalSeparator As String
    Private _oriDecimalSeparator As String

    ''' <summary>
    ''' "No Separator" here means no group separator at all when ApplyRowFilters builds its parsing
    ''' culture.
    ''' </summary>
    Private _curThousandSeparator As String
    Private _oldThousandSeparator As String
    Private _oriThousandSeparator As String

    ''' <summary>
    ''' DateType and DateSeparator are always passed together to HelperModule, both to parse source
    ''' dates and to build the culture's date pattern.
    ''' </summary>
    Private _curDateType As String
    Private _oldDateType As String
    Private _oriDateType As String

    Private _curDateSeparator As String
    Private _oldDateSeparator As String
    Private _oriDateSeparator As String

    ''' <summary>
    ''' Passed along to IsDateDataType in every date parse in this class: for filter values, filter
    ''' columns and date formatting.
    ''' </summary>
    Private _curIsZeroInDate As Boolean
    Private _oldIsZeroInDate As Boolean
    Private _oriIsZeroInDate As Boolean

    ''' <summary>
    ''' Each of the three reference settings names a column in _SourceData.
    ''' ApplyReferenceFieldSetting reads row values by that name, so a name that matches no column
    ''' makes the duplicate check fail with an error.
    ''' </summary>
    Private _curDuplicateTxnRef1 As String
    Private _oldDuplicateTxnRef1 As String
    Private _oriDuplicateTxnRef1 As String

    Private _curDuplicateTxnRef2 As String
    Private _oldDuplicateTxnRef2 As String
    Private _oriDuplicateTxnRef2 As String

    Private _curDuplicateTxnRef3 As String
    Private _oldDuplicateTxnRef3 As String
    Private _oriDuplicateTxnRef3 As String

    Private _curIsAmountInDollars As Boolean
    Private _oldIsAmountInDollars As Boolean
    Private _oriIsAmountInDollars As Boolean

    Private _curIsAmountInCents As Boolean
    Private _oldIsAmountInCents As Boolean
    Private _oriIsAmountInCents As Boolean

    Private _curIsAdviceRecordForEveryRow As Boolean
    Private _oldIsAdviceRecordForEveryRow As Boolean
    Private _oriIsAdviceRecordForEveryRow As Boolean

    ''' <summary>
    ''' The after-character and delimited advice flags decide whether the AdviceChar and
    ''' AdviceDelimiter rules require their matching settings.
    ''' </summary>
    Private _curIsAdviceRecordAfterCharacter As Boolean
    Private _oldIsAdviceRecordAfterCharacter As Boolean
    Private _oriIsAdviceRecordAfterCharacter As Boolean

    Private _curIsAdviceRecordDelimited As Boolean
    Private _oldIsAdviceRecordDelimited As Boolean
    Private _oriIsAdviceRecordDelimited As Boolean

    Private _curAdviceRecordCharPos As String
    Private _oldAdviceRecordCharPos As String
    Private _oriAdviceRecordCharPos As String

    Private _curAdviceRecordDelimiter As String
    Private _oldAdviceRecordDelimiter As String
    Private _oriAdviceRecordDelimiter As String

    ''' <summary>
    ''' ApplyRowFilters passes "AND" to Filters.ConditionString when this flag is True and "OR"
    ''' otherwise. The OR flag itself is therefore not read there.
    ''' </summary>
    Private _curIsFilterConditionAND As Boolean
    Private _oldIsFilterConditionAND As Boolean
    Private _oriIsFilterConditionAND As Boolean

    Private _curIsFilterConditionOR As Boolean
    Private _oldIsFilterConditionOR As Boolean
    Private _oriIsFilterConditionOR As Boolean

    ''' <summary>
    ''' Column settings like this one hold 1-based field numbers as text. The matching indicator
    ''' settings hold the value that field must have. IsIndicatorFound compares them after trimming
    ''' and ignoring case.
    ''' </summary>
    Private _curPColumn As String
    Private _oldPColumn As String
    Private _oriPColumn As String

    Private _curPIndicator As String
    Private _oldPIndicator As String
    Private _oriPIndicator As String

    Private _curWColumn As String
    Private _oldWColumn As String
    Private _oriWColumn As String

    Private _curWIndicator As String
    Private _oldWIndicator As String
    Private _oriWIndicator As String

    Private _curIColumn As String
    Private _oldIColumn As String
    Private _oriIColumn As String

    Private _curIIndicator As String
    Private _oldIIndicator As String
    Private _oriIIndicator As String

    ''' <summary>
    ''' The collections have no _old or _ori copies, so BeginEdit, CancelEdit and ApplyEdit leave
    ''' them alone. WriteXml, ReadXml, Clone, Validate and IsValid all cover them. They are created
    ''' here, so a newly built instance never has them as Nothing.
    ''' </summary>
    Private _curFilters As New RowFilterCollection
    Private _curMapSourceFields As New MapSourceFieldCollection
    Private _curMapBankFields As New MapBankFieldCollection
    Private _curTranslatorSettings As New TranslatorSettingCollection
    Private _curEditableSettings As New EditableSettingCollection
    Private _curLookupSettings As New LookupSettingCollection
    Private _curCalculatedFields As New CalculatedFieldCollection
    Private _curStringManipulations As New StringManipulationCollection

    ''' <summary>
    ''' Nothing in this class assigns these six fields; the read-only properties below only expose
    ''' them.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As DateTime
    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime
    Private _oriModifiedBy As String
    Private _oriModifiedDate As DateTime

#End Region

    ''' <summary>
    ''' Initialize registers the validation rules and runs them before DataContainer points at
    ''' this object.
    ''' </summary>
    Public Sub New()
        Initialize()
        ' This assignment comes last. If Initialize throws, DataContainer still points at the
        ' instance built before this one.
        DataContainer = Me
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Boolean setters like this one raise OnPropertyChanged only when the value really changes, so
    ''' assigning the same value twice notifies once. The name passed to OnPropertyChanged must
    ''' match the property name for listeners that key on it. SaveToFile2 also copies this flag into
    ''' the summary list.
    ''' </summary>
    Public Property IsDraft() As Boolean
        Get
            Return _curIsDraft
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsDraft = value Then
                _curIsDraft = value
                OnPropertyChanged("IsDraft")
            End If
        End Set
    End Property

    ''' <summary>
    ''' String setters like this one trim any input that is not Nothing before comparing. " Pay "
    ''' and "Pay" are therefore the same value, and the second assignment raises nothing. In Visual
    ''' Basic, "=" on strings treats Nothing and "" as equal, so assigning "" over Nothing is silent
    ''' and leaves the field Nothing. LoadForMigrationText upper-cases this value to detect INDIA
    ''' and INDONESIA names.
    ''' </summary>
    Public Property OutputTemplateName() As String Implements ICommonTemplate.OutputTemplateName
        Get
            Return _curOutputTemplateName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curOutputTemplateName = value Then
                _curOutputTemplateName = value
                OnPropertyChanged("OutputTemplateName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checked by two rules registered in Initialize: a required-value rule and a RegExMatch rule
    ''' with a pattern of punctuation characters. SaveToFile2 copies it into the summary list.
    ''' </summary>
    Public Property CommonTemplateName() As String
        Get
            Return _curCommonTemplateName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curCommonTemplateName = value Then
                _curCommonTemplateName = value
                OnPropertyChanged("CommonTemplateName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copied into the TextTemplateList summary by SaveToFile2. Nothing else in this class reads
    ''' it.
    ''' </summary>
    Public Property IsEnabled() As Boolean
        Get
            Return _curIsEnabled
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsEnabled = value Then
                _curIsEnabled = value
                OnPropertyChanged("IsEnabled")
            End If
        End Set
    End Property

    Public Property SourceFileName() As String
        Get
            Return _curSourceFileName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curSourceFileName = value Then
                _curSourceFileName = value
                OnPropertyChanged("SourceFileName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposed through ICommonTemplate under the different name DefinitionFile, so interface
    ''' callers must use that name for the same value.
    ''' </summary>
    Public Property DefinitionFileName() As String Implements ICommonTemplate.DefinitionFile
        Get
            Return _curDefinitionFileName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDefinitionFileName = value Then
                _curDefinitionFileName = value
                OnPropertyChanged("DefinitionFileName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike most string settings, this setter does not trim. Leading and trailing characters keep
    ''' their places. SplitRecord counts positions in this text, so trimming would move every cut
    ''' point.
    ''' </summary>
    Public Property SampleRow() As String
        Get
            Return _curSampleRow
        End Get
        Set(ByVal value As String)
            If Not _curSampleRow = value Then
                _curSampleRow = value
                OnPropertyChanged("SampleRow")
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True, SplitRecord cuts by the SampleRow marks and ignores the delimiter and enclosure
    ''' settings completely.
    ''' </summary>
    Public Property IsFixedWidthFile() As Boolean
        Get
            Return _curIsFixedWidthFile
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsFixedWidthFile = value Then
                _curIsFixedWidthFile = value
                OnPropertyChanged("IsFixedWidthFile")
            End If
        End Set
    End Property

    Public Property IsCarriageReturn() As Boolean
        Get
            Return _curIsCarriageReturn
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsCarriageReturn = value Then
                _curIsCarriageReturn = value
                OnPropertyChanged("IsCarriageReturn")
            End If
        End Set
    End Property

    Public Property IsDelimited() As Boolean
        Get
            Return _curIsDelimited
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsDelimited = value Then
                _curIsDelimited = value
                OnPropertyChanged("IsDelimited")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed like the other row numbers, so " 5" still converts to 5 when the sample is read.
    ''' </summary>
    Public Property SampleRowNumber() As String
        Get
            Return _curSampleRowNumber
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curSampleRowNumber = value Then
                _curSampleRowNumber = value
                OnPropertyChanged("SampleRowNumber")
            End If
        End Set
    End Property

    Public Property HeaderRowNumber() As String
        Get
            Return _curHeaderRowNumber
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curHeaderRowNumber = value Then
                _curHeaderRowNumber = value
                OnPropertyChanged("HeaderRowNumber")
            End If
        End Set
    End Property

    Public Property TransactionStartRowNumber() As String
        Get
            Return _curTransactionStartRowNumber
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curTransactionStartRowNumber = value Then
                _curTransactionStartRowNumber = value
                OnPropertyChanged("TransactionStartRowNumber")
            End If
        End Set
    End Property

    Public Property StartingCharacterPos() As String
        Get
            Return _curStartingCharacterPos
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curStartingCharacterPos = value Then
                _curStartingCharacterPos = value
                OnPropertyChanged("StartingCharacterPos")
            End If
        End Set
    End Property

    Public Property LenOfStartingCharacter() As String
        Get
            Return _curLenOfStartingCharacter
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curLenOfStartingCharacter = value Then
                _curLenOfStartingCharacter = value
                OnPropertyChanged("LenOfStartingCharacter")
            End If
        End Set
    End Property

    Public Property IsHeaderAField() As Boolean
        Get
            Return _curIsHeaderAField
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsHeaderAField = value Then
                _curIsHeaderAField = value
                OnPropertyChanged("IsHeaderAField")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed, so a literal space typed here would become "". The "&lt;Space&gt;" entry is mapped
    ''' to a space by GetDelimiter. OtherSeparator keeps whitespace because its setter does not
    ''' trim.
    ''' </summary>
    Public Property DelimiterCharacter() As String
        Get
            Return _curDelimiterCharacter
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDelimiterCharacter = value Then
                _curDelimiterCharacter = value
                OnPropertyChanged("DelimiterCharacter")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used by GetDelimiter only when DelimiterCharacter is "Other". The value is not trimmed, so a
    ''' space or tab typed as a custom separator survives.
    ''' </summary>
    Public Property OtherSeparator() As String
        Get
            Return _curOtherSeparator
        End Get
        Set(ByVal value As String)
            If Not _curOtherSeparator = value Then
                _curOtherSeparator = value
                OnPropertyChanged("OtherSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' An empty value or "None" means no enclosure. "Single Quote(')" means a single quote.
    ''' GetEnclosureCharacter turns any other entry into a double quote.
    ''' </summary>
    Public Property EnclosureCharacter() As String
        Get
            Return _curEnclosureCharacter
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curEnclosureCharacter = value Then
                _curEnclosureCharacter = value
                OnPropertyChanged("EnclosureCharacter")
            End If
        End Set
    End Property

    Public Property DecimalSeparator() As String Implements ICommonTemplate.DecimalSeparator
        Get
            Return _curDecimalSeparator
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDecimalSeparator = value Then
                _curDecimalSeparator = value
                OnPropertyChanged("DecimalSeparator")
            End If
        End Set
    End Property

    Public Property ThousandSeparator() As String Implements ICommonTemplate.ThousandSeparator
        Get
            Return _curThousandSeparator
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curThousandSeparator = value Then
                _curThousandSeparator = value
                OnPropertyChanged("ThousandSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Part of the interface. It is combined with DateSeparator into the date pattern that
    ''' ApplyRowFilters sets on the thread culture.
    ''' </summary>
    Public Property DateType() As String Implements ICommonTemplate.DateType
        Get
            Return _curDateType
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDateType = value Then
                _curDateType = value
                OnPropertyChanged("DateType")
            End If
        End Set
    End Property

    Public Property DateSeparator() As String Implements ICommonTemplate.DateSeparator
        Get
            Return _curDateSeparator
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDateSeparator = value Then
                _curDateSeparator = value
                OnPropertyChanged("DateSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposed through ICommonTemplate as IsZerosInDate, a slightly different name from this
    ''' property.
    ''' </summary>
    Public Property IsZeroInDate() As Boolean Implements ICommonTemplate.IsZerosInDate
        Get
            Return _curIsZeroInDate
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsZeroInDate = value Then
                _curIsZeroInDate = value
                OnPropertyChanged("IsZeroInDate")
            End If
        End Set
    End Property

    Public Property DuplicateTxnRef1() As String Implements ICommonTemplate.TransactionReferenceField1
        Get
            Return _curDuplicateTxnRef1
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDuplicateTxnRef1 = value Then
                _curDuplicateTxnRef1 = value
                OnPropertyChanged("DuplicateTxnRef1")
            End If
        End Set
    End Property

    Public Property DuplicateTxnRef2() As String Implements ICommonTemplate.TransactionReferenceField2
        Get
            Return _curDuplicateTxnRef2
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDuplicateTxnRef2 = value Then
                _curDuplicateTxnRef2 = value
                OnPropertyChanged("DuplicateTxnRef2")
            End If
        End Set
    End Property

    Public Property DuplicateTxnRef3() As String Implements ICommonTemplate.TransactionReferenceField3
        Get
            Return _curDuplicateTxnRef3
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curDuplicateTxnRef3 = value Then
                _curDuplicateTxnRef3 = value
                OnPropertyChanged("DuplicateTxnRef3")
            End If
        End Set
    End Property

    Public Property IsAmountInDollars() As Boolean Implements ICommonTemplate.IsAmountInDollars
        Get
            Return _curIsAmountInDollars
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsAmountInDollars = value Then
                _curIsAmountInDollars = value
                OnPropertyChanged("IsAmountInDollars")
            End If
        End Set
    End Property

    Public Property IsAmountInCents() As Boolean Implements ICommonTemplate.IsAmountInCents
        Get
            Return _curIsAmountInCents
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsAmountInCents = value Then
                _curIsAmountInCents = value
                OnPropertyChanged("IsAmountInCents")
            End If
        End Set
    End Property

    Public Property IsAdviceRecordForEveryRow() As Boolean Implements ICommonTemplate.IsAdviceRecordForEveryRow
        Get
            Return _curIsAdviceRecordForEveryRow
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsAdviceRecordForEveryRow = value Then
                _curIsAdviceRecordForEveryRow = value
                OnPropertyChanged("IsAdviceRecordForEveryRow")
            End If
        End Set
    End Property

    Public Property IsAdviceRecordAfterCharacter() As Boolean Implements ICommonTemplate.IsAdviceRecordAfterChar
        Get
            Return _curIsAdviceRecordAfterCharacter
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsAdviceRecordAfterCharacter = value Then
                _curIsAdviceRecordAfterCharacter = value
                OnPropertyChanged("IsAdviceRecordAfterCharacter")
            End If
        End Set
    End Property

    Public Property IsAdviceRecordDelimited() As Boolean Implements ICommonTemplate.IsAdviceRecordDelimited
        Get
            Return _curIsAdviceRecordDelimited
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsAdviceRecordDelimited = value Then
                _curIsAdviceRecordDelimited = value
                OnPropertyChanged("IsAdviceRecordDelimited")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposed through the interface as AdviceRecordChar. The AdviceChar rule requires it only
    ''' while IsAdviceRecordAfterCharacter is True.
    ''' </summary>
    Public Property AdviceRecordCharPos() As String Implements ICommonTemplate.AdviceRecordChar
        Get
            Return _curAdviceRecordCharPos
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curAdviceRecordCharPos = value Then
                _curAdviceRecordCharPos = value
                OnPropertyChanged("AdviceRecordCharPos")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The AdviceDelimiter rule requires this value only while IsAdviceRecordDelimited is True.
    ''' </summary>
    Public Property AdviceRecordDelimiter() As String Implements ICommonTemplate.AdviceRecordDelimiter
        Get
            Return _curAdviceRecordDelimiter
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curAdviceRecordDelimiter = value Then
                _curAdviceRecordDelimiter = value
                OnPropertyChanged("AdviceRecordDelimiter")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only this flag decides how the filter conditions are joined. The OR property below is stored
    ''' and saved but is not consulted by ApplyRowFilters.
    ''' </summary>
    Public Property IsFilterConditionAND() As Boolean Implements ICommonTemplate.IsFilterConditionAND
        Get
            Return _curIsFilterConditionAND
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsFilterConditionAND = value Then
                _curIsFilterConditionAND = value
                OnPropertyChanged("IsFilterConditionAND")
            End If
        End Set
    End Property

    Public Property IsFilterConditionOR() As Boolean
        Get
            Return _curIsFilterConditionOR
        End Get
        Set(ByVal value As Boolean)
            If Not _curIsFilterConditionOR = value Then
                _curIsFilterConditionOR = value
                OnPropertyChanged("IsFilterConditionOR")
            End If
        End Set
    End Property

    Public Property PColumn() As String
        Get
            Return _curPColumn
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curPColumn = value Then
                _curPColumn = value
                OnPropertyChanged("PColumn")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compared with the trimmed field value, ignoring case. For example, "p" matches a field
    ''' holding " P ".
    ''' </summary>
    Public Property PIndicator() As String
        Get
            Return _curPIndicator
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curPIndicator = value Then
                _curPIndicator = value
                OnPropertyChanged("PIndicator")
            End If
        End Set
    End Property

    Public Property WColumn() As String
        Get
            Return _curWColumn
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curWColumn = value Then
                _curWColumn = value
                OnPropertyChanged("WColumn")
            End If
        End Set
    End Property

    Public Property WIndicator() As String
        Get
            Return _curWIndicator
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curWIndicator = value Then
                _curWIndicator = value
                OnPropertyChanged("WIndicator")
            End If
        End Set
    End Property

    Public Property IColumn() As String
        Get
            Return _curIColumn
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curIColumn = value Then
                _curIColumn = value
                OnPropertyChanged("IColumn")
            End If
        End Set
    End Property

    Public Property IIndicator() As String
        Get
            Return _curIIndicator
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curIIndicator = value Then
                _curIIndicator = value
                OnPropertyChanged("IIndicator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hands out the live collection, which callers change in place;
    ''' ClearSourceFieldDependantCollections empties it. There is no setter, so within this class
    ''' only Clone replaces the collection object itself.
    ''' </summary>
    Public ReadOnly Property Filters() As RowFilterCollection Implements ICommonTemplate.Filters
        Get
            Return _curFilters
        End Get
    End Property

    ''' <summary>
    ''' The order of these fields sets the column order of the plain preview table.
    ''' PrepareForPreview fills values by position, so this order must match the order of fields in
    ''' each record.
    ''' </summary>
    Public ReadOnly Property MapSourceFields() As MapSourceFieldCollection Implements ICommonTemplate.MapSourceFields
        Get
            Return _curMapSourceFields
        End Get
    End Property

    ''' <summary>
    ''' LoadForMigrationText inserts and removes entries through the field directly. Date and number
    ''' formatting scan this list, in order, to find the bank field that a source column maps to.
    ''' </summary>
    Public ReadOnly Property MapBankFields() As MapBankFieldCollection Implements ICommonTemplate.MapBankFields
        Get
            Return _curMapBankFields
        End Get
    End Property

    Public ReadOnly Property TranslatorSettings() As TranslatorSettingCollection Implements ICommonTemplate.TranslatorSettings
        Get
            Return _curTranslatorSettings
        End Get
    End Property

    Public ReadOnly Property EditableSettings() As EditableSettingCollection Implements ICommonTemplate.EditableSettings
        Get
            Return _curEditableSettings
        End Get
    End Property

    Public ReadOnly Property LookupSettings() As LookupSettingCollection Implements ICommonTemplate.LookupSettings
        Get
            Return _curLookupSettings
        End Get
    End Property

    Public ReadOnly Property CalculatedFields() As CalculatedFieldCollection Implements ICommonTemplate.CalculatedFields
        Get
            Return _curCalculatedFields
        End Get
    End Property

    Public ReadOnly Property StringManipulations() As StringManipulationCollection Implements ICommonTemplate.StringManipulations
        Get
            Return _curStringManipulations
        End Get
    End Property

    Public ReadOnly Property CreatedBy() As String
        Get
            Return _curCreatedBy
        End Get
    End Property

    Public ReadOnly Property CreatedDate() As DateTime
        Get
            Return _curCreatedDate
        End Get
    End Property

    Public ReadOnly Property ModifiedBy() As String
        Get
            Return _curModifiedBy
        End Get
    End Property

    Public ReadOnly Property ModifiedDate() As DateTime
        Get
            Return _curModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' Returns the applied value of the modifier. No method in this class writes it.
    ''' </summary>
    Public ReadOnly Property OriginalModifiedBy() As String
        Get
            Return _oriModifiedBy
        End Get
    End Property

    Public ReadOnly Property OriginalModifiedDate() As DateTime
        Get
            Return _oriModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' Set only by PrepareForPreview; Nothing before the first preview.
    ''' </summary>
    Public ReadOnly Property SourceData() As DataTable Implements ICommonTemplate.SourceData
        Get
            Return _SourceData
        End Get
    End Property

    ''' <summary>
    ''' Nothing until PrepareForPreview passes its first checks. After that, it is the default view
    ''' of the last table placed in _SourceData.
    ''' </summary>
    Public ReadOnly Property FilteredSourceData() As DataView Implements ICommonTemplate.FilteredSourceData
        Get
            Return _FilteredSourceData
        End Get
    End Property

    ''' <summary>
    ''' Sets the base dirty flag directly, with no change notification.
    ''' </summary>
    Public Sub SetDirty(ByVal value As Boolean)
        _isDirty = value
    End Sub

#End Region

#Region "Transactions Methods"

    ''' <summary>
    ''' Commits the current values as the originals and clears the dirty flag. Collections are
    ''' not part of any snapshot.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        ' Only scalar settings are copied. The _old values stay as they were, so a CancelEdit
        ' after ApplyEdit still returns to the BeginEdit snapshot, not to the applied values.
        _oriIsDraft = _curIsDraft
        _oriOutputTemplateName = _curOutputTemplateName
        _oriCommonTemplateName = _curCommonTemplateName
        _oriIsEnabled = _curIsEnabled
        _oriSourceFileName = _curSourceFileName
        _oriDefinitionFileName = _curDefinitionFileName
        _oriSampleRow = _curSampleRow
        _oriIsFixedWidthFile = _curIsFixedWidthFile
        _oriIsCarriageReturn = _curIsCarriageReturn
        _oriIsDelimited = _curIsDelimited
        _oriSampleRowNumber = _curSampleRowNumber
        _oriHeaderRowNumber = _curHeaderRowNumber
        _oriTransactionStartRowNumber = _curTransactionStartRowNumber
        _oriStartingCharacterPos = _curStartingCharacterPos
        _oriLenOfStartingCharacter = _curLenOfStartingCharacter
        _oriIsHeaderAField = _curIsHeaderAField
        _oriDelimiterCharacter = _curDelimiterCharacter
        _oriOtherSeparator = _curOtherSeparator
        _oriEnclosureCharacter = _curEnclosureCharacter
        _oriDecimalSeparator = _curDecimalSeparator
        _oriThousandSeparator = _curThousandSeparator
        _oriDateType = _curDateType
        _oriDateSeparator = _curDateSeparator
        _oriIsZeroInDate = _curIsZeroInDate
        _oriDuplicateTxnRef1 = _curDuplicateTxnRef1
        _oriDuplicateTxnRef2 = _curDuplicateTxnRef2
        _oriDuplicateTxnRef3 = _curDuplicateTxnRef3
        _oriIsAmountInDollars = _curIsAmountInDollars
        _oriIsAmountInCents = _curIsAmountInCents
        _oriIsAdviceRecordForEveryRow = _curIsAdviceRecordForEveryRow
        _oriIsAdviceRecordAfterCharacter = _curIsAdviceRecordAfterCharacter
        _oriIsAdviceRecordDelimited = _curIsAdviceRecordDelimited
        _oriAdviceRecordCharPos = _curAdviceRecordCharPos
        _oriAdviceRecordDelimiter = _curAdviceRecordDelimiter
        _oriIsFilterConditionAND = _curIsFilterConditionAND
        _oriIsFilterConditionOR = _curIsFilterConditionOR
        _oriPColumn = _curPColumn
        _oriPIndicator = _curPIndicator
        _oriWColumn = _curWColumn
        _oriWIndicator = _curWIndicator
        _oriIColumn = _curIColumn
        _oriIIndicator = _curIIndicator

        _isDirty = False
    End Sub

    ''' <summary>
    ''' Takes the snapshot that CancelEdit restores. A second call replaces the first snapshot. The
    ''' dirty flag is not touched here, and CancelEdit does not reset it either.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldIsDraft = _curIsDraft
        _oldOutputTemplateName = _curOutputTemplateName
        _oldCommonTemplateName = _curCommonTemplateName
        _oldIsEnabled = _curIsEnabled
        _oldSourceFileName = _curSourceFileName
        _oldDefinitionFileName = _curDefinitionFileName
        _oldSampleRow = _curSampleRow
        _oldIsFixedWidthFile = _curIsFixedWidthFile
        _oldIsCarriageReturn = _curIsCarriageReturn
        _oldIsDelimited = _curIsDelimited
        _oldSampleRowNumber = _curSampleRowNumber
        _oldHeaderRowNumber = _curHeaderRowNumber
        _oldTransactionStartRowNumber = _curTransactionStartRowNumber
        _oldStartingCharacterPos = _curStartingCharacterPos
        _oldLenOfStartingCharacter = _curLenOfStartingCharacter
        _oldIsHeaderAField = _curIsHeaderAField
        _oldDelimiterCharacter = _curDelimiterCharacter
        _oldOtherSeparator = _curOtherSeparator
        _oldEnclosureCharacter = _curEnclosureCharacter
        _oldDecimalSeparator = _curDecimalSeparator
        _oldThousandSeparator = _curThousandSeparator
        _oldDateType = _curDateType
        _oldDateSeparator = _curDateSeparator
        _oldIsZeroInDate = _curIsZeroInDate
        _oldDuplicateTxnRef1 = _curDuplicateTxnRef1
        _oldDuplicateTxnRef2 = _curDuplicateTxnRef2
        _oldDuplicateTxnRef3 = _curDuplicateTxnRef3
        _oldIsAmountInDollars = _curIsAmountInDollars
        _oldIsAmountInCents = _curIsAmountInCents
        _oldIsAdviceRecordForEveryRow = _curIsAdviceRecordForEveryRow
        _oldIsAdviceRecordAfterCharacter = _curIsAdviceRecordAfterCharacter
        _oldIsAdviceRecordDelimited = _curIsAdviceRecordDelimited
        _oldAdviceRecordCharPos = _curAdviceRecordCharPos
        _oldAdviceRecordDelimiter = _curAdviceRecordDelimiter
        _oldIsFilterConditionAND = _curIsFilterConditionAND
        _oldIsFilterConditionOR = _curIsFilterConditionOR
        _oldPColumn = _curPColumn
        _oldPIndicator = _curPIndicator
        _oldWColumn = _curWColumn
        _oldWIndicator = _curWIndicator
        _oldIColumn = _curIColumn
        _oldIIndicator = _curIIndicator
    End Sub

    ''' <summary>
    ''' Restores the BeginEdit snapshot without change notifications.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        ' Values go straight into the fields, so bound views are not notified and must refresh on
        ' their own. Collections keep any edits made since BeginEdit.
        _curIsDraft = _oldIsDraft
        _curOutputTemplateName = _oldOutputTemplateName
        _curCommonTemplateName = _oldCommonTemplateName
        _curIsEnabled = _oldIsEnabled
        _curSourceFileName = _oldSourceFileName
        _curDefinitionFileName = _oldDefinitionFileName
        _curSampleRow = _oldSampleRow
        _curIsFixedWidthFile = _oldIsFixedWidthFile
        _curIsCarriageReturn = _oldIsCarriageReturn
        _curIsDelimited = _oldIsDelimited
        _curSampleRowNumber = _oldSampleRowNumber
        _curHeaderRowNumber = _oldHeaderRowNumber
        _curTransactionStartRowNumber = _oldTransactionStartRowNumber
        _curStartingCharacterPos = _oldStartingCharacterPos
        _curLenOfStartingCharacter = _oldLenOfStartingCharacter
        _curIsHeaderAField = _oldIsHeaderAField
        _curDelimiterCharacter = _oldDelimiterCharacter
        _curOtherSeparator = _oldOtherSeparator
        _curEnclosureCharacter = _oldEnclosureCharacter
        _curDecimalSeparator = _oldDecimalSeparator
        _curThousandSeparator = _oldThousandSeparator
        _curDateType = _oldDateType
        _curDateSeparator = _oldDateSeparator
        _curIsZeroInDate = _oldIsZeroInDate
        _curDuplicateTxnRef1 = _oldDuplicateTxnRef1
        _curDuplicateTxnRef2 = _oldDuplicateTxnRef2
        _curDuplicateTxnRef3 = _oldDuplicateTxnRef3
        _curIsAmountInDollars = _oldIsAmountInDollars
        _curIsAmountInCents = _oldIsAmountInCents
        _curIsAdviceRecordForEveryRow = _oldIsAdviceRecordForEveryRow
        _curIsAdviceRecordAfterCharacter = _oldIsAdviceRecordAfterCharacter
        _curIsAdviceRecordDelimited = _oldIsAdviceRecordDelimited
        _curAdviceRecordCharPos = _oldAdviceRecordCharPos
        _curAdviceRecordDelimiter = _oldAdviceRecordDelimiter
        _curIsFilterConditionAND = _oldIsFilterConditionAND
        _curIsFilterConditionOR = _oldIsFilterConditionOR
        _curPColumn = _oldPColumn
        _curPIndicator = _oldPIndicator
        _curWColumn = _oldWColumn
        _curWIndicator = _oldWIndicator
        _curIColumn = _oldIColumn
        _curIIndicator = _oldIIndicator
    End Sub

#End Region

#Region "Custom Serialization methods"

    ''' <summary>
    ''' Reads elements in exactly the order WriteXml writes them; the collections come after the
    ''' scalar settings.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)

        Try

            ' The base part is read first. This matches WriteXml, which writes the base part
            ' before these elements.
            MyBase.ReadXml(reader)

            ' The element names here must match the names used in WriteXml exactly, and they
            ' follow the same cur, old, ori order for each setting. Boolean fields take the
            ' returned value through Visual Basic's implicit conversion.
            _curIsDraft = ReadXMLElement(reader, "_curIsDraft")
            _oldIsDraft = ReadXMLElement(reader, "_oldIsDraft")
            _oriIsDraft = ReadXMLElement(reader, "_oriIsDraft")
            _curOutputTemplateName = ReadXMLElement(reader, "_curOutputTemplateName")
            _oldOutputTemplateName = ReadXMLElement(reader, "_oldOutputTemplateName")
            _oriOutputTemplateName = ReadXMLElement(reader, "_oriOutputTemplateName")
            _curCommonTemplateName = ReadXMLElement(reader, "_curCommonTemplateName")
            _oldCommonTemplateName = ReadXMLElement(reader, "_oldCommonTemplateName")
            _oriCommonTemplateName = ReadXMLElement(reader, "_oriCommonTemplateName")
            _curIsEnabled = ReadXMLElement(reader, "_curIsEnabled")
            _oldIsEnabled = ReadXMLElement(reader, "_oldIsEnabled")
            _oriIsEnabled = ReadXMLElement(reader, "_oriIsEnabled")
            _curSourceFileName = ReadXMLElement(reader, "_curSourceFileName")
            _oldSourceFileName = ReadXMLElement(reader, "_oldSourceFileName")
            _oriSourceFileName = ReadXMLElement(reader, "_oriSourceFileName")
            _curDefinitionFileName = ReadXMLElement(reader, "_curDefinitionFileName")
            _oldDefinitionFileName = ReadXMLElement(reader, "_oldDefinitionFileName")
            _oriDefinitionFileName = ReadXMLElement(reader, "_oriDefinitionFileName")
            _curSampleRow = ReadXMLElement(reader, "_curSampleRow")
            _oldSampleRow = ReadXMLElement(reader, "_oldSampleRow")
            _oriSampleRow = ReadXMLElement(reader, "_oriSampleRow")
            _curIsFixedWidthFile = ReadXMLElement(reader, "_curIsFixedWidthFile")
            _oldIsFixedWidthFile = ReadXMLElement(reader, "_oldIsFixedWidthFile")
            _oriIsFixedWidthFile = ReadXMLElement(reader, "_oriIsFixedWidthFile")
            _curIsCarriageReturn = ReadXMLElement(reader, "_curIsCarriageReturn")
            _oldIsCarriageReturn = ReadXMLElement(reader, "_oldIsCarriageReturn")
            _oriIsCarriageReturn = ReadXMLElement(reader, "_oriIsCarriageReturn")
            _curIsDelimited = ReadXMLElement(reader, "_curIsDelimited")
            _oldIsDelimited = ReadXMLElement(reader, "_oldIsDelimited")
            _oriIsDelimited = ReadXMLElement(reader, "_oriIsDelimited")
            _curSampleRowNumber = ReadXMLElement(reader, "_curSampleRowNumber")
            _oldSampleRowNumber = ReadXMLElement(reader, "_oldSampleRowNumber")
            _oriSampleRowNumber = ReadXMLElement(reader, "_oriSampleRowNumber")
            _curHeaderRowNumber = ReadXMLElement(reader, "_curHeaderRowNumber")
            _oldHeaderRowNumber = ReadXMLElement(reader, "_oldHeaderRowNumber")
            _oriHeaderRowNumber = ReadXMLElement(reader, "_oriHeaderRowNumber")
            _curTransactionStartRowNumber = ReadXMLElement(reader, "_curTransactionStartRowNumber")
            _oldTransactionStartRowNumber = ReadXMLElement(reader, "_oldTransactionStartRowNumber")
            _oriTransactionStartRowNumber = ReadXMLElement(reader, "_oriTransactionStartRowNumber")
            _curStartingCharacterPos = ReadXMLElement(reader, "_curStartingCharacterPos")
            _oldStartingCharacterPos = ReadXMLElement(reader, "_oldStartingCharacterPos")
            _oriStartingCharacterPos = ReadXMLElement(reader, "_oriStartingCharacterPos")
            _curLenOfStartingCharacter = ReadXMLElement(reader, "_curLenOfStartingCharacter")
            _oldLenOfStartingCharacter = ReadXMLElement(reader, "_oldLenOfStartingCharacter")
            _oriLenOfStartingCharacter = ReadXMLElement(reader, "_oriLenOfStartingCharacter")
            _curIsHeaderAField = ReadXMLElement(reader, "_curIsHeaderAField")
            _oldIsHeaderAField = ReadXMLElement(reader, "_oldIsHeaderAField")
            _oriIsHeaderAField = ReadXMLElement(reader, "_oriIsHeaderAField")
            _curDelimiterCharacter = ReadXMLElement(reader, "_curDelimiterCharacter")
            _oldDelimiterCharacter = ReadXMLElement(reader, "_oldDelimiterCharacter")
            _oriDelimiterCharacter = ReadXMLElement(reader, "_oriDelimiterCharacter")
            _curOtherSeparator = ReadXMLElement(reader, "_curOtherSeparator")
            _oldOtherSeparator = ReadXMLElement(reader, "_oldOtherSeparator")
            _oriOtherSeparator = ReadXMLElement(reader, "_oriOtherSeparator")
            _curEnclosureCharacter = ReadXMLElement(reader, "_curEnclosureCharacter")
            _oldEnclosureCharacter = ReadXMLElement(reader, "_oldEnclosureCharacter")
            _oriEnclosureCharacter = ReadXMLElement(reader, "_oriEnclosureCharacter")
            _curDecimalSeparator = ReadXMLElement(reader, "_curDecimalSeparator")
            _oldDecimalSeparator = ReadXMLElement(reader, "_oldDecimalSeparator")
            _oriDecimalSeparator = ReadXMLElement(reader, "_oriDecimalSeparator")
            _curThousandSeparator = ReadXMLElement(reader, "_curThousandSeparator")
            _oldThousandSeparator = ReadXMLElement(reader, "_oldThousandSeparator")
            _oriThousandSeparator = ReadXMLElement(reader, "_oriThousandSeparator")
            _curDateType = ReadXMLElement(reader, "_curDateType")
            _oldDateType = ReadXMLElement(reader, "_oldDateType")
            _oriDateType = ReadXMLElement(reader, "_oriDateType")
            _curDateSeparator = ReadXMLElement(reader, "_curDateSeparator")
            _oldDateSeparator = ReadXMLElement(reader, "_oldDateSeparator")
            _oriDateSeparator = ReadXMLElement(reader, "_oriDateSeparator")
            _curIsZeroInDate = ReadXMLElement(reader, "_curIsZeroInDate")
            _oldIsZeroInDate = ReadXMLElement(reader, "_oldIsZeroInDate")
            _oriIsZeroInDate = ReadXMLElement(reader, "_oriIsZeroInDate")
            _curDuplicateTxnRef1 = ReadXMLElement(reader, "_curDuplicateTxnRef1")
            _oldDuplicateTxnRef1 = ReadXMLElement(reader, "_oldDuplicateTxnRef1")
            _oriDuplicateTxnRef1 = ReadXMLElement(reader, "_oriDuplicateTxnRef1")
            _curDuplicateTxnRef2 = ReadXMLElement(reader, "_curDuplicateTxnRef2")
            _oldDuplicateTxnRef2 = ReadXMLElement(reader, "_oldDuplicateTxnRef2")
            _oriDuplicateTxnRef2 = ReadXMLElement(reader, "_oriDuplicateTxnRef2")
            _curDuplicateTxnRef3 = ReadXMLElement(reader, "_curDuplicateTxnRef3")
            _oldDuplicateTxnRef3 = ReadXMLElement(reader, "_oldDuplicateTxnRef3")
            _oriDuplicateTxnRef3 = ReadXMLElement(reader, "_oriDuplicateTxnRef3")
            _curIsAmountInDollars = ReadXMLElement(reader, "_curIsAmountInDollars")
            _oldIsAmountInDollars = ReadXMLElement(reader, "_oldIsAmountInDollars")
            _oriIsAmountInDollars = ReadXMLElement(reader, "_oriIsAmountInDollars")
            _curIsAmountInCents = ReadXMLElement(reader, "_curIsAmountInCents")
            _oldIsAmountInCents = ReadXMLElement(reader, "_oldIsAmountInCents")
            _oriIsAmountInCents = ReadXMLElement(reader, "_oriIsAmountInCents")
            _curIsAdviceRecordForEveryRow = ReadXMLElement(reader, "_curIsAdviceRecordForEveryRow")
            _oldIsAdviceRecordForEveryRow = ReadXMLElement(reader, "_oldIsAdviceRecordForEveryRow")
            _oriIsAdviceRecordForEveryRow = ReadXMLElement(reader, "_oriIsAdviceRecordForEveryRow")
            _curIsAdviceRecordAfterCharacter = ReadXMLElement(reader, "_curIsAdviceRecordAfterCharacter")
            _oldIsAdviceRecordAfterCharacter = ReadXMLElement(reader, "_oldIsAdviceRecordAfterCharacter")
            _oriIsAdviceRecordAfterCharacter = ReadXMLElement(reader, "_oriIsAdviceRecordAfterCharacter")
            _curIsAdviceRecordDelimited = ReadXMLElement(reader, "_curIsAdviceRecordDelimited")
            _oldIsAdviceRecordDelimited = ReadXMLElement(reader, "_oldIsAdviceRecordDelimited")
            _oriIsAdviceRecordDelimited = ReadXMLElement(reader, "_oriIsAdviceRecordDelimited")
            _curAdviceRecordCharPos = ReadXMLElement(reader, "_curAdviceRecordCharPos")
            _oldAdviceRecordCharPos = ReadXMLElement(reader, "_oldAdviceRecordCharPos")
            _oriAdviceRecordCharPos = ReadXMLElement(reader, "_oriAdviceRecordCharPos")
            _curAdviceRecordDelimiter = ReadXMLElement(reader, "_curAdviceRecordDelimiter")
            _oldAdviceRecordDelimiter = ReadXMLElement(reader, "_oldAdviceRecordDelimiter")
            _oriAdviceRecordDelimiter = ReadXMLElement(reader, "_oriAdviceRecordDelimiter")
            _curIsFilterConditionAND = ReadXMLElement(reader, "_curIsFilterConditionAND")
            _oldIsFilterConditionAND = ReadXMLElement(reader, "_oldIsFilterConditionAND")
            _oriIsFilterConditionAND = ReadXMLElement(reader, "_oriIsFilterConditionAND")
            _curIsFilterConditionOR = ReadXMLElement(reader, "_curIsFilterConditionOR")
            _oldIsFilterConditionOR = ReadXMLElement(reader, "_oldIsFilterConditionOR")
            _oriIsFilterConditionOR = ReadXMLElement(reader, "_oriIsFilterConditionOR")
            _curPColumn = ReadXMLElement(reader, "_curPColumn")
            _oldPColumn = ReadXMLElement(reader, "_oldPColumn")
            _oriPColumn = ReadXMLElement(reader, "_oriPColumn")
            _curPIndicator = ReadXMLElement(reader, "_curPIndicator")
            _oldPIndicator = ReadXMLElement(reader, "_oldPIndicator")
            _oriPIndicator = ReadXMLElement(reader, "_oriPIndicator")
            _curWColumn = ReadXMLElement(reader, "_curWColumn")
            _oldWColumn = ReadXMLElement(reader, "_oldWColumn")
            _oriWColumn = ReadXMLElement(reader, "_oriWColumn")
            _curWIndicator = ReadXMLElement(reader, "_curWIndicator")
            _oldWIndicator = ReadXMLElement(reader, "_oldWIndicator")
            _oriWIndicator = ReadXMLElement(reader, "_oriWIndicator")
            _curIColumn = ReadXMLElement(reader, "_curIColumn")
            _oldIColumn = ReadXMLElement(reader, "_oldIColumn")
            _oriIColumn = ReadXMLElement(reader, "_oriIColumn")
            _curIIndicator = ReadXMLElement(reader, "_curIIndicator")
            _oldIIndicator = ReadXMLElement(reader, "_oldIIndicator")
            _oriIIndicator = ReadXMLElement(reader, "_oriIIndicator")
            ' Each collection reads its own part of the stream. They must be read in the same
            ' order WriteXml writes them, starting with the filters.
            _curFilters.ReadXml(reader)
            _curMapSourceFields.ReadXml(reader)
            _curMapBankFields.ReadXml(reader)
            _curTranslatorSettings.ReadXml(reader)
            _curEditableSettings.ReadXml(reader)
            _curLookupSettings.ReadXml(reader)
            _curCalculatedFields.ReadXml(reader)
            _curStringManipulations.ReadXml(reader)

            ' Consumes the end tag of this object's element, so the reader is positioned after the
            ' object for whatever reads next.
            reader.ReadEndElement()

        Catch ex As Exception
            ' The user sees the message, and then the exception is rethrown with Throw. This keeps
            ' the original stack trace for callers, and loading still fails.
            MessageBox.Show(ex.Message)
            Throw
        End Try

    End Sub

    Protected Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)

        ' The base part is written first. ReadXml reads in the same order.
        MyBase.WriteXml(writer)

        ' Each setting is written as three elements: current, before-edit and applied. A loaded
        ' template therefore comes back with its full edit state, not just the current values.
        WriteXmlElement(writer, "_curIsDraft", _curIsDraft)
        WriteXmlElement(writer, "_oldIsDraft", _oldIsDraft)
        WriteXmlElement(writer, "_oriIsDraft", _oriIsDraft)
        WriteXmlElement(writer, "_curOutputTemplateName", _curOutputTemplateName)
        WriteXmlElement(writer, "_oldOutputTemplateName", _oldOutputTemplateName)
        WriteXmlElement(writer, "_oriOutputTemplateName", _oriOutputTemplateName)
        WriteXmlElement(writer, "_curCommonTemplateName", _curCommonTemplateName)
        WriteXmlElement(writer, "_oldCommonTemplateName", _oldCommonTemplateName)
        WriteXmlElement(writer, "_oriCommonTemplateName", _oriCommonTemplateName)
        WriteXmlElement(writer, "_curIsEnabled", _curIsEnabled)
        WriteXmlElement(writer, "_oldIsEnabled", _oldIsEnabled)
        WriteXmlElement(writer, "_oriIsEnabled", _oriIsEnabled)
        WriteXmlElement(writer, "_curSourceFileName", _curSourceFileName)
        WriteXmlElement(writer, "_oldSourceFileName", _oldSourceFileName)
        WriteXmlElement(writer, "_oriSourceFileName", _oriSourceFileName)
        WriteXmlElement(writer, "_curDefinitionFileName", _curDefinitionFileName)
        WriteXmlElement(writer, "_oldDefinitionFileName", _oldDefinitionFileName)
        WriteXmlElement(writer, "_oriDefinitionFileName", _oriDefinitionFileName)
        WriteXmlElement(writer, "_curSampleRow", _curSampleRow)
        WriteXmlElement(writer, "_oldSampleRow", _oldSampleRow)
        WriteXmlElement(writer, "_oriSampleRow", _oriSampleRow)
        WriteXmlElement(writer, "_curIsFixedWidthFile", _curIsFixedWidthFile)
        WriteXmlElement(writer, "_oldIsFixedWidthFile", _oldIsFixedWidthFile)
        WriteXmlElement(writer, "_oriIsFixedWidthFile", _oriIsFixedWidthFile)
        WriteXmlElement(writer, "_curIsCarriageReturn", _curIsCarriageReturn)
        WriteXmlElement(writer, "_oldIsCarriageReturn", _oldIsCarriageReturn)
        WriteXmlElement(writer, "_oriIsCarriageReturn", _oriIsCarriageReturn)
        WriteXmlElement(writer, "_curIsDelimited", _curIsDelimited)
        WriteXmlElement(writer, "_oldIsDelimited", _oldIsDelimited)
        WriteXmlElement(writer, "_oriIsDelimited", _oriIsDelimited)
        WriteXmlElement(writer, "_curSampleRowNumber", _curSampleRowNumber)
        WriteXmlElement(writer, "_oldSampleRowNumber", _oldSampleRowNumber)
        WriteXmlElement(writer, "_oriSampleRowNumber", _oriSampleRowNumber)
        WriteXmlElement(writer, "_curHeaderRowNumber", _curHeaderRowNumber)
        WriteXmlElement(writer, "_oldHeaderRowNumber", _oldHeaderRowNumber)
        WriteXmlElement(writer, "_oriHeaderRowNumber", _oriHeaderRowNumber)
        WriteXmlElement(writer, "_curTransactionStartRowNumber", _curTransactionStartRowNumber)
        WriteXmlElement(writer, "_oldTransactionStartRowNumber", _oldTransactionStartRowNumber)
        WriteXmlElement(writer, "_oriTransactionStartRowNumber", _oriTransactionStartRowNumber)
        WriteXmlElement(writer, "_curStartingCharacterPos", _curStartingCharacterPos)
        WriteXmlElement(writer, "_oldStartingCharacterPos", _oldStartingCharacterPos)
        WriteXmlElement(writer, "_oriStartingCharacterPos", _oriStartingCharacterPos)
        WriteXmlElement(writer, "_curLenOfStartingCharacter", _curLenOfStartingCharacter)
        WriteXmlElement(writer, "_oldLenOfStartingCharacter", _oldLenOfStartingCharacter)
        WriteXmlElement(writer, "_oriLenOfStartingCharacter", _oriLenOfStartingCharacter)
        WriteXmlElement(writer, "_curIsHeaderAField", _curIsHeaderAField)
        WriteXmlElement(writer, "_oldIsHeaderAField", _oldIsHeaderAField)
        WriteXmlElement(writer, "_oriIsHeaderAField", _oriIsHeaderAField)
        WriteXmlElement(writer, "_curDelimiterCharacter", _curDelimiterCharacter)
        WriteXmlElement(writer, "_oldDelimiterCharacter", _oldDelimiterCharacter)
        WriteXmlElement(writer, "_oriDelimiterCharacter", _oriDelimiterCharacter)
        WriteXmlElement(writer, "_curOtherSeparator", _curOtherSeparator)
        WriteXmlElement(writer, "_oldOtherSeparator", _oldOtherSeparator)
        WriteXmlElement(writer, "_oriOtherSeparator", _oriOtherSeparator)
        WriteXmlElement(writer, "_curEnclosureCharacter", _curEnclosureCharacter)
        WriteXmlElement(writer, "_oldEnclosureCharacter", _oldEnclosureCharacter)
        WriteXmlElement(writer, "_oriEnclosureCharacter", _oriEnclosureCharacter)
        WriteXmlElement(writer, "_curDecimalSeparator", _curDecimalSeparator)
        WriteXmlElement(writer, "_oldDecimalSeparator", _oldDecimalSeparator)
        WriteXmlElement(writer, "_oriDecimalSeparator", _oriDecimalSeparator)
        WriteXmlElement(writer, "_curThousandSeparator", _curThousandSeparator)
        WriteXmlElement(writer, "_oldThousandSeparator", _oldThousandSeparator)
        WriteXmlElement(writer, "_oriThousandSeparator", _oriThousandSeparator)
        WriteXmlElement(writer, "_curDateType", _curDateType)
        WriteXmlElement(writer, "_oldDateType", _oldDateType)
        WriteXmlElement(writer, "_oriDateType", _oriDateType)
        WriteXmlElement(writer, "_curDateSeparator", _curDateSeparator)
        WriteXmlElement(writer, "_oldDateSeparator", _oldDateSeparator)
        WriteXmlElement(writer, "_oriDateSeparator", _oriDateSeparator)
        WriteXmlElement(writer, "_curIsZeroInDate", _curIsZeroInDate)
        WriteXmlElement(writer, "_oldIsZeroInDate", _oldIsZeroInDate)
        WriteXmlElement(writer, "_oriIsZeroInDate", _oriIsZeroInDate)
        WriteXmlElement(writer, "_curDuplicateTxnRef1", _curDuplicateTxnRef1)
        WriteXmlElement(writer, "_oldDuplicateTxnRef1", _oldDuplicateTxnRef1)
        WriteXmlElement(writer, "_oriDuplicateTxnRef1", _oriDuplicateTxnRef1)
        WriteXmlElement(writer, "_curDuplicateTxnRef2", _curDuplicateTxnRef2)
        WriteXmlElement(writer, "_oldDuplicateTxnRef2", _oldDuplicateTxnRef2)
        WriteXmlElement(writer, "_oriDuplicateTxnRef2", _oriDuplicateTxnRef2)
        WriteXmlElement(writer, "_curDuplicateTxnRef3", _curDuplicateTxnRef3)
        WriteXmlElement(writer, "_oldDuplicateTxnRef3", _oldDuplicateTxnRef3)
        WriteXmlElement(writer, "_oriDuplicateTxnRef3", _oriDuplicateTxnRef3)
        WriteXmlElement(writer, "_curIsAmountInDollars", _curIsAmountInDollars)
        WriteXmlElement(writer, "_oldIsAmountInDollars", _oldIsAmountInDollars)
        WriteXmlElement(writer, "_oriIsAmountInDollars", _oriIsAmountInDollars)
        WriteXmlElement(writer, "_curIsAmountInCents", _curIsAmountInCents)
        WriteXmlElement(writer, "_oldIsAmountInCents", _oldIsAmountInCents)
        WriteXmlElement(writer, "_oriIsAmountInCents", _oriIsAmountInCents)
        WriteXmlElement(writer, "_curIsAdviceRecordForEveryRow", _curIsAdviceRecordForEveryRow)
        WriteXmlElement(writer, "_oldIsAdviceRecordForEveryRow", _oldIsAdviceRecordForEveryRow)
        WriteXmlElement(writer, "_oriIsAdviceRecordForEveryRow", _oriIsAdviceRecordForEveryRow)
        WriteXmlElement(writer, "_curIsAdviceRecordAfterCharacter", _curIsAdviceRecordAfterCharacter)
        WriteXmlElement(writer, "_oldIsAdviceRecordAfterCharacter", _oldIsAdviceRecordAfterCharacter)
        WriteXmlElement(writer, "_oriIsAdviceRecordAfterCharacter", _oriIsAdviceRecordAfterCharacter)
        WriteXmlElement(writer, "_curIsAdviceRecordDelimited", _curIsAdviceRecordDelimited)
        WriteXmlElement(writer, "_oldIsAdviceRecordDelimited", _oldIsAdviceRecordDelimited)
        WriteXmlElement(writer, "_oriIsAdviceRecordDelimited", _oriIsAdviceRecordDelimited)
        WriteXmlElement(writer, "_curAdviceRecordCharPos", _curAdviceRecordCharPos)
        WriteXmlElement(writer, "_oldAdviceRecordCharPos", _oldAdviceRecordCharPos)
        WriteXmlElement(writer, "_oriAdviceRecordCharPos", _oriAdviceRecordCharPos)
        WriteXmlElement(writer, "_curAdviceRecordDelimiter", _curAdviceRecordDelimiter)
        WriteXmlElement(writer, "_oldAdviceRecordDelimiter", _oldAdviceRecordDelimiter)
        WriteXmlElement(writer, "_oriAdviceRecordDelimiter", _oriAdviceRecordDelimiter)
        WriteXmlElement(writer, "_curIsFilterConditionAND", _curIsFilterConditionAND)
        WriteXmlElement(writer, "_oldIsFilterConditionAND", _oldIsFilterConditionAND)
        WriteXmlElement(writer, "_oriIsFilterConditionAND", _oriIsFilterConditionAND)
        WriteXmlElement(writer, "_curIsFilterConditionOR", _curIsFilterConditionOR)
        WriteXmlElement(writer, "_oldIsFilterConditionOR", _oldIsFilterConditionOR)
        WriteXmlElement(writer, "_oriIsFilterConditionOR", _oriIsFilterConditionOR)
        WriteXmlElement(writer, "_curPColumn", _curPColumn)
        WriteXmlElement(writer, "_oldPColumn", _oldPColumn)
        WriteXmlElement(writer, "_oriPColumn", _oriPColumn)
        WriteXmlElement(writer, "_curPIndicator", _curPIndicator)
        WriteXmlElement(writer, "_oldPIndicator", _oldPIndicator)
        WriteXmlElement(writer, "_oriPIndicator", _oriPIndicator)
        WriteXmlElement(writer, "_curWColumn", _curWColumn)
        WriteXmlElement(writer, "_oldWColumn", _oldWColumn)
        WriteXmlElement(writer, "_oriWColumn", _oriWColumn)
        WriteXmlElement(writer, "_curWIndicator", _curWIndicator)
        WriteXmlElement(writer, "_oldWIndicator", _oldWIndicator)
        WriteXmlElement(writer, "_oriWIndicator", _oriWIndicator)
        WriteXmlElement(writer, "_curIColumn", _curIColumn)
        WriteXmlElement(writer, "_oldIColumn", _oldIColumn)
        WriteXmlElement(writer, "_oriIColumn", _oriIColumn)
        WriteXmlElement(writer, "_curIIndicator", _curIIndicator)
        WriteXmlElement(writer, "_oldIIndicator", _oldIIndicator)
        WriteXmlElement(writer, "_oriIIndicator", _oriIIndicator)
        ' The collections are written after all scalar elements. None of the preview tables or
        ' views are written.
        _curFilters.WriteXml(writer)
        _curMapSourceFields.WriteXml(writer)
        _curMapBankFields.WriteXml(writer)
        _curTranslatorSettings.WriteXml(writer)
        _curEditableSettings.WriteXml(writer)
        _curLookupSettings.WriteXml(writer)
        _curCalculatedFields.WriteXml(writer)
        _curStringManipulations.WriteXml(writer)

    End Sub

    ''' <summary>
    ''' Copies field values from obj. Collections are assigned by reference.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As ZALVALIX.MAGIC.Common.BusinessBase)

        ' Base state is copied first. DirectCast throws InvalidCastException if obj is another
        ' BusinessBase type.
        MyBase.Clone(obj)
        Dim objValue As CommonTemplateTextDetail = DirectCast(obj, CommonTemplateTextDetail)
        ' Scalar settings are copied as values or string references. Strings cannot change, so the
        ' two objects stay independent for these fields.
        _curIsDraft = objValue._curIsDraft
        _oldIsDraft = objValue._oldIsDraft
        _oriIsDraft = objValue._oriIsDraft
        _curOutputTemplateName = objValue._curOutputTemplateName
        _oldOutputTemplateName = objValue._oldOutputTemplateName
        _oriOutputTemplateName = objValue._oriOutputTemplateName
        _curCommonTemplateName = objValue._curCommonTemplateName
        _oldCommonTemplateName = objValue._oldCommonTemplateName
        _oriCommonTemplateName = objValue._oriCommonTemplateName
        _curIsEnabled = objValue._curIsEnabled
        _oldIsEnabled = objValue._oldIsEnabled
        _oriIsEnabled = objValue._oriIsEnabled
        _curSourceFileName = objValue._curSourceFileName
        _oldSourceFileName = objValue._oldSourceFileName
        _oriSourceFileName = objValue._oriSourceFileName
        _curDefinitionFileName = objValue._curDefinitionFileName
        _oldDefinitionFileName = objValue._oldDefinitionFileName
        _oriDefinitionFileName = objValue._oriDefinitionFileName
        _curSampleRow = objValue._curSampleRow
        _oldSampleRow = objValue._oldSampleRow
        _oriSampleRow = objValue._oriSampleRow
        _curIsFixedWidthFile = objValue._curIsFixedWidthFile
        _oldIsFixedWidthFile = objValue._oldIsFixedWidthFile
        _oriIsFixedWidthFile = objValue._oriIsFixedWidthFile
        _curIsCarriageReturn = objValue._curIsCarriageReturn
        _oldIsCarriageReturn = objValue._oldIsCarriageReturn
        _oriIsCarriageReturn = objValue._oriIsCarriageReturn
        _curIsDelimited = objValue._curIsDelimited
        _oldIsDelimited = objValue._oldIsDelimited
        _oriIsDelimited = objValue._oriIsDelimited
        _curSampleRowNumber = objValue._curSampleRowNumber
        _oldSampleRowNumber = objValue._oldSampleRowNumber
        _oriSampleRowNumber = objValue._oriSampleRowNumber
        _curHeaderRowNumber = objValue._curHeaderRowNumber
        _oldHeaderRowNumber = objValue._oldHeaderRowNumber
        _oriHeaderRowNumber = objValue._oriHeaderRowNumber
        _curTransactionStartRowNumber = objValue._curTransactionStartRowNumber
        _oldTransactionStartRowNumber = objValue._oldTransactionStartRowNumber
        _oriTransactionStartRowNumber = objValue._oriTransactionStartRowNumber
        _curStartingCharacterPos = objValue._curStartingCharacterPos
        _oldStartingCharacterPos = objValue._oldStartingCharacterPos
        _oriStartingCharacterPos = objValue._oriStartingCharacterPos
        _curLenOfStartingCharacter = objValue._curLenOfStartingCharacter
        _oldLenOfStartingCharacter = objValue._oldLenOfStartingCharacter
        _oriLenOfStartingCharacter = objValue._oriLenOfStartingCharacter
        _curIsHeaderAField = objValue._curIsHeaderAField
        _oldIsHeaderAField = objValue._oldIsHeaderAField
        _oriIsHeaderAField = objValue._oriIsHeaderAField
        _curDelimiterCharacter = objValue._curDelimiterCharacter
        _oldDelimiterCharacter = objValue._oldDelimiterCharacter
        _oriDelimiterCharacter = objValue._oriDelimiterCharacter
        _curOtherSeparator = objValue._curOtherSeparator
        _oldOtherSeparator = objValue._oldOtherSeparator
        _oriOtherSeparator = objValue._oriOtherSeparator
        _curEnclosureCharacter = objValue._curEnclosureCharacter
        _oldEnclosureCharacter = objValue._oldEnclosureCharacter
        _oriEnclosureCharacter = objValue._oriEnclosureCharacter
        _curDecimalSeparator = objValue._curDecimalSeparator
        _oldDecimalSeparator = objValue._oldDecimalSeparator
        _oriDecimalSeparator = objValue._oriDecimalSeparator
        _curThousandSeparator = objValue._curThousandSeparator
        _oldThousandSeparator = objValue._oldThousandSeparator
        _oriThousandSeparator = objValue._oriThousandSeparator
        _curDateType = objValue._curDateType
        _oldDateType = objValue._oldDateType
        _oriDateType = objValue._oriDateType
        _curDateSeparator = objValue._curDateSeparator
        _oldDateSeparator = objValue._oldDateSeparator
        _oriDateSeparator = objValue._oriDateSeparator
        _curIsZeroInDate = objValue._curIsZeroInDate
        _oldIsZeroInDate = objValue._oldIsZeroInDate
        _oriIsZeroInDate = objValue._oriIsZeroInDate
        _curDuplicateTxnRef1 = objValue._curDuplicateTxnRef1
        _oldDuplicateTxnRef1 = objValue._oldDuplicateTxnRef1
        _oriDuplicateTxnRef1 = objValue._oriDuplicateTxnRef1
        _curDuplicateTxnRef2 = objValue._curDuplicateTxnRef2
        _oldDuplicateTxnRef2 = objValue._oldDuplicateTxnRef2
        _oriDuplicateTxnRef2 = objValue._oriDuplicateTxnRef2
        _curDuplicateTxnRef3 = objValue._curDuplicateTxnRef3
        _oldDuplicateTxnRef3 = objValue._oldDuplicateTxnRef3
        _oriDuplicateTxnRef3 = objValue._oriDuplicateTxnRef3
        _curIsAmountInDollars = objValue._curIsAmountInDollars
        _oldIsAmountInDollars = objValue._oldIsAmountInDollars
        _oriIsAmountInDollars = objValue._oriIsAmountInDollars
        _curIsAmountInCents = objValue._curIsAmountInCents
        _oldIsAmountInCents = objValue._oldIsAmountInCents
        _oriIsAmountInCents = objValue._oriIsAmountInCents
        _curIsAdviceRecordForEveryRow = objValue._curIsAdviceRecordForEveryRow
        _oldIsAdviceRecordForEveryRow = objValue._oldIsAdviceRecordForEveryRow
        _oriIsAdviceRecordForEveryRow = objValue._oriIsAdviceRecordForEveryRow
        _curIsAdviceRecordAfterCharacter = objValue._curIsAdviceRecordAfterCharacter
        _oldIsAdviceRecordAfterCharacter = objValue._oldIsAdviceRecordAfterCharacter
        _oriIsAdviceRecordAfterCharacter = objValue._oriIsAdviceRecordAfterCharacter
        _curIsAdviceRecordDelimited = objValue._curIsAdviceRecordDelimited
        _oldIsAdviceRecordDelimited = objValue._oldIsAdviceRecordDelimited
        _oriIsAdviceRecordDelimited = objValue._oriIsAdviceRecordDelimited
        _curAdviceRecordCharPos = objValue._curAdviceRecordCharPos
        _oldAdviceRecordCharPos = objValue._oldAdviceRecordCharPos
        _oriAdviceRecordCharPos = objValue._oriAdviceRecordCharPos
        _curAdviceRecordDelimiter = objValue._curAdviceRecordDelimiter
        _oldAdviceRecordDelimiter = objValue._oldAdviceRecordDelimiter
        _oriAdviceRecordDelimiter = objValue._oriAdviceRecordDelimiter
        _curIsFilterConditionAND = objValue._curIsFilterConditionAND
        _oldIsFilterConditionAND = objValue._oldIsFilterConditionAND
        _oriIsFilterConditionAND = objValue._oriIsFilterConditionAND
        _curIsFilterConditionOR = objValue._curIsFilterConditionOR
        _oldIsFilterConditionOR = objValue._oldIsFilterConditionOR
        _oriIsFilterConditionOR = objValue._oriIsFilterConditionOR
        _curPColumn = objValue._curPColumn
        _oldPColumn = objValue._oldPColumn
        _oriPColumn = objValue._oriPColumn
        _curPIndicator = objValue._curPIndicator
        _oldPIndicator = objValue._oldPIndicator
        _oriPIndicator = objValue._oriPIndicator
        _curWColumn = objValue._curWColumn
        _oldWColumn = objValue._oldWColumn
        _oriWColumn = objValue._oriWColumn
        _curWIndicator = objValue._curWIndicator
        _oldWIndicator = objValue._oldWIndicator
        _oriWIndicator = objValue._oriWIndicator
        _curIColumn = objValue._curIColumn
        _oldIColumn = objValue._oldIColumn
        _oriIColumn = objValue._oriIColumn
        _curIIndicator = objValue._curIIndicator
        _oldIIndicator = objValue._oldIIndicator
        _oriIIndicator = objValue._oriIIndicator
        ' From here on, the two objects share the same collection instances. Adding or removing a
        ' filter or a mapping through one of them shows in the other.
        _curFilters = objValue._curFilters
        _curMapSourceFields = objValue._curMapSourceFields
        _curMapBankFields = objValue._curMapBankFields
        _curTranslatorSettings = objValue._curTranslatorSettings
        _curEditableSettings = objValue._curEditableSettings
        _curLookupSettings = objValue._curLookupSettings
        _curCalculatedFields = objValue._curCalculatedFields
        _curStringManipulations = objValue._curStringManipulations

    End Sub

#End Region

#Region "Validation Rules"

    ''' <summary>
    ''' Runs the object's own rules and then each child item's rules.
    ''' </summary>
    Public Overrides Sub Validate()

        ' The template's own rules, registered in Initialize, run first. Each child item then
        ' validates itself, so item messages are refreshed even when template rules fail.
        MyBase.ValidationEngine.Validate()

        For Each item As RowFilter In _curFilters
            item.Validate()
        Next

        For Each item As MapSourceField In _curMapSourceFields
            item.Validate()
        Next

        For Each item As MapBankField In _curMapBankFields
            item.Validate()
        Next

        For Each item As TranslatorSetting In _curTranslatorSettings
            item.Validate()
        Next

        For Each item As EditableSetting In _curEditableSettings
            item.Validate()
        Next

        For Each item As LookupSetting In _curLookupSettings
            item.Validate()
        Next

        For Each item As CalculatedField In _curCalculatedFields
            item.Validate()
        Next

        For Each item As StringManipulation In _curStringManipulations
            item.Validate()
        Next

    End Sub

    ''' <summary>
    ''' Stops at the first failing rule or child item.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
        Get
            ' The template's own rules are consulted first. The collections are then checked in
            ' the order Validate uses, and the first invalid item ends the check.
            If MyBase.ValidationEngine.IsValid = False Then
                Return False
            End If

            For Each item As RowFilter In Filters
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As MapSourceField In MapSourceFields
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As MapBankField In MapBankFields
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As TranslatorSetting In TranslatorSettings
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As EditableSetting In EditableSettings
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As LookupSetting In LookupSettings
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As CalculatedField In CalculatedFields
                If item.IsValid = False Then
                    Return False
                End If
            Next

            For Each item As StringManipulation In StringManipulations
                If item.IsValid = False Then
                    Return False
                End If
            Next

            Return True
        End Get
    End Property

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Writes the encrypted file format that LoadFromFile2 and LoadForMigrationText read: a
    ''' MagicFileTemplate whose DetailValue holds the encrypted XML of this template and whose
    ''' ListValue holds an encrypted TextTemplateList summary.
    ''' </summary>
    Public Sub SaveToFile2(ByVal filename As String, Optional ByVal filetobedeleted As String = "")

        Dim serializer As Xml.Serialization.XmlSerializer
        Dim serializerlist As Xml.Serialization.XmlSerializer
        Dim serializerMagicFileTemplate As Xml.Serialization.XmlSerializer
        Dim magicStreamDetail As New IO.MemoryStream
        Dim magicStreamList As New IO.MemoryStream
        Dim stream As IO.FileStream

        ' Only a root template can be saved; IsChild comes from BusinessBase.
        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        ' The summary list holds only the five values set below. It is stored apart from the full
        ' detail, as ListValue, in the same outer file.
        Dim objTextList As New TextTemplateList
        Dim objMagicTemplate As New Common.MagicFileTemplate

        ' Three serializers are used: one for this template, one for the summary list and one for
        ' the outer MagicFileTemplate wrapper.
        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateTextDetail))
        serializerlist = New Xml.Serialization.XmlSerializer(GetType(TextTemplateList))
        serializerMagicFileTemplate = New Xml.Serialization.XmlSerializer(GetType(Common.MagicFileTemplate))

        objTextList.CommonTemplate = CommonTemplateName
        objTextList.OutputTemplate = OutputTemplateName
        objTextList.SourceFile = SourceFileName
        objTextList.IsEnabled = IsEnabled
        objTextList.IsDraft = IsDraft

        'Serialize CommonTemplateTextDetail.
        serializer.Serialize(magicStreamDetail, Me)
        ' XmlSerializer writes UTF-8 to a stream when no encoding is given. The bytes are
        ' therefore decoded as UTF-8 into the text that AESEncrypt receives. LoadFromFile2
        ' reverses this with AESDecrypt and UTF8.GetBytes.
        objMagicTemplate.DetailValue = Common.HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(magicStreamDetail.ToArray))
        magicStreamDetail.Close()

        'Serialize Text Template List.
        serializerlist.Serialize(magicStreamList, objTextList)
        ' The summary list goes through the same UTF-8 and encryption path as the detail, and its
        ' result is stored as ListValue.
        objMagicTemplate.ListValue = Common.HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(magicStreamList.ToArray))
        magicStreamList.Close()

        ' When a non-empty path is given and that file exists, it is removed before the new file
        ' is written. If that path is the same as filename, the file is simply created again
        ' below. The empty default skips this step.
        If filetobedeleted.Trim.Length > 0 Then
            If IO.File.Exists(filetobedeleted) Then
                IO.File.Delete(filetobedeleted)
            End If
        End If

        ' FileMode.Create makes a new file, or truncates an existing one to zero length before
        ' writing.
        stream = IO.File.Open(filename, IO.FileMode.Create)

        Try
            'Serialize Magic File Template.
            serializerMagicFileTemplate.Serialize(stream, objMagicTemplate)
        Finally
            ' The stream is closed whether or not serialization succeeds.
            stream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Reads a file written by SaveToFile2: the first /MagicFileTemplate/DetailValue is
    ''' decrypted and deserialized. The result becomes DataContainer and its bank fields are
    ''' refreshed from its master template.
    ''' </summary>
    Public Shared Function LoadFromFile2(ByVal filename As String) As CommonTemplateTextDetail
        ' This serializer is built for the template type only. The outer MagicFileTemplate wrapper
        ' is read with XPath instead of being deserialized.
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(CommonTemplateTextDetail))
        Dim objDoc As Xml.XPath.XPathDocument
        Dim objIterator As Xml.XPath.XPathNodeIterator
        Dim objTpl As CommonTemplateTextDetail

        ' The outer file is plain XML. The Using block closes the file as soon as the XPath
        ' document is built.
        Using xmlFileReader As Xml.XmlReader = Xml.XmlReader.Create(filename)
            objDoc = New Xml.XPath.XPathDocument(xmlFileReader)
        End Using
        objIterator = objDoc.CreateNavigator().Select("/MagicFileTemplate/DetailValue")
        ' The first matching node is used; any other DetailValue nodes are ignored. ListValue is
        ' not read at all here.
        objIterator.MoveNext()

        ' The decrypted text is turned back into UTF-8 bytes so that XmlReader can read it as a
        ' stream. This reverses what SaveToFile2 does.
        Dim mem As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Common.HelperModule.AESDecrypt(objIterator.Current.Value)))
        mem.Position = 0
        Dim objXmlSettings As New Xml.XmlReaderSettings
        ' Whitespace-only text is kept, so a value such as a single-space separator reads back as
        ' a space instead of being dropped.
        objXmlSettings.IgnoreWhitespace = False
        Dim objXmlReader As Xml.XmlReader = Xml.XmlReader.Create(mem, objXmlSettings)
        ' Deserializing calls New, which already points DataContainer at the new object. The
        ' explicit assignment below keeps that true before RefreshBankFields runs.
        objTpl = DirectCast(serializer.Deserialize(objXmlReader), CommonTemplateTextDetail)
        objXmlReader.Close()
        mem.Close()

        'This is required as a DataContainer is accessed in RefreshBankFields.
        DataContainer = objTpl

        CommonTemplateExcelDetail.RefreshBankFields(objTpl)
        Return objTpl
    End Function

    ''' <summary>
    ''' Loads a file written by SaveToFile2, the same way as LoadFromFile2, and then reshapes
    ''' its bank-field list. It replaces Temp3, handles INDONESIA names, makes sure a
    ''' Consolidate Field exists, and inserts Add19 to Add29 and Add35 to Add45 (Add35 to Add47
    ''' for INDIA names). Finally it resequences positions 30 to 34.
    ''' </summary>
    Public Function LoadForMigrationText(ByVal filename As String) As CommonTemplateTextDetail

        Dim serializer As Xml.Serialization.XmlSerializer
        Dim objXmlSettings As New Xml.XmlReaderSettings
        Dim objXmlReader As Xml.XmlReader
        Dim strSetting As String
        Dim mem As IO.MemoryStream
        ' These two values bound the second block of Add fields. The end is raised to 47 for INDIA
        ' names below, so that block then inserts 13 fields instead of 11.
        Dim addbegin As Integer = 35
        Dim addend As Integer = 45

        'Initialize Xml Serializers.
        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateTextDetail))

        'Get the DetailValue in Xml(Encrypted).
        Dim xmlDoc As Xml.XPath.XPathDocument
        ' The outer file is read the same way as in LoadFromFile2.
        Using xmlFileReader As Xml.XmlReader = Xml.XmlReader.Create(filename)
            xmlDoc = New Xml.XPath.XPathDocument(xmlFileReader)
        End Using
        Dim xmlNavi As Xml.XPath.XPathNavigator = xmlDoc.CreateNavigator()
        Dim xmlNodeIter As Xml.XPath.XPathNodeIterator = xmlNavi.Select("/MagicFileTemplate/DetailValue")
        ' This instance is built with New, which repoints DataContainer. The deserialized object
        ' replaces it a few lines later. The method neither reads nor changes Me.
        Dim ObjectX As New CommonTemplateTextDetail
        xmlNodeIter.MoveNext()
        ' Holds the encrypted text of the first DetailValue node, as SaveToFile2 wrote it.
        strSetting = xmlNodeIter.Current.Value

        'Decrypt Detail.
        mem = New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Common.HelperModule.AESDecrypt(strSetting)))
        mem.Position = 0

        'Read from memory stream Xml and deserialize it.
        objXmlSettings.IgnoreWhitespace = False
        'Create Xml reader base on the settings.
        objXmlReader = Xml.XmlReader.Create(mem, objXmlSettings)
        ' Deserialize returns Object. The assignment converts it to CommonTemplateTextDetail at
        ' run time.
        ObjectX = serializer.Deserialize(objXmlReader)

        ' Matching ignores case. "INDIA" and "INDONESIA" do not contain each other, so each
        ' check matches only its own name.
        If ObjectX.OutputTemplateName.ToUpper.Contains("INDIA") Then
            addend = 47
        End If

        ' Temp3 is looked up by name. When found, it is replaced by a Local Currency text field of
        ' length 50.
        If ObjectX._curMapBankFields.IndexOf("Temp3") >= 0 Then
            ' RemoveAt runs before Insert, so 21 is an index into the list that no longer
            ' holds Temp3.
            Dim insertIndex As Integer = 21

            ObjectX._curMapBankFields.RemoveAt(ObjectX._curMapBankFields.IndexOf("Temp3"))
            Dim copy As New MapBankField
            copy.BankField = "Local Currency"
            copy.DataLength = "50"
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ObjectX._curMapBankFields.Insert(insertIndex, copy)
        End If

        ' Requires a Consolidate Field in the list. The block below then appends a fresh
        ' Consolidate Field after Local Country, so for these templates that field ends up
        ' last.
        If ObjectX.OutputTemplateName.ToUpper.Contains("INDONESIA") Then
            ObjectX._curMapBankFields.RemoveAt(ObjectX._curMapBankFields.IndexOf("Consolidate Field"))
            Dim copy As New MapBankField
            copy.BankField = "Local Country"
            copy.DataLength = "100"
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ObjectX._curMapBankFields.Add(copy)
        End If


        ' For INDONESIA names this block always runs, because the field was removed just
        ' above.
        If ObjectX._curMapBankFields.IndexOf("Consolidate Field") < 0 Then
            Dim consolidatefield As New MapBankField
            consolidatefield.BankField = "Consolidate Field"
            consolidatefield.DataLength = "255"
            consolidatefield.DataType = "Text"
            consolidatefield.Detail = "Yes"
            ObjectX._curMapBankFields.Add(consolidatefield)
        End If

        ' Each Add field is inserted at the index equal to its number. Add19 to Add29
        ' therefore end up at positions 19 to 29, and the fields that were at 19 and beyond
        ' move down by 11. The list needs at least 19 entries for the first insert.
        For ctr = 19 To 29
            ' The inserted Add fields get no DataLength, unlike the fields added above.
            Dim copy As New MapBankField
            copy.BankField = "Add" & ctr.ToString
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ' Example with a 40-entry list: Add19 goes to index 19 and pushes the old entry 19 to
            ' 20. Add20 then goes to 20 and pushes that entry to 21. After the loop, the old entry
            ' 19 sits at 30 and the list has 51 entries.
            ObjectX._curMapBankFields.Insert(ctr, copy)
        Next

        ' Same rule from index 35. This inserts 11 fields (Add35 to Add45), or 13 for INDIA
        ' names (Add35 to Add47).
        For ctr = addbegin To addend
            Dim copy As New MapBankField
            copy.BankField = "Add" & ctr.ToString
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ' This runs after the first loop, so the indexes refer to the 51-entry example list.
            ' Add35 lands at 35, and the entries from old index 24 onward, which were at 35, move
            ' down by 11, or by 13 for INDIA names.
            ObjectX._curMapBankFields.Insert(ctr, copy)
        Next

        ' The fields now at 30 to 34 were at 19 to 23 before the first insert loop. They
        ' receive 1-based sequences 31 to 35 to match their new positions.
        For ctr = 30 To 34
            'Precalculated.vb=>DefaultAddBankFields
            ObjectX._curMapBankFields.Item(ctr).setSequence(ctr + 1)
        Next

        mem.Close()
        objXmlReader.Close()

        'this is important.
        'This is required as a DataContainer is accessed in the method RefreshBankFields
        'refer to the method for more details
        DataContainer = ObjectX

        ' Runs only after DataContainer points at the migrated object.
        MapBankFieldCollection.RefreshMigratedMasterFields(ObjectX)
        Return ObjectX

    End Function

    ''' <summary>
    ''' Raises the same notification as a change of OutputTemplateName without changing the
    ''' value, so listeners rerun their output-template handling.
    ''' </summary>
    Public Sub SetDefaultTranslation()
        OnPropertyChanged("OutputTemplateName")
    End Sub

    ''' <summary>
    ''' Clears every setting that names a source field, before the source fields are replaced:
    ''' filters, lookups, calculations, duplicate reference fields and the bank fields' mappings.
    ''' </summary>
    Public Sub ClearSourceFieldDependantCollections()
        ' The three reference fields are cleared through their setters. Each one raises its own
        ' change notification if it was not already empty.
        Filters.Clear()
        LookupSettings.Clear()
        CalculatedFields.Clear()
        DuplicateTxnRef1 = ""
        DuplicateTxnRef2 = ""
        DuplicateTxnRef3 = ""
        For Each field As MapBankField In MapBankFields
            ' Each bank field loses all its mapped source fields and is told so through
            ' MappingChanged before the next field is handled.
            field.MappedSourceFields.Clear()
            field.MappingChanged()
        Next
    End Sub

    ''' <summary>
    ''' Returns the sample transaction of a file with record types: the P record at
    ''' SampleRowNumber and the W and I records after it up to the next P record, one per line.
    ''' </summary>
    Public Function PopulateSampleTransactionSet() As String
        ' Reads the file named by SourceFileName, not a path passed in. The same record-type rules
        ' as the preview are applied to its lines.
        Dim lines As List(Of String) = ReadSourceLines(SourceFileName)
        ' Turns the 1-based row number into a 0-based index. Example: SampleRowNumber "5" gives
        ' index 4.
        Dim sampleIdx As Integer = Convert.ToInt32(SampleRowNumber) - 1
        Dim sample As New StringBuilder

        ' OrElse stops the checks early. A line is split and its record type read only when the
        ' index is inside the file.
        If sampleIdx < 0 OrElse sampleIdx >= lines.Count OrElse GetRecordType(SplitRecord(lines(sampleIdx))) <> "P" Then
            ' The message under E02010070 gets the sample row number as its argument.
            Throw New MagicException(String.Format(MsgReader.GetString("E02010070"), SampleRowNumber))
        End If

        sample.Append(lines(sampleIdx))
        For idx As Integer = sampleIdx + 1 To lines.Count - 1
            If lines(idx).Trim.Length = 0 Then Continue For
            If GetRecordType(SplitRecord(lines(idx))) = "P" Then Exit For
            sample.Append(vbCrLf).Append(lines(idx))
        Next

        Return sample.ToString
    End Function

    ''' <summary>
    ''' Appends the source fields of the sample transaction of a file with record types: the P
    ''' record at SampleRowNumber gives P-Field1..n, the first W record after it W-Field1..n and
    ''' the first I record I-Field1..n. Returns False after telling the user when the sample row
    ''' is no P record.
    ''' </summary>
    Public Function SeparateNonFixedWidthFileWithRecordTypes(ByVal filename As String, ByVal names As List(Of String), ByVal values As List(Of String), ByVal outputFileFormat As String) As Boolean
        ' Lines come from the filename argument. The names and values lists are appended to, not
        ' cleared, so they may already hold entries when passed in.
        Dim lines As List(Of String) = ReadSourceLines(filename)
        Dim sampleIdx As Integer = Convert.ToInt32(SampleRowNumber) - 1
        Dim fields As String()
        Dim recordType As String
        Dim isTaxFound As Boolean = False
        Dim isInvoiceFound As Boolean = False

        ' Uses the same guard as PopulateSampleTransactionSet, but the error goes to
        ' LogAndShowError and the method returns False instead of throwing.
        If sampleIdx < 0 OrElse sampleIdx >= lines.Count OrElse GetRecordType(SplitRecord(lines(sampleIdx))) <> "P" Then
            ZALVALIXExceptionManager.LogAndShowError("Error on getting sample row : ", String.Format(MsgReader.GetString("E02010070"), SampleRowNumber))
            Return False
        End If

        ' Example: a P record with 3 fields adds P-Field1, P-Field2 and P-Field3 to names, and its
        ' three values to values in the same order.
        AddRecordFields("P-Field", SplitRecord(lines(sampleIdx)), names, values)

        For idx As Integer = sampleIdx + 1 To lines.Count - 1
            If lines(idx).Trim.Length = 0 Then Continue For
            fields = SplitRecord(lines(idx))
            recordType = GetRecordType(fields)
            If recordType = "P" Then Exit For
            If recordType = "W" AndAlso Not isTaxFound Then
                AddRecordFields("W-Field", fields, names, values)
                isTaxFound = True
            ElseIf recordType = "I" AndAlso Not isInvoiceFound Then
                AddRecordFields("I-Field", fields, names, values)
                isInvoiceFound = True
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Loads the records to preview into SourceData and FilteredSourceData. Formats that use
    ''' record types split the records into payment, tax and invoice tables, and run the checks
    ''' and filters on payment rows. Other formats split each record into columns named after
    ''' MapSourceFields.
    ''' </summary>
    Public Sub PrepareForPreview(Optional ByVal strOutputFileFormat As String = "", Optional ByVal SourceFile As String = "", Optional ByVal WorksheetName As String = "", Optional ByVal TransactionEndRow As Integer = 0, Optional ByVal RemoveRowsFromEnd As Integer = 0) Implements ICommonTemplate.PrepareForPreview

        'the next line is re-initialize the Object Source
        _SourceData = New DataTable("SourceData")

        ' Reads from the SourceFile argument, using this template's row and cutting settings. A
        ' TransactionEndRow of 0 means the last line of the file.
        Dim records As List(Of String) = ReadSourceRecords(SourceFile, TransactionEndRow, RemoveRowsFromEnd)

        ' Whether record types are used is decided by the output file format name, through
        ' HelperModule.
        If HelperModule.IsFileFormatUsingRecordTypes(strOutputFileFormat) Then

            If records.Count = 0 Then
                Throw New MagicException("No source record found.")
            End If

            ' Fills the payment, tax and invoice tables. _SourceData stays an empty table until
            ' the Try below copies the payment table into it.
            GenerateSourceTransactionSet(records)

        Else
            ' The columns follow MapSourceFields order and are all String, so the i-th value of a
            ' record goes to the i-th mapped field.
            For Each field As MapSourceField In MapSourceFields
                _SourceData.Columns.Add(New DataColumn(field.SourceFieldName, GetType(String)))
            Next field

            ' Values are filled by position, so every record must give one value per mapped
            ' source field.
            For Each record As String In records
                Dim fields As String() = SplitRecord(record)
                ' Example: with 4 mapped source fields, a record that splits into 5 values stops
                ' the whole preview with E03000020.
                If fields.Length <> MapSourceFields.Count Then
                    Throw New MagicException(MsgReader.GetString("E03000020"))
                End If
                _SourceData.Rows.Add(fields)
            Next

            If _SourceData.Rows.Count = 0 Then
                Throw New MagicException("No source record is found.")
            End If
        End If

        Try
            Dim RecordTName As String = "Record"
            ' In record-type mode the payment table, including its ID column, becomes the
            ' working table. Filtering then keeps the IDs needed to match tax and invoice rows
            ' later.
            If HelperModule.IsFileFormatUsingRecordTypes(strOutputFileFormat) Then
                ' A copy is taken, so changes to the working table leave _tblPaymentSrc untouched
                ' until the Finally block copies the result back.
                _SourceData = _tblPaymentSrc.Copy
                RecordTName = "Payment Record"
            End If

            ' Duplicate reference checks run on the unfiltered rows, so a duplicate among rows
            ' that a filter would drop still fails the preview.
            ApplyReferenceFieldSetting(strOutputFileFormat)

            _FilteredSourceData = _SourceData.DefaultView
            ' DefaultView is shared by the table. Clearing RowFilter removes any filter left
            ' on it from an earlier call.
            _FilteredSourceData.RowFilter = ""

            ' Without filters, the view keeps every row and _SourceData stays the unfiltered
            ' table.
            If Filters.Count > 0 Then ApplyRowFilters()

            If _FilteredSourceData.Count = 0 Then
                Throw New MagicException("No source record is found.")
            End If

            ' Formatting comes after filtering because ApplyRowFilters parses the raw text
            ' with the template's date and number settings. Values already rewritten to bank
            ' formats would no longer parse that way.
            FormatDateValuesToBankFieldDateFormat(RecordTName)
            FormatNumberValuesToBankFieldNumberFormat(RecordTName)

        Catch ex As Exception
            ' Any failure is rethrown as a MagicException with the same text, including failures
            ' from helpers that have already added a prefix. The Finally block still runs before
            ' the exception leaves.
            Throw New MagicException(ex.Message)
        Finally
            ' This runs even when a step above throws. In record-type mode, the payment table
            ' is always replaced by the working copy.
            If HelperModule.IsFileFormatUsingRecordTypes(strOutputFileFormat) Then
                ' Copies the working table back, so the payment table seen afterwards is the
                ' filtered and formatted one. If a step failed, it holds whatever state the
                ' working table had reached.
                _tblPaymentSrc = _SourceData.Copy
                ' Builds a filter such as "ID in (1,3)" from the surviving payment IDs. Only
                ' the tax and invoice rows of those payments are kept.
                Dim ids As String = String.Empty
                For Each _Row As DataRow In _tblPaymentSrc.Rows
                    ' Example: surviving payment IDs 1 and 3 give "1,3", which is then wrapped
                    ' into "ID in (1,3)".
                    ids &= IIf(ids = String.Empty, "", ",") & _Row.Item("ID").ToString
                Next

                ' When no payment rows remain, ids stays empty. The row filters below are then set
                ' to "" and every tax and invoice row is kept.
                If Not HelperModule.IsNothingOrEmptyString(ids) Then ids = "ID in (" & ids & ")"
                ' The tables' own DefaultViews are filtered and then replaced by ToTable copies.
                ' The new tables carry no filter.
                Dim sourceView As DataView = _tblTaxSrc.DefaultView
                sourceView.RowFilter = ids
                ' ToTable copies only the rows visible through the filter, so the new tax table
                ' holds just the rows linked to kept payments.
                _tblTaxSrc = sourceView.ToTable
                sourceView = _tblInvoiceSrc.DefaultView
                sourceView.RowFilter = ids
                _tblInvoiceSrc = sourceView.ToTable

                'reassign tac changes.
                _SourceData = New DataTable("SourceData")
                ' The formatting methods work on _SourceData. Each child table is moved into
                ' _SourceData, formatted under its own error prefix, and copied back.
                _SourceData = _tblTaxSrc.Copy
                ' Error messages from these two calls name "Tax Record" and number the rows from
                ' 1.
                FormatDateValuesToBankFieldDateFormat("Tax Record")
                FormatNumberValuesToBankFieldNumberFormat("Tax Record")
                _tblTaxSrc = _SourceData.Copy

                _SourceData = New DataTable("SourceData")
                _SourceData = _tblInvoiceSrc.Copy
                FormatDateValuesToBankFieldDateFormat("Invoice Record")
                FormatNumberValuesToBankFieldNumberFormat("Invoice Record")
                _tblInvoiceSrc = _SourceData.Copy
            End If
        End Try
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Keeps only the _SourceData rows that pass Filters and replaces _SourceData with them.
    ''' Numeric and Date filters compare typed values. The text column is renamed with a "_0"
    ''' suffix, and a Decimal or DateTime column takes its name for the filter. Afterwards the
    ''' text column is put back under its own name.
    ''' </summary>
    Private Sub ApplyRowFilters()

        Dim objCurrentThreadCultureInfo As Object
        Dim objCultureInfo As System.Globalization.CultureInfo
        Dim errMessage As String = ""
        Dim ctr As Integer = 1

        Dim reGetDates As Text.RegularExpressions.Regex
        Dim matches() As String

        Dim tempDateString As String
        Dim tempDecimalString As String
        Dim tempDecimalValue As Decimal
        Dim tempDateValue1, tempDateValue2 As DateTime
        Dim nvTempSource As DataView
        Dim tbTempSource As DataTable

        Try

            '1. will get the current culture and store it in objCurrentThreadCultureInfo
            objCurrentThreadCultureInfo = Threading.Thread.CurrentThread.CurrentCulture

            '2. Defined a new culture and set it to CultureInfo object
            objCultureInfo = New System.Globalization.CultureInfo("en-US", True)

            '3. Set the decimal and thoysand separator
            objCultureInfo.NumberFormat.NumberDecimalSeparator = IIf(DecimalSeparator = "No Separator", ".", DecimalSeparator)
            objCultureInfo.NumberFormat.NumberGroupSeparator = IIf(ThousandSeparator = "No Separator", "", ThousandSeparator)

            '4. Set the newly created culture as Current Thread Culture
            objCultureInfo.DateTimeFormat.ShortDatePattern = HelperModule.GetDateFormatPattern(DateSeparator, DateType)
            objCultureInfo.DateTimeFormat.LongDatePattern = objCultureInfo.DateTimeFormat.ShortDatePattern

            ' Decimal.TryParse and Convert.ToDecimal below parse with the thread culture, so
            ' the template's separators take effect through it. "No Separator" maps to "." for
            ' decimals and to no group separator. The date patterns follow DateSeparator and
            ' DateType.
            Threading.Thread.CurrentThread.CurrentCulture = objCultureInfo

            For Each rowFilter As RowFilter In Filters
                ' All setting errors are collected with their 1-based filter position and
                ' thrown together, so every bad filter is reported at once. Empty checks need
                ' the String type or no type. Every other operator needs a filter value.
                If rowFilter.FilterOperator.Equals("Is Empty", StringComparison.CurrentCultureIgnoreCase) OrElse rowFilter.FilterOperator.Equals("Is Not Empty", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Example: filter 2 with "Is Empty" and type "Numeric" adds a message for
                    ' position 2. Filter 3 with any other operator and an empty value adds a
                    ' message for position 3.
                    If Not HelperModule.IsNothingOrEmptyString(rowFilter.FilterType) AndAlso Not rowFilter.FilterType.Equals("String") Then errMessage = errMessage & vbNewLine & String.Format("Filter setting: (Position {0}) Data Type must be 'String' for Empty value checking. Please correct the data type.", ctr)
                Else
                    If HelperModule.IsNothingOrEmptyString(rowFilter.FilterValue) Then errMessage = errMessage & vbNewLine & String.Format("Filter setting (Position: {0}) - Please fill in 'Filter Value'.", ctr)
                End If
                ctr += 1
            Next
            ' _SourceData is not changed until all filter settings pass these checks.
            If errMessage.Trim.Length > 0 Then Throw New Exception(errMessage)

            'a. convert filter value to InvariantLanguage and if dataype is numeric u have to convert it to string using default convert
            'SourceData 'FilterReferenceFieldSetting
            For Each filter As RowFilter In Filters
                ' A second filter on the same field finds both the typed column and its "_0"
                ' twin already present and skips. Each field is therefore converted only once.
                If Not _SourceData.Columns.IndexOf(filter.FilterField) = -1 _
                    And Not _SourceData.Columns.IndexOf(filter.FilterField & "_0") = -1 Then
                    Continue For
                End If
                ' Example: a Numeric filter on "Amount" renames the text column to "Amount_0" and
                ' adds an empty Decimal column named "Amount". Filters of other types add no
                ' column.
                If filter.FilterType.Equals("Numeric", StringComparison.InvariantCultureIgnoreCase) Then
                    _SourceData.Columns(filter.FilterField).ColumnName = filter.FilterField & "_0"
                    _SourceData.Columns.Add(filter.FilterField, GetType(Decimal))
                ElseIf filter.FilterType.Equals("Date", StringComparison.InvariantCultureIgnoreCase) Then
                    _SourceData.Columns(filter.FilterField).ColumnName = filter.FilterField & "_0"
                    ' Date filters follow the same renaming, but the new column is DateTime.
                    _SourceData.Columns.Add(filter.FilterField, GetType(DateTime))
                    ' Changed from Between to <>, this is fixed to avoid duplication of data from comma delimited
                    reGetDates = New Text.RegularExpressions.Regex("\|\|")
                    'replace Between to <> and change the separator from "," to "||"
                    matches = reGetDates.Split(filter.FilterValue)

                    ' The filter value may hold two dates separated by "||". Each part is
                    ' parsed with the template date settings and stored as yyyy/MM/dd. With
                    ' two parts, the stored value is both dates joined by "||".
                    If matches.Length > 0 Then
                        If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(matches(0), DateSeparator, DateType, tempDateValue1, IsZeroInDate) Then
                            ' The normalized date is stored on the filter object in yyyy/MM/dd
                            ' form.
                            filter.setTempDateString(tempDateValue1.ToString("yyyy/MM/dd"))
                        End If
                    End If

                    If matches.Length > 1 Then
                        ' With a second part, the stored string holds both dates joined by "||".
                        ' It replaces the single date stored just above.
                        If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(matches(1), DateSeparator, DateType, tempDateValue2, IsZeroInDate) Then
                            filter.setTempDateString(tempDateValue1.ToString("yyyy/MM/dd") & "||" & tempDateValue2.ToString("yyyy/MM/dd"))
                        End If
                    End If
                End If
            Next 'filter As Predefined.RowFilter

            ' Every row is converted for every Numeric or Date filter. Filters of other types
            ' leave the row alone.
            For Each row As DataRow In _SourceData.Rows
                For Each filter As RowFilter In Filters
                    Select Case filter.FilterType.ToUpper
                        Case "NUMERIC"
                            ' Text that does not parse as a number becomes DBNull in the typed
                            ' column. The "_0" column keeps the original text.
                            tempDecimalString = IIf(row(filter.FilterField & "_0") Is DBNull.Value, "", row(filter.FilterField & "_0"))
                            tempDecimalValue = New Decimal
                            If Decimal.TryParse(tempDecimalString, tempDecimalValue) Then
                                ' Convert.ToDecimal uses the same thread culture as TryParse, so
                                ' it returns the value that was just checked.
                                row(filter.FilterField) = Convert.ToDecimal(row(filter.FilterField & "_0"))
                            Else
                                row(filter.FilterField) = DBNull.Value

                            End If

                        Case "DATE"
                            tempDateString = IIf(row(filter.FilterField & "_0") Is DBNull.Value, "", row(filter.FilterField & "_0"))
                            ' Dates are parsed with the template settings through IsDateDataType,
                            ' not through the thread culture.
                            If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(tempDateString, DateSeparator, DateType, tempDateValue1, IsZeroInDate) Then
                                row(filter.FilterField) = tempDateValue1
                            Else
                                row(filter.FilterField) = DBNull.Value

                            End If
                    End Select
                Next
            Next 'row As DataRow

            ' The table's DefaultView carries the combined filter. ToTable later keeps only the
            ' rows it shows.
            nvTempSource = _SourceData.DefaultView
            ' Filters.ConditionString joins the conditions with AND, or with OR whenever AND
            ' is not set. The view filter is set while the template culture is still current,
            ' and the thread culture is restored right after.
            nvTempSource.RowFilter = Filters.ConditionString(If(IsFilterConditionAND, "AND", "OR"))
            ' Reset culture setting to original
            Threading.Thread.CurrentThread.CurrentCulture = objCurrentThreadCultureInfo

            ' Puts the text columns back under their own names, so later steps such as date
            ' and number formatting see the source text rather than the typed copies.
            For Each filter As RowFilter In Filters
                ' Uses the same two-name test as the conversion loop, so each renamed field is put
                ' back once.
                If Not _SourceData.Columns.IndexOf(filter.FilterField) = -1 _
                And Not _SourceData.Columns.IndexOf(filter.FilterField & "_0") = -1 Then
                    ' The typed column is dropped and the text column gets its name back. A field
                    ' that was never converted is left as it is.
                    _SourceData.Columns.Remove(filter.FilterField)
                    _SourceData.Columns(filter.FilterField & "_0").ColumnName = filter.FilterField
                End If
            Next 'filter As Predefined.RowFilter

            ' ToTable copies only the rows that pass the filter. That table replaces
            ' _SourceData, and FilteredSourceData is rebuilt on it.
            tbTempSource = nvTempSource.ToTable
            ' The old view and table are disposed only after ToTable has copied the kept rows out
            ' of them.
            nvTempSource.Dispose()
            _SourceData.Dispose()
            _SourceData = tbTempSource

            ' The new table's own view has no RowFilter, so FilteredSourceData shows every kept
            ' row.
            _FilteredSourceData = _SourceData.DefaultView


        Catch ex As Exception
            ' Every failure, including the collected setting errors, comes out with this prefix.
            ' PrepareForPreview then wraps it again in a MagicException.
            Throw New Exception("Error applying Filter Settings : " & vbNewLine & ex.Message.ToString)
        Finally
            ' This also runs on success, when the culture was already restored. Setting it again
            ' changes nothing.
            If objCurrentThreadCultureInfo IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = objCurrentThreadCultureInfo
        End Try

    End Sub

    ''' <summary>
    ''' Rejects source rows that share the same values in every reference field that has a name.
    ''' Fields left empty take no part. With no rows, or with no reference field set, nothing is
    ''' checked.
    ''' </summary>
    Private Sub ApplyReferenceFieldSetting(ByVal fileFormat As String)

        Dim referencefiledstring As String
        Dim ctr As Integer = 0
        Dim RecordTName As String = ""

        Try
            'REGION: ReferenceFieldSetting

            If Common.HelperModule.IsFileFormatUsingRecordTypes(fileFormat) Then
                ' The label changes only the row numbering and the record name placed in the
                ' messages below.
                RecordTName = "Payment Record"
            Else
                RecordTName = "Record"
            End If

            ' Empty names leave extra commas, which Trim removes. Example: with only field 2
            ' set to "Ref", the string is ",Ref," and then becomes "Ref". With all three empty
            ' it becomes "", and the method returns.
            referencefiledstring = String.Format("{0},{1},{2}", Me.DuplicateTxnRef1, Me.DuplicateTxnRef2, Me.DuplicateTxnRef3).Trim(","c)

            ' The rows are counted before any filtering, so every loaded row takes part in the
            ' check.
            Dim recordCount As Integer = _SourceData.Rows.Count
            Dim strFilter As String
            Dim nvSource As DataView


            ' "Or" evaluates both sides. Either an empty table or no reference field ends the
            ' check.
            If recordCount = 0 Or referencefiledstring = "" Then Exit Sub


            strFilter = ""

            ' Every row is tested. A group of three equal rows is found at its first row, and the
            ' method throws there.
            For rowIdx As Integer = 0 To recordCount - 1

                ' "1=1" gives each AND clause something to join to. Example with fields 1 and
                ' 3 set: "1=1 AND <field1>='<value>' AND <field3>='<value>'", using this row's
                ' values with single quotes escaped.
                strFilter = "1=1"
                ' Column names go through EscapeSpecialCharsForColumnName and values through
                ' EscapeSingleQuote, so a value such as it's cannot end the quoted literal early.
                If Me.DuplicateTxnRef1 <> "" Then strFilter = String.Format(" {0} AND {1}='{2}'", strFilter, Common.HelperModule.EscapeSpecialCharsForColumnName(Me.DuplicateTxnRef1), Common.HelperModule.EscapeSingleQuote(_SourceData.Rows(rowIdx).Item(Me.DuplicateTxnRef1)))
                If Me.DuplicateTxnRef2 <> "" Then strFilter = String.Format(" {0} AND {1}='{2}'", strFilter, Common.HelperModule.EscapeSpecialCharsForColumnName(Me.DuplicateTxnRef2), Common.HelperModule.EscapeSingleQuote(_SourceData.Rows(rowIdx).Item(Me.DuplicateTxnRef2)))
                If Me.DuplicateTxnRef3 <> "" Then strFilter = String.Format(" {0} AND {1}='{2}'", strFilter, Common.HelperModule.EscapeSpecialCharsForColumnName(Me.DuplicateTxnRef3), Common.HelperModule.EscapeSingleQuote(_SourceData.Rows(rowIdx).Item(Me.DuplicateTxnRef3)))

                ' The table's shared DefaultView is reused for every row, and its filter is
                ' cleared at the end of each pass.
                nvSource = _SourceData.DefaultView
                ' DataView string comparisons follow DataTable.CaseSensitive, which is False
                ' unless the table sets it. Values that differ only in case therefore count as
                ' equal here.
                nvSource.RowFilter = strFilter

                ' More than one match means this row has duplicates. Every row in the group is
                ' listed, and the method throws at the first such group. A filter is rebuilt
                ' for every row, so the work grows with the square of the row count.
                If nvSource.Count > 1 Then

                    ' Collects one line for each row of the duplicate group.
                    Dim errmessage As New Text.StringBuilder

                    For Each drv As DataRowView In nvSource
                        If RecordTName.Equals("Payment Record", StringComparison.InvariantCultureIgnoreCase) Then
                            ' Payment rows are numbered by their 1-based position in the
                            ' payment table. Plain rows are numbered by sheet row. Example:
                            ' with TransactionStartingRow 5, index 0 is reported as row 5.
                            ctr = _SourceData.Rows.IndexOf(drv.Row) + 1
                        Else
                            ctr = _SourceData.Rows.IndexOf(drv.Row) + (FirstTransactionRowNumber() - 1) + 1
                        End If

                        ' Which message code is used depends on which of the three fields are
                        ' set. Each of the seven combinations has its own code.
                        If Not Me.DuplicateTxnRef1 = "" And Not Me.DuplicateTxnRef2 = "" And Not Me.DuplicateTxnRef3 = "" Then
                            ' E0005020 gets the row number, the three field names and the record
                            ' label. The other codes get the names of only the fields that are
                            ' set.
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005020"), ctr, Me.DuplicateTxnRef1, Me.DuplicateTxnRef2, Me.DuplicateTxnRef3, RecordTName))
                        ElseIf Not Me.DuplicateTxnRef1 = "" And Not Me.DuplicateTxnRef2 = "" And Me.DuplicateTxnRef3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005030"), ctr, Me.DuplicateTxnRef1, Me.DuplicateTxnRef2, RecordTName))
                        ElseIf Not Me.DuplicateTxnRef1 = "" And Me.DuplicateTxnRef2 = "" And Not Me.DuplicateTxnRef3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005040"), ctr, Me.DuplicateTxnRef1, Me.DuplicateTxnRef3, RecordTName))
                        ElseIf Me.DuplicateTxnRef1 = "" And Not Me.DuplicateTxnRef2 = "" And Not Me.DuplicateTxnRef3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005050"), ctr, Me.DuplicateTxnRef2, Me.DuplicateTxnRef3, RecordTName))
                        ElseIf Not Me.DuplicateTxnRef1 = "" And Me.DuplicateTxnRef2 = "" And Me.DuplicateTxnRef3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005060"), ctr, Me.DuplicateTxnRef1, RecordTName))
                        ElseIf Me.DuplicateTxnRef1 = "" And Not Me.DuplicateTxnRef2 = "" And Me.DuplicateTxnRef3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005070"), ctr, Me.DuplicateTxnRef2, RecordTName))
                        ElseIf Me.DuplicateTxnRef1 = "" And Me.DuplicateTxnRef2 = "" And Not Me.DuplicateTxnRef3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005080"), ctr, Me.DuplicateTxnRef3, RecordTName))
                        End If

                    Next
                    ' Throws at the first duplicate group found; later groups are not reported.
                    If Not errmessage.ToString = String.Empty Then Throw New Exception(errmessage.ToString)
                End If
                ' Clears the filter so that the next row is tested against the full table.
                nvSource.RowFilter = String.Empty
            Next

        Catch ex As Exception
            ' The prefix goes first, and the original message lines follow on the next line.
            Throw New Exception("Error applying Reference Field Settings : " & vbNewLine & ex.Message.ToString)
        End Try

    End Sub

    'Format Source's date values into corresponding Bank Field Date Format
    Private Sub FormatDateValuesToBankFieldDateFormat(ByVal errorPrefix As String)

        ' Rewrites every non-empty cell whose column is mapped to a DateTime bank field into
        ' that field's date format. In error messages, rows are numbered from
        ' TransactionStartingRow for the "Record" prefix and from 1 for the other prefixes.
        Dim constDate As DateTime
        Dim currentSrcField As MapSourceField
        Dim bankFldDtFormat As String
        ' The counter starts one below the first line. Example: TransactionStartRowNumber "5"
        ' gives 4, so the first row is reported as 5 and the third as 7. For any other prefix the
        ' counter starts at 0, and the first row is 1.
        Dim transactionStartRow As Integer = FirstTransactionRowNumber() - 1
        If errorPrefix.Equals("Record", StringComparison.InvariantCultureIgnoreCase) = False Then transactionStartRow = 0

        For Each row As DataRow In _SourceData.Rows
            For Each col As DataColumn In _SourceData.Columns
                ' A throwaway MapSourceField carries the column name and value so that
                ' MappedSourceFields.IsFound can be asked about this one cell.
                currentSrcField = New MapSourceField
                currentSrcField.SourceFieldName = col.ColumnName

                ' Empty cells are skipped before any lookup, so they never fail the date check.
                If HelperModule.IsNothingOrEmptyString(row.Item(col)) Then Continue For
                currentSrcField.SourceFieldValue = row.Item(col).ToString

                ' "" means the column maps to no DateTime bank field, so its value is left as
                ' it is.
                bankFldDtFormat = GetBankFieldDateFormatForSourceField(currentSrcField)
                If bankFldDtFormat = "" Then Continue For

                Dim rowColValue As String = row.Item(col.ToString())
                ' Text that does not parse with DateSeparator, DateType and IsZeroInDate stops the
                ' whole preview with E0005100, naming the row, the column and the label.
                If Not ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(row.Item(col).ToString, Me.DateSeparator, Me.DateType, constDate, Me.IsZeroInDate) Then
                    Throw New Exception(String.Format(MsgReader.GetString("E0005100"), transactionStartRow + 1, col.ColumnName, errorPrefix))
                End If
                ' In a .NET format string, "/" stands for the culture's date separator. Using
                ' en-US makes it come out as a slash.
                row.Item(col) = constDate.ToString(bankFldDtFormat, Common.HelperModule.enUSCulture)
            Next 'col As DataColumn
            ' The counter moves once per table row, however many columns were skipped.
            transactionStartRow += 1
        Next 'row As DataRow

    End Sub

    Private Sub FormatNumberValuesToBankFieldNumberFormat(ByVal errorPrefix As String)

        ' Replaces each non-empty cell mapped to a Number or Currency bank field with its
        ' Decimal value, parsed with the template separators. Error row numbering follows the
        ' same rule as the date method.
        Dim constDecimal As Decimal
        Dim currentSrcField As MapSourceField
        ' The start of the counter follows the same rule as in the date method.
        Dim transactionStartRow As Integer = FirstTransactionRowNumber() - 1

        If errorPrefix.Equals("Record", StringComparison.InvariantCultureIgnoreCase) = False Then transactionStartRow = 0

        For Each row As DataRow In _SourceData.Rows

            For Each col As DataColumn In _SourceData.Columns
                currentSrcField = New MapSourceField
                currentSrcField.SourceFieldName = col.ColumnName

                ' Empty cells are skipped before the bank field lookup.
                If HelperModule.IsNothingOrEmptyString(row.Item(col)) Then Continue For
                currentSrcField.SourceFieldValue = row.Item(col).ToString

                ' Only cells whose column maps to a Number or Currency bank field are parsed.
                If IsMappedBankFieldDataTypeNumber(currentSrcField) = False Then Continue For
                If HelperModule.IsNothingOrEmptyString(row.Item(col).ToString) Then Continue For

                'to check if field value has "-" in the last and then assign the correct value
                If row.Item(col).ToString.EndsWith("-") Then
                    ' A trailing minus moves to the front before parsing. Example: "125.50-"
                    ' becomes "-125.50".
                    row.Item(col) = "-" & row.Item(col).ToString.Substring(0, row.Item(col).Length - 1)
                End If
                ' Parsing uses the template separators passed in, not the thread culture. A
                ' failure stops the preview with E0005110 for the row, the column and the label.
                If Not HelperModule.IsDecimalDataType(row.Item(col).ToString, Me.DecimalSeparator, Me.ThousandSeparator, constDecimal) Then
                    Throw New Exception(String.Format(MsgReader.GetString("E0005110"), transactionStartRow + 1, col.ColumnName, errorPrefix))
                End If
                ' The column is String typed, so the cell now holds the text form of the parsed
                ' Decimal instead of the source text.
                row.Item(col) = constDecimal

            Next 'col As DataColumn
            transactionStartRow += 1
        Next 'row As DataRow

    End Sub

    ''' <summary>
    ''' The first DateTime bank field that maps the source field decides the format. Returns ""
    ''' when there is none.
    ''' </summary>
    Private Function GetBankFieldDateFormatForSourceField(ByVal SrcField As MapSourceField) As String

        ' Bank fields are searched in list order. The "DateTime" comparison is exact, so the same
        ' name in a different case would not match.
        For Each bankFld As MapBankField In MapBankFields
            If bankFld.DataType = "DateTime" Then
                ' IsFound decides whether this bank field maps the source column.
                If bankFld.MappedSourceFields.IsFound(SrcField) Then
                    ' Upper-case D and Y become the .NET day and year letters, and M keeps its
                    ' meaning. Example: "DD/MM/YYYY" becomes "dd/MM/yyyy".
                    Return bankFld.DateFormat.Replace("D", "d").Replace("Y", "y")
                End If
            End If
        Next
        Return ""

    End Function

    ''' <summary>
    ''' Number and Currency both count as numeric; the type names are compared exactly.
    ''' </summary>
    Private Function IsMappedBankFieldDataTypeNumber(ByVal SrcField As MapSourceField) As Boolean

        ' "Or" evaluates both comparisons. Both type names must match exactly, including case.
        For Each bankFld As MapBankField In MapBankFields
            If bankFld.DataType = "Number" Or bankFld.DataType = "Currency" Then
                If bankFld.MappedSourceFields.IsFound(SrcField) Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' The 1-based line of the first transaction; 1 when no row number is set, as with
    ''' records that follow one another.
    ''' </summary>
    Private Function FirstTransactionRowNumber() As Integer
        ' An empty or Nothing value gives 1, so row numbering works without a start row.
        If HelperModule.IsNothingOrEmptyString(TransactionStartRowNumber) Then Return 1
        ' Non-numeric text makes Convert.ToInt32 throw.
        Return Convert.ToInt32(TransactionStartRowNumber)
    End Function

    ''' <summary>
    ''' Reads every line of a source file. Without a definition file the encoding is detected
    ''' from the file itself; a file made through a definition file is UTF-8.
    ''' </summary>
    Private Function ReadSourceLines(ByVal sourceFileName As String) As List(Of String)
        Dim fileEncoding As Encoding = Encoding.UTF8

        ' Checked first, so a missing file gives this MagicException instead of an IO exception
        ' from ReadAllLines.
        If Not File.Exists(sourceFileName) Then
            Throw New MagicException("Source File not found.Please check your file path.")
        End If

        If HelperModule.IsNothingOrEmptyString(DefinitionFileName) Then
            ' GetFileEncoding decides the encoding when no definition file is named.
            fileEncoding = HelperModule.GetFileEncoding(sourceFileName)
        End If

        ' ReadAllLines splits on CR, LF and CRLF and drops the line endings, so the lines hold no
        ' line-break characters.
        Return New List(Of String)(File.ReadAllLines(sourceFileName, fileEncoding))
    End Function

    ''' <summary>
    ''' Reads the records of a source file. With IsDelimited the records follow one another
    ''' without line breaks: from StartingCharacterPos on, each takes LenOfStartingCharacter
    ''' characters. Otherwise each non-blank line from TransactionStartRowNumber to
    ''' transactionEndRow (both 1-based, 0 meaning the last line) is a record. The last
    ''' removeRowsFromEnd records are dropped.
    ''' </summary>
    Private Function ReadSourceRecords(ByVal sourceFileName As String, ByVal transactionEndRow As Integer, ByVal removeRowsFromEnd As Integer) As List(Of String)
        Dim lines As List(Of String) = ReadSourceLines(sourceFileName)
        Dim records As New List(Of String)

        If IsDelimited Then
            ' The lines are joined with nothing between them, so line breaks do not count as
            ' characters. Example: StartingCharacterPos "3", LenOfStartingCharacter "4" and
            ' content "xxAAAABBBBCC" give "AAAA", "BBBB" and "CC". The last record may be shorter
            ' than the length.
            Dim content As String = String.Concat(lines.ToArray())
            Dim recordLength As Integer = Convert.ToInt32(LenOfStartingCharacter)
            ' Converts the 1-based position to a 0-based index into the joined content.
            Dim position As Integer = Convert.ToInt32(StartingCharacterPos) - 1

            ' A length of 0 or less gives no records instead of looping forever. A start beyond
            ' the content also gives no records.
            While recordLength > 0 AndAlso position < content.Length
                records.Add(content.Substring(position, Math.Min(recordLength, content.Length - position)))
                position += recordLength
            End While
        Else
            Dim startRow As Integer = FirstTransactionRowNumber()

            If transactionEndRow = 0 Then
                transactionEndRow = lines.Count
            End If

            ' E03010020 is raised when the end row comes before the start row. Example: start 5
            ' and end 3.
            If transactionEndRow < startRow Then
                Throw New MagicException(MsgReader.GetString("E03010020"))
            End If

            If transactionEndRow > lines.Count Then
                Throw New MagicException("Transaction Ends at Row is greater than the total no:of records in the text file.Please fill in Transaction Ends at Row again.")
            End If

            ' Blank lines inside the range are skipped. Example: rows 2 to 6 with row 4 blank give
            ' four records.
            For rowNo As Integer = startRow To transactionEndRow
                If lines(rowNo - 1).Trim.Length > 0 Then
                    records.Add(lines(rowNo - 1))
                End If
            Next
        End If

        ' Math.Min stops the removal at an empty list. Example: 3 records with removeRowsFromEnd 5
        ' remove all three. This step runs in both modes.
        For ctr As Integer = 1 To Math.Min(removeRowsFromEnd, records.Count)
            records.RemoveAt(records.Count - 1)
        Next

        Return records
    End Function

    ''' <summary>
    ''' Splits one record into its field values. A fixed-width record is cut where the ";"
    ''' marks typed into SampleRow stand: a mark at index i after k earlier marks cuts at i - k,
    ''' so "AB;CDE;F" cuts at 2 and 5. Other records are split at the delimiter, honouring the
    ''' enclosure character.
    ''' </summary>
    Private Function SplitRecord(ByVal record As String) As String()
        ' Example: SampleRow "AB;CDE;F" and record "1234567" give "12", "345" and "67". A sample
        ' with n marks always gives n + 1 fields.
        If IsFixedWidthFile Then
            Dim fields As New List(Of String)
            ' A Nothing SampleRow has no marks, so the whole record becomes a single field.
            Dim sample As String = IIf(SampleRow Is Nothing, "", SampleRow)
            Dim start As Integer = 0
            Dim marks As Integer = 0

            For idx As Integer = 0 To sample.Length - 1
                If sample.Chars(idx) = ";"c Then
                    ' Mid gives "" past the end, so a short record still gives every field.
                    fields.Add(Mid(record, start + 1, idx - marks - start))
                    ' The next cut starts at the mark's index minus the marks seen before it. The
                    ' marks take no place in the record itself.
                    start = idx - marks
                    marks += 1
                End If
            Next
            ' The last field takes the rest of the record, however long it is.
            fields.Add(Mid(record, start + 1))

            Return fields.ToArray()
        End If

        ' Delimited records are split through HelperModule.Split with the translated delimiter and
        ' enclosure. Nothing is passed as the enclosure when none is set.
        Return HelperModule.Split(record, GetDelimiter(), GetEnclosureCharacter(), True)
    End Function

    ''' <summary>
    ''' Turns the delimiter shown in the list into the character itself.
    ''' </summary>
    Private Function GetDelimiter() As String
        ' Example: "<Tab>" gives a tab character and "Other" gives OtherSeparator as typed. ";" is
        ' returned unchanged.
        Select Case DelimiterCharacter
            Case "Other"
                Return OtherSeparator
            Case "<Tab>"
                Return ControlChars.Tab
            Case "<Space>"
                Return " "
            Case Else
                Return DelimiterCharacter
        End Select
    End Function

    ''' <summary>
    ''' Nothing for "None"; any entry other than the single-quote one means a double quote.
    ''' </summary>
    Private Function GetEnclosureCharacter() As String
        ' Both an empty value and "None" give Nothing, which SplitRecord passes on as the
        ' enclosure.
        If HelperModule.IsNothingOrEmptyString(EnclosureCharacter) OrElse EnclosureCharacter = "None" Then
            Return Nothing
        End If

        Return IIf(EnclosureCharacter = "Single Quote(')", "'", """")
    End Function

    ''' <summary>
    ''' Tells a split record's type from the indicator columns, which are 1-based field
    ''' numbers: "P", "W", "I", or "" when no indicator matches.
    ''' </summary>
    Private Function GetRecordType(ByVal fields As String()) As String
        If IsIndicatorFound(fields, PColumn, PIndicator) Then Return "P"
        If IsIndicatorFound(fields, WColumn, WIndicator) Then Return "W"
        If IsIndicatorFound(fields, IColumn, IIndicator) Then Return "I"
        Return ""
    End Function

    Private Function IsIndicatorFound(ByVal fields As String(), ByVal column As String, ByVal indicator As String) As Boolean
        ' If either setting is empty, that record type is not configured and never matches.
        If HelperModule.IsNothingOrEmptyString(column) OrElse HelperModule.IsNothingOrEmptyString(indicator) Then Return False

        ' Example: column "2" reads fields(1).
        Dim idx As Integer = Convert.ToInt32(column) - 1
        ' A record too short for the column does not match, instead of failing.
        If idx < 0 OrElse idx >= fields.Length Then Return False

        ' The field is trimmed here. The indicator was already trimmed by its setter, and case is
        ' ignored.
        Return fields(idx).Trim.Equals(indicator, StringComparison.InvariantCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' The names and values lists grow together, so index i in each describes the same field.
    ''' </summary>
    Private Sub AddRecordFields(ByVal prefix As String, ByVal fields As String(), ByVal names As List(Of String), ByVal values As List(Of String))
        For idx As Integer = 0 To fields.Length - 1
            names.Add(prefix & (idx + 1).ToString)
            values.Add(fields(idx))
        Next
    End Sub

    ''' <summary>
    ''' Splits the records into the payment, tax and invoice tables. Each table has a text ID
    ''' column, the payment counter that links a P record to the W and I records after it, and
    ''' grows to the widest record of its type (P-Field1.., W-Field1.., I-Field1..).
    ''' </summary>
    Private Sub GenerateSourceTransactionSet(ByVal records As List(Of String))
        Dim ID As Integer = 0
        Dim fields As String()
        Dim rowData As DataRow
        Dim table As DataTable
        Dim prefix As String

        ' New tables are made on each call, so data from an earlier preview is dropped.
        _tblPaymentSrc = New DataTable("Payment")
        _tblTaxSrc = New DataTable("PaymentTax")
        _tblInvoiceSrc = New DataTable("PaymentInvoice")

        _tblPaymentSrc.Columns.Add("ID", GetType(String))
        _tblTaxSrc.Columns.Add("ID", GetType(String))
        _tblInvoiceSrc.Columns.Add("ID", GetType(String))

        For rowIdx As Integer = 0 To records.Count - 1
            fields = SplitRecord(records(rowIdx))

            Select Case GetRecordType(fields)
                Case "P"
                    ID = ID + 1
                    table = _tblPaymentSrc
                    prefix = "P-Field"
                Case "W"
                    table = _tblTaxSrc
                    prefix = "W-Field"
                Case "I"
                    table = _tblInvoiceSrc
                    prefix = "I-Field"
                Case Else
                    ' A record with no matching indicator stops the build. The reported row is
                    ' FirstTransactionRowNumber plus the record's index.
                    Throw New MagicException(String.Format(MsgReader.GetString("E02010080"), FirstTransactionRowNumber() + rowIdx))
            End Select

            If ID = 0 Then
                Throw New MagicException("'Transaction Start Row' must be a valid P-record.")
            End If

            ' Example: the first P record with 3 fields meets a table holding only ID, so P-Field1
            ' to P-Field3 are added. A later P record with 5 fields finds 4 columns and adds
            ' P-Field4 and P-Field5. Shorter records leave the extra columns DBNull.
            For col As Integer = table.Columns.Count To fields.Length
                table.Columns.Add(prefix & col.ToString, GetType(String))
            Next

            rowData = table.NewRow()
            ' The ID goes into the String column as text, such as "1".
            rowData(0) = ID
            For col As Integer = 0 To fields.Length - 1
                ' Field k goes into column k + 1, after the ID column.
                rowData(col + 1) = fields(col)
            Next
            table.Rows.Add(rowData)
        Next

    End Sub

#End Region

#Region "Validations"

    ''' <summary>
    ''' Called from New, so every instance registers these rules once, including instances
    ''' created while deserializing.
    ''' </summary>
    Protected Overrides Sub Initialize()

        ' Each ValidationArgs names the property checked and the label used in its message.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("OutputTemplateName", "Master Template Name"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("CommonTemplateName", "Common Template Name"))
        ' A second rule on CommonTemplateName, with a pattern made of punctuation characters and
        ' the message E02000030. What the final argument means is defined by RegExValidationArgs.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.RegExMatch, New ZALVALIX.MAGIC.Common.CommonRules.RegExValidationArgs("CommonTemplateName", "[.,;!@#$%^&*+=/\?'""|:<>`~]+?", "Common Template Name", MsgReader.GetString("E02000030"), True))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("SourceFileName", "Source File Name"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DelimiterCharacter", "Delimiter"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DecimalSeparator", "Decimal Separator"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("ThousandSeparator", "Thousand Separator"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DateType", "Date Type"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DateSeparator", "Date Separator"))

        ' The rules from here on are methods of this class, so they can read other settings of the
        ' same object.
        MyBase.ValidationEngine.AddValidationRule(AddressOf AdviceChar, New ValidationArgs("AdviceRecordCharPos", "No. of Characters per Advice Record"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf AdviceDelimiter, New ValidationArgs("AdviceRecordDelimiter", "Delimiter"))
        ' DecimalSeparator has two rules: the required rule above and the clash check with
        ' ThousandSeparator.
        MyBase.ValidationEngine.AddValidationRule(AddressOf DecimalSep, New ValidationArgs("DecimalSeparator", "Decimal Separator"))
        ' Registered under MapBankFields, but the rule checks MapSourceFields as well.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateMapping, New ValidationArgs("MapBankFields", "Bank Field"))

        ' The rules are run once straight away, so the engine holds results for the newly built,
        ' mostly empty object.
        MyBase.ValidationEngine.Validate()

    End Sub

    ''' <summary>
    ''' Compared only when both values are one character after trimming.
    ''' </summary>
    Public Function DecimalSep(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        ' "Or" evaluates both sides. If either separator is unset, the check passes.
        If HelperModule.IsNothingOrEmptyString(Me.DecimalSeparator) Or HelperModule.IsNothingOrEmptyString(Me.ThousandSeparator) Then Return True

        ' Example: "," on both sides fails with E02000070. "No Separator" on both sides is longer
        ' than one character and passes.
        If Me.DecimalSeparator.Trim.Length = 1 And Me.ThousandSeparator.Trim.Length = 1 Then
            If Me.DecimalSeparator.Trim = Me.ThousandSeparator.Trim Then
                e.Description = MsgReader.GetString("E02000070")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Required only in after-character mode.
    ''' </summary>
    Public Function AdviceChar(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' CallByName reads the property named in e.PropertyName through late binding, so the name
        ' registered in Initialize must be a real property.
        Dim temp As String = CStr(CallByName(target, e.PropertyName, CallType.Get))

        ' Example: with after-character mode on and AdviceRecordCharPos empty, the rule fails with
        ' E02000270 and the label from ValidationArgs.
        If Me.IsAdviceRecordAfterCharacter And HelperModule.IsNothingOrEmptyString(temp) Then
            e.Description = String.Format(MsgReader.GetString("E02000270"), ValidationArgs.GetFriendlyPropertyName(e))
            Return False
        End If
        Return True
    End Function

    Public Function AdviceDelimiter(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' Reads the registered property the same way as AdviceChar.
        Dim temp As String = CStr(CallByName(target, e.PropertyName, CallType.Get))

        ' Same rule for the delimiter in delimited advice mode, reported with E02000280.
        If Me.IsAdviceRecordDelimited And HelperModule.IsNothingOrEmptyString(temp) Then
            e.Description = String.Format(MsgReader.GetString("E02000280"), ValidationArgs.GetFriendlyPropertyName(e))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A template needs at least one bank field and at least one source field.
    ''' </summary>
    Public Function ValidateMapping(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' "Or" evaluates both counts. If either list is empty, the rule fails with E02000320.
        If Me.MapBankFields.Count = 0 Or Me.MapSourceFields.Count = 0 Then
            e.Description = MsgReader.GetString("E02000320")
            Return False
        Else
            Return True
        End If
    End Function

#End Region

End Class
