Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel
Imports System.Reflection.MethodBase


<Serializable()> _
Partial Public MustInherit Class BusinessBase
Inherits ZALVALIX.MAGIC.Common.BaseClass
Implements System.ComponentModel.INotifyPropertyChanged
Implements System.ComponentModel.IDataErrorInfo
Implements System.ComponentModel.IEditableObject
Implements System.Xml.Serialization.IXmlSerializable

#Region " Fields "

''' <summary>
''' Both start True, so a freshly created object counts as new and unsaved until MarkOld is
''' called.
''' </summary>
Private _isNew As Boolean = True
Private _isDirty As Boolean = True

#End Region ' Fields

#Region " Constructors "

Protected Sub New()
 ' prevent direct creation
End Sub

#End Region

#Region " Public member methods "

Private _sequence As Integer
Public ReadOnly Property Sequence() As Integer
  Get
    Return Me._sequence
  End Get
End Property

Public Sub setSequence(ByVal seq As Integer)
  Me._sequence = seq
End Sub

Public Sub EnableValidationEngine()
Me.ValidationEngine.EnableValidationEngine = True
End Sub

Public Sub DisableValidationEngine()
Me.ValidationEngine.EnableValidationEngine = False
End Sub

Private _myCollection As Object
''' <summary>
''' Gets the business objects collection.
''' </summary>
Public ReadOnly Property MyCollection() As Object
 Get
Return _myCollection
 End Get
End Property

''' <summary>
''' Initializes the objects collection.
''' </summary>
''' <param name="myCollection"></param>
''' <remarks>This is only available to internal objects.</remarks>
Friend Sub SetCollection(ByVal myCollection As Object)
 _myCollection = myCollection
End Sub

#End Region ' Public member methods

#Region " INotifyPropertyChanged(ish) Implementation "

Public Shadows Custom Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

 AddHandler(ByVal value As System.ComponentModel.PropertyChangedEventHandler)
' Handlers are filed by whether the method is public and either static or declared on a
' serializable type. RemoveHandler applies the same test, so a handler is removed from the
' list it was added to.
If value.Method.IsPublic AndAlso _
  (value.Method.DeclaringType.IsSerializable OrElse value.Method.IsStatic) Then

  _SerializableHandlers = CType( _
	System.Delegate.Combine(_SerializableHandlers, value), _
	PropertyChangedEventHandler)

Else

  _NonSerializableHandlers = CType( _
	System.Delegate.Combine(_NonSerializableHandlers, value), _
	PropertyChangedEventHandler)

End If
 End AddHandler

 RemoveHandler(ByVal value As System.ComponentModel.PropertyChangedEventHandler)
If value.Method.IsPublic AndAlso _
  (value.Method.DeclaringType.IsSerializable OrElse value.Method.IsStatic) Then

  _SerializableHandlers = CType( _
	System.Delegate.Remove(_SerializableHandlers, value), _
	PropertyChangedEventHandler)

Else

  _NonSerializableHandlers = CType( _
	System.Delegate.Remove(_NonSerializableHandlers, value), _
	PropertyChangedEventHandler)
