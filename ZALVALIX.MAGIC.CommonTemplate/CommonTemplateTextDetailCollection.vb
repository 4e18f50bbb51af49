' Holds CommonTemplateTextDetail items, offers a binding view built over the collection itself,
' and converts the list to and from XML. The XML form is one wrapper element with one child
' element per item. Reading skips whitespace, opens the wrapper, then creates an item for each
' matching child and lets that item read its own content. Writing mirrors that layout, so the two
' methods must change together.
Option Explicit On
Option Strict On
Option Infer Off

Public Class CommonTemplateTextDetailCollection : Inherits Common.BusinessBaseCollection(Of CommonTemplateTextDetail)
    Implements Xml.Serialization.IXmlSerializable

#Region "Fields and variables"
    ''' <summary>
    ''' The view is built once with Me, so it works over this instance, and DefaultView always
    ''' returns that same object.
    ''' </summary>
    Private _bndListView As New Common.BindingListView(Of CommonTemplateTextDetail)(Me)
#End Region

#Region "Properties and Methods"

    Public ReadOnly Property DefaultView() As Common.BindingListView(Of CommonTemplateTextDetail)
        Get
            Return _bndListView
        End Get
    End Property

#End Region

#Region "IXmlSerializable Implementation"

    Friend Function GetSchema() As System.Xml.Schema.XmlSchema
        ' Returning Nothing means no schema is supplied for this type.
        Return Nothing
    End Function

    Private Function IXmlSerializable_GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader)

        While (reader.NodeType = Xml.XmlNodeType.Whitespace)
            reader.Skip()
        End While

        reader.ReadStartElement("CommonTemplateTextDetailCollection")

        While (reader.NodeType = Xml.XmlNodeType.Whitespace)
            reader.Skip()
        End While

        ' The loop ends at the first node whose local name differs, so each item's ReadXml must
        ' move the reader past its own element or the loop never advances.
        While (reader.LocalName = "CommonTemplateTextDetail")
            Dim CommonTemplateTextDetail As New CommonTemplateTextDetail()
            CType(CommonTemplateTextDetail, System.Xml.Serialization.IXmlSerializable).ReadXml(reader)
            Me.Add(CommonTemplateTextDetail)
            While (reader.NodeType = Xml.XmlNodeType.Whitespace)
                reader.Skip()
            End While
        End While
        ' The closing wrapper tag is consumed only when the collection holds items after the loop;
        ' an empty self-closing wrapper is already fully consumed by ReadStartElement.
        If Me.Count > 0 Then
            reader.ReadEndElement() 'CommonTemplateTextDetailCollection
        End If

    End Sub

    Private Sub IXmlSerializable_ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub

    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter)

        writer.WriteStartElement("CommonTemplateTextDetailCollection")
        ' Each item writes only its content inside the child element opened here, which gives the
        ' shape ReadXml expects.
        For Each CommonTemplateTextDetail As CommonTemplateTextDetail In Me
            writer.WriteStartElement("CommonTemplateTextDetail")
            CType(CommonTemplateTextDetail, System.Xml.Serialization.IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()

    End Sub

    Private Sub IXmlSerializable_WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

#End Region

End Class
