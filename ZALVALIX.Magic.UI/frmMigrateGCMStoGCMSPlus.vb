' Lets the user pick a master file and a common template, then migrates the template into the
' editor form that matches the chosen source type: Excel, Text, or SWIFT for any other selection.
' The browse buttons fill the two text boxes, and their TextChanged handlers switch the Migrate
' button on or off. On Migrate, only the template's file name is kept and joined to a fixed folder
' for that type. The editor forms are used through their Visual Basic default instances, so the
' migration fills those shared forms.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.IO

Imports System.Resources

Public Class frmMigrateGCMStoGCMSPlus

    Dim errMsgCaption As String = "GCMS to GCMS Plus Common Template Migration"
    ''' <summary>
    ''' Shared by all instances and reads the Common assembly's embedded resources.
    ''' </summary>
    Private Shared MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    Private Sub btnMasterFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMasterFile.Click

        Dim OpenFileResult As DialogResult = MasterOpenFileDialog.ShowDialog()

        ' A cancelled dialog leaves any earlier path in the box.
        If OpenFileResult <> DialogResult.Cancel Then
            MasterFileTextBox.Text = MasterOpenFileDialog.FileName
        End If
    End Sub

    Private Sub btnCommonTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCommonTemplate.Click

        Dim OpenFileResult As DialogResult = CommonTemplateOpenFileDialog.ShowDialog()

        If OpenFileResult <> DialogResult.Cancel Then
            CommonTemplateTextBox.Text = CommonTemplateOpenFileDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' Runs on the group box's Enter event, not on form load, so the source type is reset to the
    ''' first item each time focus enters the group.
    ''' </summary>
    Private Sub gbGCMStoGCMSPlusMigration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gbGCMStoGCMSPlusMigration.Enter
        Me.SourceFileTypeComboBox.Focus()
        Me.SourceFileTypeComboBox.SelectedIndex = 0
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub MasterFileTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MasterFileTextBox.TextChanged
        ' Both paths must be non-blank after trimming.
        Me.btnMigrate.Enabled = ((Me.MasterFileTextBox.Text.Trim <> "") And (Me.CommonTemplateTextBox.Text.Trim <> ""))
    End Sub

    Private Sub CommonTemplateTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommonTemplateTextBox.TextChanged
        Me.btnMigrate.Enabled = (Me.CommonTemplateTextBox.Text.Trim <> "")
    End Sub

    Private Sub btnMigrate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMigrate.Click

        ' FileInfo is used only for Name; for example, picking a file named tpl.xml as an Excel
        ' template resolves to CommonTemplateExcelFolder\tpl.xml.
        Dim commonTemplate As New System.IO.FileInfo(CommonTemplateTextBox.Text.Trim)

        Dim ssAbsoluteFileName As String

        ' This matches the combo's text exactly, so any other value, including an empty one, falls
        ' through to the SWIFT branch.
        If SourceFileTypeComboBox.Text = "Excel File" Then
            'Load Common Template
            ssAbsoluteFileName = Path.Combine(CommonTemplateExcelFolder, commonTemplate.Name)
            frmCommonTemplateExcel.WindowState = FormWindowState.Maximized
            ' Layout is suspended while the detail control loads the template and is resumed
            ' afterwards.
            frmCommonTemplateExcel.SuspendLayout()
            frmCommonTemplateExcel.UcCommonTemplateExcelDetail1.MigrateGCMStoGCMSPlusExcel(ssAbsoluteFileName)
            frmCommonTemplateExcel.ResumeLayout()
        ElseIf SourceFileTypeComboBox.Text = "Text File" Then
            'Load Common Template
            ssAbsoluteFileName = Path.Combine(CommonTemplateTextFolder, commonTemplate.Name)
            frmCommonTemplateText.WindowState = FormWindowState.Maximized
            frmCommonTemplateText.SuspendLayout()
            frmCommonTemplateText.UcCommonTemplateTextDetail1.MigrateGCMStoGCMSPlusText(ssAbsoluteFileName)
            frmCommonTemplateText.ResumeLayout()
        Else
            'Load Common Template
            ssAbsoluteFileName = Path.Combine(SwiftFolder, commonTemplate.Name)
            frmSwiftTemplate.WindowState = FormWindowState.Maximized
            ' The SWIFT form is shown and switched to its detail view before the migration runs.
            frmSwiftTemplate.Show()
            frmSwiftTemplate.ShowDetail()
            frmSwiftTemplate.SuspendLayout()
            frmSwiftTemplate.UcSwiftTemplate1.MigrateGCMStoGCMSPlusSWIFT(ssAbsoluteFileName)
            frmSwiftTemplate.ResumeLayout()
        End If
    End Sub

    Private Sub btnCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmMigrateGCMStoGCMSPlus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
