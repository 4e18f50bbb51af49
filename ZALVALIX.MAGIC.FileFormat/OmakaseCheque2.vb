' Turns a preview table of cheque rows into pipe-delimited cheque print files. Each row carries
' header, cheque (detail) and invoice columns. Rows that share a non-blank Consolidate Field
' become one cheque with several invoice lines, and rows with a blank one are separate cheques.
' Validate checks header values on the first row and cheque, invoice and amount rules on every
' row; it gathers per-group totals in the Shared _dtCheckTotals table through SetCheckTotals and
' estimates the output line count. GenerateOutputFormat stamps record types, sequence numbers,
' converted amounts and header totals. GenerateHeader builds the header text that GenerateFile
' patches into each file, and GenerateFile splits output into numbered files near a 2500-line
' limit and can encrypt each one.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions
Imports System.IO

''' <summary>
''' Supplies the format-specific hooks of BaseFileFormat for this cheque layout. The column-name
''' arrays below decide which preview columns become header, cheque and invoice fields, and which
''' may be grouped, referenced, edited or auto-trimmed. Most state is Shared, so results of one run
''' stay visible to any later instance in the same process.
''' </summary>
Public Class OmakaseCheque2
    Inherits BaseFileFormat
#Region "Constant Variables"
    ' For every new column that is created, please specify here
    ' 1. Column Name
    ' 2. Format program
    ' 3. Whether column is mandatory or optional
    'change to omakase cheque
    Private Shared _OmakaseChequeOutputFile As String
    ''' <summary>
    ''' One row per non-blank Consolidate Field value, created lazily by SetCheckTotals. Validate
    ''' sets it to Nothing before it starts, and GenerateConsolidatedDataXX sets it to Nothing
    ''' before each filter, so it only ever reflects the latest pass. It is exposed through
    ''' OmakaseChequeTotals.
    ''' </summary>
    Private Shared _dtCheckTotals As System.Data.DataTable
    ''' <summary>
    ''' Column holding the cheque (detail) net amount; AmountFieldName returns it, and the
    ''' consolidation and conversion checks read it by this name.
    ''' </summary>
    Private Shared _amountFieldNameDet As String = "Net Amount-D"
    ''' <summary>
    ''' Column holding the invoice net amount. Consolidation sums it separately from the cheque
    ''' amount, and ConversionValidation checks its length.
    ''' </summary>
    Private Shared _amountFieldNameInv As String = "Net Amount-I"
    ''' <summary>
    ''' GenerateHeader joins these columns of the first row in this order with "|". GenerateFile
    ''' then overwrites positions 6 (No. of Cheque) and 8 (Total Amount) by index, so reordering
    ''' this list changes which header values get patched.
    ''' </summary>
    Private Shared _headerFields() As String = {"File Type-H", "Customer ID", "Payer Name", _
                                                "Settlement A/C No.", "Cheque Printing Date", "Printing Method", _
                                                "No. of Cheque", "Currency-H", "Total Amount", _
                                                "Payer Address", "Reserve 1-H", "Reserve 2-H"}
    ''' <summary>
    ''' Field order of one cheque line in the output file, written by GenerateFile from a single
    ''' preview row.
    ''' </summary>
    Private Shared _detailFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", _
                                                "Cheque Description", "Cheque Type", "Customer Reference", _
                                                "Cheque Date", "Digital Signatures", "Delivery Option", _
                                                "ZALVALIX Printing Location", "Currency-D", "Net Amount-D", _
                                                "Addressee", "Payee Name", "Payee Address", _
                                                "Message to Printing Branch", "Reserve 2-D"}

    ''' <summary>
    ''' Field order of one invoice line in the output file; a row only produces this line when its
    ''' invoice amounts are present.
    ''' </summary>
    Private Shared _invoiceFields() As String = {"File Type-I", "Invoice Sequence No", "Invoice Number", _
                                                "Invoice Date", "Invoice Description", "Invoice Amount", _
                                                "TDS Amount", "Net Amount-I", "Reserve 1-I", "Reserve 2-I"}

    ''' <summary>
    ''' Fields accepted for grouping, returned by ValidGroupByFields. Unlike _editableFields, it
    ''' includes Consolidate Field.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", _
                                                      "Cheque Description", "Cheque Type", "Customer Reference", _
                                                      "Cheque Date", "Digital Signatures", "Delivery Option", _
                                                      "ZALVALIX Printing Location", "Currency-D", "Net Amount-D", _
                                                      "Addressee", "Payee Name", "Payee Address", _
                                                      "Message to Printing Branch", "Reserve 2-D", "Consolidate Field", _
                                                      "File Type-I", "Invoice Sequence No", _
                                                      "Invoice Number", "Invoice Date", "Invoice Description", _
                                                      "Invoice Amount", "TDS Amount", "Net Amount-I", _
                                                      "Reserve 1-I", "Reserve 2-I"}
    ''' <summary>
    ''' Fields accepted as reference fields, returned by ValidReferenceFields; the list matches the
    ''' group-by list.
    ''' </summary>
    Private Shared _validreferenceFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", _
                                                      "Cheque Description", "Cheque Type", "Customer Reference", _
                                                      "Cheque Date", "Digital Signatures", "Delivery Option", _
                                                      "ZALVALIX Printing Location", "Currency-D", "Net Amount-D", _
                                                      "Addressee", "Payee Name", "Payee Address", _
                                                      "Message to Printing Branch", "Reserve 2-D", "Consolidate Field", _
                                                      "File Type-I", "Invoice Sequence No", _
                                                      "Invoice Number", "Invoice Date", "Invoice Description", _
                                                      "Invoice Amount", "TDS Amount", "Net Amount-I", _
                                                      "Reserve 1-I", "Reserve 2-I"}
    ''' <summary>
    ''' Cheque and invoice columns exposed as editable. Header columns and Consolidate Field are
    ''' left out.
    ''' </summary>
    Private Shared _editableFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", _
                                                  "Cheque Description", "Cheque Type", "Customer Reference", _
                                                  "Cheque Date", "Digital Signatures", "Delivery Option", _
                                                  "ZALVALIX Printing Location", "Currency-D", "Net Amount-D", _
                                                  "Addressee", "Payee Name", "Payee Address", _
                                                  "Message to Printing Branch", "Reserve 2-D", _
                                                  "File Type-I", "Invoice Sequence No", _
                                                  "Invoice Number", "Invoice Date", "Invoice Description", _
                                                  "Invoice Amount", "TDS Amount", "Net Amount-I", _
                                                  "Reserve 1-I", "Reserve 2-I"}
    ''' <summary>
    ''' Free-text columns whose over-length values do not set _ErrorAtMandatoryField in
    ''' ValidateDataLength. Validate also replaces non-printable characters in these same four
    ''' columns instead of reporting them.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Cheque Description", "Customer Reference", "Addressee", _
                                                       "Invoice Description"}

    ''' <summary>
    ''' Only stored and returned through SplitFile here; GenerateFile splits files by line count
    ''' regardless of this flag.
    ''' </summary>
    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' Number of files from the last GenerateFile run, 1 when no numbered file was made.
    ''' </summary>
    Private Shared _NumFiles As Integer = 1
    ''' <summary>
    ''' Line count predicted by Validate for the output, counting the header, cheque lines and
    ''' invoice lines.
    ''' </summary>
    Private Shared _OutputFileLineCount As Integer = 0
#End Region

#Region "Public Properties"

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    ''' <summary>
    ''' Gives callers the group totals that Validate or GenerateConsolidatedDataXX built last;
    ''' setting it replaces the Shared table.
    ''' </summary>
    Public Shared Property OmakaseChequeTotals() As System.Data.DataTable
        Get
            Return _dtCheckTotals
        End Get
        Set(ByVal value As System.Data.DataTable)
            _dtCheckTotals = value
        End Set
    End Property

    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    ''' <summary>
    ''' Returns the cheque net amount column; the invoice net amount has its own AmountFieldNameInv
    ''' property.
    ''' </summary>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldNameDet
        End Get
    End Property
    Protected ReadOnly Property AmountFieldNameInv() As String
        Get
            Return _amountFieldNameInv
        End Get
    End Property

    ''' <summary>
    ''' Format name used in messages, such as the one GenerateConsolidatedData throws.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "OMACheque2"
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

    Public Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
    End Property

    Public Shared ReadOnly Property OmakaseChequeOutputFile() As String
        Get
            Return _OmakaseChequeOutputFile
        End Get
    End Property
    Public Shared ReadOnly Property NumFiles() As Integer
        Get
            Return _NumFiles
        End Get
    End Property
    Public Shared ReadOnly Property OutputFileLineCount() As Integer
        Get
            Return _OutputFileLineCount
        End Get
    End Property
#End Region

#Region "Shared Methods"
    'Return the display string for this output format
    Public Shared Function OutputFormatString() As String
        Return "OMACheque2"
    End Function
#End Region

#Region "Methods"
    ' Apply Value Date
    Protected Overrides Sub ApplyValueDate()
        ' Overwrites both date columns on every row with the one value date, so per-row cheque
        ' dates are lost. Formatting uses the enUSCulture formatter with yyyyMMdd, so the 5th of
        ' March becomes a string ending in 0305. Any failure is rethrown as a MagicException with
        ' the original message.
        Dim dr As DataRow
        Try
            For Each dr In _PreviewTable.Rows
                dr("Cheque Date") = ValueDate.ToString("yyyyMMdd", enUSCulture)
                dr("Cheque Printing Date") = ValueDate.ToString("yyyyMMdd", enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ' Generating Output Format
    Protected Overrides Sub GenerateOutputFormat()
        ' Finalises every preview row for output. Rows are processed one Consolidate Field group
        ' at a time. Invoice amounts are derived and converted, then cheque fields are stamped. In
        ' a non-blank group every row takes the first row's cheque fields, so the group prints as
        ' one cheque. Cheque count and total land in header columns of row 0. The counters below
        ' run across all groups.
        Dim dNetAmtTotal As Decimal = 0
        Dim sGrp As String = ""
        Dim dr() As DataRow
        Dim idx As Integer = 0
        Dim bGroup As Boolean
        Dim iChk As Integer = 0
        Dim iInv As Integer = 0
        ' Names the field being converted, for the error messages in the catch blocks. It is
        ' updated just before each conversion that can throw.
        Dim asField As String = "Amount"
        Dim dNetAmt As Decimal
        Dim dInvAmt As Decimal
        Dim dTDSAmt As Decimal
        Dim iHChq As Integer = 0
        Dim iConsol As Integer = 0

        Try
            ' Trims values, pads cheque numbers and clears invoice-less rows, including their
            ' Consolidate Field, before grouping. Grouping below depends on those cleaned values.
            FormatOutput()

            'Check if only 1 group present in the preview file and it's an empty string
            'then do not group records from the Consolidate Field column
            Dim dtGroups As DataTable = _PreviewTable.DefaultView.ToTable("CHECK_GROUPING", True, "Consolidate Field")
            ' ToTable with distinct set to True yields one row per Consolidate Field value. bGroup
            ' only chooses which form of error message the catch blocks use; the grouping loop
            ' runs the same way either way.
            If dtGroups.Rows.Count = 1 AndAlso CStr(dtGroups.Rows(0)("Consolidate Field")).Trim = "" Then
                bGroup = False
            Else
                bGroup = True
            End If


            ' The blank value forms its own group. Rows in it are still handled one by one as
            ' separate cheques through the sGrp = "" branches.
            For idxG As Integer = 0 To dtGroups.Rows.Count - 1

                sGrp = CStr(dtGroups.Rows(idxG)("Consolidate Field")).Trim
                ' Single quotes in the key are doubled for the filter expression, so a key O'Neil
                ' is matched as 'O''Neil'. TRIM makes keys that differ only by surrounding spaces
                ' select the same rows.
                dr = _PreviewTable.Select("TRIM([Consolidate Field]) = '" & sGrp.Replace("'", "''") & "'")

                For idx = 0 To dr.Length - 1
                    ' Running count over all groups, so the record number in error messages is the
                    ' processing position, not the table index.
                    iChk = iChk + 1

                    ' Output the file based on the template headings
                    'MODIFY FOR NON CONSOLIDATED FILE
                    If (dr(idx)("Invoice Amount").ToString.Trim = "" Or dr(idx)("Invoice Amount").ToString.Trim = "0") _
                        And (dr(idx)("TDS Amount").ToString.Trim = "" Or dr(idx)("TDS Amount").ToString.Trim = "0") _
                        And (dr(idx)("Net Amount-I").ToString.Trim = "" Or dr(idx)("Net Amount-I").ToString.Trim = "0") Then


                    Else
                        'INVOICE ROW

                        'set invoice reference
                        If sGrp = "" Then
                            ' A row in the blank group is a cheque with one invoice, so its
                            ' sequence is always I0001. In a group the sequence is the row's
                            ' position within the group, plus one.
                            iInv = 1
                        Else
                            iInv = idx + 1
                        End If

                        dr(idx)("File Type-I") = "INV1"
                        ' Format 000# pads to four digits: 7 gives I0007 and 12345 gives I12345.
                        dr(idx)("Invoice Sequence No") = "I" & iInv.ToString("000#")
                        ' Unparsable or blank amounts count as zero. Values are rounded half away
                        ' from zero to two places, so 10.005 becomes 10.01.
                        If Decimal.TryParse(dr(idx)("Net Amount-I"), dNetAmt) Then
                            dNetAmt = System.Math.Round(dNetAmt, 2, MidpointRounding.AwayFromZero)
                        Else
                            dNetAmt = 0
                        End If
                        If Decimal.TryParse(dr(idx)("Invoice Amount"), dInvAmt) Then
                            dInvAmt = System.Math.Round(dInvAmt, 2, MidpointRounding.AwayFromZero)
                        Else
                            dInvAmt = 0
                        End If
                        If Decimal.TryParse(dr(idx)("TDS Amount"), dTDSAmt) Then
                            dTDSAmt = System.Math.Round(dTDSAmt, 2, MidpointRounding.AwayFromZero)
                        Else
                            dTDSAmt = 0
                        End If

                        ' A zero invoice amount is written back as 0 so the hundredths conversion
                        ' below has a number to convert.
                        If dInvAmt = 0 Then
                            dr(idx)("Invoice Amount") = 0
                        End If

                        'do calc as for check
                        If dNetAmt = 0 Then

                            ' A missing net amount is derived as invoice minus TDS: invoice 1000
                            ' and TDS 100 give 900. When both are zero, the net and invoice
                            ' amounts copy Net Amount-D from the first row of the group.
                            If dInvAmt <> 0 Or dTDSAmt <> 0 Then
                                dInvAmt = dInvAmt - dTDSAmt
                                dr(idx)("Net Amount-I") = dInvAmt
                            Else
                                asField = "Net Amount-D"
                                dr(idx)("Net Amount-I") = dr(0)("Net Amount-D")
                                dr(idx)("Invoice Amount") = dr(0)("Net Amount-D")
                            End If
                        End If

                        ' With no invoice or TDS amount, the invoice amount is set to the net
                        ' amount, so the printed invoice equals its net value.
                        If dInvAmt = 0 And dTDSAmt = 0 Then
                            dr(idx)("Invoice Amount") = dr(idx)("Net Amount-I")
                        End If

                        If dTDSAmt = 0 Then
                            dr(idx)("TDS Amount") = 0
                        End If

                        'Invoice AMOUNT
                        If dr(idx)("Invoice Amount").ToString <> String.Empty Then
                            ' When amounts are not in dollars the raw value is in hundredths:
                            ' 12345 becomes 123.45, and 5 becomes 0.05. The format ###########0.00
                            ' always prints at least one integer digit and two decimals.
                            asField = "Invoice Amount"
                            If Not _DataModel.IsAmountInDollars Then
                                dr(idx)("Invoice Amount") = System.Convert.ToDecimal(dr(idx)("Invoice Amount").ToString) / 100
                            End If
                            dr(idx)("Invoice Amount") = System.Math.Round(System.Convert.ToDecimal(dr(idx)("Invoice Amount").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                        End If

                        If dr(idx)("TDS Amount").ToString <> String.Empty Then
                            ' TDS follows the same hundredths conversion and two-decimal
                            ' formatting as the invoice amount.
                            asField = "TDS Amount"
                            If Not _DataModel.IsAmountInDollars Then
                                dr(idx)("TDS Amount") = System.Convert.ToDecimal(dr(idx)("TDS Amount").ToString) / 100
                            End If
                            dr(idx)("TDS Amount") = System.Math.Round(System.Convert.ToDecimal(dr(idx)("TDS Amount").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                        End If

                        'Invoice NET AMOUNT
                        If dr(idx)("Net Amount-I").ToString <> String.Empty Then
                            ' The invoice net amount follows the same conversion; asField keeps
                            ' its previous value here, so a failure is reported under the last
                            ' field named.
                            If Not _DataModel.IsAmountInDollars Then
                                dr(idx)("Net Amount-I") = System.Convert.ToDecimal(dr(idx)("Net Amount-I").ToString) / 100
                            End If
                            dr(idx)("Net Amount-I") = System.Math.Round(System.Convert.ToDecimal(dr(idx)("Net Amount-I").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                        End If
                    End If

                    ' insert your code to modify the column values
                    'CHECK ROW
                    If sGrp = "" Then

                        ' set check reference
                        iHChq = iHChq + 1

                        ' In the blank group every row is its own cheque: iHChq grows per row,
                        ' giving C0001, C0002 and so on.
                        dr(idx)("File Type-D") = "CHQ1"
                        dr(idx)("Cheque Sequence Number") = "C" & iHChq.ToString("000#")
                        ' Cheque type and currency are fixed for every cheque line regardless of
                        ' the input.
                        dr(idx)("Cheque Type") = "XCHQ"
                        dr(idx)("Currency-D") = "INR"

                        'Detail NET AMOUNT
                        If dr(idx)("Net Amount-D").ToString <> String.Empty Then
                            asField = "Net Amount-D"
                            If Not _DataModel.IsAmountInDollars Then
                                dr(idx)("Net Amount-D") = System.Convert.ToDecimal(dr(idx)("Net Amount-D").ToString) / 100
                            End If

                            ' Converts and formats the cheque amount like the invoice amounts;
                            ' with hundredths input, 3500 becomes 35.00.
                            dr(idx)("Net Amount-D") = System.Math.Round(System.Convert.ToDecimal(dr(idx)("Net Amount-D").ToString), 2, MidpointRounding.AwayFromZero).ToString("############0.00")
                        End If

                        ' default addressee first
                        If dr(idx)("Addressee") = "" Then dr(idx)("Addressee") = dr(idx)("Payee Name")

                        ' The total uses the converted, formatted amount, so the header total is
                        ' in the same units as the printed cheques.
                        If Decimal.TryParse(dr(idx)("Net Amount-D"), dNetAmt) Then
                            dNetAmtTotal += dNetAmt
                        End If
                    Else
                        'FOR CONSOLIDATED
                        If idx = 0 Then
                            ' Counters advance once per group, on its first row. iConsol counts
                            ' non-blank groups and becomes _consolidatedRecordCount.
                            iHChq = iHChq + 1
                            iConsol = iConsol + 1
                        End If

                        'set check reference
                        dr(idx)("File Type-D") = "CHQ1"
                        dr(idx)("Cheque Sequence Number") = "C" & iHChq.ToString("000#")
                        ' dr(0) has already been processed when later rows run, so copying its
                        ' fields gives every row of the group the first row's finished cheque
                        ' values.
                        dr(idx)("Cheque Number") = dr(0)("Cheque Number")
                        dr(idx)("Cheque Description") = dr(0)("Cheque Description")
                        dr(idx)("Cheque Type") = "XCHQ"
                        dr(idx)("Customer Reference") = dr(0)("Customer Reference")
                        dr(idx)("Cheque Date") = dr(0)("Cheque Date")
                        dr(idx)("Digital Signatures") = dr(0)("Digital Signatures")
                        dr(idx)("Delivery Option") = dr(0)("Delivery Option")
                        dr(idx)("ZALVALIX Printing Location") = dr(0)("ZALVALIX Printing Location")
                        dr(idx)("Currency-D") = "INR"

                        Dim dNetAmtD As Decimal = 0
                        ' The group's cheque amount is the Net Amount-D of its first row,
                        ' taken before the hundredths conversion, and every row carries it.
                        ' Example: "3500" is shown as 35.00 when amounts are in hundredths.
                        If idx = 0 Then
                            Decimal.TryParse(dr(0)("Net Amount-D"), dNetAmtD)
                            dr(idx)("Net Amount-D") = dNetAmtD.ToString
                        Else
                            dr(idx)("Net Amount-D") = dr(0)("Net Amount-D")
                        End If

                        'Detail NET AMOUNT
                        If dr(idx)("Net Amount-D").ToString <> String.Empty Then
                            asField = "Net Amount-D"
                            ' Only the first row is divided by 100. Later rows copied dr(0)'s
                            ' value, which is already converted, and dividing again would shrink
                            ' them a hundredfold.
                            If Not _DataModel.IsAmountInDollars AndAlso idx = 0 Then
                                dr(idx)("Net Amount-D") = System.Convert.ToDecimal(dr(idx)("Net Amount-D").ToString) / 100
                            End If
                            dr(idx)("Net Amount-D") = System.Math.Round(System.Convert.ToDecimal(dr(idx)("Net Amount-D").ToString), 2, MidpointRounding.AwayFromZero).ToString("############0.00")
                        End If

                        ' default addressee first
                        If dr(0)("Addressee") = "" Then dr(idx)("Addressee") = dr(0)("Payee Name") Else dr(idx)("Addressee") = dr(0)("Addressee")
                        dr(idx)("Payee Name") = dr(0)("Payee Name")
                        dr(idx)("Payee Address") = dr(0)("Payee Address")
                        dr(idx)("Message to Printing Branch") = dr(0)("Message to Printing Branch")
                        dr(idx)("Reserve 2-D") = dr(0)("Reserve 2-D")
                        dr(idx)("Consolidate Field") = dr(0)("Consolidate Field")

                        ' Only the first row of a group adds to the total, so a cheque split over
                        ' invoice rows is counted once.
                        If idx = 0 Then
                            If Decimal.TryParse(dr(idx)("Net Amount-D"), dNetAmt) Then
                                dNetAmtTotal += dNetAmt
                            End If
                        End If
                    End If
                    ' end change column values
                Next
            Next

            ' modify header
            _PreviewTable.Rows(0)("File Type-H") = "PCP1"
            ' Header values are stored on row 0, which GenerateHeader reads. No. of Cheque is the
            ' number of cheques, not rows: a group of three rows adds one.
            _PreviewTable.Rows(0)("No. of Cheque") = CStr(iHChq)
            _PreviewTable.Rows(0)("Currency-H") = "INR"
            ' Total of all cheque amounts, rounded to two places; GenerateFile later replaces it
            ' with per-file totals.
            _PreviewTable.Rows(0)("Total Amount") = System.Math.Round(dNetAmtTotal, 2, MidpointRounding.AwayFromZero).ToString("############0.00")
            _consolidatedRecordCount = iConsol

        Catch ae As ArithmeticException
            ' Thrown by decimal conversion or arithmetic overflow. For grouped data the message
            ' names the group, otherwise the record counter.
            If bGroup = True Then
                Throw New MagicException(String.Format("Consolidate Field {0}: {1} Field exceeded the maximum limit.", sGrp, asField))
            Else
                Throw New MagicException(String.Format("{0}: {1} Field: '{2}' exceeded the maximum limit.", "Record ", iChk, asField))
            End If
        Catch fe As FormatException
            ' Thrown when Convert.ToDecimal meets non-numeric text; the message mirrors the
            ' overflow one.
            If bGroup = True Then
                Throw New MagicException(String.Format("Consolidate Field {0}: {1} Field is either zero or an invalid numeric value.", sGrp, asField))
            Else
                Throw New MagicException(String.Format("{0}: {1} Field: '{2}' is either zero or an invalid numeric value.", "Record ", iChk, asField))
            End If
        Catch ex As Exception
            ' Any other failure is wrapped as a plain Exception carrying the original message.
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try


    End Sub

    ' Validating Data Length
    Protected Overrides Sub ValidateDataLength()
        ' Checks every preview column with an ordinal of 12 or more against its configured
        ' DataLength, once per row. Each violation adds a FileFormatError with a 1-based record
        ' number.
        Dim lineNumber As Int32 = 0
        Dim ffErr As FileFormatError

        Try
            For Each row As DataRow In _PreviewTable.Rows
                For Each colDef As String In TblBankFields.Keys
                    ' Columns before ordinal 12 are not checked here. Header lengths are checked
                    ' against row 0 in GenerateHeader, and _headerFields has exactly twelve
                    ' entries.
                    If _PreviewTable.Columns(colDef).Ordinal >= 12 Then
                        ' Field length cannot exceed the defined value
                        If row(colDef).ToString.Length > TblBankFields(colDef).DataLength.Value Then
                            ffErr = New FileFormatError
                            With ffErr
                                .ColumnName = colDef
                                ' Error column numbers in this class are the column ordinal plus
                                ' 2.
                                .ColumnOrdinalNo = _PreviewTable.Columns(colDef).Ordinal + 2
                                .Description = String.Format(MsgReader.GetString("E09020050"), "Record", lineNumber + 1, colDef, TblBankFields(colDef).DataLength.Value)
                                .RecordNo = lineNumber + 1
                                _ValidationErrors.Add(ffErr)
                                ' Over-length auto-trimmable fields are reported but do not set
                                ' the mandatory error flag; any other over-length field does.
                                If Not IsAutoTrimmable(colDef) Then _ErrorAtMandatoryField = True
                            End With
                        End If
                    End If
                Next
                lineNumber = lineNumber + 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ' Begin Validate
    Protected Overrides Sub Validate()
        ' Validates header fields on the first row and cheque and invoice rules on every row,
        ' adding errors without stopping. While scanning it also records per-group totals through
        ' SetCheckTotals, gathers holiday printing locations, and counts expected output lines.
        ' After the loop it reports holidays and checks each group's total and size.
        Dim i As Int32 = 0
        Dim dChk As Decimal = 0
        Dim sPymtOpt As String = ""
        Dim bAllValidated As Boolean = True
        Dim bChkAmtValidated As Boolean = True
        Dim sSettBr As String = ""
        Dim dtTmpDate As DateTime

        ' Matches any character other than 0 to 9, so IsMatch returning True means the value is
        ' not all digits, e.g. 1234A678.
        Dim digitsOnly As Regex = New Regex("[^0-9]", RegexOptions.Compiled)

        Dim dNetAmtI As Decimal = 0
        Dim dNetAmtD As Decimal = 0
        Dim dNetAmtX As Decimal = 0
        Dim sPrtMethod As String = ""
        Dim dtChkPrintDate As DateTime
        Dim sBankHol As String = ""

        Dim row As DataRow
        Dim bValidOption As Boolean
        Dim validvalues As String()
        Dim valindex As Integer
        Dim validvalue As String
        Dim dInvAmt As Decimal
        Dim dTDSAmt As Decimal


        Try
            ' Clears the group totals left by an earlier run so groups from this pass start fresh.
            _dtCheckTotals = Nothing
            ' Starts at 1 for the header line; rows and groups add their lines below.
            _OutputFileLineCount = 1
            'validate each row of the DataTable

            For Each row In _PreviewTable.Rows

                ' bAllValidated marks whether this row's cheque and invoice amounts may feed the
                ' group totals. bChkAmtValidated marks whether its invoice amounts are present and
                ' consistent. Both start True for each row.
                bAllValidated = True
                bChkAmtValidated = True
                dNetAmtD = 0
                dNetAmtX = 0



                ' Payment Option - Only apply for first row
                If i = 0 Then
                    ' Header values live on the first row only. sPrtMethod is kept for the per-row
                    ' rules below that depend on the printing method.
                    sPrtMethod = row("Printing Method").ToString.Trim

                    'Omakase Multi-Currency- customer ID Mandatory-
                    'Printing Method is ZALVALIX-BN and bank branch name is in Japanese or empty-> Mandatory
                    If row("Customer ID").ToString.Trim = "" Then
                        ' An empty Customer ID is an error only when the printing method is
                        ' BTMUBN; other methods accept it blank.
                        If sPrtMethod = "BTMUBN" Then
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2, _
                                String.Format(MsgReader.GetString("E09050010"), "Header", "", "Customer ID", "Printing Method is 'BTMUBN'"), i, True)
                        End If
                    Else
                        ' If a value is provided, check if it is single byte and it does not contain 
                        ' 1. Alphabets
                        ' 2. Special Characters. Refer to specs "ZALVALIX 3-byte character" "Chars" sheet like the following characters:#, $, %, *, etc.
                        ' 3. Spaces
                        If digitsOnly.IsMatch(row("Customer ID").ToString) Then
                            ' A Customer ID that is given must be all digits and exactly 8
                            ' characters after trimming; both checks can report on the same value.
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2,
                                    String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), i, True)
                        End If
                        'Omakase Multi-Currency: 8 char only
                        If row("Customer ID").ToString.Trim.Length <> 8 Then
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2,
                                String.Format(MsgReader.GetString("E09050040"), "Header", "", "Customer ID", "8"), i, True)
                        End If

                    End If


                    'Omakase Multi-Currency- Settlement A/C No.- Mandatory
                    'Printing Method is ZALVALIX - BN and bank branch name is in Japanese or empty-> Mandatory
                    ' If a value is provided, check if it is numeric and it does not contain:
                    ' 1. Special Characters. Refer to specs "ZALVALIX 3-byte character" "Chars" sheet like the following 
                    ' characters:#, $, %, *, etc.
                    ' 2. Spaces
                    If row("Settlement A/C No.").ToString.Trim = "" Then
                        ' An empty settlement account is an error only for the BTMUBN method.
                        If sPrtMethod = "BTMUBN" Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2, _
                                    String.Format(MsgReader.GetString("E09050010"), "Header", "", "Settlement A/C No.", "Printing Method is 'BTMUBN'"), i, True)
                        End If
                        ' only if not empty
                    ElseIf row("Settlement A/C No.").ToString.Trim.Length = 19 Then
                        ' A 19-character account is 16 digits followed by a 3-letter currency,
                        ' which must be INR. For example, sixteen digits then INR passes, and
                        ' sixteen digits then USD fails on the currency.
                        sPymtOpt = row("Settlement A/C No.").ToString.Substring(0, 16)
                        If digitsOnly.IsMatch(sPymtOpt) Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2, String.Format("Header: Field: '{0}' is invalid. The first 16 characters must be numeric.", "Settlement A/C No."), i, True)
                        End If

                        sPymtOpt = row("Settlement A/C No.").ToString.Substring(16)
                        If sPymtOpt <> "INR" Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2, String.Format("Header: Field: '{0}' currency is invalid.", "Settlement A/C No."), i, True)
                        End If

                    Else
                        ' Any length other than 19 must be exactly 8 characters; this branch
                        ' checks the length only, not the digits.
                        If row("Settlement A/C No.").ToString.Trim.Length <> 8 Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Settlement A/C No."), i, True)
                        End If

                    End If

                    'Omakase Multi-Currency-Cheque Printing Date- must be equal to or greater than the system date Mandatory
                    'Printing Method is ZALVALIX - BN, and Printing Branch is in Japan and empty-> Mandatory
                    dtChkPrintDate = Nothing
                    ' dtChkPrintDate stays at its default unless a valid, non-past printing date
                    ' is found. Later rows use it for the holiday check and the cheque-date
                    ' comparison.
                    If row("Cheque Printing Date").ToString.Trim = "" Then
                        If sPrtMethod = "BTMUBN" Then
                            AddValidationError("Cheque Printing Date", _PreviewTable.Columns("Cheque Printing Date").Ordinal + 2, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Cheque Printing Date", "Printing Method is 'BTMUBN'"), i, True)
                        End If
                    Else
                        ' The first IsDateDataType call checks the configured format; the second
                        ' obtains the parsed date in dtTmpDate for the comparison.
                        If Not IsDateDataType(row("Cheque Printing Date").ToString, TblBankFields("Cheque Printing Date").DateFormat, False) Then
                            AddValidationError("Cheque Printing Date", _PreviewTable.Columns("Cheque Printing Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030060"), "Header", "", "Cheque Printing Date", TblBankFields("Cheque Printing Date").DateFormat), i, True)
                        ElseIf IsDateDataType(row("Cheque Printing Date").ToString, "", TblBankFields("Cheque Printing Date").DateFormat, dtTmpDate, True) Then
                            'check past date
                            If dtTmpDate < System.DateTime.Today Then
                                ' A printing date earlier than today is rejected and leaves
                                ' dtChkPrintDate unset, so later comparisons against it are
                                ' skipped.
                                AddValidationError("Cheque Printing Date", _PreviewTable.Columns("Cheque Printing Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030070"), "Header", "", "Cheque Printing Date"), i, True)
                            Else
                                'always have a reference
                                dtChkPrintDate = dtTmpDate
                            End If
                        End If
                    End If

                    'Omakase Multi-Currency- Printing Method- Mandatory
                    'Printing Method is ZALVALIX - BN, and Printing Branch is in Japan and empty-> Mandatory
                    'default value
                    If sPrtMethod <> "" Then
                        ' The allowed methods come from the field's DefaultValue as a comma list,
                        ' compared ignoring case. Items are not trimmed, so a list 'A, B' does not
                        ' accept B. With no DefaultValue the method is not checked.
                        bValidOption = False
                        If Not IsNothingOrEmptyString(TblBankFields("Printing Method").DefaultValue) Then
                            validvalues = TblBankFields("Printing Method").DefaultValue.Split(",")
                            For valindex = 0 To validvalues.Length - 1
                                validvalue = validvalues(valindex)
                                If sPrtMethod.Equals(validvalue, StringComparison.InvariantCultureIgnoreCase) Then
                                    bValidOption = True
                                    Exit For
                                End If
                            Next

                            If Not bValidOption Then AddValidationError("Printing Method", _PreviewTable.Columns("Printing Method").Ordinal + 2,
                                String.Format(MsgReader.GetString("E09030100"), "Header", "", "Printing Method"), i, True)
                        End If
                    End If

                    'Omakase Multi-Currency -Total Amount must be greater than zero Mandatory
                    'Printing Method is ZALVALIX - BN, and Printing Branch is in Japan and empty-> Mandatory
                    If row("Total Amount").ToString.IndexOf(".") > 15 Then
                        ' An index of the decimal point above 15 means more than 15 integer
                        ' digits. A value without a point gives -1 and skips this check. Val reads
                        ' the leading number, so non-numeric text counts as 0 and fails the
                        ' greater-than-zero rule.
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 2, _
                                        String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Header", "", "Total Amount", "15"), i, True)
                    ElseIf Val(row("Total Amount").ToString) <= 0 Then
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 2, String.Format(MsgReader.GetString("E09050080"), "Header", "", "Total Amount"), i, True)
                    End If
                End If


                ' check bank holiday for the printing location
                If Not (dtChkPrintDate = Nothing) Then
                    ' The branch lookup repeats only when it differs from the previous row's
                    ' branch, so runs of the same location are checked once.
                    If sSettBr <> GetSettlementBranch(row("ZALVALIX Printing Location").ToString) Then
                        'check enabled bank holiday
                        sSettBr = GetSettlementBranch(row("ZALVALIX Printing Location").ToString)


                        If sSettBr <> "" Then
                            ' Holiday locations are collected as a comma-separated list and
                            ' reported as a single error after the loop.
                            If IsBankHoliday(dtChkPrintDate, sSettBr) Then
                                If sBankHol <> "" Then sBankHol = sBankHol & ", "
                                sBankHol = sBankHol & row("ZALVALIX Printing Location").ToString
                            End If
                        End If

                    End If
                End If
                'Omakase Multi-Currency - Cheque Number - Mandatory
                'Payment Date = Not Empty, IF consolidate field is configured in the GUI essay. OTHERSISE "". Not zero filled
                'Not Zero Filled
                'So that is, When the value of IF condition above is "Not Empty", The value of this colum is also "Mandatory"
                'For each row
                If row("Cheque Number").ToString.Trim <> "" Then
                    ' If a value is provided, check if it is single byte and it does not contain 
                    If digitsOnly.IsMatch(row("Cheque Number").ToString) Then
                        ' A cheque number that is given must be digits only.
                        AddValidationError("Cheque Number", _PreviewTable.Columns("Cheque Number").Ordinal + 2, _
                                    String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Cheque Number"), i + 1, True)
                    End If
                    'Omakase Multi-Currency: 6 char only
                    'For each row
                    If row("Cheque Number").ToString.Trim.Length <> 6 Then
                        ' FormatOutput left-pads shorter numbers to six with zeros, so after it
                        ' runs only longer numbers fail here.
                        AddValidationError("Cheque Number", _PreviewTable.Columns("Cheque Number").Ordinal + 2,
                            String.Format(MsgReader.GetString("E09050040"), "Record", i + 1, "Cheque Number", "6"), i + 1, True)
                    End If
                End If
                'Omakase Multi-Currency: Cheque date must be equal to or greater than the system date.
                'Cheque date must be equal or later than Cheque Printing Date.
                'Edit Status = "Editable"
                'For each row
                If row("Cheque Date").ToString = "" Then
                    'for non-consolidated field
                Else
                    ' The cheque date must be in the configured format, not before today, and not
                    ' before the header's printing date.
                    If Not IsDateDataType(row("Cheque Date").ToString, TblBankFields("Cheque Date").DateFormat, False) Then
                        AddValidationError("Cheque Date", _PreviewTable.Columns("Cheque Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030060"), "Record", i + 1, "Cheque Date", TblBankFields("Cheque Date").DateFormat), i + 1, True)
                    ElseIf IsDateDataType(row("Cheque Date").ToString, "", TblBankFields("Cheque Date").DateFormat, dtTmpDate, True) Then
                        'check past date
                        If dtTmpDate < System.DateTime.Today Then
                            AddValidationError("Cheque Date", _PreviewTable.Columns("Cheque Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030070"), "Record", i + 1, "Cheque Date"), i + 1, True)
                        End If

                        'check printing date
                        If Not (dtChkPrintDate = Nothing) Then
                            ' Checked only when a valid printing date was found on the first row.
                            If dtTmpDate < dtChkPrintDate Then
                                AddValidationError("Cheque Date", _PreviewTable.Columns("Cheque Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030120"), "Record", i + 1, "Cheque Date", "'Cheque Printing Date'"), i + 1, True)

                            End If
                        End If


                    End If
                End If

                'Omakase Multi-Currency - Digital Signatures - Mandatory
                'For each row
                'if delivery option Y
                'if delivery option N. <> CTA and OTC
                If row("Digital Signatures").ToString <> "" Then

                    ' Only Y or N are accepted, matched case-sensitively.
                    If row("Digital Signatures").ToString <> "Y" AndAlso row("Digital Signatures").ToString <> "N" Then
                        AddValidationError("Digital Signatures", _PreviewTable.Columns("Digital Signatures").Ordinal + 2,
                            String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Digital Signatures"), i + 1, True)
                    ElseIf sPrtMethod = "PAYERO" AndAlso row("Digital Signatures").ToString <> "N" Then
                        ' With the PAYERO printing method, a Y is rejected.
                        AddValidationError("Digital Signatures",
                            _PreviewTable.Columns("Digital Signatures").Ordinal + 2,
                            String.Format(MsgReader.GetString("E09050030") + " Value must be 'N' when Printing Method is 'PAYERO'.", "Record", i + 1, "Digital Signatures"), i + 1, True)

                    End If
                End If


                'Omakase Multi-Currency - Delivery Option - Mandatory
                'For each row
                If row("Delivery Option").ToString.Trim = "" Then
                    ' An empty delivery option is an error only for the BTMUBN method.
                    If sPrtMethod = "BTMUBN" Then
                        AddValidationError("Delivery Option", _PreviewTable.Columns("Delivery Option").Ordinal + 2,
                                String.Format(MsgReader.GetString("E09050010"), "Record", i + 1, "Delivery Option", "Printing Method is 'BTMUBN'"), i + 1, True)
                    End If
                Else
                    ' The allowed options come from DefaultValue like the printing method list.
                    ' With no list, bValidOption stays False and the OTC/CTA rule below is not
                    ' applied.
                    bValidOption = False
                    'default value
                    If Not IsNothingOrEmptyString(TblBankFields("Delivery Option").DefaultValue) Then
                        validvalues = TblBankFields("Delivery Option").DefaultValue.Split(",")
                        For valindex = 0 To validvalues.Length - 1
                            validvalue = validvalues(valindex)
                            If row("Delivery Option").ToString.Equals(validvalue, StringComparison.InvariantCultureIgnoreCase) Then
                                bValidOption = True
                                Exit For
                            End If
                        Next

                        If Not bValidOption Then AddValidationError("Delivery Option", _PreviewTable.Columns("Delivery Option").Ordinal + 2,
                            String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Delivery Option"), i + 1, True)
                    End If
                    If bValidOption Then
                        ' When Digital Signatures is N, only OTC or CTA are accepted as the
                        ' delivery option.
                        If row("Digital Signatures").ToString = "N" AndAlso
                            row("Delivery Option").ToString <> "OTC" AndAlso
                            row("Delivery Option").ToString <> "CTA" Then
                            AddValidationError("Delivery Option",
                            _PreviewTable.Columns("Delivery Option").Ordinal + 2,
                            String.Format(MsgReader.GetString("E09050030") + " Value must be 'OTC' or 'CTA' when Digital Signature is 'N'.", "Record", i + 1, "Delivery Option"), i + 1, True)

                        End If
                    End If
                End If

                ' Omakase Multi-Currency (Consolidated and Non-Consolidated) - ZALVALIX Printing Location - 
                'For each row
                If row("ZALVALIX Printing Location").ToString.Trim = "" Then
                    ' An empty printing location is an error only for the BTMUBN method.
                    If sPrtMethod = "BTMUBN" Then
                        AddValidationError("ZALVALIX Printing Location", _PreviewTable.Columns("ZALVALIX Printing Location").Ordinal + 2,
                                String.Format(MsgReader.GetString("E09050010"), "Record", i + 1, "ZALVALIX Printing Location", "Printing Method is 'BTMUBN'"), i + 1, True)
                    End If
                ElseIf GetSettlementBranch(row("ZALVALIX Printing Location").ToString) = "" Then
                    ' A non-empty location must map to a branch through GetSettlementBranch, which
                    ' throws when its configured lists are missing or uneven; Validate's catch
                    ' wraps that.
                    AddValidationError("ZALVALIX Printing Location", _PreviewTable.Columns("ZALVALIX Printing Location").Ordinal + 2,
                        String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "ZALVALIX Printing Location"), i + 1, True)
                End If
                'Omakase Multi-Currency - Net Amount-D - Mandatory
                'For each row
                'Amount must be greater than or equal to add Net Amount-I in all lines. Hard stop.
                If row("Net Amount-D") <> "" Then
                    ' Non-numeric amounts stop the row from feeding group totals.
                    If Not Decimal.TryParse(row("Net Amount-D"), dChk) Then
                        AddValidationError("Net Amount-D", _PreviewTable.Columns("Net Amount-D").Ordinal + 2, _
                                        String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Net Amount-D"), i + 1, True)
                        bAllValidated = False
                    Else
                        ' For unconsolidated data a non-positive amount is reported with False as
                        ' the last argument. Its message elsewhere offers overriding Net Amount-D
                        ' during conversion.
                        If Not IsConsolidated AndAlso Val(row("Net Amount-D").ToString) <= 0 Then
                            'if not consolidated then only
                            AddValidationError("Net Amount-D", _PreviewTable.Columns("Net Amount-D").Ordinal + 2, String.Format(MsgReader.GetString("E09050080"), "Record", i + 1, "Net Amount-D"), i + 1, False)
                            bAllValidated = False
                        End If

                        ' Integer part over 13 digits is rejected: 12345678901234.5 truncates to
                        ' 14 digits.
                        If Decimal.Truncate(dChk).ToString.Length > 13 Then
                            AddValidationError("Net Amount-D", _PreviewTable.Columns("Net Amount-D").Ordinal + 2,
                               String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", i + 1, "Net Amount-D", "13"), i + 1, True)
                            bAllValidated = False
                        End If

                        If dChk <= 0 Then
                            bAllValidated = False
                        End If

                        ' dNetAmtD keeps the parsed amount only when every check passed; otherwise
                        ' 0 goes to the group totals.
                        dNetAmtD = IIf(bAllValidated, dChk, 0)
                    End If
                Else
                    ' An empty cheque amount also excludes the row from group totals.
                    bAllValidated = False
                End If

                ' Field "Addressee"
                If row("Addressee") = "" Then row("Addressee") = row("Payee Name").ToString.Trim

                'Omakase Multi-Currency - Payee Address - Mandatory
                'Condition: This field is mandatory when Delivery Option is "CTP".
                If row("Delivery Option").ToString.Trim = "CTP" Then
                    ' The CTP delivery option requires a payee address.
                    If row("Payee Address").ToString.Trim = "" Then
                        AddValidationError("Payee Address", _PreviewTable.Columns("Payee Address").Ordinal + 2,
                            String.Format(MsgReader.GetString("E09050010"), "Record", i + 1, "Payee Address", "Delivery Option is 'CTP'"), i + 1, True)
                    End If
                End If

                'Omakase Multi-Currency - Invoice Amount - Mandatory
                'Invoice Amount cannot be more than 12 digits (Hard stop)  
                'Invoice Amount must be greater than zero
                'As long as a value is provided for one of these fields then they are all mandatory under the following circumstances
                'Net Amount-I - Mandatory
                'Condition: As long as a value is provided for one of these fields then they are all mandatory.
                ' TDS Amount - Mandatory
                '  Condition: As long as a value is provided for one of these fields then they are all mandatory.
                'Net Amount-I must be greater than zero
                '(Invoice Amount  -  TDS Amount = Net Amount-I). This should be validated for 
                'consolidated and non-consolidated cheque.
                'If consolidated, Net Amount-I in all lines must add to equal Net Amount-D. 
                'During conversion.
                If (row("Invoice Amount").ToString.Trim = "" Or row("Invoice Amount").ToString.Trim = "0") _
                    And (row("TDS Amount").ToString.Trim = "" Or row("TDS Amount").ToString.Trim = "0") _
                    And (row("Net Amount-I").ToString.Trim = "" Or row("Net Amount-I").ToString.Trim = "0") Then
                    ' With no invoice values the row prints only a cheque line, so an ungrouped
                    ' row adds one line; grouped rows are counted through _dtCheckTotals.
                    bChkAmtValidated = False

                    ' if group and group field is empty string count 
                    If row("Consolidate Field").ToString.Trim = "" Then _OutputFileLineCount = _OutputFileLineCount + 1
                Else
                    'a value is present
                    '1. Invoice Amount: if present, then must be pos numeric
                    '2. TDS Amount: if present, then must be pos numeric
                    '3. Net Amount-I: if present, then must be pos numeric
                    'Invoice Date
                    'not mandatory

                    ' If present, validate as date
                    If row("Invoice Date").ToString <> "" AndAlso
                      Not IsDateDataType(row("Invoice Date").ToString, TblBankFields("Invoice Date").DateFormat, False) Then

                        ' Invoice Date is optional, but a value must match the configured format.
                        AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09030060"), "Record", i + 1, "Invoice Date", TblBankFields("Invoice Date").DateFormat), i + 1, True)

                    End If

                    If row("Invoice Amount").ToString.Trim <> "" Then
                        ' A present invoice amount must be numeric; failure marks the invoice
                        ' amounts unusable.
                        If Not Decimal.TryParse(row("Invoice Amount"), dChk) Then
                            AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 2, _
                                        String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Invoice Amount"), i + 1, True)
                            bChkAmtValidated = False
                        Else

                            ' The integer digits are counted from the text before the point:
                            ' 1234567890123.00 has 13 and fails the 12-digit limit.
                            If dChk.ToString.IndexOf(".") > 0 AndAlso dChk.ToString.Substring(0, dChk.ToString.IndexOf(".")).Length > 12 Then
                                AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", i + 1, "Invoice Amount", "12"), i + 1, True)
                                bChkAmtValidated = False
                            End If

                            dNetAmtI = dChk
                            ' A zero invoice amount is accepted only when Net Amount-I parses to a
                            ' non-zero value.
                            If dNetAmtI = 0 Then
                                ' Invoice Amount must be <> zero
                                If Decimal.TryParse(row("Net Amount-I"), dNetAmtX) Then
                                    If dNetAmtX = 0 Then
                                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 2, _
                                                String.Format(MsgReader.GetString("E09030190"), "Record", i + 1, "Invoice Amount", "12"), i + 1, True)
                                        bChkAmtValidated = False
                                    End If
                                Else
                                    AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 2, _
                                        String.Format(MsgReader.GetString("E09030190"), "Record", i + 1, "Invoice Amount", "12"), i + 1, True)
                                    bChkAmtValidated = False
                                End If
                            End If
                        End If
                    End If

                    ' All fields must be valid positive numeric if value present
                    ' Since we know that one value is present, we will check that this value is a valid numeric
                    ' and >0

                    'Net amount D is checked above with separate logic

                    dTDSAmt = 0
                    'If a TDS value is provided, validate for positive numeric and max 12 integers

                    If row("TDS Amount").ToString.Trim <> "" Then
                        ' TDS must be numeric with at most 12 integer digits; only then is it kept
                        ' in dTDSAmt.
                        If Not Decimal.TryParse(row("TDS Amount"), dNetAmtX) Then
                            AddValidationError("TDS Amount", _PreviewTable.Columns("TDS Amount").Ordinal + 2, _
                                        String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "TDS Amount"), i + 1, True)
                            bChkAmtValidated = False
                        Else
                            If Decimal.Truncate(dNetAmtX).ToString.Length > 12 Then
                                AddValidationError("TDS Amount", _PreviewTable.Columns("TDS Amount").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", i + 1, "TDS Amount", "12"), i + 1, True)
                                bChkAmtValidated = False
                            Else
                                ' dTDSAmt is read again when Net Amount-I is empty, to decide
                                ' whether anything is left to derive it from.
                                dTDSAmt = dNetAmtX
                            End If
                        End If
                    End If


                    'If a Net amount I value is provided, validate for positive numeric and max 12 integer and <>0
                    If row("Net Amount-I").ToString.Trim <> "" Then
                        ' Net Amount-I follows the same numeric and 12-digit rules as the invoice
                        ' amount.
                        If Not Decimal.TryParse(row("Net Amount-I"), dNetAmtX) Then
                            AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2, _
                                        String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Net Amount-I"), i + 1, True)
                            bChkAmtValidated = False
                        Else
                            If dNetAmtX.ToString.IndexOf(".") > 0 AndAlso dNetAmtX.ToString.Substring(0, dNetAmtX.ToString.IndexOf(".")).Length > 12 Then
                                AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2,
                                   String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", i + 1, "Net Amount-I", "12"), i + 1, True)
                                bChkAmtValidated = False
                            End If

                            dNetAmtI = dNetAmtX
                            ' A zero net amount is allowed only with a non-zero, numeric invoice
                            ' amount.
                            If dNetAmtI = 0 Then
                                ' at this stage Invoice Amount should be already validated as not zero.
                                ' we will check if numerical though just in case there is a change
                                If Decimal.TryParse(row("Invoice Amount"), dNetAmtX) Then
                                    If dNetAmtX = 0 Then
                                        AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2, _
                                            String.Format("Record: {0} Field: '{1}' cannot be zero.", i + 1, "Net Amount-I"), i + 1, True)
                                        bChkAmtValidated = False
                                    End If
                                Else
                                    ' Invoice amount not numeric
                                    AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2, _
                                            String.Format("Record: {0} Field: '{1}' cannot be zero.", i + 1, "Net Amount-I"), i + 1, True)
                                    bChkAmtValidated = False

                                End If
                            End If

                        End If
                    Else
                        ' Net amount I is empty
                        If Decimal.TryParse(row("Invoice Amount"), dInvAmt) Then
                            ' If Net amt I is empty and Invoice amt is zero then we will add an error
                            ' Do not do any validattion here if Invoice Amount is not valid
                            If dTDSAmt = 0 And dInvAmt = 0 Then
                                ' With Net Amount-I empty it can only be derived, so both invoice
                                ' and TDS being zero, or a non-numeric invoice amount, is an
                                ' error.
                                AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2, _
                                    String.Format(MsgReader.GetString("E09030190"), "Record", i + 1, "Net Amount-I"), i + 1, True)
                                bChkAmtValidated = False
                            End If
                        Else
                            'must add an error if invoice amt is empty
                            AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2, _
                                String.Format(MsgReader.GetString("E09030190"), "Record", i + 1, "Net Amount-I"), i + 1, True)
                            bChkAmtValidated = False
                        End If


                    End If

                    ' Runs only when all invoice checks passed. It re-parses the three amounts,
                    ' rounded to two places, and compares invoice minus TDS with the net amount.
                    If bChkAmtValidated Then
                        'validate that Inv-TDS = NetI
                        If Decimal.TryParse(row("Net Amount-I"), dNetAmtI) Then
                            dNetAmtI = System.Math.Round(dNetAmtI, 2, MidpointRounding.AwayFromZero)
                        Else
                            dNetAmtI = 0
                        End If

                        If Decimal.TryParse(row("Invoice Amount"), dInvAmt) Then
                            dInvAmt = System.Math.Round(dInvAmt, 2, MidpointRounding.AwayFromZero)
                        Else
                            dInvAmt = 0
                        End If

                        If Decimal.TryParse(row("TDS Amount"), dTDSAmt) Then
                            dTDSAmt = System.Math.Round(dTDSAmt, 2, MidpointRounding.AwayFromZero)
                        Else
                            dTDSAmt = 0
                        End If

                        dInvAmt = dInvAmt - dTDSAmt

                        ' Compared only when both sides are non-zero: invoice 1000, TDS 150 and
                        ' net 800 fail because 850 differs from 800.
                        If dInvAmt <> 0 AndAlso dNetAmtI <> 0 AndAlso dInvAmt <> dNetAmtI Then
                            AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2, _
                            String.Format("Record: {0} Field: '{1}' must be equal to Invoice Amount - TDS Amount.", i + 1, "Net Amount-I"), i + 1, True)
                        End If

                        If dNetAmtI = 0 Then
                            ' A zero or missing net amount is filled with invoice minus TDS, so
                            ' later totals see the derived value.
                            row("Net Amount-I") = dInvAmt
                        End If

                        ' The row's final net amount feeds the group totals and the cheque
                        ' comparison below.
                        dNetAmtX = row("Net Amount-I")
                    Else
                        ' Failed invoice checks contribute zero and mark the row as unusable for
                        ' group validation.
                        dNetAmtX = 0
                        bAllValidated = False
                    End If


                    ' An ungrouped row with an invoice prints a cheque line and an invoice line,
                    ' so it adds two.
                    If row("Consolidate Field").ToString.Trim = "" Then _OutputFileLineCount = _OutputFileLineCount + 2

                End If


                ' Insert check totals
                ' if grouped, collect data only if Net Amount-D, Net Amount-I and Net Amount-X were validated
                ' if Non Consolidated, validate for Net Amount-D = Net amount-I

                ' we can only tell that a record is consolidated after validating the Consolidate Field contains the same value as above record
                ' We will check this only after we get all the fields individually validated i.e. at the end here

                If row("Consolidate Field").ToString.Trim <> "" Then
                    ' Grouped rows are added to _dtCheckTotals with their 1-based row number. The
                    ' group's own checks run after the loop, once every row of the group is known.
                    SetCheckTotals(row("Consolidate Field").ToString.Trim, i + 1, bAllValidated, dNetAmtD, dNetAmtX)
                Else
                    If bChkAmtValidated Then
                        ' An ungrouped cheque must equal its single invoice's net amount, e.g. 900
                        ' and 900. The error uses False as the last argument, like other amount
                        ' mismatches that can be overridden during conversion.
                        If dNetAmtD <> dNetAmtX Then
                            AddValidationError("Net Amount-D", _PreviewTable.Columns("Net Amount-D").Ordinal + 2,
                                String.Format("Record: {0} Field: '{1}' must be equal to Net Amount-I. Please correct the Amounts or Override 'Net Amount-D' during Conversion.", i + 1, "Net Amount-D"),
                                i + 1, False)

                        End If
                    End If
                End If
                ' replace invalid character for text fields
                For Each colField As String In TblBankFields.Keys
                    ' Header values are only meaningful on the first row, so header columns are
                    ' skipped on later rows.
                    If i > 0 AndAlso TblBankFields(colField).Header Then Continue For
                    ' The four free-text columns have non-printable characters replaced instead of
                    ' being reported.
                    If colField.ToUpper = "CHEQUE DESCRIPTION" OrElse
                        colField.ToUpper = "CUSTOMER REFERENCE" OrElse
                        colField.ToUpper = "ADDRESSEE" OrElse
                        colField.ToUpper = "INVOICE DESCRIPTION" Then

                        'only replace char in auto-trim fields
                        If ContainsNonPrintableChar(row(colField).ToString.Trim) Then

                            row(colField) = ReplacePrintableChar(row(colField).ToString)
                        End If
                    Else

                        ' In every other column a non-printable character is an error; header
                        ' errors use record 0 and others the 1-based row.
                        If ContainsNonPrintableChar(row(colField).ToString.Trim) Then
                            Dim ffError As New FileFormatError()
                            With ffError
                                .ColumnName = colField
                                .ColumnOrdinalNo = _PreviewTable.Columns(colField).Ordinal + 2
                                If TblBankFields(colField).Header Then
                                    .Description = String.Format("Header: {0} Field: '{1}' contains non-single byte characters.",
                                                                                             "", colField)
                                    .RecordNo = 0
                                Else
                                    .Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.",
                                                                                             i + 1, colField)
                                    .RecordNo = i + 1
                                End If


                                'set error if not null or emptry string
                                ' preview and convert popup will crash when convert is attempted if record is blank
                                _ValidationErrors.Add(ffError)
                                ' These errors set the mandatory flag unconditionally.
                                _ErrorAtMandatoryField = True
                            End With
                        End If
                    End If
                    ' "|" becomes a space in every field because output lines are "|"-delimited.
                    ' This also keeps header positions fixed for GenerateFile's index-based
                    ' patching.
                    row(colField) = row(colField).ToString.Replace("|", " ")

                Next

                ' i tracks the 0-based row index that the messages above turn into 1-based record
                ' numbers.
                i = i + 1
            Next

            ' Add ValidationError
            If sBankHol <> "" Then
                ' Replaces the last comma so A, B, C reads A, B and C.
                If sBankHol.IndexOf(",") > 0 Then
                    sBankHol = sBankHol.Substring(0, sBankHol.LastIndexOf(",")) & " and " & sBankHol.Substring(sBankHol.LastIndexOf(",") + 1).Trim
                End If

                ' Reported once, on the header printing date, with i now equal to the row count.
                AddValidationError("Cheque Printing Date", _PreviewTable.Columns("Cheque Printing Date").Ordinal + 2, _
                    String.Format("{0}:{1} Field: '{2}' falls on " & sBankHol & " Bank's holiday. Please choose another date or 'ZALVALIX Printing Location'.", "Header", "", "Cheque Printing Date"), i, True)
            End If

            'validate group totals
            'null count inv
            Dim bInvNull As Boolean = False
            ' Each group prints one cheque line plus one line per member row, so it adds 1 plus
            ' INV_CNT to the line estimate.
            If _dtCheckTotals IsNot Nothing Then
                For i = 0 To _dtCheckTotals.Rows.Count - 1

                    _OutputFileLineCount = _OutputFileLineCount + 1
                    _OutputFileLineCount = _OutputFileLineCount + CInt(_dtCheckTotals.Rows(i)("INV_CNT"))

                    ' if VALIDATE then do grouping validations
                    If CBool(_dtCheckTotals.Rows(i)("VALIDATE")) Then


                        ' Checked only for groups whose rows all validated (VALIDATE). 2498
                        ' invoice lines plus the cheque line and the header make 2500, the
                        ' per-file line limit GenerateFile uses; larger groups are reported on
                        ' every member row.
                        If CDec(_dtCheckTotals.Rows(i)("INV_CNT")) > 2498 Then
                            'get the last row if multiple
                            For Each sChk As String In CStr(_dtCheckTotals.Rows(i)("ROW_NUMBER")).Split(",")
                                AddValidationError("Consolidate Field", _PreviewTable.Columns("Consolidate Field").Ordinal + 2,
                                    String.Format("Record: {0} Field: {1} - '" & CStr(_dtCheckTotals.Rows(i)("CHECK_GROUPING")) & "' Invoice Records cannot exceed the {2} record limit.", CInt(sChk), "Consolidate Field", "2500"),
                                    CInt(sChk), True)
                            Next
                        End If

                        ' A group whose invoice net total is not positive is reported on each
                        ' member row.
                        If CDec(_dtCheckTotals.Rows(i)("NET_AMT_I")) <= 0 Then

                            'get the last row if multiple
                            For Each sChk As String In CStr(_dtCheckTotals.Rows(i)("ROW_NUMBER")).Split(",")

                                'if last Inv amount etc. is null then pass
                                bInvNull = False
                                Dim drTmp As DataRow = _PreviewTable.Rows(CInt(sChk) - 1)
                                ' With a total of exactly zero, rows without any invoice values
                                ' are not reported, since they contributed nothing.
                                If CDec(_dtCheckTotals.Rows(i)("NET_AMT_I")) = 0 Then


                                    If (drTmp("Invoice Amount").ToString.Trim = "" Or drTmp("Invoice Amount").ToString.Trim = "0") _
                                    And (drTmp("TDS Amount").ToString.Trim = "" Or drTmp("TDS Amount").ToString.Trim = "0") _
                                    And (drTmp("Net Amount-I").ToString.Trim = "" Or drTmp("Net Amount-I").ToString.Trim = "0") Then

                                        bInvNull = True
                                    End If
                                End If

                                If Not bInvNull Then
                                    AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 2,
                                                        String.Format(MsgReader.GetString("E09050080"), "Record", CInt(sChk), "Total Net Amount-I"), CInt(sChk), True)
                                End If
                            Next
                        ElseIf CDec(_dtCheckTotals.Rows(i)("INV_CNT")) > 1 _
                                 OrElse CDec(_dtCheckTotals.Rows(i)("NET_AMT_I")) <> 0 Then
                            ' The group's cheque amount, taken from its first row, must equal the
                            ' summed invoice net amounts. Cheque 500 with invoices 200 and 300
                            ' passes. A single-row group with a zero invoice total skips this
                            ' check.
                            If CDec(_dtCheckTotals.Rows(i)("NET_AMT_D")) <> CDec(_dtCheckTotals.Rows(i)("NET_AMT_I")) Then

                                For Each sChk As String In CStr(_dtCheckTotals.Rows(i)("ROW_NUMBER")).Split(",")
                                    AddValidationError("Net Amount-D", _PreviewTable.Columns("Net Amount-D").Ordinal + 2,
                                                        String.Format("Record: {0} Field: '{1}' must be equal to the Total Net Amount-I  {2}. Please correct the Amounts or Override 'Net Amount-D' during Conversion.",
                                                                      CInt(sChk), "Net Amount-D", _dtCheckTotals.Rows(i)("NET_AMT_I")), CInt(sChk), False)
                                Next


                            End If

                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            Throw New Exception("Error on validating Records: " & ex.Message.ToString)
        End Try

    End Sub

    'Do Nothing
    Protected Overrides Sub ReplaceSWIFTCharacters()
    End Sub

    ' Generate Consolidate Data
    Public Overrides Sub GenerateConsolidatedData(_groupByFields As List(Of String), _referenceFields As List(Of String), _appendText As List(Of String))
        ' This format never consolidates through the generic grouping call; it throws with the
        ' format name. Cheque consolidation is driven by the Consolidate Field in
        ' GenerateOutputFormat and GenerateFile.
        Throw New MagicException(String.Format("File Format '{0}' does not support Data Consolidation", FileFormatName))
    End Sub


    ''' <summary>
    ''' Collapses preview rows into one row per distinct combination of group-by values. Each
    ''' collapsed row sums cheque and invoice amounts and joins reference fields with commas. The
    ''' preview table is then replaced and the whole formatting and validation pipeline is rerun.
    ''' Grouping only by Consolidate Field when no row has a value turns consolidation off instead.
    ''' </summary>
    Public Sub GenerateConsolidatedDataXX(GroupByFields As List(Of String), ReferenceFields As List(Of String), AppendText As List(Of String))
        If GroupByFields.Count = 0 Then Exit Sub
        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' consolidate only if at least one record has a Consolidate Field value
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            ' Consolidation is skipped when Consolidate Field is the only grouping field and every
            ' row leaves it blank.
            Dim bHasGroup As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If row("Consolidate Field").ToString.Trim <> String.Empty Then
                    bHasGroup = True
                    Exit For
                End If
            Next
            If Not bHasGroup Then
                ' Marks the data unconsolidated so later amount checks use the unconsolidated
                ' rules.
                IsConsolidated = False
                Exit Sub
            End If
        End If

        ' Arrays always get at least one slot, so an empty list still yields a valid array for the
        ' loops below.
        Dim arrGroupBy() As String = New String(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) {}
        Dim arrRef(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
        ' Reset to empty string
        arrRef(0, 0) = ""
        ' Slot 0 is set to empty strings so, with no reference fields, the Trim checks below see
        ' "" instead of Nothing and skip the slot.
        arrRef(0, 1) = ""
        For i As Integer = 0 To GroupByFields.Count - 1
            arrGroupBy(i) = GroupByFields(i)
        Next
        For i As Integer = 0 To ReferenceFields.Count - 1
            ' Append text pairs with reference fields by position; a reference without matching
            ' text gets "".
            If i < AppendText.Count Then
                arrRef(i, 0) = AppendText(i)
            Else
                arrRef(i, 0) = ""
            End If
            arrRef(i, 1) = ReferenceFields(i)
        Next
        Dim curFilter As String = String.Empty
        Dim curFilterList As New List(Of String)
        Dim x = 0D
        Dim y = 0D
        ' Holds one growing joined string per reference field position, for up to 29 positions.
        Dim referenceValue(28) As String

        Dim idxRow As Integer = -1
        For Each row As DataRow In _PreviewTable.Rows
            idxRow = idxRow + 1
            ' Every row's cheque amount, and its invoice amount when present, must parse before
            ' anything changes; a bad value aborts with the 1-based record number.
            If row("Net Amount-D") Is Nothing Then
                ' throw err invalid number
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"),
                                             "Record ", idxRow + 1, "Net Amount-D"))
            End If

            Dim tmpVal = row("Net Amount-D").ToString
            Dim d As Decimal = 0

            If Not Decimal.TryParse(tmpVal, d) Then
                ' throw err invalid number
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"),
                                                 "Record ", idxRow + 1, "Net Amount-D"))
            End If

            'avoid overflow errors use amt I if D zero
            If row("Net Amount-I") IsNot Nothing AndAlso row("Net Amount-I").ToString <> "" Then

                tmpVal = row("Net Amount-I").ToString
                d = 0

                If Not Decimal.TryParse(tmpVal, d) Then
                    ' throw err invalid number
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"),
                                                     "Record ", idxRow + 1, "Net Amount-I"))
                End If

            End If

        Next

        Try
            ' The view shares the preview table's rows, so setting RowFilter selects groups and
            ' writes through the view change the underlying rows.
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable()


            For Each column As DataColumn In _PreviewTable.Columns
                ' The result table copies every preview column as String, so amounts are stored as
                ' text.
                _consolidatedData.Columns.Add(column.ColumnName, GetType(System.String))
            Next
            ' Populate the Template based on GroupByFields (Datatable Colums)
            For i As Integer = 0 To arrGroupBy.GetUpperBound(0)
                If arrGroupBy(i).Trim.Length = 0 Then Continue For
                For Each bankField As String In TblBankFields.Keys
                    ' Names are matched ignoring case and rewritten with the TblBankFields
                    ' spelling, so the filter and column lookups below use the exact column names.
                    If bankField.ToUpper = arrGroupBy(i).ToUpper Then
                        arrGroupBy(i) = bankField
                    End If
                Next
            Next

            For Each row As DataRow In _PreviewTable.Rows
                ' Each row produces a filter from its group-by values. For a Consolidate Field of
                ' A it is the escaped column name = 'A', with the 1=1 placeholder removed.
                ' Identical filters are kept once, so each group is processed once.
                curFilter = "1=1"
                For Each field As String In arrGroupBy
                    If IsNothingOrEmptyString(field) Then
                        Continue For
                    End If
                    curFilter = String.Format("{0} AND {1} = '{2}'", curFilter, EscapeSpecialCharsForColumnName(field), EscapeSingleQuote(row(field).ToString))
                Next
                curFilter = curFilter.Replace("1=1 AND ", "")
                curFilter = curFilter.Replace("1=1", "")
                If curFilter = String.Empty OrElse curFilterList.IndexOf(curFilter) <> -1 Then
                    Continue For
                End If
                curFilterList.Add(curFilter)
            Next

            ' Replace the Reference Fields with Field in TblBankFields
            For i As Integer = 0 To arrRef.GetUpperBound(0)
                If arrRef(i, 1).Trim.Length = 0 Then Continue For
                For Each bankField As String In TblBankFields.Keys
                    If bankField.ToUpper = arrRef(i, 1).ToUpper Then
                        arrRef(i, 1) = bankField
                    End If
                Next
            Next
            ' Iterate through each filter to retrieve list of records
            For Each strCurFilter As String In curFilterList
                ' Clearing the filter before setting the new one avoids applying the new
                ' expression on top of the previous selection.
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = strCurFilter
                ' Reset references
                _dtCheckTotals = Nothing
                x = 0
                y = 0
                If _consolidatedDataView.Count > 0 Then
                    Dim dr As DataRow
                    ' Put all the reference string values into the new string array
                    For i As Integer = 0 To arrRef.GetUpperBound(0)
                        If arrRef(i, 1).Trim.Length = 0 Then Continue For
                        ' Each joined reference starts with its append text, e.g. Ref: before the
                        ' values.
                        referenceValue(i) = arrRef(i, 0).ToString
                    Next
                    'SPECIAL CODING FOR OMC

                    For Each rowView As DataRowView In _consolidatedDataView
                        ' Check if NEGATIVE_PAYMENT is choosen

                        'this cannot be NULL
                        If _isNegativePaymentOption Then
                            ' With the negative payment option both amounts are negated in the
                            ' underlying rows before being summed.
                            rowView(_amountFieldNameDet) = Convert.ToDecimal(rowView(_amountFieldNameDet).ToString) * -1

                            If rowView(_amountFieldNameInv).ToString <> "" Then
                                rowView(_amountFieldNameInv) = Convert.ToDecimal(rowView(_amountFieldNameInv).ToString) * -1
                            End If
                        End If  'check negative

                        ' Rows with the same Consolidate Field are one cheque, so only the first
                        ' row's Net Amount-D counts toward x.
                        If rowView("Consolidate Field").trim <> "" Then
                            ' IsNullDec turns a blank invoice amount into 0. Row number 0 is
                            ' passed because only the amounts are used here.
                            SetCheckTotals(rowView("Consolidate Field").TRIM, 0, True, CDec(rowView(_amountFieldNameDet)), IsNullDec(rowView(_amountFieldNameInv), 0))
                        End If

                        For i As Integer = 0 To arrRef.GetUpperBound(0)
                            If arrRef(i, 1).Trim.Length = 0 Then Continue For
                            ' Each row's reference value is appended with a trailing comma, which
                            ' is removed when the row is written.
                            referenceValue(i) = referenceValue(i) & rowView(arrRef(i, 1).ToString) & ","
                        Next
                    Next

                    ' inv total = dNetAmt, if not empty

                    If _dtCheckTotals IsNot Nothing Then

                        ' x sums the first-row cheque amount of each Consolidate Field group in
                        ' the filter, and y sums their invoice amounts.
                        For i = 0 To _dtCheckTotals.Rows.Count - 1
                            'for consolidated field cheque, reference will be zero
                            x = x + Convert.ToDecimal(_dtCheckTotals.Rows(i)("NET_AMT_D"))
                            If _dtCheckTotals.Rows(i)("NET_AMT_I").ToString <> "" Then
                                y = y + Convert.ToDecimal(_dtCheckTotals.Rows(i)("NET_AMT_I"))
                            End If
                        Next
                    End If


                    ' Rows without a Consolidate Field add their own amounts.
                    For Each rowView As DataRowView In _consolidatedDataView
                        ' Add the amounts of records without a cheque grouping
                        If rowView("Consolidate Field").trim = "" Then
                            ' Rows with a blank Consolidate Field add their own cheque and invoice
                            ' amounts.
                            x = x + Convert.ToDecimal(rowView(_amountFieldNameDet))
                            If rowView(_amountFieldNameInv).ToString <> "" Then
                                y = y + Convert.ToDecimal(rowView(_amountFieldNameInv))
                            End If
                        End If
                    Next

                    dr = _consolidatedData.NewRow
                    ' The totals are written into the first filtered row too, then all configured
                    ' fields of that row are copied, so the group's first row becomes the template
                    ' for the consolidated row.
                    _consolidatedDataView(0)(_amountFieldNameDet) = x.ToString
                    _consolidatedDataView(0)(_amountFieldNameInv) = y.ToString
                    'Only need to take the first record
                    For Each bankField As String In TblBankFields.Keys
                        dr(bankField) = _consolidatedDataView(0)(bankField)
                        dr(_amountFieldNameDet) = x.ToString
                        dr(_amountFieldNameInv) = y.ToString

                    Next


                    ' Replace back the group by
                    For i As Integer = 0 To arrRef.GetUpperBound(0)
                        If arrRef(i, 1).Trim.Length = 0 Then Continue For
                        ' Drops the trailing comma: Ref:X,Y, becomes Ref:X,Y.
                        dr(arrRef(i, 1)) = referenceValue(i).Substring(0, referenceValue(i).Length - 1)
                    Next

                    _consolidatedData.Rows.Add(dr)

                End If

            Next


            ' After grouping. Assign the Dataview to a Dashboard Data Table
            _totalRecordCount = _PreviewTable.Rows.Count
            ' Assign back the Consolidate Data Table to the Preview Table
            If _consolidatedData.Rows.Count > 0 Then
                ' The preview is replaced only when at least one group was produced; otherwise it
                ' stays unchanged with a consolidated count of 0.
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy()
            Else
                _consolidatedRecordCount = 0
            End If
            ' Earlier errors are cleared and the whole pipeline runs again on the consolidated
            ' rows. FormatOutput comes before GenerateHeader because the header reads the cleaned
            ' first row; Validate rebuilds _dtCheckTotals for the new rows.
            ValidationErrors.Clear()
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()
        Catch mex As MagicException
            ' Rethrown as a new MagicException with the same message.
            Throw New MagicException(mex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)
        End Try
    End Sub


    ' Format Output
    Protected Overrides Sub FormatOutput()
        ' Cleans every row in place before grouping or output: pads cheque numbers, trims and
        ' flattens line breaks in every configured field, and blanks all invoice columns of rows
        ' without invoice values. AcceptChanges then commits the edits as the table's current
        ' state.
        Dim x As Integer
        Dim drCur As DataRow
        For x = 0 To _PreviewTable.Rows.Count - 1
            'pad cheque number
            drCur = _PreviewTable.Rows(x)

            If drCur("Cheque Number").ToString.Trim.Length > 0 Then
                ' Left-pads with zeros to six characters: 123 becomes 000123; longer values are
                ' left as they are.
                drCur("Cheque Number") = drCur("Cheque Number").ToString.PadLeft(6, "0"c)
            End If

            'trim values and remove line breaks
            For Each field As String In TblBankFields.Keys
                ' CrLf is replaced before lone Lf and Cr, so a Windows line break becomes a single
                ' space rather than two.
                drCur(field) = drCur(field).ToString.Trim
                'Preview - Convert Crashes on Netting File
                drCur(field) = drCur(field).ToString.Replace(vbCrLf, " ")
                drCur(field) = drCur(field).ToString.Replace(vbLf, " ")
                drCur(field) = drCur(field).ToString.Replace(vbCr, " ")
                drCur(field) = drCur(field).ToString.Replace(vbCrLf, " ")
            Next

            'if no invoice amounts, clear the invoice fields
            If (drCur("Invoice Amount").ToString.Trim = "" Or drCur("Invoice Amount").ToString.Trim = "0") _
                    And (drCur("TDS Amount").ToString.Trim = "" Or drCur("TDS Amount").ToString.Trim = "0") _
                    And (drCur("Net Amount-I").ToString.Trim = "" Or drCur("Net Amount-I").ToString.Trim = "0") Then
                ' Invoice-less rows lose their invoice fields and their Consolidate Field too, so
                ' they fall into the blank group and print as separate cheques.
                drCur("File Type-I") = ""
                drCur("Invoice Sequence No") = ""
                drCur("Invoice Number") = ""
                drCur("Invoice Date") = ""
                drCur("Invoice Description") = ""
                drCur("Invoice Amount") = ""
                drCur("TDS Amount") = ""
                drCur("Net Amount-I") = ""
                drCur("Reserve 1-I") = ""
                drCur("Reserve 2-I") = ""
                drCur("Consolidate Field") = ""
            End If
        Next
        _PreviewTable.AcceptChanges()
    End Sub

    ' Generate Header
    Protected Overrides Sub GenerateHeader()
        ' Checks header field lengths on row 0, rounds the header Total Amount, and builds _Header
        ' as the "|"-joined values of _headerFields from the first row, ending with a line break.
        ' GenerateFile splits and patches this text, so the field positions here must match its
        ' indexes.
        Dim header As FileFormatError
        Dim headerField As MapBankField
        _Header = String.Empty
        Dim delimiter As String = "|"

        Try
            For Each headerField In TblBankFields.Values
                If Not headerField.Header Then Continue For
                ' Check if Header Record
                ' Data Length Checking -11. Header record- cannot exceed the defined value
                If _PreviewTable.Rows(0)(headerField.BankField).ToString.Length > TblBankFields(headerField.BankField).DataLength.Value Then
                    ' Over-length header values are errors with record 0 and always set the
                    ' mandatory flag.
                    header = New FileFormatError
                    With header
                        .ColumnName = headerField.BankField
                        .ColumnOrdinalNo = _PreviewTable.Columns(headerField.BankField).Ordinal + 2
                        .Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", headerField.BankField, TblBankFields(headerField.BankField).DataLength.Value)
                        .RecordNo = 0
                        _ValidationErrors.Add(header)
                        _ErrorAtMandatoryField = True
                    End With
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " & ex.Message.ToString)
        End Try


        ' Rounds Total Amount half away from zero; the pattern prints at least one integer digit
        ' and two decimals, so 12.345 becomes 12.35.
        _PreviewTable.Rows(0)("Total Amount") = System.Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0)("Total Amount").ToString), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")

        ' Header values come from the first row only; the loop exits after it. "|" inside a value
        ' becomes a space so the header splits into fixed positions.
        For Each dr As DataRow In _PreviewTable.Rows
            For Each field As String In _headerFields
                dr(field) = dr(field).ToString.Replace("|", " ")
                _Header = _Header & dr(field).ToString
                ' add delimiter
                _Header = _Header & IIf(_Header = String.Empty, "", delimiter)
            Next
            ' Remove the trailing delimiter
            If _Header.EndsWith(delimiter) Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            End If
            Exit For
        Next

        _Header = _Header & vbNewLine
    End Sub


    ' Generate Output File 
    Public Overrides Function GenerateFile(_userName As String, _sourceFile As String, _outputFile As String, _objMaster As Object) As Boolean
        ' Writes the cheque file or files. For each Consolidate Field group it appends cheque and
        ' invoice lines to a buffer. It flushes the buffer with a patched header when the
        ' 2500-line limit would be exceeded or the last row is reached. A single file keeps
        ' OutputFileName; once a split happens files are numbered from _1. Each file can be
        ' encrypted from a temporary plain copy. Names and file count end up in the Shared fields.
        Dim vRes As Boolean
        Dim outputBuilder As String = String.Empty
        Dim enc As String
        Dim objMaster As MasterTemplateNonFixed
        Dim argOutputFile As String = ""
        Dim recNo As Integer
        Dim maxRecNo As Integer
        Dim iChqCnt As Integer
        Dim dChqAmt As Decimal
        Dim totalAmount As Decimal
        Dim strDetRec As String
        Dim strInvRec As String
        Dim sPrevGrp As String = ""
        Dim fi As FileInfo
        Dim dr As DataRow()
        Dim drInv As DataRow()
        Dim totalDetRec As Integer = 0
        Dim MaxInvRec As Integer = 0
        Dim sTmp As String = ""

        Dim iFile As Integer

        ' Per-file line limit, counting the header line.
        maxRecNo = 2500
        iFile = 0

        ' Only a MasterTemplateNonFixed master is accepted; any other type throws before anything
        ' is written.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            objMaster = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' The enclosure character, trimmed, wraps each non-empty field value; with none
        ' configured, values are written bare.
        If IsNothingOrEmptyString(objMaster.EnclosureCharacter) Then
            enc = ""
        Else
            enc = objMaster.EnclosureCharacter.Trim
        End If

        Try
            ' get total net amt
            totalAmount = 0
            ' iChqCnt and totalAmount count cheques and their amount for the current file only;
            ' they are reset after each flush. iLineCnt, declared next, starts at 1 for the header
            ' line.
            iChqCnt = 0

            'start
            Dim iLineCnt As Integer = 1

            outputBuilder = ""

            Dim bConsol As Boolean

            'Check if only 1 group present in the preview file and it's an empty string
            'then do not group records from the Consolidate Field column
            Dim dtGroups As DataTable = _PreviewTable.DefaultView.ToTable("CHECK_GROUPING", True, "Consolidate Field")
            ' Same distinct-value grouping as GenerateOutputFormat, so both walk the groups in the
            ' same order.
            If dtGroups.Rows.Count = 1 AndAlso CStr(dtGroups.Rows(0)("Consolidate Field")).Trim = "" Then
                bConsol = False
            Else
                bConsol = True
            End If


            For idxG As Integer = 0 To dtGroups.Rows.Count - 1

                sPrevGrp = CStr(dtGroups.Rows(idxG)("Consolidate Field")).Trim
                ' Selects the group's rows by trimmed key, with single quotes doubled for the
                ' filter expression.
                dr = _PreviewTable.Select("TRIM([Consolidate Field]) = '" & sPrevGrp.Replace("'", "''") & "'")
                strDetRec = ""
                dChqAmt = 0
                totalDetRec = 0

                ' Looks ahead at the next group. totalDetRec becomes 1 for this group's cheque
                ' line plus the next group's rows that have invoice amounts, or 2 when the next
                ' group is blank. The flush check then moves to a new file before a group that
                ' would not fit. With the next group holding 3 invoice rows, totalDetRec is 4.
                If bConsol AndAlso idxG < dtGroups.Rows.Count - 1 Then

                    Dim sNextGrp = CStr(dtGroups.Rows(idxG + 1)("Consolidate Field")).Trim
                    'totalDetRec MUST CALC INVOICE SEQUENCE SO DO IT FIRST
                    totalDetRec = totalDetRec + 1

                    If sNextGrp <> "" Then
                        drInv = _PreviewTable.Select("TRIM([Consolidate Field]) = '" & CStr(dtGroups.Rows(idxG + 1)("Consolidate Field")).Trim.Replace("'", "''") & "'")

                        For x As Integer = 0 To drInv.Length - 1
                            If (drInv(x)("Invoice Amount").ToString.Trim = "" Or drInv(x)("Invoice Amount").ToString.Trim = "0") _
                                And (drInv(x)("Net Amount-I").ToString.Trim = "" Or drInv(x)("Net Amount-I").ToString.Trim = "0") Then
                            Else
                                totalDetRec = totalDetRec + 1
                            End If
                        Next
                        ' MaxInvRec keeps the look-ahead size for the last row of a blank group.
                        MaxInvRec = totalDetRec
                    Else
                        totalDetRec = totalDetRec + 1
                    End If
                End If

                For j As Int32 = 0 To dr.Length - 1
                    ' For ungrouped files each row needs at least its cheque line, counted as 1
                    ' and raised by 1 below when it has an invoice.
                    If Not bConsol Then
                        totalDetRec = 1
                    ElseIf bConsol AndAlso sPrevGrp = "" Then
                        'START FOR CHEQUE LOOP WITHIN GROUP
                        'get start as 1 for shared field, else increase
                        If j < dr.Length - 1 Then
                            totalDetRec = 1
                        Else
                            ' Within the blank group, earlier rows reserve room for one row, while
                            ' the last row reserves room for the group that follows.
                            totalDetRec = MaxInvRec
                        End If
                    End If

                    ' Grouped cheques print one cheque line from the first row; blank-group rows
                    ' each print their own line and restart strDetRec.
                    If (bConsol And j = 0) Or sPrevGrp = "" Then
                        If sPrevGrp = "" Then strDetRec = ""
                        iChqCnt = iChqCnt + 1

                        For Each field As String In _detailFields
                            ' Empty values are written without enclosure; with a quote as
                            ' enclosure, CHQ1 is written quoted and an empty field stays empty.
                            If dr(j)(field).ToString = "" Then
                                strDetRec = strDetRec & IIf(strDetRec = "", "", "|") & dr(j)(field).ToString
                            Else
                                strDetRec = strDetRec & IIf(strDetRec = "", "", "|") & enc & dr(j)(field).ToString & enc
                            End If
                        Next
                        outputBuilder = outputBuilder & strDetRec
                        outputBuilder = outputBuilder & vbNewLine
                        iLineCnt = iLineCnt + 1
                        'use for validation
                        dChqAmt = dr(j)("Net Amount-D")
                    Else
                        ' Later rows of a grouped cheque add 0, so the group's amount is counted
                        ' once toward the file total.
                        dChqAmt = 0
                    End If

                    'INVOICE ROW
                    strInvRec = ""
                    ' An invoice line is written when the invoice amount or invoice net amount is
                    ' present and non-zero; TDS alone does not produce one.
                    If (dr(j)("Invoice Amount").ToString.Trim = "" Or dr(j)("Invoice Amount").ToString.Trim = "0") _
                        And (dr(j)("Net Amount-I").ToString.Trim = "" Or dr(j)("Net Amount-I").ToString.Trim = "0") Then
                        'use grouped record
                        strInvRec = ""
                    Else

                        ' The row's invoice line adds one to the space it needs.
                        If Not bConsol Then
                            totalDetRec = totalDetRec + 1
                        ElseIf bConsol AndAlso sPrevGrp = "" AndAlso j < dr.Length - 1 Then
                            totalDetRec = totalDetRec + 1
                        End If
                        strInvRec = ""
                        For Each field As String In _invoiceFields
                            If dr(j)(field).ToString = "" Then
                                strInvRec = strInvRec & IIf(strInvRec = "", "", "|") & dr(j)(field).ToString
                            Else
                                strInvRec = strInvRec & IIf(strInvRec = "", "", "|") & enc & dr(j)(field).ToString & enc
                            End If
                        Next
                        outputBuilder = outputBuilder & strInvRec
                        outputBuilder = outputBuilder & vbNewLine
                        iLineCnt = iLineCnt + 1
                    End If


                    ' recNo counts rows across all files and identifies the last row for the final
                    ' flush.
                    totalAmount = totalAmount + dChqAmt
                    recNo = recNo + 1

                    'invRec
                    If Not bConsol OrElse (bConsol AndAlso sPrevGrp = "") Then
                        ' Flushes when the buffer reached the limit, when the next lines would
                        ' pass it, or at the last row. With 2498 lines written and 3 more needed,
                        ' the file is closed first.
                        If iLineCnt = maxRecNo OrElse iLineCnt + totalDetRec > maxRecNo OrElse _PreviewTable.Rows.Count = recNo Then


                            ' The header text is split on "|"; position 6 gets this file's cheque
                            ' count and position 8 its total, so each file's header matches its
                            ' own contents.
                            Dim saryHeader = _Header.Split("|")

                            ' Manually update the Total Number Of Cheques Count
                            saryHeader(6) = iChqCnt

                            'Update total amount
                            saryHeader(8) = totalAmount.ToString("##############0.00")

                            'rebuild
                            _Header = ""
                            For idxH As Integer = 0 To saryHeader.Length - 1
                                _Header = _Header & saryHeader(idxH)
                                _Header = _Header & IIf(_Header = String.Empty, "", "|")
                            Next
                            'remove last delimiter
                            If _Header.EndsWith("|") Then
                                _Header = _Header.Substring(0, _Header.Length - 1)
                            End If

                            ' The patched header, which still ends with its line break, is placed
                            ' before the buffered lines.
                            outputBuilder = _Header & outputBuilder

                            ' Only when the very first flush is also the last row does the output
                            ' keep OutputFileName unchanged; otherwise files are numbered, e.g.
                            ' pay_1.txt and pay_2.txt for pay.txt.
                            If iFile = 0 And _PreviewTable.Rows.Count = recNo Then
                                If objMaster.EncryptCustomerOutputFile Then
                                    argOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                                Else
                                    argOutputFile = OutputFileName
                                End If
                            Else
                                iFile = iFile + 1
                                OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & iFile & ".txt"
                                If objMaster.EncryptCustomerOutputFile Then
                                    argOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                                Else
                                    argOutputFile = OutputFileName
                                End If
                            End If
                            ' With encryption on, plain text goes to a _tmp.txt file, is encrypted
                            ' into the final name, and the temporary file is deleted in Finally
                            ' even if encryption throws.
                            If SaveTextToFile(outputBuilder, argOutputFile) Then
                                sTmp += IIf(sTmp = "", "", ",") & OutputFileName
                                If objMaster.EncryptCustomerOutputFile Then
                                    Try
                                        EncryptNormalOutput(GnuPG147, argOutputFile, OutputFileName)
                                    Finally
                                        ' remove tmp file
                                        fi = New FileInfo(argOutputFile)
                                        If fi.Exists Then
                                            fi.Delete()
                                        End If
                                    End Try
                                End If
                            End If
                            ' Per-file counters restart, and the line count starts at 1 for the
                            ' next file's header.
                            totalAmount = 0
                            iChqCnt = 0
                            iLineCnt = 1
                            outputBuilder = ""
                        End If
                    End If
                Next

                ' Grouped cheques are flushed only after the whole group is buffered, so one
                ' cheque's invoice lines are not split across files.
                If bConsol AndAlso sPrevGrp <> "" Then
                    If iLineCnt = maxRecNo OrElse iLineCnt + totalDetRec > maxRecNo OrElse _PreviewTable.Rows.Count = recNo Then
                        Dim saryHeader = _Header.Split("|")

                        ' Manually update the Total Number Of Cheques Count
                        saryHeader(6) = iChqCnt

                        'Update total amount
                        saryHeader(8) = totalAmount.ToString("##############0.00")

                        'rebuild
                        _Header = ""
                        For idxH As Integer = 0 To saryHeader.Length - 1
                            _Header = _Header & saryHeader(idxH)
                            _Header = _Header & IIf(_Header = String.Empty, "", "|")
                        Next
                        'remove last delimiter
                        If _Header.EndsWith("|") Then
                            _Header = _Header.Substring(0, _Header.Length - 1)
                        End If

                        outputBuilder = _Header & outputBuilder

                        If iFile = 0 And _PreviewTable.Rows.Count = recNo Then
                            If objMaster.EncryptCustomerOutputFile Then
                                argOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            Else
                                argOutputFile = OutputFileName
                            End If
                        Else
                            iFile = iFile + 1
                            OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & iFile & ".txt"
                            If objMaster.EncryptCustomerOutputFile Then
                                argOutputFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            Else
                                argOutputFile = OutputFileName
                            End If
                        End If
                        If SaveTextToFile(outputBuilder, argOutputFile) Then
                            sTmp += IIf(sTmp = "", "", ",") & OutputFileName
                            If objMaster.EncryptCustomerOutputFile Then
                                Try
                                    EncryptNormalOutput(GnuPG147, argOutputFile, OutputFileName)
                                Finally
                                    ' remove tmp file
                                    fi = New FileInfo(argOutputFile)
                                    If fi.Exists Then
                                        fi.Delete()
                                    End If
                                End Try
                            End If
                        End If
                        totalAmount = 0
                        iChqCnt = 0
                        iLineCnt = 1
                        outputBuilder = ""
                    End If
                End If

            Next

            ' iFile stays 0 for a single unnumbered file, which still counts as one.
            _NumFiles = IIf(iFile = 0, 1, iFile)
            ' Lists the output files written, comma-separated, for callers reading
            ' OmakaseChequeOutputFile.
            _OmakaseChequeOutputFile = sTmp

            vRes = True


        Catch fe As FormatException
            'Throw STP level message
            Throw New MagicException(String.Format("Net Amount has invalid value"))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)
        End Try
        Return vRes
    End Function

    ''' <summary>
    ''' Encrypts one file by running the program at GnuPG147 with gpg options for a named recipient,
    ''' ASCII armour and trust of the recipient key. The key home directory is the folder of the
    ''' GiroGPG argument. It waits for the process and throws when the exit code is not zero.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        ' Create the process
        Dim strWorkingDir As String = System.IO.Path.GetDirectoryName(GiroGPG)
        ' Both paths are wrapped in double quotes so folders with spaces stay a single argument.
        Dim strCmnd As String = " --output """ & argOutputFile & """ -er OmakaseIndiaNew --always-trust --armor """ & argInputFile & """"
        strCmnd = "--homedir """ & strWorkingDir & """" & strCmnd
        Dim ProcEnc As Process
        ProcEnc = Process.Start(GnuPG147, strCmnd)
        ' WaitForExit blocks until gpg finishes, so the caller's temporary file is not deleted
        ' while still being read.
        ProcEnc.WaitForExit()

        'check if process completed successfully
        If ProcEnc.ExitCode <> 0 Then
            ' The caller deletes the temporary plain file once this has finished.
            ProcEnc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        ProcEnc.Close()
        ProcEnc.Dispose()
    End Sub

    ' Validating Mandatory Fields
    Protected Overrides Sub ValidateMandatoryFields()
        ' Reports empty mandatory fields: three header fields on the first row with record 0, and
        ' four detail fields on every row with a 1-based record number.
        Dim lineNumber As Int32 = 0

        Try

            Dim mandHdr As String() = New String() {"Payer Name", _
                                                    "Printing Method", _
                                                    "Payer Address"}
            For Each f As String In mandHdr
                If IsNothingOrEmptyString(_PreviewTable.Rows(0)(f).ToString) Then
                    AddValidationError(f, _PreviewTable.Columns(f).Ordinal + 2, _
                        String.Format(MsgReader.GetString("E09030160"), "Header", "", f), _
                        0, True)
                End If
            Next

            For Each row As DataRow In _PreviewTable.Rows
                ' These detail fields are required on every row regardless of printing method.
                Dim mandDet As String() = New String() {"Cheque Date", _
                                                        "Digital Signatures", _
                                                        "Net Amount-D", _
                                                        "Payee Name"}
                For Each f As String In mandDet
                    If IsNothingOrEmptyString(row(f).ToString) Then
                        AddValidationError(f, _PreviewTable.Columns(f).Ordinal + 2, _
                            String.Format(MsgReader.GetString("E09030160"), "Record", lineNumber + 1, f), _
                            lineNumber + 1, True)
                    End If
                Next


                lineNumber = lineNumber + 1
            Next


        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Checks amounts without adding errors for most cases. For consolidated data a non-positive
    ''' cheque amount is reported; for unconsolidated data it only sets the mandatory flag. Either
    ''' amount longer than its configured DataLength also sets the flag. Unparsable amounts are
    ''' skipped here.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amt As Decimal = 0
        Dim i As Integer = 0

        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldNameDet), amt) Then
                If IsConsolidated Then
                    If amt <= 0 Then
                        AddValidationError(_amountFieldNameDet, _PreviewTable.Columns(_amountFieldNameDet).Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050082"), "Record", i + 1, _amountFieldNameDet),
                                           i + 1, True)
                    End If
                Else
                    ' FORMERLY CHANGE ERROR TO MANDATORY

                    If amt <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                If dr(_amountFieldNameDet).ToString.Length > TblBankFields(_amountFieldNameDet).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            If Decimal.TryParse(dr(_amountFieldNameInv), amt) Then
                If dr(_amountFieldNameInv).ToString.Length > TblBankFields(_amountFieldNameInv).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If

            i = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Maps a printing location to its branch code through two comma lists kept in the DefaultValue
    ''' of Printing Location and Branch Code, paired by position. Returns "" when the location is
    ''' absent, and throws when either list is missing or their lengths differ.
    ''' </summary>
    Private Function GetSettlementBranch(ByVal asPrintLoc As String) As String

        Dim arrLocDef As String()
        Dim arrBrnDef As String()
        Dim sBrnFnd As String = ""

        Try
            If Not IsNothingOrEmptyString(TblBankFields("ZALVALIX Printing Location").DefaultValue) AndAlso Not IsNothingOrEmptyString(TblBankFields("Branch Code").DefaultValue) Then
                arrLocDef = TblBankFields("ZALVALIX Printing Location").DefaultValue.Split(",")
                arrBrnDef = TblBankFields("Branch Code").DefaultValue.Split(",")

                ' With locations L1,L2 and branches B1,B2, L2 returns B2; a third location without
                ' a third branch throws instead.
                If arrLocDef.Length = arrBrnDef.Length Then
                    For idx As Integer = 0 To arrLocDef.Length - 1
                        ' The match is exact and case-sensitive, and list items are not trimmed.
                        If arrLocDef(idx) = asPrintLoc Then
                            sBrnFnd = arrBrnDef(idx)
                            Exit For
                        End If
                    Next
                Else
                    'throw err
                    Throw New Exception("'ZALVALIX Printing Location' must have an equivalent 'Branch Code'.")
                End If
            Else
                'throw err
                Throw New Exception("'ZALVALIX Printing Location' and 'Branch Code' default value is required.")
            End If

            Return sBrnFnd

        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Adds one row's amounts to the totals for its Consolidate Field. The first call for a group
    ''' stores its cheque amount, invoice amount, row number and validity. Later calls add the
    ''' invoice amount, raise INV_CNT and append the row number. The cheque amount stays the first
    ''' row's, since all rows of a group share one cheque.
    ''' </summary>
    Public Shared Sub SetCheckTotals(ByVal asCheckGrp As String, ByVal aiFirstRow As Integer, ByVal abValidate As Boolean, ByVal adNetAmtD As Decimal, ByVal adNetAmtI As Decimal)
        Dim drTotal As DataRow

        ' Columns are created without a type, so all values are stored as strings and converted
        ' with CDec, CInt and CBool when read.
        If _dtCheckTotals Is Nothing Then
            _dtCheckTotals = New DataTable()
            _dtCheckTotals.Columns.Add("CHECK_GROUPING")
            _dtCheckTotals.Columns.Add("ROW_NUMBER")
            _dtCheckTotals.Columns.Add("NET_AMT_D")
            _dtCheckTotals.Columns.Add("NET_AMT_I")
            _dtCheckTotals.Columns.Add("VALIDATE")
            _dtCheckTotals.Columns.Add("INV_CNT")
        End If
        Dim dr() As DataRow
        ' Looks the group up by name, with single quotes doubled for the filter expression.
        dr = _dtCheckTotals.Select("CHECK_GROUPING = '" & asCheckGrp.Replace("'", "''") & "'")

        If dr IsNot Nothing AndAlso dr.Length > 0 Then
            ' VALIDATE can only move from 1 to 0, so one invalid row disables the group's checks
            ' in Validate.
            If CBool(dr(0)("VALIDATE")) Then dr(0)("VALIDATE") = IIf(abValidate, "1", "0")
            ' Rows 3 (invoice 200) and 7 (invoice 300) of one group give NET_AMT_I 500, INV_CNT 2
            ' and ROW_NUMBER 3,7.
            dr(0)("NET_AMT_I") = CDec(dr(0)("NET_AMT_I")) + adNetAmtI
            dr(0)("INV_CNT") = CInt(dr(0)("INV_CNT")) + 1
            dr(0)("ROW_NUMBER") = CStr(dr(0)("ROW_NUMBER")) & "," & CStr(aiFirstRow)
        Else
            drTotal = _dtCheckTotals.NewRow()
            drTotal("CHECK_GROUPING") = asCheckGrp
            drTotal("ROW_NUMBER") = CStr(aiFirstRow)
            ' Only the first row's cheque amount is kept for the group.
            drTotal("NET_AMT_D") = adNetAmtD
            drTotal("NET_AMT_I") = adNetAmtI
            drTotal("VALIDATE") = IIf(abValidate, "1", "0")
            drTotal("INV_CNT") = 1
            _dtCheckTotals.Rows.Add(drTotal)
        End If

    End Sub

    'function 
    Public Shared Function IsNullDec(ByVal asObject As Object, ByVal asDefault As Decimal) As Decimal
        ' Returns the default for Nothing or blank text, and also when CDec throws on non-numeric
        ' text.
        Dim sVal As Decimal

        sVal = asDefault
        Try
            If Not asObject Is Nothing AndAlso Trim(CStr(asObject)) <> "" Then
                sVal = CDec(asObject)
            End If
            Return sVal
        Catch
            Return sVal
        End Try
    End Function
#End Region

End Class
