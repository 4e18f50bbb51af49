' Defines an editable lookup-setting record (bank field, table, source field, key and value) and a
' collection of them, both serializable to XML. Each editable value lives in three fields: the
' current value, a snapshot taken by BeginEdit and restored by CancelEdit, and a copy made by
' ApplyEdit. The collection's ReadXml and WriteXml wrap each record in a LookupSetting element and
' hand the inner content to the record's own ReadXml and WriteXml, so the element order in the two
' record methods must stay identical. Validation rules are registered in the constructor, and one
' of them checks the record against the whole collection that a template container holds.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.Common

<Serializable()> _
Public Class LookupSetting
    Inherits BusinessBase

#Region "Declaration"
    ''' <summary>
    ''' Shared by all instances; it resolves the message codes used by the duplicate-lookup rule
    ''' from the Common resources in the assembly that holds ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)
    Private _curBankFieldName As String
    Private _oldBankFieldName As String
    Private _oriBankFieldName As String

    Private _curTableName As String
    Private _oldTableName As String
    Private _oriTableName As String

    Private _curSourceFieldName As String
    Private _oldSourceFieldName As String
    Private _oriSourceFieldName As String

    Private _curLookupKey As String
    Private _oldLookupKey As String
    Private _oriLookupKey As String

    Private _curLookupValue As String
    Private _oldLookupValue As String
    Private _oriLookupValue As String

    Private _curCreatedBy As String
    Private _curCreatedDate As DateTime

    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime
    Private _oriModifiedBy As String
    Private _oriModifiedDate As DateTime
#End Region

    Public Sub New()
        Me.Initialize()
    End Sub

    Public Property BankFieldName() As String
        Get
            Return _curBankFieldName
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            ' VB string comparison treats Nothing and an empty string as equal, so setting Nothing
            ' to "" or back raises no change notification; the other setters behave the same way.
            If _curBankFieldName <> value Then
                _curBankFieldName = value
                OnPropertyChanged("BankFieldName")
            End If
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return _curTableName
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curTableName <> value Then
                _curTableName = value
                OnPropertyChanged("TableName")
            End If
        End Set
    End Property

    Public Property SourceFieldName() As String
        Get
            Return _curSourceFieldName
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curSourceFieldName <> value Then
                _curSourceFieldName = value
                OnPropertyChanged("SourceFieldName")
            End If
        End Set
    End Property

    Public Property LookupKey() As String
        Get
            Return _curLookupKey
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curLookupKey <> value Then
                _curLookupKey = value
                OnPropertyChanged("LookupKey")
            End If
        End Set
    End Property
    Public Property LookupValue() As String
        Get
            Return _curLookupValue
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curLookupValue <> value Then
                _curLookupValue = value
                OnPropertyChanged("LookupValue")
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
    ''' Copies only the five editable values into their "ori" fields; the old snapshot and the audit
    ''' fields are left as they are.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriBankFieldName = _curBankFieldName
        _oriTableName = _curTableName
        _oriSourceFieldName = _curSourceFieldName
        _oriLookupKey = _curLookupKey
        _oriLookupValue = _curLookupValue
    End Sub

    ''' <summary>
    ''' Snapshot for CancelEdit; calling BeginEdit again overwrites it, so only the most recent
    ''' snapshot can be restored.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldBankFieldName = _curBankFieldName
        _oldTableName = _curTableName
        _oldSourceFieldName = _curSourceFieldName
        _oldLookupKey = _curLookupKey
        _oldLookupValue = _curLookupValue
    End Sub

    ''' <summary>
    ''' Restores the values directly into the fields, so no OnPropertyChanged notification is raised
    ''' for the reverted properties.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curBankFieldName = _oldBankFieldName
        _curTableName = _oldTableName
        _curSourceFieldName = _oldSourceFieldName
        _curLookupKey = _oldLookupKey
        _curLookupValue = _oldLookupValue
    End Sub

    ''' <summary>
    ''' The reads must match WriteXml's element names and order exactly, because each ReadXMLElement
    ''' call expects the next element in sequence.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)
        Try
            MyBase.ReadXml(reader)
            _curBankFieldName = ReadXMLElement(reader, "_curBankFieldName")
            _oldBankFieldName = ReadXMLElement(reader, "_oldBankFieldName")
            _oriBankFieldName = ReadXMLElement(reader, "_oriBankFieldName")

            _curTableName = ReadXMLElement(reader, "_curTableName")
            _oldTableName = ReadXMLElement(reader, "_oldTableName")
            _oriTableName = ReadXMLElement(reader, "_oriTableName")

            _curSourceFieldName = ReadXMLElement(reader, "_curSourceFieldName")
            _oldSourceFieldName = ReadXMLElement(reader, "_oldSourceFieldName")
            _oriSourceFieldName = ReadXMLElement(reader, "_oriSourceFieldName")

            _curLookupKey = ReadXMLElement(reader, "_curLookupKey")
            _oldLookupKey = ReadXMLElement(reader, "_oldLookupKey")
            _oriLookupKey = ReadXMLElement(reader, "_oriLookupKey")

            _curLookupValue = ReadXMLElement(reader, "_curLookupValue")
            _oldLookupValue = ReadXMLElement(reader, "_oldLookupValue")
            _oriLookupValue = ReadXMLElement(reader, "_oriLookupValue")

            ' Consumes the closing LookupSetting tag that LookupSettingCollection.WriteXml writes
            ' around each record, leaving the reader on the next sibling for the collection's
            ' loop.
            reader.ReadEndElement()
        Catch ex As Exception
            ' The error is shown in a message box and then rethrown unchanged, so callers still
            ' see the original exception.
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The base content is written first so that ReadXml, which calls the base reader first, finds
    ''' it in the same position.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        MyBase.WriteXml(writer)
        WriteXmlElement(writer, "_curBankFieldName", Me._curBankFieldName)
        WriteXmlElement(writer, "_oldBankFieldName", Me._oldBankFieldName)
        WriteXmlElement(writer, "_oriBankFieldName", Me._oriBankFieldName)

        WriteXmlElement(writer, "_curTableName", Me._curTableName)
        WriteXmlElement(writer, "_oldTableName", Me._oldTableName)
        WriteXmlElement(writer, "_oriTableName", Me._oriTableName)

        WriteXmlElement(writer, "_curSourceFieldName", Me._curSourceFieldName)
        WriteXmlElement(writer, "_oldSourceFieldName", Me._oldSourceFieldName)
        WriteXmlElement(writer, "_oriSourceFieldName", Me._oriSourceFieldName)

        WriteXmlElement(writer, "_curLookupKey", Me._curLookupKey)
        WriteXmlElement(writer, "_oldLookupKey", Me._oldLookupKey)
        WriteXmlElement(writer, "_oriLookupKey", Me._oriLookupKey)

        WriteXmlElement(writer, "_curLookupValue", Me._curLookupValue)
        WriteXmlElement(writer, "_oldLookupValue", Me._oldLookupValue)
        WriteXmlElement(writer, "_oriLookupValue", Me._oriLookupValue)
    End Sub

    ''' <summary>
    ''' Only a root object may be saved. FileMode.Create creates the file or truncates an existing
    ''' one, and the stream is closed even if serialization throws.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)
        If MyBase.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        Dim serializer As New XmlSerializer(GetType(LookupSetting))
        Dim fs As System.IO.FileStream = System.IO.File.Open(filename, System.IO.FileMode.Create)
        Try
            serializer.Serialize(fs, Me)
        Finally
            fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deserializes into a separate instance and then copies its state into this object, so
    ''' existing references to this object see the loaded values. FileMode.Open throws if the file
    ''' does not exist.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)
        If MyBase.IsChild Then
            Throw New Exception("Unable to load child object")
        End If

        Dim loaded As LookupSetting
        Dim serializer As New XmlSerializer(GetType(LookupSetting))
        Dim fs As System.IO.FileStream = System.IO.File.Open(filename, System.IO.FileMode.Open)
        Try
            loaded = DirectCast(serializer.Deserialize(fs), LookupSetting)
        Finally
            fs.Close()
        End Try
        Clone(loaded)
        ' Rules are run again after the copy because the loaded values bypass the property
        ' setters.
        Validate()
    End Sub

    ''' <summary>
    ''' DirectCast throws InvalidCastException if obj is not a LookupSetting. The base state is
    ''' copied first, then all three copies of each editable value, so a pending edit snapshot is
    ''' carried over as well.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As ZALVALIX.MAGIC.Common.BusinessBase)
        MyBase.Clone(obj)
        Dim tmp As LookupSetting = DirectCast(obj, LookupSetting)
        _curBankFieldName = tmp._curBankFieldName
        _oldBankFieldName = tmp._oldBankFieldName
        _oriBankFieldName = tmp._oriBankFieldName

        _curTableName = tmp._curTableName
        _oldTableName = tmp._oldTableName
        _oriTableName = tmp._oriTableName

        _curSourceFieldName = tmp._curSourceFieldName
        _oldSourceFieldName = tmp._oldSourceFieldName
        _oriSourceFieldName = tmp._oriSourceFieldName

        _curLookupKey = tmp._curLookupKey
        _oldLookupKey = tmp._oldLookupKey
        _oriLookupKey = tmp._oriLookupKey

        _curLookupValue = tmp._curLookupValue
        _oldLookupValue = tmp._oldLookupValue
        _oriLookupValue = tmp._oriLookupValue

    End Sub

    ''' <summary>
    ''' Runs from the constructor. BankFieldName has two rules: the required-string rule and the
    ''' duplicate check.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("BankFieldName", "Bank Field"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("TableName", "Table Name"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("SourceFieldName", "Source Field"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("LookupKey", "Lookup Key"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("LookupValue", "Lookup Value"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateDuplicateLookupBankField, New ZALVALIX.MAGIC.Common.ValidationArgs("BankFieldName", "Bank Field"))

        ' Runs every registered rule once against the unset initial values, so a new object starts
        ' with whatever results those rules give for empty fields.
        MyBase.ValidationEngine.Validate()
    End Sub

    ''' <summary>
    ''' Finds the container whose LookupSettings is the same instance as MyCollection, checking the
    ''' text template, then the Excel template, then the SWIFT template. If none matches, Exit
    ''' Function returns False, the Boolean default.
    ''' </summary>
    Public Function ValidateDuplicateLookupBankField(ByVal target As Object, ByVal args As ValidationArgs) As Boolean


        Dim i As Integer = 0
        Dim obj As ICommonTemplate

        If Not IsNothing(CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplateTextDetail.DataContainer.LookupSettings Is MyCollection Then
            obj = CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplateExcelDetail.DataContainer.LookupSettings Is MyCollection Then
            obj = CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.LookupSettings Is MyCollection Then
            obj = SwiftTemplate.DataContainer
        Else
            Exit Function
        End If

        ' Every item is checked, not just this record, so any item whose non-empty key equals its
        ' value fails the rule for this record with E10000013. Nothing compares equal to
        ' String.Empty in VB, so a Nothing key or value skips that check.
        For Each current As LookupSetting In obj.LookupSettings
            If Not current.LookupKey = String.Empty AndAlso Not current.LookupValue = String.Empty Then
                If current.LookupKey = current.LookupValue Then
                    args.Description = MsgReader.GetString("E10000013")
                    Return False
                End If
            End If

            ' i counts items whose bank field equals this record's, including this record if it is
            ' in the list. For the bank fields A, B, A, validating the first A makes i reach 2 on
            ' the third item, which gives E10000014.
            If Me.BankFieldName = current.BankFieldName Then i += 1
            If i > 1 Then
                args.Description = MsgReader.GetString("E10000014")
                Return False
            End If
        Next

        Return True

    End Function

End Class

Public Class LookupSettingCollection
    Inherits BusinessBaseCollection(Of LookupSetting)
    Implements IXmlSerializable

#Region "Business Logic"
    ''' <summary>
    ''' The view is built over this collection instance and exposed as DefaultView for binding.
    ''' </summary>
    Private _bndListView As New ZALVALIX.MAGIC.Common.BindingListView(Of LookupSetting)(Me)
    Public ReadOnly Property DefaultView() As BindingListView(Of LookupSetting)
        Get
            Return _bndListView
        End Get
    End Property

#End Region

#Region "XML"
    ''' <summary>
    ''' Returning Nothing is the standard IXmlSerializable result when no schema is supplied.
    ''' </summary>
    Friend Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return (Nothing)
    End Function

    Friend Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ' Leading whitespace nodes are skipped so that ReadStartElement lands on the collection
        ' element itself.
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        reader.ReadStartElement("LookupSettingCollection")
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' Loops while the current node is a LookupSetting element. Each record's ReadXml leaves
        ' the reader after its closing tag, and whitespace is skipped so that LocalName sees the
        ' next sibling or the closing collection tag.
        While reader.LocalName = "LookupSetting"
            Dim tmp As New LookupSetting
            DirectCast(tmp, IXmlSerializable).ReadXml(reader)
            MyBase.Add(tmp)
            While reader.NodeType = XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While

        ' An empty collection is written by WriteXml as a self-closing element, which
        ' ReadStartElement consumes entirely, so an end tag is read only when items were added.
        ' Count includes any items already present before reading.
        If MyBase.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Each record gets its own LookupSetting start and end element here, which is why the record's
    ''' ReadXml finishes with ReadEndElement.
    ''' </summary>
    Friend Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteStartElement("LookupSettingCollection")
        For Each item As LookupSetting In Me
            writer.WriteStartElement("LookupSetting")
            DirectCast(item, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub
#End Region

    ''' <summary>
    ''' The empty body means the base OnListChanged is never called from this collection, so
    ''' whatever the base does on list changes does not run here.
    ''' </summary>
    Protected Overrides Sub OnListChanged(ByVal e As System.ComponentModel.ListChangedEventArgs)
    End Sub

End Class
