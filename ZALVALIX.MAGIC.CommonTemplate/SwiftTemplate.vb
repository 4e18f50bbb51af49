' Models a template that maps fields read from SWIFT-format text messages onto bank output fields.
' Each scalar setting is kept as a current value, an edit snapshot and a committed value,
' alongside collections for filters, mappings, translations, lookups, calculated fields and string
' manipulations. Source text is split into tag-numbered fields such as 32A-1 or 59-3 by three
' parallel parsers: GetSourceFields and PopulateSourceFields read the first message of a file, and
' ParseSourceFields reads each message that GenerateSourceData finds. PrepareForPreview builds a
' string DataTable, fills it, checks duplicate references, applies row filters, then rewrites
' dates and amounts in place. Templates persist as plain XML, or as two encrypted XML payloads
' wrapped in a MagicFileTemplate whose loading refreshes bank-field attributes from the master
' template.
Option Explicit On

Imports System.Xml.Serialization
Imports ZALVALIX.MAGIC.Common
Imports System.Text
Imports System.Threading
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Reflection
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' The Serializable mark covers binary formatting only; XML persistence goes through the overridden
''' ReadXml and WriteXml, which choose field by field what is stored.
''' </summary>
<Serializable()> Public Class SwiftTemplate
    Inherits BusinessBase
    Implements ICommonTemplate

#Region "Declaration"

    ''' <summary>
    ''' Shared reference to a SwiftTemplate instance, reassigned by the constructor and by each load
    ''' method, so readers see whichever of those ran last, including objects created while
    ''' deserializing. Every instance in the process shares this one slot.
    ''' </summary>
    <NonSerialized()> _
    Public Shared DataContainer As SwiftTemplate

    ''' <summary>
    ''' String-typed table of parsed source rows with one column per source field name.
    ''' PrepareForPreview rebuilds it on every call, and ApplyRowFilters replaces it with only the
    ''' rows that pass the filters. WriteXml does not store it.
    ''' </summary>
    <NonSerialized()> _
    Private _SourceData As DataTable
    ''' <summary>
    ''' View over _SourceData used by the filter and formatting steps. After PrepareForPreview
    ''' finishes it is an unfiltered view of the already filtered table, so its rows and the table
    ''' rows are the same set.
    ''' </summary>
    <NonSerialized()> _
    Private _FilteredSourceData As DataView

#Region "SwiftTemplate.xml"

    ''' <summary>
    ''' Each scalar setting is kept three times. cur is the live value the properties read and
    ''' write. old is the snapshot taken by BeginEdit and restored by CancelEdit. ori is the
    ''' committed value recorded by ApplyEdit. All three are persisted and cloned, so a saved
    ''' template keeps its pending edit state. Adding a setting means adding its three fields to
    ''' BeginEdit, CancelEdit, ApplyEdit, ReadXml, WriteXml and Clone.
    ''' </summary>
    Private _curIsDraft As Boolean
    Private _oldIsDraft As Boolean
    Private _oriIsDraft As Boolean
    Private _curOutputTemplateName As String
    Private _oldOutputTemplateName As String
    Private _oriOutputTemplateName As String
    Private _curSwiftTemplateName As String
    Private _oldSwiftTemplateName As String
    Private _oriSwiftTemplateName As String
    Private _curIsEnabled As Boolean
    Private _oldIsEnabled As Boolean
    Private _oriIsEnabled As Boolean

    Private _curSourceFileName As String
    Private _oldSourceFileName As String
    Private _oriSourceFileName As String
    Private _curSampleRow As String
    Private _oldSampleRow As String
    Private _oriSampleRow As String

    Private _curDateSeparator As String
    Private _oldDateSeparator As String
    Private _oriDateSeparator As String
    Private _curDateType As String
    Private _oldDateType As String
    Private _oriDateType As String
    Private _curIsZeroInDate As Boolean
    Private _oldIsZeroInDate As Boolean
    Private _oriIsZeroInDate As Boolean
    Private _curDecimalSeparator As String
    Private _oldDecimalSeparator As String
    Private _oriDecimalSeparator As String

    Private _curIsAmountInDollars As Boolean
    Private _oldIsAmountInDollars As Boolean
    Private _oriIsAmountInDollars As Boolean
    Private _curIsAmountInCents As Boolean
    Private _oldIsAmountInCents As Boolean
    Private _oriIsAmountInCents As Boolean

    Private _curDuplicateTxnRef1 As String
    Private _oldDuplicateTxnRef1 As String
    Private _oriDuplicateTxnRef1 As String
    Private _curDuplicateTxnRef2 As String
    Private _oldDuplicateTxnRef2 As String
    Private _oriDuplicateTxnRef2 As String
    Private _curDuplicateTxnRef3 As String
    Private _oldDuplicateTxnRef3 As String
    Private _oriDuplicateTxnRef3 As String

    Private _curIsAdviceRecordForEveryRow As Boolean
    Private _oldIsAdviceRecordForEveryRow As Boolean
    Private _oriIsAdviceRecordForEveryRow As Boolean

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
    ''' Row filters applied in PrepareForPreview. The collections here have no old or ori copies, so
    ''' BeginEdit and CancelEdit do not undo changes made to them.
    ''' </summary>
    Private _curFilters As New RowFilterCollection
    Private _curIsFilterConditionAND As Boolean
    Private _oldIsFilterConditionAND As Boolean
    Private _oriIsFilterConditionAND As Boolean
    Private _curIsFilterConditionOR As Boolean
    Private _oldIsFilterConditionOR As Boolean
    Private _oriIsFilterConditionOR As Boolean

    ''' <summary>
    ''' Source fields parsed from the SWIFT text and the bank output fields they map to; both must
    ''' be non-empty for ValidateMapping to pass. Clone shares these collection objects with the
    ''' source template instead of copying their items.
    ''' </summary>
    Private _curMapSourceFields As New MapSourceFieldCollection
    Private _curMapBankFields As New MapBankFieldCollection
    Private _curTranslatorSettings As New TranslatorSettingCollection
    Private _curEditableSettings As New EditableSettingCollection
    Private _curLookupSettings As New LookupSettingCollection
    Private _curCalculatedFields As New CalculatedFieldCollection
    Private _curStringManipulations As New StringManipulationCollection

    ''' <summary>
    ''' Audit values exposed read-only; none of the edit, clone or XML routines in this class touch
    ''' them.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As Date
    Private _curModifiedBy As String
    Private _curModifiedDate As Date
    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date

#End Region

    ''' <summary>
    ''' Resource manager over the common resources of the assembly holding ZALVALIXExceptionManager.
    ''' Messages are looked up by key, and several of them are format strings filled with a record
    ''' number and field names.
    ''' </summary>
    Shared MsgReader As Resources.ResourceManager = New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)



#End Region

