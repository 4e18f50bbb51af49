' Collapses the rows of the preview table into one row for each distinct combination of group-by
' values. Each collapsed row sums the amounts, joins the reference-field values, and then rebuilds
' the header and trailer and reruns the validation passes. GenerateConsolidatedData swaps
' _PreviewTable for the consolidated copy, so ValidateDataLength and ConversionValidation, called
' at its end, check the collapsed rows rather than the originals. The remaining members are
' standalone helpers: an IBAN-style mod-97 check, a settlement-currency lookup, a purpose-code
' rule, character substitution driven by an XML file, and length calculations for wrapped name and
' address lines. ReplaceUnacceptedChar uses AcceptedCharacters, which ListOfLatinChar fills,
' position by position against UnacceptedCharacters.
Option Explicit On
Imports System.Collections.Generic
Imports System.IO
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Text.RegularExpressions

Partial Public Class CMSSFormat
    Inherits BaseFileFormat

#Region "Consolidation"
    ''' <summary>
    ''' Does nothing when GroupByFields is empty. When the only group-by field is "Consolidate
    ''' Field" and that column is blank on every row, it sets IsConsolidated to False and returns
    ''' without touching the table.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        'Added consolidate field 
        If GroupByFields.Count <> 0 Then
            'only execute the part below if the group by field is only only Consolidate Fields
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") = True Then
                Dim blnHasTemplateField As Boolean = False
                ' Stops at the first row with a non-blank consolidate value, since one such row is
                ' enough to go ahead.
                For Each row As DataRow In _PreviewTable.Rows
                    If Not row("Consolidate Field").ToString.Trim = String.Empty Then
                        blnHasTemplateField = True
                        Exit For
                    End If
                Next
                If blnHasTemplateField = False Then
                    IsConsolidated = False
                    Exit Sub
                End If
            End If
            'End added consolidate field
            Dim IdxGroupByFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
            ' Column 0 of each row holds the text to prepend and column 1 holds the reference
            ' field name. With no reference fields, a single row of blanks is kept so the later
            ' loops see an empty name and skip it.
            Dim IdxReferenceFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
            IdxReferenceFields(0, 0) = ""
            IdxReferenceFields(0, 1) = ""
            For idx = 0 To GroupByFields.Count - 1
                IdxGroupByFields(idx) = GroupByFields(idx)
            Next
            For idx = 0 To ReferenceFields.Count - 1
                ' When AppendText is shorter than ReferenceFields, the extra reference fields get
                ' no prefix.
                If idx < AppendText.Count Then
                    IdxReferenceFields(idx, 0) = AppendText(idx)
                Else
                    IdxReferenceFields(idx, 0) = ""
                End If
                IdxReferenceFields(idx, 1) = ReferenceFields(idx)
            Next
            Dim sGroupByFieldValue As String = String.Empty
            Dim selectionFilters As New List(Of String)
            Dim dblAmount As Decimal = 0
            ' Holds the running joined text for each reference field, indexed like the rows of
            ' IdxReferenceFields, so there is room for 31 reference fields.
            Dim referenceFieldValue(30) As String
            Try
                ' This is the table's own DefaultView, so setting RowFilter narrows _PreviewTable
                ' itself, and values written through the view change its rows.
                _consolidatedDataView = _PreviewTable.DefaultView
                _consolidatedData = New DataTable
                ' Every consolidated column is typed as String, whatever the source column type
                ' was, so amounts are stored as formatted text.
                For Each col As DataColumn In _PreviewTable.Columns
                    _consolidatedData.Columns.Add(col.ColumnName, GetType(String))
                Next
                ' Replaces each group-by name with the exact spelling of the matching
                ' TblBankFields key, compared case-insensitively, so later column lookups and the
                ' ContainsKey check succeed; e.g. "currency" becomes "Currency" when that is the
                ' key.
                For idx = 0 To IdxGroupByFields.GetUpperBound(0)
                    If Not IdxGroupByFields(idx).Trim.Length = 0 Then
                        For Each strKey As String In TblBankFields.Keys
                            If strKey.ToUpper = IdxGroupByFields(idx).ToUpper Then IdxGroupByFields(idx) = strKey
                        Next
                    End If
                Next
                'Added consolidate field
                For Each groupByField In IdxGroupByFields
                    ' Because this sits inside the Try, the exception is rewrapped below with the
                    ' "Error on Consolidating records" prefix.
                    If Not TblBankFields.ContainsKey(groupByField) Then
                        Throw New Exception("Group by field not defined in Master Template")
                    End If
                Next
                'End added consolidate field
                For Each dr As DataRow In _PreviewTable.Rows
                    ' Seeds the filter with "1=1" so every clause can be appended with " AND ".
                    ' For two group fields with row values USD and 001, it builds "1=1 AND <col1>
                    ' = 'USD' AND <col2> = '001'" before the seed is stripped.
                    sGroupByFieldValue = "1=1"
                    For Each groupByField In IdxGroupByFields
                        If Not HelperModule.IsNothingOrEmptyString(groupByField) Then
                            sGroupByFieldValue = String.Format("{0} AND {1} = '{2}'", sGroupByFieldValue, HelperModule.EscapeSpecialCharsForColumnName(groupByField), HelperModule.EscapeSingleQuote(dr(groupByField).ToString))
                        End If
                    Next
                    ' Removes the seed. If all group-by names are blank, the filter ends up empty
                    ' and the row adds no group.
                    sGroupByFieldValue = sGroupByFieldValue.Replace("1=1 AND ", "")
                    sGroupByFieldValue = sGroupByFieldValue.Replace("1=1", "")
                    If sGroupByFieldValue <> "" Then
                        ' Keeps only the first copy of each filter, so consolidated rows come out
                        ' in the order in which each group first appears.
                        If selectionFilters.IndexOf(sGroupByFieldValue) = -1 Then
                            selectionFilters.Add(sGroupByFieldValue)
                        End If
                    End If
                Next
                ' Same case-insensitive name alignment as for the group-by fields, applied to
                ' column 1 of the reference array.
                For idx = 0 To IdxReferenceFields.GetUpperBound(0)
                    If Not IdxReferenceFields(idx, 1).Trim.Length = 0 Then
                        For Each strKey As String In TblBankFields.Keys
                            If strKey.ToUpper = IdxReferenceFields(idx, 1).ToUpper Then IdxReferenceFields(idx, 1) = strKey
                        Next
                    End If
                Next
                'Added consolidate field
                For idx = 0 To IdxReferenceFields.GetUpperBound(0)
                    ' Blank reference names, including the placeholder row, are skipped rather
                    ' than rejected.
                    If Not IdxReferenceFields(idx, 1).Trim.Length = 0 Then
                        If Not TblBankFields.ContainsKey(IdxReferenceFields(idx, 1).ToString) Then
                            Throw New Exception("Reference field not defined in Master Template")
                        End If
                    End If
                Next
                'End added consolidate field
                For Each selectionFilter As String In selectionFilters
                    ' Clears the old filter before applying the next group's filter.
                    _consolidatedDataView.RowFilter = String.Empty
                    _consolidatedDataView.RowFilter = selectionFilter
                    Dim consolidatedRow As DataRow
                    If _consolidatedDataView.Count > 0 Then
                        For indexaux = 0 To IdxReferenceFields.GetUpperBound(0)
                            If Not IdxReferenceFields(indexaux, 1) = "" Then
                                ' Starts each reference accumulator with its append-text prefix
                                ' for this group.
                                referenceFieldValue(indexaux) = IdxReferenceFields(indexaux, 0).ToString
                            End If
                        Next
                        dblAmount = 0
                        For Each dataRowView As DataRowView In _consolidatedDataView
                            ' With the negative-payment option, each source amount is negated in
                            ' place in _PreviewTable before it is added, so the total is the sum
                            ' of the negated values.
                            If _isNegativePaymentOption Then
                                dataRowView(_amountFieldName) = Convert.ToDecimal(dataRowView(_amountFieldName).ToString) * -1
                            End If
                            ' Worked example: rows of 100.50 and 20 in one group give a total of
                            ' 120.50.
                            dblAmount = dblAmount + Convert.ToDecimal(dataRowView(_amountFieldName).ToString)
                            For indexaux = 0 To IdxReferenceFields.GetUpperBound(0)
                                If Not IdxReferenceFields(indexaux, 1).Trim.Length = 0 Then
                                    ' Appends each row's value followed by a comma, so prefix
                                    ' "INV:" with values A1 and A2 becomes "INV:A1,A2,".
                                    referenceFieldValue(indexaux) = referenceFieldValue(indexaux) & dataRowView(IdxReferenceFields(indexaux, 1).ToString) & ","
                                End If
                            Next
                        Next
                    End If
                    consolidatedRow = _consolidatedData.NewRow
                    ' The total is also written back into the first matching source row, which is
                    ' the row the consolidated row copies its other fields from.
                    _consolidatedDataView(0)(_amountFieldName) = dblAmount.ToString
                    ' Copies every bank field from the first row of the group. The amount is
                    ' reassigned and reformatted on every pass, so the formatting that sticks is
                    ' the one from the last pass, after Currency has been copied. Earlier passes
                    ' see an empty Currency and take the two-decimal branch.
                    For Each strFieldName As String In TblBankFields.Keys
                        consolidatedRow(strFieldName) = _consolidatedDataView(0)(strFieldName)
                        'assign the consolidated amount
                        consolidatedRow(_amountFieldName) = dblAmount.ToString

                        If Not consolidatedRow(_amountFieldName).ToString = String.Empty Then
                            ' Chooses the decimals from the currency code. 120.5 in KWD becomes
                            ' "120.500", 1234.6 in JPY becomes "1235", and 120.5 in any other
                            ' currency becomes "120.50". The reformatting targets the column named
                            ' "Amount" directly.
                            Select Case consolidatedRow("Currency").ToString.ToUpper()
                                Case "TND", "KWD", "BHD", "OMR"
                                    consolidatedRow("Amount") = Convert.ToDecimal(consolidatedRow("Amount").ToString).ToString("###########0.000")
                                Case "TWD", "JPY", "KRW", "VND", "CLP"
                                    consolidatedRow("Amount") = Convert.ToDecimal(consolidatedRow("Amount").ToString).ToString("###########0")
                                Case Else
                                    consolidatedRow("Amount") = Convert.ToDecimal(consolidatedRow("Amount").ToString).ToString("###########0.00")
                            End Select
                        End If
                    Next

                    For indexaux = 0 To IdxReferenceFields.GetUpperBound(0)
                        If Not IdxReferenceFields(indexaux, 1).Trim.Length = 0 Then
                            ' Drops the trailing comma, so "INV:A1,A2," is stored as "INV:A1,A2".
                            ' The Substring relies on at least one value having been appended.
                            consolidatedRow(IdxReferenceFields(indexaux, 1)) = referenceFieldValue(indexaux).Substring(0, referenceFieldValue(indexaux).Length - 1)
                        End If
                    Next

                    _consolidatedData.Rows.Add(consolidatedRow)
                Next
                ' The total count records how many rows existed before consolidation.
                _totalRecordCount = _PreviewTable.Rows.Count
                If _consolidatedData.Rows.Count > 0 Then
                    _consolidatedRecordCount = _consolidatedData.Rows.Count
                    ' The preview table is replaced only when at least one group was built.
                    ' Otherwise it stays as it was and the consolidated count is 0.
                    _PreviewTable.Rows.Clear()
                    _PreviewTable = _consolidatedData.Copy
                Else
                    _consolidatedRecordCount = 0
                End If
                ' Clears earlier errors, then regenerates the header and trailer and reruns
                ' formatting and every validation pass over the consolidated rows, in this order.
                ValidationErrors.Clear()
                Me.GenerateHeader()
                Me.GenerateTrailer()
                FormatOutput()
                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()
            Catch ex As Exception
                ' Rewraps any failure as a plain Exception that carries only the original message
                ' text.
                Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks every bank field of every row against its DataLength and records one error per
    ''' oversize value, with 1-based record numbers. Advice contents are split into records first,
    ''' and each record is checked. Amounts in the listed zero-decimal currencies are capped at 14
    ''' characters instead of DataLength. Amount errors always set _ErrorAtMandatoryField, while
    ''' other fields set it only when they are not auto-trimmable.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim validationError As FileFormatError
        Try
            Dim lineCnt As Integer = 0
            Dim dataFieldValueList As New List(Of String)
            Dim adviceData As String = ""
            For Each dr As DataRow In _PreviewTable.Rows
                ' Cleared once per row. Only the Advice Contents branch adds to the list, so
                ' pieces from one row never mix with another's.
                dataFieldValueList.Clear()

                For Each dataFieldName As String In TblBankFields.Keys
                    If dataFieldName = "Advice Contents" AndAlso Not HelperModule.IsNothingOrEmptyString(dr(dataFieldName)) Then
                        'Added consolidate field
                        If _DataModel.IsAdviceRecordForEveryRow Then
                            dataFieldValueList.Add(dr(dataFieldName).ToString)
                        ElseIf _DataModel.IsAdviceRecordAfterChar Then
                            adviceData = dr(dataFieldName).ToString
                            ' Cuts the advice into chunks of AdviceRecordChar characters. With a
                            ' limit of 10, a 25-character advice yields pieces of 10, 10 and 5.
                            While adviceData.Length > _DataModel.AdviceRecordChar
                                dataFieldValueList.Add(adviceData.Substring(0, _DataModel.AdviceRecordChar))
                                adviceData = adviceData.Remove(0, _DataModel.AdviceRecordChar)
                            End While
                            If adviceData.Length > 0 Then
                                dataFieldValueList.Add(adviceData)
                            End If
                        ElseIf _DataModel.IsAdviceRecordDelimited Then
                            ' In delimited mode, each piece between delimiters is checked on its
                            ' own.
                            dataFieldValueList.AddRange(dr(dataFieldName).ToString.Split(_DataModel.AdviceRecordDelimiter))
                        End If
                        For Each dataFieldValue As String In dataFieldValueList
                            If dataFieldValue.Length > TblBankFields(dataFieldName).DataLength.Value Then
                                AddValidationError(dataFieldName, _PreviewTable.Columns(dataFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09020050"), "Record", lineCnt + 1, dataFieldName, TblBankFields(dataFieldName).DataLength.Value), lineCnt + 1, False)
                            End If
                        Next
                    ElseIf "Amount" = dataFieldName Then
                        Select Case dr("Currency").ToString.ToUpper()
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                ' For these currencies, a 15-character amount string is flagged
                                ' even if the field's DataLength would allow it.
                                If dr(dataFieldName).ToString.Length > 14 Then
                                    validationError = New FileFormatError
                                    With validationError
                                        .ColumnName = dataFieldName
                                        .ColumnOrdinalNo = _PreviewTable.Columns(dataFieldName).Ordinal + 1
                                        .Description = String.Format(MsgReader.GetString("E09020050"), "Record", lineCnt + 1, dataFieldName, "14. Maximum length is '14' for Currency code: TWD, JPY, KRW, VND and CLP")
                                        .RecordNo = lineCnt + 1
                                    End With
                                    _ValidationErrors.Add(validationError)
                                    _ErrorAtMandatoryField = True
                                End If
                            Case Else
                                If dr(dataFieldName).ToString.Length > TblBankFields(dataFieldName).DataLength.Value Then
                                    validationError = New FileFormatError
                                    With validationError
                                        .ColumnName = dataFieldName
                                        .ColumnOrdinalNo = _PreviewTable.Columns(dataFieldName).Ordinal + 1
                                        .Description = String.Format(MsgReader.GetString("E09020050"), "Record", lineCnt + 1, dataFieldName, TblBankFields(dataFieldName).DataLength.Value)
                                        .RecordNo = lineCnt + 1
                                    End With
                                    _ValidationErrors.Add(validationError)
                                    _ErrorAtMandatoryField = True
                                End If
                        End Select
                    ElseIf dr(dataFieldName).ToString.Length > TblBankFields(dataFieldName).DataLength.Value Then
                        validationError = New FileFormatError
                        With validationError
                            .ColumnName = dataFieldName
                            .ColumnOrdinalNo = _PreviewTable.Columns(dataFieldName).Ordinal + 1
                            .Description = String.Format(MsgReader.GetString("E09020050"), "Record", lineCnt + 1, dataFieldName, TblBankFields(dataFieldName).DataLength.Value)
                            .RecordNo = lineCnt + 1
                        End With
                        _ValidationErrors.Add(validationError)
                        ' Oversize auto-trimmable fields still get an error entry but do not set
                        ' the blocking flag.
                        If Not Me.IsAutoTrimmable(dataFieldName) Then
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Next
                lineCnt += 1
            Next
        Catch ex As Exception
            ' Rewraps any failure as a MagicException, keeping only the message.
            Throw New MagicException("Error on validating Data Length: " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only rows whose amount parses as a Decimal are checked. When IsConsolidated is set, a total
    ''' of zero or less adds error E09050082 for that record, e.g. a group whose amounts net to 0.
    ''' When it is not set, a non-positive amount only sets _ErrorAtMandatoryField, as does an
    ''' amount string longer than DataLength.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim dblAmount As Decimal = 0
        Dim lineCnt As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), dblAmount) Then
                If IsConsolidated = True Then
                    If dblAmount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", lineCnt + 1, _amountFieldName), lineCnt + 1, True)
                    End If
                Else
                    If dblAmount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                If dr(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            lineCnt += 1
        Next
    End Sub

    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        ' The keyring home is the folder holding the gpg program that GiroGPG names.
        Dim gpgHomeDirectory As String = System.IO.Path.GetDirectoryName(GiroGPG)
        ' Encrypts to the fixed recipient named here (-e with -r) and writes ASCII-armored output,
        ' with both paths quoted so spaces in them survive.
        Dim arguments As String = " --output " & ControlChars.Quote & argOutputFile & ControlChars.Quote & " -er mygiro_normal  --armor " & ControlChars.Quote & argInputFile & ControlChars.Quote
        ' Puts --homedir ahead of the other options.
        arguments = "--homedir " & ControlChars.Quote & gpgHomeDirectory & ControlChars.Quote & arguments
        Dim proc As Process = Process.Start(GiroGPG, arguments)
        Try
            ' Blocks until gpg exits. A non-zero exit code is raised as an exception, and the
            ' Finally still releases the process handle.
            proc.WaitForExit()
            If proc.ExitCode <> 0 Then
                Throw New Exception("Failed to encrypt normal file!")
            End If
        Finally
            proc.Close()
            proc.Dispose()
        End Try
    End Sub
#End Region

#Region "Validate Settlement Account Number"

    ''' <summary>
    ''' Returns True only when cur matches, ignoring case, one of the comma-separated codes in the
    ''' Currency field's DefaultValue; e.g. a default of "USD,SGD" accepts "sgd". Entries are
    ''' compared as split, without trimming.
    ''' </summary>
    Private Function IsValidSettlementAC(ByVal cur As String) As Boolean

        Dim blnValid As Boolean = False
        ' An empty or missing default means no currency is accepted.
        If Not HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) Then
            If TblBankFields("Currency").DefaultValue.Length > 0 Then
                Dim arrCurrencyCode As String() = TblBankFields("Currency").DefaultValue.Split(",")
                For Each thiscode As String In arrCurrencyCode
                    If cur.Equals(thiscode, StringComparison.InvariantCultureIgnoreCase) Then
                        blnValid = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return blnValid

    End Function

#End Region

#Region "Validate IBAN Account"
    ''' <summary>
    ''' Applies a mod-97 check. The first four characters move to the end, each uppercase letter A
    ''' to Z becomes 10 to 35, and the resulting digit string must leave remainder 1. AcNo needs at
    ''' least four characters for the first Substring.
    ''' </summary>
    Private Function IsValidIBANAccount(ByVal AcNo As String) As Boolean
        Dim Valid As Boolean = False
        Dim IBANAccount As String
        Dim i As Integer = 0
        Dim charToFind As Char = "A"
        IBANAccount = AcNo.Substring(4) + AcNo.Substring(0, 4)
        Dim sb2 As New System.Text.StringBuilder(IBANAccount)
        i = 10
        ' Runs 26 times, replacing A with 10, then B with 11, and so on up to Z with 35.
        Do
            sb2.Replace(charToFind.ToString, i.ToString)
            charToFind = Chr(Asc(charToFind) + 1) 'A to B then B to C
            i = i + 1 'number to replace next number + 1
        Loop While i <= 35
        IBANAccount = sb2.ToString()
        ' Reduces the number five characters at a time: the leading chunk is replaced by its
        ' remainder mod 97. E.g. "1234567" gives 12345 mod 97 = 26, leaving " 2667", and 2667 mod
        ' 97 = 48, which is not 1, so the result is False.
        Do While Len(IBANAccount) > 5
            Dim part1 As String = Left(IBANAccount, 5)
            If Len(IBANAccount) > 5 Then IBANAccount = Right(IBANAccount, Len(IBANAccount) - 5)
            IBANAccount = Str(CLng(Format(part1, "")) Mod 97) & IBANAccount
        Loop
        If CLng(Format(IBANAccount, "")) Mod 97 = 1 Then
            Valid = True
        Else
            Valid = False
        End If
        Return Valid
    End Function
#End Region

#Region "Purpose Codes"
    ''' <summary>
    ''' True only for the exact, case-sensitive code "MYR" with an amount strictly above sampleAmt.
    ''' E.g. 50000.01 against 50000 is True, and an equal amount or "myr" is False.
    ''' </summary>
    Private Function isPurposeRequired(ByVal cur As String, ByVal Amt As Double, ByVal sampleAmt As Double) As Boolean

        isPurposeRequired = False
        If cur.Equals("MYR") AndAlso Amt > sampleAmt Then
            isPurposeRequired = True
        End If

    End Function
#End Region

    ''' <summary>
    ''' Pads src in place, through ByRef, with spaces up to max_len, so "ABC" with 5 becomes "ABC
    ''' ". A string already at or beyond max_len is unchanged because the loop runs zero times.
    ''' </summary>
    Private Sub PadTrailingSpaces(ByRef src As String, ByVal max_len As Integer)
        Dim icnt As Integer = 0
        Dim padlen As Integer = max_len - src.Length
        For icnt = 1 To padlen
            src = src + " "
        Next
    End Sub

    'iBan Checking '-------------'
    Public Function validate_iban(ByVal myaccount As String) As Boolean
        ' Runs the same chunked mod-97 reduction as IsValidIBANAccount, but on the string exactly
        ' as given. There is no rearranging and no letter substitution, so the input must already
        ' be all digits or CLng will fail.
        Dim Valid As Boolean
        Dim IBANAccount As String
        IBANAccount = myaccount

        Do While Len(IBANAccount) > 5
            Dim part1 As String = Left(IBANAccount, 5)
            If Len(IBANAccount) > 5 Then IBANAccount = Right(IBANAccount, Len(IBANAccount) - 5)
            IBANAccount = Str(CLng(Format(part1, "")) Mod 97) & IBANAccount
        Loop
        If CLng(Format(IBANAccount, "")) Mod 97 = 1 Then
            Valid = True
        Else
            Valid = False
        End If
        Return Valid

    End Function

    ''' <summary>
    ''' Reads UnacceptedChar.xml from the application folder and collects the UNACCEPTED and
    ''' ACCEPTED attributes of each CHARACTER element, in document order. It stores the accepted
    ''' values, split on commas, in AcceptedCharacters and returns the unaccepted values as one
    ''' comma-joined string.
    ''' </summary>
    Public Function ListOfLatinChar() As String
        Dim ListUnaccept As String = ""
        Dim ListAccept As String = ""
        Dim filepath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UnacceptedChar.xml")
        Dim reader As New Xml.XmlTextReader(filepath)
        ' With no resolver, the reader does not fetch external entities or DTDs referenced by the
        ' file.
        reader.XmlResolver = Nothing
        Try           '=============Retrieve Unaccepted character and accepted================='
            Do While (reader.Read())
                If reader.Name.ToString() = "CHARACTER" Then
                    If reader.HasAttributes = True Then
                        While (reader.MoveToNextAttribute())
                            If reader.Name = "UNACCEPTED" Then
                                ListUnaccept = ListUnaccept + reader.Value() + ","
                            End If
                            If reader.Name = "ACCEPTED" Then
                                ListAccept = ListAccept + reader.Value() + ","
                            End If
                        End While
                    End If
                End If
            Loop
            ' Drops the trailing comma. If the file yields no values, Length - 1 is -1 and Remove
            ' throws, which the Catch rethrows with only the message.
            ListUnaccept = ListUnaccept.Remove(ListUnaccept.Length - 1, 1)
            ListAccept = ListAccept.Remove(ListAccept.Length - 1, 1)
            AcceptedCharacters = ListAccept.Split(",")
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        Finally
            ' The file is closed whether or not reading succeeded.
            reader.Close()
        End Try
        Return ListUnaccept
    End Function

    ''' <summary>
    ''' Stops at the first character of UnacceptedCharacters found anywhere in the value.
    ''' </summary>
    Public Function CheckUnacceptedCharExists(ByVal sFieldValue As String) As Boolean
        For Each chara As Char In UnacceptedCharacters
            If sFieldValue.Contains(chara) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' First swaps each character of UnacceptedCharacters for the AcceptedCharacters entry at the
    ''' same index. Then every character outside letters, digits, whitespace and the listed
    ''' punctuation becomes a space. A null or empty value is returned untouched.
    ''' </summary>
    Public Function ReplaceUnacceptedChar(ByVal sFieldValue As String) As String
        Dim aux As Integer
        ' The allowed set is digits, ASCII letters, whitespace, the escaped punctuation run, and
        ' -, = and ]. Any other character, such as an unmapped symbol, matches and is replaced.
        Dim pattern As String = "[^0-9A-Za-z\s" & System.Text.RegularExpressions.Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") & "\-\=\]]"
        Dim regex As New Regex(pattern, RegexOptions.Compiled)
        If HelperModule.IsNothingOrEmptyString(sFieldValue) Then
            Return sFieldValue
        Else
            For Each chara As Char In UnacceptedCharacters
                If sFieldValue.Contains(chara) Then
                    sFieldValue = sFieldValue.Replace(chara, AcceptedCharacters(aux))
                End If
                ' The index advances for every unaccepted character, even when it is absent, so
                ' the two lists stay aligned position by position.
                aux = aux + 1
            Next
            sFieldValue = regex.Replace(sFieldValue.ToString, " ")
            Return sFieldValue
        End If
    End Function

    ''' <summary>
    ''' Returns the combined length of name and address after the name is laid out in 35-character
    ''' lines. The Vietnam branch, taken when vBTDT is True, handles intermediary names, beneficiary
    ''' names and other fields separately. The other branch carries overflow words from the name
    ''' into the front of the address.
    ''' </summary>
    Public Function CheckAddressFieldLength(ByVal BankName As String, ByVal BankAddress As String, ByVal Field As String, ByVal vBTDT As Boolean) As Integer
        Dim LineName As String
        Dim idx As Int16
        If HelperModule.CMSSCOUNTRY.Equals("VIETNAM") AndAlso vBTDT <> False Then
            If Field = "Interm" Then
                BankName = ReplaceUnacceptedChar(BankName.ToString)
                BankAddress = ReplaceUnacceptedChar(BankAddress.ToString)
                'Long Length checking'
                If BankName.ToString.Length >= 35 Then
                    LineName = BankName.ToString.Substring(0, 35)
                    If Not LineName.Chars(34).Equals(" ") Then
                        ' Finds the last space within the first 35 characters. If there is none,
                        ' idx is -1, the whole name moves into LineName and BankName becomes
                        ' empty.
                        idx = LineName.LastIndexOf(" ")
                        LineName = BankName.ToString.Substring(idx + 1)
                        BankName = BankName.ToString.Substring(0, idx + 1)
                        ' length checking
                        If 35 + LineName.Length <= 70 Then
                            PadTrailingSpaces(BankName, 35)
                        End If
                        BankName = BankName + LineName
                    End If
                End If
            ElseIf Field = "Bene" Then
                ' A beneficiary name shorter than 70 is padded to exactly 70. Otherwise the
                ' address just gains one space.
                If (BankName.ToString.Length) < 70 Then
                    PadTrailingSpaces(BankName, 70)
                Else
                    BankAddress = BankAddress + " "
                End If

            Else
                BankAddress = BankAddress + " "
            End If
        Else
            'VBTDT '
            If BankName.ToString.Length >= 35 Then
                ' Example: a 40-character name whose last space in the first 35 is at index 30
                ' keeps 31 characters padded to 35. Its last 9 characters plus a space go ahead of
                ' the address.
                LineName = BankName.ToString.Substring(0, 35)
                'End Of Line Checking '
                If Not LineName.Chars(34).Equals(" ") Then
                    idx = LineName.LastIndexOf(" ")
                    LineName = BankName.ToString.Substring(idx + 1)
                    BankName = BankName.ToString.Substring(0, idx + 1)
                    PadTrailingSpaces(BankName, 35)
                    BankAddress = LineName + " " + BankAddress
                Else
                    BankAddress = BankName.ToString.Substring(35) + " " + BankAddress
                End If
            Else
                ' A short name is padded to a full 35-character line, so a 20-character name with
                ' a 10-character address returns 45.
                PadTrailingSpaces(BankName, 35)
            End If
            If vBTDT <> True Then
                ' For a beneficiary bank when vBTDT is False and lenSWIFTBIC is positive, the name
                ' and address are replaced by fixed placeholders, so the function returns 11.
                If lenSWIFTBIC > 0 AndAlso Field = "BeneBank" Then
                    BankAddress = " "
                    BankName = "A:SWIFTBIC"
                End If
            End If
        End If
        Return BankName.ToString.Length + BankAddress.ToString.Length
    End Function

    ''' <summary>
    ''' Returns the name's length after the 35- and 70-character wrap steps. Each step rejoins its
    ''' two pieces in their original order, so the text and its length stay as given; e.g. a
    ''' 40-character name returns 40.
    ''' </summary>
    Public Function CheckNameFieldLength(ByVal BankName As String) As Integer
        'Long Length checking'
        Dim LineName As String
        Dim idx As Int16
        ' Trailing spaces are trimmed only for this threshold test, so a name padded out to 35
        ' with spaces does not enter the first step.
        If BankName.ToString.TrimEnd().Length >= 35 Then
            LineName = BankName.ToString()
            If Not String.Equals(LineName.Chars(34), " ") Then
                idx = LineName.Substring(0, 34).LastIndexOf(" ")
                LineName = BankName.ToString.Substring(idx + 1)
                BankName = BankName.ToString.Substring(0, idx + 1)
                BankName = BankName + LineName
            End If
        End If
        ' Runs only for names of at least 70 characters, so character index 69 always exists.
        If BankName.ToString.Length >= 70 Then
            LineName = BankName.ToString()
            If Not String.Equals(LineName.Chars(69), " ") Then
                idx = LineName.Substring(0, 69).LastIndexOf(" ")
                LineName = BankName.ToString.Substring(idx + 1)
                BankName = BankName.ToString.Substring(0, idx + 1)
                BankName = BankName + LineName
            End If
        End If
        Return BankName.ToString.Length
    End Function

End Class
