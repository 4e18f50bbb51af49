' Holds the definition of one data field in a master template: its position, name, data type,
' length, date and decimal formatting, default and sample values, and header, detail and trailer
' settings, with rules that check these values against each other. Each editable value lives in
' three fields: the current value that the properties read and write, a snapshot that BeginEdit
' takes and CancelEdit restores, and a copy that ApplyEdit stores. Setters raise change notices,
' and OnPropertyChanged re-announces the properties whose rules depend on the one that changed.
' The constructor registers the validation rules and validates at once. SaveToFile and
' LoadFromFile move the whole state through XmlSerializer; ReadXml and WriteXml list the fields in
' one shared order, and loading goes through a fresh instance that is then cloned into this one.
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' Represents the ZALVALIX.MAGIC.MasterTemplateFixedDetail class.
''' </summary>
<Serializable()> _
Public Class MasterTemplateFixedDetail
    Inherits BusinessBase

    ''' <summary>
    ''' Shared by all instances. The rule functions look up their message text here by rule code,
    ''' such as "E01010050", and String.Format puts the property's friendly name into it. The
    ''' resources come from the named resource set in the assembly that holds
    ''' ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    ''' <summary>
    ''' Every editable value below follows the same cur/old/ori pattern. cur is what the property
    ''' exposes, BeginEdit writes old and CancelEdit copies it back, and ApplyEdit writes ori.
    ''' ReadXml, WriteXml and Clone carry all three, so a new field needs entries in each of them,
    ''' in the same order in ReadXml and WriteXml.
    ''' </summary>
    Private _curPosition As Integer
    Private _oldPosition As Integer
    Private _oriPosition As Integer
    Private _curFieldName As String
    Private _oldFieldName As String
    Private _oriFieldName As String
    Private _curDataType As String
    Private _oldDataType As String
    Private _oriDataType As String
    Private _curDateFormat As String
    Private _oldDateFormat As String
    Private _oriDateFormat As String
    ''' <summary>
    ''' Nullable, so that a length that was never entered can be told apart from 0. Most rules that
    ''' use the length skip their check when it has no value, while E01010080 rejects an entered 0.
    ''' </summary>
    Private _curDataLength As Nullable(Of Integer)
    Private _oldDataLength As Nullable(Of Integer)
    Private _oriDataLength As Nullable(Of Integer)
    Private _curMandatory As Boolean
    Private _oldMandatory As Boolean
    Private _oriMandatory As Boolean
    Private _curDefaultValue As String
    Private _oldDefaultValue As String
    Private _oriDefaultValue As String
    Private _curIncludeDecimal As String
    Private _oldIncludeDecimal As String
    Private _oriIncludeDecimal As String
    Private _curDecimalSeparator As String
    Private _oldDecimalSeparator As String
    Private _oriDecimalSeparator As String
    Private _curDataSample As String
    Private _oldDataSample As String
    Private _oriDataSample As String
    Private _curMapSeparator As String
    Private _oldMapSeparator As String
    Private _oriMapSeparator As String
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
    ''' The audit values have only current fields, plus original copies for the modifier. They are
    ''' exposed read-only and are not carried by ReadXml, WriteXml, Clone or the edit methods.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As Date
    Private _curModifiedBy As String
    Private _curModifiedDate As Date
    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date

    ''' <summary>
    ''' Creates a new instance and sets up its validation rules.
    ''' </summary>
    Public Sub New()
        ' Runs on every construction. That includes the instance XmlSerializer creates through
        ' this public parameterless constructor during LoadFromFile, so that instance also gets
        ' its rules registered and checked.
        Initialize()
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Gets or sets MasterTemplateFixedDetial Position.
    ''' </summary>
    ''' <value>Position of the data field. Default is 0.</value>
    Public Property Position() As Integer
        Get
            Return _curPosition
        End Get
        Set(ByVal value As Integer)
            ' Only a real change is stored and announced, so assigning the same number twice
            ' raises one notice. No range is enforced here, so negative positions are accepted.
            If _curPosition <> value Then
                _curPosition = value
                OnPropertyChanged("Position")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets MasterFileDetail FieldName.
    ''' </summary>
    ''' <value>FieldName of the master template.</value>
    Public Property FieldName() As String
        Get
            Return _curFieldName
        End Get
        Set(ByVal value As String)
            ' Leading and trailing blanks are dropped before the comparison, so " Amount " stores
            ' "Amount" and raises no notice if "Amount" is already held. A Nothing value stays
            ' Nothing.
            If Not value Is Nothing Then value = value.Trim()
            ' VB string comparison treats Nothing and "" as equal, so changing an unset name to ""
            ' neither stores "" nor raises a notice. The other string setters behave the same way.
            If _curFieldName <> value Then
                _curFieldName = value
                OnPropertyChanged("FieldName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A change here also re-announces DateFormat, DataSample, DefaultValue, IncludeDecimal and
    ''' DecimalSeparator through OnPropertyChanged, because the rules for those properties read
    ''' DataType. The rules compare it with "DateTime", "Number" and "Currency".
    ''' </summary>
    Public Property DataType() As String
        Get
            Return _curDataType
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curDataType <> value Then
                _curDataType = value
                OnPropertyChanged("DataType")
            End If
        End Set
    End Property

    ''' <summary>
    ''' E01010060 and E01010070 tie this value to DataType: it is required when DataType is
    ''' "DateTime" and must be blank otherwise. E01010120 also uses it to check date defaults.
    ''' </summary>
    Public Property DateFormat() As String
        Get
            Return _curDateFormat
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curDateFormat <> value Then
                _curDateFormat = value
                OnPropertyChanged("DateFormat")
            End If
        End Set
    End Property

    Public Property DataLength() As Nullable(Of Integer)
        Get
            Return _curDataLength
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ' There are three cases. If both sides have a value, only a different number is stored
            ' and announced. If both are empty, nothing happens. If exactly one side is empty, the
            ' new value is stored and announced. For example, going from no value to 10 takes the
            ' last branch, and setting 10 over 10 takes the first branch and raises no notice.
            If _curDataLength.HasValue And value.HasValue Then
                If _curDataLength.Value <> value.Value Then
                    _curDataLength = value
                    OnPropertyChanged("DataLength")
                End If
            ElseIf Not _curDataLength.HasValue And Not value.HasValue Then
                'Do Nothing
            Else
                _curDataLength = value
                OnPropertyChanged("DataLength")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored and announced only on change; no rule in this class reads it.
    ''' </summary>
    Public Property Mandatory() As Boolean
        Get
            Return _curMandatory
        End Get
        Set(ByVal value As Boolean)
            If _curMandatory <> value Then
                _curMandatory = value
                OnPropertyChanged("Mandatory")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not trimmed, unlike most string setters, so surrounding blanks stay in the value. E01010090
    ''' measures pieces untrimmed, so " abc" counts as 4 characters against DataLength.
    ''' </summary>
    Public Property DefaultValue() As String
        Get
            Return _curDefaultValue
        End Get
        Set(ByVal value As String)
            If _curDefaultValue <> value Then
                _curDefaultValue = value
                OnPropertyChanged("DefaultValue")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed before storing. E01010170 acts on the value "No"; E01010140 and E01010150 only check
    ''' whether it is blank, depending on whether DataType is "Currency". A change re-announces
    ''' DecimalSeparator.
    ''' </summary>
    Public Property IncludeDecimal() As String
        Get
            Return _curIncludeDecimal
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curIncludeDecimal <> value Then
                _curIncludeDecimal = value
                OnPropertyChanged("IncludeDecimal")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Allowed only when DataType is "Currency" and IncludeDecimal is not "No", as E01010160 and
    ''' E01010170 enforce.
    ''' </summary>
    Public Property DecimalSeparator() As String
        Get
            Return _curDecimalSeparator
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curDecimalSeparator <> value Then
                _curDecimalSeparator = value
                OnPropertyChanged("DecimalSeparator")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed, then checked by the same comma-list rules as DefaultValue. E01010210 also applies:
    ''' a sample is allowed only once FieldName, DataType or DataLength is set.
    ''' </summary>
    Public Property DataSample() As String
        Get
            Return _curDataSample
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curDataSample <> value Then
                _curDataSample = value
                OnPropertyChanged("DataSample")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored untrimmed, so blanks are significant; no rule in this class checks it.
    ''' </summary>
    Public Property MapSeparator() As String
        Get
            Return _curMapSeparator
        End Get
        Set(ByVal value As String)
            If _curMapSeparator <> value Then
                _curMapSeparator = value
                OnPropertyChanged("MapSeparator")
            End If
        End Set
    End Property

    Public Property Header() As Boolean
        Get
            Return _curHeader
        End Get
        Set(ByVal value As Boolean)
            If _curHeader <> value Then
                _curHeader = value
                OnPropertyChanged("Header")
            End If
        End Set
    End Property

    Public Property Detail() As String
        Get
            Return _curDetail
        End Get
        Set(ByVal value As String)
            ' Trimmed like FieldName. A StringRequired rule is registered for it in Initialize,
            ' and no other rule here reads it.
            If Not value Is Nothing Then value = value.Trim()
            If _curDetail <> value Then
                _curDetail = value
                OnPropertyChanged("Detail")
            End If
        End Set
    End Property

    Public Property Trailer() As Boolean
        Get
            Return _curTrailer
        End Get
        Set(ByVal value As Boolean)
            If _curTrailer <> value Then
                _curTrailer = value
                OnPropertyChanged("Trailer")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets MasterTemplate Created By.
    ''' </summary>
    ''' <value>Created By of the master template.</value>
    Public ReadOnly Property CreatedBy() As String
        Get
            Return _curCreatedBy
        End Get
    End Property

    ''' <summary>
    ''' Gets MasterTemplate Created Date.
    ''' </summary>
    ''' <value>Created Date of the master template.</value>
    Public ReadOnly Property CreatedDate() As Date
        Get
            Return _curCreatedDate
        End Get
    End Property

    ''' <summary>
    ''' Gets MasterTemplate Modified By.
    ''' </summary>
    ''' <value>Modified By of the master template.</value>
    Public ReadOnly Property ModifiedBy() As String
        Get
            Return _curModifiedBy
        End Get
    End Property

    ''' <summary>
    ''' Gets MasterTemplate Modified Date.
    ''' </summary>
    ''' <value>Modified Date of the master template.</value>
    Public ReadOnly Property ModifiedDate() As Date
        Get
            Return _curModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' Gets MasterTemplate Original Modified By.
    ''' </summary>
    ''' <value>Original modified by of the master template.</value>
    Public ReadOnly Property OriginalModifiedBy() As String
        Get
            Return _oriModifiedBy
        End Get
    End Property

    ''' <summary>
    ''' Gets MasterTemplate Original Modified Date.
    ''' </summary>
    ''' <value>Original modified date of the master template.</value>
    Public ReadOnly Property OriginalModifiedDate() As Date
        Get
            Return _oriModifiedDate
        End Get
    End Property
#End Region

#Region " BusinessBase Methods "

    ''' <summary>
    ''' Applies the changes made to the object.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        ' Copies each current value into its ori field to mark the accepted state. The old
        ' snapshot stays as BeginEdit left it, so a later CancelEdit still returns to the
        ' BeginEdit values, not to the applied ones.
        _oriPosition = _curPosition
        _oriFieldName = _curFieldName
        _oriDataType = _curDataType
        _oriDateFormat = _curDateFormat
        _oriDataLength = _curDataLength
        _oriMandatory = _curMandatory
        _oriDefaultValue = _curDefaultValue
        _oriIncludeDecimal = _curIncludeDecimal
        _oriDecimalSeparator = _curDecimalSeparator
        _oriDataSample = _curDataSample
        _oriMapSeparator = _curMapSeparator
        _oriHeader = _curHeader
        _oriDetail = _curDetail
        _oriTrailer = _curTrailer
    End Sub

    ''' <summary>
    ''' Starts tracking changes on the object.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        ' Takes the snapshot that CancelEdit restores, so it must be called before editing. Values
        ' set before the call become the restore point, and calling it again overwrites the
        ' earlier snapshot.
        _oldPosition = _curPosition
        _oldFieldName = _curFieldName
        _oldDataType = _curDataType
        _oldDateFormat = _curDateFormat
        _oldDataLength = _curDataLength
        _oldMandatory = _curMandatory
        _oldDefaultValue = _curDefaultValue
        _oldIncludeDecimal = _curIncludeDecimal
        _oldDecimalSeparator = _curDecimalSeparator
        _oldDataSample = _curDataSample
        _oldMapSeparator = _curMapSeparator
        _oldHeader = _curHeader
        _oldDetail = _curDetail
        _oldTrailer = _curTrailer
    End Sub

    ''' <summary>
    ''' Cancels changes on the object.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        ' Restores from the old fields by writing the private fields directly, so no
        ' property-change notices are raised. Without an earlier BeginEdit, the old fields hold
        ' their defaults (0, Nothing, False), values from an older snapshot or values read from
        ' XML, and those are what come back.
        _curPosition = _oldPosition
        _curFieldName = _oldFieldName
        _curDataType = _oldDataType
        _curDateFormat = _oldDateFormat
        _curDataLength = _oldDataLength
        _curMandatory = _oldMandatory
        _curDefaultValue = _oldDefaultValue
        _curIncludeDecimal = _oldIncludeDecimal
        _curDecimalSeparator = _oldDecimalSeparator
        _curDataSample = _oldDataSample
        _curMapSeparator = _oldMapSeparator
        _curHeader = _oldHeader
        _curDetail = _oldDetail
        _curTrailer = _oldTrailer
    End Sub

#End Region

#Region "Xml Serialization"
    ''' <summary>
    ''' Turns an XML value into an optional integer. Nothing, or text that is blank after trimming,
    ''' gives no value, so "  " becomes Nothing. Other text goes through CType: "12" gives 12, and
    ''' "abc" throws InvalidCastException, which ReadXml reports and rethrows.
    ''' </summary>
    Private Shared Function ToNullableInteger(ByVal value As Object) As Nullable(Of Integer)
        If value Is Nothing OrElse CStr(value).Trim.Length = 0 Then Return Nothing
        Return CType(value, Integer)
    End Function

    ''' <summary>
    ''' Overrides ReadXml.
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadXml(ByVal reader As Xml.XmlReader)
        Try
            ' The base part is read first, matching WriteXml, which writes the base part before
            ' these fields.
            MyBase.ReadXml(reader)
            ' Elements are read in the same order WriteXml writes them. XmlReader only moves
            ' forward, so any field that is added, removed or reordered must be changed in both
            ' methods together.
            _curPosition = ReadXMLElement(reader, "_curPosition")
            _oldPosition = ReadXMLElement(reader, "_oldPosition")
            _oriPosition = ReadXMLElement(reader, "_oriPosition")
            _curFieldName = ReadXMLElement(reader, "_curFieldName")
            _oldFieldName = ReadXMLElement(reader, "_oldFieldName")
            _oriFieldName = ReadXMLElement(reader, "_oriFieldName")
            _curDataType = ReadXMLElement(reader, "_curDataType")
            _oldDataType = ReadXMLElement(reader, "_oldDataType")
            _oriDataType = ReadXMLElement(reader, "_oriDataType")
            _curDateFormat = ReadXMLElement(reader, "_curDateFormat")
            _oldDateFormat = ReadXMLElement(reader, "_oldDateFormat")
            _oriDateFormat = ReadXMLElement(reader, "_oriDateFormat")
            ' The optional lengths go through ToNullableInteger, so a blank element comes back as
            ' no value rather than 0.
            _curDataLength = ToNullableInteger(ReadXMLElement(reader, "_curDataLength"))
            _oldDataLength = ToNullableInteger(ReadXMLElement(reader, "_oldDataLength"))
            _oriDataLength = ToNullableInteger(ReadXMLElement(reader, "_oriDataLength"))
            _curMandatory = ReadXMLElement(reader, "_curMandatory")
            _oldMandatory = ReadXMLElement(reader, "_oldMandatory")
            _oriMandatory = ReadXMLElement(reader, "_oriMandatory")
            _curDefaultValue = ReadXMLElement(reader, "_curDefaultValue")
            _oldDefaultValue = ReadXMLElement(reader, "_oldDefaultValue")
            _oriDefaultValue = ReadXMLElement(reader, "_oriDefaultValue")
            _curIncludeDecimal = ReadXMLElement(reader, "_curIncludeDecimal")
            _oldIncludeDecimal = ReadXMLElement(reader, "_oldIncludeDecimal")
            _oriIncludeDecimal = ReadXMLElement(reader, "_oriIncludeDecimal")
            _curDecimalSeparator = ReadXMLElement(reader, "_curDecimalSeparator")
            _oldDecimalSeparator = ReadXMLElement(reader, "_oldDecimalSeparator")
            _oriDecimalSeparator = ReadXMLElement(reader, "_oriDecimalSeparator")
            _curDataSample = ReadXMLElement(reader, "_curDataSample")
            _oldDataSample = ReadXMLElement(reader, "_oldDataSample")
            _oriDataSample = ReadXMLElement(reader, "_oriDataSample")
            _curMapSeparator = ReadXMLElement(reader, "_curMapSeparator")
            _oldMapSeparator = ReadXMLElement(reader, "_oldMapSeparator")
            _oriMapSeparator = ReadXMLElement(reader, "_oriMapSeparator")
            _curHeader = ReadXMLElement(reader, "_curHeader")
            _oldHeader = ReadXMLElement(reader, "_oldHeader")
            _oriHeader = ReadXMLElement(reader, "_oriHeader")
            _curDetail = ReadXMLElement(reader, "_curDetail")
            _oldDetail = ReadXMLElement(reader, "_oldDetail")
            _oriDetail = ReadXMLElement(reader, "_oriDetail")
            _curTrailer = ReadXMLElement(reader, "_curTrailer")
            _oldTrailer = ReadXMLElement(reader, "_oldTrailer")
            _oriTrailer = ReadXMLElement(reader, "_oriTrailer")
            ' Consumes the closing tag of this object's element, leaving the reader past it for
            ' whatever reads next. It throws if the current node is not that end tag.
            reader.ReadEndElement()
        Catch ex As Exception
            ' A read error is shown in a message box and then passed on to the caller, so a
            ' partly read object is not taken as loaded.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overrides WriteXml.
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteXml(ByVal writer As Xml.XmlWriter)
        ' The base state is written first; ReadXml also reads it back first.
        MyBase.WriteXml(writer)
        WriteXmlElement(writer, "_curPosition", _curPosition)
        WriteXmlElement(writer, "_oldPosition", _oldPosition)
        WriteXmlElement(writer, "_oriPosition", _oriPosition)
        WriteXmlElement(writer, "_curFieldName", _curFieldName)
        WriteXmlElement(writer, "_oldFieldName", _oldFieldName)
        WriteXmlElement(writer, "_oriFieldName", _oriFieldName)
        WriteXmlElement(writer, "_curDataType", _curDataType)
        WriteXmlElement(writer, "_oldDataType", _oldDataType)
        WriteXmlElement(writer, "_oriDataType", _oriDataType)
        WriteXmlElement(writer, "_curDateFormat", _curDateFormat)
        WriteXmlElement(writer, "_oldDateFormat", _oldDateFormat)
        WriteXmlElement(writer, "_oriDateFormat", _oriDateFormat)
        ' The optional lengths are passed as Nullable(Of Integer), and ReadXml turns blank values
        ' back into no value.
        WriteXmlElement(writer, "_curDataLength", _curDataLength)
        WriteXmlElement(writer, "_oldDataLength", _oldDataLength)
        WriteXmlElement(writer, "_oriDataLength", _oriDataLength)
        WriteXmlElement(writer, "_curMandatory", _curMandatory)
        WriteXmlElement(writer, "_oldMandatory", _oldMandatory)
        WriteXmlElement(writer, "_oriMandatory", _oriMandatory)
        WriteXmlElement(writer, "_curDefaultValue", _curDefaultValue)
        WriteXmlElement(writer, "_oldDefaultValue", _oldDefaultValue)
        WriteXmlElement(writer, "_oriDefaultValue", _oriDefaultValue)
        WriteXmlElement(writer, "_curIncludeDecimal", _curIncludeDecimal)
        WriteXmlElement(writer, "_oldIncludeDecimal", _oldIncludeDecimal)
        WriteXmlElement(writer, "_oriIncludeDecimal", _oriIncludeDecimal)
        WriteXmlElement(writer, "_curDecimalSeparator", _curDecimalSeparator)
        WriteXmlElement(writer, "_oldDecimalSeparator", _oldDecimalSeparator)
        WriteXmlElement(writer, "_oriDecimalSeparator", _oriDecimalSeparator)
        WriteXmlElement(writer, "_curDataSample", _curDataSample)
        WriteXmlElement(writer, "_oldDataSample", _oldDataSample)
        WriteXmlElement(writer, "_oriDataSample", _oriDataSample)
        WriteXmlElement(writer, "_curMapSeparator", _curMapSeparator)
        WriteXmlElement(writer, "_oldMapSeparator", _oldMapSeparator)
        WriteXmlElement(writer, "_oriMapSeparator", _oriMapSeparator)
        WriteXmlElement(writer, "_curHeader", _curHeader)
        WriteXmlElement(writer, "_oldHeader", _oldHeader)
        WriteXmlElement(writer, "_oriHeader", _oriHeader)
        WriteXmlElement(writer, "_curDetail", _curDetail)
        WriteXmlElement(writer, "_oldDetail", _oldDetail)
        WriteXmlElement(writer, "_oriDetail", _oriDetail)
        WriteXmlElement(writer, "_curTrailer", _curTrailer)
        WriteXmlElement(writer, "_oldTrailer", _oldTrailer)
        WriteXmlElement(writer, "_oriTrailer", _oriTrailer)
    End Sub

    ''' <summary>
    ''' Save the object structure to file.
    ''' </summary>
    ''' <param name="filename">Name of the file.</param>
    ''' <remarks></remarks>
    Public Sub SaveToFile(ByVal filename As String)
        ' Only a top-level object may be saved on its own. A child raises an exception before any
        ' file is touched.
        If IsChild Then
            Throw New Exception("Unable to save child object")
        End If
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(MasterTemplateFixedDetail))
        ' FileMode.Create replaces any existing file, so its old contents are gone as soon as the
        ' stream opens, even if serialization then fails.
        Dim writer As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create)
        Try
            serializer.Serialize(writer, Me)
        Finally
            ' Closing in Finally releases the file whether or not Serialize throws; any exception
            ' still reaches the caller.
            writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Load the object structure to file.
    ''' </summary>
    ''' <param name="filename">Name of the file.</param>
    ''' <remarks></remarks>
    Public Sub LoadFromFile(ByVal filename As String)
        ' Same child guard as SaveToFile, checked before the file is opened.
        If IsChild Then
            Throw New Exception("Unable to load child object")
        End If
        Dim newMasterTemplateFixedDetail As MasterTemplateFixedDetail
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(MasterTemplateFixedDetail))
        ' FileMode.Open requires the file to exist and throws if it does not, before anything in
        ' this object changes.
        Dim reader As IO.FileStream = IO.File.Open(filename, IO.FileMode.Open)
        'first create a new object from the file
        Try
            ' Deserialization builds a separate instance, so a bad file leaves this object
            ' untouched. The exception is passed on after the stream is closed.
            newMasterTemplateFixedDetail = CType(serializer.Deserialize(reader), MasterTemplateFixedDetail)
        Finally
            reader.Close()
        End Try
        'next copy the values into the current object
        Clone(newMasterTemplateFixedDetail)
        ' The rules run again over the copied values, because the field copies in Clone raise no
        ' change notices.
        Validate()
    End Sub
