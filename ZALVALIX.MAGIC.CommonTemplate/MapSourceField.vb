' Defines one source field of a mapping, with a name, value and sequence number, each held in
' three copies: the current value, a snapshot taken by BeginEdit and restored by CancelEdit, and a
' copy set by ApplyEdit. These nine values are what ReadXml, WriteXml and Clone carry, while
' CopyTo also moves the audit fields. MapSourceFieldCollection looks items up by name and updates
' or removes the first match. It also wraps its items in a MapSourceFieldCollection element whose
' children each hold one field's XML.
Imports ZALVALIX.MAGIC.Common
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

<Serializable()> _
Public Class MapSourceField
    Inherits BusinessBase


    ''' <summary>
    ''' Each edited value has three slots: cur is what the properties return, old is the BeginEdit
    ''' snapshot that CancelEdit restores, and ori is set only by ApplyEdit.
    ''' </summary>
    Private _curSequenceNumber As Integer?
    Private _oldSequenceNumber As Integer?
    Private _oriSequenceNumber As Integer?

    Private _curSourceFieldName As String
    Private _oldSourceFieldName As String
    Private _oriSourceFieldName As String

    Private _curSourceFieldValue As String
    Private _oldSourceFieldValue As String
    Private _oriSourceFieldValue As String

    ''' <summary>
    ''' Audit fields have no setters; the code here fills them only through CopyTo, and they are not
    ''' part of the XML or of Clone.
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As Date
    Private _curModifiedBy As String
    Private _curModifiedDate As Date
    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date


    Public Sub New()
        Initialize()
    End Sub


    ''' <summary>
    ''' Raises a change only on a real change: 3 to 3 and Nothing to Nothing are ignored, while 3 to
    ''' 4, 3 to Nothing and Nothing to 3 assign and notify.
    ''' </summary>
    Public Property SequenceNumber() As Integer?
        Get
            Return _curSequenceNumber
        End Get
        Set(ByVal value As Integer?)
            If _curSequenceNumber.HasValue And value.HasValue Then
                If _curSequenceNumber.Value = value.Value Then Exit Property
                _curSequenceNumber = value
                OnPropertyChanged("SequenceNumber")
            ElseIf Not _curSequenceNumber.HasValue And Not value.HasValue Then
                Exit Property
            Else
                _curSequenceNumber = value
                OnPropertyChanged("SequenceNumber")
            End If
        End Set
    End Property

    Public Property SourceFieldName() As String
        Get
            Return _curSourceFieldName
        End Get
        Set(ByVal value As String)
            ' Trimming comes before the comparison, so "  Code " over "Code" counts as no change
            ' and raises no event; VB string equality treats Nothing and "" as equal, so setting
            ' "" over Nothing leaves the field Nothing without notifying.
            If value IsNot Nothing Then value = value.Trim()
            If _curSourceFieldName = value Then Exit Property
            _curSourceFieldName = value
            OnPropertyChanged("SourceFieldName")
        End Set
    End Property

    Public Property SourceFieldValue() As String
        Get
            Return _curSourceFieldValue
        End Get
        Set(ByVal value As String)
            ' Unlike SourceFieldName this value is not trimmed, but the same Nothing-equals-empty
            ' comparison applies.
            If _curSourceFieldValue = value Then Exit Property
            _curSourceFieldValue = value
            OnPropertyChanged("SourceFieldValue")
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


    ''' <summary>
    ''' Copies current values into the ori slots and leaves old untouched, so a later CancelEdit
    ''' still returns to the BeginEdit snapshot rather than to the applied state.
    ''' </summary>
    Public Overrides Sub ApplyEdit()

        _oriSequenceNumber = _curSequenceNumber

        _oriSourceFieldName = _curSourceFieldName
        _oriSourceFieldValue = _curSourceFieldValue

    End Sub

    ''' <summary>
    ''' Calling BeginEdit again overwrites the earlier snapshot, so CancelEdit only reaches back to
    ''' the latest one.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldSequenceNumber = _curSequenceNumber

        _oldSourceFieldName = _curSourceFieldName
        _oldSourceFieldValue = _curSourceFieldValue

    End Sub

    ''' <summary>
    ''' Assigns the fields directly, so unlike the property setters it raises no change events.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curSequenceNumber = _oldSequenceNumber

        _curSourceFieldName = _oldSourceFieldName
        _curSourceFieldValue = _oldSourceFieldValue

    End Sub

    ''' <summary>
    ''' The base part is read first, then nine elements in the exact order WriteXml writes them.
    ''' ReadEndElement then consumes the wrapper, so the collection loop sees the next sibling.
    ''' Errors are shown and then passed on to the caller.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)

        Try

            MyBase.ReadXml(reader)

            _curSequenceNumber = ReadXMLElement(reader, "_curSequenceNumber")
            _oldSequenceNumber = ReadXMLElement(reader, "_oldSequenceNumber")
            _oriSequenceNumber = ReadXMLElement(reader, "_oriSequenceNumber")

            _curSourceFieldName = ReadXMLElement(reader, "_curSourceFieldName")
            _oldSourceFieldName = ReadXMLElement(reader, "_oldSourceFieldName")
            _oriSourceFieldName = ReadXMLElement(reader, "_oriSourceFieldName")

            _curSourceFieldValue = ReadXMLElement(reader, "_curSourceFieldValue")
            _oldSourceFieldValue = ReadXMLElement(reader, "_oldSourceFieldValue")
            _oriSourceFieldValue = ReadXMLElement(reader, "_oriSourceFieldValue")

            reader.ReadEndElement()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Element names and order here are the contract ReadXml reads back, so a new field needs the
    ''' same position in both, and a matching line in Clone and CopyTo.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)

        MyBase.WriteXml(writer)

        WriteXMLElement(writer, "_curSequenceNumber", _curSequenceNumber)
        WriteXMLElement(writer, "_oldSequenceNumber", _oldSequenceNumber)
        WriteXMLElement(writer, "_oriSequenceNumber", _oriSequenceNumber)

        WriteXMLElement(writer, "_curSourceFieldName", _curSourceFieldName)
        WriteXMLElement(writer, "_oldSourceFieldName", _oldSourceFieldName)
        WriteXMLElement(writer, "_oriSourceFieldName", _oriSourceFieldName)

        WriteXMLElement(writer, "_curSourceFieldValue", _curSourceFieldValue)
        WriteXMLElement(writer, "_oldSourceFieldValue", _oldSourceFieldValue)
        WriteXMLElement(writer, "_oriSourceFieldValue", _oriSourceFieldValue)

    End Sub

    ''' <summary>
    ''' Only a root object can be saved. FileMode.Create replaces any existing file, and the stream
    ''' is closed even when serializing fails.
    ''' </summary>
    Public Overloads Sub SaveToFile(ByVal filename As String)
        Dim writer As System.IO.FileStream

        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(MapSourceField))

        writer = System.IO.File.Open(filename, System.IO.FileMode.Create)
        Try
            serializer.Serialize(writer, Me)
        Finally
            writer.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Reads a fresh instance from the file, then copies it into this object through Clone so that
    ''' existing references see the loaded values, and validates afterwards; FileMode.Open fails if
    ''' the file does not exist.
    ''' </summary>
    Public Overloads Sub LoadFromFile(ByVal filename As String)
        Dim reader As System.IO.FileStream

        Dim objInstance As MapSourceField

        If Me.IsChild Then
            Throw New Exception("Unable to load child object")
        End If

        '' Load root, populate current root
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(MapSourceField))

        reader = System.IO.File.Open(filename, System.IO.FileMode.Open)
        Try
            objInstance = serializer.Deserialize(reader)
        Finally
            reader.Close()
        End Try

        Clone(objInstance)
        Me.Validate()
    End Sub


    ''' <summary>
    ''' Copies base state first, then the nine cur, old and ori fields; the audit fields keep their
    ''' existing values.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        MyBase.Clone(obj)

        Dim objfile As MapSourceField = CType(obj, MapSourceField)

        _curSequenceNumber = objfile._curSequenceNumber
        _oldSequenceNumber = objfile._oldSequenceNumber
        _oriSequenceNumber = objfile._oriSequenceNumber

        _curSourceFieldName = objfile._curSourceFieldName
        _oldSourceFieldName = objfile._oldSourceFieldName
        _oriSourceFieldName = objfile._oriSourceFieldName

        _curSourceFieldValue = objfile._curSourceFieldValue
        _oldSourceFieldValue = objfile._oldSourceFieldValue
        _oriSourceFieldValue = objfile._oriSourceFieldValue

    End Sub

    ''' <summary>
    ''' Writes into the fields of the passed object instead of replacing it, so the argument must
    ''' not be Nothing. All fifteen fields are copied, audit fields included, without change events
    ''' and without base-class state.
    ''' </summary>
    Public Sub CopyTo(ByRef dupSourceField As MapSourceField)

        dupSourceField._curSequenceNumber = _curSequenceNumber
        dupSourceField._oldSequenceNumber = _oldSequenceNumber
        dupSourceField._oriSequenceNumber = _oriSequenceNumber

        dupSourceField._curSourceFieldName = _curSourceFieldName
        dupSourceField._oldSourceFieldName = _oldSourceFieldName
        dupSourceField._oriSourceFieldName = _oriSourceFieldName

        dupSourceField._curSourceFieldValue = _curSourceFieldValue
        dupSourceField._oldSourceFieldValue = _oldSourceFieldValue
        dupSourceField._oriSourceFieldValue = _oriSourceFieldValue

        dupSourceField._curCreatedBy = _curCreatedBy
        dupSourceField._curCreatedDate = _curCreatedDate
        dupSourceField._curModifiedBy = _curModifiedBy
        dupSourceField._curModifiedDate = _curModifiedDate
        dupSourceField._oriModifiedBy = _oriModifiedBy
        dupSourceField._oriModifiedDate = _oriModifiedDate

    End Sub

