Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Serializable business object whose own validation rules are registered by Initialize, which the
''' constructor calls. IsValid combines those rules with the state of every item in the eight
''' setting collections.
''' </summary>
<Serializable()> _
Public Class CommonTemplateExcelDetail

    Inherits BusinessBase
    Implements ZALVALIX.MAGIC.CommonTemplate.ICommonTemplate

    ''' <summary>
    ''' Shared by all instances. The constructor points it at each new object, and LoadFromFile2 and
    ''' LoadForMigration point it at the object they return, so it holds whichever of these ran
    ''' last.
    ''' </summary>
    <NonSerialized()> Public Shared DataContainer As CommonTemplateExcelDetail

    ''' <summary>
    ''' Looks up error texts by code, such as E02010110, in the resources of the assembly that
    ''' holds ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

#Region "Public fields"

    ''' <summary>
    ''' Split tables built by GenerateSourceTransactionSet. Each starts with an ID column, and rows
    ''' whose indicator cells match PIndicator, WIndicator or IIndicator land in _tblPaymentSrc,
    ''' _tblTaxSrc and _tblInvoiceSrc respectively. PrepareForPreview later replaces them with
    ''' filtered and formatted copies. They are rebuilt on every run and are not serialized.
    ''' </summary>
    <System.NonSerialized()> Public _tblPaymentSrc As DataTable
    <System.NonSerialized()> Public _tblTaxSrc As DataTable
    <System.NonSerialized()> Public _tblInvoiceSrc As DataTable

    ''' <summary>
    ''' Working table for preview. In the plain path its columns come from MapSourceFields. In the
    ''' record-type path it is a copy of the payment table, and PrepareForPreview also reuses it as
    ''' scratch space while formatting the tax and invoice tables.
    ''' </summary>
    <System.NonSerialized()> Private _SourceData As DataTable
    ''' <summary>
    ''' View over _SourceData after row filtering; ApplyRowFilters replaces it with the default view
    ''' of the filtered copy.
    ''' </summary>
    <System.NonSerialized()> Private _FilteredSourceData As DataView
    <System.NonSerialized()> Private _outputfileformat As String

#End Region

#Region "Properties"

#Region "Input or Current Parameters"

    ''' <summary>
    ''' Each scalar setting has three fields. The _cur field holds the live value behind the
    ''' property, _old is the snapshot that BeginEdit takes and CancelEdit restores, and _ori is the
    ''' copy that ApplyEdit stores. WriteXml and ReadXml write and read all three, and Clone copies
    ''' all three.
    ''' </summary>
    Private _curIsDraft As Boolean
    Private _oldIsDraft As Boolean
    Private _oriIsDraft As Boolean '<--- for storing original value.(online update only)

    Private _curOutputTemplate As String
    Private _oldOutputTemplate As String
    Private _oriOutputTemplate As String '<--- for storing original value.(online update only)

    Private _curCommonTemplateName As String
    Private _oldCommonTemplateName As String
    Private _oriCommonTemplateName As String '<--- for storing original value.(online update only)

    Private _curSampleSourceFile As String
    Private _oldSampleSourceFile As String
    Private _oriSampleSourceFile As String '<--- for storing original value.(online update only)

    Private _curIsEnabled As Boolean
    Private _oldIsEnabled As Boolean
    Private _oriIsEnabled As Boolean '<--- for storing original value.(online update only)

    Private _curWorksheetName As String
    Private _oldWorksheetName As String
    Private _oriWorksheetName As String '<--- for storing original value.(online update only)

    ''' <summary>
    ''' Filled by GetWorksheetNames with one entry per sheet. Entries are appended, and the
    ''' collection is not cleared first. It is saved and loaded through its own WriteXml and
    ''' ReadXml, and it has no old or original copy.
    ''' </summary>
    Private _curWorksheets As New ExcelWorksheetCollection

    Private _curStartColumn As String
    Private _oldStartColumn As String
    Private _oriStartColumn As String '<--- for storing original value.(online update only)

    Private _curEndColumn As String
    Private _oldEndColumn As String
    Private _oriEndColumn As String '<--- for storing original value.(online update only)

    Private _curSampleRowNo As String
    Private _oldSampleRowNo As String
    Private _oriSampleRowNo As String '<--- for storing original value.(online update only)

    Private _curHeaderAtRow As String
    Private _oldHeaderAtRow As String
    Private _oriHeaderAtRow As String '<--- for storing original value.(online update only)

    Private _curTransactionStartingRow As String
    Private _oldTransactionStartingRow As String
    Private _oriTransactionStartingRow As String '<--- for storing original value.(online update only)

    Private _curHeaderAsFieldName As Boolean
    Private _oldHeaderAsFieldName As Boolean
    Private _oriHeaderAsFieldName As Boolean '<--- for storing original value.(online update only)

    Private _curDecimalSeparator As String
    Private _oldDecimalSeparator As String
    Private _oriDecimalSeparator As String '<--- for storing original value.(online update only)

    Private _curThousandSeparator As String
    Private _oldThousandSeparator As String
    Private _oriThousandSeparator As String '<--- for storing original value.(online update only)

    Private _curDateType As String
    Private _oldDateType As String
    Private _oriDateType As String '<--- for storing original value.(online update only)

    Private _curDateSeparator As String
    Private _oldDateSeparator As String
    Private _oriDateSeparator As String '<--- for storing original value.(online update only)

    Private _curIsZerosInDate As Boolean
    Private _oldIsZerosInDate As Boolean
    Private _oriIsZerosInDate As Boolean '<--- for storing original value.(online update only)

    Private _curReferenceField1 As String
    Private _oldReferenceField1 As String
    Private _oriReferenceField1 As String '<--- for storing original value.(online update only)

    Private _curReferenceField2 As String
    Private _oldReferenceField2 As String
    Private _oriReferenceField2 As String '<--- for storing original value.(online update only)

    Private _curReferenceField3 As String
    Private _oldReferenceField3 As String
    Private _oriReferenceField3 As String '<--- for storing original value.(online update only)

    Private _curRemittanceAmount As String
    Private _oldRemittanceAmount As String
    Private _oriRemittanceAmount As String '<--- for storing original value.(online update only)

    Private _curIsAmountInDollars As Boolean
    Private _oldIsAmountInDollars As Boolean
    Private _oriIsAmountInDollars As Boolean '<--- for storing original value.(online update only)

    Private _curIsAmountInCents As Boolean
    Private _oldIsAmountInCents As Boolean
    Private _oriIsAmountInCents As Boolean '<--- for storing original value.(online update only)

    Private _curAdviceRecord As String
    Private _oldAdviceRecord As String
    Private _oriAdviceRecord As String '<--- for storing original value.(online update only)

    Private _curIsAdviceRecForEveryRow As Boolean
    Private _oldIsAdviceRecForEveryRow As Boolean
    Private _oriIsAdviceRecForEveryRow As Boolean '<--- for storing original value.(online update only)

    Private _curIsAdviceRecAfterEveryChar As Boolean
    Private _oldIsAdviceRecAfterEveryChar As Boolean
    Private _oriIsAdviceRecAfterEveryChar As Boolean '<--- for storing original value.(online update only)

    Private _curIsAdviceRecDelimiter As Boolean
    Private _oldIsAdviceRecDelimiter As Boolean
    Private _oriIsAdviceRecDelimiter As Boolean '<--- for storing original value.(online update only)

    Private _curAdviceRecChar As String
    Private _oldAdviceRecChar As String
    Private _oriAdviceRecChar As String '<--- for storing original value.(online update only)

    Private _curAdviceRecDelimiter As String
    Private _oldAdviceRecDelimiter As String
    Private _oriAdviceRecDelimiter As String '<--- for storing original value.(online update only)

    Private _curFilterCondition As String
    Private _oldFilterCondition As String
    Private _oriFilterCondition As String '<--- for storing original value.(online update only)

    Private _curIsFilterConditionAND As Boolean
    Private _oldIsFilterConditionAND As Boolean
    Private _oriIsFilterConditionAND As Boolean '<--- for storing original value.(online update only)

    Private _curIsFilterConditionOR As Boolean
    Private _oldIsFilterConditionOR As Boolean
    Private _oriIsFilterConditionOR As Boolean '<--- for storing original value.(online update only)

    ''' <summary>
    ''' The setting collections below have no _old or _ori copies, so BeginEdit and CancelEdit leave
    ''' their contents as they are. Clone makes this object share the source object's collection
    ''' instances, and Validate and IsValid walk each one.
    ''' </summary>
    Private _curFilters As New RowFilterCollection

    Private _curMapSourceFields As New MapSourceFieldCollection

    Private _curMapBankFields As New MapBankFieldCollection

    Private _curTranslatorSettings As New TranslatorSettingCollection

    Private _curEditableSettings As New EditableSettingCollection

    Private _curLookupSettings As New LookupSettingCollection

    Private _curCalculatedFields As New CalculatedFieldCollection

    Private _curStringManipulations As New StringManipulationCollection

    Private _curCreatedBy As String
    Private _curCreatedDate As DateTime

    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime

    Private _oriModifiedBy As String '<--- for storing original value.(online update only)
    Private _oriModifiedDate As DateTime '<--- for storing original value.(online update only)

#End Region

#End Region

    ''' <summary>
    ''' Registers the validation rules and runs them once through Initialize, then makes the new
    ''' object the shared DataContainer. Every construction, including one that XmlSerializer
    ''' performs while deserializing, moves DataContainer to the newest object.
    ''' </summary>
    Public Sub New()
        Initialize()
        DataContainer = Me
    End Sub

#Region "Properties"

    Private _sampleRowDataTable As DataTable

    ''' <summary>
    ''' Always returns Nothing, so callers get no editable bank-field names from this class.
    ''' </summary>
    Public ReadOnly Property EditableBankFields() As String()
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SampleRowDataTable() As DataTable
        Get
            Return _sampleRowDataTable
        End Get
    End Property

