' Turns a preview table of payment rows into a fixed-width VPS text file by overriding the steps
' of BaseFileFormat. ApplyValueDate stamps PayDate and FixNumericData normalises numeric and
' currency cells. GenerateOutputFormat numbers the RECP1/RECP2 record pairs, sets each amount's
' sign and writes the grand count and total into row 0, which also holds every header and trailer
' value. FormatOutput pads the cells to their field lengths, and the validation methods add
' FileFormatError entries and set _ErrorAtMandatoryField. GenerateConsolidatedData regroups,
' renumbers and re-sorts the rows before rerunning the header, format and validation steps, and
' GenerateFile writes the header, the detail lines and the trailer. The four default-value fields
' are filled by GenerateOutputFormat or Validate, so FormatOutput needs one of them to have run
' first.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions

''' <summary>
''' Holds the VPS field lists and the default values that are shared between the generation,
''' formatting and validation steps for a single file.
''' </summary>
Public Class VPSFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Name of the amount column that the base class reads through AmountFieldName.
    ''' </summary>
    Private Shared _amountFieldName As String = "InvAmt"
    ''' <summary>
    ''' Columns a caller may consolidate by. "Consolidate Field" is included, and
    ''' GenerateConsolidatedData treats it specially when it is the only group-by column.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"DeliveryMode", "VenCode", "DocNum", "VenName1", _
                              "VenName2", "VenAdd1", "VenAdd2", "VenAdd3", _
                              "VenAdd4", "InvNum", "Consolidate Field"}
    ''' <summary>
    ''' Columns whose values GenerateConsolidatedData may prefix with caller-supplied append text.
    ''' </summary>
    Private Shared _validreferenceFields() As String = {"DocNum", "VenAdd1", _
                                 "VenAdd2", "VenAdd3", "VenAdd4", "InvNum"}
    ''' <summary>
    ''' Columns a user may edit, published through the shared EditableFields property.
    ''' </summary>
    Private Shared _editableFields() As String = {"PayMode", "DeliveryMode", _
                                    "DocNum", "VenAdd1", "VenAdd2", "VenAdd3", _
                                    "VenAdd4", "InvNum"}

    ''' <summary>
    ''' Columns for which ValidateDataLength reports an over-long value but does not set
    ''' _ErrorAtMandatoryField.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"VenCode", _
                                    "DocNum", _
                                    "VenName1", _
                                    "VenName2", _
                                    "VenAdd1", _
                                    "VenAdd2", _
                                    "VenAdd3", _
                                    "VenAdd4", _
                                    "InvNum"}

    ''' <summary>
    ''' First default values of the RECP (H), PayType, PayMode and RECP (T) fields.
    ''' GenerateOutputFormat fills them from the trimmed DefaultValue, Validate replaces each with
    ''' the first comma-separated entry, and FormatOutput writes them into blank cells.
    ''' </summary>
    Private RECP_H	As String
    Private PAY_TYPE	As String
    Private PAY_MODE	As String
    Private RECP_T	As String

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property


    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "VPS"
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared array itself, not a copy, so changing one of its elements changes it for
    ''' every instance of the class.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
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
    ''' Gives the same "VPS" name as FileFormatName, but can be called without an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "VPS"
    End Function

    ''' <summary>
    ''' Compares each cell's text length with the DataLength of its mapped bank field and adds one
    ''' FileFormatError for each overflow. Header and trailer errors get RecordNo 0, while detail
    ''' errors get the 1-based row number. Any exception is rethrown as a MagicException carrying
    ''' the original message.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            Dim index As Integer = 0

            For Each dr As DataRow In _PreviewTable.Rows
                For Each strField As String In TblBankFields.Keys
                    ' After the first row, fields whose Detail is "No" (the header and trailer
                    ' fields) are skipped, because they are only kept and checked in row 0. GoTo
                    ' jumps to the NextField label just before Next.
                    If index > 0 AndAlso "No".Equals(TblBankFields(strField).Detail, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextField

                    ' Only columns from ordinal 8 onward are length-checked here, and RECP (T) is
                    ' always excluded.
                    If _PreviewTable.Columns(strField).Ordinal >= 8 AndAlso Not strField.Equals("RECP (T)", StringComparison.InvariantCultureIgnoreCase) Then
                        ' A currency field that does not include its decimals in the digits is
                        ' allowed extra room for the separator and the decimal digits.
                        If "Currency".Equals(TblBankFields(strField).DataType, StringComparison.InvariantCultureIgnoreCase) And "No".Equals(TblBankFields(strField).IncludeDecimal, StringComparison.InvariantCultureIgnoreCase) Then
                            ' The limit is DataLength, plus 1 unless the separator is "No
                            ' Separator", plus the decimal length for the row's currency. For
                            ' example, DataLength 13 with a separator and a two-decimal currency
                            ' allows 16 characters.
                            If dr(strField).ToString.Length > TblBankFields(strField).DataLength.Value + IIf(_DataModel.DecimalSeparator = "No Separator", 0, 1) + GetDecimalLengthForCurrency(dr("Currency").ToString) Then
                                Dim err As New FileFormatError
                                If TblBankFields(strField).Header = True Then
                                    err.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", strField, TblBankFields(strField).DataLength.Value)
                                    err.RecordNo = 0
                                ElseIf TblBankFields(strField).Trailer = True Then
                                    err.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", strField, TblBankFields(strField).DataLength.Value)
                                    err.RecordNo = 0
                                Else
                                    err.Description = String.Format(MsgReader.GetString("E09020050"), "Record", index + 1, strField, TblBankFields(strField).DataLength.Value)
                                    err.RecordNo = index + 1
                                End If
                                err.ColumnName = strField
                                err.ColumnOrdinalNo = _PreviewTable.Columns(strField).Ordinal + 1
                                _ValidationErrors.Add(err)
                            End If
                        Else
                            ' Every other field is limited to DataLength alone. Only this branch
                            ' marks the file as having a mandatory-field error, and it skips that
                            ' when the field is auto-trimmable.
                            If dr(strField).ToString.Length > TblBankFields(strField).DataLength.Value Then
                                Dim err As New FileFormatError
                                err.ColumnName = strField
                                err.ColumnOrdinalNo = _PreviewTable.Columns(strField).Ordinal + 1
                                If TblBankFields(strField).Header = True Then
                                    err.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", strField, TblBankFields(strField).DataLength.Value)
                                    err.RecordNo = 0
                                ElseIf TblBankFields(strField).Trailer = True Then
                                    err.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", strField, TblBankFields(strField).DataLength.Value)
                                    err.RecordNo = 0
                                Else
                                    err.Description = String.Format(MsgReader.GetString("E09020050"), "Record", index + 1, strField, TblBankFields(strField).DataLength.Value)
                                    err.RecordNo = index + 1
                                End If
                                _ValidationErrors.Add(err)
                                If IsAutoTrimmable(strField) = False Then _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
NextField:
                Next
                index += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites Number and Currency cells in place for every mapped field. It returns 0 when done,
    ''' or -1 as soon as the user refuses to cut surplus decimals; rows already rewritten by then
    ''' keep their new values.
    ''' </summary>
    Protected Overrides Function FixNumericData() As Integer
        Try
            Dim PriInt As String
            Dim SecInt As String
            Dim decimallen As Integer = 0
            For Each tblfield As MapBankField In TblBankFields.Values
                Select Case tblfield.DataType.ToUpper
                    Case "NUMBER"
                        For Each drItem As DataRow In _PreviewTable.Rows
                            ' A Number cell shorter than its field length that is blank becomes 0,
                            ' whether or not the field is InvAmt. Non-blank values are left
                            ' unchanged.
                            If drItem.Item(tblfield.BankField).ToString.Length < tblfield.DataLength.Value Then
                                If tblfield.BankField.ToUpper <> "InvAmt".ToUpper Then
                                    If drItem.Item(tblfield.BankField).ToString.Trim = String.Empty Then
                                        drItem.Item(tblfield.BankField) = 0
                                    End If
                                Else
                                    If drItem.Item(tblfield.BankField).ToString.Trim = String.Empty Then
                                        drItem.Item(tblfield.BankField) = 0
                                    End If
                                End If
                            End If
                        Next
                    Case "CURRENCY"
                        For Each drItem As DataRow In _PreviewTable.Rows
                            ' Splits on "." into an integer part and a fraction. Any value without
                            ' exactly one dot is treated as a whole integer part with an empty
                            ' fraction.
                            Dim DataArray() As String = drItem.Item(tblfield.BankField).ToString.Split(New Char() {CChar(".")})

                            If DataArray.Length = 2 Then
                                ' get integer part and decimal part.
                                PriInt = DataArray(0)
                                SecInt = DataArray(1)
                            Else
                                PriInt = drItem.Item(tblfield.BankField).ToString()
                                SecInt = ""
                            End If

                            ' Uses the decimal length for the row's Currency. A result of 0 falls
                            ' back to 2 decimals.
                            decimallen = GetDecimalLengthForCurrency(drItem.Item("Currency").ToString)

                            If decimallen = 0 Then
                                decimallen = 2
                            End If

                            ' Validate decimal length of currency
                            If SecInt.Length < decimallen Then
                                ' A short fraction is padded with trailing zeros, so "12.5" with 2
                                ' decimals becomes integer "12" and fraction "50".
                                SecInt = SecInt.PadRight(decimallen, "0")
                            Else
                                If SecInt.Length > decimallen Then
                                    ' A fraction longer than allowed opens a modal Yes/No box for
                                    ' each such row. Yes truncates the fraction, and No stops
                                    ' processing.
                                    If MsgBox("Error, Decimal length is greater than decimal data length in master template." & Chr(13) & _
                                    "Do you want to cut or repair customer data ?" & Chr(13) & Chr(13) & _
                                    "Click 'Yes', if you want to cut customer data." & Chr(13) & _
                                    "Click 'No', if you want to repair customer data.", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Generate Common Transaction Template") = MsgBoxResult.Yes Then
                                        SecInt = SecInt.Substring(0, decimallen)
                                    Else
                                        Return -1
                                    End If
                                End If
                            End If

                            ' With IncludeDecimal "Yes", the decimals are appended to the digits
                            ' and the result is zero-padded on the left. For example, "12.5" with
                            ' DataLength 8 gives "00001250".
                            If tblfield.IncludeDecimal = "Yes" Then
                                PriInt = PriInt + SecInt

                                If tblfield.DataLength.HasValue Then
                                    PriInt = PriInt.PadLeft(tblfield.DataLength.Value, "0")
                                End If
                                drItem.Item(tblfield.BankField) = PriInt
                            ElseIf tblfield.IncludeDecimal = "No" Then
                                If tblfield.DataLength.HasValue Then
                                    PriInt = PriInt.PadLeft(tblfield.DataLength.Value, "0")
                                End If
                                drItem.Item(tblfield.BankField) = PriInt & tblfield.DecimalSeparator & SecInt
                            End If
                        Next
                End Select
            Next
            Return 0
        Catch ex As Exception
            Throw New Exception("Error on validating numeric data : " & ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Reads the four defaults outside the Try, so a missing field key surfaces as an unwrapped
    ''' lookup exception.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        RECP_H = TblBankFields("RECP (H)").DefaultValue.Trim
        PAY_TYPE = TblBankFields("PayType").DefaultValue.Trim
        PAY_MODE = TblBankFields("PayMode").DefaultValue.Trim
        RECP_T = TblBankFields("RECP (T)").DefaultValue.Trim

        Try
            Dim index As Integer = 0
            Dim totalInvAmt As Decimal
            Dim InvAmt As Decimal
            Dim grandTotalInvAmt As Decimal = 0

            ' The first pass only checks that every InvAmt parses as a Decimal, so a bad row
            ' aborts the method before any row has been changed.
            For Each dr As DataRow In _PreviewTable.Rows
                index += 1

                If dr("InvAmt") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", index, "InvAmt"))
                End If

                Dim strInvAmount As String = dr("InvAmt").ToString

                InvAmt = 0
                If Decimal.TryParse(strInvAmount, InvAmt) = False Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", index, "InvAmt"))
                End If

            Next

            index = 0
            grandTotalInvAmt = 0
            For Each dr As DataRow In _PreviewTable.Rows
                index += 1
                ' Invoice amount is always written as a positive value with a separate sign

                dr("RECP1.1") = "1"
                dr("RECP1.2") = "1"
                dr("RECP1.3") = index.ToString

                dr("RECP2.1") = "2"
                dr("RECP2.2") = "1"
                dr("RECP2.3") = index.ToString

                ' Amounts given in dollars are scaled to cents, so "12.34" becomes 1234. Otherwise
                ' the value is used as it stands.
                If _DataModel.IsAmountInDollars = True Then
                    InvAmt = Convert.ToDecimal(dr("InvAmt").ToString) * 100
                    totalInvAmt = CDec(InvAmt.ToString())
                Else
                    InvAmt = Convert.ToDecimal(dr("InvAmt").ToString)
                    totalInvAmt = CDec(InvAmt.ToString())
                End If

                If totalInvAmt >= 0 Then
                    dr("InvAmtSign") = "+"
                Else
                    dr("InvAmtSign") = "-"
                End If

                ' A non-zero amount is written as its absolute value, rounded to a whole number by
                ' the "#" pattern. A zero is written as 0 explicitly, because that pattern renders
                ' zero as an empty string.
                If dr("InvAmt") <> 0 Then
                    dr("InvAmt") = Math.Abs(totalInvAmt).ToString("#############")
                Else
                    dr("InvAmt") = 0
                End If

                ' Without consolidation, the per-row total equals the row's own amount. A zero
                ' total is stored here as an empty string and only becomes zeros when FormatOutput
                ' pads it.
                dr("TotInvAmt") = Math.Abs(totalInvAmt).ToString("#############")
                If totalInvAmt >= 0 Then
                    dr("TotInvAmtSign") = "+"
                Else
                    dr("TotInvAmtSign") = "-"
                End If

                ' The grand total is summed from the already formatted whole-number amounts and
                ' their signs. For example, 10.00 and -2.50 in dollars give +1000 and -250, a
                ' total of 750 with sign "+".
                If dr("InvAmtSign").ToString = "-" Then
                    grandTotalInvAmt -= Convert.ToDecimal(dr("InvAmt").ToString)
                ElseIf dr("InvAmtSign").ToString = "+" Then
                    grandTotalInvAmt += Convert.ToDecimal(dr("InvAmt").ToString)
                End If
            Next

            ' GrandNo is the number of rows. The grand values go into row 0 because header and
            ' trailer fields are read only from that row, so an empty table fails here.
            _PreviewTable.Rows(0)("GrandNo") = index.ToString
            If grandTotalInvAmt >= 0 Then
                _PreviewTable.Rows(0)("GrandAmtSign") = "+"
            Else
                _PreviewTable.Rows(0)("GrandAmtSign") = "-"
            End If
            _PreviewTable.Rows(0)("GrandAmt") = Math.Abs(grandTotalInvAmt).ToString("#############")

        Catch ex1 As MagicException
            ' A MagicException is rethrown with the same message, and any other exception is
            ' wrapped with a generation prefix.
            Throw New MagicException(ex1.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Pads every output cell to its field's DataLength: numeric-style fields get leading zeros and
    ''' text fields get trailing spaces. PadLeft and PadRight never shorten a value, so over-long
    ''' values survive for the validation steps to report.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim strvenName() As String = New String(1) {}

        ' Header and trailer values exist only in row 0, and a blank value there takes the default
        ' captured by GenerateOutputFormat or Validate.
        If IsNothingOrEmptyString(_PreviewTable.Rows(0)("RECP (H)").ToString) Then _PreviewTable.Rows(0)("RECP (H)") = RECP_H
        _PreviewTable.Rows(0)("RECP (H)") = _PreviewTable.Rows(0)("RECP (H)").ToString.Trim.PadLeft(TblBankFields("RECP (H)").DataLength.Value, "0")

        _PreviewTable.Rows(0)("ACNO") = _PreviewTable.Rows(0)("ACNO").ToString.Trim.PadLeft(TblBankFields("ACNO").DataLength.Value, "0")

        _PreviewTable.Rows(0)("Name") = _PreviewTable.Rows(0)("Name").ToString.PadRight(TblBankFields("Name").DataLength.Value, " ")

        If IsNothingOrEmptyString(_PreviewTable.Rows(0)("PayType").ToString) Then _PreviewTable.Rows(0)("PayType") = PAY_TYPE
        _PreviewTable.Rows(0)("PayType") = _PreviewTable.Rows(0)("PayType").ToString.PadRight(TblBankFields("PayType").DataLength.Value, " ")

        _PreviewTable.Rows(0)("GrandNo") = _PreviewTable.Rows(0)("GrandNo").ToString.Trim.PadLeft(TblBankFields("GrandNo").DataLength.Value, "0")

        _PreviewTable.Rows(0)("GrandAmt") = _PreviewTable.Rows(0)("GrandAmt").ToString.Trim.PadLeft(TblBankFields("GrandAmt").DataLength.Value, "0")

        ' When PayDate matches the field's DateFormat, hyphens are inserted after the first four
        ' and the next two characters, so a YYYYMMDD value becomes YYYY-MM-DD. This assumes the
        ' year comes first and the value has at least eight characters.
        If IsDateDataType(_PreviewTable.Rows(0)("PayDate").ToString, TblBankFields("PayDate").DateFormat, False) Then
            _PreviewTable.Rows(0)("PayDate") = _PreviewTable.Rows(0)("PayDate").ToString.Substring(0, 4) & "-" & _
                _PreviewTable.Rows(0)("PayDate").ToString.Substring(4, 2) & "-" & _
                _PreviewTable.Rows(0)("PayDate").ToString.Substring(6, 2)
        End If

        For Each dr As DataRow In _PreviewTable.Rows


            dr("RECP1.2") = dr("RECP1.2").ToString.Trim.PadLeft(TblBankFields("RECP1.2").DataLength.Value, "0")
            dr("RECP1.3") = dr("RECP1.3").ToString.Trim.PadLeft(TblBankFields("RECP1.3").DataLength.Value, "0")

            ' A blank PayMode takes the default before it is padded.
            If IsNothingOrEmptyString(dr("PayMode").ToString) Then dr("PayMode") = PAY_MODE
            dr("PayMode") = dr("PayMode").ToString.PadRight(TblBankFields("PayMode").DataLength.Value, " ")

            dr("TotInvAmt") = dr("TotInvAmt").ToString.Trim.PadLeft(TblBankFields("TotInvAmt").DataLength.Value, "0")

            dr("VenCode") = dr("VenCode").ToString.PadRight(TblBankFields("VenCode").DataLength.Value, " ")

            dr("DocNum") = dr("DocNum").ToString.PadRight(TblBankFields("DocNum").DataLength.Value, " ")

            dr("VenName1") = dr("VenName1").ToString.PadRight(TblBankFields("VenName1").DataLength.Value, " ")

            dr("VenName2") = dr("VenName2").ToString.PadRight(TblBankFields("VenName2").DataLength.Value, " ")

            dr("VenAdd1") = dr("VenAdd1").ToString.PadRight(TblBankFields("VenAdd1").DataLength.Value, " ")
            dr("VenAdd2") = dr("VenAdd2").ToString.PadRight(TblBankFields("VenAdd2").DataLength.Value, " ")
            dr("VenAdd3") = dr("VenAdd3").ToString.PadRight(TblBankFields("VenAdd3").DataLength.Value, " ")
            dr("VenAdd4") = dr("VenAdd4").ToString.PadRight(TblBankFields("VenAdd4").DataLength.Value, " ")

            dr("RECP2.2") = dr("RECP2.2").ToString.Trim.PadLeft(TblBankFields("RECP2.2").DataLength.Value, "0")
            dr("RECP2.3") = dr("RECP2.3").ToString.Trim.PadLeft(TblBankFields("RECP2.3").DataLength.Value, "0")

            dr("InvAmt") = dr("InvAmt").ToString.Trim.PadLeft(TblBankFields("InvAmt").DataLength.Value, "0")

            dr("InvNum") = dr("InvNum").ToString.PadRight(TblBankFields("InvNum").DataLength.Value, " ")

            ' VenName1 can only exceed its length here if it was already too long, because padding
            ' adds nothing to such a value. The overflow words then replace VenName2, and the
            ' split parts are not re-padded.
            If dr("VenName1").ToString.Length > TblBankFields("VenName1").DataLength.Value Then
                strvenName = SplitVenName(dr("VenName1").ToString, TblBankFields("VenName1").DataLength.Value)
                dr("VenName1") = strvenName(0)
                dr("VenName2") = strvenName(1)
            End If
        Next

        ' The trailer value is filled and padded last, again only in row 0.
        If IsNothingOrEmptyString(_PreviewTable.Rows(0)("RECP (T)").ToString) Then _PreviewTable.Rows(0)("RECP (T)") = RECP_T
        _PreviewTable.Rows(0)("RECP (T)") = _PreviewTable.Rows(0)("RECP (T)").ToString.Trim.PadLeft(TblBankFields("RECP (T)").DataLength.Value, "0")

    End Sub

    ''' <summary>
    ''' Writes the same ValueDate into every row's PayDate, using the field's DateFormat with D and
    ''' Y lowercased into .NET custom specifiers. For example, "YYYY-MM-DD" becomes "yyyy-MM-dd",
    ''' and MM stays as month. The date is formatted with the enUSCulture object.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                dr("PayDate") = ValueDate.ToString(TblBankFields("PayDate").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch ex1 As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex1.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Concatenates the row-0 values of every Header field, in the order TblBankFields enumerates
    ''' them, into _Header. An over-long value is reported but still appended, so the header line
    ''' grows longer.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Try
            _Header = String.Empty
            For Each tblfield As MapBankField In TblBankFields.Values
                If tblfield.Header = True Then
                    If _PreviewTable.Rows(0)(tblfield.BankField).ToString.Length > TblBankFields(tblfield.BankField).DataLength.Value Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = tblfield.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(tblfield.BankField).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", tblfield.BankField, TblBankFields(tblfield.BankField).DataLength.Value)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True
                    End If

                    _Header &= _PreviewTable.Rows(0)(tblfield.BankField).ToString
                End If
            Next
        Catch ex1 As Exception
            Throw New Exception("Error on generating Header record : " & ex1.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds _Trailer exactly as GenerateHeader builds _Header, but from fields flagged as
    ''' Trailer.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()
        Try
            _Trailer = String.Empty
            For Each tblfield As MapBankField In TblBankFields.Values
                If tblfield.Trailer = True Then
                    If _PreviewTable.Rows(0)(tblfield.BankField).ToString.Length > TblBankFields(tblfield.BankField).DataLength.Value Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = tblfield.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns(tblfield.BankField).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", tblfield.BankField, TblBankFields(tblfield.BankField).DataLength.Value)
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True
                    End If

                    _Trailer &= _PreviewTable.Rows(0)(tblfield.BankField).ToString
                End If
            Next
        Catch ex1 As Exception
            Throw New Exception("Error on generating Trailer record : " & ex1.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a FileFormatError for each rule a row breaks. The header and trailer rules run only on
    ''' the first row, and the detail rules run on every row. All rules except the TotInvAmt
    ''' zero-or-negative check also set _ErrorAtMandatoryField. Any exception is wrapped with a
    ''' validation prefix.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim recordIndex As Integer = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                If recordIndex = 0 Then
                    ' A fixed header value is checked only when both the cell and the field's
                    ' default are non-empty. It must equal the first comma-separated default,
                    ' ignoring case.
                    If (dr("RECP (H)").ToString <> String.Empty) AndAlso IsNothingOrEmptyString(TblBankFields("RECP (H)").DefaultValue) = False Then
                        Dim defaultValues() As String = TblBankFields("RECP (H)").DefaultValue.Split(New Char() {CChar(",")})
                        RECP_H = defaultValues(0)

                        If dr("RECP (H)").ToString.Equals(RECP_H, StringComparison.InvariantCultureIgnoreCase) = False Then
                            Dim err As New FileFormatError
                            With err
                                .ColumnName = "RECP (H)"
                                .ColumnOrdinalNo = _PreviewTable.Columns("RECP (H)").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030140"), "Header", "", "RECP (H)", RECP_H)
                                .RecordNo = recordIndex
                            End With
                            _ValidationErrors.Add(err)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                    If (dr("PayType").ToString <> String.Empty) AndAlso IsNothingOrEmptyString(TblBankFields("PayType").DefaultValue) = False Then
                        Dim defaultValues() As String = TblBankFields("PayType").DefaultValue.Split(New Char() {CChar(",")})
                        PAY_TYPE = defaultValues(0)

                        ' TrimEnd strips the trailing spaces that FormatOutput pads PayType with,
                        ' before comparing it to the default.
                        If dr("PayType").ToString.TrimEnd.Equals(PAY_TYPE, StringComparison.InvariantCultureIgnoreCase) = False Then
                            Dim err As New FileFormatError
                            With err
                                .ColumnName = "PayType"
                                .ColumnOrdinalNo = _PreviewTable.Columns("PayType").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030140"), "Header", "", "PayType", PAY_TYPE)
                                .RecordNo = recordIndex
                            End With
                            _ValidationErrors.Add(err)
                            _ErrorAtMandatoryField = True
                        End If

                    End If

                    ' A blank account number is allowed; a filled one must be numeric
                    If Not (dr("ACNO").ToString.Trim = String.Empty) _
                    And Not (IsNumeric(dr("ACNO").ToString.Trim)) Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = "ACNO"
                            .ColumnOrdinalNo = _PreviewTable.Columns("ACNO").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020010"), "Header", "", "ACNO")
                            .RecordNo = recordIndex
                        End With
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True
                    End If


                    ' PayDate must be a valid date in the correct format
                    Dim PayDateVPS As DateTime
                    ' The first test is DateTime.TryParse with the current culture. On success it
                    ' also fills PayDateVPS, which the weekend test below reads.
                    If Not DateTime.TryParse(dr("PayDate"), PayDateVPS) Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = "PayDate"
                            .ColumnOrdinalNo = _PreviewTable.Columns("PayDate").Ordinal + 1
                            .Description = "Header" & vbTab & "Field : Pay Date must be a valid date."
                            .RecordNo = 0
                        End With
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True
                    End If

                    ' The second test requires the fixed YYYY-MM-DD layout. Only when that passes
                    ' are the future-date and weekend rules applied.
                    If Not IsDateDataType(dr("PayDate").ToString, "YYYY-MM-DD", False) Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = "PayDate"
                            .ColumnOrdinalNo = _PreviewTable.Columns("PayDate").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030060"), "Header", "", "PayDate", TblBankFields("PayDate").DateFormat)
                            .RecordNo = recordIndex
                        End With
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True

                    Else
                        ' Re-parses the hyphen-separated date into PayDateVPS. A date equal to or
                        ' earlier than today is rejected.
                        If IsDateDataType(dr("PayDate").ToString, "-", "YYYYMMDD", PayDateVPS, True) Then
                            If PayDateVPS <= Date.Today Then
                                Dim err As New FileFormatError
                                With err
                                    .ColumnName = "PayDate"
                                    .ColumnOrdinalNo = _PreviewTable.Columns("PayDate").Ordinal + 1
                                    .Description = String.Format(MsgReader.GetString("E09020020"), "Header", "", "PayDate")
                                    .RecordNo = recordIndex
                                End With
                                _ValidationErrors.Add(err)
                                _ErrorAtMandatoryField = True
                            End If
                        End If

                        ' With Sunday as the first day of the week, Weekday returns 1 for Sunday
                        ' and 7 for Saturday, so both weekend days are rejected.
                        If Weekday(PayDateVPS, FirstDayOfWeek.Sunday) = 1 Or Weekday(PayDateVPS, FirstDayOfWeek.Sunday) = 7 Then
                            Dim err As New FileFormatError
                            With err
                                .ColumnName = "PayDate"
                                .ColumnOrdinalNo = _PreviewTable.Columns("PayDate").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09020030"), "Header", "", "PayDate")
                                .RecordNo = recordIndex
                            End With
                            _ValidationErrors.Add(err)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                    If (dr("RECP (T)").ToString <> String.Empty) AndAlso IsNothingOrEmptyString(TblBankFields("RECP (T)").DefaultValue) = False Then
                        Dim defaultValues() As String = TblBankFields("RECP (T)").DefaultValue.Split(New Char() {CChar(",")})
                        RECP_T = defaultValues(0)

                        If dr("RECP (T)").ToString.Equals(RECP_T, StringComparison.InvariantCultureIgnoreCase) = False Then
                            Dim err As New FileFormatError
                            With err
                                .ColumnName = "RECP (T)"
                                .ColumnOrdinalNo = _PreviewTable.Columns("RECP (T)").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030140"), "Trailer", "", "RECP (T)", RECP_T)
                                .RecordNo = recordIndex
                            End With
                            _ValidationErrors.Add(err)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If

                ' PayMode is checked on every row, against the first comma-separated default,
                ' ignoring trailing spaces.
                If (dr("PayMode").ToString <> String.Empty) AndAlso IsNothingOrEmptyString(TblBankFields("PayMode").DefaultValue) = False Then
                    Dim defaultValues() As String = TblBankFields("PayMode").DefaultValue.Split(New Char() {CChar(",")})
                    PAY_MODE = defaultValues(0)

                    If dr("PayMode").ToString.TrimEnd.Equals(PAY_MODE, StringComparison.InvariantCultureIgnoreCase) = False Then
                        Dim err As New FileFormatError
                        With err
                            .ColumnName = "PayMode"
                            .ColumnOrdinalNo = _PreviewTable.Columns("PayMode").Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09030140"), "Record", recordIndex + 1, "PayMode", PAY_MODE)
                            .RecordNo = recordIndex + 1
                        End With
                        _ValidationErrors.Add(err)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Outside consolidation, a negative sign or a zero total is reported but does not
                ' set _ErrorAtMandatoryField. Val reads non-numeric text as 0, so such text is
                ' also reported.
                If IsConsolidated = False And _
                (dr("TotInvAmtSign").ToString.Trim = "-" _
                Or Val(dr("TotInvAmt").ToString) = 0) Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "TotInvAmt"
                        .ColumnOrdinalNo = _PreviewTable.Columns("TotInvAmt").Ordinal + 1
                        .Description = String.Format("{0}: {1} Field: '{2}' cannot be a zero or negative amount.", "Record", recordIndex + 1, "TotInvAmt")
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                End If

                ' VenAdd1 is required for delivery mode 0, 1 or 2
                If dr("VenAdd1").ToString.Trim = String.Empty And (dr("DeliveryMode").ToString.Trim = "0" Or dr("DeliveryMode").ToString.Trim = "1" Or dr("DeliveryMode").ToString.Trim = "2") Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "VenAdd1"
                        .ColumnOrdinalNo = _PreviewTable.Columns("VenAdd1").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020060"), "Record", recordIndex + 1, "VenAdd1")
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                ' The record counters are reported when their value is above 999. Val reads the
                ' leading digits, so "0012" counts as 12.
                If dr("RECP1.2").ToString.Trim <> String.Empty And Val(dr("RECP1.2").ToString) > 999 Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "RECP1.2"
                        .ColumnOrdinalNo = _PreviewTable.Columns("RECP1.2").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020040"), "Record", recordIndex + 1, "RECP1.2", "999")
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                If dr("RECP1.3").ToString.Trim <> String.Empty And Val(dr("RECP1.3").ToString) > 999 Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "RECP1.3"
                        .ColumnOrdinalNo = _PreviewTable.Columns("RECP1.3").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020040"), "Record", recordIndex + 1, "RECP1.3", "999")
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                ' DeliveryMode must equal one of the comma-separated defaults, ignoring case. The
                ' check is skipped when the cell or the default list is empty.
                If dr("DeliveryMode").ToString <> String.Empty Then
                    Dim defaultValues() As String = Nothing
                    If TblBankFields("DeliveryMode").DefaultValue.Length > 0 Then
                        Dim isValid As Boolean = False
                        defaultValues = TblBankFields("DeliveryMode").DefaultValue.Split(New Char() {CChar(",")})
                        For i As Integer = 0 To defaultValues.Length - 1
                            Dim defValue As String = defaultValues(i)
                            If dr("DeliveryMode").ToString.Equals(defValue, StringComparison.InvariantCultureIgnoreCase) = True Then
                                isValid = True
                                Exit For
                            End If
                        Next

                        If Not isValid Then
                            Dim err As New FileFormatError
                            With err
                                .ColumnName = "DeliveryMode"
                                .ColumnOrdinalNo = _PreviewTable.Columns("DeliveryMode").Ordinal + 1
                                .Description = String.Format(MsgReader.GetString("E09030100"), "Record", recordIndex + 1, "DeliveryMode")
                                .RecordNo = recordIndex + 1
                            End With
                            _ValidationErrors.Add(err)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                End If
                If dr("RECP2.2").ToString.Trim <> String.Empty And Val(dr("RECP2.2").ToString) > 999 Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "RECP2.2"
                        .ColumnOrdinalNo = _PreviewTable.Columns("RECP2.2").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020040"), "Record", recordIndex + 1, "RECP2.2", "999")
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                If dr("RECP2.3").ToString.Trim <> String.Empty And Val(dr("RECP2.3").ToString) > 999 Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "RECP2.3"
                        .ColumnOrdinalNo = _PreviewTable.Columns("RECP2.3").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020040"), "Record", recordIndex + 1, "RECP2.3", "999")
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                ' InvAmt and TotInvAmt are length-checked here for every row, even though
                ' ValidateDataLength may already cover them.
                If dr("InvAmt").ToString.Trim <> String.Empty And dr("InvAmt").ToString.Length > TblBankFields("InvAmt").DataLength.Value Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "InvAmt"
                        .ColumnOrdinalNo = _PreviewTable.Columns("InvAmt").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020050"), "Record", recordIndex + 1, "InvAmt", TblBankFields("InvAmt").DataLength.Value)
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                If dr("TotInvAmt").ToString.Trim <> String.Empty And dr("TotInvAmt").ToString.Length > TblBankFields("TotInvAmt").DataLength.Value Then
                    Dim err As New FileFormatError
                    With err
                        .ColumnName = "TotInvAmt"
                        .ColumnOrdinalNo = _PreviewTable.Columns("TotInvAmt").Ordinal + 1
                        .Description = String.Format(MsgReader.GetString("E09020050"), "Record", recordIndex + 1, "TotInvAmt", TblBankFields("TotInvAmt").DataLength.Value)
                        .RecordNo = recordIndex + 1
                    End With
                    _ValidationErrors.Add(err)
                    _ErrorAtMandatoryField = True
                End If

                ' The pattern matches any single character that is not an ASCII letter, a digit,
                ' whitespace or one of the listed punctuation marks. An accented letter therefore
                ' fails a field.
                Dim BadCharacter As String = "[^0-9A-Za-z\s" & Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") & "\-\=\]]"
                Dim bc As New Regex(BadCharacter, RegexOptions.Compiled)
                ' Every mapped field except "Consolidate Field" is scanned, but blank cells are
                ' skipped.
                For Each strField As String In TblBankFields.Keys
                    If Not strField.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                        If dr(strField).ToString.Trim.Length > 0 Then
                            If bc.IsMatch(dr(strField).ToString) Then
                                Dim err As New FileFormatError
                                With err
                                    .ColumnName = strField
                                    .ColumnOrdinalNo = _PreviewTable.Columns(strField).Ordinal + 1
                                    .Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", recordIndex + 1, strField)
                                    .RecordNo = recordIndex + 1
                                End With
                                _ValidationErrors.Add(err)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next

                recordIndex += 1
            Next
        Catch ex1 As Exception
            Throw New Exception("Error on validating records : " & ex1.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the header line, then one text block per row, then the trailer, and returns whatever
    ''' SaveTextToFile returns. The master template must be exactly MasterTemplateFixed; a derived
    ''' type is also rejected.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean

        Dim strOutput As String = String.Empty
        Dim strRecord As String = String.Empty
        Dim recIndex As Integer = 0
        Try

            Dim ms As MasterTemplate.MasterTemplateFixed
            If _objMaster.GetType() Is GetType(MasterTemplate.MasterTemplateFixed) Then
                ms = CType(_objMaster, MasterTemplate.MasterTemplateFixed)
            Else
                Throw New Exception("Invalid Master Template")
            End If

            If Header <> String.Empty Then
                strOutput &= Header & vbCrLf
            End If

            ' Rows that share a RECP2.3 value form one group. The first row of a group writes its
            ' leading columns as one line and the rest as a second line, while later rows of the
            ' group write only the later columns. The comparison is plain string equality, so
            ' "001" and "1" count as different groups.
            Dim curRECP_2_3 As String = String.Empty
            Dim doneRECP_2_3 As Boolean = False
            Dim specialCondition As Boolean = False
            Dim colnum As Integer
            For Each dr As DataRow In _PreviewTable.Rows

                strRecord = ""
                colnum = 0
                doneRECP_2_3 = False
                ' For the first row, the group value is recorded and the row is written in full.
                ' Each later row is compared with the previous row's value, so a group is only
                ' recognised when its rows are adjacent.
                If specialCondition Then
                    If curRECP_2_3 = dr("RECP2.3").ToString Then
                        doneRECP_2_3 = True
                    Else
                        curRECP_2_3 = dr("RECP2.3").ToString
                        doneRECP_2_3 = False
                    End If
                Else
                    specialCondition = True
                    curRECP_2_3 = dr("RECP2.3").ToString
                End If

                For Each field As String In TblBankFields.Keys
                    ' Fields whose Detail is "No" write nothing, but colnum still counts them, so
                    ' the split falls after the 23rd key in TblBankFields order, whatever its
                    ' Detail.
                    If TblBankFields(field).Detail.ToUpper() <> "NO" Then

                        If doneRECP_2_3 = False Then
                            ' Number and Currency cells are written as they are, relying on
                            ' FormatOutput's zero-padding. Text cells are padded again to
                            ' DataLength.
                            If TblBankFields(field).DataType = "Number" Or TblBankFields(field).DataType = "Currency" Then
                                strRecord &= dr(field).ToString
                            Else
                                strRecord &= dr(field).ToString.PadRight(TblBankFields(field).DataLength.Value, " ")
                            End If
                            If colnum = 22 Then ' 23 columns for DTL (RECP2 detail) 
                                doneRECP_2_3 = True
                                strRecord &= vbCrLf
                            End If
                        Else
                            ' "Consolidate Field" is never written after the split column, but it
                            ' would be written before it in a full row.
                            If colnum > 22 Then 'after last column of RECP2 detail - have inserted extra vbcrlf
                                If Not field.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                                    If TblBankFields(field).DataType = "Number" Or TblBankFields(field).DataType = "Currency" Then
                                        strRecord &= dr(field).ToString
                                    Else
                                        strRecord &= dr(field).ToString.PadRight(TblBankFields(field).DataLength.Value, " ")
                                    End If
                                End If
                            End If
                        End If
                    End If

                    colnum += 1

                Next

                ' Rows are separated by CRLF when the template's NewLine is set, or otherwise by
                ' its DelimiterCharacter. No separator follows the last row.
                If ms.NewLine Then
                    If recIndex < (_PreviewTable.Rows.Count - 1) Then
                        strOutput &= strRecord + vbCrLf
                    Else
                        strOutput &= strRecord
                    End If
                Else
                    If recIndex < (_PreviewTable.Rows.Count - 1) Then
                        strOutput &= strRecord + ms.DelimiterCharacter
                    Else
                        strOutput &= strRecord
                    End If
                End If
                recIndex += 1
            Next

            ' The trailer is written on its own line only when it is non-empty.
            If Trailer <> String.Empty Then
                strOutput &= vbCrLf & Trailer
            End If

            Return SaveTextToFile(strOutput, _outputFile)
        Catch ex As Exception
            Throw New Exception("Error on file Generation : " & ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Groups rows that have equal values in every group-by column and numbers each group as one
    ''' RECP1 record with RECP2 detail records. It totals each group, prefixes reference fields with
    ''' append text, sorts by group and position, then rebuilds the header, the trailer, the
    ''' formatting and all the validations.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))

        ' With no group-by columns, the method returns without changing anything.
        If GroupByFields.Count = 0 Then
            Exit Sub
        End If

        ' A blank PaymentOption is treated as "+" for the sign handling below.
        If PaymentOption.Trim() = String.Empty Then
            PaymentOption = "+"
        End If

        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        Dim arrField() As String
        Dim arrField2(,) As String

        ' Consolidate field only
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") = True Then
            'Will check if All consolidated field has no data.
            Dim BlnHasData As Boolean = False
            For Each dr As DataRow In _PreviewTable.Rows
                If dr("Consolidate Field").ToString.Trim <> String.Empty Then
                    BlnHasData = True
                    Exit For
                End If
            Next
            If BlnHasData = False Then
                IsConsolidated = False
                Exit Sub
            End If
        End If

        ' arrField holds one slot per group-by name. arrField2 holds one row per reference field,
        ' with the append text in column 0 and the field name in column 1. With no reference
        ' fields it keeps a single blank row, which every later loop skips.
        arrField = New String(CInt(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))) {}

        arrField2 = New String(CInt(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1)), 1) {}
        arrField2(0, 0) = ""
        arrField2(0, 1) = ""

        For ii As Integer = 0 To GroupByFields.Count - 1
            arrField(ii) = GroupByFields(ii)
        Next
        For ii As Integer = 0 To ReferenceFields.Count - 1
            ' A reference field without a matching append-text entry gets an empty prefix.
            If ii < AppendText.Count Then
                arrField2(ii, 0) = AppendText(ii)
            Else
                arrField2(ii, 0) = ""
            End If
            arrField2(ii, 1) = ReferenceFields(ii)
        Next


        ' tmpfield holds seven slots for the working prefix-plus-value string, indexed like the
        ' rows of arrField2.
        Dim tmpfield(6) As String
        Try
            Dim index1 As Integer = 0
            ' Every InvAmt must parse as a Decimal before any row is changed, so a bad row aborts
            ' with the table untouched.
            For Each DataRow As DataRow In _PreviewTable.Rows
                index1 += 1

                If DataRow("InvAmt") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", index1, "InvAmt"))
                End If

                Dim strInvAmount As String = DataRow("InvAmt").ToString
                Dim InvAmount As Decimal

                InvAmount = 0
                If Decimal.TryParse(strInvAmount, InvAmount) = False Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", index1, "InvAmt"))
                End If

            Next
            ' Each group-by name is replaced by the TblBankFields key that matches it
            ' case-insensitively, and every name must then be an exact key. A blank name is left
            ' as it is, so it fails the key check.
            For ii As Integer = 0 To arrField.GetUpperBound(0)
                If arrField(ii).Trim.Length <> 0 Then
                    For Each strKey As String In TblBankFields.Keys
                        If strKey.ToUpper() = arrField(ii).ToUpper() Then
                            arrField(ii) = strKey
                        End If
                    Next
                End If
            Next
            For Each str As String In arrField
                If Not TblBankFields.ContainsKey(str) Then
                    Throw New Exception("Group by field not defined in Master Template")
                End If
            Next
            For ii As Integer = 0 To arrField2.GetUpperBound(0)
                ' A reference column with a consolidated field overrides a blank one
                If arrField2(ii, 1).Trim.Length <> 0 Then
                    For Each strKey As String In TblBankFields.Keys
                        If strKey.ToUpper() = arrField2(ii, 1).ToUpper() Then
                            arrField2(ii, 1) = strKey
                        End If
                    Next
                End If
            Next
            ' Reference names are resolved the same way, but blank ones are allowed.
            For index As Integer = 0 To arrField2.GetUpperBound(0)
                If arrField2(index, 1).Trim.Length <> 0 AndAlso Not TblBankFields.ContainsKey(arrField2(index, 1).ToString) Then
                    Throw New Exception("Reference field not defined in Master Template")
                End If
            Next

            Dim RecCtr As Integer = 0
            Dim RecCtr2 As Integer = 0
            Dim strFilter As String
            Dim DV As DataView = _PreviewTable.DefaultView
            Dim RECP1_2_temp As Integer
            Dim RECP2_3_temp As Integer
            DV.AllowEdit = True
            Dim TotalInvAmt As Decimal = 0
            Dim GrandTotalInvAmt As Decimal = 0

            ' A temporary IsConsolidated flag marks rows that already belong to a processed group,
            ' so each group is built once, from its first row in table order.
            _PreviewTable.Columns.Add(New DataColumn("IsConsolidated", GetType(Boolean)))
            _PreviewTable.Columns("IsConsolidated").ReadOnly = False
            For Each DataRow As DataRow In _PreviewTable.Rows
                DataRow("IsConsolidated") = False
            Next

            For Each DataRow As DataRow In _PreviewTable.Rows
                'check if row already been consolidated
                If DataRow("IsConsolidated") Then
                    Continue For
                End If

                strFilter = "1=1"
                For Each field As String In arrField
                    'get distinct values of GroupBy fields in PreviewTable
                    If Not IsNothingOrEmptyString(field) Then
                        ' Builds a RowFilter like "VenCode = 'ABC' AND DocNum = '12'". The names
                        ' and values are escaped, and the values are uppercased, so rows match
                        ' regardless of case only while the table compares strings
                        ' case-insensitively.
                        strFilter = String.Format("{0} AND {1} = '{2}'", strFilter, EscapeSpecialCharsForColumnName(field), EscapeSingleQuote(DataRow(field).ToString.ToUpper))
                    End If
                Next

                ' Removes the "1=1" seed. If no group-by column was non-blank, the filter ends up
                ' empty and the row is skipped.
                strFilter = strFilter.Replace("1=1 AND ", "")
                strFilter = strFilter.Replace("1=1", "")

                If strFilter = "" Then
                    Continue For
                End If
                DV.RowFilter = String.Empty
                DV.RowFilter = strFilter

                ' RECP1.2 becomes the group size and RECP1.3 the group number. RECP2.2 becomes the
                ' row's position in the group, and RECP2.3 repeats the group number. For example,
                ' a second group of three rows gets positions 1 to 3 under group number 2.
                RECP1_2_temp = DV.Count
                RecCtr += 1
                RecCtr2 = 0

                RECP2_3_temp = RecCtr
                TotalInvAmt = 0

                For Each DRV As DataRowView In DV

                    RecCtr2 += 1

                    DRV.BeginEdit()

                    DRV("RECP1.1") = "1"
                    DRV("RECP1.2") = RECP1_2_temp.ToString.PadLeft(TblBankFields("RECP1.2").DataLength.Value, "0")
                    DRV("RECP1.3") = RecCtr.ToString.PadLeft(TblBankFields("RECP1.3").DataLength.Value, "0")

                    DRV("RECP2.1") = "2"
                    DRV("RECP2.2") = RecCtr2.ToString.PadLeft(TblBankFields("RECP2.2").DataLength.Value, "0")
                    DRV("RECP2.3") = RECP2_3_temp.ToString.PadLeft(TblBankFields("RECP2.3").DataLength.Value, "0")

                    ' start each reference field with its append text
                    For index As Integer = 0 To arrField2.GetUpperBound(0)
                        If arrField2(index, 1).Trim.Length <> 0 Then
                            tmpfield(index) = arrField2(index, 0).ToString
                        End If
                    Next

                    ' The sign is inverted when IsNegativePaymentOption is True with PaymentOption
                    ' "+", or False with PaymentOption "-". In every other combination it is left
                    ' as it is.
                    If DRV("InvAmt").ToString <> "" Then
                        DRV("InvAmt") = Convert.ToDecimal(DRV("InvAmt").ToString)
                        'If the chk consolidate field has P for positive and N for negative, taking note of the default +/- payment option
                        If IsNegativePaymentOption = True And PaymentOption = "+" Then
                            If DRV("InvAmtSign").ToString = "+" Then
                                DRV("InvAmtSign") = "-"
                            ElseIf DRV("InvAmtSign").ToString = "-" Then
                                DRV("InvAmtSign") = "+"
                            End If
                        End If

                        If IsNegativePaymentOption = False And PaymentOption = "-" Then
                            If DRV("InvAmtSign").ToString = "+" Then
                                DRV("InvAmtSign") = "-"
                            ElseIf DRV("InvAmtSign").ToString = "-" Then
                                DRV("InvAmtSign") = "+"
                            End If
                        End If
                    End If

                    ' The amount becomes its absolute value, rounded to a whole number, and is
                    ' then zero-padded. The explicit 0 avoids the empty string that the "#"
                    ' pattern gives for zero.
                    If DRV("InvAmt") <> 0 Then
                        DRV("InvAmt") = Math.Abs(Convert.ToDecimal(DRV("InvAmt").ToString)).ToString("#############")
                    Else
                        DRV("InvAmt") = 0
                    End If

                    DRV("InvAmt") = DRV("InvAmt").ToString.PadLeft(TblBankFields("InvAmt").DataLength.Value, "0")

                    ' Each padded amount is added to the group total and the grand total according
                    ' to its sign. A row whose sign is neither "+" nor "-" adds nothing.
                    If DRV("InvAmtSign").ToString = "-" Then
                        TotalInvAmt -= Convert.ToDecimal(DRV("InvAmt").ToString)
                        GrandTotalInvAmt -= Convert.ToDecimal(DRV("InvAmt").ToString)
                    ElseIf DRV("InvAmtSign").ToString = "+" Then

                        TotalInvAmt += Convert.ToDecimal(DRV("InvAmt").ToString)

                        GrandTotalInvAmt += Convert.ToDecimal(DRV("InvAmt").ToString)
                    End If

                    For index As Integer = 0 To arrField2.GetUpperBound(0)
                        If arrField2(index, 1).Trim.Length <> 0 Then
                            ' The prefix is joined to the row's current value and written back.
                            ' For example, append text "INV:" and InvNum "123" give "INV:123".
                            tmpfield(index) = tmpfield(index) & DRV(arrField2(index, 1).ToString)
                            DRV(arrField2(index, 1).ToString) = tmpfield(index)
                        End If
                    Next

                    DRV("IsConsolidated") = True
                    DRV.EndEdit()
                Next

                ' A second pass over the same filtered view gives every row of the group the
                ' group's absolute total and sign. For example, +500 and -200 give "+" and 300,
                ' zero-padded.
                For Each DRV As DataRowView In DV

                    DRV.BeginEdit()

                    DRV("TotInvAmt") = TotalInvAmt

                    If TotalInvAmt >= 0 Then
                        DRV("TotInvAmtSign") = "+"
                    Else
                        DRV("TotInvAmtSign") = "-"
                    End If

                    DRV("TotInvAmt") = Math.Abs(TotalInvAmt).ToString("#############").PadLeft(TblBankFields("TotInvAmt").DataLength.Value, "0")

                    DRV.EndEdit()

                Next

                DV.RowFilter = String.Empty

            Next

            _PreviewTable.DefaultView.RowFilter = String.Empty

            ' GrandNo counts groups, not rows, and the grand sign and amount go into row 0 for the
            ' header and trailer.
            _PreviewTable.Rows(0)("GrandNo") = RecCtr.ToString.PadLeft(TblBankFields("GrandNo").DataLength.Value, "0")

            If GrandTotalInvAmt >= 0 Then
                _PreviewTable.Rows(0)("GrandAmtSign") = "+"
            Else
                _PreviewTable.Rows(0)("GrandAmtSign") = "-"
            End If

            _PreviewTable.Rows(0)("GrandAmt") = Math.Abs(GrandTotalInvAmt).ToString.PadLeft(TblBankFields("GrandAmt").DataLength.Value, "0")


            'SORT THE DATATABLE DEFAULTVIEW
            _PreviewTable.DefaultView.RowFilter = String.Empty
            ' Integer copies of RECP2.3 and RECP2.2 make the sort numeric. ToTable then copies the
            ' rows in group and position order, so GenerateFile sees each group's rows next to
            ' each other.
            _PreviewTable.Columns.Add(New DataColumn("RECP23", GetType(Integer)))
            _PreviewTable.Columns.Add(New DataColumn("RECP22", GetType(Integer)))
            _PreviewTable.Columns("RECP23").Expression = "Convert([RECP2.3], 'System.Int32')"
            _PreviewTable.Columns("RECP22").Expression = "Convert([RECP2.2], 'System.Int32')"
            Dim DV2 As DataView = _PreviewTable.DefaultView
            DV2.Sort = "RECP23 ASC, RECP22 ASC"
            Dim MyDataView As DataTable = DV2.ToTable
            MyDataView.Columns.Remove("RECP22")
            MyDataView.Columns.Remove("RECP23")
            MyDataView.Columns.Remove("IsConsolidated")
            _PreviewTable = MyDataView
            MyDataView.Dispose()

            ' Earlier errors are cleared because every check reruns on the regrouped table. Here
            ' the header and trailer are built from row 0 before FormatOutput pads it.
            ValidationErrors.Clear()

            GenerateHeader()
            GenerateTrailer()
            FormatOutput()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()
            ' Both counts are set to the row count, because consolidation keeps every row and only
            ' renumbers them.
            _totalRecordCount = _PreviewTable.Rows.Count
            _consolidatedRecordCount = _PreviewTable.Rows.Count

        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
        Finally
            ' Removes the temporary flag column if it is still present, for example when an
            ' exception happens before the table is replaced.
            If (_PreviewTable.Columns.Contains("IsConsolidated")) Then
                _PreviewTable.Columns.Remove("IsConsolidated")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Checks every row's total: a negative sign or a zero (Val reads non-numeric text as 0) is
    ''' added as an error when consolidated, but outside consolidation it only sets the flag. A
    ''' TotInvAmt longer than its field also sets the flag.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim RecIndex As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Me.IsConsolidated Then
                If dr("TotInvAmtSign").ToString.Trim = "-" Or Val(dr("TotInvAmt").ToString) = 0 Then
                    AddValidationError("TotInvAmt", _PreviewTable.Columns("TotInvAmt").Ordinal + 1, _
                        String.Format(MsgReader.GetString("E09050082"), "Record", RecIndex + 1, "TotInvAmt"), RecIndex + 1, True)
                End If
            Else
                If dr("TotInvAmtSign").ToString.Trim = "-" Or Val(dr("TotInvAmt").ToString) = 0 Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            If dr("TotInvAmt").ToString.Length > TblBankFields("TotInvAmt").DataLength.Value Then
                _ErrorAtMandatoryField = True
            End If
            RecIndex += 1
        Next
    End Sub