End If
 End RemoveHandler

 RaiseEvent(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
' Handlers in the non-serializable list are called before the others.
If Not (_NonSerializableHandlers Is Nothing) Then
  _NonSerializableHandlers.Invoke(sender, e)
End If

If Not (_SerializableHandlers Is Nothing) Then
  _SerializableHandlers.Invoke(sender, e)
End If
 End RaiseEvent

End Event


''' <summary>
''' Raises the PropertyChanged event
''' </summary>
''' <param name="propertyName"></param>
''' <remarks>You can override this to check the property name</remarks>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)

 ' When this is called directly, listeners run before the property is revalidated, so they
 ' see the previous error state.
 RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
 Me.ValidationEngine.Validate(propertyName)
 _isDirty = True

End Sub

#End Region ' INotifyPropertyChanged(ish) Implementation

#Region " Initialize "

''' <summary>
''' Does nothing. Override if needed.
''' </summary>
Protected Overridable Sub Initialize()

End Sub

#End Region ' Initialize

#Region " IsNew "

<System.ComponentModel.Browsable(False)> _
Public ReadOnly Property IsNew() As Boolean
 Get
Return _isNew
 End Get
End Property

#End Region ' IsNew

#Region " IsDeleted "

<System.ComponentModel.Browsable(False)> _
Public ReadOnly Property IsDeleted() As Boolean
 Get
Return _isDeleted
 End Get
End Property

#End Region ' IsDeleted

#Region " IsDirty "

<System.ComponentModel.Browsable(False)> _
Public Overridable ReadOnly Property IsDirty() As Boolean
 Get
Return _isDirty
 End Get
End Property

''' <summary>
''' Marks the object as a new object, which must be inserted
''' when <see cref="ObjectBase.Update">Updating</see>
''' </summary>
Protected Overridable Sub MarkNew()

 ' Clears the deleted flag as well, so a deleted object marked new is treated as a fresh
 ' insert.
 _isNew = True
 _isDeleted = False
 MarkDirty()

End Sub

''' <summary>
''' Marks the item as old/existing instance
''' </summary>
Protected Overridable Sub MarkOld()

 ' Leaves the deleted flag unchanged.
 _isNew = False
 MarkClean()


End Sub

''' <summary>
''' Marks the item as deleted
''' </summary>
Protected Sub MarkDeleted()

 _isDeleted = True
 MarkDirty()

End Sub

''' <summary>The property value has been changed.</summary>
''' <remarks>The item must be saved when updating</remarks>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Protected Sub MarkDirty()

 _isDirty = True

End Sub

''' <summary>
''' Gets called by ALL wrapped properties that do not
''' assume that the backing field is updated already.
''' </summary>
Protected Overloads Sub PropertyHasChanged()

 ' Must be called straight from a property setter. Frame 1 is that setter, and "set_" is cut
 ' off, so set_Amount gives Amount. A caller name under four characters throws.
 Dim trace As _
   New System.Diagnostics.StackTrace()

 ' get calling method name (without the leading 'set_')
 Dim propertyName As String = trace.GetFrame(1).GetMethod.Name.Substring(4)

 PropertyHasChanged(propertyName)

End Sub

''' <summary>
''' Has the property value has been changed and does not assume that the backing field is updated already.
''' </summary>
''' <param name="propertyName">Name of the property to change.</param>
Protected Overridable Overloads Sub PropertyHasChanged(ByVal propertyName As String)

 ' Validation runs before listeners are notified, so a bound screen reading IDataErrorInfo in
 ' its handler sees the new errors.
 Me.ValidationEngine.Validate(propertyName)

 MarkDirty()

 OnPropertyChanged(propertyName)

End Sub

''' <summary>Force MarkClean</summary>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Protected Sub MarkClean()

 _isDirty = False

End Sub

''' <summary>
''' If the object is dirty and valid
''' </summary>
<System.ComponentModel.Browsable(False)> _
Public Overridable ReadOnly Property IsSavable() As Boolean
 Get
' Uses the recorded errors; no rule is rerun here.
Return Me.IsDirty AndAlso Me.IsValid
 End Get
End Property

#End Region ' IsDirty

#Region " IParent implementation "

Private mParent As IParent

<EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
Protected ReadOnly Property Parent() As IParent
 Get
Return mParent
 End Get

End Property

Friend Sub SetParent(ByVal parent As IParent)
 mParent = parent
End Sub

#End Region ' IParent implementation

#Region " IEditableObject implementation "

Private Sub IEditableObject_BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
 ' Data binding can call BeginEdit more than once for one edit; the flag makes only the first
 ' call take effect.
 If Not _bindingEdit Then
_bindingEdit = True
BeginEdit()
 End If
End Sub

Private Sub IEditableObject_CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
 If _bindingEdit Then
_bindingEdit = False
CancelEdit()
' Cancelling the edit of a new child removes it from its parent, which drops a row that
' was added through binding and then abandoned.
If Me.IsNew AndAlso _
  Not (Me.Parent Is Nothing) Then
  Me.Parent.RemoveChild(Me)
End If
 End If
End Sub

Private Sub IEditableObject_EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
 ' EndEdit without a matching BeginEdit is ignored.
 If _bindingEdit Then
_bindingEdit = False
ApplyEdit()
 End If
End Sub

Protected Overridable Sub AcceptChangesComplete()
 ' When no parent is set this does nothing.
 If Not Me.Parent Is Nothing Then
Me.Parent.ApplyEditChild(Me)
 End If
End Sub

#End Region ' IEditableObject implementation

#Region " IsChild "

Protected Dim _isChild As Boolean

Protected Friend ReadOnly Property IsChild() As Boolean
 Get
Return _isChild
 End Get
End Property

Protected Sub MarkAsChild()
 ' turn object into child
 _isChild = True
End Sub

#End Region ' IsChild

#Region " Delete "

Public _
 Overridable Sub Delete()
 ' check if object is child
 If Me.IsChild() Then
' A child object must be deleted through DeleteChild, not directly.
Throw New System.NotSupportedException(My.Resources.E00000001)
 End If

 MarkDeleted()

End Sub

Friend Sub DeleteChild()
 If Not Me.IsChild() Then
Throw New System.NotSupportedException(My.Resources.E00000002)
 End If

 ' Clearing the flag makes a later CancelEdit or EndEdit from binding do nothing for this
 ' object.
 _bindingEdit = False
 MarkDeleted()

End Sub

#End Region ' Delete

#Region " Validation/Rules Engine "

''' <summary>
''' <see cref="ValidationEngine">ValidationEngine</see> determines all business rules violation in a business object.
''' The only way for business rules violation is within the object.
''' Which means validation rules are only to apply within one object.
''' This ensures that business rules will not conflict among each other.
''' </summary>
Protected ReadOnly Property ValidationEngine() As ValidationEngine
 Get
' Created on first use, with this object as the target passed to every rule.
If _validationEngine Is Nothing Then
  _validationEngine = New ValidationEngine(Me)
End If

Return _validationEngine

 End Get
End Property

Private _validationEngine As ValidationEngine

''' <summary>
''' Adds business rules to <see cref="ValidationEngine">ValidationEngine</see>.
''' </summary>
Protected Overridable Sub AddBusinessRules()


End Sub

  ''' <summary>
  ''' Determines whether the this Business Base Instance is Valid.
  ''' </summary>
  ''' <value>
  ''' 	<c>true</c> if valid; otherwise, <c>false</c>.
  ''' </value>
  <Browsable(False)> _
  Public Overridable ReadOnly Property IsValid() As Boolean
      Get
          Return ValidationEngine.IsValid
      End Get
  End Property

  ''' <summary>
  ''' Checks the rules of Validation Engine for all property.
  ''' </summary>
  Public Overridable Sub Validate()

      ValidationEngine.Validate()

  End Sub

  ''' <summary>
  ''' Checks the rules of Validation Engine for a property.
  ''' </summary>
  Public Overridable Sub Validate(ByVal propertyName As String)

      ValidationEngine.Validate(propertyName)

  End Sub

#End Region ' Validation

#Region " IDataErrorInfo Implementation "

''' <seealso cref="ValidationEngine.RetrieveError()">ValidationEngine.RetrieveError</seealso>
Private ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.Error
 Get
' An empty string tells bound controls there is no error.
If Me.IsValid Then
  Return String.Empty
Else
  Return _validationEngine.RetrieveError()
End If
 End Get
End Property

Private ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
 Get
' Returns an empty string for a column with no failing rule.
Return Me.ValidationEngine.RetrieveError(columnName)
 End Get
End Property

#End Region ' IDataErrorInfo Implementation

#Region " Shared methods "

' Shared methods
Private Shared Function IsNonSerializedField(ByVal field As System.Reflection.FieldInfo) As Boolean
 Return System.Attribute.IsDefined(field, GetType(NonSerializedAttribute))

End Function

Private Function GetFieldName(ByVal field As System.Reflection.FieldInfo) As String
 ' Prefixing the declaring type keeps same-named fields in a base and a derived class apart,
 ' for example BusinessBase!_isNew.
 Return field.DeclaringType.Name & "!" & field.Name

End Function

#End Region ' Shared methods

#Region " IXmlSerializable Implementations "

''' <summary>
''' Creates a <paramref name="XmlSchema"/> to describe the output of <seealso cref="WriteXml"/>. The returned <paramref name="XmlSchema"/> specifies the XML representation that results from serializing the object using the <see cref="WriteXml"/> method, and that is expected by the <see cref="ReadXml"/> method during deserialization.
''' </summary>
''' <returns>Always <c>Nothing</c>.</returns>
Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
 Return Nothing
End Function

''' <summary>
''' Generates an object from its XML representation.
''' </summary>
''' <param name="reader">The <paramref name="XmlReader"/> stream from which the object is deserialized.</param>
Protected Overridable Sub ReadXml(ByVal reader As System.Xml.XmlReader)

  ' Leading whitespace is skipped before ReadStartElement consumes the object's wrapping
  ' element.
  Do While reader.NodeType = Xml.XmlNodeType.Whitespace
    reader.Skip()
  Loop

  reader.ReadStartElement()

  ' Elements must come in the order WriteXml writes them. A missing or empty one makes
  ' ReadXMLElement return Nothing, and Boolean.Parse then throws.
  _bindingEdit = Boolean.Parse(ReadXMLElement(reader, "_bindingEdit"))

  _isChild = Boolean.Parse(ReadXMLElement(reader, "_isChild"))

  _isDeleted = Boolean.Parse(ReadXMLElement(reader, "_isDeleted"))

  _isDirty = Boolean.Parse(ReadXMLElement(reader, "_isDirty"))

  _isNew = Boolean.Parse(ReadXMLElement(reader, "_isNew"))

End Sub

''' <summary>
''' Generates an object from its XML representation.
''' </summary>
''' <param name="reader">The <paramref name="XmlReader"/> stream from which the object is deserialized.</param>
Private Sub ReadXml1(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

 Me.ReadXml(reader)

End Sub

''' <summary>
''' Converts an object into its XML representation.
''' </summary>
''' <param name="writer">The XmlWriter stream to which the object is serialized.</param>
Protected Overridable Sub WriteXml(ByVal writer As System.Xml.XmlWriter)

 ' Booleans are written as True or False, which Boolean.Parse reads back in ReadXml.
 WriteXmlElement(writer, "_bindingEdit", _bindingEdit)

 WriteXmlElement(writer, "_isChild", _isChild)

 WriteXmlElement(writer, "_isDeleted", _isDeleted)

 WriteXmlElement(writer, "_isDirty", _isDirty)

 WriteXmlElement(writer, "_isNew", _isNew)


End Sub

''' <summary>
''' Converts an object into its XML representation.
''' </summary>
''' <param name="writer">The XmlWriter stream to which the object is serialized.</param>
Private Sub WriteXml1(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

 Me.WriteXml(writer)

End Sub

''' <summary>
''' Write a element to XML.
''' </summary>
''' <param name="writer">The XmlWriter stream to which the element is written.</param>
''' <param name="elementName">XML element name.</param>
''' <param name="value">Value of the XML element.</param>
Protected Sub WriteXmlElement(ByVal writer As System.Xml.XmlWriter, _
  ByVal elementName As Object, _
  ByVal value As Object)
 Try
' An empty string is written as an empty element, which ReadXMLElement reads back as
' Nothing.
If Not value Is Nothing AndAlso value.GetType Is GetType(String) AndAlso value.ToString.Length = 0 Then
  value = Nothing
End If

writer.WriteStartElement(elementName)
writer.WriteString(value)
writer.WriteEndElement()
 Catch ex As Exception

Throw

 End Try


End Sub

''' <summary>
''' Read a element from XML.
''' </summary>
''' <param name="reader">The <paramref name="XmlReader"/> stream from which the object is deserialized.</param>
''' <param name="elementName">XML element name.</param>
''' <returns>Value of the XML element.</returns>
Protected Function ReadXMLElement(ByVal reader As System.Xml.XmlReader, _
ByVal elementName As Object) As String

Do While reader.NodeType = Xml.XmlNodeType.Whitespace
	reader.Skip()
Loop

' When the current element has another name, nothing is consumed and Nothing is returned.
If reader.LocalName = elementName Then

	Dim itemValue As String = reader.ReadInnerXml()

	' &amp; is replaced last, so text written as &amp;lt; comes back as &lt; rather than
	' <.
	itemValue = itemValue.Replace("&gt;", ">").Replace("&lt;", "<").Replace("&amp;", "&")

	Return IIf(itemValue.Length = 0, Nothing, itemValue)

End If


Return Nothing
End Function

#End Region ' IXmlSerializable Implementations

#Region " Clone "

''' <summary>
''' Assign the source object's field's value to this object's field.
''' </summary>
''' <param name="obj">Souce object.</param>
Protected Overridable Sub Clone(ByVal obj As BusinessBase)

' Copies only the state flags; validation rules, errors, parent, collection and sequence
' are left as they are.
_bindingEdit = obj._bindingEdit

_isChild = obj._isChild

_isDeleted = obj._isDeleted

_isDirty = obj._isDirty

_isNew = obj._isNew

End Sub

#End Region ' Clone

End Class
