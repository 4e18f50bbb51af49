' Converts a table of payment rows into fixed-width MYGIRO text files, optionally encrypting each
' file with an external program. Each file has a header line, detail (D), addenda (A), email (E)
' and invoice (I) lines, and a trailer line. FormatOutput pads every column and loads the segment
' and bank lists that Validate needs. Validate builds ldtInvoiceGroup with per-group line counts,
' and GenerateFile and Apply_Transaction_Splitting walk that table group by group.
' GenerateConsolidatedData merges rows that share group-by values and reruns formatting and
' validation. Shared fields carry the split limit, written file names, per-file totals and
' expected line count across calls and instances.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Text.RegularExpressions
Imports System.IO
Imports ZALVALIX.MAGIC.CommonTemplate

Public Class MYGIROEmail
    Inherits BaseFileFormat
    ''' <summary>
    ''' Default Paymode that FormatOutput writes into any row whose Paymode is blank, before the
    ''' value is padded to the field length.
    ''' </summary>
    Dim PAY_MODE As String = "CR"
    ''' <summary>
    ''' Record type codes that FormatOutput writes into the Record Type (H), (D), (A), (E) and (I)
    ''' columns. Validate replaces Record_Type_D and Record_Type_A with the first comma-separated
    ''' token of the matching field's DefaultValue. A later FormatOutput call on the same instance
    ''' therefore writes that token instead of the initial value.
    ''' </summary>
    Private Record_Type_H As String = "01"
    Private Record_Type_D As String = "02"
    Private Record_Type_A As String = "03"
    Private Record_Type_E As String = "04"
    Private Record_Type_I As String = "05"

    ''' <summary>
    ''' Record type placed only in the trailer row's Record Type (T) column, padded on the right to
    ''' that field's DataLength.
    ''' </summary>
    Private Record_Type_T As String = "9999999"
    ''' <summary>
    ''' Segment code and description pairs loaded by ReadPaymentDescription. FormatOutput uses them
    ''' to fill a blank Recipient Reference.
    ''' </summary>
    Private paydescList As List(Of MYGIROEmail.PaymentDesc)
    ''' <summary>
    ''' Comma-separated segment codes from the same XML file. Validate accepts a non-blank Segment
    ''' Code only if it appears here, so an empty list rejects every code.
    ''' </summary>
    Private _seglist As String
    ''' <summary>
    ''' Comma-separated bank codes taken from ReadGIROBeneficiaryBank. Validate checks each
    ''' non-blank Beneficiary Bank against them.
    ''' </summary>
    Private _BeneficiaryBankList As String
    ''' <summary>
    ''' Newline-separated names of the files the last GenerateFile call wrote. Because the field is
    ''' Shared, every instance sees the result of the most recent run.
    ''' </summary>
    Private Shared _MYGIROOutputFile As String
    ''' <summary>
    ''' Newline-separated totals, one per written file, each formatted in whole units with two
    ''' decimals and a MYR suffix. GenerateFile starts it from empty on every call.
    ''' </summary>
    Private Shared _MYGIROTotalPaymentAmount As String
    ''' <summary>
    ''' Holds one row per consolidation group plus one row with a blank FILTER. Its columns are
    ''' FILTER, FILTER_STRING and the counters DETAIL_LINE_NO, DETAIL_CNT, ADDENDA_CNT, EMAIL_CNT
    ''' and INV_CNT. Validate builds it, Apply_Transaction_Splitting may rebuild it per sub-group,
    ''' and GenerateFile iterates it. A row count of one means no grouping is in effect.
    ''' </summary>
    Private ldtInvoiceGroup As DataTable

    ''' <summary>
    ''' Invariant culture used to parse the 14-character timestamp read from the output file name
    ''' when extra split files are named.
    ''' </summary>
    Private provider As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture


    ''' <summary>
    ''' Maximum number of lines per output file, header and trailer included. FormatOutput replaces
    ''' it with HelperModule.OutputFileSplittingRecordLimit whenever that setting is non-zero.
    ''' Validate and GenerateFile both read it, and being Shared, a change reaches every instance.
    ''' </summary>
    Private Shared _FileSplittingLimit As Integer = 2000
    ''' <summary>
    ''' Hold the first row's Value Date and AccNo, padded as FormatOutput pads them. Validate
    ''' compares every row against these to require a single date and account for the file. They are
    ''' current only after FormatOutput has run.
    ''' </summary>
    Private Shared _compareDate As String = ""
    Private Shared _compareAccNo As String = ""
    ''' <summary>
    ''' Reported to the base class through AmountFieldName as the field that carries the amount.
    ''' </summary>
    Private Shared _amountFieldName As String = "Invoice Amount"
    ''' <summary>
    ''' Field order of a detail line in GenerateFile. Each value is padded to its TblBankFields
    ''' DataLength and concatenated with no separator.
    ''' </summary>
    Private Shared _detailFields() As String = New String() {"Record Type (D)", "Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Payment Amount", "Beneficiary ID", "Other Payment Details", "Recipient Reference"}
    ''' <summary>
    ''' Field order of an addenda line. GenerateFile leaves out Business Number for segment N, and
    ''' leaves out Batch Date, EPF Member ID and Four Spaces for every other segment.
    ''' </summary>
    Private Shared _addendaFields() As String = New String() {"Record Type (A)", "New IC No", "Old IC No", "Business Number", "Batch Date", "EPF Member ID", "Four Spaces", "Police/Army ID/Passport"}
    ''' <summary>
    ''' Field order of the email line, which is written only when at least one of the two addresses
    ''' is present.
    ''' </summary>
    Private Shared _emailFields() As String = New String() {"Record Type (E)", "Customer Email ID", "Payee Email ID"}
    ''' <summary>
    ''' Field order of an invoice line. Invoice Amount is zero-filled on the left; every other field
    ''' is space-filled on the right.
    ''' </summary>
    Private Shared _invoiceFields() As String = New String() {"Record Type (I)", "Invoice Reference", "Invoice Description", "Invoice Date", "Invoice Amount", "Reference 1", "Reference 2"}
    ''' <summary>
    ''' Fields accepted as group-by fields for consolidation. The reference-field list that follows
    ''' holds the same ten names.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = New String() {"Record Type (D)", "Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Beneficiary ID", "Other Payment Details", "Recipient Reference", "Consolidate Field"}
    Private Shared _validreferenceFields() As String = New String() {"Record Type (D)", "Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Beneficiary ID", "Other Payment Details", "Recipient Reference", "Consolidate Field"}
    ''' <summary>
    ''' Fields exposed through the shared EditableFields property. The record-type columns and the
    ''' header-only fields such as AccNo and Value Date are not among them.
    ''' </summary>
    Private Shared _editableFields() As String = New String() {"Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Payment Amount", "Beneficiary ID", "Other Payment Details", "Recipient Reference", _
                                                                "New IC No", "Old IC No", "Batch Date", "EPF Member ID", "Business Number", "Police/Army ID/Passport", "Customer Email ID", "Payee Email ID", _
                                                                "Invoice Reference", "Invoice Description", "Invoice Date", "Invoice Amount", "Reference 1", "Reference 2"}
    ''' <summary>
    ''' Fields that TrimData cuts to their DataLength instead of leaving them to be reported as too
    ''' long. The set includes the header fields AccNo and Name.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = New String() {"AccNo", "Name", "Segment Code", "Beneficiary Bank", "Beneficiary Name", "Beneficiary Account Number", _
                                                                    "New IC No", "Old IC No", "EPF Member ID", "Business Number", "Police/Army ID/Passport", "Customer Email ID", "Payee Email ID", "Invoice Reference", "Invoice Description", "Reference 1", "Reference 2"}
    Private Shared _splitFile As Boolean = False


    ''' <summary>
    ''' Number of files the last GenerateFile call wrote, reported as one when none was written.
    ''' </summary>
    Private Shared _NumFiles As Integer = 1
    ''' <summary>
    ''' Expected line count of one unsplit output file. Validate computes it at the end as two
    ''' (header and trailer) plus every group's detail, addenda, email and invoice counts.
    ''' </summary>
    Private Shared _OutputFileLineCount As Integer = 0

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName As String
        Get
            Return "MYGIROEmail"
        End Get
    End Property

    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferenceFields
        End Get
    End Property

    Public Shared Function OutputFormatString() As String
        Return "MYGIROEmail"
    End Function

    Public Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes the limit for every instance, and FormatOutput overwrites it whenever
    ''' the HelperModule setting is non-zero.
    ''' </summary>
    Public Shared Property FileSplittingLimit() As Integer
        Get
            Return _FileSplittingLimit
        End Get
        Set(ByVal value As Integer)
            _FileSplittingLimit = value
        End Set
    End Property

    Public Shared ReadOnly Property MYGIROEmailOutputFile() As String
        Get
            Return _MYGIROOutputFile
        End Get
    End Property

    Public Shared ReadOnly Property MYGIROEmailNumFiles() As Integer
        Get
            Return _NumFiles
        End Get
    End Property

    Public Shared ReadOnly Property MYGIROTotalPaymentAmount() As String
        Get
            Return _MYGIROTotalPaymentAmount
        End Get
    End Property

    Public Shared ReadOnly Property OutputFileLineCount() As Integer
        Get
            Return _OutputFileLineCount
        End Get
    End Property

    ''' <summary>
    ''' Prepares raw preview values before formatting. It upper-cases TEXT fields, converts amounts
    ''' to hundredths when the data model says amounts are in dollars, and totals payment amounts
    ''' into row 0's GrandAmt. It also normalises account numbers for bank code 10000259. Failures
    ''' are rethrown as MagicException, or as a wrapped Exception, naming the one-based record.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()

        Dim totalGIROAmount As Decimal = 0
        Dim iSrcRowNum As Integer = 0
        Try


            iSrcRowNum = 0
            ''Make All data UPPERCASE
            For Each r As DataRow In _PreviewTable.Rows
                For Each f As String In TblBankFields.Keys
                    If TblBankFields(f).DataType.ToUpper = "TEXT" Then
                        r(f) = r(f).ToString.ToUpper
                    End If
                Next

                ' Only a Payment Amount that parses as Decimal is converted and totalled. Text
                ' that does not parse is left unchanged for Validate to report.
                If r("Payment Amount") IsNot Nothing And Decimal.TryParse(r("Payment Amount").ToString, 0) Then
                    Dim bHasDecimal As Boolean = False
                    ' Dollar amounts become whole hundredths. A value with more than two decimal
                    ' places is first rounded to two with Math.Round's default to-even rounding,
                    ' so 12.345 becomes 12.34 and then 1234. A value such as 12.5 simply becomes
                    ' 1250. The format has no decimal part, so the stored text is a plain integer.
                    If _DataModel.IsAmountInDollars Then
                        ' A value equal to zero, such as 0.00, is stored as 0 without going
                        ' through the conversion.
                        If r("Payment Amount") = 0 Then
                            r("Payment Amount") = 0
                        Else
                            If InStr(r("Payment Amount"), ".") > 0 Then
                                Dim s As Array = r("Payment Amount").ToString.Split(".")
                                ' The value is split on the dot, so s(1) holds the digits after
                                ' the decimal point; more than two of them turns on the rounding
                                ' step.
                                If IsArray(s) AndAlso s(1).ToString.Length > 2 Then
                                    bHasDecimal = True
                                End If
                            End If

                            If bHasDecimal Then
                                r("Payment Amount") = (Math.Round(Convert.ToDecimal(r("Payment Amount")), 2) * 100D).ToString("#########0")
                            Else
                                r("Payment Amount") = (Convert.ToDecimal(r("Payment Amount").ToString) * 100D).ToString("#########0")
                            End If
                        End If
                    End If

                    ' The running total uses the converted value. It is therefore in hundredths
                    ' when IsAmountInDollars is set, and in the source units otherwise.
                    totalGIROAmount += Convert.ToDecimal(r("Payment Amount").ToString)
                End If

                ' Invoice Amount gets the same hundredths conversion as Payment Amount but is not
                ' added to the total.
                If r("Invoice Amount") IsNot Nothing And Decimal.TryParse(r("Invoice Amount").ToString, 0) Then
                    Dim bHasDecimal As Boolean = False
                    If _DataModel.IsAmountInDollars Then
                        If r("Invoice Amount") = 0 Then
                            r("Invoice Amount") = 0
                        Else
                            If InStr(r("Invoice Amount"), ".") > 0 Then
                                Dim s As Array = r("Invoice Amount").ToString.Split(".")
                                If IsArray(s) AndAlso s(1).ToString.Length > 2 Then
                                    bHasDecimal = True
                                End If
                            End If

                            If bHasDecimal Then
                                r("Invoice Amount") = (Math.Round(Convert.ToDecimal(r("Invoice Amount")), 2) * 100D).ToString("#########0")
                            Else
                                r("Invoice Amount") = (Convert.ToDecimal(r("Invoice Amount").ToString) * 100D).ToString("#########0")
                            End If
                        End If
                    End If
                End If

                ' For bank code 10000259 the account number must be 17 characters. A longer value
                ' keeps only its last 17 characters (a 19-character value loses its first two) and
                ' is padded to the field length. A shorter value stops generation with an error
                ' naming the record, and a value of exactly 17 is left alone.
                If r("Beneficiary Bank").ToString.Trim() = "10000259" And r("Beneficiary Account Number").ToString.Trim.Length > 17 Then
                    Dim sBeneficiaryAccountNumber As String = r("Beneficiary Account Number").ToString.Trim
                    r("Beneficiary Account Number") = sBeneficiaryAccountNumber.Substring(sBeneficiaryAccountNumber.Length - 17).PadRight(TblBankFields("Beneficiary Account Number").DataLength, " ")

                ElseIf r("Beneficiary Bank").ToString.Trim() = "10000259" And r("Beneficiary Account Number").ToString.Trim.Length < 17 Then
                    Throw New MagicException(String.Format("Beneficiary Account number must be 17 characters [Record {0}]", iSrcRowNum + 1))
                End If
                ' Counts processed rows so that each catch block can name the one-based record
                ' that failed.
                iSrcRowNum += 1
            Next

            ' The grand total goes into the first row, which carries the header fields. An empty
            ' table ends in the general error, because row 0 does not exist.
            _PreviewTable.Rows(0).Item("GrandAmt") = totalGIROAmount.ToString("#########0")
        Catch axe As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", iSrcRowNum + 1, "Amount"))
        Catch fe As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", iSrcRowNum + 1, "Amount"))
        Catch mex As MagicException
            ' The exception is rebuilt from its message, so a MagicException raised above, such as
            ' the account length error, passes through instead of being wrapped by the general
            ' catch.
            Throw New MagicException(mex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(("Error on generating records : " + ex.Message.ToString))
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same preparation as GenerateOutputFormat, except that dollar amounts are not
    ''' multiplied by 100. Each value is rounded to two places and then formatted with no decimals,
    ''' so it ends as a whole number. This method neither writes GrandAmt nor applies the account
    ''' number rule for bank code 10000259.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim totalGIROAmount As Decimal = 0
        Dim iSrcRowNum As Integer = 0
        Try
            iSrcRowNum = 0
            ''Make All data UPPERCASE
            For Each r As DataRow In _PreviewTable.Rows
                For Each f As String In TblBankFields.Keys
                    If TblBankFields(f).DataType.ToUpper = "TEXT" Then
                        r(f) = r(f).ToString.ToUpper
                    End If
                Next

                If r("Payment Amount") IsNot Nothing And Decimal.TryParse(r("Payment Amount").ToString, 0) Then
                    Dim bHasDecimal As Boolean = False
                    If _DataModel.IsAmountInDollars Then
                        If r("Payment Amount") = 0 Then
                            r("Payment Amount") = 0
                        Else
                            If InStr(r("Payment Amount"), ".") > 0 Then
                                Dim s As Array = r("Payment Amount").ToString.Split(".")
                                If IsArray(s) AndAlso s(1).ToString.Length > 2 Then
                                    bHasDecimal = True
                                End If
                            End If

                            If bHasDecimal Then
                                ' The format string has no decimal places, so the fraction is
                                ' dropped on output. For example, 12.345 rounds to 12.34 and then
                                ' prints as 12.
                                r("Payment Amount") = Math.Round(Convert.ToDecimal(r("Payment Amount")), 2).ToString("#########0")
                            Else
                                r("Payment Amount") = Convert.ToDecimal(r("Payment Amount").ToString).ToString("#########0")
                            End If
                        End If
                    End If

                    totalGIROAmount += Convert.ToDecimal(r("Payment Amount").ToString)
                End If

                If r("Invoice Amount") IsNot Nothing And Decimal.TryParse(r("Invoice Amount").ToString, 0) Then
                    Dim bHasDecimal As Boolean = False
                    If _DataModel.IsAmountInDollars Then
                        If r("Invoice Amount") = 0 Then
                            r("Invoice Amount") = 0
                        Else
                            If InStr(r("Invoice Amount"), ".") > 0 Then
                                Dim s As Array = r("Invoice Amount").ToString.Split(".")
                                If IsArray(s) AndAlso s(1).ToString.Length > 2 Then
                                    bHasDecimal = True
                                End If
                            End If

                            If bHasDecimal Then
                                r("Invoice Amount") = Math.Round(Convert.ToDecimal(r("Invoice Amount")), 2).ToString("#########0")
                            Else
                                r("Invoice Amount") = Convert.ToDecimal(r("Invoice Amount").ToString).ToString("#########0")
                            End If
                        End If
                    End If
                End If
                iSrcRowNum += 1

            Next

        Catch axe As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", iSrcRowNum + 1, "Amount"))

        Catch fe As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", iSrcRowNum + 1, "Amount"))
        Catch mex As MagicException
            Throw New MagicException(mex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(("Error on generating records : " + ex.Message.ToString))
        End Try
    End Sub

    ''' <summary>
    ''' Pads every output column to its fixed width, fills default values and clears fields that
    ''' must not be written. Row 0 carries the header and trailer values. The method also refreshes
    ''' the AccNo and Value Date comparison values and reloads the segment and bank lists that
    ''' Validate depends on, so it has to run before Validate.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        'Prepare Header value 
        Dim GrandNetAmt As Decimal = 0
        Dim subNetAmount As Decimal
        _PreviewTable.Rows(0).Item("Record Type (H)") = Record_Type_H

        ' After consolidation the grand total is already in GrandAmt, written there by
        ' GenerateConsolidatedData. Otherwise every parseable Payment Amount is summed and blank
        ' values are skipped.
        If IsConsolidated Then

            GrandNetAmt += _PreviewTable.Rows(0).Item("GrandAmt").ToString

        Else

            For Each dr As DataRow In _PreviewTable.Rows
                Dim eachNumOut As Decimal
                If dr("Payment Amount") <> "" Then
                    Dim sNumCheck As String = dr("Payment Amount").ToString
                    If Decimal.TryParse(sNumCheck, eachNumOut) Then
                        ' The amount text is added to a Decimal by implicit conversion. The
                        ' TryParse check just above keeps unparseable text out of the sum.
                        GrandNetAmt += dr("Payment Amount").ToString
                    End If
                Else
                    Continue For
                End If
            Next
        End If


        ' Header numbers are zero-filled on the left and the Name text is space-filled on the
        ' right, so each lands at its fixed width inside the header line.
        _PreviewTable.Rows(0).Item("Record Type (H)") = _PreviewTable.Rows(0).Item("Record Type (H)").ToString.Trim.PadLeft(TblBankFields("Record Type (H)").DataLength, "0")

        If _PreviewTable.Rows(0).Item("AccNo").ToString.Trim.Length > 0 Then
            _PreviewTable.Rows(0).Item("AccNo") = _PreviewTable.Rows(0).Item("AccNo").ToString.Trim.PadLeft(TblBankFields("AccNo").DataLength, "0")
        End If

        _PreviewTable.Rows(0).Item("Name") = _PreviewTable.Rows(0).Item("Name").ToString.Trim.PadRight(TblBankFields("Name").DataLength, " ")
        ' GrandNo is the row count at this point, so after consolidation it counts consolidated
        ' rows. For example, 3 rows with a DataLength of 6 gives 000003.
        _PreviewTable.Rows(0).Item("GrandNo") = _PreviewTable.Rows.Count.ToString.Trim.PadLeft(TblBankFields("GrandNo").DataLength, "0")
        ' A negative total keeps its sign in the first position. For example, -500 with a
        ' DataLength of 13 becomes a minus followed by 12 zero-filled digits: -000000000500.
        If GrandNetAmt >= 0 Then
            _PreviewTable.Rows(0).Item("GrandAmt") = GrandNetAmt.ToString.Trim.PadLeft(TblBankFields("GrandAmt").DataLength, "0")
        Else
            GrandNetAmt = GrandNetAmt * -1
            _PreviewTable.Rows(0).Item("GrandAmt") = GrandNetAmt.ToString.Trim.PadLeft(TblBankFields("GrandAmt").DataLength - 1, "0")
            _PreviewTable.Rows(0).Item("GrandAmt") = "-" & _PreviewTable.Rows(0).Item("GrandAmt")
        End If

        ' The comparison values are taken after padding, so Validate can compare each row's Value
        ' Date and its padded AccNo directly.
        _compareDate = _PreviewTable.Rows(0).Item("Value Date").ToString.Trim.PadLeft(TblBankFields("Value Date").DataLength, " ")
        _compareAccNo = _PreviewTable.Rows(0).Item("AccNo").ToString.Trim.PadLeft(TblBankFields("AccNo").DataLength, "0")

        ' Loads _seglist, paydescList and _BeneficiaryBankList. A missing or unreadable file stops
        ' formatting with an error.
        Call ReadPaymentDescription()
        Call ReadBeneficiaryBank()

        For Each dr As DataRow In _PreviewTable.Rows
            dr("Record Type (D)") = Record_Type_D.Trim.PadRight(TblBankFields("Record Type (D)").DataLength, " ")

            ' A blank Paymode takes PAY_MODE before being padded on the right.
            If dr("Paymode").ToString.Trim = String.Empty Then
                dr("Paymode") = PAY_MODE
            End If
            dr("Paymode") = dr("Paymode").ToString.Trim.PadRight(TblBankFields("Paymode").DataLength, " ")
            dr("Segment Code") = dr("Segment Code").ToString.Trim.PadRight(TblBankFields("Segment Code").DataLength, " ")
            ' Beneficiary Bank, Account Number and Name are padded only when non-blank, so blank
            ' values stay empty for the mandatory-field checks.
            If dr("Beneficiary Bank").ToString.Trim.Length > 0 Then
                dr("Beneficiary Bank") = dr("Beneficiary Bank").ToString.Trim.PadLeft(TblBankFields("Beneficiary Bank").DataLength, "0")
            End If
            If dr("Beneficiary Account Number").ToString.Trim.Length > 0 Then
                dr("Beneficiary Account Number") = dr("Beneficiary Account Number").ToString.Trim.PadRight(TblBankFields("Beneficiary Account Number").DataLength, " ")
            End If

            If dr("Beneficiary Name").ToString.Trim.Length > 0 Then
                dr("Beneficiary Name") = dr("Beneficiary Name").ToString.Trim.PadRight(TblBankFields("Beneficiary Name").DataLength, " ")
            End If

            dr("Beneficiary ID") = dr("Beneficiary ID").ToString.Trim.PadRight(TblBankFields("Beneficiary ID").DataLength, " ")
            dr("Other Payment Details") = dr("Other Payment Details").ToString.Trim.PadRight(TblBankFields("Other Payment Details").DataLength, " ")

            dr("Recipient Reference") = dr("Recipient Reference").ToString.Trim.PadRight(TblBankFields("Recipient Reference").DataLength, " ")
            dr("Consolidate Field") = dr("Consolidate Field").ToString.Trim.PadRight(TblBankFields("Consolidate Field").DataLength, " ")
            dr("Record Type (A)") = Record_Type_A.Trim.PadRight(TblBankFields("Record Type (A)").DataLength, " ")
            dr("Batch Date") = dr("Batch Date").ToString.Trim.PadRight(TblBankFields("Batch Date").DataLength, " ")
            dr("Old IC No") = dr("Old IC No").ToString.Trim.PadRight(TblBankFields("Old IC No").DataLength, " ")
            dr("EPF Member ID") = dr("EPF Member ID").ToString.Trim.PadRight(TblBankFields("EPF Member ID").DataLength, " ")
            dr("Business Number") = dr("Business Number").ToString.Trim.PadRight(TblBankFields("Business Number").DataLength, " ")
            dr("Police/Army ID/Passport") = dr("Police/Army ID/Passport").ToString.Trim.PadRight(TblBankFields("Police/Army ID/Passport").DataLength, " ")
            dr("Four Spaces") = "".PadRight(TblBankFields("Four Spaces").DataLength, " ")

            ' A leading plus sign is removed so that TryParse sees a plain number. For example,
            ' 1500 with a DataLength of 13 becomes 0000000001500, and a negative value gets a
            ' leading minus with one digit less of zero fill.
            dr("Payment Amount") = dr("Payment Amount").ToString.Replace("+", "")
            If Decimal.TryParse(dr("Payment Amount").ToString, subNetAmount) Then
                If subNetAmount >= 0 Then
                    dr("Payment Amount") = subNetAmount.ToString.Trim.PadLeft(TblBankFields("Payment Amount").DataLength, "0")
                Else
                    subNetAmount = subNetAmount * -1
                    dr("Payment Amount") = "-" & subNetAmount.ToString.Trim.PadLeft(TblBankFields("Payment Amount").DataLength - 1, "0")
                End If
            End If

            ' A blank Recipient Reference takes the description of the first paydescList entry
            ' whose code equals the row's Segment Code, ignoring case. With no match it stays
            ' blank and is padded on the next line.
            If dr("Recipient Reference").ToString.Trim = String.Empty Then
                For Each p As PaymentDesc In paydescList
                    If p.SegCode.ToString.Trim.Equals(dr("Segment Code").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        dr("Recipient Reference") = p.l.ToString.Trim
                        Exit For
                    End If
                Next
            End If

            dr("Recipient Reference") = dr("Recipient Reference").ToString.Trim.PadRight(TblBankFields("Recipient Reference").DataLength, " ")

            '' clear the Business Number for segcode = N
            If dr("Segment Code").ToString.ToUpper.Equals("N") Then
                dr("Business Number") = ""
            Else
                ' For segments other than N, when no ID is given, every addenda field is emptied.
                ' Here no ID means New IC No is blank or 0, and Old IC No, Business Number and
                ' Police/Army ID/Passport are all blank. Otherwise only the fields used solely by
                ' segment N are emptied. GenerateFile then omits an addenda line that holds
                ' nothing but its record type.
                If (dr("New IC No").ToString.Trim = String.Empty Or dr("New IC No").ToString.Trim = "0") And dr("Old IC No").ToString.Trim = String.Empty And dr("Business Number").ToString.Trim = String.Empty And dr("Police/Army ID/Passport").ToString.Trim = String.Empty Then
                    dr("New IC No") = ""
                    dr("Old IC No") = ""
                    dr("Business Number") = ""
                    dr("Police/Army ID/Passport") = ""
                    dr("EPF Member ID") = ""
                    dr("Batch Date") = ""
                    dr("Four Spaces") = ""
                Else
                    dr("EPF Member ID") = ""
                    dr("Batch Date") = ""
                    dr("Four Spaces") = ""
                End If
            End If

            ' The email line exists only when at least one address is present, and commas become
            ' semicolons as the separator. With no address, all three E columns are blanked, so
            ' GenerateFile and the line counts treat the row as having no email line.
            If dr("Customer Email ID").ToString.Trim <> "" OrElse dr("Payee Email ID").ToString.Trim <> "" Then
                dr("Record Type (E)") = Record_Type_E.Trim.PadRight(TblBankFields("Record Type (E)").DataLength, " ")
                dr("Customer Email ID") = dr("Customer Email ID").ToString.Replace(",", ";")
                dr("Payee Email ID") = dr("Payee Email ID").ToString.Replace(",", ";")
                dr("Customer Email ID") = dr("Customer Email ID").ToString.Trim.PadRight(TblBankFields("Customer Email ID").DataLength, " ")
                dr("Payee Email ID") = dr("Payee Email ID").ToString.Trim.PadRight(TblBankFields("Payee Email ID").DataLength, " ")
            Else
                dr("Record Type (E)") = ""
                dr("Customer Email ID") = ""
                dr("Payee Email ID") = ""

            End If

            If dr("Invoice Reference").ToString.Trim <> "" OrElse dr("Invoice Description").ToString.Trim <> "" OrElse dr("Invoice Date").ToString.Trim <> "" OrElse dr("Invoice Amount").ToString.Trim <> "" OrElse dr("Reference 1").ToString.Trim <> "" OrElse dr("Reference 2").ToString.Trim <> "" Then
                dr("Record Type (I)") = Record_Type_I.Trim.PadRight(TblBankFields("Record Type (I)").DataLength, " ")
                dr("Invoice Reference") = dr("Invoice Reference").ToString.Trim.PadRight(TblBankFields("Invoice Reference").DataLength, " ")
                dr("Invoice Description") = dr("Invoice Description").ToString.Trim.PadRight(TblBankFields("Invoice Description").DataLength, " ")

                dr("Invoice Amount") = dr("Invoice Amount").ToString.Replace("+", "")
                If Decimal.TryParse(dr("Invoice Amount").ToString, subNetAmount) Then
                    If subNetAmount >= 0 Then
                        dr("Invoice Amount") = subNetAmount.ToString.Trim.PadLeft(TblBankFields("Invoice Amount").DataLength, "0")
                    Else
                        subNetAmount = subNetAmount * -1
                        dr("Invoice Amount") = "-" & subNetAmount.ToString.Trim.PadLeft(TblBankFields("Invoice Amount").DataLength - 1, "0")
                    End If
                End If

                dr("Reference 1") = dr("Reference 1").ToString.Trim.PadRight(TblBankFields("Reference 1").DataLength, " ")
                dr("Reference 2") = dr("Reference 2").ToString.Trim.PadRight(TblBankFields("Reference 2").DataLength, " ")
            Else
                dr("Record Type (I)") = ""
                dr("Invoice Reference") = ""
                dr("Invoice Description") = ""
                dr("Invoice Date") = ""
                dr("Invoice Amount") = ""
                dr("Reference 1") = ""
                dr("Reference 2") = ""
            End If
        Next


        ' The trailer code is written only on row 0, which is the row GenerateTrailer reads.
        _PreviewTable.Rows(0).Item("Record Type (T)") = Record_Type_T.Trim.PadRight(TblBankFields("Record Type (T)").DataLength, " ")

        ' A non-zero helper setting overrides the split limit for all instances, because the field
        ' is Shared.
        If HelperModule.OutputFileSplittingRecordLimit <> 0 Then
            _FileSplittingLimit = HelperModule.OutputFileSplittingRecordLimit
        End If

    End Sub

    ''' <summary>
    ''' Writes the batch ValueDate into every row using the Value Date field's DateFormat with D and
    ''' Y lower-cased. A pattern such as DDMMYYYY therefore becomes the .NET pattern ddMMyyyy, while
    ''' M stays upper case for months. Any formatting failure is rethrown as a MagicException.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                dr("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat().Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch iex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", iex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Builds the header line by concatenating, in TblBankFields order, row 0's values for every
    ''' field flagged Header. Nothing is padded here, so FormatOutput must have padded the values
    ''' first. GenerateFile later overwrites the last 19 characters with each file's count and
    ''' total.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Try
            _Header = String.Empty
            For Each field As MapBankField In TblBankFields.Values
                If field.Header Then
                    _Header += _PreviewTable.Rows(0).Item(field.BankField).ToString
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " + ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the trailer line the same way from the fields flagged Trailer. GenerateFile appends
    ''' it after the detail lines of each file.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()

        Try
            _Trailer = String.Empty
            For Each field As MapBankField In TblBankFields.Values
                If field.Trailer Then
                    _Trailer += _PreviewTable.Rows(0).Item(field.BankField).ToString
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Trailer record : " + ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every row and records FileFormatError entries, setting _ErrorAtMandatoryField for
    ''' blocking errors; some amount messages are added without setting it. Row 0 also gets the
    ''' header checks. Along the way it numbers rows in ROW_NO, rebuilds ldtInvoiceGroup from
    ''' _consolidatedInvoiceData with per-group line counts, sets _OutputFileLineCount, and rejects
    ''' groups whose invoice lines cannot fit one file. It relies on FormatOutput having filled
    ''' _seglist, _BeneficiaryBankList and the comparison values.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim drValidateErr As FileFormatError
        Dim iSrcRowNum As Integer = 0
        ' rxNum finds any non-digit, rxSymSpc finds any character outside letters, digits,
        ' whitespace and the listed symbols, and rxAlphaNum finds any non-alphanumeric character.
        ' Each pattern matches a forbidden character, so IsMatch returning True means the value
        ' fails.
        Dim rxNum As New Regex("[^0-9]", RegexOptions.Compiled)
        Dim iscomparevaluedate As Boolean = False
        Dim iscompareaccno As Boolean = False
        ' Regex.Escape handles the symbols that have a special meaning, while the hyphen, equals
        ' sign and closing bracket are escaped by hand inside the character class.
        Dim strSymbolMatch As String = "[^0-9A-Za-z\s" + Regex.Escape("@#%&*()_+;:<>,.?/~`!$^[{}|\") + "\-\=\]]"
        Dim rxSymSpc As Regex = New Regex(strSymbolMatch, RegexOptions.Compiled)
        Dim rxAlphaNum As Regex = New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)

        'Declaration for email checking
        Dim strEmailMatch As String = "^([A-Za-z0-9_.&!=${%}\-~]{1}([0-9A-Za-z_!&{=}$%.\-~]*))(@)([0-9A-Za-z_!&{=}$%.\-~]+)(\.)([A-Za-z]+)$"
        ' An address needs a local part starting with one allowed character, then an @, a domain
        ' of allowed characters, a dot, and letters only at the end. A value with no dot after the
        ' @, or with a digit in the last part, fails.
        Dim rxEmail As Regex = New Regex(strEmailMatch, RegexOptions.Compiled)
        ' A single-row clone of the preview table, refilled with the current row on each pass, so
        ' a group's FILTER_STRING can be tested against that row alone.
        Dim ldtValidate As DataTable = Nothing
        Dim iHeaderCount As Integer
        Dim iEmailCount As Integer
        Dim iInvoiceCount As Integer
        Dim sInvoiceGroup As String = ""
        Dim drFilter As DataRow
        Dim iDetailSeqNo As Integer
        ' Counts rows that belong to no named group; the count is stored as the DETAIL_CNT of the
        ' blank-filter row.
        Dim iValidReferenceCount As Integer = 0

        Dim bProcessHeader As Boolean
        Dim sInvoiceAmount As String
        Dim dAmount As Decimal

        Dim drInv() As DataRow = Nothing
        Dim drDetl() As DataRow

        Try

            iSrcRowNum = 0

            ldtValidate = _PreviewTable.Clone
            ldtInvoiceGroup = Nothing
            ' With consolidation data, each distinct FILTER and FILTER_STRING pair becomes a group
            ' row. Otherwise the table starts empty with just those two columns.
            If (Not _consolidatedInvoiceData Is Nothing) Then
                ldtInvoiceGroup = _consolidatedInvoiceData.DefaultView.ToTable("INVOICE_GROUP", True, "FILTER", "FILTER_STRING")
            Else
                ldtInvoiceGroup = New DataTable()
                ldtInvoiceGroup.Columns.Add("FILTER")
                ldtInvoiceGroup.Columns.Add("FILTER_STRING")

            End If
            ' Counters filled per group further down and read by GenerateFile,
            ' Apply_Transaction_Splitting and the record-limit check at the end of this method.
            ldtInvoiceGroup.Columns.Add("DETAIL_LINE_NO")
            ldtInvoiceGroup.Columns.Add("DETAIL_CNT")
            ldtInvoiceGroup.Columns.Add("ADDENDA_CNT")
            ldtInvoiceGroup.Columns.Add("EMAIL_CNT")
            ldtInvoiceGroup.Columns.Add("INV_CNT")

            ' The blank-filter row collects rows that are in no named group. Because it is always
            ' added, a count of one row means nothing was consolidated. GenerateFile and
            ' Apply_Transaction_Splitting use that count to decide whether they work in grouped
            ' mode.
            drFilter = ldtInvoiceGroup.NewRow
            drFilter("FILTER") = ""
            drFilter("FILTER_STRING") = ""
            drFilter("DETAIL_LINE_NO") = 0
            drFilter("DETAIL_CNT") = 0
            drFilter("ADDENDA_CNT") = 0
            drFilter("EMAIL_CNT") = 0
            drFilter("INV_CNT") = 0
            ldtInvoiceGroup.Rows.Add(drFilter)

            iDetailSeqNo = 0
            iHeaderCount = 0
            iEmailCount = 0
            iInvoiceCount = 0


            ' ROW_NO keeps the one-based source position. GenerateConsolidatedData builds
            ' GRP_ORDER from it and the record-limit errors quote it, so Validate must run before
            ' consolidation.
            If Not _PreviewTable.Columns.Contains("ROW_NO") Then
                _PreviewTable.Columns.Add("ROW_NO")
            End If


            For Each dr As DataRow In _PreviewTable.Rows

                ' ldtValidate is emptied so it holds only the current row once that row is
                ' imported further down.
                ldtValidate.Rows.Clear()
                bProcessHeader = True


                dr("ROW_NO") = iSrcRowNum + 1

                ' RECORD_NO in the consolidation data is a running count of consolidated rows, so
                ' the row at position N finds its own group information by matching N.
                If IsConsolidated AndAlso _consolidatedInvoiceData IsNot Nothing Then

                    drInv = _consolidatedInvoiceData.Select("RECORD_NO = '" & iSrcRowNum + 1 & "'")
                End If


                ' The header checks run once, on the first row, and report record 0.
                If iSrcRowNum = 0 Then
                    ' Each row's AccNo and Value Date are compared with the values FormatOutput
                    ' took from row 0. Each kind of difference is reported once, and the loop
                    ' stops at the first date difference.
                    If _PreviewTable.Rows.Count > 1 Then
                        For Each dr1 As DataRow In _PreviewTable.Rows
                            If Not iscompareaccno Then
                                If Not dr1("AccNo").ToString.Trim.PadLeft(TblBankFields("AccNo").DataLength, "0").Equals(_compareAccNo) Then
                                    ' Different 'AccNo' has been found in the source file. 'AccNo' should be same for the whole file.
                                    AddValidationError("AccNo", _PreviewTable.Columns("AccNo").Ordinal + 1, String.Format("Header: Different 'AccNo' has been found in the source file. 'AccNo' should be same for the whole file."), 0, True)
                                    iscompareaccno = True

                                End If
                            End If

                            If Not iscomparevaluedate Then
                                If Not dr1("Value Date").ToString.Equals(_compareDate) Then
                                    ' Different 'Value Date' has been found in the source file. 'Value Date' should be same for the whole file.
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("Header: Different 'Value Date' has been found in the source file. 'Value Date' should be same for the whole file."), 0, True)
                                    iscomparevaluedate = True
                                    Exit For
                                End If
                            End If

                        Next

                    End If

                    ' AccNo must be present, numeric and non-zero. A blank value and a zero value
                    ' get the same message.
                    If dr("AccNo").ToString.Trim <> String.Empty Then

                        If Not IsNumeric(dr("AccNo").ToString) Then
                            drValidateErr = New FileFormatError
                            drValidateErr.ColumnName = "AccNo"
                            drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("AccNo").Ordinal + 1
                            drValidateErr.Description = String.Format(MsgReader.GetString("E09030020"), "Header", "", "AccNo")
                            drValidateErr.RecordNo = iSrcRowNum
                            _ValidationErrors.Add(drValidateErr)
                            _ErrorAtMandatoryField = True
                        ElseIf Val(dr("AccNo").ToString) = 0D Then
                            drValidateErr = New FileFormatError
                            drValidateErr.ColumnName = "AccNo"
                            drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("AccNo").Ordinal + 1
                            drValidateErr.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", "AccNo")
                            drValidateErr.RecordNo = iSrcRowNum
                            _ValidationErrors.Add(drValidateErr)
                            _ErrorAtMandatoryField = True
                        End If
                    Else
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "AccNo"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("AccNo").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", "AccNo")
                        drValidateErr.RecordNo = iSrcRowNum
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If

                    ' ============================ Validate Value Date ============================

                    If Not HelperModule.IsDateDataType(dr("Value Date").ToString, TblBankFields("Value Date").DateFormat, False) Then
                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "Value Date"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030060"), "Header", "", "Value Date", TblBankFields("Value Date").DateFormat)
                            .RecordNo = iSrcRowNum
                        End With
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    Else

                        Dim dtValueDate As DateTime

                        ' The value is parsed again into a DateTime so its range and weekday can
                        ' be checked.
                        If HelperModule.IsDateDataType(dr("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, dtValueDate, True) Then

                            ' The Value Date provided is either earlier than today or more than 2 weeks from today. It should be within 14 calender days from today.
                            If dtValueDate < Date.Today Or dtValueDate > Date.Today.AddDays(14) Then
                                drValidateErr = New FileFormatError
                                drValidateErr.ColumnName = "Value Date"
                                drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                                drValidateErr.Description = String.Format(MsgReader.GetString("E09030071"), "Header", "", "Value Date")
                                drValidateErr.RecordNo = iSrcRowNum
                                _ValidationErrors.Add(drValidateErr)
                                _ErrorAtMandatoryField = True
                            End If

                            ' With Sunday as the first day of the week, Weekday returns 1 for
                            ' Sunday and 7 for Saturday, so weekend value dates are rejected.
                            If Weekday(dtValueDate, FirstDayOfWeek.Sunday) = 1 Or Weekday(dtValueDate, FirstDayOfWeek.Sunday) = 7 Then
                                drValidateErr = New FileFormatError
                                drValidateErr.ColumnName = "Value Date"
                                drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                                drValidateErr.Description = String.Format(MsgReader.GetString("E09020030"), "Header", "", "Value Date")
                                drValidateErr.RecordNo = iSrcRowNum
                                _ValidationErrors.Add(drValidateErr)
                                _ErrorAtMandatoryField = True
                            End If


                        End If
                    End If


                    ' ============================ End Validate Value Date ============================

                    If dr("GrandAmt").ToString.Trim <> String.Empty And IsNumeric(Val(dr("GrandAmt").ToString)) And Val(dr("GrandAmt")) <= 0D Then
                        ' A GrandAmt of zero or less is rejected. Val reads leading digits, so a
                        ' zero-padded total such as 0000000001500 reads as 1500.
                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "GrandAmt"
                            .ColumnOrdinalNo = _PreviewTable.Columns("GrandAmt").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030110"), "Header", "", "GrandAmt", "0")
                            .RecordNo = iSrcRowNum
                        End With
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If


                End If

                ' The expected code is the first comma-separated token of the field's
                ' DefaultValue. It replaces Record_Type_D for this instance, so the next
                ' FormatOutput run writes the same token. A blank DefaultValue skips the check.
                If dr("Record Type (D)").ToString <> String.Empty AndAlso Not IsNothingOrEmptyString(TblBankFields("Record Type (D)").DefaultValue) Then
                    Dim sTokens() As String = TblBankFields("Record Type (D)").DefaultValue.Split(",")
                    Record_Type_D = sTokens(0)

                    If Not dr("Record Type (D)").ToString.Equals(Record_Type_D, StringComparison.InvariantCultureIgnoreCase) Then
                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "Record Type (D)"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Record Type (D)").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", "", "Record Type (D)", Record_Type_D)
                            .RecordNo = iSrcRowNum + 1
                        End With
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If
                End If


                ' Paymode must match one of the DefaultValue tokens, ignoring case. For example,
                ' with tokens CR,DR the value cr passes and XX fails.
                If dr("Paymode").ToString <> String.Empty AndAlso TblBankFields("Paymode").DefaultValue.Length > 0 Then
                    Dim isValidPaymode As Boolean = False
                    Dim sTokens() As String = TblBankFields("Paymode").DefaultValue.Split(",")
                    For Each dat As String In sTokens
                        If dr("Paymode").ToString.Equals(dat, StringComparison.InvariantCultureIgnoreCase) Then
                            isValidPaymode = True
                            Exit For

                        End If
                    Next
                    If isValidPaymode = False Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Paymode"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Paymode").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030100"), "Record", iSrcRowNum + 1, "Paymode")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True

                    End If

                End If

                'Validate Segment Code
                If dr("Segment Code").ToString.Trim <> String.Empty Then
                    Dim isValidSegCode As Boolean = False

                    ' The code must appear in _seglist, ignoring case. _seglist comes from the XML
                    ' file that ReadPaymentDescription reads.
                    If _seglist.Trim.Length > 0 And Not isValidSegCode Then
                        Dim seg() As String = _seglist.Split(",")
                        For Each sd As String In seg
                            If dr("Segment Code").ToString.Equals(sd, StringComparison.InvariantCultureIgnoreCase) Then
                                isValidSegCode = True
                                Exit For
                            End If
                        Next


                    End If
                    If Not isValidSegCode Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Segment Code"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Segment Code").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030100"), "Record", iSrcRowNum + 1, "Segment Code")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If

                End If

                'Validate Beneficiary Bank
                If dr("Beneficiary Bank").ToString.Trim <> String.Empty Then

                    ' Three independent checks apply to Beneficiary Bank, so one value can earn
                    ' several errors: it is not numeric, it is numerically zero, or it is absent
                    ' from _BeneficiaryBankList. The list comparison is exact apart from case.
                    If Not IsNumeric(dr("Beneficiary Bank").ToString) Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Beneficiary Bank"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030020"), "Record", iSrcRowNum + 1, "Beneficiary Bank")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If

                    If Val(dr("Beneficiary Bank").ToString) = 0D Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Beneficiary Bank"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030160"), "Record", iSrcRowNum + 1, "Beneficiary Bank")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True

                    End If

                    Dim isValidBankCode As Boolean = False

                    If _BeneficiaryBankList.Trim.Length > 0 And Not isValidBankCode Then

                        Dim bank() As String = _BeneficiaryBankList.Split(",")

                        For Each sd As String In bank

                            If dr("Beneficiary Bank").ToString.Equals(sd, StringComparison.InvariantCultureIgnoreCase) Then
                                isValidBankCode = True
                                Exit For
                            End If
                        Next


                    End If

                    If Not isValidBankCode Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Beneficiary Bank"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Bank").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09050030") & " Please contact the bank.", "Record", iSrcRowNum + 1, "Beneficiary Bank")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Reports a non-blank account number that contains a non-digit but no forbidden
                ' symbol, such as 12-34 or 12 34; 12345 passes. An account number with a forbidden
                ' symbol is instead left to the per-field character check at the end of the loop.
                If dr("Beneficiary Account Number").ToString.Trim <> String.Empty AndAlso
                    Not rxSymSpc.IsMatch(dr("Beneficiary Account Number").ToString.Trim) AndAlso
                    rxNum.IsMatch(dr("Beneficiary Account Number").ToString.Trim) Then
                    drValidateErr = New FileFormatError
                    drValidateErr.ColumnName = "Beneficiary Account Number"
                    drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Beneficiary Account Number").Ordinal + 1
                    drValidateErr.Description = String.Format(MsgReader.GetString("E09020100"), "Record", iSrcRowNum + 1, "Beneficiary Account Number")
                    drValidateErr.RecordNo = iSrcRowNum + 1
                    _ValidationErrors.Add(drValidateErr)
                    _ErrorAtMandatoryField = True
                End If

                ' Invoice Amount is read once here and reused by the payment, consolidation and
                ' invoice checks below.
                sInvoiceAmount = dr("Invoice Amount").ToString.Trim
                If dr("Payment Amount").ToString.Trim <> String.Empty AndAlso Decimal.TryParse(dr("Payment Amount").ToString, dAmount) Then

                    ' Decimal keeps its scale, so 1500.00 prints with a dot and is rejected even
                    ' though its value is whole, while 1500 passes.
                    If dAmount.ToString.IndexOf(".") > 0 Then
                        AddValidationError("Payment Amount", _PreviewTable.Columns("Payment Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include decimal values.", iSrcRowNum + 1, "Payment Amount"), iSrcRowNum + 1, True)
                    End If


                    ' Outside consolidation, each Payment Amount must be above zero. Consolidated
                    ' rows are checked against the group totals instead.
                    If IsConsolidated = False And Val(dr("Payment Amount").ToString.Trim) <= 0D Then
                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "Payment Amount"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Payment Amount").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030110"), "Record", iSrcRowNum + 1, "Payment Amount", "0")
                            .RecordNo = iSrcRowNum + 1
                        End With
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If

                    ' The BankSampleValue of the Payment Amount field acts as the per-payment
                    ' ceiling in hundredths. The message divides it by 100, so 500000 prints as
                    ' 5,000.00 MYR. This message does not set _ErrorAtMandatoryField.
                    If Val(dr("Payment Amount").ToString.Trim) > Val(TblBankFields("Payment Amount").BankSampleValue) Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Payment Amount"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Payment Amount").Ordinal + 1
                        drValidateErr.Description = String.Format("{0}: {1} Field: '{2}' should not be greater than the maximum payment amount " & (Val(TblBankFields("Payment Amount").BankSampleValue) / 100D).ToString("#,###.00") & " MYR.", "Record", iSrcRowNum + 1, "Payment Amount")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                    End If

                    ' A consolidated row with an invoice must keep the invoice amount stored at
                    ' consolidation. If it does, the payment must equal the group's stored Payment
                    ' Amount, which is the summed invoice amounts. Extra errors follow when the
                    ' payment is lower or that total is not positive. The group's FILTER label
                    ' appears in the message when it is not blank.
                    If IsConsolidated AndAlso _consolidatedInvoiceData IsNot Nothing Then

                        If IsNullDec(sInvoiceAmount, 0D) <> 0 AndAlso drInv.Length > 0 Then
                            If Val(sInvoiceAmount.Trim) <> Val(drInv(0)("Invoice Amount").ToString.Trim) Then
                                drValidateErr = New FileFormatError
                                drValidateErr.ColumnName = "Invoice Amount"
                                drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Invoice Amount").Ordinal + 1
                                drValidateErr.Description = String.Format("{0}: {1} Field: {2} is not allowed to be modified after consolidation.", "Record", iSrcRowNum + 1, "Invoice Amount")
                                drValidateErr.RecordNo = iSrcRowNum + 1
                                _ValidationErrors.Add(drValidateErr)
                                _ErrorAtMandatoryField = True

                            Else
                                If Val(dr("Payment Amount").ToString.Trim) <> Val(drInv(0)("Payment Amount").ToString.Trim) Then
                                    drValidateErr = New FileFormatError
                                    drValidateErr.ColumnName = "Payment Amount"
                                    drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Payment Amount").Ordinal + 1
                                    If drInv(0)("FILTER").ToString.Trim = "" Then
                                        drValidateErr.Description = String.Format("{0}: {1} Field: {2} must be equal to Total Invoice Amount " & (Val(drInv(0)("Payment Amount").ToString.Trim) / 100D).ToString("#,###.00") & " MYR.", "Record", iSrcRowNum + 1, "Payment Amount")
                                    Else
                                        drValidateErr.Description = String.Format("{0}: {1} Field: {2} for " & drInv(0)("FILTER").ToString.Trim & " must be equal to Total Invoice Amount " & (Val(drInv(0)("Payment Amount").ToString.Trim) / 100D).ToString("#,###.00") & " MYR.", "Record", iSrcRowNum + 1, "Payment Amount")
                                    End If

                                    drValidateErr.RecordNo = iSrcRowNum + 1
                                    _ValidationErrors.Add(drValidateErr)


                                    ' A payment lower than the total is blocking; a higher payment
                                    ' only gets the mismatch message above.
                                    If Val(dr("Payment Amount").ToString.Trim) < Val(drInv(0)("Payment Amount").ToString.Trim) Then
                                        drValidateErr = New FileFormatError
                                        drValidateErr.ColumnName = "Payment Amount"
                                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Payment Amount").Ordinal + 1
                                        If drInv(0)("FILTER").ToString.Trim = "" Then
                                            drValidateErr.Description = String.Format("{0}: {1} Field: {2} should not be less than {3}.", "Record", iSrcRowNum + 1, "Payment Amount", "Total Invoice Amount")
                                        Else
                                            drValidateErr.Description = String.Format("{0}: {1} Field: {2} for " & drInv(0)("FILTER").ToString.Trim & " should not be less than {3}.", "Record", iSrcRowNum + 1, "Payment Amount", "Total Invoice Amount")
                                        End If

                                        drValidateErr.RecordNo = iSrcRowNum + 1
                                        _ValidationErrors.Add(drValidateErr)
                                        _ErrorAtMandatoryField = True
                                    End If

                                    If Val(drInv(0)("Payment Amount")) <= 0D Then
                                        drValidateErr = New FileFormatError
                                        drValidateErr.ColumnName = "Payment Amount"
                                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Payment Amount").Ordinal + 1
                                        If drInv(0)("FILTER").ToString.Trim = "" Then
                                            drValidateErr.Description = String.Format("{0}: {1} Field: {2} must be greater than {3}.", "Record", iSrcRowNum + 1, "Total Invoice Amount", "0")
                                        Else
                                            drValidateErr.Description = String.Format("{0}: {1} Field: {2} for " & drInv(0)("FILTER").ToString.Trim & " must be greater than {3}.", "Record", iSrcRowNum + 1, "Total Invoice Amount", "0")

                                        End If
                                        drValidateErr.RecordNo = iSrcRowNum + 1
                                        _ValidationErrors.Add(drValidateErr)
                                        _ErrorAtMandatoryField = True


                                    End If

                                ElseIf Val(dr("Payment Amount").ToString.Trim) <= 0D Then
                                    ' Reached when the payment equals the group total but that
                                    ' amount is zero or below.
                                    drValidateErr = New FileFormatError
                                    drValidateErr.ColumnName = "Payment Amount"
                                    drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Payment Amount").Ordinal + 1
                                    If drInv(0)("FILTER").ToString.Trim = "" Then
                                        drValidateErr.Description = String.Format("{0}: {1} Field: {2} must be greater than {3}.", "Record", iSrcRowNum + 1, "Payment Amount", "0")
                                    Else
                                        drValidateErr.Description = String.Format("{0}: {1} Field: {2} for " & drInv(0)("FILTER").ToString.Trim & " must be greater than {3}.", "Record", iSrcRowNum + 1, "Payment Amount", "0")
                                    End If

                                    drValidateErr.RecordNo = iSrcRowNum + 1
                                    _ValidationErrors.Add(drValidateErr)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If


                    End If

                End If

                ' Follows the same DefaultValue rule as Record Type (D), and likewise replaces
                ' Record_Type_A for this instance.
                If dr("Record Type (A)").ToString <> String.Empty AndAlso Not IsNothingOrEmptyString(TblBankFields("Record Type (A)").DefaultValue) Then
                    Dim sTokens() As String = TblBankFields("Record Type (A)").DefaultValue.Split(",")
                    Record_Type_A = sTokens(0)

                    If Not dr("Record Type (A)").ToString.Equals(Record_Type_A, StringComparison.InvariantCultureIgnoreCase) Then
                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "Record Type (A)"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Record Type (A)").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", "", "Record Type (A)", Record_Type_A)
                            .RecordNo = iSrcRowNum + 1
                        End With
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If
                End If


                ' New IC No must be numeric and exactly 12 characters after trimming. Both errors
                ' can be reported for the same value.
                If dr("New IC No").ToString.Trim <> String.Empty AndAlso Not IsNumeric(dr("New IC No").ToString) Then
                    drValidateErr = New FileFormatError
                    drValidateErr.ColumnName = "New IC No"
                    drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("New IC No").Ordinal + 1
                    drValidateErr.Description = String.Format(MsgReader.GetString("E09030020"), "Record", iSrcRowNum + 1, "New IC No")
                    drValidateErr.RecordNo = iSrcRowNum + 1
                    _ValidationErrors.Add(drValidateErr)
                    _ErrorAtMandatoryField = True

                End If

                If dr("New IC No").ToString <> String.Empty AndAlso dr("New IC No").ToString.Trim.Length <> 12 Then
                    drValidateErr = New FileFormatError
                    With drValidateErr
                        .ColumnName = "New IC No"
                        .ColumnOrdinalNo = _PreviewTable.Columns("New IC No").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E10000078"), "Record", iSrcRowNum + 1, "New IC No", "12")
                        .RecordNo = iSrcRowNum + 1
                    End With
                    _ValidationErrors.Add(drValidateErr)
                    _ErrorAtMandatoryField = True
                End If

                ' Old IC No, Business Number and Police/Army ID/Passport may hold only letters and
                ' digits, so a single hyphen or space is enough to fail.
                If dr("Old IC No").ToString.Trim.Length > 0 AndAlso rxAlphaNum.IsMatch(dr("Old IC No").ToString.Trim) Then
                    drValidateErr = New FileFormatError
                    drValidateErr.ColumnName = "Old IC No"
                    drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Old IC No").Ordinal + 1
                    drValidateErr.Description = String.Format(MsgReader.GetString("E09060020"), "Record", iSrcRowNum + 1, "Old IC No")
                    drValidateErr.RecordNo = iSrcRowNum + 1
                    _ValidationErrors.Add(drValidateErr)
                    _ErrorAtMandatoryField = True
                End If

                If dr("Business Number").ToString.Trim.Length > 0 AndAlso rxAlphaNum.IsMatch(dr("Business Number").ToString.Trim) Then
                    drValidateErr = New FileFormatError
                    drValidateErr.ColumnName = "Business Number"
                    drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Business Number").Ordinal + 1
                    drValidateErr.Description = String.Format(MsgReader.GetString("E09060020"), "Record", iSrcRowNum + 1, "Business Number")
                    drValidateErr.RecordNo = iSrcRowNum + 1
                    _ValidationErrors.Add(drValidateErr)
                    _ErrorAtMandatoryField = True
                End If

                'Mandatory when segment code is N
                If dr("Segment Code").ToString.Trim.Equals("n", StringComparison.InvariantCultureIgnoreCase) Then

                    ' Segment N requires Batch Date (parsed with its own format, or with the
                    ' Value Date format when it has none), EPF Member ID, and at least one of
                    ' the three ID fields.
                    If dr("Batch Date").ToString.Trim = "" Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Batch Date"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Batch Date").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030200"), "Record", iSrcRowNum + 1, "Batch Date")
                        drValidateErr.RecordNo = iSrcRowNum + 1

                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True

                    Else

                        Dim batchDateFormat As String = IIf(TblBankFields("Batch Date").DateFormat = "", TblBankFields("Value Date").DateFormat, TblBankFields("Batch Date").DateFormat)
                        If Not HelperModule.IsDateDataType(dr("Batch Date").ToString, batchDateFormat, False) Then
                            drValidateErr = New FileFormatError
                            With drValidateErr
                                .ColumnName = "Batch Date"
                                .ColumnOrdinalNo = _PreviewTable.Columns("Batch Date").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030060"), "Record", "", "Batch Date", batchDateFormat)
                                .RecordNo = iSrcRowNum + 1
                            End With
                            _ValidationErrors.Add(drValidateErr)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                    If dr("EPF Member ID").ToString.Trim = "" Then
                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "EPF Member ID"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("EPF Member ID").Ordinal + 1
                        drValidateErr.Description = String.Format(MsgReader.GetString("E09030200"), "Record", iSrcRowNum + 1, "EPF Member ID")
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True

                    End If

                    ' When all three IDs are blank, the same message is recorded against each of
                    ' the three columns, producing three errors for one record.
                    If (dr("New IC No").ToString.Trim = "") And (dr("Old IC No").ToString.Trim = "") And (dr("Police/Army ID/Passport").ToString.Trim = "") Then

                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "New IC No"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("New IC No").Ordinal + 1
                        drValidateErr.Description = "At least one of the following must be provided: New IC No, Old ID No or Police/Army ID/Passport when Segment Code is 'N'"
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True

                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Old IC No"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Old IC No").Ordinal + 1
                        drValidateErr.Description = "At least one of the following must be provided: New IC No, Old ID No or Police/Army ID/Passport when Segment Code is 'N'"
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True


                        drValidateErr = New FileFormatError
                        drValidateErr.ColumnName = "Police/Army ID/Passport"
                        drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Police/Army ID/Passport").Ordinal + 1
                        drValidateErr.Description = "At least one of the following must be provided: New IC No, Old ID No or Police/Army ID/Passport when Segment Code is 'N'"
                        drValidateErr.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    End If

                End If


                If dr("Police/Army ID/Passport").ToString.Trim.Length > 0 AndAlso rxAlphaNum.IsMatch(dr("Police/Army ID/Passport").ToString.Trim) Then
                    drValidateErr = New FileFormatError
                    With drValidateErr
                        .ColumnName = "Police/Army ID/Passport"
                        .ColumnOrdinalNo = _PreviewTable.Columns("Police/Army ID/Passport").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09060020"), "Record", iSrcRowNum + 1, "Police/Army ID/Passport")
                        .RecordNo = iSrcRowNum + 1
                    End With

                    _ValidationErrors.Add(drValidateErr)
                    _ErrorAtMandatoryField = True

                End If
                'Emails

                If dr("Customer Email ID").ToString.Trim() <> "" Then
                    ' Several addresses may be separated by semicolons or, failing that, by
                    ' commas. Each address is trimmed and checked, and the field is rebuilt with
                    ' semicolons, so two addresses separated by a comma and a space come back
                    ' joined by a single semicolon. The loop stops at the first invalid address,
                    ' leaving only the addresses before it in the field.
                    If dr("Customer Email ID").ToString.Split(";").Length > 1 Or dr("Customer Email ID").ToString.Split(",").Length > 1 Then

                        Dim eaddress() As String = dr("Customer Email ID").ToString.Split(";")
                        If eaddress.Length <= 1 Then
                            eaddress = dr("Customer Email ID").ToString.Split(",")
                        End If
                        dr("Customer Email ID") = ""
                        For iCustomerEmailIdx As Integer = 0 To eaddress.Length - 1
                            eaddress(iCustomerEmailIdx) = LTrim(RTrim(eaddress(iCustomerEmailIdx)))

                            If Not rxEmail.IsMatch(eaddress(iCustomerEmailIdx)) OrElse eaddress(iCustomerEmailIdx).IndexOf("@@") > 0 Then
                                AddValidationError("Customer Email ID", _PreviewTable.Columns("Customer Email ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", iSrcRowNum + 1, "Customer Email ID"), iSrcRowNum + 1, True)
                                Exit For

                            End If


                            dr("Customer Email ID") += eaddress(iCustomerEmailIdx) + ";"
                        Next
                        ' Removes the trailing semicolon that the rebuild loop leaves.
                        If dr("Customer Email ID").ToString.EndsWith(";") Then
                            dr("Customer Email ID") = dr("Customer Email ID").ToString.Substring(0, dr("Customer Email ID").ToString.Length - 1)

                        End If


                    Else
                        ' A single address is trimmed in place and checked as it stands.
                        dr("Customer Email ID") = LTrim(RTrim(dr("Customer Email ID").ToString))
                        If Not rxEmail.IsMatch(dr("Customer Email ID").ToString) OrElse dr("Customer Email ID").ToString.IndexOf("@@") > 0 Then
                            AddValidationError("Customer Email ID", _PreviewTable.Columns("Customer Email ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", iSrcRowNum + 1, "Customer Email ID"), iSrcRowNum + 1, True)
                        End If

                    End If
                End If


                If dr("Payee Email ID").ToString.Trim() <> "" Then

                    ' Payee Email ID follows the same split, check and rebuild rules as Customer
                    ' Email ID.
                    If dr("Payee Email ID").ToString.Split(";").Length > 1 Or dr("Payee Email ID").ToString.Split(",").Length > 1 Then

                        Dim eaddress() As String = dr("Payee Email ID").ToString.Split(";")
                        If eaddress.Length <= 1 Then
                            eaddress = dr("Payee Email ID").ToString.Split(",")
                        End If
                        dr("Payee Email ID") = ""
                        For iPayeeEmailIdx As Integer = 0 To eaddress.Length - 1
                            eaddress(iPayeeEmailIdx) = LTrim(RTrim(eaddress(iPayeeEmailIdx)))

                            If Not rxEmail.IsMatch(eaddress(iPayeeEmailIdx)) OrElse eaddress(iPayeeEmailIdx).IndexOf("@@") > 0 Then
                                AddValidationError("Payee Email ID", _PreviewTable.Columns("Payee Email ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", iSrcRowNum + 1, "Payee Email ID"), iSrcRowNum + 1, True)
                                Exit For

                            End If

                            dr("Payee Email ID") += eaddress(iPayeeEmailIdx) + ";"
                        Next

                        If dr("Payee Email ID").ToString.EndsWith(";") Then
                            dr("Payee Email ID") = dr("Payee Email ID").ToString.Substring(0, dr("Payee Email ID").ToString.Length - 1)

                        End If


                    Else
                        dr("Payee Email ID") = LTrim(RTrim(dr("Payee Email ID").ToString))
                        If Not rxEmail.IsMatch(dr("Payee Email ID").ToString) OrElse dr("Payee Email ID").ToString.IndexOf("@@") > 0 Then

                            AddValidationError("Payee Email ID", _PreviewTable.Columns("Payee Email ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", iSrcRowNum + 1, "Payee Email ID"), iSrcRowNum + 1, True)

                        End If

                    End If
                End If


                'Validate Invoice
                If dr("Invoice Reference").ToString.Trim <> "" OrElse dr("Invoice Description").ToString.Trim <> "" OrElse dr("Invoice Date").ToString.Trim <> "" OrElse sInvoiceAmount.Trim <> "" Then
                    ' Invoice Date is parsed with the Value Date format. Reference 1 and Reference
                    ' 2 on their own do not trigger the invoice checks.
                    If dr("Invoice Date").ToString.Trim <> "" AndAlso Not HelperModule.IsDateDataType(dr("Invoice Date").ToString, TblBankFields("Value Date").DateFormat, False) Then

                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "Invoice Date"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Invoice Date").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030060"), "Record", "", "Invoice Date", TblBankFields("Invoice Date").DateFormat)
                            .RecordNo = iSrcRowNum + 1
                        End With
                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True

                    End If

                    ' Any other invoice value present makes Invoice Amount mandatory.
                    If sInvoiceAmount.Trim = String.Empty Then
                        drValidateErr = New FileFormatError
                        With drValidateErr
                            .ColumnName = "Invoice Amount"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Invoice Amount").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030200"), "Record", iSrcRowNum + 1, "Invoice Amount", "0")
                            .RecordNo = iSrcRowNum + 1

                        End With

                        _ValidationErrors.Add(drValidateErr)
                        _ErrorAtMandatoryField = True
                    ElseIf Decimal.TryParse(sInvoiceAmount.Trim, dAmount) Then

                        If dAmount.ToString.IndexOf(".") > 0 Then
                            AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not include decimal values.", iSrcRowNum + 1, "Invoice Amount"), iSrcRowNum + 1, True)
                        End If

                        ' Without consolidation, one row pays one invoice. A different payment
                        ' gets a non-blocking mismatch message, and an invoice larger than the
                        ' payment also gets a blocking error. For example, invoice 2000 with
                        ' payment 1500 gets both messages, while invoice 1000 with payment 1500
                        ' gets only the first.
                        If IsConsolidated = False Then
                            If Val(sInvoiceAmount.Trim) <> Val(dr("Payment Amount").ToString.Trim) Then
                                drValidateErr = New FileFormatError
                                drValidateErr.ColumnName = "Invoice Amount"
                                drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Invoice Amount").Ordinal + 1
                                drValidateErr.Description = String.Format("{0}: {1} Field: {2} must be equal to Payment Amount " & (Val(dr("Payment Amount").ToString.Trim) / 100D).ToString("#,###.00") & " MYR.", "Record", iSrcRowNum + 1, "Invoice Amount")

                                drValidateErr.RecordNo = iSrcRowNum + 1
                                _ValidationErrors.Add(drValidateErr)
                            End If

                            If Val(sInvoiceAmount.Trim) > Val(dr("Payment Amount").ToString.Trim) Then
                                drValidateErr = New FileFormatError
                                drValidateErr.ColumnName = "Invoice Amount"
                                drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Invoice Amount").Ordinal + 1
                                drValidateErr.Description = String.Format("{0}: {1} Field: {2} should not be less than {3}.", "Record", iSrcRowNum + 1, "Payment Amount", "Invoice Amount")

                                drValidateErr.RecordNo = iSrcRowNum + 1
                                _ValidationErrors.Add(drValidateErr)
                                _ErrorAtMandatoryField = True

                            End If
                        End If

                        ' The invoice is also capped by the Payment Amount field's
                        ' BankSampleValue, again without setting _ErrorAtMandatoryField.
                        If Val(sInvoiceAmount.ToString) > Val(TblBankFields("Payment Amount").BankSampleValue) Then
                            drValidateErr = New FileFormatError
                            drValidateErr.ColumnName = "Invoice Amount"
                            drValidateErr.ColumnOrdinalNo = _PreviewTable.Columns("Invoice Amount").Ordinal + 1
                            drValidateErr.Description = String.Format("{0}: {1} Field: '{2}' should not be greater than the maximum payment amount " & (Val(TblBankFields("Payment Amount").BankSampleValue) / 100D).ToString("#,###.00") & " MYR.", "Record", iSrcRowNum + 1, "Invoice Amount")
                            drValidateErr.RecordNo = iSrcRowNum + 1
                            _ValidationErrors.Add(drValidateErr)
                        End If


                        ' An amount that parses but equals zero is a blocking error.
                        If Val(sInvoiceAmount.Trim) = 0D Then
                            drValidateErr = New FileFormatError
                            With drValidateErr
                                .ColumnName = "Invoice Amount"
                                .ColumnOrdinalNo = _PreviewTable.Columns("Invoice Amount").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030190"), "Record", iSrcRowNum + 1, "Invoice Amount")
                                .RecordNo = iSrcRowNum + 1

                            End With
                            _ValidationErrors.Add(drValidateErr)
                            _ErrorAtMandatoryField = True


                        End If
                    End If
                End If

                ' With only the current row in ldtValidate, selecting with the group's
                ' FILTER_STRING shows whether its group-by values still match the ones
                ' consolidation used.
                ldtValidate.ImportRow(dr)
                ldtValidate.AcceptChanges()


                If _consolidatedInvoiceData IsNot Nothing Then
                    If drInv.Length > 0 Then
                        ' No match means a group-by value was edited after consolidation, and the
                        ' message lists _groupbyFieldList.
                        If ldtValidate.Select(drInv(0)("FILTER_STRING").ToString.Trim).Length = 0 Then

                            drValidateErr = New FileFormatError
                            With drValidateErr
                                .ColumnName = "Record Type (D)"
                                .ColumnOrdinalNo = _PreviewTable.Columns("Record Type (D)").Ordinal + 1
                                If _groupbyFieldList.IndexOf(",") >= 0 Then
                                    .Description = String.Format("{0}: {1} Group By Fields: " & _groupbyFieldList & " are not allowed to be modified after consolidation.", "Record", iSrcRowNum + 1, "Record Type (D)")
                                Else
                                    .Description = String.Format("{0}: {1} Group By Field: " & _groupbyFieldList & " is not allowed to be modified after consolidation.", "Record", iSrcRowNum + 1, "Record Type (D)")
                                End If

                                .RecordNo = iSrcRowNum + 1
                            End With
                            _ValidationErrors.Add(drValidateErr)
                            _ErrorAtMandatoryField = True


                        End If

                        If sInvoiceGroup.Trim <> drInv(0)("FILTER").ToString.Trim OrElse drInv(0)("FILTER").ToString.Trim = "" Then
                            iDetailSeqNo += 1
                            sInvoiceGroup = drInv(0)("FILTER").ToString
                            bProcessHeader = True


                        Else
                            bProcessHeader = False


                        End If
                    End If
                Else
                    iDetailSeqNo += 1
                    sInvoiceGroup = ""
                    bProcessHeader = True


                End If

                ' Per-row increments for the group counters, reset before each row.
                iHeaderCount = 0
                iEmailCount = 0
                iInvoiceCount = 0

                If bProcessHeader Then
                    ' An addenda line is counted for segment N, or for other segments that
                    ' have any ID field filled. GetNextDetailCount uses the same rule.
                    If CStr(ldtValidate.Rows(0).Item("Segment Code")).ToUpper.Trim = "N" OrElse ldtValidate.Rows(0).Item("New IC No").ToString.Trim <> "" OrElse ldtValidate.Rows(0).Item("Old IC No").ToString.Trim <> "" OrElse ldtValidate.Rows(0).Item("Business Number").ToString.Trim <> "" OrElse ldtValidate.Rows(0).Item("Police/Army ID/Passport").ToString.Trim <> "" Then
                        iHeaderCount = 1
                    End If

                    ' The email line is counted once per group, the same way as the addenda line.
                    If CStr(ldtValidate.Rows(0).Item("Customer Email ID")).Trim <> "" OrElse CStr(ldtValidate.Rows(0).Item("Payee Email ID")).Trim <> "" Then
                        iEmailCount = 1
                    End If
                End If

                ' Every row with any invoice value adds one invoice line, whether or not it starts
                ' a group.
                If CStr(ldtValidate.Rows(0).Item("Invoice Reference")).Trim <> "" OrElse CStr(ldtValidate.Rows(0).Item("Invoice Description")).Trim <> "" OrElse CStr(ldtValidate.Rows(0).Item("Invoice Date")).Trim <> "" OrElse CStr(ldtValidate.Rows(0).Item("Invoice Amount")).Trim <> "" Then
                    iInvoiceCount = 1
                End If

                ' A row outside any named group updates the blank-filter row, with DETAIL_LINE_NO
                ' 0 and DETAIL_CNT equal to the number of such rows so far. A named group gets its
                ' sequence number and a DETAIL_CNT of 1, because it becomes one D line.
                ' ADDENDA_CNT, EMAIL_CNT and INV_CNT accumulate in both cases.
                drDetl = ldtInvoiceGroup.Select("FILTER = '" & sInvoiceGroup & "'")
                If drDetl.Length > 0 Then
                    If sInvoiceGroup.Trim = "" Then
                        iValidReferenceCount += 1
                    End If

                    drDetl(0)("DETAIL_LINE_NO") = CStr(IIf(sInvoiceGroup.Trim = "", 0, iDetailSeqNo))
                    drDetl(0)("DETAIL_CNT") = CStr(IIf(sInvoiceGroup.Trim <> "", 1, iValidReferenceCount))
                    drDetl(0)("ADDENDA_CNT") = IsNullDec(drDetl(0)("ADDENDA_CNT"), 0D) + iHeaderCount
                    drDetl(0)("EMAIL_CNT") = IsNullDec(drDetl(0)("EMAIL_CNT"), 0D) + iEmailCount
                    drDetl(0)("INV_CNT") = IsNullDec(drDetl(0)("INV_CNT"), 0D) + iInvoiceCount

                End If
                ldtInvoiceGroup.AcceptChanges()
                drDetl = Nothing


                ' Every bank field is scanned for characters outside the allowed set, giving one
                ' error per offending field.
                For Each sFieldName As String In TblBankFields.Keys
                    If dr(sFieldName).ToString.Trim.Length > 0 AndAlso rxSymSpc.IsMatch(dr(sFieldName).ToString) Then

                        Dim oError As New FileFormatError
                        oError.ColumnName = sFieldName
                        oError.ColumnOrdinalNo = _PreviewTable.Columns(sFieldName).Ordinal + 1
                        oError.Description = String.Format("Record: {0} Field '{1}' contains an invalid character.", iSrcRowNum + 1, sFieldName)
                        oError.RecordNo = iSrcRowNum + 1
                        _ValidationErrors.Add(oError)
                        _ErrorAtMandatoryField = True
                    End If
                Next

                iSrcRowNum += 1
            Next

            ' More than one group row means consolidation is in effect.
            Dim bLastGroup As Boolean

            If ldtInvoiceGroup.Rows.Count = 1 Then
                bLastGroup = False
            Else
                bLastGroup = True
            End If


            _OutputFileLineCount = 2
            For iDetl As Integer = 0 To ldtInvoiceGroup.Rows.Count - 1
                _OutputFileLineCount += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("DETAIL_CNT"), 0D)
                _OutputFileLineCount += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("ADDENDA_CNT"), 0D)
                _OutputFileLineCount += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("EMAIL_CNT"), 0D)
                _OutputFileLineCount += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("INV_CNT"), 0D)

                ' A grouped file must hold the header, the trailer and the group's D, A and E
                ' lines, so its invoice lines can use only what is left of _FileSplittingLimit.
                ' With a limit of 2000 and one line each of D, A and E, the group allows 1995
                ' invoice lines. At 1996, every source row of that group is reported.
                Dim iOutputFileLimit As Integer = 2

                iOutputFileLimit += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("DETAIL_CNT"), 0D)
                iOutputFileLimit += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("ADDENDA_CNT"), 0D)
                iOutputFileLimit += IsNullDec(ldtInvoiceGroup.Rows(iDetl)("EMAIL_CNT"), 0D)

                If bLastGroup AndAlso IsNullDec(ldtInvoiceGroup.Rows(iDetl)("INV_CNT"), 0D) > _FileSplittingLimit - iOutputFileLimit Then
                    ' The blank-filter row is skipped in grouped mode, because its empty
                    ' FILTER_STRING would select every row.
                    Dim drDisc() As DataRow = _PreviewTable.Select(CStr(ldtInvoiceGroup.Rows(iDetl)("FILTER_STRING")).Trim, "ROW_NO")
                    If bLastGroup And (CStr(ldtInvoiceGroup.Rows(iDetl)("FILTER_STRING")) = "") Then
                        drDisc = Nothing
                    End If

                    If Not drDisc Is Nothing Then

                        For iRow As Integer = 0 To drDisc.Length - 1

                            drValidateErr = New FileFormatError
                            With drValidateErr
                                .ColumnName = "Record Type (D)"
                                .ColumnOrdinalNo = _PreviewTable.Columns("Record Type (D)").Ordinal + 1
                                .Description = String.Format("{0}: {1} Invoice Records for " & ldtInvoiceGroup.Rows(iDetl)("FILTER").ToString.Trim & " cannot exceed the {2} record limit.", "Record", CInt(drDisc(iRow)("ROW_NO")), CStr(_FileSplittingLimit))
                                .RecordNo = CInt(drDisc(iRow)("ROW_NO"))
                            End With
                            _ValidationErrors.Add(drValidateErr)
                            _ErrorAtMandatoryField = True

                        Next
                    End If

                    drDisc = Nothing

                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on validating records : " + ex.Message.ToString)

        Finally
            ' The per-row clone is disposed on every exit path.
            If Not ldtValidate Is Nothing Then
                ldtValidate.Dispose()
            End If
            ldtValidate = Nothing
            drInv = Nothing
            drFilter = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Writes the formatted rows to one or more fixed-width text files, group by group from
    ''' ldtInvoiceGroup. It starts a new file whenever the next block of lines would pass
    ''' _FileSplittingLimit. Each file gets its own header carrying the count of D lines and their
    ''' summed payment, followed by the trailer, and later files are named with a timestamp two
    ''' seconds later per file. With encryption, each file goes to a temporary file that is
    ''' encrypted into the final name and then deleted.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean

        Dim sOutputData As String = String.Empty
        Dim sCustomerFile As String = ""
        Dim rowNum As Integer
        Dim lastrowNum As Integer
        Dim subPaymentAmount, grandNetAmount As Decimal
        Dim outputText As String
        Dim subaddendaString As String
        Dim subemailString As String
        Dim subInvoiceString As String

        Dim sFilter As String = ""
        Dim pendingFile As FileInfo
        Dim drDetl() As DataRow
        Dim drFilterInner() As DataRow
        Dim iDetailCount As Integer = 0
        Dim iOutputFileLineCounter As Integer = 0
        Dim isLastGroup As Object
        Dim sTotalFileNames As String = ""
        Dim sTotPayAmt As String = ""
        Dim iSplitFileLimit As Integer
        Dim iOutputFileName As Integer
        Dim iFileNameCtr As Integer

        iSplitFileLimit = _FileSplittingLimit
        iFileNameCtr = 0
        Dim objMasterTemplate As MasterTemplateFixed
        Dim tempBackFilename As String

        ' Only an exact MasterTemplateFixed is accepted, because the type comparison also rejects
        ' derived classes.
        If _objMaster.GetType() Is GetType(MasterTemplateFixed) Then
            objMasterTemplate = CType(_objMaster, MasterTemplateFixed)
        Else
            Throw New Exception("Invalid Master Template")
        End If

        Try
            grandNetAmount = 0
            iOutputFileName = 0
            ' lastrowNum counts the lines of the current file, starting at 2 for its header and
            ' trailer.
            lastrowNum = 2
            sOutputData = ""


            ' isLastGroup is True when consolidation groups exist, the same test Validate uses.
            If ldtInvoiceGroup.Rows.Count = 1 Then
                isLastGroup = False
            Else
                isLastGroup = True
            End If

            ' Reset so that the totals list describes only this run.
            _MYGIROTotalPaymentAmount = ""

            ' The header must be current before the loop, because each file's header is built from
            ' it.
            GenerateHeader()

            For iRow As Integer = 0 To ldtInvoiceGroup.Rows.Count - 1

                sFilter = CStr(ldtInvoiceGroup.Rows(iRow)("FILTER")).Trim
                ' In grouped mode the blank-filter row is skipped, since an empty filter selects
                ' every row. In ungrouped mode that single row selects all rows.
                drDetl = _PreviewTable.Select(CStr(ldtInvoiceGroup.Rows(iRow)("FILTER_STRING")).Trim)
                If isLastGroup And CStr(ldtInvoiceGroup.Rows(iRow)("FILTER_STRING")) = "" Then
                    drDetl = Nothing
                End If

                If Not drDetl Is Nothing Then


                    outputText = String.Empty
                    subaddendaString = String.Empty
                    subemailString = String.Empty
                    subPaymentAmount = 0
                    iDetailCount = 0

                    If isLastGroup AndAlso ldtInvoiceGroup.Rows.Count - 1 > iRow Then
                        sTotalFileNames = CStr(ldtInvoiceGroup.Rows(iRow + 1)("FILTER")).Trim
                        iDetailCount = 1
                        If sTotalFileNames <> "" Then
                            drFilterInner = ldtInvoiceGroup.Select("FILTER = '" & sTotalFileNames & "'")
                            If drFilterInner.Length > 0 Then
                                iDetailCount += IsNullDec(drFilterInner(0)("ADDENDA_CNT"), 0D)
                                iDetailCount += IsNullDec(drFilterInner(0)("EMAIL_CNT"), 0D)
                                iDetailCount += IsNullDec(drFilterInner(0)("INV_CNT"), 0D)

                            End If

                            iOutputFileLineCounter = iDetailCount

                        End If


                    Else
                        sTotalFileNames = ""
                    End If

                    For iDeatil As Integer = 0 To drDetl.Length - 1

                        Dim sSegCode As String = drDetl(iDeatil)("Segment Code").ToString
                        Dim sInvoiceAmount As String = drDetl(iDeatil)("Invoice Amount").ToString.Trim

                        ' iDetailCount is the number of lines the next block will need. For
                        ' ungrouped data, or a row with no invoice amount, it comes from the next
                        ' row through GetNextDetailCount. For an invoice row inside a group, it is
                        ' the next group's size.
                        If Not isLastGroup Then
                            iDetailCount = GetNextDetailCount(drDetl, iDeatil, isLastGroup)
                        ElseIf isLastGroup And (IsNullDec(sInvoiceAmount, 0D) = 0D) Then
                            iDetailCount = GetNextDetailCount(drDetl, iDeatil, isLastGroup)
                            ' Zero means no next row applies, so the next group's size is used
                            ' instead.
                            If iDetailCount = 0 Then
                                iDetailCount = iOutputFileLineCounter
                            End If


                        Else
                            iDetailCount = iOutputFileLineCounter
                        End If

                        If (sFilter <> "" And iDeatil = 0) Or (sFilter = "") Or IsNullDec(sInvoiceAmount, 0D) = 0D Then

                            outputText = ""

                            ' Counts the D lines in the file; the count becomes the six-digit
                            ' number in the header.
                            iOutputFileName = iOutputFileName + 1

                            For Each sField As String In _detailFields


                                ' Beneficiary Bank is zero-filled on the left and Payment Amount
                                ' is zero-filled with a leading minus for negatives. Every other
                                ' field is space-filled on the right to its DataLength.
                                If sField.ToUpper.Equals("BENEFICIARY BANK") Then
                                    outputText += drDetl(iDeatil).Item(sField).ToString.Trim.PadLeft(TblBankFields(sField).DataLength, "0")
                                ElseIf sField.ToUpper.Equals("PAYMENT AMOUNT") Then
                                    Dim iNetAmount As Decimal

                                    If Decimal.TryParse(drDetl(iDeatil).Item(sField).ToString, iNetAmount) Then
                                        If iNetAmount >= 0 Then
                                            outputText += iNetAmount.ToString.Trim.PadLeft(TblBankFields(sField).DataLength, "0")
                                        Else
                                            iNetAmount = iNetAmount * -1
                                            outputText += "-" & iNetAmount.ToString.Trim.PadLeft(IsNullDec(TblBankFields(sField).DataLength, 0D) - 1, "0")
                                        End If


                                    Else
                                        outputText += drDetl(iDeatil).Item(sField).ToString.Trim.PadLeft(TblBankFields(sField).DataLength, "0")
                                    End If
                                Else

                                    outputText += drDetl(iDeatil).Item(sField).ToString.Trim.PadRight(TblBankFields(sField).DataLength, " ")
                                End If
                            Next

                            sOutputData += outputText.ToUpper

                            sOutputData += vbNewLine

                            lastrowNum += 1
                            ' Only rows that write a D line contribute to the file total, since
                            ' invoice-only rows add zero below.
                            subPaymentAmount = drDetl(iDeatil).Item("Payment Amount")

                            subaddendaString = ""
                            ' For segment N the addenda line leaves out Business Number; for other
                            ' segments it leaves out Batch Date, EPF Member ID and Four Spaces.
                            For Each sDetailFieldName As String In _addendaFields
                                If sSegCode.Equals("n", StringComparison.InvariantCultureIgnoreCase) Then
                                    If Not sDetailFieldName.ToUpper.Equals("BUSINESS NUMBER") Then
                                        subaddendaString += drDetl(iDeatil).Item(sDetailFieldName).ToString.Trim.PadRight(TblBankFields(sDetailFieldName).DataLength, " ")
                                    End If

                                Else
                                    If Not sDetailFieldName.ToUpper.Equals("BATCH DATE") And Not sDetailFieldName.ToUpper.Equals("EPF MEMBER ID") And Not sDetailFieldName.ToUpper.Equals("FOUR SPACES") Then
                                        subaddendaString += drDetl(iDeatil).Item(sDetailFieldName).ToString.Trim.PadRight(TblBankFields(sDetailFieldName).DataLength, " ")
                                    End If

                                End If
                            Next


                            ' An addenda line holding only its record type, such as 03, trims to
                            ' two characters. The line is therefore written only when some ID
                            ' value is present.
                            If subaddendaString.Trim.Length > 2 Then


                                sOutputData += subaddendaString.ToUpper
                                sOutputData += vbNewLine
                                lastrowNum += 1


                            End If


                            subemailString = ""
                            ' The email line needs at least one address, and its fields are padded
                            ' here rather than assumed to be padded already.
                            If CStr(drDetl(iDeatil).Item("Customer Email ID")).Trim <> "" OrElse CStr(drDetl(iDeatil).Item("Payee Email ID")).Trim <> "" Then
                                For Each sEmailFieldName As String In _emailFields
                                    subemailString += drDetl(iDeatil).Item(sEmailFieldName).ToString.Trim.PadRight(TblBankFields(sEmailFieldName).DataLength, " ")

                                Next

                            End If

                            If subemailString <> "" Then

                                sOutputData += subemailString.ToUpper

                                sOutputData += vbNewLine
                                lastrowNum += 1

                            End If

                        Else
                            subPaymentAmount = 0D
                        End If

                        ' An invoice line is written for any row with an invoice reference,
                        ' description or date, or a non-zero amount. This includes rows that also
                        ' wrote a D line.
                        If CStr(drDetl(iDeatil).Item("Invoice Reference")).Trim <> "" OrElse CStr(drDetl(iDeatil).Item("Invoice Description")).Trim <> "" OrElse CStr(drDetl(iDeatil).Item("Invoice Date")).Trim <> "" OrElse IsNullDec(sInvoiceAmount, 0D) <> 0 Then

                            subInvoiceString = ""
                            For Each sInvoiceFieldName As String In _invoiceFields
                                If sInvoiceFieldName.ToUpper.Equals("INVOICE AMOUNT") Then
                                    Dim iNetAmount As Decimal

                                    If Decimal.TryParse(drDetl(iDeatil).Item(sInvoiceFieldName).ToString, iNetAmount) Then
                                        If iNetAmount >= 0 Then
                                            subInvoiceString += iNetAmount.ToString.Trim.PadLeft(TblBankFields(sInvoiceFieldName).DataLength, "0")
                                        Else
                                            iNetAmount = iNetAmount * -1
                                            subInvoiceString += "-" & iNetAmount.ToString.Trim.PadLeft(IsNullDec(TblBankFields(sInvoiceFieldName).DataLength, 0D) - 1, "0")
                                        End If
                                    Else
                                        subInvoiceString += drDetl(iDeatil).Item(sInvoiceFieldName).ToString.Trim.PadLeft(TblBankFields(sInvoiceFieldName).DataLength, "0")
                                    End If
                                Else
                                    subInvoiceString += drDetl(iDeatil).Item(sInvoiceFieldName).ToString.Trim.PadRight(TblBankFields(sInvoiceFieldName).DataLength, " ")
                                End If


                            Next

                            sOutputData += subInvoiceString.ToUpper
                            sOutputData += vbNewLine
                            lastrowNum += 1
                        Else
                            subInvoiceString = ""
                        End If


                        ' The running total and the row counter span all groups, so rowNum
                        ' reaching the table's row count marks the last row overall.
                        grandNetAmount += subPaymentAmount
                        rowNum = rowNum + 1

                        ' Files are closed only at a D-line boundary, never in the middle of a
                        ' group's invoice lines.
                        If Not isLastGroup Or (isLastGroup And IsNullDec(sInvoiceAmount, 0D) = 0D) Then

                            ' The file is closed when it is full, when the next block would not
                            ' fit, or at the last row. For example, with a limit of 2000, 1998
                            ' lines used and a next row needing 3 lines, 1998 + 3 > 2000, so the
                            ' file ends here.
                            If lastrowNum = iSplitFileLimit OrElse lastrowNum + iDetailCount > iSplitFileLimit OrElse _PreviewTable.Rows.Count = rowNum Then


                                ' The header's last 19 characters are replaced by the six-digit
                                ' D-line count and the 13-digit total. For example, 3 lines
                                ' totalling 150000 give 000003 followed by 0000000150000.
                                If Header <> String.Empty Then
                                    Dim lastHeader As String = iOutputFileName.ToString("000000")
                                    lastHeader += grandNetAmount.ToString("0000000000000")
                                    lastHeader = Header.Substring(0, Header.Length - 19) & lastHeader
                                    lastHeader = lastHeader.ToUpper
                                    sOutputData = lastHeader & vbNewLine & sOutputData
                                End If

                                If Trailer <> String.Empty Then
                                    sOutputData += Trailer.ToUpper
                                End If

                                ' iFileNameCtr counts the files written. From the second file on,
                                ' the 14 characters before the last four of _outputFile are read
                                ' as yyyyMMddHHmmss and moved forward two seconds per extra file,
                                ' so the third file is four seconds later. If they do not parse as
                                ' a date, they are increased numerically instead.
                                iFileNameCtr += 1
                                If iFileNameCtr > 1 Then
                                    Dim sDateTime As String
                                    Dim sFileDate As DateTime

                                    sDateTime = _outputFile.Substring(_outputFile.Length - 18, 14)
                                    If DateTime.TryParseExact(sDateTime, "yyyyMMddHHmmss", provider, Globalization.DateTimeStyles.None, sFileDate) Then
                                        sDateTime = sFileDate.AddSeconds((iFileNameCtr - 1) * 2).ToString("yyyyMMddHHmmss")
                                        OutputFileName = _outputFile.Substring(0, _outputFile.Length - 18) & sDateTime & ".TXT"
                                    Else
                                        sDateTime = _outputFile.Substring(_outputFile.Length - 18, 14)
                                        sDateTime = Val(sDateTime) + ((iFileNameCtr - 1) * 2)
                                        OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & sDateTime & ".TXT"
                                    End If
                                End If

                                If iFileNameCtr > 1 Then
                                    _MYGIROTotalPaymentAmount += vbNewLine
                                End If
                                ' Totals are in hundredths, so 150000 is listed as 1,500.00 MYR,
                                ' with each file's total on its own line.
                                _MYGIROTotalPaymentAmount += (grandNetAmount / 100D).ToString("#,###.00") & " MYR"

                                ' With encryption, the plain text goes to tempFile.txt, named from
                                ' _outputFile without its last 18 characters. Only the encrypted
                                ' result uses OutputFileName.
                                If objMasterTemplate.EncryptCustomerOutputFile Then
                                    sCustomerFile = _outputFile.Substring(0, _outputFile.Length - 18) & "tempFile.txt"
                                Else
                                    sCustomerFile = OutputFileName
                                End If
                                ' Only a successful save records the file name and triggers
                                ' encryption.
                                If SaveTextToFile(sOutputData, sCustomerFile) Then

                                    sTotPayAmt += IIf(sTotPayAmt = "", "", vbNewLine)
                                    sTotPayAmt += OutputFileName

                                    If objMasterTemplate.EncryptCustomerOutputFile Then
                                        Try
                                            ' The master template name selects the recipient key.
                                            ' With any other name no encryption runs, and the
                                            ' Finally block still deletes the temporary file.
                                            If GIROMSTName.Equals("MYGIRO Email Notification-Normal", StringComparison.InvariantCultureIgnoreCase) Then
                                                EncryptNormalOutput(GIROENGnu147, sCustomerFile, OutputFileName)
                                            ElseIf GIROMSTName.Equals("MYGIRO Email Notification-Confidential", StringComparison.InvariantCultureIgnoreCase) Then
                                                EncryptConfOutput(GIROENGnu147, sCustomerFile, OutputFileName)
                                            End If
                                        Finally
                                            ' The plain temporary file is removed even when
                                            ' encryption throws.
                                            pendingFile = New FileInfo(sCustomerFile)
                                            If pendingFile.Exists Then
                                                pendingFile.Delete()
                                            End If
                                        End Try
                                    End If
                                End If

                                'Reset all variable value
                                grandNetAmount = 0D
                                ' Counters restart for the next file, with lastrowNum going back
                                ' to 2 for its header and trailer.
                                iOutputFileName = 0
                                lastrowNum = 2

                                sOutputData = ""


                            End If


                        End If

                    Next

                    ' In grouped mode, rows with an invoice amount skip the close test inside the
                    ' row loop, so the same test runs once more after the group ends.
                    If isLastGroup AndAlso sFilter <> "" AndAlso sOutputData <> "" Then

                        If lastrowNum = iSplitFileLimit OrElse lastrowNum + iDetailCount > iSplitFileLimit OrElse _PreviewTable.Rows.Count = rowNum Then


                            If Header <> String.Empty Then
                                Dim lastHeader As String = iOutputFileName.ToString("000000")
                                lastHeader += grandNetAmount.ToString("0000000000000")
                                lastHeader = Header.Substring(0, Header.Length - 19) & lastHeader
                                lastHeader = lastHeader.ToUpper
                                sOutputData = lastHeader & vbNewLine & sOutputData
                            End If

                            If Trailer <> String.Empty Then
                                sOutputData += Trailer.ToUpper
                            End If

                            ' Repeats the naming, totals, save and encryption steps used inside
                            ' the row loop.
                            iFileNameCtr += 1

                            If iFileNameCtr > 1 Then
                                tempBackFilename = _outputFile.Substring(_outputFile.Length - 18, 14)
                                Dim sDateTime As DateTime
                                If DateTime.TryParseExact(tempBackFilename, "yyyyMMddHHmmss", provider, Globalization.DateTimeStyles.None, sDateTime) Then
                                    tempBackFilename = sDateTime.AddSeconds((iFileNameCtr - 1) * 2).ToString("yyyyMMddHHmmss")
                                    OutputFileName = _outputFile.Substring(0, _outputFile.Length - 18) & tempBackFilename & ".TXT"
                                Else
                                    tempBackFilename = _outputFile.Substring(_outputFile.Length - 18, 14)
                                    tempBackFilename = Val(tempBackFilename) + ((iFileNameCtr - 1) * 2)
                                    OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & tempBackFilename & ".TXT"
                                End If

                            End If

                            If iFileNameCtr > 1 Then
                                _MYGIROTotalPaymentAmount += vbNewLine
                            End If
                            _MYGIROTotalPaymentAmount += (grandNetAmount / 100D).ToString("#,###.00") & " MYR"

                            If objMasterTemplate.EncryptCustomerOutputFile Then
                                sCustomerFile = _outputFile.Substring(0, _outputFile.Length - 18) & "tempFile.txt"
                            Else
                                sCustomerFile = OutputFileName
                            End If
                            If SaveTextToFile(sOutputData, sCustomerFile) Then

                                sTotPayAmt += IIf(sTotPayAmt = "", "", vbNewLine)
                                sTotPayAmt += OutputFileName

                                If objMasterTemplate.EncryptCustomerOutputFile Then
                                    Try
                                        If GIROMSTName.Equals("MYGIRO Email Notification-Normal", StringComparison.InvariantCultureIgnoreCase) Then
                                            EncryptNormalOutput(GIROENGnu147, sCustomerFile, OutputFileName)
                                        ElseIf GIROMSTName.Equals("MYGIRO Email Notification-Confidential", StringComparison.InvariantCultureIgnoreCase) Then
                                            EncryptConfOutput(GIROENGnu147, sCustomerFile, OutputFileName)
                                        End If
                                    Finally
                                        pendingFile = New FileInfo(sCustomerFile)
                                        If pendingFile.Exists Then
                                            pendingFile.Delete()
                                        End If
                                    End Try
                                End If
                            End If

                            'Reset all variable value
                            grandNetAmount = 0D
                            iOutputFileName = 0
                            lastrowNum = 2

                            sOutputData = ""

                        End If

                    End If

                End If
            Next


            ' At least one file is reported even when nothing was written.
            _NumFiles = IIf(iFileNameCtr = 0, 1, iFileNameCtr)
            ' Publishes the newline-separated list of written file names through
            ' MYGIROEmailOutputFile.
            _MYGIROOutputFile = sTotPayAmt


            GenerateFile = True
        Catch fpe As FormatException
            Throw New MagicException(String.Format("Net Amount has invalid value"))
        Catch ex As Exception
            Throw New Exception(("Error on file generation: " + ex.Message.ToString))
        End Try
        Return GenerateFile

    End Function

    ''' <summary>
    ''' Merges preview rows that share the chosen group-by values into consolidated rows. For each
    ''' consolidated row it records one _consolidatedInvoiceData row holding its group filter and
    ''' totals. Invoice rows keep one row each, carrying the group's first-row detail values, while
    ''' a group's payment-only rows collapse into one. The preview table is then replaced, and
    ''' FormatOutput, the header, the trailer and all validations run again.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))


        ' Kept for comparison with the new list. An unchanged list skips the whole consolidation,
        ' and an empty one exits at once.
        Dim sOriginalGroupBy As String = _groupbyFieldList

        If GroupByFields.Count = 0 Then
            Exit Sub
        End If

        '2. Validate Group By fields/s & Reference Field/s
        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        Dim aryGroupbyFields As String()
        Dim aryReferenceFields As String(,)

        Dim FilterFormula As String
        Dim Reference As String()
        Dim sReferenceFilter As String
        Dim lstFilter As List(Of String)
        Dim lstReferenceFilter As List(Of String)
        Dim drNewRow As DataRow

        Dim iCounter As Integer
        Dim drNew As DataRow
        Dim arySelRow() As DataRow
        Dim dotNumber As Decimal
        Dim aDecSum As Decimal
        Dim paymentAmount As Decimal
        Dim subPaymentAmount As Decimal
        Dim invoiceSum As Decimal

        Dim iGroupByCounter As Integer

        ' Grouping by Consolidate Field alone is pointless when that field is blank in every row,
        ' so consolidation is switched off instead.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim exist As Boolean = False
            For Each dr As DataRow In _PreviewTable.Rows
                If dr("Consolidate Field").ToString.Trim <> String.Empty Then
                    exist = True
                    Exit For
                End If
            Next

            If Not exist Then
                IsConsolidated = False
                Exit Sub
            End If

        End If


        '1. Populate Group By fields/s & Reference Field/s
        ReDim aryGroupbyFields(CInt(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)))
        ' Column 0 holds the text prefixed to a reference field and column 1 holds the field name.
        ' An empty list still gets one blank slot.
        ReDim aryReferenceFields(CInt(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1)), 1)
        aryReferenceFields(0, 0) = ""
        aryReferenceFields(0, 1) = ""
        _groupbyFieldList = ""

        For i As Integer = 0 To GroupByFields.Count - 1
            aryGroupbyFields(i) = GroupByFields(i)
            If _groupbyFieldList <> "" Then
                _groupbyFieldList += ", "
            End If
            ' _groupbyFieldList reads like 'Segment Code', 'Beneficiary Bank', and Validate's
            ' messages quote it.
            _groupbyFieldList += "'" & GroupByFields(i) & "'"
        Next

        If sOriginalGroupBy <> _groupbyFieldList Then

            For i As Integer = 0 To ReferenceFields.Count - 1
                If i < AppendText.Count Then
                    aryReferenceFields(i, 0) = AppendText(i)
                Else
                    aryReferenceFields(i, 0) = ""
                End If

                aryReferenceFields(i, 1) = ReferenceFields(i)

            Next i

            '2. prepaire consolidate data
            FilterFormula = String.Empty
            lstFilter = New List(Of String)
            ' Reference has ten slots, one per reference-field position, so a reference index of
            ' ten or more would be out of range.
            Reference = New String(9) {}
            sReferenceFilter = String.Empty
            lstReferenceFilter = New List(Of String)


            ' Clone copies the columns only; consolidated rows are added to it below.
            _consolidatedData = _PreviewTable.Clone()

            ' GRP_ORDER sorts rows within a group: A for rows with an invoice amount and B for
            ' rows without, followed by the zero-padded ROW_NO. For example, source row 7 with an
            ' invoice gets A0000000007. Invoice rows therefore come first, each set in source
            ' order, which requires Validate to have filled ROW_NO.
            _PreviewTable.Columns.Add("GRP_ORDER")
            _PreviewTable.Columns.Add("WITH_INVOICE")

            Dim iSrcRowNum As Integer = 0
            For Each dr As DataRow In _PreviewTable.Rows



                ' Each row's amounts are checked first. A missing, non-numeric or decimal amount
                ' stops consolidation with an error naming the record.
                If dr("Payment Amount") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", iSrcRowNum + 1, "Payment Amount"))
                ElseIf Not Decimal.TryParse(dr("Payment Amount").ToString, dotNumber) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", iSrcRowNum + 1, "Payment Amount"))
                ElseIf dotNumber.ToString.IndexOf(".") > 0 Then
                    Throw New MagicException(String.Format("Record: {0} Field: '{1}' should not include decimal values.", iSrcRowNum + 1, "Payment Amount"))
                End If


                If Not dr("Invoice Amount").ToString.Trim = "" Then
                    If Not Decimal.TryParse(dr("Invoice Amount").ToString, dotNumber) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", iSrcRowNum + 1, "Invoice Amount"))
                    ElseIf dotNumber.ToString.IndexOf(".") > 0 Then
                        Throw New MagicException(String.Format("Record: {0} Field: '{1}' should not include decimal values.", iSrcRowNum + 1, "Invoice Amount"))
                    Else
                        dr("GRP_ORDER") = "A"
                        dr("WITH_INVOICE") = "YES"

                    End If
                Else
                    dr("GRP_ORDER") = "B"
                    dr("WITH_INVOICE") = "NO"
                End If
                dr("GRP_ORDER") = CStr(dr("GRP_ORDER")) & CStr(dr("ROW_NO")).PadLeft(10, "0")
                iSrcRowNum += 1


            Next


            Try

                For iGrpCntr As Integer = 0 To aryGroupbyFields.GetUpperBound(0)

                    If aryGroupbyFields(iGrpCntr).Trim.Length = 0 Then
                        Continue For
                    End If

                    ' Group-by names are matched to TblBankFields keys ignoring case and replaced
                    ' by the key's own spelling, so they can index the table columns.
                    For Each oField As String In TblBankFields.Keys
                        If oField.ToUpper = aryGroupbyFields(iGrpCntr).ToUpper Then
                            aryGroupbyFields(iGrpCntr) = oField

                        End If
                    Next

                Next


                ' Each row yields a filter of the form column = 'value' AND ..., plus a label
                ' joining the values with ' | '. Only the first occurrence of each filter is kept,
                ' so groups are numbered in the order their first row appears.
                For Each dr As DataRow In _PreviewTable.Rows
                    FilterFormula = "1=1"
                    sReferenceFilter = ""
                    For Each sfilt As String In aryGroupbyFields
                        If (Not IsNothingOrEmptyString(sfilt)) Then
                            FilterFormula = String.Format("{0} AND {1} = '{2}'", FilterFormula, EscapeSpecialCharsForColumnName(sfilt), EscapeSingleQuote(dr(sfilt).ToString))

                            'Filter + | + Amount for lstReferenceFilter
                            If sReferenceFilter.Trim <> "" AndAlso Right(sReferenceFilter.Trim, 1) <> "-" Then
                                ' No separator is added after a label that ends in a hyphen.
                                sReferenceFilter += " | "
                            End If


                            sReferenceFilter += EscapeSingleQuote(dr(sfilt).ToString).Trim

                        End If

                    Next

                    ' The 1=1 seed keeps the AND joining uniform and is removed afterwards.
                    FilterFormula = FilterFormula.Replace("1=1 AND ", "")
                    FilterFormula = FilterFormula.Replace("1=1", "")


                    If Not FilterFormula = "" AndAlso lstFilter.IndexOf(FilterFormula) = -1 Then
                        lstFilter.Add(FilterFormula)
                        lstReferenceFilter.Add(sReferenceFilter)
                    End If

                Next

                For iRefCntr As Integer = 0 To aryReferenceFields.GetUpperBound(0)

                    If aryReferenceFields(iRefCntr, 1).Trim.Length = 0 Then
                        Continue For
                    End If

                    For Each oField As String In TblBankFields.Keys
                        If oField.ToUpper = aryReferenceFields(iRefCntr, 1).ToUpper Then
                            aryReferenceFields(iRefCntr, 1) = oField

                        End If
                    Next

                Next


                iGroupByCounter = 0
                iCounter = 0
                ' RECORD_NO is the running number of each consolidated row, and FILTER and
                ' FILTER_STRING are its group's label and select expression. Payment Amount holds
                ' the group's summed invoice amounts. Validate looks rows up here by their
                ' position.
                _consolidatedInvoiceData = New DataTable
                _consolidatedInvoiceData.Columns.Add("RECORD_NO")
                _consolidatedInvoiceData.Columns.Add("FILTER")
                _consolidatedInvoiceData.Columns.Add("FILTER_STRING")
                _consolidatedInvoiceData.Columns.Add("Payment Amount")
                _consolidatedInvoiceData.Columns.Add("Invoice Amount")


                invoiceSum = 0D


                For Each s As String In lstFilter

                    ' Sorting by GRP_ORDER puts invoice rows first, so arySelRow(0) is an invoice
                    ' row whenever the group has one.
                    arySelRow = _PreviewTable.Select(s, "GRP_ORDER ASC")

                    If arySelRow.Length > 0 Then

                        ' Each reference slot restarts from its prefix text for every group.
                        For idx1 As Integer = 0 To aryReferenceFields.GetUpperBound(0)

                            If aryReferenceFields(idx1, 1).Trim.Length <> 0 Then
                                Reference(idx1) = aryReferenceFields(idx1, 0).ToString
                            End If

                        Next

                        subPaymentAmount = 0D
                        aDecSum = 0D
                        paymentAmount = 0D

                        ' aDecSum sums the Payment Amount of invoice rows, subPaymentAmount sums
                        ' their Invoice Amount, and paymentAmount sums the Payment Amount of
                        ' payment-only rows. Each row's reference values are appended with a
                        ' trailing comma.
                        For Each OrderedRow As DataRow In arySelRow
                            If Not OrderedRow("Invoice Amount").ToString.Trim = "" Then
                                aDecSum += Convert.ToDecimal(OrderedRow("Payment Amount").ToString)
                                subPaymentAmount += Convert.ToDecimal(OrderedRow("Invoice Amount").ToString)
                            Else
                                paymentAmount += Convert.ToDecimal(OrderedRow("Payment Amount").ToString)
                            End If

                            For idx1 As Integer = 0 To aryReferenceFields.GetUpperBound(0)

                                If aryReferenceFields(idx1, 1).Trim.Length <> 0 Then
                                    Reference(idx1) += OrderedRow(aryReferenceFields(idx1, 1).ToString).ToString.Trim & ","

                                End If


                            Next
                        Next

                        Dim isNegativeOptions As Integer

                        ' The negative-payment option flips the sign of every consolidated amount.
                        If _isNegativePaymentOption Then
                            isNegativeOptions = -1
                        Else
                            isNegativeOptions = 1
                        End If


                        For ctr As Integer = 0 To arySelRow.Length - 1


                            If arySelRow(ctr)("WITH_INVOICE").ToString = "YES" Then


                                ' Detail fields not marked INVOICE come from the group's first
                                ' row, while INVOICE fields come from the current row.
                                drNew = _consolidatedData.NewRow()
                                For Each ConsolidateData As String In TblBankFields.Keys
                                    If TblBankFields(ConsolidateData).Detail.ToUpper <> "INVOICE" Then
                                        drNew(ConsolidateData) = arySelRow(0)(ConsolidateData)
                                    Else
                                        drNew(ConsolidateData) = arySelRow(ctr)(ConsolidateData)

                                    End If


                                    If ConsolidateData = "Invoice Amount" AndAlso IsNullDec(arySelRow(ctr)("Invoice Amount"), 0D) <> 0 Then
                                        drNew(ConsolidateData) = IsNullDec(arySelRow(ctr)("Invoice Amount"), 0D) * isNegativeOptions
                                    End If

                                    If ConsolidateData = "Payment Amount" Then

                                        ' With IsCheckedSumAmount, every invoice row of the group
                                        ' carries aDecSum as its payment; otherwise it carries the
                                        ' first row's own payment. The grand total counts this
                                        ' once, on the first row, which the GRP_ORDER sort makes
                                        ' an invoice row. For example, two invoice rows each
                                        ' paying 300 give 600 on both rows and add 600 to
                                        ' invoiceSum.
                                        If IsCheckedSumAmount = True Then


                                            drNew(ConsolidateData) = CDbl(aDecSum.ToString) * isNegativeOptions
                                            If ctr = 0 Then
                                                invoiceSum += CDbl(aDecSum.ToString) * isNegativeOptions
                                            End If

                                        Else

                                            drNew(ConsolidateData) = IsNullDec(arySelRow(0)("Payment Amount")) * isNegativeOptions
                                            If ctr = 0 Then
                                                invoiceSum += IsNullDec(arySelRow(0)("Payment Amount")) * isNegativeOptions

                                            End If
                                        End If


                                    End If

                                Next


                                ' Each reference becomes the prefix followed by every row's value,
                                ' comma-joined without the final comma. For example, the prefix
                                ' INV: with R1 and R2 gives INV:R1,R2.
                                For idx2 As Integer = 0 To aryReferenceFields.GetUpperBound(0)
                                    If aryReferenceFields(idx2, 1).Trim.Length <> 0 Then
                                        drNew(aryReferenceFields(idx2, 1)) = Reference(idx2).Substring(0, Reference(idx2).Length - 1)


                                    End If
                                Next

                                _consolidatedData.Rows.Add(drNew)

                                iCounter += 1
                                drNewRow = _consolidatedInvoiceData.NewRow()
                                drNewRow("RECORD_NO") = CStr(iCounter)
                                drNewRow("FILTER") = lstReferenceFilter(iGroupByCounter)
                                drNewRow("FILTER_STRING") = s

                                If IsNullDec(arySelRow(ctr)("Invoice Amount"), 0D) <> 0 Then
                                    drNewRow("Invoice Amount") = IsNullDec(arySelRow(ctr)("Invoice Amount"), 0D) * isNegativeOptions
                                Else

                                    drNewRow("Invoice Amount") = arySelRow(ctr)("Invoice Amount")
                                End If
                                ' Stores the group's summed invoice amounts, which Validate
                                ' requires the consolidated Payment Amount to equal.
                                drNewRow("Payment Amount") = CDbl(subPaymentAmount.ToString) * isNegativeOptions
                                _consolidatedInvoiceData.Rows.Add(drNewRow)


                            ElseIf arySelRow(ctr)("WITH_INVOICE").ToString = "NO" Then

                                ' Only the first payment-only row of the group becomes a
                                ' consolidated row, because of the Exit For below. With
                                ' IsCheckedSumAmount it carries the sum of all payment-only rows;
                                ' otherwise it carries just its own amount.
                                drNew = _consolidatedData.NewRow()
                                For Each ConsolidateData As String In TblBankFields.Keys
                                    drNew(ConsolidateData) = arySelRow(ctr)(ConsolidateData)


                                    If ConsolidateData = "Payment Amount" Then
                                        If IsCheckedSumAmount = True Then
                                            drNew(ConsolidateData) = CDbl(paymentAmount.ToString) * isNegativeOptions

                                            invoiceSum += CDbl(paymentAmount.ToString) * isNegativeOptions

                                        Else
                                            drNew(ConsolidateData) = IsNullDec(arySelRow(ctr)("Payment Amount")) * isNegativeOptions
                                            invoiceSum += IsNullDec(arySelRow(ctr)("Payment Amount")) * isNegativeOptions
                                        End If
                                    End If


                                Next

                                For idx2 As Integer = 0 To aryReferenceFields.GetUpperBound(0)
                                    If aryReferenceFields(idx2, 1).Trim.Length <> 0 Then
                                        drNew(aryReferenceFields(idx2, 1)) = Reference(idx2).Substring(0, Reference(idx2).Length - 1)


                                    End If
                                Next

                                _consolidatedData.Rows.Add(drNew)

                                iCounter += 1
                                drNewRow = _consolidatedInvoiceData.NewRow()
                                drNewRow("RECORD_NO") = CStr(iCounter)
                                drNewRow("FILTER") = lstReferenceFilter(iGroupByCounter)
                                drNewRow("FILTER_STRING") = s

                                ' A payment-only row has no invoice amount, and its stored total
                                ' is the payment sum.
                                drNewRow("Invoice Amount") = ""
                                drNewRow("Payment Amount") = CDbl(paymentAmount.ToString) * isNegativeOptions
                                _consolidatedInvoiceData.Rows.Add(drNewRow)

                                Exit For

                            End If

                        Next

                        iGroupByCounter = iGroupByCounter + 1

                    End If

                Next



                ' _totalRecordCount keeps the source row count before the table is replaced.
                _totalRecordCount = _PreviewTable.Rows.Count

                If _consolidatedData.Rows.Count > 0 Then


                    ' Header fields are copied onto the first consolidated row, with GrandAmt set
                    ' to the consolidated total so that FormatOutput uses it.
                    _consolidatedData.Rows(0).Item("Record Type (H)") = _PreviewTable.Rows(0).Item("Record Type (H)").ToString
                    _consolidatedData.Rows(0).Item("AccNo") = _PreviewTable.Rows(0).Item("AccNo").ToString
                    _consolidatedData.Rows(0).Item("Name") = _PreviewTable.Rows(0).Item("Name").ToString
                    _consolidatedData.Rows(0).Item("GrandNo") = _PreviewTable.Rows(0).Item("GrandNo").ToString
                    _consolidatedData.Rows(0).Item("GrandAmt") = invoiceSum.ToString("#########0")
                    _consolidatedData.Rows(0).Item("Value Date") = _PreviewTable.Rows(0).Item("Value Date").ToString


                    '3. Display data in preview table

                    _consolidatedRecordCount = _consolidatedData.Rows.Count
                    _PreviewTable.Rows.Clear()


                    ' A copy is needed because _consolidatedData is disposed in the Finally block.
                    _PreviewTable = _consolidatedData.Copy()
                Else
                    _consolidatedRecordCount = 0
                End If
                _consolidatedInvoiceData.AcceptChanges()
                _PreviewTable.AcceptChanges()

                ' Old errors are cleared and the full chain reruns on the consolidated data.
                ' FormatOutput comes first because Validate relies on the values it loads, and
                ' Validate rebuilds ldtInvoiceGroup from the new consolidation data.
                ValidationErrors.Clear()
                Me.IsConsolidated = True

                FormatOutput()
                GenerateHeader()
                GenerateTrailer()
                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()

            Catch mex As MagicException
                Throw New MagicException(mex.Message.ToString())
            Catch ex As Exception
                Throw New Exception(("Error on Consolidatiing records : " + ex.Message.ToString))
            Finally
                If Not _consolidatedData Is Nothing Then
                    _consolidatedData.Dispose()
                End If
                _consolidatedData = Nothing
                arySelRow = Nothing
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Rechecks every parseable Payment Amount without adding a message. Outside consolidation, a
    ''' value of zero or below sets _ErrorAtMandatoryField; in any mode, a value longer than the
    ''' field's DataLength sets it too. Amounts that do not parse are ignored here.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()

        Dim netPaymentAmount As Decimal = 0
        Dim iSrcRowNum As Integer = 0

        For Each dr As DataRow In _PreviewTable.Rows
            'confirm payment amount, if value > 0 , then set error to off
            If Decimal.TryParse(dr("Payment Amount"), netPaymentAmount) Then
                If Not IsConsolidated Then
                    If netPaymentAmount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                If dr("Payment Amount").ToString.Length > TblBankFields("Payment Amount").DataLength Then

                    _ErrorAtMandatoryField = True

                End If
            End If

            iSrcRowNum += 1
        Next

    End Sub

    ''' <summary>
    ''' Runs the external program at GiroGPG and waits for it to finish. The arguments pass the
    ''' output file, the -er flag with the key name mygiro_normal, --armor and the input file. A
    ''' non-zero exit code raises an exception, which GenerateFile lets propagate after deleting the
    ''' temporary file.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        ' The home directory is the executable's folder.
        Dim removeEXE As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim argString As String = " --output """ & argOutputFile & """ -er mygiro_normal  --armor """ & argInputFile & """"
        argString = "--homedir """ & removeEXE & """" & argString
        Dim GIROENCgpg As Process = Process.Start(GiroGPG, argString)

        GIROENCgpg.WaitForExit()
        If GIROENCgpg.ExitCode <> 0 Then
            GIROENCgpg.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        GIROENCgpg.Close()
        GIROENCgpg.Dispose()
    End Sub

    ''' <summary>
    ''' Works like EncryptNormalOutput, but passes the key name mygiro_confidential.
    ''' </summary>
    Private Sub EncryptConfOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        Dim removeEXE As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim argString As String = " --output """ & argOutputFile & """ -er mygiro_confidential  --armor """ & argInputFile & """"
        argString = "--homedir """ & removeEXE & """" & argString
        Dim GIROENCgpg As Process = Process.Start(GiroGPG, argString)

        GIROENCgpg.WaitForExit()
        If GIROENCgpg.ExitCode <> 0 Then
            GIROENCgpg.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        GIROENCgpg.Close()
        GIROENCgpg.Dispose()
    End Sub


    ''' <summary>
    ''' Cuts each auto-trimmable field to its DataLength, keeping the leading characters; a
    ''' 25-character name with a DataLength of 20 keeps its first 20. It then clears all errors and
    ''' reruns the length, mandatory and format validations. Fields within their length are left
    ''' untouched.
    ''' </summary>
    Public Overrides Sub TrimData()

        Try
            For Each dr As DataRow In _PreviewTable.Rows
                For Each sField As String In AutoTrimmableFields
                    If dr(sField).ToString.Length > TblBankFields(sField).DataLength Then
                        dr(sField) = dr(sField).ToString.Substring(0, TblBankFields(sField).DataLength)
                    End If
                Next

            Next
        Catch ex As Exception
            Throw New MagicException(("Error while Trimming Trimmable Fields: " + ex.Message.ToString))
        End Try
        _ValidationErrors.Clear()

        ValidateDataLength()
        ValidateMandatoryFields()
        Validate()

    End Sub

    ''' <summary>
    ''' One entry of the segment description file, holding the segment code and its description in
    ''' the untyped properties SegCode and l. Both start as empty strings.
    ''' </summary>
    Public Class PaymentDesc

        Private _segCode As String
        Private _paymentDesc As String

        Public Property SegCode()
            Get
                Return _segCode
            End Get
            Set(ByVal value)
                _segCode = value
            End Set
        End Property

        Public Property l()
            Get
                Return _paymentDesc
            End Get
            Set(ByVal value)
                _paymentDesc = value
            End Set
        End Property

        Sub New()
            _segCode = ""
            _paymentDesc = ""
        End Sub
    End Class

    ''' <summary>
    ''' Wraps a list that starts with the single item passed to the constructor. GeneratePaymentList
    ''' returns that same list instance.
    ''' </summary>
    Public Class PaymentDescList

        Private _paymentlist As New List(Of MYGIROEmail.PaymentDesc)

        ''' <summary>
        ''' The argument is typed Object and is added through implicit conversion, so a value that
        ''' is not a PaymentDesc fails with a cast error.
        ''' </summary>
        Sub New(ByVal pdesc As Object)
            _paymentlist.Add(pdesc)
        End Sub

        Public Function GeneratePaymentList() As List(Of MYGIROEmail.PaymentDesc)
            If _paymentlist Is Nothing Then
                Throw New Exception("Record not found!")
            End If
            Return _paymentlist
        End Function

    End Class

    ''' <summary>
    ''' Loads SegmentCodeDescription.xml from the application's base directory, reading segmentcode
    ''' and description from each row of the first table. Codes are stored upper-cased in
    ''' paydescList but in their file case in _seglist, and Validate compares against _seglist
    ''' ignoring case. A file with no rows ends in the wrapped error, because removing the trailing
    ''' comma from an empty list fails.
    ''' </summary>
    Public Sub ReadPaymentDescription()

        Dim xmlDS As New DataSet
        paydescList = New List(Of MYGIROEmail.PaymentDesc)
        _seglist = ""
        Dim xmlrows As DataRow
        Dim oGIROPayDesc As MYGIROEmail.PaymentDesc


        Try
            xmlDS.ReadXml(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SegmentCodeDescription.xml"))


            For Each xmlrows In xmlDS.Tables(0).Rows

                oGIROPayDesc = New MYGIROEmail.PaymentDesc()

                oGIROPayDesc.SegCode = xmlrows("segmentcode").ToString.ToUpper.Trim
                oGIROPayDesc.l = UCase(xmlrows("description").ToString.Trim)

                paydescList.Add(oGIROPayDesc)
                _seglist += xmlrows("segmentcode").ToString.Trim & ","
            Next
            _seglist = _seglist.Remove(_seglist.Length - 1, 1)
        Catch ex As Exception
            Throw New Exception("Error on Payment Description file : " + ex.Message.ToString())
        Finally
            xmlDS = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Stores the bank code list returned by ReadGIROBeneficiaryBank, which Validate splits on
    ''' commas. Any failure is rethrown with a message naming the bank file.
    ''' </summary>
    Public Sub ReadBeneficiaryBank()

        Try


            _BeneficiaryBankList = ReadGIROBeneficiaryBank()
        Catch ex As Exception
            Throw New Exception("Error on Beneficiary Bank file : " + ex.Message.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Breaks amounts above the per-payment ceiling, the BankSampleValue of Payment Amount, into
    ''' smaller transactions. First, rows whose invoice exceeds the ceiling, or whose payment does
    ''' when there is no invoice, are repeated in chunks. Then, per group, invoice rows are packed
    ''' into sub-groups that fit the ceiling, each taking part of the group payment. ldtInvoiceGroup
    ''' is rebuilt with one entry per sub-group so GenerateFile writes one D line each.
    ''' </summary>
    Public Overrides Sub Apply_Transaction_Splitting()


        Dim Temp_PreviewTable As DataTable = Nothing
        Dim Temp_Item As DataTable = Nothing
        Dim Temp_GrpData As DataTable = Nothing
        Dim dr1 As DataRow()
        Dim drGroup As DataRow()
        Dim drInvGroup As DataRow()

        Try
            Temp_PreviewTable = _PreviewTable.Clone()

            ' The ceiling is in the same hundredths as the amounts it is compared with.
            Dim maxPaymentAmount As Double = Val(TblBankFields("Payment Amount").BankSampleValue)
            Dim bConsolidated As Boolean

            Dim diffAmount As Double
            Dim iSrcRowNumber As Integer
            Dim iGroupNum As Integer = 0


            Dim invoiceAmount As Double, paymentAmount As Double, brokenAmount As Double
            Dim paidDiffAmount As Double
            Dim brokenInvAmount As Double, splitCount As Integer
            Dim iTxnNo As Integer, m As Integer

            If ldtInvoiceGroup.Rows.Count = 1 Then
                bConsolidated = False
            Else
                bConsolidated = True

            End If
            ' ROW_INDEX holds the source row number and the chunk number, each zero-padded to ten
            ' digits, so sorting keeps chunks right after their source row.
            Temp_PreviewTable.Columns.Add("ROW_INDEX")

            iSrcRowNumber = 0

            For Each drSrc As DataRow In _PreviewTable.Rows
                iSrcRowNumber += 1
                Temp_PreviewTable.ImportRow(drSrc)
                Temp_PreviewTable.AcceptChanges()
                iTxnNo = Temp_PreviewTable.Rows.Count - 1
                Temp_PreviewTable.Rows(iTxnNo)("ROW_INDEX") = CStr(iSrcRowNumber).PadLeft(10, "0") & "-" & "0".PadLeft(10, "0")

                invoiceAmount = IsNullDec(drSrc("Invoice Amount"), 0D)
                brokenInvAmount = 0D

                ' For example, a ceiling of 1000 and an invoice of 2500 give three chunks: 1000,
                ' 1000 and 500. The first chunk reuses the row imported above, and later chunks
                ' import new copies. Without grouping, the payment equals the chunk as well.
                If invoiceAmount > 0 Then
                    If invoiceAmount > maxPaymentAmount Then
                        splitCount = Math.Ceiling(CDec(invoiceAmount / maxPaymentAmount))
                        For m = 1 To splitCount
                            If maxPaymentAmount * m <= invoiceAmount Then
                                brokenAmount = maxPaymentAmount
                                brokenInvAmount += brokenAmount
                            Else
                                brokenAmount = invoiceAmount - brokenInvAmount
                            End If
                            If m > 1 Then
                                Temp_PreviewTable.ImportRow(drSrc)
                                Temp_PreviewTable.AcceptChanges()
                            End If
                            iTxnNo = Temp_PreviewTable.Rows.Count - 1
                            Temp_PreviewTable.Rows(iTxnNo)("Invoice Amount") = brokenAmount
                            Temp_PreviewTable.Rows(iTxnNo)("ROW_INDEX") = CStr(iSrcRowNumber).PadLeft(10, "0") & "-" & CStr(m).PadLeft(10, "0")
                            If bConsolidated = False Then
                                Temp_PreviewTable.Rows(iTxnNo)("Payment Amount") = brokenAmount
                            End If


                        Next

                    End If
                End If


                paymentAmount = IsNullDec(drSrc("Payment Amount"), 0D)
                brokenInvAmount = 0D


                ''checks for null invoice amount and if payment amount is morethan maximum burst value
                If invoiceAmount = 0 Then
                    ' Rows with no invoice are split the same way on their payment; for example,
                    ' 2300 under a ceiling of 1000 becomes 1000, 1000 and 300.
                    If paymentAmount <> 0 Then
                        If paymentAmount > maxPaymentAmount Then
                            splitCount = Math.Ceiling(CDec(paymentAmount / maxPaymentAmount))
                            For m = 1 To splitCount
                                If maxPaymentAmount * m <= paymentAmount Then
                                    brokenAmount = maxPaymentAmount
                                    brokenInvAmount += brokenAmount
                                Else
                                    brokenAmount = paymentAmount - brokenInvAmount

                                End If
                                If m > 1 Then
                                    Temp_PreviewTable.ImportRow(drSrc)
                                    Temp_PreviewTable.AcceptChanges()
                                End If
                                iTxnNo = Temp_PreviewTable.Rows.Count - 1
                                Temp_PreviewTable.Rows(iTxnNo)("Payment Amount") = brokenAmount

                                Temp_PreviewTable.Rows(iTxnNo)("ROW_INDEX") = CStr(iSrcRowNumber).PadLeft(10, "0") & "-" & CStr(m).PadLeft(10, "0")

                            Next
                        End If
                    End If
                End If

            Next


            ' The expanded table replaces the preview, and Temp_PreviewTable is reused for the
            ' grouped output.
            _PreviewTable = Temp_PreviewTable.Copy()
            Temp_PreviewTable.Rows.Clear()

            If ldtInvoiceGroup.Rows.Count = 1 Then
                bConsolidated = False
            Else
                bConsolidated = True

            End If

            ' GROUP_INDEX marks the sub-group a row belongs to; rows without it are still waiting
            ' to be placed.
            Temp_PreviewTable.Columns.Add("GROUP_INDEX")
            _PreviewTable.Columns.Add("GROUP_INDEX")
            Temp_GrpData = _PreviewTable.Clone


            For idx As Integer = 0 To ldtInvoiceGroup.Rows.Count - 1
                Dim sMotherFilter As String = CStr(ldtInvoiceGroup.Rows(idx)("FILTER")).Trim
                dr1 = _PreviewTable.Select(CStr(ldtInvoiceGroup.Rows(idx)("FILTER_STRING")).Trim, "ROW_INDEX")


                If bConsolidated And CStr(ldtInvoiceGroup.Rows(idx)("FILTER_STRING")) = "" Then
                    dr1 = Nothing
                End If

                If Not dr1 Is Nothing AndAlso dr1.Length > 0 Then

                    ' In grouped mode, the sub-groups share the group's payment, taken from its
                    ' first row and tracked in paidDiffAmount. In ungrouped mode, paidDiffAmount
                    ' starts at a non-zero value only so the While loop is entered. Each row then
                    ' sets it to zero, so a single pass places every row in its own group.
                    If bConsolidated Then
                        paymentAmount = IsNullDec(dr1(0)("Payment Amount"), 0D)
                        paidDiffAmount = IsNullDec(dr1(0)("Payment Amount"), 0D)
                        diffAmount = 0R
                        splitCount = Math.Ceiling(CDec(paymentAmount / maxPaymentAmount))
                        iGroupNum += 1
                    Else
                        paymentAmount = 0
                        paidDiffAmount = 999
                        diffAmount = 0
                        iGroupNum = 0
                    End If


                    Dim grpCounter As Integer = 0
                    Dim seqCounter As Integer = 0

                    'Loop until Payment Amount and Invoice Amount depleted
                    While paidDiffAmount <> 0

                        For x As Integer = 0 To dr1.Length - 1

                            ' Rows already placed in an earlier pass are skipped.
                            If IsNullCStr(dr1(x)("GROUP_INDEX")) = "" Then

                                If Not bConsolidated Then
                                    paymentAmount = IsNullDec(dr1(x)("Payment Amount"), 0D)
                                    paidDiffAmount = 0
                                    diffAmount = 0
                                    iGroupNum += 1

                                End If

                                invoiceAmount = IsNullDec(dr1(x)("Invoice Amount"), 0D)

                                ' A row with no invoice is output at once under the current group
                                ' number and takes nothing off the remainder.
                                If invoiceAmount = 0 Then
                                    Temp_PreviewTable.ImportRow(dr1(x))
                                    Temp_PreviewTable.AcceptChanges()
                                    iTxnNo = Temp_PreviewTable.Rows.Count - 1
                                    grpCounter += 1
                                    Temp_PreviewTable.Rows(iTxnNo)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & CStr(grpCounter).PadLeft(10, "0")

                                    dr1(x)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & CStr(grpCounter).PadLeft(10, "0")
                                    paidDiffAmount -= invoiceAmount
                                Else
                                    '' If invoice amount less than maximum payment amount then group it, upon checks
                                    seqCounter = x
                                    ' The invoice joins the pending sub-group while the running
                                    ' invoice total, diffAmount, stays within the ceiling.
                                    If diffAmount + invoiceAmount <= maxPaymentAmount Then
                                        Temp_GrpData.ImportRow(dr1(x))
                                        Temp_GrpData.AcceptChanges()
                                        iTxnNo = Temp_GrpData.Rows.Count - 1
                                        Temp_GrpData.Rows(iTxnNo)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & CStr(grpCounter).PadLeft(10, "0")
                                        dr1(x)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & CStr(grpCounter).PadLeft(10, "0")

                                        diffAmount += invoiceAmount
                                    Else
                                        '' If the difference of both invoiceamount and paymentamount exceeds maximumpaymentamount, then group it at the maximumpayment amount
                                        If paidDiffAmount - diffAmount > 0 Then
                                            ' The pending sub-group is output with its invoice
                                            ' total as payment, and that amount is taken off the
                                            ' remainder. A new group number starts, and the For
                                            ' loop restarts from the top so skipped rows are
                                            ' reconsidered.
                                            For Each drRow As DataRow In Temp_GrpData.Rows
                                                drRow("Payment Amount") = diffAmount
                                                Temp_PreviewTable.ImportRow(drRow)
                                                Temp_PreviewTable.AcceptChanges()
                                            Next
                                            paidDiffAmount -= diffAmount
                                            diffAmount = 0
                                            iGroupNum = iGroupNum + 1
                                            grpCounter += 1
                                            Temp_GrpData.Rows.Clear()
                                            Exit For
                                        Else
                                            '' the remaining paid Amount is adjusted to the existing payment amount and outputed
                                            Temp_GrpData.ImportRow(dr1(x))
                                            Temp_GrpData.AcceptChanges()
                                            iTxnNo = Temp_GrpData.Rows.Count - 1
                                            Temp_GrpData.Rows(iTxnNo)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & CStr(grpCounter).PadLeft(10, "0")
                                            dr1(x)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & CStr(grpCounter).PadLeft(10, "0")
                                            diffAmount += invoiceAmount
                                        End If

                                    End If
                                End If
                            End If

                        Next

                        '' once invoice amount matches up to the paymentamount, extra paymentamount value group is outputed
                        If Temp_GrpData.Rows.Count > 0 Then
                            ' After a pass, a pending sub-group takes the whole remaining payment
                            ' if that fits under the ceiling; otherwise it takes its invoice
                            ' total, or the ceiling when that total is zero. For example, with a
                            ' ceiling of 1000, a group payment of 1800 and invoices of 600, 500
                            ' and 700, the sub-groups pay 600, then 500, then the remaining 700.
                            If bConsolidated = False OrElse paidDiffAmount <= maxPaymentAmount Then
                                For Each trRow As DataRow In Temp_GrpData.Rows
                                    If bConsolidated Then
                                        trRow("Payment Amount") = paidDiffAmount
                                    End If
                                    Temp_PreviewTable.ImportRow(trRow)
                                    Temp_PreviewTable.AcceptChanges()

                                Next
                                paidDiffAmount = 0D
                                diffAmount = 0D
                                iGroupNum = iGroupNum + 1
                                Temp_GrpData.Rows.Clear()
                            Else

                                If diffAmount <= 0 Then
                                    diffAmount = maxPaymentAmount
                                End If
                                For Each trRow As DataRow In Temp_GrpData.Rows

                                    trRow("Payment Amount") = diffAmount
                                    Temp_PreviewTable.ImportRow(trRow)
                                    Temp_PreviewTable.AcceptChanges()
                                Next

                                paidDiffAmount = paidDiffAmount - diffAmount
                                diffAmount = 0

                                iGroupNum = iGroupNum + 1
                                Temp_GrpData.Rows.Clear()

                            End If


                        End If

                        'checks if the next invoice amount is greater than maximumpaymentamount and group is extracted per maximumamount required
                        If bConsolidated Then
                            ' A group with no non-zero invoice rows has nothing to pack, so the
                            ' loop ends. If every invoice is placed but payment remains, the last
                            ' packed row is copied with its invoice fields cleared and carries up
                            ' to the ceiling of what is left.
                            drInvGroup = _PreviewTable.Select(CStr(ldtInvoiceGroup.Rows(idx)("FILTER_STRING")).Trim & " AND ISNULL([Invoice Amount],'') <> '' AND ISNULL([Invoice Amount],'') <> '0' ")
                            If drInvGroup.Length = 0 Then
                                paidDiffAmount = 0
                            End If

                            drGroup = _PreviewTable.Select(CStr(ldtInvoiceGroup.Rows(idx)("FILTER_STRING")).Trim & " AND ISNULL(GROUP_INDEX,'') = ''  AND ISNULL([Invoice Amount],'') <> ''")
                            If paidDiffAmount > 0 And drInvGroup.Length > 0 And drGroup.Length = 0 Then
                                Dim xDetl As DataRow = dr1(seqCounter)
                                For Each sField As String In TblBankFields.Keys
                                    If TblBankFields(sField).Detail.ToUpper = "INVOICE" Then
                                        xDetl(sField) = ""

                                    End If
                                Next

                                If paidDiffAmount > maxPaymentAmount Then
                                    xDetl("Payment Amount") = maxPaymentAmount
                                    paidDiffAmount = paidDiffAmount - maxPaymentAmount

                                Else
                                    xDetl("Payment Amount") = paidDiffAmount
                                    paidDiffAmount = 0D
                                End If

                                Temp_PreviewTable.ImportRow(xDetl)
                                Temp_PreviewTable.AcceptChanges()
                                iTxnNo = Temp_PreviewTable.Rows.Count - 1

                                Temp_PreviewTable.Rows(iTxnNo)("GROUP_INDEX") = CStr(iGroupNum).PadLeft(10, "0") & "-" & "0".PadLeft(10, "0")
                                diffAmount = 0
                                iGroupNum = iGroupNum + 1


                            End If
                        End If


                    End While
                End If
            Next


            ' Sorting by ROW_INDEX, then GROUP_INDEX, puts chunks and sub-groups back in source
            ' order.
            Temp_PreviewTable.DefaultView.Sort = "ROW_INDEX ASC, GROUP_INDEX ASC"
            _PreviewTable = Temp_PreviewTable.DefaultView.ToTable.Copy

            Dim iError As Integer = 0
            Dim dSum As Double = 0R
            Dim grpAmount As Double = _PreviewTable.Rows(0)("GrandAmt")
            Dim drGroup1() As DataRow
            Dim sGrpIndex As String

            ' Each distinct GROUP_INDEX inside a group becomes its own ldtInvoiceGroup entry. Its
            ' FILTER_STRING gains AND GROUP_INDEX = 'index', its FILTER gains ' | ' plus the
            ' index, and INV_CNT follows the invoice rows met in it. Rows without a GROUP_INDEX
            ' keep the group entry unchanged.
            If bConsolidated Then
                Temp_Item = ldtInvoiceGroup.Clone
                For Each drDtl As DataRow In ldtInvoiceGroup.Rows

                    If CStr(drDtl("FILTER_STRING")).Trim <> "" Then
                        drGroup1 = _PreviewTable.Select(CStr(drDtl("FILTER_STRING")).Trim, "ROW_INDEX ASC, GROUP_INDEX ASC")
                        sGrpIndex = ""
                        For i As Integer = 0 To drGroup1.Length - 1
                            If sGrpIndex <> IsNullCStr(drGroup1(i)("GROUP_INDEX")).Trim Then
                                dSum += (IsNullDec(drGroup1(i)("Payment Amount")))
                                iError = 1
                                sGrpIndex = IsNullCStr(drGroup1(i)("GROUP_INDEX")).Trim
                                Temp_Item.ImportRow(drDtl)
                                Temp_Item.AcceptChanges()
                                If sGrpIndex <> "" Then
                                    iTxnNo = Temp_Item.Rows.Count - 1
                                    Temp_Item.Rows(iTxnNo)("FILTER_STRING") = CStr(Temp_Item.Rows(iTxnNo)("FILTER_STRING")) & " AND GROUP_INDEX = '" & sGrpIndex & "'"
                                    Temp_Item.Rows(iTxnNo)("FILTER") = CStr(Temp_Item.Rows(iTxnNo)("FILTER")) & " | " & sGrpIndex
                                    If IsNullDec(drGroup1(i)("Invoice Amount"), 0D) <> 0 Then
                                        Temp_Item.Rows(iTxnNo)("INV_CNT") = iError
                                    Else
                                        Temp_Item.Rows(iTxnNo)("INV_CNT") = 0
                                    End If

                                End If
                            ElseIf sGrpIndex <> "" And IsNullDec(drGroup1(i)("Invoice Amount"), 0D) <> 0 Then
                                iError = iError + 1
                                iTxnNo = Temp_Item.Rows.Count - 1
                                Temp_Item.Rows(iTxnNo)("INV_CNT") = iError
                            End If
                        Next

                    Else

                        Temp_Item.ImportRow(drDtl)
                        Temp_Item.AcceptChanges()

                    End If

                Next
                ldtInvoiceGroup = Temp_Item.Copy()
            Else
                For Each dr2 As DataRow In _PreviewTable.Rows
                    dSum += (IsNullDec(dr2("Payment Amount")))
                Next


            End If


            ' Amounts are zero-padded back to their DataLength, with a leading minus for
            ' negatives, because the splitting stored plain numbers.
            Dim netOutput As Decimal
            For Each dr3 As DataRow In _PreviewTable.Rows

                If Decimal.TryParse(dr3("Payment Amount").ToString, netOutput) Then
                    If netOutput >= 0 Then
                        dr3("Payment Amount") = netOutput.ToString.Trim.PadLeft(TblBankFields("Payment Amount").DataLength, "0")
                    Else
                        netOutput = netOutput * -1
                        dr3("Payment Amount") = "-" & netOutput.ToString.Trim.PadLeft(TblBankFields("Payment Amount").DataLength - 1, "0")
                    End If
                End If

                If Decimal.TryParse(dr3("Invoice Amount").ToString, netOutput) Then
                    If netOutput >= 0 Then
                        dr3("Invoice Amount") = netOutput.ToString.Trim.PadLeft(TblBankFields("Invoice Amount").DataLength, "0")
                    Else
                        netOutput = netOutput * -1
                        dr3("Invoice Amount") = "-" & netOutput.ToString.Trim.PadLeft(TblBankFields("Invoice Amount").DataLength - 1, "0")
                    End If
                End If

            Next

        Catch ex As Exception
            Throw New MagicException("Transaction Splitting Error: " & ex.Message.ToString)
        Finally
            ' All temporary tables are disposed on every exit path.
            If Not Temp_PreviewTable Is Nothing Then
                Temp_PreviewTable.Dispose()
            End If
            Temp_PreviewTable = Nothing

            If Not Temp_Item Is Nothing Then
                Temp_Item.Dispose()
            End If
            Temp_Item = Nothing

            If Not Temp_GrpData Is Nothing Then
                Temp_GrpData.Dispose()
            End If
            Temp_GrpData = Nothing

            dr1 = Nothing
            drGroup = Nothing
            drInvGroup = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Splits over-ceiling amounts into chunks in the same first step as
    ''' Apply_Transaction_Splitting. It then packs each group's invoice rows in a loop bounded by
    ''' the number of ceiling-sized payments the group total needs. Packed rows take their invoice
    ''' total as payment, and the last pending sub-group takes the remaining payment. It rebuilds
    ''' ldtInvoiceGroup and re-pads amounts in the same way, and has no exception handling of its
    ''' own.
    ''' </summary>
    Public Sub Apply_Transaction_Splitting_Old()

        Dim Temp_PreviewTable As DataTable = Nothing
        Dim tempData As DataTable = Nothing
        Dim splitCount As Integer = 0

        Temp_PreviewTable = _PreviewTable.Clone()

        Dim maxPaymentAmount As Double = Val(TblBankFields("Payment Amount").BankSampleValue)

        Dim paidAmount As Double, paidDiffAmount As Double, vInvAmount As Double, brokenAmount As Double, brokenInvAmount As Double
        Dim bConsolidated As Boolean


        If ldtInvoiceGroup.Rows.Count = 1 Then
            bConsolidated = False
        Else
            bConsolidated = True

        End If
        Temp_PreviewTable.Columns.Add("ROW_INDEX")

        Dim x As Integer = 0
        Dim ItemNo As Integer
        Dim drx() As DataRow
        Dim diffAmount As Double
        Dim groupItem As Integer
        Dim Temp_GrpData As DataTable
        Dim iTransCntr As Integer
        Dim netOutput As Decimal
        Dim ctr As Integer
        For Each drSrc As DataRow In _PreviewTable.Rows
            x = x + 1
            Temp_PreviewTable.ImportRow(drSrc)
            Temp_PreviewTable.AcceptChanges()
            ItemNo = Temp_PreviewTable.Rows.Count - 1
            Temp_PreviewTable.Rows(ItemNo)("ROW_INDEX") = CStr(x).PadLeft(10, "0") & "-" & "0".PadLeft(10, "0")

            vInvAmount = IsNullDec(drSrc("Invoice Amount"), 0D)
            brokenInvAmount = 0D

            If vInvAmount > 0 Then
                If vInvAmount > maxPaymentAmount Then
                    splitCount = Math.Ceiling(CDec(vInvAmount / maxPaymentAmount))
                    For ctr = 1 To splitCount
                        If maxPaymentAmount * ctr <= vInvAmount Then
                            brokenAmount = maxPaymentAmount
                            brokenInvAmount += brokenAmount
                        Else
                            brokenAmount = vInvAmount - brokenInvAmount
                        End If
                        If ctr > 1 Then
                            Temp_PreviewTable.ImportRow(drSrc)
                            Temp_PreviewTable.AcceptChanges()
                        End If
                        ItemNo = Temp_PreviewTable.Rows.Count - 1
                        Temp_PreviewTable.Rows(ItemNo)("Invoice Amount") = brokenAmount
                        Temp_PreviewTable.Rows(ItemNo)("ROW_INDEX") = CStr(x).PadLeft(10, "0") & "-" & CStr(ctr).PadLeft(10, "0")
                        If bConsolidated = False Then
                            Temp_PreviewTable.Rows(ItemNo)("Payment Amount") = brokenAmount
                        End If


                    Next

                End If
            End If


            paidAmount = IsNullDec(drSrc("Payment Amount"), 0D)
            brokenInvAmount = 0D


            ''checks for null invoice amount and if payment amount is morethan maximum burst value
            If vInvAmount = 0 Then
                If paidAmount <> 0 Then
                    If paidAmount > maxPaymentAmount Then
                        splitCount = Math.Ceiling(CDec(paidAmount / maxPaymentAmount))
                        For ctr = 1 To splitCount
                            If maxPaymentAmount * ctr <= paidAmount Then
                                brokenAmount = maxPaymentAmount
                                brokenInvAmount += brokenAmount
                            Else
                                brokenAmount = paidAmount - brokenInvAmount

                            End If
                            If ctr > 1 Then
                                Temp_PreviewTable.ImportRow(drSrc)
                                Temp_PreviewTable.AcceptChanges()
                            End If
                            ItemNo = Temp_PreviewTable.Rows.Count - 1
                            Temp_PreviewTable.Rows(ItemNo)("Payment Amount") = brokenAmount

                            Temp_PreviewTable.Rows(ItemNo)("ROW_INDEX") = CStr(x).PadLeft(10, "0") & "-" & CStr(ctr).PadLeft(10, "0")

                        Next
                    End If
                End If
            End If

        Next

        _PreviewTable = Temp_PreviewTable.Copy()
        Temp_PreviewTable.Rows.Clear()
        groupItem = 0

        If ldtInvoiceGroup.Rows.Count = 1 Then
            bConsolidated = False
        Else
            bConsolidated = True

        End If

        Temp_PreviewTable.Columns.Add("GROUP_INDEX")
        _PreviewTable.Columns.Add("GROUP_INDEX")
        Temp_GrpData = _PreviewTable.Clone

        For idx As Integer = 0 To ldtInvoiceGroup.Rows.Count - 1
            Dim sMotherFilter As String = CStr(ldtInvoiceGroup.Rows(idx)("FILTER")).Trim
            drx = _PreviewTable.Select(CStr(ldtInvoiceGroup.Rows(idx)("FILTER_STRING")).Trim, "ROW_INDEX")


            If bConsolidated And CStr(ldtInvoiceGroup.Rows(idx)("FILTER_STRING")) = "" Then
                drx = Nothing
            End If

            If Not drx Is Nothing AndAlso drx.Length > 0 Then

                ' In grouped mode, splitCount is the number of ceiling-sized payments the group
                ' total needs; for example, 2500 under a ceiling of 1000 needs 3. In ungrouped
                ' mode there is one iteration, and each row becomes its own group.
                If bConsolidated Then
                    paidAmount = IsNullDec(drx(0)("Payment Amount"), 0D)
                    paidDiffAmount = IsNullDec(drx(0)("Payment Amount"), 0D)
                    diffAmount = 0R
                    splitCount = Math.Ceiling(CDec(paidAmount / maxPaymentAmount))
                    groupItem += 1
                Else
                    paidAmount = 0
                    diffAmount = 0
                    splitCount = 1
                    groupItem = 0
                End If


                Dim noMoreTransaction As Boolean = False

                For jCtr As Integer = 1 To splitCount
                    noMoreTransaction = False
                    For x = 0 To drx.Length - 1

                        If Not bConsolidated Then
                            paidAmount = IsNullDec(drx(x)("Payment Amount"), 0D)
                            diffAmount = 0
                            groupItem += 1

                        End If

                        vInvAmount = IsNullDec(drx(x)("Invoice Amount"), 0D)

                        ' With a single payment, or a row with no invoice, the row is output
                        ' unchanged under a group index ending in zero, and its invoice is taken
                        ' off the remainder.
                        If splitCount = 1 Or vInvAmount = 0 Then
                            If IsNullCStr(drx(x)("GROUP_INDEX")) = "" Then
                                Temp_PreviewTable.ImportRow(drx(x))
                                Temp_PreviewTable.AcceptChanges()
                                ItemNo = Temp_PreviewTable.Rows.Count - 1

                                Temp_PreviewTable.Rows(ItemNo)("GROUP_INDEX") = CStr(groupItem).PadLeft(10, "0") & "-" & "0".PadLeft(10, "0")
                                drx(x)("GROUP_INDEX") = CStr(groupItem).PadLeft(10, "0") & "-" & "0".PadLeft(10, "0")
                                paidDiffAmount = paidDiffAmount - vInvAmount
                                noMoreTransaction = True

                            End If
                        ElseIf IsNullCStr(drx(x)("GROUP_INDEX")) = "" Then

                            ' Otherwise invoices are packed while their total stays within the
                            ' ceiling. On overflow, the pending rows go out paying their invoice
                            ' total and the pass ends.
                            If diffAmount + vInvAmount <= maxPaymentAmount Then
                                Temp_GrpData.ImportRow(drx(x))
                                Temp_GrpData.AcceptChanges()
                                ItemNo = Temp_GrpData.Rows.Count - 1
                                Temp_GrpData.Rows(ItemNo)("GROUP_INDEX") = CStr(groupItem).PadLeft(10, "0") & "-" & CStr(jCtr).PadLeft(10, "0")
                                drx(x)("GROUP_INDEX") = CStr(groupItem).PadLeft(10, "0") & "-" & CStr(jCtr).PadLeft(10, "0")
                                diffAmount = diffAmount + vInvAmount
                            Else
                                For Each drRow As DataRow In Temp_GrpData.Rows
                                    drRow("Payment Amount") = diffAmount
                                    Temp_PreviewTable.ImportRow(drRow)
                                    Temp_PreviewTable.AcceptChanges()
                                Next
                                paidDiffAmount = paidDiffAmount - diffAmount
                                diffAmount = 0
                                groupItem = groupItem + 1
                                Temp_GrpData.Rows.Clear()

                                noMoreTransaction = True
                                Exit For

                            End If
                        End If
                    Next

                    ' On the last iteration, the pending rows share whatever payment remains;
                    ' earlier iterations output them at their invoice total.
                    If jCtr = splitCount And Temp_GrpData.Rows.Count > 0 Then
                        For Each drRow As DataRow In Temp_GrpData.Rows
                            drRow("Payment Amount") = paidDiffAmount
                            Temp_PreviewTable.ImportRow(drRow)
                            Temp_PreviewTable.AcceptChanges()
                        Next
                        diffAmount = 0
                        paidDiffAmount = 0
                        Temp_GrpData.Rows.Clear()
                        noMoreTransaction = True

                    Else
                        If Temp_GrpData.Rows.Count > 0 And diffAmount <= maxPaymentAmount Then
                            For Each drRow As DataRow In Temp_GrpData.Rows
                                drRow("Payment Amount") = diffAmount
                                Temp_PreviewTable.ImportRow(drRow)
                                Temp_PreviewTable.AcceptChanges()
                            Next
                            paidDiffAmount = paidDiffAmount - diffAmount
                            diffAmount = 0
                            groupItem = groupItem + 1
                            Temp_GrpData.Rows.Clear()
                            noMoreTransaction = True
                        End If

                        ' When payment is left and nothing is pending, the While loop keeps
                        ' packing unplaced rows until the remainder reaches zero.
                        If (Not noMoreTransaction Or noMoreTransaction And jCtr = splitCount) And diffAmount = 0 And Not (paidDiffAmount = 0) Then
                            While paidDiffAmount <> 0
                                For x1 As Integer = 0 To drx.Length - 1
                                    If IsNullCStr(drx(x1)("GROUP_INDEX")) = "" Then
                                        vInvAmount = IsNullDec(drx(x1)("Invoice Amount"), 0D)
                                        If diffAmount + vInvAmount <= maxPaymentAmount Then
                                            Temp_GrpData.ImportRow(drx(x1))
                                            Temp_GrpData.AcceptChanges()
                                            ItemNo = Temp_GrpData.Rows.Count - 1
                                            Temp_GrpData.Rows(ItemNo)("GROUP_INDEX") = CStr(groupItem).PadLeft(10, "0") & "-" & CStr(jCtr).PadLeft(10, "0")
                                            drx(x1)("GROUP_INDEX") = CStr(groupItem).PadLeft(10, "0") & "-" & CStr(jCtr).PadLeft(10, "0")
                                            diffAmount = diffAmount + vInvAmount
                                        Else
                                            For Each drRow As DataRow In Temp_GrpData.Rows
                                                drRow("Payment Amount") = diffAmount
                                                Temp_PreviewTable.ImportRow(drRow)
                                                Temp_PreviewTable.AcceptChanges()
                                            Next
                                            paidDiffAmount = paidDiffAmount - diffAmount
                                            diffAmount = 0
                                            groupItem = groupItem + 1
                                            Temp_GrpData.Rows.Clear()
                                            noMoreTransaction = True
                                            Exit For

                                        End If
                                    End If

                                Next
                                If Temp_GrpData.Rows.Count > 0 Then
                                    For Each drRow As DataRow In Temp_GrpData.Rows
                                        drRow("Payment Amount") = diffAmount
                                        Temp_PreviewTable.ImportRow(drRow)
                                        Temp_PreviewTable.AcceptChanges()
                                    Next
                                    paidDiffAmount = paidDiffAmount - diffAmount
                                    diffAmount = 0
                                    groupItem = groupItem + 1
                                    Temp_GrpData.Rows.Clear()
                                    noMoreTransaction = True
                                End If
                            End While
                        End If

                    End If

                Next

            End If

        Next

        Temp_PreviewTable.DefaultView.Sort = "ROW_INDEX ASC, GROUP_INDEX ASC"
        _PreviewTable = Temp_PreviewTable.DefaultView.ToTable.Copy

        iTransCntr = 0
        Dim drGroup() As DataRow
        Dim sGrpIndex As String
        Dim i As Integer

        ' Rebuilds ldtInvoiceGroup per sub-group as Apply_Transaction_Splitting does, but here
        ' whenever the table exists. INV_CNT is set to the number of rows in any sub-group that
        ' has more than one.
        If Not ldtInvoiceGroup Is Nothing Then
            tempData = ldtInvoiceGroup.Clone
            For Each drLine As DataRow In ldtInvoiceGroup.Rows
                If CStr(drLine("FILTER_STRING")).Trim <> "" Then
                    drGroup = _PreviewTable.Select(CStr(drLine("FILTER_STRING")).Trim, "ROW_INDEX ASC, GROUP_INDEX ASC")

                    sGrpIndex = ""
                    For i = 0 To drGroup.Length - 1
                        If sGrpIndex <> IsNullCStr(drGroup(i)("GROUP_INDEX")).Trim Then
                            iTransCntr = 1
                            sGrpIndex = IsNullCStr(drGroup(i)("GROUP_INDEX")).Trim
                            tempData.ImportRow(drLine)
                            tempData.AcceptChanges()
                            If sGrpIndex <> "" Then
                                ItemNo = tempData.Rows.Count - 1
                                tempData.Rows(ItemNo)("FILTER_STRING") = CStr(tempData.Rows(ItemNo)("FILTER_STRING")) & " AND GROUP_INDEX = '" & sGrpIndex & "'"
                                tempData.Rows(ItemNo)("FILTER") = CStr(tempData.Rows(ItemNo)("FILTER")) & " | " & sGrpIndex
                            End If
                        Else
                            iTransCntr = iTransCntr + 1
                            If sGrpIndex <> "" Then
                                ItemNo = tempData.Rows.Count - 1
                                tempData.Rows(ItemNo)("INV_CNT") = iTransCntr
                            End If
                        End If
                    Next
                Else
                    tempData.ImportRow(drLine)
                    tempData.AcceptChanges()
                End If
            Next
            ldtInvoiceGroup = tempData.Copy()
        End If

        ' Amounts are re-padded to their field lengths as at the end of
        ' Apply_Transaction_Splitting.
        For Each dr2 As DataRow In _PreviewTable.Rows

            If Decimal.TryParse(dr2("Payment Amount").ToString, netOutput) Then
                If netOutput >= 0 Then
                    dr2("Payment Amount") = netOutput.ToString.Trim.PadLeft(TblBankFields("Payment Amount").DataLength, "0")
                Else
                    netOutput = netOutput * -1
                    dr2("Payment Amount") = "-" & netOutput.ToString.Trim.PadLeft(TblBankFields("Payment Amount").DataLength - 1, "0")
                End If
            End If

            If Decimal.TryParse(dr2("Invoice Amount").ToString, netOutput) Then
                If netOutput >= 0 Then
                    dr2("Invoice Amount") = netOutput.ToString.Trim.PadLeft(TblBankFields("Invoice Amount").DataLength, "0")
                Else
                    netOutput = netOutput * -1
                    dr2("Invoice Amount") = "-" & netOutput.ToString.Trim.PadLeft(TblBankFields("Invoice Amount").DataLength - 1, "0")
                End If
            End If

        Next
        If Not Temp_PreviewTable Is Nothing Then
            Temp_PreviewTable.Dispose()
        End If
        Temp_PreviewTable = Nothing

        If Not tempData Is Nothing Then
            tempData.Dispose()
        End If
        tempData = Nothing

    End Sub

    ''' <summary>
    ''' Converts a value to Decimal, returning asDefault for Nothing, blank text, or anything that
    ''' cannot be trimmed or converted, DBNull included. Zero-padded text converts normally, so
    ''' 0000000001500 gives 1500.
    ''' </summary>
    Private Function IsNullDec(ByVal asObject As Object, Optional ByVal asDefault As Decimal = 0) As Decimal

        Dim Result As Decimal = asDefault
        Try
            If Not asObject Is Nothing AndAlso Trim(asObject) <> "" Then
                Result = CType(asObject, Decimal)
            End If
            Return Result
        Catch ex As Exception
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Returns the value as an untrimmed String, or an empty string when it is Nothing, blank, or
    ''' not convertible, such as DBNull.
    ''' </summary>
    Private Function IsNullCStr(ByVal asObject As Object) As String

        Dim Result As String = ""
        Try
            If Not asObject Is Nothing AndAlso Trim(asObject) <> "" Then
                Result = CType(asObject, String)
            End If
            Return Result
        Catch ex As Exception
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Counts the lines the row after iCurrentIndex will write: one D line, plus an addenda, email
    ''' and invoice line for each it has. It returns 0 when the current row is the last, or when
    ''' grouping is on and the next row has an invoice amount, because such a row only continues the
    ''' current block. For example, a next row with segment N, an email and an invoice gives 4.
    ''' </summary>
    Private Function GetNextDetailCount(ByVal drDetails() As DataRow, ByVal iCurrentIndex As Integer, ByVal abGrouped As Boolean) As Integer
        Dim iCount As Integer = 0
        Try
            If iCurrentIndex < drDetails.Length - 1 Then
                Dim drDtls As DataRow = drDetails(iCurrentIndex + 1)
                Dim sInvoice As String = drDtls("Invoice Amount").ToString().Trim()
                If Not abGrouped OrElse IsNullDec(sInvoice, 0) = 0 Then
                    iCount = 1
                    If CStr(drDtls("Segment Code")).ToUpper.Trim = "N" OrElse drDtls("New IC No").ToString.Trim <> "" OrElse drDtls("Old IC No").ToString.Trim <> "" OrElse drDtls("Business Number").ToString.Trim <> "" OrElse drDtls("Police/Army ID/Passport").ToString.Trim <> "" Then
                        iCount += 1
                    End If

                    If CStr(drDtls("Customer Email ID")).Trim <> "" OrElse CStr(drDtls("Payee Email ID")).Trim <> "" Then
                        iCount += 1
                    End If

                    If CStr(drDtls("Invoice Reference")).Trim <> "" OrElse CStr(drDtls("Invoice Description")).Trim <> "" OrElse CStr(drDtls("Invoice Date")).Trim <> "" OrElse IsNullDec(sInvoice, 0) <> 0 Then
                        iCount += 1
                    End If
                End If
            End If
            Return iCount
        Catch ex As Exception
            Return iCount
        End Try
    End Function

End Class
