' Specializes the CWS2 format as CWS2B2 by changing only how tax amounts are written. Each row's
' tax goes to two decimals. The header and trailer totals in the first preview row go to two
' decimals with at least two integer digits.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class CWS2B2_Format
    Inherits CWS2_Format

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "CWS2B2"
        End Get
    End Property

    Public Overloads Shared Function OutputFormatString() As String
        Return "CWS2B2"
    End Function

    Protected Overrides Sub RoundingInvoiceAmount(ByRef row As DataRow)
        row("Tax Amount") = Convert.ToDecimal(row("Tax Amount")).ToString("#0.00")
    End Sub

    Protected Overrides Sub RoundingHeaderAmount(TotalTaxAmount As Decimal)
        ' The total is rounded to even before formatting, so 2.345 becomes "02.34". The "0#"
        ' pattern pads to two integer digits. The table must already have a row 0.
        _PreviewTable.Rows(0)("Total Tax Amount-H") = Math.Round(TotalTaxAmount, 2).ToString("0#.00")
        _PreviewTable.Rows(0)("Total Tax Amount-T") = Math.Round(TotalTaxAmount, 2).ToString("0#.00")
    End Sub
End Class
