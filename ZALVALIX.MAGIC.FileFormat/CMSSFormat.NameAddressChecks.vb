' Builds and checks name and address fields for payment records. Intermediary bank text is padded
' or split into fixed-width segments of 35 and 70 characters. Beneficiary and beneficiary bank
' fields are checked by payment type, and their combined lengths are compared against a limit of
' 140. The validation functions return reason codes concatenated into one string, which is empty
' when nothing is flagged, while the Sub procedures rewrite their ByRef arguments in place.
' SpaceCheck is shared by the length checks so that a separator is counted only for a non-empty
' field.
Partial Public Class CMSSFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' The result comes back through IntmBankBranchAddress. When name, address or country has text,
    ''' the value becomes a 35-character name segment, then a 70-character address segment, then the
    ''' country. Otherwise the existing value is kept, prefixed with the BIC, or replaced by "A:"
    ''' plus the BIC.
    ''' </summary>
    Sub IntermediaryBankBranchAddress(ByRef IntmBankBranchAddress As String, BankName As String, BankAddress As String, BankCountry As String, IntmSWIFTBIC As String, IsAccepted As Boolean)
        If BankName.ToString().Trim().Length > 0 OrElse BankAddress.ToString().Trim().Length > 0 OrElse BankCountry.ToString().Trim().Length > 0 Then
            ' The name is padded to width 35, the same width the long-name branch cuts to, so the
            ' address follows a fixed-width name segment.
            If BankName.ToString().Length < 35 Then
                PadTrailingSpaces(BankName, 35)
            Else
                Dim stringholder As String = BankName.ToString().Substring(0, 35)
                If Not stringholder.Chars(34).Equals(" ") Then
                    ' The name is cut back to the last space within its first 35 characters, and
                    ' the words after that space move to the front of the address, so no word is
                    ' split across the two segments. Example: a 40-character name whose last space
                    ' in the first 35 is at index 29 keeps 30 characters and pushes the other 10
                    ' ahead of the address.
                    Dim lastDelimeter As Integer = stringholder.LastIndexOf(" ")
                    stringholder = BankName.ToString().Substring(lastDelimeter + 1)
                    BankName = BankName.ToString().Substring(0, lastDelimeter + 1)
                    PadTrailingSpaces(BankName, 35)
                    BankAddress = stringholder & " " & BankAddress
                Else
                    ' Text past 35 characters moves to the start of the address, with a separating
                    ' space.
                    BankAddress = (BankName.ToString().Substring(35)) & " " & BankAddress
                    BankName = BankName.ToString().Substring(0, 35)
                End If
            End If
            If BankAddress.ToString().Length < 70 Then
                PadTrailingSpaces(BankAddress, 70)
            Else
                ' An address of 70 or more characters is cut to 70 only when IsAccepted is set;
                ' otherwise it stays at full length.
                If IsAccepted Then
                    BankAddress = BankAddress.ToString().Substring(0, 70)
                End If
            End If
            ' The parts are joined with no separators, so the segment widths depend on the padding
            ' and cutting above.
            IntmBankBranchAddress = BankName.ToString() & BankAddress.ToString() & BankCountry.ToString()
        Else
            If IntmBankBranchAddress.ToString() <> "" Then
                ' A value already starting with "A:" is left as it is, so the BIC is not added a
                ' second time to a value built by the branch below.
                If (IntmSWIFTBIC.ToString() <> "" AndAlso Not IntmBankBranchAddress.StartsWith("A:", StringComparison.Ordinal)) Then
                    IntmBankBranchAddress = IntmSWIFTBIC.ToString() & " " & IntmBankBranchAddress.ToString()
                Else
                    IntmBankBranchAddress = IntmBankBranchAddress.ToString()

                End If
            Else
                If IntmSWIFTBIC.ToString() <> "" Then
                    IntmBankBranchAddress = "A:" & IntmSWIFTBIC.ToString()
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Only DOMESTIC and INTERNATIONAL types, compared without regard to case, reach the checks.
    ''' Each failed rule appends its own code with no separator.
    ''' </summary>
    Function BeneficiaryBankNameAddressLengthValidation(varCountry As String, varPaymentType As String, varBeneBankName As String, varBeneBankAddress As String, varBeneBankCity As String, varBeneBankCountry As String, varBeneBankPostcode As String, varBeneBankSubDept As String, varBeneBankDept As String, varBeneBankTown As String, varBeneBankDist As String, varBeneBankCountrySubDiv As String, varBeneBankBIC As String, varBeneBankNCC As String, varIBAN As String)
        Dim MaxLengthSG As Integer = 140
        Dim RejectReason As String = ""
        Dim IsDomesticPayment As Boolean = False
        Dim IsInternationalPayment As Boolean = False

        If varPaymentType.ToString().ToUpper = "DOMESTIC" Then
            IsDomesticPayment = True
        End If
        If varPaymentType.ToString().ToUpper = "BOOK TRANSFER" Then
        End If
        If varPaymentType.ToString().ToUpper = "INTERNATIONAL" Then
            IsInternationalPayment = True
        End If

        If IsInternationalPayment OrElse IsDomesticPayment Then
            ' With a blank BIC, a missing name, city or country adds one code, and the blank-BIC
            ' check below can add a second code for the same missing name or country.
            If String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then  'Mandatory Check -> Bene Bank Name, City and Country if BIC is not provided
                If String.IsNullOrEmpty(varBeneBankName) OrElse String.IsNullOrEmpty(varBeneBankCity) OrElse String.IsNullOrEmpty(varBeneBankCountry) Then
                    RejectReason &= "FRBeneBankSWIFTValueNULL"
                End If
            End If

            If IsInternationalPayment Then
                ' varIBAN is treated as a flag and compared with the string "1".
                If varIBAN = "1" AndAlso String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then
                    RejectReason &= "BeneBankBICMandatory"
                End If
            End If

            If String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then
                If String.IsNullOrEmpty(varBeneBankName) OrElse String.IsNullOrEmpty(varBeneBankCountry) Then
                    'Mandatory Check -> Name and Country  If there is no Bene Bank SWIFT Code
                    RejectReason &= "DTBeneBankSWIFTOrOtherValueNULL"
                End If
            End If
        End If
        If IsDomesticPayment Then
            ' The combined length counts one separator after each non-empty name and address.
            ' Example: a name of 50, an address of 80 and a city of 12 give 50+1+80+1+12 = 144,
            ' which is over 140, so the code is appended.
            If varBeneBankName.Length + SpaceCheck(varBeneBankName) + varBeneBankAddress.Length + SpaceCheck(varBeneBankAddress) + varBeneBankCity.Length > MaxLengthSG Then
                RejectReason &= "allBeneBankFieldsLengthExceeds"
            End If
        End If

        Return RejectReason
    End Function
    ''' <summary>
    ''' Returns the width of the separator that would follow the field: 1 if the field has text, 0
    ''' if it is empty.
    ''' </summary>
    Function SpaceCheck(FieldName As String)
        If FieldName.Length > 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' These codes carry a leading space, so the result reads as space-separated codes. The
    ''' empty-name check applies to every payment type.
    ''' </summary>
    Function BeneficiaryNameAddressLengthValidation(varCountry As String, varPaymentType As String, ByRef varBeneName As String, varBeneAddress As String, varBeneCity As String, varBeneCountry As String, varBenePostCode As String, varBeneSubDept As String, varBeneDept As String, varBeneTown As String, varBeneDist As String, varBeneCountrySubDiv As String)
        Dim MaxLengthSG As Integer = 140
        Dim RejectReason As String = ""
        Dim IsDomesticPayment As Boolean = False
        Dim IsBookTransferPayment As Boolean = False
        If varPaymentType.ToString().ToUpper = "DOMESTIC" Then
            IsDomesticPayment = True
        End If

        If varPaymentType.ToString().ToUpper = "BOOK TRANSFER" Then
            IsBookTransferPayment = True

        End If

        If varPaymentType.ToString().ToUpper = "INTERNATIONAL" Then

        End If
        If IsDomesticPayment OrElse IsBookTransferPayment Then
            If varBeneName.Length + SpaceCheck(varBeneName) + varBeneAddress.Length + SpaceCheck(varBeneAddress) + varBeneCity.Length > MaxLengthSG Then
                RejectReason &= " BeneSGFieldsExceed"
            End If
        End If
        If String.IsNullOrEmpty(varBeneName) Then
            RejectReason &= " BeneNameEmpty"
        End If

        Return RejectReason
    End Function
    ''' <summary>
    ''' Overflow cascades downward: text past 35 characters in the first field moves into the
    ''' second, and then text past 70 in the second moves into the third. This order matters because
    ''' text moved out of the first field can push the second field over 70.
    ''' </summary>
    Sub ProcessFields(ByRef FieldOne As String, ByRef FieldTwo As String, ByRef FieldThree As String)
        If FieldOne.Length > 35 Then
            Dim extractedPart As String = FieldOne.Substring(35)
            FieldTwo = CombineWithSpace(FieldTwo, extractedPart)
            FieldOne = FieldOne.Substring(0, 35)
        End If

        If FieldTwo.Length > 70 Then
            Dim extractedPart As String = FieldTwo.Substring(70)
            FieldThree = CombineWithSpace(FieldThree, extractedPart)
            FieldTwo = FieldTwo.Substring(0, 70)
        End If
    End Sub
    ''' <summary>
    ''' The moved text goes in front of the existing text, so it stays in reading order ahead of
    ''' what the receiving field already held.
    ''' </summary>
    Private Function CombineWithSpace(existingText As String, newText As String) As String
        If String.IsNullOrEmpty(existingText) Then
            Return newText
        Else
            Return newText & " " & existingText
        End If
    End Function
    ''' <summary>
    ''' Returns True when the whole string, or at least one of its semicolon-separated parts,
    ''' matches the pattern and contains no "@@". The pattern is not anchored, so any substring
    ''' shaped like an address counts as a match.
    ''' </summary>
    Function EmailValidation(email)
        Dim emailPattern As New System.Text.RegularExpressions.Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", System.Text.RegularExpressions.RegexOptions.Compiled)
        Dim emailValidationFlag As Boolean = False
        If email <> "" Then
            If email.Split(";").Length > 2 Or email.Split(",").Length > 2 Then
            End If
            If email.Split(";").Length > 1 Or email.Split(",").Length > 1 Then
                Dim emails As String() = email.Split(";")
                For index As Integer = 0 To emails.Length - 1
                    If emailPattern.IsMatch(emails(index)) AndAlso emails(index).IndexOf("@@") = -1 Then
                        emailValidationFlag = True
                        Exit For
                    End If
                Next
            ElseIf emailPattern.IsMatch(email) AndAlso email.IndexOf("@@") = -1 Then
                emailValidationFlag = True
            End If
        End If

        Return emailValidationFlag
    End Function


End Class
