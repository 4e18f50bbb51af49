' Provides an XML-serializable list of SwiftTemplate objects, and an editable setting that names a
' bank field, with its own list. EditableSetting keeps current, snapshot and original copies of
' the name for BeginEdit, CancelEdit and ApplyEdit, and saves or loads itself through
' XmlSerializer plus a Clone step. On construction it registers a rule that rejects a bank field
' name appearing more than once in the settings list of whichever shared data container owns its
' collection. Both lists write each item inside its own named element and read items back until a
' differently named element appears.
Imports System.Data
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.Common
Imports System.Reflection
Imports System.Linq
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class SwiftTemplateCollection
    Inherits BusinessBaseCollection(Of SwiftTemplate)
    Implements IXmlSerializable

    ''' <summary>
    ''' Built once over this list in the constructor; DefaultView always returns this same instance.
    ''' </summary>
    Dim _bndListView As BindingListView(Of SwiftTemplate)

    Public Sub New()
        _bndListView = New BindingListView(Of SwiftTemplate)(Me)
    End Sub

    Public ReadOnly Property DefaultView() As BindingListView(Of SwiftTemplate)
        Get
            Return _bndListView
        End Get
    End Property

    Friend Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Skips whitespace, consumes the wrapper start tag, then reads SwiftTemplate elements until
    ''' another name appears. The wrapper end tag is consumed only when at least one template was
    ''' read.
    ''' </summary>
    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        While reader.NodeType() = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("SwiftTemplateCollection")
        While reader.NodeType() = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        While reader.LocalName = "SwiftTemplate"
            Dim template As New SwiftTemplate
            CType(template, IXmlSerializable).ReadXml(reader)
            Me.Add(template)
            While reader.NodeType() = Xml.XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub

    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteStartElement("SwiftTemplateCollection")
        For Each template As SwiftTemplate In Me
            writer.WriteStartElement("SwiftTemplate")
            CType(template, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

End Class

<Serializable()> _
Public Class EditableSetting
    Inherits BusinessBase

#Region " Field "
    ''' <summary>
    ''' These hold the current value, the BeginEdit snapshot and the ApplyEdit copy of the bank
    ''' field name.
    ''' </summary>
    Private _curBankFieldName As String
    Private _oldBankFieldName As String
    Private _oriBankFieldName As String

    Private _curCreatedBy As String
    Private _curCreatedDate As DateTime
    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime

    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date

    ''' <summary>
    ''' Shared by all instances; messages come from the ZALVALIX.MAGIC.Common.Resources set in the
    ''' assembly containing ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
#End Region

#Region " Constructor "
    Public Sub New()
        Initialize()
    End Sub
#End Region

#Region " Property "
    Public Property BankFieldName() As String
        Get
            Return _curBankFieldName
        End Get
        Set(ByVal value As String)
            ' Input is trimmed before the compare, and VB string equality treats Nothing and "" as
            ' equal, so neither counts as a change.
            If value IsNot Nothing Then value = value.Trim()
            If _curBankFieldName <> value Then
                _curBankFieldName = value
                OnPropertyChanged("BankFieldName")
            End If
        End Set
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

    ''' <summary>
    ''' ApplyEdit copies current to original and BeginEdit copies current to the snapshot.
    ''' CancelEdit copies the snapshot back without a change notification.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriBankFieldName = _curBankFieldName
    End Sub

    Public Overrides Sub BeginEdit()
        _oldBankFieldName = _curBankFieldName
    End Sub

    Public Overrides Sub CancelEdit()
        _curBankFieldName = _oldBankFieldName
    End Sub

    ''' <summary>
    ''' Reads the base state, then the three name copies in WriteXml's order; ReadEndElement
    ''' consumes this item's wrapper element.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)
        Try
            MyBase.ReadXml(reader)
            _curBankFieldName = MyBase.ReadXMLElement(reader, "_curBankFieldName")
            _oldBankFieldName = MyBase.ReadXMLElement(reader, "_oldBankFieldName")
            _oriBankFieldName = MyBase.ReadXMLElement(reader, "_oriBankFieldName")
            reader.ReadEndElement()
        Catch ex As Exception
            ' A read error is shown in a message box and rethrown; fields read before the
            ' error keep their new values.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        MyBase.WriteXml(writer)
        MyBase.WriteXmlElement(writer, "_curBankFieldName", _curBankFieldName)
        MyBase.WriteXmlElement(writer, "_oldBankFieldName", _oldBankFieldName)
        MyBase.WriteXmlElement(writer, "_oriBankFieldName", _oriBankFieldName)
    End Sub


#End Region

#Region " IO Operations "
    ''' <summary>
    ''' Only a non-child object can be saved; FileMode.Create replaces an existing file.
    ''' </summary>
    Public Overloads Sub SaveToFile(ByVal filename As String)
        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        Else
            Dim s As XmlSerializer = New XmlSerializer(GetType(EditableSetting))
            Dim fs As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create)
            Try
                s.Serialize(fs, Me)
            Finally
                fs.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deserializes a separate instance and closes the file, then copies that state in with Clone
    ''' and calls Validate.
    ''' </summary>
    Public Overloads Sub LoadFromFile(ByVal filename As String)
        If Me.IsChild Then
            Throw New Exception("Unable to load child object")
        Else
            Dim s As XmlSerializer = New XmlSerializer(GetType(EditableSetting))
            Dim fs As IO.FileStream = IO.File.Open(filename, IO.FileMode.Open)
            Dim obj As EditableSetting
            Try
                obj = CType(s.Deserialize(fs), EditableSetting)
            Finally
                fs.Close()
            End Try
            Clone(obj)
            Me.Validate()
        End If
    End Sub

