''' <summary>
''' Switches between a view control and a detail control for text common templates. The form's Load
''' only gives both controls a reference to the form, and the first view is shown from the view
''' control's Load handler. ShowDetail with two file names also calls AddNew on the detail, then
''' passes it the source and definition names. ShowDraftView reuses ShowView, then moves to the
''' draft tab with its filter emptied.
''' </summary>
Public Class frmCommonTemplateText

    Private Sub frmCommonTemplateText_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'if one is open, the other is not

        If UcCommonTemplateTextDetail1.Visible Then
            ' Unlike the Excel form, Cancel is not reset first and there is no view-only check, so
            ' any visible detail may block closing.
            If UcCommonTemplateTextDetail1.ConfirmBeforeCloseAndCancel Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub CommonTemplateForText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UcCommonTemplateTextDetail1.ContainerForm = Me
        UcCommonTemplateTextView1.ContainerForm = Me
    End Sub

    Public Sub ShowDetail()
        UcCommonTemplateTextView1.Visible = False
        UcCommonTemplateTextDetail1.Visible = True

    End Sub


    Public Sub ShowDetail(ByVal SrcFileName As String, ByVal DfnFileName As String)
        UcCommonTemplateTextView1.Visible = False
        UcCommonTemplateTextDetail1.Visible = True
        UcCommonTemplateTextDetail1.AddNew()
        UcCommonTemplateTextDetail1.SetSourceFile(SrcFileName, DfnFileName)
    End Sub


    Public Sub ShowView()
        UcCommonTemplateTextView1.reloadTemplates()
        UcCommonTemplateTextView1.Visible = True
        UcCommonTemplateTextDetail1.Visible = False
        UcCommonTemplateTextView1.tabPgView.SelectedIndex = 0

        UcCommonTemplateTextView1.txtFilter.Text = ""
        UcCommonTemplateTextView1.txtFilter.Focus()
    End Sub

    Public Sub ShowDraftView()
        ShowView()
        UcCommonTemplateTextView1.tabPgView.SelectedIndex = 1
        UcCommonTemplateTextView1.txtFilterDraft.Text = ""
        UcCommonTemplateTextView1.txtFilterDraft.Focus()
    End Sub

    Private Sub UcCommonTemplateTextView1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcCommonTemplateTextView1.Load
        ShowView()
    End Sub
End Class
