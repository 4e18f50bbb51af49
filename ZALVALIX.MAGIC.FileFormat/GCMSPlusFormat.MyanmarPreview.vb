' Reshapes each row of the preview table into a fixed-width output layout, rewriting column values
' in place. GenerateOutputFormatMyanmar walks _PreviewTable row by row. It normalises the
' reference and exchange fields, then builds the intermediary bank, beneficiary bank and
' beneficiary name/address blocks from 35-character name and 70-character address spans. It blanks
' '-' or ':' at the positions listed in ReplaceCharLocs, settles the charges account and formats
' the amount by currency. Steps inside the loop read values written by earlier steps, so their
' order matters. CheckNameFieldLength stands apart: it takes a name and returns a length without
' touching shared state.
Imports ZALVALIX.MAGIC.Common
Imports System.Text
Imports System.Data.SqlClient
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate


Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat


    ''' <summary>
    ''' Checks the 35- and 70-character marks in turn. When the character at index 34 (or 69) is not
    ''' a space, it cuts the string after the last space before that mark, joins the two pieces
    ''' again and finally returns the resulting length. BankName must not be Nothing, since ToString
    ''' is called on it first. With no space before the mark, LastIndexOf gives -1, so the cut falls
    ''' at 0 and the whole string becomes the second piece.
    ''' </summary>
    Public Function CheckNameFieldLength(ByVal BankName As String) As Integer
        Dim SplitName As String

        ' The test uses the trimmed length, but indexing below runs on the untrimmed string, which
        ' is at least as long, so Chars(34) stays in range.
        If BankName.ToString.TrimEnd.Length >= 35 Then
            SplitName = BankName.ToString()

            If Not String.Equals(SplitName.Chars(34), " ") Then
                Dim lastSpaceIndex As Int16 = SplitName.Substring(0, 34).LastIndexOf(" ")

                SplitName = BankName.ToString().Substring(lastSpaceIndex + 1)
                BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)

                BankName = BankName & SplitName
            End If
        End If

        ' Repeats the same cut at the 70-character mark, working on the string left by the first
        ' pass.
        If BankName.ToString.Length >= 70 Then
            SplitName = BankName.ToString()

            If Not String.Equals(SplitName.Chars(69), " ") Then
                Dim lastSpaceIndex As Int16 = SplitName.Substring(0, 69).LastIndexOf(" ")

                SplitName = BankName.ToString().Substring(lastSpaceIndex + 1)
                BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)
                BankName = BankName & SplitName
            End If
        End If

        Return BankName.ToString.Length
    End Function

    ''' <summary>
    ''' Rewrites every row of _PreviewTable in place; rows are neither added nor removed, which
    ''' keeps the For Each over Rows valid while column values change.
    ''' </summary>
    Private Sub GenerateOutputFormatMyanmar()
        Dim RecCounter As Integer
        Dim newRow As DataRow
        Dim myanmarSplit As String = ""
        Dim lastSpaceIndex As Integer = 0
        ' isAccept is reset before the loop; the address branches below shorten an over-long
        ' address to 69 characters plus a space only while it is True.
        isAccept = False


        Try
            ' RecCounter rises at the start of each pass, so the catch blocks report the 1-based
            ' number of the row being processed.
            For Each newRow In _PreviewTable.Rows
                RecCounter += 1

                ' A leading ':', '-' or '/' is swapped for a space so the length is kept; e.g.
                ' '/INV01' becomes ' INV01'.
                If newRow.Item("Customer Reference").ToString.StartsWith(":") OrElse newRow.Item("Customer Reference").ToString.StartsWith("-") OrElse newRow.Item("Customer Reference").ToString.StartsWith("/") Then
                    newRow.Item("Customer Reference") = " " & newRow.Item("Customer Reference").ToString.Substring(1)
                End If
                ' When Option 8 matches the currency (ignoring case), no exchange method is set;
                ' otherwise it is SPOT without a forward contract number and CONT with one.
                If newRow.Item("Option 8").ToString.Equals(newRow.Item("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                    newRow.Item("Exchange Method") = ""
                Else
                    newRow.Item("Exchange Method") = IIf(newRow.Item("Forward Contract Number").ToString.Trim = "", "SPOT", "CONT")
                End If
                ' Reads the Exchange Method just written, so the forward contract number is kept
                ' only for a non-blank, non-spot method.
                If newRow.Item("Exchange Method").ToString = "" Or newRow.Item("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then newRow.Item("Forward Contract Number") = ""

                ' The intermediary block is built only when name, address or country has non-blank
                ' text; otherwise the existing combined value is left as it is.
                If newRow.Item("Intermediary Bank Name").ToString.Trim.Length <> 0 _
                    OrElse newRow.Item("Intermediary Bank Address").ToString.Trim.Length <> 0 _
                    OrElse newRow.Item("Intermediary Bank Country").ToString.Trim.Length <> 0 Then

                    Dim strIBankName As Object = newRow.Item("Intermediary Bank Name").ToString()
                    Dim strIBankAdd As Object = newRow.Item("Intermediary Bank Address").ToString()

                    'Intermediary Bank Name ++++++++++++++++++++++++++++++++++++++++++++
                    If strIBankName.ToString.Length < 35 Then
                        ' A name shorter than 35 is padded to the same 35 used by the split below;
                        ' a name of exactly 35 passes through both branches unchanged.
                        PadTrailingSpaces(strIBankName, 35)
                    ElseIf strIBankName.ToString.Length > 35 Then
                        myanmarSplit = strIBankName.ToString.Substring(0, 35)

                        If Not myanmarSplit.Chars(34).Equals(" ") Then

                            ' The break falls after the last space in the first 35 characters, and
                            ' everything after it, not only the next word, moves to the front of
                            ' the address with a space. E.g. 30 letters, a space at index 30, then
                            ' 9 letters: lastSpaceIndex is 30, the name keeps 31 characters padded
                            ' to 35, and the 9 letters lead the address. With no space,
                            ' lastSpaceIndex is -1, the name becomes all padding and the whole
                            ' text moves.
                            lastSpaceIndex = myanmarSplit.LastIndexOf(" ")

                            myanmarSplit = strIBankName.ToString.Substring(lastSpaceIndex + 1)
                            strIBankName = strIBankName.ToString.Substring(0, lastSpaceIndex + 1)

                            PadTrailingSpaces(strIBankName, 35)

                            strIBankAdd = (myanmarSplit & " ") + strIBankAdd
                        Else
                            ' This branch moves everything after the 35th character to the address
                            ' and cuts the name to exactly 35.
                            strIBankAdd = (strIBankName.ToString.Substring(35) & " ") + strIBankAdd
                            strIBankName = strIBankName.ToString.Substring(0, 35)
                        End If
                    End If

                    'Intermediary Bank Address +++++++++++++++++++++++++++++++++++++++++++++++++
                    If strIBankAdd.ToString.Length < 70 Then
                        ' Padding to 70 gives fixed 35- and 70-character spans ahead of the
                        ' country when the parts are joined below.
                        PadTrailingSpaces(strIBankAdd, 70)
                    ElseIf (isAccept) Then
                        strIBankAdd = strIBankAdd.ToString.Substring(0, 69) & " "
                    End If

                    ' The country is appended as is, with no padding or length limit.
                    newRow.Item("Intermediary Bank/Branch/Address") = strIBankName.ToString & strIBankAdd.ToString & newRow.Item("Intermediary Bank Country").ToString
                End If

                ' A non-empty intermediary BIC is appended after a space to an existing block, or
                ' stands alone with an 'A:' prefix when the block is empty.
                If newRow.Item("Intm SWIFT BIC").ToString <> "" Then
                    If newRow.Item("Intermediary Bank/Branch/Address").ToString <> "" Then
                        newRow.Item("Intermediary Bank/Branch/Address") = newRow.Item("Intermediary Bank/Branch/Address").ToString & " " & newRow.Item("Intm SWIFT BIC").ToString
                    Else
                        newRow.Item("Intermediary Bank/Branch/Address") = "A:" & newRow.Item("Intm SWIFT BIC").ToString
                    End If
                End If

                ' Each position in ReplaceCharLocs holding '-' or ':' becomes a space; positions
                ' past the end are skipped by the length check, so short or empty values raise no
                ' index error.
                Dim FieldToTrim As New StringBuilder(newRow.Item("Intermediary Bank/Branch/Address").ToString())
                For Each charLoc As Integer In ReplaceCharLocs
                    If charLoc < FieldToTrim.Length AndAlso (FieldToTrim.Chars(charLoc) = "-" Or FieldToTrim.Chars(charLoc) = ":") Then
                        FieldToTrim.Chars(charLoc) = " "
                    End If
                Next
                newRow.Item("Intermediary Bank/Branch/Address") = FieldToTrim

                ' Built like the intermediary block, but the text joining name overflow to the
                ' address is the field's MapSeparator, or a single space when that is empty. A
                ' short name also puts that separator before a non-empty address.
                If newRow.Item("Bene Bank Name").ToString <> "" OrElse newRow.Item("Bene Bank Address").ToString <> "" _
                    OrElse newRow.Item("Bene Bank Country").ToString <> "" Then

                    Dim Separator_ As Object = TblBankFields("Beneficiary Bank/Branch/Address").MapSeparator
                    Separator_ = IIf(String.IsNullOrEmpty(Separator_), " ", Separator_)


                    Dim strBBankName As Object = newRow.Item("Bene Bank Name").ToString()
                    Dim strBBankAdd As Object = newRow.Item("Bene Bank Address").ToString()

                    'Beneficiary Bank Name ++++++++++++++++++++++++++++++++++++++++++++

                    If strBBankName.ToString.Length < 35 Then
                        PadTrailingSpaces(strBBankName, 35)

                        If strBBankAdd.ToString <> "" Then
                            strBBankAdd = Separator_ + strBBankAdd
                        End If
                    Else

                        ' A name of exactly 35 characters also enters this branch, unlike the
                        ' intermediary name.
                        myanmarSplit = strBBankName.ToString.Substring(0, 35)

                        If Not myanmarSplit.Chars(34).Equals(" ") Then

                            lastSpaceIndex = myanmarSplit.LastIndexOf(" ")
                            myanmarSplit = strBBankName.ToString.Substring(lastSpaceIndex + 1)

                            strBBankName = strBBankName.ToString.Substring(0, lastSpaceIndex + 1)

                            PadTrailingSpaces(strBBankName, 35)

                            ' The moved text joins the address through Separator_ rather than a
                            ' plain space.
                            strBBankAdd = (myanmarSplit + Separator_) + strBBankAdd
                        Else
                            strBBankAdd = (strBBankName.ToString.Substring(35) + Separator_) + strBBankAdd
                            strBBankName = strBBankName.ToString.Substring(0, 35)
                        End If
                    End If

                    'Beneficiary Bank Address +++++++++++++++++++++++++++++++++++++++++++++++++
                    If strBBankAdd.ToString.Length < 70 Then
                        PadTrailingSpaces(strBBankAdd, 70)
                    ElseIf (isAccept) Then
                        strBBankAdd = strBBankAdd.ToString.Substring(0, 69) & " "
                    End If

                    newRow.Item("Beneficiary Bank/Branch/Address") = strBBankName.ToString & strBBankAdd.ToString & newRow.Item("Bene Bank Country").ToString

                End If

                ' For DOMESTIC payments the BIC fills the beneficiary bank field only when it is
                ' blank; for any other payment type 'A:' plus the BIC replaces whatever block was
                ' built above.
                If newRow.Item("Bene SWIFT BIC").ToString <> "" Then
                    If newRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("DOMESTIC", StringComparison.InvariantCultureIgnoreCase) Then
                        If newRow.Item("Beneficiary Bank/Branch/Address").ToString.Trim = "" Then
                            newRow.Item("Beneficiary Bank/Branch/Address") = "A:" & newRow.Item("Bene SWIFT BIC").ToString
                        End If
                    Else
                        newRow.Item("Beneficiary Bank/Branch/Address") = "A:" & newRow.Item("Bene SWIFT BIC").ToString
                    End If
                End If

                ' The replacement runs after the BIC step, so a value set from the BIC is covered
                ' as well.
                FieldToTrim = New StringBuilder(newRow.Item("Beneficiary Bank/Branch/Address").ToString())
                For Each charLoc As Integer In ReplaceCharLocs
                    If charLoc < FieldToTrim.Length AndAlso (FieldToTrim.Chars(charLoc) = "-" Or FieldToTrim.Chars(charLoc) = ":") Then
                        FieldToTrim.Chars(charLoc) = " "
                    End If
                Next

                newRow.Item("Beneficiary Bank/Branch/Address") = FieldToTrim

                ' Book Transfer rows drop the intermediary block, discarding what was built and
                ' cleaned above.
                If newRow.Item("Payment Type/Sector Selection").ToString.Trim.Equals("Book Transfer", StringComparison.InvariantCultureIgnoreCase) Then
                    newRow.Item("Intermediary Bank/Branch/Address") = ""
                End If

                ' Follows the same pattern with the Beneficiary Name/Address separator, except
                ' that a name of exactly 35 is left untouched and a short name adds no separator
                ' before the address.
                If newRow.Item("Bene Name").ToString <> "" OrElse newRow.Item("Bene Address").ToString <> "" _
                    OrElse newRow.Item("Bene Country").ToString <> "" Then

                    Dim strBeneName As Object = newRow.Item("Bene Name").ToString()
                    Dim strBeneAdd As Object = newRow.Item("Bene Address").ToString()

                    'Beneficiary Name and Address ++++++++++++++++++++++++++++++++++++++++++++
                    Dim Separator_ As Object = TblBankFields("Beneficiary Name/Address").MapSeparator
                    Separator_ = IIf(String.IsNullOrEmpty(Separator_), " ", Separator_)

                    If strBeneName.ToString.Length < 35 Then
                        PadTrailingSpaces(strBeneName, 35)
                    ElseIf strBeneName.ToString.Length <> 35 Then
                        myanmarSplit = strBeneName.ToString.Substring(0, 35)

                        If Not myanmarSplit.Chars(34).Equals(" ") Then
                            lastSpaceIndex = myanmarSplit.LastIndexOf(" ")
                            myanmarSplit = strBeneName.ToString.Substring(lastSpaceIndex + 1)
                            strBeneName = strBeneName.ToString.Substring(0, lastSpaceIndex + 1)

                            PadTrailingSpaces(strBeneName, 35)

                            strBeneAdd = (myanmarSplit + Separator_) + strBeneAdd
                        Else
                            strBeneAdd = (strBeneName.ToString.Substring(35) + Separator_) + strBeneAdd
                            strBeneName = strBeneName.ToString.Substring(0, 35)
                        End If
                    End If

                    'Beneficiary  Address +++++++++++++++++++++++++++++++++++++++++++++++++
                    If strBeneAdd.ToString.Length < 70 Then
                        PadTrailingSpaces(strBeneAdd, 70)
                    ElseIf (isAccept) Then
                        strBeneAdd = strBeneAdd.ToString.Substring(0, 69) & " "
                    End If

                    newRow.Item("Beneficiary Name/Address") = strBeneName.ToString & strBeneAdd.ToString & newRow.Item("Bene Country").ToString

                End If

                ' Only a non-empty combined value is cleaned, so a row with no beneficiary text
                ' keeps its empty value.
                If newRow.Item("Beneficiary Name/Address").ToString <> "" Then
                    FieldToTrim = New StringBuilder(newRow.Item("Beneficiary Name/Address").ToString())
                    For Each charLoc As Integer In ReplaceCharLocs
                        If charLoc < FieldToTrim.Length AndAlso (FieldToTrim.Chars(charLoc) = "-" Or FieldToTrim.Chars(charLoc) = ":") Then
                            FieldToTrim.Chars(charLoc) = " "
                        End If
                    Next
                    newRow.Item("Beneficiary Name/Address") = FieldToTrim
                End If

                ' Message To Beneficiary gets the same position-based replacement.
                If newRow.Item("Message To Beneficiary").ToString <> "" Then
                    FieldToTrim = New StringBuilder(newRow.Item("Message To Beneficiary").ToString())
                    For Each charLoc As Integer In ReplaceCharLocs
                        If charLoc < FieldToTrim.Length AndAlso (FieldToTrim.Chars(charLoc) = "-" Or FieldToTrim.Chars(charLoc) = ":") Then
                            FieldToTrim.Chars(charLoc) = " "
                        End If
                    Next
                    newRow.Item("Message To Beneficiary") = FieldToTrim
                End If

                ' Only the first character is checked here, not ReplaceCharLocs; e.g. '-SALARY'
                ' becomes ' SALARY'.
                If newRow.Item("Purpose of Remittance").ToString <> "" Then
                    FieldToTrim = New StringBuilder(newRow.Item("Purpose of Remittance").ToString())
                    If FieldToTrim.Chars(0) = "-" Or FieldToTrim.Chars(0) = ":" Then
                        FieldToTrim.Chars(0) = " "
                    End If
                    newRow.Item("Purpose of Remittance") = FieldToTrim
                End If

                ' Indexes 0, 35 and 70 are the starts of the first three 35-character segments;
                ' each is checked only when the text reaches it.
                If newRow.Item("Information To Remitting Bank").ToString <> "" Then
                    FieldToTrim = New StringBuilder(newRow.Item("Information To Remitting Bank").ToString())

                    If FieldToTrim.Chars(0) = "-" Or FieldToTrim.Chars(0) = ":" Then
                        FieldToTrim.Chars(0) = " "
                    End If

                    If (FieldToTrim.Length >= 36) Then
                        If FieldToTrim.Chars(35) = "-" Or FieldToTrim.Chars(35) = ":" Then
                            FieldToTrim.Chars(35) = " "
                        End If
                    End If

                    If (FieldToTrim.Length >= 71) Then
                        If FieldToTrim.Chars(70) = "-" Or FieldToTrim.Chars(70) = ":" Then
                            FieldToTrim.Chars(70) = " "
                        End If
                    End If
                    newRow.Item("Information To Remitting Bank") = FieldToTrim
                End If


                ' Ben or Beneficiary (ignoring case) clears the charges account. SHA, Share, OUR
                ' or Applicant keep it only when it equals the settlement account; e.g. charges
                ' 123 with settlement 456 gives an empty value. Any other value leaves it
                ' unchanged.
                If (newRow.Item("Bank Charges").ToString.Equals("Ben", StringComparison.CurrentCultureIgnoreCase) Or newRow.Item("Bank Charges").ToString.Equals("Beneficiary", StringComparison.CurrentCultureIgnoreCase)) Then
                    newRow.Item("Charges Account Number") = ""
                ElseIf newRow.Item("Bank Charges").ToString.Equals("SHA", StringComparison.CurrentCultureIgnoreCase) Or (newRow.Item("Bank Charges").ToString.Equals("Share", StringComparison.CurrentCultureIgnoreCase) Or newRow.Item("Bank Charges").ToString.Equals("OUR", StringComparison.CurrentCultureIgnoreCase) Or newRow.Item("Bank Charges").ToString.Equals("Applicant", StringComparison.CurrentCultureIgnoreCase)) Then
                    newRow.Item("Charges Account Number") = IIf(newRow.Item("Charges Account Number").ToString.Equals(newRow.Item("Settlement Account No").ToString, StringComparison.CurrentCultureIgnoreCase), newRow.Item("Settlement Account No").ToString, "")
                End If

                ' An empty amount skips both the scaling and the currency formatting.
                If newRow.Item("Remittance Amount").ToString <> String.Empty Then
                    ' When amounts are not held in dollars, the value is read as cents and divided
                    ' by 100, e.g. 1234567 becomes 12345.67.
                    If (Not _DataModel.IsAmountInDollars) Then
                        newRow.Item("Remittance Amount") = Decimal.Divide(Convert.ToDecimal(newRow.Item("Remittance Amount").ToString()), 100)
                    End If

                    ' The currency, upper-cased first, sets the decimal places: 12345.67 becomes
                    ' 12345.670 for KWD, 12346 for JPY after rounding, and 12345.67 otherwise. The
                    ' patterns add no group separators.
                    Select Case newRow.Item("Currency").ToString.ToUpper
                        Case "TND", "KWD", "BHD", "OMR"
                            newRow.Item("Remittance Amount") = Convert.ToDecimal(newRow.Item("Remittance Amount").ToString).ToString("###########0.000")
                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            newRow.Item("Remittance Amount") = Convert.ToDecimal(newRow.Item("Remittance Amount").ToString).ToString("###########0")
                        Case Else
                            newRow.Item("Remittance Amount") = Convert.ToDecimal(newRow.Item("Remittance Amount").ToString).ToString("###########0.00")
                    End Select
                End If
            Next
        Catch ex As ArithmeticException
            ' Overflow (OverflowException derives from ArithmeticException) and unparsable text
            ' map to messages E09030180 and E09030190, each filled with the record number.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", RecCounter, "Remittance Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", RecCounter, "Remittance Amount"))
        Catch ex As Exception
            ' Any other failure is rethrown as a plain Exception carrying only the original
            ' message, with no inner exception attached.
            Throw New Exception("Error on generating records : " & ex.Message.ToString())
        End Try

    End Sub

End Class
