Imports System.Xml.Serialization

''' <summary>
''' The Identifier items of a definition, in order. XmlSerializer writes them with the definition
''' file; ReadXml and WriteXml read and write the same IdentifierCollection element inside an open
''' XML document.
''' </summary>
<Serializable()> Public Class IdentifierCollection
    Inherits System.Collections.ObjectModel.Collection(Of Identifier)

    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Dim serializer As New XmlSerializer(GetType(IdentifierCollection), New XmlRootAttribute("IdentifierCollection"))
        Dim items As IdentifierCollection = CType(serializer.Deserialize(reader), IdentifierCollection)
        Me.Clear()
        For Each item As Identifier In items
            Me.Add(item)
        Next
    End Sub

    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        Dim serializer As New XmlSerializer(GetType(IdentifierCollection), New XmlRootAttribute("IdentifierCollection"))
        serializer.Serialize(writer, Me)
    End Sub

End Class
