' Formats the beneficiary bank block and the beneficiary name/address block of a GCMS Plus payment
' record into fixed-width text, returned through a ByRef argument. Each method reads its field's
' separator from TblBankFields, using a space when none is set. It then picks a layout from
' HelperModule.GCMSPLUSCOUNTRY and the payment type. India (bank block only) and Vietnam domestic
' or book-transfer payments return early; every other case uses a 35-character name part, a
' 70-character address part and the country appended last. Over-long text is cut to the field
' widths only when IsAccepted is true.
Imports System.IO
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.Common.LogSystem
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat

#Region "Beneficiary Name/Address- India Local (Transaction file for ZALVALIX CLI Payments)created on 28 Sep 2010"
    ''' <summary>
    ''' Only BeneBankBranchAddress is ByRef. Changes to BankName and BankAddress stay local to this
    ''' call. When nothing usable is supplied, the caller's incoming value is kept or extended
    ''' rather than cleared.
    ''' </summary>
    Public Sub BeneficiaryBankBranchAddress(ByRef BeneBankBranchAddress As String, ByVal BankName As String, ByVal BankAddress As String, ByVal BankCountry As String, ByVal BeneSWIFTBIC As String, ByVal PaymentType As String, ByVal IsAccepted As Boolean, ByVal IBANFlag As Integer)

        Dim strBeneBankBranchAddress As String
        Dim count As Integer
        Dim IsCombine As Boolean = False
        Dim lengthname As Integer = 35
        Dim lengthAddress As Integer = 70

        ' The separator goes between the name part and the address part. A missing or empty
        ' MapSeparator becomes a single space, so concatenations below never add an empty
        ' separator.
        Dim map As Object = TblBankFields("Beneficiary Bank/Branch/Address").MapSeparator
        map = IIf(String.IsNullOrEmpty(map), " ", map)

        If HelperModule.GCMSPLUSCOUNTRY.Equals("INDIA") Then
            If PaymentType.ToString.ToUpper = "DOMESTIC" OrElse PaymentType.ToString.ToUpper = "BOOK TRANSFER" Then
                strBeneBankBranchAddress = ""
                If BankName.ToString <> "" OrElse BankAddress.ToString <> "" Then
                    ' Blank parts become a single space so both slashes stay in place, e.g. name
                    ' "ABC" with an empty address gives "/ABC/ ". The 105-character cut applies
                    ' only to accepted records.
                    strBeneBankBranchAddress = "/" + IIf(BankName.ToString.Trim = "", " ", BankName.ToString.Trim) + "/" + IIf(BankAddress.ToString.Trim = "", " ", BankAddress.ToString.Trim)
                    If strBeneBankBranchAddress.Length > 105 And IsAccepted Then
                        strBeneBankBranchAddress = strBeneBankBranchAddress.Substring(0, 105)
                    End If
                End If

                ' The BIC is put in front of the slash-delimited text with no space. If there is
                ' no name or address, the BIC alone is used.
                If strBeneBankBranchAddress.Trim = "" And BeneSWIFTBIC.ToString.Trim <> "" Then
                    strBeneBankBranchAddress = BeneSWIFTBIC.ToString.Trim()
                ElseIf BeneSWIFTBIC.ToString.Trim <> "" Then
                    strBeneBankBranchAddress = BeneSWIFTBIC.ToString.Trim() + strBeneBankBranchAddress
                End If
                ' If both the bank text and the BIC are blank, the trimmed value passed in by the
                ' caller is kept.
                BeneBankBranchAddress = IIf(strBeneBankBranchAddress.Trim <> "", strBeneBankBranchAddress, BeneBankBranchAddress.ToString.Trim)
                Exit Sub
            End If
        End If

        If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
            Dim tmp As String
            Dim index As Integer
            If PaymentType.ToString.ToUpper = "DOMESTIC" OrElse PaymentType.ToString.ToUpper = "BOOK TRANSFER" Then

                If BankName.ToString.TrimEnd.Length >= 35 Then
                    tmp = BankName.ToString.TrimEnd
                    If Not tmp(34) = " " Then
                        index = tmp.Substring(0, 34).LastIndexOf(" ")
                        tmp = BankName.ToString.Substring(index + 1)
                        BankName = BankName.ToString.Substring(0, index + 1)
                        BankName += tmp
                    End If
                End If

                If BankName.ToString.Length >= 70 Then
                    tmp = BankName.ToString
                    If Not tmp(69) = " " Then
                        index = tmp.Substring(0, 69).LastIndexOf(" ")
                        tmp = BankName.ToString.Substring(index + 1)
                        BankName = BankName.ToString.Substring(0, index + 1)
                        BankName += tmp
                    End If
                End If

                ' The name is padded to 69 columns and the separator is added after it, so the
                ' address starts after at least 70 columns.
                If BankName.ToString.Length < 70 Then
                    PadTrailingSpaces(BankName, 69)
                    BankName += map
                ElseIf BankName.ToString.Length >= 70 Then
                    BankName += map
                End If

                ' The address fills the columns left up to 105. For a 70-column name, a short
                ' address is padded to 35. A long accepted one is cut to 34 characters plus a
                ' space.
                If BankAddress.ToString.Length < (105 - BankName.ToString.Length) Then
                    PadTrailingSpaces(BankAddress, 105 - BankName.ToString.Length)
                Else
                    If IsAccepted Then
                        BankAddress = BankAddress.ToString.Substring(0, (104 - BankName.ToString.Length))
                        BankAddress += " "
                    End If
                End If
                ' The country is appended with no separator of its own.
                BeneBankBranchAddress = BankName.ToString + BankAddress + BankCountry.ToString
                Exit Sub
            End If
        End If

        ' The original bank name is kept here so the blank check below is not affected by the BIC
        ' prefix added next.
        strBeneBankBranchAddress = BankName.ToString
        ' For every country except Myanmar, a present BIC is put in front of the name whenever any
        ' bank detail exists.
        If Not HelperModule.GCMSPLUSCOUNTRY.Equals("MYANMAR", StringComparison.InvariantCultureIgnoreCase) Then
            If BeneSWIFTBIC.ToString.Trim <> "" Then
                If BankName.ToString <> "" OrElse BankAddress.ToString <> "" OrElse BankCountry.ToString <> "" Then
                    BankName = BeneSWIFTBIC.ToString + " " + BankName.ToString
                End If
            End If
        End If
        ' A missing name, address or country marks the record for the "A:" + BIC form instead of
        ' the full address block.
        If strBeneBankBranchAddress.ToString.Trim = "" OrElse BankAddress.ToString.Trim = "" OrElse BankCountry.ToString.Trim = "" Then
            IsCombine = True
        End If

        ' With a BIC and incomplete details, the whole field becomes "A:" followed by the BIC. The
        ' padded name/address layout is skipped.
        If BeneSWIFTBIC.ToString <> "" AndAlso IsCombine <> False Then
            BeneBankBranchAddress = "A:" + BeneSWIFTBIC.ToString
        ElseIf BankName.ToString <> "" OrElse BankAddress.ToString <> "" OrElse BankCountry.ToString <> "" Then
            ' A short name is padded to 34 columns. It is followed by the separator when an
            ' address follows, or by a space otherwise, so the name part fills 35 columns.
            If BankName.ToString.Length < 35 Then
                PadTrailingSpaces(BankName, lengthname - 1)
                If BankAddress.ToString.Trim <> "" Then
                    BankName = BankName + map
                Else
                    BankName = BankName + " "
                End If
            Else
                Dim tempname As String
                tempname = BankName.ToString.Substring(0, 35)
                If Not tempname.ToString.Substring(34, 1).Equals(" ") Then
                    ' The split is made at the last space within the first 35 characters. The name
                    ' keeps the words before it, padded to 35, and the cut-off words move to the
                    ' front of the address after the separator. If there is no space, the whole
                    ' name moves to the address.
                    count = tempname.LastIndexOf(" ")
                    tempname = BankName.ToString.Substring(count + 1)
                    BankName = BankName.ToString.Substring(0, count + 1)
                    PadTrailingSpaces(BankName, 35)
                    BankAddress = tempname + map + BankAddress
                Else
                    BankAddress = BankName.ToString.Substring(35) + map + BankAddress
                    BankName = BankName.ToString.Substring(0, 35)
                End If
            End If
            ' The address part, including any words carried over from the name, is padded to 70.
            ' Longer text is cut to 70 only for accepted records.
            If BankAddress.ToString.Length < lengthAddress Then
                PadTrailingSpaces(BankAddress, lengthAddress)
            Else
                If IsAccepted = True Then
                    BankAddress = BankAddress.ToString.Substring(0, lengthAddress)
                End If
            End If

            BeneBankBranchAddress = BankName.ToString + BankAddress.ToString + BankCountry.ToString
        Else
            ' With no bank details, an existing caller value gets the BIC in front, unless it
            ' already has the "A:" form.
            If BeneBankBranchAddress.ToString <> "" Then
                If BeneSWIFTBIC.ToString <> "" AndAlso Not BeneBankBranchAddress.StartsWith("A:", StringComparison.Ordinal) Then
                    BeneBankBranchAddress = BeneSWIFTBIC.ToString + " " + BeneBankBranchAddress.ToString
                Else
                    BeneBankBranchAddress = BeneBankBranchAddress.ToString
                End If
            Else
                If Not BeneSWIFTBIC.ToString = "" Then
                    BeneBankBranchAddress = "A:" + BeneSWIFTBIC.ToString
                End If
            End If
        End If

        'For international payments with a SWIFT BIC, use "A:" + BIC
        If PaymentType.ToString.Trim.ToUpper = "INTERNATIONAL" Then
            ' For international payments with a BIC, an IBAN flag or incomplete details replaces
            ' everything built above with "A:" + BIC.
            If BeneSWIFTBIC.ToString <> "" Then
                If IBANFlag <> 0 Then
                    BeneBankBranchAddress = "A:" + BeneSWIFTBIC.ToString
                ElseIf IsCombine = True Then
                    BeneBankBranchAddress = "A:" + BeneSWIFTBIC.ToString
                End If
            End If
        End If
    End Sub
#End Region


#Region "Beneficiary Name/Address- India Local &International Payments"
    ''' <summary>
    ''' Builds the beneficiary name/address field into the ByRef BeneNameAddress. It uses the same
    ''' 35/70 name-and-address split as the bank block, with no BIC handling.
    ''' </summary>
    Public Sub BeneficiaryNameAddress(ByRef BeneNameAddress As String, ByVal BeneName As String, ByVal BeneAddress As String, ByVal BeneCountry As String, ByVal PaymentType As String, ByVal IsAccepted As Boolean)

        Dim Count As Integer
        Dim Lengh As Object = 105
        Dim Padspaces As Boolean = False
        Dim Space As String = ""
        Dim map As Object = TblBankFields("Beneficiary Name/Address").MapSeparator
        map = IIf(String.IsNullOrEmpty(map), " ", map)
        '''Change Vietnam format with separator
        If HelperModule.GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
            ' Vietnam domestic and book-transfer payments use a 104-character limit on name plus
            ' address. A space goes before the country.
            If PaymentType.ToString.ToUpper = "DOMESTIC" OrElse PaymentType.ToString.ToUpper = "BOOK TRANSFER" Then
                Lengh = 104
                Padspaces = True
                Space = " "
                ' The name is padded to 69 columns. The separator starts a non-empty address;
                ' otherwise a space is added after the name instead.
                If BeneName.ToString.Length < 70 Then
                    PadTrailingSpaces(BeneName, 69)
                End If
                If Not BeneAddress.ToString = "" Then
                    BeneAddress = map + BeneAddress
                Else
                    BeneName += " "
                End If
                ' An address of 35 characters or fewer, counting its leading separator, is padded
                ' to 35.
                If BeneAddress.ToString.Length <= 35 Then
                    If Padspaces = True Then
                        PadTrailingSpaces(BeneAddress, 35)
                    Else
                        PadTrailingSpaces(BeneAddress, Lengh - BeneName.Length)
                    End If
                End If

                ' Only accepted records are cut. For example, a 70-column name with a 40-character
                ' address is cut to 104, then followed by a space and the country.
                If IsAccepted Then
                    If (BeneName + BeneAddress).ToString.Length > Lengh Then
                        BeneNameAddress = (BeneName + BeneAddress).ToString.Substring(0, Lengh) + Space + BeneCountry.ToString
                    Else
                        BeneNameAddress = BeneName.ToString + BeneAddress.ToString + Space + BeneCountry.ToString
                    End If
                Else
                    BeneNameAddress = BeneName.ToString + BeneAddress.ToString + " " + BeneCountry.ToString
                End If
                Exit Sub
            End If
        End If

        ' Outside that Vietnam case, a short name is padded to 34 columns and then followed by the
        ' separator (if an address exists) or a space.
        If BeneName.ToString.Length < 35 Then
            PadTrailingSpaces(BeneName, 34)
            If Not BeneAddress = "" Then
                BeneName = BeneName + map
            Else
                BeneName = BeneName + " "
            End If
        Else
            Dim substring As String = BeneName.ToString.Substring(0, 35)
            If Not substring.Chars(34).Equals(" ") Then
                ' A long name is wrapped at its last space within the first 35 characters. The
                ' remainder goes in front of the address after the separator, and the kept words
                ' are padded to 35.
                Count = substring.LastIndexOf(" ")
                substring = BeneName.ToString.Substring(Count + 1)
                BeneName = BeneName.ToString.Substring(0, Count + 1)
                PadTrailingSpaces(BeneName, 35)
                BeneAddress = substring + map + BeneAddress
            Else
                BeneAddress = BeneName.ToString.Substring(35) + map + BeneAddress
                BeneName = BeneName.ToString.Substring(0, 35)
            End If
        End If
        ' The address is padded to 70. Longer text is cut to 70 only when IsAccepted is true.
        If BeneAddress.ToString.Length < 70 Then
            PadTrailingSpaces(BeneAddress, 70)

        Else
            If IsAccepted = True Then
                BeneAddress = BeneAddress.ToString.Substring(0, 70)
            End If
        End If
        ' Name, address and country are joined with no extra separators. An accepted record is
        ' therefore 105 columns plus the country.
        BeneNameAddress = BeneName.ToString + BeneAddress.ToString + BeneCountry.ToString
    End Sub
#End Region

End Class
