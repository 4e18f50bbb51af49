' Derives a Payment Type for payment rows, normalises amounts and code values, and writes the rows
' as a comma-separated text file in the GCMS Plus ISO format. GenerateSectorSelection reads
' pipe-separated sample-value lists from TblBankFields and, for a set of listed countries, fills
' blank Payment Type cells in _PreviewTable. It also stores the first local country in
' GCMSPLUSISOCOUNTRY, which FormatOutput and GenerateFile read to choose a rounding rule.
' FormatOutput rounds amounts per currency and fixes the casing of known codes in place.
' GenerateFile walks the same table, can write just one 5000-row slice, uppercases the text and
' saves it, encrypting through a temporary file when the master template asks.
Imports System.Data
Imports System.Data.OleDb
Imports System.Linq
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.IO

Partial Public Class GCMSPlusISOFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Generate Sector Field Selection for GCMS Plus ISO Country
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateSectorSelection()
        ' Each list starts as a one-element array holding an empty string, so a field that is
        ' missing or has no sample value still gives a non-null list to search.
        Dim ClearingSystemValues = "".Split("|")
        Dim NCCValues = "".Split("|")
        Dim B_BICValues = "".Split("|")
        Dim B_BANKCODEValues = "".Split("|")
        Dim LocalCountryCodeValues = "".Split("|")
        Dim CurrencyValues = "".Split("|")
        ' This stays empty unless a Local Country sample value exists, and an empty code falls to
        ' Case Else below, so no Payment Type is derived.
        Dim LocalCountryCode As String = ""

        'Master Mapping Code changes
        Try
            ' Derivation needs at least one of Temp1 to Temp4 plus a Payment Type field, or the
            ' table is left unchanged. Or and And do not short-circuit, so every ContainsKey call
            ' runs.
            If (TblBankFields.ContainsKey("Temp1") Or TblBankFields.ContainsKey("Temp2") Or TblBankFields.ContainsKey("Temp3") Or TblBankFields.ContainsKey("Temp4")) And TblBankFields.ContainsKey("Payment Type") Then
                Dim localCountryCheck As Boolean
                Dim beneficiaryCountryCheck As Boolean
                Dim beneficiaryCountryCheck1 As Boolean

                If TblBankFields.ContainsKey("Local Country") Then
                    If TblBankFields("Local Country").BankSampleValue IsNot Nothing Then
                        ' Sample values are pipe-separated, so "SINGAPORE|MALAYSIA" gives two
                        ' entries.
                        LocalCountryCodeValues = TblBankFields("Local Country").BankSampleValue.Split("|")
                        'fix GCMS Plus ISO Production PayType Issues
                        LocalCountryCode = LocalCountryCodeValues(0).ToUpper
                        ' The first listed entry, uppercased, is taken before the sort below. The
                        ' sort therefore cannot change which country drives the Select Case and
                        ' the rounding in FormatOutput and GenerateFile.
                        GCMSPLUSISOCOUNTRY = LocalCountryCode
                        ' Each list is sorted because the lookups below use BinarySearchCI on
                        ' these arrays, and a result of zero or more counts as a match.
                        Array.Sort(LocalCountryCodeValues)
                    End If
                End If

                If TblBankFields.ContainsKey("Temp1") Then
                    If TblBankFields("Temp1").BankSampleValue IsNot Nothing Then
                        ClearingSystemValues = TblBankFields("Temp1").BankSampleValue.Split("|")
                        Array.Sort(ClearingSystemValues)
                    End If
                End If

                If TblBankFields.ContainsKey("Temp2") Then
                    If TblBankFields("Temp2").BankSampleValue IsNot Nothing Then
                        NCCValues = TblBankFields("Temp2").BankSampleValue.Split("|")
                        Array.Sort(NCCValues)
                    End If
                End If

                If TblBankFields.ContainsKey("Temp3") Then
                    If TblBankFields("Temp3").BankSampleValue IsNot Nothing Then
                        B_BICValues = TblBankFields("Temp3").BankSampleValue.Split("|")
                        Array.Sort(B_BICValues)
                    End If
                End If

                If TblBankFields.ContainsKey("Temp4") Then
                    If TblBankFields("Temp4").BankSampleValue IsNot Nothing Then
                        B_BANKCODEValues = TblBankFields("Temp4").BankSampleValue.Split("|")
                        Array.Sort(B_BANKCODEValues)
                    End If
                End If

                If TblBankFields.ContainsKey("Local Currency") Then
                    If TblBankFields("Local Currency").BankSampleValue IsNot Nothing Then
                        CurrencyValues = TblBankFields("Local Currency").BankSampleValue.Split("|")
                        Array.Sort(CurrencyValues)
                    End If
                End If

                ' Only the listed country names derive a Payment Type. Any other value, including
                ' an empty code, leaves every row as it is.
                Select Case LocalCountryCode
                    Case "INDONESIA", "SINGAPORE", "MALAYSIA", "THAILAND", "AUSTRALIA", "PHILIPPINES", "NEW ZEALAND", "MYANMAR", "VIETNAM", "INDIA", "REPUBLIC OF INDIA"
                        For Each dr As DataRow In _PreviewTable.Rows
                            ' localCountryCheck tests the row's currency against the Local
                            ' Currency list. beneficiaryCountryCheck tests the row's Local Country
                            ' against the Local Country list, and both must match for Domestic on
                            ' the path with no BIC and no NCC.
                            localCountryCheck = BinarySearchCI(CurrencyValues, dr("Currency").ToString()) >= 0
                            beneficiaryCountryCheck = BinarySearchCI(LocalCountryCodeValues, dr("Local Country").ToString()) >= 0

                            Dim extractedValue As String
                            ' The characters at index 4 and 5 of Temp4 are taken, so "ABCDSG2X"
                            ' gives "SG". A value shorter than six characters gives an empty
                            ' string, which keeps Substring from throwing.
                            If Not String.IsNullOrEmpty(dr("Temp4").ToString()) AndAlso dr("Temp4").ToString().Length >= 6 Then
                                extractedValue = dr("Temp4").ToString().Substring(4, 2)
                            Else
                                extractedValue = String.Empty
                            End If

                            ' With no beneficiary BIC and no NCC, the clearing system and NCC
                            ' lists decide. With an NCC but no BIC, the row is Domestic. With a
                            ' BIC, the BIC list and the Temp4 extract decide. A Payment Type
                            ' already present in a row is not overwritten on any path.
                            If String.IsNullOrEmpty(dr("Beneficiary Bank BIC").ToString()) Then
                                If String.IsNullOrEmpty(dr("Beneficiary Bank NCC").ToString()) Then
                                    If dr("Payment Type").ToString() = "" Then
                                        Dim ClearingSystemCheck As Boolean = BinarySearchCI(ClearingSystemValues, dr("Temp1").ToString()) >= 0
                                        Dim NCCCheck As Boolean = BinarySearchCI(NCCValues, dr("Temp2").ToString()) >= 0

                                        ' Book Transfer needs Temp1 in the clearing system list
                                        ' and Temp2 in the NCC list. If either misses, the row is
                                        ' Domestic only when currency and local country both
                                        ' match, and International otherwise.
                                        If (ClearingSystemCheck And NCCCheck) = True Then
                                            dr("Payment Type") = "Book Transfer"
                                        Else
                                            dr("Payment Type") = IIf(localCountryCheck And beneficiaryCountryCheck, "Domestic", "International")
                                        End If
                                    End If
                                Else
                                    If dr("Payment Type").ToString() = "" Then
                                        dr("Payment Type") = "Domestic"
                                    End If
                                End If
                            Else
                                If dr("Payment Type").ToString() = "" Then
                                    Dim B_BICCheck As Boolean = BinarySearchCI(B_BICValues, dr("Temp3").ToString()) >= 0
                                    ' This tests the two characters cut from Temp4 against the
                                    ' Temp4 sample list, not the row's Local Country.
                                    beneficiaryCountryCheck1 = BinarySearchCI(B_BANKCODEValues, extractedValue) >= 0
                                    If B_BICCheck = True Then
                                        dr("Payment Type") = "Book Transfer"
                                    Else
                                        ' For example, a matching currency with an extract that is
                                        ' not in the list gives International.
                                        dr("Payment Type") = IIf(localCountryCheck And beneficiaryCountryCheck1, "Domestic", "International")
                                    End If
                                End If
                            End If
                        Next
                    Case Else
                End Select
            Else
                'Database does not contain the Basic fields Temp1, Temp2, Temp3, Temp4 and Payment Type
            End If
        Catch ex As Exception
            'throw the error
            Throw New Exception(String.Format("Error on generating Sector Selection : {0}", ex.Message.ToString()))
        End Try
    End Sub

    ''' <summary>
    ''' Function to Re-format the output value based in each bank requirement
    ''' : Decimal Place - based on the currency for Amount
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FormatOutput()
        Dim i As Integer = 0
        'Master Mapping Code changes
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ' Amounts are rounded only when a Currency field is mapped. Blank or non-numeric
                ' amounts are left as they are, since Convert.ToDecimal would throw on them.
                If TblBankFields.ContainsKey("Currency") Then
                    If (dr("Amount").ToString.Trim <> String.Empty) And (IsNumeric(dr("Amount").ToString.Trim)) Then
                        Select Case dr("Currency").ToString().ToUpper
                            ' These currencies get three decimals. For India the midpoint rounds
                            ' away from zero, so 1.2345 becomes 1.235. Elsewhere Math.Round uses
                            ' banker's rounding, so 1.2345 becomes 1.234.
                            Case "TND", "KWD", "BHD", "OMR"
                                If GCMSPLUSISOCOUNTRY.Equals("INDIA") Or GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                    ' The format keeps at least one integer digit and a fixed
                                    ' number of decimals, so 0.5 becomes "0.500".
                                    dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString()), 3, MidpointRounding.AwayFromZero).ToString("###########0.000")
                                Else
                                    dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString()), 3).ToString("###########0.000")
                                End If
                            ' Zero-decimal currencies use banker's rounding for every country,
                            ' India included, so 2.5 becomes "2" and 3.5 becomes "4".
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString()), 0).ToString("###########0")
                            ' All other currencies get two decimals, so 10.125 gives "10.13" for
                            ' India and "10.12" elsewhere.
                            Case Else
                                If GCMSPLUSISOCOUNTRY.Equals("INDIA") Or GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                    dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString()), 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                                Else
                                    dr("Amount") = Math.Round(Convert.ToDecimal(dr("Amount").ToString()), 2).ToString("###########0.00")
                                End If
                        End Select
                    End If
                End If

                'Formatting Payment Type Field
                If dr("Payment Type").ToString.Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) Then dr("Payment Type") = "Book Transfer"
                ' A case-insensitive match is rewritten to one fixed spelling, so "DOMESTIC"
                ' becomes "Domestic". Any other value passes through unchanged.
                If dr("Payment Type").ToString.Equals("Domestic", StringComparison.InvariantCultureIgnoreCase) Then dr("Payment Type") = "Domestic"
                If dr("Payment Type").ToString.Equals("International", StringComparison.InvariantCultureIgnoreCase) Then dr("Payment Type") = "International"

                'Formatting Exchange Method Field
                If dr("Exchange Method").ToString.Equals("SPOT", StringComparison.InvariantCultureIgnoreCase) Then dr("Exchange Method") = "SPOT"
                If dr("Exchange Method").ToString.Equals("AGRD", StringComparison.InvariantCultureIgnoreCase) Then dr("Exchange Method") = "AGRD"

                'Formatting Bank Charges Field
                If dr("Bank Charges").ToString.Equals("SHAR", StringComparison.InvariantCultureIgnoreCase) Then dr("Bank Charges") = "SHAR"
                ' SHAR and Share stay as two distinct spellings, as do DEBT/Applicant and
                ' CRED/Beneficiary, because each check only fixes case. These columns must exist,
                ' or the DataRow indexer throws and the catch below wraps the error.
                If dr("Bank Charges").ToString.Equals("Share", StringComparison.InvariantCultureIgnoreCase) Then dr("Bank Charges") = "Share"
                If dr("Bank Charges").ToString.Equals("DEBT", StringComparison.InvariantCultureIgnoreCase) Then dr("Bank Charges") = "DEBT"
                If dr("Bank Charges").ToString.Equals("Applicant", StringComparison.InvariantCultureIgnoreCase) Then dr("Bank Charges") = "Applicant"
                If dr("Bank Charges").ToString.Equals("CRED", StringComparison.InvariantCultureIgnoreCase) Then dr("Bank Charges") = "CRED"
                If dr("Bank Charges").ToString.Equals("Beneficiary", StringComparison.InvariantCultureIgnoreCase) Then dr("Bank Charges") = "Beneficiary"

                i = i + 1
            Next

        Catch ex As Exception
            'Throw error
            Throw New Exception(String.Format("Error on Conversion : {0}", ex.Message.ToString()))
        End Try
    End Sub

    ''' <summary>
    ''' To generate output file for Specific bank
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        ' _stringEntry builds up the whole file text in memory, while _recordEntry holds one row
        ' at a time.
        Dim _stringEntry As String = String.Empty
        Dim _recordEntry As String = String.Empty
        Dim _masterTemplateNonFixed As MasterTemplateNonFixed
        Dim _counterNo As Integer = 0
        Dim _dtSource As New DataTable
        ' When the file is not split, this stays 0. The row threshold below then works out to 0 *
        ' 5000 - 5000 = -5000, so every row is written.
        Dim _intSplitValue As Integer
        Dim _maxSplitCount As Integer
        Dim _enclosureCharacter As String
        Dim _isGenerated As Boolean = False

        Try

            'Creating instance for MasterTemplate
            If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
                ' The type test is exact, so a subclass of MasterTemplateNonFixed is rejected as
                ' invalid.
                _masterTemplateNonFixed = CType(_objMaster, MasterTemplateNonFixed)
            Else
                Throw New Exception("Invalid master Template")
            End If

            'Set Enclosure Character.
            'If it is Nothing or Empty string, use no Enclosure Character
            If IsNothingOrEmptyString(_masterTemplateNonFixed.EnclosureCharacter) Then
                _enclosureCharacter = ""
            Else
                _enclosureCharacter = _masterTemplateNonFixed.EnclosureCharacter.Trim
            End If

            'File Splitting From 5000 count each
            If _splitFile = True And _outputFile.Contains("_") Then
                ' The run of digits after the last underscore is the part number, so "_10"
                ' gives part 10, and a non-digit makes CInt throw. Part 2 writes rows 5000
                ' to 9999, capped at the row count.
                _intSplitValue = CInt(SplitPartNumber(_outputFile))
                ' With 12000 rows, part 3 stops at 12000 and part 2 stops at 10000.
                _maxSplitCount = IIf(_PreviewTable.Rows.Count < (_intSplitValue * 5000), _PreviewTable.Rows.Count, (_intSplitValue * 5000))
            Else
                _maxSplitCount = _PreviewTable.Rows.Count
            End If
            'End File Splitting

            For Each dr As DataRow In _PreviewTable.Rows
                'added for File Splitting
                If _counterNo >= (_intSplitValue * 5000) - 5000 Then
                    'Fix GCMS Plus ISO Production PayType Issues
                    _recordEntry = ""
                    Dim _fieldCount As Integer = 0
                    For Each keyFields As String In TblBankFields.Keys
                        ' Fields marked Detail "NO" are skipped, and only the first 131 keys of
                        ' TblBankFields, in enumeration order, can be written. _fieldCount counts
                        ' skipped keys too, so a skipped field still uses up one of the 131 slots.
                        If TblBankFields(keyFields).Detail.ToUpper <> "NO" Then
                            If _fieldCount < 131 Then
                                If (keyFields.ToUpper = "Amount".ToUpper) Then
                                    ' Amount is written as an absolute value and rounded again
                                    ' with the same per-currency rules as FormatOutput, so -12.5
                                    ' in JPY becomes "12". A blank or non-numeric Amount makes
                                    ' Convert.ToDecimal throw, which aborts generation.
                                    Dim _amount As Decimal = Math.Abs(Convert.ToDecimal(dr("Amount").ToString()))

                                    Select Case dr("Currency").ToString().ToUpper
                                        Case "TND", "KWD", "BHD", "OMR"
                                            If GCMSPLUSISOCOUNTRY.Equals("INDIA") Or GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                                dr("Amount") = Math.Round(_amount, 3, MidpointRounding.AwayFromZero).ToString("###########0.000")
                                            Else
                                                dr("Amount") = Math.Round(_amount, 3).ToString("###########0.000")
                                            End If
                                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                                            dr("Amount") = Math.Round(_amount).ToString("###########0")
                                        Case Else
                                            If GCMSPLUSISOCOUNTRY.Equals("INDIA") Or GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                                                dr("Amount") = Math.Round(_amount, 2, MidpointRounding.AwayFromZero).ToString("###########0.00")
                                            Else
                                                dr("Amount") = Math.Round(_amount, 2).ToString("###########0.00")
                                            End If
                                    End Select

                                End If


                                ' Consolidate Field is not written, even when its Detail is not
                                ' "NO".
                                If Not keyFields.Equals("Consolidate Field") Then
                                    'No enclosure when Enclosure Character is not supplied or empty
                                    If _enclosureCharacter.Trim = String.Empty Then
                                        If _recordEntry = "" Then
                                            _recordEntry &= dr(keyFields).ToString
                                        Else
                                            ' Values are joined with commas and, when an enclosure
                                            ' character is set, wrapped in it. With a double
                                            ' quote, "A" then "B" gives "A","B".
                                            _recordEntry &= "," & dr(keyFields).ToString
                                        End If
                                    Else
                                        If _recordEntry = "" Then
                                            _recordEntry &= _enclosureCharacter & dr(keyFields).ToString & _enclosureCharacter
                                        Else
                                            _recordEntry &= "," & _enclosureCharacter & dr(keyFields).ToString & _enclosureCharacter
                                        End If
                                    End If
                                End If

                            End If
                        End If
                        _fieldCount += 1
                    Next

                    ' The row at index _maxSplitCount - 1 is the last one written, so it gets no
                    ' trailing newline.
                    If _counterNo <> _maxSplitCount - 1 Then
                        _stringEntry &= _recordEntry & vbNewLine
                    Else
                        _stringEntry &= _recordEntry
                    End If

                End If
                'Added for File Splitting
                _counterNo = _counterNo + 1

                ' The loop stops once the slice end is reached, so rows beyond this part are not
                ' visited.
                If _counterNo > _maxSplitCount - 1 Then
                    Exit For
                End If

            Next

            'checking for Encrypt option in BankMaster table
            If _masterTemplateNonFixed.EncryptCustomerOutputFile Then
                ' The last 18 characters of the passed name are replaced by "tempFile.txt", so the
                ' plain text first goes to a temporary file. A name shorter than 18 characters
                ' makes Substring throw.
                _outputFile = _outputFile.Substring(0, _outputFile.Length - 18) & "tempFile.txt"
            Else
                ' Without encryption, the text goes straight to OutputFileName, not to the
                ' _outputFile argument.
                _outputFile = OutputFileName
            End If

            ' UCase makes the whole file uppercase, so the spellings set in FormatOutput are
            ' written as, for example, "BOOK TRANSFER". If SaveTextToFile returns False, the
            ' function returns False without throwing.
            If SaveTextToFile(UCase(_stringEntry), _outputFile) Then
                'checking for Encrypt option in BankMaster table
                If _masterTemplateNonFixed.EncryptCustomerOutputFile Then
                    ' The plain temp file is encrypted into OutputFileName and then deleted
                    ' below, whether or not encryption succeeds.
                    Try
                        EncryptNormalOutput(GIROENGnu147, _outputFile, OutputFileName)
                    Finally
                        'Delete tempFile.txt
                        Dim _delFile As New FileInfo(_outputFile)

                        If _delFile.Exists Then
                            _delFile.Delete()
                        End If
                    End Try
                End If

                ' True is reached only after the save succeeded and, when encryption is required,
                ' EncryptNormalOutput returned without throwing.
                _isGenerated = True
            End If

            Return _isGenerated

        Catch ex As Exception
            ' Every failure, including an invalid template or an encryption error, is rethrown as
            ' a new Exception with a prefixed message. The original exception is not attached as
            ' InnerException.
            Throw New Exception(String.Format("Error on file generation : {0}", ex.Message.ToString()))
        End Try
    End Function
End Class
