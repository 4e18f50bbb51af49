' Lets the user take one sample line from a source file, checks the whole template before it is
' saved, and handles leaving the screen while there are unsaved edits. The Retrieve button writes
' the chosen line into the data model's SampleRow and then refreshes the binding source. For
' record-type formats the sample comes from the model itself. Otherwise the sample comes from the
' file, either a numbered line or a character slice of the first line. ShowValidationError gathers
' the IDataErrorInfo errors of the model and of each child collection, adds its own checks on
' filter values, and shows everything in one message.
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.CommonTemplate

Imports System.ComponentModel

Imports System.Text.RegularExpressions

Imports ZALVALIX.MAGIC.FileFormat

Imports System.Data.SqlServerCe

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase


    ''' <summary>
    ''' Allows only semicolon, Tab and Backspace in the sample row box; marking any other key as
    ''' handled stops it from reaching the text.
    ''' </summary>
    Private Sub txtSampleRowData_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSampleRowData.KeyPress

        If e.KeyChar <> ";" AndAlso e.KeyChar <> vbTab AndAlso e.KeyChar <> vbBack Then
            e.Handled = True
        End If


    End Sub

    ''' <summary>
    ''' The sample is kept only when isSampleRowExist is set. Any path that reads nothing usable
    ''' leaves SampleRow as an empty string: a row number past the end of the file, neither radio
    ''' button checked, or a read error. An early Exit Sub on failed validation leaves SampleRow as
    ''' it was.
    ''' </summary>
    Private Sub btnRetrieve_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRetrieve.Click
        Dim isSampleRowExist As Boolean = False
        Dim sampleRowData As String = ""
        Try
            If ValidateSourceFile() = False Then Exit Sub

            ' Record-type formats build their sample from the model's transaction set, so the
            ' source file is not opened on this path.
            If IsFileFormatUsingRecordTypes() Then

                If Not ValidateSampleRow() _
                    OrElse Not ValidateFieldsForFormatsWithRecordTypes() Then Exit Sub

                sampleRowData = _dataModel.PopulateSampleTransactionSet()
                isSampleRowExist = True
            Else
                Dim rowIndex As Integer = 1
                Dim fs As System.IO.FileStream = Nothing
                Dim sr As System.IO.StreamReader = Nothing
                ' The encoding is detected from the file, but it is used only when the model has
                ' no definition file name. When a definition file is set, the reader always uses
                ' UTF-8.
                Dim fileEncoding As System.Text.Encoding = HelperModule.GetFileEncoding(txtSourceFileName.Text)

                ' FileShare.ReadWrite lets the file be read even while another process has it open
                ' for writing.
                fs = New System.IO.FileStream(txtSourceFileName.Text, _
                                                    System.IO.FileMode.Open, _
                                                    System.IO.FileAccess.Read, _
                                                    System.IO.FileShare.ReadWrite)
                If HelperModule.IsNothingOrEmptyString(_dataModel.DefinitionFileName) Then
                    sr = New System.IO.StreamReader(fs, fileEncoding)
                Else
                    sr = New System.IO.StreamReader(fs, System.Text.Encoding.UTF8)
                End If

                ' An Exit Sub inside this Try still runs the Finally block, so the reader and
                ' stream are closed on every path out.
                Try
                    ' The row number is 1-based. For example, with txtSampleRow set to 3, ReadLine
                    ' runs three times and the loop stops with the third line in sampleRowData. If
                    ' the file has only two lines, the loop ends with the flag still False.
                    If rdoCarriageReturn.Checked Then
                        If Not ValidateSampleRow() Then Exit Sub

                        'Go find the row number
                        While Not sr.EndOfStream
                            'get the row
                            sampleRowData = sr.ReadLine()
                            'get the row number from the file and compare
                            If (Convert.ToInt32(txtSampleRow.Number) = rowIndex) Then
                                isSampleRowExist = True

                                Exit While
                            End If
                            rowIndex += 1
                        End While
                    ElseIf rdoDelimited.Checked Then

                        ' Both the starting character and the length must pass validation before
                        ' the first line is cut.
                        If Not ValidateSampleStartingCharacter() _
                            OrElse Not ValidateLengthOfCharacterTransaction() Then Exit Sub


                        'just fill
                        ' In delimited mode only the first line of the file is used as the
                        ' sample.
                        sampleRowData = sr.ReadLine()
                        ' The starting character is 1-based, so 1 is subtracted. For example, a
                        ' start of 5 and a length of 10 gives Substring(4, 10), which is
                        ' characters 5 to 14. A line that is too short, or an empty file where
                        ' ReadLine returns Nothing, throws here. The Catch below logs that error
                        ' and leaves the sample empty.
                        sampleRowData = sampleRowData.Substring(Convert.ToInt32(txtStartingChar.Number) - 1, Convert.ToInt32(txtLenOfChar.Number))
                        isSampleRowExist = True
                    End If
                Catch ex As Exception
                    ' The reading error is shown here and not passed on, so the code after this
                    ' block still runs and stores an empty sample row.
                    ZALVALIXExceptionManager.LogAndShowError("Error reading Source file.", ex.Message)
                Finally
                    If sr IsNot Nothing Then sr.Close()
                    If fs IsNot Nothing Then fs.Close()
                End Try
            End If

            ' Comparison operators share one precedence level and are evaluated left to right, so
            ' this reads as (_dataModel Is Nothing) = False.
            If _dataModel Is Nothing = False Then
                If isSampleRowExist Then
                    _dataModel.SampleRow = sampleRowData
                Else

                    _dataModel.SampleRow = ""

                End If
                ' ResetBindings(False) tells bound controls to reread their values, not the
                ' schema, so the new SampleRow appears on screen.
                bindingSrcCommonTemplateTextDetailCollection.ResetBindings(False)
            End If
        Catch ex As MagicException
            ' MagicException has to be caught before the general Exception. Both branches show the
            ' message the same way.
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.ToString, "")
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.ToString, "")
        End Try
    End Sub

    'Refer to GenerateCTT_00003 UI design.
    'Field for Customer value is as follows:
    '1. P_Indicator
    '2. P_ColumnNumber
    '3. W_Indicator
    '4. W_ColumnNumber
    '5. I_Indicator
    '6. I_ColumnNumber
    Private Function GetCustomerValueWithRecordTypes(ByVal lineText As String, _
                                                     ByVal recordType As String, _
                                                     ByVal sDelimiter As String) _
                                                     As List(Of String)
        ' Splits one line into fields using the delimiter and the enclosure character chosen on
        ' screen, then returns the full field list to the caller.
        Dim aryFields As New List(Of String)
        Dim columnNumber As Integer = 0
        Dim enclosureChar As String

        Dim bEnclosureCharFound As Boolean = False
        Dim res As String = ""

        'get enclosure char
        If Not (cboEnclosureChar.Text = "None") Then
            ' Any enclosure choice other than "None" or the single-quote entry falls through to a
            ' double quote, Chr(34).
            enclosureChar = IIf(cboEnclosureChar.Text = "Single Quote(')", "'", Chr(34))
            bEnclosureCharFound = IsEnclosedValueFound(lineText, enclosureChar)

            aryFields.AddRange(HelperModule.Split(lineText, sDelimiter, enclosureChar, True))
        Else
            aryFields.AddRange(HelperModule.Split(lineText, sDelimiter, Nothing, True))
        End If

        ' The record type is compared with the untrimmed text of each indicator box, and the first
        ' match wins. That match sets the 1-based column number and the trimmed indicator text for
        ' that record type.
        Select Case recordType
            Case PIndicatorTextBox.Text
                columnNumber = PColumnNumberBox.Number
                res = PIndicatorTextBox.Text.Trim()
            Case WIndicatorTextBox.Text
                columnNumber = WColumnNumberBox.Number
                res = WIndicatorTextBox.Text.Trim()
            Case IIndicatorTextBox.Text
                columnNumber = IColumnNumberBox.Number
                res = IIndicatorTextBox.Text.Trim()
        End Select

        'if number of fields is greater than column number then
        If aryFields.Count > columnNumber Then
            If aryFields(columnNumber - 1) = res Then
                Return aryFields
            Else
                Return aryFields
            End If
        Else
            Return aryFields
        End If
    End Function


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The Boolean result is ignored here. Cancel relies only on the prompt and on the view
        ' switch inside the function.
        ConfirmBeforeCloseAndCancel()
    End Sub

    ''' <summary>
    ''' Returns True when the user must stay on this screen: they chose Cancel, or they chose Yes
    ''' but the template cannot be saved in its current state. Returns False when the view has been
    ''' switched or a save was started.
    ''' </summary>
    Friend Function ConfirmBeforeCloseAndCancel() As Boolean

        ' With no data model there is nothing to lose, so the screen goes back to the view right
        ' away.
        If _dataModel Is Nothing Then
            ContainerForm.ShowView()
            Return False
        End If

        If _dataModel.IsDirty = True Then
            ' The prompt offers Yes to save, No to discard and Cancel to stay. The message text is
            ' read from the message resource by its code.
            Dim result As DialogResult = MessageBox.Show(MsgReader.GetString("E10000033"), "Generate Common Transaction Template", MessageBoxButtons.YesNoCancel)
            If result = DialogResult.Yes Then
                ' A new template, or an existing draft, is saved through the draft path, which
                ' only needs IsSavableAsDraft. A finished template has to pass IsDataSavable and
                ' uses the normal save.
                If _isNew Then
                    If IsSavableAsDraft() = False Then Return True
                    btnSaveAsDraft_Click(Nothing, Nothing)
                Else
                    If _dataModel.IsDraft Then
                        If IsSavableAsDraft() = False Then Return True
                        btnSaveAsDraft_Click(Nothing, Nothing)
                    Else
                        If IsDataSavable() = False Then Return True
                        btnSave_Click(Nothing, Nothing)
                    End If
                End If
            ElseIf result = DialogResult.No Then
                ' No throws away the unsaved edits and goes back to the view without saving.
                ContainerForm.ShowView()
            ElseIf result = DialogResult.Cancel Then
                Return True
            End If
        Else
            ContainerForm.ShowView()
        End If
        Return False
    End Function

    ' Function: Handles Validation event of all Controls.
    ' Effect will be exhibited only on Action Control, e.g. Textboxes
    Private Sub Control_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtCommonTemplateName.Validated
        ' The event arguments are never read, so ValidateAllControls can pass Nothing. For each
        ' active binding, the error provider shows the model's IDataErrorInfo message for the
        ' bound property. An empty message clears the error icon.
        Dim ctl As Control = sender
        Dim b As Binding
        For Each b In ctl.DataBindings
            If b.IsBinding = True Then
                ' The implicit cast assumes the data model implements IDataErrorInfo.
                Dim errorInfo As IDataErrorInfo = _dataModel
                ErrorProvider1.SetError(ctl, errorInfo(b.BindingMemberInfo.BindingField))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first. Only leaf controls, those with no child controls, are
    ''' passed to Control_Validated. Bindings placed directly on a container that has children are
    ''' not checked.
    ''' </summary>
    Private Sub ValidateAllControls(ByVal ctl As Control)
        Dim c As Control

        For Each c In ctl.Controls
            If c.Controls.Count > 0 Then
                'Recursive call for child controls
                ValidateAllControls(c)
            Else
                Control_Validated(c, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies option buttons, check boxes and combo-box text into the model so it matches the
    ''' screen before saving. Each pair of option buttons is stored as two separate flags.
    ''' </summary>
    Private Sub prepareForSave()
        'store the binary and boolean options
        _dataModel.IsCarriageReturn = rdoCarriageReturn.Checked
        _dataModel.IsDelimited = rdoDelimited.Checked
        _dataModel.IsAmountInCents = rdoCents.Checked
        _dataModel.IsAmountInDollars = rdoDollars.Checked
        _dataModel.IsFilterConditionAND = rdoFilterSettingAND.Checked
        _dataModel.IsFilterConditionOR = rdoFilterSettingOR.Checked

        _dataModel.IsAdviceRecordForEveryRow = rdoIRTMSEveryRow.Checked
        _dataModel.IsAdviceRecordAfterCharacter = rdoIRTMSCharPos.Checked
        _dataModel.IsAdviceRecordDelimited = rdoIRTMSDelimiter.Checked

        _dataModel.IsFixedWidthFile = chkFixedWidth.Checked

        _dataModel.DateSeparator = cboDateSep.Text
        _dataModel.DelimiterCharacter = cboDelimiter.Text
        _dataModel.OtherSeparator = txtOtherDelimiter.Text
    End Sub

    ''' <summary>
    ''' Returns True only when no error text was collected. strCombineError1 holds just the first
    ''' non-blank error line found, and every later line goes to strCombineError2. The shown message
    ''' is therefore the first error, a line break, then the rest. Checks run in this order: the
    ''' model, then filters, map bank fields, translations, editable settings, lookups, calculations
    ''' and string manipulations.
    ''' </summary>
    Private Function ShowValidationError() As Boolean
        Dim errorString As String, arrayOfError() As String, anError As String

        Dim strCombineError1 As New Text.StringBuilder
        Dim strCombineError2 As New Text.StringBuilder

        Dim mObject As IDataErrorInfo
        mObject = _dataModel
        errorString = mObject.Error
        If Not IsNothingOrEmptyString(errorString) Then
            ' Only non-blank lines are kept, so stray line-break pieces left by the split add
            ' nothing to the message.
            arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

            For Each anError In arrayOfError
                If strCombineError1.Length > 0 Then
                    If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("{0}", anError))
                Else
                    If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("{0}", anError))
                End If
            Next
        End If

        'Check for errors in child objects. 
        For Each model As RowFilter In _dataModel.Filters
            mObject = model
            errorString = mObject.Error

            ' Both branches append the same text. The only difference is which buffer gets the
            ' first error when none has been recorded yet.
            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Filter Setting (Position: {0}) - {1}", model.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("Filter Setting (Position: {0}) - {1}", model.Sequence, anError))
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Filter Setting (Position: {0}) - {1}", model.Sequence, anError))
                    Next
                End If
            End If

            ' A filter missing its operator, type or value skips every check below for that
            ' filter, including the duplicate checks, and goes straight to the next one.
            If model.FilterOperator Is Nothing Or _
                model.FilterType Is Nothing Or _
                model.FilterValue Is Nothing Then Continue For

            Select Case model.FilterOperator.ToUpper
                ' Range operators expect two bounds joined by "||".
                Case "> AND <", "> AND <=", ">= AND <", ">= AND <="
                    ' Regex.Escape is needed because | means alternation in a pattern, and an
                    ' unescaped "||" would match the empty string everywhere. For example,
                    ' "10||20" splits into "10" and "20".
                    Dim valuesRange As String() = Regex.Split(model.FilterValue.Trim(), Regex.Escape("||"))
                    If valuesRange.Length = 2 Then
                        ' Each bound is parsed using the model's decimal and thousand separators.
                        ' Each failing bound adds its own message, built from the E10000038
                        ' template with the filter's position and the bad text.
                        If model.FilterType.ToUpper = "NUMERIC" Then
                            Dim hihgBoundNumber As Decimal
                            For Each bound As String In valuesRange
                                If Not IsDecimalDataType(bound, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, hihgBoundNumber) Then
                                    If strCombineError1.Length > 0 Then
                                        strCombineError2.AppendLine(String.Format(MsgReader.GetString("E10000038"), model.Sequence, bound))
                                    Else
                                        strCombineError1.AppendLine(String.Format(MsgReader.GetString("E10000038"), model.Sequence, bound))
                                    End If
                                End If
                            Next
                        ElseIf model.FilterType.ToUpper = "DATE" Then
                            Dim highBoundDate As Date
                            For Each bound As String In valuesRange
                                ' Dates are checked against the model's date separator and date
                                ' type, and against its setting for whether zeros are allowed in
                                ' dates.
                                If Not IsDateDataType(bound, _dataModel.DateSeparator, _dataModel.DateType, highBoundDate, _dataModel.IsZeroInDate) Then
                                    If strCombineError1.Length > 0 Then
                                        strCombineError2.AppendLine(String.Format(MsgReader.GetString("E10000039"), model.Sequence, bound))
                                    Else
                                        strCombineError1.AppendLine(String.Format(MsgReader.GetString("E10000039"), model.Sequence, bound))
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' Any split result other than exactly two parts, such as "10" or
                        ' "1||2||3", adds the E10000040 message for this filter's position.
                        If strCombineError1.Length > 0 Then
                            strCombineError2.AppendLine(String.Format(MsgReader.GetString("E10000040"), model.Sequence))
                        Else
                            strCombineError1.AppendLine(String.Format(MsgReader.GetString("E10000040"), model.Sequence))
                        End If
                    End If

                ' Single-value operators check the whole filter value. Filter types other than
                ' NUMERIC and DATE are not checked for format.
                Case Else
                    If model.FilterType.ToUpper = "NUMERIC" Then
                        Dim anNumber As Decimal
                        If Not IsDecimalDataType(model.FilterValue, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, anNumber) Then
                            If strCombineError1.Length > 0 Then
                                strCombineError2.AppendLine(String.Format(MsgReader.GetString("E10000038"), model.Sequence, model.FilterValue))
                            Else
                                strCombineError1.AppendLine(String.Format(MsgReader.GetString("E10000038"), model.Sequence, model.FilterValue))
                            End If
                        End If
                    ElseIf model.FilterType.ToUpper = "DATE" Then
                        Dim anDate As Date
                        If Not IsDateDataType(model.FilterValue, _dataModel.DateSeparator, _dataModel.DateType, anDate, _dataModel.IsZeroInDate) Then
                            If strCombineError1.Length > 0 Then
                                strCombineError2.AppendLine(String.Format(MsgReader.GetString("E10000039"), model.Sequence, model.FilterValue))
                            Else
                                strCombineError1.AppendLine(String.Format(MsgReader.GetString("E10000039"), model.Sequence, model.FilterValue))
                            End If
                        End If
                    End If
            End Select

            'Checking for duplicate in list
            If _dataModel.Filters.IsDuplicateRowFilter(model) Then
                If strCombineError1.Length > 0 Then
                    strCombineError2.AppendLine(String.Format(MsgReader.GetString("E10000041"), model.Sequence))
                Else
                    strCombineError1.AppendLine(String.Format(MsgReader.GetString("E10000041"), model.Sequence))
                End If
            End If

            ' This flags a filter field that appears more than once with different data types.
            If _dataModel.Filters.hasDuplicateFilterType(model) Then
                If strCombineError1.Length > 0 Then
                    strCombineError2.AppendLine(String.Format("Filter Setting (Position: {0}) - Duplicate Row Filter Field '{1}' cannot have different Data Type!", model.Sequence, model.FilterField))
                Else
                    strCombineError1.AppendLine(String.Format("Filter Setting (Position: {0}) - Duplicate Row Filter Field '{1}' cannot have different Data Type!", model.Sequence, model.FilterField))
                End If
            End If

        Next

        ' Check for errors in Map Bank Fields
        For Each m As MapBankField In _dataModel.MapBankFields
            mObject = m
            errorString = mObject.Error

            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Map (Position: {0}) - {1}", m.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("Map (Position: {0}) - {1}", m.Sequence, anError))
                        End If
                    Next

                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Map (Position: {0}) - {1}", m.Sequence, anError))
                    Next

                End If
            End If

        Next

        ' Check for errors in Translator Settings
        For Each t As TranslatorSetting In _dataModel.TranslatorSettings
            mObject = t
            errorString = mObject.Error

            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Translation (Position: {0}) - {1}", t.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("Translation (Position: {0}) - {1}", t.Sequence, anError))
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Translation (Position: {0}) - {1}", t.Sequence, anError))
                    Next
                End If
            End If


        Next

        ' Check for errors in Editable Settings
        For Each f As EditableSetting In _dataModel.EditableSettings
            mObject = f
            errorString = mObject.Error

            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Editable Setting (Position: {0}) - {1}", f.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("Editable Setting (Position: {0}) - {1}", f.Sequence, anError))
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Editable Setting (Position: {0}) - {1}", f.Sequence, anError))
                    Next
                End If
            End If

        Next

        ' Check for errors in Lookup Settings
        For Each l As LookupSetting In _dataModel.LookupSettings
            mObject = l
            errorString = mObject.Error

            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Lookup Setting (Position: {0}) - {1}", l.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("Lookup Setting (Position: {0}) - {1}", l.Sequence, anError))
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Lookup Setting (Position: {0}) - {1}", l.Sequence, anError))
                    Next
                End If
            End If


        Next


        ' Check for errors in Calculations
        For Each c As CalculatedField In _dataModel.CalculatedFields
            mObject = c
            errorString = mObject.Error

            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Calculation (Position: {0}) - {1}", c.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("Calculation (Position: {0}) - {1}", c.Sequence, anError))
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("Calculation (Position: {0}) - {1}", c.Sequence, anError))
                    Next

                End If
            End If


        Next


        ' Check for errors in String Manipulations
        For Each s As StringManipulation In _dataModel.StringManipulations
            mObject = s
            errorString = mObject.Error

            If strCombineError1.Length = 0 Then
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If strCombineError1.Length > 0 Then
                            If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("String Manipulation (Position: {0}) - {1}", s.Sequence, anError))
                        Else
                            If anError.Trim.Length > 0 Then strCombineError1.AppendLine(String.Format("String Manipulation  (Position: {0}) - {1}", s.Sequence, anError))
                        End If
                    Next
                End If
            Else
                If Not IsNothingOrEmptyString(errorString) Then
                    arrayOfError = errorString.Split(Environment.NewLine) ' Split the Error message with Newline (Environment.NewLine) as the delimiter. Returning array of 1 if none are found.

                    For Each anError In arrayOfError
                        If anError.Trim.Length > 0 Then strCombineError2.AppendLine(String.Format("String Manipulation (Position: {0}) - {1}", s.Sequence, anError))
                    Next

                End If
            End If
        Next

        ' The error icons on the controls are refreshed whether or not any message text was
        ' collected, so the screen matches the model's current errors.
        ValidateAllControls(Me)

        ' Both buffers must be empty for the template to count as valid.
        If strCombineError1.ToString = String.Empty AndAlso strCombineError2.ToString = String.Empty Then Return True

        ' Both parts are joined with a line break and shown in one error dialog, and False is
        ' returned so the caller stops the save.
        ZALVALIXExceptionManager.LogAndShowError("Error", String.Concat(strCombineError1.ToString, ControlChars.NewLine, strCombineError2.ToString))
        Return False
    End Function

End Class
