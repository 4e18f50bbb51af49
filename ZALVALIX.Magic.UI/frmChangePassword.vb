Imports ZALVALIX.MAGIC.Common

''' <summary>
''' The signed-in user replaces his own password: the old one once and the new one twice. The
''' hash of the new password replaces the user's password file.
''' </summary>
Public Class frmChangePassword

    ''' <summary>
    ''' Three checks run in order, and the first failure shows its message, focuses that box and
    ''' leaves the dialog open; nothing is saved unless all three pass.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' The signed-in name from frmLogin is used for the check, the save, the log and the
        ' message, so only that user's own password can change.
        If Not IsValidPassword(frmLogin.GsUserName, OldPasswordTextBox.Text) Then
            MessageBox.Show(My.Resources.E00060020, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            OldPasswordTextBox.Focus()
            Exit Sub
        End If
        If NewPasswordTextBox.Text = "" Then
            MessageBox.Show(My.Resources.E00060030, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            NewPasswordTextBox.Focus()
            Exit Sub
        End If
        If NewPasswordTextBox.Text <> ConfirmPasswordTextBox.Text Then
            MessageBox.Show(My.Resources.E00060040, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ConfirmPasswordTextBox.Focus()
            Exit Sub
        End If

        ' Saving comes before logging and before DialogResult is set, so if SavePassword throws,
        ' no change is logged and no OK result is set.
        SavePassword(frmLogin.GsUserName, NewPasswordTextBox.Text)
        Log_ChangePassword(frmLogin.GsUserName)
        MessageBox.Show(String.Format(My.Resources.E00060050, GetUserName(frmLogin.GsUserName)), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton1.Click
        ' A Cancel result tells the caller that no password was saved.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
