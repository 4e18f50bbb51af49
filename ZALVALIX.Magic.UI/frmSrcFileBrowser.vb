' Lets the user pick a source file through a file dialog and, when srcFileType is "Excel" in any
' letter case, fills a combo box with the workbook's worksheet names to choose from. srcFileType
' must be set before the form loads, because both Load and the browse handler call Equals on it.
' For other types the form closes as soon as a file is chosen. For Excel it stays open until the
' user closes it after choosing a sheet.
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.Common
Imports System.Data.Sql
Imports System.Data
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Resources
Imports System.Reflection
Public Class frmSrcFileBrowser
    Private Shared MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    ''' <summary>
    ''' Set by the caller before showing the form and compared case-insensitively with "Excel".
    ''' </summary>
    Public srcFileType As String

    Private Sub btnBrowseSourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSourceFile.Click
        Dim res As DialogResult = OpenFileDialog1.ShowDialog()

        If res = Windows.Forms.DialogResult.OK Then
            SourceFileNameTextBox.Text = OpenFileDialog1.FileName
        End If

        ' A cancelled dialog keeps any earlier path, so focus returns to the box only when no path
        ' exists at all.
        If SourceFileNameTextBox.Text.Trim = String.Empty Then
            SourceFileNameTextBox.Focus()
        Else
            If SourceFileNameTextBox.Text.Trim.Length > 0 AndAlso srcFileType.Equals("Excel", StringComparison.InvariantCultureIgnoreCase) = True Then
                PopulateSheets()
                MessageBox.Show("Please close the form after the source worksheet is selected.", "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Me.Close()
            End If
        End If
    End Sub


    Private Sub frmSrcFileBrowser_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub frmSrcFileBrowser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SourceFileNameTextBox.Text = ""
        worksheetComboBox.SelectedIndex = -1
        If srcFileType.Equals("Excel", StringComparison.InvariantCultureIgnoreCase) = True Then
            worksheetComboBox.Enabled = True
        Else
            worksheetComboBox.Enabled = False
        End If

    End Sub

    Private Sub PopulateSheets()
        Try
            Dim sheets As DataTable = ExcelHelperModule.GetWorksheetNames(SourceFileNameTextBox.Text.Trim)
            ' A Nothing result leaves the combo box's previous contents in place.
            If sheets Is Nothing Then Exit Sub
            worksheetComboBox.DataSource = sheets
            ' The returned table must have a "WorksheetName" column, which serves as both the
            ' display text and the value.
            worksheetComboBox.DisplayMember = "WorksheetName"
            worksheetComboBox.ValueMember = "WorksheetName"
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error population Worksheet Names : ", ex.Message.ToString)
        End Try
    End Sub

    Private Sub worksheetComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles worksheetComboBox.SelectedIndexChanged
        If worksheetComboBox.Items.Count > 0 And worksheetComboBox.SelectedIndex >= 0 Then

        End If
    End Sub

End Class
