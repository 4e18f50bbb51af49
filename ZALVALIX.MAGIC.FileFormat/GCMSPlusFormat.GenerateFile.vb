' Classifies, formats and writes out the payment rows held in _PreviewTable for this layout,
' overriding three steps of BaseFileFormat. GenerateSectorSelection fills an empty "Payment
' Type/Sector Selection" with Book Transfer, Domestic or International by looking row values up in
' the pipe-separated sample values of bank fields. It also stores the first Local Country sample
' in GCMSPLUSCOUNTRY, which FormatOutput and GenerateFile read to choose India's rounding.
' FormatOutput rounds Remittance Amount by currency and fixes the spelling of a few coded columns.
' GenerateFile joins the bank-field columns into comma-separated lines, optionally as one 1000-row
' slice per split file, upper-cases the text, saves it and optionally encrypts it through a
' temporary file.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO
Imports ZALVALIX.MAGIC.Common

Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat

#Region "Overrides Procedures"


    Protected Overrides Sub GenerateSectorSelection()
        Dim _tempstr As String = ""
        Dim _bankCode As String = ""
        ' Splitting an empty string gives a one-element array holding an empty string. These
        ' arrays keep that value whenever the matching bank field or its sample value is absent.
        Dim _arrTemp1 As String() = "".Split("|")
        Dim _arrTemp2 As String() = "".Split("|")
        Dim _arrLocalctry As String() = "".Split("|")
        Dim _arrLocalCurr As String() = "".Split("|")
        Dim _isDomestic, _isBookTransfer, _isLocalctry, _isLocalCurrency As Boolean
        Try
            ' Nothing is classified unless the sector column and at least one of Temp1 or Temp2
            ' are bank fields. When that fails, GCMSPLUSCOUNTRY is also left as it was.
            If ((TblBankFields.ContainsKey("Temp1") Or TblBankFields.ContainsKey("Temp2")) And TblBankFields.ContainsKey("Payment Type/Sector Selection")) Then
                If TblBankFields.ContainsKey("Local Country") AndAlso TblBankFields("Local Country").BankSampleValue IsNot Nothing Then
                    _arrLocalctry = TblBankFields("Local Country").BankSampleValue.Split("|")
                    ' The first sample value, taken before sorting, names the country that picks
                    ' the branch below, e.g. "Vietnam|Laos" gives "VIETNAM".
                    _tempstr = _arrLocalctry(0).ToUpper
                    GCMSPLUSCOUNTRY = _tempstr
                    ' The lookup lists are sorted for the BinarySearchCI calls below.
                    Array.Sort(_arrLocalctry)
                End If
                If TblBankFields.ContainsKey("Temp1") AndAlso TblBankFields("Temp1").BankSampleValue IsNot Nothing Then
                    _arrTemp1 = TblBankFields("Temp1").BankSampleValue.Split("|")
                    ' For India, Temp1 and Temp2 stay in their given order so that item i of each
                    ' can be paired further down.
                    If _tempstr <> "INDIA" And _tempstr <> "REPUBLIC OF INDIA" Then
                        Array.Sort(_arrTemp1)
                    End If
                End If

                If TblBankFields.ContainsKey("Temp2") AndAlso TblBankFields("Temp2").BankSampleValue IsNot Nothing Then
                    _arrTemp2 = TblBankFields("Temp2").BankSampleValue.Split("|")
                    If _tempstr <> "INDIA" And _tempstr <> "REPUBLIC OF INDIA" Then
                        Array.Sort(_arrTemp2)
                    End If
                End If

                If TblBankFields.ContainsKey("Local Currency") AndAlso TblBankFields("Local Currency").BankSampleValue IsNot Nothing Then
                    _arrLocalCurr = TblBankFields("Local Currency").BankSampleValue.Split("|")
                    Array.Sort(_arrLocalCurr)
                End If

                ' A country outside the three groups, or no Local Country sample at all, leaves
                ' every row unclassified.
                Select Case _tempstr
                    Case "INDONESIA", "SINGAPORE", "MALAYSIA", "THAILAND", "AUSTRALIA", "PHILIPPINES", "NEW ZEALAND", "MYANMAR"
