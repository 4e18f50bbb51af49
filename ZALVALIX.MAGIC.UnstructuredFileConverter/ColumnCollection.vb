Imports System.Xml.Serialization

''' <summary>
''' The Column items of a definition, in order. XmlSerializer writes them with the definition
''' file; ReadXml and WriteXml read and write the same ColumnCollection element inside an open
''' XML document.
''' </summary>
<Serializable()> Public Class ColumnCollection
    Inherits System.Collections.ObjectModel.Collection(Of Column)

    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Dim serializer As New XmlSerializer(GetType(ColumnCollection), New XmlRootAttribute("ColumnCollection"))
        Dim items As ColumnCollection = CType(serializer.Deserialize(reader), ColumnCollection)
        Me.Clear()
        For Each item As Column In items
            Me.Add(item)
        Next
    End Sub

    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        Dim serializer As New XmlSerializer(GetType(ColumnCollection), New XmlRootAttribute("ColumnCollection"))
        serializer.Serialize(writer, Me)
    End Sub

End Class
