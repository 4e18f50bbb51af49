' A form holding a template list view (UcSwiftView1) and a template editor (UcSwiftTemplate1),
' showing one at a time. Load sets the form as both controls' ContainerForm. ShowView and
' ShowDraftView reload the list and clear its filters, and closing is blocked while the editor is
' shown and reports it should cancel.
Imports ZALVALIX.MAGIC.Common

Public Class frmSwiftTemplate

    Private Sub frmSwiftTemplate_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.UcSwiftTemplate1.Visible = True Then
            ' Closing is cancelled only when the editor is visible and ConfirmBeforeCloseAndCancel
            ' returns True.
            If Me.UcSwiftTemplate1.ConfirmBeforeCloseAndCancel Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub SwiftTemplate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UcSwiftTemplate1.ContainerForm = Me
        Me.UcSwiftView1.ContainerForm = Me
    End Sub

    Public Sub ShowDetail()
        Me.UcSwiftView1.Visible = False
        Me.UcSwiftTemplate1.Visible = True
    End Sub

    Public Sub ShowView()
        Me.UcSwiftView1.reloadTemplates()
        Me.UcSwiftView1.Visible = True
        Me.UcSwiftTemplate1.Visible = False
        Me.UcSwiftView1.tabPgView.SelectedIndex = 0 'Set to Normal View tab
        Me.UcSwiftView1.txtFilter.Focus()
        Me.UcSwiftView1.txtFilter.Text = ""
    End Sub

    Public Sub ShowDraftView()
        ' Reuses ShowView's reload and reset, then switches to tab 1 and clears the draft filter.
        ShowView()
        Me.UcSwiftView1.tabPgView.SelectedIndex = 1 'Set to Draft View tab
        Me.UcSwiftView1.txtFilterDraft.Focus()
        Me.UcSwiftView1.txtFilterDraft.Text = ""
    End Sub

    Private Sub UcSwiftView1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UcSwiftView1.Load
        ' The view control's own Load event shows the list view, so the form opens in view mode.
        ShowView()
    End Sub
End Class
