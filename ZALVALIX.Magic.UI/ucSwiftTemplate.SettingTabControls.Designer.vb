Partial Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

    Friend WithEvents BankFieldExtDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MappedFieldsDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MappedValuesDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BankSampleValueDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvSource As System.Windows.Forms.DataGridView
    Friend WithEvents SequenceDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceFieldNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceFieldValueDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tbPgTranslate As System.Windows.Forms.TabPage
    Friend WithEvents gbxEditableSetting As System.Windows.Forms.GroupBox
    Friend WithEvents btnEditableSettingRowDown As System.Windows.Forms.Button
    Friend WithEvents btnEditableSettingRowUp As System.Windows.Forms.Button
    Friend WithEvents dgvEditable As System.Windows.Forms.DataGridView
    Friend WithEvents gbxTranslatorSetting As System.Windows.Forms.GroupBox
    Friend WithEvents btnTranslatorSettingRowUp As System.Windows.Forms.Button
    Friend WithEvents btnTranslatorSettingRowDown As System.Windows.Forms.Button
    Friend WithEvents dgvTranslator As System.Windows.Forms.DataGridView
    Friend WithEvents tbPgLookup As System.Windows.Forms.TabPage
    Friend WithEvents gbxLookup As System.Windows.Forms.GroupBox
    Friend WithEvents dgvLookup As System.Windows.Forms.DataGridView
    Friend WithEvents btnLookupRowDown As System.Windows.Forms.Button
    Friend WithEvents btnLookupRowUp As System.Windows.Forms.Button
    Friend WithEvents tbPgCalculatedValues As System.Windows.Forms.TabPage
    Friend WithEvents gbxCalculatedValues As System.Windows.Forms.GroupBox
    Friend WithEvents btnCalculatedFieldsRowDown As System.Windows.Forms.Button
    Friend WithEvents btnCalculatedFieldsRowUp As System.Windows.Forms.Button
    Friend WithEvents dgvCalculated As System.Windows.Forms.DataGridView
    Friend WithEvents tbPgStringManipulation As System.Windows.Forms.TabPage
    Friend WithEvents gbxStringManipulation As System.Windows.Forms.GroupBox
    Friend WithEvents btnStringManipulationRowDown As System.Windows.Forms.Button
    Friend WithEvents btnStringManipulationRowUp As System.Windows.Forms.Button
    Friend WithEvents dgvStringManipulation As System.Windows.Forms.DataGridView
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents btnSaveAsDraft As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnModify As System.Windows.Forms.Button
    Friend WithEvents dgvBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvCmbFilterField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCmbFilterDataType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCmbFilterOperator As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvTxtFilterValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvLookupBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvLookupCellCmbBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupCellCmbSourceField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupCellTable As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupCellCboLookupKey As DataGridViewEditableComboBoxColumn
    Friend WithEvents dgvLookupCellCboLookupValue As DataGridViewEditableComboBoxColumn
    Friend WithEvents dgvCalculatedBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvCalculatedFieldsCellCmbBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsOperand1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsCellOperator1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsOperand2 As System.Windows.Forms.DataGridViewComboBoxColumn

End Class
