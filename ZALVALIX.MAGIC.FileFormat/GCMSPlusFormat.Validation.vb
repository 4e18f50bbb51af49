Imports System.Text
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Partial Public Class GCMSPlusFormat

    Inherits BaseFileFormat

    ''' <summary>
    ''' Applies every rule to each row of _PreviewTable in order, appending to _ValidationErrors
    ''' directly or through AddValidationError. Some checks rewrite row values (242, 727, 1020,
    ''' 1051, 1092), so later checks on the same row see the changed value.
    ''' </summary>
    Protected Overrides Sub Validate()

        ' Every rule for every row runs inside this one Try. So the first exception from any
        ' check, such as a column name missing from _PreviewTable or TblBankFields, ends the whole
        ' pass rather than just the current row or field.
        Try

            Dim re As New Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.Compiled)
            Dim reEmailAddress As New Regex("^([A-Za-z0-9_.\-!#$%&'*+/=?^`{|}~]{1}([0-9A-Za-z_.\-!#$%&'*+/=?^`{|}~]*))(@)([0-9A-Za-z_.\-!#$%&'*+/=?^`{|}~]+)[.]([A-Za-z]+)$", RegexOptions.Compiled)
            ' Holds the parts of 'Option 9' after splitting on ';' and ','. It is assigned just
            ' before each use, so no parts carry over from an earlier row.
            Dim aryEmail As String()
            ' Matches any character other than ASCII letters and digits, so IsMatch returning
            ' True means at least one such character is present. An empty value never matches.
            Dim rePattern As Regex = New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)

            ' Zero-based row counter. Every message and RecordNo uses intRecordNo + 1, so the
            ' first row is record 1. It advances only at 1140. The Continue For at 1121
            ' belongs to the inner field loop and does not skip that step.
            Dim intRecordNo As Integer = 0
            ' Scratch text for whichever field is being examined. Each block that reads it first
            ' assigns it from its own field, so one field's text is not checked under another
            ' field's name.
            Dim strCRefer As String
            ' Declared outside the row loop, so the holiday branch code chosen for one India row
            ' stays in place for later rows until another row replaces it. It starts as an empty
            ' string before any row sets it.
            Dim isPrevHoliday As String = ""
            ' isCurAcValidOK follows the Currency list check and isCurSettleAcValidOk the
            ' settlement account checks. Both are reset to True at the top of each row, so a
            ' failure in one row does not carry into the next.
            Dim isCurAcValidOK, isCurSettleAcValidOk As Boolean
            ' Also declared outside the loop, starting at 105. It is set only at 483-486,
            ' inside the non-accept part of the beneficiary bank block. So the limit applied
            ' to 'Beneficiary Name/Address' at 681 and 690 is the one left by the latest
            ' record that reached that block.
            Dim intMaxAddrLen As Integer = 105
            Dim dtValueDate As Date

            ' Rows are visited in table order and each is checked field by field. Values that
            ' carry over from row to row include isPrevHoliday, intMaxAddrLen and the India amount
            ' threshold kept in HelperModule.
            For Each dtRow As DataRow In _PreviewTable.Rows
                isCurAcValidOK = True
                isCurSettleAcValidOk = True
                ' True only for Vietnam rows whose upper-cased payment type is DOMESTIC or BOOK
                ' TRANSFER. It is passed to every CheckAddressFieldLength call below. In the SWIFT
                ' path it also removes the SWIFT code from the measured text.
                Dim IsPaymentForValidOK As Boolean = False

                ' This is an ordinal, case-sensitive comparison. The configured country must read
                ' "VIETNAM" in upper case for the Vietnam rules to apply. The same holds for
                ' "MYANMAR", "INDIA", "REPUBLIC OF INDIA" and "INDONESIA" wherever Equals is
                ' called without a comparison type.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                    ' The payment type is upper-cased but not trimmed, so " Domestic" with a
                    ' leading space does not set the flag.
                    If dtRow.Item("Payment Type/Sector Selection").ToString().ToUpper() = "DOMESTIC" OrElse dtRow.Item("Payment Type/Sector Selection").ToString().ToUpper() = "BOOK TRANSFER" Then
                        IsPaymentForValidOK = True
                    End If
                End If

                ' An empty 'Settlement Account No' skips the character, length and currency
                ' checks. isCurSettleAcValidOk then stays True for the exchange-method rules
                ' further down.
                If dtRow.Item("Settlement Account No").ToString() <> "" Then 'Settlement Account No
                    ' Any non-alphanumeric character is an error, including spaces and
                    ' hyphens. The length and currency checks below still run.
                    If rePattern.IsMatch(dtRow.Item("Settlement Account No").ToString()) = True Then
                        ' The message text is built from resource "E09060020" with three
                        ' arguments: the word "Record", the one-based row number and the field
                        ' name.
                        AddValidationError("Settlement Account No", _PreviewTable.Columns("Settlement Account No").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", intRecordNo + 1, "Settlement Account No"), intRecordNo + 1, True)
                    End If

                    ' This country test ignores case, unlike the ordinal Equals used for the
                    ' other country tests in this method.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then
                        ' Myanmar accounts must be exactly 7 characters and get no
                        ' currency-code check. This branch leaves isCurSettleAcValidOk True.
                        If dtRow.Item("Settlement Account No").ToString.Length <> 7 Then
                            ' This entry is built by hand rather than through AddValidationError.
                            ' It carries the column name, one-based ordinal, text and record
                            ' number, and the block also sets _ErrorAtMandatoryField. Example: a
                            ' Myanmar account "123456" has six characters and produces this entry.
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Settlement Account No"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Settlement Account No' must be exactly 7-characters.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If

                    Else
                        ' Outside Myanmar at least 8 characters are required. That length also
                        ' keeps Substring(4, 3) and the last-three substring at 70 in range.
                        If dtRow.Item("Settlement Account No").ToString().Length < 8 Then
                            ' Example: "1234USD" has seven characters, so it is reported here and
                            ' no currency test runs for it. isCurSettleAcValidOk is cleared, so
                            ' the combined message further down can fire if Currency also fails
                            ' its list.
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Settlement Account No"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Settlement Account No' is not a valid 'Settlement Account No'. Data length is too short.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                            isCurSettleAcValidOk = False

                        Else
                            ' The currency code may sit in either of two places: the last
                            ' three characters, or characters 5-7. Example: "1234USD8" tests
                            ' "SD8" and "USD"; "12345678EUR" tests "EUR" and "567". The
                            ' account is reported only when IsValidSettlementAC rejects both.
                            If IsValidSettlementAC(dtRow.Item("Settlement Account No").ToString().Substring(dtRow.Item("Settlement Account No").ToString().Length - 3, 3)) = False AndAlso IsValidSettlementAC(dtRow.Item("Settlement Account No").ToString().Substring(4, 3)) = False Then
                                ' An account of exactly 8 characters never gets the currency
                                ' error, even when both candidate codes are rejected.
                                If dtRow.Item("Settlement Account No").ToString().Length > 8 Then
                                    ' Clearing isCurSettleAcValidOk here, together with a Currency
                                    ' value missing from its list, leads to the combined message
                                    ' that the exchange method cannot be checked.
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Settlement Account No"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No").Ordinal + 1
                                    error1.Description = String.Format("Record: {0} Field: 'Settlement Account No' is not a valid 'Settlement Account No'. Currency Code in 'Settlement Account No' is invalid.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                    isCurSettleAcValidOk = False
                                End If

                            End If
                        End If
                    End If
                End If

                ' The date format comes from the bank field definition for 'Value Date'.
                ' dtValueDate is read only when this succeeds. A failure is reported at 135,
                ' and no other date rule runs.
                If HelperModule.IsDateDataType(dtRow.Item("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, dtValueDate, True) Then
                    ' India is recognised under either spelling, "INDIA" or "REPUBLIC OF INDIA",
                    ' each compared case-sensitively.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                        ' The India window runs from today to today plus 20 days, inclusive.
                        ' With today as day D, D and D+20 pass and D+21 fails.
                        If (dtValueDate < Today) Or (dtValueDate > Today.AddDays(20)) Then
                            ' The window error and the Sunday check below are independent. A
                            ' Sunday outside the window therefore yields two entries for 'Value
                            ' Date'.
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Value Date"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Value Date' must be greater than or equal to today's date and within 20 calendar days from Current Date.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If
                        ' With FirstDayOfWeek.Sunday, Weekday returns 1 for Sunday. No other
                        ' weekday is rejected here.
                        If Weekday(dtValueDate, FirstDayOfWeek.Sunday) = 1 Then
                            ' Example: if today is a Monday, the coming Sunday lies inside the
                            ' window and still gets this entry.
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must not be Sunday.", "Record", intRecordNo + 1, "Value Date"), intRecordNo + 1, True)
                        End If
                        'holiday Checking for INDIA
                        If dtRow.Item("Settlement Account No").ToString().Length < 9 Then
                            ' Holiday lookups run only when BKHDAYSelection is 2. Otherwise
                            ' India gets only the date-window and Sunday checks.
                            If HelperModule.BKHDAYSelection = 2 Then
                                ' A Holidays URL value of exactly three characters, such as "001",
                                ' becomes the branch code for the holiday lookup. Only the length
                                ' is tested, not whether the characters are digits.
                                If dtRow.Item("Holidays URL").ToString.Length = 3 Then
                                    isPrevHoliday = dtRow.Item("Holidays URL").ToString
                                Else
                                    ' The message is about the branch code, but the entry is filed
                                    ' against 'Value Date', not 'Holidays URL'.
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' Branch code in 'Holiday URL' is not valid. Please enter 3 digit 'Branch Code'", "Record", intRecordNo + 1, "Value Date"), intRecordNo + 1, True)
                                End If
                                ' Runs even after the branch-code error at 107, using whatever
                                ' isPrevHoliday holds at that point.
                                If HelperModule.IsBankHoliday(dtValueDate, isPrevHoliday) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Record", intRecordNo + 1, "Value Date"), intRecordNo + 1, True)
                                End If
                            End If
                        Else
                            ' For accounts of nine or more characters the branch code comes from
                            ' the account itself, not from 'Holidays URL'. Example: account
                            ' "123456789" gives "123".
                            If HelperModule.BKHDAYSelection = 2 Then
                                ' Always true in this branch, which has 9 or more characters.
                                If dtRow.Item("Settlement Account No").ToString.Length > 3 Then
                                    ' The code taken here stays in isPrevHoliday. A later
                                    ' short-account row whose Holidays URL fails the length test
                                    ' is then looked up with it.
                                    isPrevHoliday = dtRow.Item("Settlement Account No").ToString.Substring(0, 3)
                                End If
                                If HelperModule.IsBankHoliday(dtValueDate, isPrevHoliday) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Record", intRecordNo + 1, "Value Date"), intRecordNo + 1, True)
                                End If
                            End If
                        End If
                    Else
                        ' The same window written with an exclusive upper bound: for a date
                        ' with no time part, >= today + 21 is the same as > today + 20.
                        ' Countries other than India get no Sunday or holiday check.
                        If (dtValueDate < Today) Or (dtValueDate >= Today.AddDays(21)) Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Value Date"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Value Date' must be greater than or equal to today's date and within 21 calendar days from Current Date.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Else
                    Dim error1 As New FileFormatError
                    error1.ColumnName = "Value Date"
                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                    error1.Description = String.Format("Record: {0} Field: 'Value Date' should be a valid date.", intRecordNo + 1)
                    error1.RecordNo = intRecordNo + 1
                    _ValidationErrors.Add(error1)
                    _ErrorAtMandatoryField = True
                End If

                ' An empty Customer Reference skips every rule in this block, including the
                ' Vietnam start-character rule.
                If dtRow.Item("Customer Reference").ToString <> "" Then
                    strCRefer = dtRow.Item("Customer Reference").ToString
                    ' The value is non-empty here, so both indexes exist. A lone "/" meets
                    ' both tests but yields only one error.
                    If strCRefer(0) = "/" Or strCRefer(strCRefer.Length - 1) = "/" Then
                        ' Example: "ABC/" ends with a slash and is reported here, while "A/B"
                        ' passes this test.
                        AddValidationError("Customer Reference", _PreviewTable.Columns("Customer Reference").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start or end with a single slash(/).", intRecordNo + 1, "Customer Reference"), intRecordNo + 1, True)
                    End If

                    ' Independent of 146, so "/a//b" yields two errors for the same field.
                    If strCRefer.Contains("//") Then
                        AddValidationError("Customer Reference", _PreviewTable.Columns("Customer Reference").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRecordNo + 1, "Customer Reference"), intRecordNo + 1, True)
                    End If

                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        ' Vietnam only. In other countries Customer Reference may start with
                        ' '-' or ':'.
                        If dtRow.Item("Customer Reference").ToString.StartsWith(":") Or dtRow.Item("Customer Reference").ToString.StartsWith("-") Then
                            ' Example: in Vietnam "-REF1" and ":REF1" both get this entry. "REF-1"
                            ' does not, since only the first character is tested.
                            AddValidationError("Customer Reference", _PreviewTable.Columns("Customer Reference").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intRecordNo + 1, "Customer Reference"), intRecordNo + 1, True)
                        End If
                    End If
                End If

                ' An empty payment type gets no list check. Later rules that compare it with
                ' DOMESTIC, BOOK TRANSFER or INTERNATIONAL simply find no match.
                If dtRow.Item("Payment Type/Sector Selection").ToString <> "" Then
                    Dim IsValidPayMethod As Boolean = False
                    ' The allowed values are the comma-separated DefaultValue of the bank
                    ' field. They are compared ignoring case but without trimming, so
                    ' "Domestic, International" accepts only "Domestic" and " International".
                    ' When DefaultValue is empty, no value is rejected. The same pattern
                    ' repeats for Currency, Exchange Method, Bank Charges and Options 1-4.
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Payment Type/Sector Selection").DefaultValue) AndAlso TblBankFields("Payment Type/Sector Selection").DefaultValue.Length > 0 Then
                        ' Split keeps empty entries, so a list such as "A,,B" holds an empty item.
                        ' The row value is non-empty in this block, so that empty item cannot
                        ' produce a match.
                        Dim tmpArr() As String = TblBankFields("Payment Type/Sector Selection").DefaultValue.Split(","c)
                        For Each sExcCurrency As String In tmpArr
                            If dtRow.Item("Payment Type/Sector Selection").ToString.Equals(sExcCurrency, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsValidPayMethod = True
                                Exit For
                            End If
                        Next

                        ' IsValidPayMethod is local to this block. No later rule reads it, so a
                        ' rejected payment type does not stop the rules that depend on the payment
                        ' type.
                        If Not IsValidPayMethod Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Payment Type/Sector Selection"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Payment Type/Sector Selection").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Payment Type/Sector Selection is not a valid 'Payment Type/Sector Selection'.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If

                ' Uses ordinal Equals, unlike the case-insensitive Myanmar test on the settlement
                ' account.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                    ' Payment type is trimmed and compared ignoring case. Currency must equal
                    ' "MMK" exactly after trimming for this rule to fire.
                    If dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("International", StringComparison.InvariantCultureIgnoreCase) AndAlso dtRow.Item("Currency").ToString.Trim = "MMK" Then
                        ' Example: payment type " international " with Currency "MMK" is reported
                        ' here. Currency "mmk" or " MMK " is not, because the currency is compared
                        ' exactly.
                        AddValidationError("Currency", _PreviewTable.Columns("Currency").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be 'MMK' when 'Payment Type/Sector Selection' is 'International'.", intRecordNo + 1, "Currency"), intRecordNo + 1, True)
                    End If
                End If

                ' An empty Currency skips this list check and leaves isCurAcValidOK True.
                If dtRow.Item("Currency").ToString <> "" Then
                    Dim IsValidCurrency As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso TblBankFields("Currency").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Currency").DefaultValue.Split(","c)
                        For Each sExcCurrency As String In tmpArr
                            If dtRow.Item("Currency").ToString.Equals(sExcCurrency, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsValidCurrency = True
                                Exit For
                            End If
                        Next

                        If Not IsValidCurrency Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Currency"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Currency' is not a valid 'Currency'.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                            ' Only a currency missing from a non-empty list clears this flag.
                            ' An empty Currency leaves it True.
                            isCurAcValidOK = False
                        End If
                    End If
                End If


                ' IsNumeric("") is False, so an empty amount is reported as non-numeric.
                If Not IsNumeric(dtRow.Item("Remittance Amount").ToString) Then
                    ' Both amount rules can fire for one value. Example: "abc" is reported here as
                    ' non-numeric and, outside consolidated files, again below as zero or
                    ' negative, because Val("abc") is 0.
                    AddValidationError("Remittance Amount", _PreviewTable.Columns("Remittance Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must be numeric.", "Record", intRecordNo + 1, "Remittance Amount"), intRecordNo + 1, True)
                End If

                ' Val reads only the leading number, so "12abc" counts as 12 and passes this
                ' test, while "abc" counts as 0 and fails it. Consolidated files skip this
                ' rule. This error does not set _ErrorAtMandatoryField.
                If Not IsConsolidated AndAlso dtRow.Item("Remittance Amount").ToString() <> "" AndAlso Val(dtRow.Item("Remittance Amount").ToString()) <= 0 Then
                    ' Example: "-5" and "0.00" are numeric and reach this entry. An empty amount
                    ' is skipped by this rule because of its empty-string test, though it was
                    ' already reported as non-numeric.
                    Dim error1 As New FileFormatError
                    error1.ColumnName = "Remittance Amount"
                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Remittance Amount").Ordinal + 1
                    error1.Description = String.Format("Record: {0} Field: 'Remittance Amount' should not be zero or negative.", intRecordNo + 1)
                    error1.RecordNo = intRecordNo + 1
                    _ValidationErrors.Add(error1)
                End If

                ' An empty Exchange Method skips the list check and the upper-casing. The later
                ' exchange rules then treat it as blank.
                If dtRow.Item("Exchange Method").ToString <> "" Then
                    Dim IsValidExMethod As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Exchange Method").DefaultValue) AndAlso TblBankFields("Exchange Method").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Exchange Method").DefaultValue.Split(","c)
                        For Each sExcCurrency As String In tmpArr
                            If dtRow.Item("Exchange Method").ToString.Equals(sExcCurrency, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsValidExMethod = True
                                Exit For
                            End If
                        Next

                        If Not IsValidExMethod Then
                            ' A rejected value keeps its original case. The later "CONT" test
                            ' upper-cases it again, so "cont" still counts there.
                            AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Field: 'Exchange Method' is not a valid 'Exchange Method'.", intRecordNo + 1), intRecordNo + 1, True)
                        Else
                            ' Writes the upper-cased value back to the row. No uppercasing
                            ' happens when the list is empty or the value is rejected.
                            dtRow.Item("Exchange Method") = dtRow.Item("Exchange Method").ToString.ToUpper()
                        End If
                    End If
                End If

                ' Myanmar-only rules for the local currency in 'Option 8', forward contracts and
                ' the exchange method. All other countries take the branch after Else.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                    Dim IsLocalCurrencyOK As Boolean = False
                    ' 'Option 8' is checked against the Currency list, not a list of its own.
                    ' IsLocalCurrencyOK stays False when Option 8 or that list is empty.
                    If dtRow.Item("Option 8").ToString <> "" AndAlso Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso TblBankFields("Currency").DefaultValue.Length > 0 Then
                        ' Same split-and-compare pattern as the Currency list, with the same
                        ' case-insensitive, untrimmed matching.
                        Dim tmpArr() As String = TblBankFields("Currency").DefaultValue.Split(","c)
                        For Each sExcCurrency As String In tmpArr
                            If dtRow.Item("Option 8").ToString.Equals(sExcCurrency, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsLocalCurrencyOK = True
                                Exit For
                            End If
                        Next

                        ' Example: with a Currency list of "MMK,USD", an Option 8 of "EUR" gives
                        ' this entry.
                        If Not IsLocalCurrencyOK Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Option 8"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Local Currency").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Option 8' is not a valid currency.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                    ' Because an empty Option 8 leaves IsLocalCurrencyOK False, a blank Option
                    ' 8 together with an invalid Currency also raises this message.
                    If Not IsLocalCurrencyOK And Not isCurAcValidOK Then
                        ' The combined message needs both Option 8 and Currency to fail. Currency
                        ' counts as failed only when a non-empty value is missing from a non-empty
                        ' list.
                        AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Both 'Local Currency' and 'Currency' are invalid, the validation for 'Exchange method' and 'Forward Contract No' cannot be performed.", intRecordNo + 1), intRecordNo + 1, True)
                    End If

                    ' Compared through ToUpper. A contract number made only of spaces counts
                    ' as missing.
                    If (dtRow.Item("Exchange Method").ToString.ToUpper = "CONT") AndAlso (dtRow.Item("Forward Contract Number").ToString.Trim = String.Empty) Then
                        ' Example: Exchange Method "cont" in any case, with a Forward Contract
                        ' Number of "   ", is reported here.
                        AddValidationError("Forward Contract Number", _PreviewTable.Columns("Forward Contract Number").Ordinal + 1, String.Format("Record: {0} 'Forward Contract Number' must be filled when 'Exchange method' is 'CONT'.", intRecordNo + 1), intRecordNo + 1, True)
                    End If

                    ' Ignores case. Two empty values also count as equal, so Exchange Method
                    ' and Forward Contract Number must then be blank.
                    If dtRow.Item("Option 8").ToString.Equals(dtRow.Item("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        ' Example: Option 8 "usd" and Currency "USD" count as equal, so any
                        ' Exchange Method value is then an error.
                        If dtRow.Item("Exchange Method").ToString <> "" Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Exchange Method"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                            error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if 'Option 8' and transaction 'Currency' are same.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If

                        If dtRow.Item("Forward Contract Number").ToString <> "" Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Forward Contract Number"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Forward Contract Number").Ordinal + 1
                            error1.Description = String.Format("Record: {0}, Field: 'Forward Contract Number' should be blank if 'Option 8' and transaction 'Currency' are same.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Else
                    ' India with an 8-character settlement account compares 'Option 8' against
                    ' Currency. Every other case outside Myanmar derives the account currency
                    ' from the settlement account, starting at 344.
                    If (HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA")) And (dtRow.Item("Settlement Account No").ToString.Length = 8) Then
                        ' Both sides are upper-cased, so "usd" and "USD" match. Two empty values
                        ' also match, and a non-empty Exchange Method is then an error.
                        If dtRow.Item("Option 8").ToString.ToUpper.Equals(dtRow.Item("Currency").ToString.ToUpper) Then
                            If dtRow.Item("Exchange Method").ToString <> "" Then
                                Dim error1 As New FileFormatError
                                error1.ColumnName = "Exchange Method"
                                error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if the currency in 'Option 8' is the same as the transaction currency.", intRecordNo + 1)
                                error1.RecordNo = intRecordNo + 1
                                _ValidationErrors.Add(error1)
                                _ErrorAtMandatoryField = True
                            End If
                        Else
                            ' The enclosing condition already requires India, so this test passes
                            ' wherever it is reached.
                            If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                ' When the currencies differ, a forward contract number
                                ' requires 'CONT' and a missing number requires 'SPOT', both
                                ' ignoring case. So 'Exchange Method' cannot be blank here.
                                If dtRow.Item("Forward Contract Number").ToString <> "" And Not dtRow.Item("Exchange Method").ToString.Equals("Cont", StringComparison.CurrentCultureIgnoreCase) Then
                                    ' Example: Option 8 "INR", Currency "USD", contract "FC1" and
                                    ' Exchange Method "SPOT" yields this entry.
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Exchange Method"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                    error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'CONT'.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If
                                If dtRow.Item("Forward Contract Number").ToString = "" And Not dtRow.Item("Exchange Method").ToString.Equals("SPOT", StringComparison.CurrentCultureIgnoreCase) Then
                                    ' Example: with the currencies differing, a blank contract and
                                    ' a blank Exchange Method yield this entry, because blank is
                                    ' not "SPOT".
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Exchange Method"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                    error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'SPOT'.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                        ' Repeats the currency comparison. With matching currencies and both
                        ' Exchange Method and Forward Contract Number filled, the row gets one
                        ' entry from the block above and another here.
                        If dtRow.Item("Option 8").ToString.ToUpper.Equals(dtRow.Item("Currency").ToString.ToUpper) Then
                            If dtRow.Item("Forward Contract Number").ToString <> "" Then
                                Dim error1 As New FileFormatError
                                error1.ColumnName = "Forward Contract Number"
                                error1.ColumnOrdinalNo = _PreviewTable.Columns("Forward Contract Number").Ordinal + 1
                                error1.Description = String.Format("Record: {0}, Field: 'Forward Contract Number' should be blank if the currency in 'Option 8' is the same as the transaction currency.", intRecordNo + 1)
                                error1.RecordNo = intRecordNo + 1
                                _ValidationErrors.Add(error1)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    Else
                        ' Reached for every country except Myanmar, and for India when the
                        ' settlement account is not 8 characters long.
                        If Not isCurAcValidOK And Not isCurSettleAcValidOk Then
                            ' Both flags must be False. Currency must be missing from its list,
                            ' and the settlement account must be too short or carry a code
                            ' IsValidSettlementAC rejects. The message is filed under 'Exchange
                            ' Method', and the rules below still run.
                            AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Both values of 'Settlement Account No' and 'Currency' are invalid. Validation for 'Exchange method' and 'Forward Contract Number' cannot be performed.", intRecordNo + 1), intRecordNo + 1, True)
                        End If
                        ' Substring(4, 3) below needs at least 7 characters. Shorter or empty
                        ' accounts skip all the exchange-method and contract rules in this
                        ' branch.
                        If dtRow.Item("Settlement Account No").ToString.Length >= 7 Then

                            ' The currencies match when the account ends with Currency, or
                            ' when characters 5-7 equal it. Example: "1234USD" matches "USD"
                            ' through characters 5-7. An empty Currency always matches through
                            ' EndsWith(""), so Exchange Method must then be blank.
                            If dtRow.Item("Settlement Account No").ToString.ToUpper.EndsWith(dtRow.Item("Currency").ToString.ToUpper) OrElse dtRow.Item("Settlement Account No").ToString.Substring(4, 3).ToUpper.Equals(dtRow.Item("Currency").ToString.ToUpper) Then
                                ' Example: account "1234USD1111" with Currency "usd" matches
                                ' through characters 5-7, so a filled Exchange Method is reported.
                                If dtRow.Item("Exchange Method").ToString <> "" Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Exchange Method"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                    error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if the currency in 'Settlement Account No' is the same as the transaction currency.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                            ' This is the negation of the test above, written with And, so both
                            ' sides are evaluated. The length guard keeps Substring(4, 3) in
                            ' range. Exactly one of the two conditions holds for any row that gets
                            ' here.
                            If dtRow.Item("Settlement Account No").ToString.ToUpper.EndsWith(dtRow.Item("Currency").ToString.ToUpper) = False And dtRow.Item("Settlement Account No").ToString.Substring(4, 3).ToUpper.Equals(dtRow.Item("Currency").ToString.ToUpper) = False Then
                                ' Example: account "1234GBP0000", Currency "USD", contract "FC1"
                                ' and a blank Exchange Method is reported as needing CONT.
                                If dtRow.Item("Forward Contract Number").ToString <> "" And Not dtRow.Item("Exchange Method").ToString.Equals("Cont", StringComparison.CurrentCultureIgnoreCase) Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Exchange Method"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                    error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'CONT'.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If

                                ' Example: the same mismatched pair with no contract and Exchange
                                ' Method "cont" is reported as needing SPOT.
                                If dtRow.Item("Forward Contract Number").ToString = "" And Not dtRow.Item("Exchange Method").ToString.Equals("SPOT", StringComparison.CurrentCultureIgnoreCase) Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Exchange Method"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                    error1.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'SPOT'.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If

                            End If

                            ' Same matching test as the first of these three blocks, so a contract
                            ' number is reported whenever the currencies match.
                            If dtRow.Item("Settlement Account No").ToString.ToUpper.EndsWith(dtRow.Item("Currency").ToString.ToUpper) Or dtRow.Item("Settlement Account No").ToString.Substring(4, 3).ToUpper.Equals(dtRow.Item("Currency").ToString.ToUpper) Then
                                If dtRow.Item("Forward Contract Number").ToString <> "" Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = "Forward Contract Number"
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Forward Contract Number").Ordinal + 1
                                    error1.Description = String.Format("Record: {0}, Field: 'Forward Contract Number' should be blank if the currency in 'Settlement Account No' is the same as the transaction currency.", intRecordNo + 1)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If

                        End If
                    End If
                End If

                ' Same slash rules as Customer Reference at 146-150.
                If dtRow.Item("Forward Contract Number").ToString <> "" Then
                    ' strCRefer now holds the contract number. It is non-empty here, so its first
                    ' and last characters can be indexed.
                    strCRefer = dtRow.Item("Forward Contract Number").ToString
                    If strCRefer(0) = "/" Or strCRefer(strCRefer.Length - 1) = "/" Then
                        AddValidationError("Forward Contract Number", _PreviewTable.Columns("Forward Contract Number").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start or end with a single slash(/).", intRecordNo + 1, "Forward Contract Number"), intRecordNo + 1, True)
                    End If

                    If strCRefer.Contains("//") Then
                        AddValidationError("Forward Contract Number", _PreviewTable.Columns("Forward Contract Number").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRecordNo + 1, "Forward Contract Number"), intRecordNo + 1, True)
                    End If
                End If

                ' The mapped intermediary field gets the double-slash, SWIFT length, address
                ' length and Vietnam position checks. All of them are skipped when it is empty.
                If dtRow.Item("Intermediary Bank/Branch/Address").ToString <> "" Then
                    strCRefer = dtRow.Item("Intermediary Bank/Branch/Address").ToString
                    If strCRefer.Contains("//") Then
                        AddValidationError("Intermediary Bank/Branch/Address", _PreviewTable.Columns("Intermediary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRecordNo + 1, "Intermediary Bank/Branch/Address"), intRecordNo + 1, True)
                    End If

                    ' After the 2-character "A:" prefix the SWIFT code must be 8 or 11
                    ' characters, so the whole value must be 10 or 13 long. "A:ABCDEFGH" is
                    ' 10.
                    If dtRow.Item("Intermediary Bank/Branch/Address").ToString.StartsWith("A:") Then
                        strCRefer = dtRow.Item("Intermediary Bank/Branch/Address").ToString
                        ' Example: "A:ABCDEFGHIJK" has 13 characters and passes. "A:ABCDEFG" has 9
                        ' and gets this entry.
                        If Not strCRefer.Length = 10 Then
                            If Not strCRefer.Length = 13 Then
                                AddValidationError("Intermediary Bank/Branch/Address", _PreviewTable.Columns("Intermediary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' SWIFT code must be exactly 8 or 11 characters.", intRecordNo + 1, "Intermediary Bank/Branch/Address"), intRecordNo + 1, True)
                            End If

                        End If
                    End If

                    ' Length warnings are skipped when isAccept is set. In preview they always
                    ' run; otherwise they run only for columns IsEditable reports as not
                    ' editable.
                    If Not isAccept Then

                        ' isPreview only picks which path runs. Both paths use the same limit of
                        ' 105 and the same message.
                        If isPreview Then
                            ' The intermediary limit is fixed at 105 and does not follow
                            ' intMaxAddrLen.
                            If CheckAddressFieldLength(dtRow.Item("Intermediary Bank Name").ToString(), dtRow.Item("Intermediary Bank Address").ToString(), "Interm", IsPaymentForValidOK) > 105 Then
                                AddValidationError("Intermediary Bank/Branch/Address", _PreviewTable.Columns("Intermediary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 105 Characters. Please check length of fields 'Intermediary Name' and 'Intermediary Address'. (Warning)", intRecordNo + 1, "Intermediary Bank/Branch/Address"), intRecordNo + 1, True)

                            End If
                        Else
                            ' IsEditable receives the column name as an Object. When it returns
                            ' True outside preview, this length warning is skipped.
                            Dim colNameX As Object = "Intermediary Bank/Branch/Address"
                            If Not IsEditable(colNameX) Then
                                If CheckAddressFieldLength(dtRow.Item("Intermediary Bank Name").ToString(), dtRow.Item("Intermediary Bank Address").ToString(), "Interm", IsPaymentForValidOK) > 105 Then
                                    AddValidationError("Intermediary Bank/Branch/Address", _PreviewTable.Columns("Intermediary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 105 Characters. Please check length of fields 'Intermediary Name' and 'Intermediary Address'. (Warning)", intRecordNo + 1, "Intermediary Bank/Branch/Address"), intRecordNo + 1, True)

                                End If
                            End If
                        End If


                    End If

                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        ' The row text is copied into a StringBuilder only so it can be indexed.
                        ' Nothing is written back to the row.
                        Dim pNewAddress = New StringBuilder(dtRow.Item("Intermediary Bank/Branch/Address").ToString())
                        ' The positions come from ReplaceCharLocs and are used as zero-based
                        ' indexes into the text.
                        For Each i As Integer In ReplaceCharLocs
                            ' Positions past the end of the text are skipped. Each offending
                            ' position adds its own error, so one field can report several.
                            If i < pNewAddress.Length AndAlso (pNewAddress(i) = "-" Or pNewAddress(i) = ":") Then
                                AddValidationError("Intermediary Bank/Branch/Address", _PreviewTable.Columns("Intermediary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' contains hyphen(-)/colon(:) at position 1/36/71/106", intRecordNo + 1, "Intermediary Bank/Branch/Address"), intRecordNo + 1, True)
                            End If
                        Next
                    End If
                End If

                ' Example: "-1234567" is numeric but negative, so it gets the numeric-characters
                ' entry, and at eight characters it passes the length test. "12AB" fails both
                ' rules.
                If dtRow.Item("Intermediary Bank Master Code").ToString <> "" Then
                    If Not IsNumeric(dtRow.Item("Intermediary Bank Master Code").ToString) OrElse Val(dtRow.Item("Intermediary Bank Master Code").ToString) < 0 Then
                        ' Rejects non-numeric or negative values. The length test at 461 runs
                        ' regardless, so one value can produce both errors.
                        AddValidationError("Intermediary Bank Master Code", _PreviewTable.Columns("Intermediary Bank Master Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be numeric characters.", intRecordNo + 1, "Intermediary Bank Master Code"), intRecordNo + 1, True)
                    End If

                    ' Example: "1234567" is numeric but has seven characters, so only the length
                    ' entry appears.
                    If dtRow.Item("Intermediary Bank Master Code").Length <> 8 Then
                        AddValidationError("Intermediary Bank Master Code", _PreviewTable.Columns("Intermediary Bank Master Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be exactly 8 digits.", intRecordNo + 1, "Intermediary Bank Master Code"), intRecordNo + 1, True)
                    End If
                End If

                ' Computed per row from the trimmed temp fields. It is read by the beneficiary
                ' bank length checks and the Myanmar completeness rule.
                Dim isBeneBankVaccant As Boolean = False
                ' True when any one of the three temp bank fields is blank, not only when all
                ' three are.
                If dtRow.Item("Bene Bank Name").ToString.Trim = "" OrElse dtRow.Item("Bene Bank Address").ToString.Trim = "" OrElse dtRow.Item("Bene Bank Country").ToString.Trim = "" Then
                    isBeneBankVaccant = True
                End If

                ' Every check inside this block needs the mapped beneficiary bank text to be
                ' non-empty. The SWIFT and temp-field presence rules after the block run either
                ' way.
                If dtRow.Item("Beneficiary Bank/Branch/Address").ToString() <> "" Then
                    strCRefer = dtRow.Item("Beneficiary Bank/Branch/Address").ToString

                    ' The IFSC check needs IFSSelection 2 and at least 11 characters after
                    ' trimming. The 11 characters are taken after an "A:" prefix when there is
                    ' one, and fewer after it are no IFSC. International payments skip it.
                    If (HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA")) AndAlso strCRefer.Trim.Length >= 11 AndAlso HelperModule.IFSSelection = 2 Then
                        ' IIf evaluates both branches and returns Object, hence the CInt.
                        ' StartsWith tests the untrimmed text while Mid reads the trimmed one, and
                        ' Mid counts from 1. Example: "A:ABCD0123456" gives a start of 2, and Mid
                        ' reads "ABCD0123456".
                        Dim intIFSCStart As Integer = CInt(IIf(strCRefer.StartsWith("A:"), 2, 0))
                        ' The comparison with "INTERNATIONAL" upper-cases the payment type but
                        ' does not trim it.
                        If dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper <> "INTERNATIONAL" AndAlso Not HelperModule.IsValidIFSC(Mid(strCRefer.Trim, intIFSCStart + 1, 11)) Then
                            AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' Invalid IFSC Code is mapped.", "Record", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                        End If
                    End If

                    ' With isAccept set, none of the beneficiary bank length warnings in this
                    ' block run. The IFSC, SWIFT-format and Vietnam position checks still do.
                    If Not isAccept Then

                        If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") AndAlso (dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "DOMESTIC" OrElse dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "BOOK TRANSFER") Then
                            ' One below the usual 105 for Vietnam Domestic and Book Transfer.
                            intMaxAddrLen = 104
                        Else
                            intMaxAddrLen = 105
                        End If

                        ' For a non-international payment without a SWIFT code, the length
                        ' check is skipped only when IBAN Flag is 1 and at least one temp bank
                        ' field is blank.
                        If dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper <> "INTERNATIONAL" AndAlso dtRow.Item("Bene SWIFT BIC").ToString.Trim = "" Then
                            ' Val reads the leading number of the trimmed flag, so a blank flag
                            ' counts as 0. Example: a blank flag with all temp fields filled runs
                            ' the check. Flag "1" with a blank Bene Bank Country skips it.
                            If Val(dtRow.Item("IBAN Flag").ToString.Trim) <> 1 OrElse Not isBeneBankVaccant Then
                                If isPreview Then
                                    If CheckAddressFieldLength(dtRow.Item("Bene Bank Name").ToString(), dtRow.Item("Bene Bank Address").ToString(), "BeneBank", IsPaymentForValidOK) > intMaxAddrLen Then
                                        AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' combined character length of temp fields('Bene Bank Name' and 'Bene Bank Address') should not exceed max. length of {2} Characters.(Warning)", intRecordNo + 1, "Beneficiary Bank/Branch/Address", intMaxAddrLen), intRecordNo + 1, True)

                                    End If
                                Else
                                    Dim colNameX As Object = "Beneficiary Bank/Branch/Address"
                                    If Not IsEditable(colNameX) Then
                                        If CheckAddressFieldLength(dtRow.Item("Bene Bank Name").ToString(), dtRow.Item("Bene Bank Address").ToString(), "BeneBank", IsPaymentForValidOK) > intMaxAddrLen Then
                                            AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' combined character length of temp fields('Bene Bank Name' and 'Bene Bank Address') should not exceed max. length of {2} Characters.(Warning)", intRecordNo + 1, "Beneficiary Bank/Branch/Address", intMaxAddrLen), intRecordNo + 1, True)

                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' International payments, and any payment with a SWIFT code, are
                            ' checked only when IBAN Flag is not 1 and all three temp bank
                            ' fields are filled. This path ignores isPreview and IsEditable.
                            If Val(dtRow.Item("IBAN Flag").ToString.Trim) <> 1 AndAlso Not isBeneBankVaccant Then
                                ' The SWIFT code plus one space counts toward the limit. An
                                ' 8-character code adds 9, leaving 96 of 105 for name and
                                ' address.
                                Dim tmpStr = dtRow.Item("Bene SWIFT BIC").ToString() & " "

                                ' Example: a Vietnam Domestic row with SWIFT "ABCDEFGH" measures
                                ' only the name and address. A Vietnam International row counts
                                ' the nine extra characters.
                                If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                                    If IsPaymentForValidOK Then
                                        ' Vietnam Domestic and Book Transfer count name and
                                        ' address without the SWIFT code.
                                        tmpStr = ""
                                    End If
                                End If

                                ' The SWIFT text and its space are joined to the front of the bank
                                ' name, so CheckAddressFieldLength counts them as part of the
                                ' name.
                                If CheckAddressFieldLength(tmpStr + dtRow.Item("Bene Bank Name").ToString(), dtRow.Item("Bene Bank Address").ToString(), "BeneBank", IsPaymentForValidOK) > intMaxAddrLen Then

                                    AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' combined character length of temp fields('Bene Bank Name' and 'Bene Bank Address') should not exceed max. length of {2} Characters.(Warning)", intRecordNo + 1, "Beneficiary Bank/Branch/Address", intMaxAddrLen), intRecordNo + 1, True)
                                End If
                            End If
                        End If


                        ' Reached for Vietnam rows of any payment type other than International,
                        ' including Book Transfer and Domestic. Other countries skip it.
                        If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") AndAlso Not dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "INTERNATIONAL" Then
                            ' For Vietnam non-international payments with a SWIFT code, name
                            ' and address are measured again without the code. This check runs
                            ' in addition to the one at 516.
                            If dtRow.Item("Bene SWIFT BIC").ToString.Trim <> "" AndAlso CheckAddressFieldLength(dtRow.Item("Bene Bank Name").ToString(), dtRow.Item("Bene Bank Address").ToString(), "BeneBank", IsPaymentForValidOK) > intMaxAddrLen Then
                                AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' combined character length of temp fields('Bene Bank Name' and 'Bene Bank Address') should not exceed max. length of {2} Characters.(Warning)", intRecordNo + 1, "Beneficiary Bank/Branch/Address", intMaxAddrLen), intRecordNo + 1, True)
                            End If
                        End If


                    End If

                    ' As with the intermediary field, each bad position adds its own entry. Only
                    ' hyphen and colon are looked for.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        Dim pNewAddress = New StringBuilder(dtRow.Item("Beneficiary Bank/Branch/Address").ToString())
                        For Each i As Integer In ReplaceCharLocs
                            If i < pNewAddress.Length AndAlso (pNewAddress(i) = "-" Or pNewAddress(i) = ":") Then
                                AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' contains hyphen(-)/colon(:) at position 1/36/71/106", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                            End If
                        Next
                    End If

                    ' Example: "BANK//BRANCH" gets this entry.
                    If strCRefer.Contains("//") Then
                        AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                    End If

                    If dtRow.Item("Beneficiary Bank/Branch/Address").ToString.StartsWith("A:") Then
                        strCRefer = dtRow.Item("Beneficiary Bank/Branch/Address").ToString
                        ' Example: "A:ABCDEFGH" passes with 10 characters. "A:ABCDEFGHI" has 11
                        ' and gets the SWIFT length entry.
                        If Not strCRefer.Length = 10 Then
                            If Not strCRefer.Length = 13 Then
                                AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' SWIFT code must be exactly 8 or 11 characters.", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                            End If

                        End If
                    End If
                    ' Myanmar only. The rules below cover Option A output when IBAN Flag is 1, and
                    ' the completeness of the temp bank fields for non-international payments.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                        ' Val of the trimmed flag, so " 1" and "1.0" both count as 1 here.
                        If (Val(dtRow.Item("IBAN Flag").ToString.Trim) = 1) AndAlso Not dtRow.Item("Beneficiary Bank/Branch/Address").ToString.StartsWith("A:") Then
                            AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be output as [Option A] Swift code when IBAN Flag is 1.", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                        End If
                        'when payment selection is not international
                        If Not dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("INTERNATIONAL", StringComparison.InvariantCultureIgnoreCase) Then
                            ' chkBankSWIFT starts True. Only Book Transfer with a SWIFT code turns
                            ' it off.
                            Dim chkBankSWIFT As Boolean = True
                            ' Book Transfer with a SWIFT code does not need complete temp
                            ' fields. Other non-international Myanmar payments need all three
                            ' as soon as any one is filled.
                            If dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "BOOK TRANSFER" AndAlso dtRow.Item("Bene SWIFT BIC").ToString.Trim <> "" Then

                                chkBankSWIFT = False
                            End If

                            ' Fires when at least one temp field is filled and at least one is
                            ' blank. Example: name "X Bank", a blank address and country "MM" give
                            ' this entry, unless the row is Book Transfer with a SWIFT code.
                            If dtRow.Item("Bene Bank Name").ToString.Trim <> "" OrElse dtRow.Item("Bene Bank Address").ToString.Trim <> "" OrElse dtRow.Item("Bene Bank Country").ToString.Trim <> "" Then
                                If isBeneBankVaccant Then

                                    If chkBankSWIFT Then
                                        AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' all temp fields(Name/Address/Country) should be completely filled", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then

                        If dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "DOMESTIC" OrElse dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "BOOK TRANSFER" Then
                            ' Measures the whole mapped field, not the temp fields.
                            If dtRow.Item("Beneficiary Bank/Branch/Address").ToString.Length > 120 Then
                                AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 120 characters in case of payment methods : Book Transfer and Domestic ", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                            End If
                        End If

                    End If
                End If


                ' Runs whether or not 'Beneficiary Bank/Branch/Address' is filled.
                ' International payments with IBAN Flag 1 need a SWIFT code. Every other
                ' record without a SWIFT code needs all three temp bank fields, except in
                ' Myanmar.
                If dtRow.Item("IBAN Flag").ToString.Trim = "1" AndAlso dtRow.Item("Bene SWIFT BIC").ToString.Trim = "" AndAlso dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "INTERNATIONAL" Then
                    ' Example: flag " 1 ", a blank SWIFT code and payment type "international" are
                    ' reported here, since the flag is trimmed and the type upper-cased.
                    AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' SWIFT BIC must be filled when IBAN Flag is '1' ", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                Else
                    ' The Else branch is also taken when IBAN Flag is "1" but the payment type is
                    ' not international. Such rows then face the temp-field requirement.
                    If dtRow.Item("Bene SWIFT BIC").ToString.Trim = "" Then

                        If (dtRow.Item("Bene Bank Name").ToString.Trim = "" OrElse dtRow.Item("Bene Bank Address").ToString.Trim = "" OrElse dtRow.Item("Bene Bank Country").ToString.Trim = "") Then

                            If Not HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                                ' Example: outside Myanmar, a row with no SWIFT code and a blank
                                ' Bene Bank Address gets this entry even when the name and country
                                ' are filled.
                                AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' SWIFT BIC or Bank information (Temp fields) must be present ", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                            End If

                        End If
                    End If

                End If

                ' Vietnam, non-international payments only. The temp-field test matches the one
                ' above but adds the case where a SWIFT code is present.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") AndAlso Not dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "INTERNATIONAL" Then
                    If (dtRow.Item("Bene Bank Name").ToString.Trim = "" OrElse dtRow.Item("Bene Bank Country").ToString.Trim = "" OrElse dtRow.Item("Bene Bank Address").ToString.Trim = "") Then

                        ' Together with 597, a Vietnam non-international record with any blank
                        ' temp bank field is always reported, with or without a SWIFT code.
                        If Not dtRow.Item("Bene SWIFT BIC").ToString.Trim = "" Then
                            AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' ‘Beneficiary Bank Name, Branch, Address & Country fields must be present for Book & Domestic Transfer’ ", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                        End If
                    End If
                End If

                ' Each Myanmar rule below tests the payment type trimmed and ignoring case.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                    If dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) OrElse dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("Domestic", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Fires only when all three temp fields are empty; partly filled ones
                        ' are handled at 567. Currency must equal "MMK" exactly.
                        If dtRow.Item("Currency").ToString = "MMK" AndAlso dtRow.Item("Bene Bank Name").ToString.Trim = "" AndAlso dtRow.Item("Bene Bank Address").ToString.Trim = "" AndAlso dtRow.Item("Bene Bank Country").ToString.Trim = "" Then
                            ' The currency is compared exactly, so "mmk" or " MMK" does not
                            ' trigger this rule.
                            AddValidationError("Beneficiary Bank/Branch/Address", _PreviewTable.Columns("Beneficiary Bank/Branch/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' (temp fields) must not be empty in case of 'Book Transfer' or 'Domestic with Currency 'MMK''", intRecordNo + 1, "Beneficiary Bank/Branch/Address"), intRecordNo + 1, True)
                        End If
                    End If
                    ' Example: "International" with a SWIFT code of only spaces gets this entry,
                    ' since the code is trimmed.
                    If dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("International", StringComparison.InvariantCultureIgnoreCase) AndAlso dtRow.Item("Bene SWIFT BIC").ToString.Trim = "" Then
                        AddValidationError("Bene SWIFT BIC", _PreviewTable.Columns("Bene SWIFT BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be empty in case of Payment method as 'International'.", intRecordNo + 1, "Bene SWIFT BIC"), intRecordNo + 1, True)
                    End If
                    If dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("Domestic", StringComparison.InvariantCultureIgnoreCase) AndAlso dtRow.Item("Currency").ToString <> "MMK" Then
                        ' "Yangon" counts here as well as "Myanmar". The country rule below
                        ' accepts only "Myanmar" and "MM".
                        If dtRow.Item("Bene Bank Country").ToString.Trim.Equals("Myanmar", StringComparison.InvariantCultureIgnoreCase) OrElse dtRow.Item("Bene Bank Country").ToString.Trim.Equals("Yangon", StringComparison.InvariantCultureIgnoreCase) Then
                            AddValidationError("Currency", _PreviewTable.Columns("Currency").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be 'MMK' in case of Payment method as 'Domestic'", intRecordNo + 1, "Currency"), intRecordNo + 1, True)
                        End If
                    End If
                    ' Example: a Domestic row with Bene Bank Country "Yangon" or a blank country
                    ' gets this entry. With a currency other than "MMK" it also gets the currency
                    ' entry above.
                    If dtRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("Domestic", StringComparison.InvariantCultureIgnoreCase) AndAlso Not dtRow.Item("Bene Bank Country").ToString.Trim.Equals("Myanmar", StringComparison.InvariantCultureIgnoreCase) AndAlso Not dtRow.Item("Bene Bank Country").ToString.Trim.Equals("MM", StringComparison.InvariantCultureIgnoreCase) Then
                        AddValidationError("Bene Bank Country", _PreviewTable.Columns("Bene Bank Country").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be 'Myanmar/MM' in case of Payment method as 'Domestic'", intRecordNo + 1, "Bene Bank Country"), intRecordNo + 1, True)
                    End If
                End If

                If dtRow.Item("Beneficiary Bank Master Code").ToString <> "" Then
                    ' Same two rules as the intermediary master code: numeric and not negative,
                    ' then exactly eight characters, each reported on its own.
                    If Not IsNumeric(dtRow.Item("Beneficiary Bank Master Code").ToString) Or Val(dtRow.Item("Beneficiary Bank Master Code").ToString) < 0 Then
                        AddValidationError("Beneficiary Bank Master Code", _PreviewTable.Columns("Beneficiary Bank Master Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be numeric characters.", intRecordNo + 1, "Beneficiary Bank Master Code"), intRecordNo + 1, True)
                    End If

                    If dtRow.Item("Beneficiary Bank Master Code").Length <> 8 Then
                        AddValidationError("Beneficiary Bank Master Code", _PreviewTable.Columns("Beneficiary Bank Master Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be exactly 8 digits.", intRecordNo + 1, "Beneficiary Bank Master Code"), intRecordNo + 1, True)
                    End If
                End If

                ' An empty account skips the start-character and IBAN rules.
                If dtRow.Item("Beneficiary Account No").ToString() <> "" Then

                    ' Applies to every country, unlike the Vietnam-only test on Customer
                    ' Reference.
                    If dtRow.Item("Beneficiary Account No").ToString.StartsWith(":") Or dtRow.Item("Beneficiary Account No").ToString.StartsWith("-") Then
                        AddValidationError("Beneficiary Account No", _PreviewTable.Columns("Beneficiary Account No").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intRecordNo + 1, "Beneficiary Account No"), intRecordNo + 1, True)
                    End If

                    ' The flag is trimmed and the payment type upper-cased, so " 1" with
                    ' "international" qualifies.
                    If dtRow.Item("IBAN Flag").ToString.Trim = "1" AndAlso dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "INTERNATIONAL" Then
                        ' Only international payments with IBAN Flag "1" (trimmed) are
                        ' checked. The length must be 15 to 31 characters before
                        ' IsValidIBANAccount is called.
                        If dtRow.Item("Beneficiary Account No").ToString.Length < 15 OrElse dtRow.Item("Beneficiary Account No").ToString.Length > 31 Then
                            ' Example: a 14-character account gets this length entry, and
                            ' IsValidIBANAccount is not called for it.
                            AddValidationError("Beneficiary Account No", _PreviewTable.Columns("Beneficiary Account No").Ordinal + 1, String.Format("Record: {0} Field: '{1}' length is invalid for 'IBAN Account No' checking.", intRecordNo + 1, "Beneficiary Account No"), intRecordNo + 1, True)
                        Else
                            ' IsValidIBANAccount only ever sees values of 15 to 31 characters.
                            If Not IsValidIBANAccount(dtRow.Item("Beneficiary Account No").ToString) Then
                                AddValidationError("Beneficiary Account No", _PreviewTable.Columns("Beneficiary Account No").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be a valid IBAN Account No when 'IBAN Flag' is 1.", intRecordNo + 1, "Beneficiary Account No"), intRecordNo + 1, True)
                            End If
                        End If
                    End If
                End If

                ' Every check in this block needs a non-empty mapped field. The Bene Name length
                ' rule sits inside it, so an empty mapped field skips that rule even when 'Bene
                ' Name' is filled.
                If dtRow.Item("Beneficiary Name/Address").ToString() <> "" Then
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        If dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "DOMESTIC" OrElse dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper = "BOOK TRANSFER" Then
                            ' Measures 'Bene Name' through CheckNameFieldLength, not the
                            ' mapped field.
                            If CheckNameFieldLength(dtRow.Item("Bene Name").ToString) > 70 Then
                                ' Example: a Bene Name that CheckNameFieldLength measures at 71
                                ' gets this entry, while 70 passes.
                                AddValidationError("Bene Name", _PreviewTable.Columns("Bene Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 70, in case of payment methods : Book Transfer and Domestic ", intRecordNo + 1, "Bene Name"), intRecordNo + 1, True)
                            End If
                        End If
                    End If


                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        ' Same hyphen and colon position test as for the bank fields, on the
                        ' mapped beneficiary name and address.
                        Dim pNewAddress = New StringBuilder(dtRow.Item("Beneficiary Name/Address").ToString())
                        For Each i As Integer In ReplaceCharLocs
                            If i < pNewAddress.Length AndAlso (pNewAddress(i) = "-" Or pNewAddress(i) = ":") Then
                                AddValidationError("Beneficiary Name/Address", _PreviewTable.Columns("Beneficiary Name/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' contains hyphen(-)/colon(:) at position 1/36/71/106", intRecordNo + 1, "Beneficiary Name/Address"), intRecordNo + 1, True)
                            End If
                        Next
                    End If

                    ' isAccept and isPreview choose the path as for the intermediary field. The
                    ' limit here is intMaxAddrLen instead of the fixed 105.
                    If Not isAccept Then
                        If isPreview Then
                            If CheckAddressFieldLength(dtRow.Item("Bene Name").ToString(), dtRow.Item("Bene Address").ToString(), "Bene", IsPaymentForValidOK) > intMaxAddrLen Then

                                AddValidationError("Beneficiary Name/Address", _PreviewTable.Columns("Beneficiary Name/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 105 Characters. Please check length of fields 'Bene Name' and 'Bene Address'. (Warning)", intRecordNo + 1, "Beneficiary Name/Address"), intRecordNo + 1, True)
                            End If

                        Else
                            Dim colNameX As Object = "Beneficiary Name/Address"
                            If Not IsEditable(colNameX) Then

                                If CheckAddressFieldLength(dtRow.Item("Bene Name").ToString(), dtRow.Item("Bene Address").ToString(), "Bene", IsPaymentForValidOK) > intMaxAddrLen Then

                                    AddValidationError("Beneficiary Name/Address", _PreviewTable.Columns("Beneficiary Name/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 105 Characters. Please check length of fields 'Bene Name' and 'Bene Address'. (Warning)", intRecordNo + 1, "Beneficiary Name/Address"), intRecordNo + 1, True)
                                End If

                            End If
                        End If
                    End If


                    ' Reassigned from the mapped field, because strCRefer still holds another
                    ' field's text from the blocks above.
                    strCRefer = dtRow.Item("Beneficiary Name/Address").ToString

                    If strCRefer.Contains("//") Then

                        AddValidationError("Beneficiary Name/Address", _PreviewTable.Columns("Beneficiary Name/Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intRecordNo + 1, "Beneficiary Name/Address"), intRecordNo + 1, True)
                    End If


                End If

                If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                    ' Runs even when the message is empty; the length guard then skips every
                    ' position.
                    Dim pNewAddress = New StringBuilder(dtRow.Item("Message To Beneficiary").ToString())
                    For Each i As Integer In ReplaceCharLocs
                        If i < pNewAddress.Length AndAlso (pNewAddress(i) = "-" Or pNewAddress(i) = ":") Then
                            AddValidationError("Message To Beneficiary", _PreviewTable.Columns("Message To Beneficiary").Ordinal + 1, String.Format("Record: {0} Field: '{1}' contains hyphen(-)/colon(:) at position 1/36/71/106", intRecordNo + 1, "Message To Beneficiary"), intRecordNo + 1, True)
                        End If
                    Next

                End If

                ' Indonesia, Myanmar and the other countries each get separate 'Purpose of
                ' Remittance' rules in this chain.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("INDONESIA") Then
                    ' Payment types are compared case-sensitively, as "Book Transfer" and
                    ' "International" exactly. Any other type, including "Domestic" or a
                    ' differently cased value, needs no purpose.
                    If HelperModule.IsNothingOrEmptyString(dtRow.Item("Purpose of Remittance").ToString) AndAlso Not dtRow.Item("Currency").ToString = "IDR" Then
                        ' Example: Currency "USD", payment type "International" and a blank
                        ' purpose are reported. With "international" in lower case the rule is
                        ' skipped, and any purpose given is cleared below.
                        If dtRow.Item("Payment Type/Sector Selection").ToString = "Book Transfer" OrElse dtRow.Item("Payment Type/Sector Selection").ToString = "International" Then
                            AddValidationError("Purpose of Remittance", _PreviewTable.Columns("Purpose of Remittance").Ordinal + 1, String.Format("Record: {0} Field: '{1}' is required when Currency is not 'IDR' and Payment Type is not 'Domestic'.", intRecordNo + 1, "Purpose of Remittance"), intRecordNo + 1, True)
                        End If
                    End If
                    If dtRow.Item("Currency").ToString() = "IDR" OrElse (dtRow.Item("Payment Type/Sector Selection").ToString() <> "Book Transfer" AndAlso dtRow.Item("Payment Type/Sector Selection").ToString() <> "International") Then
                        ' Clears the purpose in the row whenever it is not required, after 721
                        ' has read it. The length rule at 744 therefore sees the cleared value
                        ' and applies the 96-character limit.
                        dtRow.Item("Purpose of Remittance") = ""
                    End If
                ElseIf HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                    ' Case-sensitive Equals with no trim, unlike the Myanmar International tests
                    ' above. Example: "INTERNATIONAL" with no purpose is not reported here.
                    If HelperModule.IsNothingOrEmptyString(dtRow.Item("Purpose of Remittance").ToString) AndAlso dtRow.Item("Payment Type/Sector Selection").ToString.Equals("International") Then
                        AddValidationError("Purpose of Remittance", _PreviewTable.Columns("Purpose of Remittance").Ordinal + 1, String.Format("Record: {0} Field: '{1}' is mandatory when 'Payment Type/Sector Selection' is 'International'.", intRecordNo + 1, "Purpose of Remittance"), intRecordNo + 1, True)
                    End If
                Else
                    ' For countries other than Indonesia and Myanmar, only Vietnam has a purpose
                    ' rule here, and it concerns only the first character.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        If dtRow.Item("Purpose of Remittance").ToString.StartsWith(":") Or dtRow.Item("Purpose of Remittance").ToString.StartsWith("-") Then
                            AddValidationError("Purpose of Remittance", _PreviewTable.Columns("Purpose of Remittance").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intRecordNo + 1, "Purpose of Remittance"), intRecordNo + 1, True)
                        End If
                    End If
                End If

                ' An empty field skips every length rule and the Vietnam position check.
                If dtRow.Item("Information To Remitting Bank").ToString() <> "" Then
                    strCRefer = dtRow.Item("Information To Remitting Bank").ToString
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("INDONESIA") Then
                        ' Indonesia allows 61 characters with a purpose and 96 without.
                        If Not HelperModule.IsNothingOrEmptyString(dtRow.Item("Purpose of Remittance")) And strCRefer.Length > 61 Then
                            AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 61 characters when 'Purpose of Remittance' is given.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                        ElseIf HelperModule.IsNothingOrEmptyString(dtRow.Item("Purpose of Remittance")) And strCRefer.Length > 96 Then
                            AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 96 characters.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                        End If
                    ElseIf HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then
                        ' Myanmar limits the field only when a purpose is given; without one
                        ' there is no length check here.
                        If Not HelperModule.IsNothingOrEmptyString(dtRow.Item("Purpose of Remittance")) And strCRefer.Length > 70 Then
                            AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 70 characters when 'Purpose of Remittance' is given.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                        End If
                    Else
                        ' Values are trimmed before the emptiness test, so an option of only
                        ' spaces counts as empty.
                        Dim bOption1Empty As Boolean = HelperModule.IsNothingOrEmptyString(dtRow.Item("Option 1").ToString.Trim)
                        Dim bOption2Empty As Boolean = HelperModule.IsNothingOrEmptyString(dtRow.Item("Option 2").ToString.Trim)
                        If Not HelperModule.IsNothingOrEmptyString(dtRow.Item("Purpose of Remittance")) Then
                            ' The limit starts at 105 and loses 35 for a purpose and another
                            ' 35 for any option. So: neither 105, options only 70, purpose
                            ' only 70, both 35.
                            If bOption1Empty And bOption2Empty And strCRefer.Length > 70 Then
                                ' Example: purpose given, both options blank and 71 characters
                                ' gives this entry.
                                AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 70 characters when 'Purpose of Remittance' is given.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                            ElseIf (Not bOption1Empty Or Not bOption2Empty) And strCRefer.Length > 35 Then
                                ' Example: purpose given, Option 2 "X" and 36 characters gives
                                ' this entry.
                                AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 35 characters when 'Purpose of Remittance' and 'Option 1' or 'Option 2' are given.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                            End If
                        Else
                            ' Example: no purpose, no options and 106 characters gives this entry.
                            If bOption1Empty And bOption2Empty And strCRefer.Length > 105 Then
                                AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 105 characters.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                            ElseIf (Not bOption1Empty Or Not bOption2Empty) And strCRefer.Length > 70 Then
                                ' Example: no purpose, Option 1 "Y" and 71 characters gives this
                                ' entry.
                                AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot contain more than 70 characters when 'Option 1' or 'Option 2' is given.", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                            End If
                        End If
                        ' Nested in the branch for countries other than Indonesia and Myanmar,
                        ' so it runs only when the field is not empty.
                        If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                            Dim pNewAddress = New StringBuilder(dtRow.Item("Information To Remitting Bank").ToString())
                            For Each i As Integer In ReplaceCharLocs
                                If i < pNewAddress.Length AndAlso (pNewAddress(i) = "-" Or pNewAddress(i) = ":") Then
                                    AddValidationError("Information To Remitting Bank", _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1, String.Format("Record: {0} Field: '{1}' contains hyphen(-)/colon(:) at position 1/36/71", intRecordNo + 1, "Information To Remitting Bank"), intRecordNo + 1, True)
                                End If
                            Next
                        End If
                    End If
                End If

                ' An empty Bank Charges skips both the list check and the Indonesia rule.
                If dtRow.Item("Bank Charges").ToString() <> "" Then
                    Dim IsValidPayMethod As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Bank Charges").DefaultValue) AndAlso TblBankFields("Bank Charges").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Bank Charges").DefaultValue.Split(","c)
                        For Each sExcBankCharges As String In tmpArr
                            If dtRow.Item("Bank Charges").ToString.Equals(sExcBankCharges, StringComparison.InvariantCultureIgnoreCase) Then
                                IsValidPayMethod = True
                                Exit For
                            End If
                        Next

                        If Not IsValidPayMethod Then
                            AddValidationError("Bank Charges", _PreviewTable.Columns("Bank Charges").Ordinal + 1, String.Format("Record: {0} Field: 'Bank Charges' is not a valid 'Bank Charges'.", intRecordNo + 1), intRecordNo + 1, True)
                        End If
                    End If

                    ' And evaluates both sides. The payment type must be non-empty for the Select
                    ' to run.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("INDONESIA") And dtRow.Item("Payment Type/Sector Selection").ToString <> "" Then
                        ' Only the listed types are checked. International and any other type fall
                        ' through, since there is no Case Else.
                        Select Case dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper
                            ' "1" and "2" are accepted as codes alongside Book Transfer and
                            ' Domestic. Charges must read OUR or APPLICANT in any case, in
                            ' addition to the list check at 791.
                            Case "BOOK TRANSFER", "DOMESTIC", "1", "2"
                                ' Example: "our" and "Applicant" pass after ToUpper, while "BEN"
                                ' with payment type "2" gets this entry.
                                If Not dtRow.Item("Bank Charges").ToString.ToUpper.Equals("OUR") AndAlso Not dtRow.Item("Bank Charges").ToString.ToUpper.Equals("APPLICANT") Then
                                    AddValidationError("Bank Charges", _PreviewTable.Columns("Bank Charges").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be 'OUR' or 'Applicant' when 'Payment Type/Sector Selection' is 'Book Transfer' or 'Domestic'.", intRecordNo + 1, "Bank Charges"), intRecordNo + 1, True)
                                End If
                        End Select
                    End If
                End If

                ' Runs on empty values too; an empty value never matches.
                If rePattern.IsMatch(dtRow.Item("Charges Account Number").ToString()) = True Then
                    ' Example: "1234-5678" contains a hyphen and gets this entry. The length and
                    ' currency tests below still run.
                    AddValidationError("Charges Account Number", _PreviewTable.Columns("Charges Account Number").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", intRecordNo + 1, "Charges Account Number"), intRecordNo + 1, True)
                End If

                ' A value of only spaces is reported by the character test above. It skips the
                ' length and currency rules here, because this test uses the trimmed value.
                If dtRow.Item("Charges Account Number").ToString.Trim <> String.Empty Then

                    If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then

                        ' Myanmar charges accounts must be exactly 7 characters.
                        If dtRow.Item("Charges Account Number").ToString.Length <> 7 Then
                            ' Example: a Myanmar charges account "12345678" has eight characters
                            ' and gets this entry.
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Charges Account Number"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Charges Account Number").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Charges Account Number' is not a valid 'Charges Account Number'.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                            isCurSettleAcValidOk = False
                        End If

                    Else

                        ' Example: "1234567" is too short outside Myanmar and gets this entry
                        ' without any currency test.
                        If dtRow.Item("Charges Account Number").ToString.Length < 8 Then
                            Dim error1 As New FileFormatError
                            error1.ColumnName = "Charges Account Number"
                            error1.ColumnOrdinalNo = _PreviewTable.Columns("Charges Account Number").Ordinal + 1
                            error1.Description = String.Format("Record: {0} Field: 'Charges Account Number' is not a valid 'Charges Account Number'. Data length is too short to verify the Currency Code.", intRecordNo + 1)
                            error1.RecordNo = intRecordNo + 1
                            _ValidationErrors.Add(error1)
                            _ErrorAtMandatoryField = True
                            isCurSettleAcValidOk = False

                        Else
                            ' As with settlement accounts, the currency may be the last three
                            ' characters or characters 5-7, and an 8-character account is
                            ' never checked. AndAlso tests the length first.
                            If dtRow.Item("Charges Account Number").ToString.Length > 8 AndAlso IsValidSettlementAC(dtRow.Item("Charges Account Number").ToString().Substring(dtRow.Item("Charges Account Number").ToString.Length - 3, 3)) = False AndAlso IsValidSettlementAC(dtRow.Item("Charges Account Number").ToString().Substring(4, 3)) = False Then
                                ' Example: "12345678XYZ" is reported when IsValidSettlementAC
                                ' rejects both "XYZ" and "567".
                                Dim error1 As New FileFormatError
                                error1.ColumnName = "Charges Account Number"
                                error1.ColumnOrdinalNo = _PreviewTable.Columns("Charges Account Number").Ordinal + 1
                                error1.Description = String.Format("Record: {0} Field: 'Charges Account Number' is not a valid 'Charges Account Number'. Currency Code in 'Charges Account Number' is invalid.", intRecordNo + 1)
                                error1.RecordNo = intRecordNo + 1
                                _ValidationErrors.Add(error1)
                                _ErrorAtMandatoryField = True
                                isCurSettleAcValidOk = False
                            End If
                        End If
                    End If
                End If

                ' Matches "BEN" and "Beneficiary" in any case. An account number made only of
                ' spaces counts as given here.
                If (dtRow.Item("Bank Charges").ToString.Equals("BEN", StringComparison.CurrentCultureIgnoreCase) Or dtRow.Item("Bank Charges").ToString.Equals("Beneficiary", StringComparison.CurrentCultureIgnoreCase)) And dtRow.Item("Charges Account Number").ToString <> "" Then
                    ' Example: Bank Charges "ben" with a Charges Account Number of "1234USD8" gets
                    ' this entry.
                    Dim error1 As New FileFormatError
                    error1.ColumnName = "Charges Account Number"
                    error1.ColumnOrdinalNo = _PreviewTable.Columns("Charges Account Number").Ordinal + 1
                    error1.Description = String.Format("Record: {0}, Field: 'Charges Account Number' should be blank if 'Bank Charges' is 'BEN'.", intRecordNo + 1)
                    error1.RecordNo = intRecordNo + 1
                    _ValidationErrors.Add(error1)
                    _ErrorAtMandatoryField = True
                End If

                ' The inner test repeats the empty check, so only a non-empty value other than "1"
                ' is reported. Example: "0" or "Y".
                If dtRow.Item("IBAN Flag").ToString <> "" Then
                    ' Not trimmed: only "" and "1" pass, so " 1" is rejected here although
                    ' 556, 589 and 649 trim the flag.
                    If dtRow.Item("IBAN Flag").ToString <> "" And dtRow.Item("IBAN Flag").ToString <> "1" Then
                        ' The placeholder {1} appears twice in the format, and the single argument
                        ' "IBAN Flag" fills both.
                        AddValidationError("IBAN Flag", _PreviewTable.Columns("IBAN Flag").Ordinal + 1, String.Format("Record: {0} Field: '{1}' is not a valid '{1}'.", intRecordNo + 1, "IBAN Flag"), intRecordNo + 1, True)
                    End If
                End If

                'Option 1
                If dtRow.Item("Option 1").ToString() <> "" Then

                    ' For India, Option 1 also acts as the RTGS flag further down. This list check
                    ' runs first, for every country.
                    Dim IsValidOption1 As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Option 1").DefaultValue) AndAlso TblBankFields("Option 1").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Option 1").DefaultValue.Split(","c)
                        For Each sAllowCurr As String In tmpArr
                            If dtRow.Item("Option 1").ToString.Equals(sAllowCurr, StringComparison.InvariantCultureIgnoreCase) Then
                                IsValidOption1 = True
                                Exit For
                            End If
                        Next

                        If Not IsValidOption1 Then
                            AddValidationError("Option 1", _PreviewTable.Columns("Option 1").Ordinal + 1, String.Format("Record: {0} Field: 'Option 1' is not a valid 'Option 1'.", intRecordNo + 1), intRecordNo + 1, True)


                        End If
                    End If


                End If

                'Option 2
                If dtRow.Item("Option 2").ToString() <> "" Then

                    Dim IsValidOption2 As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Option 2").DefaultValue) AndAlso TblBankFields("Option 2").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Option 2").DefaultValue.Split(","c)
                        For Each sAllowCurr As String In tmpArr
                            If dtRow.Item("Option 2").ToString.Equals(sAllowCurr, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsValidOption2 = True
                                Exit For
                            End If
                        Next

                        If Not IsValidOption2 Then
                            AddValidationError("Option 2", _PreviewTable.Columns("Option 2").Ordinal + 1, String.Format("Record: {0} Field: 'Option 2' is not a valid 'Option 2'.", intRecordNo + 1), intRecordNo + 1, True)

                        End If

                    End If

                End If

                'Option 3
                If dtRow.Item("Option 3").ToString() <> "" Then

                    Dim IsValidOption3 As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Option 3").DefaultValue) AndAlso TblBankFields("Option 3").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Option 3").DefaultValue.Split(","c)
                        For Each sAllowCurr As String In tmpArr
                            If dtRow.Item("Option 3").ToString.Equals(sAllowCurr, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsValidOption3 = True
                                Exit For
                            End If
                        Next

                        If Not IsValidOption3 Then
                            AddValidationError("Option 3", _PreviewTable.Columns("Option 3").Ordinal + 1, String.Format("Record: {0} Field: 'Option 3' is not a valid 'Option 3'.", intRecordNo + 1), intRecordNo + 1, True)

                        End If

                    End If

                End If

                'Option 4
                If dtRow.Item("Option 4").ToString() <> "" Then

                    ' Options 5 to 10 have no list check of their own in this method.
                    Dim IsValidOption4 As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Option 4").DefaultValue) AndAlso TblBankFields("Option 4").DefaultValue.Length > 0 Then
                        Dim tmpArr() As String = TblBankFields("Option 4").DefaultValue.Split(","c)
                        For Each sAllowCurr As String In tmpArr
                            If dtRow.Item("Option 4").ToString.Equals(sAllowCurr, StringComparison.InvariantCultureIgnoreCase) = True Then
                                IsValidOption4 = True
                                Exit For
                            End If
                        Next

                        If Not IsValidOption4 Then
                            AddValidationError("Option 4", _PreviewTable.Columns("Option 4").Ordinal + 1, String.Format("Record: {0} Field: 'Option 4' is not a valid 'Option 4'.", intRecordNo + 1), intRecordNo + 1, True)
                        End If

                    End If

                End If

                'Option 9
                If dtRow.Item("Option 9") <> "" Then
                    If ((dtRow.Item("Option 9").ToString().Split(";")).Length > 2) Or ((dtRow.Item("Option 9").ToString().Split(",")).Length > 2) Then
                        AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include more than two email addresses.", intRecordNo + 1, "Option 9"), intRecordNo + 1, True)
                    End If

                    ' Both ';' and ',' split the list for checking, and each address is matched
                    ' on its own. The loop stops at the first bad entry, giving at most one
                    ' error per row. An empty part, such as after a trailing ';', fails the
                    ' pattern.
                    If ((dtRow.Item("Option 9").ToString().Split(";")).Length > 1) Or ((dtRow.Item("Option 9").ToString().Split(",")).Length > 1) Then
                        aryEmail = dtRow.Item("Option 9").ToString().Split(New Char() {";"c, ","c})
                        For i As Integer = 0 To aryEmail.Length - 1
                            If (HelperModule.GCMSPLUSCOUNTRY = "MYANMAR") Then
                                'Validate for multiple email with validation
                                If (reEmailAddress.IsMatch(aryEmail(i)) = True AndAlso aryEmail(i).IndexOf("@@") <= 0) Then

                                Else
                                    ' The message comes from resource "E09030022" with the word
                                    ' "Record", the one-based row number and the field name.
                                    AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intRecordNo + 1, "Option 9"), intRecordNo + 1, True)
                                    Exit For
                                End If
                            Else
                                ' IndexOf("@@") <= 0 ignores "@@" at the very start; only a
                                ' later "@@" is rejected.
                                If ((re.IsMatch(aryEmail(i)) = True) AndAlso (aryEmail(i).IndexOf("@@") <= 0)) Then

                                Else
                                    AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intRecordNo + 1, "Option 9"), intRecordNo + 1, True)
                                    Exit For
                                End If
                            End If

                        Next
                    Else
                        ' A single address is matched with the loose pattern in every country,
                        ' including Myanmar. It is rejected when "@@" appears after the first
                        ' character.
                        If ((re.IsMatch(dtRow.Item("Option 9").ToString()) = False) OrElse (dtRow.Item("Option 9").ToString().IndexOf("@@") > 0)) Then
                            AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intRecordNo + 1, "Option 9"), intRecordNo + 1, True)
                        End If
                    End If


                End If

                ' The raw item is compared with "" and handed to IsValidCountry as it is, without
                ' ToString.
                If dtRow.Item("Bene Bank Country") <> "" Then
                    If HelperModule.IsValidCountry(dtRow.Item("Bene Bank Country")) = False Then
                        AddValidationError("Bene Bank Country", _PreviewTable.Columns("Bene Bank Country").Ordinal + 1, String.Format("Record: {0} Field: 'Bene Bank Country' and Country in 'Bene Bank/Branch/Address' is not valid.", intRecordNo + 1), intRecordNo + 1, True)

                    End If
                End If

                ' Same country test for 'Bene Country'. The message refers to the mapped 'Bene
                ' Name/Address'.
                If dtRow.Item("Bene Country") <> "" Then
                    If HelperModule.IsValidCountry(dtRow.Item("Bene Country")) = False Then
                        AddValidationError("Bene Country", _PreviewTable.Columns("Bene Country").Ordinal + 1, String.Format("Record: {0} Field: 'Bene Country' and Country in 'Bene Name/Address' is not valid.", intRecordNo + 1), intRecordNo + 1, True)

                    End If
                End If

                ' India-only rules: SWIFT length, the payment-type rewrite, the RTGS flag and
                ' non-printable characters.
                If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then


                    ' India only: the trimmed SWIFT code must be 8 or 11 characters.
                    If dtRow.Item("Bene SWIFT BIC").Trim <> "" Then
                        ' Example: "ABCDEFGHI" has nine characters and gets this entry.
                        ' Surrounding spaces are ignored by the trims.
                        If dtRow.Item("Bene SWIFT BIC").Trim.Length <> 11 AndAlso dtRow.Item("Bene SWIFT BIC").Trim.Length <> 8 Then
                            AddValidationError("Bene SWIFT BIC", _PreviewTable.Columns("Bene SWIFT BIC").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", intRecordNo + 1, "Bene SWIFT BIC", "8 or 11"), intRecordNo + 1, True)

                        End If

                    End If

                    ' Holds Option 1 untrimmed, so only exactly "1" enables the RTGS rule.
                    Dim rtgsFlag As String

                    ' Rewrites the code "2" as "DOMESTIC" in the row. Earlier checks in this
                    ' pass, such as the list check at 163 and the IFSC test at 476, have
                    ' already seen "2". Only 1028 and later checks see the new value.
                    If dtRow.Item("Payment Type/Sector Selection").ToString.Trim = "2" Then
                        dtRow.Item("Payment Type/Sector Selection") = "DOMESTIC"
                    End If

                    ' A negative value means the threshold has not been loaded yet. It is read
                    ' once from the bank sample value of 'Remittance Amount', then kept across
                    ' rows and later runs.
                    If HelperModule.GCMSPLUS_IN_AMT < 0 Then
                        HelperModule.GCMSPLUS_IN_AMT = Convert.ToDouble(TblBankFields("Remittance Amount").BankSampleValue.ToString)
                    End If

                    rtgsFlag = dtRow.Item("Option 1").ToString
                    ' Example with threshold T: Option 1 "1", an amount below T and type
                    ' "DOMESTIC" give an entry. An amount of at least T with type "International"
                    ' also gives one. An amount of at least T with type "2", already rewritten,
                    ' gives none. A non-numeric amount leaves the type to decide. This entry does
                    ' not set _ErrorAtMandatoryField.
                    If rtgsFlag = "1" AndAlso ((IsNumeric(dtRow.Item("Remittance Amount").ToString) AndAlso Convert.ToDouble(dtRow.Item("Remittance Amount").ToString) < HelperModule.GCMSPLUS_IN_AMT) Or _
                        dtRow.Item("Payment Type/Sector Selection").ToString.ToUpper <> "DOMESTIC") Then
                        Dim error1 As New FileFormatError
                        error1.ColumnName = "Option 1"
                        error1.ColumnOrdinalNo = _PreviewTable.Columns("Option 1").Ordinal + 1
                        error1.Description = String.Format("Record: {0} Field: 'Option 1' (RTGS Flag) should not be '1' when 'Remittance Amount' is less than INR 200,000 OR 'Payment Type/Sector Selection is NOT 'Domestic'.", intRecordNo + 1)
                        error1.RecordNo = intRecordNo + 1
                        _ValidationErrors.Add(error1)
                    End If

                    ' Every key of TblBankFields must also be a column of _PreviewTable.
                    ' Otherwise dtRow.Item(j) throws and the whole run stops.
                    For Each j As String In TblBankFields.Keys
                        ' Keys are upper-cased before matching, so the case of the keys in
                        ' TblBankFields does not matter here.
                        Select Case j.ToUpper
                            ' Fields in this list have non-printable characters replaced in
                            ' the row instead of being reported. All other fields get an
                            ' error.
                            Case "CUSTOMER REFERENCE", _
                                  "INTERMEDIARY BANK/BRANCH/ADDRESS", "INTERMEDIARY BANK MASTER CODE", "BENEFICIARY BANK/BRANCH/ADDRESS", _
                                  "BENEFICIARY BANK MASTER CODE", "BENEFICIARY NAME/ADDRESS", "MESSAGE TO BENEFICIARY", "PURPOSE OF REMITTANCE", _
                                  "INFORMATION TO REMITTING BANK", "IBAN FLAG", "OPTION 1", "OPTION 2", _
                                  "OPTION 3", "OPTION 4", "OPTION 5", "OPTION 6", "OPTION 7", _
                                  "OPTION 8", "OPTION 9", "OPTION 10", "CONSOLIDATE FIELD", "HOLIDAYS URL", _
                                   "IFSC CODE URL", "TEMP1", "TEMP2", "LOCAL CURRENCY", "LOCAL COUNTRY", _
                                   "BENE BANK NAME", "BENE BANK ADDRESS", "BENE BANK COUNTRY", _
                                   "INTERMEDIARY BANK NAME", "INTERMEDIARY BANK ADDRESS", "INTERMEDIARY BANK COUNTRY", _
                                   "BENE NAME", "BENE ADDRESS", "BENE COUNTRY", "BENE SWIFT BIC", "INTM SWIFT BIC"
                                ' The test uses the trimmed value, but the replacement is
                                ' applied to the untrimmed one.
                                If HelperModule.ContainsNonPrintableChar(dtRow.Item(j).ToString().Trim()) Then
                                    ' The replaced text is written back to the row. The character
                                    ' loop below then sees the new value for this field.
                                    dtRow.Item(j) = HelperModule.ReplacePrintableChar(dtRow.Item(j).ToString())

                                End If
                            Case Else
                                ' Fields outside the list, such as 'Settlement Account No' or
                                ' 'Remittance Amount', get an error entry and keep their
                                ' characters.
                                If HelperModule.ContainsNonPrintableChar(dtRow.Item(j).ToString().Trim()) Then
                                    Dim error1 As New FileFormatError
                                    error1.ColumnName = j
                                    error1.ColumnOrdinalNo = _PreviewTable.Columns(j).Ordinal + 1
                                    error1.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", intRecordNo + 1, j)
                                    error1.RecordNo = intRecordNo + 1
                                    _ValidationErrors.Add(error1)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select
                    Next
                End If

                ' Allowed characters are ASCII letters and digits, / ? ( ) , . ' + : - and
                ' whitespace. IsMatch means at least one other character is present.
                Dim rePaymentTypeChar As Regex = New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)

                ' A second pass over every bank field, run for every country, that checks the
                ' characters allowed by rePaymentTypeChar.
                For Each j As String In TblBankFields.Keys
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR") Then

                        ' In Myanmar, every key except the listed ones falls to the Case Else.
                        Select Case j.ToUpper
                            ' Myanmar skips these fields entirely.
                            Case "OPTION 1", "OPTION 2", "OPTION 3", "OPTION 4", "OPTION 5", "OPTION 6", "OPTION 7", "OPTION 8", "OPTION 9", "OPTION 10", "TEMP1", "TEMP2", "LOCAL COUNTRY", "LOCAL CURRENCY", "CONSOLIDATE FIELD"

                            Case Else

                                ' In Myanmar these five fields always get an error for a bad
                                ' character, even when isAccept is set.
                                If (j.ToUpper.Equals("SETTLEMENT ACCOUNT NO")) OrElse (j.ToUpper.Equals("BENEFICIARY ACCOUNT NO")) OrElse (j.ToUpper.Equals("CHARGES ACCOUNT NUMBER")) OrElse (j.ToUpper.Equals("VALUE DATE")) OrElse (j.ToUpper.Equals("REMITTANCE AMOUNT")) Then
                                    ' Only non-blank values are tested. Example: Remittance Amount
                                    ' "1,000.50" passes, since comma and dot are allowed, while
                                    ' "1_000" fails on "_".
                                    If dtRow.Item(j).ToString.Trim.Length > 0 Then
                                        If (rePaymentTypeChar.IsMatch(dtRow.Item(j).ToString) = True) Then
                                            Dim error1 As New FileFormatError
                                            error1.ColumnName = j
                                            error1.ColumnOrdinalNo = _PreviewTable.Columns(j).Ordinal + 1
                                            error1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intRecordNo + 1, j)
                                            error1.RecordNo = intRecordNo + 1
                                            _ValidationErrors.Add(error1)
                                            _ErrorAtMandatoryField = True
                                        End If
                                    End If
                                Else
                                    ' Example: "ACME & Co" becomes "ACME   Co", with the '&'
                                    ' turned into one space between the two existing spaces.
                                    If isAccept Then
                                        ' With isAccept set, each disallowed character in the
                                        ' remaining fields is replaced by a space in the row
                                        ' instead of being reported.
                                        dtRow.Item(j) = rePaymentTypeChar.Replace(CStr(dtRow.Item(j)), " ")
                                    Else
                                        If dtRow.Item(j).ToString.Trim.Length > 0 Then
                                            If (rePaymentTypeChar.IsMatch(dtRow.Item(j).ToString) = True) Then
                                                Dim error1 As New FileFormatError
                                                error1.ColumnName = j
                                                error1.ColumnOrdinalNo = _PreviewTable.Columns(j).Ordinal + 1
                                                ' "(Warning)" is only text. The entry still goes
                                                ' into _ValidationErrors and sets
                                                ' _ErrorAtMandatoryField, like an error.
                                                error1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character. (Warning)", intRecordNo + 1, j)
                                                error1.RecordNo = intRecordNo + 1
                                                _ValidationErrors.Add(error1)
                                                _ErrorAtMandatoryField = True
                                            End If
                                        End If

                                    End If

                                End If
                        End Select
                    Else
                        ' Outside Myanmar the listed fields are skipped, and every other field is
                        ' tested as it stands. Nothing is replaced here even when isAccept is set.
                        Select Case j.ToUpper

                            ' Outside Myanmar these fields are not checked for characters,
                            ' while Options 1 to 8 are.
                            Case "TEMP1", "TEMP2", "LOCAL COUNTRY", "LOCAL CURRENCY", "CONSOLIDATE FIELD", "OPTION 9", _
                                "OPTION 10", "BENE BANK NAME", "BENE BANK ADDRESS", "BENE BANK COUNTRY", _
                                      "INTERMEDIARY BANK NAME", "INTERMEDIARY BANK ADDRESS", "INTERMEDIARY BANK COUNTRY", _
                                      "BENE NAME", "BENE ADDRESS", "BENE COUNTRY", "BENE SWIFT BIC", "INTM SWIFT BIC"

                            Case Else
                                If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                    If j.ToUpper = "OPTION 10" Then
                                        Continue For
                                    End If
                                End If
                                ' Example: Customer Reference "INV#12" is reported because '#' is
                                ' not an allowed character.
                                If Not dtRow.Item(j).ToString.Trim.Length = 0 Then
                                    If (rePaymentTypeChar.IsMatch(dtRow.Item(j).ToString) = True) Then
                                        Dim error1 As New FileFormatError
                                        error1.ColumnName = j
                                        error1.ColumnOrdinalNo = _PreviewTable.Columns(j).Ordinal + 1
                                        error1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character (Warning).", intRecordNo + 1, j)
                                        error1.RecordNo = intRecordNo + 1
                                        _ValidationErrors.Add(error1)
                                        _ErrorAtMandatoryField = True
                                    End If
                                End If

                        End Select
                    End If
                Next

                intRecordNo += 1
            Next
        Catch ex As OverflowException
            ' This Catch must stay ahead of the general one, since OverflowException derives from
            ' Exception and would otherwise be taken by the general clause. An OverflowException
            ' raised anywhere in the row loop gets this prefix.
            Throw New Exception("Error on IBAN Validation : " & ex.Message.ToString)
        Catch ex As Exception
            ' Only the message text is kept; the caught exception is not attached as an inner
            ' exception. Rows after the failing one are not validated, and entries already
            ' added stay in _ValidationErrors.
            Throw New Exception("Error on validation : " & ex.Message.ToString)
        End Try

    End Sub


End Class
