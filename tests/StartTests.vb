Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.Magic.UI

' The UI classes share default forms, settings and files beside the program: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's start: sign-in, the Function and Help menus of frmMain. The tests begin behind
''' the licence check: frmMain is created through its default instance as frmLogin does, never
''' shown, so its Load (VerifyLicense) does not run.
''' </summary>
<Collection("UiStart")>
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' The Log folder sits beside the test binaries; the log, archive and help tests read and
    ''' change files there.
    ''' </summary>
    Private Shared ReadOnly LogFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")

    Private Shared Function LoginForm() As frmLogin
        Return UiStart.DefaultForm("frmLogin")
    End Function

    ''' <summary>
    ''' UiStart.Run calls the login form's SignIn with the user and password, and its result is
    ''' converted to Boolean.
    ''' </summary>
    Private Shared Function SignIn(ByVal user As String, ByVal password As String) As Boolean
        Return CBool(UiStart.Run(LoginForm(), "SignIn", user, password))
    End Function

    Private Shared Function TodayLog(ByVal user As String) As String
        ' The file name uses the day's date as yyyyMMdd, and the log text is read for the given
        ' user.
        Return HelperModule.ReadActivityLog(DateTime.Now.ToString("yyyyMMdd") & ".log", False, user)
    End Function

    Private Shared Function MenuItem(ByVal main As frmMain, ByVal name As String) As ToolStripItem
        ' The whole menu tree is flattened first, and Single throws unless exactly one item has
        ' that name.
        Return MenuItems(UiStart.Find(Of MenuStrip)(main, "MenuStrip1").Items).Single(Function(i) i.Name = name)
    End Function

    ''' <summary>
    ''' Depth first: each item is added and then its drop-down items; only ToolStripMenuItem entries
    ''' are descended into, while others, such as separators, are added without recursion.
    ''' </summary>
    Private Shared Function MenuItems(ByVal items As ToolStripItemCollection) As List(Of ToolStripItem)
        Dim found As New List(Of ToolStripItem)
        For Each item As ToolStripItem In items
            found.Add(item)
            If TypeOf item Is ToolStripMenuItem Then found.AddRange(MenuItems(CType(item, ToolStripMenuItem).DropDownItems))
        Next
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        UiStart.DisposeDefaultForms()
    End Sub

    <Fact>
    Public Sub SignInAsEachUserTrimsTheMenuByRole()
        ' Initial passwords are the lower-case user names.
        ' Reset Password, Template, Generate Master Template, Data Entry, Utility.
        Dim expected As New Dictionary(Of String, Boolean()) From {
            {"bkmaster", {True, True, True, False, True}},
            {"super", {True, True, False, True, True}},
            {"common", {False, False, True, True, True}},
            {"common2", {False, False, True, True, False}}}
        ' Each user signs in with their own name as password; the five flags in each array follow
        ' the order of the five menu checks, so "common2", for example, loses Utility while
        ' "common" keeps it.
        For Each user As String In expected.Keys
            Using box As New ModalAnswerer("OK")
                Assert.True(SignIn(user, user), user)
                ' The user name is stored upper-cased, whatever case was typed.
                Assert.Equal(UCase(user), LoginForm().GsUserName)
                Dim main As frmMain = UiStart.DefaultForm("frmMain")
                Try
                    Assert.Equal(expected(user)(0), MenuItem(main, "ResetPasswordToolStripMenuItem").Available)
                    Assert.Equal(expected(user)(1), MenuItem(main, "TemplateToolStripMenuItem").Available)
                    Assert.Equal(expected(user)(2), MenuItem(main, "GenerateMasterTemplateToolStripMenuItem").Available)
                    Assert.Equal(expected(user)(3), MenuItem(main, "DataEntryToolStripMenuItem").Available)
                    Assert.Equal(expected(user)(4), MenuItem(main, "UtilityToolStripMenuItem").Available)
                    ' Common users get Quick Conversion opened inside the main window.
                    Dim quick As Form = UiStart.DefaultForm("frmQuickConversion")
                    ' Only "common" and "common2" start with "common", so only they get Quick
                    ' Conversion as a child of the main window.
                    Assert.Equal(user.StartsWith("common"), quick.MdiParent Is main)
                    quick.Close()
                Finally
                    ' The main window is disposed even when an assertion fails, before the next
                    ' user signs in.
                    main.Dispose()
                End Try
            End Using
            ' Each successful sign-in adds a "Login by" line naming the user to that day's log.
            Assert.Contains("Login by " & GetUserName(user), TodayLog(user))
        Next
    End Sub

    <Fact>
    Public Sub WrongUserOrPasswordIsRefusedWithAMessage()
        ' A wrong password and an unknown user both return False from SignIn.
        Assert.False(SignIn("bkmaster", "wrong"))
        Assert.False(SignIn("nobody", "nobody"))

        Dim login As frmLogin = LoginForm()
        ' Through the OK handler the same refusal shows exactly one box, empties the password box
        ' and leaves the login form hidden.
        UiStart.Find(Of TextBox)(login, "UsernameTextBox").Text = "super"
        UiStart.Find(Of TextBox)(login, "PasswordTextBox").Text = "wrong"
        Using box As New ModalAnswerer("OK")
            UiStart.Run(login, "OKButton_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"Invalid user name or password. Please try again."}, box.Messages)
        End Using
        Assert.Equal("", UiStart.Find(Of TextBox)(login, "PasswordTextBox").Text)
        Assert.False(login.Visible)
    End Sub

    <Fact>
    Public Sub ChangePasswordThenSignInWithTheNewOne()
        ' The password file is read first and written back in Finally, because a successful change
        ' alters it for every later test.
        Dim passwordFile As String = HelperModule.GetFilePasswordCommon2User()
        Dim original As String = File.ReadAllText(passwordFile)
        Try
            Assert.True(SignIn("common2", "common2"))
            ' Wrong old password, then mismatched confirmation, then success; the order matters
            ' because only the last call changes the password.
            Dim refused As String = ChangePassword("wrong", "n3w", "n3w")
            Assert.Equal("The old password is incorrect.", refused)
            Assert.Equal("The new password and its confirmation do not match.", ChangePassword("common2", "n3w", "other"))
            Assert.Equal("The password of Common User 2 has been changed.", ChangePassword("common2", "n3w", "n3w"))

            ' The old password is now refused, while "COMMON2" in capitals signs in with the new
            ' one, so the user name matches whatever its case.
            Assert.False(SignIn("common2", "common2"))
            Assert.True(SignIn("COMMON2", "n3w"))
            Assert.Contains("Change Password by Common User 2", TodayLog("COMMON2"))
        Finally
            File.WriteAllText(passwordFile, original)
        End Try
    End Sub

    ''' <summary>
    ''' The three boxes are filled, the OK handler runs, and exactly one box message is returned;
    ''' Single throws if there are none or several.
    ''' </summary>
    Private Shared Function ChangePassword(ByVal oldPassword As String, ByVal newPassword As String, ByVal confirm As String) As String
        Using form As New frmChangePassword, box As New ModalAnswerer("OK")
            UiStart.Find(Of TextBox)(form, "OldPasswordTextBox").Text = oldPassword
            UiStart.Find(Of TextBox)(form, "NewPasswordTextBox").Text = newPassword
            UiStart.Find(Of TextBox)(form, "ConfirmPasswordTextBox").Text = confirm
            UiStart.Run(form, "OKButton_Click", Nothing, EventArgs.Empty)
            Return box.Messages.Single()
        End Using
    End Function

    <Fact>
    Public Sub ResetPasswordSetsAnotherUserBackToTheInitialPassword()
        Dim passwordFile As String = HelperModule.GetFilePasswordCommonUser()
        Dim original As String = File.ReadAllText(passwordFile)
        Try
            ' The stored hash is replaced by the SHA256 hash of another password, so "common" can
            ' no longer sign in until it is reset.
            File.WriteAllText(passwordFile, HelperModule.ComputeHash("forgotten", "SHA256", Nothing))
            Assert.False(SignIn("common", "common"))

            ' BKMASTER is offered SUPER, COMMON and COMMON2, while SUPER below is offered only
            ' COMMON and COMMON2, never its own account.
            Assert.True(SignIn("bkmaster", "bkmaster"))
            Using form As New frmResetPassword
                UiStart.Run(form, "frmResetPassword_Load", Nothing, EventArgs.Empty)
                Assert.Equal({"SUPER", "COMMON", "COMMON2"}, UiStart.Find(Of ComboBox)(form, "UserComboBox").Items.Cast(Of String)())
            End Using

            Assert.True(SignIn("super", "super"))
            Using form As New frmResetPassword, box As New ModalAnswerer("OK")
                UiStart.Run(form, "frmResetPassword_Load", Nothing, EventArgs.Empty)
                Dim users As ComboBox = UiStart.Find(Of ComboBox)(form, "UserComboBox")
                Assert.Equal({"COMMON", "COMMON2"}, users.Items.Cast(Of String)())
                ' OK with no user selected gives "Please select a user."; the second OK, after
                ' COMMON is selected, resets it, and both messages come back in that order.
                UiStart.Run(form, "OKButton_Click", Nothing, EventArgs.Empty)
                users.SelectedItem = "COMMON"
                UiStart.Run(form, "OKButton_Click", Nothing, EventArgs.Empty)
                Assert.Equal({"Please select a user.", "The password of Common User has been set back to its initial password."}, box.Messages)
            End Using

            ' The reset restores the initial password, and the action is logged under SUPER with
            ' that user's display name.
            Assert.True(SignIn("common", "common"))
            Assert.Contains("Reset Password by Common Admin", TodayLog("SUPER"))
        Finally
            File.WriteAllText(passwordFile, original)
        End Try
    End Sub

    <Fact>
    Public Sub ActivityLogViewsAreFilteredByRole()
        ' Both sign-ins write to today's log, so the views below have a common user's line and the
        ' administrator's line to filter.
        Assert.True(SignIn("common", "common"))
        Assert.True(SignIn("bkmaster", "bkmaster"))

        ' The menu opens the administrator's view for BKMASTER and the supervisor's view for
        ' the others, each reading the log for the signed-in user.
        Dim main As frmMain = UiStart.DefaultForm("frmMain")
        Try
            ' For BKMASTER the menu opens frmLogActivityAdmin as a child of the main window; its
            ' load runs a handler named frmLogActivitySuper_Load, called here because the form is
            ' never shown.
            UiStart.Run(main, "ViewActivityLogToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim admin As Form = UiStart.DefaultForm("frmLogActivityAdmin")
            Assert.Same(main, admin.MdiParent)
            UiStart.Run(admin, "frmLogActivitySuper_Load", Nothing, EventArgs.Empty)
            UiStart.Run(admin, "DisplayButton_Click", Nothing, EventArgs.Empty)
            Dim adminText As String = UiStart.Find(Of RichTextBox)(admin, "ActivityTextBox").Text
            Assert.Contains("Login by Administrator", adminText)
            Assert.Contains("Login by Common User", adminText)
            admin.Close()
        Finally
            main.Dispose()
        End Try

        ' SUPER and COMMON both use frmLogActivitySuper: each sees common users' logins and not
        ' the administrator's, and only SUPER sees lines naming Common Admin.
        For Each user As String In {"super", "common"}
            Assert.True(SignIn(user, user))
            Using super As New frmLogActivitySuper
                UiStart.Run(super, "frmLogActivitySuper_Load", Nothing, EventArgs.Empty)
                UiStart.Run(super, "DisplayButton_Click", Nothing, EventArgs.Empty)
                Dim text As String = UiStart.Find(Of RichTextBox)(super, "ActivityTextBox").Text
                Assert.Contains("Login by Common User", text)
                Assert.DoesNotContain("Login by Administrator", text)
                Assert.Equal(user = "super", text.Contains("Login by Common Admin"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub OldLogsAreArchivedAndTheAdministratorReadsThem()
        Assert.True(SignIn("bkmaster", "bkmaster"))
        Dim archiveFolder As String = Path.Combine(LogFolder, "Archive")
        ' The copy dated 400 days back must move to Archive, and the empty file dated 800 days
        ' back must be deleted from it, while today's log and the 400-day archive stay; so the
        ' archiving cut lies between today and 400 days, and the deleting cut between 400 and 800.
        Dim oldDay As Date = Date.Today.AddDays(-400)
        Dim oldLog As String = oldDay.ToString("yyyyMMdd") & ".log"
        Dim expiredLog As String = Path.Combine(archiveFolder, Date.Today.AddDays(-800).ToString("yyyyMMdd") & ".log")
        ' The old log is a copy of today's, so it holds the administrator's login line that the
        ' archive view is checked for.
        File.Copy(Path.Combine(LogFolder, Date.Today.ToString("yyyyMMdd") & ".log"), Path.Combine(LogFolder, oldLog), True)
        File.WriteAllText(expiredLog, "")

        ' What frmMain's Load does after the licence check.
        HelperModule.ArchiveLogFile()
        HelperModule.DeleteArchiveLogFile()

        Assert.False(File.Exists(Path.Combine(LogFolder, oldLog)))
        Assert.True(File.Exists(Path.Combine(archiveFolder, oldLog)))
        Assert.True(File.Exists(Path.Combine(LogFolder, Date.Today.ToString("yyyyMMdd") & ".log")))
        Assert.False(File.Exists(expiredLog))

        Using admin As New frmLogActivityAdmin
            UiStart.Run(admin, "frmLogActivitySuper_Load", Nothing, EventArgs.Empty)
            ' Index 1 of FolderComboBox makes the view read the archive, where the 400-day log now
            ' lies.
            UiStart.Find(Of ComboBox)(admin, "FolderComboBox").SelectedIndex = 1
            UiStart.Find(Of DateTimePicker)(admin, "DatePicker").Value = oldDay
            UiStart.Run(admin, "DisplayButton_Click", Nothing, EventArgs.Empty)
            Dim text As String = UiStart.Find(Of RichTextBox)(admin, "ActivityTextBox").Text
            Assert.Contains("File Name: " & oldLog, text)
            Assert.Contains("Login by Administrator", text)
        End Using
        ' The archived copy is removed so later runs start without it.
        File.Delete(Path.Combine(archiveFolder, oldLog))
    End Sub

    <Fact>
    Public Sub ActivityLogPrintsPageByPage()
        ' Two hundred lines cannot fit in a 280 by 280 margin, so one PrintPage call must report
        ' more pages.
        Using super As New frmLogActivitySuper, page As New Drawing.Bitmap(300, 300), g As Drawing.Graphics = Drawing.Graphics.FromImage(page)
            Dim text As String = String.Join(vbCrLf, Enumerable.Range(1, 200).Select(Function(i) "Activity line " & i))
            super.GetType().GetField("StringToPrint", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(super, text)
            ' The margin rectangle is inset 10 pixels in the 300-pixel page; no PageSettings are
            ' passed.
            Dim e As New Drawing.Printing.PrintPageEventArgs(g, New Drawing.Rectangle(10, 10, 280, 280), New Drawing.Rectangle(0, 0, 300, 300), Nothing)
            UiStart.Run(super, "PrintDocument1_PrintPage", Nothing, e)
            Assert.True(e.HasMorePages)
            Dim rest As String = CStr(super.GetType().GetField("StringToPrint", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(super))
            ' What remains in StringToPrint is a shorter tail of the original text, so each page
            ' cuts its printed part from the front.
            Assert.True(rest.Length < text.Length AndAlso text.EndsWith(rest))
        End Using
    End Sub

    <Fact>
    Public Sub LogoutHidesTheMainWindowAndShowsTheLoginAgain()
        Assert.True(SignIn("super", "super"))
        Dim login As frmLogin = LoginForm()
        UiStart.Find(Of TextBox)(login, "UsernameTextBox").Text = "super"
        Dim main As frmMain = UiStart.DefaultForm("frmMain")
        ' A magic.xml left by other tests could sign in automatically when the login shows.
        Dim magicFile As String = AppDomain.CurrentDomain.BaseDirectory & "magic.xml"
        ' Moved aside for the test and restored in Finally, even when an assertion fails.
        If File.Exists(magicFile) Then File.Move(magicFile, magicFile & ".away")
        Try
            ' With Cancel answered, logout does nothing and the login stays hidden; with OK, one
            ' confirmation shows, the login reappears empty, the main window hides and the logout
            ' is logged.
            Using box As New ModalAnswerer("Cancel")
                UiStart.Run(main, "LogoutToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            End Using
            Assert.False(login.Visible)
            Using box As New ModalAnswerer("OK")
                UiStart.Run(main, "LogoutToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                Assert.Equal({"Are you sure you want to log out?"}, box.Messages)
            End Using
            Assert.True(login.Visible)
            Assert.False(main.Visible)
            Assert.Equal("", UiStart.Find(Of TextBox)(login, "UsernameTextBox").Text)
            Assert.Contains("Logout by Common Admin", TodayLog("SUPER"))
        Finally
            login.Hide()
            main.Dispose()
            If File.Exists(magicFile & ".away") Then File.Move(magicFile & ".away", magicFile)
        End Try
    End Sub

    <Fact>
    Public Sub ExitAsksAndLogsTheLogout()
        Assert.True(SignIn("common2", "common2"))
        Dim main As frmMain = UiStart.DefaultForm("frmMain")
        Try
            Dim before As String = TodayLog("COMMON2")
            ' Two answers are given in order: Cancel for the first exit, OK for the second; the
            ' log is unchanged after the cancelled one.
            Using box As New ModalAnswerer("Cancel", "OK")
                UiStart.Run(main, "ExitToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                Assert.Equal(before, TodayLog("COMMON2"))
                UiStart.Run(main, "ExitToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                Assert.Equal({"Are you sure you want to exit?", "Are you sure you want to exit?"}, box.Messages)
            End Using
            ' Substring(before.Length) keeps only the text logged since the first read, so the
            ' logout line must come from the confirmed exit.
            Assert.Contains("Logout by Common User 2", TodayLog("COMMON2").Substring(before.Length))
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub HelpContentsReportsAMissingHelpFile()
        ' The help file must be absent for the "File not found" message to be expected.
        Assert.False(File.Exists(HelperModule.GetHelpFile()))
        Assert.True(SignIn("common", "common"))
        Dim main As frmMain = UiStart.DefaultForm("frmMain")
        Try
            Using box As New ModalAnswerer("OK")
                UiStart.Run(main, "ContentToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                ' The quick conversion window a common user gets may report its own load first.
                Assert.Equal("File not found", box.Messages.Last())
            End Using
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheVersion()
        Assert.True(SignIn("bkmaster", "bkmaster"))
        Dim main As frmMain = UiStart.DefaultForm("frmMain")
        Try
            Using box As New ModalAnswerer("OK")
                UiStart.Run(main, "AboutToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                ' About opens one window, frmAbout, which the answerer records by name.
                Assert.Equal({"frmAbout"}, box.FormNames)
            End Using
        Finally
            main.Dispose()
        End Try
        Using about As New frmAbout
            UiStart.Run(about, "frmAbout_Load", Nothing, EventArgs.Empty)
            ' The label reads "Version " followed by Application.ProductVersion, and the picture
            ' box must have an image.
            Assert.Equal("Version " & Application.ProductVersion, UiStart.Find(Of Label)(about, "MagicVersionLabel").Text)
            Assert.NotNull(UiStart.Find(Of PictureBox)(about, "AboutPictureBox").Image)
        End Using
    End Sub

End Class

''' <summary>
''' Both collections share one fixture class, but xUnit creates a fixture instance per collection,
''' so its constructor runs twice, hence the Shared timer guard below.
''' </summary>
<CollectionDefinition("UiStart", DisableParallelization:=True)>
Public Class UiStartCollection
    Implements ICollectionFixture(Of UiStartFixture)
End Class

<CollectionDefinition("WinForms", DisableParallelization:=True)>
Public Class WinFormsCollection
    Implements ICollectionFixture(Of UiStartFixture)
End Class

''' <summary>
''' Before the first test of each UI collection: the database folder (MagicDB) of this run, which
''' each screen reads once, and a watch that closes a modal window no test answers.
''' </summary>
Public Class UiStartFixture
    ''' <summary>
    ''' Shared, so both fixture instances use one watch timer and one record of the windows that
    ''' were modal at the last check.
    ''' </summary>
    Private Shared _watch As Threading.Timer
    Private Shared _lastModals As New List(Of Form)

    Public Sub New()
        ' The first check comes after 5000 ms and repeats every 5000 ms.
        If _watch Is Nothing Then _watch = New Threading.Timer(AddressOf CloseUnansweredModals, Nothing, 5000, 5000)
        ' The folder is named by process id, so both collections in one run share the same
        ' database folder.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "uistart-magicdb-" & Process.GetCurrentProcess().Id.ToString())
        Directory.CreateDirectory(folder)
        UiStart.SetSetting("MagicDB", folder)
        ' Should other tests have read it already (the conversion preview reads frmExcel2DB's),
        ' the other screens follow that reading, so that all of them open the same database.
        UiStart.SetSetting("MagicDB", Path.GetDirectoryName(frmExcel2DB.DatabasePath))
    End Sub

    ''' <summary>
    ''' A modal window still open five seconds later is closed, so that its test fails instead of
    ''' hanging the run.
    ''' </summary>
    Private Shared Sub CloseUnansweredModals(ByVal state As Object)
        ' A Threading.Timer runs on a thread-pool thread, so Close is posted to each form's own
        ' thread with BeginInvoke; Intersect closes only forms modal at two checks in a row, so a
        ' box opened just before a check is left alone once.
        Try
            Dim modals As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
            For Each f As Form In modals.Intersect(_lastModals)
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
            Next
            ' This check's list becomes the comparison for the next one.
            _lastModals = modals
        Catch ex As Exception
            ' The list changed while it was read: the next turn looks again.
        End Try
    End Sub
End Class
