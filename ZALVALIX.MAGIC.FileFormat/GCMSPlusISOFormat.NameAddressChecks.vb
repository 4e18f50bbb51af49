' Validates beneficiary and beneficiary-bank name and address fields for ISO 20022 payment
' records, reporting failures as concatenated error codes in the returned string. Each checking
' function first turns the payment type (case-insensitive) and the country (exact, case-sensitive)
' into Boolean flags. It then runs scenario blocks chosen by those flags, appending a code for
' each failed rule. An empty result means every applied rule passed. SpaceCheck supplies the
' one-character allowance per filled field used in the combined length limits.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class GCMSPlusISOFormat
    Inherits BaseFileFormat

#Region "ISO20022 FULL PACS008V2 STANDARDS"
    ''' <summary>
    ''' Returns bank-level error codes joined with no separator. The scenarios are independent If
    ''' blocks, so one record can collect several codes. varIBAN acts as a flag, and only the value
    ''' "1" has any effect. Any string that reaches Trim or Length must be non-null.
    ''' </summary>
    Public Function BeneficiaryBankNameAddress(ByVal varCountry As String, ByVal varPaymentType As String, ByVal varBeneBankName As String, ByVal varBeneBankAddress As String, ByVal varBeneBankCity As String, ByVal varBeneBankCountry As String, ByVal varBeneBankPostcode As String, ByVal varBeneBankSubDept As String, ByVal varBeneBankDept As String, ByVal varBeneBankTown As String, ByVal varBeneBankDist As String, ByVal varBeneBankCountrySubDiv As String, ByVal varBeneBankBIC As String, ByVal varBeneBankNCC As String, ByVal varIBAN As String)

        Dim ErrMesg As String = String.Empty

        Dim DOMESTIC As Boolean = False
        Dim BOOK_TRANSFER As Boolean = False
        Dim INTERNATIONAL As Boolean = False
        Dim VIETNAM As Boolean = False
        Dim PHILIPPINES As Boolean = False
        Dim SINGAPORE As Boolean = False
        Dim MYANMAR As Boolean = False
        Dim MALAYSIA As Boolean = False
        Dim NEW_ZEALAND As Boolean = False
        Dim THAILAND As Boolean = False
        Dim AUSTRALIA As Boolean = False
        Dim INDIA As Boolean = False

        ' Payment type is compared after ToUpper, so "Domestic" matches. At most one type flag is
        ' set, and an unmatched type leaves all three False.
        If varPaymentType.ToString().ToUpper() = "DOMESTIC" Then
            DOMESTIC = True
        End If

        If varPaymentType.ToString().ToUpper() = "BOOK TRANSFER" Then
            BOOK_TRANSFER = True
        End If

        If varPaymentType.ToString().ToUpper() = "INTERNATIONAL" Then
            INTERNATIONAL = True
        End If

        ' String.Equals is ordinal and case-sensitive, so country names must arrive upper-case
        ' exactly as written; "Vietnam" matches nothing.
        If varCountry.Equals("VIETNAM") Then
            VIETNAM = True
        End If

        If varCountry.Equals("PHILIPPINES") Then
            PHILIPPINES = True
        End If

        If varCountry.Equals("SINGAPORE") Then
            SINGAPORE = True
        End If

        If varCountry.Equals("MYANMAR") Then
            MYANMAR = True
        End If

        ' A MALAYSIA country sets the SINGAPORE flag, so Malaysian records follow the Singapore
        ' conditions below and MALAYSIA itself stays False.
        If varCountry.Equals("MALAYSIA") Then
            SINGAPORE = True
        End If

        If varCountry.Equals("NEW ZEALAND") Then
            NEW_ZEALAND = True
        End If

        If varCountry.Equals("THAILAND") Then
            THAILAND = True
        End If

        If varCountry.Equals("AUSTRALIA") Then
            AUSTRALIA = True
        End If

        ' Both spellings set the same flag here.
        If varCountry.Equals("INDIA") OrElse varCountry.Equals("REPUBLIC OF INDIA") Then
            INDIA = True
        End If

        ''Scenaro1: Mandatories
        ''Bene bank BIC/Bene bank name/bene bank country only for CB2, SG2B, and TH2B 'international transfer'
        If INTERNATIONAL OrElse (THAILAND AndAlso DOMESTIC) Then

            '' UD free format: 'CB2B-T010/CB2B-T013/CB2B-T027/TH2B-T010/TH2B-T014/TH2B-T028'
            If String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then
                ' Reached only when the trimmed BIC is empty, so a BIC of spaces counts as
                ' missing. Name, city and country are then all required. They are not trimmed, so
                ' a single space passes.
                If String.IsNullOrEmpty(varBeneBankName) OrElse String.IsNullOrEmpty(varBeneBankCity) OrElse String.IsNullOrEmpty(varBeneBankCountry) Then
                    ErrMesg = ErrMesg & "FRBeneBankSWIFTValueNULL" ''If BIC code is filled, No need to validate other fields (RC149582)
                End If
            End If

            '' UD free format: 'CB2B-T010/TH2B-T010'
            If INTERNATIONAL AndAlso varIBAN = "1" AndAlso String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then
                ' For international payments with varIBAN "1", a blank BIC is an error on its own.
                ' A record with no BIC and no name therefore gets both FRBeneBankSWIFTValueNULL
                ' and BeneBankBICMandatory.
                ErrMesg = ErrMesg & "BeneBankBICMandatory"
            End If

        End If

        ''Scenario2: Mandatories
        ''Bene bank BIC/NCC/Bene bank name/bene bank country only for AU2B/NZ2B 'domestic transfer'
        If NEW_ZEALAND OrElse AUSTRALIA Then

            '' UD free format: 'AU2B-T010/AU2B-T013/AU2B-T027/NZ2B-T010/NZ2B-T014/NZ2B-T028'
            If DOMESTIC Then
                ' Fails only when all five values are empty; any one of BIC, NCC, name, city or
                ' country satisfies it. IsNullOrEmpty accepts null here without throwing.
                If String.IsNullOrEmpty(varBeneBankBIC) AndAlso String.IsNullOrEmpty(varBeneBankNCC) _
                    AndAlso String.IsNullOrEmpty(varBeneBankName) AndAlso String.IsNullOrEmpty(varBeneBankCity) _
                    AndAlso String.IsNullOrEmpty(varBeneBankCountry) Then ''If anyone of the value is available, stop the process
                    ErrMesg = ErrMesg & "BeneBankFieldsMandatory"
                End If
            End If

        End If

        ''Scenario3: Mandatories
        If (DOMESTIC AndAlso (INDIA OrElse PHILIPPINES OrElse MALAYSIA OrElse SINGAPORE OrElse MYANMAR OrElse MYANMAR)) OrElse (BOOK_TRANSFER AndAlso Not VIETNAM) Then

            '' UD free format: 'AU2B-T010/AU2B-T013/AU2B-T027/TH2B-T010/TH2B-T014/TH2B-T028/ST2A-T010/ST2A-T013/ST2A-T027'
            If String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then
                ' Same BIC-or-details rule as scenario 1, but city is not required: with no BIC,
                ' name and country must both be present.
                If String.IsNullOrEmpty(varBeneBankName) OrElse String.IsNullOrEmpty(varBeneBankCountry) Then
                    ErrMesg = ErrMesg & "DTBeneBankSWIFTOrOtherValueNULL" ''If BIC code is filled, No need to validate other fields (RC149582)
                End If
            End If

            '' UD free format: 'VN2B-T027/PH2B-T010'/'FORMAT-> SG2B-T010/SG2B-T013/SG2B-T027'
            ''The total count of 'Bene Bank Name' + 'Bene Bank Address' + 'Bene Bank City' + 'Bene Bank Country' + 'Bene Bank Postcode' + 'Bene Bank Sub Dept' + 'Bene Bank Dept' + 'Bene Bank Town' + 'Bene Bank District' + 'Bene Bank Sub Division ' should be not more than 140 characters 

            If varBeneBankName.Length + SpaceCheck(varBeneBankName) + varBeneBankAddress.Length +
                SpaceCheck(varBeneBankAddress) + varBeneBankCity.Length +
                SpaceCheck(varBeneBankCity) + varBeneBankCountry.Length +
                SpaceCheck(varBeneBankCountry) + varBeneBankPostcode.Length +
                SpaceCheck(varBeneBankPostcode) + varBeneBankSubDept.Length +
                SpaceCheck(varBeneBankSubDept) + varBeneBankDept.Length +
                SpaceCheck(varBeneBankDept) + varBeneBankTown.Length +
                SpaceCheck(varBeneBankTown) + varBeneBankDist.Length +
                SpaceCheck(varBeneBankDist) + varBeneBankCountrySubDiv.Length > 140 Then
                ' The limit counts each field's length plus one separator for every non-empty
                ' field except country sub-division, which adds only its length. Example: name
                ' "ABC BANK" (8) and city "MANILA" (6), rest empty, gives 8+1+6+1 = 16.
                ErrMesg = ErrMesg & "allBeneBankFieldsLengthExceeds"
            End If

        End If

        ''Scenario4: Mandatories
        ''Bene bank BIC/Bene bank name/bene bank country only for VN2B Domestic AND Book Transfer

        If VIETNAM Then

            ' Vietnam book transfers are kept out of scenario 3 by Not VIETNAM and handled here
            ' with a stricter combined limit of 120 instead of 140.
            If DOMESTIC OrElse BOOK_TRANSFER Then

                ''UD free format: 'VN2B-T010/VN2B-T013/VN2B-T028'/'FORMAT-> VN2B-T010/VN2B-T014/VN2B-T027'
                If String.IsNullOrEmpty(varBeneBankBIC.Trim()) Then
                    If String.IsNullOrEmpty(varBeneBankName) OrElse String.IsNullOrEmpty(varBeneBankCountry) Then
                        ErrMesg = ErrMesg & "DTBeneBankSWIFTOrOtherValueNULL" ''If BIC code is filled, No need to validate other fields (RC149582)
                    End If
                End If

                ''UD free format: 'VN2B/VN2A -> VNDTBT-T141, VNDTBT-T142, VNDTBT-T143, VNDTBT-T144/VNDTBT-T145/VNDTBT-T017/VNDTBT-T018/VNDTBT-T019'   
                If varBeneBankName.Length + SpaceCheck(varBeneBankName) + varBeneBankAddress.Length +
                        SpaceCheck(varBeneBankAddress) + varBeneBankCity.Length +
                        SpaceCheck(varBeneBankCity) + varBeneBankCountry.Length +
                        SpaceCheck(varBeneBankCountry) + varBeneBankPostcode.Length +
                        SpaceCheck(varBeneBankPostcode) + varBeneBankSubDept.Length +
                        SpaceCheck(varBeneBankSubDept) + varBeneBankDept.Length +
                        SpaceCheck(varBeneBankDept) + varBeneBankTown.Length +
                        SpaceCheck(varBeneBankTown) + varBeneBankDist.Length +
                        SpaceCheck(varBeneBankDist) + varBeneBankCountrySubDiv.Length > 120 Then
                    ' Uses the same length formula as scenario 3, so a total of 121 fails here
                    ' though it would pass the 140 limit.
                    ErrMesg = ErrMesg & "VNDTBTBeneBankFieldsLengthExceeds"
                End If

            End If

        End If

        ' Also empty when the country or payment type matched no scenario at all.
        Return ErrMesg

    End Function


    '' FOR VALIDATION SHOULD BE ON CHARACTER COUNT
    Public Function SpaceCheck(ByVal FieldName As String)

        ' Returns 1 for a non-empty string and 0 for an empty one. This is the allowance for one
        ' separator character after that field in the combined length sums.
        If FieldName.Length > 0 Then
            Return 1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns beneficiary error codes for one record. Unlike the bank check, the scenarios form
    ''' one If/ElseIf chain, so only the first matching block runs. Codes are prefixed with a space,
    ''' except BeneNameExceed. varBeneName is ByRef, so the value it holds on return is written back
    ''' to the caller's variable.
    ''' </summary>
    Public Function BeneficiaryNameAddress(ByVal varCountry As String, ByVal varPaymentType As String, ByRef varBeneName As String, ByVal varBeneAddress As String, ByVal varBeneCity As String, ByVal varBeneCountry As String, ByVal varBenePostCode As String, ByVal varBeneSubDept As String, ByVal varBeneDept As String, ByVal varBeneTown As String, ByVal varBeneDist As String, ByVal varBeneCountrySubDiv As String)

        ' VNFieldLength is the target name width for Vietnam. PHSGFieldLength (70) is also
        ' Vietnam's address limit, and PHSGFieldsCharCount (140) limits name plus address in the
        ' second branch.
        Dim VNFieldLength As Integer = 70
        Dim PHSGFieldLength As Integer = 70
        Dim PHSGFieldsCharCount As Integer = 140

        Dim ErrMesg As String = String.Empty

        Dim DOMESTIC As Boolean = False
        Dim BOOK_TRANSFER As Boolean = False
        Dim INTERNATIONAL As Boolean = False
        Dim VIETNAM As Boolean = False
        Dim PHILIPPINES As Boolean = False
        Dim SINGAPORE As Boolean = False
        Dim MYANMAR As Boolean = False
        Dim MALAYSIA As Boolean = False
        Dim NEW_ZEALAND As Boolean = False
        Dim THAILAND As Boolean = False
        Dim AUSTRALIA As Boolean = False
        Dim INDIA As Boolean = False

        If varPaymentType.ToString().ToUpper() = "DOMESTIC" Then
            DOMESTIC = True
        End If

        If varPaymentType.ToString().ToUpper() = "BOOK TRANSFER" Then
            BOOK_TRANSFER = True
        End If

        If varPaymentType.ToString().ToUpper() = "INTERNATIONAL" Then
            INTERNATIONAL = True
        End If

        If varCountry.Equals("VIETNAM") Then
            VIETNAM = True
        End If

        If varCountry.Equals("PHILIPPINES") Then
            PHILIPPINES = True
        End If

        If varCountry.Equals("SINGAPORE") Then
            SINGAPORE = True
        End If

        If varCountry.Equals("MYANMAR") Then
            MYANMAR = True
        End If

        If varCountry.Equals("MALAYSIA") Then
            SINGAPORE = True
        End If

        If varCountry.Equals("NEW ZEALAND") Then
            NEW_ZEALAND = True
        End If

        If varCountry.Equals("THAILAND") Then
            THAILAND = True
        End If

        If varCountry.Equals("AUSTRALIA") Then
            AUSTRALIA = True
        End If

        ' Only the exact text INDIA sets the flag here; REPUBLIC OF INDIA, accepted by the bank
        ' check, matches no scenario in this function.
        If varCountry.Equals("INDIA") Then
            INDIA = True
        End If

        ''Scenario1: Mandatories
        If VIETNAM AndAlso (DOMESTIC OrElse BOOK_TRANSFER) Then

            ''UD free format: 'CB2B-T004(36)/CB2B-T027'
            If varBeneName.Length < VNFieldLength Then

                ' Names shorter than 70 go to PadTrailingSpaces with width 70. A name of exactly
                ' 70 takes neither branch and passes.
                PadTrailingSpaces(varBeneName, VNFieldLength)

            ElseIf varBeneName.Length > VNFieldLength Then

                ErrMesg = ErrMesg & "BeneNameExceed"

            End If

            ' The name is left out of this sum. Each other filled field adds its length plus one,
            ' sub-division adds length only, and the total must stay within 70. Example: address
            ' of 60 characters and city of 9 gives 60+1+9+1 = 71, which fails.
            If varBeneAddress.Length + SpaceCheck(varBeneAddress) +
                varBeneCity.Length + SpaceCheck(varBeneCity) +
                varBeneCountry.Length + SpaceCheck(varBeneCountry) +
                varBenePostCode.Length + SpaceCheck(varBenePostCode) +
                varBeneSubDept.Length + SpaceCheck(varBeneSubDept) +
                varBeneDept.Length + SpaceCheck(varBeneDept) +
                varBeneTown.Length + SpaceCheck(varBeneTown) +
                varBeneDist.Length + SpaceCheck(varBeneDist) +
                varBeneCountrySubDiv.Length > PHSGFieldLength Then

                ErrMesg = ErrMesg & " BeneVNFieldsExceed"

            End If

        ElseIf ((PHILIPPINES OrElse SINGAPORE OrElse MYANMAR OrElse MALAYSIA) AndAlso (DOMESTIC OrElse BOOK_TRANSFER)) OrElse
            ((NEW_ZEALAND OrElse THAILAND OrElse AUSTRALIA OrElse MALAYSIA OrElse INDIA) AndAlso BOOK_TRANSFER) Then

            ' Covers domestic and book transfers for Philippines, Singapore, Myanmar and Malaysia
            ' (via the SINGAPORE flag), plus book transfers for New Zealand, Thailand, Australia
            ' and India. Here the name is inside the 140-character sum, and an empty name is also
            ' reported separately.
            If varBeneName.Length + SpaceCheck(varBeneName) +
                varBeneCountry.Length + SpaceCheck(varBeneCountry) +
                varBeneAddress.Length + SpaceCheck(varBeneAddress) +
                varBeneCity.Length + SpaceCheck(varBeneCity) +
                varBenePostCode.Length + SpaceCheck(varBenePostCode) +
                varBeneSubDept.Length + SpaceCheck(varBeneSubDept) +
                varBeneDept.Length + SpaceCheck(varBeneDept) +
                varBeneTown.Length + SpaceCheck(varBeneTown) +
                varBeneDist.Length + SpaceCheck(varBeneDist) +
                varBeneCountrySubDiv.Length > PHSGFieldsCharCount Then
                ErrMesg = ErrMesg & " BenePHSGFieldsExceed"
            End If

            If String.IsNullOrEmpty(varBeneName) Then
                ErrMesg = ErrMesg & " BeneNameEmpty"
            End If

        ElseIf ((VIETNAM OrElse PHILIPPINES OrElse SINGAPORE OrElse MYANMAR OrElse MALAYSIA OrElse INDIA) AndAlso INTERNATIONAL) OrElse
            ((NEW_ZEALAND OrElse THAILAND OrElse AUSTRALIA OrElse MALAYSIA) AndAlso (DOMESTIC OrElse INTERNATIONAL)) Then

            ''UD free format: 'CB2B-T004(36)/CB2B-T027/SG2A-T027/MY2B-T026/NZ2B-T027'
            If String.IsNullOrEmpty(varBeneName) OrElse
                String.IsNullOrEmpty(varBeneCity) OrElse
                String.IsNullOrEmpty(varBeneCountry) Then

                ' Reached for international payments from Vietnam, Philippines, Singapore,
                ' Malaysia, Myanmar and India, and for domestic or international ones from New
                ' Zealand, Thailand and Australia. Name, city and country must each be non-empty;
                ' no length is checked.
                ErrMesg = ErrMesg & " BeneNameCityCountryEmpty"

            End If

        End If


        ' Empty both when no branch matched and when the matched branch passed, so the result
        ' alone does not tell these apart.
        Return ErrMesg

    End Function

#End Region

End Class
