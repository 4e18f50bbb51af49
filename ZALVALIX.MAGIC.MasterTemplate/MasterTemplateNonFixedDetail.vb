' Holds one column definition of a delimited (non-fixed) template: its position, name, data type,
' date format, length, mandatory flag, default and sample values, separator, and header, detail
' and trailer settings. Each editable value is kept three times: the live copy, an "old" snapshot
' that BeginEdit takes and CancelEdit restores, and an "ori" copy that ApplyEdit commits. Setters
' raise OnPropertyChanged only on a real change, and a change to DataType or DataLength also
' re-raises notifications for the properties whose rules depend on it. Initialize registers the
' validation rules defined at the bottom and runs them once. ReadXml, WriteXml and Clone carry all
' three copies, and SaveToFile and LoadFromFile move a top-level object to and from an XML file.
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common

<Serializable()> _
Public Class MasterTemplateNonFixedDetail
    Inherits BusinessBase

    ''' <summary>
    ''' Shared by every instance. The rule methods look up their message text here under their own
    ''' code (for example "E01000040") and fill the friendly property name into its {0} placeholder.
    ''' </summary>
    Dim Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

#Region " Constructor "

    ''' <summary>
    ''' Initialize both registers the rules and runs them, so a freshly built object already reports
    ''' its empty required fields as broken.
    ''' </summary>
    Public Sub New()

        Call Initialize()

    End Sub

    ''' <summary>
    ''' When withValidation is True, validation runs a second time on top of the run already done
    ''' inside Initialize.
    ''' </summary>
    Public Sub New(ByVal withValidation As Boolean)

        Call Initialize()

        If withValidation Then
            Me.ValidationEngine.Validate()
        End If

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' The pattern for every editable property below: _cur is the value the property returns, _old
    ''' is the BeginEdit snapshot that CancelEdit restores, and _ori is the copy committed by
    ''' ApplyEdit.
    ''' </summary>
    Private _curPosition, _oldPosition, _oriPosition As Integer
    Public Property Position() As Integer
        Get

            Return _curPosition

        End Get
        Set(ByVal Value As Integer)

            ' Comparing first means that assigning the same value again raises no change
            ' notification.
            If _curPosition <> Value Then
                _curPosition = Value

                Me.OnPropertyChanged("Position")
            End If

        End Set
    End Property

    Private _curFieldName, _oldFieldName, _oriFieldName As String
    Public Property FieldName() As String
        Get

            Return _curFieldName

        End Get
        Set(ByVal Value As String)

            ' Trimming before the comparison makes " Name " and "Name" count as the same value. VB
            ' string comparison treats Nothing and "" as equal, so switching between them stores
            ' nothing and raises nothing.
            If Value IsNot Nothing Then Value = Value.Trim
            If _curFieldName <> Value Then
                _curFieldName = Value

                Me.OnPropertyChanged("FieldName")
            End If

        End Set
    End Property

    Private _curDataType, _oldDataType, _oriDataType As String
    Public Property DataType() As String
        Get

            Return _curDataType

        End Get
        Set(ByVal Value As String)

            If Value IsNot Nothing Then Value = Value.Trim
            If _curDataType <> Value Then
                _curDataType = Value

                Me.OnPropertyChanged("DataType")
            End If

        End Set
    End Property

    Private _curDateFormat, _oldDateFormat, _oriDateFormat As String
    Public Property DateFormat() As String
        Get

            Return _curDateFormat

        End Get
        Set(ByVal Value As String)

            If Value IsNot Nothing Then Value = Value.Trim
            If _curDateFormat <> Value Then
                _curDateFormat = Value

                Me.OnPropertyChanged("DateFormat")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Nullable, so "no length given" can be told apart from a length of 0, which E01000070
    ''' rejects.
    ''' </summary>
    Private _curDataLength, _oldDataLength, _oriDataLength As Nullable(Of Integer)
    Public Property DataLength() As Nullable(Of Integer)
        Get

            Return _curDataLength

        End Get
        Set(ByVal Value As Nullable(Of Integer))

            ' Three branches are needed because <> between two Nullables yields Nothing when
            ' either side is empty, and an If treats that as False, which would miss changes to or
            ' from no value.
            If _curDataLength.HasValue And Value.HasValue Then

                If _curDataLength.Value <> Value.Value Then
                    _curDataLength = Value

                    Me.OnPropertyChanged("DataLength")
                End If

            ElseIf Not _curDataLength.HasValue And Not Value.HasValue Then

                ' Both sides are empty, so there is no change and no notification.
                Exit Property

            Else

                ' Exactly one side has a value, for example 10 to Nothing or Nothing to 10. This
                ' always counts as a change.
                _curDataLength = Value
                Me.OnPropertyChanged("DataLength")

            End If

        End Set
    End Property

    Private _curMandatory, _oldMandatory, _oriMandatory As Boolean
    Public Property Mandatory() As Boolean
        Get

            Return _curMandatory

        End Get
        Set(ByVal Value As Boolean)

            If _curMandatory <> Value Then
                _curMandatory = Value

                Me.OnPropertyChanged("Mandatory")
            End If

        End Set
    End Property

    Private _curDefaultValue, _oldDefaultValue, _oriDefaultValue As String
    Public Property DefaultValue() As String
        Get

            Return _curDefaultValue

        End Get
        Set(ByVal Value As String)


            ' Unlike most string setters, DefaultValue is not trimmed. Spaces around the list are
            ' kept here, and E01000100 trims each comma-separated entry itself when it checks
            ' lengths.
            If _curDefaultValue <> Value Then
                _curDefaultValue = Value

                Me.OnPropertyChanged("DefaultValue")
            End If

        End Set
    End Property

    Private _curDataSample, _oldDataSample, _oriDataSample As String
    Public Property DataSample() As String
        Get

            Return _curDataSample

        End Get
        Set(ByVal Value As String)

            If Value IsNot Nothing Then Value = Value.Trim
            If _curDataSample <> Value Then
                _curDataSample = Value

                Me.OnPropertyChanged("DataSample")
            End If

        End Set
    End Property

    Private _curMapSeparator, _oldMapSeparator, _oriMapSeparator As String
    Public Property MapSeparator() As String
        Get

            Return _curMapSeparator

        End Get
        Set(ByVal Value As String)

            ' MapSeparator is also stored untrimmed, so a separator made only of whitespace keeps
            ' its characters.
            If _curMapSeparator <> Value Then
                _curMapSeparator = Value

                Me.OnPropertyChanged("MapSeparator")
            End If

        End Set
    End Property

    Private _curHeader, _oldHeader, _oriHeader As Boolean
    Public Property Header() As Boolean
        Get

            Return _curHeader

        End Get
        Set(ByVal Value As Boolean)

            If _curHeader <> Value Then
                _curHeader = Value

                Me.OnPropertyChanged("Header")
            End If

        End Set
    End Property

    Private _curDetail, _oldDetail, _oriDetail As String
    Public Property Detail() As String
        Get

            Return _curDetail

        End Get
        Set(ByVal Value As String)

            If Value IsNot Nothing Then Value = Value.Trim
            If _curDetail <> Value Then
                _curDetail = Value

                Me.OnPropertyChanged("Detail")
            End If

        End Set
    End Property

    Private _curTrailer, _oldTrailer, _oriTrailer As Boolean
    Public Property Trailer() As Boolean
        Get

            Return _curTrailer

        End Get
        Set(ByVal Value As Boolean)

            If _curTrailer <> Value Then
                _curTrailer = Value

                Me.OnPropertyChanged("Trailer")
            End If

        End Set
    End Property


#End Region

#Region " Business Properties "

    ''' <summary>
    ''' These audit properties have no setters here. ReadXml, WriteXml and Clone in this class do
    ''' not carry them.
    ''' </summary>
    Private _curCreatedBy As String
    Public ReadOnly Property CreatedBy() As String
        Get

            Return _curCreatedBy

        End Get
    End Property

    Private _curCreatedDate As Date
    Public ReadOnly Property CreatedDate() As Date
        Get

            Return _curCreatedDate

        End Get
    End Property

    Private _curModifiedBy, _oriModifiedBy As String
    Public ReadOnly Property ModifiedBy() As String
        Get

            Return _curModifiedBy

        End Get
    End Property

    Private _curModifiedDate, _oriModifiedDate As Date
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

    ''' <summary>
    ''' Commits the live values into the _ori copies for all twelve editable fields. The _old
    ''' snapshot is left alone, so a later CancelEdit still goes back to the BeginEdit values and
    ''' not to the applied ones.
    ''' </summary>
    Public Overrides Sub ApplyEdit()

        _oriPosition = _curPosition
        _oriFieldName = _curFieldName
        _oriDataType = _curDataType
        _oriDateFormat = _curDateFormat
        _oriDataLength = _curDataLength
        _oriMandatory = _curMandatory
        _oriDefaultValue = _curDefaultValue
        _oriDataSample = _curDataSample
        _oriMapSeparator = _curMapSeparator
        _oriHeader = _curHeader
        _oriDetail = _curDetail
        _oriTrailer = _curTrailer


    End Sub

    ''' <summary>
    ''' Calling this again overwrites the snapshot, so only the most recent BeginEdit point can be
    ''' restored.
    ''' </summary>
    Public Overrides Sub BeginEdit()

        _oldPosition = _curPosition
        _oldFieldName = _curFieldName
        _oldDataType = _curDataType
        _oldDateFormat = _curDateFormat
        _oldDataLength = _curDataLength
        _oldMandatory = _curMandatory
        _oldDefaultValue = _curDefaultValue
        _oldDataSample = _curDataSample
        _oldMapSeparator = _curMapSeparator
        _oldHeader = _curHeader
        _oldDetail = _curDetail
        _oldTrailer = _curTrailer
    End Sub

    ''' <summary>
    ''' Restores straight into the fields and bypasses the setters, so no OnPropertyChanged is
    ''' raised for the restored values. Before any BeginEdit, the _old fields hold their type
    ''' defaults (0, Nothing, False), and a cancel resets to those.
    ''' </summary>
    Public Overrides Sub CancelEdit()

        _curPosition = _oldPosition
        _curFieldName = _oldFieldName
        _curDataType = _oldDataType
        _curDateFormat = _oldDateFormat
        _curDataLength = _oldDataLength
        _curMandatory = _oldMandatory
        _curDefaultValue = _oldDefaultValue
        _curDataSample = _oldDataSample
        _curMapSeparator = _oldMapSeparator
        _curHeader = _oldHeader
        _curDetail = _oldDetail
        _curTrailer = _oldTrailer


    End Sub

#Region " Serialization Support "

    ''' <summary>
    ''' A missing or blank element becomes Nothing, while other text is converted to Integer: "12"
    ''' gives 12 and "" gives Nothing. Text that is not a number throws during the conversion, and
    ''' ReadXml's handler shows and rethrows that error.
    ''' </summary>
    Private Shared Function ToNullableInteger(ByVal value As Object) As Nullable(Of Integer)
        If value Is Nothing OrElse CStr(value).Trim.Length = 0 Then Return Nothing
        Return CType(value, Integer)
    End Function

    ''' <summary>
    ''' Elements are read in exactly the order WriteXml writes them. When a field is added, both
    ''' lists must gain it at the same position.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As Xml.XmlReader)

        Try

            MyBase.ReadXml(reader)

            ' Position is converted straight to Integer. Unlike DataLength it has no blank case,
            ' so an empty element would fail the conversion.
            _curPosition = CType(ReadXMLElement(reader, "_curPosition"), Integer)
            _oldPosition = CType(ReadXMLElement(reader, "_oldPosition"), Integer)
            _oriPosition = CType(ReadXMLElement(reader, "_oriPosition"), Integer)
            _curFieldName = ReadXMLElement(reader, "_curFieldName")
            _oldFieldName = ReadXMLElement(reader, "_oldFieldName")
            _oriFieldName = ReadXMLElement(reader, "_oriFieldName")
            _curDataType = ReadXMLElement(reader, "_curDataType")
            _oldDataType = ReadXMLElement(reader, "_oldDataType")
            _oriDataType = ReadXMLElement(reader, "_oriDataType")
            _curDateFormat = ReadXMLElement(reader, "_curDateFormat")
            _oldDateFormat = ReadXMLElement(reader, "_oldDateFormat")
            _oriDateFormat = ReadXMLElement(reader, "_oriDateFormat")
            _curDataLength = ToNullableInteger(ReadXMLElement(reader, "_curDataLength"))
            _oldDataLength = ToNullableInteger(ReadXMLElement(reader, "_oldDataLength"))
            _oriDataLength = ToNullableInteger(ReadXMLElement(reader, "_oriDataLength"))
            ' Boolean fields come back through CType of the stored text, such as "True" or
            ' "False".
            _curMandatory = CType(ReadXMLElement(reader, "_curMandatory"), Boolean)
            _oldMandatory = CType(ReadXMLElement(reader, "_oldMandatory"), Boolean)
            _oriMandatory = CType(ReadXMLElement(reader, "_oriMandatory"), Boolean)
            _curDefaultValue = ReadXMLElement(reader, "_curDefaultValue")
            _oldDefaultValue = ReadXMLElement(reader, "_oldDefaultValue")
            _oriDefaultValue = ReadXMLElement(reader, "_oriDefaultValue")
            _curDataSample = ReadXMLElement(reader, "_curDataSample")
            _oldDataSample = ReadXMLElement(reader, "_oldDataSample")
            _oriDataSample = ReadXMLElement(reader, "_oriDataSample")
            _curMapSeparator = ReadXMLElement(reader, "_curMapSeparator")
            _oldMapSeparator = ReadXMLElement(reader, "_oldMapSeparator")
            _oriMapSeparator = ReadXMLElement(reader, "_oriMapSeparator")
            _curHeader = CType(ReadXMLElement(reader, "_curHeader"), Boolean)
            _oldHeader = CType(ReadXMLElement(reader, "_oldHeader"), Boolean)
            _oriHeader = CType(ReadXMLElement(reader, "_oriHeader"), Boolean)
            _curDetail = ReadXMLElement(reader, "_curDetail")
            _oldDetail = ReadXMLElement(reader, "_oldDetail")
            _oriDetail = ReadXMLElement(reader, "_oriDetail")
            _curTrailer = CType(ReadXMLElement(reader, "_curTrailer"), Boolean)
            _oldTrailer = CType(ReadXMLElement(reader, "_oldTrailer"), Boolean)
            _oriTrailer = CType(ReadXMLElement(reader, "_oriTrailer"), Boolean)

            ' Consumes the closing tag of this object's element, leaving the reader positioned
            ' after the object.
            reader.ReadEndElement()

            ' A just-loaded object does not count as changed.
            _isDirty = False


        Catch ex As Exception

            ' A load failure is reported to the user and then rethrown to the caller, so a partly
            ' read object is not taken as loaded.
            MessageBox.Show(ex.Message)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Writes the base data first, then the current, old and original copy of each editable field,
    ''' in the order ReadXml expects.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As Xml.XmlWriter)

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
        ' A DataLength with no value is read back through ToNullableInteger, which turns a blank
        ' element into Nothing.
        WriteXmlElement(writer, "_curDataLength", _curDataLength)
        WriteXmlElement(writer, "_oldDataLength", _oldDataLength)
        WriteXmlElement(writer, "_oriDataLength", _oriDataLength)
        WriteXmlElement(writer, "_curMandatory", _curMandatory)
        WriteXmlElement(writer, "_oldMandatory", _oldMandatory)
        WriteXmlElement(writer, "_oriMandatory", _oriMandatory)
        WriteXmlElement(writer, "_curDefaultValue", _curDefaultValue)
        WriteXmlElement(writer, "_oldDefaultValue", _oldDefaultValue)
        WriteXmlElement(writer, "_oriDefaultValue", _oriDefaultValue)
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
    ''' Only a top-level object may be saved. A child object throws before any file is opened.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)

        If Me.IsChild Then

            Throw New System.Exception("Unable to save child object")

        Else

            Dim oSerializer As New Xml.Serialization.XmlSerializer(GetType(MasterTemplateNonFixedDetail))
            ' FileMode.Create overwrites an existing file. The Finally block closes the stream
            ' even when Serialize throws.
            Dim oFileStream As System.IO.FileStream = System.IO.File.Open(filename, System.IO.FileMode.Create)

            Try
                oSerializer.Serialize(oFileStream, Me)
            Finally
                oFileStream.Close()
            End Try

        End If


    End Sub

    ''' <summary>
    ''' FileMode.Open throws if the file does not exist. The file is read into a separate instance
    ''' (XmlSerializer builds it with the parameterless constructor, which runs Initialize), and its
    ''' state is then copied into this instance.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)

        If Me.IsChild Then

            Throw New System.Exception("Unable to load child object")

        Else

            Dim oSerializer As New Xml.Serialization.XmlSerializer(GetType(MasterTemplateNonFixedDetail))
            Dim oFileStream As New System.IO.FileStream(filename, System.IO.FileMode.Open)
            Dim oReadObject As MasterTemplateNonFixedDetail

            Try
                oReadObject = CType(oSerializer.Deserialize(oFileStream), MasterTemplateNonFixedDetail)
            Finally
                oFileStream.Close()
            End Try

            ' Copying into Me, instead of returning the new object, keeps every existing reference
            ' to this instance pointing at the loaded values.
            Me.Clone(oReadObject)

            'Update validation engine
            Me.Validate()

        End If

    End Sub

    ''' <summary>
    ''' The base state is copied first. The cast throws if obj is not a
    ''' MasterTemplateNonFixedDetail. All three copies are taken, so a pending edit snapshot travels
    ''' with the data.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)

        MyBase.Clone(obj)

        Dim source As MasterTemplateNonFixedDetail = CType(obj, MasterTemplateNonFixedDetail)

        _curPosition = source._curPosition
        _oldPosition = source._oldPosition
        _oriPosition = source._oriPosition
        _curFieldName = source._curFieldName
        _oldFieldName = source._oldFieldName
        _oriFieldName = source._oriFieldName
        _curDataType = source._curDataType
        _oldDataType = source._oldDataType
        _oriDataType = source._oriDataType
        _curDateFormat = source._curDateFormat
        _oldDateFormat = source._oldDateFormat
        _oriDateFormat = source._oriDateFormat
        _curDataLength = source._curDataLength
        _oldDataLength = source._oldDataLength
        _oriDataLength = source._oriDataLength
        _curMandatory = source._curMandatory
        _oldMandatory = source._oldMandatory
        _oriMandatory = source._oriMandatory
        _curDefaultValue = source._curDefaultValue
        _oldDefaultValue = source._oldDefaultValue
        _oriDefaultValue = source._oriDefaultValue
        _curDataSample = source._curDataSample
        _oldDataSample = source._oldDataSample
        _oriDataSample = source._oriDataSample
        _curMapSeparator = source._curMapSeparator
        _oldMapSeparator = source._oldMapSeparator
        _oriMapSeparator = source._oriMapSeparator
        _curHeader = source._curHeader
        _oldHeader = source._oldHeader
        _oriHeader = source._oriHeader
        _curDetail = source._curDetail
        _oldDetail = source._oldDetail
        _oriDetail = source._oriDetail
        _curTrailer = source._curTrailer
        _oldTrailer = source._oldTrailer
        _oriTrailer = source._oriTrailer


    End Sub

#End Region

    ''' <summary>
    ''' Cascades notifications to the properties whose rules read the changed one. DataType drives
    ''' DateFormat (E01000050, E01000060) and the type parsing of DataSample and DefaultValue
    ''' (E01000120). DataLength drives the entry-length check on DataSample and DefaultValue
    ''' (E01000100). The nested calls use names that match neither branch, so the cascade stops
    ''' after one level.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal propertyName As String)

        MyBase.OnPropertyChanged(propertyName)

        If propertyName = "DataType" Then
            OnPropertyChanged("DateFormat")
            OnPropertyChanged("DataSample")
            OnPropertyChanged("DefaultValue")
        ElseIf propertyName = "DataLength" Then
            OnPropertyChanged("DataSample")
            OnPropertyChanged("DefaultValue")
        End If

    End Sub

    ''' <summary>
    ''' Rules must be registered before Validate runs at the end, or the first validation pass would
    ''' not include them.
    ''' </summary>
    Protected Overrides Sub Initialize()

        ''Ensure that to add validation rule to prevent racing condition. If your rule is using any collection, please initialize collection before adding any validation rules.

        Me.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("FieldName", "Field Name"))
        ' FieldName, DataType, DataLength and Detail are required. Several of the custom rules
        ' below pass empty values and leave them to these checks.
        Me.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("DataType", "Data Type"))
        Me.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("DataLength", "Data Length"))
        Me.ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("Detail", "Detail"))

        ' The DateFormat pair below enforces both directions: a format is required for "DateTime"
        ' and must be empty for any other type.
        Me.ValidationEngine.AddValidationRule(AddressOf E01000040, New ValidationArgs("FieldName", "Field Name"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01000050, New ValidationArgs("DateFormat", "Date Format"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01000060, New ValidationArgs("DateFormat", "Date Format"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01000070, New ValidationArgs("DataLength", "Data Length"))
        ' E01000100 and E01000120 each read the property named in their ValidationArgs, so one
        ' method serves both DefaultValue and DataSample.
        Me.ValidationEngine.AddValidationRule(AddressOf E01000100, New ValidationArgs("DefaultValue", "Default Value"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01000120, New ValidationArgs("DefaultValue", "Default Value"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01000100, New ValidationArgs("DataSample", "Data Sample"))
        Me.ValidationEngine.AddValidationRule(AddressOf E01000120, New ValidationArgs("DataSample", "Data Sample"))

        ' The pattern matches any ';', '@' or '^' character. Together with its message, this
        ' steers DefaultValue and DataSample toward comma-separated lists, which is the form
        ' E01000100 and E01000120 split on.
        Me.ValidationEngine.AddValidationRule(AddressOf CommonRules.RegExMatch, New CommonRules.RegExValidationArgs("DefaultValue", "[;@^]+?", "Default Value", "(;, @,^) cannot be used as delimiter for '{0}'. Please key in ','", True))
        Me.ValidationEngine.AddValidationRule(AddressOf CommonRules.RegExMatch, New CommonRules.RegExValidationArgs("DataSample", "[;@^]+?", "Data Sample", "(;, @,^) cannot be used as delimiter for '{0}'. Please key in ','", True))

        ''Begin validation
        Me.ValidationEngine.Validate()

    End Sub

    ''' <summary>
    ''' Only the first character is checked, after upper-casing. "name" passes as "N", while
    ''' "1stName" and "_id" fail. An empty or Nothing value passes here, and any exception also
    ''' counts as a pass.
    ''' </summary>
    Public Function E01000040(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        'FieldName starts with alphabet character. 
        'Only A to Z is allowed.

        Try

            Dim strValue As String
            strValue = CType(CallByName(target, e.PropertyName, CallType.Get), String)

            If Not HelperModule.IsNothingOrEmptyString(strValue) Then

                If Not (UCase(strValue.Substring(0, 1)) >= "A" And UCase(strValue.Substring(0, 1)) <= "Z") Then
                    e.Description = String.Format(MsgReader.GetString("E01000040"), ValidationArgs.GetFriendlyPropertyName(e))
                    Return False
                Else
                    Return True
                End If

            End If

            Return True

        Catch ex As Exception
            Return True
        End Try


    End Function

    ''' <summary>
    ''' Fails only when DataType is exactly "DateTime" and the checked value is empty. DataType is
    ''' read from Me, not target, which is the same object because the rules are registered on Me.
    ''' </summary>
    Public Function E01000050(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        'If the data type is DateTime, Date Format is compulsory!

        Try

            Dim strValue As String
            strValue = CType(CallByName(target, e.PropertyName, CallType.Get), String)

            If Me.DataType = "DateTime" And HelperModule.IsNothingOrEmptyString(strValue) Then
                e.Description = String.Format(MsgReader.GetString("E01000050"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True


        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' The mirror of E01000050: with DataType "Number", a non-empty DateFormat such as "dd/MM/yyyy"
    ''' fails, while with "DateTime" anything passes here.
    ''' </summary>
    Public Function E01000060(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        'If the data type is not DateTime, Date Format should be empty!
        Try

            Dim strValue As String
            strValue = CType(CallByName(target, e.PropertyName, CallType.Get), String)

            If Me.DataType <> "DateTime" And Not HelperModule.IsNothingOrEmptyString(strValue) Then
                e.Description = String.Format(MsgReader.GetString("E01000060"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True


        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' A DataLength with no value makes .Value throw, and the Catch returns True, so an empty
    ''' length passes here and is left to the required rule. Otherwise 0 or -5 fails and 10 passes.
    ''' </summary>
    Public Function E01000070(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        Try

            Dim strValue As String
            strValue = CType(Me.DataLength.Value, String)

            If Not HelperModule.IsNothingOrEmptyString(strValue) And CDbl(strValue) <= 0 Then
                e.Description = String.Format(MsgReader.GetString("E01000070"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            End If

            Return True


        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Each comma-separated entry is trimmed and its length is compared with DataLength. For
    ''' example, with DataLength 3, "ab, abcd" fails on "abcd" (4 &gt; 3), while "ab, abc" passes.
    ''' When DataLength has no value, every entry passes.
    ''' </summary>
    Public Function E01000100(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        'If defalut value is not empty, please confirm that default value is <= data length.

        Try

            Dim strValue As String
            strValue = CType(CallByName(target, e.PropertyName, CallType.Get), String)

            If Not HelperModule.IsNothingOrEmptyString(strValue) Then
                For Each entry As String In CType(CallByName(target, e.PropertyName, CallType.Get), String).Split(",")
                    If Not HelperModule.IsNothingOrEmptyString(entry) And Me.DataLength.HasValue Then

                        If entry.Trim.Length > Me.DataLength.Value Then
                            e.Description = String.Format(MsgReader.GetString("E01000100"), ValidationArgs.GetFriendlyPropertyName(e))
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
    ''' Each comma-separated entry is checked against DataType. For "DateTime" the trimmed entry
    ''' must parse with the current DateFormat, and for "Number" it must pass IsNumeric. Any other
    ''' data type accepts every entry. With "Number", "1, x" fails on " x".
    ''' </summary>
    Public Function E01000120(ByVal target As Object, ByVal e As ValidationArgs) As Boolean

        Try

            Dim strValue As String
            strValue = CType(CallByName(target, e.PropertyName, CallType.Get), String)

            If Not HelperModule.IsNothingOrEmptyString(strValue) Then

                ' Both values are read from target by name at validation time, which is why
                ' changes to DataType reach this rule through the OnPropertyChanged cascade.
                Dim strDataType As String = CType(CallByName(target, "DataType", CallType.Get), String)
                Dim strDateFormat As String = CType(CallByName(target, "DateFormat", CallType.Get), String)
                Dim astrValue() As String = strValue.Split(",")

                'Validate each value
                For Each entry In astrValue


                    If strDataType = "DateTime" And Not HelperModule.IsNothingOrEmptyString(entry) Then

                        If Not HelperModule.IsDateDataType(entry.Trim, strDateFormat, False) Then
                            e.Description = String.Format(MsgReader.GetString("E01000120"), ValidationArgs.GetFriendlyPropertyName(e))
                            Return False
                        End If

                    ElseIf strDataType = "Number" And Not HelperModule.IsNothingOrEmptyString(entry) Then

                        If Not IsNumeric(entry) Then
                            e.Description = String.Format(MsgReader.GetString("E01000120"), ValidationArgs.GetFriendlyPropertyName(e))
                            Return False
                        End If

                    End If

                Next

            End If

            Return True

        Catch ex As Exception

            ' As in the other custom rules, an exception during the check counts as a pass, not as
            ' a broken rule.
            Return True

        End Try

    End Function

End Class
