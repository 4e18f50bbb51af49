' Turns the rows of a preview table into a comma-separated GCMS remittance file by overriding the
' processing steps of BaseFileFormat. Sector Selection is derived per row from pipe-separated
' sample lists held in the Temp, Local Country and Local Currency bank fields. Exchange Method,
' Contract Number and Charges Account Number are then aligned with the currency read from the
' Settlement Account No, and Remittance Amount is formatted to 3, 0 or 2 decimals depending on the
' currency. The validation methods append FileFormatError entries to _ValidationErrors and set
' _ErrorAtMandatoryField for problems that block conversion. Consolidation groups rows, sums their
' amounts, replaces _PreviewTable with the grouped rows and reruns formatting and every
' validation, after which GenerateFile writes the rows out.
Imports System.IO
Imports System.Globalization
Imports System.Text.RegularExpressions

Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class GCMSFormat
    Inherits BaseFileFormat

#Region " Class Variables "

    ''' <summary>
    ''' Key of the amount column, used by consolidation and ConversionValidation; it must name the
    ''' same column as the literal "Remittance Amount" used elsewhere in this class, or the two
    ''' paths would read different fields.
    ''' </summary>
    Private Shared _amountFieldName As String = "Remittance Amount"

    ''' <summary>
    ''' Exposed through the shared EditableFields property, so callers can read it without an
    ''' instance; it holds the same names as the reference-field list below.
    ''' </summary>
    Private Shared _editableFields As String() = {"Settlement Account No", "Value Date", "Customer Reference", _
                                                  "Sector Selection", "Currency", _
                                                  "Remittance Amount", "Exchange Method", "Contract Number", _
                                                  "Intermediary Bank/Branch", "Intermediary Bank Master Code", _
                                                  "Beneficiary Bank", "Beneficiary Bank Master Code", _
                                                  "Beneficiary A/C No", "Beneficiary Name", _
                                                  "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", _
                                                  "Bank Charges", "Charges Account Number"}

    ''' <summary>
    ''' Unlike the editable list, this one also allows "Consolidate Field". GenerateConsolidatedData
    ''' treats that field specially: when it is the only group-by field and is blank on every row,
    ''' consolidation is skipped.
    ''' </summary>
    Private Shared _validgroupbyFields As String() = {"Settlement Account No", "Value Date", "Customer Reference", _
                                                  "Sector Selection", "Currency", _
                                                  "Remittance Amount", "Exchange Method", "Contract Number", _
                                                  "Intermediary Bank/Branch", "Intermediary Bank Master Code", _
                                                  "Beneficiary Bank", "Beneficiary Bank Master Code", _
                                                  "Beneficiary A/C No", "Beneficiary Name", _
                                                  "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", _
                                                  "Bank Charges", "Charges Account Number", "Consolidate Field"}

    ''' <summary>
    ''' Fields whose values can be joined across the rows of a group during consolidation; their
    ''' combined text replaces the value in the consolidated row.
    ''' </summary>
    Private Shared _validreferencefields As String() = {"Settlement Account No", "Value Date", "Customer Reference", _
                                          "Sector Selection", "Currency", _
                                          "Remittance Amount", "Exchange Method", "Contract Number", _
                                          "Intermediary Bank/Branch", "Intermediary Bank Master Code", _
                                          "Beneficiary Bank", "Beneficiary Bank Master Code", _
                                          "Beneficiary A/C No", "Beneficiary Name", _
                                          "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", _
                                          "Bank Charges", "Charges Account Number"}

    ''' <summary>
    ''' Returned through AutoTrimmableFields; in ValidateDataLength, IsAutoTrimmable decides whether
    ''' an over-length non-amount field still counts as a blocking error.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Value Date", "Customer Reference", "Sector Selection", "Currency", "Exchange Method", "Contract Number", "Intermediary Bank/Branch", "Intermediary Bank Master Code", "Beneficiary Bank", "Beneficiary Bank Master Code", _
                                                       "Beneficiary Name", "Message To Beneficiary", "Purpose of Remittance", _
                                                  "Local Country", "Information To Remitting Bank", "Bank Charges"}
    ''' <summary>
    ''' Instance field rather than Shared. Validate scans these columns for hyphen or colon
    ''' characters at the positions in ReplaceCharLocs, so every name here must be a column of
    ''' _PreviewTable or the row lookup throws.
    ''' </summary>
    Dim MandatoryFields As String() = {"Beneficiary Bank", "Beneficiary Name", "Message To Beneficiary", "Information To Remitting Bank"}
#End Region
#Region " Class Properties "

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

    ''' <summary>
    ''' Kept equal to the value returned by the shared OutputFormatString, so both ways of asking
    ''' for the format name give "GCMS".
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "GCMS"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferencefields
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Shared counterpart of FileFormatName for callers that need the format name without creating
    ''' an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "GCMS"
    End Function
