Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.Common
Imports Microsoft.VisualBasic.FileIO
Imports ZALVALIX.MAGIC.CommonTemplate

''' <summary>
''' Turns the rows of _PreviewTable into pipe-delimited funds transfer files made of one header
''' line, detail lines and optional invoice lines, and checks the data along the way.
''' GenerateOutputFormat numbers entries, converts amounts and fills the header values, which live
''' only on the first row. FormatOutput and ReplaceSWIFTCharacters clean text fields, and the
''' Validate methods record errors and set _ErrorAtMandatoryField. GenerateConsolidatedData can
''' merge rows into groups tagged by GROUP_INDEX and then reruns cleaning and validation.
''' GenerateFile needs the _Header from GenerateHeader and the ROW_NO column from Validate, splits
''' the output by line count and can encrypt each file with GnuPG.
''' </summary>
Public Class OmakaseFundsTransferInvFormat
    Inherits BaseFileFormat
    ''' <summary>
    ''' These shared fields hold the results of the most recent run in the process, not per-instance
    ''' values.
    ''' </summary>
    Private Shared _OmakaseFTOutputFile As String
    ''' <summary>
    ''' Instance flag that GenerateOutputFormat raises only around its own call to
    ''' GenerateConsolidatedData. While it is True, consolidation counts each run of equal Group
    ''' Sequence No values once when summing amounts. It also skips the FormatOutput, GenerateHeader
    ''' and validation rerun that normally ends a consolidation.
    ''' </summary>
    Private _PreviewGroupSequence As Boolean = False

    ''' <summary>
    ''' Name of the column that holds each payment's amount. GenerateConsolidatedData sums, negates
    ''' and copies the amount by this name, and ConversionValidation checks its sign and length. The
    ''' AmountFieldName override also returns it, so renaming the column means changing this one
    ''' value.
    ''' </summary>
    Private Shared _amountFieldName As String = "Transaction Amount"
    ''' <summary>
    ''' Columns of the header line, in output order. GenerateHeader joins the first row's values for
    ''' these names with pipes, and GenerateFile then replaces positions 4, 6 and 10 by index.
    ''' Inserting, removing or reordering entries here therefore shifts which values those positions
    ''' overwrite. The list has 14 entries, the same number as the ordinal cut-off in
    ''' ValidateDataLength.
    ''' </summary>
    Private Shared _headerfields As String() = {"File Type-H", "Customer ID", "Settlement A/C No.", "Value Date",
                                                "No. of Record",
                                                "Currency-H", "Total Amount", "Debit Type", "Transaction Code",
                                                "Confidential Flag", "Confidential Password", "Notification Method",
                                                "Applicant Email Address",
                                                "Applicant Mobile No."}

    ''' <summary>
    ''' Columns of each detail line, in output order. GenerateFile writes them pipe-separated and
    ''' wraps each non-empty value in the enclosure character. The first two, File Type-D and Entry
    ''' Number, are filled by GenerateOutputFormat and GenerateConsolidatedData rather than by the
    ''' source data.
    ''' </summary>
    Private Shared _detailFields As String() = {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code",
                                                "Beneficiary Bank Name",
                                                "Beneficiary Branch Name", "Currency-D", "Transaction Amount",
                                                "Beneficiary A/C No.",
                                                "Beneficiary Name", "Beneficiary Address", "Beneficiary Email Address",
                                                "Customer Reference", "Purpose of Remittance", "Message to Beneficiary",
                                                "Commission Charge To"}

    ''' <summary>
    ''' Columns of an invoice line, in output order. GenerateFile writes this line only for rows
    ''' whose Invoice Amount or Net Amount is non-zero as a decimal. A blank or unparseable value
    ''' counts as zero for that test.
    ''' </summary>
    Private Shared _invoiceFields As String() = {"File Type-I", "Invoice Sequence No", "Invoice No", "Invoice Date",
                                                 "Invoice Description", "Invoice Amount", "TDS Amount",
                                                 "Discount Amount",
                                                 "Net Amount", "Reserve 1-I", "Reserve 2-I"}

    ''' <summary>
    ''' Fields accepted as group-by keys, returned through ValidGroupByFields. It is the detail list
    ''' plus Group Sequence No and Consolidate Field. No output line writes those two, and
    ''' GenerateConsolidatedData treats them specially when deciding whether there is anything to
    ''' merge.
    ''' </summary>
    Private Shared _validgroupbyFields As String() = {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code",
                                                      "Beneficiary Bank Name",
                                                      "Beneficiary Branch Name", "Currency-D", "Transaction Amount",
                                                      "Beneficiary A/C No.",
                                                      "Beneficiary Name", "Beneficiary Address",
                                                      "Beneficiary Email Address",
                                                      "Customer Reference", "Purpose of Remittance",
                                                      "Message to Beneficiary",
                                                      "Commission Charge To", "Group Sequence No", "Consolidate Field"}

    ''' <summary>
    ''' Fields accepted as reference fields, returned through ValidReferenceFields. During
    ''' consolidation each reference field's values from a group's rows are joined with commas
    ''' behind the append text. A field listed here can therefore end up longer than any single
    ''' source value.
    ''' </summary>
    Private Shared _validreferenceFields As String() = {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code",
                                                        "Beneficiary Bank Name",
                                                        "Beneficiary Branch Name", "Currency-D", "Transaction Amount",
                                                        "Beneficiary A/C No.",
                                                        "Beneficiary Name", "Beneficiary Address",
                                                        "Beneficiary Email Address",
                                                        "Customer Reference", "Purpose of Remittance",
                                                        "Message to Beneficiary",
                                                        "Commission Charge To"}

    ''' <summary>
    ''' The same names as the detail line, exposed publicly through EditableFields. It is a separate
    ''' array, so changing the detail layout in _detailFields does not change this list, and the two
    ''' must be edited together to stay in step.
    ''' </summary>
    Private Shared _editableFields As String() = {"File Type-D", "Entry Number", "Transaction Type", "IFSC Code",
                                                  "Beneficiary Bank Name",
                                                  "Beneficiary Branch Name", "Currency-D", "Transaction Amount",
                                                  "Beneficiary A/C No.",
                                                  "Beneficiary Name", "Beneficiary Address", "Beneficiary Email Address",
                                                  "Customer Reference", "Purpose of Remittance",
                                                  "Message to Beneficiary",
                                                  "Commission Charge To"}


    ''' <summary>
    ''' Free-text beneficiary and reference fields, returned through AutoTrimmableFields. The list
    ''' holds no header, amount, code, email or invoice field, so an overlong value in any of those
    ''' still blocks the conversion in ValidateDataLength.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Beneficiary Bank Name", "Beneficiary Branch Name",
                                                       "Beneficiary Address", "Customer Reference",
                                                       "Purpose of Remittance", "Message to Beneficiary",
                                                       "Beneficiary Name"}

    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' This default applies unless FormatOutput loads a non-zero configured limit. The header line
    ''' counts toward it.
    ''' </summary>
    Private Shared _FileSplittingLimit As Integer = 5000
    ''' <summary>
    ''' Number of files the last GenerateFile call produced. It stays 1 when the output fitted in
    ''' one unsuffixed file, and otherwise equals the highest _N suffix used.
    ''' </summary>
    Private Shared _NumFiles As Integer = 1

    ''' <summary>
    ''' Expected number of lines in the output, header included. Validate sets it for unconsolidated
    ''' data as 1 plus one or two lines per row. GenerateConsolidatedData sets it for merged data as
    ''' 1 plus one detail line per group and one invoice line per invoice row. Being shared, it
    ''' reflects whichever of those ran last in the process.
    ''' </summary>
    Private Shared _OutputFileLineCount As Integer = 0

    ''' <summary>
    ''' Shared, so a value set here applies to every instance and every later run. FormatOutput
    ''' overwrites it whenever the configured record limit is non-zero. GenerateFile reads it once
    ''' at its start, so the value held at that moment is the one used for splitting.
    ''' </summary>
    Shared Property FileSplittingLimit() As Integer
        Get
            Return _FileSplittingLimit
        End Get
        Set(ByVal value As Integer)
            _FileSplittingLimit = value
        End Set
    End Property

    ''' <summary>
    ''' Read after GenerateFile to learn how many files were written; before any run it reports the
    ''' default of 1.
    ''' </summary>
    Public Shared ReadOnly Property NumFiles() As Integer
        Get
            Return _NumFiles
        End Get
    End Property

    ''' <summary>
    ''' Comma-separated names of the files written by the last GenerateFile call, in the order they
    ''' were written. The names are the final output names, not the temporary _tmp.txt files used
    ''' while encrypting.
    ''' </summary>
    Public Shared ReadOnly Property OmakaseFTOutputFile() As String
        Get
            Return _OmakaseFTOutputFile
        End Get
    End Property

    ''' <summary>
    ''' Read after Validate or GenerateConsolidatedData to learn how many lines the output will
    ''' hold, header included.
    ''' </summary>
    Public Shared ReadOnly Property OutputFileLineCount() As Integer
        Get
            Return _OutputFileLineCount
        End Get
    End Property

    ''' <summary>
    ''' Exposes the shared auto-trim list to the base class; ValidateDataLength asks IsAutoTrimmable
    ''' before blocking conversion on an overlong value.
    ''' </summary>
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

    ''' <summary>
    ''' Exposes the shared amount column name to the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Returns the same literal as OutputFormatString, which callers can use without an instance,
    ''' so the two must change together.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "OMAFundsTransferInv"
        End Get
    End Property

    ''' <summary>
    ''' Exposes the shared group-by list; GenerateConsolidatedData passes its keys to
    ''' ValidateGroupByAndReferenceFields.
    ''' </summary>
    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    ''' <summary>
    ''' Exposes the shared reference list; GenerateConsolidatedData passes its reference fields to
    ''' ValidateGroupByAndReferenceFields.
    ''' </summary>
    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferenceFields
        End Get
    End Property

    ''' <summary>
    ''' Shared flag exposed for callers; no method in this class reads _splitFile, because
    ''' GenerateFile decides on splitting from the line limit.
    ''' </summary>
    Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
    End Property

    Public Shared Function OutputFormatString() As String
        Return "OMAFundsTransferInv"
    End Function

    ''' <summary>
    ''' Overwrites every row, not only the header row. Validate later checks the header copy against
    ''' the DateFormat configured for Value Date, so that format has to accept an eight-digit day,
    ''' month and year string for the date to pass.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ' Every row receives the value date as ddMMyyyy in en-US format.
                dr("Value Date") = Me.ValueDate.ToString("ddMMyyyy", enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Prepares unconsolidated rows for output. Each row gets its record type, a running entry
    ''' number, an amount converted from cents when needed and rounded for its currency, and a
    ''' default charge bearer. A row with invoice figures also gets an invoice record type and a
    ''' recomputed net amount. The first row then receives the header values, with Total Amount set
    ''' to the sum of the rounded detail amounts. Finally, if Group Sequence No is mapped, rows are
    ''' merged by that field before any validation has run.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim co_TxnAmt As Decimal = 0
        ' One-based number of the row being processed. The catch blocks put it in their messages,
        ' so a failure while the header is being filled reports the last row number.
        Dim ln_Counter As Integer = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows

                ln_Counter += 1

                ' Every row is marked as a detail record, and GenerateFile writes this value as
                ' the first field of the detail line.
                dr("File Type-D") = "PFT1"
                ' "0000#" pads to at least five digits. For example, row 1 becomes "00001".
                dr("Entry Number") = ln_Counter.ToString("0000#")

                ' A blank amount stays blank and adds nothing to the header total, and
                ' ValidateMandatoryFields reports it later. A non-numeric amount makes
                ' Convert.ToDecimal throw FormatException, which the catch below reports against
                ' this row.
                If dr("Transaction Amount").ToString <> String.Empty Then
                    ' The source amount is in cents unless the data model says dollars. For
                    ' example, 12345 becomes 123.45.
                    If Me._DataModel.IsAmountInDollars = False Then
                        dr("Transaction Amount") = Convert.ToDecimal(dr("Transaction Amount").ToString) / 100
                    End If
                    ' FormatAmount returns text, so the column now holds a string such as 123.45,
                    ' and the sum below parses that string back into a Decimal.
                    dr("Transaction Amount") = FormatAmount(dr("Transaction Amount").ToString, dr("Currency-D").ToString)
                    ' The header total is the sum of the detail amounts after each one has been
                    ' formatted and rounded.
                    co_TxnAmt += Convert.ToDecimal(dr("Transaction Amount").ToString)
                End If

                ' A blank charge bearer defaults to "OUR".
                If dr("Commission Charge To").ToString.Trim = "" Then dr("Commission Charge To") = "OUR"
                ' Commas become semicolons so that Validate splits multiple addresses on ';' only.
                dr("Beneficiary Email Address") = dr("Beneficiary Email Address").ToString.Replace(",", ";")

                ' A row gets an invoice line when any of the four invoice amounts is neither blank
                ' nor "0".
                If Not (dr("Invoice Amount").ToString.Trim = "" Or dr("Invoice Amount").ToString.Trim = "0") OrElse
                   Not (dr("TDS Amount").ToString.Trim = "" Or dr("TDS Amount").ToString.Trim = "0") OrElse
                   Not (dr("Discount Amount").ToString.Trim = "" Or dr("Discount Amount").ToString.Trim = "0") OrElse
                   Not (dr("Net Amount").ToString.Trim = "" Or dr("Net Amount").ToString.Trim = "0") Then

                    ' Every row with invoice figures is marked as an invoice record, which
                    ' GenerateFile writes as the first field of the invoice line.
                    dr("File Type-I") = "INV1"
                    ' A source row carries at most one invoice, so the sequence is fixed here.
                    ' GenerateConsolidatedData renumbers invoices within each group as I0001,
                    ' I0002 and onwards.
                    dr("Invoice Sequence No") = "I0001"

                    ' Only these three figures are converted from cents. Net Amount is left out
                    ' because the next statements rebuild it from them. For example, with cent
                    ' input and a two-decimal currency, 100000 becomes 1000.00.
                    For Each ci_UpdateAmt In New String() {"Invoice Amount", "TDS Amount", "Discount Amount"}
                        ' A blank figure stays blank, and Val reads it as 0 in the net calculation
                        ' below.
                        If dr(ci_UpdateAmt).ToString <> String.Empty Then
                            If Me._DataModel.IsAmountInDollars = False Then
                                dr(ci_UpdateAmt) = Convert.ToDecimal(dr(ci_UpdateAmt).ToString) / 100
                            End If
                            dr(ci_UpdateAmt) = FormatAmount(dr(ci_UpdateAmt).ToString, dr("Currency-D").ToString)
                        End If
                    Next
                    ' Net Amount is always recomputed from the other three, so any net value from
                    ' the source is ignored. For example, 1000.00 - 100.00 - 50.00 = 850.00.
                    dr("Net Amount") = Val(dr("Invoice Amount")) - Val(dr("TDS Amount")) - Val(dr("Discount Amount"))
                    ' Val reads the formatted text, and the difference is rounded again for the
                    ' row's currency. A net that comes out negative keeps its minus sign; for
                    ' example, a blank invoice amount with a TDS of 100.00 gives -100.00.
                    dr("Net Amount") = FormatAmount(dr("Net Amount").ToString, dr("Currency-D").ToString)
                End If
            Next

            ' Process Header Record
            _PreviewTable.Rows(0)("File Type-H") = "HEAD"

            ' Both sides of the And are evaluated. IsNumeric screens out text that Val would read
            ' as 0, and a non-numeric code is left unchanged so that Validate reports it as
            ' non-numeric.
            If _PreviewTable.Rows(0)("Transaction Code").ToString.Trim <> String.Empty And
               IsNumeric(_PreviewTable.Rows(0)("Transaction Code").ToString) Then
                ' A numeric transaction code is padded to five digits. For example, "12" becomes
                ' "00012".
                _PreviewTable.Rows(0)("Transaction Code") = Val(_PreviewTable.Rows(0)("Transaction Code")).ToString(
                    "0000#")
            End If

            ' The header currency is taken from the first row, and Validate requires every row to
            ' match it.
            _PreviewTable.Rows(0)("Currency-H") = _PreviewTable.Rows(0)("Currency-D")
            ' The total is stored as a Decimal first and then replaced by its text formatted for
            ' the header currency. For example, rows of 100.50 and 200.25 give 300.75.
            _PreviewTable.Rows(0)("Total Amount") = co_TxnAmt
            _PreviewTable.Rows(0)("Total Amount") = FormatAmount(_PreviewTable.Rows(0)("Total Amount").ToString,
                                                                 _PreviewTable.Rows(0)("Currency-H").ToString)
            ' Before consolidation this is the number of source rows. GenerateConsolidatedData
            ' later overwrites it with the number of groups.
            _PreviewTable.Rows(0)("No. of Record") = _PreviewTable.Rows.Count.ToString("0000#")
            ' A blank debit type defaults to "1".
            If _PreviewTable.Rows(0)("Debit Type").ToString.Trim = "" Then _PreviewTable.Rows(0)("Debit Type") = "1"

            _PreviewGroupSequence = False

            ' Grouping by "Group Sequence No" happens automatically whenever that field is mapped.
            If Not TblBankFields("Group Sequence No").MappedFields = "" Then
                ' The grouping uses Group Sequence No as its only key, with no reference fields
                ' and no append text. Each group therefore keeps its first row's other fields and
                ' sums the amounts.
                Dim holdList As New List(Of String)
                Dim holdAppendText As New List(Of String)
                Dim holdReferenceFields As New List(Of String)
                holdList.Add("Group Sequence No")

                ' This flag makes GenerateConsolidatedData add each "Group Sequence No" once and
                ' skip revalidation. It is cleared straight afterwards so later consolidation runs
                ' behave normally.
                _PreviewGroupSequence = True
                ' Consolidation can replace _PreviewTable with the merged rows and set
                ' IsConsolidated, so everything that runs afterwards sees groups instead of source
                ' rows.
                GenerateConsolidatedData(holdList, holdReferenceFields, holdAppendText)
            End If

            _PreviewGroupSequence = False

        Catch ae As ArithmeticException
            ' Any arithmetic or format error in this loop is reported against "Transaction
            ' Amount", even when an invoice amount caused it.
            Throw New MagicException(
                String.Format(MsgReader.GetString("E09030180"), "Record ", ln_Counter,
                              "Transaction Amount"))
        Catch fe As FormatException
            ' FormatException comes from Convert.ToDecimal or FormatAmount when an amount is not
            ' numeric, and the message names the row number reached.
            Throw New MagicException(
                String.Format(MsgReader.GetString("E09030190"), "Record ", ln_Counter, "Transaction Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same as GenerateOutputFormat, but without the cent conversion, entry numbering or total
    ''' summing. The existing Total Amount and record count are only reformatted.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        ' Counts rows only for the error messages; unlike GenerateOutputFormat, no entry number is
        ' written.
        Dim ln_Counter As Integer = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ln_Counter += 1

                dr("File Type-D") = "PFT1"

                ' The amount is taken to be in final units already, with no cent conversion, and
                ' is only rounded for the row's currency.
                If dr("Transaction Amount").ToString <> String.Empty Then
                    dr("Transaction Amount") = FormatAmount(dr("Transaction Amount").ToString,
                                                            dr("Currency-D").ToString)
                End If

                ' The same charge-bearer default as in GenerateOutputFormat, so Validate sees OUR
                ' instead of a blank.
                If dr("Commission Charge To").ToString.Trim = "" Then dr("Commission Charge To") = "OUR"

                If Not (dr("Invoice Amount").ToString.Trim = "" Or dr("Invoice Amount").ToString.Trim = "0") OrElse Not (
                           dr("TDS Amount").ToString.Trim = "" Or dr("TDS Amount").ToString.Trim = "0") OrElse Not (
                           dr("Discount Amount").ToString.Trim = "" Or
                           dr("Discount Amount").ToString.Trim = "0") OrElse
                   Not (dr("Net Amount").ToString.Trim = "" Or dr("Net Amount").ToString.Trim = "0") Then

                    ' Unlike GenerateOutputFormat, Invoice Sequence No is not written here, so
                    ' rows keep whatever sequence they already hold, such as the per-group numbers
                    ' assigned during consolidation.
                    dr("File Type-I") = "INV1"

                    For Each ci_UpdateAmt In New String() {"Invoice Amount", "TDS Amount", "Discount Amount"}
                        If dr(ci_UpdateAmt).ToString <> String.Empty Then
                            dr(ci_UpdateAmt) = FormatAmount(dr(ci_UpdateAmt).ToString, dr("Currency-D").ToString)
                        End If
                    Next
                    ' Net Amount is again rebuilt from the other three figures, and any value
                    ' already in the column is replaced.
                    dr("Net Amount") = Val(dr("Invoice Amount")) - Val(dr("TDS Amount")) - Val(dr("Discount Amount"))
                    dr("Net Amount") = FormatAmount(dr("Net Amount").ToString, dr("Currency-D").ToString)
                End If
            Next
            _PreviewTable.Rows(0)("File Type-H") = "HEAD"

            If _PreviewTable.Rows(0)("Transaction Code").ToString.Trim <> String.Empty And
               IsNumeric(_PreviewTable.Rows(0)("Transaction Code").ToString) Then
                _PreviewTable.Rows(0)("Transaction Code") = Val(_PreviewTable.Rows(0)("Transaction Code")).ToString(
                    "0000#")
            End If

            _PreviewTable.Rows(0)("Currency-H") = _PreviewTable.Rows(0)("Currency-D")
            ' Total Amount is not recomputed from the rows. The existing value is only rounded for
            ' the header currency, so it must already be numeric.
            _PreviewTable.Rows(0)("Total Amount") = FormatAmount(_PreviewTable.Rows(0)("Total Amount").ToString,
                                                                 _PreviewTable.Rows(0)("Currency-H").ToString)
            ' Val reads the leading number of the existing count before padding it to five digits.
            _PreviewTable.Rows(0)("No. of Record") = Val(_PreviewTable.Rows(0)("No. of Record")).ToString("0000#")

            If _PreviewTable.Rows(0)("Debit Type").ToString.Trim = "" Then _PreviewTable.Rows(0)("Debit Type") = "1"

        Catch ae As ArithmeticException
            Throw New MagicException(
                String.Format(MsgReader.GetString("E09030180"), "Record ", ln_Counter,
                              "Transaction Amount"))
        Catch fe As FormatException
            Throw New MagicException(
                String.Format(MsgReader.GetString("E09030190"), "Record ", ln_Counter, "Transaction Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Cleans every mapped field of every row in place. Disallowed characters in free-text fields
    ''' become spaces, non-printable characters in some fields are replaced, and values are trimmed
    ''' with line breaks turned into spaces. Rows with no invoice figures have their invoice fields
    ''' emptied, and the split limit used by GenerateFile is refreshed last.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        ' Any character outside letters, digits, space and / ? ( ) , . ' + : - becomes a space in
        ' the listed fields.
        Dim re As Regex = New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)
        ' Header values sit on the first row, so they are cleaned by the same rules as detail
        ' values during that row's pass.
        For i As Integer = 0 To _PreviewTable.Rows.Count - 1

            ' Only names in TblBankFields are touched, and each one must also be a column of
            ' _PreviewTable or the row indexer throws.
            For Each key As String In TblBankFields.Keys
                Select Case key.ToUpper
                    Case "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY NAME", "BENEFICIARY ADDRESS",
                        "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY", "INVOICE DESCRIPTION",
                        "INVOICE NO", "RESERVE 1-I", "RESERVE 2-I"
                        ' Letters outside A to Z become spaces too; for example, A&B becomes A B,
                        ' and an umlaut in a name becomes a space. If this runs before
                        ' ReplaceSWIFTCharacters, an ampersand in these fields is already gone and
                        ' cannot become AND.
                        _PreviewTable.Rows(i)(key) = re.Replace(_PreviewTable.Rows(i)(key).ToString, " ")
                End Select

                ' This second list overlaps the first but adds Consolidate Field and the two URL
                ' fields. Those three are cleaned of non-printable characters without the
                ' character filter above.
                Select Case key.ToUpper
                    Case "BENEFICIARY NAME", "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY ADDRESS",
                        "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY", "CONSOLIDATE FIELD",
                        "HOLIDAYS URL", "IFSC CODE URL"
                        ' Remove Non Printable Characters
                        If HelperModule.ContainsNonPrintableChar(_PreviewTable.Rows(i)(key).ToString.Trim) Then _
                            _PreviewTable.Rows(i)(key) = HelperModule.ReplacePrintableChar(
                                                            _PreviewTable.Rows(i)(key).ToString)
                End Select

                ' Values are trimmed before the line breaks are replaced, so an embedded break
                ' becomes a space while a leading or trailing one is removed.
                _PreviewTable.Rows(i)(key) = _PreviewTable.Rows(i)(key).ToString.Trim

                ' Replace Enter with space
                _PreviewTable.Rows(i)(key) = _PreviewTable.Rows(i)(key).ToString.Replace(vbCrLf, " ")
                ' After CR LF pairs have been handled, any lone LF and then any lone CR is
                ' replaced, so mixed line endings each become a single space. For example, LINE1,
                ' CR LF and LINE2 become LINE1 LINE2.
                _PreviewTable.Rows(i)(key) = _PreviewTable.Rows(i)(key).ToString.Replace(vbLf, " ")
                _PreviewTable.Rows(i)(key) = _PreviewTable.Rows(i)(key).ToString.Replace(vbCr, " ")
                _PreviewTable.Rows(i)(key) = _PreviewTable.Rows(i)(key).ToString.Replace(vbCrLf, " ")
            Next

            ' When no invoice amount is present, every invoice field is cleared so that the row
            ' writes no invoice line.
            If (_PreviewTable.Rows(i)("Invoice Amount").ToString.Trim = "" Or
                _PreviewTable.Rows(i)("Invoice Amount").ToString.Trim = "0") AndAlso
               (_PreviewTable.Rows(i)("TDS Amount").ToString.Trim = "" Or _PreviewTable.Rows(i)("TDS Amount").ToString.Trim = "0") AndAlso
               (_PreviewTable.Rows(i)("Discount Amount").ToString.Trim = "" Or _PreviewTable.Rows(i)("Discount Amount").ToString.Trim = "0") AndAlso
               (_PreviewTable.Rows(i)("Net Amount").ToString.Trim = "" Or _PreviewTable.Rows(i)("Net Amount").ToString.Trim = "0") Then
                ' Zero is tested as the literal text 0, so a value such as 0.00 counts as present
                ' and keeps the invoice fields.
                _PreviewTable.Rows(i)("File Type-I") = ""
                _PreviewTable.Rows(i)("Invoice Sequence No") = ""
                _PreviewTable.Rows(i)("Invoice No") = ""
                _PreviewTable.Rows(i)("Invoice Date") = ""
                _PreviewTable.Rows(i)("Invoice Description") = ""
                _PreviewTable.Rows(i)("Invoice Amount") = ""
                _PreviewTable.Rows(i)("TDS Amount") = ""
                _PreviewTable.Rows(i)("Discount Amount") = ""
                _PreviewTable.Rows(i)("Net Amount") = ""
                _PreviewTable.Rows(i)("Reserve 1-I") = ""
                _PreviewTable.Rows(i)("Reserve 2-I") = ""
            End If

        Next
        ' A non-zero configured record limit replaces the default of 5000 per file.
        If HelperModule.OutputFileSplittingRecordLimit <> 0 Then
            ' The new limit is written into the shared field, so it also applies to later runs and
            ' to other instances until it is changed again.
            _FileSplittingLimit = HelperModule.OutputFileSplittingRecordLimit
        End If
    End Sub

    ''' <summary>
    ''' Spells out ampersands and at signs in six free-text fields of every row. No spaces are
    ''' added, so A&amp;B becomes AANDB and X@Y becomes XATY. A value can therefore grow by up to
    ''' two characters per replaced symbol. The email fields are not in the list, so their at signs
    ''' remain.
    ''' </summary>
    Protected Overrides Sub ReplaceSWIFTCharacters()
        For Each dr As DataRow In _PreviewTable.Rows
            For Each key As String In TblBankFields.Keys
                Select Case key.ToUpper
                    Case "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY NAME", "BENEFICIARY ADDRESS",
                        "CUSTOMER REFERENCE", "INVOICE DESCRIPTION"
                        ' In these fields, & and @ are spelled out as words rather than removed.
                        dr(key) = dr(key).ToString.Replace("&", "AND")
                        dr(key) = dr(key).ToString.Replace("@", "AT")
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Checks the prepared rows in one pass and records errors, either through AddValidationError
    ''' or by adding a FileFormatError and setting _ErrorAtMandatoryField. The first row also gets
    ''' the header checks, every row gets the detail and invoice checks, and some text fields are
    ''' altered in place. Along the way it numbers rows in ROW_NO and counts output lines for
    ''' unconsolidated data. For consolidated data it totals net amounts per group for a final
    ''' comparison with each group's transaction amount.
    ''' </summary>
    Protected Overrides Sub Validate()

        ' Zero-based row index. Header errors use record number 0 and detail errors add 1, so the
        ' first data row is reported as record 1.
        Dim lineCounter As Integer = 0
        ' Reused as the output of every TryParse on transaction amounts. After a failed parse it
        ' holds 0 rather than the last good value.
        Dim co_TxnAmt As Decimal = 0
        Dim co_NetAmt As Decimal = 0
        Dim Temp_SettlementAccountNumber As String = ""
        ' Matches any single non-digit, so IsMatch means the value is not purely numeric. An empty
        ' string has nothing to match and passes.
        Dim lo_re2 As Regex = New Regex("[^0-9]", RegexOptions.Compiled)
        ' Matches any character that is not an ASCII letter or digit, so spaces, hyphens and
        ' slashes fail the IFSC and account checks.
        Dim lo_re3 As Regex = New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Dim regexEmail As New Regex _
            (pattern:="^([A-Za-z0-9_.\-]{1}([0-9A-Za-z_.\-]*))(@)([0-9A-Za-z_.\-]+)[.]([A-Za-z]+)$",
             options:=RegexOptions.Compiled)

        Dim lc_TxnAmtCurr As String = ""

        ' Stays Nothing unless the data is consolidated and carries GROUP_INDEX. That Nothing is
        ' what switches off the per-group net totals further down.
        Dim lo_dtGrpRecAmount As DataTable = Nothing


        Try

            ' ROW_NO gives each row a 10-digit, zero-based sequence that GenerateFile sorts on.
            If Not _PreviewTable.Columns.Contains("ROW_NO") Then
                ' The column is added without a type, so it holds strings, and the 10-digit
                ' padding keeps a text sort in row order.
                _PreviewTable.Columns.Add("ROW_NO")
            End If

            ' Net amounts are totalled per group only when the data is consolidated and has
            ' GROUP_INDEX.
            If IsConsolidated Then
                If _PreviewTable.Columns.Contains("GROUP_INDEX") Then
                    lo_dtGrpRecAmount = New DataTable

                    lo_dtGrpRecAmount.Columns.Add("GROUP_INDEX")
                    lo_dtGrpRecAmount.Columns.Add("TOTAL_NET_AMOUNT")
                End If
            Else
                ' Unconsolidated line count: 1 for the header, then 1 or 2 per row below.
                ' GenerateConsolidatedData sets the count for consolidated data.
                _OutputFileLineCount = 1
            End If

            For Each dr As DataRow In _PreviewTable.Rows
                dr("ROW_NO") = CStr(lineCounter).PadLeft(10, "0")

                ' Header fields live only on the first row, so header checks run once.
                If lineCounter = 0 Then ' Validate Header

                    'Customer ID
                    If Not dr("Customer ID").ToString.Trim = "" Then
                        ' Two separate checks run here. The digit test reports any non-digit,
                        ' including a trailing space, while the length test uses the trimmed
                        ' value, so both can fire for one value.
                        If lo_re2.IsMatch(dr("Customer ID").ToString) Then _
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030020"), "Header", "",
                                                             "Customer ID"), lineCounter, True)

                        If dr("Customer ID").ToString.Trim.Length <> 8 Then _
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09050040"), "Header", "",
                                                             "Customer ID", "8"),
                                               lineCounter, True)
                    End If


                    'Settlement Account Number
                    If Not dr("Settlement A/C No.").ToString.Trim = "" Then
                        ' A 19-character account is read as 16 digits followed by a 3-character
                        ' currency code, which must be in the "Currency-H" list. Any other account
                        ' must be exactly 8 characters. For example, 16 digits followed by "USD"
                        ' passes when USD is listed.
                        If dr("Settlement A/C No.").ToString.Trim.Length = 19 Then
                            ' The first 16 characters are tested for non-digits, reusing the same
                            ' pattern as the other numeric checks.
                            Temp_SettlementAccountNumber = dr("Settlement A/C No.").ToString.Substring(0, 16)

                            If lo_re2.IsMatch(Temp_SettlementAccountNumber) Then _
                                AddValidationError("Settlement A/C No.",
                                                   _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2,
                                                   String.Format(
                                                       "Header: Field: '{0}' is invalid. The first 16 characters must be numeric.",
                                                       "Settlement A/C No."), lineCounter, True)

                            ' The remaining three characters are looked up in the Currency-H list
                            ' with an exact, case-sensitive match. The list items are not trimmed,
                            ' so a list written as USD, EUR holds EUR with a leading space and EUR
                            ' would not be found.
                            Temp_SettlementAccountNumber = dr("Settlement A/C No.").ToString.Substring(16)
                            Dim isFound As Boolean = False

                            ' When Currency-H has no configured list, the currency part of the
                            ' account is not checked at all.
                            If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue) And
                               TblBankFields("Currency-H").DefaultValue.Length > 0 Then

                                If Array.IndexOf(TblBankFields("Currency-H").DefaultValue.Split(CChar(",")),
                                                 Temp_SettlementAccountNumber) > -1 Then _
                                    isFound = True

                                If Not isFound Then
                                    ' Built by hand rather than through AddValidationError, with
                                    ' _ErrorAtMandatoryField set directly so the conversion is
                                    ' blocked.
                                    Dim FT_err1 As New FileFormatError

                                    FT_err1.ColumnName = "Settlement A/C No."
                                    FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2
                                    FT_err1.Description = String.Format(
                                        "Header: Field: '{0}' currency is invalid.",
                                        "Settlement A/C No.")
                                    FT_err1.RecordNo = lineCounter
                                    _ValidationErrors.Add(FT_err1)

                                    _ErrorAtMandatoryField = True
                                End If
                            End If

                        ElseIf dr("Settlement A/C No.").ToString.Trim.Length <> 8 Then

                            ' Any trimmed length other than 8 or 19 lands here.
                            AddValidationError("Settlement A/C No.",
                                               _PreviewTable.Columns("Settlement A/C No.").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030100"), "Header", "",
                                                             "Settlement A/C No."),
                                               lineCounter, True)
                        End If
                    End If


                    'Value Date
                    If Not dr("Value Date").ToString.Trim = "" Then
                        ' Two steps run here. The value is first checked against the configured
                        ' DateFormat, and only if that passes is it parsed into ld_ValueDate for
                        ' the range, weekday and holiday checks.
                        If Not IsDateDataType(dr("Value Date").ToString, TblBankFields("Value Date").DateFormat, False) _
                            Then
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030060"), "Header", "",
                                                             "Value Date", TblBankFields("Value Date").DateFormat),
                                               lineCounter, True)
                        Else
                            Dim ld_ValueDate As Date

                            If HelperModule.IsDateDataType(dr("Value Date").ToString, "", TblBankFields("Value Date").DateFormat,
                                                           ld_ValueDate, True) Then
                                ' The value date must fall between today and 20 days from today,
                                ' inclusive.
                                If ld_ValueDate < Date.Today Or ld_ValueDate > Date.Today.AddDays(20) Then
                                    AddValidationError("Value Date",
                                                       _PreviewTable.Columns("Value Date").Ordinal + 2,
                                                       String.Format(
                                                           "{0}: {1} Field: '{2}' must be greater than or equal to today's date and within 20 calendar days from Current Date.",
                                                           "Header", "", "Value Date"), lineCounter, True)
                                End If
                            End If

                            ' Weekday with Sunday as the first day returns 1 for Sunday, which
                            ' equals vbSunday.
                            If Weekday(ld_ValueDate, FirstDayOfWeek.Sunday) = vbSunday Then
                                AddValidationError("Value Date",
                                                   _PreviewTable.Columns("Value Date").Ordinal + 2,
                                                   String.Format(
                                                       "{0}: {1} Field: '{2}' must not be Sunday.",
                                                       "Header", "", "Value Date"), lineCounter, True)
                            End If

                            ' The bank holiday check runs only when BKHDAYSelection is 2.
                            If HelperModule.BKHDAYSelection = 2 Then
                                ' The holiday lookup uses the Branch Code of the first row, so the
                                ' header row's branch decides which holidays apply.
                                If IsBankHoliday(ld_ValueDate, dr("Branch Code")) Then
                                    AddValidationError("Value Date",
                                                       _PreviewTable.Columns("Value Date").Ordinal + 2,
                                                       String.Format(
                                                           "{0}:{1} Field: '{2}' falls on the Bank's holiday. Please choose another date.",
                                                           "Header", "", "Value Date"), lineCounter, True)
                                End If
                            End If
                        End If
                    End If

                    ' After GenerateOutputFormat, Currency-H holds the first row's Currency-D, so
                    ' this is in effect a check of that currency against the header list.
                    If Not dr("Currency-H").ToString = String.Empty Then
                        Dim isFound As Boolean = False
                        If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency-H").DefaultValue) And
                           TblBankFields("Currency-H").DefaultValue.Length > 0 Then
                            If Array.IndexOf(TblBankFields("Currency-H").DefaultValue.Split(CChar(",")),
                                             dr("Currency-H").ToString) > -1 Then _
                                isFound = True
                            If Not isFound Then
                                Dim FT_err1 As New FileFormatError
                                FT_err1.ColumnName = "Currency-H"
                                FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Currency-H").Ordinal + 2
                                FT_err1.Description = String.Format(
                                    "Header: Field: '{0}' is not a valid 'Currency'.", "Currency-H")
                                FT_err1.RecordNo = lineCounter
                                _ValidationErrors.Add(FT_err1)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' A decimal point found after position 18 means more than 18 integer digits.
                    If dr("Total Amount").ToString.IndexOf(".") > 18 Then _
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 2,
                                           String.Format(
                                               "{0}: {1} Field: '{2}' should not include more than 18 integers.",
                                               "Header", "", "Total Amount"), lineCounter, True)

                    ' Val reads 0 both from a zero amount and from text without a leading number,
                    ' so both give the same error. Only the first row is checked, because the
                    ' total lives there.
                    If Val(dr("Total Amount").ToString) <= 0 Then
                        AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050080"), "Header", "", "Total Amount"),
                                           lineCounter, True)
                    End If

                    ' Exact match against the Debit Type list. The default of 1 set by
                    ' GenerateOutputFormat passes only if the configured list contains it.
                    If Not dr("Debit Type").ToString = String.Empty Then
                        Dim isFound As Boolean = False
                        If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Debit Type").DefaultValue) And
                           TblBankFields("Debit Type").DefaultValue.Length > 0 Then
                            If Array.IndexOf(TblBankFields("Debit Type").DefaultValue.Split(CChar(",")),
                                             dr("Debit Type").ToString) > -1 Then _
                                isFound = True
                            If Not isFound Then
                                Dim FT_err1 As New FileFormatError
                                FT_err1.ColumnName = "Debit Type"
                                FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Debit Type").Ordinal + 2
                                FT_err1.Description = String.Format(
                                    "Header: Field: '{0}' is not a valid '{0}'.", "Debit Type")
                                FT_err1.RecordNo = lineCounter
                                _ValidationErrors.Add(FT_err1)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' An empty transaction code passes, because the check looks only for non-digit
                    ' characters.
                    If lo_re2.IsMatch(dr("Transaction Code").ToString) Then _
                        AddValidationError("Transaction Code", _PreviewTable.Columns("Transaction Code").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09030020"), "Header", "",
                                                         "Transaction Code"), lineCounter, True)

                    If Not dr("Confidential Flag").ToString.Trim = "" Then
                        ' For a flag such as X both errors are reported: not numeric, and not 0 or
                        ' 1. A value of 2 passes the digit test but fails the next one.
                        If lo_re2.IsMatch(dr("Confidential Flag").ToString) Then _
                            AddValidationError("Confidential Flag",
                                               _PreviewTable.Columns("Confidential Flag").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030020"), "Header", "",
                                                             "Confidential Flag"), lineCounter, True)

                        If dr("Confidential Flag").ToString <> "1" And dr("Confidential Flag").ToString <> "0" Then _
                            AddValidationError("Confidential Flag",
                                               _PreviewTable.Columns("Confidential Flag").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030100"), "Header", "",
                                                             "Confidential Flag"), lineCounter, True)
                    End If


                    ' With the flag at 1 a blank password is an error; with 0 a password may still
                    ' be given and is written to the file.
                    If dr("Confidential Flag").ToString = "1" And dr("Confidential Password").ToString.Trim = "" Then _
                        AddValidationError("Confidential Password",
                                           _PreviewTable.Columns("Confidential Password").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050010"), "Header", "",
                                                         "Confidential Password", "'Confidential Flag' is 1"),
                                           lineCounter, True)


                    ' Checked on the raw value, so a leading or trailing space also fails.
                    If dr("Confidential Password").ToString.Contains(" ") Then
                        AddValidationError("Confidential Password",
                                           _PreviewTable.Columns("Confidential Password").Ordinal + 2,
                                           String.Format("{0}: Field '{1}' does not allow 'space' in data.", "Header",
                                                         "Confidential Password"),
                                           lineCounter, True)
                    End If

                    ' The list lookup is exact and case-sensitive, while the EML and SMS checks
                    ' below upper-case the value first. A value of eml therefore triggers the
                    ' email requirement but passes the list only if eml itself is listed.
                    If Not dr("Notification Method").ToString = String.Empty Then
                        Dim isFound As Boolean = False
                        If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Notification Method").DefaultValue) And
                           TblBankFields("Notification Method").DefaultValue.Length > 0 Then
                            If Array.IndexOf(TblBankFields("Notification Method").DefaultValue.Split(CChar(",")),
                                             dr("Notification Method").ToString) > -1 Then _
                                isFound = True
                            If Not isFound Then
                                Dim FT_err1 As New FileFormatError
                                FT_err1.ColumnName = "Notification Method"
                                FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Notification Method").Ordinal + 2
                                FT_err1.Description = String.Format(
                                    "Header: Field: '{0}' is not a valid '{0}'.", "Notification Method")
                                FT_err1.RecordNo = lineCounter
                                _ValidationErrors.Add(FT_err1)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    If dr("Notification Method").ToString.ToUpper = "EML" And
                       dr("Applicant Email Address").ToString.Trim = "" Then _
                        AddValidationError("Applicant Email Address",
                                           _PreviewTable.Columns("Applicant Email Address").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050010"), "Header", "",
                                                         "Applicant Email Address",
                                                         "'Notification Method' is 'EML'"), lineCounter, True)

                    ' The applicant email is checked whenever it is present, whatever the
                    ' notification method. These errors use record number 0 like the other header
                    ' errors.
                    If dr("Applicant Email Address") <> "" Then
                        If Not regexEmail.IsMatch(dr("Applicant Email Address").ToString.Trim) Then
                            AddValidationError("Applicant Email Address",
                                               _PreviewTable.Columns("Applicant Email Address").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030022"), "Header", "",
                                                             "Applicant Email Address"), 0, True)
                        Else
                            ' This rejects a value with more than one '@' unless a ',' or ';'
                            ' appears after the second character.
                            If dr("Applicant Email Address").ToString.IndexOf(",") <= 1 And dr("Applicant Email Address").ToString.IndexOf(";") <= 1 And dr("Applicant Email Address").ToString.Split(CChar("@")).Length > 2 Then
                                AddValidationError("Applicant Email Address",
                                                   _PreviewTable.Columns("Applicant Email Address").Ordinal + 2,
                                                   String.Format(MsgReader.GetString("E09030022"), "Header", "",
                                                                 "Applicant Email Address"), 0, True)
                            End If
                        End If
                    End If
                    ' SMS needs a mobile number, in the same way that EML needs an email address.
                    If dr("Notification Method").ToString.ToUpper = "SMS" And
                       dr("Applicant Mobile No.").ToString.Trim = "" Then _
                        AddValidationError("Applicant Mobile No.",
                                           _PreviewTable.Columns("Applicant Mobile No.").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050010"), "Header", "",
                                                         "Applicant Mobile No.", "'Notification Method' is 'SMS'"),
                                           lineCounter, True)

                    ' Digits only, so a plus sign, space or hyphen in the mobile number is
                    ' reported, while an empty value passes.
                    If lo_re2.IsMatch(dr("Applicant Mobile No.").ToString) Then _
                        AddValidationError("Applicant Mobile No.",
                                           _PreviewTable.Columns("Applicant Mobile No.").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09030020"), "Header", "",
                                                         "Applicant Mobile No."),
                                           lineCounter, True)

                    ' The first row's currency becomes the reference that every row's Currency-D
                    ' must equal.
                    lc_TxnAmtCurr = dr("Currency-D").ToString
                End If

                ' Entry numbers written by GenerateOutputFormat or GenerateConsolidatedData are
                ' zero-padded digits and pass this check.
                If lo_re2.IsMatch(dr("Entry Number").ToString) Then _
                    AddValidationError("Entry Number", _PreviewTable.Columns("Entry Number").Ordinal + 2,
                                       String.Format(MsgReader.GetString("E09030020"), "Record", lineCounter + 1,
                                                     "Entry Number"), lineCounter + 1, True)


                ' When the type list is configured, the error message spells out the allowed
                ' values by turning each comma into quote, comma, quote. For example, a list A,B
                ' produces must be 'A','B'.
                If Not dr("Transaction Type").ToString.Trim = "" Then
                    Dim isFound As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Transaction Type").DefaultValue) And
                       TblBankFields("Transaction Type").DefaultValue.Length > 0 Then
                        If Array.IndexOf(TblBankFields("Transaction Type").DefaultValue.Split(CChar(",")),
                                         dr("Transaction Type").ToString) > -1 Then _
                            isFound = True
                        If Not isFound Then
                            AddValidationError("Transaction Type",
                                               _PreviewTable.Columns("Transaction Type").Ordinal + 2,
                                               String.Format(
                                                   "{0}: {1} Field: '{2}' must be '" &
                                                   TblBankFields("Transaction Type").DefaultValue.Replace(",", "','") &
                                                   "'.",
                                                   "Record", lineCounter + 1, "Transaction Type"), lineCounter + 1, True)
                        End If
                    End If
                End If


                If Not dr("IFSC Code").ToString.Trim = "" Then

                    ' The character check and the length check both run, and the lookup runs only
                    ' when the trimmed length is exactly 11.
                    If lo_re3.IsMatch(dr("IFSC Code").ToString) Then _
                        AddValidationError("IFSC Code", _PreviewTable.Columns("IFSC Code").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09060020"), "Record", lineCounter + 1,
                                                         "IFSC Code"), lineCounter + 1, True)

                    If dr("IFSC Code").ToString.Trim.Length <> 11 Then

                        AddValidationError("IFSC Code", _PreviewTable.Columns("IFSC Code").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09050040"), "Record", lineCounter + 1,
                                                         "IFSC Code",
                                                         "11"), lineCounter + 1, True)
                    Else

                        ' The lookup check for IFSC codes runs only when IFSSelection is 2.
                        If HelperModule.IFSSelection = 2 Then
                            If Not IsValidIFSCNew(dr("IFSC Code").ToString) Then
                                AddValidationError("IFSC Code", _PreviewTable.Columns("IFSC Code").Ordinal + 2,
                                                   String.Format(
                                                       "{0}: {1} Field: '{2}' is not a valid 'IFSC Code'.",
                                                       "Record", lineCounter + 1, "IFSC Code"), lineCounter + 1, True)
                            End If
                        End If
                    End If
                End If

                ' A blank Currency-D skips both the list check and the same-currency check, and
                ' ValidateMandatoryFields reports the blank.
                If Not dr("Currency-D").ToString = String.Empty Then
                    Dim isFound As Boolean = False
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency-D").DefaultValue) And
                       TblBankFields("Currency-D").DefaultValue.Length > 0 Then
                        If Array.IndexOf(TblBankFields("Currency-D").DefaultValue.Split(CChar(",")),
                                         dr("Currency-D").ToString) > -1 Then _
                            isFound = True
                        If Not isFound Then

                            Dim FT_err1 As New FileFormatError
                            FT_err1.ColumnName = "Currency-D"
                            FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Currency-D").Ordinal + 2
                            FT_err1.Description = String.Format(
                                "{0}: {1} Field: '{2}' is not a valid 'Currency'.", "Record", lineCounter + 1,
                                "Currency-D")
                            FT_err1.RecordNo = lineCounter + 1
                            _ValidationErrors.Add(FT_err1)
                            _ErrorAtMandatoryField = True

                        End If
                    End If

                    ' lc_TxnAmtCurr comes from the first row, so the first row always passes and
                    ' each differing row is reported on its own.
                    If Not dr("Currency-D").ToString.Equals(lc_TxnAmtCurr) Then
                        AddValidationError("Currency-D", _PreviewTable.Columns("Currency-D").Ordinal + 2,
                                           String.Format(
                                               "{0}: {1} Field: '{2}' Currency code must be same for all transactions.",
                                               "Record", lineCounter + 1, "Currency-D"), lineCounter + 1, True)
                    End If
                End If

                If dr("Transaction Amount") <> "" Then
                    ' A value that does not parse as a decimal is reported with the generic
                    ' non-numeric message and skips the sign and digit checks.
                    If Not Decimal.TryParse(dr("Transaction Amount"), co_TxnAmt) Then
                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09030020"), "Record", lineCounter + 1,
                                                         "Transaction Amount"), lineCounter + 1, True)
                    Else
                        ' For consolidated data the sign check is skipped here, and
                        ' ConversionValidation reports a non-positive amount for consolidated rows
                        ' instead.
                        If Not IsConsolidated And Val(dr("Transaction Amount").ToString) <= 0 Then _
                            AddValidationError("Transaction Amount",
                                               _PreviewTable.Columns("Transaction Amount").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09050080"), "Record",
                                                             lineCounter + 1, "Transaction Amount"), lineCounter + 1,
                                               False)

                        ' The digit limits apply only when the parsed value prints with a decimal
                        ' point. Three-decimal currencies allow 11 integer digits, and the rest
                        ' allow 12.
                        If co_TxnAmt.ToString.IndexOf(".") > 0 Then
                            Select Case dr("Currency-D").ToString
                                Case "BHD", "KWD", "OMR", "TND"
                                    ' The integer part is the text before the decimal point. For
                                    ' example, 123456789012.500 has 12 integer digits, so it fails
                                    ' for KWD but would pass for USD.
                                    If co_TxnAmt.ToString.Substring(0, co_TxnAmt.ToString.IndexOf(".")).Length > 11 Then _
                                        AddValidationError("Transaction Amount",
                                                           _PreviewTable.Columns("Transaction Amount").Ordinal + 2,
                                                           String.Format(MsgReader.GetString("E09050071"), "Record",
                                                                         lineCounter + 1, "Transaction Amount",
                                                                         "11"), lineCounter + 1, True)
                                Case Else
                                    If co_TxnAmt.ToString.Substring(0, co_TxnAmt.ToString.IndexOf(".")).Length > 12 Then _
                                        AddValidationError("Transaction Amount",
                                                           _PreviewTable.Columns("Transaction Amount").Ordinal + 2,
                                                           String.Format(MsgReader.GetString("E09050071"), "Record",
                                                                         lineCounter + 1, "Transaction Amount",
                                                                         "12"), lineCounter + 1, True)
                            End Select
                        End If
                    End If
                End If

                If Not dr("Beneficiary A/C No.").ToString.Trim = "" Then
                    ' Any space, hyphen or slash in the account number is reported by the
                    ' alphanumeric test.
                    If lo_re3.IsMatch(dr("Beneficiary A/C No.").ToString) Then _
                        AddValidationError("Beneficiary A/C No.",
                                           _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 2,
                                           String.Format(MsgReader.GetString("E09060020"), "Record",
                                                         lineCounter + 1, "Beneficiary A/C No."),
                                           lineCounter + 1, True)

                    ' BOOK and BOTH transfers need an account of exactly 8 characters.
                    If (dr("Transaction Type").ToString.ToUpper = "BOOK" Or
                        dr("Transaction Type").ToString.ToUpper = "BOTH") AndAlso
                       dr("Beneficiary A/C No.").ToString.Trim.Length <> 8 Then _
                        AddValidationError("Beneficiary A/C No.",
                                           _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 2,
                                           String.Format(
                                               "Record: {0} Field: '{1}' must be exactly '8' characters when 'Transaction Type' is 'BOOK' or 'BOTH'.",
                                               lineCounter + 1, "Beneficiary A/C No."), lineCounter + 1, True)
                End If

                If dr("Beneficiary Name").ToString.Trim <> "" Then
                    ' A leading ':', '-' or '/' is replaced by a space rather than removed, so the
                    ' field length stays the same.
                    If dr("Beneficiary Name").ToString.StartsWith(":") Or dr("Beneficiary Name").ToString.StartsWith("-") _
                        Or dr("Beneficiary Name").ToString.StartsWith("/") Then
                        dr("Beneficiary Name") = " " & dr("Beneficiary Name").ToString.Substring(1)
                    End If
                End If

                If dr("Beneficiary Address").ToString.Trim <> "" Then
                    If dr("Beneficiary Address").ToString.StartsWith(":") Or dr("Beneficiary Address").ToString.StartsWith("-") Or
                       dr("Beneficiary Address").ToString.StartsWith("/") Then
                        dr("Beneficiary Address") = " " & dr("Beneficiary Address").ToString.Substring(1)
                    End If
                End If

                ' A ':', '-' or '/' at the 36th character is also replaced by a space.
                If dr("Beneficiary Address").ToString.Length >= 36 Then
                    ' Substring(35, 1) is zero-based, so it reads the 36th character, and the text
                    ' before and after it is kept unchanged.
                    If dr("Beneficiary Address").ToString.Substring(35, 1) = "-" Or
                       dr("Beneficiary Address").ToString.Substring(35, 1) = ":" Or
                       dr("Beneficiary Address").ToString.Substring(35, 1) = "/" Then
                        dr("Beneficiary Address") =
                            dr("Beneficiary Address").ToString.Substring(0, 35) & " " &
                            dr("Beneficiary Address").ToString.Substring(36)
                    End If
                End If

                If dr("Beneficiary Email Address") <> "" Then
                    ' Two addresses at most: three items after splitting on either separator is an
                    ' error.
                    If dr("Beneficiary Email Address").ToString.Split(CChar(",")).Length > 2 Or
                        dr("Beneficiary Email Address").ToString.Split(CChar(";")).Length > 2 Then
                        AddValidationError("Beneficiary Email Address",
                                           _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 2,
                                           String.Format(
                                               "{0}: {1} Field: '{2}' allows maximum two email addresses.",
                                               "Record", lineCounter + 1, "Beneficiary Email Address"), lineCounter + 1,
                                           True)
                    End If

                    ' With more than one address, each part is checked on its own and the loop
                    ' stops at the first bad one, so a row reports this error at most once.
                    If dr("Beneficiary Email Address").ToString.Split(CChar(";")).Length > 1 Or dr("Beneficiary Email Address").ToString.Split(CChar(",")).Length > 1 Then
                        ' GenerateOutputFormat turns commas into semicolons, so splitting on ';'
                        ' covers both separators here.
                        For i As Integer = 0 To dr("Beneficiary Email Address").ToString.Split(CChar(";")).Length - 1
                            If Not regexEmail.IsMatch(dr("Beneficiary Email Address").ToString.Split(CChar(";"))(i).Trim) OrElse dr("Beneficiary Email Address").ToString.Split(CChar(";"))(i).IndexOf("@@") > 0 Then
                                AddValidationError("Beneficiary Email Address",
                                                   _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 2,
                                                   String.Format(MsgReader.GetString("E09030022"),
                                                                 "Record", lineCounter + 1, "Beneficiary Email Address"),
                                                   lineCounter + 1, True)
                                Exit For
                            Else
                                If Not regexEmail.IsMatch(dr("Beneficiary Email Address").ToString.Split(CChar(";"))(i).Trim) OrElse dr("Beneficiary Email Address").ToString.Split(CChar(";"))(i).IndexOf("..") > 0 Then
                                    AddValidationError("Beneficiary Email Address",
                                                   _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 2,
                                                   String.Format(MsgReader.GetString("E09030022"),
                                                                 "Record", lineCounter + 1, "Beneficiary Email Address"),
                                                   lineCounter + 1, True)
                                    Exit For
                                End If
                            End If
                        Next

                    Else
                        ' A single address gets the same tests at once: the pattern, no doubled at
                        ' sign and no doubled dot.
                        If Not regexEmail.IsMatch(dr("Beneficiary Email Address").ToString.Trim) OrElse dr("Beneficiary Email Address").ToString.IndexOf("@@") > 0 OrElse dr("Beneficiary Email Address").ToString.IndexOf("..") > 0 Then
                            AddValidationError("Beneficiary Email Address",
                                               _PreviewTable.Columns("Beneficiary Email Address").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030022"),
                                                             "Record", lineCounter + 1,
                                                             "Beneficiary Email Address"), lineCounter + 1, True)
                        End If
                    End If


                End If

                If dr("Customer Reference").ToString.Trim <> "" Then
                    If dr("Customer Reference").ToString.StartsWith(":") Or dr("Customer Reference").ToString.StartsWith("-") Or
                       dr("Customer Reference").ToString.StartsWith("/") Then
                        dr("Customer Reference") = " " & dr("Customer Reference").ToString.Substring(1)
                    End If
                End If

                ' When a list is configured, the OUR default from GenerateOutputFormat must be in
                ' it for rows with a blank charge bearer to pass.
                If dr("Commission Charge To").ToString <> String.Empty Then

                    Dim isFound As Boolean = False

                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Commission Charge To").DefaultValue) And
                       TblBankFields("Commission Charge To").DefaultValue.Length > 0 Then
                        If Array.IndexOf(TblBankFields("Commission Charge To").DefaultValue.Split(CChar(",")),
                                         dr("Commission Charge To").ToString) > -1 Then _
                            isFound = True
                        If Not isFound Then

                            Dim FT_err1 As New FileFormatError
                            FT_err1.ColumnName = "Commission Charge To"
                            FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Commission Charge To").Ordinal + 2
                            FT_err1.Description = String.Format(
                                "{0}: {1} Field: '{2}' is not a valid '{2}'.", "Record",
                                lineCounter + 1, "Commission Charge To")
                            FT_err1.RecordNo = lineCounter + 1
                            _ValidationErrors.Add(FT_err1)
                            _ErrorAtMandatoryField = True

                        End If
                    End If

                End If

                ' Branch Code must be digits only. The list check below then compares the exact
                ' text, so leading zeros matter.
                If lo_re2.IsMatch(dr("Branch Code").ToString) Then _
                    AddValidationError("Branch Code", _PreviewTable.Columns("Branch Code").Ordinal + 2,
                                       String.Format(MsgReader.GetString("E09030020"), "Record", lineCounter + 1,
                                                     "Branch Code"), lineCounter + 1, True)

                If Not dr("Branch Code").ToString = String.Empty Then

                    Dim isFound As Boolean = False

                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Branch Code").DefaultValue) And
                       TblBankFields("Branch Code").DefaultValue.Length > 0 Then
                        If Array.IndexOf(TblBankFields("Branch Code").DefaultValue.Split(CChar(",")),
                                         dr("Branch Code").ToString) > -1 Then _
                            isFound = True
                        If Not isFound Then

                            Dim FT_err1 As New FileFormatError
                            FT_err1.ColumnName = "Branch Code"
                            FT_err1.ColumnOrdinalNo = _PreviewTable.Columns("Branch Code").Ordinal + 2
                            FT_err1.Description = String.Format(
                                "{0}: {1} Field: '{2}' is not a valid '{2}'.", "Record",
                                lineCounter + 1, "Branch Code")
                            FT_err1.RecordNo = lineCounter + 1
                            _ValidationErrors.Add(FT_err1)
                            _ErrorAtMandatoryField = True

                        End If
                    End If
                End If

                Dim re As Regex = New Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)

                ' On rows after the first, header fields are skipped entirely, the cleaning below
                ' included.
                For Each key As String In TblBankFields.Keys
                    ' Header fields are checked only on the first row, where their values are
                    ' kept, so each header error is reported once.
                    If lineCounter > 0 AndAlso TblBankFields(key).Header Then Continue For
                    Select Case key.ToUpper
                        Case "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY NAME", "BENEFICIARY ADDRESS",
                            "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY",
                            "INVOICE DESCRIPTION", "INVOICE NO", "RESERVE 1-I", "RESERVE 2-I"
                            dr(key) = re.Replace(dr(key).ToString, " ")
                    End Select
                    Select Case key.ToUpper
                        Case "BENEFICIARY NAME", "BENEFICIARY BANK NAME", "BENEFICIARY BRANCH NAME", "BENEFICIARY ADDRESS",
                            "CUSTOMER REFERENCE", "PURPOSE OF REMITTANCE", "MESSAGE TO BENEFICIARY", "CONSOLIDATE FIELD",
                            "HOLIDAYS URL", "IFSC CODE URL"
                            ' Remove Non Printable Characters
                            If HelperModule.ContainsNonPrintableChar(dr(key).ToString.Trim) Then _
                                dr(key) = HelperModule.ReplacePrintableChar(dr(key).ToString)
                        ' Fields not in the list above are not cleaned. Non-printable characters
                        ' in them block the conversion instead.
                        Case Else
                            ' Raise Error
                            If HelperModule.ContainsNonPrintableChar(dr(key).ToString.Trim) Then
                                ' Header fields get record number 0 and detail fields the 1-based
                                ' row number.
                                Dim FT_err1 As New FileFormatError
                                FT_err1.ColumnName = key
                                FT_err1.ColumnOrdinalNo = _PreviewTable.Columns(key).Ordinal + 2

                                If TblBankFields(key).Header Then
                                    FT_err1.Description = String.Format(
                                        "Header: {0} Field: '{1}' contains non-single byte characters.", "", key)
                                    FT_err1.RecordNo = 0
                                Else
                                    FT_err1.Description = String.Format(
                                        "Record: {0} Field: '{1}' contains non-single byte characters.",
                                                        lineCounter + 1,
                                        key)
                                    FT_err1.RecordNo = lineCounter + 1
                                End If

                                _ValidationErrors.Add(FT_err1)

                                _ErrorAtMandatoryField = True
                            End If
                    End Select
                Next

                ' Zero is tested as the text 0, so 0.00 counts as an invoice figure and triggers
                ' the invoice checks and the two-line count.
                If Not (dr("Invoice Amount").ToString.Trim = "" Or dr("Invoice Amount").ToString.Trim = "0") OrElse Not (
                       dr("TDS Amount").ToString.Trim = "" Or dr("TDS Amount").ToString.Trim = "0") OrElse Not (
                       dr("Discount Amount").ToString.Trim = "" Or dr("Discount Amount").ToString.Trim = "0") OrElse Not (
                       dr("Net Amount").ToString.Trim = "" Or dr("Net Amount").ToString.Trim = "0") Then

                    If Not IsConsolidated Then
                        ' A row with an invoice writes a detail line and an invoice line.
                        _OutputFileLineCount += 2
                    End If

                    ' The invoice date is optional, but when given it must match the DateFormat
                    ' configured for Invoice Date.
                    If dr("Invoice Date").ToString.Trim <> "" Then
                        If Not IsDateDataType(dr("Invoice Date").ToString, TblBankFields("Invoice Date").DateFormat,
                                              False) Then
                            AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 2,
                                               String.Format(MsgReader.GetString("E09030060"), "Record",
                                                             lineCounter + 1, "Invoice Date",
                                                             TblBankFields("Invoice Date").DateFormat), lineCounter + 1,
                                               True)
                        End If
                    End If

                    For Each ci_UpdateAmt In New String() {"Invoice Amount", "TDS Amount", "Discount Amount",
                                                           "Net Amount"}
                        ' Blank figures are skipped, so an invoice that carries only an Invoice
                        ' Amount still validates.
                        If dr(ci_UpdateAmt) <> "" Then

                            If Decimal.TryParse(dr(ci_UpdateAmt), co_NetAmt) = False Then

                                AddValidationError(ci_UpdateAmt, _PreviewTable.Columns(ci_UpdateAmt).Ordinal + 2,
                                                   String.Format(MsgReader.GetString("E09030020"), "Record",
                                                                 lineCounter + 1, ci_UpdateAmt), lineCounter + 1, True)

                            Else

                                ' The limits apply only when the parsed value prints with a
                                ' decimal point, so a whole number such as 1000 skips both.
                                If co_NetAmt.ToString.IndexOf(".") > 0 Then
                                    Dim isAmount_Valid As Boolean = True
                                    If co_NetAmt.ToString.Substring(0, co_NetAmt.ToString.IndexOf(".")).Length > 12 Then
                                        AddValidationError(ci_UpdateAmt,
                                                           _PreviewTable.Columns(ci_UpdateAmt).Ordinal + 2,
                                                           String.Format(MsgReader.GetString("E09050071"), "Record",
                                                                         lineCounter + 1, ci_UpdateAmt, "12"),
                                                           lineCounter + 1, True)
                                        isAmount_Valid = False
                                    End If

                                    ' Invoice amounts allow at most 12 integer digits and 2
                                    ' decimals.
                                    If co_NetAmt.ToString.Substring(co_NetAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                                        AddValidationError(ci_UpdateAmt,
                                                           _PreviewTable.Columns(ci_UpdateAmt).Ordinal + 2,
                                                           String.Format(MsgReader.GetString("E09050070"), "Record",
                                                                         lineCounter + 1, ci_UpdateAmt), lineCounter + 1,
                                                           True)
                                        isAmount_Valid = False
                                    End If

                                    If ci_UpdateAmt = "Net Amount" Then

                                        ' Net amounts that passed the digit checks are summed per
                                        ' GROUP_INDEX so they can be compared with the group's
                                        ' transaction amount below.
                                        If isAmount_Valid AndAlso lo_dtGrpRecAmount IsNot Nothing Then
                                            ' GROUP_INDEX is compared as text, so the zero-padded
                                            ' values written by GenerateConsolidatedData must
                                            ' match exactly.
                                            Dim arrGrpTotalNetAmount As DataRow() =
                                                    lo_dtGrpRecAmount.Select("GROUP_INDEX = '" & dr("GROUP_INDEX") &
                                                                             "'")

                                            If arrGrpTotalNetAmount IsNot Nothing AndAlso arrGrpTotalNetAmount.Length > 0 Then

                                                ' Net amounts of every row in a group accumulate
                                                ' here. For example, invoice rows of 500.00 and
                                                ' 350.00 in group 0000000001 give 850.00.
                                                arrGrpTotalNetAmount(0)("TOTAL_NET_AMOUNT") =
                                                    CDec(arrGrpTotalNetAmount(0)("TOTAL_NET_AMOUNT")) + co_NetAmt
                                            Else
                                                Dim drGrpAmt As DataRow = lo_dtGrpRecAmount.NewRow()

                                                drGrpAmt("GROUP_INDEX") = dr("GROUP_INDEX")
                                                drGrpAmt("TOTAL_NET_AMOUNT") = co_NetAmt

                                                lo_dtGrpRecAmount.Rows.Add(drGrpAmt)
                                            End If

                                            arrGrpTotalNetAmount = Nothing
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' Without grouping, each row's transaction amount must equal its own Net
                    ' Amount. Mapping "Group Sequence No" removes this check.
                    If Not IsConsolidated AndAlso
                       TblBankFields("Group Sequence No").MappedFields = "" AndAlso
                       (Decimal.TryParse(dr("Transaction Amount"), co_TxnAmt) And
                        Decimal.TryParse(dr("Net Amount"), co_NetAmt)) AndAlso
                       co_TxnAmt <> co_NetAmt Then
                        ' For example, a row with a Transaction Amount of 900.00 and a Net Amount
                        ' of 850.00 is reported. Both values must parse, or no comparison is made.
                        AddValidationError(
                            "Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2,
                            String.Format(
                                "Record: {0} Field: '{1}' must be equal to 'Net Amount'. Please correct the Amounts or Override 'Transaction Amount' during Conversion.",
                                lineCounter + 1, "Transaction Amount"), lineCounter + 1, False)

                    End If
                ElseIf Not IsConsolidated Then
                    ' A row without invoice figures writes only its detail line.
                    _OutputFileLineCount += 1
                End If

                lineCounter += 1

            Next

            HelperModule.DisposeXMLValidationData()

            ' The comparison pass runs only when at least one group has collected a valid net
            ' total.
            If lo_dtGrpRecAmount IsNot Nothing AndAlso lo_dtGrpRecAmount.Rows.Count > 0 Then
                If Not _PreviewTable.Columns.Contains("TOTAL_NET_AMOUNT") Then
                    _PreviewTable.Columns.Add("TOTAL_NET_AMOUNT")
                End If

                lineCounter = 0
                Dim arrGrpTotalNetAmount As DataRow()

                For Each dr As DataRow In _PreviewTable.Rows

                    arrGrpTotalNetAmount =
                            lo_dtGrpRecAmount.Select("GROUP_INDEX = '" & dr("GROUP_INDEX") &
                                                     "'")

                    If arrGrpTotalNetAmount IsNot Nothing AndAlso
                       arrGrpTotalNetAmount.Length > 0 Then

                        ' Every row of a group receives the same total, so a mismatching group is
                        ' reported once for each of its rows.
                        dr("TOTAL_NET_AMOUNT") = arrGrpTotalNetAmount(0)("TOTAL_NET_AMOUNT")
                    End If

                    ' In a consolidated group, the transaction amount already holds the group
                    ' total, so it must equal the sum of the group's net amounts.
                    If Decimal.TryParse(dr("Transaction Amount"), co_TxnAmt) And
                       Decimal.TryParse(dr("TOTAL_NET_AMOUNT").ToString, co_NetAmt) AndAlso
                       co_TxnAmt <> co_NetAmt Then

                        ' Rows whose group collected no valid net total keep an empty
                        ' TOTAL_NET_AMOUNT, which fails to parse and skips the comparison.
                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 2,
                                       String.Format(
                                           "Record: {0} Field: '{1}' must be equal to the Total 'Net Amount'. Please correct the Amounts or Override 'Transaction Amount' during Conversion.",
                                           lineCounter + 1, "Transaction Amount"), lineCounter + 1, False)

                    End If

                    lineCounter += 1
                Next

                arrGrpTotalNetAmount = Nothing
            End If

        Catch ex As Exception
            Throw New Exception("Error on validating Records: " & ex.Message.ToString)

        Finally
            ' The scratch totals table is disposed whether or not validation threw.
            If lo_dtGrpRecAmount IsNot Nothing Then
                lo_dtGrpRecAmount.Dispose()
            End If
            lo_dtGrpRecAmount = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Compares every mapped field of every row with its configured DataLength and skips the
    ''' columns in the header block. Each overlong value is reported with its 1-based row number.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim ln_Line As Integer = 0
        Try

            For Each dr As DataRow In _PreviewTable.Rows

                For Each key As String In TblBankFields.Keys
                    ' Columns before ordinal 14 are not length-checked here. GenerateHeader checks
                    ' the lengths of fields flagged as Header.
                    If _PreviewTable.Columns(key).Ordinal < 14 Then Continue For
                    ' Length is measured on the stored text as it stands, spaces included.
                    If dr(key).ToString.Length > TblBankFields(key).DataLength.Value Then
                        Dim FT_err1 As New FileFormatError
                        FT_err1.ColumnName = key
                        FT_err1.ColumnOrdinalNo = _PreviewTable.Columns(key).Ordinal + 2
                        FT_err1.Description = String.Format(MsgReader.GetString("E09020050"), "Record", ln_Line + 1, key,
                                                            TblBankFields(key).DataLength.Value)
                        FT_err1.RecordNo = ln_Line + 1
                        _ValidationErrors.Add(FT_err1)
                        ' Fields that can be auto-trimmed still report an overlong value, but they
                        ' do not block the conversion.
                        If Not IsAutoTrimmable(key) Then
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Next
                ln_Line += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reports blank required fields: five header fields checked on the first row only, and ten
    ''' detail fields checked on every row.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Dim ln_Line As Integer = 0
        Try
            ' Header fields are required only on the first row, and detail fields on every row.
            Dim lc_Header As String() = {"Customer ID", "Settlement A/C No.", "Value Date", "Currency-H",
                                         "Confidential Flag"}
            For Each ci_Header As String In lc_Header
                If HelperModule.IsNothingOrEmptyString(_PreviewTable.Rows(0)(ci_Header).ToString) Then
                    AddValidationError(ci_Header, _PreviewTable.Columns(ci_Header).Ordinal + 1,
                                       String.Format(MsgReader.GetString("E09030160"), "Header", "", ci_Header), 0,
                                       True)
                End If
            Next

            For Each dr As DataRow In _PreviewTable.Rows
                ' Commission Charge To and Entry Number pass here once GenerateOutputFormat has
                ' run, because it fills a blank charge bearer with OUR and generates the entry
                ' number.
                Dim lc_Detail As String() = {"Entry Number", "Transaction Type", "IFSC Code", "Currency-D",
                                             "Transaction Amount", "Beneficiary A/C No.", "Beneficiary Name",
                                             "Beneficiary Address",
                                             "Commission Charge To", "Branch Code"}
                For Each ci_detail As String In lc_Detail
                    If HelperModule.IsNothingOrEmptyString(dr(ci_detail).ToString) Then
                        AddValidationError(ci_detail, _PreviewTable.Columns(ci_detail).Ordinal + 1,
                                           String.Format(MsgReader.GetString("E09030160"), "Record", ln_Line + 1,
                                                         ci_detail), ln_Line + 1,
                                           True)
                    End If
                Next
                ln_Line += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Final amount checks that decide whether the conversion may proceed. Rows whose amount does
    ''' not parse are skipped here, because Validate reports unparseable amounts.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amount As Decimal = 0

        Dim ln_Line As Integer = 0

        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), amount) Then
                ' A non-positive amount gives a visible error only for consolidated data.
                ' Otherwise it only blocks the conversion.
                If IsConsolidated Then
                    If amount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1,
                                           String.Format(MsgReader.GetString("E09050082"), "Record", ln_Line + 1,
                                                         _amountFieldName), ln_Line + 1, True)
                    End If
                Else
                    If amount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' An amount longer than its DataLength blocks the conversion without adding an
                ' error of its own.
                If dr(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            ln_Line += 1
        Next
    End Sub


    ''' <summary>
    ''' Runs GnuPG on one file and waits for it to finish. The command line reads --homedir, the key
    ''' folder, --output, the output path, then -er with the recipient, --always-trust, --armor and
    ''' the input path; -er combines encrypt and recipient. All three paths are quoted, so spaces in
    ''' them are allowed. GenerateFile passes GnuPG147 as GiroGPG, so the key folder is the folder
    ''' that holds that program.
    ''' </summary>
    Private Sub EncryptConfOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        ' The key directory is the folder of the path passed in. The process started is GnuPG147.
        Dim Temp_GiroGPG As String = System.IO.Path.GetDirectoryName(GiroGPG)

        Dim Temp_argOutputFile As String = argOutputFile
        Dim Temp_argInputFile As String = argInputFile

        'Argument Initialization
        Dim gpgExecArgs As String

        ' This encrypts to the recipient key for confidential files. --armor produces ASCII
        ' output, and --always-trust skips the key trust check.
        gpgExecArgs = " --output " & """" & Temp_argOutputFile & """" & " -er OmakaseIndiaConfidentialNew --always-trust" _
                      & " --armor " & """" & Temp_argInputFile & """"


        gpgExecArgs = "--homedir " & """" & Temp_GiroGPG & """" & gpgExecArgs

        Dim gpgProcess As Process = Process.Start(GnuPG147, gpgExecArgs)
        ' WaitForExit has no timeout, so the conversion blocks until GnuPG finishes, and ExitCode
        ' is read only after that.
        gpgProcess.WaitForExit()

        ' A non-zero exit code from GnuPG is treated as a failed encryption.
        If (gpgProcess.ExitCode <> 0) Then
            gpgProcess.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        gpgProcess.Close()
        gpgProcess.Dispose()
    End Sub

    ''' <summary>
    ''' The same command as EncryptConfOutput except for the recipient key name. GenerateFile picks
    ''' this method when Confidential Flag is 0.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        Dim Temp_GiroGPG As String = System.IO.Path.GetDirectoryName(GiroGPG)

        Dim Temp_argOutputFile As String = argOutputFile
        Dim Temp_argInputFile As String = argInputFile

        'Argument Initialization
        Dim gpgExecArgs As String

        ' This encrypts to the recipient key for non-confidential files, with the same options as
        ' EncryptConfOutput.
        gpgExecArgs = " --output " & """" & Temp_argOutputFile & """" & " -er OmakaseIndiaNew --always-trust" _
                      & " --armor " & """" & Temp_argInputFile & """"


        gpgExecArgs = "--homedir " & """" & Temp_GiroGPG & """" & gpgExecArgs

        Dim gpgProcess As Process = Process.Start(GnuPG147, gpgExecArgs)
        gpgProcess.WaitForExit()

        ' A non-zero exit code is raised as an exception, and the Finally block in GenerateFile
        ' still deletes the temporary plain-text file.
        If (gpgProcess.ExitCode <> 0) Then
            gpgProcess.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        gpgProcess.Close()
        gpgProcess.Dispose()
    End Sub

    ''' <summary>
    ''' Merges rows that share the values of the group-by fields into groups, numbered in order of
    ''' first appearance. Each key splits into a group of invoice rows, which keeps one output row
    ''' per invoice each carrying the summed amount, and a group of plain rows, which collapses into
    ''' one row. Reference fields collect the group's values joined by commas behind their append
    ''' text. The merged table replaces _PreviewTable and the header count and total are reset.
    ''' Unless called from GenerateOutputFormat, cleaning and validation are then rerun.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As Generic.List(Of String),
                                                  ByVal ReferenceFields As Generic.List(Of String),
                                                  ByVal AppendText As Generic.List(Of String))
        ' With no keys nothing changes, and IsConsolidated keeps its current value.
        If GroupByFields.Count = 0 Then Exit Sub

        ' The previous run's key list, kept so that an unchanged list can be detected further
        ' down.
        Dim holdingGroupBy As String = Me._groupbyFieldList

        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' When "Consolidate Field" is the only grouping key and is blank in every row, there is
        ' nothing to merge, so the data is left unconsolidated.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim isConsFound As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If Not row("Consolidate Field").ToString.Trim = String.Empty Then
                    isConsFound = True
                    Exit For
                End If
            Next
            If isConsFound = False Then
                Me.IsConsolidated = False
                Return
            End If
        End If

        ' The same test for the two-key case, where a single non-blank value in either field is
        ' enough to go ahead.
        If GroupByFields.Count = 2 And GroupByFields.Contains("Consolidate Field") And GroupByFields.Contains("Group Sequence No") Then
            Dim isConsFound As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If Not row("Consolidate Field").ToString.Trim = String.Empty Then
                    isConsFound = True
                    Exit For
                End If
                If Not row("Group Sequence No").ToString.Trim = String.Empty Then
                    isConsFound = True
                    Exit For
                End If
            Next
            If isConsFound = False Then
                Me.IsConsolidated = False
                Return
            End If
        End If

        If GroupByFields.Contains("Group Sequence No") Then
            If Not TblBankFields("Group Sequence No").MappedFields = "" Then
                ' With "Group Sequence No" mapped, every row must carry a sequence number, or rows
                ' would merge into a blank group.
                If _PreviewTable.Select("TRIM([Group Sequence No]) = ''").Length > 0 Then
                    Throw New MagicException("Group Sequence No must not be empty.")
                End If
            End If
        End If

        ' The upper bound is Count - 1, and the zero-count guard keeps the array at a single slot.
        Dim groupByFieldArray(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        ' Column 0 of each row holds the append text and column 1 the field name. With no
        ' reference fields a single empty slot remains, and its blank name keeps every reference
        ' loop below from doing anything.
        Dim referenceFieldArray(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
        referenceFieldArray(0, 0) = ""
        referenceFieldArray(0, 1) = ""
        ' Rebuilt as quoted names joined by a comma and a space; for example, keys A and B give
        ' 'A', 'B'.
        Me._groupbyFieldList = ""

        For i As Integer = 0 To GroupByFields.Count - 1
            groupByFieldArray(i) = GroupByFields.Item(i)
            If Me._groupbyFieldList <> "" Then Me._groupbyFieldList += ", "
            Me._groupbyFieldList += "'" & GroupByFields.Item(i) & "'"
        Next

        ' Consolidation runs only when the group-by list differs from the previous run. Calling
        ' this again with the same fields leaves the data unchanged.
        If holdingGroupBy <> Me._groupbyFieldList Then
            ' AppendText is paired with ReferenceFields by position, and a reference field without
            ' matching append text gets an empty prefix.
            For i As Integer = 0 To ReferenceFields.Count - 1
                If i < AppendText.Count Then
                    referenceFieldArray(i, 0) = CStr(AppendText.Item(i))
                Else
                    referenceFieldArray(i, 0) = ""
                End If

                referenceFieldArray(i, 1) = CStr(ReferenceFields.Item(i))
            Next

            Dim filterCriteria As String = String.Empty
            ' Distinct filter strings, one for each group key, kept in first-seen order.
            Dim lstFilter As New List(Of String)
            ' grpKey has indexes 0 to 16, which allows at most 17 reference fields.
            Dim grpKey(16) As String

            Dim lineNumber As Integer = 0
            ' Group counter shared by invoice and plain groups. It supplies GROUP_INDEX, the Entry
            ' Number and the header record count.
            Dim ln_GrpNo As Integer = 0
            Dim arrRows As DataRow()

            ' Clone copies the columns but no rows, so merged rows can be added with the same
            ' schema.
            _consolidatedData = _PreviewTable.Clone
            If Not _consolidatedData.Columns.Contains("GROUP_INDEX") Then
                _consolidatedData.Columns.Add("GROUP_INDEX")
            End If

            ' _consolidatedData is a clone of _PreviewTable, so this really tests whether the
            ' preview table already has the column.
            If Not _consolidatedData.Columns.Contains("GRP_ORDER") Then
                _PreviewTable.Columns.Add("GRP_ORDER")
            End If


            If Not _consolidatedData.Columns.Contains("WITH_INVOICE") Then
                ' Added to _PreviewTable rather than the clone, so that the Select calls below can
                ' filter on it. A clone taken before this point does not have these two columns.
                _PreviewTable.Columns.Add("WITH_INVOICE")
            End If

            For Each row As DataRow In _PreviewTable.Rows
                lineNumber += 1

                If row("Transaction Amount") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", lineNumber,
                                                       "Transaction Amount"))

                End If

                Dim lc_Txn_Amt As String = row("Transaction Amount").ToString

                Dim co_TxnAmt As Decimal = 0

                ' One unparseable amount aborts the whole consolidation before any groups are
                ' built.
                If Not Decimal.TryParse(lc_Txn_Amt, co_TxnAmt) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", lineNumber,
                                                       "Transaction Amount"))
                Else
                    ' Rows with an invoice and rows without one are selected separately below. The
                    ' same key values can therefore produce two groups: one with invoice lines and
                    ' one without.
                    If row("Invoice Amount").ToString.Trim <> "" Or row("Net Amount").ToString.Trim <> "" Then
                        row("WITH_INVOICE") = "YES"
                    Else
                        row("WITH_INVOICE") = "NO"
                    End If

                    ' The line number is padded to 10 digits so that sorting on GRP_ORDER as text
                    ' follows the input order.
                    row("GRP_ORDER") = CStr(lineNumber).PadLeft(10, "0")
                End If

            Next

            Try

                For i As Integer = 0 To groupByFieldArray.GetUpperBound(0)
                    ' Each key is rewritten in the spelling TblBankFields uses, so the filters and
                    ' row lookups below use the configured name.
                    If groupByFieldArray(i).Trim.Length() Then
                        For Each key As String In TblBankFields.Keys
                            If key.ToUpper = groupByFieldArray(i).ToUpper Then groupByFieldArray(i) = key
                        Next
                    End If
                Next

                For Each row As DataRow In _PreviewTable.Rows
                    ' The "1=1" seed makes it possible to prefix every condition with AND. The
                    ' seed is then stripped. For example, one key gives "[Customer Reference] =
                    ' 'ABC'".
                    filterCriteria = "1=1"
                    For Each col As String In groupByFieldArray
                        If Not HelperModule.IsNothingOrEmptyString(col) Then
                            ' Each value is escaped for single quotes and each column name for
                            ' DataTable filter syntax, so a value containing an apostrophe still
                            ' forms a valid filter.
                            filterCriteria = String.Format("{0} AND {1} = '{2}'", filterCriteria,
                                                           HelperModule.EscapeSpecialCharsForColumnName(col),
                                                           HelperModule.EscapeSingleQuote(row(col).ToString))
                        End If
                    Next
                    filterCriteria = filterCriteria.Replace("1=1 AND ", "")
                    filterCriteria = filterCriteria.Replace("1=1", "")
                    ' Filters are kept distinct and in order of first appearance, so groups come
                    ' out in the order their first row appears in the input.
                    If filterCriteria <> "" AndAlso lstFilter.IndexOf(filterCriteria) = -1 Then
                        lstFilter.Add(filterCriteria)
                    End If
                Next


                For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                    ' Reference field names get the same case-insensitive rewrite to their
                    ' configured spelling.
                    If referenceFieldArray(i, 1).Trim.Length() Then
                        For Each key As String In TblBankFields.Keys
                            If key.ToUpper = referenceFieldArray(i, 1).ToUpper Then referenceFieldArray(i, 1) = key
                        Next
                    End If
                Next


                ' Sum of every group's total, which becomes the header Total Amount.
                Dim Holdamount As Decimal = 0

                ln_GrpNo = 0

                ' The line count starts at 1 for the header line.
                _OutputFileLineCount = 1

                For Each Filter As String In lstFilter
                    ' Rows are taken in input order, so arrRows(0) is the earliest row of the
                    ' group. Its non-invoice fields become the group's fields.
                    arrRows = _PreviewTable.Select(Filter & " AND WITH_INVOICE = 'YES'", "GRP_ORDER ASC")

                    If arrRows.Length > 0 Then

                        ' The counter rises before each non-empty selection, so a key with both
                        ' invoice and plain rows yields two consecutive group numbers, with the
                        ' invoice group first.
                        ln_GrpNo += 1

                        ' The line count adds one detail line per group, then one invoice line per
                        ' row inside the loop below.
                        _OutputFileLineCount += 1

                        ' Each reference value list starts again from its append text for every
                        ' group.
                        For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                            If referenceFieldArray(i, 1).Trim.Length > 0 Then
                                grpKey(i) = referenceFieldArray(i, 0).ToString()
                            End If
                        Next

                        Dim lc_TotalAmount As Decimal = 0
                        Dim lc_CurrGrpSeqNo As String = ""

                        For Each dr As DataRow In arrRows
                            ' The sign is flipped in the source row itself before it is summed, so
                            ' the group total uses the flipped value.
                            If _isNegativePaymentOption Then dr(_amountFieldName) = Convert.ToDecimal(dr(_amountFieldName).ToString) * -1

                            If Not TblBankFields("Group Sequence No").MappedFields = "" Then
                                ' On the preview pass, an amount is added only when "Group
                                ' Sequence No" changes from the previous row. Consecutive rows
                                ' sharing a sequence number are counted once.
                                If _PreviewGroupSequence Then
                                    If Not lc_CurrGrpSeqNo = dr("Group Sequence No").ToString Then
                                        lc_TotalAmount += Convert.ToDecimal(dr(_amountFieldName).ToString)
                                        lc_CurrGrpSeqNo = dr("Group Sequence No").ToString
                                    End If
                                Else
                                    ' On a later pass, rows that already belong to an earlier
                                    ' group carry the same group total. Counting once per run of
                                    ' GROUP_INDEX stops that total from being added again for
                                    ' every invoice row.
                                    If _PreviewTable.Columns.Contains("GROUP_INDEX") Then
                                        If Not lc_CurrGrpSeqNo = dr("GROUP_INDEX").ToString Then
                                            lc_TotalAmount += Convert.ToDecimal(dr(_amountFieldName).ToString)
                                            lc_CurrGrpSeqNo = dr("GROUP_INDEX").ToString
                                        End If
                                    Else
                                        lc_TotalAmount += Convert.ToDecimal(dr(_amountFieldName).ToString)
                                    End If
                                End If
                            Else
                                lc_TotalAmount += Convert.ToDecimal(dr(_amountFieldName).ToString)
                            End If

                            For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                                If referenceFieldArray(i, 1).Trim.Length > 0 Then
                                    ' Values are collected from every row, duplicates and blanks
                                    ' included. For example, three rows holding A, A and B give
                                    ' A,A,B.
                                    grpKey(i) = grpKey(i) & dr(referenceFieldArray(i, 1).ToString()) & ","
                                End If
                            Next
                        Next

                        Dim iCount As Integer = 0

                        ' An invoice group produces one output row per source row. Each output row
                        ' carries the group total, the first row's detail fields and its own
                        ' invoice fields.
                        For j As Integer = 0 To arrRows.Length - 1
                            _OutputFileLineCount += 1

                            Dim drRow As DataRow = _consolidatedData.NewRow()
                            ' Each invoice output row repeats the group total in the amount
                            ' column.
                            drRow(_amountFieldName) = lc_TotalAmount.ToString()

                            For Each key As String In TblBankFields.Keys
                                If Not key = _amountFieldName Then
                                    ' Fields whose configured Detail is INVOICE come from the row
                                    ' being copied, and all other fields from the group's first
                                    ' row. The comparison ignores case.
                                    If TblBankFields(key).Detail.ToUpper() <> "INVOICE" Then
                                        drRow(key) = arrRows(0)(key)
                                    Else
                                        drRow(key) = arrRows(j)(key)
                                    End If
                                End If
                            Next
                            iCount += 1

                            ' Invoice numbering restarts within each group. For example, three
                            ' rows give I0001, I0002 and I0003.
                            drRow("Invoice Sequence No") = "I" & iCount.ToString.PadLeft(4, "0")
                            drRow("GROUP_INDEX") = ln_GrpNo.ToString.PadLeft(10, "0")
                            ' All rows of a group share one Entry Number and one GROUP_INDEX,
                            ' which GenerateFile uses to write a single detail line per group.
                            drRow("Entry Number") = ln_GrpNo.ToString("0000#")

                            For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                                If referenceFieldArray(i, 1).Trim.Length > 0 Then
                                    ' This drops the trailing comma. For example, append text
                                    ' "REF:" with values A and B gives "REF:A,B".
                                    drRow(referenceFieldArray(i, 1)) = grpKey(i).Substring(0, grpKey(i).Length - 1)
                                End If
                            Next

                            _consolidatedData.Rows.Add(drRow)
                        Next

                        ' The group total is added once, not once per invoice row.
                        Holdamount += lc_TotalAmount
                    End If

                    arrRows = _PreviewTable.Select(Filter & " AND WITH_INVOICE = 'NO'", "GRP_ORDER ASC")

                    If arrRows.Length > 0 Then

                        ln_GrpNo += 1

                        _OutputFileLineCount += 1

                        For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                            If referenceFieldArray(i, 1).Trim.Length > 0 Then
                                grpKey(i) = referenceFieldArray(i, 0).ToString()
                            End If
                        Next

                        Dim lc_TotalAmount As Decimal = 0

                        For Each dr As DataRow In arrRows
                            ' Negation here also changes the source rows, and those rows are
                            ' cleared when _PreviewTable is replaced below.
                            If _isNegativePaymentOption Then dr(_amountFieldName) = Convert.ToDecimal(dr(_amountFieldName).ToString) * -1
                            lc_TotalAmount += Convert.ToDecimal(dr(_amountFieldName).ToString)

                            For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                                If referenceFieldArray(i, 1).Trim.Length > 0 Then
                                    grpKey(i) = grpKey(i) & dr(referenceFieldArray(i, 1).ToString()) & ","
                                End If
                            Next
                        Next

                        ' A group without invoices collapses into a single row that carries the
                        ' summed amount.
                        Dim drRow As DataRow = _consolidatedData.NewRow()
                        drRow(_amountFieldName) = lc_TotalAmount.ToString()

                        For Each key As String In TblBankFields.Keys
                            ' Every field except the amount comes from the first row. In this
                            ' selection Invoice Amount and Net Amount are blank.
                            If Not key = _amountFieldName Then drRow(key) = arrRows(0)(key)
                        Next
                        drRow("GROUP_INDEX") = ln_GrpNo.ToString.PadLeft(10, "0")
                        drRow("Entry Number") = ln_GrpNo.ToString("0000#")

                        For i As Integer = 0 To referenceFieldArray.GetUpperBound(0)
                            If referenceFieldArray(i, 1).Trim.Length > 0 Then
                                drRow(referenceFieldArray(i, 1)) = grpKey(i).Substring(0, grpKey(i).Length - 1)
                            End If
                        Next

                        _consolidatedData.Rows.Add(drRow)
                        Holdamount += lc_TotalAmount
                    End If

                Next

                ' Assign Total Number of Groups
                _totalRecordCount = _PreviewTable.Rows.Count()
                If _consolidatedData.Rows.Count > 0 Then
                    ' The header counts groups, not source rows. For example, 3 groups give
                    ' "00003".
                    _consolidatedData.Rows(0)("No. of Record") = ln_GrpNo.ToString().PadLeft(5, "0")
                    ' Stored as unformatted Decimal text, and GenerateHeader rounds it for the
                    ' header currency when it runs.
                    _consolidatedData.Rows(0)("Total Amount") = Holdamount.ToString()

                    ' Counts output rows, which exceeds the group count when invoice groups hold
                    ' several rows.
                    _consolidatedRecordCount = _consolidatedData.Rows.Count

                    _PreviewTable.Rows.Clear()
                    ' The merged rows replace the preview data. Copy keeps the data after
                    ' _consolidatedData is disposed in Finally.
                    _PreviewTable = _consolidatedData.Copy
                Else
                    ' With no merged rows the preview data stays as it was, while IsConsolidated
                    ' is still set below.
                    _consolidatedRecordCount = 0
                End If

                IsConsolidated = True
                ' The preview pass started from GenerateOutputFormat skips the full revalidation,
                ' because the rows have not been formatted and checked yet.
                If Not Me._PreviewGroupSequence Then
                    ' The merged rows are formatted and validated again from scratch, so errors
                    ' found on the unmerged rows are dropped first.
                    ValidationErrors.Clear()
                    ' The header is rebuilt from cleaned values before lengths and mandatory
                    ' fields are checked. Validate refreshes ROW_NO, which GenerateFile sorts on.
                    FormatOutput()
                    GenerateHeader()
                    GenerateTrailer()
                    ValidateDataLength()
                    ValidateMandatoryFields()
                    Validate()
                    ConversionValidation()
                End If
            Catch ex As ZALVALIX.MAGIC.Common.MagicException
                ' A MagicException keeps its type and message, while any other failure is wrapped
                ' with a prefix.
                Throw New MagicException(ex.Message.ToString)

            Catch ex As Exception
                Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)

            Finally
                If _consolidatedData IsNot Nothing Then
                    _consolidatedData.Dispose()
                End If
                _consolidatedData = Nothing
                arrRows = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds _Header from the first row. It first records an error for each header field longer
    ''' than its DataLength, then rounds Total Amount for the header currency. It then joins the
    ''' header values in _headerfields order with pipes, masks the password, and ends the line with
    ''' CR LF.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        _Header = String.Empty

        ' Holds the password mask, built one asterisk per character, and starts empty on each
        ' call.
        Dim CR_val As String = ""

        Try
            For Each fld As ZALVALIX.MAGIC.CommonTemplate.MapBankField In TblBankFields.Values
                If fld.Header = True Then
                    ' Header lengths are checked against the first row, where the header values
                    ' are kept.
                    If _PreviewTable.Rows(0)(fld.BankField).ToString.Length > TblBankFields(fld.BankField).DataLength.Value Then

                        Dim FT_err1 As New FileFormatError

                        FT_err1.ColumnName = fld.BankField
                        FT_err1.ColumnOrdinalNo = _PreviewTable.Columns(fld.BankField).Ordinal + 1
                        FT_err1.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", fld.BankField,
                                                            TblBankFields(fld.BankField).DataLength.Value)
                        FT_err1.RecordNo = 0
                        _ValidationErrors.Add(FT_err1)
                        _ErrorAtMandatoryField = True

                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Header record : " & ex.Message.ToString)
        End Try

        ' This sits outside the Try, so a non-numeric Total Amount surfaces as the FormatException
        ' from FormatAmount, not wrapped.
        _PreviewTable.Rows(0)("Total Amount") = FormatAmount(_PreviewTable.Rows(0)("Total Amount").ToString,
                                                             _PreviewTable.Rows(0)("Currency-H").ToString)

        ' Only the first row builds the header, and both branches leave the loop after it.
        For Each dr As DataRow In _PreviewTable.Rows
            For Each strCol As String In _headerfields
                ' The name comparison ignores case. A blank password takes the Else branch and is
                ' written as an empty field.
                If strCol.Equals("Confidential Password", StringComparison.InvariantCultureIgnoreCase) And
                   dr(strCol).ToString.Trim <> "" Then
                    Dim pwdValue As String = dr(strCol).ToString
                    ' The password is shown as one asterisk per character. GenerateFile puts the
                    ' real value back.
                    For Each lc_ch As Char In pwdValue
                        ' For example, a six-character password becomes six asterisks, so only its
                        ' length shows.
                        CR_val += "*"
                    Next

                    _Header += CR_val
                    ' A pipe follows each value once _Header is non-empty, so an empty first value
                    ' would be dropped without a separator. The HEAD value that
                    ' GenerateOutputFormat puts in File Type-H keeps the first value non-empty.
                    _Header &= IIf(_Header = String.Empty, "", "|")
                Else
                    _Header += dr(strCol).ToString
                    _Header &= IIf(_Header = String.Empty, "", "|")
                End If
            Next
            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
                Exit For
            Else
                Exit For
            End If
        Next

        _Header += vbCrLf

    End Sub

    ''' <summary>
    ''' Writes the output files. Rows are taken per consolidated group, or all at once in ROW_NO
    ''' order, and turned into detail and invoice lines collected in lineToAdd. When a file fills up
    ''' or the rows run out, a header with that file's record count, total and unmasked password is
    ''' put in front. The text is then saved and optionally encrypted, and the counters restart. It
    ''' returns True or throws, and the file names go to the shared OmakaseFTOutputFile and
    ''' NumFiles.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String,
                                           ByVal _outputFile As String,
                                           ByVal _objMaster As Object) As Boolean

        Dim line As Integer = 0

        Dim MasterBase As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed
        Dim EncFile As IO.FileInfo
        Dim EncTMPFile As String = ""

        Dim dt As DataTable = Nothing

        Dim NeedGrouping As Boolean

        'Split Parameter Initialization

        Dim splitLimitCheck As Integer = _FileSplittingLimit
        ' Number of suffixed files written so far. It stays 0 only when everything fits in the
        ' first file.
        Dim splitLimitCheckCounter As Integer = 0
        ' Lines the next row or group will need, used to close a file before it would overflow.
        Dim newLimitChecker_Invoice As Integer
        ' Detail lines written to the current file, which becomes the header's No. of Record.
        Dim detailCount As Integer
        Dim startingLineCounter As Integer
        ' Source rows processed across all files. When it equals _PreviewTable.Rows.Count, the
        ' last row has been reached.
        Dim totalLineWritten As Integer
        Dim lc_enclosureChar As String

        Dim lc_GroupIndex As String
        Dim largrRows As DataRow()
        Dim detailRec As String
        Dim lineToAdd As String
        Dim txt_inv As String
        Dim co_TotalAmount As Decimal
        Dim co_TxnAmt As Decimal
        Dim holdIndex2 As String

        Dim largrRows2 As DataRow()

        Dim OmakaseFTOutputFile As String = ""

        ' The type must match exactly, so a subclass of MasterTemplateNonFixed is rejected.
        If _objMaster.GetType() Is GetType(ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed) Then
            MasterBase = DirectCast(_objMaster, ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' Values are wrapped in the trimmed enclosure character, and a blank setting writes them
        ' bare.
        If HelperModule.IsNothingOrEmptyString(MasterBase.EnclosureCharacter) Then
            lc_enclosureChar = ""
        Else
            lc_enclosureChar = MasterBase.EnclosureCharacter.Trim
        End If

        Try
            co_TotalAmount = 0

            detailCount = 0
            startingLineCounter = 1
            lineToAdd = ""

            NeedGrouping = False

            If _PreviewTable.Columns.Contains("GROUP_INDEX") Then
                ' The distinct GROUP_INDEX values give one pass per consolidated group. Without
                ' that column, a single pass with an empty index covers all rows.
                dt = _PreviewTable.DefaultView.ToTable("GROUPING", True, New String() {"GROUP_INDEX"})
                NeedGrouping = True
            End If

            If dt Is Nothing Then
                dt = New DataTable()
                dt.Columns.Add("GROUP_INDEX")
                Dim drRow As DataRow = dt.NewRow()
                drRow("GROUP_INDEX") = ""
                dt.Rows.Add(drRow)
            End If

            For intCount As Integer = 0 To dt.Rows.Count - 1

                lc_GroupIndex = CStr(dt.Rows(intCount).Item("GROUP_INDEX")).Trim()

                If lc_GroupIndex = "" Then
                    ' ROW_NO is zero-padded to 10 digits, so sorting by it as text keeps the input
                    ' order.
                    largrRows = _PreviewTable.Select("", "ROW_NO")
                Else
                    largrRows = _PreviewTable.Select("GROUP_INDEX = '" & lc_GroupIndex & "'", "ROW_NO")
                End If

                ' The detail line and amount are reset for each group, while lineToAdd and the
                ' file counters carry on across groups until a file is closed.
                detailRec = ""
                co_TxnAmt = 0
                newLimitChecker_Invoice = 0

                If NeedGrouping Then
                    If dt.Rows.Count - 1 > intCount Then

                        ' This looks ahead to the next group to size its lines before the current
                        ' group is written. It relies on GROUP_INDEX values being consecutive
                        ' numbers padded to 10 digits, as GenerateConsolidatedData assigns them.
                        ' For example, "0000000007" is followed by "0000000008".
                        holdIndex2 = (Val(lc_GroupIndex) + 1).ToString.PadLeft(10, "0")
                        ' The next group needs one detail line, plus one invoice line per row when
                        ' its first row carries invoice amounts.
                        newLimitChecker_Invoice += 1

                        largrRows2 = _PreviewTable.Select("GROUP_INDEX = '" & holdIndex2 & "'")
                        ' Only the next group's first row decides whether that group's invoice
                        ' lines are counted.
                        If IsNullDec(largrRows2(0)("Invoice Amount").ToString.Trim, 0) = "0" AndAlso
                           IsNullDec(largrRows2(0)("Net Amount").ToString.Trim, 0) = "0" Then
                        Else
                            newLimitChecker_Invoice += largrRows2.Length
                        End If

                        largrRows2 = Nothing
                    End If
                End If

                For drCount As Integer = 0 To largrRows.Length - 1
                    ' ROW_NO starts at 0, and this value is used only in the error message raised
                    ' for a badly formatted amount.
                    line = Val(largrRows(drCount)("ROW_NO"))

                    If NeedGrouping = False Then
                        If largrRows.Length - 1 > drCount Then
                            ' Without grouping, the next row needs one detail line, plus one more
                            ' when it carries an invoice.
                            newLimitChecker_Invoice = 1
                            If IsNullDec(largrRows(drCount + 1)("Invoice Amount").ToString.Trim, 0) = "0" AndAlso
                               IsNullDec(largrRows(drCount + 1)("Net Amount").ToString.Trim, 0) = "0" Then
                            Else
                                newLimitChecker_Invoice += 1
                            End If
                        End If
                    End If

                    ' And binds tighter than Or, so this reads as (NeedGrouping And first row of
                    ' the group) Or no grouping. Without grouping, every row writes its own detail
                    ' line.
                    If NeedGrouping = True And drCount = 0 Or lc_GroupIndex = "" Then
                        ' Without grouping, detailRec is cleared for every row so that each row
                        ' writes only its own detail line.
                        If lc_GroupIndex = "" Then detailRec = ""
                        detailCount += 1

                        ' For example, with a double-quote enclosure, the values PFT1 and 00001
                        ' followed by a blank Transaction Type start the line as "PFT1"|"00001"|
                        ' and the blank adds nothing between pipes.
                        For Each item As String In _detailFields
                            If largrRows(drCount)(item).ToString = "" Then
                                ' Empty values are written without the enclosure character, so an
                                ' empty field stays as two adjacent pipes.
                                detailRec &= IIf(detailRec = "", "", "|") & largrRows(drCount)(item).ToString
                            Else
                                detailRec &= IIf(detailRec = "", "", "|") & lc_enclosureChar & largrRows(drCount)(item).ToString & lc_enclosureChar
                            End If
                        Next

                        lineToAdd += detailRec
                        lineToAdd += vbCrLf

                        startingLineCounter += 1
                        ' Only the row that writes the detail line adds to the file total, so a
                        ' group's amount is counted once no matter how many invoice rows it has.
                        co_TxnAmt = CDec(largrRows(drCount)("Transaction Amount"))
                    Else
                        co_TxnAmt = 0
                    End If

                    ' IsNullDec treats blank or unparseable values as 0, so "", "0" and "0.00" all
                    ' mean that no invoice line is written.
                    If IsNullDec(largrRows(drCount)("Invoice Amount").ToString.Trim, 0) = "0" AndAlso IsNullDec(
                           largrRows(drCount)("Net Amount").ToString.Trim, 0) = "0" Then
                        txt_inv = ""
                    Else
                        txt_inv = ""

                        ' Invoice lines follow the same enclosure rule as detail lines.
                        For Each item As String In _invoiceFields
                            If largrRows(drCount)(item).ToString = "" Then
                                txt_inv &= IIf(txt_inv = "", "", "|") & largrRows(drCount)(item).ToString
                            Else
                                txt_inv &= IIf(txt_inv = "", "", "|") & lc_enclosureChar & largrRows(drCount)(item).ToString & lc_enclosureChar
                            End If
                        Next
                        lineToAdd += txt_inv

                        lineToAdd += vbCrLf

                        startingLineCounter += 1
                    End If

                    co_TotalAmount += co_TxnAmt

                    ' Counts source rows, not lines, and is how the last row is recognised.
                    totalLineWritten += 1

                    If NeedGrouping = False Then
                        ' Closes the current file in three cases. The first is when the line count
                        ' reaches the limit exactly. The second is when the next row's lines would
                        ' push the count past the limit. The third is when every row has been
                        ' written. startingLineCounter starts at 1 for the header line. For
                        ' example, with a limit of 5000, a count of 4999 and a next row carrying
                        ' an invoice (2 lines), the check gives 4999 + 2 > 5000, so the file
                        ' closes before that row.
                        If startingLineCounter = splitLimitCheck OrElse startingLineCounter + newLimitChecker_Invoice > splitLimitCheck OrElse _
                            _PreviewTable.Rows.Count = totalLineWritten Then

                            ' The indexes follow the order of _headerfields: 4 is "No. of Record",
                            ' 6 is "Total Amount" and 10 is "Confidential Password". They stay
                            ' correct only while no header value contains a pipe.
                            Dim tmpHeader As String() = _Header.Split(CChar("|"))
                            tmpHeader(4) = detailCount.ToString("0000#")
                            tmpHeader(6) = FormatAmount(co_TotalAmount.ToString, _PreviewTable.Rows(0)("Currency-H").ToString)
                            ' GenerateHeader masks the password with asterisks for display, so the
                            ' real value from row 0 is put back before the header is written to
                            ' the file.
                            tmpHeader(10) = _PreviewTable.Rows(0)("Confidential Password").ToString

                            _Header = ""

                            ' Rejoins the parts with pipes, which leaves one trailing pipe that
                            ' the next step strips.
                            For counter As Integer = 0 To tmpHeader.Length - 1
                                _Header += tmpHeader(counter)
                                _Header &= IIf(_Header = String.Empty, "", "|")
                            Next

                            ' The last element still carries the line break added by
                            ' GenerateHeader, so the rebuilt header still ends its own line.
                            If _Header.EndsWith("|") Then
                                _Header = _Header.Substring(0, _Header.Length - 1)
                            End If

                            lineToAdd = _Header & lineToAdd

                            ' When everything fits in the first file, the unsuffixed
                            ' OutputFileName is kept. Otherwise each file gets _1, _2 and so on,
                            ' including the first one.
                            If splitLimitCheckCounter = 0 And _PreviewTable.Rows.Count = totalLineWritten Then
                                If MasterBase.EncryptCustomerOutputFile Then
                                    ' When encryption is on, the plain text goes to a _tmp.txt
                                    ' file next to the output. GnuPG writes the final file, and
                                    ' the temporary file is deleted afterwards.
                                    EncTMPFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                                Else
                                    ' OutputFileName is not reassigned on this path, so the name
                                    ' it already holds is used.
                                    EncTMPFile = OutputFileName
                                End If
                            Else
                                splitLimitCheckCounter += 1
                                ' For example, an output path ending in pay.txt gives pay_1.txt,
                                ' pay_2.txt and onwards. The new name always ends in .txt,
                                ' whatever the original extension was.
                                OutputFileName = _outputFile.Substring(0,
                                                                       _outputFile.LastIndexOf(".")) & "_" &
                                    splitLimitCheckCounter & ".txt"

                                If MasterBase.EncryptCustomerOutputFile Then
                                    EncTMPFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                                Else
                                    EncTMPFile = OutputFileName
                                End If
                            End If

                            ' Only a successful save records the file name and triggers
                            ' encryption.
                            If SaveTextToFile(lineToAdd, EncTMPFile) Then

                                OmakaseFTOutputFile += IIf(OmakaseFTOutputFile = "", "", ",") & OutputFileName

                                If MasterBase.EncryptCustomerOutputFile Then
                                    ' Validation restricts "Confidential Flag" to 0 or 1, and each
                                    ' value selects a different recipient key.
                                    Try
                                        ' The Finally block removes the plain-text temporary file
                                        ' whether encryption succeeds or throws.
                                        If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then
                                            EncryptNormalOutput(GnuPG147, EncTMPFile, OutputFileName)
                                        ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString = "1" Then
                                            EncryptConfOutput(GnuPG147, EncTMPFile, OutputFileName)
                                        End If
                                    Finally
                                        EncFile = New IO.FileInfo(EncTMPFile)
                                        If EncFile.Exists Then
                                            EncFile.Delete()
                                        End If
                                    End Try
                                End If
                            End If

                            ' The per-file counters restart for the next file, while
                            ' totalLineWritten and splitLimitCheckCounter carry on.
                            co_TotalAmount = 0
                            detailCount = 0
                            startingLineCounter = 1
                            lineToAdd = ""
                        End If
                    End If

                Next

                If NeedGrouping And lc_GroupIndex <> "" Then
                    ' In grouped mode the limit is checked only after a whole group has been
                    ' written, so a group's detail line and its invoice lines never end up in
                    ' different files.
                    If startingLineCounter = splitLimitCheck OrElse startingLineCounter + newLimitChecker_Invoice > splitLimitCheck OrElse
                        _PreviewTable.Rows.Count = totalLineWritten Then

                        Dim tmpHeader As String() = _Header.Split(CChar("|"))
                        ' In grouped mode each group writes one detail line, so this is the number
                        ' of groups in the file.
                        tmpHeader(4) = detailCount.ToString("0000#")
                        tmpHeader(6) = FormatAmount(co_TotalAmount.ToString, _PreviewTable.Rows(0)("Currency-H").ToString)
                        tmpHeader(10) = _PreviewTable.Rows(0)("Confidential Password").ToString

                        _Header = ""

                        For counter As Integer = 0 To tmpHeader.Length - 1
                            _Header += tmpHeader(counter)
                            _Header &= IIf(_Header = String.Empty, "", "|")
                        Next

                        If _Header.EndsWith("|") Then
                            _Header = _Header.Substring(0, _Header.Length - 1)
                        End If

                        lineToAdd = _Header & lineToAdd

                        If splitLimitCheckCounter = 0 And _PreviewTable.Rows.Count = totalLineWritten Then
                            If MasterBase.EncryptCustomerOutputFile Then
                                EncTMPFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            Else
                                EncTMPFile = OutputFileName
                            End If
                        Else
                            splitLimitCheckCounter += 1
                            OutputFileName = _outputFile.Substring(0,
                                                                   _outputFile.LastIndexOf(".")) & "_" &
                                splitLimitCheckCounter & ".txt"

                            If MasterBase.EncryptCustomerOutputFile Then
                                EncTMPFile = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            Else
                                EncTMPFile = OutputFileName
                            End If
                        End If

                        If SaveTextToFile(lineToAdd, EncTMPFile) Then

                            OmakaseFTOutputFile += IIf(OmakaseFTOutputFile = "", "", ",") & OutputFileName

                            If MasterBase.EncryptCustomerOutputFile Then
                                Try
                                    If _PreviewTable.Rows(0)("Confidential Flag").ToString = "0" Then
                                        EncryptNormalOutput(GnuPG147, EncTMPFile, OutputFileName)
                                    ElseIf _PreviewTable.Rows(0)("Confidential Flag").ToString = "1" Then
                                        EncryptConfOutput(GnuPG147, EncTMPFile, OutputFileName)
                                    End If
                                Finally
                                    EncFile = New IO.FileInfo(EncTMPFile)
                                    If EncFile.Exists Then
                                        EncFile.Delete()
                                    End If
                                End Try
                            End If
                        End If

                        co_TotalAmount = 0
                        detailCount = 0
                        startingLineCounter = 1
                        lineToAdd = ""
                    End If
                End If
            Next

            ' No split counter means the whole output went into a single file.
            _NumFiles = IIf(splitLimitCheckCounter = 0, 1, splitLimitCheckCounter)

            ' Shared, so the file list stays readable through OmakaseFTOutputFile after this call,
            ' until the next run replaces it.
            _OmakaseFTOutputFile = OmakaseFTOutputFile

            Return True

        Catch exFormat As FormatException
            Throw New MagicException(String.Format("Record: {0} Field: 'Transaction Amount' has invalid value", line))

        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' This returns asDefault for Nothing, blank or unparseable input, and never throws.
    ''' </summary>
    Private Function IsNullDec(ByVal asObject As Object, Optional ByVal asDefault As Decimal = 0) As Decimal
        Dim _value As Decimal = asDefault
        Try
            If asObject IsNot Nothing AndAlso Trim(CStr(asObject)) <> "" Then
                _value = CDec(asObject)
            End If
            Return _value
        Catch ex As Exception
            Return _value
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing or a whitespace-only value and otherwise the value
    ''' unchanged and untrimmed; a failing conversion also yields the empty string.
    ''' </summary>
    Private Function IsNullCStr(ByVal asObject As Object) As String
        Dim _value As String = ""
        Try
            If asObject IsNot Nothing AndAlso Trim(CStr(asObject)) <> "" Then
                _value = CStr(asObject)
            End If
            Return _value
        Catch ex As Exception
            Return _value
        End Try
    End Function

    ''' <summary>
    ''' BHD, KWD, OMR and TND use 3 decimals. TWD, JPY, KRW, VND and CLP use none. All others use 2.
    ''' Non-numeric input throws FormatException.
    ''' </summary>
    Private Function FormatAmount(ByVal asValue As String, ByVal asCurrency As String)
        Dim asAmount As String = asValue

        ' The currency code is trimmed and upper-cased here, so a lower-case kwd still gets three
        ' decimals, while Validate's list checks compare currencies exactly.
        Select Case asCurrency.Trim.ToUpper
            Case "BHD", "KWD", "OMR", "TND"
                ' Rounds half away from zero to three places and always prints three decimals. For
                ' example, 1.2345 gives 1.235 and 7 gives 7.000.
                asAmount = Math.Round(Convert.ToDecimal(asAmount), 3, MidpointRounding.AwayFromZero).ToString("################0.000")
            ' No decimals are printed for these currencies; for example, 1234.6 gives 1235.
            Case "TWD", "JPY", "KRW", "VND", "CLP"
                ' Math.Round without a mode rounds half to even. For example, 2.5 gives "2" and
                ' 3.5 gives "4".
                asAmount = Math.Round(Convert.ToDecimal(asAmount), 0).ToString("#################0")
            Case Else
                ' Halves round away from zero, and there are no thousands separators. For example,
                ' 1.005 gives "1.01" and 0 gives "0.00".
                asAmount = Math.Round(Convert.ToDecimal(asAmount), 2, MidpointRounding.AwayFromZero).ToString("#################0.00")
        End Select

        ' The Function declares no return type, so callers receive an Object that holds this
        ' string.
        Return asAmount

    End Function
End Class
