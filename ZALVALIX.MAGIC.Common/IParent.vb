''' <summary>
''' A parent of child records: BusinessBase calls it when a new child's edit is cancelled and when
''' a child's edit is applied.
''' </summary>
Public Interface IParent

    Sub RemoveChild(ByVal child As BusinessBase)

    Sub ApplyEditChild(ByVal child As BusinessBase)

End Interface