#Region "SEA"
                        For Each _row As DataRow In _PreviewTable.Rows
                            ' Rows that already carry a sector value are left as they are.
                            If _row("Payment Type/Sector Selection").ToString = "" Then
                                _isDomestic = BinarySearchCI(_arrTemp1, _row("Temp1").ToString) >= 0
                                _isBookTransfer = BinarySearchCI(_arrTemp2, _row("Temp2").ToString) >= 0

                                ' Book Transfer needs both the Temp1 and the Temp2 cell found in
                                ' their sample lists. A row that fails either test falls through
                                ' to the Domestic/International test.
                                If _isDomestic And _isBookTransfer Then
                                    _row("Payment Type/Sector Selection") = "Book Transfer"
                                Else
                                    _isLocalCurrency = BinarySearchCI(_arrLocalCurr, _row("Currency").ToString) >= 0
                                    _isLocalctry = BinarySearchCI(_arrLocalctry, _row("Local Country").ToString) >= 0
                                    ' Domestic needs both the row's currency and its Local Country
                                    ' found among the local samples. For example, a local currency
                                    ' with a foreign country gives International.
                                    _row("Payment Type/Sector Selection") = IIf(_isLocalCurrency And _isLocalctry, "Domestic", "International")
                                End If

                            End If
                        Next
#End Region
                    Case "VIETNAM"
#Region "VIETNAM"
                        For Each _row As DataRow In _PreviewTable.Rows
                            If _row("Payment Type/Sector Selection").ToString = "" Then
                                _isDomestic = BinarySearchCI(_arrTemp1, _row("Temp1").ToString) >= 0
                                _isBookTransfer = BinarySearchCI(_arrTemp2, _row("Temp2").ToString) >= 0

                                If _isDomestic And _isBookTransfer Then
                                    _row("Payment Type/Sector Selection") = "Book Transfer"
                                Else
                                    ' Vietnam differs from the first group only here. Currency is
                                    ' not checked, so the local country alone makes a row
                                    ' Domestic.
                                    _isLocalctry = BinarySearchCI(_arrLocalctry, _row("Local Country").ToString) >= 0
                                    _row("Payment Type/Sector Selection") = IIf(_isLocalctry, "Domestic", "International")
                                End If

                            End If
                        Next
#End Region
                    Case "INDIA", "REPUBLIC OF INDIA"
#Region "INDIA"
                        ' Temp1 and Temp2 are treated as parallel lists. Item i of each is trimmed
                        ' and joined, e.g. "ABC" and "XYZ" become "ABCXYZ", and the joined values
                        ' replace Temp1. The thrown message is wrapped again by the Catch below,
                        ' so it carries the prefix twice.
                        If _arrTemp1.Length <> _arrTemp2.Length Then
                            Throw New Exception("Error on generating Sector Selection : Temp1 and Temp2 Data sample values should have same number of items.")
                        Else
                            For _iTempSampleValue As Integer = 0 To _arrTemp1.Length - 1
                                _arrTemp1(_iTempSampleValue) = _arrTemp1(_iTempSampleValue).Trim() & _arrTemp2(_iTempSampleValue).Trim()
                            Next
                        End If
                        For Each _row As DataRow In _PreviewTable.Rows
                            _bankCode = ""
                            ' The bank-code prefix comes from the settlement account. An account
                            ' longer than 8 characters gives its first 3 characters, one of 8 or
                            ' fewer gives the trimmed Holidays URL cell, and a blank one gives no
                            ' prefix. For example, "123456789012" with BIC "ABCDEF" gives
                            ' "123ABCDEF".
                            If _row("Settlement Account No").ToString.Trim <> "" Then
                                If _row("Settlement Account No").ToString.Length > 8 Then
                                    If _row("Settlement Account No").ToString.Length > 3 Then
                                        _bankCode = _row("Settlement Account No").ToString.Substring(0, 3)
                                    End If
                                Else
                                    _bankCode = _row("Holidays URL").ToString.Trim
                                End If
                            End If
                            _bankCode = _bankCode & _row("Bene SWIFT BIC").ToString.Trim

                            ' The bank code is built for every row, but only rows with an empty
                            ' sector are classified.
                            If _row("Payment Type/Sector Selection").ToString = "" Then
                                ' A match against the joined Temp1+Temp2 pairs marks the row as
                                ' Book Transfer. Otherwise currency and country decide, as in the
                                ' first group.
                                If BinarySearchCI(_arrTemp1, _bankCode) >= 0 Then
                                    _row("Payment Type/Sector Selection") = "Book Transfer"
                                Else
                                    _isLocalCurrency = BinarySearchCI(_arrLocalCurr, _row("Currency").ToString) >= 0
                                    _isLocalctry = BinarySearchCI(_arrLocalctry, _row("Local Country").ToString) >= 0
                                    _row("Payment Type/Sector Selection") = IIf(_isLocalCurrency And _isLocalctry, "Domestic", "International")
                                End If
                            End If

                        Next
