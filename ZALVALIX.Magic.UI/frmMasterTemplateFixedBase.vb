' Hosts a fixed master template list view and its detail editor, and shows only one at a time. On
' Load, the form gives both controls a reference to itself, so they can call ShowDetail or
' ShowView to switch. When the view control loads, the form starts on the view.
Imports ZALVALIX.Magic.MasterTemplate
Public Class frmMasterTemplateFixedBase


    Private Sub ucMTNonFixedView1_Load(sender As Object, e As EventArgs) Handles ucMTFixedView1.Load
        ShowView()
    End Sub

    Private Sub frmMasterTemplateFixedBase_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If ucMTFixedDetail1.Visible And ucMTFixedDetail1.RecordState <> MasterTemplateModule.RecordState.View Then
            Dim _response As DialogResult
            _response = ucMTFixedDetail1.ProcessDataDirtyConfirmation()

            If _response = DialogResult.Yes Then
            ElseIf _response = DialogResult.No Then

            Else
                ' Yes and No both let the form close. Any other answer from the unsaved-data
                ' prompt, such as Cancel, keeps the form open.
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub frmMasterTemplateFixedBase_Load(sender As Object, e As EventArgs) Handles Me.Load
        ucMTFixedView1.ContainerForm = Me
        ucMTFixedDetail1.ContainerForm = Me
    End Sub

    Public Sub ShowDetail()
        ucMTFixedView1.Visible = False
        ucMTFixedDetail1.Visible = True
    End Sub
    Public Sub ShowView()
        ucMTFixedView1.Visible = True
        ucMTFixedDetail1.Visible = False
    End Sub

End Class
