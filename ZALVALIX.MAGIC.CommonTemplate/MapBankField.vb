' Holds one field definition of a mapping template: its name, sample value, flags for mandatory
' and header/detail/trailer placement, formatting settings, and the source fields mapped onto it.
' Every editable value is kept as a cur/old/ori triple. Setters change the cur copy and raise a
' change notification only on a real change, while BeginEdit, CancelEdit and ApplyEdit move values
' between the copies. BankFieldExt, MappedFields and MappedValues build display strings from the
' flags and mapped sources. The constructor registers one validation rule, which passes when a
' mandatory field has a mapping or a translator setting in whichever shared template container
' owns this field's collection. Persistence uses XmlSerializer through ReadXml and WriteXml in a
' fixed element order, and LoadFromFile copies a deserialized instance into this one through
' Clone.
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' The attribute allows runtime serialization, and the XML file format comes from the ReadXml and
''' WriteXml overrides below, which XmlSerializer drives from SaveToFile and LoadFromFile.
''' </summary>
<Serializable()> _
Public Class MapBankField
    Inherits BusinessBase
    ''' <summary>
    ''' Shared by all instances; reads messages from the resources in the assembly that contains
    ''' ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As Resources.ResourceManager = New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

#Region "Member Variables"
    ''' <summary>
    ''' Each editable value has three copies. The cur copy is what the property exposes, the old
    ''' copy is the snapshot taken by BeginEdit and restored by CancelEdit, and the ori copy is set
    ''' by ApplyEdit.
    ''' </summary>
    Private _curBankField As String
    Private _oldBankField As String
    Private _oriBankField As String

    Private _curBankSampleValue As String
    Private _oldBankSampleValue As String
    Private _oriBankSampleValue As String

    Private _curMapSeparator As String
    Private _oldMapSeparator As String
    Private _oriMapSeparator As String

    Private _curMandatory As Boolean
    Private _oldMandatory As Boolean
    Private _oriMandatory As Boolean

    Private _curHeader As Boolean
    Private _oldHeader As Boolean
    Private _oriHeader As Boolean

    Private _curDetail As String
    Private _oldDetail As String
    Private _oriDetail As String

    Private _curTrailer As Boolean
    Private _oldTrailer As Boolean
    Private _oriTrailer As Boolean

    ''' <summary>
    ''' The mapped sources have only a cur collection with no old or ori copy, so BeginEdit and
    ''' CancelEdit never roll back changes to the mapping list.
    ''' </summary>
    Private _curMappedSourceFields As New MapSourceFieldCollection

    Private _curDataType As String
    Private _oldDataType As String
    Private _oriDataType As String

    Private _curDateFormat As String
    Private _oldDateFormat As String
    Private _oriDateFormat As String

    ''' <summary>
    ''' The length is nullable, so an unset length is kept apart from a length of 0 through save,
    ''' load, edit and copy.
    ''' </summary>
    Private _curDataLength As Nullable(Of Integer)
    Private _oldDataLength As Nullable(Of Integer)
    Private _oriDataLength As Nullable(Of Integer)

    Private _curPosition As Integer
    Private _oldPosition As Integer
    Private _oriPosition As Integer

    Private _curDefaultValue As String
    Private _oldDefaultValue As String
    Private _oriDefaultValue As String

    Private _curIncludeDecimal As String
    Private _oldIncludeDecimal As String
    Private _oriIncludeDecimal As String

    Private _curDecimalSeparator As String
    Private _oldDecimalSeparator As String
    Private _oriDecimalSeparator As String

    ''' <summary>
    ''' The created and modified values have only getters here, and nothing in this class assigns
    ''' them except CopyTo. Clone, ReadXml and WriteXml leave them out, so they are not carried
    ''' through a save and load.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As Date

    Private _curModifiedBy As String
    Private _curModifiedDate As Date

    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date


