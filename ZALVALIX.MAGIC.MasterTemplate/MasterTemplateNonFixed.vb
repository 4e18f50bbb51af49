' Models a non-fixed master template as an editable business object, with scalar settings, a
' detail collection, validation rules and file persistence. Each scalar setting is held three
' times: a live value, an edit snapshot used by BeginEdit and CancelEdit, and a committed copy set
' by ApplyEdit. ReadXml, WriteXml and Clone carry all three copies. Setters trim strings, ignore
' unchanged values and raise OnPropertyChanged. Initialize registers the rules that Validate and
' IsValid apply, together with each detail item's own checks. Files are written either as plain
' XML of the object, or as a MagicFileTemplate whose two fields hold AES-encrypted XML of the
' object and of a MasterTemplateList summary.
Imports ZALVALIX.MAGIC.Common
Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' MasterTemplateNonFixed Class.
''' </summary>
<Serializable()> _
Public Class MasterTemplateNonFixed
    Inherits BusinessBase

    '-----------------------------------------------------------
    ' Shared Members
    '-----------------------------------------------------------
    Private Shared MsgReader As System.Resources.ResourceManager = _
                New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", _
                GetType(ZALVALIXExceptionManager).Assembly)

    '-----------------------------------------------------------
    ' Members
    '-----------------------------------------------------------
    ' Primitives
    Private _curTemplateName As String
    ''' <summary>
    ''' The _old fields hold the snapshot that BeginEdit takes and CancelEdit restores, and the _ori
    ''' fields hold the values last committed by ApplyEdit. If BeginEdit was never called,
    ''' CancelEdit restores the Nothing or False values of freshly constructed fields.
    ''' </summary>
    Private _oldTemplateName As String
    Private _oriTemplateName As String
    Private _curDescription As String
    Private _oldDescription As String
    Private _oriDescription As String
    Private _curTemplateStatus As Boolean
    Private _oldTemplateStatus As Boolean
    Private _oriTemplateStatus As Boolean
    Private _curCustomerOutputExtension As String
    Private _oldCustomerOutputExtension As String
    Private _oriCustomerOutputExtension As String
    Private _curEncryptCustomerOutputFile As Boolean
    Private _oldEncryptCustomerOutputFile As Boolean
    Private _oriEncryptCustomerOutputFile As Boolean
    Private _curEnclosureCharacter As String
    Private _oldEnclosureCharacter As String
    Private _oriEnclosureCharacter As String
    ''' <summary>
    ''' The detail collection has a single live copy that BeginEdit, CancelEdit and ApplyEdit leave
    ''' alone, so cancelling an edit does not undo changes to detail items.
    ''' </summary>
    Private _curMasterTemplateNonFixedDetailCollection As MasterTemplateNonFixedDetailCollection = New MasterTemplateNonFixedDetailCollection()
    Private _curOutputFormat As String
    Private _oldOutputFormat As String
    Private _oriOutputFormat As String

    ''' <summary>
    ''' The audit values are exposed only through read-only properties and are not part of the edit
    ''' snapshots, the XML elements or Clone below.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As Date
    Private _curModifiedBy As String
    Private _curModifiedDate As Date
    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date
    ''' <summary>
    ''' IsDraft sits outside the edit snapshots and the XML elements written by this class;
    ''' SaveToFile2 copies it into the list summary.
    ''' </summary>
    Private _isDraft As Boolean

    '-----------------------------------------------------------
    ' Constructors & Initializers
    '-----------------------------------------------------------
    Public Sub New()
        ' Initialize registers the validation rules and runs them once, so broken rules are
        ' already known from construction on.
        Initialize()
    End Sub

    Public Sub New(ByVal withValidation As Boolean)
        Initialize()
        If withValidation Then
            ' Runs the engine again after Initialize's own pass.
            ValidationEngine.Validate()
        End If
    End Sub

    '-----------------------------------------------------------
    ' Public Methods
    '-----------------------------------------------------------
    ' Properties
    Public Property TemplateName() As String
        Get
            Return _curTemplateName
        End Get
        Set(ByVal Value As String)
            ' Trimming happens before the comparison, so setting " Invoice " when "Invoice" is
            ' stored changes nothing and raises no event.
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            If _curTemplateName = Value Then
                Exit Property
            End If
            _curTemplateName = Value
            ' Raised only on a real change; under VB string equality Nothing and "" compare equal,
            ' so switching between them raises nothing either.
            OnPropertyChanged("TemplateName")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _curDescription
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            If _curDescription = Value Then
                Exit Property
            End If
            _curDescription = Value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Property TemplateStatus() As Boolean
        Get
            Return _curTemplateStatus
        End Get
        Set(ByVal Value As Boolean)
            ' Boolean setters follow the same skip-if-unchanged pattern, without trimming.
            If _curTemplateStatus = Value Then
                Exit Property
            End If
            _curTemplateStatus = Value
            OnPropertyChanged("TemplateStatus")
        End Set
    End Property

    Public Property CustomerOutputExtension() As String
        Get
            Return _curCustomerOutputExtension
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            If _curCustomerOutputExtension = Value Then
                Exit Property
            End If
            _curCustomerOutputExtension = Value
            OnPropertyChanged("CustomerOutputExtension")
        End Set
    End Property

    Public Property EncryptCustomerOutputFile() As Boolean
        Get
            Return _curEncryptCustomerOutputFile
        End Get
        Set(ByVal Value As Boolean)
            If _curEncryptCustomerOutputFile = Value Then
                Exit Property
            End If
            _curEncryptCustomerOutputFile = Value
            OnPropertyChanged("EncryptCustomerOutputFile")
        End Set
    End Property

    Public Property EnclosureCharacter() As String
        Get
            Return _curEnclosureCharacter
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            If _curEnclosureCharacter = Value Then
                Exit Property
            End If
            _curEnclosureCharacter = Value
            OnPropertyChanged("EnclosureCharacter")
        End Set
    End Property

    Public ReadOnly Property MasterTemplateNonFixedDetailCollection() As MasterTemplateNonFixedDetailCollection
        Get
            Return _curMasterTemplateNonFixedDetailCollection
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other string setters, OutputFormat is stored untrimmed.
    ''' </summary>
    Public Property OutputFormat() As String
        Get
            Return _curOutputFormat
        End Get
        Set(ByVal Value As String)
            If _curOutputFormat = Value Then
                Exit Property
            End If
            _curOutputFormat = Value
            OnPropertyChanged("OutputFormat")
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

    ''' <summary>
    ''' Returns the committed modifier values, which are kept apart from ModifiedBy and
    ''' ModifiedDate.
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

    '--------------------------------------------
    ' BusinessBase Members
    '--------------------------------------------

    Public Overrides Sub ApplyEdit()
        ' Commits the live values as the new committed copy and leaves the snapshot in the _old
        ' fields as it was.
        _oriTemplateName = _curTemplateName
        _oriDescription = _curDescription
        _oriTemplateStatus = _curTemplateStatus
        _oriCustomerOutputExtension = _curCustomerOutputExtension
        _oriEncryptCustomerOutputFile = _curEncryptCustomerOutputFile
        _oriEnclosureCharacter = _curEnclosureCharacter
        _oriOutputFormat = _curOutputFormat
    End Sub

    Public Overrides Sub BeginEdit()
        ' Snapshots the live values so that CancelEdit can restore them; a second call overwrites
        ' the earlier snapshot.
        _oldTemplateName = _curTemplateName
        _oldDescription = _curDescription
        _oldTemplateStatus = _curTemplateStatus
        _oldCustomerOutputExtension = _curCustomerOutputExtension
        _oldEncryptCustomerOutputFile = _curEncryptCustomerOutputFile
        _oldEnclosureCharacter = _curEnclosureCharacter
        _oldOutputFormat = _curOutputFormat
    End Sub

    Public Overrides Sub CancelEdit()
        ' Restores from the snapshot by direct field assignment, so OnPropertyChanged is not
        ' raised for the restored values.
        _curTemplateName = _oldTemplateName
        _curDescription = _oldDescription
        _curTemplateStatus = _oldTemplateStatus
        _curCustomerOutputExtension = _oldCustomerOutputExtension
        _curEncryptCustomerOutputFile = _oldEncryptCustomerOutputFile
        _curEnclosureCharacter = _oldEnclosureCharacter
        _curOutputFormat = _oldOutputFormat
    End Sub

    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)
        Try
            ' The base content is read first, then each element by name in exactly the order
            ' WriteXml writes them; reordering one side without the other breaks loading.
            MyBase.ReadXml(reader)
            ' MasterTemplateNonFixed primitives
            _curTemplateName = ReadXMLElement(reader, "_curTemplateName")
            _oldTemplateName = ReadXMLElement(reader, "_oldTemplateName")
            _oriTemplateName = ReadXMLElement(reader, "_oriTemplateName")
            _curDescription = ReadXMLElement(reader, "_curDescription")
            _oldDescription = ReadXMLElement(reader, "_oldDescription")
            _oriDescription = ReadXMLElement(reader, "_oriDescription")
            _curTemplateStatus = ReadXMLElement(reader, "_curTemplateStatus")
            _oldTemplateStatus = ReadXMLElement(reader, "_oldTemplateStatus")
            _oriTemplateStatus = ReadXMLElement(reader, "_oriTemplateStatus")
            _curCustomerOutputExtension = ReadXMLElement(reader, "_curCustomerOutputExtension")
            _oldCustomerOutputExtension = ReadXMLElement(reader, "_oldCustomerOutputExtension")
            _oriCustomerOutputExtension = ReadXMLElement(reader, "_oriCustomerOutputExtension")
            _curEncryptCustomerOutputFile = ReadXMLElement(reader, "_curEncryptCustomerOutputFile")
            _oldEncryptCustomerOutputFile = ReadXMLElement(reader, "_oldEncryptCustomerOutputFile")
            _oriEncryptCustomerOutputFile = ReadXMLElement(reader, "_oriEncryptCustomerOutputFile")
            _curEnclosureCharacter = ReadXMLElement(reader, "_curEnclosureCharacter")
            _oldEnclosureCharacter = ReadXMLElement(reader, "_oldEnclosureCharacter")
            _oriEnclosureCharacter = ReadXMLElement(reader, "_oriEnclosureCharacter")

            ' The detail collection reads its own wrapper element here, between the enclosure
            ' character and the output format, matching where WriteXml emits it.
            _curMasterTemplateNonFixedDetailCollection.ReadXml(reader)

            _curOutputFormat = ReadXMLElement(reader, "_curOutputFormat")
            _oldOutputFormat = ReadXMLElement(reader, "_oldOutputFormat")
            _oriOutputFormat = ReadXMLElement(reader, "_oriOutputFormat")
            ' Consumes this object's closing tag and leaves the reader on the node that follows.
            reader.ReadEndElement()
            ' A freshly read object matches its stored form, so it starts out not dirty.
            _isDirty = False
        Catch ex As Exception
            ' Errors are shown to the user and then rethrown, so a partly read object is not
            ' taken as loaded.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        ' Only the content is written here; the surrounding element comes from the caller, as in
        ' the item loop of MasterTemplateNonFixedCollection.WriteXml.
        MyBase.WriteXml(writer)
        ' MasterTemplate primitives
        WriteXmlElement(writer, "_curTemplateName", _curTemplateName)
        WriteXmlElement(writer, "_oldTemplateName", _oldTemplateName)
        WriteXmlElement(writer, "_oriTemplateName", _oriTemplateName)
        WriteXmlElement(writer, "_curDescription", _curDescription)
        WriteXmlElement(writer, "_oldDescription", _oldDescription)
        WriteXmlElement(writer, "_oriDescription", _oriDescription)
        WriteXmlElement(writer, "_curTemplateStatus", _curTemplateStatus)
        WriteXmlElement(writer, "_oldTemplateStatus", _oldTemplateStatus)
        WriteXmlElement(writer, "_oriTemplateStatus", _oriTemplateStatus)
        WriteXmlElement(writer, "_curCustomerOutputExtension", _curCustomerOutputExtension)
        WriteXmlElement(writer, "_oldCustomerOutputExtension", _oldCustomerOutputExtension)
        WriteXmlElement(writer, "_oriCustomerOutputExtension", _oriCustomerOutputExtension)
        WriteXmlElement(writer, "_curEncryptCustomerOutputFile", _curEncryptCustomerOutputFile)
        WriteXmlElement(writer, "_oldEncryptCustomerOutputFile", _oldEncryptCustomerOutputFile)
        WriteXmlElement(writer, "_oriEncryptCustomerOutputFile", _oriEncryptCustomerOutputFile)
        WriteXmlElement(writer, "_curEnclosureCharacter", _curEnclosureCharacter)
        WriteXmlElement(writer, "_oldEnclosureCharacter", _oldEnclosureCharacter)
        WriteXmlElement(writer, "_oriEnclosureCharacter", _oriEnclosureCharacter)

        ' Written at this point so that ReadXml finds the collection wrapper between the enclosure
        ' and output-format elements.
        _curMasterTemplateNonFixedDetailCollection.WriteXml(writer)

        WriteXmlElement(writer, "_curOutputFormat", _curOutputFormat)
        WriteXmlElement(writer, "_oldOutputFormat", _oldOutputFormat)
        WriteXmlElement(writer, "_oriOutputFormat", _oriOutputFormat)
    End Sub

    Public Property IsDraft() As Boolean
        Get
            Return _isDraft
        End Get
        Set(ByVal Value As Boolean)
            _isDraft = Value
        End Set
    End Property


    '--------------------------------------------
    ' Persistence Members
    '--------------------------------------------
    ''' <summary>
    ''' Public method that saves any changes to xml file
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)
        ' First the IsChild check
        If IsChild Then
            Throw New Exception("Unable to save child object")
        End If
        Dim xs As XmlSerializer = New XmlSerializer(GetType(MasterTemplateNonFixed))
        ' FileMode.Create replaces any existing file, and the Finally block closes the stream even
        ' if serialization throws.
        Dim s As FileStream = File.Open(filename, FileMode.Create)
        Try
            xs.Serialize(s, Me)
        Finally
            s.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Public method that saves any changes to xml file
    ''' </summary>
    ''' <remarks>New version (MasterTemplate is collapsed)</remarks>
    Public Sub SaveToFile2(ByVal filename As String, Optional ByVal fileToBeDeleted As String = "")
        ' First the IsChild check
        If IsChild Then
            Throw New Exception("Unable to save child object")
        End If
        ' The summary row copies the list-level settings so that the saved file carries a summary
        ' alongside the full template.
        Dim tmpMasterTemplateList As MasterTemplateList = New MasterTemplateList()
        Dim xfT As MagicFileTemplate = New MagicFileTemplate()

        Dim xsT As XmlSerializer = New XmlSerializer(GetType(MasterTemplateNonFixed))
        Dim xsTL As XmlSerializer = New XmlSerializer(GetType(MasterTemplateList))
        Dim xsFT As XmlSerializer = New XmlSerializer(GetType(MagicFileTemplate))

        Dim sT As MemoryStream = New MemoryStream()

        ' Template list
        tmpMasterTemplateList.TemplateName = Me.TemplateName
        tmpMasterTemplateList.Description = Me.Description
        tmpMasterTemplateList.OutputFormat = Me.OutputFormat
        tmpMasterTemplateList.EncryptCustomerOutputFile = Me.EncryptCustomerOutputFile
        tmpMasterTemplateList.TemplateStatus = Me.TemplateStatus
        tmpMasterTemplateList.IsDraft = Me.IsDraft
        ' Marks the summary as a non-fixed template.
        tmpMasterTemplateList.IsFixed = False

        ' Template
        xsT.Serialize(sT, Me)
        xfT.DetailValue = HelperModule.AESEncrypt(Encoding.UTF8.GetString(sT.ToArray))
        sT.Close()
        ' A fresh stream is needed because the first one was closed; the summary row goes through
        ' the same serialize, decode and encrypt steps into ListValue.
        sT = New MemoryStream()
        xsTL.Serialize(sT, tmpMasterTemplateList)
        xfT.ListValue = HelperModule.AESEncrypt(Encoding.UTF8.GetString(sT.ToArray))
        sT.Close()

        ' The optional old file is deleted before the new one is opened. The default empty string
        ' skips the delete, and when both paths are the same the file is simply recreated.
        If fileToBeDeleted.Trim.Length > 0 Then
            File.Delete(fileToBeDeleted)
        End If
        ' The wrapper holds the two encrypted strings and is itself written as plain XML,
        ' replacing any file already at filename.
        Dim sFT As FileStream = File.Open(filename, FileMode.Create)

        Try
            xsFT.Serialize(sFT, xfT)
        Finally
            sFT.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Public method that reads and loads any changes from xml file
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)
        ' First the IsChild check
        If IsChild Then
            Throw New Exception("Unable to load child object")
        End If
        Dim xs As XmlSerializer = New XmlSerializer(GetType(MasterTemplateNonFixed))
        ' FileMode.Open requires an existing file and throws when it is missing.
        Dim s As FileStream = File.Open(filename, FileMode.Open)
        Dim t As MasterTemplateNonFixed
        Try
            ' A separate instance is deserialized and its fields are then copied into this one by
            ' Clone, because XmlSerializer always creates a new object rather than filling an
            ' existing one.
            t = CType(xs.Deserialize(s), MasterTemplateNonFixed)
        Finally
            s.Close()
        End Try
        Clone(t)
        ' Validate also sets _isDirty, so an object loaded this way reports itself dirty.
        Validate()
    End Sub

    ''' <summary>
    ''' Public method that reads and loads any changes from xml file
    ''' </summary>
    ''' <remarks>New version (MasterTemplate is collapsed)</remarks>
    Public Function LoadFromFile2(ByVal filename As String) As MasterTemplateNonFixed

        ' Unlike LoadFromFile, this has no child check and leaves the current object unchanged;
        ' the loaded template is only returned, so callers must use the result.
        Dim xsT As XmlSerializer = New XmlSerializer(GetType(MasterTemplateNonFixed))

        Dim strXMLBase64 As String

        Dim xpDoc As XPathDocument = New XPathDocument(filename)
        Dim xnTemp As XPathNavigator = xpDoc.CreateNavigator()
        ' Only DetailValue is read; the ListValue summary written by SaveToFile2 plays no part in
        ' loading.
        Dim xnodeTemp As XPathNodeIterator = xnTemp.Select("/MagicFileTemplate/DetailValue")
        Dim t As MasterTemplateNonFixed = New MasterTemplateNonFixed()

        xnodeTemp.MoveNext()
        ' Takes the text of the first matching node, which is the AES-encrypted XML that
        ' SaveToFile2 stored.
        strXMLBase64 = xnodeTemp.Current.Value

        ' Decryption yields the XML text, which is encoded back to UTF-8 bytes for the reader,
        ' reversing the decoding step in SaveToFile2.
        Dim s As MemoryStream = New MemoryStream(Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(strXMLBase64)))
        s.Position = 0
        Dim xrSettings As XmlReaderSettings = New XmlReaderSettings()
        ' Whitespace nodes are kept as written rather than dropped by the reader.
        xrSettings.IgnoreWhitespace = False
        Dim xr As XmlReader = XmlReader.Create(s, xrSettings)


        ' The instance created above is replaced by the deserialized one.
        t = CType(xsT.Deserialize(xr), MasterTemplateNonFixed)

        s.Close()
        xr.Close()

        Return t
    End Function

    '--------------------------------------------
    ' Cloneable Members
    '--------------------------------------------
    Protected Overloads Overrides Sub Clone(ByVal obj As BusinessBase)
        ' The base state is copied first, then every scalar in all three of its copies.
        MyBase.Clone(obj)
        Dim tmp As MasterTemplateNonFixed
        tmp = CType(obj, MasterTemplateNonFixed)
        ' MasterTemplate primitives
        _curTemplateName = tmp._curTemplateName
        _oldTemplateName = tmp._oldTemplateName
        _oriTemplateName = tmp._oriTemplateName
        _curDescription = tmp._curDescription
        _oldDescription = tmp._oldDescription
        _oriDescription = tmp._oriDescription
        _curTemplateStatus = tmp._curTemplateStatus
        _oldTemplateStatus = tmp._oldTemplateStatus
        _oriTemplateStatus = tmp._oriTemplateStatus
        _curCustomerOutputExtension = tmp._curCustomerOutputExtension
        _oldCustomerOutputExtension = tmp._oldCustomerOutputExtension
        _oriCustomerOutputExtension = tmp._oriCustomerOutputExtension
        _curEncryptCustomerOutputFile = tmp._curEncryptCustomerOutputFile
        _oldEncryptCustomerOutputFile = tmp._oldEncryptCustomerOutputFile
        _oriEncryptCustomerOutputFile = tmp._oriEncryptCustomerOutputFile
        _curEnclosureCharacter = tmp._curEnclosureCharacter
        _oldEnclosureCharacter = tmp._oldEnclosureCharacter
        _oriEnclosureCharacter = tmp._oriEnclosureCharacter

        ' The reference is shared, not copied: after LoadFromFile, this object and the
        ' deserialized one point at the same detail collection.
        _curMasterTemplateNonFixedDetailCollection = tmp._curMasterTemplateNonFixedDetailCollection

        _curOutputFormat = tmp._curOutputFormat
        _oldOutputFormat = tmp._oldOutputFormat
        _oriOutputFormat = tmp._oriOutputFormat
    End Sub

    '--------------------------------------------
    ' Validatable Members
    '--------------------------------------------
    Public Overrides Sub Validate()
        ' Rules run first, then the object is marked dirty, and then each detail item validates
        ' itself.
        ValidationEngine.Validate()
        _isDirty = True

        Dim item As MasterTemplateNonFixedDetail
        For Each item In _curMasterTemplateNonFixedDetailCollection
            item.Validate()
        Next
    End Sub

    Public Overrides ReadOnly Property IsValid() As Boolean
        Get
            Dim item As MasterTemplateNonFixedDetail

            ' Returns at the first failure; an empty detail collection adds no failures.
            If Not ValidationEngine.IsValid Then
                Return False
            End If

            For Each item In _curMasterTemplateNonFixedDetailCollection
                If Not item.IsValid Then
                    Return False
                End If
            Next

            Return True
        End Get
    End Property

    '--------------------------------------------
    ' Initializer Members
    '--------------------------------------------
    Protected Overrides Sub Initialize()
        ' TemplateName and CustomerOutputExtension each get two rules, required plus a
        ' special-character check, while Description is only required.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("TemplateName", "Template Name"))

        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("Description", "Description"))

        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("CustomerOutputExtension", "Output Extension"))

        ' E01000010: Cannot have special characters.
        ValidationEngine.AddValidationRule(AddressOf E01000010, _
            New ValidationArgs("TemplateName", "Template Name"))

        ValidationEngine.AddValidationRule(AddressOf E01000030, _
           New ValidationArgs("CustomerOutputExtension", "Output Extension"))

        ' Runs all registered rules once as part of initialization.
        ValidationEngine.Validate()
    End Sub

    '--------------------------------------------
    ' Business Rules
    '--------------------------------------------
    ''' <summary>
    ''' Error if contains any special characters.
    ''' </summary>
    Public Function E01000010(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            Dim s As String
            ' Get target property value.
            s = CStr(CallByName(target, e.PropertyName, CallType.Get))

            Dim outData As Integer
            ' The search set covers punctuation such as . ; , / \ : and quotes; for "Sales.Q1" the
            ' '.' is found at index 5, so the rule fails.
            outData = s.IndexOfAny(".;!,@#$%^&*+=/\?'|:<>`~""".ToCharArray)

            ' An empty string passes here and leaves emptiness to the required rule; Nothing makes
            ' IndexOfAny throw and lands in the Catch, which also passes.
            If Not IsNothingOrEmptyString(s) AndAlso outData <> -1 Then
                ' Set error message.
                e.Description = String.Format(MsgReader.GetString("E01000010"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Error if contains any special characters.
    ''' </summary>
    Public Function E01000030(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            Dim s As String
            ' Get target property value.
            s = CStr(CallByName(target, e.PropertyName, CallType.Get))

            Dim outData As Integer
            ' The set is wider than in E01000010 and adds brackets, braces, parentheses, hyphen
            ' and underscore; "csv_out" fails at index 3, while "csv" passes.
            outData = s.IndexOfAny(".;!,@#$%^&*()-_+=/\?'|{}:[]<>`~""".ToCharArray)

            If Not IsNothingOrEmptyString(s) AndAlso outData <> -1 Then
                ' Set error message.
                e.Description = String.Format(MsgReader.GetString("E01000010"), ValidationArgs.GetFriendlyPropertyName(e))
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try

    End Function

End Class
