' Defines a fixed-format output template business object and a bindable list of such templates.
' Each editable setting is kept three times: a live value changed through trimming property
' setters, a snapshot taken by BeginEdit and restored by CancelEdit, and a committed copy written
' by ApplyEdit. The object is saved either as plain XML through XmlSerializer (SaveToFile and
' LoadFromFile) or as a MagicFileTemplate whose DetailValue and ListValue hold AESEncrypt output
' of the serialized template and of a MasterTemplateList summary (SaveToFile2 and LoadFromFile2).
' Rules registered in Initialize check the header fields, and Validate, IsValid and IsDirty also
' walk the child detail collection. The list class writes and reads a wrapper element that holds
' one element per template.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' Template whose XML form is written element by element by WriteXml and read back in the same
''' order by ReadXml; the base class supplies the edit, validation and XML helper members used here.
''' </summary>
<Serializable()> _
Public Class MasterTemplateFixed
  Inherits ZALVALIX.MAGIC.Common.BusinessBase


#Region " Member Variables "

  ''' <summary>
  ''' Shared across all instances; messages come from the resource file in the assembly that holds
  ''' ZALVALIXExceptionManager.
  ''' </summary>
  Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

  ''' <summary>
  ''' Each setting uses a cur/old/ori triple: _cur is what the properties expose, _old is the
  ''' BeginEdit snapshot that CancelEdit restores, and _ori is the value last committed by
  ''' ApplyEdit.
  ''' </summary>
  Private _curTemplateName As String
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

  Private _curDelimiterCharacter As String
  Private _oldDelimiterCharacter As String
  Private _oriDelimiterCharacter As String

  ''' <summary>
  ''' NewLine and Delimiter are kept as opposites by their setters once either is set, and the
  ''' DelimiterCharacter setter also forces delimiter mode; both start False.
  ''' </summary>
  Private _curNewLine As Boolean
  Private _oldNewLine As Boolean
  Private _oriNewLine As Boolean

  Private _curDelimiter As Boolean
  Private _oldDelimiter As Boolean
  Private _oriDelimiter As Boolean

  ''' <summary>
  ''' Created with the object and outside the edit snapshots: BeginEdit, CancelEdit and ApplyEdit
  ''' leave it untouched, while ReadXml fills it and Clone assigns it from the source.
  ''' </summary>
  Private _curMasterTemplateFixedDetailCollection As New MasterTemplateFixedDetailCollection

  Private _curOutputFormat As String
  Private _oldOutputFormat As String
  Private _oriOutputFormat As String

  Private _curCreatedBy As String
  Private _curCreatedDate As DateTime

  Private _curModifiedBy As String
  Private _curModifiedDate As DateTime
  Private _oriModifiedBy As String
  Private _oriModifiedDate As DateTime

  ' Adding to enable draft save
  Private _isDraft As Boolean

#End Region

#Region " Constructors "

  Public Sub New()

    Initialize()

  End Sub

#End Region

#Region " Properties "
  Public Property TemplateName() As String
    Get
      Return _curTemplateName
    End Get
    Set(ByVal Value As String)
      ' Trimming before the comparison means ' Payroll ' and 'Payroll' count as the same value, so
      ' no change event fires. VB string comparison treats Nothing and an empty string as equal,
      ' so setting '' over Nothing raises nothing either; the other string setters behave the same
      ' way.
      If Value IsNot Nothing Then Value = Value.Trim()
      If _curTemplateName <> Value Then
        _curTemplateName = Value
        OnPropertyChanged("TemplateName")
      End If
    End Set
  End Property

  Public Property Description() As String
    Get
      Return _curDescription
    End Get
    Set(ByVal Value As String)
      If Value IsNot Nothing Then Value = Value.Trim()
      If _curDescription <> Value Then
        _curDescription = Value
        OnPropertyChanged("Description")
      End If
    End Set
  End Property

  Public Property TemplateStatus() As Boolean
    Get
      Return _curTemplateStatus
    End Get
    Set(ByVal Value As Boolean)
      If _curTemplateStatus <> Value Then
        _curTemplateStatus = Value
        OnPropertyChanged("TemplateStatus")
      End If
    End Set
  End Property

  Public Property CustomerOutputExtension() As String
    Get
      Return _curCustomerOutputExtension
    End Get
    Set(ByVal Value As String)
      If Value IsNot Nothing Then Value = Value.Trim()
      If _curCustomerOutputExtension <> Value Then
        _curCustomerOutputExtension = Value
        OnPropertyChanged("CustomerOutputExtension")
      End If
    End Set
  End Property

  Public Property EncryptCustomerOutputFile() As Boolean
    Get
      Return _curEncryptCustomerOutputFile
    End Get
    Set(ByVal Value As Boolean)
      If _curEncryptCustomerOutputFile <> Value Then
        _curEncryptCustomerOutputFile = Value
        OnPropertyChanged("EncryptCustomerOutputFile")
      End If
    End Set
  End Property

  Public Property DelimiterCharacter() As String
    Get
      Return _curDelimiterCharacter
    End Get
    Set(ByVal Value As String)
      If Value IsNot Nothing Then Value = Value.Trim()
      If _curDelimiterCharacter <> Value Then
        _curDelimiterCharacter = Value
        ' Choosing a delimiter character switches the template to delimiter mode: with NewLine
        ' True and Delimiter False, setting '|' leaves NewLine False and Delimiter True. Only the
        ' DelimiterCharacter change event is raised here, not events for the two flags.
        _curNewLine = False
        _curDelimiter = True

        OnPropertyChanged("DelimiterCharacter")
      End If
    End Set
  End Property

  Public Property NewLine() As Boolean
    Get
      Return _curNewLine
    End Get
    Set(ByVal Value As Boolean)
      If _curNewLine <> Value Then
        _curNewLine = Value
        ' Keeps the pair exclusive: NewLine True clears Delimiter, and NewLine False turns
        ' Delimiter on.
        _curDelimiter = Not _curNewLine

        OnPropertyChanged("NewLine")
      End If
    End Set
  End Property

  Public Property Delimiter() As Boolean
    Get
      Return _curDelimiter
    End Get
    Set(ByVal Value As Boolean)
      If _curDelimiter <> Value Then
        _curDelimiter = Value
        ' Mirror of the NewLine setter: Delimiter True clears NewLine, and Delimiter False turns
        ' NewLine on.
        _curNewLine = Not _curDelimiter

        OnPropertyChanged("Delimiter")
      End If
    End Set
  End Property

  Public ReadOnly Property MasterTemplateFixedDetailCollection() As MasterTemplateFixedDetailCollection
    Get
      Return _curMasterTemplateFixedDetailCollection
    End Get
  End Property

  Public Property OutputFormat() As String
    Get
      Return _curOutputFormat
    End Get
    Set(ByVal Value As String)
      If Value IsNot Nothing Then Value = Value.Trim()
      If _curOutputFormat <> Value Then
        _curOutputFormat = Value
        OnPropertyChanged("OutputFormat")
      End If
    End Set
  End Property

  ' Adding to enable draft save
  Public Property IsDraft() As Boolean
    Get
      Return _isDraft
    End Get
    Set(ByVal Value As Boolean)
      ' Unlike the other setters this one neither compares nor raises a change event, and IsDraft
      ' has no edit snapshot; SaveToFile2 copies it into the list summary.
      _isDraft = Value
    End Set
  End Property

#End Region

#Region "Read-only Property"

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

#End Region

  ''' <summary>
  ''' Commits the live values into the _ori copies; the _old snapshots and the detail collection
  ''' stay as they are.
  ''' </summary>
  Public Overrides Sub ApplyEdit()
    _oriTemplateName = _curTemplateName

    _oriDescription = _curDescription

    _oriTemplateStatus = _curTemplateStatus

    _oriCustomerOutputExtension = _curCustomerOutputExtension

    _oriEncryptCustomerOutputFile = _curEncryptCustomerOutputFile

    _oriDelimiterCharacter = _curDelimiterCharacter

    _oriNewLine = _curNewLine

    _oriDelimiter = _curDelimiter

    _oriOutputFormat = _curOutputFormat

  End Sub

  ''' <summary>
  ''' Snapshots the live values for a later CancelEdit; calling it again overwrites the earlier
  ''' snapshot.
  ''' </summary>
  Public Overrides Sub BeginEdit()
    _oldTemplateName = _curTemplateName

    _oldDescription = _curDescription

    _oldTemplateStatus = _curTemplateStatus

    _oldCustomerOutputExtension = _curCustomerOutputExtension

    _oldEncryptCustomerOutputFile = _curEncryptCustomerOutputFile

    _oldDelimiterCharacter = _curDelimiterCharacter

    _oldNewLine = _curNewLine

    _oldDelimiter = _curDelimiter

    _oldOutputFormat = _curOutputFormat

  End Sub

  ''' <summary>
  ''' Restores the live fields straight from the BeginEdit snapshot without using the setters, so no
  ''' change events fire; without a prior BeginEdit it copies whatever the _old fields hold,
  ''' initially Nothing or False.
  ''' </summary>
  Public Overrides Sub CancelEdit()
    _curTemplateName = _oldTemplateName

    _curDescription = _oldDescription

    _curTemplateStatus = _oldTemplateStatus

    _curCustomerOutputExtension = _oldCustomerOutputExtension

    _curEncryptCustomerOutputFile = _oldEncryptCustomerOutputFile

    _curDelimiterCharacter = _oldDelimiterCharacter

    _curNewLine = _oldNewLine

    _curDelimiter = _oldDelimiter

    _curOutputFormat = _oldOutputFormat

  End Sub

