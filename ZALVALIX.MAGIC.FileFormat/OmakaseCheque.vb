' Turns the shared preview table into a pipe-delimited cheque file: one header line, then for each
' cheque a detail line, and an invoice line after it whenever the row has invoice amounts. A row
' carries header, detail and invoice columns together. Rows with the same non-blank Consolidate
' Field form one cheque whose detail values come from the group's first row, while a row with a
' blank Consolidate Field is a cheque of its own. Validate checks the rows, sums each group into
' the Shared _dtCheckTotals table through SetCheckTotals, then checks those sums.
' GenerateOutputFormat fills codes, sequence numbers and amounts, GenerateHeader builds _Header
' from the first row, and GenerateFile writes the lines into files of about 2500 lines, encrypting
' them if the template asks. The Shared fields keep file names, file count and the predicted line
' count between calls, so they hold whichever instance ran last.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO

''' <summary>
''' Supplies the field lists and the overridden hooks of BaseFileFormat for this format. The preview
''' columns are addressed by name throughout, so renaming a column means changing every string
''' literal that mentions it, including those in the field arrays below.
''' </summary>
Public Class OmakaseCheque
    Inherits BaseFileFormat

    ''' <summary>
    ''' Comma-separated names of the files the last GenerateFile call wrote, e.g.
    ''' "pay_1.txt,pay_2.txt"; read back through OmakaseChequeOutputFile.
    ''' </summary>
    Private Shared _OmakaseChequeOutputFile As String
    ''' <summary>
    ''' Per-group totals keyed by trimmed Consolidate Field, built row by row by SetCheckTotals. It
    ''' is Shared, so Validate and GenerateConsolidatedDataXX set it to Nothing before filling it,
    ''' and outside code can read or replace it through OmakaseChequeTotals.
    ''' </summary>
    Private Shared _dtCheckTotals As DataTable

    ''' <summary>
    ''' Amount column names: the cheque-level Net Amount-D is what the base class sees through
    ''' AmountFieldName; Net Amount-I is the invoice-level amount used by ConversionValidation and
    ''' the sign flip and sums in GenerateConsolidatedDataXX.
    ''' </summary>
    Private Shared _amountFieldNameDet As String = "Net Amount-D"
    Private Shared _amountFieldNameInv As String = "Net Amount-I"

    ''' <summary>
    ''' Header columns in output order. GenerateFile splits _Header on "|" and overwrites position 6
    ''' (No. of Cheque) and position 8 (Total Amount), so inserting or reordering entries here moves
    ''' those slots.
    ''' </summary>
    Private Shared _headerFields() As String = {"File Type-H", "Customer ID", "Payer Name", "Settlement A/C No.", "Cheque Printing Date",
                                                 "Printing Method", "No. of Cheque", "Currency-H", "Total Amount", "Payer Address", "Reserve 1-H", "Reserve 2-H"}

    ''' <summary>
    ''' Detail columns in the order GenerateFile joins them into a cheque line.
    ''' </summary>
    Private Shared _detailFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", "Cheque Description", "Cheque Type",
                                                "Customer Reference", "Cheque Date", "Digital Signatures", "Delivery Option", "ZALVALIX Printing Location",
                                                "Currency-D", "Net Amount-D", "Addressee", "Payee Name", "Payee Address", "Reserve 1-D", "Reserve 2-D"}

    ''' <summary>
    ''' Invoice columns in the order GenerateFile joins them into an invoice line.
    ''' </summary>
    Private Shared _invoiceFields() As String = {"File Type-I", "Invoice Sequence No", "Invoice Number", "Invoice Date", "Invoice Description",
                                                "Invoice Amount", "TDS Amount", "Net Amount-I", "Reserve 1-I", "Reserve 2-I"}

    ''' <summary>
    ''' Group-by fields accepted for this format: the detail and invoice columns plus Consolidate
    ''' Field.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", "Cheque Description", "Cheque Type",
                                                "Customer Reference", "Cheque Date", "Digital Signatures", "Delivery Option", "ZALVALIX Printing Location",
                                                "Currency-D", "Net Amount-D", "Addressee", "Payee Name", "Payee Address", "Reserve 1-D", "Reserve 2-D", "Consolidate Field",
                                                "File Type-I", "Invoice Sequence No", "Invoice Number", "Invoice Date", "Invoice Description",
                                                "Invoice Amount", "TDS Amount", "Net Amount-I", "Reserve 1-I", "Reserve 2-I"}

    Private Shared _validreferenceFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", "Cheque Description", "Cheque Type",
                                                "Customer Reference", "Cheque Date", "Digital Signatures", "Delivery Option", "ZALVALIX Printing Location",
                                                "Currency-D", "Net Amount-D", "Addressee", "Payee Name", "Payee Address", "Reserve 1-D", "Reserve 2-D", "Consolidate Field",
                                                "File Type-I", "Invoice Sequence No", "Invoice Number", "Invoice Date", "Invoice Description",
                                                "Invoice Amount", "TDS Amount", "Net Amount-I", "Reserve 1-I", "Reserve 2-I"}

    ''' <summary>
    ''' Editable columns: the detail and invoice columns, without Consolidate Field and without
    ''' header columns.
    ''' </summary>
    Private Shared _editableFields() As String = {"File Type-D", "Cheque Sequence Number", "Cheque Number", "Cheque Description", "Cheque Type",
                                                "Customer Reference", "Cheque Date", "Digital Signatures", "Delivery Option", "ZALVALIX Printing Location",
                                                "Currency-D", "Net Amount-D", "Addressee", "Payee Name", "Payee Address", "Reserve 1-D", "Reserve 2-D",
                                                "File Type-I", "Invoice Sequence No", "Invoice Number", "Invoice Date", "Invoice Description",
                                                "Invoice Amount", "TDS Amount", "Net Amount-I", "Reserve 1-I", "Reserve 2-I"}

    ''' <summary>
    ''' Returned by AutoTrimmableFields. These same four free-text fields are the ones Validate
    ''' cleans of non-printable characters instead of reporting them.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Cheque Description", "Customer Reference", "Addressee", "Invoice Description"}

    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' Number of files the last GenerateFile call wrote; it is 1 both for one unnumbered file and
    ''' for a single numbered one.
    ''' </summary>
    Private Shared _NumFiles As Integer = 1
    ''' <summary>
    ''' Line total Validate predicts for the output: 1 for the header, 1 or 2 per ungrouped row, and
    ''' 1 plus its row count per group.
    ''' </summary>
    Private Shared _OutputFileLineCount As Integer = 0

