' Checks and finalises the invoice rows held in _PreviewTable, where rows are grouped by I-Group
' Sequence Number and, within a group, by I-Transaction Sequence Number. CalculateRecTotal fills
' the Total Transactions and Total Amount columns and rebuilds the _InvPerTrans per-transaction
' summary. ValidateTotalAmountValues, ValidateDataLength and ValidateMandatoryFields add
' FileFormatError entries to _ValidationErrors, and set _ErrorAtMandatoryField for the errors that
' block. FormatOutput rounds the amount columns and strips whitespace and line breaks. Much of the
' logic branches on GCP_INV_COUNTRY: India checks Net Amount and Malaysia checks Invoice Amount
' against the transaction Amount, and every routine rethrows failures with its own message prefix.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.MasterTemplate
Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat

#Region "Global Variable"
#End Region

    ''' <summary>
    ''' Runs two checks for each transaction. The first is a row-level check of the Total Amount
    ''' format. The second compares the transaction's invoice totals with its Amount, using the
    ''' country rules. Only the first row of each run of equal transaction numbers is examined.
    ''' </summary>
    Private Sub ValidateTotalAmountValues()
        Dim X As Integer = 0
        Dim Err As FileFormatError
        Dim _TblGCPInvoiceConsolidated As DataTable
        Dim dRows() As DataRow
        Dim dv As DataView
        Dim FilterString As String = String.Empty
        Dim tempTransID As String = ""
        Dim dvtotalAmount As Decimal = 0
        Try
            ' Clears any filter left on the default view, such as the last group filter from
            ' CalculateRecTotal, so that the distinct list below covers every row.
            _PreviewTable.DefaultView.RowFilter = String.Empty

            'Read Distinct Group Sequence Number Records
            _TblGCPInvoiceConsolidated = _PreviewTable.DefaultView.ToTable("TblFiltered", _
                                                        True, "Group Sequence Number")

            For Each dr As DataRow In _TblGCPInvoiceConsolidated.Rows
                ' Rows with a blank group number are not validated at all.
                If dr(0).ToString().Trim() <> String.Empty Then
                    dRows = _PreviewTable.Select(String.Format("[I-Group Sequence Number] = '{0}'", dr(0).ToString().Trim()))
                    tempTransID = ""
                    For zz As Integer = 0 To dRows.Length - 1
                        ' Because tempTransID restarts per group, a transaction is checked once
                        ' for each contiguous run. A transaction whose rows are split by another
                        ' transaction is therefore checked again.
                        If tempTransID = String.Empty Or tempTransID <> dRows(zz)("I-Transaction Sequence Number") Then
                            tempTransID = dRows(zz)("I-Transaction Sequence Number").ToString()
                            ' X is the row's position in the whole _PreviewTable, so X + 1 gives
                            ' the 1-based record number used in the messages.
                            X = _PreviewTable.Rows.IndexOf(dRows(zz))
                            'treat each total amt in invoice individually
                            If dRows(zz)("Total Amount").ToString().Trim = String.Empty Then
                            Else
                                ' Val returns 0 for text with no leading number, so a non-numeric
                                ' Total Amount also lands here as "must be greater than zero".
                                If Val(dRows(zz)("Total Amount").ToString) <= 0 Then
                                    Err = New FileFormatError
                                    Err.ColumnName = "Total Amount"
                                    Err.ColumnOrdinalNo = _PreviewTable.Columns("Total Amount").Ordinal + 1
                                    Err.Description = String.Format("Record: {0} Field: 'Total Amount' must be greater than zero.", X + 1)
                                    Err.RecordNo = X + 1
                                    _ValidationErrors.Add(Err)
                                    _ErrorAtMandatoryField = True
                                End If
                                'Validate the Total Amount based on Decimal/Integer length specified.
                                If dRows(zz)("Total Amount").ToString().IndexOf(".") > 0 Then
                                    ' Counts the characters after the first dot. For example,
                                    ' "12345.678" has 3 decimals and fails, while "12345.67"
                                    ' passes.
                                    If dRows(zz)("Total Amount").ToString().Substring(dRows(zz)("Total Amount").ToString().IndexOf(".") + 1).Length > 2 Then
                                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 2-decimal places.", "Record", X + 1, "Total Amount"), X + 1, True)
                                    End If
                                End If

                                ' The position of the dot equals the number of integer characters.
                                ' So "1234567890123.5" (dot at 13) fails. A value with no dot
                                ' returns -1 and is never checked here.
                                If (dRows(zz)("Total Amount").ToString().IndexOf(".") > 12) Then
                                    AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 12-integers.", "Record", X + 1, "Total Amount"), X + 1, True)
                                End If

                            End If
                            'Perform the similar Validation in Dataview Object
                            dv = PreviewDataTable.DefaultView
                            dv.RowFilter = String.Empty
                            ' Narrows the view to the single transaction found above, so dv holds
                            ' all of its invoice rows.
                            FilterString = "[I-Group Sequence Number] = '" & dr(0) & "' AND [I-Transaction Sequence Number] = '" & tempTransID & "'"
                            dv.RowFilter = FilterString
                            dvtotalAmount = 0

                            ' With one row, that row's own values are compared. With several rows,
                            ' the amounts are summed first in the branch further down.
                            If dv.Count = 1 Then
                                ' A row takes part in the totals only if it carries an invoice
                                ' number, description or date. A transaction without these gets no
                                ' amount comparison.
                                If dv(0)("Invoice Number").ToString.Trim <> String.Empty OrElse dv(0)("Invoice Description").ToString.Trim <> String.Empty OrElse dv(0)("Invoice Date").ToString.Trim <> String.Empty Then
                                    If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                        'Validate to check Net Amount is less than zero or not
                                        If Val(dv(0)("Invoice Amount")) > 0 Then
                                            ' India: when Invoice Amount is positive, a negative
                                            ' Net Amount is a blocking error. RecordNo 0 marks it
                                            ' as a group-level error rather than a row error.
                                            If Val(dv(0)("Net Amount")) < 0 Then
                                                Err = New FileFormatError
                                                Err.ColumnName = "Net Amount"
                                                Err.ColumnOrdinalNo = _PreviewTable.Columns("Net Amount").Ordinal + 1
                                                Err.Description = String.Format("Total of 'Net Amount' in Group [" & dv(0)("I-Group Sequence Number") & "] Transaction [" & tempTransID & "] is less than zero.", 0)
                                                Err.RecordNo = 0
                                                _ValidationErrors.Add(Err)
                                                _ErrorAtMandatoryField = True
                                            End If
                                        End If

                                        ' India: the Net Amount must equal the transaction Amount.
                                        ' Val compares numerically, so "100.00" matches "100". A
                                        ' mismatch is reported but does not set
                                        ' _ErrorAtMandatoryField.
                                        If Val(dv(0)("Invoice Amount")) > 0 Then
                                            'Validate to check total of Net amount is matching with transaction Amount or not

                                            If Val(dv(0)("Net Amount")) = Val(dv(0)("Amount")) Then
                                                ' Jumps to the NextStep label at the end of the
                                                ' inner loop body, which moves on to the next row.
                                                GoTo NextStep
                                            End If

                                            Err = New FileFormatError()
                                            Err.ColumnName = "Amount"
                                            Err.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                                            Err.Description = String.Format("Total of 'Net Amount' (" & dv(0)("Invoice Amount") & ") in Group [" & dv(0)("I-Group Sequence Number") & "] Transaction [" & tempTransID & "] does not match with Transaction 'Amount'", 0)
                                            Err.RecordNo = 0
                                            _ValidationErrors.Add(Err)

                                        End If

                                    ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then

                                        ' Malaysia: a blank Invoice Amount skips the comparison
                                        ' entirely.
                                        If dv(0)("Invoice Amount").ToString.Trim.Trim() = String.Empty Then
                                            GoTo NextStep
                                        End If

                                        ' For example, Invoice Amount "250" and Amount "250.00"
                                        ' both give 250 and pass.
                                        If Val(dv(0)("Invoice Amount")) = Val(dv(0)("Amount")) Then
                                            GoTo NextStep
                                        End If

                                        Err = New FileFormatError
                                        Err.ColumnName = "Amount"
                                        Err.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                                        Err.Description = String.Format("Total of 'Invoice Amount' (" & dv(0)("Invoice Amount") & ") in Group [" & dv(0)("I-Group Sequence Number") & "] Transaction [" & tempTransID & "] does not match with Transaction 'Amount'", 0)
                                        Err.RecordNo = 0
                                        _ValidationErrors.Add(Err)
                                        GoTo NextStep
                                    End If
                                End If
                            ElseIf dv.Count > 1 Then

                                ' Several rows share this transaction, so their invoice amounts
                                ' are totalled before comparing. For example, Malaysian invoices
                                ' of 60 and 40 give 100, which must equal the Amount of the first
                                ' row.
                                dvtotalAmount = 0
                                For Each drv As DataRowView In dv
                                    If drv("Invoice Number").ToString.Trim <> String.Empty OrElse drv("Invoice Description").ToString.Trim <> String.Empty OrElse drv("Invoice Date").ToString.Trim <> String.Empty Then
                                        ' IIf evaluates both Val calls but keeps Invoice Amount
                                        ' for Malaysia and Net Amount for every other country.
                                        ' Rows without invoice details add nothing.
                                        dvtotalAmount += CDec(IIf(GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase), Val(drv("Invoice Amount")), Val(drv("Net Amount"))))
                                    End If
                                Next

                                If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                    ' India: a negative total Net Amount for the transaction is a
                                    ' blocking group-level error.
                                    If dvtotalAmount < 0 Then
                                        Err = New FileFormatError
                                        Err.ColumnName = "Net Amount"
                                        Err.ColumnOrdinalNo = _PreviewTable.Columns("Net Amount").Ordinal + 1
                                        Err.Description = String.Format("Total of 'Net Amount' in Group [" & dv(0)("I-Group Sequence Number") & "] Transaction [" & tempTransID & "] is less than zero.", 0)
                                        Err.RecordNo = 0
                                        _ValidationErrors.Add(Err)
                                        _ErrorAtMandatoryField = True
                                    End If
                                    ' A total of zero, such as when no row has invoice details,
                                    ' skips the comparison. A nonzero total is compared with the
                                    ' Decimal sum against the Val of the first row's Amount.
                                    If dvtotalAmount <> 0 Then
                                        If dvtotalAmount = Val(dv(0)("Amount")) Then
                                            GoTo NextStep
                                        End If
                                        Err = New FileFormatError()
                                        Err.ColumnName = "Amount"
                                        Err.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                                        Err.Description = String.Format("Total of 'Net Amount' (" & CStr(dvtotalAmount) & ") in Group [" & dv(0)("I-Group Sequence Number") & "] Transaction [" & tempTransID & "] does not match with Transaction 'Amount'", 0)
                                        Err.RecordNo = 0
                                        _ValidationErrors.Add(Err)

                                    End If

                                ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then

                                    ' Malaysia follows the same rule as India, but the sum is of
                                    ' Invoice Amount and there is no negative-total check.
                                    If dvtotalAmount <> 0 Then
                                        If dvtotalAmount = Val(dv(0)("Amount")) Then
                                            GoTo NextStep
                                        End If
                                        Err = New FileFormatError()
                                        Err.ColumnName = "Amount"
                                        Err.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                                        Err.Description = String.Format("Total of 'Invoice Amount' (" & CStr(dvtotalAmount) & ") in Group [" & dv(0)("I-Group Sequence Number") & "] Transaction [" & tempTransID & "] does not match with Transaction 'Amount'", 0)
                                        Err.RecordNo = 0
                                        _ValidationErrors.Add(Err)
                                    End If
                                End If
                            End If
                        End If
' Target of every GoTo above. It sits inside the inner loop, so control continues with the next
' row of the group.
NextStep:
                    Next
                End If
            Next

        Catch ex As Exception
            ' Any failure, including a missing column, aborts validation as a MagicException
            ' carrying the original message.
            Throw New MagicException("Error encountered in Total Amounts Validation:" & ex.Message)
        Finally
            _TblGCPInvoiceConsolidated = Nothing
            dRows = Nothing
            dv = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For each group, sets Total Transactions and Total Amount on every row and adds one
    ''' _InvPerTrans row per transaction run. Groups are visited by number, from 1 up to the group
    ''' number of the last table row.
    ''' </summary>
    Private Sub CalculateRecTotal()
        Dim totalRecs As Integer = 0
        Dim tempTransID As String = ""
        Dim transRec As Integer = 0
        Dim grpId As Integer = 0
        Dim totalAmount As Decimal = 0.0
        Dim invAmount As Decimal = 0.0, cumulTransCnt As Integer = 0
        Dim transrow As DataRow = Nothing
        ' The first call creates the summary schema. Later calls empty the existing table so that
        ' the summary is rebuilt from scratch.
        If InvPerTrans Is Nothing Then
            _InvPerTrans = New DataTable()
            _InvPerTrans.Columns.Add("GroupID", GetType(System.String))
            _InvPerTrans.Columns.Add("TotalTrans", GetType(System.Int32))
            _InvPerTrans.Columns.Add("TransID", GetType(System.String))
            _InvPerTrans.Columns.Add("TotalInvoices", GetType(System.Int32))
            _InvPerTrans.Columns.Add("CumulativeAmt", GetType(System.Decimal))
            _InvPerTrans.Columns.Add("TransCount", GetType(System.Int32))
        Else
            InvPerTrans.Rows.Clear()
            InvPerTrans.Clear()
        End If

        Dim FilterString As String = String.Empty
        Dim dv As DataView = _PreviewTable.DefaultView
        ' Assumes the last row holds the highest group number. An empty table or a non-numeric
        ' value throws here, because nothing catches it in this method.
        Dim TotalGrps As Integer = Convert.ToInt32(_PreviewTable.Rows(_PreviewTable.Rows.Count - 1)("I-Group Sequence Number").ToString())
        For grpId = 1 To TotalGrps
            ' "0000#" pads to five digits, so group 7 is matched as '00007'. Numbers missing from
            ' the file simply yield an empty view. This leaves the filter set on _PreviewTable's
            ' default view after the loop.
            FilterString = "[I-Group Sequence Number] = '" & grpId.ToString("0000#") & "'"
            dv.RowFilter = FilterString
            If dv.Count <> 0 Then
                totalRecs = 0
                transRec = 0
                ' Seeds the run with the group's first transaction. invAmount starts with that
                ' row's Amount, and cumulTransCnt starts at 1.
                tempTransID = dv(0)("I-Transaction Sequence Number")
                totalAmount = 0
                invAmount = Convert.ToDecimal(Val(dv(0)("Amount").ToString))
                cumulTransCnt = 1
                If dv.Count > 0 Then
                    For Each drv As DataRowView In dv
                        ' Every row receives the transaction number of the group's last row as its
                        ' transaction total.
                        drv("Total Transactions") = dv(dv.Count - 1)("I-Transaction Sequence Number")
                        If IsConsolidated Then
                            ' Consolidated: the Amount of every row is summed and written back
                            ' after the loop. Otherwise, the last row's Total Amount is copied to
                            ' all rows.
                            totalAmount += Val(drv("Amount"))
                        Else
                            drv("Total Amount") = dv(dv.Count - 1)("Total Amount")
                        End If

                        ' When the transaction changes, the finished run is written. dv(totalRecs
                        ' - 1) is the previous row, and transRec is how many rows that run had.
                        If tempTransID <> drv("I-Transaction Sequence Number") Then
                            transrow = _InvPerTrans.NewRow()
                            transrow(0) = dv(totalRecs - 1)("I-Group Sequence Number")
                            transrow(1) = Val(dv(dv.Count - 1)("I-Transaction Sequence Number"))
                            transrow(2) = dv(totalRecs - 1)("I-Transaction Sequence Number")
                            transrow(3) = transRec
                            transrow(4) = invAmount
                            transrow(5) = cumulTransCnt
                            _InvPerTrans.Rows.Add(transrow)
                            _InvPerTrans.AcceptChanges()
                            transRec = 0
                            tempTransID = drv("I-Transaction Sequence Number")
                            cumulTransCnt += 1
                            ' The cumulative amount adds only the first row's Amount of each new
                            ' transaction. For example, transactions 1,1,2 with Amounts 100,100,50
                            ' give CumulativeAmt 100 and then 150.
                            invAmount += Convert.ToDecimal(Val(drv("Amount").ToString))
                        End If
                        transRec += 1
                        totalRecs += 1
                    Next

                End If
                ' Writes the last run, which the loop never closes. In the example above, this
                ' gives TransID 2, TotalInvoices 1, CumulativeAmt 150 and TransCount 2.
                transrow = _InvPerTrans.NewRow()
                transrow(0) = dv(totalRecs - 1)("I-Group Sequence Number")
                transrow(1) = Val(dv(dv.Count - 1)("I-Transaction Sequence Number"))
                transrow(2) = dv(totalRecs - 1)("I-Transaction Sequence Number")
                transrow(3) = transRec
                transrow(4) = invAmount
                transrow(5) = cumulTransCnt
                _InvPerTrans.Rows.Add(transrow)
                _InvPerTrans.AcceptChanges()
                If IsConsolidated Then
                    For Each drv As DataRowView In dv
                        ' "#.00" gives 250 as "250.00", but a zero total as ".00" with no leading
                        ' digit.
                        drv("Total Amount") = totalAmount.ToString("#.00")
                    Next
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Checks every field value against the length set in TblBankFields. Amount fields are measured
    ''' by their numeric value, and other fields by their raw text.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try

            Dim RowNo As Integer = 0
            Dim formatError As FileFormatError
            For Each dr As DataRow In _PreviewTable.Rows
                For Each pair In TblBankFields.Keys
                    ' Fields whose Detail setting is "No" are not length-checked.
                    If "No".Equals(TblBankFields(pair).Detail, StringComparison.InvariantCultureIgnoreCase) Then
                        Continue For
                    End If
                    If pair = "Invoice Amount" OrElse _
                            pair = "TDS Amount" OrElse _
                            pair = "Discount Amount" OrElse _
                            pair = "Net Amount" Then
                        ' For amount fields, the sign and any trailing zeros drop out before
                        ' measuring, and the limit is one less than DataLength. For example, with
                        ' DataLength 10, "-1234567.89" becomes "1234567.89", which is 10
                        ' characters, more than 9, so it fails.
                        If Math.Abs(Val(dr(pair).ToString)).ToString.Length > TblBankFields(pair).DataLength.Value - 1 Then
                            formatError = New FileFormatError
                            formatError.ColumnName = pair
                            ' India reports the column one position further right than other
                            ' countries.
                            If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                formatError.ColumnOrdinalNo = _PreviewTable.Columns(pair).Ordinal + 2
                            Else
                                formatError.ColumnOrdinalNo = _PreviewTable.Columns(pair).Ordinal + 1
                            End If
                            formatError.Description = String.Format(MsgReader.GetString("E09020050"), "Invoice", RowNo + 1, pair, TblBankFields(pair).DataLength.Value - 1)
                            formatError.RecordNo = RowNo + 1
                            _ValidationErrors.Add(formatError)
                            ' Overlong values in fields that IsAutoTrimmable accepts are still
                            ' listed but do not block.
                            If Not IsAutoTrimmable(pair) Then
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    Else
                        ' Measures the untrimmed text, so surrounding spaces count toward the
                        ' length.
                        If dr(pair).ToString().Length > TblBankFields(pair).DataLength.Value Then
                            formatError = New FileFormatError
                            formatError.ColumnName = pair
                            If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                formatError.ColumnOrdinalNo = _PreviewTable.Columns(pair).Ordinal + 2
                            Else
                                formatError.ColumnOrdinalNo = _PreviewTable.Columns(pair).Ordinal + 1
                            End If
                            formatError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", RowNo + 1, pair, TblBankFields(pair).DataLength.Value)
                            formatError.RecordNo = RowNo + 1
                            _ValidationErrors.Add(formatError)
                            If Not IsAutoTrimmable(pair) Then
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next
                RowNo += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    'Minimum interdependency validations are done here
    Protected Overrides Sub ValidateMandatoryFields()

        Try

            ' RowNo counts only the rows that pass the filter below, so record numbers in these
            ' messages can differ from the physical row index.
            Dim RowNo As Integer = 0
            Dim formatError As FileFormatError

            For Each dr As DataRow In _PreviewTable.Rows

                ' A row is checked only if it has a Group Record ID, Group Sequence Number or
                ' Value Date. Fully blank rows are skipped without being counted.
                If (dr("Group Record ID").ToString().Trim() <> String.Empty OrElse _
                   dr("Group Sequence Number").ToString().Trim() <> String.Empty OrElse _
                   dr("Value Date").ToString().Trim() <> String.Empty) Then
                    For Each pair In TblBankFields.Keys

                        'Error due to Null value
                        If TblBankFields(pair).Mandatory _
                           AndAlso IsNothingOrEmptyString(dr(pair).ToString()) Then
                            formatError = New FileFormatError
                            formatError.ColumnName = pair
                            formatError.ColumnOrdinalNo = _PreviewTable.Columns(pair).Ordinal + 1
                            ' A header field is reported as "Header" with RecordNo 0 only on the
                            ' first counted row. On later rows it falls through to the trailer or
                            ' record branch. Trailer errors take the zero-based counter as
                            ' RecordNo.
                            If TblBankFields(pair).Header AndAlso RowNo = 0 Then
                                formatError.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", pair)
                                formatError.RecordNo = RowNo
                            ElseIf TblBankFields(pair).Trailer Then
                                formatError.Description = String.Format(MsgReader.GetString("E09030160"), "Trailer", "", pair)
                                formatError.RecordNo = RowNo
                            Else
                                ' Ordinary detail rows use the 1-based counted record number, and
                                ' any blank mandatory field blocks.
                                formatError.Description = String.Format(MsgReader.GetString("E09030160"), "Record", RowNo + 1, pair)
                                formatError.RecordNo = RowNo + 1
                            End If
                            _ValidationErrors.Add(formatError)
                            _ErrorAtMandatoryField = True
                        End If
                    Next
                    RowNo += 1
                End If
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the preview rows in place. Amounts are rounded to two decimals by currency, then
    ''' every bank field is trimmed and has its line breaks removed.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        'Format output as per Bank Format specifications
        If GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
            ' For Malaysia only, ReadBeneficiaryBank runs before any row is formatted.
            ReadBeneficiaryBank()
        End If
        Dim RowNo As Integer = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                'Amount,TotalAMount
                If TblBankFields.ContainsKey("Currency") Then
                    ' Amounts are formatted only when the table defines Currency and Amount is
                    ' numeric. Currencies other than INR and MYR are left untouched.
                    If dr("Amount").ToString.Trim <> String.Empty And IsNumeric(dr("Amount").ToString.Trim) Then
                        Select Case dr("Currency").ToString.ToUpper
                            Case "INR"
                                ' Math.Round on a Decimal rounds halves to even, so 10.125 becomes
                                ' "10.12" and 10.135 becomes "10.14". The single 0 placeholder
                                ' keeps a leading digit, as in "0.46", and the # count does not
                                ' cap the integer digits.
                                dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString), 2).ToString("###########0.00")
                                ' A blank Total Amount is left as is. A non-numeric value throws
                                ' and ends formatting with the conversion error below.
                                If dr("Total Amount").ToString.Trim <> String.Empty Then
                                    dr("Total Amount") = Math.Round(Convert.ToDecimal(dr("Total Amount").ToString), 2).ToString("###########0.00")
                                End If
                                If dr("Invoice Amount").ToString.Trim <> String.Empty And IsNumeric(dr("Invoice Amount").ToString.Trim) Then
                                    dr("Invoice Amount") = Math.Round(Convert.ToDecimal(dr("Invoice Amount").ToString), 2).ToString("###########0.00")
                                End If
                            Case "MYR"
                                ' MYR uses a shorter pattern, but extra integer digits are still
                                ' printed, so the output matches the INR form.
                                dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString), 2).ToString("#######0.00")
                                If dr("Total Amount").ToString.Trim <> String.Empty Then
                                    dr("Total Amount") = Math.Round(Convert.ToDecimal(dr("Total Amount").ToString), 2).ToString("###########0.00")
                                End If
                                If dr("Invoice Amount").ToString.Trim <> String.Empty And IsNumeric(dr("Invoice Amount").ToString.Trim) Then
                                    dr("Invoice Amount") = Math.Round(Convert.ToDecimal(dr("Invoice Amount").ToString), 2).ToString("#######0.00")
                                End If
                            Case Else

                        End Select
                    End If
                End If

                'Trim the data
                For Each pair In TblBankFields.Keys
                    _PreviewTable.Rows(RowNo)(pair) = _PreviewTable.Rows(RowNo)(pair).ToString.Trim()

                    'Replace external line breaks if any
                    _PreviewTable.Rows(RowNo)(pair) = _PreviewTable.Rows(RowNo)(pair).ToString.Replace(vbCrLf, "")
                    ' Trimming runs first and already removes trailing breaks. These replacements
                    ' remove inner breaks without adding a space, so "a" + CRLF + "b" becomes
                    ' "ab".
                    _PreviewTable.Rows(RowNo)(pair) = _PreviewTable.Rows(RowNo)(pair).ToString.Replace(vbLf, "")
                    _PreviewTable.Rows(RowNo)(pair) = _PreviewTable.Rows(RowNo)(pair).ToString.Replace(vbCr, "")
                    _PreviewTable.Rows(RowNo)(pair) = _PreviewTable.Rows(RowNo)(pair).ToString.Replace(vbCrLf, "")

                Next
                RowNo += 1
            Next
        Catch ex As Exception
            ' Any conversion failure, such as a non-numeric Total Amount, stops formatting at the
            ' current row, and earlier rows keep their new values.
            Throw New Exception("Error on Conversion : " & ex.Message.ToString())
        End Try
    End Sub

End Class
