' Stores MasterTemplateNonFixed objects in a bindable collection and maps it to a
' "MasterTemplateNonFixedCollection" XML wrapper with one "MasterTemplateNonFixed" element per
' item. The collection handles each item's tags, and the item's own XML members handle the content
' inside them.
Imports ZALVALIX.MAGIC.Common
Imports System.Xml.Serialization

Public Class MasterTemplateNonFixedCollection
    Inherits BusinessBaseCollection(Of MasterTemplateNonFixed)
    Implements IXmlSerializable

    '-----------------------------------------------------------
    ' Members
    '-----------------------------------------------------------
    Private _bndListView As BindingListView(Of MasterTemplateNonFixed) = _
                   New BindingListView(Of MasterTemplateNonFixed)(Me)

    '-----------------------------------------------------------
    ' Public Properties
    '-----------------------------------------------------------
    Public ReadOnly Property DefaultView() As BindingListView(Of MasterTemplateNonFixed)
        Get
            ' The view wraps this same collection instance.
            Return _bndListView
        End Get
    End Property

    '-----------------------------------------------------------
    ' Required methods for IXmlSerializable
    '-----------------------------------------------------------

    Friend Function [GetSchema]() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        Dim item As MasterTemplateNonFixed
        Dim isEmptyWrapper As Boolean

        ' Moves past whitespace and declarations to the wrapper; the empty flag has to be taken
        ' before ReadStartElement moves the reader on.
        reader.MoveToContent()
        isEmptyWrapper = reader.IsEmptyElement
        reader.ReadStartElement("MasterTemplateNonFixedCollection")

        ' The loop stops at the first node with a different local name. No whitespace is skipped
        ' between items, so each item's read must leave the reader on the next element or on the
        ' closing tag.
        Do While reader.LocalName = "MasterTemplateNonFixed"
            item = New MasterTemplateNonFixed()
            CType(item, IXmlSerializable).ReadXml(reader)
            Me.Add(item)
        Loop

        ' A self-closing wrapper is already consumed and has no closing tag to read.
        If Not isEmptyWrapper Then
            reader.ReadEndElement()
        End If

    End Sub

    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        Dim item As MasterTemplateNonFixed

        writer.WriteStartElement("MasterTemplateNonFixedCollection")


        For Each item In Me
            ' The start tag written here matches the name the read loop checks for, and the
            ' closing tag follows the item's content.
            writer.WriteStartElement("MasterTemplateNonFixed")
            CType(item, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next

        writer.WriteEndElement()
    End Sub

End Class
