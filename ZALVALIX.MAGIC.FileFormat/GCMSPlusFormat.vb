' Prepares payment records in a preview table for GCMSPlus output, with per-country rules keyed on
' GCMSPLUSCOUNTRY. Shared field lists, exposed through overridden properties, name the mandatory,
' editable, group-by, reference and auto-trim columns. ApplyValueDate writes the formatted value
' date into every row. GenerateOutputFormat then walks each row in order: it derives Exchange
' Method, builds the intermediary and beneficiary blocks through helper methods, blanks "-" and
' ":" at fixed positions, and scales and formats the amount by currency. Myanmar records go to a
' separate routine. The flags, split setting and character lists are Shared, so every instance
' sees the same values.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text
Imports ZALVALIX.MAGIC.MasterTemplate

''' <summary>
''' Output format class for GCMSPlus file format
''' </summary>
Partial Public Class GCMSPlusFormat
    Inherits BaseFileFormat
    ''' <summary>
    ''' Fields a record must fill for this format. All eight also appear in the editable, group-by
    ''' and reference lists below.
    ''' </summary>
    Private MandatoryFields() As String = {"Settlement Account No", "Value Date", "Payment Type/Sector Selection", "Currency", "Remittance Amount", "Beneficiary Account No", "Beneficiary Name/Address", "Bank Charges"}
    ''' <summary>
    ''' Shared, so each GenerateOutputFormat call refills it from ListOfLatinChar and every instance
    ''' sees the latest contents.
    ''' </summary>
    Private Shared UnacceptedCharacters() As String
    Private Shared AcceptedCharacters() As String
    Private _objDataModel As EditableSetting

    ''' <summary>
    ''' Name of the amount field in output file
    ''' </summary>
    Private Shared _amountFieldName As String = "Remittance Amount"
    ''' <summary>
    ''' Points the base class at the same column that GenerateOutputFormat rescales and formats per
    ''' currency.
    ''' </summary>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Same order as the reference list plus "Bene Country"; the group-by list instead ends with
    ''' "Consolidate Field".
    ''' </summary>
    Private Shared _editableFields As String() = {"Settlement Account No", "Value Date", "Customer Reference", "Payment Type/Sector Selection", "Currency", "Remittance Amount", "Exchange Method", "Forward Contract Number", "Intermediary Bank/Branch/Address", "Intermediary Bank Master Code", "Beneficiary Bank/Branch/Address", "Beneficiary Bank Master Code", "Beneficiary Account No", "Beneficiary Name/Address", "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", "Bank Charges", "Charges Account Number", "IBAN Flag", "Option 1", "Option 2", "Option 3", "Option 4", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10", "Bene Country"}

    ''' <summary>
    ''' Obtains the fields that can be edited in Fields Customization screen.
    ''' </summary>
    ''' <returns>The list of editable fields.</returns>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Private Shared _validgroupbyFields As String() = {"Settlement Account No", "Value Date", "Customer Reference", "Payment Type/Sector Selection", "Currency", "Remittance Amount", "Exchange Method", "Forward Contract Number", "Intermediary Bank/Branch/Address", "Intermediary Bank Master Code", "Beneficiary Bank/Branch/Address", "Beneficiary Bank Master Code", "Beneficiary Account No", "Beneficiary Name/Address", "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", "Bank Charges", "Charges Account Number", "IBAN Flag", "Option 1", "Option 2", "Option 3", "Option 4", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10", "Consolidate Field"}
    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Private Shared _validreferenceFields As String() = {"Settlement Account No", "Value Date", "Customer Reference", "Payment Type/Sector Selection", "Currency", "Remittance Amount", "Exchange Method", "Forward Contract Number", "Intermediary Bank/Branch/Address", "Intermediary Bank Master Code", "Beneficiary Bank/Branch/Address", "Beneficiary Bank Master Code", "Beneficiary Account No", "Beneficiary Name/Address", "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", "Bank Charges", "Charges Account Number", "IBAN Flag", "Option 1", "Option 2", "Option 3", "Option 4", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10"}
    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferenceFields
        End Get
    End Property

    ''' <summary>
    ''' Holds only free-text columns. Account numbers, date, currency, amount, exchange method,
    ''' contract number and the charge fields are left off, so they stay out of auto-trimming.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = {"Customer Reference", "Intermediary Bank/Branch/Address", "Intermediary Bank Master Code", "Beneficiary Bank/Branch/Address", "Beneficiary Bank Master Code", "Beneficiary Name/Address", "Message To Beneficiary", "Purpose of Remittance", "Information To Remitting Bank", "IBAN Flag", _
        "Option 1", "Option 2", "Option 3", "Option 4", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10"}
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Obtains the name of this file format (GCMSPlus).
    ''' </summary>
    ''' <returns>the name of this file format</returns>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "GCMSPlus"
        End Get
    End Property

    ''' <summary>
    ''' Shared, so setting it through any instance changes the split behaviour for every
    ''' GCMSPlusFormat.
    ''' </summary>
    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' Value to determine whether to split the output file.
    ''' </summary>
    Public Shared Property SplitFile() As Boolean
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
        Get
            Return _splitFile
        End Get
    End Property

    ''' <summary>
    ''' Shared flags. GenerateOutputFormat resets isAccept to False and isPreview to True on each
    ''' call, and passes isAccept to each address-building helper.
    ''' </summary>
    Private Shared isAccept As Boolean = True
    Private Shared isPreview As Boolean = True
    Private Shared isUnacceptedChar As Boolean = False
    ''' <summary>
    ''' Shared SWIFT BIC length value, starting at zero.
    ''' </summary>
    Private Shared lenSWIFTBIC As Int16 = 0


    ''' <summary>
    ''' Returns the same text as FileFormatName but is Shared, so callers can get the format name
    ''' without an instance.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "GCMSPlus"
    End Function


    ''' <summary>
    ''' Apply the Value Date data on the output table with given format from the bank parameter screen
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each _DR As DataRow In _PreviewTable.Rows
                ' The bank parameter format uses upper-case D and Y; lowering them gives .NET day
                ' and year specifiers while MM stays month. Example: "DD/MM/YYYY" becomes
                ' "dd/MM/yyyy", so 5 March gives "05/03/" plus the year. enUSCulture keeps month
                ' names and separators independent of the machine locale.
                _DR.Item("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure, such as a missing "Value Date" entry or a bad format string, is
            ' rethrown as a MagicException that keeps only the message.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Formats the records based on master CSV file format
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        ' Starts at -1 so the first row is 0 after the increment; the catch blocks add 1 to report
        ' 1-based record numbers.
        Dim intRowNum As Integer = -1
        isAccept = False
        isPreview = True

        ' Filled before the Myanmar branch so both paths see the same list.
        UnacceptedCharacters = ListOfLatinChar().Split(","c)

        ' Myanmar records are handled entirely by GenerateOutputFormatMyanmar, and this method
        ' returns before the row loop.
        If GCMSPLUSCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then
            GenerateOutputFormatMyanmar()
            Exit Sub
        End If
        Try
            For Each _DR As DataRow In _PreviewTable.Rows
                intRowNum = intRowNum + 1

                If Not GCMSPLUSCOUNTRY.Equals("Vietnam", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not _DR("Customer Reference").ToString = "" Then
                        ' A leading ":" or "-" becomes a space, so the length is kept. Example:
                        ' "-REF01" becomes " REF01". Vietnam keeps the value as entered.
                        If (_DR("Customer Reference").ToString.StartsWith(":") Or _DR("Customer Reference").ToString.StartsWith("-")) Then
                            _DR("Customer Reference") = " " & _DR("Customer Reference").ToString.Substring(1)
                        End If
                    End If
                End If

                If GCMSPLUSCOUNTRY.Equals("MYANMAR", StringComparison.CurrentCultureIgnoreCase) Then
                    If _DR("Option 8").ToString().Equals(_DR("Currency").ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        _DR("Exchange Method") = String.Empty
                    Else
                        _DR("Exchange Method") = IIf(_DR("Forward Contract Number").ToString().Trim = String.Empty, "SPOT", "CONT")
                    End If
                Else
                    ' Short settlement accounts (under 9 characters) that do not end with the
                    ' currency only get an Exchange Method for India: blank when Option 8 equals
                    ' the currency, otherwise SPOT without a forward contract number and CONT with
                    ' one. For other countries the column is left as it was.
                    If (_DR("Settlement Account No").ToString.EndsWith(_DR("Currency").ToString, StringComparison.CurrentCultureIgnoreCase) = False AndAlso _DR("Settlement Account No").ToString().Length < 9) Then
                        If (GCMSPLUSCOUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase) Or GCMSPLUSCOUNTRY.Equals("REPUBLIC OF INDIA")) Then
                            If _DR("Option 8").ToString().Equals(_DR("Currency").ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                                _DR("Exchange Method") = String.Empty
                            Else
                                _DR("Exchange Method") = IIf(_DR("Forward Contract Number").ToString().Trim() = String.Empty, "SPOT", "CONT")
                            End If
                        End If
                    Else
                        ' Reached when the account ends with the currency or is at least 9 long.
                        ' OrElse short-circuits, so Substring(4, 3) runs only on accounts of 9 or
                        ' more and cannot go out of range. Example: "0123USD45678" with USD has
                        ' "USD" at index 4, so Exchange Method is blank.
                        If (_DR("Settlement Account No").ToString.EndsWith(_DR("Currency").ToString, StringComparison.CurrentCultureIgnoreCase) = True) OrElse _
                            (_DR("Settlement Account No").ToString.Substring(4, 3).ToUpper().Equals(_DR("Currency").ToString.ToUpper())) Then
                            _DR("Exchange Method") = ""
                        Else
                            ' This test is not trimmed, so a forward contract number of only
                            ' spaces yields CONT.
                            _DR("Exchange Method") = IIf(_DR("Forward Contract Number").ToString = "", "SPOT", "CONT")
                        End If
                    End If
                End If

                ' A contract number is only kept when the method is something other than blank or
                ' spot, such as CONT.
                If (_DR("Exchange Method").ToString = "" Or _DR("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase)) Then
                    _DR("Forward Contract Number") = ""
                End If
                If Not GCMSPLUSCOUNTRY.Equals("MYANMAR", StringComparison.InvariantCultureIgnoreCase) Then
                    ' With a BIC and any intermediary detail present, the BIC is prefixed to the
                    ' name with a space. Example: BIC "BIC1" and name "Bank A" give "BIC1 Bank A".
                    ' Without name, address or country the name stays empty.
                    If Not (_DR("Intm SWIFT BIC").ToString.Trim = "") Then
                        If _DR("Intermediary Bank Name").ToString() <> "" OrElse _DR("Intermediary Bank Address").ToString() <> "" OrElse _DR("Intermediary Bank Country").ToString() <> "" Then
                            _DR("Intermediary Bank Name") = _DR("Intm SWIFT BIC").ToString & " " & _DR("Intermediary Bank Name").ToString
                        End If
                    End If
                End If

                ' The helper receives the current value in temp1 together with the parts, and
                ' whatever temp1 holds afterwards is written back to the row.
                Dim temp1 As String = _DR("Intermediary Bank/Branch/Address")
                IntermediaryBankBranchAddress(temp1, _DR("Intermediary Bank Name"), _DR("Intermediary Bank Address"), _DR("Intermediary Bank Country"), _DR("Intm SWIFT BIC"), isAccept)
                _DR("Intermediary Bank/Branch/Address") = temp1
                Dim StringBuilder As StringBuilder = New StringBuilder(_DR("Intermediary Bank/Branch/Address").ToString)
                'Replace "-" and ":" char at the positions in ReplaceCharLocs
                If Not GCMSPLUSCOUNTRY.Equals("Vietnam", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Each position in ReplaceCharLocs that falls inside the text has its "-" or
                    ' ":" replaced by a space. Remove followed by Insert keeps the length and all
                    ' other characters, and positions past the end are skipped.
                    For Each i As Integer In ReplaceCharLocs
                        If i < StringBuilder.Length Then
                            If (StringBuilder(i) = "-" Or StringBuilder(i) = ":") Then
                                StringBuilder.Remove(i, 1)
                                StringBuilder.Insert(i, " ")
                            End If
                        End If
                    Next
                    _DR("Intermediary Bank/Branch/Address") = StringBuilder
                End If

                'Beneficiary Bank/Branch/Address Field 
                Dim temp3 As String = _DR("Beneficiary Bank/Branch/Address")
                ' Val reads the leading number of the IBAN Flag text, so an empty or non-numeric
                ' flag becomes 0 before CInt.
                BeneficiaryBankBranchAddress(temp3, _DR("Bene Bank Name"), _DR("Bene Bank Address"), _DR("Bene Bank Country"), _DR("Bene SWIFT BIC"), _DR("Payment Type/Sector Selection"), isAccept, CInt(Val(_DR("IBAN Flag").ToString.Trim)))
                _DR("Beneficiary Bank/Branch/Address") = temp3


                If Not GCMSPLUSCOUNTRY.Equals("Vietnam", StringComparison.InvariantCultureIgnoreCase) Then
                    StringBuilder = New StringBuilder(_DR("Beneficiary Bank/Branch/Address").ToString)
                    'Replace "-" and ":" char at the positions in ReplaceCharLocs
                    For Each i As Integer In ReplaceCharLocs
                        If i < StringBuilder.Length Then
                            If (StringBuilder(i) = "-" Or StringBuilder(i) = ":") Then
                                StringBuilder.Remove(i, 1)
                                StringBuilder.Insert(i, " ")
                            End If
                        End If
                    Next
                    _DR("Beneficiary Bank/Branch/Address") = StringBuilder
                End If

                ' The name/address block is rebuilt only when at least one beneficiary part has
                ' text; otherwise the existing value is kept.
                If Not _DR("Bene Name").ToString = "" OrElse Not _DR("Bene Address").ToString = "" OrElse Not _DR("Bene Country").ToString = "" Then
                    Dim temp4 As String = _DR("Beneficiary Name/Address")
                    BeneficiaryNameAddress(temp4, _DR("Bene Name"), _DR("Bene Address"), _DR("Bene Country"), _DR("Payment Type/Sector Selection"), isAccept)
                    _DR("Beneficiary Name/Address") = temp4
                End If

                If Not GCMSPLUSCOUNTRY.Equals("Vietnam", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The empty checks here skip building and storing a StringBuilder for blank
                    ' fields. Vietnam skips this masking entirely.
                    If Not _DR("Beneficiary Name/Address").ToString.Equals("") Then
                        'Replace "-" and ":" char at the positions in ReplaceCharLocs
                        StringBuilder = New StringBuilder(_DR("Beneficiary Name/Address").ToString)
                        For Each i As Integer In ReplaceCharLocs
                            If i < StringBuilder.Length Then
                                If (StringBuilder(i) = "-" Or StringBuilder(i) = ":") Then
                                    StringBuilder.Remove(i, 1)
                                    StringBuilder.Insert(i, " ")
                                End If
                            End If
                        Next
                        _DR("Beneficiary Name/Address") = StringBuilder
                    End If

                    If Not _DR("Message To Beneficiary").ToString.Equals("") Then
                        'Replace "-" and ":" char at the positions in ReplaceCharLocs
                        StringBuilder = New StringBuilder(_DR("Message To Beneficiary").ToString)
                        For Each i As Integer In ReplaceCharLocs
                            If i < StringBuilder.Length Then
                                If StringBuilder(i) = "-" Or StringBuilder(i) = ":" Then
                                    StringBuilder.Remove(i, 1)
                                    StringBuilder.Insert(i, " ")
                                End If
                            End If
                        Next
                        _DR("Message To Beneficiary") = StringBuilder
                    End If
                End If
                If Not GCMSPLUSCOUNTRY.Equals("Vietnam", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Only the first character is masked. The non-empty check guarantees that
                    ' Chars(0) exists.
                    If Not _DR("Purpose of Remittance").ToString.Equals("") Then
                        'Replace "-" and ":" char if it is existing in first position
                        StringBuilder = New StringBuilder(_DR("Purpose of Remittance").ToString)
                        If StringBuilder.Chars(0) = "-" Or StringBuilder.Chars(0) = ":" Then
                            StringBuilder.Remove(0, 1)
                            StringBuilder.Insert(0, " ")
                        End If
                        _DR("Purpose of Remittance") = StringBuilder
                    End If
                End If

                ' Positions differ by country. Indonesia masks the 27th and 62nd characters
                ' (indexes 26 and 61); other countries mask the 1st, 36th and 71st. Each later
                ' position is guarded by a length check, and Chars(0) is covered by the non-empty
                ' test.
                If Not _DR("Information To Remitting Bank").ToString.Equals("") Then
                    'Replace "-" and ":" char if it is existing in 1, 36 and 71 st position
                    StringBuilder = New StringBuilder(_DR("Information To Remitting Bank").ToString)
                    ' Unlike earlier tests, these comparisons are case-sensitive, so only the
                    ' exact upper-case country names match.
                    If GCMSPLUSCOUNTRY.Equals("INDONESIA") Then
                        If StringBuilder.Length >= 27 Then
                            If StringBuilder.Chars(26) = "-" Or StringBuilder.Chars(26) = ":" Then
                                StringBuilder.Remove(26, 1)
                                StringBuilder.Insert(26, " ")
                            End If
                        End If
                        If StringBuilder.Length >= 62 Then
                            If StringBuilder.Chars(61) = "-" Or StringBuilder.Chars(61) = ":" Then
                                StringBuilder.Remove(61, 1)
                                StringBuilder.Insert(61, " ")
                            End If
                        End If
                    Else
                        If Not GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                            If StringBuilder.Chars(0) = "-" Or StringBuilder.Chars(0) = ":" Then
                                StringBuilder.Remove(0, 1)
                                StringBuilder.Insert(0, " ")
                            End If
                            If StringBuilder.Length >= 36 Then
                                If StringBuilder.Chars(35) = "-" Or StringBuilder.Chars(35) = ":" Then
                                    StringBuilder.Remove(35, 1)
                                    StringBuilder.Insert(35, " ")
                                End If
                            End If
                            If StringBuilder.Length >= 71 Then
                                If StringBuilder.Chars(70) = "-" Or StringBuilder.Chars(70) = ":" Then
                                    StringBuilder.Remove(70, 1)
                                    StringBuilder.Insert(70, " ")
                                End If
                            End If
                        End If
                    End If
                    _DR("Information To Remitting Bank") = StringBuilder
                End If

                ' A charges account is cleared when the beneficiary bears the charges. For SHA,
                ' Share, OUR and Applicant it is written back unchanged, and any other value
                ' leaves it untouched.
                If _DR("Bank Charges").ToString.Equals("Ben", StringComparison.CurrentCultureIgnoreCase) Or _DR("Bank Charges").ToString().Equals("Beneficiary", StringComparison.CurrentCultureIgnoreCase) Then
                    _DR("Charges Account Number") = ""
                ElseIf _DR("Bank Charges").ToString.Equals("SHA", StringComparison.CurrentCultureIgnoreCase) Or _DR("Bank Charges").ToString.Equals("Share", StringComparison.CurrentCultureIgnoreCase) Or _DR("Bank Charges").ToString().Equals("OUR", StringComparison.CurrentCultureIgnoreCase) Or _DR("Bank Charges").ToString().Equals("Applicant", StringComparison.CurrentCultureIgnoreCase) Then
                    _DR("Charges Account Number") = _DR("Charges Account Number").ToString()

                End If

                ' Only a truly empty string is skipped. Whitespace or other non-numeric text fails
                ' in Convert.ToDecimal and ends up in the FormatException handler.
                If Not _DR("Remittance Amount").ToString = String.Empty Then
                    ' When amounts are not held in dollars they are taken as cents. Example:
                    ' "12345" becomes 123.45.
                    If Not _DataModel.IsAmountInDollars Then
                        _DR("Remittance Amount") = Convert.ToDecimal(_DR("Remittance Amount").ToString()) / 100
                    End If
                    ' The currency sets the decimal places. The "0" before the point keeps a
                    ' leading zero, and there are no group separators. Examples: 1234.5 in BHD
                    ' gives "1234.500", 0.5 in USD gives "0.50", and 123.45 in JPY gives "123".
                    Select Case _DR("Currency").ToString.ToUpper
                        Case "TND", "KWD", "BHD", "OMR"
                            '3 digit decimal
                            _DR("Remittance Amount") = Convert.ToDecimal(_DR("Remittance Amount").ToString()).ToString("###########0.000")

                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            '0 digit decimal
                            _DR("Remittance Amount") = Convert.ToDecimal(_DR("Remittance Amount").ToString()).ToString("###########0")
                        Case Else
                            '2 digit decimal
                            _DR("Remittance Amount") = Convert.ToDecimal(_DR("Remittance Amount").ToString()).ToString("###########0.00")
                    End Select
                End If

                ' Same leading-character masking as Customer Reference, skipped only for the exact
                ' upper-case "VIETNAM".
                If Not GCMSPLUSCOUNTRY.Equals("VIETNAM") Then
                    If (Not _DR("Beneficiary Account No").ToString = "") Then
                        'Replace a leading ":" or "-" with a space
                        If _DR("Beneficiary Account No").ToString.StartsWith(":") Or _DR("Beneficiary Account No").ToString.StartsWith("-") Then
                            _DR("Beneficiary Account No") = " " & _DR("Beneficiary Account No").ToString.Substring(1)
                        End If
                    End If
                End If

                ' Commas become semicolons so Option 9 carries no commas. Example: "A,B" becomes
                ' "A;B".
                If _DR("Option 9").ToString.Contains(",") Then
                    _DR("Option 9") = _DR("Option 9").ToString.Replace(",", ";")
                End If

            Next
        Catch aex As ArithmeticException
            ' Overflow during decimal conversion or division lands here. It is reported with the
            ' 1-based record number and the field "Remittance Amount", whichever step raised it.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", intRowNum + 1, "Remittance Amount"))
        Catch fex As FormatException
            ' An unparseable numeric value is reported the same way, with message E09030190.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", intRowNum + 1, "Remittance Amount"))
        Catch ex As Exception
            ' Any other failure is rethrown as a plain Exception whose message is prefixed, so
            ' callers catching MagicException will not catch it.
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try

    End Sub
End Class
