' Models an Excel worksheet entry with a readable name and a worksheet name, plus a list of such
' entries that reads and writes itself as XML. Each name is kept in three copies: the current
' value, a snapshot taken by BeginEdit and restored by CancelEdit, and an original copy set by
' ApplyEdit. All three copies are serialized and cloned together. Loading a root object
' deserializes a fresh instance, copies its state into this one through Clone, and then calls
' Validate.
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.Common
Imports System.Linq
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms

<Serializable()> _
Public Class ExcelWorksheet
    Inherits BusinessBase

#Region " Field "
    ''' <summary>
    ''' These hold the current value, the BeginEdit snapshot and the ApplyEdit copy of the readable
    ''' name; only the current value has a property.
    ''' </summary>
    Private _curReadableWorksheetName As String
    Private _oldReadableWorksheetName As String
    Private _oriReadableWorksheetName As String

    Private _curWorksheetName As String
    Private _oldWorksheetName As String
    Private _oriWorksheetName As String


    Private _curCreatedBy As String
    Private _curCreatedDate As DateTime
    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime

    Private _oriModifiedBy As String
    Private _oriModifiedDate As Date
#End Region

#Region " Constructor "
    Public Sub New()
        Initialize()
    End Sub
#End Region

#Region " Property "
    Public Property ReadableWorksheetName() As String
        Get
            Return _curReadableWorksheetName
        End Get
        Set(ByVal value As String)
            ' The value is trimmed before the compare, so " Sheet1 " against "Sheet1" is no
            ' change. VB string <> treats Nothing and "" as equal, so setting "" while the field
            ' is Nothing raises no event.
            If value IsNot Nothing Then value = value.Trim()
            If _curReadableWorksheetName <> value Then
                _curReadableWorksheetName = value
                OnPropertyChanged("ReadableWorksheetName")
            End If
        End Set
    End Property

    Public Property WorksheetName() As String
        Get
            Return _curWorksheetName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then value = value.Trim()
            If _curWorksheetName <> value Then
                _curWorksheetName = value
                OnPropertyChanged("WorksheetName")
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
    ''' Commits by copying the current names into the original fields; the BeginEdit snapshot is
    ''' left untouched.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriReadableWorksheetName = _curReadableWorksheetName
        _oriWorksheetName = _curWorksheetName
    End Sub

    ''' <summary>
    ''' Example: BeginEdit at "Sheet1", then the name is set to "Data", then CancelEdit brings back
    ''' "Sheet1".
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldReadableWorksheetName = _curReadableWorksheetName
        _oldWorksheetName = _curWorksheetName
    End Sub

    ''' <summary>
    ''' Restores through direct field writes, so no property-change notification is raised for the
    ''' reverted values.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curReadableWorksheetName = _oldReadableWorksheetName
        _curWorksheetName = _oldWorksheetName
    End Sub

    ''' <summary>
    ''' Fields are read after the base state, in the same order WriteXml writes them. The final
    ''' ReadEndElement consumes the element that wraps this item, so changing the order on either
    ''' side breaks loading.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)

        Try
            MyBase.ReadXml(reader)
            _curReadableWorksheetName = MyBase.ReadXMLElement(reader, "_curReadableWorksheetName")
            _oldReadableWorksheetName = MyBase.ReadXMLElement(reader, "_oldReadableWorksheetName")
            _oriReadableWorksheetName = MyBase.ReadXMLElement(reader, "_oriReadableWorksheetName")
            _curWorksheetName = MyBase.ReadXMLElement(reader, "_curWorksheetName")
            _oldWorksheetName = MyBase.ReadXMLElement(reader, "_oldWorksheetName")
            _oriWorksheetName = MyBase.ReadXMLElement(reader, "_oriWorksheetName")
            reader.ReadEndElement()

        Catch ex As Exception
            ' Errors are shown in a message box and then rethrown to the caller.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the element content; the enclosing element comes from the caller, such as
    ''' ExcelWorksheetCollection.WriteXml.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)
        MyBase.WriteXml(writer)
        MyBase.WriteXmlElement(writer, "_curReadableWorksheetName", _curReadableWorksheetName)
        MyBase.WriteXmlElement(writer, "_oldReadableWorksheetName", _oldReadableWorksheetName)
        MyBase.WriteXmlElement(writer, "_oriReadableWorksheetName", _oriReadableWorksheetName)
        MyBase.WriteXmlElement(writer, "_curWorksheetName", _curWorksheetName)
        MyBase.WriteXmlElement(writer, "_oldWorksheetName", _oldWorksheetName)
        MyBase.WriteXmlElement(writer, "_oriWorksheetName", _oriWorksheetName)
    End Sub

#End Region

#Region " IO Operations "
    ''' <summary>
    ''' FileMode.Create replaces an existing file, and the stream is closed even when serialization
    ''' throws.
    ''' </summary>
    Public Overloads Sub SaveToFile(ByVal filename As String)
        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        Else
            Dim s As XmlSerializer = New XmlSerializer(GetType(ExcelWorksheet))
            Dim fs As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create)
            Try
                s.Serialize(fs, Me)
            Finally
                fs.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' State arrives through a separate instance copied in by Clone, so references to this object
    ''' stay valid. If deserialization throws, the stream is closed and nothing is copied.
    ''' </summary>
    Public Overloads Sub LoadFromFile(ByVal filename As String)
        If Me.IsChild Then
            Throw New Exception("Unable to load child object")
        Else
            Dim s As XmlSerializer = New XmlSerializer(GetType(ExcelWorksheet))
            Dim fs As IO.FileStream = IO.File.Open(filename, IO.FileMode.Open)
            Dim obj As ExcelWorksheet
            Try
                obj = CType(s.Deserialize(fs), ExcelWorksheet)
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
    ''' Base state is copied first, then all three copies of each name, so the edit snapshot and
    ''' original travel with the object.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        MyBase.Clone(obj)
        With CType(obj, ExcelWorksheet)
            Me._curReadableWorksheetName = ._curReadableWorksheetName
            Me._oldReadableWorksheetName = ._oldReadableWorksheetName
            Me._oriReadableWorksheetName = ._oriReadableWorksheetName

            Me._curWorksheetName = ._curWorksheetName
            Me._oldWorksheetName = ._oldWorksheetName
            Me._oriWorksheetName = ._oriWorksheetName
        End With
    End Sub
#End Region
End Class

Public Class ExcelWorksheetCollection
    Inherits BindingList(Of ExcelWorksheet)
    Implements IXmlSerializable

    Dim _bndListView As BindingListView(Of ExcelWorksheet)

    Public Sub New()
        _bndListView = New BindingListView(Of ExcelWorksheet)(Me)
    End Sub

    Public ReadOnly Property DefaultView() As BindingListView(Of ExcelWorksheet)
        Get
            Return _bndListView
        End Get
    End Property


    Friend Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Whitespace nodes are skipped before the start tag, before the first item and after each
    ''' item, so the LocalName check sees the next element.
    ''' </summary>
    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        While reader.NodeType() = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("ExcelWorksheetCollection")
        While reader.NodeType() = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        ' Loops until a node with another local name appears. Each item's ReadXml ends with
        ' ReadEndElement, leaving the reader past that item.
        While reader.LocalName = "ExcelWorksheet"
            Dim worksheet As New ExcelWorksheet
            CType(worksheet, IXmlSerializable).ReadXml(reader)
            Me.Add(worksheet)
            While reader.NodeType() = Xml.XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While
        ' The wrapper end element is consumed only when at least one worksheet was read.
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Produces one ExcelWorksheet child per item in list order inside ExcelWorksheetCollection,
    ''' the shape ReadXml expects.
    ''' </summary>
    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteStartElement("ExcelWorksheetCollection")
        For Each worksheet As ExcelWorksheet In Me
            writer.WriteStartElement("ExcelWorksheet")
            CType(worksheet, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

End Class
