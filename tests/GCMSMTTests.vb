Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.GCMS_MT
Imports ZALVALIX.Magic.UI

''' <summary>
''' Part 002: the money transfer transaction's rules and file, and the master row checks.
''' </summary>
Public Class GCMSMTTests

    ''' <summary>
    ''' Each instance gets its own folder under the temp path, and xUnit builds a new instance for
    ''' every test, so tests never share a saved file; the GUID in "N" form is 32 hex digits with no
    ''' dashes, which keeps the folder name free of separators.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "gcmsmt-tests-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' The message reader frmGCMSMTBase hands to GCMSMTMaster.
    ''' </summary>
    Private Shared ReadOnly MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' The folder is created before any test runs, so SaveToFile in the serializer test always has
    ''' a directory to write into.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>
    ''' A transaction with every field the rules need, as the detail screen fills it for a
    ''' settlement account in the remittance currency.
    ''' </summary>
    Friend Shared Function ValidTransaction() As GCMSMTTransactionDetail
        ' Shared and Friend so that GCMSMTScreenTests.EnterTransaction can copy its fields onto
        ' the transaction the detail screen creates; the value date is today's date written as six
        ' digits (two each for year, month and day), the form that the date rule accepts.
        Dim trans As New GCMSMTTransactionDetail
        ' The combined text is the account number and the name joined by " - ", the same text that
        ' opens the settlement master rows used in the master and screen tests.
        trans.SettlementAccNoAndName = "1234567 - ACME LTD"
        trans.SettlementAccNo = "1234567"
        trans.SettlementAccCurrency = "USD"
        trans.ValueDate = DateTime.Today.ToString("yyMMdd")
        trans.CustomerReference = "REF001"
        trans.SectorSelection = "Corporate"
        trans.Currency = "USD"
        trans.RemitAmount = "1500.00"
        trans.BeneficiaryName1 = "JOHN DOE"
        trans.BankCharges = "OUR"
        ' Both option D flags are set so the serializer test can check that a Boolean field
        ' survives the round trip.
        trans.IntermediaryBankOptionD = True
        trans.BeneficiaryBankOptionD = True
        Return trans
    End Function

    ''' <summary>
    ''' Validate runs on every call before the object-level message is read through the
    ''' IDataErrorInfo cast, so each test reads the message after its own field changes rather than
    ''' a message left from an earlier state.
    ''' </summary>
    Private Shared Function Errors(ByVal trans As GCMSMTTransactionDetail) As String
        trans.Validate()
        Return CType(trans, IDataErrorInfo).Error
    End Function

    <Fact>
    Public Sub Transaction_MissingMandatoryFieldIsRefusedWithItsMessage()
        ' The untouched transaction is the baseline: an empty message (after Trim) and IsValid
        ' True prove that the failures below come only from the two cleared fields.
        Dim trans As GCMSMTTransactionDetail = ValidTransaction()
        Assert.Equal("", Errors(trans).Trim)
        Assert.True(trans.IsValid)

        ' One field is cleared to an empty string and the other to Nothing, so the test shows that
        ' both forms count as missing and each gets its own "required" message.
        trans.RemitAmount = ""
        trans.CustomerReference = Nothing

        ' The object-level message holds the messages of all failing fields together, so the test
        ' checks each with Contains rather than relying on their order or separators.
        Dim message As String = Errors(trans)

        Assert.False(trans.IsValid)
        Assert.Contains("Remittance Amount is required.", message)
        Assert.Contains("Customer Reference is required.", message)
        ' The indexer Item("RemitAmount") returns only that column's message; Trim strips any
        ' whitespace around it before the exact comparison.
        Assert.Equal("Remittance Amount is required.", CType(trans, IDataErrorInfo).Item("RemitAmount").Trim)
    End Sub

    <Fact>
    Public Sub Transaction_FormatRulesRefuseBadDateAndAmount()
        Dim trans As GCMSMTTransactionDetail = ValidTransaction()
        ' Read as yyMMdd, "261399" has month 13 and day 99, so it fails the date rule; "abc" is
        ' not a number, so it fails the amount rule.
        trans.ValueDate = "261399"
        trans.RemitAmount = "abc"

        Dim message As String = Errors(trans)

        Assert.False(trans.IsValid)
        ' The expected texts come from the same resource templates E04000270 and E04000330, with
        ' the field's display name put into placeholder {0}, so the test follows any change to the
        ' resource wording; the amount format rule names the field "Remit Amount", while the
        ' required rule says "Remittance Amount".
        Assert.Contains(String.Format(MsgReader.GetString("E04000270"), "Value Date"), message)
        Assert.Contains(String.Format(MsgReader.GetString("E04000330"), "Remit Amount"), message)
    End Sub

    <Fact>
    Public Sub Transaction_SavedAndLoadedThroughItsSerializer()
        ' The file sits in this instance's own folder, so no other test can read or overwrite it.
        Dim file As String = Path.Combine(_dir, "trans.xml")
        Dim trans As GCMSMTTransactionDetail = ValidTransaction()
        ' Sequenc and BeneficiaryMsg1 are not set by ValidTransaction; setting them here extends
        ' the round trip to optional fields.
        trans.Sequenc = "1"
        trans.BeneficiaryMsg1 = "INVOICE 42"

        trans.SaveToFile(file)
        ' LoadFromFile fills an instance that already exists rather than returning a new one, so a
        ' fresh object is made first.
        Dim loaded As New GCMSMTTransactionDetail
        loaded.LoadFromFile(file)

        Assert.Equal("1234567 - ACME LTD", loaded.SettlementAccNoAndName)
        ' ValueDate is compared with the source rather than a literal because it depends on the
        ' day the test runs.
        Assert.Equal(trans.ValueDate, loaded.ValueDate)
        Assert.Equal("1500.00", loaded.RemitAmount)
        Assert.Equal("INVOICE 42", loaded.BeneficiaryMsg1)
        Assert.Equal("1", loaded.Sequenc)
        Assert.True(loaded.IntermediaryBankOptionD)
        ' The loaded object must pass the rules again, so every field the rules need comes back
        ' through the file.
        Assert.True(loaded.IsValid)
    End Sub

    <Fact>
    Public Sub Master_SettlementRowWithWrongFieldCountIsRefused()
        Dim master As New GCMSMTMaster("1")
        ' A valid settlement row has twelve comma-separated fields (the combined number-and-name
        ' text, number, name, three empty fields, currency, then five more), and it adds one row
        ' to PSettlementDT.
        master.PopuplateSettlementRow("1234567 - ACME LTD,1234567,ACME LTD,,,,USD,001,BANK,BRANCH,ADDR1,ADDR2", MsgReader)
        Assert.Equal(1, master.PSettlementDT.Rows.Count)

        ' A row with only two fields throws MagicException with the text of resource E04000100,
        ' and the row count stays at 1, so a refused row leaves nothing half-added in the table.
        Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() master.PopuplateSettlementRow("1234567,ACME LTD", MsgReader))
        Assert.Equal(MsgReader.GetString("E04000100"), ex.Message)
        Assert.Equal(1, master.PSettlementDT.Rows.Count)
    End Sub

    <Fact>
    Public Sub Master_BeneficiaryBankCodeMustBeDigits()
        Dim master As New GCMSMTMaster("1")
        ' A beneficiary bank row has eight fields, and the sixth, "0042", is the one the digit
        ' rule checks; leading zeros still count as digits.
        master.PopuplateBeneficiaryBankRow("BANK A - MAIN,BANK A,MAIN,ADDR1,ADDR2,0042,BANKAXXX,NCC1", MsgReader)
        Assert.Equal(1, master.PBeneficiaryBankDT.Rows.Count)

        ' "42A" contains a letter and is refused with E04000160; the two-field row is refused as
        ' well (its message is not checked), and the table still holds only the first row.
        Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() master.PopuplateBeneficiaryBankRow("BANK B - MAIN,BANK B,MAIN,ADDR1,ADDR2,42A,BANKBXXX,NCC2", MsgReader))
        Assert.Equal(MsgReader.GetString("E04000160"), ex.Message)
        Assert.Throws(Of MagicException)(Sub() master.PopuplateBeneficiaryBankRow("BANK C,BANK C", MsgReader))
        Assert.Equal(1, master.PBeneficiaryBankDT.Rows.Count)
    End Sub

End Class

''' <summary>
''' Data Entry > GCMS Money Transfer through frmGCMSMTBase and its list and detail controls, with
''' master files made for the try.
''' </summary>
<Collection("WinForms")>
Public Class GCMSMTScreenTests
    Implements IDisposable

    ''' <summary>
    ''' The prefix differs from the rule tests' folder, so the two classes never read each other's
    ''' files.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "gcmsmt-screen-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Every screen that OpenScreen builds is kept here and disposed in Dispose, including one
    ''' whose load threw.
    ''' </summary>
    Private ReadOnly _forms As New List(Of Form)
    ''' <summary>
    ''' Public and non-public instance members together let reflection reach the screens' private
    ''' controls, handlers and fields.
    ''' </summary>
    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Closes any modal box the code opens and keeps its text, so a box shows in the assertions
    ''' instead of blocking the run.
    ''' </summary>
    Private WithEvents _modalTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' Each entry is the window title followed by the text of every control in the box, joined by "
    ''' | "; tests assert that this list is empty or that it contains an expected message.
    ''' </summary>
    Private ReadOnly _modalTexts As New List(Of String)

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, and a modal box pumps its own message loop, so
    ''' this handler runs while the box is open; ToList copies OpenForms first because Close changes
    ''' that collection during the loop.
    ''' </summary>
    Private Sub CloseModal(ByVal sender As Object, ByVal e As EventArgs) Handles _modalTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal Then
                _modalTexts.Add(f.Text & " | " & String.Join(" | ", AllText(f)))
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth first, each control's text is followed by its children's; for a panel holding a label
    ''' and a button the list is panel, label, button.
    ''' </summary>
    Private Shared Function AllText(ByVal parent As Control) As List(Of String)
        Dim result As New List(Of String)
        For Each c As Control In parent.Controls
            result.Add(c.Text)
            result.AddRange(AllText(c))
        Next
        Return result
    End Function

    Public Sub New()
        ' The timer starts before anything else, so any box that appears while the master files
        ' load is also closed and recorded.
        _modalTimer.Start()
        Dim master As String = Path.Combine(_dir, "GCMS-MT", "Master")
        Directory.CreateDirectory(Path.Combine(_dir, "default"))
        For Each folderName As String In New String() {"Master", "Save", "Upload", "Archive"}
            Directory.CreateDirectory(Path.Combine(_dir, "GCMS-MT", folderName))
        Next
        ' The SETUP section sets chargeselection=1 and prefix=GCMSMT; the prefix is what
        ' Screen_OpensWithTheMastersInItsCombos reads back as PSaveFilePrefix and what SavedFiles
        ' filters the Save folder by.
        File.WriteAllText(Path.Combine(_dir, "default", "Offline.ini"), "[SETUP]" & vbCrLf & "chargeselection=1" & vbCrLf & "prefix=GCMSMT" & vbCrLf)
        ' Two currency lines; the screen test expects three rows and three combo items, one more
        ' than the file holds.
        File.WriteAllLines(Path.Combine(master, "Offline_remitcurrency001.txt"), New String() {"USD", "EUR"})
        ' One settlement line here gives two rows in PSettlementDT once loaded, again one more
        ' than the file.
        File.WriteAllLines(Path.Combine(master, "Offline_settlement0001.txt"), New String() { _
            "1234567 - ACME LTD,1234567,ACME LTD,,,,USD,001,FIRST BANK,MAIN,1 HIGH ST,CITY"})
        File.WriteAllLines(Path.Combine(master, "Offline_benebank00001a.txt"), New String() {"BANK A - MAIN,BANK A,MAIN,ADDR1,ADDR2,0042,BANKAXXX,NCC1"})
        File.WriteAllLines(Path.Combine(master, "Offline_beneficiary001.txt"), New String() {"9999 - JOHN DOE,9999,JOHN DOE,,,,BANK A,MAIN,ADDR1,ADDR2,0042"})
        ' "T01,1234567" followed by 45 commas makes 2 + 45 = 47 fields, the same count as the
        ' 47-element row (indexes 0 to 46) that the template test appends.
        File.WriteAllLines(Path.Combine(master, "Offline_template00001a.txt"), New String() {"T01,1234567" & New String(","c, 45)})
    End Sub

    ''' <summary>
    ''' The timer stops first so it cannot touch forms being disposed; UiStart.DisposeDefaultForms
    ''' is called here as it is in StartTests.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _modalTimer.Stop()
        For Each f As Form In _forms
            f.Dispose()
        Next
        UiStart.DisposeDefaultForms()
    End Sub

    ''' <summary>
    ''' Path.Combine joins the parts under the test folder and a separator is appended, so
    ''' Folder("GCMS-MT", "Save") gives the Save folder's path ending in "\" (or "/"), the form in
    ''' which every path is handed to the screen.
    ''' </summary>
    Private Function Folder(ByVal ParamArray parts() As String) As String
        Return Path.Combine(_dir, Path.Combine(parts)) & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Runs the steps of frmGCMSMTBase's Load with the folders under the test folder instead of
    ''' the program folder, which under the test runner is the runner's own.
    ''' </summary>
    ''' The view the screen shows is the one docked Fill (the form itself is never shown here).
    ''' </summary>
    Private Function OpenScreen() As frmGCMSMTBase
        ' The private msgReader is set by reflection to the same resources the tests read expected
        ' messages from, so a message raised during the load steps can be compared with
        ' ResourceManager.GetString.
        Dim screen As New frmGCMSMTBase
        _forms.Add(screen)
        GetType(frmGCMSMTBase).GetField("msgReader", AnyMember).SetValue(screen, _
            New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly))
        screen.PINIFilePath = Folder("default")
        screen.PMasterFilePath = Folder("GCMS-MT", "Master")
        screen.PSavedFilePath = Folder("GCMS-MT", "Save")
        screen.PUploadFilePath = Folder("GCMS-MT", "Upload")
        screen.PArchiveFilePath = Folder("GCMS-MT", "Archive")
        ' The INI file and folder checks come before LoadMasterFiles, and all three run only after
        ' every path property has been pointed at the test folder.
        screen.LoadINIFile()
        screen.CheckFoldersExistance()
        screen.LoadMasterFiles()
        ' Each control gets the screen as ContainerForm before ShowMainMenu; then the detail
        ' control is bound to the loaded master, and the list starts empty.
        MainMenu(screen).ContainerForm = screen
        TransList(screen).ContainerForm = screen
        Detail(screen).ContainerForm = screen
        screen.ShowMainMenu()
        Detail(screen).SettingBinding(CType(screen.PGCMSMTMaster, GCMSMTMaster))
        TransList(screen).ClearTransactionList()
        Return screen
    End Function

    ''' <summary>
    ''' GetProperty finds the member by name with AnyMember; a wrong name returns Nothing, and
    ''' GetValue on it throws NullReferenceException, which fails the test at that point.
    ''' </summary>
    Private Shared Function Part(Of T)(ByVal target As Object, ByVal name As String) As T
        Return CType(target.GetType().GetProperty(name, AnyMember).GetValue(target, Nothing), T)
    End Function

    Private Shared Function MainMenu(ByVal screen As frmGCMSMTBase) As ucGCMSMTMainMenu
        Return Part(Of ucGCMSMTMainMenu)(screen, "UcGCMSMTMainMenu1")
    End Function

    Private Shared Function TransList(ByVal screen As frmGCMSMTBase) As ucGCMSMTTransList
        Return Part(Of ucGCMSMTTransList)(screen, "UcGCMSMTTransList1")
    End Function

    Private Shared Function Detail(ByVal screen As frmGCMSMTBase) As ucGCMSMTTransDetail
        Return Part(Of ucGCMSMTTransDetail)(screen, "UcGCMSMTTransDetail1")
    End Function

    ''' <summary>
    ''' The handler is invoked directly, with the target as sender and EventArgs.Empty, so neither
    ''' the button nor its enabled state takes part.
    ''' </summary>
    Private Shared Sub Click(ByVal target As Object, ByVal handler As String)
        target.GetType().GetMethod(handler, AnyMember).Invoke(target, New Object() {target, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' New on the list, the fields a user keys in, then OK on the detail screen.
    ''' </summary>
    Private Sub EnterTransaction(ByVal screen As frmGCMSMTBase, ByVal reference As String, ByVal amount As String)
        ' New switches to the detail control, docked Fill; Current on its BindingSource is the new
        ' transaction, and the fields a user keys in are copied onto it from ValidTransaction,
        ' with the bank option flags left as the screen set them.
        Click(TransList(screen), "btnNew_Click")
        Assert.Equal(DockStyle.Fill, Detail(screen).Dock)
        Dim trans As GCMSMTTransactionDetail = CType(Part(Of BindingSource)(Detail(screen), "GCMSMTTransactionDetailBindingSource").Current, GCMSMTTransactionDetail)
        Dim filled As GCMSMTTransactionDetail = GCMSMTTests.ValidTransaction()
        trans.SettlementAccNoAndName = filled.SettlementAccNoAndName
        trans.SettlementAccNo = filled.SettlementAccNo
        trans.SettlementAccCurrency = filled.SettlementAccCurrency
        trans.ValueDate = filled.ValueDate
        trans.SectorSelection = filled.SectorSelection
        trans.Currency = filled.Currency
        trans.BeneficiaryName1 = filled.BeneficiaryName1
        trans.BankCharges = filled.BankCharges
        ' The reference and amount come from the caller, so tests can enter distinct transactions
        ' or an empty amount that the rules refuse.
        trans.CustomerReference = reference
        trans.RemitAmount = amount
        ' On success the list is shown again (asserted in
        ' TransactionList_CreateSaveEditAndDelete); on refusal the detail control stays Fill and a
        ' box appears, which the timer closes.
        Click(Detail(screen), "btnOK_Click")
    End Sub

    Private Function SavedFiles() As String()
        ' Only files starting with the INI prefix GCMSMT are listed, and sorting by name keeps
        ' index 0 the same file between calls.
        Dim files() As String = Directory.GetFiles(Path.Combine(_dir, "GCMS-MT", "Save"), "GCMSMT*")
        Array.Sort(files)
        Return files
    End Function

    <Fact>
    Public Sub Screen_OpensWithTheMastersInItsCombos()
        Dim screen As frmGCMSMTBase = OpenScreen()

        Dim master As GCMSMTMaster = CType(screen.PGCMSMTMaster, GCMSMTMaster)
        Assert.Equal("GCMSMT", screen.PSaveFilePrefix)
        ' Three currency rows and two settlement and template rows each: every table holds one row
        ' more than its master file has lines.
        Assert.Equal(3, master.PCurrencyDT.Rows.Count)
        Assert.Equal(2, master.PSettlementDT.Rows.Count)
        Assert.Equal(2, master.PTransactionTemplateDT.Rows.Count)
        Assert.Equal(3, Part(Of ComboBox)(Detail(screen), "CurrencyComboBox").Items.Count)
        Assert.Equal(2, Part(Of ComboBox)(Detail(screen), "SettlementAccNoAndNameComboBox").Items.Count)
        Assert.Empty(_modalTexts)
    End Sub

    <Theory>
    <InlineData("Offline_remitcurrency*", "E04000120")>
    <InlineData("Offline_settlement000*", "E04000090")>
    Public Sub Screen_MissingCompulsoryMasterFileIsReported(ByVal pattern As String, ByVal messageId As String)
        ' Each case deletes one compulsory master file (currency, or settlement through the
        ' pattern "Offline_settlement000*") before the screen opens.
        For Each f As String In Directory.GetFiles(Path.Combine(_dir, "GCMS-MT", "Master"), pattern)
            File.Delete(f)
        Next
        Dim expected As String = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly).GetString(messageId)

        ' The throw comes from inside OpenScreen; the screen it built is already in _forms, so
        ' Dispose still frees it.
        Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() OpenScreen())

        Assert.Equal(expected, ex.Message)
    End Sub

    <Fact>
    Public Sub TransactionList_CreateSaveEditAndDelete()
        Dim screen As frmGCMSMTBase = OpenScreen()
        Dim list As ucGCMSMTTransList = TransList(screen)

        ' Create: two transactions entered and saved.
        Click(MainMenu(screen), "btnMainCreate_Click")
        ' Create shows the transaction list docked Fill, ready for New.
        Assert.Equal(DockStyle.Fill, list.Dock)
        EnterTransaction(screen, "REF001", "100.00")
        EnterTransaction(screen, "REF002", "200.00")
        Assert.Equal(DockStyle.Fill, list.Dock)
        ' After entering, the list is dirty and sequences run "1", "2" in the order the
        ' transactions were keyed.
        Assert.True(list.PColDirty)
        Assert.Equal(New String() {"1", "2"}, list.PTransactionCollection.Select(Function(t) t.Sequenc).ToArray())
        ' Saving writes one file per transaction (two here) and clears the dirty flag.
        list.SaveTransactionList()
        Assert.False(list.PColDirty)
        Assert.Equal(2, SavedFiles().Length)
        ' The day's log is named yyyyMMdd.log formatted with the en-US culture, and the path of
        ' the first saved file must appear in what ReadActivityLog returns for BKMASTER.
        Dim todayLog As String = DateTime.Now.ToString("yyyyMMdd", HelperModule.enUSCulture) & ".log"
        Assert.Contains(SavedFiles()(0), HelperModule.ReadActivityLog(todayLog, False, "BKMASTER"))
        Click(list, "btnBack_Click")
        Assert.Equal(DockStyle.Fill, MainMenu(screen).Dock)

        ' Edit: what was saved is listed again; one is changed, the other deleted.
        Dim reopened As frmGCMSMTBase = OpenScreen()
        ' A second screen reads the same Save folder, and Edit lists the saved transactions in
        ' file order, REF001 then REF002.
        Click(MainMenu(reopened), "btnMainEdit_Click")
        Dim editList As ucGCMSMTTransList = TransList(reopened)
        Assert.Equal(DockStyle.Fill, editList.Dock)
        Assert.Equal(New String() {"REF001", "REF002"}, editList.PTransactionCollection.Select(Function(t) t.CustomerReference).ToArray())

        ' Setting Position selects the row that btnEdit_Click edits; the amount is changed on the
        ' bound object and confirmed with OK.
        Part(Of BindingSource)(editList, "GCMSMTTransactionDetailCollectionBindingSource").Position = 0
        Click(editList, "btnEdit_Click")
        Dim edited As GCMSMTTransactionDetail = CType(Part(Of BindingSource)(Detail(reopened), "GCMSMTTransactionDetailBindingSource").Current, GCMSMTTransactionDetail)
        edited.RemitAmount = "150.00"
        Click(Detail(reopened), "btnOK_Click")
        Part(Of BindingSource)(editList, "GCMSMTTransactionDetailCollectionBindingSource").Position = 1
        ' Position 1 selects REF002 for deletion; after the save only one file remains, so a save
        ' leaves the folder matching the list rather than only adding files.
        editList.DeleteCurrentTransaction()
        editList.SaveTransactionList()

        Dim files() As String = SavedFiles()
        Assert.Equal(1, files.Length)
        Dim saved As New GCMSMTTransactionDetail
        saved.LoadFromFile(files(0))
        Assert.Equal("REF001", saved.CustomerReference)
        Assert.Equal("150.00", saved.RemitAmount)
        Assert.Empty(_modalTexts)
    End Sub

    <Fact>
    Public Sub Detail_TemplatePickedAfterAnotherOptionSetsItsOptionBankAndChargesAccount()
        ' A 47-field row, matching the width of the T01 line; the two groups at indexes 12, 13, 17
        ' and 20, 21, 25 each carry BANK A, MAIN and D, and index 42 carries the charges account.
        Dim row(46) As String
        row(0) = "T02" : row(1) = "1234567" : row(20) = "BANK A" : row(21) = "MAIN" : row(25) = "D" : row(42) = "1234567"
        row(12) = "BANK A" : row(13) = "MAIN" : row(17) = "D"
        ' The T02 line is appended after T01 before the screen opens, so LoadMasterFiles reads
        ' both.
        File.AppendAllLines(Path.Combine(_dir, "GCMS-MT", "Master", "Offline_template00001a.txt"), {String.Join(",", row)})
        Dim screen As frmGCMSMTBase = OpenScreen()
        Click(MainMenu(screen), "btnMainCreate_Click")
        Click(TransList(screen), "btnNew_Click")
        Dim trans As GCMSMTTransactionDetail = CType(Part(Of BindingSource)(Detail(screen), "GCMSMTTransactionDetailBindingSource").Current, GCMSMTTransactionDetail)
        ' Option A is chosen first on both bank groups, so the asserts prove that the template
        ' switches the selection to D rather than finding it already set.
        Part(Of RadioButton)(Detail(screen), "BeneficiaryBankOptionARadioButton").Checked = True
        Part(Of RadioButton)(Detail(screen), "IntermediaryBankOptionARadioButton").Checked = True

        Dim templates As ComboBox = Part(Of ComboBox)(Detail(screen), "TemplateIDComboBox")
        ' Setting SelectedIndex from code does not raise SelectionChangeCommitted, which fires
        ' only for user changes, so the handler is invoked directly afterwards.
        templates.SelectedIndex = templates.FindStringExact("T02")
        Click(Detail(screen), "cmbxTemplateID_SelectionChangeCommitted")

        ' The bank fields read "BANK A - MAIN" (name and branch joined by " - "), and ChargesAcc
        ' takes "1234567" from the template row.
        Assert.True(Part(Of RadioButton)(Detail(screen), "BeneficiaryBankOptionDRadioButton").Checked)
        Assert.Equal("BANK A - MAIN", trans.BeneficiaryBankAndBranch)
        Assert.Equal("BANK A - MAIN", trans.IntermediaryBankAndBranch)
        Assert.Equal("1234567", trans.ChargesAcc)
    End Sub

    <Fact>
    Public Sub TransactionList_EditWithNothingSavedIsReported()
        Dim screen As frmGCMSMTBase = OpenScreen()
        Dim status As Boolean = True

        ' With nothing in the Save folder the call throws, and status, passed in as True, comes
        ' back False, so the method sets its ByRef flag before it throws.
        Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() TransList(screen).PopulateTransactionList(status))

        Assert.False(status)
        Assert.Contains("No saved transaction found.", ex.Message)
    End Sub

    <Fact>
    Public Sub DetailScreen_RefusesATransactionMissingAMandatoryField()
        Dim screen As frmGCMSMTBase = OpenScreen()
        Click(MainMenu(screen), "btnMainCreate_Click")

        ' An empty amount is refused on OK: the detail control stays docked Fill, and the closed
        ' box's text holds the required message.
        EnterTransaction(screen, "REF001", "")

        Assert.Equal(DockStyle.Fill, Detail(screen).Dock)
        Assert.Contains(_modalTexts, Function(t) t.Contains("Remittance Amount is required."))
    End Sub

    <Fact>
    Public Sub Exit_ClosesTheScreenAfterATransactionWasKeyed()
        Dim screen As frmGCMSMTBase = OpenScreen()
        ' Shown, as Mono validates on close only then; OpenScreen did the work of Load.
        GetType(Form).GetEvent("Load").RemoveEventHandler(screen, [Delegate].CreateDelegate(GetType(EventHandler), screen, "frmGCMSMTBase_Load"))
        screen.Show()
        ' PerformClick goes through the real buttons, so their event wiring counts, unlike the
        ' Click helper that calls handlers by name.
        Part(Of Button)(MainMenu(screen), "btnMainCreate").PerformClick()
        EnterTransaction(screen, "REF001", "100.00")
        Part(Of Button)(TransList(screen), "btnSave").PerformClick()
        Part(Of Button)(TransList(screen), "btnBack").PerformClick()

        Part(Of Button)(MainMenu(screen), "btnMainExit").PerformClick()

        ' After the transaction is saved, Exit must close and dispose the form; the failure
        ' message joins the texts of any boxes that appeared so a blocking prompt shows in the
        ' output.
        Assert.True(screen.IsDisposed, String.Join(" // ", _modalTexts))
    End Sub

End Class
