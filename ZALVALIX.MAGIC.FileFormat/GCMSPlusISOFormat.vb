' Prepares payment rows in the preview table for the GCMSPlusISO output. It supplies the field
' lists the base file format consults (editable, group-by, reference, auto-trimmable and amount
' fields), stamps the value date, and normalises each row in place. GenerateOutputFormat and
' GenerateOutputFormat1 run the same per-row sequence: strip a leading ':' or '-', derive Exchange
' Method from the settlement account, Currency, Option 8 and the country in
' HelperModule.GCMSPLUSISOCOUNTRY, clear the forward contract when it is not needed, rescale and
' format Amount by currency, and turn commas into semicolons. The second variant also empties
' Option 8 after using it. The Shared fields, such as SplitFile, isPreview and
' UnacceptedCharacters, live at class level, so every instance sees the same values.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text
Imports ZALVALIX.MAGIC.MasterTemplate

Partial Public Class GCMSPlusISOFormat
    Inherits BaseFileFormat
    Private MandatoryFields() As String = {"Settlement Account No. Other Identification", "Value Date", "Payment Type", "Currency", "Amount", "Amount", "Beneficiary Account No.", "Beneficiary Name", "Bank Charges", "Beneficiary Bank Country", "Beneficiary Country"}

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    Private Shared _amountFieldName As String = "Amount"
    ''' <summary>
    ''' EditableFields returns this array itself rather than a copy, so changing an element through
    ''' that property changes it for every caller in the process.
    ''' </summary>
    Private Shared _editableFields() As String = {"Settlement Account No. Other Identification", "Value Date", "End to End Identification", "Payment Type", "Currency", "Amount", "Exchange Method", "Forward Contract No.", "Intermediary Bank Name", "Intermediary Bank Address / Street Name", "Intermediary Bank Post Code", "Beneficiary Bank Name", "Beneficiary Bank Post Code", "Beneficiary Account No.", "Beneficiary Bank Address / Street Name", "Message To Beneficiary", "Purpose of Remittance (Contents)", "Purpose of Remittance (ISO Code)", "Bank Charges", "Charge Account IBAN", "Urgent", "Option 1", "Option 2", "Option 3", "Option 4 (LEI)", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10", "Beneficiary Country"}
    Private Shared _validgroupbyFields As String() = {"Settlement Account No. Other Identification", "Value Date", "End to End Identification", "Payment Type", "Currency", "Exchange Method", "Forward Contract No.", "Bank Charges", "Beneficiary Account No.", "Beneficiary Bank BIC", "Beneficiary Bank Name", "Intermediary Bank BIC", "Intermediary Bank Name", "Message To Beneficiary", "Consolidate Field"}
    Private Shared _validreferenceFields As String() = {"Value Date", "End to End Identification", "Message To Beneficiary", "Advice Contents"}
    Private Shared _autoTrimmableFields As String() = {"End to End Identification", "Intermediary Bank Name", "Intermediary Bank Address / Street Name", "Message To Beneficiary", "Purpose of Remittance (Contents)", "Purpose of Remittance (ISO Code)", "IBAN Flag", "Option 1", "Option 2", "Option 3", "Option 4 (LEI)", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10"}
    Private Shared _splitFile As Boolean = False
    Private _objDataModel As ZALVALIX.MAGIC.CommonTemplate.EditableSetting
    Private Shared isPreview As Boolean = True
    Private Shared UnacceptedCharacters As String()
    Private Shared AcceptedCharacters As String()
    Private Shared isUnacceptedChar As Boolean = False
    Private Shared lenSWIFTBIC As Int16 = 0

    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "GCMSPlusISO"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferenceFields
        End Get
    End Property

    ''' <summary>
    ''' Backed by a Shared field, so setting it through any code path changes the flag for all uses
    ''' of GCMSPlusISOFormat, not just one instance.
    ''' </summary>
    Public Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same text as FileFormatName, so callers can get the format name without an
    ''' instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "GCMSPlusISO"
    End Function

    ''' <summary>
    ''' Writes the single ValueDate into every preview row as text, formatted with the bank field's
    ''' configured date pattern.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ' The configured pattern uses upper-case day and year letters, which .NET reads
                ' differently, so they are lowered. For example, "DD/MM/YYYY" becomes
                ' "dd/MM/yyyy", and month "MM" is left alone. enUSCulture fixes the separators and
                ' digits regardless of machine settings.
                dr("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure, such as a missing "Value Date" bank field, surfaces as a MagicException
            ' carrying only the original message.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Normalises each preview row in place, in a fixed order. Exchange Method must be settled
    ''' before Forward Contract No. is cleared, and Amount is rescaled before it is formatted.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        ' Starts at -1 and is incremented first in the loop, so the first row is 0 and error
        ' messages report rowIdx + 1, which is 1-based.
        Dim rowIdx As Integer = -1
        isPreview = True
        ' Rebuilt from the comma-separated ListOfLatinChar on every run, because the field is
        ' Shared and may have been set by an earlier run.
        UnacceptedCharacters = ListOfLatinChar.Split(","c)
        Try
            For Each poRow As DataRow In _PreviewTable.Rows

                rowIdx += 1
                'Remove ':' or '-' as 1st character from End To End Identification
                If (poRow("End to End Identification").ToString() <> "" AndAlso (poRow("End to End Identification").ToString.StartsWith(":") Or poRow("End to End Identification").ToString.StartsWith("-"))) Then
                    ' The first character is replaced by a space instead of being removed, so the
                    ' length stays the same; "-ABC" becomes " ABC".
                    poRow("End to End Identification") = " " & poRow("End to End Identification").ToString.Substring(1)
                End If

                If Not HelperModule.GCMSPLUSISOCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then
                    ' This is true only when the account does not end with the currency code and
                    ' is shorter than 9 characters.
                    If Not poRow("Settlement Account No. Other Identification").ToString().EndsWith(poRow("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) AndAlso poRow("Settlement Account No. Other Identification").ToString().Length < 9 Then
                        ' Only India sets a value in this case. For any other country the row
                        ' keeps whatever Exchange Method it was loaded with.
                        If HelperModule.GCMSPLUSISOCOUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase) Or HelperModule.GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                            ' An Option 8 equal to the payment currency, ignoring case, means no
                            ' conversion is needed, so the method is left blank.
                            If poRow("Option 8").ToString().Equals(poRow("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                poRow("Exchange Method") = ""
                            Else
                                ' With no forward contract the conversion is SPOT; with one it is
                                ' AGRD.
                                poRow("Exchange Method") = IIf(poRow("Forward Contract No.").ToString().Trim() = "", "SPOT", "AGRD")
                            End If
                        End If
                    Else
                        ' The account here either ends with the currency, which short-circuits
                        ' OrElse, or is at least 9 characters long. So characters 5 to 7 always
                        ' exist for Substring(4, 3). For example, account "ABCDUSD0001" with
                        ' Currency "usd" matches and gives a blank method.
                        If poRow("Settlement Account No. Other Identification").ToString().EndsWith(poRow("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) OrElse poRow("Settlement Account No. Other Identification").ToString().Substring(4, 3).ToUpper.Equals(poRow("Currency").ToString.ToUpper) Then
                            poRow("Exchange Method") = ""
                        Else
                            poRow("Exchange Method") = IIf(poRow("Forward Contract No.").ToString() = "", "SPOT", "AGRD")
                        End If
                    End If
                Else
                    ' For Myanmar the account is not inspected; only Option 8 against Currency
                    ' decides.
                    If poRow("Option 8").ToString.Equals(poRow("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        poRow("Exchange Method") = ""
                    Else
                        poRow("Exchange Method") = IIf(poRow("Forward Contract No.").ToString().Trim() = "", "SPOT", "AGRD")
                    End If
                End If

                ' The comparison ignores case, so the "SPOT" set above matches "Spot" here and the
                ' contract number is dropped. Only an AGRD row keeps it.
                If poRow("Exchange Method").ToString() = "" Or poRow("Exchange Method").ToString().Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                    poRow("Forward Contract No.") = ""
                End If


                ' An empty Amount is left as it is; any other text must parse as a decimal or a
                ' FormatException is reported below.
                If poRow("Amount").ToString() <> String.Empty Then
                    If Not _DataModel.IsAmountInDollars Then
                        ' Amounts held in cents are scaled down by 100, so "12345" becomes 123.45
                        ' before formatting.
                        poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()) / 100
                    End If

                    ' The number of decimals follows the currency: 3 for the first group, none for
                    ' the second and 2 otherwise. So 123.45 becomes "123.450", "123" or "123.45",
                    ' with no thousands separators.
                    Select Case poRow("Currency").ToString().ToUpper()
                        Case "TND", "KWD", "BHD", "OMR"
                            poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()).ToString("###########0.000")

                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()).ToString("###########0")

                        Case Else 'Others
                            poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()).ToString("###########0.00")

                    End Select

                End If

                'Remove ':' or '-' as 1st character from Beneficiary Account No.
                If (poRow("Beneficiary Account No.").ToString() <> "" AndAlso (poRow("Beneficiary Account No.").ToString.StartsWith(":") Or poRow("Beneficiary Account No.").ToString.StartsWith("-"))) Then
                    poRow("Beneficiary Account No.") = " " & poRow("Beneficiary Account No.").ToString.Substring(1)
                End If

                'replace "," in Email Address and Option 9 with ";"
                If poRow("Email Address").ToString().Contains(",") Then
                    poRow("Email Address") = poRow("Email Address").ToString().Replace(",", ";")
                End If

                If poRow("Option 9").ToString().Contains(",") Then
                    poRow("Option 9") = poRow("Option 9").ToString().Replace(",", ";")
                End If

            Next

        Catch aex As ArithmeticException
            ' ArithmeticException also covers the OverflowException that Convert.ToDecimal raises
            ' for a number too large for Decimal; the message gives the 1-based record number and
            ' the Amount field.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", rowIdx + 1, "Amount"))

        Catch fex As FormatException
            ' Raised when the Amount text is not a number, for example "12a", in the conversion
            ' above.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", rowIdx + 1, "Amount"))
        Catch ex As Exception
            ' Every other failure, such as a column missing from the preview table, is rethrown as
            ' a plain Exception with a prefixed message.
            Throw New Exception("Error on generating records : " & ex.Message.ToString())

        End Try
    End Sub
    ''' <summary>
    ''' Performs the same row normalisation as GenerateOutputFormat, except that Option 8 is emptied
    ''' after Exchange Method has been derived from it.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim rowIdx As Integer = -1
        isPreview = True
        UnacceptedCharacters = ListOfLatinChar.Split(","c)
        Try
            For Each poRow As DataRow In _PreviewTable.Rows

                rowIdx += 1
                'Remove ':' or '-' as 1st character from End To End Identification
                If (poRow("End to End Identification").ToString() <> "" AndAlso (poRow("End to End Identification").ToString.StartsWith(":") Or poRow("End to End Identification").ToString.StartsWith("-"))) Then
                    poRow("End to End Identification") = " " & poRow("End to End Identification").ToString.Substring(1)
                End If

                If Not HelperModule.GCMSPLUSISOCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then

                    If Not poRow("Settlement Account No. Other Identification").ToString().EndsWith(poRow("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) AndAlso poRow("Settlement Account No. Other Identification").ToString().Length < 9 Then
                        If HelperModule.GCMSPLUSISOCOUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase) Or HelperModule.GCMSPLUSISOCOUNTRY.Equals("REPUBLIC OF INDIA") Then
                            If poRow("Option 8").ToString().Equals(poRow("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                poRow("Exchange Method") = ""
                            Else
                                poRow("Exchange Method") = IIf(poRow("Forward Contract No.").ToString().Trim() = "", "SPOT", "AGRD")
                            End If
                        End If
                    Else

                        ' The same length reasoning applies here: the account is either shorter
                        ' than 9 characters and ends with the currency, or is at least 9
                        ' characters, so Substring(4, 3) has its characters.
                        If poRow("Settlement Account No. Other Identification").ToString().EndsWith(poRow("Currency").ToString(), StringComparison.CurrentCultureIgnoreCase) OrElse poRow("Settlement Account No. Other Identification").ToString().Substring(4, 3).ToUpper.Equals(poRow("Currency").ToString.ToUpper) Then
                            poRow("Exchange Method") = ""
                        Else
                            poRow("Exchange Method") = IIf(poRow("Forward Contract No.").ToString() = "", "SPOT", "AGRD")

                        End If
                    End If

                Else
                    If poRow("Option 8").ToString.Equals(poRow("Currency").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        poRow("Exchange Method") = ""
                    Else
                        poRow("Exchange Method") = IIf(poRow("Forward Contract No.").ToString().Trim() = "", "SPOT", "AGRD")
                    End If

                End If
                If poRow("Exchange Method").ToString() = "" Or poRow("Exchange Method").ToString().Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                    poRow("Forward Contract No.") = ""
                End If

                ' This must stay after the Exchange Method logic above. Clearing it earlier would
                ' make India and Myanmar rows compare an empty Option 8 with Currency and always
                ' choose SPOT or AGRD.
                If Not String.IsNullOrEmpty(poRow("Option 8").ToString) Then
                    poRow("Option 8") = ""
                End If

                ' Amount scaling and formatting match GenerateOutputFormat; for example, "500" in
                ' cents with Currency "JPY" becomes 5 and then "5".
                If poRow("Amount").ToString() <> String.Empty Then
                    If Not _DataModel.IsAmountInDollars Then
                        poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()) / 100
                    End If

                    Select Case poRow("Currency").ToString().ToUpper()
                        Case "TND", "KWD", "BHD", "OMR"
                            poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()).ToString("###########0.000")

                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()).ToString("###########0")

                        Case Else 'Others
                            poRow("Amount") = Convert.ToDecimal(poRow("Amount").ToString()).ToString("###########0.00")

                    End Select

                End If

                'Remove ':' or '-' as 1st character from Beneficiary Account No.
                If (poRow("Beneficiary Account No.").ToString() <> "" AndAlso (poRow("Beneficiary Account No.").ToString.StartsWith(":") Or poRow("Beneficiary Account No.").ToString.StartsWith("-"))) Then
                    poRow("Beneficiary Account No.") = " " & poRow("Beneficiary Account No.").ToString.Substring(1)
                End If

                'replace "," in Email Address and Option 9 with ";"
                If poRow("Email Address").ToString().Contains(",") Then
                    poRow("Email Address") = poRow("Email Address").ToString().Replace(",", ";")
                End If

                ' Option 9 gets the same comma-to-semicolon treatment as Email Address.
                If poRow("Option 9").ToString().Contains(",") Then
                    poRow("Option 9") = poRow("Option 9").ToString().Replace(",", ";")
                End If

            Next

        Catch aex As ArithmeticException
            ' The error mapping is identical to GenerateOutputFormat, so both variants report
            ' failures the same way.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", rowIdx + 1, "Amount"))

        Catch fex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", rowIdx + 1, "Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString())

        End Try
    End Sub

End Class
