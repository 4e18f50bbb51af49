' Holds the non-fixed detail rows of a master template and exposes them both as a bindable list
' and as XML. DefaultView wraps this same collection, so controls bound to it see items added
' here. ReadXml and WriteXml use the same shape: a wrapping collection element with one element
' per detail, and each detail reads and writes its own contents through its IXmlSerializable
' implementation.
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization
Imports ZALVALIX.MAGIC.Common

Public Class MasterTemplateNonFixedDetailCollection
    Inherits BusinessBaseCollection(Of MasterTemplateNonFixedDetail)
    Implements IXmlSerializable

    ''' <summary>
    ''' Created once, with the collection itself as its source; DefaultView returns this same
    ''' instance every time.
    ''' </summary>
    Private _bndListView As New BindingListView(Of MasterTemplateNonFixedDetail)(Me)

    Public ReadOnly Property DefaultView() As BindingListView(Of MasterTemplateNonFixedDetail)
        Get
            Return _bndListView
        End Get
    End Property

#Region "XML Serialization Methods"

    '---------------------------------------------------------
    ' XML Serialization Methods
    '---------------------------------------------------------

    Friend Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema

        ' No schema is supplied; the XML shape is defined entirely by ReadXml and WriteXml below.
        Return Nothing

    End Function

    Friend Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

        'read out surrounding tag
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("MasterTemplateNonFixedDetailCollection")
        ' Whitespace nodes are skipped so that the LocalName check below sees the next element
        ' rather than indentation.
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While

        Dim item As MasterTemplateNonFixedDetail
        ' The loop stops at the first node with a different local name, such as the collection's
        ' end tag.
        While reader.LocalName = "MasterTemplateNonFixedDetail"
            item = New MasterTemplateNonFixedDetail
            DirectCast(item, IXmlSerializable).
                    ReadXml(reader)
            Me.Add(item)
            While reader.NodeType = XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While
        ' The end tag is consumed only when at least one detail was read; with no details, the
        ' reader stays where the loop stopped.
        If Me.Count > 0 Then reader.ReadEndElement()
    End Sub

    Friend Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

        writer.WriteStartElement("MasterTemplateNonFixedDetailCollection")
        For Each child As MasterTemplateNonFixedDetail In Me
            ' Each child gets its wrapper element here, so the detail's own WriteXml writes only
            ' the content inside it.
            writer.WriteStartElement("MasterTemplateNonFixedDetail")
            DirectCast(child, IXmlSerializable).
                    WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()

    End Sub

#End Region

#Region "Collection List Changed"

    Protected Overrides Sub OnListChanged(ByVal e As ListChangedEventArgs)
        MyBase.OnListChanged(e)
    End Sub

#End Region


End Class
