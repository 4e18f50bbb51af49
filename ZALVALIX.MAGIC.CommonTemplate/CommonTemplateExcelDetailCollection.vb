''' <summary>
''' Holds the template detail rows and writes them as one CommonTemplateExcelDetailCollection
''' element, with one CommonTemplateExcelDetail child per row.
''' </summary>
Public Class CommonTemplateExcelDetailCollection
    Inherits Common.BusinessBaseCollection(Of CommonTemplateExcelDetail)
    Implements Xml.Serialization.IXmlSerializable

    ''' <summary>
    ''' The view wraps this same collection and is created once, so DefaultView always returns the
    ''' same instance.
    ''' </summary>
    Private _bndListView As New Common.BindingListView(Of CommonTemplateExcelDetail)(Me)
    Public ReadOnly Property DefaultView() As Common.BindingListView(Of CommonTemplateExcelDetail)
        Get
            Return _bndListView
        End Get
    End Property
#Region "IXmlSerializable Members"

    Friend Function GetSchema() As Xml.Schema.XmlSchema
        Return Nothing
    End Function

    Private Function IXmlSerializable_GetSchema() As Xml.Schema.XmlSchema Implements Xml.Serialization.IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    Friend Sub ReadXml(ByVal reader As Xml.XmlReader)
        ' We must read past the MyContainerType element in order to get
        ' to the elements we want.
        While reader.NodeType = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While

        reader.ReadStartElement("CommonTemplateExcelDetailCollection")

        ' We can use the NodeType property of the XmlReader to
        ' determine the type of node (element, text, whitespace, etc.)
        ' currently pointed to by the Reader.  Let's skip any whitespace
        ' we might encounter.
        While reader.NodeType = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' Reading stops at the first element with any other name. Each child's ReadXml must move
        ' the reader past its own element, or this loop never ends.
        While reader.LocalName = "CommonTemplateExcelDetail"
            Dim child As New CommonTemplateExcelDetail
            CType(child, Xml.Serialization.IXmlSerializable).ReadXml(reader)
            Me.Add(child)

            ' Again, we use the Skip() method on the XmlReader to
            ' skip whitespace
            While reader.NodeType = Xml.XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While

        ' A self-closing collection element has no end tag, so the end tag is read only when at
        ' least one row was read.
        If Me.Count > 0 Then reader.ReadEndElement()

    End Sub

    Private Sub IXmlSerializable_ReadXml(ByVal reader As Xml.XmlReader) Implements Xml.Serialization.IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub


    Friend Sub WriteXml(ByVal writer As Xml.XmlWriter)
        writer.WriteStartElement("CommonTemplateExcelDetailCollection")

        For Each child As CommonTemplateExcelDetail In Me
            ' The wrapper element is written here, and the child writes only its contents.
            writer.WriteStartElement("CommonTemplateExcelDetail")
            CType(child, Xml.Serialization.IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next

        writer.WriteEndElement()
    End Sub

    Private Sub IXmlSerializable_WriteXml(ByVal writer As Xml.XmlWriter) Implements Xml.Serialization.IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

#End Region
End Class
