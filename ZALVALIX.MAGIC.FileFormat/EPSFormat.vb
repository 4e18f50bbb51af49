' Turns the shared _PreviewTable of payment rows into a fixed-width text file. The file has one
' header line, one line per detail row and one trailer line, and the header and trailer values are
' kept in the first row's columns. The conversion overrides stamp record types, scale amounts and
' sum them by transaction code into row 0's trailer totals, pad and reshape fields to their
' TblBankFields lengths, and build _Header and _Trailer from row 0. The validation overrides
' append FileFormatError entries to _ValidationErrors and also set _ErrorAtMandatoryField for the
' more serious ones. GenerateConsolidatedData groups and sums rows, swaps the grouped table into
' _PreviewTable, then reruns formatting, header, trailer and every validation in that order;
' GenerateFile writes header, detail lines and a patched trailer, optionally encrypted.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Linq
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Text.RegularExpressions

''' <summary>
''' Every row of _PreviewTable carries all header, detail and trailer columns. Header and trailer
''' text is taken from row 0 only, and a field's Detail setting decides whether it is repeated on
''' each record line and whether it is length-checked on rows after the first.
''' </summary>
Public Class EPSFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Fixed field values that Validate compares against after trimming. GenerateOutputFormat
    ''' writes the three record type constants into every row, so those three checks only fail when
    ''' another path or edited data leaves a different value.
    ''' </summary>
    Private Const RECORD_TYPE_H = "0"
    Private Const REEL_SEQUENCE = "01"
    Private Const FINANCIAL_INSTITUITON = "WBC"
    Private Const RECORD_TYPE_D = "1"
    ''' <summary>
    ''' Each detail row's WHT column must equal this text exactly after trimming, or Validate raises
    ''' a blocking error for that record.
    ''' </summary>
    Private Const WHT = "00000000"
    Private Const RECORD_TYPE_T = "7"
    ''' <summary>
    ''' Row 0's Filler 1 column must equal this text after trimming, or Validate raises a blocking
    ''' trailer error.
    ''' </summary>
    Private Const FILLER_1 = "999-999"

    ''' <summary>
    ''' Filled the first time Validate runs while the list is still empty, from the comma-separated
    ''' DefaultValue of the Indicator mapping, and reused by every later run, including the one
    ''' inside consolidation. Split does not trim, so spaces around the commas stay part of the
    ''' allowed values.
    ''' </summary>
    Protected indicatorList As New List(Of String)
    ''' <summary>
    ''' Filled once from the Transaction Code mapping's comma-separated DefaultValue, in the same
    ''' way as indicatorList. Validate looks codes up by exact text, so the entries and the stored
    ''' codes must match character for character.
    ''' </summary>
    Protected transactionCodeList As New List(Of String)

    ''' <summary>
    ''' Column that holds the per-record amount. FixNumericData and GenerateFile compare column
    ''' names with it after ToUpper, while the row indexers use it as written.
    ''' </summary>
    Private Shared _amountFieldName As String = "Amount"
    ''' <summary>
    ''' Detail-level column names published through the shared EditableFields property; nothing in
    ''' this class reads the list itself.
    ''' </summary>
    Private Shared _editableFields As String() = {"Record Type D", "BSB", "ACNO", _
                                                  "Indicator", "Transaction Code", "Amount", _
                                                  "Beneficiary", "Lodgement Reference", "Settlement Account BSB", _
                                                  "Settlement Account", "Settlement Account Suffix", "Remitter", _
                                                  "WHT"}

    ''' <summary>
    ''' Returned through AutoTrimmableFields. ValidateDataLength asks IsAutoTrimmable about an
    ''' over-long column to decide whether the overrun also sets _ErrorAtMandatoryField.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Beneficiary", "Lodgement Reference", "Remitter", _
                                                       "Blank Field H1", "Blank Field H2", "Blank Field H3", _
                                                       "Blank Field T1", "Blank Field T2", "Blank Field T3"}

    ''' <summary>
    ''' Same names as the reference list plus Consolidate Field, so rows may be grouped on
    ''' Consolidate Field but its values cannot be appended as a reference.
    ''' </summary>
    Private Shared _validGroupByFields As String() = {"Record Type H", "Blank Field H1", "Reel Sequence", "Financial Institution", "Blank Field H2", "Customer Name", _
                                               "APCA ID", "Description of file", "Value Date", "Blank Field H3", _
                                               "Record Type D", "BSB", "ACNO", "Indicator", "Transaction Code", _
                                               "Amount", "Beneficiary", "Lodgement Reference", "Settlement Account BSB", _
                                               "Settlement Account", "Settlement Account Suffix", "Remitter", "WHT", _
                                               "Record Type T", "Filler 1", "Blank Field T1", "Total Amount", _
                                               "Credit Amount", "Debit Amount", "Blank Field T2", "Record Count", _
                                               "Blank Field T3", "Consolidate Field"}

    Private Shared _validReferenceFields As String() = {"Record Type H", "Blank Field H1", "Reel Sequence", "Financial Institution", "Blank Field H2", "Customer Name", _
                                               "APCA ID", "Description of file", "Value Date", "Blank Field H3", _
                                               "Record Type D", "BSB", "ACNO", "Indicator", "Transaction Code", _
                                               "Amount", "Beneficiary", "Lodgement Reference", "Settlement Account BSB", _
                                               "Settlement Account", "Settlement Account Suffix", "Remitter", "WHT", _
                                               "Record Type T", "Filler 1", "Blank Field T1", "Total Amount", _
                                               "Credit Amount", "Debit Amount", "Blank Field T2", "Record Count", _
                                               "Blank Field T3"}

    Public Shared ReadOnly Property EditableFields() As String()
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

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "EPS"
        End Get
    End Property

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Shared counterpart of FileFormatName that gives the same text without needing an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "EPS"
    End Function

