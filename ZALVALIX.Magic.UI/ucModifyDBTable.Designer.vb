<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucModifyDBTable
    Inherits ZALVALIX.Magic.UI.ucViewDBBase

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
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.FilterPanel = New System.Windows.Forms.Panel()
        Me.SearchGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblRecCount = New System.Windows.Forms.Label()
        Me.lblTableName = New System.Windows.Forms.Label()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtSearchValue = New System.Windows.Forms.TextBox()
        Me.cboSearchColumns = New System.Windows.Forms.ComboBox()
        Me.lblColumn = New System.Windows.Forms.Label()
        Me.BodyPanel = New System.Windows.Forms.Panel()
        Me.MAGICDBTableGridView = New System.Windows.Forms.DataGridView()
        Me.dgvbtnDelete = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BottomPanel.SuspendLayout()
        Me.FilterPanel.SuspendLayout()
        Me.SearchGroupBox.SuspendLayout()
        Me.BodyPanel.SuspendLayout()
        CType(Me.MAGICDBTableGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.SaveButton)
        Me.BottomPanel.Controls.Add(Me.CloseButton)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 459)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(827, 66)
        Me.BottomPanel.TabIndex = 4
        '
        'SaveButton
        '
        Me.SaveButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveButton.Location = New System.Drawing.Point(16, 13)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(87, 40)
        Me.SaveButton.TabIndex = 4
        Me.SaveButton.Text = "&Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseButton.Location = New System.Drawing.Point(109, 13)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(87, 40)
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "&Cancel"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'FilterPanel
        '
        Me.FilterPanel.Controls.Add(Me.SearchGroupBox)
        Me.FilterPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FilterPanel.Name = "FilterPanel"
        Me.FilterPanel.Size = New System.Drawing.Size(827, 66)
        Me.FilterPanel.TabIndex = 5
        '
        'SearchGroupBox
        '
        Me.SearchGroupBox.Controls.Add(Me.lblRecCount)
        Me.SearchGroupBox.Controls.Add(Me.lblTableName)
        Me.SearchGroupBox.Controls.Add(Me.btnSearch)
        Me.SearchGroupBox.Controls.Add(Me.txtSearchValue)
        Me.SearchGroupBox.Controls.Add(Me.cboSearchColumns)
        Me.SearchGroupBox.Controls.Add(Me.lblColumn)
        Me.SearchGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.SearchGroupBox.Name = "SearchGroupBox"
        Me.SearchGroupBox.Size = New System.Drawing.Size(827, 66)
        Me.SearchGroupBox.TabIndex = 0
        Me.SearchGroupBox.TabStop = False
        Me.SearchGroupBox.Text = "Search"
        '
        'lblRecCount
        '
        Me.lblRecCount.AutoSize = True
        Me.lblRecCount.Location = New System.Drawing.Point(770, 32)
        Me.lblRecCount.Name = "lblRecCount"
        Me.lblRecCount.Size = New System.Drawing.Size(0, 13)
        Me.lblRecCount.TabIndex = 5
        Me.lblRecCount.Visible = False
        '
        'lblTableName
        '
        Me.lblTableName.AutoSize = True
        Me.lblTableName.Location = New System.Drawing.Point(764, 29)
        Me.lblTableName.Name = "lblTableName"
        Me.lblTableName.Size = New System.Drawing.Size(0, 13)
        Me.lblTableName.TabIndex = 4
        Me.lblTableName.Visible = False
        '
        'btnSearch
        '
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.Location = New System.Drawing.Point(671, 23)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(73, 30)
        Me.btnSearch.TabIndex = 3
        Me.btnSearch.Text = "S&earch"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'txtSearchValue
        '
        Me.txtSearchValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearchValue.Location = New System.Drawing.Point(217, 29)
        Me.txtSearchValue.MaxLength = 100
        Me.txtSearchValue.Name = "txtSearchValue"
        Me.txtSearchValue.Size = New System.Drawing.Size(448, 20)
        Me.txtSearchValue.TabIndex = 2
        '
        'cboSearchColumns
        '
        Me.cboSearchColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSearchColumns.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSearchColumns.FormattingEnabled = True
        Me.cboSearchColumns.Items.AddRange(New Object() {"C01", "C02", "C03", "C04", "C05", "C06", "C07", "C08", "C09", "C10", "C11", "C12", "C13", "C14", "C15", "C16", "C17", "C18", "C19", "C20", "C21", "C22", "C23", "C24", "C25", "C26", "C27", "C28", "C29", "C30"})
        Me.cboSearchColumns.Location = New System.Drawing.Point(90, 29)
        Me.cboSearchColumns.Name = "cboSearchColumns"
        Me.cboSearchColumns.Size = New System.Drawing.Size(121, 21)
        Me.cboSearchColumns.TabIndex = 1
        '
        'lblColumn
        '
        Me.lblColumn.AutoSize = True
        Me.lblColumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColumn.Location = New System.Drawing.Point(9, 32)
        Me.lblColumn.Name = "lblColumn"
        Me.lblColumn.Size = New System.Drawing.Size(75, 13)
        Me.lblColumn.TabIndex = 0
        Me.lblColumn.Text = "Select Column"
        '
        'BodyPanel
        '
        Me.BodyPanel.Controls.Add(Me.MAGICDBTableGridView)
        Me.BodyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BodyPanel.Location = New System.Drawing.Point(0, 66)
        Me.BodyPanel.Name = "BodyPanel"
        Me.BodyPanel.Size = New System.Drawing.Size(827, 393)
        Me.BodyPanel.TabIndex = 6
        '
        'MAGICDBTableGridView
        '
        Me.MAGICDBTableGridView.AllowUserToDeleteRows = False
        Me.MAGICDBTableGridView.AllowUserToResizeRows = False
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.MAGICDBTableGridView.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle15
        Me.MAGICDBTableGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.MAGICDBTableGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvbtnDelete})
        Me.MAGICDBTableGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MAGICDBTableGridView.Location = New System.Drawing.Point(0, 0)
        Me.MAGICDBTableGridView.Name = "MAGICDBTableGridView"
        Me.MAGICDBTableGridView.RowHeadersVisible = False
        Me.MAGICDBTableGridView.RowHeadersWidth = 30
        Me.MAGICDBTableGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.MAGICDBTableGridView.Size = New System.Drawing.Size(827, 393)
        Me.MAGICDBTableGridView.TabIndex = 3
        '
        'dgvbtnDelete
        '
        Me.dgvbtnDelete.HeaderText = "X"
        Me.dgvbtnDelete.Name = "dgvbtnDelete"
        Me.dgvbtnDelete.Text = "X"
        Me.dgvbtnDelete.UseColumnTextForButtonValue = True
        Me.dgvbtnDelete.Width = 30
        '
        'ucModifyDBTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BodyPanel)
        Me.Controls.Add(Me.FilterPanel)
        Me.Controls.Add(Me.BottomPanel)
        Me.Name = "ucModifyDBTable"
        Me.Size = New System.Drawing.Size(827, 525)
        Me.BottomPanel.ResumeLayout(False)
        Me.FilterPanel.ResumeLayout(False)
        Me.SearchGroupBox.ResumeLayout(False)
        Me.SearchGroupBox.PerformLayout()
        Me.BodyPanel.ResumeLayout(False)
        CType(Me.MAGICDBTableGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents FilterPanel As System.Windows.Forms.Panel
    Friend WithEvents SearchGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtSearchValue As System.Windows.Forms.TextBox
    Friend WithEvents cboSearchColumns As System.Windows.Forms.ComboBox
    Friend WithEvents lblColumn As System.Windows.Forms.Label
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BodyPanel As System.Windows.Forms.Panel
    Friend WithEvents MAGICDBTableGridView As System.Windows.Forms.DataGridView
    Friend WithEvents dgvbtnDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents lblTableName As System.Windows.Forms.Label
    Friend WithEvents lblRecCount As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
