' Prepares the rows of a shared preview table for the CMSS output format. It supplies the
' field-name lists, the amount column name and the format name through overridden properties, and
' rewrites column values in place. ApplyValueDate stamps every row with a formatted value date.
' GenerateOutputFormat and GenerateOutputFormat1 walk the same table and normalise identifiers,
' derive the exchange method, scale and format amounts by currency, swap list separators and set
' the advice flag. GenerateOutputFormat1 differs only in clearing Option 8 once it has been used.
' Both set the shared preview flag and reload the shared unaccepted-character list each time they
' run.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class CMSSFormat
    Inherits BaseFileFormat

    Private Shared _amountFieldName As String = "Amount"
    ''' <summary>
    ''' Shared by all instances and exposed through SplitFile, so a value set through one caller is
    ''' seen by every CMSSFormat.
    ''' </summary>
    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' Shared flag that both generate methods set to True at the start of each pass.
    ''' </summary>
    Private Shared isPreview As Boolean = True

    Private Shared isUnacceptedChar As Boolean = False

    ''' <summary>
    ''' Refilled by splitting ListOfLatinChar on commas at the start of each generate pass, so its
    ''' contents follow whatever that list held at the last call.
    ''' </summary>
    Private Shared UnacceptedCharacters() As String
    Private Shared AcceptedCharacters() As String
    Private Shared lenSWIFTBIC As Short = 0

    Private _objDataModel As CommonTemplate.EditableSetting
    ''' <summary>
    ''' Entries must match the preview table's column names exactly, including spaces, slashes and
    ''' brackets, because rows are indexed by these strings.
    ''' </summary>
    Private Shared _editableFields() As String = New String() {"Settlement Account No. Other Identification", "Value Date", "End to End Identification", "Payment Type", "Currency", "Amount", "Exchange Method", "Forward Contract No.", "Intermediary Bank Name", "Intermediary Bank Address / Street Name", "Intermediary Bank Post Code", "Beneficiary Bank Name", "Beneficiary Bank Post Code", "Beneficiary Account No.", "Beneficiary Bank Address / Street Name", "Message To Beneficiary", "Purpose of Remittance (Contents)", "Purpose of Remittance (ISO Code)", "Bank Charges", "Charge Account IBAN", "Urgent", "Option 1", "Option 2", "Option 3", "Option 4 (LEI)", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10", "Beneficiary Country"}
    Private Shared _validgroupbyFields() As String = New String() {"Settlement Account No. Other Identification", "Value Date", "End to End Identification", "Payment Type", "Currency", "Exchange Method", "Forward Contract No.", "Bank Charges", "Beneficiary Account No.", "Beneficiary Bank BIC", "Beneficiary Bank Name", "Intermediary Bank BIC", "Intermediary Bank Name", "Message To Beneficiary", "Consolidate Field"}
    Private Shared _validreferenceFields() As String = New String() {"Value Date", "End to End Identification", "Message To Beneficiary", "Advice Contents"}
    Private Shared _autoTrimmableFields() As String = New String() {"End to End Identification", "Intermediary Bank Name", "Intermediary Bank Address / Street Name", "Message To Beneficiary", "Purpose of Remittance (Contents)", "Purpose of Remittance (ISO Code)", "IBAN Flag", "Option 1", "Option 2", "Option 3", "Option 4 (LEI)", "Option 5", "Option 6", "Option 7", "Option 8", "Option 9", "Option 10"}

    ''' <summary>
    ''' Unlike the other name lists, this array is per instance rather than shared.
    ''' </summary>
    Private MandatoryFields() As String = New String() {"Settlement Account No. Other Identification",
                                                        "Value Date",
                                                        "Payment Type",
                                                        "Currency",
                                                        "Amount",
                                                        "Amount",
                                                        "Beneficiary Account No.",
                                                        "Beneficiary Name",
                                                        "Bank Charges",
                                                        "Beneficiary Bank Country",
                                                        "Beneficiary Country"}

    Public Sub New()
    End Sub

    ''' <summary>
    ''' These properties return the shared arrays themselves rather than copies, so changing an
    ''' element through any caller changes it for every instance.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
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
            Return "CMSS"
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

    Public Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(ByVal value As Boolean)
            _splitFile = value
        End Set
    End Property

    Public Shared Function OutputFormatString() As String
        Return "CMSS"
    End Function

    Protected Overrides Sub ApplyValueDate()
        Try
            For Each row As DataRow In _PreviewTable.Rows
                ' The bank field's date pattern stores day and year as uppercase D and Y. They are
                ' lowered so .NET custom date formats read them as day and year, while MM stays as
                ' month, e.g. DD/MM/YYYY becomes dd/MM/yyyy. The en-US culture fixes month names
                ' and digits regardless of the machine's culture.
                row("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), HelperModule.enUSCulture)
            Next
        Catch ex As Exception
            ' Any failure, such as a missing Value Date bank field, is rewrapped as a
            ' MagicException that keeps only the original message.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    Protected Overrides Sub GenerateOutputFormat()
        ' Starts at -1 and is increased at the top of each pass, so it holds the zero-based index
        ' of the current row. Errors report rowIndex + 1 as the record number.
        Dim rowIndex As Integer = -1

        isPreview = True

        UnacceptedCharacters = ListOfLatinChar.Split(","c)

        Try
            For Each row As DataRow In _PreviewTable.Rows
                rowIndex = rowIndex + 1

                ' Only a leading colon or hyphen is replaced, by a space, so the length is
                ' unchanged, e.g. "-REF1" becomes " REF1".
                If (row("End to End Identification").ToString <> "") Then
                    If (row("End to End Identification").ToString.StartsWith(":") Or row("End to End Identification").ToString.StartsWith("-")) Then
                        row("End to End Identification") = " " & row("End to End Identification").ToString.Substring(1)
                    End If
                End If

                ' When Option 8 equals Currency ignoring case, no exchange is recorded and
                ' Exchange Method is blank. Otherwise it is SPOT when Forward Contract No. is
                ' blank or whitespace, and AGRD when it is filled. Two empty values also count as
                ' equal here.
                If (row("Option 8").ToString.Equals(row("Currency").ToString, StringComparison.InvariantCultureIgnoreCase)) Then
                    row("Exchange Method") = ""
                Else
                    row("Exchange Method") = IIf(row("Forward Contract No.").ToString.Trim = "", "SPOT", "AGRD")
                End If

                ' The forward contract number survives only when the method is AGRD; a blank or
                ' SPOT method (compared case-insensitively) clears it.
                If row("Exchange Method").ToString = "" Or row("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                    row("Forward Contract No.") = ""
                End If

                ' For every payment type except INTERNATIONAL (compared after trimming and
                ' upper-casing), the beneficiary and beneficiary bank name, address and city
                ' triples are passed to ProcessFields.
                If row("Payment Type").ToString.Trim.ToUpper() <> "INTERNATIONAL" Then
                    ProcessFields(row("Beneficiary Name"), row("Beneficiary Address / Street Name"), row("Beneficiary City / Town Name"))
                    ProcessFields(row("Beneficiary Bank Name"), row("Beneficiary Bank Address / Street Name"), row("Beneficiary Bank City / Town Name"))
                End If

                'amount prep
                If row("Amount").ToString <> String.Empty Then
                    ' When amounts are not given in dollars, they are taken as cents and divided
                    ' by 100, e.g. 12345 becomes 123.45.
                    If (_DataModel.IsAmountInDollars = False) Then
                        row("Amount") = (Decimal.Divide(Convert.ToDecimal(row("Amount").ToString), 100D))
                    End If

                    Dim Curr As String
                    Curr = row("Currency").ToString.ToUpper()

                    ' The decimal places depend on the upper-cased currency code: three for
                    ' TND/KWD/BHD/OMR, none for TWD/JPY/KRW/VND/CLP and two for all others. For
                    ' example, 123.45 becomes "123.450" in KWD, "123" in JPY and "123.45"
                    ' otherwise. No thousands separators are written, and the final 0 keeps a
                    ' leading zero such as "0.50".
                    Select Case Curr
                        Case "TND", "KWD", "BHD", "OMR"
                            row("Amount") = Convert.ToDecimal(row("Amount").ToString).ToString("###########0.000")
                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            row("Amount") = Convert.ToDecimal(row("Amount").ToString).ToString("###########0")
                        Case Else
                            row("Amount") = Convert.ToDecimal(row("Amount").ToString).ToString("###########0.00")
                    End Select

                End If
                'amount prep

                If (row("Beneficiary Account No.").ToString <> "") Then
                    ' Same leading-character rule as the identification above, e.g. ":12345"
                    ' becomes " 12345".
                    If (row("Beneficiary Account No.").ToString.StartsWith(":") Or row("Beneficiary Account No.").ToString.StartsWith("-")) Then
                        row("Beneficiary Account No.") = " " & row("Beneficiary Account No.").ToString.Substring(1)
                    End If
                End If

                ' Commas in Email Address and Option 9 become semicolons, so "x,y" is written as
                ' "x;y".
                If (row("Email Address").ToString.Contains(",")) Then
                    row("Email Address") = row("Email Address").ToString.Replace(",", ";")
                End If

                If (row("Option 9").ToString.Contains(",")) Then
                    row("Option 9") = row("Option 9").ToString.Replace(",", ";")
                End If


                ' Advice Record is recomputed for every row, so a row without Advice Contents
                ' always has it cleared, even if it was "A" before.
                If row("Advice Contents").ToString <> "" Then
                    row("Advice Record") = "A"
                Else
                    row("Advice Record") = ""
                End If

            Next row
        Catch aex As ArithmeticException
            ' Overflow and other arithmetic errors become a MagicException carrying message code
            ' E09030180 and the one-based record number, naming Amount as the field. Any
            ' FormatException raised in the loop is reported the same way under E09030190.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", rowIndex + 1, "Amount"))
        Catch aFormat As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", rowIndex + 1, "Amount"))
        Catch ex As Exception
            ' All other errors are rethrown as a plain Exception holding only the message, so the
            ' original exception type and stack are not kept.
            Throw New Exception("Error on generating records : " & ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same row preparation as GenerateOutputFormat, and additionally blanks Option 8
    ''' after the exchange method has been derived from it.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim rowIndex As Integer = -1

        isPreview = True

        UnacceptedCharacters = ListOfLatinChar.Split(","c)

        Try
            For Each row As DataRow In _PreviewTable.Rows
                rowIndex = rowIndex + 1

                If (row("End to End Identification").ToString <> "") Then
                    If (row("End to End Identification").ToString.StartsWith(":") Or row("End to End Identification").ToString.StartsWith("-")) Then
                        row("End to End Identification") = " " & row("End to End Identification").ToString.Substring(1)
                    End If
                End If

                If (row("Option 8").ToString.Equals(row("Currency").ToString, StringComparison.InvariantCultureIgnoreCase)) Then
                    row("Exchange Method") = ""
                Else
                    row("Exchange Method") = IIf(row("Forward Contract No.").ToString.Trim = "", "SPOT", "AGRD")
                End If

                If row("Exchange Method").ToString = "" Or row("Exchange Method").ToString.Equals("Spot", StringComparison.CurrentCultureIgnoreCase) Then
                    row("Forward Contract No.") = ""
                End If

                ' This must stay after the Exchange Method step. Clearing Option 8 earlier would
                ' make it compare as blank against Currency and change the derived method.
                If Not String.IsNullOrEmpty(row("Option 8").ToString) Then
                    row("Option 8") = ""
                End If

                If row("Payment Type").ToString.Trim.ToUpper() <> "INTERNATIONAL" Then
                    ProcessFields(row("Beneficiary Name"), row("Beneficiary Address / Street Name"), row("Beneficiary City / Town Name"))
                    ProcessFields(row("Beneficiary Bank Name"), row("Beneficiary Bank Address / Street Name"), row("Beneficiary Bank City / Town Name"))
                End If

                'amount prep
                If row("Amount").ToString <> String.Empty Then
                    ' Same cents-to-units rule and currency precision as GenerateOutputFormat, so
                    ' a change to one method's amount handling usually needs the same change in
                    ' the other.
                    If (_DataModel.IsAmountInDollars = False) Then
                        row("Amount") = (Decimal.Divide(Convert.ToDecimal(row("Amount").ToString), 100D))
                    End If

                    Dim Curr As String
                    Curr = row("Currency").ToString.ToUpper()

                    Select Case Curr
                        Case "TND", "KWD", "BHD", "OMR"
                            row("Amount") = Convert.ToDecimal(row("Amount").ToString).ToString("###########0.000")
                        Case "TWD", "JPY", "KRW", "VND", "CLP"
                            row("Amount") = Convert.ToDecimal(row("Amount").ToString).ToString("###########0")
                        Case Else
                            row("Amount") = Convert.ToDecimal(row("Amount").ToString).ToString("###########0.00")
                    End Select

                End If
                'amount prep

                If (row("Beneficiary Account No.").ToString <> "") Then
                    If (row("Beneficiary Account No.").ToString.StartsWith(":") Or row("Beneficiary Account No.").ToString.StartsWith("-")) Then
                        row("Beneficiary Account No.") = " " & row("Beneficiary Account No.").ToString.Substring(1)
                    End If
                End If

                If (row("Email Address").ToString.Contains(",")) Then
                    row("Email Address") = row("Email Address").ToString.Replace(",", ";")
                End If

                If (row("Option 9").ToString.Contains(",")) Then
                    row("Option 9") = row("Option 9").ToString.Replace(",", ";")
                End If


                If row("Advice Contents").ToString <> "" Then
                    row("Advice Record") = "A"
                Else
                    row("Advice Record") = ""
                End If

            Next row
        Catch aex As ArithmeticException
            ' Error reporting matches GenerateOutputFormat, with the record number taken from
            ' rowIndex + 1.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", rowIndex + 1, "Amount"))
        Catch aFormat As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", rowIndex + 1, "Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString())
        End Try
    End Sub


End Class