#Region "Convert"
    ''' <summary>
    ''' Compares the text length of each mapped column with its DataLength and appends one
    ''' FileFormatError for every over-long value, without stopping at the first one. Detail rows
    ''' are reported with their 1-based number, while header and trailer fields are reported as
    ''' record 0 with an empty record label. Any exception is rethrown as a MagicException that
    ''' keeps the original message.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            ' Zero-based row counter; reported record numbers add one to it.
            Dim recordno As Integer = 0

            For Each row As DataRow In _PreviewTable.Rows

                For Each col In TblBankFields.Keys

                    ' On rows after the first, fields with Detail = No are skipped, so header and
                    ' trailer columns are checked only on row 0, where their values are taken
                    ' from.
                    If recordno > 0 AndAlso "No".Equals(TblBankFields(col).Detail, StringComparison.InvariantCultureIgnoreCase) Then
                        Continue For
                    End If

                    ' Only columns at ordinals 10 to 22 inclusive are length-checked here, plus
                    ' Consolidate Field at any ordinal of 10 or more. The result therefore depends
                    ' on the column order of the preview table, and other columns are checked
                    ' elsewhere, such as in GenerateHeader and GenerateTrailer.
                    If _PreviewTable.Columns(col).Ordinal < 10 Then Continue For
                    If _PreviewTable.Columns(col).Ordinal > 22 AndAlso Not col.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then Continue For

                    ' Sprinkle some secret sauces
                    If "Currency".Equals(TblBankFields(col).DataType, StringComparison.InvariantCultureIgnoreCase) _
                           And "No".Equals(TblBankFields(col).IncludeDecimal, StringComparison.InvariantCultureIgnoreCase) Then
                        ' Field Valid Length = Validate data length against bank data length + Currency field specific no. of decimal digits + 1 decimal separator
                        If row(col).ToString.Length > TblBankFields(col).DataLength.Value + IIf(_DataModel.DecimalSeparator = "No Separator", 0, 1) + GetDecimalLengthForCurrency(row("Currency").ToString) Then
                            ' Reached for Currency fields without an included decimal. The allowed
                            ' length is DataLength plus the currency's decimal digits, plus one
                            ' separator unless DecimalSeparator is 'No Separator'. Example:
                            ' DataLength 10, GetDecimalLengthForCurrency returning 2 and a
                            ' separator in use give 13, so '1234567890.00' passes. An overrun here
                            ' is reported but does not set _ErrorAtMandatoryField.
                            Dim validationError1 As New FileFormatError
                            ' Header and trailer fields report record 0 and an empty record label;
                            ' detail fields report recordno + 1.
                            If TblBankFields(col).Header Then
                                validationError1.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", col, TblBankFields(col).DataLength.Value)
                                validationError1.RecordNo = 0
                            ElseIf TblBankFields(col).Trailer Then
                                validationError1.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", col, TblBankFields(col).DataLength.Value)
                                validationError1.RecordNo = 0
                            Else
                                validationError1.Description = String.Format(MsgReader.GetString("E09020050"), "Record", recordno + 1, col, TblBankFields(col).DataLength.Value)
                                validationError1.RecordNo = recordno + 1
                            End If
                            validationError1.ColumnName = col
                            validationError1.ColumnOrdinalNo = _PreviewTable.Columns(col).Ordinal + 1
                            _ValidationErrors.Add(validationError1)
                        End If

                    ElseIf row(col).ToString.Length > TblBankFields(col).DataLength.Value Then
                        ' For every other type the raw text length is compared with DataLength
                        ' directly. Unlike the Currency branch, this one also marks the error as
                        ' blocking unless the column is auto-trimmable.
                        Dim validationError1 As New FileFormatError

                        validationError1.ColumnName = col
                        validationError1.ColumnOrdinalNo = _PreviewTable.Columns(col).Ordinal + 1
                        If TblBankFields(col).Header Then
                            validationError1.Description = String.Format(MsgReader.GetString("E09020050"), "Header", "", col, TblBankFields(col).DataLength.Value)
                            validationError1.RecordNo = 0
                        ElseIf TblBankFields(col).Trailer Then
                            validationError1.Description = String.Format(MsgReader.GetString("E09020050"), "Trailer", "", col, TblBankFields(col).DataLength.Value)
                            validationError1.RecordNo = 0
                        Else
                            validationError1.Description = String.Format(MsgReader.GetString("E09020050"), "Record", recordno + 1, col, TblBankFields(col).DataLength.Value)
                            validationError1.RecordNo = recordno + 1
                        End If
                        _ValidationErrors.Add(validationError1)
                        If Not IsAutoTrimmable(col) Then _ErrorAtMandatoryField = True

                    End If
                Next

                recordno += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites Number and Currency columns in place on every row. It returns 0 when all is done
    ''' and -1 when the user declines to cut surplus decimals; rows processed before that answer
    ''' stay changed. Number values shorter than DataLength are left-padded, and longer ones are
    ''' left for ValidateDataLength to report. Currency values are split into dollars and cents, the
    ''' cents are fitted to the currency's decimal count, and the parts are rejoined according to
    ''' IncludeDecimal.
    ''' </summary>
    Protected Overrides Function FixNumericData() As Integer

        Dim result As Integer = 0

        Try
            Dim decimalLength As Integer = 0
            Dim integerDollar As String
            Dim integerCents As String

            For Each _FieldSetting In TblBankFields.Values
                Select Case _FieldSetting.DataType.ToUpper
                    Case "NUMBER"

                        For Each Row As DataRow In _PreviewTable.Rows
                            ' Only values shorter than DataLength are padded. The amount column is
                            ' padded with spaces, so with DataLength 10 a blank amount becomes
                            ' nine spaces followed by '0'; other Number columns are zero-filled,
                            ' so '123' becomes '0000000123'.
                            If Row(_FieldSetting.BankField).ToString.Length < _FieldSetting.DataLength.Value Then
                                If _FieldSetting.BankField.ToUpper = _amountFieldName.ToUpper Then
                                    ' A blank amount is set to 0 first, so the padded result is a
                                    ' right-aligned zero rather than only spaces.
                                    If Row(_FieldSetting.BankField).ToString.Trim = String.Empty Then Row(_FieldSetting.BankField) = 0
                                    Row(_FieldSetting.BankField) = Row(_FieldSetting.BankField).ToString.PadLeft(_FieldSetting.DataLength.Value, " "c)
                                Else
                                    Row(_FieldSetting.BankField) = Row(_FieldSetting.BankField).ToString.PadLeft(_FieldSetting.DataLength.Value, "0"c)
                                End If

                            End If
                        Next
                    Case "CURRENCY"
                        For Each Row As DataRow In _PreviewTable.Rows

                            ' Store values into variables
                            Dim numberWithDecimal() As String = Row(_FieldSetting.BankField).ToString.Split(".")

                            If numberWithDecimal.Length = 2 Then
                                integerDollar = numberWithDecimal(0)
                                integerCents = numberWithDecimal(1)
                            Else
                                integerDollar = Row(_FieldSetting.BankField).ToString
                                integerCents = ""
                            End If

                            ' A currency whose decimal count comes back as 0 is treated as having
                            ' two decimals here, while ValidateDataLength adds the raw count.
                            decimalLength = GetDecimalLengthForCurrency(Row("Currency").ToString)
                            If decimalLength = 0 Then decimalLength = 2

                            '2) Check decimal length
                            'Case 2.1 Decimal shorter than data length --> Add zero until fit decimal, then remove decimal separator
                            If integerCents.Length < decimalLength Then
                                ' Short cents are right-filled with zeros, e.g. cents '5' with two
                                ' decimals become '50'.
                                integerCents = integerCents.PadRight(decimalLength, "0"c)

                                'Case 2.2 Decimal longer than data length 
                            ElseIf integerCents.Length > decimalLength Then
                                Dim strMsg As String

                                'Cutting Decimal Allowed 
                                'Case 2.2.1 Cut decimal --> Cut decimal by decimal length
                                strMsg = "Error, Decimal length is greater than decimal " & _
                                                                "data length in master template." & vbCr & _
                                         "Do you want to cut or repair customer data ?" & vbCr & vbCr & _
                                         "Click 'Yes', if you want to cut customer data." & vbCr & _
                                         "Click 'No', if you want to repair customer data."
                                ' Modal Yes/No prompt, shown once for each row whose cents are too
                                ' long. Yes truncates the cents and No aborts the whole method
                                ' with -1.
                                If MsgBox(strMsg, vbQuestion + vbYesNo, "Generate Common Transaction Template") = vbYes Then
                                    ' Truncation, not rounding: cents '505' with two decimals
                                    ' become '50'.
                                    integerCents = integerCents.Substring(0, decimalLength)

                                    'Case 2.2.2 Cannot cut decimal --> Error and stop process 
                                Else
                                    Return -1
                                End If
                            End If

                            'Case 3, must include decimal - no decimal separator, ZeroFill on both dollar and cents 
                            If _FieldSetting.IncludeDecimal = "Yes" Then
                                ' IncludeDecimal Yes joins dollars and cents without a separator
                                ' and zero-fills the result. Example: '12.5' with two decimals and
                                ' DataLength 10 becomes '0000001250'.
                                integerDollar = integerDollar & integerCents

                                ' Include ZeroFill if necessary
                                If _FieldSetting.DataLength.HasValue Then integerDollar = integerDollar.PadLeft(_FieldSetting.DataLength.Value, "0"c)

                                Row(_FieldSetting.BankField) = integerDollar

                                'Case 4, must not include decimal and decimal separator, ZeroFill on dollar 
                            ElseIf _FieldSetting.IncludeDecimal = "No" Then
                                ' Include ZeroFill if necessary
                                If _FieldSetting.DataLength.HasValue Then integerDollar = integerDollar.PadLeft(_FieldSetting.DataLength.Value, "0"c)

                                ' IncludeDecimal No zero-fills only the dollar part to DataLength
                                ' and then appends the field's DecimalSeparator and the cents. The
                                ' stored text is therefore longer than DataLength, which is the
                                ' extra length ValidateDataLength allows. The Yes and No tests are
                                ' case-sensitive, and any other value leaves the cell unchanged.
                                Row(_FieldSetting.BankField) = integerDollar & _FieldSetting.DecimalSeparator & integerCents
                            End If

                        Next
                End Select
            Next
        Catch ex As Exception
            ' Any failure, parsing included, is rethrown as a plain Exception rather than a
            ' MagicException.
            Throw New Exception("Error on validating numeric data : " & ex.Message.ToString)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Stamps the record type constants on every row, converts dollar amounts to cents when
    ''' IsAmountInDollars is set, and trims Transaction Code. It also sums amounts by code,
    ''' normalizes Indicator and removes dashes from over-long ACNO values. After the loop it writes
    ''' Total, Credit, Debit and Record Count into row 0 as text. Code 13 amounts are summed into
    ''' totalPosAmount and written as Debit Amount, codes 50 to 57 into totalNegAmount written as
    ''' Credit Amount, and other codes are not summed.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        ' Nothing assigned to a Decimal gives 0, so both totals start at zero. The initial value
        ' of reconcileAmount is replaced after the loop before it is read.
        Dim totalNegAmount As Decimal = Nothing
        Dim totalPosAmount As Decimal = Nothing
        Dim reconcileAmount As Decimal = (totalNegAmount = totalPosAmount = Nothing)
        Dim recordNo As Integer = 0

        Try
            recordNo = 0

            For Each Row As DataRow In _PreviewTable.Rows

                Row("Record Type H") = RECORD_TYPE_H
                Row("Record Type D") = RECORD_TYPE_D
                Row("Record Type T") = RECORD_TYPE_T

                If Row(_amountFieldName) Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordNo + 1, _amountFieldName))
                Else
                    Dim strAmount As String = Row(_amountFieldName).ToString()
                    Dim decAmount As Decimal = 0

                    ' An amount that Decimal.TryParse rejects, including an empty cell whose text
                    ' is blank, stops the run with a MagicException naming the 1-based record.
                    If Not Decimal.TryParse(strAmount, decAmount) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordNo + 1, _amountFieldName))
                    End If

                    If _DataModel.IsAmountInDollars Then
                        'Round off : .1 --> 10, .2 --> 20
                        If Row(_amountFieldName) = 0 Then
                            Row(_amountFieldName) = 0
                        Else
                            decAmount = Convert.ToDecimal(Row(_amountFieldName).ToString()) * 100
                            Row(_amountFieldName) = decAmount.ToString("##########")
                        End If
                    End If
                End If

                ' Trimmed before the Select so that codes with surrounding spaces still match '13'
                ' or '50' to '57'.
                Row("Transaction Code") = Row("Transaction Code").ToString.Trim

                Select Case Row("Transaction Code").ToString
                    Case "13"
                        totalPosAmount = totalPosAmount + Convert.ToDecimal(Row(_amountFieldName).ToString())
                    Case "50", "51", "52", "53", "54", "55", "56", "57"
                        totalNegAmount = totalNegAmount + Convert.ToDecimal(Row(_amountFieldName).ToString())
                End Select

                ' A blank Indicator becomes a single space; other values are trimmed and
                ' upper-cased to line up with Validate's upper-cased lookup in indicatorList.
                If IsNothingOrEmptyString(Row("Indicator").ToString) Then
                    Row("Indicator") = " "
                Else
                    Row("Indicator") = Row("Indicator").ToString.Trim.ToUpper
                End If

                ' Remove "-" from ACNO
                If Row("ACNO").ToString.Length > CInt(TblBankFields.Item("ACNO").DataLength.Value) Then
                    Row("ACNO") = Row("ACNO").ToString.Trim.Replace("-", "")
                End If

                recordNo = recordNo + 1
            Next

            ' Net total is the sum of both buckets. With one code 13 row of 1250 and one code 50
            ' row of 500 it is 1750, and the trailer gets Total 1750, Debit 1250 and Credit 500.
            reconcileAmount = totalPosAmount + totalNegAmount

            ' assume sum(positive) + sum (negative) = total 
            If reconcileAmount Then
                _PreviewTable.Rows(0).Item("Total Amount") = reconcileAmount.ToString("##########")
            Else
                _PreviewTable.Rows(0).Item("Total Amount") = "0000000000"
            End If

            If totalNegAmount Then
                _PreviewTable.Rows(0).Item("Credit Amount") = totalNegAmount.ToString("##########")
            Else
                _PreviewTable.Rows(0).Item("Credit Amount") = "0000000000"
            End If

            If totalPosAmount Then
                _PreviewTable.Rows(0).Item("Debit Amount") = totalPosAmount.ToString("##########")
            Else
                _PreviewTable.Rows(0).Item("Debit Amount") = "0000000000"
            End If

            ' Counts the preview rows, i.e. the detail records only.
            _PreviewTable.Rows(0).Item("Record Count") = _PreviewTable.Rows.Count.ToString


            Return
        Catch e1 As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", recordNo + 1, _amountFieldName))
        Catch e2 As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", recordNo + 1, _amountFieldName))
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Variant of GenerateOutputFormat that leaves the record types, Transaction Code spacing and
    ''' the amount scale as they are. Amounts are only reformatted through '##########', which drops
    ''' the fraction by rounding, so 12.6 becomes '13'. Totals and row 0's trailer fields are
    ''' computed the same way, but because codes are not trimmed here a code stored as ' 13' is not
    ''' summed.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim totalNegAmount As Decimal = Nothing
        Dim totalPosAmount As Decimal = Nothing
        Dim reconcileAmount As Decimal = (totalNegAmount = totalPosAmount = Nothing)
        Dim recordNo As Integer = 0

        Try
            recordNo = 0

            For Each Row As DataRow In _PreviewTable.Rows

                If Row(_amountFieldName) Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordNo + 1, _amountFieldName))
                Else
                    Dim strAmount As String = Row(_amountFieldName).ToString()
                    Dim decAmount As Decimal = 0

                    If Not Decimal.TryParse(strAmount, decAmount) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordNo + 1, _amountFieldName))
                    End If

                    ' Zero is written as 0 directly because the '#' pattern would turn it into
                    ' empty text.
                    If Row(_amountFieldName) = 0 Then
                        Row(_amountFieldName) = 0
                    Else
                        decAmount = Convert.ToDecimal(Row(_amountFieldName).ToString())
                        Row(_amountFieldName) = decAmount.ToString("##########")
                    End If
                End If

                ' Codes are matched exactly as stored, without trimming.
                Select Case Row("Transaction Code").ToString
                    Case "13"
                        totalPosAmount = totalPosAmount + Convert.ToDecimal(Row(_amountFieldName).ToString())
                    Case "50", "51", "52", "53", "54", "55", "56", "57"
                        totalNegAmount = totalNegAmount + Convert.ToDecimal(Row(_amountFieldName).ToString())
                End Select


                If IsNothingOrEmptyString(Row("Indicator").ToString) Then
                    Row("Indicator") = " "
                Else
                    Row("Indicator") = Row("Indicator").ToString.Trim.ToUpper
                End If

                ' Remove "-" from ACNO
                If Row("ACNO").ToString.Length > CInt(TblBankFields.Item("ACNO").DataLength.Value) Then
                    Row("ACNO") = Row("ACNO").ToString.Trim.Replace("-", "")
                End If

                recordNo = recordNo + 1
            Next

            ' Same reconciliation as GenerateOutputFormat: Total is Debit plus Credit, and each
            ' zero value is written as ten zeros.
            reconcileAmount = totalPosAmount + totalNegAmount

            ' assume sum(positive) + sum (negative) = total 
            If reconcileAmount Then
                _PreviewTable.Rows(0).Item("Total Amount") = reconcileAmount.ToString("##########")
            Else
                _PreviewTable.Rows(0).Item("Total Amount") = "0000000000"
            End If

            If totalNegAmount Then
                _PreviewTable.Rows(0).Item("Credit Amount") = totalNegAmount.ToString("##########")
            Else
                _PreviewTable.Rows(0).Item("Credit Amount") = "0000000000"
            End If

            If totalPosAmount Then
                _PreviewTable.Rows(0).Item("Debit Amount") = totalPosAmount.ToString("##########")
            Else
                _PreviewTable.Rows(0).Item("Debit Amount") = "0000000000"
            End If

            _PreviewTable.Rows(0).Item("Record Count") = _PreviewTable.Rows.Count.ToString


            Return
        Catch e1 As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", recordNo + 1, _amountFieldName))
        Catch e2 As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", recordNo + 1, _amountFieldName))
        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same ValueDate into every row, using the Value Date mapping's DateFormat with D
    ''' and Y lowered to d and y so .NET custom date patterns read them as day and year. For example
    ''' 'DDMMYY' becomes 'ddMMyy'; MM stays month. Formatting uses enUSCulture, and any failure
    ''' becomes a MagicException.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each Row As DataRow In _PreviewTable.Rows
                Row("Value Date") = ValueDate.ToString(TblBankFields.Item("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Pads text fields on every row to their DataLength: most are right-padded with spaces, APCA
    ''' ID and Record Count are trimmed and left-padded with zeros, and ACNO is left-padded with
    ''' spaces. It then normalizes Indicator, inserts a dash into numeric BSB values and rewrites
    ''' row 0's three trailer amounts as fixed-width text. PadLeft and PadRight never shorten, so
    ''' over-long values stay long for GenerateHeader, GenerateTrailer and ValidateDataLength to
    ''' report.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        ' Format Total Amount with 0 padding
        ' Format Description of File --> Right pad space string up to 10 characters
        Dim totalAmount As Decimal
        Dim credAmount As Decimal
        Dim debtAmount As Decimal

        ' Header and trailer fields are padded on every row, although only row 0's values reach
        ' the output.
        For Each Row As DataRow In _PreviewTable.Rows
            'Blank Field H1
            Row("Blank Field H1") = Row("Blank Field H1").ToString.PadRight(TblBankFields.Item("Blank Field H1").DataLength.Value, " "c)

            'Blank Field H2
            Row("Blank Field H2") = Row("Blank Field H2").ToString.PadRight(TblBankFields.Item("Blank Field H2").DataLength.Value, " "c)

            'Customer Name
            Row("Customer Name") = Row("Customer Name").ToString.PadRight(TblBankFields.Item("Customer Name").DataLength.Value, " "c)

            'APCA ID
            Row("APCA ID") = Row("APCA ID").ToString.Trim.PadLeft(TblBankFields.Item("APCA ID").DataLength.Value, "0"c)

            'Description of file
            Row("Description of file") = Row("Description of file").ToString.PadRight(TblBankFields.Item("Description of file").DataLength.Value, " "c)

            'Blank Field H3
            Row("Blank Field H3") = Row("Blank Field H3").ToString.PadRight(TblBankFields.Item("Blank Field H3").DataLength.Value, " "c)

            '********************************************************
            'ACNO 
            Row("ACNO") = Row("ACNO").ToString.PadLeft(TblBankFields.Item("ACNO").DataLength.Value, " "c)

            'Beneficiary
            Row("Beneficiary") = Row("Beneficiary").ToString.PadRight(TblBankFields.Item("Beneficiary").DataLength.Value, " "c)

            'Lodgement Reference
            Row("Lodgement Reference") = Row("Lodgement Reference").ToString.PadRight(TblBankFields.Item("Lodgement Reference").DataLength.Value, " "c)

            ' Settlement Account 
            Row("Settlement Account") = Row("Settlement Account").ToString.PadRight(TblBankFields.Item("Settlement Account").DataLength.Value, " "c)

            'Remitter 
            Row("Remitter") = Row("Remitter").ToString.PadRight(TblBankFields.Item("Remitter").DataLength.Value, " "c)

            '********************************************************
            ' Blank Field T1
            Row("Blank Field T1") = Row("Blank Field T1").ToString.PadRight(TblBankFields.Item("Blank Field T1").DataLength.Value, " "c)

            ' Blank Field T2
            Row("Blank Field T2") = Row("Blank Field T2").ToString.PadRight(TblBankFields.Item("Blank Field T2").DataLength.Value, " "c)

            ' Record Count 
            Row("Record Count") = Row("Record Count").ToString.Trim.PadLeft(TblBankFields.Item("Record Count").DataLength.Value, "0"c)

            'Blank Field T3
            Row("Blank Field T3") = Row("Blank Field T3").ToString.PadRight(TblBankFields.Item("Blank Field T3").DataLength.Value, " "c)

            If IsNothingOrEmptyString(Row("Indicator").ToString) Then
                Row("Indicator") = " "
            Else
                Row("Indicator") = Row("Indicator").ToString.Trim.ToUpper
            End If

            ' Transform Settlement Account BSB (optional), Note: all numeric fields are accompanied by number string, else something fishy
            If TblBankFields.ContainsKey("Settlement Account BSB") Then
                Dim number As Decimal
                ' A numeric Settlement Account BSB longer than three characters gets a dash after
                ' the third character, so '123456' becomes '123-456', which matches Validate's BSB
                ' pattern. A value that already contains a dash fails TryParse and stays as it is.
                ' And evaluates both operands.
                If Decimal.TryParse(Row("Settlement Account BSB").ToString, number) And Row("Settlement Account BSB").ToString.Length > 3 Then
                    Row("Settlement Account BSB") = String.Format("{0}-{1}", Row("Settlement Account BSB").ToString.Substring(0, 3), Row("Settlement Account BSB").ToString.Substring(3))
                End If
            End If

            ' Transform BSB
            If Decimal.TryParse(Row("BSB").ToString, Nothing) And Row("BSB").ToString.Length > 3 Then
                ' Same reshaping for BSB; passing Nothing as the output argument discards the
                ' parsed number.
                Row("BSB") = String.Format("{0}-{1}", Row("BSB").ToString.Substring(0, 3), Row("BSB").ToString.Substring(3))
            End If

        Next

        ' Reads back the trailer amounts that GenerateOutputFormat or consolidation stored in row
        ' 0. Convert.ToDecimal throws on empty or non-numeric text, and this method has no
        ' handler, so the failure reaches the caller.
        totalAmount = Convert.ToDecimal(_PreviewTable.Rows(0).Item("Total Amount").ToString())
        debtAmount = Convert.ToDecimal(_PreviewTable.Rows(0).Item("Debit Amount").ToString())
        credAmount = Convert.ToDecimal(_PreviewTable.Rows(0).Item("Credit Amount").ToString())

        ' Don't put "-" --> If amount = 0 
        If totalAmount < 0 Then
            ' A negative amount keeps the sign in the first position and zero-fills the rest: with
            ' DataLength 10, -1250 becomes '-000001250'. Zero and positive amounts are padded to
            ' the full width, and zero ends up as all zeros because the '#' pattern first renders
            ' it empty.
            _PreviewTable.Rows(0).Item("Total Amount") = "-" & Math.Abs(totalAmount).ToString("##########").PadLeft(TblBankFields.Item("Total Amount").DataLength.Value - 1, "0"c)
        Else
            _PreviewTable.Rows(0).Item("Total Amount") = totalAmount.ToString("##########").PadLeft(TblBankFields.Item("Total Amount").DataLength.Value, "0"c)
        End If

        ' Don't put "-" --> If amount = 0 
        If debtAmount < 0 Then
            _PreviewTable.Rows(0).Item("Debit Amount") = "-" & Math.Abs(debtAmount).ToString("##########").PadLeft(TblBankFields.Item("Debit Amount").DataLength.Value - 1, "0"c)
        Else
            _PreviewTable.Rows(0).Item("Debit Amount") = debtAmount.ToString("##########").PadLeft(TblBankFields.Item("Debit Amount").DataLength.Value, "0"c)
        End If

        ' Don't put "-" --> If amount = 0 
        If credAmount < 0 Then
            _PreviewTable.Rows(0).Item("Credit Amount") = "-" & Math.Abs(credAmount).ToString("##########").PadLeft(TblBankFields.Item("Credit Amount").DataLength.Value - 1, "0"c)
        Else
            _PreviewTable.Rows(0).Item("Credit Amount") = credAmount.ToString("##########").PadLeft(TblBankFields.Item("Credit Amount").DataLength.Value, "0"c)
        End If
    End Sub

    ''' <summary>
    ''' Concatenates row 0's values of every Header field, in TblBankFields order, into _Header
    ''' without padding them itself, so it depends on FormatOutput having padded them. An over-long
    ''' value is still appended and is logged as a header error with record 0; only Customer Name,
    ''' APCA ID and Description of file make that error blocking.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        Try
            _Header = String.Empty

            For Each FieldSetting In TblBankFields.Values
                If FieldSetting.Header Then
                    If _PreviewTable.Rows(0).Item(FieldSetting.BankField).ToString.Length > CInt(TblBankFields.Item(FieldSetting.BankField).DataLength.Value) Then
                        Dim validationError1 As New FileFormatError

                        With validationError1
                            .ColumnName = FieldSetting.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(FieldSetting.BankField).Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09020050"), "Header ", "", _
                                            FieldSetting.BankField, TblBankFields.Item(FieldSetting.BankField).DataLength.Value)

                            .RecordNo = 0
                        End With

                        _ValidationErrors.Add(validationError1)

                        Select Case FieldSetting.BankField
                            Case "Customer Name", "APCA ID", "Description of file"
                                _ErrorAtMandatoryField = True
                        End Select
                    End If

                    _Header = _Header & _PreviewTable.Rows(0).Item(FieldSetting.BankField).ToString
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on generating Header Record : " & ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds _Trailer from row 0's Trailer fields in TblBankFields order, in the same way as
    ''' GenerateHeader. Over-long values are appended and reported, and only Total Amount and Credit
    ''' Amount overruns set _ErrorAtMandatoryField. GenerateFile later patches fixed positions of
    ''' this text, so field order and widths define the layout.
    ''' </summary>
    Protected Overrides Sub GenerateTrailer()
        Try
            _Trailer = String.Empty
            ' Write Trailer
            For Each Field As MapBankField In TblBankFields.Values
                If Field.Trailer Then
                    If _PreviewTable.Rows(0).Item(Field.BankField).ToString.Length > CInt(TblBankFields.Item(Field.BankField).DataLength.Value) Then
                        Dim validationError1 As New FileFormatError

                        With validationError1
                            .ColumnName = Field.BankField
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item(Field.BankField).Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09020050"), "Trailer ", "", _
                                                     Field.BankField, TblBankFields.Item(Field.BankField).DataLength.Value)

                            .RecordNo = 0
                        End With

                        _ValidationErrors.Add(validationError1)

                        Select Case Field.BankField
                            Case "Total Amount", "Credit Amount"
                                _ErrorAtMandatoryField = True
                        End Select
                    End If

                    _Trailer = _Trailer & _PreviewTable.Rows(0).Item(Field.BankField).ToString
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error on Conversion(GenerateTrailer) : " & ex.Message.ToString)
        End Try
    End Sub
