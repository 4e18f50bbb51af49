' Turns the rows of a shared preview DataTable into the GCP_INV payment layout with invoice
' fields, and gives the base format the field lists it uses for editing, grouping, reference and
' trimming. GenerateOutputFormat groups rows by Grouping Field, or by Group Name when the first
' row's Grouping Field is blank. It numbers groups and transactions, totals amounts, stamps record
' IDs and dates, applies country rules chosen by GCP_INV_COUNTRY, scales cent amounts and sorts.
' GenerateOutputFormat1 repeats only the numbering and country rules, for unconsolidated data.
' GenerateHeader and TrimData work in place on the same _PreviewTable and read formats and lengths
' from TblBankFields.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO
Imports System.Windows.Forms
Imports System.Text

Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Returned by AmountFieldName; the methods below also read this column directly by the literal
    ''' name "Amount".
    ''' </summary>
    Private Shared _amountFieldName As String = "Amount"
    ''' <summary>
    ''' Exposed through the shared EditableFields property. It covers group, transaction and invoice
    ''' columns but leaves out File Record ID, File Creation Date and Total Instructions, which
    ''' GenerateOutputFormat fills itself.
    ''' </summary>
    Private Shared _editableFields As String() = {"Group Record ID", "Group Sequence Number", "Group Name", _
                                              "Value Date", "Debit Type", "Confidential", "Settlement Account No.", _
                                              "Currency", "Total Transactions", "Total Amount", "Trans Record ID", _
                                              "TGroup Sequence Number", "Transaction Sequence Number", "Payment System", _
                                              "Amount", "Customer Reference", "Beneficiary Account No.", "Beneficiary Name", _
                                              "Beneficiary Short Name", "Beneficiary Address", "Beneficiary Bank Code", _
                                              "Purpose of Remittance", "Segment Code", "Identification Type", _
                                              "Identification Number", "Beneficiary ID", "Other Payment Details", _
                                              "Recipient Reference", "Beneficiary Email Address (India, Malaysia)", _
                                              "Contents (India)", "Message to Beneficiary", "Information to Remitting Bank", _
                                              "Beneficiary Email Address", "Contents", "Applicant E-mail Address (Malaysia)", _
                                              "Other 2", "Other 3", "Other 4", "Other 5", "Other 6", "Other 7", "Other 8", _
                                              "Other 9", "Other 10", "Other 11", "Other 12", "Other 13", "Other 14", _
                                              "Other 15", "Other 16", "Other 17", "Other 18", "Other 19", "Other 20", _
                                              "Invoice Record ID", "I-Group Sequence Number", "I-Transaction Sequence Number", _
                                              "Invoice Sequence Number", "Invoice Number", "Invoice Date", _
                                              "Invoice Description", "Invoice Amount", "TDS Amount", "Discount Amount", _
                                              "Net Amount", "Reserve1", "Reserve2"}
    ''' <summary>
    ''' Returned by ValidGroupByFields: the same transaction-level columns as _validreferencefields
    ''' plus "Consolidate Field", with no group or invoice columns.
    ''' </summary>
    Private Shared _validgroupbyFields As String() = {"Trans Record ID", "TGroup Sequence Number", _
                                              "Transaction Sequence Number", "Payment System", "Amount", _
                                              "Customer Reference", "Beneficiary Account No.", "Beneficiary Name", _
                                              "Beneficiary Short Name", "Beneficiary Address", "Beneficiary Bank Code", _
                                              "Purpose of Remittance", "Segment Code", "Identification Type", _
                                              "Identification Number", "Beneficiary ID", "Other Payment Details", _
                                              "Recipient Reference", "Beneficiary Email Address (India, Malaysia)", _
                                              "Contents (India)", _
                                              "Message to Beneficiary", "Information to Remitting Bank", _
                                              "Beneficiary Email Address", "Contents", "Applicant E-mail Address (Malaysia)", _
                                              "Other 2", "Other 3", "Other 4", "Other 5", "Other 6", "Other 7", "Other 8", _
                                              "Other 9", "Other 10", "Other 11", "Other 12", "Other 13", "Other 14", _
                                              "Other 15", "Other 16", "Other 17", "Other 18", "Other 19", "Other 20", _
                                              "Consolidate Field"}
    ''' <summary>
    ''' Returned by ValidReferenceFields: the transaction-level columns, the same list as
    ''' _validgroupbyFields without "Consolidate Field".
    ''' </summary>
    Private Shared _validreferencefields As String() = {"Trans Record ID", "TGroup Sequence Number", _
                                              "Transaction Sequence Number", "Payment System", "Amount", _
                                              "Customer Reference", "Beneficiary Account No.", "Beneficiary Name", _
                                              "Beneficiary Short Name", "Beneficiary Address", "Beneficiary Bank Code", _
                                              "Purpose of Remittance", "Segment Code", "Identification Type", _
                                              "Identification Number", "Beneficiary ID", "Other Payment Details", _
                                              "Recipient Reference", "Beneficiary Email Address (India, Malaysia)", _
                                              "Contents (India)", "Message to Beneficiary", "Information to Remitting Bank", _
                                              "Beneficiary Email Address", "Contents", "Applicant E-mail Address (Malaysia)", _
                                              "Other 2", "Other 3", "Other 4", "Other 5", "Other 6", "Other 7", "Other 8", _
                                              "Other 9", "Other 10", "Other 11", "Other 12", "Other 13", "Other 14", _
                                              "Other 15", "Other 16", "Other 17", "Other 18", "Other 19", "Other 20"}
    ''' <summary>
    ''' TrimData cuts each field named here to its TblBankFields DataLength, so every name needs an
    ''' entry there and a column in _PreviewTable. The two e-mail list fields in it also get a
    ''' separator-aware 150-character cut first.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Group Name", "Customer Reference", "Beneficiary Account No.", _
                                              "Beneficiary Name", "Beneficiary Short Name", "Beneficiary Address", _
                                              "Beneficiary Bank Code", "Purpose of Remittance", _
                                              "Beneficiary Email Address (India, Malaysia)", "Message to Beneficiary", _
                                              "Contents (India)", "Applicant E-mail Address (Malaysia)", "Invoice Number", _
                                              "Invoice Description", "Other 2", "Other 3", "Other 4", "Other 5", "Other 6", _
                                              "Other 7", "Other 8", "Other 9", "Other 10", "Other 11", "Other 12", _
                                              "Other 13", "Other 14", "Other 15", "Other 16", "Other 17", "Other 18", _
                                              "Other 19", "Other 20", "Identification Number", "Beneficiary ID", _
                                              "Other Payment Details", "Recipient Reference"}
    Private Shared _splitFile As Boolean = False
    Private MandatoryFields As String() = {"Value Date", "Debit Type", "Confidential", "Settlement Account No.", _
                                            "Currency", "Payment System", "Amount", "Beneficiary Account No.", _
                                            "Beneficiary Name", "Beneficiary Bank Code"}

    ''' <summary>
    ''' Backed by a Shared field, so one setting applies to every instance of this format.
    ''' </summary>
    Public Shared Property SplitFile As Boolean
        Get
            Return _splitFile
        End Get
        Set(value As Boolean)
            _splitFile = value
        End Set
    End Property

    ''' <summary>
    ''' Shared across instances; InvPerTrans exposes it read-only, but the field itself is public
    ''' and can also be assigned directly.
    ''' </summary>
    Public Shared _InvPerTrans As DataTable

    Public Shared ReadOnly Property InvPerTrans As DataTable
        Get
            Return _InvPerTrans
        End Get
    End Property

    Protected Overrides ReadOnly Property AutoTrimmableFields As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Same text as OutputFormatString; the two must stay equal.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName As String
        Get
            Return "GCP_INV"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields As String()
        Get
            Return _validreferencefields
        End Get
    End Property

    ''' <summary>
    ''' Shared, so the format name can be read without an instance; assigning to the function name
    ''' sets its return value.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        OutputFormatString = "GCP_INV"
    End Function

    ''' <summary>
    ''' GenerateOutputFormat sets this to the trimmed "Other 20" of each row in turn, so after a run
    ''' it holds the value of the last row processed.
    ''' </summary>
    Private BankCode As String
    Private cleanINVRecords As DataTable
    Dim _BeneficiaryBankList As String

    ''' <summary>
    ''' Writes the single ValueDate into every preview row, using the Value Date field's DateFormat.
    ''' D and Y are lowered because .NET custom formats only treat lowercase d and y as day and
    ''' year, so DD/MM/YYYY becomes dd/MM/yyyy. enUSCulture makes digits and the "/" separator
    ''' independent of the machine's culture.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        'Transfer from ApplyToAll
        Try
            For Each row As DataRow In _PreviewTable.Rows
                row("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure, such as a missing Value Date entry or column, is rethrown as
            ' MagicException with the original message.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Builds _Header as one comma-separated line of quoted values, one for each bank field flagged
    ''' Header, in TblBankFields order. All values come from the last preview row.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        'Transfer from Conversion Form

        Dim sqt As String = ControlChars.Quote

        Try
            _Header = String.Empty

            For Each rowBankField As MapBankField In TblBankFields.Values
                If rowBankField.Header Then
                    ' Rows.Count - 1 is the last row; an empty table makes the index -1, and the
                    ' Catch below rethrows that failure.
                    _Header &= sqt & _PreviewTable.Rows(_PreviewTable.Rows.Count - 1)(rowBankField.BankField).ToString & sqt & ","
                End If
            Next
            ' Removes the trailing separator. For "A","B", dropping the last two characters (quote
            ' and comma) and appending a quote gives "A","B". With no header fields, _Header stays
            ' empty and this step is skipped.
            If _Header.EndsWith(",") Then _Header = _Header.Remove(Header.Length - 2) & sqt
        Catch ex As Exception
            Throw New Exception("Error on generating File Record : " & ex.Message.ToString)
        End Try
    End Sub

    Protected Overrides Sub GenerateOutputFormat()
        'Format as specified in the Bank Specification Document
        Dim CtrError As Integer = -1
        Dim groupField As String = ""
        Dim ctr As Integer = 0
        Dim totalAmount As Decimal = 0
        Dim strcurrency As String = String.Empty

        Try

            ' The choice is made once, from the first row only. If that row's Grouping Field is
            ' blank, every row is grouped by Group Name, even rows that do carry a Grouping Field.
            ' An empty table fails here at Rows(0).
            groupField = IIf((_PreviewTable.Rows(0)("Grouping Field").ToString.Trim = String.Empty), "Group Name", _
                        "Grouping Field")

            ' One row per distinct raw value of the group column, used to drive the group loop.
            Dim dt As DataTable = _PreviewTable.DefaultView.ToTable("TblFiltered", True, groupField)
            Dim collection As New List(Of String)
            Dim dtFiltered As DataRow()
            ctr = 0
            For Each row As DataRow In dt.Rows
                ' The distinct set can still hold values that differ only in case or outer spaces.
                ' The trimmed, upper-cased key in collection makes each such family a single group
                ' that is numbered once.
                If collection.Contains(row(groupField).ToString().Trim().ToUpper()) = False Then
                    collection.Add(row(groupField).ToString().Trim().ToUpper())
                    ' Single quotes are doubled for the Select filter syntax, so the value A'B is
                    ' matched by [Group Name] = 'A''B'.
                    dtFiltered = _PreviewTable.Select(String.Format("[{0}] = '{1}'", groupField, row(groupField).ToString.Trim.Replace("'", "''")))

                    ' ctr is the 1-based group number and advances only for a new group.
                    ctr = ctr + 1
                    totalAmount = 0

                    For index As Integer = 0 To dtFiltered.Length - 1
                        ' Format 0000# pads to five digits: 3 rows give 00003 and group 12 gives
                        ' 00012. Values above 99999 print in full.
                        dtFiltered(index)("Total Transactions") = (dtFiltered.Length).ToString("0000#")
                        dtFiltered(index)("Group Sequence Number") = ctr.ToString("0000#")
                        dtFiltered(index)("TGroup Sequence Number") = ctr.ToString("0000#")
                        dtFiltered(index)("I-Group Sequence Number") = ctr.ToString("0000#")
                        ' Transaction numbers restart at 00001 in each group and follow the order
                        ' in which Select returned the rows.
                        dtFiltered(index)("Transaction Sequence Number") = (index + 1).ToString("0000#")
                        dtFiltered(index)("I-Transaction Sequence Number") = (index + 1).ToString("0000#")
                        ' Each transaction row carries a single invoice, so its invoice sequence
                        ' is fixed at 00001.
                        dtFiltered(index)("Invoice Sequence Number") = "00001"
                        ' Val reads the leading number of the text and gives 0 for non-numeric
                        ' text. The group total is taken here, before the division by 100 further
                        ' down, so it is divided by 100 below as well.
                        totalAmount = totalAmount + Val(dtFiltered(index)("Amount"))
                    Next
                    ' Example: Amounts 1050 and 250 sum to 1300, which becomes 13 here and is
                    ' written as 13.00 below.
                    If _DataModel.IsAmountInDollars = False Then totalAmount = totalAmount / 100

                    'Transfer from ApplyToAll

                    For i As Integer = 0 To dtFiltered.Length - 1
                        ' This is the row's index in the whole table, which the Catch handlers
                        ' report as record CtrError + 1. Before the first row of the first group
                        ' reaches this line, it is still -1.
                        CtrError = _PreviewTable.Rows.IndexOf(dtFiltered(i))
                        dtFiltered(i)("File Record ID") = "0001"
                        ' Applies the Value Date format, with the same D/Y lowering as
                        ' ApplyValueDate, to the current moment, so every row of a run gets the
                        ' creation date.
                        dtFiltered(i)("File Creation Date") = Date.Now.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
                        ' dt.Rows.Count counts the distinct raw values before collection merges
                        ' case or space variants, so it can exceed the final ctr.
                        dtFiltered(i)("Total Instructions") = dt.Rows.Count.ToString("0000#")
                        dtFiltered(i)("Group Record ID") = "0010"
                        ' #.00 always shows two decimals but no digit before the point when the
                        ' value is below 1: 13 gives 13.00, 0.5 gives .50 and 0 gives .00.
                        dtFiltered(i)("Total Amount") = totalAmount.ToString("#.00")
                        dtFiltered(i)("Trans Record ID") = "0100"

                        'Transfer from Preview Form

                        If dtFiltered(i)("Debit Type").ToString.Trim.Length = 0 Then
                            dtFiltered(i)("Debit Type") = "0"
                        End If


                        ' Country rules depend on GCP_INV_COUNTRY, compared case-insensitively.
                        ' INDIA and MALAYSIA each blank their own set of fields; any other value
                        ' leaves all fields as entered.
                        If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                            'Transfer from ApplyToAll

                            If dtFiltered(i)("Beneficiary Bank Code").ToString.StartsWith("BOTM") Then
                                ' A Beneficiary Bank Code starting with BOTM always gets 01.
                                ' Otherwise an Amount at or above the Amount field's sample value
                                ' gets 02 unless it is already 01, and a lower Amount gets 01. The
                                ' comparison uses the raw Amount, before the division by 100
                                ' below: with a sample of 200000, an Amount of 250000 and a blank
                                ' Payment System give 02.
                                dtFiltered(i)("Payment System") = "01"
                            ElseIf Val(dtFiltered(i)("Amount").ToString) >= Val(TblBankFields("Amount").BankSampleValue) Then
                                If dtFiltered(i)("Payment System").ToString.Trim = "01" Then
                                    dtFiltered(i)("Payment System") = "01"
                                Else
                                    dtFiltered(i)("Payment System") = "02"
                                End If
                            Else
                                dtFiltered(i)("Payment System") = "01"
                            End If

                            'Transfer from Preview Form

                            If dtFiltered(i)("Invoice Amount").ToString.Trim() <> String.Empty Then
                                ' Only a numeric Invoice Amount produces Net Amount = Invoice -
                                ' TDS - Discount. Each term is read with Val, so a blank TDS or
                                ' Discount counts as 0: 1000 - 50 - 25 gives 925, written as
                                ' 925.00. A zero result is left unformatted, and the net is
                                ' divided by 100 with the other amounts later.
                                If IsNumeric(dtFiltered(i)("Invoice Amount").ToString.Trim()) Then
                                    dtFiltered(i)("Net Amount") = Val(dtFiltered(i)("Invoice Amount")) - Val(dtFiltered(i)("TDS Amount")) - Val(dtFiltered(i)("Discount Amount"))
                                    If Val(dtFiltered(i)("Net Amount")) <> 0 Then
                                        dtFiltered(i)("Net Amount") = Convert.ToDecimal(dtFiltered(i)("Net Amount").ToString()).ToString("#.00")
                                    End If
                                End If
                            End If

                            ' India output empties these columns whatever was entered.
                            dtFiltered(i)("Segment Code") = ""
                            dtFiltered(i)("Identification Type") = ""
                            dtFiltered(i)("Identification Number") = ""
                            dtFiltered(i)("Beneficiary ID") = ""
                            dtFiltered(i)("Other Payment Details") = ""
                            dtFiltered(i)("Recipient Reference") = ""
                            dtFiltered(i)("Information to Remitting Bank") = ""
                            dtFiltered(i)("Beneficiary Email Address") = ""
                            dtFiltered(i)("Applicant E-mail Address (Malaysia)") = ""
                            dtFiltered(i)("Contents") = ""
                            dtFiltered(i)("Reserve1") = ""
                            dtFiltered(i)("Reserve2") = ""
                        ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then


                            ' Malaysia output empties these columns, including the India contents
                            ' field and the TDS, discount and net invoice amounts.
                            dtFiltered(i)("Customer Reference") = ""
                            dtFiltered(i)("Beneficiary Short Name") = ""
                            dtFiltered(i)("Beneficiary Address") = ""
                            dtFiltered(i)("Purpose of Remittance") = ""
                            dtFiltered(i)("Contents (India)") = ""
                            dtFiltered(i)("Message to Beneficiary") = ""
                            dtFiltered(i)("Information to Remitting Bank") = ""
                            dtFiltered(i)("Beneficiary Email Address") = ""
                            dtFiltered(i)("Contents") = ""
                            dtFiltered(i)("TDS Amount") = ""
                            dtFiltered(i)("Discount Amount") = ""
                            dtFiltered(i)("Net Amount") = ""
                            dtFiltered(i)("Reserve1") = ""
                            dtFiltered(i)("Reserve2") = ""
                        End If
                        dtFiltered(i)("Invoice Record ID") = "1000"

                        'Transfer from ApplyToAll

                        If _DataModel.IsAmountInDollars = False Then
                            ' Amounts entered in cents become whole units, so 12345 becomes
                            ' 123.45. Zero values are skipped and kept as entered. Invoice Amount
                            ' follows the same rule for every country, and TDS, Discount and Net
                            ' only for India, because Malaysia has already blanked them.
                            If dtFiltered(i)("Amount") <> 0 Then
                                dtFiltered(i)("Amount") = CDec(dtFiltered(i)("Amount").ToString) / 100
                            End If

                            If Val(dtFiltered(i)("Invoice Amount").ToString) <> 0 Then
                                dtFiltered(i)("Invoice Amount") = CDec(dtFiltered(i)("Invoice Amount").ToString) / 100
                            End If

                            'Transfer from Preview Form
                            If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                If Val(dtFiltered(i)("TDS Amount").ToString) <> 0 Then
                                    dtFiltered(i)("TDS Amount") = CDec(dtFiltered(i)("TDS Amount").ToString) / 100
                                End If
                                If Val(dtFiltered(i)("Discount Amount").ToString) <> 0 Then
                                    dtFiltered(i)("Discount Amount") = CDec(dtFiltered(i)("Discount Amount").ToString) / 100
                                End If

                                If Val(dtFiltered(i)("Net Amount").ToString) <> 0 Then
                                    dtFiltered(i)("Net Amount") = CDec(dtFiltered(i)("Net Amount").ToString) / 100
                                End If
                            End If

                        End If

                        ' Other 20 is copied into BankCode and then cleared in the row.
                        BankCode = dtFiltered(i)("Other 20").ToString.Trim
                        dtFiltered(i)("Other 20") = ""

                        ' For Beneficiary Bank Code 10000259, the account needs at least 17
                        ' characters. A longer one keeps its last 17, right-padded with spaces to
                        ' the field's DataLength, so 12345678901234567890 becomes
                        ' 45678901234567890 plus padding. Exactly 17 passes unchanged.
                        If dtFiltered(i)("Beneficiary Bank Code").ToString.Trim = "10000259" And dtFiltered(i)("Beneficiary Account No.").ToString.Trim.Length > 17 Then
                            dtFiltered(i)("Beneficiary Account No.") = dtFiltered(i)("Beneficiary Account No.").ToString.Trim.Substring(dtFiltered(i)("Beneficiary Account No.").ToString.Trim.Length - 17).PadRight(TblBankFields("Beneficiary Account No.").DataLength.Value, " "c)
                        ElseIf dtFiltered(i)("Beneficiary Bank Code").ToString.Trim = "10000259" And dtFiltered(i)("Beneficiary Account No.").ToString.Trim.Length < 17 Then
                            ' i + 1 is the row's position inside its group, not its position in
                            ' the whole table.
                            Throw New MagicException(String.Format("Beneficiary Account No. must be 17 characters [Record {0}]", i + 1))
                        End If
                    Next
                End If
            Next

            ' Both sort keys are zero-padded five-digit text, so text order matches numeric order
            ' up to 99999 and the rows of each group come together.
            DataRowSorting(_PreviewTable, "[Group Sequence Number], [Transaction Sequence Number]", "ASC")

        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", CtrError + 1, "Amount"))
        Catch fx As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", CtrError + 1, "Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs only when IsConsolidated is False and applies the same grouping, numbering and country
    ''' rules as GenerateOutputFormat. It sets no record IDs or dates, does no division by 100,
    ''' leaves Other 20 and account numbers alone and does not sort.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        'Transfer from GenerateOutputFormat without the FileReconstruct
        If Not IsConsolidated Then

            Dim CtrError As Integer = -1
            Dim totalAmount As Decimal = 0
            Dim groupField As String = ""
            Dim ctr As Integer = 0

            Try
                ' As in GenerateOutputFormat, only the first row decides the group column, and an
                ' empty table fails here.
                groupField = IIf((_PreviewTable.Rows(0)("Grouping Field").ToString.Trim = String.Empty), "Group Name", _
                                "Grouping Field")

                Dim dt As DataTable = _PreviewTable.DefaultView.ToTable("TblFiltered", True, groupField)
                Dim collection As New List(Of String)
                Dim dtFiltered As DataRow()
                ctr = 0
                For Each row As DataRow In dt.Rows
                    If collection.Contains(row(groupField).ToString().Trim().ToUpper()) = False Then
                        collection.Add(row(groupField).ToString().Trim().ToUpper())

                        dtFiltered = _PreviewTable.Select(String.Format("[{0}] = '{1}'", groupField, row(groupField).ToString.Trim.Replace("'", "''")))

                        ctr = ctr + 1
                        totalAmount = 0

                        For index As Integer = 0 To dtFiltered.Length - 1
                            dtFiltered(index)("Total Transactions") = (dtFiltered.Length).ToString("0000#")
                            dtFiltered(index)("Group Sequence Number") = ctr.ToString("0000#")
                            dtFiltered(index)("TGroup Sequence Number") = ctr.ToString("0000#")
                            dtFiltered(index)("I-Group Sequence Number") = ctr.ToString("0000#")
                            dtFiltered(index)("Transaction Sequence Number") = (index + 1).ToString("0000#")
                            dtFiltered(index)("I-Transaction Sequence Number") = (index + 1).ToString("0000#")
                            dtFiltered(index)("Invoice Sequence Number") = "00001"
                            totalAmount = totalAmount + Val(dtFiltered(index)("Amount"))
                        Next

                        ' A second pass is needed because the group total is complete only after
                        ' the first loop. It is written unscaled, so Amounts 1050 and 250 give
                        ' 1300.00.
                        For index As Integer = 0 To dtFiltered.Length - 1
                            dtFiltered(index)("Total Amount") = totalAmount.ToString("#.00")
                        Next

                    End If
                Next

                ' This pass visits every row in table order, so CtrError, starting at -1, becomes
                ' the 0-based row index and CtrError + 1 the 1-based record number. During the
                ' grouping loop above it is still -1.
                For Each row As DataRow In _PreviewTable.Rows()
                    CtrError = CtrError + 1

                    'Transfer from ApplyToAll

                    If row("Debit Type").ToString.Trim.Length = 0 Then
                        row("Debit Type") = "0"
                    End If

                    ' Same Payment System, Net Amount and clearing rules as GenerateOutputFormat.
                    ' Here no amount is divided by 100, so the threshold comparison and Net Amount
                    ' both use the entered unit.
                    If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                        If row("Beneficiary Bank Code").ToString.StartsWith("BOTM") Then
                            row("Payment System") = "01"
                        ElseIf Val(row("Amount").ToString) >= Val(TblBankFields("Amount").BankSampleValue) Then
                            If row("Payment System").ToString.Trim = "01" Then
                                row("Payment System") = "01"
                            Else
                                row("Payment System") = "02"
                            End If
                        Else
                            row("Payment System") = "01"
                        End If

                        'Transfer from Preview Form

                        If row("Invoice Amount").ToString.Trim() <> String.Empty Then
                            If IsNumeric(row("Invoice Amount").ToString.Trim()) Then
                                row("Net Amount") = Val(row("Invoice Amount")) - Val(row("TDS Amount")) - Val(row("Discount Amount"))
                                If Val(row("Net Amount")) <> 0 Then
                                    row("Net Amount") = Convert.ToDecimal(row("Net Amount").ToString()).ToString("#.00")
                                End If
                            End If
                        End If

                        row("Segment Code") = ""
                        row("Identification Type") = ""
                        row("Identification Number") = ""
                        row("Beneficiary ID") = ""
                        row("Other Payment Details") = ""
                        row("Recipient Reference") = ""
                        row("Information to Remitting Bank") = ""
                        row("Beneficiary Email Address") = ""
                        row("Applicant E-mail Address (Malaysia)") = ""
                        row("Contents") = ""
                        row("Reserve1") = ""
                        row("Reserve2") = ""
                    ElseIf GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                        row("Customer Reference") = ""
                        row("Beneficiary Short Name") = ""
                        row("Beneficiary Address") = ""
                        row("Purpose of Remittance") = ""
                        row("Contents (India)") = ""
                        row("Message to Beneficiary") = ""
                        row("Information to Remitting Bank") = ""
                        row("Beneficiary Email Address") = ""
                        row("Contents") = ""
                        row("TDS Amount") = ""
                        row("Discount Amount") = ""
                        row("Net Amount") = ""
                        row("Reserve1") = ""
                        row("Reserve2") = ""
                    End If
                Next
            Catch ex As ArithmeticException
                Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", CtrError + 1, "Amount"))
            Catch fx As FormatException
                Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", CtrError + 1, "Amount"))
            Catch ex As Exception
                Throw New Exception("Error on generating records : " & ex.Message.ToString)
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Shortens the auto-trimmable fields in place, then rebuilds the validation errors from the
    ''' trimmed data. Any failure while trimming, such as a field missing from TblBankFields or a
    ''' DataLength with no value, stops the method with a MagicException before validation runs.
    ''' </summary>
    Public Overrides Sub TrimData()

        Try
            '=====TRIM LENGTH=====
            For Each _row As DataRow In _PreviewTable.Rows
                For Each _field As String In AutoTrimmableFields
                    ' The two e-mail list fields are first cut to 150 characters at a comma or
                    ' semicolon, so no address is left half-cut.
                    If _field = "Beneficiary Email Address (India, Malaysia)" OrElse _field = "Applicant E-mail Address (Malaysia)" Then
                        Dim CounterToTrim As Integer = 0
                        ' The length test uses the trimmed value but the cut uses the raw one, so
                        ' leading spaces count toward the 150.
                        If _row(_field).ToString.Trim.Length > 150 Then
                            ' Index 149 is the 150th character. If it is a comma or semicolon, the
                            ' cut falls right after it and that separator is kept.
                            If _row(_field).ToString.Substring(149, 1) = "," OrElse _row(_field).ToString.Substring(149, 1) = ";" Then
                                _row(_field) = _row(_field).ToString.Substring(0, 150)
                            Else
                                _row(_field) = _row(_field).ToString.Substring(0, 150)
                                ' Otherwise the text is cut to 150 and then back to the last comma
                                ' or semicolon, dropping that separator. With the last semicolon
                                ' at index 140, 140 characters remain; with no separator at all,
                                ' the field is emptied.
                                CounterToTrim = IIf(_row(_field).ToString.LastIndexOf(",") > _row(_field).ToString.LastIndexOf(";"), _
                                _row(_field).ToString.LastIndexOf(","), _row(_field).ToString.LastIndexOf(";"))
                                If CounterToTrim < 0 Then
                                    _row(_field) = ""
                                Else
                                    _row(_field) = _row(_field).ToString.Substring(0, CounterToTrim)
                                End If
                            End If
                        End If
                    End If

                    ' Every trimmable field, including the e-mail fields just shortened, is then
                    ' cut to its bank DataLength.
                    If _row(_field).ToString.Length > TblBankFields(_field).DataLength.Value Then
                        _row(_field) = _row(_field).ToString.Substring(0, TblBankFields(_field).DataLength.Value)
                    End If
                Next
            Next
        Catch ex As Exception
            Throw New MagicException("Error while Trimming Trimmable Fields: " & ex.Message.ToString)
        End Try

        ' Errors are cleared first so the three checks report only on the trimmed values; they run
        ' even when no field changed.
        _ValidationErrors.Clear()
        ValidateDataLength()
        ValidateMandatoryFields()
        Validate()
    End Sub

End Class