#End Region

#Region " Cloning "
    ''' <summary>
    ''' Clones the current object with the supplied object.
    ''' </summary>
    ''' <param name="obj">Source object.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        ' The base state is copied first, then the three layers of every field below.
        MyBase.Clone(obj)
        Dim fromObj As MasterTemplateFixedDetail
        ' CType throws InvalidCastException when the source is a different BusinessBase type.
        fromObj = CType(obj, MasterTemplateFixedDetail)
        ' cur, old and ori are all copied, so the source's pending edit and applied state carry
        ' over. Sharing string references cannot let one object alter the other's text, since .NET
        ' strings are immutable.
        _curPosition = fromObj._curPosition
        _oldPosition = fromObj._oldPosition
        _oriPosition = fromObj._oriPosition
        _curFieldName = fromObj._curFieldName
        _oldFieldName = fromObj._oldFieldName
        _oriFieldName = fromObj._oriFieldName
        _curDataType = fromObj._curDataType
        _oldDataType = fromObj._oldDataType
        _oriDataType = fromObj._oriDataType
        _curDateFormat = fromObj._curDateFormat
        _oldDateFormat = fromObj._oldDateFormat
        _oriDateFormat = fromObj._oriDateFormat
        _curDataLength = fromObj._curDataLength
        _oldDataLength = fromObj._oldDataLength
        _oriDataLength = fromObj._oriDataLength
        _curMandatory = fromObj._curMandatory
        _oldMandatory = fromObj._oldMandatory
        _oriMandatory = fromObj._oriMandatory
        _curDefaultValue = fromObj._curDefaultValue
        _oldDefaultValue = fromObj._oldDefaultValue
        _oriDefaultValue = fromObj._oriDefaultValue
        _curIncludeDecimal = fromObj._curIncludeDecimal
        _oldIncludeDecimal = fromObj._oldIncludeDecimal
        _oriIncludeDecimal = fromObj._oriIncludeDecimal
        _curDecimalSeparator = fromObj._curDecimalSeparator
        _oldDecimalSeparator = fromObj._oldDecimalSeparator
        _oriDecimalSeparator = fromObj._oriDecimalSeparator
        _curDataSample = fromObj._curDataSample
        _oldDataSample = fromObj._oldDataSample
        _oriDataSample = fromObj._oriDataSample
        _curMapSeparator = fromObj._curMapSeparator
        _oldMapSeparator = fromObj._oldMapSeparator
        _oriMapSeparator = fromObj._oriMapSeparator
        _curHeader = fromObj._curHeader
        _oldHeader = fromObj._oldHeader
        _oriHeader = fromObj._oriHeader
        _curDetail = fromObj._curDetail
        _oldDetail = fromObj._oldDetail
        _oriDetail = fromObj._oriDetail
        _curTrailer = fromObj._curTrailer
        _oldTrailer = fromObj._oldTrailer
        _oriTrailer = fromObj._oriTrailer
    End Sub

