' Handles clicks on the control's settings grids and checks the form's input fields. Each delete
' handler follows the same path: it accepts only a click on a delete button cell, asks for
' confirmation, removes the matching item from a list on _dataModel, and then refreshes
' bindingSrcCommonTemplateTextDetailCollection. Each Validate function shows one warning, moves
' focus to the control at fault and returns False at the first problem it finds.
' ValidateMandatoryField calls them in a fixed order and stops at the first failure. The Enter
' handlers of the second and third duplicate reference combo boxes warn early about the ordering
' and distinctness rules that ValidateTxnReferenceFields enforces.
Imports System.Data.SqlServerCe
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Configuration

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

    ''' <summary>
    ''' Passes the string manipulation item under the current row and the item below it to
    ''' SelectGridRow with GridRow.Down.
    ''' </summary>
    Private Sub btnStringManipulationRowDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringManipulationRowDown.Click
        ' If there is no current row, or the current row is the last one and the collection
        ' rejects Index + 1, an exception is raised. The empty Catch absorbs it, so the click does
        ' nothing.
        Try
            SelectGridRow(GridRow.Down, Me.dgvStringManipulation, Me._dataModel.StringManipulations(Me.dgvStringManipulation.CurrentRow.Index), Me._dataModel.StringManipulations(Me.dgvStringManipulation.CurrentRow.Index + 1))
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub dgvFilterSettings_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFilterSettings.CellContentClick
        Try
            ' A RowIndex of -1 is the column header row, and only column 0 holds the delete
            ' button. Or evaluates both sides, which is harmless here because both are plain
            ' comparisons.
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then
                Exit Sub
            Else
                ' A delete button cell whose Value is Nothing shows no button, so a click there is
                ' ignored.
                If dgvFilterSettings.Rows(e.RowIndex).Cells("dgvBtnDelete").Value Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim result As DialogResult

            ' The looked-up message text is formatted with the setting label and the one-based row
            ' number, so clicking grid row 0 shows row 1. Button2 (No) is the default, so pressing
            ' Enter does not delete.
            result = System.Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Filter Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                ' The grid row index is used directly as the index into _dataModel.Filters, so the
                ' grid rows must stay in the same order as that list.
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
                Me._dataModel.Filters.RemoveAt(e.RowIndex)
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
                ' After notifications are turned back on, ResetBindings(False) makes the bound
                ' controls re-read every item once, so the removed row disappears. False signals
                ' that only values changed, not the schema.
                Me.bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            ' A failure anywhere in the handler, including the lookup or the removal, is shown to
            ' the user instead of escaping the event.
            System.Windows.Forms.MessageBox.Show(ex.Message(), "Generate Common Transaction Template", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Follows the same delete path as the filter grid, but removes from
    ''' _dataModel.TranslatorSettings and checks the dgvTranslatorBtnDelete cell.
    ''' </summary>
    Private Sub dgvTranslator_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTranslator.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then
                Exit Sub
            Else
                If dgvTranslator.Rows(e.RowIndex).Cells("dgvTranslatorBtnDelete").Value Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim result As DialogResult

            result = System.Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Translation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
                ' The clicked row index must line up with the position in TranslatorSettings.
                ' Notifications are suppressed only around this removal.
                Me._dataModel.TranslatorSettings.RemoveAt(e.RowIndex)
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
                Me.bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message(), "Generate Common Transaction Template", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same delete path, targeting _dataModel.EditableSettings and the
    ''' dgvEditableBtnDelete cell.
    ''' </summary>
    Private Sub dgvEditable_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEditable.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then
                Exit Sub
            Else
                If dgvEditable.Rows(e.RowIndex).Cells("dgvEditableBtnDelete").Value Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim result As DialogResult

            result = System.Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Editable Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
                ' If the user answers No, nothing is removed and the bindings are left as they
                ' are.
                Me._dataModel.EditableSettings.RemoveAt(e.RowIndex)
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
                Me.bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message(), "Generate Common Transaction Template", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same delete path, targeting _dataModel.LookupSettings and the dgvLookupBtnDelete
    ''' cell.
    ''' </summary>
    Private Sub dgvLookup_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLookup.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then
                Exit Sub
            Else
                If dgvLookup.Rows(e.RowIndex).Cells("dgvLookupBtnDelete").Value Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim result As DialogResult

            result = System.Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Lookup Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
                ' The removal goes straight to the model list, and the later ResetBindings call
                ' brings the grid up to date.
                Me._dataModel.LookupSettings.RemoveAt(e.RowIndex)
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
                Me.bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message(), "Generate Common Transaction Template", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same delete path, targeting _dataModel.CalculatedFields and the
    ''' dgvCalculatedBtnDelete cell.
    ''' </summary>
    Private Sub dgvCalculated_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvCalculated.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then
                Exit Sub
            Else
                If dgvCalculated.Rows(e.RowIndex).Cells("dgvCalculatedBtnDelete").Value Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim result As DialogResult

            result = System.Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Calculation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
                ' The index shown in the confirmation is e.RowIndex + 1, but the item removed is
                ' at e.RowIndex.
                Me._dataModel.CalculatedFields.RemoveAt(e.RowIndex)
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
                Me.bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message(), "Generate Common Transaction Template", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same delete path, targeting _dataModel.StringManipulations, the same list that
    ''' the row-down button reorders.
    ''' </summary>
    Private Sub dgvStringManipulation_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvStringManipulation.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then
                Exit Sub
            Else
                If dgvStringManipulation.Rows(e.RowIndex).Cells("dgvStringManipulationBtnDelete").Value Is Nothing Then
                    Exit Sub
                End If
            End If

            Dim result As DialogResult

            result = System.Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "String Manipulation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = False
                ' After this removal, the row-down handler's Index + 1 refers to the shifted list.
                Me._dataModel.StringManipulations.RemoveAt(e.RowIndex)
                Me.bindingSrcCommonTemplateTextDetailCollection.RaiseListChangedEvents = True
                Me.bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message(), "Generate Common Transaction Template", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Passes only when some item is chosen in cboEnclosureChar. Any chosen item is accepted, and
    ''' its value is not inspected.
    ''' </summary>
    Private Function ValidateEnclosureCharacter() As Boolean
        If Me.cboEnclosureChar.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000072"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboEnclosureChar.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks the empty case first so that Convert.ToInt32 never sees an empty string. For example,
    ''' "0" or "-3" fails the second check and "1" passes.
    ''' </summary>
    Private Function ValidateSampleStartingCharacter() As Boolean
        If Me.txtStartingChar.Number = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000071"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtStartingChar.Focus()
            Return False
        ElseIf Convert.ToInt32(txtStartingChar.Number) <= 0 Then
            MessageBox.Show(MsgReader.GetString("E10000075"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtStartingChar.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the same empty-then-positive pattern as ValidateSampleStartingCharacter. For example,
    ''' "5" passes, while "" and "0" fail with different messages.
    ''' </summary>
    Private Function ValidateLengthOfCharacterTransaction() As Boolean
        If Me.txtLenOfChar.Number = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000070"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtLenOfChar.Focus()
            Return False
        ElseIf Convert.ToInt32(txtLenOfChar.Number) <= 0 Then
            MessageBox.Show(MsgReader.GetString("E10000076"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtLenOfChar.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' First requires a chosen delimiter. If the chosen text is "Other", it also requires a custom
    ''' delimiter in txtOtherDelimiter.
    ''' </summary>
    Private Function ValidateDelimiterCharacter() As Boolean
        If cboDelimiter.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000069"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDelimiter.Focus()
            Return False
        End If

        ' Matches the displayed combo text exactly, so the check depends on the item being spelled
        ' "Other".
        If Me.cboDelimiter.Text = "Other" Then
            ' The value is trimmed, so a custom delimiter made only of spaces counts as blank and
            ' is rejected.
            If Me.txtOtherDelimiter.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E10000068"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtOtherDelimiter.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Requires both separators to be chosen and different from each other. It may then ask for
    ''' confirmation before returning True.
    ''' </summary>
    Private Function ValidateNumberSetting() As Boolean
        If Me.cboDecimalSep.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000046"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboDecimalSep.Focus()
            Return False
        ElseIf Me.cboThousandSep.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000067"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboThousandSep.Focus()
            Return False
        ElseIf Me.cboDecimalSep.Text = "." And Me.cboThousandSep.Text = "." Or Me.cboDecimalSep.Text = "," And Me.cboThousandSep.Text = "," Then
            MessageBox.Show(MsgReader.GetString("E02000070"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboDecimalSep.Focus()
            Return False
        ElseIf Me.cboDecimalSep.Text = "." Or Me.cboDecimalSep.Text = "," Then
            ' The prompt appears only when rdoCents is checked. Otherwise any separator pair that
            ' reached this branch is accepted.
            If Me.rdoCents.Checked Then
                If MessageBox.Show(MsgReader.GetString("E10000047"), "Generate Common Transaction Template", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    Me.cboDecimalSep.Focus()
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Requires both the date type and the date separator combo boxes to have a selection. It
    ''' checks them in that order and stops at the first missing one.
    ''' </summary>
    Private Function ValidateDateSetting() As Boolean
        If Me.cboDateType.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000066"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboDateType.Focus()
            Return False
        ElseIf Me.cboDateSep.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000065"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboDateSep.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks only that the trimmed text is non-blank. The range is not checked here, but
    ''' ValidateTransactionStartRow later converts this value to an integer.
    ''' </summary>
    Private Function ValidateHeaderRow() As Boolean
        If Me.txtHeaderRowNo.Number.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E10000064"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtHeaderRowNo.Focus()
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Must run after ValidateHeaderRow, because the third branch converts txtHeaderRowNo.Number
    ''' and would throw on an empty value.
    ''' </summary>
    Private Function ValidateTransactionStartRow() As Boolean
        If Me.txtTransactionStartRow.Number.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E10000063"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtTransactionStartRow.Focus()
            Return False
        ElseIf Convert.ToInt32(Me.txtTransactionStartRow.Number) < 1 Then
            MessageBox.Show(MsgReader.GetString("E10000062"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtTransactionStartRow.Focus()
            Return False
        ElseIf CInt(Me.txtTransactionStartRow.Number) <= Convert.ToInt32(Me.txtHeaderRowNo.Number) Then
            MessageBox.Show(MsgReader.GetString("E02000160"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtTransactionStartRow.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares with String.Empty without trimming, unlike ValidateHeaderRow. Only a truly empty
    ''' value is rejected.
    ''' </summary>
    Private Function ValidateSampleRow() As Boolean
        If Me.txtSampleRow.Number = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000061"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtSampleRow.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs when focus enters the second reference combo box. If the first combo box has no items,
    ''' there is nothing to pick, so no check is made.
    ''' </summary>
    Private Sub cboDuplicateTxnRefField2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDuplicateTxnRefField2.Enter
        If cboDuplicateTxnRefField1.Items.Count = 0 Then Exit Sub
        ' A blank first field sends focus back to it, so the fields are filled in order.
        If Me.cboDuplicateTxnRefField1.Text.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E02000170"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboDuplicateTxnRefField1.Focus()
        Else
            ' This is a plain comparison without Trim. The same texts are compared again, trimmed,
            ' in ValidateTxnReferenceFields.
            If Me.cboDuplicateTxnRefField1.Text = Me.cboDuplicateTxnRefField2.Text Then
                MessageBox.Show(MsgReader.GetString("E02000180"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField2.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The third field requires both earlier fields to be filled. Each failing condition shows its
    ''' own warning when focus enters.
    ''' </summary>
    Private Sub cboDuplicateTxnRefField3_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDuplicateTxnRefField3.Enter
        If cboDuplicateTxnRefField1.Items.Count = 0 Then Exit Sub
        If Me.cboDuplicateTxnRefField1.Text.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E02000170"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboDuplicateTxnRefField1.Focus()
        Else
            If Me.cboDuplicateTxnRefField2.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E02000200"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField2.Focus()
            Else
                ' The two duplicate checks are independent Ifs, not ElseIfs. If all three fields
                ' read "X", both warnings appear one after the other.
                If Me.cboDuplicateTxnRefField1.Text = Me.cboDuplicateTxnRefField3.Text Then
                    MessageBox.Show(MsgReader.GetString("E02000210"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.cboDuplicateTxnRefField3.Focus()
                End If
                If Me.cboDuplicateTxnRefField2.Text = Me.cboDuplicateTxnRefField3.Text Then
                    MessageBox.Show(MsgReader.GetString("E02000220"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.cboDuplicateTxnRefField3.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only an empty combo text fails. The text is not checked against the items in the list.
    ''' </summary>
    Private Function ValidateOutputTemplate() As Boolean
        If Me.cboOutputTemplate.Text = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000035"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.cboOutputTemplate.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Focus goes to the browse button, not the file name box, so the user is led to pick the file.
    ''' </summary>
    Private Function ValidateSourceFile() As Boolean
        If Me.txtSourceFileName.Text = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000028"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.btnBrowseSourceFile.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs every check in order and returns False at the first failure. The user therefore sees
    ''' one warning at a time, and focus is on the control to correct.
    ''' </summary>
    Private Function ValidateMandatoryField() As Boolean
        If Not ValidateOutputTemplate() Then
            Return False
        End If

        If Not ValidateSourceFile() Then
            Return False
        End If


        ' The rdoDelimited radio button chooses between two sets of row and character checks. The
        ' header row is validated before the transaction start row because the latter depends on
        ' it.
        If Me.rdoDelimited.Checked Then
            If Not ValidateSampleStartingCharacter() Then
                Return False
            End If

            If Not ValidateLengthOfCharacterTransaction() Then
                Return False
            End If
        Else
            If Not ValidateSampleRow() Then
                Return False
            End If

            If Not ValidateHeaderRow() Then
                Return False
            End If

            If Not ValidateTransactionStartRow() Then
                Return False
            End If
        End If

        ' The enclosure character is required only when chkFixedWidth is not checked. The
        ' delimiter check below runs in both cases.
        If Not Me.chkFixedWidth.Checked Then
            If Not ValidateEnclosureCharacter() Then
                Return False
            End If
        End If

        If Not ValidateDelimiterCharacter() Then
            Return False
        End If

        If Not ValidateNumberSetting() Then
            Return False
        End If

        If Not ValidateDateSetting() Then
            Return False
        End If

        ' The reference field and advise record checks come last, after all the layout and format
        ' settings have passed.
        If Not ValidateTxnReferenceFields() Then
            Return False
        End If

        If Not ValidateCharsPerAdviseRecord() Then
            Return False
        End If

        If Not ValidateAdviseRecordDelimiter() Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Enforces that a filled reference field needs the previous field filled and must differ from
    ''' the earlier fields. All three fields blank passes, and so does only field 1 filled.
    ''' </summary>
    Private Function ValidateTxnReferenceFields() As Boolean
        ' If the first combo box has no items, the reference fields cannot be used, so the check
        ' passes.
        If Me.cboDuplicateTxnRefField1.Items.Count = 0 Then Return True

        ' Field 3 is checked before field 2. For example, field 1 "A", field 2 blank and field 3
        ' "B" fails here with focus on field 2.
        If Me.cboDuplicateTxnRefField3.Text.Trim <> "" Then
            If Me.cboDuplicateTxnRefField2.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E02000200"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField2.Focus()
                Return False
            End If
            ' The comparisons are trimmed, so "A" and " A " count as the same field.
            If Me.cboDuplicateTxnRefField3.Text.Trim = Me.cboDuplicateTxnRefField2.Text.Trim Then
                MessageBox.Show(MsgReader.GetString("E02000220"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField2.Focus()
                Return False
            End If
            ' Focus goes to field 1 here, while the matching Enter handler focuses field 3.
            If Me.cboDuplicateTxnRefField3.Text.Trim = Me.cboDuplicateTxnRefField1.Text.Trim Then
                MessageBox.Show(MsgReader.GetString("E02000210"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField1.Focus()
                Return False
            End If
        End If


        ' Field 1 is compared with field 2 only when field 2 is filled. A lone field 1 never
        ' reaches a comparison.
        If Me.cboDuplicateTxnRefField2.Text.Trim <> "" Then
            If Me.cboDuplicateTxnRefField1.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E02000170"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField1.Focus()
                Return False
            End If
            If Me.cboDuplicateTxnRefField1.Text.Trim = Me.cboDuplicateTxnRefField2.Text.Trim Then
                MessageBox.Show(MsgReader.GetString("E02000180"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cboDuplicateTxnRefField1.Focus()
                Return False
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' Applies only when rdoIRTMSCharPos is checked. AndAlso skips reading the text box otherwise.
    ''' </summary>
    Private Function ValidateCharsPerAdviseRecord() As Boolean
        ' Only an empty value fails. A value such as "0" passes, because there is no range check.
        If rdoIRTMSCharPos.Checked AndAlso Me.txtNoOfCharsPerAdviseRecord.Number = "" Then
            System.Windows.Forms.MessageBox.Show(MsgReader.GetString("E02000270"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtNoOfCharsPerAdviseRecord.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Applies only when rdoIRTMSDelimiter is checked. The text is not trimmed, so a delimiter made
    ''' only of spaces passes.
    ''' </summary>
    Private Function ValidateAdviseRecordDelimiter() As Boolean
        If rdoIRTMSDelimiter.Checked AndAlso Me.txtAdviseRecordDelimiter.Text = "" Then
            System.Windows.Forms.MessageBox.Show(MsgReader.GetString("E02000280"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtAdviseRecordDelimiter.Focus()
            Return False
        Else
            Return True
        End If
    End Function

End Class
