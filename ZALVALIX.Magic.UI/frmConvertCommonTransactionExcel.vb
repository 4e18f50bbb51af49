' Provides a form that gathers the settings for converting an Excel transaction file through a
' common template, then opens a preview of the result. Leaving the common template combo box loads
' the template detail and master template list that Preview needs. Picking or dropping a source
' file fills the worksheet list. Preview validates the fields, may show a hash confirmation, and
' builds a BaseFileFormat object for the master template's output format. For certain master
' template names it first checks that the bank-holiday and IFSC XML files exist beside the
' executable and are current, and prompts through frmValOptions if not; two counters on the form
' and several shared HelperModule values carry that state between clicks and into the conversion
' code.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
''' <summary>
''' To convert from Excel to other Excel File formsts
''' </summary>
''' <remarks></remarks>
Public Class frmConvertCommonTransactionExcel

    ''' <summary>
    ''' Template detail loaded when the common template combo loses focus. Preview reads bank-field
    ''' sample values from it, passes it to the preview form, and exits silently while it is
    ''' Nothing.
    ''' </summary>
    Dim _datamodel As MAGIC.CommonTemplate.CommonTemplateExcelDetail
    ''' <summary>
    ''' Master template list loaded together with _datamodel. Its OutputFormat picks the file-format
    ''' class, decides the hash prompt and decides whether the value-date controls are usable.
    ''' </summary>
    Dim _masterTemplateList As MAGIC.MasterTemplate.MasterTemplateList
    ''' <summary>
    ''' Format object handed in by SetData or rebuilt on every Preview click; it carries the form's
    ''' values to the preview form.
    ''' </summary>
    Dim _objPreview As MAGIC.FileFormat.BaseFileFormat

    ''' <summary>
    ''' Shared reader for the numbered error-message strings, taken from the assembly that holds the
    ''' exception manager.
    ''' </summary>
    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

    Private Sub frmConvertCommonTransactionExcel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Try
            ' Counters start fresh on every load. A value of -1 for a reference file means no
            ' check has been settled yet, so the first Preview looks at BankHolidayPC.xml and
            ' IFSCPC.xml.
            nbFrmValOptionFormShow.Number = 0
            nbIFSCSelectoin.Number = -1
            nbBKHolidaySelection.Number = -1

            ' The binding source supplies the combo's items; its Current entry is what Preview and
            ' the LostFocus handler read as the selected template.
            Me.commonTemplateBindingSource.DataSource = MAGIC.CommonTemplate.CommonTemplateModule.ListAllExcelCommonTemplates()
            ' No template is preselected, so the master template name stays blank until the user
            ' picks one and leaves the combo.
            Me.CommonTemplateNameComboBox.SelectedIndex = -1
            Me.MasterTemplateNameTextBox.Clear()
            ' The save folder round-trips through user settings: it is read here and written back
            ' when the form closes.
            Me.SaveLocationTextBox.Text = My.Settings.ConvertCommonFolder
            Me.UseValueDateCheckBox.Checked = False
            ' Value date stays off until a template whose output format allows it is chosen.
            Me.ValueDatePicker.Enabled = False

        Catch ex As Exception
            MAGIC.Common.ZALVALIXExceptionManager.LogAndShowError("Error loading Excel Template : ", ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the controls from an existing format object so earlier settings can be shown again.
    ''' It does not load _datamodel or _masterTemplateList; that still happens only when the
    ''' template combo loses focus.
    ''' </summary>
    Public Sub SetData(ByRef objPreview As MAGIC.FileFormat.BaseFileFormat)
        Try
            _objPreview = objPreview

            Me.CommonTemplateNameComboBox.SelectedValue = _objPreview.CommonTemplateName

            Me.MasterTemplateNameTextBox.Text = _objPreview.MasterTemplateName
            Me.SourceFileNameTextBox.Text = _objPreview.SourceFileName
            ' Worksheet names must be loaded from the source file before the worksheet value is
            ' selected, or there would be no item to match.
            Me.PopulateWorksheetNames()
            Me.worksheetComboBox.SelectedValue = _objPreview.WorksheetName
            Me.worksheetComboBox.SelectedText = _objPreview.WorksheetName
            Me.TransactionEndRowTextBox.Text = _objPreview.TransactionEndRow
            Me.SaveLocationTextBox.Text = _objPreview.SaveLocation
            Me.ValueDatePicker.Value = _objPreview.ValueDate
            ' The value-date flag is cleared here even though the date itself is restored.
            Me.UseValueDateCheckBox.Checked = False
        Catch ex As Exception
            MAGIC.Common.ZALVALIXExceptionManager.LogAndShowError("Error loading Excel Template : ", ex.Message.ToString)
        End Try
    End Sub

    Private Sub frmConvertCommonTransactionExcel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


        ' Saves whatever folder is in the box, even one typed by hand, so it becomes the default
        ' next time.
        My.Settings.ConvertCommonFolder = Me.SaveLocationTextBox.Text
        My.Settings.Save()

    End Sub

    Private Sub SourceFileNameTextBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileNameTextBox.DragDrop
        Dim file As String = ""
        Me.SourceFileNameTextBox.Focus()

        ' Only the first dropped item that exists as a file is taken; folders and any further
        ' files are ignored.
        Dim doco() As String = e.Data.GetData(DataFormats.FileDrop, True)
        For Each s As String In doco
            If IO.File.Exists(s) Then
                file = s
                Exit For
            End If
        Next

        ' The extension test is case-sensitive, so a name ending in ".XLSX" is rejected along with
        ' non-Excel files, and an empty result also leaves here.
        If Not (file.EndsWith(".xls") Or file.EndsWith(".xlsx")) Then
            Exit Sub
        End If

        If file <> "" Then
            Me.SourceFileNameTextBox.Text = file
            PopulateWorksheetNames()
        End If

    End Sub

    Private Sub SourceFileNameTextBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileNameTextBox.DragEnter

        ' Unless an effect is set here, the drop is refused and DragDrop is never raised.
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.All
        End If

    End Sub
    ''' <summary>
    ''' Reads the sheet names of the file named in the source box and binds them to the worksheet
    ''' combo, selecting the first sheet. Both display and value use the WorksheetName column.
    ''' </summary>
    Private Sub PopulateWorksheetNames()
        Try


            Dim dt As Data.DataTable
            dt = MAGIC.CommonTemplate.ExcelHelperModule.GetWorksheetNames(Me.SourceFileNameTextBox.Text.Trim)

            If dt IsNot Nothing Then
                worksheetBindingSource.DataSource = dt
                worksheetComboBox.DisplayMember = "WorksheetName"
                worksheetComboBox.ValueMember = "WorksheetName"
                ' An empty table makes Rows(0) throw; the Catch below shows the error, and the
                ' combo stays bound to the empty table.
                worksheetComboBox.SelectedValue = dt.Rows(0).Item(0)
            End If

        Catch ex As Exception
            MAGIC.Common.ZALVALIXExceptionManager.LogAndShowError("Error population Worksheet Names : ", ex.Message.ToString)
        End Try
    End Sub

    Private Sub btnBrowseSourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSourceFile.Click

        Dim dialogResult As DialogResult
        ' Filter index 1 makes .xlsx the default choice; .xls is the second entry.
        OpenFileDialog1.Filter = "Excel Files (*.xlsx)|*.xlsx|Excel 97-2003 Files (*.xls)|*.xls"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.DefaultExt = "xlsx"

        dialogResult = OpenFileDialog1.ShowDialog()

        If dialogResult = System.Windows.Forms.DialogResult.OK Then
            SourceFileNameTextBox.Text = OpenFileDialog1.FileName
            ' Picking a file refreshes the worksheet list at once, just as a drag and drop does.
            PopulateWorksheetNames()

        End If
    End Sub

    Private Sub btnBrowseSaveLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSaveLocation.Click

        Dim folderForm As Windows.Forms.FolderBrowserDialog = New FolderBrowserDialog
        Dim dialogResult As System.Windows.Forms.DialogResult
        ' The dialog opens at the last saved folder from settings, not at the text box's current
        ' value.
        FolderBrowserDialog1.SelectedPath = My.Settings.ConvertCommonFolder
        dialogResult = FolderBrowserDialog1.ShowDialog()

        If dialogResult = System.Windows.Forms.DialogResult.OK Then
            SaveLocationTextBox.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Builds the format object from the form and opens the preview. Most guards return quietly;
    ''' field validation and a missing output format show messages. For some master templates it may
    ''' instead stop to show frmValOptions, and Preview must then be pressed again.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click

        Dim obj As MAGIC.CommonTemplate.CommonTemplateExcelList
        Dim output As Integer
        Me.Cursor = Cursors.WaitCursor
        ' Application folder; both reference XML file names are appended straight to it.
        Dim path As String = System.AppDomain.CurrentDomain.BaseDirectory


        Try

            If Not IsFieldValid() Then Exit Sub

            ' Both objects are set only by the combo's LostFocus handler, so Preview does nothing
            ' until a template has been chosen that way.
            If _masterTemplateList Is Nothing Then Exit Sub
            If _datamodel Is Nothing Then Exit Sub

            If _masterTemplateList.OutputFormat Is Nothing Then
                MessageBox.Show(MsgReader.GetString("E02000020"), "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub

            End If

            ' Returns False only when the hash dialog was cancelled.
            If Not ShowHash() Then Exit Sub

            If Me.CommonTemplateNameComboBox.SelectedIndex = -1 Then Exit Sub
            If Me.commonTemplateBindingSource Is Nothing Then Exit Sub
            ' Current is the entry the binding source points at, which follows the combo
            ' selection.
            obj = Me.commonTemplateBindingSource.Current

            If obj Is Nothing Then Exit Sub

            ' The output format string from the master template list decides which BaseFileFormat
            ' object is created.
            Me._objPreview = BaseFileFormat.CreateFileFormat(_masterTemplateList.OutputFormat)
            Me._objPreview.CommonTemplateName = obj.CommonTemplate
            Me._objPreview.MasterTemplateName = obj.OutputTemplate
            If _objPreview Is Nothing Then Exit Sub

            Me._objPreview.SourceFormat = "EXCEL"

            ' These replace the names just copied from the binding-source entry, so the combo
            ' value and the text box decide what the object carries.
            Me._objPreview.CommonTemplateName = CType(Me.CommonTemplateNameComboBox.SelectedValue, String)

            Me._objPreview.MasterTemplateName = Me.MasterTemplateNameTextBox.Text
            Me._objPreview.SourceFileName = Me.SourceFileNameTextBox.Text
            Me._objPreview.WorksheetName = CType(Me.worksheetComboBox.SelectedValue, String)
            Me._objPreview.ValueDate = Me.ValueDatePicker.Value

            If UseValueDateCheckBox.Checked = True Then
                Me._objPreview.UseValueDate = True
            Else
                Me._objPreview.UseValueDate = False
            End If

            ' If the control's number does not parse as an Integer, TransactionEndRow keeps the
            ' value the new object was created with.
            If Integer.TryParse(TransactionEndRowTextBox.Number.ToString, output) Then
                Me._objPreview.TransactionEndRow = output

            End If
            Me._objPreview.SaveLocation = Me.SaveLocationTextBox.Text


            ' Any exception from the format object's own checks goes to the outer handler, which
            ' logs and shows it; the preview is then not opened.
            Me._objPreview.ValidateBeforeConversion()

            ' Three master templates need both the IFSC and bank-holiday reference files. This
            ' branch checks the bank-holiday file for being missing, then the IFSC file, then each
            ' one for being out of date, stopping at the first problem.
            If Me.MasterTemplateNameTextBox.Text.Equals("Omakase Funds Transfer", StringComparison.InvariantCultureIgnoreCase) _
           OrElse Me.MasterTemplateNameTextBox.Text.Equals("GCMS Plus - India", StringComparison.InvariantCultureIgnoreCase) _
           OrElse Me.MasterTemplateNameTextBox.Text.Equals("GCMS Plus ISO - INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                Dim IFSCBankField As MAGIC.CommonTemplate.MapBankField = New MAGIC.CommonTemplate.MapBankField()

                ' Which bank-field positions hold the two URLs depends on the master template: 46
                ' and 47, 138 and 139, or 32 and 33. The first of each pair feeds IFSCURL and the
                ' second feeds BKHOLIDAYSURL.
                If Me.MasterTemplateNameTextBox.Text.ToUpper = "GCMS PLUS - INDIA" Then
                    IFSCBankField = _datamodel.MapBankFields(46)
                ElseIf Me.MasterTemplateNameTextBox.Text.ToUpper = "GCMS PLUS ISO - INDIA" Then
                    IFSCBankField = _datamodel.MapBankFields.Item(138)
                Else
                    IFSCBankField = _datamodel.MapBankFields(32)
                End If

                ' The sample value goes into shared HelperModule state, where code outside this
                ' form can read it.
                MAGIC.Common.HelperModule.IFSCURL = IFSCBankField.BankSampleValue


                If Me.MasterTemplateNameTextBox.Text.ToUpper = "GCMS PLUS - INDIA" Then
                    IFSCBankField = _datamodel.MapBankFields(47)
                ElseIf Me.MasterTemplateNameTextBox.Text.ToUpper = "GCMS PLUS ISO - INDIA" Then
                    IFSCBankField = _datamodel.MapBankFields.Item(139)
                Else
                    IFSCBankField = _datamodel.MapBankFields(33)
                End If

                MAGIC.Common.HelperModule.BKHOLIDAYSURL = IFSCBankField.BankSampleValue

                Try
                    Dim bFoundBank, bFoundIFSC As Boolean
                    ' A missing file is reported only while its counter is still -1. Once the
                    ' counter holds another value, the missing file is let through and checking
                    ' moves on.
                    If Not System.IO.File.Exists(path & "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then

                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is not found under (" & path & ") folder." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-BHDY"
                            frmValOptions.rbContinue.Enabled = False
                            'To ensure navigate to html with formput settings
                            frmValOptions.callerform = "XLS"
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            ' Shown without waiting, and Preview stops. The counter is still -1,
                            ' so the next Preview repeats this check unless something else has
                            ' changed it.
                            frmValOptions.Show()

                            Exit Sub
                        End If
                    Else
                        bFoundBank = True
                    End If
                    If Not System.IO.File.Exists(path & "IFSCPC.xml") Then
                        If nbIFSCSelectoin.Number = -1 Then
                            frmValOptions.llbIFSC.Enabled = True
                            frmValOptions.llbBkHolidays.Enabled = False
                            frmValOptions.rbSelection.Text = "IFSCPC.xml file is not found under (" & path & ")." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-IFSC"
                            frmValOptions.rbContinue.Enabled = False
                            'To ensure navigate to html with formput settings
                            frmValOptions.callerform = "XLS"
                            frmValOptions.Text = "Validation Options > IFSC Codes"
                            frmValOptions.Show()

                            Exit Sub
                        End If
                    Else
                        bFoundIFSC = True
                    End If


                    ' An up-to-date file sets its counter to 2, and any value other than -1 skips
                    ' this check on later clicks. So the staleness check passes at most once per
                    ' form load.
                    If bFoundBank And nbBKHolidaySelection.Number = -1 Then
                        'check if it is uptodate, then 
                        If IsXMLFileOutdated("BankHolidayPC.xml") Then
                            frmValOptions.prompt_status = "BHDY"
                            'To ensure navigate to html with formput settings
                            frmValOptions.callerform = "XLS"
                            frmValOptions.rbSelection.Text = "Bank Holidays XML Data file is outdated. Please download the latest data from the following URL and put it into" & vbCrLf & " '" & System.AppDomain.CurrentDomain.BaseDirectory & "' folder."
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            ' Unlike the missing-file prompts this one is modal, and Preview still
                            ' stops once it closes.
                            frmValOptions.ShowDialog()
                            Exit Sub
                        Else
                            nbBKHolidaySelection.Number = 2
                        End If

                    End If
                    If bFoundIFSC And nbIFSCSelectoin.Number = -1 Then
                        'check if it is uptodate, then 
                        If IsXMLFileOutdated("IFSCPC.xml") Then
                            frmValOptions.prompt_status = "IFSC"
                            'To ensure navigate to html with formput settings
                            frmValOptions.callerform = "XLS"
                            frmValOptions.rbSelection.Text = "IFSC Codes XML Data file is outdated. Please download the latest data from the following URL and put it into" & vbCrLf & " '" & System.AppDomain.CurrentDomain.BaseDirectory & "' folder."
                            frmValOptions.llbIFSC.Enabled = True
                            frmValOptions.llbBkHolidays.Enabled = False
                            frmValOptions.Text = "Validation Options > IFSC Codes"
                            frmValOptions.ShowDialog()
                            Exit Sub
                        Else
                            nbIFSCSelectoin.Number = 2
                        End If
                    End If


                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
                ' Neither counter can be -1 when this line is reached. A -1 counter either led to
                ' a prompt and a return, or was set to 2. The values are published to shared
                ' HelperModule state for the conversion code.
                MAGIC.Common.HelperModule.BKHDAYSelection = CInt(nbBKHolidaySelection.Number)
                MAGIC.Common.HelperModule.IFSSelection = CInt(nbIFSCSelectoin.Number)

            ElseIf Me.MasterTemplateNameTextBox.Text.Equals("Omakase Custom Duty 2", StringComparison.InvariantCultureIgnoreCase) OrElse Me.MasterTemplateNameTextBox.Text.Equals("Omakase Cheque Printing 2", StringComparison.InvariantCultureIgnoreCase) Then
                Dim BankHolidayBankField As MAGIC.CommonTemplate.MapBankField = New MAGIC.CommonTemplate.MapBankField()

                BankHolidayBankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("Holidays URL"))

                MAGIC.Common.HelperModule.BKHOLIDAYSURL = BankHolidayBankField.BankSampleValue

                Try
                    Dim bFoundBank As Boolean
                    If Not System.IO.File.Exists(path & "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is not found under (" & path & ") folder." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-BHDY"
                            frmValOptions.rbContinue.Enabled = False
                            'To ensure navigate to html with formput settings
                            frmValOptions.callerform = "XLS"
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            frmValOptions.Show()

                            Exit Sub
                        End If
                    Else
                        bFoundBank = True
                    End If


                    If bFoundBank And nbBKHolidaySelection.Number = -1 Then
                        'check if it is uptodate, then 
                        If IsXMLFileOutdated("BankHolidayPC.xml") Then
                            frmValOptions.prompt_status = "BHDY"
                            'To ensure navigate to html with formput settings
                            frmValOptions.callerform = "XLS"
                            frmValOptions.rbSelection.Text = "Bank Holidays XML Data file is outdated. Please download the latest data from the following URL and put it into" & vbCrLf & " '" & System.AppDomain.CurrentDomain.BaseDirectory & "' folder."
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            frmValOptions.ShowDialog()
                            Exit Sub
                        Else
                            nbBKHolidaySelection.Number = 2
                        End If

                    End If


                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
                ' Only the bank-holiday counter is published for these templates; IFSSelection
                ' keeps whatever value it already held.
                MAGIC.Common.HelperModule.BKHDAYSelection = CInt(nbBKHolidaySelection.Number)

            ElseIf Me.MasterTemplateNameTextBox.Text.Equals("Omakase Funds Transfer Invoice", StringComparison.InvariantCultureIgnoreCase) Or Me.MasterTemplateNameTextBox.Text.Equals("INDIA_NACH", StringComparison.InvariantCultureIgnoreCase) Then
                Dim IFSCBankField As MAGIC.CommonTemplate.MapBankField = New MAGIC.CommonTemplate.MapBankField()

                IFSCBankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("IFSC Code URL"))

                MAGIC.Common.HelperModule.IFSCURL = IFSCBankField.BankSampleValue

                IFSCBankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("Holidays URL"))

                MAGIC.Common.HelperModule.BKHOLIDAYSURL = IFSCBankField.BankSampleValue

                Try
                    ' bDownloadBK and bDownloadIFSC start True and become False for each file that
                    ' needs attention; bDownload records whether any file does.
                    Dim bFoundBank, bFoundIFSC As Boolean, bDownload, bDownloadBK, bDownloadIFSC As Boolean
                    bDownload = False
                    bDownloadBK = True
                    bDownloadIFSC = True
                    If Not System.IO.File.Exists(path & "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then
                            bDownload = True
                            bDownloadBK = False
                        End If
                    Else
                        bFoundBank = True
                    End If
                    If Not System.IO.File.Exists(path & "IFSCPC.xml") Then
                        If nbIFSCSelectoin.Number = -1 Then
                            bDownload = True
                            bDownloadIFSC = False
                        End If
                    Else
                        bFoundIFSC = True
                    End If

                    ' Worked case: BankHolidayPC.xml missing and IFSCPC.xml present gives
                    ' bDownloadBK False and bDownloadIFSC True. Only the bank-holiday link is then
                    ' enabled, the text starts with "BankHolidayPC.xml file is", and the status is
                    ' "FNE-BHDY".
                    If bDownload Then
                        frmValOptions.llbIFSC.Enabled = Not bDownloadIFSC
                        frmValOptions.llbBkHolidays.Enabled = Not bDownloadBK
                        frmValOptions.rbContinue.Enabled = False
                        'To ensure navigate to html with formput settings
                        frmValOptions.callerform = "XLS"
                        frmValOptions.Text = "Validation Options > Bank Holidays & IFSC Codes"
                        ' Both links get the same vertical position; the enable flags decide which
                        ' of them can be used.
                        frmValOptions.llbIFSC.Top = 100
                        frmValOptions.llbBkHolidays.Top = 100
                        Dim promptMsg As String = ""
                        If bDownloadBK = False AndAlso bDownloadIFSC = False Then
                            promptMsg += "BankHolidayPC.xml and IFSCPC.xml files are"
                            frmValOptions.prompt_status = "FNE-BHDY-IFSC"
                        ElseIf bDownloadBK = False Then
                            promptMsg += "BankHolidayPC.xml file is"
                            frmValOptions.prompt_status = "FNE-BHDY"
                        ElseIf bDownloadIFSC = False Then
                            promptMsg += "IFSCPC.xml file is"
                            frmValOptions.prompt_status = "FNE-IFSC"
                        End If

                        frmValOptions.rbSelection.Text = promptMsg & " not found under (" & path & ")." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                        frmValOptions.Show()

                        Exit Sub

                    ElseIf bFoundBank And nbBKHolidaySelection.Number = -1 Then
                        'check if it is uptodate, then 
                        If IsXMLFileOutdated("BankHolidayPC.xml") Then
                            bDownload = True
                            bDownloadBK = False
                        Else
                            nbBKHolidaySelection.Number = 2
                        End If

                    End If
                    If bFoundIFSC And nbIFSCSelectoin.Number = -1 Then
                        'check if it is uptodate, then 
                        If IsXMLFileOutdated("IFSCPC.xml") Then

                            bDownload = True
                            bDownloadIFSC = False
                        Else
                            nbIFSCSelectoin.Number = 2
                        End If
                    End If
                    ' If both files are outdated, both flags are False; this gives status
                    ' "BHDY-IFSC" and a single modal prompt naming both files.
                    If bDownload Then
                        frmValOptions.llbIFSC.Enabled = Not bDownloadIFSC
                        frmValOptions.llbBkHolidays.Enabled = Not bDownloadBK
                        'To ensure navigate to html with formput settings
                        frmValOptions.callerform = "XLS"
                        frmValOptions.Text = "Validation Options > Bank Holidays & IFSC Codes"
                        frmValOptions.llbIFSC.Top = 100
                        frmValOptions.llbBkHolidays.Top = 100
                        Dim promptMsg As String = ""
                        If bDownloadBK = False AndAlso bDownloadIFSC = False Then
                            promptMsg += "Bank Holidays and IFSC Codes XML files are"
                            frmValOptions.prompt_status = "BHDY-IFSC"
                        ElseIf bDownloadBK = False Then
                            promptMsg += "Bank Holidays XML file is"
                            frmValOptions.prompt_status = "BHDY"
                        ElseIf bDownloadIFSC = False Then
                            promptMsg += "IFSC Codes XML file is"
                            frmValOptions.prompt_status = "IFSC"
                        End If

                        frmValOptions.rbSelection.Text = promptMsg & " outdated." & vbCrLf & "Please download the latest data from the following URL and put it into '" & System.AppDomain.CurrentDomain.BaseDirectory & "' folder."
                        frmValOptions.ShowDialog()
                        Exit Sub
                    End If

                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
                MAGIC.Common.HelperModule.BKHDAYSelection = CInt(nbBKHolidaySelection.Number)
                MAGIC.Common.HelperModule.IFSSelection = CInt(nbIFSCSelectoin.Number)

            End If


            frmPreview.ShowPreview(_datamodel, _masterTemplateList, False, Nothing, Me._objPreview)

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Common.ZALVALIXExceptionManager.LogAndShowError("Error on Preview : ", ex.Message)
            Me.Cursor = Cursors.Default
        Finally
            ' Restores the cursor on every path, including the early Exit Sub returns that skip
            ' the lines above.
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Leaving the template combo loads the template detail and master list that Preview depends
    ''' on. It also sets the value-date controls from the master template's output format.
    ''' </summary>
    Private Sub CommonTemplateNameComboBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonTemplateNameComboBox.LostFocus
        Try
            ' Cleared first, so a failed or empty selection leaves no stale master name behind.
            MasterTemplateNameTextBox.Text = ""
            Me.UseValueDateCheckBox.Checked = False
            If Me.CommonTemplateNameComboBox.SelectedIndex = -1 Then Exit Sub
            If Me.commonTemplateBindingSource Is Nothing Then Exit Sub
            Dim obj As MAGIC.CommonTemplate.CommonTemplateExcelList = Me.commonTemplateBindingSource.Current
            If obj Is Nothing Then Exit Sub

            Me.MasterTemplateNameTextBox.Text = obj.OutputTemplate
            ' The same master name is published to two shared HelperModule fields for use outside
            ' this form.
            ZALVALIX.MAGIC.Common.HelperModule.GIROMSTName = MasterTemplateNameTextBox.Text
            ZALVALIX.MAGIC.Common.HelperModule.OFTMSTName = MasterTemplateNameTextBox.Text
            _datamodel = ZALVALIX.MAGIC.CommonTemplate.CommonTemplateModule.LoadExcelCommonTemplate(obj.CommonTemplate)
            _masterTemplateList = ZALVALIX.MAGIC.CommonTemplate.CommonTemplateModule.GetMasterTemplateList(obj.OutputTemplate)

            ' With no output format, the value-date controls keep their previous state.
            If _masterTemplateList.OutputFormat Is Nothing Then Exit Sub

            If ConversionModule.DisableValueDateControl(_masterTemplateList.OutputFormat) = True Then
                ValueDatePicker.Enabled = False
                UseValueDateCheckBox.Enabled = False
                UseValueDateCheckBox.Checked = False
            Else
                ValueDatePicker.Enabled = True
                UseValueDateCheckBox.Enabled = True
                ' Where a value date is allowed, the checkbox default comes from the master
                ' template list instead of staying off.
                UseValueDateCheckBox.Checked = ConversionModule.ValueDateChecked(_masterTemplateList)
            End If

        Catch ex As Exception
            ' Errors here appear in a plain message box without logging, unlike the other
            ' handlers.
            MessageBox.Show(ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' The picker is usable only while the checkbox is ticked; in Preview, the checkbox state alone
    ''' sets UseValueDate.
    ''' </summary>
    Private Sub UseValueDateCheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseValueDateCheckBox.Click
        If UseValueDateCheckBox.Checked = True Then
            ValueDatePicker.Enabled = True

        Else
            ValueDatePicker.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Collects a message for every empty required field instead of stopping at the first, then
    ''' logs and shows them together. Returns True only when none were found.
    ''' </summary>
    Private Function IsFieldValid() As Boolean


        Dim errormsg As String = String.Empty

        If Me.CommonTemplateNameComboBox.Text = String.Empty Then

            errormsg = errormsg + String.Format(MsgReader.GetString("E00000050"), "Common Template Name") + vbCrLf
        End If


        If Me.SourceFileNameTextBox.Text = String.Empty Then
            errormsg = errormsg + String.Format(MsgReader.GetString("E00000050"), "Source File Name") + vbCrLf
        End If

        If Me.worksheetComboBox.Text = String.Empty Then
            errormsg = errormsg + String.Format(MsgReader.GetString("E00000050"), "Worksheet Name") + vbCrLf
        End If

        ' An end row of 0 gets its own message; any other number passes.
        If Not Me.TransactionEndRowTextBox.Number.ToString.Trim = String.Empty Then
            If Me.TransactionEndRowTextBox.Number = 0 Then
                errormsg = errormsg + String.Format(MsgReader.GetString("E03010030"), "Transaction Ends at Row") + vbCrLf
            End If
        End If

        If Me.SaveLocationTextBox.Text = String.Empty Then
            errormsg = errormsg + String.Format(MsgReader.GetString("E00000050"), "Save Location") + vbCrLf
        End If

        If errormsg = String.Empty Then
            Return True
        Else
            MAGIC.Common.ZALVALIXExceptionManager.LogAndShowError("Error on Preview : ", errormsg)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Shows the source file's hash and lets the user cancel, but only when the output format
    ''' matches GCMSFormat.OutputFormatString and the GCMSHashing setting is exactly the string
    ''' "True". Every other case returns True.
    ''' </summary>
    Private Function ShowHash() As Boolean
        If _masterTemplateList.OutputFormat = MAGIC.FileFormat.GCMSFormat.OutputFormatString AndAlso My.Settings.GCMSHashing = "True" Then

            Using frmGCMSHashingView As New frmGCMSHashingView
                frmGCMSHashingView.GetHash(SourceFileNameTextBox.Text)

                ' Only Cancel stops Preview; any other result continues. The Using block disposes
                ' the dialog afterwards.
                If frmGCMSHashingView.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End Using
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reads the first date marker in a reference XML file in the application folder and decides
    ''' whether the file is out of date. The two file kinds use different markers and rules.
    ''' </summary>
    Private Function IsXMLFileOutdated(ByVal fn As String) As Boolean

        Dim bOutdated As Boolean
        Dim Parent As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim path As String = Parent & fn
        Dim strYear As String = ""
        Dim iNowYear As Integer = 0
        Dim trueDate As Date = New Date()
        Dim nowDate As Date = New Date()
        Dim searchdone As Boolean = False
        Dim xmlReader As System.Xml.XmlTextReader = Nothing
        Try
            bOutdated = False
            xmlReader = New System.Xml.XmlTextReader(path)
            ' With no resolver, the reader does not fetch external resources that the file refers
            ' to.
            xmlReader.XmlResolver = Nothing
            ' Stops at the first match: the LastUpdate element for IFSCPC.xml, or the Date
            ' attribute of the first holiday element for any other file name.
            While (xmlReader.Read) And Not searchdone
                If fn.ToUpper.Equals("IFSCPC.XML") Then
                    If xmlReader.Name.ToString = "LastUpdate" Then
                        strYear = Trim(xmlReader.ReadString())
                        searchdone = True
                        Exit While
                    End If
                Else
                    If xmlReader.Name.ToString = "holiday" Then
                        If xmlReader.HasAttributes Then

                            While xmlReader.MoveToNextAttribute
                                If xmlReader.Name = "Date" Then
                                    strYear = xmlReader.Value
                                    searchdone = True
                                    Exit While
                                End If
                            End While
                        End If
                    End If
                End If
            End While
            xmlReader.Close()
            ' IFSCPC.xml is compared with the most recent Saturday before today. Weekday counts
            ' Sunday as 1, so on a Wednesday it returns 4 and four days are subtracted. A
            ' LastUpdate whose first eight characters (yyyyMMdd) fall before that Saturday is
            ' outdated; one on or after it is not.
            If fn.ToUpper.Equals("IFSCPC.XML") Then
                trueDate = DateTime.ParseExact(strYear.Substring(0, 8), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat)
                nowDate = Now.AddDays(-1 * Weekday(Today, FirstDayOfWeek.Sunday))

                If DateTime.Compare(trueDate, nowDate.Date) < 0 Then

                    bOutdated = True
                End If

            Else
                ' For the holiday file, everything after the first four characters of the Date
                ' attribute is read as a year. The file is outdated only when the current year is
                ' greater, so a file for the current or a later year passes.
                iNowYear = Now.Year
                If iNowYear > Convert.ToInt32(strYear.Substring(4)) Then
                    bOutdated = True
                End If
            End If
            bOutdated = bOutdated

        Catch ex As Exception
            ' If no marker was found, strYear is empty and Substring throws. The exception reaches
            ' Preview, which logs and shows it.
            Throw ex
        Finally
            ' Closes the reader on the exception path too.
            If xmlReader IsNot Nothing Then xmlReader.Close()
        End Try
        Return bOutdated

    End Function

End Class
