Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' One calculated bank field: BankFieldName = Operand1 Operator1 Operand2 [Operator2 Operand3].
''' The operands are source field names and the operators "+" or "-". Each value is kept as cur
''' (live), old (BeginEdit snapshot) and ori (committed by ApplyEdit).
''' </summary>
<Serializable()> _
Public Class CalculatedField
    Inherits BusinessBase

#Region "Declaration"
    ''' <summary>
    ''' Shared by every instance; it looks up message texts by code, such as E00000050 and
    ''' E10000015, in the resources of the assembly that holds ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)
    ''' <summary>
    ''' The setters write only the _cur fields. The _old and _ori fields change only in BeginEdit,
    ''' ApplyEdit and ReadXml, and CancelEdit copies _old back into _cur.
    ''' </summary>
    Private _curBankFieldName As String
    Private _oldBankFieldName As String
    Private _oriBankFieldName As String
    Private _curOperand1 As String
    Private _oldOperand1 As String
    Private _oriOperand1 As String
    Private _curOperator1 As String
    Private _oldOperator1 As String
    Private _oriOperator1 As String
    Private _curOperand2 As String
    Private _oldOperand2 As String
    Private _oriOperand2 As String
    Private _curOperator2 As String
    Private _oldOperator2 As String
    Private _oriOperator2 As String
    Private _curOperand3 As String
    Private _oldOperand3 As String
    Private _oriOperand3 As String
