''' <summary>
''' One line of the iFTS-2 transaction report: a payment (P), withholding tax (W) or invoice (I)
''' record of the preview.
''' </summary>
Public Class iFTSTransaction
    Public Property RecordType As String
    Public Property BeneficiaryName As String
    Public Property AccountNo As String
    Public Property BankCode As String
    Public Property BranchCode As String
    Public Property Reference As String
    Public Property Amount As String
End Class

''' <summary>
''' Builds the lines and record counts of the iFTS-2 transaction report (iFTS2ReportDocument.rdlc)
''' from the preview table. In the multi-line format each preview row is one P, W or I record;
''' in the single-line format each row is a payment that may carry its withholding tax.
''' </summary>
Public Class iFTSTransactionList

    Private _previewTable As DataTable
    Private _isMultiLine As Boolean
    Private _totalPaymentRec As Integer
    Private _totalInvoiceRec As Integer
    Private _totalWHTRec As Integer

    Public Sub New(ByVal previewTable As DataTable, ByVal isMultiLine As Boolean)
        _previewTable = previewTable
        _isMultiLine = isMultiLine
    End Sub

    Public ReadOnly Property TotalPaymentRec() As Integer
        Get
            Return _totalPaymentRec
        End Get
    End Property

    Public ReadOnly Property TotalInvoiceRec() As Integer
        Get
            Return _totalInvoiceRec
        End Get
    End Property

    Public ReadOnly Property TotalWHTRec() As Integer
        Get
            Return _totalWHTRec
        End Get
    End Property

    Public Function GenerateIFTSTransactionList() As List(Of iFTSTransaction)
        Dim lines As New List(Of iFTSTransaction)
        _totalPaymentRec = 0
        _totalInvoiceRec = 0
        _totalWHTRec = 0

        For Each row As DataRow In _previewTable.Rows
            If _isMultiLine Then
                If "P".Equals(Value(row, "Record Type-P"), StringComparison.InvariantCultureIgnoreCase) Then
                    lines.Add(Payment(row))
                ElseIf "W".Equals(Value(row, "Record Type-W"), StringComparison.InvariantCultureIgnoreCase) Then
                    _totalWHTRec += 1
                    lines.Add(New iFTSTransaction With {.RecordType = "W", .BeneficiaryName = Value(row, "Name"), .Reference = Value(row, "W/H Tax No."), _
                                                        .Amount = Value(row, "WHT Amount (1)")})
                ElseIf "I".Equals(Value(row, "Record Type-I"), StringComparison.InvariantCultureIgnoreCase) Then
                    _totalInvoiceRec += 1
                    lines.Add(New iFTSTransaction With {.RecordType = "I", .Reference = Value(row, "Invoice No."), .Amount = Value(row, "Net Amount")})
                End If
            Else
                lines.Add(Payment(row))
                If Value(row, "W/H Tax No.") <> "" Then _totalWHTRec += 1
            End If
        Next
        Return lines
    End Function

    Private Function Payment(ByVal row As DataRow) As iFTSTransaction
        _totalPaymentRec += 1
        Return New iFTSTransaction With {.RecordType = "P", .BeneficiaryName = Value(row, "Beneficiary Name"), .AccountNo = Value(row, "Account No."), _
                                         .BankCode = Value(row, "Bank Code"), .BranchCode = Value(row, "Branch Code"), _
                                         .Reference = Value(row, "W/H Tax No."), .Amount = Value(row, "Gross Amount")}
    End Function

    ''' <summary>
    ''' The trimmed text of the column, or "" where the table has no such column.
    ''' </summary>
    Private Function Value(ByVal row As DataRow, ByVal column As String) As String
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return ""
        Return row(column).ToString.Trim
    End Function

End Class
