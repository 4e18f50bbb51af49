' Declares the fields of a designer-maintained Windows Forms user control derived from
' ucCommonTemplateTextBase: text boxes, combo boxes, labels, group boxes, a tab control with six
' pages and several grids and their columns. Every control is held in a Friend WithEvents field,
' so a handler attached with a Handles clause follows whichever instance the field currently
' holds. The four Private fields at the end hold two DataTables, a CommonTemplateTextDetail model
' and a file name String. None of these fields is assigned here, so each is Nothing until other
' code sets it.
Imports ZALVALIX.Magic.CommonTemplate
Imports ZALVALIX.MAGIC.UnstructuredFileConverter

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The Windows Forms designer maintains the control fields from here to the Private section, so
    ''' hand edits may be lost when it regenerates the class. Renaming a WithEvents field breaks any
    ''' Handles clause that names it, so rename through the designer or update those clauses at the
    ''' same time.
    ''' </summary>
    Friend WithEvents gbxTemplateSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtCommonTemplateName As System.Windows.Forms.TextBox
    Friend WithEvents cboOutputTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents lblCommonTemplateName As System.Windows.Forms.Label
    Friend WithEvents lblOutputTemplate As System.Windows.Forms.Label
    ''' <summary>
    ''' The pages appear in the order they are added to the tab control's TabPages collection, not
    ''' in the order they are declared here, so code that selects a page by index depends on that
    ''' collection.
    ''' </summary>
    Friend WithEvents tabDetail As System.Windows.Forms.TabControl
    Friend WithEvents tbPgRetrieve As System.Windows.Forms.TabPage
    Friend WithEvents tbPgMap As System.Windows.Forms.TabPage
    Friend WithEvents tbPgTranslate As System.Windows.Forms.TabPage
    Friend WithEvents tbPgLookup As System.Windows.Forms.TabPage
    Friend WithEvents tbPgCalculatedValues As System.Windows.Forms.TabPage
    Friend WithEvents tbPgStringManipulation As System.Windows.Forms.TabPage
    Friend WithEvents gbxSeparatorSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblDelimiter As System.Windows.Forms.Label
    Friend WithEvents lblEnclosureChar As System.Windows.Forms.Label
    Friend WithEvents cboEnclosureChar As System.Windows.Forms.ComboBox
    Friend WithEvents cboDelimiter As System.Windows.Forms.ComboBox
    Friend WithEvents dgvBank As System.Windows.Forms.DataGridView
    Friend WithEvents dgvSource As System.Windows.Forms.DataGridView
    Friend WithEvents gbxEditableSetting As System.Windows.Forms.GroupBox
    Friend WithEvents dgvEditable As System.Windows.Forms.DataGridView
    Friend WithEvents gbxTranslatorSetting As System.Windows.Forms.GroupBox
    Friend WithEvents dgvTranslator As System.Windows.Forms.DataGridView
    Friend WithEvents lblOtherDelimiter As System.Windows.Forms.Label
    Friend WithEvents txtOtherDelimiter As System.Windows.Forms.TextBox
    Friend WithEvents gbxFieldSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblTransactionStartRow As System.Windows.Forms.Label
    Friend WithEvents lblHeaderRowNo As System.Windows.Forms.Label
    Friend WithEvents chkHeaderAsField As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The fields from here through DataGridViewButtonColumn1 keep the designer's numbered default
    ''' names, which say nothing about their role. Find where each is referenced before reusing or
    ''' removing one.
    ''' </summary>
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton9 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton10 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton11 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton12 As System.Windows.Forms.RadioButton
    Friend WithEvents DataGridView8 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewComboBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewComboBoxColumn2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewButtonColumn1 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents GroupBox19 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox9 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox10 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents btnLookupRowDown As System.Windows.Forms.Button
    Friend WithEvents NumberOfCharactersDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A DataGridViewButtonColumn raises no click event of its own. A press on one of its buttons
    ''' reaches code through the owning grid's CellContentClick event, so WithEvents on this column
    ''' exposes only column-level events such as Disposed. The same holds for the other BtnDelete
    ''' columns below.
    ''' </summary>
    Friend WithEvents dgvLookupBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    ''' <summary>
    ''' A standard DataGridViewComboBoxColumn cell accepts only values found in its Items or
    ''' DataSource. Any other value makes the grid raise its DataError event, so values loaded into
    ''' these cells must already be in the list.
    ''' </summary>
    Friend WithEvents dgvLookupCellCmbBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupCellCmbSourceField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvLookupCellTable As System.Windows.Forms.DataGridViewComboBoxColumn
    ''' <summary>
    ''' This column type is unqualified. If ZALVALIX.Magic.UI and an imported namespace both define
    ''' it, the one in the enclosing namespace is used.
    ''' </summary>
    Friend WithEvents dgvLookupCellCboLookupKey As DataGridViewEditableComboBoxColumn
    ''' <summary>
    ''' The lookup key and value columns use DataGridViewEditableComboBoxColumn, as does
    ''' dgvTranslatorCellCboDefaultValues. The bank, source and table columns of the lookup grid use
    ''' the standard combo type and so keep its fixed-list rule.
    ''' </summary>
    Friend WithEvents dgvLookupCellCboLookupValue As DataGridViewEditableComboBoxColumn
    Friend WithEvents dgvCalculatedBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvCalculatedFieldsCellCmbBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    ''' <summary>
    ''' The names alternate operand and operator: operand 1, operator 1, operand 2, operator 2,
    ''' operand 3. Code that pairs them by number must change together when a column is added or
    ''' removed.
    ''' </summary>
    Friend WithEvents dgvCalculatedFieldsOperand1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsCellOperator1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsOperand2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsCellOperator2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsOperand3 As System.Windows.Forms.DataGridViewComboBoxColumn
    ''' <summary>
    ''' The I, W and P fields come in sets by prefix, each with one indicator text box and one
    ''' NumberBox. Keep each set complete when adding or removing one.
    ''' </summary>
    Friend WithEvents RecordTypeIndicatorGroupBox As GroupBox
    Friend WithEvents IIndicatorTextBox As TextBox
    Friend WithEvents WIndicatorTextBox As TextBox
    Friend WithEvents PIndicatorTextBox As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    ''' <summary>
    ''' This is the same ZALVALIX.Magic.UI.NumberBox that is named in full above, because the
    ''' enclosing namespace resolves the short name.
    ''' </summary>
    Friend WithEvents IColumnNumberBox As NumberBox
    Friend WithEvents WColumnNumberBox As NumberBox
    Friend WithEvents PColumnNumberBox As NumberBox
    Friend WithEvents BankFieldExtDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents MappedFieldsDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents MappedValuesDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents BankSampleValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents SequenceNumberDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents SourceFieldNameDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents SourceFieldValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvEditableBtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvTranslatorEditableSettingCellBankField As DataGridViewComboBoxColumn
    Friend WithEvents dgvTranslatorBtnDelete As DataGridViewButtonColumn
    Friend WithEvents dgvTranslatorSettingsCellCmbBankField As DataGridViewComboBoxColumn
    Friend WithEvents CustomerValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents dgvTranslatorCellCboDefaultValues As DataGridViewEditableComboBoxColumn
    ''' <summary>
    ''' A check box cell's value is committed only when the cell leaves edit mode or CommitEdit is
    ''' called. CellValueChanged therefore does not fire on the click itself, so commit before
    ''' reading the value.
    ''' </summary>
    Friend WithEvents dgvTranslatorSettingsCellChkBnkValueEmpty As DataGridViewCheckBoxColumn

    ''' <summary>
    ''' These fields are plain Private members without WithEvents, so no Handles clause can attach
    ''' to them. They hold Nothing until assigned, and any method that reads them must allow for
    ''' that.
    ''' </summary>
    Private dtEditableList As DataTable
    Private _dataModel As CommonTemplateTextDetail
    ''' <summary>
    ''' An unset String holds Nothing rather than an empty string, so String.IsNullOrEmpty covers
    ''' both cases when testing whether a file name has been given.
    ''' </summary>
    Private _srcStructFilename As String
    Private dtPaymentBankFields As DataTable

End Class
