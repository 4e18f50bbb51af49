' Dialog form whose OK and Cancel buttons each set the matching DialogResult before closing, so a
' caller using ShowDialog can tell which was pressed; the Load handler does nothing.
Option Explicit On
Option Strict Off
Option Compare Binary
Imports Microsoft.Reporting.WinForms

Public Class frmSaveFileDialog

#Region " Windows Form Designer generated code "

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

    Private Sub frmSaveFileDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
