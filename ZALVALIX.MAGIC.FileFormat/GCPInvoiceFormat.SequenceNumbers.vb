' Renumbers preview rows group by group, writing transaction, invoice and total-transaction
' sequence numbers into PreviewDataTable through its DefaultView. Groups are the distinct values
' of Grouping Field, or of Group Name when the first row's Grouping Field is blank, and each group
' is walked in RowIndex order. Without consolidation each row is its own transaction; with it,
' rows are packed into transactions by running Invoice Amount against maxAmount, and each
' transaction's first row holds the total in Amount.
Partial Public Class GCPInvoiceFormat : Inherits BaseFileFormat


    ''' <summary>
    ''' Function to regenerate Transaction and Invoice Sequeunce Number
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RegenerateSeqNumbers(ByVal maxAmount As Decimal)
        Dim dv As DataView

        Dim transactionNo As Integer = 0
        Dim invNo As Integer = 0
        Dim grpByFld As String
        Dim dt As DataTable
        Dim sum As Decimal : sum = 0
        Dim index As Integer = 0

        Try
            'Remove any row filters previously set
            PreviewDataTable.DefaultView.RowFilter = String.Empty

            dv = PreviewDataTable.DefaultView
            grpByFld = IIf(PreviewDataTable.Rows(0).Item("Grouping Field").ToString.Trim = String.Empty, "Group Name", "Grouping Field")
            dt = PreviewDataTable.DefaultView.ToTable("TblFiltered", True, grpByFld)
            For Each drGroup As DataRow In dt.Rows
                dv.Sort = "RowIndex ASC"
                ' Apostrophes are doubled so group values containing quotes still form a valid
                ' filter expression.
                dv.RowFilter = String.Format("[{0}] = '{1}'", grpByFld, drGroup(grpByFld).ToString.Trim().Replace("'", "''"))

                transactionNo = 1
                invNo = 1
                sum = 0

                If Not IsConsolidated Then

                    ' Each row gets the next transaction number while the invoice number stays
                    ' 00001, since "0000#" pads to five digits.
                    For indx As Integer = 0 To dv.Count - 1
                        dv(indx).Item("Transaction Sequence Number") = transactionNo.ToString("0000#")
                        dv(indx).Item("I-Transaction Sequence Number") = transactionNo.ToString("0000#")
                        dv(indx).Item("Invoice Sequence Number") = invNo.ToString("0000#")
                        transactionNo += 1
                    Next


                Else

                    For indx As Integer = 0 To dv.Count - 1

                        ' A row seen with invNo 1 opens a transaction, and index keeps it as the
                        ' row that receives the transaction's Amount total.
                        If invNo = 1 Then index = indx

                        dv(indx).Item("Transaction Sequence Number") = transactionNo.ToString("0000#")
                        dv(indx).Item("I-Transaction Sequence Number") = transactionNo.ToString("0000#")
                        dv(indx).Item("Invoice Sequence Number") = invNo.ToString("0000#")
                        sum += Val(dv(indx).Item("Invoice Amount"))

                        invNo += 1

                        'Change to next Transaction instance
                        If sum > maxAmount AndAlso index <> indx Then
                            ' With maxAmount 100 and amounts 60, 50, 30, row 1 pushes the sum to
                            ' 110. It moves to transaction 2 as invoice 1, row 0 gets Amount 60.00
                            ' and the sum restarts at 50. Row 2 then adds 30, and the last-row
                            ' check writes 80.00 to row 1.
                            transactionNo += 1
                            invNo = 1

                            dv(indx).Item("Transaction Sequence Number") = transactionNo.ToString("0000#")
                            dv(indx).Item("I-Transaction Sequence Number") = transactionNo.ToString("0000#")
                            dv(indx).Item("Invoice Sequence Number") = invNo.ToString("0000#")
                            dv(index).Item("Amount") = (sum - CDec(Val(dv(indx).Item("Invoice Amount")))).ToString("#.00")

                            dv(indx).Item("Amount") = dv(indx).Item("Invoice Amount")

                            sum = Val(dv(indx).Item("Invoice Amount"))
                            invNo += 1
                            index = indx
                        ElseIf sum >= maxAmount Then
                            ' Reached when the sum equals maxAmount, or exceeds it on a
                            ' transaction's first row; a new transaction starts only if rows
                            ' remain.
                            dv(index).Item("Amount") = sum.ToString("#.00")

                            If indx < dv.Count - 1 Then transactionNo += 1
                            invNo = 1
                            sum = 0
                        End If
                        If sum <> 0 AndAlso indx = dv.Count - 1 Then
                            dv(index).Item("Amount") = sum.ToString("#.00")
                        End If
                    Next

                End If

                If transactionNo > dv.Count Then transactionNo = dv.Count

                dv(0).Item("Total Transactions") = transactionNo.ToString("0000#")

                'to removed some header fields if consolidated
                If IsConsolidated Then

                    ' Rows that do not open a transaction have columns 3 to 57 blanked.
                    For Each r As System.Data.DataRowView In dv
                        If r.Item("Invoice Sequence Number").ToString <> "00001" Then
                            For i As Integer = 3 To 57
                                r.Item(i) = ""
                            Next
                        End If
                    Next

                End If

            Next

            PreviewDataTable.AcceptChanges()

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            dv = Nothing
            dt = Nothing
        End Try


    End Sub

End Class
