' Hands master templates, a data model and a preview to the consolidation control, and shows the
' result as an MDI child of frmMain.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate


Public Class frmConsolidate

    Public Function ConsolidateData(ByVal _objMasterTemplateList As MasterTemplateList, ByVal _objDataModel As ICommonTemplate, ByVal _objPreview As BaseFileFormat) As Boolean
        UcCommonTemplateConlidate1.ConsolidateData(_objMasterTemplateList, _objDataModel, _objPreview)
        Me.Visible = True
        Me.Show()
        Return True

    End Function

    ''' <summary>
    ''' Load attaches the form to frmMain and hides it. ConsolidateData passes its arguments to the
    ''' control, then shows the form and always returns True.
    ''' </summary>
    Private Sub frmConsolidate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'MDI
        Me.MdiParent = frmMain

        Me.Visible = False
        Me.WindowState = FormWindowState.Normal
    End Sub
End Class
