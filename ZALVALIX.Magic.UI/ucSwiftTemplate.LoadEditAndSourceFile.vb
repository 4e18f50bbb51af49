' Drives the SWIFT template editor: it starts a new template, loads one from file for editing,
' copying, migration or read-only viewing, and picks the sample source file. AddNew, EditExisting
' and MigrateGCMStoGCMSPlusSWIFT each clear _dataList and put the one working SwiftTemplate
' (_dataModel) into it, so bindingSrcSwiftTemplateCollection always shows that item. After
' loading, each one copies the model's flags into the radio buttons and enabled states, then calls
' FillEditableTable. DuplicateExisting and ViewExisting call EditExisting first and then adjust
' its result. A source file chosen by browsing or drag-drop must pass ValidateNewSourceFile before
' RetrieveSampleRow reads it, and ConfirmBeforeCloseAndCancel decides how unsaved changes are
' handled on cancel.
Imports System.IO
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.GCMS_MT
Imports ZALVALIX.MAGIC.MasterTemplate

Partial Public Class ucSwiftTemplate
    Inherits ZALVALIX.Magic.UI.ucSwiftTemplateBase

    ''' <summary>
    ''' Runs when the control loads. It binds each combo box and grid combo column to its list of
    ''' choices, and binds the collection source to _dataList, so the loaders below only swap the
    ''' single item inside that list.
    ''' </summary>
    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        bindingSrcOutputTemplate.DataSource = AllMasterTemplates
        ' With nothing selected, the combo gives back Nothing, not DBNull, to its String property.
        cboOutputTemplate.DataBindings("SelectedValue").DataSourceNullValue = Nothing
        cboDateType.DataSource = ShortDateType
        cboDecimalSep.DataSource = DecimalSeparator
        dgvCmbFilterOperator.DataSource = CommonTemplateModule.FilterOperator
        dgvLookupCellTable.DataSource = CommonTemplateModule.LookupTables
        dgvCalculatedFieldsCellOperator1.DataSource = CommonTemplateModule.Operators1
        dgvCalculatedFieldsCellOperator2.DataSource = CommonTemplateModule.Operators2
        dgvStringManipulationCellStringFunction.DataSource = CommonTemplateModule.StringFunctions
        dgvCmbFilterDataType.DataSource = FilterDataType

        ' bindingsrc for editing a data grid
        bindingSrcSwiftTemplateCollection.DataSource = _dataList

    End Sub

    ''' <summary>
    ''' Starts a blank template. The model is in _dataList before the helper calls, so the bound
    ''' controls already point at it.
    ''' </summary>
    Public Sub AddNew()
        _dataList.Clear()
        _dataModel = New SwiftTemplate()
        _dataList.Add(_dataModel)
        populateReferenceFields()
        _isNew = True

        ' FillEditableTable runs before InitializeNewTemplate, and that method's last step clears
        ' dtEditableList, so a new template starts with no editable rows.
        FillEditableTable()

        InitializeNewTemplate()

        tabDetail.SelectedIndex = 0

        EnableDisableForm(True)

    End Sub

    ''' <summary>
    ''' Sets a new template's defaults (enabled, amounts in dollars, an advice record for every row,
    ''' AND filtering), then copies those flags into the radio buttons.
    ''' </summary>
    Private Sub InitializeNewTemplate()
        _dataModel.IsEnabled = True
        _dataModel.IsAmountInDollars = True
        _dataModel.IsAdviceRecordForEveryRow = True
        _dataModel.IsFilterConditionAND = True

        cboOutputTemplate.Enabled = True
        txtSwiftTemplateName.Enabled = True
        btnModify.Enabled = False

        rdoCents.Checked = _dataModel.IsAmountInCents
        rdoDollars.Checked = _dataModel.IsAmountInDollars
        rdoFilterSettingAND.Checked = _dataModel.IsFilterConditionAND
        rdoFilterSettingOR.Checked = _dataModel.IsFilterConditionOR
        rdoIRTMSEveryRow.Checked = _dataModel.IsAdviceRecordForEveryRow
        rdoIRTMSCharPos.Checked = _dataModel.IsAdviceRecordAfterCharacter
        rdoIRTMSDelimiter.Checked = _dataModel.IsAdviceRecordDelimited
        ' Setting Checked raises CheckedChanged only when the value actually changes, so this
        ' direct call makes sure the advice boxes are reset even when the every-row button was
        ' already checked.
        IRTMSFormatChanged()
        ' SelectedIndex -1 leaves the combo blank, and the DataSourceNullValue set in Form_Load
        ' writes Nothing back to the model.
        cboOutputTemplate.SelectedIndex = -1

        cboDateType.SelectedIndex = -1
        cboDecimalSep.SelectedIndex = -1
        dtEditableList.Rows.Clear()

    End Sub

    ''' <summary>
    ''' Loads through EditExisting and then turns the result into a new copy; for example "Payroll"
    ''' becomes "Payroll Copy".
    ''' </summary>
    Public Sub DuplicateExisting(ByVal swiftTemplateFile As String, Optional ByVal IsDraft As Boolean = False)
        Me.EditExisting(swiftTemplateFile)

        If _dataModel IsNot Nothing Then
            Me._dataModel.SwiftTemplateName = _dataModel.SwiftTemplateName & " Copy"
            ' ReadValue shows the new name in the name box, which the model's change does not reach.
            Me.txtSwiftTemplateName.DataBindings("Text").ReadValue()
            Me._dataModel.IsDraft = IsDraft


            ' EditExisting locked the name box, so it is unlocked here to let the user rename the
            ' copy before saving.
            Me.IsNew = True
            txtSwiftTemplateName.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' An empty path just returns to the list view. Any other path loads the file into the form
    ''' with the name and output template locked.
    ''' </summary>
    Public Sub EditExisting(ByVal swiftTemplateFile As String)

        If swiftTemplateFile = String.Empty Then
            ContainerForm.ShowView()
        Else
            Try
                EnableDisableForm(True)

                _dataList.Clear()
                _dataModel = SwiftTemplate.LoadFromFile2(swiftTemplateFile)

                ' cleanup CR/LF for downward compatibility
                If Not _dataModel.SampleRow Is Nothing Then
                    ' Every LF gets a CR in front of it; for example "A" LF "B" becomes "A" CR LF
                    ' "B".
                    _dataModel.SampleRow = _dataModel.SampleRow.Replace(vbLf, vbCrLf)
                End If

                _dataList.Add(_dataModel)
                populateReferenceFields()
                _dataModel.Validate()

                cboDateType.Text = _dataModel.DateType
                cboDecimalSep.Text = _dataModel.DecimalSeparator


                ' Any template not in cents is shown as dollars, and any template not using AND is
                ' shown as OR, so exactly one button of each pair is checked.
                If _dataModel.IsAmountInCents Then
                    rdoCents.Checked = True
                    rdoDollars.Checked = False
                Else
                    rdoCents.Checked = False
                    rdoDollars.Checked = True
                End If

                If _dataModel.IsFilterConditionAND Then
                    rdoFilterSettingAND.Checked = True
                    rdoFilterSettingOR.Checked = False
                Else
                    rdoFilterSettingAND.Checked = False
                    rdoFilterSettingOR.Checked = True
                End If

                ' The handlers are detached while the buttons are set, so IRTMSFormatChanged does
                ' not run and blank the character position or delimiter loaded from file. The
                ' enabled state of the two boxes is set by hand instead.
                RemoveHandler rdoIRTMSEveryRow.CheckedChanged, AddressOf rdoIRTMSEveryRow_CheckedChanged
                RemoveHandler rdoIRTMSCharPos.CheckedChanged, AddressOf rdoIRTMSCharPos_CheckedChanged
                RemoveHandler rdoIRTMSDelimiter.CheckedChanged, AddressOf rdoIRTMSDelimiter_CheckedChanged
                ' To handle textbox enable-disable
                If _dataModel.IsAdviceRecordAfterCharacter Then
                    rdoIRTMSEveryRow.Checked = False
                    rdoIRTMSCharPos.Checked = True
                    rdoIRTMSDelimiter.Checked = False
                    txtAdviseRecordDelimiter.Enabled = False
                    txtNoOfCharsPerAdviseRecord.Enabled = True

                ElseIf _dataModel.IsAdviceRecordDelimited Then
                    rdoIRTMSEveryRow.Checked = False
                    rdoIRTMSCharPos.Checked = False
                    rdoIRTMSDelimiter.Checked = True
                    txtAdviseRecordDelimiter.Enabled = True
                    txtNoOfCharsPerAdviseRecord.Enabled = False

                Else
                    rdoIRTMSEveryRow.Checked = True
                    rdoIRTMSCharPos.Checked = False
                    rdoIRTMSDelimiter.Checked = False
                    txtAdviseRecordDelimiter.Enabled = False
                    txtNoOfCharsPerAdviseRecord.Enabled = False
                End If
                AddHandler rdoIRTMSEveryRow.CheckedChanged, AddressOf rdoIRTMSEveryRow_CheckedChanged
                AddHandler rdoIRTMSCharPos.CheckedChanged, AddressOf rdoIRTMSCharPos_CheckedChanged
                AddHandler rdoIRTMSDelimiter.CheckedChanged, AddressOf rdoIRTMSDelimiter_CheckedChanged

                FillEditableTable()

            Catch ex As Exception
                ' After an error the code still continues past the Try block, so the locking and
                ' re-read steps below run either way.
                ZALVALIXExceptionManager.LogAndShowError("Error Loading " & swiftTemplateFile, ex.Message)
                ContainerForm.ShowView()
            End Try

            If Not _dataModel Is Nothing Then
                ' Marks the freshly loaded model as changed, so cancelling goes through the save
                ' prompt in ConfirmBeforeCloseAndCancel.
                _dataModel.SetDirty(True)
            End If

            tabDetail.SelectedIndex = 0

            ' These two fields stay locked while editing. The name also forms the file path that
            ' chkEnable_CheckedChanged logs.
            cboOutputTemplate.Enabled = False
            txtSwiftTemplateName.Enabled = False

            ' Pulls each box's Text from the model again, the same step DuplicateExisting uses for
            ' the name box.
            Me.cboDuplicateTxnRefField1.DataBindings("Text").ReadValue()
            Me.cboDuplicateTxnRefField2.DataBindings("Text").ReadValue()
            Me.cboDuplicateTxnRefField3.DataBindings("Text").ReadValue()
        End If
    End Sub

    ''' <summary>
    ''' Loads a template from file through LoadForMigrationSWIFT, renames it, remaps its output
    ''' template name and reloads the detail settings. An empty path returns with nothing changed.
    ''' </summary>
    Public Sub MigrateGCMStoGCMSPlusSWIFT(ByVal swiftTemplateFile As String)
        If swiftTemplateFile = String.Empty Then
            Exit Sub
        End If

        Try
            ' UPDATE THIS LINE TO ENABLE DISABLE CONTROL
            EnableDisableForm(True)

            _dataList.Clear()
            _dataModel = New SwiftTemplate().LoadForMigrationSWIFT(swiftTemplateFile)

            ' cleanup CR/LF for downward compatibility
            If Not _dataModel.SampleRow Is Nothing Then
                _dataModel.SampleRow = _dataModel.SampleRow.Replace(vbLf, vbCrLf)
            End If

            ' For example "Payroll" becomes "Migrated GCMSPlus File - Payroll".
            _dataModel.SwiftTemplateName = "Migrated GCMSPlus File - " & _dataModel.SwiftTemplateName

            _dataList.Add(_dataModel)
            populateReferenceFields()
            _dataModel.Validate()

            ' Additional validation to peg proper Output Template Name
            If _dataModel.OutputTemplateName.ToUpper.Contains("HANOI") Or _dataModel.OutputTemplateName.ToUpper.Contains("HO CHI MINH") Or _dataModel.OutputTemplateName.ToUpper.Contains("GENERIC") Then
                _dataModel.OutputTemplateName = "GCMS Plus - VIETNAM"
            Else
                _dataModel.OutputTemplateName = _dataModel.OutputTemplateName.Replace("GCMS", "GCMS Plus")
            End If

            ' This writes to the control on frmSwiftTemplate's default form instance, not to Me,
            ' and then shows that form.
            frmSwiftTemplate.UcSwiftTemplate1.cboOutputTemplate.Text = _dataModel.OutputTemplateName
            frmSwiftTemplate.Show()

            Me.ContainerForm.ShowDetail()

            Me.cboDateType.Text = _dataModel.DateType
            Me.cboDecimalSep.Text = _dataModel.DecimalSeparator

            If _dataModel.IsAmountInCents Then
                rdoCents.Checked = True
                rdoDollars.Checked = False
            Else
                rdoCents.Checked = False
                rdoDollars.Checked = True
            End If

            If _dataModel.IsFilterConditionAND Then
                rdoFilterSettingAND.Checked = True
                rdoFilterSettingOR.Checked = False
            Else
                rdoFilterSettingAND.Checked = False
                rdoFilterSettingOR.Checked = True
            End If

            ' _dataList holds only the migrated model, so so is the current item of the bound
            ' collection.
            Dim so As SwiftTemplate = bindingSrcSwiftTemplateCollection.Current

            ' Detached for the same reason as in EditExisting, so the loaded advice values are
            ' kept.
            RemoveHandler rdoIRTMSEveryRow.CheckedChanged, AddressOf rdoIRTMSEveryRow_CheckedChanged
            RemoveHandler rdoIRTMSCharPos.CheckedChanged, AddressOf rdoIRTMSCharPos_CheckedChanged
            RemoveHandler rdoIRTMSDelimiter.CheckedChanged, AddressOf rdoIRTMSDelimiter_CheckedChanged
            ' To handle textbox enable-disable
            If _dataModel.IsAdviceRecordAfterCharacter Then
                rdoIRTMSEveryRow.Checked = False
                rdoIRTMSCharPos.Checked = True
                rdoIRTMSDelimiter.Checked = False
                txtAdviseRecordDelimiter.Enabled = False
                txtNoOfCharsPerAdviseRecord.Enabled = True

            ElseIf _dataModel.IsAdviceRecordDelimited Then
                rdoIRTMSEveryRow.Checked = False
                rdoIRTMSCharPos.Checked = False
                rdoIRTMSDelimiter.Checked = True
                txtAdviseRecordDelimiter.Enabled = True
                txtNoOfCharsPerAdviseRecord.Enabled = False

            Else
                rdoIRTMSEveryRow.Checked = True
                rdoIRTMSCharPos.Checked = False
                rdoIRTMSDelimiter.Checked = False
                txtAdviseRecordDelimiter.Enabled = False
                txtNoOfCharsPerAdviseRecord.Enabled = False
            End If
            AddHandler rdoIRTMSEveryRow.CheckedChanged, AddressOf rdoIRTMSEveryRow_CheckedChanged
            AddHandler rdoIRTMSCharPos.CheckedChanged, AddressOf rdoIRTMSCharPos_CheckedChanged
            AddHandler rdoIRTMSDelimiter.CheckedChanged, AddressOf rdoIRTMSDelimiter_CheckedChanged

            ' OVERLOAD BY REPLACING ALL FIELDS SETTING
            ' REPLACE EDITABLE FIELDS SETTING

            If _dataModel.EditableSettings.Count > 0 Then
                ucCommonTemplateExcelDetail.ReplaceEditableFields(so.EditableSettings)
            End If

            ' REPLACE LOOKUP FIELDS SETTING
            If _dataModel.LookupSettings.Count > 0 Then
                ucCommonTemplateExcelDetail.ReplaceLookupFields(so.LookupSettings)
            End If

            ' REPLACE CALCULATION FIELDS SETTING
            If _dataModel.CalculatedFields.Count > 0 Then
                ucCommonTemplateExcelDetail.ReplaceCalculationFields(so.CalculatedFields)
            End If

            ' REPLACE TRANSLATOR FIELDS SETTING
            If _dataModel.TranslatorSettings.Count > 0 Then
                ucCommonTemplateExcelDetail.ReplaceTranslatorFields(so.TranslatorSettings)
            End If

            ' REPLACE STRING MANIPULATION FIELDS SETTING
            If _dataModel.StringManipulations.Count > 0 Then
                ucCommonTemplateExcelDetail.ReplaceStrManipulationFields(so.StringManipulations)
            End If

            FillEditableTable()

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error Loading " & swiftTemplateFile, ex.Message)
        End Try

        If Not _dataModel Is Nothing Then
            _dataModel.SetDirty(True)
        End If

        tabDetail.SelectedIndex = 0

        ' Unlike EditExisting, this leaves the output template selectable so the remapped name can
        ' be changed.
        cboOutputTemplate.Enabled = True
        txtSwiftTemplateName.Enabled = False

        Me.cboDuplicateTxnRefField1.DataBindings("Text").ReadValue()
        Me.cboDuplicateTxnRefField2.DataBindings("Text").ReadValue()
        Me.cboDuplicateTxnRefField3.DataBindings("Text").ReadValue()

        ' If no model was loaded, the method stops before the template is marked as new.
        If _dataModel Is Nothing Then Exit Sub

        ' As a new template, cancelling with unsaved changes goes down the draft-save path of
        ' ConfirmBeforeCloseAndCancel.
        _isNew = True
        txtSwiftTemplateName.Enabled = True

    End Sub

    ' LEAVE EMPTY String For Viewing Permitted Files
    Public Sub ViewExisting(ByVal swiftTemplateFile As String)
        ' Loads as for editing, calls ApplyEdit on the model and then disables every input, which
        ' leaves only Modify available.
        Me.EditExisting(swiftTemplateFile)
        If _dataModel IsNot Nothing Then _dataModel.ApplyEdit()
        EnableDisableForm(False)
    End Sub

    ''' <summary>
    ''' One flag sets every input control together. btnModify always takes the opposite value, so
    ''' Modify is available exactly when Save and Save As Draft are not. Callers that need the name
    ''' or output template locked must set that after calling this.
    ''' </summary>
    Public Sub EnableDisableForm(ByVal _ctrStatus As Boolean)

        Me.cboOutputTemplate.Enabled = _ctrStatus
        txtSwiftTemplateName.Enabled = _ctrStatus
        chkEnable.Enabled = _ctrStatus
        txtSourceFileName.Enabled = _ctrStatus
        btnBrowseSourceFile.Enabled = _ctrStatus
        gbxDateSettings.Enabled = _ctrStatus
        gbxNumberSettings.Enabled = _ctrStatus
        gbxRemittanceAmtSettings.Enabled = _ctrStatus
        gbxDuplicateTxnRef.Enabled = _ctrStatus
        gbxDetailAdviceSettings.Enabled = _ctrStatus
        gbxFilterSetting.Enabled = _ctrStatus
        btnSeparate.Enabled = _ctrStatus
        txtSampleRowData.Enabled = _ctrStatus
        dgvBank.Enabled = _ctrStatus
        dgvSource.Enabled = _ctrStatus
        btnClear.Enabled = _ctrStatus
        btnClearAll.Enabled = _ctrStatus
        gbxTranslatorSetting.Enabled = _ctrStatus
        gbxEditableSetting.Enabled = _ctrStatus
        gbxLookup.Enabled = _ctrStatus
        gbxCalculatedValues.Enabled = _ctrStatus
        gbxStringManipulation.Enabled = _ctrStatus
        btnModify.Enabled = Not _ctrStatus
        btnSave.Enabled = _ctrStatus
        btnSaveAsDraft.Enabled = _ctrStatus

    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves sourceFile empty, and ValidateNewSourceFile then returns False,
    ''' so nothing changes. The dialog is disposed before validation runs.
    ''' </summary>
    Private Sub btnBrowseSourceFile_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowseSourceFile.Click
        Dim sourceFile As String = ""
        Dim browseFile As New OpenFileDialog()
        browseFile.Filter = MsgReader.GetString("E10000032")
        browseFile.Multiselect = False
        browseFile.InitialDirectory = My.Settings.SampleSourceFolder
        browseFile.CheckFileExists = True
        browseFile.CheckPathExists = True
        If browseFile.ShowDialog(Me) = DialogResult.OK Then
            sourceFile = browseFile.FileName
        Else
            sourceFile = ""
        End If
        browseFile.Dispose()

        If Not ValidateNewSourceFile(sourceFile) Then Exit Sub

        RetrieveSampleRow(sourceFile)
    End Sub

    ''' <summary>
    ''' Returns False for an empty name and True when no source fields are mapped yet. Otherwise it
    ''' returns the result of UpdateMapSourceFields, and any exception from it is logged and shown
    ''' and gives False.
    ''' </summary>
    Private Function ValidateNewSourceFile(ByVal newSrcFilename As String) As Boolean
        If newSrcFilename = "" Then
            Return False
        End If

        If _dataModel.MapSourceFields.Count = 0 Then
            Return True
        Else
            Try
                If _dataModel.MapSourceFields.Count > 0 Then
                    Return UpdateMapSourceFields(newSrcFilename)
                End If
            Catch ex As Exception
                ZALVALIXExceptionManager.LogAndShowError("Error in Source File:", ex.Message)
                Return False
            End Try
        End If

        Return False

    End Function


    ''' <summary>
    ''' Does nothing when the name is empty or no model is loaded. A read error is shown in a
    ''' message box, not logged.
    ''' </summary>
    Public Sub RetrieveSampleRow(ByVal filename As String)
        If filename = "" Or _dataModel Is Nothing Then Exit Sub

        Try
            _dataModel.RetrieveSampleRow(filename)
            ' Mono's bindings do not follow a bound item's PropertyChanged, so the boxes showing
            ' the source file and sample row are refreshed here.
            bindingSrcSwiftTemplateCollection.ResetBindings(False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate SWIFT Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Only drags that carry a file list get the Copy cursor; anything else is refused.
    ''' </summary>
    Private Sub txtSourceFileName_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles txtSourceFileName.DragEnter
        If IsInSupportedFormat(e) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    ''' <summary>
    ''' Uses the first dropped path that exists as a file. If none exists, sourceFile stays empty
    ''' and validation stops the drop.
    ''' </summary>
    Private Sub txtSourceFileName_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles txtSourceFileName.DragDrop
        Dim sourceFile As String = ""
        txtSourceFileName.Focus()
        Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
        For Each file As String In files
            If System.IO.File.Exists(file) Then

                sourceFile = file
                Exit For
            End If
        Next

        If Not ValidateNewSourceFile(sourceFile) Then Exit Sub

        RetrieveSampleRow(sourceFile)
    End Sub

    ''' <summary>
    ''' Returns True as soon as the FileDrop format is found among the drag data's formats, and
    ''' False otherwise.
    ''' </summary>
    Private Function IsInSupportedFormat(ByVal e As DragEventArgs) As Boolean
        'need to validate Drag source for supported format
        Dim flag As Boolean = False
        For Each format As String In e.Data.GetFormats
            If format = DataFormats.FileDrop Then
                flag = True
                Exit For
            End If
        Next
        Return flag
    End Function

    ''' <summary>
    ''' Switching options raises CheckedChanged on both the old and the new button. Each handler
    ''' acts only for the button that became checked, so IRTMSFormatChanged runs once per switch.
    ''' </summary>
    Private Sub rdoIRTMSEveryRow_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoIRTMSEveryRow.CheckedChanged
        If Not rdoIRTMSEveryRow.Checked Then Exit Sub
        IRTMSFormatChanged()
    End Sub

    Private Sub rdoIRTMSCharPos_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoIRTMSCharPos.CheckedChanged
        If Not rdoIRTMSCharPos.Checked Then Exit Sub
        IRTMSFormatChanged()
    End Sub

    Private Sub rdoIRTMSDelimiter_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoIRTMSDelimiter.CheckedChanged
        If Not rdoIRTMSDelimiter.Checked Then Exit Sub
        IRTMSFormatChanged()
    End Sub

    ''' <summary>
    ''' Every row clears both values and disables both boxes. Character position clears the
    ''' delimiter and enables only the count box. Delimiter clears both values and enables only the
    ''' delimiter box. If no option is checked, nothing changes.
    ''' </summary>
    Private Sub IRTMSFormatChanged()
        If _dataModel Is Nothing Then Exit Sub
        'if every row is select disable both textboxes
        If rdoIRTMSEveryRow.Checked Then
            _dataModel.AdviceRecordCharPos = ""
            _dataModel.AdviceRecordDelimiter = ""
            txtNoOfCharsPerAdviseRecord.Enabled = False
            txtAdviseRecordDelimiter.Enabled = False
        ElseIf rdoIRTMSCharPos.Checked Then
            txtNoOfCharsPerAdviseRecord.Enabled = True
            _dataModel.AdviceRecordDelimiter = ""
            txtAdviseRecordDelimiter.Enabled = False
        ElseIf rdoIRTMSDelimiter.Checked Then
            _dataModel.AdviceRecordDelimiter = ""
            txtAdviseRecordDelimiter.Enabled = True
            _dataModel.AdviceRecordCharPos = ""
            txtNoOfCharsPerAdviseRecord.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the OutputFormat of the selected output template entry, or an empty string when
    ''' nothing is selected.
    ''' </summary>
    Private Function getOutputFileFormat() As String
        Dim _outputFileFormat As String = ""
        Try
            If bindingSrcOutputTemplate.Current IsNot Nothing Then
                Dim oTemp As MasterTemplateList = bindingSrcOutputTemplate.Current
                _outputFileFormat = oTemp.OutputFormat
            End If
        Finally

        End Try

        Return _outputFileFormat
    End Function

    ''' <summary>
    ''' CheckedChanged fires on any change of Checked, including ones pushed by data binding while a
    ''' template loads. The path logged is SwiftFolder joined with the name box text, plus
    ''' CommonTemplateFileExtension; for example the name "Payroll" gives SwiftFolder\Payroll
    ''' followed by the extension.
    ''' </summary>
    Private Sub chkEnable_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEnable.CheckedChanged
        Select Case chkEnable.Checked
            Case True
                Log_EnableCommonTemplate(frmLogin.GsUserName, Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)
            Case Else
                Log_DisableCommonTemplate(frmLogin.GsUserName, Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)
        End Select

    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ConfirmBeforeCloseAndCancel()
    End Sub

    ''' <summary>
    ''' Returning True tells the caller to keep the editor open. That happens on Cancel, or on Yes
    ''' when the matching save check fails. Every other path returns False after showing the list
    ''' view or saving.
    ''' </summary>
    Friend Function ConfirmBeforeCloseAndCancel() As Boolean
        If _dataModel Is Nothing Then
            ContainerForm.ShowView()
        Else

            If _dataModel.IsDirty Then
                Dim resp As DialogResult = MessageBox.Show(MsgReader.GetString("E10000033"), "Generate Swift Transaction Template", System.Windows.Forms.MessageBoxButtons.YesNoCancel)

                Select Case resp
                    Case Is = DialogResult.Yes
                        ' New templates and drafts are checked with IsSavableAsDraft and saved as
                        ' drafts. Other templates are checked with IsDataSavable and saved
                        ' normally.
                        If Me._isNew Then
                            If Me.IsSavableAsDraft = False Then
                                Return True
                            Else
                                btnSaveAsDraft_Click(Nothing, Nothing)
                            End If

                        Else
                            If _dataModel.IsDraft Then
                                If Me.IsSavableAsDraft = False Then
                                    Return True
                                Else
                                    btnSaveAsDraft_Click(Nothing, Nothing)
                                End If
                            Else
                                If Me.IsDataSavable = False Then
                                    Return True
                                Else
                                    btnSave_Click(Nothing, Nothing)
                                End If
                            End If
                        End If

                    Case Is = DialogResult.No
                        ContainerForm.ShowView()
                    Case Is = DialogResult.Cancel
                        Return True
                End Select
            Else
                ContainerForm.ShowView()
            End If
        End If

        Return False
    End Function

End Class
