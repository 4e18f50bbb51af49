' Fills in each preview row's payment type, normalizes amounts and coded values, and writes the
' rows as a comma-separated text file that can be enclosed and encrypted. GenerateSectorSelection
' fills empty Payment Type cells using pipe-separated lists from the bank field samples. It also
' stores the first listed local country in HelperModule.CMSSCOUNTRY, and FormatOutput reads that
' value to choose a rounding rule. GenerateFile walks _PreviewTable again and emits transaction
' fields plus any advice lines for each row, limited to one 5000-row block when the output is
' split. All three methods change the shared _PreviewTable rows in place, so each later step sees
' the earlier rewrites.
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.IO

Partial Public Class CMSSFormat : Inherits BaseFileFormat

    ''' <summary>
    ''' Decides Payment Type as "Book Transfer", "Domestic" or "International" for rows whose
    ''' Payment Type is empty, using sorted value lists taken from the Local Country, Local Currency
    ''' and Temp1 to Temp4 field samples. Rows that already have a Payment Type are left as they
    ''' are.
    ''' </summary>
    Protected Overrides Sub GenerateSectorSelection()
        Dim ordp1() As String = "".Split("|")
        Dim ordp2() As String = "".Split("|")
        Dim ordp3() As String = "".Split("|")
        Dim ordp4() As String = "".Split("|")
        Dim locCurrency() As String = "".Split("|")
        Dim LocCountry() As String = "".Split("|")
        Dim isCurrency As Boolean
        Dim IsBeneCountry As Boolean
        Dim ordp4Country As String
        Dim isOrdp4BankCountry As Boolean
        Dim country As String = ""
        Dim IsOrdp1 As Boolean
        Dim IsOrdp2 As Boolean
        Dim IsOrdp3 As Boolean

        ' Nothing is classified unless Payment Type and at least one of Temp1 to Temp4 are
        ' configured fields. A missing list keeps its placeholder array, so lookups against it
        ' still run.
        Try
            '''check for values appearing on five fields in the master
            If (TblBankFields.ContainsKey("Temp1") Or TblBankFields.ContainsKey("Temp2") Or TblBankFields.ContainsKey("Temp3") Or TblBankFields.ContainsKey("Temp4")) And TblBankFields.ContainsKey("Payment Type") Then
                '''split the respective values w.r.t to delimiter '|'
                If TblBankFields.ContainsKey("Local Country") Then
                    If TblBankFields("Local Country").BankSampleValue IsNot Nothing Then
                        LocCountry = TblBankFields("Local Country").BankSampleValue.Split("|")
                        ' The country is read before the list is sorted. So for a sample
                        ' "India|Nepal" the country is "INDIA", the first value as entered, not
                        ' the first value alphabetically.
                        country = LocCountry(0).ToUpper()
                        ' FormatOutput reads this shared value to decide between away-from-zero
                        ' and default rounding. Its result therefore depends on this method having
                        ' run first.
                        HelperModule.CMSSCOUNTRY = country
                        ' Each list is sorted because the binary-search lookups below only give
                        ' reliable answers on ordered input.
                        Array.Sort(LocCountry)
                    End If
                End If

                If TblBankFields.ContainsKey("Temp1") Then
                    If TblBankFields("Temp1").BankSampleValue IsNot Nothing Then
                        ordp1 = TblBankFields("Temp1").BankSampleValue.Split("|")
                        Array.Sort(ordp1)
                    End If
                End If
                If TblBankFields.ContainsKey("Temp2") Then
                    If TblBankFields("Temp2").BankSampleValue IsNot Nothing Then
                        ordp2 = TblBankFields("Temp2").BankSampleValue.Split("|")
                        Array.Sort(ordp2)
                    End If
                End If
                If TblBankFields.ContainsKey("Temp3") Then
                    If TblBankFields("Temp3").BankSampleValue IsNot Nothing Then
                        ordp3 = TblBankFields("Temp3").BankSampleValue.Split("|")
                        Array.Sort(ordp3)
                    End If
                End If
                If TblBankFields.ContainsKey("Temp4") Then
                    If TblBankFields("Temp4").BankSampleValue IsNot Nothing Then
                        ordp4 = TblBankFields("Temp4").BankSampleValue.Split("|")
                        Array.Sort(ordp4)
                    End If
                End If
                If TblBankFields.ContainsKey("Local Currency") Then
                    If TblBankFields("Local Currency").BankSampleValue IsNot Nothing Then
                        locCurrency = TblBankFields("Local Currency").BankSampleValue.Split("|")
                        Array.Sort(locCurrency)
                    End If
                End If

                '''beneficiary bank country is compared only with the values listed under Payment Out for the particular country
                Select Case country
                    ' Rows are classified only for these country names. For any other first Local
                    ' Country value, every row keeps its existing Payment Type.
                    Case "INDONESIA", "SINGAPORE", "MALAYSIA", "THAILAND", "AUSTRALIA", "PHILIPPINES", "NEW ZEALAND", "MYANMAR", "VIETNAM", "INDIA", "REPUBLIC OF INDIA"
                        For Each row As DataRow In _PreviewTable.Rows
                            '''check for value match in currency field align with the respective pair of Country and get the index
                            isCurrency = (HelperModule.BinarySearchCI(locCurrency, row("Currency").ToString()) >= 0)
                            '''beneficiary bank country is compared only with the values listed under Payment Out for the particular country
                            IsBeneCountry = (HelperModule.BinarySearchCI(LocCountry, row("Local Country").ToString()) >= 0)

                            ' The two characters at zero-based offsets 4 and 5 of Temp4 are taken
                            ' as a code to look up in the Temp4 list. For example, "ABCDEF12"
                            ' gives "EF". Values shorter than 6 characters give an empty code.
                            If Not String.IsNullOrEmpty(row("Temp4").ToString()) AndAlso row("Temp4").ToString().Length >= 6 Then
                                ordp4Country = row("Temp4").ToString().Substring(4, 2)
                            Else
                                ordp4Country = String.Empty
                            End If
                            ' Three branches apply. With no BIC and no NCC, the Temp1/Temp2 lists
                            ' and the local currency/country lists decide. With an NCC but no BIC,
                            ' the row is always Domestic. With a BIC, the Temp3 list and the
                            ' currency list plus the Temp4 code decide.
                            If String.IsNullOrEmpty(row("Beneficiary Bank BIC").ToString()) Then
                                If String.IsNullOrEmpty(row("Beneficiary Bank NCC").ToString()) Then
                                    If row("Payment Type").ToString() = "" Then
                                        IsOrdp1 = (HelperModule.BinarySearchCI(ordp1, row("Temp1").ToString()) >= 0)
                                        IsOrdp2 = (HelperModule.BinarySearchCI(ordp2, row("Temp2").ToString()) >= 0)
                                        ' Book Transfer needs both Temp1 and Temp2 to be listed.
                                        ' Otherwise, Domestic needs both the row's currency and
                                        ' its Local Country to be listed, and any miss gives
                                        ' International.
                                        If IsOrdp1 And IsOrdp2 Then
                                            row("Payment Type") = "Book Transfer"
                                        Else
                                            row("Payment Type") = IIf(isCurrency And IsBeneCountry, "Domestic", "International")
                                        End If
                                    End If
                                Else
                                    If row("Payment Type").ToString() = "" Then
                                        row("Payment Type") = "Domestic"
                                    End If
                                End If
                            Else
                                If row("Payment Type").ToString() = "" Then
                                    IsOrdp3 = (HelperModule.BinarySearchCI(ordp3, row("Temp3").ToString()) >= 0)
                                    ' With a BIC present, the country code taken from Temp4 stands
                                    ' in for the Local Country check used in the branch without a
                                    ' BIC.
                                    isOrdp4BankCountry = (HelperModule.BinarySearchCI(ordp4, ordp4Country) >= 0)
                                    If IsOrdp3 Then
                                        row("Payment Type") = "Book Transfer"
                                    Else
                                        ' For example, if the currency is in the Local Currency
                                        ' list but the Temp4 code is not in the Temp4 list, the
                                        ' row becomes International.
                                        row("Payment Type") = IIf(isCurrency And isOrdp4BankCountry, "Domestic", "International")
                                    End If
                                End If
                            End If
                        Next
                End Select
            End If
        Catch ex As Exception
            ' The original exception is replaced by a new one that keeps only its message,
            ' prefixed with the step name.
            Throw New Exception("Error on generating Sector Selection : " + ex.Message.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites numeric amounts to a fixed number of decimals for each currency, and rewrites
    ''' Payment Type, Exchange Method and Bank Charges values that match a known word in any letter
    ''' case to one canonical spelling.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim counter As Integer = 0

        Try
            For Each row As DataRow In _PreviewTable.Rows
                If TblBankFields.ContainsKey("Currency") Then
                    ' Amounts are rounded only when Currency is a configured field and the cell
                    ' holds a non-blank numeric value. Other amounts pass through unchanged.
                    If row("Amount").ToString().Trim() <> String.Empty And IsNumeric(row("Amount").ToString().Trim()) Then
                        Select Case row("Currency").ToString().ToUpper()
                            Case "TND", "KWD", "BHD", "OMR"
                                ' When the stored country is India, midpoints round away from
                                ' zero. Otherwise Math.Round rounds midpoints to even. For
                                ' example, 1.2345 gives 1.235 for India and 1.234 elsewhere.
                                If HelperModule.CMSSCOUNTRY.Equals("INDIA") Or HelperModule.CMSSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                    row("Amount") = Math.Round(Convert.ToDecimal(row("Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("###########0.000")
                                Else
                                    row("Amount") = Math.Round(Convert.ToDecimal(row("Amount").ToString()), 3).ToString("###########0.000")
                                End If
                            ' These currencies get whole numbers. The "###########0" pattern
                            ' prints no group separators and at least one digit, so 0.4 becomes
                            ' "0".
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                row("Amount") = Math.Round(Convert.ToDecimal(row("Amount").ToString()), 0).ToString("###########0")
                            Case Else
                                If HelperModule.CMSSCOUNTRY.Equals("INDIA") Or HelperModule.CMSSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                    ' For example, 2.345 becomes "2.35" for India and "2.34"
                                    ' elsewhere, because of the different midpoint rule.
                                    row("Amount") = Math.Round(Convert.ToDecimal(row("Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                                Else
                                    row("Amount") = Math.Round(Convert.ToDecimal(row("Amount").ToString()), 2).ToString("###########0.00")
                                End If
                        End Select
                    End If
                End If
                ' Only exact word matches in any letter case are rewritten. Any other text stays
                ' as it was.
                If row("Payment Type").ToString().Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Payment Type") = "Book Transfer"
                ElseIf row("Payment Type").ToString().Equals("Domestic", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Payment Type") = "Domestic"
                ElseIf row("Payment Type").ToString().Equals("International", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Payment Type") = "International"
                End If
                If row("Exchange Method").ToString().Equals("SPOT", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Exchange Method") = "SPOT"
                ElseIf row("Exchange Method").ToString().Equals("AGRD", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Exchange Method") = "AGRD"
                End If
                ' "SHAR" and "Share" are kept as separate canonical values, as are DEBT/Applicant
                ' and CRED/Beneficiary. The code does not map one to the other.
                If row("Bank Charges").ToString().Equals("SHAR", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Bank Charges") = "SHAR"
                ElseIf row("Bank Charges").ToString().Equals("Share", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Bank Charges") = "Share"
                ElseIf row("Bank Charges").ToString().Equals("DEBT", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Bank Charges") = "DEBT"
                ElseIf row("Bank Charges").ToString().Equals("Applicant", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Bank Charges") = "Applicant"
                ElseIf row("Bank Charges").ToString().Equals("CRED", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Bank Charges") = "CRED"
                ElseIf row("Bank Charges").ToString().Equals("Beneficiary", StringComparison.InvariantCultureIgnoreCase) Then
                    row("Bank Charges") = "Beneficiary"
                End If
                counter += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on Conversion : " + ex.Message.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the whole output text in memory and then saves it uppercased. It returns True only
    ''' when saving succeeds. The _userName and _sourceFile parameters are not read here.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim _result As Boolean
        Dim _objTextFile As String = String.Empty
        Dim _textFileLine As String = String.Empty
        Dim counter As Integer = 0
        Dim _dt As New DataTable
        Dim totrow As Integer
        Dim _enclosure As String
        Dim _tempFile As Boolean = False
        Dim _file As FileInfo
        Dim _tempTxtFile As String
        Dim m As Integer
        Dim advRows As New List(Of String)
        Dim _currentRow As String = ""

        Try
            Dim _CurrentMaster As MasterTemplateNonFixed
            ' The type check is an exact match, so an object of a type derived from
            ' MasterTemplateNonFixed is rejected as invalid.
            If _objMaster.GetType().Equals(GetType(MasterTemplateNonFixed)) Then
                _CurrentMaster = CType(_objMaster, MasterTemplateNonFixed)
            Else
                Throw New Exception("Invalid master Template")
            End If

            If HelperModule.IsNothingOrEmptyString(_CurrentMaster.EnclosureCharacter) Then
                _enclosure = ""
            Else
                _enclosure = _CurrentMaster.EnclosureCharacter.Trim()
            End If

            Dim counter1 As Integer
            If _splitFile = True And _outputFile.Contains("_") Then
                ' The run of digits after the last "_" is read and converted to a number.
                ' For example, "PAY_3.txt" gives 3 and "PAY_10.txt" gives 10. A non-digit
                ' there fails the conversion and surfaces as a file generation error.
                counter1 = SplitPartNumber(_outputFile)
                ' totrow is the end of the current part, capped at the row count. For part 3 of
                ' 12000 rows, it is min(12000, 15000) = 12000.
                totrow = IIf(_PreviewTable.Rows.Count < (counter1 * 5000), _PreviewTable.Rows.Count, (counter1 * 5000))
            Else
                totrow = _PreviewTable.Rows.Count
            End If

            For Each row As DataRow In _PreviewTable.Rows
                advRows.Clear()
                ' Only rows from (part − 1) × 5000 onward are written. Part 3 starts at row 10000.
                ' Without splitting, counter1 stays 0, the threshold is −5000, and every row is
                ' written.
                If counter >= ((counter1 * 5000) - 5000) Then
                    _textFileLine = ""
                    m = 0
                    For Each f As String In TblBankFields.Keys
                        If TblBankFields(f).Detail.ToUpper() = "TRANSACTION" Then


                            ' m counts every key in TblBankFields, including non-transaction ones.
                            ' So only fields among the first 132 keys can be written.
                            If m < 132 Then


                                If f.ToUpper() = "Amount".ToUpper Then
                                    ' The amount is written as its absolute value and rounded with
                                    ' default midpoint rounding, whatever the India rule was in
                                    ' FormatOutput. The rounded text also overwrites the row's
                                    ' Amount cell.
                                    Dim amt As Decimal = Math.Abs(Convert.ToDecimal(row("Amount").ToString()))
                                    Select Case row("Currency").ToString().ToUpper()
                                        Case "TND", "KWD", "BHD", "OMR"
                                            row("Amount") = Math.Round(amt, 3).ToString("###########0.000")
                                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                                            row("Amount") = Math.Round(amt).ToString("###########0")
                                        Case Else
                                            row("Amount") = Math.Round(amt, 2).ToString("###########0.00")
                                    End Select


                                End If

                                ' Consolidate Field is never written, but it still counts toward
                                ' m.
                                If Not f.Equals("Consolidate Field") Then
                                    ' Without an enclosure, values are joined by bare commas. With
                                    ' one, each value is wrapped, for example "a","b".
                                    If (_enclosure.Trim() = String.Empty) Then
                                        If _textFileLine = "" Then
                                            _textFileLine = _textFileLine + row(f).ToString()
                                        Else
                                            _textFileLine = _textFileLine & "," & row(f).ToString()
                                        End If
                                    Else
                                        If _textFileLine = "" Then
                                            _textFileLine = _textFileLine & _enclosure & row(f).ToString() & _enclosure
                                        Else
                                            _textFileLine = _textFileLine & "," & _enclosure & row(f).ToString() & _enclosure
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf TblBankFields(f).Detail.ToUpper() = "ADVICE" AndAlso f = "Advice Record" Then
                            ' Advice lines are built only when Advice Contents is not empty.
                            ' Exactly one of three splitting modes applies, checked in order:
                            ' whole value, fixed-width chunks, or delimiter.
                            If Not HelperModule.IsNothingOrEmptyString(row("Advice Contents")) Then
                                If _DataModel.IsAdviceRecordForEveryRow Then
                                    advRows.Add(row("Advice Contents").ToString())
                                ElseIf _DataModel.IsAdviceRecordAfterChar Then
                                    _currentRow = row("Advice Contents").ToString()
                                    ' This cuts the contents into pieces AdviceRecordChar
                                    ' characters long. For example, 25 characters with a width of
                                    ' 10 give pieces of 10, 10 and 5.
                                    While _currentRow.Length > _DataModel.AdviceRecordChar
                                        advRows.Add(_currentRow.Substring(0, _DataModel.AdviceRecordChar))
                                        _currentRow = _currentRow.Remove(0, _DataModel.AdviceRecordChar)
                                    End While
                                    If _currentRow.Length > 0 Then
                                        advRows.Add(_currentRow)
                                    End If
                                ElseIf _DataModel.IsAdviceRecordDelimited Then
                                    ' Delimited mode keeps empty pieces from the split, so two
                                    ' delimiters in a row produce an advice line with an empty
                                    ' value.
                                    advRows.AddRange(row("Advice Contents").ToString().Split(_DataModel.AdviceRecordDelimiter))
                                End If

                                For Each advRow As String In advRows
                                    _textFileLine = _textFileLine & vbCrLf
                                    ' Each advice piece becomes its own line after the transaction
                                    ' line. It pairs the row's Advice Record value with the piece,
                                    ' using the same enclosure.
                                    _textFileLine = _textFileLine & _enclosure & row("Advice Record") & _enclosure & "," & _enclosure & advRow & _enclosure
                                Next
                            End If
                        End If
                        m = m + 1
                    Next
                    ' A line break follows every written row except the one at totrow − 1, so the
                    ' file does not end with a blank line.
                    If counter <> totrow - 1 Then
                        _objTextFile = _objTextFile & _textFileLine & vbCrLf
                    Else
                        _objTextFile = _objTextFile & _textFileLine
                    End If
                End If
                counter = counter + 1
                ' The loop stops once the last row of the current part has been processed, so rows
                ' after the block are never read.
                If counter > totrow - 1 Then
                    Exit For
                End If


            Next

            If _CurrentMaster.EncryptCustomerOutputFile Then
                ' The temporary name drops the last 18 characters of the output path and adds
                ' "tempFile.txt". A path shorter than 18 characters makes Substring throw.
                _tempTxtFile = _outputFile.Substring(0, _outputFile.Length - 18) + "tempFile.txt"
            Else
                _tempTxtFile = OutputFileName
            End If

            ' All text, including data values, is uppercased before saving. If saving fails, the
            ' result stays False and no encryption is attempted.
            If SaveTextToFile(UCase(_objTextFile), _tempTxtFile) Then
                If _CurrentMaster.EncryptCustomerOutputFile Then
                    ' The encrypted result goes to OutputFileName. The plain temporary file is
                    ' deleted whether or not encryption succeeds.
                    Try
                        EncryptNormalOutput(BaseFileFormat.GIROENGnu147, _tempTxtFile, OutputFileName)
                    Finally
                        _file = New FileInfo(_tempTxtFile)
                        If _file.Exists Then
                            _file.Delete()
                        End If
                    End Try
                End If
                ' Success is reported once the save succeeds. When encryption is on, this point is
                ' reached only if encryption did not throw.
                _tempFile = True
            End If

            _result = _tempFile


        Catch ex As System.Exception
            ' Any failure, including an invalid template or a bad part number, reaches the caller
            ' as a new exception that keeps only the original message.
            Throw New Exception("Error on file generation : " + ex.Message.ToString)
        End Try
        Return _result
    End Function
End Class
