' Checks one preview row of the GCP invoice format against Malaysia-specific rules and records
' every failure instead of stopping at the first one. Each check builds a FileFormatError, or
' calls AddValidationError, and appends it to the class-level _ValidationErrors list; most checks
' also set _ErrorAtMandatoryField. Limits and allowed-value lists come from configuration held by
' the class: TblBankFields supplies BankSampleValue ceilings and comma-separated DefaultValue
' lists, and _BeneficiaryBankList holds the accepted bank codes. Some message texts are format
' templates fetched from MsgReader by key and filled with "Record", the record number and the
' field name.
Imports System.Globalization
Imports System.Text
Imports System.Data.OleDb

Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate

Imports System.Text.RegularExpressions

Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat


    ''' <summary>
    ''' Validates a single row. rowNumber is zero-based, so every message and RecordNo shows
    ''' rowNumber + 1, and column ordinals are reported one-based as Ordinal + 1. Several checks can
    ''' fire for the same field, so one row can produce more than one error per column.
    ''' </summary>
    Sub ValidateMYFields(ByRef _previewRecord As DataRow, rowNumber As Integer)
        Dim _validationError As FileFormatError

        ' IsMatch on this pattern is true when the text holds at least one non-digit, so a match
        ' means the value is rejected. For example, "12-34" matches on "-".
        Dim _regNumeric As Regex = New Regex("[^0-9]", RegexOptions.Compiled)
        ' Same inverted use as the digit pattern: a match means at least one character is outside
        ' a-z, A-Z and 0-9, such as a space or a hyphen.
        Dim _regAlphaNumeric As Regex = New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)
        Dim _regEmail As Regex = New Regex("^([A-Za-z0-9_.&!=${%}\-~]{1}([0-9A-Za-z_!&{=}$%.\-~]*))(@)([0-9A-Za-z_!&{=}$%.\-~]+)(\.)([A-Za-z]+)$", RegexOptions.Compiled)

        Dim isValid As Boolean

        ' Parses Value Date with the configured bank date format. The range and weekend checks
        ' below read _valueDate only after this call succeeds; an unreadable date yields just the
        ' "valid date" error.
        If HelperModule.IsDateDataType(_previewRecord("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, _valueDate, True) Then

            ' The window is inclusive on both ends: if today is the 1st, dates from the 1st
            ' through the 15th pass, and yesterday or the 16th fail.
            If (_valueDate < DateTime.Today.Date) Or (_valueDate > DateTime.Today.Date.AddDays(14)) Then
                _validationError = New FileFormatError()
                _validationError.ColumnName = "Value Date"
                _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                _validationError.Description = String.Format("Record: {0} Field: 'Value Date' should not be earlier than today and more than 14 calendar days.", rowNumber + 1)
                _validationError.RecordNo = rowNumber + 1
                _ValidationErrors.Add(_validationError)
                _ErrorAtMandatoryField = True
            End If

            ' Weekday uses Sunday as the first day by default, so 1 is Sunday and 7 is Saturday. A
            ' weekend date outside the 14-day window gets both errors.
            If Weekday(_valueDate) = 1 Or Weekday(_valueDate) = 7 Then
                _validationError = New FileFormatError()
                _validationError.ColumnName = "Value Date"
                _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                _validationError.Description = String.Format("Record: {0} Field: 'Value Date' should not fall on Saturday or Sunday.", rowNumber + 1)
                _validationError.RecordNo = rowNumber + 1
                _ValidationErrors.Add(_validationError)
                _ErrorAtMandatoryField = True
            End If

        Else
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Value Date"
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Value Date' should be a valid date.", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
            _ErrorAtMandatoryField = True
        End If


        ' Debit Type must be exactly the text "0". The value is not trimmed, so " 0" is rejected.
        If _previewRecord("Debit Type").ToString <> "0" Then
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Debit Type"
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Debit Type").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Debit Type' is not valid.", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
            _ErrorAtMandatoryField = True
        End If


        ' Values of three characters or fewer skip this check. Longer values must end with the
        ' case-sensitive suffix "MYR": "1234567890MYR" passes and "1234567890USD" fails.
        If (_previewRecord("Settlement Account No.").ToString.Length > 3) And (Not _previewRecord("Settlement Account No.").ToString.EndsWith("MYR")) Then
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Settlement Account No."
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No.").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Settlement Account No.' currency is invalid.", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
            _ErrorAtMandatoryField = True
        End If


        ' The comparison trims the value and ignores case, so " myr " is accepted.
        If Not _previewRecord("Currency").ToString.Trim.Equals("MYR", StringComparison.InvariantCultureIgnoreCase) Then
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Currency"
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Currency' must be 'MYR'.", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
            _ErrorAtMandatoryField = True
        End If

        ' The ceiling is the Amount field's BankSampleValue, and both sides are read with Val.
        ' Unlike most checks, this one leaves _ErrorAtMandatoryField unchanged.
        If Val(_previewRecord("Amount").ToString) > Val(TblBankFields("Amount").BankSampleValue) Then
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Amount"
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Amount' cannot be greater than '" + TblBankFields("Amount").BankSampleValue.ToString + "' MYR.", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
        End If

        ' Counts the characters after the first '.'. For example, "12.345" has the point at index
        ' 2 and leaves "345", which is 3 digits and fails. A value that starts with '.' (index 0)
        ' is skipped.
        If _previewRecord("Amount").ToString.IndexOf(".") > 0 Then
            If _previewRecord("Amount").ToString.Substring(_previewRecord("Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record", rowNumber + 1, "Amount"), rowNumber + 1, True)
            End If
        End If

        ' The index of the point equals the number of characters before it. "123456789.5" has the
        ' point at 9, which is more than 8, so it fails. A value with no point gives -1 and does
        ' not trigger this check.
        If _previewRecord("Amount").ToString.IndexOf(".") > 8 Then
            AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 8-integers.", "Record", rowNumber + 1, "Amount"), rowNumber + 1, True)
        End If


        ' An empty account number skips the digit-only check. Any non-digit, including spaces,
        ' fails it.
        If (_previewRecord("Beneficiary Account No.").ToString.Length > 0) And (_regNumeric.IsMatch(_previewRecord("Beneficiary Account No.").ToString)) Then
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Beneficiary Account No."
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' allows only numeric values (0-9).", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
            _ErrorAtMandatoryField = True
        End If

        ' The minimum length of 6 applies only when the Beneficiary Bank Code field has a
        ' configured BankSampleValue and the row's bank code equals it exactly, with case and
        ' spaces counted. For example, account "12345" with that code fails, while the same
        ' account with any other code passes.
        If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Beneficiary Bank Code").BankSampleValue) Then
            If _previewRecord("Beneficiary Account No.").ToString.Length < 6 Then
                If _previewRecord("Beneficiary Bank Code").ToString = TblBankFields("Beneficiary Bank Code").BankSampleValue Then
                    _validationError = New FileFormatError()
                    _validationError.ColumnName = "Beneficiary Account No."
                    _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1
                    _validationError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' cannot be less than 6-digits.", rowNumber + 1)

                    _validationError.RecordNo = rowNumber + 1
                    _ValidationErrors.Add(_validationError)
                    _ErrorAtMandatoryField = True

                End If
            End If
        End If

        ' isValid is reset here because the bank-code lookup, Segment Code check and
        ' Identification Type check below all reuse this flag.
        isValid = False
        ' The code is trimmed before the length test, so " ABCD1234 " counts as 8 characters. Only
        ' 8-character codes go on to the list lookup.
        If _previewRecord("Beneficiary Bank Code").ToString.Trim.Length <> 8 Then
            _validationError = New FileFormatError()
            _validationError.ColumnName = "Beneficiary Bank Code"
            _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank Code").Ordinal + 1
            _validationError.Description = String.Format("Record: {0} Field: 'Beneficiary Bank Code' must be exactly 8-characters.", rowNumber + 1)
            _validationError.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_validationError)
            _ErrorAtMandatoryField = True
        Else
            ' If _BeneficiaryBankList is blank, no lookup runs, isValid stays False, and every
            ' 8-character code is reported as not found.
            If _BeneficiaryBankList.Trim.Length > 0 And Not isValid Then
                Dim _byBankCodeList() As String
                _byBankCodeList = _BeneficiaryBankList.Split(","c)

                ' Entries come from a plain comma split and are compared case-insensitively with
                ' the untrimmed row value. Spaces around the commas in the list therefore become
                ' part of an entry.
                For Each _code In _byBankCodeList
                    If _previewRecord("Beneficiary Bank Code").ToString.Equals(_code, StringComparison.InvariantCultureIgnoreCase) Then
                        isValid = True
                        Exit For
                    End If
                Next
            End If


            If Not isValid Then
                _validationError = New FileFormatError()
                _validationError.ColumnName = "Beneficiary Bank Code"
                _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank Code").Ordinal + 1
                ' The MsgReader template is filled with "Record", the one-based record number and
                ' the field name, in that order, and the contact text is appended after it.
                _validationError.Description = String.Format(MsgReader.GetString("E09050030") + " Please contact the bank.", "Record", rowNumber + 1, "Beneficiary Bank Code")
                _validationError.RecordNo = rowNumber + 1
                _ValidationErrors.Add(_validationError)
                _ErrorAtMandatoryField = True
            End If

        End If

        ' Only a non-blank Segment Code is checked. If the DefaultValue list is empty, any value
        ' is accepted. Otherwise the value must equal one comma-separated entry, ignoring case.
        ' The blank test trims the value but the comparison does not.
        If _previewRecord("Segment Code").ToString.Trim <> String.Empty Then
            isValid = False
            If Not IsNothingOrEmptyString(TblBankFields("Segment Code").DefaultValue) Then
                If TblBankFields("Segment Code").DefaultValue.Length > 0 Then
                    Dim _bySegmentCode() As String
                    If TblBankFields("Segment Code").DefaultValue.Length > 0 Then
                        _bySegmentCode = TblBankFields("Segment Code").DefaultValue.Split(","c)
                        For Each _code In _bySegmentCode
                            If _previewRecord("Segment Code").ToString.Equals(_code, StringComparison.InvariantCultureIgnoreCase) Then
                                isValid = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not isValid Then
                        _validationError = New FileFormatError()
                        _validationError.ColumnName = "Segment Code"
                        _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Segment Code").Ordinal + 1
                        _validationError.Description = String.Format("Tranaction Record: {0} Field: 'Segment Code' is not valid.", rowNumber + 1)
                        _validationError.RecordNo = rowNumber + 1
                        _ValidationErrors.Add(_validationError)
                        _ErrorAtMandatoryField = True
                    End If
                End If
            End If
        End If

        ' Uses the same rule as Segment Code, with the allowed list taken from the Identification
        ' Type field's DefaultValue. A blank type skips this check but still reaches the Case Else
        ' branch below.
        If _previewRecord("Identification Type").ToString.Trim <> String.Empty Then
            isValid = False

            If Not IsNothingOrEmptyString(TblBankFields("Identification Type").DefaultValue) Then
                If TblBankFields("Identification Type").DefaultValue.Length > 0 Then
                    Dim _byIDType() As String
                    If TblBankFields("Identification Type").DefaultValue.Length > 0 Then
                        _byIDType = TblBankFields("Identification Type").DefaultValue.Split(","c)
                        For Each _code In _byIDType
                            If _previewRecord("Identification Type").ToString.Equals(_code, StringComparison.InvariantCultureIgnoreCase) Then
                                isValid = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not isValid Then
                        _validationError = New FileFormatError()
                        _validationError.ColumnName = "Identification Type"
                        _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Identification Type").Ordinal + 1
                        _validationError.Description = String.Format("Tranaction Record: {0} Field: 'Identification Type' is not valid.", rowNumber + 1)
                        _validationError.RecordNo = rowNumber + 1
                        _ValidationErrors.Add(_validationError)
                        _ErrorAtMandatoryField = True
                    End If
                End If
            End If
        End If


        ' The trimmed type chooses the rules for Identification Number. "1" requires exactly 12
        ' digits, "2" allows at most 8 alphanumeric characters, and anything else, including
        ' blank, allows alphanumeric characters of any length.
        Select Case _previewRecord("Identification Type").ToString.Trim

            Case "1" 'NRIC
                ' This length check runs even when the number is blank, because a blank length of
                ' 0 is not 12. A blank number under type "1" therefore still gets an error.
                If _previewRecord("Identification Number").ToString.Trim.Length <> 12 Then
                    _validationError = New FileFormatError()
                    _validationError.ColumnName = "Identification Number"
                    _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Identification Number").Ordinal + 1
                    _validationError.Description = String.Format("Record: {0} Field: 'Identification Number' must be exactly 12-digits when 'Identification Type' is '1'.", rowNumber + 1)
                    _validationError.RecordNo = rowNumber + 1
                    _ValidationErrors.Add(_validationError)
                    _ErrorAtMandatoryField = True
                End If


                ' This runs separately from the length check, so "12345-678901" (12 characters)
                ' fails only here, and "ABC" fails both checks.
                If _previewRecord("Identification Number").ToString.Trim <> String.Empty And _regNumeric.IsMatch(_previewRecord("Identification Number").ToString.Trim) Then
                    _validationError = New FileFormatError()
                    _validationError.ColumnName = "Identification Number"
                    _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Identification Number").Ordinal + 1
                    _validationError.Description = String.Format("Record: {0} Field: 'Identification Number' allows only numeric (0-9) when 'Identification Type' is '1'.", rowNumber + 1)
                    _validationError.RecordNo = rowNumber + 1
                    _ValidationErrors.Add(_validationError)
                    _ErrorAtMandatoryField = True
                End If

            Case "2" 'Business Registration
                ' The length is measured after trimming, so "AB123456" (8 characters) passes and
                ' "AB1234567" (9 characters) fails.
                If _previewRecord("Identification Number").ToString.Trim.Length > 8 Then
                    _validationError = New FileFormatError()
                    _validationError.ColumnName = "Identification Number"
                    _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Identification Number").Ordinal + 1
                    _validationError.Description = String.Format("Record: {0} Field: 'Identification Number' must be within 8-characters when 'Identification Type' is '2'.", rowNumber + 1)
                    _validationError.RecordNo = rowNumber + 1
                    _ValidationErrors.Add(_validationError)
                    _ErrorAtMandatoryField = True
                End If

                If _previewRecord("Identification Number").ToString.Trim <> String.Empty And _regAlphaNumeric.IsMatch(_previewRecord("Identification Number").ToString.Trim) Then
                    _validationError = New FileFormatError()
                    _validationError.ColumnName = "Identification Number"
                    _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Identification Number").Ordinal + 1
                    _validationError.Description = String.Format("Record: {0} Field: 'Identification Number' allows only alpha-numeric (a-z, A-Z, 0-9).", rowNumber + 1)
                    _validationError.RecordNo = rowNumber + 1
                    _ValidationErrors.Add(_validationError)
                    _ErrorAtMandatoryField = True
                End If


            Case Else

                ' Accepts blank, and otherwise only letters and digits. "A1B2" passes and "A1-B2"
                ' fails.
                If _previewRecord("Identification Number").ToString.Trim <> String.Empty And _regAlphaNumeric.IsMatch(_previewRecord("Identification Number").ToString.Trim) Then
                    _validationError = New FileFormatError()
                    _validationError.ColumnName = "Identification Number"
                    _validationError.ColumnOrdinalNo = _PreviewTable.Columns("Identification Number").Ordinal + 1
                    _validationError.Description = String.Format("Record: {0} Field: 'Identification Number' allows only alpha-numeric (a-z, A-Z, 0-9) when 'Identification Type' is NOT '1'.", rowNumber + 1)
                    _validationError.RecordNo = rowNumber + 1
                    _ValidationErrors.Add(_validationError)
                    _ErrorAtMandatoryField = True
                End If
        End Select

        ' When the address holds a ';', each part is validated separately. Otherwise the whole
        ' value is validated as one address.
        If _previewRecord("Beneficiary Email Address (India, Malaysia)") <> "" Then
            If _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.Split(";"c).Length > 1 Then
                Dim lstEmail() As String

                Dim Counter As Integer
                lstEmail = _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.Split(";"c)
                For Counter = 0 To lstEmail.Length - 1
                    ' Each part must match the email pattern, contain an '@', and have no "@@"
                    ' after its first character. The loop exits at the first bad part, so at most
                    ' one format error is added here. A trailing ';' leaves an empty last part,
                    ' which fails the pattern.
                    If Not _regEmail.IsMatch(lstEmail(Counter)) OrElse lstEmail(Counter).IndexOf("@@") > 0 OrElse lstEmail(Counter).IndexOf("@") < 0 Then

                        AddValidationError("Beneficiary Email Address (India, Malaysia)", _PreviewTable.Columns("Beneficiary Email Address (India, Malaysia)").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", rowNumber + 1, "Beneficiary Email Address (India, Malaysia)"), rowNumber + 1, True)
                        Exit For
                    End If
                Next
            Else
                If Not _regEmail.IsMatch(_previewRecord("Beneficiary Email Address (India, Malaysia)").ToString) OrElse _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.IndexOf("@@") > 0 OrElse _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.IndexOf("@") < 0 Then

                    AddValidationError("Beneficiary Email Address (India, Malaysia)", _PreviewTable.Columns("Beneficiary Email Address (India, Malaysia)").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", rowNumber + 1, "Beneficiary Email Address (India, Malaysia)"), rowNumber + 1, True)
                End If
            End If

            ' This check runs on the whole value after the format check above. A comma placed
            ' after the first '@' adds another error for the same field. With no comma, IndexOf
            ' returns -1, which is never greater, so nothing is added.
            If _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.IndexOf(",") > _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.IndexOf("@") Then
                AddValidationError("Beneficiary Email Address (India, Malaysia)", _PreviewTable.Columns("Beneficiary Email Address (India, Malaysia)").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", rowNumber + 1, "Beneficiary Email Address (India, Malaysia)"), rowNumber + 1, True)
            End If
        End If

        ' Applies the same rules as the beneficiary address: ';'-separated parts, the same
        ' pattern, the "@@" and '@' tests, stopping at the first bad part, and the trailing comma
        ' check.
        If _previewRecord("Applicant E-mail Address (Malaysia)") <> "" Then
            If _previewRecord("Applicant E-mail Address (Malaysia)").ToString.Split(";"c).Length > 1 Then
                Dim lstEmail() As String

                Dim Counter As Integer
                lstEmail = _previewRecord("Applicant E-mail Address (Malaysia)").ToString.Split(";"c)
                For Counter = 0 To lstEmail.Length - 1
                    If Not _regEmail.IsMatch(lstEmail(Counter)) OrElse lstEmail(Counter).IndexOf("@@") > 0 OrElse lstEmail(Counter).IndexOf("@") < 0 Then

                        AddValidationError("Applicant E-mail Address (Malaysia)", _PreviewTable.Columns("Applicant E-mail Address (Malaysia)").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", rowNumber + 1, "Applicant E-mail Address (Malaysia)"), rowNumber + 1, True)
                        Exit For
                    End If
                Next
            Else
                If Not _regEmail.IsMatch(_previewRecord("Applicant E-mail Address (Malaysia)").ToString) OrElse _previewRecord("Applicant E-mail Address (Malaysia)").ToString.IndexOf("@@") > 0 OrElse _previewRecord("Applicant E-mail Address (Malaysia)").ToString.IndexOf("@") < 0 Then

                    AddValidationError("Applicant E-mail Address (Malaysia)", _PreviewTable.Columns("Applicant E-mail Address (Malaysia)").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", rowNumber + 1, "Applicant E-mail Address (Malaysia)"), rowNumber + 1, True)
                End If
            End If

            If _previewRecord("Applicant E-mail Address (Malaysia)").ToString.IndexOf(",") > _previewRecord("Applicant E-mail Address (Malaysia)").ToString.IndexOf("@") Then
                AddValidationError("Applicant E-mail Address (Malaysia)", _PreviewTable.Columns("Applicant E-mail Address (Malaysia)").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", rowNumber + 1, "Applicant E-mail Address (Malaysia)"), rowNumber + 1, True)
            End If
        End If

        ' Uses the same two-decimal rule as Amount: the characters after the first '.' are counted
        ' only when the point is not the first character.
        If _previewRecord("Invoice Amount").ToString.IndexOf(".") > 0 Then
            If _previewRecord("Invoice Amount").ToString.Substring(_previewRecord("Invoice Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record", rowNumber + 1, "Invoice Amount"), rowNumber + 1, True)
            End If
        End If

        ' Formatting the absolute value with "#.00" always produces a point, so this check also
        ' covers whole numbers and negative values. For example, -123456789 becomes
        ' "123456789.00", where the point is at index 9, which is more than 8, so it fails. A
        ' value of 0.5 becomes ".50", which passes.
        If Math.Abs(Val(_previewRecord("Invoice Amount").ToString)).ToString("#.00").IndexOf(".") > 8 Then
            AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 8-integers.", "Record", rowNumber + 1, "Invoice Amount"), rowNumber + 1, True)
        End If

        ' Invoice Amount is compared with the Amount field's BankSampleValue, not with a ceiling
        ' of its own. This call passes False where the other AddValidationError calls pass True,
        ' matching the Amount ceiling check above, which does not set _ErrorAtMandatoryField.
        If Val(_previewRecord("Invoice Amount").ToString) > Val(TblBankFields("Amount").BankSampleValue) Then
            AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' cannot be greater than '" + TblBankFields("Amount").BankSampleValue + "' MYR.", "Record", rowNumber + 1, "Invoice Amount"), rowNumber + 1, False)
        End If

    End Sub


End Class
