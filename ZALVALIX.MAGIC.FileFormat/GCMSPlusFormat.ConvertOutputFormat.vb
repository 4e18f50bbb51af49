' Converts the rows of the preview table into their final output values in two passes, both driven
' by GenerateOutputFormat1. The first pass scans every row for Latin accented characters,
' disallowed SWIFT characters and over-long address pairs. It then asks the user once whether to
' allow automatic changes, and that answer (isAccept) gates every later replacement and
' truncation. Myanmar leaves after this prompt for its own generator. Every other country runs a
' second pass that edits each row in place: exchange method, leading punctuation, address assembly
' through the bank/beneficiary helpers, and character cleanup.
#Region " --- Imports ---"

Imports System.Text
Imports System.Windows.Forms
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.Magic.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

#End Region

Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat


#Region " --- Variables ---"

#End Region

#Region "--- Methods ---"

    ''' <summary>
    ''' Runs one validation pass over all rows, then one prompt, then one rewrite pass over all
    ''' rows. The detection flags are never reset between rows, so a single offending row turns on
    ''' replacement for every row in the table.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim index As Integer = -1
        Dim message As String = ""
        Dim isInvalidChar As Boolean
        Dim isAddrExceeded1 As Boolean
        Dim isAddrExceeded2, isAddrExceeded3 As Boolean
        Dim isDomesticBookTransfer As Boolean = False

        Dim maxbytelen As Int16
        Dim maxbytelen1 As Int16

        ' The class-level flags are reset here so that a result left over from an earlier run does
        ' not trigger the prompt or the replacements.
        isUnacceptedChar = False
        isAccept = True
        isPreview = False
        ' maxbytelen always limits the intermediary address pair. maxbytelen1 limits the
        ' beneficiary bank and beneficiary pairs and is recomputed for each row below.
        maxbytelen = 105
        maxbytelen1 = 105

        ' ListOfLatinChar is a comma-separated list, and it is split into the UnacceptedCharacters
        ' array for this run.
        UnacceptedCharacters = ListOfLatinChar.Split(","c)
        For Each row As DataRow In _PreviewTable.Rows 'action to validation

            ' Vietnam domestic and book-transfer payments get a limit one byte tighter (104
            ' instead of 105). The same flag is passed to CheckAddressFieldLength so it can
            ' measure these payments differently.
            If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") AndAlso (row("Payment Type/Sector Selection").ToString.ToUpper = "DOMESTIC" OrElse row("Payment Type/Sector Selection").ToString.ToUpper = "BOOK TRANSFER") Then
                maxbytelen1 = 104
                isDomesticBookTransfer = True
            Else
                maxbytelen1 = 105
                isDomesticBookTransfer = False
            End If

            ' Columns are addressed by position from 0 to 45, so this loop assumes the preview
            ' table has at least 46 columns in this order.
            For i As Integer = 0 To 45
                With row
                    If Not HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        Select Case i
                            ' Select Case takes the first matching Case. The columns listed here
                            ' are skipped even though several of them are also below 19.
                            Case 0 To 1, 2, 3, 5 To 6, 8, 10, 13 To 16, 18 To 19 'no checking
                            ' Is < 19 only catches columns 4, 7, 9, 11, 12 and 17, because the
                            ' first Case has already taken the others. These columns, together
                            ' with 35–36 and 38–42, get both the accented-character check and the
                            ' SWIFT character check.
                            Case Is < 19, 35, 36, 38, 39, 40, 41, 42
                                If Not isUnacceptedChar Then isUnacceptedChar = CheckUnacceptedCharExists(.Item(i).ToString)
                                If Not isInvalidChar Then isInvalidChar = ValidateGCMSPlusInvalidCharacters(.Item(i).ToString)
                            ' The remaining columns (20–34, 37, 43–45) are checked only for
                            ' accented characters. Vietnam skips both checks, so its flags stay
                            ' False and it never gets character replacement.
                            Case Else
                                If Not isUnacceptedChar Then isUnacceptedChar = CheckUnacceptedCharExists(.Item(i).ToString)
                        End Select
                    End If

                    ' The length of the SWIFT BIC in column 45 counts against the beneficiary bank
                    ' address limit only when columns 35, 36, 37 and 45 are all non-blank.
                    ' Otherwise it adds 0.
                    If row.Item(35).ToString.Trim.Length <> 0 AndAlso row.Item(36).ToString.Trim.Length <> 0 AndAlso row.Item(37).ToString.Trim.Length <> 0 AndAlso row.Item(45).ToString.Trim.Length <> 0 Then
                        lenSWIFTBIC = row.Item(45).ToString.Length
                    Else
                        lenSWIFTBIC = 0
                    End If


                    ' The length of each address pair is checked when the loop reaches either of
                    ' its two columns. The second check gives the same result, so nothing is
                    ' double-counted; the flag is just set to True again.
                    If i = 35 Or i = 36 Then
                        Dim lenght As Integer
                        lenght = CheckAddressFieldLength(row.Item(35).ToString, row.Item(36).ToString, "BeneBank", isDomesticBookTransfer)
                        lenght = lenght + lenSWIFTBIC

                        ' Example: the pair measures 90 and the BIC is 11 long, giving 101. That
                        ' is within 105, but a Vietnam domestic row with a pair of 94 plus 11
                        ' gives 105, which is over 104 and sets the flag.
                        If lenght > maxbytelen1 Then isAddrExceeded1 = True
                    End If
                    If i = 38 Or i = 39 Then
                        If CheckAddressFieldLength(row.Item(38).ToString, row.Item(39).ToString, "Interm", isDomesticBookTransfer) > maxbytelen Then isAddrExceeded2 = True
                    End If
                    If i = 41 Or i = 42 Then
                        If CheckAddressFieldLength(row.Item(41).ToString, row.Item(42).ToString, "Bene", isDomesticBookTransfer) > maxbytelen1 Then isAddrExceeded3 = True
                    End If
                End With
            Next
        Next

        ' Each detected problem adds its own line to the prompt, so the user sees only the issues
        ' that were actually found.
        If isUnacceptedChar Then message += vbNewLine & " *) Latin character with umlaut marks has been detected and it will be replaced with English character. "
        If isInvalidChar Then message += vbNewLine & " *) Unpermitted SWIFT character has been detected and it will be replaced by space or @ to AT or & to AND. Replacement of @ to AT or & to AND may result in field length exceeded and data truncation may occur."
        If isAddrExceeded1 Then message += vbNewLine & " *) Beneficiary Bank Address has exceeded permitted length, part of the address will be shortened. "
        If isAddrExceeded3 Then message += vbNewLine & " *) Beneficiary Address has exceeded permitted length, part of the address will be shortened. "
        If isAddrExceeded2 Then message += vbNewLine & " *) Intermediary Bank Address has exceeded permitted length, part of the address will be shortened. "

        If (isInvalidChar) Or (isUnacceptedChar) Or (isAddrExceeded1) Or (isAddrExceeded3) Or (isAddrExceeded2) Then
            ' Answering No keeps isAccept False. The rows are then still rewritten below, but
            ' without any character replacement, helper address formatting or truncation.
            If MessageBox.Show("Would you like to proceed" & message & vbNewLine & vbNewLine & "Please click on [Yes] to accept or [No] to decline auto manipulation.", "COMSUITE Conversion Tool", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                isAccept = False
            End If
        End If

        ' This replacement runs once here for the whole table, and again for each row inside the
        ' rewrite loop.
        If isAccept AndAlso Not HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
            ReplaceSWIFTCharacters()
        End If

        ' Unlike the other country checks, this comparison ignores case. Myanmar goes through
        ' validation and the prompt, then hands off entirely to its own generator and skips the
        ' rewrite pass below.
        If HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then

            GenerateOutputFormatMyanmar1()

            Exit Sub

        End If

        Try
            For Each row As DataRow In _PreviewTable.Rows

                ' index starts at -1 and is incremented first, so it holds the zero-based position
                ' of the current row for the error messages in the Catch blocks.
                index += 1

                ' A leading colon or hyphen is overwritten with a space, so the field keeps its
                ' length. Example: ":ABC" becomes " ABC".
                If row("Customer Reference").ToString() <> "" Then
                    If row("Customer Reference").ToString().StartsWith(":") Or row("Customer Reference").ToString().StartsWith("-") Then
                        row("Customer Reference") = " " & row("Customer Reference").ToString().Substring(1)
                    End If
                End If

                ' This branch covers accounts that do not end in the currency code and are shorter
                ' than 9 characters. Only India sets Exchange Method here. It is left blank when
                ' Option 8 matches the currency, and otherwise it is SPOT without a forward
                ' contract number or CONT with one.
                If Not row("Settlement Account No").ToString.EndsWith(row("Currency").ToString, StringComparison.CurrentCultureIgnoreCase) AndAlso row("Settlement Account No").ToString.Length < 9 Then
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase) Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                        If row("Option 8").ToString.Equals(row("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                            row("Exchange Method") = ""

                        Else
                            row("Exchange Method") = IIf(row("Forward Contract Number").ToString.Trim = "", "SPOT", "CONT")
                        End If
                    End If
                Else
                    ' This branch is reached when the account ends with the currency (OrElse then
                    ' skips Substring) or is at least 9 characters long, so Substring(4, 3) always
                    ' has room. Example: account "0123SGD456" with currency SGD has SGD as its
                    ' 5th–7th characters, so Exchange Method is blank.
                    If row("Settlement Account No").ToString.EndsWith(row("Currency").ToString, StringComparison.CurrentCultureIgnoreCase) OrElse row("Settlement Account No").ToString.Substring(4, 3).ToUpper.Equals(row("Currency").ToString.ToUpper) Then
                        row("Exchange Method") = ""
                    Else
                        row("Exchange Method") = IIf(row("Forward Contract Number").ToString = "", "SPOT", "CONT")
                    End If
                    ' A forward contract number only matters for CONT, so it is cleared for blank
                    ' or SPOT exchange methods. This applies in this branch only.
                    If row("Exchange Method").ToString = "" Or row("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                        row("Forward Contract Number") = ""
                    End If
                End If

                ' Accented characters are replaced in the name and address before the helper
                ' combines them, so the combined field is built from replaced text.
                If row("Intermediary Bank Name").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Intermediary Bank Name") = ReplaceUnacceptedChar(row("Intermediary Bank Name").ToString)
                    End If
                End If

                If row("Intermediary Bank Address").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Intermediary Bank Address") = ReplaceUnacceptedChar(row("Intermediary Bank Address").ToString)
                    End If
                End If

                If isAccept Then
                    IntermediaryBankBranchAddress(row.Item("Intermediary Bank/Branch/Address"), row.Item("Intermediary Bank Name"), row.Item("Intermediary Bank Address"), row.Item("Intermediary Bank Country"), row.Item("Intm SWIFT BIC"), isAccept)

                    ' After the helper runs, the address is cut to the DataLength configured for
                    ' it in TblBankFields. This is the truncation the prompt warned about.
                    If row.Item("Intermediary Bank Address").ToString.Length > TblBankFields.Item("Intermediary Bank Address").DataLength.Value Then row.Item("Intermediary Bank Address") = row.Item("Intermediary Bank Address").ToString.Substring(0, TblBankFields.Item("Intermediary Bank Address").DataLength.Value)
                End If

                If row("Bene Bank Name").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Bene Bank Name") = ReplaceUnacceptedChar(row("Bene Bank Name").ToString)
                    End If
                End If

                If row("Bene Bank Address").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Bene Bank Address") = ReplaceUnacceptedChar(row("Bene Bank Address").ToString)
                    End If
                End If

                If row("Bene SWIFT BIC").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Bene SWIFT BIC") = ReplaceUnacceptedChar(row("Bene SWIFT BIC").ToString)
                    End If
                End If

                If isAccept Then
                    ' The helper also receives the payment type and IBAN Flag. Val turns a blank
                    ' or non-numeric flag into 0.
                    BeneficiaryBankBranchAddress(row.Item("Beneficiary Bank/Branch/Address"), row.Item("Bene Bank Name"), row.Item("Bene Bank Address"), row.Item("Bene Bank Country"), row.Item("Bene SWIFT BIC"), row.Item("Payment Type/Sector Selection"), isAccept, CInt(Val(row.Item("IBAN Flag").ToString.Trim)))

                    If row.Item("Bene Bank Address").ToString.Length > TblBankFields.Item("Bene Bank Address").DataLength.Value Then row.Item("Bene Bank Address") = row.Item("Bene Bank Address").ToString.Substring(0, TblBankFields.Item("Bene Bank Address").DataLength.Value)
                End If

                If row("Bene Name").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Bene Name") = ReplaceUnacceptedChar(row("Bene Name").ToString)
                    End If
                End If

                If row("Bene Address").ToString.Trim.Length <> 0 Then
                    If isUnacceptedChar AndAlso isAccept Then
                        row("Bene Address") = ReplaceUnacceptedChar(row("Bene Address").ToString)
                    End If
                End If

                ' The beneficiary block is built only when at least one of name, address or
                ' country is present.
                If row("Bene Name").ToString <> "" OrElse row("Bene Address").ToString <> "" OrElse row("Bene Country").ToString <> "" Then
                    If isAccept Then
                        BeneficiaryNameAddress(row.Item("Beneficiary Name/Address"), row.Item("Bene Name"), row.Item("Bene Address"), row.Item("Bene Country"), row.Item("Payment Type/Sector Selection"), isAccept)
                        If row.Item("Bene Address").ToString.Length > TblBankFields.Item("Bene Address").DataLength.Value Then row.Item("Bene Address") = row.Item("Bene Address").ToString.Substring(0, TblBankFields.Item("Bene Address").DataLength.Value)
                    End If
                End If

                ' For Indonesia, a hyphen or colon at the 27th or 62nd character (35 positions
                ' apart) becomes a space. Other countries get the text back unchanged.
                If row("Information To Remitting Bank").ToString() <> "" Then
                    Dim x = New StringBuilder(row("Information To Remitting Bank").ToString())
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("INDONESIA") Then
                        If x.length >= 27 AndAlso (x(26) = "-" Or x(26) = ":") Then
                            x(26) = " "
                        End If

                        If x.length >= 62 AndAlso (x(61) = "-" Or x(61) = ":") Then
                            x(61) = " "
                        End If
                    End If
                    ' The builder, not a string, is assigned back to the row column.
                    row("Information To Remitting Bank") = x
                End If

                ' With beneficiary-borne charges (Ben/Beneficiary) the charges account is cleared.
                ' For SHA, Share, OUR and Applicant it is written back with its current value.
                If row("Bank Charges").ToString.Equals("Ben", StringComparison.CurrentCultureIgnoreCase) Or row("Bank Charges").ToString.Equals("Beneficiary", StringComparison.CurrentCultureIgnoreCase) Then

                    row("Charges Account Number") = ""

                ElseIf row("Bank Charges").ToString.Equals("SHA", StringComparison.CurrentCultureIgnoreCase) Or row("Bank Charges").ToString.Equals("Share", StringComparison.CurrentCultureIgnoreCase) Or row("Bank Charges").ToString.Equals("OUR", StringComparison.CurrentCultureIgnoreCase) _
                    Or row("Bank Charges").ToString.Equals("Applicant", StringComparison.CurrentCultureIgnoreCase) Then

                    row("Charges Account Number") = row("Charges Account Number").ToString

                End If

                ' Like the customer reference, a leading colon or hyphen in the beneficiary
                ' account becomes a space.
                If row("Beneficiary Account No").ToString() <> "" Then
                    If row("Beneficiary Account No").ToString().StartsWith(":") Or row("Beneficiary Account No").ToString().StartsWith("-") Then
                        row("Beneficiary Account No") = " " & row("Beneficiary Account No").ToString().Substring(1)
                    End If
                End If
                ' Every comma in Option 9 is turned into a semicolon.
                If row("Option 9").ToString.Contains(",") Then
                    row("Option 9") = row("Option 9").ToString.Replace(",", ";")
                End If
                ' All remaining cleanup happens only if the user accepted or no problem was found.
                If isAccept Then
                    If Not HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                        ' Column 2 is stripped of SWIFT-invalid characters whether or not
                        ' isInvalidChar was set.
                        ReplaceSWIFTCharacters()
                        row.Item(2) = RemoveGCMSPlusInvalidCharacters(row.Item(2).ToString)
                    End If
                    ' Hyphens and colons are removed from columns 0–19, except 1, 5, 9, 11 and 19.
                    ' Vietnam keeps them.
                    For i As Integer = 0 To 19
                        Select Case i
                            Case 1, 5, 9, 11, 19
                            Case Else
                                If Not HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then row.Item(i) = RemoveHyphenColon(row.Item(i).ToString)
                        End Select
                    Next

                    For i As Integer = 0 To 45
                        Select Case i
                            ' Because the first match wins, columns 35, 36, 38, 39, 41 and 42 stop
                            ' here. This also applies to the second listing of those columns
                            ' below. Their replacement happened earlier by column name.
                            Case 0 To 1, 3, 5 To 6, 18 To 19, 35, 36, 38, 39, 41, 42
                            Case 2
                                If Not HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then If isUnacceptedChar Then row.Item(i) = ReplaceUnacceptedChar(row.Item(i).ToString)
                            ' Columns 7–16 get both the accented replacement and removal of
                            ' invalid characters, each only when the matching flag was raised in
                            ' the validation pass.
                            Case 7 To 16, 35, 36, 38, 39, 41, 42
                                If isUnacceptedChar Then row.Item(i) = ReplaceUnacceptedChar(row.Item(i).ToString)
                                If isInvalidChar Then row.Item(i) = RemoveGCMSPlusInvalidCharacters(row.Item(i).ToString)
                            ' Every other column (4, 17, 20–34, 37, 40, 43–45) gets only the
                            ' accented replacement.
                            Case Else
                                If isUnacceptedChar Then row.Item(i) = ReplaceUnacceptedChar(row.Item(i).ToString)
                        End Select
                    Next
                    ' India also has invalid SWIFT characters removed from Option 10, with no
                    ' check of isInvalidChar.
                    If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Or HelperModule.GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                        row("Option 10") = RemoveGCMSPlusInvalidCharacters(row("Option 10").ToString)
                    End If
                End If
            Next

        Catch exa As ArithmeticException
            ' Arithmetic and format errors are reported against the amount field. index + 1 turns
            ' the zero-based counter into a one-based record number.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", index + 1, "Remittance Amount"))

        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", index + 1, "Remittance Amount"))

        Catch ex As Exception
            ' Any other failure is rethrown as a plain Exception that carries only the original
            ' message text.
            Throw New Exception("Error on generating records : " & ex.Message.ToString)

        End Try

    End Sub

#End Region

End Class
