''' <summary>
''' Hosts a view control and a detail control for Excel common templates and swaps between them, so
''' only one is visible after each switch. Load gives both controls a reference to the form, then
''' ShowView reloads the view and draft grids. ShowDetail switches to the detail, and ShowDraftView
''' reloads through ShowView before moving to the draft tab. On closing, only a visible, editable
''' detail can keep the form open, and only when its confirmation returns True.
''' </summary>
Public Class frmCommonTemplateExcel

    Private Sub frmCommonTemplateExcel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'If one is open, the other is not
        ' Only the detail's question may keep the form open: on Mono, validating the hidden
        ' editor's empty combos has already set Cancel.
        e.Cancel = False

        ' And evaluates both operands, so isView is read even while the detail is hidden. A
        ' view-only detail never blocks closing.
        If UcCommonTemplateExcelDetail1.Visible = True And Not UcCommonTemplateExcelDetail1.isView Then
            If UcCommonTemplateExcelDetail1.ConfirmBeforeCloseAndCancel Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub CommonTemplateForExcel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UcCommonTemplateExcelView1.ContainerForm = Me
        UcCommonTemplateExcelDetail1.ContainerForm = Me
        ShowView()
    End Sub


    Public Sub ShowView()
        Me.UcCommonTemplateExcelView1.PopulateViewAndDraftGrids()
        UcCommonTemplateExcelView1.Visible = True
        Me.UcCommonTemplateExcelDetail1.Visible = False
        Me.UcCommonTemplateExcelView1.tabPgView.SelectedIndex = 0
        UcCommonTemplateExcelView1.tbPgView.Focus()
        UcCommonTemplateExcelView1.tbPgView.Select()
    End Sub


    Public Sub ShowDetail()
        UcCommonTemplateExcelView1.Visible = False
        Me.UcCommonTemplateExcelDetail1.Visible = True
    End Sub
    Public Sub ShowDraftView()
        ShowView()
        Me.UcCommonTemplateExcelView1.tabPgView.SelectedIndex = 1
        UcCommonTemplateExcelView1.tbPgDraft.Focus()
        UcCommonTemplateExcelView1.tbPgDraft.Select()
    End Sub

    Private Sub UcCommonTemplateExcelView1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UcCommonTemplateExcelView1.Load

    End Sub
End Class
