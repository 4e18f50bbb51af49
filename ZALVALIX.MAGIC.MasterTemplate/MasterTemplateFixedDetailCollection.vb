' Holds fixed-template detail items in a bindable collection and converts it to and from XML, as a
' "MasterTemplateFixedDetailCollection" wrapper with one "MasterTemplateFixedDetail" child element
' per item. The collection writes and reads each child's surrounding tags, while each item's own
' IXmlSerializable members handle the content inside them.
Imports ZALVALIX.MAGIC.Common
Imports System.Xml.Serialization

Public Class MasterTemplateFixedDetailCollection
    Inherits BusinessBaseCollection(Of MasterTemplateFixedDetail)
    Implements IXmlSerializable

    ' -----------------------------------------------------------
    ' Members
    ' -----------------------------------------------------------

    Private _bndListView As BindingListView(Of MasterTemplateFixedDetail) = New BindingListView(Of MasterTemplateFixedDetail)(Me)

    ' -----------------------------------------------------------
    ' Public Properties
    ' -----------------------------------------------------------
    Public ReadOnly Property DefaultView() As BindingListView(Of MasterTemplateFixedDetail)
        Get
            ' The view is built over this same instance, so it reflects items that ReadXml or any
            ' other caller adds.
            Return _bndListView
        End Get
    End Property

    ' -----------------------------------------------------------
    ' Required methods for IXmlSerializable
    ' -----------------------------------------------------------
    Friend Function [GetSchema]() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        ' No schema is supplied; the XML shape is fixed only by ReadXml and WriteXml.
        Return Nothing
    End Function

    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        Dim item As MasterTemplateFixedDetail

        ' Whitespace nodes are skipped before the wrapper, after it and after each item, so
        ' indented input still leaves the reader on the next element name.
        While reader.NodeType = System.Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("MasterTemplateFixedDetailCollection")

        While reader.NodeType = System.Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' The loop ends at the first node whose local name differs, normally the wrapper's closing
        ' tag; each item's ReadXml has to leave the reader past its own element.
        Do While reader.LocalName = "MasterTemplateFixedDetail"
            item = New MasterTemplateFixedDetail()
            CType(item, IXmlSerializable).ReadXml(reader)
            Me.Add(item)

            While reader.NodeType = System.Xml.XmlNodeType.Whitespace
                reader.Skip()
            End While
        Loop

        ' The closing tag is read only when at least one item was added; a self-closing empty
        ' wrapper is already fully consumed by ReadStartElement.
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If

    End Sub

    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteStartElement("MasterTemplateFixedDetailCollection")

        For Each it As MasterTemplateFixedDetail In Me
            ' The tag written here is the same name the ReadXml loop checks for.
            writer.WriteStartElement("MasterTemplateFixedDetail")
            CType(it, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next

        writer.WriteEndElement()
    End Sub

End Class