#End Region
#Region "Validation"
    ''' <summary>
    ''' Checks the content of every row and collects all errors instead of stopping at the first
    ''' one. Row 0 is also checked for header and trailer rules: fixed constants, blank filler
    ''' fields, Customer Name, APCA ID, the Value Date window and weekday, and trailer amounts
    ''' matched against the first row's transaction code. Every row is checked for the detail rules
    ''' and for characters outside an allowed set. Most blank-filler errors, non-positive totals and
    ''' amounts and the Record Count limit only report; the rest also set _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim errorOutput As String = String.Empty
        Dim validationError As FileFormatError

        Dim recordNo = 0
        Dim dtTemp As New DataTable

        ' Matches any character other than a digit or dash, so a match means the ACNO is rejected.
        Dim filterOutAcno As New Regex("[^0-9\-]", RegexOptions.Compiled)
        Dim filterOutSettlement As New Regex("[^0-9\-]", RegexOptions.Compiled)
        ' Three digits, a dash, then three digits, anchored only at the start: '123-456' passes
        ' and plain '123456' does not. The text after the first seven characters is not examined.
        Dim filterOutBSB As New Regex("^\d{3}-\d{3}", RegexOptions.Compiled)
        recordNo = 0

        ' Load the valid values from the bank field mapping
        If TblBankFields.ContainsKey("Indicator") AndAlso indicatorList.Count = 0 Then
            indicatorList.AddRange(TblBankFields.Item("Indicator").DefaultValue.Split(","))
        End If

        If TblBankFields.ContainsKey("Transaction Code") AndAlso transactionCodeList.Count = 0 Then
            transactionCodeList.AddRange(TblBankFields.Item("Transaction Code").DefaultValue.Split(","))
        End If


        Try
            For Each Row As DataRow In _PreviewTable.Rows
                ' If this is the first line, do this
                If recordNo = 0 Then

                    If Row("Record Type H").ToString.Trim = String.Empty Or _
                      Not Row("Record Type H").ToString.Trim = RECORD_TYPE_H Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Record Type H"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Record Type H").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030050"), "Header", "", _
                                                    "Record Type H", RECORD_TYPE_H)

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If


                    ' A non-blank filler field is reported but does not set
                    ' _ErrorAtMandatoryField; Blank Field H3 is the only blank filler whose error
                    ' is also blocking.
                    If Not Row("Blank Field H1").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Blank Field H1"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Blank Field H1").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030040"), "Header", "", "Blank Field H1")

                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                    End If

                    If Row("Reel Sequence").ToString.Trim = String.Empty Or _
                       Not Row("Reel Sequence").ToString.Trim = REEL_SEQUENCE Then

                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Reel Sequence"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Reel Sequence").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030050"), "Header", "", _
                                                    "Reel Sequence", REEL_SEQUENCE)

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Row("Financial Institution").ToString.Trim = String.Empty Or _
                        Not Row("Financial Institution").ToString.Trim = FINANCIAL_INSTITUITON Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Financial Institution"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Financial Institution").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030050"), "Header", "", _
                                                    "Financial Institution", FINANCIAL_INSTITUITON)

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Not Row("Blank Field H2").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Blank Field H2"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Blank Field H2").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030040"), "Header", "", "Blank Field H2")

                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                    End If

                    If Row("Customer Name").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Customer Name"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Customer Name").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030010"), "Header", "", "Customer Name")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If


                    ' APCA ID must be non-blank and pass the Visual Basic IsNumeric test,
                    ' otherwise the header error is blocking.
                    If Row("APCA ID").ToString.Trim = String.Empty Or _
                        Not IsNumeric(Row("APCA ID").ToString.Trim) Then
                        validationError = New FileFormatError

                        With validationError
                            .ColumnName = "APCA ID"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("APCA ID").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030020"), "Header", "", "APCA ID")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Row("Description Of file").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Description Of file"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Description Of file").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030010"), "Header", "", "Description Of file")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    Dim ValueDateTemp As Date
                    ' The text must first match the configured DateFormat. When it does, a second
                    ' IsDateDataType call yields the parsed date in ValueDateTemp for the range
                    ' and weekday checks.
                    If Not IsDateDataType(Row("Value Date").ToString, TblBankFields.Item("Value Date").DateFormat, False) Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Value Date"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Value Date").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030060"), "Header", "", "Value Date", _
                                     TblBankFields.Item("Value Date").DateFormat)
                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    Else
                        If IsDateDataType(Row("Value Date").ToString, "", TblBankFields.Item("Value Date").DateFormat, ValueDateTemp, True) Then
                            ' The accepted window runs from today through today plus 25 days, both
                            ' ends included, so yesterday's date and a date 26 days ahead are both
                            ' blocking errors.
                            If ValueDateTemp < Date.Today Or ValueDateTemp > Date.Today.AddDays(25) Then
                                validationError = New FileFormatError
                                With validationError
                                    .ColumnName = "Value Date"
                                    .ColumnOrdinalNo = _PreviewTable.Columns.Item("Value Date").Ordinal + 1

                                    .Description = String.Format("Header: Field: 'Value Date' must be within 25 calendar " &
                                                                "days from today's date.")
                                    .RecordNo = recordNo

                                End With
                                _ValidationErrors.Add(validationError)
                                _ErrorAtMandatoryField = True
                            End If

                            ' With Sunday as the first day of the week, Weekday returns 1 for
                            ' Sunday and 7 for Saturday, so a value date on a weekend is a
                            ' blocking error.
                            If Weekday(ValueDateTemp, FirstDayOfWeek.Sunday) = 1 Or Weekday(ValueDateTemp, FirstDayOfWeek.Sunday) = 7 Then
                                validationError = New FileFormatError
                                With validationError
                                    .ColumnName = "Value Date"
                                    .ColumnOrdinalNo = _PreviewTable.Columns.Item("Value Date").Ordinal + 1

                                    .Description = String.Format(MsgReader.GetString("E09020030"), "Header", "", "Value Date")

                                    .RecordNo = recordNo
                                End With
                                _ValidationErrors.Add(validationError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If


                    If Not Row("Blank Field H3").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError

                        With validationError
                            .ColumnName = "Blank Field H3"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Blank Field H3").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030040"), "Header", "", "Blank Field H3")

                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If (Row("Record Type T").ToString.Trim = String.Empty) Or _
                        Not Row("Record Type T").ToString.Trim = RECORD_TYPE_T Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Record Type T"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Record Type T").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030050"), "Trailer", "", _
                                                    "Record Type T", RECORD_TYPE_T)

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If (Row("Filler 1").ToString.Trim = String.Empty) Or _
                        Not Row("Filler 1").ToString.Trim = FILLER_1 Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Filler 1"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Filler 1").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030050"), "Trailer", "", _
                                                    "Filler 1", FILLER_1)

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Not Row("Blank Field T1").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError

                        With validationError
                            .ColumnName = "Blank Field T1"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Blank Field T1").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030040"), "Trailer", "", "Blank Field T1")

                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                    End If

                    ' Skipped when both IsConsolidated and IsNegativePaymentOption are set:
                    ' consolidation then negates each amount, so the total can be zero or negative
                    ' without being reported.
                    If Not (IsConsolidated And IsNegativePaymentOption) Then
                        ' Val reads the leading number of the text, so a padded '0000001250' gives
                        ' 1250 and FormatOutput's '-000001250' gives -1250, which fails this
                        ' check.
                        If Val(Row("Total Amount").ToString.Trim) <= 0 Then
                            validationError = New FileFormatError
                            With validationError
                                .ColumnName = "Total Amount"
                                .ColumnOrdinalNo = _PreviewTable.Columns.Item("Total Amount").Ordinal + 1

                                .Description = String.Format(MsgReader.GetString("E09030110"), "Trailer", "", "Total Amount", "0")

                                .RecordNo = recordNo
                            End With

                            _ValidationErrors.Add(validationError)
                        End If
                    End If

                    ' Upper bound of a ten-digit amount field; exceeding it is blocking.
                    If Val(Row("Total Amount").ToString.Trim) > 9999999999 Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Total Amount"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Total Amount").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030120"), "Trailer", "", "Total Amount", "9999999999")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    ' Row 0's Transaction Code decides which trailer side must be filled. With
                    ' '13', Debit must be positive and Credit exactly 0; with '50' to '57', Credit
                    ' must be positive and Debit 0. Only the first record's code is used for this,
                    ' and other codes skip both checks.
                    Select Case Row("Transaction Code").ToString.Trim
                        Case "13"
                            If Not (IsConsolidated And IsNegativePaymentOption) Then
                                If Val(Row("Debit Amount").ToString.Trim) <= 0 Then
                                    validationError = New FileFormatError
                                    With validationError
                                        .ColumnName = "Debit Amount"
                                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Debit Amount").Ordinal + 1

                                        .Description = String.Format(MsgReader.GetString("E09030110"), "Trailer", "", "Debit Amount", "0")

                                        .RecordNo = recordNo
                                    End With

                                    _ValidationErrors.Add(validationError)
                                End If
                            End If

                            ' A blank Credit Amount is reported as well, although Val would read
                            ' it as 0; a padded '0000000000' passes.
                            If (Row("Credit Amount").ToString.Trim = "" Or _
                                   Val(Row("Credit Amount").ToString.Trim) <> 0) Then
                                validationError = New FileFormatError
                                With validationError
                                    .ColumnName = "Credit Amount"
                                    .ColumnOrdinalNo = _PreviewTable.Columns.Item("Credit Amount").Ordinal + 1

                                    .Description = String.Format(MsgReader.GetString("E09030140"), "Trailer", "", "Credit Amount", _
                                                                 "0 when 'Transaction Code' is '13'")

                                    .RecordNo = recordNo
                                End With

                                _ValidationErrors.Add(validationError)
                            End If
                        Case "50", "51", "52", "53", "54", "55", "56", "57"
                            If Not (IsConsolidated And IsNegativePaymentOption) Then
                                If Val(Row("Credit Amount").ToString.Trim) <= 0 Then
                                    validationError = New FileFormatError
                                    With validationError
                                        .ColumnName = "Credit Amount"
                                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Credit Amount").Ordinal + 1

                                        .Description = String.Format(MsgReader.GetString("E09030110"), "Trailer", "", "Credit Amount", "0")

                                        .RecordNo = recordNo
                                    End With

                                    _ValidationErrors.Add(validationError)
                                End If
                            End If

                            If (Row("Debit Amount").ToString.Trim = "" Or _
                                   Val(Row("Debit Amount").ToString.Trim) <> 0) Then

                                validationError = New FileFormatError
                                With validationError
                                    .ColumnName = "Debit Amount"
                                    .ColumnOrdinalNo = _PreviewTable.Columns.Item("Debit Amount").Ordinal + 1

                                    .Description = String.Format(MsgReader.GetString("E09030140"), "Trailer", "", "Debit Amount", _
                                                                 "0 when 'Transaction Code' is not '13'")

                                    .RecordNo = recordNo
                                End With

                                _ValidationErrors.Add(validationError)
                            End If
                    End Select

                    If Val(Row("Credit Amount").ToString.Trim) > 9999999999 Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Credit Amount"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Credit Amount").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030120"), "Trailer", "", "Credit Amount", "9999999999")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Val(Row("Debit Amount").ToString.Trim) > 9999999999 Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Debit Amount"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Debit Amount").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030120"), "Trailer", "", "Debit Amount", "9999999999")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Not Row("Blank Field T2").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError

                        With validationError
                            .ColumnName = "Blank Field T2"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Blank Field T2").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030040"), "Trailer", "", "Blank Field T2")

                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                    End If

                    ' Record Count above 999999 is reported but not blocking.
                    If Val(Row("Record Count").ToString.Trim) > 999999 Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Record Count"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Record Count").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09020040"), "Trailer", "", "Record Count", "999999")

                            .RecordNo = recordNo
                        End With

                        _ValidationErrors.Add(validationError)
                    End If

                    If Not Row("Blank Field T3").ToString.Trim = String.Empty Then
                        validationError = New FileFormatError

                        With validationError
                            .ColumnName = "Blank Field T3"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Blank Field T3").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030040"), "Trailer", "", "Blank Field T3")

                            .RecordNo = recordNo
                        End With
                        _ValidationErrors.Add(validationError)
                    End If
                End If
                ' End of first record validation

                ' Every record
                If Row("Record Type D").ToString.Trim = String.Empty Or _
                   Not Row("Record Type D").ToString.Trim = RECORD_TYPE_D Then
                    ' Checks from here run on every row and report the 1-based record number.
                    validationError = New FileFormatError

                    With validationError
                        .ColumnName = "Record Type D"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Record Type D").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030050"), "Record", recordNo + 1, _
                                                "Record Type D", RECORD_TYPE_D)

                        .RecordNo = recordNo + 1
                    End With

                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                ' Plain six digits fail this pattern unless FormatOutput has already inserted the
                ' dash, as it does before Validate inside GenerateConsolidatedData.
                If Not filterOutBSB.IsMatch(Row("BSB").ToString.Trim) Then
                    validationError = New FileFormatError

                    With validationError
                        .ColumnName = "BSB"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("BSB").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030090"), "Record", recordNo + 1, "BSB")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                ' After trimming, any character other than a digit or dash fails, e.g. '12 34'
                ' fails because of the inner space, while leading and trailing spaces are removed
                ' first.
                If filterOutAcno.IsMatch(Row("ACNO").ToString.Trim) Then
                    validationError = New FileFormatError

                    With validationError
                        .ColumnName = "ACNO"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("ACNO").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030100"), "Record", recordNo + 1, "ACNO")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                ' Indicator must be one of the allowed values
                If indicatorList.IndexOf(Row("Indicator").ToString.ToUpper) = -1 Then
                    validationError = New FileFormatError

                    With validationError
                        .ColumnName = "Indicator"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Indicator").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030100"), "Record", recordNo + 1, "Indicator")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True

                End If
                ' Transaction Code must be one of the allowed values
                If transactionCodeList.IndexOf(Row("Transaction Code")) = -1 Then
                    validationError = New FileFormatError

                    With validationError
                        .ColumnName = "Transaction Code"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Transaction Code").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030100"), "Record ", recordNo + 1, "Transaction Code")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                'Amount (Optional)
                If Not IsConsolidated AndAlso Val(Row("Amount").ToString.Trim) <= 0 Then
                    validationError = New FileFormatError
                    With validationError
                        .ColumnName = "Amount"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Amount").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030110"), "Record", recordNo + 1, "Amount", "0")

                        .RecordNo = recordNo + 1
                    End With

                    _ValidationErrors.Add(validationError)
                End If

                If Val(Row("Amount").ToString.Trim) > 9999999999 Then
                    validationError = New FileFormatError
                    With validationError
                        .ColumnName = "Amount"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Amount").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030120"), "Record", recordNo + 1, "Amount", "9999999999")

                        .RecordNo = recordNo + 1
                    End With

                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                ' Beneficiary and Lodgement Reference must be non-blank after trimming; both
                ' errors are blocking.
                If Row("Beneficiary").ToString.Trim = String.Empty Then
                    validationError = New FileFormatError
                    With validationError
                        .ColumnName = "Beneficiary"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Beneficiary").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030010"), "Record", recordNo + 1, "Beneficiary")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                If Row("Lodgement Reference").ToString.Trim = String.Empty Then
                    validationError = New FileFormatError
                    With validationError
                        .ColumnName = "Lodgement Reference"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Lodgement Reference").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030010"), "Record", recordNo + 1, "Lodgement Reference")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                If TblBankFields.ContainsKey("Settlement Account BSB") Then
                    ' Optional field: a blank value is accepted, and any other value must match
                    ' the same BSB pattern.
                    If Not IsNothingOrEmptyString(Row("Settlement Account BSB")) AndAlso Not filterOutBSB.IsMatch(Row("Settlement Account BSB").ToString.Trim) Then
                        validationError = New FileFormatError

                        With validationError
                            .ColumnName = "Settlement Account BSB"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Settlement Account BSB").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030090"), "Record", recordNo + 1, "Settlement Account BSB")
                            .RecordNo = recordNo + 1
                        End With
                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                ' Dashes are removed before parsing, so '123-456' passes, while letters or other
                ' separators fail with a blocking error; a blank value is not checked.
                If Not IsNothingOrEmptyString(Row("Settlement Account")) Then
                    Dim allowBlankSpaces As Decimal
                    If Not Decimal.TryParse(Row("Settlement Account").ToString.Replace("-", ""), allowBlankSpaces) Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = "Settlement Account"
                            .ColumnOrdinalNo = _PreviewTable.Columns.Item("Settlement Account").Ordinal + 1

                            .Description = String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Settlement Account")
                            .RecordNo = recordNo + 1
                        End With
                        _ValidationErrors.Add(validationError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                If TblBankFields.ContainsKey("Settlement Account Suffix") Then
                    If Not IsNothingOrEmptyString(Row("Settlement Account Suffix")) Then
                        Dim allowBlankSpaces As Decimal
                        If Not Decimal.TryParse(Row("Settlement Account Suffix").ToString, allowBlankSpaces) Then
                            validationError = New FileFormatError
                            With validationError
                                .ColumnName = "Settlement Account Suffix"
                                .ColumnOrdinalNo = _PreviewTable.Columns.Item("Settlement Account Suffix").Ordinal + 1

                                .Description = String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Settlement Account Suffix")
                                .RecordNo = recordNo + 1
                            End With
                            _ValidationErrors.Add(validationError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If

                ' Remitter needs at least two characters after trimming; the length test already
                ' covers a blank value.
                If Row("Remitter").ToString.Trim = String.Empty Or _
                    Row("Remitter").ToString.Trim.Length < 2 Then
                    validationError = New FileFormatError
                    With validationError
                        .ColumnName = "Remitter"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("Remitter").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030130"), "Record", recordNo + 1, "Remitter", "two")
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                If Row("WHT").ToString.Trim = String.Empty Or _
                    Not Row("WHT").ToString.Trim = WHT Then
                    validationError = New FileFormatError
                    With validationError
                        .ColumnName = "WHT"
                        .ColumnOrdinalNo = _PreviewTable.Columns.Item("WHT").Ordinal + 1

                        .Description = String.Format(MsgReader.GetString("E09030050"), "Record", recordNo + 1, "WHT", WHT)
                        .RecordNo = recordNo + 1
                    End With
                    _ValidationErrors.Add(validationError)
                    _ErrorAtMandatoryField = True
                End If

                ' Builds a negated character class allowing letters, digits, whitespace and the
                ' listed punctuation, so a match means a character outside that set, such as an
                ' accented letter.
                Dim invalidChars As String = "[^0-9A-Za-z\s" & Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") & "\-\=\]]"
                Dim regValidChars As New Regex(invalidChars, RegexOptions.Compiled)

                ' Columns with Detail = No are checked only on row 0, and Consolidate Field and
                ' blank values are never checked. Each hit is blocking.
                For Each fieldName In TblBankFields.Keys
                    If recordNo > 0 AndAlso "No".Equals(TblBankFields(fieldName).Detail, StringComparison.InvariantCultureIgnoreCase) Then
                        Continue For
                    End If

                    If Not fieldName.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                        'validation all fields should not be blank
                        If Row(fieldName).ToString.Trim.Length > 0 Then
                            If regValidChars.IsMatch(Row(fieldName).ToString) Then
                                Dim validationError1 As New FileFormatError
                                validationError1.ColumnName = fieldName
                                validationError1.ColumnOrdinalNo = _PreviewTable.Columns.Item(fieldName).Ordinal + 1

                                If TblBankFields.Item(fieldName).Header Then
                                    ' Header and trailer hits carry RecordNo 0, and detail hits
                                    ' carry the 1-based row number.
                                    validationError1.Description = String.Format("Header: {0} Field: '{1}' contains invalid character(s).", recordNo, fieldName)
                                    validationError1.RecordNo = 0
                                ElseIf TblBankFields.Item(fieldName).Trailer Then
                                    validationError1.Description = String.Format("Trailer: {0} Field: '{1}' contains invalid character(s).", recordNo, fieldName)
                                    validationError1.RecordNo = 0
                                Else
                                    validationError1.Description = String.Format("Record: {0} Field: '{1}' contains invalid character(s).", recordNo + 1, fieldName)
                                    validationError1.RecordNo = recordNo + 1
                                End If
                                _ValidationErrors.Add(validationError1)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next

                recordNo = recordNo + 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on Validation : " & ex.Message.ToString)
        End Try
    End Sub
#End Region
#Region "Consolidation"
    ''' <summary>
    ''' Groups preview rows by the chosen columns and builds one output row per group. Each output
    ''' row holds the summed Amount and, for each reference column, its values joined with commas
    ''' behind the matching AppendText prefix. Row 0 of the result gets the original header fields
    ''' and fresh trailer totals, then it replaces _PreviewTable. After clearing ValidationErrors
    ''' the method reruns FormatOutput, GenerateHeader, GenerateTrailer and all validations on the
    ''' grouped rows.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        ' With no group-by fields nothing changes.
        If GroupByFields.Count <= 0 Then Return

        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        'Auto remove Consolidate & Append
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim boolIsConsolidated = False

            For Each trow As DataRow In _PreviewTable.Rows
                If Not trow("Consolidate Field").ToString.Trim = String.Empty Then
                    boolIsConsolidated = True
                    Exit For
                End If
            Next

            If Not boolIsConsolidated Then
                Me.IsConsolidated = False
                Return
            End If
        End If

        ' Each array has at least one slot even when its list is empty, because the upper bound is
        ' never below 0. In referenceshare, column 0 holds the AppendText prefix and column 1 the
        ' field name.
        Dim gbashare() As String = New String(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) {}
        Dim referenceshare(,) As String = New String(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) {}

        ' No Append if empty 
        referenceshare(0, 0) = ""
        referenceshare(0, 1) = ""

        Dim index As Integer
        For index = 0 To GroupByFields.Count - 1
            gbashare(index) = GroupByFields(index)
        Next

        For index = 0 To ReferenceFields.Count - 1
            ' Missing AppendText entries give an empty prefix: references A and B with AppendText
            ' {'Ref:'} get prefixes 'Ref:' and ''.
            If index < AppendText.Count Then
                referenceshare(index, 0) = AppendText(index)
            Else
                referenceshare(index, 0) = ""
            End If
            referenceshare(index, 1) = ReferenceFields(index)
        Next


        Dim filterExpression As String = String.Empty
        Dim distinctGbaList As New List(Of String)
        Dim totalAmount As Decimal = 0
        ' Indices 0 to 32, so up to 33 reference fields are accumulated; a larger reference list
        ' raises an index error, reported through the general handler.
        Dim totalReference() As String = New String(32) {}  'Modification to flexible master template - 32 is count of max. reference fields
        Dim consolidatedRecordCount As Integer = 0
        Dim i As Integer = 0

        ' Checks every amount before anything is changed; the first one that does not parse stops
        ' the method with its 1-based row number.
        For Each tRow As DataRow In _PreviewTable.Rows
            consolidatedRecordCount += 1
            If tRow(_amountFieldName) Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", consolidatedRecordCount, _amountFieldName))
            Else
                Dim strAmount As String = tRow(_amountFieldName).ToString()
                Dim decAmount As Decimal = 0

                If Not Decimal.TryParse(strAmount, decAmount) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", consolidatedRecordCount, _amountFieldName))
                End If
            End If
        Next


        Try
            ' The default view shares _PreviewTable's rows, so edits through it, such as the sign
            ' flip and the first row's amount, change the preview rows themselves.
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable
            ' Prepare Table Structure
            For Each tCol As DataColumn In _PreviewTable.Columns
                ' Every column of the grouped table is String-typed, whatever its type in the
                ' preview.
                _consolidatedData.Columns.Add(tCol.ColumnName, GetType(String))
            Next

            For i = 0 To gbashare.GetUpperBound(0)
                ' Each group-by name is replaced by the TblBankFields key that matches it ignoring
                ' case, so row lookups use the mapping's spelling. Here an Integer length converts
                ' to Boolean, and nonzero means True.
                If gbashare(i).Trim.Length Then
                    For Each fieldName As String In TblBankFields.Keys
                        If fieldName.ToUpper = gbashare(i).ToUpper Then gbashare(i) = fieldName
                    Next
                End If
            Next

            ' Rewrite Distinct Value, exclude Consolicate Field
            For Each tRow As DataRow In _PreviewTable.Rows
                ' One filter per row, of the form BSB = '123-456' AND ACNO = '12345', with column
                ' names passed through EscapeSpecialCharsForColumnName and quotes in values
                ' escaped. The '1=1' seed is stripped, and identical filters are kept once, so
                ' distinctGbaList lists the groups in order of first appearance.
                filterExpression = "1=1"

                For Each ColumnName As String In gbashare
                    If Not IsNothingOrEmptyString(ColumnName) Then filterExpression = String.Format("{0} AND {1} = '{2}'", filterExpression, EscapeSpecialCharsForColumnName(ColumnName), EscapeSingleQuote(tRow(ColumnName).ToString))
                Next

                filterExpression = filterExpression.Replace("1=1 AND ", "")
                filterExpression = filterExpression.Replace("1=1", "")

                ' Add distinct value
                If Not filterExpression = "" Then
                    If Not distinctGbaList.IndexOf(filterExpression) > -1 Then distinctGbaList.Add(filterExpression)
                End If
            Next

            For i = 0 To referenceshare.GetUpperBound(0)
                ' Reference names are normalized to the mapping's spelling in the same way as the
                ' group-by names.
                If referenceshare(i, 1).Trim.Length Then
                    For Each fieldName As String In TblBankFields.Keys
                        If fieldName.ToUpper = referenceshare(i, 1).ToUpper Then referenceshare(i, 1) = fieldName
                    Next
                End If
            Next

            Dim newRow As DataRow
            Dim newTotalAmount As Decimal = 0

            For Each distinctRow As String In distinctGbaList

                _consolidatedDataView.RowFilter = String.Empty
                ' Clearing the filter and then setting the group's expression leaves only that
                ' group's rows in the view.
                _consolidatedDataView.RowFilter = distinctRow

                If _consolidatedDataView.Count > 0 Then

                    For i = 0 To referenceshare.GetUpperBound(0)
                        If referenceshare(i, 1).Trim.Length Then
                            ' Each reference accumulator restarts with its AppendText prefix for
                            ' the current group.
                            totalReference(i) = referenceshare(i, 0).ToString
                        End If
                    Next

                    totalAmount = 0
                    ' The group's first row supplies every non-summed field of the output row.
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    For Each drvTemp As DataRowView In _consolidatedDataView
                        ' With the negative payment option each amount is negated in the preview
                        ' row before it is summed: 100 and 50 become -100 and -50, and the group
                        ' total is -150.
                        If _isNegativePaymentOption Then
                            drvTemp(_amountFieldName) = Convert.ToDecimal(drvTemp(_amountFieldName).ToString()) * -1
                        End If
                        totalAmount = totalAmount + Convert.ToDecimal(drvTemp(_amountFieldName).ToString)

                        For i = 0 To referenceshare.GetUpperBound(0)
                            If referenceshare(i, 1).Trim.Length Then
                                ' Each value is followed by a comma: prefix 'Ref:' with values A
                                ' and B gives 'Ref:A,B,' until the last comma is cut.
                                totalReference(i) = totalReference(i) & drvTemp.Item(referenceshare(i, 1).ToString) & ","
                            End If
                        Next
                    Next

                    newRow = _consolidatedData.NewRow

                    ' The group total is also written back into the first preview row of the
                    ' group.
                    firstRow(_amountFieldName) = totalAmount.ToString

                    For Each fieldName As String In TblBankFields.Keys
                        ' Assign this one record with value except consolidate field.
                        newRow.Item(fieldName) = firstRow(fieldName)
                        ' Reset after each copied field, so the amount ends up as the group total
                        ' whatever position the amount key has in TblBankFields.
                        newRow(_amountFieldName) = totalAmount.ToString
                    Next

                    ' Assign value for consolidate fields by using reference.
                    For i = 0 To referenceshare.GetUpperBound(0)
                        ' Cuts the trailing comma and overwrites the value copied from the first
                        ' row with the joined references.
                        If referenceshare(i, 1).Trim.Length Then newRow.Item(referenceshare(i, 1)) = totalReference(i).Substring(0, totalReference(i).Length - 1)
                    Next

                    _consolidatedData.Rows.Add(newRow)

                    ' Sum of all group totals, used for the trailer amounts below.
                    newTotalAmount = newTotalAmount + totalAmount
                End If
            Next
            '*************************************************************
            _totalRecordCount = _PreviewTable.Rows.Count

            ' Format Header and Trailer
            If _consolidatedData.Rows.Count > 0 Then
                ' Header fields are copied as text from the original first row into the first
                ' grouped row, where GenerateHeader reads them.
                _consolidatedData.Rows.Item(0).Item("Record Type H") = _PreviewTable.Rows(0).Item("Record Type H").ToString
                _consolidatedData.Rows.Item(0).Item("Blank Field H1") = _PreviewTable.Rows(0).Item("Blank Field H1").ToString
                _consolidatedData.Rows.Item(0).Item("Reel Sequence") = _PreviewTable.Rows(0).Item("Reel Sequence").ToString
                _consolidatedData.Rows.Item(0).Item("Financial Institution") = _PreviewTable.Rows(0).Item("Financial Institution").ToString
                _consolidatedData.Rows.Item(0).Item("Blank Field H2") = _PreviewTable.Rows(0).Item("Blank Field H2").ToString
                _consolidatedData.Rows.Item(0).Item("Customer Name") = _PreviewTable.Rows(0).Item("Customer Name").ToString
                _consolidatedData.Rows.Item(0).Item("APCA ID") = _PreviewTable.Rows(0).Item("APCA ID").ToString
                _consolidatedData.Rows.Item(0).Item("Description of file") = _PreviewTable.Rows(0).Item("Description of file").ToString
                _consolidatedData.Rows.Item(0).Item("Value Date") = _PreviewTable.Rows(0).Item("Value Date").ToString
                _consolidatedData.Rows.Item(0).Item("Blank Field H3") = _PreviewTable.Rows(0).Item("Blank Field H3").ToString

                _consolidatedData.Rows.Item(0).Item("Total Amount") = newTotalAmount.ToString("##########")
                ' Consolidated Debit and Credit depend on the Transaction Code
                _consolidatedData.Rows.Item(0).Item("Credit Amount") = IIf(_consolidatedData.Rows.Item(0).Item("Transaction Code").ToString.Trim <> 13, newTotalAmount.ToString("##########"), 0)
                _consolidatedData.Rows.Item(0).Item("Debit Amount") = IIf(_consolidatedData.Rows.Item(0).Item("Transaction Code").ToString.Trim = 13, newTotalAmount.ToString("##########"), 0)
                ' Record Count is the number of grouped rows, not the original row count kept in
                ' _totalRecordCount.
                _consolidatedData.Rows.Item(0).Item("Record Count") = _consolidatedData.Rows.Count

                ' Set the consolidated record count here.
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                ' The preview table cannot be cleared before consolidation, because the first tab shows the original data
                ' while the second tab shows the changes, so it is cleared here.
                _PreviewTable.Rows.Clear()
                ' From here on _PreviewTable holds the grouped rows with String-typed columns.
                _PreviewTable = _consolidatedData.Copy
            Else
                ' When no group was formed, the preview keeps its rows and the consolidated count
                ' is 0, but formatting and validation below still run.
                _consolidatedRecordCount = 0
            End If

            ' Earlier errors are dropped because the steps below rebuild them for the current
            ' rows. Order matters: the header and trailer are built from row 0 only after
            ' FormatOutput has padded it, and Validate's BSB pattern needs the dashes FormatOutput
            ' inserts.
            ValidationErrors.Clear()

            FormatOutput()

            GenerateHeader()
            GenerateTrailer()

            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()

        Catch ex2 As MagicException
            Throw New MagicException(ex2.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)
        End Try
    End Sub
