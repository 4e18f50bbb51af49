''' <summary>
''' Contract for writing an object graph to a stream and reading one back.
''' </summary>
Public Interface ISerializationFormatter

  Function Deserialize(ByVal serializationStream As System.IO.Stream) As Object

  Sub Serialize(ByVal serializationStream As System.IO.Stream, ByVal graph As Object)

End Interface
