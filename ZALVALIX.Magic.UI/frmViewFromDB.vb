''' <summary>
''' Hosts a view control and an edit control and shows one at a time, changing the title to match;
''' on load it gives each control this form as ContainerForm, and the view control's own Load
''' switches to the view.
''' </summary>
Public Class frmViewFromDB


    Private Sub frmViewFromDB_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.UcViewDBTable1.ContainerForm = Me
        Me.UcModifyDBTable1.ContainerForm = Me
    End Sub


    Sub ShowDetail()
        Me.UcViewDBTable1.Visible = False
        Me.UcModifyDBTable1.Visible = True
        Me.Text = "Edit/Search DB Data"

    End Sub

    Sub ShowView()
        Me.UcViewDBTable1.Visible = True
        Me.UcModifyDBTable1.Visible = False
        Me.Text = "View DB Data"

    End Sub

    Private Sub UcViewDBTable1_Load(sender As Object, e As System.EventArgs) Handles UcViewDBTable1.Load
        Me.ShowView()
    End Sub

End Class
