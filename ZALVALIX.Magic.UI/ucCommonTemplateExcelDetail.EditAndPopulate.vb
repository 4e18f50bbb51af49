' Loads a saved Excel-based common template into this editor and connects its lists to the form's
' binding sources and combos. EditExisting drives the load: it clears the template collection,
' reads the model from file, binds its lists, fills the editable and bank-field combos, builds a
' one-row sample grid from the source field map, and rebuilds the worksheet list from the sample
' workbook or from the saved sheet name. Every method here works on the shared _dataModel, so
' setDataSourceToBindingSource must run again whenever that model is replaced, or the binding
' sources keep showing the old model's collections. PopulateMapBankField rebuilds the bank field
' map from the chosen master template file and then adds translator settings for fields that have
' defaults.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

    ''' <summary>
    ''' Opens a saved template for editing. An empty path only returns to the view and changes no
    ''' state. A MagicException is logged, and the form keeps whatever state it had reached. Any
    ''' other exception sets the buttons as on success, logs the file name and returns to the view.
    ''' The two early exits in the worksheet step leave the form in edit mode with everything before
    ''' that step already loaded.
    ''' </summary>
    Public Sub EditExisting(ByVal commonTemplateFile As String)
        If commonTemplateFile = String.Empty Then
            ContainerForm.ShowView()
            Exit Sub
        End If

        Me.IsNew = False
        Me.isView = False
        ' Set before the load starts, so it holds the opened path even when loading later fails.
        _originalSourceFileName = commonTemplateFile

        Try
            ' Cleared first so that, after the Add below, the collection holds only the model read
            ' from this file.
            Me._templateObj.Clear()


            ' Clears the previous template's selections, so none of them stays visible while the
            ' new model is bound.
            Me.cboOutputTemplate.SelectedIndex = -1
            Me.cboDateSep.SelectedIndex = -1
            Me.cboDateType.SelectedIndex = -1
            Me.cboDecimalSep.SelectedIndex = -1
            Me.cboThousandSep.SelectedIndex = -1


            ' The fresh instance is only used to call LoadFromFile2. Its return value replaces it
            ' as the model.
            _dataModel = New CommonTemplateExcelDetail
            _dataModel = _dataModel.LoadFromFile2(commonTemplateFile)

            ' The lists show the loaded template's own before it goes in, as after New, so the worksheet
            ' combo already holds the template's worksheet when the binding selects it.
            Me.setDataSourceToBindingSource()
            Me._templateObj.Add(_dataModel)
            _dataModel.Validate()

            ' This also enables RecordTypeIndicatorGroupBox, so EnableDisableRecordIndicator must
            ' run after it to set that box and the header checkbox for the model's format.
            Me.EnableDisableTabFields(True)
            Me.EnableDisableRecordIndicator()

            Me.btnEdit.Enabled = False
            Me.btnSave.Enabled = True
            Me.btnSaveAsDraft.Enabled = True
            Me.btnPreview.Enabled = True
            Me.btnCancel.Enabled = True

            PrepareForLoad()

            _originalMasterTemplate = _dataModel.OutputTemplate

            ' The name and the output template are locked while editing. Only
            ' InitializeForNewTemplate unlocks them, so the master template captured above cannot
            ' change here.
            Me.txtTemplateName.Enabled = False
            Me.chkEnable.Enabled = True
            Me.cboOutputTemplate.Enabled = False
            Me.ErrorProvider1.Clear()

            ' FillEditableTable reads the Current items of bsDetailCollection and
            ' bsOutputTemplate, so both must already point at the loaded template and its master
            ' template.
            Me.FillEditableTable()

            ' Binds again after PrepareForLoad and FillEditableTable, so the grids and field lists
            ' show the model in the state those calls leave it.
            Me.setDataSourceToBindingSource()

            Me.tabDetail.SelectedIndex = 0

            Dim row As DataRow
            Dim number As Integer
            ' Builds one column for each source field, named by SourceFieldName, or "Field" plus
            ' the field's 1-based position when the name is blank. For example, fields "Amount",
            ' "" and "Date" give the columns Amount, Field2 and Date. DataTable rejects a
            ' duplicate column name, such as a blank second field next to a field actually named
            ' Field2, by throwing an exception. That exception is handled by the outer general
            ' catch.
            Me.SampleRowDataTable = New DataTable
            number = 1
            ' Create columns.
            For Each item In Me._dataModel.MapSourceFields
                If HelperModule.IsNothingOrEmptyString(item.SourceFieldName) Then
                    Me.SampleRowDataTable.Columns.Add(String.Concat("Field", number.ToString), GetType(String))
                Else
                    Me.SampleRowDataTable.Columns.Add(item.SourceFieldName)
                End If
                number = number + 1
            Next

            ' Create a DataRow.
            number = 0
            row = Me.SampleRowDataTable.NewRow()
            ' Set values for Row.
            For Each item In Me._dataModel.MapSourceFields
                ' Nothing or empty values are stored as "", so the cell is an empty string rather
                ' than DBNull.
                If HelperModule.IsNothingOrEmptyString(item.SourceFieldValue) Then
                    row(number) = ""
                Else
                    row(number) = item.SourceFieldValue
                End If
                number = number + 1
            Next

            Me.SampleRowDataTable.Rows.Add(row)

            Me.dgvSampleData.DataSource = Me.SampleRowDataTable

            'Check if excel source file exist
            'If file doesnt exist, check whether the saved worksheetname exist
            If File.Exists(_dataModel.SampleSourceFile) Then
                Dim dt As DataTable
                Try
                    dt = ExcelHelperModule.GetWorksheetNames(_dataModel.SampleSourceFile)
                Catch ex As Exception
                    MessageBox.Show(ex.Message.ToString)
                    Exit Sub
                Finally
                End Try
                If dt Is Nothing Then
                    Exit Sub
                End If

                Dim _worksheetCollection As ExcelWorksheetCollection
                _worksheetCollection = _dataModel.Worksheets
                ' Cleared in place. bsWorksheetCollection is bound to this same collection, so
                ' cboWorksheet follows the change without being rebound.
                _worksheetCollection.Clear()


                Dim currentWorksheet As ExcelWorksheet
                Dim dtRow As DataRow
                For Each dtRow In dt.Rows
                    currentWorksheet = New ExcelWorksheet
                    ' Each workbook sheet name is used both as the readable name and as the stored
                    ' name.
                    currentWorksheet.ReadableWorksheetName = dtRow.Item("WorksheetName").ToString
                    currentWorksheet.WorksheetName = dtRow.Item("WorksheetName").ToString
                    _worksheetCollection.Add(currentWorksheet)
                Next
                cboWorksheet.SelectedValue = _dataModel.WorksheetName
            Else
                ' Without the workbook, a saved sheet name is appended to the loaded Worksheets,
                ' which is not cleared, so the combo can still select it. An empty saved name
                ' leaves the list as it was loaded.
                If HelperModule.IsNothingOrEmptyString(_dataModel.WorksheetName) = False Then
                    Dim _worksheetCollection As ExcelWorksheetCollection
                    _worksheetCollection = _dataModel.Worksheets

                    Dim currentWorksheet As ExcelWorksheet
                    currentWorksheet = New ExcelWorksheet
                    currentWorksheet.WorksheetName = _dataModel.WorksheetName
                    currentWorksheet.ReadableWorksheetName = _dataModel.WorksheetName
                    _worksheetCollection.Add(currentWorksheet)
                    cboWorksheet.SelectedValue = _dataModel.WorksheetName
                End If

            End If
        Catch mgEx As MagicException
            Common.ZALVALIXExceptionManager.LogAndShowError(mgEx.Message.ToString, "")
        Catch ex As Exception
            ' Leaves the buttons in their edit state, as on success, before the view is shown
            ' again.
            Me.btnEdit.Enabled = False
            Me.btnSave.Enabled = True
            Me.btnSaveAsDraft.Enabled = True
            Me.btnPreview.Enabled = True
            Me.btnCancel.Enabled = True

            Common.ZALVALIXExceptionManager.LogAndShowError("Error Loading " & commonTemplateFile, ex.Message)
            ContainerForm.ShowView()
            Exit Sub
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The record type indicator and the header-as-field-name option are never enabled together.
    ''' Whichever one applies to the format is enabled, and the other is disabled.
    ''' </summary>
    Private Sub EnableDisableRecordIndicator()
        If Me.IsFileFormatUsingRecordTypes Then
            Me.RecordTypeIndicatorGroupBox.Enabled = True
            Me.chkHeaderAsFieldName.Enabled = False
        Else
            Me.RecordTypeIndicatorGroupBox.Enabled = False
            Me.chkHeaderAsFieldName.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Turns every editing area on or off as a group, including RecordTypeIndicatorGroupBox.
    ''' Callers that need format-specific state set it after this call.
    ''' </summary>
    Private Sub EnableDisableTabFields(ByVal isEnabled As Boolean)
        Me.pnlTop.Enabled = isEnabled
        Me.txtSource.Enabled = isEnabled
        Me.btnBrowse.Enabled = isEnabled

        Me.ExcelSettingGroupBox.Enabled = isEnabled
        Me.FieldSettingGroupBox.Enabled = isEnabled

        Me.pnlSetupBottom.Enabled = isEnabled
        Me.dgvSource.Enabled = isEnabled
        Me.dgvBank.Enabled = isEnabled
        Me.btnClear.Enabled = isEnabled
        Me.btnClearAll.Enabled = isEnabled

        Me.TranslationGroupBox.Enabled = isEnabled
        Me.EditableGroupBox.Enabled = isEnabled
        Me.LookupGroupBox.Enabled = isEnabled
        Me.CalculationGroupBox.Enabled = isEnabled
        Me.StringManipulationGroupBox.Enabled = isEnabled

        Me.RecordTypeIndicatorGroupBox.Enabled = isEnabled

    End Sub
    ''' <summary>
    ''' Fills two lookup tables for the grid combos. dtEditableList lists the editable fields of the
    ''' master template's output format. dtPaymentBankFields lists a slice of the bank fields, but
    ''' only for the iFTS2 multi-line and OMAKASE formats. Both tables are created once and then
    ''' emptied on each call, so the bindings made to them stay on the same objects.
    ''' </summary>
    Private Sub FillEditableTable()
        Dim x As Integer = 0
        Dim CommonTemplate As CommonTemplateExcelDetail
        Dim mstr As MasterTemplateList
        Dim temp As String()


        CommonTemplate = CType(Me.bsDetailCollection.Current, CommonTemplateExcelDetail)
        mstr = CType(Me.bsOutputTemplate.Current, MasterTemplateList)

        If Me.dtEditableList Is Nothing Then
            Me.dtEditableList = New DataTable
            Me.dtEditableList.Columns.Add("Field1", GetType(String))

        End If

        Me.dtEditableList.Rows.Clear()

        If Me.dtPaymentBankFields Is Nothing Then
            Me.dtPaymentBankFields = New DataTable
            Me.dtPaymentBankFields.Columns.Add("BankField", GetType(String))
        End If
        Me.dtPaymentBankFields.Rows.Clear()

        ' If there is no current detail or no master template, both tables stay empty. The
        ' editable combo is still rebound below.
        If Not CommonTemplate Is Nothing AndAlso Not mstr Is Nothing Then
            temp = BaseFileFormat.GetEditableFields(mstr.OutputFormat)

            For Each item As String In temp
                Me.dtEditableList.Rows.Add(New Object() {item})
            Next

            ' For these two formats, the lookup and calculation combos use the filtered table.
            ' Every other format binds them to the model's full MapBankFields.
            If mstr.OutputFormat = iFTS2MultiLineFormat.OutputFormatString OrElse mstr.OutputFormat = OMAKASEFormat.OutputFormatString Then
                If mstr.OutputFormat = iFTS2MultiLineFormat.OutputFormatString Then

                    ' Needs more than 14 bank fields. It then takes entries 1 through 13, which is
                    ' 13 fields, and skips entry 0. With 14 fields or fewer, the table stays
                    ' empty.
                    If CommonTemplate.MapBankFields.Count > 14 Then
                        For x = 1 To 13
                            Me.dtPaymentBankFields.Rows.Add(New Object() {CommonTemplate.MapBankFields(x).BankField})
                        Next
                    End If
                ElseIf mstr.OutputFormat = OMAKASEFormat.OutputFormatString Then
                    'Use the filtered fields at Lookup, Calculation Tab
                    If CommonTemplate.MapBankFields.Count > 34 Then
                        ' Only master lists with more than 34 bank fields are used, and entries 13
                        ' through 42 are taken (at most 30 fields), stopping at the list end.
                        ' Shorter lists leave the combos empty.
                        For x = 13 To Math.Min(42, CommonTemplate.MapBankFields.Count - 1)
                            ' With 40 bank fields, x runs from 13 to 39 and adds 27 rows. With 60
                            ' bank fields, the loop stops at 42.
                            Me.dtPaymentBankFields.Rows.Add(New Object() {CommonTemplate.MapBankFields(x).BankField})
                        Next
                    End If
                End If
                ' Lookup and calculation share one DataTable, so both combos offer the same
                ' fields. Each has its own binding source, so each keeps its own position.
                Me.bsLookupBankField.DataSource = dtPaymentBankFields
                Me.dgvLookupBankFieldNameCombo.DisplayMember = "BankField"
                Me.dgvLookupBankFieldNameCombo.ValueMember = "BankField"
                Me.dgvLookupBankFieldNameCombo.DataSource = Me.bsLookupBankField

                Me.bsCalcBankField.DataSource = dtPaymentBankFields
                Me.dgvCalcBankFieldNameCombo.DisplayMember = "BankField"
                Me.dgvCalcBankFieldNameCombo.ValueMember = "BankField"
                Me.dgvCalcBankFieldNameCombo.DataSource = Me.bsCalcBankField
            Else
                ' Here the combos list every bank field from the model. DataPropertyName ties each
                ' cell's value to the row's BankFieldName.
                Me.bsLookupBankField.DataSource = CommonTemplate.MapBankFields
                Me.dgvLookupBankFieldNameCombo.DisplayMember = "BankField"
                Me.dgvLookupBankFieldNameCombo.ValueMember = "BankField"
                Me.dgvLookupBankFieldNameCombo.DataPropertyName = "BankFieldName"
                Me.dgvLookupBankFieldNameCombo.DataSource = Me.bsLookupBankField

                Me.bsCalcBankField.DataSource = CommonTemplate.MapBankFields
                Me.dgvCalcBankFieldNameCombo.DisplayMember = "BankField"
                Me.dgvCalcBankFieldNameCombo.ValueMember = "BankField"
                Me.dgvCalcBankFieldNameCombo.DataPropertyName = "BankFieldName"
                Me.dgvCalcBankFieldNameCombo.DataSource = Me.bsCalcBankField

            End If

        End If

        ' Rebound in every case, so the editable combo always shows the rows just rebuilt, even
        ' when that is none.
        Me.bsEditableBankField.DataSource = dtEditableList
        Me.dgvEditableBankFieldNameCombo.DisplayMember = "Field1"
        Me.dgvEditableBankFieldNameCombo.ValueMember = "Field1"
        Me.dgvEditableBankFieldNameCombo.DataSource = Me.bsEditableBankField

    End Sub
    ''' <summary>
    ''' Prepares the form for a template that has not been saved yet. It sets default radio choices,
    ''' marks the model enabled, clears selections and the sample grid, and unlocks every field,
    ''' including the name and the output template. _dataModel must already exist, and
    ''' dtEditableList must already have been created by FillEditableTable. If either is Nothing,
    ''' the exception skips the remaining steps and the catch reports it.
    ''' </summary>
    Private Sub InitializeForNewTemplate()

        Try
            'update default values
            Me.rdoDollars.Checked = True
            Me.rdoFilterAND.Checked = True
            Me.rdoAdviceForEveryRow.Checked = True
            Me.chkEnable.Checked = True
            _dataModel.IsEnabled = True

            Me.cboOutputTemplate.SelectedIndex = -1
            Me.cboDateSep.SelectedIndex = -1
            Me.cboDateType.SelectedIndex = -1
            Me.cboDecimalSep.SelectedIndex = -1
            Me.cboThousandSep.SelectedIndex = -1
            Me.dgvSampleData.DataSource = Nothing

            'enable ctrls
            Me.EnableDisableTabFields(True)

            ' Unlike EditExisting, both the record type box and the header checkbox are enabled,
            ' because no output template is selected at this point.
            Me.RecordTypeIndicatorGroupBox.Enabled = True
            Me.chkHeaderAsFieldName.Enabled = True
            Me.btnEdit.Enabled = False
            Me.btnSave.Enabled = True
            Me.btnSaveAsDraft.Enabled = True
            Me.btnPreview.Enabled = True
            Me.btnCancel.Enabled = True
            Me.txtTemplateName.Enabled = True
            Me.chkEnable.Enabled = True
            Me.cboOutputTemplate.Enabled = True
            Me.ErrorProvider1.Clear()

            ' Blanked so that no path or master template from a previously edited template carries
            ' over.
            _originalSourceFileName = ""
            _originalMasterTemplate = ""

            Me.setDataSourceToBindingSource()

            Me.dtEditableList.Rows.Clear()

        Catch ex As Exception
            Common.ZALVALIXExceptionManager.LogAndShowError("Error in creating new Common Template : ", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds MapBankFields from the master template file named by cboOutputTemplate's text. The
    ''' current MasterTemplateList item is used only to choose between the fixed and non-fixed
    ''' readers. Each detail row becomes one MapBankField, with missing values replaced by defaults.
    ''' The method then adds a TranslatorSetting for every field that has a default value, and
    ''' finally calls SetDefaultTranslation. Any exception is shown as a warning, and the steps
    ''' after it are skipped.
    ''' </summary>
    Private Sub PopulateMapBankField()

        Dim mstr As MasterTemplateList

        Dim tempFixed As MasterTemplateFixed
        Dim templateFixedDetail As MasterTemplateFixedDetail

        Dim tempNonFixed As MasterTemplateNonFixed
        Dim templateNonFixedDetail As MasterTemplateNonFixedDetail

        Dim mapBankField As MapBankField
        Dim _sharedFx As MasterTemplateSharedFunction


        Try
            If Not bsOutputTemplate.Current Is Nothing Then

                mstr = CType(Me.bsOutputTemplate.Current, MasterTemplateList)


                _sharedFx = New MasterTemplateSharedFunction
                If mstr.IsFixed Then
                    tempFixed = New MasterTemplateFixed
                    ' The path is the view folder combined with the combo text, with the extension
                    ' appended as is and no separator added. For example, folder F, name N and
                    ' extension E give F\N followed directly by E.
                    tempFixed = tempFixed.LoadFromFile2(String.Format("{0}{1}", System.IO.Path.Combine(_sharedFx.MasterTemplateViewFolder, Me.cboOutputTemplate.Text), _sharedFx.MasterTemplateFileExtension))
                    Me._dataModel.MapBankFields.Clear()

                    For Each templateFixedDetail In tempFixed.MasterTemplateFixedDetailCollection

                        mapBankField = New MapBankField
                        mapBankField.Position = templateFixedDetail.Position
                        mapBankField.BankField = templateFixedDetail.FieldName


                        ' Missing values get defaults: Mandatory becomes False, Detail "No", text
                        ' fields "", and DataLength 0. IncludeDecimal becomes a single space, not
                        ' an empty string.
                        If IsNothing(templateFixedDetail.Mandatory) Then
                            mapBankField.Mandatory = False
                        Else
                            mapBankField.Mandatory = templateFixedDetail.Mandatory
                        End If

                        ' In the fixed layout, Header and Trailer are copied without a Nothing
                        ' check. The non-fixed branch defaults both to False.
                        mapBankField.Header = templateFixedDetail.Header
                        If templateFixedDetail.Detail Is Nothing Then
                            mapBankField.Detail = "No"
                        Else
                            mapBankField.Detail = templateFixedDetail.Detail
                        End If
                        mapBankField.Trailer = templateFixedDetail.Trailer
                        If templateFixedDetail.MapSeparator Is Nothing Then
                            mapBankField.MapSeparator = ""
                        Else
                            mapBankField.MapSeparator = templateFixedDetail.MapSeparator
                        End If

                        If templateFixedDetail.DataSample Is Nothing Then
                            mapBankField.BankSampleValue = ""
                        Else
                            mapBankField.BankSampleValue = templateFixedDetail.DataSample
                        End If

                        If templateFixedDetail.DataType Is Nothing Then
                            mapBankField.DataType = ""
                        Else
                            mapBankField.DataType = templateFixedDetail.DataType
                        End If

                        If templateFixedDetail.DateFormat Is Nothing Then
                            mapBankField.DateFormat = ""
                        Else
                            mapBankField.DateFormat = templateFixedDetail.DateFormat
                        End If

                        If templateFixedDetail.DataLength.HasValue Then
                            mapBankField.DataLength = templateFixedDetail.DataLength
                        Else
                            mapBankField.DataLength = 0
                        End If

                        If templateFixedDetail.DefaultValue Is Nothing Then
                            mapBankField.DefaultValue = ""
                        Else
                            mapBankField.DefaultValue = templateFixedDetail.DefaultValue
                        End If

                        ' Only the fixed layout copies IncludeDecimal and DecimalSeparator. Fields
                        ' read from a non-fixed template keep whatever MapBankField starts with.
                        If templateFixedDetail.IncludeDecimal Is Nothing Then
                            mapBankField.IncludeDecimal = " "
                        Else
                            mapBankField.IncludeDecimal = templateFixedDetail.IncludeDecimal
                        End If

                        If templateFixedDetail.DecimalSeparator Is Nothing Then
                            mapBankField.DecimalSeparator = ""
                        Else
                            mapBankField.DecimalSeparator = templateFixedDetail.DecimalSeparator
                        End If

                        Me._dataModel.MapBankFields.Add(mapBankField)
                    Next

                Else
                    tempNonFixed = New MasterTemplateNonFixed
                    tempNonFixed = tempNonFixed.LoadFromFile2(String.Format("{0}{1}", System.IO.Path.Combine(_sharedFx.MasterTemplateViewFolder, Me.cboOutputTemplate.Text), _sharedFx.MasterTemplateFileExtension))


                    ' When no model is loaded, the master template that was just read is not
                    ' mapped at all.
                    If Not _dataModel Is Nothing Then
                        Me._dataModel.MapBankFields.Clear()
                        For Each templateNonFixedDetail In tempNonFixed.MasterTemplateNonFixedDetailCollection
                            mapBankField = New MapBankField
                            mapBankField.Position = templateNonFixedDetail.Position
                            mapBankField.BankField = templateNonFixedDetail.FieldName

                            If IsNothing(templateNonFixedDetail.Mandatory) Then
                                mapBankField.Mandatory = False
                            Else
                                mapBankField.Mandatory = templateNonFixedDetail.Mandatory
                            End If

                            If IsNothing(templateNonFixedDetail.Header) Then
                                mapBankField.Header = False
                            Else
                                mapBankField.Header = templateNonFixedDetail.Header
                            End If

                            If templateNonFixedDetail.Detail Is Nothing Then
                                mapBankField.Detail = "No"
                            Else
                                mapBankField.Detail = templateNonFixedDetail.Detail
                            End If

                            If IsNothing(templateNonFixedDetail.Trailer) Then
                                mapBankField.Trailer = False
                            Else
                                mapBankField.Trailer = templateNonFixedDetail.Trailer
                            End If

                            If templateNonFixedDetail.MapSeparator Is Nothing Then
                                mapBankField.MapSeparator = ""
                            Else
                                mapBankField.MapSeparator = templateNonFixedDetail.MapSeparator
                            End If

                            'BANK SAMPLE VALUE
                            If templateNonFixedDetail.DataSample Is Nothing Then
                                mapBankField.BankSampleValue = ""
                            Else
                                mapBankField.BankSampleValue = templateNonFixedDetail.DataSample
                            End If

                            If templateNonFixedDetail.DataType Is Nothing Then
                                mapBankField.DataType = ""
                            Else
                                mapBankField.DataType = templateNonFixedDetail.DataType
                            End If

                            If templateNonFixedDetail.DateFormat Is Nothing Then
                                mapBankField.DateFormat = ""
                            Else
                                mapBankField.DateFormat = templateNonFixedDetail.DateFormat
                            End If

                            If templateNonFixedDetail.DataLength.HasValue Then
                                mapBankField.DataLength = templateNonFixedDetail.DataLength
                            Else
                                mapBankField.DataLength = 0
                            End If

                            If templateNonFixedDetail.DefaultValue Is Nothing Then
                                mapBankField.DefaultValue = ""
                            Else
                                mapBankField.DefaultValue = templateNonFixedDetail.DefaultValue
                            End If

                            Me._dataModel.MapBankFields.Add(mapBankField)
                            ' Refreshes the translator grid once for each bank field that is
                            ' added.
                            Me.bsTranslatorCollection.ResetBindings(False)
                        Next

                    End If
                End If

            End If

            ' Change events are paused while settings are added, so the translator grid refreshes
            ' only once at the end instead of once per field. Its new row is off meanwhile: Mono's
            ' grid would make it current before it reads the added settings.
            dgvTranslator.AllowUserToAddRows = False
            bsTranslatorCollection.RaiseListChangedEvents = False
            'create translator settings for map bank fields with default value
            For Each mapBankField In _dataModel.MapBankFields
                ' Fields whose DefaultValue is Nothing or empty are skipped. Every other field
                ' gets a setting with only BankFieldName filled in. Existing TranslatorSettings
                ' are not cleared first, so running this again adds another setting for each
                ' defaulted field.
                If (IsNothing(mapBankField.DefaultValue)) Or (mapBankField.DefaultValue = String.Empty) Then
                Else
                    Dim trSetting As New TranslatorSetting
                    trSetting.BankFieldName = mapBankField.BankField
                    Me._dataModel.TranslatorSettings.Add(trSetting)

                End If
            Next
            ' Events are turned back on first, so the single reset that follows is raised to the
            ' grid. New rows come back only after the reset.
            bsTranslatorCollection.RaiseListChangedEvents = True
            bsTranslatorCollection.ResetBindings(False)
            dgvTranslator.AllowUserToAddRows = True

            _dataModel.SetDefaultTranslation()
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the choice lists from CommonTemplateModule and binds them to their combos. EditOnEnter
    ''' makes each settings grid start editing as soon as a cell gets focus, so a combo cell opens
    ''' without a separate click to begin the edit. Failures are logged and shown, and the steps
    ''' after the failing one are skipped.
    ''' </summary>
    Private Sub PopulateItemList()
        Try
            Me.bsOutputTemplate.DataSource = CommonTemplateModule.AllMasterTemplates

            Me.cboDateSep.DataSource = CommonTemplateModule.DateSeparator
            Me.cboDateType.DataSource = CommonTemplateModule.DateType
            Me.cboDecimalSep.DataSource = CommonTemplateModule.DecimalSeparator
            Me.cboThousandSep.DataSource = CommonTemplateModule.ThousandSeparator

            Me.dgvFilterFilterOperatorCombo.DataSource = CommonTemplateModule.FilterOperator
            Me.dgvLookupTableNameCombo.DataSource = CommonTemplateModule.LookupTables
            Me.dgvCalOperator1Combo.DataSource = CommonTemplateModule.Operators1
            Me.dgvCalcOperator2Combo.DataSource = CommonTemplateModule.Operators2
            Me.dgvStrManipFunctionNameCombo.DataSource = CommonTemplateModule.StringFunctions
            Me.dgvFilterCellFilterTypeComboBox.DataSource = CommonTemplateModule.FilterDataType

            Me.dgvFilter.EditMode = DataGridViewEditMode.EditOnEnter
            Me.dgvTranslator.EditMode = DataGridViewEditMode.EditOnEnter
            Me.dgvLookup.EditMode = DataGridViewEditMode.EditOnEnter
            Me.dgvEditable.EditMode = DataGridViewEditMode.EditOnEnter
            Me.dgvCalc.EditMode = DataGridViewEditMode.EditOnEnter
            Me.dgvStrManip.EditMode = DataGridViewEditMode.EditOnEnter

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error on loading : ", ex.Message.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Builds one table with a blank first row followed by each source field name. For example,
    ''' fields A and B give the rows "", A and B. The blank row lets a reference choose no field.
    ''' The three combos share the table, but each has its own binding source, so each keeps its own
    ''' selection.
    ''' </summary>
    Private Sub PopulateReferenceFieldCollection(ByVal mapSourceField As MapSourceFieldCollection)
        Dim defaultList As New DataTable
        With defaultList
            .Columns.Add("SourceFieldName")
            .Rows.Add(New Object() {""})

            For Each item As MapSourceField In mapSourceField
                .Rows.Add(New Object() {item.SourceFieldName})
            Next
        End With
        Me.bsRefField1Collection.DataSource = defaultList
        Me.bsRefField2Collection.DataSource = defaultList
        Me.bsRefField3Collection.DataSource = defaultList


        With Me.cboRef1
            .DataSource = Me.bsRefField1Collection
            .DisplayMember = defaultList.Columns(0).ColumnName
            .ValueMember = defaultList.Columns(0).ColumnName
        End With

        With Me.cboRef2
            .DataSource = Me.bsRefField2Collection
            .DisplayMember = defaultList.Columns(0).ColumnName
            .ValueMember = defaultList.Columns(0).ColumnName
        End With

        With Me.cboRef3
            .DataSource = Me.bsRefField3Collection
            .DisplayMember = defaultList.Columns(0).ColumnName
            .ValueMember = defaultList.Columns(0).ColumnName
        End With

        'Load list
        If Not Me._dataModel Is Nothing Then
            ' A reference that is Nothing or empty selects the blank first row.
            Me.cboRef1.SelectedValue = IIf(IsNothingOrEmptyString(Me._dataModel.ReferenceField1), "", Me._dataModel.ReferenceField1)
            Me.cboRef2.SelectedValue = IIf(IsNothingOrEmptyString(Me._dataModel.ReferenceField2), "", Me._dataModel.ReferenceField2)
            Me.cboRef3.SelectedValue = IIf(IsNothingOrEmptyString(Me._dataModel.ReferenceField3), "", Me._dataModel.ReferenceField3)

        End If

    End Sub
    ''' <summary>The grids of the template's settings, whose new rows take items.</summary>
    Private ReadOnly Property SettingGrids() As DataGridView()
        Get
            ' Returns a new array on each call, with the six setting grids always in the same
            ' order.
            Return New DataGridView() {dgvFilter, dgvEditable, dgvTranslator, dgvLookup, dgvCalc, dgvStrManip}
        End Get
    End Property

    ''' <summary>
    ''' Passes each change of the detail list, together with the setting grids, to
    ''' ResetSettingGrids.
    ''' </summary>
    Private Sub bsDetailCollection_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bsDetailCollection.ListChanged
        ResetSettingGrids(e, bsDetailCollection, SettingGrids)
    End Sub
    ''' <summary>
    ''' Points the map, translation, worksheet, setting, filter, lookup and calculation lists at the
    ''' model. It does nothing when no model is loaded.
    ''' </summary>
    Private Sub setDataSourceToBindingSource()


        If Me._dataModel Is Nothing Then Exit Sub

        ' The grids and the worksheet list show the current model's own lists. The grids' new rows
        ' are off meanwhile: Mono's grid would make them current while the old list goes.
        AllowNewRows(False, SettingGrids)
        ' Each grid source is given the model's own collection, so edits in the grids change the
        ' model directly.
        Me.bsMapSourceCollection.DataSource = _dataModel.MapSourceFields
        Me.bsMapBankCollection.DataSource = _dataModel.MapBankFields
        Me.bsTranslatorCollection.DataSource = _dataModel.TranslatorSettings
        Me.bsTranslateBankField.DataSource = _dataModel.MapBankFields
        Me.bsWorksheetCollection.DataSource = _dataModel.Worksheets
        Me.bsRowFilterCollection.DataSource = _dataModel.Filters
        Me.bsEditableCollection.DataSource = _dataModel.EditableSettings
        Me.bsLookupCollection.DataSource = _dataModel.LookupSettings
        Me.bsCalcCollection.DataSource = _dataModel.CalculatedFields
        Me.bsStrManipCollection.DataSource = _dataModel.StringManipulations
        Me.bsStrManipBankField.DataSource = _dataModel.MapBankFields
        AllowNewRows(True, SettingGrids)

        ' For record-type formats, the field lists get a separate collection holding copies of
        ' only the fields whose names start with "P-Field". For example, P-Field1, H-Field1 and
        ' P-Field2 give P-Field1 and P-Field2. These copies are detached from the model, so later
        ' changes to its source fields appear only after this method runs again.
        Dim mapSourceField As New MapSourceFieldCollection
        Dim mapBankField As New MapBankFieldCollection

        If Me.IsFileFormatUsingRecordTypes Then
            For Each item As MapSourceField In _dataModel.MapSourceFields
                Dim newField As New MapSourceField
                newField.SourceFieldName = item.SourceFieldName
                newField.SourceFieldValue = item.SourceFieldValue
                If item.SourceFieldName.StartsWith("P-Field") Then mapSourceField.Add(newField)
            Next

            ' The five binding sources share one filtered collection object, and each keeps its
            ' own current position.
            Me.bsFilterFieldCollection.DataSource = mapSourceField

            Me.bsLookupSourceField.DataSource = mapSourceField
            Me.bsCalOperand1SourceField.DataSource = mapSourceField
            Me.bsCalcOperand2SourceField.DataSource = mapSourceField
            Me.bsCalcOperand3SourceField.DataSource = mapSourceField

            Me.PopulateReferenceFieldCollection(mapSourceField)

        Else

            ' Without record types, the lists are the live MapSourceFields of the current detail,
            ' so they follow the model as it changes.
            Me.bsFilterFieldCollection.DataSource = Me._dataModel.MapSourceFields
            Me.bsLookupSourceField.DataSource = Me._dataModel.MapSourceFields
            Me.bsCalOperand1SourceField.DataSource = Me._dataModel.MapSourceFields
            Me.bsCalcOperand2SourceField.DataSource = Me._dataModel.MapSourceFields
            Me.bsCalcOperand3SourceField.DataSource = Me._dataModel.MapSourceFields

            ' The reference combos list every source field name, after their leading blank row.
            Me.PopulateReferenceFieldCollection(Me._dataModel.MapSourceFields)

        End If

    End Sub

End Class
