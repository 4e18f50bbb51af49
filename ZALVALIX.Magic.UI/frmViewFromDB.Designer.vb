<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewFromDB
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
        Me.UcViewDBTable1 = New ZALVALIX.Magic.UI.ucViewDBTable()
        Me.UcModifyDBTable1 = New ZALVALIX.Magic.UI.ucModifyDBTable()
        Me.SuspendLayout()
        '
        'UcViewDBTable1
        '
        Me.UcViewDBTable1.ContainerForm = Nothing
        Me.UcViewDBTable1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcViewDBTable1.IsNew = False
        Me.UcViewDBTable1.Location = New System.Drawing.Point(5, 5)
        Me.UcViewDBTable1.Name = "UcViewDBTable1"
        Me.UcViewDBTable1.Size = New System.Drawing.Size(792, 525)
        Me.UcViewDBTable1.TabIndex = 0
        '
        'UcModifyDBTable1
        '
        Me.UcModifyDBTable1.ContainerForm = Nothing
        Me.UcModifyDBTable1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcModifyDBTable1.IsNew = False
        Me.UcModifyDBTable1.Location = New System.Drawing.Point(5, 5)
        Me.UcModifyDBTable1.Name = "UcModifyDBTable1"
        Me.UcModifyDBTable1.Size = New System.Drawing.Size(792, 525)
        Me.UcModifyDBTable1.TabIndex = 1
        '
        'frmViewFromDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(802, 535)
        Me.Controls.Add(Me.UcModifyDBTable1)
        Me.Controls.Add(Me.UcViewDBTable1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmViewFromDB"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "View/Modify DB Data  (MA0041)"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcViewDBTable1 As ucViewDBTable
    Friend WithEvents UcModifyDBTable1 As ucModifyDBTable
End Class
