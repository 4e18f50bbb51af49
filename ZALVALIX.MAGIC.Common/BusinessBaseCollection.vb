' Gives each business object in this binding list a 1-based sequence and a link to its collection,
' and renumbers the remaining items in list order after any removal.
Imports System.ComponentModel
#Region " BusinessBaseCollection(Of T As {New, BusinessBase}) "
Public Class BusinessBaseCollection(Of T As {New, BusinessBase})
    Inherits BindingList(Of T)

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Methods "

    Protected Overrides Sub InsertItem(ByVal index As Int32, ByVal item As T)
        item.setSequence(index + 1)
        item.SetCollection(Me)
        MyBase.InsertItem(index, item)
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Int32)
        Dim order As Int32 = 0
        ' Removal runs before renumbering, so dropping index 1 of three items leaves sequences 1
        ' and 2.
        MyBase.RemoveItem(index)
        For Each item As T In Me.Items
            item.setSequence(order + 1)
            order = order + 1
        Next
    End Sub
#End Region

End Class
#End Region
