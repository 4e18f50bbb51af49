' Turns a preview table of invoice rows into one or more upper-cased, semicolon-delimited text
' files, each with a header line, detail lines and a trailer line. GenerateOutputFormat or
' GenerateOutputFormat1 stamps record types and derives each row's Check Amount as Invoice Amount
' minus Tax Amount, and FormatOutput fixes the decimal places. The first row of _PreviewTable
' carries the file totals that GenerateHeader writes and that GenerateTrailer and GenerateFile
' read, so the header must be built before the trailer. GenerateConsolidatedData groups rows into
' checks, replaces the table and reruns formatting and validation itself, and GenerateFile writes
' the result, optionally split into several files by checks per file.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO
Imports System.Text
Imports System.Data
Imports ZALVALIX.MAGIC.Common

Public Class CWS2_Format
    Inherits BaseFileFormat

    ''' <summary>
    ''' Column checked for a numeric value before consolidation and overwritten with each group's
    ''' total in the consolidated rows; the base class reads it through AmountFieldName.
    ''' </summary>
    Private Shared _amountFieldName As String = "Check Amount"

    ''' <summary>
    ''' Fields a caller may group by, handed to the base class through ValidGroupByFields; unlike
    ''' the reference list it also allows "Consolidate Field".
    ''' </summary>
    Private Shared _validgroupbyFields As String() = {"Payee Name", "Beneficiary Name", "Zip Code", "Contact Person", _
                                                    "Address1", "Address2", "Address3", "Pickup Location Code", "Telephone No.", "Mobile No.", "TIN", "Consolidate Field"}
    ''' <summary>
    ''' Fields whose values may be concatenated into the first row of a consolidated group; eleven
    ''' entries, which fit the twelve-slot buffer used when concatenating.
    ''' </summary>
    Private Shared _validreferenceFields As String() = {"Payee Name", "Beneficiary Name", "Zip Code", "Contact Person", _
                                                    "Address1", "Address2", "Address3", "Pickup Location Code", "Telephone No.", "Mobile No.", "TIN"}

    ''' <summary>
    ''' Payee and address fields plus the invoice-level fields; shared by every instance and exposed
    ''' publicly.
    ''' </summary>
    Private Shared _editableFields As String() = {"Payee Name", "Beneficiary Name", "Zip Code", "Contact Person", _
                                                    "Address1", "Address2", "Address3", "Pickup Location Code", "Telephone No.", "Mobile No.", "TIN", _
                                                      "Invoice No.", "Invoice Date", "Invoice Amount", "Taxable Amount", "ATC Code", "Tax Amount"}

    ''' <summary>
    ''' Subset of the payee and address fields; Pickup Location Code, TIN and all invoice fields are
    ''' left out of it.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Payee Name", "Beneficiary Name", "Zip Code", "Contact Person", _
                                                    "Address1", "Address2", "Address3", "Telephone No.", "Mobile No."}


    ''' <summary>
    ''' Shared so a caller can get the format name without an instance; it matches FileFormatName.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "CWS2"
    End Function

#Region "Constructors"


#End Region

#Region "public properties"

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared array itself, so a change to one of its elements is seen by every
    ''' instance.
    ''' </summary>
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
            Return "CWS2"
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

#End Region

#Region "Private/Protected/Friend Functions"
    ''' <summary>
    ''' Sums the per-row amounts into the totals on the first row, then joins the header-flagged
    ''' fields of that row with ";" into _Header. It also rewrites unparseable amounts in the rows
    ''' to 0, so the later Convert.ToDecimal calls here cannot fail on text.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Dim _totalCheckAmout As Decimal = 0
        Dim _totalInvoiceAmount As Decimal = 0
        Dim _totalTaxableAmount As Decimal = 0
        Dim _totalTaxAmount As Decimal = 0

        ' Each amount is checked separately; a row whose Tax Amount is "abc" keeps its Invoice
        ' Amount and gets Tax Amount 0.
        For Each Row As DataRow In _PreviewTable.Rows
            Dim strTemp As String = Row("Invoice Amount").ToString()
            Dim tempValue As Decimal = 0
            If Decimal.TryParse(strTemp, tempValue) <> True Then
                Row("Invoice Amount") = 0
            End If

            Dim strTemp1 As String = Row("Taxable Amount").ToString()
            Dim tempValue1 As Decimal = 0
            If Decimal.TryParse(strTemp1, tempValue1) <> True Then
                Row("Taxable Amount") = 0
            End If

            Dim strTemp2 As String = Row("Tax Amount").ToString()
            Dim tempValue2 As Decimal = 0
            If Decimal.TryParse(strTemp2, tempValue2) <> True Then
                Row("Tax Amount") = 0
            End If

            ' A check pays the invoice less the tax. Example: rows with invoice 100 and tax 12,
            ' and invoice 50 and tax 0, give a check total of 138.
            _totalCheckAmout += (Convert.ToDecimal(Row("Invoice Amount").ToString()) - Convert.ToDecimal(Row("Tax Amount").ToString()))
            _totalInvoiceAmount += Convert.ToDecimal(Row("Invoice Amount").ToString())
            _totalTaxableAmount += Convert.ToDecimal(Row("Taxable Amount").ToString())
            _totalTaxAmount += Convert.ToDecimal(Row("Tax Amount").ToString())
        Next
        ' When consolidated, the count already written by GenerateConsolidatedData is the number
        ' of groups and is kept; otherwise every row counts as one check.
        _PreviewTable.Rows(0)("Total No. of Checks-H") = IIf(IsConsolidated = True, _PreviewTable.Rows(0)("Total No. of Checks-H"), _PreviewTable.Rows.Count)
        _PreviewTable.Rows(0)("Total No. of Checks-T") = _PreviewTable.Rows(0)("Total No. of Checks-H")
        ' The "0#.00" format keeps at least two integer digits, so a total of 5 becomes "05.00"
        ' while 138 becomes "138.00".
        _PreviewTable.Rows(0)("Total Check Amount-H") = _totalCheckAmout.ToString("0#.00")
        _PreviewTable.Rows(0)("Total Check Amount-T") = _totalCheckAmout.ToString("0#.00")
        _PreviewTable.Rows(0)("Total Invoice Amount-H") = _totalInvoiceAmount.ToString("0#.00")
        _PreviewTable.Rows(0)("Total Invoice Amount-T") = _totalInvoiceAmount.ToString("0#.00")
        _PreviewTable.Rows(0)("Total Taxable Amount-H") = _totalTaxableAmount.ToString("0#.00")
        _PreviewTable.Rows(0)("Total Taxable Amount-T") = _totalTaxableAmount.ToString("0#.00")
        ' The tax total goes through an overridable method so a subclass can change its precision;
        ' both its header and trailer columns are set there.
        RoundingHeaderAmount(_totalTaxAmount)

        ' Fields are taken in the order of TblBankFields.Values, and the separator is added only
        ' once _Header already holds text.
        _Header = String.Empty
        For Each bankfield As MapBankField In TblBankFields.Values
            If bankfield.Header Then
                If _Header <> "" Then
                    _Header += ";"
                End If
                _Header += _PreviewTable.Rows(0).Item(bankfield.BankField).ToString()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads only the first row, so it depends on GenerateHeader having already written the trailer
    ''' total columns there.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()
        _Trailer = String.Empty
        For Each bankfield As MapBankField In TblBankFields.Values
            If bankfield.Trailer Then
                If _Trailer <> "" Then
                    _Trailer += ";"
                End If
                _Trailer += _PreviewTable.Rows(0).Item(bankfield.BankField).ToString()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites amounts as text with fixed decimals: Check Amount and Total Invoice Amount only
    ''' when both parse, and the three invoice amounts only when all three parse. Example: 12.5
    ''' becomes "12.50" and a tax of 1.23456 becomes "1.2346". Any failure is rethrown as a plain
    ''' Exception carrying only the message.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Try
            For Each Row As DataRow In _PreviewTable.Rows
                Dim strTemp As String = Row("Check Amount").ToString()
                Dim tempValue As Decimal = 0
                If Decimal.TryParse(strTemp, tempValue) = True Then
                    Dim strTemp1 As String = Row("Total Invoice Amount").ToString()
                    Dim tempValue1 As Decimal = 0
                    If Decimal.TryParse(strTemp1, tempValue1) = True Then
                        Row("Check Amount") = Convert.ToDecimal(Row("Check Amount")).ToString("#0.00")
                        Row("Total Invoice Amount") = Convert.ToDecimal(Row("Total Invoice Amount")).ToString("#0.00")
                    End If
                End If

                Dim strTemp2 As String = Row("Invoice Amount").ToString()
                Dim tempValue2 As Decimal = 0
                If Decimal.TryParse(strTemp2, tempValue2) = True Then
                    Dim strTemp3 As String = Row("Taxable Amount").ToString()
                    Dim tempValue3 As Decimal = 0
                    If Decimal.TryParse(strTemp3, tempValue3) = True Then
                        Dim strTemp4 As String = Row("Tax Amount").ToString()
                        Dim tempValue4 As Decimal = 0
                        If Decimal.TryParse(strTemp4, tempValue4) = True Then
                            Row("Invoice Amount") = Convert.ToDecimal(Row("Invoice Amount")).ToString("#0.00")
                            Row("Taxable Amount") = Convert.ToDecimal(Row("Taxable Amount")).ToString("#0.00")
                            ' Tax keeps four decimals instead of two, and the step is overridable
                            ' so a subclass can change it.
                            RoundingInvoiceAmount(Row)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on Conversion : " + ex.Message.ToString)
        End Try
    End Sub

    Protected Overridable Sub RoundingInvoiceAmount(ByRef row As DataRow)
        ' Formatting to "#0.0000" rounds to four places, so 1.23456 is stored as "1.2346".
        row("Tax Amount") = Convert.ToDecimal(row("Tax Amount")).ToString("#0.0000")
    End Sub

    Protected Overridable Sub RoundingHeaderAmount(ByVal TotalTaxAmount As Decimal)
        ' Math.Round without a mode rounds half to even, so 3.14565 becomes 3.1456 and is written
        ' as "03.1456".
        _PreviewTable.Rows(0)("Total Tax Amount-H") = Math.Round(TotalTaxAmount, 4).ToString("0#.0000")
        _PreviewTable.Rows(0)("Total Tax Amount-T") = Math.Round(TotalTaxAmount, 4).ToString("0#.0000")
    End Sub

    ''' <summary>
    ''' Converts the three invoice amounts from cents to units when the data model says amounts are
    ''' in cents. Example: "12345" becomes 123.45. Empty or unparseable values are left untouched.
    ''' Each call divides again, so it must run only once per table; here that is at the start of
    ''' GenerateOutputFormat.
    ''' </summary>
    Private Sub FormatAmount()
        For Each Row As DataRow In _PreviewTable.Rows
            Dim amount As Decimal
            If Not HelperModule.IsNothingOrEmptyString(Row("Invoice Amount")) Then
                If Decimal.TryParse(Row("Invoice Amount").ToString(), amount) Then
                    If _DataModel.IsAmountInCents Then
                        Row("Invoice Amount") = Convert.ToDecimal(Row("Invoice Amount")) / 100
                    End If
                End If
            End If
            If Not HelperModule.IsNothingOrEmptyString(Row("Taxable Amount")) Then
                If Decimal.TryParse(Row("Taxable Amount").ToString(), amount) Then
                    If _DataModel.IsAmountInCents Then
                        Row("Taxable Amount") = Convert.ToDecimal(Row("Taxable Amount")) / 100
                    End If
                End If
            End If
            If Not HelperModule.IsNothingOrEmptyString(Row("Tax Amount")) Then
                If Decimal.TryParse(Row("Tax Amount").ToString(), amount) Then
                    If _DataModel.IsAmountInCents Then
                        Row("Tax Amount") = Convert.ToDecimal(Row("Tax Amount")) / 100
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs FormatAmount first, so the Check Amount derived here is already in units rather than
    ''' cents.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim _totalCheckAmount As Decimal = 0
        Dim intcount As Integer = -1
        Try
            FormatAmount()
            For Each Row As DataRow In _PreviewTable.Rows
                ' The counter is the zero-based row being processed, so the messages below report
                ' intcount + 1 as the record number.
                intcount += 1
                ' Every row carries all three record-type markers, because every row holds header,
                ' detail and trailer columns side by side.
                Row("Record Type-H") = "H"
                Row("Record Type-D") = "D"
                Row("Record Type-T") = "T"

                _totalCheckAmount += (Convert.ToDecimal(Row("Invoice Amount").ToString()) - Convert.ToDecimal(Row("Tax Amount").ToString()))
                ' Example: invoice 100 and tax 12 give a Check Amount of 88. An empty or
                ' non-numeric amount makes Convert.ToDecimal throw a FormatException, reported
                ' below for this record.
                Row("Check Amount") = Convert.ToDecimal(Row("Invoice Amount").ToString()) - Convert.ToDecimal(Row("Tax Amount").ToString())

                ' Before consolidation each row is its own check, so its invoice total is its own
                ' invoice amount over one invoice record; consolidation later overwrites both with
                ' group values.
                Row("Total Invoice Amount") = Row("Invoice Amount").ToString()
                Row("Total Invoice Data Record") = 1

            Next
        Catch ex1 As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intcount + 1, "Check Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intcount + 1, "Check Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " + ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Same stamping without the cents conversion; amounts are derived only while the table is not
    ''' consolidated, so the group totals written by GenerateConsolidatedData are not reset.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim intcount As Integer = -1
        Try
            For Each Row As DataRow In _PreviewTable.Rows
                intcount += 1
                Row("Record Type-H") = "H"
                Row("Record Type-D") = "D"
                Row("Record Type-T") = "T"
                If Not IsConsolidated Then
                    Row("Check Amount") = Convert.ToDecimal(Row("Invoice Amount").ToString()) - Convert.ToDecimal(Row("Tax Amount").ToString())
                    Row("Total Invoice Amount") = Row("Invoice Amount").ToString()
                    Row("Total Invoice Data Record") = 1
                End If
            Next
        Catch ex1 As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intcount + 1, "Check Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intcount + 1, "Check Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " + ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Moves overflow text from Address1 into the front of Address2, then from Address2 into the
    ''' front of Address3, breaking at a space where it can. Lengths come from the DataLength of
    ''' each mapped field. Address3 only receives text and is not shortened here.
    ''' </summary>
    Protected Overrides Sub BeneAddressStringManipulation()
        Dim count As Integer = 0
        Dim strSplit As String
        Dim intaddress1len As Integer = CInt(TblBankFields("Address1").DataLength)
        Dim intaddress2len As Integer = CInt(TblBankFields("Address2").DataLength)
        Dim intaddress3len As Integer = CInt(TblBankFields("Address3").DataLength)


        For Each Row As DataRow In _PreviewTable.Rows
            ' The Address1 split runs first, so text it pushes into Address2 is included in the
            ' Address2 length check below.
            If Row("Address1").ToString.Length > intaddress1len Then

                strSplit = Row("Address1").ToString.Substring(0, intaddress1len)

                ' A cut is mid-word when the kept part does not end in a space and the next
                ' character is not a space either.
                If Not (strSplit.EndsWith(" ") Or Row("Address1").ToString.Substring(intaddress1len, 1) = " ") Then
                    ' Example with length 10 and "12 MAIN STREET": the kept part "12 MAIN ST" is
                    ' mid-word, the last space is at index 7, so Address1 becomes "12 MAIN "
                    ' padded to 10 and "STREET" goes to Address2. With no space at all, the index
                    ' is -1 and the whole value moves on, leaving Address1 as spaces.
                    count = strSplit.LastIndexOf(" ")
                    strSplit = Row("Address1").ToString.Substring(0, count + 1)
                    ' The moved text and the old Address2 are trimmed and joined by one space, so
                    ' an empty Address2 leaves a trailing space.
                    Row("Address2") = Row("Address1").ToString.Substring(count + 1).Trim + " " + Row("Address2").ToString.Trim
                    Row("Address1") = PadTrailingSpaces(strSplit, intaddress1len)
                Else
                    ' The cut lands on a space boundary, so the text is cut at exactly the field
                    ' length and the rest moves on.
                    Row("Address2") = (Row("Address1").ToString.Substring(intaddress1len)).Trim + " " + Row("Address2").ToString.Trim
                    Row("Address1") = strSplit
                End If
            End If

            If Row("Address2").ToString.Length > intaddress2len Then

                strSplit = Row("Address2").ToString.Substring(0, intaddress2len)

                If Not (strSplit.EndsWith(" ") Or Row("Address2").ToString.Substring(intaddress2len, 1) = " ") Then
                    count = strSplit.LastIndexOf(" ")
                    strSplit = Row("Address2").ToString.Substring(0, count + 1)
                    Row("Address3") = Row("Address2").ToString.Substring(count + 1).Trim + " " + Row("Address3").ToString.Trim
                    Row("Address2") = PadTrailingSpaces(strSplit, intaddress2len)
                Else
                    Row("Address3") = (Row("Address2").ToString.Substring(intaddress2len)).Trim + " " + Row("Address3").ToString.Trim
                    Row("Address2") = strSplit
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Appends spaces until the string reaches max_len; a string already that long or longer is
    ''' returned unchanged, because the loop then runs zero times.
    ''' </summary>
    Private Function PadTrailingSpaces(ByVal src As String, ByVal max_len As Integer)
        Dim ctr As Integer = 0
        Dim spaces_to_pad As Integer = max_len - src.Length

        For ctr = 1 To spaces_to_pad
            src += " "
        Next

        Return (src)
    End Function


    ''' <summary>
    ''' Adds one error for each empty mandatory field in each row and sets _ErrorAtMandatoryField.
    ''' The whole check is skipped once the table is consolidated.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Try
            Dim rownum As Integer = 0

            If IsConsolidated Then
                Exit Sub
            End If

            For Each Row As DataRow In _PreviewTable.Rows
                For Each mandatoryField As String In TblBankFields.Keys
                    If TblBankFields(mandatoryField).Mandatory = True Then
                        If HelperModule.IsNothingOrEmptyString(Row(mandatoryField).ToString()) Then
                            Dim _formatErr As New FileFormatError
                            _formatErr.ColumnName = mandatoryField
                            _formatErr.ColumnOrdinalNo = _PreviewTable.Columns(mandatoryField).Ordinal + 1
                            ' A header field is reported as a header error only on the first row,
                            ' with record number 0. On later rows the same field falls to the
                            ' trailer branch if it is also a trailer field, or otherwise to the
                            ' record branch.
                            If TblBankFields(mandatoryField).Header AndAlso rownum = 0 Then
                                _formatErr.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", mandatoryField)
                                _formatErr.RecordNo = rownum
                            ElseIf TblBankFields(mandatoryField).Trailer Then
                                _formatErr.Description = String.Format(MsgReader.GetString("E09030160"), "Trailer", "", mandatoryField)
                                _formatErr.RecordNo = rownum
                            Else
                                ' Detail errors use the 1-based record number in both the message
                                ' and RecordNo.
                                _formatErr.Description = String.Format(MsgReader.GetString("E09030160"), "Record", rownum + 1, mandatoryField)
                                _formatErr.RecordNo = rownum + 1
                            End If
                            _ValidationErrors.Add(_formatErr)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Next
                rownum += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " + ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every row's amounts, codes, dates and characters and appends errors for each problem
    ''' found, without stopping at the first one. Any unexpected exception ends the whole pass and
    ''' is rethrown with a prefix.
    ''' </summary>
    Protected Overrides Sub Validate()
        Try
            Dim rownum As Integer = 0
            Dim tmpdecimal As Decimal = 0
            Dim refDate As Object = New Date(2014, 1, 1)

            Dim CWS2_ATC(200) As String
            ' Loaded once per call, so every row is checked against the same code list.
            CWS2_ATC = ReadATCCodes()

            For Each Row As DataRow In _PreviewTable.Rows

                ' Only a non-empty numeric Check Amount is checked. A value of zero or less is
                ' added with a final argument of False, while the decimal-place and parse errors
                ' pass True.
                If Row("Check Amount") <> "" And (IsNumeric(Row("Check Amount"))) Then
                    If Decimal.TryParse(Row("Check Amount"), tmpdecimal) = True Then
                        If tmpdecimal <= 0 Then
                            Me.AddValidationError("Check Amount", _PreviewTable.Columns("Check Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", rownum + 1, "Check Amount"), rownum + 1, False)
                        End If

                        ' Decimal keeps the scale it was parsed with, so "10.500" counts as three
                        ' decimals and is flagged even though it equals 10.5.
                        If tmpdecimal.ToString.IndexOf(".") > 0 Then
                            If tmpdecimal.ToString.Substring(tmpdecimal.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Check Amount", _PreviewTable.Columns("Check Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", rownum + 1, "Check Amount"), rownum + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Check Amount", _PreviewTable.Columns("Check Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", rownum + 1, "Check Amount"), rownum + 1, True)
                    End If
                End If

                If Row("Total Invoice Amount") <> "" And (IsNumeric(Row("Total Invoice Amount"))) Then
                    If Decimal.TryParse(Row("Total Invoice Amount"), tmpdecimal) = True Then
                        If tmpdecimal <= 0 Then
                            Me.AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", rownum + 1, "Total Invoice Amount"), rownum + 1, False)
                        End If

                        If tmpdecimal.ToString.IndexOf(".") > 0 Then
                            If tmpdecimal.ToString.Substring(tmpdecimal.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", rownum + 1, "Total Invoice Amount"), rownum + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", rownum + 1, "Total Invoice Amount"), rownum + 1, True)
                    End If
                End If


                ' Allowed codes are the comma-separated default value of the mapped field,
                ' compared without case. Example: a default of "A1,B2" accepts "b2". Entries are
                ' not trimmed, and the check is skipped when no default is configured.
                If Not Row("Pickup Location Code").ToString() = "" Then
                    Dim validFlag As Boolean = False
                    If (Not HelperModule.IsNothingOrEmptyString(TblBankFields("Pickup Location Code").DefaultValue)) AndAlso TblBankFields("Pickup Location Code").DefaultValue.Length > 0 Then
                        Dim values As String() = TblBankFields("Pickup Location Code").DefaultValue.Split(",")
                        For Each value As String In values
                            If Row("Pickup Location Code").ToString().Equals(value, StringComparison.InvariantCultureIgnoreCase) Then
                                validFlag = True
                                Exit For
                            End If
                        Next
                        If Not validFlag Then
                            Dim _formatErr As New FileFormatError
                            _formatErr.ColumnName = "Pickup Location Code"
                            _formatErr.ColumnOrdinalNo = _PreviewTable.Columns("Pickup Location Code").Ordinal + 1
                            _formatErr.Description = String.Format("Record: {0} Field: 'Pickup Location Code' is not a valid 'Pickup Location Code'.", rownum + 1)
                            _formatErr.RecordNo = rownum + 1
                            _ValidationErrors.Add(_formatErr)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If

                Dim invoicedate As Date
                ' The date must parse in the date format of the mapping; a parsed date before the
                ' reference date built at the top is rejected, and a value that does not parse
                ' gets the date-format error instead.
                If (HelperModule.IsDateDataType(Row("Invoice Date").ToString(), "", TblBankFields("Invoice Date").DateFormat, invoicedate, True)) Then
                    If invoicedate < refDate Then
                        Dim _formatErr As New FileFormatError
                        _formatErr.ColumnName = "Invoice Date"
                        _formatErr.ColumnOrdinalNo = _PreviewTable.Columns("Invoice Date").Ordinal + 1
                        _formatErr.Description = String.Format("Record: {0} Field: 'Invoice Date' cannot be earlier than 01-Jan-2014.", rownum + 1)
                        _formatErr.RecordNo = rownum + 1
                        _ValidationErrors.Add(_formatErr)
                        _ErrorAtMandatoryField = True
                    End If
                Else
                    AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", rownum + 1, "Invoice Date"), rownum + 1, True)
                End If

                ' Negative invoice amounts pass; only zero and more than two decimals are
                ' rejected.
                If IsNumeric(Row("Invoice Amount")) Then
                    If Decimal.TryParse(Row("Invoice Amount"), tmpdecimal) = True Then

                        If tmpdecimal = 0 Then
                            Me.AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot be zero.", rownum + 1, "Invoice Amount"), rownum + 1, True)
                        End If


                        If tmpdecimal.ToString.IndexOf(".") > 0 Then
                            If tmpdecimal.ToString.Substring(tmpdecimal.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", rownum + 1, "Invoice Amount"), rownum + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", rownum + 1, "Invoice Amount"), rownum + 1, True)
                    End If
                End If

                ' Taxable Amount must lie between zero and the invoice amount, taking the sign of
                ' the invoice. Example: with invoice 100, a taxable amount of 120 fails; with
                ' invoice -100, -120 fails and -80 passes.
                If IsNumeric(Row("Taxable Amount")) Then
                    Dim inputDec As Decimal = 0
                    If Decimal.TryParse(Row("Taxable Amount"), inputDec) = True Then
                        If inputDec < 0 AndAlso Row("Invoice Amount") >= 0 Then
                            Me.AddValidationError("Taxable Amount", _PreviewTable.Columns("Taxable Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot be negative value.", rownum + 1, "Taxable Amount"), rownum + 1, True)
                        End If

                        If Row("Invoice Amount") > 0 AndAlso inputDec > Row("Invoice Amount") Then
                            Me.AddValidationError("Taxable Amount", _PreviewTable.Columns("Taxable Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot be greater than 'Invoice Amount'.", rownum + 1, "Taxable Amount"), rownum + 1, True)
                        End If

                        If Row("Invoice Amount") < 0 AndAlso inputDec < Row("Invoice Amount") Then
                            Me.AddValidationError("Taxable Amount", _PreviewTable.Columns("Taxable Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot be less than 'Invoice Amount' for Negative values.", rownum + 1, "Taxable Amount"), rownum + 1, True)
                        End If

                        If inputDec.ToString.IndexOf(".") > 0 Then
                            If inputDec.ToString.Substring(inputDec.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Taxable Amount", _PreviewTable.Columns("Taxable Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", rownum + 1, "Taxable Amount"), rownum + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Taxable Amount", _PreviewTable.Columns("Taxable Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", rownum + 1, "Taxable Amount"), rownum + 1, True)
                    End If
                End If

                ' A positive taxable amount requires an ATC Code, while a taxable amount of zero
                ' leaves the code optional.
                If Trim(Row("Taxable Amount").ToString()) > 0 Then
                    If Row("ATC Code").ToString().Trim() = "" Then
                        AddValidationError("ATC Code", _PreviewTable.Columns("ATC Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", rownum + 1, "ATC Code", "'Taxable Amount' is not empty."), rownum + 1, True)
                    End If
                End If


                'ATC Code validation in the xml
                If Row("ATC Code").ToString().Trim() <> "" Then
                    Dim validFlag As Boolean = False
                    ' Array slots that ReadATCCodes left empty hold Nothing, and String.Equals
                    ' with Nothing is False, so they never match.
                    For Each value As String In CWS2_ATC
                        If Row("ATC Code").ToString().Equals(value, StringComparison.InvariantCultureIgnoreCase) Then
                            validFlag = True
                            Exit For
                        End If
                    Next

                    If Not validFlag Then
                        Dim _formatErr As New FileFormatError
                        _formatErr.ColumnName = "ATC Code"
                        _formatErr.ColumnOrdinalNo = _PreviewTable.Columns("ATC Code").Ordinal + 1
                        _formatErr.Description = String.Format("Record: {0} Field: 'ATC Code' is not a valid 'ATC Code'.", rownum + 1)
                        _formatErr.RecordNo = rownum + 1
                        _ValidationErrors.Add(_formatErr)
                        _ErrorAtMandatoryField = True
                    End If
                End If


                ' Tax may not be negative, may not exceed the taxable amount, and may carry up to
                ' four decimals, one place more than the two-decimal check message used for the
                ' other amounts.
                If IsNumeric(Row("Tax Amount")) Then
                    If Decimal.TryParse(Row("Tax Amount"), tmpdecimal) = True Then
                        If tmpdecimal < 0 Then
                            Me.AddValidationError("Tax Amount", _PreviewTable.Columns("Tax Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot be negative value.", rownum + 1, "Tax Amount"), rownum + 1, True)
                        End If

                        If tmpdecimal > Row("Taxable Amount") Then
                            Me.AddValidationError("Tax Amount", _PreviewTable.Columns("Tax Amount").Ordinal + 1, String.Format("Record: {0} Field: '{1}' cannot be greater than 'Taxable Amount'.", rownum + 1, "Tax Amount"), rownum + 1, True)
                        End If

                        If tmpdecimal.ToString.IndexOf(".") > 0 Then
                            If tmpdecimal.ToString.Substring(tmpdecimal.ToString.IndexOf(".") + 1).Length > 4 Then
                                AddValidationError("Tax Amount", _PreviewTable.Columns("Tax Amount").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 4 decimal places.", "Record", rownum + 1, "Tax Amount"), rownum + 1, True)
                            End If
                        End If
                    Else
                        AddValidationError("Tax Amount", _PreviewTable.Columns("Tax Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", rownum + 1, "Tax Amount"), rownum + 1, True)
                    End If
                End If

                ' The negated class flags any character that is not a letter, a digit, whitespace
                ' or one of the listed punctuation marks. Example: "Café" or "A<B" is flagged,
                ' while "O'NEIL & CO." passes.
                Dim CharsRegEx As New System.Text.RegularExpressions.Regex("[^0-9A-Za-z,.!@#$%_=()/':;\\\-\s\""\^\&\*]", System.Text.RegularExpressions.RegexOptions.Compiled)
                For Each mandatoryField As String In TblBankFields.Keys
                    ' The three control fields are exempt, and blank values are not scanned.
                    If mandatoryField.ToUpper <> "CONSOLIDATE FIELD" AndAlso mandatoryField.ToUpper <> "INVOICE LINE LIMIT" AndAlso mandatoryField.ToUpper <> "FILE SPLIT INDEX" Then
                        If Row(mandatoryField).ToString.Trim.Length > 0 Then
                            If CharsRegEx.IsMatch(Row(mandatoryField).ToString()) Then
                                Dim _formatErr As New FileFormatError
                                _formatErr.ColumnName = mandatoryField
                                _formatErr.ColumnOrdinalNo = _PreviewTable.Columns(mandatoryField).Ordinal + 1
                                _formatErr.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", rownum + 1, mandatoryField)
                                _formatErr.RecordNo = rownum + 1
                                _ValidationErrors.Add(_formatErr)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next

                rownum += 1

            Next
        Catch ex As Exception
            Throw New Exception("Error on validation: " + ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the trimmed text of each element named "code" in ATC_Codes.xml, read from the
    ''' application base directory. The reader is closed in every case, and any failure is rethrown
    ''' with only its message.
    ''' </summary>
    Private Function ReadATCCodes() As String()
        Dim filename = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ATC_Codes.xml")
        Dim reader As New System.Xml.XmlTextReader(filename)
        ' With no resolver set, external resources referenced by the XML are not fetched.
        reader.XmlResolver = Nothing

        ' Holds at most 201 codes; unused slots stay Nothing. A further code element runs past the
        ' array, and that error ends the read.
        Dim strValue(200) As String
        Dim counter As Integer = 0
        Try
            Do While reader.Read()
                If reader.Name.ToString = "code" Then
                    strValue(counter) = Trim(reader.ReadString())
                    counter = counter + 1
                End If
            Loop
        Catch ex As Exception
            Throw New Exception(ex.Message())
        Finally
            reader.Close()
        End Try

        Return strValue

    End Function

    ''' <summary>
    ''' Merges rows that share the same values in every group-by field into one check: totals are
    ''' computed per group, reference values are joined into the group's first row, and the table is
    ''' replaced. Formatting, header, trailer and validation then run again on the new table.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))

        ' With no group-by fields nothing is merged and the table is left as it is.
        If GroupByFields.Count = 0 Then Exit Sub

        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' Consolidation runs only once, because a second pass would group rows that already carry
        ' group totals.
        If IsConsolidated Then
            Exit Sub
        End If

        ' Grouping by "Consolidate Field" alone does nothing when that column is blank in every
        ' row, and the table stays unconsolidated.
        If (GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field")) Then
            Dim _contains As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If row("Consolidate Field").ToString().Trim() <> String.Empty Then
                    _contains = True
                    Exit For
                End If
            Next
            If Not _contains Then
                IsConsolidated = False
                Exit Sub
            End If
        End If

        Dim _groupBy(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        ' Column 0 holds the text to put before the values and column 1 the reference field name.
        ' Even with no references there is one blank slot, which the later Trim().Length tests
        ' skip.
        Dim _reference(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
        _reference(0, 0) = ""
        _reference(0, 1) = ""

        For index As Integer = 0 To GroupByFields.Count - 1
            _groupBy(index) = GroupByFields(index)
        Next

        For index As Integer = 0 To ReferenceFields.Count - 1
            ' A reference without matching append text gets an empty prefix.
            If index < AppendText.Count Then
                _reference(index, 0) = AppendText(index)
            Else
                _reference(index, 0) = ""
            End If
            _reference(index, 1) = ReferenceFields(index)
        Next

        Dim _consolidateClause As String = String.Empty
        Dim _newConsolidateClause As List(Of String) = New List(Of String)()
        Dim concatenatedValues As String() = New String(11) {}
        Dim _totalAmount As Decimal = 0

        Dim _header As Integer = 0
        ' Every row's amount must parse before anything is changed, so a bad record fails the call
        ' with its 1-based number and the table stays untouched.
        For Each _checkRow As DataRow In _PreviewTable.Rows
            _header = _header + 1
            If _checkRow(AmountFieldName) Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", _header, "Amount"))
            End If
            Dim strTemp As String = _checkRow(AmountFieldName).ToString()
            Dim tempValue As Decimal = 0
            If Decimal.TryParse(strTemp, tempValue) = False Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", _header, "Amount"))
            End If
        Next


        Try

            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable()

            'Add columns and set their types
            For Each column As DataColumn In _PreviewTable.Columns
                ' Every column is created as String, so amounts in the merged table are stored as
                ' text.
                _consolidatedData.Columns.Add(column.ColumnName, GetType(String))
            Next

            ' Builds one filter per distinct combination of group-by values, kept in order of
            ' first appearance. Example: grouping by Payee Name and TIN over rows (A,1), (A,1),
            ' (B,2) yields two filters. Single quotes in the values are escaped so the filter text
            ' stays valid.
            For Each currentRootRow As DataRow In _PreviewTable.Rows
                _consolidateClause = "1=1"
                For Each currentGroupByField As String In _groupBy
                    If Not HelperModule.IsNothingOrEmptyString(currentGroupByField) Then
                        _consolidateClause = String.Format("{0} AND {1} = '{2}'", _
                                                                _consolidateClause, _
                                                                HelperModule.EscapeSpecialCharsForColumnName(currentGroupByField), _
                                                                HelperModule.EscapeSingleQuote(currentRootRow(currentGroupByField).ToString()))
                    End If
                Next

                ' "1=1" only seeds the AND chain and is stripped afterwards; if every group field
                ' name is blank the filter ends up empty and is skipped.
                _consolidateClause = _consolidateClause.Replace("1=1 AND ", "")
                _consolidateClause = _consolidateClause.Replace("1=1", "")

                If _consolidateClause <> "" AndAlso _newConsolidateClause.IndexOf(_consolidateClause) = -1 Then
                    _newConsolidateClause.Add(_consolidateClause)
                End If
            Next


            For index As Integer = 0 To _groupBy.GetUpperBound(0)
                If _groupBy(index).Trim().Length Then

                    For Each KeyField As String In TblBankFields.Keys
                        If KeyField.ToUpper = _groupBy(index).ToUpper Then
                            _groupBy(index) = KeyField
                        End If
                    Next

                End If
            Next


            For Each consolidateClause As String In _newConsolidateClause
                _consolidatedDataView.RowFilter = String.Empty
                ' The view is filtered live on _PreviewTable, so its rows are the table's own
                ' rows.
                _consolidatedDataView.RowFilter = consolidateClause

                If _consolidatedDataView.Count > 0 Then
                    Dim _consolidatedRow As DataRow
                    For index As Integer = 0 To _reference.GetUpperBound(0)
                        If _reference(index, 1).Trim().Length Then
                            ' Each group's reference text starts from the append text, so no
                            ' values from the previous group are carried over.
                            concatenatedValues(index) = _reference(index, 0).ToString()
                        End If
                    Next
                    _totalAmount = 0

                    Dim _totalInvoiceAmount As Decimal = 0

                    For Each row As DataRowView In _consolidatedDataView
                        ' Amounts are negated on the underlying rows; since each row matches
                        ' exactly one filter, each row is negated once.
                        If _isNegativePaymentOption Then
                            row(_amountFieldName) = Convert.ToDecimal(row(_amountFieldName).ToString()) * -1
                            row("Invoice Amount") = Convert.ToDecimal(row("Invoice Amount").ToString()) * -1
                            row("Taxable Amount") = Convert.ToDecimal(row("Taxable Amount").ToString()) * -1
                            row("Tax Amount") = Convert.ToDecimal(row("Tax Amount").ToString()) * -1
                        End If
                        ' Summing gives each group a Check Amount of Σ(invoice − tax). Example:
                        ' (100, 12) and (50, 5) give 133 and an invoice total of 150. Without
                        ' summing, the first row's values are used.
                        If IsCheckedSumAmount Then
                            _totalAmount += Convert.ToDecimal(row("Invoice Amount").ToString()) - Convert.ToDecimal(row("Tax Amount").ToString())
                            _totalInvoiceAmount += Convert.ToDecimal(row("Invoice Amount").ToString())
                        Else
                            _totalAmount = Convert.ToDecimal(_consolidatedDataView(0)(_amountFieldName).ToString())
                            _totalInvoiceAmount = Convert.ToDecimal(_consolidatedDataView(0)("Invoice Amount").ToString())
                        End If
                        For index As Integer = 0 To _reference.GetUpperBound(0)
                            If _reference(index, 1).Trim().Length Then
                                ' Each value is followed by a comma that is removed when it is
                                ' written. Example: prefix "Ref:" with values "A" and "B" gives
                                ' "Ref:A,B".
                                concatenatedValues(index) = concatenatedValues(index) & row(_reference(index, 1).ToString()) & ","
                            End If
                        Next
                    Next

                    ' One output row is still written per source row, and each of them carries the
                    ' group totals and the group's row count.
                    For ctr As Integer = 0 To _consolidatedDataView.Count - 1
                        _consolidatedRow = _consolidatedData.NewRow()
                        For Each KeyField As String In TblBankFields.Keys
                            _consolidatedRow(KeyField) = _consolidatedDataView(ctr)(KeyField)
                            _consolidatedRow(_amountFieldName) = _totalAmount
                            _consolidatedRow("Total Invoice Amount") = _totalInvoiceAmount
                            _consolidatedRow("Total Invoice Data Record") = _consolidatedDataView.Count
                        Next

                        ' Only the first row of a group gets the joined reference values. The
                        ' later rows have positional columns six to twenty-three blanked, and
                        ' GenerateFile uses two positions in that range to tell those later rows
                        ' from the first row of a group.
                        If ctr = 0 Then
                            For index As Integer = 0 To _reference.GetUpperBound(0)
                                If _reference(index, 1).Trim().Length Then
                                    _consolidatedRow(_reference(index, 1)) = concatenatedValues(index).Substring(0, concatenatedValues(index).Length - 1)
                                End If
                            Next
                        Else
                            For i As Integer = 6 To 23
                                _consolidatedRow(i) = ""
                            Next
                        End If

                        _consolidatedData.Rows.Add(_consolidatedRow)
                    Next


                End If
            Next

            If _consolidatedData.Rows.Count > 0 Then
                ' The check count is the number of groups, not of rows. Example: five invoice rows
                ' in two groups stay five rows with a count of 2, which GenerateHeader keeps
                ' because IsConsolidated is set.
                _consolidatedRecordCount = _newConsolidateClause.Count
                _PreviewTable.Rows.Clear()

                _consolidatedData.Rows(0)("Total No. of Checks-H") = _consolidatedRecordCount
                _consolidatedData.Rows(0)("Total No. of Checks-T") = _consolidatedRecordCount
                ' A copy replaces the preview table, so later changes go to the merged data only.
                _PreviewTable = _consolidatedData.Copy()
            Else
                _consolidatedRecordCount = 0
            End If

            IsConsolidated = True
            ' Errors from the unmerged table are dropped before the chain below validates the
            ' merged rows again.
            ValidationErrors.Clear()

            ' The order matters: amounts are formatted before the header totals, and the trailer
            ' reads the totals that the header step writes to the first row.
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()

        Catch ex As Exception
            Throw New Exception("Error on Consolidating records: " + ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the table as text. When File Split Index holds a non-zero number and there are more
    ''' checks than that, several files are written, each with its own totals in the header and
    ''' trailer. Otherwise a single file is written with the header built earlier.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim _returnvalue As Boolean = False
        Dim _headerLine As String = String.Empty
        Dim _detailLine As String = String.Empty
        Dim columnCount As Integer = 0
        Dim rowCount As Integer = 0
        Dim detailCount As Integer = 0
        Dim totalRowCount As Integer = _PreviewTable.Rows.Count - 1
        Dim checkNo As String = String.Empty
        Dim iRowcount As Integer = 0
        '--start setting file split
        Dim TotalFlag As Boolean = False
        Dim iFileNo As Integer, iChkperFile As Integer, iEndFileNo As Integer, iCntRowSkip As Integer
        Dim iFileStartRow As Integer = 0

        iFileNo = 1
        ' Val turns a blank or non-numeric sample value into 0, which turns splitting off.
        iChkperFile = IIf(Val(TblBankFields("File Split Index").BankSampleValue) = 0, 0, Val(TblBankFields("File Split Index").BankSampleValue))
        ' The check count is read before any file is written, because the split loop below
        ' overwrites this column with each file's own count.
        iRowcount = _PreviewTable.Rows(0)("Total No. of Checks-H")
        If iChkperFile <> 0 Then
            If iRowcount > iChkperFile Then
                TotalFlag = True
                ' Files needed is the check count divided by checks per file, rounded up. Example:
                ' 20 checks at 10 per file gives exactly 2 files.
                If (iRowcount Mod iChkperFile) <> 0 Then
                    iFileNo = Math.Floor(iRowcount / iChkperFile) + 1
                Else
                    iFileNo = iRowcount / iChkperFile
                End If
            End If
        End If
        ' The total number of files is kept so the output names can be numbered from 1 while
        ' iFileNo counts down.
        iEndFileNo = iFileNo
        '--end setting file split
        Try
            Dim objMaster As MasterTemplateNonFixed
            ' The template must be exactly MasterTemplateNonFixed, so a derived type is rejected
            ' too.
            If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
                objMaster = CType(_objMaster, MasterTemplateNonFixed)
            Else
                Throw New Exception("Invalid master Template")
            End If

            While iFileNo > 0
                Dim _TotalCheckAmount As Decimal = 0
                Dim _TotalInvoiceAmount As Decimal = 0
                Dim _TotalTaxableAmount As Decimal = 0
                Dim _TotalTaxAmount As Decimal = 0

                ' For a split, the first row of the table is reused to hold this file's totals, so
                ' after the loop it holds the values of the last file written.
                If TotalFlag = True Then
                    _Header = String.Empty
                    _Trailer = String.Empty
                    _headerLine = String.Empty
                    ' Files are written with iFileNo counting down. The row offset is the
                    ' row where the previous file ended. Example: 25 checks at 10 per
                    ' file gives 3 files. The first two get 10 checks each, and the last
                    ' (iFileNo = 1) gets the remaining 25 Mod 10 = 5.
                    iCntRowSkip = iFileStartRow
                    detailCount = 0
                    ' A check is counted on its last row, where the next row starts a new payee
                    ' or the table ends, so a check's invoice rows all add to this file's totals.
                    While detailCount < (IIf(iFileNo > 1, iChkperFile, IIf(iRowcount Mod iChkperFile = 0, iChkperFile, iRowcount Mod iChkperFile)))
                        _TotalCheckAmount += (Convert.ToDecimal(_PreviewTable.Rows(iCntRowSkip)("Invoice Amount").ToString()) - Convert.ToDecimal(_PreviewTable.Rows(iCntRowSkip)("Tax Amount").ToString()))
                        _TotalInvoiceAmount += Convert.ToDecimal(_PreviewTable.Rows(iCntRowSkip)("Invoice Amount").ToString())
                        _TotalTaxableAmount += Convert.ToDecimal(_PreviewTable.Rows(iCntRowSkip)("Taxable Amount").ToString())
                        _TotalTaxAmount += Convert.ToDecimal(_PreviewTable.Rows(iCntRowSkip)("Tax Amount").ToString())
                        If iCntRowSkip = _PreviewTable.Rows.Count - 1 OrElse _PreviewTable.Rows(iCntRowSkip + 1)("Payee Name").ToString.Trim <> String.Empty Then
                            detailCount = detailCount + 1
                        End If
                        iCntRowSkip = iCntRowSkip + 1
                    End While

                    ' Example: 25 checks at 10 per file write 10, 10 and then 5 as the check count
                    ' of the three files.
                    _PreviewTable.Rows(0)("Total No. of Checks-H") = IIf(iFileNo > 1, iChkperFile, IIf(iRowcount Mod iChkperFile = 0, iChkperFile, iRowcount Mod iChkperFile))
                    _PreviewTable.Rows(0)("Total No. of Checks-T") = IIf(iFileNo > 1, iChkperFile, IIf(iRowcount Mod iChkperFile = 0, iChkperFile, iRowcount Mod iChkperFile))
                    _PreviewTable.Rows(0)("Total Check Amount-H") = _TotalCheckAmount.ToString("0#.00")
                    _PreviewTable.Rows(0)("Total Check Amount-T") = _TotalCheckAmount.ToString("0#.00")
                    _PreviewTable.Rows(0)("Total Invoice Amount-H") = _TotalInvoiceAmount.ToString("0#.00")
                    _PreviewTable.Rows(0)("Total Invoice Amount-T") = _TotalInvoiceAmount.ToString("0#.00")
                    _PreviewTable.Rows(0)("Total Taxable Amount-H") = _TotalTaxableAmount.ToString("0#.00")
                    _PreviewTable.Rows(0)("Total Taxable Amount-T") = _TotalTaxableAmount.ToString("0#.00")
                    RoundingHeaderAmount(_TotalTaxAmount)
                    ' The header and trailer strings are rebuilt here, in the same way as
                    ' GenerateHeader and GenerateTrailer, from this file's totals.
                    For Each bankfield As MapBankField In TblBankFields.Values
                        If bankfield.Header Then
                            If _Header <> "" Then
                                _Header += ";"
                            End If
                            _Header += _PreviewTable.Rows(0).Item(bankfield.BankField).ToString()
                        End If

                        If bankfield.Trailer Then
                            If _Trailer <> "" Then
                                _Trailer += ";"
                            End If
                            _Trailer += _PreviewTable.Rows(0).Item(bankfield.BankField).ToString()
                        End If
                    Next
                    _headerLine = _headerLine + Header.ToUpper + vbNewLine
                ElseIf Header <> String.Empty Then
                    _headerLine = _headerLine + Header.ToUpper + vbNewLine
                End If


                ' The detail loop walks the same rows as the totals loop above, starting where the
                ' previous file ended.
                iCntRowSkip = iFileStartRow
                detailCount = 0
                ' Without a split the limit is the full check count, so every row is written to
                ' one file.
                While detailCount < If(iChkperFile = 0, iRowcount, If(iFileNo > 1, iChkperFile, If(iRowcount Mod iChkperFile = 0, iChkperFile, iRowcount Mod iChkperFile)))
                    _detailLine = ""
                    columnCount = 0
                    For Each key As String In TblBankFields.Keys

                        ' On a consolidated table a row with both tested positions empty is a
                        ' follow-on row of a group, so the first twenty-four mapped fields are
                        ' skipped and only the fields after them are written.
                        If IsConsolidated And (_PreviewTable.Rows(iCntRowSkip)(7).ToString() = "" AndAlso _PreviewTable.Rows(iCntRowSkip)(8).ToString() = "") AndAlso columnCount <= 23 Then
                            columnCount = columnCount + 1
                        Else
                            ' Only fields whose Detail setting is "YES" or "INVOICE" go into the
                            ' detail line, and Consolidate Field never does.
                            If TblBankFields(key).Detail.ToUpper() = "YES" Or TblBankFields(key).Detail.ToUpper() = "INVOICE" Then
                                If key.Equals("Consolidate Field", StringComparison.CurrentCultureIgnoreCase) Then Continue For
                                If _detailLine = "" Then
                                    _detailLine += _PreviewTable.Rows(iCntRowSkip)(key).ToString()
                                Else
                                    ' Invoice No. starts a new line, so a check's payee fields and
                                    ' its invoice fields end up on separate lines; in a follow-on
                                    ' row where it is the first field written, it begins that
                                    ' row's own line.
                                    If key.ToUpper = "INVOICE NO." Then
                                        _detailLine = _detailLine + vbNewLine + _PreviewTable.Rows(iCntRowSkip)(key).ToString()

                                    Else
                                        _detailLine = _detailLine + ";" + _PreviewTable.Rows(iCntRowSkip)(key).ToString()

                                    End If
                                End If
                            End If

                            columnCount = columnCount + 1
                        End If

                    Next

                    ' A newline follows each detail line except on the last row of the table.
                    ' The last line of a split file gets one here, and the trailer adds none.
                    If rowCount <> (_PreviewTable.Rows.Count - 1) Then
                        _headerLine = _headerLine + _detailLine.ToUpper() + vbNewLine
                    Else
                        _headerLine += _detailLine
                    End If


                    ' rowCount is not reset between files, so it marks the last row of the whole
                    ' table rather than of the current file.
                    rowCount = rowCount + 1

                    If rowCount = _PreviewTable.Rows.Count Then
                        detailCount = detailCount + 1
                    Else
                        ' A non-empty Payee Name on the next row means the current check ends
                        ' here.
                        If _PreviewTable.Rows(iCntRowSkip + 1)("Payee Name").ToString.Trim <> String.Empty Then
                            detailCount = detailCount + 1
                        End If
                    End If
                    iCntRowSkip = iCntRowSkip + 1
                End While
                ' The next file starts right after the last row written to this one.
                iFileStartRow = iCntRowSkip

                ' The trailer always sits on its own line, whether or not the last detail line
                ' ended with a newline.
                _headerLine = IIf(_headerLine.EndsWith(vbNewLine), _headerLine, _headerLine + vbNewLine) & Trailer.ToUpper

                If TotalFlag = True Then
                    ' _outputFile carries the previous name from one pass to the next. The first
                    ' pass strips the extension and the later ones strip the previous "_n" suffix.
                    ' Example: "PAY.dat" becomes "PAY_1.txt", "PAY_2.txt" and "PAY_3.txt".
                    _outputFile = CStr(If(iFileNo = iEndFileNo, _outputFile.Substring(0, _outputFile.LastIndexOf(".")), _outputFile.Substring(0, (_outputFile.LastIndexOf("_"))))) + "_" + CStr(iEndFileNo - iFileNo + 1) + ".txt"
                End If
                ' The whole text is upper-cased once more before saving, covering the header and
                ' trailer values as well.
                SaveTextToFile(_headerLine.ToUpper(), _outputFile)

                iFileNo = iFileNo - 1
            End While
            _returnvalue = True
        Catch ex As Exception
            Throw New Exception("Error on file generation : " + ex.Message.ToString)
        End Try

        Return _returnvalue
    End Function

    ''' <summary>
    ''' Checks each row's Total Invoice Amount when it parses. On a consolidated table, a total of
    ''' zero or less becomes a listed error with its 1-based record number. Otherwise it only sets
    ''' _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim Total_Invoice_Amount As Decimal = 0
        Dim departmentCount As Integer = 0
        For Each Row As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(Row("Total Invoice Amount"), Total_Invoice_Amount) = True Then
                If IsConsolidated Then
                    If Total_Invoice_Amount <= 0 Then
                        Me.AddValidationError("Total Invoice Amount", _PreviewTable.Columns("Total Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", departmentCount + 1, "Total Invoice Amount"), departmentCount + 1, True)
                    End If
                Else
                    If Total_Invoice_Amount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Length is measured on the stored text, which after FormatOutput includes the two
                ' decimals. Example: 1234.5 is "1234.50", seven characters, compared with the
                ' mapped DataLength.
                If Row("Total Invoice Amount").ToString.Length > CInt(TblBankFields("Total Invoice Amount").DataLength) Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            departmentCount += 1
        Next
    End Sub


#End Region

End Class