#End Region
                End Select


            End If
        Catch ex As Exception
            ' Any failure, including the India length check, is rethrown as a plain Exception with
            ' this prefix, which drops the original exception type.
            Throw New Exception("Error on generating Sector Selection : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rounds each row's Remittance Amount in place by currency. It also rewrites recognised
    ''' sector, exchange-method and bank-charge values to one fixed spelling and leaves unrecognised
    ''' values unchanged.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim _currentRow As Integer = 0
        Try
            For Each r As DataRow In _PreviewTable.Rows
                'Format Remittance Amount
                If TblBankFields.ContainsKey("Currency") AndAlso (r("Remittance Amount").ToString().Trim <> String.Empty And IsNumeric(r("Remittance Amount").ToString.Trim)) Then
                    ' An amount is rounded only when Currency is a bank field and the amount cell
                    ' is non-blank and numeric; other rows keep their text. Convert.ToDecimal
                    ' parses using the current culture.
                    Select Case r("Currency").ToString.ToUpper
                        Case "TND", "KWD", "BHD", "OMR" 'TND CHANGED TO 3 DECIMAL PLACE 05 JULY 2011
#Region "Three Decimal"
                            ' For India, halves round away from zero. Other countries use
                            ' Math.Round's default, which rounds halves to the even digit, so
                            ' 1.2345 gives 1.235 for India and 1.234 elsewhere.
                            If GCMSPLUSCOUNTRY.Equals("INDIA") Or GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                r("Remittance Amount") = Math.Round(Convert.ToDecimal(r("Remittance Amount").ToString), 3, MidpointRounding.AwayFromZero).ToString("###########0.000")
                            Else
                                r("Remittance Amount") = Math.Round(Convert.ToDecimal(r("Remittance Amount").ToString), 3).ToString("###########0.000")
                            End If
#End Region
                        Case "TWD", "JPY", "KRW", "VND", "CLP" ' 19 MARCH 2013 "IDR" REMOVED from whole amount
#Region "Whole Amount"
                            ' Whole-amount currencies use the default to-even rounding for every
                            ' country, so 2.5 becomes "2" and 3.5 becomes "4".
                            r("Remittance Amount") = Math.Round(Convert.ToDecimal(r("Remittance Amount").ToString), 0).ToString("###########0")
#End Region
                        Case Else
#Region "Two Decimal"
                            If GCMSPLUSCOUNTRY.Equals("INDIA") Or GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                r("Remittance Amount") = Math.Round(Convert.ToDecimal(r("Remittance Amount").ToString), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                            Else
                                ' The format has no group separators and always at least one
                                ' integer digit, e.g. 0.5 prints as "0.50".
                                r("Remittance Amount") = Math.Round(Convert.ToDecimal(r("Remittance Amount").ToString), 2).ToString("###########0.00")
                            End If

#End Region
                    End Select
                End If


                ' Case-insensitive matches are rewritten to the exact spelling, e.g. "book
                ' transfer" becomes "Book Transfer". Values outside the three listed are kept as
                ' typed.
                If r("Payment Type/Sector Selection").ToString.Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Payment Type/Sector Selection") = "Book Transfer"
                ElseIf r("Payment Type/Sector Selection").ToString.Equals("Domestic", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Payment Type/Sector Selection") = "Domestic"
                ElseIf r("Payment Type/Sector Selection").ToString.Equals("International", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Payment Type/Sector Selection") = "International"
                End If

                If r("Exchange Method").ToString.Equals("SPOT", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Exchange Method") = "SPOT"
                ElseIf r("Exchange Method").ToString.Equals("CONT", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Exchange Method") = "CONT"
                End If

                ' SHA, OUR and BEN and the long forms Share, Applicant and Beneficiary each keep
                ' their own word and change only in casing; no short form is mapped to a long one
                ' or back.
                If r("Bank Charges").ToString.Equals("SHA", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Bank Charges") = "SHA"
                ElseIf r("Bank Charges").ToString.Equals("Share", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Bank Charges") = "Share"
                ElseIf r("Bank Charges").ToString.Equals("OUR", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Bank Charges") = "OUR"
                ElseIf r("Bank Charges").ToString.Equals("Applicant", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Bank Charges") = "Applicant"
                ElseIf r("Bank Charges").ToString.Equals("BEN", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Bank Charges") = "BEN"
                ElseIf r("Bank Charges").ToString.Equals("Beneficiary", StringComparison.InvariantCultureIgnoreCase) Then
                    r("Bank Charges") = "Beneficiary"
                End If
                _currentRow += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on Conversion : " & ex.Message.ToString)
        End Try
    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' Builds the output text from _PreviewTable and TblBankFields and saves it to OutputFileName,
    ''' either directly or encrypted. It returns True only when SaveTextToFile reports success, and
    ''' any error is rethrown with the "Error on file generation" prefix.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        'This function here is used to generate the output file
        Dim _tempResult As String = String.Empty
        Dim _tempLine As String = String.Empty
        Dim _rowCount As Integer = 0
        Dim _fileCount As Integer
        Dim _dtPreview As New DataTable
        Dim _index As Integer
        Dim _sFinalFile As String
        Dim _createdFile As Boolean = False
        Dim _detail As String
        Dim _dec As Decimal

        Try
            Dim _MasterTemplate As MasterTemplateNonFixed

            ' Only an object whose exact runtime type is MasterTemplateNonFixed passes, so a
            ' subclass is rejected. A Nothing argument fails on GetType and surfaces through the
            ' Catch.
            If _objMaster.GetType() Is GetType(MasterTemplateNonFixed) Then
                _MasterTemplate = CType(_objMaster, MasterTemplateNonFixed)
            Else
                Throw New Exception("Invalid master Template")
            End If

            ' The trimmed enclosure character, if set, wraps every written value on both sides,
            ' e.g. a quote gives "abc".
            If (IsNothingOrEmptyString(_MasterTemplate.EnclosureCharacter)) Then
                _detail = ""
            Else
                _detail = _MasterTemplate.EnclosureCharacter.Trim
            End If

            If _splitFile And _outputFile.Contains("_") Then
                ' The run of digits after the last underscore is read as the file number.
                ' So "..._3.csv" writes rows 2000 to 2999 (zero-based), "..._10.csv" rows 9000
                ' to 9999, and a non-digit there throws.
                _fileCount = SplitPartNumber(_outputFile)
                ' _index is one past the last row to write: the lesser of the row count and
                ' _fileCount*1000. For example, 2500 rows with part 3 give 2500.
                _index = IIf(_PreviewTable.Rows.Count < (_fileCount * 1000), _PreviewTable.Rows.Count, _fileCount * 1000)
            Else
                ' Without splitting, _fileCount stays 0, so the start threshold in the loop is
                ' -1000 and every row is written.
                _index = _PreviewTable.Rows.Count
            End If

            For Each r As DataRow In _PreviewTable.Rows
                ' Rows before (_fileCount-1)*1000 are skipped but still counted, so part 2 starts
                ' at zero-based row 1000.
                If _rowCount >= (_fileCount * 1000) - 1000 Then
                    _tempLine = ""
                    Dim _columnCtr As Integer = 0
                    For Each _keys As String In TblBankFields.Keys
                        ' _columnCtr counts every key, whether included or not. Only the first 30
                        ' keys, in the order TblBankFields yields them, can reach the output, and
                        ' keys whose Detail is "NO" are left out.
                        If Not TblBankFields(_keys).Detail.ToUpper = "NO" AndAlso _columnCtr < 30 Then
                            If _keys.ToUpper = "Remittance Amount".ToUpper Then
                                ' The amount is written as its absolute value, rounded as in
                                ' FormatOutput. The result is stored back into the row, so
                                ' _PreviewTable itself changes. A blank or non-numeric amount
                                ' throws here.
                                _dec = Math.Abs(Convert.ToDecimal(r("Remittance Amount").ToString))
                                Select Case r("Currency").ToString.ToUpper
                                    Case "TND", "KWD", "BHD", "OMR" 'TND CHANGED TO 3 DECIMAL PLACE 05 JULY 2011
#Region "Three Decimal"
                                        If GCMSPLUSCOUNTRY.Equals("INDIA") Or GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                            r("Remittance Amount") = Math.Round(_dec, 3, MidpointRounding.AwayFromZero).ToString("###########0.000")
                                        Else
                                            r("Remittance Amount") = Math.Round(_dec, 3).ToString("###########0.000")
                                        End If
#End Region
                                    Case "TWD", "JPY", "KRW", "VND", "CLP" ' 19 MARCH 2013 "IDR" REMOVED from whole amount
#Region "Whole Amount"
                                        r("Remittance Amount") = Math.Round(_dec).ToString("###########0")
#End Region
                                    Case Else
#Region "Two Decimal"

                                        If GCMSPLUSCOUNTRY.Equals("INDIA") Or GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                            r("Remittance Amount") = Math.Round(_dec, 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                                        Else
                                            r("Remittance Amount") = Math.Round(_dec, 2).ToString("###########0.00")
                                        End If
#End Region
                                End Select
                            End If

                            ' The Consolidate Field column, matched case-sensitively, is never
                            ' written, but it still uses up one of the 30 column slots.
                            If Not _keys.Equals("Consolidate Field") Then
                                ' Values are separated by commas only, with no comma before the
                                ' first one.
                                If _detail.Trim = String.Empty Then
                                    If _tempLine = "" Then
                                        _tempLine &= r(_keys).ToString
                                    Else
                                        _tempLine &= "," & r(_keys).ToString
                                    End If
                                Else
                                    If _tempLine = "" Then
                                        _tempLine &= _detail & r(_keys).ToString & _detail
                                    Else
                                        _tempLine &= "," & _detail & r(_keys).ToString & _detail
                                    End If
                                End If
                            End If

                        End If
                        _columnCtr += 1
                    Next

                    ' The row at _index-1 is the last one written, so the text ends without a
                    ' trailing line break.
                    If _rowCount = _index - 1 Then
                        _tempResult &= _tempLine
                    Else
                        _tempResult &= _tempLine & vbCrLf
                    End If

                End If

                _rowCount += 1
                If _rowCount > _index - 1 Then
                    Exit For
                End If
            Next

            If _MasterTemplate.EncryptCustomerOutputFile Then
                ' The temporary plain file takes _outputFile with its last 18 characters replaced
                ' by "tempFile.txt". A shorter output name makes Substring throw.
                _sFinalFile = _outputFile.Substring(0, _outputFile.Length - 18) & "tempFile.txt"
            Else
                ' Unencrypted output goes straight to OutputFileName, not to the _outputFile
                ' argument.
                _sFinalFile = OutputFileName
            End If

            ' All the text, values included, is upper-cased before saving, so FormatOutput's
            ' mixed-case spellings reach the file in capitals. _createdFile stays False when
            ' SaveTextToFile returns False.
            If (SaveTextToFile(UCase(_tempResult), _sFinalFile)) Then
                If _MasterTemplate.EncryptCustomerOutputFile Then

                    'encrypt output file
                    Try
                        EncryptNormalOutput(GIROENGnu147, _sFinalFile, OutputFileName)
                    Finally
                        'delete temp file
                        Dim _deleteFile As New System.IO.FileInfo(_sFinalFile)
                        ' The temp file holds the unencrypted text and is deleted once
                        ' EncryptNormalOutput has finished, also when it fails.
                        If _deleteFile.Exists Then
                            _deleteFile.Delete()
                        End If
                    End Try
                End If

                ' This point is reached only after a successful save and, when needed, encryption.
                ' An encryption failure throws after the temporary file has been deleted.
                _createdFile = True
            End If

            Return _createdFile
        Catch ex As Exception
            ' Every failure reaches the caller as a new Exception carrying only the inner message
            ' after this prefix.
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try
    End Function


#End Region

End Class
