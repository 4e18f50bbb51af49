' Turns the rows of a shared preview table into a comma-separated invoice text file whose amount
' column is rounded to a number of decimals chosen by currency. The overrides all read and rewrite
' _PreviewTable in place: amount formatting, value-date stamping, length and content checks, and
' optional consolidation that groups rows and sums their amounts. Problems are recorded in
' _ValidationErrors, and _ErrorAtMandatoryField is raised for the serious ones.
' GenerateConsolidatedData replaces the table with grouped rows and then reruns formatting, header
' and trailer generation and every validation in a fixed order. GenerateFile then writes each
' row's fields in TblBankFields key order.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
''' <summary>
''' Column names are repeated as literal strings in the arrays below and in every method, so
''' renaming a column means changing each literal.
''' </summary>
Public Class CarrotInvoiceDataFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Consolidation and ConversionValidation index the amount column through this field, while the
    ''' other methods spell the same name out, so the two must stay identical.
    ''' </summary>
    Private Shared _amountFieldName As String = "Amount of Invoice"

    ''' <summary>
    ''' Only the group-by list contains "Consolidate Field"; GenerateConsolidatedData treats
    ''' grouping on that field alone as a special case.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"Invoice Date", "Invoice No", "Customer Code", "Customer Name", "Currency", "Account No", "Due Date", "Amount of Invoice", "Note", "Consolidate Field"}
    Private Shared _validreferenceFields() As String = {"Invoice Date", "Invoice No", "Customer Code", "Customer Name", "Currency", "Account No", "Due Date", "Amount of Invoice", "Note"}
    Private Shared _editableFields() As String = {"Invoice Date", "Invoice No", "Customer Code", "Customer Name", "Currency", "Account No", "Due Date", "Amount of Invoice", "Note"}
    ''' <summary>
    ''' In ValidateDataLength, an overlong value in a field that IsAutoTrimmable accepts only adds a
    ''' row error, while an overlong value in any other field also raises _ErrorAtMandatoryField.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Invoice No", "Currency", "Customer Code", "Customer Name", "Account No", "Note"}


    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Shared, so callers can read the editable list without creating an instance.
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

    ''' <summary>
    ''' Returns the same text as OutputFormatString, so the two must be kept in step.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "CARROTInvoice"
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
    Public Shared Function OutputFormatString() As String
        Return "CARROTInvoice"
    End Function
    ''' <summary>
    ''' Rounds each numeric amount to the decimals of its currency, e.g. "12.3456" becomes "12.346"
    ''' for KWD, "12" for JPY and "12.35" for any other code. Math.Round on a Decimal rounds halves
    ''' to even, so 12.345 gives "12.34" and a JPY amount of 2.5 gives "2".
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim recordCounter As Integer = 0
        Try
            For Each dataRow As DataRow In _PreviewTable.Rows
                ' Both operands of And are evaluated, so every row must have a Currency column
                ' even when TblBankFields lacks that key; rows with a blank currency are left as
                ' they are.
                If TblBankFields.ContainsKey("Currency") And dataRow.Item("Currency").ToString().Trim() <> "" Then

                    ' Non-numeric or blank amounts are skipped here and left for the later
                    ' validation steps to report.
                    If dataRow.Item("Amount of Invoice").ToString.Trim <> String.Empty And IsNumeric(dataRow.Item("Amount of Invoice").ToString()) Then
                        ' The code is upper-cased but not trimmed, so a value with surrounding
                        ' spaces takes the two-decimal branch.
                        Select Case dataRow.Item("Currency").ToString().ToUpper()
                            Case "BHD", "KWD", "OMR", "TND"
                                ' The pattern prints no group separators and at least one integer
                                ' digit, so 0.5 becomes "0.500".
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 3).ToString("##############0.000")

                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 0).ToString("##############0")
                            Case Else
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 2).ToString("##############0.00")
                        End Select
                    End If
                End If
                recordCounter += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on Conversion : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Every row's Invoice Date is overwritten with ValueDate in yyyy/MM/dd using the US culture,
    ''' which is the same pattern Validate later checks, with month and day padded to two digits.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each datarow As DataRow In _PreviewTable.Rows
                datarow.Item("Invoice Date") = ValueDate.ToString("yyyy/MM/dd", HelperModule.enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' When IsAmountInDollars is false, amounts are treated as minor units and divided by 100
    ''' before rounding, e.g. "12345" becomes 123.45, then "123.45" for most codes, "123" for JPY
    ''' and "123.450" for KWD. Rows with a blank currency are divided but not formatted.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        ' Starts at -1 and is incremented first, so inside the loop it is the zero-based row
        ' index, and the messages add one to give a 1-based record number.
        Dim recordCounter As Integer = -1
        Try
            For Each dataRow As DataRow In _PreviewTable.Rows
                recordCounter += 1
                If dataRow.Item("Amount of Invoice").ToString() <> String.Empty Then
                    If Not _DataModel.IsAmountInDollars Then
                        dataRow.Item("Amount of Invoice") = Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()) / 100
                    End If
                    If dataRow.Item("Currency").ToString.Trim <> "" Then

                        Select Case dataRow.Item("Currency").ToString().ToUpper()
                            Case "BHD", "KWD", "OMR", "TND"
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 3).ToString("##############0.000")
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 0).ToString("##############0")
                            Case Else
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 2).ToString("##############0.00")
                        End Select
                    End If
                End If
            Next
        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", recordCounter + 1, "Amount of Invoice"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", recordCounter + 1, "Amount of Invoice"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same currency rounding as GenerateOutputFormat but without the division by 100, for amounts
    ''' already held in major units.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim recordCounter As Integer = -1
        Try
            For Each dataRow As DataRow In _PreviewTable.Rows
                recordCounter += 1
                If dataRow.Item("Amount of Invoice").ToString() <> String.Empty Then
                    If dataRow.Item("Currency").ToString.Trim <> "" Then

                        Select Case dataRow.Item("Currency").ToString().ToUpper()
                            Case "BHD", "KWD", "OMR", "TND"
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 3).ToString("##############0.000")
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 0).ToString("##############0")
                            Case Else
                                dataRow.Item("Amount of Invoice") = Math.Round(Convert.ToDecimal(dataRow.Item("Amount of Invoice").ToString()), 2).ToString("##############0.00")
                        End Select
                    End If

                End If
            Next
        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", recordCounter + 1, "Amount of Invoice"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", recordCounter + 1, "Amount of Invoice"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the text length of every bank field except the amount with its DataLength. For
    ''' example, a 12-character value in a field with length 10 adds an error carrying the 1-based
    ''' record and column numbers. The amount's own length is judged in ConversionValidation
    ''' instead.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            Dim recordCounter As Integer = 0
            For Each dataRow As DataRow In _PreviewTable.Rows
                For Each fieldKey As String In TblBankFields.Keys
                    If Not fieldKey.Equals("Amount of Invoice") Then
                        If dataRow.Item(fieldKey).ToString().Length > TblBankFields(fieldKey).DataLength.Value Then
                            Dim format As New FileFormatError
                            format.ColumnName = fieldKey
                            ' The column ordinal is zero-based, so one is added to report a
                            ' 1-based column number.
                            format.ColumnOrdinalNo = _PreviewTable.Columns(fieldKey).Ordinal + 1
                            format.Description = String.Format(MsgReader.GetString("E09020050"), "Record", recordCounter + 1, fieldKey, TblBankFields(fieldKey).DataLength.Value)
                            format.RecordNo = recordCounter + 1
                            _ValidationErrors.Add(format)
                            If Not IsAutoTrimmable(fieldKey) Then
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                Next
                recordCounter += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks each row: both dates must parse as yyyy/MM/dd, the currency must appear in the
    ''' allowed list when one is configured, and the amount must be numeric, positive unless
    ''' consolidated, and within the digit limits.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim recordCounter As Integer = 0
        Dim decimalData As Decimal = 0
        Dim Separator As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Dim localDateTime As DateTime
        Try
            For Each dataRow As DataRow In _PreviewTable.Rows
                If dataRow.Item("Invoice Date").ToString() <> "" Then
                    If Not HelperModule.IsDateDataType(dataRow.Item("Invoice Date").ToString(), "", "yyyy/MM/dd", localDateTime) Then
                        AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", recordCounter + 1, "Invoice Date"), recordCounter + 1)
                    End If
                End If

                If dataRow.Item("Currency").ToString() <> String.Empty Then
                    Dim IsCurrCodeInPLists As Boolean = False
                    ' The Currency field's DefaultValue holds the allowed codes, separated by
                    ' commas; when it is empty, any currency passes. Matching ignores case, but
                    ' the items are not trimmed, so a list written as "USD, SGD" only matches "
                    ' SGD" with its leading space.
                    If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso TblBankFields("Currency").DefaultValue.Length > 0 Then
                        Dim PLists() As String = TblBankFields("Currency").DefaultValue.Split(","c)
                        For Each str As String In PLists
                            If dataRow.Item("Currency").ToString.Equals(str, StringComparison.InvariantCultureIgnoreCase) Then
                                IsCurrCodeInPLists = True
                                Exit For
                            End If
                        Next

                        ' This error is added directly rather than through AddValidationError, and
                        ' it always raises _ErrorAtMandatoryField.
                        If IsCurrCodeInPLists = False Then
                            Dim format As New FileFormatError
                            format.ColumnName = "Currency"
                            format.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
                            format.Description = String.Format("Record: {0} Field: 'Currency' is not a valid 'Currency'.", recordCounter + 1)
                            format.RecordNo = recordCounter + 1
                            _ValidationErrors.Add(format)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                End If

                If dataRow.Item("Due Date").ToString() <> "" Then
                    If Not HelperModule.IsDateDataType(dataRow.Item("Due Date").ToString(), "", "yyyy/MM/dd", localDateTime) Then
                        AddValidationError("Due Date", _PreviewTable.Columns("Due Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", recordCounter + 1, "Due Date"), recordCounter + 1)
                    End If
                End If

                ' A blank amount skips every amount check below.
                If dataRow.Item("Amount of Invoice") <> "" Then
                    If Not Decimal.TryParse(dataRow.Item("Amount of Invoice").ToString(), decimalData) Then
                        AddValidationError("Amount of Invoice", _PreviewTable.Columns("Amount of Invoice").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordCounter + 1, "Amount of Invoice"), recordCounter + 1)
                    Else
                        ' After consolidation, a non-positive single row is allowed here because
                        ' ConversionValidation judges the summed totals instead.
                        If Not IsConsolidated AndAlso decimalData <= 0 Then
                            AddValidationError("Amount of Invoice", _PreviewTable.Columns("Amount of Invoice").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", recordCounter + 1, "Amount of Invoice"), recordCounter + 1, False)
                        End If

                        ' Decimal keeps the scale of the parsed text, so "1.2000" prints as
                        ' "1.2000" and fails the three-place rule, while "1234.5678" has 4 integer
                        ' digits and 4 decimals. Whole numbers have no point and skip both checks.
                        If decimalData.ToString().IndexOf(".") > 0 Then
                            If decimalData.ToString.Substring(0, decimalData.ToString.IndexOf(".")).Length > 15 Then
                                AddValidationError("Amount of Invoice", _PreviewTable.Columns("Amount of Invoice").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 15 integers.", "Record", recordCounter + 1, "Amount of Invoice"), recordCounter + 1)
                            End If

                            If decimalData.ToString.Substring(decimalData.ToString.IndexOf(".") + 1).Length > 3 Then
                                AddValidationError("Amount of Invoice", _PreviewTable.Columns("Amount of Invoice").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 3 decimal places.", "Record", recordCounter + 1, "Amount of Invoice"), recordCounter + 1)
                            End If
                        End If

                        ' For zero-decimal currencies, the raw text length is capped at 15, which
                        ' counts any sign, point and decimals, so "123456789012345.0" (17
                        ' characters) fails.
                        If (dataRow.Item("Currency").ToString().ToUpper() = "VND" Or dataRow.Item("Currency").ToString().ToUpper() = "JPY" Or dataRow.Item("Currency").ToString().ToUpper() = "KRW" Or dataRow.Item("Currency").ToString().ToUpper() = "CLP" Or dataRow.Item("Currency").ToString().ToUpper() = "TWD") Then
                            If dataRow.Item("Amount of Invoice").ToString().Length > 15 Then
                                AddValidationError("Amount of Invoice", _PreviewTable.Columns("Amount of Invoice").Ordinal + 1, String.Format("{0}: {1} Field: '{2}' should not include more than 15 integers.", "Record", recordCounter + 1, "Amount of Invoice"), recordCounter + 1)
                            End If
                        End If
                    End If
                End If

                recordCounter += 1
            Next

        Catch ex As Exception
            Throw New Exception("Error on validating Records: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Groups preview rows that share the same values in GroupByFields into one row with the summed
    ''' amount and with reference fields joined by commas. It then replaces _PreviewTable with the
    ''' grouped rows and reruns formatting and validation. An empty group list changes nothing.
    ''' Grouping only on Consolidate Field when every value is blank clears IsConsolidated and
    ''' returns.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        If GroupByFields.Count = 0 Then
            Exit Sub
        Else
            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then

                Dim bCFExists As Boolean = False
                For Each drow As DataRow In _PreviewTable.Rows
                    If drow("Consolidate Field").ToString.Trim <> String.Empty Then
                        bCFExists = True
                        Exit For
                    End If
                Next

                If bCFExists = False Then
                    IsConsolidated = False
                    Exit Sub
                End If

            End If
        End If

        ' Both arrays get at least one slot even for empty lists, and reference slot 0 is preset
        ' to blank, so an empty reference list leaves one blank entry that the later loops skip
        ' through their Trim.Length checks.
        Dim GroupByColumns(CInt(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))) As String
        Dim ReferenceColumnValues(CInt(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1)), 1) As String
        ReferenceColumnValues(0, 0) = ""
        ReferenceColumnValues(0, 1) = ""
        Dim strFilter As String
        For cntr As Integer = 0 To GroupByFields.Count - 1
            GroupByColumns(cntr) = GroupByFields(cntr)
        Next

        ' AppendText is paired with reference fields by position; a reference field with no
        ' matching text gets an empty prefix.
        For cntr As Integer = 0 To ReferenceFields.Count - 1
            If cntr < AppendText.Count Then
                ReferenceColumnValues(cntr, 0) = AppendText(cntr)
            Else
                ReferenceColumnValues(cntr, 0) = ""
            End If
            ReferenceColumnValues(cntr, 1) = ReferenceFields(cntr)
        Next

        strFilter = String.Empty
        Dim filterList As New List(Of String)
        Dim amount As Decimal = 0
        ' Indexed by reference position, so at most ten reference fields fit.
        Dim strReference(9) As String
        Dim amountCounter As Integer = -1
        ' Every amount must parse before anything is changed; the first unparsable row throws with
        ' its 1-based record number.
        For Each dRow As DataRow In _PreviewTable.Rows
            amountCounter += 1
            If dRow.Item("Amount of Invoice") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", amountCounter + 1, "Amount of Invoice"))
            Else
                Dim tempAmt As String = dRow.Item("Amount of Invoice").ToString()
                Dim amount1 As Decimal = 0
                If Not Decimal.TryParse(tempAmt, amount1) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", amountCounter + 1, "Amount of Invoice"))
                End If
            End If
        Next

        Try
            ' The view is the preview table's DefaultView, so the RowFilter changes below filter
            ' _PreviewTable itself. The new table has every column typed as String.
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable

            For Each dColumn As DataColumn In _PreviewTable.Columns
                'Create the dynamic table for consolidated data
                _consolidatedData.Columns.Add(dColumn.ColumnName, GetType(String))
            Next

            ' Group names are matched against TblBankFields keys ignoring case and replaced with
            ' the key's own spelling, so the filters and the row lookups use exact column names.
            For cntr As Integer = 0 To GroupByColumns.GetUpperBound(0)
                If GroupByColumns(cntr).Trim.Length <> 0 Then
                    For Each key As String In TblBankFields.Keys
                        If key.ToUpper() = GroupByColumns(cntr).ToUpper() Then
                            GroupByColumns(cntr) = key
                        End If
                    Next
                End If
            Next

            ' Builds one filter per distinct combination of group values, in order of first
            ' appearance, e.g. Currency = 'USD' AND Customer Code = 'C01', with names and quotes
            ' escaped. The "1=1" seed lets every term start with " AND " and is stripped
            ' afterwards.
            For Each drow As DataRow In _PreviewTable.Rows
                strFilter = "1=1"
                For Each column As String In GroupByColumns
                    If Not IsNothingOrEmptyString(column) Then
                        'Escape special characters in the filter
                        strFilter = String.Format("{0} AND {1} = '{2}'", strFilter, EscapeSpecialCharsForColumnName(column), EscapeSingleQuote(drow.Item(column).ToString()))
                    End If
                Next
                strFilter = strFilter.Replace("1=1 AND ", "")
                strFilter = strFilter.Replace("1=1", "")
                If strFilter <> "" AndAlso filterList.IndexOf(strFilter) = -1 Then
                    filterList.Add(strFilter)
                End If
            Next

            For cntr As Integer = 0 To ReferenceColumnValues.GetUpperBound(0)
                If ReferenceColumnValues(cntr, 1).Trim.Length <> 0 Then
                    For Each key As String In TblBankFields.Keys
                        If key.ToUpper = ReferenceColumnValues(cntr, 1).ToUpper Then
                            ReferenceColumnValues(cntr, 1) = key
                        End If
                    Next
                End If
            Next

            ' Each group is filtered in turn, and its amounts are summed while its reference
            ' values are collected.
            For Each str As String In filterList
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = str
                If _consolidatedDataView.Count > 0 Then
                    For i As Integer = 0 To ReferenceColumnValues.GetUpperBound(0)
                        If ReferenceColumnValues(i, 1).Trim.Length <> 0 Then
                            strReference(i) = ReferenceColumnValues(i, 0).ToString()
                        End If
                    Next

                    amount = 0
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    For Each drv As DataRowView In _consolidatedDataView
                        'Negative payment option: amounts are computed as negative
                        If _isNegativePaymentOption = True Then
                            drv.Item(_amountFieldName) = Convert.ToDecimal(drv.Item(_amountFieldName).ToString()) * -1
                        End If
                        amount += Convert.ToDecimal(drv.Item(_amountFieldName).ToString())
                        For j As Integer = 0 To ReferenceColumnValues.GetUpperBound(0)
                            If ReferenceColumnValues(j, 1).Trim.Length <> 0 Then
                                ' Each reference starts with its append text and gains each row's
                                ' value plus a comma, e.g. "INV:" with A1 and A2 gives
                                ' "INV:A1,A2,"; the Substring below drops the final comma.
                                strReference(j) = strReference(j) & drv.Item(ReferenceColumnValues(j, 1).ToString()) & ","
                            End If
                        Next
                    Next

                    Dim drNew As DataRow
                    drNew = _consolidatedData.NewRow

                    ' The new row copies every bank field from the group's first row, so fields
                    ' that are neither grouped nor referenced take that row's values. Every
                    ' TblBankFields key must therefore be a preview column.
                    firstRow.Item(_amountFieldName) = amount.ToString()

                    'Updated to support dynamic fields from the file format
                    For Each key As String In TblBankFields.Keys
                        drNew(key) = firstRow.Item(key)
                        drNew(_amountFieldName) = amount.ToString()
                    Next

                    For cntr As Integer = 0 To ReferenceColumnValues.GetUpperBound(0)
                        If ReferenceColumnValues(cntr, 1).Trim.Length <> 0 Then


                            drNew(ReferenceColumnValues(cntr, 1)) = strReference(cntr).Substring(0, strReference(cntr).Length - 1)

                        End If

                    Next


                    _consolidatedData.Rows.Add(drNew)
                End If
            Next

            ' Rows.Count ignores the view's filter, so this is the row count before grouping.
            _totalRecordCount = _PreviewTable.Rows.Count

            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count

                ' The preview table is replaced by a copy of the grouped rows, so all its columns
                ' are now strings, and the view assigned above stays attached to the old table.
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy
            Else
                _consolidatedRecordCount = 0
            End If

            ' Errors from the ungrouped rows are discarded. FormatOutput runs first so that the
            ' length and digit checks see the rounded totals.
            ValidationErrors.Clear()
            FormatOutput()
            'Regenerate the Header and Trailer Record if it present
            GenerateHeader()
            GenerateTrailer()

            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()

        Catch ex As MagicException
            Throw New MagicException(ex.Message.ToString())
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per row: the bank fields in TblBankFields key order, without Consolidate
    ''' Field, each wrapped in the enclosure character and separated by commas. Lines are joined
    ''' with CRLF and there is none after the last line. The result is whatever SaveTextToFile
    ''' returns.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim blnCompleted As Boolean
        Dim outputText As String = String.Empty
        Dim tempString As String = String.Empty
        Dim EnclosureCharacter As String
        Dim recordCounter As Integer = 0

        Dim lastRecord As Integer = _PreviewTable.Rows.Count - 1
        Dim tmpMasterTemplateNonFixed As MasterTemplateNonFixed

        ' The Is comparison demands exactly MasterTemplateNonFixed, so a derived type is rejected
        ' as well.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            'This condition is added to support multiple file formats in a single screen
            tmpMasterTemplateNonFixed = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        If HelperModule.IsNothingOrEmptyString(tmpMasterTemplateNonFixed.EnclosureCharacter) Then
            EnclosureCharacter = ""
        Else
            EnclosureCharacter = tmpMasterTemplateNonFixed.EnclosureCharacter.Trim
        End If

        Try
            For Each dataRow As DataRow In _PreviewTable.Rows
                tempString = String.Empty
                Dim IsFirstField As Boolean = True

                For Each fieldKey As String In TblBankFields.Keys
                    If Not fieldKey.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                        If fieldKey.Equals("Amount of Invoice", StringComparison.InvariantCultureIgnoreCase) Then
                            ' The amount is written as its absolute value, and Decimal keeps its
                            ' scale, so "-15.00" becomes "15.00". A blank or non-numeric amount
                            ' throws a FormatException, reported below with a 1-based record
                            ' number.
                            dataRow.Item(fieldKey) = Math.Abs(Convert.ToDecimal(dataRow.Item(fieldKey))).ToString()
                        End If
                        tempString = tempString & IIf(IsFirstField, "", ",")
                        IsFirstField = False

                        tempString = tempString & EnclosureCharacter & dataRow.Item(fieldKey).ToString() & EnclosureCharacter
                    End If
                Next

                ' recordCounter is compared with the last row index to leave out the trailing line
                ' break.
                outputText += tempString + IIf(recordCounter = lastRecord, "", vbCrLf)
                recordCounter += 1
            Next
            blnCompleted = SaveTextToFile(outputText, _outputFile)
        Catch ex As FormatException
            Throw New MagicException(String.Format("Record: {0} Field: 'Amount of Invoice' has invalid value", recordCounter + 1))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)
        End Try

        Return blnCompleted
    End Function

    ''' <summary>
    ''' Re-checks each parsable amount. When consolidated, a non-positive total adds a visible
    ''' error. Otherwise it only raises _ErrorAtMandatoryField, because Validate has already
    ''' reported the row. An amount longer than its DataLength raises the flag without a row error,
    ''' and unparsable amounts are skipped here.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amount As Decimal = 0
        Dim recordCounter As Integer = 0
        For Each row As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(CStr(row(_amountFieldName)), amount) Then
                If IsConsolidated Then
                    If amount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", recordCounter + 1, _amountFieldName), recordCounter + 1)
                    End If
                Else
                    If amount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                If row(_amountFieldName).ToString().Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If

            End If

            recordCounter += 1
        Next
    End Sub

End Class
