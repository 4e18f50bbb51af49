''' <summary>
''' Base of BusinessBase. It declares no members of its own.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseClass

End Class