#End Region

#Region " Clone "
    ''' <summary>
    ''' Copies base state first, then all three bank field name copies; the argument must be an
    ''' EditableSetting or the cast throws.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        MyBase.Clone(obj)
        With CType(obj, EditableSetting)
            Me._curBankFieldName = ._curBankFieldName
            Me._oldBankFieldName = ._oldBankFieldName
            Me._oriBankFieldName = ._oriBankFieldName
        End With
    End Sub
#End Region

#Region " Validation "
    ''' <summary>
    ''' Replaces the base Initialize. It registers the duplicate rule on BankFieldName, labelled
    ''' "Bank Field", and validates at once, so the rule runs from the constructor before any name
    ''' is set.
    ''' </summary>
    Protected Overrides Sub Initialize()
        Me.ValidationEngine.AddValidationRule(AddressOf ValidateDuplicateEditableBankField, New ValidationArgs("BankFieldName", "Bank Field"))
        Me.ValidationEngine.Validate()
    End Sub

    ''' <summary>
    ''' Finds the owner by checking, in order, the shared DataContainer of CommonTemplateTextDetail,
    ''' CommonTemplateExcelDetail and SwiftTemplate. It looks for one whose EditableSettings is this
    ''' object's collection by reference; if none matches, the rule fails with no description.
    ''' </summary>
    Public Function ValidateDuplicateEditableBankField(ByVal target As Object, ByVal args As ValidationArgs) As Boolean
        Dim count As Integer = 0
        Dim container As ICommonTemplate
        If Not IsNothing(CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplateTextDetail.DataContainer.EditableSettings Is Me.MyCollection Then
            container = CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplateExcelDetail.DataContainer.EditableSettings Is Me.MyCollection Then
            container = CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.EditableSettings Is Me.MyCollection Then
            container = SwiftTemplate.DataContainer
        Else
            Return False
        End If

        ' This setting is in the list itself, so one match is expected and a second means a
        ' duplicate. Example: with names A, B, A, validating the first A counts 1 at itself and 2
        ' at the third item, then fails with message E10000012. Blank or Nothing names also match
        ' each other.
        For Each item As EditableSetting In container.EditableSettings
            If Me.BankFieldName = item.BankFieldName Then
                count += 1
                If count > 1 Then
                    args.Description = MsgReader.GetString("E10000012")
                    Return False
                End If
            End If
        Next
        Return True
    End Function

#End Region

End Class

Public Class EditableSettingCollection
    Inherits BusinessBaseCollection(Of EditableSetting)
    Implements IXmlSerializable

    Dim _bndListView As BindingListView(Of EditableSetting)

    Public Sub New()
        _bndListView = New BindingListView(Of EditableSetting)(Me)
    End Sub

    Public ReadOnly Property DefaultView() As BindingListView(Of EditableSetting)
        Get
            Return _bndListView
        End Get
    End Property

    ''' <summary>
    ''' A linear scan returns True at the first name equal to the argument under VB string rules, so
    ''' Nothing matches ""; an empty list gives False.
    ''' </summary>
    Public Function IsFound(ByVal editableFieldName As String) As Boolean

        For Each item As EditableSetting In Items
            If item.BankFieldName = editableFieldName Then
                Return True
            End If
        Next

        Return False

    End Function

    Friend Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Skips whitespace, consumes the wrapper start tag, and reads EditableSetting elements until
    ''' another name appears. The wrapper end tag is consumed only when a setting was read.
    ''' </summary>
    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        While reader.NodeType() = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("EditableSettingCollection")
        While reader.NodeType() = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        While reader.LocalName = "EditableSetting"
            Dim setting As New EditableSetting
            CType(setting, IXmlSerializable).ReadXml(reader)
            Me.Add(setting)
            While reader.NodeType() = Xml.XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Writes one EditableSetting element per item inside an EditableSettingCollection element.
    ''' </summary>
    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteStartElement("EditableSettingCollection")
        For Each setting As EditableSetting In Me
            writer.WriteStartElement("EditableSetting")
            CType(setting, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The empty body means the base OnListChanged is never called for this collection.
    ''' </summary>
    Protected Overrides Sub OnListChanged(ByVal e As System.ComponentModel.ListChangedEventArgs)
    End Sub

End Class
