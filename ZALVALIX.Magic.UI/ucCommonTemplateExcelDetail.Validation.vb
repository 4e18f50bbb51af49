Option Explicit On

Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports System.IO
Imports System.Resources
Imports System.Reflection
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.GCMS_MT

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

    ''' <summary>
    ''' Returns True only when no section of the model yields a message. Messages are split between
    ''' two builders: the first non-blank line found anywhere goes to msgInfo and every later line
    ''' goes to msgError, so msgInfo never holds more than one line. For example, if the model
    ''' reports one problem and filter 2 reports another, msgInfo holds the model line and msgError
    ''' holds "Filter Setting (Position: 2) - ...". All sections are always scanned, so a single
    ''' dialog lists every problem.
    ''' </summary>
    Private Function ShowValidationError() As Boolean
        Dim iError As ComponentModel.IDataErrorInfo
        Dim msg As String
        ' Every append to msgInfo is guarded by msgInfo.Length being zero, which keeps it to the
        ' first message; msgError collects the rest in the order found.
        Dim msgInfo As New Text.StringBuilder
        Dim msgError As New Text.StringBuilder

        ''Model
        iError = _dataModel
        ' Assigning the model to an IDataErrorInfo variable reads its Error property through the
        ' interface, and the same variable is reused for each child entry below.
        msg = iError.Error
        If Not HelperModule.IsNothingOrEmptyString(msg) Then
            ' The Char array holds only the first character of Environment.NewLine, so the text is
            ' cut at that character, and the Trim test below drops pieces that are blank.
            Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
            Dim line As String
            For Each line In infoLst
                ' Once the first line has gone into msgInfo, the remaining lines of the same
                ' message fall through to msgError.
                If msgInfo.Length > 0 Then
                    If line.Trim.Length > 0 Then
                        msgError.AppendLine(String.Format("{0}", line))
                    End If
                Else
                    If line.Trim.Length > 0 Then
                        msgInfo.AppendLine(String.Format("{0}", line))
                    End If
                End If
            Next
        End If

        ''Filters
        For Each filter As RowFilter In _dataModel.Filters
            ' Each filter reports its own property errors first; the operator, value-format and
            ' duplicate checks follow for the same filter.
            iError = filter
            msg = iError.Error
            ' When msgInfo is still empty, this filter's first line becomes the headline;
            ' otherwise, in the Else branch, every line goes straight to msgError.
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("Filter Setting (Position: {0}) - {1}", filter.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) - {1}", filter.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                'Validation Error
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    ' msgInfo is already filled here, so every non-blank line is prefixed with the
                    ' filter's Sequence and appended to msgError.
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("Filter Setting (Position: {0}) - {1}", filter.Sequence, line))
                        End If
                    Next
                End If
            End If

            ' A filter missing its operator, type or value skips the format and duplicate checks
            ' below, because those need all three; only its IDataErrorInfo text above is reported.
            If filter.FilterOperator Is Nothing Or filter.FilterType Is Nothing Or filter.FilterValue Is Nothing Then
                Continue For
            End If

            ' The operator is upper-cased, so "> and <" matches the same case as "> AND <". The
            ' four range operators expect two bounds; every other operator expects a single value.
            Select Case filter.FilterOperator.ToUpper
                Case "> AND <", "> AND <=", ">= AND <", ">= AND <="

                    ' Regex.Escape turns "||" into a literal separator, so "10||20" splits into
                    ' "10" and "20". The whole value is trimmed before splitting, but the two
                    ' pieces are not.
                    Dim FilterValues() As String = System.Text.RegularExpressions.Regex.Split(filter.FilterValue.Trim, System.Text.RegularExpressions.Regex.Escape("||"))

                    ' Exactly two pieces are required: "10" gives one and "1||2||3" gives three,
                    ' and both go to the Else branch with the Value1||Value2 message.
                    If FilterValues.Length = 2 Then
                        ' Each bound is parsed with the model's decimal and thousand separators,
                        ' and each bound that fails adds its own message. Filter types other than
                        ' NUMERIC and DATE get no value check.
                        If filter.FilterType.ToUpper.Equals("NUMERIC") Then
                            Dim Value As Decimal
                            For Each strValue As String In FilterValues
                                If Not HelperModule.IsDecimalDataType(strValue, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, Value) Then
                                    If msgInfo.Length > 0 Then
                                        msgError.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Numeric Value is expected", filter.Sequence, strValue))
                                    Else
                                        msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Numeric Value is expected", filter.Sequence, strValue))
                                    End If
                                End If
                            Next
                        ElseIf filter.FilterType.ToUpper.Equals("DATE") Then
                            ' Dates are parsed with the model's date separator, date type and
                            ' zeros-in-date setting, so the accepted format follows the template
                            ' rather than the machine's culture.
                            Dim Value As Date

                            For Each strValue As String In FilterValues
                                If Not HelperModule.IsDateDataType(strValue, _dataModel.DateSeparator, _dataModel.DateType, Value, _dataModel.IsZerosInDate) Then
                                    If msgInfo.Length > 0 Then
                                        msgError.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Date Value is expected", filter.Sequence, strValue))
                                    Else
                                        msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Date Value is expected", filter.Sequence, strValue))
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' The message names no value because the problem is the number of pieces,
                        ' not the content of one bound.
                        If msgInfo.Length > 0 Then
                            msgError.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value is not in expected format!, Expected Format: Value1||Value2", filter.Sequence))
                        Else
                            msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value is not in expected format!, Expected Format: Value1||Value2", filter.Sequence))
                        End If

                    End If


                Case Else
                    ' A single-value operator has its whole FilterValue parsed as one number or
                    ' one date. The value is not trimmed here, unlike in the range case.
                    If filter.FilterType.ToUpper.Equals("NUMERIC") Then
                        Dim Value As Decimal
                        If Not HelperModule.IsDecimalDataType(filter.FilterValue, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, Value) Then
                            If msgInfo.Length > 0 Then
                                msgError.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Numeric Value is expected", filter.Sequence, filter.FilterValue))
                            Else
                                msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Numeric Value is expected", filter.Sequence, filter.FilterValue))
                            End If
                        End If
                    ElseIf filter.FilterType.ToUpper.Equals("DATE") Then
                        Dim Value As Date
                        If Not HelperModule.IsDateDataType(filter.FilterValue, _dataModel.DateSeparator, _dataModel.DateType, Value, _dataModel.IsZerosInDate) Then
                            If msgInfo.Length > 0 Then
                                msgError.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Date Value is expected", filter.Sequence, filter.FilterValue))
                            Else
                                msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) -  Filter Value '{1}' is not in expected format!, Date Value is expected", filter.Sequence, filter.FilterValue))
                            End If
                        End If

                    End If
            End Select

            ' Both duplicate checks are asked of the filter collection for this filter, and a hit
            ' adds one message tagged with this filter's Sequence.
            If _dataModel.Filters.IsDuplicateRowFilter(filter) Then
                If msgInfo.Length > 0 Then
                    msgError.AppendLine(String.Format("Filter Setting (Position: {0}) - Duplicate Row Filter!", filter.Sequence))
                Else
                    msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) -  Duplicate Row Filter!", filter.Sequence))
                End If
            End If
            ' The second check is for the same FilterField being used by filters that have
            ' different data types.
            If _dataModel.Filters.hasDuplicateFilterType(filter) Then
                If msgInfo.Length > 0 Then
                    msgError.AppendLine(String.Format("Filter Setting (Position: {0}) - Duplicate Row Filter Field '{1}' cannot have different Data Type!", filter.Sequence, filter.FilterField))
                Else
                    msgInfo.AppendLine(String.Format("Filter Setting (Position: {0}) - Duplicate Row Filter Field '{1}' cannot have different Data Type!", filter.Sequence, filter.FilterField))
                End If
            End If
        Next

        ''Mapping
        For Each map As MapBankField In _dataModel.MapBankFields
            ' Mappings only report their IDataErrorInfo text and use the same headline-then-rest
            ' split as the filters, prefixed "Map (Position: n)".
            iError = map
            msg = iError.Error
            ' This first-line-versus-rest branching is repeated in the same form for translations,
            ' editable settings, lookups, calculations and string manipulations below; only the
            ' prefix text differs.
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("Map (Position: {0}) - {1}", map.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("Map (Position: {0}) - {1}", map.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("Map (Position: {0}) - {1}", map.Sequence, line))
                        End If
                    Next
                End If
            End If
        Next

        ''Translations
        For Each trans As TranslatorSetting In _dataModel.TranslatorSettings
            ' Translation entries are validated solely through their own Error text, tagged with
            ' their Sequence.
            iError = trans
            msg = iError.Error
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("Translation (Position: {0}) - {1}", trans.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("Translation (Position: {0}) - {1}", trans.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("Translation (Position: {0}) - {1}", trans.Sequence, line))
                        End If
                    Next
                End If
            End If
        Next


        ''Editable Settings
        For Each edit As EditableSetting In _dataModel.EditableSettings
            ' Editable settings follow the same pattern, prefixed "Editable Setting (Position:
            ' n)".
            iError = edit
            msg = iError.Error
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("Editable Setting (Position: {0}) - {1}", edit.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("Editable Setting (Position: {0}) - {1}", edit.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("Editable Setting (Position: {0}) - {1}", edit.Sequence, line))
                        End If
                    Next
                End If
            End If
        Next

        ''Lookup Settings
        For Each lookup As LookupSetting In _dataModel.LookupSettings
            ' Lookup settings follow the same pattern, prefixed "Lookup Setting (Position: n)".
            iError = lookup
            msg = iError.Error
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("Lookup Setting (Position: {0}) - {1}", lookup.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("Lookup Setting (Position: {0}) - {1}", lookup.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("Lookup Setting (Position: {0}) - {1}", lookup.Sequence, line))
                        End If
                    Next
                End If
            End If
        Next

        ''Calculated Fields
        For Each cal As CalculatedField In _dataModel.CalculatedFields
            ' Calculated fields follow the same pattern, prefixed "Calculation (Position: n)".
            iError = cal
            msg = iError.Error
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("Calculation (Position: {0}) - {1}", cal.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("Calculation (Position: {0}) - {1}", cal.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("Calculation (Position: {0}) - {1}", cal.Sequence, line))
                        End If
                    Next
                End If
            End If
        Next

        ''String Manipulation
        For Each str As StringManipulation In _dataModel.StringManipulations
            ' String manipulations are the last section scanned, so their lines come last in
            ' msgError.
            iError = str
            msg = iError.Error
            If msgInfo.Length = 0 Then
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If msgInfo.Length > 0 Then
                            If line.Trim.Length > 0 Then
                                msgError.AppendLine(String.Format("String Manipulation (Position: {0}) - {1}", str.Sequence, line))
                            End If
                        Else
                            If line.Trim.Length > 0 Then
                                msgInfo.AppendLine(String.Format("String Manipulation  (Position: {0}) - {1}", str.Sequence, line))
                            End If
                        End If
                    Next
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(msg) Then
                    Dim infoLst() As String = msg.Split(New Char() {Environment.NewLine})
                    Dim line As String
                    For Each line In infoLst
                        If line.Trim.Length > 0 Then
                            msgError.AppendLine(String.Format("String Manipulation (Position: {0}) - {1}", str.Sequence, line))
                        End If
                    Next
                End If
            End If
        Next

        ' The control-level validation runs over the whole control before the result is decided,
        ' and its return value does not affect what this method returns.
        Me.ValidateAllControls(Me)
        ' Both builders must be empty for success; as soon as anything was recorded, msgInfo is
        ' non-empty.
        If msgInfo.ToString = String.Empty AndAlso msgError.ToString = String.Empty Then
            Return True
        Else
            ' The headline line comes first, then a blank line, because AppendLine already ends it
            ' with a newline and vbCrLf adds another, followed by all remaining messages.
            ZALVALIXExceptionManager.LogAndShowError("Error", msgInfo.ToString & vbCrLf & msgError.ToString)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gathers every missing or inconsistent setting needed to read the sample worksheet into one
    ''' message instead of stopping at the first. It returns True only when no message was built. A
    ''' Nothing _dataModel, or an exception, ends the function without an explicit Return, so it
    ''' yields the Boolean default of False.
    ''' </summary>
    Private Function ValidateBeforeRetrieveWorksheetData() As Boolean
        Dim ValidationSuccess As Boolean = True
        Dim _ErrorMsg As String = String.Empty

        Try
            ' Each check appends a resource message plus vbCrLf to _ErrorMsg, so several problems
            ' are listed on separate lines.
            If _dataModel IsNot Nothing Then
                With _dataModel
                    ' E00000050 is formatted with the label of the empty field, so one resource
                    ' string serves all required-field checks.
                    If HelperModule.IsNothingOrEmptyString(.OutputTemplate) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Master Template Name") & vbCrLf
                    If HelperModule.IsNothingOrEmptyString(.SampleSourceFile) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Sample Source File") & vbCrLf
                    ' File.Exists returns False for an empty or Nothing path, so a blank sample
                    ' file produces both the required-field message and the not-found message.
                    If Not File.Exists(.SampleSourceFile) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E02010020"), _dataModel.SampleSourceFile) & vbCrLf
                    If HelperModule.IsNothingOrEmptyString(.WorksheetName) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Worksheet Name") & vbCrLf
                    If HelperModule.IsNothingOrEmptyString(.StartColumn) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Start Column") & vbCrLf
                    If HelperModule.IsNothingOrEmptyString(.EndColumn) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "End Column") & vbCrLf
                    ' The column order is compared only when both columns are present, so a
                    ' missing column is not reported twice.
                    If Not HelperModule.IsNothingOrEmptyString(.StartColumn) And Not HelperModule.IsNothingOrEmptyString(.EndColumn) Then
                        ' A start column whose index is greater than the end column's index, with
                        ' GetColumnIndex turning the column text into an index, fails with
                        ' E02010010. Equal columns pass.
                        If CommonTemplate.ExcelHelperModule.GetColumnIndex(.StartColumn) > CommonTemplate.ExcelHelperModule.GetColumnIndex(.EndColumn) Then
                            _ErrorMsg = _ErrorMsg & MsgReader.GetString("E02010010") & vbCrLf
                        End If
                    End If
                    If HelperModule.IsNothingOrEmptyString(.SampleRowNo) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Sample Row") & vbCrLf
                    If HelperModule.IsNothingOrEmptyString(.HeaderAtRow) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Header at Row") & vbCrLf
                    If HelperModule.IsNothingOrEmptyString(.TransactionStartingRow) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E00000050"), "Transaction Start Row") & vbCrLf

                    ' The sample-row rule is applied only when the file format does not use record
                    ' types.
                    If Not IsFileFormatUsingRecordTypes() Then
                        If Not HelperModule.IsNothingOrEmptyString(.SampleRowNo) And Not HelperModule.IsNothingOrEmptyString(.TransactionStartingRow) Then
                            ' The sample row must not come before the first transaction row:
                            ' sample 3 with transactions starting at 5 fails, while 5 and 5 pass.
                            ' Non-numeric text makes Convert.ToInt32 throw, which lands in the
                            ' Catch.
                            If Convert.ToInt32(.SampleRowNo.Trim) < Convert.ToInt32(.TransactionStartingRow.Trim) Then _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E02000040"), New Object() {}) & vbCrLf
                        End If
                    End If

                    ' The header must sit strictly above the transaction rows. Header 2 with start
                    ' 5 takes the empty True branch; header 5 with start 5, or any higher header
                    ' row, adds E02000160.
                    If Not HelperModule.IsNothingOrEmptyString(.HeaderAtRow) And Not HelperModule.IsNothingOrEmptyString(.TransactionStartingRow) Then
                        If Convert.ToInt32(.HeaderAtRow.Trim) < Convert.ToInt32(.TransactionStartingRow.Trim) Then
                        Else
                            _ErrorMsg = _ErrorMsg & String.Format(MsgReader.GetString("E02000160"), New Object() {}) & vbCrLf
                        End If
                    End If
                    ' The current output template is read before the result is decided; if Current
                    ' is Nothing or not a MasterTemplateList, the exception goes to the Catch and
                    ' the method returns False.
                    Dim template As MasterTemplate.MasterTemplateList = CType(Me.bsOutputTemplate.Current, MasterTemplate.MasterTemplateList)
                    If template.OutputFormat.Trim = "iFTS-2" Then
                    End If
                End With

                ' All checks run before this point, so the dialog lists every collected problem at
                ' once.
                If _ErrorMsg = String.Empty Then
                    Return True
                Else
                    ZALVALIXExceptionManager.LogAndShowError("Error on retrieving Worksheet Data : ", _ErrorMsg)
                    Return False
                End If
            End If
        Catch ex As Exception
            ' The exception text is shown directly in a message box rather than logged, and
            ' execution then falls to End Function, returning False.
            MessageBox.Show("Error retrieving Worksheet Data : " & ex.Message.ToString, "ValidateBeforeRetrieveWorksheetData", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Returns False and shows E01000010 when the common template name contains any listed
    ''' punctuation character. For example, "Pay.Roll" is found at index 3 and rejected, while
    ''' "Pay_Roll" or "Pay-Roll" pass because underscore and hyphen are not in the list. An empty
    ''' name gives index -1 and passes.
    ''' </summary>
    Private Function ValidateCommonTemplateName() As Boolean
        Dim _ErrorMsg As String
        ' The message text comes from the Common assembly's resource set, located through the
        ' assembly that holds ZALVALIXExceptionManager, rather than from MsgReader as in the other
        ' methods.
        Dim _CommonTemplateNameRes As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

        Try
            ' Despite its name, _ErrorMsg holds the template name being checked.
            _ErrorMsg = _dataModel.CommonTemplateName
            ' IndexOfAny gives the position of the first listed character, or -1 if none is
            ' present. A Nothing name throws here, before the empty check below, and that
            ' exception is handled by the Catch.
            Dim _Index As Integer = _ErrorMsg.IndexOfAny(New Char() {".", ";", "!", _
                                                ",", "@", "#", _
                                                "$", "%", "^", _
                                                "&", "*", "+", _
                                                "=", "/", "\", _
                                                "?", "'", "|", _
                                                ":", "<", ">", "`", "~", """"})

            ' AndAlso keeps empty names from failing this check.
            If Not HelperModule.IsNothingOrEmptyString(_ErrorMsg) AndAlso _Index <> -1 Then
                ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(_CommonTemplateNameRes.GetString("E01000010"), "Common Template Name"))
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' Any exception, including a Nothing name, lets the name pass as valid.
            Return True
        End Try

    End Function

    Private Function ValidateRecordTypes()
        Dim _ErrorMsg As New System.Text.StringBuilder

        Try
            ' Each required-field message reuses E00000050 with the field label, one line per
            ' missing item.
            If HelperModule.IsNothingOrEmptyString(_dataModel.PColumn) Then
                _ErrorMsg.AppendLine(String.Format(MsgReader.GetString("E00000050"), "P Column"))
            End If

            If HelperModule.IsNothingOrEmptyString(_dataModel.PIndicator) Then
                _ErrorMsg.AppendLine(String.Format(MsgReader.GetString("E00000050"), "P Indicator"))
            End If

            ' A W column without a W indicator asks for the indicator; a W indicator without a W
            ' column asks for the column. Both empty is accepted. For example, WColumn "D" with an
            ' empty WIndicator adds the "W Indicator" message.
            If Not HelperModule.IsNothingOrEmptyString(_dataModel.WColumn) Then
                If HelperModule.IsNothingOrEmptyString(_dataModel.WIndicator) Then
                    _ErrorMsg.AppendLine(String.Format(MsgReader.GetString("E00000050"), "W Indicator"))
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(_dataModel.WIndicator) Then
                    _ErrorMsg.AppendLine(String.Format(MsgReader.GetString("E00000050"), "W Column"))
                End If
            End If

            If Not HelperModule.IsNothingOrEmptyString(_dataModel.IColumn) Then
                If HelperModule.IsNothingOrEmptyString(_dataModel.IIndicator) Then
                    _ErrorMsg.AppendLine(String.Format(MsgReader.GetString("E00000050"), "I Indicator"))
                End If
            Else
                If Not HelperModule.IsNothingOrEmptyString(_dataModel.IIndicator) Then
                    _ErrorMsg.AppendLine(String.Format(MsgReader.GetString("E00000050"), "I Column"))
                End If
            End If

            If _ErrorMsg.ToString = String.Empty Then
                Return True
            Else
                ZALVALIXExceptionManager.LogAndShowError("Error on retrieving worksheet data : ", _ErrorMsg.ToString)
                Return False
            End If
        Catch ex As Exception
            ' An exception is reported with its message under the same title, and the method
            ' returns False instead of rethrowing.
            ZALVALIXExceptionManager.LogAndShowError("Error on retrieving worksheet data : ", ex.Message.ToString)
            Return False
        End Try
    End Function

End Class
