' Backs the save, save-as-draft, modify and row-reordering buttons of a common template editor,
' with the checks that run before a save. A full save runs CanSaveCleanData, which validates the
' data model, applies pending edits and verifies mappings, then rejects a name already used in the
' final or draft folder and writes to the final folder. A draft save only checks the output
' template, the name and duplicates before writing to the draft folder. Both saves pass the
' template's previous path to SaveToFile2 and restore IsDraft if the write throws. The reorder
' buttons all use SelectGridRow to swap the selected entry with its neighbour in one settings
' collection.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.IO

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

#Region "Validation"

    ''' <summary>
    ''' Runs every check a full save needs and stops at the first failure. Mandatory fields and
    ''' ShowValidationError are checked before anything is applied, and mapping and record-type
    ''' checks run only after pending edits are committed.
    ''' </summary>
    Private Function CanSaveCleanData() As Boolean
        Dim bIsValid As Boolean

        _dataModel.Validate()

        ' The W/H Tax No. consistency rule applies only to output templates whose name contains
        ' "MTS"; the match is case-sensitive.
        If _dataModel.OutputTemplateName.Contains("MTS") Then
            If Not IsValidMTSCommonTemplate() Then
                MessageBox.Show("Not all 'W/H Tax No.' fields are mapped or translated! Please ensure to map/translate all (W1, W2, W3) 'W/H Tax No.' fields.", "Generate Common Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        End If


        bIsValid = ValidateMandatoryField()
        If bIsValid = False Then
            Return False
        End If

        bIsValid = ShowValidationError()
        If bIsValid = True Then
            prepareForSave()
            ' ApplyEdit is wrapped so that the model's dirty flag is the same after this check as
            ' before it, even though the edits are committed here.
            Dim originalIsDirty As Boolean = _dataModel.IsDirty
            _dataModel.ApplyEdit()
            _dataModel.SetDirty(originalIsDirty)
            ' VerifyRecordTypeIndicators runs only if VerifyMapping passed, so the user sees one
            ' failure at a time.
            bIsValid = VerifyMapping()

            ' VERIFY RECORD TYPE INDICATOR TRANSLATION
            If bIsValid = True Then
                bIsValid = VerifyRecordTypeIndicators()
            End If

        End If
        Return bIsValid
    End Function
    ''' <summary>
    ''' Checks the field pairs at fixed positions in MapBankFields as the W1, W2 and W3 pairs,
    ''' matching the tags passed to IsWTranslated. A field counts as supplied if it has at least one
    ''' mapped source field or a matching translator setting. When two or more first fields of the
    ''' pairs are supplied, the second fields of those pairs must be all supplied or all missing.
    ''' For example, if W1 and W2 are supplied and W3 is not, and only W1's W/H Tax No. is mapped,
    ''' the method returns False.
    ''' </summary>
    Private Function IsValidMTSCommonTemplate() As Boolean

        Dim w1WH As MapBankField = _dataModel.MapBankFields(14)
        Dim w1WHR As MapBankField = _dataModel.MapBankFields(15)

        Dim w2WH As MapBankField = _dataModel.MapBankFields(41)
        Dim w2WHR As MapBankField = _dataModel.MapBankFields(42)

        Dim w3WH As MapBankField = _dataModel.MapBankFields(68)
        Dim w3WHR As MapBankField = _dataModel.MapBankFields(69)


        Dim isW1WHValue, isW1WHRMappedOrTranslated, isW2WHValue, isW2WHRMappedOrTranslated, isW3WHValue, isW3WHRMappedOrTranslated As Boolean

        ' The first field of each pair is checked against the "Record Type-W" translator name, and
        ' the second against the "W/H Tax No." name.
        If w1WH.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", True) Then
            isW1WHValue = True
        End If
        If w1WHR.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", False) Then
            isW1WHRMappedOrTranslated = True
        End If

        If w2WH.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", True) Then
            isW2WHValue = True
        End If
        If w2WHR.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", False) Then
            isW2WHRMappedOrTranslated = True
        End If

        If w3WH.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", True) Then
            isW3WHValue = True
        End If
        If w3WHR.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", False) Then
            isW3WHRMappedOrTranslated = True
        End If

        'W1, W2, W3 -> (IsTrue, IsTrue)
        If isW1WHValue And isW2WHValue And isW3WHValue Then
            ' Both flags set or both flags clear passes; a mix fails.
            If (isW1WHRMappedOrTranslated And isW2WHRMappedOrTranslated And isW3WHRMappedOrTranslated) OrElse
                (Not isW1WHRMappedOrTranslated And Not isW2WHRMappedOrTranslated And Not isW3WHRMappedOrTranslated) Then

                Return True
            Else
                Return False
            End If

        ElseIf isW1WHValue And isW2WHValue And Not isW3WHValue Then
            If (isW1WHRMappedOrTranslated And isW2WHRMappedOrTranslated) OrElse
                (Not isW1WHRMappedOrTranslated And Not isW2WHRMappedOrTranslated) Then

                Return True
            Else
                Return False
            End If

        ElseIf isW1WHValue And isW3WHValue And Not isW2WHValue Then
            If (isW1WHRMappedOrTranslated And isW3WHRMappedOrTranslated) OrElse
                (Not isW1WHRMappedOrTranslated And Not isW3WHRMappedOrTranslated) Then

                Return True
            Else
                Return False
            End If
        ElseIf isW2WHValue And isW3WHValue And Not isW1WHValue Then
            If (isW2WHRMappedOrTranslated And isW3WHRMappedOrTranslated) OrElse
                (Not isW2WHRMappedOrTranslated And Not isW3WHRMappedOrTranslated) Then

                Return True
            Else
                Return False
            End If

        Else
            ' With at most one first field supplied, no pair needs to match, so the check passes.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Looks for a translator setting whose BankFieldName equals "W2-Record Type-W" when
    ''' isRecordType is True, or "W2-W/H Tax No." when it is False (shown for wRec "W2"). The
    ''' comparison is exact and case-sensitive.
    ''' </summary>
    Private Function IsWTranslated(wRec As String, isRecordType As Boolean) As Boolean


        If _dataModel.TranslatorSettings.Count > 0 Then


            For Each setting As TranslatorSetting In _dataModel.TranslatorSettings
                If isRecordType Then
                    If setting.BankFieldName.Equals(String.Format("{0}-Record Type-W", wRec)) Then
                        Return True
                    End If

                Else
                    If setting.BankFieldName.Equals(String.Format("{0}-W/H Tax No.", wRec)) Then
                        Return True
                    End If
                End If
            Next

            Return False
        Else
            ' Exit Function returns the Boolean default, so an empty TranslatorSettings collection
            ' gives False, the same result as no match.
            Exit Function
        End If
    End Function

