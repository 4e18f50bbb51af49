' Validation and save gating for the SWIFT template editor control, checking the bound _dataModel
' and its child collections before a template is written. CanSaveCleanData is the main gate: it
' re-validates the model, applies an MTS-specific W-record rule through IsValidMTSCommonTemplate
' and IsWTranslated, checks mandatory fields, gathers every entity error in ShowValidationError,
' then copies radio-button state into the model, commits the edit and runs mapping verification.
' IsDataSavable wraps that gate with a duplicate-name check against both the final and draft
' folders. IsSavableAsDraft is a lighter check that only looks at names. Control_Validated and
' ValidateAllControls push the model's per-property messages into ErrorProvider1.
Imports System.Xml.XPath

Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports CRE = ZALVALIX.Magic.CommonTemplate
Imports ZALVALIX.Magic.FileFormat
Imports ZALVALIX.Magic.MasterTemplate
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Resources

Partial Public Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

#Region "Member Variables"

#End Region


#Region "Private Methods"
    ''' <summary>
    ''' Full-save gate: the duplicate-file check runs only after CanSaveCleanData passes, so
    ''' validation messages always come before the duplicate warning.
    ''' </summary>
    Private Function IsDataSavable() As Boolean
        If CanSaveCleanData() Then
            ' The check applies only while the name box is enabled. A file counts as a duplicate
            ' in either folder, so a name already used by a draft also blocks a final save. The
            ' path is Combine(folder, name) with the extension appended, e.g. name "ABC" gives
            ' "<SwiftFolder>\ABC" followed by CommonTemplateFileExtension.
            If txtSwiftTemplateName.Enabled And _
              (File.Exists(System.IO.Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension) Or _
               File.Exists(System.IO.Path.Combine(SwiftDraftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)) Then
                MessageBox.Show(MsgReader.GetString("E10000034"), "Duplicate")
                Return False
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Draft-save check: only the output template name, the SWIFT template name and a duplicate
    ''' file are checked here. The full entity validation in ShowValidationError is not run, so
    ''' incomplete templates can still be saved as drafts.
    ''' </summary>
    Private Function IsSavableAsDraft() As Boolean
        ' Messages are accumulated one per line so the user sees every draft problem in a single
        ' dialog, not just the first.
        Dim errorMsg As String = String.Empty
        If _dataModel.OutputTemplateName = "" Then
            errorMsg &= MsgReader.GetString("E10000035") & vbNewLine
        End If
        If _dataModel.SwiftTemplateName = "" Then
            errorMsg &= MsgReader.GetString("E10000036") & vbNewLine
        End If

        ' Called before the duplicate check, which reads txtSwiftTemplateName.Text directly rather
        ' than the model's name.
        ValidateSwiftTemplateName()
        ' Same two-folder duplicate test as IsDataSavable, with the folders checked in the
        ' opposite order. Either match adds the message.
        If txtSwiftTemplateName.Enabled And _
          (File.Exists(System.IO.Path.Combine(SwiftDraftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension) Or _
           File.Exists(System.IO.Path.Combine(SwiftFolder, txtSwiftTemplateName.Text) & CommonTemplateFileExtension)) Then
            errorMsg &= MsgReader.GetString("E10000037") & vbNewLine
        End If
        ' Trim makes a string holding only line breaks count as no error.
        If errorMsg.Trim() = String.Empty Then
            Return True
        Else
            ' On failure the collected text is both logged and shown, and False stops the draft
            ' save.
            ZALVALIXExceptionManager.LogAndShowError("Error on Save as Draft : ", errorMsg)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Refreshes the error icon for one control from the model's IDataErrorInfo indexer. It is
    ''' wired to the name box's Validated event and is also called directly by ValidateAllControls
    ''' with e as Nothing, which is harmless because e is never read.
    ''' </summary>
    Private Sub Control_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSwiftTemplateName.Validated
        Dim ctl As Control = CType(sender, Control)
        'update the ErrorProvider with the returned error message
        For Each b As Binding In ctl.DataBindings
            ' Only active bindings are looked up. The message always comes from _dataModel's
            ' indexer, keyed by the binding's field name, even if the control is bound elsewhere.
            ' An empty message clears the icon through ErrorProvider.SetError.
            If b.IsBinding Then
                Dim err As IDataErrorInfo = _dataModel
                Me.ErrorProvider1.SetError(ctl, err(b.BindingMemberInfo.BindingField))
            End If
        Next

    End Sub
    ''' <summary>
    ''' Walks the control tree depth-first so that every leaf control gets its error icon refreshed.
    ''' </summary>
    Private Sub ValidateAllControls(ByVal ctl As Control)
        Dim subctl As Control

        ' A control that has children is only recursed into and is never passed to
        ' Control_Validated itself. Only leaf controls get their bindings checked.
        For Each subctl In ctl.Controls
            'if the control has children
            If subctl.Controls.Count > 0 Then
                'enumerate that sub control
                ValidateAllControls(subctl)
            Else
                Control_Validated(subctl, Nothing)
            End If
            'looping recursively through all of the other controls
        Next
    End Sub

    ''' <summary>
    ''' Copies the radio-button choices into the model just before commit, because these flags are
    ''' read from the radio buttons rather than through data binding.
    ''' </summary>
    Private Sub prepareForSave()



        ' Each flag of a pair is set on its own, so the model holds exactly what the UI shows. If
        ' neither button in a pair is checked, both flags become False.
        _dataModel.IsAmountInCents = rdoCents.Checked
        _dataModel.IsAmountInDollars = rdoDollars.Checked
        _dataModel.IsFilterConditionAND = rdoFilterSettingAND.Checked
        _dataModel.IsFilterConditionOR = rdoFilterSettingOR.Checked
        _dataModel.IsAdviceRecordForEveryRow = rdoIRTMSEveryRow.Checked
        _dataModel.IsAdviceRecordAfterCharacter = rdoIRTMSCharPos.Checked
        _dataModel.IsAdviceRecordDelimited = rdoIRTMSDelimiter.Checked

    End Sub

    ''' <summary>
    ''' Builds one combined message from the model's own Error text and from each child collection,
    ''' then adds type checks and duplicate checks on the filter rows. It returns True only when
    ''' nothing was collected. The first non-blank message goes into sbError and every later one
    ''' into sbWarning. Both are shown together, with the first message at the top.
    ''' </summary>
    Private Function ShowValidationError() As Boolean
        Dim model As IDataErrorInfo
        Dim modelErrors As String
        Dim sbError As New StringBuilder
        Dim sbWarning As New StringBuilder

        'get all the errors of the SwiftTemplate entity
        model = _dataModel
        ' Error is the aggregate message from the model's IDataErrorInfo, which holds several
        ' messages separated by line breaks. _dataModel.Validate() in CanSaveCleanData runs before
        ' this, so the text is current.
        modelErrors = model.Error
        If Not IsNothingOrEmptyString(modelErrors) Then
            ' Blank pieces produced by the split are skipped by the Trim checks below, so empty
            ' lines never reach the output.
            Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
            For Each msg As String In errorarray
                ' Once sbError holds a message, it stays non-empty, so every following message in
                ' the method is routed to sbWarning.
                If sbError.Length > 0 Then
                    If msg.Trim.Length > 0 Then
                        sbWarning.AppendLine(String.Format("{0}", msg))
                    End If
                Else
                    If msg.Trim.Length > 0 Then
                        sbError.AppendLine(String.Format("{0}", msg))
                    End If
                End If
            Next

        End If


        'get all the errors of the RowFilters child entities
        For Each row As RowFilter In _dataModel.Filters
            ' Each filter row is read through its own IDataErrorInfo. Its messages are prefixed
            ' with the row's Sequence, e.g. "Filter Setting (Position: 3) - ..." for the row with
            ' Sequence 3.
            model = row
            modelErrors = model.Error
            ' The outer test picks the branch once per row. The inner test in the first branch
            ' still matters, because the first message of this row fills sbError and the rest of
            ' the row's messages then go to sbWarning.
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "Filter Setting (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "Filter Setting (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "Filter Setting (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If

            ' Rows with a missing operator, type or value skip the type checks. Continue For also
            ' skips the duplicate checks further down for that row. Or evaluates all three tests,
            ' which is harmless because each is a plain Nothing comparison.
            If Nothing Is row.FilterOperator Or Nothing Is row.FilterType Or Nothing Is row.FilterValue Then
                Continue For
            End If
            ' The operator is uppercased before matching, so "> and <" is treated as the range
            ' operator "> AND <".
            Select Case row.FilterOperator.ToUpper
                Case "> AND <", "> AND <=", ">= AND <", ">= AND <="


                    'For filter operator of range, filter value should contains 2 values separated by the delimiter "||"
                    Dim includedValues As String() = Regex.Split(row.FilterValue.Trim(), Regex.Escape("||"))

                    ' Any count other than two is rejected with E10000040. For example,
                    ' "10||20||30" gives three parts and "10" gives one, and both are rejected.
                    If includedValues.Length = 2 Then 'it is required to contain only TWO values

                        'check data type
                        If row.FilterType.ToUpper = "NUMERIC" Then
                            Dim dec As Decimal
                            For Each val As String In includedValues
                                ' Each bound is parsed with the template's own decimal and
                                ' thousand separators. Each bad bound adds its own message, so
                                ' "a||b" produces two E10000038 lines.
                                If Not IsDecimalDataType(val, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, dec) Then
                                    If sbError.Length > 0 Then
                                        sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000038"), row.Sequence, val))
                                    Else
                                        sbError.AppendLine(String.Format(MsgReader.GetString("E10000038"), row.Sequence, val))
                                    End If
                                End If
                            Next
                        ElseIf row.FilterType.ToUpper = "DATE" Then
                            Dim dte As Date
                            For Each val As String In includedValues
                                ' Dates are parsed with the template's date separator, date type
                                ' and zero-in-date setting. The parsed value in dte is discarded,
                                ' because only the pass or fail result is used.
                                If Not IsDateDataType(val, _dataModel.DateSeparator, _dataModel.DateType, dte, _dataModel.IsZeroInDate) Then
                                    If sbError.Length > 0 Then
                                        sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000039"), row.Sequence, val))
                                    Else
                                        sbError.AppendLine(String.Format(MsgReader.GetString("E10000039"), row.Sequence, val))
                                    End If
                                End If
                            Next
                        End If

                    Else

                        'Display warning message when filter value contains more than two values.
                        If sbError.Length > 0 Then
                            sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000040"), row.Sequence))
                        Else
                            sbError.AppendLine(String.Format(MsgReader.GetString("E10000040"), row.Sequence))
                        End If

                    End If

                ' Any non-range operator is treated as single-valued: the whole FilterValue is
                ' type-checked as one value. Filter types other than NUMERIC and DATE are not
                ' checked at all.
                Case Else

                    'check data type
                    If row.FilterType.ToUpper = "NUMERIC" Then
                        Dim dec As Decimal
                        If Not IsDecimalDataType(row.FilterValue, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, dec) Then
                            If sbError.Length > 0 Then
                                sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000038"), row.Sequence, row.FilterValue))
                            Else
                                sbError.AppendLine(String.Format(MsgReader.GetString("E10000038"), row.Sequence, row.FilterValue))
                            End If
                        End If
                    ElseIf row.FilterType.ToUpper = "DATE" Then
                        Dim dte As Date
                        If Not IsDateDataType(row.FilterValue, _dataModel.DateSeparator, _dataModel.DateType, dte, _dataModel.IsZeroInDate) Then
                            If sbError.Length > 0 Then
                                sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000039"), row.Sequence, row.FilterValue))
                            Else
                                sbError.AppendLine(String.Format(MsgReader.GetString("E10000039"), row.Sequence, row.FilterValue))
                            End If
                        End If
                    End If

            End Select

            ' Runs for every row that reached this point, so a duplicated filter reports E10000041
            ' at each position that the collection flags.
            If _dataModel.Filters.IsDuplicateRowFilter(row) Then
                If sbError.Length > 0 Then
                    sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000041"), row.Sequence))
                Else
                    sbError.AppendLine(String.Format(MsgReader.GetString("E10000041"), row.Sequence))
                End If
            End If

            ' E10000042 includes the filter field name, so the user can see which field has more
            ' than one filter of the same type.
            If _dataModel.Filters.hasDuplicateFilterType(row) Then
                If sbError.Length > 0 Then
                    sbWarning.AppendLine(String.Format(MsgReader.GetString("E10000042"), row.Sequence, row.FilterField))
                Else
                    sbError.AppendLine(String.Format(MsgReader.GetString("E10000042"), row.Sequence, row.FilterField))
                End If
            End If

        Next

        'get all the errors of the MapBankFields child entities
        For Each row As MapBankField In _dataModel.MapBankFields
            ' Map rows follow the same first-message-to-sbError pattern as the filter rows, with a
            ' "Map (Position: n) -" prefix. No extra type checks apply here.
            model = row
            modelErrors = model.Error
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "Map (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "Map (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "Map (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If


        Next

        'get all the errors of the TranslatorSettings child entities
        For Each row As TranslatorSetting In _dataModel.TranslatorSettings
            ' Translator rows use the same pattern with a "Translation" prefix.
            model = row
            modelErrors = model.Error
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "Translation (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "Translation (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "Translation (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If
        Next

        'get all the errors of the EditableSettins child entities
        For Each row As EditableSetting In _dataModel.EditableSettings
            ' Editable-setting rows use the same pattern with an "Editable Setting" prefix.
            model = row
            modelErrors = model.Error
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "Editable Setting (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "Editable Setting (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "Editable Setting (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If
        Next

        'get all the errors of the LookupSetting child entities
        For Each row As LookupSetting In _dataModel.LookupSettings
            ' Lookup rows use the same pattern with a "Lookup Setting" prefix.
            model = row
            modelErrors = model.Error
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "Lookup Setting (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "Lookup Setting (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "Lookup Setting (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If
        Next

        'get all the errors of the CalculatedFields child entities
        For Each row As CalculatedField In _dataModel.CalculatedFields
            ' Calculated-field rows use the same pattern with a "Calculation" prefix.
            model = row
            modelErrors = model.Error
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "Calculation (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "Calculation (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "Calculation (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If
        Next

        'get all the errors of the StringManipulations child entities
        For Each row As StringManipulation In _dataModel.StringManipulations
            ' String-manipulation rows use the same pattern. The sbError prefix has two spaces
            ' before "(Position", while the sbWarning prefix has one.
            model = row
            modelErrors = model.Error
            If sbError.Length = 0 Then
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If sbError.Length > 0 Then
                            If msg.Trim.Length > 0 Then
                                sbWarning.AppendLine(String.Format("{0} {1}", "String Manipulation (Position: " & row.Sequence & ") -", msg))
                            End If
                        Else
                            If msg.Trim.Length > 0 Then
                                sbError.AppendLine(String.Format("{0} {1}", "String Manipulation  (Position: " & row.Sequence & ") -", msg))
                            End If
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(modelErrors) Then
                    Dim errorarray As String() = modelErrors.Split(System.Environment.NewLine)
                    For Each msg As String In errorarray
                        If msg.Trim.Length > 0 Then
                            sbWarning.AppendLine(String.Format("{0} {1}", "String Manipulation (Position: " & row.Sequence & ") -", msg))
                        End If
                    Next
                End If
            End If
        Next

        ' Error icons on every leaf control are refreshed whether or not errors were found, so the
        ' form matches the dialog shown below.
        ValidateAllControls(Me)

        ' Warnings block the save as well, so any collected message of either kind makes this
        ' return False.
        If sbError.ToString() = String.Empty AndAlso sbWarning.ToString() = String.Empty Then
            Return True
        Else
            ' The extra vbNewLine places a blank line between the first message and the rest.
            ZALVALIXExceptionManager.LogAndShowError("Error", sbError.ToString & vbNewLine & sbWarning.ToString)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ordered gate for a full save; every step must pass before the next runs. Validate refreshes
    ''' the model's error state, the MTS rule and mandatory fields are checked next, then the full
    ''' error report, and only then is the edit committed and the mapping verified.
    ''' </summary>
    Private Function CanSaveCleanData() As Boolean

        'validate the object
        _dataModel.Validate()

        'show error if any
        If _dataModel.OutputTemplateName.Contains("MTS") AndAlso (Not IsValidMTSCommonTemplate()) Then
            MessageBox.Show("Not all 'W/H Tax No.' fields are mapped or translated! Please ensure to map/translate all (W1, W2, W3) 'W/H Tax No.' fields.", "Generate Common Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'validate mandatory fields
        If Not ValidateMandatoryField() Then
            ' A False result stops the save here, so ShowValidationError and the commit are not
            ' reached.
            Return False
        End If

        ' prepareForSave runs only after validation passes, so the radio states are copied only
        ' when a commit follows.
        If ShowValidationError() Then
            'prepare the object for saving
            prepareForSave()

            'validate 
            Dim isdirty As Boolean = _dataModel.IsDirty
            _dataModel.ApplyEdit()
            _dataModel.SetDirty(isdirty)

            'check if verification required
            If Not VerifyMapping() Then
                Return False
            End If
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Checks the MTS rule for the W1, W2 and W3 records. A record's "Record Type W" field and its
    ''' "W/H Tax No." field each count as present when they have a mapped source field or a matching
    ''' translator setting. Among the records whose record type is present, the tax number must be
    ''' present in all of them or in none.
    ''' </summary>
    Private Function IsValidMTSCommonTemplate() As Boolean
        Dim w1Record As Boolean
        Dim w1RecordType As Boolean
        Dim w2Record As Boolean
        Dim w2RecordType As Boolean
        Dim w3Record As Boolean
        Dim w3RecordType As Boolean
        Dim mapbankField As MapBankField
        ' Fixed positions in MapBankFields, as the inline comments label them. The collection must
        ' have at least 70 entries for index 69 to exist.
        mapbankField = _dataModel.MapBankFields(14) 'W1 Record Type W
        Dim mapbankField2 As MapBankField
        mapbankField2 = _dataModel.MapBankFields(15) 'W1 W/H Tax No.
        Dim mapbankField3 As MapBankField
        mapbankField3 = _dataModel.MapBankFields(41) 'W2 Record Type W
        Dim mapbankField4 As MapBankField
        mapbankField4 = _dataModel.MapBankFields(42) 'W2 W/H Tax No.
        Dim mapbankField5 As MapBankField
        mapbankField5 = _dataModel.MapBankFields(68) 'W3 Record Type W
        Dim mapbankField6 As MapBankField
        mapbankField6 = _dataModel.MapBankFields(69) 'W3 W/H Tax No.

        'Map
        If mapbankField.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", True) Then
            w1RecordType = True
        End If
        If mapbankField2.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", False) Then
            w1Record = True
        End If

        If mapbankField3.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", True) Then
            w2RecordType = True
        End If
        If mapbankField4.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", False) Then
            w2Record = True
        End If

        If mapbankField5.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", True) Then
            w3RecordType = True
        End If
        If mapbankField6.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", False) Then
            w3Record = True
        End If
        ' Example: if all three record types are present and only the W1 and W2 tax numbers are,
        ' the mix is partial and the result is False. If none of the three tax numbers is present,
        ' the result is True.
        If w1RecordType And w2RecordType And w3RecordType Then
            If w1Record And w2Record And w3Record Then
                Return True
            ElseIf Not w1Record And Not w2Record And Not w3Record Then
                Return True
            Else
                Return False
            End If
        ElseIf w1RecordType And w2RecordType And Not w3RecordType Then
            If (w1Record And w2Record) OrElse (Not w1Record And Not w2Record) Then
                Return True
            Else
                Return False
            End If
        ElseIf w1RecordType And w3RecordType And Not w2RecordType Then
            If (w1Record And w3Record) OrElse (Not w1Record And Not w3Record) Then
                Return True
            Else
                Return False
            End If
        ElseIf w2RecordType And w3RecordType And Not w1RecordType Then
            If (w2Record And w3Record) OrElse (Not w2Record And Not w3Record) Then
                Return True
            Else
                Return False
            End If
        Else
            'Only one wRecord is mapped
            Return True
        End If

    End Function
    ''' <summary>
    ''' Looks for a translator setting whose BankFieldName exactly matches a built name. For
    ''' example, wRec "W2" with isRecordType True looks for "W2-Record Type-W", and with False looks
    ''' for "W2-W/H Tax No.".
    ''' </summary>
    Private Function IsWTranslated(ByVal wRec As String, ByVal isRecordType As Boolean) As Boolean

        If _dataModel.TranslatorSettings.Count > 0 Then

            For Each item As TranslatorSetting In _dataModel.TranslatorSettings

                If isRecordType Then
                    ' Equals is an ordinal, case-sensitive comparison, so the name must match
                    ' exactly, including the hyphens and spacing.
                    If item.BankFieldName.Equals(String.Format("{0}-Record Type-W", wRec)) Then
                        Return True
                    End If
                Else
                    If item.BankFieldName.Equals(String.Format("{0}-W/H Tax No.", wRec)) Then
                        Return True
                    End If
                End If

            Next
        End If
        ' Reached when there are no translator settings or none match. The loop returns at the
        ' first match.
        Return False
    End Function

#End Region
End Class