#Region " validations "

    ''' <summary>
    ''' Gives Domestic and Book Transfer rows their own running Sequence No series and removes every
    ''' other row from _PreviewTable. Because rows are deleted while the index walks forward, the
    ''' loop uses an index instead of For Each, which could not survive the removal.
    ''' </summary>
    Private Sub FormatSequenceNo()
        Try

            ' Separate counters, so Domestic rows are numbered A01000001, A01000002, ... while
            ' Book Transfer rows independently run A02000001, A02000002, ...
            Dim intSequenceNoA01 As Int32 = 1
            Dim intSequenceNoA02 As Int32 = 1
            Dim i As Int32 = 0

            ' Without a configured Sector Selection field the method does nothing: no numbering
            ' and no row removal.
            If TblBankFields.ContainsKey("Sector Selection") Then
                While i < _PreviewTable.Rows.Count
                    ' A message box is shown once for each International row, before Case Else
                    ' below deletes that row, so a file with many such rows shows the box many
                    ' times.
                    If (_PreviewTable.Rows(i)("Sector Selection").ToString() = "International") Then
                        MsgBox("There is [Sector Selection] = 'International'. So the row which contains [Sector Selection] = 'International' will not be previewed or converted.", MsgBoxStyle.Exclamation, "Generate Common Transaction Template")
                    End If
                    Select Case _PreviewTable.Rows(i)("Sector Selection").ToString()
                        Case "Domestic"
                            ' Domestic rows have FT Beneficiary Account No blanked when that field
                            ' is configured.
                            If (TblBankFields.ContainsKey("FT Beneficiary Account No")) Then
                                _PreviewTable.Rows(i)("FT Beneficiary Account No") = ""
                            End If
                            If TblBankFields.ContainsKey("Sequence No") Then
                                ' PadLeft(6, "0") turns 3 into "000003", giving "A01000003"; past
                                ' 999999 the number simply grows to seven digits.
                                _PreviewTable.Rows(i)("Sequence No") = "A01" & intSequenceNoA01.ToString.PadLeft(6, "0")
                                intSequenceNoA01 = intSequenceNoA01 + 1
                            End If
                        Case "Book Transfer"
                            ' Book Transfer rows have LLG Beneficiary Account No blanked,
                            ' mirroring the Domestic case above.
                            If (TblBankFields.ContainsKey("LLG Beneficiary Account No")) Then
                                _PreviewTable.Rows(i)("LLG Beneficiary Account No") = ""
                            End If
                            If TblBankFields.ContainsKey("Sequence No") Then
                                _PreviewTable.Rows(i)("Sequence No") = "A02" & intSequenceNoA02.ToString.PadLeft(6, "0")
                                intSequenceNoA02 = intSequenceNoA02 + 1
                            End If
                        Case Else
                            ' Any other value, including "International" and an empty string,
                            ' removes the row from the preview.
                            _PreviewTable.Rows.RemoveAt(i)
                            ' After RemoveAt the next row slides into index i; stepping back here
                            ' cancels the i += 1 below, so that row is examined rather than
                            ' skipped.
                            i -= 1
                    End Select
                    i += 1
                End While

            End If

        Catch ex As Exception
            ' Only the message of the inner exception is carried into the new exception.
            Throw New Exception("Error on formatting Sequence No : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites Value Date on every row with the shared ValueDate, using the configured
    ''' DateFormat. Upper-case D and Y are lowered because .NET custom date formats use lower-case d
    ''' and y; for example "DD/MM/YYYY" becomes "dd/MM/yyyy", while MM keeps its meaning as month.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()

        Try
            For Each _Row As DataRow In _PreviewTable.Rows
                _Row("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch ex As Exception
            Throw New Magic.Common.MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Normalises Exchange Method, Contract Number and Charges Account Number against the
    ''' settlement account's currency, then converts Remittance Amount from cents when needed and
    ''' formats it per currency. intRecords starts at -1 and is incremented first, so it holds the
    ''' zero-based index of the current row; the error messages add 1.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim intRecords As Integer = -1
        Try
            '"Remittance Amount"
            ' We need to divide it by 100 when the payment option amount is  cent
            For Each _Row As DataRow In _PreviewTable.Rows
                intRecords += 1

                ' Both Exchange Method and Contract Number must be configured bank fields for the
                ' normalisation below to run; the amount formatting further down runs regardless.
                If TblBankFields.ContainsKey("Exchange Method") And TblBankFields.ContainsKey("Contract Number") Then
                    ' The block runs when the account already ends with the currency code, or is
                    ' at least 7 characters long so that Substring(4, 3) below cannot run past the
                    ' end. An empty Currency counts as a match, because EndsWith("") is true.
                    If _Row("Settlement Account No").ToString().EndsWith(_Row("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) OrElse _Row("Settlement Account No").ToString().Length >= 7 Then
                        ' The account currency is read either from its last three characters or
                        ' from characters 5 to 7. For example, "0123USD4567" with Currency "USD"
                        ' matches through Substring(4, 3) = "USD", and Exchange Method is blanked.
                        ' OrElse matters here: a short account that matched by suffix never
                        ' reaches the Substring call.
                        If (_Row("Settlement Account No").ToString().EndsWith(_Row("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) OrElse _Row("Settlement Account No").ToString().Substring(4, 3).ToUpper().Equals(_Row("Currency").ToString().ToUpper())) Then
                            _Row("Exchange Method") = ""
                        Else
                            ' The currencies differ, so a conversion is needed: "Spot" when no
                            ' Contract Number is given, "Cont" when one is.
                            _Row("Exchange Method") = IIf(_Row("Contract Number").ToString() = "", "Spot", "Cont")
                        End If
                        ' When the beneficiary bears the charges, no charges account is sent.
                        If _Row("Bank Charges").ToString.Equals("Ben", StringComparison.CurrentCultureIgnoreCase) Then
                            _Row("Charges Account Number") = ""
                        End If

                        ' Contract Number survives only when Exchange Method is "Cont"; a blank or
                        ' Spot method clears it, so the checks in Validate see a consistent pair.
                        If _Row("Exchange Method").ToString() = "" Or _Row("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                            _Row("Contract Number") = ""
                        End If

                    End If
                End If

                ' Empty amounts are left untouched, which skips the Convert.ToDecimal calls that
                ' would throw a FormatException.
                If _Row("Remittance Amount").ToString() <> String.Empty Then
                    ' When the payment option supplies amounts in cents, "150075" becomes 1500.75
                    ' before the formatting below.
                    If _DataModel.IsAmountInDollars = False Then
                        _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()) / 100
                    End If
                    ' Decimal places depend on currency: TND and KWD keep 3 (1500.75 becomes
                    ' "1500.750"), TWD, JPY, KRW and VND keep none, and every other currency keeps
                    ' 2. The custom format has no group separators, so there are no thousands
                    ' commas in the output.
                    Select Case _Row("Currency").ToString.ToUpper
                        Case "TND", "KWD"
                            _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()).ToString("###########0.000")
                        Case "TWD", "JPY", "KRW", "VND"
                            _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()).ToString("###########0")
                        Case Else
                            _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()).ToString("###########0.00")
                    End Select

                End If
            Next
        Catch ex1 As System.ArithmeticException
            Throw New Magic.Common.MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intRecords + 1, "Remittance Amount"))
        Catch ex2 As System.FormatException
            Throw New Magic.Common.MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intRecords + 1, "Remittance Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same normalisation as GenerateOutputFormat, except that the amount is not divided by 100:
    ''' the text is taken as already being in major units and is only formatted per currency.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim intRecords As Integer = -1
        Try
            '"Remittance Amount"
            For Each _Row As DataRow In _PreviewTable.Rows
                intRecords += 1

                If TblBankFields.ContainsKey("Exchange Method") And TblBankFields.ContainsKey("Contract Number") Then
                    If _Row("Settlement Account No").ToString().EndsWith(_Row("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) OrElse _Row("Settlement Account No").ToString().Length >= 7 Then
                        If (_Row("Settlement Account No").ToString().EndsWith(_Row("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) OrElse _Row("Settlement Account No").ToString().Substring(4, 3).ToUpper().Equals(_Row("Currency").ToString().ToUpper())) Then
                            _Row("Exchange Method") = ""
                        Else
                            _Row("Exchange Method") = IIf(_Row("Contract Number").ToString() = "", "Spot", "Cont")
                        End If
                        If _Row("Bank Charges").ToString.Equals("Ben", StringComparison.CurrentCultureIgnoreCase) Then
                            _Row("Charges Account Number") = ""
                        End If

                        If _Row("Exchange Method").ToString() = "" Or _Row("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                            _Row("Contract Number") = ""
                        End If

                    End If
                End If

                ' Empty amounts are skipped here, as in GenerateOutputFormat, so only non-empty
                ' text reaches Convert.ToDecimal.
                If _Row("Remittance Amount").ToString() <> String.Empty Then
                    Select Case _Row("Currency").ToString.ToUpper
                        Case "TND", "KWD"
                            _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()).ToString("###########0.000")
                        Case "TWD", "JPY", "KRW", "VND"
                            _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()).ToString("###########0")
                        Case Else
                            _Row("Remittance Amount") = Convert.ToDecimal(_Row("Remittance Amount").ToString()).ToString("###########0.00")
                    End Select

                End If
            Next
        Catch ex1 As System.ArithmeticException
            Throw New Magic.Common.MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intRecords + 1, "Remittance Amount"))
        Catch ex2 As System.FormatException
            Throw New Magic.Common.MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intRecords + 1, "Remittance Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Cleans columns by position rather than by name: ordinals 0 to 18, except 1 and 5. Reordering
    ''' the table's columns changes which fields are cleaned, and a table with fewer than 19 columns
    ''' makes _Row(i) throw.
    ''' </summary>
    Protected Overrides Sub ReplaceSWIFTCharacters()
        For Each _Row As DataRow In _PreviewTable.Rows
            For i As Integer = 0 To 18
                If i <> 1 And i <> 5 Then
                    _Row(i) = RemoveNonSWIFTCharacters(_Row(i).ToString)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs the GCMS business rules on each row, adding a FileFormatError with a 1-based record
    ''' number for each breach. Every rule except the non-positive amount check also sets
    ''' _ErrorAtMandatoryField. A missing column or similar failure is rethrown with only its
    ''' message kept.
    ''' </summary>
    Protected Overrides Sub Validate()
        Try
            Dim RowIndex As Integer = 0
            For Each MapRow As DataRow In _PreviewTable.Rows
                Dim strValue As String
                ' An empty Settlement Account No skips both account checks.
                If MapRow("Settlement Account No").ToString() <> "" Then
                    ' Fewer than 7 characters cannot provide the Substring(4, 3) currency slot, so
                    ' such accounts are rejected before that call is made.
                    If MapRow("Settlement Account No").ToString().Length < 7 Then
                        Dim objError As New FileFormatError()
                        objError.ColumnName = "Settlement Account No"
                        objError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No").Ordinal + 1
                        objError.Description = String.Format("Record: {0} Field: Invalid Settlement Account No. Data length is too short to verify the Currency Code.", RowIndex + 1)
                        objError.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError)
                        _ErrorAtMandatoryField = True
                    ElseIf IsValidSettlementAC(MapRow("Settlement Account No").ToString().Substring(MapRow("Settlement Account No").ToString().Length - 3, 3)) = False AndAlso IsValidSettlementAC(MapRow("Settlement Account No").ToString().Substring(4, 3)) = False Then
                        Dim objError As New FileFormatError()
                        objError.ColumnName = "Settlement Account No"
                        objError.ColumnOrdinalNo = _PreviewTable.Columns("Settlement Account No").Ordinal + 1
                        objError.Description = String.Format("Record: {0} Field: Invalid Settlement Account No Currency Code.", RowIndex + 1)
                        objError.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Checks the positions listed in ReplaceCharLocs for a hyphen or colon in each
                ' mandatory field. Positions beyond the end of the value are skipped, and each
                ' offending position adds its own error, so one field can produce several errors.
                For Each strFieldName As String In MandatoryFields
                    strValue = MapRow(strFieldName).ToString
                    For Each i As Integer In ReplaceCharLocs
                        If i < strValue.Length Then
                            If strValue(i) = "-" Or strValue(i) = ":" Then
                                Dim objError As New FileFormatError()
                                objError.ColumnName = strFieldName
                                objError.ColumnOrdinalNo = _PreviewTable.Columns(strFieldName).Ordinal + 1
                                objError.Description = String.Format("Record: {0} Field: '{1}' cannot contain hyphen[-] or colon[:] at positions 1/36/71/106.", RowIndex + 1, strFieldName)
                                objError.RecordNo = RowIndex + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    Next

                Next

                ' Information To Remitting Bank is limited to 70 characters only when Purpose of
                ' Remittance is filled in.
                If MapRow("Purpose of Remittance").ToString() <> "" And MapRow("Information To Remitting Bank").ToString().Length > 70 Then
                    Dim objError As New FileFormatError()
                    objError.ColumnName = "Information To Remitting Bank"
                    objError.ColumnOrdinalNo = _PreviewTable.Columns("Information To Remitting Bank").Ordinal + 1
                    objError.Description = String.Format("Record: {0} Field: 'Information To Remitting Bank' cannot contain more than 70 characters when 'Purpose of Remittance' is given.", RowIndex + 1)
                    objError.RecordNo = RowIndex + 1
                    _ValidationErrors.Add(objError)
                    _ErrorAtMandatoryField = True
                End If

                ' With OUR or SHA charges, the charges account must differ from the settlement
                ' account; the comparison ignores case.
                If (MapRow("Bank Charges").ToString().Equals("OUR", StringComparison.CurrentCultureIgnoreCase) Or MapRow("Bank Charges").ToString().Equals("SHA", StringComparison.CurrentCultureIgnoreCase)) And MapRow("Charges Account Number").ToString().Equals(MapRow("Settlement Account No").ToString(), StringComparison.CurrentCultureIgnoreCase) Then
                    Dim objError As New FileFormatError()
                    objError.ColumnName = "Charges Account Number"
                    objError.ColumnOrdinalNo = _PreviewTable.Columns("Charges Account Number").Ordinal + 1
                    objError.Description = String.Format("Record: {0} Field: 'Charges Account Number' cannot be same as the 'Settlement Account No.' when 'Bank Charges' is 'OUR' or 'SHA'.", RowIndex + 1)
                    objError.RecordNo = RowIndex + 1
                    _ValidationErrors.Add(objError)
                    _ErrorAtMandatoryField = True
                End If

                ' Consolidated files check non-positive amounts in ConversionValidation instead.
                ' Val reads the leading numeric part, so "12abc" gives 12 while "abc" gives 0 and
                ' is reported. This error does not set _ErrorAtMandatoryField.
                If Not (IsConsolidated) Then
                    If MapRow("Remittance Amount").ToString() <> "" AndAlso Val(MapRow("Remittance Amount").ToString()) <= 0 Then
                        Dim objError As New FileFormatError()
                        objError.ColumnName = "Remittance Amount"
                        objError.ColumnOrdinalNo = _PreviewTable.Columns("Remittance Amount").Ordinal + 1
                        objError.Description = String.Format("Record: {0} Field: 'Remittance Amount' should not be zero or negative.", RowIndex + 1)
                        objError.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError)
                    End If
                End If
                Dim _valueDate As DateTime
                ' The value date must parse with the configured DateFormat and fall between today
                ' and 21 days ahead inclusive, so a date 21 days out passes and one 22 days out
                ' fails. A value that does not parse gets the "valid date" error instead.
                If IsDateDataType(MapRow("Value Date").ToString, String.Empty, TblBankFields("Value Date").DateFormat, _valueDate, True) Then
                    If _valueDate < DateTime.Today Or _valueDate > DateTime.Today.AddDays(21) Then
                        Dim objError As New FileFormatError()
                        objError.ColumnName = "Value Date"
                        objError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                        objError.Description = String.Format("Record: {0} Field: 'Value Date' should be equal to or greater than today and less than 21 calendar days from today's date.", RowIndex + 1)
                        objError.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError)
                        _ErrorAtMandatoryField = True
                    End If
                Else
                    Dim objError As New FileFormatError()
                    objError.ColumnName = "Value Date"
                    objError.ColumnOrdinalNo = _PreviewTable.Columns("Value Date").Ordinal + 1
                    objError.Description = String.Format("Record: {0} Field: 'Value Date' should be a valid date.", RowIndex + 1)
                    objError.RecordNo = RowIndex + 1
                    _ValidationErrors.Add(objError)
                    _ErrorAtMandatoryField = True
                End If

                ' A non-empty Currency must equal one entry of the comma-separated DefaultValue
                ' list, ignoring case. Entries are compared exactly as split, without trimming,
                ' and no check is made when that list is empty.
                If MapRow("Currency").ToString() <> String.Empty Then
                    Dim FlagCur As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) Then
                        If TblBankFields("Currency").DefaultValue.Length > 0 Then
                            Dim arr As String() = TblBankFields("Currency").DefaultValue.Split(",")
                            For Each itm As String In arr
                                If MapRow("Currency").ToString.Equals(itm, StringComparison.InvariantCultureIgnoreCase) Then
                                    FlagCur = True
                                    Exit For
                                End If
                            Next

                            If FlagCur = False Then
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Currency"
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
                                objError.Description = String.Format("Record: {0} Field: 'Currency' is not a valid 'Currency'.", RowIndex + 1)
                                objError.RecordNo = RowIndex + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If

                    End If

                End If


                ' Same membership rule as Currency, applied to Sector Selection against its own
                ' DefaultValue list.
                If MapRow("Sector Selection").ToString() <> String.Empty Then
                    Dim FlagCur As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields("Sector Selection").DefaultValue) Then
                        If TblBankFields("Sector Selection").DefaultValue.Length > 0 Then
                            Dim arr As String() = TblBankFields("Sector Selection").DefaultValue.Split(",")
                            For Each itm As String In arr
                                If MapRow("Sector Selection").ToString.Equals(itm, StringComparison.InvariantCultureIgnoreCase) Then
                                    FlagCur = True
                                    Exit For
                                End If
                            Next

                            If FlagCur = False Then
                                Dim objError As New FileFormatError()
                                objError.ColumnName = "Sector Selection"
                                objError.ColumnOrdinalNo = _PreviewTable.Columns("Sector Selection").Ordinal + 1
                                objError.Description = String.Format("Record: {0} Field: 'Sector Selection' is not a valid 'Sector Selection'.", RowIndex + 1)
                                objError.RecordNo = RowIndex + 1
                                _ValidationErrors.Add(objError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If

                    End If

                End If

                ' Bank Charges must be BEN, OUR or SHA in any case; an empty value fails this test
                ' too.
                If MapRow("Bank Charges").ToString().ToUpper() <> "BEN" And MapRow("Bank Charges").ToString().ToUpper() <> "OUR" And MapRow("Bank Charges").ToString().ToUpper() <> "SHA" Then
                    Dim objError6 As New FileFormatError()
                    objError6.ColumnName = "Bank Charges"
                    objError6.ColumnOrdinalNo = _PreviewTable.Columns("Bank Charges").Ordinal + 1
                    objError6.Description = String.Format("Record: {0}, Field: 'Bank Charges' should be either 'BEN' or 'SHA' or 'OUR'.", RowIndex + 1)
                    objError6.RecordNo = RowIndex + 1
                    _ValidationErrors.Add(objError6)
                    _ErrorAtMandatoryField = True
                End If

                ' BEN charges require an empty Charges Account Number. GenerateOutputFormat blanks
                ' the field for "Ben", but this check reports whatever value the row holds when
                ' Validate runs.
                If MapRow("Bank Charges").ToString().ToUpper() = "BEN" And MapRow("Charges Account Number").ToString() <> "" Then
                    Dim objError6 As New FileFormatError()
                    objError6.ColumnName = "Charges Account Number"
                    objError6.ColumnOrdinalNo = _PreviewTable.Columns("Charges Account Number").Ordinal + 1
                    objError6.Description = String.Format("Record: {0}, Field: 'Charges Account Number' should be blank if 'Bank Charges' is 'BEN'.", RowIndex + 1)
                    objError6.RecordNo = RowIndex + 1
                    _ValidationErrors.Add(objError6)
                    _ErrorAtMandatoryField = True
                End If
                ' Convert all bank charges to upper case and save it
                MapRow("Bank Charges") = MapRow("Bank Charges").ToString().ToUpper()
                ' When the account is too short to carry a currency slot, the Exchange Method is
                ' judged from Contract Number alone: a contract requires "Cont", and no contract
                ' requires "Spot".
                If MapRow("Settlement Account No").ToString.Length < 7 Then
                    If (MapRow("Contract Number").ToString() <> "" And MapRow("Exchange Method").ToString().ToUpper() <> "CONT") Then
                        Dim objError10 As New FileFormatError()
                        objError10.ColumnName = "Exchange Method"
                        objError10.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                        objError10.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'Cont'.", RowIndex + 1)
                        objError10.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError10)
                        _ErrorAtMandatoryField = True
                    End If

                    If MapRow("Contract Number").ToString() = "" And MapRow("Exchange Method").ToString().ToUpper() <> "SPOT" Then
                        Dim objError12 As New FileFormatError()
                        objError12.ColumnName = "Exchange Method"
                        objError12.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                        objError12.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'Spot'.", RowIndex + 1)
                        objError12.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError12)
                        _ErrorAtMandatoryField = True
                    End If

                Else

                    ' For accounts of 7 or more characters, a currency matching by suffix or by
                    ' characters 5 to 7 means no exchange is needed, so Exchange Method must be
                    ' empty. Or evaluates both sides, which is safe here because the length is
                    ' already known to be at least 7.
                    If (MapRow("Settlement Account No").ToString().ToUpper().EndsWith(MapRow("Currency").ToString().ToUpper()) Or _
                        MapRow("Settlement Account No").ToString().Substring(4, 3).ToUpper().Equals(MapRow("Currency").ToString().ToUpper())) AndAlso _
                        (MapRow("Exchange Method").ToString() <> "") Then
                        Dim objError10 As New FileFormatError()
                        objError10.ColumnName = "Exchange Method"
                        objError10.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                        objError10.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be blank if the currency in 'Settlement A/C No.' is the same as the transaction currency.", RowIndex + 1)
                        objError10.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError10)
                        _ErrorAtMandatoryField = True
                    End If

                    ' The currencies differ, so the Cont/Spot pairing with Contract Number
                    ' applies, as it does for short accounts.
                    If Not (MapRow("Settlement Account No").ToString().ToUpper().EndsWith(MapRow("Currency").ToString().ToUpper())) And _
                        Not (MapRow("Settlement Account No").ToString().Substring(4, 3).ToUpper().Equals(MapRow("Currency").ToString().ToUpper())) Then

                        If (MapRow("Contract Number").ToString() <> "" And MapRow("Exchange Method").ToString().ToUpper() <> "CONT") Then
                            Dim objError10 As New FileFormatError()
                            objError10.ColumnName = "Exchange Method"
                            objError10.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                            objError10.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'Cont'.", RowIndex + 1)
                            objError10.RecordNo = RowIndex + 1
                            _ValidationErrors.Add(objError10)
                            _ErrorAtMandatoryField = True
                        End If

                        If MapRow("Contract Number").ToString() = "" And MapRow("Exchange Method").ToString().ToUpper() <> "SPOT" Then
                            Dim objError12 As New FileFormatError()
                            objError12.ColumnName = "Exchange Method"
                            objError12.ColumnOrdinalNo = _PreviewTable.Columns("Exchange Method").Ordinal + 1
                            objError12.Description = String.Format("Record: {0}, Field: 'Exchange Method' should be 'Spot'.", RowIndex + 1)
                            objError12.RecordNo = RowIndex + 1
                            _ValidationErrors.Add(objError12)
                            _ErrorAtMandatoryField = True
                        End If

                    End If
                    ' When the currencies match, a Contract Number is also reported, because no
                    ' contract applies to a transfer without an exchange.
                    If (MapRow("Settlement Account No").ToString().ToUpper().EndsWith(MapRow("Currency").ToString().ToUpper()) Or _
                        MapRow("Settlement Account No").ToString().Substring(4, 3).ToUpper().Equals(MapRow("Currency").ToString().ToUpper())) AndAlso _
                        (MapRow("Contract Number").ToString() <> "") Then
                        Dim objError10 As New FileFormatError()
                        objError10.ColumnName = "Contract Number"
                        objError10.ColumnOrdinalNo = _PreviewTable.Columns("Contract Number").Ordinal + 1
                        objError10.Description = String.Format("Record: {0}, Field: 'Contract Number' should be blank if the currency in 'Settlement A/C No.' is the same as the transaction currency.", RowIndex + 1)
                        objError10.RecordNo = RowIndex + 1
                        _ValidationErrors.Add(objError10)
                        _ErrorAtMandatoryField = True
                    End If

                End If

                ' Matches any character outside letters, digits, whitespace and / ? ( ) , . ' + :
                ' -. A match therefore means the value contains something outside that allowed
                ' set.
                Dim _RemoveAssistRegEx As New System.Text.RegularExpressions.Regex("[^0-9A-Za-z/?(),.'+:\-\s]", RegexOptions.Compiled)

                For Each itm As String In TblBankFields.Keys

                    Select Case itm.ToUpper()

                        ' Helper columns used only for deriving Sector Selection, plus the
                        ' consolidation key, are exempt from the character check.
                        Case "TEMP1", "TEMP2", "TEMP3", "LOCAL COUNTRY", "LOCAL CURRENCY", "CONSOLIDATE FIELD"

                        Case Else
                            ' Values that are empty or only whitespace are not checked.
                            If (MapRow(itm).ToString().Trim().Length > 0 AndAlso _RemoveAssistRegEx.IsMatch(MapRow(itm).ToString())) Then
                                Dim _objError As New FileFormatError()
                                _objError.ColumnName = itm
                                _objError.ColumnOrdinalNo = _PreviewTable.Columns(itm).Ordinal + 1
                                _objError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", RowIndex + 1, itm)
                                _objError.RecordNo = RowIndex + 1
                                _ValidationErrors.Add(_objError)
                                _ErrorAtMandatoryField = True
                            End If
                    End Select

                Next

                RowIndex += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on validation : " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Compares the length of every bank field against its DataLength. For TWD, JPY, KRW and VND
    ''' the amount limit is a fixed 14 whatever DataLength says. Amount errors always block, while
    ''' other fields block only when they are not auto-trimmable. A DataLength without a value makes
    ''' .Value throw, and the exception is rethrown as a MagicException.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            Dim Rowindex As Integer = 0
            For Each maprow As DataRow In _PreviewTable.Rows
                For Each itm As String In TblBankFields.Keys
                    Dim objError As FileFormatError
                    If ("Remittance Amount" = itm) Then
                        Select Case maprow("Currency").ToString.ToUpper
                            Case "TWD", "JPY", "KRW", "VND"
                                If maprow(itm).ToString().Length > 14 Then
                                    objError = New FileFormatError
                                    objError.ColumnName = itm
                                    objError.ColumnOrdinalNo = _PreviewTable.Columns(itm).Ordinal + 1
                                    objError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", Rowindex + 1, itm, "14. Maximum length is '14' for Currency code: TWD, JPY, KRW and VND")
                                    objError.RecordNo = Rowindex + 1
                                    _ValidationErrors.Add(objError)
                                    _ErrorAtMandatoryField = True
                                End If
                            Case Else
                                If maprow(itm).ToString().Length > TblBankFields(itm).DataLength.Value Then
                                    objError = New FileFormatError
                                    objError.ColumnName = itm
                                    objError.ColumnOrdinalNo = _PreviewTable.Columns(itm).Ordinal + 1
                                    objError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", Rowindex + 1, itm, TblBankFields(itm).DataLength.Value)
                                    objError.RecordNo = Rowindex + 1
                                    _ValidationErrors.Add(objError)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select

                    ElseIf maprow(itm).ToString().Length > TblBankFields(itm).DataLength.Value Then
                        objError = New FileFormatError
                        objError.ColumnName = itm
                        objError.ColumnOrdinalNo = _PreviewTable.Columns(itm).Ordinal + 1
                        objError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", Rowindex + 1, itm, TblBankFields(itm).DataLength.Value)
                        objError.RecordNo = Rowindex + 1
                        _ValidationErrors.Add(objError)
                        ' Over-length auto-trimmable fields are still listed as errors but leave
                        ' _ErrorAtMandatoryField unchanged.
                        If Not IsAutoTrimmable(itm) Then
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Next
                Rowindex += 1
            Next
        Catch ex As Exception
            Throw New Magic.Common.MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Derives Sector Selection per row from pipe-separated sample lists held in the
    ''' BankSampleValue of the Temp1, Temp2, Temp3, Local Country and Local Currency fields; the
    ''' rule used depends on the first Local Country entry. Each list is sorted so that
    ''' BinarySearchCI can search it. For fixed master templates, FormatSequenceNo then numbers the
    ''' rows and drops those that are not Domestic or Book Transfer.
    ''' </summary>
    Protected Overrides Sub GenerateSectorSelection()
        Dim _strCountryFromTemp As String = ""
        Try
            If (TblBankFields.ContainsKey("Temp1") Or TblBankFields.ContainsKey("Temp2")) And TblBankFields.ContainsKey("Sector Selection") Then
                ' The defaults are one-element arrays holding an empty string, not empty arrays,
                ' so a list stays searchable even when its field is missing.
                Dim _arrTemp1 As String() = "".Split("|")
                Dim _arrTemp2 As String() = "".Split("|")
                Dim _arrTemp3 As String() = "".Split("|")
                Dim _arrLocalCountry As String() = "".Split("|")
                Dim _arrLocalCur As String() = "".Split("|")
                Dim _Flag1 As Boolean
                Dim _Flag2 As Boolean
                Dim _Flag3 As Boolean
                Dim _Flag4 As Boolean

                If TblBankFields.ContainsKey("Temp1") Then
                    If Not TblBankFields("Temp1").BankSampleValue Is Nothing Then
                        _arrTemp1 = TblBankFields("Temp1").BankSampleValue.Split("|")
                        Array.Sort(_arrTemp1)
                    End If
                End If
                If TblBankFields.ContainsKey("Temp2") Then
                    If Not TblBankFields("Temp2").BankSampleValue Is Nothing Then
                        _arrTemp2 = TblBankFields("Temp2").BankSampleValue.Split("|")
                        Array.Sort(_arrTemp2)
                    End If
                End If
                If TblBankFields.ContainsKey("Temp3") Then
                    If Not TblBankFields("Temp3").BankSampleValue Is Nothing Then
                        _arrTemp3 = TblBankFields("Temp3").BankSampleValue.Split("|")
                        Array.Sort(_arrTemp3)
                    End If
                End If
                If TblBankFields.ContainsKey("Local Country") Then
                    If Not TblBankFields("Local Country").BankSampleValue Is Nothing Then
                        _arrLocalCountry = TblBankFields("Local Country").BankSampleValue.Split("|")
                        ' The country is taken from the first entry before sorting and
                        ' upper-cased; a country not named in the Select below leaves Sector
                        ' Selection as it was.
                        _strCountryFromTemp = _arrLocalCountry(0).ToUpper
                        Array.Sort(_arrLocalCountry)
                    End If
                End If
                If TblBankFields.ContainsKey("Local Currency") Then
                    If Not TblBankFields("Local Currency").BankSampleValue Is Nothing Then
                        _arrLocalCur = TblBankFields("Local Currency").BankSampleValue.Split("|")
                        Array.Sort(_arrLocalCur)
                    End If
                End If

                Select Case _strCountryFromTemp
                    ' Indonesia: a match in either Temp1 or Temp2 gives Book Transfer; otherwise a
                    ' local currency gives Domestic and anything else gives International.
                    Case "INDONESIA"
                        For Each _Row As DataRow In _PreviewTable.Rows
                            _Flag1 = BinarySearchCI(_arrTemp1, _Row("Temp1").ToString) >= 0
                            _Flag2 = BinarySearchCI(_arrTemp2, _Row("Temp2").ToString) >= 0
                            If _Flag1 Or _Flag2 Then
                                _Row("Sector Selection") = "Book Transfer"
                            Else
                                _Row("Sector Selection") = IIf(BinarySearchCI(_arrLocalCur, _Row("Currency").ToString) >= 0, "Domestic", "International")
                            End If
                        Next
                    ' These four countries require both Temp1 and Temp2 to match for Book
                    ' Transfer; otherwise Domestic needs both a local currency and a local
                    ' country.
                    Case "SINGAPORE", "MALAYSIA", "THAILAND", "AUSTRALIA"
                        For Each _Row As DataRow In _PreviewTable.Rows
                            _Flag1 = BinarySearchCI(_arrTemp1, _Row("Temp1").ToString) >= 0
                            _Flag2 = BinarySearchCI(_arrTemp2, _Row("Temp2").ToString) >= 0
                            If _Flag1 And _Flag2 Then
                                _Row("Sector Selection") = "Book Transfer"
                            Else
                                _Flag3 = BinarySearchCI(_arrLocalCur, _Row("Currency").ToString) >= 0
                                _Flag4 = BinarySearchCI(_arrLocalCountry, _Row("Local Country").ToString) >= 0
                                _Row("Sector Selection") = IIf(_Flag3 And _Flag4, "Domestic", "International")
                            End If
                        Next
                    ' Vietnam: Book Transfer needs both Temp1 and Temp2, as above; otherwise a
                    ' local country or a Temp3 match is enough for Domestic, and currency is not
                    ' consulted.
                    Case "VIETNAM"
                        For Each _Row As DataRow In _PreviewTable.Rows
                            _Flag1 = BinarySearchCI(_arrTemp1, _Row("Temp1").ToString) >= 0
                            _Flag2 = BinarySearchCI(_arrTemp2, _Row("Temp2").ToString) >= 0
                            If _Flag1 And _Flag2 Then
                                _Row("Sector Selection") = "Book Transfer"
                            Else
                                _Flag4 = BinarySearchCI(_arrLocalCountry, _Row("Local Country").ToString) >= 0
                                _Flag3 = BinarySearchCI(_arrTemp3, _Row("Temp3").ToString) >= 0
                                _Row("Sector Selection") = IIf(_Flag4 Or _Flag3, "Domestic", "International")
                            End If
                        Next
                    ' Philippines follows the same rule as the four-country group above.
                    Case "PHILIPPINES"
                        For Each _Row As DataRow In _PreviewTable.Rows
                            _Flag1 = BinarySearchCI(_arrTemp1, _Row("Temp1").ToString) >= 0
                            _Flag2 = BinarySearchCI(_arrTemp2, _Row("Temp2").ToString) >= 0
                            If _Flag1 And _Flag2 Then
                                _Row("Sector Selection") = "Book Transfer"
                            Else
                                _Flag3 = BinarySearchCI(_arrLocalCur, _Row("Currency").ToString) >= 0
                                _Flag4 = BinarySearchCI(_arrLocalCountry, _Row("Local Country").ToString) >= 0
                                _Row("Sector Selection") = IIf(_Flag4 And _Flag3, "Domestic", "International")
                            End If
                        Next
                    ' India checks in order: a non-local currency or a non-local country gives
                    ' International; no Temp1 match gives Domestic. A Temp1 match then looks at
                    ' the account prefix: 611, 612 and 613 give Book Transfer only when Temp2
                    ' names the paired city, and Domestic otherwise. Other prefixes or an empty
                    ' account leave Sector Selection unchanged.
                    Case "INDIA"
                        Dim _currentFileName As String = String.Empty
                        For Each _Row As DataRow In _PreviewTable.Rows
                            _Flag3 = BinarySearchCI(_arrLocalCur, _Row("Currency").ToString) >= 0
                            _Flag4 = BinarySearchCI(_arrLocalCountry, _Row("Local Country").ToString) >= 0
                            _Flag1 = BinarySearchCI(_arrTemp1, _Row("Temp1").ToString) >= 0
                            If Not _Flag3 Then
                                _Row("Sector Selection") = "International"
                            ElseIf Not _Flag4 Then
                                _Row("Sector Selection") = "International"
                            ElseIf Not _Flag1 Then
                                _Row("Sector Selection") = "Domestic"
                            Else
                                If Not IsNothingOrEmptyString(_Row("Settlement Account No")) Then
                                    If _Row("Settlement Account No").ToString.Trim().StartsWith("611") Then
                                        If String.Equals(_Row("Temp2").ToString, "New Delhi", StringComparison.InvariantCultureIgnoreCase) Then
                                            _Row("Sector Selection") = "Book Transfer"
                                        Else
                                            _Row("Sector Selection") = "Domestic"
                                        End If
                                    ElseIf _Row("Settlement Account No").ToString.Trim().StartsWith("612") Then
                                        If String.Equals(_Row("Temp2").ToString, "Mumbai", StringComparison.InvariantCultureIgnoreCase) Then
                                            _Row("Sector Selection") = "Book Transfer"
                                        Else
                                            _Row("Sector Selection") = "Domestic"
                                        End If
                                    ElseIf _Row("Settlement Account No").ToString.Trim().StartsWith("613") Then
                                        If String.Equals(_Row("Temp2").ToString, "Chennai", StringComparison.InvariantCultureIgnoreCase) Then
                                            _Row("Sector Selection") = "Book Transfer"
                                        Else
                                            _Row("Sector Selection") = "Domestic"
                                        End If
                                    End If
                                End If
                            End If

                        Next
                End Select
            End If

            ' Sequence numbering and the removal of rows that are neither Domestic nor Book
            ' Transfer happen only for fixed master templates, and they also run when no country
            ' branch above assigned a sector.
            If _MasterTemplateList.IsFixed Then
                FormatSequenceNo()
            End If
        Catch ex As Exception
            Throw New Exception("Error on generating Sector Selection : " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Rounds and formats numeric amounts per currency, then normalises the case of Exchange
    ''' Method. Math.Round defaults to banker's rounding, so for USD 2.345 becomes 2.34 and then
    ''' "2.34". Amounts that are not numeric are left as they are.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Try
            Dim Rowcount As Integer = 0

            For Each _Row As DataRow In _PreviewTable.Rows
                If TblBankFields.ContainsKey("Currency") Then
                    If _Row("Remittance Amount").ToString().Trim <> String.Empty And IsNumeric(_Row("Remittance Amount").ToString().Trim) Then
                        Select Case _Row("Currency").ToString.ToUpper
                            Case "TND", "KWD"
                                _Row("Remittance Amount") = Math.Round(Convert.ToDecimal(_Row("Remittance Amount").ToString()), 3).ToString("###########0.000")
                            Case "TWD", "JPY", "KRW", "VND"
                                _Row("Remittance Amount") = Math.Round(Convert.ToDecimal(_Row("Remittance Amount").ToString()), 0).ToString("###########0")
                            Case Else
                                _Row("Remittance Amount") = Math.Round(Convert.ToDecimal(_Row("Remittance Amount").ToString()), 2).ToString("###########0.00")
                        End Select

                    End If
                End If

                ' "SPOT" or "spot" become "Spot", and the "CONT" check below does the same for
                ' "Cont"; other values keep their case.
                If _Row("Exchange Method").ToString.ToUpper = "SPOT" Then
                    _Row("Exchange Method") = "Spot"
                End If
                If _Row("Exchange Method").ToString.ToUpper = "CONT" Then
                    _Row("Exchange Method") = "Cont"
                End If
                Rowcount += 1

            Next

        Catch ex As Exception
            Throw New Exception("Error on Conversion : " & ex.Message.ToString)
        End Try

    End Sub
#End Region

#Region " Generate File "

    ''' <summary>
    ''' Builds one comma-separated line per preview row and saves the result to _outputFile. The
    ''' master template object must be exactly MasterTemplateNonFixed, because GetType Is rejects
    ''' other types, subclasses included. Any failure is rethrown with only its message kept.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean

        Dim _strFile As String = String.Empty
        Dim line As String = String.Empty
        Dim RowCount As Integer = 0
        Dim _Result As Boolean
        Try
            Dim _masterTemplate As MasterTemplate.MasterTemplateNonFixed
            If _objMaster.GetType Is GetType(MasterTemplate.MasterTemplateNonFixed) Then
                _masterTemplate = _objMaster
            Else
                Throw New Exception("Invalid master Template")
            End If

            Dim EncloseChar As String
            ' When an enclosure character is set, each value is wrapped in it, for example "USD"
            ' with a quote character becomes "USD" in quotes; an empty setting writes the values
            ' bare.
            If IsNothingOrEmptyString(_masterTemplate.EnclosureCharacter) Then
                EncloseChar = ""
            Else
                EncloseChar = _masterTemplate.EnclosureCharacter.Trim
            End If

            For Each _Row As DataRow In _PreviewTable.Rows
                line = ""
                For Each item As String In TblBankFields.Keys
                    ' Fields whose Detail is "NO", the Temp and Local helper fields, and
                    ' "Consolidate Field" are left out of the line.
                    If TblBankFields(item).Detail.ToUpper <> "NO" Then
                        If Not (item.ToUpper = ("Temp1").ToUpper Or item.ToUpper = ("Temp2").ToUpper Or item.ToUpper = ("Temp3").ToUpper Or item.ToUpper = ("Local Country").ToUpper Or item.ToUpper = ("Local Currency").ToUpper) Then
                            If item.ToUpper = "Remittance Amount".ToUpper Then
                                ' Math.Abs writes negative amounts, such as those produced by the
                                ' negative payment option, as positive values. An empty amount
                                ' makes Convert.ToDecimal throw, which aborts the whole file.
                                Dim CheckNumValue As Decimal = Math.Abs(Convert.ToDecimal(_Row("Remittance Amount").ToString()))

                                Select Case _Row("Currency").ToString.ToUpper
                                    Case "TND", "KWD"
                                        _Row("Remittance Amount") = Math.Round(CheckNumValue, 3).ToString("###########0.000")
                                    Case "TWD", "JPY", "KRW", "VND"
                                        ' Math.Round without digits uses banker's rounding, so 2.5
                                        ' JPY becomes "2" and 3.5 becomes "4".
                                        _Row("Remittance Amount") = Math.Round(CheckNumValue).ToString("###########0")
                                    Case Else
                                        _Row("Remittance Amount") = Math.Round(CheckNumValue, 2).ToString("###########0.00")
                                End Select

                                If _Row("Remittance Amount").ToString().Trim <> String.Empty And IsNumeric(_Row("Remittance Amount").ToString().Trim) Then
                                    ' The amount is cut to 15 characters, and a trailing dot is
                                    ' dropped. For example, "12345678901234.56" first becomes
                                    ' "12345678901234." and then "12345678901234". The value is
                                    ' also written back into _PreviewTable.
                                    _Row("Remittance Amount") = Left(_Row("Remittance Amount").ToString(), 15)
                                    If _Row("Remittance Amount").ToString.EndsWith(".") Then
                                        _Row("Remittance Amount") = Left(_Row("Remittance Amount").ToString(), 14)
                                    End If
                                End If
                            End If

                            If Not item.Equals("Consolidate Field") Then
                                If (EncloseChar.Trim = String.Empty) Then
                                    ' The first value of a line gets no leading comma; every later
                                    ' value is prefixed with one.
                                    If (line = "") Then
                                        line += _Row(item).ToString
                                    Else
                                        line += "," & _Row(item).ToString
                                    End If
                                Else
                                    If (line = "") Then
                                        line += EncloseChar & _Row(item).ToString & EncloseChar
                                    Else
                                        line += "," & EncloseChar & _Row(item).ToString & EncloseChar
                                    End If

                                End If
                            End If

                        End If

                    End If
                Next
                ' Rows are separated by CRLF and the last row has no trailing line break.
                If RowCount <> _PreviewTable.Rows.Count - 1 Then
                    _strFile += line & ControlChars.CrLf
                Else
                    _strFile += line
                End If

                RowCount += 1

            Next

            ' The method's result is whatever SaveTextToFile reports.
            _Result = SaveTextToFile(_strFile, _outputFile)

        Catch ex As Exception
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try
        Return _Result
    End Function

#End Region

#Region "File Consolidation"

    ''' <summary>
    ''' Groups preview rows that share every group-by field value and sums Remittance Amount per
    ''' group. Reference fields are joined across the group, and the grouped rows then replace
    ''' _PreviewTable before the whole formatting and validation pipeline is rerun. An empty
    ''' GroupByFields list does nothing.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As Generic.List(Of String), ByVal ReferenceFields As Generic.List(Of String), ByVal AppendText As Generic.List(Of String))

        If GroupByFields.Count <> 0 Then

            ' Consolidating only on "Consolidate Field" when that column is blank on every row
            ' marks the file as not consolidated and returns before any change is made.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") = True Then
                Dim IsFileConsolidated As Boolean = False
                For Each row As DataRow In _PreviewTable.Rows
                    If row("Consolidate Field").ToString().Trim() <> String.Empty Then
                        IsFileConsolidated = True
                        Exit For
                    End If
                Next
                If Not IsFileConsolidated Then
                    MyBase.IsConsolidated = False
                    Exit Sub
                End If
            End If

            ' GroupByFields is known to be non-empty here, so the array holds exactly one slot per
            ' field.
            Dim _strGroupbyFields() As String = New String(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) {}
            ' Column 0 holds the text to prepend and column 1 the field name. With no reference
            ' fields, the single row of empty strings is skipped by the blank-name checks that
            ' follow.
            Dim _strReferenceFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
            _strReferenceFields(0, 0) = ""
            _strReferenceFields(0, 1) = ""
            For i As Integer = 0 To GroupByFields.Count - 1
                _strGroupbyFields(i) = GroupByFields(i)
            Next

            For j As Integer = 0 To ReferenceFields.Count - 1
                ' AppendText is matched to ReferenceFields by index; reference fields beyond its
                ' length get no prefix.
                If j < AppendText.Count Then
                    _strReferenceFields(j, 0) = AppendText(j)
                Else
                    _strReferenceFields(j, 0) = ""
                End If
                _strReferenceFields(j, 1) = ReferenceFields(j)
            Next


            Dim strFilter As String = String.Empty
            Dim RowFilter As New List(Of String)
            Dim decAmount As Decimal = 0
            ' Holds 20 accumulators indexed like _strReferenceFields, so a 21st reference field
            ' would index past the end.
            Dim BatchRefAmount As String() = New String(19) {}

            Try
                '   Create the default dataview and datatable
                _consolidatedDataView = _PreviewTable.DefaultView
                _consolidatedData = New DataTable()

                '   Create the columns of the target datatable
                For Each column As DataColumn In _PreviewTable.Columns
                    ' Every column is typed String, so the summed amount is stored as text and
                    ' reparsed when formatted.
                    _consolidatedData.Columns.Add(column.ColumnName, GetType(String))
                Next

                ' Rewrites each group-by name in the spelling of its bank field key, for example
                ' "currency" becomes "Currency", so the later row lookups and ContainsKey succeed.
                For iRowIndex As Integer = 0 To _strGroupbyFields.GetUpperBound(0)
                    If _strGroupbyFields(iRowIndex).Trim.Length <> 0 Then
                        For Each fld As String In TblBankFields.Keys
                            If fld.ToUpper() = _strGroupbyFields(iRowIndex).ToUpper() Then
                                _strGroupbyFields(iRowIndex) = fld
                            End If
                        Next
                    End If
                Next
                ' A group-by name that is not a bank field aborts the whole consolidation.
                For Each itm As String In _strGroupbyFields
                    If Not TblBankFields.ContainsKey(itm) Then
                        Throw New Exception("Group by field not defined in Master Template")
                    End If
                Next

                ' Builds one filter expression per row from its group-by values. Distinct filters
                ' are kept in the order they are first seen, so groups come out in the order of
                ' their first row.
                For Each _ActualRow As DataRow In _PreviewTable.Rows
                    strFilter = "1=1"
                    For Each itm As String In _strGroupbyFields
                        If Not IsNothingOrEmptyString(itm) Then
                            strFilter = String.Format("{0} AND {1} = '{2}'", strFilter, EscapeSpecialCharsForColumnName(itm), EscapeSingleQuote(_ActualRow(itm).ToString))
                        End If
                    Next
                    ' Removes the "1=1" seed used to make joining with AND uniform; if all
                    ' group-by names were blank, the filter ends up empty and that row adds no
                    ' group.
                    strFilter = strFilter.Replace("1=1 AND ", "")
                    strFilter = strFilter.Replace("1=1", "")
                    If strFilter <> "" Then
                        If RowFilter.IndexOf(strFilter) = -1 Then
                            RowFilter.Add(strFilter)
                        End If
                    End If
                Next
                ' Reference names get the same case normalisation and existence check as the
                ' group-by names.
                For i As Integer = 0 To _strReferenceFields.GetUpperBound(0)
                    If _strReferenceFields(i, 1).Trim.Length <> 0 Then
                        For Each fld As String In TblBankFields.Keys
                            If fld.ToUpper() = _strReferenceFields(i, 1).ToUpper() Then
                                _strReferenceFields(i, 1) = fld
                            End If
                        Next
                    End If
                Next

                For i As Integer = 0 To _strReferenceFields.GetUpperBound(0)
                    If _strReferenceFields(i, 1).Trim.Length <> 0 Then
                        If Not TblBankFields.ContainsKey(_strReferenceFields(i, 1).ToString) Then
                            Throw New Exception("Reference field not defined in Master Template")
                        End If
                    End If
                Next

                ' Each distinct filter selects one group of rows, and each group yields exactly
                ' one consolidated row.
                For Each itm As String In RowFilter
                    'Set filter
                    _consolidatedDataView.RowFilter = String.Empty
                    _consolidatedDataView.RowFilter = itm
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    If _consolidatedDataView.Count > 0 Then
                        For i As Integer = 0 To _strReferenceFields.GetUpperBound(0)
                            If _strReferenceFields(i, 1) <> "" Then
                                ' Each accumulator starts with its append text, for example
                                ' "INV:".
                                BatchRefAmount(i) = _strReferenceFields(i, 0).ToString
                            End If

                        Next
                        decAmount = 0
                        For Each _ActualRow As DataRowView In _consolidatedDataView
                            ' With the negative payment option, each amount is negated in the
                            ' preview row itself before summing, so rows of 10.00 and 5.50 give
                            ' -15.50.
                            If _isNegativePaymentOption Then
                                _ActualRow(_amountFieldName) = Convert.ToDecimal(_ActualRow(_amountFieldName).ToString()) * -1
                            End If
                            decAmount += Convert.ToDecimal(_ActualRow(_amountFieldName).ToString())
                            For iReference As Integer = 0 To _strReferenceFields.GetUpperBound(0)
                                If _strReferenceFields(iReference, 1).Trim.Length <> 0 Then
                                    ' Values are appended with a trailing comma, so refs A1 and B2
                                    ' after prefix "INV:" accumulate as "INV:A1,B2,".
                                    BatchRefAmount(iReference) = BatchRefAmount(iReference) & _ActualRow(_strReferenceFields(iReference, 1).ToString) & ","
                                End If

                            Next
                        Next
                    End If

                    Dim _newrow As DataRow
                    _newrow = _consolidatedData.NewRow
                    ' The group total is also written into the first source row of the group.
                    firstRow(_amountFieldName) = decAmount.ToString

                    For Each field As String In TblBankFields.Keys

                        ' The new row copies every bank field from the group's first row; the
                        ' amount is then set to the total and formatted by currency, like the
                        ' earlier amount formatting. Repeating this per field gives the same
                        ' result each time.
                        _newrow(field) = firstRow(field)
                        _newrow(_amountFieldName) = decAmount.ToString
                        If Not (_newrow(_amountFieldName).ToString() = String.Empty) Then
                            Select Case _newrow("Currency").ToString.ToUpper
                                Case "TND", "KWD"
                                    _newrow("Remittance Amount") = Convert.ToDecimal(_newrow("Remittance Amount").ToString()).ToString("###########0.000")
                                Case "TWD", "JPY", "KRW", "VND"
                                    _newrow("Remittance Amount") = Convert.ToDecimal(_newrow("Remittance Amount").ToString()).ToString("###########0")
                                Case Else
                                    _newrow("Remittance Amount") = Convert.ToDecimal(_newrow("Remittance Amount").ToString()).ToString("###########0.00")
                            End Select

                        End If
                    Next

                    For iReference As Integer = 0 To _strReferenceFields.GetUpperBound(0)
                        If _strReferenceFields(iReference, 1).Trim.Length <> 0 Then
                            ' Drops the final comma, turning "INV:A1,B2," into "INV:A1,B2".
                            _newrow(_strReferenceFields(iReference, 1)) = BatchRefAmount(iReference).Substring(0, BatchRefAmount(iReference).Length - 1)
                        End If

                    Next

                    _consolidatedData.Rows.Add(_newrow)
                Next

                ' The total count keeps the number of rows before grouping; the preview table is
                ' replaced only when at least one group was produced.
                MyBase._totalRecordCount = _PreviewTable.Rows.Count
                If _consolidatedData.Rows.Count > 0 Then
                    MyBase._consolidatedRecordCount = _consolidatedData.Rows.Count
                    _PreviewTable.Rows.Clear()
                    _PreviewTable = _consolidatedData.Copy
                Else
                    MyBase._consolidatedRecordCount = 0
                End If
                ' The grouped rows replace the originals, so old errors are cleared and every step
                ' is rerun against the new rows.
                ValidationErrors.Clear()
                GenerateHeader()
                GenerateTrailer()

                FormatOutput()

                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()
            Catch ex As Exception
                Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
            End Try
        End If
    End Sub
#End Region

#Region " IFileFormat Implementation "

    ''' <summary>
    ''' Checks only amounts that parse as Decimal. In consolidated files a non-positive amount is
    ''' reported through AddValidationError; otherwise it only sets _ErrorAtMandatoryField, since
    ''' Validate already reported it. An amount longer than its DataLength also sets the flag
    ''' without adding an error.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim decamount As Decimal = Nothing
        Dim i As Integer = 0
        For Each objRow As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(objRow(_amountFieldName), decamount) Then
                If IsConsolidated Then
                    If decamount <= 0 Then
                        Me.AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", i + 1, _amountFieldName), i + 1, True)
                    End If
                Else
                    If decamount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                If objRow(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            i = i + 1
        Next
    End Sub

#End Region

#Region "Private Function"
    ''' <summary>
    ''' Returns True when the three-character code equals, ignoring case, an entry of the Currency
    ''' field's comma-separated DefaultValue list, and False when that list is empty. Validate calls
    ''' it with the last three characters and with characters 5 to 7 of the settlement account.
    ''' </summary>
    Private Function IsValidSettlementAC(ByVal cur As String) As Boolean
        Dim FlagCur As Boolean = False
        If Not IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) Then
            If TblBankFields("Currency").DefaultValue.Length > 0 Then
                Dim arr As String() = TblBankFields("Currency").DefaultValue.Split(",")
                For Each itm As String In arr
                    If cur.Equals(itm, StringComparison.InvariantCultureIgnoreCase) Then
                        FlagCur = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return FlagCur
    End Function
#End Region
End Class
