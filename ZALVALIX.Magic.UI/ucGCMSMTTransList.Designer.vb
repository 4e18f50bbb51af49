<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGCMSMTTransList
    Inherits ZALVALIX.Magic.UI.ucGCMSMTBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GCMSMTTransactionDetailCollectionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TransactionListDataGridView = New System.Windows.Forms.DataGridView()
        Me.SequencColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueDateColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CustomerReferenceColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SettlementAccNoColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CurrencyColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RemitAmountColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BeneficiaryName1Column = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        CType(Me.GCMSMTTransactionDetailCollectionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TransactionListDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GCMSMTTransactionDetailCollectionBindingSource
        '
        Me.GCMSMTTransactionDetailCollectionBindingSource.DataSource = GetType(ZALVALIX.MAGIC.GCMS_MT.GCMSMTTransactionDetail)
        '
        'TransactionListDataGridView
        '
        Me.TransactionListDataGridView.AllowUserToAddRows = False
        Me.TransactionListDataGridView.AllowUserToDeleteRows = False
        Me.TransactionListDataGridView.AutoGenerateColumns = False
        Me.TransactionListDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TransactionListDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SequencColumn, Me.ValueDateColumn, Me.CustomerReferenceColumn, Me.SettlementAccNoColumn, Me.CurrencyColumn, Me.RemitAmountColumn, Me.BeneficiaryName1Column})
        Me.TransactionListDataGridView.DataSource = Me.GCMSMTTransactionDetailCollectionBindingSource
        Me.TransactionListDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TransactionListDataGridView.Location = New System.Drawing.Point(5, 5)
        Me.TransactionListDataGridView.MultiSelect = False
        Me.TransactionListDataGridView.Name = "TransactionListDataGridView"
        Me.TransactionListDataGridView.ReadOnly = True
        Me.TransactionListDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TransactionListDataGridView.Size = New System.Drawing.Size(823, 413)
        Me.TransactionListDataGridView.TabIndex = 0
        '
        'SequencColumn
        '
        Me.SequencColumn.DataPropertyName = "Sequenc"
        Me.SequencColumn.HeaderText = "No."
        Me.SequencColumn.Name = "SequencColumn"
        Me.SequencColumn.ReadOnly = True
        Me.SequencColumn.Width = 40
        '
        'ValueDateColumn
        '
        Me.ValueDateColumn.DataPropertyName = "ValueDate"
        Me.ValueDateColumn.HeaderText = "Value Date"
        Me.ValueDateColumn.Name = "ValueDateColumn"
        Me.ValueDateColumn.ReadOnly = True
        Me.ValueDateColumn.Width = 80
        '
        'CustomerReferenceColumn
        '
        Me.CustomerReferenceColumn.DataPropertyName = "CustomerReference"
        Me.CustomerReferenceColumn.HeaderText = "Customer Reference"
        Me.CustomerReferenceColumn.Name = "CustomerReferenceColumn"
        Me.CustomerReferenceColumn.ReadOnly = True
        Me.CustomerReferenceColumn.Width = 130
        '
        'SettlementAccNoColumn
        '
        Me.SettlementAccNoColumn.DataPropertyName = "SettlementAccNo"
        Me.SettlementAccNoColumn.HeaderText = "Settlement Acc. No"
        Me.SettlementAccNoColumn.Name = "SettlementAccNoColumn"
        Me.SettlementAccNoColumn.ReadOnly = True
        Me.SettlementAccNoColumn.Width = 130
        '
        'CurrencyColumn
        '
        Me.CurrencyColumn.DataPropertyName = "Currency"
        Me.CurrencyColumn.HeaderText = "Currency"
        Me.CurrencyColumn.Name = "CurrencyColumn"
        Me.CurrencyColumn.ReadOnly = True
        Me.CurrencyColumn.Width = 70
        '
        'RemitAmountColumn
        '
        Me.RemitAmountColumn.DataPropertyName = "RemitAmount"
        Me.RemitAmountColumn.HeaderText = "Remittance Amount"
        Me.RemitAmountColumn.Name = "RemitAmountColumn"
        Me.RemitAmountColumn.ReadOnly = True
        Me.RemitAmountColumn.Width = 120
        '
        'BeneficiaryName1Column
        '
        Me.BeneficiaryName1Column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.BeneficiaryName1Column.DataPropertyName = "BeneficiaryName1"
        Me.BeneficiaryName1Column.HeaderText = "Beneficiary Name"
        Me.BeneficiaryName1Column.Name = "BeneficiaryName1Column"
        Me.BeneficiaryName1Column.ReadOnly = True
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.Controls.Add(Me.btnNew)
        Me.ButtonsPanel.Controls.Add(Me.btnEdit)
        Me.ButtonsPanel.Controls.Add(Me.btnDelete)
        Me.ButtonsPanel.Controls.Add(Me.btnSave)
        Me.ButtonsPanel.Controls.Add(Me.btnBack)
        Me.ButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonsPanel.Location = New System.Drawing.Point(5, 418)
        Me.ButtonsPanel.Name = "ButtonsPanel"
        Me.ButtonsPanel.Size = New System.Drawing.Size(823, 40)
        Me.ButtonsPanel.TabIndex = 1
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(3, 8)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(90, 26)
        Me.btnNew.TabIndex = 0
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Location = New System.Drawing.Point(99, 8)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(90, 26)
        Me.btnEdit.TabIndex = 1
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(195, 8)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(90, 26)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(634, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(90, 26)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBack.Location = New System.Drawing.Point(730, 8)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(90, 26)
        Me.btnBack.TabIndex = 4
        Me.btnBack.Text = "Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'ucGCMSMTTransList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TransactionListDataGridView)
        Me.Controls.Add(Me.ButtonsPanel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ucGCMSMTTransList"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Size = New System.Drawing.Size(833, 463)
        CType(Me.GCMSMTTransactionDetailCollectionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TransactionListDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GCMSMTTransactionDetailCollectionBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TransactionListDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents SequencColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueDateColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CustomerReferenceColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SettlementAccNoColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CurrencyColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RemitAmountColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BeneficiaryName1Column As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button

End Class
