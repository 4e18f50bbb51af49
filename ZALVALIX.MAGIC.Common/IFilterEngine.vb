''' <summary>
''' Contract pairing a settable FilterString with Evaluate, a Boolean test applied to one item.
''' </summary>
Public Interface IFilterEngine(Of T)

    Function Evaluate(ByVal item As Object) As Boolean

    Property FilterString() As String

End Interface
