' Loads a saved text common template into this detail control for editing, viewing or migration,
' and responds when the user changes layout choices. EditExisting reads the file into _dataModel,
' puts it in _dataList and copies the model's flags onto radio buttons, check boxes and combos.
' While it sets each control it detaches that control's change handler, because those handlers
' clear dependent model fields and would wipe the values just loaded. MigrateGCMStoGCMSPlusText
' runs the same sequence on a file loaded for migration, rewrites the names and replaces derived
' field collections, and ViewExisting calls EditExisting and then locks the form. The browse and
' drag-drop paths both send a chosen file through ValidateNewSourceFile before storing it on the
' model.
Imports System.IO
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate


Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

#Region "Methods"
#Region "Public"
    ''' <summary>
    ''' An empty path loads nothing and just returns the container to its view screen. A failure
    ''' inside the Try is logged and shown, and the container also returns to its view, but the
    ''' statements after the Try block still run in both cases.
    ''' </summary>
    Public Sub EditExisting(ByVal commonTemplateFile As String)
        If commonTemplateFile = String.Empty Then
            ContainerForm.ShowView()
            Return
        End If

        Try
            EnableDisableForm(True)

            ' The list is cleared and then receives exactly one item, the model loaded below. If
            ' LoadFromFile2 throws, the list stays empty and _dataModel keeps whatever it held
            ' before this call.
            _dataList.Clear()
            _dataModel = CommonTemplate.CommonTemplateTextDetail.LoadFromFile2(commonTemplateFile)


            ' Adding the model pushes its delimiter into the bound combo, whose handler would blank
            ' OtherSeparator.
            RemoveHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            _dataList.Add(_dataModel)
            AddHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged

            ' Reference fields are filled only after the model is in _dataList.
            populateReferenceFields()

            _dataModel.Validate()
            ' The carriage-return flag picks one of two layouts: row-number inputs (sample,
            ' header, transaction start) enabled and character-position inputs disabled, or the
            ' reverse. The handler is detached around each Checked assignment because
            ' rdoCarriageReturn_CheckedChanged empties SampleRowNumber, HeaderRowNumber and
            ' TransactionStartRowNumber on the model.
            If _dataModel.IsCarriageReturn Then
                RemoveHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                rdoCarriageReturn.Checked = True
                AddHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                txtSampleRow.Enabled = True
                rdoDelimited.Enabled = False
                txtStartingChar.Enabled = False
                txtLenOfChar.Enabled = False
                txtHeaderRowNo.Enabled = True
                txtTransactionStartRow.Enabled = True
            Else
                RemoveHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                rdoCarriageReturn.Checked = False
                AddHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                txtSampleRow.Enabled = False
                rdoDelimited.Enabled = True
                txtStartingChar.Enabled = True
                txtLenOfChar.Enabled = True
                txtHeaderRowNo.Enabled = False
                txtTransactionStartRow.Enabled = False

                ' rdoDelimited is checked silently because its handler empties
                ' StartingCharacterPos and LenOfStartingCharacter. Its Enabled value set in this
                ' branch is replaced a few lines below from the fixed-width flag.
                RemoveHandler rdoDelimited.CheckedChanged, AddressOf rdoDelimited_CheckedChanged
                rdoDelimited.Checked = True

                AddHandler rdoDelimited.CheckedChanged, AddressOf rdoDelimited_CheckedChanged
            End If


            ' chkFixedWidth's handler stays detached for this whole block. When it runs it forces
            ' rdoCarriageReturn on and empties every row and character-position field on the
            ' model.
            RemoveHandler chkFixedWidth.CheckedChanged, AddressOf chkFixedWidth_CheckedChanged
            chkFixedWidth.Checked = _dataModel.IsFixedWidthFile
            txtSampleRowData.ReadOnly = Not chkFixedWidth.Checked
            cboEnclosureChar.Enabled = Not chkFixedWidth.Checked
            ' rdoDelimited is enabled only for fixed-width files, whichever carriage-return branch
            ' ran above.
            rdoDelimited.Enabled = chkFixedWidth.Checked
            If chkFixedWidth.Checked Then
                ' For fixed-width files the delimiter list is replaced by a single ';' entry.
                ' DataSource must be cleared first, because Items cannot be changed while a
                ' ComboBox has a DataSource.
                cboDelimiter.DataSource = Nothing
                cboDelimiter.Items.Clear()
                cboDelimiter.Items.Add(";")
                ' cboDelimiter's handler is attached at this point, so this selection also runs
                ' it. The handler empties OtherSeparator and disables txtOtherDelimiter, because
                ' ';' is not 'Other'. The next two lines set the same state explicitly.
                cboDelimiter.SelectedIndex = 0
                _dataModel.OtherSeparator = ""
                txtOtherDelimiter.Enabled = False
            Else
                ' For delimited files the DelimiterCharacters list is restored with nothing
                ' selected. The handler is detached here so that OtherSeparator keeps its loaded
                ' value.
                RemoveHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
                cboDelimiter.DataSource = DelimiterCharacters
                cboDelimiter.SelectedIndex = -1
                AddHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            End If
            AddHandler chkFixedWidth.CheckedChanged, AddressOf chkFixedWidth_CheckedChanged

            ChkZerosInDate.Checked = _dataModel.IsZeroInDate
            ' The zeros-in-date box can be changed only when the separator is not 'No Space',
            ' matching cboDateSep_SelectedIndexChanged. Setting cboDateSep.Text on the next line
            ' may run that handler, which forces IsZeroInDate to True for 'No Space'.
            ChkZerosInDate.Enabled = IIf(_dataModel.DateSeparator = "No Space", False, True)
            cboDateSep.Text = _dataModel.DateSeparator
            cboDateType.Text = _dataModel.DateType

            cboDecimalSep.Text = _dataModel.DecimalSeparator
            cboThousandSep.Text = _dataModel.ThousandSeparator
            ' The saved delimiter is selected without running the handler. Otherwise
            ' OtherSeparator would be emptied before txtOtherDelimiter is filled from it.
            RemoveHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            cboDelimiter.Text = _dataModel.DelimiterCharacter
            AddHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            txtOtherDelimiter.Text = _dataModel.OtherSeparator
            ' The custom delimiter box is editable only when the delimiter entry is 'Other'.
            txtOtherDelimiter.Enabled = IIf(_dataModel.DelimiterCharacter = "Other", True, False)
            ' Both radio buttons of each pair are set explicitly, so exactly one of the pair ends
            ' up checked whatever state the form was in before.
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

            ' All three advice-record handlers are detached while their buttons are set. Each one
            ' can run IRTMSFormatChanged, which empties AdviceRecordCharPos and
            ' AdviceRecordDelimiter on the model.
            RemoveHandler rdoIRTMSEveryRow.CheckedChanged, AddressOf rdoIRTMSEveryRow_CheckedChanged
            RemoveHandler rdoIRTMSCharPos.CheckedChanged, AddressOf rdoIRTMSCharPos_CheckedChanged
            RemoveHandler rdoIRTMSDelimiter.CheckedChanged, AddressOf rdoIRTMSDelimiter_CheckedChanged

            ' IsAdviceRecordAfterCharacter wins when both flags are true. When neither is set,
            ' every-row is chosen and both advice inputs stay disabled.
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

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error Loading " & commonTemplateFile, ex.Message)
            ContainerForm.ShowView()
        End Try

        ' This is set again after the Try so the sample row box matches chkFixedWidth even when
        ' loading stopped partway.
        txtSampleRowData.ReadOnly = Not chkFixedWidth.Checked

        tabDetail.SelectedIndex = 0
        ' For an existing template the name and output template stay locked, even though
        ' EnableDisableForm(True) enabled them at the start.
        txtCommonTemplateName.Enabled = False
        cboOutputTemplate.Enabled = False
        ' The model is marked dirty whenever _dataModel is not Nothing at this point.
        If _dataModel IsNot Nothing Then
            _dataModel.SetDirty(True)
        End If

        ' The editable table, the record indicator and the binding source are refreshed after all
        ' control state is set, so bindings attach to the fully prepared controls.
        FillEditableTable()
        EnableDisableRecordIndicator()
        setDataSourceToBindingSource()


        ' ReadValue pulls each bound Text value from the data source into the three
        ' duplicate-reference combos after the binding source has been set.
        cboDuplicateTxnRefField1.DataBindings("Text").ReadValue()
        cboDuplicateTxnRefField2.DataBindings("Text").ReadValue()
        cboDuplicateTxnRefField3.DataBindings("Text").ReadValue()
    End Sub

    ''' <summary>
    ''' Unlike EditExisting, an empty path returns without touching the container, and neither Catch
    ''' returns to the view. The model is renamed with a 'Migrated GCMSPlus File - ' prefix and its
    ''' output template name is mapped. At the end IsNew is set, so the migrated template is handled
    ''' as a new one with an editable name.
    ''' </summary>
    Public Sub MigrateGCMStoGCMSPlusText(ByVal commonTemplateFile As String)
        If commonTemplateFile = String.Empty Then
            Return
        End If


        Try
            EnableDisableForm(True)
            _dataList.Clear()
            ' LoadForMigrationText is called on a fresh instance and its return value becomes the
            ' model. A FileNotFoundException from loading gets its own message that points the
            ' user to the 'Common' folder.
            _dataModel = New CommonTemplate.CommonTemplateTextDetail().LoadForMigrationText(commonTemplateFile)
            _dataModel.CommonTemplateName = "Migrated GCMSPlus File - " & _dataModel.CommonTemplateName

            RemoveHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            _dataList.Add(_dataModel)
            AddHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged

            populateReferenceFields()

            _dataModel.Validate()
            'Added due to Common Template is selecting Output templates - starts
            If _dataModel.OutputTemplateName.ToUpper.Contains("HANOI") Or _dataModel.OutputTemplateName.ToUpper.Contains("HO CHI MINH") Or _dataModel.OutputTemplateName.ToUpper.Contains("GENERIC") Then
                ' A name containing HANOI, HO CHI MINH or GENERIC, in any letter case, maps to one
                ' fixed template name. Because Or evaluates all three tests, each Contains call
                ' runs every time.
                _dataModel.OutputTemplateName = "GCMS Plus - VIETNAM.mmt"
            Else
                ' Every other name has each 'GCMS' replaced with 'GCMS Plus'. For example, 'GCMS -
                ' X.mmt' becomes 'GCMS Plus - X.mmt'. Replace matches case exactly, so 'gcms' is
                ' left unchanged.
                _dataModel.OutputTemplateName = _dataModel.OutputTemplateName.Replace("GCMS", "GCMS Plus")
            End If
            'Added due to Common Template is selecting Output templates - ends

            'Added due to attempt on selecting common template and output template does not correspond to saved source - starts
            frmCommonTemplateText.UcCommonTemplateTextDetail1.cboOutputTemplate.Text = _dataModel.OutputTemplateName
            ' The output template text is written through the default instance of
            ' frmCommonTemplateText, not through Me. That form is then shown and switched to its
            ' detail view.
            frmCommonTemplateText.Show()
            frmCommonTemplateText.UcCommonTemplateTextDetail1.ContainerForm.ShowDetail()
            'Added due to attempt on selecting common template and output template does not correspond to saved source - ends

            If _dataModel.IsCarriageReturn Then
                ' From here to the end of the Try, the controls are set from the model as in
                ' EditExisting, with handlers detached for the same reasons.
                RemoveHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                rdoCarriageReturn.Checked = True
                AddHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                txtSampleRow.Enabled = True
                rdoDelimited.Enabled = False
                txtStartingChar.Enabled = False
                txtLenOfChar.Enabled = False
                txtHeaderRowNo.Enabled = True
                txtTransactionStartRow.Enabled = True
            Else
                RemoveHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                rdoCarriageReturn.Checked = False
                AddHandler rdoCarriageReturn.CheckedChanged, AddressOf rdoCarriageReturn_CheckedChanged
                txtSampleRow.Enabled = False
                rdoDelimited.Enabled = True
                txtStartingChar.Enabled = True
                txtLenOfChar.Enabled = True
                txtHeaderRowNo.Enabled = False
                txtTransactionStartRow.Enabled = False

                RemoveHandler rdoDelimited.CheckedChanged, AddressOf rdoDelimited_CheckedChanged
                rdoDelimited.Checked = True

                AddHandler rdoDelimited.CheckedChanged, AddressOf rdoDelimited_CheckedChanged
            End If


            RemoveHandler chkFixedWidth.CheckedChanged, AddressOf chkFixedWidth_CheckedChanged
            chkFixedWidth.Checked = _dataModel.IsFixedWidthFile
            txtSampleRowData.ReadOnly = Not chkFixedWidth.Checked
            cboEnclosureChar.Enabled = Not chkFixedWidth.Checked
            rdoDelimited.Enabled = chkFixedWidth.Checked
            If chkFixedWidth.Checked Then
                cboDelimiter.DataSource = Nothing
                cboDelimiter.Items.Clear()
                cboDelimiter.Items.Add(";")
                cboDelimiter.SelectedIndex = 0
                _dataModel.OtherSeparator = ""
                txtOtherDelimiter.Enabled = False
            Else
                RemoveHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
                cboDelimiter.DataSource = DelimiterCharacters
                cboDelimiter.SelectedIndex = -1
                AddHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            End If
            AddHandler chkFixedWidth.CheckedChanged, AddressOf chkFixedWidth_CheckedChanged

            ChkZerosInDate.Checked = _dataModel.IsZeroInDate
            ChkZerosInDate.Enabled = IIf(_dataModel.DateSeparator = "No Space", False, True)
            cboDateSep.Text = _dataModel.DateSeparator
            cboDateType.Text = _dataModel.DateType

            cboDecimalSep.Text = _dataModel.DecimalSeparator
            cboThousandSep.Text = _dataModel.ThousandSeparator
            RemoveHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            cboDelimiter.Text = _dataModel.DelimiterCharacter
            AddHandler cboDelimiter.SelectedIndexChanged, AddressOf cboDelimiter_SelectedIndexChanged
            txtOtherDelimiter.Text = _dataModel.OtherSeparator
            txtOtherDelimiter.Enabled = IIf(_dataModel.DelimiterCharacter = "Other", True, False)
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

            RemoveHandler rdoIRTMSEveryRow.CheckedChanged, AddressOf rdoIRTMSEveryRow_CheckedChanged
            RemoveHandler rdoIRTMSCharPos.CheckedChanged, AddressOf rdoIRTMSCharPos_CheckedChanged
            RemoveHandler rdoIRTMSDelimiter.CheckedChanged, AddressOf rdoIRTMSDelimiter_CheckedChanged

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

        Catch fee As FileNotFoundException
            ZALVALIXExceptionManager.LogAndShowError("Common template file not found!" & vbCrLf & "Please choose the correct common template from 'Common' folder.", fee.Message)
        Catch ex As Exception
            ' Any other load error is logged and shown. Execution then continues below without
            ' returning to the view.
            ZALVALIXExceptionManager.LogAndShowError("Error Loading " & commonTemplateFile, ex.Message)
        End Try

        txtSampleRowData.ReadOnly = Not chkFixedWidth.Checked

        tabDetail.SelectedIndex = 0
        txtCommonTemplateName.Enabled = False
        ' Unlike EditExisting, the output template stays selectable so the user can change the
        ' mapped name.
        cboOutputTemplate.Enabled = True


        If _dataModel IsNot Nothing Then
            _dataModel.SetDirty(True)
        End If

        ' The item taken from the binding source's Current supplies the collections passed on
        ' below. It is read before setDataSourceToBindingSource runs further down.
        Dim gcmsPlusTextDetailMoved As CommonTemplateTextDetail = bindingSrcCommonTemplateTextDetailCollection.Current


        ' Each replacement runs only when _dataModel has at least one entry in that collection,
        ' and a Nothing model skips them all. The replacements are called through
        ' ucCommonTemplateExcelDetail.
        If _dataModel IsNot Nothing AndAlso _dataModel.EditableSettings.Count > 0 Then
            Dim editableSettings As EditableSettingCollection = gcmsPlusTextDetailMoved.EditableSettings
            ucCommonTemplateExcelDetail.ReplaceEditableFields(editableSettings)
        End If

        If _dataModel IsNot Nothing AndAlso _dataModel.LookupSettings.Count > 0 Then
            Dim lookupSettings As LookupSettingCollection = gcmsPlusTextDetailMoved.LookupSettings
            ucCommonTemplateExcelDetail.ReplaceLookupFields(lookupSettings)
        End If

        If _dataModel IsNot Nothing AndAlso _dataModel.CalculatedFields.Count > 0 Then
            Dim calculatedFields As CalculatedFieldCollection = gcmsPlusTextDetailMoved.CalculatedFields
            ucCommonTemplateExcelDetail.ReplaceCalculationFields(calculatedFields)
        End If

        If _dataModel IsNot Nothing AndAlso _dataModel.TranslatorSettings.Count > 0 Then
            Dim translatorSettings As TranslatorSettingCollection = gcmsPlusTextDetailMoved.TranslatorSettings
            ucCommonTemplateExcelDetail.ReplaceTranslatorFields(translatorSettings)
        End If

        If _dataModel IsNot Nothing AndAlso _dataModel.StringManipulations.Count > 0 Then
            Dim strManipulationFields As StringManipulationCollection = gcmsPlusTextDetailMoved.StringManipulations
            ucCommonTemplateExcelDetail.ReplaceStrManipulationFields(strManipulationFields)
        End If

        FillEditableTable()
        EnableDisableRecordIndicator()
        setDataSourceToBindingSource()


        cboDuplicateTxnRefField1.DataBindings("Text").ReadValue()
        cboDuplicateTxnRefField2.DataBindings("Text").ReadValue()
        cboDuplicateTxnRefField3.DataBindings("Text").ReadValue()

        ' The name box is enabled whether or not loading succeeded. IsNew is set only when a model
        ' exists.
        txtCommonTemplateName.Enabled = True
        If _dataModel Is Nothing Then
            Return
        End If

        IsNew = True
        txtCommonTemplateName.Enabled = True
    End Sub

    ''' <summary>
    ''' This runs the full edit load, then ApplyEdit on the model, then disables every input. In
    ''' that state only btnModify is left enabled among the three action buttons.
    ''' </summary>
    Public Sub ViewExisting(ByVal commonTemplateFile As String)
        EditExisting(commonTemplateFile)
        If _dataModel IsNot Nothing Then _dataModel.ApplyEdit()
        EnableDisableForm(False)
    End Sub
#End Region


    ''' <summary>
    ''' Every editable group, grid and clear button takes the given state. btnModify always takes
    ''' the opposite state, so edit mode enables Save and Save as draft and disables Modify, and
    ''' view mode does the reverse.
    ''' </summary>
    Public Sub EnableDisableForm(ByVal _ctrStatus As Boolean)
        txtCommonTemplateName.Enabled = _ctrStatus
        cboOutputTemplate.Enabled = _ctrStatus
        chkEnable.Enabled = _ctrStatus
        txtSourceFileName.Enabled = _ctrStatus
        btnBrowseSourceFile.Enabled = _ctrStatus


        chkFixedWidth.Enabled = _ctrStatus


        gbxSampleRowData.Enabled = _ctrStatus

        gbxDateSettings.Enabled = _ctrStatus
        gbxNumberSettings.Enabled = _ctrStatus
        gbxRemittanceAmtSettings.Enabled = _ctrStatus
        gbxSeparatorSettings.Enabled = _ctrStatus
        gbxFieldSettings.Enabled = _ctrStatus
        gbxDuplicateTxnRef.Enabled = _ctrStatus
        gbxDetailAdviceSettings.Enabled = _ctrStatus
        gbxFilterSetting.Enabled = _ctrStatus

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