#End Region

#Region " PropertyChanges "
    ''' <summary>
    ''' Provides a point to add more code to PropertyChanged.
    ''' </summary>
    ''' <param name="propertyName">Name of the property changed.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPropertyChanged(ByVal propertyName As String)
        ' The base handles the notice first; the calls below then re-announce properties whose
        ' rules read the changed one.
        MyBase.OnPropertyChanged(propertyName)
        If propertyName = "DataType" Then
            ' The calls nest. A DataType change announces DateFormat, DataSample, DefaultValue and
            ' IncludeDecimal; the IncludeDecimal call announces DecimalSeparator, and the next
            ' line announces DecimalSeparator again, so it is raised twice. No branch announces a
            ' property that leads back to an earlier one, so the chain always ends.
            OnPropertyChanged("DateFormat")
            OnPropertyChanged("DataSample")
            OnPropertyChanged("DefaultValue")
            OnPropertyChanged("IncludeDecimal")
            OnPropertyChanged("DecimalSeparator")
        ElseIf propertyName = "DataLength" Then
            ' E01010090 and E01010100 compare the pieces of DataSample and DefaultValue against
            ' DataLength, so both are re-announced.
            OnPropertyChanged("DataSample")
            OnPropertyChanged("DefaultValue")
        ElseIf propertyName = "IncludeDecimal" Then
            ' E01010170 reads IncludeDecimal while checking DecimalSeparator.
            OnPropertyChanged("DecimalSeparator")
        ElseIf propertyName = "FieldName" Then
            ' The default-value rules skip a field named "CURRENCY", so a name change re-announces
            ' DefaultValue.
            OnPropertyChanged("DefaultValue")
        End If
    End Sub
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Defines validation rules
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Initialize()
        ' Rules are registered per property name, and several rules can share one property. One
        ' function can also serve two properties: E01010120, E01010090 and E01010100 each cover
        ' both DefaultValue and DataSample. This works because each function reads its value
        ' through the property name in the ValidationArgs.
        MyBase.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("FieldName", "Field Name"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("DataType", "Data Type"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("DataLength", "Data Length"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("Detail", "Detail"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010050, New ValidationArgs("FieldName", "Field Name"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010060, New ValidationArgs("DateFormat", "Date Format"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010070, New ValidationArgs("DateFormat", "Date Format"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010080, New ValidationArgs("DataLength", "Data Length"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010120, New ValidationArgs("DefaultValue", "Default Value"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010120, New ValidationArgs("DataSample", "Data Sample"))
        ' DefaultValue and DataSample each get a regex rule over the characters ; @ and ^. Its
        ' message asks for ',', the separator that E01010090, E01010100 and E01010120 split these
        ' values on.
        MyBase.ValidationEngine.AddValidationRule(AddressOf CommonRules.RegExMatch, New CommonRules.RegExValidationArgs("DefaultValue", "[;@^]+?", "Default Value", "(;, @,^) cannot be used as delimiter for '{0}'. Please key in ','", True))
        MyBase.ValidationEngine.AddValidationRule(AddressOf CommonRules.RegExMatch, New CommonRules.RegExValidationArgs("DataSample", "[;@^]+?", "Data Sample", "(;, @,^) cannot be used as delimiter for '{0}'. Please key in ','", True))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010090, New ValidationArgs("DefaultValue", "Default Value"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010100, New ValidationArgs("DefaultValue", "Default Value"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010140, New ValidationArgs("IncludeDecimal", "Include Decimal"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010150, New ValidationArgs("IncludeDecimal", "Include Decimal"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010160, New ValidationArgs("DecimalSeparator", "Decimal Separator"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010170, New ValidationArgs("DecimalSeparator", "Decimal Separator"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010090, New ValidationArgs("DataSample", "Data Sample"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010100, New ValidationArgs("DataSample", "Data Sample"))
        ' E01010210 is registered only for DataSample.
        MyBase.ValidationEngine.AddValidationRule(AddressOf E01010210, New ValidationArgs("DataSample", "Data Sample"))
        ' Runs every registered rule once, so the object carries rule results from construction
        ' on, before any setter is used.
        MyBase.ValidationEngine.Validate()
    End Sub

#End Region

#Region " Common Validation Rules "
    ''' <summary>
    ''' E01010050 - FiledName must start with an alphabet between A-Z.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010050(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String
        Try
            ' Reads the value through the property name in e, so the rule works for whichever
            ' property it was registered on.
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))
            ' Only the first character is upper-cased and compared. So "amount" passes as "A",
            ' while "9Amount" fails because "9" sorts before "A". And evaluates both sides, so an
            ' empty or Nothing name throws on Substring, and the Catch returns True, the same pass
            ' the blank test gives.
            If HelperModule.IsNothingOrEmptyString(propertyVal) = False And (UCase(propertyVal.Substring(0, 1)) >= "A" And UCase(propertyVal.Substring(0, 1)) <= "Z") = False Then
                ' The message comes from the resource entry named by the rule code, with the
                ' friendly name, such as "Field Name", placed into it.
                e.Description = String.Format(MsgReader.GetString("E01010050"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Any exception inside the Try makes the rule pass rather than fail. The other rule
            ' functions follow the same pattern.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010060 - Date format must be provided if datatype is “DateTime”
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010060(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' DataType is read from this instance, while the checked value comes from target. Any
            ' type other than "DateTime" skips this check.
            If DataType = "DateTime" And HelperModule.IsNothingOrEmptyString(propertyVal) Then
                e.Description = String.Format(MsgReader.GetString("E01010060"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010070 - Date format must blank if datatype is other than "DateTime".
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010070(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' The mirror of E01010060: a non-"DateTime" type with any format text fails, and a
            ' blank format passes for every type.
            If DataType <> "DateTime" And HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                e.Description = String.Format(MsgReader.GetString("E01010070"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010080 - Data length should be > 0.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010080(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            ' The nullable length arrives boxed; a length with no value arrives as Nothing and
            ' counts as blank.
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' Values of 0 or less fail, so 0 and -5 are rejected and 8 passes. And evaluates CDbl
            ' even for a blank value, which then throws, and the Catch turns that into a pass.
            If HelperModule.IsNothingOrEmptyString(propertyVal) = False And CDbl(propertyVal) <= 0 Then
                e.Description = String.Format(MsgReader.GetString("E01010080"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Business Rule E01010120 - Invalid DefaultValue.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation only generates warning.</returns>
    ''' <remarks></remarks>
    Public Function E01010120(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String
        Dim DefaultValueArray() As String, dataTypeVal As String, DataFormatVal As String
        Dim FieldNameVal As String

        ' This property read is outside the Try, so a failure here reaches the caller instead of
        ' becoming a pass.
        propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

        Try
            If HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                ' The value is a comma-separated list, and each piece is checked on its own. For
                ' "12,,34", the rule checks "12" and "34" and skips the empty middle piece.
                DefaultValueArray = propertyVal.Split(","c)

                dataTypeVal = CStr(CallByName(target, "DataType", CallType.Get))
                DataFormatVal = CStr(CallByName(target, "DateFormat", CallType.Get))
                FieldNameVal = CStr(CallByName(target, "FieldName", CallType.Get))

                ' A field named "currency", in any letter case, is not checked at all.
                If UCase(FieldNameVal) <> "CURRENCY" Then
                    For Each str As String In DefaultValueArray
                        If dataTypeVal = "DateTime" And HelperModule.IsNothingOrEmptyString(str) = False Then
                            ' For "DateTime", each non-blank piece is trimmed and checked against
                            ' DateFormat through HelperModule.IsDateDataType.
                            If HelperModule.IsDateDataType(str.Trim, DataFormatVal, False) = False Then
                                e.Description = String.Format(MsgReader.GetString("E01010120"), ValidationArgs.GetFriendlyPropertyName(e))
                                Return False
                            End If
                        ElseIf (dataTypeVal = "Number" Or dataTypeVal = "Currency") And HelperModule.IsNothingOrEmptyString(str) = False Then
                            ' For "Number" and "Currency", each non-blank piece must pass
                            ' IsNumeric, so with DataType "Number", "12,ab" fails on "ab". Other
                            ' data types get no check here.
                            If Not IsNumeric(str) Then
                                e.Description = String.Format(MsgReader.GetString("E01010120"), ValidationArgs.GetFriendlyPropertyName(e))
                                Return False
                            End If
                        End If
                    Next
                End If
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010090 - Invalid Default Value Length.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010090(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String
        Dim tempArray() As String

        ' Read outside the Try, as in E01010120.
        propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

        Try
            ' Split runs before the blank test, so a Nothing value throws here and the Catch
            ' returns True. An empty string splits into one empty piece, which the blank test then
            ' skips.
            tempArray = propertyVal.Split(","c)

            If HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                For Each str As String In tempArray
                    ' Applies to types other than Number and Currency when a length is set: each
                    ' non-blank piece, measured untrimmed, must not be longer than DataLength.
                    ' With such a type and DataLength 3, "ab,abcd" fails on "abcd" (4 > 3). And
                    ' evaluates every operand, so a missing DataLength throws on .Value and the
                    ' Catch passes the rule.
                    If UCase(FieldName) <> "CURRENCY" And UCase(DataType) <> "CURRENCY" And UCase(DataType) <> "NUMBER" _
                        And Me.DataLength.HasValue And str.Trim <> "" And str.Length > Me.DataLength.Value Then
                        e.Description = String.Format(MsgReader.GetString("E01010090"), ValidationArgs.GetFriendlyPropertyName(e))
                        Return False
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010100 - Invalid Default Value Length.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010100(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String
        Dim tempArray() As String

        ' Read outside the Try, as in E01010090.
        propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

        Try
            If HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                tempArray = propertyVal.Split(","c)

                For Each str As String In tempArray
                    ' For Number and Currency, each non-blank piece must be exactly DataLength
                    ' characters long, untrimmed. With DataLength 5, "00012,123" fails on "123" (3
                    ' ≠ 5), while "00012,00345" passes. A missing DataLength throws on .Value and
                    ' the Catch passes the rule, as in E01010090.
                    If UCase(FieldName) <> "CURRENCY" And (UCase(DataType) = "CURRENCY" Or UCase(DataType) = "NUMBER") _
                        And Me.DataLength.HasValue And str.Trim <> "" And str.Length <> Me.DataLength.Value Then
                        e.Description = String.Format(MsgReader.GetString("E01010100"), ValidationArgs.GetFriendlyPropertyName(e))
                        Return False
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Business Rule E01010130 - Invalid Default Value Format.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010130(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String
        Dim tempArray() As String
        Dim hyphenDefVals() As String

        ' Read outside the Try, as in the other list rules.
        propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

        Try
            If HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                tempArray = propertyVal.Split(","c)

                For Each str As String In tempArray
                    ' Only pieces that contain a hyphen are checked. Each is split on "-": the
                    ' part before the first hyphen must be no longer than DataLength, and the next
                    ' part must be numeric. With DataLength 2, "AB-12" passes, "ABC-12" fails on
                    ' length and "AB-X" fails on "X". Both failures use the E01010120 message.
                    If str.IndexOfAny("-") <> -1 Then
                        hyphenDefVals = str.Split("-"c)

                        ' DataLength.Value throws when no length is set, and the Catch then passes
                        ' the rule.
                        If Me.DataLength.Value < hyphenDefVals(0).Length Then
                            e.Description = String.Format(MsgReader.GetString("E01010120"), ValidationArgs.GetFriendlyPropertyName(e))
                            Return False
                        ElseIf Not IsNumeric(hyphenDefVals(1)) Then
                            e.Description = String.Format(MsgReader.GetString("E01010120"), ValidationArgs.GetFriendlyPropertyName(e))
                            Return False
                        End If
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010140 -. IncludeDecimal must be provided if datatype is “Currency”
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010140(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' With DataType "Currency", IncludeDecimal must be filled; any other type skips this
            ' check.
            If DataType = "Currency" And HelperModule.IsNothingOrEmptyString(propertyVal) Then
                e.Description = String.Format(MsgReader.GetString("E01010140"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010150 - IncludeDecimal must blank if datatype is other than "Currency".
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010150(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' The counterpart of E01010140: for any type but "Currency", IncludeDecimal must be
            ' blank. Together the two rules make IncludeDecimal required only for Currency.
            If DataType <> "Currency" And HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                e.Description = String.Format(MsgReader.GetString("E01010150"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010160 - DecimalSeparator must blank if datatype is other than "Currency".
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010160(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' Rejects a DecimalSeparator on non-Currency types. For Currency, a separator is
            ' allowed unless E01010170 applies.
            If DataType <> "Currency" And HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                e.Description = String.Format(MsgReader.GetString("E01010160"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' E01010170 - DecimalSeparator must blank if IncludeDecimal = 'No'
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010170(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' Only the value "No" blocks a separator; any other IncludeDecimal value allows one.
            ' So Currency with IncludeDecimal "Yes" and separator "." passes this rule and
            ' E01010160.
            If IncludeDecimal = "No" And HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                e.Description = String.Format(MsgReader.GetString("E01010170"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function


    ''' <summary>
    ''' E01010210 - Data Sample cannot be fill in if FieldName, DataType and DataLength are empty.
    ''' </summary>
    ''' <param name="target">The object to which the validation rules are applied.</param>
    ''' <param name="e">ValidationArgs object to check.</param>
    ''' <returns>True if successful validation.</returns>
    ''' <remarks></remarks>
    Public Function E01010210(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim propertyVal As String

        Try
            propertyVal = CStr(CallByName(target, e.PropertyName, CallType.Get))

            ' Fails only when FieldName and DataType are blank, DataLength has no value and a
            ' sample is given. Setting any one of the three lets the same sample pass this rule.
            If HelperModule.IsNothingOrEmptyString(Me.FieldName) = True And HelperModule.IsNothingOrEmptyString(Me.DataType) = True _
                And Me.DataLength.HasValue = False And HelperModule.IsNothingOrEmptyString(propertyVal) = False Then
                e.Description = String.Format(MsgReader.GetString("E01010210"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

#End Region


End Class
