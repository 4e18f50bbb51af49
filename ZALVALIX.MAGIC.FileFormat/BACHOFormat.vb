' Turns a table of payment rows into a fixed-width bank file made of one header line, one line per
' row, a single contra (Advice) line and a trailer line, all laid out by the TblBankFields
' mapping. Row 0 is shared state: it carries the header, contra and trailer columns as well as the
' first detail, so totals, Count and Hash Total are written there and read back from there by
' FormatOutput, GenerateHeader, GenerateTrailer, Validate and GenerateFile. GenerateOutputFormat
' or GenerateOutputFormat1 computes those totals, ApplyValueDate stamps the processing date, and
' FormatOutput pads and fills every cell. The validation methods then append FileFormatError
' entries and raise _ErrorAtMandatoryField. GenerateConsolidatedData merges rows by group-by
' fields, replaces _PreviewTable and re-runs formatting, header and trailer assembly and every
' validation, and GenerateFile writes whatever _PreviewTable holds at that point.
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

Public Class BACHOFormat : Inherits BaseFileFormat

#Region "Constant Variables"
    ''' <summary>
    ''' Fixed values that FormatOutput writes into the header (H_), detail (D_), contra (SBC_) and
    ''' trailer (T_) columns, and that Validate later compares exactly. Several are reused outside
    ''' their own column: BATCH, SBC_RESERVE_2 and T_RESERVE_3 also serve as the DD/DC Authorisation
    ''' Code and transaction code values.
    ''' </summary>
    Private Const HEADER_ID As String = "A"
    Private Const H_RESERVE_1 As String = "0"
    Private Const H_RESERVE_3 As String = "   "
    Private Const BATCH_PROOF_FLAG As String = " "
    Private Const H_RESERVE_4 As String = "  "
    Private Const DETAIL_ID As String = "D"
    Private Const D_RESERVE_1 As String = "0"
    Private Const EDS_CENTRE As String = "  "
    ''' <summary>
    ''' Four spaces; it also becomes the Authorisation Code for 'DD' rows and the default for a
    ''' blank Batch.
    ''' </summary>
    Private Const BATCH As String = "    "
    Private Const CLEARED_FUNDS_INDICATOR As String = " "
    Private Const D_RESERVE_3 As String = "0"
    ''' <summary>
    ''' "0000" also becomes the Authorisation Code for 'DC' rows, which Validate then requires.
    ''' </summary>
    Private Const SBC_RESERVE_2 As String = "0000"
    Private Const SBC_RESERVE_3 As String = "0"
    ''' <summary>
    ''' Written into SBC_Input Source on every row and compared exactly by Validate.
    ''' </summary>
    Private Const SBC_INPUT_SOURCE As String = "DE"
    Private Const TRAILER_ID As String = "T"
    Private Const T_RESERVE_1 As String = "000000"
    ''' <summary>
    ''' NET_VALUE and NET_SETTLEMENT overwrite the trailer cells unconditionally, both in
    ''' FormatOutput and in the consolidation step.
    ''' </summary>
    Private Const NET_VALUE As String = "000000000000000"
    Private Const SIGN As String = "C"
    Private Const NET_SETTLEMENT As String = "000000000000000"
    Private Const SIGN_OF_NET_SETTLEMENT As String = "C"
    Private Const T_RESERVE_2 As String = "0000000000000000000000000000000000000000000000000000000000000"
    ''' <summary>
    ''' "00" doubles as the contra SBC_Tran Code for 'DC' input and as the detail Tran Code required
    ''' for 'DD' input.
    ''' </summary>
    Private Const T_RESERVE_3 As String = "00"

#End Region


#Region "BACHO to BACHOI (Convert)"

    ''' <summary>
    ''' These hold the allowed values for header Bank/Supplier, header Branch/Site and detail Bank.
    ''' Validate fills them by splitting the mapping's DefaultValue on commas, and only while they
    ''' are empty. Once filled they are reused for the life of the instance. Entries are kept
    ''' exactly as split, with no trimming.
    ''' </summary>
    Protected H_BankList As New List(Of String)
    Protected H_BranchList As New List(Of String)
    Protected D_BankList As New List(Of String)

#End Region


