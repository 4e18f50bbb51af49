' Turns a table of debit rows, holding header, debtor and invoice columns, into pipe-delimited
' output files, and can encrypt each file with gpg. Each output file holds one header line, a
' detail record per entry and an optional invoice line under it. All steps share the Shared
' _PreviewTable: ApplyValueDate and GenerateOutputFormat or GenerateOutputFormat1 fill in
' defaults, entry numbers and formatted amounts, FormatOutput cleans text, GenerateHeader builds
' the header line, and the Validate methods add FileFormatError items. GenerateConsolidatedData
' regroups rows into entries and then reruns formatting, header building and validation itself.
' GenerateFile reads the header line left in _Header, so GenerateHeader must run first, and it
' splits rows into numbered files at the split limit, each file with its own count and total.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.FileFormat.BaseFileFormat

''' <summary>
''' Every field is Shared. Settings such as the split limit and results such as the output name list
''' are therefore one set per process, kept between conversions until something overwrites them.
''' </summary>
Public Class IndiaNACHFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Comma-separated list of every output file name GenerateFile wrote in its last run, for
    ''' example two names when the output was split into two parts. It is published through
    ''' IndiaNACHOutputFile.
    ''' </summary>
    Private Shared _IndiaNACHOutputFile As String
    ''' <summary>
    ''' Column that ConversionValidation checks and that GenerateConsolidatedData sums, negates or
    ''' copies for each consolidated entry.
    ''' </summary>
    Shared _amountFieldName As String = "Transaction Amount"
    Public Shared _InvPerTrans As DataTable

    ''' <summary>
    ''' The order of this list is the column order of the header line. GenerateFile splits that line
    ''' on "|" and overwrites positions 4, 6 and 10 by index, so inserting or moving a name here
    ''' shifts which values get replaced.
    ''' </summary>
    Private Shared _headerfields() As String = {
    "File Type-H",
    "Customer ID",
    "Settlement A/C No.",
    "Value Date",
    "No. of Record",
    "Currency-H",
    "Total Amount",
    "Credit Type",
    "Utility Code",
    "Utility Name",
    "Confidential Flag",
    "Confidential Password"
    }

    ''' <summary>
    ''' The order of this list is the detail record layout. "Entry Number" must stay second, because
    ''' GenerateFile finds the entry number as the five characters after the first "|" of a record.
    ''' </summary>
    Private Shared _detailFields() As String = {
        "File Type-D",
        "Entry Number",
        "Transaction Type",
        "IFSC/MICR",
        "Destination Bank",
        "Destination Branch",
        "Currency-D",
        "Transaction Amount",
        "Debtor A/C No",
        "Debtor Name",
        "Debtor Address",
        "Debtor Email ID",
        "Customer Reference",
        "UMRN",
        "Message to Debtor",
        "Commission Charge To"
    }

    ''' <summary>
    ''' Column order of the invoice line that GenerateFile writes under a detail record when the row
    ''' carries invoice or net amounts.
    ''' </summary>
    Private Shared _invoiceFields() As String = {
        "File Type-I",
        "Invoice Sequence No",
        "Invoice No",
        "Invoice Date",
        "Invoice Description",
        "Invoice Amount",
        "TDS Amount",
        "Discount Amount",
        "Net Amount",
        "Reserve 1",
        "Reserve 2"
    }

    ''' <summary>
    ''' Detail columns accepted for grouping, plus "Consolidate Field", which
    ''' GenerateConsolidatedData treats specially: grouping on it alone is dropped when no row fills
    ''' it.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {
        "File Type-D",
        "Entry Number",
        "Transaction Type",
        "IFSC/MICR",
        "Destination Bank",
        "Destination Branch",
        "Currency-D",
        "Transaction Amount",
        "Debtor A/C No",
        "Debtor Name",
        "Debtor Address",
        "Debtor Email ID",
        "Customer Reference",
        "UMRN",
        "Message to Debtor",
        "Commission Charge To",
        "Consolidate Field"
    }

    Private Shared _validreferenceFields() As String = {
        "File Type-D",
        "Entry Number",
        "Transaction Type",
        "IFSC/MICR",
        "Destination Bank",
        "Destination Branch",
        "Currency-D",
        "Transaction Amount",
        "Debtor A/C No",
        "Debtor Name",
        "Debtor Address",
        "Debtor Email ID",
        "Customer Reference",
        "UMRN",
        "Message to Debtor",
        "Commission Charge To"
    }

    ''' <summary>
    ''' Includes the header column "Settlement A/C No." besides the detail columns. It is exposed
    ''' through the public EditableFields property.
    ''' </summary>
    Private Shared _editableFields() As String = {
        "Settlement A/C No.",
        "File Type-D",
        "Entry Number",
        "Transaction Type",
        "IFSC/MICR",
        "Destination Bank",
        "Destination Branch",
        "Currency-D",
        "Transaction Amount",
        "Debtor A/C No",
        "Debtor Name",
        "Debtor Address",
        "Debtor Email ID",
        "Customer Reference",
        "UMRN",
        "Message to Debtor",
        "Commission Charge To"
    }

    ''' <summary>
    ''' Free-text columns whose over-length values still produce a length error in
    ''' ValidateDataLength but do not set _ErrorAtMandatoryField.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {
        "Destination Bank",
        "Destination Branch",
        "Customer Reference",
        "Message to Debtor"
    }

    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' Maximum number of detail records per file when not consolidated. FormatOutput replaces it
    ''' with OutputFileSplittingRecordLimit whenever that is non-zero.
    ''' </summary>
    Private Shared _FileSplittingLimit As Integer = 5000
    ''' <summary>
    ''' Number of files the last GenerateFile run wrote. It is set to 1 when no numbered part was
    ''' written.
    ''' </summary>
    Private Shared _NumFiles As Integer = 1
    ''' <summary>
    ''' Count of output lines expected in the file: one header line plus one line per detail record
    ''' and one per invoice line. Validate sets it when rows are not consolidated, and
    ''' GenerateConsolidatedData sets it when they are.
    ''' </summary>
    Private Shared _OutputFileLineCount As Integer = 0

    ''' <summary>
    ''' Public access to the split limit. A value set here is overwritten by FormatOutput whenever
    ''' OutputFileSplittingRecordLimit is non-zero.
    ''' </summary>
    Public Shared Property FileSplittingLimit As Integer
        Get
            Return _FileSplittingLimit
        End Get
        Set(ByVal value As Integer)
            _FileSplittingLimit = value
        End Set
    End Property

    Public Shared ReadOnly Property InvPerTrans As DataTable
        Get
            Return _InvPerTrans
        End Get
    End Property
    Public Shared ReadOnly Property NumFiles As Integer
        Get
            Return _NumFiles
        End Get
    End Property

    Public Shared ReadOnly Property IndiaNACHOutputFile() As String
        Get
            Return _IndiaNACHOutputFile
        End Get
    End Property

    Public Shared ReadOnly Property OutputFileLineCount As Integer
        Get
            Return _OutputFileLineCount
        End Get
    End Property

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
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

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "IndiaNACH"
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

    Public Shared Function OutputFormatString() As String
        Return "IndiaNACH"
    End Function

    ''' <summary>
    ''' Writes the same value date into every row, so a single date covers the whole file. The
    ''' header validation later reads it back from row 0.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ' Formats the date as day, month and four-digit year, each zero-padded and without
                ' separators, using the fixed enUSCulture so the machine's locale cannot change
                ' the digits.
                dr("Value Date") = ValueDate.ToString("ddMMyyyy", enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure is rethrown as a MagicException with the original message appended, so
            ' callers see a single exception type from this step.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills in generated values on every row: entry numbers, fixed type codes, defaults, amounts
    ''' converted from cents and formatted, and cleaned e-mail lists. It then writes the header
    ''' totals into row 0, which is the only row GenerateHeader reads.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()

        ' Generate Header Record
        Dim liTransTot As Decimal = 0.0
        Dim liRecCount As Integer = 0

        Try
            For Each dr As DataRow In _PreviewTable.Rows
                liRecCount += 1
                dr("File Type-H") = "CLCT"
                ' Running count of rows as a five-digit entry number: the 1st row gets 00001 and
                ' the 42nd gets 00042.
                dr("Entry Number") = liRecCount.ToString("0000#")
                If dr("Transaction Amount").ToString <> String.Empty Then
                    ' When amounts arrive in the smallest unit, they are divided by 100 before
                    ' formatting: "12345" becomes 123.45. Invoice amounts below get the same
                    ' treatment.
                    If _DataModel.IsAmountInDollars = False Then
                        dr("Transaction Amount") = Convert.ToDecimal(dr("Transaction Amount").ToString) / 100
                    End If
                    ' FormatAmount fixes the decimals by currency, so the running total adds
                    ' exactly the values written out: rows of 100.00 and 250.50 give a total of
                    ' 350.50.
                    dr("Transaction Amount") = FormatAmount(dr("Transaction Amount").ToString, dr("Currency-D").ToString)
                    liTransTot = liTransTot + Convert.ToDecimal(dr("Transaction Amount").ToString())
                End If

                dr("Transaction Type") = "NDBT"

                ' A blank "Commission Charge To" defaults to "OUR"; any value already present is
                ' kept as it is.
                If dr("Commission Charge To").ToString.Trim = "" Then
                    dr("Commission Charge To") = "OUR"
                End If

                ' This test runs on every pass but always acts on row 0, the header row. A flag of
                ' "0" blanks the password, so GenerateHeader has nothing to mask.
                If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then
                    _PreviewTable.Rows(0)("Confidential Password") = ""
                End If

                ' Commas become semicolons, so the list has one separator. The truncation below
                ' and the per-address checks in Validate, which split on ";" only, then see every
                ' address.
                dr("Debtor Email ID") = dr("Debtor Email ID").ToString.Replace(",", ";")
                Dim liCharPos As Integer = 0
                ' Lists longer than 150 characters, measured after trimming, are cut to 150. When
                ' character 150 is itself ";", the cut keeps that separator and loses no address.
                If dr("Debtor Email ID").ToString.Trim.Length > 150 Then
                    If dr("Debtor Email ID").ToString.Substring(149, 1) = ";" Then
                        dr("Debtor Email ID") = dr("Debtor Email ID").ToString.Substring(0, 150)
                    Else
                        ' Otherwise the cut can land inside an address, so the list is shortened
                        ' again to just before the last separator. Example: a 160-character list
                        ' whose last ";" within the first 150 sits at index 140 keeps its first
                        ' 140 characters.
                        dr("Debtor Email ID") = dr("Debtor Email ID").ToString.Substring(0, 150)
                        ' Takes the later of the last "," and the last ";". Since commas were
                        ' already replaced, this is normally the last ";". If neither separator
                        ' appears, the index is -1 and the whole field is cleared below.
                        liCharPos = IIf(dr("Debtor Email ID").ToString.LastIndexOf(",") > dr("Debtor Email ID").ToString.LastIndexOf(";"), dr("Debtor Email ID").ToString.LastIndexOf(","), dr("Debtor Email ID").ToString.LastIndexOf(";"))
                        If liCharPos < 0 Then
                            dr("Debtor Email ID") = ""
                        Else
                            dr("Debtor Email ID") = dr("Debtor Email ID").ToString.Substring(0, liCharPos)
                        End If
                    End If
                End If

                ' A row counts as carrying an invoice when any of the four amounts is neither
                ' blank nor "0". The same test appears in FormatOutput, Validate and GenerateFile,
                ' and they must agree.
                If Not (dr("Invoice Amount").ToString.Trim = "" Or dr("Invoice Amount").ToString.Trim = "0") OrElse
                        Not (dr("TDS Amount").ToString.Trim = "" Or dr("TDS Amount").ToString.Trim = "0") OrElse
                        Not (dr("Discount Amount").ToString.Trim = "" Or dr("Discount Amount").ToString.Trim = "0") OrElse
                        Not (dr("Net Amount").ToString.Trim = "" Or dr("Net Amount").ToString.Trim = "0") Then

                    dr("File Type-I") = "INV1"
                    ' Each row's invoice line is numbered I0001 here. GenerateConsolidatedData
                    ' renumbers invoice lines within an entry as I0001, I0002 and so on.
                    dr("Invoice Sequence No") = "I0001"

                    ' Net Amount is left out of the cents conversion and is only formatted, below.
                    ' A net amount supplied in cents therefore keeps its value.
                    Dim liInvoiceField() As String = {"Invoice Amount", "TDS Amount", "Discount Amount"}
                    For liCount As Integer = 0 To liInvoiceField.Length - 1
                        If dr(liInvoiceField(liCount)).ToString <> String.Empty Then
                            If _DataModel.IsAmountInDollars = False Then
                                dr(liInvoiceField(liCount)) = Convert.ToDecimal(dr(liInvoiceField(liCount)).ToString) / 100
                            End If
                            dr(liInvoiceField(liCount)) = FormatAmount(dr(liInvoiceField(liCount)).ToString, dr("Currency-D").ToString)
                        End If
                    Next
                    If dr("Net Amount").ToString <> String.Empty Then
                        dr("Net Amount") = FormatAmount(dr("Net Amount").ToString, dr("Currency-D").ToString)
                    End If
                End If

            Next

            ' Header values are stored in the columns of row 0, because GenerateHeader builds the
            ' header line from that row alone.
            _PreviewTable.Rows(0)("File Type-H") = "CLCT"

            ' The header currency is copied from the first row's detail currency. Validate reports
            ' any row whose currency differs from it.
            _PreviewTable.Rows(0)("Currency-H") = _PreviewTable.Rows(0)("Currency-D")
            _PreviewTable.Rows(0)("Total Amount") = liTransTot
            _PreviewTable.Rows(0)("Total Amount") = FormatAmount(_PreviewTable.Rows(0)("Total Amount").ToString, _PreviewTable.Rows(0)("Currency-H").ToString)
            ' The record count is the number of rows as five digits: 3 rows give 00003.
            _PreviewTable.Rows(0)("No. of Record") = _PreviewTable.Rows.Count.ToString("0000#")
            ' Only a blank File Type-D on row 0 is filled with DBT1; other rows keep whatever they
            ' hold.
            If _PreviewTable.Rows(0)("File Type-D").ToString.Trim = "" Then
                _PreviewTable.Rows(0)("File Type-D") = "DBT1"
            End If
        Catch arithEx As ArithmeticException
            ' Errors are reported against liRecCount, which at this point is the 1-based number of
            ' the row being processed when the failure happened.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", liRecCount, "Transaction Amount"))
        Catch formEx As FormatException
            ' A FormatException here comes from converting a non-numeric amount.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", liRecCount, "Transaction Amount"))
        Catch ex As Exception
            ' Every other failure is wrapped in a plain Exception rather than a MagicException.
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A second way to fill generated values. Unlike GenerateOutputFormat, it leaves Entry Number
    ''' and the amount units untouched and keeps the Total Amount already in row 0, only
    ''' reformatting it. It also sets File Type-D on every row and defaults Credit Type.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim liRecCount As Integer = 0
        Dim liTransTot As Decimal = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                liRecCount += 1

                ' Every row is stamped DBT1 here, whereas GenerateOutputFormat only fills a blank
                ' type on row 0.
                dr("File Type-D") = "DBT1"

                If dr("Transaction Amount").ToString <> String.Empty Then
                    ' Amounts are formatted without any division by 100, so this path expects
                    ' amounts already in the main unit.
                    dr("Transaction Amount") = FormatAmount(dr("Transaction Amount").ToString, dr("Currency-D").ToString)
                    liTransTot = liTransTot + Convert.ToDecimal(dr("Transaction Amount").ToString())

                End If

                If dr("Commission Charge To").ToString.Trim = "" Then
                    dr("Commission Charge To") = "OUR"
                End If

                dr("Transaction Type") = "NDBT"

                If Not (dr("Invoice Amount").ToString.Trim = "" Or dr("Invoice Amount").ToString.Trim = "0") OrElse
                        Not (dr("TDS Amount").ToString.Trim = "" Or dr("TDS Amount").ToString.Trim = "0") OrElse
                        Not (dr("Discount Amount").ToString.Trim = "" Or dr("Discount Amount").ToString.Trim = "0") OrElse
                        Not (dr("Net Amount").ToString.Trim = "" Or dr("Net Amount").ToString.Trim = "0") Then

                    dr("File Type-I") = "INV1"
                    Dim liInvoiceField() As String = {"Invoice Amount", "TDS Amount", "Discount Amount"}
                    For liCount As Integer = 0 To liInvoiceField.Length - 1
                        If dr(liInvoiceField(liCount)).ToString <> String.Empty Then
                            dr(liInvoiceField(liCount)) = FormatAmount(dr(liInvoiceField(liCount)).ToString, dr("Currency-D").ToString)
                        End If
                    Next
                    If dr("Net Amount").ToString <> String.Empty Then
                        dr("Net Amount") = FormatAmount(dr("Net Amount").ToString, dr("Currency-D").ToString)
                    End If
                End If
            Next

            _PreviewTable.Rows(0)("File Type-H") = "CLCT"

            _PreviewTable.Rows(0)("Currency-H") = _PreviewTable.Rows(0)("Currency-D")

            ' The total is only reformatted when present, because FormatAmount cannot convert an
            ' empty string.
            If _PreviewTable.Rows(0)("Total Amount").ToString <> String.Empty Then
                _PreviewTable.Rows(0)("Total Amount") = FormatAmount(_PreviewTable.Rows(0)("Total Amount").ToString, _PreviewTable.Rows(0)("Currency-H").ToString)
            End If

            ' Val reads the leading number of the supplied count and ignores the rest: "12 rows"
            ' gives 00012, and a blank gives 00000.
            _PreviewTable.Rows(0)("No. of Record") = Val(_PreviewTable.Rows(0)("No. of Record")).ToString("0000#")

            ' A blank Credit Type defaults to "1"; Validate then checks it against the allowed
            ' list.
            If _PreviewTable.Rows(0)("Credit Type").ToString.Trim = "" Then
                _PreviewTable.Rows(0)("Credit Type") = "1"
            End If
        Catch arithEx As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", liRecCount, "Transaction Amount"))
        Catch formEx As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", liRecCount, "Transaction Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Cleans every mapped column of every row so no value can break a line, and empties all
    ''' invoice columns on rows that carry no invoice amounts. It also takes the configured record
    ''' limit for splitting.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim objSwiftPattern As New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
        For dtRows As Integer = 0 To _PreviewTable.Rows.Count - 1
            For Each lsColumn As String In TblBankFields.Keys
                ' Each value is trimmed first. Then line breaks become spaces: CR LF pairs before
                ' single LF or CR characters, so a pair becomes one space rather than two.
                _PreviewTable.Rows(dtRows)(lsColumn) = _PreviewTable.Rows(dtRows)(lsColumn).ToString.Trim
                _PreviewTable.Rows(dtRows)(lsColumn) = _PreviewTable.Rows(dtRows)(lsColumn).ToString.Replace(vbCrLf, " ")
                _PreviewTable.Rows(dtRows)(lsColumn) = _PreviewTable.Rows(dtRows)(lsColumn).ToString.Replace(vbLf, " ") 'vbLf = chr(10)
                _PreviewTable.Rows(dtRows)(lsColumn) = _PreviewTable.Rows(dtRows)(lsColumn).ToString.Replace(vbCr, " ") 'vbCr = chr(13)
                _PreviewTable.Rows(dtRows)(lsColumn) = _PreviewTable.Rows(dtRows)(lsColumn).ToString.Replace(vbNewLine, " ")
            Next
            ' When all four amounts are blank or "0", the invoice columns are emptied so leftover
            ' descriptions or dates cannot produce an invoice line.
            If (_PreviewTable.Rows(dtRows)("Invoice Amount").ToString.Trim = "" Or _PreviewTable.Rows(dtRows)("Invoice Amount").ToString.Trim = "0") AndAlso
                       (_PreviewTable.Rows(dtRows)("TDS Amount").ToString.Trim = "" Or _PreviewTable.Rows(dtRows)("TDS Amount").ToString.Trim = "0") AndAlso
                       (_PreviewTable.Rows(dtRows)("Discount Amount").ToString.Trim = "" Or _PreviewTable.Rows(dtRows)("Discount Amount").ToString.Trim = "0") AndAlso
                       (_PreviewTable.Rows(dtRows)("Net Amount").ToString.Trim = "" Or _PreviewTable.Rows(dtRows)("Net Amount").ToString.Trim = "0") Then
                _PreviewTable.Rows(dtRows)("File Type-I") = ""
                _PreviewTable.Rows(dtRows)("Invoice Sequence No") = ""
                _PreviewTable.Rows(dtRows)("Invoice No") = ""
                _PreviewTable.Rows(dtRows)("Invoice Date") = ""
                _PreviewTable.Rows(dtRows)("Invoice Description") = ""
                _PreviewTable.Rows(dtRows)("Invoice Amount") = ""
                _PreviewTable.Rows(dtRows)("TDS Amount") = ""
                _PreviewTable.Rows(dtRows)("Discount Amount") = ""
                _PreviewTable.Rows(dtRows)("Net Amount") = ""
                _PreviewTable.Rows(dtRows)("Reserve 1") = ""
                _PreviewTable.Rows(dtRows)("Reserve 2") = ""
            End If
        Next
        ' A limit of 0 leaves the current split limit, which defaults to 5000, in place.
        If OutputFileSplittingRecordLimit <> 0 Then
            IndiaNACHFormat._FileSplittingLimit = OutputFileSplittingRecordLimit
        End If
    End Sub

    ''' <summary>
    ''' Overrides the base step with no body, so this format makes no character replacement at that
    ''' stage. Characters outside the allowed set are reported by Validate instead.
    ''' </summary>
    Protected Overrides Sub ReplaceSWIFTCharacters()
    End Sub

    ''' <summary>
    ''' Checks every row and records each problem as a FileFormatError. It does not stop at the
    ''' first problem. Header columns are checked on the first row only. Records are reported
    ''' 1-based, and column positions are reported as the ordinal plus 2. The method also counts
    ''' output lines and, when consolidating, checks each row's amount against its group's total of
    ''' net amounts.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim liRecCount As Integer = 0
        Dim liTransAmt As Decimal = 0
        Dim liNetAmount As Decimal = 0
        Dim lsSettlementAccCode1 As String = ""
        Dim lsSettlementAccCode2 As String = ""
        ' Regex patterns used below: anything that is not a digit, any digit, anything that is not
        ' a letter or digit, a whole e-mail address, and any non-digit character.
        Dim objNonNumericPattern As New Regex("[^0-9]", RegexOptions.Compiled)
        Dim objNumericPattern As New Regex("[0-9]", RegexOptions.Compiled)
        Dim objNonAlphaNumericPattern As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)

        Dim objEmaiAddressPattern As New Regex("^([A-Za-z0-9_.\-]{1}([0-9A-Za-z_.\-]*))(@)([0-9A-Za-z_.\-]+)[.]([A-Za-z]+)$", RegexOptions.Compiled)
        Dim objNonIntegerPattern As New Regex("\D", RegexOptions.Compiled)

        Dim lsCurrency As String = ""
        Dim lovHdr As DataTable = Nothing
        Try
            ' A table of net-amount totals per group is kept only when consolidating a table that
            ' has GROUP_INDEX. Otherwise lovHdr stays Nothing and the total comparison at the end
            ' is skipped.
            If IsConsolidated AndAlso _PreviewTable.Columns.Contains("GROUP_INDEX") Then
                lovHdr = New DataTable()
                lovHdr.Columns.Add("GROUP_INDEX")
                lovHdr.Columns.Add("TOTAL_NET_AMOUNT")
            End If
            ' Without consolidation the line count starts at 1 for the header and grows by 1 or 2
            ' per row below. Consolidation sets its own count.
            If Not IsConsolidated Then
                _OutputFileLineCount = 1
            End If

            ' Generate Header Record
            For Each dr As DataRow In _PreviewTable.Rows
                ' liRecCount is 0 only on the first row, so the header checks, which read header
                ' columns stored on that row, run once per file.
                If liRecCount = 0 Then

                    ' Customer ID must be digits only and exactly 8 characters. Each rule adds its
                    ' own error, so "AB12" gets both.
                    If dr("Customer ID").ToString.Trim <> "" Then
                        If objNonNumericPattern.IsMatch(dr("Customer ID").ToString) Then
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), liRecCount, True)
                        End If
                        If dr("Customer ID").ToString.Trim.Length <> 8 Then
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09050040"), "Header", "", "Customer ID", "8"), liRecCount, True)
                        End If
                    End If

                    ' A 19-character account must match the Branch Code list at its start. Any
                    ' other length must be exactly 8, and a blank value is skipped here because
                    ' ValidateMandatoryFields reports it.
                    If dr("Settlement A/C No.").ToString.Trim <> "" Then
                        If dr("Settlement A/C No.").ToString.Trim.Length = 19 Then
                            lsSettlementAccCode1 = dr("Settlement A/C No.").ToString.Substring(0, 3)
                            ' Two 3-character codes are taken: characters 1 to 3 and characters 2
                            ' to 4. The account passes when either appears in the comma-separated
                            ' Branch Code default list.
                            lsSettlementAccCode2 = dr("Settlement A/C No.").ToString.Substring(1, 3)
                            Dim liMatch As Boolean = False
                            ' When the Branch Code field has no default list, no code check is
                            ' made and any 19-character account passes.
                            If Not IsNothingOrEmptyString(TblBankFields("Branch Code").DefaultValue) AndAlso TblBankFields("Branch Code").DefaultValue.Length > 0 Then
                                Dim lsArrColumn() As String = TblBankFields("Branch Code").DefaultValue.Split(",")
                                If Array.IndexOf(lsArrColumn, lsSettlementAccCode1) > -1 Or Array.IndexOf(lsArrColumn, lsSettlementAccCode2) > -1 Then
                                    liMatch = True
                                End If
                                If liMatch = False Then
                                    Dim liError As New FileFormatError()
                                    liError.ColumnName = "Settlement A/C No."
                                    liError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2
                                    liError.Description = String.Format("Header: Field: '{0}' Invalid Settlement Account Number format entered, please revise it.", "Settlement A/C No.")
                                    liError.RecordNo = liRecCount
                                    _ValidationErrors.Add(liError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        ElseIf dr("Settlement A/C No.").ToString.Trim.Length <> 8 Then
                            AddValidationError("Settlement A/C No.", _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Settlement A/C No."), liRecCount, True)
                        End If
                    End If
                    If dr("Value Date").ToString.Trim <> "" Then
                        ' The date must first parse with the configured format. Only a parsed date
                        ' goes on to the range, Sunday and holiday checks.
                        If Not IsDateDataType(dr("Value Date").ToString, TblBankFields("Value Date").DateFormat) Then
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030060"), "Header", "", "Value Date", TblBankFields("Value Date").DateFormat), liRecCount, True)
                        Else
                            Dim ldValueDate As Date
                            If IsDateDataType(dr("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, ldValueDate) Then
                                ' The allowed window is today through 21 calendar days ahead, both
                                ' ends included: a date 22 days ahead or yesterday fails.
                                If ldValueDate < Date.Today Or
                                   ldValueDate > Date.Today.AddDays(21) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' must be greater than or equal to today's date and within 21 calendar days from Current Date.", "Header", "", "Value Date"), liRecCount, True)
                                End If
                            End If
                            ' Weekday returns 1 for Sunday under the default first day of the
                            ' week, so Sunday value dates are rejected.
                            If Weekday(ldValueDate) = 1 Then
                                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' must not be Sunday.", "Header", "", "Value Date"), liRecCount, True)
                            End If

                            ' The holiday check runs only when BKHDAYSelection is 2, and it uses
                            ' the Branch Code of the header row.
                            If BKHDAYSelection = 2 Then
                                If IsBankHoliday(ldValueDate, dr("Branch Code")) Then
                                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 2, String.Format("{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.", "Header", "", "Value Date"), liRecCount, True)
                                End If
                            End If
                        End If
                    End If

                    ' The header currency must appear exactly, case included, in the
                    ' comma-separated default list of Currency-H. With no list configured, any
                    ' value passes.
                    If dr("Currency-H").ToString <> String.Empty Then
                        Dim liMatch As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue) AndAlso TblBankFields("Currency-H").DefaultValue.Length > 0 Then
                            Dim lsArrColumn() As String = TblBankFields("Currency-H").DefaultValue.Split(",")
                            If Array.IndexOf(lsArrColumn, dr("Currency-H").ToString) > -1 Then
                                liMatch = True
                            End If
                            If liMatch = False Then
                                Dim liError As New FileFormatError()
                                liError.ColumnName = "Currency-H"
                                liError.ColumnOrdinalNo = _PreviewTable.Columns("Currency-H").Ordinal + 2
                                liError.Description = String.Format("Header: Field: '{0}' is not a valid 'Currency'.", "Currency-H")
                                liError.RecordNo = liRecCount
                                _ValidationErrors.Add(liError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' A "." after position 13 means more than 13 digits before the decimal point:
                    ' "12345678901234.00" has its "." at index 14 and fails.
                    If dr("Total Amount").ToString.IndexOf(".") > 13 Then
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' Must be 13 digits with 2 decimal points.", "Header", "", "Total Amount"), liRecCount, True)
                    End If
                    ' Val turns a blank or non-numeric total into 0, so both are reported as not
                    ' positive.
                    If Val(dr("Total Amount").ToString) <= 0 Then
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 2, String.Format(MsgReader.GetString("E09050080"), "Header", "", "Total Amount"), liRecCount, True)
                    End If

                    If dr("Credit Type").ToString <> String.Empty Then
                        Dim liMatch As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields("Credit Type").DefaultValue) AndAlso TblBankFields("Credit Type").DefaultValue.Length > 0 Then
                            Dim lsArrColumn() As String = TblBankFields("Credit Type").DefaultValue.Split(",")
                            If Array.IndexOf(lsArrColumn, dr("Credit Type").ToString) > -1 Then
                                liMatch = True
                            End If
                            If liMatch = False Then
                                Dim liError As New FileFormatError()
                                liError.ColumnName = "Credit Type"
                                liError.ColumnOrdinalNo = _PreviewTable.Columns("Credit Type").Ordinal + 2
                                liError.Description = String.Format("Header: Field: '{0}' is not a valid '{0}'.", "Credit Type")
                                liError.RecordNo = liRecCount
                                _ValidationErrors.Add(liError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' Confidential Flag must be digits only and exactly "0" or "1". A value like
                    ' "2" fails only the second rule, while "x" fails both.
                    If dr("Confidential Flag").ToString.Trim <> "" Then
                        If objNonNumericPattern.IsMatch(dr("Confidential Flag").ToString) Then
                            AddValidationError("Confidential Flag", _PreviewTable.Columns("Confidential Flag").Ordinal + 2, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Confidential Flag"), liRecCount, True)
                        End If
                        If dr("Confidential Flag").ToString <> "1" AndAlso dr("Confidential Flag").ToString <> "0" Then
                            AddValidationError("Confidential Flag", _PreviewTable.Columns("Confidential Flag").Ordinal + 2, String.Format(MsgReader.GetString("E09030100"), "Header", "", "Confidential Flag"), liRecCount, True)
                        End If
                    End If

                    ' With flag "1", a blank password is reported as missing. The length rule
                    ' below reports it too, because an empty password is shorter than 4.
                    If dr("Confidential Flag").ToString = "1" And Not dr("Confidential Password").ToString.Trim <> "" Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 2, String.Format(MsgReader.GetString("E09050010"), "Header", "", "Confidential Password", "'Confidential Flag' is 1"), liRecCount, True)
                    End If
                    ' With flag "1", the password must hold no space and be at least 4 characters:
                    ' "abc" and "ab cd" both fail.
                    If dr("Confidential Flag").ToString = "1" And ((dr("Confidential Password").ToString.Contains(" ")) OrElse (dr("Confidential Password").ToString.Length < 4)) Then
                        AddValidationError("Confidential Password", _PreviewTable.Columns("Confidential Password").Ordinal + 2, String.Format("{0}: Field '{1}' does not allow 'space'and require minimum of 4 characters.", "Header", "Confidential Password"), liRecCount, True)
                    End If


                    ' The first row's detail currency becomes the reference that every row, the
                    ' first included, is compared with further down.
                    lsCurrency = dr("Currency-D").ToString
                End If
                ' Entry numbers are checked on every row. GenerateOutputFormat writes digits only,
                ' so this mainly catches values typed in by hand.
                If objNonNumericPattern.IsMatch(dr("Entry Number").ToString) Then
                    AddValidationError("Entry Number", _PreviewTable.Columns("Entry Number").Ordinal + 2, String.Format(MsgReader.GetString("E09030020"), "Record", liRecCount + 1, "Entry Number"), liRecCount + 1, True)
                End If

                ' UMRN must be exactly 20 characters when present. A blank is left to
                ' ValidateMandatoryFields.
                If dr("UMRN").ToString.Trim <> "" Then
                    If dr("UMRN").ToString.Trim.Length <> 20 Then
                        AddValidationError("UMRN", _PreviewTable.Columns("UMRN").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050040"), "Record", liRecCount + 1, "UMRN", "20"), liRecCount + 1, True)
                    End If
                End If

                ' Checked on every row, but reported as a header error with the 0-based row
                ' counter as its record number.
                If dr("Utility Code").ToString.Trim <> "" Then
                    If dr("Utility Code").ToString.Trim.Length <> 18 Then
                        Dim liError As New FileFormatError()
                        liError.ColumnName = "Utility Code"
                        liError.ColumnOrdinalNo = _PreviewTable.Columns("Utility Code").Ordinal + 2
                        liError.Description = String.Format("Header: Field: '{0}' must be exactly 18 characters.", "Utility Code")
                        liError.RecordNo = liRecCount
                        _ValidationErrors.Add(liError)
                        _ErrorAtMandatoryField = True
                    End If
                End If


                If dr("Transaction Type").ToString.Trim <> "" Then
                    Dim liMatch As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Transaction Type").DefaultValue) AndAlso TblBankFields("Transaction Type").DefaultValue.Length > 0 Then
                        Dim lsArrColumn() As String = TblBankFields("Transaction Type").DefaultValue.Split(",")
                        If Array.IndexOf(lsArrColumn, dr("Transaction Type").ToString) > -1 Then
                            liMatch = True
                        End If
                        If liMatch = False Then
                            ' The message lists the allowed values quoted: a default list "A,B"
                            ' reads "must be 'A','B'."
                            AddValidationError("Transaction Type", _PreviewTable.Columns("Transaction Type").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' must be '" + TblBankFields("Transaction Type").DefaultValue.Replace(",", "','") + "'.", "Record", liRecCount + 1, "Transaction Type"), liRecCount + 1, True)
                        End If
                    End If
                End If

                ' Accepted shapes are any 11 characters, or exactly 9 characters with no
                ' non-digit. The empty branch lets a 9-digit value pass without an error.
                If dr("IFSC/MICR").ToString.Trim <> "" Then
                    If dr("IFSC/MICR").ToString.Trim.Length <> 11 Then
                        If dr("IFSC/MICR").ToString.Trim.Length = 9 And Not objNonIntegerPattern.IsMatch(dr("IFSC/MICR").ToString) Then
                        Else
                            AddValidationError("IFSC/MICR", _PreviewTable.Columns("IFSC/MICR").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' must be 11 characters or 9 digits.", "Record", liRecCount + 1, "IFSC/MICR", "11"), liRecCount + 1, True)
                        End If
                    ElseIf dr("IFSC/MICR").ToString.Trim.Length = 11 Then
                        ' With IFSSelection 2, an 11-character code is checked by IsValidIFSCNew.
                        ' A valid code with the prefix tested here moves the check to the debtor
                        ' account length, which must be at least 8.
                        If IFSSelection = 2 Then
                            If IsValidIFSCNew(dr("IFSC/MICR").ToString) AndAlso dr("IFSC/MICR").ToString.StartsWith("BOTM") Then
                                If dr("Debtor A/C No").ToString.Length < 8 Then
                                    AddValidationError("Debtor A/C No", _PreviewTable.Columns("Debtor A/C No").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' is not a valid 'Debtor A/C No'. Should be minimum of 8 digit in length.", "Record", liRecCount + 1, "Debtor A/C No"), liRecCount + 1, True)
                                End If
                            Else
                                If Not IsValidIFSCNew(dr("IFSC/MICR").ToString) Then
                                    AddValidationError("IFSC/MICR", _PreviewTable.Columns("IFSC/MICR").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' is not a valid 'IFSC/MICR'.", "Record", liRecCount + 1, "IFSC/MICR"), liRecCount + 1, True)
                                End If

                            End If

                        End If
                    End If

                End If

                If dr("Currency-D").ToString <> String.Empty Then
                    Dim liMatch As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Currency-D").DefaultValue) AndAlso TblBankFields("Currency-D").DefaultValue.Length > 0 Then
                        Dim lsArrColumn() As String = TblBankFields("Currency-D").DefaultValue.Split(",")
                        If Array.IndexOf(lsArrColumn, dr("Currency-D").ToString) > -1 Then
                            liMatch = True
                        End If
                        If liMatch = False Then
                            Dim liError As New FileFormatError()
                            liError.ColumnName = "Currency-D"
                            liError.ColumnOrdinalNo = _PreviewTable.Columns("Currency-D").Ordinal + 2
                            liError.Description = String.Format("{0}: {1} Field: '{2}' is not a valid 'Currency'.", "Record", liRecCount + 1, "Currency-D")
                            liError.RecordNo = liRecCount + 1
                            _ValidationErrors.Add(liError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                    ' Ordinal string comparison against the first row's currency, so "inr" and
                    ' "INR" differ and produce the error.
                    If dr("Currency-D").ToString.Equals(lsCurrency) = False Then
                        AddValidationError("Currency-D", _PreviewTable.Columns("Currency-D").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' Currency code must be same for all transactions.", "Record", liRecCount + 1, "Currency-D"), liRecCount + 1, True)
                    End If
                End If

                ' Decimal.TryParse leaves liTransAmt holding the parsed value, and the digit
                ' checks below reuse it.
                If dr("Transaction Amount") <> "" Then
                    If Decimal.TryParse(dr("Transaction Amount"), liTransAmt) = False Then
                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2, String.Format(MsgReader.GetString("E09030020"), "Record", liRecCount + 1, "Transaction Amount"), liRecCount + 1, True)
                    Else
                        ' The positive-amount rule applies only without consolidation.
                        ' ConversionValidation reports non-positive amounts for consolidated data.
                        If IsConsolidated = False And Val(dr("Transaction Amount").ToString) <= 0 Then
                            AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' Transaction Amount - Must be 13 digits with 2 decimal points", "Record", liRecCount + 1, "Transaction Amount"), liRecCount + 1, False)
                        End If
                        ' Digit limits are applied only when the parsed value prints with a
                        ' decimal point: three-decimal currencies allow 11 digits before it and
                        ' the rest allow 12. For example, 1234567890123.00 has 13 digits and
                        ' fails.
                        If liTransAmt.ToString.IndexOf(".") > 0 Then
                            Select Case dr("Currency-D").ToString
                                Case "BHD", "KWD", "OMR", "TND"
                                    If liTransAmt.ToString.Substring(0, liTransAmt.ToString.IndexOf(".")).Length > 11 Then
                                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2, String.Format(MsgReader.GetString("E09050071"), "Record", liRecCount + 1, "Transaction Amount", "11"), liRecCount + 1, True)
                                    End If
                                Case Else
                                    If liTransAmt.ToString.Substring(0, liTransAmt.ToString.IndexOf(".")).Length > 12 Then
                                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2, String.Format("{0}: {1} Field: '{2}' Transaction Amount - Must be 13 digits with 2 decimal points", "Record", liRecCount + 1, "Transaction Amount"), liRecCount + 1, True)
                                    End If
                            End Select
                        End If
                    End If
                End If

                ' The debtor account must be letters and digits only. When Transaction Type is
                ' BOOK or BOTH, in any case, it must also be exactly 6 characters.
                If dr("Debtor A/C No").ToString.Trim <> "" Then
                    If objNonAlphaNumericPattern.IsMatch(dr("Debtor A/C No").ToString) Then
                        AddValidationError("Debtor A/C No", _PreviewTable.Columns("Debtor A/C No").Ordinal + 2, String.Format(MsgReader.GetString("E09060020"), "Record", liRecCount + 1, "Debtor A/C No"), liRecCount + 1, True)
                    End If
                    If dr("Transaction Type").ToString.ToUpper = "BOOK" Or dr("Transaction Type").ToString.ToUpper = "BOTH" Then
                        If dr("Debtor A/C No").ToString.Trim.Length <> 6 Then
                            AddValidationError("Debtor A/C No", _PreviewTable.Columns("Debtor A/C No").Ordinal + 2, String.Format("Record: {0} Field: '{1}' must be exactly '6' characters when 'Transaction Type' is 'BOOK' or 'BOTH'.", liRecCount + 1, "Debtor A/C No"), liRecCount + 1, True)
                        End If

                    End If
                End If

                ' A leading ":", "-" or "/" is reported for the name. This error, like the address
                ' and reference ones below, does not set _ErrorAtMandatoryField.
                If dr("Debtor Name").ToString.Trim <> "" Then
                    If dr("Debtor Name").ToString.StartsWith(":") OrElse
                        dr("Debtor Name").ToString.StartsWith("-") OrElse
                        dr("Debtor Name").ToString.StartsWith("/") Then
                        Dim liError As New FileFormatError()
                        liError.ColumnName = "Debtor Name"
                        liError.ColumnOrdinalNo = _PreviewTable.Columns("Debtor Name").Ordinal + 2
                        liError.Description = String.Format("Record: {0} Field: '{1}' cannot contain colon (:) or hyphen (-) or slash (/) at 1st character position.", liRecCount + 1, "Debtor Name")
                        liError.RecordNo = liRecCount + 1
                        _ValidationErrors.Add(liError)
                    End If
                End If

                If dr("Debtor Address").ToString.Trim <> "" Then
                    If dr("Debtor Address").ToString.StartsWith(":") OrElse
                        dr("Debtor Address").ToString.StartsWith("-") OrElse
                        dr("Debtor Address").ToString.StartsWith("/") Then
                        Dim liError As New FileFormatError()
                        liError.ColumnName = "Debtor Address"
                        liError.ColumnOrdinalNo = _PreviewTable.Columns("Debtor Address").Ordinal + 2
                        liError.Description = String.Format("Record: {0} Field: '{1}'  cannot contain colon (:) or hyphen (-) or slash (/) at 1st character position.", liRecCount + 1, "Debtor Address")
                        liError.RecordNo = liRecCount + 1
                        _ValidationErrors.Add(liError)
                    End If
                End If

                ' The same three characters are refused at the 36th position, index 35, of the
                ' address. The check runs only when the address is at least 36 characters long.
                If dr("Debtor Address").ToString.Length >= 36 Then
                    If dr("Debtor Address").ToString.Substring(35, 1) = "-" OrElse
                        dr("Debtor Address").ToString.Substring(35, 1) = ":" OrElse
                        dr("Debtor Address").ToString.Substring(35, 1) = "/" Then
                        Dim liError As New FileFormatError()
                        liError.ColumnName = "Debtor Address"
                        liError.ColumnOrdinalNo = _PreviewTable.Columns("Debtor Address").Ordinal + 2
                        liError.Description = String.Format("Record: {0} Field: '{1}' cannot contain colon (:) or hyphen (-) or slash (/) at 36th character position.", liRecCount + 1, "Debtor Address")
                        liError.RecordNo = liRecCount + 1
                        _ValidationErrors.Add(liError)
                    End If
                End If

                If dr("Debtor Email ID") <> "" Then
                    ' The list branch is taken when either separator appears. Only ";" is used to
                    ' split, so commas that GenerateOutputFormat did not already replace leave the
                    ' whole string as one address, which fails the pattern.
                    If dr("Debtor Email ID").ToString.Split(";").Length > 1 Or dr("Debtor Email ID").ToString.Split(",").Length > 1 Then
                        Dim lsArray() As String = dr("Debtor Email ID").ToString.Split(";")
                        For liCount As Integer = 0 To lsArray.Length - 1
                            Dim li As String = lsArray(liCount).ToString

                            ' Each address, trimmed, must match the pattern and contain no "@@" or
                            ' "..". The first failing address adds one error and ends the loop, so
                            ' a list gets at most one error from these two tests.
                            If Not objEmaiAddressPattern.IsMatch(lsArray(liCount).Trim) OrElse lsArray(liCount).IndexOf("@@") > 0 Then
                                AddValidationError("Debtor Email ID", _PreviewTable.Columns("Debtor Email ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030022"), "Record", liRecCount + 1, "Debtor Email ID"), liRecCount + 1, True)
                                Exit For
                            Else
                                If Not objEmaiAddressPattern.IsMatch(lsArray(liCount).Trim) OrElse lsArray(liCount).IndexOf("..") > 0 Then
                                    AddValidationError("Debtor Email ID", _PreviewTable.Columns("Debtor Email ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030022"), "Record", liRecCount + 1, "Debtor Email ID"), liRecCount + 1, True)
                                    Exit For
                                End If
                            End If

                            ' Further rules for each address: only one "@", no ".", "_" or "-"
                            ' right after it, and a letter first. These errors carry record number
                            ' 0 and do not end the loop.
                            If lsArray(liCount).Split("@").Length > 2 OrElse
                            li(lsArray(liCount).IndexOf("@") + 1) = "." OrElse li(lsArray(liCount).IndexOf("@") + 1) = "_" OrElse li(lsArray(liCount).IndexOf("@") + 1) = "-" Then
                                AddValidationError("Debtor Email ID", _PreviewTable.Columns("Debtor Email ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030022"), "Record", liRecCount + 1, "Debtor Email ID"), 0, True)
                            End If
                            If Not Char.IsLetter(li(0)) Then
                                AddValidationError("Debtor Email ID", _PreviewTable.Columns("Debtor Email ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030022"), "Record", liRecCount + 1, "Debtor Email ID"), 0, True)
                            End If
                        Next
                    Else
                        ' A single address gets the same checks without splitting. As in a
                        ' list, the first failure ends them.
                        Dim li As String = dr("Debtor Email ID").ToString

                        ' The single-address case applies the same rules in one if-chain, so at
                        ' most one error is added for the field.
                        If Not objEmaiAddressPattern.IsMatch(li.Trim) OrElse li.IndexOf("@@") > 0 OrElse li.IndexOf("..") > 0 Then
                            AddValidationError("Debtor Email ID", _PreviewTable.Columns("Debtor Email ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030022"), "Record", liRecCount + 1, "Debtor Email ID"), liRecCount + 1, True)
                        ElseIf li.Split("@").Length > 2 OrElse Not Char.IsLetter(li(0)) OrElse
                            li(li.IndexOf("@") + 1) = "." OrElse li(li.IndexOf("@") + 1) = "_" OrElse li(li.IndexOf("@") + 1) = "-" Then
                            AddValidationError("Debtor Email ID", _PreviewTable.Columns("Debtor Email ID").Ordinal + 2, String.Format(MsgReader.GetString("E09030022"), "Record", liRecCount + 1, "Debtor Email ID"), liRecCount + 1, True)
                        End If
                    End If
                End If
                If dr("Customer Reference").ToString.Trim <> "" Then
                    If dr("Customer Reference").ToString.StartsWith(":") OrElse
                        dr("Customer Reference").ToString.StartsWith("-") OrElse
                        dr("Customer Reference").ToString.StartsWith("/") Then
                        Dim liError As New FileFormatError()
                        liError.ColumnName = "Customer Reference"
                        liError.ColumnOrdinalNo = _PreviewTable.Columns("Customer Reference").Ordinal + 2
                        liError.Description = String.Format("Record: {0} Field: '{1}' cannot contain colon (:) or hyphen (-) or slash (/) at 1st character position.", liRecCount + 1, "Customer Reference")
                        liError.RecordNo = liRecCount + 1
                        _ValidationErrors.Add(liError)
                    End If
                End If

                ' The value must appear exactly in the default list of "Commission Charge To". A
                ' blank never reaches this check, because GenerateOutputFormat has set "OUR" by
                ' then.
                If dr("Commission Charge To").ToString <> String.Empty Then
                    Dim liMatch As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Commission Charge To").DefaultValue) AndAlso TblBankFields("Commission Charge To").DefaultValue.Length > 0 Then
                        Dim lsArrColumn() As String = TblBankFields("Commission Charge To").DefaultValue.Split(",")
                        If Array.IndexOf(lsArrColumn, dr("Commission Charge To").ToString) > -1 Then
                            liMatch = True
                        End If
                        If liMatch = False Then
                            Dim liError As New FileFormatError()
                            liError.ColumnName = "Commission Charge To"
                            liError.ColumnOrdinalNo = _PreviewTable.Columns("Commission Charge To").Ordinal + 2
                            liError.Description = String.Format("{0}: {1} Field: '{2}' is not a valid '{2}'.", "Record", liRecCount + 1, "Commission Charge To")
                            liError.RecordNo = liRecCount + 1
                            _ValidationErrors.Add(liError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If
                ' Branch Code must be digits only on every row; the check also rejects spaces.
                If objNonNumericPattern.IsMatch(dr("Branch Code").ToString) Then
                    AddValidationError("Branch Code", _PreviewTable.Columns("Branch Code").Ordinal + 2, String.Format(MsgReader.GetString("E09030020"), "Record", liRecCount + 1, "Branch Code"), liRecCount + 1, True)
                End If

                Dim objSwiftPattern As New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
                For Each fieldName As String In TblBankFields.Keys
                    ' On the first row every mapped field is checked. On later rows only detail
                    ' fields are checked, because header columns are only meaningful on row 0.
                    If liRecCount <= 0 OrElse TblBankFields(fieldName).Header = False Then
                        Select Case fieldName.ToUpper
                            ' Free-text and code detail fields must stay within digits, letters,
                            ' whitespace and / ? ( ) , . ' + : -. Any other character, such as "&"
                            ' or an accented letter, is reported.
                            Case "DESTINATION BANK", "DESTINATION BRANCH", "DEBTOR NAME", "DEBTOR ADDRESS", "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY", "INVOICE DESCRIPTION", "INVOICE NO", "RESERVE 1", "RESERVE 2", "MESSAGE TO DEBTOR", "COMMISSION CHARGE TO", "BRANCH CODE", "IFSC/MICR", "UMRN"
                                If objSwiftPattern.IsMatch(dr(fieldName).ToString) Then
                                    Dim liError As New FileFormatError()
                                    liError.ColumnName = fieldName
                                    liError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 2
                                    liError.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", liRecCount + 1, fieldName)
                                    liError.RecordNo = liRecCount + 1
                                    _ValidationErrors.Add(liError)
                                End If
                        End Select

                        Select Case fieldName.ToUpper
                            ' The same allowed set is applied to these header fields. The message
                            ' still numbers them as record liRecCount + 1.
                            Case "FILE TYPE-H", "CUSTOMER ID", "SETTLEMENT A/C NO.", "CURRENCY-H", "CREDIT TYPE", "UTILITY CODE", "UTILITY NAME"
                                If objSwiftPattern.IsMatch(dr(fieldName).ToString) Then
                                    Dim liError As New FileFormatError()
                                    liError.ColumnName = fieldName
                                    liError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 2
                                    liError.Description = String.Format("Header: {0} Field: '{1}' contains non-single byte characters.", liRecCount + 1, fieldName)
                                    liError.RecordNo = liRecCount + 1
                                    _ValidationErrors.Add(liError)
                                End If
                        End Select

                        ' Non-printable characters are replaced in "IFSC Code URL". In every other
                        ' field they are reported, as a header error with record 0 for header
                        ' fields or as a record error otherwise.
                        Select Case fieldName.ToUpper
                            Case "IFSC CODE URL"
                                If ContainsNonPrintableChar(dr(fieldName).ToString.Trim) Then
                                    dr(fieldName) = ReplacePrintableChar(dr(fieldName).ToString)
                                End If
                            Case Else
                                If ContainsNonPrintableChar(dr(fieldName).ToString.Trim) Then
                                    Dim liError As New FileFormatError()
                                    liError.ColumnName = fieldName
                                    liError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 2

                                    If TblBankFields(fieldName).Header Then
                                        liError.Description = String.Format("Header: {0} Field: '{1}' contains non-single byte characters.", "", fieldName)
                                        liError.RecordNo = 0
                                    Else
                                        liError.Description = String.Format("Record: {0} Field: '{1}' contains non-single byte characters.", liRecCount + 1, fieldName)
                                        liError.RecordNo = liRecCount + 1
                                    End If
                                    _ValidationErrors.Add(liError)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select
                    End If
                Next

                If Not (dr("Invoice Amount").ToString.Trim = "" Or dr("Invoice Amount").ToString.Trim = "0") OrElse
                           Not (dr("TDS Amount").ToString.Trim = "" Or dr("TDS Amount").ToString.Trim = "0") OrElse
                           Not (dr("Discount Amount").ToString.Trim = "" Or dr("Discount Amount").ToString.Trim = "0") OrElse
                           Not (dr("Net Amount").ToString.Trim = "" Or dr("Net Amount").ToString.Trim = "0") Then

                    ' Without consolidation a row with invoice amounts adds two lines, its detail
                    ' and its invoice line. Example: three rows with one invoice give 1 + 2 + 1 +
                    ' 1 = 5 lines.
                    If Not IsConsolidated Then
                        _OutputFileLineCount += 2
                    End If
                    If dr("Invoice Date").ToString.Trim <> "" Then
                        If Not IsDateDataType(dr("Invoice Date").ToString, TblBankFields("Invoice Date").DateFormat) Then
                            AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 2, String.Format(MsgReader.GetString("E09030060"), "Record", liRecCount + 1, "Invoice Date", TblBankFields("Invoice Date").DateFormat), liRecCount + 1, True)
                        End If
                    End If

                    ' Net Amount is checked here as well, and it is the only amount whose value
                    ' goes into the group totals.
                    Dim liInvoiceField() As String = {"Invoice Amount", "TDS Amount", "Discount Amount", "Net Amount"}
                    For liCount As Integer = 0 To liInvoiceField.Length - 1
                        ' Each amount must parse and have at most two decimals: "10.125" fails and
                        ' "10.12" passes. Values that print without a decimal point skip the
                        ' decimals rule.
                        If dr(liInvoiceField(liCount)) <> "" Then
                            If Decimal.TryParse(dr(liInvoiceField(liCount)), liTransAmt) = False Then
                                AddValidationError(liInvoiceField(liCount), _PreviewTable.Columns(liInvoiceField(liCount)).Ordinal + 2, String.Format(MsgReader.GetString("E09030020"), "Record", liRecCount + 1, liInvoiceField(liCount)), liRecCount + 1, True)
                            ElseIf liTransAmt.ToString.IndexOf(".") > 0 Then
                                Dim liFlag As Boolean = True
                                If liTransAmt.ToString.Substring(liTransAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                                    AddValidationError(liInvoiceField(liCount), _PreviewTable.Columns(liInvoiceField(liCount)).Ordinal + 2, String.Format(MsgReader.GetString("E09050070"), "Record", liRecCount + 1, liInvoiceField(liCount)), liRecCount + 1, True)
                                    liFlag = False
                                End If
                                ' A Net Amount that passed the decimals rule is added to its
                                ' GROUP_INDEX total. The first row of a group creates its total,
                                ' and later rows add to it.
                                If liInvoiceField(liCount) = "Net Amount" Then
                                    If liFlag AndAlso lovHdr IsNot Nothing Then
                                        Dim drHdr As DataRow() = lovHdr.Select("GROUP_INDEX = '" & dr("GROUP_INDEX") & "'")
                                        If drHdr IsNot Nothing AndAlso drHdr.Length > 0 Then
                                            drHdr(0).Item("TOTAL_NET_AMOUNT") = CType(drHdr(0).Item("TOTAL_NET_AMOUNT"), Decimal) + liTransAmt
                                        Else
                                            Dim drHdrNewRow As DataRow = lovHdr.NewRow()
                                            drHdrNewRow("GROUP_INDEX") = dr("GROUP_INDEX")
                                            drHdrNewRow("TOTAL_NET_AMOUNT") = liTransAmt
                                            lovHdr.Rows.Add(drHdrNewRow)

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' A row without invoice amounts adds a single line, its detail record.
                    If Not IsConsolidated Then
                        _OutputFileLineCount += 1
                    End If

                End If

                liRecCount += 1
            Next
            ' Called after every row has been checked and before the group totals are compared.
            DisposeXMLValidationData()

            ' Each row gets its group's total in a TOTAL_NET_AMOUNT column. Its Transaction Amount
            ' must equal that total, for example 300.00 against net amounts of 100.00 and 200.00.
            If lovHdr IsNot Nothing AndAlso lovHdr.Rows.Count > 0 Then
                If Not _PreviewTable.Columns.Contains("TOTAL_NET_AMOUNT") Then
                    _PreviewTable.Columns.Add("TOTAL_NET_AMOUNT")
                End If
                liRecCount = 0
                Dim drHdr As DataRow()

                For Each dr As DataRow In _PreviewTable.Rows
                    ' The filter quotes GROUP_INDEX directly, so the comparison is on the text of
                    ' the value.
                    drHdr = lovHdr.Select("GROUP_INDEX = '" & dr("GROUP_INDEX") & "'")
                    If drHdr IsNot Nothing AndAlso drHdr.Length > 0 Then
                        dr("TOTAL_NET_AMOUNT") = drHdr(0).Item("TOTAL_NET_AMOUNT")
                    End If
                    ' The comparison runs only when both values parse. Rows without a group total,
                    ' or with a blank amount, are skipped.
                    If Decimal.TryParse(dr("Transaction Amount"), liTransAmt) And Decimal.TryParse(dr("TOTAL_NET_AMOUNT"), liNetAmount) Then
                        If liTransAmt <> liNetAmount Then
                            AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2, String.Format("Record: {0} Field: '{1}' must be equal to the Total 'Net Amount'. Please correct the Amounts or Override 'Transaction Amount' during Conversion.", liRecCount + 1, "Transaction Amount"), liRecCount + 1, False)
                        End If
                    End If
                    liRecCount += 1
                Next
                drHdr = Nothing

            End If
        Catch ex As Exception
            Throw New Exception("Error on validating Records: " & ex.Message.ToString)
        Finally
            ' The totals table is disposed on every path, including when a check throws.
            lovHdr?.Dispose()
            lovHdr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Compares each value with the DataLength of its mapped field. Columns at ordinal 14 and above
    ''' are checked, except Transaction Amount and IFSC/MICR, whose lengths Validate checks by its
    ''' own rules.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            Dim liRecCount As Integer = 0
            For Each dr As DataRow In _PreviewTable.Rows
                For Each lsColumn As String In TblBankFields.Keys
                    If (_PreviewTable.Columns(lsColumn).Ordinal >= 14) Then
                        If (lsColumn <> "Transaction Amount") AndAlso (lsColumn <> "IFSC/MICR") Then

                            If dr(lsColumn).ToString.Length > TblBankFields(lsColumn).DataLength.Value Then
                                Dim liError As New FileFormatError()
                                liError.ColumnName = lsColumn
                                liError.ColumnOrdinalNo = _PreviewTable.Columns(lsColumn).Ordinal + 2
                                liError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", liRecCount + 1, lsColumn, TblBankFields(lsColumn).DataLength.Value)
                                liError.RecordNo = liRecCount + 1
                                _ValidationErrors.Add(liError)
                                ' Fields listed in _autoTrimmableFields still get the error but
                                ' leave _ErrorAtMandatoryField unset.
                                If IsAutoTrimmable(lsColumn) = False Then
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If
                Next
                liRecCount += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reports blank required fields: header fields are read from row 0 and detail fields from
    ''' every row. The same message key is used with "Header" or with a 1-based record number.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Try
            Dim liRecCount As Integer = 0

            Dim lsHeaderMandFields As String() = {
                "Customer ID", "Settlement A/C No.", "Value Date", "Currency-H",
                "Confidential Flag",
                "Credit Type", "Utility Code", "Utility Name"
            }

            ' IsNothingOrEmptyString receives the value already converted to text, so a DBNull
            ' column counts as empty here.
            For Each lsColumn As String In lsHeaderMandFields
                If IsNothingOrEmptyString(_PreviewTable.Rows(0)(lsColumn).ToString) Then
                    AddValidationError(lsColumn, _PreviewTable.Columns(lsColumn).Ordinal + 2, String.Format(MsgReader.GetString("E09030160"), "Header", "", lsColumn), 0, True)
                End If
            Next

            For Each dr As DataRow In _PreviewTable.Rows
                Dim lsDetailMandFields As String() = {
                    "Entry Number", "IFSC/MICR", "Currency-D",
                    "Transaction Amount", "Debtor A/C No", "Debtor Name",
                    "Debtor Address", "Commission Charge To", "UMRN"
                }

                For Each lsColumn As String In lsDetailMandFields
                    If IsNothingOrEmptyString(dr(lsColumn).ToString) Then
                        AddValidationError(lsColumn, _PreviewTable.Columns(lsColumn).Ordinal + 2, String.Format(MsgReader.GetString("E09030160"), "Record", liRecCount + 1, lsColumn), liRecCount + 1, True)
                    End If
                Next

                liRecCount += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Final amount checks on rows whose amount parses. With consolidation, non-positive amounts
    ''' add an error. Without it, they only set _ErrorAtMandatoryField. An over-long integer part
    ''' sets the flag in both cases.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim liTransAmt As Decimal = 0
        Dim liRowCount As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), liTransAmt) Then
                If IsConsolidated Then
                    If liTransAmt <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 2, String.Format(MsgReader.GetString("E09050082"), "Record", liRowCount + 1, _amountFieldName), liRowCount + 1, True)
                    End If
                Else
                    If liTransAmt <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                ' The field's DataLength bounds the position of the decimal point: with a length
                ' of 15, "1234567890123456.00" has its "." at index 16 and sets the flag.
                Dim lnMaxLengthWithoutDecSep As Integer = TblBankFields(_amountFieldName).DataLength
                If dr(_amountFieldName).ToString.IndexOf(".") > lnMaxLengthWithoutDecSep Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            liRowCount += 1
        Next
    End Sub

    ''' <summary>
    ''' Encrypts a finished file for the recipient key used for confidential files. WriteFile and
    ''' GenerateFile call it when Confidential Flag is "1" and then delete the input file.
    ''' </summary>
    Private Sub EncryptConfOutput(GiroGPG As String, argInputFile As String, argOutputFile As String)

        ' The key directory is the folder of the given gpg path: "X\gpg.exe" gives "X".
        Dim strHomeDir = System.IO.Path.GetDirectoryName(GiroGPG)

        ' gpg options: --output names the target, -e encrypts, -r names the recipient key,
        ' --always-trust keeps the key's trust level from stopping encryption, and --armor writes
        ' ASCII text. Both paths are wrapped in double quotes so spaces in them survive.
        Dim strArguments As String = " --output """ & ((argOutputFile)) & """ -er OmakaseIndiaConfidentialNew --always-trust --armor """ & argInputFile & """"

        ' The key directory is prepended, so gpg reads keys from the folder of the given path
        ' rather than from its default home.
        strArguments = "--homedir """ & strHomeDir & """" & strArguments

        ' The process started is GnuPG147. The GiroGPG parameter only supplies the key directory.
        ' WaitForExit blocks until gpg ends, so the exit code is final when read below.
        Dim oProcess = System.Diagnostics.Process.Start(GnuPG147, strArguments)
        oProcess.WaitForExit()

        ' A non-zero exit code means gpg did not produce the output. The process is disposed
        ' before the exception is thrown.
        If (oProcess.ExitCode <> 0) Then
            oProcess.Dispose()
            Throw New System.Exception("Failed to encrypt normal file!")
        End If
        oProcess.Close()
        oProcess.Dispose()
    End Sub

    ''' <summary>
    ''' Same steps as EncryptConfOutput but with the recipient key used for files whose Confidential
    ''' Flag is "0".
    ''' </summary>
    Private Sub EncryptNormalOutput(GiroGPG As String, argInputFile As String, argOutputFile As String)

        Dim strHomeDir = System.IO.Path.GetDirectoryName(GiroGPG)

        Dim strArguments As String = " --output """ & ((argOutputFile)) & """ -er OmakaseIndiaNew --always-trust --armor """ & argInputFile & """"
        strArguments = "--homedir """ & strHomeDir & """" & strArguments

        Dim oProcess = System.Diagnostics.Process.Start(GnuPG147, strArguments)
        oProcess.WaitForExit()

        If (oProcess.ExitCode <> 0) Then
            oProcess.Dispose()
            Throw New System.Exception("Failed to encrypt normal file!")
        End If
        oProcess.Close()
        oProcess.Dispose()
    End Sub

    ''' <summary>
    ''' Merges rows that share the same values in the group-by columns into entries. Rows with
    ''' invoices become one output row per invoice under a shared entry number, and rows without
    ''' invoices become one summed row. The merged table replaces _PreviewTable, and formatting and
    ''' validation are rerun. Nothing happens when no group-by field is given or the grouping equals
    ''' the previous one.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))

        If GroupByFields.Count <> 0 Then
            ' The quoted list of the previous grouping, kept to compare with the one built below.
            Dim lsAllGroupByText As String = _groupbyFieldList
            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            Dim lsGroupByField() As String
            Dim lsAppendTest(,) As String

            ' Check if any Consolidated Field is populated
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
                ' Grouping by "Consolidate Field" alone, or together with "Group Sequence No"
                ' below, is abandoned when that column is blank on every row. IsConsolidated is
                ' then reset to False and the data stay unmerged.
                Dim lbIsAnyConsolidatedField As Boolean = False
                For Each dr As DataRow In _PreviewTable.Rows
                    If dr("Consolidate Field").ToString.Trim <> String.Empty Then
                        lbIsAnyConsolidatedField = True
                        Exit For
                    End If
                Next
                If lbIsAnyConsolidatedField = False Then
                    IsConsolidated = False
                    Return
                End If
            End If

            If GroupByFields.Count = 2 And GroupByFields.Contains("Consolidate Field") And GroupByFields.Contains("Group Sequence No") Then
                Dim lbIsAnyConsolidatedField As Boolean = False
                For Each dr As DataRow In _PreviewTable.Rows
                    If dr("Consolidate Field").ToString.Trim <> String.Empty Then
                        lbIsAnyConsolidatedField = True
                        Exit For
                    End If
                Next
                If lbIsAnyConsolidatedField = False Then
                    IsConsolidated = False
                    Return
                End If
            End If


            ' The arrays are sized from the lists. When there are no reference fields, one empty
            ' slot still exists, so the loops over it below have a row to read.
            ReDim lsGroupByField(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))
            ReDim lsAppendTest(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1)

            lsAppendTest(0, 0) = ""
            lsAppendTest(0, 1) = ""

            ' Assigning GroupBy fields into an array
            _groupbyFieldList = ""
            ' Builds the quoted list, for example "'Debtor Name', 'UMRN'", which is stored in
            ' _groupbyFieldList and compared with the previous one.
            For liCount As Integer = 0 To GroupByFields.Count - 1
                lsGroupByField(liCount) = GroupByFields(liCount)
                If _groupbyFieldList <> "" Then
                    _groupbyFieldList &= ", "
                End If
                _groupbyFieldList &= "'" & GroupByFields(liCount) & "'"
            Next

            ' Consolidation only runs when the grouping changed, so a repeated call with the same
            ' fields leaves the already merged table alone.
            If lsAllGroupByText <> _groupbyFieldList Then
                ' Assigning Reference fields into an array
                For liCount As Integer = 0 To ReferenceFields.Count - 1
                    ' Each reference field is paired with the text at the same position in
                    ' AppendText. A missing text becomes "".
                    If liCount < AppendText.Count Then
                        lsAppendTest(liCount, 0) = AppendText(liCount)
                    Else
                        lsAppendTest(liCount, 0) = ""
                    End If
                    lsAppendTest(liCount, 1) = ReferenceFields(liCount)
                Next

                Dim lsReturnString As String = String.Empty
                Dim larraySQLStrings As New List(Of String)()
                Dim lsTmpAppendText(16) As String
                Dim liRecCounter As Integer = 0
                ' The clone copies the columns but no rows. The merged rows are added to it and
                ' later replace _PreviewTable.
                _consolidatedData = _PreviewTable.Clone()

                ' The column is tested on the clone, taken before it is added, so it is added to
                ' _PreviewTable on the first consolidation only.
                If Not _consolidatedData.Columns.Contains("WITH_INVOICE") Then
                    _PreviewTable.Columns.Add("WITH_INVOICE")
                End If
                For Each dr As DataRow In _PreviewTable.Rows
                    liRecCounter += 1
                    ' Every amount must parse before grouping starts. The first bad row stops
                    ' consolidation with its 1-based number.
                    If dr("Transaction Amount") Is Nothing Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", liRecCounter, "Transaction Amount"))
                    End If
                    Dim lsTransAmountTmp As String = dr("Transaction Amount").ToString()
                    Dim liTramsAmount As Decimal = Nothing
                    If Decimal.TryParse(lsTransAmountTmp, liTramsAmount) = False Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", liRecCounter, "Transaction Amount"))
                    End If
                    ' A row goes to the invoice branch when Invoice Amount or Net Amount is
                    ' non-blank, whatever the value.
                    If dr("Invoice Amount").ToString.Trim <> "" Or dr("Net Amount").ToString.Trim <> "" Then
                        dr("WITH_INVOICE") = "YES"
                    Else
                        dr("WITH_INVOICE") = "NO"
                    End If
                Next
                Try
                    ' Formulating GroupBy SQL
                    For liCount As Integer = 0 To lsGroupByField.GetUpperBound(0)
                        ' Group-by names are rewritten in the case used by TblBankFields, so the
                        ' filter below names real columns even when the names were given in
                        ' another case.
                        If lsGroupByField(liCount).Trim.Length <> 0 Then
                            For Each lsColumnName As String In TblBankFields.Keys
                                If lsColumnName.ToUpper = lsGroupByField(liCount).ToUpper Then
                                    lsGroupByField(liCount) = lsColumnName
                                End If
                            Next
                        End If
                    Next

                    ' Builds one filter per row from its group-by values, escaped. Duplicates are
                    ' dropped, so the list holds one filter per distinct group in first-seen
                    ' order: rows "A", "B", "A" give two filters.
                    For Each dr As DataRow In _PreviewTable.Rows
                        lsReturnString = "1=1"
                        For Each lsGroupByItem As String In lsGroupByField
                            If Not IsNothingOrEmptyString(lsGroupByItem) Then
                                lsReturnString = String.Format("{0} AND {1} = '{2}'", lsReturnString, EscapeSpecialCharsForColumnName(lsGroupByItem), EscapeSingleQuote(dr(lsGroupByItem).ToString()))
                            End If
                        Next
                        ' The "1=1" seed only lets every condition start with " AND ". Removing it
                        ' leaves "[Col] = 'val' AND ..." or an empty string, and an empty filter
                        ' is never added.
                        lsReturnString = lsReturnString.Replace("1=1 AND ", "")
                        lsReturnString = lsReturnString.Replace("1=1", "")
                        If lsReturnString <> "" Then
                            If larraySQLStrings.IndexOf(lsReturnString) = -1 Then
                                larraySQLStrings.Add(lsReturnString)
                            End If
                        End If
                    Next

                    For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                        ' Reference field names are normalized to the TblBankFields case in the
                        ' same way as the group-by names.
                        If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                            For Each lsColumnName As String In TblBankFields.Keys
                                If lsColumnName.ToUpper = lsAppendTest(liCount, 1).ToUpper Then
                                    lsAppendTest(liCount, 1) = lsColumnName
                                End If
                            Next
                        End If
                    Next
                    Dim liEntryNumber As Integer = 0
                    ' The line count restarts at 1 for the header. Each entry then adds one line
                    ' and each invoice row adds another.
                    _OutputFileLineCount = 1
                    Dim decNetAmountTotal As Decimal = 0
                    For Each lsSQLString As String In larraySQLStrings
                        ' Within each group, rows with invoices and rows without them become
                        ' separate entries. Each kind that is present takes the next entry number.
                        Dim drWInvoice As DataRow() = _PreviewTable.Select(lsSQLString + " AND WITH_INVOICE = 'YES'")
                        If drWInvoice.Length > 0 Then
                            liEntryNumber += 1
                            _OutputFileLineCount = _OutputFileLineCount + 1
                            For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                                If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                                    ' The text for each reference field starts with its append
                                    ' text, and every merged row's value follows it.
                                    lsTmpAppendText(liCount) = lsAppendTest(liCount, 0).ToString
                                End If
                            Next
                            Dim lnTotalTransAmt As Decimal = Decimal.Zero
                            For Each drLoopWInvoice As DataRow In drWInvoice
                                ' With the negative payment option, each amount is negated in the
                                ' source row before it is summed or copied.
                                If _isNegativePaymentOption Then
                                    drLoopWInvoice.Item(_amountFieldName) = Convert.ToDecimal(drLoopWInvoice(_amountFieldName).ToString) * Decimal.MinusOne
                                End If
                                ' With summing on, the entry amount is the total of all rows in
                                ' the group. Without it, the first row's amount is used.
                                If IsCheckedSumAmount Then
                                    lnTotalTransAmt += Convert.ToDecimal(Val(drLoopWInvoice(_amountFieldName).ToString()))
                                Else
                                    lnTotalTransAmt = Convert.ToDecimal(drWInvoice(0)(_amountFieldName).ToString())
                                End If
                                For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                                    If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                                        ' Values are joined with a trailing comma, which is cut
                                        ' off when written: append text "INV:" with references
                                        ' "R1" and "R2" gives "INV:R1,R2".
                                        lsTmpAppendText(liCount) = lsTmpAppendText(liCount) & drLoopWInvoice(lsAppendTest(liCount, 1).ToString) & ","
                                    End If
                                Next
                            Next
                            Dim liSeqNo As Integer = 0
                            ' One output row per invoice row. Detail columns come from the group's
                            ' first row and invoice columns from each row, so the entry keeps
                            ' every invoice.
                            For liInvCount As Integer = 0 To (drWInvoice.Length - 1)
                                _OutputFileLineCount += 1
                                Dim newDataRow As DataRow = _consolidatedData.NewRow()
                                If IsCheckedSumAmount Then
                                    ' With summing on, every invoice line of the entry carries the
                                    ' group total, written with two decimals. Without it, each
                                    ' line keeps its own amount.
                                    newDataRow(_amountFieldName) = lnTotalTransAmt.ToString("#.00")
                                Else
                                    newDataRow(_amountFieldName) = drWInvoice(liInvCount)(_amountFieldName)
                                End If
                                For Each lsColumn As String In TblBankFields.Keys
                                    If lsColumn <> _amountFieldName Then
                                        If TblBankFields(lsColumn).Detail.ToUpper <> "INVOICE" Then
                                            newDataRow(lsColumn) = drWInvoice(0)(lsColumn)
                                        Else
                                            newDataRow(lsColumn) = drWInvoice(liInvCount)(lsColumn)
                                        End If
                                    End If
                                Next
                                liSeqNo += 1
                                ' Invoice lines restart at I0001 for each entry, and all lines of
                                ' the entry share one five-digit entry number.
                                newDataRow("Invoice Sequence No") = "I" & liSeqNo.ToString.PadLeft(4, "0")
                                newDataRow("Entry Number") = liEntryNumber.ToString("0000#")
                                For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                                    If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                                        newDataRow(lsAppendTest(liCount, 1)) = lsTmpAppendText(liCount).Substring(0, lsTmpAppendText(liCount).Length - 1)
                                    End If
                                Next
                                _consolidatedData.Rows.Add(newDataRow)
                            Next
                            decNetAmountTotal += lnTotalTransAmt
                        End If
                        ' Rows without invoices collapse into a single output row carrying the
                        ' group's amount, either the sum or the first row's amount.
                        Dim drWoInvoice As DataRow() = _PreviewTable.Select(lsSQLString + " AND WITH_INVOICE = 'NO'")
                        If drWoInvoice.Length > 0 Then
                            liEntryNumber += 1
                            _OutputFileLineCount = _OutputFileLineCount + 1

                            For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                                If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                                    lsTmpAppendText(liCount) = lsAppendTest(liCount, 0).ToString
                                End If
                            Next

                            Dim lnTotalTransAmt As Decimal = Decimal.Zero
                            For Each drLoopWoInvoice As DataRow In drWoInvoice
                                If _isNegativePaymentOption Then
                                    drLoopWoInvoice.Item(_amountFieldName) = Convert.ToDecimal(drLoopWoInvoice(_amountFieldName).ToString) * Decimal.MinusOne
                                End If
                                If IsCheckedSumAmount Then
                                    lnTotalTransAmt += Convert.ToDecimal(Val(drLoopWoInvoice(_amountFieldName).ToString()))
                                Else
                                    lnTotalTransAmt = Convert.ToDecimal(drWoInvoice(0)(_amountFieldName).ToString())
                                End If
                                For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                                    If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                                        lsTmpAppendText(liCount) = lsTmpAppendText(liCount) & drLoopWoInvoice(lsAppendTest(liCount, 1).ToString) & ","
                                    End If
                                Next
                            Next

                            Dim newDataRow As DataRow = _consolidatedData.NewRow()
                            ' The format "#.00" writes two decimals but no leading zero, so 0.5 is
                            ' written as ".50".
                            newDataRow(_amountFieldName) = lnTotalTransAmt.ToString("#.00")
                            For Each lsColumn As String In TblBankFields.Keys
                                If lsColumn <> _amountFieldName Then
                                    newDataRow(lsColumn) = drWoInvoice(0)(lsColumn)
                                End If
                            Next
                            newDataRow("Entry Number") = liEntryNumber.ToString("0000#")
                            For liCount As Integer = 0 To lsAppendTest.GetUpperBound(0)
                                If lsAppendTest(liCount, 1).Trim.Length <> 0 Then
                                    newDataRow(lsAppendTest(liCount, 1)) = lsTmpAppendText(liCount).Substring(0, lsTmpAppendText(liCount).Length - 1)
                                End If
                            Next
                            _consolidatedData.Rows.Add(newDataRow)
                            decNetAmountTotal += lnTotalTransAmt
                        End If
                    Next

                    _totalRecordCount = _PreviewTable.Rows.Count
                    If _consolidatedData.Rows.Count > 0 Then
                        ' Header row 0 receives the number of entries as five digits and the total
                        ' over all entries.
                        _consolidatedData.Rows(0)("No. of Record") = liEntryNumber.ToString.PadLeft(5, "0"c)
                        _consolidatedData.Rows(0)("Total Amount") = decNetAmountTotal.ToString()
                        _consolidatedRecordCount = Convert.ToInt32(_consolidatedData.Rows(0)("No. of Record").ToString())
                        _PreviewTable.Rows.Clear()
                        ' The original rows are cleared and _PreviewTable becomes a copy of the
                        ' merged table, because _consolidatedData is disposed in the Finally
                        ' block.
                        _PreviewTable = _consolidatedData.Copy()
                    Else
                        _consolidatedRecordCount = 0
                    End If
                    IsConsolidated = True

                    ' Errors from before consolidation are dropped, so only the rerun checks below
                    ' report on the merged rows.
                    ValidationErrors.Clear()

                    ' The steps are rerun in this order: cleaning, header, trailer, lengths,
                    ' mandatory fields, content checks and amount checks. The header line is
                    ' rebuilt from the merged row 0.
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
                    Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)
                Finally
                    ' The merged table is disposed whether consolidation succeeded or threw.
                    ' _PreviewTable holds its own copy by then.
                    If _consolidatedData IsNot Nothing Then
                        _consolidatedData.Dispose()
                    End If
                    _consolidatedData = Nothing
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the length of each header field and builds the header line from row 0 in
    ''' _headerfields order, with the password masked. GenerateFile later splits this line on "|"
    ''' and rewrites count and total positions for each part.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        _Header = String.Empty

        Dim lsTmpStr As String = ""

        Try
            For Each bankField As MapBankField In TblBankFields.Values
                ' Total Amount is left out of the length check. Header length errors use ordinal
                ' plus 1 and record 0.
                If bankField.Header AndAlso bankField.BankField <> "Total Amount" Then
                    If _PreviewTable.Rows(0).Item(bankField.BankField).ToString.Length > TblBankFields(bankField.BankField).DataLength.Value Then
                        Dim liError As New FileFormatError()
                        liError.ColumnName = bankField.BankField
                        liError.ColumnOrdinalNo = _PreviewTable.Columns(bankField.BankField).Ordinal + 1
                        liError.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", bankField.BankField, TblBankFields(bankField.BankField).DataLength.Value)
                        liError.RecordNo = 0
                        _ValidationErrors.Add(liError)
                        _ErrorAtMandatoryField = True
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " & ex.Message.ToString)
        End Try
        ' The total is reformatted with the header currency before the line is built, so the
        ' header shows the same decimals as the records.
        _PreviewTable.Rows(0)("Total Amount") = FormatAmount(_PreviewTable.Rows(0)("Total Amount").ToString, _PreviewTable.Rows(0)("Currency-H").ToString)

        For Each dr As DataRow In _PreviewTable.Rows
            For Each lsColumnName As String In _headerfields
                ' A non-blank password is written as one "*" per character: "abcd" becomes "****".
                If lsColumnName.Equals("Confidential Password", StringComparison.InvariantCultureIgnoreCase) And dr(lsColumnName).ToString.Trim <> "" Then
                    For Each lcChar As Char In dr(lsColumnName).ToString()
                        lsTmpStr += "*"
                    Next
                    _Header &= lsTmpStr
                    ' A "|" is appended after a field only once the line is non-empty, so a blank
                    ' first field would leave no separator ahead of the second.
                    _Header &= IIf(_Header = String.Empty, "", "|")
                Else
                    _Header &= dr(lsColumnName).ToString()
                    _Header &= IIf(_Header = String.Empty, "", "|")
                End If
            Next

            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            End If
            ' Only the first row is used; the header line is built once.
            Exit For
        Next

        ' The line break ends the header line. Both writers in GenerateFile keep or restore it
        ' before the records follow.
        _Header &= vbNewLine
    End Sub

    ''' <summary>
    ''' Writes one part: the header line, then the records. It picks the file name, appends that
    ''' name to the caller's list and, when encryption is on, encrypts a temporary file into the
    ''' final name. liFileCount is passed ByVal, so the caller advances its own count.
    ''' </summary>
    Public Sub WriteFile(ByVal liFileCount As Integer, ByVal liRowIndex As Integer, ByVal sWriteText As String, ByVal _outputFile As String, ByRef lsIndiaNACHFTOutputFile As String, ByVal objMasterTemplate As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed, ByVal _Header As String)
        Dim lsTempFile As String = ""

        ' The line break GenerateHeader added is removed from the header. The header is then
        ' rejoined here with exactly one line break before the records.
        If Not String.IsNullOrEmpty(_Header.IndexOf(Environment.NewLine).ToString) Then
            _Header = _Header.Replace(vbCrLf, "")
        End If

        ' TrimEnd removes every trailing "|". This also removes the extra pipes each rebuild of
        ' the header in GenerateFile can add.
        If _Header.EndsWith("|") Then
            _Header = _Header.TrimEnd("|"c)
        End If

        ' A header ending in "*" has the masked password as its last field and gets no trailing
        ' "|". Otherwise the blank password field is restored as a trailing "|", so both forms
        ' keep 12 fields.
        If (_Header.EndsWith("*")) Then
            sWriteText = _Header + Environment.NewLine + sWriteText
        Else
            sWriteText = _Header + "|" + Environment.NewLine + sWriteText
        End If


        ' A single file keeps OutputFileName. That happens when this is the first write and every
        ' row has been processed.
        If (liFileCount = 0 And _PreviewTable.Rows.Count = liRowIndex) Then
            If objMasterTemplate.EncryptCustomerOutputFile = True Then
                lsTempFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
            Else
                lsTempFile = OutputFileName
            End If
        Else
            ' Every split part gets a numbered name: output "pay.txt" gives "pay_1.txt", then
            ' "pay_2.txt", and so on.
            liFileCount += 1
            OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & liFileCount & ".txt"
            If objMasterTemplate.EncryptCustomerOutputFile = True Then
                lsTempFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
            Else
                lsTempFile = OutputFileName
            End If
        End If

        Dim fi As FileInfo
        ' The name is listed only when SaveTextToFile reports success. The listed name is the
        ' final one, even when the text first went to a temporary file.
        If SaveTextToFile(sWriteText, lsTempFile) Then
            lsIndiaNACHFTOutputFile += IIf(lsIndiaNACHFTOutputFile = "", "", ",") & OutputFileName

            If objMasterTemplate.EncryptCustomerOutputFile = True Then
                Try
                    ' Flag "0" encrypts with the normal key and flag "1" with the confidential
                    ' key. Any other value leaves no encrypted file, and the temporary file is
                    ' still deleted.
                    If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then

                        EncryptNormalOutput(GnuPG147, lsTempFile, OutputFileName)

                    ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString = "1" Then
                        EncryptConfOutput(GnuPG147, lsTempFile, OutputFileName)
                    End If
                Finally
                    ' The plain temporary file is deleted even when encryption throws, so
                    ' unencrypted text is not left beside the output.
                    fi = New FileInfo(lsTempFile)
                    If fi.Exists Then
                        fi.Delete()
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the output files from _PreviewTable. Rows are taken per GROUP_INDEX group when that
    ''' column exists, and as one set otherwise. Detail records and invoice lines are built from the
    ''' field lists, and a part is written with a rebuilt header whenever the split limit or the
    ''' last row is reached. The method returns True, and it sets NumFiles and IndiaNACHOutputFile.
    ''' </summary>
    Public Overrides Function GenerateFile(_userName As String, _sourceFile As String, _outputFile As String, _objMaster As Object) As Boolean
        Dim lbRes As Boolean
        Dim lsEnclosureChar As String
        Dim liTrackDRCount As Integer = 0
        Dim objMasterTemplate As MasterTemplateNonFixed

        Dim lsTempFile As String = ""

        Dim lovHdr As DataTable = Nothing
        Dim lldTotalTransAmt As Decimal
        Dim lldSumTransAmt As Decimal
        Dim liRowCount As Integer
        Dim liInvoiceRows As Integer
        Dim lsGroup_Index As String
        Dim drdtl() As DataRow
        Dim drHdrDtl() As DataRow
        Dim lsDtlRecord As String = ""
        Dim lsInvRecord As String = ""
        Dim lsInvLine As String
        Dim lsHdrIndex As String
        Dim liPersistHdrTransAmt As Integer = 0
        Dim lsPersistHdrIndex As String = ""

        Dim lsIndiaNACHFTOutputFile As String = ""
        Dim lsEncPON As String = ""
        Dim liTotRecCnt As Integer
        Dim liEntryNo As Integer
        ' Starts at twice the limit plus one, for example 10001 for a limit of 5000. That block
        ' size is used by the consolidated path, and the non-consolidated path resets it to the
        ' limit.
        Dim liBlkRecCnt As Integer = _FileSplittingLimit * 2 + 1 ' Care for split in consolidated mode
        Dim liWriteCnt As Integer = 0
        Dim lbEncLnItems As Boolean = False

        ' Only the exact MasterTemplateNonFixed type is accepted; a derived type is rejected as
        ' well.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            objMasterTemplate = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' The enclosure character wraps each non-blank field value. Blank or missing means values
        ' are written bare.
        If IsNothingOrEmptyString(objMasterTemplate.EnclosureCharacter) Then
            lsEnclosureChar = ""
        Else
            lsEnclosureChar = objMasterTemplate.EnclosureCharacter.Trim()
        End If

        Try
            lldSumTransAmt = 0
            liTotRecCnt = 0
            liInvoiceRows = 1
            lsInvRecord = ""

            ' Check for Consolidation and Generate the Line Items
            Dim lbIsConsolidate As Boolean = False
            If _PreviewTable.Columns.Contains("GROUP_INDEX") Then
                ' Distinct GROUP_INDEX values in first-seen order. Each value is one group whose
                ' rows are written together.
                lovHdr = _PreviewTable.DefaultView.ToTable("GROUPING", True, "GROUP_INDEX")
                lbIsConsolidate = True
            End If

            '' To care of file generation with Muti Currency Code
            If lovHdr Is Nothing Then
                ' Without groups, a single blank index is added, so the loop below runs once and
                ' takes every row.
                lovHdr = New DataTable()
                lovHdr.Columns.Add("GROUP_INDEX")
                Dim _lodr As DataRow = lovHdr.NewRow()
                _lodr("GROUP_INDEX") = ""
                lovHdr.Rows.Add(_lodr)
            End If

            For liCntHdr As Integer = 0 To lovHdr.Rows.Count - 1
                lsGroup_Index = CStr(lovHdr.Rows(liCntHdr)("GROUP_INDEX")).Trim()

                ' A blank group index takes every row of the table; a group takes its own rows.
                If lsGroup_Index = "" Then
                    drdtl = _PreviewTable.Select("", "")
                Else
                    drdtl = _PreviewTable.Select("GROUP_INDEX = '" & lsGroup_Index & "'")
                End If

                lsDtlRecord = ""
                lldTotalTransAmt = 0
                liPersistHdrTransAmt = 0

                ' Get Hdr Trans Cnt
                If lbIsConsolidate AndAlso (lovHdr.Rows.Count - 1) > liCntHdr Then
                    ' Looks ahead to the next group, assumed to have the current index plus 1 as
                    ' ten digits, for example "0000000007" leading to "0000000008". Its detail
                    ' line plus its invoice rows are counted for the split decision.
                    lsHdrIndex = (Val(lsGroup_Index) + 1).ToString.PadLeft(10, "0"c)
                    liPersistHdrTransAmt = liPersistHdrTransAmt + 1
                    drHdrDtl = _PreviewTable.Select("GROUP_INDEX = '" & lsHdrIndex & "'")
                    ' IsNullDec turns blank or unparsable amounts into 0. The next group adds its
                    ' row count only when its first row has an invoice or net amount.
                    If Convert.ToDouble(IsNullDec(drHdrDtl(0)("Invoice Amount").ToString.Trim())) <> "0" OrElse Convert.ToDouble(IsNullDec(drHdrDtl(0)("Net Amount").ToString.Trim())) <> "0" Then
                        liPersistHdrTransAmt += drHdrDtl.Length
                    End If
                    drHdrDtl = Nothing
                End If

                For liCnt As Integer = 0 To drdtl.Length - 1
                    ' Without grouping, every row makes a detail record. With grouping, only the
                    ' first row of a group does, because merged rows share detail values and
                    ' differ only in their invoice lines.
                    If (lbIsConsolidate And liCnt = 0) Or (lsGroup_Index = "") Then
                        ' The detail text is reset per row when not grouped. Grouped details were
                        ' reset once per group above.
                        If lsGroup_Index = "" Then lsDtlRecord = ""
                        liTotRecCnt = liTotRecCnt + 1
                        For Each lsColumnName As String In _detailFields
                            If drdtl(liCnt)(lsColumnName).ToString = "" Then
                                lsDtlRecord &= IIf(lsDtlRecord = "", "", "|") & drdtl(liCnt)(lsColumnName).ToString
                            Else
                                ' Both branches write the same text. The second also sets
                                ' lbEncLnItems, which switches appending below to renumbering.
                                If liEntryNo < 1 Then
                                    lsDtlRecord &= IIf(lsDtlRecord = "", "", "|") & lsEnclosureChar & drdtl(liCnt)(lsColumnName).ToString & lsEnclosureChar
                                Else
                                    lsDtlRecord &= IIf(lsDtlRecord = "", "", "|") & lsEnclosureChar & drdtl(liCnt)(lsColumnName).ToString & lsEnclosureChar
                                    lbEncLnItems = True
                                End If
                            End If
                        Next
                        ' Takes the first "|" and the five characters after it, which without an
                        ' enclosure character are the entry number, for example "|00003". It
                        ' relies on Entry Number being second in _detailFields.
                        lsEncPON = lsDtlRecord.Substring(lsDtlRecord.IndexOf("|"), 6).ToString
                        ' A record whose entry number equals the previous one is not appended
                        ' again; only the stored number is refreshed.
                        If lsPersistHdrIndex <> lsEncPON Then
                            If lbIsConsolidate = False Then
                                ' Check Max_Line_Item_Rec  and refresh
                                liBlkRecCnt = _FileSplittingLimit
                                ' The split test runs before the new record is added. With a limit
                                ' of 2 and 5 rows, rows 1 and 2 are written as the first part when
                                ' row 3 arrives.
                                If liPersistHdrTransAmt = liBlkRecCnt Then
                                    Dim lsHdrArray() As String
                                    Dim strHdr As String = ""
                                    lsHdrArray = _Header.Split("|")   'string header by line
                                    ' Header position 4 is the record count and 6 the total for
                                    ' this part only. Position 10 is reset to the flag from row 0.
                                    lsHdrArray(4) = liPersistHdrTransAmt.ToString("0000#") 'total line
                                    lsHdrArray(6) = FormatAmount(lldSumTransAmt.ToString, _PreviewTable.Rows(0)("Currency-H").ToString) ' Total amount
                                    lsHdrArray(10) = _PreviewTable.Rows(0)("Confidential Flag").ToString
                                    _Header = ""

                                    If Not lsHdrArray Is Nothing Then
                                        For Each lsHdr As String In lsHdrArray
                                            strHdr = lsHdr
                                            _Header += strHdr & "|"
                                        Next
                                    End If

                                    ' The part is written and the counters restart. Renumbering is
                                    ' switched on, so the next part's records are numbered from
                                    ' 00001 again.
                                    WriteFile(liWriteCnt, liRowCount, lsInvRecord, _outputFile, lsIndiaNACHFTOutputFile, objMasterTemplate, _Header)

                                    liWriteCnt = liWriteCnt + 1
                                    lldSumTransAmt = 0
                                    liTotRecCnt = 0
                                    lsInvRecord = ""
                                    liPersistHdrTransAmt = 0
                                    lbEncLnItems = True
                                    liEntryNo = 0
                                End If
                            End If
                            ' In the first part records are copied as they are. After a split, the
                            ' entry number is replaced by the part's own running count.
                            If lbEncLnItems = False Then
                                lsInvRecord = lsInvRecord & lsDtlRecord
                                lsInvRecord = lsInvRecord & vbNewLine
                                lsPersistHdrIndex = lsDtlRecord.Substring(lsDtlRecord.IndexOf("|"), 6).ToString
                                liPersistHdrTransAmt = liPersistHdrTransAmt + 1
                                ' The amount is read from the formatted column and summed into
                                ' this part's header total.
                                lldTotalTransAmt = CDec(drdtl(liCnt)("Transaction Amount"))
                                lldSumTransAmt = lldSumTransAmt + lldTotalTransAmt
                            Else
                                ' In later parts the record's "|" plus entry number is
                                ' replaced by the new count in five digits, "|00001" first.
                                liEntryNo = liEntryNo + 1
                                lsPersistHdrIndex = lsDtlRecord.Substring(lsDtlRecord.IndexOf("|"), 6).ToString
                                lsInvRecord = lsInvRecord & lsDtlRecord.Remove(lsDtlRecord.IndexOf("|"), 6).Insert(lsDtlRecord.IndexOf("|"), "|" & liEntryNo.ToString("0000#"))
                                lsInvRecord = lsInvRecord & vbNewLine
                                liPersistHdrTransAmt = liPersistHdrTransAmt + 1
                                lldTotalTransAmt = CDec(drdtl(liCnt)("Transaction Amount"))
                                lldSumTransAmt = lldSumTransAmt + lldTotalTransAmt
                            End If
                        Else
                            lsPersistHdrIndex = lsDtlRecord.Substring(lsDtlRecord.IndexOf("|"), 6).ToString
                        End If
                        liInvoiceRows = liInvoiceRows + 1
                    Else
                        ' Later rows of a group add no detail record and no amount, only their
                        ' invoice lines.
                        lldTotalTransAmt = 0
                    End If
                    ' Generate Line Items
                    If (Convert.ToDouble(IsNullDec(drdtl(liCnt)("Invoice Amount").ToString.Trim())) = "0") AndAlso (Convert.ToDouble(IsNullDec(drdtl(liCnt)("Net Amount").ToString.Trim())) = "0") Then
                        ' Rows whose invoice and net amounts are both zero or blank get no invoice
                        ' line. TDS and discount amounts alone do not create one.
                        lsInvLine = ""
                    Else
                        ' Generate Line Items
                        lsInvLine = ""
                        ' The invoice line follows its detail record in _invoiceFields order, with
                        ' the same enclosure rule as the detail fields.
                        For Each lsColumnName As String In _invoiceFields
                            If drdtl(liCnt)(lsColumnName).ToString = "" Then
                                lsInvLine &= IIf(lsInvLine = "", "", "|") & drdtl(liCnt)(lsColumnName).ToString
                            Else
                                lsInvLine &= IIf(lsInvLine = "", "", "|") & lsEnclosureChar & drdtl(liCnt)(lsColumnName).ToString & lsEnclosureChar
                            End If
                        Next
                        lsInvRecord = lsInvRecord & lsInvLine
                        lsInvRecord = lsInvRecord & vbNewLine
                        liInvoiceRows = liInvoiceRows + 1
                    End If
                    ' liRowCount counts rows across all groups. When it reaches the table's row
                    ' count, the last part is written.
                    liRowCount = liRowCount + 1

                    If _PreviewTable.Rows.Count = liRowCount Then
                        Dim lsHdrArray() As String
                        Dim strHdr As String = ""
                        lsHdrArray = _Header.Split("|")
                        ' The final part's header gets the count and total accumulated since the
                        ' last split.
                        lsHdrArray(4) = liPersistHdrTransAmt.ToString("0000#") 'total line
                        lsHdrArray(6) = FormatAmount(lldSumTransAmt.ToString, _PreviewTable.Rows(0)("Currency-H").ToString) ' Total amount
                        lsHdrArray(10) = _PreviewTable.Rows(0)("Confidential Flag").ToString
                        _Header = ""

                        If Not lsHdrArray Is Nothing Then
                            For Each lsHdr As String In lsHdrArray
                                strHdr = lsHdr
                                _Header += strHdr & "|"
                            Next
                        End If
                        ' With a single part, liWriteCnt is still 0 here, so WriteFile keeps
                        ' OutputFileName.
                        WriteFile(liWriteCnt, liRowCount, lsInvRecord, _outputFile, lsIndiaNACHFTOutputFile, objMasterTemplate, _Header)
                        liWriteCnt = liWriteCnt + 1
                    End If
                Next  ' For Bkt Conslod lines

                ' With grouping, a part is written after a group when the block size is reached,
                ' when adding the next group's lines would exceed it, or when all rows have been
                ' processed.
                If lbIsConsolidate And lsGroup_Index <> "" Then
                    ' Write File By HDR Group
                    If liInvoiceRows = liBlkRecCnt OrElse (liInvoiceRows + liPersistHdrTransAmt) > liBlkRecCnt OrElse _PreviewTable.Rows.Count = liRowCount Then
                        ' Count and total at positions 4 and 6 are taken from this block's groups.
                        ' The line break GenerateHeader added rides inside the last split element,
                        ' so it survives the rejoin.
                        Dim lsHdrArray() As String
                        lsHdrArray = _Header.Split("|")
                        lsHdrArray(4) = liTotRecCnt.ToString("0000#") 'total line
                        lsHdrArray(6) = FormatAmount(lldSumTransAmt.ToString, _PreviewTable.Rows(0)("Currency-H").ToString) ' Total amount
                        lsHdrArray(10) = _PreviewTable.Rows(0)("Confidential Flag").ToString
                        _Header = ""
                        For strCnt As Integer = 0 To lsHdrArray.Length - 1
                            _Header += lsHdrArray(strCnt)
                            _Header &= IIf(_Header = String.Empty, "", "|")
                        Next

                        If _Header.EndsWith("|") Then
                            _Header = _Header.Substring(0, _Header.Length - 1)
                        End If

                        '  File Generation Code
                        lsInvRecord = _Header + lsInvRecord

                        ' File naming and encryption follow the same rules as WriteFile, repeated
                        ' here for grouped parts.
                        If liWriteCnt = 0 And _PreviewTable.Rows.Count = liRowCount Then
                            If objMasterTemplate.EncryptCustomerOutputFile = True Then
                                lsTempFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            Else
                                lsTempFile = OutputFileName
                            End If
                        Else
                            liWriteCnt += 1
                            ' Each grouped part after the first gets its own numbered name,
                            ' "pay_1.txt", "pay_2.txt" and so on.
                            OutputFileName = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_" & liWriteCnt & ".txt"

                            If objMasterTemplate.EncryptCustomerOutputFile = True Then
                                lsTempFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            Else
                                lsTempFile = OutputFileName
                            End If
                        End If

                        Dim fi As FileInfo
                        ' Only saved parts are added to the comma-separated list of output names.
                        If SaveTextToFile(lsInvRecord, lsTempFile) Then
                            lsIndiaNACHFTOutputFile += IIf(lsIndiaNACHFTOutputFile = "", "", ",") & OutputFileName
                            If objMasterTemplate.EncryptCustomerOutputFile = True Then
                                Try
                                    If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then
                                        EncryptNormalOutput(GnuPG147, lsTempFile, OutputFileName)

                                    ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString = "1" Then
                                        EncryptConfOutput(GnuPG147, lsTempFile, OutputFileName)

                                    End If
                                Finally
                                    ' The plain temporary file is removed whether or not gpg
                                    ' succeeded.
                                    fi = New FileInfo(lsTempFile)
                                    If fi.Exists Then
                                        fi.Delete()
                                    End If
                                End Try

                            End If
                        End If

                        ' The block counters restart for the next group. liInvoiceRows starts
                        ' again at 1.
                        lldSumTransAmt = 0
                        liTotRecCnt = 0
                        liInvoiceRows = 1
                        lsInvRecord = ""
                    End If
                End If  ' For Hrd Cnsolidate loop
            Next

            ' Reports 1 file when nothing was numbered, otherwise the count of parts written.
            _NumFiles = IIf(liWriteCnt = 0, 1, liWriteCnt)
            ' The comma-separated list of written files, read later through IndiaNACHOutputFile.
            _IndiaNACHOutputFile = lsIndiaNACHFTOutputFile

            lbRes = True
        Catch ex As FormatException
            ' A FormatException, for example from CDec on a non-numeric amount, is reported as an
            ' invalid Transaction Amount.
            Throw New MagicException(String.Format("Record: {0} Field: 'Transaction Amount' has invalid value", liTrackDRCount))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)
        End Try

        Return lbRes
    End Function

    ''' <summary>
    ''' Converts a value to Decimal and falls back to asDefault, 0 unless given: Nothing, a blank
    ''' string or "abc" all give 0, while "12.5" gives 12.5.
    ''' </summary>
    Private Function IsNullDec(ByVal asObject As Object, Optional ByVal asDefault As Decimal = 0) As Decimal
        Dim ls As Decimal = asDefault
        Try
            If (Not (asObject Is Nothing)) Then
                If Trim(CStr(asObject)) <> "" Then
                    ' CDec uses the current culture, and the Catch block turns any conversion
                    ' failure into the default instead of throwing.
                    ls = CDec(asObject)
                End If
            End If

            Return (ls)

        Catch
            Return (ls)
        End Try
    End Function

    ''' <summary>
    ''' Returns the value as text, or "" for Nothing or whitespace. A non-blank value keeps its
    ''' spaces: "  x " stays "  x ".
    ''' </summary>
    Private Function IsNullCStr(ByVal asObject As Object) As String
        Dim ls As String = ""
        Try
            If (Not (asObject Is Nothing)) Then
                If Trim(CStr(asObject)) <> "" Then
                    ls = CStr(asObject)
                End If
            End If

            Return (ls)

        Catch
            Return (ls)
        End Try
    End Function

    ''' <summary>
    ''' Rounds and formats an amount by currency. The result is text with a fixed number of decimals
    ''' and at least one integer digit. Convert.ToDecimal throws a FormatException on blank or
    ''' non-numeric input, so callers test for empty values first.
    ''' </summary>
    Private Function FormatAmount(ByVal asValue As String, ByVal asCurrency As String)
        Dim lsAmt As String = asValue
        Select Case asCurrency.Trim().ToUpper()
            Case "BHD", "KWD", "OMR", "TND"
                ' Three-decimal currencies round half away from zero: 1.2345 becomes "1.235".
                lsAmt = Math.Round(Convert.ToDecimal(lsAmt), 3, MidpointRounding.AwayFromZero).ToString("################0.000")
            Case "TWD", "JPY", "KRW", "VND", "CLP"
                ' Zero-decimal currencies use Math.Round's default rounding to even: 2.5 becomes
                ' "2" and 3.5 becomes "4".
                lsAmt = Math.Round(Convert.ToDecimal(lsAmt), 0).ToString("#################0")
            Case Else
                ' All other currencies get two decimals, rounded half away from zero, with a
                ' leading zero kept: 0.005 becomes "0.01" and 7 becomes "7.00".
                lsAmt = Math.Round(Convert.ToDecimal(lsAmt), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")
        End Select
        Return lsAmt
    End Function

End Class
