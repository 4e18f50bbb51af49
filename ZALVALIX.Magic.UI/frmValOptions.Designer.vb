<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmValOptions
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
        Me.llbIFSC = New System.Windows.Forms.LinkLabel()
        Me.rbContinue = New System.Windows.Forms.RadioButton()
        Me.rbSkip = New System.Windows.Forms.RadioButton()
        Me.rbSelection = New System.Windows.Forms.RadioButton()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.lbInstruction = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.llbBkHolidays = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'llbIFSC
        '
        Me.llbIFSC.AutoSize = True
        Me.llbIFSC.Location = New System.Drawing.Point(83, 88)
        Me.llbIFSC.Name = "llbIFSC"
        Me.llbIFSC.Size = New System.Drawing.Size(114, 13)
        Me.llbIFSC.TabIndex = 11
        Me.llbIFSC.TabStop = True
        Me.llbIFSC.Text = "Download IFSC Codes"
        '
        'rbContinue
        '
        Me.rbContinue.AutoSize = True
        Me.rbContinue.Location = New System.Drawing.Point(66, 157)
        Me.rbContinue.Name = "rbContinue"
        Me.rbContinue.Size = New System.Drawing.Size(254, 17)
        Me.rbContinue.TabIndex = 10
        Me.rbContinue.TabStop = True
        Me.rbContinue.Text = "Check validation using the current XML file data."
        Me.rbContinue.UseVisualStyleBackColor = True
        '
        'rbSkip
        '
        Me.rbSkip.AutoSize = True
        Me.rbSkip.Location = New System.Drawing.Point(66, 124)
        Me.rbSkip.Name = "rbSkip"
        Me.rbSkip.Size = New System.Drawing.Size(115, 17)
        Me.rbSkip.TabIndex = 9
        Me.rbSkip.TabStop = True
        Me.rbSkip.Text = "Skip the validation."
        Me.rbSkip.UseVisualStyleBackColor = True
        '
        'rbSelection
        '
        Me.rbSelection.AutoSize = True
        Me.rbSelection.Location = New System.Drawing.Point(66, 50)
        Me.rbSelection.MaximumSize = New System.Drawing.Size(610, 0)
        Me.rbSelection.Name = "rbSelection"
        Me.rbSelection.Size = New System.Drawing.Size(370, 17)
        Me.rbSelection.TabIndex = 8
        Me.rbSelection.TabStop = True
        Me.rbSelection.Text = "XML Data file is outdated. Please download a new version from this URL:"
        Me.rbSelection.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 6)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(96, 26)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'lbInstruction
        '
        Me.lbInstruction.AutoSize = True
        Me.lbInstruction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbInstruction.Location = New System.Drawing.Point(30, 19)
        Me.lbInstruction.Name = "lbInstruction"
        Me.lbInstruction.Size = New System.Drawing.Size(316, 13)
        Me.lbInstruction.TabIndex = 7
        Me.lbInstruction.Text = "Please choose one of the below options for validation:"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(245, 191)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(204, 39)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(119, 8)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.Visible = False
        '
        'llbBkHolidays
        '
        Me.llbBkHolidays.AutoSize = True
        Me.llbBkHolidays.Location = New System.Drawing.Point(203, 88)
        Me.llbBkHolidays.Name = "llbBkHolidays"
        Me.llbBkHolidays.Size = New System.Drawing.Size(126, 13)
        Me.llbBkHolidays.TabIndex = 12
        Me.llbBkHolidays.TabStop = True
        Me.llbBkHolidays.Text = "Download Bank Holidays"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Button1, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button1.Location = New System.Drawing.Point(3, 37)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 26)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(119, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(67, 23)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Cancel"
        Me.Button2.Visible = False
        '
        'frmValOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(637, 252)
        Me.Controls.Add(Me.llbBkHolidays)
        Me.Controls.Add(Me.llbIFSC)
        Me.Controls.Add(Me.rbContinue)
        Me.Controls.Add(Me.rbSkip)
        Me.Controls.Add(Me.rbSelection)
        Me.Controls.Add(Me.lbInstruction)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MinimizeBox = False
        Me.Name = "frmValOptions"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Validation Options"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents llbIFSC As System.Windows.Forms.LinkLabel
    Friend WithEvents rbContinue As System.Windows.Forms.RadioButton
    Friend WithEvents rbSkip As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelection As System.Windows.Forms.RadioButton
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents lbInstruction As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents llbBkHolidays As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
