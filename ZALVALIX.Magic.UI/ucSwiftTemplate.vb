' Declares the controls, grid columns, binding sources and state fields of a user control that
' inherits ucSwiftTemplateBase and holds a SwiftTemplate model. Every control, column and
' BindingSource is declared Friend WithEvents. That lets Handles clauses in this partial class
' attach to their events, and lets other code in the same assembly reach them directly. The last
' two fields keep the working state: the SwiftTemplate model and a DataTable. Both stay Nothing
' until something assigns them. With Option Strict On, implicit narrowing conversions and late
' binding are compile errors in this file.
Option Infer On
Option Explicit On
Option Strict On

Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.MasterTemplate

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one unhooks the
    ''' Handles-clause handlers from the old instance and hooks them to the new one.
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
    ''' <summary>
    ''' Each column of this grid is kept as its own field, so code can compare an event's
    ''' ColumnIndex with that column's Index instead of a hard-coded number. A column object can
    ''' belong to only one grid at a time; adding it to a second grid's Columns collection throws.
    ''' </summary>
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
    Friend WithEvents DataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    ''' <summary>
    ''' Each BindingSource keeps its own list, Position and current item. Controls sharing one
    ''' source move together, while controls on separate sources select rows independently.
    ''' </summary>
    Friend WithEvents bindingSrcSwiftTemplateCollection As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' The error provider is the ErrorProviderFixed type from the Common namespace rather than the
    ''' standard Windows Forms ErrorProvider.
    ''' </summary>
    Friend WithEvents ErrorProvider1 As ZALVALIX.MAGIC.Common.ErrorProviderFixed
    Friend WithEvents bindingSrcRowFilterCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcMapSourceFieldCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcMapBankFieldCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcTranslatorSettingCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcEditableSettingCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcLookupSettingCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcCalculatedFieldCollection As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcStringManipulationCollection As System.Windows.Forms.BindingSource
    Friend WithEvents MappingFieldDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' The three CommonTemplateHelperBindingSource fields are separate instances, not aliases.
    ''' Changing the DataSource or Position of one leaves the other two untouched.
    ''' </summary>
    Friend WithEvents CommonTemplateHelperBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CommonTemplateHelperBindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcRowFilterSourceField As System.Windows.Forms.BindingSource
    Friend WithEvents CommonTemplateHelperBindingSource2 As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcOutputTemplate As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcLookupSourceField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcTanslateBankField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcEditableSettingsBankField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcLookupBankField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcCalculatedFieldsBankField As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' The three operand sources are distinct, so each operand column can be filled from its own
    ''' list without moving the others' current item.
    ''' </summary>
    Friend WithEvents bindingSrcOperand1SourceField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcOperand2SourceField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcOperand3SourceField As System.Windows.Forms.BindingSource
    Friend WithEvents bindingSrcStringManipulationBankField As System.Windows.Forms.BindingSource
    Friend WithEvents DefaultBankValuesBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' A check box cell's Value can be Nothing or DBNull on a fresh row. Under Option Strict it
    ''' must be cast explicitly, and CBool on DBNull.Value throws InvalidCastException, so test for
    ''' that first.
    ''' </summary>
    Friend WithEvents IsEnabledDataGridViewCheckBoxColumn7 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsDraftDataGridViewCheckBoxColumn7 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsEnabledDataGridViewCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsDraftDataGridViewCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsEnabledDataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsDraftDataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsEnabledDataGridViewCheckBoxColumn2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents IsDraftDataGridViewCheckBoxColumn2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    ''' <summary>
    ''' A combo box column cell whose value is not among its items or data source raises the grid's
    ''' DataError event instead of displaying the value.
    ''' </summary>
    Friend WithEvents dgvCalculatedFieldsCellOperator2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvCalculatedFieldsOperand3 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvStringManipulationBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvStringManipulationCellCmbBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvStringManipulationCellStringFunction As System.Windows.Forms.DataGridViewComboBoxColumn
    ''' <summary>
    ''' Text typed into these two text box columns must convert to the type of the property each
    ''' column is bound to. Input such as letters in a numeric field raises DataError when the cell
    ''' is committed.
    ''' </summary>
    Friend WithEvents StartingPositionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NumberOfCharactersDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvEditableBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvTranslatorEditableSettingCellBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvTranslatorBtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvTranslatorSettingsCellCmbBankField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgvTranslatorSettingsCellTxtSourceValue As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' This column uses the DataGridViewEditableComboBoxColumn type from the UI namespace, not the
    ''' standard DataGridViewComboBoxColumn, so the standard column's behaviour cannot be assumed
    ''' for it.
    ''' </summary>
    Friend WithEvents dgvTranslatorCellCboDefaultValues As ZALVALIX.Magic.UI.DataGridViewEditableComboBoxColumn
    Friend WithEvents dgvTranslatorCellChkBankValueEmpty As System.Windows.Forms.DataGridViewCheckBoxColumn

    ''' <summary>
    ''' Visible only inside this class, not in ucSwiftTemplateBase. It is Nothing until assigned, so
    ''' reading a member through it before then throws NullReferenceException.
    ''' </summary>
    Private _dataModel As SwiftTemplate

    ''' <summary>
    ''' Dim at class level declares a Private field. It is Nothing until a DataTable is assigned, so
    ''' any Rows or Columns access before that throws NullReferenceException.
    ''' </summary>
    Dim dtEditableList As DataTable

End Class
