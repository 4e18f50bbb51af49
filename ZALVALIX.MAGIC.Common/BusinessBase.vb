' Provides a base for editable business objects. Each object tracks whether it is new, dirty,
' deleted or a child, raises property change notifications, reports validation errors to data
' binding and writes its status flags to XML. A property setter calls PropertyHasChanged, which
' validates through a lazily built ValidationEngine, marks the object dirty and raises
' PropertyChanged. Data binding drives the IEditableObject methods, which forward once per edit to
' the abstract BeginEdit, CancelEdit and ApplyEdit; when an edit on a new child is cancelled, the
' child asks its parent to remove it. Parent and collection are set through Friend methods, and
' sequence through setSequence.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel

<Serializable()> _
Public MustInherit Class BusinessBase
    Inherits BaseClass
    Implements INotifyPropertyChanged, IDataErrorInfo, IEditableObject, IXmlSerializable

#Region " Used for EditableGrid"
    ''' <summary>
    ''' True while an edit started by data binding is open, so repeated BeginEdit calls forward once
    ''' and only a matching CancelEdit or EndEdit acts.
    ''' </summary>
    Private _bindingEdit As Boolean
    ''' <summary>
    ''' One-based row position, set by the owning collection as index + 1, so the first row holds 1.
    ''' </summary>
    Private _sequence As Integer
    ''' <summary>
    ''' The collection this object was inserted into, or Nothing if it was never added to one.
    ''' </summary>
    Private _myCollection As Object

    Public MustOverride Sub BeginEdit()
    Public MustOverride Sub CancelEdit()
    Public MustOverride Sub ApplyEdit()
        
    ''' <summary>
    ''' Used By Editable Grid To Determine Record Chnage (Row Index On EditableGrid + 1)
    ''' Type Is Integer
    ''' </summary>	
    Public ReadOnly Property Sequence() As Integer
        Get
            Return _sequence
        End Get
    End Property

    ''' <summary>
    ''' Public so a collection can renumber items after removals; nothing here checks the value.
    ''' </summary>
    Public Sub setSequence(ByVal seq As Integer)
        _sequence = seq
    End Sub

    ''' <summary>
    ''' Method To Enable ValidationEngine Used For EditableGrid or DataGrid
    ''' </summary>
    Public Sub EnableValidationEngine()
        ' Going through the ValidationEngine property builds the engine first if it does not exist
        ' yet.
        ValidationEngine.EnableValidationEngine = True
    End Sub

    ''' <summary>
    ''' Method To Disable ValidationEngine Used For EditableGrid or DataGrid
    ''' </summary>
    Public Sub DisableValidationEngine()
        ValidationEngine.EnableValidationEngine = False
    End Sub

    ''' <summary>
    ''' Used By Editable Grid To Determine If Object Is Already In Collection
    ''' Type Is Object
    ''' </summary>	
    Public ReadOnly Property MyCollection() As Object
        Get
            Return _myCollection
        End Get
    End Property

    ''' <summary>
    ''' Called by the collection on insert; it stores a plain reference without any type check.
    ''' </summary>
    Friend Sub SetCollection(ByVal myCollection As Object)
        _myCollection = myCollection
    End Sub
#End Region

