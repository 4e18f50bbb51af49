' Turns a table of custom-duty payment rows into pipe-delimited text: a header line built from the
' first row, then one detail line per record, optionally split into files of 5000 records and
' encrypted through an external program. The class cleans and validates fields, scales and rounds
' amounts by currency, can merge rows that share group-by values, and writes the files. Every step
' works on the shared _PreviewTable, whose row 0 carries both the header columns and the first
' record. Field lengths and allowed values come from TblBankFields. GenerateFile depends on the
' _Header line that GenerateHeader builds, and GenerateConsolidatedData reruns formatting, header
' and validation steps after merging.
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.IO
Imports ZALVALIX.MAGIC.MasterTemplate

''' <summary>
''' Header columns are read and written only on row 0, while record columns are processed on every
''' row. Removing or reordering rows therefore changes which values form the header.
''' </summary>
Public Class OmakaseCustomDuty
    Inherits BaseFileFormat

    ''' <summary>
    ''' Names the column that is rounded per record, summed into the header total, merged during
    ''' consolidation and checked again in ConversionValidation.
    ''' </summary>
    Private Shared _amountFieldName As String = "Transaction Amount"
    ''' <summary>
    ''' The order here is the order of the header line built in GenerateHeader. GenerateFile later
    ''' rewrites header parts by position: index 4 is No. of Record, 6 is Total Amount and 10 is
    ''' Confidential Password. Reordering these entries would make GenerateFile overwrite the wrong
    ''' values.
    ''' </summary>
    Private Shared _headerfields() As String = {"File Type-H", "Customer ID", "Settlement A/C No.", "Value Date", "No. of Record",
                                             "Currency-H", "Total Amount", "Debit Type", "Transaction Code",
                                             "Confidential Flag", "Confidential Password",
                                             "Notification Method", "Applicant Email Address", "Applicant Mobile No."}
    ''' <summary>
    ''' Fields offered for grouping during consolidation. The list is identical to the reference
    ''' list except for the extra Consolidate Field, which GenerateConsolidatedData treats specially
    ''' when it is the only group-by field.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"File Type-D", "Entry Number", "Transaction Type", "Currency-D", "Transaction Amount",
                                             "Challan No", "IE Code", "Bill of Entry No", "Custom Duty Payer Name", "Block No",
                                             "Name of Premise", "Street", "Area", "City", "State Code", "State Name", "PIN",
                                             "Telephone No", "Customer Reference", "Contact Person Name", "Contact Telephone No",
                                             "Commission Charge To", "Port Code", "Port Name", "Port State", "Consolidate Field"}
    ''' <summary>
    ''' Fields whose values may be joined with commas into a consolidated row. RefValues in
    ''' GenerateConsolidatedData has slots for positions 0 to 25, enough for the 25 entries here.
    ''' </summary>
    Private Shared _validreferenceFields() As String = {"File Type-D", "Entry Number", "Transaction Type", "Currency-D", "Transaction Amount",
                                             "Challan No", "IE Code", "Bill of Entry No", "Custom Duty Payer Name", "Block No",
                                             "Name of Premise", "Street", "Area", "City", "State Code", "State Name", "PIN",
                                             "Telephone No", "Customer Reference", "Contact Person Name", "Contact Telephone No",
                                             "Commission Charge To", "Port Code", "Port Name", "Port State"}
    ''' <summary>
    ''' Holds the same 25 record fields as the reference list and no header field. It is exposed
    ''' publicly through EditableFields.
    ''' </summary>
    Private Shared _editableFields() As String = {
                                             "File Type-D", "Entry Number", "Transaction Type", "Currency-D", "Transaction Amount",
                                             "Challan No", "IE Code", "Bill of Entry No", "Custom Duty Payer Name", "Block No",
                                             "Name of Premise", "Street", "Area", "City", "State Code", "State Name", "PIN",
                                             "Telephone No", "Customer Reference", "Contact Person Name", "Contact Telephone No",
                                             "Commission Charge To", "Port Code", "Port Name", "Port State"}
    ''' <summary>
    ''' These eleven free-text fields are exactly the ones that Validate cleans of non-printable
    ''' characters instead of rejecting, and the ones that ReplaceSWIFTCharacters rewrites.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {
                                             "Custom Duty Payer Name", "Block No",
                                             "Name of Premise", "Street", "Area", "City", "State Name",
                                              "Customer Reference",
                                             "Contact Person Name", "Port Name", "Port State"}

    ''' <summary>
    ''' Shared, so one setting applies to every instance in the process. When True, GenerateFile
    ''' splits output into files of at most 5000 records each.
    ''' </summary>
    Private Shared _splitFile As Boolean = False

    Protected Overrides ReadOnly Property AutoTrimmableFields As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    Public Shared ReadOnly Property EditableFields As String()
        Get
            Return _editableFields
        End Get
    End Property
    Protected Overrides ReadOnly Property AmountFieldName As String
        Get
            Return _amountFieldName
        End Get
    End Property
    ''' <summary>
    ''' FileFormatName and the shared OutputFormatString return the same identifier, so the format
    ''' has the same name whether it is asked through an instance or through the type.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName As String
        Get
            Return OutputFormatString()
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidGroupByFields As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidReferenceFields As String()
        Get
            Return _validreferenceFields
        End Get
    End Property
    Public Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(value As Boolean)
            _splitFile = value
        End Set
    End Property
    Public Shared Function OutputFormatString() As String
        Return "OMACustomDuty"
    End Function

    ''' <summary>
    ''' Stamps every row, not just the header row, with ValueDate as day, month and four-digit year
    ''' with no separators. It uses enUSCulture so the digits do not depend on the machine's
    ''' culture. Validate later reads this column with the template's DateFormat.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each row As DataRow In _PreviewTable.Rows
                row("Value Date") = ValueDate.ToString("ddMMyyyy", HelperModule.enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure, such as a missing Value Date column, is rethrown as a MagicException
            ' carrying the original message.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Prepares records and header totals for output. Each record gets a fixed type code and a
    ''' running five-digit entry number, and its amount is scaled and rounded by currency. Row 0
    ''' then receives header totals summed from the rounded record amounts. ArithmeticException and
    ''' FormatException are caught separately so the error reports the record number reached.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim total As Decimal = 0
        Dim RecordNo As Integer = 0

        Try
            For Each row As DataRow In _PreviewTable.Rows
                RecordNo += 1
                row("File Type-D") = "PCD2"
                ' The format 0000# pads to five digits, so the third row gets 00003. Numbers above
                ' 99999 print with more digits rather than being cut.
                row("Entry Number") = RecordNo.ToString("0000#")

                If row("Transaction Amount").ToString <> String.Empty Then
                    ' Amounts not already in major units are treated as minor-unit integers and
                    ' divided by 100; for example, 12345 becomes 123.45 before rounding. An empty
                    ' amount skips this block but still reaches the total line below.
                    If Not _DataModel.IsAmountInDollars Then
                        row("Transaction Amount") = Convert.ToDecimal(row("Transaction Amount").ToString) / 100
                    End If

                    ' Decimal places depend on the row's own currency: three for BHD, KWD, OMR and
                    ' TND, none for TWD, JPY, KRW, VND and CLP, and two otherwise. The
                    ' zero-decimal branch uses Math.Round's default banker's rounding, so 2.5
                    ' becomes 2. The other branches round away from zero, so 1.2345 becomes 1.235.
                    ' Each result is stored back as a string.
                    Select Case row("Currency-D").ToString.ToUpper
                        Case "BHD", "KWD", "OMR", "TND"
                            row("Transaction Amount") = Math.Round((Convert.ToDecimal(row("Transaction Amount").ToString)), 3, MidpointRounding.AwayFromZero).ToString("##########0.000")
                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            row("Transaction Amount") = Math.Round((Convert.ToDecimal(row("Transaction Amount").ToString)), 0).ToString("###########0")
                        Case Else
                            row("Transaction Amount") = Math.Round((Convert.ToDecimal(row("Transaction Amount").ToString)), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                    End Select

                End If

                ' A one-character State Code is left-padded with a zero, so 7 becomes 07 and can
                ' satisfy the exact-two-character rule in Validate.
                If row("State Code").ToString.Trim <> String.Empty And row("State Code").ToString.Trim.Length < 2 Then
                    row("State Code") = row("State Code").ToString.PadLeft(2, "0"c)
                End If
                ' The total adds up the rounded strings just written, so the header total equals
                ' the sum of the printed record amounts. An empty amount reaches Convert.ToDecimal
                ' here and raises FormatException, which is reported against the current RecordNo.
                total += Convert.ToDecimal(row("Transaction Amount").ToString)
            Next

            ' If the table has no rows, Rows(0) throws and the final catch rethrows the error as a
            ' general Exception. Currency-H is copied from the first record's currency, which
            ' Validate then requires every record to share.
            _PreviewTable.Rows(0).Item("File Type-H") = "HEAD"
            _PreviewTable.Rows(0).Item("Currency-H") = _PreviewTable.Rows(0).Item("Currency-D")
            ' The record count is the full row count padded to five digits; for example, 42 rows
            ' give 00042.
            _PreviewTable.Rows(0).Item("No. of Record") = _PreviewTable.Rows.Count.ToString("0000#")
            _PreviewTable.Rows(0).Item("Total Amount") = total

            ' The header total is rounded again with the same currency rules, but keyed on
            ' Currency-H. The format masks differ only in the number of optional # placeholders,
            ' which does not limit the digits printed.
            Select Case _PreviewTable.Rows(0)("Currency-H").ToString.ToUpper
                Case "BHD", "KWD", "OMR", "TND"
                    _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 3, MidpointRounding.AwayFromZero).ToString("################0.000")
                Case "TWD", "JPY", "KRW", "VND", "CLP"
                    _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 0).ToString("#################0")
                Case Else
                    _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")
            End Select

            ' A numeric Transaction Code is normalised to five digits through Val, so 12 becomes
            ' 00012. A non-numeric value is left unchanged for Validate to report.
            If _PreviewTable.Rows(0)("Transaction Code").ToString.Trim <> String.Empty And IsNumeric(_PreviewTable.Rows(0)("Transaction Code").ToString) Then
                _PreviewTable.Rows(0)("Transaction Code") = Val(_PreviewTable.Rows(0)("Transaction Code")).ToString("0000#")
            End If

            ' An empty Debit Type defaults to 1 before Validate checks it against the template's
            ' allowed list.
            If _PreviewTable.Rows(0)("Debit Type").ToString.Trim = "" Then
                _PreviewTable.Rows(0)("Debit Type") = "1"
            End If

            'remove comma and replace with semicolon for Applicant Email Address
            _PreviewTable.Rows(0)("Applicant Email Address") = _PreviewTable.Rows(0)("Applicant Email Address").ToString.Replace(",", ";")

        Catch ex As ArithmeticException
            ' The MsgReader templates are filled with the row label, the 1-based record number
            ' reached and the field name. ArithmeticException covers overflow in the decimal work,
            ' and FormatException covers amounts that are not numbers.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", RecordNo, "Transaction Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", RecordNo, "Transaction Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same work as GenerateOutputFormat, except that amounts are never divided by 100 and
    ''' the Applicant Email Address separators are left unchanged. Neither of the two is called from
    ''' within this class.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim total As Decimal = 0
        Dim RecordNo As Integer = 0

        Try
            For Each row As DataRow In _PreviewTable.Rows
                RecordNo += 1
                row("File Type-D") = "PCD2"
                row("Entry Number") = RecordNo.ToString("0000#")

                If row("Transaction Amount").ToString <> String.Empty Then
                    Select Case row("Currency-D").ToString.ToUpper
                        Case "BHD", "KWD", "OMR", "TND"
                            row("Transaction Amount") = Math.Round((Convert.ToDecimal(row("Transaction Amount").ToString)), 3, MidpointRounding.AwayFromZero).ToString("##########0.000")
                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            row("Transaction Amount") = Math.Round((Convert.ToDecimal(row("Transaction Amount").ToString)), 0).ToString("###########0")
                        Case Else
                            row("Transaction Amount") = Math.Round((Convert.ToDecimal(row("Transaction Amount").ToString)), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                    End Select

                End If

                If row("State Code").ToString.Trim <> String.Empty And row("State Code").ToString.Trim.Length < 2 Then
                    row("State Code") = row("State Code").ToString.PadLeft(2, "0"c)
                End If
                total += Convert.ToDecimal(row("Transaction Amount").ToString)
            Next

            _PreviewTable.Rows(0).Item("File Type-H") = "HEAD"
            _PreviewTable.Rows(0).Item("Currency-H") = _PreviewTable.Rows(0).Item("Currency-D")
            _PreviewTable.Rows(0).Item("No. of Record") = _PreviewTable.Rows.Count.ToString("0000#")
            _PreviewTable.Rows(0).Item("Total Amount") = total

            Select Case _PreviewTable.Rows(0)("Currency-H").ToString.ToUpper
                Case "BHD", "KWD", "OMR", "TND"
                    _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 3, MidpointRounding.AwayFromZero).ToString("################0.000")
                Case "TWD", "JPY", "KRW", "VND", "CLP"
                    _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 0).ToString("#################0")
                Case Else
                    _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")
            End Select

            If _PreviewTable.Rows(0)("Transaction Code").ToString.Trim <> String.Empty And IsNumeric(_PreviewTable.Rows(0)("Transaction Code").ToString) Then
                _PreviewTable.Rows(0)("Transaction Code") = Val(_PreviewTable.Rows(0)("Transaction Code")).ToString("0000#")
            End If

            If _PreviewTable.Rows(0)("Debit Type").ToString.Trim = "" Then
                _PreviewTable.Rows(0)("Debit Type") = "1"
            End If

        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", RecordNo, "Transaction Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", RecordNo, "Transaction Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Compares each record field's string length with its template DataLength and adds one error
    ''' per over-long cell, numbering records from 1. Columns below ordinal 14 are skipped here;
    ''' GenerateHeader checks header field lengths on row 0.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim recordCount As Integer = 0
        Dim validationErr As FileFormatError
        Try
            For Each row As DataRow In _PreviewTable.Rows
                For Each key As String In TblBankFields.Keys
                    'Only record fields (ordinal 14 onwards) are checked here
                    If _PreviewTable.Columns(key).Ordinal >= 14 Then
                        ' DataLength.Value throws if a field has no length set. That exception,
                        ' like any other here, is rethrown as MagicException.
                        If row(key).ToString.Length > TblBankFields(key).DataLength.Value Then
                            validationErr = New FileFormatError
                            validationErr.ColumnName = key
                            validationErr.ColumnOrdinalNo = _PreviewTable.Columns(key).Ordinal + 1
                            validationErr.Description = String.Format(MsgReader.GetString("E09020050"), "Record", recordCount + 1, key, TblBankFields(key).DataLength.Value)
                            validationErr.RecordNo = recordCount + 1
                            _ValidationErrors.Add(validationErr)
                            ' An over-long value still adds an error, but _ErrorAtMandatoryField
                            ' is set only when IsAutoTrimmable reports that the field cannot be
                            ' trimmed.
                            If Not IsAutoTrimmable(key) Then
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next
                recordCount += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Header checks run once on row 0, and record checks run on every row, including row 0.
    ''' Besides reporting errors, this method rewrites several free-text fields in place, replacing
    ''' disallowed characters with spaces, so running it changes the data it validates. The last
    ''' argument to AddValidationError is True everywhere except for a non-positive amount on
    ''' unconsolidated data.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim regexCheckNum As New Regex("[^0-9]", RegexOptions.Compiled) ' To check that text is numeric
        ' Each pattern is a negated character class, so IsMatch is true when the text holds at
        ' least one character outside the allowed set. An empty value never matches and passes
        ' these checks, which leaves emptiness to ValidateMandatoryFields.
        Dim regexCheckAlphaNumPositive As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Dim regexCheckAlphaNumSpaceHyphen As New Regex("[^0-9A-Za-z\-\s]", RegexOptions.Compiled)
        ' An address must start with a letter, followed by letters, digits, underscore, dot or
        ' hyphen. It then needs one @ and a non-empty domain made of the same characters. No dot
        ' is required after the @.
        Dim regexEmailCheck As New Regex("^([A-Za-z]{1}([0-9A-Za-z_.\-]*))(@)([0-9A-Za-z_.\-]+)$", RegexOptions.Compiled) '2014 Release - DUTY, TAX and AEO
        Dim recordCount As Integer = 0
        ' AHDAEOAcc receives a three-character code that is passed to IsBankHoliday. defaultCcy is
        ' set to the first record's Currency-D and used as the reference for every record.
        Dim AHDAEOAcc As String = ""
        Dim AC As String = ""
        Dim regexCheckNameFields As New Regex("[^0-9A-Za-z\&\s]", RegexOptions.Compiled)
        Dim regexCheckPaymentFileRef As New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled) '2016 Release
        Dim defaultCcy As String = ""
        Dim DecValue As Decimal = 0

        Try
            For Each row As DataRow In _PreviewTable.Rows

                '****** Header validation starts ******
                If recordCount = 0 Then
                    If regexCheckNum.IsMatch(row("Customer ID").ToString) Then
                        AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), recordCount, True)
                    End If

                    If row("Customer ID").ToString.Trim.Length <> 8 Then
                        AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Header", "", "Customer ID", "8"), recordCount, True)
                    End If

                    ' A 19-character account is split in two. The first 16 characters must be
                    ' digits, and the 3-character suffix must match one of the comma-separated
                    ' currencies in the Currency-H template default, ignoring case. For example,
                    ' 16 digits followed by inr passes if INR is listed. If the default list is
                    ' empty, the suffix is not checked. Any other length except exactly 8 is
                    ' rejected.
                    If row("Settlement A/C No.").ToString.Trim.Length = 19 Then
                        AC = row("Settlement A/C No.").ToString.Substring(0, 16)
                        If regexCheckNum.IsMatch(AC) Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 1, String.Format("Header: Field: '{0}' is invalid. The first 16 characters must be numeric.", "Settlement A/C No."), recordCount, True)
                        End If

                        AC = row("Settlement A/C No.").ToString.Substring(16)
                        Dim ccyMatch As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue) Then
                            If TblBankFields("Currency-H").DefaultValue.Length > 0 Then
                                For Each singleCcy As String In TblBankFields("Currency-H").DefaultValue.Split(","c)
                                    If AC.Equals(singleCcy, System.StringComparison.InvariantCultureIgnoreCase) Then
                                        ccyMatch = True
                                        Exit For
                                    End If
                                Next

                                If ccyMatch = False Then
                                    Dim validationErr As New FileFormatError
                                    validationErr.ColumnName = "Settlement A/C No."
                                    validationErr.ColumnOrdinalNo = _PreviewTable.Columns("Settlement A/C No.").Ordinal + 1
                                    validationErr.Description = String.Format("Header: Field: '{0}' currency is invalid.", "Settlement A/C No.")
                                    validationErr.RecordNo = recordCount
                                    _ValidationErrors.Add(validationErr)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    ElseIf row("Settlement A/C No.").ToString.Trim.Length <> 8 Then
                        AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Settlement A/C No."), recordCount, True)
                    End If

                    Dim _nowDate As Date
                    ' The first call's result decides whether a format error is reported. The
                    ' second call supplies _nowDate, which must lie between today and 20 calendar
                    ' days ahead.
                    If Not IsDateDataType(row("Value Date").ToString, TblBankFields("Value Date").DateFormat, False) Then
                        AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09030060"), "Header", "", "Value Date", TblBankFields("Value Date").DateFormat), recordCount, True)
                    Else
                        If IsDateDataType(row("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, _nowDate, True) Then
                            ' Both ends of the range are inclusive: today and today plus 20 days
                            ' pass, while yesterday or today plus 21 days fail.
                            If _nowDate < Date.Today Or _nowDate > Date.Today.AddDays(20) Then
                                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must be greater than or equal to today's date and within 20 calendar days from Current Date.", "Header", "", "Value Date"), recordCount, True)
                            End If
                        End If

                        '20100416 - No value date on Sunday
                        '2012/06/20 - Check Bank Holiday
                        If Weekday(_nowDate) = vbSunday Then
                            ' A Sunday is reported here and skips the bank-holiday lookup, because
                            ' that lookup sits in the Else branch.
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{2} must not be Sunday", "Header", "", "Value Date"), recordCount, True)
                        Else
                            '2014 Release - DUTY, TAX and AEO - start
                            If row("Settlement A/C No.").ToString.Trim.Length > 8 Then
                                ' When the account is longer than 8 characters, the holiday code
                                ' comes from it. An account starting with 6 uses its first three
                                ' characters, and one starting with 3 uses characters two to four,
                                ' so 3123... gives 123. Any other first character leaves the code
                                ' empty. Accounts of 8 characters or fewer take the first three
                                ' characters of the Holidays URL column instead, if it has that
                                ' many.
                                If row("Settlement A/C No.").ToString.StartsWith("6") Then
                                    AHDAEOAcc = row("Settlement A/C No.").ToString.Substring(0, 3)
                                ElseIf row("Settlement A/C No.").ToString.StartsWith("3") Then
                                    AHDAEOAcc = row("Settlement A/C No.").ToString.Substring(1, 3)
                                End If
                            Else
                                If row("Holidays URL").ToString.Trim.Length >= 3 Then
                                    AHDAEOAcc = row("Holidays URL").ToString.Substring(0, 3)
                                End If
                            End If
                            ' The holiday lookup runs only when BKHDAYSelection equals 2.
                            ' Otherwise bank holidays are not checked here.
                            If BKHDAYSelection = 2 Then
                                If IsBankHoliday(_nowDate, AHDAEOAcc) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Header", "", "Value Date"), recordCount, True)
                                End If
                            End If
                            '2014 Release - DUTY, TAX and AEO - end

                        End If
                    End If

                    '*** Currency Checking'
                    If row("Currency-H").ToString <> String.Empty Then

                        ' The same allowed-currency list is checked again for Currency-H itself,
                        ' ignoring case. An empty Currency-H skips this check and is reported by
                        ' ValidateMandatoryFields instead.
                        Dim ccyMatch As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue) Then
                            If TblBankFields("Currency-H").DefaultValue.Length > 0 Then
                                For Each singleCcy As String In TblBankFields("Currency-H").DefaultValue.Split(","c)
                                    If row("Currency-H").ToString.Equals(singleCcy, System.StringComparison.InvariantCultureIgnoreCase) Then
                                        ccyMatch = True
                                        Exit For
                                    End If
                                Next

                                If ccyMatch = False Then
                                    Dim validationErr As New FileFormatError
                                    validationErr.ColumnName = "Currency-H"
                                    validationErr.ColumnOrdinalNo = _PreviewTable.Columns("Currency-H").Ordinal + 1
                                    validationErr.Description = String.Format("Header: Field: '{0}' is not a valid 'Currency'.", "Currency-H")
                                    validationErr.RecordNo = recordCount
                                    _ValidationErrors.Add(validationErr)
                                    _ErrorAtMandatoryField = True

                                End If
                            End If
                        End If
                    End If

                    ' IndexOf returns the number of characters before the first dot, so a total
                    ' with 19 or more characters before the dot fails. A total without a dot gives
                    ' -1 and is not length-checked here.
                    If row("Total Amount").ToString.IndexOf(".") > 18 Then
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 18 integers.", "Header", "", "Total Amount"), recordCount, True)
                    End If

                    If row("Debit Type").ToString <> String.Empty Then
                        Dim dtypeMatch As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields("Debit Type").DefaultValue) Then
                            If TblBankFields("Debit Type").DefaultValue.Length > 0 Then
                                For Each singledtype As String In TblBankFields("Debit Type").DefaultValue.Split(","c)
                                    ' Unlike the other list checks, Debit Type matching is
                                    ' case-sensitive. Its allowed values come from that field's
                                    ' template default.
                                    If row("Debit Type").ToString.Equals(singledtype) Then
                                        dtypeMatch = True
                                        Exit For
                                    End If
                                Next
                                If dtypeMatch = False Then
                                    Dim validationErr As New FileFormatError
                                    validationErr.ColumnName = "Debit Type"
                                    validationErr.ColumnOrdinalNo = _PreviewTable.Columns("Debit Type").Ordinal + 1
                                    validationErr.Description = String.Format("Header: Field: '{0}' is not a valid '{0}'.", "Debit Type")
                                    validationErr.RecordNo = recordCount
                                    _ValidationErrors.Add(validationErr)
                                    _ErrorAtMandatoryField = True

                                End If
                            End If
                        End If
                    End If

                    If regexCheckNum.IsMatch(row("Transaction Code").ToString) Then
                        AddValidationError("Transaction Code", _PreviewTable.Columns("Transaction Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Transaction Code"), recordCount, True)
                    End If

                    ' The flag must be exactly 0 or 1. The numeric check and this one can both
                    ' fire on the same value; for example, A adds two errors.
                    If regexCheckNum.IsMatch(row("Confidential Flag").ToString) Then
                        AddValidationError("Confidential Flag", _PreviewTable.Columns("Confidential Flag").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Confidential Flag"), recordCount, True)
                    End If

                    If row("Confidential Flag").ToString <> "1" AndAlso row("Confidential Flag").ToString <> "0" Then
                        AddValidationError("Confidential Flag", _PreviewTable.Columns("Confidential Flag").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Confidential Flag"), recordCount, True)
                    End If

                    ' With the flag at 1, the password must be present and have at least four
                    ' characters after trimming. An empty password therefore adds both this error
                    ' and the length error below. For example, abc fails the length rule. The
                    ' no-space rule, which ab cd fails, applies whatever the flag is.
                    If row("Confidential Flag").ToString = "1" And row("Confidential Password").ToString.Trim = "" Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Confidential Password", "'Confidential Flag' is 1"), recordCount, True)
                    End If

                    If row("Confidential Password").ToString.Contains(" ") Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 1, String.Format("{0}: Field '{1}' does not allow 'space' in data.", "Header", "Confidential Password"), recordCount, True)
                    End If

                    If row("Confidential Flag").ToString = "1" And row("Confidential Password").ToString.Trim.Length < 4 Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 1, String.Format("{0}: Field '{1}' must contain at least four characters.", "Header", "Confidential Password"), recordCount, True)
                    End If

                    ' Notification Method must match one of the template's allowed values,
                    ' ignoring case. EML then requires an email address, and SMS requires a mobile
                    ' number.
                    If row("Notification Method").ToString <> String.Empty Then
                        Dim AEONotMatch As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields("Notification Method").DefaultValue) Then
                            If TblBankFields("Notification Method").DefaultValue.Length > 0 Then
                                For Each singleAEO As String In TblBankFields("Notification Method").DefaultValue.Split(","c)
                                    If row("Notification Method").ToString.Equals(singleAEO, System.StringComparison.InvariantCultureIgnoreCase) Then
                                        AEONotMatch = True
                                        Exit For
                                    End If
                                Next
                                If AEONotMatch = False Then
                                    Dim validationErr As New FileFormatError
                                    validationErr.ColumnName = "Notification Method"
                                    validationErr.ColumnOrdinalNo = _PreviewTable.Columns("Notification Method").Ordinal + 1
                                    validationErr.Description = String.Format("Header: Field: '{0}' is not a valid '{0}'.", "Notification Method")
                                    validationErr.RecordNo = recordCount
                                    _ValidationErrors.Add(validationErr)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If

                    If row("Notification Method").ToString.ToUpper = "EML" And row("Applicant Email Address").ToString.Trim = "" Then
                        AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Applicant Email Address", "'Notification Method' is 'EML'"), recordCount, True)
                    End If

                    ' Split returns one more part than there are separators, so a length above 2
                    ' means three or more addresses; for example, a;b;c gives three parts and is
                    ' rejected.
                    If row("Applicant Email Address") <> "" Then
                        '1. Check count of email address
                        If row("Applicant Email Address").ToString.Split(","c).Length > 2 OrElse row("Applicant Email Address").ToString.Split(";"c).Length > 2 Then
                            AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' allows maximum two email addresses.", "Header", "", "Applicant Email Address"), recordCount, True)
                        ElseIf (row("Applicant Email Address").ToString.Split(";"c).Length > 1) Or (row("Applicant Email Address").ToString.Split(","c).Length > 1) Then
                            '2. Check semicolon correctly separated
                            For Each emailadd As String In row("Applicant Email Address").ToString.Split(";"c)
                                ' Two addresses are checked by splitting on semicolons only, so
                                ' each part must match the pattern and contain no doubled @. A
                                ' comma-joined pair stays one part and is matched as a single
                                ' address.
                                If Not regexEmailCheck.IsMatch(emailadd.Trim) OrElse emailadd.IndexOf("@@") > 0 Then
                                    AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Header", "", "Applicant Email Address"), recordCount, True)
                                    Exit For
                                End If
                            Next
                        Else
                            '3. Check email correctly formatted
                            If Not regexEmailCheck.IsMatch(row("Applicant Email Address").ToString.Trim) OrElse row("Applicant Email Address").ToString.IndexOf("@@") > 0 Then
                                AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Header", "", "Applicant Email Address"), recordCount, True)
                            End If
                        End If
                    End If

                    If row("Notification Method").ToString.ToUpper = "SMS" And row("Applicant Mobile No.").ToString.Trim = "" Then
                        AddValidationError("Applicant Mobile No.", _PreviewTable.Columns("Applicant Mobile No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Applicant Mobile No.", "'Notification Method' is 'SMS'"), recordCount, True)
                    End If

                    ' The mobile number may be empty here, but when given it must contain digits
                    ' only.
                    If regexCheckNum.IsMatch(row("Applicant Mobile No.").ToString) Then
                        AddValidationError("Applicant Mobile No.", _PreviewTable.Columns("Applicant Mobile No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Applicant Mobile No."), recordCount, True)
                    End If
                    ' The first record's currency becomes the reference for every record's
                    ' Currency-D check below, including row 0's own.
                    defaultCcy = row("Currency-D").ToString

                End If '***** Header validation end *****'

                '******************* RECORD Validation Start ********************
                If row("Transaction Type").ToString.Trim <> "" Then
                    ' Transaction Type must be one of the template's comma-separated defaults,
                    ' ignoring case. An empty value is left to ValidateMandatoryFields.
                    Dim TransactionTypeMatch As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Transaction Type").DefaultValue) Then
                        If TblBankFields("Transaction Type").DefaultValue.Length > 0 Then
                            For Each singleTranType As String In TblBankFields("Transaction Type").DefaultValue.Split(","c)
                                If row("Transaction Type").ToString.Equals(singleTranType, System.StringComparison.InvariantCultureIgnoreCase) Then
                                    TransactionTypeMatch = True
                                    Exit For
                                End If
                            Next

                            If TransactionTypeMatch = False Then
                                AddValidationError("Transaction Type", _PreviewTable.Columns("Transaction Type").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' is invalid.", "Record", recordCount + 1, "Transaction Type"), recordCount + 1, True)
                            End If
                        End If
                    End If
                End If

                If row("Currency-D").ToString <> String.Empty Then
                    Dim ccyMatch As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Currency-D").DefaultValue) Then
                        If TblBankFields("Currency-D").DefaultValue.Length > 0 Then
                            For Each singleCcy As String In TblBankFields("Currency-D").DefaultValue.Split(","c)
                                If row("Currency-D").ToString.Equals(singleCcy, System.StringComparison.InvariantCultureIgnoreCase) Then
                                    ccyMatch = True
                                    Exit For
                                End If
                            Next

                            If ccyMatch = False Then
                                Dim validationErr As New FileFormatError
                                validationErr.ColumnName = "Currency-D"
                                validationErr.ColumnOrdinalNo = _PreviewTable.Columns("Currency-D").Ordinal + 1
                                validationErr.Description = String.Format("{0}: {1} Field: '{2}' is not a valid 'Currency'.", "Record", recordCount + 1, "Currency-D")
                                validationErr.RecordNo = recordCount + 1
                                _ValidationErrors.Add(validationErr)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' This comparison is case-sensitive. For example, usd on one row against USD
                    ' on the first row is reported, even though both pass the list check above.
                    If Not row("Currency-D").ToString.Equals(defaultCcy) Then
                        AddValidationError("Currency-D", _PreviewTable.Columns("Currency-D").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' Currency code must be same for all transactions.", "Record", recordCount + 1, "Currency-D"), recordCount + 1, True)
                    End If
                End If

                If row("Transaction Amount") <> "" Then
                    ' TryParse uses the current culture. On unconsolidated data, a zero or
                    ' negative amount is reported with the last argument False, and
                    ' ConversionValidation separately sets _ErrorAtMandatoryField for it.
                    If Not Decimal.TryParse(CStr(row("Transaction Amount")), DecValue) Then
                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCount + 1, "Transaction Amount"), recordCount + 1, True)
                    Else
                        If Not IsConsolidated Then
                            If Val(row("Transaction Amount").ToString) <= 0 Then
                                AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", recordCount + 1, "Transaction Amount"), recordCount + 1, False)
                            End If
                        End If

                        ' Digit limits apply only when the decimal's string form contains a dot.
                        ' Three-decimal currencies allow 11 integer digits and the others allow
                        ' 12, so 1234567890123.45, with 13, fails.
                        If DecValue.ToString.IndexOf(".") > 0 Then
                            Select Case row("Currency-D").ToString
                                Case "BHD", "KWD", "OMR", "TND"
                                    If DecValue.ToString.Substring(0, DecValue.ToString.IndexOf(".")).Length > 11 Then
                                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", recordCount + 1, "Transaction Amount", "11"), recordCount + 1, True)
                                    End If
                                Case Else
                                    If DecValue.ToString.Substring(0, DecValue.ToString.IndexOf(".")).Length > 12 Then
                                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", recordCount + 1, "Transaction Amount", "12"), recordCount + 1, True)
                                    End If
                            End Select

                            ' For INR, any non-zero fraction is rejected. For example, 100.50
                            ' fails because Val of .50 is 0.5, while 100.00 passes because Val of
                            ' .00 is 0.
                            If row("Currency-D").ToString.Trim.ToUpper = "INR" And Val(DecValue.ToString.Substring(DecValue.ToString.IndexOf("."))) > 0 Then
                                AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include decimal values when 'Currency-D' is 'INR'", recordCount + 1, "Transaction Amount"), recordCount + 1, True)
                            End If
                        End If
                    End If
                End If

                ' Challan No, Bill of Entry No, PIN and both telephone fields must be digits only
                ' when present.
                If regexCheckNum.IsMatch(row("Challan No").ToString) Then
                    AddValidationError("Challan No", _PreviewTable.Columns("Challan No").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCount + 1, "Challan No"), recordCount + 1, True)
                End If

                ' IE Code must be letters or digits only and exactly ten characters after
                ' trimming. An empty code fails the length rule as well as the mandatory check.
                If regexCheckAlphaNumPositive.IsMatch(row("IE Code").ToString) Then
                    AddValidationError("IE Code", _PreviewTable.Columns("IE Code").Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", recordCount + 1, "IE Code"), recordCount + 1, True)
                End If

                If row("IE Code").ToString.Trim.Length <> 10 Then
                    AddValidationError("IE Code", _PreviewTable.Columns("IE Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", recordCount + 1, "IE Code", "10"), recordCount + 1, True)
                End If

                If regexCheckNum.IsMatch(row("Bill of Entry No").ToString) Then
                    AddValidationError("Bill of Entry No", _PreviewTable.Columns("Bill of Entry No").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCount + 1, "Bill of Entry No"), recordCount + 1, True)
                End If

                ' Instead of being reported, these address fields are sanitised: each character
                ' other than a letter, digit, hyphen or whitespace becomes a space, so A&B-2
                ' becomes A B-2. This runs before the non-printable check further down, which
                ' therefore sees the cleaned value.
                row("Custom Duty Payer Name") = regexCheckAlphaNumSpaceHyphen.Replace(row("Custom Duty Payer Name").ToString, " ")
                row("Block No") = regexCheckAlphaNumSpaceHyphen.Replace(row("Block No").ToString, " ")
                row("Name of Premise") = regexCheckAlphaNumSpaceHyphen.Replace(row("Name of Premise").ToString, " ")
                row("Street") = regexCheckAlphaNumSpaceHyphen.Replace(row("Street").ToString, " ")
                row("Area") = regexCheckAlphaNumSpaceHyphen.Replace(row("Area").ToString, " ")
                row("City") = regexCheckAlphaNumSpaceHyphen.Replace(row("City").ToString, " ")

                ' State Code must contain only letters, digits, spaces or hyphens and be exactly
                ' two characters after trimming. GenerateOutputFormat pads a single character with
                ' a leading zero.
                If regexCheckAlphaNumSpaceHyphen.IsMatch(row("State Code").ToString) Then
                    AddValidationError("State Code", _PreviewTable.Columns("State Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}' allows only alphanumeric, space and hyphen.", recordCount + 1, "State Code"), recordCount + 1, True)
                End If

                If row("State Code").ToString.Trim.Length <> 2 Then
                    AddValidationError("State Code", _PreviewTable.Columns("State Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", recordCount + 1, "State Code", "2"), recordCount + 1, True)
                End If

                ' State Name uses the name pattern, which also keeps the ampersand, so A&B stays
                ' A&B while other punctuation becomes spaces.
                row("State Name") = regexCheckNameFields.Replace(row("State Name").ToString, " ")

                If regexCheckNum.IsMatch(row("PIN").ToString) Then
                    AddValidationError("PIN", _PreviewTable.Columns("PIN").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCount + 1, "PIN"), recordCount + 1, True)
                End If

                If row("PIN").ToString.Trim.Length <> 6 Then
                    AddValidationError("PIN", _PreviewTable.Columns("PIN").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", recordCount + 1, "PIN", "6"), recordCount + 1, True)
                End If

                If regexCheckNum.IsMatch(row("Telephone No").ToString) Then
                    AddValidationError("Telephone No", _PreviewTable.Columns("Telephone No").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCount + 1, "Telephone No"), recordCount + 1, True)
                End If

                ' Customer Reference keeps a wider set of characters: slash, question mark,
                ' parentheses, comma, dot, apostrophe, plus, colon and hyphen. Contact Person Name
                ' uses the stricter address set.
                row("Customer Reference") = regexCheckPaymentFileRef.Replace(row("Customer Reference").ToString, " ")
                row("Contact Person Name") = regexCheckAlphaNumSpaceHyphen.Replace(row("Contact Person Name").ToString, " ")

                If regexCheckNum.IsMatch(row("Contact Telephone No").ToString) Then
                    AddValidationError("Contact Telephone No", _PreviewTable.Columns("Contact Telephone No").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCount + 1, "Contact Telephone No"), recordCount + 1, True)
                End If

                ' Commission Charge To is trimmed before it is matched against the allowed list,
                ' ignoring case. CMTNotMatch becomes True on a match, so a False after the loop
                ' means the value is not listed.
                If row("Commission Charge To").ToString <> String.Empty Then
                    Dim CMTNotMatch As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Commission Charge To").DefaultValue) Then
                        If TblBankFields("Commission Charge To").DefaultValue.Length > 0 Then
                            For Each singleCMT As String In TblBankFields("Commission Charge To").DefaultValue.Split(","c)
                                If row("Commission Charge To").ToString.Trim.Equals(singleCMT, System.StringComparison.InvariantCultureIgnoreCase) Then
                                    CMTNotMatch = True
                                    Exit For
                                End If
                            Next
                            If CMTNotMatch = False Then
                                Dim validationErr As New FileFormatError
                                validationErr.ColumnName = "Commission Charge To"
                                validationErr.ColumnOrdinalNo = _PreviewTable.Columns("Commission Charge To").Ordinal + 1
                                validationErr.Description = String.Format("{0}: {1} Field: '{2}' is not a valid '{2}'.", "Record", recordCount + 1, "Commission Charge To")
                                validationErr.RecordNo = recordCount + 1
                                _ValidationErrors.Add(validationErr)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If

                ' Port Code must be letters or digits only and, when present, five or six
                ' characters long after trimming. An empty code passes here and is caught by
                ' ValidateMandatoryFields.
                If regexCheckAlphaNumPositive.IsMatch(row("Port Code").ToString) Then
                    AddValidationError("Port Code", _PreviewTable.Columns("Port Code").Ordinal + 1, String.Format("Record: {0} Field: '{1}' allows only alphanumeric.", recordCount + 1, "Port Code"), recordCount + 1, True)
                End If

                If row("Port Code").ToString.Trim <> "" Then
                    If row("Port Code").ToString.Trim.Length < 5 Or row("Port Code").ToString.Trim.Length > 6 Then
                        AddValidationError("Port Code", _PreviewTable.Columns("Port Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050050"), "Record", recordCount + 1, "Port Code length", "5", "6"), recordCount + 1, True)
                    End If
                End If

                ' On row 0, every mapped field is checked, including header fields. On later rows,
                ' header fields are skipped because they are only used from row 0. The eleven
                ' free-text fields are cleaned with ReplacePrintableChar, while a non-printable
                ' character in any other field is an error that also sets _ErrorAtMandatoryField.
                For Each key As String In TblBankFields.Keys
                    If recordCount <= 0 OrElse Not TblBankFields(key).Header Then
                        Select Case key.ToUpper
                            Case "CUSTOM DUTY PAYER NAME"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "BLOCK NO"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "NAME OF PREMISE"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "STREET"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "AREA"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "CITY"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "STATE NAME"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "CUSTOMER REFERENCE"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "CONTACT PERSON NAME"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "PORT NAME"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case "PORT STATE"
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    row(key) = ReplacePrintableChar(row(key).ToString)
                                End If
                            Case Else
                                If ContainsNonPrintableChar(row(key).ToString.Trim) Then
                                    Dim validationErr As New FileFormatError
                                    validationErr.ColumnName = key
                                    validationErr.ColumnOrdinalNo = _PreviewTable.Columns(key).Ordinal + 1
                                    ' A header field is reported as record 0 and a record field
                                    ' with its 1-based number, so the error list can tell header
                                    ' errors from record errors.
                                    If TblBankFields(key).Header Then
                                        validationErr.Description = String.Format("Header: {0} Field: '{1}' contains non-single byte characters.", "", key)
                                        validationErr.RecordNo = 0
                                    Else
                                        validationErr.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", recordCount + 1, key)
                                        validationErr.RecordNo = recordCount + 1
                                    End If
                                    _ValidationErrors.Add(validationErr)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select
                    End If
                Next
                recordCount += 1
            Next

        Catch ex As Exception
            ' Any failure, including a missing column or a missing TblBankFields key, ends
            ' validation and is rethrown as a general Exception, so the MagicException type is
            ' lost.
            Throw New Exception("Error on validating Records: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the ampersand with AND and the at-sign with AT in the eleven free-text fields,
    ''' without adding spaces, so A&amp;B becomes AANDB. Each ampersand adds two characters and each
    ''' at-sign one, which counts toward that field's DataLength. Other fields are left unchanged.
    ''' </summary>
    Protected Overrides Sub ReplaceSWIFTCharacters()
        For Each row As DataRow In _PreviewTable.Rows
            For Each key As String In TblBankFields.Keys
                Select Case key.ToUpper
                    Case "CUSTOM DUTY PAYER NAME"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "BLOCK NO"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "NAME OF PREMISE"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "STREET"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "AREA"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "CITY"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "STATE NAME"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "CUSTOMER REFERENCE"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "CONTACT PERSON NAME"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "PORT STATE"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                    Case "PORT NAME"
                        row(key) = row(key).ToString.Replace("&", "AND")
                        row(key) = row(key).ToString.Replace("@", "AT")
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Merges rows that share the same group-by values into one row per group. Amounts are summed,
    ''' reference fields are joined with commas behind their append text, and all other fields come
    ''' from the group's first row. The merged table then replaces _PreviewTable, and formatting,
    ''' header, trailer and validation are run again on it.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(GroupByFields As List(Of String), ReferenceFields As List(Of String), AppendText As List(Of String))
        ' Skip if no Group By Fields
        If GroupByFields.Count = 0 Then Return
        ' This runs after the empty check, so an empty group-by list returns with nothing
        ' validated or changed.
        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' Special Logic for Consolidation by Consolidation Field
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            ' When Consolidate Field is the only group-by field and every row leaves it blank,
            ' there is nothing to group on. IsConsolidated is then cleared and the data is left as
            ' it is.
            Dim hasValue As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If row("Consolidate Field").ToString.Trim <> String.Empty Then
                    hasValue = True
                    Exit For
                End If
            Next
            If hasValue = False Then
                IsConsolidated = False
                Exit Sub
            End If
        End If


        'pad shorter group to make equal size
        Dim _arrGroup(CInt(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))) As String
        ' _arrRef holds pairs: column 0 is the text placed before the joined values, and column 1
        ' is the field name. With no reference fields, it still has one empty pair, which later
        ' loops skip because the name is blank.
        Dim _arrRef(CInt(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1)), 1) As String
        _arrRef(0, 0) = ""
        _arrRef(0, 1) = ""

        For x As Integer = 0 To GroupByFields.Count - 1
            _arrGroup(x) = GroupByFields(x)
        Next

        ' Append text is matched to reference fields by position. Reference fields beyond the end
        ' of AppendText get an empty prefix.
        For x As Integer = 0 To ReferenceFields.Count - 1
            If x < AppendText.Count Then
                _arrRef(x, 0) = AppendText(x)
            Else
                _arrRef(x, 0) = ""
            End If
            _arrRef(x, 1) = ReferenceFields(x)
        Next

        Dim currentFilter As String = String.Empty
        Dim rowFilter As New List(Of String)
        Dim requestAmount As Decimal = 0
        ' Holds one joined string per reference position, indexes 0 to 25, rebuilt for each group.
        Dim RefValues(25) As String

        'validate "Transaction Amount"  -- Start --
        Dim count As Integer = 0
        ' Every amount must parse as a decimal before anything is changed. One bad row aborts
        ' consolidation with a MagicException naming that 1-based row, and the preview table is
        ' left untouched.
        For Each row As DataRow In _PreviewTable.Rows
            count += 1
            If row("Transaction Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", count, "Transaction Amount"))
            End If
            Dim val As String = row("Transaction Amount").ToString
            Dim DecValue As Decimal = Nothing
            If Not Decimal.TryParse(val, DecValue) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", count, "Transaction Amount"))
            End If

        Next
        'validate "Transaction Amount"  -- End --

        Try
            ' The view shares rows with _PreviewTable, so changes made through it, such as negated
            ' amounts, land in the source rows.
            _consolidatedDataView = _PreviewTable.DefaultView

            ' Every column of the consolidated table is String, whatever its type in the preview
            ' table, so amounts are stored as text.
            _consolidatedData = New DataTable()
            For Each col As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(col.ColumnName, GetType(String))
            Next

            ' Group-by names are rewritten to the exact casing of the matching TblBankFields key,
            ' so a name given as pin still addresses the PIN column.
            For x As Integer = 0 To _arrGroup.GetUpperBound(0)
                If _arrGroup(x).Trim.Length <> 0 Then
                    For Each key As String In TblBankFields.Keys
                        If key.ToUpper = _arrGroup(x).ToUpper Then
                            _arrGroup(x) = key
                        End If
                    Next
                End If
            Next


            ' One filter expression is built per row from its group-by values. For example,
            ' grouping by IE Code and PIN gives IE Code = 'ABC1234567' AND PIN = '400001', with
            ' column names escaped by EscapeSpecialCharsForColumnName and quotes in values by
            ' EscapeSingleQuote. The 1=1 seed lets every part begin with AND and is stripped
            ' afterwards. Each distinct filter is kept once, so groups follow the order of their
            ' first rows.
            For Each row As DataRow In _PreviewTable.Rows
                currentFilter = "1=1"

                For Each strg As String In _arrGroup
                    If Not IsNothingOrEmptyString(strg) Then
                        currentFilter = String.Format("{0} AND {1} = '{2}'", currentFilter, EscapeSpecialCharsForColumnName(strg), EscapeSingleQuote(row(strg).ToString))
                    End If
                Next
                currentFilter = currentFilter.Replace("1=1 AND ", "")
                currentFilter = currentFilter.Replace("1=1", "")

                If currentFilter <> "" Then
                    If (rowFilter.IndexOf(currentFilter) = -1) Then
                        rowFilter.Add(currentFilter)
                    End If
                End If
            Next

            For x As Integer = 0 To _arrRef.GetUpperBound(0)
                If _arrRef(x, 1).Trim.Length <> 0 Then
                    For Each key As String In TblBankFields.Keys
                        If key.ToUpper = _arrRef(x, 1).ToUpper Then
                            _arrRef(x, 1) = key
                        End If
                    Next
                End If
            Next

            ' t_amt adds up every group total for the new header Total Amount. Setting each filter
            ' on the view selects one group's rows.
            Dim t_amt As Decimal = 0
            For Each filter As String In rowFilter
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = filter
                If _consolidatedDataView.Count > 0 Then
                    For x As Integer = 0 To _arrRef.GetUpperBound(0)
                        If _arrRef(x, 1).Trim.Length <> 0 Then
                            RefValues(x) = _arrRef(x, 0).ToString
                        End If
                    Next
                    requestAmount = 0
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    For Each rowItem As DataRowView In _consolidatedDataView
                        ' With the negative payment option, each source amount is negated in place
                        ' before summing. A group of 10 and 5 therefore totals -15, and the source
                        ' rows hold -10 and -5.
                        If _isNegativePaymentOption Then
                            rowItem(_amountFieldName) = -Convert.ToDecimal(rowItem(_amountFieldName).ToString)
                        End If
                        requestAmount += Convert.ToDecimal(rowItem(_amountFieldName).ToString)
                        For x As Integer = 0 To _arrRef.GetUpperBound(0)
                            If _arrRef(x, 1).Trim.Length <> 0 Then
                                ' Each row's value is appended with a trailing comma, and the last
                                ' comma is cut when the value is written. For example, prefix REF:
                                ' with values A and B gives REF:A,B.
                                RefValues(x) &= rowItem(_arrRef(x, 1).ToString) & ","
                            End If
                        Next
                    Next
                    ' Before the new row is filled, the group total is also stored in the first
                    ' source row, so that row in _PreviewTable no longer holds its own amount.
                    Dim drv As DataRow = _consolidatedData.NewRow
                    ' The group total is also written into the first source row of the group,
                    ' as well as into the new consolidated row.
                    firstRow.Item(_amountFieldName) = requestAmount.ToString

                    'copy all fields value from the first row of the duplicate rows
                    For Each key As String In TblBankFields.Keys
                        ' Only fields listed in TblBankFields are copied from the first row; other
                        ' columns of the new row stay empty.
                        drv(key) = firstRow(key)
                        drv(_amountFieldName) = requestAmount.ToString
                    Next

                    'update aggregated fields
                    For x As Integer = 0 To _arrRef.GetUpperBound(0)
                        If _arrRef(x, 1).Trim.Length <> 0 Then
                            drv(_arrRef(x, 1)) = RefValues(x).Substring(0, RefValues(x).Length - 1)
                        End If
                    Next

                    _consolidatedData.Rows.Add(drv)

                    t_amt += requestAmount
                End If
            Next
            ' _totalRecordCount keeps the row count before merging, while _consolidatedRecordCount
            ' holds the count after it.
            _totalRecordCount = _PreviewTable.Rows.Count

            If _consolidatedData.Rows.Count > 0 Then
                ' Header values are reset on the new first row: the group count padded to five
                ' digits, so 3 groups give 00003, and the unrounded sum of all group totals, which
                ' GenerateHeader later rounds by currency.
                _consolidatedData.Rows(0)("No. of Record") = _consolidatedData.Rows.Count.ToString.PadLeft(5, "0"c)
                _consolidatedData.Rows(0)("Total Amount") = t_amt.ToString

                _consolidatedRecordCount = _consolidatedData.Rows.Count
                ' The preview table is replaced by a copy of the merged rows. When no group was
                ' produced, the preview table keeps its rows.
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy
            Else
                _consolidatedRecordCount = 0
            End If

            ValidationErrors.Clear()
            ' Update header & trailer values after consolidate
            FormatOutput()
            ' Errors from the earlier run have just been cleared. The full sequence runs again
            ' because amounts, counts and row positions have changed, and GenerateHeader must
            ' round the new Total Amount before Validate reads it.
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()

        Catch mex As MagicException
            ' A MagicException keeps its type and message; anything else becomes a general
            ' Exception with a prefixed message.
            Throw New MagicException(mex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rejects a template that lacks any of the three Port columns. It then trims every mapped
    ''' field on every row and removes embedded line breaks, so AB, a line break and CD become ABCD.
    ''' Trimming comes first, so a value of AB, a space and CR LF becomes AB.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim index As Integer = 0
        Try

            If Not _PreviewTable.Columns.Contains("Port Code") OrElse Not _PreviewTable.Columns.Contains("Port Name") OrElse Not _PreviewTable.Columns.Contains("Port State") Then
                Throw New MagicException("Invalid template file. Please use the latest Omakase Custom Duty Master Teplate.")
            End If


            For Each row As DataRow In _PreviewTable.Rows
                For Each key As String In TblBankFields.Keys
                    _PreviewTable.Rows(index)(key) = _PreviewTable.Rows(index)(key).ToString.Trim
                    _PreviewTable.Rows(index)(key) = _PreviewTable.Rows(index)(key).ToString.Replace(vbCrLf, "")
                    _PreviewTable.Rows(index)(key) = _PreviewTable.Rows(index)(key).ToString.Replace(vbLf, "")
                    _PreviewTable.Rows(index)(key) = _PreviewTable.Rows(index)(key).ToString.Replace(vbCr, "")
                    _PreviewTable.Rows(index)(key) = _PreviewTable.Rows(index)(key).ToString.Replace(vbNewLine, "")
                Next
                index = index + 1
            Next

        Catch ex As MagicException
            ' Only MagicException is caught here; other exceptions, such as a key missing from the
            ' table, pass up unchanged.
            Throw New MagicException(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks header field lengths on row 0, rounds Total Amount by the header currency, and builds
    ''' _Header as the fields of _headerfields from row 0 joined by pipes and ending with CR LF. The
    ''' confidential password appears masked with one asterisk per character; GenerateFile puts the
    ''' real value back at position 10 before writing.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Dim strMaskLine As String = ""

        _Header = String.Empty

        Try
            For Each mbl As MapBankField In TblBankFields.Values
                If mbl.Header Then
                    ' Over-long header values are reported as record 0 and always set
                    ' _ErrorAtMandatoryField, unlike record fields in ValidateDataLength, where
                    ' auto-trimmable ones do not set it.
                    If _PreviewTable.Rows(0)(mbl.BankField).ToString.Length > TblBankFields(mbl.BankField).DataLength.Value Then
                        Dim validationErr As New FileFormatError
                        With validationErr
                            .ColumnName = mbl.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(mbl.BankField).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", mbl.BankField, TblBankFields(mbl.BankField).DataLength.Value)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(validationErr)
                        _ErrorAtMandatoryField = True
                    End If

                End If
            Next

        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " & ex.Message.ToString)
        End Try

        'round header Total Amount by currency
        Select Case _PreviewTable.Rows(0)("Currency-H").ToString.ToUpper
            ' Uses the same currency rounding as GenerateOutputFormat, applied again so that a
            ' total set by GenerateConsolidatedData as an unrounded sum gets formatted. This block
            ' is outside the try, so an empty or non-numeric Total Amount throws unwrapped.
            Case "BHD", "KWD", "OMR", "TND"
                _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 3, MidpointRounding.AwayFromZero).ToString("################0.000")
            Case "TWD", "JPY", "KRW", "VND", "CLP"
                _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 0).ToString("#################0")
            Case Else
                _PreviewTable.Rows(0).Item("Total Amount") = Math.Round((Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString)), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")
        End Select

        ' Only row 0 builds the header; Exit For stops after it. No separator is added while
        ' _Header is still empty, and the trailing pipe is removed after the loop, so 14 non-empty
        ' fields give 13 separators.
        For Each rowitem As DataRow In _PreviewTable.Rows
            For Each column As String In _headerfields
                ' The mask is built here, one asterisk per character, so a five-character password
                ' gives five asterisks.
                If column.Equals("Confidential Password", StringComparison.InvariantCultureIgnoreCase) And rowitem(column).ToString.Trim <> "" Then
                    For Each ch As Char In rowitem(column).ToString
                        strMaskLine = strMaskLine & "*"
                    Next
                    _Header += strMaskLine
                    _Header &= IIf(_Header = String.Empty, "", "|")
                Else
                    _Header += rowitem(column).ToString
                    _Header &= IIf(_Header = String.Empty, "", "|")
                End If
            Next
            If _Header.EndsWith("|") Then _Header = _Header.Substring(0, _Header.Length - 1)
            Exit For
        Next


        ' The header ends with CR LF. GenerateFile keeps this attached to the last field when it
        ' splits and rejoins the header, so the header stays on its own line.
        _Header += vbCrLf

    End Sub

    ''' <summary>
    ''' Writes the header and detail lines to one file, or to numbered files of 5000 records when
    ''' SplitFile is on. Each file can then be encrypted through a temporary copy. The method needs
    ''' _Header from GenerateHeader and a MasterTemplateNonFixed master, and returns True when
    ''' writing finishes without an exception.
    ''' </summary>
    Public Overrides Function GenerateFile(_userName As String, _sourceFile As String, _outputFile As String, _objMaster As Object) As Boolean
        Dim strReturn As Boolean
        Dim recordline As String = String.Empty
        Dim strline As String = String.Empty
        Dim strEnclChar As String
        Dim DetailLineCount As Integer = 0
        Dim DetailLineMax As Integer = _PreviewTable.Rows.Count - 1
        Dim rowCount As Integer
        Dim numOfFiles As Integer
        Dim totalPayment As Double = 0
        Dim recordCount As Long = 0
        Dim MsTemp As MasterTemplateNonFixed
        Dim fileCount As Integer = 0
        Dim fInfo As FileInfo
        Dim tmpikeafile As String = ""

        ' The master must be exactly MasterTemplateNonFixed; a derived type fails this GetType
        ' comparison and is rejected.
        If _objMaster.[GetType]() Is GetType(MasterTemplateNonFixed) Then
            MsTemp = DirectCast(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' Non-empty detail values are wrapped in the trimmed enclosure character, so a quote gives
        ' "ABC". Empty values are written bare.
        If IsNothingOrEmptyString(MsTemp.EnclosureCharacter) Then
            strEnclChar = ""
        Else
            strEnclChar = (MsTemp.EnclosureCharacter.Trim())
        End If
        numOfFiles = 1
        If SplitFile AndAlso _PreviewTable.Rows.Count > 0 Then
            ' The file count is the row count divided by 5000, rounded up, so 12001 rows give 3
            ' files. With SplitFile off or no rows, it stays 1.
            numOfFiles = CInt(Math.Ceiling(_PreviewTable.Rows.Count / 5000))
        End If
        If numOfFiles = 1 Then
            ' For a single file, the header is split on pipes. Total Amount at index 6 is made
            ' absolute and rounded to two decimals, so -1234.5 becomes 1234.50 and a three-decimal
            ' 1.235 becomes 1.24. Index 10 receives the real password in place of the mask.
            Dim strheaderline() As String = _Header.Split("|"c)
            strheaderline(6) = Math.Round(Math.Abs(Convert.ToDecimal(strheaderline(6).ToString)), 2).ToString("###########0.00")
            strheaderline(10) = _PreviewTable.Rows(0)("Confidential Password").ToString()
            _Header = ""
            For i As Integer = 0 To strheaderline.Length - 1
                _Header += strheaderline(i)
                _Header &= IIf(_Header = String.Empty, "", "|")
            Next
            If _Header.EndsWith("|") Then _Header = _Header.Substring(0, _Header.Length - 1)
            If Header <> String.Empty Then recordline += Header
        End If


        Try
            For Each rowitem As DataRow In _PreviewTable.Rows
                strline = ""
                rowCount = 0
                For Each key As String In TblBankFields.Keys
                    ' A field goes into the detail line when its Detail setting is not NO and it
                    ' is among the first 39 keys of TblBankFields. rowCount counts every key,
                    ' whether written or not.
                    If TblBankFields(key).Detail.ToUpper <> "NO" And rowCount < 39 Then
                        If key.Equals("Transaction Amount", StringComparison.InvariantCultureIgnoreCase) Then
                            ' Amounts are written absolute with two decimals and stored back into
                            ' the row, so the running total below reads the written value.
                            ' Math.Round without a mode rounds a midpoint to the even digit, so
                            ' -12.345 becomes 12.34.
                            rowitem(key) = Math.Round(Math.Abs(Convert.ToDecimal(rowitem(key))), 2).ToString("###########0.00")
                        End If
                        ' To take care of Blank
                        If rowitem(key).ToString = "" Then
                            strline = strline & IIf(strline = "", "", "|") & rowitem(key).ToString
                        Else
                            strline = strline & IIf(strline = "", "", "|") & strEnclChar & rowitem(key).ToString & strEnclChar
                        End If
                    End If
                    rowCount += 1
                Next
                ' At every 5000th row that is not the last, the line is added without a line break
                ' because the chunk is written out just below. Other lines are joined by CR LF,
                ' and the table's last row gets none.
                If numOfFiles > 1 And DetailLineCount <> DetailLineMax And (DetailLineCount + 1) Mod 5000 = 0 Then
                    recordline += strline
                Else
                    recordline = recordline + strline & IIf((DetailLineCount = DetailLineMax), "", vbCrLf)
                End If

                ' totalPayment and recordCount cover only the current chunk and are reset after
                ' each split file is written. totalPayment is a Double built from Val of the
                ' written amounts.
                totalPayment += Val(rowitem("Transaction Amount").ToString)
                recordCount += 1
                'Split file
                If numOfFiles > 1 And DetailLineCount <> DetailLineMax And (DetailLineCount + 1) Mod 5000 = 0 Then

                    ' The split header reuses the current _Header and overwrites the record count,
                    ' total and password by position. For example, the first chunk of 12001 rows
                    ' gets 05000 records.
                    Dim strheaderline() As String = _Header.Split("|"c)
                    strheaderline(4) = recordCount.ToString("0000#")
                    strheaderline(6) = totalPayment.ToString("###########0.00")
                    strheaderline(10) = _PreviewTable.Rows(0)("Confidential Password").ToString()

                    _Header = ""
                    For i As Integer = 0 To strheaderline.Length - 1
                        _Header += strheaderline(i)
                        _Header &= IIf(_Header = String.Empty, "", "|")
                    Next
                    If _Header.EndsWith("|") Then _Header = _Header.Substring(0, _Header.Length - 1)
                    If Header <> String.Empty Then recordline = Header + recordline
                    ' Split files take the output name without its extension plus _n.TXT, so
                    ' pay.txt gives pay_1.TXT and pay_2.TXT. The output path must contain a dot,
                    ' or Substring throws.
                    OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & (fileCount + 1) & ".TXT"

                    ' With encryption on, the text goes to a _tmp.TXT file beside the output and
                    ' is encrypted into OutputFileName by the method that Confidential Flag
                    ' selects. The temporary file is deleted in Finally even when encryption
                    ' throws. A flag other than 0 or 1 still deletes the temporary file, and
                    ' nothing is encrypted.
                    If MsTemp.EncryptCustomerOutputFile Then
                        tmpikeafile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.TXT"
                    Else
                        tmpikeafile = OutputFileName
                    End If

                    If SaveTextToFile(recordline, tmpikeafile) Then
                        If MsTemp.EncryptCustomerOutputFile Then
                            Try
                                If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then
                                    EncryptNormalOutput(GnuPG147, tmpikeafile, OutputFileName)
                                ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString = "1" Then
                                    EncryptConfOutput(GnuPG147, tmpikeafile, OutputFileName)
                                End If
                            Finally
                                fInfo = New System.IO.FileInfo(tmpikeafile)
                                If fInfo.Exists Then
                                    fInfo.Delete()
                                End If
                            End Try
                        End If

                        ' fileCount grows only when SaveTextToFile reports success, and it sets
                        ' the number used in later file names.
                        fileCount += 1
                    End If
                    recordCount = 0
                    totalPayment = 0
                    recordline = ""
                End If

                DetailLineCount += 1
            Next


            ' Handles the last chunk. If fewer files than planned have been written, its header
            ' and next file name are built here. For example, 10000 rows write one file inside the
            ' loop at row 5000 and the second file here. Otherwise, the single-file path writes to
            ' the current OutputFileName.
            If (numOfFiles > 1) And fileCount < numOfFiles Then
                Dim strheaderline() As String = _Header.Split("|"c)
                strheaderline(4) = recordCount.ToString("0000#")
                strheaderline(6) = totalPayment.ToString("###########0.00")
                strheaderline(10) = _PreviewTable.Rows(0)("Confidential Password").ToString()
                _Header = ""
                For i As Integer = 0 To strheaderline.Length - 1
                    _Header += strheaderline(i)
                    _Header &= IIf(_Header = String.Empty, "", "|")
                Next
                If _Header.EndsWith("|") Then _Header = _Header.Substring(0, _Header.Length - 1)
                If Header <> String.Empty Then recordline = Header + recordline
                OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & (fileCount + 1) & ".TXT"
                If MsTemp.EncryptCustomerOutputFile Then
                    tmpikeafile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.TXT"
                Else
                    tmpikeafile = OutputFileName
                End If
                fileCount += 1
            Else
                If MsTemp.EncryptCustomerOutputFile Then
                    tmpikeafile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.TXT"
                Else
                    tmpikeafile = OutputFileName
                End If
            End If

            ' The remaining text, which already includes the header in the single-file case, is
            ' saved and encrypted the same way as the split chunks.
            If SaveTextToFile(recordline, tmpikeafile) Then
                If MsTemp.EncryptCustomerOutputFile Then
                    Try
                        If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then
                            EncryptNormalOutput(GnuPG147, tmpikeafile, OutputFileName)
                        ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString = "1" Then
                            EncryptConfOutput(GnuPG147, tmpikeafile, OutputFileName)
                        End If
                    Finally
                        fInfo = New System.IO.FileInfo(tmpikeafile)
                        If fInfo.Exists Then
                            fInfo.Delete()
                        End If
                    End Try
                End If

            End If
            strReturn = True
        Catch exF As FormatException
            ' Reports the 1-based detail row being processed, since DetailLineCount has not yet
            ' been increased for it.
            Throw New MagicException(String.Format("Record: {0} Field: 'Transaction Amount' has invalid value", DetailLineCount + 1))
        Catch exAll As Exception
            Throw New Exception("Error on file generation: " & exAll.Message.ToString)
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Runs the program at GnuPG147, with its home directory set to the folder of GiroGPG, passing
    ''' --output, -er with the confidential recipient name, --always-trust and --armor. It waits for
    ''' the program to finish, because the caller deletes the input file right after, and throws on
    ''' a non-zero exit code.
    ''' </summary>
    Private Sub EncryptConfOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        Dim HomeDir As String = System.IO.Path.GetDirectoryName(GiroGPG)
        ' Both paths are quoted so that spaces in them stay inside single arguments; the home
        ' directory option is placed in front.
        Dim encryptargs As String = " --output """ & argOutputFile & """ -er OmakaseIndiaConfidentialNew --always-trust --armor """ & argInputFile & """"

        encryptargs = "--homedir """ & HomeDir & """" & encryptargs

        Dim Proc As Process = System.Diagnostics.Process.Start(GnuPG147, encryptargs)
        Proc.WaitForExit()
        If Proc.ExitCode <> 0 Then
            Proc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If
        Proc.Close()
        Proc.Dispose()

    End Sub
    ''' <summary>
    ''' Works the same as EncryptConfOutput except for the recipient name after -er; GenerateFile
    ''' uses it when Confidential Flag is 0.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        Dim HomeDir As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim encryptargs As String = " --output """ & argOutputFile & """ -er OmakaseIndiaNew --always-trust --armor """ & argInputFile & """"

        encryptargs = "--homedir """ & HomeDir & """" & encryptargs

        Dim Proc As Process = System.Diagnostics.Process.Start(GnuPG147, encryptargs)
        Proc.WaitForExit()
        If Proc.ExitCode <> 0 Then
            Proc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If
        Proc.Close()
        Proc.Dispose()

    End Sub

    ''' <summary>
    ''' Reports empty mandatory values: five header fields on row 0 only, and nineteen record fields
    ''' on every row, numbered from 1. Conditionally required fields, such as the confidential
    ''' password and the applicant contact details, are left to Validate.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Dim recordCount As Integer = 0
        Try
            'Header Checking'
            Dim headerManFields() As String = {"Customer ID", "Settlement A/C No.",
                                             "Value Date", "Currency-H", "Confidential Flag"}

            For Each columnLabel As String In headerManFields
                ' With an empty table, Rows(0) throws, and the error is rethrown as
                ' MagicException.
                If IsNothingOrEmptyString(_PreviewTable.Rows(0)(columnLabel).ToString) Then
                    AddValidationError(columnLabel, _PreviewTable.Columns(columnLabel).Ordinal + 1,
                                       String.Format(MsgReader.GetString("E09030160"), "Header", "", columnLabel), 0, True)
                End If
            Next

            For Each row As DataRow In _PreviewTable.Rows
                Dim recordManFields() As String = {"Transaction Type", "Currency-D", "Transaction Amount",
                                             "Challan No", "IE Code", "Bill of Entry No", "Custom Duty Payer Name", "Block No",
                                             "Name of Premise", "Street", "Area", "City", "State Code", "State Name", "PIN",
                                             "Contact Person Name", "Contact Telephone No",
                                             "Commission Charge To", "Port Code"}

                For Each columnLabel As String In recordManFields
                    If IsNothingOrEmptyString(row(columnLabel).ToString) Then
                        AddValidationError(columnLabel, _PreviewTable.Columns(columnLabel).Ordinal + 1,
                                           String.Format(MsgReader.GetString("E09030160"), "Record", recordCount + 1, columnLabel), recordCount + 1, True)
                    End If
                Next
                recordCount += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Makes a second pass over amounts that parse; unparseable ones are skipped because Validate
    ''' already reports them. For consolidated data, a zero or negative amount becomes a blocking
    ''' error. For unconsolidated data, it only sets _ErrorAtMandatoryField, since Validate has
    ''' already listed it. An amount longer than its DataLength, such as 16 characters against a
    ''' length of 15, also sets the flag, having already been reported by ValidateDataLength.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim checkDecValue As Decimal = Nothing
        'validate "Transaction Amount"
        Dim numRecord As Integer = 0
        For Each row As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(CStr(row(_amountFieldName)), checkDecValue) Then
                If IsConsolidated Then
                    If checkDecValue <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", numRecord + 1, _amountFieldName), numRecord + 1, True)
                    End If
                Else
                    If checkDecValue <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                If row(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            numRecord += 1
        Next
    End Sub
End Class
