' Prepares payment preview rows for the iRTMSRM output: it validates each row, converts amounts,
' cleans characters, splits beneficiary name and address text into 35-character columns and
' derives missing transaction codes. CustomiRTMSValidate only reports problems.
' GenerateOutputFormat and GenerateOutputFormat1 rewrite the inherited _PreviewTable in place, and
' both end by calling GenerateTransactionCode. Character mapping uses the shared
' UnacceptedCharacters and AcceptedCharacters arrays, which ListOfLatinChar fills from
' UnacceptedChar.xml at the start of either GenerateOutputFormat method.
' CheckUnacceptedCharExists, ReplaceUnacceptedChar and the length checks read those arrays, so
' that load must already have happened. GenerateOutputFormat1 scans every row first and asks the
' user whether to apply the automatic changes before rewriting anything.
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Xml


''' <summary>
''' Overrides the iRTMSFormat steps for validation, output generation and auto-trimming. Its
''' character arrays are Shared, so once loaded they stay in place for every instance of the class.
''' </summary>
Public Class iRTMSRMFormat
    Inherits iRTMSFormat

    ''' <summary>
    ''' Built by splitting ListOfLatinChar's comma-joined result. Entry i is paired with
    ''' AcceptedCharacters(i), so both arrays must stay in the same order. The array is reloaded at
    ''' the start of each GenerateOutputFormat call.
    ''' </summary>
    Shared UnacceptedCharacters() As String
    ''' <summary>
    ''' Filled inside ListOfLatinChar. ReplaceUnacceptedChar reads it by index while walking
    ''' UnacceptedCharacters, so it needs at least as many entries as that array.
    ''' </summary>
    Shared AcceptedCharacters() As String
    ''' <summary>
    ''' Records the user's answer to the prompt in GenerateOutputFormat1. It is reset to True on
    ''' each run and becomes False only when the user clicks No, which skips character replacement
    ''' and address redistribution.
    ''' </summary>
    Dim isAccept As Boolean = True
    ''' <summary>
    ''' This array is also handed out as the group-by and reference field lists. If the preview
    ''' table's columns follow this order, ordinal 34 is Message to Beneficiary. In that case the
    ''' ordinals tested in GenerateOutputFormat1 are the same seventeen free-text columns that
    ''' CustomiRTMSValidate names.
    ''' </summary>
    Private Shared _editableFields As String() = New String() {"Serial No. TR", _
                                                    "Payment Method TR", _
                                                   "Transaction Code TR", _
                                                    "Record Type TR", _
                                                    "Value Date", _
                                                    "Account No. with ZALVALIX", _
                                                    "Currency", _
                                                    "Amount", _
                                                    "Beneficiary Name 1", _
                                                    "Beneficiary Name 2", _
                                                    "Beneficiary Attention", _
                                                    "Beneficiary Contact", _
                                                    "Beneficiary Address 1", _
                                                    "Beneficiary Address 2", _
                                                    "Beneficiary Address 3", _
                                                    "Beneficiary Country", _
                                                    "Beneficiary Account No.", _
                                                    "Beneficiary Bank Name", _
                                                    "Beneficiary Bank Code", _
                                                    "Beneficiary Bank Branch Name", _
                                                    "Beneficiary Bank Branch Code", _
                                                    "Beneficiary Bank Address 1", _
                                                    "Beneficiary Bank Address 2", _
                                                    "Beneficiary Bank Address 3", _
                                                    "Beneficiary Bank Country", _
                                                    "Beneficiary Bank BIC", _
                                                    "Intermediary Bank Name", _
                                                    "Intermediary Bank Branch Name", _
                                                    "Intermediary Bank Address 1", _
                                                    "Intermediary Bank Address 2", _
                                                    "Intermediary Bank Address 3", _
                                                    "Intermediary Bank Country", _
                                                    "Intermediary Bank BIC", _
                                                    "Charge Account No.", _
                                                    "Message to Beneficiary", _
                                                    "Message to Bank", _
                                                    "Customer Reference" _
                                                    , "Charge Code", _
                                                    "Contract No", _
                                                    "Delivery Mode", _
                                                    "Pre-Advice Flag", _
                                                    "Serial No. AR", _
                                                    "Payment Method AR", _
                                                    "Transaction Code AR", _
                                                    "Record Type AR", _
                                                    "Transaction Advice", _
                                                    "Account Currency"}

    ''' <summary>
    ''' Lists a subset of the editable fields. It leaves out Value Date, the account and amount
    ''' columns, the beneficiary name and bank name columns, the intermediary bank name and address
    ''' columns, Transaction Advice and Account Currency.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = New String() {"Serial No. TR", _
                                                    "Payment Method TR", _
                                                   "Transaction Code TR", _
                                                    "Record Type TR", _
                                                    "Currency", _
                                                    "Beneficiary Attention", _
                                                    "Beneficiary Contact", _
                                                    "Beneficiary Address 1", _
                                                    "Beneficiary Address 2", _
                                                    "Beneficiary Address 3", _
                                                    "Beneficiary Country", _
                                                    "Beneficiary Bank Code", _
                                                    "Beneficiary Bank Branch Code", _
                                                    "Beneficiary Bank Address 1", _
                                                    "Beneficiary Bank Address 2", _
                                                    "Beneficiary Bank Address 3", _
                                                    "Beneficiary Bank Country", _
                                                    "Beneficiary Bank BIC", _
                                                    "Intermediary Bank Country", _
                                                    "Intermediary Bank BIC", _
                                                    "Message to Beneficiary", _
                                                    "Message to Bank", _
                                                    "Customer Reference" _
                                                    , "Charge Code", _
                                                    "Contract No", _
                                                    "Delivery Mode", _
                                                    "Pre-Advice Flag", _
                                                    "Serial No. AR", _
                                                    "Payment Method AR", _
                                                    "Transaction Code AR", _
                                                    "Record Type AR"}

    ''' <summary>
    ''' Returns the shared array itself, not a copy. EditableFields, ValidGroupByFields and
    ''' ValidReferenceFields all return this one instance, so a change to an element is seen through
    ''' all three.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    ''' <summary>
    ''' Hands the trimmable column list to the base class, which decides when and how it is used.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property


    ''' <summary>
    ''' Uses the same text that OutputFormatString returns.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "iRTMSRM"
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides the base class's shared member. A call made through iRTMSFormat still reaches
    ''' the base version, not this list.
    ''' </summary>
    Public Shared Shadows ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    ''' <summary>
    ''' Gets "reference columns".
    ''' </summary>
    ''' <remarks>Reference columns are only used to display information towards
    ''' browsing. They can be ordered and can be removed from the preview table.</remarks>
    Public Shared Shadows ReadOnly Property ValidReferenceFields() As String()
        Get

            Return _editableFields

        End Get
    End Property

    ''' <summary>
    ''' Gets the output format string for the corresponding FileFormat class.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "iRTMSRM"
    End Function


    ''' <summary>
    ''' Checks each preview row for conditional mandatory fields, address lengths and disallowed
    ''' characters, and reports each problem as a 1-based record and column number. It relies on
    ''' UnacceptedCharacters and AcceptedCharacters already being loaded by ListOfLatinChar.
    ''' </summary>
    Protected Overrides Sub CustomiRTMSValidate()

        ' This counter is zero-based; every message and RecordNo adds 1, so the first row is
        ' reported as Record 1.
        Dim iRecCount As Integer = 0
        Dim sBeneficiaryName As String
        Dim sBeneficiaryAddr As String
        Dim sBeneficiaryBankAddr As String

        For Each dr As DataRow In _PreviewTable.Rows
            ' Joins the split name and address parts so the length checks see the whole text. For
            ' example, 30 plus 10 characters are checked as a 40-character name.
            sBeneficiaryName = dr("Beneficiary Name 1") + dr("Beneficiary Name 2")
            sBeneficiaryAddr = dr("Beneficiary Address 1") + dr("Beneficiary Address 2") + dr("Beneficiary Address 3")
            sBeneficiaryBankAddr = dr("Beneficiary Bank Address 1") + dr("Beneficiary Bank Address 2") + dr("Beneficiary Bank Address 3")

            'Beneficiary Country is mandatory if transaction code is DD
            If Not IsNothingOrEmptyString(dr("Transaction Code TR")) Then
                ' The code is matched after trimming and upper-casing, so " bt" counts as BT. DD
                ' requires Beneficiary Country. BT, DT and FR each require Beneficiary Account No.
                ' and Beneficiary Bank Name.
                Select Case dr("Transaction Code TR").ToString.Trim.ToUpper()
                    Case "DD"
                        If IsNothingOrEmptyString(dr("Beneficiary Country")) Then
                            AddValidationError("Beneficiary Country", _PreviewTable.Columns("Beneficiary Country").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", iRecCount + 1, "Beneficiary Country", "'Transaction Code TR' is 'DD'"), iRecCount + 1, True)
                        End If

                    Case "BT"
                        If IsNothingOrEmptyString(dr("Beneficiary Account No.")) Then
                            AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", iRecCount + 1, "Beneficiary Account No.", "'Transaction Code TR' is 'BT' or 'DT' or 'FR'"), iRecCount + 1, True)
                        End If

                        If IsNothingOrEmptyString(dr("Beneficiary Bank Name")) Then
                            AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", iRecCount + 1, "Beneficiary Bank Name", "'Transaction Code TR' is 'BT', 'DT', 'FR' or empty"), iRecCount + 1, True)
                        End If
                    Case "DT", "FR"
                        If IsNothingOrEmptyString(dr("Beneficiary Account No.")) Then
                            AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", iRecCount + 1, "Beneficiary Account No.", "'Transaction Code TR' is 'BT' or 'DT' or 'FR'"), iRecCount + 1, True)
                        End If

                        If IsNothingOrEmptyString(dr("Beneficiary Bank Name")) Then
                            AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", iRecCount + 1, "Beneficiary Bank Name", "'Transaction Code TR' is 'BT', 'DT', 'FR' or empty"), iRecCount + 1, True)
                        End If
                    ' This case matches only a value that trims to nothing. Such a value requires
                    ' Beneficiary Bank Name only.
                    Case ""
                        If IsNothingOrEmptyString(dr("Beneficiary Bank Name")) Then
                            AddValidationError("Beneficiary Bank Name", _PreviewTable.Columns("Beneficiary Bank Name").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", iRecCount + 1, "Beneficiary Bank Name", "'Transaction Code TR' is 'DT' or 'FR' or empty"), iRecCount + 1, True)
                        End If
                End Select
            End If

            ' Tests the raw joined text. The CheckAddressFieldLength call below tests it again
            ' after character cleaning, so one long bank address can produce two errors.
            If sBeneficiaryBankAddr.Length > 70 Then
                AddValidationError("Beneficiary Bank Address 1", _PreviewTable.Columns("Beneficiary Bank Address 1").Ordinal + 1, String.Format(MsgReader.GetString("E09020050"), "Record", iRecCount + 1, "Beneficiary Bank Address", "70 Characters"), iRecCount + 1, False)
            End If

            If CheckNameFieldLength(sBeneficiaryName) Then
                ' DataColumnCollection looks up column names without regard to case when the name
                ' is unique, so this spelling still finds Beneficiary Name 1.
                AddValidationError("Beneficiary Name 1", _PreviewTable.Columns("Beneficiary NAme 1").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 70.", iRecCount + 1, "Beneficiary Name"), iRecCount + 1, True)
            End If

            ' The limit shown in the message is recomputed the same way CheckAddressFieldLength
            ' chooses it, after cleaning the name with the same two calls.
            If CheckAddressFieldLength(sBeneficiaryName, sBeneficiaryAddr, "Bene") Then

                sBeneficiaryName = ReplaceUnacceptedChar(sBeneficiaryName.ToString())
                sBeneficiaryName = RemoveIRTMSNonSWIFTCharacters(sBeneficiaryName.ToString())
                Dim iMaxBytes As Integer
                ' For example, a cleaned name of 40 characters leaves room for a 70-character
                ' address, while a name of 20 allows 105.
                If sBeneficiaryName.Length > 35 Then
                    iMaxBytes = 70
                Else
                    iMaxBytes = 105
                End If

                AddValidationError("Beneficiary Address 1", _PreviewTable.Columns("Beneficiary Address 1").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of " + iMaxBytes.ToString() + ". (Warning)", iRecCount + 1, "Beneficiary Address"), iRecCount + 1, True)
            End If

            'Bank Address should only be validated 70 not 140
            If CheckAddressFieldLength("", sBeneficiaryBankAddr, "BeneBank") Then

                AddValidationError("Beneficiary Bank Address 1", _PreviewTable.Columns("Beneficiary Bank Address 1").Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not exceed max. length of 70 Characters. (Warning)", iRecCount + 1, "Beneficiary Bank Address"), iRecCount + 1, True)
            End If

            ' Only columns present in TblBankFields are examined. Of those, only the listed
            ' free-text columns are tested for characters, with the match ignoring case.
            For Each idColumn As String In TblBankFields.Keys
                Select Case idColumn.ToUpper()

                    Case "BENEFICIARY NAME 1", "BENEFICIARY NAME 2", "BENEFICIARY ADDRESS 1", "BENEFICIARY ADDRESS 2", "BENEFICIARY ADDRESS 3", "BENEFICIARY BANK NAME", "BENEFICIARY BANK BRANCH NAME", "BENEFICIARY BANK ADDRESS 1", "BENEFICIARY BANK ADDRESS 2", "BENEFICIARY BANK ADDRESS 3", "INTERMEDIARY BANK NAME", "INTERMEDIARY BANK BRANCH NAME", "INTERMEDIARY BANK ADDRESS 1", "INTERMEDIARY BANK ADDRESS 2", "INTERMEDIARY BANK ADDRESS 3", "MESSAGE TO BENEFICIARY", "CUSTOMER REFERENCE"
                        If dr(idColumn).ToString.Trim.Length > 0 Then
                            ' A value is flagged if either test finds a problem: the inherited
                            ' IRTMS character check, or any first character from the unaccepted
                            ' list.
                            If ValidateIRTMSInvalidCharacters(dr(idColumn).ToString()) Or CheckUnacceptedCharExists(dr(idColumn).ToString()) Then
                                Dim oError As New FileFormatError
                                oError.ColumnName = idColumn
                                oError.ColumnOrdinalNo = _PreviewTable.Columns(idColumn).Ordinal + 1
                                oError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character (Warning).", iRecCount + 1, idColumn)
                                oError.RecordNo = iRecCount + 1
                                ' This error is added to _ValidationErrors directly rather than
                                ' through AddValidationError, and it also sets
                                ' _errorAtMandatoryField.
                                _ValidationErrors.Add(oError)
                                _errorAtMandatoryField = True
                            End If
                        End If
                End Select
            Next
            iRecCount = iRecCount + 1
        Next

    End Sub
    ''' <summary>
    ''' Performs major conversion.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        ' Converts amounts, blanks '-' and ':' at set positions of column 34, and splits name and
        ' address text into 35-character columns without asking the user. lCount is 1-based and
        ' names the record in any amount error.
        Dim lCount As Integer = 0
        ' Reloads both character arrays from the XML file; the ACCEPTED list is stored as a side
        ' effect of ListOfLatinChar.
        UnacceptedCharacters = ListOfLatinChar().Split(",")
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                lCount = lCount + 1
                If Not IsNothingOrEmptyString(dr("Amount")) Then

                    Dim sAmount As String = dr("Amount").ToString()
                    Dim decAmount As Decimal = 0

                    ' Amounts are divided by 100 only when they parse and the data model says the
                    ' amounts are in cents. For example, 150040 becomes 1500.4.
                    If Decimal.TryParse(sAmount, decAmount) AndAlso _DataModel.IsAmountInCents Then
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString) / 100
                    End If

                    Dim sCCode As String = dr("Currency").ToString.ToUpper()
                    ' TWD, JPY and KRW are written with no decimals and other currencies with two.
                    ' For example, 1500.4 gives "1500" for JPY and "1500.40" for USD. A value that
                    ' does not parse fails here with FormatException.
                    If sCCode = "TWD" OrElse sCCode = "JPY" OrElse sCCode = "KRW" Then
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString()).ToString("###########0")
                    Else
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString()).ToString("###########0.00")
                    End If


                End If

                ' Column 34 is addressed by position, not by name. Each position from
                ' ReplaceCharLocs that lies inside the text has a '-' or ':' at that spot turned
                ' into a space; positions past the end are skipped.
                Dim sAcctNoBank As New StringBuilder(dr(34).ToString())

                For Each iLoc As Integer In ReplaceCharLocs
                    If iLoc < sAcctNoBank.Length AndAlso (CStr(sAcctNoBank.Chars(iLoc)) = "-" Or CStr(sAcctNoBank.Chars(iLoc)) = ":") Then
                        sAcctNoBank.Chars(iLoc) = " "c
                    End If
                Next

                dr(34) = sAcctNoBank.ToString()
                sAcctNoBank = Nothing

                ' The continuation columns are cleared first, so any text already in them is
                ' discarded. Only text in the first column of each group is carried forward by the
                ' splits below.
                dr("Beneficiary Name 2") = ""
                dr("Beneficiary Address 2") = ""
                dr("Beneficiary Address 3") = ""
                dr("Beneficiary Bank Address 2") = ""
                dr("Beneficiary Bank Address 3") = ""


                ' A name over 35 characters is cut into two parts. For example, 50 characters
                ' leave 35 in Name 1 and 15 in Name 2.
                If Not IsNothingOrEmptyString(dr("Beneficiary Name 1")) Then
                    If dr("Beneficiary Name 1").ToString().Length > 35 Then
                        dr("Beneficiary Name 2") = dr("Beneficiary Name 1").ToString().Substring(35)
                        dr("Beneficiary Name 1") = dr("Beneficiary Name 1").ToString().Substring(0, 35)

                    End If
                End If
                ' An 80-character address first becomes 35 plus 45. The second step then cuts the
                ' 45 into 35 in Address 2 and 10 in Address 3.
                If Not IsNothingOrEmptyString(dr("Beneficiary Address 1")) Then
                    If dr("Beneficiary Address 1").ToString().Length > 35 Then
                        dr("Beneficiary Address 2") = dr("Beneficiary Address 1").ToString().Substring(35)


                        dr("Beneficiary Address 1") = dr("Beneficiary Address 1").ToString().Substring(0, 35)

                    End If


                    If dr("Beneficiary Address 2").ToString().Length > 35 Then
                        dr("Beneficiary Address 3") = dr("Beneficiary Address 2").ToString().Substring(35)


                        dr("Beneficiary Address 2") = dr("Beneficiary Address 2").ToString().Substring(0, 35)
                    End If
                End If


                ' The bank address is split only once, so Bank Address 2 gets everything past the
                ' 35th character, which can be more than 35.
                If Not IsNothingOrEmptyString(dr("Beneficiary Bank Address 1")) Then
                    If dr("Beneficiary Bank Address 1").ToString().Length > 35 Then

                        dr("Beneficiary Bank Address 2") = dr("Beneficiary Bank Address 1").ToString().Substring(35)


                        dr("Beneficiary Bank Address 1") = dr("Beneficiary Bank Address 1").ToString().Substring(0, 35)

                    End If
                End If


            Next
            ' Runs after all rows are rewritten, so it sees the final cleaned values.
            GenerateTransactionCode()
        Catch ex As ArithmeticException
            ' Any ArithmeticException in the loop, including OverflowException, is reported
            ' against Amount for record lCount. The FormatException handler below does the same
            ' with its own message.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", lCount, " Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", lCount, " Amount"))
        End Try


    End Sub

    ''' <summary>
    ''' Runs in two passes over _PreviewTable. The first pass only detects problems across all rows
    ''' and asks the user once. The second pass rewrites each row, applying character replacement
    ''' and address redistribution only when the user accepted.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim lCount As Integer = 0
        Dim unAcceptedCharExists As Boolean
        Dim beneBankAddErr As Boolean
        Dim unAcceptedCharExists1, beneAddErr1 As Boolean
        Dim displayMessage As String = ""
        Dim sBeneName As String = ""
        Dim sBeneAdd As String = ""
        Dim sBeneBankAdd As String = ""
        ' Resets the answer so a No from an earlier run does not carry over.
        isAccept = True

        Try

            UnacceptedCharacters = ListOfLatinChar().Split(",")

            For Each dr As DataRow In _PreviewTable.Rows
                lCount = lCount + 1
                ' Only the listed ordinals inside the Select are touched, so the upper bound of 47
                ' is never used to index a column.
                For i As Integer = 0 To 47
                    Select Case i
                        Case 8,
                            9,
                            12,
                            13,
                            14,
                            17,
                            19,
                            21,
                            22,
                            23,
                            26,
                            27,
                            28,
                            29,
                            30,
                            34,
                            36
                            ' Each flag stays True once any row sets it, and the check is then
                            ' skipped. The prompt therefore reflects the whole table, not one row.
                            If unAcceptedCharExists = False Then
                                unAcceptedCharExists = CheckUnacceptedCharExists(dr(i).ToString())
                            End If
                            If unAcceptedCharExists1 = False Then
                                unAcceptedCharExists1 = ValidateIRTMSInvalidCharacters(dr(i).ToString())
                            End If
                    End Select
                Next
                sBeneName = dr("Beneficiary Name 1") + dr("Beneficiary Name 2")
                sBeneAdd = dr("Beneficiary Address 1") + dr("Beneficiary Address 2") + dr("Beneficiary Address 3")
                sBeneBankAdd = dr("Beneficiary Bank Address 1") + dr("Beneficiary Bank Address 2") + dr("Beneficiary Bank Address 3")
                ' Passes the joined, uncleaned name and address. CheckAddressFieldLength cleans
                ' them itself before choosing the 70 or 105 limit.
                If beneAddErr1 = False Then
                    beneAddErr1 = CheckAddressFieldLength(sBeneName, sBeneAdd, "Bene")
                End If

                If beneBankAddErr = False Then
                    ' A single space is passed as the name because the BeneBank branch uses only
                    ' the address.
                    beneBankAddErr = CheckAddressFieldLength(" ", sBeneBankAdd, "BeneBank")
                End If
            Next

            If unAcceptedCharExists = True Then
                displayMessage = displayMessage & vbNewLine & " *) Latin character with umlaut marks has been detected and it will be replaced with English character. "
            End If
            If unAcceptedCharExists1 = True Then
                displayMessage = displayMessage & vbNewLine & " *) Unpermitted SWIFT character has been detected and it will be replaced by space or @ to AT or & to AND. Replacement of @ to AT or & to AND may result in field length exceeded and data truncation may occur."
            End If
            If beneBankAddErr = True Then
                displayMessage = displayMessage & vbNewLine & " *) Beneficiary Bank Address has exceeded permitted length, part of the address will be shortened. "
            End If
            If beneAddErr1 = True Then
                displayMessage = displayMessage & vbNewLine & " *) Beneficiary Address has exceeded permitted length, part of the address will be shortened. "
            End If
            ' The prompt appears only if at least one flag is set. Clicking No keeps isAccept
            ' False for the rest of the run, but amounts and column 34 are still converted.
            If (unAcceptedCharExists1 = True) Or (unAcceptedCharExists = True) Or (beneBankAddErr = True) Or (beneAddErr1 = True) Then
                If System.Windows.Forms.MessageBox.Show("Would you like to proceed" + displayMessage + vbNewLine + vbNewLine + "Please click on [Yes] to accept or [No] to decline auto manipulation.", "COMSUITE Conversion Tool", System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
                    isAccept = False
                End If

            End If


            ' Restarts the 1-based record counter so exception messages from the second pass name
            ' the right record.
            lCount = 0

            For Each dr As DataRow In _PreviewTable.Rows
                lCount = lCount + 1
                If Not IsNothingOrEmptyString(dr("Amount")) Then

                    Dim sAmount As String = dr("Amount").ToString()
                    Dim decAmount As Decimal = 0

                    If Decimal.TryParse(sAmount, decAmount) AndAlso _DataModel.IsAmountInCents Then
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString) / 100
                    End If

                    Dim sCCode As String = dr("Currency").ToString.ToUpper()
                    If sCCode = "TWD" OrElse sCCode = "JPY" OrElse sCCode = "KRW" Then
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString()).ToString("###########0")
                    Else
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString()).ToString("###########0.00")
                    End If


                End If

                Dim sAcctNoBank As New StringBuilder(dr(34).ToString())

                For Each iLoc As Integer In ReplaceCharLocs
                    If iLoc < sAcctNoBank.Length AndAlso (CStr(sAcctNoBank.Chars(iLoc)) = "-" Or CStr(sAcctNoBank.Chars(iLoc)) = ":") Then
                        sAcctNoBank.Chars(iLoc) = " "c
                    End If
                Next

                dr(34) = sAcctNoBank.ToString()

                sAcctNoBank = Nothing

                For i As Integer = 0 To 47
                    Select Case i
                        Case 8,
                            9,
                            12,
                            13,
                            14,
                            17,
                            19,
                            21,
                            22,
                            23,
                            26,
                            27,
                            28,
                            29,
                            30,
                            34,
                            36
                            ' Replacement runs only if the flag was raised somewhere in the table
                            ' and the user accepted. Once that holds, it is applied to every
                            ' listed column of every row.
                            If unAcceptedCharExists = True AndAlso isAccept = True Then
                                dr(i) = ReplaceUnacceptedChar(dr(i).ToString())
                            End If

                            If unAcceptedCharExists1 = True AndAlso isAccept = True Then
                                dr(i) = RemoveIRTMSNonSWIFTCharacters(dr(i).ToString())
                            End If

                            ' This step also needs acceptance but does not depend on the scan
                            ' flags.
                            If ContainsNonPrintableChar(dr(i).ToString().Trim()) AndAlso isAccept = True Then
                                dr(i) = ReplacePrintableChar(dr(i).ToString())
                            End If
                            Dim sValue As New StringBuilder(dr(i).ToString())
                            ' Runs whatever the user answered. A value longer than one character
                            ' that starts with '-' or ':' gets a space there, so "-ABC" becomes "
                            ' ABC" while "-" alone stays unchanged.
                            If dr(i).ToString().Length > 1 Then


                                If CStr(sValue.Chars(0)) = "-" Or CStr(sValue.Chars(0)) = ":" Then
                                    sValue.Chars(0) = " "c

                                End If

                                dr(i) = sValue.ToString()
                            End If

                    End Select
                Next

                ' The parts are joined again after cleaning, so a shorter cleaned text is split
                ' from its new length. A joined text of 35 characters or fewer leaves the columns
                ' as they are.
                If isAccept = True Then
                    sBeneName = dr("Beneficiary Name 1") + dr("Beneficiary Name 2")
                    sBeneAdd = dr("Beneficiary Address 1") + dr("Beneficiary Address 2") + dr("Beneficiary Address 3")
                    sBeneBankAdd = dr("Beneficiary Bank Address 1") + dr("Beneficiary Bank Address 2") + dr("Beneficiary Bank Address 3")

                    ' For example, Name 1 of 30 and Name 2 of 10 give 40 characters, which become
                    ' 35 in Name 1 and 5 in Name 2.
                    If Not IsNothingOrEmptyString(sBeneName) Then
                        If sBeneName.Length > 35 Then
                            dr("Beneficiary Name 2") = sBeneName.Substring(35)
                            dr("Beneficiary Name 1") = sBeneName.Substring(0, 35)
                        End If
                    End If
                    ' Address 3 is cleared before the split and refilled only if Address 2 is
                    ' still over 35. For example, a joined 110 characters become 35, 35 and 40.
                    If Not IsNothingOrEmptyString(sBeneAdd) Then
                        If sBeneAdd.Length > 35 Then
                            dr("Beneficiary Address 3") = ""
                            dr("Beneficiary Address 2") = sBeneAdd.Substring(35)
                            dr("Beneficiary Address 1") = sBeneAdd.Substring(0, 35)
                        End If

                        If dr("Beneficiary Address 2").ToString().Length > 35 Then
                            dr("Beneficiary Address 3") = dr("Beneficiary Address 2").ToString().Substring(35)
                            dr("Beneficiary Address 2") = dr("Beneficiary Address 2").ToString().Substring(0, 35)

                        End If
                    End If

                    ' Only one split is made here, so Bank Address 2 can keep more than 35
                    ' characters unless the truncation below applies.
                    If Not IsNothingOrEmptyString(sBeneBankAdd) Then
                        If sBeneBankAdd.Length > 35 Then
                            dr("Beneficiary Bank Address 3") = ""
                            dr("Beneficiary Bank Address 2") = sBeneBankAdd.Substring(35)
                            dr("Beneficiary Bank Address 1") = sBeneBankAdd.Substring(0, 35)

                        End If
                    End If

                    ' Caps the address to the limit CheckAddressFieldLength uses. A two-line name
                    ' keeps at most 70 address characters (Address 3 cleared); otherwise Address 3
                    ' is cut to 35, for 105 in all. Because the flag is table-wide, the cap
                    ' applies to every row.
                    If beneAddErr1 = True Then
                        If (dr("Beneficiary Name 1").ToString.Length + dr("Beneficiary Name 2").ToString.Length) > 35 Then

                            If (dr("Beneficiary Address 2").ToString.Length >= 35) Then
                                dr("Beneficiary Address 2") = dr("Beneficiary Address 2").ToString.Substring(0, 35)
                                dr("Beneficiary Address 3") = ""
                            End If
                        Else
                            If (dr("Beneficiary Address 3").ToString.Length >= 35) Then
                                dr("Beneficiary Address 3") = dr("Beneficiary Address 3").ToString.Substring(0, 35)
                            End If
                        End If

                    End If

                    ' When any bank address exceeded 70, each row's Bank Address 2 is cut to 35,
                    ' capping the bank address at 70.
                    If beneBankAddErr = True AndAlso (dr("Beneficiary Bank Address 2").ToString.Length >= 35) Then
                        dr("Beneficiary Bank Address 2") = dr("Beneficiary Bank Address 2").ToString.Substring(0, 35)
                    End If
                End If

            Next
            GenerateTransactionCode()
        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", lCount, " Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", lCount, " Amount"))
        End Try
    End Sub


    ''' <summary>
    ''' This step is overridden with an empty body, so calling it does nothing for this format.
    ''' Character cleaning here happens in GenerateOutputFormat1 through ReplaceUnacceptedChar.
    ''' </summary>
    Protected Overrides Sub ReplaceSWIFTCharacters()

    End Sub
    ''' <summary>
    ''' Fills Transaction Code TR for rows that lack one by comparing bank and country fields
    ''' against "|"-separated lists from TblBankFields sample values. It then copies the code to
    ''' Transaction Code AR on every row.
    ''' </summary>
    Private Sub GenerateTransactionCode()
        ' Each list starts as the one-element array that splitting an empty string yields. It is
        ' replaced only when the matching BankSampleValue has content.
        Dim sBankNameList As String() = "".Split("|")
        Dim sBankCountryList As String() = "".Split("|")
        Dim sBankBranchNameList As String() = "".Split("|")
        Dim sBeneCountryList As String() = "".Split("|")
        Dim sCurrencyList As String() = "".Split("|")

        If Not IsNothingOrEmptyString(TblBankFields("Beneficiary Bank Name").BankSampleValue) Then
            sBankNameList = TblBankFields.Item("Beneficiary Bank Name").BankSampleValue.Split("|")
        End If

        If Not IsNothingOrEmptyString(TblBankFields("Beneficiary Bank Country").BankSampleValue) Then
            sBankCountryList = TblBankFields.Item("Beneficiary Bank Country").BankSampleValue.Split("|")
        End If

        If Not IsNothingOrEmptyString(TblBankFields("Beneficiary Bank Branch Name").BankSampleValue) Then
            sBankBranchNameList = TblBankFields.Item("Beneficiary Bank Branch Name").BankSampleValue.Split("|")
        End If

        If Not IsNothingOrEmptyString(TblBankFields("Beneficiary Country").BankSampleValue) Then
            sBeneCountryList = TblBankFields.Item("Beneficiary Country").BankSampleValue.Split("|")
        End If

        If Not IsNothingOrEmptyString(TblBankFields("Currency").BankSampleValue) Then
            sCurrencyList = TblBankFields("Currency").BankSampleValue.Split("|")
        End If

        Dim bBankNameFound As Boolean
        Dim bBankCountryFound As Boolean
        Dim bBankBranchNameFound As Boolean
        Dim bBeneCountryFound As Boolean
        Dim bCurrencyFound As Boolean

        For Each dr As DataRow In _PreviewTable.Rows
            ' Missing values are set to "" so the ToString calls and comparisons below see a plain
            ' string.
            If IsNothingOrEmptyString(dr("Transaction Code TR")) Then
                dr("Transaction Code TR") = ""
            End If

            If IsNothingOrEmptyString(dr("Beneficiary Bank Name")) Then
                dr("Beneficiary Bank Name") = ""
            End If
            If IsNothingOrEmptyString(dr("Beneficiary Bank Country")) Then
                dr("Beneficiary Bank Country") = ""
            End If
            If IsNothingOrEmptyString(dr("Beneficiary Bank Branch Name")) Then
                dr("Beneficiary Bank Branch Name") = ""
            End If
            If IsNothingOrEmptyString(dr("Beneficiary Country")) Then
                dr("Beneficiary Country") = ""
            End If
            If IsNothingOrEmptyString(dr("Currency")) Then
                dr("Currency") = ""
            End If
            ' Rows that already have a code keep it; only empty ones are derived. A non-negative
            ' BinarySearchCI result counts as found.
            If IsNothingOrEmptyString(dr("Transaction Code TR")) Then
                bBankNameFound = BinarySearchCI(sBankNameList, dr("Beneficiary Bank Name").ToString()) >= 0
                bBankCountryFound = BinarySearchCI(sBankCountryList, dr("Beneficiary Bank Country").ToString()) >= 0
                bBankBranchNameFound = BinarySearchCI(sBankBranchNameList, dr("Beneficiary Bank Branch Name").ToString()) >= 0
                bBeneCountryFound = BinarySearchCI(sBeneCountryList, dr("Beneficiary Country").ToString()) >= 0
                bCurrencyFound = BinarySearchCI(sCurrencyList, dr("Currency").ToString()) >= 0

                ' And binds tighter than Or, so the country test means bank country found, or bank
                ' country empty with beneficiary country found. For example, a found bank name, an
                ' empty bank country and a found beneficiary country give BT. A row that matches
                ' nothing gives FR.
                If bBankNameFound And (bBankCountryFound Or dr("Beneficiary Bank Country").ToString() = "" And bBeneCountryFound) Then
                    dr("Transaction Code TR") = "BT"
                ElseIf bBankNameFound And bBankBranchNameFound Then
                    dr("Transaction Code TR") = "BT"
                ElseIf bCurrencyFound And (bBankCountryFound Or dr("Beneficiary Bank Country").ToString() = "" And bBeneCountryFound) Then
                    dr("Transaction Code TR") = "DT"
                Else
                    dr("Transaction Code TR") = "FR"
                End If
            End If

            ' Runs for every row, so the AR code always mirrors the final TR code.
            dr("Transaction Code AR") = dr("Transaction Code TR").ToString()

        Next

    End Sub

    ''' <summary>
    ''' Reads every CHARACTER element of UnacceptedChar.xml in the application base directory. It
    ''' collects UNACCEPTED and ACCEPTED attribute values into comma-joined lists, stores the
    ''' accepted list in AcceptedCharacters and returns the unaccepted list.
    ''' </summary>
    Function ListOfLatinChar() As String
        Dim strUnacceptedChar As String = ""
        Dim strAcceptedChar As String = ""
        Dim file As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UnacceptedChar.xml")
        Dim objXmlReader As New XmlTextReader(file)
        ' With no resolver set, the reader does not fetch external resources that the XML refers
        ' to.
        objXmlReader.XmlResolver = Nothing
        Try

            While objXmlReader.Read

                ' The two lists stay paired by position only when each CHARACTER element carries
                ' both attributes.
                If objXmlReader.Name.ToString() = "CHARACTER" AndAlso objXmlReader.HasAttributes Then
                    While (objXmlReader.MoveToNextAttribute)
                        If objXmlReader.Name = "UNACCEPTED" Then
                            strUnacceptedChar = strUnacceptedChar & objXmlReader.Value & ","
                        End If

                        If objXmlReader.Name = "ACCEPTED" Then
                            strAcceptedChar = strAcceptedChar & objXmlReader.Value & ","
                        End If
                    End While
                End If

            End While
            ' Drops the trailing comma. If no value of a kind was found, the string is empty and
            ' Remove throws, which the handler below rethrows.
            strUnacceptedChar = strUnacceptedChar.Remove(strUnacceptedChar.Length - 1, 1)
            strAcceptedChar = strAcceptedChar.Remove(strAcceptedChar.Length - 1, 1)

            AcceptedCharacters = strAcceptedChar.Split(",")
        Catch ex As Exception
            ' The rethrown plain Exception keeps only the original message, not the original
            ' exception type.
            Throw New Exception(ex.Message.ToString())
        Finally
            objXmlReader.Close()
        End Try
        Return strUnacceptedChar
    End Function
    ''' <summary>
    ''' Returns True as soon as any unaccepted entry appears in the value, and False when none does.
    ''' </summary>
    Function CheckUnacceptedCharExists(ByVal sFieldValue As String) As Boolean

        ' Each entry is converted to a Char, so only its first character is looked for.
        For Each objUnacceptableChar As Char In UnacceptedCharacters
            If (sFieldValue.Contains(objUnacceptableChar)) Then
                Return True
            End If

        Next
        Return False

    End Function

    ''' <summary>
    ''' Returns True when the address, after the same cleaning ReplaceUnacceptedChar and
    ''' RemoveIRTMSNonSWIFTCharacters give, is over its limit. Otherwise the function ends without a
    ''' Return and yields False.
    ''' </summary>
    Function CheckAddressFieldLength(ByVal Name As String, ByVal Address As String, ByVal Field As String) As Boolean

        Name = ReplaceUnacceptedChar(Name.ToString())
        Address = ReplaceUnacceptedChar(Address.ToString())


        Name = RemoveIRTMSNonSWIFTCharacters(Name.ToString())
        Address = RemoveIRTMSNonSWIFTCharacters(Address.ToString())

        ' For Bene, name and address share 140 characters in 35-character lines. A name over 35
        ' leaves 70 for the address, otherwise 105. For example, a name of 40 with an address of
        ' 80 returns True, while a name of 20 with the same address returns False.
        If Field = "Bene" Then
            If Name.Length > 35 Then
                If Address.Length > 70 Then
                    Return True
                End If
            Else
                If Address.Length > 105 Then
                    Return True
                End If
            End If
        Else
            ' Any other Field value ignores Name and limits the address to 70.
            If Address.Length > 70 Then
                Return True
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns True when the cleaned name is over 70 characters, that is, more than two
    ''' 35-character lines; otherwise it falls through to False.
    ''' </summary>
    Function CheckNameFieldLength(ByVal Name As String) As Boolean

        Name = ReplaceUnacceptedChar(Name.ToString())
        Name = RemoveIRTMSNonSWIFTCharacters(Name.ToString())

        If Name.Length > 70 Then
            Return True
        End If

    End Function
    ''' <summary>
    ''' Maps each listed unaccepted character to its paired accepted text, then turns any character
    ''' outside a fixed set of letters, digits, whitespace and punctuation into a space. Nothing and
    ''' empty input are returned unchanged.
    ''' </summary>
    Function ReplaceUnacceptedChar(ByVal sFieldValue As String) As String
        ' The character class is negated, so the pattern matches any single character that is not
        ' an ASCII letter, digit, whitespace or one of the listed symbols. Regex.Escape guards the
        ' symbols that have meaning in a pattern.
        Dim strPattern As String = "[^0-9A-Za-z\s" + Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|" + "\") + "\-\=\]]"
        Dim rgx As New Regex(strPattern, RegexOptions.Compiled)
        Dim i As Integer


        If IsNothingOrEmptyString(sFieldValue) Then
            Return sFieldValue
        End If

        ' The index i advances on every entry, whether or not it matched, so it stays aligned with
        ' AcceptedCharacters. The replacement may be longer than one character.
        For Each objUnacceptableChar As Char In UnacceptedCharacters
            If (sFieldValue.Contains(objUnacceptableChar)) Then
                sFieldValue = sFieldValue.Replace(objUnacceptableChar, AcceptedCharacters(i))
            End If
            i = i + 1
        Next
        ' Runs after the mapping, so mapped text made of allowed characters survives. Anything
        ' else left over is blanked; for example, "A§B" becomes "A B".
        sFieldValue = rgx.Replace(sFieldValue.ToString(), " ")
        Return sFieldValue
    End Function

End Class