End Class

Public Class MapSourceFieldCollection
    Inherits BusinessBaseCollection(Of MapSourceField)
    Implements IXmlSerializable

    ''' <summary>
    ''' Matches by SourceFieldName only, using VB string equality, so a Nothing name matches an
    ''' empty one.
    ''' </summary>
    Public Function IsFound(ByVal objMapSrcFld As MapSourceField) As Boolean

        Return IsFound(objMapSrcFld.SourceFieldName)

    End Function

    Public Function IsFound(ByVal objMapSrcFldName As String) As Boolean

        Dim objsrcFld As MapSourceField

        For Each objsrcFld In Me.Items

            If objMapSrcFldName = objsrcFld.SourceFieldName Then
                Return True
            End If

        Next

        Return False
    End Function

    ''' <summary>
    ''' Only the first item with a matching name is updated, and through the property, so it
    ''' notifies on a real change; with no match nothing changes. Debug.Print runs only in debug
    ''' builds.
    ''' </summary>
    Public Sub UpdateSourceValue(ByVal objMapSrcField As MapSourceField)

        Dim idx As Integer

        For idx = 0 To Me.Items.Count - 1
            Debug.Print(Me(idx).SourceFieldName)

            If objMapSrcField.SourceFieldName = Me(idx).SourceFieldName Then
                Me(idx).SourceFieldValue = objMapSrcField.SourceFieldValue
                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' Removes the first item whose name matches, which need not be the object passed in.
    ''' FoundIndex counts up during the scan, so it equals that item's position when the loop exits.
    ''' With no matching name it returns False and removes nothing.
    ''' </summary>
    Public Overloads Function Remove(ByVal objMapSrcFld As MapSourceField) As Boolean
        Dim IsFound As Boolean = False
        Dim FoundIndex As Integer = 0

        For Each objMapSourceField As MapSourceField In Me.Items
            If objMapSrcFld.SourceFieldName = objMapSourceField.SourceFieldName Then
                IsFound = True
                Exit For
            End If
            FoundIndex = FoundIndex + 1
        Next

        If IsFound Then
            Me.Items.RemoveAt(FoundIndex)
        End If

        Return IsFound
    End Function


    Private _bndListView As BindingListView(Of MapSourceField)

    Public Sub New()
        _bndListView = New BindingListView(Of MapSourceField)(Me)
    End Sub

    Public ReadOnly Property DefaultView() As BindingListView(Of MapSourceField)
        Get
            Return _bndListView
        End Get
    End Property