#End Region
    ''' <summary>
    ''' VB runs field initializers before the rest of the constructor, so the mapped-source
    ''' collection already exists when Initialize runs the new rule for the first time.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Builds a tag of the form [M or O][placement letters]name. For example, with Mandatory True,
    ''' Header True, Detail "Payment", Trailer False and BankField "Amount", the result is
    ''' "[M][Hp]Amount". With Mandatory False, Detail "Yes" and Trailer True, the result is
    ''' "[O][DT]Amount".
    ''' </summary>
    Public ReadOnly Property BankFieldExt() As String
        Get
            Dim ReturnValue As String = ""
            ReturnValue &= IIf(Header, "H", "")
            ' Detail is compared exactly against each known value, so at most one detail letter is
            ' added. A Detail value not listed here adds no letter.
            ReturnValue &= IIf(Detail = "Yes", "D", "")
            ReturnValue &= IIf(Detail = "Transaction", "t", "")
            ReturnValue &= IIf(Detail = "Advice", "a", "")
            ReturnValue &= IIf(Detail = "Payment", "p", "")
            ReturnValue &= IIf(Detail = "WHT", "w", "")
            ReturnValue &= IIf(Detail = "Invoice", "i", "")
            ReturnValue &= IIf(Trailer, "T", "")
            ' Wraps the collected letters between the mandatory flag and the field name. The
            ' brackets are still written when no placement letter applies, for example
            ' "[O][]Amount".
            ReturnValue = String.Format("[{0}][{1}]{2}", IIf(Mandatory, "M", "O"), ReturnValue, BankField)
            Return ReturnValue
        End Get
    End Property
    ''' <summary>
    ''' Joins the names of the mapped sources with "||". For the names A and B, the loop gives
    ''' "A||B||" and the trim gives "A||B". An empty collection gives an empty string.
    ''' </summary>
    Public ReadOnly Property MappedFields() As String
        Get
            Dim ReturnValue As String = ""
            For Each objMapSourceField As MapSourceField In MappedSourceFields
                ReturnValue &= objMapSourceField.SourceFieldName & "||"
            Next
            ' Each name is followed by "||", so a non-empty result always ends with it. Cutting
            ' the last two characters removes only that final separator.
            If ReturnValue.IndexOf("||") <> -1 Then
                ReturnValue = ReturnValue.Substring(0, ReturnValue.Length - 2)
            End If
            Return ReturnValue
        End Get
    End Property

    ''' <summary>
    ''' Joins the mapped source values with MapSeparator, skipping the separator after empty or
    ''' Nothing values. For the values "X", "" and "Y" with separator "-", the loop gives "X-Y-" and
    ''' the trim gives "X-Y".
    ''' </summary>
    Public ReadOnly Property MappedValues() As String
        Get
            Dim ReturnValue As String = ""
            For Each objMapSourceField As MapSourceField In MappedSourceFields
                If Not IsNothingOrEmptyString(objMapSourceField.SourceFieldValue) Then
                    ReturnValue &= objMapSourceField.SourceFieldValue & MapSeparator
                Else
                    ReturnValue &= objMapSourceField.SourceFieldValue
                End If
            Next
            ' The trailing separator is removed only when the separator is set, non-empty and
            ' present in the text. With a Nothing or empty separator, the values are simply joined
            ' together.
            If Not MapSeparator Is Nothing Then
                If MapSeparator <> String.Empty And ReturnValue.IndexOf(MapSeparator) <> -1 Then
                    ' This cuts MapSeparator.Length characters from the end, which is the
                    ' separator appended after the last non-empty value. For a two-character
                    ' separator such as "; ", the last two characters are removed.
                    ReturnValue = ReturnValue.Substring(0, ReturnValue.Length - MapSeparator.Length)
                End If
            End If
            Return ReturnValue
        End Get
    End Property
