Imports System.IO
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' Start form of the application. The user signs in with one of the four user names; the
''' form then stays open, hidden, while frmMain is shown, and frmMain's Logout shows it again.
''' </summary>
Public Class frmLogin

    ''' <summary>
    ''' The signed-in user (BKMASTER, SUPER, COMMON or COMMON2, upper-cased). frmMain's
    ''' constructor reads it, so it is set before frmMain is created.
    ''' </summary>
    Public GsUserName As String = ""

    Private Sub frmLogin_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The Quick Conversion editor stores its auto-login choice in magic.xml as LoginMode,
        ' where False means auto-login on: the common user is then signed in without the form.
        If IsAutoLogin() Then
            GsUserName = "COMMON"
            Log_Login(GsUserName)
            ShowMainForm()
        End If
    End Sub

    Private Function IsAutoLogin() As Boolean
        Dim magicFile As String = AppDomain.CurrentDomain.BaseDirectory & "magic.xml"
        If Not File.Exists(magicFile) Then Return False
        Try
            Return Not QuickConversionConfigMaster.ReadConfigurationFromFile(magicFile).LoginMode
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' An unknown user and a wrong password get the same message.
        If Not SignIn(UsernameTextBox.Text.Trim(), PasswordTextBox.Text) Then
            MessageBox.Show(My.Resources.E00060010, "Login", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            PasswordTextBox.Clear()
            PasswordTextBox.Focus()
            Exit Sub
        End If

        ShowMainForm()
    End Sub

    ''' <summary>
    ''' Checks the password against the user's password file; on success the user is signed in
    ''' and the login is logged.
    ''' </summary>
    Private Function SignIn(ByVal userName As String, ByVal password As String) As Boolean
        If Not IsValidPassword(UCase(userName), password) Then Return False

        GsUserName = UCase(userName)
        Log_Login(GsUserName)
        Return True
    End Function

    Private Sub ShowMainForm()
        Me.Hide()
        ' frmMain stays open, hidden, after a logout; a later login trims its menu for the new
        ' user again. The first login creates it, and its constructor trims the menu.
        If Application.OpenForms("frmMain") IsNot Nothing Then
            frmMain.UserPriviledge(GsUserName)
        End If
        Try
            frmMain.Show()
        Catch ex As ObjectDisposedException
            ' frmMain's Load closed it (no valid licence), which ends the application; Mono then
            ' fails to finish showing the disposed form.
        End Try
    End Sub

    Private Sub CancelButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empties the user name and password before the form is shown again at logout.
    ''' </summary>
    Public Sub ClearForm()
        UsernameTextBox.Clear()
        PasswordTextBox.Clear()
    End Sub

End Class
