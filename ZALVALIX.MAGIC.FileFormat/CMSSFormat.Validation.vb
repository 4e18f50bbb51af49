Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text
Imports System.Globalization
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Partial Public Class CMSSFormat
    Inherits BaseFileFormat


#Region "Validation"

    ''' <summary>
    ''' Checks each row of _PreviewTable and adds a FileFormatError for every rule broken.
    ''' Errors are collected rather than thrown, so validation continues through all rows. For
    ''' Domestic and Book rows, disallowed characters are rewritten in place in the preview
    ''' data. Unexpected exceptions are rethrown as System.Exception with a prefixed message.
    ''' </summary>
    Protected Overrides Sub Validate()

        ' Each row runs through fixed-field checks first, then the party and bank checks, then a
        ' loop over every configured field that tests characters and, for Domestic and Book rows,
        ' rewrites them. Most rule breaks become entries in _ValidationErrors. An exception raised
        ' anywhere inside this block, such as from a missing column name, ends validation for the
        ' rest of the file and is rethrown by one of the two Catch clauses at the end.
        Try
            ' This pattern is not anchored, so IsMatch succeeds when any part of the text
            ' looks like an address. Trailing or leading extra text is not rejected.
            Dim regEX As New Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.Compiled)
            Dim regEXVal As New Regex("^([A-Za-z0-9_.\-!#$%&'*+/=?^`{|}~]{1}([0-9A-Za-z_.\-!#$%&'*+/=?^`{|}~]*))(@)([0-9A-Za-z_.\-!#$%&'*+/=?^`{|}~]+)[.]([A-Za-z]+)$", RegexOptions.Compiled)
            ' The parts of a multi-address Option 9 value are stored here. The array is reassigned
            ' before each use, so parts from one row never leak into the next.
            Dim emailSplit As String()
            ' This regex matches any character other than an ASCII letter or digit, so IsMatch
            ' being True means the value contains a disallowed character, including a space.
            Dim ValRegEx As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
            ' This counter is zero-based. Every record number shown to the user is intRowNo +
            ' 1.
            Dim intRowNo As Integer = 0

            ' This scratch variable is shared by the Forward Contract No. and End to End
            ' Identification checks. Each block assigns it before reading it, so one field's text
            ' is never tested as the other's.
            Dim strField As String
            ' This flag and the next one are combined near the end of the Exchange Method checks.
            ' That combined test adds one extra error only when both the currency and the
            ' settlement account failed on the same row.
            Dim isCurrencyNumValid As Boolean
            Dim isAccountNumValid As Boolean
            ' This flag spans the whole file, not one row. It drives the single message box
            ' shown after the loop.
            Dim ExistsInvalidCharacter As Boolean = False

            'Validate TransactionDetails datatable first
            For Each dr As DataRow In _PreviewTable.Rows
                ' Both flags are reset for each row, so one row's invalid account or currency
                ' never affects the next row.
                isCurrencyNumValid = True
                isAccountNumValid = True

                ' The payment type is trimmed and compared in upper case. For example, "
                ' domestic " counts as Domestic.
                Dim currentPaymentType As String = dr.Item("Payment Type").ToString().Trim()
                ' The country comes from a shared helper value, not from the row, so every row in
                ' the file passes the same country to the two name and address helpers.
                Dim currentCountry As String = ZALVALIX.MAGIC.Common.HelperModule.CMSSCOUNTRY.ToString()
                ' At most one of these three flags can be True, because each one needs an exact
                ' match with a different string. A value such as "BOOK" or "BOOK-TRANSFER" leaves
                ' all three False. Such a row then takes the non-International branches below and,
                ' in the character loop, the final catch-all branch.
                Dim isDomestic As Boolean = False
                Dim isBook As Boolean = False
                Dim isInternational As Boolean = False
                If currentPaymentType.ToString.ToUpper() = "DOMESTIC" Then
                    isDomestic = True
                End If
                ' The match needs exactly one space between the two words. "BOOK  TRANSFER" with
                ' two spaces is not recognised as a book transfer.
                If currentPaymentType.ToString.ToUpper = "BOOK TRANSFER" Then
                    isBook = True
                End If
                If currentPaymentType.ToString.ToUpper = "INTERNATIONAL" Then
                    isInternational = True
                End If

                'Account Number
                If dr.Item("Settlement Account No. Other Identification").ToString <> "" Then
                    ' Any space, hyphen or other symbol in the settlement account produces
                    ' this error.
                    If ValRegEx.IsMatch(dr.Item("Settlement Account No. Other Identification").ToString()) Then
                        ' The message template is looked up by key and filled with "Record", the
                        ' one-based row number and the column name. The character check and the
                        ' length check below are independent. For example, "12-3" breaks both
                        ' rules and gets two errors.
                        AddValidationError("Settlement Account No. Other Identification", _PreviewTable.Columns("Settlement Account No. Other Identification").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", intRowNo + 1, "Settlement Account No. Other Identification"), intRowNo + 1, True)
                    End If

                    ' The minimum length is 6 characters. For example, "12345" fails and
                    ' "123456" passes. This is the only check that clears isAccountNumValid.
                    If dr.Item("Settlement Account No. Other Identification").ToString.Length < 6 Then
                        ' This error is built by hand rather than through AddValidationError, so
                        ' the block sets _ErrorAtMandatoryField itself. The same pattern appears
                        ' in every inline FileFormatError block in this method.
                        Dim er As New FileFormatError
                        er.ColumnName = "Settlement Account No. Other Identification"
                        er.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No. Other Identification").Ordinal + 1
                        er.Description = String.Format("Record: {0} " +
                                                       "Field: 'Settlement Account No. Other Identification' is not a valid 'Settlement Account No. Other Identification'. " +
                                                       "Data length is too short.", intRowNo + 1)
                        er.RecordNo = (intRowNo + 1)
                        _ValidationErrors.Add(er)
                        _ErrorAtMandatoryField = True
                        isAccountNumValid = False
                    End If
                End If

                'Value Date
                Dim startDate As Date
                ' The expected date pattern comes from the configured Value Date field, so
                ' changing that configuration changes which texts parse successfully.
                Dim valDate1 As String = TblBankFields("Value Date").DateFormat
                ' The window and weekend checks use startDate only when parsing succeeds. A date
                ' that fails to parse gets only the "valid date" error below, and no range or
                ' weekday error.
                If ZALVALIX.MAGIC.Common.HelperModule.IsDateDataType(dr.Item("Value Date").ToString, "", valDate1, startDate, True) Then
                    ' The accepted window runs from today through today plus 19 days. If today
                    ' is day D, then D to D+19 pass, D+20 fails, and so does any day before D.
                    If startDate < DateTime.Today Or startDate >= DateTime.Today.AddDays(20) Then
                        ' Both ends of the window are measured from DateTime.Today on the machine
                        ' that runs validation. The same file can therefore pass on one day and
                        ' fail on a later one.
                        Dim er As New FileFormatError
                        er.ColumnName = "Value Date"
                        er.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                        er.Description = String.Format("Record: {0} " +
                                                       "Field: 'Value Date' must be greater than or equal to today's date and " +
                                                       "within 20 calendar days from Current Date.", intRowNo + 1)
                        er.RecordNo = (intRowNo + 1)
                        _ValidationErrors.Add(er)
                        _ErrorAtMandatoryField = True
                    End If

                    ' With Sunday as the first day of the week, Weekday returns 1 for Sunday
                    ' and 7 for Saturday.
                    If Weekday(startDate, FirstDayOfWeek.Sunday) = 1 OrElse Weekday(startDate, FirstDayOfWeek.Sunday) = 7 Then
                        ' This weekday test is separate from the window test. A Saturday that is
                        ' 25 days ahead therefore gets both the out-of-window error and the
                        ' weekend error.
                        AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must not be Saturday or Sunday.", "Record", intRowNo + 1, "Value Date"), intRowNo + 1, True)
                    End If
                Else
                    ' This error is raised for any text the configured format cannot parse,
                    ' including a blank Value Date.
                    Dim er As New FileFormatError
                    er.ColumnName = "Value Date"
                    er.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                    er.Description = String.Format("Record: {0} " +
                                                   "Field: 'Value Date' should be a valid date.", intRowNo + 1)
                    er.RecordNo = (intRowNo + 1)
                    _ValidationErrors.Add(er)
                    _ErrorAtMandatoryField = True
                End If

                'Payment Type (mandatory)
                If dr.Item("Payment Type").ToString() <> "" Then
                    ' currValid starts as False for every row. It can turn True only when some
                    ' entry of the configured list matches.
                    Dim currValid As Boolean = False
                    ' When no list is configured, any non-blank payment type is accepted. A
                    ' blank Payment Type skips this check entirely.
                    If Not IsNothingOrEmptyString(TblBankFields("Payment Type").DefaultValue) Then
                        If TblBankFields("Payment Type").DefaultValue.Length > 0 Then
                            ' The row value is trimmed, but the list entries are compared
                            ' exactly as they were split on commas. A configured list with
                            ' spaces after the commas will not match those entries.
                            For Each paymenttyp As String In TblBankFields("Payment Type").DefaultValue.Split(",")
                                If dr.Item("Payment Type").ToString.Trim.Equals(paymenttyp, StringComparison.InvariantCultureIgnoreCase) Then
                                    currValid = True
                                    Exit For
                                End If
                            Next

                            ' This error needs a configured, non-empty list and a non-blank value
                            ' that matched none of its entries. For example, with a list of
                            ' "Domestic,International", the value "Book Transfer" fails.
                            If Not currValid Then
                                Dim er As New FileFormatError
                                er.ColumnName = "Payment Type"
                                er.ColumnOrdinalNo = _PreviewTable.Columns("Payment Type").Ordinal + 1
                                er.Description = String.Format("Record: {0} " +
                                                               "Field: ' is not a valid 'Payment Type'.", intRowNo + 1)
                                er.RecordNo = (intRowNo + 1)
                                _ValidationErrors.Add(er)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If

                'Currency
                If dr.Item("Currency").ToString() <> "" Then
                    ' As with Payment Type, a blank Currency skips the list check entirely, and a
                    ' missing list accepts any currency.
                    Dim currValid As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) Then
                        If TblBankFields("Currency").DefaultValue.Length > 0 Then
                            ' Unlike Payment Type, the Currency value is not trimmed before
                            ' comparison, so a padded currency code fails. The comparison
                            ' ignores case.
                            For Each curr As String In TblBankFields("Currency").DefaultValue.Split(",")
                                If dr.Item("Currency").ToString.Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                    currValid = True
                                    Exit For
                                End If
                            Next

                            If Not currValid Then
                                Dim er As New FileFormatError
                                er.ColumnName = "Currency"
                                er.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
                                er.Description = String.Format("Record: {0} " +
                                                               "Field: 'Currency' is not a valid 'Currency'.", intRowNo + 1)
                                er.RecordNo = (intRowNo + 1)
                                _ValidationErrors.Add(er)
                                _ErrorAtMandatoryField = True
                                ' Clearing this flag affects only the combined
                                ' currency-and-account message further down. The other checks in
                                ' this row are not affected.
                                isCurrencyNumValid = False
                            End If
                        End If
                    End If
                End If

                'Validate Amount
                If IsNumeric(dr.Item("Amount").ToString) = False Then
                    ' VB IsNumeric returns False for an empty string, so a blank Amount gets this
                    ' error. The zero-or-negative check below skips blank values, so a blank
                    ' Amount is reported only once.
                    AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must be numeric.", "Record", intRowNo + 1, "Amount"), intRowNo + 1, True)
                End If

                ' In consolidated mode, a zero or negative amount is not reported.
                If Not IsConsolidated Then
                    ' Blank amounts are left to the numeric check above.
                    If dr.Item("Amount").ToString <> "" Then
                        ' Val reads the leading number with '.' as the decimal separator. For
                        ' example, "0.00" gives 0 and fails, and "-5" gives -5 and fails. This
                        ' error does not set _ErrorAtMandatoryField.
                        If Val(dr.Item("Amount").ToString) <= 0 Then
                            Dim er As New FileFormatError
                            er.ColumnName = "Amount"
                            er.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                            er.Description = String.Format("Record: {0} " +
                                                           "Field: 'Amount' should not be zero or negative.", intRowNo + 1)
                            er.RecordNo = (intRowNo + 1)
                            _ValidationErrors.Add(er)
                        End If
                    End If
                End If

                ' Exchange Method and its pairing with the forward contract are checked only
                ' when a method is given. A blank method skips both.
                If dr.Item("Exchange Method").ToString <> "" Then
                    ' valid is reset here for each row. It becomes True only on a case-insensitive
                    ' match against the configured Exchange Method list.
                    Dim valid As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Exchange Method").DefaultValue) Then
                        If TblBankFields("Exchange Method").DefaultValue.Length > 0 Then
                            For Each exchMeth As String In TblBankFields("Exchange Method").DefaultValue.Split(",")
                                If dr.Item("Exchange Method").ToString.Equals(exchMeth, StringComparison.InvariantCultureIgnoreCase) Then
                                    valid = True
                                    Exit For
                                End If
                            Next

                            ' A value outside the list is reported and left as it is. Only a
                            ' matching value is uppercased in the Else branch.
                            If Not valid Then
                                AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} " +
                                                               "Field: 'Exchange Method' is not a valid 'Exchange Method'.", intRowNo + 1), intRowNo + 1, True)
                            Else
                                ' The value is uppercased only after it matches the configured
                                ' list. The SPOT and AGRD comparisons below are
                                ' case-sensitive, so they rely on this step. If the Exchange
                                ' Method list is empty, no uppercasing happens, and a
                                ' lowercase "spot" will not match.
                                dr.Item("Exchange Method") = dr.Item("Exchange Method").ToString().ToUpper()
                            End If
                        End If
                    End If

                    ' This check is reached only for a non-blank Exchange Method. SPOT
                    ' requires a blank contract number and AGRD requires one.
                    If dr.Item("Exchange Method").ToString.Trim = "SPOT" And dr.Item("Forward Contract No.").ToString.Trim <> "" Then
                        ' Both fields are trimmed before they are compared. For example, "SPOT"
                        ' with " FC1 " fails, and "SPOT" with "   " passes.
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1,
                                           String.Format("Record: {0} As 'Exchange Method' is 'SPOT', " +
                                           "Field: 'Forward Contract No.' should be blank", intRowNo + 1), intRowNo + 1, True)
                    ElseIf dr.Item("Exchange Method").ToString.Trim = "AGRD" And String.IsNullOrEmpty(dr.Item("Forward Contract No.").ToString.Trim) Then
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1,
                                           String.Format("Record: {0}. As 'Exchange Method' is 'AGRD', " +
                                                         "Field: 'Forward Contract No.' should NOT be blank", intRowNo + 1), intRowNo + 1, True)

                    End If
                End If

                ' isAccountNumValid is cleared only by the under-6-length rule, not by the
                ' character check. This message therefore needs a short account number
                ' together with a currency missing from the configured list.
                If Not isCurrencyNumValid And Not isAccountNumValid Then
                    ' The message is attached to the Exchange Method column, although it reports
                    ' the settlement account and the currency.
                    AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Both values of 'Settlement Account No. Other Identification' and 'Currency' are invalid. " +
                                                                "Validation for 'Exchange method' and 'Forward Contract No.' cannot be performed.", intRowNo + 1), intRowNo + 1, True)
                End If

                ' This check compares in upper case and runs even when the method list is not
                ' configured. A row with AGRD and a blank contract number can therefore get
                ' this error as well as the one above.
                If dr.Item("Exchange Method").ToString().ToUpper = "AGRD" AndAlso dr.Item("Forward Contract No.").ToString().Trim() = String.Empty Then
                    AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} 'Forward Contract No.' must be filled when 'Exchange method' is 'AGRD'.", intRowNo + 1), intRowNo + 1, True)
                End If

                ' Option 8 and Currency are compared ignoring case. When both are blank they count
                ' as equal, so a row with no currency and no Option 8 must still leave Exchange
                ' Method and Forward Contract No. blank.
                If dr.Item("Option 8").ToString().Equals(dr.Item("Currency").ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                    ' Unlike the SPOT and AGRD checks, this test is not trimmed, so an Exchange
                    ' Method holding only spaces still counts as filled here.
                    If dr.Item("Exchange Method").ToString() <> "" Then
                        Dim er As New FileFormatError
                        er.ColumnName = "Exchange Method"
                        er.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                        er.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if 'Option 8' and transaction 'Currency' are same.", intRowNo + 1)
                        er.RecordNo = (intRowNo + 1)
                        _ValidationErrors.Add(er)
                        _ErrorAtMandatoryField = True
                    End If

                    If dr.Item("Forward Contract No.").ToString() <> "" Then
                        Dim er As New FileFormatError
                        er.ColumnName = "Forward Contract No."
                        er.ColumnOrdinalNo = _PreviewTable.Columns("Forward Contract No.").Ordinal + 1
                        er.Description = String.Format("Record: {0}, Field: 'Forward Contract No.' should be blank if 'Option 8' and transaction 'Currency' are same.", intRowNo + 1)
                        er.RecordNo = (intRowNo + 1)
                        _ValidationErrors.Add(er)
                        _ErrorAtMandatoryField = True
                    End If

                End If

                ' The slash rules for the forward contract apply to every payment type
                ' whenever the field is non-blank.
                If dr.Item("Forward Contract No.").ToString <> "" Then

                    ' The untrimmed value is tested, so a leading or trailing space moves the
                    ' slash away from the ends. For example, " /A" does not fail the start-slash
                    ' rule.
                    strField = dr.Item("Forward Contract No.").ToString

                    ' Index 0 and the last index exist because the value was checked as
                    ' non-empty above. A single "/" fails both the start test and the end
                    ' test.
                    If (strField(0) = "/") Or (strField(strField.Length - 1) = "/") Then
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start or end with a single slash(/).", intRowNo + 1, "Forward Contract No."), intRowNo + 1, True)
                    End If

                    ' For example, "AB//12" fails, "AB/12" passes, and "/AB" fails only the
                    ' start-slash rule above.
                    If strField.Contains("//") Then
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRowNo + 1, "Forward Contract No."), intRowNo + 1, True)
                    End If

                End If

                'Purpose Type Trade
                If Not String.IsNullOrEmpty(dr.Item("Purpose Type Trade").ToString()) Then
                    ' These three Purpose Type fields must be empty for every payment type. The
                    ' test does not trim, so a value of a single space counts as filled and fails.
                    AddValidationError("Purpose Type Trade", _PreviewTable.Columns("Purpose Type Trade").Ordinal + 1, String.Format("Record: {0} Field: '{1}' field should be empty/blank", intRowNo + 1, "Purpose Type Trade"), intRowNo + 1, True)
                End If

                If Not String.IsNullOrEmpty(dr.Item("Purpose Type Intermediary Trade").ToString()) Then
                    AddValidationError("Purpose Type Intermediary Trade", _PreviewTable.Columns("Purpose Type Intermediary Trade").Ordinal + 1, String.Format("Record: {0} Field: '{1}' field should be empty/blank", intRowNo + 1, "Purpose Type Intermediary Trade"), intRowNo + 1, True)
                End If

                If Not String.IsNullOrEmpty(dr.Item("Purpose Type Non Trade").ToString()) Then
                    AddValidationError("Purpose Type Non Trade", _PreviewTable.Columns("Purpose Type Non Trade").Ordinal + 1, String.Format("Record: {0} Field: '{1}' field should be empty/blank", intRowNo + 1, "Purpose Type Non Trade"), intRowNo + 1, True)
                End If

                ' The Else branch covers every row that is not International, including blank
                ' or unrecognised payment types, even though the message names only Domestic
                ' and Book Transfer.
                If isInternational Then
                    ' For International rows, either purpose field may be given on its own. Only
                    ' supplying both at once is rejected.
                    If dr.Item("Purpose of Remittance (Contents)").ToString.Trim() <> "" AndAlso dr.Item("Purpose of Remittance (ISO Code)").ToString.Trim() <> "" Then
                        AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' and 'Purpose of Remittance (ISO)' should NOT entered at same time.", intRowNo + 1, "Purpose of Remittance (Contents)"), intRowNo + 1, True)
                    End If
                Else
                    ' Both purpose fields are trimmed before the check. A value made only of
                    ' spaces is therefore treated as blank and passes.
                    If dr.Item("Purpose of Remittance (Contents)").ToString.Trim() <> String.Empty Then
                        AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  should be blank for Domestic and Book Transfer.", intRowNo + 1, "Purpose of Remittance (Contents)"), intRowNo + 1, True)
                    End If
                    If dr.Item("Purpose of Remittance (ISO Code)").ToString.Trim() <> String.Empty Then
                        AddValidationError("Purpose of Remittance (ISO Code)", _PreviewTable.Columns("Purpose of Remittance (ISO Code)").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  should be blank for Domestic and Book Transfer.", intRowNo + 1, "Purpose of Remittance (ISO Code)"), intRowNo + 1, True)
                    End If

                End If

                ' For Domestic and Book rows, the slash, leading-character and 16-character
                ' rules all apply. International rows are limited only to 35 characters.
                If dr.Item("End to End Identification").ToString <> "" Then
                    ' The untrimmed value is kept, so every End to End Identification rule below,
                    ' including the length limits, counts leading and trailing spaces.
                    strField = dr.Item("End to End Identification").ToString
                    If (isBook = True) OrElse (isDomestic = True) Then
                        ' For example, "REF123/" fails and "REF/123" passes.
                        If (strField(0) = "/") Or (strField(strField.Length - 1) = "/") Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start or end with a single slash(/).", intRowNo + 1, "End to End Identification"), intRowNo + 1, True)
                        End If

                        If strField.Contains("//") Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRowNo + 1, "End to End Identification"), intRowNo + 1, True)
                        End If

                        ' Only the first character is tested, so " -REF" with a leading space
                        ' passes this rule.
                        If dr.Item("End to End Identification").ToString.StartsWith(":") OrElse dr.Item("End to End Identification").ToString.StartsWith("-") Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intRowNo + 1, "End to End Identification"), intRowNo + 1, True)
                        End If

                        ' For example, a 17-character reference fails here. That same reference is
                        ' still within the 35-character International limit.
                        If dr.Item("End to End Identification").ToString.Length > 16 Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be more than 16 character in length.", intRowNo + 1, "End to End Identification"), intRowNo + 1, True)
                        End If
                    End If
                    ' For International rows, only the length is checked. Slashes, hyphens and
                    ' colons anywhere in the value are accepted.
                    If isInternational = True Then
                        If dr.Item("End to End Identification").ToString.Length > 35 Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be more than 35 character in length.", intRowNo + 1, "End to End Identification"), intRowNo + 1, True)
                        End If
                    End If
                End If 'End to End Identification

                If (isDomestic = True) Then
                    ' The comparison is exact and untrimmed. A Domestic row with a blank Urgent
                    ' field, or with " 1", fails.
                    If dr.Item("Urgent").ToString <> "0" AndAlso dr.Item("Urgent").ToString <> "1" Then
                        AddValidationError("Urgent", _PreviewTable.Columns("Urgent").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be '0' o '1'.", intRowNo + 1, "Urgent"), intRowNo + 1, True)
                    End If
                Else
                    ' Every non-Domestic row must leave Urgent empty. This includes Book Transfer,
                    ' International and unrecognised types, and even "0" fails.
                    If Not String.IsNullOrEmpty(dr.Item("Urgent").ToString) Then
                        AddValidationError("Urgent", _PreviewTable.Columns("Urgent").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be blank.", intRowNo + 1, "Urgent"), intRowNo + 1, True)
                    End If
                End If

                ' When no Bank Charges list is configured, any non-blank value is accepted.
                ' Matching ignores case.
                If dr.Item("Bank Charges").ToString <> String.Empty Then
                    Dim valid As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Bank Charges").DefaultValue) Then
                        If TblBankFields("Bank Charges").DefaultValue.Length > 0 Then
                            ' Bank Charges is compared untrimmed and ignoring case against each
                            ' comma-separated entry of the configured list.
                            For Each curr As String In TblBankFields("Bank Charges").DefaultValue.Split(",")
                                If dr.Item("Bank Charges").ToString.Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                    valid = True
                                    Exit For
                                End If
                            Next

                            If Not valid Then
                                AddValidationError("Bank Charges", _PreviewTable.Columns("Bank Charges").Ordinal + 1, String.Format("Record: {0} Field: 'Bank Charge' is not a valid 'Bank Charge'.", intRowNo + 1), intRowNo + 1, True)
                            End If
                        End If
                    End If
                End If

                'Charge Account IBAN
                If dr.Item("Charge Account IBAN").ToString.Trim() <> String.Empty Then
                    ' This rule applies to every payment type. The value is trimmed, so spaces
                    ' alone pass.
                    AddValidationError("Charge Account IBAN", _PreviewTable.Columns("Charge Account IBAN").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be empty/NULL.", intRowNo + 1, "Charge Account IBAN"), intRowNo + 1, True)
                End If

                ' The comparison uses the current culture and ignores case, so "Cred" and
                ' "beneficiary" also count.
                If (dr.Item("Bank Charges").ToString.Equals("CRED", StringComparison.CurrentCultureIgnoreCase) OrElse dr.Item("Bank Charges").ToString.Equals("Beneficiary", StringComparison.CurrentCultureIgnoreCase)) Then
                    ' A Charge Account Other Identification value is rejected only with these two
                    ' charge options. With any other charge value, the field is not checked here.
                    If Not String.IsNullOrEmpty(dr.Item("Charge Account Other Identification")) Then
                        Dim er As New FileFormatError
                        er.ColumnName = "Charge Account Other Identification"
                        er.ColumnOrdinalNo = _PreviewTable.Columns("Charge Account Other Identification").Ordinal + 1
                        er.Description = String.Format("Record: {0}, Field: 'Charge Account Other Identification' should be blank if 'Bank Charge' is 'BENEFICIARY' or 'CRED'.", intRowNo + 1)
                        er.RecordNo = (intRowNo + 1)
                        _ValidationErrors.Add(er)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' A non-blank address is judged by EmailValidation, and a blank address counts
                ' as valid. When the result is False, every beneficiary and beneficiary bank
                ' check in the block below is skipped for this row, and no error is recorded
                ' for that reason here.
                Dim IsMailValidate As Boolean = False
                If dr.Item("Email Address").ToString.Trim() <> String.Empty Then
                    IsMailValidate = EmailValidation(dr.Item("Email Address").ToString.Trim())
                Else
                    IsMailValidate = True
                End If

                If IsMailValidate Then

                    ' Every beneficiary value is trimmed before it reaches the helper. Its
                    ' 140-character total is therefore counted without surrounding spaces.
                    Dim strBeneficiaryName As String = dr.Item("Beneficiary Name").ToString().Trim()
                    Dim strBeneficiaryAddressStreetName As String = dr.Item("Beneficiary Address / Street Name").ToString.Trim()
                    Dim strBeneficiaryCity As String = dr.Item("Beneficiary City / Town Name").ToString().Trim()
                    Dim strBeneficiaryPostCode As String = dr.Item("Beneficiary Post Code").ToString().Trim()
                    Dim strBeneficiarySubDepartment As String = dr.Item("Beneficiary Sub Department").ToString().Trim()
                    Dim strBeneficiaryDepartment As String = dr.Item("Beneficiary Department").ToString().Trim()
                    Dim strBeneficiaryTownLocationName As String = dr.Item("Beneficiary Town Location Name").ToString().Trim()
                    Dim strBeneficiaryDistrictName As String = dr.Item("Beneficiary District Name").ToString().Trim()
                    Dim strBeneficiaryCountrySubDivision As String = dr.Item("Beneficiary Country Sub Division").ToString().Trim()
                    Dim strBeneficiaryCountry As String = dr.Item("Beneficiary Country").ToString().Trim()

                    ' The helper returns a string of markers, which are tested by substring.
                    ' Several markers can be present at once, and each one produces its own
                    ' error.
                    Dim BeneNameCheck As String = BeneficiaryNameAddressLengthValidation(currentCountry, currentPaymentType, strBeneficiaryName, strBeneficiaryAddressStreetName, strBeneficiaryCity, strBeneficiaryCountry,
                                                                     strBeneficiaryPostCode, strBeneficiarySubDepartment, strBeneficiaryDepartment, strBeneficiaryTownLocationName, strBeneficiaryDistrictName,
                                                                     strBeneficiaryCountrySubDivision)

                    ' The helper adds the empty-name marker for every payment type. An
                    ' International row with no name gets this error as well.
                    If BeneNameCheck.Contains("BeneNameEmpty") Then
                        AddValidationError("Beneficiary Name", _PreviewTable.Columns("Beneficiary Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not be blank or empty", intRowNo + 1, "Beneficiary Name"), intRowNo + 1, True)
                    End If

                    ' The helper adds this marker only for Domestic and Book Transfer. For
                    ' example, a name of 40, an address of 80 and a city of 20 give 40 + 1 + 80 +
                    ' 1 + 20 = 142, which exceeds 140.
                    If BeneNameCheck.Contains("BeneSGFieldsExceed") Then
                        AddValidationError("Beneficiary Address / Street Name", _PreviewTable.Columns("Beneficiary Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Total characters of Bene fields (Name, Address and City) should not exceeds the limit of 140 characters", intRowNo + 1, "Beneficiary Address / Street Name"), intRowNo + 1, True)
                    End If

                    ' City and Country are required for International and Domestic rows, but
                    ' not for Book Transfer.
                    If (isInternational = True) OrElse (isDomestic = True) Then
                        ' strBeneficiaryCity was already trimmed when it was assigned, so the
                        ' extra Trim here changes nothing.
                        If strBeneficiaryCity.Trim() = String.Empty Then
                            AddValidationError("Beneficiary City / Town Name", _PreviewTable.Columns("Beneficiary City / Town Name").Ordinal + 1, String.Format("Record: {0} In case of FR and DT Payment, field '{1}'must NOT be blank.", intRowNo + 1, "Beneficiary City / Town Name"), intRowNo + 1, True)
                        End If
                        If strBeneficiaryCountry.Trim() = String.Empty Then
                            AddValidationError("Beneficiary Country", _PreviewTable.Columns("Beneficiary Country").Ordinal + 1, String.Format("Record: {0} In case of FR and DT Payment, field '{1}'must NOT be blank.", intRowNo + 1, "Beneficiary Country"), intRowNo + 1, True)
                        End If

                    End If

                    If dr.Item("Beneficiary Account No.").ToString <> "" Then
                        ' The start test uses the untrimmed account number, so a leading space
                        ' before "-" or ":" passes.
                        If dr.Item("Beneficiary Account No.").ToString.StartsWith(":") OrElse dr.Item("Beneficiary Account No.").ToString.StartsWith("-") Then
                            AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intRowNo + 1, "Beneficiary Account No."), intRowNo + 1, True)
                        End If

                        ' The IBAN length and checksum rules apply only to International rows
                        ' with IBAN Flag "1".
                        If dr.Item("IBAN Flag").ToString().Trim() = "1" AndAlso dr.Item("Payment Type").ToString.Trim().ToUpper() = "INTERNATIONAL" Then
                            ' Lengths from 15 to 31 inclusive pass the range check.
                            ' IsValidIBANAccount is called only for lengths in that range. For
                            ' example, a 14-character value gets the length error and is not
                            ' checksum-tested.
                            If dr.Item("Beneficiary Account No.").ToString().Length < 15 OrElse dr.Item("Beneficiary Account No.").ToString().Length > 31 Then
                                ' The length is measured on the untrimmed value. For example, a
                                ' 14-character account fails, a 15-character one reaches the
                                ' checksum test, and a 32-character one fails.
                                AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' length is invalid for 'IBAN Account No' checking.", intRowNo + 1, "Beneficiary Account No."), intRowNo + 1, True)
                            ElseIf IsValidIBANAccount(dr.Item("Beneficiary Account No.").ToString()) = False Then
                                ' Only International rows with a trimmed IBAN Flag of "1" and a
                                ' length from 15 to 31 reach this checksum error.
                                AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be a valid IBAN Account No when 'IBAN Flag' is 1.", intRowNo + 1, "Beneficiary Account No."), intRowNo + 1, True)
                            End If
                        End If
                    End If

                    ' The flag is trimmed, so " 1 " is treated as "1" both here and in the IBAN
                    ' rules above.
                    Dim Iban_flag As String = dr.Item("IBAN Flag").ToString().Trim()

                    ' IBAN Flag is checked after trimming. Only "0", "1" or blank are allowed.
                    If Iban_flag <> "0" AndAlso Iban_flag <> "1" AndAlso Iban_flag <> String.Empty Then
                        AddValidationError("IBAN Flag", _PreviewTable.Columns("IBAN Flag").Ordinal + 1, String.Format("Record: {0} Field: '{1}' is not valid. IBAN Flag must be '0', '1' or empty", intRowNo + 1, "IBAN Flag"), intRowNo + 1, True)

                    End If

                    ' Domestic and Book rows may carry a name, street address, city and
                    ' country for the beneficiary. The structured address parts, residence
                    ' country and LEI must be blank.
                    If (isDomestic = True) OrElse (isBook = True) Then

                        ' Each structured field that is filled adds its own error. A Domestic row
                        ' with a post code and a district name therefore gets two separate errors.
                        If dr.Item("Beneficiary Post Code").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Post Code", _PreviewTable.Columns("Beneficiary Post Code").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Post Code"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Sub Department").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Sub Department", _PreviewTable.Columns("Beneficiary Sub Department").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Sub Department"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Department").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Department", _PreviewTable.Columns("Beneficiary Department").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Department"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Town Location Name").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Town Location Name", _PreviewTable.Columns("Beneficiary Town Location Name").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Town Location Name"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary District Name").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary District Name", _PreviewTable.Columns("Beneficiary District Name").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary District Name"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Country Sub Division").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Country Sub Division", _PreviewTable.Columns("Beneficiary Country Sub Division").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Country Sub Division"), intRowNo + 1, True)
                        End If

                        ' Country Of Residence and LEI are rejected for the beneficiary here. The
                        ' bank block below has no matching fields to reject.
                        If dr.Item("Beneficiary Country Of Residence").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Country Of Residence", _PreviewTable.Columns("Beneficiary Country Of Residence").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Country Of Residence"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary LEI").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary LEI", _PreviewTable.Columns("Beneficiary LEI").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary LEI"), intRowNo + 1, True)
                        End If

                    End If

                    'Beneficiary Bank Details
                    Dim strIbanFlag As String = dr.Item("IBAN Flag").ToString().Trim()
                    ' The trimmed IBAN Flag is passed to the helper as its IBAN argument. There,
                    ' "1" together with a blank BIC on an International row produces the
                    ' BeneBankBICMandatory marker.
                    Dim strBeneficiaryBankBIC As String = dr.Item("Beneficiary Bank BIC").ToString().Trim()
                    Dim strBeneficiaryBankName As String = dr.Item("Beneficiary Bank Name").ToString().Trim()
                    Dim strBeneficiaryBankNCC As String = dr.Item("Beneficiary Bank NCC").ToString().Trim()
                    Dim strBeneficiaryBankAddress As String = dr.Item("Beneficiary Bank Address / Street Name").ToString().Trim()
                    Dim strBeneficiaryBankCity As String = dr.Item("Beneficiary Bank City / Town Name").ToString().Trim()
                    Dim strBeneficiaryBankCountry As String = dr.Item("Beneficiary Bank Country").ToString().Trim()
                    Dim strBeneficiaryBankPostCode As String = dr.Item("Beneficiary Bank Post Code").ToString().Trim()
                    Dim strBeneficiaryBankSubDepartment As String = dr.Item("Beneficiary Bank Sub Department").ToString().Trim()
                    Dim strBeneficiaryBankDepartment As String = dr.Item("Beneficiary Bank Department").ToString().Trim()
                    Dim strBeneficiaryBankTownLocationName As String = dr.Item("Beneficiary Bank Town Location Name").ToString().Trim()
                    Dim strBeneficiaryBankDistrictName As String = dr.Item("Beneficiary Bank District Name").ToString().Trim()
                    Dim strBeneficiaryBankCountrySubDivision As String = dr.Item("Beneficiary Bank Country Sub Division").ToString().Trim()

                    ' The bank helper reports its findings the same way, through markers
                    ' inside one string. Each Contains test below is independent, so one row
                    ' can receive several bank errors.
                    Dim BeneBankNameCheck As String = BeneficiaryBankNameAddressLengthValidation(currentCountry, currentPaymentType, strBeneficiaryBankName, strBeneficiaryBankAddress,
                                                                                              strBeneficiaryBankCity, strBeneficiaryBankCountry, strBeneficiaryBankPostCode,
                                                                                              strBeneficiaryBankSubDepartment, strBeneficiaryBankDepartment, strBeneficiaryBankTownLocationName,
                                                                                              strBeneficiaryBankDistrictName, strBeneficiaryBankCountrySubDivision, strBeneficiaryBankBIC,
                                                                                              strBeneficiaryBankNCC, strIbanFlag)

                    'Check if any Bene Bank fields is filled
                    If isInternational Then
                        ' For International rows, the beneficiary bank name, city and country
                        ' must be either all filled or all blank. For example, a name with a
                        ' blank city fails, and three blanks pass.
                        If (strBeneficiaryBankName <> "" OrElse strBeneficiaryBankCity <> "" OrElse strBeneficiaryBankCountry <> "") AndAlso
                                    (strBeneficiaryBankName = "" OrElse strBeneficiaryBankCity = "" OrElse strBeneficiaryBankCountry = "") Then
                            ' This error is placed on the Bank Name column, even when the missing
                            ' field is the city or the country.
                            AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format("Record: {0} All three Fields '{1}', 'City' and 'Country' need to be filled.", intRowNo + 1, "Beneficiary Bank Name"), intRowNo + 1, True)
                        End If
                    End If


                    ' The bank helper's markers decide which BIC errors appear. Which rule
                    ' produced a marker is decided by the helper, not by this method.
                    If BeneBankNameCheck.Contains("FRBeneBankSWIFTValueNULL") Then
                        ' The helper sets this marker for International and Domestic rows when the
                        ' BIC is blank and at least one of name, city or country is empty. For
                        ' example, a Domestic row with a name and a country but no city gets only
                        ' this marker.
                        AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Beneficiary Bank BIC or Bene Bank name, City and Country fields should not be left blank.", intRowNo + 1, "Beneficiary Bank BIC"), intRowNo + 1, True)
                    End If

                    If BeneBankNameCheck.Contains("BeneBankBICMandatory") Then
                        ' This error can only come from an International row, because the helper
                        ' sets this marker only on that path.
                        AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' If IBAN value is 1, Bene Bank BIC field should NOT be left blank", intRowNo + 1, "Beneficiary Bank BIC"), intRowNo + 1, True)
                    End If

                    If BeneBankNameCheck.Contains("DTBeneBankSWIFTOrOtherValueNULL") Then
                        ' This marker needs a blank BIC and a blank name or country. A row missing
                        ' its bank name therefore gets both this error and the FR error above, and
                        ' Book Transfer rows get neither.
                        AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Beneficiary Bank Name and city and country should NOT be left blank.", intRowNo + 1, "Beneficiary Bank BIC"), intRowNo + 1, True)
                    End If

                    ' The length error is reported on the bank address column, although the
                    ' message covers name, address and city together.
                    If BeneBankNameCheck.Contains("allBeneBankFieldsLengthExceeds") Then
                        ' Only Domestic rows can reach this error. For example, a bank name of 60,
                        ' an address of 60 and a city of 19 give 60 + 1 + 60 + 1 + 19 = 141, which
                        ' exceeds 140.
                        AddValidationError("Beneficiary Bank Address / Street Name", _PreviewTable.Columns("Beneficiary Bank Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Beneficiary Bank Name, Address and City should be within 140 Chars.", intRowNo + 1, "Beneficiary Bank Address / Street Name"), intRowNo + 1, True)
                    End If

                    ' Both country checks run for every payment type once the email test
                    ' passes, and blank values are not checked.
                    If dr.Item("Beneficiary Bank Country") <> "" AndAlso IsValidCountry(dr.Item("Beneficiary Bank Country")) = False Then
                        ' The raw cell is tested here without trimming, unlike
                        ' strBeneficiaryBankCountry. A country padded with spaces is therefore
                        ' what IsValidCountry receives.
                        AddValidationError("Beneficiary Bank Country", _PreviewTable.Columns("Beneficiary Bank Country").Ordinal + 1, String.Format("Record: {0} Field: 'Beneficiary Bank Country' is not a valid country.", intRowNo + 1), intRowNo + 1, True)
                    End If

                    ' The beneficiary country is also tested untrimmed, and only when the cell is
                    ' non-blank. The requirement for a non-blank country was already handled
                    ' above.
                    If dr.Item("Beneficiary Country") <> "" AndAlso IsValidCountry(dr.Item("Beneficiary Country")) = False Then
                        AddValidationError("Beneficiary Country", _PreviewTable.Columns("Beneficiary Country").Ordinal + 1, String.Format("Record: {0} Field: 'Bene Country' is not a valid country.", intRowNo + 1), intRowNo + 1, True)
                    End If

                    ' For Domestic and Book rows, the beneficiary bank keeps only name,
                    ' address, city, country, BIC and NCC. The structured parts must be blank.
                    If isDomestic = True OrElse isBook = True Then

                        ' Each filled structured bank field adds its own error, in the same way as
                        ' the beneficiary block above.
                        If dr.Item("Beneficiary Bank Post Code").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Bank Post Code", _PreviewTable.Columns("Beneficiary Bank Post Code").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Bank Post Code"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Bank Sub Department").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Bank Sub Department", _PreviewTable.Columns("Beneficiary Bank Sub Department").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Bank Sub Department"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Bank Department").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Bank Department", _PreviewTable.Columns("Beneficiary Bank Department").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Bank Department"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Bank Town Location Name").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Bank Town Location Name", _PreviewTable.Columns("Beneficiary Bank Town Location Name").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Bank Town Location Name"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Bank District Name").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Bank District Name", _PreviewTable.Columns("Beneficiary Bank District Name").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Bank District Name"), intRowNo + 1, True)
                        End If

                        If dr.Item("Beneficiary Bank Country Sub Division").ToString.Trim() <> String.Empty Then
                            AddValidationError("Beneficiary Bank Country Sub Division", _PreviewTable.Columns("Beneficiary Bank Country Sub Division").Ordinal + 1, String.Format("Record: {0} In case of Book and Domestic Transfer field '{1}'must be blank.", intRowNo + 1, "Beneficiary Bank Country Sub Division"), intRowNo + 1, True)
                        End If
                    End If

                    'Check if any beneficiary bank fields is filled
                    If isDomestic = True Then
                        ' Domestic rows follow the same all-or-none rule for bank name, city
                        ' and country.
                        If (strBeneficiaryBankName <> "" OrElse strBeneficiaryBankCity <> "" OrElse strBeneficiaryBankCountry <> "") AndAlso
                                       (strBeneficiaryBankName = "" OrElse strBeneficiaryBankCity = "" OrElse strBeneficiaryBankCountry = "") Then
                            ' This uses the same message and column as the International check
                            ' above. The two never fire on the same row, because a row cannot be
                            ' both Domestic and International.
                            AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format("Record: {0} All three Fields '{1}', 'City' and 'Country' need to be filled.", intRowNo + 1, "Beneficiary Bank Name"), intRowNo + 1, True)
                        End If
                    End If

                End If


                'Intermediary Bank Details
                If dr.Item("Intermediary Bank BIC").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Name").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Country").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank City / Town Name").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Post Code").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Sub Department").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Department").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Town Location Name").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank District Name").ToString().Trim() <> String.Empty OrElse dr.Item("Intermediary Bank Country Sub Division").ToString().Trim() <> String.Empty Then
                    ' For Domestic and Book rows, filling any of the listed intermediary fields
                    ' gives a single error, however many fields are filled. The error is placed on
                    ' the Intermediary Bank Name column.
                    If isBook = True OrElse isDomestic = True Then
                        AddValidationError("Intermediary Bank Name", _PreviewTable.Columns("Intermediary Bank Name").Ordinal + 1, String.Format("Record: {0} In case of Domestic and Book Transfer, Field: '{1}' and all Interm Bank fields should be empty.", intRowNo + 1, "Intermediary Bank BIC"), intRowNo + 1, True)
                    Else
                        ' For International rows and rows with an unrecognised payment type, a BIC
                        ' alone satisfies this rule. Without a BIC, the name, country and city are
                        ' all needed.
                        If dr.Item("Intermediary Bank BIC").ToString().Trim() = String.Empty Then
                            ' For example, with a blank BIC, a name and a country but no city,
                            ' this error is reported.
                            If dr.Item("Intermediary Bank Name").ToString().Trim() = String.Empty OrElse dr.Item("Intermediary Bank Country").ToString().Trim() = String.Empty OrElse dr.Item("Intermediary Bank City / Town Name").ToString().Trim() = String.Empty Then
                                AddValidationError("Intermediary Bank Name", _PreviewTable.Columns("Intermediary Bank Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' or Interm Bank fields (Interm Bank Name, City and Country) need to be filled.", intRowNo + 1, "Intermediary Bank BIC"), intRowNo + 1, True)
                            End If
                        End If
                    End If
                End If

                'Ultimate Debtor Details
                If dr.Item("Ultimate Debtor Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Address / Street Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor City / Town Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Country").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Post Code").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Sub Department").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Department").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Town Location Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor District Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Country Sub Division").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Country Of Residence").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor LEI").ToString().Trim() <> String.Empty Then
                    ' This applies to every payment type. Once any Ultimate Debtor field is
                    ' filled, name, address, city and country are all required.
                    If dr.Item("Ultimate Debtor Name").ToString().Trim() = String.Empty OrElse
                         dr.Item("Ultimate Debtor Address / Street Name").ToString().Trim() = String.Empty OrElse
                         dr.Item("Ultimate Debtor City / Town Name").ToString().Trim() = String.Empty OrElse
                         dr.Item("Ultimate Debtor Country").ToString().Trim() = String.Empty Then

                        ' For every payment type, filling only the Ultimate Debtor LEI still
                        ' requires the four main fields here.
                        AddValidationError("Ultimate Debtor Name", _PreviewTable.Columns("Ultimate Debtor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' As Ultimate informations are NOT blank 'Ultimate Debtor Name, City and Country' should NOT be left blank", intRowNo + 1, "Ultimate Debtor Name"), intRowNo + 1, True)
                    End If
                End If

                ' This test, together with the ElseIf below, splits rows by payment type.
                ' International rows that fill any of the four main fields need name, city and
                ' country. Other rows must not fill all three.
                If isInternational = True AndAlso
                    (dr.Item("Ultimate Debtor Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Address / Street Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor City / Town Name").ToString().Trim() <> String.Empty OrElse
                    dr.Item("Ultimate Debtor Country").ToString().Trim() <> String.Empty) Then

                    If (dr.Item("Ultimate Debtor Name").ToString().Trim() = String.Empty OrElse
                        dr.Item("Ultimate Debtor City / Town Name").ToString().Trim() = String.Empty OrElse
                        dr.Item("Ultimate Debtor Country").ToString().Trim() = String.Empty) Then

                        ' Address is not required on this path. However, the every-type rule above
                        ' already demands it whenever any debtor field is filled.
                        AddValidationError("Ultimate Debtor Name", _PreviewTable.Columns("Ultimate Debtor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' As Debtor fields has been entered, Ultimate debtor name, City and Country should not be left blank", intRowNo + 1, "Ultimate Debtor Name"), intRowNo + 1, True)
                    End If

                ElseIf (dr.Item("Ultimate Debtor Name").ToString().Trim() <> String.Empty AndAlso
                    dr.Item("Ultimate Debtor City / Town Name").ToString().Trim() <> String.Empty AndAlso
                    dr.Item("Ultimate Debtor Country").ToString().Trim() <> String.Empty) Then
                    ' This branch covers every non-International row. Taken with the every-type
                    ' rule above, a Domestic row that fills any debtor field gets at least one
                    ' error. If only the name is filled, the rule above fires. If all four are
                    ' filled, this error and the address error below fire.
                    AddValidationError("Ultimate Debtor Name", _PreviewTable.Columns("Ultimate Debtor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}', Debtor fields Ultimate debtor name, City and Country should be left blank", intRowNo + 1, "Ultimate Debtor Name"), intRowNo + 1, True)

                End If

                ' For Domestic and Book rows, every Ultimate Debtor field except name, city
                ' and country must be blank, and every Ultimate Creditor field must be blank.
                If (isDomestic = True) OrElse (isBook = True) Then

                    If dr.Item("Ultimate Debtor Address / Street Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Address / Street Name", _PreviewTable.Columns("Ultimate Debtor Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Address / Street Name' should be blank", intRowNo + 1, "Ultimate Debtor Address / Street Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor Post Code").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Post Code", _PreviewTable.Columns("Ultimate Debtor Post Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Post Code' should be blank", intRowNo + 1, "Ultimate Debtor Post Code"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor Sub Department").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Sub Department", _PreviewTable.Columns("Ultimate Debtor Sub Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Sub Department' should be blank", intRowNo + 1, "Ultimate Debtor Sub Department"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor Department").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Department", _PreviewTable.Columns("Ultimate Debtor Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Department' should be blank", intRowNo + 1, "Ultimate Debtor Department"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor Town Location Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Town Location Name", _PreviewTable.Columns("Ultimate Debtor Town Location Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Town Location Name' should be blank", intRowNo + 1, "Ultimate Debtor Town Location Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor District Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor District Name", _PreviewTable.Columns("Ultimate Debtor District Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor District Name' should be blank", intRowNo + 1, "Ultimate Debtor District Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor Country Sub Division").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Country Sub Division", _PreviewTable.Columns("Ultimate Debtor Country Sub Division").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Country Sub Division' should be blank", intRowNo + 1, "Ultimate Debtor Country Sub Division"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor Country Of Residence").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor Country Of Residence", _PreviewTable.Columns("Ultimate Debtor Country Of Residence").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Country Of Residence' should be blank", intRowNo + 1, "Ultimate Debtor Country Of Residence"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Debtor LEI").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Debtor LEI", _PreviewTable.Columns("Ultimate Debtor LEI").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor LEI' should be blank", intRowNo + 1, "Ultimate Debtor LEI"), intRowNo + 1, True)
                    End If


                    'Ultimate Creditor fields Validation
                    If dr.Item("Ultimate Creditor Name").ToString().Trim() <> String.Empty Then
                        ' Each of the twelve Ultimate Creditor fields is checked on its own, so a
                        ' filled creditor block can produce up to twelve errors for one Domestic
                        ' row.
                        AddValidationError("Ultimate Creditor Name", _PreviewTable.Columns("Ultimate Creditor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Name' should be blank", intRowNo + 1, "Ultimate Creditor Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Address / Street Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Address / Street Name", _PreviewTable.Columns("Ultimate Creditor Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Address / Street Name' should be blank", intRowNo + 1, "Ultimate Creditor Address / Street Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor City / Town Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor City / Town Name", _PreviewTable.Columns("Ultimate Creditor City / Town Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor City / Town Name' should be blank", intRowNo + 1, "Ultimate Creditor City / Town Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Country").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Country", _PreviewTable.Columns("Ultimate Creditor Country").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Country' should be blank", intRowNo + 1, "Ultimate Creditor Country"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Post Code").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Post Code", _PreviewTable.Columns("Ultimate Creditor Post Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Post Code' should be blank", intRowNo + 1, "Ultimate Creditor Post Code"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Sub Department").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Sub Department", _PreviewTable.Columns("Ultimate Creditor Sub Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Sub Department' should be blank", intRowNo + 1, "Ultimate Creditor Sub Department"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Department").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Department", _PreviewTable.Columns("Ultimate Creditor Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Department' should be blank", intRowNo + 1, "Ultimate Creditor Department"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Town Location Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Town Location Name", _PreviewTable.Columns("Ultimate Creditor Town Location Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Town Location Name' should be blank", intRowNo + 1, "Ultimate Creditor Town Location Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor District Name").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor District Name", _PreviewTable.Columns("Ultimate Creditor District Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor District Name' should be blank", intRowNo + 1, "Ultimate Creditor District Name"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Country Sub Division").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Country Sub Division", _PreviewTable.Columns("Ultimate Creditor Country Sub Division").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Country Sub Division' should be blank", intRowNo + 1, "Ultimate Creditor Country Sub Division"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor Country Of Residence").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor Country Of Residence", _PreviewTable.Columns("Ultimate Creditor Country Of Residence").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Country Of Residence' should be blank", intRowNo + 1, "Ultimate Creditor Country Of Residence"), intRowNo + 1, True)
                    End If

                    If dr.Item("Ultimate Creditor LEI").ToString().Trim() <> String.Empty Then
                        AddValidationError("Ultimate Creditor LEI", _PreviewTable.Columns("Ultimate Creditor LEI").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor LEI' should be blank", intRowNo + 1, "Ultimate Creditor LEI"), intRowNo + 1, True)
                    End If
                End If

                ' For International rows, filling any Ultimate Creditor field requires name,
                ' city and country. Address and the structured parts stay optional.
                If isInternational = True Then
                    ' The trigger covers all twelve creditor fields, but only name, city and
                    ' country are then required. For example, a lone post code with no name fails.
                    If (dr.Item("Ultimate Creditor Name").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Address / Street Name").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor City / Town Name").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Country").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Post Code").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Sub Department").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Department").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Town Location Name").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor District Name").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Country Sub Division").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor Country Of Residence").ToString().Trim() <> String.Empty OrElse
                        dr.Item("Ultimate Creditor LEI").ToString().Trim() <> String.Empty) AndAlso
                        (dr.Item("Ultimate Creditor Name").ToString().Trim() = String.Empty OrElse
                        dr.Item("Ultimate Creditor City / Town Name").ToString().Trim() = String.Empty OrElse
                        dr.Item("Ultimate Creditor Country").ToString().Trim() = String.Empty) Then
                        AddValidationError("Ultimate Creditor Name", _PreviewTable.Columns("Ultimate Creditor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  , 'City/Town' and 'Country' should NOT be blank", intRowNo + 1, "Ultimate Creditor Name"), intRowNo + 1, True)
                    End If

                Else
                    ' All rows that are not International must leave the ten creditor agent
                    ' regulatory fields blank.
                    If dr.Item("Regulatory Reporting (Creditor Agent)1").ToString().Trim() <> String.Empty Then
                        ' The Else branch includes Domestic, Book and unrecognised payment types.
                        ' Each of the ten regulatory fields that is filled adds its own error.
                        AddValidationError("Regulatory Reporting (Creditor Agent)1", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)1").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)1' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)1"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)2").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)2", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)2").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)2' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)2"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)3").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)3", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)3").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (Creditor Agent)3' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)3"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)4").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)4", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)4").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (Creditor Agent)4' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)4"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)5").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)5", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)5").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (Creditor Agent)5' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)5"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)6").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)6", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)6").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (Creditor Agent)6' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)6"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)7").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)7", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)7").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)7' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)7"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)8").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)8", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)8").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)8' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)8"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)9").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)9", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)9").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)9' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)9"), intRowNo + 1, True)
                    End If
                    If dr.Item("Regulatory Reporting (Creditor Agent)10").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)10", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)10").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (Creditor Agent)10' should be blank", intRowNo + 1, "Regulatory Reporting (Creditor Agent)10"), intRowNo + 1, True)
                    End If
                End If

                'Regulatory Reporting (Debtor Agent) Validation
                If (isBook = True) OrElse (isDomestic = True) Then
                    ' Fields 1 to 10 must be blank only for Domestic and Book rows. International
                    ' and unrecognised rows may fill them.
                    If dr.Item("Regulatory Reporting (DebtorAgent)1").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)1", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)1").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)1' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)1"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)2").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)2", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)2").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)2' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)2"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)3").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)3", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)3").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)3' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)3"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)4").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)4", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)4").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)4' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)4"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)5").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)5", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)5").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)5' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)5"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)6").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)6", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)6").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (DebtorAgent)6' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)6"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)7").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)7", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)7").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)7' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)7"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)8").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)8", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)8").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)8' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)8"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)9").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)9", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)9").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (DebtorAgent)9' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)9"), intRowNo + 1, True)
                    End If

                    If dr.Item("Regulatory Reporting (DebtorAgent)10").ToString().Trim() <> String.Empty Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)10", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)10").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)10' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)10"), intRowNo + 1, True)
                    End If
                End If

                ' Fields 11 to 14 must be blank for every payment type, including International.
                If dr.Item("Regulatory Reporting (DebtorAgent)11").ToString().Trim() <> String.Empty Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)11", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)11").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)11' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)11"), intRowNo + 1, True)
                End If

                If dr.Item("Regulatory Reporting (DebtorAgent)12").ToString().Trim() <> String.Empty Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)12", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)12").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)12' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)12"), intRowNo + 1, True)
                End If

                If dr.Item("Regulatory Reporting (DebtorAgent)13").ToString().Trim() <> String.Empty Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)13", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)13").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)13' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)13"), intRowNo + 1, True)
                End If

                If dr.Item("Regulatory Reporting (DebtorAgent)14").ToString().Trim() <> String.Empty Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)14", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)14").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)14' should be blank", intRowNo + 1, "Regulatory Reporting (DebtorAgent)14"), intRowNo + 1, True)
                End If

                ' Instruction for Debtor Agent Validation
                Dim purposeRemittance As Boolean = False
                ' Either purpose of remittance field being non-blank reduces the Domestic and
                ' Book limit below from 105 to 70 characters.
                If dr.Item("Purpose of Remittance (Contents)").ToString().Trim() <> String.Empty OrElse dr.Item("Purpose of Remittance (ISO Code)").ToString().Trim() <> String.Empty Then
                    ' The two purpose fields are trimmed here, so a field made only of spaces does
                    ' not lower the limit.
                    purposeRemittance = True
                End If

                ' All length checks above see the values as uploaded. The character rewriting for
                ' Domestic and Book rows runs later in the row, inside the loop over configured
                ' fields.
                Dim instrForDebtorAgent As String = dr.Item("Instruction for Debtor Agent").ToString().Trim()
                ' The limits are 140 characters for International rows. For Domestic and Book
                ' rows, the limit is 70 when a purpose of remittance is present and 105 when
                ' it is not. The length is measured after trimming.
                If isInternational AndAlso instrForDebtorAgent.Length > 140 Then
                    ' For example, a 141-character instruction on an International row fails,
                    ' while a 140-character one passes.
                    AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 140 chars", intRowNo + 1, "Instruction for Debtor Agent"), intRowNo + 1, True)
                End If
                If isBook OrElse isDomestic Then
                    ' For example, a Domestic row with an ISO purpose code and an 80-character
                    ' instruction fails the 70 limit. Without any purpose field, the same 80
                    ' characters pass, and 106 characters would fail.
                    If purposeRemittance AndAlso instrForDebtorAgent.Length > 70 Then
                        AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 70 chars", intRowNo + 1, "Instruction for Debtor Agent"), intRowNo + 1, True)
                    ElseIf Not purposeRemittance AndAlso instrForDebtorAgent.Length > 105 Then
                        AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 105 chars", intRowNo + 1, "Instruction for Debtor Agent"), intRowNo + 1, True)

                    End If
                End If
                'End Instruction for Debtor Agent Validation

                'VALIDATE RELATIONSHIP
                If dr.Item("Relationship").ToString.Trim() <> String.Empty Then
                    ' Relationship must be blank for every payment type. The value is trimmed, so
                    ' spaces alone pass.
                    AddValidationError("Relationship", _PreviewTable.Columns("Relationship").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should be blank.", intRowNo + 1, "Relationship"), intRowNo + 1, True)
                End If
                'Validate Email address
                If dr.Item("Email Address") <> "" AndAlso (dr.Item("Email Address").ToString().Split(";").Length > 2 Or dr.Item("Email Address").ToString().Split(",").Length > 2) Then
                    AddValidationError("Email Address", _PreviewTable.Columns("Email Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include more than two email addresses.", intRowNo + 1, "Email Address"), intRowNo + 1, True)

                End If

                'Option 9
                If dr.Item("Option 9") <> "" Then
                    ' The same two-address limit is applied to Option 9.
                    If dr.Item("Option 9").ToString().Split(";").Length > 2 Or dr.Item("Option 9").ToString().Split(",").Length > 2 Then
                        ' The same part count applies here. Three commas in an Option 9 value give
                        ' four parts, which is more than two, and so fail.
                        AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include more than two email addresses.", intRowNo + 1, "Option 9"), intRowNo + 1, True)
                    End If

                    If dr.Item("Option 9").ToString().Split(";").Length > 1 Or dr.Item("Option 9").ToString().Split(",").Length > 1 Then
                        ' Both ';' and ',' are used to split here, and each part is tested
                        ' against the unanchored pattern.
                        emailSplit = dr.Item("Option 9").ToString().Split(New Char() {";"c, ","c})
                        For i As Integer = 0 To emailSplit.Length - 1 Step 1
                            ' A part fails when the pattern finds no address-like text in it, or
                            ' when it contains "@@" after its first character.
                            If regEX.IsMatch(emailSplit(i)) = False OrElse emailSplit(i).IndexOf("@@") > 0 Then
                                AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intRowNo + 1, "Option 9"), intRowNo + 1, True)
                                Exit For
                            End If
                        Next
                    Else
                        ' With no separator, the whole Option 9 value is tested once with the same
                        ' pattern and the same "@@" test.
                        If regEX.IsMatch(dr.Item("Option 9").ToString()) = False OrElse dr.Item("Option 9").ToString().IndexOf("@@") > 0 Then
                            AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intRowNo + 1, "Option 9"), intRowNo + 1, True)
                        End If

                    End If
                End If

                'CHARACTER CHECKS
                Dim PurposeOfRemittanceCreditorAgentValidCharRegex As New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
                ' This is the wider allowed set. It includes every character of the narrower
                ' set, plus symbols such as @ # % & * _ ; " < > ~ ` ! $ ^ [ ] { } | \ and =.
                Dim PurposeofRemittanceDebtorAgentValidCharRegex As New Regex("[^-0-9A-Za-z\s@#%&*()_+;:""'<>,.?/~`!$^[{}|\\=\]]")
                Dim ItElsePattern As String = "[^0-9A-Za-z\s" + Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") + "\-\=\]]"
                Dim ItElseValidCharRegex As New Regex(ItElsePattern, RegexOptions.Compiled)

                ' Every configured bank field key is used as a column name in dr.Item and
                ' _PreviewTable.Columns. A key with no matching preview column throws, and the
                ' outer Catch turns that into a generic "Error on validation" exception.
                For Each bankField As String In TblBankFields.Keys
                    ' The key is uppercased before the Case labels are compared. Configured keys
                    ' in any letter case therefore reach the same branches.
                    Select Case bankField.ToUpper
                        ' After the creditor agent regulatory fields are checked here, they
                        ' still fall through to the payment-type Select below. Only "CONTENTS"
                        ' leaves the iteration early.
                        Case "REGULATORY REPORTING (CREDITOR AGENT)1",
                             "REGULATORY REPORTING (CREDITOR AGENT)2",
                             "REGULATORY REPORTING (CREDITOR AGENT)3",
                             "REGULATORY REPORTING (CREDITOR AGENT)4",
                             "REGULATORY REPORTING (CREDITOR AGENT)5",
                             "REGULATORY REPORTING (CREDITOR AGENT)6",
                             "REGULATORY REPORTING (CREDITOR AGENT)7",
                             "REGULATORY REPORTING (CREDITOR AGENT)8",
                             "REGULATORY REPORTING (CREDITOR AGENT)9",
                             "REGULATORY REPORTING (CREDITOR AGENT)10"
                            ' These ten fields are tested against the narrower set for every
                            ' payment type. On a Domestic or Book row, the same value is also
                            ' rewritten further down. The error is recorded first, from the value
                            ' as uploaded.
                            If dr.Item(bankField).ToString().Trim().Length > 0 Then
                                ' The narrow set allows letters, digits, whitespace and / ? ( ) ,
                                ' . ' + : -. For example, "REF#1" fails because of "#".
                                If PurposeOfRemittanceCreditorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString) Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = bankField
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns(bankField).Ordinal + 1
                                    error1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intRowNo + 1, bankField)
                                    error1.RecordNo = (intRowNo + 1)
                                    Me._ValidationErrors.Add(error1)
                                    Me._ErrorAtMandatoryField = True
                                End If
                            End If
                        Case "CONTENTS"
                            ' This Continue For belongs to the inner loop over bank fields,
                            ' not the row loop, so intRowNo is still incremented for the row.
                            Continue For
                    End Select

                    ' Only Domestic and Book rows rewrite cell values in place. The other two
                    ' branches only report errors.
                    If isDomestic = True OrElse isBook = True Then
                        ' The same uppercased key decides, for each payment-type group, which
                        ' fields are skipped or treated specially.
                        Select Case bankField.ToUpper
                            ' This empty case leaves End to End Identification, Email Address
                            ' and Option 9 unchanged for Domestic and Book rows, so their
                            ' slashes, at-signs and separators survive character cleaning.
                            Case "END TO END IDENTIFICATION", "EMAIL ADDRESS", "OPTION 9"

                            Case Else
                                ' This block does not depend on bankField, so it runs again
                                ' for every key that reaches Case Else. Repeating it does no
                                ' harm, because a replaced position becomes a space and no
                                ' longer matches '-' or ':'.
                                If dr.Item("Message To Beneficiary").ToString() <> "" Then
                                    Dim ProcessedTexts As Object = New System.Text.StringBuilder(dr.Item("Message To Beneficiary").ToString())
                                    For Each locIndex As Integer In ReplaceCharLocs
                                        ' Positions in ReplaceCharLocs beyond the end of the
                                        ' text are skipped. At the listed positions, only a
                                        ' hyphen or colon is replaced, and any other character
                                        ' stays as it is.
                                        If locIndex < ProcessedTexts.Length AndAlso (ProcessedTexts(locIndex) = "-" Or ProcessedTexts(locIndex) = ":") Then
                                            ' Replaced positions keep the text length unchanged,
                                            ' so later positions in ReplaceCharLocs still point
                                            ' at the same characters.
                                            ProcessedTexts(locIndex) = " "
                                        End If
                                    Next
                                    ' The rewritten text is stored back in the row. On the next
                                    ' pass, the value read through ToString is the already-cleaned
                                    ' text.
                                    dr.Item("Message To Beneficiary") = ProcessedTexts
                                End If

                                ' For example, "-ABC" becomes " ABC", while "A-BC" is left
                                ' unchanged, because only index 0 is examined.
                                If dr.Item("Purpose of Remittance (Contents)").ToString() <> "" Then
                                    Dim ProcessedTexts As Object = New System.Text.StringBuilder(dr.Item("Purpose of Remittance (Contents)").ToString())
                                    ' Index 0 always exists here because the field was checked
                                    ' as non-empty just above. Only the first character is
                                    ' examined for this field, not the ReplaceCharLocs
                                    ' positions.
                                    If ProcessedTexts(0) = "-" Or ProcessedTexts(0) = ":" Then
                                        ProcessedTexts(0) = " "
                                    End If
                                    dr.Item("Purpose of Remittance (Contents)") = ProcessedTexts
                                End If

                                ' Instruction for Debtor Agent is cleaned at the same
                                ' ReplaceCharLocs positions as Message To Beneficiary.
                                If dr.Item("Instruction for Debtor Agent").ToString() <> "" Then
                                    Dim ProcessedTexts As Object = New System.Text.StringBuilder(dr.Item("Instruction for Debtor Agent").ToString())
                                    For Each locIndex As Integer In ReplaceCharLocs
                                        If locIndex < ProcessedTexts.Length AndAlso (ProcessedTexts(locIndex) = "-" Or ProcessedTexts(locIndex) = ":") Then
                                            ProcessedTexts(locIndex) = " "
                                        End If
                                    Next
                                    dr.Item("Instruction for Debtor Agent") = ProcessedTexts
                                End If

                                'Replace the specified characters with AT or AND before other invalid characters are replaced
                                If dr.Item(bankField).ToString().Trim().Length > 0 AndAlso PurposeOfRemittanceCreditorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString()) Then
                                    ' This flag is shared across all rows, so the message box
                                    ' after the loop appears at most once per validation run,
                                    ' however many fields or rows were rewritten.
                                    ExistsInvalidCharacter = True
                                    ' Ampersands and at-signs are expanded before the regex
                                    ' replacement, so they become words rather than spaces. For
                                    ' example, "Tom & Co #1" becomes "Tom AND Co #1" here, and
                                    ' then "Tom AND Co  1" after the replacement below.
                                    dr.Item(bankField) = dr.Item(bankField).ToString.Replace("&", "AND")
                                    dr.Item(bankField) = dr.Item(bankField).ToString.Replace("@", "AT")

                                    ' Each disallowed character becomes one space. The field keeps
                                    ' its length for those characters, although the AND and AT
                                    ' expansions above can still make it longer.
                                    dr.Item(bankField) = PurposeOfRemittanceCreditorAgentValidCharRegex.Replace(dr.Item(bankField).ToString, " ")
                                End If

                                If dr.Item(bankField).ToString().Trim().Length > 0 AndAlso PurposeofRemittanceDebtorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString()) Then
                                    ExistsInvalidCharacter = True
                                    dr.Item(bankField) = PurposeofRemittanceDebtorAgentValidCharRegex.Replace(dr.Item(bankField).ToString(), " ")
                                End If

                                ' This runs for every field that reaches Case Else, after both
                                ' character passes above.
                                ZALVALIX.MAGIC.Common.HelperModule.ReplacePrintableChar(dr.Item(bankField).ToString().Trim())
                        End Select

                    ElseIf isInternational Then
                        Select Case bankField.ToUpper
                            ' This list covers the beneficiary, beneficiary bank, intermediary
                            ' bank, Ultimate Debtor and Ultimate Creditor fields, plus Message To
                            ' Beneficiary.
                            Case "BENEFICIARY NAME", "BENEFICIARY ADDRESS / STREET NAME", "BENEFICIARY CITY / TOWN NAME", "BENEFICIARY COUNTRY", "BENEFICIARY POST CODE", "BENEFICIARY SUB DEPARTMENT",
                                 "BENEFICIARY DEPARTMENT", "BENEFICIARY TOWN LOCATION NAME", "BENEFICIARY DISTRICT NAME", "BENEFICIARY COUNTRY SUB DIVISION", "BENEFICIARY COUNTRY OF RESIDENCE",
                                 "BENEFICIARY LEI", "BENEFICIARY ACCOUNT NO.", "IBAN FLAG", "BENEFICIARY BANK BIC", "BENEFICIARY BANK NAME", "BENEFICIARY BANK NCC",
                                 "BENEFICIARY BANK ADDRESS / STREET NAME", "BENEFICIARY BANK CITY / TOWN NAME", "BENEFICIARY BANK COUNTRY", "BENEFICIARY BANK POST CODE", "BENEFICIARY BANK SUB DEPARTMENT",
                                 "BENEFICIARY BANK DEPARTMENT", "BENEFICIARY BANK TOWN LOCATION NAME", "BENEFICIARY BANK DISTRICT NAME", "BENEFICIARY BANK COUNTRY SUB DIVISION", "INTERMEDIARY BANK BIC",
                                 "INTERMEDIARY BANK NAME", "INTERMEDIARY BANK ADDRESS / STREET NAME", "INTERMEDIARY BANK CITY / TOWN NAME", "INTERMEDIARY BANK COUNTRY", "INTERMEDIARY BANK POST CODE",
                                 "INTERMEDIARY BANK SUB DEPARTMENT", "INTERMEDIARY BANK DEPARTMENT", "INTERMEDIARY BANK TOWN LOCATION NAME", "INTERMEDIARY BANK DISTRICT NAME", "INTERMEDIARY BANK COUNTRY SUB DIVISION",
                                 "ULTIMATE DEBTOR NAME", "ULTIMATE DEBTOR ADDRESS / STREET NAME", "ULTIMATE DEBTOR CITY / TOWN NAME", "ULTIMATE DEBTOR COUNTRY",
                                 "ULTIMATE DEBTOR POST CODE", "ULTIMATE DEBTOR SUB DEPARTMENT",
                                 "ULTIMATE DEBTOR DEPARTMENT", "ULTIMATE DEBTOR TOWN LOCATION NAME", "ULTIMATE DEBTOR DISTRICT NAME", "ULTIMATE DEBTOR COUNTRY SUB DIVISION", "ULTIMATE DEBTOR COUNTRY OF RESIDENCE",
                                 "ULTIMATE DEBTOR LEI", "ULTIMATE CREDITOR NAME", "ULTIMATE CREDITOR ADDRESS / STREET NAME", "ULTIMATE CREDITOR CITY / TOWN NAME", "ULTIMATE CREDITOR COUNTRY",
                                 "ULTIMATE CREDITOR POST CODE", "ULTIMATE CREDITOR SUB DEPARTMENT", "ULTIMATE CREDITOR DEPARTMENT", "ULTIMATE CREDITOR TOWN LOCATION NAME", "ULTIMATE CREDITOR DISTRICT NAME",
                                 "ULTIMATE CREDITOR COUNTRY SUB DIVISION", "ULTIMATE CREDITOR COUNTRY OF RESIDENCE", "MESSAGE TO BENEFICIARY"
                                ' For International rows, party, bank and message fields are
                                ' tested against the wider character set. An offending value
                                ' is reported as an error and left unchanged, whereas Domestic
                                ' and Book rows are rewritten instead.
                                If dr.Item(bankField).ToString().Trim().Length > 0 AndAlso PurposeofRemittanceDebtorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString) Then
                                    ' The offending value stays in the row unchanged, and the user
                                    ' must correct it.
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = bankField
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns(bankField).Ordinal + 1
                                    error1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intRowNo + 1, bankField)
                                    error1.RecordNo = (intRowNo + 1)
                                    Me._ValidationErrors.Add(error1)
                                    Me._ErrorAtMandatoryField = True
                                End If
                            Case "INSTRUCTION FOR DEBTOR AGENT", "PURPOSE OF REMITTANCE (CONTENTS)"
                                ' A value made only of spaces is not tested.
                                If dr.Item(bankField).ToString().Trim().Length > 0 Then
                                    ' These two fields must pass both character sets. In
                                    ' effect, that means the narrower set of letters, digits,
                                    ' whitespace and / ? ( ) , . ' + : -
                                    If PurposeofRemittanceDebtorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString) OrElse PurposeOfRemittanceCreditorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString) Then
                                        Dim error1 As New FileFormatError
                                        error1.ColumnName = bankField
                                        error1.ColumnOrdinalNo = _PreviewTable.Columns(bankField).Ordinal + 1
                                        error1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intRowNo + 1, bankField)
                                        error1.RecordNo = (intRowNo + 1)
                                        Me._ValidationErrors.Add(error1)
                                        Me._ErrorAtMandatoryField = True
                                    End If
                                End If
                            ' Every other International field is tested only with
                            ' ContainsNonPrintableChar. The message reports such content as
                            ' non-single byte characters.
                            Case Else
                                ' For International rows, fields such as Forward Contract No. and
                                ' End to End Identification reach this branch and are checked only
                                ' for non-printable content.
                                If ZALVALIX.MAGIC.Common.HelperModule.ContainsNonPrintableChar(dr.Item(bankField).ToString().Trim()) Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = bankField
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns(bankField).Ordinal + 1
                                    error1.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", intRowNo + 1, bankField)
                                    error1.RecordNo = (intRowNo + 1)
                                    Me._ValidationErrors.Add(error1)
                                    Me._ErrorAtMandatoryField = True
                                End If
                        End Select

                    Else
                        ' This branch handles rows whose payment type is none of DOMESTIC,
                        ' BOOK TRANSFER or INTERNATIONAL, including a blank one. Every field
                        ' except Option 10 is checked against the narrow set. The description
                        ' says "Warning", but the entry is added to _ValidationErrors and
                        ' still sets _ErrorAtMandatoryField.
                        Select Case bankField.ToUpper
                            ' Option 10 has an empty Case, so it is never character-checked on
                            ' rows with an unrecognised payment type.
                            Case "OPTION 10"
                            Case Else
                                ' A blank or space-only value is skipped. Any other value outside
                                ' the narrow set adds one entry per field.
                                If dr.Item(bankField).ToString().Trim().Length > 0 AndAlso PurposeOfRemittanceCreditorAgentValidCharRegex.IsMatch(dr.Item(bankField).ToString) Then
                                    Dim changedsev_warning As New FileFormatError
                                    changedsev_warning.ColumnName = bankField
                                    changedsev_warning.ColumnOrdinalNo = _PreviewTable.Columns(bankField).Ordinal + 1
                                    changedsev_warning.Description = String.Format("Record: {0} Field: '{1}' contains invalid character (Warning).", intRowNo + 1, bankField)
                                    changedsev_warning.RecordNo = (intRowNo + 1)
                                    Me._ValidationErrors.Add(changedsev_warning)
                                    Me._ErrorAtMandatoryField = True
                                End If

                        End Select
                    End If
                Next

                ' The counter advances once per row at the end of the body. No early exit from
                ' the row loop bypasses it.
                intRowNo += 1
            Next

            ' The user is shown one blocking message per run, after all rows are processed,
            ' and only if some Domestic or Book field was rewritten.
            If ExistsInvalidCharacter = True Then

                ' The message box offers only OK, and Validate does not return until the user
                ' dismisses it.
                System.Windows.Forms.MessageBox.Show("Unpermitted characters were detected for Domestic Transfer and/or Book Transfer.  For '@' and '&',  it is replaced with AT and AND respectively. For others, it is replaced with a space.", "COMSUITE Conversion Tool", System.Windows.Forms.MessageBoxButtons.OK)

            End If
        Catch exOfl As System.OverflowException
            ' An OverflowException from anywhere inside the Try gets this prefix, not only one
            ' from IBAN checking. The new exception is built from the message text alone.
            Throw New System.Exception("Error on IBAN Validation : " + exOfl.Message.ToString())

        Catch ex As Exception
            ' Any other exception, such as one for a configured field key with no matching preview
            ' column, is rethrown with this prefix and its original message text.
            Throw New System.Exception("Error on validation : " + ex.Message.ToString())

        End Try
    End Sub

#End Region

End Class
