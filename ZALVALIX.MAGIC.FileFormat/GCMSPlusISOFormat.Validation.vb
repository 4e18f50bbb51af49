' Validates every row of the preview table for this ISO payment layout and normalises some cells
' in place. The rules depend on the configured country and on each row's Payment Type. The single
' Validate override walks _PreviewTable.Rows in order and reads each rule's allowed values and
' date format from TblBankFields. It passes the beneficiary and beneficiary bank values to
' BeneficiaryNameAddress and BeneficiaryBankNameAddress, and turns the tag words in their returned
' text into messages. Errors are recorded either through AddValidationError or by building a
' FileFormatError, adding it to _ValidationErrors and setting _ErrorAtMandatoryField. The field
' checks for a row run before that row's character replacement pass, so they see the text as
' loaded, and a notice box is shown once after all rows if any replacement was made.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common

Partial Public Class GCMSPlusISOFormat
    Inherits BaseFileFormat

#Region "Filler Method / Function"
#Region "Overridden Method / Function"

    ''' <summary>
    ''' Checks each preview row and never stops at the first bad row, so one row can collect many
    ''' errors. Record numbers in messages are 1-based, so the first row is Record 1. Column numbers
    ''' are the DataTable ordinal plus one. Every cell read goes through ToString, so a DBNull cell
    ''' reads as an empty string and counts as blank. Every column name used below must exist in
    ''' _PreviewTable; a missing one raises an exception, which the Catch blocks rethrow with a
    ''' prefixed message.
    ''' </summary>
    Protected Overrides Sub Validate()
        Try
            Dim mailPattern As New Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.Compiled)
            Dim objRegWellformedAddress As New Regex("^([A-Za-z0-9_.\-!#$%&'*+/=?^`{|}~]{1}([0-9A-Za-z_.\-!#$%&'*+/=?^`{|}~]*))(@)([0-9A-Za-z_.\-!#$%&'*+/=?^`{|}~]+)[.]([A-Za-z]+)$", RegexOptions.Compiled)
            Dim strEmailArray() As String
            ' Matches any single character outside 0-9, A-Z and a-z, so IsMatch returning True
            ' means the value holds at least one non-alphanumeric character. For example '12-345'
            ' matches on the hyphen.
            Dim objRegAlphaNumericOnly As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
            ' Zero-based index of the row being checked. It rises by one only at the end of each
            ' row's iteration, and every message adds one to it to give a 1-based record number.
            Dim intMappedRowNum As Integer = 0
            Dim strForwardContractNo As String
            ' Declared outside the row loop, so a branch code taken from one row stays in place
            ' for later rows until another assignment replaces it. Its starting value is an empty
            ' string.
            Dim stTemporaryValue As String = ""
            ' Both flags are set back to True at the start of each row. The currency and
            ' settlement account checks clear them, and the exchange method rules further down
            ' read them to decide whether both values failed.
            Dim blnForwardContractIsValid, blnSettlementAccntNoIsValid As Boolean
            ' Becomes True the first time any row has characters replaced and never goes back to
            ' False. It is read only after the loop, to decide whether to show the replacement
            ' notice.
            Dim blnReplaceChar As Boolean = False

            ' The ten country flags below are derived from this one string. Some later checks
            ' compare HelperModule.GCMSPLUSISOCOUNTRY directly instead, each with its own case
            ' rule, so the flags and those direct tests can disagree on a differently cased value.
            Dim strCountry As String = GCMSPLUSISOCOUNTRY.ToString
            Dim blnIsVietnam, blnIsPhilippines, blnIsSingapore, blnIsMyanmar, blnIsMalaysia, blnIsNewZealand, blnIsThailand As Boolean
            Dim blnIsAustralia As Boolean
            Dim blnIsIndia As Boolean
            Dim blnIsIndonesia As Boolean

            ' Each flag starts False and at most one branch below sets it. An unrecognised country
            ' leaves all of them False, which turns off every country-specific rule keyed on these
            ' flags.
            blnIsVietnam = False
            blnIsPhilippines = False
            blnIsSingapore = False
            blnIsMyanmar = False
            blnIsMalaysia = False
            blnIsNewZealand = False
            blnIsThailand = False
            blnIsAustralia = False
            blnIsIndia = False
            blnIsIndonesia = False

            ' Each test uses String.Equals with no comparison argument, which is an ordinal,
            ' case-sensitive match on the untrimmed value. So 'Vietnam' or 'VIETNAM ' sets
            ' nothing.
            If strCountry.Equals("VIETNAM") Then
                blnIsVietnam = True
            End If
            If strCountry.Equals("PHILIPPINES") Then
                blnIsPhilippines = True
            End If
            If strCountry.Equals("SINGAPORE") Then
                blnIsSingapore = True
            End If
            If strCountry.Equals("MYANMAR") Then
                blnIsMyanmar = True
            End If
            If strCountry.Equals("MALAYSIA") Then
                blnIsMalaysia = True
            End If
            If strCountry.Equals("NEW ZEALAND") Then
                blnIsNewZealand = True
            End If
            If strCountry.Equals("THAILAND") Then
                blnIsThailand = True
            End If
            If strCountry.Equals("AUSTRALIA") Then
                blnIsAustralia = True
            End If

            ' Only an exact 'INDIA' sets the India flag here. The Value Date rules further down
            ' instead accept 'INDIA' or 'REPUBLIC OF INDIA' by comparing the country string
            ' directly.
            If strCountry.Equals("INDIA") Then
                blnIsIndia = True
            End If
            ''' Just for check
            If strCountry.Equals("INDONESIA") Then
                ' For INDONESIA the India flag is set and blnIsIndonesia keeps its False value.
                ' Indonesian files therefore follow every branch below that tests blnIsIndia, but
                ' not the direct 'INDIA' string tests on Value Date or Option 10.
                blnIsIndia = True
            End If

            ' One pass per preview row, in table order. Every check below reads, and some write,
            ' the current row's cells.
            For Each row As DataRow In _PreviewTable.Rows
                ' Reset here so that a failure on an earlier row cannot mark the currency or
                ' settlement account of this row as invalid.
                blnForwardContractIsValid = True
                blnSettlementAccntNoIsValid = True
                ' Trimmed once here and passed on to the beneficiary helpers. The later comparison
                ' against the bank's default list trims its own copy.
                Dim strPaymentType As String = row.Item("Payment Type").ToString.Trim()
                Dim blnBookTransfer, blnLocalInternational, blnInternational As Boolean
                ' Declared inside the loop and set back to False for each row, so at most one of
                ' the three can become True for a given Payment Type.
                blnBookTransfer = False
                blnLocalInternational = False
                blnInternational = False
                ' The flags are set from the upper-cased value: DOMESTIC sets blnBookTransfer,
                ' BOOK TRANSFER sets blnLocalInternational and INTERNATIONAL sets
                ' blnInternational. Every later rule whose message mentions Domestic or Book
                ' Transfer follows this mapping. A row with any other Payment Type leaves all
                ' three False.
                If strPaymentType.ToString.ToUpper = "DOMESTIC" Then
                    blnBookTransfer = True
                End If
                If strPaymentType.ToString.ToUpper = "BOOK TRANSFER" Then
                    blnLocalInternational = True
                End If
                If strPaymentType.ToString.ToUpper = "INTERNATIONAL" Then
                    blnInternational = True
                End If

                If row.Item("Payment Type").ToString.ToUpper <> "DOMESTIC" Then
                    If row.Item("Payment Type").ToString.ToUpper <> "BOOK TRANSFER" Then
                    End If
                End If

                'Settlement Account No Checking
                If row.Item("Settlement Account No. Other Identification").ToString() <> "" Then ' Settlement Account no
                    ' Runs only when the settlement account is non-empty. A value like '1234-567'
                    ' is flagged here and still goes through the length rules below, so it can get
                    ' two errors.
                    If objRegAlphaNumericOnly.IsMatch(row.Item("Settlement Account No. Other Identification").ToString()) Then
                        AddValidationError("Settlement Account No. Other Identification", _PreviewTable.Columns("Settlement Account No. Other Identification").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", intMappedRowNum + 1, "Settlement Account No. Other Identification"), intMappedRowNum + 1, True)
                    End If

                    ' Myanmar is matched here ignoring case, unlike the country flags above. A
                    ' Myanmar settlement account must be exactly 7 characters: '1234567' passes
                    ' and '12345678' fails. This branch leaves blnSettlementAccntNoIsValid as True
                    ' even when the length is wrong.
                    If HelperModule.GCMSPLUSISOCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then
                        If row.Item("Settlement Account No. Other Identification").ToString().Length <> 7 Then
                            Dim objError As New FileFormatError()
                            objError.ColumnName = "Settlement Account No. Other Identification"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No. Other Identification").Ordinal + 1
                            objError.Description = String.Format("Record: {0} Field: 'Settlement Account No. Other Identification' must be exactly 7-characters.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                        End If
                    Else
                        ' Outside Myanmar the value must be at least 8 characters. A shorter value
                        ' also clears blnSettlementAccntNoIsValid, which the exchange method
                        ' checks later use to decide whether both currency sources are invalid.
                        If row.Item("Settlement Account No. Other Identification").ToString().Length < 8 Then
                            Dim objError As New FileFormatError()
                            objError.ColumnName = "Settlement Account No. Other Identification"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No. Other Identification").Ordinal + 1
                            objError.Description = String.Format("Record: {0} Field: 'Settlement Account No. Other Identification' is not a valid 'Settlement Account No. Other Identification'. Data length is too short.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                            blnSettlementAccntNoIsValid = False
                        End If
                    End If
                End If

                'Value Date Checking - format
                Dim strTempValueDate As DateTime
                ' IsDateDataType parses the Value Date using the date format configured for that
                ' bank field, and returns the parsed value through strTempValueDate. The range,
                ' weekday and holiday rules run only when parsing succeeded.
                If HelperModule.IsDateDataType(row.Item("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, strTempValueDate, True) = True Then
                    'Value Date Checking - must be after and before today and 20 calendar day
                    'Value Date Checking - should not be sunday
                    If HelperModule.GCMSPLUSISOCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then

                        ' The India window is inclusive at both ends. Counting today as day 0,
                        ' days 0 through 20 pass, while day 21 or any day before today fails.
                        If (strTempValueDate < Date.Today) Or (strTempValueDate > Date.Today.AddDays(20)) Then
                            Dim objError As New FileFormatError
                            objError.ColumnName = "Value Date"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                            objError.Description = String.Format("Record: {0} Field: 'Value Date' must be greater than or equal to today's date and within 20 calendar days from Current Date.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                        End If

                        ' India rejects Sunday only; Saturday is allowed. Weekday with its default
                        ' first day returns vbSunday for a Sunday.
                        If Weekday(strTempValueDate) = vbSunday Then
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must not be Sunday.", "Record", intMappedRowNum + 1, "Value Date"), intMappedRowNum + 1, True)
                        End If
                        ' BKHDAYSelection = 2
                        If row.Item("Settlement Account No. Other Identification").ToString().Length < 9 Then
                            ' The holiday lookup runs only when BKHDAYSelection is 2. When the
                            ' settlement account is shorter than 9 characters, including when it
                            ' is empty, the branch code must come from the 'Holidays URL' column.
                            If HelperModule.BKHDAYSelection = 2 Then
                                ' A 3-character 'Holidays URL' value becomes the branch code. Any
                                ' other length adds an error and leaves stTemporaryValue
                                ' unchanged, so it may still hold a code from an earlier row or
                                ' the initial empty string.
                                If row.Item("Holidays URL").ToString().Length = 3 Then
                                    stTemporaryValue = row.Item("Holidays URL").ToString()
                                Else
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' Branch code in 'Holiday URL' is not valid. Please enter 3 digit 'Branch Code'", "Record", intMappedRowNum + 1, "Value Date"), intMappedRowNum + 1, True)
                                End If
                                ' IsBankHoliday is asked about the parsed date and the current
                                ' branch code. A True result adds a holiday error on the Value
                                ' Date column.
                                If HelperModule.IsBankHoliday(strTempValueDate, stTemporaryValue) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Record", intMappedRowNum + 1, "Value Date"), intMappedRowNum + 1, True)
                                End If
                            End If
                        Else
                            If HelperModule.BKHDAYSelection = 2 Then
                                ' For settlement accounts of 9 or more characters, the first three
                                ' characters are the branch code; '123456789' gives '123'. Only
                                ' values of 9 or more characters reach this branch, so the length
                                ' test here is met.
                                If row.Item("Settlement Account No. Other Identification").ToString().Length > 3 Then
                                    stTemporaryValue = row.Item("Settlement Account No. Other Identification").ToString().Substring(0, 3)
                                End If

                                If HelperModule.IsBankHoliday(strTempValueDate, stTemporaryValue) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Record", intMappedRowNum + 1, "Value Date"), intMappedRowNum + 1, True)
                                End If
                            End If
                        End If

                    Else

                        ' Outside India the upper bound is exclusive. Counting today as day 0,
                        ' days 0 through 19 pass and day 20 fails, which is one day shorter than
                        ' the India window.
                        If (strTempValueDate < Date.Today) Or (strTempValueDate >= Date.Today.AddDays(20)) Then
                            Dim objError As New FileFormatError
                            objError.ColumnName = "Value Date"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                            objError.Description = String.Format("Record: {0} Field: 'Value Date' must be greater than or equal to today's date and within 20 calendar days from Current Date.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                        End If

                        ' Outside India both Saturday and Sunday are rejected.
                        If Weekday(strTempValueDate) = vbSunday OrElse Weekday(strTempValueDate) = vbSaturday Then
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must not be Saturday or Sunday.", "Record", intMappedRowNum + 1, "Value Date"), intMappedRowNum + 1, True)
                        End If
                    End If
                Else
                    ' A Value Date that cannot be parsed with the configured format, including a
                    ' blank one, gets this error. It then skips all range, weekday and holiday
                    ' checks for the row.
                    Dim objError As New FileFormatError
                    objError.ColumnName = "Value Date"
                    objError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                    objError.Description = String.Format("Record: {0} Field: 'Value Date' should be a valid date.", intMappedRowNum + 1)
                    objError.RecordNo = intMappedRowNum + 1
                    _ValidationErrors.Add(objError)
                    _ErrorAtMandatoryField = True
                End If

                '(Category Purpose Code)
                If row.Item("Payment Type").ToString() <> "" Then ' Txn Type
                    ' The allowed values come from the comma-separated DefaultValue of the Payment
                    ' Type bank field. When that list is missing or empty the check is skipped and
                    ' any value passes.
                    Dim blnValidDefaultField As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Payment Type").DefaultValue) AndAlso TblBankFields("Payment Type").DefaultValue.Length > 0 Then
                        ' The list is split on commas without trimming the pieces. A list written
                        ' as 'DOMESTIC, INTERNATIONAL' therefore holds ' INTERNATIONAL' with a
                        ' leading space, which a trimmed row value never equals.
                        Dim strValues As String() = TblBankFields("Payment Type").DefaultValue.Split(",")
                        For Each defValue As String In strValues
                            ' The comparison ignores case using the invariant culture, so
                            ' 'domestic' matches 'DOMESTIC'. The first match ends the loop.
                            If row.Item("Payment Type").ToString.Trim().Equals(defValue, StringComparison.InvariantCultureIgnoreCase) Then
                                blnValidDefaultField = True
                                Exit For
                            End If
                        Next
                        If blnValidDefaultField = False Then
                            Dim objError As New FileFormatError()
                            objError.ColumnName = "Payment Type"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Payment Type").Ordinal + 1
                            objError.Description = String.Format("Record: {0} Field: ' is not a valid 'Payment Type'.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If

                ' Myanmar-only currency pairing: International rows must not use MMK, and Book
                ' Transfer rows must not use JPY. Both values are trimmed, but the currency
                ' comparison is case-sensitive, so 'mmk' is not caught here.
                If HelperModule.GCMSPLUSISOCOUNTRY.Equals("MYANMAR") Then
                    If row.Item("Payment Type").ToString().Trim().Equals("International", StringComparison.InvariantCultureIgnoreCase) AndAlso row.Item("Currency").ToString().Trim() = "MMK" Then
                        AddValidationError("Currency", _PreviewTable.Columns("Currency").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be 'MMK' when 'Payment Type/Sector Selection' is 'International'.", intMappedRowNum + 1, "Currency"), intMappedRowNum + 1, True)
                    ElseIf row.Item("Payment Type").ToString().Trim().Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) AndAlso row.Item("Currency").ToString().Trim() = "JPY" Then
                        AddValidationError("Currency", _PreviewTable.Columns("Currency").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be 'JPY' when 'Payment Type/Sector Selection' is 'Book Transfer'.", intMappedRowNum + 1, "Currency"), intMappedRowNum + 1, True)
                    End If
                End If
                'Currency Checking
                If row.Item("Currency").ToString() <> "" Then ' Currency
                    Dim blnValidDefaultField As Boolean = False
                    ' Same list lookup as for Payment Type, this time against the Currency field's
                    ' DefaultValue. The row's currency is not trimmed before comparing, so 'USD '
                    ' does not match 'USD'.
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso TblBankFields("Currency").DefaultValue.Length > 0 Then
                        Dim strValues As String() = TblBankFields("Currency").DefaultValue.Split(",")

                        For Each defValue As String In strValues
                            If row.Item("Currency").ToString().Equals(defValue, StringComparison.InvariantCultureIgnoreCase) Then

                                blnValidDefaultField = True
                                Exit For
                            End If
                        Next

                        If blnValidDefaultField = False Then
                            Dim objError As New FileFormatError()
                            objError.ColumnName = "Currency"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
                            objError.Description = String.Format("Record: {0} Field: 'Currency' is not a valid 'Currency'.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                            ' Clearing blnForwardContractIsValid here is what the exchange method
                            ' rules below read as an invalid transaction currency.
                            blnForwardContractIsValid = False
                        End If
                    End If
                End If

                ' IsNumeric is False for an empty string, so a blank Amount gets this error too.
                If Not IsNumeric(row.Item("Amount").ToString()) Then
                    AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must be numeric.", "Record", intMappedRowNum + 1, "Amount"), intMappedRowNum + 1, True)
                End If
                ' Amount
                If Not IsConsolidated AndAlso row.Item("Amount").ToString() <> "" Then
                    ' Val reads the leading number, stops at the first character it cannot use,
                    ' and returns 0 when there is none. So '-5' gives -5 and 'abc' gives 0, and
                    ' both are flagged here. '12abc' gives 12 and passes this rule, although it
                    ' already failed the numeric rule. The rule is skipped for consolidated files.
                    If Val(row.Item("Amount").ToString()) <= 0 Then
                        Dim objError As New FileFormatError()
                        objError.ColumnName = "Amount"
                        objError.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                        objError.Description = String.Format("Record: {0} Field: 'Amount' should not be zero or negative.", intMappedRowNum + 1)
                        objError.RecordNo = intMappedRowNum + 1
                        ' Added without setting _ErrorAtMandatoryField, unlike most of the
                        ' FileFormatError entries built directly in this method.
                        _ValidationErrors.Add(objError)
                    End If
                End If

                ''#14
                If row.Item("Exchange Method").ToString() <> "" Then ' Exchange Control
                    Dim blnValidDefaultField As Boolean = False
                    ' Exchange Method must be one of the comma-separated defaults of its bank
                    ' field, compared ignoring case. If no defaults are configured, the value is
                    ' neither checked nor changed.
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Exchange Method").DefaultValue) AndAlso TblBankFields("Exchange Method").DefaultValue.Length > 0 Then
                        Dim strValues As String() = TblBankFields("Exchange Method").DefaultValue.Split(",")
                        For Each defValue As String In strValues
                            If row.Item("Exchange Method").ToString().Equals(defValue, StringComparison.InvariantCultureIgnoreCase) Then
                                blnValidDefaultField = True
                                Exit For
                            End If
                        Next

                        If blnValidDefaultField = False Then
                            ' An invalid value is reported and kept as typed, so the upper-case
                            ' SPOT and AGRD comparisons below may not match it.
                            AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Field: 'Exchange Method' is not a valid 'Exchange Method'.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                        Else
                            ' A valid value is written back upper-cased, so 'spot' becomes 'SPOT'.
                            ' The case-sensitive SPOT and AGRD comparisons below then match it.
                            row.Item("Exchange Method") = row.Item("Exchange Method").ToString.ToUpper
                        End If
                    End If
                    'Exchange method is "SPOT", then Forward Contract Number should be blank
                    If row.Item("Exchange Method").ToString.Trim() = "SPOT" And row.Item("Forward Contract No.").ToString.Trim() <> "" Then
                        ' SPOT forbids a Forward Contract No. and AGRD requires one, and both
                        ' values are trimmed before comparing. With no defaults configured, a
                        ' lower-case 'spot' is never upper-cased above and so triggers neither
                        ' rule.
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} As 'Exchange Method' is 'SPOT', Field: 'Forward Contract No.' should be blank", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    ElseIf row.Item("Exchange Method").ToString.Trim() = "AGRD" And String.IsNullOrEmpty(row.Item("Forward Contract No.").ToString.Trim()) Then
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0}. As 'Exchange Method' is 'AGRD', Field: 'Forward Contract No.' should NOT be blank", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    End If
                End If
                'Exchange Method. Either National Currency or Transaction Currency must be valid
                'Forward Contract No. = "AGRD" then Forward Contract No. must be filled
                If HelperModule.GCMSPLUSISOCOUNTRY.Equals("MYANMAR") Then
                    ' Starts False and becomes True only when Option 8 is non-empty and is found
                    ' in the Currency field's defaults. A blank Option 8 or an empty defaults list
                    ' leaves it False.
                    Dim blnLocalCurrencyValid As Boolean = False
                    If row.Item("Option 8").ToString() <> "" Then
                        If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso TblBankFields("Currency").DefaultValue.Length > 0 Then
                            Dim strValues As String() = TblBankFields("Currency").DefaultValue.Split(",")
                            For Each defValue As String In strValues
                                ' Option 8 is compared untrimmed and ignoring case, against the
                                ' same Currency defaults used for the transaction currency.
                                If row.Item("Option 8").ToString().Equals(defValue, StringComparison.InvariantCultureIgnoreCase) Then
                                    blnLocalCurrencyValid = True
                                    Exit For
                                End If
                            Next
                            If Not blnLocalCurrencyValid Then
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Option 8"
                                ' The column number comes from the 'Local Currency' column, so the
                                ' preview table must contain a column with that name.
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Local Currency").Ordinal + 1
                                objError.Description = String.Format("Record: {0} Field: 'Option 8' is not a valid currency.", intMappedRowNum + 1)
                                objError.RecordNo = intMappedRowNum + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' blnLocalCurrencyValid is False whenever Option 8 is blank. Any Myanmar row
                    ' with an invalid currency therefore gets this message, even when no local
                    ' currency was given.
                    If Not blnLocalCurrencyValid And Not blnForwardContractIsValid Then ' Both Local Currency and Txn Currency are not valid
                        AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Both 'Local Currency' and 'Currency' are invalid, the validation for 'Exchange method' and 'Forward Contract No' cannot be performed.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    End If

                    ' This AGRD rule upper-cases the Exchange Method instead of trimming it, and
                    ' it applies on top of the general AGRD rule above. A Myanmar row with AGRD
                    ' and no contract number can get both errors.
                    If row.Item("Exchange Method").ToString.ToUpper = "AGRD" AndAlso row.Item("Forward Contract No.").ToString.Trim = String.Empty Then
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} 'Forward Contract No.' must be filled when 'Exchange method' is 'AGRD'.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    End If

                    ' When Option 8 equals the transaction currency (ignoring case), Exchange
                    ' Method and Forward Contract No. must both be empty. Two blank currency
                    ' values also count as equal, but then nothing is reported unless those two
                    ' fields are filled.
                    If row.Item("Option 8").ToString.Equals(row.Item("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        If row.Item("Exchange Method").ToString() <> "" Then ' Exchange Control
                            Dim objError As New FileFormatError()
                            objError.ColumnName = "Exchange Method"
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                            objError.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if 'Option 8' and transaction 'Currency' are same.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                        End If
                        ' Same test for the contract number: with matching local and transaction
                        ' currencies it must be empty.
                        If row.Item("Forward Contract No.").ToString() <> "" Then ' Forward Contract No.
                            Dim objError As New FileFormatError()
                            objError.ColumnName = "Forward Contract No."
                            objError.ColumnOrdinalNo = _PreviewTable.Columns("Forward Contract No.").Ordinal + 1
                            objError.Description = String.Format("Record: {0}, Field: 'Forward Contract No.' should be blank if 'Option 8' and transaction 'Currency' are same.", intMappedRowNum + 1)
                            objError.RecordNo = intMappedRowNum + 1
                            _ValidationErrors.Add(objError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                Else
                    'Exchange Method. Either Settlement Account No or Transaction Currency must be valid
                    'Settlement Account No and  Currency are the valid values combination
                    '(1) Exchange Method Cannot be filled when Settlement Account No and transaction currency are same
                    '(2) AGRD can be selected only when Settlemen Account No and  Currency are different, and Settlement Account Number is third-country currency
                    If Not blnForwardContractIsValid And Not blnSettlementAccntNoIsValid Then
                        ' Outside Myanmar, the pair checked is the settlement account and the
                        ' currency. When both flags were cleared above, this error is added, and
                        ' the exchange rules below still run for the row.
                        AddValidationError("Exchange Method", _PreviewTable.Columns("Exchange Method").Ordinal + 1, String.Format("Record: {0} Both values of 'Settlement Account No. Other Identification' and 'Currency' are invalid. Validation for 'Exchange method' and 'Forward Contract No.' cannot be performed.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    End If

                    ' The 7-character minimum protects Substring(4, 3), which needs at least 7
                    ' characters. Shorter or empty settlement accounts skip all three
                    ' currency-pairing rules.
                    If row.Item("Settlement Account No. Other Identification").ToString().Length >= 7 Then

                        ' The settlement account counts as carrying the transaction currency when
                        ' it ends with the currency code, or has it at zero-based positions 4 to
                        ' 6; both tests compare upper-cased text. With Currency 'USD', both
                        ' '1234USD' and '1234USD999' match. EndsWith with an empty string is True,
                        ' so a blank Currency always counts as the same currency.
                        If row.Item("Settlement Account No. Other Identification").ToString().ToUpper.EndsWith(row.Item("Currency").ToString().ToUpper()) OrElse row.Item("Settlement Account No. Other Identification").ToString().Substring(4, 3).ToUpper.Equals(row.Item("Currency").ToString().ToUpper) Then ' * end with(**) or (****) the third country currency
                            ' Reported only when Exchange Method holds a value. An empty Exchange
                            ' Method with matching currencies passes.
                            If row.Item("Exchange Method").ToString() <> "" Then ' Exchange Control
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Exchange Method"
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                objError.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if the currency in 'Settlement Account No. Other Identification' is the same as the transaction currency.", intMappedRowNum + 1)
                                objError.RecordNo = intMappedRowNum + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If

                        ' The exact negation of the test above: neither the ending nor positions 4
                        ' to 6 match the currency.
                        If Not row.Item("Settlement Account No. Other Identification").ToString().ToUpper.EndsWith(row.Item("Currency").ToString().ToUpper()) And Not row.Item("Settlement Account No. Other Identification").ToString().Substring(4, 3).ToUpper.Equals(row.Item("Currency").ToString().ToUpper()) Then
                            ' With different currencies, a Forward Contract No. is allowed only
                            ' with AGRD. The Exchange Method comparison here ignores case using
                            ' the current culture.
                            If row.Item("Forward Contract No.").ToString() <> "" And Not row.Item("Exchange Method").ToString().Equals("AGRD", StringComparison.CurrentCultureIgnoreCase) Then
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Exchange Method"
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                objError.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'AGRD'.", intMappedRowNum + 1)
                                objError.RecordNo = intMappedRowNum + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If

                            ' With different currencies and no contract number, the Exchange
                            ' Method must be SPOT. Rows whose India or Myanmar flag is set are
                            ' exempt, and the India flag is also set for Indonesia.
                            If Not blnIsIndia AndAlso Not blnIsMyanmar AndAlso row.Item("Forward Contract No.").ToString() = "" And Not row.Item("Exchange Method").ToString().Equals("SPOT", StringComparison.CurrentCultureIgnoreCase) Then
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Exchange Method"
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                                objError.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'SPOT'.", intMappedRowNum + 1)
                                objError.RecordNo = intMappedRowNum + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If

                        'If Forward Contract No. Empty And (Settlement Account No. Other Identification Ends with Currency Or Char(4-6) equal To Currency) And
                        If row.Item("Settlement Account No. Other Identification").ToString().ToUpper.EndsWith(row.Item("Currency").ToString().ToUpper()) Or row.Item("Settlement Account No. Other Identification").ToString().Substring(4, 3).ToUpper.Equals(row.Item("Currency").ToString().ToUpper()) Then

                            ' Same currency test again: when the currencies match, a Forward
                            ' Contract No. must be empty.
                            If row.Item("Forward Contract No.").ToString() <> "" Then ' Forward Contract No.
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Forward Contract No."
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Forward Contract No.").Ordinal + 1
                                objError.Description = String.Format("Record: {0}, Field: 'Forward Contract No.' should be blank if the currency in 'Settlement Account No. Other Identification' is the same as the transaction currency.", intMappedRowNum + 1)
                                objError.RecordNo = intMappedRowNum + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If

                If row.Item("Forward Contract No.").ToString() <> "" Then ' Forward Contract No.
                    strForwardContractNo = row.Item("Forward Contract No.").ToString()

                    'Single Forward Slash must not start or end with the S.F.S.
                    'And does not contain 2 consecutive S.F.S
                    If strForwardContractNo(0) = "/" Or strForwardContractNo(strForwardContractNo.Length - 1) = "/" Then
                        ' Only reached for a non-empty value, so index 0 and the last index exist.
                        ' '/ABC' and 'ABC/' both fail, and a lone '/' fails on both ends but adds
                        ' only one error.
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start or end with a single slash(/).", intMappedRowNum + 1, "Forward Contract No."), intMappedRowNum + 1, True)
                    End If
                    ' 'A//B' fails here, while 'A/B' passes both slash rules.
                    If strForwardContractNo.Contains("//") Then
                        AddValidationError("Forward Contract No.", _PreviewTable.Columns("Forward Contract No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intMappedRowNum + 1, "Forward Contract No."), intMappedRowNum + 1, True)
                    End If

                End If

                'Purpose of Remittance (Contents)
                'Reference to the document not supported yet, should always be blank
                If Not String.IsNullOrEmpty(row.Item("Purpose Type Trade").ToString()) Then
                    ' The three purpose type columns must be empty for every country and payment
                    ' type. The values are not trimmed, so a cell holding only spaces fails.
                    AddValidationError("Purpose Type Trade", _PreviewTable.Columns("Purpose Type Trade").Ordinal + 1, String.Format("Record: {0} Field: '{1}' field should be empty/blank", intMappedRowNum + 1, "Purpose Type Trade"), intMappedRowNum + 1, True)
                End If
                'Reference to the document not supported yet, should always be blank
                If Not String.IsNullOrEmpty(row.Item("Purpose Type Intermediary Trade").ToString()) Then
                    AddValidationError("Purpose Type Intermediary Trade", _PreviewTable.Columns("Purpose Type Intermediary Trade").Ordinal + 1, String.Format("Record: {0} Field: '{1}' field should be empty/blank", intMappedRowNum + 1, "Purpose Type Intermediary Trade"), intMappedRowNum + 1, True)
                End If
                'Reference to the document not supported yet, should always be blank
                If Not String.IsNullOrEmpty(row.Item("Purpose Type Non Trade").ToString()) Then
                    AddValidationError("Purpose Type Non Trade", _PreviewTable.Columns("Purpose Type Non Trade").Ordinal + 1, String.Format("Record: {0} Field: '{1}' field should be empty/blank", intMappedRowNum + 1, "Purpose Type Non Trade"), intMappedRowNum + 1, True)
                End If
                ' Contents and ISO code are alternatives. Filling both adds an error on the
                ' Contents column; filling either one or neither passes.
                If row.Item("Purpose of Remittance (Contents)").ToString.Trim() <> "" AndAlso row.Item("Purpose of Remittance (ISO Code)").ToString.Trim() <> "" Then
                    AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' and 'Purpose of Remittance (ISO)' should not entered at same time.", intMappedRowNum + 1, "Purpose of Remittance (Contents)"), intMappedRowNum + 1, True)
                End If
                If blnIsMalaysia Then
                    ' Malaysia: International rows must carry Purpose of Remittance (Contents),
                    ' while Domestic and Book Transfer rows must leave it empty. Rows with any
                    ' other payment type are not checked here.
                    If blnInternational AndAlso String.IsNullOrEmpty(row.Item("Purpose of Remittance (Contents)").ToString()) Then
                        AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Field is mandatory and should NOT be left blank.", intMappedRowNum + 1, "Purpose of Remittance (Contents)"), intMappedRowNum + 1, True)
                    ElseIf (blnBookTransfer OrElse blnLocalInternational) AndAlso Not String.IsNullOrEmpty(row.Item("Purpose of Remittance (Contents)").ToString()) Then
                        AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Field should be left blank or empty.", intMappedRowNum + 1, "Purpose of Remittance (Contents)"), intMappedRowNum + 1, True)
                    End If
                ElseIf (blnIsPhilippines) Then
                    ' Philippines: Contents is required for every payment type. Domestic and Book
                    ' Transfer rows are also limited to 22 characters, so a 23-character value
                    ' fails.
                    If String.IsNullOrEmpty(row.Item("Purpose of Remittance (Contents)").ToString()) Then
                        AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Field is mandatory and should NOT be left blank.", intMappedRowNum + 1, "Purpose of Remittance (Contents)"), intMappedRowNum + 1, True)
                    End If

                    If blnBookTransfer OrElse blnLocalInternational Then
                        If row.Item("Purpose of Remittance (Contents)").ToString.Length > 22 Then
                            AddValidationError("Purpose of Remittance (Contents)", _PreviewTable.Columns("Purpose of Remittance (Contents)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Field length should not be more than 22 in case of Domestic and Book Transfer.", intMappedRowNum + 1, "Purpose of Remittance (Contents)"), intMappedRowNum + 1, True)
                        End If
                    End If
                End If

                'End to End Identification
                If row.Item("End to End Identification").ToString() <> "" Then
                    ' strForwardContractNo is reused here to hold the End to End Identification.
                    ' The Forward Contract checks above are already finished, and nothing later
                    ' reads the earlier value.
                    strForwardContractNo = row.Item("End to End Identification").ToString()

                    ' The slash rules apply to Book Transfer rows in any country, and to Domestic
                    ' rows in Malaysia, Myanmar, Vietnam, Philippines, Singapore and India (the
                    ' India flag also covers Indonesia).
                    If blnLocalInternational OrElse (blnBookTransfer AndAlso (blnIsMalaysia OrElse blnIsMyanmar OrElse blnIsVietnam OrElse blnIsPhilippines OrElse blnIsSingapore OrElse blnIsIndia)) Then
                        If strForwardContractNo(0) = "/" Or strForwardContractNo(strForwardContractNo.Length - 1) = "/" Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start or end with a single slash(/).", intMappedRowNum + 1, "End to End Identification"), intMappedRowNum + 1, True)
                        End If
                        If strForwardContractNo.Contains("//") Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not contain double slashes(//).", intMappedRowNum + 1, "End to End Identification"), intMappedRowNum + 1, True)
                        End If
                    End If
                    ' Same scope as the slash rules; a value such as '-REF1' or ':REF1' fails.
                    If ((blnIsMalaysia OrElse blnIsVietnam OrElse blnIsPhilippines OrElse blnIsMyanmar OrElse blnIsIndia OrElse blnIsSingapore) AndAlso blnBookTransfer) OrElse blnLocalInternational Then
                        If row.Item("End to End Identification").ToString().StartsWith(":") OrElse row.Item("End to End Identification").ToString().StartsWith("-") Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intMappedRowNum + 1, "End to End Identification"), intMappedRowNum + 1, True)
                        End If
                    End If

                    ' International rows, and Domestic rows in Thailand, Australia and New
                    ' Zealand, allow up to 35 characters; 36 characters fail.
                    If (blnInternational) OrElse (blnBookTransfer AndAlso (blnIsThailand OrElse blnIsAustralia OrElse blnIsNewZealand)) Then
                        If row.Item("End to End Identification").ToString().Length > 35 Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be more than 35 character in length.", intMappedRowNum + 1, "End to End Identification"), intMappedRowNum + 1, True)
                        End If
                    End If

                    ' Book Transfer rows, and Domestic rows in the listed countries, allow only 16
                    ' characters, so a 17-character reference fails here. With the flags as set
                    ' above, Domestic rows in each of the ten recognised country strings fall
                    ' under either this limit or the 35-character one.
                    If (blnLocalInternational) OrElse (blnBookTransfer AndAlso (blnIsMalaysia OrElse blnIsVietnam OrElse blnIsPhilippines OrElse blnIsIndonesia OrElse blnIsIndia OrElse blnIsMyanmar OrElse blnIsSingapore)) Then
                        If row.Item("End to End Identification").ToString().Length > 16 Then
                            AddValidationError("End to End Identification", _PreviewTable.Columns("End to End Identification").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not be more than 16 character in length.", intMappedRowNum + 1, "End to End Identification"), intMappedRowNum + 1, True)
                        End If

                    End If


                End If

                ' #8
                ' Vietnam, Philippines
                ' Urgent = empty
                If (blnIsVietnam OrElse blnIsPhilippines) AndAlso (blnInternational OrElse blnLocalInternational) OrElse (blnIsMalaysia OrElse blnIsMyanmar OrElse blnIsSingapore OrElse blnIsThailand) Then
                    ' AndAlso binds tighter than OrElse, so this reads: Vietnam or Philippines
                    ' with International or Book Transfer, or Malaysia, Myanmar, Singapore or
                    ' Thailand with any payment type. Those rows must leave Urgent empty.
                    If Not String.IsNullOrEmpty(row.Item("Urgent").ToString()) Then
                        AddValidationError("Urgent", _PreviewTable.Columns("Urgent").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be blank.", intMappedRowNum + 1, "Urgent"), intMappedRowNum + 1, True)
                    End If
                End If

                ' #8
                If (blnBookTransfer = True AndAlso row.Item("Urgent").ToString() <> "0") AndAlso (blnBookTransfer = True AndAlso row.Item("Urgent").ToString() <> "1") Then
                    ' For Domestic rows, Urgent must be exactly '0' or '1'. Both halves test
                    ' blnBookTransfer, so other payment types never reach the message. The value
                    ' is not trimmed, so a blank or ' 1' fails.
                    AddValidationError("Urgent", _PreviewTable.Columns("Urgent").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be '0' o '1'.", intMappedRowNum + 1, "Urgent"), intMappedRowNum + 1, True)
                End If

                'Bank Charge
                If row.Item("Bank Charges").ToString() <> "" Then ' Bank Charge
                    Dim blnValidDefaultField As Boolean = False
                    ' Bank Charges is matched against its field's comma-separated defaults,
                    ' ignoring case. With no defaults configured, the value is not checked.
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Bank Charges").DefaultValue) AndAlso TblBankFields("Bank Charges").DefaultValue.Length > 0 Then
                        Dim strValues As String() = TblBankFields("Bank Charges").DefaultValue.Split(",")
                        For Each defValue As String In strValues
                            If row.Item("Bank Charges").ToString().Equals(defValue, StringComparison.InvariantCultureIgnoreCase) Then
                                blnValidDefaultField = True
                                Exit For
                            End If
                        Next

                        If blnValidDefaultField = False Then
                            AddValidationError("Bank Charges", _PreviewTable.Columns("Bank Charges").Ordinal + 1, String.Format("Record: {0} Field: 'Bank Charge' is not a valid 'Bank Charge'.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                        End If
                    End If
                End If

                'Charge Account IBAN must be empty/blank
                If row.Item("Charge Account IBAN").ToString.Trim() <> String.Empty Then
                    ' Charge Account IBAN must be blank after trimming, on every row.
                    AddValidationError("Charge Account IBAN", _PreviewTable.Columns("Charge Account IBAN").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be empty/NULL.", intMappedRowNum + 1, "Charge Account IBAN"), intMappedRowNum + 1, True)
                End If

                'Charge Account Other Identification is blank if Bank charge is CRED or BENEFICIARY
                If row.Item("Bank Charges").ToString().Equals("CRED", StringComparison.CurrentCultureIgnoreCase) OrElse row.Item("Bank Charges").ToString().Equals("BENEFICIARY", StringComparison.CurrentCultureIgnoreCase) Then
                    ' When Bank Charges is CRED or BENEFICIARY (ignoring case, current culture),
                    ' Charge Account Other Identification must be empty.
                    If row.Item("Charge Account Other Identification") <> String.Empty Then
                        Dim objError As New FileFormatError()
                        objError.ColumnName = "Charge Account Other Identification"
                        objError.ColumnOrdinalNo = _PreviewTable.Columns("Charge Account Other Identification").Ordinal + 1
                        objError.Description = String.Format("Record: {0}, Field: 'Charge Account Other Identification' should be blank if 'Bank Charge' is 'BENEFICIARY' or 'CRED'.", intMappedRowNum + 1)
                        objError.RecordNo = intMappedRowNum + 1
                        _ValidationErrors.Add(objError)
                        _ErrorAtMandatoryField = True
                    End If
                End If


                'Beneficiary Customer
                'Remittance Information
                'Special Name And Address of Beneficiary customer
                Dim strValue1, strValue2, strValue3, strValue4, strValue5, strValue6, strValue7, strValue8, strValue9, strValue10 As String
                ' The ten beneficiary values are trimmed before being handed to the helper, so any
                ' lengths it measures exclude leading and trailing spaces.
                strValue1 = row.Item("Beneficiary Name").ToString().Trim()
                strValue2 = row.Item("Beneficiary Address / Street Name").ToString().Trim()
                strValue3 = row.Item("Beneficiary City / Town Name").ToString().Trim()
                strValue4 = row.Item("Beneficiary Post Code").ToString().Trim()
                strValue5 = row.Item("Beneficiary Sub Department").ToString().Trim()
                strValue6 = row.Item("Beneficiary Department").ToString().Trim()
                strValue7 = row.Item("Beneficiary Town Location Name").ToString().Trim()
                strValue8 = row.Item("Beneficiary District Name").ToString().Trim()
                strValue9 = row.Item("Beneficiary Country Sub Division").ToString().Trim()
                strValue10 = row.Item("Beneficiary Country").ToString().Trim()

                ' BeneficiaryNameAddress receives the country, the trimmed payment type and the
                ' beneficiary values in this order: name, address, city, country, post code, sub
                ' department, department, town location, district, country sub division. Its
                ' result is read as text containing tag words. Each tag is tested separately, so
                ' one row can get several beneficiary errors.
                Dim strBeneFields As String = CStr(BeneficiaryNameAddress(strCountry, strPaymentType, strValue1, strValue2, strValue3, strValue10, strValue4, strValue5, strValue6, strValue7, strValue8, strValue9))
                ' Each Contains test looks for one tag. 'BeneNameEmpty' and
                ' 'BeneNameCityCountryEmpty' are different substrings, so one does not trigger the
                ' other.
                If strBeneFields.Contains("BeneNameExceed") Then
                    AddValidationError("Beneficiary Name", _PreviewTable.Columns("Beneficiary Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Exceeds the limit of 70 characters", intMappedRowNum + 1, "Beneficiary Name"), intMappedRowNum + 1, True)
                End If
                If strBeneFields.Contains("BeneVNFieldsExceed") Then
                    AddValidationError("Beneficiary Address / Street Name", _PreviewTable.Columns("Beneficiary Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Total characters of Bene fields (#22-#30) should not exceeds the limit of 70 characters", intMappedRowNum + 1, "Beneficiary Address / Street Name"), intMappedRowNum + 1, True)
                End If
                If strBeneFields.Contains("BeneNameEmpty") Then
                    AddValidationError("Beneficiary Name", _PreviewTable.Columns("Beneficiary Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not be blank or empty", intMappedRowNum + 1, "Beneficiary Name"), intMappedRowNum + 1, True)
                End If
                If strBeneFields.Contains("BenePHSGFieldsExceed") Then
                    AddValidationError("Beneficiary Address / Street Name", _PreviewTable.Columns("Beneficiary Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Total characters of Bene fields (#21-#30) should not exceeds the limit of 140 characters", intMappedRowNum + 1, "Beneficiary Address / Street Name"), intMappedRowNum + 1, True)
                End If
                If strBeneFields.Contains("BeneNameCityCountryEmpty") Then
                    AddValidationError("Beneficiary City / Town Name", _PreviewTable.Columns("Beneficiary City / Town Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Bene name, city and country fields should not be empty", intMappedRowNum + 1, "Beneficiary City / Town Name"), intMappedRowNum + 1, True)
                End If
                'Beneficiary LEI must be empty for Book Transfer,Domestic. Msia Viet Philip Sing Myan 
                If (blnLocalInternational OrElse (blnBookTransfer AndAlso (blnIsMalaysia OrElse blnIsMyanmar OrElse blnIsPhilippines OrElse blnIsSingapore OrElse blnIsVietnam))) Then
                    ' Beneficiary LEI must be empty for Book Transfer rows, and for Domestic rows
                    ' in Malaysia, Myanmar, Philippines, Singapore and Vietnam.
                    If Not String.IsNullOrEmpty(row.Item("Beneficiary LEI")) Then
                        AddValidationError("Beneficiary LEI", _PreviewTable.Columns("Beneficiary LEI").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be EMPTY for 'Book Transfer' and 'Domestic' payment type.", intMappedRowNum + 1, "Beneficiary LEI"), intMappedRowNum + 1, True)
                    End If
                End If
                'Beneficiary Account No.
                If row.Item("Beneficiary Account No.").ToString() <> "" Then
                    ' A non-empty Beneficiary Account No. must not begin with '-' or ':'.
                    If row.Item("Beneficiary Account No.").ToString().StartsWith(":") OrElse row.Item("Beneficiary Account No.").ToString().StartsWith("-") Then
                        AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must not start with hyphen(-) or colon (:).", intMappedRowNum + 1, "Beneficiary Account No."), intMappedRowNum + 1, True)
                    End If
                    ' IBAN checks run only when IBAN Flag is '1' and Payment Type upper-cases to
                    ' exactly INTERNATIONAL, without trimming. The length must be 15 to 31
                    ' characters before IsValidIBANAccount is asked. A 14-character value gets the
                    ' length error and skips the IBAN test.
                    If row.Item("IBAN Flag").ToString.Trim() = "1" AndAlso row.Item("Payment Type").ToString.ToUpper = "INTERNATIONAL" Then
                        If row.Item("Beneficiary Account No.").ToString().Length < 15 OrElse row.Item("Beneficiary Account No.").ToString().Length > 31 Then
                            AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' length is invalid for 'IBAN Account No' checking.", intMappedRowNum + 1, "Beneficiary Account No."), intMappedRowNum + 1, True)
                        ElseIf Not IsValidIBANAccount(row.Item("Beneficiary Account No.").ToString()) Then
                            ' The content check by IsValidIBANAccount is reached only after the
                            ' value passed the 15 to 31 character window.
                            AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be a valid IBAN Account No when 'IBAN Flag' is 1.", intMappedRowNum + 1, "Beneficiary Account No."), intMappedRowNum + 1, True)
                        End If
                    End If
                End If

                ' New Zealand rows in NZD: the beneficiary account must pass IsNumeric and be at
                ' most 16 characters. IsNumeric is False for an empty string, so a blank account
                ' fails here, and a 17-digit number fails on length.
                If blnIsNewZealand AndAlso row.Item("Currency").ToString.Trim() = "NZD" Then
                    'Beneficiary Account No. must be within 16 digit in length
                    If Not IsNumeric(row.Item("Beneficiary Account No.")) OrElse row.Item("Beneficiary Account No.").ToString().Length > 16 Then
                        AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be numeric and within 16 digit in length", intMappedRowNum + 1, "Beneficiary Account No."), intMappedRowNum + 1, True)
                    End If
                End If

                'IBAN Flag
                Dim strIBANFlag As String

                strIBANFlag = row.Item("IBAN Flag").ToString.Trim()
                ' IBAN Flag is trimmed and must be '0', '1' or empty; 'Y' or '2' fails.
                If strIBANFlag <> "0" AndAlso strIBANFlag <> "1" AndAlso Not String.IsNullOrEmpty(strIBANFlag) Then
                    AddValidationError("IBAN Flag", _PreviewTable.Columns("IBAN Flag").Ordinal + 1, String.Format("Record: {0} Field: '{1}' is not valid. IBAN Flag must be '0', '1' or empty", intMappedRowNum + 1, "IBAN Flag"), intMappedRowNum + 1, True)
                End If

                'Beneficiary Bank
                'SWIFT or other: = More than two fields are either Entered / Blank
                'Name and Address
                Dim strValue11, strValue12, strValue13, strValue14, strValue15, strValue16, strValue17, strValue18, strValue19, strValue20, strValue21, strValue22, strValue23 As String

                ' The bank values are trimmed and passed to BeneficiaryBankNameAddress in this
                ' order: name, address, city, country, post code, sub department, department, town
                ' location, district, country sub division, BIC, NCC, IBAN flag.
                strValue11 = row.Item("IBAN Flag").ToString.Trim()
                strValue12 = row.Item("Beneficiary Bank BIC").ToString.Trim()
                strValue13 = row.Item("Beneficiary Bank Name").ToString.Trim()
                strValue14 = row.Item("Beneficiary Bank NCC").ToString.Trim()
                strValue15 = row.Item("Beneficiary Bank Address / Street Name").ToString.Trim()
                strValue16 = row.Item("Beneficiary Bank City / Town Name").ToString.Trim()
                strValue17 = row.Item("Beneficiary Bank Country").ToString.Trim()
                strValue18 = row.Item("Beneficiary Bank Post Code").ToString.Trim()
                strValue19 = row.Item("Beneficiary Bank Sub Department").ToString.Trim()
                strValue20 = row.Item("Beneficiary Bank Department").ToString.Trim()
                strValue21 = row.Item("Beneficiary Bank Town Location Name").ToString.Trim()
                strValue22 = row.Item("Beneficiary Bank District Name").ToString.Trim()
                strValue23 = row.Item("Beneficiary Bank Country Sub Division").ToString.Trim()

                ' The returned text holds tag words that the Contains tests below read. The name,
                ' city and country rule just after this runs on its own, whatever tags were
                ' returned.
                Dim strBeneBanks As String = CStr(BeneficiaryBankNameAddress(strCountry, strPaymentType, strValue13, strValue15, strValue16, strValue17, strValue18, strValue19, strValue20, strValue21, strValue22, strValue23, strValue12, strValue14, strValue11))

                If blnInternational OrElse ((blnIsNewZealand OrElse blnIsAustralia) AndAlso blnBookTransfer) Then

                    ' For International rows, and Domestic rows in New Zealand or Australia, bank
                    ' name, city and country go together: if any one is filled, all three must be.
                    ' Leaving all three blank passes this rule.
                    If Not String.IsNullOrEmpty(strValue13) OrElse Not String.IsNullOrEmpty(strValue16) OrElse Not String.IsNullOrEmpty(strValue17) Then
                        If String.IsNullOrEmpty(strValue13) OrElse String.IsNullOrEmpty(strValue16) OrElse String.IsNullOrEmpty(strValue17) Then
                            AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format("Record: {0} All three Fields '{1}', 'City' and 'Country' need to be filled.", intMappedRowNum + 1, "Beneficiary Bank Name"), intMappedRowNum + 1, True)
                        End If
                    End If
                End If
                ' Each tag maps to one message and the tags are tested independently, so one row
                ' can get several bank errors.
                If strBeneBanks.Contains("FRBeneBankSWIFTValueNULL") Then
                    AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Beneficiary Bank BIC or Bene Bank name, City and Country fields should not be left blank.", intMappedRowNum + 1, "Beneficiary Bank BIC"), intMappedRowNum + 1, True)
                End If
                If strBeneBanks.Contains("BeneBankBICMandatory") Then
                    AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' If IBAN value is 1, Bene Bank BIC field should NOT be left blank", intMappedRowNum + 1, "Beneficiary Bank BIC"), intMappedRowNum + 1, True)
                End If
                If strBeneBanks.Contains("BeneBankFieldsMandatory") Then
                    AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format("Record: {0} Field: Bene BIC OR Bene NCC OR  '{1}', city and country should NOT be left blank.", intMappedRowNum + 1, "Beneficiary Bank Name"), intMappedRowNum + 1, True)
                End If
                If strBeneBanks.Contains("DTBeneBankSWIFTOrOtherValueNULL") Then
                    AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Beneficiary Bank Name and city and country should NOT be left blank.", intMappedRowNum + 1, "Beneficiary Bank BIC"), intMappedRowNum + 1, True)
                End If
                If strBeneBanks.Contains("allBeneBankFieldsLengthExceeds") Then
                    AddValidationError("Beneficiary Bank Address / Street Name", _PreviewTable.Columns("Beneficiary Bank Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Beneficiary Bank Name and all related fields(#36-#46) should be within 140 Chars.", intMappedRowNum + 1, "Beneficiary Bank Address / Street Name"), intMappedRowNum + 1, True)
                End If

                ' Runs when any of the ten intermediary bank fields is non-blank after trimming.
                ' If all of them are blank, no intermediary rule runs.
                If Not String.IsNullOrEmpty(row.Item("Intermediary Bank BIC").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Country").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank City / Town Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Post Code").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Sub Department").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Department").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Town Location Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank District Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Intermediary Bank Country Sub Division").ToString.Trim()) Then
                    ' Domestic and Book Transfer rows must leave every intermediary field empty.
                    ' One filled field adds a single error for the whole group.
                    If blnLocalInternational OrElse blnBookTransfer Then
                        AddValidationError("Intermediary Bank Name", _PreviewTable.Columns("Intermediary Bank Name").Ordinal + 1, String.Format("Record: {0} In case of Domestic and Book Transfer, Field: '{1}' and all Interm Bank fields should be empty.", intMappedRowNum + 1, "Intermediary Bank BIC"), intMappedRowNum + 1, True)
                    Else
                        ' For other payment types a BIC alone is enough. Without a BIC, name,
                        ' country and city must all be filled.
                        If String.IsNullOrEmpty(row.Item("Intermediary Bank BIC").ToString.Trim()) Then
                            If String.IsNullOrEmpty(row.Item("Intermediary Bank Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Intermediary Bank Country").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Intermediary Bank City / Town Name").ToString.Trim()) Then
                                AddValidationError("Intermediary Bank Name", _PreviewTable.Columns("Intermediary Bank Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' or Interm Bank fields (Interm Bank Name, City and Country) need to be filled.", intMappedRowNum + 1, "Intermediary Bank BIC"), intMappedRowNum + 1, True)
                            End If
                        End If
                    End If
                End If

                'Ultimate Debtor
                'Name and Address
                If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Address / Street Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor City / Town Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Post Code").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Sub Department").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Department").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Town Location Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor District Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country Sub Division").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country Of Residence").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor LEI").ToString.Trim()) Then
                    ' If any of the twelve ultimate debtor fields is filled, name, address, city
                    ' and country are all required, whatever the payment type or country.
                    If String.IsNullOrEmpty(row.Item("Ultimate Debtor Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Debtor Address / Street Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Debtor City / Town Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Debtor Country").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Name", _PreviewTable.Columns("Ultimate Debtor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' As Ultimate informations are NOT blank 'Ultimate Debtor Name, City and Country' should NOT be left blank", intMappedRowNum + 1, "Ultimate Debtor Name"), intMappedRowNum + 1, True)
                    End If
                End If

                ' The first branch needs International (or Domestic in Australia, Thailand,
                ' New Zealand) with any of name, address, city and country filled. Every other
                ' row goes to the Else.
                If (blnInternational OrElse (blnBookTransfer AndAlso (blnIsAustralia OrElse blnIsThailand OrElse blnIsNewZealand))) _
                AndAlso (Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Address / Street Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor City / Town Name").ToString.Trim()) _
                OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country").ToString.Trim())) Then
                    ' For qualifying rows, a missing name, city or country adds this error. Such a
                    ' row can also get the broader four-field error above.
                    If String.IsNullOrEmpty(row.Item("Ultimate Debtor Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Debtor City / Town Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Debtor Country").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Name", _PreviewTable.Columns("Ultimate Debtor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}' As Debtor fields has been entered, Ultimate debtor name, City and Country should not be left blank", intMappedRowNum + 1, "Ultimate Debtor Name"), intMappedRowNum + 1, True)
                    End If
                Else
                    ' For all other rows, having name, city and country all filled is itself an
                    ' error. A row with only some of them filled is left to the check above.
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Name").ToString.Trim()) AndAlso Not String.IsNullOrEmpty(row.Item("Ultimate Debtor City / Town Name").ToString.Trim()) AndAlso Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Name", _PreviewTable.Columns("Ultimate Debtor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}', Debtor fields Ultimate debtor name, City and Country should be left blank", intMappedRowNum + 1, "Ultimate Debtor Name"), intMappedRowNum + 1, True)
                    End If
                End If
                'Ultimate Debtor fields must be left blank
                '2. Address
                If (blnBookTransfer AndAlso (blnIsMalaysia OrElse blnIsMyanmar OrElse blnIsPhilippines OrElse blnIsSingapore OrElse blnIsVietnam OrElse blnIsIndia)) OrElse blnLocalInternational Then
                    ' For Book Transfer rows, and Domestic rows in Malaysia, Myanmar, Philippines,
                    ' Singapore, Vietnam and India, each listed ultimate debtor field and every
                    ' ultimate creditor field must be blank, and each filled one reports its own
                    ' error. Debtor name, city and country are not in this list, because the rule
                    ' above covers them.
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Address / Street Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Address / Street Name", _PreviewTable.Columns("Ultimate Debtor Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Address / Street Name' should be blank", intMappedRowNum + 1, "Ultimate Debtor Address / Street Name"), intMappedRowNum + 1, True)
                    End If
                    '3.PostCode
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Post Code").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Post Code", _PreviewTable.Columns("Ultimate Debtor Post Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Post Code' should be blank", intMappedRowNum + 1, "Ultimate Debtor Post Code"), intMappedRowNum + 1, True)
                    End If

                    '4. Ultimate Debtor Sub Department
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Sub Department").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Sub Department", _PreviewTable.Columns("Ultimate Debtor Sub Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Sub Department' should be blank", intMappedRowNum + 1, "Ultimate Debtor Sub Department"), intMappedRowNum + 1, True)
                    End If
                    '5. Ultimate Debtor Department
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Department").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Department", _PreviewTable.Columns("Ultimate Debtor Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Department' should be blank", intMappedRowNum + 1, "Ultimate Debtor Department"), intMappedRowNum + 1, True)
                    End If
                    '6. Ultimate Debtor Town Location Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Town Location Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Town Location Name", _PreviewTable.Columns("Ultimate Debtor Town Location Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Town Location Name' should be blank", intMappedRowNum + 1, "Ultimate Debtor Town Location Name"), intMappedRowNum + 1, True)
                    End If
                    '7. Ultimate Debtor District Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor District Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor District Name", _PreviewTable.Columns("Ultimate Debtor District Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor District Name' should be blank", intMappedRowNum + 1, "Ultimate Debtor District Name"), intMappedRowNum + 1, True)
                    End If
                    '8. Ultimate Debtor Country Sub Division
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country Sub Division").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Country Sub Division", _PreviewTable.Columns("Ultimate Debtor Country Sub Division").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Country Sub Division' should be blank", intMappedRowNum + 1, "Ultimate Debtor Country Sub Division"), intMappedRowNum + 1, True)
                    End If
                    '9. Ultimate Debtor Country Of Residence
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor Country Of Residence").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor Country Of Residence", _PreviewTable.Columns("Ultimate Debtor Country Of Residence").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor Country Of Residence' should be blank", intMappedRowNum + 1, "Ultimate Debtor Country Of Residence"), intMappedRowNum + 1, True)
                    End If
                    '10. Ultimate Debtor LEI
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Debtor LEI").ToString.Trim()) Then
                        AddValidationError("Ultimate Debtor LEI", _PreviewTable.Columns("Ultimate Debtor LEI").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Debtor LEI' should be blank", intMappedRowNum + 1, "Ultimate Debtor LEI"), intMappedRowNum + 1, True)
                    End If

                    'Ultimate Creditor fields must be left blank
                    '1. Ultimate Creditor Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Name").ToString.Trim()) Then
                        ' The creditor blank rules share the scope of the debtor rules above, with
                        ' one error per filled field.
                        AddValidationError("Ultimate Creditor Name", _PreviewTable.Columns("Ultimate Creditor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Name' should be blank", intMappedRowNum + 1, "Ultimate Creditor Name"), intMappedRowNum + 1, True)
                    End If
                    '2. Ultimate Creditor Address / Street Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Address / Street Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Address / Street Name", _PreviewTable.Columns("Ultimate Creditor Address / Street Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Address / Street Name' should be blank", intMappedRowNum + 1, "Ultimate Creditor Address / Street Name"), intMappedRowNum + 1, True)
                    End If
                    '3. Ultimate Creditor City / Town Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor City / Town Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor City / Town Name", _PreviewTable.Columns("Ultimate Creditor City / Town Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor City / Town Name' should be blank", intMappedRowNum + 1, "Ultimate Creditor City / Town Name"), intMappedRowNum + 1, True)
                    End If
                    '4. Ultimate Creditor Country
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Country").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Country", _PreviewTable.Columns("Ultimate Creditor Country").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Country' should be blank", intMappedRowNum + 1, "Ultimate Creditor Country"), intMappedRowNum + 1, True)
                    End If
                    '5. Ultimate Creditor Post Code
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Post Code").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Post Code", _PreviewTable.Columns("Ultimate Creditor Post Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Post Code' should be blank", intMappedRowNum + 1, "Ultimate Creditor Post Code"), intMappedRowNum + 1, True)
                    End If
                    '6. Ultimate Creditor Sub Department
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Sub Department").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Sub Department", _PreviewTable.Columns("Ultimate Creditor Sub Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Sub Department' should be blank", intMappedRowNum + 1, "Ultimate Creditor Sub Department"), intMappedRowNum + 1, True)
                    End If
                    '7. Ultimate Creditor Department
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Department").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Department", _PreviewTable.Columns("Ultimate Creditor Department").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Department' should be blank", intMappedRowNum + 1, "Ultimate Creditor Department"), intMappedRowNum + 1, True)
                    End If
                    ' 8.Ultimate Creditor Town Location Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Town Location Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Town Location Name", _PreviewTable.Columns("Ultimate Creditor Town Location Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Town Location Name' should be blank", intMappedRowNum + 1, "Ultimate Creditor Town Location Name"), intMappedRowNum + 1, True)
                    End If
                    '9. Ultimate Creditor District Name
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor District Name").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor District Name", _PreviewTable.Columns("Ultimate Creditor District Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor District Name' should be blank", intMappedRowNum + 1, "Ultimate Creditor District Name"), intMappedRowNum + 1, True)
                    End If
                    '10. Ultimate Creditor Country Sub Division
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Country Sub Division").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Country Sub Division", _PreviewTable.Columns("Ultimate Creditor Country Sub Division").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Country Sub Division' should be blank", intMappedRowNum + 1, "Ultimate Creditor Country Sub Division"), intMappedRowNum + 1, True)
                    End If
                    '11. Ultimate Creditor Country Of Residence
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Country Of Residence").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor Country Of Residence", _PreviewTable.Columns("Ultimate Creditor Country Of Residence").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor Country Of Residence' should be blank", intMappedRowNum + 1, "Ultimate Creditor Country Of Residence"), intMappedRowNum + 1, True)
                    End If
                    '12. Ultimate Creditor LEI
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor LEI").ToString.Trim()) Then
                        AddValidationError("Ultimate Creditor LEI", _PreviewTable.Columns("Ultimate Creditor LEI").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  'Ultimate Creditor LEI' should be blank", intMappedRowNum + 1, "Ultimate Creditor LEI"), intMappedRowNum + 1, True)
                    End If
                End If

                If blnInternational OrElse (blnBookTransfer AndAlso (blnIsAustralia OrElse blnIsThailand OrElse blnIsNewZealand)) Then
                    ' For International rows, and Domestic rows in Australia, Thailand and New
                    ' Zealand, filling any of the twelve ultimate creditor fields makes name, city
                    ' and country required.
                    If Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Name").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Address / Street Name").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor City / Town Name").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Country").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Post Code").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Sub Department").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Department").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Town Location Name").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor District Name").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Country Sub Division").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor Country Of Residence").ToString.Trim()) _
                    OrElse Not String.IsNullOrEmpty(row.Item("Ultimate Creditor LEI").ToString.Trim()) Then
                        If String.IsNullOrEmpty(row.Item("Ultimate Creditor Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Creditor City / Town Name").ToString.Trim()) OrElse String.IsNullOrEmpty(row.Item("Ultimate Creditor Country").ToString.Trim()) Then
                            AddValidationError("Ultimate Creditor Name", _PreviewTable.Columns("Ultimate Creditor Name").Ordinal + 1, String.Format("Record: {0} Field: '{1}'  , 'City/Town' and 'Country' should NOT be blank", intMappedRowNum + 1, "Ultimate Creditor Name"), intMappedRowNum + 1, True)
                        End If
                    End If
                Else
                    '#38 Regulatory Reporting (CreditorAgent) - Left Blank all 10 fields
                    '1. Regulatory Reporting (CreditorAgent)1
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)1").ToString.Trim()) Then
                        ' Every other row must leave Regulatory Reporting (Creditor Agent) 1 to 10
                        ' blank, and each filled one adds its own error. International rows, and
                        ' Domestic rows in Australia, Thailand and New Zealand, are never checked
                        ' here.
                        AddValidationError("Regulatory Reporting (Creditor Agent)1", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)1").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)1' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)1"), intMappedRowNum + 1, True)
                    End If
                    '2. Regulatory Reporting (CreditorAgent)2
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)2").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)2", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)2").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)2' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)2"), intMappedRowNum + 1, True)
                    End If
                    '3. Regulatory Reporting (CreditorAgent)3
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)3").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)3", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)3").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (Creditor Agent)3' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)3"), intMappedRowNum + 1, True)
                    End If
                    '4. Regulatory Reporting (CreditorAgent)4
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)4").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)4", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)4").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (Creditor Agent)4' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)4"), intMappedRowNum + 1, True)
                    End If
                    '5. Regulatory Reporting (CreditorAgent)5
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)5").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)5", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)5").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (Creditor Agent)5' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)5"), intMappedRowNum + 1, True)
                    End If
                    '6. Regulatory Reporting (CreditorAgent)6
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)6").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)6", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)6").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (Creditor Agent)6' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)6"), intMappedRowNum + 1, True)
                    End If
                    '7. Regulatory Reporting (CreditorAgent)7
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)7").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)7", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)7").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)7' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)7"), intMappedRowNum + 1, True)
                    End If
                    '8. Regulatory Reporting (CreditorAgent)8
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)8").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)8", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)8").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)8' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)8"), intMappedRowNum + 1, True)
                    End If
                    '9. Regulatory Reporting (CreditorAgent)9
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)9").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)9", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)9").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (Creditor Agent)9' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)9"), intMappedRowNum + 1, True)
                    End If
                    '10. Regulatory Reporting (CreditorAgent)10
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (Creditor Agent)10").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (Creditor Agent)10", _PreviewTable.Columns("Regulatory Reporting (Creditor Agent)10").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (Creditor Agent)10' should be blank", intMappedRowNum + 1, "Regulatory Reporting (Creditor Agent)10"), intMappedRowNum + 1, True)
                    End If
                End If

                'MY Regulatory Reporting
                If blnIsMalaysia Then
                    ' Malaysia: Regulatory Reporting (DebtorAgent)1 is required for every payment
                    ' type.
                    If String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)1").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)1", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)1").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)1' should NOT be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)1"), intMappedRowNum + 1, True)
                    End If

                    If blnBookTransfer OrElse blnLocalInternational Then
                        ' Malaysian Domestic and Book Transfer rows limit it to 22 characters,
                        ' measured without trimming.
                        If row.Item("Regulatory Reporting (DebtorAgent)1").ToString().Length > 22 Then
                            AddValidationError("Regulatory Reporting (DebtorAgent)1", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)1").Ordinal + 1, String.Format("Record: {0} Field: '{1}' Field length should not be more than 22 in case of Domestic and Book Transfer.", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)1"), intMappedRowNum + 1, True)
                        End If
                    End If
                Else
                    ' Outside Malaysia, International rows need DebtorAgent1 only when the India
                    ' or Myanmar flag is set; the India flag also covers Indonesia. International
                    ' rows from other countries are not checked.
                    If blnInternational Then
                        If blnIsIndia OrElse blnIsMyanmar Then
                            If String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)1").ToString.Trim()) Then
                                AddValidationError("Regulatory Reporting (DebtorAgent)1", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)1").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)1' should NOT be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)1"), intMappedRowNum + 1, True)
                            End If
                        End If
                    ElseIf blnLocalInternational OrElse (blnBookTransfer AndAlso (blnIsMyanmar OrElse blnIsSingapore OrElse blnIsIndia OrElse blnIsPhilippines OrElse blnIsVietnam)) Then
                        ' Book Transfer rows, and Domestic rows in Myanmar, Singapore, India,
                        ' Philippines and Vietnam, must leave DebtorAgent1 blank.
                        If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)1").ToString.Trim()) Then
                            AddValidationError("Regulatory Reporting (DebtorAgent)1", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)1").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)1' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)1"), intMappedRowNum + 1, True)
                        End If
                    End If
                End If

                'Regulatory Reporting (DebtorAgent)2-10 all must be left blank
                '2. Regulatory Reporting (DebtorAgent)2
                If blnLocalInternational OrElse blnBookTransfer Then
                    ' DebtorAgent 2 to 10 must be blank for Domestic and Book Transfer rows;
                    ' International rows may fill them.
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)2").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)2", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)2").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)2' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)2"), intMappedRowNum + 1, True)
                    End If
                    '3. Regulatory Reporting (DebtorAgent)3
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)3").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)3", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)3").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)3' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)3"), intMappedRowNum + 1, True)
                    End If
                    '4. Regulatory Reporting (DebtorAgent)4
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)4").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)4", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)4").Ordinal + 1, String.Format("Record: {0} Field: 'Regulatory Reporting (DebtorAgent)4' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)4"), intMappedRowNum + 1, True)
                    End If
                    '5. Regulatory Reporting (DebtorAgent)5
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)5").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)5", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)5").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)5' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)5"), intMappedRowNum + 1, True)
                    End If
                    '6. Regulatory Reporting (DebtorAgent)6
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)6").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)6", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)6").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (DebtorAgent)6' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)6"), intMappedRowNum + 1, True)
                    End If
                    '7. Regulatory Reporting (DebtorAgent)7
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)7").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)7", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)7").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)7' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)7"), intMappedRowNum + 1, True)
                    End If
                    '8. Regulatory Reporting (DebtorAgent)8
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)8").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)8", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)8").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)8' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)8"), intMappedRowNum + 1, True)
                    End If
                    '9. Regulatory Reporting (DebtorAgent)9
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)9").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)9", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)9").Ordinal + 1, String.Format("Record: {0} Field:   'Regulatory Reporting (DebtorAgent)9' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)9"), intMappedRowNum + 1, True)
                    End If
                    '10. Regulatory Reporting (DebtorAgent)10
                    If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)10").ToString.Trim()) Then
                        AddValidationError("Regulatory Reporting (DebtorAgent)10", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)10").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)10' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)10"), intMappedRowNum + 1, True)
                    End If
                End If
                '11. Regulatory Reporting (DebtorAgent)11
                If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)11").ToString.Trim()) Then
                    ' DebtorAgent 11 to 14 sit outside the payment type test, so they must be
                    ' blank on every row.
                    AddValidationError("Regulatory Reporting (DebtorAgent)11", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)11").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)11' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)11"), intMappedRowNum + 1, True)
                End If
                '12. Regulatory Reporting (DebtorAgent)12
                If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)12").ToString.Trim()) Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)12", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)12").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)12' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)12"), intMappedRowNum + 1, True)
                End If
                '13. Regulatory Reporting (DebtorAgent)13
                If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)13").ToString.Trim()) Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)13", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)13").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)13' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)13"), intMappedRowNum + 1, True)
                End If
                '14. Regulatory Reporting (DebtorAgent)14
                If Not String.IsNullOrEmpty(row.Item("Regulatory Reporting (DebtorAgent)14").ToString.Trim()) Then
                    AddValidationError("Regulatory Reporting (DebtorAgent)14", _PreviewTable.Columns("Regulatory Reporting (DebtorAgent)14").Ordinal + 1, String.Format("Record: {0} Field:  'Regulatory Reporting (DebtorAgent)14' should be blank", intMappedRowNum + 1, "Regulatory Reporting (DebtorAgent)14"), intMappedRowNum + 1, True)
                End If

                'Purpose of Remittance (Contents) checking
                Dim bolBookOrIBFTextExist As Boolean = False
                ' True when either purpose of remittance value is filled after trimming. It
                ' chooses between the 70 and 105 character limits below.
                If row.Item("Purpose of Remittance (Contents)").ToString.Trim() <> String.Empty OrElse _
                    row.Item("Purpose of Remittance (ISO Code)").ToString.Trim() <> String.Empty Then
                    bolBookOrIBFTextExist = True
                End If
                ''-#49
                Dim strInstructionForDebtorAgent As String
                ' Trimmed once, so every length limit below ignores leading and trailing spaces.
                strInstructionForDebtorAgent = row.Item("Instruction for Debtor Agent").ToString.Trim()
                If blnInternational OrElse (blnBookTransfer AndAlso (blnIsAustralia OrElse blnIsNewZealand OrElse blnIsThailand)) Then
                    ' International rows, and Domestic rows in Australia, New Zealand and
                    ' Thailand, allow up to 140 characters.
                    If strInstructionForDebtorAgent.Length > 140 Then
                        AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 140 chars", intMappedRowNum + 1, "Instruction for Debtor Agent"), intMappedRowNum + 1, True)
                    End If
                End If
                ' Book Transfer rows outside Malaysia, and Domestic rows in India, Myanmar,
                ' Singapore, Philippines and Vietnam, allow 70 characters when a purpose of
                ' remittance is present and 105 otherwise. An 80-character instruction fails with
                ' a purpose code but passes without one.
                If (blnLocalInternational AndAlso Not blnIsMalaysia) OrElse (blnBookTransfer AndAlso (blnIsIndia OrElse blnIsMyanmar OrElse blnIsSingapore OrElse blnIsPhilippines OrElse blnIsVietnam)) Then
                    If bolBookOrIBFTextExist AndAlso strInstructionForDebtorAgent.Length > 70 Then
                        AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 70 chars", intMappedRowNum + 1, "Instruction for Debtor Agent"), intMappedRowNum + 1, True)
                    ElseIf (Not bolBookOrIBFTextExist AndAlso strInstructionForDebtorAgent.Length > 105) Then
                        AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 105 chars", intMappedRowNum + 1, "Instruction for Debtor Agent"), intMappedRowNum + 1, True)
                    End If
                End If
                If blnIsMalaysia Then
                    If blnBookTransfer OrElse blnLocalInternational Then
                        ' Malaysian Domestic and Book Transfer rows allow 70 characters, whether
                        ' or not a purpose is present.
                        If strInstructionForDebtorAgent.Length > 70 Then
                            AddValidationError("Instruction for Debtor Agent", _PreviewTable.Columns("Instruction for Debtor Agent").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   length should not be more than 70 chars", intMappedRowNum + 1, "Instruction for Debtor Agent"), intMappedRowNum + 1, True)
                        End If
                    End If
                End If
                ' Relationship is compared untrimmed and must be blank or one of '0', '1', '2' and
                ' '3'; ' 1' fails.
                If Not String.IsNullOrEmpty(row.Item("Relationship").ToString()) AndAlso row.Item("Relationship").ToString <> "0" AndAlso row.Item("Relationship").ToString <> "1" AndAlso row.Item("Relationship").ToString <> "2" AndAlso row.Item("Relationship").ToString <> "3" Then
                    AddValidationError("Relationship", _PreviewTable.Columns("Relationship").Ordinal + 1, String.Format("Record: {0} Field: '{1}'   is a not valid. Relationship should be either (Blank), 0, 1, 2 or 3.", intMappedRowNum + 1, "Relationship"), intMappedRowNum + 1, True)
                End If

                'Email Address checking
                If row.Item("Email Address") <> "" Then
                    If row.Item("Email Address").ToString.Split(";").Length > 2 Or row.Item("Email Address").ToString.Split(",").Length > 2 Then
                        AddValidationError("Email Address", _PreviewTable.Columns("Email Address").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include more than two email addresses.", intMappedRowNum + 1, "Email Address"), intMappedRowNum + 1, True)
                    End If

                    ' When any separator is present, entries are split on ";" and "," and each
                    ' entry is tested on its own. A trailing ";" leaves an empty entry that fails
                    ' the pattern. The loop stops at the first failing entry, so the field
                    ' gets at most one format error.
                    If (row.Item("Email Address").ToString.Split(";").Length > 1 Or row.Item("Email Address").ToString.Split(",").Length > 1) Then
                        strEmailArray = row.Item("Email Address").ToString.Split(New Char() {";"c, ","c})
                        For i = 0 To strEmailArray.Length - 1
                            ' Only this split path switches to the anchored pattern for Myanmar,
                            ' using an exact, case-sensitive country match. A single address with
                            ' no separator is tested with mailPattern in every country.
                            If GCMSPLUSISOCOUNTRY = "MYANMAR" Then
                                ' IndexOf('@@') > 0 catches a doubled '@' anywhere after the first
                                ' character, such as 'a@@b.com'.
                                If Not objRegWellformedAddress.IsMatch(strEmailArray(i)) OrElse strEmailArray(i).IndexOf("@@") > 0 Then
                                    AddValidationError("Email Address", _PreviewTable.Columns("Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intMappedRowNum + 1, "Email Address"), intMappedRowNum + 1, True)
                                    Exit For
                                End If
                            Else
                                If Not mailPattern.IsMatch(strEmailArray(i)) OrElse strEmailArray(i).IndexOf("@@") > 0 Then
                                    AddValidationError("Email Address", _PreviewTable.Columns("Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intMappedRowNum + 1, "Email Address"), intMappedRowNum + 1, True)
                                    Exit For
                                End If
                            End If
                        Next

                    Else
                        ' With no separator present, the whole value is tested once with the
                        ' unanchored pattern and the same doubled '@' rule.
                        If Not mailPattern.IsMatch(row.Item("Email Address").ToString()) OrElse row.Item("Email Address").ToString.IndexOf("@@") > 0 Then
                            AddValidationError("Email Address", _PreviewTable.Columns("Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intMappedRowNum + 1, "Email Address"), intMappedRowNum + 1, True)
                        End If
                    End If
                End If

                'Option 1 Checking
                If row.Item("Option 1").ToString() <> "" Then ' Option 1
                    ' Option 1 is matched against its field's comma-separated defaults, ignoring
                    ' case. With no defaults configured, any value passes.
                    Dim blnValidDefaultField As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Option 1").DefaultValue) AndAlso TblBankFields("Option 1").DefaultValue.Length > 0 Then
                        Dim strValues As String() = TblBankFields("Option 1").DefaultValue.Split(",")
                        For Each defValue As String In strValues
                            If row.Item("Option 1").ToString().Equals(defValue, StringComparison.InvariantCultureIgnoreCase) Then
                                blnValidDefaultField = True
                                Exit For
                            End If
                        Next

                        If blnValidDefaultField = False Then
                            AddValidationError("Option 1", _PreviewTable.Columns("Option 1").Ordinal + 1, String.Format("Record: {0} Field: 'Option 1' is not a valid 'Option 1'.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                        End If

                    End If
                End If

                If blnIsNewZealand Then
                    ' New Zealand Domestic rows must fill Option 4 (LEI). The value is not
                    ' trimmed, so a single space counts as filled.
                    If blnBookTransfer AndAlso String.IsNullOrEmpty(row.Item("Option 4 (LEI)").ToString()) Then
                        AddValidationError("Option 4 (LEI)", _PreviewTable.Columns("Option 4 (LEI)").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should NOT be left blank.", intMappedRowNum + 1, "Option 4 (LEI)"), intMappedRowNum + 1, True)
                    End If
                End If

                '' #6 E-Mail Address
                If row.Item("Option 9") <> "" Then
                    ' Option 9 holds email addresses and follows the same count, split and pattern
                    ' rules as Email Address, including the anchored Myanmar pattern for split
                    ' entries.
                    If row.Item("Option 9").ToString.Split(";").Length > 2 Or row.Item("Option 9").ToString.Split(",").Length > 2 Then
                        AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include more than two email addresses.", intMappedRowNum + 1, "Option 9"), intMappedRowNum + 1, True)
                    End If

                    If (row.Item("Option 9").ToString.Split(";").Length > 1 Or row.Item("Option 9").ToString.Split(",").Length > 1) Then
                        strEmailArray = row.Item("Option 9").ToString.Split(New Char() {";"c, ","c})
                        For i = 0 To strEmailArray.Length - 1
                            If GCMSPLUSISOCOUNTRY = "MYANMAR" Then
                                If Not objRegWellformedAddress.IsMatch(strEmailArray(i)) OrElse strEmailArray(i).IndexOf("@@") > 0 Then
                                    AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intMappedRowNum + 1, "Option 9"), intMappedRowNum + 1, True)
                                    Exit For
                                End If
                            Else
                                If Not mailPattern.IsMatch(strEmailArray(i)) OrElse strEmailArray(i).IndexOf("@@") > 0 Then
                                    AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intMappedRowNum + 1, "Option 9"), intMappedRowNum + 1, True)
                                    Exit For
                                End If
                            End If
                        Next

                    Else
                        If Not mailPattern.IsMatch(row.Item("Option 9").ToString()) OrElse row.Item("Option 9").ToString.IndexOf("@@") > 0 Then
                            AddValidationError("Option 9", _PreviewTable.Columns("Option 9").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", intMappedRowNum + 1, "Option 9"), intMappedRowNum + 1, True)
                        End If
                    End If
                End If

                'Beneficiary Bank Country
                If row.Item("Beneficiary Bank Country") <> "" Then
                    ' Non-empty country values are checked with HelperModule.IsValidCountry; blank
                    ' values skip the check.
                    If Not HelperModule.IsValidCountry(row.Item("Beneficiary Bank Country")) Then
                        AddValidationError("Beneficiary Bank Country", _PreviewTable.Columns("Beneficiary Bank Country").Ordinal + 1, String.Format("Record: {0} Field: 'Beneficiary Bank Country' is not a valid country.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    End If
                End If

                'Beneficiary Account Country
                If row.Item("Beneficiary Country") <> "" Then
                    ' The same country check, applied to Beneficiary Country.
                    If Not HelperModule.IsValidCountry(row.Item("Beneficiary Country")) Then
                        AddValidationError("Beneficiary Country", _PreviewTable.Columns("Beneficiary Country").Ordinal + 1, String.Format("Record: {0} Field: 'Bene Country' is not a valid country.", intMappedRowNum + 1), intMappedRowNum + 1, True)
                    End If
                End If

                'Unprintable Char and invalid character checking
                Dim replaceInvalidChar As Regex = New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
                ' Two character sets are used below. replaceInvalidChar flags anything other than
                ' letters, digits, whitespace and / ? ( ) , . ' + : -. replaceInvalidChar2 allows
                ' all of those plus @ # % & * _ ; " < > ~ ` ! $ ^ [ ] { } | \ =. So any character
                ' the wide set flags is also flagged by the narrow one.
                Dim replaceInvalidChar2 As Regex = New Regex("[^-0-9A-Za-z\s@#%&*()_+;:""'<>,.?/~`!$^[{}|\\=\]]")
                Dim strAllowedChar As String = "[^0-9A-Za-z\s" & Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") & "\-\=\]]"
                Dim replaceInvalidChar3 As Regex = New Regex(strAllowedChar, RegexOptions.Compiled)

                ' Walks every configured bank field name. Each key is also used as a column name,
                ' so every key must be a column of the preview table.
                For Each mappingRefInternalField As String In TblBankFields.Keys
                    Select Case mappingRefInternalField.ToUpper
                        ' The creditor agent regulatory fields are checked with the narrow
                        ' character set, whatever the country or payment type. After this Select,
                        ' these keys still go on into the country and payment type block below.
                        Case "REGULATORY REPORTING (CREDITOR AGENT)1", "REGULATORY REPORTING (CREDITOR AGENT)2", "REGULATORY REPORTING (CREDITOR AGENT)3", _
                             "REGULATORY REPORTING (CREDITOR AGENT)4", "REGULATORY REPORTING (CREDITOR AGENT)5", "REGULATORY REPORTING (CREDITOR AGENT)6", _
                             "REGULATORY REPORTING (CREDITOR AGENT)7", "REGULATORY REPORTING (CREDITOR AGENT)8", "REGULATORY REPORTING (CREDITOR AGENT)9", _
                             "REGULATORY REPORTING (CREDITOR AGENT)10"
                            If row.Item(mappingRefInternalField).ToString().Trim().Length > 0 AndAlso replaceInvalidChar.IsMatch(row.Item(mappingRefInternalField).ToString()) Then
                                Dim err As New FileFormatError()
                                err.ColumnName = mappingRefInternalField
                                err.ColumnOrdinalNo = _PreviewTable.Columns(mappingRefInternalField).Ordinal + 1
                                err.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intMappedRowNum + 1, mappingRefInternalField)
                                err.RecordNo = intMappedRowNum + 1
                                _ValidationErrors.Add(err)
                                _ErrorAtMandatoryField = True
                            End If
                        ' A field named CONTENTS, in any case, skips every character check for
                        ' this row.
                        Case "CONTENTS"
                            'skip check
                            Continue For
                    End Select

                    ' For Book Transfer rows, and Domestic rows in Malaysia, Vietnam, Philippines,
                    ' Myanmar, India and Singapore, disallowed characters are replaced in place
                    ' instead of being reported.
                    If ((blnIsMalaysia OrElse blnIsVietnam OrElse blnIsPhilippines OrElse blnIsMyanmar OrElse blnIsIndia OrElse blnIsSingapore) AndAlso blnBookTransfer) OrElse blnLocalInternational Then
                        Select Case mappingRefInternalField.ToUpper
                            ' The End to End Identification, Email Address and Option 9 keys skip
                            ' the replacement work.
                            Case "END TO END IDENTIFICATION"
                                'skip check
                            Case "EMAIL ADDRESS"
                                'skip check
                            Case "OPTION 9"
                                'skip check
                            Case Else
                                'Payment Message To Beneficiary is filled and the first char is hyphen(-) or colon(:)
                                'If hyphen or colon, replace with space
                                If row.Item("Message To Beneficiary").ToString() <> "" Then
                                    ' ct is typed Object, so ct(x) resolves at run time to the
                                    ' StringBuilder's character indexer. This block does not
                                    ' depend on the current key, so it repeats for each key that
                                    ' reaches Case Else. After the first pass, the replaced
                                    ' positions hold spaces and later passes change nothing.
                                    Dim ct As Object = New StringBuilder(row.Item("Message To Beneficiary").ToString())
                                    For Each x As Integer In ReplaceCharLocs
                                        ' Positions in ReplaceCharLocs that lie beyond the message
                                        ' length are skipped, so a short text raises no index
                                        ' error.
                                        If x < ct.Length Then
                                            If ct(x) = "-" Or ct(x) = ":" Then
                                                ct(x) = " "
                                            End If
                                        End If
                                    Next
                                    row.Item("Message To Beneficiary") = ct
                                End If

                                '  Purpose of Remittance (Contents)
                                'The first char is hyphen(-) or colon(:)
                                'If hyphen or colon, replace with space
                                If row.Item("Purpose of Remittance (Contents)").ToString() <> "" Then ' Purpose of Remittance (Contents)
                                    Dim ct As Object = New StringBuilder(row.Item("Purpose of Remittance (Contents)").ToString())
                                    ' Only the first character of Purpose of Remittance (Contents)
                                    ' is checked, so '-ABC' becomes ' ABC' while 'A-BC' is left
                                    ' unchanged.
                                    If ct(0) = "-" Or ct(0) = ":" Then
                                        ct(0) = " "
                                    End If
                                    row.Item("Purpose of Remittance (Contents)") = ct
                                End If

                                '#49  Instruction for Debtor Agent
                                'If hyphen or colon, replace with space
                                If row.Item("Instruction for Debtor Agent").ToString() <> "" Then
                                    ' Instruction for Debtor Agent gets the same position-based
                                    ' replacement as Message To Beneficiary.
                                    Dim ct As Object = New StringBuilder(row.Item("Instruction for Debtor Agent").ToString())
                                    For Each x As Integer In ReplaceCharLocs
                                        If x < ct.Length Then
                                            If ct(x) = "-" Or ct(x) = ":" Then
                                                ct(x) = " "
                                            End If
                                        End If
                                    Next
                                    row.Item("Instruction for Debtor Agent") = ct
                                End If

                                ' & replace with "AND"
                                ' @ replace with "AT"
                                If row.Item(mappingRefInternalField).ToString().Trim().Length > 0 AndAlso replaceInvalidChar.IsMatch(row.Item(mappingRefInternalField).ToString()) Then 'replace sp char
                                    ' The order matters: '&' and '@' are turned into words before
                                    ' the remaining disallowed characters become spaces, otherwise
                                    ' they would be blanked too. 'Smith & Co @ HQ #1' becomes
                                    ' 'Smith AND Co AT HQ  1'.
                                    blnReplaceChar = True
                                    row.Item(mappingRefInternalField) = row.Item(mappingRefInternalField).ToString().Replace("&", "AND")
                                    row.Item(mappingRefInternalField) = row.Item(mappingRefInternalField).ToString().Replace("@", "AT")
                                    row.Item(mappingRefInternalField) = replaceInvalidChar.Replace(row.Item(mappingRefInternalField).ToString(), " ")
                                End If

                                If row.Item(mappingRefInternalField).ToString().Trim().Length > 0 AndAlso replaceInvalidChar2.IsMatch(row.Item(mappingRefInternalField).ToString()) Then 'replace sp char
                                    blnReplaceChar = True
                                    row.Item(mappingRefInternalField) = replaceInvalidChar2.Replace(row.Item(mappingRefInternalField).ToString(), " ")
                                End If

                                ReplacePrintableChar(row.Item(mappingRefInternalField).ToString().Trim())

                        End Select
                    ElseIf blnInternational OrElse ((blnIsThailand OrElse blnIsAustralia OrElse blnIsNewZealand) And blnBookTransfer) Then
                        ' International rows, and Domestic rows in Thailand, Australia and New
                        ' Zealand, report bad characters instead of replacing them. The listed
                        ' party, bank and message fields use the wide character set.
                        Select Case mappingRefInternalField.ToUpper
                            Case "BENEFICIARY NAME", "BENEFICIARY ADDRESS / STREET NAME", "BENEFICIARY CITY / TOWN NAME", "BENEFICIARY COUNTRY", _
                                 "BENEFICIARY POST CODE", "BENEFICIARY SUB DEPARTMENT", "BENEFICIARY DEPARTMENT", "BENEFICIARY TOWN LOCATION NAME", _
                                 "BENEFICIARY DISTRICT NAME", "BENEFICIARY COUNTRY SUB DIVISION", "BENEFICIARY COUNTRY OF RESIDENCE", "BENEFICIARY LEI", _
                                 "BENEFICIARY ACCOUNT NO.", "IBAN FLAG", _
                                 "BENEFICIARY BANK BIC", "BENEFICIARY BANK NAME", "BENEFICIARY BANK NCC", "BENEFICIARY BANK ADDRESS / STREET NAME", _
                                 "BENEFICIARY BANK CITY / TOWN NAME", "BENEFICIARY BANK COUNTRY", "BENEFICIARY BANK POST CODE", "BENEFICIARY BANK SUB DEPARTMENT", _
                                 "BENEFICIARY BANK DEPARTMENT", "BENEFICIARY BANK TOWN LOCATION NAME", "BENEFICIARY BANK DISTRICT NAME", "BENEFICIARY BANK COUNTRY SUB DIVISION", _
                                 "INTERMEDIARY BANK BIC", "INTERMEDIARY BANK NAME", "INTERMEDIARY BANK ADDRESS / STREET NAME", "INTERMEDIARY BANK CITY / TOWN NAME", _
                                 "INTERMEDIARY BANK COUNTRY", "INTERMEDIARY BANK POST CODE", "INTERMEDIARY BANK SUB DEPARTMENT", "INTERMEDIARY BANK DEPARTMENT", _
                                 "INTERMEDIARY BANK TOWN LOCATION NAME", "INTERMEDIARY BANK DISTRICT NAME", "INTERMEDIARY BANK COUNTRY SUB DIVISION", _
                                 "ULTIMATE DEBTOR NAME", "ULTIMATE DEBTOR ADDRESS / STREET NAME", "ULTIMATE DEBTOR CITY / TOWN NAME", "ULTIMATE DEBTOR COUNTRY", _
                                 "ULTIMATE DEBTOR POST CODE", "ULTIMATE DEBTOR SUB DEPARTMENT", "ULTIMATE DEBTOR DEPARTMENT", "ULTIMATE DEBTOR TOWN LOCATION NAME", _
                                 "ULTIMATE DEBTOR DISTRICT NAME", "ULTIMATE DEBTOR COUNTRY SUB DIVISION", "ULTIMATE DEBTOR COUNTRY OF RESIDENCE", "ULTIMATE DEBTOR LEI", _
                                 "ULTIMATE CREDITOR NAME", "ULTIMATE CREDITOR ADDRESS / STREET NAME", "ULTIMATE CREDITOR CITY / TOWN NAME", "ULTIMATE CREDITOR COUNTRY", _
                                 "ULTIMATE CREDITOR POST CODE", "ULTIMATE CREDITOR SUB DEPARTMENT", "ULTIMATE CREDITOR DEPARTMENT", "ULTIMATE CREDITOR TOWN LOCATION NAME", _
                                 "ULTIMATE CREDITOR DISTRICT NAME", "ULTIMATE CREDITOR COUNTRY SUB DIVISION", "ULTIMATE CREDITOR COUNTRY OF RESIDENCE", _
                                 "MESSAGE TO BENEFICIARY"
                                ' A field is flagged only when it is non-blank after trimming,
                                ' while the character test runs on the untrimmed text. Spaces are
                                ' whitespace and allowed in either case.
                                If row.Item(mappingRefInternalField).ToString().Trim().Length > 0 AndAlso replaceInvalidChar2.IsMatch(row.Item(mappingRefInternalField).ToString()) Then
                                    Dim err As New FileFormatError()
                                    err.ColumnName = mappingRefInternalField
                                    err.ColumnOrdinalNo = _PreviewTable.Columns(mappingRefInternalField).Ordinal + 1
                                    err.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intMappedRowNum + 1, mappingRefInternalField)
                                    err.RecordNo = intMappedRowNum + 1
                                    _ValidationErrors.Add(err)
                                    _ErrorAtMandatoryField = True
                                End If
                            Case "INSTRUCTION FOR DEBTOR AGENT", "PURPOSE OF REMITTANCE (CONTENTS)"
                                ' These two fields are tested with both sets. Anything the wide
                                ' set flags is also flagged by the narrow one, so the result is
                                ' the same as the narrow test alone, and '@' or '&' here is an
                                ' error.
                                If row.Item(mappingRefInternalField).ToString().Trim().Length > 0 AndAlso (replaceInvalidChar2.IsMatch(row.Item(mappingRefInternalField).ToString()) OrElse replaceInvalidChar.IsMatch(row.Item(mappingRefInternalField).ToString())) Then
                                    Dim err As New FileFormatError()
                                    err.ColumnName = mappingRefInternalField
                                    err.ColumnOrdinalNo = _PreviewTable.Columns(mappingRefInternalField).Ordinal + 1
                                    err.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", intMappedRowNum + 1, mappingRefInternalField)
                                    err.RecordNo = intMappedRowNum + 1
                                    _ValidationErrors.Add(err)
                                    _ErrorAtMandatoryField = True
                                End If
                            Case Else
                                ' All other fields are tested only with
                                ' HelperModule.ContainsNonPrintableChar on the trimmed value.
                                If HelperModule.ContainsNonPrintableChar(row.Item(mappingRefInternalField).ToString().Trim()) Then
                                    Dim err As New FileFormatError()
                                    err.ColumnName = mappingRefInternalField
                                    err.ColumnOrdinalNo = _PreviewTable.Columns(mappingRefInternalField).Ordinal + 1
                                    err.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", intMappedRowNum + 1, mappingRefInternalField)
                                    err.RecordNo = intMappedRowNum + 1
                                    _ValidationErrors.Add(err)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select
                    Else
                        ' Rows in neither group above get the narrow-set test on every field.
                        ' Examples are a payment type outside the three known ones, or a Domestic
                        ' row in an unrecognised country.
                        Select Case mappingRefInternalField.ToUpper
                            ' Option 10 is never checked in this branch, for any country.
                            Case "OPTION 10"
                                If HelperModule.GCMSPLUSISOCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                    'skip check
                                End If
                            Case Else
                                ' Although the message says Warning, the entry is added like the
                                ' other errors and sets _ErrorAtMandatoryField.
                                If row.Item(mappingRefInternalField).ToString().Trim().Length > 0 AndAlso replaceInvalidChar.IsMatch(row.Item(mappingRefInternalField).ToString()) Then
                                    Dim err As New FileFormatError()
                                    err.ColumnName = mappingRefInternalField
                                    err.ColumnOrdinalNo = _PreviewTable.Columns(mappingRefInternalField).Ordinal + 1
                                    err.Description = String.Format("Record: {0} Field: '{1}' contains invalid character (Warning).", intMappedRowNum + 1, mappingRefInternalField)
                                    err.RecordNo = intMappedRowNum + 1
                                    _ValidationErrors.Add(err)
                                    _ErrorAtMandatoryField = True
                                End If

                        End Select
                    End If
                Next
                ' Incremented after all checks of the row, so every message for this row used the
                ' same record number. The Continue For above advances only the inner field loop,
                ' so it never skips this step.
                intMappedRowNum += 1
            Next

            ' The notice appears once for the whole file, not once per row.
            If blnReplaceChar Then
                ' Malaysia, Singapore, Philippines, India (which includes Indonesia through the
                ' India flag) and Vietnam get the Domestic/Book Transfer wording. Australia, New
                ' Zealand and Thailand get the Book Transfer wording. Any other country, Myanmar
                ' included, shows no notice even when replacements were made.
                If blnIsMalaysia OrElse blnIsMalaysia OrElse blnIsSingapore OrElse blnIsPhilippines OrElse blnIsIndia OrElse blnIsVietnam Then
                    MessageBox.Show("Unpermitted characters were detected for Domestic Transfer and/or Book Transfer.  For '@' and '&',  it is replaced with AT and AND respectively. For others, it is replaced with a space.", "COMSUITE Conversion Tool", MessageBoxButtons.OK)
                ElseIf blnIsAustralia OrElse blnIsNewZealand OrElse blnIsThailand Then
                    MessageBox.Show("Unpermitted characters were detected for Book Transfer.  For '@' and '&',  it is replaced with AT and AND respectively. For others, it is replaced with a space.", "COMSUITE Conversion Tool", MessageBoxButtons.OK)
                End If
            End If

        Catch ex As OverflowException
            ' Any OverflowException raised while validating, from any check, is rethrown with the
            ' IBAN prefix. Only the message text is carried over, not the caught exception itself.
            Throw New Exception("Error on IBAN Validation : " & ex.Message.ToString)
        Catch ex As Exception
            ' All other exceptions, including those from missing columns, are rethrown as a plain
            ' Exception carrying a general prefix and the caught message.
            Throw New Exception("Error on validation : " & ex.Message.ToString)
        End Try
    End Sub

#End Region
#End Region

End Class
