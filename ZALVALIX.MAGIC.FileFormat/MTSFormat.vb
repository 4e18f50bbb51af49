' Turns a preview DataTable of payment rows into a comma-separated text file written in the
' Windows-874 code page. Each row holds one P record, up to three withholding-tax sets (W1 to W3)
' and up to three invoice sets (I1 to I3). Fields are reached both by name and by fixed column
' position: 1 to 13 for the P record, 14 to 40, 41 to 67 and 68 to 94 for the tax sets, and 95 to
' 101, 102 to 108 and 109 to 115 for the invoice sets, so the table's column order must keep that
' layout. ApplyTranslation and FormatOutput rewrite cells in place, the validation methods record
' problems through AddValidationError, GenerateConsolidatedData merges rows sharing group-by
' values and reruns formatting and validation, and GenerateFile serialises the result.
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text

''' <summary>
''' Supplies the MTS field lists and overrides the base pipeline steps. The lists are Shared arrays,
''' so every instance reads the same data and a change to one element is seen by all of them.
''' </summary>
Public Class MTSFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Column treated as the payment amount by ConversionValidation, GenerateConsolidatedData and
    ''' the base class through AmountFieldName. Several methods here also use the literal "Gross
    ''' Amount" directly, so this value and those literals name the same column.
    ''' </summary>
    Private Shared _amountFieldName As String = "Gross Amount"

    ''' <summary>
    ''' Column names a user may choose as consolidation group-by keys: the thirteen reference
    ''' columns plus "Consolidate Field". GenerateConsolidatedData treats that column as a special
    ''' case, and Validate leaves it out of its double-quote check.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"Record Type-P", "Beneficiary Name", _
                                                       "Account No.", "Bank Code", "Branch Code", _
                                                       "Bank Charge", "Service Type", _
                                                       "Gross Amount", "Fax No.", _
                                                       "E-mail Address", "Attention", _
                                                       "Message to Beneficiary", _
                                                       "WHT Delivery Method", _
                                                       "Consolidate Field"}
    ''' <summary>
    ''' Column names allowed as reference fields, whose values GenerateConsolidatedData joins with
    ''' commas across each group. These are the thirteen P-record columns, without "Consolidate
    ''' Field".
    ''' </summary>
    Private Shared _validReferenceFields() As String = {"Record Type-P", "Beneficiary Name", _
                                                          "Account No.", "Bank Code", "Branch Code", _
                                                          "Bank Charge", "Service Type", _
                                                          "Gross Amount", "Fax No.", _
                                                          "E-mail Address", "Attention", _
                                                          "Message to Beneficiary", _
                                                          "WHT Delivery Method"}

    ''' <summary>
    ''' Public list of editable columns: 13 P-record names, 27 for each of the three tax sets and 7
    ''' for each of the three invoice sets. That makes 13 + 81 + 21 = 115 names, the same count as
    ''' the columns 1 to 115 that GenerateFile writes by position.
    ''' </summary>
    Private Shared _editableFields() As String = { _
                                            "Record Type-P", "Beneficiary Name", _
                                            "Account No.", "Bank Code", "Branch Code", _
                                            "Bank Charge", "Service Type", _
                                            "Gross Amount", "Fax No.", _
                                            "E-mail Address", "Attention", _
                                            "Message to Beneficiary", _
                                            "WHT Delivery Method", _
                                            "W1-Record Type-W", "W1-W/H Tax No.", "W1-Name", "W1-Address", "W1-Tax ID/ID Card No.", "W1-No. (in the form)", _
                                            "W1-Tax Form", "W1-The Payer of Income", "W1-The Payer of Income Description ", _
                                            "W1-Type of Income (1)", "W1-Type of Income (1) Description", "W1-Date (1)", "W1-Amount Paid (1)", "W1-Tax Rate (1)", "W1-WHT Amount (1)", _
                                            "W1-Type of Income (2)", "W1-Type of Income (2) Description", "W1-Date (2)", "W1-Amount Paid (2)", "W1-Tax Rate (2)", "W1-WHT Amount (2)", _
                                            "W1-Type of Income (3)", "W1-Type of Income (3) Description", "W1-Date (3)", "W1-Amount Paid (3)", "W1-Tax Rate (3)", "W1-WHT Amount (3)", _
                                            "W2-Record Type-W", "W2-W/H Tax No.", "W2-Name", "W2-Address", "W2-Tax ID/ID Card No.", "W2-No. (in the form)", _
                                            "W2-Tax Form", "W2-The Payer of Income", "W2-The Payer of Income Description ", _
                                            "W2-Type of Income (1)", "W2-Type of Income (1) Description", "W2-Date (1)", "W2-Amount Paid (1)", "W2-Tax Rate (1)", "W2-WHT Amount (1)", _
                                            "W2-Type of Income (2)", "W2-Type of Income (2) Description", "W2-Date (2)", "W2-Amount Paid (2)", "W2-Tax Rate (2)", "W2-WHT Amount (2)", _
                                            "W2-Type of Income (3)", "W2-Type of Income (3) Description", "W2-Date (3)", "W2-Amount Paid (3)", "W2-Tax Rate (3)", "W2-WHT Amount (3)", _
                                            "W3-Record Type-W", "W3-W/H Tax No.", "W3-Name", "W3-Address", "W3-Tax ID/ID Card No.", "W3-No. (in the form)", _
                                            "W3-Tax Form", "W3-The Payer of Income", "W3-The Payer of Income Description ", _
                                            "W3-Type of Income (1)", "W3-Type of Income (1) Description", "W3-Date (1)", "W3-Amount Paid (1)", "W3-Tax Rate (1)", "W3-WHT Amount (1)", _
                                            "W3-Type of Income (2)", "W3-Type of Income (2) Description", "W3-Date (2)", "W3-Amount Paid (2)", "W3-Tax Rate (2)", "W3-WHT Amount (2)", _
                                            "W3-Type of Income (3)", "W3-Type of Income (3) Description", "W3-Date (3)", "W3-Amount Paid (3)", "W3-Tax Rate (3)", "W3-WHT Amount (3)", _
                                            "I1-Record Type-I", "I1-Invoice No.", "I1-Invoice Date", "I1-Description", "I1-Invoice Amount", "I1-VAT", "I1-Net Amount", _
                                            "I2-Record Type-I", "I2-Invoice No.", "I2-Invoice Date", "I2-Description", "I2-Invoice Amount", "I2-VAT", "I2-Net Amount", _
                                            "I3-Record Type-I", "I3-Invoice No.", "I3-Invoice Date", "I3-Description", "I3-Invoice Amount", "I3-VAT", "I3-Net Amount" _
                                            }

    ''' <summary>
    ''' Free-text columns handed to the base class through AutoTrimmableFields. Codes, amounts,
    ''' rates and dates are not in this list; only names, addresses, contact fields and descriptions
    ''' are.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Beneficiary Name", _
                                                         "Fax No.", _
                                                         "E-mail Address", "Attention", _
                                                         "Message to Beneficiary", _
                                                         "W1-W/H Tax No.", "W2-W/H Tax No.", "W3-W/H Tax No.", _
                                                         "W1-Name", "W2-Name", "W3-Name", _
                                                         "W1-Address", "W2-Address", "W3-Address", _
                                                         "W1-No. (in the form)", "W2-No. (in the form)", "W3-No. (in the form)", _
                                                         "W1-The Payer of Income Description", "W2-The Payer of Income Description", "W3-The Payer of Income Description", _
                                                         "W1-Type of Income (1) Description", "W2-Type of Income (1) Description", "W3-Type of Income (1) Description", _
                                                         "W1-Type of Income (2) Description", "W2-Type of Income (2) Description", "W3-Type of Income (2) Description", _
                                                         "W1-Type of Income (3) Description", "W2-Type of Income (3) Description", "W3-Type of Income (3) Description", _
                                                         "I1-Description", "I2-Description", "I3-Description"}
    ''' <summary>
    ''' The 27 column names of tax set W1. ApplyTranslation uses membership in this array to decide
    ''' that a translated field belongs to W1, and then skips it whenever TaxRecordExists finds the
    ''' set empty in the row.
    ''' </summary>
    Private Shared _fieldsTaxRecord1() As String = _
        {"W1-Record Type-W", "W1-W/H Tax No.", "W1-Name", "W1-Address", "W1-Tax ID/ID Card No.", "W1-No. (in the form)", _
         "W1-Tax Form", "W1-The Payer of Income", "W1-The Payer of Income Description", _
         "W1-Type of Income (1)", "W1-Type of Income (1) Description", "W1-Date (1)", "W1-Amount Paid (1)", "W1-Tax Rate (1)", "W1-WHT Amount (1)", _
         "W1-Type of Income (2)", "W1-Type of Income (2) Description", "W1-Date (2)", "W1-Amount Paid (2)", "W1-Tax Rate (2)", "W1-WHT Amount (2)", _
         "W1-Type of Income (3)", "W1-Type of Income (3) Description", "W1-Date (3)", "W1-Amount Paid (3)", "W1-Tax Rate (3)", "W1-WHT Amount (3)"}

    ''' <summary>
    ''' Same 27-name layout as the W1 list, for tax set W2, used the same way by ApplyTranslation.
    ''' </summary>
    Private Shared _fieldsTaxRecord2() As String = _
        {"W2-Record Type-W", "W2-W/H Tax No.", "W2-Name", "W2-Address", "W2-Tax ID/ID Card No.", "W2-No. (in the form)", _
         "W2-Tax Form", "W2-The Payer of Income", "W2-The Payer of Income Description", _
         "W2-Type of Income (1)", "W2-Type of Income (1) Description", "W2-Date (1)", "W2-Amount Paid (1)", "W2-Tax Rate (1)", "W2-WHT Amount (1)", _
         "W2-Type of Income (2)", "W2-Type of Income (2) Description", "W2-Date (2)", "W2-Amount Paid (2)", "W2-Tax Rate (2)", "W2-WHT Amount (2)", _
         "W2-Type of Income (3)", "W2-Type of Income (3) Description", "W2-Date (3)", "W2-Amount Paid (3)", "W2-Tax Rate (3)", "W2-WHT Amount (3)"}

    ''' <summary>
    ''' Same 27-name layout, for tax set W3, used the same way by ApplyTranslation.
    ''' </summary>
    Private Shared _fieldsTaxRecord3() As String = _
        {"W3-Record Type-W", "W3-W/H Tax No.", "W3-Name", "W3-Address", "W3-Tax ID/ID Card No.", "W3-No. (in the form)", _
         "W3-Tax Form", "W3-The Payer of Income", "W3-The Payer of Income Description", _
         "W3-Type of Income (1)", "W3-Type of Income (1) Description", "W3-Date (1)", "W3-Amount Paid (1)", "W3-Tax Rate (1)", "W3-WHT Amount (1)", _
         "W3-Type of Income (2)", "W3-Type of Income (2) Description", "W3-Date (2)", "W3-Amount Paid (2)", "W3-Tax Rate (2)", "W3-WHT Amount (2)", _
         "W3-Type of Income (3)", "W3-Type of Income (3) Description", "W3-Date (3)", "W3-Amount Paid (3)", "W3-Tax Rate (3)", "W3-WHT Amount (3)"}

    ''' <summary>
    ''' The seven column names of invoice set I1. ApplyTranslation gates translations of these
    ''' fields on InvoiceRecordExists for set 1.
    ''' </summary>
    Private Shared _fieldsInvoiceRecord1() As String = _
        {"I1-Record Type-I", "I1-Invoice No.", "I1-Invoice Date", "I1-Description", "I1-Invoice Amount", "I1-VAT", "I1-Net Amount"}

    ''' <summary>
    ''' Seven column names of invoice set I2, gated on InvoiceRecordExists for set 2.
    ''' </summary>
    Private Shared _fieldsInvoiceRecord2() As String = _
        {"I2-Record Type-I", "I2-Invoice No.", "I2-Invoice Date", "I2-Description", "I2-Invoice Amount", "I2-VAT", "I2-Net Amount"}

    ''' <summary>
    ''' Seven column names of invoice set I3, gated on InvoiceRecordExists for set 3.
    ''' </summary>
    Private Shared _fieldsInvoiceRecord3() As String = _
        {"I3-Record Type-I", "I3-Invoice No.", "I3-Invoice Date", "I3-Description", "I3-Invoice Amount", "I3-VAT", "I3-Net Amount"}

    ''' <summary>
    ''' Returns the Shared array itself rather than a copy, so a caller that edits an element edits
    ''' the list for every MTSFormat instance.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Shared, so callers can read the editable columns without creating an instance. Arrays are
    ''' reference types, so the same array object is handed out on every call.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    ''' <summary>
    ''' Reports "Gross Amount" to the base class; the value comes from the same Shared field that
    ''' ConversionValidation and consolidation read directly.
    ''' </summary>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Format name given to the base class; OutputFormatString returns the same literal for callers
    ''' without an instance.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "MTS"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validReferenceFields
        End Get
    End Property

    ''' <summary>
    ''' Shared counterpart of FileFormatName that repeats the same "MTS" literal, for code that
    ''' needs the name without an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "MTS"
    End Function

    ''' <summary>
    ''' Rewrites cells of every preview row from the translator settings, applying the settings one
    ''' after another. A later setting therefore sees the result of an earlier one on the same cell.
    ''' Settings aimed at a tax or invoice column are skipped for rows where that whole set is
    ''' empty, so translation does not create a set that the row lacks.
    ''' </summary>
    Protected Overrides Sub ApplyTranslation()
        ' Filled ByRef by TaxRecordExists or InvoiceRecordExists before each read, so a value left
        ' over from an earlier setting is not what the checks below test.
        Dim recordExist As Boolean = False
        Try
            For Each row As DataRow In _PreviewTable.Rows
                For Each drTranslator As TranslatorSetting In _DataModel.TranslatorSettings
                    ' Array.IndexOf compares case-sensitively. A BankFieldName that differs from
                    ' the listed name only in case matches none of these branches and is applied
                    ' like a P-record field, without the set check.
                    If System.Array.IndexOf(_fieldsTaxRecord1, drTranslator.BankFieldName) <> -1 Then
                        ' Sets recordExist from columns 14 to 40 of this row; any non-empty cell
                        ' in that range counts as the W1 set being present.
                        TaxRecordExists(row, recordExist, 1)
                        ' An empty W1 set means this setting is skipped for this row only; the
                        ' next row is checked afresh.
                        If recordExist = False Then Continue For
                        'Condition below for Type of Income Description field in TSR sheets
                        If drTranslator.BankFieldName.Equals("W1-Type of Income (2)", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                            Not DoTypeofIncomeFieldsHaveValue(row, 1, 2) Then Continue For
                        If drTranslator.BankFieldName.Equals("W1-Type of Income (3)", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                            Not DoTypeofIncomeFieldsHaveValue(row, 1, 3) Then Continue For

                    ElseIf System.Array.IndexOf(_fieldsTaxRecord2, drTranslator.BankFieldName) <> -1 Then
                        ' Same gating for tax set W2, whose presence is decided by columns 41 to
                        ' 67.
                        TaxRecordExists(row, recordExist, 2)
                        If recordExist = False Then Continue For
                        'Condition below for Type of Income Description field in TSR sheets
                        If drTranslator.BankFieldName.Equals("W2-Type of Income (2)", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                            Not DoTypeofIncomeFieldsHaveValue(row, 2, 2) Then Continue For
                        If drTranslator.BankFieldName.Equals("W2-Type of Income (3)", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                         Not DoTypeofIncomeFieldsHaveValue(row, 2, 3) Then Continue For

                    ElseIf System.Array.IndexOf(_fieldsTaxRecord3, drTranslator.BankFieldName) <> -1 Then
                        ' Same gating for tax set W3, whose presence is decided by columns 68 to
                        ' 94.
                        TaxRecordExists(row, recordExist, 3)
                        If recordExist = False Then Continue For
                        'Condition below for Type of Income Description field in TSR sheets
                        If drTranslator.BankFieldName.Equals("W3-Type of Income (2)", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                            Not DoTypeofIncomeFieldsHaveValue(row, 3, 2) Then Continue For
                        If drTranslator.BankFieldName.Equals("W3-Type of Income (3)", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                         Not DoTypeofIncomeFieldsHaveValue(row, 3, 3) Then Continue For

                    ElseIf System.Array.IndexOf(_fieldsInvoiceRecord1, drTranslator.BankFieldName) <> -1 Then
                        ' Invoice sets have no per-line gate: once any of the set's seven columns
                        ' holds a value, every translation for that set applies.
                        InvoiceRecordExists(row, recordExist, 1)
                        If recordExist = False Then Continue For

                    ElseIf System.Array.IndexOf(_fieldsInvoiceRecord2, drTranslator.BankFieldName) <> -1 Then
                        InvoiceRecordExists(row, recordExist, 2)
                        If recordExist = False Then Continue For

                    ElseIf System.Array.IndexOf(_fieldsInvoiceRecord3, drTranslator.BankFieldName) <> -1 Then
                        InvoiceRecordExists(row, recordExist, 3)
                        If recordExist = False Then Continue For

                    End If

                    ' An empty CustomerValue means unconditional replacement: the cell becomes
                    ' BankValue whatever it held, an empty cell included.
                    If drTranslator.CustomerValue = String.Empty Then
                        row(drTranslator.BankFieldName) = drTranslator.BankValue
                    Else
                        ' The marker "_*_*_" works as a default: BankValue is written only when
                        ' the cell is null or empty, and an existing value is kept.
                        If drTranslator.CustomerValue.Equals("_*_*_") Then
                            If String.IsNullOrEmpty(row(drTranslator.BankFieldName)) Then
                                row(drTranslator.BankFieldName) = drTranslator.BankValue
                            End If
                        ElseIf drTranslator.CustomerValue.Equals(row(drTranslator.BankFieldName).ToString, StringComparison.InvariantCultureIgnoreCase) Then
                            ' Otherwise the cell is replaced only on a case-insensitive match of
                            ' its text. With CustomerValue "ben" and BankValue "BEN", a cell
                            ' holding "Ben" becomes "BEN", while a cell holding "OUR" is left
                            ' alone.
                            row(drTranslator.BankFieldName) = drTranslator.BankValue
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message carries the method name
            ' and the inner message; the caught exception is not attached as InnerException.
            Throw New Exception(String.Format("Error applying Translation Settings(ApplyTranslation) : {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' The header is the text of the first row's File Format Type cell; other rows' values for that
    ''' column are not read here. An empty table gives an empty header, which GenerateFile still
    ''' writes as a blank first line.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        'check the first Detial if it has a header written to the grid.
        If _PreviewTable.Rows.Count > 0 Then _
            _Header = _PreviewTable.Rows(0).Item("File Format Type").ToString Else _Header = ""
    End Sub

    ''' <summary>
    ''' Normalises every row in place: codes are upper-cased or zero-padded, phone-like numbers are
    ''' stripped of punctuation, e-mail lists are re-joined, unused income lines are cleared,
    ''' missing WHT amounts are computed, and W/H tax numbers are assigned when AutoGenerateTaxNo is
    ''' on. GenerateConsolidatedData and GenerateOutputFormat1 call it again. Every step yields the
    ''' same value when applied twice, except the tax-number step, which restarts its sequence and
    ''' overwrites earlier numbers.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim amtfield As String = String.Empty
        Dim tax_form As String = String.Empty
        Dim tax_no As String = String.Empty
        Dim tax_rate As String = String.Empty
        Dim tax_amt As String = String.Empty
        ' Counter shared across all rows and tax sets of one call, so numbers run 0001, 0002 and
        ' so on through the whole table rather than restarting per row.
        Dim wht_seq_no As Long = 0
        ' Timestamp prefix of the form yyyyMMdd-HHmmss- built once per call, so every W/H tax
        ' number generated in the same call starts with the same text.
        Dim str_wht_no As String = String.Format("{0}{1}{2}-{3}{4}{5}-", Now.Year.ToString("0000", enUSCulture), Now.Month.ToString("00"), Now.Day.ToString("00"), Now.Hour.ToString("00"), Now.Minute.ToString("00"), Now.Second.ToString("00"))

        For Each datarow As DataRow In _PreviewTable.Rows
            ' Only non-empty values are touched; a charge typed as "ben" becomes "BEN".
            If Not IsNothingOrEmptyString(datarow("Bank Charge")) Then datarow("Bank Charge") = datarow("Bank Charge").ToString().ToUpper()

            ' Left-pads with zeros to the DataLength of the Service Type field in the master
            ' template. With a length of 2, "1" becomes "01"; a value already at or over that
            ' length is left unchanged, because PadLeft does not truncate.
            If Not IsNothingOrEmptyString(datarow("Service Type")) Then datarow("Service Type") = datarow("Service Type").ToString().PadLeft(TblBankFields("Service Type").DataLength.Value, "0"c)
            ' Upper-cases the delivery method and removes double quotes, so an input of c, or of D
            ' wrapped in quotes, reaches Validate as C or D.
            If Not IsNothingOrEmptyString(datarow("WHT Delivery Method")) Then datarow("WHT Delivery Method") = datarow("WHT Delivery Method").ToString().ToUpper().Replace("""", "")
            If Not IsNothingOrEmptyString(datarow("WHT Delivery Method")) Then datarow("WHT Delivery Method") = datarow("WHT Delivery Method").ToString().ToUpper().Replace("""", "")
            ' Removes parentheses and hyphens and then trims, so "(02)-123-4567" becomes
            ' "021234567". Inner spaces stay, and Validate's digits-only check reports them.
            If datarow("Account No.") <> "" Then datarow("Account No.") = datarow("Account No.").ToString().Replace("(", "").Replace(")", "").Replace("-", "").Trim()
            ' Same clean-up for the fax number, ahead of its digits-only check in Validate.
            If datarow("Fax No.") <> "" Then datarow("Fax No.") = datarow("Fax No.").ToString().Replace("(", "").Replace(")", "").Replace("-", "").Trim()
            If datarow("E-mail Address") <> "" Then
                datarow("E-mail Address") = datarow("E-mail Address").ToString().Replace(",", ";")
                Dim sbAddress As New StringBuilder
                Dim strArr As String() = datarow("E-mail Address").ToString().Split(";"c)
                For Each x As String In strArr
                    sbAddress.Append(x.Trim)
                    sbAddress.Append(";")
                Next
                ' Drops the ";" appended after the last address. Split returns at least one
                ' element, so the builder is not empty when Substring runs.
                datarow("E-mail Address") = sbAddress.ToString.Substring(0, sbAddress.ToString.Length - 1)
            End If

            ' Lower-case tax record markers such as "w" are upper-cased before output for each of
            ' the three sets.
            For label_mod As Integer = 1 To 3
                If Not IsNothingOrEmptyString(datarow(String.Format("W{0}-Record Type-W", label_mod))) Then
                    datarow(String.Format("W{0}-Record Type-W", label_mod)) = datarow(String.Format("W{0}-Record Type-W", label_mod)).ToString().ToUpper()
                End If
            Next

            ' taxset also serves as the invoice set number for the Invoice Amount and VAT steps
            ' below, because both kinds of set run from 1 to 3.
            For taxset As Integer = 1 To 3
                For inc As Integer = 1 To 3
                    amtfield = String.Format("W{0}-Amount Paid ({1})", taxset, inc)
                    tax_rate = String.Format("W{0}-Tax Rate ({1})", taxset, inc)
                    tax_amt = String.Format("W{0}-WHT Amount ({1})", taxset, inc)

                    ' Removes the data model's thousand separator, so "1,000.50" with separator
                    ' "," becomes "1000.50". This must run before the Val checks below, because
                    ' Val stops at the first comma and would read "1,000" as 1.
                    If datarow(amtfield).ToString() <> "" Then datarow(amtfield) = datarow(amtfield).ToString().Replace(_DataModel.ThousandSeparator, "")


                    If inc <> 1 Then
                        If IsNothingOrEmptyString(datarow(String.Format("W{0}-Type of Income ({1})", taxset, inc))) Then
                            datarow(String.Format("W{0}-Type of Income ({1}) Description", taxset, inc)) = String.Empty
                            datarow(String.Format("W{0}-Date ({1})", taxset, inc)) = String.Empty
                            datarow(amtfield) = String.Empty
                            datarow(tax_rate) = String.Empty
                            datarow(tax_amt) = String.Empty
                        End If
                    End If

                    If inc = 1 Then
                        If Val(datarow(amtfield).ToString) <> 0 And IsNothingOrEmptyString(datarow(tax_amt)) And Val(datarow(tax_rate).ToString) > 0 Then
                            datarow(tax_amt) = ((Decimal.Parse(datarow(amtfield)) * Decimal.Parse(datarow(tax_rate))) / 100D).ToString("#.00")
                        End If
                    Else
                        If Not IsNothingOrEmptyString(datarow(String.Format("W{0}-Type of Income ({1})", taxset, inc))) AndAlso Val(datarow(amtfield).ToString) <> 0 And IsNothingOrEmptyString(datarow(tax_amt)) And Val(datarow(tax_rate).ToString) > 0 Then
                            datarow(tax_amt) = ((Decimal.Parse(datarow(amtfield)) * Decimal.Parse(datarow(tax_rate))) / 100D).ToString("#.00")
                        End If
                    End If
                Next

                'Invoice Amount
                If IsNumeric(datarow(String.Format("I{0}-Invoice Amount", taxset)).ToString()) AndAlso CDbl(datarow(String.Format("I{0}-Invoice Amount", taxset)).ToString()) = 0 Then
                    ' A numeric zero invoice amount such as "0" or "0.00" is blanked, so it is
                    ' neither range-checked nor written. Non-numeric text is left as it is for
                    ' Validate to report.
                    datarow(String.Format("I{0}-Invoice Amount", taxset)) = ""
                End If
                'VAT
                If IsNumeric(datarow(String.Format("I{0}-VAT", taxset)).ToString()) AndAlso Val(datarow(String.Format("I{0}-VAT", taxset)).ToString()) = 0 Then
                    ' Same for VAT: a zero VAT leaves the field empty in the output.
                    datarow(String.Format("I{0}-VAT", taxset)) = ""
                End If

                'Auto Generate W/H tax no.
                If AutoGenerateTaxNo = True AndAlso datarow(String.Format("W{0}-Record Type-W", taxset)).ToString() <> String.Empty Then
                    ' Only sets with a non-empty Record Type-W are numbered. The counter stops
                    ' rising at 9999, so the ten-thousandth and every later set in the same call
                    ' all receive 9999.
                    If wht_seq_no < 9999 Then wht_seq_no = wht_seq_no + 1
                    ' Writes the prefix followed by the four-digit counter, for example the prefix
                    ' plus "0001", over any W/H Tax No. already present. Numbering follows row
                    ' order, and within a row it runs from W1 to W3.
                    datarow(String.Format("W{0}-W/H Tax No.", taxset)) = String.Format("{0}{1}", str_wht_no, wht_seq_no.ToString("0000"))

                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Reports required fields left empty: the header's File Format Type, seven P-record fields on
    ''' each checked row, and the mandatory columns of each tax or invoice set that is present. Rows
    ''' marked as consolidated followers are skipped, and currentRow is not advanced for them, so
    ''' reported row numbers count only the rows actually checked.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Const ROW_STARTNUMBER As Integer = 0
        Dim currentRow As Integer = ROW_STARTNUMBER
        Dim tRecordExist As Boolean
        Dim iRecordExist As Boolean
        Dim taxSetNo As Integer = 0
        Dim amtField As String = ""

        Try
            'Validate Header
            If IsNothingOrEmptyString(_PreviewTable.Rows(0).Item("File Format Type").ToString) Then
                ' Only the first row is read for the header, and its error is logged against row
                ' 0. An empty table throws at Rows(0), which surfaces as the MagicException at the
                ' end of this method.
                AddValidationError("File Format Type", _PreviewTable.Columns("File Format Type").Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Header", "", "File Format Type"), currentRow, True)
            End If
            'Validate Record
            For Each datarow As DataRow In _PreviewTable.Rows
                ' After consolidation, every row except the first of its group has P_grp_no -1 and
                ' holds only invoice data, so its cleared P and tax columns are not reported as
                ' missing.
                If ConsolidatedRecords > 0 AndAlso datarow("P_grp_no") = -1 Then Continue For

                ' Each of these seven P-record fields must hold text; the message uses the
                ' one-based row number currentRow + 1.
                For Each rec As String In {"Record Type-P", "Account No.", "Bank Code", "Branch Code", "Bank Charge", "Service Type", "Gross Amount"}
                    If Not (IsNothingOrEmptyString(datarow(rec).ToString)) Then Continue For
                    AddValidationError(rec, _PreviewTable.Columns(rec).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, rec), currentRow + 1, True)
                Next

                ' For each listed tax column, the W1, W2 or W3 prefix selects the set. The column
                ' is required only when TaxRecordExists finds any value in that set, so a row with
                ' no W2 data at all is not asked for W2 fields.
                For Each strFieldName As String In {"W1-Record Type-W", "W1-W/H Tax No.", "W1-Name", "W1-Address", "W1-Tax ID/ID Card No.", "W1-Tax Form", _
                                                   "W1-Type of Income (1)", _
                                                   "W1-Amount Paid (1)", "W1-WHT Amount (1)", _
                                                   "W2-Record Type-W", "W2-W/H Tax No.", "W2-Name", "W2-Address", "W2-Tax ID/ID Card No.", "W2-Tax Form", _
                                                   "W2-Type of Income (1)", _
                                                   "W2-Amount Paid (1)", "W2-WHT Amount (1)", _
                                                   "W3-Record Type-W", "W3-W/H Tax No.", "W3-Name", "W3-Address", "W3-Tax ID/ID Card No.", "W3-Tax Form", _
                                                   "W3-Type of Income (1)", _
                                                   "W3-Amount Paid (1)", "W3-WHT Amount (1)"}
                    'check if Tax record exists.
                    If strFieldName.StartsWith("W1") Then taxSetNo = 1
                    If strFieldName.StartsWith("W2") Then taxSetNo = 2
                    If strFieldName.StartsWith("W3") Then taxSetNo = 3
                    ' Set presence is recomputed for every listed field; the result is the same
                    ' for all nine fields that belong to one set.
                    TaxRecordExists(datarow, tRecordExist, taxSetNo)
                    'Validate Tax Record
                    If tRecordExist = True Then
                        If Not (IsNothingOrEmptyString(datarow(strFieldName).ToString)) Then Continue For
                        AddValidationError(strFieldName, _PreviewTable.Columns(strFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, strFieldName), currentRow + 1, True)
                    End If
                Next
                'Validate Tax Record for Amount Paid
                For taxSetNo = 1 To 3
                    TaxRecordExists(datarow, tRecordExist, taxSetNo)
                    If tRecordExist = True Then

                        amtField = String.Format("W{0}-Amount Paid (2)", taxSetNo)
                        If datarow(String.Format("W{0}-Type of Income (2)", taxSetNo)).ToString.Trim <> String.Empty AndAlso datarow(amtField).ToString.Trim = String.Empty Then
                            AddValidationError(amtField, _PreviewTable.Columns(amtField).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, amtField), currentRow + 1, True)
                        End If
                        amtField = String.Format("W{0}-Amount Paid (3)", taxSetNo)
                        If datarow(String.Format("W{0}-Type of Income (3)", taxSetNo)).ToString.Trim <> String.Empty AndAlso datarow(amtField).ToString.Trim = String.Empty Then
                            AddValidationError(amtField, _PreviewTable.Columns(amtField).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, amtField), currentRow + 1, True)
                        End If
                        amtField = String.Format("W{0}-WHT Amount (2)", taxSetNo)
                        If datarow(String.Format("W{0}-Type of Income (2)", taxSetNo)).ToString.Trim <> String.Empty AndAlso datarow(amtField).ToString.Trim = String.Empty Then
                            AddValidationError(amtField, _PreviewTable.Columns(amtField).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, amtField), currentRow + 1, True)
                        End If
                        amtField = String.Format("W{0}-WHT Amount (3)", taxSetNo)
                        If datarow(String.Format("W{0}-Type of Income (3)", taxSetNo)).ToString.Trim <> String.Empty AndAlso datarow(amtField).ToString.Trim = String.Empty Then
                            AddValidationError(amtField, _PreviewTable.Columns(amtField).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, amtField), currentRow + 1, True)
                        End If
                    End If

                Next
                'Validate Invoice Record 

                For Each strFieldName As String In {"I1-Record Type-I", "I1-Invoice No.", "I1-Invoice Date", "I1-Net Amount", _
                                                    "I2-Record Type-I", "I2-Invoice No.", "I2-Invoice Date", "I2-Net Amount", _
                                                    "I3-Record Type-I", "I3-Invoice No.", "I3-Invoice Date", "I3-Net Amount"}
                    If strFieldName.StartsWith("I1") Then taxSetNo = 1
                    If strFieldName.StartsWith("I2") Then taxSetNo = 2
                    If strFieldName.StartsWith("I3") Then taxSetNo = 3
                    ' Required invoice columns are Record Type-I, Invoice No., Invoice Date and
                    ' Net Amount, checked only when the set has any value. Invoice Amount, VAT and
                    ' Description may stay blank; taxSetNo is reused here as the invoice set
                    ' number.
                    InvoiceRecordExists(datarow, iRecordExist, taxSetNo)
                    If iRecordExist = True Then
                        If Not (IsNothingOrEmptyString(datarow(strFieldName).ToString)) Then Continue For
                        AddValidationError(strFieldName, _PreviewTable.Columns(strFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, strFieldName), currentRow + 1, True)
                    End If
                Next
                ' Advanced only for rows that reach this point, so skipped follower rows do not
                ' take up row numbers.
                currentRow += 1
            Next
        Catch ex As Exception
            ' Failures are rethrown as MagicException carrying only the inner message.
            Throw New ZALVALIX.MAGIC.Common.MagicException("Error on validating Mandatory Fields: " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Checks formats and value ranges of every row and records each problem through
    ''' AddValidationError, continuing past errors so that one call reports them all. Most checks
    ''' apply only to non-empty fields, and tax and invoice sets are checked only when present. One
    ''' check also writes data: an empty Attention is filled with a default text.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim tRecordExist As Boolean
        Dim iRecordExist As Boolean
        ' Reused as a found-flag for both the Service Type list and the Type of Income code list;
        ' it is reset before each search.
        Dim ValidTaxFormValues As Boolean = False
        Const ROW_STARTNUMBER As Integer = 0
        Dim currentRow As Integer = ROW_STARTNUMBER

        ' tempTaxIncome, tempTaxForm and tempPayer are reused for several unrelated numeric fields
        ' and are reset to zero before each parse.
        Dim tempTaxIncome As Decimal = 0D
        Dim tempTaxForm As Decimal = 0D
        Dim tempPayer As Decimal = 0D
        Dim fieldname As String = String.Empty

        Dim regexAlphaNumeric As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Dim resultDateValue As DateTime
        ' Matches any character other than 0 to 9, so IsMatch returning True flags values such as
        ' "12-34" or "12 34" as non-numeric, while "0123" passes.
        Dim regexNumeric As New Regex("[^0-9]", RegexOptions.Compiled)
        ' Address pattern: dot-separated runs of letters, digits, underscore or hyphen, then "@",
        ' then dot-separated runs of letters, digits or hyphen, compared case-insensitively. An
        ' address containing "+" or starting with a dot does not match.
        Dim validatePattern As New Regex("^[a-z0-9_-]+(\.[a-z0-9_-]+)*@[a-z0-9-]+(\.[a-z0-9-]+)*$", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        'validate details
        Try
            For Each datarow As DataRow In _PreviewTable.Rows
                'Const
                If currentRow = ROW_STARTNUMBER AndAlso (datarow("File Format Type") & "").ToString.ToUpper <> "F2" Then
                    ' Only the first row is checked, and any value other than F2 in either case is
                    ' reported against row 0. Appending "" turns a DBNull cell into an empty
                    ' string before the comparison.
                    AddValidationError("File Format Type", _PreviewTable.Columns("File Format Type").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Header", "", "File Format Type", "'F2'"), 0, True)
                End If

                'Detail Record 
                If datarow("Record Type-P").ToString <> "" AndAlso datarow("Record Type-P").ToString.ToUpper <> "P" Then
                    ' Record Type-P must be P in either case; a blank value is left to
                    ' ValidateMandatoryFields.
                    AddValidationError("Record Type-P", _PreviewTable.Columns("Record Type-P").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", currentRow + 1, "Record Type-P", "'P'"), currentRow + 1, True)
                End If

                ' Account No., Bank Code and Branch Code must be digits only. When FormatOutput
                ' has run first, the account number has already lost its parentheses and hyphens,
                ' so "(123)-45" is checked as "12345".
                If datarow("Account No.") <> "" AndAlso regexNumeric.IsMatch(datarow("Account No.").ToString) Then
                    AddValidationError("Account No.", _PreviewTable.Columns("Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, "Account No."), currentRow + 1, True)
                End If
                If datarow("Bank Code") <> "" AndAlso regexNumeric.IsMatch(datarow("Bank Code").ToString) Then
                    AddValidationError("Bank Code", _PreviewTable.Columns("Bank Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, "Bank Code"), currentRow + 1, True)
                End If
                If datarow("Branch Code") <> "" AndAlso regexNumeric.IsMatch(datarow("Branch Code").ToString) Then
                    AddValidationError("Branch Code", _PreviewTable.Columns("Branch Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, "Branch Code"), currentRow + 1, True)
                End If
                ' Bank Charge accepts only BEN or OUR, compared after upper-casing.
                If datarow("Bank Charge") <> "" AndAlso Not (datarow("Bank Charge").ToString.ToUpper = "BEN" Or datarow("Bank Charge").ToString.ToUpper = "OUR") Then
                    AddValidationError("Bank Charge", _PreviewTable.Columns("Bank Charge").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, "Bank Charge"), currentRow + 1, True)
                End If
                ' The allowed Service Type codes come from the master template's DefaultValue for
                ' this field, split on commas and compared case-insensitively; without a
                ' DefaultValue any code is accepted. Entries are compared exactly, so a list "01,
                ' 02" has " 02" with a leading space as its second entry.
                If datarow("Service Type").ToString <> String.Empty Then
                    ValidTaxFormValues = False
                    If Not IsNothingOrEmptyString(TblBankFields("Service Type").DefaultValue) Then
                        If TblBankFields("Service Type").DefaultValue.Length > 0 Then
                            For Each a As String In TblBankFields("Service Type").DefaultValue.Split(","c)
                                If datarow("Service Type").ToString.Equals(a, StringComparison.InvariantCultureIgnoreCase) Then
                                    ValidTaxFormValues = True
                                    Exit For
                                End If
                            Next
                            If ValidTaxFormValues = False Then
                                AddValidationError("Service Type", _PreviewTable.Columns("Service Type").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, "Service Type"), currentRow + 1, True)
                            End If
                        End If
                    End If
                End If

                ' Gross Amount must parse as a Decimal. While IsConsolidated is False, a zero or
                ' negative value adds an error whose last argument is False, unlike the other
                ' errors in this method.
                If datarow("Gross Amount") <> "" Then
                    'Data Type
                    If Decimal.TryParse(datarow("Gross Amount"), tempTaxIncome) Then
                        ' This is number.
                        If IsConsolidated = False And tempTaxIncome <= 0D Then
                            AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", currentRow + 1, "Gross Amount"), currentRow + 1, False)
                        End If
                        ' Digit counts are read from the Decimal's text, which keeps the scale of
                        ' the input. "12.340" parses to 12.340 and is reported for having three
                        ' decimals, while "12.34" passes. The search for "." relies on the current
                        ' culture writing that character as its decimal separator.
                        If tempTaxIncome.ToString.IndexOf(".") > 0 Then
                            If tempTaxIncome.ToString.Substring(tempTaxIncome.ToString.IndexOf(".") + 1).Length > 2 Then
                                ' decimal digits should be exactly 2
                                AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, "Gross Amount"), currentRow + 1, True)
                            End If
                            ' The integer part is limited to 13 characters, and a leading minus
                            ' sign counts toward them, so "-1234567890123.5" (14 characters before
                            ' the point) is reported.
                            If tempTaxIncome.ToString.Substring(0, tempTaxIncome.ToString.IndexOf(".")).Length > 13 Then
                                ' integer digits should not exceed 13 digits
                                AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, "Gross Amount", 13), currentRow + 1, True)
                            End If
                        Else
                            ' Without a decimal point, the whole text, including any minus sign,
                            ' must be at most 13 characters.
                            If tempTaxIncome.ToString.Length > 13 Then
                                ' total digits should not exceed 13 digits
                                AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, "Gross Amount", 13), currentRow + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, "Gross Amount"), currentRow + 1, True)
                    End If
                End If
                ' The fax number must be digits only, as checked after FormatOutput's punctuation
                ' removal when that has run.
                If datarow("Fax No.") <> "" AndAlso regexNumeric.IsMatch(datarow("Fax No.").ToString) Then
                    AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, "Fax No."), currentRow + 1, True)
                End If

                ' WHT Delivery Method accepts only C or D, in either case.
                If datarow("WHT Delivery Method") <> "" AndAlso datarow("WHT Delivery Method").ToString.ToUpper <> "C" AndAlso datarow("WHT Delivery Method").ToString.ToUpper <> "D" Then
                    AddValidationError("WHT Delivery Method", _PreviewTable.Columns("WHT Delivery Method").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, "WHT Delivery Method"), currentRow + 1, True)
                End If

                For Each str As String In {"Beneficiary Name", "E-mail Address", "Attention", "Message to Beneficiary"}
                    If datarow(str) <> "" AndAlso Not IsValidiFTS2Text(datarow(str).ToString) Then
                        AddValidationError(str, _PreviewTable.Columns(str).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", currentRow + 1, str), currentRow + 1, True)
                    End If
                Next
                If datarow("E-mail Address") <> "" Then
                    For Each singleAddress As String In datarow("E-mail Address").ToString.Split(";"c)
                        If Not validatePattern.IsMatch(singleAddress) Then
                            AddValidationError("E-mail Address", _PreviewTable.Columns("E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", currentRow + 1, "E-mail Address"), currentRow + 1, True)
                            Exit For
                        Else
                            ' An address of four characters or fewer is rejected without the
                            ' suffix check.
                            If singleAddress.Length > 4 Then
                                If (singleAddress.Substring(singleAddress.Length - 3, 1) = "." OrElse singleAddress.Substring(singleAddress.Length - 4, 1) = ".") Then
                                Else
                                    AddValidationError("E-mail Address", _PreviewTable.Columns("E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", currentRow + 1, "E-mail Address"), currentRow + 1, True)
                                    Exit For
                                End If
                            Else
                                AddValidationError("E-mail Address", _PreviewTable.Columns("E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", currentRow + 1, "E-mail Address"), currentRow + 1, True)
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' Validation also writes data here: a null or empty Attention receives a fixed
                ' default title, which then becomes part of the output.
                If IsNothingOrEmptyString(datarow("Attention")) Then
                    datarow("Attention") = "Finance and Accounting Manager"
                End If

                'Validate tax record set.
                For taxsetno As Integer = 1 To 3
                    ' Each tax set present in the row is checked field by field; a set with all 27
                    ' columns empty is skipped entirely.
                    TaxRecordExists(datarow, tRecordExist, taxsetno)
                    If tRecordExist = True Then

                        fieldname = String.Format("W{0}-Record Type-W", taxsetno)
                        If datarow(fieldname).ToString <> "" AndAlso datarow(fieldname).ToString.ToUpper <> "W" Then
                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", currentRow + 1, fieldname, "'W'"), currentRow + 1, True)
                        End If
                        ' Tax ID/ID Card No. must be digits only and exactly 10 or 13 characters
                        ' long. "123456789012" gets only the length error, while "12345 6789" has
                        ' 10 characters and gets only the digits error.
                        fieldname = String.Format("W{0}-Tax ID/ID Card No.", taxsetno)
                        If datarow(fieldname) <> "" Then
                            If regexNumeric.IsMatch(datarow(fieldname).ToString) Then
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                            If datarow(fieldname).ToString.Length <> 10 AndAlso datarow(fieldname).ToString.Length <> 13 Then
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09060010"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                        End If
                        fieldname = String.Format("W{0}-No. (in the form)", taxsetno)
                        If datarow(fieldname) <> "" AndAlso regexNumeric.IsMatch(datarow(fieldname).ToString) Then
                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                        End If
                        ' Tax Form must parse as a number from 1 to 7. Forms 4 and 7 also require
                        ' Type of Income (1) Description, and a non-numeric form is reported as an
                        ' invalid value.
                        fieldname = String.Format("W{0}-Tax Form", taxsetno)
                        tempTaxForm = 0D
                        If datarow(fieldname) <> "" Then
                            If Decimal.TryParse(datarow(fieldname).ToString, tempTaxForm) Then
                                If tempTaxForm < 1D OrElse tempTaxForm > 7D Then
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                                If (tempTaxForm = 4D OrElse tempTaxForm = 7D) AndAlso _
                                    datarow(String.Format("W{0}-Type of Income (1) Description", taxsetno)).ToString = String.Empty Then
                                    AddValidationError(String.Format("W{0}-Type of Income (1) Description", taxsetno), _
                                                       _PreviewTable.Columns(String.Format("W{0}-Type of Income (1) Description", taxsetno)).Ordinal + 1, _
                                                       String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, String.Format("W{0}-Type of Income (1) Description", taxsetno)), currentRow + 1, True)
                                End If
                            Else
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                        End If
                        ' The Payer of Income code and its Description go together: code 4
                        ' requires the description, while a blank code or codes 1 to 3 forbid it.
                        ' For example, code 2 with a description reports the description field. A
                        ' non-numeric or out-of-range code is reported on the code itself.
                        fieldname = String.Format("W{0}-The Payer of Income", taxsetno)
                        tempPayer = 0D
                        If datarow(fieldname).ToString.Trim = "" Then
                            Dim strFieldPayer As String = String.Format("W{0}-The Payer of Income Description", taxsetno)
                            If Not IsNothingOrEmptyString(datarow(strFieldPayer)) Then
                                AddValidationError(strFieldPayer, _PreviewTable.Columns(strFieldPayer).Ordinal + 1, String.Format(MsgReader.GetString("E09050011"), "Record", currentRow + 1, strFieldPayer, "'" & fieldname & "' is not '4'"), currentRow + 1, True)
                            End If
                        ElseIf Decimal.TryParse(datarow(fieldname).ToString(), tempPayer) Then
                            If tempPayer < 1D OrElse tempPayer > 4D Then
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                            If tempPayer = 4D Then
                                Dim strFieldPayer As String = String.Format("W{0}-The Payer of Income Description", taxsetno)
                                If datarow(strFieldPayer).ToString.Trim = "" Then
                                    AddValidationError(strFieldPayer, _PreviewTable.Columns(strFieldPayer).Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", currentRow + 1, strFieldPayer, "'" & fieldname & "' is '4'"), currentRow + 1, True)
                                End If
                            Else
                                Dim strFieldPayer As String = String.Format("W{0}-The Payer of Income Description", taxsetno)
                                If Not IsNothingOrEmptyString(datarow(strFieldPayer)) Then
                                    AddValidationError(strFieldPayer, _PreviewTable.Columns(strFieldPayer).Ordinal + 1, String.Format(MsgReader.GetString("E09050011"), "Record", currentRow + 1, strFieldPayer, "'" & fieldname & "' is not '4'"), currentRow + 1, True)
                                End If
                            End If
                        Else
                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                        End If

                        ' Checks each income line's code, tax rate, WHT amount, date and amount
                        ' paid in turn. fieldname is reassigned before each group of checks, so
                        ' every error names the column being checked.
                        For taxincome As Integer = 1 To 3
                            fieldname = String.Format("W{0}-Type of Income ({1})", taxsetno, taxincome)
                            'validate data type of Type of Income
                            tempTaxIncome = 0D

                            If datarow(fieldname).ToString.Trim <> String.Empty Then
                                If Decimal.TryParse(datarow(fieldname).ToString, tempTaxIncome) Then

                                    If taxincome > 1 Then

                                        If Decimal.TryParse(datarow(String.Format("W{0}-Type of Income ({1})", taxsetno, taxincome - 1)), Decimal.Zero) Then
                                            'if all are numeric.
                                            If tempTaxIncome = Decimal.Parse(datarow(String.Format("W{0}-Type of Income ({1})", taxsetno, taxincome - 1))) Then
                                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09020202"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                            Else
                                                If taxincome = 2 AndAlso Decimal.TryParse(datarow(String.Format("W{0}-Type of Income (3)", taxsetno)), Decimal.Zero) Then
                                                    If tempTaxIncome = Decimal.Parse(datarow(String.Format("W{0}-Type of Income (3)", taxsetno))) Then
                                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09020202"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                                    End If
                                                End If
                                                If taxincome = 3 AndAlso Decimal.TryParse(datarow(String.Format("W{0}-Type of Income (1)", taxsetno)), Decimal.Zero) Then
                                                    If tempTaxIncome = Decimal.Parse(datarow(String.Format("W{0}-Type of Income (1)", taxsetno))) Then
                                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09020202"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                                    End If
                                                End If
                                            End If

                                        End If

                                    End If

                                    ValidTaxFormValues = False
                                    ' The code must equal one of these fourteen values
                                    ' numerically, so "041" or "41.0" also passes this list.
                                    For Each bv As Integer In {1, 2, 3, 41, 42, 43, 44, 45, 46, 47, 51, 52, 61, 62}
                                        If tempTaxIncome = CDec(bv) Then
                                            ValidTaxFormValues = True
                                            Exit For
                                        End If
                                    Next
                                    If Not ValidTaxFormValues Then
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                    End If
                                    ' This Select compares the raw text, not the number. "51"
                                    ' requires its line's description, but "051" passes the
                                    ' numeric list above and falls to Case Else. There a
                                    ' description is still required when the set's Tax Form text
                                    ' is exactly "4" or "7".
                                    Select Case datarow(fieldname).ToString
                                        Case "51", "52", "61", "62"
                                            If (IsNothingOrEmptyString(datarow(String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome)))) Then
                                                AddValidationError(String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome), _
                                                                   _PreviewTable.Columns(String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome)).Ordinal + 1, _
                                                                   String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome)), currentRow + 1, True)
                                            End If
                                        Case Else
                                            If (datarow(String.Format("W{0}-Tax Form", taxsetno)) = "4" OrElse _
                                                datarow(String.Format("W{0}-Tax Form", taxsetno)) = "7") AndAlso _
                                                IsNothingOrEmptyString(datarow(String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome))) Then
                                                AddValidationError(String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome), _
                                                                   _PreviewTable.Columns(String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome)).Ordinal + 1, _
                                                                   String.Format(MsgReader.GetString("E09030160"), "Record", currentRow + 1, String.Format("W{0}-Type of Income ({1}) Description", taxsetno, taxincome)), currentRow + 1, True)
                                            End If
                                    End Select
                                Else
                                    ' A non-numeric Type of Income is reported as an invalid
                                    ' value, not as a data-type error.
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                            End If
                            ' Tax Rate must be a number from 0.01 to 100.00, with at most two
                            ' decimals and at most three integer characters. "7.5" passes, while
                            ' "0.005" fails both the range check and the decimal check.
                            fieldname = String.Format("W{0}-Tax Rate ({1})", taxsetno, taxincome)
                            tempTaxForm = 0D
                            If datarow(fieldname) <> "" Then
                                If Decimal.TryParse(datarow(fieldname), tempTaxForm) Then
                                    'check what type of rate

                                    If tempTaxForm < 0.01 OrElse tempTaxForm > 100.0 Then
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050050"), "Record", currentRow + 1, fieldname, "0.01", "100.00"), currentRow + 1, True)
                                    End If
                                    If tempTaxForm.ToString.IndexOf(".") > 0 Then
                                        If tempTaxForm.ToString.Substring(tempTaxForm.ToString.IndexOf(".") + 1).Length > 2 Then
                                            ' decimal digits should be exactly 2
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                        End If
                                        If tempTaxForm.ToString.Substring(0, tempTaxForm.ToString.IndexOf(".")).Length > 3 Then
                                            ' integer digits should not exceed 3 digits
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 3), currentRow + 1, True)
                                        End If
                                    Else
                                        If tempTaxForm.ToString.Length > 3 Then
                                            ' total digits should not exceed 3 digits
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 3), currentRow + 1, True)
                                        End If
                                    End If
                                Else
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                            End If

                            ' WHT Amount must be positive and within the digit limits. When the
                            ' same line's Amount Paid parses, WHT may not exceed it: paid 1000
                            ' with WHT 1200 is reported, while WHT 30 is not. The income line
                            ' number is passed into that message.
                            fieldname = String.Format("W{0}-WHT Amount ({1})", taxsetno, taxincome)
                            tempTaxIncome = 0D
                            If datarow(fieldname) <> "" Then
                                If Decimal.TryParse(datarow(fieldname), tempTaxIncome) Then

                                    If Decimal.TryParse(datarow(String.Format("W{0}-Amount Paid ({1})", taxsetno, taxincome)), Decimal.Zero) Then
                                        If tempTaxIncome > Decimal.Parse(datarow(String.Format("W{0}-Amount Paid ({1})", taxsetno, taxincome))) Then
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09020201"), "Record", currentRow + 1, fieldname, taxincome), currentRow + 1, True)
                                        End If
                                    End If

                                    If tempTaxIncome <= 0D Then
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                    End If

                                    If tempTaxIncome.ToString.IndexOf(".") > 0 Then
                                        If tempTaxIncome.ToString.Substring(tempTaxIncome.ToString.IndexOf(".") + 1).Length > 2 Then
                                            ' decimal digits should be exactly 2
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                        End If
                                        If tempTaxIncome.ToString.Substring(0, tempTaxIncome.ToString.IndexOf(".")).Length > 13 Then
                                            ' integer digits should not exceed 13 digits
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                        End If
                                    Else
                                        If tempTaxIncome.ToString.Length > 13 Then
                                            ' total digits should not exceed 13 digits
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                        End If
                                    End If

                                Else
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                            End If

                            'validate data type of Tax Income Date
                            fieldname = String.Format("W{0}-Date ({1})", taxsetno, taxincome)
                            ' A date passes if IsDateDataType accepts it either in the master
                            ' template's DateFormat for this column or in the fixed pattern
                            ' "yMMdd". The error is raised only when both attempts fail.
                            If datarow(fieldname) <> "" Then

                                If Not (IsDateDataType(datarow(fieldname).ToString, "", TblBankFields(fieldname).DateFormat, resultDateValue, True) OrElse _
                                        IsDateDataType(datarow(fieldname).ToString, "", "yMMdd", resultDateValue, True)) Then
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                            End If

                            ' Amount Paid must be a positive Decimal within the same 13-integer,
                            ' 2-decimal limits as Gross Amount.
                            fieldname = String.Format("W{0}-Amount Paid ({1})", taxsetno, taxincome)
                            tempTaxIncome = 0D
                            If datarow(fieldname).ToString.Trim <> String.Empty Then
                                If Decimal.TryParse(datarow(fieldname).ToString, tempTaxIncome) Then
                                    If tempTaxIncome <= 0D Then
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                    End If

                                    If tempTaxIncome.ToString.IndexOf(".") > 0 Then
                                        If tempTaxIncome.ToString.Substring(tempTaxIncome.ToString.IndexOf(".") + 1).Length > 2 Then
                                            ' decimal digits should be exactly 2
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                        End If
                                        If tempTaxIncome.ToString.Substring(0, tempTaxIncome.ToString.IndexOf(".")).Length > 13 Then
                                            ' integer digits should not exceed 13 digits
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                        End If
                                    Else
                                        If tempTaxIncome.ToString.Length > 13 Then
                                            ' total digits should not exceed 13 digits
                                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                        End If
                                    End If
                                Else
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                            End If
                        Next
                    End If
                Next
                ' The free-text columns of all three tax sets go through IsValidiFTS2Text whether
                ' or not the set is present.
                For Each str As String In {"W1-W/H Tax No.", "W1-Name", "W1-Address", "W1-The Payer of Income Description", "W1-Type of Income (1) Description", "W1-Type of Income (2) Description", "W1-Type of Income (3) Description", _
                                           "W2-W/H Tax No.", "W2-Name", "W2-Address", "W2-The Payer of Income Description", "W2-Type of Income (1) Description", "W2-Type of Income (2) Description", "W2-Type of Income (3) Description", _
                                           "W3-W/H Tax No.", "W3-Name", "W3-Address", "W3-The Payer of Income Description", "W3-Type of Income (1) Description", "W3-Type of Income (2) Description", "W3-Type of Income (3) Description"}
                    If datarow(str) <> "" AndAlso Not IsValidiFTS2Text(datarow(str).ToString) Then
                        AddValidationError(str, _PreviewTable.Columns(str).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", currentRow + 1, str), currentRow + 1, True)
                    End If
                Next

                ' Each invoice set present in the row is checked for its record type, date, amount
                ' formats and the relation between Invoice Amount and Net Amount.
                For invoicesetno As Integer = 1 To 3
                    InvoiceRecordExists(datarow, iRecordExist, invoicesetno)
                    If iRecordExist = True Then
                        'Validate Invoice Record.
                        fieldname = String.Format("I{0}-Record Type-I", invoicesetno)
                        If datarow(fieldname).ToString <> "" AndAlso datarow(fieldname).ToString.ToUpper <> "I" Then
                            AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", currentRow + 1, fieldname, "'I'"), currentRow + 1, True)
                        End If
                        fieldname = String.Format("I{0}-Invoice Date", invoicesetno)
                        If datarow(fieldname) <> "" Then
                            ' parse the date using the date format of the translator.
                            If Not (IsDateDataType(datarow(fieldname).ToString, "", TblBankFields(fieldname).DateFormat, resultDateValue, True) OrElse _
                                    IsDateDataType(datarow(fieldname).ToString, "", "yMMdd", resultDateValue, True)) Then
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                        End If
                        ' Invoice Amount and VAT may be negative; only their digit counts are
                        ' limited here.
                        fieldname = String.Format("I{0}-Invoice Amount", invoicesetno)
                        tempTaxIncome = 0D
                        If datarow(fieldname) <> "" Then
                            If Decimal.TryParse(datarow(fieldname), tempTaxIncome) Then
                                If tempTaxIncome.ToString.IndexOf(".") > 0 Then
                                    If tempTaxIncome.ToString.Substring(tempTaxIncome.ToString.IndexOf(".") + 1).Length > 2 Then
                                        ' decimal digits should be exactly 2
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                    End If
                                    If tempTaxIncome.ToString.Substring(0, tempTaxIncome.ToString.IndexOf(".")).Length > 13 Then
                                        ' integer digits should not exceed 13 digits
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                    End If
                                Else
                                    If tempTaxIncome.ToString.Length > 13 Then
                                        ' total digits should not exceed 13 digits
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                        End If
                        fieldname = String.Format("I{0}-VAT", invoicesetno)
                        tempTaxIncome = 0D
                        If datarow(fieldname) <> "" Then
                            If Decimal.TryParse(datarow(fieldname), tempTaxIncome) Then
                                If tempTaxIncome.ToString.IndexOf(".") > 0 Then
                                    If tempTaxIncome.ToString.Substring(tempTaxIncome.ToString.IndexOf(".") + 1).Length > 2 Then
                                        ' decimal digits should be exactly 2
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                    End If
                                    If tempTaxIncome.ToString.Substring(0, tempTaxIncome.ToString.IndexOf(".")).Length > 13 Then
                                        ' integer digits should not exceed 13 digits
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                    End If
                                Else
                                    If tempTaxIncome.ToString.Length > 13 Then
                                        ' total digits should not exceed 13 digits
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                        End If
                        ' Net Amount may be negative but not zero. Its zero message is built from
                        ' fixed English text rather than from a MsgReader resource.
                        fieldname = String.Format("I{0}-Net Amount", invoicesetno)
                        tempTaxIncome = 0D
                        If datarow(fieldname) <> "" Then
                            If Decimal.TryParse(datarow(fieldname), tempTaxIncome) Then
                                If tempTaxIncome = Decimal.Zero Then
                                    AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format("{0}: {1} Field: '{2}' cannot be zero.", "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                End If
                                If tempTaxIncome.ToString.IndexOf(".") > 0 Then
                                    If tempTaxIncome.ToString.Substring(tempTaxIncome.ToString.IndexOf(".") + 1).Length > 2 Then
                                        ' decimal digits should be exactly 2
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                                    End If
                                    If tempTaxIncome.ToString.Substring(0, tempTaxIncome.ToString.IndexOf(".")).Length > 13 Then
                                        ' integer digits should not exceed 13 digits
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                    End If
                                Else
                                    If tempTaxIncome.ToString.Length > 13 Then
                                        ' total digits should not exceed 13 digits
                                        AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", currentRow + 1, fieldname, 13), currentRow + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError(fieldname, _PreviewTable.Columns(fieldname).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", currentRow + 1, fieldname), currentRow + 1, True)
                            End If
                        End If


                        ' The absolute Invoice Amount may not exceed the absolute Net Amount:
                        ' invoice 1070 with net 1000 is reported, while invoice -500 with net 535
                        ' is not. The comparison is skipped when either value does not parse.
                        Dim strNetAmount As String = String.Format("I{0}-Net Amount", invoicesetno)
                        Dim strVAT As String = String.Format("I{0}-VAT", invoicesetno)
                        Dim strInvoiceAmount As String = String.Format("I{0}-Invoice Amount", invoicesetno)
                        If Decimal.TryParse(datarow(strInvoiceAmount), Decimal.Zero) Then
                            If Decimal.TryParse(datarow(strNetAmount), Decimal.Zero) Then
                                If Math.Abs(Decimal.Parse(datarow(strInvoiceAmount))) > Math.Abs(Decimal.Parse(datarow(strNetAmount))) Then
                                    AddValidationError(strInvoiceAmount, _PreviewTable.Columns(strInvoiceAmount).Ordinal + 1, String.Format(MsgReader.GetString("E09020200"), "Record", currentRow + 1, strInvoiceAmount), currentRow + 1, True)
                                End If
                            End If
                        End If
                    End If
                Next

                For Each str As String In {"I1-Invoice No.", "I1-Description", "I2-Invoice No.", "I2-Description", "I3-Invoice No.", "I3-Description"}
                    If Not datarow(str) = "" AndAlso Not IsValidiFTS2Text(datarow(str).ToString) Then
                        AddValidationError(str, _PreviewTable.Columns(str).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", currentRow + 1, str), currentRow + 1, True)
                    End If
                Next

                ' Every column except Consolidate Field, including helper columns added during
                ' consolidation, is reported as containing an invalid character when a non-empty
                ' cell holds a double quote.
                For Each col As DataColumn In _PreviewTable.Columns
                    'validate Iligal Char
                    If Not col.ToString.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                     Not IsNothingOrEmptyString(datarow(col)) AndAlso _
                     datarow(col).ToString.Contains("""") Then
                        AddValidationError(col.ColumnName, _PreviewTable.Columns(col.ColumnName).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", currentRow + 1, col.ColumnName), currentRow + 1, True)
                    End If
                Next
                ' Counts every row, so Validate's row numbers can differ from those of
                ' ValidateMandatoryFields, which skips consolidated followers.
                currentRow += 1
            Next
        Catch ex As Exception
            ' Failures are rethrown as MagicException carrying only the inner message.
            Throw New ZALVALIX.MAGIC.Common.MagicException("Error on validating Records: " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Checks Gross Amount once more against conversion limits. For consolidated data, a parseable
    ''' value of zero or less is a validation error. Otherwise it only sets _ErrorAtMandatoryField,
    ''' as does text longer than the master template's DataLength. Unparseable amounts are not
    ''' reported here.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amtFieldValue As Decimal = Decimal.Zero
        Dim currentRow As Integer = 0

        For Each datarow As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(datarow(_amountFieldName), amtFieldValue) Then
                'Validate amount value (positive only in consolidated records)
                If IsConsolidated Then
                    If amtFieldValue <= 0D Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", currentRow + 1, _amountFieldName), currentRow + 1, True)
                    End If
                Else
                    If amtFieldValue <= 0D Then
                        _ErrorAtMandatoryField = True
                    End If

                End If
            End If
            ' Length is measured on the cell's text, with sign and decimal point included. With a
            ' DataLength of 15, "-1234567890123.45" (17 characters) sets the flag.
            If datarow(_amountFieldName).ToString.Length > _
             TblBankFields(_amountFieldName).DataLength.Value Then
                _ErrorAtMandatoryField = True
            End If
            currentRow += 1
        Next

    End Sub

    Protected Overrides Sub GenerateOutputFormat()
        Dim _fieldName As String = ""
        Dim _numValue As Decimal

        For Each datarow As DataRow In _PreviewTable.Rows
            If _DataModel.IsAmountInCents Then
                ' Gross Amount is first widened to two decimals by FormatAmount, then converted to
                ' Double, divided and formatted with "#0.00": 5 becomes "5.00", then 0.05, then
                ' "0.05". Text that does not parse is left as it is.
                If Not IsNothingOrEmptyString(datarow("Gross Amount")) And Decimal.TryParse(datarow("Gross Amount"), _numValue) Then
                    datarow("Gross Amount") = (CDbl(FormatAmount(_numValue)) / 100).ToString("#0.00")
                End If

                For incomeCount = 1 To 3
                    _fieldName = String.Format("W{0}-Amount Paid (1)", incomeCount)
                    ' The other amounts go through Convert.ToDecimal without a TryParse guard, so
                    ' non-numeric text in any of them throws out of this method; 250 cents becomes
                    ' "2.50".
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("W{0}-WHT Amount (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("W{0}-Amount Paid (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("W{0}-WHT Amount (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("W{0}-Amount Paid (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("W{0}-WHT Amount (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("W{0}-Tax Rate (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-Invoice Amount", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("I{0}-VAT", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                    _fieldName = String.Format("I{0}-Net Amount", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = (Convert.ToDecimal(datarow(_fieldName)) / 100D).ToString("#0.00")

                Next
            Else
                ' Without cents, amounts keep their value and FormatAmount pads them to two
                ' decimals.
                If Not IsNothingOrEmptyString(datarow("Gross Amount")) And Decimal.TryParse(datarow("Gross Amount"), _numValue) Then
                    datarow("Gross Amount") = FormatAmount(_numValue)
                End If

                For incomeCount = 1 To 3
                    _fieldName = String.Format("W{0}-Amount Paid (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-WHT Amount (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Amount Paid (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-WHT Amount (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Amount Paid (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-WHT Amount (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-Invoice Amount", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-VAT", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-Net Amount", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                Next
            End If


        Next
    End Sub

    ''' <summary>
    ''' Applies the same formatting as the non-cents branch of GenerateOutputFormat, then runs a
    ''' full FormatOutput pass on the formatted values. When AutoGenerateTaxNo is set, that pass
    ''' also regenerates the W/H tax numbers.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim _fieldName As String = ""

        Dim _numValue As Decimal

        Try
            For Each datarow As DataRow In _PreviewTable.Rows
                If Not IsNothingOrEmptyString(datarow("Gross Amount")) And Decimal.TryParse(datarow("Gross Amount"), _numValue) Then
                    datarow("Gross Amount") = FormatAmount((_numValue))
                End If

                For incomeCount = 1 To 3
                    _fieldName = String.Format("W{0}-Amount Paid (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-WHT Amount (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Amount Paid (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-WHT Amount (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Amount Paid (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-WHT Amount (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (1)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (2)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("W{0}-Tax Rate (3)", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-Invoice Amount", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-VAT", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                    _fieldName = String.Format("I{0}-Net Amount", incomeCount)
                    If Not IsNothingOrEmptyString(datarow(_fieldName)) Then datarow(_fieldName) = FormatAmount(Convert.ToDecimal(datarow(_fieldName)))

                Next
            Next


            ' Runs after the amount formatting; only blank WHT amounts are computed there, so WHT
            ' amounts already filled in are kept.
            FormatOutput()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gives an amount exactly two decimals when it has two or fewer, and otherwise returns its
    ''' plain text unrounded: 7 gives "7.00", 12.5 gives "12.50", and 1.234 stays "1.234". Decimal
    ''' keeps trailing zeros from its source, so 1.2300 has four decimals and is returned as
    ''' "1.2300".
    ''' </summary>
    Private Function FormatAmount(ByVal amount As Decimal) As String
        Dim ret As String = String.Empty

        If amount.ToString.IndexOf(".") > 0 Then
            If amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length <= 2 Then
                ' decimal digits should be exactly 2
                ret = amount.ToString("#0.00")
            Else
                ret = amount
            End If
        Else
            ret = amount.ToString("#0.00")
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Merges rows that share every group-by value into one payment. Rows are numbered by group
    ''' (P_grp_no) and within a group (P_rec_no), reference fields are joined with commas across the
    ''' group, and the amount can be summed. After re-sorting, every row but the first of a group is
    ''' blanked up to column 94, so only its invoice data remains. Runs only when not yet
    ''' consolidated and at least one group-by field is given, and reruns formatting and all
    ''' validations at the end.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), _
                                              ByVal ReferenceFields As List(Of String), _
                                              ByVal AppendText As List(Of String))
        If Not IsConsolidated AndAlso GroupByFields.Count <> 0 Then
            Dim iRowNumber As Integer = 0


            ' Before anything changes, every Gross Amount must parse as a Decimal. The first bad
            ' row aborts consolidation with a one-based row number and leaves the table untouched.
            For Each datarow As DataRow In _PreviewTable.Rows
                iRowNumber += 1

                If datarow("Gross Amount") Is Nothing Then Throw (New ZALVALIX.MAGIC.Common.MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", iRowNumber, "Gross Amount")))
                Dim strAmount As String = datarow("Gross Amount").ToString()
                Dim tempGrossAmount As Decimal = 0D
                If Not Decimal.TryParse(strAmount, tempGrossAmount) Then
                    Throw (New ZALVALIX.MAGIC.Common.MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", iRowNumber, "Gross Amount")))
                End If

            Next


            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            ' When Consolidate Field is the only group-by key and no row fills it, there is
            ' nothing to group. The method then marks the data unconsolidated and returns with the
            ' table unchanged.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
                Dim cFields As Boolean = False
                For Each row As DataRow In _PreviewTable.Rows
                    If row("Consolidate Field").ToString.Trim <> String.Empty Then
                        cFields = True
                        Exit For
                    End If
                Next
                If cFields = False Then
                    Me.IsConsolidated = False
                    Exit Sub
                End If
            End If

            Dim grpFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
            Dim refFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
            Dim Refindex(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
            ' With no reference fields, refFields still has one row, and it is blanked here. The
            ' later loops see an empty name in that row and skip it.
            refFields(0, 0) = ""
            refFields(0, 1) = ""

            Dim i As Integer
            For i = 0 To GroupByFields.Count - 1
                grpFields(i) = GroupByFields(i)
            Next

            ' Column 0 holds the text to prepend for the reference field named in column 1; a
            ' missing AppendText entry becomes empty. References Attention and Fax No. with
            ' AppendText "Ref:" give the rows ("Ref:", "Attention") and ("", "Fax No.").
            For i = 0 To ReferenceFields.Count - 1
                If i < AppendText.Count Then
                    refFields(i, 0) = AppendText(i)
                Else
                    refFields(i, 0) = ""
                End If
                refFields(i, 1) = ReferenceFields(i)
            Next

            ' Assigning an array copies the reference, not the contents. From here on, Refindex
            ' and refFields are the same array, so writing Refindex(j, 0) below also overwrites
            ' refFields(j, 0).
            Refindex = refFields

            ' Running joined text per reference field; the 14 slots (indices 0 to 13) bound how
            ' many reference fields can be handled.
            Dim arrNval(13) As String
            Dim pvlNo As Integer = 0
            Dim seqNo As Integer = 0
            Dim j As Integer = 0
            Dim bene As String = String.Empty

            Try
                Dim dvPreview As Data.DataView
                Dim sqlFilter As String
                Dim counter As Integer

                ' Each non-empty group-by name is matched case-insensitively against the
                ' master-template field names and replaced by the template's spelling. A name with
                ' no match stays as given and then fails the ContainsKey check below, which aborts
                ' consolidation.
                counter = grpFields.GetUpperBound(0)
                j = 0
                For j = 0 To counter
                    If grpFields(j).Trim.Length <> 0 Then
                        For Each FieldName As String In TblBankFields.Keys
                            If FieldName.ToUpper = grpFields(j).ToUpper Then
                                grpFields(j) = FieldName
                            End If
                        Next
                    End If
                Next
                For Each FieldName As String In grpFields
                    If TblBankFields.ContainsKey(FieldName) = False Then
                        Throw New Exception("Group by field not defined in Master Template")
                    End If
                Next

                ' Reference names get the same case-insensitive normalisation, but empty reference
                ' names are allowed and skipped by the check that follows.
                counter = refFields.GetUpperBound(0)
                j = 0
                For j = 0 To counter
                    If refFields(j, 1).Trim.Length <> 0 Then
                        For Each FieldName As String In TblBankFields.Keys
                            If FieldName.ToUpper = refFields(j, 1).ToUpper Then
                                refFields(j, 1) = FieldName
                            End If
                        Next
                    End If
                Next

                counter = refFields.GetUpperBound(0)
                j = 0
                For j = 0 To counter
                    If refFields(j, 1).Trim.Length <> 0 Then
                        If TblBankFields.ContainsKey(refFields(j, 1).ToString) = False Then
                            Throw New Exception("Reference field not defined in Master Template")
                        End If
                    End If
                Next

                ' The table's default view serves both for filtering each group and, after the
                ' loop, for sorting; its RowFilter is cleared after each group.
                dvPreview = _PreviewTable.DefaultView
                dvPreview.AllowEdit = True

                ' Adds bookkeeping columns when missing: IsConsolidated marks rows already merged,
                ' P_grp_no numbers the groups from 1, and P_rec_no numbers rows within a group
                ' from 1. Columns.Add appends them after the existing columns, so the positional
                ' data columns keep their indices.
                If _PreviewTable.Columns.IndexOf("IsConsolidated") < 0 Then
                    _PreviewTable.Columns.Add(New Data.DataColumn("IsConsolidated", GetType(Boolean)))
                    _PreviewTable.Columns("IsConsolidated").ReadOnly = False
                End If
                If _PreviewTable.Columns.IndexOf("P_rec_no") < 0 Then
                    _PreviewTable.Columns.Add(New Data.DataColumn("P_rec_no", GetType(Integer)))
                    _PreviewTable.Columns("P_rec_no").ReadOnly = False
                End If
                If _PreviewTable.Columns.IndexOf("P_grp_no") < 0 Then
                    _PreviewTable.Columns.Add(New Data.DataColumn("P_grp_no", GetType(Integer)))
                    _PreviewTable.Columns("P_grp_no").ReadOnly = False
                End If

                ' Null IsConsolidated cells become False, because CBool cannot convert DBNull in
                ' the test below.
                For Each recSet As DataRow In _PreviewTable.Rows
                    If recSet("IsConsolidated").ToString.Trim = String.Empty Then
                        recSet("IsConsolidated") = False
                    End If
                Next

                ' Each row not yet merged starts a new group. Its values for every group-by field
                ' build a filter, all matching rows, itself included, are merged at once and
                ' marked IsConsolidated, and the outer loop then skips them when it reaches them.
                For Each row As Data.DataRow In _PreviewTable.Rows
                    If CBool(row("IsConsolidated")) = False Then


                        sqlFilter = "1=1"
                        For Each strGrpJ As String In grpFields
                            If Not IsNothingOrEmptyString(strGrpJ) Then
                                ' Adds one equality per group-by field, joined with AND, using the
                                ' row's upper-cased value. Column names and single quotes pass
                                ' through the escaping helpers. Because the value is upper-cased,
                                ' rows that differ only in case group together only when the table
                                ' compares strings case-insensitively.
                                sqlFilter = String.Format("{0} AND {1} = '{2}'", sqlFilter, EscapeSpecialCharsForColumnName(strGrpJ), EscapeSingleQuote(row(strGrpJ).ToString().ToUpper()))
                            End If
                        Next
                        ' Strips the "1=1" seed. If every group-by name was empty, the filter ends
                        ' up empty and the row is left ungrouped.
                        sqlFilter = sqlFilter.Replace("1=1 AND ", "")
                        sqlFilter = sqlFilter.Replace("1=1", "")
                        If sqlFilter <> "" Then
                            dvPreview.RowFilter = String.Empty

                            ' Get the rows which meet the criteria and consolidate them
                            dvPreview.RowFilter = sqlFilter
                            ' pvlNo counts groups across the whole table and later becomes the
                            ' consolidated record count; seqNo restarts at 1 for each group.
                            pvlNo += 1
                            seqNo = 0
                            Dim decSumAmount As Decimal = 0D
                            ' Rows are visited in view order. seqNo 1 marks the row that, after
                            ' the final sort, is kept with its P and tax data.
                            For Each gRow As DataRowView In dvPreview

                                seqNo += 1
                                gRow.BeginEdit()
                                gRow("P_grp_no") = pvlNo
                                gRow("P_rec_no") = seqNo

                                'combined amount field to single line
                                For j = 0 To refFields.GetUpperBound(0)
                                    If refFields(j, 1).Trim.Length <> 0 Then
                                        ' Reloads each reference field's running text from
                                        ' refFields(j, 0). Through the shared Refindex array, that
                                        ' slot holds the value built on the previous row; on a
                                        ' group's first row it is replaced below by the append
                                        ' text.
                                        arrNval(j) = refFields(j, 0).ToString()
                                    End If
                                Next

                                ' A non-empty, non-zero amount is written back as a Decimal value.
                                ' All amounts already parsed in the check at the start, so the
                                ' conversions here succeed.
                                If gRow(AmountFieldName).ToString() <> "" And gRow(AmountFieldName) <> 0 Then
                                    gRow(AmountFieldName) = Convert.ToDecimal(gRow(AmountFieldName).ToString())
                                End If
                                ' With the negative-payment option, every grouped amount is
                                ' negated, so 150.00 becomes -150.00.
                                If _isNegativePaymentOption Then
                                    gRow(_amountFieldName) = Convert.ToDecimal(gRow(_amountFieldName).ToString()) * Decimal.MinusOne
                                End If
                                ' Amounts are summed only for rows not yet marked IsConsolidated,
                                ' so a row counts once toward the group total.
                                If IsCheckedSumAmount And Not gRow("IsConsolidated") Then
                                    decSumAmount = decSumAmount + Convert.ToDecimal(gRow(AmountFieldName).ToString())
                                End If

                                For j = 0 To refFields.GetUpperBound(0)
                                    If refFields(j, 1).Trim.Length <> 0 Then
                                        ' bene keeps the append text of the current reference
                                        ' field. On the first row of every group it replaces the
                                        ' value carried over from the previous group, so each
                                        ' group starts again from the append text.
                                        bene = If(j < AppendText.Count, AppendText(j), "")
                                        If seqNo = 1 Then
                                            arrNval(j) = bene
                                        End If
                                        ' Appends the row's value, adding a comma only when
                                        ' something beyond the append text is already present.
                                        ' With append text "Ref:" and values A, B and C, the cell
                                        ' reads "Ref:A", then "Ref:A,B", then "Ref:A,B,C".
                                        arrNval(j) = arrNval(j) & IIf(arrNval(j).Length > bene.Length, ",", "") & gRow(refFields(j, 1).ToString())
                                        gRow(refFields(j, 1).ToString()) = arrNval(j)
                                        ' Each row keeps the partial list built so far;
                                        ' Refindex(j, 0) records the latest, which the pass below
                                        ' copies into every row of the group.
                                        Refindex(j, 0) = arrNval(j)
                                    End If
                                Next
                                ' Marks the row as merged so the outer loop does not start another
                                ' group from it.
                                gRow("IsConsolidated") = True
                                gRow.EndEdit()
                            Next

                            'Update IF CheckedSumAmount
                            If IsCheckedSumAmount Then
                                ' With sum checked, every row of the group gets the group total,
                                ' so amounts of 100, 250 and 50 leave 400 on all three rows.
                                For Each gRow As DataRowView In dvPreview

                                    gRow.BeginEdit()
                                    gRow(AmountFieldName) = decSumAmount
                                    gRow.EndEdit()
                                Next
                            End If


                            ' A second pass over the same filtered view writes the final joined
                            ' reference text into every row of the group, so the first row, the
                            ' one kept for output, carries the full list.
                            For Each gRow As DataRowView In dvPreview

                                gRow.BeginEdit()
                                For j = 0 To Refindex.GetUpperBound(0)
                                    If Refindex(j, 1).Trim.Length <> 0 Then
                                        gRow(refFields(j, 1).ToString()) = Refindex(j, 0)
                                    End If
                                Next
                                gRow.EndEdit()
                            Next
                            dvPreview.RowFilter = String.Empty
                            arrNval(j - 1) = bene
                        End If
                    End If
                Next

                Dim rebuildTable As DataTable
                Dim dv As DataView = _PreviewTable.DefaultView
                ' Sorting by group and then by record number puts each group's first row ahead of
                ' its followers. ToTable copies the rows into a new table in that order.
                dv.Sort = "P_grp_no ASC, P_rec_no ASC"
                rebuildTable = dv.ToTable()

                ' j tracks the current group number. An empty table makes Rows(0) throw, which
                ' ends in the MagicException below.
                j = CInt(rebuildTable.Rows(0)("P_grp_no"))
                For Each datarow As DataRow In rebuildTable.Rows
                    ' A row whose P_rec_no is not 1 follows the first row of its group. Because
                    ' the table is sorted, its P_grp_no is at least j, so after the update it
                    ' equals j and the row reaches the clearing step.
                    If Not datarow("P_rec_no") = 1 Then
                        If datarow("P_grp_no") > j Then
                            j = datarow("P_grp_no")
                        End If
                        If datarow("P_grp_no") = j Then


                            ' Blanks columns 0 to 94, the P record and all three tax sets, and
                            ' keeps the invoice columns 95 to 115. GenerateFile then writes only
                            ' these invoice lines for the follower, under its group's P line.
                            For colno = 0 To 94
                                datarow(colno) = ""
                            Next

                            ' Let "P_grp_no" be a symbol of consolidated records.
                            datarow("P_grp_no") = "-1"
                        End If

                    End If
                Next

                ' Stores the number of groups (five rows in two groups give 2) and swaps in the
                ' rebuilt table.
                _consolidatedRecordCount = pvlNo
                _PreviewTable = rebuildTable
                rebuildTable.Dispose()

                ' Discards errors from earlier validation and runs the full pipeline again on the
                ' merged table, in this order: formatting, header, data lengths, mandatory fields,
                ' field checks and conversion checks.
                ValidationErrors.Clear()
                FormatOutput()
                GenerateHeader()
                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()
                ' Set after the rerun validations; during them IsConsolidated still reads False,
                ' so Validate and ConversionValidation take their unconsolidated branches for
                ' Gross Amount.
                IsConsolidated = True

            Catch ex As Exception
                Throw New ZALVALIX.MAGIC.Common.MagicException("Error while consolidating records: " + ex.Message.ToString)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes the table as text: the header line and three empty lines, then for each row a P line
    ''' of columns 1 to 13, one line per non-empty tax set and one per non-empty invoice set. Fields
    ''' are comma-separated, and non-empty values are wrapped in the template's enclosure character.
    ''' Amounts are rounded in the table itself before being written, so this call also changes the
    ''' preview data. Only a MasterTemplateNonFixed template is accepted.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Const ROW_STARTNUMBER As Integer = 0
        Dim _fieldName As String = String.Empty
        Dim output As String = String.Empty
        Dim outStr As String = String.Empty
        Dim LastColumn As Integer
        Dim currentRow As Integer = ROW_STARTNUMBER
        Dim totalRecords As Integer = _PreviewTable.Rows.Count - 1
        Dim outStr1 As String = ""
        Dim masterTemplate As MasterTemplateNonFixed

        ' Compares the exact runtime type, so a subclass of MasterTemplateNonFixed is rejected
        ' too.
        If _objMaster.GetType() Is GetType(MasterTemplateNonFixed) Then
            masterTemplate = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        Dim enclosureCharacter As String
        ' A null or blank enclosure setting means values are written bare; otherwise its trimmed
        ' text surrounds each non-empty value, for example a double quote on both sides.
        If Not Common.IsNothingOrEmptyString(masterTemplate.EnclosureCharacter) Then
            enclosureCharacter = masterTemplate.EnclosureCharacter.Trim
        Else
            enclosureCharacter = ""
        End If

        Try
            ' Header line plus three more line breaks, which leave three empty lines before the
            ' first record.
            output = _Header + vbCrLf
            output += vbCrLf + vbCrLf + vbCrLf

            ' P_rec_no may be absent when no consolidation ran. The master-part test below reads
            ' it through a non-short-circuit And, so the column is added with empty cells.
            If _PreviewTable.Columns.IndexOf("P_rec_no") < 0 Then
                _PreviewTable.Columns.Add(New Data.DataColumn("P_rec_no", GetType(Integer)))
                _PreviewTable.Columns("P_rec_no").ReadOnly = False
            End If

            For Each datarow As DataRow In _PreviewTable.Rows
                ' outStr collects all lines of this row. Gross Amount is then rewritten as its
                ' absolute value rounded to two decimals with Math.Round's default to-even rule,
                ' so -1234.565 is written as "1234.56" and the sign does not reach the file.
                outStr = ""
                ' Amount Fields.
                If datarow("Gross Amount").ToString() <> "" Then datarow("Gross Amount") = Math.Round(Math.Abs(Convert.ToDecimal(datarow("Gross Amount"))), 2).ToString("############0.00")


                'Master Part
                If Not ((IsConsolidated AndAlso datarow("P_rec_no").ToString().Trim() <> "") And Not datarow("P_rec_no").ToString.Equals("1")) Then
                    ' The P part is written unless the data is consolidated and the row has a
                    ' P_rec_no other than "1". A follower row (P_rec_no 2, 3 and so on)
                    ' contributes only its invoice lines, while unconsolidated rows and first rows
                    ' of a group write all their lines. In columns 1 to 13, empty fields go out
                    ' bare without enclosure characters.
                    For LastColumn = 1 To 13
                        If datarow(LastColumn).ToString = "" Then
                            outStr = outStr & IIf(outStr = "", "", ",") & datarow(LastColumn).ToString()
                        Else
                            outStr = outStr & IIf(outStr = "", "", ",") & enclosureCharacter & datarow(LastColumn).ToString() & enclosureCharacter
                        End If
                    Next
                    'Withold Tax
                    For tax_no As Integer = 1 To 3
                        ' Tax amounts are rewritten before the tax lines below read the same
                        ' cells. Amount Paid and WHT Amount become absolute two-decimal values,
                        ' and Tax Rate is formatted with "##0.00", so 3 becomes "3.00".
                        For inc As Integer = 1 To 3
                        'amountfield
                        _fieldName = String.Format("W{0}-Amount Paid ({1})", tax_no, inc)
                        If datarow(_fieldName).ToString() <> "" Then datarow(_fieldName) = Math.Round(Math.Abs(Convert.ToDecimal(datarow(_fieldName))), 2).ToString("############0.00")
                        'tax rate
                        _fieldName = String.Format("W{0}-Tax Rate ({1})", tax_no, inc)
                        If datarow(_fieldName).ToString() <> "" Then datarow(_fieldName) = Math.Round(Math.Abs(Convert.ToDecimal(datarow(_fieldName))), 2).ToString("##0.00")
                        'Tax Amount
                        _fieldName = String.Format("W{0}-WHT Amount ({1})", tax_no, inc)
                        If datarow(_fieldName).ToString() <> "" Then datarow(_fieldName) = Math.Round(Math.Abs(Convert.ToDecimal(datarow(_fieldName))), 2).ToString("############0.00")
                        Next

                    Next

                    ' Ends the P line. Each tax-set line follows only when at least one of its 27
                    ' fields is non-empty.
                    outStr = outStr + vbNewLine
                    outStr1 = ""
                    ' Tax set W1 occupies columns 14 to 40; no comma follows the last column.
                    For LastColumn = 14 To 40
                        If datarow(LastColumn).ToString <> "" Then
                            outStr1 = outStr1 & enclosureCharacter & datarow(LastColumn).ToString & enclosureCharacter & IIf(LastColumn = 40, "", ",")
                        Else
                            outStr1 = outStr1 & datarow(LastColumn).ToString & IIf(LastColumn = 40, "", ",")
                        End If
                    Next
                    ' When the line is nothing but commas, every field of the set is empty and no
                    ' line is written.
                    If (outStr1.Replace(",", "")).Length > 0 Then
                        outStr += outStr1 + vbNewLine
                    End If
                    outStr1 = ""

                    ' Tax set W2, columns 41 to 67, under the same empty-line rule.
                    For LastColumn = 41 To 67
                        If datarow(LastColumn).ToString <> "" Then
                            outStr1 = outStr1 & enclosureCharacter & datarow(LastColumn).ToString & enclosureCharacter & IIf(LastColumn = 67, "", ",")
                        Else
                            outStr1 = outStr1 & datarow(LastColumn).ToString & IIf(LastColumn = 67, "", ",")
                        End If
                    Next
                    If (outStr1.Replace(",", "")).Length > 0 Then
                        outStr += outStr1 + vbNewLine
                    End If
                    outStr1 = ""
                    ' Tax set W3, columns 68 to 94, under the same empty-line rule.
                    For LastColumn = 68 To 94
                        If datarow(LastColumn).ToString <> "" Then
                            outStr1 = outStr1 & enclosureCharacter & datarow(LastColumn).ToString & enclosureCharacter & IIf(LastColumn = 94, "", ",")
                        Else
                            outStr1 = outStr1 & datarow(LastColumn).ToString & IIf(LastColumn = 94, "", ",")
                        End If
                    Next
                    If (outStr1.Replace(",", "")).Length > 0 Then
                        outStr += outStr1 + vbNewLine
                    End If
                End If
                ' Invoice amounts are rounded but keep their sign, unlike the tax amounts. These
                ' lines are also written for follower rows, so a consolidated payment lists the
                ' invoices of every merged row under one P line.
                For InvoiceCount = 1 To 3

                    _fieldName = String.Format("I{0}-Invoice Amount", InvoiceCount)
                    If datarow(_fieldName).ToString <> "" Then datarow(_fieldName) = Math.Round(Convert.ToDecimal(datarow(_fieldName)), 2).ToString("############0.00")
                    _fieldName = String.Format("I{0}-VAT", InvoiceCount)
                    If datarow(_fieldName).ToString <> "" Then datarow(_fieldName) = Math.Round(Convert.ToDecimal(datarow(_fieldName)), 2).ToString("############0.00")
                    _fieldName = String.Format("I{0}-Net Amount", InvoiceCount)
                    If datarow(_fieldName).ToString <> "" Then datarow(_fieldName) = Math.Round(Convert.ToDecimal(datarow(_fieldName)), 2).ToString("#############0.00")
                Next

                outStr1 = ""
                ' Invoice set I1, columns 95 to 101, written only when some field has a value.
                For LastColumn = 95 To 101
                    If datarow(LastColumn).ToString <> "" Then
                        outStr1 = outStr1 & enclosureCharacter & datarow(LastColumn).ToString & enclosureCharacter & IIf(LastColumn = 101, "", ",")
                    Else
                        outStr1 = outStr1 & datarow(LastColumn).ToString & IIf(LastColumn = 101, "", ",")
                    End If
                Next
                If (outStr1.Replace(",", "")).Length > 0 Then
                    outStr += outStr1 + vbNewLine
                End If

                outStr1 = ""
                ' Invoice set I2, columns 102 to 108, under the same rule.
                For LastColumn = 102 To 108
                    If datarow(LastColumn).ToString <> "" Then
                        outStr1 = outStr1 & enclosureCharacter & datarow(LastColumn).ToString & enclosureCharacter & IIf(LastColumn = 108, "", ",")
                    Else
                        outStr1 = outStr1 & datarow(LastColumn).ToString & IIf(LastColumn = 108, "", ",")
                    End If
                Next
                If (outStr1.Replace(",", "")).Length > 0 Then
                    outStr += outStr1 + vbNewLine
                End If

                outStr1 = ""
                ' Invoice set I3, columns 109 to 115, under the same rule.
                For LastColumn = 109 To 115
                    If datarow(LastColumn).ToString <> "" Then
                        outStr1 = outStr1 & enclosureCharacter & datarow(LastColumn).ToString & enclosureCharacter & IIf(LastColumn = 115, "", ",")
                    Else
                        outStr1 = outStr1 & datarow(LastColumn).ToString & IIf(LastColumn = 115, "", ",")
                    End If
                Next
                If (outStr1.Replace(",", "")).Length > 0 Then
                    outStr += outStr1 + vbNewLine
                End If

                ' currentRow counts completed rows, so during a row it is that row's zero-based
                ' index.
                output += outStr
                currentRow += 1
            Next

            ' Only the final line break is removed, so the file ends without a trailing newline;
            ' vbNewLine and vbCrLf are both CR LF.
            If output.Length > 0 Then
                If output.EndsWith(vbCrLf) Then
                    output = output.Remove(output.Length - vbCrLf.Length)
                End If
            End If

            ' Utf82Ansi first reduces the text to what Windows-874 can represent, and WriteAllText
            ' then encodes it with the same code page.
            File.WriteAllText(_outputFile, Utf82Ansi(output), System.Text.Encoding.GetEncoding("Windows-874"))
            Return True
        Catch ex As FormatException
            ' A FormatException, such as one from Convert.ToDecimal on non-numeric amount text, is
            ' reported with the zero-based index of the row being written.
            Throw New Common.MagicException(String.Format("Record: {0} Amount Field has invalid numeric value", currentRow))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " + ex.Message.ToString())
        End Try
    End Function

    Private Function IsValidiFTS2Text(ByVal textValue As String) As Boolean
        Return True
    End Function

    Private Function ContainsInvalidCharacters(ByVal textvalue As String) As Boolean
        If IsNothingOrEmptyString(textvalue) Then
            Return True
        End If
        textvalue = textvalue.Trim
        For Each c As Char In textvalue
            If Convert.ToInt32(c) >= 32 AndAlso Convert.ToInt32(c) <= 126 Then
                If (Convert.ToInt32(c) <> 34) Then
                    Continue For
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Sets TRecordExists to True as soon as any cell in the set's fixed column range is non-empty.
    ''' Set 1 is columns 14 to 40, set 2 is 41 to 67 and set 3 is 68 to 94, each 27 wide like the W
    ''' name lists. Any other set number leaves the flag False. The test goes by column position,
    ''' not by name, so inserting a column before 95 shifts the sets.
    ''' </summary>
    Public Sub TaxRecordExists(ByVal row As DataRow, ByRef TRecordExists As Boolean, ByVal TaxSetNo As Integer)
        TRecordExists = False
        Dim iposStart As Integer = 0
        Dim iposEnd As Integer = 0

        Select Case TaxSetNo
            Case 1
                iposStart = 14
                iposEnd = 40
            Case 2
                iposStart = 41
                iposEnd = 67
            Case 3
                iposStart = 68
                iposEnd = 94
            Case Else
                Exit Sub
        End Select

        For ipos As Integer = iposStart To iposEnd
            If Not IsNothingOrEmptyString(row(ipos)) Then _
                TRecordExists = True : Exit Sub
        Next

    End Sub

    ''' <summary>
    ''' Same test for the invoice sets, seven columns each: 95 to 101, 102 to 108 and 109 to 115. A
    ''' set number outside 1 to 3 leaves the flag False.
    ''' </summary>
    Public Sub InvoiceRecordExists(ByVal row As DataRow, ByRef IRecordExists As Boolean, ByVal InvoiceSetNo As Integer)
        IRecordExists = False
        Dim iposStart As Integer = 0
        Dim iposEnd As Integer = 0

        Select Case InvoiceSetNo
            Case 1
                iposStart = 95
                iposEnd = 101
            Case 2
                iposStart = 102
                iposEnd = 108
            Case 3
                iposStart = 109
                iposEnd = 115
            Case Else
                Exit Sub
        End Select

        For ipos As Integer = iposStart To iposEnd
            If Not IsNothingOrEmptyString(row(ipos)) Then _
                IRecordExists = True : Exit Sub
        Next

    End Sub

    ''' <summary>
    ''' Builds the six column names of one income line and returns True at the first non-empty one.
    ''' wsetid 2 with isetid 3 checks "W2-Type of Income (3)", its Description, "W2-Date (3)",
    ''' "W2-Amount Paid (3)", "W2-Tax Rate (3)" and "W2-WHT Amount (3)".
    ''' </summary>
    Private Function DoTypeofIncomeFieldsHaveValue(ByVal row As DataRow, ByVal wsetid As Integer, ByVal isetid As Integer) As Boolean
        Dim checkFields() As String = {"W" & wsetid.ToString & "-Type of Income (" & isetid.ToString & ")", _
                                       "W" & wsetid.ToString & "-Type of Income (" & isetid.ToString & ") Description", _
                                        "W" & wsetid.ToString & "-Date (" & isetid.ToString & ")", _
                                        "W" & wsetid.ToString & "-Amount Paid (" & isetid.ToString & ")", _
                                        "W" & wsetid.ToString & "-Tax Rate (" & isetid.ToString & ")", _
                                        "W" & wsetid.ToString & "-WHT Amount (" & isetid.ToString & ")"}

        For Each checkField As String In checkFields
            If Not IsNothingOrEmptyString(row(checkField)) Then _
                Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Round-trips the text through Windows-874 bytes: the UTF-8 bytes are converted to that code
    ''' page and decoded back. Characters the code page cannot hold come back as whatever the
    ''' encoding's fallback produces, while ASCII and Thai text pass through unchanged.
    ''' </summary>
    Private Function Utf82Ansi(ByVal sTxt As String) As String
        Dim isoCode, utf8Code As Text.Encoding
        Dim bUtfCharset As Byte()
        Dim bISOCharSet As Byte()
        Dim iChar As Char()

        isoCode = Text.Encoding.GetEncoding("Windows-874")
        utf8Code = Text.Encoding.UTF8

        bUtfCharset = utf8Code.GetBytes(sTxt)
        bISOCharSet = Text.Encoding.Convert(utf8Code, isoCode, bUtfCharset)

        ' The char array is sized from GetCharCount, so GetChars fills it exactly, with no
        ' trailing unused slots in the returned string.
        ReDim iChar(isoCode.GetCharCount(bISOCharSet, 0, bISOCharSet.Length) - 1)
        isoCode.GetChars(bISOCharSet, 0, bISOCharSet.Length, iChar, 0)

        Return New String(iChar)
    End Function


End Class
