' Turns a preview table of invoice rows into a comma-separated CWS payment file made of a header
' line, then a detail line for each payment followed by its invoice lines, then a trailer line.
' GenerateOutputFormat groups rows by Beneficiary Code and Payee Name. GenerateConsolidatedData
' groups them by user-chosen fields instead. Both write each group's count and sum back onto every
' member row, give the group's rows a shared 25-character Reference ID made of the date and a
' running counter, and sort by that ID. Validate and ConversionValidation record field errors
' against the same _PreviewTable, and GenerateConsolidatedData reruns them itself after
' regrouping. GenerateFile walks the sorted rows, starting a new payment whenever the Reference ID
' changes, and picks columns by their position in TblBankFields, so that key order fixes what
' lands on each line.
Imports System.Text.RegularExpressions

Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate

''' <summary>
''' Supplies the CWS field lists, amount handling, grouping, validation and file layout through
''' overrides of BaseFileFormat; every member works on the shared _PreviewTable and TblBankFields.
''' </summary>
Public Class CWSFormat
    Inherits BaseFileFormat
    ''' <summary>
    ''' Column holding each invoice's amount; AmountFieldName returns it, and it is the column
    ''' summed into ChequeAmt when rows are grouped.
    ''' </summary>
    Private Shared _amountFieldName As String = "Invoice Amount"
    ''' <summary>
    ''' The only columns offered for grouping; GenerateConsolidatedData has a matching branch for
    ''' each combination of these three names.
    ''' </summary>
    Private Shared _validgroupbyFields As String() = {"Beneficiary Code", "Payee Name", "Consolidate Field"}
    ''' <summary>
    ''' Invoice No. is the single reference field, which is why GenerateConsolidatedData puts the
    ''' append text in front of that column.
    ''' </summary>
    Private Shared _validreferenceFields As String() = {"Invoice No."}
    Private Shared _editableFields As String() = {"Invoice No.", "Invoice Date"}
    ''' <summary>
    ''' Columns returned through AutoTrimmableFields for the base class.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = _
        {"Record Type (H)", "Beneficiary Code", "Payee Name", "Invoice No.", "Record Type (D)", "Record Type (T)"}

    ''' <summary>
    ''' Returns the same "CWS" code as FileFormatName, but can be called without an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "CWS"
    End Function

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

    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "CWS"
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

    ''' <summary>
    ''' Joins with commas, in TblBankFields value order, the first preview row's values of every
    ''' bank field flagged Header; the result is empty when none is flagged. Row 0 is read without a
    ''' check, so the preview table must hold at least one row. No enclosure character is used here,
    ''' unlike the detail lines written by GenerateFile.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        _Header = String.Empty
        For Each _mapbankfield As MapBankField In TblBankFields.Values
            If _mapbankfield.Header Then
                ' The comma is added only once _Header already holds text, so the line never
                ' starts with a separator.
                If _Header <> "" Then _Header &= ","
                _Header &= _PreviewTable.Rows(0)(_mapbankfield.BankField).ToString
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors GenerateHeader for the fields flagged Trailer, again taking every value from row 0
    ''' only.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()
        _Trailer = String.Empty
        For Each _mapbankfield As MapBankField In TblBankFields.Values
            If _mapbankfield.Trailer Then
                If _Trailer <> "" Then _Trailer &= ","
                _Trailer &= _PreviewTable.Rows(0)(_mapbankfield.BankField).ToString
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites each parseable Invoice Amount through FormatAmount(Decimal): whole values and
    ''' values with one or two decimals become two-decimal text, and longer fractions stay as they
    ''' are. Text that does not parse is left untouched for Validate to report.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim dAmount As Decimal = 0

        For Each row As DataRow In _PreviewTable.Rows
            Dim sAmt As String = row("Invoice Amount").ToString
            If Decimal.TryParse(sAmt, dAmount) Then
                row("Invoice Amount") = FormatAmount(Convert.ToDecimal(row("Invoice Amount").ToString))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts cent amounts to currency units in place. When the data model says amounts are in
    ''' cents, each non-empty numeric Invoice Amount is divided by 100, so 1250 becomes 12.5.
    ''' Calling this twice on the same rows would divide twice, so it runs only once, at the start
    ''' of GenerateOutputFormat.
    ''' </summary>
    Private Sub FormatAmount()
        For Each row As DataRow In _PreviewTable.Rows
            If row("Invoice Amount") <> "" Then
                Dim sAmt As String = row("Invoice Amount").ToString
                Dim dAmount As Decimal = 0
                If Decimal.TryParse(sAmt, dAmount) Then
                    If _DataModel.IsAmountInCents Then
                        row("Invoice Amount") = Convert.ToDecimal(row("Invoice Amount")) / 100
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds per-payment totals and Reference IDs for the default grouping by Beneficiary Code
    ''' plus Payee Name, then sorts by Reference ID. Amounts are converted from cents first so the
    ''' sums come out in currency units. The sort comes last because GenerateFile starts a new
    ''' payment whenever the ID differs from the previous row's.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        FormatAmount()

        Dim dTotalAmt As Decimal = 0
        ' The date is fixed once, so every Reference ID made in this call shares the same yyyyMMdd
        ' prefix.
        Dim sDate As String = Now.ToString("yyyyMMdd")
        Dim iID As Integer = 0

        Dim sID As String = String.Empty
        ' Grouping works on a copy held in a new DataSet, so the helper cannot reorder or drop
        ' rows of _PreviewTable.
        Dim dsPreview As DataSet = New DataSet("PreviewDataSet")
        dsPreview.Tables.Add(_PreviewTable.Copy)

        Dim _dataHelper As New DataSetHelper(dsPreview)
        ' Groups by Beneficiary Code and Payee Name, giving each group a row count as
        ' TotalInvPerDetail and the sum of Invoice Amount as ChequeAmt. For example, rows (B1, P1,
        ' 10), (B1, P1, 5.5) and (B2, P2, 7) give the groups B1/P1 with 2 and 15.5 and B2/P2 with
        ' 1 and 7. dTotalAmt, passed with the ChequeAmt column name, is what the header and
        ' trailer totals are written from.
        Dim dTblSelect As DataTable = _dataHelper.SelectGroupByInto2("output", dsPreview.Tables(0), _
                                                                     "Beneficiary Code, Payee Name, " & _
                                                                     "count{Beneficiary Code}=TotalInvPerDetail, " & _
                                                                     "sum{Invoice Amount}=ChequeAmt", _
                                                                     "", "Beneficiary Code, Payee Name", _
                                                                     False, "ChequeAmt", dTotalAmt)

        ' Header and trailer totals are stored on the first row only, since iID stays 0. The check
        ' count is taken from the S.No. column of the last grouped row. With no group rows, these
        ' columns keep their old values.
        If dTblSelect.Rows.Count > 0 Then
            _PreviewTable.Rows(iID)("Total No. of Checks (H)") = dTblSelect.Rows(dTblSelect.Rows.Count - 1)("S.No.").ToString
            ' dTotalAmt is passed as text into FormatAmount(Decimal) and converted back, so a
            ' total of 22.5 is written as 22.50.
            _PreviewTable.Rows(iID)("Total Check Amount (H)") = FormatAmount(dTotalAmt.ToString)

            _PreviewTable.Rows(iID)("Total No. of Checks (T)") = dTblSelect.Rows(dTblSelect.Rows.Count - 1)("S.No.").ToString
            _PreviewTable.Rows(iID)("Total Check Amount (T)") = FormatAmount(dTotalAmt.ToString)

        End If

        Dim j As Integer = 0
        Dim x As Integer = 0
        Dim xBeneCode As String = ""
        Dim xPayeeName As String = ""
        ' Copies each group's figures onto every member row by matching both key columns. All rows
        ' of one payee therefore carry the same Total Invoice No., Check Amount and Total Invoice
        ' Amount; in the example above, both B1/P1 rows get 2 and 15.50.
        For x = 0 To _PreviewTable.Rows.Count - 1
            xBeneCode = _PreviewTable.Rows(x)("Beneficiary Code").ToString
            xPayeeName = _PreviewTable.Rows(x)("Payee Name").ToString

            For j = 0 To dTblSelect.Rows.Count - 1
                If xBeneCode = dTblSelect.Rows(j)("Beneficiary Code").ToString AndAlso _
                    xPayeeName = dTblSelect.Rows(j)("Payee Name").ToString Then

                    _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                    _PreviewTable.Rows(x)("Check Amount") = FormatAmount(Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt").ToString))
                    _PreviewTable.Rows(x)("Total Invoice Amount") = FormatAmount(Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt").ToString))
                    ' The trailer's customer code is taken from the same row's header customer
                    ' code.
                    _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                End If
            Next
        Next


        ' Counter for the 17-digit sequence part of new Reference IDs; it starts at 1 on each call
        ' and goes up in row order.
        Dim iCount As Integer = 1
        For j = 0 To _PreviewTable.Rows.Count - 1
            ' A row keeps its Reference ID only if the ID is exactly 25 characters after trimming;
            ' an empty or differently sized ID is replaced. The new ID is the yyyyMMdd date
            ' followed by the counter padded to 17 digits, 25 characters in all, so counter 3
            ' gives the date then 00000000000000003.
            If _PreviewTable.Rows(j)("Reference ID (D)") = "" OrElse _
                _PreviewTable.Rows(j)("Reference ID (D)").ToString.Trim.Length <> 25 Then
                xBeneCode = _PreviewTable.Rows(j)("Beneficiary Code").ToString
                xPayeeName = _PreviewTable.Rows(j)("Payee Name").ToString
                sID = String.Format("{0}{1:00000000000000000}", sDate, iCount)
                iCount += 1

                _PreviewTable.Rows(j)("Reference ID (D)") = sID
                _PreviewTable.Rows(j)("Reference ID (I)") = sID

                ' A later row joins this ID only when its Reference ID (D) is empty and both key
                ' columns match. Rows already holding a 25-character ID keep it. A later row with
                ' an ID of another length gets a fresh ID of its own when the outer loop reaches
                ' it.
                For index = j + 1 To _PreviewTable.Rows.Count - 1
                    If _PreviewTable.Rows(index)("Reference ID (D)") = "" Then
                        If xBeneCode = _PreviewTable.Rows(index)("Beneficiary Code").ToString AndAlso _
                            xPayeeName = _PreviewTable.Rows(index)("Payee Name").ToString Then
                            _PreviewTable.Rows(index)("Reference ID (D)") = sID
                            _PreviewTable.Rows(index)("Reference ID (I)") = sID

                        End If
                    End If
                Next
            End If
        Next
        ' Sorting the fixed-width IDs as text orders them by date and then counter, which puts
        ' each payment's rows together. ToTable builds a new table that replaces _PreviewTable, so
        ' anything still pointing at the old table does not see later changes.
        Dim dvTemp As DataView = _PreviewTable.DefaultView
        dvTemp.Sort = "[Reference ID (D)] ASC"
        _PreviewTable = dvTemp.ToTable("PreviewData")
    End Sub

    ''' <summary>
    ''' Checks every preview row and records each problem through AddValidationError or directly in
    ''' _ValidationErrors. It keeps going after an error, so one row can collect several. Detail
    ''' data is reported as record rowIndex + 1, and header or trailer data, which lives on the
    ''' first row, as record 0. Any exception is rethrown as a new exception carrying only its
    ''' message, prefixed with 'Error on validation: '.
    ''' </summary>
    Protected Overrides Sub Validate()
        Try
            Dim rowIndex As Integer = 0
            Dim decValue As Decimal = 0
            For Each _drRow As DataRow In _PreviewTable.Rows

                ' Header and trailer record types are checked on row 0 only, the row
                ' GenerateHeader and GenerateTrailer read from; the comparison ignores case, so
                ' 'h' passes.
                If rowIndex = 0 Then
                    If _drRow("Record Type (H)").ToString.ToUpper <> "H" Then
                        AddValidationError("Record Type (H)", _PreviewTable.Columns("Record Type (H)").Ordinal + 1, _
                                    String.Format("{0}: {1} Field: {2} must be 'H'.", "Header", "", "Record Type (H)"), rowIndex, True)
                    End If

                    If _drRow("Record Type (T)").ToString.ToUpper <> "T" Then
                        AddValidationError("Record Type (T)", _PreviewTable.Columns("Record Type (T)").Ordinal + 1, _
                                        String.Format("{0}: {1} Field: {2} must be 'T'.", "Trailer", "", "Record Type (T)"), rowIndex, True)
                    End If
                End If

                ' Every row counts as a detail record and must carry D in Record Type (D),
                ' whatever its position.
                If _drRow("Record Type (D)").ToString.ToUpper <> "D" Then
                    AddValidationError("Record Type (D)", _PreviewTable.Columns("Record Type (D)").Ordinal + 1, _
                                    String.Format("{0}: {1} Field: {2} must be 'D'.", "Record", rowIndex + 1, "Record Type (D)"), rowIndex + 1, True)
                End If

                Dim dDate As DateTime
                ' The date must match the DateFormat configured on the Invoice Date bank field.
                If Not IsDateDataType(_drRow("Invoice Date").ToString, "", TblBankFields("Invoice Date").DateFormat, dDate, True) Then
                    AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 1, _
                                    String.Format(MsgReader.GetString("E09040020"), "Record", rowIndex + 1, "Invoice Date"), rowIndex + 1, True)
                End If

                ' An empty Check Amount skips all of these checks. Otherwise the value must parse,
                ' must be above zero, and may have at most two decimals. The zero-or-negative
                ' error is added with False as the last argument, unlike the other errors in this
                ' method.
                If _drRow("Check Amount") <> "" Then
                    'Check Amount
                    If Decimal.TryParse(_drRow("Check Amount"), decValue) Then
                        If decValue <= 0 Then
                            AddValidationError("Check Amount", _PreviewTable.Columns("Check Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050080"), "Record", rowIndex + 1, "Check Amount"), rowIndex + 1, _
                                               False)
                        End If
                        ' Decimal places are counted on the parsed value's text, and Decimal keeps
                        ' trailing zeros, so '1.500' counts as three places and is rejected while
                        ' '1.5' passes.
                        If decValue.ToString.IndexOf(".") > 0 Then
                            If decValue.ToString.Substring(decValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Check Amount", _PreviewTable.Columns("Check Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", rowIndex + 1, "Check Amount"), rowIndex + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Check Amount", _PreviewTable.Columns("Check Amount").Ordinal + 1, _
                                                String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Check Amount"), rowIndex + 1, True)
                    End If
                End If

                ' Total Invoice No. only has to parse as a number; fractions and negative values
                ' are not rejected here.
                If _drRow("Total Invoice No.") <> "" Then
                    'Total Invoice No.
                    If Not Decimal.TryParse(_drRow("Total Invoice No."), decValue) Then
                        AddValidationError("Total Invoice No.", _PreviewTable.Columns("Total Invoice No.").Ordinal + 1, _
                       String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Total Invoice No."), rowIndex + 1, True)
                    End If
                End If

                ' Same three checks as Check Amount (present, above zero, at most two decimals),
                ' applied to Total Invoice Amount.
                If _drRow("Total Invoice Amount") <> "" Then
                    'Total Invoice Amount
                    If Decimal.TryParse(_drRow("Total Invoice Amount"), decValue) Then
                        If decValue <= 0 Then
                            AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050080"), "Record", rowIndex + 1, "Total Invoice Amount"), rowIndex + 1, _
                                               False)
                        End If

                        If decValue.ToString.IndexOf(".") > 0 Then
                            If decValue.ToString.Substring(decValue.ToString.IndexOf(".") + 1).Length > 2 Then

                                AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09050070"), "Record", rowIndex + 1, "Total Invoice Amount"), rowIndex + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Total Invoice Amount"), rowIndex + 1, True)
                    End If
                End If

                ' Invoice Amount is checked only for number format and decimal places, so zero and
                ' negative amounts pass; negatives appear when GenerateConsolidatedData flips
                ' signs for the payment option.
                If _drRow("Invoice Amount") <> "" Then
                    'Invoice Amount
                    If Decimal.TryParse(_drRow("Invoice Amount"), decValue) Then
                        If decValue.ToString.IndexOf(".") > 0 Then
                            If decValue.ToString.Substring(decValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, _
                                                    String.Format(MsgReader.GetString("E09050070"), "Record", rowIndex + 1, "Invoice Amount"), rowIndex + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030020"), "Record", rowIndex + 1, "Invoice Amount"), rowIndex + 1, True)
                    End If
                End If

                ' In the five fields below, any character other than a letter, digit, period,
                ' hyphen or whitespace is illegal. Whitespace includes tab, so tabs are tested
                ' separately, on the untrimmed value, which also catches a leading or trailing
                ' tab.
                Dim sRegex As String = "[^a-zA-Z0-9" & Regex.Escape(".") & "\-\s]"
                Dim rRegex As Regex = New Regex(sRegex, RegexOptions.Compiled)
                Dim sMandFields() As String = New String() {"Customer Code (H)", "Customer Code (T)", _
                                                            "Beneficiary Code", "Payee Name", "Invoice No."}

                For t As Integer = 0 To sMandFields.Length - 1
                    Dim currField As String = sMandFields(t)
                    If _drRow(currField).ToString.Trim.Length > 0 Then
                        If rRegex.IsMatch(_drRow(currField).ToString.Trim) OrElse _drRow(currField).ToString.Contains(vbTab) Then
                            Dim fileFormatError As FileFormatError = New FileFormatError
                            fileFormatError.ColumnName = currField
                            fileFormatError.ColumnOrdinalNo = _PreviewTable.Columns(currField).Ordinal + 1
                            ' On row 0, a header field is reported as a header error with record
                            ' 0; detail fields, and header fields on later rows, are reported by
                            ' record number.
                            If TblBankFields(currField).Header AndAlso rowIndex = 0 Then
                                fileFormatError.Description = String.Format(MsgReader.GetString("E09020100"), "Header", "", currField)
                                fileFormatError.RecordNo = 0
                            Else
                                fileFormatError.Description = String.Format(MsgReader.GetString("E09020100"), "Record", rowIndex + 1, currField)
                                fileFormatError.RecordNo = rowIndex + 1
                            End If
                            _ValidationErrors.Add(fileFormatError)
                            ' Besides the listed error, the mandatory-field flag is raised, the
                            ' same flag ConversionValidation sets for a bad total.
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Next

                ' Every bank field except Invoice Amount and Consolidate Field (name compared
                ' ignoring case) must contain no comma, since output values are joined with
                ' commas. Each bank field key must also exist as a preview column, or the lookup
                ' throws and the error is rethrown with the validation prefix.
                sRegex = ","
                rRegex = New Regex(sRegex, RegexOptions.Compiled)
                For Each sKey As String In TblBankFields.Keys
                    If sKey <> "Invoice Amount" AndAlso Not sKey.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                        If _drRow(sKey).ToString.Trim.Length > 0 Then
                            If rRegex.IsMatch(_drRow(sKey).ToString.Trim) Then
                                Dim fileFormatError As FileFormatError = New FileFormatError
                                fileFormatError.ColumnName = sKey
                                fileFormatError.ColumnOrdinalNo = _PreviewTable.Columns(sKey).Ordinal + 1
                                If TblBankFields(sKey).Header AndAlso rowIndex = 0 Then
                                    fileFormatError.Description = String.Format(MsgReader.GetString("E09020101"), "Header", "", sKey)
                                    fileFormatError.RecordNo = 0
                                Else
                                    fileFormatError.Description = String.Format(MsgReader.GetString("E09020101"), "Record", rowIndex + 1, sKey)
                                    fileFormatError.RecordNo = rowIndex + 1
                                End If
                                _ValidationErrors.Add(fileFormatError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next
                ' The total check amounts are checked on row 0 only, where GenerateOutputFormat
                ' and GenerateConsolidatedData write them, and may have at most two decimals.
                If rowIndex = 0 Then

                    If _drRow("Total Check Amount (H)") <> "" Then
                        'Total Check Amount (H)
                        If Decimal.TryParse(_drRow("Total Check Amount (H)"), decValue) Then
                            If decValue.ToString.IndexOf(".") > 0 Then
                                If decValue.ToString.Substring(decValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                    AddValidationError("Total Check Amount (H)", _PreviewTable.Columns("Total Check Amount (H)").Ordinal + 1, _
                                                       String.Format(MsgReader.GetString("E09050070"), "Header", "", "Total Check Amount (H)"), rowIndex, True)
                                End If
                            End If
                        Else
                            AddValidationError("Total Check Amount (H)", _PreviewTable.Columns("Total Check Amount (H)").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030020"), "Header", "", "Total Check Amount (H)"), rowIndex, True)
                        End If
                    End If

                    If _drRow("Total Check Amount (T)") <> "" Then
                        'Total Check Amount (T)
                        If Decimal.TryParse(_drRow("Total Check Amount (T)"), decValue) Then
                            If decValue.ToString.IndexOf(".") > 0 Then
                                If decValue.ToString.Substring(decValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                    AddValidationError("Total Check Amount (T)", _PreviewTable.Columns("Total Check Amount (T)").Ordinal + 1, _
                                                       String.Format(MsgReader.GetString("E09050070"), "Trailer", "", "Total Check Amount (T)"), rowIndex, True)
                                End If
                            End If
                        Else
                            AddValidationError("Total Check Amount (T)", _PreviewTable.Columns("Total Check Amount (T)").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030020"), "Trailer", "", "Total Check Amount (T)"), rowIndex, True)
                        End If
                    End If
                End If
                ' An invoice number may repeat across payments but not within one: a duplicate
                ' needs both the same Invoice No. and the same Reference ID (D). Both rows of a
                ' pair are reported, so rows 2 and 5 give errors for records 3 and 6, and Exit For
                ' keeps it to one error per row.
                If _drRow("Invoice No.").ToString <> "" Then

                    For i As Integer = 0 To PreviewDataTable.Rows.Count - 1
                        If rowIndex <> i AndAlso _drRow("Invoice No.").ToString = _PreviewTable.Rows(i)("Invoice No.").ToString AndAlso _
                        _drRow("Reference ID (D)").ToString = _PreviewTable.Rows(i)("Reference ID (D)").ToString Then

                            AddValidationError("Invoice No.", _PreviewTable.Columns("Invoice No.").Ordinal + 1, _
                                                String.Format(MsgReader.GetString("E090302212"), rowIndex + 1, "Invoice No."), rowIndex + 1, True)
                            Exit For
                        End If
                    Next
                End If
                rowIndex += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on validation: " & ex.Message.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Regroups rows by the user-chosen fields, then rewrites totals, invoice prefixes, signs and
    ''' Reference IDs, and reruns formatting, header and trailer building and every validation on
    ''' the regrouped table. No rows are removed: the rows of a group share one Reference ID, which
    ''' GenerateFile then writes as one payment. An empty grouping list leaves everything untouched.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal _groupByFields As List(Of String), _
                                         ByVal _referenceFields As List(Of String), _
                                         ByVal _appendText As List(Of String))
        If _groupByFields.Count = 0 Then
            Return
        Else
            Dim sGroupBy As String = ""
            Dim iChkAmt As Decimal = 0
            Dim iInvAmt As Decimal = 0
            Dim iTotalAmt As Decimal = 0
            Dim _dataHelper As New DataSetHelper
            Dim dsPreview As DataSet = New DataSet("PreviewDataSet")


            Dim dTotalAmt As Decimal = 0
            ' The date is fixed once, so all IDs of this run share one date prefix.
            Dim sDate As String = Now.ToString("yyyyMMdd")
            Dim iID As Integer = 0

            Dim sID As String = String.Empty

            ' A blank payment option is set to '+', the value the sign check below compares
            ' against.
            If PaymentOption.Trim = String.Empty Then
                PaymentOption = "+"
            End If

            ValidateGroupByAndReferenceFields(_groupByFields, _referenceFields)

            ' Grouping only by Consolidate Field needs at least one row where it is filled. If it
            ' is blank on every row, IsConsolidated is set False and the table is left as it was.
            If _groupByFields.Count = 1 And _groupByFields.Contains("Consolidate Field") Then

                Dim bHasConsoField As Boolean = False

                For Each row As DataRow In _PreviewTable.Rows
                    If row("Consolidate Field").ToString.Trim <> String.Empty Then
                        bHasConsoField = True
                        Exit For
                    End If
                Next

                If Not bHasConsoField Then
                    IsConsolidated = False
                    Return
                End If
            End If


            ' Builds a comma-joined list such as 'Beneficiary Code,Payee Name'. The later branches
            ' test it with Contains, so a field counts as chosen when its name appears anywhere in
            ' the text.
            For Each _field As String In _groupByFields
                If sGroupBy = "" Then
                    sGroupBy = _field
                Else
                    sGroupBy &= "," & _field
                End If
            Next

            Dim dTblSelect As DataTable

            Try
                ' When the sign flags and the chosen option disagree (negative flag with '+', or
                ' positive flag with '-'), Invoice Amount, Check Amount and Total Invoice Amount
                ' are negated in place, so 12.50 becomes -12.50. Values that do not parse stay as
                ' they are.
                If (_isNegativePaymentOption AndAlso _paymentOption = "+") Or _
                        (_isPositivePaymentOption AndAlso _paymentOption = "-") Then

                    For Each dataRow As DataRow In _PreviewTable.Rows
                        If dataRow("Invoice Amount") <> "" Then
                            If Decimal.TryParse(dataRow("Invoice Amount").ToString, iInvAmt) Then
                                dataRow("Invoice Amount") = (iInvAmt * -1).ToString
                            End If
                        End If

                        If dataRow("Check Amount") <> "" Then
                            If Decimal.TryParse(dataRow("Check Amount").ToString, iChkAmt) Then
                                dataRow("Check Amount") = (iChkAmt * -1).ToString
                            End If
                        End If

                        If dataRow("Total Invoice Amount") <> "" Then
                            If Decimal.TryParse(dataRow("Total Invoice Amount").ToString, iTotalAmt) Then
                                dataRow("Total Invoice Amount") = (iTotalAmt * -1).ToString
                            End If
                        End If


                    Next
                End If

                ' The copy is taken after the sign change, so group sums and header totals carry
                ' the flipped sign.
                dsPreview.Tables.Add(_PreviewTable.Copy)
                _dataHelper.ds = dsPreview
                ' The selected columns are the chosen key fields plus the count and sum, under the
                ' same TotalInvPerDetail and ChequeAmt names as in GenerateOutputFormat. For
                ' example, grouping by Consolidate Field with values A, A, B and amounts 10, 20, 5
                ' gives A with 2 and 30, and B with 1 and 5.
                dTblSelect = _dataHelper.SelectGroupByInto2("output", dsPreview.Tables(0), _
                                                             IIf(sGroupBy.Contains("Consolidate Field"), " Consolidate Field, ", "") & _
                                                             IIf(sGroupBy.Contains("Beneficiary Code"), " Beneficiary Code, ", "") & _
                                                             IIf(sGroupBy.Contains("Payee Name"), " Payee Name, ", "") & _
                                                             "count{Beneficiary Code}=TotalInvPerDetail, " & _
                                                             "sum{Invoice Amount}=ChequeAmt", _
                                                             "", sGroupBy, _
                                                             False, "ChequeAmt", dTotalAmt)


                ' Totals here are formatted with '#0.00', which rounds to two decimals, so 10.1234
                ' is written as 10.12; GenerateOutputFormat instead keeps longer fractions through
                ' FormatAmount.
                If dTblSelect.Rows.Count > 0 Then
                    _PreviewTable.Rows(iID)("Total No. of Checks (H)") = dTblSelect.Rows(dTblSelect.Rows.Count - 1)("S.No.").ToString
                    _PreviewTable.Rows(iID)("Total Check Amount (H)") = dTotalAmt.ToString("#0.00")

                    _PreviewTable.Rows(iID)("Total No. of Checks (T)") = dTblSelect.Rows(dTblSelect.Rows.Count - 1)("S.No.").ToString
                    _PreviewTable.Rows(iID)("Total Check Amount (T)") = dTotalAmt.ToString("#0.00")

                End If

                Dim j As Integer = 0
                Dim x As Integer = 0
                Dim xBeneCode As String = ""
                Dim xPayeeName As String = ""
                Dim xConsoField As String = ""
                ' Each preview row is matched against the group rows on exactly the chosen key
                ' fields. The branches run from three keys down to one, so a two-key choice never
                ' falls into a one-key branch. On a match, the group's count and sum overwrite the
                ' row's Total Invoice No., Check Amount and Total Invoice Amount.
                For x = 0 To _PreviewTable.Rows.Count - 1
                    xBeneCode = _PreviewTable.Rows(x)("Beneficiary Code").ToString
                    xPayeeName = _PreviewTable.Rows(x)("Payee Name").ToString
                    xConsoField = _PreviewTable.Rows(x)("Consolidate Field").ToString

                    For j = 0 To dTblSelect.Rows.Count - 1

                        If sGroupBy.Contains("Beneficiary Code") AndAlso sGroupBy.Contains("Payee Name") AndAlso _
                            sGroupBy.Contains("Consolidate Field") Then

                            'Beneficiary Code / Payee Name/ Consolidation Field
                            If xBeneCode = dTblSelect.Rows(j)("Beneficiary Code").ToString AndAlso _
                                xPayeeName = dTblSelect.Rows(j)("Payee Name").ToString AndAlso _
                                xConsoField = dTblSelect.Rows(j)("Consolidate Field").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                ' With exactly one reference field and one append text, the text
                                ' goes in front of Invoice No. on the matched row, so prefix 'X-'
                                ' turns 123 into X-123; running consolidation again would add it
                                ' again.
                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If

                        ElseIf sGroupBy.Contains("Beneficiary Code") AndAlso sGroupBy.Contains("Payee Name") Then

                            'Beneficiary Code + PayeeName
                            If xBeneCode = dTblSelect.Rows(j)("Beneficiary Code").ToString AndAlso _
                                xPayeeName = dTblSelect.Rows(j)("Payee Name").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If

                        ElseIf sGroupBy.Contains("Beneficiary Code") AndAlso sGroupBy.Contains("Consolidate Field") Then

                            'Beneficiary Code / Consolidate Field
                            If xBeneCode = dTblSelect.Rows(j)("Beneficiary Code").ToString AndAlso _
                                xConsoField = dTblSelect.Rows(j)("Consolidate Field").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If

                        ElseIf Not sGroupBy.Contains("Beneficiary Code") AndAlso sGroupBy.Contains("Payee Name") AndAlso _
                                sGroupBy.Contains("Consolidate Field") Then

                            'PayeeName / Consolidation Field
                            If xPayeeName = dTblSelect.Rows(j)("Payee Name").ToString AndAlso _
                                xConsoField = dTblSelect.Rows(j)("Consolidate Field").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If

                        ElseIf sGroupBy.Contains("Beneficiary Code") AndAlso Not sGroupBy.Contains("Payee Name") AndAlso _
                                Not sGroupBy.Contains("Consolidate Field") Then

                            'Beneficiary Code
                            If xBeneCode = dTblSelect.Rows(j)("Beneficiary Code").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If

                        ElseIf Not sGroupBy.Contains("Beneficiary Code") AndAlso sGroupBy.Contains("Payee Name") AndAlso _
                                Not sGroupBy.Contains("Consolidate Field") Then

                            'Payee Name
                            If xPayeeName = dTblSelect.Rows(j)("Payee Name").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If

                        ElseIf Not sGroupBy.Contains("Beneficiary Code") AndAlso Not sGroupBy.Contains("Payee Name") AndAlso _
                            sGroupBy.Contains("Consolidate Field") Then

                            'Consolidation Field
                            If xConsoField = dTblSelect.Rows(j)("Consolidate Field").ToString Then

                                _PreviewTable.Rows(x)("Total Invoice No.") = dTblSelect.Rows(j)("TotalInvPerDetail").ToString
                                _PreviewTable.Rows(x)("Check Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Total Invoice Amount") = Convert.ToDecimal(dTblSelect.Rows(j)("ChequeAmt")).ToString("#0.00")
                                _PreviewTable.Rows(x)("Customer Code (T)") = _PreviewTable.Rows(x)("Customer Code (H)")

                                If _referenceFields.Count = 1 AndAlso _appendText.Count = 1 Then
                                    _PreviewTable.Rows(x)("Invoice No.") = _
                                    _appendText(0) & _PreviewTable.Rows(x)("Invoice No.").ToString
                                End If
                            End If
                        End If

                    Next
                Next

                'Clear D/I Sequence No
                For Each dRow As DataRow In _PreviewTable.Rows
                    ' Every Reference ID is cleared first, so all rows get a new ID from this run,
                    ' unlike GenerateOutputFormat, which keeps valid 25-character IDs.
                    dRow("Reference ID (D)") = ""
                    dRow("Reference ID (I)") = ""
                Next

                ' IDs use the same date plus 17-digit counter pattern, counted from 1 in row
                ' order.
                Dim iCount As Integer = 1
                For j = 0 To _PreviewTable.Rows.Count - 1
                    If _PreviewTable.Rows(j)("Reference ID (D)") = "" Then

                        xBeneCode = _PreviewTable.Rows(j)("Beneficiary Code").ToString
                        xPayeeName = _PreviewTable.Rows(j)("Payee Name").ToString
                        xConsoField = _PreviewTable.Rows(j)("Consolidate Field").ToString
                        sID = String.Format("{0}{1:00000000000000000}", sDate, iCount)
                        iCount += 1

                        _PreviewTable.Rows(j)("Reference ID (D)") = sID
                        _PreviewTable.Rows(j)("Reference ID (I)") = sID

                        For index = j + 1 To _PreviewTable.Rows.Count - 1
                            ' When Consolidate Field is a key, a later row must match it before
                            ' the other keys are compared. The inner branches then compare
                            ' Beneficiary Code and/or Payee Name; when neither is chosen,
                            ' Consolidate Field alone decides.
                            If _PreviewTable.Rows(index)("Reference ID (D)") = "" AndAlso _
                                (Not sGroupBy.Contains("Consolidate Field") OrElse _
                                 xConsoField = _PreviewTable.Rows(index)("Consolidate Field").ToString) Then

                                If sGroupBy.Contains("Beneficiary Code") AndAlso sGroupBy.Contains("Payee Name") Then
                                    'Beneficiary Code + PayeeName
                                    If xBeneCode = _PreviewTable.Rows(index)("Beneficiary Code").ToString AndAlso _
                                        xPayeeName = _PreviewTable.Rows(index)("Payee Name").ToString Then
                                        _PreviewTable.Rows(index)("Reference ID (D)") = sID
                                        _PreviewTable.Rows(index)("Reference ID (I)") = sID
                                    End If

                                ElseIf sGroupBy.Contains("Beneficiary Code") Then
                                    'Beneficiary Code 
                                    If xBeneCode = _PreviewTable.Rows(index)("Beneficiary Code").ToString Then
                                        _PreviewTable.Rows(index)("Reference ID (D)") = sID
                                        _PreviewTable.Rows(index)("Reference ID (I)") = sID
                                    End If

                                ElseIf sGroupBy.Contains("Payee Name") Then
                                    'PayeeName 
                                    If xPayeeName = _PreviewTable.Rows(index)("Payee Name").ToString Then
                                        _PreviewTable.Rows(index)("Reference ID (D)") = sID
                                        _PreviewTable.Rows(index)("Reference ID (I)") = sID
                                    End If

                                Else
                                    'Consolidate Field
                                    If xConsoField = _PreviewTable.Rows(index)("Consolidate Field").ToString Then
                                        _PreviewTable.Rows(index)("Reference ID (D)") = sID
                                        _PreviewTable.Rows(index)("Reference ID (I)") = sID
                                    End If

                                End If

                            End If
                        Next
                    End If
                Next

                ' Sorting by Reference ID gathers each payment's rows together, which GenerateFile
                ' needs; the sorted table replaces _PreviewTable before the rerun steps below read
                ' it.
                Dim dvTemp As DataView = _PreviewTable.DefaultView
                dvTemp.Sort = "[Reference ID (D)] ASC"
                _PreviewTable = dvTemp.ToTable("PreviewData")


                'Re-validation
                ValidationErrors.Clear()

                'Re-formatting amount
                FormatOutput()

                'Generate Header
                GenerateHeader()

                'Generate Trailer
                GenerateTrailer()

                'Re-validation data length
                ValidateDataLength()

                'Validate mandatory fields
                ValidateMandatoryFields()

                'Perform reformatting, field validation and populate Preview DataTable
                Validate()

                ' Runs after Validate, so its Total Invoice Amount checks see the totals rewritten
                ' above; IsConsolidated decides whether a non-positive total becomes a listed
                ' error or only raises the flag.
                ConversionValidation()

                ' Both counts equal the row count, because consolidation shares IDs between rows
                ' instead of merging them.
                _totalRecordCount = _PreviewTable.Rows.Count
                _consolidatedRecordCount = _PreviewTable.Rows.Count

            Catch ex As Exception
                ' Errors from any step, including the validations rerun above, surface with this
                ' prefix; changes already made to _PreviewTable are not undone.
                Throw New Exception("Error on Consolidating records: " & ex.Message.ToString)
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Writes the header line, then each payment's detail line followed by its invoice lines, then
    ''' the trailer line, and returns whatever SaveTextToFile returns. Columns are chosen by
    ''' position in TblBankFields key order: positions 4 to 10 form the detail line and 11 to 14 the
    ''' invoice line, so reordering or adding bank fields moves data between lines. Rows must
    ''' already be sorted by Reference ID (D), because a change of ID from the previous row starts a
    ''' new payment.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, _
                                           ByVal _sourceFile As String, _
                                           ByVal _outputFile As String, _
                                           ByVal _objMaster As Object) As Boolean

        Dim _generateFile As Boolean
        Dim outputFormats As String = String.Empty
        Dim sData As String = String.Empty
        Dim enclosure As String
        Dim numColumn As Integer = 0
        Dim colCount As Integer = 0
        ' Index of the last row; it is compared with the row counter numColumn so the final data
        ' line gets no line break of its own.
        Dim iCount As Integer = _PreviewTable.Rows.Count - 1
        Dim refID As String = String.Empty
        Dim _nfmaster As MasterTemplateNonFixed
        Dim _blnIsConsolidated As Boolean
        Dim sInvNo As String
        Dim sInvDate As String
        Dim dInvAmt As Decimal
        Dim zCount As Integer
        Try
            ' Only an object of exactly the MasterTemplateNonFixed type is accepted; a subclass
            ' instance also fails this check.
            If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
                _nfmaster = CType(_objMaster, MasterTemplateNonFixed)
            Else
                Throw New MagicException("Invalid master Template")
            End If
            ' With a blank enclosure, values are written bare; otherwise the trimmed character
            ' surrounds each value on the detail and invoice lines.
            If IsNothingOrEmptyString(_nfmaster.EnclosureCharacter) Then
                enclosure = ""
            Else
                enclosure = _nfmaster.EnclosureCharacter.Trim
            End If

            GenerateHeader()
            If _Header <> "" Then
                outputFormats &= _Header & vbCrLf
            End If

            _blnIsConsolidated = False
            sInvNo = String.Empty
            sInvDate = String.Empty
            dInvAmt = 0
            zCount = 0

            For Each _drRow As DataRow In _PreviewTable.Rows
                sData = ""
                colCount = 0

                ' On the first row of a new payment, all rows sharing its ID are counted to choose
                ' the layout; single quotes in the ID are doubled so it can sit inside the Select
                ' filter.
                If refID <> _drRow("Reference ID (D)").ToString Then
                    'Check if have Invoice > 35

                    zCount = _PreviewTable.Select("[Reference ID (D)] = '" + _drRow("Reference ID (D)").ToString.Replace("'", "''") + "'").Length
                    ' A payment with more than 35 invoices is collapsed into one invoice line. Its
                    ' detail line is written now with Total Invoice No. forced to 1, and the first
                    ' row's invoice number and date are kept. For example, 40 rows of 2.50 give
                    ' one detail line and one invoice line of 100.00.
                    If zCount > 35 Then
                        _drRow("Total Invoice No.") = "1"
                        For Each sKey As String In TblBankFields.Keys
                            If colCount < 4 OrElse colCount > 10 Then
                                colCount += 1
                                Continue For
                            End If
                            sData &= IIf(sData = "", "", ",") & enclosure & _drRow(sKey).ToString & enclosure
                            colCount += 1
                        Next
                        outputFormats &= sData & IIf(numColumn = iCount, "", vbCrLf)
                        sInvNo = _drRow("Invoice No.").ToString
                        sInvDate = _drRow("Invoice Date").ToString
                        _blnIsConsolidated = True
                    Else
                        _blnIsConsolidated = False
                    End If
                End If


                ' In collapsed mode, each row adds its amount and counts down. Only the payment's
                ' last row, where zCount reaches 0, writes the single invoice line with the kept
                ' invoice number and date and the summed amount. The row is changed in place, so
                ' _PreviewTable keeps these values afterwards.
                If _blnIsConsolidated Then
                    'Sum up amount
                    dInvAmt += Convert.ToDecimal(_drRow("Invoice Amount"))
                    zCount -= 1
                    If zCount = 0 Then
                        _drRow("Invoice No.") = sInvNo
                        _drRow("Invoice Date") = sInvDate
                        _drRow("Invoice Amount") = dInvAmt.ToString("#0.00")
                        dInvAmt = 0
                        For Each sKey As String In TblBankFields.Keys
                            If colCount < 11 OrElse colCount > 14 Then
                                colCount += 1
                                Continue For
                            End If

                            ' Position 11 gets no leading comma because it opens its own line.
                            sData &= IIf(sData = "", "", IIf(colCount = 11, "", ",")) & enclosure & _drRow(sKey).ToString & enclosure
                            colCount += 1
                        Next
                        outputFormats &= sData & IIf(numColumn = iCount, "", vbCrLf)
                    End If

                Else

                    ' With 35 or fewer invoices, a payment's first row writes positions 4 to 10, a
                    ' line break, then positions 11 to 14, giving the detail line and the first
                    ' invoice line; later rows of the same payment write only 11 to 14. A
                    ' two-invoice payment thus gives a detail line, invoice 1, then invoice 2.
                    For Each sKey As String In TblBankFields.Keys
                        If colCount < 4 OrElse colCount > 14 Then
                            colCount += 1
                            Continue For
                        End If

                        If refID <> _drRow("Reference ID (D)").ToString Then
                            sData &= IIf(sData = "", "", IIf(colCount = 11, "", ",")) & enclosure & _drRow(sKey).ToString & enclosure
                            ' Position 10 closes the detail line, so the invoice columns that
                            ' follow start on a new line.
                            If colCount = 10 Then sData &= vbCrLf
                        Else
                            If colCount > 10 Then
                                sData &= IIf(sData = "", "", IIf(colCount = 11, "", ",")) & enclosure & _drRow(sKey).ToString & enclosure
                            End If
                        End If
                        colCount += 1
                    Next
                    outputFormats &= sData & IIf(numColumn = iCount, "", vbCrLf)
                End If
                numColumn += 1
                ' Remembers this row's ID so the next row can tell whether a new payment starts.
                refID = _drRow("Reference ID (D)")
            Next


            GenerateTrailer()
            If _Trailer <> String.Empty Then
                ' The trailer is preceded by a line break because the last data line was written
                ' without one.
                outputFormats &= vbCrLf & _Trailer
            End If

            _generateFile = SaveTextToFile(outputFormats, _outputFile)

        Catch ex As Exception
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try

        Return _generateFile
    End Function
    ''' <summary>
    ''' Returns two-decimal text when the value has at most two decimals, and the value's full text
    ''' when it has more, so no digits are rounded away: 7 gives 7.00, 12.5 gives 12.50, and 1.2345
    ''' stays 1.2345. The test looks for a period in the value's own text.
    ''' </summary>
    Private Function FormatAmount(ByVal amount As Decimal) As String
        Dim _amount As String = String.Empty

        If amount.ToString.IndexOf(".") > 0 Then
            If amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length <= 2 Then
                _amount = amount.ToString("#0.00")
            Else
                _amount = amount
            End If
        Else
            _amount = amount.ToString("#0.00")
        End If

        Return _amount
    End Function

    ''' <summary>
    ''' Checks each row whose Total Invoice Amount parses. For consolidated data, a zero or negative
    ''' total becomes a listed error; otherwise it only raises _ErrorAtMandatoryField. In both
    ''' cases, text longer than the Total Invoice Amount field's DataLength also raises that flag,
    ''' so with a DataLength of 10, '1234567.891' (11 characters) raises it.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()

        Dim decValue As Decimal = 0
        Dim iRowCount As Integer = 0
        For Each _drRow As DataRow In _PreviewTable.Rows

            ' Rows whose total does not parse are skipped here; Validate already reports
            ' non-numeric text in this column.
            If Decimal.TryParse(_drRow("Total Invoice Amount"), decValue) Then
                If IsConsolidated Then
                    If decValue <= 0 Then
                        AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09050082"), "Record", iRowCount + 1, "Total Invoice Amount"), iRowCount + 1, True)
                    End If
                Else
                    If decValue <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                If _drRow("Total Invoice Amount").ToString.Length > TblBankFields("Total Invoice Amount").DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            iRowCount += 1
        Next

    End Sub


End Class