#Region "Input or Current Parameters"

    ''' <summary>
    ''' Setter pattern used by every scalar property here: the backing field changes and
    ''' OnPropertyChanged fires only when the new value differs. Assigning the current value again
    ''' raises no notification.
    ''' </summary>
    Public Property IsDraft() As Boolean
        Get
            Return _curIsDraft
        End Get
        Set(ByVal Value As Boolean)
            If _curIsDraft <> Value Then
                _curIsDraft = Value
                OnPropertyChanged("IsDraft")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Also serves as ICommonTemplate.OutputTemplateName. RefreshBankFields uses this name to
    ''' choose between fixed and non-fixed master templates and to build the master file path.
    ''' LoadForMigration also searches it for country words.
    ''' </summary>
    Public Property OutputTemplate() As String Implements ICommonTemplate.OutputTemplateName
        Get
            Return _curOutputTemplate
        End Get
        Set(ByVal Value As String)
            ' String setters trim before comparing. VB string comparison treats Nothing and an
            ' empty string as equal, so changing Nothing to "" counts as no change, and so does "
            ' ", which trims to "". In both cases the field keeps Nothing and no notification
            ' fires.
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curOutputTemplate <> Value Then
                _curOutputTemplate = Value
                OnPropertyChanged("OutputTemplate")
            End If
        End Set
    End Property


    Public Property CommonTemplateName() As String
        Get
            Return _curCommonTemplateName
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curCommonTemplateName <> Value Then
                _curCommonTemplateName = Value
                OnPropertyChanged("CommonTemplateName")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Path of the workbook read by PopulateSampleDataGrid and PopulateSampleTransactionSet;
    ''' PrepareForPreview takes its file from a parameter instead.
    ''' </summary>
    Public Property SampleSourceFile() As String
        Get
            Return _curSampleSourceFile
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curSampleSourceFile <> Value Then
                _curSampleSourceFile = Value
                OnPropertyChanged("SampleSourceFile")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always reads as an empty string, and the setter discards its value; this template keeps no
    ''' definition file.
    ''' </summary>
    Public Property DefinitionFile() As String Implements ICommonTemplate.DefinitionFile
        Get
            Return ""
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property IsEnabled() As Boolean
        Get
            Return _curIsEnabled
        End Get
        Set(ByVal Value As Boolean)
            If _curIsEnabled <> Value Then
                _curIsEnabled = Value
                OnPropertyChanged("IsEnabled")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sheet name passed to the Excel reader. GetWorksheetNames sets it to the first sheet it
    ''' lists, including the trailing $ kept in that name.
    ''' </summary>
    Public Property WorksheetName() As String
        Get
            Return _curWorksheetName
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curWorksheetName <> Value Then
                _curWorksheetName = Value
                OnPropertyChanged("WorksheetName")
            End If
        End Set
    End Property

    Public ReadOnly Property Worksheets() As ExcelWorksheetCollection
        Get
            Return _curWorksheets
        End Get
    End Property

    ''' <summary>
    ''' Converted by ExcelHelperModule.GetColumnIndex. The readers drop GetColumnIndex(StartColumn)
    ''' - 1 leading columns, so they treat the index as 1-based. ValidateStartColumn requires it not
    ''' to exceed EndColumn.
    ''' </summary>
    Public Property StartColumn() As String
        Get
            Return _curStartColumn
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curStartColumn <> Value Then
                _curStartColumn = Value
                OnPropertyChanged("StartColumn")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Last column kept by the readers. When its index lies beyond the sheet's width, the readers
    ''' add Field&lt;n&gt; columns up to it instead of failing.
    ''' </summary>
    Public Property EndColumn() As String
        Get
            Return _curEndColumn
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curEndColumn <> Value Then
                _curEndColumn = Value
                OnPropertyChanged("EndColumn")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as text and turned into a 0-based index by subtracting 1 where it is used, so "5"
    ''' selects the fifth row of the table read from the sheet. The SampleRow rule requires it to be
    ''' at least TransactionStartingRow.
    ''' </summary>
    Public Property SampleRowNo() As String
        Get
            Return _curSampleRowNo
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curSampleRowNo <> Value Then
                _curSampleRowNo = Value
                OnPropertyChanged("SampleRowNo")
            End If
        End Set
    End Property

    ''' <summary>
    ''' 1-based row that supplies column names when HeaderAsFieldName is set. A value of "0" gives
    ''' index -1, and the readers then fall back to Field1, Field2 and so on.
    ''' </summary>
    Public Property HeaderAtRow() As String
        Get
            Return _curHeaderAtRow
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curHeaderAtRow <> Value Then
                _curHeaderAtRow = Value
                OnPropertyChanged("HeaderAtRow")
            End If
        End Set
    End Property

    ''' <summary>
    ''' 1-based first data row; the readers skip TransactionStartingRow - 1 rows. The date, number
    ''' and duplicate-reference errors for plain records add this offset back, so the row numbers
    ''' they report match the sheet. The TransactionStartRow rule requires it to be at least
    ''' HeaderAtRow.
    ''' </summary>
    Public Property TransactionStartingRow() As String
        Get
            Return _curTransactionStartingRow
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curTransactionStartingRow <> Value Then
                _curTransactionStartingRow = Value
                OnPropertyChanged("TransactionStartingRow")
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True, PopulateSampleDataGrid and GenerateFieldNames name columns after the cells of
    ''' HeaderAtRow. When False, every column is named Field plus its 1-based position.
    ''' </summary>
    Public Property HeaderAsFieldName() As Boolean
        Get
            Return _curHeaderAsFieldName
        End Get
        Set(ByVal Value As Boolean)
            If _curHeaderAsFieldName <> Value Then
                _curHeaderAsFieldName = Value
                OnPropertyChanged("HeaderAsFieldName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used when parsing numbers in ApplyRowFilters and FormatNumberValuesToBankFieldNumberFormat.
    ''' ApplyRowFilters reads the text "No Separator" as "." here. DecimalSep compares it with
    ''' ThousandSeparator only when both are single characters.
    ''' </summary>
    Public Property DecimalSeparator() As String Implements ICommonTemplate.DecimalSeparator
        Get
            Return _curDecimalSeparator
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curDecimalSeparator <> Value Then
                _curDecimalSeparator = Value
                OnPropertyChanged("DecimalSeparator")
            End If
        End Set
    End Property

    Public Property ThousandSeparator() As String Implements ICommonTemplate.ThousandSeparator
        Get
            Return _curThousandSeparator
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curThousandSeparator <> Value Then
                _curThousandSeparator = Value
                OnPropertyChanged("ThousandSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passed, together with DateSeparator, to HelperModule.GetDateFormatPattern and
    ''' IsDateDataType, which decide how source dates are read.
    ''' </summary>
    Public Property DateType() As String Implements ICommonTemplate.DateType
        Get
            Return _curDateType
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curDateType <> Value Then
                _curDateType = Value
                OnPropertyChanged("DateType")
            End If
        End Set
    End Property

    Public Property DateSeparator() As String Implements ICommonTemplate.DateSeparator
        Get
            Return _curDateSeparator
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curDateSeparator <> Value Then
                _curDateSeparator = Value
                OnPropertyChanged("DateSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to HelperModule.IsDateDataType wherever source dates are parsed.
    ''' </summary>
    Public Property IsZerosInDate() As Boolean Implements ICommonTemplate.IsZerosInDate
        Get
            Return _curIsZerosInDate
        End Get
        Set(ByVal Value As Boolean)
            If _curIsZerosInDate <> Value Then
                _curIsZerosInDate = Value
                OnPropertyChanged("IsZerosInDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three reference fields name source columns whose combined values must be unique per
    ''' record. ApplyReferenceFieldSetting rejects rows that repeat a combination and leaves empty
    ''' entries out of the check.
    ''' </summary>
    Public Property ReferenceField1() As String Implements ICommonTemplate.TransactionReferenceField1
        Get
            Return _curReferenceField1
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curReferenceField1 <> Value Then
                _curReferenceField1 = Value
                OnPropertyChanged("ReferenceField1")
            End If
        End Set
    End Property

    Public Property ReferenceField2() As String Implements ICommonTemplate.TransactionReferenceField2
        Get
            Return _curReferenceField2
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curReferenceField2 <> Value Then
                _curReferenceField2 = Value
                OnPropertyChanged("ReferenceField2")
            End If
        End Set
    End Property

    Public Property ReferenceField3() As String Implements ICommonTemplate.TransactionReferenceField3
        Get
            Return _curReferenceField3
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curReferenceField3 <> Value Then
                _curReferenceField3 = Value
                OnPropertyChanged("ReferenceField3")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Derived from the two amount flags rather than from _curRemittanceAmount: it reads "Dollar"
    ''' or "Cent", or "" when neither flag is set. Assigning either word sets the matching flag,
    ''' which clears the other. Any other text, including "", changes nothing, so this property
    ''' cannot clear both flags.
    ''' </summary>
    Public Property RemittanceAmount() As String
        Get
            Dim buffer As String = String.Empty

            If IsAmountInDollars Then
                buffer = "Dollar"
            ElseIf IsAmountInCents Then
                buffer = "Cent"
            End If

            Return buffer
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            Select Case Value
                Case "Dollar"
                    IsAmountInDollars = True
                Case "Cent"
                    IsAmountInCents = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Dollars and cents are exclusive: switching one on switches the other off through the other
    ''' property's setter.
    ''' </summary>
    Public Property IsAmountInDollars() As Boolean Implements ICommonTemplate.IsAmountInDollars
        Get
            Return _curIsAmountInDollars
        End Get
        Set(ByVal Value As Boolean)
            If _curIsAmountInDollars <> Value Then
                _curIsAmountInDollars = Value
                OnPropertyChanged("IsAmountInDollars")

                ' The recursion stops after one step. Turning IsAmountInCents off runs its setter,
                ' but that setter clears IsAmountInDollars only when cents becomes True.
                If IsAmountInDollars Then
                    IsAmountInCents = False
                End If
            End If
        End Set
    End Property

    Public Property IsAmountInCents() As Boolean Implements ICommonTemplate.IsAmountInCents
        Get
            Return _curIsAmountInCents
        End Get
        Set(ByVal Value As Boolean)
            If _curIsAmountInCents <> Value Then
                _curIsAmountInCents = Value
                OnPropertyChanged("IsAmountInCents")

                If IsAmountInCents Then
                    IsAmountInDollars = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports the first mode that is set, in the order EveryRow, EveryChar, Delimiter, or "" when
    ''' none is set. The setter can only switch a mode on; each mode's setter then clears the other
    ''' two modes and their text fields.
    ''' </summary>
    Public Property AdviceRecord() As String
        Get
            Dim buffer As String = String.Empty

            If IsAdviceRecordForEveryRow Then
                buffer = "EveryRow"
            ElseIf IsAdviceRecordAfterChar Then
                buffer = "EveryChar"
            ElseIf IsAdviceRecordDelimited Then
                buffer = "Delimiter"
            End If

            Return buffer
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            Select Case Value
                Case "EveryRow"
                    IsAdviceRecordForEveryRow = True
                Case "EveryChar"
                    IsAdviceRecordAfterChar = True
                Case "Delimiter"
                    IsAdviceRecordDelimited = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Every-row mode needs neither a character count nor a delimiter. Turning it on clears the
    ''' other two modes and empties both AdviceRecChar and AdviceRecDelimiter.
    ''' </summary>
    Public Property IsAdviceRecordForEveryRow() As Boolean Implements ICommonTemplate.IsAdviceRecordForEveryRow
        Get
            Return _curIsAdviceRecForEveryRow
        End Get
        Set(ByVal Value As Boolean)
            If _curIsAdviceRecForEveryRow <> Value Then
                _curIsAdviceRecForEveryRow = Value
                OnPropertyChanged("IsAdviceRecordForEveryRow")

                If IsAdviceRecordForEveryRow Then
                    IsAdviceRecordAfterChar = False
                    IsAdviceRecordDelimited = False
                    AdviceRecChar = String.Empty
                    AdviceRecDelimiter = String.Empty
                End If
            End If
        End Set
    End Property

    Public Property IsAdviceRecordAfterChar() As Boolean Implements ICommonTemplate.IsAdviceRecordAfterChar
        Get
            Return _curIsAdviceRecAfterEveryChar
        End Get
        Set(ByVal Value As Boolean)
            If _curIsAdviceRecAfterEveryChar <> Value Then
                _curIsAdviceRecAfterEveryChar = Value
                OnPropertyChanged("IsAdviceRecordAfterChar")

                ' After-char mode keeps AdviceRecChar, which it needs, and clears only the
                ' delimiter.
                If IsAdviceRecordAfterChar Then
                    IsAdviceRecordForEveryRow = False
                    IsAdviceRecordDelimited = False
                    AdviceRecDelimiter = String.Empty
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Delimited mode keeps AdviceRecDelimiter, which the AdviceDelimiter rule requires in this
    ''' mode, and empties AdviceRecChar.
    ''' </summary>
    Public Property IsAdviceRecordDelimited() As Boolean Implements ICommonTemplate.IsAdviceRecordDelimited
        Get
            Return _curIsAdviceRecDelimiter
        End Get
        Set(ByVal Value As Boolean)
            If _curIsAdviceRecDelimiter <> Value Then
                _curIsAdviceRecDelimiter = Value
                OnPropertyChanged("IsAdviceRecordDelimited")

                If IsAdviceRecordDelimited Then
                    IsAdviceRecordForEveryRow = False
                    IsAdviceRecordAfterChar = False
                    AdviceRecChar = String.Empty
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checked by the AdviceChar rule, which fails when after-char mode is on and this value is
    ''' empty.
    ''' </summary>
    Public Property AdviceRecChar() As String Implements ICommonTemplate.AdviceRecordChar
        Get
            Return _curAdviceRecChar
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curAdviceRecChar <> Value Then
                _curAdviceRecChar = Value
                OnPropertyChanged("AdviceRecChar")
            End If
        End Set
    End Property

    Public Property AdviceRecDelimiter() As String Implements ICommonTemplate.AdviceRecordDelimiter
        Get
            Return _curAdviceRecDelimiter
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            If _curAdviceRecDelimiter <> Value Then
                _curAdviceRecDelimiter = Value
                OnPropertyChanged("AdviceRecDelimiter")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like RemittanceAmount, this is read from the AND and OR flags rather than from the stored
    ''' field. ApplyRowFilters joins filters with AND only when IsFilterConditionAND is set and with
    ''' OR otherwise, so a state with neither flag set filters as OR.
    ''' </summary>
    Public Property FilterCondition() As String
        Get
            Dim result As String = String.Empty

            If IsFilterConditionAND Then
                result = "AND"
            ElseIf IsFilterConditionOR Then
                result = "OR"
            End If

            Return result
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            Select Case Value
                Case "AND"
                    IsFilterConditionAND = True
                Case "OR"
                    IsFilterConditionOR = True
            End Select
        End Set
    End Property

    Public Property IsFilterConditionAND() As Boolean Implements ICommonTemplate.IsFilterConditionAND
        Get
            Return _curIsFilterConditionAND
        End Get
        Set(ByVal Value As Boolean)
            If _curIsFilterConditionAND <> Value Then
                _curIsFilterConditionAND = Value
                OnPropertyChanged("IsFilterConditionAND")

                If IsFilterConditionAND Then
                    IsFilterConditionOR = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the AND flag, this one is not part of ICommonTemplate. Turning it on clears
    ''' IsFilterConditionAND.
    ''' </summary>
    Public Property IsFilterConditionOR() As Boolean
        Get
            Return _curIsFilterConditionOR
        End Get
        Set(ByVal Value As Boolean)
            If _curIsFilterConditionOR <> Value Then
                _curIsFilterConditionOR = Value
                OnPropertyChanged("IsFilterConditionOR")

                If IsFilterConditionOR Then
                    IsFilterConditionAND = False
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The collection getters below return the live collections, so adding or removing items
    ''' through them changes this template directly.
    ''' </summary>
    Public ReadOnly Property Filters() As RowFilterCollection Implements ICommonTemplate.Filters
        Get
            Return _curFilters
        End Get
    End Property

    Public ReadOnly Property MapSourceFields() As MapSourceFieldCollection Implements ICommonTemplate.MapSourceFields
        Get
            Return _curMapSourceFields
        End Get
    End Property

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

    Private _curPColumn As String
    Private _oldPColumn As String
    Private _oriPColumn As String  '<--- for storing original value.

    Private _curPIndicator As String
    Private _oldPIndicator As String
    Private _oriPIndicator As String  '<--- for storing original value.

    Private _curWColumn As String
    Private _oldWColumn As String
    Private _oriWColumn As String  '<--- for storing original value.

    Private _curWIndicator As String
    Private _oldWIndicator As String
    Private _oriWIndicator As String  '<--- for storing original value.

    Private _curIColumn As String
    Private _oldIColumn As String
    Private _oriIColumn As String  '<--- for storing original value.

    Private _curIIndicator As String
    Private _oldIIndicator As String
    Private _oriIIndicator As String  '<--- for storing original value.


    ''' <summary>
    ''' Needed whenever record-type splitting runs: PopulateSampleTransactionSet and
    ''' GenerateSourceTransactionSet pass it to GetColumnIndex without first testing it for empty
    ''' text.
    ''' </summary>
    Public Property PColumn() As String
        Get
            Return _curPColumn
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _curPColumn <> value Then
                _curPColumn = value
                OnPropertyChanged("PColumn")
            End If
        End Set
    End Property

    Public Property PIndicator() As String
        Get
            Return _curPIndicator
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _curPIndicator <> value Then
                _curPIndicator = value
                OnPropertyChanged("PIndicator")
            End If
        End Set
    End Property

    Public Property WColumn() As String
        Get
            Return _curWColumn
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _curWColumn <> value Then
                _curWColumn = value
                OnPropertyChanged("WColumn")
            End If
        End Set
    End Property

    Public Property WIndicator() As String
        Get
            Return _curWIndicator
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _curWIndicator <> value Then
                _curWIndicator = value
                OnPropertyChanged("WIndicator")
            End If
        End Set
    End Property

    Public Property IColumn() As String
        Get
            Return _curIColumn
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _curIColumn <> value Then
                _curIColumn = value
                OnPropertyChanged("IColumn")
            End If
        End Set
    End Property

    Public Property IIndicator() As String
        Get
            Return _curIIndicator
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _curIIndicator <> value Then
                _curIIndicator = value
                OnPropertyChanged("IIndicator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only by PrepareForPreview, and Nothing until that has run.
    ''' </summary>
    Public ReadOnly Property FilteredSourceData() As DataView Implements ICommonTemplate.FilteredSourceData
        Get
            Return _FilteredSourceData
        End Get
    End Property

    ''' <summary>
    ''' Also set only by PrepareForPreview. After a record-type preview it refers to the last table
    ''' formatted in that method's Finally block, the invoice copy, rather than to the payment rows.
    ''' </summary>
    Public ReadOnly Property SourceData() As DataTable Implements ICommonTemplate.SourceData
        Get
            Return _SourceData
        End Get
    End Property

    ''' <summary>
    ''' The three getters return the split tables as PrepareForPreview or
    ''' PopulateSampleTransactionSet last left them; before either has run they are Nothing.
    ''' </summary>
    Public ReadOnly Property PSourceData() As DataTable
        Get
            Return _tblPaymentSrc
        End Get
    End Property

    Public ReadOnly Property WSourceData() As DataTable
        Get
            Return _tblTaxSrc
        End Get
    End Property

    Public ReadOnly Property ISourceData() As DataTable
        Get
            Return _tblInvoiceSrc
        End Get
    End Property
#End Region

#End Region

#Region "Transactions Methods"

    ''' <summary>
    ''' Copies every live scalar value into its _ori field, making the current state the new
    ''' original. Collections and the created and modified fields are not touched.
    ''' </summary>
    Public Overrides Sub ApplyEdit()

        ' Store the current value of the object into the backup variable.
        _oriIsDraft = _curIsDraft
        _oriOutputTemplate = _curOutputTemplate
        _oriCommonTemplateName = _curCommonTemplateName
        _oriSampleSourceFile = _curSampleSourceFile
        _oriIsEnabled = _curIsEnabled
        _oriWorksheetName = _curWorksheetName
        _oriStartColumn = _curStartColumn
        _oriEndColumn = _curEndColumn
        _oriSampleRowNo = _curSampleRowNo
        _oriHeaderAtRow = _curHeaderAtRow
        _oriTransactionStartingRow = _curTransactionStartingRow
        _oriHeaderAsFieldName = _curHeaderAsFieldName
        _oriDecimalSeparator = _curDecimalSeparator
        _oriThousandSeparator = _curThousandSeparator
        _oriDateType = _curDateType
        _oriDateSeparator = _curDateSeparator
        _oriIsZerosInDate = _curIsZerosInDate
        _oriReferenceField1 = _curReferenceField1
        _oriReferenceField2 = _curReferenceField2
        _oriReferenceField3 = _curReferenceField3
        _oriRemittanceAmount = _curRemittanceAmount
        _oriIsAmountInDollars = _curIsAmountInDollars
        _oriIsAmountInCents = _curIsAmountInCents
        _oriAdviceRecord = _curAdviceRecord
        _oriIsAdviceRecForEveryRow = _curIsAdviceRecForEveryRow
        _oriIsAdviceRecAfterEveryChar = _curIsAdviceRecAfterEveryChar
        _oriIsAdviceRecDelimiter = _curIsAdviceRecDelimiter
        _oriAdviceRecChar = _curAdviceRecChar
        _oriAdviceRecDelimiter = _curAdviceRecDelimiter
        _oriFilterCondition = _curFilterCondition
        _oriIsFilterConditionAND = _curIsFilterConditionAND
        _oriIsFilterConditionOR = _curIsFilterConditionOR
        _oriFilterCondition = _curFilterCondition
        _oriPColumn = _curPColumn
        _oriPIndicator = _curPIndicator
        _oriWColumn = _curWColumn
        _oriWIndicator = _curWIndicator
        _oriIColumn = _curIColumn
        _oriIIndicator = _curIIndicator

    End Sub

    ''' <summary>
    ''' Copies each live scalar into its _old field so that CancelEdit can bring it back. Call it
    ''' before edits that may be abandoned. Without it, CancelEdit restores whatever _old held:
    ''' Nothing and False on a new object, or the values last loaded.
    ''' </summary>
    Public Overrides Sub BeginEdit()

        ' Store the original value of the object into the backup variable.
        _oldIsDraft = _curIsDraft
        _oldOutputTemplate = _curOutputTemplate
        _oldCommonTemplateName = _curCommonTemplateName
        _oldSampleSourceFile = _curSampleSourceFile
        _oldIsEnabled = _curIsEnabled
        _oldWorksheetName = _curWorksheetName
        _oldStartColumn = _curStartColumn
        _oldEndColumn = _curEndColumn
        _oldSampleRowNo = _curSampleRowNo
        _oldHeaderAtRow = _curHeaderAtRow
        _oldTransactionStartingRow = _curTransactionStartingRow
        _oldHeaderAsFieldName = _curHeaderAsFieldName
        _oldDecimalSeparator = _curDecimalSeparator
        _oldThousandSeparator = _curThousandSeparator
        _oldDateType = _curDateType
        _oldDateSeparator = _curDateSeparator
        _oldIsZerosInDate = _curIsZerosInDate
        _oldReferenceField1 = _curReferenceField1
        _oldReferenceField2 = _curReferenceField2
        _oldReferenceField3 = _curReferenceField3
        _oldRemittanceAmount = _curRemittanceAmount
        _oldIsAmountInDollars = _curIsAmountInDollars
        _oldIsAmountInCents = _curIsAmountInCents
        _oldAdviceRecord = _curAdviceRecord
        _oldIsAdviceRecForEveryRow = _curIsAdviceRecForEveryRow
        _oldIsAdviceRecAfterEveryChar = _curIsAdviceRecAfterEveryChar
        _oldIsAdviceRecDelimiter = _curIsAdviceRecDelimiter
        _oldAdviceRecChar = _curAdviceRecChar
        _oldAdviceRecDelimiter = _curAdviceRecDelimiter
        _oldFilterCondition = _curFilterCondition
        _oldIsFilterConditionAND = _curIsFilterConditionAND
        _oldIsFilterConditionOR = _curIsFilterConditionOR
        _oldFilterCondition = _curFilterCondition
        _oldPColumn = _curPColumn
        _oldPIndicator = _curPIndicator
        _oldWColumn = _curWColumn
        _oldWIndicator = _curWIndicator
        _oldIColumn = _curIColumn
        _oldIIndicator = _curIIndicator

    End Sub

    ''' <summary>
    ''' Writes the _old snapshot straight into the backing fields, bypassing the setters. No
    ''' PropertyChanged notifications fire and the exclusivity rules between flags do not run again,
    ''' so the restored flags are exactly those captured by BeginEdit.
    ''' </summary>
    Public Overrides Sub CancelEdit()

        ' Restore back the original value of the object from the backup variable.
        _curIsDraft = _oldIsDraft
        _curOutputTemplate = _oldOutputTemplate
        _curCommonTemplateName = _oldCommonTemplateName
        _curSampleSourceFile = _oldSampleSourceFile
        _curIsEnabled = _oldIsEnabled
        _curWorksheetName = _oldWorksheetName
        _curStartColumn = _oldStartColumn
        _curEndColumn = _oldEndColumn
        _curSampleRowNo = _oldSampleRowNo
        _curHeaderAtRow = _oldHeaderAtRow
        _curTransactionStartingRow = _oldTransactionStartingRow
        _curHeaderAsFieldName = _oldHeaderAsFieldName
        _curDecimalSeparator = _oldDecimalSeparator
        _curThousandSeparator = _oldThousandSeparator
        _curDateType = _oldDateType
        _curDateSeparator = _oldDateSeparator
        _curIsZerosInDate = _oldIsZerosInDate
        _curReferenceField1 = _oldReferenceField1
        _curReferenceField2 = _oldReferenceField2
        _curReferenceField3 = _oldReferenceField3
        _curRemittanceAmount = _oldRemittanceAmount
        _curIsAmountInDollars = _oldIsAmountInDollars
        _curIsAmountInCents = _oldIsAmountInCents
        _curAdviceRecord = _oldAdviceRecord
        _curIsAdviceRecForEveryRow = _oldIsAdviceRecForEveryRow
        _curIsAdviceRecAfterEveryChar = _oldIsAdviceRecAfterEveryChar
        _curIsAdviceRecDelimiter = _oldIsAdviceRecDelimiter
        _curAdviceRecChar = _oldAdviceRecChar
        _curAdviceRecDelimiter = _oldAdviceRecDelimiter
        _curFilterCondition = _oldFilterCondition
        _curIsFilterConditionAND = _oldIsFilterConditionAND
        _curIsFilterConditionOR = _oldIsFilterConditionOR
        _curFilterCondition = _oldFilterCondition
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
    ''' Reads the elements in exactly the order WriteXml writes them, and each collection reads its
    ''' own block at the same point. A new field must be added at the matching position in both
    ''' methods, and also in Clone, BeginEdit, CancelEdit and ApplyEdit.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)

        Try

            ' The base-class part is read first, matching the MyBase.WriteXml call at the start of
            ' WriteXml.
            MyBase.ReadXml(reader)

            'REGION: Primitive Types : System.Decimal : System.String : System.Boolean : System.Single : System.Double : System.DateTime : System.Int64 : System.Int32 : System.Byte : System.Char

            _curIsDraft = ReadXMLElement(reader, "_curIsDraft")
            _oldIsDraft = ReadXMLElement(reader, "_oldIsDraft")
            _oriIsDraft = ReadXMLElement(reader, "_oriIsDraft")
            _curOutputTemplate = ReadXMLElement(reader, "_curOutputTemplate")
            _oldOutputTemplate = ReadXMLElement(reader, "_oldOutputTemplate")
            _oriOutputTemplate = ReadXMLElement(reader, "_oriOutputTemplate")
            _curCommonTemplateName = ReadXMLElement(reader, "_curCommonTemplateName")
            _oldCommonTemplateName = ReadXMLElement(reader, "_oldCommonTemplateName")
            _oriCommonTemplateName = ReadXMLElement(reader, "_oriCommonTemplateName")
            _curSampleSourceFile = ReadXMLElement(reader, "_curSampleSourceFile")
            _oldSampleSourceFile = ReadXMLElement(reader, "_oldSampleSourceFile")
            _oriSampleSourceFile = ReadXMLElement(reader, "_oriSampleSourceFile")
            _curIsEnabled = ReadXMLElement(reader, "_curIsEnabled")
            _oldIsEnabled = ReadXMLElement(reader, "_oldIsEnabled")
            _oriIsEnabled = ReadXMLElement(reader, "_oriIsEnabled")
            _curWorksheetName = ReadXMLElement(reader, "_curWorksheetName")
            _oldWorksheetName = ReadXMLElement(reader, "_oldWorksheetName")
            _oriWorksheetName = ReadXMLElement(reader, "_oriWorksheetName")
            ' The worksheet collection sits between WorksheetName and StartColumn in the written
            ' stream, so it is read at exactly this point.
            _curWorksheets.ReadXml(reader)
            _curStartColumn = ReadXMLElement(reader, "_curStartColumn")
            _oldStartColumn = ReadXMLElement(reader, "_oldStartColumn")
            _oriStartColumn = ReadXMLElement(reader, "_oriStartColumn")
            _curEndColumn = ReadXMLElement(reader, "_curEndColumn")
            _oldEndColumn = ReadXMLElement(reader, "_oldEndColumn")
            _oriEndColumn = ReadXMLElement(reader, "_oriEndColumn")
            _curSampleRowNo = ReadXMLElement(reader, "_curSampleRowNo")
            _oldSampleRowNo = ReadXMLElement(reader, "_oldSampleRowNo")
            _oriSampleRowNo = ReadXMLElement(reader, "_oriSampleRowNo")
            _curHeaderAtRow = ReadXMLElement(reader, "_curHeaderAtRow")
            _oldHeaderAtRow = ReadXMLElement(reader, "_oldHeaderAtRow")
            _oriHeaderAtRow = ReadXMLElement(reader, "_oriHeaderAtRow")
            _curTransactionStartingRow = ReadXMLElement(reader, "_curTransactionStartingRow")
            _oldTransactionStartingRow = ReadXMLElement(reader, "_oldTransactionStartingRow")
            _oriTransactionStartingRow = ReadXMLElement(reader, "_oriTransactionStartingRow")
            _curHeaderAsFieldName = ReadXMLElement(reader, "_curHeaderAsFieldName")
            _oldHeaderAsFieldName = ReadXMLElement(reader, "_oldHeaderAsFieldName")
            _oriHeaderAsFieldName = ReadXMLElement(reader, "_oriHeaderAsFieldName")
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
            _curIsZerosInDate = ReadXMLElement(reader, "_curIsZerosInDate")
            _oldIsZerosInDate = ReadXMLElement(reader, "_oldIsZerosInDate")
            _oriIsZerosInDate = ReadXMLElement(reader, "_oriIsZerosInDate")
            _curReferenceField1 = ReadXMLElement(reader, "_curReferenceField1")
            _oldReferenceField1 = ReadXMLElement(reader, "_oldReferenceField1")
            _oriReferenceField1 = ReadXMLElement(reader, "_oriReferenceField1")
            _curReferenceField2 = ReadXMLElement(reader, "_curReferenceField2")
            _oldReferenceField2 = ReadXMLElement(reader, "_oldReferenceField2")
            _oriReferenceField2 = ReadXMLElement(reader, "_oriReferenceField2")
            _curReferenceField3 = ReadXMLElement(reader, "_curReferenceField3")
            _oldReferenceField3 = ReadXMLElement(reader, "_oldReferenceField3")
            _oriReferenceField3 = ReadXMLElement(reader, "_oriReferenceField3")
            _curRemittanceAmount = ReadXMLElement(reader, "_curRemittanceAmount")
            _oldRemittanceAmount = ReadXMLElement(reader, "_oldRemittanceAmount")
            _oriRemittanceAmount = ReadXMLElement(reader, "_oriRemittanceAmount")
            _curIsAmountInDollars = ReadXMLElement(reader, "_curIsAmountInDollars")
            _oldIsAmountInDollars = ReadXMLElement(reader, "_oldIsAmountInDollars")
            _oriIsAmountInDollars = ReadXMLElement(reader, "_oriIsAmountInDollars")
            _curIsAmountInCents = ReadXMLElement(reader, "_curIsAmountInCents")
            _oldIsAmountInCents = ReadXMLElement(reader, "_oldIsAmountInCents")
            _oriIsAmountInCents = ReadXMLElement(reader, "_oriIsAmountInCents")
            _curAdviceRecord = ReadXMLElement(reader, "_curAdviceRecord")
            _oldAdviceRecord = ReadXMLElement(reader, "_oldAdviceRecord")
            _oriAdviceRecord = ReadXMLElement(reader, "_oriAdviceRecord")
            _curIsAdviceRecForEveryRow = ReadXMLElement(reader, "_curIsAdviceRecForEveryRow")
            _oldIsAdviceRecForEveryRow = ReadXMLElement(reader, "_oldIsAdviceRecForEveryRow")
            _oriIsAdviceRecForEveryRow = ReadXMLElement(reader, "_oriIsAdviceRecForEveryRow")
            _curIsAdviceRecAfterEveryChar = ReadXMLElement(reader, "_curIsAdviceRecAfterEveryChar")
            _oldIsAdviceRecAfterEveryChar = ReadXMLElement(reader, "_oldIsAdviceRecAfterEveryChar")
            _oriIsAdviceRecAfterEveryChar = ReadXMLElement(reader, "_oriIsAdviceRecAfterEveryChar")
            _curIsAdviceRecDelimiter = ReadXMLElement(reader, "_curIsAdviceRecDelimiter")
            _oldIsAdviceRecDelimiter = ReadXMLElement(reader, "_oldIsAdviceRecDelimiter")
            _oriIsAdviceRecDelimiter = ReadXMLElement(reader, "_oriIsAdviceRecDelimiter")
            _curAdviceRecChar = ReadXMLElement(reader, "_curAdviceRecChar")
            _oldAdviceRecChar = ReadXMLElement(reader, "_oldAdviceRecChar")
            _oriAdviceRecChar = ReadXMLElement(reader, "_oriAdviceRecChar")
            _curAdviceRecDelimiter = ReadXMLElement(reader, "_curAdviceRecDelimiter")
            _oldAdviceRecDelimiter = ReadXMLElement(reader, "_oldAdviceRecDelimiter")
            _oriAdviceRecDelimiter = ReadXMLElement(reader, "_oriAdviceRecDelimiter")
            _curFilterCondition = ReadXMLElement(reader, "_curFilterCondition")
            _oldFilterCondition = ReadXMLElement(reader, "_oldFilterCondition")
            _oriFilterCondition = ReadXMLElement(reader, "_oriFilterCondition")
            _curIsFilterConditionAND = ReadXMLElement(reader, "_curIsFilterConditionAND")
            _oldIsFilterConditionAND = ReadXMLElement(reader, "_oldIsFilterConditionAND")
            _oriIsFilterConditionAND = ReadXMLElement(reader, "_oriIsFilterConditionAND")
            _curIsFilterConditionOR = ReadXMLElement(reader, "_curIsFilterConditionOR")
            _oldIsFilterConditionOR = ReadXMLElement(reader, "_oldIsFilterConditionOR")
            _oriIsFilterConditionOR = ReadXMLElement(reader, "_oriIsFilterConditionOR")
            ' The filter-condition elements occur twice in the stream because WriteXml writes them
            ' twice. This second read consumes the second copy and keeps the reader aligned.
            _curFilterCondition = ReadXMLElement(reader, "_curFilterCondition")
            _oldFilterCondition = ReadXMLElement(reader, "_oldFilterCondition")
            _oriFilterCondition = ReadXMLElement(reader, "_oriFilterCondition")
            ' The eight collections are read in the order WriteXml writes them. Swapping any two
            ' would hand one collection the other's XML.
            _curFilters.ReadXml(reader)
            _curMapSourceFields.ReadXml(reader)
            _curMapBankFields.ReadXml(reader)
            _curTranslatorSettings.ReadXml(reader)
            _curEditableSettings.ReadXml(reader)
            _curLookupSettings.ReadXml(reader)
            _curCalculatedFields.ReadXml(reader)
            _curStringManipulations.ReadXml(reader)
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

            'REGION: Primitive Types : System.Array : System.Collections.IList : System.Collections.IEnumerable : System.Collections.IEnumerator
            reader.ReadEndElement()
        Catch ex As Exception
            ' Any failure shows its message and is then passed on to the caller, so a partly
            ' read object is not returned as loaded.
            MessageBox.Show(ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes the base part first, then every cur, old and ori group and each collection block in a
    ''' fixed sequence that ReadXml consumes element by element.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)

        MyBase.WriteXml(writer)

        'REGION: Primitive Types : System.Decimal : System.String : System.Boolean : System.Single : System.Double : System.DateTime : System.Int64 : System.Int32 : System.Byte : System.Char

        WriteXmlElement(writer, "_curIsDraft", _curIsDraft)
        WriteXmlElement(writer, "_oldIsDraft", _oldIsDraft)
        WriteXmlElement(writer, "_oriIsDraft", _oriIsDraft)
        WriteXmlElement(writer, "_curOutputTemplate", _curOutputTemplate)
        WriteXmlElement(writer, "_oldOutputTemplate", _oldOutputTemplate)
        WriteXmlElement(writer, "_oriOutputTemplate", _oriOutputTemplate)
        WriteXmlElement(writer, "_curCommonTemplateName", _curCommonTemplateName)
        WriteXmlElement(writer, "_oldCommonTemplateName", _oldCommonTemplateName)
        WriteXmlElement(writer, "_oriCommonTemplateName", _oriCommonTemplateName)
        WriteXmlElement(writer, "_curSampleSourceFile", _curSampleSourceFile)
        WriteXmlElement(writer, "_oldSampleSourceFile", _oldSampleSourceFile)
        WriteXmlElement(writer, "_oriSampleSourceFile", _oriSampleSourceFile)
        WriteXmlElement(writer, "_curIsEnabled", _curIsEnabled)
        WriteXmlElement(writer, "_oldIsEnabled", _oldIsEnabled)
        WriteXmlElement(writer, "_oriIsEnabled", _oriIsEnabled)
        WriteXmlElement(writer, "_curWorksheetName", _curWorksheetName)
        WriteXmlElement(writer, "_oldWorksheetName", _oldWorksheetName)
        WriteXmlElement(writer, "_oriWorksheetName", _oriWorksheetName)
        _curWorksheets.WriteXml(writer)
        WriteXmlElement(writer, "_curStartColumn", _curStartColumn)
        WriteXmlElement(writer, "_oldStartColumn", _oldStartColumn)
        WriteXmlElement(writer, "_oriStartColumn", _oriStartColumn)
        WriteXmlElement(writer, "_curEndColumn", _curEndColumn)
        WriteXmlElement(writer, "_oldEndColumn", _oldEndColumn)
        WriteXmlElement(writer, "_oriEndColumn", _oriEndColumn)
        WriteXmlElement(writer, "_curSampleRowNo", _curSampleRowNo)
        WriteXmlElement(writer, "_oldSampleRowNo", _oldSampleRowNo)
        WriteXmlElement(writer, "_oriSampleRowNo", _oriSampleRowNo)
        WriteXmlElement(writer, "_curHeaderAtRow", _curHeaderAtRow)
        WriteXmlElement(writer, "_oldHeaderAtRow", _oldHeaderAtRow)
        WriteXmlElement(writer, "_oriHeaderAtRow", _oriHeaderAtRow)
        WriteXmlElement(writer, "_curTransactionStartingRow", _curTransactionStartingRow)
        WriteXmlElement(writer, "_oldTransactionStartingRow", _oldTransactionStartingRow)
        WriteXmlElement(writer, "_oriTransactionStartingRow", _oriTransactionStartingRow)
        WriteXmlElement(writer, "_curHeaderAsFieldName", _curHeaderAsFieldName)
        WriteXmlElement(writer, "_oldHeaderAsFieldName", _oldHeaderAsFieldName)
        WriteXmlElement(writer, "_oriHeaderAsFieldName", _oriHeaderAsFieldName)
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
        WriteXmlElement(writer, "_curIsZerosInDate", _curIsZerosInDate)
        WriteXmlElement(writer, "_oldIsZerosInDate", _oldIsZerosInDate)
        WriteXmlElement(writer, "_oriIsZerosInDate", _oriIsZerosInDate)
        WriteXmlElement(writer, "_curReferenceField1", _curReferenceField1)
        WriteXmlElement(writer, "_oldReferenceField1", _oldReferenceField1)
        WriteXmlElement(writer, "_oriReferenceField1", _oriReferenceField1)
        WriteXmlElement(writer, "_curReferenceField2", _curReferenceField2)
        WriteXmlElement(writer, "_oldReferenceField2", _oldReferenceField2)
        WriteXmlElement(writer, "_oriReferenceField2", _oriReferenceField2)
        WriteXmlElement(writer, "_curReferenceField3", _curReferenceField3)
        WriteXmlElement(writer, "_oldReferenceField3", _oldReferenceField3)
        WriteXmlElement(writer, "_oriReferenceField3", _oriReferenceField3)
        WriteXmlElement(writer, "_curRemittanceAmount", _curRemittanceAmount)
        WriteXmlElement(writer, "_oldRemittanceAmount", _oldRemittanceAmount)
        WriteXmlElement(writer, "_oriRemittanceAmount", _oriRemittanceAmount)
        WriteXmlElement(writer, "_curIsAmountInDollars", _curIsAmountInDollars)
        WriteXmlElement(writer, "_oldIsAmountInDollars", _oldIsAmountInDollars)
        WriteXmlElement(writer, "_oriIsAmountInDollars", _oriIsAmountInDollars)
        WriteXmlElement(writer, "_curIsAmountInCents", _curIsAmountInCents)
        WriteXmlElement(writer, "_oldIsAmountInCents", _oldIsAmountInCents)
        WriteXmlElement(writer, "_oriIsAmountInCents", _oriIsAmountInCents)
        WriteXmlElement(writer, "_curAdviceRecord", _curAdviceRecord)
        WriteXmlElement(writer, "_oldAdviceRecord", _oldAdviceRecord)
        WriteXmlElement(writer, "_oriAdviceRecord", _oriAdviceRecord)
        WriteXmlElement(writer, "_curIsAdviceRecForEveryRow", _curIsAdviceRecForEveryRow)
        WriteXmlElement(writer, "_oldIsAdviceRecForEveryRow", _oldIsAdviceRecForEveryRow)
        WriteXmlElement(writer, "_oriIsAdviceRecForEveryRow", _oriIsAdviceRecForEveryRow)
        WriteXmlElement(writer, "_curIsAdviceRecAfterEveryChar", _curIsAdviceRecAfterEveryChar)
        WriteXmlElement(writer, "_oldIsAdviceRecAfterEveryChar", _oldIsAdviceRecAfterEveryChar)
        WriteXmlElement(writer, "_oriIsAdviceRecAfterEveryChar", _oriIsAdviceRecAfterEveryChar)
        WriteXmlElement(writer, "_curIsAdviceRecDelimiter", _curIsAdviceRecDelimiter)
        WriteXmlElement(writer, "_oldIsAdviceRecDelimiter", _oldIsAdviceRecDelimiter)
        WriteXmlElement(writer, "_oriIsAdviceRecDelimiter", _oriIsAdviceRecDelimiter)
        WriteXmlElement(writer, "_curAdviceRecChar", _curAdviceRecChar)
        WriteXmlElement(writer, "_oldAdviceRecChar", _oldAdviceRecChar)
        WriteXmlElement(writer, "_oriAdviceRecChar", _oriAdviceRecChar)
        WriteXmlElement(writer, "_curAdviceRecDelimiter", _curAdviceRecDelimiter)
        WriteXmlElement(writer, "_oldAdviceRecDelimiter", _oldAdviceRecDelimiter)
        WriteXmlElement(writer, "_oriAdviceRecDelimiter", _oriAdviceRecDelimiter)
        WriteXmlElement(writer, "_curFilterCondition", _curFilterCondition)
        WriteXmlElement(writer, "_oldFilterCondition", _oldFilterCondition)
        WriteXmlElement(writer, "_oriFilterCondition", _oriFilterCondition)
        WriteXmlElement(writer, "_curIsFilterConditionAND", _curIsFilterConditionAND)
        WriteXmlElement(writer, "_oldIsFilterConditionAND", _oldIsFilterConditionAND)
        WriteXmlElement(writer, "_oriIsFilterConditionAND", _oriIsFilterConditionAND)
        WriteXmlElement(writer, "_curIsFilterConditionOR", _curIsFilterConditionOR)
        WriteXmlElement(writer, "_oldIsFilterConditionOR", _oldIsFilterConditionOR)
        WriteXmlElement(writer, "_oriIsFilterConditionOR", _oriIsFilterConditionOR)
        WriteXmlElement(writer, "_curFilterCondition", _curFilterCondition)
        WriteXmlElement(writer, "_oldFilterCondition", _oldFilterCondition)
        WriteXmlElement(writer, "_oriFilterCondition", _oriFilterCondition)
        _curFilters.WriteXml(writer)
        _curMapSourceFields.WriteXml(writer)
        _curMapBankFields.WriteXml(writer)
        _curTranslatorSettings.WriteXml(writer)
        _curEditableSettings.WriteXml(writer)
        _curLookupSettings.WriteXml(writer)
        _curCalculatedFields.WriteXml(writer)
        _curStringManipulations.WriteXml(writer)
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

    End Sub

    ''' <summary>
    ''' Writes the object as plain, unencrypted XML through XmlSerializer, the format LoadFromFile
    ''' reads; SaveToFile2 writes the wrapped format instead. FileMode.Create replaces an existing
    ''' file of the same name.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)

        Dim serializer As Xml.Serialization.XmlSerializer
        Dim stream As IO.FileStream

        ' Child objects are refused here; they are saved only as part of their parent.
        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateExcelDetail))
        stream = IO.File.Open(filename, IO.FileMode.Create)
        Try
            serializer.Serialize(stream, Me)
        Finally
            stream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the plain XML written by SaveToFile into a temporary object, copies its state into
    ''' this instance and runs validation again. Unlike LoadFromFile2, it updates the current object
    ''' and returns nothing, and it does not refresh bank fields from the master template.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)

        Dim serializer As Xml.Serialization.XmlSerializer
        Dim stream As IO.FileStream
        Dim objObject As CommonTemplateExcelDetail

        If Me.IsChild Then
            Throw New Exception("Unable to load child object")
        End If

        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateExcelDetail))
        stream = IO.File.Open(filename, IO.FileMode.Open)
        Try
            objObject = DirectCast(serializer.Deserialize(stream), CommonTemplateExcelDetail)
        Finally
            stream.Close()
        End Try

        ' Clone copies the loaded object's fields into Me; Validate then rebuilds the broken-rule
        ' state for the copied values.
        Me.Clone(objObject)
        Me.Validate()

    End Sub

    ''' <summary>
    ''' After the base class copies its part, copies every cur, old and ori field and the collection
    ''' references from another instance. Scalars are copied as values, but the collections are
    ''' assigned by reference, so both objects afterwards share the same collection instances.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As ZALVALIX.MAGIC.Common.BusinessBase)

        MyBase.Clone(obj)
        Dim objValue As CommonTemplateExcelDetail = DirectCast(obj, CommonTemplateExcelDetail)
        _curIsDraft = objValue._curIsDraft
        _oldIsDraft = objValue._oldIsDraft
        _oriIsDraft = objValue._oriIsDraft
        _curOutputTemplate = objValue._curOutputTemplate
        _oldOutputTemplate = objValue._oldOutputTemplate
        _oriOutputTemplate = objValue._oriOutputTemplate
        _curCommonTemplateName = objValue._curCommonTemplateName
        _oldCommonTemplateName = objValue._oldCommonTemplateName
        _oriCommonTemplateName = objValue._oriCommonTemplateName
        _curSampleSourceFile = objValue._curSampleSourceFile
        _oldSampleSourceFile = objValue._oldSampleSourceFile
        _oriSampleSourceFile = objValue._oriSampleSourceFile
        _curIsEnabled = objValue._curIsEnabled
        _oldIsEnabled = objValue._oldIsEnabled
        _oriIsEnabled = objValue._oriIsEnabled
        _curWorksheetName = objValue._curWorksheetName
        _oldWorksheetName = objValue._oldWorksheetName
        _oriWorksheetName = objValue._oriWorksheetName
        _curWorksheets = objValue._curWorksheets
        _curStartColumn = objValue._curStartColumn
        _oldStartColumn = objValue._oldStartColumn
        _oriStartColumn = objValue._oriStartColumn
        _curEndColumn = objValue._curEndColumn
        _oldEndColumn = objValue._oldEndColumn
        _oriEndColumn = objValue._oriEndColumn
        _curSampleRowNo = objValue._curSampleRowNo
        _oldSampleRowNo = objValue._oldSampleRowNo
        _oriSampleRowNo = objValue._oriSampleRowNo
        _curHeaderAtRow = objValue._curHeaderAtRow
        _oldHeaderAtRow = objValue._oldHeaderAtRow
        _oriHeaderAtRow = objValue._oriHeaderAtRow
        _curTransactionStartingRow = objValue._curTransactionStartingRow
        _oldTransactionStartingRow = objValue._oldTransactionStartingRow
        _oriTransactionStartingRow = objValue._oriTransactionStartingRow
        _curHeaderAsFieldName = objValue._curHeaderAsFieldName
        _oldHeaderAsFieldName = objValue._oldHeaderAsFieldName
        _oriHeaderAsFieldName = objValue._oriHeaderAsFieldName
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
        _curIsZerosInDate = objValue._curIsZerosInDate
        _oldIsZerosInDate = objValue._oldIsZerosInDate
        _oriIsZerosInDate = objValue._oriIsZerosInDate
        _curReferenceField1 = objValue._curReferenceField1
        _oldReferenceField1 = objValue._oldReferenceField1
        _oriReferenceField1 = objValue._oriReferenceField1
        _curReferenceField2 = objValue._curReferenceField2
        _oldReferenceField2 = objValue._oldReferenceField2
        _oriReferenceField2 = objValue._oriReferenceField2
        _curReferenceField3 = objValue._curReferenceField3
        _oldReferenceField3 = objValue._oldReferenceField3
        _oriReferenceField3 = objValue._oriReferenceField3
        _curRemittanceAmount = objValue._curRemittanceAmount
        _oldRemittanceAmount = objValue._oldRemittanceAmount
        _oriRemittanceAmount = objValue._oriRemittanceAmount
        _curIsAmountInDollars = objValue._curIsAmountInDollars
        _oldIsAmountInDollars = objValue._oldIsAmountInDollars
        _oriIsAmountInDollars = objValue._oriIsAmountInDollars
        _curIsAmountInCents = objValue._curIsAmountInCents
        _oldIsAmountInCents = objValue._oldIsAmountInCents
        _oriIsAmountInCents = objValue._oriIsAmountInCents
        _curAdviceRecord = objValue._curAdviceRecord
        _oldAdviceRecord = objValue._oldAdviceRecord
        _oriAdviceRecord = objValue._oriAdviceRecord
        _curIsAdviceRecForEveryRow = objValue._curIsAdviceRecForEveryRow
        _oldIsAdviceRecForEveryRow = objValue._oldIsAdviceRecForEveryRow
        _oriIsAdviceRecForEveryRow = objValue._oriIsAdviceRecForEveryRow
        _curIsAdviceRecAfterEveryChar = objValue._curIsAdviceRecAfterEveryChar
        _oldIsAdviceRecAfterEveryChar = objValue._oldIsAdviceRecAfterEveryChar
        _oriIsAdviceRecAfterEveryChar = objValue._oriIsAdviceRecAfterEveryChar
        _curIsAdviceRecDelimiter = objValue._curIsAdviceRecDelimiter
        _oldIsAdviceRecDelimiter = objValue._oldIsAdviceRecDelimiter
        _oriIsAdviceRecDelimiter = objValue._oriIsAdviceRecDelimiter
        _curAdviceRecChar = objValue._curAdviceRecChar
        _oldAdviceRecChar = objValue._oldAdviceRecChar
        _oriAdviceRecChar = objValue._oriAdviceRecChar
        _curAdviceRecDelimiter = objValue._curAdviceRecDelimiter
        _oldAdviceRecDelimiter = objValue._oldAdviceRecDelimiter
        _oriAdviceRecDelimiter = objValue._oriAdviceRecDelimiter
        _curFilterCondition = objValue._curFilterCondition
        _oldFilterCondition = objValue._oldFilterCondition
        _oriFilterCondition = objValue._oriFilterCondition
        _curIsFilterConditionAND = objValue._curIsFilterConditionAND
        _oldIsFilterConditionAND = objValue._oldIsFilterConditionAND
        _oriIsFilterConditionAND = objValue._oriIsFilterConditionAND
        _curIsFilterConditionOR = objValue._curIsFilterConditionOR
        _oldIsFilterConditionOR = objValue._oldIsFilterConditionOR
        _oriIsFilterConditionOR = objValue._oriIsFilterConditionOR
        _curFilterCondition = objValue._curFilterCondition
        _oldFilterCondition = objValue._oldFilterCondition
        _oriFilterCondition = objValue._oriFilterCondition
        ' From here on, an item added to Filters or any other collection through either object
        ' shows up in both.
        _curFilters = objValue._curFilters
        _curMapSourceFields = objValue._curMapSourceFields
        _curMapBankFields = objValue._curMapBankFields
        _curTranslatorSettings = objValue._curTranslatorSettings
        _curEditableSettings = objValue._curEditableSettings
        _curLookupSettings = objValue._curLookupSettings
        _curCalculatedFields = objValue._curCalculatedFields
        _curStringManipulations = objValue._curStringManipulations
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

    End Sub

#End Region

#Region "Validation Rules"

    ''' <summary>
    ''' Runs the object's own rules first, then has every item of each setting collection validate
    ''' itself, so each child's state is fresh before IsValid reads it.
    ''' </summary>
    Public Overrides Sub Validate()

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
    ''' Returns False at the first failure found. It checks the object's own rules before the
    ''' collections, in a fixed order, and reads the current validation state without running
    ''' Validate again.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean

        Get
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
    ''' Builds the encrypted file format. This object and a CommonTemplateExcelList summary are each
    ''' serialized to XML in memory, turned into UTF-8 text, passed through HelperModule.AESEncrypt
    ''' and stored in a MagicFileTemplate. That wrapper is then written to filename as XML.
    ''' LoadFromFile2 reads back only the DetailValue half.
    ''' </summary>
    Public Sub SaveToFile2(ByVal filename As String, Optional ByVal filetobedeleted As String = "")

        Dim serializer As Xml.Serialization.XmlSerializer
        Dim serializerlist As Xml.Serialization.XmlSerializer
        Dim serializerMagicFileTemplate As Xml.Serialization.XmlSerializer
        Dim magicStreamDetail As New IO.MemoryStream
        Dim magicStreamList As New IO.MemoryStream
        Dim stream As IO.FileStream

        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        ' The summary copies six display values, so a listing can be read from ListValue without
        ' decrypting the full detail.
        Dim objCommonList As New CommonTemplateExcelList
        Dim objMagicTemplate As New Common.MagicFileTemplate

        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateExcelDetail))
        serializerlist = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateExcelList))
        serializerMagicFileTemplate = New Xml.Serialization.XmlSerializer(GetType(Common.MagicFileTemplate))

        objCommonList.CommonTemplate = CommonTemplateName
        objCommonList.OutputTemplate = OutputTemplate
        objCommonList.SourceFile = SampleSourceFile
        objCommonList.WorksheetName = WorksheetName
        objCommonList.IsEnabled = IsEnabled
        objCommonList.IsDraft = IsDraft

        'Serialize CommonTemplateExcelDetail.
        serializer.Serialize(magicStreamDetail, Me)
        'save the value to magicfiletemplate object.
        objMagicTemplate.DetailValue = Common.HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(magicStreamDetail.ToArray))
        'close data stream 
        magicStreamDetail.Close()
        'dispose
        magicStreamDetail = New IO.MemoryStream

        'serialize Common Template Excel List.
        serializerlist.Serialize(magicStreamList, objCommonList)
        'save the value to magicfiletemplate object.
        objMagicTemplate.ListValue = Common.HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(magicStreamList.ToArray))
        'close data stream
        magicStreamList.Close()

        ' filetobedeleted is removed before the file is written. If it names the same path as
        ' filename, that file is recreated below. Passing Nothing instead of the default ""
        ' makes Trim throw.
        If filetobedeleted.Trim.Length > 0 Then
            If IO.File.Exists(filetobedeleted) Then
                IO.File.Delete(filetobedeleted)
            End If
        End If

        ' The wrapper is written last, after both encrypted values are ready, so a failure while
        ' serializing or encrypting leaves filename untouched. Any filetobedeleted file has
        ' already been removed by this point.
        stream = IO.File.Open(filename, IO.FileMode.Create)

        Try
            'Serialize Magic File Template.
            serializerMagicFileTemplate.Serialize(stream, objMagicTemplate)
        Finally
            stream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Instantiate CommonTemplateExcelDetailCollection and settings for reading xml
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadFromFile2(ByVal filename As String) As CommonTemplateExcelDetail

        ' Instance method that returns a new object and leaves Me unchanged. It parses the file
        ' into an XPathDocument, takes the text of /MagicFileTemplate/DetailValue, decrypts and
        ' deserializes it, then refreshes bank-field settings from the master template that the
        ' result names.
        Dim serializer As Xml.Serialization.XmlSerializer
        Dim objXmlSettings As New Xml.XmlReaderSettings
        Dim objXmlReader As Xml.XmlReader
        Dim strSetting As String
        Dim mem As IO.MemoryStream

        'Initialize Xml Serializers.
        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateExcelDetail))

        'Get the DetailValue in Xml(Encrypted).
        Dim xmlDoc As Xml.XPath.XPathDocument
        ' The Using block closes the file as soon as it has been parsed; the remaining steps work
        ' on the in-memory document.
        Using xmlFileReader As Xml.XmlReader = Xml.XmlReader.Create(filename)
            xmlDoc = New Xml.XPath.XPathDocument(xmlFileReader)
        End Using
        Dim xmlNavi As Xml.XPath.XPathNavigator = xmlDoc.CreateNavigator()
        ' Only the first DetailValue node is used; the ListValue half of the wrapper is not read
        ' here.
        Dim xmlNodeIter As Xml.XPath.XPathNodeIterator = xmlNavi.Select("/MagicFileTemplate/DetailValue")
        ' Creating this placeholder runs the constructor, which points DataContainer at it until
        ' the later assignment.
        Dim ObjectX As New CommonTemplateExcelDetail
        xmlNodeIter.MoveNext()
        strSetting = xmlNodeIter.Current.Value

        'Decrypt Detail.
        mem = New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Common.HelperModule.AESDecrypt(strSetting)))
        ' The stream is rewound so the reader starts at the first byte of the decrypted XML.
        mem.Position = 0

        'Read from memory stream Xml and deserialize it.
        'Default: Ignore whitespace. If value is false kung text lang yung sulat at hindi sinimulan sa "<MagicFileTemplate>" magiging whitespace ito kaya ang isusulat nya ay start nya sa whitespace na "  <MagicFileTemplate>" so kung naka true hindi nya isusulat yung mga whitespace.
        objXmlSettings.IgnoreWhitespace = False
        'Create Xml reader base on the settings.
        objXmlReader = Xml.XmlReader.Create(mem, objXmlSettings)
        ' Deserialize returns Object. The assignment converts it to CommonTemplateExcelDetail and
        ' throws InvalidCastException if the XML describes another type.
        ObjectX = serializer.Deserialize(objXmlReader)
        mem.Close()
        objXmlReader.Close()

        'this is important.
        'This is required as a DataContainer is accessed in the method RefreshBankFields
        'refer to the method for more details
        DataContainer = ObjectX

        ' RefreshBankFields edits the MapBankFields collection of the returned object in place, so
        ' callers see master-template settings rather than those stored in the file.
        RefreshBankFields(ObjectX)
        Return ObjectX

    End Function

    ''' <summary>
    ''' Sync the properties of the currently loaded template with that of the template that the user selected. This ensures that any changes done in the latter will take into effect once the template is loaded for view.
    ''' </summary>
    ''' <param name="objtemplate"></param>
    ''' <remarks></remarks>
    Friend Shared Sub RefreshBankFields(ByVal objtemplate As ICommonTemplate)

        ' For a fixed master template, may add one missing special bank field, then copies the
        ' master's per-field settings onto bank fields with the same name. For a non-fixed master
        ' it copies settings only. A template whose OutputTemplateName passes neither test is left
        ' unchanged.
        Dim objMaster As New ZALVALIX.MAGIC.MasterTemplate.MasterTemplateSharedFunction

        ' The fixed test is made first, so a name that both shared functions accept is handled as
        ' fixed.
        If ZALVALIX.MAGIC.MasterTemplate.MasterTemplateSharedFunction.IsFixedMasterTemplate(objtemplate.OutputTemplateName) Then
            Dim objfixed As New ZALVALIX.MAGIC.MasterTemplate.MasterTemplateFixed

            ' The master file path is MasterTemplateViewFolder joined with the template name, with
            ' MasterTemplateFileExtension appended as text.
            objfixed = objfixed.LoadFromFile2(System.IO.Path.Combine(objMaster.MasterTemplateViewFolder, objtemplate.OutputTemplateName) & objMaster.MasterTemplateFileExtension)

            ' A field is added only when the template has exactly one bank field fewer than the
            ' master. Example: a master with 30 details and a template with 29 bank fields and no
            ' "Consolidate Field" gets that field. With 28 or 30 bank fields, nothing is added.
            If objtemplate.MapBankFields.Count = objfixed.MasterTemplateFixedDetailCollection.Count - 1 Then
                Dim objMapBankField As New MapBankField
                ' At most one field is added. Consolidate Field comes first, and File Splitting
                ' Record Limit is added only when Consolidate Field already exists.
                If objtemplate.MapBankFields.IndexOf("Consolidate Field") = -1 Then
                    objMapBankField.BankField = "Consolidate Field"
                    objMapBankField.DataLength = 255
                    objMapBankField.DataType = "Text"
                    ' The Detail value of a new consolidate field depends on the master's
                    ' OutputFormat: "Advice" for VPS and "Yes" for every other format.
                    Select Case objfixed.OutputFormat
                        Case "VPS"
                            objMapBankField.Detail = "Advice"
                        Case Else
                            objMapBankField.Detail = "Yes"
                    End Select
                    objtemplate.MapBankFields.Add(objMapBankField)
                ElseIf objtemplate.MapBankFields.IndexOf("File Splitting Record Limit") = -1 Then
                    ' This field is created with a default of "2000" and a length of 5.
                    objMapBankField.BankField = "File Splitting Record Limit"
                    objMapBankField.DataLength = 5
                    objMapBankField.DataType = "Text"
                    objMapBankField.Detail = "No"
                    objMapBankField.DefaultValue = "2000"
                    objtemplate.MapBankFields.Add(objMapBankField)
                End If

            End If
            ' Nested loop over master details and bank fields. Each bank field whose name equals a
            ' master field name takes that detail's settings, and a missing DataSample becomes an
            ' empty sample value. Bank fields with no namesake in the master keep their stored
            ' settings.
            For Each item As MasterTemplate.MasterTemplateFixedDetail In objfixed.MasterTemplateFixedDetailCollection
                For Each bankfield As MapBankField In objtemplate.MapBankFields
                    If bankfield.BankField = item.FieldName Then
                        bankfield.DefaultValue = item.DefaultValue
                        bankfield.DataLength = item.DataLength
                        bankfield.Mandatory = item.Mandatory
                        bankfield.MapSeparator = item.MapSeparator
                        bankfield.IncludeDecimal = item.IncludeDecimal
                        bankfield.DecimalSeparator = item.DecimalSeparator
                        bankfield.Header = item.Header
                        bankfield.Detail = item.Detail
                        bankfield.Trailer = item.Trailer
                        If ZALVALIX.Magic.Common.HelperModule.IsNothingOrEmptyString(item.DataSample) Then
                            bankfield.BankSampleValue = ""
                        Else
                            bankfield.BankSampleValue = item.DataSample
                        End If
                    End If
                Next
            Next
        ElseIf ZALVALIX.MAGIC.MasterTemplate.MasterTemplateSharedFunction.IsNonFixedMasterTemplate(objtemplate.OutputTemplateName) Then
            ' This branch leaves IncludeDecimal and DecimalSeparator as stored and never adds a
            ' special field.
            Dim objnonfixed As New ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed

            objnonfixed = objnonfixed.LoadFromFile2(System.IO.Path.Combine(objMaster.MasterTemplateViewFolder, objtemplate.OutputTemplateName) & objMaster.MasterTemplateFileExtension)

            For Each item As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixedDetail In objnonfixed.MasterTemplateNonFixedDetailCollection
                For Each bankfield As MapBankField In objtemplate.MapBankFields
                    If bankfield.BankField = item.FieldName Then
                        bankfield.DefaultValue = item.DefaultValue
                        bankfield.DataLength = item.DataLength
                        bankfield.Mandatory = item.Mandatory
                        bankfield.MapSeparator = item.MapSeparator
                        bankfield.Header = item.Header
                        bankfield.Detail = item.Detail
                        bankfield.Trailer = item.Trailer
                        If ZALVALIX.Magic.Common.HelperModule.IsNothingOrEmptyString(item.DataSample) Then
                            bankfield.BankSampleValue = ""
                        Else
                            bankfield.BankSampleValue = item.DataSample
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads a wrapped file as LoadFromFile2 does, then rebuilds the bank-field list at fixed
    ''' positions before passing it to MapBankFieldCollection.RefreshMigratedMasterFields. The list
    ''' must already be long enough for inserts from index 19 onward and for reading items 30 to 34.
    ''' </summary>
    Public Function LoadForMigration(ByVal filename As String) As CommonTemplateExcelDetail

        Dim serializer As Xml.Serialization.XmlSerializer
        Dim objXmlSettings As New Xml.XmlReaderSettings
        Dim objXmlReader As Xml.XmlReader
        Dim strSetting As String
        Dim mem As IO.MemoryStream
        ' Bounds of the second block of placeholder fields, Add35 to Add45. It grows to Add47 when
        ' the template name contains INDIA in any letter case.
        Dim addbegin As Integer = 35
        Dim addend As Integer = 45

        'Initialize Xml Serializers.
        serializer = New Xml.Serialization.XmlSerializer(GetType(CommonTemplateExcelDetail))

        'Get the DetailValue in Xml(Encrypted).
        Dim xmlDoc As Xml.XPath.XPathDocument
        Using xmlFileReader As Xml.XmlReader = Xml.XmlReader.Create(filename)
            xmlDoc = New Xml.XPath.XPathDocument(xmlFileReader)
        End Using
        Dim xmlNavi As Xml.XPath.XPathNavigator = xmlDoc.CreateNavigator()
        Dim xmlNodeIter As Xml.XPath.XPathNodeIterator = xmlNavi.Select("/MagicFileTemplate/DetailValue")
        Dim ObjectX As New CommonTemplateExcelDetail
        xmlNodeIter.MoveNext()
        strSetting = xmlNodeIter.Current.Value

        'Decrypt Detail.
        mem = New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Common.HelperModule.AESDecrypt(strSetting)))
        mem.Position = 0

        'Read from memory stream Xml and deserialize it.
        'Default: Ignore whitespace. If value is false kung text lang yung sulat at hindi sinimulan sa "<MagicFileTemplate>" magiging whitespace ito kaya ang isusulat nya ay start nya sa whitespace na "  <MagicFileTemplate>" so kung naka true hindi nya isusulat yung mga whitespace.
        objXmlSettings.IgnoreWhitespace = False
        'Create Xml reader base on the settings.
        objXmlReader = Xml.XmlReader.Create(mem, objXmlSettings)
        ObjectX = serializer.Deserialize(objXmlReader)

        If ObjectX.OutputTemplate.ToUpper.Contains("INDIA") Then
            addend = 47
        End If

        ' A Temp3 bank field is removed, and a Local Currency field is inserted at index 21 in the
        ' list.
        If ObjectX._curMapBankFields.IndexOf("Temp3") >= 0 Then
            Dim insertIndex As Integer = 21

            ObjectX._curMapBankFields.RemoveAt(ObjectX._curMapBankFields.IndexOf("Temp3"))
            Dim copy As New MapBankField
            copy.BankField = "Local Currency"
            copy.DataLength = "50"
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ObjectX._curMapBankFields.Insert(insertIndex, copy)
        End If

        ' When the template name contains INDONESIA in any letter case, the template loses its
        ' Consolidate Field and gains Local Country at the end. The next step then appends a new
        ' Consolidate Field after it.
        If ObjectX.OutputTemplate.ToUpper.Contains("INDONESIA") Then
            ObjectX._curMapBankFields.RemoveAt(ObjectX._curMapBankFields.IndexOf("Consolidate Field"))
            Dim copy As New MapBankField
            copy.BankField = "Local Country"
            copy.DataLength = "100"
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ObjectX._curMapBankFields.Add(copy)
        End If


        ' Any template still without a Consolidate Field gets one appended, with a length of 255.
        If ObjectX._curMapBankFields.IndexOf("Consolidate Field") < 0 Then
            Dim consolidatefield As New MapBankField
            consolidatefield.BankField = "Consolidate Field"
            consolidatefield.DataLength = "255"
            consolidatefield.DataType = "Text"
            consolidatefield.Detail = "Yes"
            ObjectX._curMapBankFields.Add(consolidatefield)
        End If

        ' Each insert shifts the later items up by one. Add19 to Add29 therefore fill indexes 19
        ' to 29 in order, and the items that were at index 19 onward now start at index 30.
        For ctr = 19 To 29
            Dim copy As New MapBankField
            copy.BankField = "Add" & ctr.ToString
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ObjectX._curMapBankFields.Insert(ctr, copy)
        Next

        ' Same insertion for the second block. Example with INDIA in the name: addend is 47, so
        ' thirteen fields, Add35 to Add47, fill indexes 35 to 47.
        For ctr = addbegin To addend
            Dim copy As New MapBankField
            copy.BankField = "Add" & ctr.ToString
            copy.DataType = "Text"
            copy.Detail = "Yes"
            ObjectX._curMapBankFields.Insert(ctr, copy)
        Next

        ' Indexes 30 to 34 now hold the five items that sat at indexes 19 to 23 before the first
        ' block was inserted; they receive sequence numbers 31 to 35.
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

        ' Runs after DataContainer has been pointed at the migrated object.
        MapBankFieldCollection.RefreshMigratedMasterFields(ObjectX)
        Return ObjectX

    End Function

    ''' <summary>
    ''' Reads the SampleSourceFile sheet, keeps only StartColumn through EndColumn and names the
    ''' columns. With IsSampleRow, it returns a one-row table holding the SampleRowNo row. Otherwise
    ''' it returns every row of the sheet, header rows included.
    ''' </summary>
    Public Function PopulateSampleDataGrid(Optional ByVal IsNew As Boolean = False, Optional ByVal IsSampleRow As Boolean = False, Optional ByVal IsFromCommonTemplate As Boolean = False) As DataTable

        Dim oDataTable As New DataTable
        Dim tempDataTable As DataTable
        Dim dataRow As DataRow
        Dim dataColumn As DataColumn
        Dim startColumnIdxVal As Integer
        Dim endColumnIdxVal As Integer
        Dim headerAtRowNo As Integer
        Dim transactionStartAtRowNo As Integer
        Dim sampleAtRowNo As Integer
        Dim ErrorColCtr As Integer
        Dim ColCtr As Integer

        Dim uniqueColumn As List(Of String)
        Dim ctr As Integer

        Try
            'REGION Read Worksheet
            If Not File.Exists(SampleSourceFile) Then Throw New MagicException("Source File : " & SampleSourceFile & " doesnot exists. Please check your file path")

            'Start Read the Worksheet of Excel file
            oDataTable = ZALVALIX.MAGIC.Common.ExcelReaderInterop.ExcelOpenSpreadsheets(SampleSourceFile, WorksheetName, True)
            ' A Nothing result from ExcelOpenSpreadsheets is reported as "No record found."
            If oDataTable Is Nothing Then
                Throw New MagicException("No record found.")
            Else
                ' Every empty or DBNull cell is replaced with an empty string, so later ToString
                ' and Trim calls on these cells never meet DBNull.
                For Each dataRow In oDataTable.Rows
                    For Each dataColumn In oDataTable.Columns
                        If HelperModule.IsNothingOrEmptyString(dataRow(dataColumn.ColumnName)) Then
                            dataRow(dataColumn.ColumnName) = String.Empty
                        Else
                            If dataRow(dataColumn.ColumnName) Is DBNull.Value Then
                                dataRow(dataColumn.ColumnName) = String.Empty
                            End If
                        End If
                    Next
                Next
            End If

            ' Work continues on a copy, while oDataTable keeps the original column count that the
            ' removal loop below counts down from.
            tempDataTable = oDataTable.Copy

            'Initializations.
            startColumnIdxVal = ExcelHelperModule.GetColumnIndex(StartColumn)
            endColumnIdxVal = ExcelHelperModule.GetColumnIndex(EndColumn)

            'Check if the StartColumn is out of Range of XL Columns
            If startColumnIdxVal > tempDataTable.Columns.Count Then Throw New MagicException("Start Column is out of XL Range")
            'Add column if Endcolumn-total no of column = 0
            If endColumnIdxVal > tempDataTable.Columns.Count Then
                ' Pads the copy up to EndColumn. Example: a sheet with 3 columns and an EndColumn
                ' index of 5 gains Field4 and Field5. Their cells were added after the blanking
                ' loop, so they hold DBNull.
                For ErrorColCtr = tempDataTable.Columns.Count To endColumnIdxVal - 1
                    tempDataTable.Columns.Add("Field" & (ErrorColCtr + 1).ToString, GetType(String))
                Next

            End If

            ' Row settings become 0-based indexes. Text that is not a whole number makes
            ' Convert.ToInt32 throw, and the outer handler reports it as a reading error.
            headerAtRowNo = Convert.ToInt32(HeaderAtRow.Trim) - 1
            If headerAtRowNo > tempDataTable.Rows.Count Then Throw New MagicException("Invalid Header Row No")

            sampleAtRowNo = Convert.ToInt32(SampleRowNo.Trim) - 1
            If SampleRowNo > tempDataTable.Rows.Count Then Throw New MagicException("Invalid Sample Row No")

            transactionStartAtRowNo = Convert.ToInt32(TransactionStartingRow.Trim) - 1
            If transactionStartAtRowNo > tempDataTable.Rows.Count Then Throw New MagicException("Invalid Transaction Start Row No")


            'Remove if endcolumnno < selected no of columns of excel
            If Not oDataTable.Columns.Count = endColumnIdxVal Then
                ' Removes the columns after EndColumn, walking from the last column down so that
                ' earlier indexes stay valid. Example: 8 columns and an EndColumn index of 5
                ' remove indexes 7, 6 and 5, leaving 5 columns.
                For ColCtr = oDataTable.Columns.Count - 1 To endColumnIdxVal Step -1
                    tempDataTable.Columns.Remove(tempDataTable.Columns.Item(ColCtr))
                Next
            End If

            ' Then drops StartColumn index - 1 columns from the front. With a start index of 3,
            ' index 0 is removed twice, and the old third column becomes the first.
            For ColCtr = 1 To ExcelHelperModule.GetColumnIndex(StartColumn) - 1
                tempDataTable.Columns.Remove(tempDataTable.Columns.Item(0))
            Next

            'Set default value to variable.
            oDataTable = Nothing
            uniqueColumn = New List(Of String)
            'Start generating column names.
            If HeaderAsFieldName Then
                ' A HeaderAtRow of 0 gives -1 here, which falls through to positional names even
                ' when HeaderAsFieldName is set.
                If Not headerAtRowNo < 0 Then
                    'Generate Field Names
                    uniqueColumn.Clear()
                    For Columns As Integer = 0 To tempDataTable.Columns.Count - 1
                        'Re setting the counter
                        ctr = 1
                        ' A blank header cell gives Field plus the column's 1-based position;
                        ' these names are added without the uniqueness test.
                        If tempDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim.Equals(String.Empty) Then
                            uniqueColumn.Add("Field" & (Columns + 1).ToString)
                        Else
                            'this block is for checking new field name generation
                            If IsUniqueColumn(uniqueColumn, tempDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim) Then
                                uniqueColumn.Add(tempDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim)

                            Else
                                ' Repeated header texts, compared without regard to case, get the
                                ' lowest numeric suffix not yet taken. Example: headers Amount,
                                ' amount and AMOUNT become Amount, amount1 and AMOUNT2, because
                                ' amount1 is already taken when the third header is checked.
                                Do While Not IsUniqueColumn(uniqueColumn, tempDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim() & ctr.ToString)
                                    ctr += 1
                                Loop
                                uniqueColumn.Add(tempDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim() & ctr.ToString)
                                'Increment value to 1
                                ctr += 1

                            End If
                        End If
                    Next Columns
                Else
                    'Generate Field Names based on top
                    uniqueColumn.Clear()
                    For Columns As Integer = 0 To tempDataTable.Columns.Count - 1
                        uniqueColumn.Add("Field" & (Columns + 1).ToString)

                    Next
                End If
            Else

                'Generate Field Names
                uniqueColumn.Clear()
                ' Without HeaderAsFieldName, the names are Field1 to FieldN by position, whatever
                ' the header cells hold.
                For Columns As Integer = 0 To tempDataTable.Columns.Count - 1
                    uniqueColumn.Add("Field" & (Columns + 1).ToString)

                Next
            End If

            'If function is called by "Sample Rows"
            If IsSampleRow Then
                'define temp datatable for sample
                Dim newDatatable2 As New DataTable

                'Accding the column name for the sample rows.
                For Each colname As String In uniqueColumn
                    ' Sample path: one string column per generated name, and a single row copied
                    ' from sampleAtRowNo. That index must exist in the table, or the Rows lookup
                    ' throws.
                    newDatatable2.Columns.Add(colname, GetType(String))
                Next
                'Pass the row values of the specified sample row.
                newDatatable2.Rows.Add(tempDataTable.Rows(sampleAtRowNo).ItemArray)
                'pass values back for assignment to main datatable.
                Return newDatatable2
            End If
            'New datatable.
            Dim newDatatable As New DataTable

            'Generate Xl list Columns
            For Each colname As String In uniqueColumn
                ' Full path: every row, header rows included, is copied by position into the named
                ' columns. The list of names was built from tempDataTable's width, so the counts
                ' match.
                newDatatable.Columns.Add(colname, GetType(String))
            Next
            'Creating records
            For lngCtr As Integer = 0 To tempDataTable.Rows.Count - 1
                'Populate records
                newDatatable.Rows.Add(tempDataTable.Rows(lngCtr).ItemArray)
            Next lngCtr

            Return newDatatable
        Catch ex As MagicException
            ' A MagicException keeps its message. Any other error is wrapped with the method name,
            ' so the caller can tell where the sheet read failed.
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error reading Source File(PopulateSampleDataGrid) : " & ex.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Builds a one-row preview of a single record set. The SampleRowNo row must be a P record, and
    ''' the rows after it up to the next P record are taken with it. GenerateSourceTransactionSet
    ''' splits these rows, and they are flattened into one row carrying the payment fields plus
    ''' those of the first tax child and the first invoice child.
    ''' </summary>
    Public Function PopulateSampleTransactionSet() As DataTable

        Dim oDataTable As DataTable
        Dim iSampleRowNo As Integer = 0
        Dim tempSrcDataTable As New DataTable
        Dim iCtrNum As Integer = 0
        Dim irPColumn As Integer
        ' Nullable, so that an empty WColumn or IColumn means that record type is absent.
        Dim irWColumn As Integer?
        Dim irIColumn As Integer?
        Dim sampleDataTable As DataTable = New DataTable()
        Dim sampleDataRow As DataRow
        Dim dsPWI As DataSet = New System.Data.DataSet()
        Dim rel As DataRelation, rel2 As DataRelation

        Try
            'REGION Read Worksheet
            'Start Read the Worksheet of Excel file

            'Re-structure stream processing of P,W,I
            oDataTable = GenerateWorksheetDataTable(SampleSourceFile, WorksheetName, 0, True)

            If oDataTable Is Nothing Then
                Throw New MagicException("No record found.")
            Else
                ' GenerateWorksheetDataTable has already blanked empty cells; this loop also turns
                ' any remaining DBNull into "".
                For Each dataRow As DataRow In oDataTable.Rows
                    For Each dataColumn As DataColumn In oDataTable.Columns
                        If dataRow(dataColumn) Is DBNull.Value Then
                            dataRow(dataColumn) = ""
                        End If
                    Next
                Next
            End If

            'initialization
            tempSrcDataTable = oDataTable.Copy
            ' An empty table with the sheet's column layout, filled below with the rows of one
            ' record set only.
            tempSrcDataTable.Rows.Clear()

            ' Indicator columns become 0-based indexes into the table returned above, whose first
            ' column is StartColumn.
            irPColumn = ExcelHelperModule.GetColumnIndex(PColumn) - 1
            If Not HelperModule.IsNothingOrEmptyString(WColumn) Then irWColumn = ExcelHelperModule.GetColumnIndex(WColumn) - 1
            If Not HelperModule.IsNothingOrEmptyString(IColumn) Then irIColumn = ExcelHelperModule.GetColumnIndex(IColumn) - 1

            'validate indicator column
            If irPColumn > oDataTable.Columns.Count Then Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "P Column", PColumn))
            If irWColumn.HasValue AndAlso irWColumn.Value > oDataTable.Columns.Count Then Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "W Column", WColumn))
            If irIColumn.HasValue AndAlso irIColumn.Value > oDataTable.Columns.Count Then Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "I Column", IColumn))

            ' SampleRowNo indexes the table returned with isSampleRow True, which still holds
            ' every sheet row from the top.
            iSampleRowNo = CInt(SampleRowNo) - 1

            ' The sample row must hold PIndicator in the P column, ignoring case. An empty cell
            ' and any other value fail with the same message.
            If HelperModule.IsNothingOrEmptyString(oDataTable.Rows(iSampleRowNo)(irPColumn)) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E02010070"), SampleRowNo))
            Else
                If Not oDataTable.Rows(iSampleRowNo)(irPColumn).ToString.Equals(PIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E02010070"), SampleRowNo))
                End If
            End If

            tempSrcDataTable.Rows.Add(oDataTable.Rows(iSampleRowNo).ItemArray)

            For index = iSampleRowNo + 1 To oDataTable.Rows.Count - 1
                If PIndicator.Equals(oDataTable.Rows(index)(irPColumn).ToString, StringComparison.InvariantCultureIgnoreCase) Then
                    Exit For
                End If
                tempSrcDataTable.Rows.Add(oDataTable.Rows(index).ItemArray)
            Next

            ' Builds the three split tables from this one record set. Its first row is the P row
            ' checked above, which GenerateSourceTransactionSet also requires.
            GenerateSourceTransactionSet(tempSrcDataTable)

            ' The relations and lookups below address the tables by the names set here.
            _tblPaymentSrc.TableName = "Payment"
            _tblTaxSrc.TableName = "PaymentTax"
            _tblInvoiceSrc.TableName = "PaymentInvoice"

            dsPWI.Tables.Add(_tblPaymentSrc)

            ' A child table joins the DataSet, with a relation on the ID column, only when it has
            ' rows.
            If _tblTaxSrc.Rows.Count > 0 Then
                dsPWI.Tables.Add(_tblTaxSrc)
                rel = New DataRelation("Tax", dsPWI.Tables("Payment").Columns("ID"), dsPWI.Tables("PaymentTax").Columns("ID"))
                dsPWI.Relations.Add(rel)
            End If

            If _tblInvoiceSrc.Rows.Count > 0 Then
                dsPWI.Tables.Add(_tblInvoiceSrc)
                rel2 = New DataRelation("Invoice", dsPWI.Tables("Payment").Columns("ID"), dsPWI.Tables("PaymentInvoice").Columns("ID"))
                dsPWI.Relations.Add(rel2)
            End If

            'Add Column
            For xtable = 0 To dsPWI.Tables.Count - 1
                ' The columns of every table in the set, except the ID keys, become string columns
                ' of the preview. The P-, W- and I-Field prefixes keep the names from clashing.
                For Each col As DataColumn In dsPWI.Tables(xtable).Columns
                    If col.ColumnName = "ID" Then
                        Continue For
                    Else
                        sampleDataTable.Columns.Add(col.ColumnName, GetType(String))
                    End If
                Next
            Next

            'Add data by row
            sampleDataRow = sampleDataTable.NewRow()

            ' The payment part comes from the first payment row, which is the only one, since the
            ' input held a single record set.
            For Each col As DataColumn In dsPWI.Tables("Payment").Columns
                If col.ColumnName = "ID" Then
                    Continue For
                Else
                    sampleDataRow(col.ColumnName) = dsPWI.Tables(0).Rows(0)(col).ToString
                End If
            Next

            If _tblTaxSrc.Rows.Count > 0 Then
                iCtrNum = 0
                ' Only the first tax child is copied; the counter ends the loop on its second
                ' pass.
                For Each row1 In dsPWI.Tables("Payment").Rows(0).GetChildRows("Tax")
                    If iCtrNum > 0 Then
                        Exit For
                    End If

                    For Each col As DataColumn In dsPWI.Tables("PaymentTax").Columns
                        If col.ColumnName = "ID" Then
                            Continue For
                        Else
                            sampleDataRow(col.ColumnName) = row1(col).ToString
                        End If
                    Next

                    iCtrNum = iCtrNum + 1
                Next
            End If

            If _tblInvoiceSrc.Rows.Count > 0 Then
                iCtrNum = 0
                ' Same single-child rule for invoices.
                For Each row2 In dsPWI.Tables("Payment").Rows(0).GetChildRows("Invoice")
                    If iCtrNum > 0 Then
                        Exit For
                    End If

                    For Each col As DataColumn In dsPWI.Tables("PaymentInvoice").Columns
                        If col.ColumnName = "ID" Then
                            Continue For
                        Else
                            sampleDataRow(col.ColumnName) = row2(col).ToString
                        End If
                    Next

                    iCtrNum = iCtrNum + 1
                Next
            End If

            ' The flattened row is the only row returned.
            sampleDataTable.Rows.Add(sampleDataRow)

            Return sampleDataTable
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error on getting sample transaction : {0}", ex.Message.ToString))
        End Try

    End Function

    ''' <summary>
    ''' Replaces MapSourceFields with one entry per column of worksheetDataTable, named after the
    ''' column and holding the first row's value as its sample. Errors are logged and shown rather
    ''' than thrown, so fields added before a failure stay in place. A table that has columns but no
    ''' rows fails at Rows(0).
    ''' </summary>
    Public Sub PopulateSourceField(ByVal worksheetDataTable As DataTable, Optional ByVal IsNew As Boolean = False)

        Dim field As MapSourceField
        Dim _datacolumn As DataColumn

        Try
            'within the current principle no adding of field source is allowed.
            MapSourceFields.Clear()
            For Each _datacolumn In worksheetDataTable.Columns
                field = New MapSourceField
                field.SourceFieldName = _datacolumn.ColumnName.ToString
                ' DBNull and empty values become ""; any other value is stored as read.
                If IsDBNull(worksheetDataTable.Rows(0).Item(_datacolumn)) Then
                    field.SourceFieldValue = String.Empty
                Else
                    If String.IsNullOrEmpty(worksheetDataTable.Rows(0).Item(_datacolumn)) Then
                        field.SourceFieldValue = String.Empty
                    Else
                        field.SourceFieldValue = worksheetDataTable.Rows(0).Item(_datacolumn)
                    End If
                End If
                MapSourceFields.Add(field)
            Next
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error populating Source Fields : ", ex.Message)
        End Try

    End Sub

    Public Sub PrepareForPreview(Optional ByVal strOutputFileFormat As String = "", Optional ByVal SourceFile As String = "", Optional ByVal WorksheetName As String = "", Optional ByVal TransactionEndRow As Integer = 0, Optional ByVal RemoveRowsFromEnd As Integer = 0) Implements ICommonTemplate.PrepareForPreview

        'the next line is re-initialize the Object Source
        _SourceData = New DataTable("SourceData")

        Dim objSource As DataTable

        If HelperModule.IsFileFormatUsingRecordTypes(strOutputFileFormat) Then

            ' With isSampleRow False, GenerateWorksheetDataTable trims the rows to the transaction
            ' range, so the range's first row must be a P record for GenerateSourceTransactionSet.
            objSource = GenerateWorksheetDataTable(SourceFile, WorksheetName, TransactionEndRow, False)
            If objSource Is Nothing Then
                Throw New MagicException("No source record found.")
            End If

            GenerateSourceTransactionSet(objSource)

        Else
            For Each field As MapSourceField In MapSourceFields
                _SourceData.Columns.Add(New DataColumn(field.SourceFieldName, GetType(String)))
            Next field
            ' Errors raised up to this point come before the Try below, so its handler does not
            ' rewrap them and its Finally does not run.
            GenerateSourceData(SourceFile, WorksheetName, TransactionEndRow)

            ' A sheet with no rows in range stops here. GenerateSourceData also returns without
            ' adding rows when the reader gives Nothing.
            If _SourceData.Rows.Count = 0 Then
                Throw New MagicException("No source record is found.")
            End If
        End If

        Try
            Dim RecordTName As String = "Record"
            If HelperModule.IsFileFormatUsingRecordTypes(strOutputFileFormat) Then
                ' For record-type formats, the payment rows are what gets checked, filtered and
                ' formatted, and RecordTName names them in error texts.
                _SourceData = _tblPaymentSrc.Copy
                RecordTName = "Payment Record"
            End If

            ' Duplicate reference values are checked on the unfiltered rows, before any row filter
            ' removes rows.
            ApplyReferenceFieldSetting(strOutputFileFormat)

            ' The view starts without a filter; when filters exist, ApplyRowFilters replaces it
            ' with a view over the filtered copy.
            _FilteredSourceData = _SourceData.DefaultView
            _FilteredSourceData.RowFilter = ""

            If Filters.Count > 0 Then ApplyRowFilters()

            ' Filters that remove every row end the preview with an error.
            If _FilteredSourceData.Count = 0 Then
                Throw New MagicException("No source record is found.")
            End If

            ' Dates are rewritten before numbers. Both steps work on _SourceData, which after
            ' filtering holds only the kept rows.
            FormatDateValuesToBankFieldDateFormat(RecordTName)
            FormatNumberValuesToBankFieldNumberFormat(RecordTName)

        Catch ex As Exception
            ' Every error here, whatever its type, is rethrown as a MagicException carrying the
            ' same message.
            Throw New MagicException(ex.Message)
        Finally
            ' Runs even when a step above failed. It copies the payment rows, as they now stand,
            ' back into _tblPaymentSrc and keeps only those tax and invoice rows whose ID matches
            ' a remaining payment. It then formats those two tables in turn by loading each into
            ' _SourceData.
            If HelperModule.IsFileFormatUsingRecordTypes(strOutputFileFormat) Then
                _tblPaymentSrc = _SourceData.Copy
                Dim ids As String = String.Empty
                ' Builds a comma-separated list of payment IDs. Example: remaining payments 1, 3
                ' and 4 give the filter ID in (1,3,4), which is applied to both child tables.
                For Each _Row As DataRow In _tblPaymentSrc.Rows
                    ids &= IIf(ids = String.Empty, "", ",") & _Row.Item("ID").ToString
                Next

                ' With no payment rows the list stays empty, the filter is "" and every tax and
                ' invoice row is kept.
                If Not HelperModule.IsNothingOrEmptyString(ids) Then ids = "ID in (" & ids & ")"
                Dim sourceView As DataView = _tblTaxSrc.DefaultView
                sourceView.RowFilter = ids
                _tblTaxSrc = sourceView.ToTable
                sourceView = _tblInvoiceSrc.DefaultView
                sourceView.RowFilter = ids
                _tblInvoiceSrc = sourceView.ToTable

                'reassign tac changes.
                _SourceData = New DataTable("SourceData")
                ' The format methods act on _SourceData, so each child table is swapped in,
                ' formatted under its own record name and copied back out.
                _SourceData = _tblTaxSrc.Copy
                FormatDateValuesToBankFieldDateFormat("Tax Record")
                FormatNumberValuesToBankFieldNumberFormat("Tax Record")
                _tblTaxSrc = _SourceData.Copy

                _SourceData = New DataTable("SourceData")
                _SourceData = _tblInvoiceSrc.Copy
                FormatDateValuesToBankFieldDateFormat("Invoice Record")
                FormatNumberValuesToBankFieldNumberFormat("Invoice Record")
                ' After this copy, _SourceData still holds the formatted invoice table.
                _tblInvoiceSrc = _SourceData.Copy
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Raises the same notification as a change of OutputTemplate without changing the
    ''' value, so listeners rerun their output-template handling.
    ''' </summary>
    Public Sub SetDefaultTranslation()
        OnPropertyChanged("OutputTemplate")
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Applies Filters to _SourceData. Numeric and date filters need typed columns, so each such
    ''' field's text column is renamed to &lt;field&gt;_0 and a typed column takes the original
    ''' name. Every row is then converted and a DataView filter is built. The text columns are put
    ''' back, and the filtered rows become the new _SourceData. Parsing runs under a temporary en-US
    ''' culture that uses the template's separators and date pattern.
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
            ' "No Separator" maps to "." for decimals and to no group separator. Example: with
            ' DecimalSeparator "," and ThousandSeparator ".", the text "1.234,56" parses as
            ' 1234.56 under this culture.
            objCultureInfo.NumberFormat.NumberGroupSeparator = IIf(ThousandSeparator = "No Separator", "", ThousandSeparator)

            '4. Set the newly created culture as Current Thread Culture
            objCultureInfo.DateTimeFormat.ShortDatePattern = HelperModule.GetDateFormatPattern(DateSeparator, DateType)
            ' The long date pattern is set to the short one, so both date patterns of this culture
            ' follow the template's settings.
            objCultureInfo.DateTimeFormat.LongDatePattern = objCultureInfo.DateTimeFormat.ShortDatePattern

            ' From here until the Finally block, the thread culture is the temporary one, which
            ' Decimal.TryParse and Convert.ToDecimal below use by default.
            Threading.Thread.CurrentThread.CurrentCulture = objCultureInfo

            ' Checks every filter first and throws a single message listing all problems by
            ' 1-based position. Example: filter 2 uses Is Empty with type Numeric, and filter 3
            ' uses another operator with no value; both lines appear in the error.
            For Each rowFilter As RowFilter In Filters
                If rowFilter.FilterOperator.Equals("Is Empty", StringComparison.CurrentCultureIgnoreCase) OrElse rowFilter.FilterOperator.Equals("Is Not Empty", StringComparison.CurrentCultureIgnoreCase) Then
                    If Not HelperModule.IsNothingOrEmptyString(rowFilter.FilterType) AndAlso Not rowFilter.FilterType.Equals("String") Then errMessage = errMessage & vbNewLine & String.Format("Filter setting: (Position {0}) Data Type must be 'String' for Empty value checking. Please correct the data type.", ctr)
                Else
                    If HelperModule.IsNothingOrEmptyString(rowFilter.FilterValue) Then errMessage = errMessage & vbNewLine & String.Format("Filter setting (Position: {0}) - Please fill in 'Filter Value'.", ctr)
                End If
                ctr += 1
            Next
            If errMessage.Trim.Length > 0 Then Throw New Exception(errMessage)

            'a. convert filter value to InvariantLanguage and if dataype is numeric u have to convert it to string using default convert
            'SourceData 'FilterReferenceFieldSetting
            For Each filter As RowFilter In Filters
                ' A field that already has both its name and its _0 copy has been converted
                ' before, so it is skipped.
                If Not _SourceData.Columns.IndexOf(filter.FilterField) = -1 _
                    And Not _SourceData.Columns.IndexOf(filter.FilterField & "_0") = -1 Then
                    Continue For
                End If
                ' Filter types are compared ignoring case here. String filters keep their text
                ' column as it is.
                If filter.FilterType.Equals("Numeric", StringComparison.InvariantCultureIgnoreCase) Then
                    _SourceData.Columns(filter.FilterField).ColumnName = filter.FilterField & "_0"
                    _SourceData.Columns.Add(filter.FilterField, GetType(Decimal))
                ElseIf filter.FilterType.Equals("Date", StringComparison.InvariantCultureIgnoreCase) Then
                    _SourceData.Columns(filter.FilterField).ColumnName = filter.FilterField & "_0"
                    _SourceData.Columns.Add(filter.FilterField, GetType(DateTime))
                    ' Changed from Between to <>, this is fixed to avoid duplication of data from comma delimited
                    reGetDates = New Text.RegularExpressions.Regex("\|\|")
                    'replace Between to <> and change the separator from "," to "||"
                    matches = reGetDates.Split(filter.FilterValue)

                    ' A date filter value may hold two dates separated by ||. Each part that
                    ' IsDateDataType accepts is stored through setTempDateString as yyyy/MM/dd.
                    ' With two valid parts, the stored text is both dates joined by ||, for
                    ' example 2020/01/31||2020/03/31.
                    If matches.Length > 0 Then
                        If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(matches(0), DateSeparator, DateType, tempDateValue1, IsZerosInDate) Then
                            filter.setTempDateString(tempDateValue1.ToString("yyyy/MM/dd"))
                        End If
                    End If

                    If matches.Length > 1 Then
                        If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(matches(1), DateSeparator, DateType, tempDateValue2, IsZerosInDate) Then
                            filter.setTempDateString(tempDateValue1.ToString("yyyy/MM/dd") & "||" & tempDateValue2.ToString("yyyy/MM/dd"))
                        End If
                    End If
                End If
            Next 'filter As Predefined.RowFilter

            ' Fills the typed columns row by row. Text that cannot be parsed becomes DBNull rather
            ' than stopping the preview.
            For Each row As DataRow In _SourceData.Rows
                For Each filter As RowFilter In Filters
                    Select Case filter.FilterType.ToUpper
                        Case "NUMERIC"
                            ' Example for a Numeric field Amount: "1,50" in Amount_0 with
                            ' DecimalSeparator "," parses, and Amount receives 1.5.
                            tempDecimalString = IIf(row(filter.FilterField & "_0") Is DBNull.Value, "", row(filter.FilterField & "_0"))
                            tempDecimalValue = New Decimal
                            If Decimal.TryParse(tempDecimalString, tempDecimalValue) Then
                                row(filter.FilterField) = Convert.ToDecimal(row(filter.FilterField & "_0"))
                            Else
                                row(filter.FilterField) = DBNull.Value

                            End If

                        Case "DATE"
                            tempDateString = IIf(row(filter.FilterField & "_0") Is DBNull.Value, "", row(filter.FilterField & "_0"))
                            If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(tempDateString, DateSeparator, DateType, tempDateValue1, IsZerosInDate) Then
                                row(filter.FilterField) = tempDateValue1
                            Else
                                row(filter.FilterField) = DBNull.Value

                            End If
                    End Select
                Next
            Next 'row As DataRow

            nvTempSource = _SourceData.DefaultView
            ' The condition string comes from Filters.ConditionString. With neither AND nor OR
            ' set, the filters are joined with OR.
            nvTempSource.RowFilter = Filters.ConditionString(If(IsFilterConditionAND, "AND", "OR"))
            ' Reset culture setting to original
            Threading.Thread.CurrentThread.CurrentCulture = objCurrentThreadCultureInfo

            ' Drops each typed column and gives its _0 text column back the original name, so the
            ' table leaves this method with its original string columns.
            For Each filter As RowFilter In Filters
                If Not _SourceData.Columns.IndexOf(filter.FilterField) = -1 _
                And Not _SourceData.Columns.IndexOf(filter.FilterField & "_0") = -1 Then
                    _SourceData.Columns.Remove(filter.FilterField)
                    _SourceData.Columns(filter.FilterField & "_0").ColumnName = filter.FilterField
                End If
            Next 'filter As Predefined.RowFilter

            ' ToTable copies only the rows that pass the filter. The old table is disposed, the
            ' copy becomes _SourceData, and its default view replaces _FilteredSourceData.
            tbTempSource = nvTempSource.ToTable
            nvTempSource.Dispose()
            _SourceData.Dispose()
            _SourceData = tbTempSource

            _FilteredSourceData = _SourceData.DefaultView


        Catch ex As Exception
            ' The heading is placed on its own line above the original message, so the
            ' filter-setting list stays readable.
            Throw New Exception("Error applying Filter Settings : " & vbNewLine & ex.Message.ToString)
        Finally
            ' Restores the original culture on every exit path, including failures raised before
            ' the success-path reset.
            If objCurrentThreadCultureInfo IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = objCurrentThreadCultureInfo
        End Try

    End Sub

    ''' <summary>
    ''' Rejects records whose combination of ReferenceField1 to 3 values occurs more than once in
    ''' _SourceData. For each row it filters the default view on that row's values.
    ''' </summary>
    Private Sub ApplyReferenceFieldSetting(ByVal fileFormat As String)

        Dim referencefiledstring As String
        Dim ctr As Integer = 0
        Dim RecordTName As String = ""

        Try
            'REGION: ReferenceFieldSetting

            If Common.HelperModule.IsFileFormatUsingRecordTypes(fileFormat) Then
                RecordTName = "Payment Record"
            Else
                RecordTName = "Record"
            End If

            ' Joins the three names and trims commas at both ends; the result is "" only when all
            ' three are empty, and the check is then skipped. Example: "Ref", "", "" gives "Ref,,"
            ' and then "Ref".
            referencefiledstring = String.Format("{0},{1},{2}", Me.ReferenceField1, Me.ReferenceField2, Me.ReferenceField3).Trim(","c)

            Dim recordCount As Integer = _SourceData.Rows.Count
            Dim strFilter As String
            Dim nvSource As DataView


            ' An empty _SourceData also skips the check.
            If recordCount = 0 Or referencefiledstring = "" Then Exit Sub


            strFilter = ""

            For rowIdx As Integer = 0 To recordCount - 1

                ' The filter starts with 1=1 so that each filled field can be appended with AND.
                ' Column names pass through EscapeSpecialCharsForColumnName, and values pass
                ' through EscapeSingleQuote before being placed in quotes.
                strFilter = "1=1"
                If Me.ReferenceField1 <> "" Then strFilter = String.Format(" {0} AND {1}='{2}'", strFilter, Common.HelperModule.EscapeSpecialCharsForColumnName(Me.ReferenceField1), Common.HelperModule.EscapeSingleQuote(_SourceData.Rows(rowIdx).Item(Me.ReferenceField1)))
                If Me.ReferenceField2 <> "" Then strFilter = String.Format(" {0} AND {1}='{2}'", strFilter, Common.HelperModule.EscapeSpecialCharsForColumnName(Me.ReferenceField2), Common.HelperModule.EscapeSingleQuote(_SourceData.Rows(rowIdx).Item(Me.ReferenceField2)))
                If Me.ReferenceField3 <> "" Then strFilter = String.Format(" {0} AND {1}='{2}'", strFilter, Common.HelperModule.EscapeSpecialCharsForColumnName(Me.ReferenceField3), Common.HelperModule.EscapeSingleQuote(_SourceData.Rows(rowIdx).Item(Me.ReferenceField3)))

                nvSource = _SourceData.DefaultView
                nvSource.RowFilter = strFilter

                ' A row always matches its own filter, so a count above 1 means the combination
                ' repeats. Every row in that group is listed, and the first such group ends the
                ' check with an exception.
                If nvSource.Count > 1 Then

                    Dim errmessage As New Text.StringBuilder

                    For Each drv As DataRowView In nvSource
                        ' Payment records report their 1-based position in _SourceData. Plain
                        ' records add TransactionStartingRow - 1 so the number matches the sheet.
                        ' Example: TransactionStartingRow 5 and table index 2 give 2 + 4 + 1 = 7.
                        If RecordTName.Equals("Payment Record", StringComparison.InvariantCultureIgnoreCase) Then
                            ctr = _SourceData.Rows.IndexOf(drv.Row) + 1
                        Else
                            ctr = _SourceData.Rows.IndexOf(drv.Row) + (Convert.ToInt32(TransactionStartingRow) - 1) + 1
                        End If

                        ' There is one message key for each combination of filled reference
                        ' fields, seven in all. The arguments carry the row number, the filled
                        ' field names and RecordTName.
                        If Not Me.ReferenceField1 = "" And Not Me.ReferenceField2 = "" And Not Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005020"), ctr, Me.ReferenceField1, Me.ReferenceField2, Me.ReferenceField3, RecordTName))
                        ElseIf Not Me.ReferenceField1 = "" And Not Me.ReferenceField2 = "" And Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005030"), ctr, Me.ReferenceField1, Me.ReferenceField2, RecordTName))
                        ElseIf Not Me.ReferenceField1 = "" And Me.ReferenceField2 = "" And Not Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005040"), ctr, Me.ReferenceField1, Me.ReferenceField3, RecordTName))
                        ElseIf Me.ReferenceField1 = "" And Not Me.ReferenceField2 = "" And Not Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005050"), ctr, Me.ReferenceField2, Me.ReferenceField3, RecordTName))
                        ElseIf Not Me.ReferenceField1 = "" And Me.ReferenceField2 = "" And Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005060"), ctr, Me.ReferenceField1, RecordTName))
                        ElseIf Me.ReferenceField1 = "" And Not Me.ReferenceField2 = "" And Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005070"), ctr, Me.ReferenceField2, RecordTName))
                        ElseIf Me.ReferenceField1 = "" And Me.ReferenceField2 = "" And Not Me.ReferenceField3 = "" Then
                            errmessage.AppendLine(String.Format(MsgReader.GetString("E0005080"), ctr, Me.ReferenceField3, RecordTName))
                        End If

                    Next
                    If Not errmessage.ToString = String.Empty Then Throw New Exception(errmessage.ToString)
                End If
                ' The view filter is cleared after each row, so the next row starts from the full
                ' table.
                nvSource.RowFilter = String.Empty
            Next

        Catch ex As Exception
            ' Any failure, including the duplicate report, is rethrown with this heading on its
            ' own line above the original text.
            Throw New Exception("Error applying Reference Field Settings : " & vbNewLine & ex.Message.ToString)
        End Try

    End Sub

    'Format Source's date values into corresponding Bank Field Date Format
    Private Sub FormatDateValuesToBankFieldDateFormat(ByVal errorPrefix As String)

        ' Rewrites every non-empty cell that feeds a DateTime bank field into that field's date
        ' format. The source text is parsed with the template's DateSeparator, DateType and
        ' IsZerosInDate and written back with the en-US culture. A cell that does not parse stops
        ' the run with an error naming its row, column and errorPrefix.
        Dim constDate As DateTime
        Dim currentSrcField As MapSourceField
        Dim bankFldDtFormat As String
        ' Error row numbers: for the "Record" prefix, numbering starts from TransactionStartingRow
        ' - 1 and grows by one per row, so the third row of a sheet read from row 5 reports 7. For
        ' any other prefix, numbering counts from 1 within the table.
        Dim transactionStartRow As Integer = CInt(Me.TransactionStartingRow) - 1
        If errorPrefix.Equals("Record", StringComparison.InvariantCultureIgnoreCase) = False Then transactionStartRow = 0

        For Each row As DataRow In _SourceData.Rows
            For Each col As DataColumn In _SourceData.Columns
                currentSrcField = New MapSourceField
                currentSrcField.SourceFieldName = col.ColumnName

                ' Empty cells are skipped before any lookup, so blank optional dates stay blank.
                If HelperModule.IsNothingOrEmptyString(row.Item(col)) Then Continue For
                currentSrcField.SourceFieldValue = row.Item(col).ToString

                ' The first DateTime bank field that maps this source field supplies the format.
                ' An unmapped column gives "" and is left unchanged.
                bankFldDtFormat = GetBankFieldDateFormatForSourceField(currentSrcField)
                If bankFldDtFormat = "" Then Continue For

                Dim rowColValue As String = row.Item(col.ToString())
                If Not ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(row.Item(col).ToString, Me.DateSeparator, Me.DateType, constDate, Me.IsZerosInDate) Then
                    Throw New Exception(String.Format(MsgReader.GetString("E0005100"), transactionStartRow + 1, col.ColumnName, errorPrefix))
                End If
                ' Example: when the template's date settings read 31/12/2020 as 31 December 2020,
                ' a bank format of DDMMYYYY, which GetBankFieldDateFormatForSourceField turns into
                ' ddMMyyyy, writes 31122020 back into the cell.
                row.Item(col) = constDate.ToString(bankFldDtFormat, Common.HelperModule.enUSCulture)
            Next 'col As DataColumn
            transactionStartRow += 1
        Next 'row As DataRow

    End Sub

    ''' <summary>
    ''' Replaces every non-empty cell that feeds a Number or Currency bank field with a Decimal
    ''' parsed using the template's separators. Text that does not parse stops the run with an
    ''' error, and rows are numbered as in the date formatter.
    ''' </summary>
    Private Sub FormatNumberValuesToBankFieldNumberFormat(ByVal errorPrefix As String)

        Dim constDecimal As Decimal
        Dim currentSrcField As MapSourceField
        Dim transactionStartRow As Integer = Convert.ToInt32(Me.TransactionStartingRow) - 1

        If errorPrefix.Equals("Record", StringComparison.InvariantCultureIgnoreCase) = False Then transactionStartRow = 0

        Dim srcColumnIdx As Integer = ExcelHelperModule.GetColumnIndex(Me.StartColumn) - 1

        For Each row As DataRow In _SourceData.Rows

            For Each col As DataColumn In _SourceData.Columns
                currentSrcField = New MapSourceField
                currentSrcField.SourceFieldName = col.ColumnName

                If HelperModule.IsNothingOrEmptyString(row.Item(col)) Then Continue For
                currentSrcField.SourceFieldValue = row.Item(col).ToString

                ' Only columns that some Number or Currency bank field maps are parsed; all other
                ' text stays as read.
                If IsMappedBankFieldDataTypeNumber(currentSrcField) = False Then Continue For
                If HelperModule.IsNothingOrEmptyString(row.Item(col).ToString) Then Continue For

                'to check if field value has "-" in the last and then assign the correct value
                If row.Item(col).ToString.EndsWith("-") Then
                    ' A trailing minus is moved to the front before parsing. Example: "125.50-"
                    ' becomes "-125.50".
                    row.Item(col) = "-" & row.Item(col).ToString.Substring(0, row.Item(col).Length - 1)
                End If
                If Not HelperModule.IsDecimalDataType(row.Item(col).ToString, Me.DecimalSeparator, Me.ThousandSeparator, constDecimal) Then
                    Throw New Exception(String.Format(MsgReader.GetString("E0005110"), transactionStartRow + 1, col.ColumnName, errorPrefix))
                End If
                ' The cell now holds the parsed Decimal in place of its text.
                row.Item(col) = constDecimal

                'Purposely added to increment EVEN own zeros will meet the condition below.
                srcColumnIdx += 1
            Next 'col As DataColumn
            transactionStartRow += 1
        Next 'row As DataRow

    End Sub

    ''' <summary>
    ''' Fills SourceData for plain formats. It reads the sheet, blanks empty cells, pads up to
    ''' EndColumn, checks the transaction range and trims the columns to StartColumn through
    ''' EndColumn. It then appends the rows from TransactionStartingRow to transactionEndRow,
    ''' copying values by position into the columns that PrepareForPreview created from
    ''' MapSourceFields.
    ''' </summary>
    Private Sub GenerateSourceData(ByVal sourceFileName As String, ByVal sourceWorksheetName As String, ByVal transactionEndRow As Integer)

        Dim tempSrcDataTable As DataTable
        Dim oDataTable As DataTable
        Dim iEndColHdr As Integer
        Dim iStartTransRow As Integer
        Dim iCounter_cols As Integer
        Dim iEndColumn As Integer
        Dim iStartColumn As Integer
        Dim rowCount As Integer

        Try
            If Not File.Exists(sourceFileName) Then
                Throw New Exception("Source File not found.Please check your file path.")
            End If

            rowCount = -1
            ' A Nothing result returns without adding rows, and PrepareForPreview then reports
            ' that no source record was found.
            oDataTable = ZALVALIX.MAGIC.Common.ExcelReaderInterop.ExcelOpenSpreadsheets(sourceFileName, sourceWorksheetName, True)
            If oDataTable Is Nothing Then
                Exit Sub
            End If
            For Each dataRow As DataRow In oDataTable.Rows
                For Each dataColumn As DataColumn In oDataTable.Columns
                    If HelperModule.IsNothingOrEmptyString(dataRow(dataColumn.ColumnName)) Then
                        dataRow(dataColumn.ColumnName) = String.Empty
                    Else
                        If dataRow(dataColumn.ColumnName) Is DBNull.Value Then
                            dataRow(dataColumn.ColumnName) = String.Empty
                        End If
                    End If
                Next
            Next
            iStartColumn = ExcelHelperModule.GetColumnIndex(StartColumn)
            iEndColumn = ExcelHelperModule.GetColumnIndex(EndColumn)

            'Check if the StartColumn is out of Range of XL Columns
            If iStartColumn > oDataTable.Columns.Count Then Throw New MagicException("Start Column Index is out of Range of XL Columns")

            ' Missing columns up to EndColumn are added, and their cell in every row is set to "".
            If iEndColumn > oDataTable.Columns.Count Then
                rowCount = oDataTable.Columns.Count
                For iCounter_cols = rowCount To iEndColumn - 1
                    oDataTable.Columns.Add("Field" & (iCounter_cols + 1).ToString, GetType(String))
                Next

                For iRowIdx As Integer = 0 To oDataTable.Rows.Count - 1
                    For iCtr1 As Integer = rowCount To oDataTable.Columns.Count - 1
                        oDataTable.Rows(iRowIdx).Item(iCtr1) = ""
                    Next
                Next
            End If

            iEndColHdr = transactionEndRow
            ' A transactionEndRow of 0 means up to the last row of the sheet.
            If transactionEndRow = 0 Then
                transactionEndRow = oDataTable.Rows.Count
            End If
            iStartTransRow = Convert.ToInt32(TransactionStartingRow.Trim) - 1

            ' Example: TransactionStartingRow 10 (index 9) with a transactionEndRow of 5 fails
            ' here. An end row equal to the start index passes but copies nothing.
            If transactionEndRow < iStartTransRow Then
                Throw New MagicException(MsgReader.GetString("E03010020"))
            End If

            ' The end row may not exceed the number of rows the reader returned.
            If transactionEndRow > oDataTable.Rows.Count Then
                Throw New MagicException("Transaction Ends at Row is greater than the total no:of records in the excel file.Please fill in Transaction Ends at Row again.")
            End If

            'this is added to capture the end col selected by user
            tempSrcDataTable = oDataTable.Copy
            If Not oDataTable.Columns.Count = iEndColumn Then
                For iCtr_cols = oDataTable.Columns.Count - 1 To iEndColumn Step -1
                    tempSrcDataTable.Columns.Remove(tempSrcDataTable.Columns.Item(iCtr_cols))
                Next
            End If
            'remove the not selected start cols
            For iCtr_cols = 1 To iStartColumn - 1
                tempSrcDataTable.Columns.Remove(tempSrcDataTable.Columns.Item(0))
            Next

            oDataTable = Nothing

            ' The trimmed width must equal the number of mapped source fields, because rows are
            ' copied by position into columns named after those fields.
            If Not MapSourceFields.Count = tempSrcDataTable.Columns.Count Then
                Throw New MagicException(MsgReader.GetString("E03000020"))
            End If

            ' Example: TransactionStartingRow 3 and a transactionEndRow of 10 copy indexes 2 to 9,
            ' which are sheet rows 3 to 10.
            For rowCtr As Integer = iStartTransRow To transactionEndRow - 1
                SourceData.Rows.Add(tempSrcDataTable.Rows(rowCtr).ItemArray)
            Next
            'initialize table to release resources
            tempSrcDataTable = Nothing
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error reading Source File(GenerateSourceData) : " & ex.Message.ToString)
        End Try

    End Sub

    Private Sub GenerateSourceTransactionSet(ByVal worksheetDataTable As DataTable)

        Dim RecordType As String = ""
        Dim ID As Integer = 0
        Dim iRow As Integer = 0
        Dim irPColumn As Integer
        Dim irWColumn As Integer?
        Dim irIColumn As Integer?
        Dim rowData As DataRow

        irPColumn = ExcelHelperModule.GetColumnIndex(PColumn) - 1
        If Not HelperModule.IsNothingOrEmptyString(WColumn) Then irWColumn = ExcelHelperModule.GetColumnIndex(WColumn) - 1
        If Not HelperModule.IsNothingOrEmptyString(IColumn) Then irIColumn = ExcelHelperModule.GetColumnIndex(IColumn) - 1

        ' The three tables are created anew on every call, so earlier results are discarded.
        _tblPaymentSrc = New DataTable("Payment")
        _tblTaxSrc = New DataTable("PaymentTax")
        _tblInvoiceSrc = New DataTable("PaymentInvoice")

        ' ID is a string column in every table; the DataRelations in PopulateSampleTransactionSet
        ' join on it.
        _tblPaymentSrc.Columns.Add("ID", GetType(String))
        _tblTaxSrc.Columns.Add("ID", GetType(String))
        _tblInvoiceSrc.Columns.Add("ID", GetType(String))

        ' Each table gets one column per input column, named with its own prefix and 1-based
        ' position (P-Field1, W-Field1, I-Field1 and so on), so all three tables have the same
        ' width.
        For cols As Integer = 0 To worksheetDataTable.Columns.Count - 1
            _tblPaymentSrc.Columns.Add("P-Field" & (cols + 1).ToString, GetType(String))
        Next

        For cols As Integer = 0 To worksheetDataTable.Columns.Count - 1
            _tblTaxSrc.Columns.Add("W-Field" & (cols + 1).ToString, GetType(String))
        Next

        For cols As Integer = 0 To worksheetDataTable.Columns.Count - 1
            _tblInvoiceSrc.Columns.Add("I-Field" & (cols + 1).ToString, GetType(String))
        Next

        'get start column of p
        iRow = Convert.ToInt32(TransactionStartingRow)

        If HelperModule.IsNothingOrEmptyString(worksheetDataTable.Rows(0)(irPColumn)) Then
            Throw New MagicException("'Transaction Start Row' must be a valid P-record.")
        End If
        If Not PIndicator.Equals(worksheetDataTable.Rows(0)(irPColumn).ToString, StringComparison.InvariantCultureIgnoreCase) Then
            Throw New MagicException("'Transaction Start Row' must be a valid P-record.")
        End If

        ' Empty indicator cells are set to "" so the ToString comparisons below always see text.
        For Each inputDataRow As DataRow In worksheetDataTable.Rows

            If HelperModule.IsNothingOrEmptyString(inputDataRow(irPColumn)) Then
                inputDataRow(irPColumn) = ""
            End If
            If irWColumn.HasValue Then
                If HelperModule.IsNothingOrEmptyString(inputDataRow(irWColumn.Value)) Then inputDataRow(irWColumn.Value) = ""
            End If
            If irIColumn.HasValue Then
                If HelperModule.IsNothingOrEmptyString(inputDataRow(irIColumn.Value)) Then inputDataRow(irIColumn.Value) = ""
            End If

            RecordType = ""

            ' The P column is tested first, then W, then I. If two indicators share a value, the
            ' earlier test decides where the row goes. Example: with only WColumn set, a row
            ' holding neither PIndicator nor WIndicator throws with the row number iRow.
            If irWColumn.HasValue AndAlso irIColumn.HasValue Then

                If inputDataRow(irPColumn).ToString.Trim.Equals(PIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = PIndicator
                ElseIf inputDataRow(irWColumn.Value).ToString.Trim.Equals(WIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = WIndicator
                ElseIf inputDataRow(irIColumn.Value).ToString.Trim.Equals(IIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = IIndicator
                Else
                    Throw New MagicException(String.Format(MsgReader.GetString("E02010080"), iRow))
                End If

            ElseIf irWColumn.HasValue Then

                If inputDataRow(irPColumn).ToString.Trim.Equals(PIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = PIndicator
                ElseIf inputDataRow(irWColumn.Value).ToString.Trim.Equals(WIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = WIndicator
                Else
                    Throw New MagicException(String.Format(MsgReader.GetString("E02010080"), iRow))
                End If

            ElseIf irIColumn.HasValue Then

                If inputDataRow(irPColumn).ToString.Trim.Equals(PIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = PIndicator
                ElseIf inputDataRow(irIColumn.Value).ToString.Trim.Equals(IIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = IIndicator
                Else
                    Throw New MagicException(String.Format(MsgReader.GetString("E02010080"), iRow))
                End If

            ElseIf Not irWColumn.HasValue AndAlso Not irIColumn.HasValue Then

                If inputDataRow(irPColumn).ToString.Trim.Equals(PIndicator, StringComparison.InvariantCultureIgnoreCase) Then
                    RecordType = PIndicator
                Else
                    Throw New MagicException(String.Format(MsgReader.GetString("E02010080"), iRow))
                End If

            End If

            ' RecordType holds one of the indicator values, and Select Case picks the first Case
            ' equal to it.
            Select Case RecordType
                Case PIndicator
                    ' Example: rows P, W, I, I, P, W give payment IDs 1 and 2, tax rows with IDs 1
                    ' and 2, and two invoice rows with ID 1.
                    ID = ID + 1
                    rowData = _tblPaymentSrc.NewRow()
                    rowData(0) = ID
                    For col As Integer = 0 To worksheetDataTable.Columns.Count - 1
                        rowData(col + 1) = inputDataRow(col).ToString
                    Next
                    _tblPaymentSrc.Rows.Add(rowData)
                Case WIndicator
                    rowData = _tblTaxSrc.NewRow()
                    rowData(0) = ID
                    For col As Integer = 0 To worksheetDataTable.Columns.Count - 1
                        rowData(col + 1) = inputDataRow(col).ToString
                    Next
                    _tblTaxSrc.Rows.Add(rowData)
                Case IIndicator
                    rowData = _tblInvoiceSrc.NewRow()
                    rowData(0) = ID
                    For col As Integer = 0 To worksheetDataTable.Columns.Count - 1
                        rowData(col + 1) = inputDataRow(col).ToString
                    Next
                    _tblInvoiceSrc.Rows.Add(rowData)
            End Select

            'Update current row number
            iRow += 1
        Next

    End Sub

    ''' <summary>
    ''' Lists the workbook's sheets through the Jet OLE DB provider's table schema, appends each one
    ''' to Worksheets and selects the first as WorksheetName. An empty path, or a file that
    ''' IsFileOpen reports as open, ends the method with no change; a missing file throws.
    ''' </summary>
    Private Sub GetWorksheetNames(ByVal ExcelFile As String)

        Dim objCon As System.Data.OleDb.OleDbConnection
        Dim strCon As String
        Dim dst As DataTable
        Dim dr As DataRow
        Dim rst As DataTable
        Dim wrs As DataRow
        Dim myWorksheet As ExcelWorksheet
        Dim restrictions(3) As String

        restrictions(0) = Nothing 'no filter for TABLE_CATALOG
        restrictions(1) = Nothing 'no filter for TABLE_SCHEMA
        restrictions(2) = Nothing 'no filter for TABLE_NAME
        ' Only schema rows of type TABLE are returned, which in an Excel source cover sheets and
        ' named ranges.
        restrictions(3) = "TABLE" 'filter out views, system tables

        If ExcelFile.Trim = String.Empty Then Exit Sub

        If Not File.Exists(ExcelFile) Then Throw New Exception(String.Format("Excel File '{0}' doesnot exists. Please check the file path.", ExcelFile))

        If ExcelReaderInterop.IsFileOpen(ExcelFile) Then
            Exit Sub
        End If

        strCon = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";", ExcelFile)

        objCon = New System.Data.OleDb.OleDbConnection(strCon)
        ' The connection is opened outside the Try, so a failure to open reaches the caller
        ' instead of the log. Once it is open, the Finally block closes it.
        objCon.Open()

        Try
            rst = New DataTable
            rst.Columns.Add("WorksheetName")
            rst.Columns.Add("ReadableWorksheetName")

            dst = objCon.GetSchema("Tables", restrictions)

            rst.Rows.Clear()

            For Each dr In dst.Rows
                ' Only names that end in $ once quotes are removed count as sheets; any other
                ' table in the schema is skipped.
                If dr("TABLE_NAME").ToString.Replace("'", "").EndsWith("$") Then
                    wrs = rst.NewRow()
                    ' Quoted names lose their surrounding quotes, and doubled inner quotes become
                    ' single ones. Example: 'Year''s Data$' becomes Year's Data$ as WorksheetName
                    ' and Year's Data as ReadableWorksheetName.
                    If dr("TABLE_NAME").ToString.StartsWith("'") Then dr("TABLE_NAME") = dr("TABLE_NAME").ToString.Remove(0, 1)
                    If dr("TABLE_NAME").ToString.EndsWith("'") Then dr("TABLE_NAME") = dr("TABLE_NAME").ToString.Remove(dr("TABLE_NAME").ToString.Length - 1, 1)
                    dr("TABLE_NAME") = dr("TABLE_NAME").ToString().Replace("''", "'")
                    wrs.Item("WorksheetName") = dr("TABLE_NAME")
                    ' Dropping the last character removes the trailing $ from the readable name.
                    dr("TABLE_NAME") = dr("TABLE_NAME").ToString.Remove(dr("TABLE_NAME").ToString.Length - 1, 1)
                    wrs.Item("ReadableWorksheetName") = dr("TABLE_NAME")
                    rst.Rows.Add(wrs)

                    myWorksheet = New ExcelWorksheet
                    myWorksheet.ReadableWorksheetName = wrs.Item("ReadableWorksheetName").ToString
                    myWorksheet.WorksheetName = wrs.Item("WorksheetName").ToString
                    Me.Worksheets.Add(myWorksheet)

                End If
            Next

            ' The first listed sheet becomes WorksheetName, replacing any earlier selection.
            If rst.Rows.Count > 0 Then
                Me.WorksheetName = rst.Rows(0)(0)
            End If

        Catch ex As Exception
            ' Schema and parsing errors are logged and shown rather than rethrown.
            ZALVALIXExceptionManager.LogAndShowError("Error getting sample source file : ", ex.Message)
        Finally
            If objCon.State = ConnectionState.Open Then objCon.Close()
            objCon = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the date format of the first DateTime bank field that maps SrcField, with D and Y
    ''' turned into d and y for .NET format strings. M stays upper-case, which .NET reads as month.
    ''' Returns "" when no such field exists.
    ''' </summary>
    Private Function GetBankFieldDateFormatForSourceField(ByVal SrcField As MapSourceField) As String

        For Each bankFld As MapBankField In MapBankFields
            If bankFld.DataType = "DateTime" Then
                If bankFld.MappedSourceFields.IsFound(SrcField) Then
                    Return bankFld.DateFormat.Replace("D", "d").Replace("Y", "y")
                End If
            End If
        Next
        Return ""

    End Function

    ''' <summary>
    ''' Renames the columns of worksheetDataTable in place, from the HeaderAtRow cells or by
    ''' position. A repeated header takes the column's 1-based position as its suffix. Example:
    ''' Amount in the first two columns becomes Amount and Amount2, while uniqueColumn records
    ''' Amount1 for the second.
    ''' </summary>
    Private Sub GenerateFieldNames(ByRef worksheetDataTable As DataTable)

        Dim headerAtRowNo As Integer = Convert.ToInt32(HeaderAtRow.Trim) - 1
        Dim uniqueColumn As New List(Of String)
        Dim ctr As Integer
        If HeaderAsFieldName Then
            ' A HeaderAtRow of 0 gives -1 and the positional names Field1, Field2 and so on.
            If Not headerAtRowNo < 0 Then
                For Columns As Integer = 0 To worksheetDataTable.Columns.Count - 1
                    'Re setting the counter
                    ctr = 1
                    If worksheetDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim.Equals(String.Empty) Then
                        worksheetDataTable.Columns.Item(Columns).ColumnName = "Field" & (Columns + 1).ToString
                    Else
                        'this block is for checking new field name generation
                        If IsUniqueColumn(uniqueColumn, worksheetDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim) Then
                            uniqueColumn.Add(worksheetDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim)
                            worksheetDataTable.Columns.Item(Columns).ColumnName = worksheetDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim

                        Else
                            uniqueColumn.Add(worksheetDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim() & ctr.ToString)
                            worksheetDataTable.Columns.Item(Columns).ColumnName = worksheetDataTable.Rows.Item(headerAtRowNo)(Columns).ToString().Trim() & (Columns + 1).ToString
                            'Increment value to 1
                            ctr += 1

                        End If
                    End If

                Next Columns

            Else
                For Columns As Integer = 0 To worksheetDataTable.Columns.Count - 1
                    worksheetDataTable.Columns.Item(Columns).ColumnName = "Field" & (Columns + 1).ToString
                Next
            End If
        Else
            For Columns As Integer = 0 To worksheetDataTable.Columns.Count - 1
                worksheetDataTable.Columns.Item(Columns).ColumnName = "Field" & (Columns + 1).ToString
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads the sheet into a table trimmed to StartColumn through EndColumn. With isSampleRow
    ''' True, every row is returned. Otherwise the rows before TransactionStartingRow and after
    ''' transactionEndsAtRow, where 0 means the last row, are removed. The header, sample and start
    ''' rows are checked against the row count before any rows are removed.
    ''' </summary>
    Private Function GenerateWorksheetDataTable(ByVal sourceFile As String, ByVal worksheet As String, ByVal transactionEndsAtRow As Integer, ByVal isSampleRow As Boolean) As DataTable

        Dim objDataTable As New DataTable
        Dim tempDataTable As DataTable
        Dim iStartColHdr As Integer
        Dim iEndColHdr As Integer
        Dim iStartTransRow As Integer
        Dim iSampleRowNo As Integer
        Dim iCounter As Integer
        Dim rowCount As Integer = -1
        Dim transRowEnd As Integer

        Try
            'REGION Read Worksheet
            If Not File.Exists(sourceFile) Then Throw New MagicException(String.Format(MsgReader.GetString("E02010090"), sourceFile))

            'Start Read the Worksheet of Excel file
            objDataTable = ZALVALIX.MAGIC.Common.ExcelReaderInterop.ExcelOpenSpreadsheets(sourceFile, worksheet, True)
            ' Empty cells and DBNull become "". Columns added by the padding below stay DBNull
            ' until a caller blanks them.
            For Each dataRow As DataRow In objDataTable.Rows
                For Each dataColumn As DataColumn In objDataTable.Columns
                    If HelperModule.IsNothingOrEmptyString(dataRow(dataColumn.ColumnName)) Then
                        dataRow(dataColumn.ColumnName) = String.Empty
                    Else
                        If dataRow(dataColumn.ColumnName) Is DBNull.Value Then
                            dataRow(dataColumn.ColumnName) = String.Empty
                        End If
                    End If
                Next
            Next

            tempDataTable = objDataTable.Copy

            iCounter = ExcelHelperModule.GetColumnIndex(StartColumn)
            iStartColHdr = iCounter
            iEndColHdr = ExcelHelperModule.GetColumnIndex(EndColumn)
            'Check if the StartColumn is out of Range of XL Columns
            If iStartColHdr > tempDataTable.Columns.Count Then
                Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "Start Column", StartColumn))
            End If

            ' Pads with Field<n> columns when EndColumn lies past the sheet's last column.
            If iEndColHdr > tempDataTable.Columns.Count Then
                rowCount = tempDataTable.Columns.Count
                For iCounter_cols As Integer = rowCount To iEndColHdr - 1
                    tempDataTable.Columns.Add("Field" & (iCounter_cols + 1).ToString, GetType(String))
                Next
            End If

            'REGION: Generate Column Names
            iCounter = Convert.ToInt32(HeaderAtRow.Trim) - 1
            iStartColHdr = iCounter

            'Check if Out of XL Range
            If iStartColHdr > tempDataTable.Rows.Count Then
                Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "Header at Row", HeaderAtRow))
            End If

            'REGION: sample row
            iSampleRowNo = Convert.ToInt32(SampleRowNo.Trim) - 1
            'Check if Out of XL Range
            If SampleRowNo > tempDataTable.Rows.Count Then
                Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "Sample Row No", SampleRowNo))
            End If

            'REGION: transaction start row
            iCounter = Convert.ToInt32(TransactionStartingRow.Trim) - 1
            iStartTransRow = iCounter
            'Check if Out of XL Range
            If iStartTransRow > tempDataTable.Rows.Count Then
                Throw New MagicException(String.Format(MsgReader.GetString("E02010110"), "Transaction Start Row", TransactionStartingRow))
            End If

            'Remove columns base on selected last column.
            If iEndColHdr < objDataTable.Columns.Count Then
                ' Columns after EndColumn are removed from the end backwards, then StartColumn - 1
                ' columns are removed from the front.
                For iCounter_cols As Integer = objDataTable.Columns.Count - 1 To iEndColHdr Step -1
                    tempDataTable.Columns.Remove(tempDataTable.Columns.Item(iCounter_cols))
                Next
            End If

            'Remove columns base on selected first column.
            For iCounter_cols As Integer = 1 To ExcelHelperModule.GetColumnIndex(StartColumn) - 1
                tempDataTable.Columns.Remove(tempDataTable.Columns.Item(0))
            Next

            ' The sample path returns every row, so SampleRowNo can index the table directly.
            If isSampleRow Then
                Return tempDataTable
            End If

            transRowEnd = transactionEndsAtRow
            If transactionEndsAtRow = 0 Then
                transactionEndsAtRow = tempDataTable.Rows.Count
            End If

            ' Only columns have been trimmed so far, not rows, so both tables still have the same
            ' number of rows here.
            If transactionEndsAtRow > objDataTable.Rows.Count Then
                Throw New MagicException("Transaction Ends at Row is greater than the total no:of records in the excel file.Please fill in Transaction Ends at Row again.")
            End If

            'eliminate record not between the start and final row
            If transactionEndsAtRow < tempDataTable.Rows.Count Then
                ' Example: a sheet of 20 rows with TransactionStartingRow 3 and
                ' transactionEndsAtRow 10 loses indexes 19 down to 10, then two rows from the top,
                ' leaving sheet rows 3 to 10 as eight rows.
                For i = tempDataTable.Rows.Count - 1 To transactionEndsAtRow Step -1
                    tempDataTable.Rows.RemoveAt(i)

                Next
            End If

            For i = 0 To iStartTransRow - 1
                tempDataTable.Rows.RemoveAt(0)
            Next

            objDataTable = Nothing

            Return tempDataTable

        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(String.Format("Error reading Source File : {0}", ex.Message.ToString))
        End Try

    End Function

    ''' <summary>
    ''' True when any Number or Currency bank field maps SrcField, as decided by
    ''' MappedSourceFields.IsFound.
    ''' </summary>
    Private Function IsMappedBankFieldDataTypeNumber(ByVal SrcField As MapSourceField) As Boolean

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
    ''' Compares names after ToUpper, so "amount" finds a field named "Amount".
    ''' </summary>
    Private Function IsSourceFieldFound(ByVal FieldName As String) As Boolean

        Dim blnStatus As Boolean = False

        For Each field As MapSourceField In MapSourceFields
            If field.SourceFieldName.ToUpper = FieldName.ToUpper Then
                blnStatus = True
                Exit For
            End If
        Next field
        Return blnStatus

    End Function

    ''' <summary>
    ''' False when the list already holds the name in any letter case, compared under invariant
    ''' culture rules. An empty list makes every name unique.
    ''' </summary>
    Private Function IsUniqueColumn(ByVal columns As List(Of String), ByVal column As String) As Boolean
        For Each col As String In columns
            If col.Equals(column, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

#Region "Validations"


    ''' <summary>
    ''' Registers every validation rule against its property name, then runs the engine once, so a
    ''' new object starts with its required-field rules already broken. The constructor calls this
    ''' before DataContainer is set.
    ''' </summary>
    Protected Overrides Sub Initialize()

        '=======Row Settings=======

        ' Validation rule for: Master Template Name i.e. Nacha CCR
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("OutputTemplate", "Master Template Name"))

        ' Validation rule for: Common Template Name
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("CommonTemplateName", "Common Template Name"))

        'Validate the Pattern
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.RegExMatch, New ZALVALIX.MAGIC.Common.CommonRules.RegExValidationArgs("CommonTemplateName", "[.,;!@#$%^&*+=/\?'""|:<>`~]+?", "Common Template Name", MsgReader.GetString("E02000030"), True))

        ' Validation rule for: Source File
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("SampleSourceFile", "Source File Name"))
        ' Validation rule for: Worksheet Name
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("WorksheetName", "Worksheet Name"))
        ' Validation rule for: Start Column
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("StartColumn", "Start Column"))

        ' Follows the required rule for StartColumn. ValidateStartColumn ignores empty values, so
        ' an empty column is reported only by the required rule.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateStartColumn, New ValidationArgs("StartColumn", "Start Column"))
        ' Validation rule for: End Column
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("EndColumn", "End Column"))
        ' Validation rule for: Sample Row
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("SampleRowNo", "Sample Row"))
        ' Validation rule for: Header At Row
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("HeaderAtRow", "Header At Row"))
        ' Validation rule for: Transaction Start Row
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("TransactionStartingRow", "Transaction Start Row"))
        ' Validation rule for: Decimal Separator
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DecimalSeparator", "Decimal Separator"))
        ' Validation rule for: Thousand Separator
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("ThousandSeparator", "Thousand Separator"))
        ' Validation rule for: Date Type
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DateType", "Date Type"))
        ' Validation rule for: Date Separator
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("DateSeparator", "Date Separator"))

        ' Validation rule for: No. of Characters per Advice Record
        MyBase.ValidationEngine.AddValidationRule(AddressOf AdviceChar, New ValidationArgs("AdviceRecChar", "No. of Characters per Advice Record"))
        ' Validation rule for: Delimiter
        MyBase.ValidationEngine.AddValidationRule(AddressOf AdviceDelimiter, New ValidationArgs("AdviceRecDelimiter", "Delimiter"))

        'Validation rule for: transaction.....and sample row...>if transaction start row= 0 raise error message
        MyBase.ValidationEngine.AddValidationRule(AddressOf TransactionStartRow, New ValidationArgs("TransactionStartingRow", "Transaction Start Row"))
        ' The row-order rules compare as integers: Transaction Start Row must be at least Header
        ' At Row, and Sample Row must be at least Transaction Start Row.
        MyBase.ValidationEngine.AddValidationRule(AddressOf SampleRow, New ValidationArgs("SampleRowNo", "Sample Row"))

        ' Validation rule for: Decimal Separator at should not equal on Thousand separator
        MyBase.ValidationEngine.AddValidationRule(AddressOf DecimalSep, New ValidationArgs("DecimalSeparator", "Decimal Separator"))

        ' Registered under MapBankFields; ValidateMapping fails when either the bank-field or the
        ' source-field collection is empty.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateMapping, New ValidationArgs("MapBankFields", "Bank Field"))

        ' Runs the rules once on the settings as they stand at construction.
        MyBase.ValidationEngine.Validate()

    End Sub

    ''' <summary>
    ''' Passes when either column is empty, leaving that case to the required rules. Otherwise it
    ''' fails when the start index exceeds the end index; equal indexes pass, so a one-column range
    ''' is allowed.
    ''' </summary>
    Public Function ValidateStartColumn(ByVal target As System.Object, ByVal e As ValidationArgs) As Boolean

        If HelperModule.IsNothingOrEmptyString(Me.StartColumn) Or HelperModule.IsNothingOrEmptyString(Me.EndColumn) Then Return True

        If ExcelHelperModule.GetColumnIndex(Me.StartColumn) > ExcelHelperModule.GetColumnIndex(Me.EndColumn) Then
            e.Description = MsgReader.GetString("E02010010")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares only when both separators are exactly one character after trimming. Example: ","
    ''' and "," fail, while "No Separator" is longer than one character and is never compared.
    ''' </summary>
    Public Function DecimalSep(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        If HelperModule.IsNothingOrEmptyString(Me.DecimalSeparator) Or HelperModule.IsNothingOrEmptyString(Me.ThousandSeparator) Then Return True

        If Me.DecimalSeparator.Trim.Length = 1 And Me.ThousandSeparator.Trim.Length = 1 Then
            If Me.DecimalSeparator.Trim = Me.ThousandSeparator.Trim Then
                e.Description = MsgReader.GetString("E02000070")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the property named in the ValidationArgs through CallByName on target, then requires
    ''' it to be at least TransactionStartingRow. Example: sample row 3 with a transaction start of
    ''' 5 fails. Non-numeric text makes Convert.ToInt32 throw instead of returning False.
    ''' </summary>
    Public Function SampleRow(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        Dim temp As String = CStr(CallByName(target, e.PropertyName, CallType.Get))
        If Not HelperModule.IsNothingOrEmptyString(temp) Then
            If Convert.ToInt32(temp) < Convert.ToInt32(Me.TransactionStartingRow) Then
                e.Description = MsgReader.GetString("E02000040")
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Same pattern as SampleRow, here requiring TransactionStartingRow to be at least HeaderAtRow;
    ''' equal values pass.
    ''' </summary>
    Public Function TransactionStartRow(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        Dim temp As String = CStr(CallByName(target, e.PropertyName, CallType.Get))
        If Not HelperModule.IsNothingOrEmptyString(temp) Then
            If Convert.ToInt32(temp) < Convert.ToInt32(Me.HeaderAtRow) Then
                e.Description = MsgReader.GetString("E02000160")
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Fails only in after-char mode with an empty value, and formats the message with the
    ''' property's friendly name.
    ''' </summary>
    Public Function AdviceChar(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim temp As String = CStr(CallByName(target, e.PropertyName, CallType.Get))

        If Me.IsAdviceRecordAfterChar And HelperModule.IsNothingOrEmptyString(temp) Then
            e.Description = String.Format(MsgReader.GetString("E02000270"), ValidationArgs.GetFriendlyPropertyName(e))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counterpart of AdviceChar for delimited mode and AdviceRecDelimiter.
    ''' </summary>
    Public Function AdviceDelimiter(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        Dim temp As String = CStr(CallByName(target, e.PropertyName, CallType.Get))

        If Me.IsAdviceRecordDelimited And HelperModule.IsNothingOrEmptyString(temp) Then
            e.Description = String.Format(MsgReader.GetString("E02000280"), ValidationArgs.GetFriendlyPropertyName(e))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fails when either collection is empty; the contents of the mappings are not examined here.
    ''' </summary>
    Public Function ValidateMapping(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        If Me.MapBankFields.Count = 0 Or Me.MapSourceFields.Count = 0 Then
            e.Description = MsgReader.GetString("E02000320")
            Return False
        Else
            Return True
        End If

    End Function

#End Region

End Class
