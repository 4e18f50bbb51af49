' Rewrites every row of _PreviewTable in place so its payment fields fit fixed layouts and carry
' only permitted characters before output. GenerateOutputFormatMyanmar1 walks the rows once and
' does several jobs: it settles the exchange method and charges account, and it builds bank and
' beneficiary blocks laid out as a 35-character name, a 70-character address, then the country. It
' also blanks '-' and ':' at the indexes held in ReplaceCharLocs. Layout and character clean-up
' depend on the shared isAccept and isUnacceptedChar flags. IntermediaryBankBranchAddress applies
' the same 35/70 layout to plain strings and returns the block through its ByRef argument, falling
' back to a SWIFT BIC when no name, address or country is given.
Imports ZALVALIX.MAGIC.Common
Imports System.Text
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat.CommonLogic

Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat

#Region "Members..."
#End Region

#Region "Methods.."

#Region "Shared Methods..."

#End Region

#Region "Protected Methods..."

#Region "Overridden Methods..."
#End Region
#End Region

#Region "Private Methods..."
    ''' <summary>
    ''' Changes each DataRow in place and returns nothing. The order of the steps matters: the
    ''' composite blocks are built from the cleaned name and address columns, and the whole-row
    ''' character pass at the end runs after the blocks exist.
    ''' </summary>
    Private Sub GenerateOutputFormatMyanmar1()
        ' Holds the 1-based number of the row being processed, so the error messages in the Catch
        ' blocks can name the failing record.
        Dim RecordCnt As Integer
        Dim strBankName As String = ""
        Dim intI As Integer = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                RecordCnt += 1

                Dim myStringBuilder As StringBuilder

                '----- Customer Reference starting with (:,-,/): the first character is replaced by a space
                If dr("Customer Reference").ToString.StartsWith(":") Or dr("Customer Reference").ToString.StartsWith("-") Or dr("Customer Reference").ToString.StartsWith("/") Then
                    ' Only the first character is swapped, so a reference of just ":" becomes a
                    ' single space and later ':' or '-' characters stay.
                    dr("Customer Reference") = " " & dr("Customer Reference").ToString.Substring(1)
                End If

                '----- Exchange Method/Forward Contract Number  Start
                If dr("Option 8").ToString.Equals(dr("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Option 8 is compared with Currency case-insensitively (invariant culture).
                    ' When they match, no exchange method applies.
                    dr("Exchange Method") = ""
                Else
                    ' A Forward Contract Number that is blank after trimming gives SPOT, and any
                    ' other value gives CONT.
                    dr("Exchange Method") = IIf(dr("Forward Contract Number").ToString.Trim = "", "SPOT", "CONT")
                End If

                ' This must run after Exchange Method is set. A cleared or SPOT method drops any
                ' contract number, while CONT keeps it.
                If dr("Exchange Method").ToString = "" Or dr("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                    dr("Forward Contract Number") = ""
                End If
                '----- Exchange Method/Forward Contract Number   End

#Region "Intermediary Bank/Branch/Address(40A) START"

                ' When isAccept is off, the composite column keeps whatever value it was loaded
                ' with, but the ReplaceCharLocs pass below still runs on it.
                If isAccept Then
                    ' A block is built only if at least one of name, address or country is
                    ' non-blank after trimming.
                    If dr("Intermediary Bank Name").ToString.Trim.Length <> 0 Or dr("Intermediary Bank Address").ToString.Trim.Length <> 0 Or dr("Intermediary Bank Country").ToString.Trim.Length <> 0 Then
                        If dr("Intermediary Bank Name").ToString.Trim.Length <> 0 Then
                            ' Per-field clean-up also needs isUnacceptedChar. The row's own name
                            ' and address columns are overwritten with the cleaned text.
                            If isUnacceptedChar AndAlso isAccept Then
                                dr("Intermediary Bank Name") = ReplaceUnacceptedChar(dr("Intermediary Bank Name").ToString)
                            End If
                        End If

                        If dr("Intermediary Bank Address").ToString.Trim.Length <> 0 Then
                            If isUnacceptedChar AndAlso isAccept Then
                                dr("Intermediary Bank Address") = ReplaceUnacceptedChar(dr("Intermediary Bank Address").ToString)
                            End If
                        End If

                        ' The layout is built in these working copies, so reshaping the name and
                        ' address for the block does not change the row's separate name column.
                        Dim _intermediaryBankName As Object = dr("Intermediary Bank Name").ToString
                        Dim _intermediaryBankAddress As Object = dr("Intermediary Bank Address").ToString

                        '35Length + n/2 Length Rule
                        If dr("Intermediary Bank Name").ToString.Length < 35 Then
                            ' Short names are padded to exactly 35 characters, so the address
                            ' always starts at index 35 of the block.
                            PadTrailingSpaces(_intermediaryBankName, 35)
                        Else

                            ' The name is split at a word boundary. The last space within the
                            ' first 35 characters is found, everything after it moves to the front
                            ' of the address with a space between, and the kept part is padded
                            ' back to 35. Example: a 40-character name whose last such space is at
                            ' index 30 keeps 31 characters plus 4 spaces and sends 9 characters to
                            ' the address. With no space, LastIndexOf gives -1, so the name part
                            ' becomes 35 spaces and the whole name moves to the address.
                            If dr("Intermediary Bank Name").ToString.Length >= 35 Then
                                strBankName = _intermediaryBankName.ToString.Substring(0, 35)
                                If strBankName(34).Equals(" ") = False Then
                                    intI = strBankName.LastIndexOf(" ")
                                    strBankName = _intermediaryBankName.ToString.Substring(intI + 1)
                                    _intermediaryBankName = _intermediaryBankName.ToString.Substring(0, intI + 1)
                                    PadTrailingSpaces(_intermediaryBankName, 35)
                                    _intermediaryBankAddress = strBankName + " " + _intermediaryBankAddress
                                Else
                                    ' In this branch exactly the first 35 characters stay as the
                                    ' name, and the remainder from index 35 is prefixed to the
                                    ' address.
                                    _intermediaryBankAddress = dr("Intermediary Bank Name").ToString.Substring(35) + " " + _intermediaryBankAddress
                                    _intermediaryBankName = _intermediaryBankName.ToString.Substring(0, 35)
                                End If
                            End If
                        End If

                        ' The address is padded or cut to exactly 70 characters, so with a
                        ' 35-character name the country starts at index 105 of the block.
                        If _intermediaryBankAddress.ToString.Length < 70 Then
                            PadTrailingSpaces(_intermediaryBankAddress, 70)
                        ElseIf isAccept Then
                            _intermediaryBankAddress = _intermediaryBankAddress.ToString.Substring(0, 70)

                            ' The row's own address column is also shortened, to 69 characters
                            ' plus a trailing space, keeping it at 70. The block was already built
                            ' from the working copy.
                            If dr("Intermediary Bank Address").ToString.Length > 70 Then
                                dr("Intermediary Bank Address") = dr("Intermediary Bank Address").ToString.Substring(0, 69) & " "
                            End If
                        End If

                        ' Block layout is name (35) + address (70) + country, with the country
                        ' left unpadded.
                        dr("Intermediary Bank/Branch/Address") = _intermediaryBankName.ToString & _intermediaryBankAddress.ToString & dr("Intermediary Bank Country").ToString
                    End If

                    ' The BIC is appended after a space. If no block was built, the BIC stands
                    ' alone with the prefix "A:".
                    If dr("Intm SWIFT BIC").ToString <> "" Then
                        If dr("Intermediary Bank/Branch/Address").ToString <> "" Then
                            dr("Intermediary Bank/Branch/Address") = dr("Intermediary Bank/Branch/Address").ToString & " " & dr("Intm SWIFT BIC").ToString
                        Else
                            dr("Intermediary Bank/Branch/Address") = "A:" & dr("Intm SWIFT BIC").ToString
                        End If
                    End If
                End If

                ' Runs for every row whatever isAccept is. Indexes in ReplaceCharLocs past the end
                ' of the text are skipped, and only '-' or ':' at a listed index is turned into a
                ' space.
                myStringBuilder = New StringBuilder(dr("Intermediary Bank/Branch/Address").ToString)
                For Each i As Integer In ReplaceCharLocs
                    If i < myStringBuilder.Length AndAlso (myStringBuilder.Chars(i) = "-" Or myStringBuilder.Chars(i) = ":") Then
                        myStringBuilder.Chars(i) = " "
                    End If
                Next
                dr("Intermediary Bank/Branch/Address") = myStringBuilder
#End Region

#Region "Beneficiary Bank/Branch/Address (41A) START"
                If isAccept Then
                    If dr("Bene Bank Name").ToString <> "" Or dr("Bene Bank Address").ToString <> "" Or dr("Bene Bank Country").ToString <> "" Then
                        Dim strSeparator As Object
                        Dim _tblEntry As MapBankField
                        ' The separator joins the name part to the address. A null or empty
                        ' MapSeparator falls back to a single space.
                        _tblEntry = TblBankFields.Item("Beneficiary Bank/Branch/Address")

                        strSeparator = _tblEntry.MapSeparator

                        strSeparator = IIf(String.IsNullOrEmpty(strSeparator), " ", strSeparator)

                        If dr("Bene Bank Name").ToString.Trim.Length <> 0 Then
                            If isUnacceptedChar AndAlso isAccept Then
                                dr("Bene Bank Name") = ReplaceUnacceptedChar(dr("Bene Bank Name").ToString)
                            End If
                        End If

                        If dr("Bene Bank Address").ToString.Trim.Length <> 0 Then
                            If isUnacceptedChar AndAlso isAccept Then
                                dr("Bene Bank Address") = ReplaceUnacceptedChar(dr("Bene Bank Address").ToString)
                            End If
                        End If

                        Dim _beneBankName As Object = dr("Bene Bank Name").ToString
                        Dim _beneBankAddress As Object = dr("Bene Bank Address").ToString

                        '35Length + n/2 Length Rule
                        If dr("Bene Bank Name").ToString.Length < 35 Then
                            ' The name is padded to 34 characters, then one separator (when an
                            ' address exists) or a space is added. With a one-character separator
                            ' the name part is 35 characters wide.
                            PadTrailingSpaces(_beneBankName, 34)

                            If dr("Bene Bank Address").ToString <> "" Then
                                _beneBankName = _beneBankName + strSeparator
                            Else
                                _beneBankName = _beneBankName + " "
                            End If
                        Else
                            ' The split mirrors the intermediary rule, except that the separator,
                            ' not a space, joins the moved words to the address.
                            strBankName = _beneBankName.ToString.Substring(0, 35)
                            If strBankName(34).Equals(" ") = False Then
                                intI = strBankName.LastIndexOf(" ")
                                strBankName = _beneBankName.ToString.Substring(intI + 1)
                                _beneBankName = _beneBankName.ToString.Substring(0, intI + 1)
                                PadTrailingSpaces(_beneBankName, 35)
                                _beneBankAddress = strBankName + strSeparator + _beneBankAddress
                            Else
                                _beneBankAddress = _beneBankName.ToString.Substring(35) + strSeparator + _beneBankAddress
                                _beneBankName = _beneBankName.ToString.Substring(0, 34)
                            End If
                        End If

                        If _beneBankAddress.ToString.Length < 70 Then
                            PadTrailingSpaces(_beneBankAddress, 70)
                        ElseIf isAccept Then
                            _beneBankAddress = _beneBankAddress.ToString.Substring(0, 70)
                            ' Unlike the intermediary case, the row's address column is cut to
                            ' exactly 70 characters with no trailing space added.
                            If dr("Bene Bank Address").ToString.Length > 70 Then
                                dr("Bene Bank Address") = dr("Bene Bank Address").ToString.Substring(0, 70)
                            End If
                        End If

                        dr("Beneficiary Bank/Branch/Address") = _beneBankName.ToString & _beneBankAddress.ToString & dr("Bene Bank Country").ToString
                    End If

                    ' Both branches assign "A:" plus the BIC. So whenever a beneficiary BIC is
                    ' present, it replaces the name/address block composed above.
                    If dr("Bene SWIFT BIC").ToString <> "" Then
                        If dr("Beneficiary Bank/Branch/Address").ToString = "" AndAlso dr("Payment Type/Sector Selection").ToString.Trim.Equals("DOMESTIC", StringComparison.InvariantCultureIgnoreCase) Then
                            dr("Beneficiary Bank/Branch/Address") = "A:" & dr("Bene SWIFT BIC").ToString
                        Else
                            dr("Beneficiary Bank/Branch/Address") = "A:" & dr("Bene SWIFT BIC").ToString
                        End If
                    End If
                End If

                myStringBuilder = New StringBuilder(dr("Beneficiary Bank/Branch/Address").ToString)
                For Each i As Integer In ReplaceCharLocs
                    If i < myStringBuilder.Length AndAlso (myStringBuilder.Chars(i) = "-" Or myStringBuilder.Chars(i) = ":") Then
                        myStringBuilder.Chars(i) = " "
                    End If
                Next
                dr("Beneficiary Bank/Branch/Address") = myStringBuilder

                ' Book Transfer (trimmed, case-insensitive) clears the intermediary block after
                ' its character pass, so no intermediary details go out for that payment type.
                If dr("Payment Type/Sector Selection").ToString.Trim.Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) Then dr("Intermediary Bank/Branch/Address") = ""

#End Region

#Region "Beneficiary Name/Address (59a) START"
                ' Beneficiary details use the same cleaning and 35/70 layout, with the separator
                ' taken from the "Beneficiary Name/Address" map entry.
                If isAccept Then
                    If dr("Bene Name").ToString <> "" Or dr("Bene Address").ToString <> "" Or dr("Bene Country").ToString <> "" Then
                        If dr("Bene Name").ToString.Trim.Length <> 0 Then
                            If isUnacceptedChar AndAlso isAccept Then
                                dr("Bene Name") = ReplaceUnacceptedChar(dr("Bene Name").ToString)
                            End If
                        End If

                        If dr("Bene Address").ToString.Trim.Length <> 0 Then
                            If isUnacceptedChar AndAlso isAccept Then
                                dr("Bene Address") = ReplaceUnacceptedChar(dr("Bene Address").ToString)
                            End If
                        End If

                        Dim strSeparator As Object
                        Dim _tblEntry As MapBankField
                        _tblEntry = TblBankFields.Item("Beneficiary Name/Address")

                        strSeparator = _tblEntry.MapSeparator

                        strSeparator = IIf(String.IsNullOrEmpty(strSeparator), " ", strSeparator)

                        ' These hold the row values themselves, not their string forms, and the
                        ' layout operates on them directly.
                        Dim _beneName As Object = dr("Bene Name")
                        Dim _beneAddress As Object = dr("Bene Address")

                        '35Length + n/2 Length Rule
                        If dr("Bene Name").ToString.Length < 35 Then
                            ' The name is padded to 34 characters, then the separator or a space
                            ' is appended, exactly as for the beneficiary bank name.
                            PadTrailingSpaces(_beneName, 34)

                            If _beneAddress.ToString <> "" Then
                                _beneName = _beneName + strSeparator
                            Else
                                _beneName = _beneName + " "
                            End If
                        Else
                            strBankName = _beneName.ToString.Substring(0, 35)
                            If strBankName(34).Equals(" ") = False Then
                                intI = strBankName.LastIndexOf(" ")
                                strBankName = _beneName.ToString.Substring(intI + 1)
                                _beneName = _beneName.ToString.Substring(0, intI + 1)
                                PadTrailingSpaces(_beneName, 35)
                                _beneAddress = strBankName + strSeparator + _beneAddress
                            Else
                                _beneAddress = _beneName.ToString.Substring(35) + strSeparator + _beneAddress
                                ' Here the kept name is the full first 35 characters, and
                                ' everything from index 35 onward leads the address.
                                _beneName = _beneName.ToString.Substring(0, 35)
                            End If
                        End If

                        If _beneAddress.ToString.Length < 70 Then
                            PadTrailingSpaces(_beneAddress, 70)
                        ElseIf isAccept Then
                            _beneAddress = _beneAddress.ToString.Substring(0, 70)

                            ' The row's address column is cut to 70 characters so it matches the
                            ' width used in the block.
                            If dr("Bene Address").ToString.Length > 70 Then
                                dr("Bene Address") = dr("Bene Address").ToString.Substring(0, 70)
                            End If
                        End If

                        dr("Beneficiary Name/Address") = _beneName.ToString & _beneAddress.ToString & dr("Bene Country").ToString
                    End If
                End If

                ' Unlike the bank blocks, this pass is skipped when the value is empty.
                If dr("Beneficiary Name/Address").ToString <> "" Then
                    myStringBuilder = New StringBuilder(dr("Beneficiary Name/Address").ToString)
                    For Each i As Integer In ReplaceCharLocs
                        If i < myStringBuilder.Length AndAlso (myStringBuilder.Chars(i) = "-" Or myStringBuilder.Chars(i) = ":") Then
                            myStringBuilder.Chars(i) = " "
                        End If
                    Next
                    dr("Beneficiary Name/Address") = myStringBuilder
                End If

                ' The message gets the same positional replacement of '-' and ':' at the indexes
                ' in ReplaceCharLocs.
                If dr("Message To Beneficiary").ToString <> "" Then
                    myStringBuilder = New StringBuilder(dr("Message To Beneficiary").ToString)
                    For Each i As Integer In ReplaceCharLocs
                        If i < myStringBuilder.Length AndAlso (myStringBuilder.Chars(i) = "-" Or myStringBuilder.Chars(i) = ":") Then
                            myStringBuilder.Chars(i) = " "
                        End If
                    Next
                    dr("Message To Beneficiary") = myStringBuilder
                End If
#End Region

#Region "Purpose of Remittance(70) START"
                ' Only a leading '-' or ':' is replaced. The length check above guarantees index 0
                ' exists.
                If dr("Purpose of Remittance").ToString <> "" Then
                    myStringBuilder = New StringBuilder(dr("Purpose of Remittance").ToString)
                    If myStringBuilder.Chars(0) = "-" Or myStringBuilder.Chars(0) = ":" Then
                        myStringBuilder.Chars(0) = " "
                    End If
                    dr("Purpose of Remittance") = myStringBuilder
                End If
#End Region

#Region "Information To Remitting Bank"
                ' Indexes 0, 35 and 70 are the first characters of the first three 35-character
                ' segments. The length checks keep each index inside the text, so short values
                ' touch only the segments they reach.
                If dr("Information To Remitting Bank").ToString <> "" Then
                    myStringBuilder = New StringBuilder(dr("Information To Remitting Bank").ToString)
                    If myStringBuilder.Chars(0) = "-" Or myStringBuilder.Chars(0) = ":" Then
                        myStringBuilder.Chars(0) = " "
                    End If
                    'Display line 2 and 3
                    If myStringBuilder.Length >= 36 AndAlso (myStringBuilder.Chars(35) = "-" Or myStringBuilder.Chars(35) = ":") Then
                        myStringBuilder.Chars(35) = " "
                    End If

                    If myStringBuilder.Length >= 71 AndAlso (myStringBuilder.Chars(70) = "-" Or myStringBuilder.Chars(70) = ":") Then
                        myStringBuilder.Chars(70) = " "
                    End If

                    dr("Information To Remitting Bank") = myStringBuilder
                End If
#End Region

                ' Ben or Beneficiary charges (case-insensitive, current culture) clear the charges
                ' account.
                If dr("Bank Charges").ToString.Equals("Ben", StringComparison.CurrentCultureIgnoreCase) Or dr("Bank Charges").ToString.Equals("Beneficiary", StringComparison.CurrentCultureIgnoreCase) Then
                    dr("Charges Account Number") = ""

                ElseIf dr("Bank Charges").ToString.Equals("SHA", StringComparison.CurrentCultureIgnoreCase) Or
                dr("Bank Charges").ToString.Equals("Share", StringComparison.CurrentCultureIgnoreCase) Or
                dr("Bank Charges").ToString.Equals("OUR", StringComparison.CurrentCultureIgnoreCase) Or
                dr("Bank Charges").ToString.Equals("Applicant", StringComparison.CurrentCultureIgnoreCase) Then
                    ' For SHA, Share, OUR or Applicant, the charges account is kept only when it
                    ' matches the settlement account ignoring case. It then takes the settlement
                    ' account's spelling, and otherwise it is cleared. Any other Bank Charges
                    ' value leaves the column unchanged.
                    dr("Charges Account Number") = IIf(dr("Charges Account Number").ToString.Equals(dr("Settlement Account No").ToString, StringComparison.CurrentCultureIgnoreCase), dr("Settlement Account No").ToString, "")
                End If

                If isAccept Then
                    ' ReplaceSWIFTCharacters is called once per row, before the column-wide pass.
                    ReplaceSWIFTCharacters()

                    ' Columns are chosen by position. Ordinals 2 to 45, skipping 3, 5, 6, 18 and
                    ' 19, give 39 cleaned columns. Reordering _PreviewTable's columns changes
                    ' which fields are cleaned.
                    For i As Integer = 2 To 45

                        If i <> 3 AndAlso (i < 5 OrElse i > 6) AndAlso (i < 18 OrElse i > 19) Then
                            dr(i) = ReplaceUnacceptedChar(dr(i).ToString)
                        End If
                    Next
                End If
            Next

        Catch ex As ArithmeticException
            ' Arithmetic and format errors are reported with the failing record number and
            ' "Remittance Amount" through message templates E09030180 and E09030190.
            Throw New ZALVALIX.MAGIC.Common.MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", RecordCnt, "Remittance Amount"))
        Catch ex As FormatException
            Throw New ZALVALIX.MAGIC.Common.MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", RecordCnt, "Remittance Amount"))
        Catch ex As Exception
            ' Any other error is rethrown as a plain Exception carrying only the original message
            ' text. The original is not attached as an inner exception.
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the intermediary bank block from separate strings into the ByRef
    ''' IntmBankBranchAddress. When name, address and country are all blank, it keeps or adjusts the
    ''' value passed in.
    ''' </summary>
    Sub IntermediaryBankBranchAddress(ByRef IntmBankBranchAddress As String, ByVal BankName As String, ByVal BankAddress As String, ByVal BankCountry As String, ByVal IntmSWIFTBIC As String, ByVal IsAccepted As Boolean)

        ' Name, address or country must be non-blank after trimming for a new block to be built.
        ' Otherwise the incoming value is reused.
        If BankName.ToString.Trim.Length <> 0 Or BankAddress.ToString.Trim.Length <> 0 Or BankCountry.ToString.Trim.Length <> 0 Then

            '35Length + n/2 Length Rule
            If BankName.ToString.Length < 35 Then
                PadTrailingSpaces(BankName, 35)
            Else
                ' Same word-boundary split as in the row loop: text after the last space in the
                ' first 35 characters moves to the address, joined by a space. With no space, the
                ' whole name moves.
                Dim strTemp As String = BankName.ToString.Substring(0, 35)
                If strTemp(34).Equals(" ") = False Then
                    Dim i As Integer = strTemp.LastIndexOf(" ")
                    strTemp = BankName.ToString.Substring(i + 1)
                    BankName = BankName.ToString.Substring(0, i + 1)
                    PadTrailingSpaces(BankName, 35)
                    BankAddress = strTemp & " " & BankAddress
                Else
                    BankAddress = BankName.ToString.Substring(35) & " " & BankAddress

                    BankName = BankName.ToString.Substring(0, 35)
                End If
            End If

            ' Truncation to 70 happens only when IsAccepted is set. Otherwise a longer address is
            ' kept whole and the country starts later than index 105.
            If BankAddress.ToString.Length < 70 Then
                PadTrailingSpaces(BankAddress, 70)
            ElseIf IsAccepted Then
                BankAddress = BankAddress.ToString.Substring(0, 70)
            End If

            ' The result is name + address + country. IntmSWIFTBIC is not used on this path.
            IntmBankBranchAddress = BankName.ToString & BankAddress.ToString & BankCountry.ToString
        Else
            If IntmBankBranchAddress.ToString <> "" Then
                ' The BIC is put in front of existing text, followed by a space, unless the text
                ' already begins with "A:" (ordinal, case-sensitive).
                If IntmSWIFTBIC.ToString <> "" AndAlso Not IntmBankBranchAddress.StartsWith("A:", StringComparison.Ordinal) Then
                    IntmBankBranchAddress = IntmSWIFTBIC.ToString & " " & IntmBankBranchAddress.ToString
                Else
                    IntmBankBranchAddress = IntmBankBranchAddress.ToString
                End If
            Else
                ' With no existing text, a non-empty BIC becomes "A:" plus the BIC. With no BIC
                ' either, the argument stays empty.
                If IntmSWIFTBIC.ToString <> "" Then
                    IntmBankBranchAddress = "A:" & IntmSWIFTBIC.ToString
                End If
            End If

        End If

    End Sub
#End Region

#End Region 'Methods...

End Class
