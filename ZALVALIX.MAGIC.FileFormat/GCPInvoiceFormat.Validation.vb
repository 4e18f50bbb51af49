' Checks and partly cleans every row of the invoice preview table before it is used. Validate
' walks _PreviewTable row by row and skips blank separator rows. For India or Malaysia it first
' replaces disallowed characters in free-text fields, then flags non-single-byte characters in
' code-like fields. It then checks Confidential, Settlement Account No., Payment System, Amount,
' Beneficiary Bank Code, the country-specific fields, Invoice Date and the invoice detail amounts.
' Errors go to _ValidationErrors, either directly (also setting _ErrorAtMandatoryField) or through
' AddValidationError, and after the last row CalculateRecTotal and then ValidateTotalAmountValues
' run.
Imports System.Text.RegularExpressions

Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Reads TblBankFields for field settings and GCP_INV_COUNTRY for country rules, and rewrites
    ''' free-text cells in _PreviewTable in place, so anything reading the table afterwards sees the
    ''' cleaned text.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim dtmParsedDate As Date
        Dim objFileFormatError As FileFormatError

        ' Matches any character other than digits, letters, / ? ' + ( ) , . : - and whitespace;
        ' Replace turns each match into one space, so "ABC#1" becomes "ABC 1" and the length is
        ' unchanged.
        Dim regexTextSingleByte As New Regex("[^0-9A-Za-z/?'+(),.:\-\s\r\n]", RegexOptions.Compiled) ' Account for single quote, space, carriage return & newline
        ' A wider set that keeps most ASCII punctuation but not the single or double quote, so
        ' under the Malaysia rules "O'Neil" becomes "O Neil".
        Dim regexTextAllSingleByte As New Regex("[^0-9A-Za-z/?@!+#%&<>[=_~|{}(),.:;\]\*\$\^\`\-\s\r\n\\]", RegexOptions.Compiled) ' Account for all special characters single byte chars, space, carriage return & newline

        ' Counts every row, including skipped blank rows, so the reported record number intRecNo +
        ' 1 matches the row's 1-based position in the preview table.
        Dim intRecNo As Integer
        intRecNo = 0

        ' IsMatch is true when the value holds any character outside a-z, A-Z and 0-9, e.g.
        ' "AB-12" or "AB 12".
        Dim regexAlphaNumeric As New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)

        Try
            For Each drwCurrent As DataRow In _PreviewTable.Rows
                ' A row whose Group Record ID, Group Sequence Number and Value Date are all blank
                ' after trimming gets no checks, but the counter still advances.
                If drwCurrent("Group Record ID").ToString().Trim() = String.Empty AndAlso drwCurrent("Group Sequence Number").ToString().Trim() = String.Empty AndAlso drwCurrent("Value Date").ToString().Trim() = String.Empty Then
                    intRecNo += 1
                    Continue For
                End If

                ' Indexes the row by each bank-field key, so every key in TblBankFields must also
                ' exist as a column of the preview table.
                For Each strKey As String In TblBankFields.Keys
                    Select Case strKey.ToUpper
                        Case "CUSTOMER REFERENCE", "BENEFICIARY ADDRESS", "PURPOSE OF REMITTANCE", "BENEFICIARY ID", _
                            "OTHER PAYMENT DETAILS", "RECIPIENT REFERENCE", "CONTENTS (INDIA)", "MESSAGE TO BENEFICIARY", _
                            "CONTENTS", "INVOICE NUMBER", "INVOICE DESCRIPTION"
                            ' Countries other than India and Malaysia get no character
                            ' replacement.
                            If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                drwCurrent(strKey) = regexTextSingleByte.Replace(drwCurrent(strKey).ToString, " ")
                            ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                                drwCurrent(strKey) = regexTextAllSingleByte.Replace(drwCurrent(strKey).ToString, " ")
                            End If
                    End Select

                    ' Code-like fields are not rewritten; they only raise an error when
                    ' ContainsNonPrintableChar reports a match.
                    If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                        Select Case strKey.ToUpper
                            Case "GROUP NAME", "DEBIT TYPE", "CONFIDENTIAL", "CURRENCY", _
                                "BENEFICIARY ACCOUNT NO", "BENEFICIARY NAME", "BENEFICIARY SHORT NAME", "BENEFICIARY BANK CODE", "BENEFICIARY EMAIL ADDRESS (INDIA, MALAYSIA)"
                                If ContainsNonPrintableChar(drwCurrent(strKey)) Then
                                    AddValidationError(strKey, _PreviewTable.Columns(strKey).Ordinal + 1, _
                                        String.Format("Record: {0} Field: '{1}' contains non-single byte character(s).", intRecNo + 1, strKey), intRecNo + 1, True)
                                End If
                        End Select


                    ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                        Select Case strKey.ToUpper
                            ' Malaysia checks more fields than India, adding the settlement
                            ' account, payment system, segment code, identification and applicant
                            ' e-mail fields.
                            Case "GROUP NAME", "DEBIT TYPE", "CONFIDENTIAL", "SETTLEMENT ACCOUNT NO.", "PAYMENT SYSTEM", _
                                "CURRENCY", "BENEFICIARY ACCOUNT NO", "BENEFICIARY NAME", "SEGMENT CODE", _
                                "BENEFICIARY BANK CODE", "BENEFICIARY EMAIL ADDRESS (INDIA, MALAYSIA)", "IDENTIFICATION TYPE", _
                                "IDENTIFICATION NUMBER", "APPLICANT E-MAIL ADDRESS (MALAYSIA)"

                                If ContainsNonPrintableChar(drwCurrent(strKey)) Then
                                    AddValidationError(strKey, _PreviewTable.Columns(strKey).Ordinal + 1, _
                                        String.Format("Record: {0} Field: '{1}' contains non-single byte character(s).", intRecNo + 1, strKey), intRecNo + 1, True)
                                End If
                        End Select

                    End If
                Next strKey

                ' The value must be exactly "1" or "0" with no trimming, so an empty value or " 1"
                ' is reported as invalid.
                If drwCurrent("Confidential").ToString <> "1" And drwCurrent("Confidential").ToString <> "0" Then
                    objFileFormatError = New FileFormatError
                    objFileFormatError.ColumnName = "Confidential"
                    objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns("Confidential").Ordinal + 1
                    objFileFormatError.Description = String.Format("Record: {0} Field: '{1}' is not valid.", intRecNo + 1, "Confidential")
                    objFileFormatError.RecordNo = intRecNo + 1
                    _ValidationErrors.Add(objFileFormatError)
                    _ErrorAtMandatoryField = True
                End If

                ' An empty settlement account is allowed. Because there is no trim, a value of
                ' only spaces has length > 0, matches the regex and is rejected.
                If drwCurrent("Settlement Account No.").ToString.Length > 0 And regexAlphaNumeric.IsMatch(drwCurrent("Settlement Account No.").ToString) Then
                    objFileFormatError = New FileFormatError
                    objFileFormatError.ColumnName = "Settlement Account No."
                    objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No.").Ordinal + 1
                    objFileFormatError.Description = String.Format("Record: {0} Field: '{1}' allows only alpha-numeric (a-z, A-Z, 0-9).", intRecNo + 1, "Settlement Account No.")
                    objFileFormatError.RecordNo = intRecNo + 1
                    _ValidationErrors.Add(objFileFormatError)
                    _ErrorAtMandatoryField = True
                End If

                ' The value must equal, ignoring case, one item of the comma-separated
                ' DefaultValue list. With "GIRO,RTGS", "rtgs" passes. The items are not trimmed,
                ' so with "GIRO, RTGS" the value "RTGS" would not match " RTGS". If DefaultValue
                ' is empty, any value is accepted.
                If drwCurrent("Payment System").ToString.Trim() <> String.Empty Then
                    Dim blnValid As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Payment System").DefaultValue) Then
                        If TblBankFields("Payment System").DefaultValue.Length > 0 Then
                            For Each strDefault As String In TblBankFields("Payment System").DefaultValue.Split(","c)
                                If drwCurrent("Payment System").ToString.Equals(strDefault, StringComparison.InvariantCultureIgnoreCase) = True Then
                                    blnValid = True
                                    Exit For
                                End If
                            Next strDefault

                            If blnValid = False Then
                                objFileFormatError = New FileFormatError
                                objFileFormatError.ColumnName = "Payment System"
                                objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns("Payment System").Ordinal + 1
                                objFileFormatError.Description = String.Format("Record: {0} Field: '{1}' is not valid.", intRecNo + 1, "Payment System")
                                objFileFormatError.RecordNo = intRecNo + 1
                                _ValidationErrors.Add(objFileFormatError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If

                ' Both checks run independently. "abc" fails IsNumeric and Val gives 0, so it gets
                ' both errors. "12abc" fails only the numeric check, because Val reads the leading
                ' 12.
                If drwCurrent("Amount").ToString.Trim() <> String.Empty Then
                    ' Amount validation
                    If Not IsNumeric(drwCurrent("Amount").ToString) Then
                        AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, _
                            String.Format("Record: {0} Field: '{1}' must be numeric.", intRecNo + 1, "Amount"), intRecNo + 1, True)
                    End If

                    ' Amount > 0 validation
                    If Val(drwCurrent("Amount").ToString.Trim()) <= 0 Then
                        objFileFormatError = New FileFormatError
                        objFileFormatError.ColumnName = "Amount"
                        objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                        objFileFormatError.Description = String.Format("Record: {0} Field: '{1}' must be greater than zero.", intRecNo + 1, "Amount")
                        objFileFormatError.RecordNo = intRecNo + 1
                        _ValidationErrors.Add(objFileFormatError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' A blank bank code is skipped. A non-blank code fails on any non-alphanumeric
                ' character, including inner spaces.
                If drwCurrent("Beneficiary Bank Code").ToString.Trim() <> String.Empty Then
                    If regexAlphaNumeric.IsMatch(drwCurrent("Beneficiary Bank Code").ToString) Then
                        objFileFormatError = New FileFormatError
                        objFileFormatError.ColumnName = "Beneficiary Bank Code"
                        objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank Code").Ordinal + 1
                        objFileFormatError.Description = String.Format("Record: {0} Field: '{1}' allows only alpha-numeric (a-z, A-Z, 0-9).", intRecNo + 1, "Beneficiary Bank Code")
                        objFileFormatError.RecordNo = intRecNo + 1
                        _ValidationErrors.Add(objFileFormatError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Country-specific checks run after the common ones and receive the zero-based row
                ' counter.
                If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                    ValidateINFields(drwCurrent, intRecNo)
                ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    ValidateMYFields(drwCurrent, intRecNo)
                End If

                ' A blank Invoice Date is allowed. Otherwise IsDateDataType must accept it in the
                ' DateFormat configured for the field. The parsed date is not used after this
                ' check.
                If drwCurrent("Invoice Date").ToString.Trim <> String.Empty AndAlso Not IsDateDataType(drwCurrent("Invoice Date").ToString, String.Empty, TblBankFields("Invoice Date").DateFormat, dtmParsedDate, True) Then
                    objFileFormatError = New FileFormatError
                    objFileFormatError.ColumnName = "Invoice Date"
                    objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns("Invoice Date").Ordinal + 1
                    objFileFormatError.Description = String.Format("Record: {0} Field: '{1}' should be a valid date.", intRecNo + 1, "Invoice Date")
                    objFileFormatError.RecordNo = intRecNo + 1
                    _ValidationErrors.Add(objFileFormatError)
                    _ErrorAtMandatoryField = True
                End If

                ' The invoice-detail checks apply only when at least one of Invoice Number,
                ' Invoice Description or Invoice Date has text.
                If drwCurrent("Invoice Number").ToString.Trim <> String.Empty OrElse drwCurrent("Invoice Description").ToString.Trim <> String.Empty OrElse drwCurrent("Invoice Date").ToString.Trim <> String.Empty Then

                    ' An amount that is blank or exactly "0" counts as missing. "0.00" does not
                    ' take this branch and only has to pass the numeric test below.
                    If drwCurrent("Invoice Amount").ToString.Trim = String.Empty OrElse drwCurrent("Invoice Amount") = "0" Then
                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, _
                            String.Format("{0}: {1} Field:{2} is mandatory when 'Invoice Number', 'Invoice Description' or 'Invoice Date' is available.", "Record", intRecNo + 1, "Invoice Amount"), intRecNo + 1, True)
                    End If

                    If drwCurrent("Invoice Amount").ToString.Trim() <> String.Empty Then
                        If Not IsNumeric(drwCurrent("Invoice Amount").ToString) Then
                            AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, _
                                String.Format("Record: {0} Field: '{1}' must be numeric.", intRecNo + 1, "Invoice Amount"), intRecNo + 1, True)
                        End If
                    End If

                    ' TDS, Discount and Net amounts are optional. When present they need only be
                    ' numeric, and this method does not compare them with each other.
                    If drwCurrent("TDS Amount").ToString.Trim() <> String.Empty Then
                        If Not IsNumeric(drwCurrent("TDS Amount").ToString) Then
                            AddValidationError("TDS Amount", _PreviewTable.Columns("TDS Amount").Ordinal + 1, _
                                String.Format("Record: {0} Field: '{1}' must be numeric.", intRecNo + 1, "TDS Amount"), intRecNo + 1, True)
                        End If
                    End If

                    If drwCurrent("Discount Amount").ToString.Trim() <> String.Empty Then
                        If Not IsNumeric(drwCurrent("Discount Amount").ToString) Then
                            AddValidationError("Discount Amount", _PreviewTable.Columns("Discount Amount").Ordinal + 1, _
                                String.Format("Record: {0} Field: '{1}' must be numeric.", intRecNo + 1, "Discount Amount"), intRecNo + 1, True)
                        End If
                    End If


                    If drwCurrent("Net Amount").ToString.Trim() <> String.Empty Then
                        If Not IsNumeric(drwCurrent("Net Amount").ToString) Then
                            AddValidationError("Net Amount", _PreviewTable.Columns("Net Amount").Ordinal + 1, _
                                String.Format("Record: {0} Field: '{1}' must be numeric.", intRecNo + 1, "Net Amount"), intRecNo + 1, True)
                        End If
                    End If

                End If


                ' Each processed row advances the counter once, matching the increment on the skip
                ' path, so numbering stays aligned.
                intRecNo += 1

            Next drwCurrent

            ' Called only after every row has been checked and cleaned; CalculateRecTotal runs
            ' before ValidateTotalAmountValues.
            Call CalculateRecTotal()
            Call ValidateTotalAmountValues()

        Catch ex As Exception
            ' Only the original message text is carried over. The original exception is not
            ' attached, so its type and stack trace are lost to callers.
            Throw New System.Exception("Error on validation : " & ex.Message.ToString)
        End Try
    End Sub

End Class
