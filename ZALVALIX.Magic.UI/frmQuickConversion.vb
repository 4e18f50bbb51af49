' Runs a saved "quick conversion" setup with one click, or opens one of the manual conversion
' screens. On load, the form reads magic.xml into either the old or the new configuration master
' and captions and enables six setup buttons. A setup-button click selects a
' QuickConfigurationItem into the shared setup field, and ConvertSource then validates it, loads
' the common and master templates, and fills the file-format object in AssignValues. ConvertSource
' then shows the preview, and CheckForValidationErrors handles consolidation, trimming, prompts,
' conversion and file generation in that order. The fields _objPreview, _dataModel and
' _masterTemplateList are rebuilt on each run and are read by every later step.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.IO
Imports ZALVALIX.Magic.UI.frmMain
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.GCMS_MT

Public Class frmQuickConversion
    ''' <summary>
    ''' Shared resource reader for the message texts (codes such as E03030020), taken from the
    ''' Resources set in the assembly that holds ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)
    ''' <summary>
    ''' File-format object for the current run, created by ConvertSource from the master template's
    ''' output format and then filled by AssignValues.
    ''' </summary>
    Private _objPreview As BaseFileFormat
    Private _masterTemplateList As MasterTemplate.MasterTemplateList
    Private _dataModel As CommonTemplate.ICommonTemplate
    ''' <summary>
    ''' The configuration item being run. It starts as an empty item and is replaced on each click
    ''' by a reference into the global configuration, so edits made to it during a run (such as
    ''' stripping ".mct" or filling the source file) change that global item too.
    ''' </summary>
    Private setup As New QuickConfigurationItem
    ''' <summary>
    ''' The manual conversion form opened last; it is kept when a click matches none of the three
    ''' button names.
    ''' </summary>
    Private _frmConversion As Form

    ''' <summary>
    ''' Builds empty masters before reading, so whichever one the file does not fill still exists
    ''' when the buttons are set up.
    ''' </summary>
    Private Sub frmQuickConversion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            GBLConfigurationMaster = New ConfigurationMaster
            GBLNEWConfigurationMaster = New QuickConversionConfigMaster

            Try
                ' The file is read as the old format first; an InvalidOperationException from that
                ' read sends it to the new-format reader, while any other error is rethrown to the
                ' outer handler, which logs it and shows it.
                GBLConfigurationMaster = ConfigurationMaster.ReadConfigurationFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "magic.xml"))
            Catch ex As InvalidOperationException
                GBLNEWConfigurationMaster = QuickConversionConfigMaster.ReadConfigurationFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "magic.xml"))
            Catch ex As Exception
                Throw ex
            End Try

            ' The flag chosen here decides which of the two masters drives the buttons, both here
            ' and on each click.
            Dim isOldMagicFile As Boolean = HelperModule.isOldMagicXMLFile

            If isOldMagicFile = True Then

                '========== Old Magic.xml==========
                SetButtonText(GBLConfigurationMaster.Setup1, btnSetup1)
                SetButtonText(GBLConfigurationMaster.Setup2, btnSetup2)
                SetButtonText(GBLConfigurationMaster.Setup3, btnSetup3)
                SetButtonText(GBLConfigurationMaster.Setup4, btnSetup4)
                SetButtonText(GBLConfigurationMaster.Setup5, btnSetup5)
                SetButtonText(GBLConfigurationMaster.Setup6, btnSetup6)

            Else

                '========== New Magic.xml==========
                btnSetup1.Enabled = False
                btnSetup2.Enabled = False
                btnSetup3.Enabled = False
                btnSetup4.Enabled = False
                btnSetup5.Enabled = False
                btnSetup6.Enabled = False

                If GBLNEWConfigurationMaster.SetupList.Count > 0 Then
                    For Each ConfigSet As QCSetup In GBLNEWConfigurationMaster.SetupList

                        If ConfigSet.SetupButton.Equals("Setup1", StringComparison.InvariantCultureIgnoreCase) Then
                            btnSetup1.Text = ConfigSet.QcItem.TemplateName
                            btnSetup1.Enabled = True
                        ElseIf ConfigSet.SetupButton.Equals("Setup2", StringComparison.InvariantCultureIgnoreCase) Then
                            btnSetup2.Text = ConfigSet.QcItem.TemplateName
                            btnSetup2.Enabled = True
                        ElseIf ConfigSet.SetupButton.Equals("Setup3", StringComparison.InvariantCultureIgnoreCase) Then
                            btnSetup3.Text = ConfigSet.QcItem.TemplateName
                            btnSetup3.Enabled = True
                        ElseIf ConfigSet.SetupButton.Equals("Setup4", StringComparison.InvariantCultureIgnoreCase) Then
                            btnSetup4.Text = ConfigSet.QcItem.TemplateName
                            btnSetup4.Enabled = True
                        ElseIf ConfigSet.SetupButton.Equals("Setup5", StringComparison.InvariantCultureIgnoreCase) Then
                            btnSetup5.Text = ConfigSet.QcItem.TemplateName
                            btnSetup5.Enabled = True
                        ElseIf ConfigSet.SetupButton.Equals("Setup6", StringComparison.InvariantCultureIgnoreCase) Then
                            btnSetup6.Text = ConfigSet.QcItem.TemplateName
                            btnSetup6.Enabled = True
                        End If
                    Next
                End If
            End If

            ' Shows the application's product version under the buttons.
            MagciVersionLabel.Text = "Version " & Application.ProductVersion

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on loading Quick Conversion screen : ", ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared click handler for all six setup buttons: it picks the item for the clicked button,
    ''' then runs ConvertSource when one was found.
    ''' </summary>
    Private Sub ReadConfigurationSetup(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetup1.Click, btnSetup2.Click, btnSetup3.Click, btnSetup4.Click, btnSetup5.Click, btnSetup6.Click

        Dim HasSourceFile As Boolean = False

        Try
            If HelperModule.isOldMagicXMLFile = True Then
                ' The old format maps each button name to a fixed property; a name outside the six
                ' leaves setup as it was.
                Select Case CType(sender, Button).Name
                    Case "btnSetup1"
                        setup = GBLConfigurationMaster.Setup1
                    Case "btnSetup2"
                        setup = GBLConfigurationMaster.Setup2
                    Case "btnSetup3"
                        setup = GBLConfigurationMaster.Setup3
                    Case "btnSetup4"
                        setup = GBLConfigurationMaster.Setup4
                    Case "btnSetup5"
                        setup = GBLConfigurationMaster.Setup5
                    Case "btnSetup6"
                        setup = GBLConfigurationMaster.Setup6
                End Select
            Else
                If GBLNEWConfigurationMaster.SetupList.Count > 0 Then
                    For Each ConfigSet As QCSetup In GBLNEWConfigurationMaster.SetupList
                        ' In the new format a setup is found by matching the clicked button's name
                        ' against its SetupButton, ignoring case, and the first match wins.
                        ' If nothing matches, setup keeps whatever item was run before.
                        If ("btn" & ConfigSet.SetupButton).Equals(CType(sender, Button).Name, StringComparison.InvariantCultureIgnoreCase) Then
                            setup = ConfigSet.QcItem
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Taken before ConvertSource runs, because validation may fill SourceFileName from the
            ' file browser.
            HasSourceFile = setup IsNot Nothing AndAlso setup.SourceFileName IsNot Nothing AndAlso setup.SourceFileName.Trim <> String.Empty
            If setup IsNot Nothing Then
                ConvertSource()
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on converting source file : ", ex.Message.ToString)
        Finally
            ' When the item had no source file of its own, the file picked in the browser is
            ' blanked again after the run, even if the run failed. As a result, the next click on
            ' the same button prompts for a file again instead of reusing the last one.
            If HasSourceFile = False AndAlso setup IsNot Nothing Then
                setup.SourceFileName = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the text, Excel or SWIFT manual conversion form as a child of the main window, using
    ''' the forms' default instances.
    ''' </summary>
    Private Sub ShowManualConversionScreen(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnText.Click, btnExcel.Click, btnSWIFT.Click
        Try
            Select Case CType(sender, Button).Name
                Case "btnText"
                    _frmConversion = frmConvertCommonTransactionText
                Case "btnExcel"
                    _frmConversion = frmConvertCommonTransactionExcel
                Case "btnSWIFT"
                    _frmConversion = frmConvertCommonTransactionSWIFT
            End Select

            If _frmConversion IsNot Nothing Then
                _frmConversion.MdiParent = frmMain
                _frmConversion.Visible = True
                _frmConversion.StartPosition = FormStartPosition.CenterScreen
                _frmConversion.Show()
                ' Places the child window by fixed sizes of 716 by 340 rather than by its real
                ' size: for a main window 1316 wide, Left is (1316-716)/2 = 300, and for a height
                ' of 1000, Top is (1000-340)/3 = 220.
                _frmConversion.Left = (frmMain.Width - 716) / 2
                _frmConversion.Top = (frmMain.Height - 340) / 3
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on loading Manual Conversion screen : ", ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Old-format captioning: a button is enabled and shows the trimmed template name only when
    ''' that name is present, and is otherwise disabled with its caption unchanged.
    ''' </summary>
    Private Sub SetButtonText(ByVal setup As QuickConfigurationItem, ByVal btnSetup As Button)

        If HelperModule.IsNothingOrEmptyString(setup.TemplateName) = False Then
            btnSetup.Enabled = True
            btnSetup.Text = HelperModule.TrimmedString((setup.TemplateName))
        Else
            btnSetup.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the selected setup into _objPreview. It needs ConvertSource to have set _objPreview,
    ''' _dataModel and _masterTemplateList first. It returns False only when the value-date lookup
    ''' answers "RESET", which stops the run. Otherwise it returns True, even if the unstructured
    ''' step does not succeed.
    ''' </summary>
    Private Function AssignValues() As Boolean

        Dim intermediateFile As String = String.Empty
        Dim valueDate As String = String.Empty

        _objPreview.SourceFormat = HelperModule.TrimmedString(setup.SourceFormat)
        _objPreview.CommonTemplateName = HelperModule.TrimmedString(setup.CommonTemplateName)
        _objPreview.MasterTemplateName = _dataModel.OutputTemplateName
        _objPreview.SourceFileName = HelperModule.TrimmedString(setup.SourceFileName)
        _objPreview.UseValueDate = setup.ValueDateCheck
        '-----------------------------------------------
        If setup.ValueDateCheck Then
            ' The value date is worked out from the setup's numeric value together with the master
            ' template name and output format.
            valueDate = ConversionModule.GetValueDate(setup.ValueDate, _objPreview.MasterTemplateName, _masterTemplateList.OutputFormat)
            If valueDate = "RESET" Then
                Return False
            Else
                _objPreview.ValueDate = valueDate
            End If
        End If

        ' Empty text settings become "" and empty row counts become 0. IIf evaluates both of its
        ' arguments, so both branches run on every call.
        _objPreview.OutputFileName = IIf(HelperModule.IsNothingOrEmptyString(setup.OutputFileName) = True, "", HelperModule.TrimmedString(setup.OutputFileName))
        _objPreview.RemoveRowsFromEnd = IIf(HelperModule.IsNothingOrEmptyString(setup.RemoveRowsFromEnd) = True, 0, setup.RemoveRowsFromEnd)
        _objPreview.EliminatedCharacter = IIf(HelperModule.IsNothingOrEmptyString(setup.EliminateChar) = True, "", HelperModule.TrimmedString(setup.EliminateChar))
        _objPreview.WorksheetName = IIf(HelperModule.IsNothingOrEmptyString(setup.SourceWorkSheet) = True, "", HelperModule.TrimmedString(setup.SourceWorkSheet))
        _objPreview.TransactionEndRow = IIf(HelperModule.IsNothingOrEmptyString(setup.TransactionEndsRow) = True, 0, setup.TransactionEndsRow)
        ' A blank save location falls back to the default folder for the source format (see
        ' GetOutputFileFolder).
        _objPreview.SaveLocation = IIf(HelperModule.IsNothingOrEmptyString(setup.SaveLocation) = True, GetOutputFileFolder(setup.SourceFormat), HelperModule.TrimmedString(setup.SaveLocation))
        _objPreview.DefinitionFile = IIf(HelperModule.IsNothingOrEmptyString(setup.DefinitionFile) = True, "", HelperModule.TrimmedString(setup.DefinitionFile))

        ' The unstructured step is triggered by the common template's definition file. The
        ' converter is given the setup's definition file, or the template's when the setup has none.
        If _dataModel.DefinitionFile <> String.Empty Then

            If _objPreview.DefinitionFile = String.Empty Then
                _objPreview.DefinitionFile = _dataModel.DefinitionFile
            End If
            Dim _objUnstructured As New UnstructuredFileConverter.UnstructuredFileConverter
            _objUnstructured.DefinitionFile = _objPreview.DefinitionFile
            ' The intermediate file path comes from application settings, and it is handed to the
            ' preview only when the converter reports success; on failure, IntermediaryFileName is
            ' left as it was.
            intermediateFile = My.Settings.IntermediateFile
            If _objUnstructured.UnstructuredFileConverter(frmLogin.GsUserName, _objPreview.DefinitionFile, _
                                                              _objPreview.SourceFileName, intermediateFile, "D", _
                                                              ";", "{""}") = True Then
                _objPreview.IntermediaryFileName = intermediateFile
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs one setup end to end. The steps are: validate it, strip ".mct" from the template name,
    ''' load the common template for the source format, load the master template list, and create
    ''' and fill the file-format object. It then checks the GCMS hash, shows the preview and hands
    ''' over to CheckForValidationErrors. Each failed step ends the run quietly, because its own
    ''' step has already shown a message.
    ''' </summary>
    Private Sub ConvertSource()
        If isValidateSetupInfo(setup) = True Then

            ' "Payroll.mct" becomes "Payroll"; only all-lower or all-upper extensions are removed.
            ' Because setup points into the global configuration, the stored name stays stripped
            ' for later clicks.
            If setup.CommonTemplateName.EndsWith(".mct") = True Or setup.CommonTemplateName.EndsWith(".MCT") = True Then
                setup.CommonTemplateName = setup.CommonTemplateName.Remove(setup.CommonTemplateName.Length - 4)
            End If

            ' Other formats cannot reach here, since isValidateSetupInfo rejects them in its Case
            ' Else.
            Select Case setup.SourceFormat.Trim.ToUpper
                Case "TXT"
                    _dataModel = New CommonTemplateTextDetail
                    _dataModel = LoadTextCommonTemplate(setup.CommonTemplateName)

                Case "EXCEL"
                    _dataModel = New CommonTemplateExcelDetail
                    _dataModel = LoadExcelCommonTemplate(setup.CommonTemplateName)

                Case "SWIFT"
                    _dataModel = New SwiftTemplate
                    _dataModel = LoadSWIFTCommonTemplate(setup.CommonTemplateName)

            End Select

            ' The master template list is found through the output template named by the loaded
            ' common template.
            _masterTemplateList = GetMasterTemplateList(_dataModel.OutputTemplateName)

            _objPreview = BaseFileFormat.CreateFileFormat(_masterTemplateList.OutputFormat)

            If AssignValues() = True Then
                If ShowHash() Then

                    ' For the MYGIROEmail format with consolidation turned on, the preview object
                    ' is marked as consolidated before the preview is built.
                    If _masterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString AndAlso setup.ConsolidateData Then
                        _objPreview.IsConsolidated = True
                    End If
                    ' After the preview is shown, its data table is checked: a missing table skips
                    ' the validation step, and an empty table ends the run.
                    frmPreview.ShowPreview(_dataModel, _masterTemplateList, True, setup, _objPreview)

                    If Not _objPreview.PreviewDataTable Is Nothing Then
                        If _objPreview.PreviewDataTable.Rows.Count = 0 Then
                            Exit Sub
                        End If

                        CheckForValidationErrors()
                    End If

                Else
                    Exit Sub
                End If

            Else
                Exit Sub
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs after the preview. Its order is: stop on mandatory-field errors, consolidate (except
    ''' for OMAKASE), prepare the grid and check again, enforce the GCMS row limit, then settle
    ''' validation errors by trimming, prompting or stopping. Last, it converts to the master
    ''' template, runs the MYGIROEmail checks after conversion, and either generates the file and
    ''' closes the preview or leaves the grid open for correction.
    ''' </summary>
    Private Sub CheckForValidationErrors()
        'MalMail and OMKS already have mandatory fields raising validation error
        If _objPreview.IsErrorWithMandatoryFields = True Then
            Exit Sub
        Else
            'Consolidate data
            If _masterTemplateList.OutputFormat <> OMAKASEFormat.OutputFormatString Then
                If setup.ConsolidateData Then
                    Dim isError As Boolean = False
                    ' Consolidation reports failure only through isError; on failure the run stops
                    ' here, before the grid is prepared.
                    ConsolidateData(setup, _masterTemplateList, isError)
                    If isError Then
                        Exit Sub
                    End If
                End If
            End If

            frmPreview.UcCommonTemplatePreview1.PrepareGridForDisplay()

            ' Checked a second time so that a mandatory-field flag raised during consolidation or
            ' grid preparation also stops the run.
            If _objPreview.IsErrorWithMandatoryFields = True Then
                Exit Sub
            End If
        End If

        'GCMS allows at most 1000 records
        If _masterTemplateList.OutputFormat = GCMSFormat.OutputFormatString Then
            ' Exactly 1000 rows pass; 1001 rows show the error and stop.
            If _objPreview.PreviewDataTable.Rows.Count > 1000 Then
                MessageBox.Show(MsgReader.GetString("E09030210"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        If _objPreview.ValidationErrors.Count > 0 Then 'Validation error exists

            ' With TrimData set, every validation error path is replaced by trimming, with no
            ' prompt.
            If setup.TrimData Then
                _objPreview.TrimData()
            Else
                ' Only the first validation error is examined; when it is the Malaysia GIRO
                ' maximum-payment message, the run goes on without trimming.
                If _masterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString And _objPreview.ValidationErrors(0).Description.Contains("'Payment Amount' should not be greater than") Then
                    'continue to convert common template regardless Payment Amount > Maximum Payment Amount 
                ElseIf _masterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString Then

                    ' For MYGIROEmail, only over-length data needs an answer: Yes trims it and No
                    ' stops. Any other error, or no error at all, goes on to conversion.
                    If _objPreview.ValidationErrorExists("maximum length") Then
                        Dim warning_msg As String = _
                            "There are still Customer Data Greater than Max Length in Master Template." & vbCrLf & _
                            "Do you want the system to truncate the data on your behalf or, " & vbCrLf & _
                            "you want to modify the data manually* ?" & vbCrLf & vbCrLf & _
                            vbTab & "'Yes', Data will be truncated by the system." & vbCrLf & _
                            vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                            "* If the particular field is set to 'editable'."

                        Dim rslt As DialogResult = MessageBox.Show(warning_msg, "Convert Common Transaction", _
                                                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If rslt = Windows.Forms.DialogResult.Yes Then
                            _objPreview.TrimData()
                        Else
                            Exit Sub
                        End If
                    End If
                Else
                    ' Other formats with errors go on only when consolidated. Over-length data
                    ' then gets the same Yes/No prompt; without consolidation the run stops here.
                    If _objPreview.IsConsolidated Then
                        If _objPreview.ValidationErrorExists("maximum length") Then
                            Dim warning_msg As String = _
                                "There are still Customer Data Greater than Max Length in Master Template." & vbCrLf & _
                                "Do you want the system to truncate the data on your behalf or, " & vbCrLf & _
                                "you want to modify the data manually* ?" & vbCrLf & vbCrLf & _
                                vbTab & "'Yes', Data will be truncated by the system." & vbCrLf & _
                                vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                                "* If the particular field is set to 'editable'."

                            Dim rslt As DialogResult = MessageBox.Show(warning_msg, "Convert Common Transaction", _
                                                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If rslt = Windows.Forms.DialogResult.Yes Then

                                _objPreview.TrimData()
                            Else
                                Exit Sub
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        'Converting to master template format
        '---------------------------------------------------------------------------------
        frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = False
        _objPreview.DoConvert(_dataModel, _masterTemplateList)
        frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = True
        frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.ResetBindings(False)
        ' The saved pre-split copy is cleared, so only the splitting below can set it for this
        ' run.
        _objPreview.PreviewDataTable_Original = Nothing

        '----------------------------------------------------------------------------------------
        If _masterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString Then
            ' A payment amount that differs from the invoice total can be accepted with Yes; No
            ' stops so that the data can be edited.
            If _objPreview.ValidationErrorExists("must be equal to Total Invoice Amount") OrElse _objPreview.ValidationErrorExists("must be equal to Payment Amount") Then
                Dim msg_validation As String = _
                    "There are data with Payment Amount not equal to Total Invoice Amount." & vbCrLf & _
                    "Would you like to proceed with conversion?" & vbCrLf & vbCrLf & _
                    vbTab & "'Yes', Payment Amount and Total Invoice Amount difference will be ignored." & vbCrLf & _
                    vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                    "* If the particular field is set to 'editable'."

                Dim rslt As DialogResult = MessageBox.Show(msg_validation, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If rslt = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            If _objPreview.ValidationErrorExists("maximum payment amount") Then
                Dim txt_outfile As String = _
                    "Maximum Payment Amount allowed per transaction is " & (Val(_objPreview.TblBankFields("Payment Amount").BankSampleValue) / 100).ToString("#,###") & " MYR." & vbCrLf & _
                    "One or more transaction records exceeded the maximum amount." & vbCrLf & _
                    "System will split these transactions automatically, including the invoice amount." & vbCrLf & _
                    "Please click 'OK' to confirm or 'Cancel' to stop the process."

                ' The table is copied before the prompt, so the data as it was before splitting
                ' stays in PreviewDataTable_Original.
                _objPreview.PreviewDataTable_Original = _objPreview.PreviewDataTable.Copy

                If MessageBox.Show(txt_outfile, "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
                    _objPreview.Apply_Transaction_Splitting()
                    frmPreview.UcCommonTemplatePreview1.ResetGridDisplay()
                Else
                    Exit Sub
                End If
            End If
        End If

        ' Malaysia GIRO treats a first error that is only about the maximum payment as no error,
        ' and generates the file. Any other first error leaves the grid open instead. Every other
        ' format generates the file only when there are no errors at all.
        If _masterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString Then
            If _objPreview.ValidationErrors.Count > 0 Then 'Validation error exists
                If _objPreview.ValidationErrors(0).Description.Contains("'Payment Amount' should not be greater than") <> True Then
                    'Do not show grid for PreviewFlow
                    frmPreview.UcCommonTemplatePreview1.PrepareGridForDisplay()
                Else
                    'Continue to convert common templates regardless of Paymnet Amount > Maximum Payment Amount
                    Dim _generate As Boolean = False
                    _generate = ConversionModule.GenerateFile(_dataModel, _masterTemplateList, True, _objPreview)
                    frmPreview.Close()
                End If
            Else
                'convert files if there are not validation errors
                Dim _generate As Boolean = False
                _generate = ConversionModule.GenerateFile(_dataModel, _masterTemplateList, True, _objPreview)
                frmPreview.Close()
            End If
        Else
            If _objPreview.ValidationErrors.Count > 0 Then 'Validation error exists
                'Do not show grid for PreviewFlow
                frmPreview.UcCommonTemplatePreview1.PrepareGridForDisplay()
            Else
                'convert files if there are not validation errors
                Dim _generate As Boolean = False
                _generate = ConversionModule.GenerateFile(_dataModel, _masterTemplateList, True, _objPreview)
                frmPreview.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Groups the preview rows by the setup's comma-separated lists of group, reference and append
    ''' fields, and passes the payment mode and the sum-amount flag to the file-format object.
    ''' Failures are shown to the user and reported back through isError, which is reset to False at
    ''' the start; nothing is thrown to the caller.
    ''' </summary>
    Private Sub ConsolidateData(ByVal setup As QuickConfigurationItem, ByVal _masterTemplateList As MasterTemplate.MasterTemplateList, Optional ByRef isError As Boolean = False)
        Dim _GroupListByFields As New List(Of String)
        Dim _GroupListByRefField As New List(Of String)
        Dim _GroupListByRefAppend As New List(Of String)
        Dim errMessage As String = String.Empty
        Dim msgArr As String()
        isError = False
        Try
            ' Group fields are required; a missing list is a configuration error.
            If HelperModule.IsNothingOrEmptyString(setup.ConsolidateGroupFields) Then
                ZALVALIXExceptionManager.LogAndShowError("Error in Quick Configuration Setting", String.Format(MsgReader.GetString("E03030030"), "Consolidation Group By Fields"))
                isError = True
                Exit Sub
            End If

            ' "Account, Currency" becomes ["Account", "Currency"]. A list that is blank after
            ' trimming gives no entries rather than one empty entry.
            msgArr = setup.ConsolidateGroupFields.Split(",")
            If Not (msgArr.Length = 1 AndAlso msgArr(0).Trim = String.Empty) Then
                For Each str As String In msgArr
                    _GroupListByFields.Add(str.Trim)
                Next
            End If

            msgArr = setup.ConsolidateRefField.Split(",")
            If Not (msgArr.Length = 1 AndAlso msgArr(0).Trim = String.Empty) Then
                For Each str As String In msgArr
                    _GroupListByRefField.Add(str.Trim)
                Next
            End If

            msgArr = setup.ConsolidateRefAppend.Split(",")

            If Not (msgArr.Length = 1 AndAlso msgArr(0).Trim = String.Empty) Then
                For Each str As String In msgArr
                    _GroupListByRefAppend.Add(str.Trim)
                Next
            End If

            ' Each append field needs a reference field: 3 append fields with only 2 reference
            ' fields is rejected.
            If _GroupListByRefAppend.Count > _GroupListByRefField.Count Then
                ZALVALIXExceptionManager.LogAndShowError("Error in Quick Configuration Setting", String.Format(MsgReader.GetString("E03030030"), "Consolidation Reference and Append Fields"))
                isError = True
                Exit Sub
            End If

            For Each itm As String In _GroupListByFields
                If itm.Trim.Length Then
                    For Each col As String In _objPreview.TblBankFields.Keys
                        If col.ToUpper = itm.ToUpper Then
                            itm = col
                        End If
                    Next
                End If
            Next

            For Each itm As String In _GroupListByRefField
                If itm.Trim.Length Then

                    For Each col As String In _objPreview.TblBankFields.Keys
                        If col.ToUpper = itm.ToUpper Then
                            itm = col
                        End If
                    Next
                End If
            Next
            ' Mode "-" marks a negative payment option; any other value, including empty, does
            ' not.
            _objPreview.IsNegativePaymentOption = IIf(setup.ConsolidationPaymentMode = "-", True, False)
            _objPreview.PaymentOption = setup.ConsolidationPaymentMode
            _objPreview.IsCheckedSumAmount = setup.ConsolidationAmount
            _objPreview.IsNegativePaymentOption = IIf(setup.ConsolidationPaymentMode = "-", True, False)
            ' Events are paused during consolidation and the bindings are reset once afterwards,
            ' as in the conversion step.
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = False

            _objPreview.GenerateConsolidatedData(_GroupListByFields, _GroupListByRefField, _GroupListByRefAppend)
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = True
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.ResetBindings(False)

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error while consolidating records", ex.Message)
            isError = True
        End Try
    End Sub

    ''' <summary>
    ''' SWIFT sources default to the SWIFT output folder; TXT, EXCEL and any other value use the
    ''' common conversion folder.
    ''' </summary>
    Private Function GetOutputFileFolder(ByVal sourceFormat As String) As String
        Select Case sourceFormat.Trim.ToUpper
            Case "TXT"
                Return My.Settings.ConvertCommonFolder
            Case "EXCEL"
                Return My.Settings.ConvertCommonFolder
            Case "SWIFT"
                Return My.Settings.ConvertSWIFTFolder
            Case Else
                Return My.Settings.ConvertCommonFolder
        End Select
    End Function

    ''' <summary>
    ''' For GCMS output, when the GCMSHashing setting holds the text "True", it shows the hash of
    ''' the source file in a dialog. Cancel stops the run, and any other result, or any other
    ''' format, lets it go on.
    ''' </summary>
    Private Function ShowHash() As Boolean
        If _masterTemplateList.OutputFormat = GCMSFormat.OutputFormatString Then
            If My.Settings.GCMSHashing = True.ToString Then
                Using view As New frmGCMSHashingView
                    view.GetHash(setup.SourceFileName)

                    If view.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                        Return False
                    End If
                End Using

            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks the setup in the order listed above, showing a message and returning False at the
    ''' first failure (an empty file choice returns False without one). Along the way it can fill
    ''' the source file and worksheet from the browser. It also sets missing output names and
    ''' characters to "", and sets the global GIROMSTName and OFTMSTName to the matched template's
    ''' output template. Exceptions are logged and give False.
    ''' </summary>
    Private Function isValidateSetupInfo(ByVal setup As QuickConfigurationItem) As Boolean
        'order of validations: 
        ' 1. Source Format
        ' 2. Common Template
        ' 3. Source File
        ' 4. Save Location
        ' 5. Value Date
        ' 6. Output File Name
        ' 7. Remove Rows From End
        ' 8. Eliminate Char
        Dim blnFound As Boolean = False
        Try
            If HelperModule.IsNothingOrEmptyString(setup.SourceFormat) Then
                MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Source Format"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' The placeholder "No Value", in any case, counts as missing.
            If HelperModule.IsNothingOrEmptyString(setup.CommonTemplateName) Or setup.CommonTemplateName.Trim.ToUpper = "No Value".ToUpper Then
                MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Common Template Name"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' A missing source file opens the browser filtered by source format; the chosen file
            ' and worksheet are written back to the setup.
            If HelperModule.IsNothingOrEmptyString(setup.SourceFileName) Or setup.SourceFileName.Trim.ToUpper = "No Value".ToUpper Then
                frmSrcFileBrowser.srcFileType = setup.SourceFormat
                frmSrcFileBrowser.ShowDialog()
                setup.SourceFileName = frmSrcFileBrowser.SourceFileNameTextBox.Text
                setup.SourceWorkSheet = frmSrcFileBrowser.worksheetComboBox.SelectedValue

                If setup.SourceFileName.ToString.Trim = String.Empty Then
                    Return False
                End If

            End If

            ' A blank or "No Value" save location is accepted, since AssignValues later uses the
            ' default folder for it; a given location must already exist.
            If HelperModule.IsNothingOrEmptyString(setup.SaveLocation) Or setup.SaveLocation.Trim.ToUpper = "No Value".ToUpper Then
            Else
                If Directory.Exists(setup.SaveLocation) = False Then
                    MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "save location does not exist"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            End If

            If setup.ValueDateCheck Then
                If HelperModule.IsNothingOrEmptyString(setup.ValueDate) Then
                    MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Value Date"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    'value date can be number
                    If IsNumeric(setup.ValueDate) = False Then
                        MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Value Date"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                End If
            End If

            If HelperModule.IsNothingOrEmptyString(setup.OutputFileName) Then
                setup.OutputFileName = ""
            End If

            If HelperModule.IsNothingOrEmptyString(setup.OutputFileName) = False Or setup.OutputFileName.Trim.ToUpper <> "No Value".ToUpper Then
                If IsValidFileName(setup.OutputFileName) = False Then
                    MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Output File Name is invalid"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            End If

            'common template validation is performed on original template name before removal of .mct 
            Dim tempTemplate As String = ""
            If setup.CommonTemplateName.EndsWith(".mct") = True Or setup.CommonTemplateName.EndsWith(".MCT") = True Then
                tempTemplate = setup.CommonTemplateName.Remove(setup.CommonTemplateName.Length - 4)
            Else
                tempTemplate = setup.CommonTemplateName
            End If

            ' The name is matched against each list's trimmed name, ignoring case, and the first
            ' match wins.
            Select Case setup.SourceFormat.ToUpper
                Case "TXT" ' Common template needs to be present and enabled
                    For Each dt As TextTemplateList In CommonTemplateModule.ListAllTextCommonTemplates
                        If dt.CommonTemplate.Trim.ToUpper = tempTemplate.ToUpper Then
                            blnFound = True
                            GIROMSTName = dt.OutputTemplate
                            OFTMSTName = dt.OutputTemplate
                            Exit For
                        End If
                    Next

                    If blnFound = False Then
                        MessageBox.Show(String.Format(MsgReader.GetString("E03030040"), "Common Template does not exist or is disabled"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If

                    ' Text sources need a numeric row count; an empty value is not numeric and
                    ' fails here.
                    If IsNumeric(setup.RemoveRowsFromEnd) = False Then
                        MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Remove Rows From End"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If

                    If HelperModule.IsNothingOrEmptyString(setup.EliminateChar) Then
                        setup.EliminateChar = ""
                    End If

                    ' A definition file is optional, but a file that is named must exist.
                    If HelperModule.IsNothingOrEmptyString(setup.DefinitionFile) = False Then
                        If File.Exists(setup.DefinitionFile) = False Then
                            MessageBox.Show(String.Format(MsgReader.GetString("E03030040"), "Definition File does not exist"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If
                    End If

                Case "EXCEL"
                    For Each dt As CommonTemplateExcelList In CommonTemplateModule.ListAllExcelCommonTemplates
                        If dt.CommonTemplate.Trim.ToUpper = tempTemplate.ToUpper Then
                            blnFound = True
                            GIROMSTName = dt.OutputTemplate
                            OFTMSTName = dt.OutputTemplate
                            Exit For
                        End If
                    Next

                    If blnFound = False Then
                        MessageBox.Show(String.Format(MsgReader.GetString("E03030040"), "Common Template does not exist or is disabled"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If

                    ' Excel sources need a worksheet name that matches one of the workbook's
                    ' worksheets, ignoring case.
                    If HelperModule.IsNothingOrEmptyString(setup.SourceWorkSheet) Then
                        MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Worksheet Name"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    Else
                        Dim worksheetFound As Boolean = False
                        If Not HelperModule.IsNothingOrEmptyString(setup.SourceFileName) Then
                            Dim dt As DataTable = ExcelHelperModule.GetWorksheetNames(setup.SourceFileName)
                            For Each rw As DataRow In dt.Rows
                                If HelperModule.IsNothingOrEmptyString(setup.SourceWorkSheet) Then
                                    Exit For
                                Else
                                    If rw.Item("WorksheetName").ToString.ToUpper = setup.SourceWorkSheet.ToString.ToUpper Then
                                        worksheetFound = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If worksheetFound = False Then
                                MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Worksheet Name"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If

                ' SWIFT sources need only a matching template.
                Case "SWIFT"
                    For Each dt As SwiftTemplateList In CommonTemplateModule.ListAllSWIFTCommonTemplates
                        If dt.SwiftTemplate.Trim.ToUpper = tempTemplate.ToUpper Then
                            blnFound = True
                            GIROMSTName = dt.OutputTemplate
                            OFTMSTName = dt.OutputTemplate
                            Exit For
                        End If
                    Next

                    If blnFound = False Then
                        MessageBox.Show(String.Format(MsgReader.GetString("E03030040"), "Common Template does not exist or is disabled"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If

                Case Else
                    MessageBox.Show(String.Format(MsgReader.GetString("E03030020"), "Source Format"), "Quick Conversion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
            End Select

            Return True

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on Quick Conversion", ex.Message)
            Return False
        End Try

    End Function

End Class
