''' <summary>
''' Numbers items for the editable grid. An inserted item gets Sequence index + 1 and records this
''' collection. After any removal, every remaining item is renumbered 1, 2, 3 in list order.
''' </summary>
Public Class BusinessBaseCollection(Of T As {BusinessBase, New})
    Inherits ComponentModel.BindingList(Of T)

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
        item.setSequence(index + 1)
        item.SetCollection(Me)
        MyBase.InsertItem(index, item)
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Dim bItem As BusinessBase
        Dim intSeq As Integer = 0

        MyBase.RemoveItem(index)

        For Each bItem In Me.Items
            bItem.setSequence(intSeq + 1)
            intSeq += 1
        Next
    End Sub

End Class