#Region "Private"

#End Region

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' This does nothing until a model is loaded. Switching fixed-width on or off resets the
    ''' layout. rdoCarriageReturn is forced on, which runs its own handler when it was off. The
    ''' delimiter list is swapped, and every row and character-position field on the model is
    ''' emptied.
    ''' </summary>
    Private Sub chkFixedWidth_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFixedWidth.CheckedChanged
        If _dataModel IsNot Nothing Then
            txtSampleRowData.ReadOnly = Not chkFixedWidth.Checked
            rdoDelimited.Enabled = chkFixedWidth.Checked

            rdoCarriageReturn.Enabled = True
            rdoCarriageReturn.Checked = True
            cboEnclosureChar.Enabled = Not chkFixedWidth.Checked
            If chkFixedWidth.Checked Then
                ' The list is rebuilt the same way as in the load paths, but here cboDelimiter's
                ' handler stays attached. The index changes therefore also empty OtherSeparator
                ' and update txtOtherDelimiter.
                cboDelimiter.DataSource = Nothing
                cboDelimiter.Items.Clear()
                cboDelimiter.Items.Add(";")
                cboDelimiter.SelectedIndex = 0
                _dataModel.OtherSeparator = ""
                txtOtherDelimiter.Enabled = False
            Else
                ' Restoring DelimiterCharacters and clearing the selection may run
                ' cboDelimiter_SelectedIndexChanged, which empties OtherSeparator.
                cboDelimiter.DataSource = DelimiterCharacters
                cboDelimiter.SelectedIndex = -1
            End If

            _dataModel.SampleRowNumber = ""
            _dataModel.HeaderRowNumber = ""
            _dataModel.TransactionStartRowNumber = ""

            _dataModel.StartingCharacterPos = ""
            _dataModel.LenOfStartingCharacter = ""

            ' The character-position inputs follow rdoDelimited's current checked state.
            txtStartingChar.Enabled = rdoDelimited.Checked
            txtLenOfChar.Enabled = rdoDelimited.Checked

        End If
    End Sub

    ''' <summary>
    ''' The row-number inputs are enabled only while carriage return is chosen. Any change, on or
    ''' off, empties the three row-number fields so values from the other layout are not kept.
    ''' </summary>
    Private Sub rdoCarriageReturn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoCarriageReturn.CheckedChanged
        If _dataModel IsNot Nothing Then
            txtSampleRow.Enabled = rdoCarriageReturn.Checked
            txtHeaderRowNo.Enabled = rdoCarriageReturn.Checked
            txtTransactionStartRow.Enabled = rdoCarriageReturn.Checked

            _dataModel.SampleRowNumber = ""
            _dataModel.HeaderRowNumber = ""
            _dataModel.TransactionStartRowNumber = ""
        End If
    End Sub

    ''' <summary>
    ''' Any change empties the starting character position and length, and those inputs are enabled
    ''' only while delimited is checked.
    ''' </summary>
    Private Sub rdoDelimited_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoDelimited.CheckedChanged
        If _dataModel IsNot Nothing Then
            _dataModel.StartingCharacterPos = ""
            _dataModel.LenOfStartingCharacter = ""

            txtStartingChar.Enabled = rdoDelimited.Checked
            txtLenOfChar.Enabled = rdoDelimited.Checked
        End If
    End Sub

    ''' <summary>
    ''' Any selection change empties OtherSeparator, and txtOtherDelimiter is enabled only for the
    ''' 'Other' entry. This is why the load paths detach this handler before restoring a saved
    ''' delimiter.
    ''' </summary>
    Private Sub cboDelimiter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDelimiter.SelectedIndexChanged
        If _dataModel IsNot Nothing Then
            _dataModel.OtherSeparator = ""
            txtOtherDelimiter.Enabled = IIf(cboDelimiter.Text = "Other", True, False)
        End If
    End Sub

    ''' <summary>
    ''' Choosing 'No Space' forces IsZeroInDate to True and locks the check box. Other separators
    ''' unlock it but leave IsZeroInDate as it was.
    ''' </summary>
    Private Sub cboDateSep_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDateSep.SelectedIndexChanged
        If _dataModel IsNot Nothing Then
            If cboDateSep.Text = "No Space" Then
                _dataModel.IsZeroInDate = True
                ChkZerosInDate.Enabled = False
            Else
                ChkZerosInDate.Enabled = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' The dialog allows only existing paths. A cancelled dialog leaves filename empty, and
    ''' ValidateNewSourceFile rejects that, so the model is unchanged.
    ''' </summary>
    Private Sub btnBrowseSourceFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowseSourceFile.Click
        Dim filename As String = ""
        Dim fileDialog As New OpenFileDialog
        fileDialog.Filter = "Text Documents (*.txt)|*.txt|CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        fileDialog.Multiselect = False
        fileDialog.InitialDirectory = My.Settings.SampleSourceFolder
        fileDialog.CheckFileExists = True
        fileDialog.CheckPathExists = True
        If fileDialog.ShowDialog(Me) = DialogResult.OK Then
            filename = fileDialog.FileName
        End If
        fileDialog.Dispose()

        If ValidateNewSourceFile(filename) Then
            If _dataModel IsNot Nothing Then
                _dataModel.SourceFileName = filename
                ' Mono's bindings do not follow the model's PropertyChanged; the box is refreshed here.
                bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure. The order is: output template;
    ''' character-position fields when delimited, otherwise row-number fields; enclosure character,
    ''' for non-fixed-width files only; delimiter and number settings; date settings; reference
    ''' fields and characters per advice record; and finally the advice record delimiter.
    ''' </summary>
    Private Function ValidateMandatoryFieldsForNewSourceFile() As Boolean

        If Not ValidateOutputTemplate() Then
            Return False
        End If

        If rdoDelimited.Checked Then
            If Not ValidateSampleStartingCharacter() OrElse Not ValidateLengthOfCharacterTransaction() Then
                Return False
            End If
        Else
            If Not ValidateSampleRow() OrElse Not ValidateHeaderRow() OrElse Not ValidateTransactionStartRow() Then
                Return False
            End If
        End If

        If Not chkFixedWidth.Checked Then
            If Not ValidateEnclosureCharacter() Then
                Return False
            End If
        End If

        If Not ValidateDelimiterCharacter() OrElse Not ValidateNumberSetting() Then
            Return False
        End If
        If Not ValidateDateSetting() Then
            Return False
        End If

        If Not ValidateTxnReferenceFields() OrElse Not ValidateCharsPerAdviseRecord() Then
            Return False
        End If

        If Not ValidateAdviseRecordDelimiter() Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' An empty name fails at once. A model with no mapped source fields accepts any file without
    ''' reading it.
    ''' </summary>
    Private Function ValidateNewSourceFile(ByVal newSrcFilename As String) As Boolean
        If newSrcFilename = "" Then
            Return False
        End If


        If _dataModel.MapSourceFields.Count = 0 Then
            Return True
        End If


        Try
            ' With existing mappings, the file is read to refresh them, and the result of that
            ' update is returned. The record-type path first requires the sample row, record type,
            ' enclosure and delimiter checks to pass. Any exception is logged and counts as a
            ' rejection.
            If _dataModel.MapSourceFields.Count > 0 Then
                If IsFileFormatUsingRecordTypes() Then
                    If Not ValidateSampleRow() OrElse Not ValidateRecordTypes() OrElse Not ValidateEnclosureCharacter() OrElse Not ValidateDelimiterCharacter() Then
                        Return False
                    End If
                    Return UpdateMapSourceFieldsWithRecordTypes(newSrcFilename)
                Else
                    Return UpdateMapSourceFields(newSrcFilename)
                End If
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error in Source File:", ex.Message)
            Return False
        End Try
        Return False
    End Function

    Private Sub txtSourceFileName_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtSourceFileName.DragEnter
        'Check if data being dragged is in the right format and set the right Drag Drop effect
        If IsInSupportedFormat(e) Then
            ' Copy is the effect that lets the drop happen. With None, the DragDrop handler is not
            ' raised.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub txtSourceFileName_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtSourceFileName.DragDrop
        Dim filename As String = ""

        txtSourceFileName.Focus()

        ' The first dropped path that exists on disk is taken. If none exists, filename stays
        ' empty and the extension check below returns.
        Dim Files() As String = (e.Data.GetData(DataFormats.FileDrop, True))
        For Each File As String In Files
            If System.IO.File.Exists(File) Then
                filename = File
                Exit For
            End If
        Next

        ' Only .txt or .csv files, in any letter case, go on to validation.
        If Not (filename.EndsWith(".txt", StringComparison.InvariantCultureIgnoreCase) Or
                filename.EndsWith(".csv", StringComparison.InvariantCultureIgnoreCase)) Then
            Return
        End If

        If ValidateNewSourceFile(filename) Then
            If _dataModel IsNot Nothing Then
                _dataModel.SourceFileName = filename
                ' Mono's bindings do not follow the model's PropertyChanged; the box is refreshed here.
                bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A drag is accepted whenever its data offers the FileDrop format, whatever else it carries.
    ''' File types are filtered later, in the drop handler.
    ''' </summary>
    Private Function IsInSupportedFormat(ByVal e As System.Windows.Forms.DragEventArgs) As Boolean
        Dim supported As Boolean = False
        Dim formats() As String = e.Data.GetFormats
        Dim item As String
        For Each item In formats
            If item = DataFormats.FileDrop Then
                supported = True
                Exit For
            End If
        Next

        Return supported
    End Function

    ''' <summary>
    ''' Each advice-record button reacts only when it becomes checked. A switch between two buttons
    ''' raises CheckedChanged on both but runs IRTMSFormatChanged once.
    ''' </summary>
    Private Sub rdoIRTMSEveryRow_CheckedChanged(sender As Object, e As EventArgs) Handles rdoIRTMSEveryRow.CheckedChanged
        If rdoIRTMSEveryRow.Checked Then
            IRTMSFormatChanged()
        End If
    End Sub

    Private Sub rdoIRTMSCharPos_CheckedChanged(sender As Object, e As EventArgs) Handles rdoIRTMSCharPos.CheckedChanged
        If rdoIRTMSCharPos.Checked Then
            IRTMSFormatChanged()
        End If
    End Sub

    Private Sub rdoIRTMSDelimiter_CheckedChanged(sender As Object, e As EventArgs) Handles rdoIRTMSDelimiter.CheckedChanged
        If rdoIRTMSDelimiter.Checked Then
            IRTMSFormatChanged()
        End If
    End Sub

    ''' <summary>
    ''' This empties the model fields that the chosen advice-record mode does not use. Every-row
    ''' empties both fields. Character position keeps AdviceRecordCharPos and empties the delimiter.
    ''' Delimiter mode empties both, including the delimiter it is about to use.
    ''' </summary>
    Private Sub IRTMSFormatChanged()
        If _dataModel IsNot Nothing Then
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
        End If

    End Sub

    ''' <summary>
    ''' Each toggle logs an enable or disable under the logged-in user name. The path is built by
    ''' combining CommonTemplateTextFolder with the current name text and appending the template
    ''' extension.
    ''' </summary>
    Private Sub chkEnable_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnable.CheckedChanged
        If chkEnable.Checked = True Then
            HelperModule.Log_EnableCommonTemplate(frmLogin.GsUserName, Path.Combine(CommonTemplateModule.CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension)
        Else
            HelperModule.Log_DisableCommonTemplate(frmLogin.GsUserName, Path.Combine(CommonTemplateModule.CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension)
        End If
    End Sub
#End Region

End Class