#Region "Public Properties"
    Public Property BankField() As String
        Get
            Return _curBankField
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before comparing, so "Amount " and "Amount" count as the same
            ' and cause no notification. VB string comparison treats Nothing and "" as equal, so
            ' changing between them stores nothing and raises nothing. This holds for every string
            ' setter here.
            If Not Value Is Nothing Then Value = Value.Trim
            If _curBankField <> Value Then
                _curBankField = Value
                OnPropertyChanged("BankField")
            End If
        End Set
    End Property

    Public Property BankSampleValue() As String
        Get
            Return _curBankSampleValue
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then Value = Value.Trim
            If _curBankSampleValue <> Value Then
                _curBankSampleValue = Value
                OnPropertyChanged("BankSampleValue")
            End If
        End Set
    End Property

    Public Property MapSeparator() As String
        Get
            Return _curMapSeparator
        End Get
        Set(ByVal Value As String)
            ' Unlike most string setters, this one does not trim, so a separator made of spaces,
            ' or with spaces around it, is stored as given and used that way by MappedValues.
            If _curMapSeparator <> Value Then
                _curMapSeparator = Value
                OnPropertyChanged("MapSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mandatory is one of the three conditions checked by the MapExists rule. Setting it to True
    ''' on a field with no mapping and no translator setting makes that rule fail on the next
    ''' validation.
    ''' </summary>
    Public Property Mandatory() As Boolean
        Get
            Return _curMandatory
        End Get
        Set(ByVal Value As Boolean)
            If _curMandatory <> Value Then
                _curMandatory = Value
                OnPropertyChanged("Mandatory")
            End If
        End Set
    End Property

    Public Property Header() As Boolean
        Get
            Return _curHeader
        End Get
        Set(ByVal Value As Boolean)
            If _curHeader <> Value Then
                _curHeader = Value
                OnPropertyChanged("Header")
            End If
        End Set
    End Property

    Public Property Detail() As String
        Get
            Return _curDetail
        End Get
        Set(ByVal Value As String)
            ' Detail is trimmed, so BankFieldExt can match it exactly against values such as
            ' "Payment" even when the input has surrounding spaces.
            If Not Value Is Nothing Then Value = Value.Trim
            If _curDetail <> Value Then
                _curDetail = Value
                OnPropertyChanged("Detail")
            End If
        End Set
    End Property

    Public Property Trailer() As Boolean
        Get
            Return _curTrailer
        End Get
        Set(ByVal Value As Boolean)
            If _curTrailer <> Value Then
                _curTrailer = Value
                OnPropertyChanged("Trailer")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only a getter is offered, so callers change the mapping by editing this collection in place.
    ''' That is why MappingChanged exists to announce such changes.
    ''' </summary>
    Public ReadOnly Property MappedSourceFields() As MapSourceFieldCollection
        Get
            Return _curMappedSourceFields
        End Get
    End Property

    Public Property DataType() As String
        Get
            Return _curDataType
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then Value = Value.Trim
            If _curDataType <> Value Then
                _curDataType = Value
                OnPropertyChanged("DataType")
            End If
        End Set
    End Property

    Public Property DateFormat() As String
        Get
            Return _curDateFormat
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then Value = Value.Trim
            If _curDateFormat <> Value Then
                _curDateFormat = Value
                OnPropertyChanged("DateFormat")
            End If
        End Set
    End Property

    Public Property DataLength() As Nullable(Of Integer)
        Get
            Return _curDataLength
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            ' A Nullable cannot be compared directly with <> here, because a comparison involving
            ' an empty value yields Nothing rather than True or False. The setter therefore
            ' handles three cases: when both values are set, it compares them; when both are
            ' empty, it does nothing; and when only one is set, it always stores the value and
            ' notifies.
            If _curDataLength.HasValue And Value.HasValue Then
                If _curDataLength.Value <> Value.Value Then
                    _curDataLength = Value
                    OnPropertyChanged("DataLength")
                End If
            ElseIf _curDataLength.HasValue = False And Value.HasValue = False Then
                'do nothing, both are nothing
            Else
                _curDataLength = Value
                OnPropertyChanged("DataLength")
            End If
        End Set
    End Property

    Public Property Position() As Integer
        Get
            Return _curPosition
        End Get
        Set(ByVal Value As Integer)
            If _curPosition <> Value Then
                _curPosition = Value
                OnPropertyChanged("Position")
            End If
        End Set
    End Property

    Public Property DefaultValue() As String
        Get
            Return _curDefaultValue
        End Get
        Set(ByVal Value As String)
            ' DefaultValue is stored untrimmed, so leading and trailing spaces in a default value
            ' are kept.
            If _curDefaultValue <> Value Then
                _curDefaultValue = Value
                OnPropertyChanged("DefaultValue")
            End If
        End Set
    End Property

    Public Property IncludeDecimal() As String
        Get
            Return _curIncludeDecimal
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then Value = Value.Trim
            If _curIncludeDecimal <> Value Then
                _curIncludeDecimal = Value
                OnPropertyChanged("IncludeDecimal")
            End If
        End Set
    End Property

    Public Property DecimalSeparator() As String
        Get
            Return _curDecimalSeparator
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then Value = Value.Trim
            If _curDecimalSeparator <> Value Then
                _curDecimalSeparator = Value
                OnPropertyChanged("DecimalSeparator")
            End If
        End Set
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
#End Region
#Region "Object Methods"
    ''' <summary>
    ''' Copies every cur value into its ori copy. The old snapshot, the mapped sources and the
    ''' created/modified values are left unchanged.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriBankField = _curBankField
        _oriBankSampleValue = _curBankSampleValue
        _oriMapSeparator = _curMapSeparator
        _oriMandatory = _curMandatory
        _oriHeader = _curHeader
        _oriDetail = _curDetail
        _oriTrailer = _curTrailer
        _oriDataType = _curDataType
        _oriDateFormat = _curDateFormat
        _oriDataLength = _curDataLength
        _oriPosition = _curPosition
        _oriDefaultValue = _curDefaultValue
        _oriIncludeDecimal = _curIncludeDecimal
        _oriDecimalSeparator = _curDecimalSeparator
    End Sub

    ''' <summary>
    ''' Takes the snapshot that CancelEdit restores. Calling BeginEdit again replaces the earlier
    ''' snapshot, so edits are not nested.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldBankField = _curBankField
        _oldBankSampleValue = _curBankSampleValue
        _oldMapSeparator = _curMapSeparator
        _oldMandatory = _curMandatory
        _oldHeader = _curHeader
        _oldDetail = _curDetail
        _oldTrailer = _curTrailer
        _oldDataType = _curDataType
        _oldDateFormat = _curDateFormat
        _oldDataLength = _curDataLength
        _oldPosition = _curPosition
        _oldDefaultValue = _curDefaultValue
        _oldIncludeDecimal = _curIncludeDecimal
        _oldDecimalSeparator = _curDecimalSeparator
    End Sub

    ''' <summary>
    ''' Restores the values from the last BeginEdit. If BeginEdit was never called, it resets them
    ''' to the field defaults of Nothing, False and 0. It writes the fields directly, so no
    ''' property-changed notifications are raised for the restored values.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curBankField = _oldBankField
        _curBankSampleValue = _oldBankSampleValue
        _curMapSeparator = _oldMapSeparator
        _curMandatory = _oldMandatory
        _curHeader = _oldHeader
        _curDetail = _oldDetail
        _curTrailer = _oldTrailer
        _curDataType = _oldDataType
        _curDateFormat = _oldDateFormat
        _curDataLength = _oldDataLength
        _curPosition = _oldPosition
        _curDefaultValue = _oldDefaultValue
        _curIncludeDecimal = _oldIncludeDecimal
        _curDecimalSeparator = _oldDecimalSeparator

    End Sub
#End Region
#Region "Serialization Methods"
    ''' <summary>
    ''' Elements are read in a fixed sequence that must match WriteXml exactly, including the mapped
    ''' source fields between the Trailer and DataType triples. Changing the order or adding a field
    ''' on one side only means files written in the other order will not load. Any exception is
    ''' shown in a message box and then rethrown, so a partially read object is not treated as
    ''' loaded.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Try
            ' The base class part is read first, because WriteXml writes the base part before this
            ' class's elements. The reader must be in the same position on both sides.
            MyBase.ReadXml(reader)
            _curBankField = ReadXMLElement(reader, "_curBankField")
            _oldBankField = ReadXMLElement(reader, "_oldBankField")
            _oriBankField = ReadXMLElement(reader, "_oriBankField")

            _curBankSampleValue = ReadXMLElement(reader, "_curBankSampleValue")
            _oldBankSampleValue = ReadXMLElement(reader, "_oldBankSampleValue")
            _oriBankSampleValue = ReadXMLElement(reader, "_oriBankSampleValue")

            _curMapSeparator = ReadXMLElement(reader, "_curMapSeparator")
            _oldMapSeparator = ReadXMLElement(reader, "_oldMapSeparator")
            _oriMapSeparator = ReadXMLElement(reader, "_oriMapSeparator")

            _curMandatory = ReadXMLElement(reader, "_curMandatory")
            _oldMandatory = ReadXMLElement(reader, "_oldMandatory")
            _oriMandatory = ReadXMLElement(reader, "_oriMandatory")

            _curHeader = ReadXMLElement(reader, "_curHeader")
            _oldHeader = ReadXMLElement(reader, "_oldHeader")
            _oriHeader = ReadXMLElement(reader, "_oriHeader")

            _curDetail = ReadXMLElement(reader, "_curDetail")
            _oldDetail = ReadXMLElement(reader, "_oldDetail")
            _oriDetail = ReadXMLElement(reader, "_oriDetail")

            _curTrailer = ReadXMLElement(reader, "_curTrailer")
            _oldTrailer = ReadXMLElement(reader, "_oldTrailer")
            _oriTrailer = ReadXMLElement(reader, "_oriTrailer")

            'Child business object properties
            _curMappedSourceFields.ReadXml(reader)

            _curDataType = ReadXMLElement(reader, "_curDataType")
            _oldDataType = ReadXMLElement(reader, "_oldDataType")
            _oriDataType = ReadXMLElement(reader, "_oriDataType")

            _curDateFormat = ReadXMLElement(reader, "_curDateFormat")
            _oldDateFormat = ReadXMLElement(reader, "_oldDateFormat")
            _oriDateFormat = ReadXMLElement(reader, "_oriDateFormat")

            _curDataLength = ReadXMLElement(reader, "_curDataLength")
            _oldDataLength = ReadXMLElement(reader, "_oldDataLength")
            _oriDataLength = ReadXMLElement(reader, "_oriDataLength")

            _curPosition = ReadXMLElement(reader, "_curPosition")
            _oldPosition = ReadXMLElement(reader, "_oldPosition")
            _oriPosition = ReadXMLElement(reader, "_oriPosition")

            _curDefaultValue = ReadXMLElement(reader, "_curDefaultValue")
            _oldDefaultValue = ReadXMLElement(reader, "_oldDefaultValue")
            _oriDefaultValue = ReadXMLElement(reader, "_oriDefaultValue")

            _curIncludeDecimal = ReadXMLElement(reader, "_curIncludeDecimal")
            _oldIncludeDecimal = ReadXMLElement(reader, "_oldIncludeDecimal")
            _oriIncludeDecimal = ReadXMLElement(reader, "_oriIncludeDecimal")

            _curDecimalSeparator = ReadXMLElement(reader, "_curDecimalSeparator")
            _oldDecimalSeparator = ReadXMLElement(reader, "_oldDecimalSeparator")
            _oriDecimalSeparator = ReadXMLElement(reader, "_oriDecimalSeparator")

            ' Consumes the closing tag of this object's element, so the reader is left after it
            ' for whatever follows in the stream.
            reader.ReadEndElement()
        Catch ex As Exception
            ' The message is shown before rethrowing, so the user sees the error even if the
            ' caller also handles the exception.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes the base part and then every triple, in the exact order ReadXml expects, with the
    ''' mapped source collection between Trailer and DataType. The created and modified values are
    ''' not written.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        MyBase.WriteXml(writer)

        WriteXmlElement(writer, "_curBankField", _curBankField)
        WriteXmlElement(writer, "_oldBankField", _oldBankField)
        WriteXmlElement(writer, "_oriBankField", _oriBankField)

        WriteXmlElement(writer, "_curBankSampleValue", _curBankSampleValue)
        WriteXmlElement(writer, "_oldBankSampleValue", _oldBankSampleValue)
        WriteXmlElement(writer, "_oriBankSampleValue", _oriBankSampleValue)

        WriteXmlElement(writer, "_curMapSeparator", _curMapSeparator)
        WriteXmlElement(writer, "_oldMapSeparator", _oldMapSeparator)
        WriteXmlElement(writer, "_oriMapSeparator", _oriMapSeparator)

        WriteXmlElement(writer, "_curMandatory", _curMandatory)
        WriteXmlElement(writer, "_oldMandatory", _oldMandatory)
        WriteXmlElement(writer, "_oriMandatory", _oriMandatory)

        WriteXmlElement(writer, "_curHeader", _curHeader)
        WriteXmlElement(writer, "_oldHeader", _oldHeader)
        WriteXmlElement(writer, "_oriHeader", _oriHeader)

        WriteXmlElement(writer, "_curDetail", _curDetail)
        WriteXmlElement(writer, "_oldDetail", _oldDetail)
        WriteXmlElement(writer, "_oriDetail", _oriDetail)

        WriteXmlElement(writer, "_curTrailer", _curTrailer)
        WriteXmlElement(writer, "_oldTrailer", _oldTrailer)
        WriteXmlElement(writer, "_oriTrailer", _oriTrailer)

        'Child business object properties
        _curMappedSourceFields.WriteXml(writer)

        WriteXmlElement(writer, "_curDataType", _curDataType)
        WriteXmlElement(writer, "_oldDataType", _oldDataType)
        WriteXmlElement(writer, "_oriDataType", _oriDataType)

        WriteXmlElement(writer, "_curDateFormat", _curDateFormat)
        WriteXmlElement(writer, "_oldDateFormat", _oldDateFormat)
        WriteXmlElement(writer, "_oriDateFormat", _oriDateFormat)

        WriteXmlElement(writer, "_curDataLength", _curDataLength)
        WriteXmlElement(writer, "_oldDataLength", _oldDataLength)
        WriteXmlElement(writer, "_oriDataLength", _oriDataLength)

        WriteXmlElement(writer, "_curPosition", _curPosition)
        WriteXmlElement(writer, "_oldPosition", _oldPosition)
        WriteXmlElement(writer, "_oriPosition", _oriPosition)

        WriteXmlElement(writer, "_curDefaultValue", _curDefaultValue)
        WriteXmlElement(writer, "_oldDefaultValue", _oldDefaultValue)
        WriteXmlElement(writer, "_oriDefaultValue", _oriDefaultValue)

        WriteXmlElement(writer, "_curIncludeDecimal", _curIncludeDecimal)
        WriteXmlElement(writer, "_oldIncludeDecimal", _oldIncludeDecimal)
        WriteXmlElement(writer, "_oriIncludeDecimal", _oriIncludeDecimal)

        WriteXmlElement(writer, "_curDecimalSeparator", _curDecimalSeparator)
        WriteXmlElement(writer, "_oldDecimalSeparator", _oldDecimalSeparator)
        WriteXmlElement(writer, "_oriDecimalSeparator", _oriDecimalSeparator)
    End Sub

    Public Sub SaveToFile(ByVal filename As String)

        ' Only a top-level object may be written to its own file, and a child object throws before
        ' any file is touched.
        If IsChild Then Throw New Exception("Unable to save child object")

        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(MapBankField))
        ' FileMode.Create replaces an existing file. If Serialize fails, the Finally block still
        ' closes the stream, and the file keeps whatever was written before the failure.
        Dim writer As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create)
        Try
            x.Serialize(writer, Me)
        Finally
            writer.Close()
        End Try
    End Sub

    Public Sub LoadFromFile(ByVal filename As String)

        ' Like SaveToFile, this refuses to run on a child object. FileMode.Open throws when the
        ' file does not exist, before any state of this object changes.
        If IsChild Then Throw New Exception("Unable to load child object")

        Dim x As New System.Xml.Serialization.XmlSerializer(GetType(MapBankField))
        Dim reader As IO.FileStream = IO.File.Open(filename, IO.FileMode.Open)
        Dim d As MapBankField = Nothing
        Try
            ' The file is deserialized into a separate instance first. If reading fails, the
            ' exception leaves this method before Clone runs, so this object keeps its current
            ' values.
            d = DirectCast(x.Deserialize(reader), MapBankField)
        Finally
            reader.Close()
        End Try
        ' Copies the loaded state into this instance, so existing references to it see the loaded
        ' data. Validation then runs again, so the rule results match the loaded values rather
        ' than the previous ones.
        Me.Clone(d)
        Me.Validate()

    End Sub

    ''' <summary>
    ''' The base state is copied first, and then every triple from obj. obj must be a MapBankField,
    ''' or DirectCast throws. The created and modified values are not copied here.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)

        MyBase.Clone(obj)
        Dim d As MapBankField = DirectCast(obj, MapBankField)
        Me._curBankField = d._curBankField
        Me._oldBankField = d._oldBankField
        Me._oriBankField = d._oriBankField

        Me._curBankSampleValue = d._curBankSampleValue
        Me._oldBankSampleValue = d._oldBankSampleValue
        Me._oriBankSampleValue = d._oriBankSampleValue

        Me._curMapSeparator = d._curMapSeparator
        Me._oldMapSeparator = d._oldMapSeparator
        Me._oriMapSeparator = d._oriMapSeparator

        Me._curMandatory = d._curMandatory
        Me._oldMandatory = d._oldMandatory
        Me._oriMandatory = d._oriMandatory

        Me._curHeader = d._curHeader
        Me._oldHeader = d._oldHeader
        Me._oriHeader = d._oriHeader

        Me._curDetail = d._curDetail
        Me._oldDetail = d._oldDetail
        Me._oriDetail = d._oriDetail

        Me._curTrailer = d._curTrailer
        Me._oldTrailer = d._oldTrailer
        Me._oriTrailer = d._oriTrailer

        ' The source's collection object is taken over as is, so both instances refer to the same
        ' mapped-source collection afterwards. CopyTo builds new items instead.
        Me._curMappedSourceFields = d._curMappedSourceFields

        Me._curDataType = d._curDataType
        Me._oldDataType = d._oldDataType
        Me._oriDataType = d._oriDataType

        Me._curDateFormat = d._curDateFormat
        Me._oldDateFormat = d._oldDateFormat
        Me._oriDateFormat = d._oriDateFormat

        Me._curDataLength = d._curDataLength
        Me._oldDataLength = d._oldDataLength
        Me._oriDataLength = d._oriDataLength

        Me._curPosition = d._curPosition
        Me._oldPosition = d._oldPosition
        Me._oriPosition = d._oriPosition

        Me._curDefaultValue = d._curDefaultValue
        Me._oldDefaultValue = d._oldDefaultValue
        Me._oriDefaultValue = d._oriDefaultValue

        Me._curIncludeDecimal = d._curIncludeDecimal
        Me._oldIncludeDecimal = d._oldIncludeDecimal
        Me._oriIncludeDecimal = d._oriIncludeDecimal

        Me._curDecimalSeparator = d._curDecimalSeparator
        Me._oldDecimalSeparator = d._oldDecimalSeparator
        Me._oriDecimalSeparator = d._oriDecimalSeparator

    End Sub



