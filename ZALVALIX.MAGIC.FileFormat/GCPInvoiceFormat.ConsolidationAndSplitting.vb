' Consolidates preview rows into grouped transactions and splits transactions whose amount exceeds
' a per-transaction limit. Both steps work on _PreviewTable and on the bank field definitions held
' in TblBankFields. GenerateConsolidatedData builds one row filter per distinct combination of
' group-by values and grouping field, and rewrites every row of each group with a common
' transaction sequence number and total. It then replaces the preview table, rebuilds header,
' trailer and output, and reruns the validations, ending with ConversionValidation.
' Apply_Transaction_Splitting reads the limit from the Amount field's bank sample value, clones
' rows to carry the excess, then renumbers and sorts through DataRowSorting.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions
Imports System.IO

Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat

#Region "Variable Declaration"
#End Region

    ''' <summary>
    ''' Groups the preview rows and rewrites each group as one transaction made of invoice rows. It
    ''' does nothing when no group-by field is given or when the data is already consolidated, so a
    ''' second call leaves the first result in place.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        If GroupByFields.Count = 0 Then Exit Sub

        If Not IsConsolidated Then
            ' When the only group-by field is Consolidate Field, consolidation goes ahead only if
            ' at least one row has a non-blank value there. If every row is blank, IsConsolidated
            ' stays False and the table is left as it was.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
                Dim blnNotEmptyByFields As Boolean = False
                For Each drRecord As DataRow In _PreviewTable.Rows
                    If drRecord("Consolidate Field").ToString.Trim <> String.Empty Then
                        blnNotEmptyByFields = True
                        Exit For
                    End If
                Next

                If Not blnNotEmptyByFields Then
                    IsConsolidated = False
                    Exit Sub
                End If
            End If

            ' Both arrays have at least one element, so with no reference fields FieldArray still
            ' has one row. The next two lines blank that row so the later Trim calls on it do not
            ' meet Nothing.
            Dim GroupByArray(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
            Dim FieldArray(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String

            FieldArray(0, 0) = ""
            FieldArray(0, 1) = ""

            For i = 0 To GroupByFields.Count - 1
                GroupByArray(i) = GroupByFields(i)
            Next

            ' Column 0 of FieldArray holds the text prefixed to a reference field and column 1
            ' holds the reference field name. Reference fields past the end of AppendText get an
            ' empty prefix, e.g. with two reference fields and one append text the second row
            ' becomes an empty prefix and its name.
            For i = 0 To ReferenceFields.Count - 1
                If i < AppendText.Count Then
                    FieldArray(i, 0) = AppendText(i)
                Else
                    FieldArray(i, 0) = ""
                End If
                FieldArray(i, 1) = ReferenceFields(i)
            Next

            Dim strCurrentGroup As String = String.Empty
            Dim lstGroup As New List(Of String)
            Dim totalAmount As Decimal = 0

            ' Get Group By Field Name
            Dim ReferenceFieldValue(44) As String
            Dim CurrencyCode As String = ""
            ' tranSeqNumber counts groups that share a Group Sequence Number, and
            ' CurGroupSeqNumber remembers the value seen for the previous group.
            Dim tranSeqNumber As Integer = 0
            Dim CurGroupSeqNumber As String = ""
            Dim strGroupField As String = ""

            ' Only the first row decides the column: if its Grouping Field is blank, Group Name is
            ' used for every row. An empty preview table makes Rows(0) fail, which ends in the
            ' wrapped exception below.
            Try
                ' Check Column Name
                strGroupField = IIf(_PreviewTable.Rows(0)("Grouping Field").ToString.Trim() = String.Empty, "Group Name", "Grouping Field")

                ' _consolidatedDataView is the preview table's DefaultView, so each group's
                ' RowFilter set below filters the preview table itself.
                _consolidatedDataView = _PreviewTable.DefaultView
                _consolidatedData = New DataTable

                ' Every column is created as String, so amounts and sequence numbers are stored as
                ' text in the consolidated rows and are parsed again wherever arithmetic is
                ' needed.
                For Each data_column As DataColumn In _PreviewTable.Columns
                    _consolidatedData.Columns.Add(data_column.ColumnName, GetType(String))
                Next

                ' Group the records and display it
                For Each data_row As DataRow In _PreviewTable.Rows
                    ' Builds one filter expression per row from its group-by values plus its
                    ' grouping field. Names are escaped by EscapeSpecialCharsForColumnName and
                    ' values by EscapeSingleQuote, and the 1=1 seed is stripped afterwards,
                    ' leaving only the ANDed equalities.
                    strCurrentGroup = "1=1"
                    For Each strByField As String In GroupByArray
                        If Not IsNothingOrEmptyString(strByField) Then strCurrentGroup = String.Format("{0} AND {1} = '{2}'", strCurrentGroup, EscapeSpecialCharsForColumnName(strByField), EscapeSingleQuote(data_row(strByField).ToString))
                    Next

                    strCurrentGroup = String.Format("{0} AND {1} = '{2}'", strCurrentGroup, EscapeSpecialCharsForColumnName(strGroupField), EscapeSingleQuote(data_row(strGroupField).ToString))
                    strCurrentGroup = strCurrentGroup.Replace("1=1 AND ", "")
                    strCurrentGroup = strCurrentGroup.Replace("1=1", "")
                    ' IndexOf keeps each distinct filter once, in the order its first row appears,
                    ' and that order drives the sequence numbering below.
                    If lstGroup.IndexOf(strCurrentGroup) = -1 Then
                        lstGroup.Add(strCurrentGroup)
                    End If
                Next

                ' Names are matched to TblBankFields keys ignoring case and replaced by the key's
                ' own spelling, so later lookups use the defined names. The filters built above
                ' keep the names as they were passed in.
                For imdx As Integer = 0 To GroupByArray.GetUpperBound(0)
                    If GroupByArray(imdx).Trim().Length <> 0 Then
                        For Each sKey As String In TblBankFields.Keys
                            If sKey.ToUpper() = GroupByArray(imdx).ToUpper() Then
                                GroupByArray(imdx) = sKey
                            End If
                        Next
                    End If
                Next

                ' Every group-by name must now match a key exactly, or consolidation stops with an
                ' exception.
                For Each groupName In GroupByArray
                    If Not TblBankFields.ContainsKey(groupName) Then
                        Throw New Exception("Group by field not defined in Master Template")
                    End If
                Next
                For imdx As Integer = 0 To FieldArray.GetUpperBound(0)
                    If FieldArray(imdx, 1).Trim().Length <> 0 Then
                        For Each sKey As String In TblBankFields.Keys
                            If sKey.ToUpper() = FieldArray(imdx, 1).ToUpper() Then
                                FieldArray(imdx, 1) = sKey
                            End If
                        Next
                    End If
                Next
                ' Blank reference names are skipped by this check; any other unmatched name stops
                ' consolidation.
                For imdx As Integer = 0 To FieldArray.GetUpperBound(0)
                    If FieldArray(imdx, 1).Trim().Length <> 0 AndAlso
                        Not TblBankFields.ContainsKey(FieldArray(imdx, 1).ToString()) Then
                        Throw New Exception("Reference field not defined in Master Template")
                    End If
                Next
                ' Each stored filter selects one group from the view, and the filter is cleared
                ' first so the view is reset before the new expression applies. A filter that
                ' matches nothing produces no output rows.
                For Each strGroup As String In lstGroup
                    _consolidatedDataView.RowFilter = String.Empty
                    _consolidatedDataView.RowFilter = strGroup
                    If _consolidatedDataView.Count > 0 Then
                        'Loop to build Reference field before processing
                        For imdx As Integer = 0 To FieldArray.GetUpperBound(0)
                            If FieldArray(imdx, 1) <> "" Then
                                ReferenceFieldValue(imdx) = FieldArray(imdx, 0).ToString
                            End If
                        Next

                        ' The transaction sequence number restarts at 1 whenever the group's first
                        ' row carries a different Group Sequence Number from the previous group;
                        ' otherwise it goes up by one. For example, groups whose Group Sequence
                        ' Numbers come in the order 1, 1, 2 get transaction numbers 1, 2, 1.
                        totalAmount = 0

                        ' Each record within the group
                        'increase transaction sequence number
                        If CurGroupSeqNumber = "" Then
                            tranSeqNumber = 1
                            CurGroupSeqNumber = _consolidatedDataView.Item(0).Item("Group Sequence Number")

                        ElseIf CurGroupSeqNumber <> _consolidatedDataView.Item(0).Item("Group Sequence Number") Then
                            tranSeqNumber = 1
                            CurGroupSeqNumber = _consolidatedDataView.Item(0).Item("Group Sequence Number")
                            totalAmount = 0
                        Else
                            tranSeqNumber = tranSeqNumber + 1
                        End If

                        ' The group's rows are kept here, since negating an amount that is a group
                        ' field moves its row out of the view.
                        Dim groupRows(_consolidatedDataView.Count - 1) As DataRowView
                        ' groupRows holds the group's rows in view order. The output rows are
                        ' built from it, and the unsummed total is read from its first row.
                        _consolidatedDataView.CopyTo(groupRows, 0)
                        For Each dr As DataRowView In _consolidatedDataView

                            ' With the negative payment option, the amount field and each
                            ' non-blank Invoice, TDS, Discount and Net Amount have their sign
                            ' flipped in the preview table itself, before the totals are taken.
                            If _isNegativePaymentOption Then
                                dr.Item(_amountFieldName) = Convert.ToDecimal(dr.Item(_amountFieldName).ToString()) * (-1)

                                If Not (dr.Item("Invoice Amount").ToString().Trim() = String.Empty) Then dr.Item("Invoice Amount") = Convert.ToDecimal(dr.Item("Invoice Amount").ToString()) * (-1)
                                If Not (dr.Item("TDS Amount").ToString().Trim() = String.Empty) Then dr.Item("TDS Amount") = Convert.ToDecimal(dr.Item("TDS Amount").ToString()) * (-1)
                                If Not (dr.Item("Discount Amount").ToString().Trim() = String.Empty) Then dr.Item("Discount Amount") = Convert.ToDecimal(dr.Item("Discount Amount").ToString()) * (-1)
                                If Not (dr.Item("Net Amount").ToString().Trim() = String.Empty) Then dr.Item("Net Amount") = Convert.ToDecimal(dr.Item("Net Amount").ToString()) * (-1)
                            End If

                            ' When sum is checked, the total is the sum of the group's amounts
                            ' read through Val; otherwise it is the first row's amount. For
                            ' example, amounts 100 and 250 give 350 when summed, or 100 when not.
                            If IsCheckedSumAmount Then
                                totalAmount = totalAmount + Convert.ToDecimal(Val(dr.Item(_amountFieldName).ToString))
                            Else
                                totalAmount = Convert.ToDecimal(groupRows(0).Item(_amountFieldName).ToString)
                            End If

                            ' Each non-blank reference field appends this row's value and a comma.
                            ' For example, append text REF: with values A and B gives REF:A,B, at
                            ' this point.
                            For imdx As Integer = 0 To FieldArray.GetUpperBound(0)
                                If FieldArray(imdx, 1).Trim().Length <> 0 Then
                                    ReferenceFieldValue(imdx) = ReferenceFieldValue(imdx) & dr.Item(FieldArray(imdx, 1).ToString) & ","
                                End If
                            Next
                        Next

                        Dim newRow As DataRow

                        ' One output row is written per source row. Bank fields are copied, the
                        ' group's transaction sequence number and total go on every row, and the
                        ' invoice sequence number counts rows within the group. The format 0000#
                        ' pads to five digits, so 7 becomes 00007.
                        For i = 0 To groupRows.Length - 1
                            newRow = _consolidatedData.NewRow()

                            For Each bankField As String In TblBankFields.Keys
                                newRow(bankField) = groupRows(i).Item(bankField)
                            Next

                            newRow("Transaction Sequence Number") = tranSeqNumber.ToString("0000#")
                            newRow("I-Transaction Sequence Number") = tranSeqNumber.ToString("0000#")
                            newRow("TGroup Sequence Number") = newRow("Group Sequence Number")
                            newRow("I-Group Sequence Number") = newRow("Group Sequence Number")
                            newRow("Total Amount") = totalAmount
                            newRow("Amount") = totalAmount
                            newRow("Invoice Sequence Number") = (i + 1).ToString("0000#")

                            ' Only the group's first row receives the joined reference values,
                            ' with the trailing comma cut off. On the other rows, whatever columns
                            ' sit at ordinals 3 to 57 are blanked, including any that were set
                            ' above.
                            If i = 0 Then
                                For idx As Integer = 0 To FieldArray.GetUpperBound(0)
                                    If FieldArray(idx, 1).Trim().Length <> 0 Then
                                        newRow(FieldArray(idx, 1)) = ReferenceFieldValue(idx).Substring(0, ReferenceFieldValue(idx).Length - 1)
                                    End If
                                Next
                            Else
                                For imdx As Integer = 3 To 57
                                    newRow(imdx) = ""
                                Next
                            End If

                            ' Amount and Total Amount are rounded to two decimals only for INR and
                            ' MYR, and only when the amount field is non-blank; e.g. 1234.567
                            ' becomes 1234.57. Other currencies keep the unrounded total.
                            CurrencyCode = groupRows(i).Item("Currency").ToString.ToUpper
                            If Not newRow(_amountFieldName).ToString = String.Empty Then
                                Select Case CurrencyCode
                                    Case "INR"
                                        newRow("Amount") = Math.Round(Convert.ToDecimal(newRow("Amount").ToString()), 2).ToString("###########0.00")
                                        newRow("Total Amount") = Math.Round(Convert.ToDecimal(newRow("Total Amount").ToString()), 2).ToString("###########0.00")
                                    Case "MYR"
                                        newRow("Amount") = Math.Round(Convert.ToDecimal(newRow("Amount").ToString()), 2).ToString("#######0.00")
                                        newRow("Total Amount") = Math.Round(Convert.ToDecimal(newRow("Total Amount").ToString()), 2).ToString("###########0.00")
                                End Select
                            End If

                            _consolidatedData.Rows.Add(newRow)
                        Next
                    End If
                Next

                ' The consolidated record count is the number of distinct group filters, and the
                ' preview table is replaced by a copy of the consolidated rows. If no rows were
                ' produced, the preview table is not replaced.
                If _consolidatedData.Rows.Count > 0 Then
                    _consolidatedRecordCount = lstGroup.Count
                    _PreviewTable.Rows.Clear()
                    _PreviewTable = _consolidatedData.Copy
                Else
                    _consolidatedRecordCount = 0
                End If

                ' IsConsolidated is set before validation runs, so ConversionValidation below
                ' applies its after-conversion rule.
                IsConsolidated = True

                ' Earlier validation errors are discarded. The header, trailer, formatted output
                ' and final output are then rebuilt from the new table before the validations run
                ' in turn.
                ValidationErrors.Clear()

                ' Generate Temp output file after conversion
                GenerateHeader()
                GenerateTrailer()
                FormatOutput()
                GenerateOutputFormat1()

                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()
            Catch ex As Exception
                ' Any failure, including the undefined-field checks above, is rethrown with a
                ' consolidation prefix and the original message. Amounts already negated in the
                ' preview table stay as they are.
                Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks the amount field of every preview row that parses as a decimal. Rows that do not
    ''' parse are skipped but still counted, so record numbers match row positions starting at 1.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()

        Dim decAmountCheck As Decimal = 0
        Dim intRecordNumber As Integer = 0

        For Each dr As DataRow In _PreviewTable.Rows
            ' After consolidation, a zero or negative amount is reported as a validation error
            ' naming the 1-based column and record number, e.g. the third row gives record 3.
            ' Before consolidation it only raises _ErrorAtMandatoryField.
            If Decimal.TryParse(dr(_amountFieldName), decAmountCheck) Then

                ' check if the value > zero
                If IsConsolidated Then   ' after conversion
                    If decAmountCheck <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", intRecordNumber + 1, _amountFieldName), intRecordNumber + 1, True)
                    End If
                Else    ' Before conversion 
                    If decAmountCheck <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' check the maximum size of field
                If dr(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    ' The flag is also raised when the amount's text is longer than the DataLength
                    ' defined for the amount field, e.g. 12 characters against a length of 11.
                    _ErrorAtMandatoryField = True
                End If

            End If
            intRecordNumber += 1
        Next

    End Sub

    ''' <summary>
    ''' Loads the beneficiary bank list into _BeneficiaryBankList and wraps any failure with a
    ''' prefix that names the beneficiary bank file.
    ''' </summary>
    Public Sub ReadBeneficiaryBank()
        Try
            _BeneficiaryBankList = ReadGIROBeneficiaryBank()
        Catch ex As Exception
            Throw New Exception("Error on Beneficiary Bank file : " & ex.Message.ToString)
        End Try
    End Sub

    Public Overrides Sub Apply_Transaction_Splitting()

        ' currTransaction_AmtN is the largest amount a single transaction may carry, and every
        ' comparison and split below is made against it.
        Dim currTransaction_AmtN As Decimal = CDec(TblBankFields("Amount").BankSampleValue)
        Dim tblFiltered As DataTable
        Dim tblPreview As DataTable
        Dim idrTrans As DataRow
        Dim rowsCurrGroup() As DataRow
        Dim rowCurrTransaction() As DataRow
        Dim arrRowIndexes() As String
        Dim intTranCounter As Integer = 0
        Dim currInvoiceTotalAmt_N As Decimal = 0   'Hold the Running Invoice Total Amount
        Dim totalInvoiceAmt_N As Decimal = 0   'Hold the Running Invoice Total Amount
        Dim newTransactionInvoiceAmt_N As Decimal = 0
        Dim totalTransNo_N As Decimal = 0
        Dim currRowIndex_C As String = ""
        Dim strGroupField As String = ""

        Dim isLastZero As Boolean = False

        Try
            tblPreview = PreviewDataTable.DefaultView.Table

            If Not tblPreview.Columns.Contains("RowIndex") Then
                tblPreview.Columns.Add("RowIndex", GetType(Integer))
            End If


            ' RowIndex records each row's current position, so the pipe-separated index lists
            ' built below can address rows through tblPreview.Rows. It is reassigned on every
            ' call.
            intTranCounter = 0
            For Each rowObj As DataRow In tblPreview.Rows
                rowObj("RowIndex") = intTranCounter
                intTranCounter += 1
            Next

            ' Check Column Name
            strGroupField = IIf(_PreviewTable.Rows(0)("Grouping Field").ToString.Trim() = String.Empty, "Group Name", "Grouping Field")

            ' tblFiltered holds the distinct group values. Each value selects its rows, and each
            ' of those rows then finds all rows sharing its I-Group and I-Transaction Sequence
            ' Numbers, which are the invoices of one transaction.
            tblFiltered = _PreviewTable.DefaultView.ToTable("TblFiltered", True, strGroupField)

            For Each drGroup As DataRow In tblFiltered.Rows
                rowsCurrGroup = _PreviewTable.Select(String.Format("[{0}] = '{1}'", strGroupField, EscapeSingleQuote(drGroup(strGroupField).ToString.Trim)))

                For idx = 0 To rowsCurrGroup.Length - 1
                    rowCurrTransaction = _PreviewTable.Select(String.Format("[I-Group Sequence Number] = '{0}' AND [I-Transaction Sequence Number] = '{1}'", _
                                                                            rowsCurrGroup(idx)("I-Group Sequence Number"), rowsCurrGroup(idx)("I-Transaction Sequence Number")))

                    ' The transaction total is the sum of its non-blank invoice amounts, read
                    ' through Val. If that sum is zero, the row's Amount is used instead, and only
                    ' totals above the limit are split.
                    totalInvoiceAmt_N = 0
                    'Get The Invoice Level Amount
                    For j = 0 To rowCurrTransaction.Length - 1
                        If rowCurrTransaction(j)("Invoice Amount").ToString.Trim() <> String.Empty Then
                            totalInvoiceAmt_N += CDec(Val(rowCurrTransaction(j)("Invoice Amount")))
                        End If
                    Next
                    'Invoice Amount is blank, need to take the Amount field to generate data 
                    If totalInvoiceAmt_N = 0 Then
                        totalInvoiceAmt_N = rowsCurrGroup(idx)("Amount")
                    End If
                    '---- transaction splitting --- 
                    If totalInvoiceAmt_N > currTransaction_AmtN Then

                        ' reset value
                        If rowCurrTransaction.Length > 1 Then

                            ' For a transaction with several invoice rows, the invoices are walked
                            ' in order while their RowIndex values and a running invoice total are
                            ' accumulated; e.g. RowIndex 3, 4 and 5 give 3|4|5.
                            currRowIndex_C = ""
                            currInvoiceTotalAmt_N = 0
                            totalTransNo_N = 0
                            ' divide current group based on invoice level
                            For j = 0 To rowCurrTransaction.Length - 1

                                currRowIndex_C += IIf(currRowIndex_C.Trim <> "", "|", "") + rowCurrTransaction(j)("RowIndex").ToString
                                If rowCurrTransaction(j)("Invoice Amount").ToString.Trim() <> String.Empty Then

                                    currInvoiceTotalAmt_N += CDec(Val(rowCurrTransaction(j)("Invoice Amount")))
                                End If

                                If currInvoiceTotalAmt_N > currTransaction_AmtN Then

                                    arrRowIndexes = currRowIndex_C.Split("|"c)

                                    If arrRowIndexes.Length > 1 Then

                                        ' With more than one row in the chunk, the invoice that
                                        ' crossed the limit is taken back out and the remaining
                                        ' total becomes the Amount of the chunk's first row. For
                                        ' example, with limit 1000 and invoices 600, 300 and 250,
                                        ' the sum reaches 1150 at the third invoice, so the first
                                        ' row gets 900.00.
                                        currInvoiceTotalAmt_N -= CDec(Val(rowCurrTransaction(j)("Invoice Amount")))
                                        ' The format #.00 drops the leading zero for values below
                                        ' one, so 0.5 becomes .50, whereas the 0.00 format used
                                        ' elsewhere gives 0.50.
                                        tblPreview.Rows(CInt(arrRowIndexes(0)))("Amount") = currInvoiceTotalAmt_N.ToString("#.00")

                                        ' The crossing invoice and every later row take columns 0
                                        ' to 62 from the transaction's first row. The crossing
                                        ' row's Amount becomes its own invoice amount, 250.00 in
                                        ' the example, and that amount is deducted from the
                                        ' transaction total.
                                        For n = j To rowCurrTransaction.Length - 1
                                            For k = 0 To 62
                                                rowCurrTransaction(n)(k) = rowCurrTransaction(0)(k)
                                            Next

                                            'Update amount field same as Invoice Amt
                                            If n = j Then
                                                totalInvoiceAmt_N -= currInvoiceTotalAmt_N
                                                rowCurrTransaction(n)("Amount") = CDec(Val(rowCurrTransaction(j)("Invoice Amount"))).ToString("#.00")
                                            End If
                                        Next

                                        ' If that single invoice is itself above the limit, extra
                                        ' rows cloned from the first row carry the excess in
                                        ' pieces of at most the limit, and the invoice row is then
                                        ' capped at the limit. With limit 1000 and an invoice of
                                        ' 2300, the clones get 1000.00 and 300.00 and the invoice
                                        ' row gets 1000.00.
                                        If CDec(Val(rowCurrTransaction(j)("Invoice Amount"))) > currTransaction_AmtN Then

                                            Dim remainInvoiceAmt_N As Decimal = CDec(Val(rowCurrTransaction(j)("Invoice Amount"))) - currTransaction_AmtN
                                            Do While remainInvoiceAmt_N > 0
                                                idrTrans = tblPreview.NewRow()
                                                idrTrans.ItemArray = rowCurrTransaction(0).ItemArray
                                                idrTrans("Amount") = Math.Min(remainInvoiceAmt_N, currTransaction_AmtN).ToString("#.00")
                                                idrTrans("Invoice Amount") = idrTrans("Amount")
                                                idrTrans("Transaction Sequence Number") = (CInt(idrTrans("Transaction Sequence Number")) + 1).ToString("0000#")
                                                idrTrans("I-Transaction Sequence Number") = idrTrans("Transaction Sequence Number")
                                                idrTrans("Invoice Sequence Number") = "00001"
                                                tblPreview.Rows.Add(idrTrans)
                                                remainInvoiceAmt_N -= currTransaction_AmtN
                                            Loop

                                            rowCurrTransaction(j)("Amount") = currTransaction_AmtN.ToString("#.00")
                                            rowCurrTransaction(j)("Invoice Amount") = rowCurrTransaction(j)("Amount")
                                            tblPreview.AcceptChanges()

                                        End If

                                        ' The chunk restarts empty after the crossing invoice, so
                                        ' that invoice is not counted in the next chunk's total.
                                        currRowIndex_C = ""
                                        currInvoiceTotalAmt_N = 0

                                    ElseIf arrRowIndexes.Length = 1 Then

                                        ' A chunk holding only the crossing invoice is split on
                                        ' its own. The number of pieces is the running total
                                        ' divided by the limit, rounded up, e.g. 2500 over 1000
                                        ' gives 3, and the loop adds one clone for each piece
                                        ' after the first.
                                        totalTransNo_N = Math.Ceiling(currInvoiceTotalAmt_N / currTransaction_AmtN)

                                        For c As Integer = 1 To CInt(totalTransNo_N - 1)
                                            ' Each pass caps the source row at the limit and
                                            ' clones it. The clone's amount is what remains after
                                            ' taking off one more limit, capped again, so 2500
                                            ' yields pieces of 1000.00, 1000.00 and 500.00.
                                            rowCurrTransaction(j)("Amount") = currTransaction_AmtN.ToString("0.00")

                                            If rowCurrTransaction(j)("Invoice Amount").ToString.Trim() <> "" Then
                                                rowCurrTransaction(j)("Invoice Amount") = currTransaction_AmtN.ToString("0.00")
                                            End If

                                            rowCurrTransaction(j)("Invoice Sequence Number") = "00001"


                                            idrTrans = tblPreview.NewRow()
                                            idrTrans.ItemArray = rowCurrTransaction(j).ItemArray

                                            ' Check Payment ID
                                            If idrTrans(4).ToString = String.Empty OrElse idrTrans(5).ToString = String.Empty OrElse idrTrans(6).ToString = String.Empty Then

                                                For k = 0 To 62
                                                    idrTrans(k) = rowCurrTransaction(0)(k)
                                                Next
                                            End If

                                            currInvoiceTotalAmt_N -= currTransaction_AmtN
                                            idrTrans("Amount") = IIf(currInvoiceTotalAmt_N > currTransaction_AmtN, currTransaction_AmtN.ToString("#.00"), currInvoiceTotalAmt_N.ToString("#.00"))

                                            If idrTrans("Invoice Amount").ToString.Trim <> "" Then
                                                idrTrans("Invoice Amount") = idrTrans("Amount")
                                            End If

                                            idrTrans("Invoice Sequence Number") = "00001"
                                            ' Each clone's transaction sequence is one above the
                                            ' source row's, and its invoice sequence is 00001.
                                            idrTrans("Transaction Sequence Number") = (CInt(idrTrans("Transaction Sequence Number")) + 1).ToString("0000#")
                                            idrTrans("I-Transaction Sequence Number") = idrTrans("Transaction Sequence Number")

                                            newTransactionInvoiceAmt_N = Val(idrTrans("Invoice Amount"))

                                            isLastZero = False
                                            ' A clone whose invoice amount is below the limit has
                                            ' its Amount set from that invoice amount.
                                            If newTransactionInvoiceAmt_N < currTransaction_AmtN Then
                                                idrTrans("Amount") = newTransactionInvoiceAmt_N.ToString("#.00")
                                            End If

                                            tblPreview.Rows.Add(idrTrans)

                                        Next

                                        If (isLastZero = False) Then
                                            totalTransNo_N -= 1
                                        End If

                                        tblPreview.AcceptChanges()

                                    End If

                                    'Reset the Row Index and sum of Invoice Values
                                    currRowIndex_C = ""
                                    currInvoiceTotalAmt_N = 0
                                End If
                            Next
                        Else

                            ' A single-row transaction is split into ceiling(total / limit) rows.
                            ' The original is capped at the limit on the first pass, and each
                            ' clone takes the remainder after one more limit, capped again. For
                            ' example, 2500 with limit 1000 leaves the original at 1000.00 and
                            ' adds rows of 1000.00 and 500.00.
                            totalTransNo_N = Math.Ceiling(totalInvoiceAmt_N / currTransaction_AmtN)

                            For c As Integer = 1 To CInt(totalTransNo_N - 1)
                                idrTrans = tblPreview.NewRow()
                                idrTrans.ItemArray = rowsCurrGroup(idx).ItemArray

                                If c = 1 Then
                                    rowsCurrGroup(idx)("Amount") = currTransaction_AmtN.ToString("0.00")

                                    If rowsCurrGroup(idx)("Invoice Amount").ToString.Trim <> "" Then
                                        rowsCurrGroup(idx)("Invoice Amount") = currTransaction_AmtN.ToString("0.00")
                                    End If

                                End If

                                totalInvoiceAmt_N = totalInvoiceAmt_N - currTransaction_AmtN
                                idrTrans("Amount") = IIf(totalInvoiceAmt_N > currTransaction_AmtN, currTransaction_AmtN.ToString("0.00"), totalInvoiceAmt_N.ToString("0.00"))

                                If idrTrans("Invoice Amount").ToString.Trim <> "" Then
                                    idrTrans("Invoice Amount") = idrTrans("Amount")
                                End If

                                idrTrans("Invoice Sequence Number") = "00001"
                                idrTrans("Transaction Sequence Number") = (CInt(idrTrans("Transaction Sequence Number")) + 1).ToString("0000#")
                                idrTrans("I-Transaction Sequence Number") = idrTrans("Transaction Sequence Number")

                                tblPreview.Rows.Add(idrTrans)

                                ' Each clone raises the transaction sequence of the group's later
                                ' rows by one, keeping them numbered after the rows inserted here.
                                For jdx = (idx + 1) To rowsCurrGroup.Length - 1
                                    rowsCurrGroup(jdx)("Transaction Sequence Number") = (CInt(rowsCurrGroup(jdx)("I-Transaction Sequence Number")) + 1).ToString("0000#")
                                    rowsCurrGroup(jdx)("I-Transaction Sequence Number") = rowsCurrGroup(jdx)("Transaction Sequence Number")
                                Next

                            Next
                            tblPreview.AcceptChanges()

                            totalTransNo_N -= 1
                        End If

                    End If
                Next
            Next

            '---- To sort the data 
            RegenerateSeqNumbers(currTransaction_AmtN)
            ' Added rows sit at the end of the table, so the preview is sorted by I-Group,
            ' I-Transaction and Invoice Sequence Number to place each clone beside its
            ' transaction. As text, the five-digit padding keeps the order numeric, e.g. 00002
            ' before 00010.
            DataRowSorting(PreviewDataTable, "[I-Group Sequence Number], [I-Transaction Sequence Number], [Invoice Sequence Number]", "ASC")
        Catch ex As Exception
            ' Any failure is rethrown as a MagicException prefixed with Transaction Splitting
            ' Error. Rows already added or changed stay in the table.
            Throw New MagicException("Transaction Splitting Error: " & ex.Message.ToString)
        Finally
            tblPreview = Nothing
            tblFiltered = Nothing
            rowsCurrGroup = Nothing
            arrRowIndexes = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Replaces dtable with a new table built from its default view in the given order. Because
    ''' dtable is passed ByRef, the caller's reference ends up on the sorted copy instead of the
    ''' original table being reordered.
    ''' </summary>
    Private Sub DataRowSorting(ByRef dtable As DataTable, ByVal colNames As String, ByVal direction As String)
        Dim dView As DataView
        Try
            ' Clearing the row filter first makes the copy contain every row, not only those
            ' matching a filter left on the default view.
            dtable.DefaultView.RowFilter = String.Empty
            dView = dtable.DefaultView
            ' The direction is appended after the last column only, so with several columns it
            ' applies to that column, and the others sort ascending by default.
            dView.Sort = colNames & " " & direction
            dtable = dView.ToTable

        Finally
            dView = Nothing
        End Try
    End Sub

End Class
