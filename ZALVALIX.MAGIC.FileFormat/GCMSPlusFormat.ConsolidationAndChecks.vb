' Merges preview rows that share the chosen group-by values into one row each, summing the amount
' and joining reference fields with commas. It then rebuilds header and trailer and re-runs the
' formatting and validation passes on the merged rows. Alongside this sit country-specific
' special-character replacement, length and amount checks, mod-97 IBAN checks, character mapping
' loaded from an XML list, and splitting of bank names over 35-character lines. State is shared
' through _PreviewTable, TblBankFields, the validation error list, the _ErrorAtMandatoryField flag
' and HelperModule.GCMSPLUSCOUNTRY, which ReplaceSWIFTCharacters sets and CheckAddressFieldLength
' reads.
Imports System.IO
Imports System.Xml
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions 'ZNOTES Enhancement -  MT202 new requirement file 1.0

Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat

#Region "Private Variables"


#End Region

#Region "Consolidate Process"

    ''' <summary>
    ''' Builds one output row per distinct combination of group-by values, then replaces
    ''' _PreviewTable with the merged rows and re-runs header, trailer, formatting and every
    ''' validation pass.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As System.Collections.Generic.List(Of String), ByVal ReferenceFields As System.Collections.Generic.List(Of String), ByVal AppendText As System.Collections.Generic.List(Of String))

        ' With no group-by fields nothing is merged and _PreviewTable is left untouched.
        If GroupByFields.Count = 0 Then
            Return
        End If

        ' When "Consolidate Field" is the only grouping key and every row has it blank, there is
        ' nothing to group, so IsConsolidated is cleared and the method returns early.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
            Dim IsConsolidate As Boolean = False
            For Each dRow As DataRow In _PreviewTable.Rows
                If Not dRow.Item("Consolidate Field").ToString().Trim() = String.Empty Then
                    IsConsolidate = True
                    Exit For
                End If
            Next
            If Not IsConsolidate Then
                IsConsolidated = False
                Return
            End If
        End If

        ' Both arrays get at least one slot, so an empty reference list yields a single blank pair
        ' that later loops see as blank and skip.
        Dim GroupByFieldsArray(If(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        Dim ReferenceFieldsArray(If(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
        ReferenceFieldsArray(0, 0) = ""
        ReferenceFieldsArray(0, 1) = ""

        For idx As Integer = 0 To GroupByFields.Count - 1
            GroupByFieldsArray(idx) = GroupByFields(idx)
        Next
        ' Pairs each reference field with the append text at the same position; with 3 reference
        ' fields and 2 append texts, the third gets an empty prefix.
        For idx As Integer = 0 To ReferenceFields.Count - 1
            If idx < AppendText.Count Then
                ReferenceFieldsArray(idx, 0) = AppendText(idx)
            Else
                ReferenceFieldsArray(idx, 0) = ""
            End If
            ReferenceFieldsArray(idx, 1) = ReferenceFields(idx)
        Next

        Dim sFilter As String = String.Empty
        Dim filters As New List(Of String)
        Dim dAmount As Decimal = 0.0
        ' One text accumulator per reference field, indexed the same way as ReferenceFieldsArray.
        Dim sAppendText(30) As String

        Try
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable

            ' The merged table copies every preview column, all typed as String, so formatted
            ' amounts can be stored as text.
            For Each dataFromcol As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(dataFromcol.ColumnName, GetType(System.String))
            Next

            ' Rewrites each group-by name to the exact key spelling used in TblBankFields (for
            ' example "currency" becomes "Currency"), so the row lookups that follow match.
            For idx As Integer = 0 To GroupByFieldsArray.GetUpperBound(0)
                If GroupByFieldsArray(idx).Trim().Length <> 0 Then
                    For Each bf As String In TblBankFields.Keys
                        If bf.ToUpper = GroupByFieldsArray(idx).ToUpper Then
                            GroupByFieldsArray(idx) = bf
                        End If
                    Next
                End If
            Next

            ' A group-by name that is not a template key stops the whole merge; the outer Catch
            ' rewraps the error.
            For Each item As String In GroupByFieldsArray
                If Not TblBankFields.ContainsKey(item) Then
                    Throw New Exception("Group by field not defined in Master Template")
                End If
            Next

            ' Builds a RowFilter expression per row from its group-by values and keeps each
            ' distinct expression once, in order of first appearance, which fixes the order of the
            ' merged rows.
            For Each drData As DataRow In _PreviewTable.Rows
                sFilter = "1=1"
                For Each str As String In GroupByFieldsArray
                    If Not IsNothingOrEmptyString(str) Then
                        sFilter = String.Format("{0} AND {1} = '{2}'", sFilter, EscapeSpecialCharsForColumnName(str), EscapeSingleQuote(drData(str).ToString()))
                    End If
                Next
                ' The "1=1" seed only makes the AND-joining uniform; stripping it leaves either an
                ' empty string or an expression that starts with the first equality term.
                sFilter = sFilter.Replace("1=1 AND ", "")
                sFilter = sFilter.Replace("1=1", "")
                If Not sFilter = "" AndAlso filters.IndexOf(sFilter) = -1 Then
                    filters.Add(sFilter)
                End If
            Next

            ' Reference names get the same case normalisation as the group-by names, but blank
            ' entries are allowed here because they stand for "no reference field".
            For idx As Integer = 0 To ReferenceFieldsArray.GetUpperBound(0)
                If ReferenceFieldsArray(idx, 1).Trim().Length <> 0 Then
                    For Each bf As String In TblBankFields.Keys
                        If bf.ToUpper = ReferenceFieldsArray(idx, 1).ToUpper Then
                            ReferenceFieldsArray(idx, 1) = bf
                        End If
                    Next
                End If
            Next
            For idx As Integer = 0 To ReferenceFieldsArray.GetUpperBound(0)
                If ReferenceFieldsArray(idx, 1).Trim().Length <> 0 AndAlso Not TblBankFields.ContainsKey(ReferenceFieldsArray(idx, 1).ToString()) Then
                    Throw New Exception("Reference field not defined in Master Template")
                End If
            Next

            ' Each filter narrows the shared DefaultView to one group's rows; clearing it first
            ' keeps the previous group's filter from lingering.
            For Each fil As String In filters
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = fil
                Dim drtmp As DataRow
                Dim firstRow As DataRow = _consolidatedDataView(0).Row
                If _consolidatedDataView.Count > 0 Then
                    ' Each accumulator is seeded with its append text; with prefix "INV:" and
                    ' references "A" and "B" it grows to "INV:A,B," and is trimmed to "INV:A,B"
                    ' when written.
                    For idx As Integer = 0 To ReferenceFieldsArray.GetUpperBound(0)
                        If Not ReferenceFieldsArray(idx, 1) = "" Then
                            sAppendText(idx) = ReferenceFieldsArray(idx, 0).ToString()
                        End If
                    Next
                    dAmount = 0
                    For Each drv As DataRowView In _consolidatedDataView
                        ' With the negative payment option, each amount is sign-flipped in the
                        ' underlying preview row before it is summed, so the total is also
                        ' negated.
                        If _isNegativePaymentOption Then
                            drv(_amountFieldName) = Convert.ToDecimal(drv(_amountFieldName).ToString()) * (-1)
                        End If
                        ' Amounts are summed as Decimal; 100.5 and 200 give 300.5.
                        dAmount += Convert.ToDecimal(drv(_amountFieldName).ToString())
                        For idx As Integer = 0 To ReferenceFieldsArray.GetUpperBound(0)
                            If ReferenceFieldsArray(idx, 1).Trim().Length <> 0 Then
                                sAppendText(idx) = sAppendText(idx) & drv(ReferenceFieldsArray(idx, 1).ToString()) & ","
                            End If
                        Next
                    Next
                End If
                drtmp = _consolidatedData.NewRow()
                'update the remittance amount for first row of consolidated table with total amount
                firstRow(_amountFieldName) = dAmount.ToString
                ' The merged row takes every template field from the group's first row, then the
                ' summed amount. "Remittance Amount" is formatted by currency: KWD 300.5 becomes
                ' "300.500", JPY 1500 stays "1500", and USD 300.5 becomes "300.50".
                For Each fld As String In TblBankFields.Keys
                    drtmp(fld) = firstRow(fld)
                    drtmp(_amountFieldName) = dAmount.ToString
                    If Not drtmp(_amountFieldName).ToString = String.Empty Then
                        Select Case drtmp("Currency").ToString().ToUpper()
                            Case "TND", "KWD", "BHD", "OMR"
                                drtmp("Remittance Amount") = Convert.ToDecimal(drtmp("Remittance Amount").ToString).ToString("###########0.000")
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                'OneFeeder Release 1.2 : Adding Currency Code CLP
                                drtmp("Remittance Amount") = Convert.ToDecimal(drtmp("Remittance Amount").ToString).ToString("###########0")
                            Case Else
                                drtmp("Remittance Amount") = Convert.ToDecimal(drtmp("Remittance Amount").ToString).ToString("###########0.00")
                        End Select
                    End If

                Next
                ' Writes each joined reference value, dropping the trailing comma left by the
                ' accumulation loop.
                For idx As Integer = 0 To ReferenceFieldsArray.GetUpperBound(0)
                    If ReferenceFieldsArray(idx, 1).Trim().Length <> 0 Then
                        drtmp(ReferenceFieldsArray(idx, 1)) = sAppendText(idx).Substring(0, sAppendText(idx).Length - 1)
                    End If
                Next
                _consolidatedData.Rows.Add(drtmp)
            Next

            ' The original row count is kept before the table is replaced; if no group produced a
            ' row, _PreviewTable stays as it was.
            _totalRecordCount = _PreviewTable.Rows.Count
            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy()
            Else
                _consolidatedRecordCount = 0
            End If
            ' Old errors are cleared because every check below runs again on the merged rows, and
            ' header and trailer are rebuilt since they depend on the new rows.
            ValidationErrors.Clear()
            GenerateHeader()
            GenerateTrailer()
            FormatOutput()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception carrying the original message with a
            ' prefix.
            Throw New Exception("Error on Consolidating records : " + ex.Message.ToString())
        End Try

    End Sub

#End Region

#Region "Replace special characters except SWIFT characters"
    ''' <summary>
    ''' Replace Special characters which are not mandated by SWIFT
    ''' Developed for India & Vietnam Country in GCMS Plus
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ReplaceSWIFTCharacters()
        ' The country is the first pipe-separated part of the sample value, upper-cased, and is
        ' stored in a shared field that CheckAddressFieldLength also reads.
        If TblBankFields.ContainsKey("Local Country") AndAlso TblBankFields("Local Country").BankSampleValue IsNot Nothing Then
            HelperModule.GCMSPLUSCOUNTRY = TblBankFields("Local Country").BankSampleValue.Split("|"c)(0).ToUpper()
        End If
        ' Local country details
        For Each rowFromTable As DataRow In _PreviewTable.Rows
            Dim ctr As Integer = 0
            ' Works on column ordinals 0 to 45, so the preview table needs at least 46 columns.
            Do While ctr <= 45
                'Replace special Charaters for Beneficiary Bank Address1 and Address2

                If (HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA")) Then
                    ' Ordinals 20 to 34 are left unchanged; for India, ordinal 29 is still
                    ' processed.
                    If ctr > 19 And ctr <= 34 And ctr <> 29 Then
                        ctr = ctr + 1
                        Continue Do
                    End If
                Else
                    If ctr > 19 And ctr <= 34 Then
                        ctr = ctr + 1
                        Continue Do
                    End If
                End If
                ' For Vietnam, ordinals 2, 8, 10, 13, 14, 15 and 16 also keep their "&" and "@".
                If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then

                    ' Added the check to restrict the additional special character replace
                    If ctr <> 13 AndAlso ctr <> 10 AndAlso ctr <> 14 Then
                        If ctr <> 16 AndAlso ctr <> 2 AndAlso ctr <> 15 AndAlso ctr <> 8 Then
                            rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("&", "AND")
                            rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("@", "AT")
                        End If
                    End If
                Else
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("&", "AND")
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("@", "AT")
                End If
                ' Payment Detail special char for India
                If _PreviewTable.Columns(ctr).ColumnName.ToUpper = "OPTION 10" AndAlso (HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA")) Then

                    ' In India's "Option 10" column these symbols become words; "5% <x>" becomes
                    ' "5PERCENT LESS THANxGREATER THAN".
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("#", "HASH")
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("$", "DOLLARS")
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("%", "PERCENT")
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace("<", "LESS THAN")
                    rowFromTable.Item(ctr) = rowFromTable.Item(ctr).ToString().Replace(">", "GREATER THAN")

                End If

                ctr = ctr + 1
            Loop

        Next

    End Sub
#End Region

#Region "ValidateDataLength"

    ''' <summary>
    ''' Checks every row against every template field's length, except the four country and
    ''' intermediary-name fields. Errors record the 1-based record number and column ordinal.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Dim errorMessage As FileFormatError
        Try
            Dim idx As Integer = 0
            For Each dr As DataRow In _PreviewTable.Rows
                For Each field As String In TblBankFields.Keys
                    If field <> "Bene Bank Country" AndAlso
                       field <> "Intermediary Bank Name" AndAlso
                       field <> "Intermediary Bank Country" AndAlso
                       field <> "Bene Country" Then

                        If "Remittance Amount" = field Then
                            Dim SearchCurrency As String

                            SearchCurrency = dr("Currency").ToString().ToUpper()
                            ' Zero-decimal currencies use a fixed 14-character limit on the amount
                            ' instead of the template length.
                            If SearchCurrency = "TWD" OrElse
                                SearchCurrency = "JPY" OrElse
                                SearchCurrency = "KRW" OrElse
                                SearchCurrency = "VND" OrElse
                                SearchCurrency = "CLP" Then
                                'OneFeeder Release 1.2 : Adding Currency Code CLP
                                If dr(field).ToString().Length > 14 Then
                                    errorMessage = New FileFormatError

                                    errorMessage.ColumnName = field
                                    errorMessage.ColumnOrdinalNo = _PreviewTable.Columns(field).Ordinal + 1
                                    errorMessage.Description = String.Format(MsgReader.GetString("E09020050"), "Record", idx + 1, field,
                                                                             "14. Maximum length is '14' for Currency code:" &
                                                                             " " & "TWD, JPY, KRW, VND and CLP")
                                    errorMessage.RecordNo = idx + 1
                                    _ValidationErrors.Add(errorMessage)
                                    ' An amount that is too long always sets the mandatory-error
                                    ' flag.
                                    _ErrorAtMandatoryField = True
                                End If
                            ElseIf dr(field).ToString().Length > TblBankFields(field).DataLength.Value Then
                                errorMessage = New FileFormatError

                                errorMessage.ColumnName = field
                                errorMessage.ColumnOrdinalNo = _PreviewTable.Columns(field).Ordinal + 1
                                errorMessage.Description = String.Format(MsgReader.GetString("E09020050"), "Record", idx + 1, field, TblBankFields(field).DataLength.Value)
                                errorMessage.RecordNo = idx + 1
                                _ValidationErrors.Add(errorMessage)
                                _ErrorAtMandatoryField = True

                            End If
                        Else

                            If dr(field).ToString().Length > TblBankFields(field).DataLength.Value Then
                                errorMessage = New FileFormatError

                                errorMessage.ColumnName = field
                                errorMessage.ColumnOrdinalNo = _PreviewTable.Columns(field).Ordinal + 1
                                errorMessage.Description = String.Format(MsgReader.GetString("E09020050"), "Record", idx + 1, field, TblBankFields(field).DataLength.Value)
                                errorMessage.RecordNo = idx + 1
                                _ValidationErrors.Add(errorMessage)
                                ' For other fields, an overlong value still adds an error, but it
                                ' sets the flag only when the field cannot be auto-trimmed.
                                If Not IsAutoTrimmable(field) Then
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If
                Next
                idx += 1
            Next
        Catch ex As Exception
            ' Errors are rethrown as MagicException with a prefix.
            Throw New MagicException("Error on validating Data Length: " + ex.Message.ToString())
        End Try
    End Sub

#End Region

#Region "Conversion Validation"

    ''' <summary>
    ''' Checks the amount of each row whose amount text parses as Decimal; rows that do not parse
    ''' are skipped.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim NetAmount As Decimal = New Decimal(0)

        Dim idx As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), NetAmount) Then
                ' For merged data, a zero or negative total adds a visible validation error;
                ' otherwise it only sets the mandatory-error flag.
                If IsConsolidated Then
                    If NetAmount <= New Decimal(0.0) Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", idx + 1, _amountFieldName), idx + 1, True)
                    End If
                Else
                    If NetAmount <= New Decimal(0.0) Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
                ' An amount longer than the template length also sets the flag, for example after
                ' formatting has added decimals.
                If dr(_amountFieldName).ToString().Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If

            End If

            idx += 1
        Next

    End Sub

#End Region

    ' ''' <summary>
    ' ''' Create the normal encrypted GICM file
    ' ''' </summary>
    ' ''' <param name="GiroGPG">GiroGPG file deploy directory</param>
    ' ''' <param name="argInputFile">GICM file to be encrypted</param>
    ' ''' <param name="argOutputFile">encrypted GICM file</param>
    ' ''' <remarks></remarks>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        ' The GnuPG home directory is the folder holding the gpg program.
        Dim sDir As String = System.IO.Path.GetDirectoryName(GiroGPG)
        ' The GPG arguments encrypt to the "mygiro_normal" recipient with ASCII armour. The home
        ' directory is set to the folder containing the gpg executable.
        Dim cmdline As String = (" --output ""{0}"" -er mygiro_normal " & " --armor ""{1}""")
        cmdline = String.Format(cmdline, argOutputFile, argInputFile)
        cmdline = String.Format("--homedir ""{0}""", sDir) + cmdline
        Dim proc As Process =
                System.Diagnostics.Process.Start(GiroGPG, cmdline)
        Try
            proc.WaitForExit()
            ' Under implicit conversion, any nonzero exit code counts as True and raises; the
            ' Finally block releases the process either way.
            If proc.ExitCode Then
                Throw New Exception("Failed to encrypt normal file!")
            End If
        Finally
            proc.Close()
            proc.Dispose()
        End Try

    End Sub

#Region "Additional Validation"

    ''' <summary>
    ''' Returns True when cur matches one entry of the comma-separated Currency default value,
    ''' ignoring case; "sgd" matches "USD,SGD". Entries are not trimmed, so "USD, SGD" does not
    ''' match "SGD". An empty default gives False.
    ''' </summary>
    Private Function IsValidSettlementAC(ByVal cur As String) As Boolean
        Dim Flag = False
        If Not IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) Then
            If TblBankFields("Currency").DefaultValue.Length > 0 Then
                Dim curr() As String = TblBankFields("Currency").DefaultValue.Split(",")
                For Each c As String In curr
                    If cur.Equals(c, StringComparison.InvariantCultureIgnoreCase) Then
                        Flag = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return Flag
    End Function

    ''' <summary>
    ''' Mod-97 check: moves the first four characters to the end and turns letters into numbers. The
    ''' result is valid when the remainder is 1.
    ''' </summary>
    Private Function IsValidIBANAccount(ByVal AcNo As String) As Boolean
        IsValidIBANAccount = False
        Dim strTmp As String

        ' Variables to hold character to replace and
        ' replacement values for conversion
        Dim charToReplace As Char = "A"
        Dim replacement As Integer = 0

        ' Rearrange the IBAN for easy conversion
        strTmp = AcNo.Substring(4) & AcNo.Substring(0, 4)
        Dim bufTmp As New System.Text.StringBuilder(strTmp)

        ' Maps upper-case "A" to 10 through "Z" to 35, one letter per pass; lower-case letters are
        ' not converted.
        For replacement = 10 To 35
            bufTmp.Replace(charToReplace.ToString(), replacement.ToString())
            charToReplace = Chr(Asc(charToReplace) + 1)
        Next

        strTmp = bufTmp.ToString()

        ' Process in chunks of 5 digits, except last chunk.
        Do While Len(strTmp) > 5
            ' Reduces the number five characters at a time: "1234567" gives 12345 mod 97 = 26,
            ' then " 2667" mod 97 = 48. Str adds the leading space, which CLng ignores.
            Dim sTemp As String = Microsoft.VisualBasic.Left(strTmp, 5)
            If Len(strTmp) > 5 Then strTmp = Microsoft.VisualBasic.Right(strTmp, Len(strTmp) - 5)
            strTmp = Str((CLng(Format(sTemp)) Mod 97)) & strTmp
        Loop

        ' Final calculation and display result
        If CLng(Format(strTmp)) Mod 97 = 1 Then 'valid number
            IsValidIBANAccount = True
        Else
            IsValidIBANAccount = False
        End If

    End Function

    ''' <summary>
    ''' True only for exactly "MYR" (case-sensitive) with an amount strictly above the threshold;
    ''' 5000 against 5000 gives False.
    ''' </summary>
    Private Function isPurposeRequired(ByVal cur As String, ByVal Amt As Double, ByVal sampleAmt As Double) As Boolean
        If cur.Equals("MYR") Then
            If Amt > sampleAmt Then
                Return True
            End If
        End If
        Return False
    End Function


#End Region

    ''' <summary>
    ''' Right-pads src in place to max_len; a string already that long or longer is left unchanged.
    ''' </summary>
    Private Sub PadTrailingSpaces(ByRef src As String, ByVal max_len As Integer)
        Dim i As Integer = 0
        For i = 1 To max_len - src.Length
            src = src + " "
        Next i
    End Sub

    ''' <summary>
    ''' Runs the same chunked mod-97 reduction as IsValidIBANAccount, but expects an all-digit
    ''' string that is already rearranged.
    ''' </summary>
    Public Function validate_iban(ByVal myaccount As String) As Boolean
        Dim stemp As String = myaccount
        Do While Len(stemp) > 5
            Dim sTemp1 As String = Microsoft.VisualBasic.Left(stemp, 5)
            If Len(stemp) > 5 Then stemp = Microsoft.VisualBasic.Right(stemp, Len(stemp) - 5)
            stemp = Str((CLng(Format(sTemp1)) Mod 97)) & stemp
        Loop
        If CLng(Format(stemp)) Mod 97 = 1 Then
            Return True
        End If
        Return False
    End Function

#Region "Replace character-wise"


    ''' <summary>
    ''' This function will read the XML file which has list of Latin Characters and will return all of UNACCEPTABLE Characters in the STRING.
    ''' </summary>
    ''' <returns>String having list of NOT-ACCEPTABLE Latin Characters.</returns>
    Public Function ListOfLatinChar() As String
        Dim strUnAcceptChar As String = "" ' List of Unacceptable Latin Characters
        Dim strAcceptChar As String = "" ' List of Acceptable Latin Characters
        Dim sFileName As String
        ' The character list is read from UnacceptedChar.xml in the application base directory.
        sFileName = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UnacceptedChar.xml")
        Dim rdr As New XmlTextReader(sFileName)
        Try
            While rdr.Read()
                ' Each CHARACTER element contributes its UNACCEPTED and ACCEPTED attribute values
                ' to two comma-separated lists, in document order.
                If rdr.Name.ToString = "CHARACTER" Then
                    If rdr.HasAttributes Then
                        While rdr.MoveToNextAttribute()
                            If rdr.Name = "UNACCEPTED" Then
                                strUnAcceptChar = strUnAcceptChar & rdr.Value & ","
                            End If
                            If rdr.Name = "ACCEPTED" Then
                                strAcceptChar = strAcceptChar & rdr.Value & ","
                            End If
                        End While
                    End If
                End If
            End While
            ' Drops the trailing comma. If the file held no such attributes, the list is empty and
            ' Remove throws, which is rethrown with the same message.
            strUnAcceptChar = strUnAcceptChar.Remove(strUnAcceptChar.Length - 1, 1)
            strAcceptChar = strAcceptChar.Remove(strAcceptChar.Length - 1, 1)
            ' AcceptedCharacters keeps the same order as the unaccepted list, which
            ' ReplaceUnacceptedChar relies on for its positional mapping.
            AcceptedCharacters = strAcceptChar.Split(",")
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        Finally
            rdr.Close()
        End Try
        Return strUnAcceptChar
    End Function

    ''' <summary>
    ''' This function will check the given string & will return whether string is having any of UNACCEPTABLE Characters
    ''' in the given STRING or not.
    ''' </summary>
    ''' <param name="sFieldValue">String field - Either NAME or STREET or POSTAL CODE or CITY</param>
    ''' <returns>TRUE if Unacceptable character exists or FALSE if everything is Acceptable in the String</returns>
    Public Function CheckUnacceptedCharExists(ByVal sFieldValue As String) As Boolean
        ' Returns True at the first character of UnacceptedCharacters found in the value.
        For Each ch As Char In UnacceptedCharacters

            If sFieldValue.Contains(ch) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' This function will check the given string & will REPLACE all of it's UNACCEPTABLE Characters
    ''' with the ACCEPTABLE character
    ''' </summary>
    ''' <param name="sFieldValue">String field - Either NAME or STREET or POSTAL CODE or CITY</param>
    ''' <returns>STRING after replacing all of UNACCEPTABLE characters</returns>
    Public Function ReplaceUnacceptedChar(ByVal sFieldValue As String) As String
        Dim iSearch As Integer = 0
        ' Matches any character that is not a digit, ASCII letter, whitespace or one of the listed
        ' punctuation marks.
        Dim strReplace As String = "[^0-9A-Za-z\s" + Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") + "\-\=\]]"
        Dim rgx As New Regex(strReplace, RegexOptions.Compiled)

        ' Null or empty input is returned as is.
        If IsNothingOrEmptyString(sFieldValue) Then
            Return sFieldValue
        End If
        ' Maps by position: the character at position i of UnacceptedCharacters is replaced by
        ' AcceptedCharacters(i). The counter advances for every character, so both lists must line
        ' up one for one.
        For Each ch As Char In UnacceptedCharacters
            If (sFieldValue.Contains(ch)) Then
                sFieldValue = sFieldValue.Replace(ch, AcceptedCharacters(iSearch))
            End If
            iSearch = iSearch + 1
        Next

        ' Anything left outside the allowed set, such as a CJK character, becomes a space.
        sFieldValue = rgx.Replace(sFieldValue.ToString, " ")

        Return sFieldValue
    End Function

#End Region

    ''' <summary>
    ''' Adjusts the name and address locally and returns their combined length. Both are passed
    ''' ByVal, so the caller gets only the length.
    ''' </summary>
    Public Function CheckAddressFieldLength(ByVal BankName As String, ByVal BankAddress As String, ByVal Field As String, ByVal vBTDT As Boolean) As Integer
        Dim nearestSpace As String
        Dim index As Int16
        ' Vietnam with vBTDT set uses per-field rules; all other cases use the generic
        ' 35-character split below.
        If ((HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM")) And (vBTDT <> False)) Then
            'Code added for process manner update for vietnam
            If Field = "Interm" Then
                ' Intermediary values are cleaned ("&" to "AND", "@" to "AT", then the XML-based
                ' mapping) before their length is measured.
                BankName = BankName.ToString.Replace("&", "AND")
                BankName = BankName.ToString.Replace("@", "AT")
                BankAddress = BankAddress.ToString.Replace("&", "AND")
                BankAddress = BankAddress.ToString.Replace("@", "AT")
                BankName = ReplaceUnacceptedChar(BankName.ToString)
                BankAddress = ReplaceUnacceptedChar(BankAddress.ToString)

                If BankName.ToString.Length >= 35 Then
                    'SWIFT | gCMS | GPP MEA | function | blank lines in the “Beneficiary Bank Name” of the output payment file
                    nearestSpace = BankName.ToString.Substring(0, 35)
                    If Not nearestSpace(34).Equals(" ") Then
                        ' Breaks at the last space in the first 35 characters. If there is no
                        ' space, index is -1, the name becomes empty and the whole name is treated
                        ' as the overflow.
                        index = nearestSpace.LastIndexOf(" ")
                        nearestSpace = BankName.ToString.Substring(index + 1)
                        BankName = BankName.ToString.Substring(0, index + 1)
                        ' Pads the first part to 35 only if the padded line plus the overflow fits
                        ' in 70; a 30-character first part with 10 overflow gives 45.
                        If (35 + nearestSpace.Length <= 70) Then PadTrailingSpaces(BankName, 35)
                        BankName = BankName & nearestSpace
                    End If
                End If
            ElseIf Field = "Bene" Then
                ' A beneficiary name under 70 characters is padded to 70; otherwise only one space
                ' is added to the address.
                If BankName.ToString.Length < 70 Then
                    PadTrailingSpaces(BankName, 70)
                Else
                    BankAddress = BankAddress & " "
                End If
            Else
                BankAddress = BankAddress & " "
            End If
        Else

            If BankName.ToString.Length >= 35 Then
                'SWIFT | gCMS | GPP MEA | function | blank lines in the “Beneficiary Bank Name” of the output payment file
                nearestSpace = BankName.ToString.Substring(0, 35)
                If Not nearestSpace(34).Equals(" ") Then
                    ' The part of the name after its last space within the first 35 characters
                    ' moves to the front of the address, and the rest of the name is padded to 35.
                    index = nearestSpace.LastIndexOf(" ")
                    nearestSpace = BankName.ToString.Substring(index + 1)
                    BankName = BankName.ToString.Substring(0, index + 1)
                    PadTrailingSpaces(BankName, 35)
                    BankAddress = nearestSpace & " " & BankAddress
                Else
                    BankAddress = BankName.ToString.Substring(35) & " " & BankAddress
                End If


            Else
                PadTrailingSpaces(BankName, 35)
            End If

            ' Without vBTDT, a beneficiary bank that has a SWIFT BIC is measured with fixed
            ' placeholders, giving 10 + 1 = 11.
            If (Not vBTDT) AndAlso (lenSWIFTBIC > 0) AndAlso (Field = "BeneBank") Then
                BankAddress = " "
                BankName = "A:SWIFTBIC"
            End If

        End If
        Return (BankName.ToString.Length + BankAddress.ToString.Length)
    End Function

End Class