#End Region
#Region "Validation"
    ''' <summary>
    ''' Runs every rule registered with the engine, which in this class is the MapExists rule added
    ''' by Initialize.
    ''' </summary>
    Public Overrides Sub Validate()
        ValidationEngine.Validate()
    End Sub

    Public Overrides ReadOnly Property IsValid() As Boolean
        Get
            ' The answer comes only from the engine's last result, so a change made after the last
            ' Validate call is not reflected until Validate runs again.
            If ValidationEngine.IsValid = False Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' BankFieldExt is computed and has no setter, and the MapExists rule is registered under that
    ''' name. Callers use this method to raise a change for that name after editing the mapping or
    ''' flags.
    ''' </summary>
    Public Sub MappingChanged()
        OnPropertyChanged("BankFieldExt")
    End Sub

    ''' <summary>
    ''' Copies every triple, the created/modified values and the mapped sources into
    ''' duplicateBankField, which must not be Nothing. The target's existing mapped sources are not
    ''' cleared, so the copies are appended after them.
    ''' </summary>
    Public Sub CopyTo(ByRef duplicateBankField As MapBankField)

        With duplicateBankField
            'copy object values
            ._curBankField = Me._curBankField
            ._oldBankField = Me._oldBankField
            ._oriBankField = Me._oriBankField

            ._curBankSampleValue = Me._curBankSampleValue
            ._oldBankSampleValue = Me._oldBankSampleValue
            ._oriBankSampleValue = Me._oriBankSampleValue

            ._curMapSeparator = Me._curMapSeparator
            ._oldMapSeparator = Me._oldMapSeparator
            ._oriMapSeparator = Me._oriMapSeparator

            ._curMandatory = Me._curMandatory
            ._oldMandatory = Me._oldMandatory
            ._oriMandatory = Me._oriMandatory

            ._curHeader = Me._curHeader
            ._oldHeader = Me._oldHeader
            ._oriHeader = Me._oriHeader

            ._curDetail = Me._curDetail
            ._oldDetail = Me._oldDetail
            ._oriDetail = Me._oriDetail

            ._curTrailer = Me._curTrailer
            ._oldTrailer = Me._oldTrailer
            ._oriTrailer = Me._oriTrailer

            ' Each mapped source gets a new MapSourceField filled through its own CopyTo, so later
            ' edits to the duplicate's entries do not change this object's entries.
            For Each objSource As MapSourceField In Me._curMappedSourceFields
                Dim newObjSource As New MapSourceField
                objSource.CopyTo(newObjSource)
                ._curMappedSourceFields.Add(newObjSource)
            Next

            ._curDataType = Me._curDataType
            ._oldDataType = Me._oldDataType
            ._oriDataType = Me._oriDataType

            ._curDateFormat = Me._curDateFormat
            ._oldDateFormat = Me._oldDateFormat
            ._oriDateFormat = Me._oriDateFormat

            ._curDataLength = Me._curDataLength
            ._oldDataLength = Me._oldDataLength
            ._oriDataLength = Me._oriDataLength

            ._curPosition = Me._curPosition
            ._oldPosition = Me._oldPosition
            ._oriPosition = Me._oriPosition

            ._curDefaultValue = Me._curDefaultValue
            ._oldDefaultValue = Me._oldDefaultValue
            ._oriDefaultValue = Me._oriDefaultValue

            ._curIncludeDecimal = Me._curIncludeDecimal
            ._oldIncludeDecimal = Me._oldIncludeDecimal
            ._oriIncludeDecimal = Me._oriIncludeDecimal

            ._curDecimalSeparator = Me._curDecimalSeparator
            ._oldDecimalSeparator = Me._oldDecimalSeparator
            ._oriDecimalSeparator = Me._oriDecimalSeparator

            ._curCreatedBy = Me._curCreatedBy
            ._curCreatedDate = Me._curCreatedDate
            ._curModifiedBy = Me._curModifiedBy
            ._curModifiedDate = Me._curModifiedDate
            ._oriModifiedBy = Me._oriModifiedBy
            ._oriModifiedDate = Me._oriModifiedDate
        End With
    End Sub
    ''' <summary>
    ''' Called from the constructor. It registers MapExists under the property name "BankFieldExt"
    ''' with the label "Bank Field" and validates at once. A new object has Mandatory False, so that
    ''' first run passes.
    ''' </summary>
    Protected Overrides Sub Initialize()
        ValidationEngine.AddValidationRule(AddressOf MapExists, New ValidationArgs("BankFieldExt", "Bank Field"))
        ValidationEngine.Validate()

    End Sub


    ''' <summary>
    ''' The rule fails only when all three conditions hold: the field is mandatory, no source is
    ''' mapped, and IsTranslated finds no translator setting for BankField. The conditions are
    ''' checked with AndAlso, so IsTranslated runs only for mandatory fields with no mapping. On
    ''' failure the description comes from resource E02000410, formatted with the field name.
    ''' </summary>
    Public Function MapExists(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        If Mandatory AndAlso MappedSourceFields.Count = 0 AndAlso IsTranslated(Me.BankField) = False Then
            e.Description = String.Format(MsgReader.GetString("E02000410"), BankField)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Finds the template container whose MapBankFields is this object's owning collection,
    ''' checking by reference identity with Is. Only a container that holds this exact collection
    ''' counts. If none of the three shared containers holds it, the result is False.
    ''' </summary>
    Public Function IsTranslated(ByVal _BankField As String) As Boolean

        Dim xmlClassObj As ICommonTemplate

        ' The containers are tried in a fixed order: text, then Excel, then Swift. The first one
        ' that is set and owns MyCollection is used.
        If IsNothing(CommonTemplateTextDetail.DataContainer) = False AndAlso CommonTemplateTextDetail.DataContainer.MapBankFields Is MyCollection Then
            xmlClassObj = CommonTemplateTextDetail.DataContainer
        ElseIf IsNothing(CommonTemplateExcelDetail.DataContainer) = False AndAlso CommonTemplateExcelDetail.DataContainer.MapBankFields Is MyCollection Then
            xmlClassObj = CommonTemplateExcelDetail.DataContainer
        ElseIf IsNothing(SwiftTemplate.DataContainer) = False AndAlso SwiftTemplate.DataContainer.MapBankFields Is MyCollection Then
            xmlClassObj = SwiftTemplate.DataContainer
        Else
            Return False
        End If

        For Each _TranslateSetting As TranslatorSetting In xmlClassObj.TranslatorSettings
            ' Returns True on the first translator setting whose BankFieldName equals the given
            ' name under VB string comparison. An empty settings list gives False.
            If _TranslateSetting.BankFieldName = _BankField Then
                Return True
            End If
        Next
        Return False

    End Function
#End Region

End Class
