' Validates one preview row of an India invoice payment file and records every rule it breaks.
' Each failure adds an error either by building a FileFormatError into _ValidationErrors or by
' calling AddValidationError. The checks cover the value date window and bank holidays, debit type
' against confidentiality, settlement account length and currency suffix, amount precision, the
' beneficiary account, bank code and email, and forbidden characters in free-text fields. No check
' returns early, so one row can collect several errors, and the record number shown in messages is
' always rowNumber + 1. The code reads shared class state: column ordinals from _PreviewTable, the
' date format from TblBankFields, the parsed _valueDate, BankCode and GCP_INV_COUNTRY.
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.Common

Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat
#Region "Validate Invoice Statement Info Fields"
    ''' <summary>
    ''' Validate INFields
    ''' </summary>
    ''' <param name="rowNumber"></param>
    ''' <remarks></remarks>
    Private Sub ValidateINFields(ByRef _previewRecord As DataRow, ByVal rowNumber As Integer)
        ' Compile a regular expression
        Dim rNumericValue As New Regex("[^0-9]", RegexOptions.Compiled)
        ' Shared by every directly built error below; a new FileFormatError is created for each
        ' failure before it is filled and added, so earlier entries in _ValidationErrors are never
        ' overwritten.
        Dim _Er As FileFormatError
        ' Matches any single character outside a-z, A-Z and 0-9, so IsMatch returning True means
        ' the value contains at least one disallowed character, not that it is valid.
        Dim rAlphaNumeric As New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)
        ' Anchored at both ends. It takes a run of letters, digits, underscore, dot or hyphen,
        ' then one '@', then a domain of the same characters, then a dot and a run of
        ' letters. Spaces, commas and semicolons never match, so list separators must be
        ' split off before testing.
        Dim rEmail As New Regex("^([A-Za-z0-9_.\-]{1}([0-9A-Za-z_.\-]*))(@)([0-9A-Za-z_.\-]+)(\.)([A-Za-z]+)$", RegexOptions.Compiled)
        ' The value is parsed with the date format configured for the "Value Date" bank field. The
        ' range and holiday checks inside this branch read _valueDate and run only when parsing
        ' succeeds, so an unparseable date yields just the "valid date" error from the Else
        ' branch.
        If IsDateDataType(_previewRecord("Value Date").ToString(), "", TblBankFields("Value Date").DateFormat, _valueDate, True) Then
            ' Accepts today through today plus 20 days, both ends inclusive. If today is 1 March,
            ' 1 March to 21 March pass, while 28 February or 22 March add an error.
            If Date.Compare(_valueDate, Date.Today) < 0 Or Date.Compare(_valueDate, Date.Today.AddDays(20)) > 0 Then
                _Er = New FileFormatError
                _Er.ColumnName = "Value Date"
                ' Every error in this method stores the column's DataTable ordinal plus 2 as its
                ' column number.
                _Er.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 2
                ' The row index is zero-based, so row 0 is reported as Record 1.
                _Er.Description = String.Format("Record: {0} Field: 'Value Date' should not be earlier than today and more than 20 calendar days.", rowNumber + 1)
                _Er.RecordNo = rowNumber + 1
                _ValidationErrors.Add(_Er)
                _ErrorAtMandatoryField = True
            End If
            ' The holiday lookup runs only for settlement accounts of at most 8 characters that do
            ' not end in "INR". A 12-character account ending in "INR" skips it, and so does a
            ' 9-character account, which is reported by the currency check further down.
            If _previewRecord("Settlement Account No.").ToString.Length < 9 And Not _previewRecord("Settlement Account No.").ToString.EndsWith("INR") Then
                ' The holiday lookup uses the parsed _valueDate and the class's BankCode.
                If IsBankHoliday(_valueDate, BankCode) Then
                    ' This message is labelled "Header" with an empty record number instead of the
                    ' row's number, and rowNumber is passed without the +1 used by the other
                    ' AddValidationError calls in this method.
                    AddValidationError("Value Date",
                       _PreviewTable.Columns("Value Date").Ordinal + 2,
                       String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Header", "", "Value Date"), rowNumber, True)
                End If
            End If
        Else
            ' Reached when the value date cannot be parsed with the configured format, which
            ' includes an empty cell.
            _Er = New FileFormatError
            _Er.ColumnName = "Value Date"
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Value Date' should be a valid date.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' An exact string comparison with no trimming, so only "0" and "1" pass. " 1", "01" or an
        ' empty cell are all rejected.
        If _previewRecord("Debit Type").ToString <> "1" And _previewRecord("Debit Type").ToString <> "0" Then
            _Er = New FileFormatError
            _Er.ColumnName = "Debit Type"
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Debit Type").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Debit Type' is not valid.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' This check is independent of the one above. With Confidential "1" and Debit Type "2",
        ' the row gets two errors, both on the Debit Type column.
        If _previewRecord("Confidential").ToString = "1" And _previewRecord("Debit Type").ToString <> "0" Then
            _Er = New FileFormatError
            _Er.ColumnName = "Debit Type"
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Debit Type").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Debit Type' must be '0' when 'Confidential' is '1'.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' Accounts longer than 8 characters must carry the "INR" suffix. "123456789" is rejected,
        ' "123456789INR" passes, and "12345678" is not checked here because it is exactly 8
        ' characters long.
        If _previewRecord("Settlement Account No.").ToString.Length > 8 And Not _previewRecord("Settlement Account No.").ToString.EndsWith("INR") Then
            _Er = New FileFormatError
            _Er.ColumnName = "Settlement Account No."
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No.").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Settlement Account No.' currency is invalid.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True

        End If
        ' Settlement Account No.
        If _previewRecord("Settlement Account No.").ToString.Length < 8 Then
            ' Together with the check above, a settlement account of 1 to 7 characters is reported
            ' as too short. A value of exactly 8 characters passes both checks, and 9 or more
            ' characters pass only with the "INR" ending.
            _Er = New FileFormatError
            _Er.ColumnName = "Settlement Account No."
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No.").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Settlement Account No.' is invalid. It should contain minimum of 8 digits.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' The currency is trimmed and compared case-insensitively, so " inr " passes and an empty
        ' cell fails.
        If Not _previewRecord("Currency").ToString.Trim.Equals("INR", StringComparison.InvariantCultureIgnoreCase) Then
            _Er = New FileFormatError
            _Er.ColumnName = "Currency"
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Currency' must be 'INR'.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' Amount
        If _previewRecord("Amount").ToString.IndexOf(".") > 0 Then
            ' Counts the characters after the first dot. "10.125" leaves "125", which is 3
            ' characters and adds an error. The enclosing IndexOf(".") > 0 test skips values with
            ' no dot and values starting with a dot, such as ".125".
            If _previewRecord("Amount").ToString.Substring(_previewRecord("Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("Amount",
                    _PreviewTable.Columns("Amount").Ordinal + 2,
                    String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record",
                                  rowNumber + 1,
                                  "Amount"), rowNumber + 1, True)
            End If
        End If
        ' This counts the raw characters before the dot, including any sign or grouping
        ' characters. "1234567890123.5" has its dot at index 13 and is reported. A value written
        ' with no dot gives IndexOf -1 and is not flagged by this test.
        If _previewRecord("Amount").ToString.IndexOf(".") > 12 Then
            AddValidationError("Amount",
                _PreviewTable.Columns("Amount").Ordinal + 2,
                String.Format("{0}: {1} Field: '{2}' should not include more than 12-integers.", "Record",
                              rowNumber + 1,
                              "Amount"), rowNumber + 1, True)
        End If
        ' Beneficiary Account No.
        If _previewRecord("Beneficiary Account No.").ToString.Length > 0 And rAlphaNumeric.IsMatch(_previewRecord("Beneficiary Account No.").ToString) Then
            ' Empty values pass because of the length guard. "AB-123" fails because rAlphaNumeric
            ' finds the hyphen.
            _Er = New FileFormatError
            _Er.ColumnName = "Beneficiary Account No."
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' allows only alpha-numeric (a-z, A-Z, 0-9).", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' All four conditions must hold: the class country is India in any case, the settlement
        ' account is exactly 8 characters, the beneficiary account is shorter than 8, and the bank
        ' code begins with "BOTM". A 7-character beneficiary account is fine for any other bank
        ' code.
        If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) And _
            _previewRecord("Settlement Account No.").ToString.Length = 8 AndAlso _
            _previewRecord("Beneficiary Account No.").ToString.Length < 8 AndAlso _
            _previewRecord("Beneficiary Bank Code").ToString.StartsWith("BOTM") Then
            ' This is reported on the Beneficiary Account No. column even though the condition
            ' also depends on the settlement account and the bank code.
            _Er = New FileFormatError
            _Er.ColumnName = "Beneficiary Account No."
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' cannot be less than 8-digits.", rowNumber + 1)

            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If
        ' Blank or all-space names are skipped. The start-character test below uses the untrimmed
        ' value, so " -Name" with a leading space passes.
        If _previewRecord("Beneficiary Name").ToString.Trim <> "" Then
            If _previewRecord("Beneficiary Name").ToString.StartsWith(":") _
                            OrElse _previewRecord("Beneficiary Name").ToString.StartsWith("-") _
                            OrElse _previewRecord("Beneficiary Name").ToString.StartsWith("/") Then
                ' The three start characters are the same ones checked for the address, the
                ' purpose of remittance and the message text.
                AddValidationError("Beneficiary Name",
                           _PreviewTable.Columns("Beneficiary Name").Ordinal + 2,
                             String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).",
                                             rowNumber + 1,
                                             "Beneficiary Name"), rowNumber + 1, True)

            End If
        End If

        ' Only the first character of the untrimmed address is tested for the leading-character
        ' rule. The position checks that follow run only when the trimmed address is non-blank.
        If _previewRecord("Beneficiary Address").ToString.Trim <> "" Then
            If _previewRecord("Beneficiary Address").ToString.StartsWith(":") _
                    OrElse _previewRecord("Beneficiary Address").ToString.StartsWith("-") _
                    OrElse _previewRecord("Beneficiary Address").ToString.StartsWith("/") Then
                ' A leading forbidden character and one at a later boundary position each add
                ' their own error for the same field.
                AddValidationError("Beneficiary Address",
                            _PreviewTable.Columns("Beneficiary Address").Ordinal + 2,
                            String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).",
                                            rowNumber + 1,
                                            "Beneficiary Address"), rowNumber + 1, True)

            End If

            ' The length guard keeps Substring(35, 1) in range. Index 35 is the 36th character,
            ' the first character after a 35-character block. A 40-character address with "/" as
            ' its 36th character is reported.
            If _previewRecord("Beneficiary Address").ToString.Length >= 36 Then
                If _previewRecord("Beneficiary Address").ToString.Substring(35, 1) = "-" _
                        OrElse _previewRecord("Beneficiary Address").ToString.Substring(35, 1) = ":" _
                    OrElse _previewRecord("Beneficiary Address").ToString.Substring(35, 1) = "/" Then

                    ' The text refers to the 36th position, matching the zero-based index 35
                    ' tested above.
                    AddValidationError("Beneficiary Address",
                                        _PreviewTable.Columns("Beneficiary Address").Ordinal + 2,
                                        String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 36th position.",
                                                      rowNumber + 1,
                                                      "Beneficiary Address"), rowNumber + 1, True)
                End If
            End If

            ' Index 70 is the 71st character, the start of the third 35-character block. An
            ' address of 70 characters or fewer never reaches this test.
            If _previewRecord("Beneficiary Address").ToString.Length >= 71 Then
                If _previewRecord("Beneficiary Address").ToString.Substring(70, 1) = "-" _
                    OrElse _previewRecord("Beneficiary Address").ToString.Substring(70, 1) = ":" _
                    OrElse _previewRecord("Beneficiary Address").ToString.Substring(70, 1) = "/" Then

                    ' Each boundary position is checked separately, so an address with forbidden
                    ' characters at both the 36th and 71st positions gets two errors.
                    AddValidationError("Beneficiary Address",
                                       _PreviewTable.Columns("Beneficiary Address").Ordinal + 2,
                                       String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 71st position.",
                                                     rowNumber + 1,
                                                     "Beneficiary Address"), rowNumber + 1, True)
                End If
            End If
        End If


        ' Purpose of Remittance gets only the leading-character rule, with no checks at later
        ' positions.
        If _previewRecord("Purpose of Remittance").ToString.Trim <> "" Then
            If _previewRecord("Purpose of Remittance").ToString.StartsWith(":") _
                            OrElse _previewRecord("Purpose of Remittance").ToString.StartsWith("-") _
                            OrElse _previewRecord("Purpose of Remittance").ToString.StartsWith("/") Then
                ' As with the other free-text fields, the leading character is taken from the
                ' untrimmed value.
                AddValidationError("Purpose of Remittance",
                           _PreviewTable.Columns("Purpose of Remittance").Ordinal + 2,
                             String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).",
                                             rowNumber + 1,
                                             "Purpose of Remittance"), rowNumber + 1, True)

            End If
        End If


        ' The message text gets the leading-character rule plus checks at five boundary positions
        ' spaced 35 characters apart (36, 71, 106, 141, 176). The number of position checks that
        ' run depends on the text's length.
        If _previewRecord("Message to Beneficiary").ToString.Trim <> "" Then
            If _previewRecord("Message to Beneficiary").ToString.StartsWith(":") _
                    OrElse _previewRecord("Message to Beneficiary").ToString.StartsWith("-") _
                    OrElse _previewRecord("Message to Beneficiary").ToString.StartsWith("/") Then
                ' This error is independent of the boundary-position errors that follow.
                AddValidationError("Message to Beneficiary",
                            _PreviewTable.Columns("Message to Beneficiary").Ordinal + 2,
                            String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).",
                                            rowNumber + 1,
                                            "Message to Beneficiary"), rowNumber + 1, True)

            End If

            ' Index 35 is the 36th character. The guard of length 36 or more keeps the Substring
            ' call in range.
            If _previewRecord("Message to Beneficiary").ToString.Length >= 36 Then
                If _previewRecord("Message to Beneficiary").ToString.Substring(35, 1) = "-" _
                        OrElse _previewRecord("Message to Beneficiary").ToString.Substring(35, 1) = ":" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(35, 1) = "/" Then

                    ' Reported per position, so a single message can collect up to six errors from
                    ' these checks.
                    AddValidationError("Message to Beneficiary",
                                        _PreviewTable.Columns("Message to Beneficiary").Ordinal + 2,
                                        String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 36th position.",
                                                      rowNumber + 1,
                                                      "Message to Beneficiary"), rowNumber + 1, True)
                End If
            End If

            ' Index 70 is the 71st character, the first character of the third 35-character block.
            If _previewRecord("Message to Beneficiary").ToString.Length >= 71 Then
                If _previewRecord("Message to Beneficiary").ToString.Substring(70, 1) = "-" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(70, 1) = ":" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(70, 1) = "/" Then

                    ' Uses the same message pattern as the 36th-position check, naming the 71st
                    ' position.
                    AddValidationError("Message to Beneficiary",
                                       _PreviewTable.Columns("Message to Beneficiary").Ordinal + 2,
                                       String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 71st position.",
                                                     rowNumber + 1,
                                                     "Message to Beneficiary"), rowNumber + 1, True)
                End If
            End If

            ' Index 105 is the 106th character, the first character of the fourth 35-character
            ' block. A message of 105 characters stops before this test.
            If _previewRecord("Message to Beneficiary").ToString.Length >= 106 Then
                If _previewRecord("Message to Beneficiary").ToString.Substring(105, 1) = "-" _
                        OrElse _previewRecord("Message to Beneficiary").ToString.Substring(105, 1) = ":" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(105, 1) = "/" Then

                    ' Uses the same message pattern, naming the 106th position.
                    AddValidationError("Message to Beneficiary",
                                        _PreviewTable.Columns("Message to Beneficiary").Ordinal + 2,
                                        String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 106th position.",
                                                      rowNumber + 1,
                                                      "Message to Beneficiary"), rowNumber + 1, True)
                End If
            End If

            ' Index 140 is the 141st character, the first character of the fifth 35-character
            ' block.
            If _previewRecord("Message to Beneficiary").ToString.Length >= 141 Then
                If _previewRecord("Message to Beneficiary").ToString.Substring(140, 1) = "-" _
                        OrElse _previewRecord("Message to Beneficiary").ToString.Substring(140, 1) = ":" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(140, 1) = "/" Then

                    ' Uses the same message pattern, naming the 141st position.
                    AddValidationError("Message to Beneficiary",
                                        _PreviewTable.Columns("Message to Beneficiary").Ordinal + 2,
                                        String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 141st position.",
                                                      rowNumber + 1,
                                                      "Message to Beneficiary"), rowNumber + 1, True)
                End If
            End If

            ' Index 175 is the 176th character, the start of the sixth block. Characters beyond it
            ' are not position-checked.
            If _previewRecord("Message to Beneficiary").ToString.Length >= 176 Then
                If _previewRecord("Message to Beneficiary").ToString.Substring(175, 1) = "-" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(175, 1) = ":" _
                    OrElse _previewRecord("Message to Beneficiary").ToString.Substring(175, 1) = "/" Then

                    ' This is the last boundary check, so forbidden characters at later positions
                    ' add no error.
                    AddValidationError("Message to Beneficiary",
                                       _PreviewTable.Columns("Message to Beneficiary").Ordinal + 2,
                                       String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 176th position.",
                                                     rowNumber + 1,
                                                     "Message to Beneficiary"), rowNumber + 1, True)
                End If
            End If
        End If

        'Beneficiary Bank Code'
        If _previewRecord("Beneficiary Bank Code").ToString.Trim.Length <> 11 Then
            ' The value is trimmed before its length is measured, so an empty or blank bank code
            ' (length 0) is reported. " ABCDEFGHIJK " with 11 inner characters passes.
            _Er = New FileFormatError
            _Er.ColumnName = "Beneficiary Bank Code"
            _Er.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank Code").Ordinal + 2
            _Er.Description = String.Format("Record: {0} Field: 'Beneficiary Bank Code' must be exactly 11-characters.", rowNumber + 1)
            _Er.RecordNo = rowNumber + 1
            _ValidationErrors.Add(_Er)
            _ErrorAtMandatoryField = True
        End If

        ' Beneficiary Email Address
        If _previewRecord("Beneficiary Email Address (India, Malaysia)") <> "" Then
            ' Holds the separate addresses when the field contains a list. Semicolons are tried
            ' first, so a value that uses both separators is split on ";" only, and any part still
            ' containing a comma then fails rEmail.
            Dim _emailSplit() As String
            ' Split on a string without the separator returns a one-element array, so a length
            ' above 1 means at least one semicolon is present.
            If _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.Split(";"c).Length > 1 Then
                _emailSplit = _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.Split(";"c)
                For EmailCounter As Integer = 0 To _emailSplit.Length - 1
                    ' A part passes only if rEmail matches, it has no "@@" after the first
                    ' character, and it contains an "@".
                    If Not rEmail.IsMatch(_emailSplit(EmailCounter)) OrElse _emailSplit(EmailCounter).IndexOf("@@") > 0 OrElse _emailSplit(EmailCounter).IndexOf("@") < 0 Then
                        ' The message text comes from MsgReader by key and is formatted with the
                        ' "Record" label, the one-based record number and the field name.
                        AddValidationError("Beneficiary Email Address (India, Malaysia)",
                                           _PreviewTable.Columns("Beneficiary Email Address (India, Malaysia)").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09030022"),
                                                         "Record",
                                                         rowNumber + 1,
                                                         "Beneficiary Email Address (India, Malaysia)"), rowNumber + 1, True)
                        ' Stops at the first bad address, so a list gets at most one email error
                        ' however many entries are invalid.
                        Exit For
                    End If
                Next
            ElseIf _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.Split(","c).Length > 1 Then
                ' Reached only when there is no semicolon but at least one comma. The parts are
                ' tested untrimmed, as in the semicolon branch.
                _emailSplit = _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.Split(","c)
                For EmailCounter As Integer = 0 To _emailSplit.Length - 1

                    ' Uses the same three-part test as the semicolon branch.
                    If Not rEmail.IsMatch(_emailSplit(EmailCounter)) OrElse _emailSplit(EmailCounter).IndexOf("@@") > 0 OrElse _emailSplit(EmailCounter).IndexOf("@") < 0 Then
                        ' This branch reads a different MsgReader key from the other two branches.
                        AddValidationError("Beneficiary Email Address (India, Malaysia)",
                                   _PreviewTable.Columns("Beneficiary Email Address (India, Malaysia)").Ordinal + 2,
                                   String.Format(MsgReader.GetString("E09020100"),
                                                 "Record",
                                                 rowNumber + 1,
                                                 "Beneficiary Email Address (India, Malaysia)"), rowNumber + 1, True)
                        ' As in the semicolon branch, only the first invalid address is reported.
                        Exit For
                    End If
                Next
            Else
                ' A single address with neither separator is tested whole. Any surrounding space
                ' makes rEmail fail.
                If Not rEmail.IsMatch(_previewRecord("Beneficiary Email Address (India, Malaysia)").ToString()) OrElse _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.IndexOf("@@") > 0 OrElse _previewRecord("Beneficiary Email Address (India, Malaysia)").ToString.IndexOf("@") < 0 Then
                    ' Uses the same message key as the semicolon branch.
                    AddValidationError("Beneficiary Email Address (India, Malaysia)",
                                       _PreviewTable.Columns("Beneficiary Email Address (India, Malaysia)").Ordinal + 2,
                                       String.Format(MsgReader.GetString("E09030022"),
                                                     "Record",
                                                     rowNumber + 1,
                                                     "Beneficiary Email Address (India, Malaysia)"), rowNumber + 1, True)
                End If
            End If


        End If

        'TDS Amount
        If _previewRecord("TDS Amount").ToString.IndexOf(".") > 0 Then
            ' Uses the same decimal rule as Amount. "5.1234" leaves "1234" and is reported, and a
            ' value with no dot or a leading dot skips this test.
            If _previewRecord("TDS Amount").ToString.Substring(_previewRecord("TDS Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("TDS Amount",
                                   _PreviewTable.Columns("TDS Amount").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record",
                                                 rowNumber + 1,
                                                 "TDS Amount"), rowNumber + 1, True)
            End If
        End If

        ' Unlike the Amount check, the value is first normalised: Val parses it, Math.Abs drops
        ' any sign, and "#.00" always writes a dot. "1234567890123" becomes "1234567890123.00"
        ' with the dot at index 13 and is reported. 0.5 becomes ".50" with the dot at index 0, and
        ' non-numeric text gives Val 0 and ".00", which passes.
        If Math.Abs(Val(_previewRecord("TDS Amount").ToString)).ToString("#.00").IndexOf(".") > 12 Then
            ' Triggered when the whole-number part has 13 or more digits after the sign is
            ' removed.
            AddValidationError("TDS Amount",
                               _PreviewTable.Columns("TDS Amount").Ordinal + 2,
                               String.Format("{0}: {1} Field: '{2}' should not include more than 12-integers.", "Record",
                                             rowNumber + 1,
                                             "TDS Amount"), rowNumber + 1, True)
        End If

        'Invoice Amount
        If _previewRecord("Invoice Amount").ToString.IndexOf(".") > 0 Then
            ' Same decimal-places rule as Amount, applied to Invoice Amount. A value ending in a
            ' dot, such as "12.", leaves an empty remainder and passes.
            If _previewRecord("Invoice Amount").ToString.Substring(_previewRecord("Invoice Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("Invoice Amount",
                                   _PreviewTable.Columns("Invoice Amount").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record",
                                                 rowNumber + 1,
                                                 "Invoice Amount"), rowNumber + 1, True)
            End If
        End If
        ' Same normalised digit count as TDS Amount. "-999999999999.99" has its sign removed and
        ' keeps 12 digits before the dot, so it passes.
        If Math.Abs(Val(_previewRecord("Invoice Amount").ToString)).ToString("#.00").IndexOf(".") > 12 Then
            ' Reported on the Invoice Amount column with the same message pattern as the other
            ' amount fields.
            AddValidationError("Invoice Amount",
                               _PreviewTable.Columns("Invoice Amount").Ordinal + 2,
                               String.Format("{0}: {1} Field: '{2}' should not include more than 12-integers.", "Record",
                                             rowNumber + 1,
                                             "Invoice Amount"), rowNumber + 1, True)
        End If

        'Net Amount
        If _previewRecord("Net Amount").ToString.IndexOf(".") > 0 Then
            ' Same decimal-places rule, applied to Net Amount.
            If _previewRecord("Net Amount").ToString.Substring(_previewRecord("Net Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("Net Amount",
                                   _PreviewTable.Columns("Net Amount").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record",
                                                 rowNumber + 1,
                                                 "Net Amount"), rowNumber + 1, True)
            End If
        End If
        ' Same normalised digit count as the other invoice amounts. An empty cell is read as 0 by
        ' Val and passes.
        If Math.Abs(Val(_previewRecord("Net Amount").ToString)).ToString("#.00").IndexOf(".") > 12 Then
            ' Uses the same message pattern as the other amount fields.
            AddValidationError("Net Amount",
                               _PreviewTable.Columns("Net Amount").Ordinal + 2,
                               String.Format("{0}: {1} Field: '{2}' should not include more than 12-integers.", "Record",
                                             rowNumber + 1,
                                             "Net Amount"), rowNumber + 1, True)
        End If
        'Discount Amount
        If _previewRecord("Discount Amount").ToString.IndexOf(".") > 0 Then
            ' Same decimal-places rule, applied to Discount Amount. This is the last check, and
            ' the method ends without returning any result besides the errors it added.
            If _previewRecord("Discount Amount").ToString.Substring(_previewRecord("Discount Amount").ToString.IndexOf(".") + 1).Length > 2 Then
                AddValidationError("Discount Amount",
                                   _PreviewTable.Columns("Discount Amount").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record",
                                                 rowNumber + 1,
                                                 "Discount Amount"), rowNumber + 1, True)
            End If
        End If
        ' Same normalised digit count, where 13 or more digits before the dot are reported.
        If Math.Abs(Val(_previewRecord("Discount Amount").ToString)).ToString("#.00").IndexOf(".") > 12 Then
            ' Uses the same message pattern as the other amount fields, reported on the Discount
            ' Amount column.
            AddValidationError("Discount Amount",
                               _PreviewTable.Columns("Discount Amount").Ordinal + 2,
                               String.Format("{0}: {1} Field: '{2}' should not include more than 12-integers.", "Record",
                                             rowNumber + 1,
                                             "Discount Amount"), rowNumber + 1, True)
        End If

    End Sub
#End Region

End Class
