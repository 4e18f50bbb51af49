' Main MDI window of the application: its menu items open child forms, modal dialogs or actions,
' and which items are visible depends on the user name read from frmLogin. The constructor applies
' that visibility, and Load then checks a license file, copies settings into shared fields of
' other classes and runs log file maintenance. Most child windows are the Visual Basic default
' form instances, made children of this form before Show and then maximized or positioned. Logout
' and Exit both call Log_Logout and close the other forms. Logout then hides this window and
' returns to the login form, while Exit closes it, and closing this form ends the whole
' application.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class frmMain

    Private Sub GenerateMasterTemplateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GenerateMasterTemplateToolStripMenuItem.Click
        ' The form is used through its Visual Basic default instance, so repeated clicks reuse one
        ' window rather than opening copies, and a closed one is recreated on next access.
        ' MdiParent is set before Show so the form first appears inside this window; most handlers
        ' below follow the same pattern.
        frmMasterTemplateNonFixedBase.MdiParent = Me
        frmMasterTemplateNonFixedBase.Show()

        frmMasterTemplateNonFixedBase.WindowState = FormWindowState.Maximized

    End Sub

    Private Sub ExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcelToolStripMenuItem.Click
        frmCommonTemplateExcel.MdiParent = Me
        frmCommonTemplateExcel.Show()

        frmCommonTemplateExcel.WindowState = FormWindowState.Maximized

    End Sub

    Private Sub TextToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextToolStripMenuItem.Click
        frmCommonTemplateText.MdiParent = Me
        frmCommonTemplateText.Show()

        frmCommonTemplateText.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub QuickConversionConfigurationEditorToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles QuickConversionConfigurationEditorToolStripMenuItem.Click

        frmQucikConversionEditor.MdiParent = Me
        frmQucikConversionEditor.Show()

        frmQucikConversionEditor.WindowState = FormWindowState.Maximized

    End Sub

    Public Sub New()

        InitializeComponent()
        ' Must follow InitializeComponent, because UserPriviledge sets Visible on menu items that
        ' exist only after the designer code has built them.
        UserPriviledge(frmLogin.GsUserName)

    End Sub

    Private Sub GCMCMTToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GCMCMTToolStripMenuItem.Click
        frmGCMSMTBase.MdiParent = Me
        frmGCMSMTBase.Show()
        ' Normal rather than Maximized, so this child opens at its own size; the two database
        ' forms below do the same.
        frmGCMSMTBase.WindowState = FormWindowState.Normal
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Ends the message loop for every form, so other open forms such as the login form do not
        ' keep the process alive.
        Application.Exit()
    End Sub


    Private Sub ChangePasswordToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangePasswordToolStripMenuItem.Click
        ' A new dialog instance each time, shown modally, so the main window is blocked until it
        ' closes; the reset handler below works the same way.
        Dim frChangePassword As New frmChangePassword
        frChangePassword.ShowDialog()
    End Sub

    Private Sub ResetPasswordToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetPasswordToolStripMenuItem.Click
        Dim frResetPassword As New frmResetPassword
        frResetPassword.ShowDialog()
    End Sub

    Private Sub GenerateMasterToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GenerateMasterToolStripMenuItem.Click
        frmMasterTemplateFixedBase.MdiParent = Me
        frmMasterTemplateFixedBase.Show()
        frmMasterTemplateFixedBase.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub ImportFromExcelToDBToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImportFromExcelToDBToolStripMenuItem.Click
        frmExcel2DB.MdiParent = Me
        frmExcel2DB.Show()
        frmExcel2DB.WindowState = FormWindowState.Normal
    End Sub
    Private Sub ViewFromDBToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewFromDBToolStripMenuItem.Click
        frmViewFromDB.MdiParent = Me
        frmViewFromDB.Show()
        frmViewFromDB.WindowState = FormWindowState.Normal
    End Sub

    Private Sub ViewActivityLogToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewActivityLogToolStripMenuItem.Click
        ' Compared case-insensitively through UCase. Only BKMASTER gets the admin log view; every
        ' other user who sees this item gets the other view, and UserPriviledge makes the item
        ' visible for all four names it knows.
        If UCase(frmLogin.GsUserName) = "BKMASTER" Then
            frmLogActivityAdmin.MdiParent = Me
            frmLogActivityAdmin.Show()
            frmLogActivityAdmin.WindowState = FormWindowState.Maximized
        Else
            frmLogActivitySuper.MdiParent = Me
            frmLogActivitySuper.Show()
            frmLogActivitySuper.WindowState = FormWindowState.Maximized
        End If
    End Sub

    Private Sub LogoutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogoutToolStripMenuItem.Click
        ' With OK and Cancel buttons, closing the box or pressing Escape also returns Cancel, so
        ' only OK proceeds. Log_Logout runs before any window is closed.
        If MessageBox.Show("Are you sure you want to log out?", "Confirm Log out", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.Cancel Then
            Log_Logout(frmLogin.GsUserName)
            Dim i As Integer = 0

            ' MDI children are closed first; the loop below then closes any remaining forms other
            ' than this one and the login form.
            For Each aForm As Form In Me.MdiChildren
                aForm.Close()
            Next

            ' Stops when two forms remain, so it relies on this form and frmLogin both being open.
            ' Index i steps past those two, and after any other form closes the collection shifts,
            ' so i restarts at 0. Example: with [frmLogin, frmMain, X], i goes 0, 1, 2, X is
            ' closed, the count drops to 2 and the loop ends.
            While Application.OpenForms.Count > 2
                If Application.OpenForms(i) Is Me Or Application.OpenForms(i) Is frmLogin Then
                    i = i + 1
                Else
                    Application.OpenForms(i).Close()
                    i = 0
                End If
            End While

            ' Hidden rather than closed, because closing would raise FormClosed and exit the
            ' application.
            Me.Hide()
            frmLogin.ClearForm()
            frmLogin.Show()
            frmLogin.UsernameTextBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Sets menu visibility from the user name, compared case-insensitively. Only BKMASTER, SUPER,
    ''' COMMON and COMMON2 match, and any other name leaves every item as the designer set it. The
    ''' branches set overlapping but different lists, so an item a branch does not name also keeps
    ''' its designer state.
    ''' </summary>
    Public Sub UserPriviledge(ByVal GsUserName As String)

        If UCase(GsUserName) = "BKMASTER" Then
            ViewActivityLogToolStripMenuItem.Visible = True
            ResetPasswordToolStripMenuItem.Visible = True
            TemplateToolStripMenuItem.Visible = True
            GenerateMasterTemplateToolStripMenuItem.Visible = True
            GenerateMasterToolStripMenuItem.Visible = True
            CommonTransactionTemplateToolStripMenuItem.Visible = True
            GenerateSwiftToolStripMenuItem.Visible = True
            QuickConversionConfigurationEditorToolStripMenuItem.Visible = True
            DataEntryToolStripMenuItem.Visible = False
            ConvertToolStripMenuItem.Visible = False
            UtilityToolStripMenuItem.Visible = True
            LogoutToolStripMenuItem.Visible = True
            ToolStripMenuItem1.Visible = True
            ToolStripMenuItem5.Visible = True
        ElseIf UCase(GsUserName) = "SUPER" Then
            ViewActivityLogToolStripMenuItem.Visible = True
            ResetPasswordToolStripMenuItem.Visible = True
            TemplateToolStripMenuItem.Visible = True
            GenerateMasterTemplateToolStripMenuItem.Visible = False
            GenerateMasterToolStripMenuItem.Visible = False
            CommonTransactionTemplateToolStripMenuItem.Visible = True
            GenerateSwiftToolStripMenuItem.Visible = True
            QuickConversionConfigurationEditorToolStripMenuItem.Visible = True
            ConvertToolStripMenuItem.Visible = False
            DataEntryToolStripMenuItem.Visible = True
            UtilityToolStripMenuItem.Visible = True
            LogoutToolStripMenuItem.Visible = True
            ToolStripMenuItem1.Visible = True
            ToolStripMenuItem5.Visible = False
        ElseIf UCase(GsUserName) = "COMMON" Then
            LogoutToolStripMenuItem.Visible = True
            ToolStripMenuItem1.Visible = True
            ViewActivityLogToolStripMenuItem.Visible = True
            ResetPasswordToolStripMenuItem.Visible = False
            TemplateToolStripMenuItem.Visible = False
            QuickConversionConfigurationEditorToolStripMenuItem.Visible = False
            ConvertToolStripMenuItem.Visible = True
            DataEntryToolStripMenuItem.Visible = True
            UtilityToolStripMenuItem.Visible = True
            ToolStripMenuItem5.Visible = True

            ' The COMMON users also get the quick conversion window opened at once. StartPosition
            ' is set before Show because it applies only when a form is first shown.
            frmQuickConversion.MdiParent = Me
            frmQuickConversion.WindowState = FormWindowState.Normal
            frmQuickConversion.StartPosition = FormStartPosition.CenterScreen
            frmQuickConversion.Show()
        ElseIf UCase(GsUserName) = "COMMON2" Then
            LogoutToolStripMenuItem.Visible = True
            ToolStripMenuItem1.Visible = True
            ViewActivityLogToolStripMenuItem.Visible = True
            ResetPasswordToolStripMenuItem.Visible = False
            TemplateToolStripMenuItem.Visible = False
            QuickConversionConfigurationEditorToolStripMenuItem.Visible = False
            ConvertToolStripMenuItem.Visible = True
            DataEntryToolStripMenuItem.Visible = True
            UtilityToolStripMenuItem.Visible = False
            ToolStripMenuItem5.Visible = True

            frmQuickConversion.MdiParent = Me
            frmQuickConversion.WindowState = FormWindowState.Normal
            frmQuickConversion.StartPosition = FormStartPosition.CenterScreen
            frmQuickConversion.Show()
        End If


    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Only vbOK exits; Cancel or closing the box leaves the application running.
        If MsgBox("Are you sure you want to exit?", vbQuestion + vbOKCancel, "Exit") = vbOK Then
            Log_Logout(frmLogin.GsUserName)
            If Application.OpenForms.Count > 2 Then
                ' Walks backward from the last open form down to index 2, so closing a form never
                ' shifts an index still to be visited, and indexes 0 and 1 stay open. It expects
                ' those two to be the login form and this form. Example: with five open forms this
                ' closes indexes 4, 3 and 2.
                For intFormCount As Integer = Application.OpenForms.Count - 1 To 2 Step -1
                    Dim frm As Form = Application.OpenForms.Item(intFormCount)
                    frm.Close()
                Next
            End If

            ' Closing this form raises FormClosed, whose handler calls Application.Exit, so this
            ' one call also ends the process.
            Me.Close()
        End If
    End Sub

    Private Sub GenerateSwiftToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GenerateSwiftToolStripMenuItem.Click
        frmSwiftTemplate.MdiParent = Me
        frmSwiftTemplate.Show()
        frmSwiftTemplate.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub UnstructuredFileConverterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnstructuredFileConverterToolStripMenuItem.Click
        frmMA5000.MdiParent = Me
        frmMA5000.Show()
        ' Left is half of what remains after subtracting a fixed 848 from the parent width, and
        ' Top is a third of the height left after a fixed 289. Convert.ToInt32 rounds halves to
        ' even: a parent width of 1025 gives (1025 - 848) / 2 = 88.5, so Left is 88. The other
        ' positioned forms below use the same formula with their own numbers.
        frmMA5000.Left = Convert.ToInt32((Me.Width - 848) / 2)
        frmMA5000.Top = Convert.ToInt32((Me.Height - 289) / 3)
    End Sub

    Private Sub UnstructureTextToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnstructureTextToolStripMenuItem.Click
        frmCommonTemplateUnstructuredText.MdiParent = Me
        frmCommonTemplateUnstructuredText.Show()

        frmCommonTemplateUnstructuredText.Left = Convert.ToInt32((Me.Width - 474) / 2)
        frmCommonTemplateUnstructuredText.Top = Convert.ToInt32((Me.Height - 222) / 3)
    End Sub

    Private Sub ExcelToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcelToolStripMenuItem1.Click
        frmConvertCommonTransactionExcel.MdiParent = Me
        frmConvertCommonTransactionExcel.Show()
        frmConvertCommonTransactionExcel.Left = Convert.ToInt32((Me.Width - 716) / 2)
        frmConvertCommonTransactionExcel.Top = Convert.ToInt32((Me.Height - 340) / 3)
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim fr As New frmAbout()
        fr.ShowDialog()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The license is looked up in the application's base directory, not in the working
        ' directory.
        Dim licenseFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "magic.lic"
        'Check the license
        Try
            ' A mismatch and any exception thrown by the check both show a message and close this
            ' form, and through FormClosed that ends the application.
            If Not VerifyLicense(licenseFile) Then
                MessageBox.Show("System is not able to continue because license information does not match")
                Me.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Me.Close()
        End Try

        'Global application settings
        InitAppSettings()

        'For log file maintenance
        ArchiveLogFile()
        DeleteArchiveLogFile()
    End Sub

    Private Sub TextToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextToolStripMenuItem1.Click
        frmConvertCommonTransactionText.MdiParent = Me
        frmConvertCommonTransactionText.Show()

        frmConvertCommonTransactionText.Left = Convert.ToInt32((Me.Width - 716) / 2)
        frmConvertCommonTransactionText.Top = Convert.ToInt32((Me.Height - 340) / 3)
    End Sub

    Private Sub SWIFTTransactionTemplateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SWIFTTransactionTemplateToolStripMenuItem.Click
        frmConvertCommonTransactionSWIFT.MdiParent = Me
        frmConvertCommonTransactionSWIFT.Show()
        frmConvertCommonTransactionSWIFT.Left = Convert.ToInt32((Me.Width - 716) / 2)
        frmConvertCommonTransactionSWIFT.Top = Convert.ToInt32((Me.Height - 292) / 3)
    End Sub
    ''' <summary>
    ''' Copies configuration values into shared fields of other classes, which those classes then
    ''' read. It runs from Load, so the values are in place before any menu handler can open a form.
    ''' </summary>
    Private Sub InitAppSettings()
        MAGIC.MasterTemplate.MasterTemplateSharedFunction._masterTemplateFileExtension = MasterTemplateModule.MasterTemplateFileExtension
        MAGIC.MasterTemplate.MasterTemplateSharedFunction._masterTemplateViewDraftFolder = MasterTemplateModule.MasterTemplateViewDraftFolder
        MAGIC.MasterTemplate.MasterTemplateSharedFunction._masterTemplateViewFolder = MasterTemplateModule.MasterTemplateViewFolder
        MAGIC.FileFormat.BaseFileFormat.GnuPG_Home = My.Settings.GnuPGHome
        MAGIC.FileFormat.BaseFileFormat.GnuPG147 = My.Settings.Gnu147
        MAGIC.FileFormat.BaseFileFormat.GnuPG147_PubKey = My.Settings.Gnu147PubKey
        MAGIC.FileFormat.BaseFileFormat.GIROENGnu147 = My.Settings.GIROENGnu147
        MAGIC.FileFormat.BaseFileFormat.GIRONormPubKey = My.Settings.GIRONormPubKey
        MAGIC.FileFormat.BaseFileFormat.GIROConfPubKey = My.Settings.GIROConfPubKey
        ZALVALIXExceptionManager.EnableExceptionLog = My.Settings.EnableExceptionLog

    End Sub
    Private Sub MenuStrip1_ItemAdded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemEventArgs) Handles MenuStrip1.ItemAdded
        'This code makes sure that you strip out the MDI child control box.
        If Not e.Item.Image Is Nothing Then
            ' Matched by the full runtime type name, in which + marks a nested type. Only items
            ' that carry an image are tested, and a matching item is hidden rather than removed.
            If e.Item.GetType.ToString = "System.Windows.Forms.MdiControlStrip+SystemMenuItem" Then
                e.Item.Visible = False
            End If
        End If

    End Sub

    Private Sub ContentToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContentToolStripMenuItem.Click
        Try
            ' If the help file is missing, the error is logged and shown, and the handler returns
            ' without starting anything.
            Dim helpFile As String = GetHelpFile()
            If Not System.IO.File.Exists(helpFile) Then
                ZALVALIXExceptionManager.LogAndShowError("File not found", String.Format("Help File '{0}' is not found.", helpFile))
                Exit Sub
            End If
            ' Opens the file with the program the shell associates with its extension.
            Process.Start(helpFile)
        Catch Ex As Exception
            ' The user sees only a generic message, while the exception itself goes to the
            ' exception manager.
            ZALVALIXExceptionManager.LogAndShowError("Application Error", "Application error has been encountered please contact your Administrator/Application Support Engineer for help.")
            ZALVALIXExceptionManager.HandleException(Ex)
        End Try
    End Sub

    Private Sub NewConfigToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub PrintDataFromToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintDataFromToolStripMenuItem.Click
        frmLookupDataReport.MdiParent = Me
        frmLookupDataReport.Show()

        frmLookupDataReport.Left = Convert.ToInt32((Me.Width - 716) / 2)
        frmLookupDataReport.Top = Convert.ToInt32((Me.Height - 292) / 3)
    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click

    End Sub
End Class
