''' <summary>
''' Hosts a non-fixed master template list view and its detail editor, and shows only one at a time.
''' On Load, the form gives both controls a reference to itself, so they can call ShowDetail or
''' ShowView to switch, and the view's own Load starts the form on the view. Closing while the
''' editor is visible and not in the VIEW state asks it to confirm unsaved data. Yes and No both let
''' the form close; any other answer cancels the close.
''' </summary>
Public Class frmMasterTemplateNonFixedBase

    Private Sub ucMTNonFixedView1_Load(sender As Object, e As EventArgs) Handles ucMTNonFixedView1.Load
        ShowView()
    End Sub

    Private Sub frmMasterTemplateNonFixedBase_Load(sender As Object, e As EventArgs) Handles Me.Load
        ucMTNonFixedView1.ContainerForm = Me
        ucMTNonFixedDetail1.ContainerForm = Me
    End Sub

    Public Sub ShowDetail()
        ucMTNonFixedView1.Visible = False
        ucMTNonFixedDetail1.Visible = True
    End Sub
    Public Sub ShowView()
        ucMTNonFixedView1.Visible = True
        ucMTNonFixedDetail1.Visible = False
    End Sub

    Private Sub frmMasterTemplateNonFixedBase_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If ucMTNonFixedDetail1.Visible And ucMTNonFixedDetail1.RecordState <> MasterTemplateModule.RecordState.View Then
            Dim _response As DialogResult
            _response = ucMTNonFixedDetail1.ProcessDataDirtyConfirmation()

            If _response = DialogResult.Yes Then
            ElseIf _response = DialogResult.No Then

            Else
                e.Cancel = True
            End If
        End If
    End Sub
End Class