#Region "Private Members for VPS Format"
    ''' <summary>
    ''' Holds one vendor's code and two name lines. As a structure, it is compared field by field
    ''' when GetVendorList looks for duplicates.
    ''' </summary>
    Private Structure Vendor
        Dim venCode As String
        Dim venName1 As String
        Dim venName2 As String
    End Structure

    ''' <summary>
    ''' Collects the distinct vendors in row order. ArrayList.IndexOf compares boxed structures by
    ''' their field values, so only one entry is kept for each identical code-and-names combination.
    ''' </summary>
    Private Function GetVendorList() As ArrayList
        Dim list As ArrayList = New ArrayList
        Dim ven As Vendor
        Dim strvenName() As String = New String(1) {}
        For Each dr As DataRow In _PreviewTable.Rows
            ven.venCode = String.Empty
            ven.venName1 = String.Empty
            ven.venName2 = String.Empty

            ven.venCode = dr("VenCode").ToString

            ' An over-long VenName1 is split and also written back into the row, so this method
            ' changes the table as well as reading it.
            If dr("VenName1").ToString.Length > TblBankFields("VenName1").DataLength.Value Then
                strvenName = SplitVenName(dr("VenName1").ToString, TblBankFields("VenName1").DataLength.Value)
                ven.venName1 = strvenName(0)
                ven.venName2 = strvenName(1)

                dr("VenName1") = strvenName(0)
                dr("VenName2") = strvenName(1)
            Else
                ven.venName1 = dr("VenName1").ToString
                If Not dr("VenName2").ToString = String.Empty Then
                    ven.venName2 = dr("VenName2").ToString
                End If
            End If

            If list.IndexOf(ven) = -1 Then
                list.Add(ven)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Splits a name on single spaces and fills the first line greedily with whole words up to
    ''' StringLength. The first word that would overflow, and every word after it, go to the second
    ''' line, which has no length limit. For example, "ALPHA BETA GAMMA" with limit 10 gives "ALPHA
    ''' BETA" and "GAMMA".
    ''' </summary>
    Private Function SplitVenName(ByVal VenName As String, ByVal StringLength As Integer) As Array
        Dim venForPS() As String = VenName.Split(New Char() {CChar(" ")})

        Dim newVen(1) As String
        newVen(0) = String.Empty
        newVen(1) = String.Empty

        Dim index As Integer = venForPS.Length
        For i As Integer = 0 To venForPS.Length - 1
            ' A word longer than the limit by itself ends the first line. If it is the first word,
            ' the first line stays empty and the whole name goes to the second line.
            If venForPS(i).Length <= StringLength Then
                If newVen(0) = String.Empty Then
                    newVen(0) = venForPS(i)
                Else
                    If (newVen(0) & " " & venForPS(i)).Length <= StringLength Then
                        newVen(0) = newVen(0) & " " & venForPS(i)
                    Else
                        index = i
                        Exit For
                    End If
                End If
            Else
                index = i
                Exit For
            End If
        Next

        ' index starts at the word count, so when every word fits, this loop does nothing and the
        ' second line stays empty.
        For i As Integer = index To venForPS.Length - 1
            If newVen(1) = String.Empty Then
                newVen(1) = venForPS(i)
            Else
                newVen(1) = newVen(1) & " " & venForPS(i)
            End If
        Next

        Return newVen

    End Function

#End Region
End Class