#Region " Property Change Tracking "

    ''' <summary>
    ''' Handlers whose targets may not be serializable; NonSerialized drops them when the object is
    ''' serialized.
    ''' </summary>
    <NonSerialized()> Private _NonSerializableHandlers As PropertyChangedEventHandler
    ''' <summary>
    ''' Handlers that are kept across binary serialization, so only delegates judged serializable
    ''' are stored here.
    ''' </summary>
    Private _SerializableHandlers As PropertyChangedEventHandler
    Public Custom Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        AddHandler(value As PropertyChangedEventHandler)
            ' A handler counts as serializable when its method is public and is either shared or
            ' declared on a serializable type; every other handler goes to the non-serialized
            ' list.
            If value.Method.IsPublic AndAlso (value.Method.DeclaringType.IsSerializable OrElse value.Method.IsStatic) Then
                _SerializableHandlers = [Delegate].Combine(_SerializableHandlers, value)
            Else
                _NonSerializableHandlers = [Delegate].Combine(_NonSerializableHandlers, value)
            End If
        End AddHandler
        RemoveHandler(value As PropertyChangedEventHandler)
            ' The same test as AddHandler picks the list, so a handler is removed from the list it
            ' was added to.
            If value.Method.IsPublic AndAlso (value.Method.DeclaringType.IsSerializable OrElse value.Method.IsStatic) Then
                _SerializableHandlers = [Delegate].Remove(_SerializableHandlers, value)
            Else
                _NonSerializableHandlers = [Delegate].Remove(_NonSerializableHandlers, value)
            End If
        End RemoveHandler
        RaiseEvent(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            ' Non-serialized handlers run before serialized ones, and a list that is Nothing is
            ' skipped.
            If _NonSerializableHandlers IsNot Nothing Then
                _NonSerializableHandlers.Invoke(sender, e)
            End If
            If _SerializableHandlers IsNot Nothing Then
                _SerializableHandlers.Invoke(sender, e)
            End If
        End RaiseEvent
    End Event


    <ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        ' The event is raised first, then the property is validated, and the dirty flag is set
        ' through the field directly.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        ValidationEngine.Validate(propertyName)
        _isDirty = True
    End Sub


    Protected Overridable Sub Initialize()
    End Sub
#End Region

#Region " Status "
    ''' <summary>
    ''' New objects start out both new and dirty, so until MarkOld runs, IsSavable depends only on
    ''' validity.
    ''' </summary>
    Private _isNew As Boolean = True
    <Browsable(False)> _
    Public ReadOnly Property IsNew() As Boolean
        Get
            Return _isNew
        End Get
    End Property


    Private _isDeleted As Boolean
    <Browsable(False)> _
    Public ReadOnly Property IsDeleted() As Boolean
        Get
            Return _isDeleted
        End Get
    End Property

    Protected _isDirty As Boolean = True
    <Browsable(False)> _
    Public Overridable ReadOnly Property IsDirty() As Boolean
        Get
            Return _isDirty
        End Get
    End Property

    Protected Overridable Sub MarkNew()
        _isNew = True
        _isDeleted = False
        MarkDirty()
    End Sub

    Protected Overridable Sub MarkOld()
        _isNew = False
        MarkClean()
    End Sub

    ''' <summary>
    ''' A deletion counts as a change, so IsDirty becomes True.
    ''' </summary>
    Protected Sub MarkDeleted()
        _isDeleted = True
        MarkDirty()
    End Sub

    <ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Sub MarkDirty()
        _isDirty = True
    End Sub

    ''' <summary>
    ''' Should Be Used During PropertySet Section 
    ''' </summary>
    Protected Sub PropertyHasChanged()
        ' Frame 1 is the caller, and Substring(4) strips the "set_" prefix of a property setter's
        ' method name, so a call inside the Name setter yields "Name". The method must be called
        ' directly from a setter: from any other method the name is wrong, and a caller name
        ' shorter than four characters throws.
        Dim propertyName As String = New StackTrace().GetFrame(1).GetMethod().Name.Substring(4)
        PropertyHasChanged(propertyName)
    End Sub

    ''' <summary>
    ''' When IsDirty Will Return True
    ''' </summary>
    Protected Overridable Sub PropertyHasChanged(ByVal propertyName As String)
        ' After validating and marking dirty, OnPropertyChanged raises the event and then
        ' validates and marks dirty again.
        ValidationEngine.Validate(propertyName)
        MarkDirty()
        OnPropertyChanged(propertyName)
    End Sub

    <ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Sub MarkClean()
        _isDirty = False
    End Sub

    ''' <summary>
    ''' Is Savable : when IsDirty = True And IsValid = True
    ''' </summary>
    <Browsable(False)> _
    Public Overridable ReadOnly Property IsSavable() As Boolean
        Get
            ' Example: a new object is dirty, so it is savable exactly when the engine reports it
            ' valid; after MarkOld it is not savable until a change marks it dirty.
            Return IsDirty AndAlso IsValid
        End Get
    End Property
#End Region

#Region " Bound Editing "
    ''' <summary>
    ''' Not serialized, so after deserialization Parent is Nothing until SetParent runs again.
    ''' </summary>
    <NonSerialized()> Private mParent As IParent

    ''' <summary>
    ''' Used By Child Object
    ''' </summary>	
    <ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected ReadOnly Property Parent() As IParent
        Get
            Return mParent
        End Get
    End Property

    Friend Sub SetParent(ByVal parent As IParent)
        mParent = parent
    End Sub

    Private Sub System_ComponentModel_IEditableObject_BeginEdit() Implements IEditableObject.BeginEdit
        ' Only the first BeginEdit of an edit is forwarded; later calls before EndEdit or
        ' CancelEdit are ignored.
        If Not _bindingEdit Then
            _bindingEdit = True
            BeginEdit()
        End If
    End Sub

    Private Sub System_ComponentModel_IEditableObject_CancelEdit() Implements IEditableObject.CancelEdit
        ' Only an edit started through binding is cancelled; the flag then clears for the next edit.
        If _bindingEdit Then
            _bindingEdit = False
            CancelEdit()
            ' When an edit on a new object is cancelled, the object asks its parent to drop it, so
            ' a row added and then cancelled leaves the parent.
            If IsNew Then
                If Not (Parent Is Nothing) Then
                    Parent.RemoveChild(Me)
                End If
            End If
        End If
    End Sub

    Private Sub System_ComponentModel_IEditableObject_EndEdit() Implements IEditableObject.EndEdit
        ' An EndEdit without a binding-started edit does nothing, and AcceptChangesComplete is not
        ' called here; the parent hears of the change only where derived code calls it.
        If _bindingEdit Then
            _bindingEdit = False
            ApplyEdit()
        End If
    End Sub

    ''' <summary>
    ''' Used For Child Object
    ''' </summary>
    Protected Overridable Sub AcceptChangesComplete()
        ' Does nothing for an object with no parent.
        If Not (Parent Is Nothing) Then
            Parent.ApplyEditChild(Me)
        End If
    End Sub
#End Region

#Region " Delete Support "
    Private _isChild As Boolean

    Protected Friend ReadOnly Property IsChild() As Boolean
        Get
            Return _isChild
        End Get
    End Property

    Protected Sub MarkAsChild()
        _isChild = True
    End Sub


    Public Overridable Sub Delete()
        ' A child object can be removed only through DeleteChild, which is Friend and so limited
        ' to this assembly.
        If IsChild Then Throw New NotSupportedException(My.Resources.E00000001)
        MarkDeleted()
    End Sub

    Friend Sub DeleteChild()
        If Not IsChild Then Throw New NotSupportedException(My.Resources.E00000002)
        ' Clearing the flag makes a later CancelEdit or EndEdit from binding do nothing, so a
        ' deleted child is neither rolled back nor removed through RemoveChild.
        _bindingEdit = False
        MarkDeleted()
    End Sub
#End Region

#Region " Validation Rules "
    ''' <summary>
    ''' Not serialized; the property rebuilds it for this instance on first use, including after
    ''' deserialization.
    ''' </summary>
    <NonSerialized()> Private _validationEngine As ValidationEngine
    Protected ReadOnly Property ValidationEngine() As ValidationEngine
        Get
            If _validationEngine Is Nothing Then
                _validationEngine = New ValidationEngine(Me)
            End If
            Return _validationEngine
        End Get
    End Property

    ''' <summary>
    ''' Method Should Be Override For Chlid Object
    ''' </summary>
    Protected Overridable Sub AddBusinessRules()

    End Sub

    <Browsable(False)> _
    Public Overridable ReadOnly Property IsValid() As Boolean
        Get
            ' Reads through the property, so asking for validity creates the engine if needed.
            Return ValidationEngine.IsValid
        End Get
    End Property

    Public Overridable Sub Validate()
        ValidationEngine.Validate()
    End Sub

    Public Overridable Sub Validate(ByVal propertyName As String)
        ValidationEngine.Validate(propertyName)
    End Sub

    Private ReadOnly Property ErrorMessage() As String Implements IDataErrorInfo.Error
        Get
            If Not IsValid Then
                ' With the base IsValid, the field is already set here, because that property
                ' creates the engine.
                Return _validationEngine.RetrieveError()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Private ReadOnly Property IDataErrorInfo_Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
        Get
            ' Per-property errors come straight from the engine, whatever IsValid reports.
            Return ValidationEngine.RetrieveError(columnName)
        End Get
    End Property
#End Region

#Region " Serialization "

    Private Shared Function IsNonSerializedField(ByVal [Field] As Reflection.FieldInfo) As Boolean
        ' True when the field carries NonSerializedAttribute, as _NonSerializableHandlers, mParent
        ' and _validationEngine do.
        Return System.Attribute.IsDefined([Field], GetType(NonSerializedAttribute))
    End Function

    Private Function GetFieldName(ByVal [Field] As Reflection.FieldInfo) As String
        ' Qualifies the field with its declaring type, e.g. "BusinessBase!_isNew", so same-named
        ' fields at different levels of a class hierarchy stay distinct.
        Return [Field].DeclaringType.Name & "!" & [Field].Name
    End Function
#End Region

#Region " Generic Settings Serialization / Deserialization "

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        ' No schema is supplied; IXmlSerializable permits Nothing here.
        Return Nothing
    End Function

    Protected Overridable Sub ReadXml(ByVal reader As XmlReader)
        ' Code To Handle XML Element/Attribute Goes Here
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While
        ' Consumes the wrapping element, so the reader sits on the first flag element.
        reader.ReadStartElement()

        ' The flags must be read in the order WriteXml writes them, because ReadXMLElement returns
        ' Nothing for any other element name.
        _bindingEdit = Boolean.Parse(ReadXMLElement(reader, "_bindingEdit"))
        _isChild = Boolean.Parse(ReadXMLElement(reader, "_isChild"))
        _isDeleted = Boolean.Parse(ReadXMLElement(reader, "_isDeleted"))
        _isDirty = Boolean.Parse(ReadXMLElement(reader, "_isDirty"))
        _isNew = Boolean.Parse(ReadXMLElement(reader, "_isNew"))
    End Sub

    Private Sub ReadXml_1(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ' The private interface member forwards to the overridable method, so derived classes can
        ' extend reading.
        Me.ReadXml(reader)
    End Sub

    Protected Overridable Sub WriteXml(ByVal writer As XmlWriter)
        ' Code To Handle XML Element/Attribute Goes Here
        WriteXmlElement(writer, "_bindingEdit", _bindingEdit)
        WriteXmlElement(writer, "_isChild", _isChild)
        WriteXmlElement(writer, "_isDeleted", _isDeleted)
        WriteXmlElement(writer, "_isDirty", _isDirty)
        WriteXmlElement(writer, "_isNew", _isNew)
    End Sub

    Private Sub WriteXml_1(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        ' Forwards to the overridable method, so derived classes can add their own elements.
        Me.WriteXml(writer)
    End Sub

    Protected Sub WriteXmlElement(ByVal writer As XmlWriter, ByVal elementName As Object, ByVal value As Object)
        Try
            ' An empty string becomes Nothing, so the element is written empty and ReadXMLElement
            ' later returns Nothing instead of "".
            If Not value Is Nothing AndAlso value.GetType Is GetType(System.String) AndAlso _
            value.ToString.Length = 0 Then value = Nothing
            writer.WriteStartElement(elementName)
            ' WriteString escapes markup characters, and ReadXMLElement reverses that escaping.
            writer.WriteString(CStr(value))
            writer.WriteEndElement()
        Catch ex As Exception
            ' Rethrows unchanged; the Try block adds no handling.
            Throw
        End Try
    End Sub

    Protected Function ReadXMLElement(ByVal reader As XmlReader, ByVal elementName As Object) As String
        ' Only whitespace is skipped; the loop ends at the first other node, whether or not it
        ' matches.
        While True
            If reader.NodeType = XmlNodeType.Whitespace Then
                reader.Skip()
            ElseIf reader.LocalName = elementName Then
                ' ReadInnerXml also moves the reader past this element, ready for the next read.
                Dim retVal As String = reader.ReadInnerXml
                ' &amp; is replaced last so escaped text is not decoded twice. For example, "a
                ' &amp;lt; b" becomes "a &lt; b", not "a < b".
                retVal = retVal.Replace("&gt;", ">").Replace("&lt;", "<").Replace("&amp;", "&")
                ' Empty content, as written for an empty string or Nothing, comes back as Nothing.
                Return IIf(retVal.Length = 0, Nothing, retVal)
            Else
                Return Nothing
            End If
        End While
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Method For Cloning
    ''' </summary>
    ''' <param name="obj"></param>
    Protected Overridable Sub Clone(ByVal obj As BusinessBase)
        ' Copies only the five status flags from obj into this instance; sequence, collection,
        ' parent and handlers stay as they are.
        With obj
            _bindingEdit = ._bindingEdit
            _isChild = ._isChild
            _isDeleted = ._isDeleted
            _isDirty = ._isDirty
            _isNew = ._isNew
        End With
    End Sub

End Class
