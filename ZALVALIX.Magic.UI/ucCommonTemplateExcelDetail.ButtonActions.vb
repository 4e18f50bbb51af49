' Handles the button clicks of the Excel common template detail view: clearing source-to-bank
' field mappings, moving rows up and down in the filter, translator, editable, lookup, calculated
' and string manipulation grids, loading a sample file, and editing and saving the template. The
' handlers all work on the shared _dataModel and use each grid's current row index directly as an
' index into the matching model collection, so grid row order must match collection order.
' Retrieving sample data may clear the model's collections and then rebuilds the grids from the
' new sample. Saving writes a final or a draft file and passes along the other folder's path when
' the model's IsDraft flag had the other value.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports MAGIC.Diagnostics.Update

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ZALVALIX.Magic.UI.ucCommonTemplateExcelBase

#Region "Declarations"

#End Region

#Region "Button Actions"

    ''' <summary>
    ''' Removes one mapping: the source field selected in dgvSource is taken off the bank field
    ''' selected in dgvBank, with both found by current row index in the model's collections.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click

        ' Stays False only when either grid has no current row, which shows E02000330 below; once
        ' both rows exist, E02000330 is not shown whatever the mapping check finds.
        Dim flg_found As Boolean = False

        If Not dgvSource.CurrentRow Is Nothing AndAlso dgvSource.CurrentRow.Index <> -1 _
                    AndAlso Not dgvBank.CurrentRow Is Nothing AndAlso dgvBank.CurrentRow.Index <> -1 Then

            flg_found = True
            ' Removal only happens if this source field is already mapped to this bank field;
            ' otherwise E02000420 is shown and nothing changes.
            If _dataModel.MapBankFields(dgvBank.CurrentRow.Index).MappedSourceFields.IsFound(_dataModel.MapSourceFields(dgvSource.CurrentRow.Index)) Then

                _dataModel.MapBankFields(dgvBank.CurrentRow.Index).MappedSourceFields.Remove(_dataModel.MapSourceFields(dgvSource.CurrentRow.Index))
                dgvBank.Refresh()

                ' MappingChanged runs after Remove and after the grid refresh, so it sees the list
                ' without the removed field.
                _dataModel.MapBankFields(dgvBank.CurrentRow.Index).MappingChanged()
            Else
                MessageBox.Show(MsgReader.GetString("E02000420"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        If Not flg_found Then
            MessageBox.Show(MsgReader.GetString("E02000330"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Clears every bank field's mapped source fields; with no bank fields the loop body never runs
    ''' and the grid is not refreshed.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        Dim bf As MapBankField

        For Each bf In _dataModel.MapBankFields
            bf.MappedSourceFields.Clear()
            ' The grid is refreshed once per bank field, each time before that field's
            ' MappingChanged call.
            dgvBank.Refresh()
            bf.MappingChanged()
        Next
    End Sub

    Private Sub btnFilterUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterUp.Click
        Try
            ' Up passes the row above; down passes the row below. With no current
            ' row, CurrentRow is Nothing, and the empty Catch swallows that exception and any
            ' other from the lookup, so the click does nothing. The other up and down handlers
            ' follow the same pattern.
            SelectGridRow(GridRow.Up, _
                    dgvFilter, _
                    _dataModel.Filters(dgvFilter.CurrentRow.Index), _
                    _dataModel.Filters(dgvFilter.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' With current row 3, items 3 and 4 are passed as the current and neighbouring entries; the
    ''' grid index is used unchanged as the collection index.
    ''' </summary>
    Private Sub btnFilterDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterDown.Click
        Try
            SelectGridRow(GridRow.Down, _
                            dgvFilter, _
                            _dataModel.Filters(dgvFilter.CurrentRow.Index), _
                            _dataModel.Filters(dgvFilter.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same up pattern as the filter buttons, applied to dgvTranslator and the model's
    ''' TranslatorSettings.
    ''' </summary>
    Private Sub btnUpTranslator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpTranslator.Click
        Try
            SelectGridRow(GridRow.Up, _
                    dgvTranslator, _
                    _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index), _
                    _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnDownTranslator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownTranslator.Click
        Try
            SelectGridRow(GridRow.Down, _
                    dgvTranslator, _
                    _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index), _
                    _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same up pattern, applied to dgvEditable and EditableSettings.
    ''' </summary>
    Private Sub btnUpEditable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpEditable.Click
        Try
            SelectGridRow(GridRow.Up, _
                    dgvEditable, _
                    _dataModel.EditableSettings(dgvEditable.CurrentRow.Index), _
                    _dataModel.EditableSettings(dgvEditable.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnDownEditable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownEditable.Click
        Try
            SelectGridRow(GridRow.Down, _
                    dgvEditable, _
                    _dataModel.EditableSettings(dgvEditable.CurrentRow.Index), _
                    _dataModel.EditableSettings(dgvEditable.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same up pattern, applied to dgvLookup and LookupSettings.
    ''' </summary>
    Private Sub btnLookupUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupUp.Click
        Try
            SelectGridRow(GridRow.Up, _
                    dgvLookup, _
                    _dataModel.LookupSettings(dgvLookup.CurrentRow.Index), _
                    _dataModel.LookupSettings(dgvLookup.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnLookupDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupDown.Click
        Try
            SelectGridRow(GridRow.Down, _
                    dgvLookup, _
                    _dataModel.LookupSettings(dgvLookup.CurrentRow.Index), _
                    _dataModel.LookupSettings(dgvLookup.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same up pattern, applied to dgvCalc and CalculatedFields.
    ''' </summary>
    Private Sub btnUpCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpCalc.Click
        Try
            SelectGridRow(GridRow.Up, _
                    dgvCalc, _
                    _dataModel.CalculatedFields(dgvCalc.CurrentRow.Index), _
                    _dataModel.CalculatedFields(dgvCalc.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnDownCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownCalc.Click
        Try
            SelectGridRow(GridRow.Down, _
                    dgvCalc, _
                    _dataModel.CalculatedFields(dgvCalc.CurrentRow.Index), _
                    _dataModel.CalculatedFields(dgvCalc.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Same up pattern, applied to dgvStrManip and StringManipulations.
    ''' </summary>
    Private Sub btnUpStrManip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpStrManip.Click
        Try

            SelectGridRow(GridRow.Up, _
                    dgvStrManip, _
                    _dataModel.StringManipulations(dgvStrManip.CurrentRow.Index), _
                    _dataModel.StringManipulations(dgvStrManip.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnDownStrManip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDownStrManip.Click
        Try
            SelectGridRow(GridRow.Down, _
                    dgvStrManip, _
                    _dataModel.StringManipulations(dgvStrManip.CurrentRow.Index), _
                    _dataModel.StringManipulations(dgvStrManip.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Deserialization"

    ''' <summary>
    ''' Stores the chosen file as the model's sample source and reloads worksheet names;
    ''' DoFileChange runs only when worksheet names load and the model already has source fields.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim result As DialogResult = OpenFileDialog1.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then

            ' A cancelled dialog or a missing model leaves everything unchanged; the model is
            ' checked only after the dialog closes.
            If _dataModel Is Nothing Then

                Exit Sub
            End If

            _dataModel.SampleSourceFile = OpenFileDialog1.FileName
            ' ResetBindings(False) makes the bound controls re-read their values, such as the new
            ' file name, without treating the schema as changed.
            bsDetailCollection.ResetBindings(False)

            ' Errors set on the source box and worksheet list are cleared before the new file's
            ' worksheets are read.
            ErrorProvider1.SetError(txtSource, "")
            ErrorProvider1.SetError(cboWorksheet, "")

            ' If the worksheet names cannot be loaded, the new file name stays set but the method
            ' stops.
            If Not Me.PopulateWorksheetNames() Then

                Exit Sub
            End If
            If _dataModel.MapSourceFields.Count = 0 Then

                Exit Sub
            End If
            DoFileChange()
        End If

    End Sub

    ''' <summary>
    ''' Reads sample rows into SampleRowDataTable and rebuilds the source, bank mapping and editable
    ''' grids from them, in this order: record-type detection, general validation, record-type
    ''' validation, optional reset of the model, sample load, grid refresh.
    ''' </summary>
    Private Sub btnRetrieve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetrieve.Click

        Dim isUseRecordTypes As Boolean = False
        Try
            If _dataModel Is Nothing Then Exit Sub

            ' UCF condition
            isUseRecordTypes = Me.IsFileFormatUsingRecordTypes()
            If Not Me.ValidateBeforeRetrieveWorksheetData() Then Exit Sub

            ' Checks if Record Types fields have respective Mappings per Worksheet based 
            ' on File Format
            If isUseRecordTypes = True Then
                If Not ValidateRecordTypes() Then Exit Sub
            End If

            ' The prompt and reset depend only on MapSourceFields: when it is empty, the other
            ' collections are kept as they are. Answering No leaves the model untouched; Yes
            ' clears all eight collections.
            If _dataModel.MapSourceFields.Count > 0 Then
                If MessageBox.Show(MsgReader.GetString("E10000050"), msgCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Exit Sub
                Else
                    ' Clearing happens before the new sample is read, so if the load below throws
                    ' or returns no rows, the collections stay empty.
                    _dataModel.Filters.Clear()
                    _dataModel.MapSourceFields.Clear()
                    _dataModel.MapBankFields.Clear()
                    _dataModel.TranslatorSettings.Clear()
                    _dataModel.EditableSettings.Clear()
                    _dataModel.LookupSettings.Clear()
                    _dataModel.CalculatedFields.Clear()
                    _dataModel.StringManipulations.Clear()
                End If
            End If
            ' UCF condition
            If isUseRecordTypes = True Then
                ' Record-type formats use PopulateSampleTransactionSet; other formats use
                ' PopulateSampleDataGrid with IsNew and two True flags.
                SampleRowDataTable = _dataModel.PopulateSampleTransactionSet()
            Else
                SampleRowDataTable = _dataModel.PopulateSampleDataGrid(IsNew, True, True)
            End If

            ' An empty sample ends the method without refreshing any grid.
            If SampleRowDataTable.Rows.Count = 0 Then

                Exit Sub
            End If

            ' RefreshSource runs first, so PopulateMapBankField and FillEditableTable run after
            ' the source fields are refreshed.
            RefreshSource()
            PopulateMapBankField()
            FillEditableTable()

        Catch ex As MagicException

            ' MagicException messages are shown as they are; any other exception is reported with
            ' the sample file path and its own message as detail.
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.ToString, "")
        Catch ex As Exception

            ZALVALIXExceptionManager.LogAndShowError(String.Format("Error reading Source File : {0}", _dataModel.SampleSourceFile), ex.Message.ToString)
        End Try
    End Sub

#End Region

#Region "Main Templates except Debit Debt"

    ''' <summary>
    ''' Switches to edit mode: panels and tab fields are enabled, Edit is disabled, the save, draft,
    ''' preview and cancel buttons are enabled, and IsNew and isView are both set False.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        pnlTop.Enabled = True
        pnlFill.Enabled = True
        EnableDisableTabFields(True)
        EnableDisableRecordIndicator()
        btnEdit.Enabled = False
        btnSave.Enabled = True
        btnSaveAsDraft.Enabled = True
        btnPreview.Enabled = True
        btnCancel.Enabled = True
        IsNew = False
        isView = False

    End Sub


#Region "Saving to File"

    ''' <summary>
    ''' Saves the template as a final file in CommonTemplateExcelFolder, logs it, confirms and
    ''' returns to the container's view; any failure, including a rethrown save error, ends in the
    ''' outer Catch.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try

            If IsDataSavable() Then

                ' The save is rejected only when the name box is enabled and a file with that name
                ' plus the template extension exists in the final or the draft folder. And does
                ' not short-circuit, so both File.Exists checks run even when the box is disabled.
                If txtTemplateName.Enabled = True And (False Or System.IO.File.Exists(System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension) Or (System.IO.File.Exists(System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelDraftFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension))) Then

                    MessageBox.Show(MsgReader.GetString("E10000034"), "Generate Common Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ' OldValue is the draft file path when the model was a draft and empty otherwise,
                ' and goes to SaveToFile2 together with the new path.
                Dim OldValue = ""
                If _dataModel.IsDraft Then
                    OldValue = System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelDraftFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension
                End If

                _dataModel.IsDraft = False

                ' On failure, IsDraft is set back to True exactly when OldValue was set, restoring
                ' its earlier value, and the error is rethrown, so no log entry or success message
                ' follows.
                Try
                    ' The target path is built from the model's trimmed CommonTemplateName, while
                    ' the existence check, OldValue and the log paths use the text box value.
                    _dataModel.SaveToFile2(System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, _dataModel.CommonTemplateName.Trim()) & CommonTemplateModule.CommonTemplateFileExtension, OldValue)
                Catch
                    _dataModel.IsDraft = (OldValue <> "")
                    Throw
                End Try

                ' _isNew picks whether a creation or a modification is logged, and is then
                ' cleared, so a later save from this state logs a modification.
                If _isNew Then
                    Log_CreateCommonTemplate(frmLogin.GsUserName, System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension)
                Else
                    Log_ModifyCommonTemplate(frmLogin.GsUserName, System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension)
                End If

                _isNew = False

                MessageBox.Show(MsgReader.GetString("E10000074"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ContainerForm.ShowView()

            End If

        Catch ex As Exception

            ZALVALIXExceptionManager.LogAndShowError("Error on saving Common Template : ", ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the template into CommonTemplateExcelDraftFolder, calling ApplyEdit before writing,
    ''' then logs it and shows the container's draft view; errors end in the outer Catch.
    ''' </summary>
    Private Sub btnSaveAsDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAsDraft.Click
        Try
            If Not IsSavableAsDraft() Then Exit Sub

            Dim OldValue = ""
            ' OldValue becomes the final-folder path whenever the model was not a draft, which
            ' includes a model never saved before; a model already in draft state passes an empty
            ' OldValue.
            If _dataModel.IsDraft = False Then
                OldValue = System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension
            End If


            _dataModel.IsDraft = True
            _dataModel.ApplyEdit()

            Try
                _dataModel.SaveToFile2(System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelDraftFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension, OldValue)
            Catch
                ' Restores the flag to its value before this save: False when OldValue was set,
                ' True when it was empty; the error is then rethrown.
                _dataModel.IsDraft = (OldValue = "")
                Throw
            End Try


            ' Same create-or-modify logging as the final save, but with the draft folder path.
            If _isNew Then
                Log_CreateCommonTemplate(frmLogin.GsUserName, System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelDraftFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension)
            Else
                Log_ModifyCommonTemplate(frmLogin.GsUserName, System.IO.Path.Combine(CommonTemplateModule.CommonTemplateExcelDraftFolder, Me.txtTemplateName.Text) & CommonTemplateModule.CommonTemplateFileExtension)
            End If


            _isNew = False

            MessageBox.Show(MsgReader.GetString("E10000044"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ContainerForm.ShowDraftView()
        Catch ex As Exception

            ZALVALIXExceptionManager.LogAndShowError("Error on saving Common Template as Draft : ", ex.Message.ToString)
        End Try
    End Sub
#End Region
#End Region

End Class
