Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLookupDataReport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLookupDataReport))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnMoveBack = New System.Windows.Forms.Button()
        Me.btnMoveToReport = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbReportColumns = New System.Windows.Forms.ListBox()
        Me.lbTableColumns = New System.Windows.Forms.ListBox()
        Me.cbTables = New System.Windows.Forms.ComboBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.pnlFill = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.pnlFill.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnMoveBack)
        Me.GroupBox1.Controls.Add(Me.btnMoveToReport)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.lbReportColumns)
        Me.GroupBox1.Controls.Add(Me.lbTableColumns)
        Me.GroupBox1.Controls.Add(Me.cbTables)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.5!)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(539, 320)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Selection"
        '
        'btnMoveBack
        '
        Me.btnMoveBack.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveBack.Location = New System.Drawing.Point(213, 203)
        Me.btnMoveBack.Name = "btnMoveBack"
        Me.btnMoveBack.Size = New System.Drawing.Size(75, 30)
        Me.btnMoveBack.TabIndex = 7
        Me.btnMoveBack.Text = "<<"
        Me.btnMoveBack.UseVisualStyleBackColor = True
        '
        'btnMoveToReport
        '
        Me.btnMoveToReport.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnMoveToReport.Location = New System.Drawing.Point(213, 167)
        Me.btnMoveToReport.Name = "btnMoveToReport"
        Me.btnMoveToReport.Size = New System.Drawing.Size(75, 30)
        Me.btnMoveToReport.TabIndex = 6
        Me.btnMoveToReport.Text = ">>"
        Me.btnMoveToReport.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(306, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Report Columns:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(50, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Table Columns:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(52, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Select Table"
        '
        'lbReportColumns
        '
        Me.lbReportColumns.Font = New System.Drawing.Font("Arial", 8.5!)
        Me.lbReportColumns.FormattingEnabled = True
        Me.lbReportColumns.ItemHeight = 14
        Me.lbReportColumns.Location = New System.Drawing.Point(309, 113)
        Me.lbReportColumns.Name = "lbReportColumns"
        Me.lbReportColumns.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lbReportColumns.Size = New System.Drawing.Size(149, 172)
        Me.lbReportColumns.TabIndex = 2
        '
        'lbTableColumns
        '
        Me.lbTableColumns.Font = New System.Drawing.Font("Arial", 8.5!)
        Me.lbTableColumns.FormattingEnabled = True
        Me.lbTableColumns.ItemHeight = 14
        Me.lbTableColumns.Location = New System.Drawing.Point(53, 113)
        Me.lbTableColumns.Name = "lbTableColumns"
        Me.lbTableColumns.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lbTableColumns.Size = New System.Drawing.Size(138, 172)
        Me.lbTableColumns.TabIndex = 1
        '
        'cbTables
        '
        Me.cbTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTables.Font = New System.Drawing.Font("Arial", 8.5!)
        Me.cbTables.FormattingEnabled = True
        Me.cbTables.Items.AddRange(New Object() {"", "Table1", "Table2", "Table3", "Table4", "Australia", "India", "Indonesia", "Malaysia", "Myanmar", "NewZealand", "Philippines", "Singapore", "Thailand", "Vietnam"})
        Me.cbTables.Location = New System.Drawing.Point(135, 40)
        Me.cbTables.Name = "cbTables"
        Me.cbTables.Size = New System.Drawing.Size(294, 22)
        Me.cbTables.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(277, 357)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 39)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.Location = New System.Drawing.Point(149, 357)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(110, 39)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "&Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'pnlFill
        '
        Me.pnlFill.Controls.Add(Me.btnClose)
        Me.pnlFill.Controls.Add(Me.btnPrint)
        Me.pnlFill.Controls.Add(Me.GroupBox1)
        Me.pnlFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFill.Location = New System.Drawing.Point(0, 0)
        Me.pnlFill.Name = "pnlFill"
        Me.pnlFill.Size = New System.Drawing.Size(567, 422)
        Me.pnlFill.TabIndex = 4
        '
        'frmLookupDataReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(567, 422)
        Me.Controls.Add(Me.pnlFill)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLookupDataReport"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Report from Lookup Data"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlFill.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents pnlFill As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbReportColumns As ListBox
    Friend WithEvents lbTableColumns As ListBox
    Friend WithEvents cbTables As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnMoveBack As Button
    Friend WithEvents btnMoveToReport As Button
End Class
