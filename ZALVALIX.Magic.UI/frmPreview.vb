' Shows a conversion preview inside this MDI child form through its embedded preview control, then
' sets which of that control's buttons are available based on the master template's output format.
' Loading keeps the form hidden, and ShowPreview shows it only after the preview is filled.
' Preview failures are logged and shown, then the form is closed. An ArgumentException is passed
' on to the caller instead.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.FileFormat

Public Class frmPreview

    Private Sub frmPreview_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the preview also closes frmConsolidate, so that form does not stay open after
        ' the preview is gone.
        frmConsolidate.Close()
    End Sub

    Private Sub frmPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.MdiParent = frmMain
        Me.Visible = False
        Me.WindowState = FormWindowState.Normal
    End Sub

    Sub ShowPreview(ByRef ObjDataModel As ICommonTemplate, ByRef ObjMasterTemplateList As MasterTemplateList, ByVal isQuickConversion As Boolean, ByVal Setup As QuickConfigurationItem, Optional ByRef ObjPreview As BaseFileFormat = Nothing)
        Try
            ' The control is filled first. If this throws, the button setup below is skipped and a
            ' catch handler runs.
            UcCommonTemplatePreview1.ShowPreview(ObjDataModel, ObjMasterTemplateList, isQuickConversion, Setup, ObjPreview)
            ' The three literal format names are matched case-sensitively, and only the Carrot
            ' format ignores case.
            If ObjMasterTemplateList.OutputFormat = "OMACheque" OrElse ObjMasterTemplateList.OutputFormat = "OMACheque2" OrElse ObjMasterTemplateList.OutputFormat = "Mr.Omakase India" OrElse ObjMasterTemplateList.OutputFormat.Equals(CarrotCustomerDataFormat.OutputFormatString, StringComparison.InvariantCultureIgnoreCase) Then
                UcCommonTemplatePreview1.btnConsolidate.Enabled = False
            Else
                UcCommonTemplatePreview1.btnConsolidate.Enabled = True
            End If

            ' The IFTS-2 report button appears only for the MTS and iFTS2 multi-line formats,
            ' matched ignoring case.
            If ObjMasterTemplateList.OutputFormat.Equals(MTSFormat.OutputFormatString, StringComparison.InvariantCultureIgnoreCase) OrElse ObjMasterTemplateList.OutputFormat.Equals(iFTS2MultiLineFormat.OutputFormatString, StringComparison.InvariantCultureIgnoreCase) Then
                UcCommonTemplatePreview1.btnPrintIFTS2Report.Visible = True
            Else
                UcCommonTemplatePreview1.btnPrintIFTS2Report.Visible = False
            End If

            UcCommonTemplatePreview1.btnConvert.Visible=true

            Me.Visible = True
            Show()
            Me.BringToFront()


        Catch ex As UnequalNumberOfFields
            ZALVALIXExceptionManager.LogAndShowError("Error - Unequal number of Fields!", ex.Message)
            Me.Close()
        Catch ex As MagicException
            ZALVALIXExceptionManager.LogAndShowError("Error", ex.Message.ToString)
            Me.Close()
        Catch ex As ArgumentException
            Throw ex
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on Preview(PrepareForPreview):", ex.Message.ToString)
            Me.Close()
        End Try
    End Sub
End Class
