''' <summary>
''' One identifier of a definition: the text (IDString) that marks a source line, its type
''' ("H" header, "D" detail, "T" trailer, "X") and LineOffset, which is the line offset for
''' fixed-width sources and the 1-based field number for delimited and Excel sources.
''' </summary>
<Serializable()> Public Class Identifier

    Private _curIDNo As String
    Private _curIDString As String
    Private _curIDType As String
    Private _curLineOffset As String

    Public Property IDNo() As String
        Get
            Return Me._curIDNo
        End Get
        Set(ByVal Value As String)
            Me._curIDNo = Value
        End Set
    End Property

    Public Property IDString() As String
        Get
            Return Me._curIDString
        End Get
        Set(ByVal Value As String)
            Me._curIDString = Value
        End Set
    End Property

    Public Property IDType() As String
        Get
            Return Me._curIDType
        End Get
        Set(ByVal Value As String)
            Me._curIDType = Value
        End Set
    End Property

    Public Property LineOffset() As String
        Get
            Return Me._curLineOffset
        End Get
        Set(ByVal Value As String)
            Me._curLineOffset = Value
        End Set
    End Property

End Class
