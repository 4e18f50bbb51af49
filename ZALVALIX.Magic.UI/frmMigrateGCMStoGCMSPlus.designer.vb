<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMigrateGCMStoGCMSPlus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMigrateGCMStoGCMSPlus))
        Me.SourceFileTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.SourceFileTypeLabel = New System.Windows.Forms.Label()
        Me.MasterFileTextBox = New System.Windows.Forms.TextBox()
        Me.SourceFileLabel = New System.Windows.Forms.Label()
        Me.btnMasterFile = New System.Windows.Forms.Button()
        Me.gbGCMStoGCMSPlusMigration = New System.Windows.Forms.GroupBox()
        Me.CommonTemplateTextBox = New System.Windows.Forms.TextBox()
        Me.btnCommonTemplate = New System.Windows.Forms.Button()
        Me.DefinitionDescriptionLabel = New System.Windows.Forms.Label()
        Me.MasterOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.CommonTemplateOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.DefinitionFileOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnMigrate = New System.Windows.Forms.Button()
        Me.gbGCMStoGCMSPlusMigration.SuspendLayout()
        Me.SuspendLayout()
        '
        'SourceFileTypeComboBox
        '
        Me.SourceFileTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SourceFileTypeComboBox.FormattingEnabled = True
        Me.SourceFileTypeComboBox.Items.AddRange(New Object() {"Excel File", "Text File", "SWIFT File"})
        Me.SourceFileTypeComboBox.Location = New System.Drawing.Point(146, 31)
        Me.SourceFileTypeComboBox.Name = "SourceFileTypeComboBox"
        Me.SourceFileTypeComboBox.Size = New System.Drawing.Size(184, 21)
        Me.SourceFileTypeComboBox.TabIndex = 1
        '
        'SourceFileTypeLabel
        '
        Me.SourceFileTypeLabel.AutoSize = True
        Me.SourceFileTypeLabel.Location = New System.Drawing.Point(12, 36)
        Me.SourceFileTypeLabel.Name = "SourceFileTypeLabel"
        Me.SourceFileTypeLabel.Size = New System.Drawing.Size(133, 13)
        Me.SourceFileTypeLabel.TabIndex = 13
        Me.SourceFileTypeLabel.Text = "Common Template Format:"
        '
        'MasterFileTextBox
        '
        Me.MasterFileTextBox.AllowDrop = True
        Me.MasterFileTextBox.Location = New System.Drawing.Point(145, 132)
        Me.MasterFileTextBox.MaxLength = 100
        Me.MasterFileTextBox.Name = "MasterFileTextBox"
        Me.MasterFileTextBox.Size = New System.Drawing.Size(369, 20)
        Me.MasterFileTextBox.TabIndex = 2
        Me.MasterFileTextBox.Visible = False
        '
        'SourceFileLabel
        '
        Me.SourceFileLabel.AutoSize = True
        Me.SourceFileLabel.Location = New System.Drawing.Point(13, 139)
        Me.SourceFileLabel.Name = "SourceFileLabel"
        Me.SourceFileLabel.Size = New System.Drawing.Size(123, 13)
        Me.SourceFileLabel.TabIndex = 14
        Me.SourceFileLabel.Text = "GCMS Master Template:"
        Me.SourceFileLabel.Visible = False
        '
        'btnMasterFile
        '
        Me.btnMasterFile.Location = New System.Drawing.Point(519, 128)
        Me.btnMasterFile.Name = "btnMasterFile"
        Me.btnMasterFile.Size = New System.Drawing.Size(87, 29)
        Me.btnMasterFile.TabIndex = 2
        Me.btnMasterFile.Text = "Browse"
        Me.btnMasterFile.UseVisualStyleBackColor = True
        Me.btnMasterFile.Visible = False
        '
        'gbGCMStoGCMSPlusMigration
        '
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.CommonTemplateTextBox)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.btnCommonTemplate)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.SourceFileTypeComboBox)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.SourceFileTypeLabel)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.MasterFileTextBox)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.SourceFileLabel)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.btnMasterFile)
        Me.gbGCMStoGCMSPlusMigration.Controls.Add(Me.DefinitionDescriptionLabel)
        Me.gbGCMStoGCMSPlusMigration.Location = New System.Drawing.Point(5, 12)
        Me.gbGCMStoGCMSPlusMigration.Name = "gbGCMStoGCMSPlusMigration"
        Me.gbGCMStoGCMSPlusMigration.Size = New System.Drawing.Size(616, 108)
        Me.gbGCMStoGCMSPlusMigration.TabIndex = 2
        Me.gbGCMStoGCMSPlusMigration.TabStop = False
        Me.gbGCMStoGCMSPlusMigration.Text = "Migration Setting"
        '
        'CommonTemplateTextBox
        '
        Me.CommonTemplateTextBox.AllowDrop = True
        Me.CommonTemplateTextBox.Location = New System.Drawing.Point(145, 69)
        Me.CommonTemplateTextBox.MaxLength = 100
        Me.CommonTemplateTextBox.Name = "CommonTemplateTextBox"
        Me.CommonTemplateTextBox.Size = New System.Drawing.Size(369, 20)
        Me.CommonTemplateTextBox.TabIndex = 3
        '
        'btnCommonTemplate
        '
        Me.btnCommonTemplate.Location = New System.Drawing.Point(519, 65)
        Me.btnCommonTemplate.Name = "btnCommonTemplate"
        Me.btnCommonTemplate.Size = New System.Drawing.Size(87, 29)
        Me.btnCommonTemplate.TabIndex = 3
        Me.btnCommonTemplate.Text = "Browse"
        Me.btnCommonTemplate.UseVisualStyleBackColor = True
        '
        'DefinitionDescriptionLabel
        '
        Me.DefinitionDescriptionLabel.AutoSize = True
        Me.DefinitionDescriptionLabel.Location = New System.Drawing.Point(13, 72)
        Me.DefinitionDescriptionLabel.Name = "DefinitionDescriptionLabel"
        Me.DefinitionDescriptionLabel.Size = New System.Drawing.Size(132, 13)
        Me.DefinitionDescriptionLabel.TabIndex = 11
        Me.DefinitionDescriptionLabel.Text = "GCMS Common Template:"
        '
        'MasterOpenFileDialog
        '
        Me.MasterOpenFileDialog.Filter = "Master File (*.mmt)|*.mmt"
        Me.MasterOpenFileDialog.InitialDirectory = "C:\ZALVALIX\ZALVALIX-MAGIC\Master"
        Me.MasterOpenFileDialog.Title = "Master File"
        '
        'CommonTemplateOpenFileDialog
        '
        Me.CommonTemplateOpenFileDialog.Filter = "Common Template File (*.mct)|*.mct"
        Me.CommonTemplateOpenFileDialog.InitialDirectory = "C:\ZALVALIX\ZALVALIX-MAGIC\"
        Me.CommonTemplateOpenFileDialog.Title = "GCMS Common Template File"
        '
        'DefinitionFileOpenFileDialog
        '
        Me.DefinitionFileOpenFileDialog.Filter = "Definition File (*.mdt)|*.mdt"
        Me.DefinitionFileOpenFileDialog.InitialDirectory = "C:\ZALVALIX\ZALVALIX-MAGIC\Definition"
        Me.DefinitionFileOpenFileDialog.Title = "Master File"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(288, 136)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 40)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnMigrate
        '
        Me.btnMigrate.Enabled = False
        Me.btnMigrate.Location = New System.Drawing.Point(187, 136)
        Me.btnMigrate.Name = "btnMigrate"
        Me.btnMigrate.Size = New System.Drawing.Size(87, 40)
        Me.btnMigrate.TabIndex = 4
        Me.btnMigrate.Text = "Migrate"
        Me.btnMigrate.UseVisualStyleBackColor = True
        '
        'frmMigrateGCMStoGCMSPlus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(629, 194)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnMigrate)
        Me.Controls.Add(Me.gbGCMStoGCMSPlusMigration)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMigrateGCMStoGCMSPlus"
        Me.Text = "GCMS to GCMSPlus Common Template Migration"
        Me.gbGCMStoGCMSPlusMigration.ResumeLayout(False)
        Me.gbGCMStoGCMSPlusMigration.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SourceFileTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SourceFileTypeLabel As System.Windows.Forms.Label
    Friend WithEvents MasterFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SourceFileLabel As System.Windows.Forms.Label
    Friend WithEvents btnMasterFile As System.Windows.Forms.Button
    Friend WithEvents gbGCMStoGCMSPlusMigration As System.Windows.Forms.GroupBox
    Friend WithEvents DefinitionDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CommonTemplateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents btnCommonTemplate As System.Windows.Forms.Button
    Friend WithEvents MasterOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CommonTemplateOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DefinitionFileOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnMigrate As System.Windows.Forms.Button
End Class
