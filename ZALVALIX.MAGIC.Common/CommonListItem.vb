''' <summary>
''' Base type required of every element T in the binding view.
''' </summary>
Public Class CommonListItem

End Class