#Region " Xml Serialization "

  ''' <summary>
  ''' Reads elements in exactly the order WriteXml writes them, with the detail collection between
  ''' the delimiter flags and the output format, so a field added to one method must be added at the
  ''' same position in the other. The final ReadEndElement consumes the closing tag of the element
  ''' that encloses this object.
  ''' </summary>
  Protected Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
    Try
      MyBase.ReadXml(reader)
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

      _curDelimiterCharacter = ReadXMLElement(reader, "_curDelimiterCharacter")
      _oldDelimiterCharacter = ReadXMLElement(reader, "_oldDelimiterCharacter")
      _oriDelimiterCharacter = ReadXMLElement(reader, "_oriDelimiterCharacter")

      _curNewLine = ReadXMLElement(reader, "_curNewLine")
      _oldNewLine = ReadXMLElement(reader, "_oldNewLine")
      _oriNewLine = ReadXMLElement(reader, "_oriNewLine")

      _curDelimiter = ReadXMLElement(reader, "_curDelimiter")
      _oldDelimiter = ReadXMLElement(reader, "_oldDelimiter")
      _oriDelimiter = ReadXMLElement(reader, "_oriDelimiter")

      _curMasterTemplateFixedDetailCollection.ReadXml(reader)

      _curOutputFormat = ReadXMLElement(reader, "_curOutputFormat")
      _oldOutputFormat = ReadXMLElement(reader, "_oldOutputFormat")
      _oriOutputFormat = ReadXMLElement(reader, "_oriOutputFormat")
      reader.ReadEndElement()
    Catch e As Exception
      ' A read failure is shown to the user and then passed on, so the load does not complete with
      ' a partly filled object.
      MessageBox.Show(e.Message)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Writes the cur, old and ori value of every setting so a reloaded object keeps its edit state;
  ''' IsDraft and the created and modified fields are not among the elements written here.
  ''' </summary>
  Protected Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
    MyBase.WriteXml(writer)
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

    WriteXmlElement(writer, "_curDelimiterCharacter", _curDelimiterCharacter)
    WriteXmlElement(writer, "_oldDelimiterCharacter", _oldDelimiterCharacter)
    WriteXmlElement(writer, "_oriDelimiterCharacter", _oriDelimiterCharacter)

    WriteXmlElement(writer, "_curNewLine", _curNewLine)
    WriteXmlElement(writer, "_oldNewLine", _oldNewLine)
    WriteXmlElement(writer, "_oriNewLine", _oriNewLine)

    WriteXmlElement(writer, "_curDelimiter", _curDelimiter)
    WriteXmlElement(writer, "_oldDelimiter", _oldDelimiter)
    WriteXmlElement(writer, "_oriDelimiter", _oriDelimiter)

    _curMasterTemplateFixedDetailCollection.WriteXml(writer)

    WriteXmlElement(writer, "_curOutputFormat", _curOutputFormat)
    WriteXmlElement(writer, "_oldOutputFormat", _oldOutputFormat)
    WriteXmlElement(writer, "_oriOutputFormat", _oriOutputFormat)
  End Sub

  Public Sub SaveToFile(ByVal filename As String)

    ' Only a top-level object may be saved to or loaded from a file.
    If Me.IsChild Then
      Throw New Exception("Unable to save child object")
    End If

    Dim serializer As New XmlSerializer(GetType(MasterTemplateFixed))
    Dim writer2 As FileStream

    ' FileMode.Create replaces any existing file of that name, and the Finally closes the stream
    ' even when serialization throws.
    writer2 = File.Open(filename, FileMode.Create)
    Try
      serializer.Serialize(writer2, Me)
    Finally
      writer2.Close()
    End Try

  End Sub

  ''' <summary>
  ''' Produces the file LoadFromFile2 reads: the full template and a MasterTemplateList summary are
  ''' each serialized to XML in memory, turned into UTF-8 text, passed through AESEncrypt and placed
  ''' in a MagicFileTemplate, which is then serialized to filename.
  ''' </summary>
  Public Sub SaveToFile2(ByVal filename As String, ByVal fileToBeDeleted As String)

    If Me.IsChild Then
      Throw New Exception("Unable to save child object")
    End If

    Dim mstTmplList As New MasterTemplateList
    Dim magicFileTemplate As New ZALVALIX.MAGIC.Common.MagicFileTemplate

    Dim serializer As New XmlSerializer(GetType(MasterTemplateFixed))
    Dim serializerMaster As New XmlSerializer(GetType(MasterTemplateList))
    Dim serializerTemplate As New XmlSerializer(GetType(MagicFileTemplate))

    Dim writer As New IO.MemoryStream
    Dim writer2 As FileStream

    '-- Serilize MasterTemplateList object
    mstTmplList.TemplateName = Me.TemplateName
    mstTmplList.Description = Me.Description

    mstTmplList.OutputFormat = Me.OutputFormat

    mstTmplList.EncryptCustomerOutputFile = Me.EncryptCustomerOutputFile

    mstTmplList.TemplateStatus = Me.TemplateStatus
    ' Adding to enable draft save
    mstTmplList.IsDraft = Me.IsDraft
    ' Marks the summary as describing a fixed template; CustomerOutputExtension, the delimiter
    ' settings and the detail rows are not copied to it and travel only inside DetailValue.
    mstTmplList.IsFixed = True

    '-- Convert
    serializer.Serialize(writer, Me)
    ' The whole object, details included, is serialized here, so DetailValue carries everything
    ' LoadFromFile2 needs to rebuild the template.
    magicFileTemplate.DetailValue = AESEncrypt(System.Text.Encoding.UTF8.GetString(writer.ToArray))
    writer.Close()

    ' A fresh stream is needed because the first one is closed; reusing a stream would also have
    ' appended the list XML after the template XML.
    writer = New IO.MemoryStream
    serializerMaster.Serialize(writer, mstTmplList)
    magicFileTemplate.ListValue = AESEncrypt(System.Text.Encoding.UTF8.GetString(writer.ToArray))
    writer.Close()

    'Delete the file if there is any existing file first
    If fileToBeDeleted.Trim.Length > 0 Then
      ' Runs before the new file is opened, so passing the same path for both arguments deletes
      ' that file and then recreates it; a blank name skips the delete.
      File.Delete(fileToBeDeleted)
    End If

    writer2 = File.Open(filename, FileMode.Create)

    '-- Write to file
    Try
      serializerTemplate.Serialize(writer2, magicFileTemplate)
    Finally
      writer2.Close()
    End Try

  End Sub

  ''' <summary>
  ''' Reads a plain XML file written by SaveToFile into a temporary object and copies its state into
  ''' this instance, because an object cannot replace itself.
  ''' </summary>
  Public Sub LoadFromFile(ByVal filename As String)

    Dim mstFixed As MasterTemplateFixed

    If Me.IsChild Then
      Throw New Exception("Unable to load child object")
    End If

    Dim serializer As New XmlSerializer(GetType(MasterTemplateFixed))
    Dim reader As FileStream

    reader = File.Open(filename, FileMode.Open)
    Try
      mstFixed = CType(serializer.Deserialize(reader), MasterTemplateFixed)
    Finally
      reader.Close()
    End Try

    ' Clone copies every field of the loaded object, old and ori snapshots included, into Me.
    Clone(mstFixed)

    ' Re-runs the rules so the broken-rule state matches the loaded values rather than those
    ' checked at construction.
    Me.Validate()
  End Sub

  ''' <summary>
  ''' Reads the file written by SaveToFile2 and returns a new object; unlike LoadFromFile it leaves
  ''' this instance as it is and does not check IsChild. Only DetailValue is read; ListValue is not
  ''' used.
  ''' </summary>
  Public Function LoadFromFile2(ByVal filename As String) As MasterTemplateFixed
    Dim serializer As New XmlSerializer(GetType(MasterTemplateFixed))
    Dim strDetailFixed As String

    'Read MagicFileTemplate.xml
    Dim reader As New XPathDocument(filename)
    Dim navigator As XPathNavigator = reader.CreateNavigator()

    'Read the DetailValue
    Dim nodeSelected As Xml.XPath.XPathNodeIterator
    Dim fileTemplate As New MasterTemplateFixed

    ' The path matches the root and element names XmlSerializer gives MagicFileTemplate by
    ' default; MoveNext moves the iterator onto the first match before Current is read.
    nodeSelected = navigator.Select("/MagicFileTemplate/DetailValue")
    nodeSelected.MoveNext()

    strDetailFixed = nodeSelected.Current.Value

    'Convert the strDetailFixed string to Business object templateFixed object
    Dim memReader As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(AESDecrypt(strDetailFixed)))
    memReader.Position = 0

    Dim p_objSettings As New XmlReaderSettings
    p_objSettings.IgnoreWhitespace = False
    Dim rdReader As Xml.XmlReader = XmlReader.Create(memReader, p_objSettings)
    fileTemplate = serializer.Deserialize(rdReader)
    memReader.Close()
    rdReader.Close()

    Return fileTemplate

  End Function
  ''' <summary>
  ''' Copies all three snapshots of every setting from obj, which must be a MasterTemplateFixed or
  ''' the CType throws InvalidCastException; the detail collection field is assigned from the source
  ''' rather than rebuilt item by item.
  ''' </summary>
  Protected Overrides Sub Clone(ByVal obj As ZALVALIX.MAGIC.Common.BusinessBase)
    MyBase.Clone(obj)
    Dim source As MasterTemplateFixed = CType(obj, MasterTemplateFixed)

    _curTemplateName = source._curTemplateName
    _oldTemplateName = source._oldTemplateName
    _oriTemplateName = source._oriTemplateName

    _curDescription = source._curDescription
    _oldDescription = source._oldDescription
    _oriDescription = source._oriDescription

    _curTemplateStatus = source._curTemplateStatus
    _oldTemplateStatus = source._oldTemplateStatus
    _oriTemplateStatus = source._oriTemplateStatus

    _curCustomerOutputExtension = source._curCustomerOutputExtension
    _oldCustomerOutputExtension = source._oldCustomerOutputExtension
    _oriCustomerOutputExtension = source._oriCustomerOutputExtension

    _curEncryptCustomerOutputFile = source._curEncryptCustomerOutputFile
    _oldEncryptCustomerOutputFile = source._oldEncryptCustomerOutputFile
    _oriEncryptCustomerOutputFile = source._oriEncryptCustomerOutputFile

    _curDelimiterCharacter = source._curDelimiterCharacter
    _oldDelimiterCharacter = source._oldDelimiterCharacter
    _oriDelimiterCharacter = source._oriDelimiterCharacter

    _curNewLine = source._curNewLine
    _oldNewLine = source._oldNewLine
    _oriNewLine = source._oriNewLine

    _curDelimiter = source._curDelimiter
    _oldDelimiter = source._oldDelimiter
    _oriDelimiter = source._oriDelimiter

    _curMasterTemplateFixedDetailCollection = source._curMasterTemplateFixedDetailCollection

    _curOutputFormat = source._curOutputFormat
    _oldOutputFormat = source._oldOutputFormat
    _oriOutputFormat = source._oriOutputFormat

  End Sub

#End Region

#Region " IsValid And IsDirty "

  ''' <summary>
  ''' Runs this object's own rules, then every detail's, so details are validated even when the
  ''' header fails.
  ''' </summary>
  Public Overrides Sub Validate()
    MyBase.ValidationEngine.Validate()
    For Each masterTemplateFixedDetail As MasterTemplateFixedDetail In _curMasterTemplateFixedDetailCollection
      masterTemplateFixedDetail.Validate()
    Next

  End Sub

  ''' <summary>
  ''' Returns False at the first broken rule, header first and then details in collection order, and
  ''' True only when every part passes; with no details the header rules alone decide.
  ''' </summary>
  Public Overrides ReadOnly Property IsValid() As Boolean
    Get
      If Not MyBase.ValidationEngine.IsValid() Then
        Return False
      End If

      For Each masterTemplateFixedDetail As MasterTemplateFixedDetail In _curMasterTemplateFixedDetailCollection
        If Not masterTemplateFixedDetail.IsValid Then
          Return False
        End If
      Next

      Return True
    End Get
  End Property

  ''' <summary>
  ''' Any dirty detail makes the template dirty because the loop returns that detail's True;
  ''' otherwise the header's own dirty state from the base class decides.
  ''' </summary>
  Public Overrides ReadOnly Property IsDirty() As Boolean
    Get
      For Each masterTemplateFixedDetail As MasterTemplateFixedDetail In Me.MasterTemplateFixedDetailCollection
        If masterTemplateFixedDetail.IsDirty Then
          Return masterTemplateFixedDetail.IsDirty
        End If
      Next
      Return MyBase.IsDirty
    End Get
  End Property

#End Region

#Region " Validation "

  ''' <summary>
  ''' Registers the rules once per instance from the constructor; TemplateName and
  ''' CustomerOutputExtension each carry both a required rule and a character rule, so either rule
  ''' can mark them broken.
  ''' </summary>
  Protected Overrides Sub Initialize()
    'Initialize Everything
    Dim args As ValidationArgs
    args = New ValidationArgs("TemplateName", "Template Name")
    ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, args)

    args = New ValidationArgs("Description", "Description")
    ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, args)

    args = New ValidationArgs("CustomerOutputExtension", "Output Extension")
    ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, args)

    args = New ValidationArgs("TemplateName", "Template Name")
    ValidationEngine.AddValidationRule(AddressOf E01010010, args)

    args = New ValidationArgs("CustomerOutputExtension", "Output Extension")
    ValidationEngine.AddValidationRule(AddressOf E01010030, args)

    args = New ValidationArgs("DelimiterCharacter", "Delimiter Character")
    ValidationEngine.AddValidationRule(AddressOf E01010040, args)

    ' Evaluates the rules against the initial empty values so broken-rule state exists before any
    ' property is set.
    ValidationEngine.Validate()
  End Sub

  ''' <summary>
  ''' Rejects a template name that contains any listed punctuation; letters, digits, spaces,
  ''' hyphens, underscores, parentheses, square brackets and braces pass. For 'Bank File-1'
  ''' IndexOfAny returns -1 and the rule passes; for 'Bank.File' it returns 4 and the rule fails. A
  ''' Nothing value throws in IndexOfAny and falls into the Catch, which passes it, leaving
  ''' emptiness to the required rule.
  ''' </summary>
  Public Function E01010010(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
    Try
      Dim value As String = CallByName(target, e.PropertyName, CallType.Get)

      Dim ind As Integer = value.IndexOfAny(New Char() {".", ";", "!", ",", "@", "#", _
                                                          "$", "%", "^", "&", "*", "+", _
                                                          "=", "/", "\", "?", "'", "|", _
                                                          ":", "<", ">", "`", "~", Chr(34)})

      If Not IsNothingOrEmptyString(value) AndAlso ind <> -1 Then

        ' The message comes from the shared resource reader and is formatted with the friendly
        ' name given in Initialize, such as 'Template Name'.
        e.Description = String.Format(MsgReader.GetString("E01000010"), ValidationArgs.GetFriendlyPropertyName(e))
        Return False
      End If
      Return True
    Catch ex As Exception
      ' Some unforeseen exception occurred in the rule, so treat it as valid
      Return True
    End Try
  End Function

  ''' <summary>
  ''' Same check as E01010010 with a stricter set that also rejects parentheses, hyphen, underscore,
  ''' square brackets and braces, so 'csv' passes while 'csv_1' fails at index 3; it reports the
  ''' same E01000010 message.
  ''' </summary>
  Public Function E01010030(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
    Try
      Dim value As String = CallByName(target, e.PropertyName, CallType.Get)

      Dim ind As Integer = value.IndexOfAny(New Char() {".", ";", "!", ",", "@", "#", _
                                                          "$", "%", "^", "&", "*", "(", ")", _
                                                          "-", "_", "+", _
                                                          "=", "/", "\", "?", "'", "|", _
                                                          "{", "}", ":", "[", "]", _
                                                          "<", ">", "`", "~", Chr(34)})

      If Not IsNothingOrEmptyString(value) AndAlso ind <> -1 Then

        e.Description = String.Format(MsgReader.GetString("E01000010"), ValidationArgs.GetFriendlyPropertyName(e))
        Return False
      End If
      Return True
    Catch ex As Exception
      ' Some unforeseen exception occurred in the rule, so treat it as valid
      Return True
    End Try
  End Function

  ''' <summary>
  ''' A delimiter character is required only in delimiter mode: with Delimiter True an empty or
  ''' Nothing value fails, while in new-line mode the same value passes. The mode is read from Me,
  ''' not from target.
  ''' </summary>
  Public Function E01010040(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
    Try
      Dim value As String = CallByName(target, e.PropertyName, CallType.Get)

      If Me.Delimiter AndAlso IsNothingOrEmptyString(value) Then

        e.Description = String.Format(MsgReader.GetString("E01010040"), ValidationArgs.GetFriendlyPropertyName(e))
        Return False

      End If

      Return True
    Catch ex As Exception
      ' Some unforeseen exception occurred in the rule, so treat it as valid
      Return True
    End Try
  End Function

#End Region

End Class

''' <summary>
''' Bindable list of templates whose DefaultView exposes a BindingListView over the same items; in
''' XML it is one wrapper element that holds a MasterTemplateFixed element for each item.
''' </summary>
Public Class MasterTemplateFixedCollection
  Inherits System.ComponentModel.BindingList(Of MasterTemplateFixed)
  Implements System.Xml.Serialization.IXmlSerializable

#Region " Member Variables "
  ''' <summary>
  ''' Built with Me as its source, so the view reflects this list's items.
  ''' </summary>
  Private _bndListView As New BindingListView(Of MasterTemplateFixed)(Me)
#End Region

#Region " Properties "
  Public ReadOnly Property DefaultView() As BindingListView(Of MasterTemplateFixed)
    Get
      Return _bndListView
    End Get
  End Property
#End Region

#Region " Xml Serialization "
  Friend Function GetSchema() As System.Xml.Schema.XmlSchema
    ' Supplies no schema, which is the usual return for IXmlSerializable.GetSchema.
    Return Nothing
  End Function

  ''' <summary>
  ''' The private interface members forward to the Friend ones, so code in the assembly can call the
  ''' XML methods without casting to IXmlSerializable.
  ''' </summary>
  Private Function GetSchema1() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
    GetSchema1 = GetSchema()
  End Function

  Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader)
    Dim bo As MasterTemplateFixed
    reader.ReadStartElement("MasterTemplateFixedCollection")
    ' Each item's ReadXml ends with ReadEndElement, which moves the reader past that item's
    ' closing tag so the next sibling's name can be tested here.
    Do While (reader.LocalName = "MasterTemplateFixed")
      bo = New MasterTemplateFixed
      CType(bo, System.Xml.Serialization.IXmlSerializable).ReadXml(reader)
      Me.Add(bo)
    Loop
    ' WriteXml emits an empty list as a self-closing element, which ReadStartElement consumes
    ' whole, so the closing tag is read only when items were read; after three items the reader
    ' sits on that closing tag.
    If Me.Count > 0 Then
      reader.ReadEndElement()
    End If
  End Sub

  Private Sub ReadXml1(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
    ReadXml(reader)
  End Sub

  Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
    ' Each item is wrapped in a MasterTemplateFixed element, and ReadXml loops on that same name.
    writer.WriteStartElement("MasterTemplateFixedCollection")
    For Each bo As MasterTemplateFixed In Me
      writer.WriteStartElement("MasterTemplateFixed")
      CType(bo, System.Xml.Serialization.IXmlSerializable).WriteXml(writer)
      writer.WriteEndElement()
    Next
    writer.WriteEndElement()
  End Sub

  Private Sub WriteXml1(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
    WriteXml(writer)
  End Sub
#End Region

End Class