#End Region
#Region "Output"
    ''' <summary>
    ''' Accepts only an objMaster whose runtime type is exactly MasterTemplateFixed, since GetType
    ''' is compared rather than tested for inheritance. It writes the header line, then one line per
    ''' preview row, then the trailer after a line break. Detail lines are separated by a line break
    ''' when NewLine is set, otherwise by DelimiterCharacter, with nothing after the last one. The
    ''' text is encrypted when the template asks for it and saved through SaveTextToFile, whose
    ''' result is returned.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String,
                                           ByVal objMaster As Object) As Boolean
        Dim result As Boolean
        Dim strOutput As String = String.Empty
        Dim recordLine As String = String.Empty
        Dim recordNo As Integer = 0
        Dim trailerMasTmp As String = ""

        Dim ObjMasterTemp As MasterTemplateFixed

        Try
            If objMaster.GetType IsNot GetType(MasterTemplateFixed) Then
                Throw New Exception("Invalid Master Template")
            Else
                ObjMasterTemp = CType(objMaster, MasterTemplateFixed)
            End If

            ' An empty Header produces no header line at all.
            If Header <> String.Empty Then
                strOutput = strOutput & Header & vbNewLine
            End If

            ' Write Record
            For Each Row As DataRow In _PreviewTable.Rows
                recordLine = ""
                For Each ColumnName As String In TblBankFields.Keys
                    ' A record line holds only fields whose Detail is not No, in TblBankFields
                    ' order, and never Consolidate Field.
                    If TblBankFields(ColumnName).Detail.ToUpper <> "NO" Then
                        If Not ColumnName.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then


                            If ColumnName.ToUpper = _amountFieldName.ToUpper Then
                                ' The amount is written as its absolute value, zero-filled to
                                ' DataLength, and stored back into the row. With DataLength 10,
                                ' -150 becomes '0000000150', so negated consolidated amounts
                                ' appear unsigned; zero renders empty first and then becomes all
                                ' zeros.
                                Row(ColumnName) = Math.Abs(Convert.ToDecimal(Row(ColumnName).ToString)).ToString("##########")
                                Row(ColumnName) = Row(ColumnName).ToString.PadLeft(TblBankFields.Item(ColumnName).DataLength.Value, "0"c)
                            End If

                            'Remove delimit Character For Number Datatype
                            If TblBankFields(ColumnName).DataType = "Number" Or TblBankFields(ColumnName).DataType = "Currency" Then
                                ' Number and Currency values are written as stored, already shaped
                                ' by FixNumericData or the amount step. Other types are
                                ' left-padded with spaces to DataLength, and over-long text is
                                ' written in full.
                                recordLine = recordLine & Row(ColumnName).ToString
                            Else
                                recordLine = recordLine & Row(ColumnName).ToString.PadLeft(TblBankFields(ColumnName).DataLength.Value, " "c)
                            End If

                        End If
                    End If

                Next

                ' The separator goes only between records, so the last detail line is followed
                ' directly by the trailer's line break.
                If ObjMasterTemp.NewLine Then
                    If recordNo < _PreviewTable.Rows.Count - 1 Then
                        strOutput = strOutput & recordLine & vbNewLine
                    Else
                        strOutput = strOutput & recordLine
                    End If
                Else
                    If recordNo < _PreviewTable.Rows.Count - 1 Then
                        strOutput = strOutput & recordLine & ObjMasterTemp.DelimiterCharacter
                    Else
                        strOutput = strOutput & recordLine
                    End If
                End If
                recordNo = recordNo + 1
            Next

            If Trailer <> String.Empty Then
                ' When an amount is zero, the field shows only numeric '0' without the negative sign
                trailerMasTmp = (Trailer.Substring(20, 10)).Replace("-", "0")
                _Trailer = (Trailer.Substring(0, 20) & trailerMasTmp) & (Trailer.Substring(30))

                trailerMasTmp = (Trailer.Substring(30, 10)).Replace("-", "0")
                _Trailer = (Trailer.Substring(0, 30) & trailerMasTmp) & (Trailer.Substring(40))

                trailerMasTmp = (Trailer.Substring(40, 10)).Replace("-", "0")
                _Trailer = (Trailer.Substring(0, 40) & trailerMasTmp) & (Trailer.Substring(50))

                strOutput = strOutput & vbNewLine & Trailer
            End If

            ' Encryption is applied to the whole text, header and trailer included, before saving.
            If ObjMasterTemp.EncryptCustomerOutputFile Then
                strOutput = EncrypteClientFileUsingGnuPGWrapper(strOutput, GnuPG_Home)
            End If

            result = SaveTextToFile(strOutput, _outputFile)
            Return result
        Catch ex As Exception
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Final amount checks on the current _PreviewTable; rows whose amount does not parse are
    ''' skipped. For unconsolidated data, a negative Credit or Debit, a non-positive Total or any
    ''' non-positive row amount sets _ErrorAtMandatoryField without adding an error. For
    ''' consolidated data, each non-positive row amount adds an error through AddValidationError. In
    ''' both cases an amount text longer than its DataLength is blocking.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()

        Dim totalAmount As Decimal = 0
        Dim recNo As Integer = 0
        Dim totalCredit As Decimal = 0
        Dim totalDebit As Decimal = 0
        Dim totalNet As Decimal = 0

        Try
            ' A failed parse leaves the value at 0, which is accepted for Credit and Debit but is
            ' blocking for Total. A padded '-000001250' parses to -1250 and is blocking as well.
            Decimal.TryParse(CStr(_PreviewTable.Rows(0)("Credit Amount")), totalCredit)
            Decimal.TryParse(CStr(_PreviewTable.Rows(0)("Debit Amount")), totalDebit)
            Decimal.TryParse(CStr(_PreviewTable.Rows(0)("Total Amount")), totalNet)

            For Each row As DataRow In _PreviewTable.Rows
                If Decimal.TryParse(CStr(row(_amountFieldName)), totalAmount) Then

                    If Not IsConsolidated Then
                        If recNo = 0 Then
                            If totalCredit < 0 Then _ErrorAtMandatoryField = True
                            If totalDebit < 0 Then _ErrorAtMandatoryField = True
                            If totalNet <= 0 Then _ErrorAtMandatoryField = True
                        End If
                        If totalAmount <= 0 Then _ErrorAtMandatoryField = True
                    Else
                        If totalAmount <= 0 Then AddValidationError(_amountFieldName, _PreviewTable.Columns.Item(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", recNo + 1, _amountFieldName), recNo + 1, True)
                    End If

                    ' The length is measured on the stored text, so with DataLength 10 an
                    ' eleven-character amount such as '12345678901' is blocking.
                    If row(_amountFieldName).ToString.Length > CInt(TblBankFields(_amountFieldName).DataLength.Value) Then _ErrorAtMandatoryField = True
                End If

                recNo += 1
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region


End Class