#Region " IXmlSerializable "

    Friend Function GetSchema() As XmlSchema
        Return Nothing
    End Function
    Private Function GetSchema1() As XmlSchema Implements IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    Friend Sub ReadXml(ByVal reader As XmlReader)
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("MapSourceFieldCollection")
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While
        ' Each MapSourceField.ReadXml ends with ReadEndElement, leaving the reader on the next
        ' sibling, so this loop stops once it reaches the wrapper's closing tag.
        Do While (reader.LocalName = "MapSourceField")
            Dim objItem As New MapSourceField
            CType(objItem, IXmlSerializable).ReadXml(reader)
            Me.Add(objItem)
            While reader.NodeType = XmlNodeType.Whitespace
                reader.Skip()
            End While
        Loop
        ' With zero items, WriteXml emits a self-closing wrapper that ReadStartElement consumes
        ' whole, so there is no end tag left to read.
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub
    Private Sub ReadXML1(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub

    ''' <summary>
    ''' Writes a MapSourceField element around each item and lets the item fill it, matching the
    ''' element names ReadXml looks for.
    ''' </summary>
    Friend Sub WriteXml(ByVal writer As XmlWriter)
        writer.WriteStartElement("MapSourceFieldCollection")
        For Each objItem As MapSourceField In Me
            writer.WriteStartElement("MapSourceField")
            CType(objItem, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub
    Private Sub WriteXML1(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

#End Region


End Class
