<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMA5003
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
        Dim IdentifiersRootNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Identifiers")
        Dim ColumnsRootNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Columns")
        Me.DefinitionTreeView = New System.Windows.Forms.TreeView()
        Me.EditorPanel = New System.Windows.Forms.Panel()
        Me.UcTextEditor1 = New ZALVALIX.Magic.UI.ucTextEditor()
        Me.UcGridEditor1 = New ZALVALIX.Magic.UI.ucGridEditor()
        Me.PropertyPanel = New System.Windows.Forms.Panel()
        Me.UcIdentifierProperty1 = New ZALVALIX.Magic.UI.ucIdentifierProperty()
        Me.UcColumnsProperty1 = New ZALVALIX.Magic.UI.ucColumnsProperty()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.btnNewIdentifier = New System.Windows.Forms.Button()
        Me.btnNewColumn = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.DefinitionSaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.EditorPanel.SuspendLayout()
        Me.PropertyPanel.SuspendLayout()
        Me.ButtonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'DefinitionTreeView
        '
        Me.DefinitionTreeView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DefinitionTreeView.HideSelection = False
        Me.DefinitionTreeView.Location = New System.Drawing.Point(0, 0)
        Me.DefinitionTreeView.Name = "DefinitionTreeView"
        IdentifiersRootNode.Name = "IdentifiersRootNode"
        IdentifiersRootNode.Text = "Identifiers"
        ColumnsRootNode.Name = "ColumnsRootNode"
        ColumnsRootNode.Text = "Columns"
        Me.DefinitionTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {IdentifiersRootNode, ColumnsRootNode})
        Me.DefinitionTreeView.Size = New System.Drawing.Size(230, 562)
        Me.DefinitionTreeView.TabIndex = 0
        '
        'EditorPanel
        '
        Me.EditorPanel.Controls.Add(Me.UcTextEditor1)
        Me.EditorPanel.Controls.Add(Me.UcGridEditor1)
        Me.EditorPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditorPanel.Location = New System.Drawing.Point(230, 0)
        Me.EditorPanel.Name = "EditorPanel"
        Me.EditorPanel.Size = New System.Drawing.Size(614, 562)
        Me.EditorPanel.TabIndex = 1
        '
        'UcTextEditor1
        '
        Me.UcTextEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcTextEditor1.Location = New System.Drawing.Point(0, 0)
        Me.UcTextEditor1.Name = "UcTextEditor1"
        Me.UcTextEditor1.Size = New System.Drawing.Size(614, 562)
        Me.UcTextEditor1.TabIndex = 0
        Me.UcTextEditor1.Visible = False
        '
        'UcGridEditor1
        '
        Me.UcGridEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcGridEditor1.Location = New System.Drawing.Point(0, 0)
        Me.UcGridEditor1.Name = "UcGridEditor1"
        Me.UcGridEditor1.Size = New System.Drawing.Size(614, 562)
        Me.UcGridEditor1.TabIndex = 1
        Me.UcGridEditor1.Visible = False
        '
        'PropertyPanel
        '
        Me.PropertyPanel.AutoScroll = True
        Me.PropertyPanel.Controls.Add(Me.UcIdentifierProperty1)
        Me.PropertyPanel.Controls.Add(Me.UcColumnsProperty1)
        Me.PropertyPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.PropertyPanel.Location = New System.Drawing.Point(844, 0)
        Me.PropertyPanel.Name = "PropertyPanel"
        Me.PropertyPanel.Size = New System.Drawing.Size(340, 562)
        Me.PropertyPanel.TabIndex = 2
        '
        'UcIdentifierProperty1
        '
        Me.UcIdentifierProperty1.Location = New System.Drawing.Point(3, 3)
        Me.UcIdentifierProperty1.Name = "UcIdentifierProperty1"
        Me.UcIdentifierProperty1.TabIndex = 0
        Me.UcIdentifierProperty1.Visible = False
        '
        'UcColumnsProperty1
        '
        Me.UcColumnsProperty1.Location = New System.Drawing.Point(3, 3)
        Me.UcColumnsProperty1.Name = "UcColumnsProperty1"
        Me.UcColumnsProperty1.TabIndex = 1
        Me.UcColumnsProperty1.Visible = False
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.Controls.Add(Me.btnNewIdentifier)
        Me.ButtonsPanel.Controls.Add(Me.btnNewColumn)
        Me.ButtonsPanel.Controls.Add(Me.btnDelete)
        Me.ButtonsPanel.Controls.Add(Me.btnSave)
        Me.ButtonsPanel.Controls.Add(Me.btnClose)
        Me.ButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonsPanel.Location = New System.Drawing.Point(0, 562)
        Me.ButtonsPanel.Name = "ButtonsPanel"
        Me.ButtonsPanel.Size = New System.Drawing.Size(1184, 50)
        Me.ButtonsPanel.TabIndex = 3
        '
        'btnNewIdentifier
        '
        Me.btnNewIdentifier.Location = New System.Drawing.Point(6, 5)
        Me.btnNewIdentifier.Name = "btnNewIdentifier"
        Me.btnNewIdentifier.Size = New System.Drawing.Size(105, 40)
        Me.btnNewIdentifier.TabIndex = 0
        Me.btnNewIdentifier.Text = "New Identifier"
        Me.btnNewIdentifier.UseVisualStyleBackColor = True
        '
        'btnNewColumn
        '
        Me.btnNewColumn.Location = New System.Drawing.Point(117, 5)
        Me.btnNewColumn.Name = "btnNewColumn"
        Me.btnNewColumn.Size = New System.Drawing.Size(105, 40)
        Me.btnNewColumn.TabIndex = 1
        Me.btnNewColumn.Text = "New Column"
        Me.btnNewColumn.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(228, 5)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(87, 40)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(998, 5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(87, 40)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(1091, 5)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(87, 40)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'DefinitionSaveFileDialog
        '
        Me.DefinitionSaveFileDialog.DefaultExt = "mdt"
        Me.DefinitionSaveFileDialog.Filter = "Definition File (*.mdt)|*.mdt"
        Me.DefinitionSaveFileDialog.Title = "Save Definition File"
        '
        'frmMA5003
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 612)
        Me.Controls.Add(Me.EditorPanel)
        Me.Controls.Add(Me.PropertyPanel)
        Me.Controls.Add(Me.DefinitionTreeView)
        Me.Controls.Add(Me.ButtonsPanel)
        Me.MinimizeBox = False
        Me.Name = "frmMA5003"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "COMSUITE Conversion Tool - Unstructured File Converter - Definition File Setup (MA5003)"
        Me.EditorPanel.ResumeLayout(False)
        Me.PropertyPanel.ResumeLayout(False)
        Me.ButtonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DefinitionTreeView As System.Windows.Forms.TreeView
    Friend WithEvents EditorPanel As System.Windows.Forms.Panel
    Friend WithEvents UcTextEditor1 As ZALVALIX.Magic.UI.ucTextEditor
    Friend WithEvents UcGridEditor1 As ZALVALIX.Magic.UI.ucGridEditor
    Friend WithEvents PropertyPanel As System.Windows.Forms.Panel
    Friend WithEvents UcIdentifierProperty1 As ZALVALIX.Magic.UI.ucIdentifierProperty
    Friend WithEvents UcColumnsProperty1 As ZALVALIX.Magic.UI.ucColumnsProperty
    Friend WithEvents ButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents btnNewIdentifier As System.Windows.Forms.Button
    Friend WithEvents btnNewColumn As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents DefinitionSaveFileDialog As System.Windows.Forms.SaveFileDialog
End Class
