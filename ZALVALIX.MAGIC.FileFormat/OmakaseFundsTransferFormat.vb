' Turns the rows of the preview DataTable into a pipe-delimited funds-transfer text file: one
' header line built from the first row, then one detail line per row. The output goes to a single
' file or, when SplitFile is set, to files of 5000 rows each, and each file can be encrypted by an
' external GnuPG process. GenerateOutputFormat or GenerateOutputFormat1 stamps fixed values, entry
' numbers, currency-rounded amounts and header totals into the table. Validate,
' ValidateDataLength, ValidateMandatoryFields, ConversionValidation and GenerateHeader add
' FileFormatError entries to _ValidationErrors and can set _ErrorAtMandatoryField.
' GenerateConsolidatedData merges rows that share group-by values, replaces _PreviewTable with the
' merged copy, and then reruns formatting, header, trailer and every validation itself. Header
' values live only in row 0, and GenerateFile reads the _Header string left by GenerateHeader,
' rewriting its count, total and password positions before writing.
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Public Class OmakaseFundsTransferFormat
    Inherits BaseFileFormat
    ''' <summary>
    ''' Column name of the per-record amount; the consolidation sums this column,
    ''' ConversionValidation parses it, and the AmountFieldName override exposes it.
    ''' </summary>
    Private Shared _amountFieldName As String = "Transaction Amount"
    ''' <summary>
    ''' Order matters: GenerateHeader joins these columns of row 0 with "|" in exactly this order.
    ''' GenerateFile then splits that string and overwrites positions 4 (No. of Record), 6 (Total
    ''' Amount) and 10 (Confidential Password) by index, so inserting or reordering entries here
    ''' shifts what those indexes hit. The 14 entries also match the ordinal cutoff of 14 used in
    ''' ValidateDataLength.
    ''' </summary>
    Private Shared _headerfields() As String = New String() {"File Type-H", "Customer ID", "Settlement A/C No.", "Value Date", _
                                                            "No. of Record", "Currency-H", "Total Amount", "Debit Type", _
                                                            "Transaction Code", "Confidential Flag", "Confidential Password", "Notification Method", "Applicant Email Address", "Applicant Mobile No."}
    ''' <summary>
    ''' Same names as the reference list plus "Consolidate Field". GenerateConsolidatedData treats a
    ''' group-by list made of only that field specially: it skips merging when no row fills the
    ''' field.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = New String() {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code", _
                                                         "Beneficiary Bank Name", "Beneficiary Branch Name", "Currency-D", "Transaction Amount", _
                                                         "Beneficiary A/C No.", "Beneficiary Name", "Beneficiary Address", "Beneficiary Email Address", _
                                                         "Customer Reference", "Purpose of Remittance", "Message to Beneficiary", "Commission Charge To", "Consolidate Field"}

    ''' <summary>
    ''' Columns whose values GenerateConsolidatedData may join, comma-separated, into the single
    ''' merged row it builds for each group.
    ''' </summary>
    Private Shared _validreferenceFields() As String = New String() {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code", _
                                                       "Beneficiary Bank Name", "Beneficiary Branch Name", "Currency-D", "Transaction Amount", _
                                                       "Beneficiary A/C No.", "Beneficiary Name", "Beneficiary Address", "Beneficiary Email Address", _
                                                       "Customer Reference", "Purpose of Remittance", "Message to Beneficiary", "Commission Charge To"}

    Private Shared _editableFields() As String = New String() {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code", _
                                                        "Beneficiary Bank Name", "Beneficiary Branch Name", "Currency-D", "Transaction Amount", _
                                                        "Beneficiary A/C No.", "Beneficiary Name", "Beneficiary Address", "Beneficiary Email Address", _
                                                        "Customer Reference", "Purpose of Remittance", "Message to Beneficiary", "Commission Charge To"}
    ''' <summary>
    ''' Free-text beneficiary and reference columns reported to the base class through the
    ''' AutoTrimmableFields override.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = New String() {"Beneficiary Bank Name", "Beneficiary Branch Name", _
                                                                    "Beneficiary Address", "Customer Reference", "Purpose of Remittance", "Message to Beneficiary", "Beneficiary Name"}
    ''' <summary>
    ''' Shared, so SplitFile set through any instance applies to every instance until changed.
    ''' GenerateFile reads it to choose between one output file and 5000-row chunks.
    ''' </summary>
    Private Shared _splitFile As Boolean = False
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared array itself rather than a copy, so a caller that changes an element
    ''' changes it for every instance and for later calls.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property
    ''' <summary>
    ''' OMakaseFundsTransferFormat constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Function to return the Field Name of the Amount Field
    ''' </summary>
    ''' <value></value>
    ''' <returns>Amount Field Name</returns>
    ''' <remarks>This Function is used in Branch on Bank on Branch Screen and MakeConsolidation validation(baseclass)</remarks>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property
    ''' <summary>
    ''' Function to return the Format name of File format
    ''' </summary>
    ''' <value></value>
    ''' <returns>Format name</returns>
    ''' <remarks>This Function is used in Branch on Bank on Branch Screen and MakeConsolidation validation(baseclass)</remarks>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "OMAFundsTransfer"
        End Get
    End Property
    ''' <summary>
    ''' Function to return the List of Comma Seperated Valid Group by Field names for the File format 
    ''' </summary>
    ''' <value></value>
    ''' <returns>Valid GPG Options List</returns>
    ''' <remarks>This Function is used in Branch on Bank on Branch Screen and MakeConsolidation validation(baseclass)</remarks>
    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get

            Return _validgroupbyFields

        End Get
    End Property
    ''' <summary>
    ''' Function to return the List of Comma Seperated Valid Reference Field names for the File format 
    ''' </summary>
    ''' <value></value>
    ''' <returns>Valid GPG Options List</returns>
    ''' <remarks>This Function is used in Branch on Bank on Branch Screen and MakeConsolidation validation(baseclass)</remarks>
    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get

            Return _validreferenceFields

        End Get
    End Property
    ''' <summary>
    ''' When True and the table has rows, GenerateFile writes ceil(rows / 5000) files; for example,
    ''' 12001 rows give 3 files.
    ''' </summary>
    Public Shared Property SplitFile() As Boolean

        Get
            Return _splitFile
        End Get
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
    End Property
    ''' <summary>
    ''' This method is used to get the Output Format String of the File format
    ''' </summary>
    ''' <returns>
    ''' Output Format String
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function OutputFormatString() As String
        ' Same literal as FileFormatName, available without an instance.
        Return "OMAFundsTransfer"
    End Function

    ''' <summary>
    ''' This method is used to Apply Value Date for the Output records
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyValueDate()
        ' The Try wraps the whole loop, so a failure on one row leaves the remaining rows without
        ' a value date.
        Try
            For Each row As DataRow In _PreviewTable.Rows
                ' Written to every row, although only row 0 supplies the header line. "ddMMyyyy"
                ' with the en-US culture gives a two-digit day, a two-digit month and a four-digit
                ' year with no separators.
                row("Value Date") = ValueDate.ToString("ddMMyyyy", HelperModule.enUSCulture)
            Next
        Catch ex As Exception
            ' Only the message text is kept; the caught exception is not attached as an inner
            ' exception.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' This method is used to Generate the Output of the File format
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateOutputFormat()
        Dim drow As DataRow
        Dim decTotalAmount As Decimal = New Decimal()
        Dim recCnt As Integer = 0
        Try
            ' For each row, the loop numbers the row, scales and rounds its amount to the
            ' currency's decimal places, and adds the printed amount to the running total. The
            ' header total therefore equals the sum of the detail amounts exactly as written.
            For Each drow In _PreviewTable.Rows
                recCnt = recCnt + 1
                drow("File Type-D") = "PFT1"
                ' "0000#" pads to at least five digits: row 1 becomes "00001" and row 123 becomes
                ' "00123". Validate later requires this column to contain only digits.
                drow("Entry Number") = recCnt.ToString("0000#")

                ' An empty amount skips scaling and rounding but still reaches the running-total
                ' step. There Convert.ToDecimal("") raises a FormatException, which is reported as
                ' E09030190 for this row.
                If drow("Transaction Amount").ToString() <> String.Empty Then
                    If _DataModel.IsAmountInDollars = False Then
                        ' Unless the data model says amounts are in dollars, the source amount is
                        ' taken as cents: "12345" becomes 123.45 before rounding.
                        drow("Transaction Amount") = Convert.ToDecimal(drow("Transaction Amount").ToString()) / 100
                    End If

                    ' ToUpper lets lowercase codes such as "jpy" land in the right branch.
                    Select Case drow("Currency-D").ToString().ToUpper()

                        ' Three decimals with midpoints rounded away from zero: 1.2345 becomes
                        ' "1.235". The "0" before the point keeps a leading zero, so 0.5 becomes
                        ' "0.500".
                        Case "BHD", "KWD", "OMR", "TND" ' amount with 3 decimal
                            drow("Transaction Amount") = Math.Round(Convert.ToDecimal(drow("Transaction Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("##########0.000")

                        Case "TWD", "JPY", "KRW", "VND", "CLP" ' amount with 0 decimal i.e round off 
                            ' Math.Round with no MidpointRounding argument uses the .NET default
                            ' of rounding half to even. So 2.5 prints "2" and 3.5 prints "4",
                            ' unlike the two other branches, which round halves away from zero.
                            drow("Transaction Amount") = Math.Round(Convert.ToDecimal(drow("Transaction Amount").ToString()), 0).ToString("###########0")
                        Case Else ' amount with 2 decimal
                            ' Two decimals with midpoints away from zero: 10.005 becomes "10.01"
                            ' and 7 becomes "7.00".
                            drow("Transaction Amount") = Math.Round(Convert.ToDecimal(drow("Transaction Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                    End Select
                End If
                ' A blank or whitespace-only charge bearer defaults to "OUR", which Validate then
                ' checks against the configured list of allowed values.
                If drow("Commission Charge To").ToString().Trim() = "" Then
                    drow("Commission Charge To") = "OUR"
                End If
                
                drow("Beneficiary Email Address") = drow("Beneficiary Email Address").ToString().Replace(",", ";")
                ' Adds the already rounded string, so "10.01" and "5.50" give a running total of
                ' 15.51, matching the printed details.
                decTotalAmount = decTotalAmount + Convert.ToDecimal(drow("Transaction Amount").ToString())
                
            Next
            'For Header 

            _PreviewTable.Rows(0)("File Type-H") = "HEAD"

            ' Uses And, so both operands are evaluated. The code is padded only when it is
            ' non-blank and IsNumeric accepts it.
            If _PreviewTable.Rows(0)("Transaction Code").ToString().Trim <> String.Empty And _
               IsNumeric(_PreviewTable.Rows(0)("Transaction Code").ToString()) Then

                ' Val returns a Double and the "0000#" pattern rounds it: "12" becomes "00012" and
                ' "12.7" becomes "00013".
                _PreviewTable.Rows(0)("Transaction Code") = Val(_PreviewTable.Rows(0)("Transaction Code")).ToString("0000#")
            End If

            ' The header currency is copied from the first detail row. Validate separately
            ' requires every row's Currency-D to equal that first value.
            _PreviewTable.Rows(0)("Currency-H") = _PreviewTable.Rows(0)("Currency-D")
            ' Stored first as a Decimal, then replaced by a string formatted for the header
            ' currency. For example, 120.75 stays "120.75" in a two-decimal currency and becomes
            ' "121" in JPY.
            _PreviewTable.Rows(0)("Total Amount") = decTotalAmount

            Select Case _PreviewTable.Rows(0)("Currency-H").ToString().ToUpper()

                Case "BHD", "KWD", "OMR", "TND" ' amount with 3 decimal
                    _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("##########0.000")

                Case "TWD", "JPY", "KRW", "VND", "CLP" ' amount with 0 decimal i.e round off 
                    _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 0).ToString("###########0")
                Case Else ' amount with 2 decimal
                    _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
            End Select

            ' Counts every row of the table, padded to five digits: 37 rows give "00037".
            _PreviewTable.Rows(0)("No. of Record") = _PreviewTable.Rows.Count.ToString("0000#")

            If _PreviewTable.Rows(0)("Debit Type").ToString().Trim() = "" Then
                ' The default Debit Type here is "1"; GenerateOutputFormat1 uses "0" instead.
                _PreviewTable.Rows(0)("Debit Type") = "1"

            End If


        Catch ex As ArithmeticException
            ' OverflowException derives from ArithmeticException, so an amount too large for
            ' Decimal lands here. recCnt is the 1-based row being processed, or the last row if
            ' the failure comes from the header part.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", recCnt, "Transaction Amount"))
        Catch ex As FormatException
            ' Non-numeric amount text, with the same row numbering as above.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", recCnt, "Transaction Amount"))
        Catch ex As Exception
            ' Any other failure, including an empty table, surfaces as a plain Exception rather
            ' than a MagicException, with only the message kept.
            Throw New Exception("Error on generating records : " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as GenerateOutputFormat with three differences: amounts are never divided by 100,
    ''' beneficiary email separators are left as typed, and a blank Debit Type defaults to "0".
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim drow As DataRow
        Dim decTotalAmount As Decimal = New Decimal()
        Dim recCnt As Integer = 0
        Try
            For Each drow In _PreviewTable.Rows
                recCnt = recCnt + 1
                drow("File Type-D") = "PFT1"
                drow("Entry Number") = recCnt.ToString("0000#")

                If drow("Transaction Amount").ToString() <> String.Empty Then

                    Select Case drow("Currency-D").ToString().ToUpper()

                        Case "BHD", "KWD", "OMR", "TND" ' amount with 3 decimal
                            drow("Transaction Amount") = Math.Round(Convert.ToDecimal(drow("Transaction Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("###########0.000")

                        Case "TWD", "JPY", "KRW", "VND", "CLP" ' amount with 0 decimal i.e round off 
                            drow("Transaction Amount") = Math.Round(Convert.ToDecimal(drow("Transaction Amount").ToString()), 0).ToString("###########0")
                        Case Else ' amount with 2 decimal
                            drow("Transaction Amount") = Math.Round(Convert.ToDecimal(drow("Transaction Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                    End Select

                End If
                If drow("Commission Charge To").ToString().Trim() = "" Then
                    drow("Commission Charge To") = "OUR"
                End If

                ' As in GenerateOutputFormat, an empty amount skips rounding but fails here as a
                ' FormatException, reported for this row.
                decTotalAmount = decTotalAmount + Convert.ToDecimal(drow("Transaction Amount").ToString())

            Next
            'For Header 

            _PreviewTable.Rows(0)("File Type-H") = "HEAD"

            If _PreviewTable.Rows(0)("Transaction Code").ToString().Trim <> String.Empty And _
               IsNumeric(_PreviewTable.Rows(0)("Transaction Code").ToString()) Then

                _PreviewTable.Rows(0)("Transaction Code") = Val(_PreviewTable.Rows(0)("Transaction Code")).ToString("0000#")
            End If

            _PreviewTable.Rows(0)("Currency-H") = _PreviewTable.Rows(0)("Currency-D")
            _PreviewTable.Rows(0)("Total Amount") = decTotalAmount

            Select Case _PreviewTable.Rows(0)("Currency-H").ToString().ToUpper()

                Case "BHD", "KWD", "OMR", "TND" ' amount with 3 decimal
                    _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("##########0.000")

                Case "TWD", "JPY", "KRW", "VND", "CLP" ' amount with 0 decimal i.e round off 
                    _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 0).ToString("###########0")
                Case Else ' amount with 2 decimal
                    _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
            End Select

            _PreviewTable.Rows(0)("No. of Record") = _PreviewTable.Rows.Count.ToString("0000#")

            If _PreviewTable.Rows(0)("Debit Type").ToString().Trim() = "" Then
                ' "0" here, where GenerateOutputFormat writes "1".
                _PreviewTable.Rows(0)("Debit Type") = "0"

            End If


        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", recCnt, "Transaction Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", recCnt, "Transaction Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " + ex.Message.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' This method is used to Validate length of Fields for each record
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ValidateDataLength()
        ' k is the 0-based row index; errors report k + 1 as the record number.
        Dim k As Integer = 0
        Dim lengthError As FileFormatError
        Try
            For Each Drow As DataRow In _PreviewTable.Rows
                For Each key As String In TblBankFields.Keys
                    ' Skips columns at ordinals 0 to 13, the same count as the entries in
                    ' _headerfields; GenerateHeader checks header lengths on row 0. A key with no
                    ' column of that name makes Columns(key) return Nothing, which ends in the
                    ' catch.
                    If _PreviewTable.Columns(key).Ordinal >= 14 Then
                        ' Compares the raw string length, spaces included, with the configured
                        ' DataLength. A key whose DataLength has no value throws when .Value is
                        ' read and stops the whole check.
                        If Drow(key).ToString().Length > TblBankFields(key).DataLength.Value Then
                            lengthError = New FileFormatError
                            lengthError.ColumnName = key
                            ' Column and record numbers are 1-based for display.
                            lengthError.ColumnOrdinalNo = _PreviewTable.Columns(key).Ordinal + 1
                            lengthError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", k + 1, key, TblBankFields(key).DataLength.Value)
                            lengthError.RecordNo = k + 1
                            _ValidationErrors.Add(lengthError)
                            ' Columns for which IsAutoTrimmable returns True are still reported as
                            ' too long, but they do not set _ErrorAtMandatoryField.
                            If IsAutoTrimmable(key) = False Then
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next
                k = k + 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " + ex.Message.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' This method is used to Validate the records of Preview Data
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Validate()
        ' MAX_POS_FIRST splits Settlement A/C No. into its 16 leading digits and a currency
        ' suffix. MAX_POS_SECOND is the exact Beneficiary A/C No. length demanded for BOOK or
        ' BOTH.
        Const MAX_POS_FIRST As Integer = 16 ' minimum length specified 
        Const MAX_POS_SECOND As Integer = 6
        ' i is the 0-based row index: header errors are filed under record 0 and detail errors
        ' under i + 1. n receives each parsed amount.
        Dim i As Integer = 0, n As Decimal = 0
        Dim bankholiday As Boolean
        Dim strFirst As String = ""
        Dim strSecond As String = ""
        ' Each pattern matches a single disallowed character, so IsMatch means "contains something
        ' else". "1234A678" is flagged by regexNum, while an empty string passes both patterns.
        Dim regexNum As New Regex("[^0-9]", RegexOptions.Compiled)
        Dim regexAlNum As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Dim regexEmail As New Regex("^([A-Za-z0-9_.\-]{1}([0-9A-Za-z_.\-]*))(@)([0-9A-Za-z_.\-]+)[.]([A-Za-z]+)$", RegexOptions.Compiled)
        ' Holds row 0's Currency-D, captured at the end of the header block, so the first detail
        ' row is compared with itself.
        Dim tmpCurrencyCode As String = ""

        Try
            For Each drow As DataRow In _PreviewTable.Rows
                ' Customer ID: CCC - For Header 
                If i = 0 Then
                    ' Customer ID must be all digits and exactly 8 characters once trimmed; both
                    ' errors can be filed for the same value.
                    If regexNum.IsMatch(drow("Customer ID").ToString()) Then
                        AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), i, True)
                    End If

                    If drow("Customer ID").ToString().Trim().Length <> 8 Then
                        AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Header", "", "Customer ID", "8"), i, True)
                    End If
                    ' Settlement A/C No. :  AAABBBBBBCCCCCCCCCC
                    If drow("Settlement A/C No.").ToString().Trim().Length = 19 Then

                        ' For the 19-character value "1234567890123456INR", this gives
                        ' "1234567890123456" here and the suffix "INR" below.
                        strFirst = drow("Settlement A/C No.").ToString().Substring(0, MAX_POS_FIRST)
                        If regexNum.IsMatch(strFirst) Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 1, String.Format("Header: Field: '{0}' is invalid. The first 16 characters must be numeric.", "Settlement A/C No."), i, True)
                        End If
                        strSecond = drow("Settlement A/C No.").ToString().Substring(MAX_POS_FIRST)
                        Dim currencyExist As Boolean = False
                        ' The suffix is looked up, ignoring case, in the comma-separated
                        ' DefaultValue of Currency-H. Split does not trim, so list entries must
                        ' have no spaces around the commas, and an empty list skips the check.
                        If Not (IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue)) Then
                            If TblBankFields("Currency-H").DefaultValue.Length > 0 Then
                                Dim arrCurr = TblBankFields("Currency-H").DefaultValue.Split(",")
                                For x = 0 To arrCurr.Length - 1
                                    Dim curr = arrCurr(x)
                                    If strSecond.Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                        currencyExist = True
                                        Exit For
                                    End If
                                Next
                                If currencyExist = False Then
                                    Dim fileFormatError1 As New FileFormatError()
                                    fileFormatError1.ColumnName = "Settlement A/C No."
                                    fileFormatError1.ColumnOrdinalNo = _PreviewTable.Columns("Settlement A/C No.").Ordinal + 1
                                    fileFormatError1.Description = String.Format("Header: Field: '{0}' currency is invalid.", "Settlement A/C No.")
                                    ' Record number 0 marks a header error, as in the
                                    ' AddValidationError calls of this block.
                                    fileFormatError1.RecordNo = i
                                    _ValidationErrors.Add(fileFormatError1)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    Else
                        ' Any trimmed length other than 19 is rejected without checking the digit
                        ' or currency parts.
                        AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Settlement A/C No."), i, True)
                    End If

                    'Value Date : in DDMMYYYY format
                    If Not IsDateDataType(drow("Value Date").ToString(), TblBankFields("Value Date").DateFormat, False) Then
                        AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09030060"), "Header", "", "Value Date", TblBankFields("Value Date").DateFormat), i, True)
                    Else
                        Dim enterdate As Date
                        ' The second IsDateDataType overload returns the parsed date. Accepted
                        ' dates run from today through today plus 20 days: with today as day D,
                        ' D+20 passes and D+21 fails.
                        If IsDateDataType(drow("Value Date").ToString(), "", TblBankFields("Value Date").DateFormat, enterdate, True) Then
                            If enterdate < Date.Today Or enterdate > Date.Today.AddDays(20) Then
                                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must be greater than or equal to today's date and within 20 calendar days from Current Date.", "Header", "", "Value Date"), i, True)

                            End If
                        End If
                        ' Weekday with vbSunday as the first day of the week returns vbSunday (1)
                        ' only for Sundays.
                        If Weekday(enterdate, vbSunday) = vbSunday Then
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must not be Sunday.", "Header", "", "Value Date"), i, True)
                        End If
                        ' The holiday lookup runs only when BKHDAYSelection is 2, and it uses the
                        ' Branch Code of row 0.
                        If HelperModule.BKHDAYSelection = 2 Then
                            bankholiday = HelperModule.IsBankHoliday(enterdate, CStr(drow("Branch Code")))
                            If bankholiday = True Then
                                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Header", "", "Value Date"), i, True)
                            End If
                        End If
                    End If


                    ' The same case-insensitive list check as for the settlement suffix, applied
                    ' to the header currency itself; a blank value is left to
                    ' ValidateMandatoryFields.
                    If drow("Currency-H").ToString() <> String.Empty Then
                        Dim currencyExist As Boolean = False
                        If Not (IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue)) Then

                            If TblBankFields("Currency-H").DefaultValue.Length > 0 Then
                                Dim arrCurr = TblBankFields("Currency-H").DefaultValue.Split(",")
                                For x = 0 To arrCurr.Length - 1

                                    Dim curr = arrCurr(x)
                                    If drow("Currency-H").ToString().Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                        currencyExist = True
                                        Exit For
                                    End If
                                Next

                                If currencyExist = False Then
                                    Dim fieldError As New FileFormatError()
                                    fieldError.ColumnName = "Currency-H"
                                    fieldError.ColumnOrdinalNo = _PreviewTable.Columns("Currency-H").Ordinal + 1
                                    fieldError.Description = String.Format("Header: Field: '{0}' is not a valid 'Currency'.", "Currency-H")
                                    fieldError.RecordNo = i
                                    _ValidationErrors.Add(fieldError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If

                    ' IndexOf(".") counts the characters before the point:
                    ' "1234567890123456789.00" has 19 and is rejected. A value with no point gives
                    ' -1 and is never rejected here.
                    If drow("Total Amount").ToString().IndexOf(".") > 18 Then
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 18 integers.", "Header", "", "Total Amount"), i, True)
                    End If
                    ' Debit Type: N (Conditionally Mandatory)
                    If drow("Debit Type").ToString() <> String.Empty Then
                        Dim testValue As Boolean = False
                        If Not (IsNothingOrEmptyString(TblBankFields("Debit Type").DefaultValue)) Then

                            If TblBankFields("Debit Type").DefaultValue.Length > 0 Then
                                Dim arrCurr = TblBankFields("Debit Type").DefaultValue.Split(",")
                                For x = 0 To arrCurr.Length - 1

                                    Dim curr As String = arrCurr(x)
                                    If drow("Debit Type").ToString().Equals(curr) Then
                                        testValue = True
                                        Exit For
                                    End If
                                Next

                                If testValue = False Then
                                    Dim fieldError As New FileFormatError()
                                    fieldError.ColumnName = "Debit Type"
                                    fieldError.ColumnOrdinalNo = _PreviewTable.Columns("Debit Type").Ordinal + 1
                                    fieldError.Description = String.Format("Header: Field: '{0}' is not a valid '{0}'.", "Debit Type")
                                    fieldError.RecordNo = i
                                    _ValidationErrors.Add(fieldError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If

                    End If

                    'Transaction Code: CCCCC (Numeric)
                    If regexNum.IsMatch(drow("Transaction Code").ToString()) Then
                        ' Digits only; an empty Transaction Code passes, since the pattern needs
                        ' at least one character to match.
                        AddValidationError("Transaction Code", _PreviewTable.Columns("Transaction Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Transaction Code"), i, True)
                    End If
                    'Confidential Flag: C (Fixed at "0" when IDR, "1" when EURO) - it should be only 1/0 as per Output format and CCDC
                    If regexNum.IsMatch(drow("Confidential Flag").ToString()) Then
                        ' A value such as "Y" fails both this digit check and the 0/1 check below,
                        ' giving two errors; "2" gives only the second one.
                        AddValidationError("Confidential Flag", _PreviewTable.Columns("Confidential Flag").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Confidential Flag"), i, True)
                    End If

                    If drow("Confidential Flag").ToString() <> "1" AndAlso drow("Confidential Flag").ToString() <> "0" Then
                        AddValidationError("Confidential Flag", _PreviewTable.Columns("Confidential Flag").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Confidential Flag"), i, True)
                    End If

                    ' The password becomes mandatory only when the flag is exactly "1". The
                    ' no-space rule below applies to every password.
                    If drow("Confidential Flag").ToString() = "1" And drow("Confidential Password").ToString().Trim() = "" Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Confidential Password", "'Confidential Flag' is 1"), i, True)

                    End If
                    'CCDC field does not allow space (for Confidential Password field)
                    If drow("Confidential Password").ToString().Contains(" ") Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 1, String.Format("{0}: Field '{1}' does not allow 'space' in data.", "Header", "Confidential Password"), i, True)
                    End If
                    'Notification Method: C (Fixed at "EML")
                    If drow("Notification Method").ToString() <> String.Empty Then
                        ' Case-insensitive list check of the Notification Method; a blank value
                        ' skips it.
                        Dim testValue As Boolean = False
                        If Not (IsNothingOrEmptyString(TblBankFields("Notification Method").DefaultValue)) Then

                            If TblBankFields("Notification Method").DefaultValue.Length > 0 Then
                                Dim arrCurr = TblBankFields("Notification Method").DefaultValue.Split(",")
                                For x = 0 To arrCurr.Length - 1

                                    Dim curr As String = arrCurr(x)
                                    If drow("Notification Method").ToString().Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                        testValue = True
                                        Exit For
                                    End If
                                Next

                                If testValue = False Then
                                    Dim fieldError As New FileFormatError()
                                    fieldError.ColumnName = "Notification Method"
                                    fieldError.ColumnOrdinalNo = _PreviewTable.Columns("Notification Method").Ordinal + 1
                                    fieldError.Description = String.Format("Header: Field: '{0}' is not a valid '{0}'.", "Notification Method")
                                    fieldError.RecordNo = i
                                    _ValidationErrors.Add(fieldError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If
                    'Applicant Email Address
                    If drow("Notification Method").ToString().ToUpper() = "EML" And drow("Applicant Email Address").ToString().Trim() = "" Then
                        AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Applicant Email Address", "'Notification Method' is 'EML'"), i, True)
                    End If

                    If drow("Applicant Email Address") <> "" Then
                        ' The trimmed value must be one address matching regexEmail; the error is
                        ' filed under record 0 like the other header errors.
                        If Not regexEmail.IsMatch(drow("Applicant Email Address").ToString().Trim()) Then

                            AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Header", "", "Applicant Email Address"), 0, True)
                        ElseIf drow("Applicant Email Address").ToString().IndexOf(",") > 1 OrElse drow("Applicant Email Address").ToString().IndexOf(";") > 1 Then
                        ElseIf drow("Applicant Email Address").ToString().Split("@").Length > 2 Then
                            AddValidationError("Applicant Email Address", _PreviewTable.Columns("Applicant Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Header", "", "Applicant Email Address"), 0, True)
                        End If
                    End If
                    'Applicant Mobile No.
                    If drow("Notification Method").ToString().ToUpper() = "SMS" And drow("Applicant Mobile No.").ToString().Trim() = "" Then
                        AddValidationError("Applicant Mobile No.", _PreviewTable.Columns("Applicant Mobile No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Applicant Mobile No.", "'Notification Method' is 'SMS'"), i, True)
                    End If

                    ' The mobile number must be digits only, so spaces, "+" or dashes are
                    ' rejected.
                    If regexNum.IsMatch(drow("Applicant Mobile No.").ToString()) Then
                        AddValidationError("Applicant Mobile No.", _PreviewTable.Columns("Applicant Mobile No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Applicant Mobile No."), i, True)
                    End If
                    tmpCurrencyCode = drow("Currency-D").ToString()
                End If
                ' For Detail records 
                ' All detail records are reguired while making PFT1 file ( based on Grouping Choice, amount concatation will happen)

                '   Entry Number 

                If regexNum.IsMatch(drow("Entry Number").ToString()) Then
                    ' Entry Number must hold only digits, as GenerateOutputFormat writes it.
                    AddValidationError("Entry Number", _PreviewTable.Columns("Entry Number").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Entry Number"), i + 1, True)
                End If

                ' Transaction Type:  AUTO
                If drow("Transaction Type").ToString().Trim().ToUpper() <> "AUTO" Then
                    AddValidationError("Transaction Type", _PreviewTable.Columns("Transaction Type").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' must be 'AUTO'.", "Record", i + 1, "Transaction Type"), i + 1, True)
                End If
                'IFSC Code: XXXXXXXXXXX
                If regexAlNum.IsMatch(drow("IFSC Code").ToString()) Then
                    AddValidationError("IFSC Code", _PreviewTable.Columns("IFSC Code").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", i + 1, "IFSC Code"), i + 1, True)
                End If
                If drow("IFSC Code").ToString().Trim().Length <> 11 Then
                    AddValidationError("IFSC Code", _PreviewTable.Columns("IFSC Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", i + 1, "IFSC Code", "11"), i + 1, True)
                Else
                    ' if the IFSC lookup is enabled then it will check
                    If HelperModule.IFSSelection = 2 AndAlso Not HelperModule.IsValidIFSC(drow("IFSC Code").ToString()) Then
                        AddValidationError("IFSC Code", _PreviewTable.Columns("IFSC Code").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' is not a valid 'IFSC Code'.", "Record", i + 1, "IFSC Code"), i + 1, True)
                    End If
                End If

                ' Currency-D (Fixed at "INR")

                If drow("Currency-D").ToString() <> String.Empty Then
                    Dim currencyExist As Boolean = False
                    If Not (IsNothingOrEmptyString(TblBankFields("Currency-D").DefaultValue)) Then
                        If TblBankFields("Currency-D").DefaultValue.Length > 0 Then
                            ' Detail currency list check, ignoring case; an empty list skips it.
                            Dim arrCurr = TblBankFields("Currency-D").DefaultValue.Split(",")
                            For x = 0 To arrCurr.Length - 1

                                Dim curr = arrCurr(x)
                                If drow("Currency-D").ToString().Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                    currencyExist = True
                                    Exit For
                                End If
                            Next
                            If currencyExist = False Then
                                Dim fieldError As New FileFormatError()
                                fieldError.ColumnName = "Currency-D"
                                fieldError.ColumnOrdinalNo = _PreviewTable.Columns("Currency-D").Ordinal + 1
                                fieldError.Description = String.Format("{0}: {1} Field: '{2}' is not a valid 'Currency'.", "Record", i + 1, "Currency-D")
                                fieldError.RecordNo = i + 1
                                _ValidationErrors.Add(fieldError)
                                _ErrorAtMandatoryField = True
                            End If

                        End If
                    End If
                    ' Plain Equals is case-sensitive: with row 0 holding "INR", a later "inr"
                    ' passes the list check but fails here.
                    If Not drow("Currency-D").ToString().Equals(tmpCurrencyCode) Then
                        AddValidationError("Currency-D", _PreviewTable.Columns("Currency-D").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' Currency code must be same for all transactions.", "Record", i + 1, "Currency-D"), i + 1, True)
                    End If
                End If

                ' Transaction Amount : Amount to Remit

                'Transaction Amount: 999999999999.00
                If Not IsConsolidated And Val(drow("Transaction Amount").ToString()) <= 0 Then
                    AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", i + 1, "Transaction Amount"), i + 1, False)

                End If

                If drow("Transaction Amount") <> "" Then
                    If Decimal.TryParse(drow("Transaction Amount"), n) = False Then
                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Transaction Amount"), i + 1, True)

                    Else
                        ' The integer-digit limit applies only when the parsed Decimal prints with
                        ' a point. Three-decimal currencies allow 11 integer digits and all others
                        ' 12, so "1234567890123.45" fails with limit 12. The currency match here
                        ' is case-sensitive.
                        If n.ToString.IndexOf(".") > 0 Then
                            Select Case drow("Currency-D").ToString ' amount with 3 decimal
                                Case "BHD", "KWD", "OMR", "TND"
                                    If n.ToString.Substring(0, n.ToString.IndexOf(".")).Length > 11 Then
                                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Transaction Amount", "11"), i + 1, True)
                                    End If
                                Case Else 'TWD,JPY,KRW,VND,CLP amount with 0 decimal ,USD,EUR,CAD
                                    If n.ToString.Substring(0, n.ToString.IndexOf(".")).Length > 12 Then
                                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Transaction Amount", "12"), i + 1, True)
                                    End If
                            End Select

                        End If

                    End If

                End If

                ' Beneficiary A/C No. : BBBBBBBBBBBBBBBBBBBBBBBBB (A valid account number to remit)
                If (drow("Transaction Type").ToString().ToUpper() = "BOOK" Or drow("Transaction Type").ToString().ToUpper = "BOTH") AndAlso drow("Beneficiary A/C No.").ToString().Trim().Length <> MAX_POS_SECOND Then

                    AddValidationError("Beneficiary A/C No.", _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 1, String.Format("Record: {0} Field: '{1}' must be exactly '6' characters when 'Transaction Type' is 'BOOK' or 'BOTH'.", i + 1, "Beneficiary A/C No."), i + 1, True)

                End If

                'Beneficiary Name : max 35 chars
                If drow("Beneficiary Name").ToString().Trim() <> "" Then
                    ' A leading ":", "-" or "/" is replaced by a space, so "-ACME" becomes "
                    ' ACME". The row itself is changed, not only checked.
                    If drow("Beneficiary Name").ToString().StartsWith(":") OrElse _
                          drow("Beneficiary Name").ToString().StartsWith("-") OrElse _
                           drow("Beneficiary Name").ToString().StartsWith("/") Then
                        drow("Beneficiary Name") = " " + drow("Beneficiary Name").ToString().Substring(1)
                    End If
                End If

                'Beneficiary Address : max 105 chars
                If drow("Beneficiary Address").ToString().Trim() <> "" Then
                    If drow("Beneficiary Address").ToString().StartsWith(":") OrElse _
                          drow("Beneficiary Address").ToString().StartsWith("-") OrElse _
                           drow("Beneficiary Address").ToString().StartsWith("/") Then
                        drow("Beneficiary Address") = " " + drow("Beneficiary Address").ToString().Substring(1)
                    End If
                End If
                ' Only the character at index 35, the 36th, is examined: a 40-character address
                ' with "/" at that position gets a space there and keeps its length.
                If drow("Beneficiary Address").ToString().Length >= 36 Then

                    If drow("Beneficiary Address").ToString().Substring(35, 1) = "-" OrElse _
                      drow("Beneficiary Address").ToString().Substring(35, 1) = ":" OrElse _
                      drow("Beneficiary Address").ToString().Substring(35, 1) = "/" Then
                        '35,36,70,71,105,106,140,141
                        drow("Beneficiary Address") = drow("Beneficiary Address").ToString().Substring(0, 35) + " " + _
                                                      drow("Beneficiary Address").ToString().Substring(36)
                    End If

                End If

                'Beneficiary Email Address : max 70 chars
                If drow("Beneficiary Email Address") <> "" Then
                    ' Each separator is counted on its own: "a,b,c" splits into 3 and is rejected,
                    ' while "a,b;c" gives 2 parts for each separator and passes this count.
                    If drow("Beneficiary Email Address").ToString().Split(",").Length > 2 OrElse _
                    drow("Beneficiary Email Address").ToString().Split(";").Length > 2 Then
                        AddValidationError("Beneficiary Email Address", _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' allows maximum two email addresses.", "Record", i + 1, "Beneficiary Email Address"), i + 1, True)
                    End If

                    If drow("Beneficiary Email Address").ToString().Split(";").Length > 1 _
                        Or drow("Beneficiary Email Address").ToString().Split(",").Length > 1 Then
                        ' Splits on both separators and stops at the first bad address, so one row
                        ' gets at most one format error from this loop. "@@" or ".." after the
                        ' first character also count as bad.
                        Dim arrTmpEmail = drow("Beneficiary Email Address").ToString().Split(New Char() {";"c, ","c})

                        For j As Integer = 0 To arrTmpEmail.Length - 1
                            If regexEmail.IsMatch(arrTmpEmail(j).Trim()) = False OrElse arrTmpEmail(j).IndexOf("@@") > 0 Then
                                AddValidationError("Beneficiary Email Address", _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Beneficiary Email Address"), i + 1, True)
                                Exit For
                            End If
                            If regexEmail.IsMatch(arrTmpEmail(j).Trim()) = False OrElse arrTmpEmail(j).IndexOf("..") > 0 Then
                                AddValidationError("Beneficiary Email Address", _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Beneficiary Email Address"), i + 1, True)
                                Exit For
                            End If
                        Next

                    Else
                        ' A single address must match the pattern and contain no "@@" or ".." past
                        ' its first character.
                        If Not regexEmail.IsMatch(drow("Beneficiary Email Address").ToString().Trim()) OrElse _
                         drow("Beneficiary Email Address").ToString().IndexOf("@@") > 0 OrElse drow("Beneficiary Email Address").ToString().IndexOf("..") > 0 Then
                            AddValidationError("Beneficiary Email Address", _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Beneficiary Email Address"), i + 1, True)
                        End If
                    End If
                End If

                'Customer Reference : max 35 chars
                If drow("Customer Reference").ToString().Trim() <> "" Then
                    ' The same leading-character replacement as for Beneficiary Name and
                    ' Beneficiary Address.
                    If drow("Customer Reference").ToString().StartsWith(":") OrElse _
                          drow("Customer Reference").ToString().StartsWith("-") OrElse _
                           drow("Customer Reference").ToString().StartsWith("/") Then
                        drow("Customer Reference") = " " + drow("Customer Reference").ToString().Substring(1)
                    End If
                End If

                ' Commission Charge To : OUR
                If drow("Commission Charge To").ToString() <> String.Empty Then
                    ' Case-insensitive list check of the charge bearer; a blank value is skipped
                    ' here and reported by ValidateMandatoryFields.
                    Dim testValue As Boolean = False
                    If Not (IsNothingOrEmptyString(TblBankFields("Commission Charge To").DefaultValue)) Then

                        If TblBankFields("Commission Charge To").DefaultValue.Length > 0 Then
                            Dim arrCurr = TblBankFields("Commission Charge To").DefaultValue.Split(",")
                            For x = 0 To arrCurr.Length - 1

                                Dim curr As String = arrCurr(x)
                                If drow("Commission Charge To").ToString().Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                    testValue = True
                                    Exit For
                                End If
                            Next

                            If testValue = False Then
                                Dim fieldError As New FileFormatError()
                                fieldError.ColumnName = "Commission Charge To"
                                fieldError.ColumnOrdinalNo = _PreviewTable.Columns("Commission Charge To").Ordinal + 1
                                fieldError.Description = String.Format("{0}: {1} Field: '{2}' is not a valid '{2}'.", "Record", i + 1, "Commission Charge To")
                                fieldError.RecordNo = i + 1
                                _ValidationErrors.Add(fieldError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If


                'Branch Code: CCCC
                'Branch Code is optional
                If regexNum.IsMatch(drow("Branch Code").ToString()) Then
                    ' Branch Code must be all digits and, when a list is configured, one of its
                    ' entries, ignoring case.
                    AddValidationError("Branch Code", _PreviewTable.Columns("Branch Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Branch Code"), i + 1, True)
                End If
                
                If drow("Branch Code").ToString() <> String.Empty Then
                    Dim testValue As Boolean = False
                    If Not (IsNothingOrEmptyString(TblBankFields("Branch Code").DefaultValue)) Then

                        If TblBankFields("Branch Code").DefaultValue.Length > 0 Then
                            Dim arrCurr = TblBankFields("Branch Code").DefaultValue.Split(",")
                            For x = 0 To arrCurr.Length - 1

                                Dim curr As String = arrCurr(x)
                                If drow("Branch Code").ToString().Equals(curr, StringComparison.InvariantCultureIgnoreCase) Then
                                    testValue = True
                                    Exit For
                                End If
                            Next

                            If testValue = False Then
                                Dim fieldError As New FileFormatError()
                                fieldError.ColumnName = "Branch Code"
                                fieldError.ColumnOrdinalNo = _PreviewTable.Columns("Branch Code").Ordinal + 1
                                fieldError.Description = String.Format("{0}: {1} Field: '{2}' is not a valid '{2}'.", "Record", i + 1, "Branch Code")
                                fieldError.RecordNo = i + 1
                                _ValidationErrors.Add(fieldError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If
                '*** CCDC NonPrintable Valid Char
                Dim regexNonPrintable As New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
                ' Replacement of nonprintable char for free format fields
                For Each key As String In TblBankFields.Keys

                    Dim keyName As String = key.ToUpper()
                    Select Case keyName
                        Case "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY NAME", "BENEFICIARY ADDRESS", _
                             "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY"
                            drow(key) = regexNonPrintable.Replace(drow(key).ToString(), " ")
                    End Select

                Next

                ' For rows after the first, columns flagged as Header in TblBankFields are
                ' skipped, so a header problem is reported only once.
                For Each key As String In TblBankFields.Keys

                    'Header fields are only processed for the first record
                    If i > 0 AndAlso TblBankFields(key).Header Then
                        Continue For

                    End If
                    Dim keyName As String = key.ToUpper()
                    Select Case keyName

                        'Beneficiary name and first line of address which have the common non printable charector we will allowed
                        Case "BENEFICIARY NAME", "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY ADDRESS", _
                                "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY", "CONSOLIDATE FIELD", "HOLIDAYS URL", "IFSC CODE URL"
                            ' In these columns, remaining non-printable characters are replaced
                            ' through ReplacePrintableChar. Every other column with such a
                            ' character gets an error and sets _ErrorAtMandatoryField.
                            If ContainsNonPrintableChar(drow(key).ToString().Trim()) Then
                                drow(key) = ReplacePrintableChar(drow(key).ToString())
                            End If

                        Case Else
                            If ContainsNonPrintableChar(drow(key).ToString().Trim()) Then
                                Dim fieldError As New FileFormatError()
                                fieldError.ColumnName = key
                                fieldError.ColumnOrdinalNo = _PreviewTable.Columns(key).Ordinal + 1
                                ' Header columns report record 0; detail columns report the
                                ' 1-based row.
                                If TblBankFields(key).Header Then
                                    fieldError.Description = String.Format("Header: {0} Field: '{1}' contains non-single byte characters.", "", key)
                                    fieldError.RecordNo = 0
                                Else
                                    fieldError.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", i + 1, key)
                                    fieldError.RecordNo = i + 1
                                End If

                                _ValidationErrors.Add(fieldError)
                                _ErrorAtMandatoryField = True
                            End If
                    End Select

                Next
                i = i + 1
            Next
        Catch ex As Exception
            ' Any exception, including a missing column name, becomes a plain Exception prefixed
            ' with "Error on validating Records".
            Throw New Exception("Error on validating Records: " + ex.Message.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' This method is used to Generated Consolidated data
    ''' </summary>
    ''' <param name="GroupByFields">List of Group by fields</param>
    ''' <param name="ReferenceFields">List of Reference fields</param>
    ''' <param name="AppendText">No longer used</param>
    ''' <remarks></remarks>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As Generic.List(Of String), ByVal ReferenceFields As Generic.List(Of String), ByVal AppendText As Generic.List(Of String))

        ' Local variable declaration
        Dim groupByFieldArray() As String
        Dim referenceFieldArray(,) As String
        Dim filterExpression As String
        Dim filterList As Generic.List(Of String)
        Dim txtDetails As Decimal
        Dim refDetails() As String
        Dim totalamount As Decimal
        Dim count As Integer

        ' Ensure set of group by field exists
        If GroupByFields.Count = 0 Then
            ' An empty group-by list returns at once, leaving IsConsolidated and the table
            ' untouched.
            Return
        End If
        ' if no record has a consolidation value then the data is not consolidated
        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' Contains is case-sensitive. When "Consolidate Field" is the only group-by field and
        ' every row has it blank or whitespace, IsConsolidated becomes False and nothing is
        ' merged.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim CnsltValue As Boolean = False
            For Each drow As DataRow In _PreviewTable.Rows
                If drow("Consolidate Field").ToString.Trim <> String.Empty Then
                    CnsltValue = True
                    Exit For
                End If
            Next

            If CnsltValue = False Then
                IsConsolidated = False
                Exit Sub
            End If

        End If

        ' Convert list of group by fields to array
        ReDim groupByFieldArray(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))
        ' The reference array always has at least one row; with no reference fields that row stays
        ' "" and every later reference loop skips it. Column 0 holds the append text and column 1
        ' the field name.
        ReDim referenceFieldArray(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1)

        referenceFieldArray(0, 0) = ""
        referenceFieldArray(0, 1) = ""
        For i As Integer = 0 To GroupByFields.Count - 1
            groupByFieldArray(i) = GroupByFields.Item(i)
        Next

        For j As Integer = 0 To ReferenceFields.Count - 1

            ' Append texts pair with reference fields by position; a reference field without one
            ' gets "".
            If j < AppendText.Count Then
                referenceFieldArray(j, 0) = AppendText.Item(j)
            Else
                referenceFieldArray(j, 0) = ""
            End If

            referenceFieldArray(j, 1) = ReferenceFields.Item(j)
        Next

        filterExpression = String.Empty
        filterList = New Generic.List(Of String)

        txtDetails = Nothing
        ' One slot per reference field, indexed like referenceFieldArray, so at most 17 reference
        ' fields fit.
        refDetails = New String(16) {}
        count = 0


        ' Every amount must parse as Decimal before anything changes. The first bad row aborts
        ' with a MagicException naming its 1-based position.
        For Each dtrow As DataRow In _PreviewTable.Rows

            count = count + 1
            If dtrow("Transaction Amount") Is Nothing Then

                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", count, "Transaction Amount"))
            Else
                Dim amounttmp As String = dtrow("Transaction Amount").ToString()
                Dim tmpAmt As Decimal = Nothing

                If Decimal.TryParse(amounttmp, tmpAmt) = False Then


                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", count, "Transaction Amount"))
                End If
            End If

        Next

        Try


            ' Create intermediate table 
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable()
            ' Add distinct columns from all the file formats to the base/intermediate table
            For Each dtColumn As DataColumn In _PreviewTable.Columns
                ' Every column of the merged table is String, whatever its type in the preview
                ' table.
                _consolidatedData.Columns.Add(dtColumn.ColumnName, GetType(String))
            Next

            ' check the group by files exist in file format....
            For groupFld As Integer = 0 To groupByFieldArray.GetUpperBound(0)
                If groupByFieldArray(groupFld).Trim().Length <> 0 Then
                    For Each key As String In TblBankFields.Keys
                        If key.ToUpper() = groupByFieldArray(groupFld).ToUpper() Then
                            groupByFieldArray(groupFld) = key
                        End If
                    Next
                End If
            Next

            ' Builds one filter per distinct combination of group-by values, kept in order of
            ' first appearance. For example, grouping by Customer Reference with row values R1,
            ' R2, R1 yields two filters, R1 then R2. Column names and values are escaped through
            ' HelperModule before being embedded.
            For Each orgrow As DataRow In _PreviewTable.Rows

                ' Frame the Filter part required to get consolidate data based on list of group by fields.
                filterExpression = "1=1"
                For Each groupby As String In groupByFieldArray
                    If Not (IsNothingOrEmptyString(groupby)) Then
                        filterExpression = String.Format("{0} AND {1} = '{2}'", filterExpression, HelperModule.EscapeSpecialCharsForColumnName(groupby), HelperModule.EscapeSingleQuote(orgrow(groupby).ToString()))

                    End If
                Next
                ' Strips the "1=1" seed, so "1=1 AND X = 'a'" becomes "X = 'a'". If every group-by
                ' name is blank, the filter ends empty and is not added.
                filterExpression = filterExpression.Replace("1=1 AND ", "")
                filterExpression = filterExpression.Replace("1=1", "")
                ' Add the expression to the variable only if it did not exist before(duplicate entries)
                If filterExpression <> "" AndAlso filterList.IndexOf(filterExpression) = -1 Then
                    filterList.Add(filterExpression)
                End If

            Next

            ' check the Reference files exist in file format....
            For refFld As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                If referenceFieldArray(refFld, 1).Trim().Length <> 0 Then

                    For Each key As String In TblBankFields.Keys
                        If key.ToUpper() = referenceFieldArray(refFld, 1).ToUpper() Then
                            referenceFieldArray(refFld, 1) = key
                        End If
                    Next
                End If
            Next


            totalamount = Nothing
            ' Process each record using the filter expression in list
            For Each filterExp As String In filterList

                ' Each group is selected by setting RowFilter on the shared view; the view then
                ' lists only that group's rows.
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = filterExp
                If _consolidatedDataView.Count > 0 Then

                    For ref As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                        If referenceFieldArray(ref, 1).Trim().Length <> 0 Then
                            ' Seeds each reference accumulator with its append text for this
                            ' group, discarding the previous group's values.
                            refDetails(ref) = referenceFieldArray(ref, 0).ToString() 'append text
                        End If
                    Next

                    ' Loop thru and get each consolidated detail for the given filterexpression then concat it to create bankmaster amount and reference fields

                    txtDetails = Nothing
                    ' The first matching row supplies every non-amount value of the merged row,
                    ' including the header columns.
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    ' get the total amount of specific consolidated data & insert into new temp variable
                    For Each drv As DataRowView In _consolidatedDataView
                        'CCDC Expects Payment field should be negative in Bookingform and Customerform as well
                        If _isNegativePaymentOption Then
                            ' With the negative payment option, every amount in the group is
                            ' negated in its preview row before summing: 100 and 50 become -100
                            ' and -50, for a total of -150.
                            drv(_amountFieldName) = Convert.ToDecimal(drv(_amountFieldName).ToString()) * (-1)
                        End If
                        txtDetails = txtDetails + Convert.ToDecimal(drv(_amountFieldName).ToString())
                        For ref As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                            If referenceFieldArray(ref, 1).Trim().Length <> 0 Then
                                ' Values are appended with a trailing comma that is removed below:
                                ' R1 and R2 end as "R1,R2", or as "INV:R1,R2" with append text
                                ' "INV:".
                                refDetails(ref) = refDetails(ref) & drv(referenceFieldArray(ref, 1).ToString()) & ","
                            End If
                        Next
                    Next
                    'intialise for every consolidated field
                    Dim tmpRow As DataRow = _consolidatedData.NewRow()

                    ' Also writes the group total into that first preview row.
                    firstRow(_amountFieldName) = txtDetails.ToString()
                    ' Only columns present in TblBankFields are copied; other columns of the
                    ' merged row stay DBNull.
                    For Each key As String In TblBankFields.Keys

                        tmpRow(key) = firstRow(key)
                        tmpRow(_amountFieldName) = txtDetails.ToString()
                    Next


                    ' create new row to final table with AMOUNT based on consoliation & common header,tail details(record count + total amount) & append it with reference fields based on consolidation

                    For ref As Integer = 0 To referenceFieldArray.GetUpperBound(0)

                        If referenceFieldArray(ref, 1).Trim().Length <> 0 Then

                            tmpRow(referenceFieldArray(ref, 1)) = refDetails(ref).Substring(0, refDetails(ref).Length - 1)

                        End If
                    Next
                    ' totalamount adds up the group totals for the header.
                    _consolidatedData.Rows.Add(tmpRow)
                    ' if we want to total Amount
                    totalamount = totalamount + txtDetails
                End If
            Next

            _totalRecordCount = _PreviewTable.Rows.Count
            If (_consolidatedData.Rows.Count > 0) Then
                ' Written on the first merged row, which carries the header values: 3 groups give
                ' "00003". The total stays an unformatted decimal string until GenerateHeader
                ' formats it.
                _consolidatedData.Rows(0)("No. of Record") = _consolidatedData.Rows.Count.ToString().PadLeft(5, "0")
                _consolidatedData.Rows(0)("Total Amount") = totalamount.ToString()
                _consolidatedRecordCount = _consolidatedData.Rows.Count

                'change the preview table with cosolidate data by copy for final output
                _PreviewTable.Rows.Clear()
                ' The preview table becomes a copy of the merged rows, all String-typed, and every
                ' later step works on it.
                _PreviewTable = _consolidatedData.Copy()
            Else
                _consolidatedRecordCount = 0
            End If
            ' After the data is replaced, old errors are dropped, and formatting, header, trailer
            ' and all validations rerun in this order on the merged rows.
            ValidationErrors.Clear()
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()

            ValidateDataLength()
            ValidateMandatoryFields()

            'cross validatio
            Validate()
            ConversionValidation()
        Catch ex As MagicException

            ' Only the message survives the rethrow.
            Throw New MagicException(ex.Message.ToString())
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " + ex.Message.ToString())
        End Try

    End Sub
    ''' <summary>
    ''' This method is used to Process and Replace Free format Fields before generating output file
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ReplaceSWIFTCharacters()
        ' In five free-text columns, "&" becomes "AND" and "@" becomes "AT" with no spaces added,
        ' so "A&B" becomes "AANDB". Other columns are untouched.
        For Each Drow As DataRow In _PreviewTable.Rows
            For Each key As String In TblBankFields.Keys
                Select Case key.ToUpper()
                    Case "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", _
                         "BENEFICIARY NAME", "BENEFICIARY ADDRESS", _
                         "CUSTOMER REFERENCE"
                        Drow(key) = Drow(key).ToString.Replace("&", "AND")
                        Drow(key) = Drow(key).ToString.Replace("@", "AT")

                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' This method is used to generate the Group of Header Details
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateHeader()
        Dim headerError As FileFormatError
        _Header = String.Empty
        Dim passwordChar As String = ""
        Try
            ' Checks every Header-flagged column of row 0 against its DataLength. Unlike
            ' ValidateDataLength, any over-length header value sets _ErrorAtMandatoryField,
            ' auto-trimmable or not.
            For Each f As MapBankField In TblBankFields.Values
                If f.Header Then

                    If _PreviewTable.Rows(0)(f.BankField).ToString().Length > TblBankFields(f.BankField).DataLength.Value Then
                        headerError = New FileFormatError
                        With headerError
                            .ColumnName = f.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(f.BankField).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", f.BankField, TblBankFields(f.BankField).DataLength.Value)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(headerError)
                        _ErrorAtMandatoryField = True
                    End If

                End If
            Next

        Catch ex As Exception
            ' This catch covers only the length check; the total formatting and header assembly
            ' below run outside it.
            Throw New Exception("Error on generating Header record : " + ex.Message.ToString())

        End Try
        'header generation first format the Currency 

        Select Case _PreviewTable.Rows(0)("Currency-H").ToString().ToUpper()

            ' Total Amount is rounded again for the header currency, with a wider pattern than in
            ' GenerateOutputFormat. Consolidated totals arrive here as plain decimal strings.
            Case "BHD", "KWD", "OMR", "TND" ' amount with 3 decimal
                _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("################0.000")

            Case "TWD", "JPY", "KRW", "VND", "CLP" ' amount with 0 decimal i.e round off 
                _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 0).ToString("#################0")
            Case Else ' amount with 2 decimal
                _PreviewTable.Rows(0)("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")

        End Select


        ' Only the first row is used, because of the Exit For at the end of the loop body.
        For Each drow As DataRow In _PreviewTable.Rows
            For Each item As String In _headerfields
                ' The password is masked with one "*" per character, so "abc12" becomes "*****".
                ' GenerateFile puts the real value from row 0 back before writing.
                If item.Equals("Confidential Password", StringComparison.InvariantCultureIgnoreCase) And drow(item).ToString().Trim() <> "" Then
                    Dim tmp As String = drow(item).ToString()
                    For Each c As Char In tmp
                        passwordChar = passwordChar + "*"
                    Next
                    _Header += passwordChar
                    ' The separator is skipped while _Header is still empty, so empty leading
                    ' fields would collapse. File Type-H is "HEAD" after GenerateOutputFormat,
                    ' which keeps all 14 positions that GenerateFile indexes.
                    _Header &= IIf(_Header = String.Empty, "", "|")
                Else
                    _Header += drow(item).ToString()
                    _Header &= IIf(_Header = String.Empty, "", "|")
                End If
            Next
            ' Drops the trailing separator. The CRLF is appended afterwards, so the last field
            ' carries it when GenerateFile splits the string.
            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            End If
            Exit For
        Next
        _Header += vbCrLf

    End Sub
    ''' <summary>
    ''' This method is generating the output file
    ''' </summary>
    ''' <param name="_userName">Logged In UserName</param>
    ''' <param name="_sourceFile">Source FileName</param>
    ''' <param name="_outputFile">Output FileName</param>
    ''' <param name="_objMaster">Object of Master Template object</param>
    ''' <returns>
    ''' True if file generation is successful else False
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean

        Dim fileOutPut As Boolean
        Dim _output As String = String.Empty
        Dim Record As String = String.Empty
        Dim enclosureChar As String
        Dim arrHead(), arrTail() As String

        Dim k As Integer = 0, rowCnt As Integer = 0
        Dim numFiles As Integer = 0
        Dim amount As Double = 0
        Dim recCnt As Long = 0
        Dim masterFormat As MasterTemplate.MasterTemplateNonFixed
        Dim fileCnt As Integer = 0
        Dim filex As IO.FileInfo
        Dim tmpOutputFile As String = ""

        ' GetType with Is compares exact types, so a subclass of MasterTemplateNonFixed is
        ' rejected as well.
        If _objMaster.GetType() Is GetType(MasterTemplate.MasterTemplateNonFixed) Then
            masterFormat = CType(_objMaster, MasterTemplate.MasterTemplateNonFixed)
        Else

            Throw New MagicException("Invalid master Template")
        End If

        If IsNothingOrEmptyString(masterFormat.EnclosureCharacter) Then
            enclosureChar = ""
        Else
            enclosureChar = masterFormat.EnclosureCharacter.Trim()
        End If

        numFiles = 1
        If SplitFile Then
            If _PreviewTable.Rows.Count > 0 Then
                ' Math.Ceiling over a Double division: 5000 rows give 1 file and 5001 give 2.
                numFiles = CInt(Math.Ceiling(_PreviewTable.Rows.Count / 5000))
            End If
        End If
        '********
        If numFiles = 1 Then
            ' For a single file, the header is written once up front. Position 6 becomes the
            ' absolute total at two decimals whatever the currency, so "1234.567" becomes
            ' "1234.57". Position 10 gets the real password in place of the mask. The last element
            ' still ends with the CRLF, so the rebuilt header keeps its line break.
            arrHead = _Header.Split("|")
            arrHead(6) = Math.Round(Math.Abs(Convert.ToDecimal(arrHead(6).ToString())), 2).ToString("###########0.00")
            arrHead(10) = _PreviewTable.Rows(0)("Confidential Password").ToString()
            _Header = ""
            For c As Integer = 0 To arrHead.Length - 1
                _Header += arrHead(c)
                _Header &= IIf(_Header = String.Empty, "", "|")
            Next
            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            End If

            If Header <> String.Empty Then
                _output = _output & Header

            End If

        End If
        Try


            For Each Drow As DataRow In _PreviewTable.Rows

                Record = ""
                rowCnt = 0
                ' Fields follow TblBankFields key order. rowCnt counts every key, so only keys in
                ' the first 30 positions whose Detail is not "NO" are written.
                For Each key As String In TblBankFields.Keys

                    If TblBankFields(key).Detail.ToUpper() <> "NO" And rowCnt < 30 Then
                        If key.Equals("Transaction Amount", StringComparison.InvariantCultureIgnoreCase) Then
                            ' The amount is rewritten in the row as an absolute value at two
                            ' decimals, so "-150.5" becomes "150.50". Non-numeric text raises a
                            ' FormatException, reported for row k + 1.
                            Drow(key) = Math.Round(Math.Abs(Convert.ToDecimal(Drow(key))), 2).ToString("###########0.00")
                        End If
                        ' Empty values are written without the enclosure: with a double-quote
                        ' enclosure, the values A, empty, B give "A"||"B".
                        If Drow(key).ToString() = "" Then
                            Record = Record & IIf(Record = "", "", "|") & Drow(key).ToString()
                        Else
                            Record = Record & IIf(Record = "", "", "|") & _
                                     enclosureChar & Drow(key).ToString() & enclosureChar
                        End If
                    End If
                    rowCnt = rowCnt + 1
                Next

                ' Row k closes a chunk when k + 1 is a multiple of 5000, that is k = 4999, 9999
                ' and so on. That row, and the last row of the table, get no line break.
                If numFiles > 1 And k <> 0 And (k + 1) Mod 5000 = 0 Then

                    _output = _output & Record & ""

                Else
                    _output = _output & Record & IIf(k = _PreviewTable.Rows.Count - 1, "", vbCrLf)
                End If
                ' Val over the rewritten text, so the chunk total is a Double of absolute amounts.
                amount = amount + Val(Drow("Transaction Amount").ToString())
                recCnt = recCnt + 1

                If numFiles > 1 And k <> 0 And (k + 1) Mod 5000 = 0 Then

                    ' Each chunk's header is rebuilt from the current _Header, with the chunk's
                    ' record count padded to five digits, its total at two decimals and the real
                    ' password, and is then put in front of the chunk.
                    arrTail = _Header.Split("|")
                    arrTail(4) = recCnt.ToString("0000#")
                    arrTail(6) = amount.ToString("###########0.00")
                    arrTail(10) = _PreviewTable.Rows(0)("Confidential Password").ToString()
                    _Header = ""
                    For c As Integer = 0 To arrTail.Length - 1
                        _Header += arrTail(c)
                        _Header &= IIf(_Header = String.Empty, "", "|")
                    Next
                    If _Header.EndsWith("|") Then
                        _Header = _Header.Substring(0, _Header.Length - 1)
                    End If

                    If Header <> String.Empty Then
                        _output = Header & _output
                    End If


                    ' Chunk files are numbered from 1: "out.txt" becomes "out_1.TXT". With
                    ' encryption, the plain text is first saved as "out_tmp.TXT".
                    OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & (fileCnt + 1) & ".TXT"
                    If masterFormat.EncryptCustomerOutputFile Then
                        tmpOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.TXT"
                    Else
                        tmpOutputFile = OutputFileName
                    End If

                    ' fileCnt advances only when the save succeeds, which the remainder check
                    ' after the loop relies on.
                    If SaveTextToFile(_output, tmpOutputFile) Then
                        If masterFormat.EncryptCustomerOutputFile Then
                            Try
                                ' The recipient key is chosen from row 0's Confidential Flag. Any
                                ' other flag value encrypts nothing, and Finally deletes the
                                ' temporary file either way, including when encryption throws.
                                If _PreviewTable.Rows(0)("Confidential Flag").ToString() = "0" Then
                                    EncryptNormalOutput(GnuPG147, tmpOutputFile, OutputFileName)
                                ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString() = "1" Then
                                    EncryptConfOutput(GnuPG147, tmpOutputFile, OutputFileName)
                                End If
                            Finally
                                filex = New IO.FileInfo(tmpOutputFile)
                                If filex.Exists Then
                                    filex.Delete()
                                End If
                            End Try
                        End If
                        fileCnt = fileCnt + 1
                    End If
                    ' Counters and buffer are reset, so the next chunk's header totals only its
                    ' own rows.
                    recCnt = 0
                    amount = 0
                    _output = ""
                End If
                k = k + 1
            Next

            ' Writes the rows after the last full chunk: 12001 rows give chunks at 5000 and 10000,
            ' and a third file of 2001 rows here. With exactly 10000 rows, fileCnt already equals
            ' numFiles and nothing remains.
            If numFiles > 1 And fileCnt < numFiles Then
                arrTail = _Header.Split("|")
                arrTail(4) = recCnt.ToString("0000#")
                arrTail(6) = amount.ToString("###########0.00")
                arrTail(10) = _PreviewTable.Rows(0)("Confidential Password").ToString()
                _Header = ""
                For c As Integer = 0 To arrTail.Length - 1
                    _Header += arrTail(c)
                    _Header &= IIf(_Header = String.Empty, "", "|")
                Next
                If _Header.EndsWith("|") Then
                    _Header = _Header.Substring(0, _Header.Length - 1)
                End If

                If Header <> String.Empty Then
                    _output = Header & _output
                End If

                OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & (fileCnt + 1) & ".TXT"
                If masterFormat.EncryptCustomerOutputFile Then
                    tmpOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.TXT"
                Else
                    tmpOutputFile = OutputFileName
                End If
                fileCnt = fileCnt + 1
            Else
                ' For a single file, the target is whatever OutputFileName already holds.
                If masterFormat.EncryptCustomerOutputFile Then
                    tmpOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.TXT"
                Else
                    tmpOutputFile = OutputFileName
                End If
            End If

            ' A single file is saved even when empty; in split mode, an empty remainder writes
            ' nothing.
            If (numFiles = 1 OrElse _output <> "") AndAlso SaveTextToFile(_output, tmpOutputFile) Then
                If masterFormat.EncryptCustomerOutputFile Then
                    Try
                        If _PreviewTable.Rows(0)("Confidential Flag").ToString() = "0" Then
                            EncryptNormalOutput(GnuPG147, tmpOutputFile, OutputFileName)
                        ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString() = "1" Then
                            EncryptConfOutput(GnuPG147, tmpOutputFile, OutputFileName)
                        End If
                    Finally
                        filex = New IO.FileInfo(tmpOutputFile)
                        If filex.Exists Then
                            filex.Delete()
                        End If
                    End Try

                End If
            End If
            ' Set only after every write, so the function either returns True or throws; it never
            ' returns False.
            fileOutPut = True

        Catch ex As FormatException
            ' k is the row in progress, shown 1-based.
            Throw New MagicException(String.Format("Record: {0} Field: 'Transaction Amount' has invalid value", k + 1))

        Catch ex As Exception
            Throw New Exception("Error on file generation: " + ex.Message.ToString())
        End Try

        Return fileOutPut

    End Function
    ''' <summary>
    ''' Runs the GnuPG executable to encrypt the input to the confidential recipient key as
    ''' ASCII-armored output, skipping the trust check. It blocks without a timeout until the
    ''' process exits, and the quoted paths allow spaces.
    ''' </summary>
    Private Sub EncryptConfOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        ' The GnuPG home directory is the folder of the path passed in. The process itself is
        ' started from GnuPG147.
        Dim gpgPath As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim _parametersnormal As String = " --output """ & argOutputFile & """ -er OmakaseIndiaConfidentialNew --always-trust --armor """ & argInputFile & """"
        Dim parameters As String = "--homedir """ & gpgPath & """" & _parametersnormal
        Dim p As Process = Process.Start(GnuPG147, parameters)
        p.WaitForExit()

        ' A non-zero GnuPG exit code throws; the caller deletes the temporary plain file all
        ' the same.
        If p.ExitCode <> 0 Then
            p.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        p.Close()
        p.Dispose()
    End Sub
    ''' <summary>
    ''' Same as EncryptConfOutput but for the normal recipient key; GenerateFile uses it when
    ''' Confidential Flag is "0".
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        Dim gpgPath As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim _parametersnormal As String = " --output """ & argOutputFile & """ -er OmakaseIndiaNew --always-trust --armor """ & argInputFile & """"
        Dim parameters As String = "--homedir """ & gpgPath & """" & _parametersnormal
        Dim p As Process = Process.Start(GnuPG147, parameters)
        p.WaitForExit()

        ' A non-zero exit code disposes the process and throws; on success the process is closed
        ' and disposed.
        If p.ExitCode <> 0 Then
            p.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        p.Close()
        p.Dispose()
    End Sub
    ''' <summary>
    ''' This method is used to validate mandatory fields
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ValidateMandatoryFields()
        Dim count As Integer = 0
        Try
            ' Header requirements are checked on row 0 only and filed under record 0. An empty
            ' table throws here and is rewrapped as a MagicException.
            Dim headerfieldsRequired() As String = New String() {"Customer ID", "Settlement A/C No.", _
                                                                "Value Date", "Currency-H", "Confidential Flag"}

            For Each field As String In headerfieldsRequired

                If IsNothingOrEmptyString(_PreviewTable.Rows(0)(field).ToString()) Then
                    AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Header", "", field), 0, True)
                End If

            Next
            For Each Drow As DataRow In _PreviewTable.Rows
                ' Each row needs these ten detail columns; errors carry the 1-based row number.
                Dim detailfieldsRequired() As String = New String() {"Entry Number", "Transaction Type", _
                                                               "IFSC Code", "Currency-D", "Transaction Amount", _
                                                               "Beneficiary A/C No.", "Beneficiary Name", _
                                                               "Beneficiary Address", "Commission Charge To", _
                                                               "Branch Code"}
                For Each field As String In detailfieldsRequired

                    If IsNothingOrEmptyString(Drow(field).ToString()) Then
                        AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", count + 1, field), count + 1, True)
                    End If

                Next
                count = count + 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " + ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' This method is used to Validate the records amount field to check whether it can be converted to Decimal
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ConversionValidation()

        Dim tempamount As Decimal = Nothing
        Dim count As Integer = 0

        For Each drow As DataRow In _PreviewTable.Rows

            ' Values that do not parse are skipped silently here; Validate reports them.
            If Decimal.TryParse(drow(_amountFieldName), tempamount) Then
                If IsConsolidated = True Then
                    ' Consolidated rows with a zero or negative total get E09050082.
                    ' Unconsolidated rows only set the flag, since Validate files its own error
                    ' for non-positive unconsolidated amounts.
                    If tempamount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", count + 1, _amountFieldName), count + 1, True)
                    End If
                Else
                    If tempamount <= 0 Then

                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' An amount longer than its DataLength sets the flag without adding a message.
                If drow(_amountFieldName).ToString().Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            count = count + 1

        Next

    End Sub


End Class
