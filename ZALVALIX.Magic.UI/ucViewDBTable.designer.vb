<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucViewDBTable
    Inherits ucViewDBBase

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
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.TableGroupBox = New System.Windows.Forms.GroupBox()
        Me.TableComboBox = New System.Windows.Forms.ComboBox()
        Me.RetrieveButton = New System.Windows.Forms.Button()
        Me.DBTableLabel = New System.Windows.Forms.Label()
        Me.bottomPanel = New System.Windows.Forms.Panel()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.BodyPanel = New System.Windows.Forms.Panel()
        Me.DataGridView = New System.Windows.Forms.DataGridView()
        Me.TopPanel.SuspendLayout()
        Me.TableGroupBox.SuspendLayout()
        Me.bottomPanel.SuspendLayout()
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.Controls.Add(Me.TableGroupBox)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(844, 66)
        Me.TopPanel.TabIndex = 0
        '
        'TableGroupBox
        '
        Me.TableGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableGroupBox.Controls.Add(Me.TableComboBox)
        Me.TableGroupBox.Controls.Add(Me.RetrieveButton)
        Me.TableGroupBox.Controls.Add(Me.DBTableLabel)
        Me.TableGroupBox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.TableGroupBox.Name = "TableGroupBox"
        Me.TableGroupBox.Size = New System.Drawing.Size(844, 61)
        Me.TableGroupBox.TabIndex = 1
        Me.TableGroupBox.TabStop = False
        Me.TableGroupBox.Text = "Table"
        '
        'TableComboBox
        '
        Me.TableComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TableComboBox.FormattingEnabled = True
        Me.TableComboBox.Items.AddRange(New Object() {"", "Table1", "Table2", "Table3", "Table4", "Australia", "India", "Indonesia", "Malaysia", "Myanmar", "NewZealand", "Philippines", "Singapore", "Thailand", "Vietnam"})
        Me.TableComboBox.Location = New System.Drawing.Point(95, 23)
        Me.TableComboBox.Name = "TableComboBox"
        Me.TableComboBox.Size = New System.Drawing.Size(197, 22)
        Me.TableComboBox.TabIndex = 1
        '
        'RetrieveButton
        '
        Me.RetrieveButton.Location = New System.Drawing.Point(298, 19)
        Me.RetrieveButton.Name = "RetrieveButton"
        Me.RetrieveButton.Size = New System.Drawing.Size(87, 29)
        Me.RetrieveButton.TabIndex = 2
        Me.RetrieveButton.Text = "&Retrieve"
        Me.RetrieveButton.UseVisualStyleBackColor = True
        '
        'DBTableLabel
        '
        Me.DBTableLabel.AutoSize = True
        Me.DBTableLabel.Location = New System.Drawing.Point(15, 26)
        Me.DBTableLabel.Name = "DBTableLabel"
        Me.DBTableLabel.Size = New System.Drawing.Size(73, 14)
        Me.DBTableLabel.TabIndex = 0
        Me.DBTableLabel.Text = "Source Table:"
        Me.DBTableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'bottomPanel
        '
        Me.bottomPanel.Controls.Add(Me.EditButton)
        Me.bottomPanel.Controls.Add(Me.ClearButton)
        Me.bottomPanel.Controls.Add(Me.CloseButton)
        Me.bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.bottomPanel.Location = New System.Drawing.Point(0, 445)
        Me.bottomPanel.Name = "bottomPanel"
        Me.bottomPanel.Size = New System.Drawing.Size(844, 67)
        Me.bottomPanel.TabIndex = 2
        '
        'EditButton
        '
        Me.EditButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditButton.Location = New System.Drawing.Point(14, 13)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Size = New System.Drawing.Size(87, 40)
        Me.EditButton.TabIndex = 5
        Me.EditButton.Text = "&Edit"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'ClearButton
        '
        Me.ClearButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClearButton.Location = New System.Drawing.Point(107, 13)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(87, 40)
        Me.ClearButton.TabIndex = 4
        Me.ClearButton.Text = "Clear &Table"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseButton.Location = New System.Drawing.Point(200, 13)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(87, 40)
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'BodyPanel
        '
        Me.BodyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BodyPanel.Location = New System.Drawing.Point(0, 66)
        Me.BodyPanel.Name = "BodyPanel"
        Me.BodyPanel.Size = New System.Drawing.Size(844, 379)
        Me.BodyPanel.TabIndex = 4
        '
        'DataGridView
        '
        Me.DataGridView.AllowUserToAddRows = False
        Me.DataGridView.AllowUserToDeleteRows = False
        Me.DataGridView.AllowUserToResizeRows = False
        Me.DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView.Location = New System.Drawing.Point(0, 66)
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.RowHeadersVisible = False
        Me.DataGridView.RowTemplate.ReadOnly = True
        Me.DataGridView.Size = New System.Drawing.Size(844, 379)
        Me.DataGridView.TabIndex = 4
        '
        'ucViewDBTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DataGridView)
        Me.Controls.Add(Me.BodyPanel)
        Me.Controls.Add(Me.bottomPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.Name = "ucViewDBTable"
        Me.Size = New System.Drawing.Size(844, 512)
        Me.TopPanel.ResumeLayout(False)
        Me.TableGroupBox.ResumeLayout(False)
        Me.TableGroupBox.PerformLayout()
        Me.bottomPanel.ResumeLayout(False)
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents TableGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RetrieveButton As System.Windows.Forms.Button
    Friend WithEvents DBTableLabel As System.Windows.Forms.Label
    Friend WithEvents bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BodyPanel As System.Windows.Forms.Panel
    Friend WithEvents DataGridView As System.Windows.Forms.DataGridView

End Class
