' Turns the rows of a shared preview table into a fixed-width reconciliation text file with one
' record per row. Text fields are right-padded with spaces and Cheque Amount is left-padded with
' zeros, using lengths from TblBankFields. Amount conversion, padding, header and trailer
' building, and validation all read and rewrite _PreviewTable in place; problems go into
' _ValidationErrors and raise _ErrorAtMandatoryField. Consolidation groups rows, sums their
' amounts, joins reference values, then replaces _PreviewTable and reruns formatting and
' validation in a fixed order. GenerateFile joins the records with newlines or a delimiter, adds
' any trailer, and saves the text in upper case.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions

Public Class MYGIROReconciliation : Inherits BaseFileFormat

    ''' <summary>
    ''' Field names whose over-length values ValidateDataLength reports without setting
    ''' _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    ''' <summary>
    ''' Column summed during consolidation and checked by ConversionValidation; the name must match
    ''' a key in TblBankFields and a column of _PreviewTable.
    ''' </summary>
    Dim _amountFieldName As String = "Cheque Amount"
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "MYGIROReconciliation"
        End Get
    End Property

    ''' <summary>
    ''' Same list as the reference fields plus "Consolidate Field", so rows can be grouped on a
    ''' user-supplied key that is never itself used as a reference.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {
            "Payment Date",
            "Document No",
            "Vendor/Supplier Code",
            "Vendor Name (1)",
            "Vendor Name (2)",
            "Cheque No",
            "Cheque Amount",
            "Consolidate Field"
        }

    Private Shared _validreferenceFields() As String = {
            "Payment Date",
            "Document No",
            "Vendor/Supplier Code",
            "Vendor Name (1)",
            "Vendor Name (2)",
            "Cheque No",
            "Cheque Amount"
        }

    Private Shared _editableFields() As String = {
          "Payment Date",
          "Document No",
          "Vendor/Supplier Code",
          "Vendor Name (1)",
          "Vendor Name (2)",
          "Cheque No",
          "Cheque Amount"
            }
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property
    ''' <summary>
    ''' Only these four fields are treated as trimmable. An over-length value in any other bank
    ''' field is counted as a mandatory-field error.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {
            "Document No",
            "Vendor/Supplier Code",
            "Vendor Name (2)",
            "Cheque No"
        }

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferenceFields
        End Get
    End Property

    ''' <summary>
    ''' Returns the same text as FileFormatName, but it is shared, so callers can read it without an
    ''' instance.
    ''' </summary>
    Public Overloads Shared Function OutputFormatString() As String
        Return "MYGIROReconciliation"
    End Function

    ''' <summary>
    ''' Checks every row against every bank field's DataLength and adds one error per value that is
    ''' too long. Record numbers and column ordinals are 1-based; for example, a too-long value in
    ''' the third row is reported as record 3.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim intCount As Int32 = 0
        Dim objError As FileFormatError
        Try
            For Each dataRow As DataRow In _PreviewTable.Rows
                For Each keyField As String In TblBankFields.Keys
                    If dataRow(keyField).ToString.Length > TblBankFields.Item(keyField).DataLength.Value Then
                        objError = New FileFormatError
                        objError.ColumnName = keyField
                        objError.ColumnOrdinalNo = _PreviewTable.Columns.Item(keyField).Ordinal + 1
                        objError.Description = String.Format(MsgReader.GetString("E09020050"), _
                                                             "Record", intCount + 1, keyField, _
                                                             TblBankFields.Item(keyField).DataLength.Value)
                        objError.RecordNo = intCount + 1
                        _ValidationErrors.Add(objError)
                        ' Over-length values in auto-trimmable fields are still listed as errors
                        ' but do not set the mandatory-field flag on their own.
                        If Not IsAutoTrimmable(keyField) Then _ErrorAtMandatoryField = True
                    End If
                Next
                intCount += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the output file name and converts Cheque Amount from dollars to a whole number of cents
    ''' when the data model says amounts are in dollars. Otherwise amounts are left as they are.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim intCount As Int32 = 0
        Try
            intCount = 0
            ' The file name is taken from the first row only. With no rows, Rows(0) throws and the
            ' error surfaces through the general catch as "Error on generating records".
            If _PreviewTable.Rows(0).Item("File Name").ToString.Trim = "" Then
                Throw New Exception("Record: 1 Field: 'File Name' mandatory field cannot be empty")
            Else
                ' For example, a File Name of "ABC.txt" gives "Recon_ABC.txt".
                OutputFileName = "Recon_" & _PreviewTable.Rows(0).Item("File Name")
            End If
            For Each dataRow As DataRow In _PreviewTable.Rows
                Dim blnHasValue As Boolean = (Not dataRow("Cheque Amount") Is Nothing)
                Dim amount As String = dataRow("Cheque Amount").ToString
                Dim parsedAmount As Decimal = 0
                ' Rows whose amount does not parse as Decimal are skipped here and left unchanged.
                ' Validate and consolidation report them later.
                If blnHasValue And Decimal.TryParse(amount, parsedAmount) Then
                    Dim needsRounding As Boolean = False
                    If _DataModel.IsAmountInDollars = True Then
                        If dataRow("Cheque Amount") = 0 Then
                            dataRow("Cheque Amount") = 0
                        Else
                            ' More than two digits after the point triggers rounding to two places
                            ' before scaling. The split takes the text after the first ".".
                            If InStr(dataRow("Cheque Amount"), ".") > 0 Then
                                Dim arr As Array
                                arr = dataRow("Cheque Amount").ToString().Split(".")
                                If IsArray(arr) AndAlso arr(1).ToString().Length > 2 Then
                                    needsRounding = True
                                End If
                            End If
                            If needsRounding Then
                                ' For example, "12.345" rounds to 12.34 (Math.Round on Decimal
                                ' rounds half to even by default), then times 100 gives 1234,
                                ' stored as "1234".
                                parsedAmount = (Math.Round(Convert.ToDecimal(dataRow("Cheque Amount")), 2) * 100)
                                dataRow("Cheque Amount") = parsedAmount.ToString("#########0")
                            Else
                                ' For example, "12.5" becomes 1250 and "7" becomes 700. The format
                                ' string "#########0" leaves no decimal part.
                                parsedAmount = (Convert.ToDecimal(dataRow("Cheque Amount").ToString()) * 100)
                                dataRow("Cheque Amount") = parsedAmount.ToString("#########0")
                            End If
                        End If
                    End If
                End If
                intCount += 1
            Next

        Catch ex As System.ArithmeticException
            ' ArithmeticException also covers overflow from Convert.ToDecimal or the
            ' multiplication. The message carries the 1-based record number that was being
            ' processed.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intCount + 1, "Amount"))
        Catch ex As System.FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intCount + 1, "Amount"))
        Catch ex As MagicException
            ' A MagicException, such as the ones raised above, is rethrown with its message intact
            ' so it is not wrapped as a generic error.
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as GenerateOutputFormat, except the dollar amount is not multiplied by 100.
    ''' Formatting with "#########0" reduces it to a whole number.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim intCount As Int32 = 0
        Try
            intCount = 0
            If _PreviewTable.Rows(0).Item("File Name").ToString.Trim = "" Then
                Throw New Exception("Record: 1 Field: 'File Name' mandatory field cannot be empty")
            Else
                OutputFileName = "Recon_" & _PreviewTable.Rows(0).Item("File Name")
            End If
            For Each dataRow As DataRow In _PreviewTable.Rows
                Dim blnHasValue As Boolean = (Not dataRow("Cheque Amount") Is Nothing)
                Dim amount As String = dataRow("Cheque Amount").ToString
                Dim parsedAmount As Decimal = 0
                If blnHasValue And Decimal.TryParse(amount, parsedAmount) Then
                    Dim needsRounding As Boolean = False
                    If _DataModel.IsAmountInDollars = True Then
                        If dataRow("Cheque Amount") = 0 Then
                            dataRow("Cheque Amount") = 0
                        Else
                            If InStr(dataRow("Cheque Amount"), ".") > 0 Then
                                Dim arr As Array
                                arr = dataRow("Cheque Amount").ToString().Split(".")
                                If IsArray(arr) AndAlso arr(1).ToString().Length > 2 Then
                                    needsRounding = True
                                End If
                            End If
                            If needsRounding Then
                                ' For example, "12.254" rounds to 12.25, which the whole-number
                                ' format writes as "12".
                                parsedAmount = Math.Round(Convert.ToDecimal(dataRow("Cheque Amount")), 2)
                                dataRow("Cheque Amount") = parsedAmount.ToString("#########0")
                            Else
                                ' For example, "12.25" is written as "12". Any fractional part is
                                ' dropped by formatting rather than scaled.
                                parsedAmount = Convert.ToDecimal(dataRow("Cheque Amount").ToString())
                                dataRow("Cheque Amount") = parsedAmount.ToString("#########0")
                            End If
                        End If
                    End If
                End If
                intCount += 1
            Next

        Catch ex As System.ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intCount + 1, "Amount"))
        Catch ex As System.FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intCount + 1, "Amount"))
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Trims each output field and pads it to its DataLength: spaces on the right for text, zeros
    ''' on the left for Cheque Amount. Padding never shortens a value, so over-length values stay
    ''' longer than DataLength.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim regexForDigits As New Regex("[^0-9]", RegexOptions.Compiled)
        For Each dataRow As DataRow In _PreviewTable.Rows
            dataRow.Item("Payment Date") = dataRow.Item("Payment Date").ToString.Trim.PadRight(TblBankFields.Item("Payment Date").DataLength.Value, " ")
            dataRow.Item("Document No") = dataRow.Item("Document No").ToString.Trim.PadRight(TblBankFields.Item("Document No").DataLength.Value, " ")
            dataRow.Item("Vendor/Supplier Code") = dataRow.Item("Vendor/Supplier Code").ToString.Trim.PadRight(TblBankFields.Item("Vendor/Supplier Code").DataLength.Value, " ")
            dataRow.Item("Vendor Name (1)") = dataRow.Item("Vendor Name (1)").ToString.Trim.PadRight(TblBankFields.Item("Vendor Name (1)").DataLength.Value, " ")
            dataRow.Item("Vendor Name (2)") = dataRow.Item("Vendor Name (2)").ToString.Trim.PadRight(TblBankFields.Item("Vendor Name (2)").DataLength.Value, " ")
            dataRow.Item("Cheque No") = dataRow.Item("Cheque No").ToString.Trim.PadRight(TblBankFields.Item("Cheque No").DataLength.Value, " ")
            ' With a DataLength of 12, for example, "1234" becomes "000000001234".
            dataRow.Item("Cheque Amount") = dataRow.Item("Cheque Amount").ToString.Trim.PadLeft(TblBankFields.Item("Cheque Amount").DataLength.Value, "0")
            ' "[^0-9]" matches any non-digit, so this branch runs only when the amount is all
            ' digits. It pads again, which leaves an already padded value unchanged.
            If (IsNumeric(dataRow.Item("Cheque Amount").ToString)) And (Not regexForDigits.IsMatch(dataRow.Item("Cheque Amount").trim.ToString)) Then
                If Val(dataRow.Item("Cheque Amount").ToString) > 0 Then
                    dataRow.Item("Cheque Amount") = dataRow.Item("Cheque Amount").ToString.Trim.PadLeft(TblBankFields.Item("Cheque Amount").DataLength.Value, "0")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' No value-date adjustment is applied for this format.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
    End Sub

    ''' <summary>
    ''' Builds _Header by concatenating, in TblBankFields order, the first row's values for fields
    ''' marked Header. An over-length value is reported with record number 0 and is still appended.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Try
            _Header = String.Empty
            For Each fieldInfo As MapBankField In TblBankFields.Values
                If fieldInfo.Header Then
                    ' Only row 0 is read, so header values are expected to repeat on, or live only
                    ' in, the first preview row.
                    If _PreviewTable.Rows(0).Item(fieldInfo.BankField).ToString.Length > TblBankFields(fieldInfo.BankField).DataLength.Value Then
                        Dim objError As FileFormatError = New FileFormatError
                        With objError
                            .ColumnName = fieldInfo.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(.ColumnName).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), _
                                                               "Header", "", fieldInfo.BankField, _
                                                               TblBankFields.Item(fieldInfo.BankField).DataLength.Value)
                            .RecordNo = 0
                            _ValidationErrors.Add(objError)
                        End With
                        _ErrorAtMandatoryField = True
                    End If
                    _Header += _PreviewTable.Rows(0).Item(fieldInfo.BankField).ToString
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors GenerateHeader for fields marked Trailer, again reading only the first row. Errors
    ''' use record number 0 and the label "Trailer".
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()
        Try
            _Trailer = String.Empty
            For Each fieldInfo As MapBankField In TblBankFields.Values
                If fieldInfo.Trailer Then
                    If _PreviewTable.Rows(0).Item(fieldInfo.BankField).ToString.Length > TblBankFields(fieldInfo.BankField).DataLength.Value Then
                        Dim objError As FileFormatError = New FileFormatError
                        With objError
                            .ColumnName = fieldInfo.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(.ColumnName).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), _
                                                               "Trailer", "", fieldInfo.BankField, _
                                                               TblBankFields.Item(fieldInfo.BankField).DataLength.Value)
                            .RecordNo = 0
                            _ValidationErrors.Add(objError)
                        End With
                        _ErrorAtMandatoryField = True
                    End If
                    _Trailer += _PreviewTable.Rows(0).Item(fieldInfo.BankField).ToString
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Trailer record : " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Row-level checks, run per row: date format when Payment Date is present, alphanumeric Cheque
    ''' No, amount sign and decimals, and a permitted character set for every bank field. Every
    ''' failure sets _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overrides Sub Validate()

        Dim intCount As Int32 = 0
        Dim regexForDigits As New Regex("[^0-9]", RegexOptions.Compiled)
        ' A negated class allowing digits, letters, whitespace and the escaped punctuation, plus
        ' "-", "=" and "]". Any other character in a bank field, such as a non-ASCII letter, is
        ' reported as invalid.
        Dim evalidcharacterRegex As String = _
            "[^0-9A-Za-z\s" & Regex.Escape("@#%&*()_+;:<>,.?/~`!$^[{}|\") & "\-\=\]]"
        Dim regexForInvalidCharacters As New Regex(evalidcharacterRegex, RegexOptions.Compiled)
        ' Cheque No may contain only ASCII letters and digits. A space or hyphen, for example,
        ' fails.
        Dim regexChequeNoInvalidCharacters As New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)
        Dim regexForemails As New Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.Compiled)
        Try
            intCount = 0
            For Each dataRow As DataRow In _PreviewTable.Rows
                ' An empty Payment Date is skipped here; emptiness is left to the mandatory-field
                ' checks.
                If Not dataRow.Item("Payment Date").ToString.Trim = "" Then
                    If Not IsDateDataType(dataRow.Item("Payment Date").ToString(), TblBankFields.Item("Payment Date").DateFormat, False) Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = "Payment Date"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(.ColumnName).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030060"), _
                                                         "Record", "", .ColumnName, _
                                                         TblBankFields.Item("Payment Date").DateFormat)
                            .RecordNo = intCount + 1
                            _ValidationErrors.Add(err)
                        End With
                        _ErrorAtMandatoryField = True
                    End If
                End If
                If dataRow.Item("Cheque No").ToString.Trim.Length > 0 Then
                    If regexChequeNoInvalidCharacters.IsMatch(dataRow.Item("Cheque No").ToString.Trim) Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = "Cheque No"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(.ColumnName).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09060020"), _
                                                             "Record", intCount + 1, _
                                                             "Cheque No")
                            .RecordNo = intCount + 1
                            _ValidationErrors.Add(err)
                        End With
                        _ErrorAtMandatoryField = True
                    End If
                End If

                Dim parsedAmount As Decimal
                ' Amount checks run only when the text parses as Decimal. Unparseable amounts are
                ' caught by GenerateOutputFormat or consolidation.
                If dataRow.Item("Cheque Amount").ToString.Trim <> String.Empty AndAlso Decimal.TryParse(dataRow.Item("Cheque Amount").ToString, parsedAmount) Then
                    ' Unconsolidated rows must have a positive amount. Val reads leading digits,
                    ' so "0000001234" counts as 1234 and passes.
                    If Not IsConsolidated And Val(dataRow.Item("Cheque Amount").ToString.Trim) <= 0 Then
                        Dim objError As FileFormatError = New FileFormatError
                        With objError
                            .ColumnName = "Cheque Amount"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(.ColumnName).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030110"), "Record", intCount + 1, "Cheque Amount", "0")
                            .RecordNo = intCount + 1
                            _ValidationErrors.Add(objError)
                        End With
                        _ErrorAtMandatoryField = True
                    End If
                    ' Decimal keeps the scale of the parsed text, so "12.00" prints as "12.00" and
                    ' is rejected just like "12.50", while "1200" passes.
                    If parsedAmount.ToString().IndexOf(".") > 0 Then
                        AddValidationError("Cheque Amount", _
                            _PreviewTable.Columns.Item("Cheque Amount").Ordinal + 1, _
                            String.Format("Record: {0} Field: '{1}' should not include decimal values.", intCount + 1, "Cheque Amount"), intCount + 1, True)
                    End If
                End If
                ' Every bank field, Cheque Amount and File Name included, is checked for
                ' characters outside the permitted set. Empty or blank values are skipped.
                For Each bankField As String In TblBankFields.Keys
                    If dataRow.Item(bankField).ToString.Trim.Length > 0 AndAlso regexForInvalidCharacters.IsMatch(dataRow.Item(bankField).ToString) Then
                        Dim err As New FileFormatError
                        err.ColumnName = bankField
                        err.ColumnOrdinalNo = _PreviewTable.Columns.Item(bankField).Ordinal + 1
                        err.Description = String.Format("Record: {0} Field '{1}' contains an invalid character.", intCount + 1, bankField)
                        err.RecordNo = intCount + 1
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True
                    End If
                Next

                intCount += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on validating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one fixed-width record per preview row, leaving out "Consolidate Field" and "File
    ''' Name". Records are joined by a newline or by the master template's delimiter, with nothing
    ''' after the last one. A non-empty trailer follows on its own line, and the whole text is
    ''' upper-cased before saving. Returns True only when SaveTextToFile succeeds.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim strData As String = String.Empty
        Dim strDataRecord As String = String.Empty
        Dim intCount As Int32 = 0
        Dim intCountCtr As Int32
        Dim blnSuccess As Boolean = False
        Dim strFullPath As String = ""
        Dim oMaster As MasterTemplate.MasterTemplateFixed

        Try
            ' GetType Is compares exact runtime types, so only a MasterTemplateFixed instance
            ' itself is accepted; anything else throws "Invalid Master Template".
            If _objMaster.GetType() Is GetType(MasterTemplate.MasterTemplateFixed) Then
                oMaster = _objMaster
            Else
                Throw New Exception("Invalid Master Template")
            End If
            For Each dataRow As DataRow In _PreviewTable.Rows
                strDataRecord = ""
                intCountCtr = 0

                For Each keyTitle As String In TblBankFields.Keys
                    ' Field order in each record follows the key order of TblBankFields.
                    If Not keyTitle.Equals("Consolidate Field") And Not keyTitle.Equals("File Name") Then
                        If keyTitle.ToUpper.Equals("CHEQUE AMOUNT") Then
                            ' The comparison ignores case, so the amount column is zero-padded
                            ' however its key is written; every other field is space-padded.
                            strDataRecord = strDataRecord & dataRow(keyTitle).ToString.PadLeft(TblBankFields.Item(keyTitle).DataLength.Value, "0")
                        Else
                            strDataRecord = strDataRecord & dataRow(keyTitle).ToString.PadRight(TblBankFields.Item(keyTitle).DataLength.Value, " ")
                        End If
                    End If

                    intCountCtr = intCountCtr + 1
                Next
                ' The separator is added only between records. With three rows, for example, there
                ' are two separators and none at the end.
                If oMaster.NewLine = True Then
                    If intCount < _PreviewTable.Rows.Count - 1 Then
                        strData = strData & strDataRecord & vbNewLine
                    Else
                        strData = strData & strDataRecord
                    End If
                Else
                    If intCount < _PreviewTable.Rows.Count - 1 Then
                        strData = strData & strDataRecord & oMaster.DelimiterCharacter
                    Else
                        strData = strData & strDataRecord
                    End If
                End If

                intCount += 1
            Next
            strFullPath = _outputFile
            ' The trailer is always placed on a new line, even when records are joined by a
            ' delimiter.
            If Trailer <> String.Empty Then
                strData = strData & vbNewLine + Trailer

            End If

            ' UCase applies to the whole output, so lower-case input, trailer included, is written
            ' in upper case.
            If SaveTextToFile(UCase(strData), strFullPath) Then blnSuccess = True
            Return blnSuccess

        Catch ex As Exception
            Throw New Exception("Error on file Generation : " & ex.Message.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Merges rows that share the same values in every group-by field into one row. Cheque Amount
    ''' is summed, and each reference field is built as its append text followed by the group's
    ''' values joined with commas. On success _PreviewTable is replaced by the merged rows, and the
    ''' formatting and validation steps are rerun.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))
        If GroupByFields.Count = 0 Then
            Exit Sub
        End If

        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' Grouping only on "Consolidate Field" when every row leaves it blank would produce no
        ' groups, so consolidation is switched off and nothing changes.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim hasUserDefinedValue As Boolean = False
            For Each rowItem As DataRow In _PreviewTable.Rows
                If rowItem("Consolidate Field").ToString.Trim() <> String.Empty Then
                    hasUserDefinedValue = True
                    Exit For
                End If
            Next
            If Not hasUserDefinedValue Then
                Me.IsConsolidated = False
                Exit Sub
            End If
        End If

        ' Sized to at least one slot. With an empty reference list, one blank reference row
        ' remains, and it is skipped wherever the name is blank.
        Dim arrGroupFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        Dim referenceFieldNames(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String

        ' Column 0 holds the append text (prefix) and column 1 holds the reference field name for
        ' each reference entry.
        referenceFieldNames(0, 0) = ""
        referenceFieldNames(0, 1) = ""

        For i As Integer = 0 To GroupByFields.Count - 1
            arrGroupFields(i) = GroupByFields(i)
        Next

        ' Append texts pair with reference fields by position; a reference without a matching
        ' append text gets an empty prefix.
        For i As Integer = 0 To ReferenceFields.Count - 1
            If AppendText.Count > i Then
                referenceFieldNames(i, 0) = AppendText(i)
            Else
                referenceFieldNames(i, 0) = ""
            End If
            referenceFieldNames(i, 1) = ReferenceFields(i)
        Next

        Dim strFilter As String = String.Empty
        Dim masterDataSource As New List(Of String)
        Dim sumOfAmount As Decimal = 0
        ' Ten slots, indexes 0 to 9, one accumulated reference string per reference field.
        Dim sumOfReference(9) As String
        Dim totalAmount As Decimal
        Dim i1 As Integer = 0
        ' Every amount is checked before any data changes. The first non-numeric or fractional
        ' amount aborts consolidation with a MagicException that names its 1-based record.
        For Each _row As DataRow In _PreviewTable.Rows
            i1 += 1
            'Validated the Amount to sum
            If (_row.Item("Cheque Amount") Is Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", i1, "Cheque Amount"))
            End If
            Dim parsedAmount As Decimal
            If (Decimal.TryParse(_row.Item("Cheque Amount").ToString, parsedAmount) = False) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", i1, "Cheque Amount"))
            ElseIf parsedAmount.ToString().IndexOf(".") > 0 Then
                Throw New MagicException(String.Format("Record: {0} Field: '{1}' should not include decimal values.", i1, "Cheque Amount"))
            End If
        Next
        Try

            ' The view reads from _PreviewTable, so filtering it below selects each group's source
            ' rows.
            _consolidatedDataView = _PreviewTable.DefaultView

            ' Every column of the merged table is typed as String, so the sums are stored as text.
            _consolidatedData = New DataTable
            For Each _coloumn As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(_coloumn.ColumnName, GetType(String))
            Next

            ' Group field names are matched to TblBankFields keys ignoring case and replaced with
            ' the key's spelling; for example, "cheque no" becomes "Cheque No". Blank names are
            ' skipped by the jump.
            For columnCounter As Integer = 0 To arrGroupFields.GetUpperBound(0)
                If arrGroupFields(columnCounter).Trim.Length = 0 Then GoTo AvoidFieldValidation
                For Each keyField As String In TblBankFields.Keys
                    If keyField.ToUpper = arrGroupFields(columnCounter).ToUpper Then
                        arrGroupFields(columnCounter) = keyField
                    End If
                Next
AvoidFieldValidation:
            Next

            ' Builds one RowFilter expression per row from its group values, with names and quotes
            ' escaped. Identical expressions are kept only once, in first-seen order, so each
            ' distinct key becomes one group.
            For Each _row As DataRow In _PreviewTable.Rows
                strFilter = "1=1"
                For Each _field As String In arrGroupFields
                    If Not IsNothingOrEmptyString(_field) Then
                        strFilter &= String.Format(" AND {0} = '{1}'", EscapeSpecialCharsForColumnName(_field), _
                                                   EscapeSingleQuote(_row(_field).ToString))
                    End If
                Next
                ' Strips the "1=1" seed: "1=1 AND X = 'a'" becomes "X = 'a'". If no group field
                ' had a name, the filter is empty and the row is skipped.
                strFilter = strFilter.Replace("1=1 AND ", "")
                strFilter = strFilter.Replace("1=1", "")
                If strFilter = "" Then Continue For
                If masterDataSource.IndexOf(strFilter) = -1 Then masterDataSource.Add(strFilter)
            Next

            ' Reference field names are matched to TblBankFields keys ignoring case, the same way
            ' as the group fields.
            For columnCounter As Integer = 0 To referenceFieldNames.GetUpperBound(0)
                If referenceFieldNames(columnCounter, 1).Trim.Length = 0 Then GoTo AvoidReferencelistValidation
                For Each keyField As String In TblBankFields.Keys
                    If keyField.ToUpper = referenceFieldNames(columnCounter, 1).ToUpper Then
                        referenceFieldNames(columnCounter, 1) = keyField
                    End If
                Next
AvoidReferencelistValidation:
            Next

            totalAmount = 0
            ' Each filter selects one group. Its amounts are summed, and its reference values are
            ' appended after the prefix in view order.
            For Each _filter As String In masterDataSource
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = _filter
                If _consolidatedDataView.Count > 0 Then
                    For cnt As Integer = 0 To referenceFieldNames.GetUpperBound(0)
                        If referenceFieldNames(cnt, 1).Trim.Length = 0 Then Continue For
                        sumOfReference(cnt) = referenceFieldNames(cnt, 0).ToString
                    Next
                    sumOfAmount = 0
                    ' The first row of the group supplies every non-summed field of the merged
                    ' row.
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    For Each _rowView As DataRowView In _consolidatedDataView
                        sumOfAmount += Convert.ToDecimal(_rowView(_amountFieldName).ToString)

                        For cnt As Integer = 0 To referenceFieldNames.GetUpperBound(0)
                            If referenceFieldNames(cnt, 1).Trim.Length = 0 Then Continue For
                            ' For example, with prefix "REF:" and Document No values "D1" and
                            ' "D2", this builds "REF:D1,D2,". The trailing comma is removed below.
                            sumOfReference(cnt) &= _rowView(referenceFieldNames(cnt, 1).ToString).ToString.Trim & ","
                        Next
                    Next
                    ' With the negative-payment option, each group total is negated; for example,
                    ' 150 becomes -150.
                    If _isNegativePaymentOption Then
                        sumOfAmount = (-1 * Val(sumOfAmount))
                    End If
                    Dim _row As DataRow = _consolidatedData.NewRow
                    ' This also writes the sum into the group's first source row in _PreviewTable.
                    firstRow.Item(_amountFieldName) = sumOfAmount.ToString

                    For Each bankField As String In TblBankFields.Keys
                        _row(bankField) = firstRow(bankField)
                        _row(_amountFieldName) = sumOfAmount.ToString
                    Next

                    For cnt As Integer = 0 To referenceFieldNames.GetUpperBound(0)
                        If referenceFieldNames(cnt, 1).Trim.Length = 0 Then Continue For
                        ' Drops the final comma added by the loop above.
                        _row(referenceFieldNames(cnt, 1)) = sumOfReference(cnt).Substring(0, sumOfReference(cnt).Length - 1)
                    Next
                    _consolidatedData.Rows.Add(_row)
                    totalAmount += sumOfAmount
                End If
            Next

            ' The count is taken before _PreviewTable is replaced, so it reflects the rows before
            ' consolidation.
            _totalRecordCount = _PreviewTable.Rows.Count
            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                _PreviewTable.Rows.Clear()
                ' The preview now holds one row per group. If no group produced a row, the
                ' original rows are kept.
                _PreviewTable = _consolidatedData.Copy
            Else
                _consolidatedRecordCount = 0
            End If
            ' Errors from earlier validation are cleared so the rerun reports only on the merged
            ' rows. The rerun order pads fields before the length and content checks look at them.
            ValidationErrors.Clear()
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()
        Catch exp As MagicException
            Throw New MagicException(exp.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks that parsed amounts are positive and within DataLength. For consolidated data, a
    ''' non-positive total is listed as a validation error; otherwise it only sets
    ''' _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim parsedAmount As Decimal = 0
        Dim rowNum As Integer = 0
        For Each _row As DataRow In _PreviewTable.Rows
            ' Rows whose amount does not parse are skipped entirely, including the length check
            ' below.
            If (Decimal.TryParse(_row(_amountFieldName), parsedAmount)) Then
                If (IsConsolidated) Then
                    If (parsedAmount <= 0) Then
                        AddValidationError(_amountFieldName, _
        _PreviewTable.Columns.Item(_amountFieldName).Ordinal + 1, _
        String.Format(MsgReader.GetString("E09050082"), "Record", rowNum + 1, _amountFieldName), rowNum + 1, True)
                    End If
                Else
                    If (parsedAmount <= 0) Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                ' The length check uses the stored text, so padding or extra digits can push it
                ' past DataLength even when the value itself is positive.
                If (_row(_amountFieldName).ToString.Length > TblBankFields.Item(_amountFieldName).DataLength.Value) Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            rowNum += 1
        Next
    End Sub

End Class
