' Sets up the control's lookup lists and grid editing on load, and prepares it for a new or
' duplicated common template. Form_Load binds the combos and grid columns to lists from
' CommonTemplateModule and points the detail binding source at _dataList. AddNew puts a fresh
' model in _dataList as its only item, applies defaults through InitializeNewTemplate and enables
' the form. DuplicateExisting loads a file through EditExisting, then renames the loaded
' _dataModel and flags it as new.
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class ucCommonTemplateTextDetail
    Inherits ZALVALIX.Magic.UI.ucCommonTemplateTextBase

#Region "Form Events"

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        bindingSrcOutputTemplate.DataSource = CommonTemplateModule.AllMasterTemplates
        ' With nothing selected, the combo gives back Nothing, not DBNull, to its String property.
        cboOutputTemplate.DataBindings("SelectedValue").DataSourceNullValue = Nothing
        cboDateSep.DataSource = CommonTemplateModule.DateSeparator
        cboDateType.DataSource = CommonTemplateModule.DateType
        cboDecimalSep.DataSource = CommonTemplateModule.DecimalSeparator
        cboThousandSep.DataSource = CommonTemplateModule.ThousandSeparator
        cboEnclosureChar.DataSource = CommonTemplateModule.EnclosureCharacters
        cboDelimiter.DataSource = CommonTemplateModule.DelimiterCharacters

        dgvCmbFilterOperator.DataSource = CommonTemplateModule.FilterOperator
        dgvLookupCellTable.DataSource = CommonTemplateModule.LookupTables
        dgvCalculatedFieldsCellOperator1.DataSource = CommonTemplateModule.Operators1
        dgvCalculatedFieldsCellOperator2.DataSource = CommonTemplateModule.Operators2
        dgvStringManipulationCellStringFunction.DataSource = CommonTemplateModule.StringFunctions
        dgvCmbFilterDataType.DataSource = CommonTemplateModule.FilterDataType

        ' AddNew changes what _dataList holds but does not reassign it, so this binding keeps
        ' working across new records.
        Me.bindingSrcCommonTemplateTextDetailCollection.DataSource = _dataList

        ' EditOnEnter starts editing as soon as a cell gets focus, so combo cells open without an
        ' extra click.
        dgvFilterSettings.EditMode = DataGridViewEditMode.EditOnEnter
        dgvTranslator.EditMode = DataGridViewEditMode.EditOnEnter
        dgvEditable.EditMode = DataGridViewEditMode.EditOnEnter
        dgvLookup.EditMode = DataGridViewEditMode.EditOnEnter
        dgvCalculated.EditMode = DataGridViewEditMode.EditOnEnter
        dgvStringManipulation.EditMode = DataGridViewEditMode.EditOnEnter
    End Sub
#End Region
#Region "Public Sub"


    Public Sub AddNew()
        ' Clearing first leaves the new model as the only item, so the binding source shows
        ' exactly one record.
        _dataList.Clear()

        _dataModel = New CommonTemplateTextDetail
        _dataList.Add(_dataModel)

        populateReferenceFields()

        _isNew = True


        FillEditableTable()
        InitializeNewTemplate()

        ' This replaces the ReadOnly = True set in InitializeNewTemplate, so the sample row box is
        ' editable only when fixed width is checked.
        txtSampleRowData.ReadOnly = Not chkFixedWidth.Checked


        tabDetail.SelectedIndex = 0

        EnableDisableForm(True)
    End Sub

    Private Sub InitializeNewTemplate()
        ' New templates start enabled, with carriage return records, amounts in dollars, an advice
        ' record for every row and AND filter conditions.
        With _dataModel
            .IsEnabled = True
            .IsCarriageReturn = True
            .IsAmountInDollars = True
            .IsAdviceRecordForEveryRow = True
            .IsFilterConditionAND = True

        End With

        txtSampleRowData.ReadOnly = True
        cboOutputTemplate.Enabled = True
        txtCommonTemplateName.Enabled = True
        btnModify.Enabled = False
        txtOtherDelimiter.Enabled = False

        ' Each radio button is copied from the model. For example, with IsAmountInDollars True,
        ' rdoDollars ends checked.
        rdoCarriageReturn.Checked = _dataModel.IsCarriageReturn
        rdoDelimited.Checked = _dataModel.IsDelimited

        rdoCents.Checked = _dataModel.IsAmountInCents
        rdoDollars.Checked = _dataModel.IsAmountInDollars
        rdoFilterSettingAND.Checked = _dataModel.IsFilterConditionAND
        rdoFilterSettingOR.Checked = _dataModel.IsFilterConditionOR
        rdoIRTMSEveryRow.Checked = _dataModel.IsAdviceRecordForEveryRow
        rdoIRTMSCharPos.Checked = _dataModel.IsAdviceRecordAfterCharacter
        rdoIRTMSDelimiter.Checked = _dataModel.IsAdviceRecordDelimited


        chkFixedWidth.Checked = _dataModel.IsFixedWidthFile
        RecordTypeIndicatorGroupBox.Enabled = True
        chkHeaderAsField.Enabled = True
        chkFixedWidth.Enabled = True
        ' The handlers are called directly because a CheckedChanged event fires only when the
        ' value changes. Calling them applies the dependent enabled states even when a radio
        ' button is already in its new state.
        rdoDelimited_CheckedChanged(Nothing, Nothing)
        rdoCarriageReturn_CheckedChanged(Nothing, Nothing)
        IRTMSFormatChanged()

        ' An index of -1 clears each combo, so a new template starts with no choice made.
        cboOutputTemplate.SelectedIndex = -1
        cboDateSep.SelectedIndex = -1
        cboDateType.SelectedIndex = -1
        cboDecimalSep.SelectedIndex = -1
        cboThousandSep.SelectedIndex = -1
        cboEnclosureChar.SelectedIndex = -1
        cboDelimiter.SelectedIndex = -1
        setDataSourceToBindingSource()
        dtEditableList.Rows.Clear()
    End Sub


    Public Sub DuplicateExisting(ByVal CommonTemplateFile As String, Optional IsDraft As Boolean = False)
        EditExisting(CommonTemplateFile)
        txtCommonTemplateName.Enabled = True
        ' If EditExisting leaves no model, the method stops here and only the name box has been
        ' enabled.
        If _dataModel Is Nothing Then Exit Sub
        ' For example, "Payroll" becomes "Payroll Copy".
        _dataModel.CommonTemplateName = _dataModel.CommonTemplateName & " Copy"
        ' ReadValue shows the new name in the name box, which the model's change does not reach.
        txtCommonTemplateName.DataBindings("Text").ReadValue()
        _dataModel.IsDraft = IsDraft
        ' The flag is set after loading, so the copy is handled as a new record rather than as the
        ' file it came from.
        IsNew = True

        txtCommonTemplateName.Enabled = True
    End Sub
#End Region

End Class
