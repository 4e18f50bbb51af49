Imports ZALVALIX.MAGIC.Common

''' <summary>
''' BKMASTER and SUPER set another user's password back to its initial password, the user
''' name in lower case. BKMASTER may reset SUPER and the common users, SUPER the common users.
''' </summary>
Public Class frmResetPassword

    Private Sub frmResetPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        UserComboBox.Items.Clear()
        If UCase(frmLogin.GsUserName) = "BKMASTER" Then
            UserComboBox.Items.Add("SUPER")
        End If
        UserComboBox.Items.Add("COMMON")
        UserComboBox.Items.Add("COMMON2")
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If UserComboBox.SelectedIndex < 0 Then
            MessageBox.Show(My.Resources.E00060060, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            UserComboBox.Focus()
            Exit Sub
        End If

        Dim userName As String = UserComboBox.SelectedItem.ToString()
        SavePassword(userName, LCase(userName))
        Log_ResetPassword(frmLogin.GsUserName)
        MessageBox.Show(String.Format(My.Resources.E00060070, GetUserName(userName)), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
