<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQucikConversionEditor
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
        Me.gbLoginMode = New System.Windows.Forms.GroupBox
        Me.rbAutoLoginOff = New System.Windows.Forms.RadioButton
        Me.rbAutoLoginOn = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.UcQuickConversionEditorDetail1 = New ZALVALIX.Magic.UI.ucQuickConversionEditorDetail
        Me.UcQuickConversionEditorList1 = New ZALVALIX.Magic.UI.ucQuickConversionEditorList
        Me.gbLoginMode.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbLoginMode
        '
        Me.gbLoginMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLoginMode.Controls.Add(Me.rbAutoLoginOff)
        Me.gbLoginMode.Controls.Add(Me.rbAutoLoginOn)
        Me.gbLoginMode.Controls.Add(Me.Label1)
        Me.gbLoginMode.Location = New System.Drawing.Point(12, 11)
        Me.gbLoginMode.Name = "gbLoginMode"
        Me.gbLoginMode.Size = New System.Drawing.Size(850, 44)
        Me.gbLoginMode.TabIndex = 1
        Me.gbLoginMode.TabStop = False
        Me.gbLoginMode.Text = "Login Mode"
        '
        'rbAutoLoginOff
        '
        Me.rbAutoLoginOff.AutoSize = True
        Me.rbAutoLoginOff.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAutoLoginOff.Location = New System.Drawing.Point(589, 15)
        Me.rbAutoLoginOff.Name = "rbAutoLoginOff"
        Me.rbAutoLoginOff.Size = New System.Drawing.Size(42, 17)
        Me.rbAutoLoginOff.TabIndex = 2
        Me.rbAutoLoginOff.TabStop = True
        Me.rbAutoLoginOff.Text = "Off"
        Me.rbAutoLoginOff.UseVisualStyleBackColor = True
        '
        'rbAutoLoginOn
        '
        Me.rbAutoLoginOn.AutoSize = True
        Me.rbAutoLoginOn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAutoLoginOn.Location = New System.Drawing.Point(283, 17)
        Me.rbAutoLoginOn.Name = "rbAutoLoginOn"
        Me.rbAutoLoginOn.Size = New System.Drawing.Size(41, 17)
        Me.rbAutoLoginOn.TabIndex = 1
        Me.rbAutoLoginOn.TabStop = True
        Me.rbAutoLoginOn.Text = "On"
        Me.rbAutoLoginOn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(39, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Set Auto Login Mode: "
        '
        'UcQuickConversionEditorDetail1
        '
        Me.UcQuickConversionEditorDetail1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcQuickConversionEditorDetail1.AutoScroll = True
        Me.UcQuickConversionEditorDetail1.ContainerForm = Nothing
        Me.UcQuickConversionEditorDetail1.IsNew = False
        Me.UcQuickConversionEditorDetail1.Location = New System.Drawing.Point(1, 61)
        Me.UcQuickConversionEditorDetail1.Name = "UcQuickConversionEditorDetail1"
        Me.UcQuickConversionEditorDetail1.RecordState = Nothing
        Me.UcQuickConversionEditorDetail1.Size = New System.Drawing.Size(861, 562)
        Me.UcQuickConversionEditorDetail1.TabIndex = 0
        '
        'UcQuickConversionEditorList1
        '
        Me.UcQuickConversionEditorList1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcQuickConversionEditorList1.AutoScroll = True
        Me.UcQuickConversionEditorList1.ContainerForm = Nothing
        Me.UcQuickConversionEditorList1.IsNew = False
        Me.UcQuickConversionEditorList1.Location = New System.Drawing.Point(1, 61)
        Me.UcQuickConversionEditorList1.Name = "UcQuickConversionEditorList1"
        Me.UcQuickConversionEditorList1.Size = New System.Drawing.Size(866, 566)
        Me.UcQuickConversionEditorList1.TabIndex = 2
        '
        'frmQucikConversionEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(879, 627)
        Me.Controls.Add(Me.UcQuickConversionEditorList1)
        Me.Controls.Add(Me.gbLoginMode)
        Me.Controls.Add(Me.UcQuickConversionEditorDetail1)
        Me.Name = "frmQucikConversionEditor"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quick Conversion Configuration Editor (MA0030)"
        Me.gbLoginMode.ResumeLayout(False)
        Me.gbLoginMode.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcQuickConversionEditorDetail1 As ZALVALIX.Magic.UI.ucQuickConversionEditorDetail
    Friend WithEvents gbLoginMode As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbAutoLoginOff As System.Windows.Forms.RadioButton
    Friend WithEvents rbAutoLoginOn As System.Windows.Forms.RadioButton
    Friend WithEvents UcQuickConversionEditorList1 As ZALVALIX.Magic.UI.ucQuickConversionEditorList
End Class
