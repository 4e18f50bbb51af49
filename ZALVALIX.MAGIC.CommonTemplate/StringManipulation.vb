' Holds one string manipulation rule, pairing a bank field with a function name (LEFT, RIGHT,
' REMOVE LAST, REMOVE or SUBSTRING) plus an optional start position and character count, together
' with a bindable collection of such rules. Each editable value is kept three times: the live
' value, a snapshot that BeginEdit takes and CancelEdit restores, and a committed copy that
' ApplyEdit sets. Validation rules are registered in Initialize, which the constructor calls, and
' they read the live properties. The duplicate check first finds which template container owns the
' item's collection. Items persist as XML: the collection writes a wrapper element per item, and
' each item writes and reads its own fields in one fixed order. A whole object can also be saved
' to or loaded from a file.
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Xml.Schema
Imports System.Windows.Forms

<Serializable()> _
Public Class StringManipulation
    Inherits BusinessBase

    ''' <summary>
    ''' Each editable value has three fields: _cur is the live value behind the property, _old is
    ''' the snapshot BeginEdit takes and CancelEdit restores, and _ori is the committed value
    ''' ApplyEdit sets.
    ''' </summary>
    Private _curBankFieldName As String
    Private _oldBankFieldName As String
    Private _oriBankFieldName As String

    Private _curFunctionName As String
    Private _oldFunctionName As String
    Private _oriFunctionName As String

    Private _curStartingPosition As Nullable(Of Integer)
    Private _oldStartingPosition As Nullable(Of Integer)
    Private _oriStartingPosition As Nullable(Of Integer)

    Private _curNumberOfCharacters As Nullable(Of Integer)
    Private _oldNumberOfCharacters As Nullable(Of Integer)
    Private _oriNumberOfCharacters As Nullable(Of Integer)

    ''' <summary>
    ''' Audit values exposed only through read-only properties; they take no part in the edit
    ''' snapshots, cloning or the XML written by this class.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As Date

    Private _curModifiedBy As String
    Private _curModifiedDate As Date

    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date

    ''' <summary>
    ''' Shared by all instances; looks up validation message texts by key from the resources
    ''' embedded in the assembly that defines ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' Rules are registered as soon as the object exists, including instances the XmlSerializer
    ''' creates in LoadFromFile.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Bank Field Name
    ''' <value>
    ''' <para>[mandatory] restriction on value:
    ''' <list type="bullet">
    ''' <item>String type, max.length= 50, non Empty string</item>
    ''' </list>
    ''' </para>
    ''' </value>
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Property BankFieldName() As String
        Get
            Return _curBankFieldName
        End Get
        Set(ByVal value As String)
            ' Surrounding whitespace is dropped before the comparison, so setting " X " when the
            ' value is already "X" raises no change notification.
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            ' VB string comparison treats Nothing like an empty string, so switching between those
            ' two is not counted as a change.
            If _curBankFieldName <> value Then
                _curBankFieldName = value

                ' notifies the UI layer
                OnPropertyChanged("BankFieldName")
            End If
        End Set
    End Property

    Public Property FunctionName() As String
        Get
            Return _curFunctionName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            If _curFunctionName <> value Then
                _curFunctionName = value

                ' notifies the UI layer
                OnPropertyChanged("FunctionName")
            End If
        End Set
    End Property


    Public Property StartingPosition() As Nullable(Of Integer)

        Get
            ' Reading the property discards any stored start position when the function takes
            ' none, so callers and ValidateStartPosition see Nothing for LEFT, RIGHT and REMOVE
            ' LAST, whatever was set before.
            If _curFunctionName = "LEFT" Or _curFunctionName = "RIGHT" Or _curFunctionName = "REMOVE LAST" Then
                _curStartingPosition = Nothing
            End If
            Return _curStartingPosition
        End Get

        Set(ByVal value As Nullable(Of Integer))

            ' A direct <> between nullables yields Nothing when either side is empty, and If
            ' treats that as False, so the cases are split: both set, both empty, or exactly one
            ' empty. Example: current 3 and new Nothing falls to the last branch and raises a
            ' change.
            If _curStartingPosition.HasValue And value.HasValue Then

                If _curStartingPosition.Value <> value.Value Then
                    _curStartingPosition = value
                    OnPropertyChanged("StartingPosition")
                End If

            ElseIf (Not _curStartingPosition.HasValue) And (Not value.HasValue) Then
                ' both are nothing - do nothing

            Else

                ' one has value and one is nothing

                _curStartingPosition = value
                OnPropertyChanged("StartingPosition")
            End If

        End Set

    End Property
    Public Property NumberOfCharacters() As Nullable(Of Integer)

        Get
            Return _curNumberOfCharacters
        End Get

        Set(ByVal value As Nullable(Of Integer))

            ' Same three-way comparison as StartingPosition; a plain <> would let a change between
            ' a number and Nothing pass unnoticed.
            If _curNumberOfCharacters.HasValue And value.HasValue Then

                If _curNumberOfCharacters.Value <> value.Value Then
                    _curNumberOfCharacters = value
                    OnPropertyChanged("NumberOfCharacters")
                End If

            ElseIf (Not _curNumberOfCharacters.HasValue) And (Not value.HasValue) Then
                Exit Property ' both are nothing - do nothing

            Else

                ' one has value and one is nothing
                _curNumberOfCharacters = value
                OnPropertyChanged("NumberOfCharacters")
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

#Region "Methods"

    ''' <summary>
    ''' Makes the live values the new committed baseline; the _old snapshot is left untouched.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriBankFieldName = _curBankFieldName
        _oriFunctionName = _curFunctionName
        _oriStartingPosition = _curStartingPosition
        _oriNumberOfCharacters = _curNumberOfCharacters

    End Sub

    ''' <summary>
    ''' Must run before any edits that CancelEdit should undo; calling it again overwrites the
    ''' earlier snapshot.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldBankFieldName = _curBankFieldName
        _oldFunctionName = _curFunctionName
        _oldStartingPosition = _curStartingPosition
        _oldNumberOfCharacters = _curNumberOfCharacters

    End Sub

    ''' <summary>
    ''' Restores the live values from the BeginEdit snapshot; on a new object with no BeginEdit yet,
    ''' the snapshot fields are still Nothing, so all four values are cleared.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curBankFieldName = _oldBankFieldName
        _curFunctionName = _oldFunctionName
        _curStartingPosition = _oldStartingPosition
        _curNumberOfCharacters = _oldNumberOfCharacters
    End Sub

    ''' <summary>
    ''' Reads the same elements that WriteXml writes, in the same order; keep the two lists in step
    ''' when adding a field.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)

        Try
            MyBase.ReadXml(reader)

            _curBankFieldName = ReadXMLElement(reader, "_curBankFieldName")
            _oldBankFieldName = ReadXMLElement(reader, "_oldBankFieldName")
            _oriBankFieldName = ReadXMLElement(reader, "_oriBankFieldName")

            _curFunctionName = ReadXMLElement(reader, "_curFunctionName")
            _oldFunctionName = ReadXMLElement(reader, "_oldFunctionName")
            _oriFunctionName = ReadXMLElement(reader, "_oriFunctionName")

            _curStartingPosition = ReadXMLElement(reader, "_curStartingPosition")
            _oldStartingPosition = ReadXMLElement(reader, "_oldStartingPosition")
            _oriStartingPosition = ReadXMLElement(reader, "_oriStartingPosition")

            _curNumberOfCharacters = ReadXMLElement(reader, "_curNumberOfCharacters")
            _oldNumberOfCharacters = ReadXMLElement(reader, "_oldNumberOfCharacters")
            _oriNumberOfCharacters = ReadXMLElement(reader, "_oriNumberOfCharacters")

            ' Consumes the closing StringManipulation element that the collection's WriteXml puts
            ' around each item, which leaves the reader on the next sibling.
            reader.ReadEndElement()

        Catch ex As Exception
            ' Errors are shown and then rethrown, so the caller does not get a partly filled
            ' object.
            MessageBox.Show(ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes only the field elements; StringManipulationCollection.WriteXml opens and closes the
    ''' enclosing StringManipulation element.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        MyBase.WriteXml(writer)

        WriteXmlElement(writer, "_curBankFieldName", _curBankFieldName)
        WriteXmlElement(writer, "_oldBankFieldName", _oldBankFieldName)
        WriteXmlElement(writer, "_oriBankFieldName", _oriBankFieldName)

        WriteXmlElement(writer, "_curFunctionName", _curFunctionName)
        WriteXmlElement(writer, "_oldFunctionName", _oldFunctionName)
        WriteXmlElement(writer, "_oriFunctionName", _oriFunctionName)

        WriteXmlElement(writer, "_curStartingPosition", _curStartingPosition)
        WriteXmlElement(writer, "_oldStartingPosition", _oldStartingPosition)
        WriteXmlElement(writer, "_oriStartingPosition", _oriStartingPosition)

        WriteXmlElement(writer, "_curNumberOfCharacters", _curNumberOfCharacters)
        WriteXmlElement(writer, "_oldNumberOfCharacters", _oldNumberOfCharacters)
        WriteXmlElement(writer, "_oriNumberOfCharacters", _oriNumberOfCharacters)

    End Sub

    Public Sub SaveToFile(ByVal filename As String)
        ' Only a top-level object may be written to its own file; a child object throws here.
        If MyBase.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        Dim serializer As New XmlSerializer(GetType(StringManipulation))
        ' FileMode.Create replaces any existing file, and the Finally block closes the stream even
        ' when Serialize throws.
        Dim fs As FileStream = File.Open(filename, FileMode.Create)
        Try
            serializer.Serialize(fs, Me)
        Finally
            fs.Close()
        End Try
    End Sub

    Public Sub LoadFromFile(ByVal filename As String)
        If MyBase.IsChild Then
            Throw New Exception("Unable to load child object")
        End If

        Dim data As StringManipulation
        Dim serializer As New XmlSerializer(GetType(StringManipulation))
        ' FileMode.Open throws if the file does not exist, before anything in this object has
        ' changed.
        Dim fs As FileStream = File.Open(filename, FileMode.Open)
        Try
            data = CType(serializer.Deserialize(fs), StringManipulation)
        Finally
            fs.Close()
        End Try

        ' Deserializing yields a separate instance; copying its state into this one keeps existing
        ' references to this object valid, and Validate is then called on the loaded values.
        Clone(data)
        Validate()
    End Sub

    ''' <summary>
    ''' Copies all three generations of every field, so the edit snapshots travel along; the cast
    ''' throws InvalidCastException when obj is not a StringManipulation.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        MyBase.Clone(obj)

        Dim src As StringManipulation = CType(obj, StringManipulation)

        'Clone business object
        _curBankFieldName = src._curBankFieldName
        _oldBankFieldName = src._oldBankFieldName
        _oriBankFieldName = src._oriBankFieldName

        _curFunctionName = src._curFunctionName
        _oldFunctionName = src._oldFunctionName
        _oriFunctionName = src._oriFunctionName

        _curStartingPosition = src._curStartingPosition
        _oldStartingPosition = src._oldStartingPosition
        _oriStartingPosition = src._oriStartingPosition

        _curNumberOfCharacters = src._curNumberOfCharacters
        _oldNumberOfCharacters = src._oldNumberOfCharacters
        _oriNumberOfCharacters = src._oriNumberOfCharacters

    End Sub

    Protected Overrides Sub Initialize()
        ' BankFieldName and NumberOfCharacters each get two rules, a required check here and a
        ' specific check below; the second ValidationArgs argument is the display label.
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("BankFieldName", "Bank Field"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("FunctionName", "Manipulation Function"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateStartPosition, New ValidationArgs("StartingPosition", "Start Position"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ZALVALIX.MAGIC.Common.CommonRules.StringRequired, New ValidationArgs("NumberOfCharacters", "Number of Characters"))

        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateDuplicateStringManipEntry, New ValidationArgs("BankFieldName", "Bank Field"))
        MyBase.ValidationEngine.AddValidationRule(AddressOf ValidateNoOfCharacters, New ValidationArgs("NumberOfCharacters", "No.Of Characters"))

        ' Called straight after registration, while every field of the new object is still empty.
        MyBase.ValidationEngine.Validate()
    End Sub

    ''' <summary>
    ''' Checks this instance's own NumberOfCharacters, not target. An empty count passes this rule;
    ''' 0 or -2 fail and 1 passes.
    ''' </summary>
    Public Function ValidateNoOfCharacters(ByVal target As Object, ByVal args As ValidationArgs) As Boolean

        If NumberOfCharacters.HasValue Then
            If NumberOfCharacters.Value <= 0 Then
                args.Description = MsgReader.GetString("E10000018")
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' validation start position
    ''' </summary>
    ''' <param name="target"></param>
    ''' <param name="args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidateStartPosition(ByVal target As Object, ByVal args As ValidationArgs) As Boolean
        Try
            ' Function names are matched exactly against these constants; any other name,
            ' including Nothing, passes this rule.
            If FunctionName = "LEFT" Or FunctionName = "RIGHT" Or FunctionName = "REMOVE LAST" Then
                If StartingPosition.HasValue Then
                    args.Description = MsgReader.GetString("E10000019")
                    Return False
                End If
            ElseIf FunctionName = "REMOVE" Or FunctionName = "SUBSTRING" Then
                'must more than zero
                If StartingPosition.HasValue Then
                    ' Example: SUBSTRING with a start of 0 fails and with 3 passes; an empty start
                    ' fails through the Else branch.
                    If StartingPosition.Value <= 0 Then
                        args.Description = MsgReader.GetString("E10000020")
                        Return False
                    End If
                Else
                    args.Description = MsgReader.GetString("E10000021")
                    Return False
                End If
            End If
        Catch ex As Exception
            ' An unexpected error is logged and shown, and the method then falls through and
            ' returns True.
            ZALVALIXExceptionManager.LogAndShowError("Error", ex.StackTrace)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Counts the rules in the owning collection whose BankFieldName equals this one; the item
    ''' matches itself, so only a second match marks a duplicate.
    ''' </summary>
    Public Function ValidateDuplicateStringManipEntry(ByVal target As Object, ByVal args As ValidationArgs) As Boolean

        Dim stringmanipcount As Integer = 0

        Dim col As ICommonTemplate

        ' The owner is found by reference, checking the text, Excel and Swift template containers
        ' in that order; an item whose collection belongs to none of them is reported invalid.
        If Not IsNothing(CommonTemplateTextDetail.DataContainer) AndAlso CommonTemplateTextDetail.DataContainer.StringManipulations Is MyCollection Then
            col = CommonTemplateTextDetail.DataContainer
        ElseIf Not IsNothing(CommonTemplateExcelDetail.DataContainer) AndAlso CommonTemplateExcelDetail.DataContainer.StringManipulations Is MyCollection Then
            col = CommonTemplateExcelDetail.DataContainer
        ElseIf Not IsNothing(SwiftTemplate.DataContainer) AndAlso SwiftTemplate.DataContainer.StringManipulations Is MyCollection Then
            col = SwiftTemplate.DataContainer
        Else
            Return False
        End If

        ' Example: bank fields A, B, A give a count of 2 for either A, so both fail, while B
        ' counts 1 and passes.
        For Each stringmanip As StringManipulation In col.StringManipulations

            If BankFieldName = stringmanip.BankFieldName Then
                stringmanipcount += 1
                If stringmanipcount > 1 Then
                    args.Description = MsgReader.GetString("E10000022")
                    Return False
                End If
            End If

        Next

        Return True

    End Function


#End Region

End Class

''' <summary>
''' Bindable list of StringManipulation items that serializes itself as one
''' StringManipulationCollection element holding one StringManipulation element per item.
''' </summary>
Public Class StringManipulationCollection
    Inherits BusinessBaseCollection(Of StringManipulation)
    Implements IXmlSerializable
#Region " Initialization "

    Private _bndListView As BindingListView(Of StringManipulation)

    Public Sub New()
        ' The view is given this collection itself at construction, and DefaultView returns that
        ' same instance every time.
        Me._bndListView = New BindingListView(Of StringManipulation)(Me)
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property DefaultView() As BindingListView(Of StringManipulation)
        Get
            Return Me._bndListView
        End Get
    End Property

#End Region

#Region " GetSchema "

    Friend Function GetSchema() As XmlSchema
        ' Returning Nothing follows the IXmlSerializable convention of supplying no schema.
        Return Nothing
    End Function

#End Region

#Region " ReadXml "

    Private Function IXmlSerializable_GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    Friend Sub ReadXml(ByVal reader As XmlReader)

        ' Whitespace nodes are skipped before each element check, so indented XML reads the same
        ' as compact XML.
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        reader.ReadStartElement("StringManipulationCollection")

        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' Each item reads its own fields and its closing tag; new items are appended to whatever
        ' the collection already holds.
        While reader.LocalName = "StringManipulation"
            Dim newItem As New StringManipulation

            DirectCast(newItem, IXmlSerializable).ReadXml(reader)

            Add(newItem)

            While reader.NodeType = XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While

        ' An empty collection is written as a self-closing element, which ReadStartElement
        ' consumes whole, so an end tag is read only when items were present.
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub

    Private Sub IXmlSerializable_ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub


#End Region

#Region " WriteXml "

    Friend Sub WriteXml(ByVal writer As XmlWriter)
        writer.WriteStartElement("StringManipulationCollection")

        For Each ITEM As StringManipulation In Me
            ' The item's own WriteXml writes only field elements, so the wrapper element is added
            ' here.
            writer.WriteStartElement("StringManipulation")
            DirectCast(ITEM, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next

        writer.WriteEndElement()
    End Sub

    Private Sub IXmlSerializable_WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

    ''' <summary>
    ''' Overridden with an empty body, so the base class's list-change handling does not run for
    ''' this collection.
    ''' </summary>
    Protected Overrides Sub OnListChanged(ByVal e As System.ComponentModel.ListChangedEventArgs)
    End Sub

#End Region

End Class
