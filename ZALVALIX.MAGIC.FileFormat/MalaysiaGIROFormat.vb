' Turns a preview DataTable into the fixed-width Malaysia GIRO text file. Row 0 of the table also
' carries the header and trailer fields, and every row yields a detail line plus an optional
' addenda line. Amounts are converted to cents and totalled, fields are padded to their
' bank-template lengths, blank Recipient References are filled from SegmentCodeDescription.xml,
' and header, detail, addenda and value-date rules are checked. GenerateConsolidatedData runs
' FormatOutput, GenerateHeader, GenerateTrailer and the validators in that order, because
' FormatOutput sets the shared _compareDate and _compareAccNo and loads the segment list that
' Validate reads. GenerateFile writes the text upper-cased, starts a new file every 5000 rows, and
' can encrypt each file with an external program.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Xml
Imports System.Windows.Forms

Public Class MalaysiaGIROFormat
    Inherits BaseFileFormat
#Region "Private Variables"
    ''' <summary>
    ''' Paymode written by FormatOutput into any row whose Paymode is blank.
    ''' </summary>
    Private PAY_MODE As String = "CR"
    ''' <summary>
    ''' These record-type values are not fixed: Validate replaces each one with the first
    ''' comma-separated entry of the matching bank field's DefaultValue whenever that DefaultValue
    ''' is set, and FormatOutput writes whatever value the field holds when it runs.
    ''' </summary>
    Private Record_Type_H As String = "01"
    Private Record_Type_D As String = "02"
    Private Record_Type_A As String = "03"
    ''' <summary>
    ''' Written into row 0's Record Type (T) at the end of FormatOutput. Like the other record
    ''' types, Validate may replace it from the bank field's DefaultValue.
    ''' </summary>
    Private Record_Type_T As String = "9999999"

#End Region
#Region "Private Members"
    ''' <summary>
    ''' Shared, so a single value serves every instance of this class. FormatOutput sets both from
    ''' row 0, and Validate compares every row's Value Date and zero-padded AccNo against them.
    ''' Validate therefore sees whatever the most recent FormatOutput call stored.
    ''' </summary>
    Private Shared _compareDate As String = ""
    Private Shared _compareAccNo As String = ""

    ''' <summary>
    ''' Holds one segment code and its description as read by ReadPaymentDescription. The properties
    ''' are typed Object, but values are stored as String on set, so the getters always hand back
    ''' strings.
    ''' </summary>
    Public Class PaymentDesc
        Private _segCode As String
        Private _paymentDesc As String
        Public Sub New()
            _segCode = ""
            _paymentDesc = ""
        End Sub
        ''' <summary>
        ''' ReadPaymentDescription stores this upper-cased and trimmed, and FormatOutput matches
        ''' rows against it.
        ''' </summary>
        Public Property SegCode() As Object
            Get
                Return _segCode
            End Get
            Set(ByVal value As Object)
                _segCode = value
            End Set
        End Property
        Public Property Description() As Object
            Get
                Return _paymentDesc
            End Get
            Set(ByVal value As Object)
                _paymentDesc = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Wraps a list seeded with a single PaymentDesc. The constructor casts its argument, so
    ''' passing any other type throws an InvalidCastException.
    ''' </summary>
    Public Class PaymentDescList
        Private _paymentlist As New List(Of PaymentDesc)
        Public Sub New(ByVal pdesc As Object)
            _paymentlist.Add(CType(pdesc, PaymentDesc))
        End Sub
        ''' <summary>
        ''' Returns the wrapped list itself rather than a copy, so changes the caller makes show up
        ''' in this object.
        ''' </summary>
        Public Function GeneratePaymentList() As List(Of PaymentDesc)
            If _paymentlist Is Nothing Then
                Throw New Exception("Record not found!")
            End If
            Return _paymentlist
        End Function

    End Class



    ''' <summary>
    ''' Both fields are rebuilt from the XML file by ReadPaymentDescription. paydescList holds
    ''' upper-cased codes with their descriptions for the Recipient Reference lookup in
    ''' FormatOutput. _seglist holds the trimmed codes in their file casing, joined by commas, and
    ''' Validate checks Segment Code against it.
    ''' </summary>
    Private paydescList As List(Of PaymentDesc)
    Private _seglist As String

    ''' <summary>
    ''' Column name used for totals by GenerateConsolidatedData and checked by ConversionValidation.
    ''' Amounts in it are whole cents once GenerateOutputFormat has run with IsAmountInDollars set.
    ''' </summary>
    Private Shared _amountFieldName As String = "Payment Amount"
    ''' <summary>
    ''' Group-by may use "Consolidate Field", but the reference list below leaves it out, so values
    ''' of that field are never joined into a consolidated reference.
    ''' </summary>
    Private Shared _validgroupbyFields As String() = New String() {"Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Payment Amount", "Beneficiary ID", "Payment Description", "Recipient Reference", "Consolidate Field"}
    Private Shared _validreferenceFields As String() = New String() {"Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Payment Amount", "Beneficiary ID", "Payment Description", "Recipient Reference"}
    ''' <summary>
    ''' Exposed through the shared EditableFields property. The list includes the identity and batch
    ''' fields, which are not offered for grouping.
    ''' </summary>
    Private Shared _editableFields As String() = New String() {"Paymode", "Segment Code", "Beneficiary Bank", "Beneficiary Account Number", "Beneficiary Name", "Payment Amount", "Beneficiary ID", "Payment Description", "Recipient Reference", "New IC No", "Old IC No", "Batch Date", "EPF Member ID", "Business Number", "Police/Army ID/Passport"}

    '******* Auto Trimmable Fields for Malaysia GIRO  *******'
    Private Shared _autoTrimmableFields As String() = {"GrandNo", "GrandAmt", "Paymode", "Beneficiary ID", "Payment Description", "Recipient Reference", "Batch Date", "Four Spaces", "Beneficiary Name"}

#End Region
#Region "Constructor"

    Public Sub New()

    End Sub
#End Region

#Region "Protected Properties"
    '******* Override property AutoTrimmableFields to define autoTrimmable account for Malaysia GIRO  *******'
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            ' ValidateDataLength asks IsAutoTrimmable about each overlong field, and a true answer
            ' for a name here stops that error from setting _ErrorAtMandatoryField.
            Return _autoTrimmableFields
        End Get
    End Property
    '******* Override property AmountFieldName to define Amount Field Name for Malaysia GIRO  *******'
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property
    '******* Overrides property FileFormatName to return the Name of the File Format  *******'
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            ' Written without a space. OutputFormatString below returns "Malaysia GIRO" with a
            ' space, and GenerateFile compares Common.GIROMSTName against that spaced string.
            Return "MalaysiaGIRO"
        End Get
    End Property

#End Region

#Region "Public Shared Properties"
    ''' <summary>
    ''' Shared, so callers can read the editable columns without an instance.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property
#End Region

