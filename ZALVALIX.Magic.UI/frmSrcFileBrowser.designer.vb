<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSrcFileBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim WorksheetNameLabel As System.Windows.Forms.Label
        Dim SourceFileNameLabel As System.Windows.Forms.Label
        Me.worksheetComboBox = New System.Windows.Forms.ComboBox
        Me.SourceFileNameTextBox = New System.Windows.Forms.TextBox
        Me.btnBrowseSourceFile = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        WorksheetNameLabel = New System.Windows.Forms.Label
        SourceFileNameLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'WorksheetNameLabel
        '
        WorksheetNameLabel.AutoSize = True
        WorksheetNameLabel.Location = New System.Drawing.Point(10, 56)
        WorksheetNameLabel.Name = "WorksheetNameLabel"
        WorksheetNameLabel.Size = New System.Drawing.Size(93, 13)
        WorksheetNameLabel.TabIndex = 28
        WorksheetNameLabel.Text = "Worksheet Name:"
        '
        'SourceFileNameLabel
        '
        SourceFileNameLabel.AutoSize = True
        SourceFileNameLabel.ForeColor = System.Drawing.Color.Black
        SourceFileNameLabel.Location = New System.Drawing.Point(9, 24)
        SourceFileNameLabel.Name = "SourceFileNameLabel"
        SourceFileNameLabel.Size = New System.Drawing.Size(94, 13)
        SourceFileNameLabel.TabIndex = 27
        SourceFileNameLabel.Text = "Source File Name:"
        '
        'worksheetComboBox
        '
        Me.worksheetComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.worksheetComboBox.FormattingEnabled = True
        Me.worksheetComboBox.Location = New System.Drawing.Point(118, 53)
        Me.worksheetComboBox.Name = "worksheetComboBox"
        Me.worksheetComboBox.Size = New System.Drawing.Size(447, 21)
        Me.worksheetComboBox.TabIndex = 26
        '
        'SourceFileNameTextBox
        '
        Me.SourceFileNameTextBox.AllowDrop = True
        Me.SourceFileNameTextBox.Location = New System.Drawing.Point(118, 24)
        Me.SourceFileNameTextBox.Name = "SourceFileNameTextBox"
        Me.SourceFileNameTextBox.Size = New System.Drawing.Size(447, 20)
        Me.SourceFileNameTextBox.TabIndex = 24
        '
        'btnBrowseSourceFile
        '
        Me.btnBrowseSourceFile.Location = New System.Drawing.Point(569, 20)
        Me.btnBrowseSourceFile.Name = "btnBrowseSourceFile"
        Me.btnBrowseSourceFile.Size = New System.Drawing.Size(83, 27)
        Me.btnBrowseSourceFile.TabIndex = 25
        Me.btnBrowseSourceFile.TabStop = False
        Me.btnBrowseSourceFile.Text = "&Browse"
        Me.btnBrowseSourceFile.UseVisualStyleBackColor = True
        '
        'frmSrcFileBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(663, 91)
        Me.Controls.Add(Me.worksheetComboBox)
        Me.Controls.Add(WorksheetNameLabel)
        Me.Controls.Add(SourceFileNameLabel)
        Me.Controls.Add(Me.SourceFileNameTextBox)
        Me.Controls.Add(Me.btnBrowseSourceFile)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSrcFileBrowser"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Quick Conversion Source File Browser"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents worksheetComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SourceFileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseSourceFile As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
