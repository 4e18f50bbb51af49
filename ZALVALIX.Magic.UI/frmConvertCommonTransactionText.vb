' Collects a common text template, a source file, a save folder and options, then builds a
' file-format object and opens a preview of the converted output. Choosing a template and then
' leaving the combo box loads the template detail and the master template list into form fields.
' Preview needs those fields and does nothing until they are set. Preview validates the inputs,
' may run a hashing confirmation and an unstructured-file conversion driven by a definition file,
' and for certain master templates checks that the bank holiday and IFSC XML files exist and are
' current before handing everything to frmPreview. Two number controls hold the per-session
' choices about those XML files, and application settings keep the last save folder between runs.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.Xml
Imports System.IO
Imports System.Globalization
''' <summary>
''' Besides its event handlers, the form exposes SetData so a caller can refill the inputs from an
''' existing BaseFileFormat before showing it.
''' </summary>
Public Class frmConvertCommonTransactionText

#Region "Private variables"

    ''' <summary>
    ''' Template detail loaded by the combo box's LostFocus handler; Preview reads its definition
    ''' file name and its MapBankFields list, and exits silently while it is Nothing.
    ''' </summary>
    Private _datamodel As CommonTemplateTextDetail
    ''' <summary>
    ''' Master template list for the chosen output template; its OutputFormat picks the
    ''' BaseFileFormat subtype, the value-date rules and whether the hashing check applies.
    ''' </summary>
    Private _masterTemplateList As MasterTemplateList
    ''' <summary>
    ''' Format object passed to frmPreview; SetData supplies one from the caller, and each Preview
    ''' that gets past the template checks replaces it with a new one from
    ''' BaseFileFormat.CreateFileFormat.
    ''' </summary>
    Private _objPreview As BaseFileFormat
    ''' <summary>
    ''' Shared across instances; looks up message texts by key in the resource set stored in the
    ''' exception manager's assembly.
    ''' </summary>
    Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
#End Region


    Private Sub frmConvertCommonTransactionText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        nbFrmValOptionFormShow.Number = 0
        ' The two selection controls start at -1, which Preview reads as no recorded choice, so it
        ' checks the IFSC and bank holiday files again; 2 is the value this form stores once a
        ' file is found up to date.
        nbIFSCSelectoin.Number = -1
        nbBKHolidaySelection.Number = -1

        Try
            ' Binds the combo box to the list from ListAllTextCommonTemplates; clearing the
            ' selection afterwards means nothing is loaded until the user picks an entry and focus
            ' leaves the box.
            commonTemplateBindingSource.DataSource = CommonTemplateModule.ListAllTextCommonTemplates()
            CommonTemplateComboBox.SelectedIndex = -1
            MasterTemplateTextBox.Clear()
            ' Restores the folder that FormClosing saved in the previous session.
            SaveLocationTextBox.Text = My.Settings.ConvertCommonFolder
            ValueDateCheckBox.Checked = False
            ValueDatePicker.Enabled = False
            RemoveRowsTextBox.Number = "0"
            ' Definition file browsing stays off until the chosen template names a definition
            ' file.
            btnBrowseDefinitionFile.Enabled = False
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error loading Text Template : ", ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Refills the inputs from an existing format object and keeps it as _objPreview; SelectedValue
    ''' picks the matching template by name, but the template detail and master list are loaded
    ''' later by the LostFocus handler, not here.
    ''' </summary>
    Public Sub SetData(ByRef objPreview As BaseFileFormat)
        Try
            _objPreview = objPreview
            CommonTemplateComboBox.SelectedValue = _objPreview.CommonTemplateName
            MasterTemplateTextBox.Text = _objPreview.MasterTemplateName
            SourceFileTextBox.Text = _objPreview.SourceFileName
            RemoveRowsTextBox.Text = _objPreview.RemoveRowsFromEnd
            SaveLocationTextBox.Text = _objPreview.SaveLocation
            ValueDatePicker.Value = _objPreview.ValueDate
            ' The date is copied but the tick is cleared, so a restored value date is not used
            ' until the user ticks it again.
            ValueDateCheckBox.Checked = False
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error loading Text Template : ", ex.Message.ToString)
        End Try


    End Sub

    Private Sub frmConvertCommonTransactionText_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Persists the save folder so that the next Load and the folder browser start from it.
        My.Settings.ConvertCommonFolder = SaveLocationTextBox.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Takes the first dropped path that exists as a file and accepts it only if it ends in .txt,
    ''' .csv or .xls; EndsWith is case-sensitive here, so a name ending in .TXT is ignored.
    ''' </summary>
    Private Sub SourceFileTextBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragDrop
        Dim strFile As String = ""

        SourceFileTextBox.Focus()

        ' DragEnter allows the drop only when file data is present, so this holds the dropped
        ' paths.
        Dim strArray() As String = e.Data.GetData(DataFormats.FileDrop, True)
        ' Folders and missing paths are skipped, and any files after the first match are ignored.
        For Each item In strArray
            If System.IO.File.Exists(item) Then
                strFile = item
                Exit For
            End If
        Next item


        ' When no dropped path exists, strFile is still empty, fails this test and the box is left
        ' unchanged.
        If Not (strFile.EndsWith(".txt") Or strFile.EndsWith(".csv") Or strFile.EndsWith(".xls")) Then

            Exit Sub

        End If

        If (strFile <> "") Then
            SourceFileTextBox.Text = strFile
        End If

    End Sub


    Private Sub SourceFileTextBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragEnter

        ' Without setting Effect the control refuses the drop, so DragDrop fires only for file
        ' lists.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the source-file drop, except that only a path ending in .mdt
    ''' (case-sensitive) is accepted as a definition file.
    ''' </summary>
    Private Sub txtDefinitionFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtDefinitionFile.DragDrop
        Dim strFile As String = ""

        txtDefinitionFile.Focus()

        Dim strArray() As String = e.Data.GetData(DataFormats.FileDrop, True)
        For Each item In strArray
            If System.IO.File.Exists(item) Then
                strFile = item
                Exit For
            End If
        Next item

        If Not strFile.EndsWith(".mdt") Then
            Exit Sub
        End If

        If (strFile <> "") Then
            txtDefinitionFile.Text = strFile
        End If
    End Sub

    Private Sub txtDefinitionFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtDefinitionFile.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    ''' <summary>
    ''' Runs each time focus leaves the combo box, not only on a change. It first clears the master
    ''' template, the source file and the value-date tick, then reloads the template detail and
    ''' master list for the current item, so tabbing through the box discards a chosen source file.
    ''' </summary>
    Private Sub CommonTemplateComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommonTemplateComboBox.LostFocus
        Try

            Dim comtem As TextTemplateList

            MasterTemplateTextBox.Text = ""
            SourceFileTextBox.Text = ""
            ValueDateCheckBox.Checked = False

            If CommonTemplateComboBox.SelectedIndex = -1 Then Exit Sub

            If commonTemplateBindingSource Is Nothing Then
                Exit Sub
            End If

            ' The binding source's Current item is the selected entry; its CommonTemplate and
            ' OutputTemplate names drive both loads below.
            comtem = DirectCast(commonTemplateBindingSource.Current, TextTemplateList)

            If comtem Is Nothing Then
                Exit Sub
            End If

            MasterTemplateTextBox.Text = comtem.OutputTemplate
            ' Both module-level names receive the master template name for use outside this form.
            GIROMSTName = MasterTemplateTextBox.Text
            OFTMSTName = MasterTemplateTextBox.Text
            ' The template detail is loaded before the master list, so an exit on a missing output
            ' format below still leaves _datamodel set; Preview then reports the missing format.
            _datamodel = CommonTemplateModule.LoadTextCommonTemplate(comtem.CommonTemplate)

            _masterTemplateList = CommonTemplateModule.GetMasterTemplateList(comtem.OutputTemplate)
            ' Without an output format, the value-date and definition-file controls keep their
            ' previous state.
            If (_masterTemplateList.OutputFormat Is Nothing) Then
                Exit Sub
            End If

            ' The output format decides whether a value date applies; when it does, the default
            ' tick comes from the master template list rather than from the user.
            If ConversionModule.DisableValueDateControl(_masterTemplateList.OutputFormat) Then
                ValueDatePicker.Enabled = False
                ValueDateCheckBox.Enabled = False
                ValueDateCheckBox.Checked = False
            Else
                ValueDatePicker.Enabled = True
                ValueDateCheckBox.Enabled = True
                ValueDateCheckBox.Checked = ConversionModule.ValueDateChecked(_masterTemplateList)
            End If

            ' The browse button and text box follow the template: a template that names a
            ' definition file pre-fills the box and lets the user pick another, otherwise the box
            ' is cleared.
            If HelperModule.IsNothingOrEmptyString(_datamodel.DefinitionFileName) Then
                btnBrowseDefinitionFile.Enabled = False
                txtDefinitionFile.Text = ""
            Else
                btnBrowseDefinitionFile.Enabled = True
                txtDefinitionFile.Text = _datamodel.DefinitionFileName
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the picker's enabled state in step with the tick; Preview takes UseValueDate from the
    ''' tick, not from the picker.
    ''' </summary>
    Private Sub ValueDateCheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValueDateCheckBox.Click
        If ValueDateCheckBox.Checked Then
            ValueDatePicker.Enabled = True
        Else
            ValueDatePicker.Enabled = False
        End If
    End Sub

    Private Sub btnBrowseSourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSourceFile.Click
        Dim objDialogResult As System.Windows.Forms.DialogResult

        objDialogResult = OpenFileDialog1.ShowDialog
        If objDialogResult = Windows.Forms.DialogResult.OK Then
            SourceFileTextBox.Text = OpenFileDialog1.FileName
        End If

    End Sub

    Private Sub btnBrowseDefinitionFile_Click(sender As Object, e As EventArgs) Handles btnBrowseDefinitionFile.Click
        Dim objDialogResult As System.Windows.Forms.DialogResult

        objDialogResult = DefinitionFileOpenDialog.ShowDialog
        If objDialogResult = Windows.Forms.DialogResult.OK Then
            txtDefinitionFile.Text = DefinitionFileOpenDialog.FileName
        End If
    End Sub

    Private Sub btnBrowseSaveLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSaveLocation.Click
        Dim objFolderBrowser As FolderBrowserDialog = New FolderBrowserDialog
        Dim objDialogResult As System.Windows.Forms.DialogResult

        ' The dialog starts from the last saved folder rather than from the text box, and the text
        ' box changes only on OK.
        FolderBrowserDialog1.SelectedPath = My.Settings.ConvertCommonFolder
        objDialogResult = FolderBrowserDialog1.ShowDialog
        If objDialogResult = Windows.Forms.DialogResult.OK Then
            SaveLocationTextBox.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Builds the BaseFileFormat from the form and opens the preview. Steps run in a fixed order:
    ''' field checks, loaded-template checks, the optional hashing confirmation, format creation,
    ''' the optional unstructured conversion, then per-template XML file checks. Those checks may
    ''' open frmValOptions and stop, so the user presses Preview again after acting on that window.
    ''' Each early Exit Sub still passes through Finally, which restores the cursor.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Dim intRowsFromEnd As Integer
        Dim TemplatedtList As TextTemplateList
        Dim sReturnFileName As String
        ' Application base directory, where BankHolidayPC.xml and IFSCPC.xml are looked for.
        Dim m_stringpath As String = AppDomain.CurrentDomain.BaseDirectory


        ' Set only when the matching XML file exists, so the age check runs just for files that
        ' are present.
        Dim bIsBankHolidayPC As Boolean = False
        Dim bIsIFSCPC As Boolean = False

        Try
            Cursor = Cursors.WaitCursor


            ' IsFieldValid shows its own message; the two checks after it exit silently when no
            ' template has been loaded through the combo box's LostFocus.
            If Not IsFieldValid() Then Exit Sub
            If _masterTemplateList Is Nothing Then Exit Sub
            If _datamodel Is Nothing Then Exit Sub

            If _masterTemplateList.OutputFormat Is Nothing Then

                MessageBox.Show(MsgReader.GetString("E02000020"), "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Exit Sub
            End If


            ' A cancelled hashing dialog stops the preview before any file work.
            If Not ShowHash() Then Exit Sub

            If CommonTemplateComboBox.SelectedIndex = -1 Then Exit Sub
            If commonTemplateBindingSource Is Nothing Then
                Exit Sub
            End If

            TemplatedtList = DirectCast(commonTemplateBindingSource.Current, TextTemplateList)

            If TemplatedtList Is Nothing Then
                Exit Sub
            End If

            ' The factory picks the format class from the master list's output format; the names
            ' set here are overwritten from the controls a few lines later.
            _objPreview = BaseFileFormat.CreateFileFormat(_masterTemplateList.OutputFormat)
            _objPreview.CommonTemplateName = TemplatedtList.CommonTemplate
            _objPreview.MasterTemplateName = TemplatedtList.OutputTemplate

            If _objPreview Is Nothing Then
                Exit Sub
            End If

            If Not IsFieldValid() Then
                Exit Sub
            End If
            _objPreview.SourceFormat = "TXT"
            _objPreview.CommonTemplateName = CStr(CommonTemplateComboBox.SelectedValue)
            _objPreview.MasterTemplateName = MasterTemplateTextBox.Text
            _objPreview.SourceFileName = SourceFileTextBox.Text
            ' The picker value is always copied; UseValueDate tells the format whether to apply
            ' it.
            _objPreview.ValueDate = ValueDatePicker.Value
            If ValueDateCheckBox.Checked Then
                _objPreview.UseValueDate = True
            Else
                _objPreview.UseValueDate = False
            End If

            ' If the number text does not parse as an integer, RemoveRowsFromEnd keeps the value
            ' the new format object starts with.
            If Int32.TryParse(RemoveRowsTextBox.Number.ToString(), intRowsFromEnd) Then
                _objPreview.RemoveRowsFromEnd = intRowsFromEnd
            End If
            _objPreview.EliminatedCharacter = EliminateCharacterTextBox.Text.Trim()
            _objPreview.SaveLocation = SaveLocationTextBox.Text
            _objPreview.DefinitionFile = txtDefinitionFile.Text.Trim()
            ' Any exception from this check, as from any step outside the inner handlers, is
            ' caught by the outer handler and shown as an error on preview.
            _objPreview.ValidateBeforeConversion()

            ' Whether the converter runs depends on the template's definition file name, but the
            ' file it uses comes from the text box, which the user may have changed.
            If _datamodel.DefinitionFileName <> String.Empty Then
                Dim objConverter As New UnstructuredFileConverter.UnstructuredFileConverter
                Dim bSuccess As Boolean
                objConverter.DefinitionFile = _objPreview.DefinitionFile

                Try
                    ' The intermediate output path comes from application settings; only a True
                    ' result records it on the format object, so a False result previews without
                    ' an intermediary file.
                    sReturnFileName = My.Settings.IntermediateFile
                    ' The signed-in user name from frmLogin is passed along with the definition,
                    ' source and output paths.
                    bSuccess = objConverter.UnstructuredFileConverter(frmLogin.GsUserName, _objPreview.DefinitionFile, _objPreview.SourceFileName, sReturnFileName, "D", ";", "{""}")
                    If bSuccess Then
                        _objPreview.IntermediaryFileName = sReturnFileName
                    End If


                Catch ex As Exception
                    ' A converter exception is shown as it is and ends the preview; the outer
                    ' Finally resets the cursor.
                    MessageBox.Show(ex.Message)
                    Exit Sub
                End Try

            End If

            ' Three master templates read both URLs from fixed positions in MapBankFields and
            ' check the two XML files one after the other; the name comparisons ignore case.
            If MasterTemplateTextBox.Text.Equals("Omakase Funds Transfer", StringComparison.InvariantCultureIgnoreCase) OrElse _
                MasterTemplateTextBox.Text.Equals("GCMS Plus - India", StringComparison.InvariantCultureIgnoreCase) OrElse _
                MasterTemplateTextBox.Text.Equals("GCMS Plus ISO - INDIA", StringComparison.InvariantCultureIgnoreCase) Then

                ' Each template uses two adjacent positions, the first for IFSCURL and the next
                ' for BKHOLIDAYSURL: 46 and 47, 138 and 139, or 32 and 33.
                Dim mapbankField As New MapBankField
                If MasterTemplateTextBox.Text.ToUpper() = "GCMS PLUS - INDIA" Then
                    mapbankField = _datamodel.MapBankFields(46)
                ElseIf MasterTemplateTextBox.Text.ToUpper() = "GCMS PLUS ISO - INDIA" Then
                    mapbankField = _datamodel.MapBankFields(138)
                Else
                    mapbankField = _datamodel.MapBankFields(32)
                End If
                IFSCURL = mapbankField.BankSampleValue

                If MasterTemplateTextBox.Text.ToUpper() = "GCMS PLUS - INDIA" Then
                    mapbankField = _datamodel.MapBankFields(47)
                ElseIf MasterTemplateTextBox.Text.ToUpper() = "GCMS PLUS ISO - INDIA" Then
                    mapbankField = _datamodel.MapBankFields(139)
                Else
                    mapbankField = _datamodel.MapBankFields(33)
                End If
                BKHOLIDAYSURL = mapbankField.BankSampleValue

                Try

                    ' The holiday file is checked first, so while it is missing with no recorded
                    ' choice, only its prompt appears and the IFSC file is not looked at.
                    If Not System.IO.File.Exists(m_stringpath + "BankHolidayPC.xml") Then

                        ' A missing file is reported only while no choice is recorded; with any
                        ' other selection value the preview goes on without that file.
                        If nbBKHolidaySelection.Number = -1 Then

                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True

                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is not found under '" + m_stringpath + "'." + vbNewLine + "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-BHDY"
                            frmValOptions.rbContinue.Enabled = False
                            frmValOptions.callerform = "TXT"
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            ' Show is modeless, so the method leaves at once and the preview is
                            ' not opened in this pass.
                            frmValOptions.Show()
                            Exit Sub


                        End If
                    Else

                        bIsBankHolidayPC = True
                    End If


                    If Not System.IO.File.Exists(m_stringpath + "IFSCPC.xml") Then

                        If nbIFSCSelectoin.Number = -1 Then

                            frmValOptions.llbIFSC.Enabled = True
                            frmValOptions.llbBkHolidays.Enabled = False

                            frmValOptions.rbSelection.Text = "IFSCPC.xml file is not found under '" + m_stringpath + "'." + vbNewLine + "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-IFSC"
                            frmValOptions.rbContinue.Enabled = False
                            frmValOptions.callerform = "TXT"
                            frmValOptions.Text = "Validation Options > IFSC Codes"
                            frmValOptions.Show()
                            Exit Sub


                        End If
                    Else

                        bIsIFSCPC = True
                    End If

                    ' Only a present file with no recorded choice is checked for age; a current
                    ' file sets the selection to 2, so later previews in this session skip reading
                    ' it.
                    If bIsBankHolidayPC = True And nbBKHolidaySelection.Number = -1 Then

                        If IsXMLFileOutdated("BankHolidayPC.xml") Then

                            frmValOptions.prompt_status = "BHDY"
                            frmValOptions.callerform = "TXT"
                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is outdated. Please download the latest data from the following URL and put it into" + vbNewLine + "'" + AppDomain.CurrentDomain.BaseDirectory + "' folder."
                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            ' Unlike the missing-file prompt this one is modal, and the preview
                            ' still stops after it closes.
                            frmValOptions.ShowDialog()
                            Exit Sub

                        Else
                            nbBKHolidaySelection.Number = 2

                        End If
                    End If

                    If bIsIFSCPC = True And nbIFSCSelectoin.Number = -1 Then

                        If IsXMLFileOutdated("IFSCPC.xml") Then

                            frmValOptions.prompt_status = "IFSC"
                            frmValOptions.callerform = "TXT"
                            frmValOptions.rbSelection.Text = "IFSCPC.xml file is outdated. Please download the latest data from the following URL and put it into" + vbNewLine + " '" + AppDomain.CurrentDomain.BaseDirectory + "' folder."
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
                    ' Errors inside the checks are rethrown with only their message, and the outer
                    ' handler reports them.
                    Throw New Exception(ex.Message)
                End Try

                ' The final selections are copied to module-level values for use outside this
                ' form.
                BKHDAYSelection = nbBKHolidaySelection.Number
                IFSSelection = nbIFSCSelectoin.Number

            ElseIf MasterTemplateTextBox.Text.Equals("Omakase Custom Duty 2", StringComparison.InvariantCultureIgnoreCase) OrElse _
            MasterTemplateTextBox.Text.Equals("Omakase Cheque Printing 2", StringComparison.InvariantCultureIgnoreCase) Then

                ' These two templates need only the holiday URL, found by name in MapBankFields
                ' instead of by position, and they check only BankHolidayPC.xml; IFSSelection is
                ' left as it was.
                Dim mapbankField As New MapBankField
                mapbankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("Holidays URL"))
                BKHOLIDAYSURL = mapbankField.BankSampleValue

                Try

                    If Not System.IO.File.Exists(m_stringpath + "BankHolidayPC.xml") Then

                        If nbBKHolidaySelection.Number = -1 Then

                            frmValOptions.llbIFSC.Enabled = False
                            frmValOptions.llbBkHolidays.Enabled = True

                            frmValOptions.rbSelection.Text = "BankHolidayPC.xml file is not found under (" + m_stringpath + ") folder." + vbNewLine + "Please download the file from the following URL and place it into the stated folder."
                            frmValOptions.prompt_status = "FNE-BHDY"
                            frmValOptions.rbContinue.Enabled = False
                            frmValOptions.callerform = "TXT"
                            frmValOptions.Text = "Validation Options > Bank Holidays"
                            frmValOptions.Show()
                            Exit Sub

                        End If
                    Else
                        bIsBankHolidayPC = True
                    End If

                    ' Same age check as above: an outdated file opens a modal prompt and stops,
                    ' and a current file records 2.
                    If bIsBankHolidayPC = True And nbBKHolidaySelection.Number = -1 Then
                        If IsXMLFileOutdated("BankHolidayPC.xml") Then
                            frmValOptions.prompt_status = "BHDY"
                            frmValOptions.callerform = "TXT"
                            frmValOptions.rbSelection.Text = "Bank Holidays XML Data file is outdated. Please download the latest data from the following URL and put it into" + vbNewLine + " '" + AppDomain.CurrentDomain.BaseDirectory + "' folder."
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
                BKHDAYSelection = nbBKHolidaySelection.Number

            ElseIf MasterTemplateTextBox.Text.Equals("Omakase Funds Transfer Invoice", StringComparison.InvariantCultureIgnoreCase) Or _
                   MasterTemplateTextBox.Text.Equals("INDIA_NACH", StringComparison.InvariantCultureIgnoreCase) Then

                ' These templates look up both URLs by name and check both files together, so a
                ' single prompt can cover both files.
                Dim mapbankField As New MapBankField
                mapbankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("IFSC Code URL"))
                IFSCURL = mapbankField.BankSampleValue

                mapbankField = _datamodel.MapBankFields(_datamodel.MapBankFields.IndexOf("Holidays URL"))
                BKHOLIDAYSURL = mapbankField.BankSampleValue

                Try
                    ' m_or0 and m_or1 stay True while the holiday and IFSC files need no action
                    ' and turn False for a file that needs a download; m_both is set when either
                    ' one does.
                    Dim m_both As Boolean = False
                    Dim m_or0 As Boolean = True
                    Dim m_or1 As Boolean = True

                    'for BankHolidayPC.xml
                    If Not System.IO.File.Exists(m_stringpath + "BankHolidayPC.xml") Then
                        If nbBKHolidaySelection.Number = -1 Then
                            m_both = True
                            m_or0 = False     'select bankholidaysURL
                        End If
                    Else
                        bIsBankHolidayPC = True
                    End If

                    'for IFSCPC.xml                
                    If Not System.IO.File.Exists(m_stringpath + "IFSCPC.xml") Then
                        If nbIFSCSelectoin.Number = -1 Then
                            m_both = True
                            m_or1 = False 'select ifsccodesURL
                        End If
                    Else
                        bIsIFSCPC = True
                    End If

                    ' Missing files take priority: if any is missing with no recorded choice, the
                    ' combined prompt names it and the age checks are skipped in this pass.
                    If m_both Then
                        ' A link is enabled only for a file that needs a download; for example, a
                        ' present holiday file and a missing IFSC file with selection -1 give
                        ' m_or0 True and m_or1 False, so only the IFSC link is enabled and
                        ' prompt_status becomes FNE-IFSC.
                        frmValOptions.llbIFSC.Enabled = Not m_or1
                        frmValOptions.llbBkHolidays.Enabled = Not m_or0

                        frmValOptions.rbContinue.Enabled = False
                        frmValOptions.callerform = "TXT"
                        frmValOptions.Text = "Validation Options > Bank Holidays & IFSC Codes"
                        frmValOptions.llbIFSC.Top = 100
                        frmValOptions.llbBkHolidays.Top = 100

                        Dim strMsg As String
                        strMsg = ""

                        If Not m_or0 AndAlso Not m_or1 Then
                            strMsg &= "BankHolidayPC.xml and IFSCPC.xml files are"
                            frmValOptions.prompt_status = "FNE-BHDY-IFSC"
                        ElseIf Not m_or0 Then
                            strMsg &= "BankHolidayPC.xml file is"
                            frmValOptions.prompt_status = "FNE-BHDY"
                        ElseIf Not m_or1 Then
                            strMsg &= "IFSCPC.xml file is"
                            frmValOptions.prompt_status = "FNE-IFSC"
                        End If
                        frmValOptions.rbSelection.Text = strMsg + " not found under (" + m_stringpath + ")." + vbNewLine + "Please download the file from the following URL and place it into the stated folder."

                        frmValOptions.Show()

                        Exit Sub

                    Else
                        ' Reached only when nothing was reported missing; outdated files are
                        ' marked the same way, while a current file records 2 right away.
                        If bIsBankHolidayPC = True And nbBKHolidaySelection.Number = -1 Then
                            If IsXMLFileOutdated("BankHolidayPC.xml") Then
                                m_both = True
                                m_or0 = False
                            Else
                                nbBKHolidaySelection.Number = 2
                            End If
                        End If

                        If bIsIFSCPC = True And nbIFSCSelectoin.Number = -1 Then
                            If IsXMLFileOutdated("IFSCPC.xml") Then
                                m_both = True
                                m_or1 = False
                            Else
                                nbIFSCSelectoin.Number = 2
                            End If
                        End If

                        ' Example: both files present, the holiday file outdated and the IFSC file
                        ' current give m_or0 False, m_or1 True, IFSC selection 2 and prompt_status
                        ' BHDY; the modal prompt opens, the preview stops, and the next Preview
                        ' skips the IFSC read. This prompt leaves rbContinue as it is.
                        If m_both Then
                            frmValOptions.llbIFSC.Enabled = Not m_or1
                            frmValOptions.llbBkHolidays.Enabled = Not m_or0
                            frmValOptions.callerform = "TXT"
                            frmValOptions.Text = "Validation Options > Bank Holidays & IFSC Codes"
                            frmValOptions.llbIFSC.Top = 100
                            frmValOptions.llbBkHolidays.Top = 100

                            Dim strMsg As String
                            strMsg = ""

                            If Not m_or0 AndAlso Not m_or1 Then
                                strMsg &= "Bank Holidays and IFSC Codes XML files are"
                                frmValOptions.prompt_status = "BHDY-IFSC"
                            ElseIf Not m_or0 Then
                                strMsg &= "Bank Holidays XML file is"
                                frmValOptions.prompt_status = "BHDY"
                            ElseIf Not m_or1 Then
                                strMsg &= "IFSC Codes XML file is"
                                frmValOptions.prompt_status = "IFSC"
                            End If

                            frmValOptions.rbSelection.Text = strMsg + " outdated." + vbNewLine + "Please download the latest data from the following URL and put it into '" + AppDomain.CurrentDomain.BaseDirectory + "' folder."

                            frmValOptions.ShowDialog()

                            Exit Sub

                        End If
                    End If
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try
                BKHDAYSelection = nbBKHolidaySelection.Number
                IFSSelection = nbIFSCSelectoin.Number

            End If

            ' Reached only when every applicable check passed or when the chosen master template
            ' needs no XML checks.
            frmPreview.ShowPreview(_datamodel, _masterTemplateList, False, Nothing, _objPreview)


            Me.Cursor = Cursors.Default
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on Preview : ", ex.Message)
            Me.Cursor = Cursors.Default

        Finally

            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Gathers one message line per empty required field and shows them together, so the user sees
    ''' every missing input at once; the eliminate-character and definition-file fields are not
    ''' checked.
    ''' </summary>
    Private Function IsFieldValid() As Boolean
        Dim strError As String = String.Empty

        If CommonTemplateComboBox.Text = String.Empty Then
            strError &= String.Format(MsgReader.GetString("E00000050"), "Common Template Name") & vbNewLine
        End If

        If SourceFileTextBox.Text = String.Empty Then
            strError &= String.Format(MsgReader.GetString("E00000050"), "Source File Name") & vbNewLine
        End If

        If RemoveRowsTextBox.Number = String.Empty Then
            strError &= String.Format(MsgReader.GetString("E00000050"), "Remove Rows from End") & vbNewLine
        End If

        If SaveLocationTextBox.Text = String.Empty Then
            strError &= String.Format(MsgReader.GetString("E00000050"), "Save Location") & vbNewLine
        End If

        If strError = String.Empty Then
            Return True
        Else
            ZALVALIXExceptionManager.LogAndShowError("Error on Preview : ", strError)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the user cancels the hashing dialog; any other output format, a
    ''' setting other than the exact string True, or any other dialog result lets the preview
    ''' continue.
    ''' </summary>
    Private Function ShowHash() As Boolean

        If _masterTemplateList.OutputFormat = GCMSFormat.OutputFormatString Then
            If My.Settings.GCMSHashing = "True" Then
                Using frmHashView As New frmGCMSHashingView
                    ' The hash is computed for the chosen source file before the dialog is shown,
                    ' and Using disposes the dialog afterwards.
                    frmHashView.GetHash(SourceFileTextBox.Text)

                    If frmHashView.ShowDialog = DialogResult.Cancel Then
                        Return False
                    End If
                End Using
            End If
        End If
        Return True

    End Function


    ''' <summary>
    ''' Reads the first date marker from an XML file in the application folder and judges its age by
    ''' a rule chosen from the file name; parse errors, including a missing marker that leaves the
    ''' text empty, propagate to the caller.
    ''' </summary>
    Private Function IsXMLFileOutdated(ByVal fn As String) As Boolean
        Dim IsOutdated As Boolean
        Dim strXMLLastUpdated As String = ""
        Dim intCurrentYear As Integer = 0
        Dim dtmXMLLastUpdate As New Date
        Dim dtmFromDate As New Date

        Dim bFlag As Boolean = False
        Dim strPath As String
        Dim xmlR As XmlTextReader = Nothing

        Try
            strPath = AppDomain.CurrentDomain.BaseDirectory + fn

            IsOutdated = False

            xmlR = New XmlTextReader(strPath)
            ' With no resolver set, external resources referenced by the document are not fetched
            ' while it is read.
            xmlR.XmlResolver = Nothing

            ' The loop stops at the first marker found, so the rest of the file is never read.
            While xmlR.Read And Not bFlag

                ' For the IFSC file the marker is the trimmed text of the first LastUpdate
                ' element; for any other file name it is the Date attribute of the first holiday
                ' element that has one.
                If fn.ToUpper.Equals("IFSCPC.XML") Then
                    If xmlR.Name.ToString() = "LastUpdate" Then
                        strXMLLastUpdated = Trim(xmlR.ReadString())
                        bFlag = True
                        Exit While

                    End If

                Else

                    If xmlR.Name.ToString = "holiday" Then

                        If xmlR.HasAttributes Then

                            While xmlR.MoveToNextAttribute
                                If xmlR.Name = "Date" Then

                                    strXMLLastUpdated = xmlR.Value
                                    bFlag = True
                                    Exit While

                                End If
                            End While

                        End If
                    End If
                End If

            End While

            xmlR.Close()

            If fn.ToUpper.Equals("IFSCPC.XML") Then

                ' Only the first eight characters are used, parsed as yyyyMMdd in the invariant
                ' culture, so anything after them is ignored; shorter text makes Substring throw.
                dtmXMLLastUpdate = Date.ParseExact(strXMLLastUpdated.Substring(0, 8), "yyyyMMdd", CultureInfo.InvariantCulture.DateTimeFormat)
                ' Weekday with Sunday first counts Sunday as 1 and Saturday as 7, so stepping back
                ' that many days lands on the previous Saturday: on a Wednesday (4) the cutoff is
                ' four days back, on a Sunday (1) one day back.
                dtmFromDate = Now.AddDays(-1 * Weekday(Today, FirstDayOfWeek.Sunday))
                ' Compared by date only: an update dated on or after that Saturday is current, and
                ' anything earlier is outdated.
                If Date.Compare(dtmXMLLastUpdate, dtmFromDate.Date) < 0 Then
                    IsOutdated = True
                End If

            Else

                ' For the holiday file, everything after the first four characters of the Date
                ' attribute must parse as an integer year; the file becomes outdated once the
                ' current year passes that year, so a file for the current year stays current
                ' until the year ends.
                intCurrentYear = Now.Year

                If intCurrentYear > Convert.ToInt32(strXMLLastUpdated.Substring(4)) Then
                    IsOutdated = True
                End If
            End If


            If IsOutdated Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on every path, including when parsing throws.
            If xmlR IsNot Nothing Then xmlR.Close()
        End Try

    End Function

End Class
