Option Explicit On
Option Infer Off
Option Strict On

Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.MasterTemplate

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents pnlMapBottom As System.Windows.Forms.Panel
    Friend WithEvents btnClearAll As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents dgvBank As System.Windows.Forms.DataGridView
    Friend WithEvents dgvSource As System.Windows.Forms.DataGridView
    Friend WithEvents dgvSampleData As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvEditable As System.Windows.Forms.DataGridView
    Friend WithEvents btnUpTranslator As System.Windows.Forms.Button
    Friend WithEvents TranslationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnDownTranslator As System.Windows.Forms.Button
    Friend WithEvents dgvTranslator As System.Windows.Forms.DataGridView
    Friend WithEvents btnUpEditable As System.Windows.Forms.Button
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents EditableGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnDownEditable As System.Windows.Forms.Button
    Friend WithEvents btnDownStrManip As System.Windows.Forms.Button
    Friend WithEvents StringManipulationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnUpStrManip As System.Windows.Forms.Button
    Friend WithEvents dgvStrManip As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents txtTemplateName As System.Windows.Forms.TextBox
    Friend WithEvents cboOutputTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlFill As System.Windows.Forms.Panel
    Friend WithEvents tabDetail As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents pnlSetup As System.Windows.Forms.Panel
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents LookupGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents dgvLookup As System.Windows.Forms.DataGridView
    Friend WithEvents btnLookupDown As System.Windows.Forms.Button
    Friend WithEvents btnLookupUp As System.Windows.Forms.Button
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents CalculationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnDownCalc As System.Windows.Forms.Button
    Friend WithEvents btnUpCalc As System.Windows.Forms.Button
    Friend WithEvents dgvCalc As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnSaveAsDraft As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents FieldSettingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents chkHeaderAsFieldName As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ExcelSettingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents txtEndCol As System.Windows.Forms.TextBox
    Friend WithEvents txtStartCol As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cboWorksheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents pnlSetupBottom As System.Windows.Forms.Panel
    Friend WithEvents grpDetailFilterSettings As System.Windows.Forms.GroupBox
    Friend WithEvents btnFilterUp As System.Windows.Forms.Button
    Friend WithEvents btnFilterDown As System.Windows.Forms.Button
    Friend WithEvents rdoFilterOR As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFilterAND As System.Windows.Forms.RadioButton
    Friend WithEvents dgvFilter As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoCents As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDollars As System.Windows.Forms.RadioButton
    Friend WithEvents grpDetailAdviceSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtAdviceDelimiter As System.Windows.Forms.TextBox
    Friend WithEvents txtAdviceChar As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents rdoAdviceDelimited As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAdviceAftEveryChar As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAdviceForEveryRow As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents cboRef3 As System.Windows.Forms.ComboBox
    Friend WithEvents cboRef2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboRef1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents chkZerosInDate As System.Windows.Forms.CheckBox
    Friend WithEvents cboDateType As System.Windows.Forms.ComboBox
    Friend WithEvents cboDateSep As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents cboThousandSep As System.Windows.Forms.ComboBox
    Friend WithEvents cboDecimalSep As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnRetrieve As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bsDetailCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bsRowFilterCollection As BindingSource
    Friend WithEvents chkEnable As CheckBox
    Friend WithEvents bsMapSourceCollection As BindingSource
    Friend WithEvents bsMapBankCollection As BindingSource
    Friend WithEvents bsTranslatorCollection As BindingSource
    Friend WithEvents bsEditableCollection As BindingSource
    Friend WithEvents bsLookupCollection As BindingSource
    Friend WithEvents bsCalcCollection As BindingSource
    Friend WithEvents bsStrManipCollection As BindingSource
    Friend WithEvents dgvBankMappingFieldNamesText As DataGridViewTextBoxColumn
    Friend WithEvents dgvBankBankValueText As DataGridViewTextBoxColumn
    Friend WithEvents txtSource As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtHeaderAtRow As NumberBox
    Friend WithEvents txtTransactionStartRow As NumberBox
    Friend WithEvents txtSampleRowNo As NumberBox
    Friend WithEvents bsRefField1Collection As BindingSource
    Friend WithEvents bsRefField2Collection As BindingSource
    Friend WithEvents bsRefField3Collection As BindingSource
    Friend WithEvents bsWorksheetCollection As BindingSource
    Friend WithEvents bsFilterFieldCollection As BindingSource
    Friend WithEvents bsTranslateBankField As BindingSource
    Friend WithEvents bsEditableBankField As BindingSource
    Friend WithEvents bsLookupBankField As BindingSource
    Friend WithEvents bsLookupSourceField As BindingSource
    Friend WithEvents bsCalcBankField As BindingSource
    Friend WithEvents bsCalOperand1SourceField As BindingSource
    Friend WithEvents bsCalcOperand2SourceField As BindingSource
    Friend WithEvents bsCalcOperand3SourceField As BindingSource
    Friend WithEvents bsStrManipBankField As BindingSource
    Friend WithEvents bsOutputTemplate As BindingSource
    Friend WithEvents Sequence As DataGridViewTextBoxColumn
    Friend WithEvents dgvSourceSourceFieldNameText As DataGridViewTextBoxColumn
    Friend WithEvents dgvSourceSourceFieldValueText As DataGridViewTextBoxColumn
    Friend WithEvents ErrorProvider1 As ZALVALIX.MAGIC.Common.ErrorProviderFixed
    Friend WithEvents dgvBankBankFieldNameText As DataGridViewTextBoxColumn
    Friend WithEvents dgvBankMappedFieldsText As DataGridViewTextBoxColumn
    Friend WithEvents dgvBankMappedValuesText As DataGridViewTextBoxColumn
    Friend WithEvents dgvBankBankSampleValueText As DataGridViewTextBoxColumn
    Friend WithEvents dgvLookupbtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvLookupBankFieldNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupSourceFieldNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupTableNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupLookupKeyCombo As DataGridViewEditableComboBoxColumn
    Friend WithEvents dgvLookupLookupValueCombo As DataGridViewEditableComboBoxColumn
    Friend WithEvents dgvCalcbtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvCalcBankFieldNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvCalcOperand1Combo As DataGridViewComboBoxColumn
    Friend WithEvents dgvCalOperator1Combo As DataGridViewComboBoxColumn
    Friend WithEvents dgvCalcOperand2Combo As DataGridViewComboBoxColumn
    Friend WithEvents dgvCalcOperator2Combo As DataGridViewComboBoxColumn
    Friend WithEvents dgvCalcOperand3Combo As DataGridViewComboBoxColumn
    Friend WithEvents dgvStrManipbtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvStrManipBankFieldNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvStrManipFunctionNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvStrManipStartPositionText As DataGridViewTextBoxColumn
    Friend WithEvents dgvStrManipNoOfCharactersText As DataGridViewTextBoxColumn
    Friend WithEvents dgvFilterbtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvFilterFilterFieldCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvFilterCellFilterTypeComboBox As DataGridViewComboBoxColumn
    Friend WithEvents dgvFilterFilterOperatorCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvFilterFilterValueText As DataGridViewTextBoxColumn
    Friend WithEvents RecordTypeIndicatorGroupBox As GroupBox
    Friend WithEvents WIndicatorTextBox As TextBox
    Friend WithEvents PIndicatorTextBox As TextBox
    Friend WithEvents PColumnTextBox As TextBox
    Friend WithEvents Label31 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents WColumnTextBox As TextBox
    Friend WithEvents Label32 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents IIndicatorTextBox As TextBox
    Friend WithEvents IColumnTextBox As TextBox
    Friend WithEvents dgvEditablebtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvEditableBankFieldNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvTranslatorbtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvTranslatorBankFieldNameCombo As DataGridViewComboBoxColumn
    Friend WithEvents dgvTranslatorCustomerValueText As DataGridViewTextBoxColumn
    Friend WithEvents dgvTranslatorCellBankValueEditCbo As DataGridViewEditableComboBoxColumn
    Friend WithEvents BankValueEmpty As DataGridViewCheckBoxColumn

    Private _dataModel As CommonTemplateExcelDetail
    Private _originalSourceFileName As String
    Private _originalMasterTemplate As String
    Private SampleRowDataTable As DataTable
    Private _sampleTransactionDataTable As DataTable
    Private dtEditableList As DataTable
    Private dtPaymentBankFields As DataTable
End Class
