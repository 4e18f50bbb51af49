' Pre-save checks for the Excel common template detail screen, all reading the shared _dataModel
' and the output template currently selected in bsOutputTemplate. The reference-field, record-type
' and mapping checks return True when the model passes; on failure they show the problem to the
' user themselves and return False, so a caller only needs the Boolean. The sample-value type
' checks depend on the cboDateSep and cboDateType texts and on the model's decimal and thousand
' separators, so those must hold their final values before verifying. getOutputFileFormat supplies
' the format string that decides which record-type rules apply. The rest handles the close prompt,
' per-control binding errors and grid data errors.
Imports System.ComponentModel
Imports ZALVALIX.Magic.MasterTemplate
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.Magic.FileFormat
Imports ZALVALIX.Magic.CommonTemplate

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

    ''' <summary>
    ''' Collects every reference-field rule broken, rather than stopping at the first, and shows
    ''' them together in one logged error. Field 2 requires field 1, field 3 requires both 1 and 2,
    ''' and no two filled fields may be equal after trimming.
    ''' </summary>
    Private Function ValidateReferenceFields() As Boolean
        ' Left at its default of False, so when the Catch block runs the method reports failure
        ' without an explicit assignment.
        Dim bReturn As Boolean
        Dim strError As String = String.Empty

        Try
            ' With no model, no error is collected and the method returns True.
            If Not _dataModel Is Nothing Then
                With _dataModel
                    ' Rules for field 2 apply only when it has a value; an empty field 2 with a
                    ' filled field 1 is accepted.
                    If Not IsNothingOrEmptyString(.ReferenceField2) Then
                        If IsNothingOrEmptyString(.ReferenceField1) Then
                            strError = strError & MsgReader.GetString("E02000170") & vbCrLf
                        End If

                        ' Trim is reached only when both fields are filled. Example: field 1 "ABC"
                        ' and field 2 " ABC " trim to the same text and add E02000180.
                        If Not (IsNothingOrEmptyString(.ReferenceField1) Or IsNothingOrEmptyString(.ReferenceField2)) Then
                            If .ReferenceField1.Trim = .ReferenceField2.Trim Then
                                strError = strError & MsgReader.GetString("E02000180") & vbCrLf
                            End If
                        End If
                    End If

                    ' When field 3 is filled while fields 1 and 2 are both empty, E02000170 and
                    ' E02000200 are both added. If field 2 is filled and field 1 is empty,
                    ' E02000170 ends up in the text twice, once from each block.
                    If Not IsNothingOrEmptyString(.ReferenceField3) Then
                        If IsNothingOrEmptyString(.ReferenceField1) Then
                            strError = strError & MsgReader.GetString("E02000170") & vbCrLf
                        End If

                        If IsNothingOrEmptyString(.ReferenceField2) Then
                            strError = strError & MsgReader.GetString("E02000200") & vbCrLf
                        End If

                        If Not (IsNothingOrEmptyString(.ReferenceField1) Or IsNothingOrEmptyString(.ReferenceField3)) Then
                            If .ReferenceField1.Trim = .ReferenceField3.Trim Then
                                strError = strError & MsgReader.GetString("E02000210") & vbCrLf
                            End If
                        End If

                        If Not (IsNothingOrEmptyString(.ReferenceField2) Or IsNothingOrEmptyString(.ReferenceField3)) Then
                            If .ReferenceField2.Trim = .ReferenceField3.Trim Then
                                strError = strError & MsgReader.GetString("E02000220") & vbCrLf
                            End If
                        End If
                    End If
                End With
            End If

            ' An empty message means no rule fired; otherwise the whole vbCrLf-separated list goes
            ' to the exception manager in one call.
            If strError = String.Empty Then
                bReturn = True
            Else
                ZALVALIXExceptionManager.LogAndShowError("Error on Reference Field Setting : ", strError)
                bReturn = False
            End If
        Catch ex As Exception
            ' Any exception is reported in a message box and the method then returns False through
            ' bReturn.
            MessageBox.Show("Error saving Common Template : " & ex.Message.ToString, "ValidateReferenceFields", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Checks that one mapped source field's sample value can be read as the bank field's data
    ''' type, and shows a message box on mismatch. Types other than NUMBER, CURRENCY and DATETIME,
    ''' and a bank field with no DataType, always pass.
    ''' </summary>
    Private Function ValidateTypeOfMappedFields(ByVal _objMapBankField As MapBankField, ByVal objCusValue As MapSourceField) As Boolean
        Dim strFields As String = String.Empty
        Dim strMessage As String = String.Empty 'To show message
        Dim decTemp As Decimal = 0
        Dim dateTemp As Date = Date.Today

        If _objMapBankField.DataType Is Nothing Then
            Return True
        End If

        ' ToUpper makes the match case-insensitive, so "Number" and "number" both go to the
        ' decimal check.
        Select Case _objMapBankField.DataType.ToUpper
            Case "NUMBER", "CURRENCY"
                'Replace all '"' with nothing.
                If Not objCusValue.SourceFieldValue Is Nothing Then
                    ' Double and single quotes are removed before parsing, so a sample like
                    ' "1,234.50" in quotes is tested as 1,234.50. A Nothing value leaves strFields
                    ' empty, and the empty string is what gets checked.
                    strFields = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                End If

                ' Parsing uses the separators stored on the model, not those in the combo boxes,
                ' so the model must already reflect the user's choice.
                If Not IsDecimalDataType(strFields, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, decTemp) Then
                    strMessage = ("Field type '" & _objMapBankField.BankField & "' and '" & objCusValue.SourceFieldName & "' do not match.")
                End If

            Case "DATETIME"
                If Not objCusValue.SourceFieldValue Is Nothing Then
                    strFields = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                    ' Only the "<Space>" separator strips spaces. "No Space" and every other
                    ' separator leave the value as is. Example: "12 05 2020" with "<Space>" is
                    ' checked as "12052020".
                    If cboDateSep.Text <> "No Space" Then
                        If cboDateSep.Text = "<Space>" Then
                            strFields = strFields.Replace(" ", "")
                        End If
                    End If
                End If

                ' Unlike the decimal branch, this check reads the separator and date type straight
                ' from the combo box texts.
                If Not IsDateDataType(strFields, cboDateSep.Text, cboDateType.Text, _dataModel.IsZerosInDate) Then
                    strMessage = ("Field type '" & _objMapBankField.BankField & "' and '" & objCusValue.SourceFieldName & "' do not match.")
                End If
        End Select

        If strMessage <> String.Empty Then
            MessageBox.Show(strMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' Returns True exactly when no mismatch message was built.
        Return strMessage = String.Empty
    End Function

    ''' <summary>
    ''' For the iFTS2MultiLineFormat and OMAKASEFormat outputs, each record-type bank field whose
    ''' mapped value is not already the expected letter must have a translator setting that turns it
    ''' into that letter. Example: Record Type-P mapped to "1" passes only if a translator setting
    ''' for "Record Type-P" has BankValue "P" (any case). A field with an empty mapped value passes,
    ''' and other formats pass without checks.
    ''' </summary>
    Private Function VerifyRecordTypeIndicators() As Boolean
        Dim isRecordIndicatorPExisted As Boolean = False
        Dim strOutputFileFormat As String = getOutputFileFormat()

        If strOutputFileFormat = iFTS2MultiLineFormat.OutputFormatString Then
            For Each objMapBankField In _dataModel.MapBankFields
                ' The flag is reset before each record-type block so that a match found for one
                ' bank field cannot satisfy another.
                isRecordIndicatorPExisted = False
                If objMapBankField.BankField.Equals("Record Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not IsNothingOrEmptyString(objMapBankField.MappedValues) Then
                        If Not "P".Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            ' Stops at the first matching translator setting. Settings for the
                            ' same bank field with other bank values are skipped, not rejected.
                            For Each objTranslatorSetting In _dataModel.TranslatorSettings
                                If objTranslatorSetting.BankFieldName.Equals("Record Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "P".Equals(objTranslatorSetting.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        isRecordIndicatorPExisted = True
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Returns on the first untranslated record type, so only one error is
                            ' shown even when several fail.
                            If Not isRecordIndicatorPExisted Then
                                MessageBox.Show("Bank Field 'Record Type-P' is not 'P'.Please translate the 'Record Type-P'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If

                isRecordIndicatorPExisted = False
                If objMapBankField.BankField.Equals("Record Type-W", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not IsNothingOrEmptyString(objMapBankField.MappedValues) Then
                        If Not "W".Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            For Each objTranslatorSetting In _dataModel.TranslatorSettings
                                If objTranslatorSetting.BankFieldName.Equals("Record Type-W", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "W".Equals(objTranslatorSetting.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        isRecordIndicatorPExisted = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not isRecordIndicatorPExisted Then
                                MessageBox.Show("Bank Field 'Record Type-W' is not 'W'.Please translate the 'Record Type-W'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If

                isRecordIndicatorPExisted = False
                If objMapBankField.BankField.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not IsNothingOrEmptyString(objMapBankField.MappedValues) Then
                        If Not "I".Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            For Each objTranslatorSetting In _dataModel.TranslatorSettings
                                If objTranslatorSetting.BankFieldName.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "I".Equals(objTranslatorSetting.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        isRecordIndicatorPExisted = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not isRecordIndicatorPExisted Then
                                MessageBox.Show("Bank Field 'Record Type-I' is not 'I'.Please translate the 'Record Type-I'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        ElseIf strOutputFileFormat = OMAKASEFormat.OutputFormatString Then
            ' This format checks File Type-P and Record Type-I but has no W rule.
            For Each objMapBankField In _dataModel.MapBankFields
                isRecordIndicatorPExisted = False
                If objMapBankField.BankField.Equals("File Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not IsNothingOrEmptyString(objMapBankField.MappedValues) Then
                        If Not "P".Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            For Each objTranslatorSetting In _dataModel.TranslatorSettings
                                If objTranslatorSetting.BankFieldName.Equals("File Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "P".Equals(objTranslatorSetting.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        isRecordIndicatorPExisted = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not isRecordIndicatorPExisted Then
                                MessageBox.Show("Bank Field 'File Type-P' is not 'P'.Please translate the 'File Type-P'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If

                isRecordIndicatorPExisted = False
                If objMapBankField.BankField.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not IsNothingOrEmptyString(objMapBankField.MappedValues) Then
                        If Not "I".Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            For Each objTranslatorSetting In _dataModel.TranslatorSettings
                                If objTranslatorSetting.BankFieldName.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "I".Equals(objTranslatorSetting.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        isRecordIndicatorPExisted = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not isRecordIndicatorPExisted Then
                                MessageBox.Show("Bank Field 'Record Type-I' is not 'I'.Please translate the 'Record Type-I'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        Else
            Return True
        End If

        Return True
    End Function

    Private Function VerifyCrossMapping(ByVal sourceField As String, ByVal currentMapBankField As MapBankField) As Boolean
        Dim indexStartP As Integer = 0
        Dim indexStartW As Integer = 0
        Dim indexStartI As Integer = 0
        Dim indexStartConsolidate As Integer = 0
        Dim intCurrentIndex As Integer = 0
        Dim intCountMapBankFields As Integer = _dataModel.MapBankFields.Count
        Dim recordTypeStartAt As Integer = 0
        Dim consolidateFieldStartAt As Integer = 0

        ' Assumes an output template is selected. Unlike getOutputFileFormat, nothing here checks
        ' for a missing current item.
        Dim objMasterTemplateList As MasterTemplateList = CType(bsOutputTemplate.Current, MasterTemplateList)
        Dim outputFormat As String = objMasterTemplateList.OutputFormat
        ' IndexOf gives -1 when the field is not in the list. That index is then below every real
        ' section start.
        intCurrentIndex = _dataModel.MapBankFields.IndexOf(currentMapBankField)
        indexStartP = GetRecordTypeStartIndex(outputFormat, "P")
        indexStartW = GetRecordTypeStartIndex(outputFormat, "W")
        indexStartI = GetRecordTypeStartIndex(outputFormat, "I")

        consolidateFieldStartAt = GetRecordTypeStartIndex(outputFormat, "Consolidate Field")

        ' The position where the consolidate field begins accepts any source, whatever its prefix.
        If intCurrentIndex = consolidateFieldStartAt Then
            Return True
        End If

        If sourceField.StartsWith("P-Field") Then
            If indexStartW = -1 Then
                If intCurrentIndex < indexStartP Or intCurrentIndex >= indexStartI Then
                    Return False
                End If
            Else
                If intCurrentIndex < indexStartP Or intCurrentIndex >= indexStartW Then
                    Return False
                End If
            End If
        ElseIf sourceField.StartsWith("W-Field") Then
            ' Without a W section, W-prefixed sources are not restricted at all.
            If indexStartW = -1 Then
                Return True
            End If
            If intCurrentIndex < indexStartW Or intCurrentIndex >= indexStartI Then
                Return False
            End If
        ElseIf sourceField.StartsWith("I-Field") Then
            If intCurrentIndex < indexStartI Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks the whole model before saving. For multi-line outputs, the record-type bank fields
    ''' must be mapped to the indicator values held on the model. Then every NUMBER, CURRENCY or
    ''' DATETIME bank field's mapped sample values must parse as that type. A single message box
    ''' reports the result at the end.
    ''' </summary>
    Private Function VerifyMapping() As Boolean
        Dim strFields As String = String.Empty
        Dim strMessage As String = String.Empty 'To show message
        Dim decTemp As Decimal = 0
        Dim dateTemp As Date = Date.Today
        Dim PI As String = ""
        Dim WI As String = ""
        Dim II As String = ""
        Dim strOutputFileFormat As String = getOutputFileFormat()
        Dim objCommonTemplateExcelDetail = _dataModel

        ' Turns empty or Nothing indicators into "" so that Equals below can be called on them.
        ' With an empty indicator, a Nothing mapped value still fails, because "".Equals(Nothing)
        ' is False.
        PI = IIf(IsNothingOrEmptyString(objCommonTemplateExcelDetail.PIndicator), "", objCommonTemplateExcelDetail.PIndicator)
        WI = IIf(IsNothingOrEmptyString(objCommonTemplateExcelDetail.WIndicator), "", objCommonTemplateExcelDetail.WIndicator)
        II = IIf(IsNothingOrEmptyString(objCommonTemplateExcelDetail.IIndicator), "", objCommonTemplateExcelDetail.IIndicator)

        For Each objMapBankField In _dataModel.MapBankFields
            ' Here the bank field names are matched exactly, with case, while the value comparison
            ' ignores case. Example: PIndicator "P" with mapped value "p" passes.
            If strOutputFileFormat = iFTS2MultiLineFormat.OutputFormatString Or strOutputFileFormat = OMAKASEFormat.OutputFormatString Then
                If (objMapBankField.BankField = "Record Type-P") Then
                    If Not PI.Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                        strMessage = "Bank Field 'Record Type-P' must be Mapped to Correct Record Indicator Field in the Source File!"
                        ' An indicator mismatch stops the loop at once, so no type checks run for
                        ' this field or any later one.
                        Exit For
                    End If
                End If

                If (objMapBankField.BankField = "Record Type-I") Then
                    If Not II.Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                        strMessage = "Bank Field 'Record Type-I' must be Mapped to Correct Record Indicator Field in the Source File!"
                        Exit For
                    End If
                End If

                ' Only iFTS2MultiLineFormat has a W record, so OMAKASEFormat skips this check.
                If strOutputFileFormat = iFTS2MultiLineFormat.OutputFormatString Then
                    If (objMapBankField.BankField = "Record Type-W") Then
                        If Not WI.Equals(objMapBankField.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            strMessage = "Bank Field 'Record Type-W' must be Mapped to Correct Record Indicator Field in the Source File!"
                            Exit For
                        End If
                    End If
                End If

            End If

            If objMapBankField.DataType Is Nothing Then
                Continue For
            End If

            Select Case objMapBankField.DataType.ToUpper
                Case "NUMBER", "CURRENCY"
                    ' Several source fields on a numeric bank field need the user's confirmation.
                    ' Answering No returns False at once, and any error found on earlier fields is
                    ' then never shown.
                    If objMapBankField.MappedSourceFields.Count > 1 Then
                        Dim msg As String = String.Format("BankField: '{0}' is mapped to more than one source fields. Do you want to continue?", objMapBankField.BankField)
                        If (MessageBox.Show(msg, "Confirm", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No) Then
                            Return False
                        End If
                    End If
                    For Each objCusValue In objMapBankField.MappedSourceFields
                        'Replace all '"' with nothing.
                        strFields = String.Empty
                        If Not IsNothingOrEmptyString(objCusValue.SourceFieldValue) Then
                            strFields = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                        End If

                        If Not IsDecimalDataType(strFields, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, decTemp) Then
                            ' strMessage is only ever overwritten, never appended, so when several
                            ' values fail, only the last failure found is reported.
                            strMessage = String.Format(MsgReader.GetString("E02010030"), objMapBankField.BankField, objCusValue.SourceFieldName)
                        End If
                    Next

                Case "DATETIME"
                    For Each objCusValue In objMapBankField.MappedSourceFields
                        strFields = String.Empty
                        If Not IsNothingOrEmptyString(objCusValue.SourceFieldValue) Then
                            strFields = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                        End If

                        ' Same space handling as in ValidateTypeOfMappedFields: only the "<Space>"
                        ' separator removes spaces before parsing.
                        If cboDateSep.Text <> "No Space" Then
                            If cboDateSep.Text = "<Space>" Then
                                strFields = strFields.Replace(" ", "")
                            End If
                        End If

                        If Not IsDateDataType(strFields, cboDateSep.Text, cboDateType.Text, _dataModel.IsZerosInDate) Then
                            strMessage = String.Format(MsgReader.GetString("E02010030"), objMapBankField.BankField, objCusValue.SourceFieldName)
                        End If
                    Next

            End Select
        Next

        If strMessage <> String.Empty Then
            MessageBox.Show(strMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        Return strMessage = String.Empty
    End Function

    ''' <summary>
    ''' Returns True when the caller should stay on this screen: the user cancelled, or the data
    ''' failed the savability check. Otherwise it returns False, normally after switching
    ''' ContainerForm back to its view. New and draft models are saved through the draft button
    ''' handler; existing non-draft models go through the full save.
    ''' </summary>
    Friend Shadows Function ConfirmBeforeCloseAndCancel() As Boolean
        If _dataModel Is Nothing Then
            ' With no model loaded there is nothing to save, so the view is switched without
            ' asking.
            ContainerForm.ShowView()
        Else
            If _dataModel.IsDirty Then
                Select Case MessageBox.Show(MsgReader.GetString("E10000033"), "Generate Common Transaction Template", MessageBoxButtons.YesNoCancel)
                    Case Windows.Forms.DialogResult.Yes 'Save
                        If _isNew Then
                            'Save As draft
                            If (Not IsSavableAsDraft()) Then
                                Return True
                            End If
                            btnSaveAsDraft_Click(Nothing, Nothing)
                            ContainerForm.ShowView()

                        Else
                            If _dataModel.IsDraft Then
                                If (Not IsSavableAsDraft()) Then
                                    Return True
                                End If
                                btnSaveAsDraft_Click(Nothing, Nothing)
                                ContainerForm.ShowView()
                            Else
                                If (Not IsDataSavable()) Then
                                    Return True
                                End If
                                btnSave_Click(Nothing, Nothing)
                                ' The view switches only if the model is still savable after
                                ' btnSave_Click. If it is not, the screen stays open, yet the
                                ' function still returns False.
                                If _dataModel.IsSavable Then
                                    ContainerForm.ShowView()
                                End If
                            End If
                        End If

                    Case Windows.Forms.DialogResult.No 'Don't Save
                        ContainerForm.ShowView()

                    Case Windows.Forms.DialogResult.Cancel 'Cancel
                        Return True

                End Select
            Else
                ContainerForm.ShowView()
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' After any of the listed controls is validated, asks the current detail record, through
    ''' IDataErrorInfo, for the error on each property bound to that control and shows it beside the
    ''' control. ErrorProvider clears the icon when the returned text is empty.
    ''' </summary>
    Private Sub Control_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTemplateName.Validated, cboOutputTemplate.Validated, txtEndCol.Validated, txtStartCol.Validated, cboWorksheet.Validated, txtAdviceDelimiter.Validated, txtAdviceChar.Validated, cboDateType.Validated, cboDateSep.Validated, cboThousandSep.Validated, cboDecimalSep.Validated, txtSource.Validated, txtHeaderAtRow.Validated, txtTransactionStartRow.Validated, txtSampleRowNo.Validated
        Dim _currentData As ZALVALIX.Magic.CommonTemplate.CommonTemplateExcelDetail

        Dim ctl As Control = CType(sender, Control)

        ' Uses the current item of bsDetailCollection, so the error shown reflects whichever
        ' record the binding source points at, not necessarily _dataModel.
        _currentData = CType(bsDetailCollection.Current, CommonTemplate.CommonTemplateExcelDetail)

        Dim bndsupport As Binding
        For Each bndsupport In ctl.DataBindings
            ' Only active bindings are queried. The indexer is keyed by the bound property name
            ' from BindingMemberInfo.
            If bndsupport.IsBinding Then
                Dim objValidating As IDataErrorInfo

                objValidating = _currentData
                ErrorProvider1.SetError(ctl, objValidating(bndsupport.BindingMemberInfo.BindingField))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the OutputFormat of the selected master template, or "" when none is selected. An
    ''' empty string matches no known format, so format-specific checks are skipped. With no Catch,
    ''' exceptions still reach the caller.
    ''' </summary>
    Private Function getOutputFileFormat() As String

        Dim strOutputFileFormat As String = ""
        Try
            If Not bsOutputTemplate.Current Is Nothing Then
                Dim _itemSelected As ZALVALIX.Magic.MasterTemplate.MasterTemplateList
                _itemSelected = CType(bsOutputTemplate.Current, ZALVALIX.Magic.MasterTemplate.MasterTemplateList)
                strOutputFileFormat = _itemSelected.OutputFormat
            End If
        Finally

        End Try
        Return strOutputFileFormat
    End Function

    ''' <summary>
    ''' Handling this event keeps the grid from showing its default error dialog for values it
    ''' cannot convert or commit; the error is dropped without a message.
    ''' </summary>
    Private Sub dgvEditable_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvEditable.DataError
        e.Cancel = True
    End Sub

End Class