#Region " File Open (Export) "

    ''' <summary>
    ''' The name returned by AmountFieldName. GenerateConsolidatedData and ConversionValidation also
    ''' use it directly to read and overwrite the amount cell.
    ''' </summary>
    Private Shared _amountFieldName As String = "Amount"
    ''' <summary>
    ''' These are detail-record columns only, exposed through EditableFields. No header, trailer or
    ''' SBC_ column is listed.
    ''' </summary>
    Private Shared _editableFields As String() = {"Detail ID", "D_Reserve (1)", "Bank", "Branch", "Account", _
        "Suffix", "Tran Code", "D_Reserve (2)", "Amount", "Input Source", _
        "EDS Centre", "Originating Bank", "Originating Branch", "Batch", "This Party Name", _
        "This Party Reference", "This Party Particulars", "This Party Analysis", "Other Party Name", "Other Party Reserve", _
        "Other Party Bank", "Other Party Branch", "Other Party Account", "Other Party Suffix", "Cleared Funds Indicator", _
        "Input Date", "Authorisation Code", "D_Reserve (3)"}

    ''' <summary>
    ''' For these columns an over-length value is still reported by ValidateDataLength, but it does
    ''' not set _ErrorAtMandatoryField. Besides the detail text fields, the list names five SBC_
    ''' text fields. Codes such as Bank, Branch, Account and Amount are absent, so over-long values
    ''' in them do set the flag.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Detail ID", "D_Reserve (1)", "D_Reserve (2)", "Batch", "This Party Name", _
              "This Party Reference", "This Party Particulars", "This Party Analysis", "Other Party Name", "Other Party Reserve", _
              "Other Party Bank", "Other Party Branch", "Other Party Account", "Other Party Suffix", "Cleared Funds Indicator", _
              "Input Date", "Authorisation Code", "D_Reserve (3)", "SBC_This Party Name", "SBC_This Party Reference", "SBC_This Party Particulars", _
              "SBC_This Party Analysis", "SBC_Other Party Name"}

    ''' <summary>
    ''' Same columns as _editableFields plus 'Consolidate Field'. GenerateConsolidatedData handles a
    ''' group-by list containing only 'Consolidate Field' specially when that column is blank on
    ''' every row.
    ''' </summary>
    Private Shared _validGroupByFields As String() = {"Detail ID", "D_Reserve (1)", "Bank", "Branch", "Account", _
        "Suffix", "Tran Code", "D_Reserve (2)", "Amount", "Input Source", _
        "EDS Centre", "Originating Bank", "Originating Branch", "Batch", "This Party Name", _
        "This Party Reference", "This Party Particulars", "This Party Analysis", "Other Party Name", "Other Party Reserve", _
        "Other Party Bank", "Other Party Branch", "Other Party Account", "Other Party Suffix", "Cleared Funds Indicator", _
        "Input Date", "Authorisation Code", "D_Reserve (3)", _
        "Consolidate Field"}

    ''' <summary>
    ''' Same columns as _editableFields. A reference field's values are joined with commas into the
    ''' merged row by GenerateConsolidatedData.
    ''' </summary>
    Private Shared _validReferenceFields As String() = {"Detail ID", "D_Reserve (1)", "Bank", "Branch", "Account", _
        "Suffix", "Tran Code", "D_Reserve (2)", "Amount", "Input Source", _
        "EDS Centre", "Originating Bank", "Originating Branch", "Batch", "This Party Name", _
        "This Party Reference", "This Party Particulars", "This Party Analysis", "Other Party Name", "Other Party Reserve", _
        "Other Party Bank", "Other Party Branch", "Other Party Account", "Other Party Suffix", _
        "Cleared Funds Indicator", "Input Date", "Authorisation Code", "D_Reserve (3)"}


    ''' <summary>
    ''' Shared, so the editable column list is available without an instance.
    ''' </summary>
    Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validGroupByFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validReferenceFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Returns the same text as the shared OutputFormatString below.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "BACHO"
        End Get
    End Property

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property


    ''' <summary>
    ''' Shared counterpart of FileFormatName, callable without an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "BACHO"
    End Function

#End Region

#Region " Validation "

    ''' <summary>
    ''' Checks that every mandatory mapped field has a non-empty cell. Header fields are examined
    ''' only on row 0 and trailer fields never. Every other mandatory field, detail and contra
    ''' alike, is examined on every row. Each gap adds a FileFormatError and sets
    ''' _ErrorAtMandatoryField. Any exception is rethrown as a MagicException that carries the
    ''' original message.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Try
            Dim recCount As Integer = 0

            ' recCount is the 0-based row index; it advances after all fields of a row have been
            ' checked.
            For Each row As DataRow In _PreviewTable.Rows

                For Each bankFieldName As String In TblBankFields.Keys

                    ' Past row 0 header fields are skipped, because only row 0 carries header
                    ' values.
                    If Not TblBankFields(bankFieldName).Header OrElse recCount <= 0 Then
                        ' A DBNull cell gives empty text through ToString, so it counts as missing
                        ' just like an empty string.
                        If Not TblBankFields(bankFieldName).Trailer AndAlso TblBankFields(bankFieldName).Mandatory AndAlso HelperModule.IsNothingOrEmptyString(row(bankFieldName).ToString()) Then
                            Dim valError As New FileFormatError()

                            valError.ColumnName = bankFieldName
                            valError.ColumnOrdinalNo = _PreviewTable.Columns(bankFieldName).Ordinal + 1

                            ' Under the guard above this is true only for header fields on row 0.
                            ' Header gaps are therefore reported as record 0, and everything else
                            ' uses a 1-based row number; for example, a gap on the third row is
                            ' record 3.
                            If (TblBankFields(bankFieldName).Header AndAlso recCount = 0) Then
                                valError.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", bankFieldName)
                                valError.RecordNo = recCount
                            Else
                                valError.Description = String.Format(MsgReader.GetString("E09030160"), "Record", recCount + 1, bankFieldName)
                                valError.RecordNo = recCount + 1
                            End If

                            _ValidationErrors.Add(valError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Next

                recCount += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Flags cells longer than the mapping's DataLength. Header and trailer fields are skipped here
    ''' because GenerateHeader and GenerateTrailer check them. Advice (contra) fields are checked
    ''' only on row 0, the row GenerateFile writes the contra line from. The length is taken of the
    ''' cell as it stands. Padding never shortens a value, so a value that was too long before
    ''' FormatOutput is still too long after it.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()

        Try
            Dim recCount As Integer = 0

            For Each row As DataRow In _PreviewTable.Rows

                For Each bankFieldName As String In TblBankFields.Keys

                    If Not (TblBankFields(bankFieldName).Header Or TblBankFields(bankFieldName).Trailer) Then
                        ' compare advice record into detail record, sbc_ prefix will be used for other than header/trailer and detail/advice
                        If Not ((TblBankFields(bankFieldName).Detail = "Advice") And (recCount > 0)) Then

                            ' DataLength.Value is read for every non-header, non-trailer field, so
                            ' each such mapping entry needs a DataLength.
                            If row(bankFieldName).ToString().Length > TblBankFields(bankFieldName).DataLength.Value Then
                                Dim valError As New FileFormatError

                                valError.ColumnName = bankFieldName
                                valError.ColumnOrdinalNo = _PreviewTable.Columns(bankFieldName).Ordinal + 1
                                ' Advice fields reach this point only on row 0, so their record
                                ' number is always 1, labelled 'Contra Record' with a blank
                                ' position.
                                If TblBankFields(bankFieldName).Detail = "Advice" Then
                                    valError.Description = String.Format(MsgReader.GetString("E09020050"), "Contra Record", "", bankFieldName, TblBankFields(bankFieldName).DataLength.Value)
                                    valError.RecordNo = recCount + 1
                                Else
                                    valError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", recCount + 1, bankFieldName, TblBankFields(bankFieldName).DataLength.Value)
                                    valError.RecordNo = recCount + 1
                                End If

                                _ValidationErrors.Add(valError)

                                ' An over-long auto-trimmable field such as 'This Party Name' gets
                                ' an error entry but leaves the flag untouched. An over-long
                                ' 'Account' also sets _ErrorAtMandatoryField.
                                If Not IsAutoTrimmable(bankFieldName) Then
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If
                Next

                recCount += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Computes the trailer and contra totals on row 0 in two passes. The first pass rejects a row
    ''' whose Amount or Account does not parse as Decimal, or whose non-blank Other Party Account
    ''' does not, before any cell is changed. The second pass optionally converts amounts from
    ''' dollars to cents, then sums amounts and account numbers. colName and countRow are kept
    ''' current so the catch blocks can name the failing record and column.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        'Retrieve Transaction Total & Credit to add in Trailer fields
        Dim sumEAITotal As Decimal = 0
        Dim countRow As Integer = 0
        Dim sumAccount As Decimal = 0
        Dim sumOtherAccount As Decimal = 0
        Dim colName As String = ""
        Dim Temp As Decimal

        Try

            ' On a failure this pass throws a MagicException with the 1-based record number. The
            ' MagicException catch below re-raises it with the same message.
            For Each objDataRow As DataRow In _PreviewTable.Rows
                If objDataRow("Amount") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", countRow + 1, "Amount"))
                Else
                    If Not Decimal.TryParse(objDataRow("Amount").ToString(), Temp) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", countRow + 1, "Amount"))
                    End If
                End If
                If Not Decimal.TryParse(objDataRow("Account").ToString(), Temp) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", countRow + 1, "Account"))
                End If
                ' A blank Other Party Account is allowed and is not parsed. And evaluates both
                ' sides, but TryParse only reports failure and does not throw.
                If (objDataRow("Other Party Account").ToString().Trim() <> String.Empty) And Not Decimal.TryParse(objDataRow("Other Party Account").ToString(), Temp) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", countRow + 1, "Other Party Account"))
                End If
                countRow = countRow + 1
            Next

            'Calculate Transaction Total & Credit
            countRow = 0
            ' countRow restarts so that errors in the summing pass again name the current row.
            For Each objDataRow As DataRow In _PreviewTable.Rows
                ' put the 'Amount' multiply by 100 if 'Amount in Dollar' is present 
                If _DataModel.IsAmountInDollars Then
                    If Not HelperModule.IsNothingOrEmptyString(objDataRow("Amount").ToString()) Then
                        ' Dollars become cents through Math.Round; for example 12.34 becomes 1234.
                        ' The cell is rewritten in place, so from here on the stored Amount is in
                        ' cents.
                        objDataRow("Amount") = Math.Round(Convert.ToDecimal(objDataRow("Amount").ToString()) * 100)
                    End If
                End If

                colName = "Amount"

                ' Each amount is rounded to a whole number before summing. For example, amounts
                ' 1234 and 566 give a total of 1800.
                sumEAITotal = sumEAITotal + Math.Round(Convert.ToDecimal(objDataRow("Amount").ToString()), 0)
                colName = "Account"
                ' Account numbers are summed as numbers, so leading zeros do not matter:
                ' '00012345' adds 12345.
                sumAccount = sumAccount + Convert.ToDecimal(objDataRow("Account").ToString())
                countRow = countRow + 1
            Next

            ' Row 0 carries the trailer and contra columns, so the same sum goes into Total Debit
            ' Amount, Total Credit Amount and SBC_Amount. FormatOutput later pads these values and
            ' derives Grand Total Amount from them.
            _PreviewTable.Rows(0)("Total Debit Amount") = sumEAITotal
            _PreviewTable.Rows(0)("Total Credit Amount") = sumEAITotal
            _PreviewTable.Rows(0)("SBC_Amount") = sumEAITotal

            ' Count is the number of rows plus one; for example, 5 rows give 6.
            _PreviewTable.Rows(0)("Count") = _PreviewTable.Rows.Count() + 1

            colName = "Other Party Account"

            ' Only row 0's Other Party Account joins the hash, and only once, whatever the number
            ' of rows. A blank value adds nothing.
            If _PreviewTable.Rows(0)("Other Party Account").ToString().Trim() <> String.Empty Then
                sumOtherAccount = Convert.ToDecimal(_PreviewTable.Rows(0)("Other Party Account").ToString())
            End If
            ' Hash Total keeps the last seven characters of the sum by dropping leading characters
            ' one at a time. For example, 14999999 becomes 4999999, while 9999999 stays unchanged.
            ' FormatOutput zero-pads the result to the mapping's width.
            _PreviewTable.Rows(0)("Hash Total") = sumAccount + sumOtherAccount
            If _PreviewTable.Rows(0)("Hash Total").ToString().Length > 7 Then
                While _PreviewTable.Rows(0)("Hash Total").ToString().Length > 7
                    _PreviewTable.Rows(0)("Hash Total") = _PreviewTable.Rows(0)("Hash Total").ToString().Remove(0, 1)
                End While
            End If
        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", countRow + 1, colName))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", countRow + 1, colName))
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same two-pass totals as GenerateOutputFormat but without the dollars-to-cents step.
    ''' It also fills, on every row, the composite other-party account columns, SBC_Authorisation
    ''' Code and SBC_Tran Code. The composite is the plain concatenation of Other Party Reserve,
    ''' Bank, Branch, Account and Suffix as the cells stand at this point. FormatOutput later
    ''' rebuilds it from the padded values.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()

        'Retrieve Transaction Total & Credit to add in Trailer fields
        Dim sumEAITotal As Decimal = 0
        Dim countRow As Integer = 0
        Dim sumAccount As Decimal = 0
        Dim sumOtherAccount As Decimal = 0
        Dim colName As String = ""
        Dim Temp As Decimal

        Try

            For Each objDataRow As DataRow In _PreviewTable.Rows
                If objDataRow("Amount") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", countRow + 1, "Amount"))
                Else
                    If Not Decimal.TryParse(objDataRow("Amount").ToString(), Temp) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", countRow + 1, "Amount"))
                    End If
                End If
                If Not Decimal.TryParse(objDataRow("Account").ToString(), Temp) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", countRow + 1, "Account"))
                End If
                If (objDataRow("Other Party Account").ToString().Trim() <> String.Empty) And Not Decimal.TryParse(objDataRow("Other Party Account").ToString(), Temp) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", countRow + 1, "Other Party Account"))
                End If
                countRow = countRow + 1
            Next

            'Calculate Transaction Total & Credit
            countRow = 0
            For Each objDataRow As DataRow In _PreviewTable.Rows

                colName = "Amount"

                ' As in GenerateOutputFormat, amounts are rounded to whole units before summing;
                ' here they are used as given, with no scaling by 100.
                sumEAITotal = sumEAITotal + Math.Round(Convert.ToDecimal(objDataRow("Amount").ToString()), 0)
                colName = "Account"
                sumAccount = sumAccount + Convert.ToDecimal(objDataRow("Account").ToString())

                'added for consolidated bacho
                'copy other party account to last flag set in input file
                objDataRow("Bank Account Number") = objDataRow("Other Party Reserve").ToString + objDataRow("Other Party Bank").ToString + objDataRow("Other Party Branch").ToString + objDataRow("Other Party Account").ToString + objDataRow("Other Party Suffix").ToString
                ' Both composite columns receive the identical string. For example, the parts '0',
                ' '12', '3456', '00001234' and '0001' give '0123456000012340001'.
                objDataRow("SBC_Other Party Account") = objDataRow("Other Party Reserve").ToString + objDataRow("Other Party Bank").ToString + objDataRow("Other Party Branch").ToString + objDataRow("Other Party Account").ToString + objDataRow("Other Party Suffix").ToString
                ' Copies the Authorisation Code as it stands; FormatOutput rewrites both cells
                ' later using the Input Source rule.
                objDataRow("SBC_Authorisation Code") = objDataRow("Authorisation Code").ToString

                ' Input Source is trimmed and upper-cased here, so ' dd ' also matches. DD gives
                ' SBC_Tran Code '50' and DC gives '00'. Any other source leaves the existing value
                ' for Validate to judge.
                If objDataRow("Input Source").ToString().Trim().ToUpper() = "DD" Then
                    objDataRow("SBC_Tran Code") = "50"
                ElseIf objDataRow("Input Source").ToString().Trim().ToUpper() = "DC" Then
                    objDataRow("SBC_Tran Code") = T_RESERVE_3
                End If

                'end added for consolidated bacho

                countRow = countRow + 1
            Next

            ' Row 0 receives the same totals, Count and Hash Total as in GenerateOutputFormat.
            _PreviewTable.Rows(0)("Total Debit Amount") = sumEAITotal
            _PreviewTable.Rows(0)("Total Credit Amount") = sumEAITotal
            _PreviewTable.Rows(0)("SBC_Amount") = sumEAITotal

            _PreviewTable.Rows(0)("Count") = _PreviewTable.Rows.Count() + 1

            colName = "Other Party Account"

            If _PreviewTable.Rows(0)("Other Party Account").ToString().Trim() <> String.Empty Then
                sumOtherAccount = Convert.ToDecimal(_PreviewTable.Rows(0)("Other Party Account").ToString())
            End If

            _PreviewTable.Rows(0)("Hash Total") = sumAccount + sumOtherAccount
            ' The same seven-character trimming as in GenerateOutputFormat: leading characters are
            ' removed until seven remain.
            If _PreviewTable.Rows(0)("Hash Total").ToString().Length > 7 Then
                While _PreviewTable.Rows(0)("Hash Total").ToString().Length > 7
                    _PreviewTable.Rows(0)("Hash Total") = _PreviewTable.Rows(0)("Hash Total").ToString().Remove(0, 1)
                End While
            End If
        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", countRow + 1, colName))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", countRow + 1, colName))
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try

    End Sub


#End Region

#Region " Apply Value Date "

    ''' <summary>
    ''' Stamps every row's Processing Date with ValueDate. The mapping's DateFormat is used with D
    ''' and Y lowered to .NET day and year specifiers, while M stays upper case for month; for
    ''' example 'DDMMYYYY' becomes 'ddMMyyyy'. enUSCulture makes the output independent of the
    ''' machine's culture. FormatOutput copies this value into Input Date and SBC_Input Date, so it
    ''' must run first for those cells to match.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()

        Try
            For Each row As DataRow In _PreviewTable.Rows
                row("Processing Date") = ValueDate.ToString(TblBankFields("Processing Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next

        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try

    End Sub

#End Region

#Region " Format Output "

    ''' <summary>
    ''' Normalises every row to the fixed-width layout. It writes the constant identifier and
    ''' reserve values, fills defaults for blank codes, zero-pads numeric codes on the left,
    ''' space-pads text on the right and upper-cases it, and mirrors detail values into the SBC_
    ''' contra columns. Header, contra and trailer columns are formatted on every row, although only
    ''' row 0's copies reach the file. Padding never truncates, and there is no Try block, so a
    ''' conversion failure propagates to the caller.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim recCount As Integer = 0
        For Each row As DataRow In _PreviewTable.Rows

            row("Header ID") = HEADER_ID
            row("H_Reserve (1)") = H_RESERVE_1
            ' Empty header bank and branch codes default to the literals '03' and '1350'. The
            ' Originating and Other Party bank and branch below use the same literals.
            If row("Bank/Supplier").ToString() = String.Empty Then
                row("Bank/Supplier") = "03"
            End If
            If row("Branch/Site").ToString() = String.Empty Then
                row("Branch/Site") = "1350"
            End If

            ' A value shorter than the width is trimmed and zero-padded on the left; for example
            ' '3' becomes '03' and an empty cell becomes '00'. A value already at or beyond the
            ' width is only upper-cased, not trimmed.
            If row("Destination Bank").ToString() = String.Empty Or row("Destination Bank").ToString().Trim().Length < 2 Then
                row("Destination Bank") = row("Destination Bank").ToString().Trim().PadLeft(2, "0")
            Else
                row("Destination Bank") = row("Destination Bank").ToString().ToUpper()
            End If

            If row("Destination Branch").ToString() = String.Empty Or row("Destination Branch").ToString().Trim().Length < 4 Then
                row("Destination Branch") = row("Destination Branch").ToString().Trim().PadLeft(4, "0")
            Else
                row("Destination Branch") = row("Destination Branch").ToString().ToUpper()
            End If

            ' H_Reserve (2) follows the same rule with a width of six, so an empty cell becomes
            ' '000000'.
            If row("H_Reserve (2)").ToString() = String.Empty Or row("H_Reserve (2)").ToString().Trim().Length < 6 Then
                row("H_Reserve (2)") = row("H_Reserve (2)").ToString().Trim().PadLeft(6, "0")
            Else
                row("H_Reserve (2)") = row("H_Reserve (2)").ToString().ToUpper()
            End If

            ' PadRight leaves a longer value intact, so an over-long Customer Name or User Id
            ' reaches GenerateHeader, which reports it and sets _ErrorAtMandatoryField.
            row("Customer Name") = row("Customer Name").ToString().PadRight(TblBankFields("Customer Name").DataLength, Chr(32)).ToUpper()
            row("User Id") = row("User Id").ToString().PadRight(TblBankFields("User Id").DataLength, Chr(32)).ToUpper()
            row("H_Reserve (3)") = H_RESERVE_3
            row("Batch-proof Flag") = BATCH_PROOF_FLAG
            row("H_Reserve (4)") = H_RESERVE_4

            row("Detail ID") = DETAIL_ID
            row("D_Reserve (1)") = D_RESERVE_1

            ' Numeric codes are trimmed and zero-padded on the left to the mapping width. For
            ' example, Branch '12' with width 4 becomes '0012'. A code longer than the width stays
            ' as it is.
            row("Bank") = row("Bank").ToString().Trim().PadLeft(TblBankFields("Bank").DataLength, "0")
            row("Branch") = row("Branch").ToString().Trim().PadLeft(TblBankFields("Branch").DataLength, "0")
            row("Account") = row("Account").ToString().Trim().PadLeft(TblBankFields("Account").DataLength, "0")

            row("Suffix") = row("Suffix").ToString().Trim().PadLeft(TblBankFields("Suffix").DataLength, "0")

            ' D_Reserve (2) is padded on the right with zeros, not spaces; for example 'a' with
            ' width 3 becomes 'A00'.
            row("D_Reserve (2)") = row("D_Reserve (2)").ToString().ToUpper.Trim().PadRight(TblBankFields("D_Reserve (2)").DataLength, "0").ToUpper

            ' A negative amount keeps its sign in front of the zero padding, so the total width
            ' still equals DataLength. With width 10, '-250' becomes '-000000250'. GenerateFile
            ' drops the sign when it writes the detail lines.
            If row("Amount").ToString().StartsWith("-") Then
                row("Amount") = "-" + Math.Abs(Convert.ToDecimal(row("Amount").ToString())).ToString().PadLeft(TblBankFields("Amount").DataLength - 1, "0")
            Else
                row("Amount") = row("Amount").ToString().Trim().PadLeft(TblBankFields("Amount").DataLength, "0")
            End If
            row("EDS Centre") = EDS_CENTRE

            If row("Originating Bank").ToString().Trim() = String.Empty Then
                row("Originating Bank") = "03"
            End If

            If row("Originating Branch").ToString().Trim() = String.Empty Then
                row("Originating Branch") = "1350"
            End If

            ' A blank batch becomes BATCH (four spaces). Any other value is upper-cased without
            ' padding or trimming.
            row("Batch") = IIf(row("Batch").ToString().Trim() = String.Empty, BATCH, row("Batch").ToString().ToUpper())
            row("This Party Name") = row("This Party Name").ToString().PadRight(TblBankFields("This Party Name").DataLength, Chr(32)).ToUpper()
            row("This Party Reference") = row("This Party Reference").ToString().PadRight(TblBankFields("This Party Reference").DataLength, Chr(32)).ToUpper()
            row("This Party Particulars") = row("This Party Particulars").ToString().PadRight(TblBankFields("This Party Particulars").DataLength, Chr(32)).ToUpper()
            row("This Party Analysis") = row("This Party Analysis").ToString().PadRight(TblBankFields("This Party Analysis").DataLength, Chr(32)).ToUpper()

            row("Other Party Name") = row("Other Party Name").ToString().PadRight(TblBankFields("Other Party Name").DataLength, Chr(32)).ToUpper()
            ' Other Party Reserve is forced to '0' on every row, so the composite account numbers
            ' built below start with '0'.
            row("Other Party Reserve") = "0"
            If row("Other Party Bank").ToString().Trim() = String.Empty Then
                row("Other Party Bank") = "03"
            End If

            If row("Other Party Branch").ToString().Trim() = String.Empty Then
                row("Other Party Branch") = "1350"
            End If

            ' The other-party account and suffix are trimmed and zero-padded like the detail
            ' account, ahead of the composite and modulus checks.
            row("Other Party Account") = row("Other Party Account").ToString().Trim().PadLeft(TblBankFields("Other Party Account").DataLength, "0")
            row("Other Party Suffix") = row("Other Party Suffix").ToString().Trim().PadLeft(TblBankFields("Other Party Suffix").DataLength, "0")

            row("Cleared Funds Indicator") = CLEARED_FUNDS_INDICATOR
            ' Input Date is copied from Processing Date, so after ApplyValueDate every row's Input
            ' Date matches the header's processing date.
            row("Input Date") = row("Processing Date").ToString()

            ' Authorisation Code is overwritten according to Input Source: DC gives '0000' and DD
            ' gives four spaces, matching what Validate requires. Other sources keep the input
            ' value. This comparison ignores case but does not trim Input Source.
            If row("Input Source").ToString().Equals("DC", StringComparison.InvariantCultureIgnoreCase) Then
                row("Authorisation Code") = SBC_RESERVE_2
            ElseIf row("Input Source").ToString().Equals("DD", StringComparison.InvariantCultureIgnoreCase) Then
                row("Authorisation Code") = BATCH
            End If
            row("D_Reserve (3)") = D_RESERVE_3

            ' The contra identifier reuses DETAIL_ID, and Validate requires exactly that value.
            row("SBC ID") = DETAIL_ID
            ' Built after padding, so it joins the padded Reserve, Bank, Branch, Account and
            ' Suffix. SBC_Other Party Account receives the same string further down.
            row("Bank Account Number") = row("Other Party Reserve").ToString + row("Other Party Bank").ToString + row("Other Party Branch").ToString + row("Other Party Account").ToString + row("Other Party Suffix").ToString

            '----------Consolidation----------
            If row("Input Source").ToString().Trim().ToUpper() = "DD" Then
                row("SBC_Tran Code") = "50"
            ElseIf row("Input Source").ToString().Trim().ToUpper() = "DC" Then
                row("SBC_Tran Code") = T_RESERVE_3
            End If
            '--------------End------------

            'applicable for SBC for EGHO only
            row("SBC_Reserve (2)") = SBC_RESERVE_2

            ' A negative contra amount is replaced by the total when the total is not negative.
            ' The result is then padded like Amount, keeping a leading minus inside the width.
            If row("SBC_Amount").ToString().StartsWith("-") And Not row("Total Credit Amount").ToString().StartsWith("-") Then
                row("SBC_Amount") = row("Total Credit Amount").Trim().PadLeft(TblBankFields("SBC_Amount").DataLength.Value, "0")
            End If
            If row("SBC_Amount").ToString().StartsWith("-") Then
                row("SBC_Amount") = "-" + Math.Abs(Convert.ToDecimal(row("SBC_Amount").ToString())).ToString().PadLeft(TblBankFields("SBC_Amount").DataLength - 1, "0")
            Else
                row("SBC_Amount") = row("SBC_Amount").ToString().Trim().PadLeft(TblBankFields("SBC_Amount").DataLength, "0")
            End If
            ' The contra line takes fixed input-source and EDS values. It copies the originating
            ' codes and the upper-cased batch from this row's detail values, which were defaulted
            ' above.
            row("SBC_Input Source") = SBC_INPUT_SOURCE
            row("SBC_EDS Centre") = EDS_CENTRE
            row("SBC_Originating Bank") = row("Originating Bank")
            row("SBC_Originating Branch") = row("Originating Branch")

            row("SBC_Batch") = row("Batch").ToString().ToUpper()

            row("SBC_This Party Name") = row("SBC_This Party Name").ToString().PadRight(TblBankFields("SBC_This Party Name").DataLength, Chr(32)).ToUpper()
            row("SBC_This Party Reference") = row("SBC_This Party Reference").ToString().PadRight(TblBankFields("SBC_This Party Reference").DataLength, Chr(32)).ToUpper()
            row("SBC_This Party Particulars") = row("SBC_This Party Particulars").ToString().PadRight(TblBankFields("SBC_This Party Particulars").DataLength, Chr(32)).ToUpper()
            row("SBC_This Party Analysis") = row("SBC_This Party Analysis").ToString().PadRight(TblBankFields("SBC_This Party Analysis").DataLength, Chr(32)).ToUpper()

            row("SBC_Other Party Name") = row("SBC_Other Party Name").ToString().PadRight(TblBankFields("SBC_Other Party Name").DataLength, Chr(32)).ToUpper()
            row("SBC_Other Party Account") = row("Other Party Reserve").ToString + row("Other Party Bank").ToString + row("Other Party Branch").ToString + row("Other Party Account").ToString + row("Other Party Suffix").ToString
            row("SBC_Cleared Funds Indicator") = CLEARED_FUNDS_INDICATOR
            ' The contra input date is also taken from Processing Date, so Validate's SBC_Input
            ' Date check applies the same window to the same date.
            row("SBC_Input Date") = row("Processing Date").ToString()

            ' Copied after Authorisation Code was rewritten above, so the contra code follows the
            ' same DC/DD rule.
            row("SBC_Authorisation Code") = row("Authorisation Code").ToString()

            row("SBC_Reserve (3)") = D_RESERVE_3

            row("Trailer ID") = TRAILER_ID
            ' Count and Hash Total are zero-padded on every row; an empty cell becomes all zeros.
            row("Count") = row("Count").ToString().Trim().PadLeft(TblBankFields("Count").DataLength, "0")
            row("Hash Total") = row("Hash Total").ToString().Trim().PadLeft(TblBankFields("Hash Total").DataLength, "0")
            row("T_Reserve (1)") = T_RESERVE_1

            ' Total Debit Amount is set from the padded Total Credit Amount in both branches, so
            ' the two trailer totals are identical after this step.
            If row("Total Credit Amount").ToString().StartsWith("-") Then
                row("Total Credit Amount") = "-" + Math.Abs(Convert.ToDecimal(row("Total Credit Amount").ToString())).ToString().PadLeft(TblBankFields("Total Credit Amount").DataLength - 1, "0")
                row("Total Debit Amount") = row("Total Credit Amount")
            Else
                row("Total Credit Amount") = row("Total Credit Amount").ToString().Trim().PadLeft(TblBankFields("Total Credit Amount").DataLength, "0")
                row("Total Debit Amount") = row("Total Credit Amount")
            End If

            ' Net Value, Sign, Net Settlement and its sign are fixed on every row. Validate
            ' compares Sign and Sign of Net Settlement exactly against these constants.
            row("Net Value") = NET_VALUE
            row("Sign") = SIGN

            ' Only row 0 gets a Grand Total Amount: credit plus debit, which is twice the credit
            ' total. For example, '000000000012345' in both gives 24690, which is then padded to
            ' the mapping width. A negative sum keeps its sign ahead of the padding.
            If recCount = 0 Then
                row("Grand Total Amount") = Convert.ToDecimal(row("Total Credit Amount")) + Convert.ToDecimal(row("Total Debit Amount"))
                If row("Grand Total Amount").ToString().StartsWith("-") Then
                    row("Grand Total Amount") = "-" + Math.Abs(Convert.ToDecimal(row("Grand Total Amount").ToString())).ToString().PadLeft(TblBankFields("Grand Total Amount").DataLength - 1, "0")
                Else
                    row("Grand Total Amount") = row("Grand Total Amount").ToString().PadLeft(TblBankFields("Grand Total Amount").DataLength, "0")
                End If
            End If

            row("Net Settlement") = NET_SETTLEMENT
            row("Sign of Net Settlement") = SIGN_OF_NET_SETTLEMENT
            row("T_Reserve (2)") = T_RESERVE_2
            row("T_Reserve (3)") = T_RESERVE_3

            ' Every later row gets row 0's already formatted SBC_Amount, so the contra amount is
            ' the same on all rows; row 0 keeps its own.
            row("SBC_Amount") = IIf(recCount > 0, _PreviewTable.Rows(0)("SBC_Amount").ToString(), row("SBC_Amount").ToString())

            recCount += 1
        Next

    End Sub

