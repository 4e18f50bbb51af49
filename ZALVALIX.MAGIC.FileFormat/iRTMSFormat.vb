' Validates, consolidates and writes the payment rows in _PreviewTable as comma-separated text,
' adding advice lines under each row and optionally encrypting the file through an external
' process. ValidateDataLength, Validate and ConversionValidation record per-row errors through
' AddValidationError and may set _ErrorAtMandatoryField; CustomiRTMSValidate is an empty hook that
' runs last. GenerateConsolidatedData merges rows that share the chosen fields, replaces
' _PreviewTable with the merged rows, and then reruns formatting and every validation on them.
' FormatAmount shapes amounts by currency for both FormatOutput and GenerateFile, and GenerateFile
' upper-cases the built text before saving it.
Imports System.IO
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

Public MustInherit Class iRTMSFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Column name used for amount checks in this class, though several methods still index
    ''' "Amount" directly, so changing only this value would make them read different columns.
    ''' </summary>
    Private Shared _amountFieldName As String = "Amount"
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Checks every preview row against the DataLength of each bank field, using a 1-based record
    ''' number in its messages. Advice text is checked per advice line rather than as a whole, and
    ''' amounts without a decimal point get a shorter limit.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            ' Zero-based row counter; each error message and error entry uses iCnt + 1.
            Dim iCnt As Integer = 0
            Dim tempAdviceList As New List(Of String)
            Dim tempAdviceField As String = ""
            For Each dr As DataRow In _PreviewTable.Rows
                ' The advice list is reset for every row so that segments from the previous row
                ' are not checked again.
                tempAdviceList.Clear()
                For Each dcKey As String In TblBankFields.Keys
                    ' Account Currency has no length check here; the empty branch only stops it
                    ' from reaching the general check below.
                    If dcKey = "Account Currency" Then
                    ElseIf dcKey = "Transaction Advice" AndAlso Not HelperModule.IsNothingOrEmptyString(dr(dcKey)) Then

                        ' Splits the advice text the same way GenerateFile does, so each advice
                        ' line written to the file is what gets measured: the whole text,
                        ' fixed-size chunks, or delimiter-separated parts.
                        If _DataModel.IsAdviceRecordForEveryRow Then
                            tempAdviceList.Add(dr(dcKey).ToString)

                        ElseIf _DataModel.IsAdviceRecordAfterChar Then
                            tempAdviceField = dr(dcKey).ToString
                            ' Cuts AdviceRecordChar characters at a time; with a chunk size of 35,
                            ' a 80-character advice gives chunks of 35, 35 and a 10-character
                            ' remainder.
                            While tempAdviceField.Length > _DataModel.AdviceRecordChar
                                tempAdviceList.Add(tempAdviceField.Substring(0, _DataModel.AdviceRecordChar))
                                tempAdviceField = tempAdviceField.Remove(0, _DataModel.AdviceRecordChar)
                            End While
                            If tempAdviceField.Length > 0 Then
                                tempAdviceList.Add(tempAdviceField)
                            End If
                        ElseIf _DataModel.IsAdviceRecordDelimited Then
                            tempAdviceList.AddRange(dr(dcKey).ToString.Split(_DataModel.AdviceRecordDelimiter))
                        End If


                        For Each strTempAdvice As String In tempAdviceList
                            ' Each advice segment must fit within the advice field's DataLength on
                            ' its own.
                            If strTempAdvice.Length > TblBankFields(dcKey).DataLength.Value Then
                                AddValidationError(dcKey, _PreviewTable.Columns(dcKey).Ordinal + 1, String.Format(MsgReader.GetString("E09020050"), "Record", iCnt + 1, dcKey, TblBankFields(dcKey).DataLength.Value), iCnt + 1, False)
                            End If
                        Next


                    ElseIf dcKey.Equals(AmountFieldName) And Not dr(dcKey).ToString.Contains(".") Then
                        ' A whole amount is allowed three characters fewer than the field length,
                        ' matching the ".00" that FormatAmount appends; with DataLength 15,
                        ' "1234567890123" (13 digits) is rejected because it exceeds 12.
                        If dr(dcKey).ToString.Length > TblBankFields(dcKey).DataLength.Value - 3 Then
                            AddValidationError(dcKey, _PreviewTable.Columns(dcKey).Ordinal + 1, String.Format(MsgReader.GetString("E09020051"), "Record", iCnt + 1, dcKey, TblBankFields(dcKey).DataLength.Value - 3), iCnt + 1, False)
                        End If
                    ElseIf dr(dcKey).ToString.Length > TblBankFields(dcKey).DataLength.Value Then
                        AddValidationError(dcKey, _PreviewTable.Columns(dcKey).Ordinal + 1, String.Format(MsgReader.GetString("E09020050"), "Record", iCnt + 1, dcKey, TblBankFields(dcKey).DataLength.Value), iCnt + 1, False)

                        ' Over-long fields are also flagged as blocking unless the field is the
                        ' amount or IsAutoTrimmable reports that it can be cut to fit.
                        If Not dcKey.Equals(AmountFieldName, StringComparison.InvariantCultureIgnoreCase) AndAlso Not IsAutoTrimmable(dcKey) Then
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                Next

                iCnt += 1
            Next

        Catch ex As Exception
            ' Any failure is rethrown as a MagicException carrying only the original message text.
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Checks per row that the value date parses and is not in the past, and that the amount is
    ''' numeric, positive when not consolidated, and has a decimal count that suits its currency.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim iCnt As Integer = 0
        Dim dOutDec As Decimal = 0
        Dim ValueDate As DateTime
        For Each dr As DataRow In _PreviewTable.Rows
            ' Value Date is parsed with the bank field's DateFormat; a date before today gives one
            ' error, and a date that cannot be parsed gives a different one.
            If HelperModule.IsDateDataType(dr("Value Date").ToString, "", TblBankFields("Value Date").DateFormat, ValueDate, True) Then
                If ValueDate.CompareTo(DateTime.Today) < 0 Then
                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09030070"), "Record", iCnt + 1, "Value Date"), iCnt + 1, True)
                End If
            Else
                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", iCnt + 1, "Value Date"), iCnt + 1, True)
            End If

            ' An empty amount is skipped here; only non-empty values are parsed and checked.
            If dr(_amountFieldName) <> "" Then
                If Decimal.TryParse(dr(_amountFieldName), dOutDec) Then
                    ' Consolidated data skips this check because ConversionValidation reports
                    ' non-positive totals instead.
                    If Not IsConsolidated Then
                        If dOutDec <= 0 Then
                            AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", iCnt + 1, _amountFieldName), iCnt + 1, False)
                        End If
                    End If
                    ' For the iRTMSRM format with a currency present, JPY, KRW and TWD must be
                    ' whole; every other case, including an empty currency, uses the JPY/IDR rule
                    ' below.
                    If Not HelperModule.IsNothingOrEmptyString(dr("Currency")) And FileFormatName.ToUpper = "iRTMSRM".ToUpper Then
                        Select Case dr("Currency")
                            Case "JPY", "KRW", "TWD"
                                ' Decimal keeps trailing zeros from the source text, so "100.00"
                                ' parses to a value whose string still contains "." and is
                                ' rejected for these currencies.
                                If dOutDec.ToString.IndexOf(".") > 0 Then
                                    AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050072"), "Record", iCnt + 1, "Amount"), iCnt + 1, True)
                                End If
                            Case Else
                                If dOutDec.ToString.IndexOf(".") > 0 Then
                                    ' Counts the digits after the point: 12.345 leaves "345",
                                    ' three digits, which is more than two, so it is an error;
                                    ' 12.30 passes.
                                    If (dOutDec.ToString.Substring(dOutDec.ToString.IndexOf(".") + 1).Length > 2) Then
                                        AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", iCnt + 1, "Amount"), iCnt + 1, True)
                                    End If
                                End If
                        End Select
                    Else
                        Select Case dr("Currency")
                            Case "JPY", "IDR"
                                If dOutDec.ToString.IndexOf(".") > 0 Then
                                    AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050072"), "Record", iCnt + 1, "Amount"), iCnt + 1, True)
                                End If
                            Case Else
                                If dOutDec.ToString.IndexOf(".") > 0 Then
                                    If (dOutDec.ToString.Substring(dOutDec.ToString.IndexOf(".") + 1).Length > 2) Then
                                        AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", iCnt + 1, "Amount"), iCnt + 1, True)
                                    End If
                                End If
                        End Select
                    End If
                Else
                    ' A non-empty amount that does not parse as Decimal is reported as a
                    ' conversion error.
                    AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", iCnt + 1, _amountFieldName), iCnt + 1, True)
                End If
            End If

            iCnt += 1
        Next

        ' Runs after all rows are checked, so derived formats can add their own checks on the same
        ' preview table.
        CustomiRTMSValidate()

    End Sub

    Protected Overridable Sub CustomiRTMSValidate()
    End Sub

    ''' <summary>
    ''' Writes the single ValueDate to every row using the bank field's date format, after turning
    ''' "D" and "Y" into the "d" and "y" that .NET date patterns use; "DD/MM/YYYY" becomes
    ''' "dd/MM/yyyy". The en-US culture keeps the output independent of the machine's settings.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                dr("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), HelperModule.enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException($"Error on Applying Value Date: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Reformats each amount that parses as Decimal through FormatAmount using the row's currency;
    ''' amounts that do not parse are left untouched for Validate to report.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim decVal As Decimal
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr("Amount").ToString, decVal) Then
                ' decVal was parsed before this separator removal, and the next line overwrites
                ' the cell with the formatted value of decVal.
                If _DataModel.ThousandSeparator <> "" Then dr("Amount") = dr("Amount").ToString.Replace(_DataModel.ThousandSeparator, "")
                dr("Amount") = FormatAmount(dr("Currency"), decVal)
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the data model says amounts are in cents, each numeric amount is divided by 100, so
    ''' "12345" becomes 123.45.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim intCnt As Integer = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ' intCnt is incremented before the row is processed, so the error messages carry a
                ' 1-based record number.
                intCnt += 1
                If Not HelperModule.IsNothingOrEmptyString(dr("Amount")) Then
                    Dim Amount As String = dr("Amount").ToString
                    Dim decVal As Decimal = 0
                    If Decimal.TryParse(Amount, decVal) AndAlso _DataModel.IsAmountInCents Then
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString) / 100
                    End If
                End If
            Next
        Catch ae As ArithmeticException
            ' Arithmetic and format failures are turned into separate messages that name the
            ' failing record.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intCnt, " Amount"))
        Catch fe As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intCnt, " Amount"))
        End Try

    End Sub

    ''' <summary>
    ''' Merges rows that share the same values in GroupByFields into one row, either summing the
    ''' amount or keeping the first row's amount, and joins each reference field's values with
    ''' commas, prefixed by its AppendText entry. An empty GroupByFields list does nothing.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))

        If Not GroupByFields.Count = 0 Then

            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            ' When the only grouping field is "Consolidate Field" and it is blank in every row,
            ' consolidation is switched off and the table is left as it is.
            If (GroupByFields.Count = 1) And GroupByFields.Contains("Consolidate Field") Then
                Dim bFlag As Boolean = False
                For Each drv As DataRow In _PreviewTable.Rows
                    If Not drv("Consolidate Field").ToString.Trim = String.Empty Then
                        bFlag = True
                        Exit For
                    End If
                Next
                If Not bFlag Then
                    Me.IsConsolidated = False
                    Exit Sub
                End If
            End If
            ' GroupByFields is known to be non-empty here, so the array has exactly
            ' GroupByFields.Count slots.
            Dim strGroupByFields() As String = New String(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) {}
            ' Column 0 holds the append text and column 1 the field name. An empty ReferenceFields
            ' still gets one row, which is filled with "" below so that the later Trim calls do
            ' not fail on Nothing.
            Dim strReferenceFields(,) As String = New String(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) {}

            strReferenceFields(0, 0) = ""
            strReferenceFields(0, 1) = ""

            For iCnt As Integer = 0 To GroupByFields.Count - 1
                strGroupByFields(iCnt) = GroupByFields(iCnt)
            Next

            For iCnt As Integer = 0 To ReferenceFields.Count - 1
                ' Append texts are matched to reference fields by position; reference fields
                ' without one get an empty prefix.
                If iCnt < AppendText.Count Then
                    strReferenceFields(iCnt, 0) = AppendText(iCnt)
                Else
                    strReferenceFields(iCnt, 0) = ""
                End If
                strReferenceFields(iCnt, 1) = ReferenceFields(iCnt)
            Next
            Dim rowFilter As String = String.Empty
            Dim lstRowFilter As New List(Of String)
            Dim amount As Decimal = 0

            ' Indexed by reference field position; each slot starts with its append text and
            ' collects comma-joined values for the current group.
            Dim arrReference(41) As String
            Dim num As Integer = 0

            ' Every amount must be present and numeric before any grouping starts, because the
            ' loops below call Convert.ToDecimal without checks.
            For Each dr As DataRow In _PreviewTable.Rows
                num += 1
                If dr("Amount") Is Nothing Then
                    Throw New ZALVALIX.MAGIC.Common.MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", num, "Amount"))
                Else

                    Dim tmpNum As String = dr("Amount").ToString
                    Dim tmpDec As Decimal = 0
                    If Not Decimal.TryParse(tmpNum, tmpDec) Then
                        Throw New ZALVALIX.MAGIC.Common.MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", num, "Amount"))
                    End If
                End If
            Next

            Try

                ' The view is the preview table's own DefaultView, so the negation below writes
                ' straight into the preview rows.
                _consolidatedDataView = _PreviewTable.DefaultView
                _consolidatedData = New DataTable

                For Each dc As DataColumn In _PreviewTable.Columns
                    ' Every consolidated column is a String, whatever type the preview column had.
                    _consolidatedData.Columns.Add(dc.ColumnName, GetType(String))
                Next

                ' Case-insensitive lookup that replaces each group-by name with the exact bank
                ' field key, so the column indexing below finds it.
                For i As Integer = 0 To strGroupByFields.GetUpperBound(0)
                    If Not strGroupByFields(i).Trim.Length = 0 Then
                        For Each dcKey As String In TblBankFields.Keys
                            If dcKey.ToUpper = strGroupByFields(i).ToUpper Then
                                strGroupByFields(i) = dcKey
                            End If
                        Next
                    End If
                Next

                For Each drv As DataRow In _PreviewTable.Rows
                    ' Builds one filter per row. The "1=1" seed makes every field join with " AND
                    ' " and is removed afterwards; grouping on Currency and Value Date gives
                    ' something like "Currency = 'USD' AND <Value Date column> = '01/02/2024'",
                    ' after the escape helpers have processed the column name and the value.
                    rowFilter = "1=1"
                    For Each str As String In strGroupByFields
                        If Not HelperModule.IsNothingOrEmptyString(str) Then
                            rowFilter = String.Format("{0} AND {1} = '{2}'", rowFilter, HelperModule.EscapeSpecialCharsForColumnName(str), HelperModule.EscapeSingleQuote(drv(str).ToString))
                        End If
                    Next
                    rowFilter = rowFilter.Replace("1=1 AND ", "")
                    rowFilter = rowFilter.Replace("1=1", "")
                    If Not rowFilter = "" Then
                        ' Rows that produce the same filter text belong to the same group, so each
                        ' distinct filter is kept only once, in first-seen order.
                        If lstRowFilter.IndexOf(rowFilter) = -1 Then
                            lstRowFilter.Add(rowFilter)
                        End If
                    End If
                Next

                For i As Integer = 0 To strReferenceFields.GetUpperBound(0)
                    If Not strReferenceFields(i, 1).Trim.Length = 0 Then
                        For Each dcKey As String In TblBankFields.Keys
                            If dcKey.ToUpper = strReferenceFields(i, 1).ToUpper Then
                                strReferenceFields(i, 1) = dcKey
                            End If
                        Next
                    End If
                Next

                For Each str As String In lstRowFilter
                    ' Clearing the filter before setting the next one resets the view, and its
                    ' Count, to the new group.
                    _consolidatedDataView.RowFilter = String.Empty
                    _consolidatedDataView.RowFilter = str


                    If (_consolidatedDataView.Count > 0) Then

                        For i As Integer = 0 To strReferenceFields.GetUpperBound(0)
                            If Not strReferenceFields(i, 1).Trim.Length = 0 Then
                                ' Each reference slot is restarted with its append text for every
                                ' group, so values do not carry over between groups.
                                arrReference(i) = strReferenceFields(i, 0).ToString
                            End If
                        Next

                        amount = 0
                        Dim firstRow As DataRow = _consolidatedDataView(0).Row
                        For Each drv As DataRowView In _consolidatedDataView
                            ' With the negative payment option, each stored amount in the group is
                            ' flipped in sign before it is used.
                            If _isNegativePaymentOption Then drv(_amountFieldName) = Convert.ToDecimal(drv(_amountFieldName).ToString) * -1
                            ' Summing adds every row's amount; otherwise the amount is taken from
                            ' the first row of the group on every pass.
                            If Me.IsCheckedSumAmount Then
                                amount += Convert.ToDecimal(drv(_amountFieldName).ToString)
                            Else
                                amount = Convert.ToDecimal(firstRow(_amountFieldName).ToString)
                            End If

                            For i As Integer = 0 To strReferenceFields.GetUpperBound(0)
                                If Not strReferenceFields(i, 1).Trim.Length = 0 Then
                                    ' Each value is followed by a comma; with append text "INV:"
                                    ' and values A1 and A2, the slot becomes "INV:A1,A2,".
                                    arrReference(i) &= drv(strReferenceFields(i, 1).ToString) & ","
                                End If
                            Next
                        Next

                        Dim drTemp As DataRow = _consolidatedData.NewRow()
                        ' The merged amount is also written back into the group's first preview
                        ' row.
                        firstRow(_amountFieldName) = amount.ToString
                        For Each dcKey As String In TblBankFields.Keys
                            ' Copies every bank field from the group's first row, so non-grouped
                            ' fields take that row's values.
                            drTemp(dcKey) = firstRow(dcKey)
                            drTemp(_amountFieldName) = amount.ToString
                        Next

                        For i As Integer = 0 To strReferenceFields.GetUpperBound(0)
                            If Not strReferenceFields(i, 1).Trim.Length = 0 Then
                                ' Drops the trailing comma, turning "INV:A1,A2," into "INV:A1,A2".
                                drTemp(strReferenceFields(i, 1)) = arrReference(i).Substring(0, arrReference(i).Length - 1)
                            End If
                        Next
                        _consolidatedData.Rows.Add(drTemp)

                    End If

                Next

                ' The record count from before merging is kept in _totalRecordCount, and the
                ' merged count is kept separately.
                _totalRecordCount = _PreviewTable.Rows.Count

                If _consolidatedData.Rows.Count > 0 Then
                    _consolidatedRecordCount = _consolidatedData.Rows.Count
                    ' The preview table is replaced by a copy of the merged rows only when at
                    ' least one group was produced.
                    _PreviewTable.Rows.Clear()
                    _PreviewTable = _consolidatedData.Copy
                Else
                    _consolidatedRecordCount = 0
                End If

                ' Old errors refer to rows that no longer exist, so the list is cleared and
                ' rebuilt by running formatting, header, trailer and every validation again on the
                ' merged rows.
                ValidationErrors.Clear()

                FormatOutput()
                GenerateHeader()
                GenerateTrailer()

                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()
            Catch ex As ZALVALIX.MAGIC.Common.MagicException
                ' Known errors are rethrown as a new MagicException with the same message; any
                ' other failure gets a generic consolidation prefix.
                Throw New ZALVALIX.MAGIC.Common.MagicException(ex.Message.ToString())
            Catch ex As Exception
                Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds one comma-separated line per preview row plus one line per advice segment,
    ''' upper-cases the whole text and saves it, encrypting it first when the master template
    ''' requires. Returns False only when saving the text fails.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim tempRow As String = ""
        Dim TempOutput As String = ""
        Dim tempCount As Integer = 0
        Dim tempAdviceList As New List(Of String)
        Dim tempAdviceField As String = ""
        Dim blnReturnValue As Boolean
        Dim TempOutputFile As String

        Dim lineCount As Integer = 0
        Dim totalLineCount As Integer = _PreviewTable.Rows.Count - 1

        Dim objMasterTemplate As MasterTemplateNonFixed
        Dim encloseText As String

        blnReturnValue = False
        ' The template type must be exactly MasterTemplateNonFixed; a derived type is rejected
        ' too.
        If _objMaster.GetType = GetType(MasterTemplateNonFixed) Then
            objMasterTemplate = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New ZALVALIX.MAGIC.Common.MagicException("Invalid master Template")
        End If
        ' The enclosure character, trimmed, wraps every written value; when it is missing or
        ' empty, values are written bare.
        If HelperModule.IsNothingOrEmptyString(objMasterTemplate.EnclosureCharacter) Then
            encloseText = ""
        Else
            encloseText = objMasterTemplate.EnclosureCharacter.Trim
        End If

        For Each dr As DataRow In _PreviewTable.Rows
            tempAdviceList.Clear()
            ' tempCount counts the keys processed so far, except Account Currency, so when "Serial
            ' No. AR" is reached it is that key's position in the row.
            tempCount = 0
            tempRow = ""

            For Each dcKey As String In TblBankFields.Keys 'Shift int dynamic index to avoid hardcoding
                If dcKey = "Amount" Then
                    ' The amount is written without sign and then reformatted by currency, and
                    ' this also changes the preview row itself.
                    dr(dcKey) = Math.Abs(Convert.ToDecimal(dr(dcKey).ToString))
                    dr(dcKey) = FormatAmount(dr("Currency"), Convert.ToDecimal(dr(dcKey).ToString))
                End If
                If dcKey = "Account Currency" Then
                Else
                    'Changes for Advice Record
                    If TblBankFields(dcKey).Detail = "Transaction" Then
                        ' Transaction fields are joined with commas, with no comma before the
                        ' first; Consolidate Field is never written.
                        If Not dcKey.Equals("Consolidate Field") Then tempRow &= IIf(tempRow = "", "", ",") & encloseText & dr(dcKey).ToString & encloseText
                    ElseIf TblBankFields(dcKey).Detail = "Advice" Then
                        ' The advice block is produced once, when the "Serial No. AR" key is
                        ' reached, and only when the row has Transaction Advice text.
                        If dcKey = "Serial No. AR" Then
                            If Not HelperModule.IsNothingOrEmptyString(dr("Transaction Advice")) Then
                                ' Uses the same three splitting modes as ValidateDataLength, so
                                ' the lengths checked there match the lines written here.
                                If _DataModel.IsAdviceRecordForEveryRow Then
                                    tempAdviceList.Add(dr("Transaction Advice").ToString)

                                ElseIf _DataModel.IsAdviceRecordAfterChar Then
                                    tempAdviceField = dr("Transaction Advice").ToString
                                    While tempAdviceField.Length > _DataModel.AdviceRecordChar
                                        tempAdviceList.Add(tempAdviceField.Substring(0, _DataModel.AdviceRecordChar))
                                        tempAdviceField = tempAdviceField.Remove(0, _DataModel.AdviceRecordChar)
                                    End While
                                    If tempAdviceField.Length > 0 Then
                                        tempAdviceList.Add(tempAdviceField)
                                    End If
                                ElseIf _DataModel.IsAdviceRecordDelimited Then
                                    tempAdviceList.AddRange(dr("Transaction Advice").ToString.Split(_DataModel.AdviceRecordDelimiter))
                                End If

                                For Each adviceField As String In tempAdviceList
                                    tempRow &= vbCrLf
                                    ' Each advice line repeats the row's values from column
                                    ' tempCount up to the fourth-from-last column, read by
                                    ' position, so it depends on the preview columns following the
                                    ' bank field key order.
                                    For i As Int32 = tempCount To _PreviewTable.Columns.Count - 4
                                        tempRow &= IIf(i = tempCount, "", ",") & encloseText & dr(i).ToString & encloseText
                                    Next
                                    tempRow &= "," & encloseText & adviceField & encloseText
                                Next

                            End If
                        End If
                    End If
                    tempCount += 1
                End If
            Next

            ' Rows are separated by CRLF with none after the last row; totalLineCount is the last
            ' row's index.
            TempOutput &= tempRow & IIf(lineCount = totalLineCount, "", vbCrLf)
            lineCount += 1
        Next

        If objMasterTemplate.EncryptCustomerOutputFile Then
            ' The plain text goes to a temporary file: the last 18 characters of the output path
            ' are replaced by "tempFile.txt", and the encrypted result is written to
            ' OutputFileName.
            TempOutputFile = _outputFile.Substring(0, (_outputFile.Length - 18)) & "tempFile.txt"
        Else
            TempOutputFile = OutputFileName
        End If

        ' The whole output, advice text included, is upper-cased before saving.
        If SaveTextToFile(UCase(TempOutput), TempOutputFile) Then
            If objMasterTemplate.EncryptCustomerOutputFile Then
                ' The plain temporary file is deleted whether or not encryption succeeds.
                Try
                    EncryptNormalOutput(GIROENGnu147, TempOutputFile, OutputFileName)
                Finally
                    Dim fiTemp As New FileInfo(TempOutputFile)
                    If fiTemp.Exists Then
                        fiTemp.Delete()
                    End If
                End Try

            End If

            ' Returns True once the text is saved; an encryption failure is thrown rather than
            ' returned as False.
            blnReturnValue = True
        Else
            blnReturnValue = False
        End If

        Return blnReturnValue

    End Function

    ''' <summary>
    ''' Runs after conversion; in consolidated data a total of zero or less is reported as an error,
    ''' while in other data it only sets _ErrorAtMandatoryField.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim dOutDec As Decimal = 0
        Dim iCount As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), dOutDec) Then
                If IsConsolidated Then
                    If dOutDec <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", iCount + 1, _amountFieldName), iCount + 1, True)
                    End If
                Else
                    If dOutDec <= 0 Then
                        _ErrorAtMandatoryField = True

                    End If
                End If
                ' An amount longer than the field length also sets _ErrorAtMandatoryField, after
                ' formatting has added any decimals.
                If dr(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            iCount += 1
        Next
    End Sub

    ''' <summary>
    ''' Starts the executable at GiroGPG, using its folder as --homedir, to encrypt argInputFile to
    ''' the mygiro_normal recipient as armored output in argOutputFile, and waits for it to finish.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        Dim keysFolder As String = System.IO.Path.GetDirectoryName(GiroGPG)

        Dim strParams As String = " --output """ & argOutputFile & """ -er mygiro_normal " _
                          & " --armor """ & argInputFile & """"

        strParams = "--homedir """ & keysFolder & """" & strParams

        Dim p As Process = Process.Start(GiroGPG, strParams)

        p.WaitForExit()
        ' A non-zero exit code is the only failure signal; it raises an exception, which
        ' GenerateFile lets propagate after removing its temporary file.
        If (p.ExitCode <> 0) Then
            p.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        Else

            p.Close()
            p.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Returns the amount as text using the same currency groups as Validate: iRTMSRM treats JPY,
    ''' KRW and TWD as having no decimals, and other formats treat JPY and IDR that way.
    ''' </summary>
    Private Function FormatAmount(ByVal currency As String, ByVal amount As Decimal) As String

        Dim _amount As String = String.Empty

        If FileFormatName.ToUpper = "iRTMSRM".ToUpper Then
            Select Case currency
                ' For these currencies the value keeps its default string form, e.g. 1500 stays
                ' "1500"; rejecting decimals is left to Validate.
                Case "JPY", "KRW", "TWD"
                    If amount.ToString.IndexOf(".") = 0 Then
                        _amount = amount.ToString("###########0")
                    Else
                        _amount = amount
                    End If
                Case Else
                    ' Up to two decimals are padded to exactly two, so 5.5 becomes "5.50"; more
                    ' decimals, such as 5.125, are kept as they are.
                    If amount.ToString.IndexOf(".") > 0 Then
                        If (amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length <= 2) Then
                            _amount = amount.ToString("###########0.00")
                        Else
                            _amount = amount
                        End If
                    Else
                        ' A whole amount gets two decimals, so 5 becomes "5.00".
                        _amount = amount.ToString("###########0.00")
                    End If
            End Select
        Else
            Select Case currency
                Case "JPY", "IDR"
                    If amount.ToString.IndexOf(".") = 0 Then
                        _amount = amount.ToString("###########0")
                    Else
                        _amount = amount
                    End If
                Case Else
                    If amount.ToString.IndexOf(".") > 0 Then
                        If (amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length <= 2) Then
                            _amount = amount.ToString("###########0.00")
                        Else
                            _amount = amount
                        End If
                    Else
                        _amount = amount.ToString("###########0.00")
                    End If
            End Select
        End If

        Return _amount

    End Function

End Class