#End Region

    ''' <summary>
    ''' Stores the source and definition file names on the model and refreshes the bound controls so
    ''' they show the new names. Only after that does it rebuild the default translations, which may
    ''' depend on these names.
    ''' </summary>
    Public Sub SetSourceFile(ByVal SrcFileName As String, ByVal DfnFileName As String)

        _dataModel.SourceFileName = SrcFileName
        _dataModel.DefinitionFileName = DfnFileName
        bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)

        _dataModel.SetDefaultTranslation()
    End Sub

    ''' <summary>
    ''' Returns the same verdict as the checks at the start of btnSave_Click, without saving.
    ''' </summary>
    Private Function IsDataSavable() As Boolean
        If CanSaveCleanData() Then
            ' DO NOT ALLOW SAVE IF DUPLICATE NAME EXISTS
            If txtCommonTemplateName.Enabled = True And (File.Exists(Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension) Or File.Exists(Path.Combine(CommonTemplateTextDraftFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)) Then
                MessageBox.Show(MsgReader.GetString("E10000034"), "Duplicate")
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            ' The duplicate-name check runs only while the name box is enabled. The modify path
            ' disables it, so overwriting the template being edited is allowed. Both the final and
            ' draft folders are searched, so a name in either one blocks a new template.
            If CanSaveCleanData() Then


                ' DO NOT ALLOW SAVE IF DUPLICATE NAME EXISTS
                If txtCommonTemplateName.Enabled = True And (File.Exists(Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension) Or File.Exists(Path.Combine(CommonTemplateTextDraftFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)) Then
                    MessageBox.Show(MsgReader.GetString("E10000034"), "Duplicate")
                    Exit Sub
                End If

                Dim OldFilePath As String = ""
                ' A template that was a draft is saved to the final folder, so its draft path is
                ' passed to SaveToFile2 as the old location. A non-draft passes an empty string.
                If _dataModel.IsDraft = True Then
                    OldFilePath = (Path.Combine(CommonTemplateTextDraftFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)

                End If

                _dataModel.IsDraft = False
                Try
                    _dataModel.SaveToFile2(Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension, OldFilePath)
                Catch
                    ' If the write throws, IsDraft goes back to True only if it was a draft, and
                    ' the exception is rethrown to the outer handler, which shows the error.
                    _dataModel.IsDraft = (OldFilePath <> "")
                    Throw
                End Try
                ' _isNew decides whether the save is logged as a creation or a modification. It is
                ' cleared afterwards, so later saves of the same template are logged as
                ' modifications.
                If _isNew = True Then
                    Log_CreateCommonTemplate(frmLogin.GsUserName, Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)
                Else
                    Log_ModifyCommonTemplate(frmLogin.GsUserName, Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)
                End If
                _isNew = False

                MessageBox.Show(MsgReader.GetString("E10000074"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)


                ContainerForm.ShowView()
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Failed to save Template!", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Puts an existing template into edit mode and marks the model dirty. The name and output
    ''' template are locked because both save paths skip the duplicate-name check while the name box
    ''' is disabled.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
        EnableDisableForm(True)
        EnableDisableRecordIndicator()
        _dataModel.SetDirty(True)
        txtCommonTemplateName.Enabled = False
        cboOutputTemplate.Enabled = False
    End Sub

    Private Function ValidateCommonTemplateName() As Boolean
        Try
            Dim rm As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

            Dim txt As String = txtCommonTemplateName.Text
            ' Any of these punctuation characters in the name makes it invalid. An empty name
            ' passes here, because IsSavableAsDraft reports a missing name separately.
            Dim idx As Integer = txt.IndexOfAny(New Char() {"."c, ";"c, "!"c, ","c, "@"c, "#"c, "$"c, "%"c, "^"c, "&"c, "*"c, "+"c, "="c, "/"c, "\"c, "?"c, "'"c, "|"c, ":"c, "<"c, ">"c, "`"c, "~"c, """"c})

            If HelperModule.IsNothingOrEmptyString(txt) = False AndAlso idx <> -1 Then
                ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(rm.GetString("E01000010"), "Common Template Name"))
                Return False
            End If

        Catch ex As Exception

            ' If building the resource manager or reading the message fails, the name is treated
            ' as valid.
            Return True

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Collects every draft-save problem into one message so the user sees them together. A name
    ''' with forbidden characters returns at once, after ValidateCommonTemplateName has shown its
    ''' own error. If an exception is caught, the function ends without an explicit return, so it
    ''' gives False.
    ''' </summary>
    Private Function IsSavableAsDraft() As Boolean
        Try
            Dim msg As String = String.Empty


            If _dataModel.OutputTemplateName = "" Then
                msg = msg & MsgReader.GetString("E10000035") & vbNewLine


            End If

            If _dataModel.CommonTemplateName = "" Then
                msg = msg & MsgReader.GetString("E10000073") & vbNewLine


            End If
            If Not ValidateCommonTemplateName() Then Return False

            ' DO NOT ALLOW SAVE IF DUPLICATE NAME EXISTS
            If txtCommonTemplateName.Enabled = True And (File.Exists(Path.Combine(CommonTemplateTextDraftFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension) Or File.Exists(Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)) Then
                ' The duplicate check uses the same enabled-name-box rule as the full save and
                ' searches both folders.
                msg = msg & MsgReader.GetString("E10000034") & vbNewLine


            End If
            If msg.Trim() = String.Empty Then
                Return True
            Else
                ZALVALIXExceptionManager.LogAndShowError("Error on Save as Draft : ", msg)
                Return False
            End If
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Failed to save Template!", ex.Message)


        End Try

    End Function
    ''' <summary>
    ''' Saves the current edits to the draft folder without the mapping and MTS checks of a full
    ''' save. A template that was not a draft passes its final-folder path as the old location.
    ''' </summary>
    Private Sub btnSaveAsDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAsDraft.Click
        If IsSavableAsDraft() = False Then Exit Sub

        Dim OldFilePath As String = ""
        If _dataModel.IsDraft = False Then
            OldFilePath = (Path.Combine(CommonTemplateTextFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension)
        End If


        ' _isNew is saved so it can be restored if the write fails. After a draft save it is
        ' False, so a later full save is logged as a modification.
        Dim wasNew As Boolean = _isNew
        _dataModel.IsDraft = True

        _dataModel.ApplyEdit()

        _isNew = False ' Save as Draft= isnew always False 

        prepareForSave()
        Try
            _dataModel.SaveToFile2(Path.Combine(CommonTemplateTextDraftFolder, txtCommonTemplateName.Text) & CommonTemplateFileExtension, OldFilePath)
        Catch
            ' Restores IsDraft to True only if the template was already a draft, because
            ' OldFilePath is left empty in that case. The exception is then rethrown out of this
            ' handler.
            _dataModel.IsDraft = (OldFilePath = "")
            _isNew = wasNew
            Throw
        End Try

        MessageBox.Show(MsgReader.GetString("E10000044"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ContainerForm.ShowDraftView()
    End Sub

    ''' <summary>
    ''' Swaps Xobj and YObj through ByRef and moves the grid's current cell one row up or down to
    ''' follow the moved entry. The grid's last row is never a move target. For example, with 5
    ''' rows, Down from index 2 moves to index 3, Down from index 3 stops because 3 + 2 = 5, and
    ''' nothing moves while index 4 is current.
    ''' </summary>
    Private Sub SelectGridRow(ByVal row As GridRow, ByVal grid As DataGridView, ByRef Xobj As Object, ByRef YObj As Object)
        Try

            If grid.CurrentRow Is Nothing Or grid.Rows.Count <= 0 Or grid.CurrentRow.Index + 1 = grid.Rows.Count Then Exit Sub

            If row = GridRow.Up Then
                If grid.CurrentRow.Index = 0 Then Exit Sub
                grid.CurrentCell = grid.Item(0, grid.CurrentRow.Index - 1)
            Else
                If grid.CurrentRow.Index + 2 = grid.Rows.Count Then Exit Sub
                grid.CurrentCell = grid.Item(0, grid.CurrentRow.Index + 1)
            End If

            ' List-change events are turned off during the swap so the grid is not redrawn halfway
            ' through. A single ResetBindings afterwards shows both entries in their new places.
            bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
            Dim TempX As Object = Xobj
            Xobj = YObj
            YObj = TempX
            bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
            bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try


    End Sub


    ''' <summary>
    ''' Passes the current filter and the one above it to SelectGridRow. If taking either entry
    ''' throws, for example above the first row, the error is swallowed and nothing moves.
    ''' </summary>
    Private Sub btnFilterSettingsUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterSettingsUp.Click
        Try

            SelectGridRow(GridRow.Up, dgvFilterSettings, _dataModel.Filters(dgvFilterSettings.CurrentRow.Index), _dataModel.Filters(dgvFilterSettings.CurrentRow.Index - 1))
        Catch ex As Exception

        End Try
    End Sub
    Private Sub btnFilterSettingsDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterSettingsDown.Click
        Try

            ' Each Down handler passes the current entry and the one below it. Errors while taking
            ' the entries are swallowed, as in the Up handlers.
            SelectGridRow(GridRow.Down, dgvFilterSettings, _dataModel.Filters(dgvFilterSettings.CurrentRow.Index), _dataModel.Filters(dgvFilterSettings.CurrentRow.Index + 1))
        Catch ex As Exception
        End Try
    End Sub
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
    Private Sub btnStringManipulationRowUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringManipulationRowUp.Click
        Try
            ' Same up-move pattern as the other grids, applied to the string manipulation entries.
            SelectGridRow(GridRow.Up, dgvStringManipulation, _dataModel.StringManipulations(dgvStringManipulation.CurrentRow.Index), _dataModel.StringManipulations(dgvStringManipulation.CurrentRow.Index - 1))
        Catch ex As Exception
        End Try
    End Sub
End Class
