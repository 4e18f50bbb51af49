<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuickConversionEditorList
    Inherits ucQuickConversionEdtorBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.QuickConversionCollectionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.QuickConvSettingDatagridView = New System.Windows.Forms.DataGridView()
        Me.dgvtxtQCLabel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CommonTemplateName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceFormat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvtxtQCButton = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnView = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnModify = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.DataGridViewComboBoxColumn1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.pnlBody = New System.Windows.Forms.Panel()
        CType(Me.QuickConversionCollectionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickConvSettingDatagridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        Me.SuspendLayout()
        '
        'QuickConvSettingDatagridView
        '
        Me.QuickConvSettingDatagridView.AllowUserToAddRows = False
        Me.QuickConvSettingDatagridView.AllowUserToDeleteRows = False
        Me.QuickConvSettingDatagridView.AllowUserToResizeRows = False
        Me.QuickConvSettingDatagridView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.QuickConvSettingDatagridView.AutoGenerateColumns = False
        Me.QuickConvSettingDatagridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.QuickConvSettingDatagridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvtxtQCLabel, Me.CommonTemplateName, Me.SourceFormat, Me.dgvtxtQCButton})
        Me.QuickConvSettingDatagridView.Location = New System.Drawing.Point(0, 0)
        Me.QuickConvSettingDatagridView.MultiSelect = False
        Me.QuickConvSettingDatagridView.Name = "QuickConvSettingDatagridView"
        Me.QuickConvSettingDatagridView.ReadOnly = True
        Me.QuickConvSettingDatagridView.RowHeadersVisible = False
        Me.QuickConvSettingDatagridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.QuickConvSettingDatagridView.Size = New System.Drawing.Size(873, 501)
        Me.QuickConvSettingDatagridView.TabIndex = 9
        '
        'dgvtxtQCLabel
        '
        Me.dgvtxtQCLabel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dgvtxtQCLabel.DataPropertyName = "QuickConvLabel"
        Me.dgvtxtQCLabel.HeaderText = "Quick Conversion Label"
        Me.dgvtxtQCLabel.Name = "dgvtxtQCLabel"
        Me.dgvtxtQCLabel.ReadOnly = True
        '
        'CommonTemplateName
        '
        Me.CommonTemplateName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CommonTemplateName.DataPropertyName = "CommonTemplate"
        Me.CommonTemplateName.HeaderText = "Common Template"
        Me.CommonTemplateName.Name = "CommonTemplateName"
        Me.CommonTemplateName.ReadOnly = True
        '
        'SourceFormat
        '
        Me.SourceFormat.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.SourceFormat.DataPropertyName = "SourceFormat"
        Me.SourceFormat.HeaderText = "Source Format"
        Me.SourceFormat.Name = "SourceFormat"
        Me.SourceFormat.ReadOnly = True
        Me.SourceFormat.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SourceFormat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'dgvtxtQCButton
        '
        Me.dgvtxtQCButton.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.dgvtxtQCButton.DataPropertyName = "ConversionButton"
        Me.dgvtxtQCButton.HeaderText = "Quick Conversion Button"
        Me.dgvtxtQCButton.Name = "dgvtxtQCButton"
        Me.dgvtxtQCButton.ReadOnly = True
        '
        'btnView
        '
        Me.btnView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnView.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.Location = New System.Drawing.Point(98, 10)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(87, 40)
        Me.btnView.TabIndex = 8
        Me.btnView.Text = "&View"
        Me.btnView.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(284, 10)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(87, 40)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnModify
        '
        Me.btnModify.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnModify.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnModify.Location = New System.Drawing.Point(191, 10)
        Me.btnModify.Name = "btnModify"
        Me.btnModify.Size = New System.Drawing.Size(87, 40)
        Me.btnModify.TabIndex = 6
        Me.btnModify.Text = "&Edit"
        Me.btnModify.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNew.Location = New System.Drawing.Point(5, 10)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(87, 40)
        Me.btnNew.TabIndex = 5
        Me.btnNew.Text = "&New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.ErrorProvider1.ContainerControl = Me
        '
        'DataGridViewComboBoxColumn1
        '
        Me.DataGridViewComboBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewComboBoxColumn1.DataPropertyName = "SourceFormat"
        Me.DataGridViewComboBoxColumn1.HeaderText = "Source Format"
        Me.DataGridViewComboBoxColumn1.Items.AddRange(New Object() {"Text", "Excel", "SWIFT"})
        Me.DataGridViewComboBoxColumn1.Name = "DataGridViewComboBoxColumn1"
        Me.DataGridViewComboBoxColumn1.ReadOnly = True
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnClose)
        Me.pnlBottom.Controls.Add(Me.btnView)
        Me.pnlBottom.Controls.Add(Me.btnNew)
        Me.pnlBottom.Controls.Add(Me.btnModify)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 507)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(876, 56)
        Me.pnlBottom.TabIndex = 5
        '
        'pnlBody
        '
        Me.pnlBody.Controls.Add(Me.QuickConvSettingDatagridView)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 0)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(876, 507)
        Me.pnlBody.TabIndex = 6
        '
        'ucQuickConversionEditorList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlBottom)
        Me.Name = "ucQuickConversionEditorList"
        Me.Size = New System.Drawing.Size(876, 563)
        CType(Me.QuickConversionCollectionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickConvSettingDatagridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlBody.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnModify As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents QuickConversionCollectionBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents DataGridViewComboBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents QuickConvSettingDatagridView As System.Windows.Forms.DataGridView
    Friend WithEvents dgvtxtQCLabel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CommonTemplateName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceFormat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvtxtQCButton As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlBody As System.Windows.Forms.Panel

End Class
