' Represents one translation entry, which pairs a bank field and a customer value with the bank
' value it becomes, and also holds an empty-value flag and comma-separated default values; a typed
' collection of such entries is defined below. Each entry keeps current, pre-edit and applied
' copies of its fields so edits can be begun, cancelled or applied, and it serializes every copy
' to XML in a fixed element order. Validation rules registered at construction check three things:
' that the bank value and the empty flag agree, that a customer value is given only for a mapped
' bank field, and that no bank field and customer value pair repeats. These rules, the bank field
' setter and the collection's removal logic all find the owning template by testing which text,
' Excel or Swift DataContainer holds this same settings collection instance, then read that
' template's MapBankFields and TranslatorSettings.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Resources
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Resources.ResourceManager
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate


<Serializable()> _
Public Class TranslatorSetting
    Inherits BusinessBase
    ''' <summary>
    ''' Each value has three copies: cur is the live value, old is the snapshot taken by BeginEdit
    ''' and restored by CancelEdit, and ori is filled from cur by ApplyEdit.
    ''' </summary>
    Private _curBankFieldName, _oldBankFieldName, _oriBankFieldName As String
    Private _curCustomerValue, _oldCustomerValue, _oriCustomerValue As String
    Private _curBankValue, _oldBankValue, _oriBankValue As String
    Private _curBankValueEmpty, _oldBankValueEmpty, _oriBankValueEmpty As Boolean
    ''' <summary>
    ''' The audit values are exposed read-only and are never set, cloned or serialized by this
    ''' class.
    ''' </summary>
    Private _curCreatedBy, _curModifiedBy, _oriModifiedBy As String
    Private _curCreatedDate, _curModifiedDate, _oriModifiedDate As Date

    ''' <summary>
    ''' Shared by all instances; validation messages are looked up by key in the resources of the
    ''' assembly that holds ZALVALIXExceptionManager.
    ''' </summary>
    Shared MsgReader As ResourceManager = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

    Private _defaultValues As String
    Private _oldDefaultValues As String
    Public Property DefaultValues() As String
        Get
            Return _defaultValues
        End Get
        Set(ByVal value As String)
            ' Trimming happens before the comparison, so a value that differs only by surrounding
            ' spaces raises no change notification.
            If Not value Is Nothing Then
                value = value.Trim
            End If

            If _defaultValues <> value Then
                _defaultValues = value
                OnPropertyChanged("DefaultValues")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Splits on commas without trimming the parts, so "A, B" yields "A" and " B"; Nothing yields a
    ''' single empty string, the same result an empty string gives.
    ''' </summary>
    Public ReadOnly Property DefaultBankValues() As String()
        Get
            If _defaultValues Is Nothing Then
                Return New String() {""}
            Else
                Return _defaultValues.Split(","c)
            End If
        End Get
    End Property

    Public Sub New()
        Initialize()
    End Sub
    Public Property CustomerValue() As String
        Get
            Return _curCustomerValue
        End Get

        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no notification; unlike the other string setters, this one does
            ' not trim.
            If _curCustomerValue <> Value Then
                _curCustomerValue = Value
                OnPropertyChanged("CustomerValue")
            End If
        End Set
    End Property
    Public Property BankValueEmpty() As Boolean
        Get
            Return _curBankValueEmpty
        End Get

        Set(ByVal Value As Boolean)
            ' Parsed as (_curBankValueEmpty = Value) = False, so the body runs only when the new
            ' value differs from the current one.
            If _curBankValueEmpty = Value = False Then
                _curBankValueEmpty = Value
                OnPropertyChanged("BankValueEmpty")
            End If
        End Set
    End Property
    Public Property BankValue() As String
        Get
            Return _curBankValue
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then
                value = value.Trim()
            End If
            If _curBankValue <> value Then
                _curBankValue = value
                OnPropertyChanged("BankValue")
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


    Public Property BankFieldName() As String
        Get
            Return _curBankFieldName
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If

            ' Finds the template whose TranslatorSettings is this entry's own collection, testing
            ' the text, Excel and Swift containers in that order; if none matches, the mapping
            ' revalidation below is skipped.
            Dim myMappingObj As ICommonTemplate = Nothing
            If Not IsNothing(CommonTemplate.CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateTextDetail.DataContainer.TranslatorSettings Is MyCollection Then
                myMappingObj = CommonTemplate.CommonTemplateTextDetail.DataContainer
            ElseIf Not IsNothing(CommonTemplate.CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateExcelDetail.DataContainer.TranslatorSettings Is MyCollection Then
                myMappingObj = CommonTemplate.CommonTemplateExcelDetail.DataContainer
            ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.TranslatorSettings Is MyCollection Then
                myMappingObj = SwiftTemplate.DataContainer
            End If


            Dim oldvalue As String
            If _curBankFieldName <> Value Then
                oldvalue = _curBankFieldName
                _curBankFieldName = Value
                OnPropertyChanged("BankFieldName")
                ' CustomerValue is refreshed from the new bank field's mapping before the mappings
                ' are revalidated.
                SetDefaultCustomerValue(Value)
                If Not myMappingObj Is Nothing Then

                    Dim mymap As MapBankField
                    ' Mappings named with either the new or the previous bank field rerun their
                    ' BankFieldExt rule, because this entry has stopped referring to one name and
                    ' started referring to the other.
                    For Each mymap In myMappingObj.MapBankFields
                        If mymap.BankField = Value Or mymap.BankField = oldvalue Then
                            mymap.Validate("BankFieldExt")
                        End If
                    Next

                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Copies the live bank field, customer value and bank value into the ori set; the empty flag
    ''' and the default values are not copied.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriBankFieldName = _curBankFieldName
        _oriCustomerValue = _curCustomerValue
        _oriBankValue = _curBankValue
    End Sub

    ''' <summary>
    ''' Snapshots every editable field so that CancelEdit can restore it.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldBankFieldName = _curBankFieldName
        _oldCustomerValue = _curCustomerValue
        _oldBankValue = _curBankValue
        _oldBankValueEmpty = _curBankValueEmpty
        _oldDefaultValues = _defaultValues
    End Sub

    ''' <summary>
    ''' Assigns the fields directly rather than through the setters, so a cancel raises no change
    ''' notification and triggers no revalidation.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curBankFieldName = _oldBankFieldName
        _curCustomerValue = _oldCustomerValue
        _curBankValue = _oldBankValue
        _curBankValueEmpty = _oldBankValueEmpty
        _defaultValues = _oldDefaultValues
    End Sub
    ''' <summary>
    ''' Elements are read after the base class's own elements and in exactly the order WriteXml
    ''' writes them, so changing the order in one method without the other breaks loading. The
    ''' Boolean elements go through CBool, so their text must convert to a Boolean.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)
        Try
            MyBase.ReadXml(reader)
            _curBankFieldName = MyBase.ReadXMLElement(reader, "_curBankFieldName")
            _oldBankFieldName = MyBase.ReadXMLElement(reader, "_oldBankFieldName")
            _oriBankFieldName = MyBase.ReadXMLElement(reader, "_oriBankFieldName")
            _curCustomerValue = MyBase.ReadXMLElement(reader, "_curCustomerValue")
            _oldCustomerValue = MyBase.ReadXMLElement(reader, "_oldCustomerValue")
            _oriCustomerValue = MyBase.ReadXMLElement(reader, "_oriCustomerValue")
            _curBankValue = MyBase.ReadXMLElement(reader, "_curBankValue")
            _oldBankValue = MyBase.ReadXMLElement(reader, "_oldBankValue")
            _oriBankValue = MyBase.ReadXMLElement(reader, "_oriBankValue")
            _curBankValueEmpty = CBool(MyBase.ReadXMLElement(reader, "_curBankValueEmpty"))
            _oldBankValueEmpty = CBool(MyBase.ReadXMLElement(reader, "_oldBankValueEmpty"))
            _oriBankValueEmpty = CBool(MyBase.ReadXMLElement(reader, "_oriBankValueEmpty"))

            _defaultValues = MyBase.ReadXMLElement(reader, "_defaultValues")

            ' Consumes the closing tag of the TranslatorSetting element that the collection wrote
            ' around this entry.
            reader.ReadEndElement()

        Catch ex As Exception
            ' Any read failure is shown to the user and then rethrown unchanged.
            MessageBox.Show(ex.Message)
            Throw
        End Try

    End Sub

    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        MyBase.WriteXml(writer)
        MyBase.WriteXmlElement(writer, "_curBankFieldName", _curBankFieldName)
        MyBase.WriteXmlElement(writer, "_oldBankFieldName", _oldBankFieldName)
        MyBase.WriteXmlElement(writer, "_oriBankFieldName", _oriBankFieldName)
        MyBase.WriteXmlElement(writer, "_curCustomerValue", _curCustomerValue)
        MyBase.WriteXmlElement(writer, "_oldCustomerValue", _oldCustomerValue)
        MyBase.WriteXmlElement(writer, "_oriCustomerValue", _oriCustomerValue)
        MyBase.WriteXmlElement(writer, "_curBankValue", _curBankValue)
        MyBase.WriteXmlElement(writer, "_oldBankValue", _oldBankValue)
        MyBase.WriteXmlElement(writer, "_oriBankValue", _oriBankValue)
        MyBase.WriteXmlElement(writer, "_curBankValueEmpty", _curBankValueEmpty)
        MyBase.WriteXmlElement(writer, "_oldBankValueEmpty", _oldBankValueEmpty)
        MyBase.WriteXmlElement(writer, "_oriBankValueEmpty", _oriBankValueEmpty)
        MyBase.WriteXmlElement(writer, "_defaultValues", _defaultValues)

    End Sub

    ''' <summary>
    ''' Only a root object may be saved. FileMode.Create replaces an existing file, and the stream
    ''' is closed even if serialization fails.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)
        If MyBase.IsChild Then
            Throw New Exception("Unable to save child object")
        End If
        Dim xser As New XmlSerializer(GetType(TranslatorSetting))
        Dim fs As System.IO.FileStream
        fs = System.IO.File.Open(filename, IO.FileMode.Create)
        Try
            xser.Serialize(fs, Me)
        Finally
            fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deserializes into a separate instance, copies its state into this one through Clone, and
    ''' then calls Validate so the broken rules match the loaded values.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)
        If MyBase.IsChild Then
            Throw New Exception("Unable to load child object")
        End If

        Dim objFromXml As TranslatorSetting

        Dim xsers As New XmlSerializer(GetType(TranslatorSetting))
        Dim fss As System.IO.FileStream
        fss = System.IO.File.Open(filename, IO.FileMode.Open)

        Try
            objFromXml = CType(xsers.Deserialize(fss), TranslatorSetting)
        Finally
            fss.Close()
        End Try
        Me.Clone(objFromXml)
        Me.Validate()
    End Sub

    ''' <summary>
    ''' Copies every cur, old and ori field after the base class state has been copied; the audit
    ''' fields are left unchanged.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        MyBase.Clone(obj)

        Dim ts As TranslatorSetting = CType(obj, TranslatorSetting)
        _curBankFieldName = ts._curBankFieldName
        _oldBankFieldName = ts._oldBankFieldName
        _oriBankFieldName = ts._oriBankFieldName
        _curCustomerValue = ts._curCustomerValue
        _oldCustomerValue = ts._oldCustomerValue
        _oriCustomerValue = ts._oriCustomerValue
        _curBankValue = ts._curBankValue
        _oldBankValue = ts._oldBankValue
        _oriBankValue = ts._oriBankValue
        _curBankValueEmpty = ts._curBankValueEmpty
        _oldBankValueEmpty = ts._oldBankValueEmpty
        _oriBankValueEmpty = ts._oriBankValueEmpty
        _defaultValues = ts._defaultValues
    End Sub

    ''' <summary>
    ''' Unlike the other lookups, these tests are independent Ifs, so when several containers match,
    ''' Swift takes precedence over Excel and Excel over text.
    ''' </summary>
    Public Sub SetDefaultCustomerValue(ByVal _bankFieldName As String)
        Dim myMappingObj As ICommonTemplate = Nothing
        If Not IsNothing(CommonTemplate.CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateTextDetail.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = CommonTemplate.CommonTemplateTextDetail.DataContainer
        End If
        If Not IsNothing(CommonTemplate.CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateExcelDetail.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = CommonTemplate.CommonTemplateExcelDetail.DataContainer
        End If
        If Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = SwiftTemplate.DataContainer
        End If
        ' With no owning template, the method returns without raising any notification.
        If myMappingObj Is Nothing Then Exit Sub

        ' The first mapping with the same bank field supplies the customer value, and the setter
        ' raises a change only if that value differs.
        For Each myMapBank As MapBankField In myMappingObj.MapBankFields
            If myMapBank.BankField = _bankFieldName Then
                CustomerValue = myMapBank.MappedValues
                Exit Sub
            End If
        Next
        ' Reached only when no mapping matches: the value is kept, but the notification still
        ' fires, so the override below revalidates BankValue.
        OnPropertyChanged("CustomerValue")
    End Sub

    ''' <summary>
    ''' Cross-validates dependent properties after the base notification. BankValue and
    ''' BankValueEmpty share one rule, so a change to either re-checks the other; a BankValue change
    ''' also re-checks CustomerValue, and a CustomerValue change re-checks BankValue.
    ''' </summary>
    Protected Overloads Overrides Sub OnPropertyChanged(ByVal propertyName As String)
        MyBase.OnPropertyChanged(propertyName)
        If propertyName = "BankValue" Then
            Validate("BankValueEmpty")
            Validate("CustomerValue")
        ElseIf propertyName = "BankValueEmpty" Then
            Validate("BankValue")
        ElseIf propertyName = "CustomerValue" Then
            Validate("BankValue")
        End If
    End Sub


    ''' <summary>
    ''' CustomerValue carries two rules, and BankValue and BankValueEmpty both use
    ''' ValidateEmptyBankField. The final Validate runs at construction, so a new entry, whose
    ''' BankValue is Nothing and BankValueEmpty is False, starts with ValidateEmptyBankField broken.
    ''' </summary>
    Protected Overrides Sub Initialize()
        ValidationEngine.AddValidationRule(New ValidationHandler(AddressOf CommonRules.StringRequired), _
                    New ValidationArgs("BankFieldName", "Bank Field"))
        ValidationEngine.AddValidationRule(New ValidationHandler(AddressOf ValidateCustomerField), _
                    New ValidationArgs("CustomerValue", "Customer Value"))
        ValidationEngine.AddValidationRule(New ValidationHandler(AddressOf ValidateDuplicateBankField), _
                   New ValidationArgs("CustomerValue", "Customer Value"))

        ValidationEngine.AddValidationRule(New ValidationHandler(AddressOf ValidateEmptyBankField), _
                   New ValidationArgs("BankValue", "Bank Value"))

        ValidationEngine.AddValidationRule(New ValidationHandler(AddressOf ValidateEmptyBankField), _
                   New ValidationArgs("BankValueEmpty", "Bank Value Empty"))

        ValidationEngine.Validate()

    End Sub

    ''' <summary>
    ''' The flag and the value must agree: when BankValueEmpty is True the bank value must be blank,
    ''' and when it is False the value must not be blank. For example, True with "X" fails with
    ''' E10000008, and False with "" fails with E10000009.
    ''' </summary>
    Public Function ValidateEmptyBankField(ByVal target As Object, ByVal args As ValidationArgs) As Boolean

        If BankValueEmpty Then
            If IsNothingOrEmptyString(BankValue) Then
                Return True
            Else
                args.Description = MsgReader.GetString("E10000008")
                Return False
            End If
        Else
            If IsNothingOrEmptyString(BankValue) Then
                args.Description = MsgReader.GetString("E10000009")
                Return False
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' A customer value is allowed only when its bank field is mapped; a blank customer value
    ''' always passes.
    ''' </summary>
    Public Function ValidateCustomerField(ByVal target As Object, ByVal args As ValidationArgs) As Boolean
        If Not IsMappedBankField(Me.BankFieldName) AndAlso Not IsNothingOrEmptyString(CustomerValue) Then
            args.Description = MsgReader.GetString("E10000010")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no template owns this collection; otherwise it returns True only if some
    ''' mapping has this bank field name and at least one mapped source field.
    ''' </summary>
    Public Function IsMappedBankField(ByVal _BankFieldName As String) As Boolean
        Dim myMappingObj As ICommonTemplate

        If Not IsNothing(CommonTemplate.CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateTextDetail.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = CommonTemplate.CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplate.CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateExcelDetail.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = CommonTemplate.CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = SwiftTemplate.DataContainer
        Else
            Return False
        End If

        For Each myMapBank As MapBankField In myMappingObj.MapBankFields
            If myMapBank.BankField = _BankFieldName AndAlso myMapBank.MappedSourceFields.Count > 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Counts the entries in the owning collection that share this bank field and customer value.
    ''' Because this entry counts itself, the rule fails at the second match: with two entries both
    ''' set to bank field X and customer value 1, the count reaches 2 and E10000011 is returned.
    ''' Without an owning template, the rule passes.
    ''' </summary>
    Public Function ValidateDuplicateBankField(ByVal target As Object, ByVal args As ValidationArgs) As Boolean
        Dim myMappingObj As ICommonTemplate
        Dim ctr As Integer = 0

        If Not IsNothing(CommonTemplate.CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateTextDetail.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = CommonTemplate.CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplate.CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateExcelDetail.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = CommonTemplate.CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.TranslatorSettings Is MyCollection Then
            myMappingObj = SwiftTemplate.DataContainer
        Else
            Return True
        End If

        For Each myTranSetting As TranslatorSetting In myMappingObj.TranslatorSettings
            If Me.BankFieldName = myTranSetting.BankFieldName AndAlso Me.CustomerValue = myTranSetting.CustomerValue Then
                ctr += 1
                If ctr > 1 Then
                    args.Description = MsgReader.GetString("E10000011")
                    Return False
                End If
            End If
        Next

        Return True
    End Function

End Class


#Region "Collection Class"
Public Class TranslatorSettingCollection
    Inherits BusinessBaseCollection(Of TranslatorSetting)
    Implements IXmlSerializable

    Private _bndListView As BindingListView(Of TranslatorSetting)

    Public ReadOnly Property DefaultView() As BindingListView(Of TranslatorSetting)
        Get
            Return _bndListView
        End Get
    End Property

    ''' <summary>
    ''' The default view is built over this same list instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _bndListView = New BindingListView(Of TranslatorSetting)(Me)
    End Sub

#Region " IXMLSerializable "
    ''' <summary>
    ''' No schema is provided; returning Nothing follows the IXmlSerializable convention.
    ''' </summary>
    Friend Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Whitespace nodes are skipped before each test, so indented XML reads the same as compact
    ''' XML. Items are read while the current element is named TranslatorSetting, and each item's
    ''' ReadXml consumes its own end tag.
    ''' </summary>
    Friend Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        Dim myitem As TranslatorSetting

        While reader.NodeType = XmlNodeType.Whitespace : reader.Skip() : End While
        reader.ReadStartElement("TranslatorSettingCollection")

        While reader.NodeType = XmlNodeType.Whitespace : reader.Skip() : End While
        While reader.LocalName = "TranslatorSetting"
            myitem = New TranslatorSetting
            DirectCast(myitem, IXmlSerializable).ReadXml(reader)
            Me.Add(myitem)
            While reader.NodeType = XmlNodeType.Whitespace : reader.Skip() : End While
        End While


        ' An empty collection is written as a self-closing element, which ReadStartElement
        ' consumes whole, so the end tag is read only when items were found.
        If Me.Count > 0 Then reader.ReadEndElement()

    End Sub

    ''' <summary>
    ''' Wraps each entry in a TranslatorSetting element inside a single TranslatorSettingCollection
    ''' element, which is the layout ReadXml expects.
    ''' </summary>
    Friend Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteStartElement("TranslatorSettingCollection")
        For Each myitem As TranslatorSetting In Me

            writer.WriteStartElement("TranslatorSetting")
            DirectCast(myitem, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()

        Next
        writer.WriteEndElement()
    End Sub

#End Region

    ''' <summary>
    ''' The empty override does not call the base implementation, so whatever the base class does on
    ''' list changes is skipped for this collection.
    ''' </summary>
    Protected Overrides Sub OnListChanged(ByVal e As System.ComponentModel.ListChangedEventArgs)
    End Sub

    ''' <summary>
    ''' The item is captured before removal so its bank field name is still known. Removal happens
    ''' first so the mapping checks that follow no longer see the entry. The owning template is
    ''' found by identity with this collection, and if none matches, nothing is revalidated.
    ''' </summary>
    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Dim myMappingObj As ICommonTemplate
        Dim myCurrentTranslatorSetting As TranslatorSetting = Me.Item(index)

        MyBase.RemoveItem(index)
        If Not IsNothing(CommonTemplate.CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateTextDetail.DataContainer.TranslatorSettings Is Me Then
            myMappingObj = CommonTemplate.CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplate.CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplate.CommonTemplateExcelDetail.DataContainer.TranslatorSettings Is Me Then
            myMappingObj = CommonTemplate.CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.TranslatorSettings Is Me Then
            myMappingObj = SwiftTemplate.DataContainer
        Else
            Exit Sub
        End If

        Dim mymap As MapBankField
        For Each mymap In myMappingObj.MapBankFields
            If mymap.BankField = myCurrentTranslatorSetting.BankFieldName Then
                mymap.Validate("BankFieldExt")
            End If
        Next
    End Sub


End Class
#End Region
