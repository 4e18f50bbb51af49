<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuickConversionEditorDetail
    Inherits ucQuickConversionEdtorBase

    'Component overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim WorksheetNameLabel As System.Windows.Forms.Label
        Dim TransactionEndRowLabel As System.Windows.Forms.Label
        Dim SourceFileNameLabel As System.Windows.Forms.Label
        Dim CommonTemplateNameLabel As System.Windows.Forms.Label
        Dim Label1 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim SaveLocationLabel As System.Windows.Forms.Label
        Dim Label13 As System.Windows.Forms.Label
        Me.gbQuickConfigSetting = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtTransactionEndRow = New ZALVALIX.Magic.UI.NumberBox()
        Me.txtRemoveRowsFromEnd = New ZALVALIX.Magic.UI.NumberBox()
        Me.btnDefinitionBrowse = New System.Windows.Forms.Button()
        Me.btnCommonTemplate = New System.Windows.Forms.Button()
        Me.chkTrimData = New System.Windows.Forms.CheckBox()
        Me.chkUseValueDate = New System.Windows.Forms.CheckBox()
        Me.gbValueDate = New System.Windows.Forms.GroupBox()
        Me.txtValueDateAdded = New ZALVALIX.Magic.UI.NumberBox()
        Me.cboValueDatePlusMinus = New System.Windows.Forms.ComboBox()
        Me.cboQCButton = New System.Windows.Forms.ComboBox()
        Me.txtOutputFileName = New System.Windows.Forms.TextBox()
        Me.txtSaveLocation = New System.Windows.Forms.TextBox()
        Me.btnBrowseSaveLocation = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.gbConsolidatePayment = New System.Windows.Forms.GroupBox()
        Me.rbNegative = New System.Windows.Forms.RadioButton()
        Me.rbPositive = New System.Windows.Forms.RadioButton()
        Me.chkConsolidateAmount = New System.Windows.Forms.CheckBox()
        Me.txtReferenceFields = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtAppendData = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtGroupByFields = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtEliminateChar = New System.Windows.Forms.TextBox()
        Me.rbSourceTypeExcel = New System.Windows.Forms.RadioButton()
        Me.rbSourceTypeSwift = New System.Windows.Forms.RadioButton()
        Me.rbSourceTypeText = New System.Windows.Forms.RadioButton()
        Me.txtDefinitionFile = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtQCLable = New System.Windows.Forms.TextBox()
        Me.cboSourceWorksheet = New System.Windows.Forms.ComboBox()
        Me.SourceFileNameTextBox = New System.Windows.Forms.TextBox()
        Me.txtCommonTemplate = New System.Windows.Forms.TextBox()
        Me.btnBrowseSourceFile = New System.Windows.Forms.Button()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnModify = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.QuickConversionListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.QuickConversionItemBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlBody = New System.Windows.Forms.Panel()
        WorksheetNameLabel = New System.Windows.Forms.Label()
        TransactionEndRowLabel = New System.Windows.Forms.Label()
        SourceFileNameLabel = New System.Windows.Forms.Label()
        CommonTemplateNameLabel = New System.Windows.Forms.Label()
        Label1 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        SaveLocationLabel = New System.Windows.Forms.Label()
        Label13 = New System.Windows.Forms.Label()
        Me.gbQuickConfigSetting.SuspendLayout()
        Me.gbValueDate.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.gbConsolidatePayment.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickConversionListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickConversionItemBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.SuspendLayout()
        '
        'WorksheetNameLabel
        '
        WorksheetNameLabel.AutoSize = True
        WorksheetNameLabel.Location = New System.Drawing.Point(16, 223)
        WorksheetNameLabel.Name = "WorksheetNameLabel"
        WorksheetNameLabel.Size = New System.Drawing.Size(93, 13)
        WorksheetNameLabel.TabIndex = 23
        WorksheetNameLabel.Text = "Worksheet Name:"
        '
        'TransactionEndRowLabel
        '
        TransactionEndRowLabel.AutoSize = True
        TransactionEndRowLabel.Location = New System.Drawing.Point(16, 158)
        TransactionEndRowLabel.Name = "TransactionEndRowLabel"
        TransactionEndRowLabel.Size = New System.Drawing.Size(94, 13)
        TransactionEndRowLabel.TabIndex = 20
        TransactionEndRowLabel.Text = "*Source File Type:"
        '
        'SourceFileNameLabel
        '
        SourceFileNameLabel.AutoSize = True
        SourceFileNameLabel.ForeColor = System.Drawing.Color.Black
        SourceFileNameLabel.Location = New System.Drawing.Point(16, 190)
        SourceFileNameLabel.Name = "SourceFileNameLabel"
        SourceFileNameLabel.Size = New System.Drawing.Size(94, 13)
        SourceFileNameLabel.TabIndex = 19
        SourceFileNameLabel.Text = "Source File Name:"
        '
        'CommonTemplateNameLabel
        '
        CommonTemplateNameLabel.AutoSize = True
        CommonTemplateNameLabel.ForeColor = System.Drawing.Color.Black
        CommonTemplateNameLabel.Location = New System.Drawing.Point(16, 99)
        CommonTemplateNameLabel.Name = "CommonTemplateNameLabel"
        CommonTemplateNameLabel.Size = New System.Drawing.Size(136, 13)
        CommonTemplateNameLabel.TabIndex = 16
        CommonTemplateNameLabel.Text = "* Common Template Name:"
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.ForeColor = System.Drawing.Color.Black
        Label1.Location = New System.Drawing.Point(16, 31)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(130, 13)
        Label1.TabIndex = 25
        Label1.Text = "* Quick Conversion Label:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(16, 322)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(128, 13)
        Label3.TabIndex = 32
        Label3.Text = "Remove Rows From End:"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(16, 385)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(113, 13)
        Label4.TabIndex = 34
        Label4.Text = "Transaction End Row:"
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.Location = New System.Drawing.Point(16, 352)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(101, 13)
        Label5.TabIndex = 38
        Label5.Text = "Eliminate Character:"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(15, 258)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(92, 13)
        Label2.TabIndex = 47
        Label2.Text = "Output File Name:"
        '
        'SaveLocationLabel
        '
        SaveLocationLabel.AutoSize = True
        SaveLocationLabel.Location = New System.Drawing.Point(15, 287)
        SaveLocationLabel.Name = "SaveLocationLabel"
        SaveLocationLabel.Size = New System.Drawing.Size(79, 13)
        SaveLocationLabel.TabIndex = 46
        SaveLocationLabel.Text = "Save Location:"
        '
        'Label13
        '
        Label13.AutoSize = True
        Label13.Location = New System.Drawing.Point(16, 63)
        Label13.Name = "Label13"
        Label13.Size = New System.Drawing.Size(128, 13)
        Label13.TabIndex = 50
        Label13.Text = "Quick Conversion Button:"
        '
        'gbQuickConfigSetting
        '
        Me.gbQuickConfigSetting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbQuickConfigSetting.Controls.Add(Me.Label11)
        Me.gbQuickConfigSetting.Controls.Add(Me.Label6)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtTransactionEndRow)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtRemoveRowsFromEnd)
        Me.gbQuickConfigSetting.Controls.Add(Me.btnDefinitionBrowse)
        Me.gbQuickConfigSetting.Controls.Add(Me.btnCommonTemplate)
        Me.gbQuickConfigSetting.Controls.Add(Me.chkTrimData)
        Me.gbQuickConfigSetting.Controls.Add(Me.chkUseValueDate)
        Me.gbQuickConfigSetting.Controls.Add(Me.gbValueDate)
        Me.gbQuickConfigSetting.Controls.Add(Me.cboQCButton)
        Me.gbQuickConfigSetting.Controls.Add(Label13)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtOutputFileName)
        Me.gbQuickConfigSetting.Controls.Add(Label2)
        Me.gbQuickConfigSetting.Controls.Add(SaveLocationLabel)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtSaveLocation)
        Me.gbQuickConfigSetting.Controls.Add(Me.btnBrowseSaveLocation)
        Me.gbQuickConfigSetting.Controls.Add(Me.GroupBox2)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtEliminateChar)
        Me.gbQuickConfigSetting.Controls.Add(Label5)
        Me.gbQuickConfigSetting.Controls.Add(Me.rbSourceTypeExcel)
        Me.gbQuickConfigSetting.Controls.Add(Me.rbSourceTypeSwift)
        Me.gbQuickConfigSetting.Controls.Add(Me.rbSourceTypeText)
        Me.gbQuickConfigSetting.Controls.Add(Label4)
        Me.gbQuickConfigSetting.Controls.Add(Label3)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtDefinitionFile)
        Me.gbQuickConfigSetting.Controls.Add(Me.Label8)
        Me.gbQuickConfigSetting.Controls.Add(Label1)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtQCLable)
        Me.gbQuickConfigSetting.Controls.Add(Me.cboSourceWorksheet)
        Me.gbQuickConfigSetting.Controls.Add(WorksheetNameLabel)
        Me.gbQuickConfigSetting.Controls.Add(TransactionEndRowLabel)
        Me.gbQuickConfigSetting.Controls.Add(SourceFileNameLabel)
        Me.gbQuickConfigSetting.Controls.Add(Me.SourceFileNameTextBox)
        Me.gbQuickConfigSetting.Controls.Add(Me.txtCommonTemplate)
        Me.gbQuickConfigSetting.Controls.Add(CommonTemplateNameLabel)
        Me.gbQuickConfigSetting.Controls.Add(Me.btnBrowseSourceFile)
        Me.gbQuickConfigSetting.Location = New System.Drawing.Point(13, 14)
        Me.gbQuickConfigSetting.Name = "gbQuickConfigSetting"
        Me.gbQuickConfigSetting.Size = New System.Drawing.Size(861, 533)
        Me.gbQuickConfigSetting.TabIndex = 2
        Me.gbQuickConfigSetting.TabStop = False
        Me.gbQuickConfigSetting.Text = "Quick Conversion Settings"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(15, 334)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(52, 13)
        Me.Label11.TabIndex = 53
        Me.Label11.Text = "(For Text)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(17, 400)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(57, 13)
        Me.Label6.TabIndex = 52
        Me.Label6.Text = "(For Excel)"
        '
        'txtTransactionEndRow
        '
        Me.txtTransactionEndRow.Location = New System.Drawing.Point(159, 377)
        Me.txtTransactionEndRow.MaxLength = 4
        Me.txtTransactionEndRow.Name = "txtTransactionEndRow"
        Me.txtTransactionEndRow.Size = New System.Drawing.Size(103, 21)
        Me.txtTransactionEndRow.TabIndex = 14
        '
        'txtRemoveRowsFromEnd
        '
        Me.txtRemoveRowsFromEnd.Location = New System.Drawing.Point(160, 316)
        Me.txtRemoveRowsFromEnd.MaxLength = 4
        Me.txtRemoveRowsFromEnd.Name = "txtRemoveRowsFromEnd"
        Me.txtRemoveRowsFromEnd.Size = New System.Drawing.Size(102, 21)
        Me.txtRemoveRowsFromEnd.TabIndex = 12
        '
        'btnDefinitionBrowse
        '
        Me.btnDefinitionBrowse.Location = New System.Drawing.Point(731, 120)
        Me.btnDefinitionBrowse.Name = "btnDefinitionBrowse"
        Me.btnDefinitionBrowse.Size = New System.Drawing.Size(83, 27)
        Me.btnDefinitionBrowse.TabIndex = 4
        Me.btnDefinitionBrowse.TabStop = False
        Me.btnDefinitionBrowse.Text = "B&rowse"
        Me.btnDefinitionBrowse.UseVisualStyleBackColor = True
        '
        'btnCommonTemplate
        '
        Me.btnCommonTemplate.Location = New System.Drawing.Point(731, 87)
        Me.btnCommonTemplate.Name = "btnCommonTemplate"
        Me.btnCommonTemplate.Size = New System.Drawing.Size(83, 27)
        Me.btnCommonTemplate.TabIndex = 3
        Me.btnCommonTemplate.TabStop = False
        Me.btnCommonTemplate.Text = "&Browse"
        Me.btnCommonTemplate.UseVisualStyleBackColor = True
        '
        'chkTrimData
        '
        Me.chkTrimData.AutoSize = True
        Me.chkTrimData.Location = New System.Drawing.Point(160, 412)
        Me.chkTrimData.Name = "chkTrimData"
        Me.chkTrimData.Size = New System.Drawing.Size(72, 17)
        Me.chkTrimData.TabIndex = 15
        Me.chkTrimData.Text = "Trim Data"
        Me.chkTrimData.UseVisualStyleBackColor = True
        '
        'chkUseValueDate
        '
        Me.chkUseValueDate.Location = New System.Drawing.Point(23, 467)
        Me.chkUseValueDate.Name = "chkUseValueDate"
        Me.chkUseValueDate.Size = New System.Drawing.Size(112, 26)
        Me.chkUseValueDate.TabIndex = 16
        Me.chkUseValueDate.Text = "Use Value Date"
        '
        'gbValueDate
        '
        Me.gbValueDate.Controls.Add(Me.txtValueDateAdded)
        Me.gbValueDate.Controls.Add(Me.cboValueDatePlusMinus)
        Me.gbValueDate.Location = New System.Drawing.Point(141, 444)
        Me.gbValueDate.Name = "gbValueDate"
        Me.gbValueDate.Size = New System.Drawing.Size(121, 49)
        Me.gbValueDate.TabIndex = 51
        Me.gbValueDate.TabStop = False
        Me.gbValueDate.Text = "Value Date Setting"
        '
        'txtValueDateAdded
        '
        Me.txtValueDateAdded.Location = New System.Drawing.Point(66, 19)
        Me.txtValueDateAdded.MaxLength = 2
        Me.txtValueDateAdded.Name = "txtValueDateAdded"
        Me.txtValueDateAdded.Size = New System.Drawing.Size(37, 21)
        Me.txtValueDateAdded.TabIndex = 54
        '
        'cboValueDatePlusMinus
        '
        Me.cboValueDatePlusMinus.FormattingEnabled = True
        Me.cboValueDatePlusMinus.Items.AddRange(New Object() {"+", "-"})
        Me.cboValueDatePlusMinus.Location = New System.Drawing.Point(17, 19)
        Me.cboValueDatePlusMinus.Name = "cboValueDatePlusMinus"
        Me.cboValueDatePlusMinus.Size = New System.Drawing.Size(43, 21)
        Me.cboValueDatePlusMinus.TabIndex = 17
        '
        'cboQCButton
        '
        Me.cboQCButton.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboQCButton.FormattingEnabled = True
        Me.cboQCButton.Items.AddRange(New Object() {"", "Setup1", "Setup2", "Setup3", "Setup4", "Setup5", "Setup6"})
        Me.cboQCButton.Location = New System.Drawing.Point(158, 58)
        Me.cboQCButton.Name = "cboQCButton"
        Me.cboQCButton.Size = New System.Drawing.Size(104, 21)
        Me.cboQCButton.TabIndex = 2
        '
        'txtOutputFileName
        '
        Me.txtOutputFileName.AllowDrop = True
        Me.txtOutputFileName.BackColor = System.Drawing.Color.White
        Me.txtOutputFileName.Location = New System.Drawing.Point(158, 251)
        Me.txtOutputFileName.MaxLength = 255
        Me.txtOutputFileName.Name = "txtOutputFileName"
        Me.txtOutputFileName.Size = New System.Drawing.Size(568, 20)
        Me.txtOutputFileName.TabIndex = 10
        '
        'txtSaveLocation
        '
        Me.txtSaveLocation.Location = New System.Drawing.Point(158, 284)
        Me.txtSaveLocation.MaxLength = 255
        Me.txtSaveLocation.Name = "txtSaveLocation"
        Me.txtSaveLocation.Size = New System.Drawing.Size(568, 20)
        Me.txtSaveLocation.TabIndex = 44
        '
        'btnBrowseSaveLocation
        '
        Me.btnBrowseSaveLocation.Location = New System.Drawing.Point(731, 278)
        Me.btnBrowseSaveLocation.Name = "btnBrowseSaveLocation"
        Me.btnBrowseSaveLocation.Size = New System.Drawing.Size(83, 27)
        Me.btnBrowseSaveLocation.TabIndex = 11
        Me.btnBrowseSaveLocation.TabStop = False
        Me.btnBrowseSaveLocation.Text = "Bro&wse"
        Me.btnBrowseSaveLocation.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.gbConsolidatePayment)
        Me.GroupBox2.Controls.Add(Me.chkConsolidateAmount)
        Me.GroupBox2.Controls.Add(Me.txtReferenceFields)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.txtAppendData)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.txtGroupByFields)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(277, 306)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(449, 187)
        Me.GroupBox2.TabIndex = 43
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Consolidate Records Setting"
        '
        'gbConsolidatePayment
        '
        Me.gbConsolidatePayment.Controls.Add(Me.rbNegative)
        Me.gbConsolidatePayment.Controls.Add(Me.rbPositive)
        Me.gbConsolidatePayment.Location = New System.Drawing.Point(149, 116)
        Me.gbConsolidatePayment.Name = "gbConsolidatePayment"
        Me.gbConsolidatePayment.Size = New System.Drawing.Size(282, 54)
        Me.gbConsolidatePayment.TabIndex = 9
        Me.gbConsolidatePayment.TabStop = False
        Me.gbConsolidatePayment.Text = "Consolidate Payment"
        '
        'rbNegative
        '
        Me.rbNegative.AutoSize = True
        Me.rbNegative.Location = New System.Drawing.Point(156, 23)
        Me.rbNegative.Name = "rbNegative"
        Me.rbNegative.Size = New System.Drawing.Size(68, 17)
        Me.rbNegative.TabIndex = 24
        Me.rbNegative.TabStop = True
        Me.rbNegative.Text = "Negative"
        Me.rbNegative.UseVisualStyleBackColor = True
        '
        'rbPositive
        '
        Me.rbPositive.AutoSize = True
        Me.rbPositive.Location = New System.Drawing.Point(21, 23)
        Me.rbPositive.Name = "rbPositive"
        Me.rbPositive.Size = New System.Drawing.Size(62, 17)
        Me.rbPositive.TabIndex = 23
        Me.rbPositive.TabStop = True
        Me.rbPositive.Text = "Positive"
        Me.rbPositive.UseVisualStyleBackColor = True
        '
        'chkConsolidateAmount
        '
        Me.chkConsolidateAmount.Location = New System.Drawing.Point(15, 133)
        Me.chkConsolidateAmount.Name = "chkConsolidateAmount"
        Me.chkConsolidateAmount.Size = New System.Drawing.Size(128, 26)
        Me.chkConsolidateAmount.TabIndex = 22
        Me.chkConsolidateAmount.Text = "Consolidate Amount"
        '
        'txtReferenceFields
        '
        Me.txtReferenceFields.Location = New System.Drawing.Point(118, 52)
        Me.txtReferenceFields.MaxLength = 255
        Me.txtReferenceFields.Name = "txtReferenceFields"
        Me.txtReferenceFields.Size = New System.Drawing.Size(313, 20)
        Me.txtReferenceFields.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.txtReferenceFields, "Use Comma (,) as separator for multiple values.")
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 60)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(90, 13)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "Reference Fields:"
        '
        'txtAppendData
        '
        Me.txtAppendData.Location = New System.Drawing.Point(118, 84)
        Me.txtAppendData.MaxLength = 255
        Me.txtAppendData.Name = "txtAppendData"
        Me.txtAppendData.Size = New System.Drawing.Size(313, 20)
        Me.txtAppendData.TabIndex = 21
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 90)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Append Data:"
        '
        'txtGroupByFields
        '
        Me.txtGroupByFields.Location = New System.Drawing.Point(118, 22)
        Me.txtGroupByFields.MaxLength = 255
        Me.txtGroupByFields.Name = "txtGroupByFields"
        Me.txtGroupByFields.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtGroupByFields.Size = New System.Drawing.Size(313, 20)
        Me.txtGroupByFields.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.txtGroupByFields, "Use Comma (,) as separator for multiple values.")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Group By Fields:"
        '
        'txtEliminateChar
        '
        Me.txtEliminateChar.AllowDrop = True
        Me.txtEliminateChar.BackColor = System.Drawing.Color.White
        Me.txtEliminateChar.Location = New System.Drawing.Point(159, 346)
        Me.txtEliminateChar.MaxLength = 1
        Me.txtEliminateChar.Name = "txtEliminateChar"
        Me.txtEliminateChar.Size = New System.Drawing.Size(103, 20)
        Me.txtEliminateChar.TabIndex = 13
        '
        'rbSourceTypeExcel
        '
        Me.rbSourceTypeExcel.AutoSize = True
        Me.rbSourceTypeExcel.Location = New System.Drawing.Point(273, 154)
        Me.rbSourceTypeExcel.Name = "rbSourceTypeExcel"
        Me.rbSourceTypeExcel.Size = New System.Drawing.Size(51, 17)
        Me.rbSourceTypeExcel.TabIndex = 6
        Me.rbSourceTypeExcel.Text = "Excel"
        Me.rbSourceTypeExcel.UseVisualStyleBackColor = True
        '
        'rbSourceTypeSwift
        '
        Me.rbSourceTypeSwift.AutoSize = True
        Me.rbSourceTypeSwift.Location = New System.Drawing.Point(403, 154)
        Me.rbSourceTypeSwift.Name = "rbSourceTypeSwift"
        Me.rbSourceTypeSwift.Size = New System.Drawing.Size(59, 17)
        Me.rbSourceTypeSwift.TabIndex = 7
        Me.rbSourceTypeSwift.Text = "SWIFT"
        Me.rbSourceTypeSwift.UseVisualStyleBackColor = True
        '
        'rbSourceTypeText
        '
        Me.rbSourceTypeText.AutoSize = True
        Me.rbSourceTypeText.Location = New System.Drawing.Point(158, 154)
        Me.rbSourceTypeText.Name = "rbSourceTypeText"
        Me.rbSourceTypeText.Size = New System.Drawing.Size(46, 17)
        Me.rbSourceTypeText.TabIndex = 5
        Me.rbSourceTypeText.Text = "Text"
        Me.rbSourceTypeText.UseVisualStyleBackColor = True
        '
        'txtDefinitionFile
        '
        Me.txtDefinitionFile.BackColor = System.Drawing.SystemColors.Control
        Me.txtDefinitionFile.Location = New System.Drawing.Point(158, 123)
        Me.txtDefinitionFile.MaxLength = 255
        Me.txtDefinitionFile.Name = "txtDefinitionFile"
        Me.txtDefinitionFile.ReadOnly = True
        Me.txtDefinitionFile.Size = New System.Drawing.Size(568, 20)
        Me.txtDefinitionFile.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 126)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 13)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Definition File:"
        '
        'txtQCLable
        '
        Me.txtQCLable.AllowDrop = True
        Me.txtQCLable.BackColor = System.Drawing.Color.White
        Me.txtQCLable.Location = New System.Drawing.Point(158, 28)
        Me.txtQCLable.MaxLength = 255
        Me.txtQCLable.Name = "txtQCLable"
        Me.txtQCLable.Size = New System.Drawing.Size(568, 20)
        Me.txtQCLable.TabIndex = 1
        '
        'cboSourceWorksheet
        '
        Me.cboSourceWorksheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSourceWorksheet.FormattingEnabled = True
        Me.cboSourceWorksheet.Location = New System.Drawing.Point(159, 217)
        Me.cboSourceWorksheet.Name = "cboSourceWorksheet"
        Me.cboSourceWorksheet.Size = New System.Drawing.Size(567, 21)
        Me.cboSourceWorksheet.TabIndex = 9
        '
        'SourceFileNameTextBox
        '
        Me.SourceFileNameTextBox.AllowDrop = True
        Me.SourceFileNameTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.SourceFileNameTextBox.Location = New System.Drawing.Point(159, 186)
        Me.SourceFileNameTextBox.MaxLength = 255
        Me.SourceFileNameTextBox.Name = "SourceFileNameTextBox"
        Me.SourceFileNameTextBox.Size = New System.Drawing.Size(567, 20)
        Me.SourceFileNameTextBox.TabIndex = 2
        '
        'txtCommonTemplate
        '
        Me.txtCommonTemplate.Location = New System.Drawing.Point(158, 92)
        Me.txtCommonTemplate.MaxLength = 255
        Me.txtCommonTemplate.Name = "txtCommonTemplate"
        Me.txtCommonTemplate.ReadOnly = True
        Me.txtCommonTemplate.Size = New System.Drawing.Size(568, 20)
        Me.txtCommonTemplate.TabIndex = 1
        '
        'btnBrowseSourceFile
        '
        Me.btnBrowseSourceFile.Location = New System.Drawing.Point(732, 181)
        Me.btnBrowseSourceFile.Name = "btnBrowseSourceFile"
        Me.btnBrowseSourceFile.Size = New System.Drawing.Size(83, 27)
        Me.btnBrowseSourceFile.TabIndex = 8
        Me.btnBrowseSourceFile.TabStop = False
        Me.btnBrowseSourceFile.Text = "Br&owse"
        Me.btnBrowseSourceFile.UseVisualStyleBackColor = True
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnDelete)
        Me.pnlBottom.Controls.Add(Me.btnModify)
        Me.pnlBottom.Controls.Add(Me.btnSave)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 553)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(877, 49)
        Me.pnlBottom.TabIndex = 9
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(199, 3)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(87, 40)
        Me.btnDelete.TabIndex = 28
        Me.btnDelete.Text = "&Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnModify
        '
        Me.btnModify.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnModify.Enabled = False
        Me.btnModify.Location = New System.Drawing.Point(13, 3)
        Me.btnModify.Name = "btnModify"
        Me.btnModify.Size = New System.Drawing.Size(87, 40)
        Me.btnModify.TabIndex = 25
        Me.btnModify.Text = "&Edit"
        Me.btnModify.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(106, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(87, 40)
        Me.btnSave.TabIndex = 26
        Me.btnSave.Text = "&Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(292, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 40)
        Me.btnCancel.TabIndex = 27
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'QuickConversionListBindingSource
        '
        Me.QuickConversionListBindingSource.DataSource = GetType(ZALVALIX.MAGIC.Common.QuickConversionListCollection)
        '
        'pnlBody
        '
        Me.pnlBody.Controls.Add(Me.gbQuickConfigSetting)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 0)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(877, 553)
        Me.pnlBody.TabIndex = 10
        '
        'ucQuickConversionEditorDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlBottom)
        Me.Name = "ucQuickConversionEditorDetail"
        Me.Size = New System.Drawing.Size(877, 602)
        Me.gbQuickConfigSetting.ResumeLayout(False)
        Me.gbQuickConfigSetting.PerformLayout()
        Me.gbValueDate.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.gbConsolidatePayment.ResumeLayout(False)
        Me.gbConsolidatePayment.PerformLayout()
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickConversionListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickConversionItemBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbQuickConfigSetting As System.Windows.Forms.GroupBox
    Friend WithEvents txtQCLable As System.Windows.Forms.TextBox
    Friend WithEvents cboSourceWorksheet As System.Windows.Forms.ComboBox
    Friend WithEvents SourceFileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents txtCommonTemplate As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseSourceFile As System.Windows.Forms.Button
    Friend WithEvents txtDefinitionFile As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnModify As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rbSourceTypeExcel As System.Windows.Forms.RadioButton
    Friend WithEvents rbSourceTypeSwift As System.Windows.Forms.RadioButton
    Friend WithEvents rbSourceTypeText As System.Windows.Forms.RadioButton
    Friend WithEvents txtEliminateChar As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputFileName As System.Windows.Forms.TextBox
    Friend WithEvents txtSaveLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseSaveLocation As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtGroupByFields As System.Windows.Forms.TextBox
    Friend WithEvents txtReferenceFields As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtAppendData As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cboQCButton As System.Windows.Forms.ComboBox
    Friend WithEvents gbValueDate As System.Windows.Forms.GroupBox
    Friend WithEvents cboValueDatePlusMinus As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents gbConsolidatePayment As System.Windows.Forms.GroupBox
    Friend WithEvents rbNegative As System.Windows.Forms.RadioButton
    Friend WithEvents rbPositive As System.Windows.Forms.RadioButton
    Friend WithEvents chkConsolidateAmount As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseValueDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrimData As System.Windows.Forms.CheckBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents QuickConversionListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents QuickConversionItemBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnCommonTemplate As System.Windows.Forms.Button
    Friend WithEvents btnDefinitionBrowse As System.Windows.Forms.Button
    Friend WithEvents txtTransactionEndRow As ZALVALIX.Magic.UI.NumberBox
    Friend WithEvents txtRemoveRowsFromEnd As ZALVALIX.Magic.UI.NumberBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtValueDateAdded As ZALVALIX.Magic.UI.NumberBox
    Friend WithEvents pnlBody As System.Windows.Forms.Panel

End Class
