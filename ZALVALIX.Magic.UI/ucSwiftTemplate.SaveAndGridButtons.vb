Imports ZALVALIX.Magic.Common
Imports ZALVALIX.Magic.CommonTemplate
Imports ZALVALIX.Magic.CommonTemplateModule
Imports ZALVALIX.Magic.Common.ZALVALIXExceptionManager
Imports ZALVALIX.Magic.Common.HelperModule
Imports System.IO
Imports System.Resources
Imports CommonUIModule
Partial Public Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

    ''' <summary>
    ''' Runs only when CanSaveCleanData passes. Any exception, including one rethrown from the inner
    ''' save block, ends in LogAndShowError, so the form stays open and no success message is shown.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If CanSaveCleanData() Then

                ' The name box is enabled only for a template being created, because
                ' btnUpdate_Click disables it. Only new names are checked, and a file of that name
                ' in either the final folder or the draft folder blocks the save.
                If txtSwiftTemplateName.Enabled = True And (File.Exists(Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension) Or File.Exists(Path.Combine(SwiftDraftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)) Then
                    MessageBox.Show(MsgReader.GetString("E10000037"), "Duplicate") : Exit Sub
                End If

                ' Stays empty unless the model is a draft. For a draft it holds the draft file's
                ' path, passed to SaveToFile2 as its second argument.
                Dim draftFileName As String = ""
                If _dataModel.IsDraft Then
                    draftFileName = Path.Combine(SwiftDraftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension
                End If

                ' Both flags are changed before SaveToFile2, so the model is in its saved,
                ' non-draft state during the write. wasNew keeps the old value for the rollback
                ' and for choosing the log entry.
                Dim wasNew As Boolean = _isNew
                _isNew = False
                _dataModel.IsDraft = False
                Try
                    _dataModel.SaveToFile2(Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension, draftFileName)
                Catch
                    ' Rollback: IsDraft becomes True exactly when draftFileName was set, which
                    ' happened only if the model had been a draft. Both flags thus return to their
                    ' earlier values before the exception goes on to the outer handler.
                    _isNew = wasNew
                    _dataModel.IsDraft = (draftFileName <> "")
                    Throw
                End Try
                ' wasNew decides between a create entry and a modify entry for the current user,
                ' because _isNew is already False at this point.
                If wasNew Then
                    Log_CreateCommonTemplate(frmLogin.GsUserName, Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)
                Else
                    Log_ModifyCommonTemplate(frmLogin.GsUserName, Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)
                End If
                MessageBox.Show(MsgReader.GetString("E10000043"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' On success the container shows its main view. btnSaveAsDraft_Click goes to the
                ' draft view instead.
                ContainerForm.ShowView()
            End If
        Catch ex As Exception
            LogAndShowError("Failed to save Template!", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Modify button. It unlocks the form and marks the model dirty, but locks the name
    ''' and output template. A later btnSave_Click therefore skips the duplicate-name check and
    ''' saves under the same name.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
        EnableDisableForm(True)

        _dataModel.SetDirty(True)
        txtSwiftTemplateName.Enabled = False
        cboOutputTemplate.Enabled = False
    End Sub

    Private Sub btnSaveAsDraft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveAsDraft.Click
        Try
            ' Set only when the template is not yet a draft, to its path in the final folder, and
            ' passed to SaveToFile2 as the second argument. For an existing draft it stays empty.
            Dim draftFileName As String = ""
            If Not _dataModel.IsDraft Then
                draftFileName = Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension
            End If
            Dim wasNew As Boolean = _isNew
            ' The draft flag is set and edits are applied before prepareForSave and
            ' IsSavableAsDraft, so both see the model as a draft.
            _dataModel.IsDraft = True
            _dataModel.ApplyEdit()
            _isNew = False
            prepareForSave()
            If Not IsSavableAsDraft() Then
                ' (draftFileName = "") equals the IsDraft value from before this call. A failed
                ' check, and a failed save below, restore both flags to what they were. ApplyEdit
                ' and prepareForSave are not reversed.
                _dataModel.IsDraft = (draftFileName = "")
                _isNew = wasNew
                Exit Sub
            End If

            Try
                _dataModel.SaveToFile2(Path.Combine(SwiftDraftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension, draftFileName)
            Catch
                _dataModel.IsDraft = (draftFileName = "")
                _isNew = wasNew
                Throw
            End Try
            MessageBox.Show(MsgReader.GetString("E10000044"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ContainerForm.ShowDraftView()

        Catch ex As Exception
            LogAndShowError("Failed to save Template!", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cell one row up or down and swaps Xobj and YObj. Callers pass list items
    ''' through their indexer, so Visual Basic copies the swapped values back into those two list
    ''' positions when the call returns. After an early exit, the same values are written back
    ''' unchanged.
    ''' </summary>
    Private Sub SelectGridRow(ByVal row As GridRow, ByVal grid As DataGridView, ByRef Xobj As Object, ByRef YObj As Object)

        Try
            ' Nothing moves when there is no current row, the grid has no rows, or the current row
            ' is the grid's last row.
            If grid.CurrentRow Is Nothing Or grid.Rows.Count <= 0 Or (grid.CurrentRow.Index + 1) = grid.Rows.Count Then Exit Sub

            If row = GridRow.Up Then
                ' Up stops on the first row, where there is no row above to take the cell.
                If grid.CurrentRow.Index = 0 Then Exit Sub
                grid.CurrentCell = grid(0, grid.CurrentRow.Index - 1)
            Else

                ' Down stops when the row below is the grid's last row. With 5 grid rows, current
                ' index 3 gives 3 + 2 = 5 and exits, while index 2 moves to index 3.
                If (grid.CurrentRow.Index + 2) = grid.Rows.Count Then Exit Sub
                grid.CurrentCell = grid(0, grid.CurrentRow.Index + 1)
            End If


            ' ListChanged is paused during the swap. The single ResetBindings(False) afterwards
            ' then refreshes the bound controls once and raises one reset, which the ListChanged
            ' handler passes to ResetSettingGrids.
            bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
            Dim obj = Xobj
            Xobj = YObj
            YObj = obj
            bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
            bindingSrcSwiftTemplateCollection.ResetBindings(False)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each row button passes the current item and its neighbour, both evaluated before the cell
    ''' moves. An index off either end, such as CurrentRow.Index - 1 = -1 on the first row, throws
    ''' before SelectGridRow runs, and the empty Catch leaves the list unchanged.
    ''' </summary>
    Private Sub btnFilterSettingsUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterSettingsUp.Click
        Try
            SelectGridRow(GridRow.Up, dgvFilterSettings, _dataModel.Filters(dgvFilterSettings.CurrentRow.Index), _dataModel.Filters(dgvFilterSettings.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The neighbour is CurrentRow.Index + 1. SelectGridRow's own check refuses the swap when that
    ''' row is the grid's last row.
    ''' </summary>
    Private Sub btnFilterSettingsDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterSettingsDown.Click
        Try
            SelectGridRow(GridRow.Down, dgvFilterSettings, _dataModel.Filters(dgvFilterSettings.CurrentRow.Index), _dataModel.Filters(dgvFilterSettings.CurrentRow.Index + 1))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for translator settings, swapping entries of TranslatorSettings.
    ''' </summary>
    Private Sub btnTranslatorSettingRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTranslatorSettingRowUp.Click
        Try
            SelectGridRow(GridRow.Up, dgvTranslator, _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index), _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnTranslatorSettingRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTranslatorSettingRowDown.Click
        Try
            SelectGridRow(GridRow.Down, dgvTranslator, _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index), _dataModel.TranslatorSettings(dgvTranslator.CurrentRow.Index + 1))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for editable settings.
    ''' </summary>
    Private Sub btnEditableSettingRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditableSettingRowUp.Click
        Try
            SelectGridRow(GridRow.Up, dgvEditable, _dataModel.EditableSettings(dgvEditable.CurrentRow.Index), _dataModel.EditableSettings(dgvEditable.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnEditableSettingRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditableSettingRowDown.Click
        Try
            SelectGridRow(GridRow.Down, dgvEditable, _dataModel.EditableSettings(dgvEditable.CurrentRow.Index), _dataModel.EditableSettings(dgvEditable.CurrentRow.Index + 1))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for lookup settings.
    ''' </summary>
    Private Sub btnLookupRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupRowUp.Click
        Try
            SelectGridRow(GridRow.Up, dgvLookup, _dataModel.LookupSettings(dgvLookup.CurrentRow.Index), _dataModel.LookupSettings(dgvLookup.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnLookupRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupRowDown.Click
        Try
            SelectGridRow(GridRow.Down, dgvLookup, _dataModel.LookupSettings(dgvLookup.CurrentRow.Index), _dataModel.LookupSettings(dgvLookup.CurrentRow.Index + 1))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for calculated fields.
    ''' </summary>
    Private Sub btnCalculatedFieldsRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculatedFieldsRowUp.Click
        Try
            SelectGridRow(GridRow.Up, dgvCalculated, _dataModel.CalculatedFields(dgvCalculated.CurrentRow.Index), _dataModel.CalculatedFields(dgvCalculated.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCalculatedFieldsRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculatedFieldsRowDown.Click
        Try
            SelectGridRow(GridRow.Down, dgvCalculated, _dataModel.CalculatedFields(dgvCalculated.CurrentRow.Index), _dataModel.CalculatedFields(dgvCalculated.CurrentRow.Index + 1))
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Same pattern for string manipulations, completing the six setting grids that have row
    ''' buttons.
    ''' </summary>
    Private Sub btnStringManipulationRowUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStringManipulationRowUp.Click
        Try
            SelectGridRow(GridRow.Up, dgvStringManipulation, _dataModel.StringManipulations(dgvStringManipulation.CurrentRow.Index), _dataModel.StringManipulations(dgvStringManipulation.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub
    Private Sub btnStringManipulationRowDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStringManipulationRowDown.Click
        Try
            SelectGridRow(GridRow.Down, dgvStringManipulation, _dataModel.StringManipulations(dgvStringManipulation.CurrentRow.Index), _dataModel.StringManipulations(dgvStringManipulation.CurrentRow.Index + 1))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Column 0 holds the delete button. Header clicks (RowIndex -1), clicks in other columns and a
    ''' delete cell with no value do nothing.
    ''' </summary>
    Private Sub dgvFilterSettings_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFilterSettings.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvFilterSettings.Rows(e.RowIndex).Cells("dgvBtnDelete").Value Is Nothing Then Exit Sub
            ' The confirmation defaults to No. It names the setting kind and a 1-based row number,
            ' so row index 2 is shown as row 3.
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Filter Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' The item is removed from the model list with ListChanged paused. One
                ' ResetBindings(False) then refreshes the grids once instead of per change.
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
                'remove code from back end 
                _dataModel.Filters.RemoveAt(e.RowIndex)
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
                bindingSrcSwiftTemplateCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            ' Any exception from the removal or refresh is shown in a message box and not
            ' rethrown.
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Same delete flow for translator settings, keyed on the dgvTranslatorBtnDelete cell.
    ''' </summary>
    Private Sub dgvTranslator_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTranslator.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvTranslator.Rows(e.RowIndex).Cells("dgvTranslatorBtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Translation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
                'remove code from back end 
                _dataModel.TranslatorSettings.RemoveAt(e.RowIndex)
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
                bindingSrcSwiftTemplateCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Same delete flow for editable settings, keyed on the dgvEditableBtnDelete cell.
    ''' </summary>
    Private Sub dgvEditable_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEditable.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvEditable.Rows(e.RowIndex).Cells("dgvEditableBtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Editable Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
                'remove code from back end 
                _dataModel.EditableSettings.RemoveAt(e.RowIndex)
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
                bindingSrcSwiftTemplateCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Same delete flow for lookup settings, keyed on the dgvLookupBtnDelete cell.
    ''' </summary>
    Private Sub dgvLookup_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLookup.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvLookup.Rows(e.RowIndex).Cells("dgvLookupBtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Lookup Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
                'remove code from back end 
                _dataModel.LookupSettings.RemoveAt(e.RowIndex)
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
                bindingSrcSwiftTemplateCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
End Class