#Region "Properties"

    ''' <summary>
    ''' Registers the validation rules before publishing the instance through DataContainer, so the
    ''' shared reference never points at an object without its rules. Every construction replaces
    ''' the shared reference, including those made by XmlSerializer while loading.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Initialize()
        SwiftTemplate.DataContainer = Me
    End Sub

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
    ''' The string settings share one pattern: the incoming value is trimmed and stored only when it
    ''' differs, and only then is a change notification raised, so assigning the same value twice
    ''' fires one event.
    ''' </summary>
    Public Property OutputTemplateName() As String Implements ICommonTemplate.OutputTemplateName
        Get
            Return _curOutputTemplateName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            ' VB string equality treats Nothing and empty text as equal, so changing a Nothing
            ' value to empty text stores nothing and raises no event.
            If Not _curOutputTemplateName = value Then
                _curOutputTemplateName = value
                OnPropertyChanged("OutputTemplateName")
            End If
        End Set
    End Property

    Public Property SwiftTemplateName() As String
        Get
            Return _curSwiftTemplateName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curSwiftTemplateName = value Then
                _curSwiftTemplateName = value
                OnPropertyChanged("SwiftTemplateName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Part of the interface but not kept: reads give empty text and writes are discarded.
    ''' </summary>
    Public Property DefinitionFile() As String Implements ICommonTemplate.DefinitionFile
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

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

    Public ReadOnly Property EditableBankFields As String()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Holds the first message of the source file as text. The trim in the setter strips the
    ''' trailing line break that RetrieveSampleRow's StringBuilder leaves.
    ''' </summary>
    Public Property SampleRow As String
        Get
            Return _curSampleRow
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If Not _curSampleRow = value Then
                _curSampleRow = value
                OnPropertyChanged("SampleRow")
            End If
        End Set
    End Property

    Public Property DateSeparator() As String Implements ICommonTemplate.DateSeparator
        Get
            Return "No Space"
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

    ''' <summary>
    ''' Exposed as IsZeroInDate but implements the interface member IsZerosInDate; the change event
    ''' uses the local name.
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

    ''' <summary>
    ''' Reads return empty text and writes are ignored, so ApplyRowFilters builds its parsing
    ''' culture with no group separator.
    ''' </summary>
    Public Property ThousandSeparator() As String Implements ICommonTemplate.ThousandSeparator
        Get
            Return ""
        End Get
        Set(ByVal value As String)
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

    ''' <summary>
    ''' Names a source column that, together with the other two reference settings, identifies a
    ''' transaction. ApplyReferenceFieldSetting rejects source data in which two rows share the same
    ''' values in every non-empty reference column.
    ''' </summary>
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

    ''' <summary>
    ''' Implements the interface member IsAdviceRecordAfterChar under a longer local name, which is
    ''' also the name used in the change event.
    ''' </summary>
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
    ''' A position kept as text rather than a number; it is only trimmed here, and nothing in this
    ''' class parses it.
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
    ''' The reference is read-only but the collection itself is mutable. PopulateSourceFields clears
    ''' it when the source fields are rebuilt, because filters name source columns.
    ''' </summary>
    Public ReadOnly Property Filters() As RowFilterCollection Implements ICommonTemplate.Filters
        Get
            Return _curFilters
        End Get
    End Property

    ''' <summary>
    ''' Chooses how ApplyRowFilters joins the filter conditions: AND when true, OR otherwise.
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

    ''' <summary>
    ''' Stored, edited and persisted alongside the AND flag, but ApplyRowFilters decides the join
    ''' from IsFilterConditionAND alone.
    ''' </summary>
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

    ''' <summary>
    ''' Source fields with their sample values. PrepareForPreview creates one DataTable column per
    ''' entry, and uses the values as the single preview row when no source file is given.
    ''' </summary>
    Public ReadOnly Property MapSourceFields() As MapSourceFieldCollection Implements ICommonTemplate.MapSourceFields
        Get
            Return _curMapSourceFields
        End Get
    End Property

    ''' <summary>
    ''' Output fields. RefreshBankFields overwrites their attributes from the master template after
    ''' loading, and GetBankFieldDateFormatForSourceField searches them for date formats.
    ''' </summary>
    Public ReadOnly Property MapBankFields() As MapBankFieldCollection Implements ICommonTemplate.MapBankFields
        Get
            Return _curMapBankFields
        End Get
    End Property

    Public ReadOnly Property TranslatorSettings As TranslatorSettingCollection Implements ICommonTemplate.TranslatorSettings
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

    Public ReadOnly Property CreatedDate() As Date
        Get
            Return _curCreatedDate
        End Get
    End Property

    Public ReadOnly Property ModifiedBy() As String
        Get
            Return _curModifiedBy
        End Get
    End Property

    Public ReadOnly Property ModifiedDate() As Date
        Get
            Return _curModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' Committed modifier values; unlike the other ori fields, ApplyEdit does not write them.
    ''' </summary>
    Public ReadOnly Property OriginalModifiedBy() As String
        Get
            Return _oriModifiedBy
        End Get
    End Property

    Public ReadOnly Property OriginalModifiedDate() As Date
        Get
            Return _oriModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' Sets the dirty flag directly without raising a change event. ApplyEdit clears the flag, and
    ''' a failed SaveToFile2 sets it.
    ''' </summary>
    Public Sub SetDirty(ByVal value As Boolean)
        _isDirty = value
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Commits the live scalar values as the ori values and clears the dirty flag; collection
    ''' contents and the audit fields are left as they are.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriOutputTemplateName = _curOutputTemplateName
        _oriSwiftTemplateName = _curSwiftTemplateName
        _oriIsEnabled = _curIsEnabled
        _oriIsDraft = _curIsDraft
        _oriSourceFileName = _curSourceFileName
        _oriSampleRow = _curSampleRow
        _oriDateSeparator = _curDateSeparator
        _oriDateType = _curDateType
        _oriIsZeroInDate = _curIsZeroInDate
        _oriDecimalSeparator = _curDecimalSeparator
        _oriIsAmountInDollars = _curIsAmountInDollars
        _oriIsAmountInCents = _curIsAmountInCents
        _oriDuplicateTxnRef1 = _curDuplicateTxnRef1
        _oriDuplicateTxnRef2 = _curDuplicateTxnRef2
        _oriDuplicateTxnRef3 = _curDuplicateTxnRef3
        _oriIsAdviceRecordForEveryRow = _curIsAdviceRecordForEveryRow
        _oriIsAdviceRecordAfterCharacter = _curIsAdviceRecordAfterCharacter
        _oriIsAdviceRecordDelimited = _curIsAdviceRecordDelimited
        _oriAdviceRecordCharPos = _curAdviceRecordCharPos
        _oriAdviceRecordDelimiter = _curAdviceRecordDelimiter
        _oriIsFilterConditionAND = _curIsFilterConditionAND
        _oriIsFilterConditionOR = _curIsFilterConditionOR

        ' Cleared only after every value is copied, so once the template reports clean, ori
        ' matches cur for each scalar setting.
        _isDirty = False
    End Sub

    ''' <summary>
    ''' Snapshots each live scalar setting into its old field so CancelEdit can put it back. A
    ''' second call overwrites the earlier snapshot, so edits do not nest.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldOutputTemplateName = _curOutputTemplateName
        _oldSwiftTemplateName = _curSwiftTemplateName
        _oldIsEnabled = _curIsEnabled
        _oldIsDraft = _curIsDraft
        _oldSourceFileName = _curSourceFileName
        _oldSampleRow = _curSampleRow
        _oldDateSeparator = _curDateSeparator
        _oldDateType = _curDateType
        _oldIsZeroInDate = _curIsZeroInDate
        _oldDecimalSeparator = _curDecimalSeparator
        _oldIsAmountInDollars = _curIsAmountInDollars
        _oldIsAmountInCents = _curIsAmountInCents
        _oldDuplicateTxnRef1 = _curDuplicateTxnRef1
        _oldDuplicateTxnRef2 = _curDuplicateTxnRef2
        _oldDuplicateTxnRef3 = _curDuplicateTxnRef3
        _oldIsAdviceRecordForEveryRow = _curIsAdviceRecordForEveryRow
        _oldIsAdviceRecordAfterCharacter = _curIsAdviceRecordAfterCharacter
        _oldIsAdviceRecordDelimited = _curIsAdviceRecordDelimited
        _oldAdviceRecordCharPos = _curAdviceRecordCharPos
        _oldAdviceRecordDelimiter = _curAdviceRecordDelimiter
        _oldIsFilterConditionAND = _curIsFilterConditionAND
        _oldIsFilterConditionOR = _curIsFilterConditionOR

    End Sub

    ''' <summary>
    ''' Restores the scalar settings from the BeginEdit snapshot by writing the fields directly. No
    ''' change notifications fire and the dirty flag keeps its value, so bound views do not learn of
    ''' the restore from this method. Without a prior BeginEdit it restores whatever old values were
    ''' loaded or left from earlier.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curOutputTemplateName = _oldOutputTemplateName
        _curSwiftTemplateName = _oldSwiftTemplateName
        _curIsEnabled = _oldIsEnabled
        _curIsDraft = _oldIsDraft
        _curSourceFileName = _oldSourceFileName
        _curSampleRow = _oldSampleRow
        _curDateSeparator = _oldDateSeparator
        _curDateType = _oldDateType
        _curIsZeroInDate = _oldIsZeroInDate
        _curDecimalSeparator = _oldDecimalSeparator
        _curIsAmountInDollars = _oldIsAmountInDollars
        _curIsAmountInCents = _oldIsAmountInCents
        _curDuplicateTxnRef1 = _oldDuplicateTxnRef1
        _curDuplicateTxnRef2 = _oldDuplicateTxnRef2
        _curDuplicateTxnRef3 = _oldDuplicateTxnRef3
        _curIsAdviceRecordForEveryRow = _oldIsAdviceRecordForEveryRow
        _curIsAdviceRecordAfterCharacter = _oldIsAdviceRecordAfterCharacter
        _curIsAdviceRecordDelimited = _oldIsAdviceRecordDelimited
        _curAdviceRecordCharPos = _oldAdviceRecordCharPos
        _curAdviceRecordDelimiter = _oldAdviceRecordDelimiter
        _curIsFilterConditionAND = _oldIsFilterConditionAND
        _curIsFilterConditionOR = _oldIsFilterConditionOR


    End Sub

    ''' <summary>
    ''' Reads the template back in exactly the order WriteXml produced it: base data, the scalar
    ''' triples, the filter collection between the advice settings and the filter flags, then the
    ''' seven collections. Reordering either method without the other breaks loading of every saved
    ''' template.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Try
            ' The base class reads its own part first, so the element sequence below starts after
            ' it.
            MyBase.ReadXml(reader)

            _curOutputTemplateName = ReadXMLElement(reader, "_curOutputTemplateName")
            _oldOutputTemplateName = ReadXMLElement(reader, "_oldOutputTemplateName")
            _oriOutputTemplateName = ReadXMLElement(reader, "_oriOutputTemplateName")
            _curSwiftTemplateName = ReadXMLElement(reader, "_curSwiftTemplateName")
            _oldSwiftTemplateName = ReadXMLElement(reader, "_oldSwiftTemplateName")
            _oriSwiftTemplateName = ReadXMLElement(reader, "_oriSwiftTemplateName")
            ' Boolean fields receive the element value through implicit conversion; text that does
            ' not convert raises an exception handled below.
            _curIsEnabled = ReadXMLElement(reader, "_curIsEnabled")
            _oldIsEnabled = ReadXMLElement(reader, "_oldIsEnabled")
            _oriIsEnabled = ReadXMLElement(reader, "_oriIsEnabled")
            _curIsDraft = ReadXMLElement(reader, "_curIsDraft")
            _oldIsDraft = ReadXMLElement(reader, "_oldIsDraft")
            _oriIsDraft = ReadXMLElement(reader, "_oriIsDraft")

            _curSourceFileName = ReadXMLElement(reader, "_curSourceFileName")
            _oldSourceFileName = ReadXMLElement(reader, "_oldSourceFileName")
            _oriSourceFileName = ReadXMLElement(reader, "_oriSourceFileName")
            _curSampleRow = ReadXMLElement(reader, "_curSampleRow")
            _oldSampleRow = ReadXMLElement(reader, "_oldSampleRow")
            _oriSampleRow = ReadXMLElement(reader, "_oriSampleRow")

            _curDateSeparator = ReadXMLElement(reader, "_curDateSeparator")
            _oldDateSeparator = ReadXMLElement(reader, "_oldDateSeparator")
            _oriDateSeparator = ReadXMLElement(reader, "_oriDateSeparator")
            _curDateType = ReadXMLElement(reader, "_curDateType")
            _oldDateType = ReadXMLElement(reader, "_oldDateType")
            _oriDateType = ReadXMLElement(reader, "_oriDateType")
            _curIsZeroInDate = ReadXMLElement(reader, "_curIsZeroInDate")
            _oldIsZeroInDate = ReadXMLElement(reader, "_oldIsZeroInDate")
            _oriIsZeroInDate = ReadXMLElement(reader, "_oriIsZeroInDate")
            _curDecimalSeparator = ReadXMLElement(reader, "_curDecimalSeparator")
            _oldDecimalSeparator = ReadXMLElement(reader, "_oldDecimalSeparator")
            _oriDecimalSeparator = ReadXMLElement(reader, "_oriDecimalSeparator")

            _curIsAmountInDollars = ReadXMLElement(reader, "_curIsAmountInDollars")
            _oldIsAmountInDollars = ReadXMLElement(reader, "_oldIsAmountInDollars")
            _oriIsAmountInDollars = ReadXMLElement(reader, "_oriIsAmountInDollars")
            _curIsAmountInCents = ReadXMLElement(reader, "_curIsAmountInCents")
            _oldIsAmountInCents = ReadXMLElement(reader, "_oldIsAmountInCents")
            _oriIsAmountInCents = ReadXMLElement(reader, "_oriIsAmountInCents")

            _curDuplicateTxnRef1 = ReadXMLElement(reader, "_curDuplicateTxnRef1")
            _oldDuplicateTxnRef1 = ReadXMLElement(reader, "_oldDuplicateTxnRef1")
            _oriDuplicateTxnRef1 = ReadXMLElement(reader, "_oriDuplicateTxnRef1")
            _curDuplicateTxnRef2 = ReadXMLElement(reader, "_curDuplicateTxnRef2")
            _oldDuplicateTxnRef2 = ReadXMLElement(reader, "_oldDuplicateTxnRef2")
            _oriDuplicateTxnRef2 = ReadXMLElement(reader, "_oriDuplicateTxnRef2")
            _curDuplicateTxnRef3 = ReadXMLElement(reader, "_curDuplicateTxnRef3")
            _oldDuplicateTxnRef3 = ReadXMLElement(reader, "_oldDuplicateTxnRef3")
            _oriDuplicateTxnRef3 = ReadXMLElement(reader, "_oriDuplicateTxnRef3")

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

            ' The filter collection reads its own block from the same reader, which must be
            ' positioned where WriteXml wrote that block.
            _curFilters.ReadXml(reader)
            _curIsFilterConditionAND = ReadXMLElement(reader, "_curIsFilterConditionAND")
            _oldIsFilterConditionAND = ReadXMLElement(reader, "_oldIsFilterConditionAND")
            _oriIsFilterConditionAND = ReadXMLElement(reader, "_oriIsFilterConditionAND")
            _curIsFilterConditionOR = ReadXMLElement(reader, "_curIsFilterConditionOR")
            _oldIsFilterConditionOR = ReadXMLElement(reader, "_oldIsFilterConditionOR")
            _oriIsFilterConditionOR = ReadXMLElement(reader, "_oriIsFilterConditionOR")

            ' The collections follow in the fixed order source fields, bank fields, translator,
            ' editable, lookup, calculated fields, string manipulations, matching WriteXml.
            _curMapSourceFields.ReadXml(reader)
            _curMapBankFields.ReadXml(reader)
            _curTranslatorSettings.ReadXml(reader)
            _curEditableSettings.ReadXml(reader)
            _curLookupSettings.ReadXml(reader)
            _curCalculatedFields.ReadXml(reader)
            _curStringManipulations.ReadXml(reader)

            ' Consumes the closing tag of the element being read, leaving the reader after this
            ' template for the serializer.
            reader.ReadEndElement()

        Catch ex As Exception
            ' Any failure is shown in a message box and then rethrown, so a partly read template
            ' is not taken as loaded.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes the base data first, then every cur/old/ori triple, then the collections. ReadXml
    ''' depends on this exact order; the audit fields and the source data are not written.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        MyBase.WriteXml(writer)

        WriteXmlElement(writer, "_curOutputTemplateName", _curOutputTemplateName)
        WriteXmlElement(writer, "_oldOutputTemplateName", _oldOutputTemplateName)
        WriteXmlElement(writer, "_oriOutputTemplateName", _oriOutputTemplateName)
        WriteXmlElement(writer, "_curSwiftTemplateName", _curSwiftTemplateName)
        WriteXmlElement(writer, "_oldSwiftTemplateName", _oldSwiftTemplateName)
        WriteXmlElement(writer, "_oriSwiftTemplateName", _oriSwiftTemplateName)
        WriteXmlElement(writer, "_curIsEnabled", _curIsEnabled)
        WriteXmlElement(writer, "_oldIsEnabled", _oldIsEnabled)
        WriteXmlElement(writer, "_oriIsEnabled", _oriIsEnabled)
        WriteXmlElement(writer, "_curIsDraft", _curIsDraft)
        WriteXmlElement(writer, "_oldIsDraft", _oldIsDraft)
        WriteXmlElement(writer, "_oriIsDraft", _oriIsDraft)

        WriteXmlElement(writer, "_curSourceFileName", _curSourceFileName)
        WriteXmlElement(writer, "_oldSourceFileName", _oldSourceFileName)
        WriteXmlElement(writer, "_oriSourceFileName", _oriSourceFileName)
        WriteXmlElement(writer, "_curSampleRow", _curSampleRow)
        WriteXmlElement(writer, "_oldSampleRow", _oldSampleRow)
        WriteXmlElement(writer, "_oriSampleRow", _oriSampleRow)

        WriteXmlElement(writer, "_curDateSeparator", _curDateSeparator)
        WriteXmlElement(writer, "_oldDateSeparator", _oldDateSeparator)
        WriteXmlElement(writer, "_oriDateSeparator", _oriDateSeparator)
        WriteXmlElement(writer, "_curDateType", _curDateType)
        WriteXmlElement(writer, "_oldDateType", _oldDateType)
        WriteXmlElement(writer, "_oriDateType", _oriDateType)
        WriteXmlElement(writer, "_curIsZeroInDate", _curIsZeroInDate)
        WriteXmlElement(writer, "_oldIsZeroInDate", _oldIsZeroInDate)
        WriteXmlElement(writer, "_oriIsZeroInDate", _oriIsZeroInDate)
        WriteXmlElement(writer, "_curDecimalSeparator", _curDecimalSeparator)
        WriteXmlElement(writer, "_oldDecimalSeparator", _oldDecimalSeparator)
        WriteXmlElement(writer, "_oriDecimalSeparator", _oriDecimalSeparator)

        WriteXmlElement(writer, "_curIsAmountInDollars", _curIsAmountInDollars)
        WriteXmlElement(writer, "_oldIsAmountInDollars", _oldIsAmountInDollars)
        WriteXmlElement(writer, "_oriIsAmountInDollars", _oriIsAmountInDollars)
        WriteXmlElement(writer, "_curIsAmountInCents", _curIsAmountInCents)
        WriteXmlElement(writer, "_oldIsAmountInCents", _oldIsAmountInCents)
        WriteXmlElement(writer, "_oriIsAmountInCents", _oriIsAmountInCents)

        WriteXmlElement(writer, "_curDuplicateTxnRef1", _curDuplicateTxnRef1)
        WriteXmlElement(writer, "_oldDuplicateTxnRef1", _oldDuplicateTxnRef1)
        WriteXmlElement(writer, "_oriDuplicateTxnRef1", _oriDuplicateTxnRef1)
        WriteXmlElement(writer, "_curDuplicateTxnRef2", _curDuplicateTxnRef2)
        WriteXmlElement(writer, "_oldDuplicateTxnRef2", _oldDuplicateTxnRef2)
        WriteXmlElement(writer, "_oriDuplicateTxnRef2", _oriDuplicateTxnRef2)
        WriteXmlElement(writer, "_curDuplicateTxnRef3", _curDuplicateTxnRef3)
        WriteXmlElement(writer, "_oldDuplicateTxnRef3", _oldDuplicateTxnRef3)
        WriteXmlElement(writer, "_oriDuplicateTxnRef3", _oriDuplicateTxnRef3)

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

        ' Placed between the advice settings and the filter flags; ReadXml reads it at the same
        ' point.
        _curFilters.WriteXml(writer)
        WriteXmlElement(writer, "_curIsFilterConditionAND", _curIsFilterConditionAND)
        WriteXmlElement(writer, "_oldIsFilterConditionAND", _oldIsFilterConditionAND)
        WriteXmlElement(writer, "_oriIsFilterConditionAND", _oriIsFilterConditionAND)
        WriteXmlElement(writer, "_curIsFilterConditionOR", _curIsFilterConditionOR)
        WriteXmlElement(writer, "_oldIsFilterConditionOR", _oldIsFilterConditionOR)
        WriteXmlElement(writer, "_oriIsFilterConditionOR", _oriIsFilterConditionOR)


        _curMapSourceFields.WriteXml(writer)
        _curMapBankFields.WriteXml(writer)
        _curTranslatorSettings.WriteXml(writer)
        _curEditableSettings.WriteXml(writer)
        _curLookupSettings.WriteXml(writer)
        _curCalculatedFields.WriteXml(writer)
        _curStringManipulations.WriteXml(writer)
    End Sub

    ''' <summary>
    ''' Writes the template as plain XML through XmlSerializer, truncating any existing file, and
    ''' refuses child objects by throwing.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)
        If IsChild Then
            Throw New Exception("Unable to save child object")
        End If
        ' The stream is closed in the Finally block so a serialization error still releases the
        ' file, although the file may then be left truncated or partly written.
        Dim xs As XmlSerializer = New XmlSerializer(GetType(SwiftTemplate))
        Dim ws As FileStream = _
            File.Open(filename, FileMode.Create)

        Try
            xs.Serialize(ws, Me)
        Finally
            ws.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads plain XML written by SaveToFile into this object. A separate instance is deserialized,
    ''' its fields are copied in by Clone, and validation runs on the result.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)
        If IsChild Then
            Throw New Exception("Unable to load child object")
        End If
        Dim objTemplate As SwiftTemplate

        Dim xs As XmlSerializer = New XmlSerializer(GetType(SwiftTemplate))
        Dim ws As FileStream = _
            File.Open(filename, FileMode.Open)


        Try
            objTemplate = CType(xs.Deserialize(ws), SwiftTemplate)
        Finally
            ws.Close()
        End Try
        ' Clone copies field values but shares the collection objects, so this object and the
        ' deserialized one hold the same collections afterwards.
        Clone(objTemplate)
        Validate()
        ' The shared container is set to the deserialized instance, which after Clone holds the
        ' same values and collections as this object.
        SwiftTemplate.DataContainer = objTemplate
    End Sub

    ''' <summary>
    ''' Copies every scalar triple from another SwiftTemplate after the base class copies its own
    ''' part; the cast throws unless the argument is a SwiftTemplate. Collection fields are assigned
    ''' by reference, so a change to a collection of either object shows in both.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        MyBase.Clone(obj)
        Dim srcTemplate As SwiftTemplate = CType(obj, SwiftTemplate)
        _curOutputTemplateName = srcTemplate._curOutputTemplateName
        _oldOutputTemplateName = srcTemplate._oldOutputTemplateName
        _oriOutputTemplateName = srcTemplate._oriOutputTemplateName
        _curSwiftTemplateName = srcTemplate._curSwiftTemplateName
        _oldSwiftTemplateName = srcTemplate._oldSwiftTemplateName
        _oriSwiftTemplateName = srcTemplate._oriSwiftTemplateName
        _curIsEnabled = srcTemplate._curIsEnabled
        _oldIsEnabled = srcTemplate._oldIsEnabled
        _oriIsEnabled = srcTemplate._oriIsEnabled
        _curIsDraft = srcTemplate._curIsDraft
        _oldIsDraft = srcTemplate._oldIsDraft
        _oriIsDraft = srcTemplate._oriIsDraft

        _curSourceFileName = srcTemplate._curSourceFileName
        _oldSourceFileName = srcTemplate._oldSourceFileName
        _oriSourceFileName = srcTemplate._oriSourceFileName
        _curSampleRow = srcTemplate._curSampleRow
        _oldSampleRow = srcTemplate._oldSampleRow
        _oriSampleRow = srcTemplate._oriSampleRow

        _curDateSeparator = srcTemplate._curDateSeparator
        _oldDateSeparator = srcTemplate._oldDateSeparator
        _oriDateSeparator = srcTemplate._oriDateSeparator
        _curDateType = srcTemplate._curDateType
        _oldDateType = srcTemplate._oldDateType
        _oriDateType = srcTemplate._oriDateType
        _curIsZeroInDate = srcTemplate._curIsZeroInDate
        _oldIsZeroInDate = srcTemplate._oldIsZeroInDate
        _oriIsZeroInDate = srcTemplate._oriIsZeroInDate
        _curDecimalSeparator = srcTemplate._curDecimalSeparator
        _oldDecimalSeparator = srcTemplate._oldDecimalSeparator
        _oriDecimalSeparator = srcTemplate._oriDecimalSeparator

        _curIsAmountInDollars = srcTemplate._curIsAmountInDollars
        _oldIsAmountInDollars = srcTemplate._oldIsAmountInDollars
        _oriIsAmountInDollars = srcTemplate._oriIsAmountInDollars
        _curIsAmountInCents = srcTemplate._curIsAmountInCents
        _oldIsAmountInCents = srcTemplate._oldIsAmountInCents
        _oriIsAmountInCents = srcTemplate._oriIsAmountInCents

        _curDuplicateTxnRef1 = srcTemplate._curDuplicateTxnRef1
        _oldDuplicateTxnRef1 = srcTemplate._oldDuplicateTxnRef1
        _oriDuplicateTxnRef1 = srcTemplate._oriDuplicateTxnRef1
        _curDuplicateTxnRef2 = srcTemplate._curDuplicateTxnRef2
        _oldDuplicateTxnRef2 = srcTemplate._oldDuplicateTxnRef2
        _oriDuplicateTxnRef2 = srcTemplate._oriDuplicateTxnRef2
        _curDuplicateTxnRef3 = srcTemplate._curDuplicateTxnRef3
        _oldDuplicateTxnRef3 = srcTemplate._oldDuplicateTxnRef3
        _oriDuplicateTxnRef3 = srcTemplate._oriDuplicateTxnRef3

        _curIsAdviceRecordForEveryRow = srcTemplate._curIsAdviceRecordForEveryRow
        _oldIsAdviceRecordForEveryRow = srcTemplate._oldIsAdviceRecordForEveryRow
        _oriIsAdviceRecordForEveryRow = srcTemplate._oriIsAdviceRecordForEveryRow
        _curIsAdviceRecordAfterCharacter = srcTemplate._curIsAdviceRecordAfterCharacter
        _oldIsAdviceRecordAfterCharacter = srcTemplate._oldIsAdviceRecordAfterCharacter
        _oriIsAdviceRecordAfterCharacter = srcTemplate._oriIsAdviceRecordAfterCharacter
        _curIsAdviceRecordDelimited = srcTemplate._curIsAdviceRecordDelimited
        _oldIsAdviceRecordDelimited = srcTemplate._oldIsAdviceRecordDelimited
        _oriIsAdviceRecordDelimited = srcTemplate._oriIsAdviceRecordDelimited
        _curAdviceRecordCharPos = srcTemplate._curAdviceRecordCharPos
        _oldAdviceRecordCharPos = srcTemplate._oldAdviceRecordCharPos
        _oriAdviceRecordCharPos = srcTemplate._oriAdviceRecordCharPos
        _curAdviceRecordDelimiter = srcTemplate._curAdviceRecordDelimiter
        _oldAdviceRecordDelimiter = srcTemplate._oldAdviceRecordDelimiter
        _oriAdviceRecordDelimiter = srcTemplate._oriAdviceRecordDelimiter

        ' Reference assignment, not a copy: the filter collection object is now shared with the
        ' source template.
        _curFilters = srcTemplate._curFilters
        _curIsFilterConditionAND = srcTemplate._curIsFilterConditionAND
        _oldIsFilterConditionAND = srcTemplate._oldIsFilterConditionAND
        _oriIsFilterConditionAND = srcTemplate._oriIsFilterConditionAND
        _curIsFilterConditionOR = srcTemplate._curIsFilterConditionOR
        _oldIsFilterConditionOR = srcTemplate._oldIsFilterConditionOR
        _oriIsFilterConditionOR = srcTemplate._oriIsFilterConditionOR
        _curMapSourceFields = srcTemplate._curMapSourceFields
        _curMapBankFields = srcTemplate._curMapBankFields
        _curTranslatorSettings = srcTemplate._curTranslatorSettings
        _curEditableSettings = srcTemplate._curEditableSettings
        _curLookupSettings = srcTemplate._curLookupSettings
        _curCalculatedFields = srcTemplate._curCalculatedFields
        _curStringManipulations = srcTemplate._curStringManipulations

    End Sub

    ''' <summary>
    ''' Runs the template's own rules first, then asks every item in each collection to validate
    ''' itself, in the same collection order IsValid checks.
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
    ''' Returns False at the first failure, checking the template rules before any collection item.
    ''' An empty collection adds no failure here, though ValidateMapping fails when the source or
    ''' bank field list is empty.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
        Get

            If Not MyBase.ValidationEngine.IsValid Then

                Return False

            End If

            For Each item As RowFilter In _curFilters
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As MapSourceField In _curMapSourceFields
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As MapBankField In _curMapBankFields
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As TranslatorSetting In _curTranslatorSettings
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As EditableSetting In _curEditableSettings
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As LookupSetting In _curLookupSettings
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As CalculatedField In _curCalculatedFields
                If Not item.IsValid Then
                    Return False
                End If
            Next

            For Each item As StringManipulation In _curStringManipulations
                If Not item.IsValid Then
                    Return False
                End If
            Next

            Return True

        End Get
    End Property

    ''' <summary>
    ''' Saves the template in the wrapped format LoadFromFile2 reads. The full template and a short
    ''' list entry are each serialized to XML, encrypted with HelperModule.AESEncrypt and stored as
    ''' DetailValue and ListValue of a MagicFileTemplate, which is then serialized to the file. Any
    ''' failure leaves the template marked dirty and rethrows.
    ''' </summary>
    Public Sub SaveToFile2(ByVal Filename As String, Optional ByVal filetobedeleted As String = "")

        ' Marks the template dirty before refusing, so a caller checking the flag after the
        ' exception still sees unsaved changes.
        If IsChild Then
            _isDirty = True
            Throw New Exception("Unable to save child object")
        End If

        Try


            ' The list entry holds only the two names, the source file and the two flags, far less
            ' than the full template.
            Dim objSwiftTemplateList As New SwiftTemplateList()
            Dim fsTemplateFile As FileStream

            'Define Serialize here
            Dim objTemplateXMLSerializer As New XmlSerializer(GetType(SwiftTemplate))
            Dim objTemplateListXMLSerializer As New XmlSerializer(GetType(SwiftTemplateList))
            Dim objFileTemplateXMLSerializer As New XmlSerializer(GetType(MagicFileTemplate))

            Dim objMemStream As New MemoryStream


            'Start Write SwiftTemplateList into MemoryStream
            With objSwiftTemplateList
                .SwiftTemplate = Me.SwiftTemplateName
                .OutputTemplate = Me.OutputTemplateName
                .SourceFile = Me.SourceFileName
                .IsEnabled = Me.IsEnabled
                .IsDraft = Me.IsDraft
            End With

            'Start Write SwiftTemplate into MemoryStream
            objTemplateXMLSerializer.Serialize(objMemStream, Me)
            Dim objFileTpl As New MagicFileTemplate()
            ' The serialized bytes are decoded as UTF-8 text before encryption; LoadFromFile2
            ' reverses this by decrypting and encoding the text back to UTF-8 bytes.
            objFileTpl.DetailValue = HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(objMemStream.ToArray))
            objMemStream.Close()
            ' A fresh stream is needed for the list entry because the previous one has been
            ' closed.
            objMemStream = New MemoryStream

            objTemplateListXMLSerializer.Serialize(objMemStream, objSwiftTemplateList)
            objFileTpl.ListValue = HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(objMemStream.ToArray))
            objMemStream.Close()

            'Delete file if exists
            If filetobedeleted.Trim().Length > 0 Then
                ' Runs once the content is ready, just before the new file is opened.
                If File.Exists(filetobedeleted) Then
                    ' When the old and new names are the same, the file is deleted here and then
                    ' recreated by the open below.
                    File.Delete(filetobedeleted)
                End If

            End If

            'Create new file
            fsTemplateFile = File.Open(Filename, FileMode.Create)

            'Start Write MemoryStream to File
            Try
                ' The file holds only the outer MagicFileTemplate element with the two encrypted
                ' strings.
                objFileTemplateXMLSerializer.Serialize(fsTemplateFile, objFileTpl)
            Finally
                fsTemplateFile.Close()
            End Try

        Catch ex As Exception
            ' The flag is set on any failure before the exception is rethrown, including errors
            ' from the delete or the file open.
            _isDirty = True
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads a file written by SaveToFile2. The DetailValue text is decrypted, turned back into
    ''' UTF-8 bytes and deserialized into a new template. That template becomes the shared container
    ''' before its bank fields are refreshed from the master template. ListValue is not read.
    ''' </summary>
    Public Shared Function LoadFromFile2(ByVal filename As String) As SwiftTemplate
        Dim objTemplateXMLSerializer As New XmlSerializer(GetType(SwiftTemplate))
        Dim strBase64SerializedString As String
        Dim objDoc As XPath.XPathDocument
        Dim objNav As XPath.XPathNavigator
        Dim objIterator As XPath.XPathNodeIterator

        objDoc = New XPath.XPathDocument(filename)
        objNav = objDoc.CreateNavigator()
        ' Only the first DetailValue under the root MagicFileTemplate element is used.
        objIterator = objNav.Select("/MagicFileTemplate/DetailValue")
        ' Constructing this instance replaces DataContainer at once; the deserialized object below
        ' replaces this one before anything is returned.
        Dim objTpl As New SwiftTemplate
        objIterator.MoveNext()
        strBase64SerializedString = objIterator.Current.Value

        ' Decrypts the stored text, encodes it back as UTF-8 and reads from the start of the
        ' stream.
        Dim ms As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(ZALVALIX.MAGIC.Common.HelperModule.AESDecrypt(strBase64SerializedString)))
        ms.Position = 0
        Dim xmlSettings As New XmlReaderSettings
        xmlSettings.IgnoreWhitespace = False
        Dim tplXMLReader As XmlReader = XmlReader.Create(ms, xmlSettings)
        objTpl = CType(objTemplateXMLSerializer.Deserialize(tplXMLReader), SwiftTemplate)
        ms.Close()
        tplXMLReader.Close()
        ' Assigned after deserialization because every construction during loading also writes the
        ' shared reference; assigning here leaves the returned template as the container.
        SwiftTemplate.DataContainer = objTpl
        RefreshBankFields(objTpl)

        Return objTpl
    End Function

    ''' <summary>
    ''' Re-applies master template attributes to every mapped bank field whose name matches a master
    ''' field: defaults, lengths, mandatory flags, separators, header, detail and trailer placement,
    ''' and sample values. A template whose output name is neither a fixed nor a non-fixed master is
    ''' left untouched. Bank fields with no matching master field keep their saved attributes.
    ''' </summary>
    Private Shared Sub RefreshBankFields(ByVal objtemplate As ICommonTemplate)
        Dim objHelper As New MasterTemplateSharedFunction

        ' The master file path is the master view folder combined with the output template name,
        ' followed by the master file extension.
        If MasterTemplateSharedFunction.IsFixedMasterTemplate(objtemplate.OutputTemplateName) Then
            Dim objMasterTemplate As New MasterTemplateFixed

            objMasterTemplate = objMasterTemplate.LoadFromFile2(String.Format("{0}{1}", IO.Path.Combine(objHelper.MasterTemplateViewFolder, objtemplate.OutputTemplateName), objHelper.MasterTemplateFileExtension))

            'Add Consolidate Field if missing
            Dim objMapBankFieldTemp As MapBankField

            ' A template with exactly one bank field fewer than the master gets a Consolidate
            ' Field appended; for example, 39 mapped fields against 40 master details becomes 40.
            ' Any other difference in count adds nothing.
            If (objtemplate.MapBankFields.Count = (objMasterTemplate.MasterTemplateFixedDetailCollection.Count - 1)) Then
                objMapBankFieldTemp = New MapBankField
                objMapBankFieldTemp.BankField = "Consolidate Field"
                objMapBankFieldTemp.DataLength = 255
                objMapBankFieldTemp.DataType = "Text"

                ' The placement value depends on the master's output format: VPS sets Detail to
                ' Advice, and any other format sets it to Yes.
                Select Case objMasterTemplate.OutputFormat
                    Case "VPS"
                        objMapBankFieldTemp.Detail = "Advice"
                    Case Else
                        objMapBankFieldTemp.Detail = "Yes"
                End Select

                objtemplate.MapBankFields.Add(objMapBankFieldTemp)
            End If

            ' The nested scan compares every master field with every bank field by exact name, so
            ' its cost grows with the product of both counts. When several bank fields share a
            ' name, each of them is updated.
            For Each objMasterTemplateFixedDetail As MasterTemplateFixedDetail In objMasterTemplate.MasterTemplateFixedDetailCollection

                For Each objMapBankSP As MapBankField In objtemplate.MapBankFields
                    If objMapBankSP.BankField = objMasterTemplateFixedDetail.FieldName Then
                        objMapBankSP.DefaultValue = objMasterTemplateFixedDetail.DefaultValue
                        objMapBankSP.DataLength = objMasterTemplateFixedDetail.DataLength
                        objMapBankSP.Mandatory = objMasterTemplateFixedDetail.Mandatory
                        objMapBankSP.MapSeparator = objMasterTemplateFixedDetail.MapSeparator
                        objMapBankSP.IncludeDecimal = objMasterTemplateFixedDetail.IncludeDecimal
                        objMapBankSP.DecimalSeparator = objMasterTemplateFixedDetail.DecimalSeparator
                        objMapBankSP.Header = objMasterTemplateFixedDetail.Header
                        objMapBankSP.Detail = objMasterTemplateFixedDetail.Detail
                        objMapBankSP.Trailer = objMasterTemplateFixedDetail.Trailer
                        ' An empty or missing master sample is stored as empty text rather than
                        ' Nothing.
                        If HelperModule.IsNothingOrEmptyString(objMasterTemplateFixedDetail.DataSample) Then
                            objMapBankSP.BankSampleValue = ""
                        Else
                            objMapBankSP.BankSampleValue = objMasterTemplateFixedDetail.DataSample
                        End If
                    End If
                Next

            Next


        ElseIf MasterTemplateSharedFunction.IsNonFixedMasterTemplate(objtemplate.OutputTemplateName) Then
            ' Non-fixed masters copy the same attributes except the two decimal settings, and this
            ' branch adds no Consolidate Field.
            Dim objMasterTemplate As New MasterTemplateNonFixed

            objMasterTemplate = objMasterTemplate.LoadFromFile2(String.Format("{0}{1}", IO.Path.Combine(objHelper.MasterTemplateViewFolder, objtemplate.OutputTemplateName), objHelper.MasterTemplateFileExtension))
            For Each objMasterTemplateNonFixedDetail As MasterTemplateNonFixedDetail In objMasterTemplate.MasterTemplateNonFixedDetailCollection

                For Each objMapBankSP As MapBankField In objtemplate.MapBankFields
                    If objMapBankSP.BankField = objMasterTemplateNonFixedDetail.FieldName Then
                        objMapBankSP.DefaultValue = objMasterTemplateNonFixedDetail.DefaultValue
                        objMapBankSP.DataLength = objMasterTemplateNonFixedDetail.DataLength
                        objMapBankSP.Mandatory = objMasterTemplateNonFixedDetail.Mandatory
                        objMapBankSP.MapSeparator = objMasterTemplateNonFixedDetail.MapSeparator
                        objMapBankSP.Header = objMasterTemplateNonFixedDetail.Header
                        objMapBankSP.Detail = objMasterTemplateNonFixedDetail.Detail
                        objMapBankSP.Trailer = objMasterTemplateNonFixedDetail.Trailer
                        If HelperModule.IsNothingOrEmptyString(objMasterTemplateNonFixedDetail.DataSample) Then
                            objMapBankSP.BankSampleValue = ""
                        Else
                            objMapBankSP.BankSampleValue = objMasterTemplateNonFixedDetail.DataSample
                        End If
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Loads a file written by SaveToFile2 and reshapes its bank field list. Temp3 is replaced with
    ''' Local Currency, a Consolidate Field is appended if absent, blank Add fields are inserted in
    ''' two ranges, and some sequences are renumbered before RefreshMigratedMasterFields runs. The
    ''' current instance supplies no data; the result is a separate template.
    ''' </summary>
    Public Function LoadForMigrationSWIFT(ByVal filename As String) As SwiftTemplate
        Dim objTemplateXMLSerializer As New XmlSerializer(GetType(SwiftTemplate))
        Dim strBase64SerializedString As String
        Dim objDoc As XPath.XPathDocument
        Dim objNav As XPath.XPathNavigator
        Dim objIterator As XPath.XPathNodeIterator
        Dim objTpl As New SwiftTemplate
        ' The second insertion range runs from Add35 to Add45, or to Add47 when the output
        ' template name contains INDIA.
        Dim ixStartAdd As Integer = 35
        Dim ixEndAdd = 45

        objDoc = New XPath.XPathDocument(filename)
        objNav = objDoc.CreateNavigator()
        objIterator = objNav.Select("/MagicFileTemplate/DetailValue")
        objIterator.MoveNext()
        strBase64SerializedString = objIterator.Current.Value

        ' Decryption and deserialization match LoadFromFile2, but RefreshBankFields is not called
        ' on this path.
        Dim ms As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(ZALVALIX.MAGIC.Common.HelperModule.AESDecrypt(strBase64SerializedString)))
        ms.Position = 0
        Dim xmlSettings As New XmlReaderSettings
        xmlSettings.IgnoreWhitespace = False
        Dim tplXMLReader As XmlReader = XmlReader.Create(ms, xmlSettings)
        objTpl = CType(objTemplateXMLSerializer.Deserialize(tplXMLReader), SwiftTemplate)
        ms.Close()
        tplXMLReader.Close()

        Dim ixEmpty As Integer
        Dim FieldName As String
        Dim objMapBankField As MapBankField
        ' The name is upper-cased before the check, so india or India also select the longer
        ' range.
        If objTpl.OutputTemplateName.ToUpper.Contains("INDIA") Then
            ixEndAdd = 47
        End If


        'Replace Temp3 with Local Currency
        ixEmpty = objTpl._curMapBankFields.IndexOf("Temp3")
        ' When Temp3 exists it is removed, and Local Currency is inserted at list position 21
        ' whatever position Temp3 held: text, length 50, placed on the detail row.
        If (ixEmpty >= 0) Then
            ixEmpty = 21
            objTpl._curMapBankFields.RemoveAt(objTpl._curMapBankFields.IndexOf("Temp3"))
            FieldName = "Local Currency"
            objMapBankField = New MapBankField
            objMapBankField.BankField = FieldName
            objMapBankField.DataLength = "50"
            objMapBankField.DataType = "Text"
            objMapBankField.Detail = "Yes"
            objTpl._curMapBankFields.Insert(ixEmpty, objMapBankField)
        End If

        'Add Consolidate field if not exists
        If (objTpl._curMapBankFields.IndexOf("Consolidate Field") < 0) Then
            ' Appended last, and only when no field of that name exists.
            objMapBankField = New MapBankField
            objMapBankField.BankField = "Consolidate Field"
            objMapBankField.DataLength = "255"
            objMapBankField.DataType = "Text"
            objMapBankField.Detail = "Yes"
            objTpl._curMapBankFields.Add(objMapBankField)
        End If


        'Add Add19~29
        For ixEmpty = 19 To 29
            ' Each AddN is inserted at index N, so Add19 lands at 19 and pushes the item there to
            ' 20, and so on. Afterwards Add19 to Add29 occupy indexes 19 to 29, and the items
            ' formerly from index 19 onward start at 30. The list must already hold at least 19
            ' items or Insert throws.
            FieldName = "Add" & ixEmpty.ToString
            objMapBankField = New MapBankField
            objMapBankField.BankField = FieldName
            objMapBankField.DataType = "Text"
            objMapBankField.Detail = "Yes"
            objTpl._curMapBankFields.Insert(ixEmpty, objMapBankField)
        Next

        ' Same scheme for the second range: with the default end, Add35 to Add45 fill indexes 35
        ' to 45 and the items formerly there move up by eleven, or by thirteen when the end is 47.
        For ixEmpty = ixStartAdd To ixEndAdd
            FieldName = "Add" & ixEmpty.ToString
            objMapBankField = New MapBankField
            objMapBankField.BankField = FieldName
            objMapBankField.DataType = "Text"
            objMapBankField.Detail = "Yes"
            objTpl._curMapBankFields.Insert(ixEmpty, objMapBankField)
        Next

        'Renew the sequence
        For ixEmpty = 30 To 34
            ' Items at indexes 30 to 34, the first five pushed up by the first insertion, get
            ' their index plus one as sequence, so index 30 becomes 31 and index 34 becomes 35; no
            ' other item is renumbered here.
            objTpl._curMapBankFields(ixEmpty).setSequence(ixEmpty + 1)
        Next

        ' Published as the shared container before RefreshMigratedMasterFields runs on it.
        SwiftTemplate.DataContainer = objTpl
        MapBankFieldCollection.RefreshMigratedMasterFields(objTpl)

        Return objTpl
    End Function

    ''' <summary>
    ''' Checks only that the file exists and that its first line, read with the detected encoding,
    ''' begins with :20; the rest of the content is not examined.
    ''' </summary>
    Public Shared Function IsValidSwiftFile(ByVal filename As String) As Boolean
        If Not File.Exists(filename) Then
            Return False
        End If
        Dim FileEncoding As System.Text.Encoding = HelperModule.GetFileEncoding(filename)
        Dim objReader As New StreamReader(filename, FileEncoding)
        Try
            ' An empty file makes ReadLine return Nothing, and the resulting exception is caught
            ' below and reported as False.
            Return objReader.ReadLine.StartsWith(":20")
        Catch ex As Exception
            Return False
        Finally
            objReader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the first message of a valid SWIFT file into SampleRow, stopping at the first line
    ''' that is exactly a dash, then records the file as SourceFileName. The dash line itself is not
    ''' kept.
    ''' </summary>
    Public Sub RetrieveSampleRow(ByVal srcFileSwift As String)
        If Not SwiftTemplate.IsValidSwiftFile(srcFileSwift) Then
            Throw New Exception(MsgReader.GetString("E10000007"))
        End If
        Dim strline As String

        Dim FileEncoding As System.Text.Encoding = HelperModule.GetFileEncoding(srcFileSwift)
        Dim objReader As New StreamReader(srcFileSwift, FileEncoding)
        ' Cleared first so that a failure while reading leaves SampleRow empty rather than holding
        ' text from an earlier file.
        Me.SampleRow = ""
        Dim objSampleRow As New StringBuilder
        Try
            Do
                strline = objReader.ReadLine
                ' A file without a dash line is read to the end, so SampleRow then holds every
                ' message.
                If strline = "-" Then
                    Exit Do
                End If
                objSampleRow.AppendLine(strline)
            Loop While Not objReader.EndOfStream
            Me.SampleRow = objSampleRow.ToString
        Catch ex As Exception
            Throw New Exception(ex.Message)

        Finally
            objReader.Close()
        End Try
        ' Reached only after a successful read; on an exception SourceFileName keeps its old
        ' value.
        Me.SourceFileName = srcFileSwift

        ' Raised explicitly because the setters fire only on a changed value; reloading the same
        ' file name would otherwise notify nothing for SourceFileName.
        OnPropertyChanged("SourceFileName")
        OnPropertyChanged("SampleRow")

    End Sub

    ''' <summary>
    ''' Lists the source field names of the first message in a file and, when a collection is
    ''' passed, fills it with fields and values, without changing the template. It applies the same
    ''' tag rules as PopulateSourceFields and ParseSourceFields, so a change to one parser usually
    ''' needs the same change in the other two.
    ''' </summary>
    Public Sub GetSourceFields(ByVal newSrcFilename As String, ByRef namesSrcFields As List(Of String), Optional ByRef newMapSrcFields As MapSourceFieldCollection = Nothing)
        Dim strline As String

        'Retrieve Encoding format and assign it to StreamReader, so that it will preserve the character in original format
        Dim FileEncoding As System.Text.Encoding = HelperModule.GetFileEncoding(newSrcFilename)
        Dim objReader As New StreamReader(newSrcFilename, FileEncoding)

        Dim strTagName As String = ""
        Dim i As Integer = 0

        Try
            Do
                strline = objReader.ReadLine
                If strline = "-" Then
                    Exit Do
                End If
                ' A line starting with a colon opens a tag; any other line continues the last tag
                ' seen.
                If strline.StartsWith(":") Then
                    'reset running number for each new tag
                    i = 0
                    ' Splitting on every colon keeps only the text between the second and third
                    ' colons as the value; for example, :20:REF1 gives tag 20 and value REF1.
                    Dim values As String() = strline.Substring(1).Split(":")

                    ' A tag line with no second colon, such as :20REF, is rejected with the
                    ' invalid-file message.
                    If values.Length <= 1 Then
                        Throw New Exception(MsgReader.GetString("E10000007"))
                    End If

                    strTagName = values(0)

                    ' A tag with an empty value adds no field and leaves the counter at zero, so
                    ' its continuation lines are numbered from 1.
                    If HelperModule.IsNothingOrEmptyString(values(1)) Then
                        Continue Do
                    End If

                    Select Case strTagName
                        ' 32A is split by fixed widths into six characters, three characters and
                        ' the rest, which the formatting steps treat as date, currency code and
                        ' amount. A 15-character value gives parts of 6, 3 and 6, while a value
                        ' shorter than nine characters makes Substring throw.
                        Case "32A"
                            namesSrcFields.Add("32A-1")
                            namesSrcFields.Add("32A-2")
                            namesSrcFields.Add("32A-3")
                            If newMapSrcFields IsNot Nothing Then
                                Dim sourceField As New MapSourceField
                                sourceField.SourceFieldName = "32A-1"
                                sourceField.SourceFieldValue = values(1).Substring(0, 6)
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "32A-2"
                                sourceField.SourceFieldValue = values(1).Substring(6, 3)
                                newMapSrcFields.Add(sourceField)


                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "32A-3"
                                sourceField.SourceFieldValue = values(1).Substring(9)
                                newMapSrcFields.Add(sourceField)
                            End If

                        ' 32B is split after three characters into a currency code and an amount;
                        ' a value shorter than three characters makes Substring throw.
                        Case "32B"
                            namesSrcFields.Add("32B-1")
                            namesSrcFields.Add("32B-2")
                            If newMapSrcFields IsNot Nothing Then
                                Dim sourceField As New MapSourceField
                                sourceField.SourceFieldName = "32B-1"
                                sourceField.SourceFieldValue = values(1).Substring(0, 3)
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "32B-2"
                                sourceField.SourceFieldValue = values(1).Substring(3)
                                newMapSrcFields.Add(sourceField)
                            End If
                        ' Tags 59, 70 and 77B reserve a fixed number of line slots up front: five,
                        ' four and three. The first slot takes the tag-line value without its
                        ' leading slash, and the others start empty until continuation lines fill
                        ' them.
                        Case "59"
                            namesSrcFields.Add("59-1")
                            namesSrcFields.Add("59-2")
                            namesSrcFields.Add("59-3")
                            namesSrcFields.Add("59-4")
                            namesSrcFields.Add("59-5")
                            If newMapSrcFields IsNot Nothing Then
                                Dim sourceField As New MapSourceField
                                sourceField.SourceFieldName = "59-1"
                                If values(1).StartsWith("/") Then
                                    sourceField.SourceFieldValue = values(1).Remove(0, 1)
                                Else
                                    sourceField.SourceFieldValue = values(1)
                                End If
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "59-2"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "59-3"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "59-4"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "59-5"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)
                            End If
                        Case "70"
                            namesSrcFields.Add("70-1")
                            namesSrcFields.Add("70-2")
                            namesSrcFields.Add("70-3")
                            namesSrcFields.Add("70-4")
                            If newMapSrcFields IsNot Nothing Then
                                Dim sourceField As New MapSourceField
                                sourceField.SourceFieldName = "70-1"
                                If values(1).StartsWith("/") Then
                                    sourceField.SourceFieldValue = values(1).Remove(0, 1)
                                Else
                                    sourceField.SourceFieldValue = values(1)
                                End If
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "70-2"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "70-3"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "70-4"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)
                            End If
                        Case "77B"
                            namesSrcFields.Add("77B-1")
                            namesSrcFields.Add("77B-2")
                            namesSrcFields.Add("77B-3")
                            If newMapSrcFields IsNot Nothing Then
                                Dim sourceField As New MapSourceField
                                sourceField.SourceFieldName = "77B-1"
                                If values(1).StartsWith("/") Then
                                    sourceField.SourceFieldValue = values(1).Remove(0, 1)
                                Else
                                    sourceField.SourceFieldValue = values(1)
                                End If
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "77B-2"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)

                                sourceField = New MapSourceField
                                sourceField.SourceFieldName = "77B-3"
                                sourceField.SourceFieldValue = ""
                                newMapSrcFields.Add(sourceField)
                            End If

                        ' Other tags get one numbered field per line. The tag line becomes tag-1
                        ' and each continuation line takes the next number, so :50K:/123 followed
                        ' by two lines yields 50K-1 holding 123, then 50K-2 and 50K-3.
                        Case Else
                            i += 1
                            namesSrcFields.Add(String.Format("{0}-{1}", strTagName, i))

                            If newMapSrcFields IsNot Nothing Then
                                Dim sourceField As New MapSourceField
                                sourceField.SourceFieldName = String.Format("{0}-{1}", strTagName, i)
                                ' One leading slash is removed from the tag-line value;
                                ' continuation lines keep theirs.
                                sourceField.SourceFieldValue = IIf(values(1).StartsWith("/"), values(1).Remove(0, 1), values(1))
                                newMapSrcFields.Add(sourceField)
                            End If

                    End Select

                Else
                    ' For slotted tags the counter is still zero after the tag line, so the first
                    ' continuation raises it to 1 and fills slot 2. For other tags it is 1 after
                    ' the tag line, so the first continuation becomes number 2.
                    i += 1

                    ' Slotted tags only overwrite their reserved slots. A line beyond the last
                    ' slot, such as a sixth line under 59, matches no name and is dropped, and no
                    ' name is added to the list.
                    If strTagName = "70" Or strTagName = "59" Or strTagName = "77B" Then
                        If newMapSrcFields IsNot Nothing Then
                            For Each objMapSrcField As MapSourceField In newMapSrcFields
                                ' Matching is by exact field name, and the first match wins.
                                If objMapSrcField.SourceFieldName = String.Format("{0}-{1}", strTagName, i + 1) Then
                                    objMapSrcField.SourceFieldValue = strline
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        namesSrcFields.Add(String.Format("{0}-{1}", strTagName, i))
                        If newMapSrcFields IsNot Nothing Then
                            Dim sourceField As New MapSourceField
                            sourceField.SourceFieldName = String.Format("{0}-{1}", strTagName, i)
                            sourceField.SourceFieldValue = strline
                            newMapSrcFields.Add(sourceField)
                        End If
                    End If

                End If
            Loop While Not objReader.EndOfStream
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            objReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MapSourceFields from the first message of SourceFileName, using the same tag rules
    ''' as GetSourceFields, and then notifies listeners. Filters are cleared first because they
    ''' refer to source field names that may no longer exist.
    ''' </summary>
    Public Sub PopulateSourceFields()

        'Reset Row Filters
        Filters.Clear()
        ' Both collections are emptied before the file is opened, so a read failure leaves them
        ' empty.
        MapSourceFields.Clear()

        Dim strline As String
        'Retrieve Encoding format and assign it to StreamReader, so that it will preserve the character in original format
        Dim FileEncoding As System.Text.Encoding = HelperModule.GetFileEncoding(SourceFileName)
        ' SourceFileName must name a readable file; unlike RetrieveSampleRow, this method makes no
        ' SWIFT check first.
        Dim objReader As New StreamReader(SourceFileName, FileEncoding)
        Dim strTagName As String = ""
        Dim i As Integer = 0

        Try
            Do
                strline = objReader.ReadLine
                If strline = "-" Then
                    Exit Do
                End If
                If strline.StartsWith(":") Then
                    'reset running number for each new tag
                    i = 0
                    Dim values As String() = strline.Substring(1).Split(":")

                    If values.Length <= 1 Then
                        Throw New Exception(MsgReader.GetString("E10000007"))
                    End If

                    strTagName = values(0)

                    If HelperModule.IsNothingOrEmptyString(values(1)) Then
                        Continue Do
                    End If

                    Select Case strTagName
                        Case "32A"
                            Dim sourceField As New MapSourceField
                            sourceField.SourceFieldName = "32A-1"
                            sourceField.SourceFieldValue = values(1).Substring(0, 6)
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "32A-2"
                            sourceField.SourceFieldValue = values(1).Substring(6, 3)
                            MapSourceFields.Add(sourceField)


                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "32A-3"
                            sourceField.SourceFieldValue = values(1).Substring(9)
                            MapSourceFields.Add(sourceField)



                        Case "32B"
                            Dim sourceField As New MapSourceField

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "32B-1"
                            sourceField.SourceFieldValue = values(1).Substring(0, 3)
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "32B-2"
                            sourceField.SourceFieldValue = values(1).Substring(3)
                            MapSourceFields.Add(sourceField)


                        Case "70"
                            Dim sourceField As New MapSourceField
                            sourceField.SourceFieldName = "70-1"
                            If values(1).StartsWith("/") Then
                                sourceField.SourceFieldValue = values(1).Remove(0, 1)
                            Else
                                sourceField.SourceFieldValue = values(1)
                            End If
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "70-2"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "70-3"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "70-4"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                        Case "59"
                            Dim sourceField As New MapSourceField
                            sourceField.SourceFieldName = "59-1"
                            If values(1).StartsWith("/") Then
                                sourceField.SourceFieldValue = values(1).Remove(0, 1)
                            Else
                                sourceField.SourceFieldValue = values(1)
                            End If
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "59-2"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "59-3"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "59-4"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "59-5"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                        Case "77B"
                            Dim sourceField As New MapSourceField
                            sourceField.SourceFieldName = "77B-1"
                            If values(1).StartsWith("/") Then
                                sourceField.SourceFieldValue = values(1).Remove(0, 1)
                            Else
                                sourceField.SourceFieldValue = values(1)
                            End If
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "77B-2"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                            sourceField = New MapSourceField
                            sourceField.SourceFieldName = "77B-3"
                            sourceField.SourceFieldValue = ""
                            MapSourceFields.Add(sourceField)

                        Case Else
                            i += 1

                            Dim sourceField As New MapSourceField
                            sourceField.SourceFieldName = String.Format("{0}-{1}", strTagName, i)
                            sourceField.SourceFieldValue = IIf(values(1).StartsWith("/"), values(1).Remove(0, 1), values(1))
                            MapSourceFields.Add(sourceField)

                    End Select

                Else
                    i += 1

                    ' Slot filling works as in GetSourceFields: lines beyond a slotted tag's
                    ' reserved fields are dropped.
                    If strTagName = "70" Or strTagName = "59" Or strTagName = "77B" Then
                        For Each objMapSrcField As MapSourceField In MapSourceFields
                            If objMapSrcField.SourceFieldName = String.Format("{0}-{1}", strTagName, i + 1) Then
                                objMapSrcField.SourceFieldValue = strline
                                Exit For
                            End If
                        Next
                    Else
                        Dim sourceField As New MapSourceField
                        sourceField.SourceFieldName = String.Format("{0}-{1}", strTagName, i)
                        sourceField.SourceFieldValue = strline
                        MapSourceFields.Add(sourceField)
                    End If

                End If
            Loop While Not objReader.EndOfStream
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            objReader.Close()
        End Try
        ' Raised once after the whole rebuild.
        OnPropertyChanged("MapSourceFields")
    End Sub

    ''' <summary>
    ''' Raises a change notification for OutputTemplateName without altering it, so listeners rerun
    ''' whatever they do when the template changes.
    ''' </summary>
    Public Sub SetDefaultTranslation()
        OnPropertyChanged("OutputTemplateName")
    End Sub

    ''' <summary>
    ''' Adds one row to _SourceData for each message in the file, after the same first-line check
    ''' RetrieveSampleRow uses. It must run after the columns exist, because ParseSourceFields
    ''' writes only into existing columns.
    ''' </summary>
    Private Sub GenerateSourceData(ByVal SourceFileForSwiftTemplate As String)
        Try

            'Validate the SWIFT file and split it into messages
            If Not IsValidSwiftFile(SourceFileForSwiftTemplate) Then
                Throw New Exception(MsgReader.GetString("E10000007"))
            End If

            ' The whole file is read with the encoding detection of File.ReadAllText, not the
            ' encoding helper the line readers use.
            Dim swift = File.ReadAllText(SourceFileForSwiftTemplate)
            ' Each match runs lazily from :20: to the first line that is a single dash followed by
            ' a carriage return and line feed or by the end of text, so one match is one message.
            ' Text before the first :20: is skipped, and a final message with no dash line after
            ' it yields no match.
            For Each m As Match In Regex.Matches(swift, ":20:(.)*?(\n)+?-(\r\n|$)", RegexOptions.Singleline)
                ParseSourceFields(m.Value)
            Next
        Catch ex As Exception
            Throw New Exception("Error on reading Source File(GenerateSourceData) : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Parses one message into a temporary collection with the same tag rules as
    ''' PopulateSourceFields. It then copies into a new row only the fields whose names match a
    ''' column, ignoring case. Fields without a column are dropped, and columns without a field stay
    ''' null.
    ''' </summary>
    Private Sub ParseSourceFields(ByVal strSourceText As String)
        Dim newMapSrcFields As MapSourceFieldCollection
        Dim strline As String
        Dim objReader As New StringReader(strSourceText)
        Dim strTagName As String = ""
        Dim i As Integer = 0
        'Create New Rows in SourceData to fill in
        Dim NewRow As DataRow

        'Reset Source Fields to containt new data
        newMapSrcFields = New MapSourceFieldCollection
        newMapSrcFields.Clear()

        Do

            strline = objReader.ReadLine
            ' The trailing dash line of the message match ends the loop.
            If strline = "-" Then
                Exit Do
            End If
            If strline.StartsWith(":") Then
                'reset running number for each new tag
                i = 0
                Dim values As String() = strline.Substring(1).Split(":")

                If values.Length <= 1 Then
                    Throw New Exception(MsgReader.GetString("E10000007"))
                End If

                strTagName = values(0)

                If HelperModule.IsNothingOrEmptyString(values(1)) Then
                    Continue Do
                End If

                Select Case strTagName
                    Case "32A"
                        Dim sourceField As New MapSourceField
                        sourceField.SourceFieldName = "32A-1"
                        sourceField.SourceFieldValue = values(1).Substring(0, 6)
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "32A-2"
                        sourceField.SourceFieldValue = values(1).Substring(6, 3)
                        newMapSrcFields.Add(sourceField)


                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "32A-3"
                        sourceField.SourceFieldValue = values(1).Substring(9)
                        newMapSrcFields.Add(sourceField)

                    Case "32B"
                        ' Declared as Object, so the member assignments in this branch are
                        ' resolved at run time.
                        Dim sourceField As Object = New MapSourceField
                        sourceField.SourceFieldName = "32B-1"
                        sourceField.SourceFieldValue = values(1).Substring(0, 3)
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "32B-2"
                        sourceField.SourceFieldValue = values(1).Substring(3)
                        newMapSrcFields.Add(sourceField)

                    Case "59"
                        Dim sourceField As New MapSourceField
                        sourceField.SourceFieldName = "59-1"
                        If values(1).StartsWith("/") Then
                            sourceField.SourceFieldValue = values(1).Remove(0, 1)
                        Else
                            sourceField.SourceFieldValue = values(1)
                        End If
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "59-2"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "59-3"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "59-4"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "59-5"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                    Case "70"
                        Dim sourceField As New MapSourceField
                        sourceField.SourceFieldName = "70-1"
                        If values(1).StartsWith("/") Then
                            sourceField.SourceFieldValue = values(1).Remove(0, 1)
                        Else
                            sourceField.SourceFieldValue = values(1)
                        End If
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "70-2"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "70-3"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "70-4"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                    Case "77B"
                        Dim sourceField As New MapSourceField
                        sourceField.SourceFieldName = "77B-1"
                        If values(1).StartsWith("/") Then
                            sourceField.SourceFieldValue = values(1).Remove(0, 1)
                        Else
                            sourceField.SourceFieldValue = values(1)
                        End If
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "77B-2"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                        sourceField = New MapSourceField
                        sourceField.SourceFieldName = "77B-3"
                        sourceField.SourceFieldValue = ""
                        newMapSrcFields.Add(sourceField)

                    Case Else
                        i += 1
                        Dim sourceField As New MapSourceField
                        sourceField.SourceFieldName = String.Format("{0}-{1}", strTagName, i)
                        sourceField.SourceFieldValue = IIf(values(1).StartsWith("/"), values(1).Remove(0, 1), values(1))
                        newMapSrcFields.Add(sourceField)

                End Select

            Else
                i += 1

                If strTagName = "70" Or strTagName = "59" Or strTagName = "77B" Then
                    For Each objMapSrcField As MapSourceField In newMapSrcFields
                        If objMapSrcField.SourceFieldName = String.Format("{0}-{1}", strTagName, i + 1) Then
                            objMapSrcField.SourceFieldValue = strline
                            Exit For
                        End If
                    Next
                Else
                    Dim sourceField As New MapSourceField
                    sourceField.SourceFieldName = String.Format("{0}-{1}", strTagName, i)
                    sourceField.SourceFieldValue = strline
                    newMapSrcFields.Add(sourceField)
                End If

            End If
        Loop While objReader.Peek <> -1
        objReader.Close()

        NewRow = _SourceData.NewRow()

        For Each mapSrcField As MapSourceField In newMapSrcFields
            For Each dc As DataColumn In _SourceData.Columns
                ' Every column is compared with every field; for a matching pair the value is
                ' written by the field's name.
                If dc.ColumnName.Equals(mapSrcField.SourceFieldName, StringComparison.InvariantCultureIgnoreCase) Then
                    NewRow(mapSrcField.SourceFieldName) = mapSrcField.SourceFieldValue
                End If
            Next
        Next

        'Add this row to SourceData
        _SourceData.Rows.Add(NewRow)
    End Sub

    'Note duplicate Transaction Reference Fields
    Private Sub ApplyReferenceFieldSetting()

        ' Compares every row against all rows on the non-empty reference columns and throws at the
        ' first row that has a duplicate, listing every row of that group by its 1-based position.
        ' One filtered view is built per row, so the cost grows with the square of the row count.
        Dim strTransactionReferenceField As String
        Dim SrcDataRowCount As Integer
        Dim strQueryString As String
        Dim dvQueryResult As DataView
        Dim i As Integer, j As Integer
        Dim strAlertMessage As StringBuilder

        'Retrieve Transaction Reference Field
        Try
            ' Joins the three reference names and trims outer commas, so empty, 20-1, empty gives
            ' ,20-1, and then 20-1. With all three empty the result is empty and the check is
            ' skipped.
            strTransactionReferenceField = String.Format("{0},{1},{2}", DuplicateTxnRef1, DuplicateTxnRef2, DuplicateTxnRef3).Trim(CChar(","))
            SrcDataRowCount = _SourceData.Rows.Count

            'Retrieve DataTable row count
            If SrcDataRowCount = 0 Or strTransactionReferenceField = "" Then
                ' Also stops for an empty table, although PrepareForPreview calls this only with
                ' two or more rows.
                Exit Sub
            End If

            strQueryString = ""
            For j = 0 To SrcDataRowCount - 1
                ' The filter starts from 1=1 so each reference adds a uniform AND clause. For
                ' references 20-1 and 21-1 with row values A and B it reads 1=1 AND 20-1='A' AND
                ' 21-1='B', with column names passed through the escape helper and quotes in
                ' values escaped.
                strQueryString = "1=1"
                If DuplicateTxnRef1 <> "" Then
                    ' A reference naming a column that is not in the table makes the row lookup
                    ' throw, which is reported as a reference settings error.
                    strQueryString = String.Format(" {0} AND {1}='{2}'", strQueryString, HelperModule.EscapeSpecialCharsForColumnName(DuplicateTxnRef1), HelperModule.EscapeSingleQuote(_SourceData.Rows(j)(DuplicateTxnRef1).ToString))
                End If
                If DuplicateTxnRef2 <> "" Then
                    strQueryString = String.Format(" {0} AND {1}='{2}'", strQueryString, HelperModule.EscapeSpecialCharsForColumnName(DuplicateTxnRef2), HelperModule.EscapeSingleQuote(_SourceData.Rows(j)(DuplicateTxnRef2).ToString))
                End If
                If DuplicateTxnRef3 <> "" Then
                    strQueryString = String.Format(" {0} AND {1}='{2}'", strQueryString, HelperModule.EscapeSpecialCharsForColumnName(DuplicateTxnRef3), HelperModule.EscapeSingleQuote(_SourceData.Rows(j)(DuplicateTxnRef3).ToString))
                End If

                ' Uses the table's shared DefaultView. The filter is cleared after each row, and
                ' PrepareForPreview resets it again afterwards.
                dvQueryResult = _SourceData.DefaultView
                dvQueryResult.RowFilter = strQueryString

                ' More than one visible row means the current row shares its reference values with
                ' another row; the current row is among those listed.
                If dvQueryResult.Count > 1 Then
                    strAlertMessage = New StringBuilder
                    For Each rowv As DataRowView In dvQueryResult
                        ' IndexOf gives the row's zero-based position, which is reported plus one.
                        i = _SourceData.Rows.IndexOf(rowv.Row)
                        ' The message key follows which of the three references are set. Each of
                        ' the seven non-empty combinations has its own key, and the all-empty case
                        ' never reaches here.
                        If DuplicateTxnRef1 <> "" And DuplicateTxnRef2 <> "" And DuplicateTxnRef3 <> "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005020"), i + 1, DuplicateTxnRef1, DuplicateTxnRef2, DuplicateTxnRef3))
                        ElseIf DuplicateTxnRef1 <> "" And DuplicateTxnRef2 <> "" And DuplicateTxnRef3 = "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005030"), i + 1, DuplicateTxnRef1, DuplicateTxnRef2))
                        ElseIf DuplicateTxnRef1 <> "" And DuplicateTxnRef2 = "" And DuplicateTxnRef3 <> "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005040"), i + 1, DuplicateTxnRef1, DuplicateTxnRef3))
                        ElseIf DuplicateTxnRef1 = "" And DuplicateTxnRef2 <> "" And DuplicateTxnRef3 <> "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005050"), i + 1, DuplicateTxnRef2, DuplicateTxnRef3))
                        ElseIf DuplicateTxnRef1 <> "" And DuplicateTxnRef2 = "" And DuplicateTxnRef3 = "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005060"), i + 1, DuplicateTxnRef1))
                        ElseIf DuplicateTxnRef1 = "" And DuplicateTxnRef2 <> "" And DuplicateTxnRef3 = "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005070"), i + 1, DuplicateTxnRef2))
                        ElseIf DuplicateTxnRef1 = "" And DuplicateTxnRef2 = "" And DuplicateTxnRef3 <> "" Then
                            strAlertMessage.AppendLine(String.Format(MsgReader.GetString("E0005080"), i + 1, DuplicateTxnRef3))
                        End If
                    Next

                    If strAlertMessage.ToString <> String.Empty Then
                        Throw New Exception(strAlertMessage.ToString)
                    End If
                End If
                dvQueryResult.RowFilter = String.Empty
            Next
        Catch ex As Exception
            ' Any failure, including the duplicate report, is rewrapped with a prefix naming the
            ' reference settings.
            Throw New Exception("Error applying Reference Field Settings : " & vbCrLf & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the preview data in a fixed order: columns from MapSourceFields, then rows from the
    ''' sample or the whole source file, the duplicate check, row filters, a check that a row is
    ''' left, and date and amount rewriting. Each call starts from a new table, so earlier filtering
    ''' or formatting does not carry over.
    ''' </summary>
    Public Sub PrepareForPreview(Optional ByVal strOutputFileFormat As String = "", Optional ByVal SourceFile As String = "", Optional ByVal WorksheetName As String = "", Optional ByVal TransactionEndRow As Integer = 0, Optional ByVal RemoveRowsFromEnd As Integer = 0) Implements ICommonTemplate.PrepareForPreview
        'Remove DataTable, _SourceData
        _SourceData = New DataTable("SourceData")

        For Each mapSrcField As MapSourceField In MapSourceFields
            ' One string column per source field; duplicate names make Columns.Add throw.
            _SourceData.Columns.Add(New DataColumn(mapSrcField.SourceFieldName, GetType(String)))
        Next

        ' Without a source file the preview is a single row built from the stored sample values.
        If SourceFile = "" Then
            Dim NewRow As DataRow
            NewRow = _SourceData.NewRow()

            For Each mapSrcField As MapSourceField In MapSourceFields
                NewRow(mapSrcField.SourceFieldName) = mapSrcField.SourceFieldValue
            Next

            'Add this row to SourceData
            _SourceData.Rows.Add(NewRow)
        Else
            GenerateSourceData(SourceFile)
        End If

        ' Duplicate checking needs at least two rows.
        If _SourceData.Rows.Count > 1 Then
            ApplyReferenceFieldSetting()
        End If

        'Initialization for RowFilter variable
        _FilteredSourceData = _SourceData.DefaultView
        ' Clears any filter ApplyReferenceFieldSetting left on the same DefaultView before row
        ' filters are applied.
        _FilteredSourceData.RowFilter = ""

        'Only apply Filter if row filter > 0
        If Filters.Count > 0 Then
            ' After this call _SourceData holds only the rows that passed the filters.
            ApplyRowFilters()
        End If

        ' Fails when the filters leave no row, and also when the source file yielded no message at
        ' all.
        If _FilteredSourceData.Count = 0 Then
            Throw New Exception(MsgReader.GetString("E10000005"))
        End If

        ' Formatting runs after filtering, so only the rows kept by the filters are checked and
        ' rewritten.
        FormatDateValuesToBankFieldDateFormat()
        FormatNumberValuesToBankFieldNumberFormat()

    End Sub

    'ApplyRowFilters
    Private Sub ApplyRowFilters()
        ' Keeps the caller's culture so it can be restored in the Finally block.
        Dim objCurrentTrheadCulture As Object = System.Threading.Thread.CurrentThread.CurrentCulture
        Try

            ' TryParse and Convert below use the current thread culture. The culture is
            ' therefore swapped for an en-US based one with the template's decimal separator,
            ' no group separator and the template's date pattern. It is put back once the
            ' filter has been set, or on an error.
            Dim objCustomCulture As New System.Globalization.CultureInfo("en-US", True)

            ' A decimal separator stored as No Separator maps to a dot; with a comma separator,
            ' 1234,5 parses as 1234.5 in the numeric filter columns.
            objCustomCulture.NumberFormat.NumberDecimalSeparator = IIf(Me.DecimalSeparator = "No Separator", ".", Me.DecimalSeparator)
            objCustomCulture.NumberFormat.NumberGroupSeparator = IIf(Me.ThousandSeparator = "No Separator", "", Me.ThousandSeparator)
            ' Dates in date-typed filter columns are parsed with the pattern built from the date
            ' separator and date type; the long pattern is set to the same value so either parse
            ' path uses it.
            objCustomCulture.DateTimeFormat.ShortDatePattern = HelperModule.GetDateFormatPattern(DateSeparator, DateType)
            objCustomCulture.DateTimeFormat.LongDatePattern = objCustomCulture.DateTimeFormat.ShortDatePattern

            System.Threading.Thread.CurrentThread.CurrentCulture = objCustomCulture

            Dim strAlertMessage As String = ""
            Dim intFilterIndex As Integer = 1

            ' Every filter setting is checked before anything is changed, and all problems are
            ' reported together with 1-based positions.
            For Each rowFilterRow As RowFilter In Filters
                'When user filtered on Blank, Not Blank fields, the value in textbox is by default and no data typed in, I raise the error here
                If rowFilterRow.FilterOperator.Equals("Is Empty", StringComparison.CurrentCultureIgnoreCase) OrElse rowFilterRow.FilterOperator.Equals("Is Not Empty", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Is Empty and Is Not Empty need no value, but when a type is set it must be
                    ' String.
                    If Not HelperModule.IsNothingOrEmptyString(rowFilterRow.FilterType) AndAlso (Not rowFilterRow.FilterType.Equals("String")) Then
                        strAlertMessage &= vbCrLf & String.Format("Filter setting: (Position {0}) Data Type must be 'String' for Empty value checking. Please correct the data type.", intFilterIndex)
                    End If
                Else
                    If HelperModule.IsNothingOrEmptyString(rowFilterRow.FilterValue) Then
                        strAlertMessage &= vbCrLf & String.Format("Filter setting (Position: {0}) - Please fill in 'Filter Value'.", intFilterIndex)
                    End If
                End If
                intFilterIndex += 1
            Next

            'Error Alert if Empty Detected
            If strAlertMessage.Trim.Length > 0 Then
                ' Thrown before any column is renamed, so the table is unchanged when settings are
                ' incomplete.
                Throw New Exception(strAlertMessage)
            End If

            'Create Extra Columns for Numeric and Date field
            For Each rowFilterRow As RowFilter In Filters
                ' Skips a field whose typed and original columns both exist, which happens when a
                ' second filter names the same field, so the column swap is done once per field.
                If _SourceData.Columns.IndexOf(rowFilterRow.FilterField) > -1 AndAlso _SourceData.Columns.IndexOf(rowFilterRow.FilterField & "_0") > -1 Then
                    Continue For
                Else
                    ' For Numeric and Date filters the original text column is renamed with a _0
                    ' suffix and a typed column takes the field name, so the filter expression
                    ' compares numbers or dates rather than text. String filters use the text
                    ' column as it is. For these two types a filter field missing from the table
                    ' makes the rename throw.
                    If rowFilterRow.FilterType = "Numeric" Then
                        _SourceData.Columns(rowFilterRow.FilterField).ColumnName = rowFilterRow.FilterField & "_0"
                        _SourceData.Columns.Add(rowFilterRow.FilterField, GetType(Decimal))
                    ElseIf rowFilterRow.FilterType = "Date" Then
                        _SourceData.Columns(rowFilterRow.FilterField).ColumnName = rowFilterRow.FilterField & "_0"
                        _SourceData.Columns.Add(rowFilterRow.FilterField, GetType(DateTime))
                    End If
                End If

            Next

            'Populate the value to New Extra Colums
            For Each dt_Row As DataRow In _SourceData.Rows
                ' Fills the typed columns under the custom culture. Text that does not parse
                ' becomes DBNull, so such rows fail value comparisons in the filter.
                For Each rowFilterRow As RowFilter In Filters
                    Select Case rowFilterRow.FilterType
                        Case "Numeric"
                            Dim strValue As String
                            strValue = dt_Row(rowFilterRow.FilterField & "_0").ToString
                            Dim dValue As Decimal = 0
                            If Decimal.TryParse(strValue, dValue) = True Then
                                dt_Row(rowFilterRow.FilterField) = Convert.ToDecimal(dt_Row(rowFilterRow.FilterField & "_0"))
                            Else
                                dt_Row(rowFilterRow.FilterField) = DBNull.Value
                            End If
                        Case "Date"
                            Dim strValue As String
                            strValue = dt_Row(rowFilterRow.FilterField & "_0").ToString
                            Dim dValue As DateTime = DateTime.MinValue
                            If DateTime.TryParse(strValue, dValue) = True Then
                                dt_Row(rowFilterRow.FilterField) = Convert.ToDateTime(dt_Row(rowFilterRow.FilterField & "_0"))
                            Else
                                dt_Row(rowFilterRow.FilterField) = DBNull.Value
                            End If
                    End Select
                Next
            Next

            ' The filter collection builds the condition string, joined with AND when
            ' IsFilterConditionAND is set and OR otherwise.
            _FilteredSourceData.RowFilter = Filters.ConditionString(IIf(IsFilterConditionAND, "AND", "OR"))


            ' Restored as soon as the filter is set; the Finally block restores it again on the
            ' error path.
            System.Threading.Thread.CurrentThread.CurrentCulture = objCurrentTrheadCulture

            'Remove Temporary Columns
            For Each rowFilterRow As RowFilter In Filters
                ' Undoes the column swap: the typed column is removed and the _0 column gets its
                ' name back. A second filter on the same field finds the _0 column gone and is
                ' skipped.
                If _SourceData.Columns.IndexOf(rowFilterRow.FilterField) = -1 Or _SourceData.Columns.IndexOf(rowFilterRow.FilterField & "_0") = -1 Then
                    Continue For
                Else
                    _SourceData.Columns.Remove(rowFilterRow.FilterField)
                    _SourceData.Columns(rowFilterRow.FilterField & "_0").ColumnName = rowFilterRow.FilterField
                End If
            Next

            ' ToTable copies only the rows visible through the filter into a new table, which then
            ' replaces _SourceData. The new view has no filter, so later steps and callers see
            ' just the kept rows.
            Dim Dt As DataTable = _FilteredSourceData.ToTable

            _FilteredSourceData.Dispose()
            _SourceData.Dispose()
            _SourceData = Dt
            _FilteredSourceData = _SourceData.DefaultView
        Catch ex As Exception
            Throw New Exception("Error applying Filter Settings : " & vbCrLf & ex.Message.ToString)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = objCurrentTrheadCulture
        End Try


    End Sub

    ''' <summary>
    ''' Validates and rewrites the date fields 32A-1 and 30-1 in each row. Each non-empty value must
    ''' be as long as DateType and parse with it, and is then rewritten in the date format of the
    ''' DateTime bank field it maps to. Values of a field mapped to no DateTime bank field are
    ''' checked but left unchanged.
    ''' </summary>
    Private Sub FormatDateValuesToBankFieldDateFormat()

        Dim dateValue As Date
        Dim srcFieldItem As MapSourceField
        Dim dateFormat As String
        Dim iRecord As Integer = 0

        ' ToTable builds a copy here only to test whether the column exists.
        If _FilteredSourceData.ToTable.Columns.Contains("32A-1") Then
            For Each rowDv As System.Data.DataRowView In _FilteredSourceData
                ' A null cell reads as DBNull rather than Nothing, so it is caught by the
                ' empty-text check that follows.
                If rowDv("32A-1") Is Nothing Then
                    Continue For
                End If

                If rowDv("32A-1").ToString = "" Then
                    Continue For
                End If

                ' Length must match first: with DateType YYMMDD a 7-character value fails before
                ' parsing. A failure reports the running record count plus one.
                If Not rowDv("32A-1").ToString.Length = Me.DateType.Length Or Not HelperModule.IsDateDataType(rowDv("32A-1").ToString, "", Me.DateType, dateValue, False) Then
                    Throw New Exception(String.Format(MsgReader.GetString("E0005100"), iRecord + 1, "32A-1", "Record"))
                End If

                srcFieldItem = New MapSourceField
                srcFieldItem.SourceFieldName = "32A-1"
                srcFieldItem.SourceFieldValue = rowDv("32A-1").ToString

                ' The mapped format is looked up per row, though it depends only on the field
                ' name.
                dateFormat = GetBankFieldDateFormatForSourceField(srcFieldItem)
                If dateFormat = "" Then
                    Continue For
                Else
                    ' Written with the en-US culture from the helper so the output does not follow
                    ' the thread culture, and written through the view into the table row.
                    rowDv("32A-1") = dateValue.ToString(dateFormat, HelperModule.enUSCulture)
                End If
                iRecord += 1
            Next
        End If

        ' Same check and rewrite as for 32A-1, applied to 30-1.
        If _FilteredSourceData.ToTable.Columns.Contains("30-1") Then
            For Each rowDv As System.Data.DataRowView In _FilteredSourceData
                If rowDv("30-1") Is Nothing Then
                    Continue For
                End If

                If rowDv("30-1").ToString = "" Then
                    Continue For
                End If

                If Not rowDv("30-1").ToString.Length = Me.DateType.Length Or Not HelperModule.IsDateDataType(rowDv("30-1").ToString, "", Me.DateType, dateValue, False) Then
                    Throw New Exception(String.Format(MsgReader.GetString("E0005100"), iRecord + 1, "30-1", "Record"))
                End If

                srcFieldItem = New MapSourceField
                srcFieldItem.SourceFieldName = "30-1"
                srcFieldItem.SourceFieldValue = rowDv("30-1").ToString

                dateFormat = GetBankFieldDateFormatForSourceField(srcFieldItem)
                If dateFormat = "" Then
                    Continue For
                Else
                    rowDv("30-1") = dateValue.ToString(dateFormat, HelperModule.enUSCulture)
                End If
                iRecord += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Normalizes one amount column: 32A-3 when present, otherwise 32B-2, never both. A trailing
    ''' minus moves to the front, the value must parse as a decimal with the template's separator,
    ''' and a comma separator is replaced with a dot in the stored text.
    ''' </summary>
    Private Sub FormatNumberValuesToBankFieldNumberFormat()
        Dim numValue As Decimal
        Dim iRecord As Integer = 0

        If _FilteredSourceData.ToTable.Columns.Contains("32A-3") Then
            For Each rowDv As System.Data.DataRowView In _FilteredSourceData

                If HelperModule.IsNothingOrEmptyString(rowDv("32A-3")) Then
                    Continue For
                Else
                    'Check trailing '-' character.
                    If rowDv("32A-3").ToString.EndsWith("-") Then
                        ' For example, 100,50- becomes -100,50.
                        rowDv("32A-3") = "-" & rowDv("32A-3").ToString.Substring(0, rowDv("32A-3").ToString.Length - 1)
                    End If

                    If Not HelperModule.IsDecimalDataType(rowDv("32A-3").ToString, Me.DecimalSeparator, "", numValue) Then
                        Throw New Exception(String.Format(MsgReader.GetString("E0005110"), iRecord + 1, "32A-3", "Record"))
                    Else
                        ' With a comma separator, -100,50 passes the check and is stored as
                        ' -100.50.
                        If Me.DecimalSeparator = "," Then
                            rowDv("32A-3") = rowDv("32A-3").ToString.Replace(",", ".")
                        End If
                    End If
                End If
                iRecord += 1
            Next
        ElseIf _FilteredSourceData.ToTable.Columns.Contains("32B-2") Then
            For Each rowDv As System.Data.DataRowView In _FilteredSourceData

                If HelperModule.IsNothingOrEmptyString(rowDv("32B-2")) Then
                    Continue For
                Else
                    If rowDv("32B-2").ToString.EndsWith("-") Then
                        rowDv("32B-2") = "-" & rowDv("32B-2").ToString.Substring(0, rowDv("32B-2").ToString.Length - 1)
                    End If
                    ' For 32B-2 a trailing comma is removed as well, so 1500, becomes 1500 before
                    ' parsing; 32A-3 keeps it.
                    If rowDv("32B-2").ToString.EndsWith(",") Then
                        rowDv("32B-2") = rowDv("32B-2").ToString.Substring(0, rowDv("32B-2").ToString.Length - 1)
                    End If

                    If Not HelperModule.IsDecimalDataType(rowDv("32B-2").ToString, Me.DecimalSeparator, "", numValue) Then
                        Throw New Exception(String.Format(MsgReader.GetString("E0005110"), iRecord + 1, "32B-2", "Record"))
                    Else
                        If Me.DecimalSeparator = "," Then
                            rowDv("32B-2") = rowDv("32B-2").ToString.Replace(",", ".")
                        End If
                    End If
                End If
                iRecord += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the date format of the first DateTime bank field that lists the given source field
    ''' among its mapped fields, converted to a .NET pattern, or empty text when no bank field does.
    ''' </summary>
    Private Function GetBankFieldDateFormatForSourceField(ByVal SrcField As MapSourceField) As String
        For Each bankField As MapBankField In MapBankFields
            If bankField.DataType = "DateTime" Then
                If bankField.MappedSourceFields.IsFound(SrcField) Then
                    ' Only D and Y are lowered and M stays upper case as the month, so DD/MM/YYYY
                    ' becomes dd/MM/yyyy.
                    Return bankField.DateFormat.Replace("D", "d").Replace("Y", "y")
                End If
            End If
        Next

        ' Empty text tells the caller to leave the value unformatted.
        Return ""
    End Function

    ''' <summary>
    ''' Set only by PrepareForPreview, and Nothing before the first call.
    ''' </summary>
    Public ReadOnly Property FilteredSourceData() As DataView Implements ICommonTemplate.FilteredSourceData
        Get
            Return _FilteredSourceData
        End Get
    End Property

    ''' <summary>
    ''' Also Nothing until PrepareForPreview has run, and afterwards holds only the rows that passed
    ''' the filters.
    ''' </summary>
    Public ReadOnly Property SourceData() As DataTable Implements ICommonTemplate.SourceData
        Get
            Return _SourceData
        End Get
    End Property

    ''' <summary>
    ''' Registers four validation rules: template name required, template name limited to allowed
    ''' characters, source file name required, and at least one source field and one bank field.
    ''' Validation then runs at once so rule results exist from construction.
    ''' </summary>
    Protected Overrides Sub Initialize()
        Me.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("SwiftTemplateName", "Swift Template Name"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01010010, New ZALVALIX.MAGIC.Common.ValidationArgs("SwiftTemplateName", "Swift Template Name"))
        Me.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("SourceFileName", "SWIFT File Name"))
        Me.ValidationEngine.AddValidationRule(AddressOf ValidateMapping, New ZALVALIX.MAGIC.Common.ValidationArgs("MapBankFields", "Bank Field"))

        MyBase.ValidationEngine.Validate()
    End Sub

    ''' <summary>
    ''' Rejects a value containing any of the listed punctuation characters; letters, digits,
    ''' spaces, hyphens and underscores pass, so MT103 Payments passes and MT103.Payments fails.
    ''' </summary>
    Public Function E01010010(ByVal target As Object, ByVal e As ZALVALIX.MAGIC.Common.ValidationArgs) As Boolean
        Try
            ' The property is read by name through CallByName, so the name in ValidationArgs must
            ' match a real property.
            Dim value As String = CStr(CallByName(target, e.PropertyName, CallType.Get))
            Dim intLoc As Integer = value.IndexOfAny(New Char() {"."c, ";"c, "!"c, ","c, _
              "@"c, "#"c, "$"c, "%"c, "^"c, "&"c, "*"c, _
              "+"c, "="c, "/"c, "\"c, "?"c, "'"c, "|"c, _
              ":"c, "<"c, ">"c, "`"c, "~"c, """"c})

            If Not HelperModule.IsNothingOrEmptyString(value) AndAlso intLoc <> -1 Then
                e.Description = String.Format(MsgReader.GetString("E01000010"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' An exception counts as passing; a Nothing value ends up here, and the StringRequired
            ' rule reports an empty name instead.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Fails when either field list is empty, with the same message key for both cases.
    ''' </summary>
    Public Function ValidateMapping(ByVal target As Object, ByVal e As ZALVALIX.MAGIC.Common.ValidationArgs) As Boolean
        If MapBankFields.Count = 0 Or MapSourceFields.Count = 0 Then
            e.Description = MsgReader.GetString("E02000320")
            Return False
        End If
        Return True
    End Function

#End Region
End Class
