Imports System.IO
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports System.Resources
Imports System.Text
Imports System.Data.SqlServerCe
Imports ZALVALIX.Magic.UnstructuredFileConverter
Imports System.Xml.XPath

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

#Region " Private Properties "

#End Region

#Region "Add New"

    Public Sub AddNew()
        _templateObj.Clear()
        _dataModel = New CommonTemplateExcelDetail
        ' Mono's grids add a row when their new-row placeholder becomes current while the
        ' template list changes, so the placeholders are off while the new template goes in.
        AllowNewRows(False, SettingGrids)
        _templateObj.Add(_dataModel)
        AllowNewRows(True, SettingGrids)
        ' FillEditableTable must run after the new model is added to _templateObj and before
        ' InitializeForNewTemplate.
        FillEditableTable()

        InitializeForNewTemplate()
        Me.IsNew = True
        Me.isView = False
    End Sub

#End Region

#Region "Methods to implement specific to this user control"
    ''' <summary>
    ''' Empties the eight collections in place. The same _dataModel instance stays bound.
    ''' </summary>
    Private Sub ClearCollection()

        Me._dataModel.Filters.Clear()
        Me._dataModel.MapSourceFields.Clear()
        Me._dataModel.MapBankFields.Clear()
        Me._dataModel.TranslatorSettings.Clear()
        Me._dataModel.EditableSettings.Clear()
        Me._dataModel.LookupSettings.Clear()
        Me._dataModel.CalculatedFields.Clear()
        Me._dataModel.StringManipulations.Clear()

    End Sub
    ''' <summary>
    ''' Refresh source panel when source sheet is change
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoFileChange()
        Dim isUseRecordTypes As Boolean = False
        Try
            Dim bFileChange As Boolean = False
            isUseRecordTypes = IsFileFormatUsingRecordTypes()
            ' Both validations run before FillEditableTable and the sample load. When the user
            ' declines, nothing on the screen or in the model has changed yet.
            If (Not ValidateBeforeRetrieveWorksheetData()) Then Exit Sub 'Exit if the user decide to stay on the current template selection
            If isUseRecordTypes Then
                'do specific validation for record types

                If Not ValidateRecordTypes() Then Exit Sub 'Exit if the user decide not to proceed
            End If
            FillEditableTable()

            'get content of the sheet and stored it in the data grid
            If isUseRecordTypes Then
                ' Record-type formats build their sample from a transaction set instead of a flat
                ' sample grid.
                SampleRowDataTable = _dataModel.PopulateSampleTransactionSet
            Else
                SampleRowDataTable = _dataModel.PopulateSampleDataGrid(Me.IsNew, True, True)
            End If

            'to resolve issue where mapping tab can save data eventhough no sample data loaded
            If SampleRowDataTable.Rows.Count = 0 Then
                Exit Sub
            Else
                'Now refresh the screen with the contents of the MapSourceFields column
                If _dataModel.MapSourceFields.Count = 0 Then
                    'user is doing this for the very first time on a new template definition OR has just changed screen - all is OK
                    Me.RefreshSource()
                    Me.PopulateMapBankField()
                Else
                    ' When the sample file change is refused, the original template is reloaded
                    ' from _originalSourceFileName. For a new template with no original file,
                    ' nothing is reloaded.
                    If Me.AllowSampleFileChange Then
                        Me.RefreshSource()
                        If (_dataModel.MapBankFields.Count = 0) Then
                            PopulateMapBankField()
                        Else
                            ' Existing mappings are kept. Only their displayed values are
                            ' refreshed, by name, from the new sample.
                            For Each b As MapBankField In _dataModel.MapBankFields
                                If b.MappedSourceFields.Count > 0 Then
                                    For Each m As MapSourceField In b.MappedSourceFields
                                        ' Blank mapped rows have no name to look up, so their
                                        ' value is left as it is.
                                        If IsNothingOrEmptyString(m.SourceFieldName) Then
                                            'this is a blank row
                                        Else
                                            m.SourceFieldValue = GetMappedSourceFieldValue(m.SourceFieldName)
                                        End If
                                    Next
                                End If
                            Next
                        End If

                    Else
                        'User decided not to change sample file, reload the original file selection
                        If Me.IsNew Then
                            If Not IsNothingOrEmptyString(Me._originalSourceFileName) Then
                                Me.DuplicateExisting(Me._originalSourceFileName)
                            End If
                        Else
                            Me.EditExisting(Me._originalSourceFileName)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            'this event has been caused by user 
            'such event should not cause the program to crash, but to allow
            'user to continue use the application.
            'When exception happen, do NOT update the variable, let them
            'retains it's current values
            ZALVALIXExceptionManager.LogAndShowError("Error : ", ex.Message.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Map the field on screen
    ''' </summary>
    ''' <param name="_rowIndexSourceFieldsDataGrid">Index of the source fields list data grid 
    ''' to be used as source of the mapping</param>
    ''' <param name="_rowIndexBankFieldsDataGrid">Index of the target fields list data grid 
    ''' to be used as target of the mapping</param>
    ''' <remarks></remarks>
    Private Sub DoMapping(ByVal _rowIndexSourceFieldsDataGrid As Integer, _
                          ByVal _rowIndexBankFieldsDataGrid As Integer)

        ' Row index -1 means no row is selected in that grid, so there is nothing to map.
        If _rowIndexBankFieldsDataGrid = -1 Or _rowIndexSourceFieldsDataGrid = -1 Then
            'no row is selected in any of the grid, that is why we exit the program here
            Exit Sub
        End If
        Try

            'MapSourceField represent the selection from list of source fields on screen which column to use for mapping
            Dim sourceField As MapSourceField
            'Map bank field represent the selection from list of bank field in the specification, which field to map to
            Dim bankField As MapBankField

            'Newly added MapSourceField object will be used as the new item in the 
            'MappedSourceFields collection on BankField object that has been selected
            Dim newMapSourceField As MapSourceField


            If Me._dataModel.MapBankFields IsNot Nothing Then
                'get the bank field name and standard value from spec row
                bankField = _dataModel.MapBankFields(_rowIndexBankFieldsDataGrid)
                If Me._dataModel.MapSourceFields IsNot Nothing Then
                    'get the source field name and value from sample data row
                    sourceField = _dataModel.MapSourceFields(_rowIndexSourceFieldsDataGrid)

                    'create a new instance of the MapSourceField
                    newMapSourceField = New MapSourceField
                    newMapSourceField.SourceFieldName = sourceField.SourceFieldName
                    newMapSourceField.SourceFieldValue = sourceField.SourceFieldValue

                    'item to be added already exists, ignore it
                    If bankField.MappedSourceFields.IsFound(sourceField) Then
                        MessageBox.Show(MsgReader.GetString("E02000340"), "Generate Common Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                    'item is not duplicated, check for other error condition 
                    'a) Cross Mapping for NONE repeating group is not allowed (the same source field CAN BE map to two destination field only IF the source field is a REPEATING GROUP)
                    If Not VerifyCrossMapping(newMapSourceField.SourceFieldName, bankField) Then
                        'item can not be added, exit method

                        'get the current output template format being used
                        If Me.getOutputFileFormat() = FileFormat.OMAKASEFormat.OutputFormatString Then
                            'The Source field is mapped to another destination field that is not in the same Repeating Group/Groups as the one you just selected. This kind of mapping is NOT ALLOWED.
                            MessageBox.Show(MsgReader.GetString("E02010121"), msgCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ElseIf Me.getOutputFileFormat = FileFormat.iFTS2MultiLineFormat.OutputFormatString Then
                            MessageBox.Show(MsgReader.GetString("E02010120"), msgCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If

                        Exit Sub
                    End If


                    'check for other error condition 
                    'b) Source field and bank field's data type is ok (matched existing), otherwise 
                    '   target field will be set to NUll 
                    If Not ValidateTypeOfMappedFields(bankField, newMapSourceField) Then
                        Exit Sub
                    End If

                    'add the source column to the list of mapped column for that Bank Field that has been selected
                    'use the newMapsourceField object
                    bankField.MappedSourceFields.Add(newMapSourceField)

                    'Notify that the bank field has change so that refresh grid control 
                    'so that the value will show the new mapped value
                    bankField.MappingChanged()
                    'force to refresh from screen
                    dgvBank.Refresh()

                    'if the targetfield has been mapped, make sure that the data in the translator Setting
                    'will be default value from Specification instead of None-Spec
                    For Each o As TranslatorSetting In _dataModel.TranslatorSettings

                        ' Only translator rows for this bank field with both values blank and
                        ' BankValueEmpty off get the default. Rows the user filled in, or marked
                        ' as deliberately empty, are kept as they are.
                        If o.BankFieldName = bankField.BankField _
                            AndAlso IsNothingOrEmptyString(o.BankValue) _
                            AndAlso IsNothingOrEmptyString(o.CustomerValue) _
                            AndAlso o.BankValueEmpty = False Then
                            o.SetDefaultCustomerValue(o.BankFieldName)
                        End If

                    Next


                End If

            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error while Mapping : ", ex.Message)
        End Try

    End Sub
#End Region

    Public Sub DuplicateExisting(ByVal commonTemplateFile As String)
        ' In VB a Nothing string compares equal to String.Empty, so a Nothing file name also
        ' returns to the view.
        If commonTemplateFile = String.Empty Then
            Me.ContainerForm.ShowView()
            Exit Sub
        End If

        ' Marked as new, so saving creates a separate template rather than overwriting the one it
        ' was copied from.
        Me._isNew = True

        Me._originalSourceFileName = commonTemplateFile

        Try


            'clear existing information
            _templateObj.Clear()
            ' The combo boxes are reset first, so settings from the previously shown template do
            ' not carry over when the copy's values are applied.
            Me.cboOutputTemplate.SelectedIndex = -1

            'CGM200283 Reset the below lines to ensure that duplication
            'of a template only loaded the correct settings for the duplicated template
            cboDateSep.SelectedIndex = -1
            cboDateType.SelectedIndex = -1
            cboDecimalSep.SelectedIndex = -1
            cboThousandSep.SelectedIndex = -1


            'load template from different location
            Me._dataModel = New CommonTemplateExcelDetail
            Me._dataModel = Me._dataModel.LoadFromFile2(commonTemplateFile)

            'change the description so that it is a new template
            Me._dataModel.CommonTemplateName &= " Copy"

            'CGM180253
            'this part was put on the old location, but it won't work
            'that is why we have move it up so that it can load correctly
            ' The lists show the loaded template's own before it goes in, as after New, so the worksheet
            ' combo already holds the template's worksheet when the binding selects it.
            setDataSourceToBindingSource()
            _templateObj.Add(Me._dataModel)

            'need to add additional code to make it able to save 
            ' check detail/validate before saving
            _dataModel.Validate()
            EnableDisableTabFields(True)
            EnableDisableRecordIndicator()
            btnEdit.Enabled = False
            btnSave.Enabled = True
            btnSaveAsDraft.Enabled = True
            btnPreview.Enabled = True
            btnCancel.Enabled = True

            'initialize detail since only detail tab is enable for an existing record
            PrepareForLoad()

            ' Keeps the output template the copy was loaded with.
            Me._originalMasterTemplate = _dataModel.OutputTemplate

            'prepare detail screen
            Me.ContainerForm.ShowDetail()
            txtTemplateName.Enabled = True
            chkEnable.Enabled = True
            cboOutputTemplate.Enabled = True
            ErrorProvider1.Clear()

            'fill the Mapping Table 
            FillEditableTable()

            setDataSourceToBindingSource()
            SampleRowDataTable = New DataTable
            ' Columns come from the stored mapped source fields, not from the Excel file. A blank
            ' name gets a position-based name counted from 1; for example, a blank third field
            ' becomes "Field3". Two fields with the same name, or a real column called "Field3",
            ' make Columns.Add throw. That ends in the Catch, which returns to the view.
            Dim i As Integer = 1
            For Each dataField As MapSourceField In Me._dataModel.MapSourceFields
                If IsNothingOrEmptyString(dataField.SourceFieldName) Then
                    SampleRowDataTable.Columns.Add("Field" & i.ToString, GetType(String))
                Else
                    SampleRowDataTable.Columns.Add(dataField.SourceFieldName)
                End If
                i += 1
            Next

            ' The index restarts at 0 because row items are zero-based. Item i lines up with
            ' column i only because both loops walk MapSourceFields in the same order.
            i = 0
            Dim row As DataRow
            row = SampleRowDataTable.NewRow
            For Each dataField As MapSourceField In Me._dataModel.MapSourceFields
                If IsNothingOrEmptyString(dataField.SourceFieldValue) Then
                    row.Item(i) = ""
                Else
                    row.Item(i) = dataField.SourceFieldValue
                End If
                i += 1
            Next
            ' The table holds a single sample row built from the stored values. An empty
            ' MapSourceFields gives a table with no columns and one empty row.
            SampleRowDataTable.Rows.Add(row)
            dgvSampleData.DataSource = SampleRowDataTable


        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError(String.Concat("Error Loading ", commonTemplateFile), ex.Message)
            Me.ContainerForm.ShowView()
        End Try
    End Sub

    'for migration of existing GCMSplus common template to GCMSplus excel new single template

    Public Sub MigrateGCMStoGCMSPlusExcel(ByVal commonTemplateFile As String)
        ' Nothing also equals String.Empty in VB string comparison, so both return silently.
        ' Unlike DuplicateExisting, the view is not shown.
        If commonTemplateFile = String.Empty Then
            Exit Sub
        End If

        Me._isNew = True

        Me._originalSourceFileName = commonTemplateFile

        Try

            'clear existing information
            _templateObj.Clear()
            Me.cboOutputTemplate.SelectedIndex = -1

            'CGM200283 Reset the below lines to ensure that duplication
            'of a template only loaded the correct settings for the duplicated template
            cboDateSep.SelectedIndex = -1
            cboDateType.SelectedIndex = -1
            cboDecimalSep.SelectedIndex = -1
            cboThousandSep.SelectedIndex = -1


            'load template from different location
            Me._dataModel = New CommonTemplateExcelDetail
            Me._dataModel = Me._dataModel.LoadForMigration(commonTemplateFile)

            'change the description so that it is a new template
            Me._dataModel.CommonTemplateName = "Migrated GCMSPlus File - " & Me._dataModel.CommonTemplateName

            'CGM180253
            'this part was put on the old location, but it won't work
            'that is why we have move it up so that it can load correctly
            _templateObj.Add(Me._dataModel)

            'need to add additional code to make it able to save 
            ' check detail/validate before saving
            _dataModel.Validate()
            EnableDisableTabFields(True)
            EnableDisableRecordIndicator()
            btnEdit.Enabled = False
            btnSave.Enabled = True
            btnSaveAsDraft.Enabled = True
            btnPreview.Enabled = True
            btnCancel.Enabled = True

            'initialize detail since only detail tab is enable for an existing record
            PrepareForLoad()

            ' Templates whose name contains HANOI, HO CHI MINH or GENERIC, in any case, all become
            ' one Vietnam template. Otherwise every "GCMS" in the name gains " Plus", e.g. "GCMS -
            ' Korea" becomes "GCMS Plus - Korea". Replace is case-sensitive, so a lower-case
            ' "gcms" is kept. A Nothing OutputTemplate throws here and ends in the general Catch.
            If _dataModel.OutputTemplate.ToUpper.Contains("HANOI") Or _dataModel.OutputTemplate.ToUpper.Contains("HO CHI MINH") Or _dataModel.OutputTemplate.ToUpper.Contains("GENERIC") Then
                _dataModel.OutputTemplate = "GCMS Plus - VIETNAM"
            Else
                _dataModel.OutputTemplate = _dataModel.OutputTemplate.Replace("GCMS", "GCMS Plus")
            End If

            ' This goes through the default instance of frmCommonTemplateExcel, not Me. The combo
            ' box text is set before the form is shown.
            frmCommonTemplateExcel.UcCommonTemplateExcelDetail1.cboOutputTemplate.Text = _dataModel.OutputTemplate
            frmCommonTemplateExcel.Show()

            Me._originalMasterTemplate = _dataModel.OutputTemplate


            'prepare detail screen
            frmCommonTemplateExcel.UcCommonTemplateExcelDetail1.ContainerForm.ShowDetail()
            txtTemplateName.Enabled = True
            chkEnable.Enabled = True
            cboOutputTemplate.Enabled = True
            ErrorProvider1.Clear()

            Dim bsdetails As CommonTemplateExcelDetail
            ' Current is read here, before setDataSourceToBindingSource runs further down. The
            ' renames act on its collections, while the guards test the counts on _dataModel.
            bsdetails = CType(bsDetailCollection.Current, CommonTemplateExcelDetail)

            'replace the following fields: sector selection, contract number, payment type, source
            If Me._dataModel.EditableSettings.Count > 0 Then
                ReplaceEditableFields(bsdetails.EditableSettings)
            End If

            'replace the following fields: sector selection, contract number, payment type, source
            If Me._dataModel.LookupSettings.Count > 0 Then
                ReplaceLookupFields(bsdetails.LookupSettings)
            End If

            'replace the following fields: sector selection, contract number, payment type, source
            If Me._dataModel.CalculatedFields.Count > 0 Then
                ReplaceCalculationFields(bsdetails.CalculatedFields)
            End If

            'replace the following fields: sector selection, contract number, payment type, source
            If Me._dataModel.TranslatorSettings.Count > 0 Then
                ReplaceTranslatorFields(bsdetails.TranslatorSettings)
            End If

            'replace the following fields: sector selection, contract number, payment type, source
            If Me._dataModel.StringManipulations.Count > 0 Then
                ReplaceStrManipulationFields(bsdetails.StringManipulations)
            End If

            'fill the Mapping Table 
            FillEditableTable()

            setDataSourceToBindingSource()
            SampleRowDataTable = New DataTable
            Dim i As Integer = 1
            For Each dataField As MapSourceField In Me._dataModel.MapSourceFields
                If IsNothingOrEmptyString(dataField.SourceFieldName) Then
                    SampleRowDataTable.Columns.Add("Field" & i.ToString, GetType(String))
                Else
                    SampleRowDataTable.Columns.Add(dataField.SourceFieldName)
                End If
                i += 1
            Next

            i = 0
            Dim row As DataRow
            row = SampleRowDataTable.NewRow
            For Each dataField As MapSourceField In Me._dataModel.MapSourceFields
                If IsNothingOrEmptyString(dataField.SourceFieldValue) Then
                    row.Item(i) = ""
                Else
                    row.Item(i) = dataField.SourceFieldValue
                End If
                i += 1
            Next
            SampleRowDataTable.Rows.Add(row)
            dgvSampleData.DataSource = SampleRowDataTable


        Catch ex2 As IO.FileNotFoundException

            ZALVALIXExceptionManager.LogAndShowError("Common template file not found!" & vbNewLine & "Please choose the correct common template from 'Common Excel' folder.", ex2.Message)

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError(String.Concat("Error Loading ", commonTemplateFile), ex.Message)
        End Try

    End Sub


#Region "Replacing function(s)"

    Public Shared Sub ReplaceEditableFields(ByRef EC As EditableSettingCollection)

        For Each dataField As EditableSetting In EC

            ' Matching ignores case because of ToUpper. The new names never upper-case to any old
            ' key, so a second run changes nothing. Names not in the list are left alone. The same
            ' six renames appear in all five Replace methods and must be kept in step. ByRef is
            ' not needed here: the items are changed in place and the collection is never
            ' reassigned.
            If dataField.BankFieldName.ToUpper = "SECTOR SELECTION" Then
                'ES_SECTOR_SELECTION
                dataField.BankFieldName = "Payment Type/Sector Selection"
            ElseIf dataField.BankFieldName.ToUpper = "CONTRACT NUMBER" Then
                'CONTRACT_NUMBER
                dataField.BankFieldName = "Forward Contract Number"
            ElseIf dataField.BankFieldName.ToUpper = "INTERMEDIARY BANK/BRANCH" Then
                'ES_INTERMEDIARY_BANK
                dataField.BankFieldName = "Intermediary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY BANK" Then
                'ES_BENEFICIARY_BANK
                dataField.BankFieldName = "Beneficiary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY A/C NO" Then
                'ES_BENEFICIARY_ACNO
                dataField.BankFieldName = "Beneficiary Account No"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY NAME" Then
                'B_SSN_11
                dataField.BankFieldName = "Beneficiary Name/Address"
            End If

        Next

    End Sub

    Public Shared Sub ReplaceTranslatorFields(ByRef TC As TranslatorSettingCollection)

        For Each dataField As TranslatorSetting In TC
            ' CustomerValue is read before the rename and written back after it. Whatever the
            ' BankFieldName setter does, the value loaded from the old template survives the
            ' rename.
            Dim tmpCV As Object
            tmpCV = dataField.CustomerValue
            If dataField.BankFieldName.ToUpper = "SECTOR SELECTION" Then
                'ES_SECTOR_SELECTION
                dataField.BankFieldName = "Payment Type/Sector Selection"
            ElseIf dataField.BankFieldName.ToUpper = "CONTRACT NUMBER" Then
                'CONTRACT_NUMBER
                dataField.BankFieldName = "Forward Contract Number"
            ElseIf dataField.BankFieldName.ToUpper = "INTERMEDIARY BANK/BRANCH" Then
                'ES_INTERMEDIARY_BANK
                dataField.BankFieldName = "Intermediary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY BANK" Then
                'ES_BENEFICIARY_BANK
                dataField.BankFieldName = "Beneficiary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY A/C NO" Then
                'ES_BENEFICIARY_ACNO
                dataField.BankFieldName = "Beneficiary Account No"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY NAME" Then
                'B_SSN_11
                dataField.BankFieldName = "Beneficiary Name/Address"
            End If
            dataField.CustomerValue = tmpCV
        Next

    End Sub

    Public Shared Sub ReplaceCalculationFields(ByRef CC As CalculatedFieldCollection)

        For Each dataField As CalculatedField In CC

            If dataField.BankFieldName.ToUpper = "SECTOR SELECTION" Then
                'ES_SECTOR_SELECTION
                dataField.BankFieldName = "Payment Type/Sector Selection"
            ElseIf dataField.BankFieldName.ToUpper = "CONTRACT NUMBER" Then
                'CONTRACT_NUMBER
                dataField.BankFieldName = "Forward Contract Number"
            ElseIf dataField.BankFieldName.ToUpper = "INTERMEDIARY BANK/BRANCH" Then
                'ES_INTERMEDIARY_BANK
                dataField.BankFieldName = "Intermediary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY BANK" Then
                'ES_BENEFICIARY_BANK
                dataField.BankFieldName = "Beneficiary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY A/C NO" Then
                'ES_BENEFICIARY_ACNO
                dataField.BankFieldName = "Beneficiary Account No"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY NAME" Then
                'B_SSN_11
                dataField.BankFieldName = "Beneficiary Name/Address"
            End If

        Next

    End Sub

    Public Shared Sub ReplaceLookupFields(ByRef LC As LookupSettingCollection)

        For Each dataField As LookupSetting In LC

            If dataField.BankFieldName.ToUpper = "SECTOR SELECTION" Then
                'ES_SECTOR_SELECTION
                dataField.BankFieldName = "Payment Type/Sector Selection"
            ElseIf dataField.BankFieldName.ToUpper = "CONTRACT NUMBER" Then
                'CONTRACT_NUMBER
                dataField.BankFieldName = "Forward Contract Number"
            ElseIf dataField.BankFieldName.ToUpper = "INTERMEDIARY BANK/BRANCH" Then
                'ES_INTERMEDIARY_BANK
                dataField.BankFieldName = "Intermediary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY BANK" Then
                'ES_BENEFICIARY_BANK
                dataField.BankFieldName = "Beneficiary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY A/C NO" Then
                'ES_BENEFICIARY_ACNO
                dataField.BankFieldName = "Beneficiary Account No"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY NAME" Then
                'B_SSN_11
                dataField.BankFieldName = "Beneficiary Name/Address"
            End If
        Next

    End Sub

    Public Shared Sub ReplaceStrManipulationFields(ByRef SC As StringManipulationCollection)

        For Each dataField As StringManipulation In SC

            If dataField.BankFieldName.ToUpper = "SECTOR SELECTION" Then
                'ES_SECTOR_SELECTION
                dataField.BankFieldName = "Payment Type/Sector Selection"
            ElseIf dataField.BankFieldName.ToUpper = "CONTRACT NUMBER" Then
                'CONTRACT_NUMBER
                dataField.BankFieldName = "Forward Contract Number"
            ElseIf dataField.BankFieldName.ToUpper = "INTERMEDIARY BANK/BRANCH" Then
                'ES_INTERMEDIARY_BANK
                dataField.BankFieldName = "Intermediary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY BANK" Then
                'ES_BENEFICIARY_BANK
                dataField.BankFieldName = "Beneficiary Bank/Branch/Address"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY A/C NO" Then
                'ES_BENEFICIARY_ACNO
                dataField.BankFieldName = "Beneficiary Account No"
            ElseIf dataField.BankFieldName.ToUpper = "BENEFICIARY NAME" Then
                'B_SSN_11
                dataField.BankFieldName = "Beneficiary Name/Address"
            End If
        Next

    End Sub

#End Region
End Class