#Region "Declarations"

    ''' <summary>
    ''' Handed to the base class, which decides which over-length values count as trimmable.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Exposes the Shared totals table; setting it replaces the table for every instance of the
    ''' class.
    ''' </summary>
    Public Shared Property OmakaseChequeTotals() As DataTable
        Get
            Return _dtCheckTotals
        End Get
        Set(value As DataTable)
            _dtCheckTotals = value
        End Set
    End Property

    ''' <summary>
    ''' Shared so the list can be read without creating a format instance.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get

    End Property

    ''' <summary>
    ''' The base class's amount field is the cheque-level Net Amount-D.
    ''' </summary>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldNameDet
        End Get
    End Property

    ''' <summary>
    ''' Invoice-level counterpart of AmountFieldName; not an override, so only code in this class
    ''' uses it.
    ''' </summary>
    Protected ReadOnly Property AmountFieldNameInv() As String
        Get
            Return _amountFieldNameInv
        End Get
    End Property


    ''' <summary>
    ''' Same text OutputFormatString returns; it is also named in the GenerateConsolidatedData error
    ''' message.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "OMACheque"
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
        Set(value As Boolean)
            _splitFile = value
        End Set
    End Property


    ''' <summary>
    ''' Set at the end of a successful GenerateFile run; empty or stale until then.
    ''' </summary>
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

    ''' <summary>
    ''' Only Validate sets this, so it reflects the last validated data, not what GenerateFile
    ''' wrote.
    ''' </summary>
    Public Shared ReadOnly Property OutputFileLineCount() As Integer
        Get
            Return _OutputFileLineCount
        End Get
    End Property

    ''' <summary>
    ''' Shared counterpart of FileFormatName for callers with no instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "OMACheque"
    End Function
#End Region

    'Apply DATE Format from Master Template File
    Protected Overrides Sub ApplyValueDate()
        ' Both date columns on every preview row get the same value date, so the header's printing
        ' date and each cheque date match. The yyyyMMdd pattern with the en-US culture gives eight
        ' Gregorian digits whatever the machine's culture is.
        Try

            For Each objRow As DataRow In _PreviewTable.Rows
                objRow("Cheque Date") = _
                    ValueDate.ToString("yyyyMMdd", HelperModule.enUSCulture)
                objRow("Cheque Printing Date") = _
                    ValueDate.ToString("yyyyMMdd", HelperModule.enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills output codes, sequence numbers and converted amounts into the preview rows in place,
    ''' ready for GenerateFile. Rows are handled group by group, and in each row the invoice columns
    ''' are settled before the detail columns. That order matters because later rows of a group copy
    ''' values from the group's first row after it has been converted.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim totaldec As Decimal = 0
        Dim _recordCount As Integer = 0
        Dim _grpentry() As DataRow
        Dim currentgrp As String = ""
        Dim grouping As Boolean
        Dim adjustinvseq As Integer = 0
        Dim sequencenum As Integer = 0
        Dim invamt As Decimal
        Dim taxamt As Decimal
        Dim netamt As Decimal
        ' Records the amount field last handled, so the overflow and format handlers at the end
        ' can name the field that failed.
        Dim msgfld As String = "Amount"
        Dim detailCount As Integer = 0

        Try

            ' Runs first so that rows without invoice amounts have blank invoice columns and a
            ' blank Consolidate Field, which puts them in the ungrouped set selected below.
            FormatOutput()

            ' Distinct Consolidate Field values; each becomes one pass of the loop below.
            Dim _dtGroups As DataTable = Me._PreviewTable.DefaultView.ToTable("CHECK_GROUPING", True, "Consolidate Field")
            ' grouping is False only when the single distinct value is blank; here it only chooses
            ' the wording of the error messages.
            If _dtGroups.Rows.Count = 1 AndAlso CStr(_dtGroups.Rows(0)("Consolidate Field")).Trim() = "" Then
                grouping = False
            Else
                grouping = True
            End If

            For j As Integer = 0 To _dtGroups.Rows.Count - 1

                currentgrp = CStr(_dtGroups.Rows(j)("Consolidate Field")).Trim
                ' Matching on the trimmed value joins values that differ only in surrounding
                ' spaces; single quotes are doubled so the value stays inside the filter's string
                ' literal.
                _grpentry = _PreviewTable.Select("TRIM([Consolidate Field]) = '" + currentgrp.Replace("'", "''") + "'")

                For i As Integer = 0 To _grpentry.Length - 1
                    ' Counts rows across all groups and is the record number quoted in the
                    ' ungrouped error messages.
                    _recordCount = _recordCount + 1

                    ' Invoice columns are filled only when at least one of the three invoice
                    ' amounts is neither blank nor "0".
                    If Not ((_grpentry(i).Item("Invoice Amount").ToString.Trim = "" Or _grpentry(i).Item("Invoice Amount").ToString.Trim = "0") _
                            AndAlso (_grpentry(i).Item("TDS Amount").ToString.Trim = "" Or _grpentry(i).Item("TDS Amount").ToString.Trim = "0") _
                            AndAlso (_grpentry(i).Item("Net Amount-I").ToString.Trim = "" Or _grpentry(i).Item("Net Amount-I").ToString.Trim = "0")) Then

                        ' Invoice sequence: ungrouped rows are each a cheque with one invoice, so
                        ' they get 1; in a group it is the row's position, e.g. the third row gets
                        ' "I0003", since "000#" pads to four digits.
                        If currentgrp = "" Then
                            adjustinvseq = 1
                        Else
                            adjustinvseq = i + 1
                        End If

                        _grpentry(i).Item("File Type-I") = "INV1"
                        _grpentry(i).Item("Invoice Sequence No") = "I".ToString() & adjustinvseq.ToString("000#")

                        'Convert amount to decimal data type
                        If Decimal.TryParse(_grpentry(i).Item("Net Amount-I"), netamt) Then
                            ' These parsed, rounded values only drive the fill-in rules below; the
                            ' cell text is converted separately further down. Text that does not
                            ' parse counts as 0.
                            netamt = Math.Round(netamt, 2, MidpointRounding.AwayFromZero)
                        Else
                            netamt = 0
                        End If

                        If Decimal.TryParse(_grpentry(i).Item("Invoice Amount"), invamt) Then
                            invamt = Math.Round(invamt, 2, MidpointRounding.AwayFromZero)
                        Else
                            invamt = 0
                        End If

                        If Decimal.TryParse(_grpentry(i).Item("TDS Amount"), taxamt) Then
                            taxamt = Math.Round(taxamt, 2, MidpointRounding.AwayFromZero)
                        Else
                            taxamt = 0
                        End If

                        'Invoice Amount and Tax Amount
                        If invamt = 0 Then
                            ' A zero or unparseable Invoice Amount becomes 0, so the conversion
                            ' below has a number to work on.
                            _grpentry(i).Item("Invoice Amount") = 0
                        End If

                        ' Net Amount-I missing or zero: it is derived as Invoice Amount minus TDS
                        ' Amount, e.g. 1000 and 100 give 900. This happens before the division by
                        ' 100 below, so the derived value is converted along with the others.
                        If netamt = 0 Then

                            If invamt <> 0 Or taxamt <> 0 Then
                                invamt = invamt - taxamt
                                _grpentry(i).Item("Net Amount-I") = invamt
                            Else
                                ' Reached when the amount texts are non-empty yet parse to zero or
                                ' not at all, e.g. "0.00". Both amounts then take the Net Amount-D
                                ' of the first row in the selected set.
                                msgfld = "Net Amount-D"
                                _grpentry(i).Item("Net Amount-I") = _grpentry(0).Item("Net Amount-D")
                                _grpentry(i).Item("Invoice Amount") = _grpentry(0).Item("Net Amount-D")
                            End If

                        End If

                        ' With no invoice or tax figure, Invoice Amount takes Net Amount-I, e.g. a
                        ' Net Amount-I of 500 gives an Invoice Amount of 500.
                        If invamt = 0 And taxamt = 0 Then
                            _grpentry(i).Item("Invoice Amount") = _grpentry(i).Item("Net Amount-I")
                        End If

                        ' A zero TDS is written as 0 rather than left blank, so the conversion
                        ' below sees a number.
                        If taxamt = 0 Then
                            _grpentry(i).Item("TDS Amount") = 0
                        End If

                        ' When amounts arrive in minor units (IsAmountInDollars False), each is
                        ' divided by 100, rounded half away from zero to two places and written
                        ' back as text, e.g. "12345" becomes "123.45". The mask keeps one digit
                        ' before the point, so 0.5 prints "0.50". Convert.ToDecimal throws
                        ' FormatException on non-numeric text; that exception is handled at the
                        ' end of the method.
                        If _grpentry(i).Item("Invoice Amount").ToString() <> String.Empty Then
                            msgfld = "Invoice Amount"
                            If Not _DataModel.IsAmountInDollars Then
                                _grpentry(i).Item("Invoice Amount") = Convert.ToDecimal(_grpentry(i).Item("Invoice Amount").ToString) / 100
                            End If
                            _grpentry(i).Item("Invoice Amount") = Math.Round(Convert.ToDecimal(_grpentry(i).Item("Invoice Amount").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                        End If

                        If _grpentry(i).Item("TDS Amount").ToString() <> String.Empty Then
                            msgfld = "TDS Amount"
                            If Not _DataModel.IsAmountInDollars Then
                                _grpentry(i).Item("TDS Amount") = Convert.ToDecimal(_grpentry(i).Item("TDS Amount").ToString) / 100
                            End If
                            _grpentry(i).Item("TDS Amount") = Math.Round(Convert.ToDecimal(_grpentry(i).Item("TDS Amount").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                        End If

                        If _grpentry(i).Item("Net Amount-I").ToString() <> String.Empty Then
                            If Not _DataModel.IsAmountInDollars Then
                                _grpentry(i).Item("Net Amount-I") = Convert.ToDecimal(_grpentry(i).Item("Net Amount-I").ToString) / 100
                            End If
                            _grpentry(i).Item("Net Amount-I") = Math.Round(Convert.ToDecimal(_grpentry(i).Item("Net Amount-I").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                        End If
                    End If

                    ' Ungrouped rows each become a cheque of their own, with their own sequence
                    ' number and their own Net Amount-D added to the file total.
                    If currentgrp = "" Then

                        ' One counter numbers all cheques in the file, grouped and ungrouped, e.g.
                        ' "C0001", "C0002".
                        sequencenum = sequencenum + 1

                        _grpentry(i).Item("File Type-D") = "CHQ1"
                        _grpentry(i).Item("Cheque Sequence Number") = "C".ToString() & sequencenum.ToString("000#")
                        _grpentry(i).Item("Cheque Type") = "XCHQ"
                        _grpentry(i).Item("Currency-D") = "INR"

                        If _grpentry(i).Item("Net Amount-D").ToString() <> String.Empty Then
                            msgfld = "Net Amount-D"
                            If Not _DataModel.IsAmountInDollars Then
                                _grpentry(i).Item("Net Amount-D") = Convert.ToDecimal(_grpentry(i).Item("Net Amount-D").ToString) / 100
                            End If
                            _grpentry(i).Item("Net Amount-D") = Math.Round(Convert.ToDecimal(_grpentry(i).Item("Net Amount-D").ToString), 2, MidpointRounding.AwayFromZero).ToString("############0.00")
                        End If

                        ' A blank Addressee takes the Payee Name, the same fallback Validate
                        ' applies.
                        If _grpentry(i).Item("Addressee") = "" Then
                            _grpentry(i).Item("Addressee") = _grpentry(i).Item("Payee Name")
                        End If

                        'Get total amount
                        If Decimal.TryParse(_grpentry(i).Item("Net Amount-D"), netamt) Then
                            ' The total adds the converted and rounded amount, so it is in the
                            ' same units as the written cells.
                            totaldec = totaldec + netamt
                        End If

                    Else
                        ' Only a group's first row opens a cheque: the sequence number and
                        ' detailCount advance once per group, and all rows of the group carry the
                        ' same "C" number.
                        If i = 0 Then
                            sequencenum = sequencenum + 1
                            detailCount = detailCount + 1
                        End If

                        _grpentry(i).Item("File Type-D") = "CHQ1"
                        _grpentry(i).Item("Cheque Sequence Number") = "C".ToString() & sequencenum.ToString("000#")
                        ' Detail values are copied from the group's first row so all invoice rows
                        ' of one cheque show the same cheque data.
                        _grpentry(i).Item("Cheque Number") = _grpentry(0).Item("Cheque Number")
                        _grpentry(i).Item("Cheque Description") = _grpentry(0).Item("Cheque Description")
                        _grpentry(i).Item("Cheque Type") = "XCHQ"
                        _grpentry(i).Item("Customer Reference") = _grpentry(0).Item("Customer Reference")
                        _grpentry(i).Item("Cheque Date") = _grpentry(0).Item("Cheque Date")
                        _grpentry(i).Item("Digital Signatures") = _grpentry(0).Item("Digital Signatures")
                        _grpentry(i).Item("Delivery Option") = _grpentry(0).Item("Delivery Option")
                        _grpentry(i).Item("ZALVALIX Printing Location") = _grpentry(0).Item("ZALVALIX Printing Location")
                        _grpentry(i).Item("Currency-D") = "INR"
                        ' Row 0 is handled first, so when later rows copy its Net Amount-D it has
                        ' already been divided by 100. That is why the division below is limited
                        ' to i = 0; dividing the copy again would shrink it a hundredfold.
                        _grpentry(i).Item("Net Amount-D") = _grpentry(0).Item("Net Amount-D")

                        If _grpentry(i).Item("Net Amount-D").ToString() <> String.Empty Then
                            msgfld = "Net Amount-D"
                            ' Division by 100 happens once per group, on row 0; rounding and
                            ' formatting below apply to every row.
                            If Not _DataModel.IsAmountInDollars AndAlso i = 0 Then
                                _grpentry(i).Item("Net Amount-D") = Convert.ToDecimal(_grpentry(i).Item("Net Amount-D").ToString) / 100
                            End If
                            _grpentry(i).Item("Net Amount-D") = Math.Round(Convert.ToDecimal(_grpentry(i).Item("Net Amount-D").ToString), 2, MidpointRounding.AwayFromZero).ToString("############0.00")
                        End If

                        ' Addressee comes from row 0: its Addressee, or its Payee Name when that
                        ' is blank.
                        If _grpentry(0).Item("Addressee") = "" Then
                            _grpentry(i).Item("Addressee") = _grpentry(0).Item("Payee Name")
                        Else
                            _grpentry(i).Item("Addressee") = _grpentry(0).Item("Addressee")
                        End If

                        _grpentry(i).Item("Payee Name") = _grpentry(0).Item("Payee Name")
                        _grpentry(i).Item("Payee Address") = _grpentry(0).Item("Payee Address")
                        _grpentry(i).Item("Reserve 1-D") = _grpentry(0).Item("Reserve 1-D")
                        _grpentry(i).Item("Reserve 2-D") = _grpentry(0).Item("Reserve 2-D")
                        _grpentry(i).Item("Consolidate Field") = _grpentry(0).Item("Consolidate Field")

                        'Get total amount
                        If i = 0 Then
                            ' A grouped cheque's amount enters the total once, from its first row,
                            ' e.g. two groups of 100.00 and 250.50 add 350.50 however many invoice
                            ' rows they have.
                            If Decimal.TryParse(_grpentry(i).Item("Net Amount-D"), netamt) Then
                                totaldec = totaldec + netamt
                            End If
                        End If

                    End If

                Next
            Next

            ' Header values are kept on the first preview row: the file type, the number of
            ' cheques (the last sequence number) and the total of the cheque amounts.
            _PreviewTable.Rows(0).Item("File Type-H") = "PCP1"
            _PreviewTable.Rows(0).Item("No. of Cheque") = CStr(sequencenum)
            _PreviewTable.Rows(0).Item("Currency-H") = "INR"
            _PreviewTable.Rows(0).Item("Total Amount") = Math.Round(totaldec, 2, MidpointRounding.AwayFromZero).ToString("############0.00")

            ' Counts the groups with a non-blank Consolidate Field; ungrouped cheques are not
            ' included.
            _consolidatedRecordCount = detailCount

        Catch ex As ArithmeticException
            ' ArithmeticException covers Decimal overflow; the message names the group, or the
            ' record number, together with the field recorded in msgfld.
            If grouping Then
                Throw New MagicException(String.Format("Consolidate Field {0}: {1} Field exceeded the maximum limit.", currentgrp, msgfld))
            Else
                Throw New MagicException(String.Format("{0}: {1} Field: '{2}' exceeded the maximum limit.", "Record ", _recordCount, msgfld))
            End If
        Catch ex As FormatException
            ' FormatException comes from Convert.ToDecimal on text that is not a number.
            If grouping Then
                Throw New MagicException(String.Format("Consolidate Field {0}: {1} Field is either zero or an invalid numeric value.", currentgrp, msgfld))
            Else
                Throw New MagicException(String.Format("{0}: {1} Field: '{2}' is either zero or an invalid numeric value.", "Record ", _recordCount, msgfld))
            End If
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Compares each value's text length with the field's DataLength on every row, adding one error
    ''' per over-long value.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim rowIndex As Integer = 0
        Dim formatError As FileFormatError

        Try
            For Each _Row As DataRow In _PreviewTable.Rows
                For Each columnName As String In TblBankFields.Keys
                    ' Twelve is the number of entries in _headerFields; columns before that
                    ' ordinal are left out here, and GenerateHeader checks header-flagged fields
                    ' on row 0 instead.
                    If _PreviewTable.Columns(columnName).Ordinal >= 12 Then
                        If _Row(columnName).ToString().Length > TblBankFields.Item(columnName).DataLength.Value Then

                            formatError = New FileFormatError

                            formatError.ColumnName = columnName
                            formatError.ColumnOrdinalNo = _PreviewTable.Columns(columnName).Ordinal + 1
                            ' Record numbers are 1-based, so the first row reports 1; the column
                            ' ordinal is 1-based as well.
                            formatError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", rowIndex + 1, columnName, _
                                                                        TblBankFields.Item(columnName).DataLength.Value)
                            formatError.RecordNo = rowIndex + 1
                            _ValidationErrors.Add(formatError)

                            ' Over-long values are reported either way, but only fields the base
                            ' class does not treat as trimmable set _ErrorAtMandatoryField.
                            If Not IsAutoTrimmable(columnName) Then
                                _ErrorAtMandatoryField = True
                            End If

                        End If
                    End If
                Next
                rowIndex = rowIndex + 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Checks the preview rows and reports problems through AddValidationError, whose last argument
    ''' is False only for the Net Amount-D positivity check and the Net Amount-D versus Net Amount-I
    ''' mismatches. Header rules run on row 0, detail and invoice rules on every row. Along the way
    ''' it fills _dtCheckTotals for grouped rows, predicts _OutputFileLineCount, defaults Addressee,
    ''' fills a missing Net Amount-I, cleans free-text fields and replaces "|" in the fields it
    ''' checks.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim rowIndex As Integer = 0
        Dim dec As Decimal = 0
        Dim Group As String = ""

        ' IsMatch is True when the text holds any character other than 0-9, so a match means
        ' invalid, e.g. "12A4".
        Dim numericChk As Regex = New Regex("[^0-9]", RegexOptions.Compiled)
        Dim alphanumericChk As Regex = New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Dim alphanumericchkspace As Regex = New Regex("[^0-9A-Za-z\-\s]", RegexOptions.Compiled)
        Dim alphanumericchkspaceSpecial As Regex = New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
        Dim EmailRegex As Regex = New Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.Compiled)
        Dim alphanumericchkspaceSpecialAnd As Regex = New Regex("[^0-9A-Za-z\&\s]", RegexOptions.Compiled)

        Dim dtrowDate As Date
        Dim settlementBranch As String = ""
        Dim totaldec As Decimal = 0
        Dim netamt As Decimal = 0
        Dim invamt As Decimal = 0
        Dim taxamt As Decimal = 0
        Dim invalid As Boolean = True
        Dim travalid As Boolean = True
        Dim chequeType As String = ""
        Dim trailerdeterror As Boolean

        Try

            'Clear up check groupings
            _dtCheckTotals = Nothing
            ' Starts at 1 for the header line; ungrouped rows add 1 or 2 in the loop and each
            ' group adds 1 plus its row count after it.
            _OutputFileLineCount = 1

            For Each row As DataRow In _PreviewTable.Rows
                ' invalid ends True only when the row's invoice amounts are usable for the Net
                ' Amount-I checks. travalid is True only when Net Amount-D is a usable
                ' positive amount.
                invalid = True
                travalid = True
                ' totaldec ends as this row's usable Net Amount-D, or 0; taxamt is reused to hold
                ' the row's Net Amount-I, not a tax figure.
                totaldec = 0
                taxamt = 0
                ' Header values are read from row 0 only. chequeType (the Printing Method) is kept
                ' for all later rows, where BTMUBN makes detail fields required and PAYERO forces
                ' Digital Signatures to "N"; the method itself may be blank, BTMUBN or PAYERO.
                If rowIndex = 0 Then
                    chequeType = row("Printing Method").ToString.Trim()
                    ' Customer ID is required only for BTMUBN; when present it must be exactly 8
                    ' digits, e.g. "1234567" fails on length.
                    If row("Customer ID").ToString.Trim() = "" Then
                        If chequeType = "BTMUBN" Then
                            AddValidationError("Customer ID", (_PreviewTable.Columns("Customer ID").Ordinal + 1), _
                                String.Format(MsgReader.GetString("E09050010"), "Header", "", "Customer ID", "Printing Method is 'BTMUBN'"), rowIndex, True)
                        End If
                    Else
                        'C5.B9-Customer-Identifier
                        If numericChk.IsMatch(row("Customer ID").ToString()) Then
                            AddValidationError("Customer ID", (_PreviewTable.Columns("Customer ID").Ordinal + 1), _
                                String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), rowIndex, True)
                        End If
                        If row("Customer ID").ToString().Trim().Length <> 8 Then
                            AddValidationError("Customer ID", (_PreviewTable.Columns("Customer ID").Ordinal + 1), _
                            String.Format(MsgReader.GetString("E09050040"), "Header", "", "Customer ID", "8"), rowIndex, True)
                        End If
                    End If

                    'C5.B18-Payers-Account-Nijm
                    settlementBranch = ""
                    ' Settlement A/C No. must be 19 characters: 16 digits followed by "INR". Its
                    ' first three characters become settlementBranch, which the Delivery Option
                    ' rule compares with GetSettlementBranch of each row's Printing Location. When
                    ' the account is blank or the wrong length, settlementBranch stays empty.
                    If row("Settlement A/C No.").ToString.Trim() = "" Then
                        If chequeType = "BTMUBN" Then
                            AddValidationError("Settlement A/C No.", (_PreviewTable.Columns("Settlement A/C No.").Ordinal + 1), _
                            String.Format(MsgReader.GetString("E09050010"), "Header", "", "Settlement A/C No.", "Printing Method is 'BTMUBN'"), rowIndex, True)
                        End If
                    Else
                        If row("Settlement A/C No.").ToString.Trim().Length = 19 Then
                            Group = row("Settlement A/C No.").ToString.Substring(0, 16)
                            settlementBranch = row("Settlement A/C No.").ToString.Substring(0, 3)

                            If numericChk.IsMatch(Group) Then
                                AddValidationError("Settlement A/C No.", (_PreviewTable.Columns("Settlement A/C No.").Ordinal + 1), _
                                String.Format("Header: Field: '{0}' is invalid. The first 16 characters must be numeric.", "Settlement A/C No."), rowIndex, True)
                            End If

                            Group = row("Settlement A/C No.").ToString.Substring(16)
                            If Not Group = "INR" Then
                                AddValidationError("Settlement A/C No.", (_PreviewTable.Columns("Settlement A/C No.").Ordinal + 1), _
                                String.Format("Header: Field: '{0}' currency is invalid.", "Settlement A/C No."), rowIndex, True)
                            End If
                        Else
                            AddValidationError("Settlement A/C No.", (_PreviewTable.Columns("Settlement A/C No.").Ordinal + 1), _
                            String.Format(MsgReader.GetString("E09030100"), "Header", "", "Settlement A/C No."), rowIndex, True)
                        End If
                    End If

                    'C5.B19-Issue-Date
                    If row("Cheque Printing Date").ToString.Trim() = "" Then
                        If chequeType = "BTMUBN" Then
                            AddValidationError("Cheque Printing Date", (_PreviewTable.Columns("Cheque Printing Date").Ordinal + 1), _
                                 String.Format(MsgReader.GetString("E09050010"), "Header", "", "Cheque Printing Date", "Printing Method is 'BTMUBN'"), rowIndex, True)
                        End If
                    Else
                        ' The printing date must match the configured format; once it does, the
                        ' parsed date is compared with today, which is accepted, while any earlier
                        ' day is an error.
                        If Not HelperModule.IsDateDataType(row("Cheque Printing Date").ToString(), TblBankFields("Cheque Printing Date").DateFormat, False) Then
                            AddValidationError("Cheque Printing Date", (_PreviewTable.Columns("Cheque Printing Date").Ordinal + 1), _
                                String.Format(MsgReader.GetString("E09030060"), "Header", "", "Cheque Printing Date", TblBankFields("Cheque Printing Date").DateFormat), rowIndex, True)
                        Else
                            If HelperModule.IsDateDataType(row("Cheque Printing Date").ToString(), "", TblBankFields("Cheque Printing Date").DateFormat, dtrowDate, True) Then
                                If dtrowDate < Date.Today Then
                                    AddValidationError("Cheque Printing Date", (_PreviewTable.Columns("Cheque Printing Date").Ordinal + 1), _
                                        String.Format(MsgReader.GetString("E09030070"), "Header", "", "Cheque Printing Date"), rowIndex, True)
                                End If
                            End If
                        End If
                    End If
                    'C5.B20-Printing-Method
                    If chequeType <> "" AndAlso chequeType <> "BTMUBN" AndAlso chequeType <> "PAYERO" Then
                        AddValidationError("Printing Method", (_PreviewTable.Columns("Printing Method").Ordinal + 1), _
                        String.Format(MsgReader.GetString("E09030100"), "Header", "", "Printing Method"), rowIndex, True)
                    End If

                    'C5.B23-Grand-Total-Amount-Nijm
                    If row("Total Amount").ToString().IndexOf(".") > 15 Then
                        ' Reached when more than 15 characters precede the decimal point; text
                        ' without a point gives IndexOf -1 and goes on to the positivity check.
                        AddValidationError("Total Amount", (_PreviewTable.Columns("Total Amount").Ordinal + 1), _
                                String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Header", "", "Total Amount", "15"), _
                                            rowIndex, True)
                    Else
                        ' Val reads the leading number, so blank or non-numeric text counts as 0
                        ' and is reported as not positive.
                        If Val(row("Total Amount").ToString()) <= 0 Then
                            AddValidationError("Total Amount", (_PreviewTable.Columns("Total Amount").Ordinal + 1), _
                                         String.Format(MsgReader.GetString("E09050080"), "Header", "", "Total Amount"), _
                                         rowIndex, True)
                        End If
                    End If
                End If

                'C5.B2-Cheque-Number
                If row("Cheque Number").ToString().Trim() <> "" Then
                    ' Cheque Number is optional; when given it must be six digits. FormatOutput
                    ' pads shorter numbers with zeros, e.g. "123" to "000123".
                    If numericChk.IsMatch(row("Cheque Number").ToString()) Then
                        AddValidationError("Cheque Number", _PreviewTable.Columns("Cheque Number").Ordinal + 1, _
                                String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Cheque Number"), rowIndex + 1, True)
                    End If
                    If row("Cheque Number").ToString().Trim().Length <> 6 Then
                        AddValidationError("Cheque Number", (_PreviewTable.Columns("Cheque Number").Ordinal + 1), _
                        String.Format(MsgReader.GetString("E09050040"), "Record", rowIndex + 1, "Cheque Number", "6"), rowIndex + 1, True)
                    End If
                End If

                'C5.B7-Cheque-Date
                If row("Cheque Date").ToString() <> "" Then
                    ' Cheque Date must match the configured format and must not be before today.
                    If Not HelperModule.IsDateDataType(row("Cheque Date").ToString(), TblBankFields("Cheque Date").DateFormat, False) Then
                        AddValidationError("Cheque Date", (_PreviewTable.Columns("Cheque Date").Ordinal + 1), _
                            String.Format(MsgReader.GetString("E09030060"), "Record", rowIndex + 1, "Cheque Date", TblBankFields("Cheque Date").DateFormat), rowIndex + 1, True)
                    Else
                        If HelperModule.IsDateDataType(row("Cheque Date").ToString(), "", TblBankFields("Cheque Date").DateFormat, dtrowDate, True) Then
                            If dtrowDate < Date.Today Then
                                AddValidationError("Cheque Date", (_PreviewTable.Columns("Cheque Date").Ordinal + 1), _
                                    String.Format(MsgReader.GetString("E09030070"), "Record", rowIndex + 1, "Cheque Date"), rowIndex + 1, True)
                            End If
                        End If
                    End If
                End If

                'C5.B8-Digital-Signature
                If row("Digital Signatures").ToString() <> "" Then
                    ' Digital Signatures must be exactly "Y" or "N" (case-sensitive), and "N" when
                    ' the Printing Method is PAYERO.
                    If row("Digital Signatures").ToString() <> "Y" AndAlso row("Digital Signatures").ToString() <> "N" Then
                        AddValidationError("Digital Signatures", (_PreviewTable.Columns("Digital Signatures").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09030100"), "Record", rowIndex + 1, "Digital Signatures"), rowIndex + 1, True)
                    Else
                        If chequeType = "PAYERO" Then
                            If row("Digital Signatures").ToString() <> "N" Then
                                AddValidationError("Digital Signatures", (_PreviewTable.Columns("Digital Signatures").Ordinal + 1), _
                                                String.Format(MsgReader.GetString("E09050030") & " Value must be 'N' when Printing Method is 'PAYERO'.", "Record", rowIndex + 1, "Digital Signatures"), rowIndex + 1, True)
                            End If
                        End If
                    End If
                End If

                'C5.B9-Delivery-Option
                If row("Delivery Option").ToString().Trim() = "" Then
                    If chequeType = "BTMUBN" Then
                        AddValidationError("Delivery Option", (_PreviewTable.Columns("Delivery Option").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09050010"), "Record", rowIndex + 1, "Delivery Option", "Printing Method is 'BTMUBN'"), rowIndex + 1, True)
                    End If
                Else
                    ' Delivery Option must be OTC, CTA or CTP. CTP is refused when Digital
                    ' Signatures is "N", and also when it is "Y" but the Printing Location's
                    ' branch differs from settlementBranch.
                    If row("Delivery Option").ToString() <> "OTC" AndAlso row("Delivery Option").ToString() <> "CTA" AndAlso row("Delivery Option").ToString() <> "CTP" Then
                        AddValidationError("Delivery Option", (_PreviewTable.Columns("Delivery Option").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09030100"), "Record", rowIndex + 1, "Delivery Option"), rowIndex + 1, True)
                    Else
                        If row("Digital Signatures").ToString() = "N" AndAlso (row("Delivery Option").ToString() <> "OTC" AndAlso row("Delivery Option").ToString() <> "CTA") Then
                            AddValidationError("Delivery Option", (_PreviewTable.Columns("Delivery Option").Ordinal + 1), _
                                         String.Format(MsgReader.GetString("E09050030") & " Value must be 'OTC' or 'CTA' when Digital Signature is 'N'.", "Record", rowIndex + 1, "Delivery Option"), rowIndex + 1, True)
                        End If
                        ' Example: location "BBY" maps to "612", so with a settlement account
                        ' starting "611" a CTP row is an error. With an empty settlementBranch, no
                        ' listed location matches.
                        If row("Digital Signatures").ToString() = "Y" AndAlso GetSettlementBranch(row("ZALVALIX Printing Location").ToString()) <> settlementBranch _
                            AndAlso (row("Delivery Option").ToString() <> "OTC" AndAlso row("Delivery Option").ToString() <> "CTA") Then
                            AddValidationError("Delivery Option", (_PreviewTable.Columns("Delivery Option").Ordinal + 1), _
                                             String.Format(MsgReader.GetString("E09050030") & " Value must be 'OTC' or 'CTA' when Digital Signature is 'Y' and Printing Location is not the same as the Settlement Branch.", "Record", rowIndex + 1, "Delivery Option"), rowIndex + 1, True)
                        End If
                    End If
                End If

                'C5.B10-Printing-Location

                If row("ZALVALIX Printing Location").ToString().Trim() = "" Then
                    If chequeType = "BTMUBN" Then
                        AddValidationError("ZALVALIX Printing Location", (_PreviewTable.Columns("ZALVALIX Printing Location").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09050010"), "Record", rowIndex + 1, "ZALVALIX Printing Location", "Printing Method is 'BTMUBN'"), rowIndex + 1, True)
                    End If
                Else
                    ' Printing Location must be one of the four codes GetSettlementBranch maps;
                    ' blank is an error only for BTMUBN.
                    If row("ZALVALIX Printing Location").ToString() <> "NDL" AndAlso row("ZALVALIX Printing Location").ToString() <> "BBY" AndAlso
                       row("ZALVALIX Printing Location").ToString() <> "CNI" AndAlso row("ZALVALIX Printing Location").ToString() <> "BGL" Then
                        AddValidationError("ZALVALIX Printing Location", (_PreviewTable.Columns("ZALVALIX Printing Location").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09030100"), "Record", rowIndex + 1, "ZALVALIX Printing Location"), rowIndex + 1, True)
                    End If
                End If

                'C5.B12-Net-Amount-Nijm
                If row("Net Amount-D") <> "" Then
                    If Not Decimal.TryParse(row("Net Amount-D"), dec) Then
                        AddValidationError("Net Amount-D", (_PreviewTable.Columns("Net Amount-D").Ordinal + 1),
                                            String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Net Amount-D"), rowIndex + 1, True)

                        travalid = False
                    Else
                        ' A non-positive amount is reported here only for unconsolidated data,
                        ' with False as the last argument; ConversionValidation reports it for
                        ' consolidated data.
                        If Not IsConsolidated Then
                            If Val(row("Net Amount-D").ToString()) <= 0 Then
                                AddValidationError("Net Amount-D", (_PreviewTable.Columns("Net Amount-D").Ordinal + 1), _
                                                     String.Format(MsgReader.GetString("E09050080"), "Record", rowIndex + 1, "Net Amount-D"), _
                                                     rowIndex + 1, False)
                                travalid = False
                            End If
                        End If

                        ' At most 13 digits are allowed before the point; e.g.
                        ' 12345678901234.00 has 14 and is rejected.
                        If Decimal.Truncate(dec).ToString().Length > 13 Then
                            AddValidationError("Net Amount-D", (_PreviewTable.Columns("Net Amount-D").Ordinal + 1), _
                                            String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", rowIndex + 1, "Net Amount-D", "13"), _
                                            rowIndex + 1, True)
                            travalid = False
                        End If

                        If dec <= 0 Then
                            travalid = False
                        End If

                        ' IIf evaluates both branches, which is harmless here since both are plain
                        ' values.
                        totaldec = IIf(travalid, dec, 0)
                    End If
                Else
                    travalid = False
                End If

                '--Informasi Tambahan-- 
                '== Serchable Field C5.B13-Payee-Name-1
                '== Serchable Field C5.B14-Payee-Name-2 
                If row("Addressee") = "" Then
                    ' A blank Addressee takes the trimmed Payee Name.
                    row("Addressee") = row("Payee Name").ToString.Trim
                End If

                ' CTP delivery needs a Payee Address.
                If row("Delivery Option").ToString.Trim = "CTP" AndAlso row("Payee Address").ToString.Trim = "" Then
                    AddValidationError("Payee Address", (_PreviewTable.Columns("Payee Address").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09050010"), "Record", rowIndex + 1, "Payee Address", "Delivery Option is 'CTP'"), rowIndex + 1, True)
                End If

                ' A row whose three invoice amounts are all blank or "0" has no invoice: invalid
                ' becomes False, and when ungrouped the row adds one output line, the cheque line.
                If (row("Invoice Amount").ToString().Trim = "" Or row("Invoice Amount").ToString().Trim = "0") _
                    AndAlso (row("TDS Amount").ToString().Trim = "" Or row("TDS Amount").ToString().Trim = "0") _
                    AndAlso (row("Net Amount-I").ToString().Trim = "" Or row("Net Amount-I").ToString().Trim = "0") Then

                    invalid = False

                    ' Grouped rows are counted after the loop from INV_CNT, so only ungrouped rows
                    ' add to the count here.
                    If row("Consolidate Field").ToString().Trim = "" Then
                        _OutputFileLineCount = _OutputFileLineCount + 1
                    End If

                Else

                    ' Invoice Date is optional but must match the configured format when present.
                    If row("Invoice Date").ToString() <> "" AndAlso Not HelperModule.IsDateDataType(row("Invoice Date").ToString(), TblBankFields("Invoice Date").DateFormat, False) Then
                        AddValidationError("Invoice Date", (_PreviewTable.Columns("Invoice Date").Ordinal + 1), _
                                            String.Format(MsgReader.GetString("E09030060"), "Record", rowIndex + 1, "Invoice Date", TblBankFields("Invoice Date").DateFormat), rowIndex + 1, True)
                    End If

                    '== C5.B16-Invoice-Amount
                    If row("Invoice Amount").ToString().Trim <> "" Then
                        ' Invoice Amount must parse and must have at most 12 characters before its
                        ' decimal point; when it is zero, Net Amount-I must parse to a non-zero
                        ' value.
                        If Not Decimal.TryParse(row("Invoice Amount"), dec) Then
                            AddValidationError("Invoice Amount", (_PreviewTable.Columns("Invoice Amount").Ordinal + 1),
                                                String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Invoice Amount"), rowIndex + 1, True)
                            invalid = False
                        Else
                            If dec.ToString.IndexOf(".") > 0 AndAlso dec.ToString.Substring(0, dec.ToString.IndexOf(".")).Length > 12 Then
                                AddValidationError("Invoice Amount", (_PreviewTable.Columns("Invoice Amount").Ordinal + 1),
                                            String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", rowIndex + 1, "Invoice Amount", "12"), rowIndex + 1, True)
                                invalid = False
                            End If

                            invamt = dec

                            ' A zero invoice amount is acceptable only if Net Amount-I supplies
                            ' the figure.
                            If invamt = 0 Then
                                If Decimal.TryParse(row("Net Amount-I"), dec) Then
                                    If dec = 0 Then

                                        AddValidationError("Invoice Amount", (_PreviewTable.Columns("Invoice Amount").Ordinal + 1),
                                                      String.Format(MsgReader.GetString("E09030190"), "Record", rowIndex + 1, "Invoice Amount", "12"), rowIndex + 1, True)
                                        invalid = False

                                    End If
                                Else
                                    AddValidationError("Invoice Amount", (_PreviewTable.Columns("Invoice Amount").Ordinal + 1),
                                    String.Format(MsgReader.GetString("E09030190"), "Record", rowIndex + 1, "Invoice Amount", "12"), rowIndex + 1, True)
                                    invalid = False
                                End If
                            End If
                        End If
                    End If
                    '=== C5.B17-Tax-Amount
                    Dim taxamount As Decimal = 0
                    ' TDS Amount must parse and have at most 12 integer digits; taxamount keeps
                    ' the value only when it passes and otherwise stays 0 for the blank Net
                    ' Amount-I check below.
                    If row("TDS Amount").ToString().Trim <> "" Then
                        If Not Decimal.TryParse(row("TDS Amount"), dec) Then
                            AddValidationError("TDS Amount", (_PreviewTable.Columns("TDS Amount").Ordinal + 1),
                                                String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "TDS Amount"), rowIndex + 1, True)
                            invalid = False
                        Else
                            If Decimal.Truncate(dec).ToString.Length > 12 Then
                                AddValidationError("TDS Amount", (_PreviewTable.Columns("TDS Amount").Ordinal + 1),
                                                    String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", rowIndex + 1, "TDS Amount", "12"), rowIndex + 1, True)

                                invalid = False
                            Else
                                taxamount = dec
                            End If
                        End If
                    End If
                    '== C5.B18-Net-Amount
                    If row("Net Amount-I").ToString().Trim <> "" Then
                        ' Net Amount-I must parse with at most 12 characters before the point; a
                        ' zero value needs a non-zero Invoice Amount.
                        If Not Decimal.TryParse(row("Net Amount-I"), dec) Then
                            AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1),
                                                String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Net Amount-I"), rowIndex + 1, True)

                            invalid = False
                        Else
                            If dec.ToString.IndexOf(".") > 0 AndAlso dec.ToString.Substring(0, dec.ToString.IndexOf(".")).Length > 12 Then

                                AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1), _
                                    String.Format("{0}: {1} Field: '{2}' should not include more than {3} integers.", "Record", rowIndex + 1, "Net Amount-I", "12"), rowIndex + 1, True)

                                invalid = False

                            End If

                            netamt = dec
                            'Net Amount is 0
                            If netamt = 0 Then
                                If Decimal.TryParse(row("Invoice Amount"), dec) Then
                                    If dec = 0 Then
                                        AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1),
                                            String.Format("Record: {0} Field: '{1}' cannot be zero.", rowIndex + 1, "Net Amount-I"), rowIndex + 1, True)
                                        invalid = False
                                    End If
                                Else
                                    AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1),
                                                String.Format("Record: {0} Field: '{1}' cannot be zero.", rowIndex + 1, "Net Amount-I"), rowIndex + 1, True)
                                    invalid = False
                                End If

                            End If
                        End If
                    Else
                        'Net Amount is 0
                        If Decimal.TryParse(row("Invoice Amount"), dec) Then
                            ' Net Amount-I is blank here: Invoice Amount must parse, and it and
                            ' TDS must not both be zero, since Net Amount-I is then derived as
                            ' Invoice minus TDS.
                            If taxamount = 0 And dec = 0 Then
                                AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1),
                                            String.Format(MsgReader.GetString("E09030190"), "Record", rowIndex + 1, "Net Amount-I"), rowIndex + 1, True)
                                invalid = False
                            End If
                        Else
                            AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1),
                                                      String.Format(MsgReader.GetString("E09030190"), "Record", rowIndex + 1, "Net Amount-I"), rowIndex + 1, True)
                            invalid = False
                        End If
                    End If

                    ' Every invoice check passed: amounts are rounded to two places and Net
                    ' Amount-I is compared with Invoice Amount minus TDS Amount. For example,
                    ' 1000.00 - 100.00 = 900.00, so a Net Amount-I of 850.00 is an error.
                    If invalid Then

                        If Decimal.TryParse(row("Net Amount-I"), netamt) Then
                            netamt = Math.Round(netamt, 2, MidpointRounding.AwayFromZero)
                        Else
                            netamt = 0
                        End If

                        If Decimal.TryParse(row("Invoice Amount"), invamt) Then
                            invamt = Math.Round(invamt, 2, MidpointRounding.AwayFromZero)
                        Else
                            invamt = 0
                        End If

                        If Decimal.TryParse(row("TDS Amount"), taxamount) Then
                            taxamount = Math.Round(taxamount, 2, MidpointRounding.AwayFromZero)
                        Else
                            taxamount = 0
                        End If

                        invamt = invamt - taxamount

                        ' The comparison is skipped when either side is zero, because a zero Net
                        ' Amount-I is filled in just below.
                        If invamt <> 0 AndAlso netamt <> 0 AndAlso invamt <> netamt Then
                            AddValidationError("Net Amount-I", (_PreviewTable.Columns("Net Amount-I").Ordinal + 1),
                                                String.Format("Record: {0} Field: '{1}' must be equal to Invoice Amount - TDS Amount.", rowIndex + 1, "Net Amount-I"), rowIndex + 1, True)
                        End If

                        ' A zero or blank Net Amount-I is replaced with the difference, so later
                        ' steps and the output see a value.
                        If netamt = 0 Then
                            row("Net Amount-I") = invamt
                        End If
                        ' From here taxamt carries the row's Net Amount-I for the comparisons with
                        ' Net Amount-D.
                        taxamt = row("Net Amount-I")

                    Else
                        ' An invoice check failed: Net Amount-I counts as 0 and travalid is
                        ' cleared, which also marks the row's group as not to be validated in
                        ' SetCheckTotals.
                        taxamt = 0
                        travalid = False
                    End If

                    ' An ungrouped row with an invoice adds two output lines: cheque and invoice.
                    If row("Consolidate Field").ToString().Trim = "" Then
                        _OutputFileLineCount = _OutputFileLineCount + 2
                    End If
                End If

                '== Cek selisih data total net amount dan detail net amount
                If row("Consolidate Field").ToString().Trim <> "" Then
                    ' Grouped rows are compared as a group after the loop, once SetCheckTotals has
                    ' gathered them.
                    SetCheckTotals(row("Consolidate Field").ToString().Trim(), rowIndex + 1, travalid, totaldec, taxamt)
                Else
                    ' An ungrouped row's Net Amount-D must equal its Net Amount-I, e.g. 500.00
                    ' against 450.00 raises this error.
                    If invalid AndAlso totaldec <> taxamt Then
                        AddValidationError("Net Amount-D", (_PreviewTable.Columns("Net Amount-D").Ordinal + 1), _
                                                    String.Format("Record: {0} Field: '{1}' must be equal to Net Amount-I. Please correct the Amounts or Override 'Net Amount-D' during Conversion.", _
                                                                    rowIndex + 1, "Net Amount-D"), rowIndex + 1, False)
                    End If
                End If

                ' Row 0 is checked for every field; later rows skip header fields, which are read
                ' from row 0 only.
                For Each fld As String In TblBankFields.Keys
                    If rowIndex <= 0 OrElse Not TblBankFields(fld).Header Then

                        Select Case fld.ToUpper()
                            ' Non-printable characters in these four free-text fields are replaced
                            ' rather than reported; in any other field they are an error that also
                            ' sets _ErrorAtMandatoryField.
                            Case "CHEQUE DESCRIPTION", "CUSTOMER REFERENCE", "ADDRESSEE", "INVOICE DESCRIPTION"
                                If ContainsNonPrintableChar(row(fld).ToString().Trim) Then
                                    row(fld) = ReplacePrintableChar(row(fld).ToString)
                                End If
                            Case Else
                                If ContainsNonPrintableChar(row(fld).ToString().Trim) Then
                                    Dim formatError As FileFormatError

                                    formatError = New FileFormatError
                                    formatError.ColumnName = fld
                                    formatError.ColumnOrdinalNo = _PreviewTable.Columns(fld).Ordinal + 1

                                    If TblBankFields(fld).Header Then
                                        formatError.Description = String.Format("Header: {0} Field: '{1}' contains non-single byte characters.", "", fld)
                                        formatError.RecordNo = 0
                                    Else
                                        formatError.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", rowIndex + 1, fld)
                                        formatError.RecordNo = rowIndex + 1
                                    End If

                                    _ValidationErrors.Add(formatError)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select

                        ' "|" separates fields in the output lines and in _Header, which
                        ' GenerateFile splits on "|", so any pipe in the data becomes a space.
                        row(fld) = row(fld).ToString().Replace("|", " ")
                    End If
                Next

                rowIndex = rowIndex + 1
            Next

            ''---17. Checking in a group, the number of invoice records cannot exceed 2500 invoice records limit.
            trailerdeterror = False
            ' Each group adds one cheque line plus INV_CNT lines. The remaining checks run only
            ' when VALIDATE is "1", meaning no row of the group failed a Net Amount-D or invoice
            ' check; the If relies on VB converting the strings "1" and "0" to Boolean.
            If Not _dtCheckTotals Is Nothing Then
                For cntr As Integer = 0 To _dtCheckTotals.Rows.Count - 1
                    _OutputFileLineCount = _OutputFileLineCount + 1
                    _OutputFileLineCount = _OutputFileLineCount + CInt(_dtCheckTotals.Rows(cntr)("INV_CNT"))

                    If _dtCheckTotals.Rows(cntr)("VALIDATE") Then
                        ' More than 2498 invoice rows in a group is an error on each of its rows;
                        ' 2498 invoice lines plus the cheque line and the header make the 2500
                        ' lines GenerateFile puts in one file.
                        If Decimal.Compare(_dtCheckTotals.Rows(cntr)("INV_CNT"), 2498) > 0 Then
                            ' ROW_NUMBER holds the group's 1-based row numbers joined by commas,
                            ' e.g. "3,7,12", so each row gets its own message.
                            For Each strLine As String In CStr(_dtCheckTotals.Rows(cntr)("ROW_NUMBER")).Split(","c)
                                AddValidationError("Consolidate Field", _PreviewTable.Columns("Consolidate Field").Ordinal + 1, _
                                                    String.Format("Record: {0} Field: {1} - '" & CStr(_dtCheckTotals.Rows(cntr)("CHECK_GROUPING")) & "' Invoice Records cannot exceed the {2} record limit.",
                                                            CInt(strLine), _
                                                            "Consolidate Field", _
                                                            "2500"), _
                                                 CInt(strLine), True)
                            Next
                        End If

                        ' A group whose Net Amount-I sum is zero or negative is an error on each
                        ' of its rows, except a row with no invoice amounts at all when the sum is
                        ' exactly zero.
                        If Decimal.Compare(_dtCheckTotals.Rows(cntr)("NET_AMT_I"), 0) <= 0 Then

                            For Each strLine As String In CStr(_dtCheckTotals.Rows(cntr)("ROW_NUMBER")).Split(","c)

                                trailerdeterror = False
                                ' Row numbers are 1-based, hence the -1 to index the preview
                                ' table.
                                Dim drDets As DataRow = _PreviewTable.Rows(CInt(strLine) - 1)

                                If Decimal.Compare(_dtCheckTotals.Rows(cntr)("NET_AMT_I"), 0) = 0 _
                                        AndAlso (drDets("Invoice Amount").ToString().Trim = "" Or drDets("Invoice Amount").ToString().Trim = "0") _
                                        AndAlso (drDets("TDS Amount").ToString().Trim = "" Or drDets("TDS Amount").ToString().Trim = "0") _
                                        AndAlso (drDets("Net Amount-I").ToString().Trim = "" Or drDets("Net Amount-I").ToString().Trim = "0") Then
                                    trailerdeterror = True
                                End If

                                If Not trailerdeterror Then
                                    AddValidationError("Net Amount-I", _PreviewTable.Columns("Net Amount-I").Ordinal + 1, _
                                                            String.Format(MsgReader.GetString("E09050080"), "Record", _
                                                                    CInt(strLine), "Total Net Amount-I"), _
                                                              CInt(strLine), True)
                                End If
                            Next
                        Else

                            ' For a positive invoice sum, the cheque amount (NET_AMT_D, stored
                            ' from the group's first row) must equal the sum of the group's Net
                            ' Amount-I. For example, 500.00 against invoices of 200.00 and 250.00
                            ' reports every row of the group.
                            If Decimal.Compare(_dtCheckTotals.Rows(cntr)("INV_CNT"), 1) > 0 OrElse Decimal.Compare(_dtCheckTotals.Rows(cntr)("NET_AMT_I"), 0) <> 0 Then
                                If (Decimal.Compare(_dtCheckTotals.Rows(cntr)("NET_AMT_D"), _dtCheckTotals.Rows(cntr)("NET_AMT_I")) <> 0) Then
                                    For Each strLine As String In CStr(_dtCheckTotals.Rows(cntr)("ROW_NUMBER")).Split(","c)
                                        AddValidationError("Net Amount-D", _PreviewTable.Columns("Net Amount-D").Ordinal + 1, _
                                                String.Format("Record: {0} Field: '{1}' must be equal to the Total Net Amount-I  {2}. Please correct the Amounts or Override 'Net Amount-D' during Conversion.", _
                                                    CInt(strLine), _
                                                    "Net Amount-D", _
                                                    _dtCheckTotals.Rows(cntr)("NET_AMT_I")), _
                                             CInt(strLine), False)
                                    Next
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Throw New Exception("Error on validating Records: " & ex.Message.ToString())
        End Try


    End Sub


    ''' <summary>
    ''' Required override; this format has no SWIFT character substitution.
    ''' </summary>
    Protected Overrides Sub ReplaceSWIFTCharacters()
        '' Nothing to Implement
    End Sub

    ''' <summary>
    ''' The base-class consolidation entry point is refused for this format; the merge logic is in
    ''' GenerateConsolidatedDataXX, which is not an override.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(_groupByFields As System.Collections.Generic.List(Of String), _referenceFields As System.Collections.Generic.List(Of String), _appendText As System.Collections.Generic.List(Of String))
        Throw New MagicException(String.Format("File Format '{0}' does not support Data Consolidation", FileFormatName))
    End Sub

    ''' <summary>
    ''' Merges preview rows that share the same group-by values into one row each, summing the
    ''' amounts and joining reference values. It then replaces _PreviewTable with the merged rows
    ''' and reruns formatting and the validation steps. Amount text is checked before any row is
    ''' changed, so a bad amount throws while the preview is still as it was.
    ''' </summary>
    Public Sub GenerateConsolidatedDataXX(ByVal GroupByFields As List(Of String), _
                                    ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))

        ' Nothing to group by: the preview table is left unchanged.
        If GroupByFields.Count = 0 Then Exit Sub

        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        Dim _filterString As String
        Dim _filterList As List(Of String)
        Dim _totalNetAmountD As Decimal
        Dim _totalNetAmountI As Decimal
        Dim _rowNo As Integer

        'Consolidate only when at least one row has a Consolidate Field value
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            ' When the only group-by field is Consolidate Field and every row leaves it blank, all
            ' rows would share one filter and merge into a single row; instead IsConsolidated is
            ' cleared and the table is kept.
            Dim hasGroup As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If row("Consolidate Field").ToString().Trim() <> String.Empty Then
                    hasGroup = True
                    Exit For
                End If
            Next
            If Not hasGroup Then
                IsConsolidated = False
                Exit Sub
            End If
        End If

        ' When ReferenceFields is empty one blank slot remains; the loops below skip it because
        ' its field name has zero length.
        Dim _groupByFields(CInt(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))) As String
        Dim _referenceFields(CInt(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1)), 1) As String

        _referenceFields(0, 0) = ""
        _referenceFields(0, 1) = ""

        For idx As Integer = 0 To GroupByFields.Count - 1
            _groupByFields(idx) = GroupByFields(idx)
        Next

        ' Column 0 of _referenceFields holds the text placed before the joined values and column 1
        ' the field name; missing AppendText entries become blank.
        For idx As Integer = 0 To ReferenceFields.Count - 1
            If idx < AppendText.Count Then
                _referenceFields(idx, 0) = AppendText(idx)
            Else
                _referenceFields(idx, 0) = ""
            End If
            _referenceFields(idx, 1) = ReferenceFields(idx)
        Next

        _filterString = String.Empty
        _filterList = New List(Of String)
        _totalNetAmountD = 0
        _totalNetAmountI = 0
        ' Holds one joined reference value per reference field index, up to index 28.
        Dim _refValues(28) As String
        _rowNo = 0

        'Check the amount fields before consolidating
        For Each row As DataRow In _PreviewTable.Rows
            ' Net Amount-D must parse on every row, and Net Amount-I whenever it is present; the
            ' first failure throws with its 1-based record number.
            _rowNo = _rowNo + 1
            If row("Net Amount-D") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", _rowNo, "Net Amount-D"))
            End If
            Dim amountD As String = row("Net Amount-D").ToString()
            Dim parsedAmount As Decimal = 0
            If Not Decimal.TryParse(amountD, parsedAmount) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", _rowNo, "Net Amount-D"))
            End If
            ' A blank Net Amount-I is allowed and is summed as 0 further down.
            If row("Net Amount-I") IsNot Nothing AndAlso row("Net Amount-I").ToString() <> "" Then
                Dim amountI As String = row("Net Amount-I").ToString()
                parsedAmount = 0
                If Not Decimal.TryParse(amountI, parsedAmount) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", _rowNo, "Net Amount-I"))
                End If
            End If
        Next

        Try
            ' The view is bound to the preview table, so changes made through it, such as the sign
            ' flip and the totals below, land in the preview rows.
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable()

            ' The merged table has every preview column, typed as String.
            For Each col As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(col.ColumnName, GetType(String))
            Next

            ' Group-by names are replaced by the matching TblBankFields key, compared
            ' case-insensitively, so filters and row lookups use the exact column name.
            For idx As Integer = 0 To _groupByFields.GetUpperBound(0)
                If _groupByFields(idx).Trim().Length <> 0 Then
                    For Each bankField As String In TblBankFields.Keys
                        If bankField.ToUpper() = _groupByFields(idx).ToUpper() Then
                            _groupByFields(idx) = bankField
                        End If
                    Next
                End If
            Next

            ' One filter per distinct combination of group-by values; for example, grouping by
            ' Payee Name, a row holding ABC gives a filter that compares Payee Name with 'ABC',
            ' with the column name and value escaped by HelperModule. Repeats are dropped through
            ' IndexOf, keeping first-seen order.
            For Each row As DataRow In _PreviewTable.Rows
                _filterString = "1=1"
                For Each fld As String In _groupByFields
                    If Not HelperModule.IsNothingOrEmptyString(fld) Then
                        _filterString = String.Format("{0} AND {1} = '{2}'", _filterString, HelperModule.EscapeSpecialCharsForColumnName(fld), HelperModule.EscapeSingleQuote(row(fld).ToString()))
                    End If
                Next
                ' The "1=1" seed lets each field be appended with " AND "; it is stripped
                ' afterwards, leaving an empty string when no field was named, and empty filters
                ' are skipped.
                _filterString = _filterString.Replace("1=1 AND ", "")
                _filterString = _filterString.Replace("1=1", "")
                If _filterString <> "" AndAlso _filterList.IndexOf(_filterString) = -1 Then
                    _filterList.Add(_filterString)
                End If
            Next

            ' Reference field names get the same case-insensitive normalisation as the group-by
            ' names.
            For idx As Integer = 0 To _referenceFields.GetUpperBound(0)
                If _referenceFields(idx, 1).Trim().Length <> 0 Then
                    For Each bankField As String In TblBankFields.Keys
                        If bankField.ToUpper() = _referenceFields(idx, 1).ToUpper() Then
                            _referenceFields(idx, 1) = bankField
                        End If
                    Next
                End If
            Next

            ' For each filter the view shows the matching rows; _dtCheckTotals is cleared per
            ' filter so SetCheckTotals sums only the rows of this merged group.
            For Each filter As String In _filterList
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = filter
                _dtCheckTotals = Nothing
                _totalNetAmountD = 0
                _totalNetAmountI = 0

                If _consolidatedDataView.Count > 0 Then
                    Dim newRow As DataRow

                    ' Each reference value starts with its append text.
                    For idx As Integer = 0 To _referenceFields.GetUpperBound(0)
                        If _referenceFields(idx, 1).Trim().Length <> 0 Then
                            _refValues(idx) = _referenceFields(idx, 0).ToString()
                        End If
                    Next

                    For Each drv As DataRowView In _consolidatedDataView
                        ' With the negative-payment option both amounts are negated in the preview
                        ' rows themselves before being summed.
                        If _isNegativePaymentOption Then
                            drv(_amountFieldNameDet) = Convert.ToDecimal(drv(_amountFieldNameDet).ToString()) * -1
                            If drv(_amountFieldNameInv).ToString() <> "" Then
                                drv(_amountFieldNameInv) = Convert.ToDecimal(drv(_amountFieldNameInv).ToString()) * -1
                            End If
                        End If

                        ' Rows with a Consolidate Field feed SetCheckTotals, which keeps one Net
                        ' Amount-D per Consolidate Field value and sums Net Amount-I; a blank Net
                        ' Amount-I counts as 0 through IsNullDec.
                        If drv("Consolidate Field").trim() <> "" Then
                            SetCheckTotals(drv("Consolidate Field").TRIM(), 0, True, drv(_amountFieldNameDet), IsNullDec(drv(_amountFieldNameInv), 0))
                        End If

                        ' Values are appended with a trailing comma, e.g. the append text "REF:"
                        ' and values A1 and B2 give "REF:A1,B2,"; the last comma is cut when the
                        ' new row is filled.
                        For idx As Integer = 0 To _referenceFields.GetUpperBound(0)
                            If _referenceFields(idx, 1).Trim().Length <> 0 Then
                                _refValues(idx) = _refValues(idx) & drv(_referenceFields(idx, 1).ToString()) & ","
                            End If
                        Next
                    Next

                    ' Rows with a Consolidate Field count their Net Amount-D once per grouping
                    ' through _dtCheckTotals; ungrouped rows are added one by one below.
                    If _dtCheckTotals IsNot Nothing Then
                        For idx As Integer = 0 To _dtCheckTotals.Rows.Count - 1
                            _totalNetAmountD = _totalNetAmountD + Convert.ToDecimal(_dtCheckTotals.Rows(idx)("NET_AMT_D"))
                            ' An empty NET_AMT_I is skipped rather than converted.
                            If _dtCheckTotals.Rows(idx)("NET_AMT_I").ToString() <> "" Then
                                _totalNetAmountI = _totalNetAmountI + Convert.ToDecimal(_dtCheckTotals.Rows(idx)("NET_AMT_I"))
                            End If
                        Next
                    End If

                    For Each drv As DataRowView In _consolidatedDataView
                        If drv("Consolidate Field").trim() = "" Then
                            _totalNetAmountD = _totalNetAmountD + Convert.ToDecimal(drv(_amountFieldNameDet))
                            If drv(_amountFieldNameInv).ToString() <> "" Then
                                _totalNetAmountI = _totalNetAmountI + Convert.ToDecimal(drv(_amountFieldNameInv))
                            End If
                        End If
                    Next

                    ' The totals are written into the first matching preview row as well as into
                    ' the new row; every other column of the new row is copied from that first
                    ' row.
                    newRow = _consolidatedData.NewRow()
                    _consolidatedDataView(0)(_amountFieldNameDet) = _totalNetAmountD.ToString()
                    _consolidatedDataView(0)(_amountFieldNameInv) = _totalNetAmountI.ToString()

                    For Each bankField As String In TblBankFields.Keys
                        newRow(bankField) = _consolidatedDataView(0)(bankField)
                        newRow(_amountFieldNameDet) = _totalNetAmountD.ToString()
                        newRow(_amountFieldNameInv) = _totalNetAmountI.ToString()
                    Next

                    For idx As Integer = 0 To _referenceFields.GetUpperBound(0)
                        If _referenceFields(idx, 1).Trim().Length <> 0 Then
                            ' Substring drops the trailing comma added in the loop above.
                            newRow(_referenceFields(idx, 1)) = _refValues(idx).Substring(0, _refValues(idx).Length - 1)
                        End If
                    Next

                    _consolidatedData.Rows.Add(newRow)
                End If
            Next

            ' _totalRecordCount keeps the row count before merging and _consolidatedRecordCount
            ' the count after it.
            _totalRecordCount = _PreviewTable.Rows.Count

            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                ' The preview table becomes a copy of the merged rows, so every later step works
                ' on the merged data.
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy()
            Else
                _consolidatedRecordCount = 0
            End If

            ' Earlier errors refer to the unmerged rows, so they are cleared and the pipeline
            ' reruns in this order. Validate clears _dtCheckTotals again, so the totals gathered
            ' above are not what it checks.
            ValidationErrors.Clear()
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()

        Catch ex As MagicException
            ' A MagicException is rethrown with its message unchanged; other exceptions get a
            ' prefix.
            Throw New MagicException(ex.Message.ToString())
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Prepares rows for output and validation: Cheque Number is left-padded with zeros to six
    ''' characters, e.g. "123" to "000123", while longer values stay as they are. Rows with no
    ''' invoice amounts get every invoice column and Consolidate Field blanked. Clearing Consolidate
    ''' Field turns such a row into an ungrouped cheque in GenerateOutputFormat and GenerateFile.
    ''' </summary>
    Protected Overrides Sub FormatOutput()

        For s As Integer = 0 To _PreviewTable.Rows.Count - 1

            If _PreviewTable.Rows(s)("Cheque Number").ToString().Trim().Length > 0 Then
                _PreviewTable.Rows(s)("Cheque Number") = _PreviewTable.Rows(s)("Cheque Number").ToString().PadLeft(6, "0"c)
            End If

            ' Same "no invoice" test as elsewhere: all three amounts blank or exactly "0"; text
            ' like "0.00" counts as an amount.
            If (_PreviewTable.Rows(s)("Invoice Amount").ToString.Trim = "" Or _PreviewTable.Rows(s)("Invoice Amount").ToString.Trim = "0") _
                AndAlso (_PreviewTable.Rows(s)("TDS Amount").ToString.Trim = "" Or _PreviewTable.Rows(s)("TDS Amount").ToString.Trim = "0") _
                AndAlso (_PreviewTable.Rows(s)("Net Amount-I").ToString.Trim = "" Or _PreviewTable.Rows(s)("Net Amount-I").ToString.Trim = "0") Then
                _PreviewTable.Rows(s)("File Type-I") = ""
                _PreviewTable.Rows(s)("Invoice Sequence No") = ""
                _PreviewTable.Rows(s)("Invoice Number") = ""
                _PreviewTable.Rows(s)("Invoice Date") = ""
                _PreviewTable.Rows(s)("Invoice Description") = ""
                _PreviewTable.Rows(s)("Invoice Amount") = ""
                _PreviewTable.Rows(s)("TDS Amount") = ""
                _PreviewTable.Rows(s)("Net Amount-I") = ""
                _PreviewTable.Rows(s)("Reserve 1-I") = ""
                _PreviewTable.Rows(s)("Reserve 2-I") = ""
                'Clear Consolidate Field
                _PreviewTable.Rows(s)("Consolidate Field") = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks header field lengths on the first row, formats Total Amount, then builds _Header from
    ''' the first row's header fields joined by "|" and ended with a newline. GenerateFile later
    ''' splits _Header on "|" to put in each file's cheque count and total.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Dim HeaderField As FileFormatError
        _Header = String.Empty

        Dim alphanumericchkspace As Regex = New Regex("[^0-9A-Za-z\-\s]", RegexOptions.Compiled)
        Dim alphanumericchkspaceSpecial As Regex = New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)

        Try

            For Each field As MapBankField In TblBankFields.Values
                ' Header values are checked on row 0 only; a value that is too long also sets
                ' _ErrorAtMandatoryField.
                If field.Header Then

                    If _PreviewTable.Rows(0)(field.BankField).ToString().Length > TblBankFields(field.BankField).DataLength.Value Then

                        HeaderField = New FileFormatError
                        With HeaderField
                            .ColumnName = field.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(field.BankField).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", field.BankField, TblBankFields(field.BankField).DataLength.Value)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(HeaderField)
                        _ErrorAtMandatoryField = True
                    End If

                End If
            Next

        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " & ex.Message.ToString())
        End Try

        ' Total Amount is formatted to two places, rounding half away from zero. This line is
        ' outside the Try, so blank or non-numeric text makes Convert.ToDecimal throw without the
        ' header prefix.
        _PreviewTable.Rows(0).Item("Total Amount") = Math.Round(Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")

        ' Only the first row is read (Exit For). Pipes in values become spaces, so splitting
        ' _Header gives one part per field.
        For Each row As DataRow In _PreviewTable.Rows
            For Each field As String In _headerFields
                row(field) = row(field).ToString().Replace("|", " ")
                _Header += row(field).ToString()
                ' A separator follows each value once _Header is non-empty and the last one is
                ' removed below, e.g. PCP1 and 12345678 give "PCP1|12345678".
                _Header += CStr(IIf(_Header = String.Empty, "", "|"))
            Next
            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            End If
            Exit For
        Next
        _Header += vbNewLine
    End Sub



    ''' <summary>
    ''' Writes the output lines from the preview rows: for each cheque a detail line, followed by an
    ''' invoice line when it has invoice amounts, under a header rebuilt for each file. Output is
    ''' cut into files near 2500 lines without splitting a consolidated group, and each file is
    ''' written as plain text or, when the master template asks for it, encrypted from a temporary
    ''' file. The written names and file count go into the Shared fields.
    ''' </summary>
    Public Overrides Function GenerateFile _
        (ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String,
                                    ByVal _objMaster As Object) As Boolean

        Dim _result As Boolean
        Dim FileText As String = String.Empty
        Dim FileEnclosureChar As String
        Dim FilePath As String = ""
        Dim objMasterNonFixed As MasterTemplateNonFixed
        Dim maxRowsPerFile As Integer
        Dim numfiles As Integer
        Dim detailLine As String
        Dim invoiceLine As String

        Dim addamt As Decimal
        Dim totalamt As Decimal
        Dim invLineNum As Integer
        Dim chkLineNum As Integer
        Dim rowcount As Integer
        Dim grouping As Boolean

        Dim currentgrp As String = ""
        Dim _rowsPerFile As Integer = 0
        Dim _grpentry() As DataRow
        Dim _nextgrpentry() As DataRow
        Dim OmakaseChequeOutputFile As String = ""

        Dim file As FileInfo
        Dim _dtTable As DataTable

        Dim lastgrpcnt As Integer = 0

        ' Line limit per file; invLineNum starts at 1 to count the header.
        maxRowsPerFile = 2500
        numfiles = 0

        ' The enclosure character and the encryption flag are read from the non-fixed master
        ' template; any other template type is refused.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            objMasterNonFixed = _objMaster
        Else
            Throw New MagicException("Invalid master Template")
        End If
        ' Non-empty values are wrapped in the enclosure character; an empty setting means no
        ' wrapping.
        If HelperModule.IsNothingOrEmptyString(objMasterNonFixed.EnclosureCharacter) Then
            FileEnclosureChar = ""
        Else
            FileEnclosureChar = objMasterNonFixed.EnclosureCharacter.Trim()
        End If
        Try

            totalamt = 0
            chkLineNum = 0
            invLineNum = 1

            FileText = ""

            ' Same distinct grouping as GenerateOutputFormat; here grouping decides when and how
            ' the file-size check runs.
            _dtTable = _PreviewTable.DefaultView.ToTable("CHECK_GROUPING", True, "Consolidate Field")
            If _dtTable.Rows.Count = 1 AndAlso CStr(_dtTable.Rows(0)("Consolidate Field")).Trim() = "" Then
                grouping = False
            Else
                grouping = True
            End If

            For a As Integer = 0 To _dtTable.Rows.Count - 1

                currentgrp = CStr(_dtTable.Rows(a)("Consolidate Field")).Trim
                _grpentry = _PreviewTable.Select("TRIM([Consolidate Field]) = '" + currentgrp.Replace("'", "''") + "'")

                detailLine = ""
                addamt = 0
                _rowsPerFile = 0

                ' Look-ahead: in a consolidated run, _rowsPerFile becomes the lines the next group
                ' will need, 1 for its cheque line plus one for each row with an Invoice Amount or
                ' Net Amount-I. For example, a next group with 4 invoice rows needs 5. When the
                ' next group is the blank one, 2 lines are assumed: one cheque with one invoice.
                If grouping = True AndAlso _dtTable.Rows.Count - 1 > a Then

                    Dim nextgrp As String = CStr(_dtTable.Rows(a + 1)("Consolidate Field")).Trim
                    _rowsPerFile = _rowsPerFile + 1

                    If nextgrp <> "" Then
                        _nextgrpentry = _PreviewTable.Select("TRIM([Consolidate Field]) = '" + CStr(_dtTable.Rows(a + 1)("Consolidate Field")).Trim.Replace("'", "''") + "'")
                        For g As Integer = 0 To _nextgrpentry.Length - 1
                            If Not ((_nextgrpentry(g).Item("Invoice Amount").ToString.Trim = "" Or _nextgrpentry(g).Item("Invoice Amount").ToString.Trim = "0") _
                                    AndAlso (_nextgrpentry(g).Item("Net Amount-I").ToString.Trim = "" Or _nextgrpentry(g).Item("Net Amount-I").ToString.Trim = "0")) Then
                                _rowsPerFile = _rowsPerFile + 1
                            End If
                        Next
                        lastgrpcnt = _rowsPerFile
                    Else 'current group is the No Invoice group
                        _rowsPerFile = _rowsPerFile + 1
                    End If

                End If

                For b As Integer = 0 To _grpentry.Length - 1

                    ' For ungrouped output _rowsPerFile restarts at 1 (the cheque line) and gains
                    ' 1 below when an invoice line follows. In the blank group of a consolidated
                    ' run, the last row instead takes lastgrpcnt, the latest look-ahead count.
                    If grouping = False Then
                        _rowsPerFile = 1
                    ElseIf grouping = True AndAlso currentgrp = "" Then
                        If (b < _grpentry.Length - 1) Then
                            _rowsPerFile = 1
                        Else
                            _rowsPerFile = lastgrpcnt
                        End If
                    End If

                    ' A cheque line is written for each ungrouped row, and once for each
                    ' consolidated group from its first row; only then is Net Amount-D added to
                    ' the file total.
                    If (grouping = True AndAlso b = 0) OrElse currentgrp = "" Then

                        If currentgrp = "" Then
                            detailLine = ""
                        End If

                        'Populate line of text
                        For Each fld As String In _detailFields
                            ' Empty values are written bare and others are wrapped in the
                            ' enclosure character; with a double quote as enclosure, a payee ABC
                            ' is written as "ABC".
                            If _grpentry(b).Item(fld).ToString() = "" Then
                                detailLine += IIf(detailLine = "", "", "|") + _grpentry(b).Item(fld).ToString()
                            Else
                                detailLine += IIf(detailLine = "", "", "|") + FileEnclosureChar + _grpentry(b).Item(fld).ToString() + FileEnclosureChar
                            End If
                        Next

                        'Add line to the file text.
                        FileText = FileText & detailLine
                        'Adding line break after every line
                        FileText = FileText & vbNewLine
                        ' chkLineNum counts cheques in the current file; invLineNum counts all its
                        ' lines, header included.
                        chkLineNum = chkLineNum + 1
                        invLineNum = invLineNum + 1
                        ' Implicit conversion of the cell text to Decimal; non-numeric text raises
                        ' FormatException, handled at the end of the method.
                        addamt = _grpentry(b).Item("Net Amount-D")
                    Else
                        addamt = 0
                    End If

                    ' An invoice line follows when Invoice Amount or Net Amount-I is non-blank and
                    ' not "0"; a TDS Amount alone does not produce one.
                    If (_grpentry(b).Item("Invoice Amount").ToString.Trim = "" Or _grpentry(b).Item("Invoice Amount").ToString.Trim = "0") _
                        AndAlso (_grpentry(b).Item("Net Amount-I").ToString.Trim = "" Or _grpentry(b).Item("Net Amount-I").ToString.Trim = "0") Then
                        invoiceLine = ""
                    Else
                        ' The extra line is counted for ungrouped rows and for the blank group's
                        ' rows other than its last, which uses the look-ahead instead.
                        If grouping = False Then
                            _rowsPerFile = _rowsPerFile + 1
                        ElseIf grouping = True AndAlso currentgrp = "" AndAlso b < _grpentry.Length - 1 Then
                            _rowsPerFile = _rowsPerFile + 1
                        End If

                        invoiceLine = ""

                        For Each fld As String In _invoiceFields
                            If _grpentry(b).Item(fld).ToString() = "" Then
                                invoiceLine += IIf(invoiceLine = "", "", "|") + _grpentry(b).Item(fld).ToString()
                            Else
                                invoiceLine += IIf(invoiceLine = "", "", "|") + FileEnclosureChar + _grpentry(b).Item(fld).ToString() + FileEnclosureChar
                            End If
                        Next

                        'Add line to the file text.
                        FileText = FileText & invoiceLine
                        'Adding line break after every line
                        FileText = FileText & vbNewLine
                        invLineNum = invLineNum + 1

                    End If
                    ' C9.A12-Net-Amount  

                    totalamt = totalamt + addamt
                    rowcount = rowcount + 1

                    ' Ungrouped rows may close a file after any row; rows of a consolidated group
                    ' only after the whole group, further below.
                    If grouping = False OrElse (grouping AndAlso currentgrp = "") Then
                        ' A file closes when it has reached 2500 lines, when adding _rowsPerFile
                        ' more would pass 2500, or after the last preview row. For example, at
                        ' 2499 lines a need of 2 gives 2501 and closes the file.
                        If invLineNum = maxRowsPerFile OrElse (invLineNum + _rowsPerFile > maxRowsPerFile) Or _PreviewTable.Rows.Count = rowcount Then
                            'create header
                            Dim _newheader() As String
                            ' The header is split on "|", slots 6 and 8 get this file's cheque
                            ' count and total, and _Header keeps the rewritten text; the next file
                            ' overwrites the same two slots.
                            _newheader = _Header.Split("|"c)
                            _newheader(6) = chkLineNum
                            _newheader(8) = totalamt.ToString("##############0.00")
                            _Header = ""
                            For Each updatedheader As String In _newheader
                                _Header += updatedheader
                                _Header += IIf(_Header = String.Empty, "", "|")
                            Next
                            If _Header.EndsWith("|") Then
                                _Header = _Header.Substring(0, _Header.Length - 1)
                            End If
                            ' The header goes in front of the collected lines. When the first
                            ' closing already covers all rows, OutputFileName is used unchanged;
                            ' otherwise each file gets a number, e.g. pay.txt becomes pay_1.txt,
                            ' pay_2.txt. With encryption the plain text goes to a fixed "_tmp.txt"
                            ' path and the encrypted result to OutputFileName.
                            FileText = _Header + FileText
                            'write to file

                            If numfiles = 0 And _PreviewTable.Rows.Count = rowcount Then
                                If objMasterNonFixed.EncryptCustomerOutputFile Then
                                    FilePath = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.txt"
                                Else
                                    FilePath = OutputFileName
                                End If
                            Else
                                numfiles = numfiles + 1
                                OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & numfiles & ".txt"

                                If objMasterNonFixed.EncryptCustomerOutputFile Then
                                    FilePath = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.txt"
                                Else
                                    FilePath = OutputFileName
                                End If
                            End If

                            ' Only a saved file is listed and encrypted; the temporary plain file
                            ' is deleted in Finally whether encryption succeeded or threw.
                            If SaveTextToFile(FileText, FilePath) Then

                                OmakaseChequeOutputFile = OmakaseChequeOutputFile & (IIf(OmakaseChequeOutputFile = "", "", ",") & OutputFileName)

                                If objMasterNonFixed.EncryptCustomerOutputFile Then
                                    'encrypt output file
                                    Try
                                        EncryptNormalOutput(BaseFileFormat.GnuPG147, FilePath, OutputFileName)
                                    Finally
                                        file = New FileInfo(FilePath)
                                        If file.Exists Then
                                            'Delete the temporary file
                                            file.Delete()
                                        End If
                                    End Try
                                End If
                            End If

                            'reset counts
                            totalamt = 0
                            ' Counters restart for the next file, with invLineNum back at 1 for
                            ' its header.
                            chkLineNum = 0
                            invLineNum = 1
                            FileText = ""
                        End If
                    End If
                Next

                ' A consolidated group is checked only after all its lines are written, against
                ' the look-ahead _rowsPerFile of the next group, so one group's lines stay in one
                ' file.
                If grouping AndAlso currentgrp <> "" Then
                    If invLineNum = maxRowsPerFile OrElse (invLineNum + _rowsPerFile > maxRowsPerFile) Or _PreviewTable.Rows.Count = rowcount Then
                        'create header
                        Dim _newheader() As String
                        _newheader = _Header.Split("|"c)
                        _newheader(6) = chkLineNum
                        _newheader(8) = totalamt.ToString("##############0.00")
                        _Header = ""
                        For Each updatedheader As String In _newheader
                            _Header += updatedheader
                            _Header += IIf(_Header = String.Empty, "", "|")
                        Next
                        If _Header.EndsWith("|") Then
                            _Header = _Header.Substring(0, _Header.Length - 1)
                        End If
                        FileText = _Header + FileText
                        'write to file

                        If numfiles = 0 And _PreviewTable.Rows.Count = rowcount Then
                            If objMasterNonFixed.EncryptCustomerOutputFile Then
                                FilePath = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.txt"
                            Else
                                FilePath = OutputFileName
                            End If
                        Else
                            ' Same numbered naming and encryption path as in the ungrouped branch.
                            numfiles = numfiles + 1
                            OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & numfiles & ".txt"

                            If objMasterNonFixed.EncryptCustomerOutputFile Then
                                FilePath = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) + "_tmp.txt"
                            Else
                                FilePath = OutputFileName
                            End If
                        End If

                        If SaveTextToFile(FileText, FilePath) Then

                            OmakaseChequeOutputFile = OmakaseChequeOutputFile & (IIf(OmakaseChequeOutputFile = "", "", ",") & OutputFileName)

                            If objMasterNonFixed.EncryptCustomerOutputFile Then
                                'encrypt output file
                                Try
                                    EncryptNormalOutput(BaseFileFormat.GnuPG147, FilePath, OutputFileName)
                                Finally
                                    file = New FileInfo(FilePath)
                                    If file.Exists Then
                                        'Delete the temporary file
                                        file.Delete()
                                    End If
                                End Try
                            End If
                        End If

                        'reset counts
                        totalamt = 0
                        chkLineNum = 0
                        invLineNum = 1
                        FileText = ""
                    End If
                End If
            Next
            ' numfiles stays 0 when everything went into one unnumbered file, which counts as 1.
            _NumFiles = IIf(numfiles = 0, 1, numfiles)
            _OmakaseChequeOutputFile = OmakaseChequeOutputFile

            _result = True

        Catch fx As FormatException
            ' Raised when a Net Amount-D text cannot become addamt.
            Throw New MagicException(String.Format("Net Amount has invalid value"))

        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString())
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Runs GnuPG to encrypt argInputFile into argOutputFile as ASCII-armored text for the
    ''' recipient "OmakaseIndiaNew", and waits for it to finish. The executable is always
    ''' BaseFileFormat.GnuPG147; GiroGPG's folder only supplies the home
    ''' directory. --always-trust uses the key without checking its trust level. A non-zero exit
    ''' code throws.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        Dim argGpgPath As String
        Dim argCommandLine As String
        Dim objProcess As Process

        ' The directory part of GiroGPG is passed to GnuPG as --homedir, where it looks for its
        ' keys.
        argGpgPath = System.IO.Path.GetDirectoryName(GiroGPG)

        ' Paths are wrapped in double quotes so spaces in them stay inside one argument.
        argCommandLine = " --output """ + argOutputFile + """ -er OmakaseIndiaNew --always-trust --armor """ + argInputFile + """"
        argCommandLine = "--homedir """ + argGpgPath + """" + argCommandLine
        objProcess = System.Diagnostics.Process.Start(BaseFileFormat.GnuPG147, argCommandLine)
        ' Waits for GnuPG to exit so the exit code can be read and the caller deletes the
        ' temporary input only afterwards.
        objProcess.WaitForExit()

        ' The process is disposed before throwing so its handle is released on the failure path
        ' too.
        If objProcess.ExitCode <> 0 Then
            objProcess.Dispose()
            Throw New System.Exception("Failed to encrypt normal file!")

        End If

        objProcess.Close()
        objProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Header mandatory fields are checked on the first row only, detail mandatory fields on every
    ''' row, reported with 1-based record numbers; emptiness is decided by
    ''' HelperModule.IsNothingOrEmptyString.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Dim rowIndex As Integer = 0

        Try

            ' Header fields required whatever the Printing Method is; the BTMUBN-only header
            ' requirements are in Validate.
            Dim _headermandatory() As String = {"Payer Name", "Printing Method", "Payer Address"}

            For Each _header As String In _headermandatory
                If HelperModule.IsNothingOrEmptyString(_PreviewTable.Rows(0)(_header).ToString()) Then
                    AddValidationError(_header, (_PreviewTable.Columns(_header).Ordinal + 1), _
                    String.Format(MsgReader.GetString("E09030160"), "Header", "", _header), 0, True)

                End If
            Next

            For Each _Row As DataRow In _PreviewTable.Rows

                ' Detail fields required on every row whatever the Printing Method is.
                Dim _detailmandatory() As String = {"Cheque Date", "Digital Signatures", "Net Amount-D", "Payee Name"}

                For Each _det As String In _detailmandatory
                    If HelperModule.IsNothingOrEmptyString(_Row(_det).ToString()) Then
                        AddValidationError(_det, (_PreviewTable.Columns(_det).Ordinal + 1), _
                                           String.Format(MsgReader.GetString("E09030160"), "Record", rowIndex + 1, _det), rowIndex + 1, True)

                    End If
                Next

                rowIndex = rowIndex + 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Sets _ErrorAtMandatoryField for a Net Amount-D that is not positive or exceeds its
    ''' DataLength, and for a Net Amount-I that exceeds its own. Values that do not parse are
    ''' skipped here.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim dec As Decimal = 0.0
        Dim rowIndex As Integer = 0

        For Each _Row As DataRow In _PreviewTable.Rows

            If Decimal.TryParse(_Row(_amountFieldNameDet), dec) Then
                ' Only consolidated data gets a reported error for a non-positive Net Amount-D
                ' here; for unconsolidated data Validate has already reported it with False, and
                ' this only sets the flag.
                If IsConsolidated Then
                    If dec <= 0 Then
                        AddValidationError(_amountFieldNameDet, (_PreviewTable.Columns(_amountFieldNameDet).Ordinal + 1),
                                                    String.Format(MsgReader.GetString("E09050082"), "Record", rowIndex + 1, _amountFieldNameDet), rowIndex + 1, True)

                    End If
                Else
                    If dec <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                ' Length is measured on the stored text, e.g. "1234.50" counts as 7 characters.
                If _Row(_amountFieldNameDet).ToString().Length > TblBankFields.Item(_amountFieldNameDet).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If

            End If

            ' Net Amount-I is checked for length only, and only when it parses.
            If Decimal.TryParse(_Row(_amountFieldNameInv), dec) Then
                If _Row(_amountFieldNameInv).ToString().Length > TblBankFields.Item(_amountFieldNameInv).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If

            rowIndex = rowIndex + 1
        Next
    End Sub

    ''' <summary>
    ''' Maps a Printing Location code to the three-character value Validate compares with the first
    ''' three characters of Settlement A/C No., e.g. "CNI" gives "615". Unknown or blank codes give
    ''' an empty string.
    ''' </summary>
    Private Function GetSettlementBranch(ByVal asPrintLoc As String) As String
        Dim lsSettlementBanch As String = ""

        If asPrintLoc.Trim = "NDL" Then
            lsSettlementBanch = "611"
        ElseIf asPrintLoc.Trim = "BBY" Then
            lsSettlementBanch = "612"
        ElseIf asPrintLoc.Trim = "CNI" Then
            lsSettlementBanch = "615"
        ElseIf asPrintLoc.Trim = "BGL" Then
            lsSettlementBanch = "626"
        End If

        Return lsSettlementBanch
    End Function

    ''' <summary>
    ''' Adds one row's figures to the Shared _dtCheckTotals. The first row of a grouping stores its
    ''' Net Amount-D, which stands for the whole cheque, while later rows only add Net Amount-I,
    ''' increase INV_CNT and append their row number. VALIDATE starts from the first row's flag and,
    ''' once "0", stays "0". Example: rows 3 (D 500, I 200) and 7 (D 500, I 300) of group A give
    ''' ROW_NUMBER "3,7", NET_AMT_D 500, NET_AMT_I 500, INV_CNT 2.
    ''' </summary>
    Public Shared Sub SetCheckTotals(ByVal asCheckGrp As String, ByVal aiFirstRow As Integer, ByVal abValidate As Boolean,
        ByVal adNetAmtD As Decimal, ByVal adNetAmtI As Decimal)
        Dim rowGrp As DataRow
        Dim rowTots() As DataRow

        ' Created on first use; Columns.Add with a name only creates String columns, so every
        ' value is stored as text.
        If _dtCheckTotals Is Nothing Then
            _dtCheckTotals = New DataTable()
            _dtCheckTotals.Columns.Add("CHECK_GROUPING")
            _dtCheckTotals.Columns.Add("ROW_NUMBER")
            _dtCheckTotals.Columns.Add("NET_AMT_D")
            _dtCheckTotals.Columns.Add("NET_AMT_I")
            _dtCheckTotals.Columns.Add("VALIDATE")
            _dtCheckTotals.Columns.Add("INV_CNT")
        End If

        ' Groupings are matched exactly, with single quotes doubled for the Select expression;
        ' both callers pass trimmed values.
        rowTots = _dtCheckTotals.Select("CHECK_GROUPING = '" + asCheckGrp.Replace("'", "''") + "'")
        If Not rowTots Is Nothing AndAlso rowTots.Length > 0 Then
            ' VB reads the stored "1"/"0" as True/False; a "0" is never set back to "1".
            If rowTots(0)("VALIDATE") Then
                rowTots(0)("VALIDATE") = CStr(IIf(abValidate, "1", "0"))
            End If

            ' Stored text is converted with CDec and CInt before adding and stored back as text.
            rowTots(0)("NET_AMT_I") = CDec(rowTots(0)("NET_AMT_I")) + adNetAmtI
            rowTots(0)("INV_CNT") = CInt(rowTots(0)("INV_CNT")) + 1

            ' GenerateConsolidatedDataXX passes 0 as the row number, so its ROW_NUMBER holds
            ' zeros.
            rowTots(0)("ROW_NUMBER") = CStr(rowTots(0)("ROW_NUMBER")) & "," & CStr(aiFirstRow)
        Else
            rowGrp = _dtCheckTotals.NewRow()
            rowGrp("CHECK_GROUPING") = asCheckGrp
            rowGrp("ROW_NUMBER") = CStr(aiFirstRow)
            rowGrp("NET_AMT_D") = adNetAmtD
            rowGrp("NET_AMT_I") = adNetAmtI
            rowGrp("VALIDATE") = CStr(IIf(abValidate, "1", "0"))
            rowGrp("INV_CNT") = 1
            _dtCheckTotals.Rows.Add(rowGrp)
        End If
    End Sub


    ''' <summary>
    ''' Converts a value to Decimal, returning asDefault for Nothing, blank text, or any value whose
    ''' conversion throws, e.g. "" or "abc" give the default and "12.5" gives 12.5.
    ''' </summary>
    Public Shared Function IsNullDec(ByVal asObject As Object, ByVal asDefault As Decimal) As Decimal
        Dim decdefault As Decimal = asDefault

        Try
            ' Trim on a value that cannot become a string throws, which the Catch also turns into
            ' the default.
            If Not asObject Is Nothing AndAlso Trim(asObject) <> "" Then
                decdefault = CDec(asObject)
            End If
            IsNullDec = decdefault
        Catch ex As Exception
            IsNullDec = decdefault
        End Try
    End Function

End Class