#End Region

#Region " Generate "

    ''' <summary>
    ''' Builds _Header by concatenating row 0's value for every header field, in TblBankFields
    ''' enumeration order and without separators, so the table needs at least one row. An over-long
    ''' value is reported as a header error at record 0 but is still written whole. Only Processing
    ''' Date, Customer Name and User Id also set _ErrorAtMandatoryField. Any exception is rethrown
    ''' as a plain Exception with its message.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()

        Try
            ' Reset first, so a second call does not append to the previous header.
            _Header = String.Empty
            For Each bankField As MapBankField In TblBankFields.Values

                If bankField.Header Then
                    If _PreviewTable.Rows(0)(bankField.BankField).ToString().Length > TblBankFields(bankField.BankField).DataLength.Value Then
                        Dim valError As New FileFormatError

                        valError.ColumnName = bankField.BankField
                        valError.ColumnOrdinalNo = _PreviewTable.Columns(bankField.BankField).Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09020050"), "Header ", "", bankField.BankField, TblBankFields(bankField.BankField).DataLength.Value)
                        valError.RecordNo = 0
                        _ValidationErrors.Add(valError)

                        Select Case bankField.BankField
                            Case "Processing Date", "Customer Name", "User Id"
                                _ErrorAtMandatoryField = True
                        End Select
                    End If
                    ' The cell is appended untruncated, so an over-long value widens the header
                    ' line.
                    _Header &= _PreviewTable.Rows(0)(bankField.BankField).ToString()
                End If
            Next

        Catch ex As Exception
            Throw New Exception("Error on generating Header Record : " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Builds _Trailer the same way from row 0's trailer fields. Over-long values are reported
    ''' without setting _ErrorAtMandatoryField. The totals must already be formatted by
    ''' FormatOutput, because the cells are appended exactly as they stand.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()

        Try
            ' Reset first, so repeated calls, as made by GenerateConsolidatedData, start from an
            ' empty trailer.
            _Trailer = String.Empty
            For Each bankField As MapBankField In TblBankFields.Values
                If bankField.Trailer Then
                    If _PreviewTable.Rows(0)(bankField.BankField).ToString().Length > TblBankFields(bankField.BankField).DataLength.Value Then
                        Dim valError As New FileFormatError

                        valError.ColumnName = bankField.BankField
                        valError.ColumnOrdinalNo = _PreviewTable.Columns(bankField.BankField).Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer ", "", bankField.BankField, TblBankFields(bankField.BankField).DataLength.Value)
                        valError.RecordNo = 0
                        _ValidationErrors.Add(valError)
                    End If

                    ' If SBC is empty and amt remove negative sign
                    ' Remove negative amt due to different layout 
                    ' use in consolidated file
                    If IsConsolidated Then
                        Select Case bankField.BankField
                            Case "Total Credit Amount", "Total Debit Amount", "Grand Total Amount"
                                If _PreviewTable.Rows(0)(bankField.BankField).ToString().StartsWith("-") Then
                                    ' The cell in row 0 is changed itself, and the width stays the
                                    ' same: '-00000012345' becomes '000000012345'. The length
                                    ' check above has already run on the signed value.
                                    _PreviewTable.Rows(0)(bankField.BankField) = _PreviewTable.Rows(0)(bankField.BankField).ToString().Replace("-", "0")
                                End If
                        End Select
                    End If

                    _Trailer &= _PreviewTable.Rows(0)(bankField.BankField).ToString()
                End If
            Next

        Catch ex As Exception
            Throw New Exception("Error on Conversion(GenerateTrailer) : " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Runs the field-level rules over every row, adding FileFormatError entries and, for most
    ''' rules, setting _ErrorAtMandatoryField. Row 0 also gets the header, contra (SBC_) and trailer
    ''' checks and supplies the settlement account that later rows are compared with; every row gets
    ''' the detail checks. Free-text party fields are rewritten with disallowed characters replaced
    ''' by spaces. In consolidated mode, non-positive trailer totals become their absolute value.
    ''' Any exception is rethrown as a plain Exception with its message.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim accountNumber As String = String.Empty
        Dim valError As FileFormatError
        Dim rowNum As Integer = 0

        ' numericRegex matches any character other than a digit or '-', so IsMatch means "not
        ' numeric". An empty string passes, and so does '12-3'.
        Dim numericRegex As Regex = New Regex("[^0-9\-]", RegexOptions.Compiled)
        ' The allowed set is letters, digits, whitespace and the listed punctuation. regex201, and
        ' regex2 below built from the same pattern, matches any single character outside it.
        Dim pattern As String = "[^0-9A-Za-z\s" + Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") + "\-\=\]]"
        Dim regex201 As Regex = New Regex(pattern, RegexOptions.Compiled)


        rowNum = 0
        If TblBankFields.ContainsKey("Bank/Supplier") AndAlso H_BankList.Count = 0 Then
            ' For example, a DefaultValue of '11,12' gives the entries '11' and '12'.
            H_BankList.AddRange(TblBankFields("Bank/Supplier").DefaultValue.Split(","))
        End If
        If TblBankFields.ContainsKey("Branch/Site") AndAlso H_BranchList.Count = 0 Then
            H_BranchList.AddRange(TblBankFields("Branch/Site").DefaultValue.Split(","))
        End If
        If TblBankFields.ContainsKey("Bank") AndAlso D_BankList.Count = 0 Then
            D_BankList.AddRange(TblBankFields("Bank").DefaultValue.Split(","))
        End If

        Try

            For Each objDataRow As DataRow In _PreviewTable.Rows

#Region "Validation level 1"

                ' Header, contra and trailer columns live on row 0, so these checks run once.
                If rowNum = 0 Then
#Region "-Header Record Validation"

                    ' The header identifier must be exactly HEADER_ID; an empty cell fails the
                    ' same way.
                    If objDataRow("Header ID").ToString() = String.Empty Or Not objDataRow("Header ID").ToString() = "A" Then
                        valError = New FileFormatError()
                        With valError
                            .ColumnName = "Header ID"
                            .ColumnOrdinalNo = _PreviewTable.Columns("Header ID").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030050"), "Header", "", "Header ID", "A")
                            .RecordNo = rowNum
                        End With
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If
                    ' The upper-cased cell must equal one list entry exactly. An empty list
                    ' rejects every value.
                    If H_BankList.IndexOf(objDataRow("Bank/Supplier").ToString().ToUpper()) = -1 Then
                        valError = New FileFormatError
                        valError.ColumnName = "Bank/Supplier"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Bank/Supplier").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030100"), "Header", "", "Bank/Supplier")
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True

                    End If
                    If H_BranchList.IndexOf(objDataRow("Branch/Site").ToString().ToUpper()) = -1 Then
                        valError = New FileFormatError
                        valError.ColumnName = "Branch/Site"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Branch/Site").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030100"), "Header", "", "Branch/Site")
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True

                    End If

                    ' This local hides the ValueDate used by ApplyValueDate inside this block and
                    ' is reused for SBC_Input Date below. Because And evaluates both sides,
                    ' IsDateDataType runs even for a blank cell, but the blank test alone already
                    ' sends it to the format error.
                    Dim ValueDate As Date
                    If objDataRow("Processing Date").ToString().Trim() <> String.Empty And HelperModule.IsDateDataType(objDataRow("Processing Date").ToString().Trim(), "", TblBankFields("Processing Date").DateFormat, ValueDate, True) Then
                        If ValueDate < Date.Today() Or ValueDate > Date.Today.AddDays(25) Then
                            'Processing Date must be within 25 calendar days from today's date.
                            'If today date is 3-7-2014, the processing date must be within 3-7-2014 and 28-7-2014. Or these dates can't be accepted as valid.
                            valError = New FileFormatError
                            valError.ColumnName = "Processing Date"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("Processing Date").Ordinal + 1
                            valError.Description = String.Format("Header: {0} Field: 'Processing Date' must be within 25 calendar days from today's date.", rowNum)
                            valError.RecordNo = rowNum

                            _ValidationErrors.Add(valError)
                            _ErrorAtMandatoryField = True
                        End If
                        ' With its default first day, Weekday returns 1 for Sunday and 7 for
                        ' Saturday, so a weekend date is rejected.
                        If Weekday(ValueDate) = 1 Or (Weekday(ValueDate) = 7) Then
                            valError = New FileFormatError
                            valError.ColumnName = "Processing Date"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("Processing Date").Ordinal + 1
                            valError.Description = String.Format(MsgReader.GetString("E09020030"), "Header", "", "Processing Date")
                            valError.RecordNo = rowNum
                            _ValidationErrors.Add(valError)

                            _ErrorAtMandatoryField = True

                        End If
                    Else
                        valError = New FileFormatError
                        valError.ColumnName = "Processing Date"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Processing Date").Ordinal + 1
                        ' A blank or unparseable date is reported together with the mapping's
                        ' expected DateFormat.
                        valError.Description = String.Format(MsgReader.GetString("E09030060"), "Header", "", "Processing Date", TblBankFields("Processing Date").DateFormat)
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True

                    End If

#End Region

#Region "Validation for SBC Information"
                    '----------Verify SBC Information----------
                    If objDataRow("SBC ID").ToString() = String.Empty Or Not objDataRow("SBC ID").ToString() = DETAIL_ID Then
                        ' Contra errors are labelled 'Contra Record' and numbered record 1 (rowNum
                        ' + 1 on row 0).
                        valError = New FileFormatError
                        With valError
                            .ColumnName = "SBC ID"
                            .ColumnOrdinalNo = _PreviewTable.Columns("SBC ID").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030050"), "Contra Record", "", "SBC ID", DETAIL_ID)
                            .RecordNo = rowNum + 1
                        End With
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True

                    End If

                    'Check SBC_Tran Code, validation rule: Tran_Code N/A, the format is incorrect Error Code: E09030020
                    If numericRegex.IsMatch(objDataRow("SBC_Tran Code").ToString()) Then
                        ' SBC_Tran Code must consist only of digits and '-'; an empty code passes
                        ' this test.
                        valError = New FileFormatError
                        With valError
                            .ColumnName = "SBC_Tran Code"
                            .ColumnOrdinalNo = _PreviewTable.Columns("SBC_Tran Code").Ordinal + 1

                            'Tran_Code is N/A, the format is incorrect
                            .Description = String.Format(MsgReader.GetString("E09030020"), "Contra Record", "", "SBC_Tran Code")
                            .RecordNo = rowNum + 1
                        End With
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If

                    ' The DD/DC pairing is checked only when both SBC_Tran Code and Input Source
                    ' are non-empty. Input Source is compared here ignoring case but untrimmed.
                    ' The contra code must be '50' for DD and '00' for DC, while the detail Tran
                    ' Code rule further down wants '50' or '52' for DC and '00' for DD.
                    If objDataRow("SBC_Tran Code").ToString() <> String.Empty AndAlso objDataRow("Input Source").ToString() <> String.Empty Then
                        If objDataRow("Input Source").ToString.Equals("DD", StringComparison.InvariantCultureIgnoreCase) Then
                            If objDataRow("SBC_Tran Code").ToString() <> "50" Then
                                valError = New FileFormatError
                                With valError
                                    .ColumnName = "SBC_Tran Code"
                                    .ColumnOrdinalNo = _PreviewTable.Columns("SBC_Tran Code").Ordinal + 1
                                    .Description = String.Format(MsgReader.GetString("E09030050"), "Contra Record", "", "SBC_Tran Code", "50 when 'Input Source' in Detail record is 'DD'")
                                    .RecordNo = rowNum + 1
                                End With
                                _ValidationErrors.Add(valError)

                                _ErrorAtMandatoryField = True
                            End If
                        End If
                        If objDataRow("Input Source").ToString.Equals("DC", StringComparison.InvariantCultureIgnoreCase) Then
                            If objDataRow("SBC_Tran Code").ToString <> T_RESERVE_3 Then
                                valError = New FileFormatError
                                With valError
                                    .ColumnName = "SBC_Tran Code"
                                    .ColumnOrdinalNo = _PreviewTable.Columns("SBC_Tran Code").Ordinal + 1
                                    .Description = String.Format(MsgReader.GetString("E09030050"), "Contra Record", "", "SBC_Tran Code", "00 when 'Input Source' in Detail record is 'DC'")
                                    .RecordNo = rowNum + 1
                                End With
                                _ValidationErrors.Add(valError)

                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If

                    ' FormatOutput writes SBC_INPUT_SOURCE ('DE') into this cell, so a formatted
                    ' row passes.
                    If objDataRow("SBC_Input Source") <> SBC_INPUT_SOURCE Then
                        valError = New FileFormatError
                        With valError
                            .ColumnName = "SBC_Input Source"
                            .ColumnOrdinalNo = _PreviewTable.Columns("SBC_Input Source").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030050"), "Contra Record", "", "SBC_Input Source", SBC_INPUT_SOURCE)
                            .RecordNo = rowNum + 1
                        End With
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If

                    If objDataRow("SBC_This Party Name").ToString.Length > 0 Then
                        ' The contra free-text fields are cleaned in place before the
                        ' invalid-character scan at the end of the loop. Stray characters here
                        ' become spaces instead of errors.
                        objDataRow("SBC_This Party Name") = regex201.Replace(objDataRow("SBC_This Party Name").ToString(), " ")
                    End If
                    If objDataRow("SBC_This Party Reference").ToString.Length > 0 Then
                        objDataRow("SBC_This Party Reference") = regex201.Replace(objDataRow("SBC_This Party Reference").ToString(), " ")

                    End If
                    If objDataRow("SBC_This Party Particulars").ToString.Length > 0 Then
                        objDataRow("SBC_This Party Particulars") = regex201.Replace(objDataRow("SBC_This Party Particulars").ToString(), " ")
                    End If
                    If objDataRow("SBC_This Party Analysis").ToString.Length > 0 Then
                        objDataRow("SBC_This Party Analysis") = regex201.Replace(objDataRow("SBC_This Party Analysis").ToString(), " ")
                    End If

                    If objDataRow("SBC_Other Party Name").ToString.Length > 0 Then
                        objDataRow("SBC_Other Party Name") = regex201.Replace(objDataRow("SBC_Other Party Name").ToString(), " ")
                    End If

                    ' Applies the same blank, format, 25-day window and weekend rules as
                    ' Processing Date to the contra input date, reported as record 1.
                    If objDataRow("SBC_Input Date").ToString().Trim() <> String.Empty And HelperModule.IsDateDataType(objDataRow("SBC_Input Date").ToString().Trim(), "", TblBankFields("SBC_Input Date").DateFormat, ValueDate, True) Then
                        If ValueDate < Date.Today() Or ValueDate > Date.Today.AddDays(25) Then

                            valError = New FileFormatError
                            valError.ColumnName = "SBC_Input Date"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("SBC_Input Date").Ordinal + 1
                            valError.Description = String.Format("Contra Record: Field: 'SBC_Input Date' must be within 25 calendar days from today's date.")
                            valError.RecordNo = rowNum + 1
                            _ValidationErrors.Add(valError)
                            _ErrorAtMandatoryField = True

                        End If
                        If Weekday(ValueDate) = 1 Or (Weekday(ValueDate) = 7) Then
                            valError = New FileFormatError
                            valError.ColumnName = "SBC_Input Date"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("SBC_Input Date").Ordinal + 1
                            valError.Description = String.Format(MsgReader.GetString("E09020030"), "Contra Record", "", "SBC_Input Date")
                            valError.RecordNo = rowNum + 1
                            _ValidationErrors.Add(valError)
                            _ErrorAtMandatoryField = True
                        End If
                    Else
                        valError = New FileFormatError
                        valError.ColumnName = "SBC_Input Date"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("SBC_Input Date").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030060"), "Contra Record", "", "SBC_Input Date", TblBankFields("SBC_Input Date").DateFormat)
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If
#End Region

#Region "-Trailer Record Validation"
                    ' The trailer identifier must be exactly TRAILER_ID; these errors are reported
                    ' as record 0.
                    If objDataRow("Trailer ID").ToString() = String.Empty Or Not objDataRow("Trailer ID").ToString() = TRAILER_ID Then
                        valError = New FileFormatError
                        valError.ColumnName = "Trailer ID"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Trailer ID").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Trailer", "", "Trailer ID", TRAILER_ID)
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If

                    ' Val reads the leading numeric part, so '-000012345' gives -12345 and an
                    ' empty cell gives 0. In consolidated mode a non-positive total is swapped for
                    ' its absolute value, unpadded. Otherwise an error is added, but
                    ' _ErrorAtMandatoryField is left alone.
                    If Val(objDataRow("Total Credit Amount").ToString().Trim()) <= 0 Then
                        If IsConsolidated Then
                            objDataRow("Total Credit Amount") = Math.Abs(Convert.ToDecimal(objDataRow("Total Credit Amount").ToString()))
                        Else
                            valError = New FileFormatError
                            valError.ColumnName = "Total Credit Amount"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("Total Credit Amount").Ordinal + 1
                            valError.Description = String.Format(MsgReader.GetString("E09030110"), "Trailer", "", "Total Credit Amount", "0")
                            valError.RecordNo = rowNum
                            _ValidationErrors.Add(valError)
                        End If

                    End If

                    ' The debit total follows the same rule; after FormatOutput it always equals
                    ' the credit total.
                    If Val(objDataRow("Total Debit Amount").ToString().Trim()) <= 0 Then
                        If IsConsolidated Then
                            objDataRow("Total Debit Amount") = Math.Abs(Convert.ToDecimal(objDataRow("Total Debit Amount").ToString()))
                        Else
                            valError = New FileFormatError
                            valError.ColumnName = "Total Debit Amount"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("Total Debit Amount").Ordinal + 1
                            valError.Description = String.Format(MsgReader.GetString("E09030110"), "Trailer", "", "Total Debit Amount", "0")
                            valError.RecordNo = rowNum
                            _ValidationErrors.Add(valError)
                        End If
                    End If

                    If objDataRow("Sign").ToString() = String.Empty Or Not objDataRow("Sign").ToString() = SIGN Then
                        valError = New FileFormatError
                        valError.ColumnName = "Sign"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Sign").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Trailer", "", "Sign", SIGN)
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If

                    ' Grand Total Amount is twice the credit total, so it is non-positive exactly
                    ' when the credit total is.
                    If Val(objDataRow("Grand Total Amount").ToString().Trim()) <= 0 Then
                        If IsConsolidated Then
                            objDataRow("Grand Total Amount") = Math.Abs(Convert.ToDecimal(objDataRow("Grand Total Amount").ToString()))
                        Else
                            valError = New FileFormatError
                            valError.ColumnName = "Grand Total Amount"
                            valError.ColumnOrdinalNo = _PreviewTable.Columns("Grand Total Amount").Ordinal + 1
                            valError.Description = String.Format(MsgReader.GetString("E09030110"), "Trailer", "", "Grand Total Amount", "0")
                            valError.RecordNo = rowNum
                            _ValidationErrors.Add(valError)
                        End If
                    End If

                    If objDataRow("Sign of Net Settlement").ToString() = String.Empty Or Not objDataRow("Sign of Net Settlement").ToString() = SIGN_OF_NET_SETTLEMENT Then
                        valError = New FileFormatError
                        valError.ColumnName = "Sign of Net Settlement"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Sign of Net Settlement").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Trailer", "", "Sign of Net Settlement", SIGN_OF_NET_SETTLEMENT)
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If

                    ' Row 0's trimmed settlement account (bank, branch, account, suffix) is kept
                    ' for the consistency check on every later row.
                    accountNumber = objDataRow("Other Party Bank").ToString.Trim() + objDataRow("Other Party Branch").ToString.Trim() _
                                    + objDataRow("Other Party Account").ToString.Trim() + objDataRow("Other Party Suffix").ToString.Trim()

#End Region

                End If

#Region "-Detail Record Validation"
                ' From here on every row, row 0 included, gets the detail checks.
                If objDataRow("Detail ID").ToString() = String.Empty Or Not objDataRow("Detail ID").ToString() = DETAIL_ID Then
                    valError = New FileFormatError
                    valError.ColumnName = "Detail ID"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Detail ID").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030050"), "Record", rowNum + 1, "Detail ID", DETAIL_ID)
                    valError.RecordNo = rowNum
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If


                ' Bank, Branch, Account, Suffix and Tran Code each must contain only digits or
                ' '-'; each failure adds its own error.
                If numericRegex.IsMatch(objDataRow("Bank").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Bank"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Bank").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Bank")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If
                ' The detail Bank must also appear in D_BankList after upper-casing.
                If D_BankList.IndexOf(objDataRow("Bank").ToString().ToUpper()) = -1 Then
                    valError = New FileFormatError
                    valError.ColumnName = "Bank"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Bank").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030100"), "Record", rowNum + 1, "Bank")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If
                If numericRegex.IsMatch(objDataRow("Branch").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Branch"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Branch").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Branch")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If
                If numericRegex.IsMatch(objDataRow("Account").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Account"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Account").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Account")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If

                If numericRegex.IsMatch(objDataRow("Suffix").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Suffix"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Suffix").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Suffix")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If

                ' Modulus 11 runs only when both Branch and Account hold only digits or '-' and the
                ' weighted positions of the composite hold digits.
                ' Otherwise a separate "cannot be done" error is raised.
                If Not numericRegex.IsMatch(objDataRow("Branch").ToString().Trim()) AndAlso Not numericRegex.IsMatch(objDataRow("Account").ToString().Trim()) AndAlso Regex.IsMatch(objDataRow("D_Reserve (1)").ToString() + objDataRow("Bank").ToString() + objDataRow("Branch").ToString() + objDataRow("Account").ToString() + objDataRow("Suffix").ToString(), "^.{3}[0-9]{4}.{2}[0-9]{6}") Then
                    ' The composite is D_Reserve (1) + Bank + Branch + Account + Suffix. The
                    ' pattern above requires at least 15 characters, with digits at offsets 3-6
                    ' and 9-14. After FormatOutput, D_Reserve (1) is '0', so offsets 3-6 hold the
                    ' branch only when Bank is two characters wide.
                    If Not Modulus11Check(objDataRow("D_Reserve (1)").ToString() + objDataRow("Bank").ToString() + objDataRow("Branch").ToString() + objDataRow("Account").ToString() + objDataRow("Suffix").ToString()) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Account"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Account").Ordinal + 1
                        valError.Description = "Record: " + (rowNum + 1).ToString() + " 'Branch' & 'Account' values are invalid. Modulus 11 Check failed."
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                Else
                    ' A row that fails the preconditions gets this "cannot be done" error in
                    ' addition to any format error already added for Branch or Account.
                    valError = New FileFormatError
                    valError.ColumnName = "Account"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Account").Ordinal + 1
                    valError.Description = "Record: " + (rowNum + 1).ToString() + " Modulus 11 Check cannot be done. One or both of 'Branch' and 'Account' values are invalid."
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If

                If numericRegex.IsMatch(objDataRow("Tran Code").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Tran Code"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Tran Code").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Tran Code")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If

                ' The detail Tran Code pairing: DC needs '50' or '52', and DD needs '00'. Input
                ' Source is compared ignoring case but untrimmed.
                If objDataRow("Input Source").ToString.Equals("DC", StringComparison.InvariantCultureIgnoreCase) Then
                    If objDataRow("Tran Code").ToString <> "50" AndAlso objDataRow("Tran Code").ToString <> "52" Then
                        valError = New FileFormatError
                        valError.ColumnName = "Tran Code"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Tran Code").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Record", rowNum + 1, "Tran Code", "50 or 52 when 'Input Source' is 'DC'")
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                If objDataRow("Input Source").ToString.Equals("DD", StringComparison.InvariantCultureIgnoreCase) Then
                    If objDataRow("Tran Code").ToString <> T_RESERVE_3 Then
                        valError = New FileFormatError
                        valError.ColumnName = "Tran Code"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Tran Code").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Record", rowNum + 1, "Tran Code", "00 when 'Input Source' is 'DD'")
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Non-positive amounts are reported only for unconsolidated data, and without
                ' setting the flag here; ConversionValidation sets it for them. Consolidated
                ' amounts are judged by ConversionValidation instead.
                If Not IsConsolidated Then
                    If Val(objDataRow("Amount").ToString().Trim()) <= 0 Then
                        valError = New FileFormatError
                        valError.ColumnName = "Amount"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Amount").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030110"), "Record", rowNum + 1, "Amount", "0")
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                    End If
                End If

                ' Here the allowed values are compared exactly, so 'dc' is reported as an invalid
                ' Input Source. An empty Input Source passes.
                If objDataRow("Input Source").ToString() <> String.Empty And _
                   objDataRow("Input Source").ToString() <> "DC" AndAlso _
                   objDataRow("Input Source").ToString() <> "DD" Then
                    valError = New FileFormatError
                    valError.ColumnName = "Input Source"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Input Source").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030100"), "Record", rowNum + 1, "Input Source")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If
                ' A non-empty mapping DefaultValue acts as the single accepted value: a non-empty
                ' cell that differs from it is an error. An empty cell or an empty default skips
                ' the check.
                If objDataRow("Originating Bank").ToString() <> String.Empty And
                    TblBankFields("Originating Bank").DefaultValue <> String.Empty AndAlso objDataRow("Originating Bank").ToString() <> TblBankFields("Originating Bank").DefaultValue Then
                    valError = New FileFormatError
                    valError.ColumnName = "Originating Bank"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Originating Bank").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030100"), "Record", rowNum + 1, "Originating Bank")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If
                If objDataRow("Originating Branch").ToString() <> String.Empty And
                    TblBankFields("Originating Branch").DefaultValue <> String.Empty AndAlso objDataRow("Originating Branch").ToString() <> TblBankFields("Originating Branch").DefaultValue Then
                    valError = New FileFormatError
                    valError.ColumnName = "Originating Branch"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Originating Branch").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030100"), "Record", rowNum + 1, "Originating Branch")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If

                If objDataRow("This Party Name").ToString.Length > 0 Then
                    ' Detail free-text fields are cleaned in place like the contra fields, before
                    ' the final invalid-character scan.
                    objDataRow("This Party Name") = regex201.Replace(objDataRow("This Party Name").ToString(), " ")
                End If
                If objDataRow("This Party Reference").ToString.Length > 0 Then
                    objDataRow("This Party Reference") = regex201.Replace(objDataRow("This Party Reference").ToString(), " ")

                End If
                If objDataRow("This Party Particulars").ToString.Length > 0 Then
                    objDataRow("This Party Particulars") = regex201.Replace(objDataRow("This Party Particulars").ToString(), " ")
                End If
                If objDataRow("This Party Analysis").ToString.Length > 0 Then
                    objDataRow("This Party Analysis") = regex201.Replace(objDataRow("This Party Analysis").ToString(), " ")
                End If

                If objDataRow("Other Party Name").ToString.Length > 0 Then
                    objDataRow("Other Party Name") = regex201.Replace(objDataRow("Other Party Name").ToString(), " ")
                End If

                ' Other Party Bank and Branch follow the same single-accepted-default rule as the
                ' originating codes.
                If objDataRow("Other Party Bank").ToString() <> String.Empty And
                    TblBankFields("Other Party Bank").DefaultValue <> String.Empty AndAlso objDataRow("Other Party Bank").ToString() <> TblBankFields("Other Party Bank").DefaultValue Then
                    valError = New FileFormatError
                    valError.ColumnName = "Other Party Bank"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Bank").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030100"), "Record", rowNum + 1, "Other Party Bank")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If
                If objDataRow("Other Party Branch").ToString() <> String.Empty And
                    TblBankFields("Other Party Branch").DefaultValue <> String.Empty AndAlso objDataRow("Other Party Branch").ToString() <> TblBankFields("Other Party Branch").DefaultValue Then
                    valError = New FileFormatError
                    valError.ColumnName = "Other Party Branch"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Branch").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030100"), "Record", rowNum + 1, "Other Party Branch")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If
                If numericRegex.IsMatch(objDataRow("Other Party Account").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Other Party Account"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Account").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Other Party Account")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If

                ' Applies the same Modulus 11 preconditions and check as for the detail account,
                ' to Other Party Reserve + Bank + Branch + Account + Suffix.
                If Not numericRegex.IsMatch(objDataRow("Other Party Account").ToString().Trim()) AndAlso Not numericRegex.IsMatch(objDataRow("Other Party Branch").ToString().Trim()) AndAlso Regex.IsMatch(objDataRow("Other Party Reserve").ToString() + objDataRow("Other Party Bank").ToString() + objDataRow("Other Party Branch").ToString() + objDataRow("Other Party Account").ToString() + objDataRow("Other Party Suffix").ToString(), "^.{3}[0-9]{4}.{2}[0-9]{6}") Then
                    If Not Modulus11Check(objDataRow("Other Party Reserve").ToString() + objDataRow("Other Party Bank").ToString() + objDataRow("Other Party Branch").ToString() + objDataRow("Other Party Account").ToString() + objDataRow("Other Party Suffix").ToString()) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Other Party Account"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Account").Ordinal + 1
                        valError.Description = "Record: " + (rowNum + 1).ToString() + " 'Other Party Branch' & 'Other Party Account' values are invalid. Modulus 11 Check failed."
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                Else
                    valError = New FileFormatError
                    valError.ColumnName = "Other Party Account"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Account").Ordinal + 1
                    valError.Description = "Record: " + (rowNum + 1).ToString() + " Modulus 11 Check cannot be done. One or both of 'Other Party Branch' and 'Other Party Account' values are invalid."
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)
                    _ErrorAtMandatoryField = True
                End If

                If numericRegex.IsMatch(objDataRow("Other Party Suffix").ToString()) Then
                    valError = New FileFormatError
                    valError.ColumnName = "Other Party Suffix"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Suffix").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030020"), "Record", rowNum + 1, "Other Party Suffix")
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If

                ' For rows after the first whose trimmed bank, branch, account and suffix total 18
                ' characters, each piece must equal row 0's at offsets 0-1, 2-5, 6-13 and 14
                ' onward, a 2-4-8-4 split. A row with any other total length is not compared.
                If rowNum > 0 And (objDataRow("Other Party Bank").ToString().Trim() + objDataRow("Other Party Branch").ToString().Trim() + objDataRow("Other Party Account").ToString().Trim() + objDataRow("Other Party Suffix").ToString().Trim()).Length = 18 Then
                    If objDataRow("Other Party Bank").ToString().Trim() <> accountNumber.Substring(0, 2) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Other Party Bank"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Bank").Ordinal + 1
                        valError.Description = "Record: " + (rowNum + 1).ToString() + " Different 'Other Party Bank' is found in Settlement Account Number! Please ensure all transactions have the same Settlement Account Number."
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                    If objDataRow("Other Party Branch").ToString().Trim() <> accountNumber.Substring(2, 4) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Other Party Branch"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Branch").Ordinal + 1
                        valError.Description = "Record: " + (rowNum + 1).ToString() + " Different 'Other Party Branch' is found in Settlement Account Number! Please ensure all transactions have the same Settlement Account Number."
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                    If objDataRow("Other Party Account").ToString().Trim() <> accountNumber.Substring(6, 8) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Other Party Account"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Account").Ordinal + 1
                        valError.Description = "Record: " + (rowNum + 1).ToString() + " Different 'Other Party Account' value is found in Settlement Account Number! Please ensure all transactions have the same Settlement Account Number."
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                    If objDataRow("Other Party Suffix").ToString().Trim() <> accountNumber.Substring(14) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Other Party Suffix"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Other Party Suffix").Ordinal + 1
                        valError.Description = "Record: " + (rowNum + 1).ToString() + " Different 'Other Party Suffix' value is found in Settlement Account Number! Please ensure all transactions have the same Settlement Account Number."
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If

                End If

                ' The detail Input Date gets the same window and weekend checks, but it is parsed
                ' into _valueDate, which each row's parse overwrites.
                If objDataRow("Input Date").ToString().Trim() <> String.Empty And HelperModule.IsDateDataType(objDataRow("Input Date").ToString().Trim(), "", TblBankFields("Input Date").DateFormat, _valueDate, True) Then
                    If _valueDate < Date.Today() Or _valueDate > Date.Today.AddDays(25) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Input Date"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Input Date").Ordinal + 1
                        valError.Description = String.Format("Record: {0} Field: 'Input Date' must be within 25 calendar days from today's date.", rowNum + 1)
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True

                    End If

                    If Weekday(_valueDate) = 1 Or (Weekday(_valueDate) = 7) Then
                        valError = New FileFormatError
                        valError.ColumnName = "Input Date"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Input Date").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09020030"), "Record", rowNum + 1, "Input Date")
                        valError.RecordNo = rowNum + 1
                        _ValidationErrors.Add(valError)
                        _ErrorAtMandatoryField = True
                    End If
                Else
                    valError = New FileFormatError
                    valError.ColumnName = "Input Date"
                    valError.ColumnOrdinalNo = _PreviewTable.Columns("Input Date").Ordinal + 1
                    valError.Description = String.Format(MsgReader.GetString("E09030060"), "Record", rowNum + 1, "Input Date", TblBankFields("Input Date").DateFormat)
                    valError.RecordNo = rowNum + 1
                    _ValidationErrors.Add(valError)

                    _ErrorAtMandatoryField = True
                End If

                ' Input Source is trimmed here. DD needs a blank Authorisation Code; the four
                ' spaces written by FormatOutput trim to empty. DC needs exactly '0000'.
                If objDataRow("Input Source").ToString().Trim().Equals("DD", StringComparison.InvariantCultureIgnoreCase) Then
                    If objDataRow("Authorisation Code").ToString().Trim() <> String.Empty Then
                        valError = New FileFormatError
                        valError.ColumnName = "Authorisation Code"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Authorisation Code").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Record", "", "Authorisation Code", "four spaces when 'Input Source' in Detail record is 'DD'")
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If
                ElseIf objDataRow("Input Source").ToString().Trim().Equals("DC", StringComparison.InvariantCultureIgnoreCase) Then
                    If objDataRow("Authorisation Code").ToString() <> SBC_RESERVE_2 Then
                        valError = New FileFormatError
                        valError.ColumnName = "Authorisation Code"
                        valError.ColumnOrdinalNo = _PreviewTable.Columns("Authorisation Code").Ordinal + 1
                        valError.Description = String.Format(MsgReader.GetString("E09030050"), "Record", "", "Authorisation Code", "four zeroes when 'Input Source' in Detail record is 'DC'")
                        valError.RecordNo = rowNum
                        _ValidationErrors.Add(valError)

                        _ErrorAtMandatoryField = True
                    End If
                End If


                ' A compiled regex with the same pattern as regex201 is built afresh for each row.
                Dim regex2 As Regex = New Regex(pattern, RegexOptions.Compiled)
                For Each bankFieldName As String In TblBankFields.Keys
                    ' Fields whose Detail is 'No' or 'Advice' are scanned only on row 0, where
                    ' their values live; all other fields are scanned on every row. Dates, Amount
                    ' and Consolidate Field are skipped, and blank values never match.
                    If rowNum <= 0 OrElse Not ("No".Equals(TblBankFields(bankFieldName).Detail, StringComparison.InvariantCultureIgnoreCase) Or "Advice".Equals(TblBankFields(bankFieldName).Detail, StringComparison.InvariantCultureIgnoreCase)) Then

                        Select Case bankFieldName.ToString()
                            Case "Consolidate Field", "Processing Date", "Amount", "Input Date", "SBC_Input Date"
                            Case Else
                                If objDataRow(bankFieldName).ToString.Trim.Length > 0 AndAlso regex2.IsMatch(objDataRow(bankFieldName).ToString()) Then
                                    valError = New FileFormatError
                                    valError.ColumnName = bankFieldName
                                    valError.ColumnOrdinalNo = _PreviewTable.Columns(bankFieldName).Ordinal + 1

                                    ' Header, trailer and contra errors are reported as record 0;
                                    ' detail errors use the 1-based row number.
                                    If TblBankFields(bankFieldName).Header Then
                                        valError.Description = String.Format("{0}: {1} Field: '{2}' contains invalid character.", "Header", "0", bankFieldName)
                                        valError.RecordNo = 0
                                    ElseIf TblBankFields(bankFieldName).Trailer Then
                                        valError.Description = String.Format("{0}: {1} Field: '{2}' contains invalid character.", "Trailer", "0", bankFieldName)
                                        valError.RecordNo = 0
                                    ElseIf TblBankFields(bankFieldName).Detail = "Advice" Then
                                        valError.Description = String.Format("{0}: {1} Field: '{2}' contains invalid character.", "Contra Record", "0", bankFieldName)
                                        valError.RecordNo = 0
                                    Else
                                        valError.Description = String.Format("{0}: {1} Field: '{2}' contains invalid character.", "Record", rowNum + 1, bankFieldName)
                                        valError.RecordNo = rowNum + 1
                                    End If

                                    _ValidationErrors.Add(valError)

                                    _ErrorAtMandatoryField = True
                                End If
                        End Select
                    End If

                Next
                ' rowNum advances only after all checks, so rowNum = 0 always means the first row.
                rowNum += 1
#End Region

#End Region
            Next

        Catch ex As Exception
            Throw New Exception("Error on Validation : " & ex.Message.ToString())
        End Try


    End Sub

#End Region

#Region " Group By "

#Region " Consolidate Data "

    'Modified the function for BACHO+ Consolidation
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))
        ' Merges rows that share the same group-by values into one row, then replaces
        ' _PreviewTable with the result. Each merged row copies its group's first row, with Amount
        ' set to the group total and each reference field set to its AppendText prefix plus the
        ' members' values joined by commas. Row 0 then gets freshly computed trailer values.
        ' FormatOutput, GenerateHeader, GenerateTrailer and all validations rerun in that order,
        ' so the error list reflects only the merged data. An empty group-by list leaves
        ' everything untouched.
        Dim consolidatedAmt As New Decimal()
        If (GroupByFields.Count = 0) Then
            Exit Sub
        Else
            ' The field lists are checked before any cell or table is changed.
            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            Dim GroupedFields As String()
            Dim ReferenceFields_DataSet(,) As String
            Dim GroupByStatement As String
            Dim DistinctGroupByStatement As List(Of String)
            Dim TotalCreditAmount As Decimal
            Dim CreditAmounts As String()
            Dim TotalAmount As Decimal
            Dim i As Integer
            Dim hasConsolidatedFields As Boolean

            ' When the only group-by field is 'Consolidate Field' and it is blank on every row,
            ' IsConsolidated is cleared and the data is left as it is. Otherwise every row would
            ' share one empty key.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
                hasConsolidatedFields = False

                For Each row As DataRow In _PreviewTable.Rows
                    If (row.Item("Consolidate Field").ToString.Trim <> String.Empty) Then
                        hasConsolidatedFields = True
                        Exit For
                    End If
                Next

                If Not hasConsolidatedFields Then
                    IsConsolidated = False
                    Exit Sub
                End If
            End If
            ' GroupedFields holds a copy of the group-by names. ReferenceFields_DataSet pairs each
            ' reference field (column 1) with its AppendText prefix (column 0), using an empty
            ' prefix where AppendText is shorter. With no reference fields a single empty pair is
            ' created, which the trim-length checks below skip.
            ReDim GroupedFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))
            ReDim ReferenceFields_DataSet(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1)

            ReferenceFields_DataSet(0, 0) = ""
            ReferenceFields_DataSet(0, 1) = ""

            For i = 0 To GroupByFields.Count - 1
                GroupedFields(i) = GroupByFields(i)
            Next i

            For i = 0 To ReferenceFields.Count - 1
                If i < AppendText.Count Then
                    ReferenceFields_DataSet(i, 0) = AppendText(i)
                Else
                    ReferenceFields_DataSet(i, 0) = ""
                End If
                ReferenceFields_DataSet(i, 1) = ReferenceFields(i)
            Next

            GroupByStatement = String.Empty
            DistinctGroupByStatement = New List(Of String)
            TotalCreditAmount = 0
            ' CreditAmounts holds the running joined text for each reference index, with 30 slots
            ' (indices 0 to 29).
            ReDim CreditAmounts(29)

            Dim rowcount As Integer = 0
            Dim Temp As Decimal
            ' Every Amount must parse before grouping starts. A MagicException raised here sits
            ' outside the Try and reaches the caller directly.
            For Each objDataRow As DataRow In _PreviewTable.Rows
                If objDataRow("Amount") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", rowcount + 1, "Amount"))
                Else
                    If Not Decimal.TryParse(objDataRow("Amount").ToString(), Temp) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09050030"), "Record ", rowcount + 1, "Amount"))
                    End If
                End If
                rowcount = rowcount + 1

            Next

            Try
                ' Set the data view to be the default view of the datatable to be filtered
                _consolidatedDataView = _PreviewTable.DefaultView

                ' Set the datatable to have similar structure as source datatable

                _consolidatedData = New DataTable()
                ' Every column is recreated as String, so merged rows hold text and _PreviewTable
                ' becomes all-string after the copy below.
                Dim columnItem As DataColumn
                For Each columnItem In _PreviewTable.Columns
                    ' Recreate the column to ensure datatype is changed to string
                    _consolidatedData.Columns.Add(columnItem.ColumnName, GetType(System.String))
                Next


                ' Group-by names are mapped case-insensitively to the exact mapping keys, so
                ' filter and row lookups use the real column names. A name matching no key is left
                ' as given.
                For i = 0 To GroupedFields.GetUpperBound(0)
                    If Not GroupedFields(i).Trim.Length = 0 Then
                        For Each bankFieldName As String In TblBankFields.Keys
                            If bankFieldName.ToUpper() = GroupedFields(i).ToUpper() Then
                                GroupedFields(i) = bankFieldName
                            End If
                        Next
                    End If
                Next
                For Each row As DataRow In _PreviewTable.Rows
                    ' Builds one RowFilter expression per row from its group-by values. For
                    ' example, group fields Account and Batch on a row holding 12345 and B1 give
                    ' Account = '12345' AND Batch = 'B1', with the name and value passed through
                    ' the escaping helpers. The '1=1' seed only eases joining with AND and is
                    ' stripped afterwards.
                    GroupByStatement = "1=1"
                    For Each groupByField As String In GroupedFields
                        If Not IsNothingOrEmptyString(groupByField) Then

                            GroupByStatement = String.Format("{0} AND {1} = '{2}'", GroupByStatement, EscapeSpecialCharsForColumnName(groupByField), EscapeSingleQuote(row.Item(groupByField).ToString()))
                        End If
                    Next
                    'added, need to remove 1=1 and or in start of the condition
                    GroupByStatement = GroupByStatement.Replace("1=1 AND ", "")
                    GroupByStatement = GroupByStatement.Replace("1=1", "")
                    If GroupByStatement <> "" Then
                        ' Only the first occurrence of each expression is kept, so groups come out
                        ' in the order their first row appears.
                        If DistinctGroupByStatement.IndexOf(GroupByStatement) = -1 Then
                            DistinctGroupByStatement.Add(GroupByStatement)
                        End If
                    End If
                Next

                ' Reference field names are normalised to mapping keys in the same way as the
                ' group-by names.
                For i = 0 To ReferenceFields_DataSet.GetUpperBound(0)
                    If Not ReferenceFields_DataSet(i, 1).Trim.Length = 0 Then
                        For Each bankFieldName As String In TblBankFields.Keys
                            If bankFieldName.ToUpper() = ReferenceFields_DataSet(i, 1).ToUpper() Then
                                ReferenceFields_DataSet(i, 1) = bankFieldName
                            End If
                        Next
                    End If
                Next
                For Each statement As String In DistinctGroupByStatement
                    ' Clearing the filter before applying the next one makes each group start from
                    ' the full table.
                    _consolidatedDataView.RowFilter = String.Empty
                    _consolidatedDataView.RowFilter = statement


                    ' A filter that matches no rows produces no merged row.
                    If _consolidatedDataView.Count > 0 Then

                        Dim dr As DataRow

                        For i = 0 To ReferenceFields_DataSet.GetUpperBound(0)
                            If Not ReferenceFields_DataSet(i, 1).Trim.Length = 0 Then
                                ' Each joined reference value starts with its AppendText prefix.
                                CreditAmounts(i) = ReferenceFields_DataSet(i, 0).ToString()
                            End If
                        Next
                        TotalAmount = 0
                        ' The first row in the filtered view supplies every non-amount,
                        ' non-reference column of the merged row.
                        Dim firstRow As DataRow = _consolidatedDataView.Item(0).Row
                        For Each drv As System.Data.DataRowView In _consolidatedDataView
                            ' With _isNegativePaymentOption, each member's Amount is negated in
                            ' the source row before summing. For example, 100 and 250 give a total
                            ' of -350.
                            If (_isNegativePaymentOption) Then
                                drv(_amountFieldName) = Convert.ToDecimal((drv(_amountFieldName).ToString())) * -1
                            End If
                            TotalAmount = TotalAmount + Convert.ToDecimal(Val(drv(_amountFieldName).ToString()))

                            For i = 0 To ReferenceFields_DataSet.GetUpperBound(0)
                                If Not ReferenceFields_DataSet(i, 1).Trim.Length = 0 Then
                                    ' Each value is appended with a trailing comma; prefix 'Ref:'
                                    ' and values A1 and B2 build 'Ref:A1,B2,'. The last comma is
                                    ' removed when the merged row is filled.
                                    CreditAmounts(i) = CreditAmounts(i) & drv(ReferenceFields_DataSet(i, 1).ToString()) & ","
                                End If
                            Next
                        Next

                        dr = _consolidatedData.NewRow()
                        ' The group's first source row also has its Amount overwritten with the
                        ' total.
                        firstRow(_amountFieldName) = TotalAmount.ToString()

                        'copy order is by transaction row to be copied first
                        'input file need to copy all fields
                        For Each bankFieldName As String In TblBankFields.Keys
                            ' Only mapped fields are copied. Amount is reassigned inside the loop,
                            ' so the total wins whatever the copy order.
                            dr(bankFieldName) = firstRow(bankFieldName)
                            dr(_amountFieldName) = TotalAmount.ToString()

                        Next

                        For i = 0 To ReferenceFields_DataSet.GetUpperBound(0)
                            If Not ReferenceFields_DataSet(i, 1).Trim.Length = 0 Then
                                ' Substring drops the single trailing comma added during
                                ' accumulation.
                                dr(ReferenceFields_DataSet(i, 1)) = CreditAmounts(i).Substring(0, CreditAmounts(i).Length - 1)
                            End If
                        Next
                        _consolidatedData.Rows.Add(dr)
                        ' TotalCreditAmount is the sum of all group totals, which equals the sum
                        ' of all amounts after any negation.
                        TotalCreditAmount = TotalCreditAmount + TotalAmount

                    End If
                Next

                ' _totalRecordCount keeps the row count before merging, and
                ' _consolidatedRecordCount the count after.
                _totalRecordCount = _PreviewTable.Rows.Count

                If _consolidatedData.Rows.Count > 0 Then
                    _consolidatedData.Rows(0)("Trailer ID") = TRAILER_ID
                    ' Trailer values are rebuilt on the merged row 0: Count is the number of
                    ' merged rows plus one, and Hash Total is recomputed from the merged Account
                    ' values.
                    _consolidatedData.Rows(0)("Count") = _consolidatedData.Rows.Count() + 1

                    'Recalculate Hash Total again
                    For Each newRow As DataRow In _consolidatedData.Rows
                        consolidatedAmt = consolidatedAmt + Convert.ToDecimal(newRow("Account").ToString())
                    Next newRow

                    If Not (_consolidatedData.Rows(0)("Other Party Account").ToString().Trim() = String.Empty) Then
                        consolidatedAmt = consolidatedAmt + Convert.ToDecimal(_PreviewTable.Rows(0)("Other Party Account").ToString())
                    End If

                    ' Leading characters are dropped until seven remain. Assigning the shortened
                    ' text back to a Decimal loses leading zeros: 10234567 becomes '0234567' and
                    ' then 234567, which FormatOutput zero-pads again.
                    If consolidatedAmt.ToString.Length > 7 Then
                        While consolidatedAmt.ToString.Length > 7
                            consolidatedAmt = consolidatedAmt.ToString.Remove(0, 1)
                        End While
                    End If
                    _consolidatedData.Rows(0)("Hash Total") = consolidatedAmt
                    _consolidatedData.Rows(0)("T_Reserve (1)") = T_RESERVE_1

                    ' '###############' prints a whole number without leading zeros and rounds
                    ' away any fraction. A zero total prints as an empty string, which
                    ' FormatOutput later pads to zeros. The grand total is twice the total,
                    ' matching FormatOutput's credit-plus-debit rule.
                    _consolidatedData.Rows(0)("Total Credit Amount") = TotalCreditAmount.ToString("###############")
                    _consolidatedData.Rows(0)("Total Debit Amount") = TotalCreditAmount.ToString("###############")
                    _consolidatedData.Rows(0)("Net Value") = NET_VALUE
                    _consolidatedData.Rows(0)("Sign") = SIGN
                    _consolidatedData.Rows(0)("Grand Total Amount") = (2 * TotalCreditAmount).ToString("###############")
                    _consolidatedData.Rows(0)("Net Settlement") = NET_SETTLEMENT
                    _consolidatedData.Rows(0)("Sign Of Net Settlement") = SIGN_OF_NET_SETTLEMENT
                    _consolidatedData.Rows(0)("T_Reserve (2)") = T_RESERVE_2
                    _consolidatedData.Rows(0)("T_Reserve (3)") = T_RESERVE_3

                    _consolidatedRecordCount = _consolidatedData.Rows.Count
                    ' The preview rows are cleared and replaced by a copy of the merged table, so
                    ' later steps and GenerateFile see only merged rows. When no group had rows,
                    ' _PreviewTable is left as it was.
                    _PreviewTable.Rows.Clear()

                    _PreviewTable = _consolidatedData.Copy()
                Else
                    _consolidatedRecordCount = 0
                End If

                ' Errors found on the unmerged data are discarded before reformatting and
                ' revalidating.
                ValidationErrors.Clear()

                ' FormatOutput must run before GenerateHeader and GenerateTrailer, because those
                ' read row 0's padded cells. The totals come from this method;
                ' GenerateOutputFormat is not run again.
                FormatOutput()
                GenerateHeader()
                GenerateTrailer()

                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()

            Catch ex As MagicException
                ' MagicExceptions keep their message; any other failure is wrapped in the generic
                ' consolidation text.
                Throw New MagicException(ex.Message.ToString())
            Catch ex As Exception

                Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString())
            End Try

        End If
    End Sub

#End Region

#End Region

#Region "Genarate_File"

    ''' <summary>
    ''' Writes the header, one line per row, the contra line from row 0 and the trailer into one
    ''' string, optionally encrypts it, and returns SaveTextToFile's result. Rows are separated by
    ''' CRLF when the template's NewLine is set, otherwise by its DelimiterCharacter, with nothing
    ''' after the last row. The contra and trailer lines are always preceded by CRLF. Amount and
    ''' SBC_Amount cells in _PreviewTable are rewritten as unsigned, zero-padded text while the
    ''' lines are built.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal objMaster As Object) As Boolean
        Dim _strContent As String = String.Empty
        Dim _StrDetail As String = String.Empty
        Dim Row As Integer = 0
        Dim fixedTemplate As MasterTemplateFixed

        Try

            ' This is an exact type test, so objMaster must be a MasterTemplateFixed itself and
            ' not a subclass.
            If objMaster.[GetType]() Is GetType(MasterTemplateFixed) Then
                fixedTemplate = DirectCast(objMaster, MasterTemplateFixed)
            Else
                Throw New Exception("Invalid Master Template")
            End If

            'Generate Header

            If Not Header = String.Empty Then
                ' An empty header produces no header line and no leading CRLF.
                _strContent &= Header & vbCrLf
            End If

            'Generate Dataline
            For Each _objDataRow As DataRow In _PreviewTable.Rows
                _StrDetail = ""
                For Each bankFieldName As String In TblBankFields.Keys
                    ' Only fields whose Detail is 'YES', in any case, form a detail line,
                    ' concatenated in TblBankFields order. 'Consolidate Field' is never written.
                    If TblBankFields(bankFieldName).Detail.ToUpper = "YES" Then
                        If Not bankFieldName.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                            If bankFieldName.ToUpper() = "Amount".ToUpper() Then
                                ' The written amount is the absolute value formatted with
                                ' '##########', which rounds away any fraction, then zero-padded.
                                ' For example, -250 with width 10 becomes '0000000250'.
                                _objDataRow(bankFieldName) = Math.Abs(Convert.ToDecimal(_objDataRow(bankFieldName).ToString())).ToString("##########")
                                _objDataRow(bankFieldName) = _objDataRow(bankFieldName).ToString().PadLeft(TblBankFields(bankFieldName).DataLength.Value, "0")
                            End If
                            _StrDetail &= _objDataRow(bankFieldName).ToString()
                        End If

                    End If
                Next

                If fixedTemplate.NewLine Then
                    ' The last row gets no separator, because the contra line below supplies its
                    ' own leading CRLF.
                    If Row < _PreviewTable.Rows.Count - 1 Then
                        _strContent &= _StrDetail & vbCrLf
                    Else
                        _strContent &= _StrDetail
                    End If
                Else
                    If Row < _PreviewTable.Rows.Count - 1 Then
                        _strContent &= _StrDetail & CStr(fixedTemplate.DelimiterCharacter)
                    Else
                        _strContent &= _StrDetail
                    End If

                End If
                Row += 1
            Next

            Row = 0
            ' Only row 0 is visited, so exactly one contra line is written, built from fields
            ' whose Detail is 'ADVICE'. With an empty table no contra line appears.
            For Each _objDataRow As DataRow In _PreviewTable.Rows
                _StrDetail = ""
                If Row > 0 Then
                    Exit For
                End If

                For Each bankFieldName As String In TblBankFields.Keys
                    If TblBankFields(bankFieldName).Detail.ToUpper = "ADVICE" Then
                        If bankFieldName.ToUpper() = "SBC_Amount".ToUpper() Then
                            ' SBC_Amount is written unsigned and zero-padded in the same way as
                            ' Amount.
                            _objDataRow(bankFieldName) = Math.Abs(Convert.ToDecimal(_objDataRow(bankFieldName).ToString())).ToString("##########")
                            _objDataRow(bankFieldName) = _objDataRow(bankFieldName).ToString().PadLeft(TblBankFields(bankFieldName).DataLength.Value, "0")
                        End If
                        _StrDetail &= _objDataRow(bankFieldName).ToString()
                    End If
                Next

                _strContent &= vbCrLf & _StrDetail
                Row += 1
            Next


            'Generate Trailer
            If Not Trailer = String.Empty Then
                ' An empty trailer adds nothing, not even the CRLF.
                _strContent &= vbCrLf & Trailer
            End If

            'Encryption
            If fixedTemplate.EncryptCustomerOutputFile Then
                ' Encryption replaces the whole content, header through trailer, before it is
                ' saved.
                _strContent = HelperModule.EncrypteClientFileUsingGnuPGWrapper(_strContent, GnuPG_Home)
            End If

            Return SaveTextToFile(_strContent, _outputFile)
        Catch ex As Exception
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try

    End Function
#End Region

#Region " Conversions "
    ''' <summary>
    ''' Final amount checks after formatting; rows whose Amount does not parse as Decimal are
    ''' skipped. In consolidated mode a non-positive amount adds error E09050082 through
    ''' AddValidationError. Otherwise it only sets _ErrorAtMandatoryField, since Validate has
    ''' already reported it. An amount longer than DataLength also sets the flag, without adding an
    ''' error entry here.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amount As Decimal = 0
        Dim rowIndex As Integer = 0
        For Each currentRow As DataRow In _PreviewTable.Rows
            ' TryParse reads '-000000250' as -250, so a padded negative amount still counts as
            ' non-positive.
            If Decimal.TryParse(currentRow(_amountFieldName), amount) Then
                If IsConsolidated Then
                    If amount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", rowIndex + 1, _amountFieldName), rowIndex + 1, True)
                    End If
                Else
                    If amount <= 0 Then
                        ' Amount cannot be zero
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' The length is of the padded text, so a signed amount already fills the full
                ' width.
                If currentRow(_amountFieldName).ToString().Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    ' Amount exceeds maximum input length
                    _ErrorAtMandatoryField = True
                End If
            End If
            rowIndex += 1
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when the weighted digit sum of four branch digits and six account digits is a
    ''' multiple of 11. For example, branch digits 1234 give 1*6 + 2*3 + 3*7 + 4*9 = 69. Account
    ''' digits 000008 add 8*1 = 8, for a total of 77 = 7*11, so the check passes. Account digits
    ''' 000009 give 78 and fail.
    ''' </summary>
    Private Function Modulus11Check(ByVal accNo As String) As Boolean

        ' Offsets 3-6 are the four branch digits. A string shorter than 15 characters makes
        ' Substring throw, and any non-digit (a '-' included) makes Convert.ToInt16 throw, so
        ' Validate calls this only when those offsets hold digits.
        Dim branchNo As String = accNo.Substring(3, 4)
        ' Offsets 9 to 14 supply six account digits; the characters at offsets 7 and 8 carry no
        ' weight.
        Dim accountNo As String = accNo.Substring(9, 6)
        ' The weights pair position by position with branchNo and accountNo, so each array's
        ' length matches its substring's length.
        Dim multiplier1() As Integer = {6, 3, 7, 9}
        Dim multiplier2() As Integer = {10, 5, 8, 4, 2, 1}
        Dim total As Integer = 0
        Dim loop1 As Byte = 0

        For Each digit As Char In branchNo

            ' Each character is converted through its text, so '7' contributes 7 times its weight.
            total += Convert.ToInt16(digit.ToString()) * multiplier1(loop1)

            loop1 += 1
        Next
        ' The index is reset so the account weights start from their first entry.
        loop1 = 0

        For Each digit As Char In accountNo

            total += Convert.ToInt16(digit.ToString()) * multiplier2(loop1)

            loop1 += 1
        Next

        ' Only an exact multiple of 11 passes; a total of 0, from all-zero digits, also passes.
        Return IIf(total Mod 11 = 0, True, False)
    End Function

End Class