#End Region

    Public Sub New()
        ' Rules are registered and run once per instance, including each item that
        ' CalculatedFieldCollection.ReadXml creates while loading. That run happens before any
        ' field is read, so its results reflect empty values until Validate runs again.
        Me.Initialize()
    End Sub
    Public Property BankFieldName() As String
        Get
            Return _curBankFieldName
        End Get
        Set(ByVal value As String)
            ' Trimming comes before the compare, so " X " equals "X". VB string comparison treats
            ' Nothing and "" as equal, so switching between them stores nothing and raises no
            ' event. The other five setters work the same way.
            If Not value Is Nothing Then value = value.Trim()
            If _curBankFieldName <> value Then
                _curBankFieldName = value
                ' The raised name is the same text the rules in Initialize are registered under.
                OnPropertyChanged("BankFieldName")
            End If
        End Set
    End Property
    Public Property Operand1() As String
        Get
            Return _curOperand1
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curOperand1 <> value Then
                _curOperand1 = value
                OnPropertyChanged("Operand1")
            End If
        End Set
    End Property
    Public Property Operator1() As String
        Get
            Return _curOperator1
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curOperator1 <> value Then
                _curOperator1 = value
                OnPropertyChanged("Operator1")
            End If
        End Set
    End Property
    Public Property Operand2() As String
        Get
            Return _curOperand2
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curOperand2 <> value Then
                _curOperand2 = value
                OnPropertyChanged("Operand2")
            End If
        End Set
    End Property
    Public Property Operator2() As String
        Get
            Return _curOperator2
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curOperator2 <> value Then
                _curOperator2 = value
                OnPropertyChanged("Operator2")
            End If
        End Set
    End Property
    Public Property Operand3() As String
        Get
            Return _curOperand3
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then value = value.Trim()
            If _curOperand3 <> value Then
                _curOperand3 = value
                OnPropertyChanged("Operand3")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only _ori is written. _old keeps the BeginEdit snapshot, so a later CancelEdit returns to
    ''' that snapshot, not to the applied values.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriBankFieldName = _curBankFieldName
        _oriOperand1 = _curOperand1
        _oriOperator1 = _curOperator1
        _oriOperand2 = _curOperand2
        _oriOperator2 = _curOperator2
        _oriOperand3 = _curOperand3
    End Sub
    Public Overrides Sub BeginEdit()
        ' A second BeginEdit overwrites the earlier snapshot; snapshots do not nest.
        _oldBankFieldName = _curBankFieldName
        _oldOperand1 = _curOperand1
        _oldOperator1 = _curOperator1
        _oldOperand2 = _curOperand2
        _oldOperator2 = _curOperator2
        _oldOperand3 = _curOperand3
    End Sub
    Public Overrides Sub CancelEdit()
        ' Fields are written directly, so no PropertyChanged fires. If BeginEdit never ran, every
        ' _old field is Nothing and the live values become Nothing.
        _curBankFieldName = _oldBankFieldName
        _curOperand1 = _oldOperand1
        _curOperator1 = _oldOperator1
        _curOperand2 = _oldOperand2
        _curOperator2 = _oldOperator2
        _curOperand3 = _oldOperand3
    End Sub
    ''' <summary>
    ''' Elements are read in the order WriteXml writes them.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)
        Try
            ' The base elements come first because WriteXml writes them first. XmlReader only
            ' moves forward, so the two element lists must change together.
            MyBase.ReadXml(reader)
            _curBankFieldName = ReadXMLElement(reader, "_curBankFieldName")
            _oldBankFieldName = ReadXMLElement(reader, "_oldBankFieldName")
            _oriBankFieldName = ReadXMLElement(reader, "_oriBankFieldName")
            _curOperand1 = ReadXMLElement(reader, "_curOperand1")
            _oldOperand1 = ReadXMLElement(reader, "_oldOperand1")
            _oriOperand1 = ReadXMLElement(reader, "_oriOperand1")
            _curOperator1 = ReadXMLElement(reader, "_curOperator1")
            _oldOperator1 = ReadXMLElement(reader, "_oldOperator1")
            _oriOperator1 = ReadXMLElement(reader, "_oriOperator1")
            _curOperand2 = ReadXMLElement(reader, "_curOperand2")
            _oldOperand2 = ReadXMLElement(reader, "_oldOperand2")
            _oriOperand2 = ReadXMLElement(reader, "_oriOperand2")
            _curOperator2 = ReadXMLElement(reader, "_curOperator2")
            _oldOperator2 = ReadXMLElement(reader, "_oldOperator2")
            _oriOperator2 = ReadXMLElement(reader, "_oriOperator2")
            _curOperand3 = ReadXMLElement(reader, "_curOperand3")
            _oldOperand3 = ReadXMLElement(reader, "_oldOperand3")
            _oriOperand3 = ReadXMLElement(reader, "_oriOperand3")

            ' This consumes the closing CalculatedField tag that
            ' CalculatedFieldCollection.WriteXml writes around each item, so the collection's loop
            ' sees the next sibling.
            reader.ReadEndElement()
        Catch ex As Exception
            ' The message is shown and the exception is then passed on, so a partly read item is
            ' never added to the collection.
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        ' No wrapper element is written here; the collection writes the CalculatedField start and
        ' end tags around this output.
        MyBase.WriteXml(writer)
        WriteXmlElement(writer, "_curBankFieldName", Me._curBankFieldName)
        WriteXmlElement(writer, "_oldBankFieldName", Me._oldBankFieldName)
        WriteXmlElement(writer, "_oriBankFieldName", Me._oriBankFieldName)
        WriteXmlElement(writer, "_curOperand1", Me._curOperand1)
        WriteXmlElement(writer, "_oldOperand1", Me._oldOperand1)
        WriteXmlElement(writer, "_oriOperand1", Me._oriOperand1)
        WriteXmlElement(writer, "_curOperator1", Me._curOperator1)
        WriteXmlElement(writer, "_oldOperator1", Me._oldOperator1)
        WriteXmlElement(writer, "_oriOperator1", Me._oriOperator1)
        WriteXmlElement(writer, "_curOperand2", Me._curOperand2)
        WriteXmlElement(writer, "_oldOperand2", Me._oldOperand2)
        WriteXmlElement(writer, "_oriOperand2", Me._oriOperand2)
        WriteXmlElement(writer, "_curOperator2", Me._curOperator2)
        WriteXmlElement(writer, "_oldOperator2", Me._oldOperator2)
        WriteXmlElement(writer, "_oriOperator2", Me._oriOperator2)
        WriteXmlElement(writer, "_curOperand3", Me._curOperand3)
        WriteXmlElement(writer, "_oldOperand3", Me._oldOperand3)
        WriteXmlElement(writer, "_oriOperand3", Me._oriOperand3)
    End Sub

    ''' <summary>
    ''' Bank field, first operand, first operator and second operand are required. The second
    ''' operator and the third operand go together.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("BankFieldName", "Bank Field"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("Operand1", "Operand 1"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("Operator1", "Operator 1"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ZALVALIX.MAGIC.Common.ValidationArgs("Operand2", "Operand 2"))
        ' This rule and the next form a pair. Both empty gives the two-operand form, and both set
        ' gives three operands; only one set fails.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateOperator2, New ZALVALIX.MAGIC.Common.ValidationArgs("Operator2", "Operator 2"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateOperand3, New ZALVALIX.MAGIC.Common.ValidationArgs("Operand3", "Operand 3"))
        ' A second rule on BankFieldName. It is checked separately from StringRequired and has its
        ' own message.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateDuplicateCalculatedBankField, New ZALVALIX.MAGIC.Common.ValidationArgs("BankFieldName", "Bank Field"))

        ' This first run records the required-field failures of a new, empty item.
        MyBase.ValidationEngine.Validate()
    End Sub

    ''' <summary>
    ''' A third operand needs a second operator.
    ''' </summary>
    Public Function ValidateOperator2(ByVal target As Object, ByVal args As ValidationArgs) As Boolean
        ' Example: Operator2 "" and Operand3 "Fee" fails here, while ValidateOperand3 passes. Both
        ' rules use E00000050 with their own friendly name, so the message names the missing part.
        If HelperModule.IsNothingOrEmptyString(Operator2) AndAlso Not HelperModule.IsNothingOrEmptyString(Operand3) Then
            args.Description = String.Format(MsgReader.GetString("E00000050"), ValidationArgs.GetFriendlyPropertyName(args))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A second operator needs a third operand.
    ''' </summary>
    Public Function ValidateOperand3(ByVal target As Object, ByVal args As ValidationArgs) As Boolean
        ' Example: Operator2 "+" with Operand3 "" fails here, the mirror case of
        ' ValidateOperator2.
        If HelperModule.IsNothingOrEmptyString(Operand3) AndAlso Not HelperModule.IsNothingOrEmptyString(Operator2) Then
            args.Description = String.Format(MsgReader.GetString("E00000050"), ValidationArgs.GetFriendlyPropertyName(args))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Finds the template that owns this item's collection, as the lookup and string
    ''' manipulation rules do, and fails when another calculation writes the same bank field.
    ''' </summary>
    Public Function ValidateDuplicateCalculatedBankField(ByVal target As Object, ByVal args As ValidationArgs) As Boolean

        ' Counts matches including this item itself, so one match is normal and two means a
        ' duplicate.
        Dim i As Integer = 0
        Dim obj As ICommonTemplate

        ' The owner is found by reference identity. Each shared DataContainer's CalculatedFields
        ' is compared with this item's collection, in the order text, Excel, Swift. If none holds
        ' it, for example before the item is in a collection, the rule passes.
        If Not IsNothing(CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplateTextDetail.DataContainer.CalculatedFields Is MyCollection Then
            obj = CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplateExcelDetail.DataContainer.CalculatedFields Is MyCollection Then
            obj = CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.CalculatedFields Is MyCollection Then
            obj = SwiftTemplate.DataContainer
        Else
            Return True
        End If

        ' Example: items with bank fields A, B, A. Validating either A counts itself and the
        ' other, i reaches 2 and the rule fails. Two items with empty names also match, because
        ' Nothing and "" compare equal.
        For Each current As CalculatedField In obj.CalculatedFields
            If Me.BankFieldName = current.BankFieldName Then i += 1
            ' Returns at the second match without scanning the rest of the list.
            If i > 1 Then
                args.Description = MsgReader.GetString("E10000015")
                Return False
            End If
        Next

        Return True

    End Function

End Class

''' <summary>
''' List of calculations that writes itself as one CalculatedFieldCollection element, with a
''' CalculatedField element for each item.
''' </summary>
Public Class CalculatedFieldCollection
    Inherits BusinessBaseCollection(Of CalculatedField)
    Implements IXmlSerializable

#Region "XML"
    Friend Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        ' Returning Nothing is what IXmlSerializable expects when no schema is supplied.
        Return (Nothing)
    End Function

    Friend Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ' Loaders such as LoadFromFile2 set IgnoreWhitespace to False. Whitespace nodes would then
        ' make ReadStartElement or the LocalName test below fail, so they are skipped first.
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' Throws unless the next element is CalculatedFieldCollection, so this call must sit where
        ' the parent template's WriteXml wrote the collection.
        reader.ReadStartElement("CalculatedFieldCollection")
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' Each item's ReadXml reads through its own end tag, so the loop stops at the first node
        ' that is not a CalculatedField element.
        While reader.LocalName = "CalculatedField"
            Dim tmp As New CalculatedField
            ' The call goes through the interface because the class's own ReadXml is Protected.
            DirectCast(tmp, IXmlSerializable).ReadXml(reader)
            ' Items are added in file order, so indexes match the saved list.
            MyBase.Add(tmp)
            While reader.NodeType = XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While

        ' An empty collection is a self-closing element with no end tag to read.
        If MyBase.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub

    Friend Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        ' The wrapper is written even for an empty list. With no content, XmlWriter closes it as a
        ' self-closing element, which is the case ReadXml checks with Count.
        writer.WriteStartElement("CalculatedFieldCollection")
        For Each item As CalculatedField In Me
            writer.WriteStartElement("CalculatedField")
            DirectCast(item, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub
#End Region

    ''' <summary>
    ''' The body is empty and never calls MyBase.OnListChanged, so the base handling of list changes
    ''' does not run for this collection.
    ''' </summary>
    Protected Overrides Sub OnListChanged(ByVal e As System.ComponentModel.ListChangedEventArgs)
    End Sub

End Class
