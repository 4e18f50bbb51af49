' Collects a SWIFT common template, a source file, a save folder and an optional value date, then
' builds a file-format object and opens the preview form. Losing focus on the template combo box
' loads the template data model and master template list, and Preview needs both. Preview checks
' the inputs and the output format, may show the GCMS hashing dialog, then fills a new format
' object from the controls. For certain named master templates it first checks BankHolidayPC.xml
' and IFSCPC.xml in the application folder. A missing or outdated file opens frmValOptions and
' abandons the click, while the selection counters and HelperModule properties carry the choices
' forward. The save folder is kept in settings across sessions.
Imports System.Resources
Imports System.Xml
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.Magic.DTO

Public Class frmConvertCommonTransactionSWIFT

    ''' <summary>
    ''' Template data model, loaded when the combo box loses focus. Preview reads its MapBankFields
    ''' for the bank URLs and passes it to the preview form, and it stops without a message while
    ''' this is Nothing.
    ''' </summary>
    Dim _datamodel As SwiftTemplate
    ''' <summary>
    ''' Master template list for the chosen output template, loaded alongside the data model. Its
    ''' OutputFormat decides which BaseFileFormat Preview creates and whether the GCMS hashing
    ''' dialog can appear.
    ''' </summary>
    Dim _masterTemplateList As MasterTemplateList
    ''' <summary>
    ''' Format object set by SetData or rebuilt by Preview. Preview replaces it through
    ''' CreateFileFormat whenever a template row is current, so SetData's values survive only
    ''' through the controls they were copied into.
    ''' </summary>
    Dim _objPreview As FileFormat.BaseFileFormat
    ''' <summary>
    ''' Shared across instances. Messages come from the resource set in the assembly that holds
    ''' ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As ResourceManager = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' Resets the form to a blank state. Both file-selection counters go to -1, the value at which
    ''' Preview checks the data files and may prompt.
    ''' </summary>
    Private Sub frmConvertCommonTransactionSWIFT_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            nbFrmValOptionFormShow.Number = 0
            nbIFSCSelectoin.Number = -1
            nbBKHolidaySelection.Number = -1
            SWIFTTemplateBindingSource.DataSource = ListAllSWIFTCommonTemplates()
            ' Clearing the selection after binding means no template is active, so LostFocus and
            ' Preview both exit early until the user picks one.
            SWIFTTemplateComboBox.SelectedIndex = -1
            MasterTemplateTextBox.Clear()
            ' The save folder starts from the value that FormClosing last persisted, and the
            ' value-date picker stays disabled until the box is clicked.
            SaveLocationTextBox.Text = My.Settings.ConvertSWIFTFolder
            ValueDateCheckBox.Checked = False
            ValueDatePicker.Enabled = False
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error loading SWIFT Template : ", ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the controls from an existing format object, but forces the value-date box off.
    ''' Setting Checked from code raises no Click, so the picker keeps its Enabled state. Selecting
    ''' the template by value does not load _datamodel or _masterTemplateList; only LostFocus does
    ''' that.
    ''' </summary>
    Public Sub SetData(ByRef objPreview As BaseFileFormat)
        Try
            _objPreview = objPreview
            SWIFTTemplateComboBox.SelectedValue = _objPreview.CommonTemplateName
            MasterTemplateTextBox.Text = _objPreview.MasterTemplateName
            SWIFTFileTextBox.Text = _objPreview.SourceFileName
            SaveLocationTextBox.Text = _objPreview.SaveLocation
            ValueDatePicker.Value = _objPreview.ValueDate
            ValueDateCheckBox.Checked = False
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error loading SWIFT Template : ", ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the save folder on every close, even when it is empty, so the next Load starts there.
    ''' </summary>
    Private Sub frmConvertCommonTransactionSWIFT_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.ConvertSWIFTFolder = SaveLocationTextBox.Text
        My.Settings.Save()
    End Sub

    Private Sub SWIFTFileTextBox_DragDrop(sender As Object, e As DragEventArgs) Handles SWIFTFileTextBox.DragDrop
        Dim strValidFile As String = ""

        SWIFTFileTextBox.Focus()

        Dim paths() As String = CType(e.Data.GetData(DataFormats.FileDrop, True), String())

        ' Takes the first dropped path that exists as a file and ignores the rest, even when that
        ' first file then fails the extension test.
        For Each path As String In paths
            If System.IO.File.Exists(path) Then
                strValidFile = path
                Exit For
            End If
        Next

        ' Only names ending in .txt or .csv are accepted, and the test is case-sensitive. A
        ' dropped data.csv fills the box, while data.CSV or a folder leaves it unchanged. If no
        ' path existed the name stays empty, fails both tests and the handler exits here.
        If (Not strValidFile.EndsWith(".txt")) And (Not strValidFile.EndsWith(".csv")) Then Exit Sub

        If Not strValidFile = "" Then
            SWIFTFileTextBox.Text = strValidFile
        End If

    End Sub

    Private Sub SWIFTFileTextBox_DragEnter(sender As Object, e As DragEventArgs) Handles SWIFTFileTextBox.DragEnter
        ' Accepting only file-drop data lets DragDrop cast the payload to a string array. Other
        ' data leaves the effect unset, so no drop follows.
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub btnBrowseSWIFTFile_Click(sender As Object, e As EventArgs) Handles btnBrowseSWIFTFile.Click

        Dim dlg As DialogResult = OpenFileDialog1.ShowDialog()
        If (dlg = DialogResult.OK) Then
            SWIFTFileTextBox.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub btnBrowseSaveLocation_Click(sender As Object, e As EventArgs) Handles btnBrowseSaveLocation.Click
        Dim fileDialog As New FolderBrowserDialog()
        ' The browser opens at the folder saved in settings, not at the text now in the box.
        ' Cancelling leaves the box unchanged.
        FolderBrowserDialog1.SelectedPath = My.Settings.ConvertSWIFTFolder
        Dim dlg As DialogResult = FolderBrowserDialog1.ShowDialog()
        If (dlg = DialogResult.OK) Then
            SaveLocationTextBox.Text = FolderBrowserDialog1.SelectedPath

        End If
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles btnPreview.Click
        Dim blnBHLstExist As Boolean
        Dim blnIFSCLstExist As Boolean
        Dim strCurrectPath As String = AppDomain.CurrentDomain.BaseDirectory

        Try

            ' Every exit, including the Exit Sub calls inside the data-file checks, passes through
            ' Finally, which restores the default cursor.
            Cursor = Cursors.WaitCursor

            ''validate field
            If IsFieldValid() = False Then Exit Try

            ' Both stay Nothing until LostFocus has loaded a template, and until then the click
            ' ends silently.
            If (_masterTemplateList Is Nothing) Then Exit Try
            If (_datamodel Is Nothing) Then Exit Try

            ' A master template without an output format cannot produce a format object, so
            ' resource message E02000020 is shown instead.
            If (HelperModule.IsNothingOrEmptyString(_masterTemplateList.OutputFormat)) Then
                MessageBox.Show(MsgReader.GetString("E02000020"), "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            ' For GCMS output this may show the hashing dialog, and cancelling it abandons the
            ' preview.
            If ShowHash() = False Then Exit Try

            If SWIFTTemplateComboBox.SelectedIndex = -1 Then Exit Try
            If Not (SWIFTTemplateBindingSource Is Nothing) Then
                Dim selectedItems As SwiftTemplateList = SWIFTTemplateBindingSource.Current

                If (selectedItems Is Nothing) Then
                    Exit Try
                End If

                ' Each click creates a fresh object of the type named by OutputFormat, replacing
                ' any object given to SetData.
                _objPreview = BaseFileFormat.CreateFileFormat(_masterTemplateList.OutputFormat)
                _objPreview.CommonTemplateName = selectedItems.SwiftTemplate
                _objPreview.MasterTemplateName = selectedItems.OutputTemplate
            End If


            If (_objPreview Is Nothing) Then Exit Try

            _objPreview.SourceFormat = "SWIFT"
            ' The names just set are overwritten from the controls, so the combo box value and the
            ' text box decide what is converted. ValueDate always carries the picker's date, and
            ' UseValueDate mirrors the check box.
            _objPreview.CommonTemplateName = SWIFTTemplateComboBox.SelectedValue
            _objPreview.MasterTemplateName = MasterTemplateTextBox.Text
            _objPreview.SourceFileName = SWIFTFileTextBox.Text
            _objPreview.ValueDate = ValueDatePicker.Value
            If ValueDateCheckBox.Checked = True Then
                _objPreview.UseValueDate = True
            Else
                _objPreview.UseValueDate = False
            End If
            _objPreview.SaveLocation = SaveLocationTextBox.Text

            ' Any exception here, like any other in this Try, reaches the outer Catch and is shown
            ' as an error on preview.
            _objPreview.ValidateBeforeConversion()

            ' These three templates, matched case-insensitively, read both URLs from fixed
            ' positions in MapBankFields that differ per template. They then check the two files
            ' in turn, so only one problem is prompted per click.
            If MasterTemplateTextBox.Text.Equals("Omakase Funds Transfer", StringComparison.InvariantCultureIgnoreCase) OrElse MasterTemplateTextBox.Text.Equals("GCMS Plus - India", StringComparison.InvariantCultureIgnoreCase) OrElse MasterTemplateTextBox.Text.Equals("GCMS Plus ISO - INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                'Get IFSC Code URL
                Dim objMapBankField As MapBankField = New MapBankField()
                If MasterTemplateTextBox.Text.ToUpper = "GCMS PLUS - INDIA" Then
                    ' The IFSC URL is the BankSampleValue of the field at this template's fixed
                    ' position. It is stored on HelperModule, where it is shared beyond this form.
                    objMapBankField = _datamodel.MapBankFields(46)
                ElseIf MasterTemplateTextBox.Text.ToUpper = "GCMS PLUS ISO - INDIA" Then
                    objMapBankField = _datamodel.MapBankFields(138)
                Else
                    objMapBankField = _datamodel.MapBankFields(32)
                End If


                ZALVALIX.MAGIC.Common.HelperModule.IFSCURL = objMapBankField.BankSampleValue

                'Get Holidays URL
                If MasterTemplateTextBox.Text.ToUpper = "GCMS PLUS - INDIA" Then
                    objMapBankField = _datamodel.MapBankFields(47)
                ElseIf MasterTemplateTextBox.Text.ToUpper = "GCMS PLUS ISO - INDIA" Then
                    objMapBankField = _datamodel.MapBankFields(139)
                Else
                    objMapBankField = _datamodel.MapBankFields(33)
                End If

                ZALVALIX.MAGIC.Common.HelperModule.BKHOLIDAYSURL = objMapBankField.BankSampleValue


                Try

                    ' A missing holiday file with no recorded choice is reported first, so the
                    ' IFSC file is not checked on this click. The prompt is modeless, and Exit Sub
                    ' abandons the preview while Finally still resets the cursor.
                    If Not System.IO.File.Exists(strCurrectPath & "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is not found under (" & strCurrectPath & ")." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-BHDY"
                            frmValOptions.rbContinue.Enabled = False
                            frmValOptions.callerform = "SFT"
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            frmValOptions.Show()
                            Exit Sub
                        End If

                    Else
                        blnBHLstExist = True
                    End If

                    ' The same check for the IFSC file, reached only when the holiday file exists
                    ' or a holiday choice is already recorded.
                    If Not System.IO.File.Exists(strCurrectPath & "IFSCPC.xml") Then
                        If nbIFSCSelectoin.Number = -1 Then
                            frmValOptions.llbIFSC.Enabled = True
                            frmValOptions.llbBkHolidays.Enabled = False
                            frmValOptions.rbSelection.Text = "IFSCPC.xml file is not found under (" & strCurrectPath & ")." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-IFSC"
                            frmValOptions.rbContinue.Enabled = False
                            frmValOptions.callerform = "SFT"
                            frmValOptions.Text = "Validation Options > IFSC Codes"
                            frmValOptions.Show()
                            Exit Sub
                        End If
                    Else
                        blnIFSCLstExist = True
                    End If

                    ' An existing file is age-checked only while its counter is still -1. A
                    ' current file sets the counter to 2, so later clicks skip the XML read. An
                    ' outdated file opens the options form modally and abandons the preview.
                    If blnBHLstExist = True And nbBKHolidaySelection.Number = -1 Then

                        If IsXMLFileOutdated("BankHolidayPC.xml") = True Then
                            'BankHoliday
                            frmValOptions.prompt_status = "BHDY"
                            frmValOptions.callerform = "SFT"
                            frmValOptions.rbSelection.Text = "Bank Holidays XML Data file is outdated. Please download the latest data from the following URL and put it into" & vbNewLine & " '" & AppDomain.CurrentDomain.BaseDirectory & "' folder."
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            frmValOptions.ShowDialog()
                            Exit Sub
                        Else
                            nbBKHolidaySelection.Number = 2
                        End If

                    End If
                    If blnIFSCLstExist = True And nbIFSCSelectoin.Number = -1 Then
                        If IsXMLFileOutdated("IFSCPC.xml") = True Then
                            'IFSC Code
                            frmValOptions.prompt_status = "IFSC"
                            frmValOptions.callerform = "SFT"
                            frmValOptions.rbSelection.Text = "IFSC Codes XML Data file is outdated. Please download the latest data from the following URL and put it into" & vbNewLine & " '" & AppDomain.CurrentDomain.BaseDirectory & "' folder."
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
                    ' Errors from the file checks, such as a date value that cannot be parsed, are
                    ' rethrown with their message and shown by the outer Catch.
                    Throw New Exception(ex.Message)
                End Try

                ' The counters are published on HelperModule just before the preview opens. A file
                ' that was missing while a choice was recorded passes that choice on unchanged.
                ZALVALIX.MAGIC.Common.HelperModule.BKHDAYSelection = nbBKHolidaySelection.Number
                ZALVALIX.MAGIC.Common.HelperModule.IFSSelection = nbIFSCSelectoin.Number


            ElseIf MasterTemplateTextBox.Text.Equals("Omakase Custom Duty 2", StringComparison.InvariantCultureIgnoreCase) OrElse MasterTemplateTextBox.Text.Equals("Omakase Cheque Printing 2", StringComparison.InvariantCultureIgnoreCase) Then

                'Get Holidays URL
                Dim objMapBankField As MapBankField = New MapBankField()
                ' These two templates need only the holiday URL. It is found by its label through
                ' IndexOf, not by position, and only BankHolidayPC.xml is checked, with the same
                ' prompts and counter rules as above.
                objMapBankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("Holidays URL"))
                ZALVALIX.MAGIC.Common.HelperModule.BKHOLIDAYSURL = objMapBankField.BankSampleValue

                Try
                    If Not System.IO.File.Exists(strCurrectPath & "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is not found under (" & strCurrectPath & ") folder." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-BHDY"
                            frmValOptions.rbContinue.Enabled = False
                            frmValOptions.callerform = "SFT"
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            frmValOptions.Show()
                            Exit Sub
                        End If

                    Else
                        blnBHLstExist = True
                    End If

                    If blnBHLstExist = True And nbBKHolidaySelection.Number = -1 Then

                        If IsXMLFileOutdated("BankHolidayPC.xml") = True Then
                            'BankHoliday
                            frmValOptions.prompt_status = "BHDY"
                            frmValOptions.callerform = "SFT"
                            frmValOptions.rbSelection.Text = "Bank Holidays XML Data file is outdated. Please download the latest data from the following URL and put it into" & vbNewLine & " '" & AppDomain.CurrentDomain.BaseDirectory & "' folder."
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

                ZALVALIX.MAGIC.Common.HelperModule.BKHDAYSelection = nbBKHolidaySelection.Number

            ElseIf MasterTemplateTextBox.Text.Equals("Omakase Funds Transfer Invoice", StringComparison.InvariantCultureIgnoreCase) Or MasterTemplateTextBox.Text.Equals("INDIA_NACH", StringComparison.InvariantCultureIgnoreCase) Then

                'Get IFSC Code URL
                Dim objMapBankField As MapBankField = New MapBankField()
                ' Both URLs are found by label. Unlike the branches above, both files are examined
                ' before any prompt, so one options form can report either problem or both.
                objMapBankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("IFSC Code URL"))
                ZALVALIX.MAGIC.Common.HelperModule.IFSCURL = objMapBankField.BankSampleValue

                'Get Holidays URL
                objMapBankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("Holidays URL"))
                ZALVALIX.MAGIC.Common.HelperModule.BKHOLIDAYSURL = objMapBankField.BankSampleValue

                Try
                    Dim blnBHInvalid As Boolean = False
                    Dim blnIFSCInvalid As Boolean = False
                    Dim blnViewBH As Boolean = True
                    Dim blnViewIFSC As Boolean = True

                    ' A missing file with no recorded choice is flagged and its view hidden. With
                    ' a choice recorded the file is skipped, and the age check below is not made
                    ' for it.
                    If Not System.IO.File.Exists(strCurrectPath + "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then
                            blnBHInvalid = True
                            blnViewBH = False
                        End If
                    Else
                        blnBHLstExist = True
                    End If

                    If Not System.IO.File.Exists(strCurrectPath + "IFSCPC.xml") Then
                        If nbIFSCSelectoin.Number = -1 Then
                            blnIFSCInvalid = True
                            blnViewIFSC = False
                        End If
                    Else
                        blnIFSCLstExist = True
                    End If


                    ' Each link is enabled only for a flagged file, and both links are moved to
                    ' the same height. prompt_status names the missing files; for example, both
                    ' missing gives FNE-BHDY-IFSC. Like the other missing-file prompts, this one
                    ' is modeless.
                    If blnBHInvalid = True Or blnIFSCInvalid = True Then
                        frmValOptions.llbIFSC.Enabled = Not blnViewIFSC
                        frmValOptions.llbBkHolidays.Enabled = Not blnViewBH
                        frmValOptions.rbContinue.Enabled = False
                        frmValOptions.callerform = "SFT"
                        frmValOptions.Text = "Validation Options > Bank Holidays & IFSC Codes"

                        frmValOptions.llbIFSC.Top = 100
                        frmValOptions.llbBkHolidays.Top = 100

                        Dim str As String = ""

                        If blnViewBH = False And blnViewIFSC = False Then
                            str = str & "BankHolidayPC.xml and IFSCPC.xml files are"
                            frmValOptions.prompt_status = "FNE-BHDY-IFSC"
                        ElseIf blnViewBH = False Then
                            str = str & "BankHolidayPC.xml file is"
                            frmValOptions.prompt_status = "FNE-BHDY"
                        ElseIf blnViewIFSC = False Then
                            str = str & "IFSCPC.xml file is"
                            frmValOptions.prompt_status = "FNE-IFSC"
                        End If

                        frmValOptions.rbSelection.Text = str & " not found under (" & strCurrectPath & ")." & vbCrLf & "Please download the file from the following URL and place it into the stated folder."
                        frmValOptions.Show()
                        Exit Sub
                    End If


                    ' Only files that exist and still have counter -1 are age-checked. An outdated
                    ' file is flagged, and a current one records 2.
                    If blnBHLstExist = True And nbBKHolidaySelection.Number = -1 Then

                        If IsXMLFileOutdated("BankHolidayPC.xml") = True Then
                            blnBHInvalid = True
                            blnViewBH = False
                        Else
                            nbBKHolidaySelection.Number = 2
                        End If
                    End If

                    If blnIFSCLstExist = True And nbIFSCSelectoin.Number = -1 Then
                        If IsXMLFileOutdated("IFSCPC.xml") = True Then
                            blnIFSCInvalid = True
                            blnViewIFSC = False
                        Else
                            nbIFSCSelectoin.Number = 2
                        End If
                    End If

                    ' Outdated files get a modal prompt whose status drops the FNE- prefix, so
                    ' both outdated gives BHDY-IFSC and only the holiday file outdated gives BHDY.
                    If blnBHInvalid = True Or blnIFSCInvalid = True Then
                        frmValOptions.llbIFSC.Enabled = Not blnViewIFSC
                        frmValOptions.llbBkHolidays.Enabled = Not blnViewBH
                        frmValOptions.callerform = "SFT"

                        frmValOptions.Text = "Validation Options > Bank Holidays & IFSC Codes"

                        frmValOptions.llbIFSC.Top = 100
                        frmValOptions.llbBkHolidays.Top = 100

                        Dim str As String = ""

                        If blnViewBH = False And blnViewIFSC = False Then
                            str = str & "Bank Holidays and IFSC Codes XML files are"
                            frmValOptions.prompt_status = "BHDY-IFSC"
                        ElseIf blnViewBH = False Then
                            str = str & "Bank Holidays XML file is"
                            frmValOptions.prompt_status = "BHDY"
                        ElseIf blnViewIFSC = False Then
                            str = str & "IFSC Codes XML file is"
                            frmValOptions.prompt_status = "IFSC"
                        End If

                        frmValOptions.rbSelection.Text = str & " outdated." & vbCrLf & "Please download the latest data from the following URL and put it into '" & AppDomain.CurrentDomain.BaseDirectory & "' folder."
                        frmValOptions.ShowDialog()
                        Exit Sub
                    End If

                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try

                ZALVALIX.MAGIC.Common.HelperModule.BKHDAYSelection = nbBKHolidaySelection.Number
                ZALVALIX.MAGIC.Common.HelperModule.IFSSelection = nbIFSCSelectoin.Number
            End If

            ' Reached once every check has passed or the template needs none. The data model, the
            ' master list and the filled format object go to the preview form.
            frmPreview.ShowPreview(_datamodel, _masterTemplateList, False, Nothing, _objPreview)

            Cursor = Cursors.Default

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on Preview : ", ex.Message)
            Cursor = Cursors.Default
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Loads the state Preview depends on. Each focus loss first clears the master template name
    ''' and unchecks the value date. When a row is selected it shows the output template, copies
    ''' that name to HelperModule's GIROMSTName and OFTMSTName, and reloads _datamodel and
    ''' _masterTemplateList.
    ''' </summary>
    Private Sub SWIFTTemplateComboBox_LostFocus(sender As Object, e As EventArgs) Handles SWIFTTemplateComboBox.LostFocus
        Try
            MasterTemplateTextBox.Text = ""
            ValueDateCheckBox.Checked = False
            If (SWIFTTemplateComboBox.SelectedIndex = -1) Then Exit Try
            If Not (SWIFTTemplateBindingSource Is Nothing) Then
                Dim selectedItems As SwiftTemplateList = SWIFTTemplateBindingSource.Current

                If (selectedItems Is Nothing) Then
                    Exit Try
                End If

                MasterTemplateTextBox.Text = selectedItems.OutputTemplate

                HelperModule.GIROMSTName = MasterTemplateTextBox.Text
                HelperModule.OFTMSTName = MasterTemplateTextBox.Text

                _datamodel = LoadSWIFTCommonTemplate(selectedItems.SwiftTemplate)
                _masterTemplateList = GetMasterTemplateList(selectedItems.OutputTemplate)

                ' With no output format the value-date default is skipped, and Preview later
                ' reports the missing format.
                If (_masterTemplateList.OutputFormat Is Nothing) Then Exit Try

                ' The box takes the default that ValueDateChecked derives from the master list,
                ' and only while the box is enabled. The picker's Enabled state is not changed
                ' here.
                If ValueDateCheckBox.Enabled Then
                    ValueDateCheckBox.Checked = ValueDateChecked(_masterTemplateList)
                End If
            End If
        Catch ex As Exception
            ' Errors here are shown in a plain message box and are not logged.
            MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub

    Private Sub ValueDateCheckBox_Click(sender As Object, e As EventArgs) Handles ValueDateCheckBox.Click
        ' The picker follows the box only through user clicks, so code that sets Checked must set
        ' the picker itself.
        If ValueDateCheckBox.Checked = True Then
            ValueDatePicker.Enabled = True
        Else
            ValueDatePicker.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Checks all three required inputs and reports every empty one in a single logged error, one
    ''' line each from resource E00000050 with the field label filled in. An empty file box and
    ''' folder box give two lines and False. Only emptiness is tested, not whether the file or
    ''' folder exists.
    ''' </summary>
    Private Function IsFieldValid() As Boolean
        Dim message As String = String.Empty

        If SWIFTTemplateComboBox.Text = String.Empty Then
            message = message & String.Format(frmConvertCommonTransactionSWIFT.MsgReader.GetString("E00000050"), "Common Template Name") & vbCrLf
        End If

        If SWIFTFileTextBox.Text = String.Empty Then
            message = message & String.Format(frmConvertCommonTransactionSWIFT.MsgReader.GetString("E00000050"), "Source File Name") & vbCrLf
        End If

        If SaveLocationTextBox.Text = String.Empty Then
            message = message & String.Format(frmConvertCommonTransactionSWIFT.MsgReader.GetString("E00000050"), "Save Location") & vbCrLf
        End If

        If message = String.Empty Then
            Return True
        Else
            ZALVALIXExceptionManager.LogAndShowError("Error on Preview : ", message)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the output is GCMS, the GCMSHashing setting is the text True, and
    ''' the user cancels the dialog after it has hashed the source file. The Using block disposes
    ''' the dialog on every path. It relies on Preview having already checked that
    ''' _masterTemplateList is set.
    ''' </summary>
    Private Function ShowHash() As Boolean

        If _masterTemplateList.OutputFormat = GCMSFormat.OutputFormatString Then
            If My.Settings.GCMSHashing = "True" Then

                Using frmHash As frmGCMSHashingView = New frmGCMSHashingView()
                    frmHash.GetHash(SWIFTFileTextBox.Text)
                    Dim cancel As DialogResult = frmHash.ShowDialog()

                    If cancel = DialogResult.Cancel Then
                        Return False
                    End If
                End Using
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the named file from the application folder and returns True when its data counts as
    ''' outdated. The IFSC file is dated by the text of its LastUpdate element, and the holiday file
    ''' by the Date attribute of the first holiday element. If the node is not found, the date text
    ''' stays empty, the Substring call throws, and the exception goes to the caller.
    ''' </summary>
    Private Function IsXMLFileOutdated(ByVal fn As String) As Boolean
        Dim strXMLPath As String = AppDomain.CurrentDomain.BaseDirectory & fn
        Dim strUpdateDate As String = ""
        Dim intYear As Integer = 0
        Dim dtUpdateDate As New DateTime
        Dim dtLastSunDate As New DateTime
        Dim blnXMLDate As Boolean = False
        Dim blnOutdated As Boolean

        Dim oRd As XmlTextReader = Nothing
        Try
            blnOutdated = False
            oRd = New XmlTextReader(strXMLPath)
            ' No external resources are resolved while the file is read.
            oRd.XmlResolver = Nothing
            ' And evaluates both operands, so Read runs once more before the flag ends the loop.
            ' The value is already captured, so the result does not change.
            While oRd.Read And ((blnXMLDate = False))


                If fn.ToUpper.Equals("IFSCPC.XML") Then
                    If oRd.Name.ToString = "LastUpdate" Then
                        strUpdateDate = Trim(oRd.ReadString)
                        blnXMLDate = True
                        Exit While ' Stop reading if found the 'LastUpdate' xml node.
                    End If
                Else
                    'Get the updated date on the Bank Holidays file.
                    'Use the updated year to check whether the year of the system date has exceeded target.
                    If oRd.Name.ToString = "holiday" Then
                        If oRd.HasAttributes Then
                            ' Attributes are scanned in order. Exit While leaves only this inner
                            ' loop, and the outer loop then stops on the flag.
                            While oRd.MoveToNextAttribute()
                                If oRd.Name = "Date" Then
                                    strUpdateDate = oRd.Value
                                    blnXMLDate = True
                                    Exit While ' Stop reading if found the 'Date' attribute of 'holiday' node.
                                End If
                            End While
                        End If
                    End If
                End If
            End While
            oRd.Close()

            If fn.ToUpper.Equals("IFSCPC.XML") Then
                ' The first eight characters are read as yyyyMMdd. The cutoff goes back as many
                ' days as Weekday returns with Sunday as day 1: 4 days on a Wednesday, landing on
                ' the previous Saturday, or 1 day on a Sunday. An update dated on or after that
                ' day is current, and an earlier one is outdated.
                dtUpdateDate = DateTime.ParseExact(strUpdateDate.Substring(0, 8), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat)
                dtLastSunDate = Now.AddDays(-1 * Weekday(Today, 1))
                If dtUpdateDate < dtLastSunDate.Date Then
                    blnOutdated = True
                End If
            Else
                intYear = Now.Year
                ' Everything from the fifth character on is read as the year, so an eight-digit
                ' value in day-month-year order gives its last four digits. The file counts as
                ' outdated only once the current year is later, so a file for this year stays
                ' current all year.
                If intYear > Convert.ToInt32(strUpdateDate.Substring(4)) Then
                    blnOutdated = True
                End If
            End If

            Return blnOutdated

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing here as well releases the file when reading or parsing throws. On success it
            ' repeats the earlier Close.
            If oRd IsNot Nothing Then oRd.Close()
        End Try

    End Function

End Class