#Region "Protected Overridable Properties"

    ''' <summary>
    ''' GenerateConsolidatedData passes the caller's group-by and reference lists to
    ''' ValidateGroupByAndReferenceFields before grouping, and that check works against these two
    ''' properties.
    ''' </summary>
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


#Region "Public Shared Methods"

    ''' <summary>
    ''' GenerateFile compares Common.GIROMSTName with this string to decide whether plain text goes
    ''' to a temporary file before encryption and whether that file is deleted afterwards.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "Malaysia GIRO"
    End Function

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Compares each value's length with its bank-template DataLength and records overlong values
    ''' as FileFormatErrors. count is the zero-based row index. Errors for header and trailer fields
    ''' carry RecordNo 0, and detail errors carry count+1.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim count As Integer = 0
        Try
            count = 0 'Row Count i.e Record No
            ' All rows are scanned, but header and trailer values live only in row 0, which is why
            ' the condition below checks those fields on the first row only.
            For Each row As DataRow In Me._PreviewTable.Rows
                For Each FieldName As String In TblBankFields.Keys
                    ' On rows after the first, fields whose Detail flag is "No" are skipped, so
                    ' header and trailer fields are checked once.
                    If (count <= 0) OrElse (Not "No".Equals(TblBankFields(FieldName).Detail, StringComparison.InvariantCultureIgnoreCase)) Then
                        ' Only columns at ordinals 6 to 25 inclusive are length-checked. Fields
                        ' outside that band are never flagged here.
                        If _PreviewTable.Columns(FieldName).Ordinal >= 6 AndAlso _PreviewTable.Columns(FieldName).Ordinal <= 25 Then
                            If "Currency".Equals(TblBankFields(FieldName).DataType, StringComparison.InvariantCultureIgnoreCase) And "No".Equals(TblBankFields(FieldName).IncludeDecimal, StringComparison.InvariantCultureIgnoreCase) Then
                                ' A currency field stored without decimals may be longer than
                                ' DataLength by one separator character (unless the separator is
                                ' "No Separator") plus the currency's decimal digits. For example,
                                ' DataLength 13 with a "." separator and a currency for which
                                ' GetDecimalLengthForCurrency returns 2 allows 13+1+2 = 16
                                ' characters. This branch adds the error but never sets
                                ' _ErrorAtMandatoryField.
                                If row(FieldName).ToString.Length > TblBankFields(FieldName).DataLength + IIf(_DataModel.DecimalSeparator = "No Separator", 0, 1) + GetDecimalLengthForCurrency(row("Currency").ToString) Then
                                    Dim mapError As New FileFormatError
                                    If TblBankFields(FieldName).Header Then
                                        mapError.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", FieldName, TblBankFields(FieldName).DataLength)
                                        mapError.RecordNo = 0
                                    ElseIf TblBankFields(FieldName).Trailer Then
                                        mapError.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", FieldName, TblBankFields(FieldName).DataLength)
                                        mapError.RecordNo = 0
                                    Else
                                        mapError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", count + 1, FieldName, TblBankFields(FieldName).DataLength)
                                        mapError.RecordNo = count + 1
                                    End If
                                    mapError.ColumnName = FieldName
                                    ' The ordinal is stored one-based for display, matching every
                                    ' other error built in this class.
                                    mapError.ColumnOrdinalNo = _PreviewTable.Columns(FieldName).Ordinal + 1 ''''''''''''''''''DATA POSITION

                                    _ValidationErrors.Add(mapError)

                                End If
                            Else
                                If row(FieldName).ToString.Length > TblBankFields(FieldName).DataLength Then
                                    Dim mapError As New FileFormatError
                                    mapError.ColumnName = FieldName
                                    mapError.ColumnOrdinalNo = _PreviewTable.Columns(FieldName).Ordinal + 1

                                    If TblBankFields(FieldName).Header Then
                                        mapError.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", FieldName, (TblBankFields(FieldName).DataLength))
                                        mapError.RecordNo = 0
                                    ElseIf TblBankFields(FieldName).Trailer Then
                                        mapError.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", FieldName, (TblBankFields(FieldName).DataLength))
                                        mapError.RecordNo = 0
                                    Else
                                        mapError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", count + 1, FieldName, (TblBankFields(FieldName).DataLength))
                                        mapError.RecordNo = count + 1
                                    End If
                                    _ValidationErrors.Add(mapError)
                                    ' Only overlong fields that are not auto-trimmable block
                                    ' output. Trimmable ones are still reported.
                                    If IsAutoTrimmable(FieldName) = False Then
                                        _ErrorAtMandatoryField = True
                                    End If

                                End If
                            End If

                        End If
                    End If
                Next
                ' Advances once per row, after all of that row's fields, so error record numbers
                ' stay 1-based for detail rows.
                count += 1
            Next
        Catch ex As System.Exception
            ' Any failure, including a field name missing from the table's columns, is rethrown as
            ' a MagicException carrying the original message.
            Throw New Common.MagicException("Error on validating Data Length: " + (ex.Message.ToString))
        End Try

    End Sub
    ''' <summary>
    ''' Prepares each row for output. It adjusts Beneficiary Account Numbers for one specific bank
    ''' code, converts dollar amounts to whole cents when IsAmountInDollars is set, and stores the
    ''' sum of all parsable amounts in row 0's GrandAmt. i is the zero-based row index used in error
    ''' messages.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim grandAmt As Decimal = 0
        Dim i As Integer = 0
        Try
            i = 0
            For Each row As DataRow In Me._PreviewTable.Rows
                ' For the bank code compared here, an account number longer than 17 characters
                ' keeps only its last 17 and is then right-padded with spaces to DataLength. For
                ' example, "12345678901234567890" becomes "45678901234567890". A trimmed number of
                ' exactly 17 characters passes unchanged, and a shorter one stops generation with
                ' the exception below.
                If row("Beneficiary Bank").ToString.Trim = "10000259" And row("Beneficiary Account Number").ToString.Trim.Length > 17 Then
                    Dim tempStr As String = row("Beneficiary Account Number").ToString.Trim
                    row("Beneficiary Account Number") = tempStr.Substring(tempStr.Length - 17).PadRight(TblBankFields("Beneficiary Account Number").DataLength, " "c)

                ElseIf row("Beneficiary Bank").ToString.Trim = "10000259" And row("Beneficiary Account Number").ToString.Trim.Length < 17 Then
                    ' Thrown as a MagicException, so the catch below rebuilds it with the same
                    ' message instead of wrapping it as a generic error.
                    Throw New Common.MagicException(String.Format("Beneficiary Account number must be 17 characters [Record {0}]", i + 1))
                End If

                Dim tmp As Decimal = 0

                ' Rows whose amount does not parse as Decimal are left untouched and are not added
                ' to the total.
                If (row("Payment Amount") IsNot Nothing) And (Decimal.TryParse(row("Payment Amount").ToString, tmp)) Then
                    Dim withDecimalPlace As Boolean = False

                    ' When amounts are not in dollars, the value is summed as entered, already
                    ' taken to be cents.
                    If _DataModel.IsAmountInDollars = True Then
                        If row("Payment Amount") = 0 Then
                            row("Payment Amount") = 0
                        Else
                            ' Splitting on "." checks whether more than two decimal digits were
                            ' entered. "12.5" has one and "12.345" has three.
                            If InStr(row("Payment Amount"), ".") > 0 Then
                                Dim tmpArr As Array = row("Payment Amount").ToString.Split("."c)
                                If IsArray(tmpArr) Then
                                    If tmpArr(1).ToString.Length > 2 Then
                                        withDecimalPlace = True
                                    End If
                                End If
                            End If
                            ' Math.Round rounds a midpoint to the even digit, so 12.345 becomes
                            ' 12.34 and then 1234 cents, while 12.5 goes through the other branch
                            ' to 1250. The "##########" format prints only significant digits with
                            ' no separators or decimals.
                            If withDecimalPlace = True Then
                                'The value has decimal place that is more than 2 digit, need to round off
                                tmp = Math.Round(System.Convert.ToDecimal(row("Payment Amount")), 2) * 100
                                row("Payment Amount") = tmp.ToString("##########")
                            Else
                                'No decimal place is specified, convert to cents based on Dollar currency
                                tmp = System.Convert.ToDecimal(row("Payment Amount").ToString) * 100
                                row("Payment Amount") = tmp.ToString("##########")
                            End If
                        End If
                    End If
                    ' Converts the cents string just written. A zero amount is stored as 0 and
                    ' adds nothing.
                    grandAmt += System.Convert.ToDecimal(row("Payment Amount").ToString)
                End If
                i += 1
            Next
            ' "##########" prints nothing for zero, so an all-zero total leaves GrandAmt as an
            ' empty string.
            Me._PreviewTable.Rows(0)("GrandAmt") = grandAmt.ToString("##########")
        Catch aEx As ArithmeticException
            ' Overflow and other arithmetic failures map to message E09030180, and FormatException
            ' maps to E09030190. Both report the 1-based record number of the row that failed.
            Throw New Common.MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", i + 1, "Amount"))
        Catch fEx As FormatException
            Throw New Common.MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", i + 1, "Amount"))
        Catch mEx As Common.MagicException
            'Repackage the error message
            Throw New Common.MagicException((mEx.Message.ToString))
        Catch ex As System.Exception
            Throw New Exception("Error on generating records : " + (ex.Message.ToString))
        End Try
    End Sub
    ''' <summary>
    ''' Alternative amount pass. Only amounts that parse and contain no "." are touched, and when
    ''' IsAmountInDollars is set each non-zero one is reformatted without multiplying by 100.
    ''' Amounts containing a "." are skipped entirely and left out of GrandAmt.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim grandAmt As Decimal = 0
        Dim i As Integer = 0
        Try
            i = 0
            For Each row As DataRow In Me._PreviewTable.Rows
                Dim tmp As Decimal = 0
                ' InStr returns 0 when there is no "." in the value, so only whole-number strings
                ' pass this test.
                If (row("Payment Amount") IsNot Nothing) And (Decimal.TryParse(row("Payment Amount").ToString, tmp)) And (InStr(row("Payment Amount"), ".") <= 0) Then
                    If _DataModel.IsAmountInDollars = True Then
                        If row("Payment Amount") = 0 Then
                            row("Payment Amount") = 0
                        Else
                            ' Reformatting only removes leading zeros and any sign padding. For
                            ' example, "001500" becomes "1500" and still stands for the same
                            ' number of cents.
                            tmp = System.Convert.ToDecimal(row("Payment Amount").ToString)
                            row("Payment Amount") = tmp.ToString("##########")
                        End If
                    End If
                    grandAmt += System.Convert.ToDecimal(row("Payment Amount").ToString)
                End If
                i += 1
            Next
            ' A zero total again prints as an empty string because of the "#" format.
            Me._PreviewTable.Rows(0)("GrandAmt") = grandAmt.ToString("##########")
        Catch aEx As ArithmeticException
            Throw New Common.MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", i + 1, "Amount"))
        Catch fEx As FormatException
            Throw New Common.MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", i + 1, "Amount"))
        Catch mEx As Common.MagicException
            'Repackage the error message
            Throw New Common.MagicException((mEx.Message.ToString))
        Catch ex As System.Exception
            Throw New Exception("Error on generating records : " + (ex.Message.ToString))
        End Try
    End Sub

    ''' <summary>
    ''' Pads every output field to its bank-template length and fills in defaults. It sets row 0's
    ''' header and trailer values, stores the shared compare values that Validate uses, and looks up
    ''' a Recipient Reference for rows that have none. It must run before Validate, which relies on
    ''' _compareDate, _compareAccNo and _seglist set here.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim regex As New Regex("[^0-9]", RegexOptions.Compiled)
        ' A blank header record type takes the default "01", or whatever Validate last read from
        ' the bank field's DefaultValue.
        If Common.IsNothingOrEmptyString(Me._PreviewTable.Rows(0)("Record Type (H)").ToString()) Then
            Me._PreviewTable.Rows(0)("Record Type (H)") = Me.Record_Type_H
        End If

        ' This sum replaces the GrandAmt that GenerateOutputFormat wrote. It adds the amounts as
        ' they stand now, typically already in cents, and skips values that are empty or do not
        ' parse.
        Dim grandAmount As Decimal = 0

        For Each dataRow As DataRow In Me._PreviewTable.Rows
            If dataRow("Payment Amount") <> "" Then
                Dim tmp As Decimal = 0
                Dim tmpAmount As String = dataRow("Payment Amount").ToString
                If Decimal.TryParse(tmpAmount, tmp) Then
                    ' The amount string is converted to Decimal implicitly for the addition.
                    grandAmount = grandAmount + dataRow("Payment Amount").ToString
                End If
            End If
        Next
        ' Numeric header fields are zero-padded on the left, and the Name is space-padded on the
        ' right. For example, "1" with a length of 2 becomes "01".
        Me._PreviewTable.Rows(0)("Record Type (H)") = Me._PreviewTable.Rows(0)("Record Type (H)").ToString().Trim().PadLeft(TblBankFields("Record Type (H)").DataLength, "0"c)
        Me._PreviewTable.Rows(0)("AccNo") = Me._PreviewTable.Rows(0)("AccNo").ToString().Trim().PadLeft(TblBankFields("AccNo").DataLength, "0"c)
        Me._PreviewTable.Rows(0)("Name") = Me._PreviewTable.Rows(0)("Name").ToString().PadRight(TblBankFields("Name").DataLength, " "c)
        ' GrandNo is the count of all preview rows, not only those with a valid amount. With 3
        ' rows and a DataLength of 6, it becomes "000003".
        Me._PreviewTable.Rows(0)("GrandNo") = Me._PreviewTable.Rows.Count().ToString.Trim().PadLeft(TblBankFields("GrandNo").DataLength, "0"c)
        ' Decimal.ToString keeps any fractional digits. For example, amounts 1250 and 300 give
        ' "1550", which with a length of 13 becomes "0000000001550".
        Me._PreviewTable.Rows(0)("GrandAmt") = grandAmount.ToString().Trim().PadLeft(TblBankFields("GrandAmt").DataLength, "0"c)
        ' Value Date is padded with spaces on the left and AccNo with zeros. Validate compares
        ' other rows against exactly these padded forms.
        _compareDate = Me._PreviewTable.Rows(0)("Value Date").ToString.Trim.PadLeft(TblBankFields("Value Date").DataLength, " "c)
        _compareAccNo = Me._PreviewTable.Rows(0)("AccNo").ToString.PadLeft(TblBankFields("AccNo").DataLength, "0"c)

        ' Per-row formatting. Detail and addenda fields are trimmed and padded to DataLength, so
        ' GenerateFile can concatenate them by position.
        For Each row As DataRow In Me._PreviewTable.Rows

            row("Record Type (D)") = Me.Record_Type_D.ToString().Trim().PadRight(TblBankFields("Record Type (D)").DataLength, " "c)
            ' A blank Paymode takes PAY_MODE ("CR") before padding.
            If row("Paymode").ToString.Trim = String.Empty Then
                row("Paymode") = Me.PAY_MODE
            End If
            row("Paymode") = row("Paymode").ToString().Trim().PadRight(TblBankFields("Paymode").DataLength, " "c)
            ' Blank account numbers and names are left unpadded so that mandatory-field checks
            ' still see them as empty.
            If row("Beneficiary Account Number").ToString.Trim.Length > 0 Then
                row("Beneficiary Account Number") = row("Beneficiary Account Number").ToString().Trim().PadRight(TblBankFields("Beneficiary Account Number").DataLength, " "c)
            End If
            If row("Beneficiary Name").ToString.Trim.Length > 0 Then
                row("Beneficiary Name") = row("Beneficiary Name").ToString().Trim().PadRight(TblBankFields("Beneficiary Name").DataLength, " "c)
            End If

            row("Beneficiary ID") = row("Beneficiary ID").ToString().Trim().PadRight(TblBankFields("Beneficiary ID").DataLength, " "c)
            row("Payment Description") = row("Payment Description").ToString().Trim().PadRight(TblBankFields("Payment Description").DataLength, " "c)
            row("Recipient Reference") = row("Recipient Reference").ToString().Trim().PadRight(TblBankFields("Recipient Reference").DataLength, " "c)
            row("Consolidate Field") = row("Consolidate Field").ToString().Trim().PadRight(TblBankFields("Consolidate Field").DataLength, " "c)
            row("Record Type (A)") = Me.Record_Type_A.ToString().Trim().PadRight(TblBankFields("Record Type (A)").DataLength, " "c)
            row("Batch Date") = row("Batch Date").ToString().Trim().PadRight(TblBankFields("Batch Date").DataLength, " "c)
            row("Old IC No") = row("Old IC No").ToString().Trim().PadRight(TblBankFields("Old IC No").DataLength, " "c)
            row("EPF Member ID") = row("EPF Member ID").ToString().Trim().PadRight(TblBankFields("EPF Member ID").DataLength, " "c)
            row("Business Number") = row("Business Number").ToString().Trim().PadRight(TblBankFields("Business Number").DataLength, " "c)
            row("Police/Army ID/Passport") = row("Police/Army ID/Passport").ToString().Trim().PadRight(TblBankFields("Police/Army ID/Passport").DataLength, " "c)
            ' Always rebuilt as DataLength spaces, whatever the source held. It may be cleared
            ' again below.
            row("Four Spaces") = "".PadRight(TblBankFields("Four Spaces").DataLength, " "c)

            ' Zero-padding applies only to all-digit amounts greater than 0. For example, 1550
            ' with a length of 10 becomes "0000001550". Zero, negative or decimal amounts keep
            ' their current text.
            If IsNumeric(row("Payment Amount").ToString) And (Not regex.IsMatch(row("Payment Amount").ToString.Trim)) Then
                If Val(row("Payment Amount").ToString) > 0 Then
                    row("Payment Amount") = row("Payment Amount").ToString().Trim().PadLeft(TblBankFields("Payment Amount").DataLength, "0"c)
                End If
            End If
            ' Rereads SegmentCodeDescription.xml for every row, rebuilding paydescList and
            ' _seglist each time. If the file cannot be read, FormatOutput stops with that
            ' exception.
            ReadPaymentDescription()
            If row("Recipient Reference").ToString.Trim = String.Empty Then
                For Each p As PaymentDesc In paydescList
                    ' SegCode is stored upper-cased and trimmed. The row value is compared
                    ' untrimmed but without regard to case, as Validate does.
                    If p.SegCode.ToString.Trim.Equals(row("Segment Code").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        row("Recipient Reference") = p.Description.ToString.Trim
                        Exit For
                    End If
                Next
            End If
            ' A description taken from the XML is trimmed, so it is padded here just like a typed
            ' reference.
            row("Recipient Reference") = row("Recipient Reference").ToString().Trim().PadRight(TblBankFields("Recipient Reference").DataLength, " "c)

            ' Segment code "N" (any case, untrimmed) keeps its identity and EPF fields but drops
            ' Business Number. Otherwise, a row without any identity number (New IC blank or "0",
            ' and the rest blank) has every addenda field cleared. All other rows lose only EPF
            ' Member ID, Batch Date and Four Spaces.
            If (row("Segment Code").ToString.ToUpper.Equals("N")) Then
                row("Business Number") = ""
            ElseIf ((row("New IC No").ToString.Trim = String.Empty Or row("New IC No").ToString.Trim = "0") And row("Old IC No").ToString.Trim = String.Empty And row("Business Number").ToString.Trim = String.Empty And row("Police/Army ID/Passport").ToString.Trim = String.Empty) Then
                row("New IC No") = ""
                row("Old IC No") = ""
                row("Business Number") = ""
                row("Police/Army ID/Passport") = ""
                row("EPF Member ID") = ""
                row("Batch Date") = ""
                row("Four Spaces") = ""
            Else
                ' Emptied fields are padded back to spaces by GenerateFile. When the addenda part
                ' then trims to two characters or fewer, for example only its record type,
                ' GenerateFile omits the addenda line.
                row("EPF Member ID") = ""
                row("Batch Date") = ""
                row("Four Spaces") = ""
            End If

        Next

        ' The trailer record type exists only in row 0, so it is set once after the row loop.
        Me._PreviewTable.Rows(0)("Record Type (T)") = Me.Record_Type_T.ToString().Trim().PadRight(TblBankFields("Record Type (T)").DataLength, " "c)

    End Sub
    ''' <summary>
    ''' Writes the same ValueDate into every row, using the bank field's DateFormat with "D" and "Y"
    ''' lowered to .NET's "d" and "y". For example, "DDMMYYYY" becomes "ddMMyyyy", while "MM" stays
    ''' as month. The en-US culture keeps month names and digits culture-independent.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each row As DataRow In Me._PreviewTable.Rows
                row("Value Date") = Me.ValueDate.ToString(Me.TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), Common.enUSCulture)
            Next
        Catch ex As Exception
            Throw New Common.MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Builds the header line by concatenating row 0's value of every field flagged Header, in the
    ''' order TblBankFields.Values returns them. An overlong value is reported with RecordNo 0 and
    ''' marks a mandatory error, but it is still appended in full, so the header grows longer than
    ''' the template.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Dim vError As FileFormatError

        Try
            Me._Header = String.Empty
            For Each bankField As MapBankField In TblBankFields.Values
                If bankField.Header Then
                    ' Only length is checked here. Padding to the exact length was done earlier by
                    ' FormatOutput.
                    If Me._PreviewTable.Rows(0)(bankField.BankField).ToString.Length > TblBankFields(bankField.BankField).DataLength Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = bankField.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(bankField.BankField).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", bankField.BankField, TblBankFields(bankField.BankField).DataLength)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True

                    End If
                    ' GenerateFile later replaces the last 19 characters of this string by
                    ' position, so it expects the header to end with a 6-character count and a
                    ' 13-character amount.
                    Me._Header += Me._PreviewTable.Rows(0)(bankField.BankField).ToString
                End If
            Next
        Catch ex As System.Exception
            Throw New System.Exception("Error on generating Header record : " + (ex.Message.ToString))
        End Try
    End Sub
    ''' <summary>
    ''' Builds the trailer the same way from row 0's Trailer-flagged fields. GenerateFile appends
    ''' this same text to every split file.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()
        Dim vError As FileFormatError

        Try
            Me._Trailer = String.Empty
            For Each bankField As MapBankField In TblBankFields.Values
                If bankField.Trailer Then
                    If Me._PreviewTable.Rows(0)(bankField.BankField).ToString.Length > TblBankFields(bankField.BankField).DataLength Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = bankField.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(bankField.BankField).Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", bankField.BankField, TblBankFields(bankField.BankField).DataLength)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True

                    End If
                    ' The trailer is built once from row 0, so its content does not change per
                    ' split file.
                    Me._Trailer += Me._PreviewTable.Rows(0)(bankField.BankField).ToString
                End If
            Next
        Catch ex As System.Exception
            Throw New System.Exception("Error on generating Trailer record : " + (ex.Message.ToString))
        End Try
    End Sub
    ''' <summary>
    ''' Checks content rules row by row and adds FileFormatErrors. Header rules (record types,
    ''' AccNo, Value Date) run only for row 0, and detail and addenda rules run for every row. Most
    ''' failures also set _ErrorAtMandatoryField, but the Payment Amount checks and three of the
    ''' identity errors only add messages. It relies on _seglist, _compareDate and _compareAccNo,
    ''' which FormatOutput sets.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim rcdCount As Integer = 0
        Dim vError As FileFormatError
        ' regex matches any non-digit, and regexAN any character that is not a letter or digit,
        ' spaces included.
        Dim regex As New Regex("[^0-9]", RegexOptions.Compiled)
        Dim boolErrorValueDate As Boolean = False
        Dim boolErrorAccNo As Boolean = False
        Dim boolNewIC As Boolean = False
        ' Character class of everything that is not a digit, letter, whitespace or one of the
        ' listed punctuation marks. regByPass therefore matches the first disallowed character.
        ' The digit checks below run only when regByPass finds nothing, so a value with a
        ' disallowed character gets only the invalid-character error from the final loop.
        Dim strPatternAlphaNumeric As String = "[^0-9A-Za-z\s" & Regex.Escape("@#%&*()_+;:<>,.?/~`!$^[{}|\") & "\-\=\]]"
        Dim regByPass As New Regex(strPatternAlphaNumeric, RegexOptions.Compiled)

        ' Used for Old IC No, Business Number and Police/Army ID/Passport, which must be letters
        ' and digits only.
        Dim regexAN As New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)
        Dim valuedateCalculated As DateTime

        Try
            rcdCount = 0
            For Each row As DataRow In Me._PreviewTable.Rows
                boolNewIC = False
                ' Header and trailer fields live only in row 0, so they are validated once.
                If rcdCount = 0 Then
                    If row("Record Type (H)").ToString <> String.Empty AndAlso Not Common.IsNothingOrEmptyString(TblBankFields("Record Type (H)").DefaultValue) Then
                        ' Only the first comma-separated DefaultValue entry is accepted, and it is
                        ' also stored in Record_Type_H. For example, a DefaultValue of "01,1"
                        ' accepts only "01", ignoring case.
                        Dim shdbeWith() As String = TblBankFields("Record Type (H)").DefaultValue.Split(","c)
                        Record_Type_H = shdbeWith(0)
                        If (Not row("Record Type (H)").ToString.Equals(Record_Type_H, StringComparison.InvariantCultureIgnoreCase)) Then
                            vError = New FileFormatError
                            With vError

                                .ColumnName = "Record Type (H)"
                                .ColumnOrdinalNo = Me._PreviewTable.Columns("Record Type (H)").Ordinal + 1

                                .Description = String.Format(MsgReader.GetString("E09030140"), "Header", "", "Record Type (H)", Record_Type_H)
                                .RecordNo = rcdCount
                            End With
                            Me._ValidationErrors.Add(vError)
                            Me._ErrorAtMandatoryField = True

                        End If
                    End If
                    ' Same rule for the trailer record type, which replaces Record_Type_T used by
                    ' later FormatOutput calls.
                    If row("Record Type (T)").ToString <> String.Empty AndAlso Not Common.IsNothingOrEmptyString(TblBankFields("Record Type (T)").DefaultValue) Then
                        Dim shdbeWith() As String = TblBankFields("Record Type (T)").DefaultValue.Split(","c)
                        Record_Type_T = shdbeWith(0)
                        If (Not row("Record Type (T)").ToString.Equals(Record_Type_T, StringComparison.InvariantCultureIgnoreCase)) Then
                            vError = New FileFormatError
                            With vError

                                .ColumnName = "Record Type (T)"
                                .ColumnOrdinalNo = Me._PreviewTable.Columns("Record Type (T)").Ordinal + 1

                                .Description = String.Format(MsgReader.GetString("E09030140"), "Trailer", "", "Record Type (T)", Record_Type_T)
                                .RecordNo = rcdCount
                            End With
                            Me._ValidationErrors.Add(vError)
                            Me._ErrorAtMandatoryField = True

                        End If
                    End If
                    ' With more than one row, all rows are scanned for an AccNo or Value Date that
                    ' differs from row 0's stored form. Each difference is reported once against
                    ' the header (RecordNo 0), and the scan stops at the first Value Date
                    ' difference.
                    If Me._PreviewTable.Rows.Count > 1 Then
                        For Each row1 As DataRow In Me._PreviewTable.Rows
                            If boolErrorAccNo = False Then
                                ' Each AccNo is zero-padded the same way as _compareAccNo, so
                                ' "123" and "000123" count as equal.
                                If Not row1("AccNo").ToString.PadLeft(TblBankFields("AccNo").DataLength, "0"c).Equals(_compareAccNo) Then
                                    AddValidationError("AccNo", Me._PreviewTable.Columns("AccNo").Ordinal + 1, String.Format("Header: Different 'AccNo' has been found in the source file. 'AccNo' should be same for the whole file."), 0, True)
                                    boolErrorAccNo = True
                                End If
                            End If
                            If boolErrorValueDate = False Then
                                ' Compared as raw text against the space-padded _compareDate, with
                                ' no trimming.
                                If Not row1("Value Date").ToString.Equals(_compareDate) Then
                                    AddValidationError("Value Date", Me._PreviewTable.Columns("Value Date").Ordinal + 1, String.Format("Header: Different 'Value Date' has been found in the source file. 'Value Date' should be same for the whole file."), 0, True)
                                    boolErrorValueDate = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' The digit checks run only when AccNo has no disallowed characters. Those
                    ' characters are reported by the final loop instead.
                    If row("AccNo").ToString.Trim <> String.Empty Then
                        If Not regByPass.IsMatch(row("AccNo").ToString.Trim()) Then
                            ' Letters or punctuation in AccNo give E09020100. A value such as
                            ' "12A4" fails here.
                            If regex.IsMatch(row("AccNo").ToString.Trim) Then
                                vError = New FileFormatError
                                vError.ColumnName = "AccNo"
                                vError.ColumnOrdinalNo = Me._PreviewTable.Columns("AccNo").Ordinal + 1

                                vError.Description = String.Format(MsgReader.GetString("E09020100"), "Header", "", "AccNo")
                                vError.RecordNo = rcdCount
                                Me._ValidationErrors.Add(vError)
                                Me._ErrorAtMandatoryField = True
                            End If


                            ' Val reads leading digits and stops at the first non-digit, so "000"
                            ' and "ABC" both give 0 and are rejected as zero.
                            If Val(row("AccNo").ToString()) = 0 Then
                                vError = New FileFormatError
                                vError.ColumnName = "AccNo"
                                vError.ColumnOrdinalNo = Me._PreviewTable.Columns("AccNo").Ordinal + 1

                                vError.Description = String.Format(MsgReader.GetString("E09030160"), "Header", "", "AccNo")
                                vError.RecordNo = rcdCount
                                Me._ValidationErrors.Add(vError)
                                Me._ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                    ' Val drops leading zeros before the length is counted. "0001234567" becomes
                    ' 1234567, which has 7 digits and is rejected. Values of 6 or fewer
                    ' significant digits, or of 11 or more, pass this check.
                    If row("AccNo").ToString.Trim <> String.Empty And (Val(row("AccNo")).ToString.Length > 6 And Val(row("AccNo")).ToString.Length < 11) Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "AccNo"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("AccNo").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E10000078"), "Header", "", "AccNo", "6")
                            .RecordNo = rcdCount
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If

                    ''''''Check Value Date
                    If Not Common.IsDateDataType(row("Value Date").ToString, Me.TblBankFields("Value Date").DateFormat, False) Then
                        ' An unparseable Value Date is reported with the expected format, and the
                        ' range and weekday checks are then skipped.
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Value Date"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Value Date").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030060"), "Header", "", "Value Date", Me.TblBankFields("Value Date").DateFormat)
                            .RecordNo = rcdCount
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True
                    Else
                        ' The parsed date must fall between today and today plus 14 days, both
                        ' inclusive. A date 14 days ahead passes, and one 15 days ahead or
                        ' yesterday fails.
                        If Common.IsDateDataType(row("Value Date").ToString, "", Me.TblBankFields("Value Date").DateFormat, valuedateCalculated, True) Then
                            ' Both bounds use DateTime.Today, so any time-of-day part of the
                            ' parsed value affects only the upper bound.
                            If (valuedateCalculated < DateTime.Today Or valuedateCalculated > DateTime.Today.AddDays(14)) Then
                                vError = New FileFormatError
                                With vError
                                    .ColumnName = "Value Date"
                                    .ColumnOrdinalNo = Me._PreviewTable.Columns("Value Date").Ordinal + 1
                                    .Description = String.Format(MsgReader.GetString("E09030071"), "Header", "", "Value Date")
                                    .RecordNo = rcdCount
                                End With
                                Me._ValidationErrors.Add(vError)
                                Me._ErrorAtMandatoryField = True
                            End If
                            ' With Sunday as the first day, Weekday returns 1 for Sunday and 7 for
                            ' Saturday. These match the FirstDayOfWeek.Sunday and
                            ' FirstDayOfWeek.Saturday values, so weekend value dates are rejected.
                            If (Weekday(valuedateCalculated, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday) Or (Weekday(valuedateCalculated, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Saturday) Then
                                vError = New FileFormatError
                                With vError
                                    .ColumnName = "Value Date"
                                    .ColumnOrdinalNo = Me._PreviewTable.Columns("Value Date").Ordinal + 1
                                    .Description = String.Format(MsgReader.GetString("E09020030"), "Header", "", "Value Date")
                                    .RecordNo = rcdCount
                                End With
                                Me._ValidationErrors.Add(vError)
                                Me._ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If

                ' Checked on every row. The record type must equal the first DefaultValue entry,
                ' which also replaces Record_Type_D.
                If (row("Record Type (D)").ToString <> String.Empty) AndAlso (Common.IsNothingOrEmptyString(TblBankFields("Record Type (D)").DefaultValue) = False) Then
                    Dim shdbeWith() As String = TblBankFields("Record Type (D)").DefaultValue.Split(","c)
                    Record_Type_D = shdbeWith(0)
                    If (Not row("Record Type (D)").ToString.Equals(Record_Type_D, StringComparison.InvariantCultureIgnoreCase)) Then
                        vError = New FileFormatError
                        With vError

                            .ColumnName = "Record Type (D)"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Record Type (D)").Ordinal + 1

                            ' An empty string is passed in place of the record number, while
                            ' RecordNo still carries the 1-based row.
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", "", "Record Type (D)", Record_Type_D)
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If
                End If

                '''
                ''' Check whether PayMode Field is having its Default Value
                '''
                If (row("Paymode").ToString <> String.Empty) AndAlso (TblBankFields("Paymode").DefaultValue.Length > 0) Then
                    ' The Paymode must equal one of the comma-separated DefaultValue entries,
                    ' ignoring case. For example, "CR,DR" accepts "cr" but not "C". A blank
                    ' Paymode or an empty DefaultValue skips the check.
                    Dim boolFoundPayMode As Boolean = False
                    Dim shdbeWith() As String = TblBankFields("Paymode").DefaultValue.Split(","c)
                    For Each paymodeItem As String In shdbeWith
                        If row("Paymode").ToString.Equals(paymodeItem, StringComparison.InvariantCultureIgnoreCase) Then
                            boolFoundPayMode = True
                            Exit For
                        End If
                    Next
                    If boolFoundPayMode = False Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Paymode"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Paymode").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030100"), "Record", rcdCount + 1, "Paymode")
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If
                End If
                ''''''''''''''''
                'Check the value for the Field 'Segment Code'
                If (row("Segment Code").ToString <> String.Empty) Then
                    ' The code is compared untrimmed and case-insensitively with the codes in
                    ' _seglist. If _seglist is empty, every non-blank segment code is rejected.
                    Dim segfound As Boolean = False

                    If _seglist.Trim.Length > 0 And segfound = False Then
                        Dim shdbeWith() As String = _seglist.Split(","c)
                        For Each paymodeItem As String In shdbeWith
                            If row("Segment Code").ToString.Equals(paymodeItem, StringComparison.InvariantCultureIgnoreCase) Then
                                segfound = True '=false ==> error
                                Exit For
                            End If
                        Next
                    End If

                    ' E09030100 is raised when the code was not found, and it also sets the
                    ' mandatory-error flag.
                    If segfound = False Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Segment Code"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Segment Code").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030100"), "Record", rcdCount + 1, "Segment Code")
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If

                End If

                ' Beneficiary Bank must be digits only, and the disallowed-character case is again
                ' left to the final loop.
                If row("Beneficiary Bank").ToString.Trim <> String.Empty AndAlso Not regByPass.IsMatch(row("Beneficiary Bank").ToString.Trim) Then
                    If regex.IsMatch(row("Beneficiary Bank").ToString.Trim) Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Beneficiary Bank"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Beneficiary Bank").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020100"), "Record", rcdCount + 1, "Beneficiary Bank")
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True
                    End If
                End If

                '''
                ''' Check whether the input In Beneficiary Bank having at least 8 digits
                ''' 
                If (row("Beneficiary Bank").ToString().Trim() <> String.Empty) And (Val(row("Beneficiary Bank")).ToString.Length < 8) Then
                    ' Val drops leading zeros, so the bank code needs at least 8 significant
                    ' digits. "00123456" gives 123456, which has 6 digits and is rejected, while
                    ' "12345678" passes.
                    vError = New FileFormatError
                    With vError
                        .ColumnName = "Beneficiary Bank"
                        .Description = String.Format(MsgReader.GetString("E10000080"), "Record", rcdCount + 1, "Beneficiary Bank", "8")
                        .ColumnOrdinalNo = Me._PreviewTable.Columns("Beneficiary Bank").Ordinal + 1
                        .RecordNo = rcdCount + 1
                    End With

                    Me._ValidationErrors.Add(vError)
                    Me._ErrorAtMandatoryField = True
                End If

                ' Account numbers that use only allowed characters must still be all digits.
                ' Dashes and spaces are rejected here.
                If row("Beneficiary Account Number").ToString.Trim <> String.Empty AndAlso Not regByPass.IsMatch(row("Beneficiary Account Number").ToString.Trim) AndAlso regex.IsMatch(row("Beneficiary Account Number").ToString.Trim) Then
                    vError = New FileFormatError

                    vError.ColumnName = "Beneficiary Account Number"
                    vError.ColumnOrdinalNo = Me._PreviewTable.Columns("Beneficiary Account Number").Ordinal + 1
                    vError.Description = String.Format(MsgReader.GetString("E09020100"), "Record", rcdCount + 1, "Beneficiary Account Number")
                    vError.RecordNo = rcdCount + 1

                    Me._ValidationErrors.Add(vError)
                    Me._ErrorAtMandatoryField = True
                End If

                ' Amounts with disallowed characters skip both checks and are reported by the
                ' final loop.
                If (row("Payment Amount").ToString.Trim <> String.Empty AndAlso Not regByPass.IsMatch(row("Payment Amount").ToString.Trim)) Then
                    ' Zero or negative amounts are reported only for unconsolidated data and do
                    ' not set the mandatory flag. ConversionValidation handles the consolidated
                    ' case.
                    If Me.IsConsolidated = False And Val(row("Payment Amount").ToString.Trim) <= 0 Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Payment Amount"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Payment Amount").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030110"), "Record", rcdCount + 1, "Payment Amount", "0")
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                    End If

                    ' The limit is the bank field's BankSampleValue in cents, and the message
                    ' divides it by 100 to show MYR. For example, a BankSampleValue of 100000000
                    ' is reported as 1000000 MYR.
                    If Val(row("Payment Amount").ToString.Trim) > Val(Me.TblBankFields("Payment Amount").BankSampleValue) Then
                        vError = New FileFormatError
                        vError.ColumnName = "Payment Amount"
                        vError.ColumnOrdinalNo = Me._PreviewTable.Columns("Payment Amount").Ordinal + 1
                        vError.Description = String.Format("{0}: {1} Field: '{2}' should not be greater than " & CStr(Val(Me.TblBankFields("Payment Amount").BankSampleValue) / 100) & " MYR.", "Record", rcdCount + 1, "Payment Amount")
                        vError.RecordNo = rcdCount + 1
                        Me._ValidationErrors.Add(vError)
                    End If
                End If

                ''''''''''Add code to check whether Value of Record Type (A) is 03 or not. setdue to newchanges as per 17Apr2011 emails.
                If ((row("Record Type (A)").ToString <> String.Empty) AndAlso (Common.IsNothingOrEmptyString(TblBankFields("Record Type (A)").DefaultValue) = False)) Then
                    ' The addenda record type must equal the first DefaultValue entry, which also
                    ' replaces Record_Type_A.
                    Dim shdbeWith() As String = TblBankFields("Record Type (A)").DefaultValue.Split(","c)
                    Record_Type_A = shdbeWith(0)
                    If (Not row("Record Type (A)").ToString.Equals(Record_Type_A, StringComparison.InvariantCultureIgnoreCase)) Then
                        vError = New FileFormatError
                        With vError

                            .ColumnName = "Record Type (A)"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Record Type (A)").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", "", "Record Type (A)", Record_Type_A)
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If
                End If

                'check for mandatory field for New IC No
                If row("New IC No").ToString.Trim <> String.Empty Then
                    ' Reset to False at the start of every row. It drives both the segment "n"
                    ' identity rule and the New IC format checks below.
                    boolNewIC = True
                End If

                '*** Phase 2 validation as per email on 17 April 2011
                If row("Segment Code").ToString.Trim.Equals("n", StringComparison.InvariantCultureIgnoreCase) Then

                    'For EPF Member ID
                    If row("EPF Member ID").ToString.Trim = "" Then
                        ' For segment code "n" (trimmed, any case), EPF Member ID and Batch Date
                        ' are both required.
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "EPF Member ID"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("EPF Member ID").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030200"), "Record", rcdCount + 1, "EPF Member ID")
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True
                    End If

                    'For Batch Date
                    If row("Batch Date").ToString.Trim = "" Then
                        ' A missing Batch Date is reported as mandatory. A present one must parse
                        ' with the format chosen below.
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Batch Date"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Batch Date").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030200"), "Record", rcdCount + 1, "Batch Date")
                            .RecordNo = rcdCount + 1
                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True
                    Else
                        ' Batch Date is parsed with its own format, or with the Value Date format
                        ' when it has none. The message shows the format used.
                        Dim batchDateFormat As String = IIf(TblBankFields("Batch Date").DateFormat = "", TblBankFields("Value Date").DateFormat, TblBankFields("Batch Date").DateFormat)
                        If Not Common.IsDateDataType(row("Batch Date").ToString, batchDateFormat, False) Then
                            vError = New FileFormatError
                            With vError
                                .ColumnName = "Batch Date"
                                .ColumnOrdinalNo = Me._PreviewTable.Columns("Batch Date").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030060"), "Record", "", "Batch Date", batchDateFormat)
                                .RecordNo = rcdCount + 1

                            End With
                            Me._ValidationErrors.Add(vError)
                            Me._ErrorAtMandatoryField = True
                        End If
                    End If

                    ' Segment "n" needs at least one of New IC No, Old IC No or Police/Army
                    ' ID/Passport. When all are blank, one error is added for each of the three
                    ' columns, and the flag is set once.
                    If boolNewIC = False And row("Old IC No").ToString.Trim = "" And row("Police/Army ID/Passport").ToString.Trim = "" Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "New IC No"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("New IC No").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", rcdCount + 1, "New IC No", "provided at least one of the following is not provided: Old IC No and Police/Army ID/Passport")

                            .RecordNo = rcdCount + 1

                        End With
                        Me._ValidationErrors.Add(vError)
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Old IC No"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Old IC No").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", rcdCount + 1, "Old IC No", "provided at least one of the following is not provided: New IC No and Police/Army ID/Passport")

                            .RecordNo = rcdCount + 1

                        End With
                        Me._ValidationErrors.Add(vError)
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "Police/Army ID/Passport"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("Police/Army ID/Passport").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", rcdCount + 1, "Police/Army ID/Passport", "provided at least one of the following is not provided: New IC No, and Old IC No")

                            .RecordNo = rcdCount + 1

                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If
                End If
                '*** end of Phase 2 validation

                If (boolNewIC = True And row("New IC No").ToString.Trim <> String.Empty) AndAlso Not regByPass.IsMatch(row("New IC No").ToString.Trim) Then
                    ' Only non-blank New IC values with allowed characters get here. A value with
                    ' dashes fails the digit test and, unless it is exactly 12 characters long,
                    ' also fails the length test, giving two errors.
                    If regex.IsMatch(row("New IC No").ToString.Trim) Then
                        vError = New FileFormatError
                        With vError
                            .ColumnName = "New IC No"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("New IC No").Ordinal + 1

                            .Description = String.Format("{0}: {1} Field: '{2}' must be numeric characters (0-9).", "Record", rcdCount + 1, "New IC No")

                            .RecordNo = rcdCount + 1

                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True
                    End If
                    ' Exactly 12 characters are required after trimming. The length test here does
                    ' not look at whether the characters are digits.
                    If row("New IC No").ToString.Trim.Length <> 12 Then
                        vError = New FileFormatError

                        With vError
                            .ColumnName = "New IC No"
                            .ColumnOrdinalNo = Me._PreviewTable.Columns("New IC No").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E10000078"), "Record", rcdCount + 1, "New IC No", "12")
                            .RecordNo = rcdCount + 1

                        End With
                        Me._ValidationErrors.Add(vError)
                        Me._ErrorAtMandatoryField = True

                    End If

                End If
                ' These three identity fields reject any character other than letters and digits,
                ' including spaces, with E09060020.
                If row("Old IC No").ToString.Trim.Length > 0 AndAlso regexAN.IsMatch(row("Old IC No").ToString.Trim) Then
                    vError = New FileFormatError
                    With vError
                        .ColumnName = "Old IC No"
                        .ColumnOrdinalNo = Me._PreviewTable.Columns("Old IC No").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09060020"), "Record", rcdCount + 1, "Old IC No")
                        .RecordNo = rcdCount + 1
                    End With
                    Me._ValidationErrors.Add(vError)
                    Me._ErrorAtMandatoryField = True

                End If
                If row("Business Number").ToString.Trim.Length > 0 AndAlso regexAN.IsMatch(row("Business Number").ToString.Trim) Then
                    vError = New FileFormatError
                    With vError
                        .ColumnName = "Business Number"
                        .ColumnOrdinalNo = Me._PreviewTable.Columns("Business Number").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09060020"), "Record", rcdCount + 1, "Business Number")
                        .RecordNo = rcdCount + 1
                    End With
                    Me._ValidationErrors.Add(vError)
                    Me._ErrorAtMandatoryField = True

                End If
                If row("Police/Army ID/Passport").ToString.Trim.Length > 0 AndAlso regexAN.IsMatch(row("Police/Army ID/Passport").ToString.Trim) Then
                    vError = New FileFormatError
                    With vError
                        .ColumnName = "Police/Army ID/Passport"
                        .ColumnOrdinalNo = Me._PreviewTable.Columns("Police/Army ID/Passport").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09060020"), "Record", rcdCount + 1, "Police/Army ID/Passport")
                        .RecordNo = rcdCount + 1
                    End With
                    Me._ValidationErrors.Add(vError)
                    Me._ErrorAtMandatoryField = True

                End If

                ' Every bank field of every row, header fields included, is checked untrimmed for
                ' disallowed characters. A row can therefore get several invalid-character errors,
                ' one per field.
                For Each FieldName As String In TblBankFields.Keys
                    If row(FieldName).ToString.Trim.Length > 0 AndAlso regByPass.IsMatch(row(FieldName).ToString) Then
                        Dim mapError As New FileFormatError
                        mapError.ColumnName = FieldName
                        mapError.ColumnOrdinalNo = Me._PreviewTable.Columns(FieldName).Ordinal + 1
                        mapError.Description = String.Format("Record: {0} Field '{1}' contains an invalid character.", rcdCount + 1, FieldName)
                        mapError.RecordNo = rcdCount + 1
                        Me._ValidationErrors.Add(mapError)

                        _ErrorAtMandatoryField = True

                    End If
                Next
                rcdCount += 1
            Next

        Catch ex As System.Exception
            ' Any failure is wrapped in a plain Exception, not a MagicException, with the original
            ' message appended.
            Throw New System.Exception("Error on validating records : " + (ex.Message.ToString))
        End Try
    End Sub
    ''' <summary>
    ''' Writes the formatted rows as text. Each row gives a detail line from the first field
    ''' positions and, when non-blank, an addenda line from the later ones. Up to 5000 rows go into
    ''' one file. When more are needed, each chunk gets its own header with its own count and
    ''' amount, plus the shared trailer. Text is upper-cased before saving, and when
    ''' EncryptCustomerOutputFile is set each saved file is passed to an external encryption
    ''' program.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim result As Boolean
        Dim bxString As String = String.Empty
        Dim byString As String = String.Empty
        Dim sequentialCounter As Integer = 0
        Dim recordString As String = ""
        Dim recordType As String = ""
        Dim grandAmount As Double = 0
        Dim grandNo As Long = 0
        Dim i As Integer
        Dim headerstring As String = String.Empty
        Dim blSaveToOutputFile As Boolean = False
        Dim outputFiles As Integer = 0
        Dim tbFi As FileInfo
        Dim sOutputFile As String = ""

        Try
            Dim _masterTemplate As MasterTemplateFixed
            ' The exact type must be MasterTemplateFixed. Types derived from it are rejected
            ' because GetType is compared for equality.
            If _objMaster.GetType = GetType(MasterTemplateFixed) Then
                _masterTemplate = CType(_objMaster, MasterTemplateFixed)
            Else
                Throw New Exception("Invalid Master Template")
            End If
            'split the output into files of 5000 records each
            Dim cntFile As Integer = 1
            ' Chunk size. The split test inside the row loop repeats the same 5000 as a literal.
            Dim iRec As Integer = 5000

            If Me._PreviewTable.Rows.Count() > 0 Then
                ' Rows divided by 5000, rounded up. 5000 rows give 1 file, 5001 give 2, and 12001
                ' give 3.
                cntFile = Math.Ceiling(Me._PreviewTable.Rows.Count() / iRec)
            End If
            ' Replaces the six characters just before the last 13 with row 0's GrandNo. For an
            ' 80-character header, the first 61 characters are kept, then GrandNo, then the final
            ' 13. This assumes GrandNo is exactly six characters, or the header length changes.
            If Me.Header <> String.Empty Then
                headerstring = Me._PreviewTable.Rows(0)("GrandNo")
                headerstring = Me.Header.Substring(0, Me.Header.Length - 19) + headerstring
                Me._Header = headerstring + Me.Header.Substring(Me.Header.Length - 13)

            End If

            ' The header is written up front only for a single file. Split files get their headers
            ' prepended as each chunk is closed.
            If cntFile = 1 AndAlso Me.Header <> String.Empty Then
                bxString = bxString & Me.Header & vbNewLine
            End If
            ' byString collects the detail part and recordString the addenda part of the current
            ' row. i is the position of each bank field in TblBankFields key order.
            For Each row As DataRow In Me._PreviewTable.Rows
                byString = ""
                i = 0
                recordString = ""

                ' i is advanced for every key, including fields whose Detail is "NO". Positions
                ' therefore count all template fields, not only the written ones.
                For Each colName As String In TblBankFields.Keys

                    ' Fields whose Detail is "NO" (header and trailer fields) are left out of
                    ' detail and addenda lines.
                    If (TblBankFields(colName).Detail.ToUpper() <> "NO") Then ''2011-08-22
                        ' Positions 0 to 15 form the detail line, and positions 17 and above form
                        ' the addenda. Position 16 is written to neither.
                        If i < 16 Then
                            If colName.ToUpper.Equals("SEGMENT CODE") Then
                                recordType = row(colName).ToString
                            End If
                            ' Number and Currency fields are appended as already formatted, with
                            ' no padding, except position 10, which is space-padded like text.
                            If (TblBankFields(colName).DataType = "Number" Or TblBankFields(colName).DataType = "Currency") And i <> 10 Then 'column 11th (index 0-19) not apply PadRight(0)
                                byString += row(colName).ToString
                            Else
                                byString += row(colName).ToString.PadRight(TblBankFields(colName).DataLength, " "c)
                            End If

                        ElseIf i > 16 Then
                            ' recordType holds the row's Segment Code, captured from the detail
                            ' part. It decides which addenda positions are written.
                            If Not recordType.Equals("n", StringComparison.InvariantCultureIgnoreCase) Then
                                ' For segments other than "n", positions 20 to 22 are left out of
                                ' the addenda. For segment "n", only position 23 is left out.
                                If i < 20 Or i > 22 Then
                                    recordString &= row(colName).ToString.PadRight(TblBankFields(colName).DataLength, " "c)
                                End If
                            Else
                                If i <> 23 Then
                                    recordString &= row(colName).ToString.PadRight(TblBankFields(colName).DataLength, " "c)
                                End If
                            End If

                        End If
                    End If
                    ' Counted outside the Detail test so that the fixed positions above stay
                    ' stable.
                    i += 1

                Next
                ' An addenda part whose trimmed text is two characters or fewer, such as just a
                ' record type, is dropped. Otherwise it goes on its own line under the detail.
                If recordString.Trim.Length > 2 Then
                    byString += vbNewLine + recordString
                End If
                ' Rows are joined by a newline, or by the template's delimiter when NewLine is
                ' off. Nothing follows the last row.
                If _masterTemplate.NewLine Then
                    If sequentialCounter < Me._PreviewTable.Rows.Count() - 1 Then
                        bxString = bxString & byString & vbNewLine
                    Else
                        bxString &= byString
                    End If
                Else
                    If sequentialCounter < Me._PreviewTable.Rows.Count() - 1 Then
                        bxString = bxString & byString & _masterTemplate.DelimiterCharacter
                    Else
                        bxString &= byString
                    End If
                End If

                ' Val reads the zero-padded cents text as a number, so "0000001550" adds 1550.
                ' Together with grandNo, this gives the current chunk's totals for its header.
                grandAmount += Val(row("Payment Amount").ToString())
                grandNo = grandNo + 1
                ' The split happens after row 5000, row 10000 and so on, but not after the last
                ' row, which the final write below handles. This applies only when more than one
                ' file is needed, so the single-file header written above is never repeated.
                If cntFile > 1 And sequentialCounter <> 0 And (sequentialCounter + 1) Mod 5000 = 0 And sequentialCounter < Me._PreviewTable.Rows.Count() - 1 Then
                    'get the new header
                    If Me.Header <> String.Empty Then
                        'get the pointer from Preview Table and apply to separated header Before concat
                        headerstring = grandNo.ToString("000000")
                        ' The chunk header ends with a 6-digit count and a 13-digit amount. For
                        ' example, 5000 rows totalling 1234567 cents give "005000" followed by
                        ' "0000001234567".
                        headerstring &= grandAmount.ToString("0000000000000")
                        headerstring = Me.Header.Substring(0, Me.Header.Length - 19) + headerstring
                        ' The header goes in front of the text gathered since the previous split,
                        ' so each file holds only its own chunk.
                        bxString = headerstring + vbNewLine + bxString

                    End If
                    'add trailer
                    If Me.Trailer <> String.Empty Then bxString &= Me.Trailer

                    ' The first chunk is saved under the current OutputFileName, and later chunks
                    ' get a new name.
                    If outputFiles >= 1 Then
                        ' The name is rebuilt from the last 18 characters of the previous
                        ' OutputFileName: a 14-character numeric stem and a 4-character extension.
                        ' The stem is increased by 2. Val drops leading zeros, so a stem of
                        ' 00000000000100 becomes "102".
                        headerstring = Me.OutputFileName.Substring(Me.OutputFileName.Length - 18, 14)
                        headerstring = (Val(headerstring) + 2)
                        Me.OutputFileName = _outputFile.Substring(0, _outputFile.Length - 18) + headerstring + ".TXT"
                    End If

                    ' When GIROMSTName differs from "Malaysia GIRO" and encryption is requested,
                    ' the plain text goes to tempFile.txt in the output folder, taken as
                    ' _outputFile minus its last 18 characters. Encryption then writes
                    ' OutputFileName. Otherwise the plain text is saved directly as
                    ' OutputFileName.
                    If Not Common.GIROMSTName.Equals(OutputFormatString(), StringComparison.InvariantCultureIgnoreCase) And _masterTemplate.EncryptCustomerOutputFile Then
                        sOutputFile = _outputFile.Substring(0, _outputFile.Length - 18) + "tempFile.txt"
                    Else
                        sOutputFile = Me.OutputFileName
                    End If

                    ' UCase turns all letters in the file to upper case, including names and
                    ' references.
                    If Me.SaveTextToFile( _
                    UCase(bxString), _
                    sOutputFile _
                            ) Then

                        'Does user want to encrypt the random file
                        If _masterTemplate.EncryptCustomerOutputFile Then
                            Try
                                ' The recipient used for encryption depends on the GIRO master
                                ' name. For any other name, no encryption is done even when
                                ' requested.
                                If GIROMSTName.Equals("Malaysia GIRO-Normal", StringComparison.InvariantCultureIgnoreCase) Then
                                    EncryptNormalOutput(GIROENGnu147, sOutputFile, Me.OutputFileName)
                                ElseIf GIROMSTName.Equals("Malaysia GIRO-Confidential", StringComparison.InvariantCultureIgnoreCase) Then
                                    EncryptConfOutput(GIROENGnu147, sOutputFile, Me.OutputFileName)
                                End If
                            Finally
                                'Delete the GN file
                                tbFi = New System.IO.FileInfo(sOutputFile)
                                ' Runs even when encryption throws. The plain-text file is deleted
                                ' only when GIROMSTName differs from OutputFormatString, so with
                                ' "Malaysia GIRO" the saved file stays.
                                If tbFi.Exists AndAlso Not Common.GIROMSTName.Equals(OutputFormatString(), StringComparison.InvariantCultureIgnoreCase) Then tbFi.Delete()
                            End Try
                        End If
                        outputFiles += 1
                        blSaveToOutputFile = True
                    Else
                        blSaveToOutputFile = False
                    End If
                    'set back to zero for next process
                    grandNo = Nothing
                    ' Assigning Nothing to a numeric variable gives 0, so grandNo above and
                    ' grandAmount restart for the next chunk, and bxString is emptied next.
                    grandAmount = Nothing
                    'set converted bxstring datastore to empty
                    bxString = ""
                End If

                sequentialCounter += 1
            Next
            'last record adding
            If cntFile > 1 And outputFiles < cntFile Then
                ' The last chunk covers whatever rows remain after the final split point. Its
                ' header uses that remainder's count and amount.
                If Me.Header <> String.Empty Then
                    'get the pointer from Preview Table and apply to separated header Before concat
                    headerstring = grandNo.ToString("000000")
                    headerstring &= grandAmount.ToString("0000000000000")
                    headerstring = Me.Header.Substring(0, Me.Header.Length - 19) + headerstring
                    bxString = headerstring + vbNewLine + bxString
                End If
                'continue writing the last file
                headerstring = Me.OutputFileName.Substring(Me.OutputFileName.Length - 18, 14)
                ' The last file name again adds 2 to the 14-digit stem of the previous
                ' OutputFileName, so file names step by 2.
                headerstring = (Val(headerstring) + 2)
                Me.OutputFileName = _outputFile.Substring(0, _outputFile.Length - 18) + headerstring + ".TXT"

                If Not Common.GIROMSTName.Equals(OutputFormatString(), StringComparison.InvariantCultureIgnoreCase) And _masterTemplate.EncryptCustomerOutputFile Then
                    ' Here the temp path is derived from the new OutputFileName rather than
                    ' _outputFile. It lands in the same folder because that name was built from
                    ' _outputFile's prefix.
                    sOutputFile = Me.OutputFileName.Substring(0, Me.OutputFileName.Length - 18) + "tempFile.txt"
                Else
                    sOutputFile = Me.OutputFileName
                End If

                outputFiles += 1

            Else
                ' Single-file case: the plain text is saved to _outputFile itself, while
                ' encryption, if requested, writes to OutputFileName.
                If Not Common.GIROMSTName.Equals(OutputFormatString(), StringComparison.InvariantCultureIgnoreCase) And _masterTemplate.EncryptCustomerOutputFile Then
                    sOutputFile = _outputFile.Substring(0, _outputFile.Length - 18) + "tempFile.txt"
                Else
                    sOutputFile = _outputFile
                End If
            End If

            'add trailer
            If Me.Trailer <> String.Empty Then bxString &= vbNewLine + Me.Trailer

            ' Saves the single file or the last chunk, which has the trailer after a newline, then
            ' encrypts and cleans up exactly as for the earlier chunks.
            If Me.SaveTextToFile( _
                    UCase(bxString), sOutputFile _
                ) Then
                'Does user want to encrypt the random file
                If _masterTemplate.EncryptCustomerOutputFile Then
                    Try
                        If GIROMSTName.Equals("Malaysia GIRO-Normal", StringComparison.InvariantCultureIgnoreCase) Then
                            EncryptNormalOutput(GIROENGnu147, sOutputFile, Me.OutputFileName)
                        ElseIf GIROMSTName.Equals("Malaysia GIRO-Confidential", StringComparison.InvariantCultureIgnoreCase) Then
                            EncryptConfOutput(GIROENGnu147, sOutputFile, Me.OutputFileName)
                        End If
                    Finally
                        'Delete the GN file
                        tbFi = New System.IO.FileInfo(sOutputFile)
                        If tbFi.Exists AndAlso Not Common.GIROMSTName.Equals(OutputFormatString(), StringComparison.InvariantCultureIgnoreCase) Then tbFi.Delete()
                    End Try
                End If
                blSaveToOutputFile = True
            End If
            ' blSaveToOutputFile ends True if the final save succeeded. If that save fails, it
            ' keeps whatever value the last chunk save left.
            result = blSaveToOutputFile
        Catch ex As System.Exception
            Throw New System.Exception("Error on file Generation : " + (ex.Message.ToString))
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Merges preview rows that share the values of every group-by field into one row with the
    ''' summed Payment Amount. Each chosen reference field becomes a comma-joined list with its
    ''' AppendText tag in front. The preview table is then replaced by the merged rows, and
    ''' formatting and every validator run again. Nothing happens when no group-by fields are given.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))

        If GroupByFields.Count <> 0 Then
            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            ' Grouping only by Consolidate Field when no row has a value there would merge nothing
            ' useful. In that case the data is marked unconsolidated and left unchanged.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
                Dim hasConsolidateValue As Boolean = False
                For Each crow As DataRow In Me._PreviewTable.Rows
                    If crow("Consolidate Field").ToString.Trim <> String.Empty Then
                        hasConsolidateValue = True
                        Exit For
                    End If
                Next
                If Not hasConsolidateValue Then
                    IsConsolidated = False
                    Return
                End If
            End If

            ' Sized to the field count, and to one slot when the count is 0.
            Dim listGroupByFields As String() = New String(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) {}
            ' Always has at least one row, so with no reference fields the blank entry set below
            ' is present and skipped by every Trim.Length test.
            Dim listReferenceFields As String(,) = New String(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) {}
            'initialize the list of references Fields with a tab and ""
            listReferenceFields(0, 0) = ""
            listReferenceFields(0, 1) = ""

            'copy the group by fields to the list string object
            For index As Integer = 0 To GroupByFields.Count - 1
                listGroupByFields(index) = GroupByFields(index)
            Next
            'copy the reference fields to the list string array object
            'This will have all the reference fields and the corresponding 'tags'
            For index As Integer = 0 To ReferenceFields.Count - 1
                ' Tags are paired with reference fields by index. Missing tags become "".
                If index < AppendText.Count Then
                    listReferenceFields(index, 0) = AppendText(index)
                Else
                    listReferenceFields(index, 0) = ""
                End If
                listReferenceFields(index, 1) = ReferenceFields(index)
            Next

            Dim filterExpression As String = String.Empty
            Dim listGroupByFieldsFilters As List(Of String) = New List(Of String)
            Dim grandAmount As Decimal = 0
            Dim tempStrings As String() = New String(9) {}

            Dim i As Integer = 0
            ' Every amount must parse before any grouping starts. Otherwise the whole call fails
            ' with the 1-based record number, and the tables are left as they were.
            For Each prow As DataRow In Me._PreviewTable.Rows
                i += 1
                If prow("Payment Amount") Is Nothing Then
                    Throw New Common.MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", i, "Amount"))
                End If
                Dim amtStr As String = prow("Payment Amount").ToString
                Dim tmpamt As Decimal = 0
                If Not Decimal.TryParse(amtStr, tmpamt) Then
                    Throw New Common.MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", i, "Amount"))
                End If
            Next
            Try
                'Group the records based on the group by fields
                'Consolidates the Reference Field records
                'Add the consolidated rows into a new Table
                Me._consolidatedDataView = Me._PreviewTable.DefaultView
                ' The merged table copies the column names but types every column as String.
                Me._consolidatedData = New DataTable

                'Add columns
                For Each c As DataColumn In Me._PreviewTable.Columns
                    Me._consolidatedData.Columns.Add(c.ColumnName, GetType(System.String))
                Next

                'Set the group by field names to be the same as the Bank Template names
                For j As Integer = 0 To listGroupByFields.GetUpperBound(0)

                    ' Renames each group-by field to the exact key spelling in TblBankFields,
                    ' ignoring case. For example, "segment code" becomes "Segment Code", so row
                    ' lookups and filters use real column names.
                    If (listGroupByFields(j).Trim.Length() <> 0) Then
                        For Each fieldName As String In TblBankFields.Keys
                            If fieldName.ToUpper = listGroupByFields(j).ToUpper Then
                                listGroupByFields(j) = fieldName
                            End If
                        Next

                    End If
                Next
                'Compute Filter Expression and add to listGroupByFieldsFilters list object
                For Each prow As DataRow In Me._PreviewTable.Rows
                    ' Each row gives a filter joining "column = 'value'" for every group-by field,
                    ' with column names and quotes escaped. The "1=1" seed is then removed.
                    ' Duplicate filters are skipped, so the list holds one filter per distinct
                    ' group, in order of first appearance.
                    filterExpression = "1=1"
                    For Each col As String In listGroupByFields
                        If Not Common.IsNothingOrEmptyString(col) Then
                            filterExpression = String.Format("{0} AND {1} = '{2}'", filterExpression, Common.EscapeSpecialCharsForColumnName(col), Common.EscapeSingleQuote(prow(col).ToString()))
                        End If
                    Next
                    filterExpression = filterExpression.Replace("1=1 AND ", "")
                    filterExpression = filterExpression.Replace("1=1", "")
                    ' An empty filter, which occurs when every group-by name is blank, is never
                    ' added, so such a call produces no merged rows.
                    If filterExpression <> "" AndAlso listGroupByFieldsFilters.IndexOf(filterExpression) = -1 Then
                        listGroupByFieldsFilters.Add(filterExpression)
                    End If
                Next

                'Set the reference field names to be the same as the Bank Template names
                For j As Integer = 0 To listReferenceFields.GetUpperBound(0)

                    If (listReferenceFields(j, 1).Trim.Length() <> 0) Then
                        For Each fieldName As String In TblBankFields.Keys
                            If fieldName.ToUpper = listReferenceFields(j, 1).ToUpper Then
                                listReferenceFields(j, 1) = fieldName
                            End If
                        Next

                    End If
                Next
                grandAmount = 0
                'create the consolidated rows for each filter
                For Each filter As String In listGroupByFieldsFilters
                    'Filter the new view based on the filter expression
                    'For Each row of records in the filtered view ... Do the following
                    Me._consolidatedDataView.RowFilter = String.Empty
                    ' The filter is cleared before the new one is set. Each group is then read
                    ' from the full preview table.
                    Me._consolidatedDataView.RowFilter = filter

                    If Me._consolidatedDataView.Count > 0 Then
                        'Add 'tab' and "" for each of the reference fields
                        For j As Integer = 0 To listReferenceFields.GetUpperBound(0)
                            If (listReferenceFields(j, 1).Trim.Length() <> 0) Then
                                ' tempStrings has ten slots, one per reference position. Each
                                ' group starts with the AppendText tag in its slot.
                                tempStrings(j) = listReferenceFields(j, 0).ToString()
                            End If
                        Next

                        Dim totalAmt As Decimal = 0
                        For Each r As DataRowView In Me._consolidatedDataView
                            'Ensured the Payment Amount Field has a valid decimal number
                            totalAmt += Convert.ToDecimal(r(_amountFieldName).ToString())

                            For j As Integer = 0 To listReferenceFields.GetUpperBound(0)
                                If (listReferenceFields(j, 1).Trim.Length() <> 0) Then
                                    ' Each row's trimmed value is appended with a trailing comma,
                                    ' which is removed when the row is built. Tag "REF:" with
                                    ' values A and B gives "REF:A,B".
                                    tempStrings(j) = tempStrings(j) + r(listReferenceFields(j, 1).ToString()).ToString().Trim() + ","
                                End If
                            Next
                        Next

                        ' With the negative option, the group total is flipped. Val turns it into
                        ' a Double first, so 1500 becomes -1500.
                        If _isNegativePaymentOption Then
                            totalAmt = -1 * Val(totalAmt)
                        End If

                        Dim row As DataRow = Me._consolidatedData.NewRow()
                        ' Unless Payment Amount is a group field, the group total is also written
                        ' into the first matching preview row through the view. The new row copies
                        ' all its fields from that first row, so fields outside the grouping take
                        ' the first row's values.
                        If Array.IndexOf(listGroupByFields, _amountFieldName) < 0 Then Me._consolidatedDataView(0)(_amountFieldName) = totalAmt.ToString()

                        ' Every bank field is copied from the first row in the group, and the
                        ' amount is replaced with the group total.
                        For Each key As String In Me.TblBankFields.Keys
                            row(key) = Me._consolidatedDataView(0)(key)
                            row(_amountFieldName) = totalAmt.ToString()
                        Next

                        For j As Integer = 0 To listReferenceFields.GetUpperBound(0)
                            If (listReferenceFields(j, 1).Trim.Length() <> 0) Then
                                ' Drops the trailing comma added after the last value.
                                row(listReferenceFields(j, 1)) = tempStrings(j).Substring(0, tempStrings(j).Length() - 1)
                            End If
                        Next

                        Me._consolidatedData.Rows.Add(row)
                        'Sum of Payment Amount field to be used for Grand Amount
                        grandAmount += totalAmt
                    End If

                Next

                ' Row count before merging. The merged count is stored separately below.
                Me._totalRecordCount = Me._PreviewTable.Rows.Count()

                ' Header values exist only in row 0, so they are copied from the original first
                ' row into the first merged row. GrandAmt is the sum of the group totals, which
                ' prints empty when that sum is zero.
                If Me._consolidatedData.Rows.Count > 0 Then
                    'Populate the Grand No also
                    Me._consolidatedData.Rows(0)("Record Type (H)") = Me._PreviewTable.Rows(0)("Record Type (H)").ToString
                    Me._consolidatedData.Rows(0)("AccNo") = Me._PreviewTable.Rows(0)("AccNo").ToString()
                    Me._consolidatedData.Rows(0)("Name") = Me._PreviewTable.Rows(0)("Name").ToString()
                    Me._consolidatedData.Rows(0)("GrandNo") = Me._PreviewTable.Rows(0)("GrandNo").ToString()

                    'Populate the col of Grand Amount
                    Me._consolidatedData.Rows(0)("GrandAmt") = grandAmount.ToString("##########")
                    Me._consolidatedData.Rows(0)("Value Date") = Me._PreviewTable.Rows(0)("Value Date").ToString()

                    ' The preview table is replaced only when at least one group was produced.
                    ' Otherwise it keeps its rows, including any amount written through the view.
                    Me._consolidatedRecordCount = Me._consolidatedData.Rows.Count()

                    Me._PreviewTable.Rows.Clear()
                    ' A copy is taken, so later formatting changes the new preview table and not
                    ' _consolidatedData.
                    Me._PreviewTable = Me._consolidatedData.Copy()
                Else
                    Me._consolidatedRecordCount = 0
                End If


                ' Earlier errors are cleared, then the merged rows are reformatted and validated
                ' from scratch. FormatOutput recomputes GrandNo and GrandAmt from the merged rows,
                ' and it must run before Validate because it sets the compare values and segment
                ' list.
                Me.ValidationErrors.Clear()
                FormatOutput()
                GenerateHeader()
                GenerateTrailer()

                ValidateDataLength()

                ValidateMandatoryFields()
                Validate()

                ConversionValidation()

            Catch mEx As Common.MagicException
                Throw New Common.MagicException(mEx.Message.ToString)
            Catch ex As System.Exception
                Throw New System.Exception("Error on Consolidatiing records : " + (ex.Message.ToString))
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Checks each Payment Amount that parses as Decimal. Unparsable amounts are skipped here. For
    ''' consolidated data a total of zero or less adds error E09050082 with the 1-based record
    ''' number. For unconsolidated data it only sets the mandatory flag, because Validate already
    ''' reported it. A value longer than DataLength also sets the flag.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amtD As Decimal = 0
        Dim counter As Integer = 0
        For Each Row As DataRow In Me._PreviewTable.Rows
            If Decimal.TryParse(Row(_amountFieldName), amtD) = True Then
                ' Merged totals can be zero or negative after summing, so they are reported here,
                ' where Validate's check is switched off for consolidated data.
                If Me.IsConsolidated.Equals(True) Then 'Validation of ZERO should applied for Consolidated Only
                    If amtD <= 0 Then
                        Me.AddValidationError(_amountFieldName, Me._PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", counter + 1, _amountFieldName), counter + 1, True)
                    End If
                Else
                    If amtD <= 0 Then 'Not Consolidated / Not Record Less than ZERO should be error, otherwise Error ID 18
                        Me._ErrorAtMandatoryField = True
                    End If
                End If

                ' Length is measured on the stored text, such as zero-padded cents, not on the
                ' numeric value.
                If Row(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength Then
                    Me._ErrorAtMandatoryField = True
                End If
            End If
            counter += 1
        Next

    End Sub

#End Region

#Region "Remove Addenda"

    ''' <summary>
    ''' Rebuilds file text split on CRLF. Empty lines are dropped. Lines starting "01" are appended
    ''' with no CRLF in front, so a leading header does not start with a blank line. Other lines are
    ''' put on a new line. For example, "01H", "02D" and an "03" line of 40 characters give "01H" +
    ''' CRLF + "02D".
    ''' </summary>
    Public Function RemoveAddenda(ByVal mtext As String) As String
        Dim arraystring As Array = mtext.Split(New String() {vbCrLf}, StringSplitOptions.None)

        If IsArray(arraystring) Then
            mtext = ""
            For rnum As Integer = 0 To UBound(arraystring, 1)
                Dim recstring As String = arraystring(rnum).ToString
                If recstring <> String.Empty Then
                    ' The record type is read from the first two characters, so "03" marks an
                    ' addenda line and "01" a header line.
                    If recstring.Substring(0, 2).Trim = "03" Then
                        ' An "03" line is kept only when its length is exactly 62. Any other
                        ' length is replaced by an empty string, which drops that addenda line.
                        If recstring.Length <> "62" Then
                            mtext &= recstring.Replace(recstring, "").Trim
                        Else
                            mtext = mtext & vbCrLf & recstring
                        End If

                    ElseIf recstring.Substring(0, 2).Trim = "01" Then
                        ' An "01" line is joined directly onto any text before it, with no line
                        ' break between them.
                        mtext &= recstring
                    Else
                        ' Detail and trailer lines keep their own lines.
                        mtext = mtext & vbCrLf & recstring
                    End If
                End If

            Next
        End If
        Return mtext
    End Function


    ''' <summary>
    ''' Loads SegmentCodeDescription.xml from the application's base folder into paydescList and
    ''' _seglist. Both are reset first, so each call starts over. Any failure while reading,
    ''' including a file with no rows, is rethrown as a bare Exception with no message.
    ''' </summary>
    Public Sub ReadPaymentDescription()

        Dim gb As New DataSet
        paydescList = New List(Of PaymentDesc)
        _seglist = ""
        Try
            Dim settings As New XmlReaderSettings()
            ' DTDs are refused and no external resources are resolved while the XML is read.
            settings.DtdProcessing = DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            ' DataSet.ReadXml infers tables from the file. Only the first table is used, and it
            ' must have segmentcode and description columns.
            Using reader As XmlReader = XmlReader.Create(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SegmentCodeDescription.xml"), settings)
                gb.ReadXml(reader)
            End Using


            For Each ga As DataRow In gb.Tables(0).Rows
                Dim pDesc As New PaymentDesc
                ' Codes and descriptions are upper-cased for the Recipient Reference lookup and
                ' for the upper-case output text.
                pDesc.SegCode = ga.Item("segmentcode").ToString.ToUpper.Trim()

                pDesc.Description = UCase(ga.Item("description").ToString.Trim())

                paydescList.Add(pDesc)
                ' _seglist keeps each code in its file casing. Codes A and B give "A,B" once the
                ' trailing comma is removed.
                _seglist = _seglist & ga.Item("segmentcode").ToString.Trim & ","
            Next
            ' Drops the final comma added after the last code.
            _seglist = _seglist.Remove(_seglist.Length - 1, 1)
        Catch ex As System.Exception
            ' The original exception and its message are not passed on, so callers see only a
            ' generic failure.
            Throw New System.Exception()
        Finally
            gb = Nothing
        End Try


    End Sub

#End Region

#Region "Encryption Routine for GIRO format output file"

    ''' <summary>
    ''' Runs the program at GiroGPG with its own folder as --homedir. It encrypts argInputFile for
    ''' the normal recipient ID into ASCII-armored argOutputFile, and waits for the process to exit.
    ''' A non-zero exit code raises an exception, and the process is disposed on both paths.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        Dim sGnuLoc As String = System.IO.Path.GetDirectoryName(GiroGPG)
        'The command that to be passed to gpg.exe
        'gpg --output <output file> -r <Recipient ID> --armor <input file>
        Dim argCmd As String = " --output """ & argOutputFile & """ -er " & _
                               "mygiro_normal " & _
                               " --armor """ & argInputFile & """"
        ' --homedir is placed before the other options so that the keyring in the program's folder
        ' is used.
        argCmd = "--homedir """ & sGnuLoc & """" & argCmd

        ' The call blocks until the program exits, so the caller's Finally block deletes the input
        ' file only after encryption has finished.
        Dim proc As Process = Process.Start(GiroGPG, argCmd)
        proc.WaitForExit()

        ' Any non-zero exit code counts as failure. The exception then reaches GenerateFile's
        ' outer catch, which wraps it.
        If proc.ExitCode <> 0 Then
            proc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        proc.Close()
        proc.Dispose()

    End Sub

    ''' <summary>
    ''' Same as EncryptNormalOutput but encrypts for the confidential recipient ID. It waits for
    ''' exit and throws on a non-zero exit code the same way.
    ''' </summary>
    Private Sub EncryptConfOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        Dim sGnuLoc As String = System.IO.Path.GetDirectoryName(GiroGPG)
        'The command that to be passed to gpg.exe
        'gpg --output <output file> -r <Recipient ID> --armor <input file>
        Dim argCmd As String = " --output """ & argOutputFile & """ -er " & _
                               "mygiro_confidential " & _
                               " --armor """ & argInputFile & """"
        argCmd = "--homedir """ & sGnuLoc & """" & argCmd

        Dim proc As Process = Process.Start(GiroGPG, argCmd)
        proc.WaitForExit()

        If proc.ExitCode <> 0 Then
            proc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If

        proc.Close()
        proc.Dispose()

    End Sub
#End Region

End Class
