' Turns the rows of a preview table into an "iFTS" text file: one comma-separated line per row,
' with each value optionally wrapped in an enclosure character and the file encoded in
' Windows-874. The class inherits BaseFileFormat and gives the base class its field lists and
' amount column through overridden properties. Its overridden steps act on the shared
' _PreviewTable in place: FormatOutput normalises codes and amounts, ApplyValueDate stamps the
' date, GenerateOutputFormat handles amounts held in cents, and three validation passes record
' errors through AddValidationError. GenerateConsolidatedData merges rows that share the group-by
' values, replaces the preview table with the merged rows and then reruns formatting and
' validation on them. GenerateFile writes whatever rows the table holds when it is called.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
''' <summary>
''' Works entirely on inherited state: _PreviewTable, TblBankFields (field definitions keyed by
''' column name, with DataLength and Mandatory), _DataModel, IsConsolidated and the consolidation
''' counters.
''' </summary>
Public Class iFTSFormat : Inherits BaseFileFormat

    ''' <summary>
    ''' The one column that is summed when rows are consolidated, checked for sign and length by
    ''' ConversionValidation, and rewritten as an absolute value by GenerateFile.
    ''' </summary>
    Private Shared _amountFieldName As String = "Gross Amount"
    ''' <summary>
    ''' Same as the reference list plus "Consolidate Field", so rows can be grouped on that column
    ''' but its text is never joined into a merged row.
    ''' </summary>
    Private Shared _validGroupByFields() As String = {"Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Less Charge", "Service Type", "Gross Amount", "Fax Notice", "Fax No.", "Message To Beneficiary", "W/H Tax No.", "Name (TH)", "Address (TH)", "Tax ID", "No. in the form", "Tax Form", "The Payer of Income", "Other Payer of Income", "Type of Income", "Other Type of Income", "Date", "Amount Paid", "WHT Amount", "Consolidate Field"}
    Private Shared _validReferenceFields() As String = {"Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Less Charge", "Service Type", "Gross Amount", "Fax Notice", "Fax No.", "Message To Beneficiary", "W/H Tax No.", "Name (TH)", "Address (TH)", "Tax ID", "No. in the form", "Tax Form", "The Payer of Income", "Other Payer of Income", "Type of Income", "Other Type of Income", "Date", "Amount Paid", "WHT Amount"}
    ''' <summary>
    ''' Handed out through the shared EditableFields property, so it can be read without an
    ''' instance.
    ''' </summary>
    Private Shared _editableFields() As String = {"Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Less Charge", "Service Type", "Gross Amount", "Fax Notice", "Fax No.", "Message To Beneficiary", "W/H Tax No.", "Name (TH)", "Address (TH)", "Tax ID", "No. in the form", "Tax Form", "The Payer of Income", "Other Payer of Income", "Type of Income", "Other Type of Income", "Date", "Amount Paid", "WHT Amount"}
    ''' <summary>
    ''' Only free-text columns appear here; code and amount columns are left out and keep their
    ''' exact text.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Beneficiary Name", "Message To Beneficiary", "W/H Tax No.", "Name (TH)", "Address (TH)", "Other Payer of Income", "Other Type of Income"}

    ''' <summary>
    ''' The base class reads this list; the array is shared by every instance and returned as it is,
    ''' not as a copy.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Tells the base class which column holds the transaction amount; it is the same value as
    ''' _amountFieldName.
    ''' </summary>
    Protected Overrides ReadOnly Property AmountFieldName() As String

        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Same text that OutputFormatString returns, so instance and shared callers see one name.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "iFTS"
        End Get
    End Property

    Shared ReadOnly Property EditableFields() As String()

        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validGroupByFields

        End Get

    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validReferenceFields
        End Get
    End Property

    ''' <summary>
    ''' Shared, so the format can be named without creating an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "iFTS"
    End Function

    ''' <summary>
    ''' Normalises text before validation: account and fax numbers lose "(", ")" and "-", the code
    ''' columns are zero-padded to their defined length, and amounts that parse are rewritten with
    ''' two decimals. GenerateConsolidatedData calls it again after merging, so running it twice on
    ''' the same row must not change the row, and it doesn't.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        For Each drPreviewData As DataRow In _PreviewTable.Rows
            If drPreviewData("Account No.") <> "" Then
                ' Only parentheses and hyphens are removed, so "(081)-234-5678" becomes
                ' "0812345678"; spaces inside the number stay, and Validate later rejects any
                ' character that is not a digit.
                drPreviewData("Account No.") = drPreviewData("Account No.").ToString().Replace("(", "").Replace(")", "").Replace("-", "").Trim()
            End If

            If drPreviewData("Bank Code").ToString.Trim <> "" Then
                ' Pads to the field's DataLength, so "2" becomes "002" when DataLength is 3. A
                ' longer value is left as it is and is not cut, so oversized codes still reach the
                ' length checks.
                drPreviewData("Bank Code") = drPreviewData("Bank Code").ToString().PadLeft(Me.TblBankFields("Bank Code").DataLength, "0")
            End If

            If drPreviewData("Branch Code").ToString.Trim <> "" Then
                drPreviewData("Branch Code") = drPreviewData("Branch Code").ToString().PadLeft(Me.TblBankFields("Branch Code").DataLength, "0")
            End If

            If drPreviewData("Service Type").ToString.Trim <> "" Then
                ' Padding makes "1" into "01", which is one of the exact strings that Validate
                ' accepts for Service Type.
                drPreviewData("Service Type") = drPreviewData("Service Type").ToString().PadLeft(Me.TblBankFields("Service Type").DataLength, "0")
            End If

            If drPreviewData("Fax No.") <> "" Then
                drPreviewData("Fax No.") = drPreviewData("Fax No.").ToString().Replace("(", "").Replace(")", "").Replace("-", "").Trim()
            End If

            If drPreviewData("No. in the form") <> "" Then
                ' Separators are dropped and not parsed, so "1,234.00" becomes "123400"; Validate
                ' then range-checks the result as a whole number.
                drPreviewData("No. in the form") = drPreviewData("No. in the form").ToString().Replace(",", "").Replace(".", "")
            End If


            If drPreviewData("Gross Amount") <> "" Then
                Dim strAmt As String = drPreviewData("Gross Amount").ToString
                Dim strGrossAmt As Decimal = 0
                ' Only text that parses is reformatted; "12x" stays as it is so that Validate can
                ' report it as not numeric.
                If Decimal.TryParse(strAmt, strGrossAmt) Then
                    ' The "#0.00" format gives two decimals and at least one integer digit: "1500"
                    ' becomes "1500.00", ".5" becomes "0.50" and "1234.567" becomes "1234.57".
                    drPreviewData("Gross Amount") = Convert.ToDecimal((drPreviewData("Gross Amount"))).ToString("#0.00")
                End If
            End If

            If drPreviewData("Amount Paid") <> "" Then
                Dim strAmt As String = drPreviewData("Amount Paid").ToString
                Dim decAmtPaid As Decimal = 0
                If Decimal.TryParse(strAmt, decAmtPaid) Then
                    drPreviewData("Amount Paid") = Convert.ToDecimal((drPreviewData("Amount Paid"))).ToString("#0.00")
                End If
            End If

            If drPreviewData("WHT Amount") <> "" Then
                Dim strAmt As String = drPreviewData("WHT Amount").ToString
                Dim decWHTAmt As Decimal = 0
                If Decimal.TryParse(strAmt, decWHTAmt) Then
                    drPreviewData("WHT Amount") = Convert.ToDecimal((drPreviewData("WHT Amount"))).ToString("#0.00")
                End If
            End If
        Next
    End Sub

    Protected Overrides Sub ApplyValueDate()
        Try
            For Each drPreviewData As DataRow In _PreviewTable.Rows
                ' Every row gets the same value date, which replaces any date from the source. A
                ' fixed culture keeps the six yyMMdd digits independent of the current thread's
                ' culture, and Validate checks the same pattern.
                drPreviewData("Date") = Me.ValueDate.ToString("yyMMdd", enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure, such as a missing "Date" column, comes back as a MagicException that
            ' carries the original message.
            Throw New MagicException($"Error on Applying Value Date: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one error for each blank mandatory field in each row. A column counts as mandatory when
    ''' TblBankFields marks it so or when IsMandatoryTaxField lists it. Whether the tax part of a
    ''' row is checked at all depends on the text gathered from positions 10 to 22.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Dim inRecordCount As Integer = 0
        Dim inIteration As Integer = 0
        'If FullyBlank is true, then do not error out. Let the above validation do the error
        Try
            For Each drPreviewData As DataRow In _PreviewTable.Rows
                Dim strFullyBlank As String = ""
                ' Joins the values at column positions 10 to 22 of the row; an empty result means
                ' all thirteen columns are blank.
                inIteration = 10
                Do While inIteration <= 22 'Tax Fields have higher priority
                    strFullyBlank += drPreviewData(inIteration).ToString
                    inIteration = inIteration + 1
                Loop
                inIteration = 0
                ' inIteration now counts the keys that have been checked. It only grows inside the
                ' If, so once it reaches 10 on a row whose tax columns are blank, every later key
                ' is skipped. Example: with tax columns blank, a blank "Tax ID" is not reported;
                ' once "Name (TH)" has any text, a blank "Tax ID" is reported.
                For Each sKey As String In Me.TblBankFields.Keys
                    If strFullyBlank <> "" OrElse inIteration < 10 Then
                        If Me.TblBankFields(sKey).Mandatory OrElse IsMandatoryTaxField(sKey) Then 'IsMandatoryTaxField is not in mandatory colum of bankfield table
                            If IsNothingOrEmptyString(drPreviewData(sKey).ToString()) Then
                                ' Positions are given 1-based, and each is one more than its
                                ' zero-based index: the column's Ordinal plus one and the record
                                ' counter plus one.
                                AddValidationError(sKey, _PreviewTable.Columns(sKey).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", inRecordCount + 1, sKey), inRecordCount + 1)
                            End If
                        End If
                        inIteration = inIteration + 1
                    End If
                Next
                inRecordCount = inRecordCount + 1
            Next
        Catch ex As Exception
            ' The original exception type is not kept; only its message goes into the new
            ' exception.
            Throw New Exception("Error on validating Mandatory Fields: " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' When the data model says amounts are held in cents, each parseable amount is divided by 100
    ''' and shown with two decimals. "150000" and "150000.00" both become "1500.00". When amounts
    ''' are not in cents, nothing changes.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        For Each drPreviewData As DataRow In _PreviewTable.Rows

            'Receive only integer in "Gross Amount" , "Amount Paid", "WHT Amount"
            If drPreviewData("Gross Amount") <> "" Then
                Dim strAmt As String = drPreviewData("Gross Amount").ToString
                Dim strGrossAmt As Decimal = 0
                If Decimal.TryParse(strAmt, strGrossAmt) Then
                    If Me._DataModel.IsAmountInCents Then
                        drPreviewData("Gross Amount") = (Convert.ToDecimal((drPreviewData("Gross Amount"))) / 100).ToString("#0.00")
                    End If
                End If
            End If

            If drPreviewData("Amount Paid") <> "" Then
                Dim strAmt As String = drPreviewData("Amount Paid").ToString
                Dim decAmtPaid As Decimal = 0
                If Decimal.TryParse(strAmt, decAmtPaid) Then
                    If Me._DataModel.IsAmountInCents Then
                        drPreviewData("Amount Paid") = (Convert.ToDecimal((drPreviewData("Amount Paid"))) / 100).ToString("#0.00")
                    End If
                End If
            End If

            If drPreviewData("WHT Amount") <> "" Then
                Dim strAmt As String = drPreviewData("WHT Amount").ToString
                Dim decWHTAmt As Decimal = 0
                If Decimal.TryParse(strAmt, decWHTAmt) Then
                    If Me._DataModel.IsAmountInCents Then
                        drPreviewData("WHT Amount") = (Convert.ToDecimal((drPreviewData("WHT Amount"))) / 100).ToString("#0.00")
                    End If
                End If
            End If

        Next

    End Sub

    Protected Overrides Sub Validate()
        Dim index As Integer = 0
        Dim grossAmount As Decimal = 0

        ' The pattern matches any single character that is not a digit, so IsMatch returning True
        ' means the value has at least one such character; "0812345678" passes and "081 234"
        ' fails.
        Dim numericsonlyRegex As New Regex("[^0-9]", RegexOptions.Compiled)
        Dim bIsValid As Boolean = False
        Try
            For Each drPreviewData As DataRow In _PreviewTable.Rows
                ' The check runs on the value after FormatOutput, so the parentheses and hyphens
                ' it removed can't cause this error.
                If drPreviewData("Account No.") <> "" AndAlso numericsonlyRegex.IsMatch(drPreviewData("Account No.").ToString) Then
                    AddValidationError("Account No.", _PreviewTable.Columns("Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Account No."), index + 1)
                End If

                ' Comparison ignores case, so "ben" and "Our" are accepted; any other text is an
                ' error.
                If drPreviewData("Less Charge") <> "" AndAlso (Not (drPreviewData("Less Charge").ToString.ToUpper() = "BEN" Or drPreviewData("Less Charge").ToString.ToUpper() = "OUR")) Then
                    AddValidationError("Less Charge", _PreviewTable.Columns("Less Charge").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Less Charge"), index + 1)
                End If

                If drPreviewData("Service Type") <> "" Then
                    bIsValid = False
                    ' The match is exact, so "1" only passes if FormatOutput padded it to "01"
                    ' first; "08" or "60" fails.
                    For Each strValidValue As String In {"01", "02", "03", "04", "05", "06", "07", "59"}
                        If drPreviewData("Service Type").ToString = strValidValue Then
                            bIsValid = True
                            Exit For
                        End If

                    Next
                    If Not bIsValid Then
                        AddValidationError("Service Type", _PreviewTable.Columns("Service Type").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Service Type"), index + 1)
                    End If
                End If

                If drPreviewData("Gross Amount") <> "" Then
                    ' grossAmount is also used as a scratch variable by the range checks further
                    ' down, so its value after this row means nothing.
                    If Decimal.TryParse(drPreviewData("Gross Amount"), grossAmount) Then
                        ' The positive-amount rule applies only before consolidation. Merged rows
                        ' are checked by ConversionValidation, which reports zero or negative
                        ' totals with its own message.
                        If Not IsConsolidated Then
                            If grossAmount <= 0 Then
                                AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", index + 1, "Gross Amount"), index + 1, False)
                            End If
                        End If
                    Else
                        AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", index + 1, "Gross Amount"), index + 1)
                    End If
                End If

                ' Only "F" or "N" in any case is valid; "F" also makes Fax No. required, as the
                ' next block checks.
                If drPreviewData("Fax Notice") <> "" AndAlso (Not (drPreviewData("Fax Notice").ToString.ToUpper() = "F" Or drPreviewData("Fax Notice").ToString.ToUpper() = "N")) Then
                    AddValidationError("Fax Notice", _PreviewTable.Columns("Fax Notice").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Fax Notice"), index + 1)
                End If

                If drPreviewData("Fax Notice") <> "" AndAlso drPreviewData("Fax Notice").ToString.ToUpper() = "F" Then
                    If IsNothingOrEmptyString(drPreviewData("Fax No.")) Then
                        AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", index + 1, "Fax No.", "'Fax Notice' is 'F' or 'f'"), index + 1)
                    End If
                End If

                If Not IsNothingOrEmptyString(drPreviewData("Fax No.")) Then
                    ' Counted after FormatOutput stripped the separators, so only 8 to 10
                    ' characters pass; "02-123-4567" becomes "021234567", 9 characters, and
                    ' passes.
                    If drPreviewData("Fax No.").ToString.Length < 8 OrElse drPreviewData("Fax No.").ToString.Length > 10 Then
                        AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050020"), "Record", index + 1, "Fax No."), index + 1)
                    End If

                    ' This runs whether or not the length test failed, so a value that is both too
                    ' short and has letters gets two errors.
                    If numericsonlyRegex.IsMatch(drPreviewData("Fax No.").ToString) Then
                        AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050030"), "Record", index + 1, "Fax No."), index + 1)
                    End If
                End If

                ' tax field
                If drPreviewData("Tax ID") <> "" Then
                    If numericsonlyRegex.IsMatch(drPreviewData("Tax ID").ToString) Then
                        AddValidationError("Tax ID", _PreviewTable.Columns("Tax ID").Ordinal + 1, String.Format(MsgReader.GetString("E09050030"), "Record", index + 1, "Tax ID"), index + 1)
                    End If

                    ' This check is separate from the digit check, so "12345" gives one error and
                    ' "ABCDE" gives two.
                    If drPreviewData("Tax ID").ToString.Length <> 10 Then
                        AddValidationError("Tax ID", _PreviewTable.Columns("Tax ID").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", index + 1, "Tax ID", 10), index + 1)
                    End If
                End If

                If drPreviewData("No. in the form") <> "" Then
                    If Decimal.TryParse(drPreviewData("No. in the form").ToString, grossAmount) Then
                        ' Parses as a number, then takes 1 to 9,999,999,999 inclusive; "0" and
                        ' "10000000000" fail, and text that doesn't parse gets the numeric-format
                        ' error instead.
                        If grossAmount < 1 OrElse grossAmount > 9999999999 Then
                            AddValidationError("No. in the form", _PreviewTable.Columns("No. in the form").Ordinal + 1, String.Format(MsgReader.GetString("E09050050"), "Record", index + 1, "No. in the form", "1", "9999999999"), index + 1)
                        End If
                    Else
                        AddValidationError("No. in the form", _PreviewTable.Columns("No. in the form").Ordinal + 1, String.Format(MsgReader.GetString("E09050030"), "Record", index + 1, "No. in the form"), index + 1)
                    End If
                End If

                If drPreviewData("Tax Form") <> "" Then
                    If Decimal.TryParse(drPreviewData("Tax Form").ToString, grossAmount) Then
                        ' Values from 1 to 7 are accepted; text that doesn't parse gets the same
                        ' message as an out-of-range value.
                        If grossAmount > 7 OrElse grossAmount < 1 Then
                            AddValidationError("Tax Form", _PreviewTable.Columns("Tax Form").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Tax Form"), index + 1)
                        End If
                    Else
                        AddValidationError("Tax Form", _PreviewTable.Columns("Tax Form").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Tax Form"), index + 1)

                    End If
                End If

                ' Numeric range is 1 to 4. The follow-up compares the text, so only the exact
                ' string "4" requires "Other Payer of Income"; any other value, such as "04",
                ' requires that column to be blank.
                If Not IsNothingOrEmptyString(drPreviewData("The Payer of Income")) Then
                    If Decimal.TryParse(drPreviewData("The Payer of Income").ToString, grossAmount) Then
                        If grossAmount > 4 OrElse grossAmount < 1 Then
                            AddValidationError("The Payer of Income", _PreviewTable.Columns("The Payer of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "The Payer of Income"), index + 1)
                        End If
                    Else
                        AddValidationError("The Payer of Income", _PreviewTable.Columns("The Payer of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "The Payer of Income"), index + 1)
                    End If

                    If drPreviewData("The Payer of Income").ToString = "4" Then
                        If IsNothingOrEmptyString(drPreviewData("Other Payer of Income")) Then
                            AddValidationError("Other Payer of Income", _PreviewTable.Columns("Other Payer of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", index + 1, "Other Payer of Income", "'The Payer of Income' is '4'"), index + 1)
                        End If
                    Else
                        If drPreviewData("Other Payer of Income").ToString <> "" Then
                            AddValidationError("Other Payer of Income", _PreviewTable.Columns("Other Payer of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09050060"), "Record", index + 1, "Other Payer of Income", "'The Payer of Income' is not '4'"), index + 1)
                        End If
                    End If
                End If

                If Not IsNothingOrEmptyString(drPreviewData("Type of Income")) Then
                    bIsValid = False
                    ' The allowed codes are matched as exact strings, so "01" or "4" fails even
                    ' though they look numeric.
                    For Each strValidValue As String In {"1", "2", "3", "41", "42", "43", "44", "45", "46", "47", "51", "6"}
                        If drPreviewData("Type of Income").ToString = strValidValue Then
                            bIsValid = True
                            Exit For
                        End If

                    Next
                    If Not bIsValid Then
                        AddValidationError("Type of Income", _PreviewTable.Columns("Type of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Type of Income"), index + 1)
                    End If

                    ' "6" makes "Other Type of Income" required; no other code checks that column
                    ' here.
                    If drPreviewData("Type of Income").ToString = "6" Then
                        If IsNothingOrEmptyString(drPreviewData("Other Type of Income")) Then
                            AddValidationError("Other Type of Income", _PreviewTable.Columns("Other Type of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", index + 1, "Other Type of Income", "'Type of Income' is '6'"), index + 1)
                        End If
                    End If
                End If

                Dim datOutput As Date
                ' A blank date is skipped here; IsDateDataType receives the yyMMdd pattern that
                ' ApplyValueDate writes.
                If Not drPreviewData("Date").ToString = "" Then
                    If Not IsDateDataType(drPreviewData("Date").ToString, "", "yyMMdd", datOutput, True) Then
                        AddValidationError("Date", _PreviewTable.Columns("Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", index + 1, "Date"), index + 1)
                    End If
                End If

                If drPreviewData("Amount Paid") <> "" Then
                    Dim strAmt As String = drPreviewData("Amount Paid").ToString
                    Dim decAmtPaid As Decimal = 0
                    ' The WHT comparison runs only when both amounts parse, so a bad WHT value is
                    ' not reported twice; the next block reports it on its own.
                    If Decimal.TryParse(strAmt, decAmtPaid) Then
                        If drPreviewData("WHT Amount") <> "" Then
                            Dim strAmts As String = drPreviewData("WHT Amount").ToString
                            Dim decWHTAmt As Decimal = 0
                            If Decimal.TryParse(strAmts, decWHTAmt) Then
                                ' Withholding may equal the paid amount but not exceed it: paid
                                ' 1000 and WHT 30 passes, paid 30 and WHT 1000 gives an error on
                                ' "WHT Amount".
                                If Decimal.Parse(drPreviewData("Amount Paid")) < Decimal.Parse(drPreviewData("WHT Amount")) Then
                                    AddValidationError("WHT Amount", _PreviewTable.Columns("WHT Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030120"), "Record", index + 1, "WHT Amount", "Amount Paid"), index + 1)
                                End If
                            End If
                        End If
                    Else
                        AddValidationError("Amount Paid", _PreviewTable.Columns("Amount Paid").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", index + 1, "Amount Paid"), index + 1)
                    End If
                End If

                If drPreviewData("WHT Amount") <> "" Then
                    Dim strAmt As String = drPreviewData("WHT Amount").ToString
                    Dim decWHTAmt As Decimal = 0
                    If Not Decimal.TryParse(strAmt, decWHTAmt) Then
                        AddValidationError("WHT Amount", _PreviewTable.Columns("WHT Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", index + 1, "WHT Amount"), index + 1)
                    End If
                End If

                ' Checked after FormatOutput's zero padding, which adds only digits, so any error
                ' comes from the source text.
                If drPreviewData("Bank Code") <> "" AndAlso numericsonlyRegex.IsMatch(drPreviewData("Bank Code").ToString) Then
                    AddValidationError("Bank Code", _PreviewTable.Columns("Bank Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Bank Code"), index + 1)
                End If

                If drPreviewData("Branch Code") <> "" AndAlso numericsonlyRegex.IsMatch(drPreviewData("Branch Code").ToString) Then
                    AddValidationError("Branch Code", _PreviewTable.Columns("Branch Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", index + 1, "Branch Code"), index + 1)
                End If

                ' index is the 0-based row counter; every message adds one to it to give a 1-based
                ' record number.
                index = index + 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on validating Records: " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Merges rows that share the values of the group-by fields into one row per distinct
    ''' combination. Each merged row takes its other fields from the first row of the group, sums
    ''' "Gross Amount" (negated when the negative payment option is set), and joins the reference
    ''' fields into comma-separated lists, each list starting with its matching append text. The
    ''' merged rows then replace the preview table and the whole formatting and validation chain
    ''' runs again.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))
        ' With no group-by fields the method returns at once, and the table and IsConsolidated are
        ' left as they are.
        If GroupByFields.Count = 0 Then
            Exit Sub
        End If
        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' Grouping only on "Consolidate Field" when it is blank on every row would put all rows
        ' into one group, so consolidation is turned off instead.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim bIsConsolidateFieldPopulated As Boolean = False
            For Each drPreviewData As DataRow In _PreviewTable.Rows
                If drPreviewData("Consolidate Field").ToString.Trim <> String.Empty Then
                    bIsConsolidateFieldPopulated = True
                    Exit For
                End If
            Next
            If Not bIsConsolidateFieldPopulated Then
                IsConsolidated = False
                Exit Sub
            End If
        End If

        Dim strGroupByFields As String()
        ' Because of the early return, the group-by count is at least one here, so the array gets
        ' exactly one slot per field.
        strGroupByFields = New String(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) {}
        Dim strReferenceFields As String(,)
        ' With no reference fields a single blank row is still allocated and set to empty strings,
        ' so the later loops skip it through their Trim.Length tests.
        strReferenceFields = New String(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) {}
        strReferenceFields(0, 0) = ""
        strReferenceFields(0, 1) = ""
        For I As Integer = 0 To GroupByFields.Count - 1
            strGroupByFields(I) = GroupByFields(I)
        Next

        ' Append texts pair up with reference fields by position; a reference field with no
        ' matching text gets an empty prefix.
        For Row As Integer = 0 To ReferenceFields.Count - 1
            If Row < AppendText.Count Then
                strReferenceFields(Row, 0) = AppendText(Row)
            Else
                strReferenceFields(Row, 0) = ""
            End If

            strReferenceFields(Row, 1) = ReferenceFields(Row)
        Next

        Dim _strFilter As String = String.Empty
        Dim _strUniqueRecords As New List(Of String)
        Dim _TotalAmount As Decimal = 0
        ' Holds the joined text for each reference row, indexed the same way as
        ' strReferenceFields.
        Dim _arrReferenceFieldValue(23) As String
        Dim iRecordIndex As Integer = 0

        ' Every amount is checked before anything changes, so a bad row throws with its 1-based
        ' record number and leaves the preview table as it was.
        For Each drPreviewData As DataRow In _PreviewTable.Rows
            iRecordIndex = iRecordIndex + 1
            If drPreviewData("Gross Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", iRecordIndex, "Gross Amount"))
            Else
                Dim strAmount As String = drPreviewData("Gross Amount").ToString
                Dim dAmount As Decimal = 0
                If Not Decimal.TryParse(strAmount, dAmount) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", iRecordIndex, "Gross Amount"))
                End If
            End If
        Next
        ' sum of gross amount-------------------
        Try
            Dim drSummedData As DataRow
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable
            ' Every merged column is typed String, so the summed total is stored as text and
            ' reformatted later by FormatOutput.
            For Each coloumn As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(coloumn.ColumnName, GetType(String))
            Next

            ' Replaces each requested name with its TblBankFields key when they match ignoring
            ' case, so "gross amount" becomes "Gross Amount" for the row lookups and the filter.
            For row As Integer = 0 To strGroupByFields.GetUpperBound(0)
                If strGroupByFields(row).Trim.Length Then
                    For Each key As String In Me.TblBankFields.Keys
                        If key.ToUpper = strGroupByFields(row).ToUpper Then
                            strGroupByFields(row) = key
                        End If
                    Next
                End If

            Next
            ' Builds one filter per row, for example Bank Code = '002' AND Service Type = '01',
            ' with the column name escaped by EscapeSpecialCharsForColumnName and the value by
            ' EscapeSingleQuote. The seed "1=1" lets every term be added with " AND ", and the two
            ' Replace calls remove the seed afterwards.
            For Each drPreviewData As DataRow In _PreviewTable.Rows
                _strFilter = "1=1"
                For Each strValue As String In strGroupByFields
                    If Not IsNothingOrEmptyString(strValue) Then
                        _strFilter = String.Format("{0} AND {1} = '{2}'", _strFilter, EscapeSpecialCharsForColumnName(strValue), EscapeSingleQuote(drPreviewData(strValue).ToString()))
                    End If
                Next

                _strFilter = _strFilter.Replace("1=1 AND ", "")
                _strFilter = _strFilter.Replace("1=1", "")
                ' Identical filters are kept once, in the order each was first seen, so merged
                ' rows follow the order in which their groups first appear.
                If (_strFilter <> "" AndAlso _strUniqueRecords.IndexOf(_strFilter) = -1) Then
                    _strUniqueRecords.Add(_strFilter)
                End If
            Next

            For row As Integer = 0 To strReferenceFields.GetUpperBound(0)
                If strReferenceFields(row, 1).Trim.Length Then
                    For Each key As String In Me.TblBankFields.Keys
                        If key.ToUpper = strReferenceFields(row, 1).ToUpper Then
                            strReferenceFields(row, 1) = key
                        End If
                    Next
                End If
            Next

            For Each strFilter As String In _strUniqueRecords
                ' The filter is cleared and then set to a new value; the view is the table's
                ' DefaultView, so it lists the source rows of the current group only.
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = strFilter

                If _consolidatedDataView.Count > 0 Then
                    For row As Integer = 0 To strReferenceFields.GetUpperBound(0)
                        If strReferenceFields(row, 1).Trim.Length Then

                            ' Each reference slot is reset to its append text for every group, so
                            ' one group's values never carry over into the next.
                            _arrReferenceFieldValue(row) = strReferenceFields(row, 0).ToString()
                        End If
                    Next
                    _TotalAmount = 0
                    ' The first matching row supplies every copied field of the merged row; later
                    ' rows add only their amount and their reference values.
                    Dim firstRow As DataRow = _consolidatedDataView.Item(0).Row
                    For Each drRowView As DataRowView In _consolidatedDataView
                        If _isNegativePaymentOption Then
                            ' Negates the amounts as they are summed, so rows of 100 and 50 total
                            ' -150. The source rows keep their amounts, so that no row moves into
                            ' the filter of a later group.
                            _TotalAmount = _TotalAmount - Convert.ToDecimal(drRowView.Item(_amountFieldName).ToString())
                        Else
                            ' Example: rows with 100.00 and 50.00 give 150.00, because Decimal
                            ' addition keeps the larger scale.
                            _TotalAmount = _TotalAmount + Convert.ToDecimal(drRowView.Item(_amountFieldName).ToString()) 'Calculate total transaction amount
                        End If
                        For row As Integer = 0 To strReferenceFields.GetUpperBound(0)
                            If strReferenceFields(row, 1).Trim.Length Then

                                ' Every value is followed by a comma. With append text "INV:" and
                                ' messages "A" and "B", the slot holds "INV:A,B,", and the
                                ' trailing comma is removed when the merged row is filled.
                                _arrReferenceFieldValue(row) = _arrReferenceFieldValue(row) & drRowView.Item(strReferenceFields(row, 1).ToString()) & ","
                            End If

                        Next
                    Next
                    drSummedData = _consolidatedData.NewRow
                    ' Only the TblBankFields columns are copied; the amount is written on every
                    ' pass of the loop, but the value written is always the group total.
                    For Each key As String In Me.TblBankFields.Keys
                        drSummedData.Item(key) = firstRow.Item(key)
                        drSummedData(_amountFieldName) = _TotalAmount.ToString
                    Next

                    For row As Integer = 0 To strReferenceFields.GetUpperBound(0)
                        If strReferenceFields(row, 1).Trim.Length Then
                            ' Substring removes the last comma, so "INV:A,B," becomes "INV:A,B".
                            drSummedData.Item(strReferenceFields(row, 1)) = _arrReferenceFieldValue(row).Substring(0, _arrReferenceFieldValue(row).Length - 1)
                        End If
                    Next
                    _consolidatedData.Rows.Add(drSummedData)
                End If
            Next

            ' Holds the row count from before the merge, so callers can compare it with
            ' _consolidatedRecordCount.
            _totalRecordCount = _PreviewTable.Rows.Count

            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count

                ' The preview table is replaced only when some group produced a row; otherwise the
                ' original rows stay and the count is zero.
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy
            Else
                _consolidatedRecordCount = 0
            End If

            ' Errors found on the original rows no longer apply, so they are cleared and every
            ' formatting and validation step runs again on the merged rows, including header and
            ' trailer generation.
            ValidationErrors.Clear()
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Writes every preview row as one line of comma-separated values, in the key order of
    ''' TblBankFields and without "Consolidate Field". The file starts with an empty line and has no
    ''' line break after the last row. Returns True on success; every failure is thrown.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim str As String = String.Empty
        Dim sValue As String = String.Empty
        Dim sEnclosureCharacter As String
        Dim iCount As Integer = 0
        Dim j As Integer = _PreviewTable.Rows.Count - 1
        Dim objMaster As MasterTemplateNonFixed


        ' The type must match exactly, so a subclass of MasterTemplateNonFixed is rejected as
        ' well.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            objMaster = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' A blank or missing enclosure character means values are written bare; otherwise, for
        ' example with '"', each value becomes "value".
        If IsNothingOrEmptyString(objMaster.EnclosureCharacter) Then
            sEnclosureCharacter = ""
        Else
            sEnclosureCharacter = objMaster.EnclosureCharacter.Trim
        End If

        Try
            For Each objDataRow As DataRow In _PreviewTable.Rows
                sValue = ""

                For Each sKey As String In Me.TblBankFields.Keys
                    If Not sKey.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                        If sKey.Equals("Gross Amount", StringComparison.InvariantCultureIgnoreCase) Then
                            ' The amount is overwritten in the preview table itself. Math.Round
                            ' rounds halves to even, so -1234.565 is written as 1234.56, and the
                            ' sign is always dropped.
                            objDataRow(sKey) = Math.Round(Math.Abs(Convert.ToDecimal(objDataRow(sKey))), 2).ToString("############0.00")
                        End If
                        ' A comma goes before every value except the first on the line; the
                        ' enclosure wraps each value whether or not it contains a comma.
                        sValue = sValue & IIf(sValue = "", "", ",") & sEnclosureCharacter & objDataRow(sKey).ToString & sEnclosureCharacter
                    End If
                Next

                ' j is the index of the last row, so that line gets no line break.
                str = str & sValue & IIf(iCount = j, "", vbNewLine)
                iCount = iCount + 1
            Next
            str = vbNewLine & str ' add blank line at start of file
            ' The text goes through Utf82Ansi and is then encoded as Windows-874 on write, so only
            ' characters that code page supports reach the file.
            IO.File.WriteAllText(_outputFile, Utf82Ansi(str), Encoding.GetEncoding("Windows-874"))

            Return True
        Catch oEx As FormatException
            ' Conversion of "Gross Amount" is the only step in the loop that raises
            ' FormatException; iCount + 1 is the 1-based row being written.
            Throw New MagicException(String.Format("Record: {0} Field: 'Gross Amount' has invalid value", iCount + 1))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " + ex.Message.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Second pass over the amount column, after Validate. Merged rows with a total of zero or less
    ''' get an error. For rows that were not merged, a non-positive amount or an amount text longer
    ''' than the field's DataLength only sets _ErrorAtMandatoryField, because Validate already
    ''' reported the sign.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim decOutput As Decimal = 0
        Dim iCount As Integer = 0
        For Each drPreviewData As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(drPreviewData(_amountFieldName), decOutput) Then
                ' After a merge with the negative payment option the totals are negative, for
                ' example -150, so every such merged row is reported here.
                If IsConsolidated Then
                    If decOutput <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", iCount + 1, _amountFieldName), iCount + 1)
                    End If
                Else
                    If decOutput <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
            End If
            'Since Decimal.TryParse check is done earlier, we dont need to check again
            If drPreviewData(_amountFieldName).ToString.Length > Me.TblBankFields(_amountFieldName).DataLength.Value Then
                _ErrorAtMandatoryField = True
            End If
            iCount = iCount + 1
        Next
    End Sub

    ''' <summary>
    ''' Tells, ignoring case, whether a column is one of the nine tax columns that
    ''' ValidateMandatoryFields treats as required even when TblBankFields doesn't mark them
    ''' mandatory.
    ''' </summary>
    Private Function IsMandatoryTaxField(ByVal strColumn As String) As Boolean
        Dim arrMandatoryTaxFields() As String
        arrMandatoryTaxFields = New String() {"W/H Tax No.", "Name (TH)", "Address (TH)", "Tax ID", "Tax Form", "Type of Income", "Date", "Amount Paid", "WHT Amount"}
        For Each sMandatoryTaxField As String In arrMandatoryTaxFields
            If sMandatoryTaxField.Equals(strColumn, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Passes the text through Windows-874 and back. Characters that code page can't hold are
    ''' changed by the encoding's fallback, so the string already matches what the file encoding can
    ''' write.
    ''' </summary>
    Function Utf82Ansi(ByVal sTxt As String) As String
        Dim s As Encoding = Encoding.GetEncoding("Windows-874")
        Dim u As Encoding = Encoding.UTF8

        Dim byteArrUTF As Byte() = u.GetBytes(sTxt)
        Dim result As Byte() = Encoding.Convert(u, s, byteArrUTF)
        ' The char count is measured on the converted bytes, so the array is exactly the size of
        ' the decoded text.
        Dim charArrANSI As Char() = New Char(s.GetCharCount(result, 0, result.Length) - 1) {}
        s.GetChars(result, 0, result.Length, charArrANSI, 0)
        Return New String(charArrANSI)
    End Function

    ''' <summary>
    ''' Copies the raw UTF-16 code units of the string, two bytes for each char in memory order; no
    ''' character encoding is applied.
    ''' </summary>
    Private Shared Function GetBytes(ByVal str As [String]) As Byte()
        Dim bytes As Byte() = New Byte(str.Length * 2 - 1) {}
        Buffer.BlockCopy(str.ToCharArray(), 0, bytes, 0, bytes.Length)
        Return bytes
    End Function

    ''' <summary>
    ''' Reverses GetBytes. The byte count must be even, because the char array holds bytes.Length \
    ''' 2 chars and BlockCopy throws if the bytes don't fit.
    ''' </summary>
    Private Shared Function GetString(ByVal bytes As Byte()) As [String]
        Dim chars As Char() = New Char(bytes.Length \ 2 - 1) {}
        Buffer.BlockCopy(bytes, 0, chars, 0, bytes.Length)
        Return New [String](chars)
    End Function

End Class
