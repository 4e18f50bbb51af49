' Merges the rows of a payment preview table into one row per distinct combination of group-by
' values, then rebuilds the header, trailer, formatting and validation results for the merged
' data. GenerateConsolidatedData replaces _PreviewTable with the merged rows and then calls the
' ValidateDataLength and ConversionValidation overrides defined here, so both always read the
' post-consolidation table. The other members check IBAN check digits, settlement currencies and
' purpose thresholds. They also load character replacement lists from an XML file and lay out bank
' name and address text in 35- and 70-character blocks. ReplaceUnacceptedChar pairs
' UnacceptedCharacters by position with the AcceptedCharacters array that ListOfLatinChar fills.
Imports System.Xml
Imports System.Text
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions


Partial Public Class GCMSPlusISOFormat
    Inherits BaseFileFormat

#Region "Variables"
#End Region

#Region "Property"

#End Region

#Region "Functions/Subroutine"
    ''' <summary>
    ''' Generate the consolidated data based on group by and reference fields and populate the consolidated data in the _consolidatedData and _consolidatedDataView 
    ''' data members.  And assigned to the _PreviewTable
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        ' With no group-by fields nothing is merged, and the preview table and IsConsolidated are
        ' left as they are.
        If GroupByFields.Count = 0 Then Exit Sub

        ' Grouping only on "Consolidate Field" is meaningful only if at least one row carries a
        ' non-blank value there. Otherwise every row would share the same empty key and collapse
        ' into one row.
        If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") = True Then
            'this is possible if the group by field is only select the "Consolidate Field"
            'then we need to check whether the user has enter any value for this "Consolidate Field" or not.
            'if the user did not enter any value in "Consolidate Field" then we just set the IsConsolidated to false
            'and export the original file.

            Dim HasConsolidateFieldValue As Boolean = False
            For Each dr As DataRow In _PreviewTable.Rows
                If dr("Consolidate Field").ToString.Trim <> String.Empty Then
                    HasConsolidateFieldValue = True
                    Exit For
                End If
            Next

            If HasConsolidateFieldValue = False Then
                Me.IsConsolidated = False
                Exit Sub
            End If
        End If

        ' Both arrays get at least one slot even when the source list is empty, so the
        ' GetUpperBound loops below still run once over a blank entry that they skip.
        Dim vGroupByFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        ' Column 0 holds the text placed in front of the joined values, and column 1 holds the
        ' reference field name. For example, prefix "INV:" on field "Ref" for two rows with "A1"
        ' and "B2" gives "INV:A1,B2".
        Dim vReferenceFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String

        vReferenceFields(0, 0) = ""
        vReferenceFields(0, 1) = ""

        For i As Integer = 0 To GroupByFields.Count - 1
            vGroupByFields(i) = GroupByFields(i)
        Next

        For i As Integer = 0 To ReferenceFields.Count - 1
            ' AppendText may be shorter than ReferenceFields; reference fields without a matching
            ' prefix get an empty prefix.
            If i < AppendText.Count Then
                vReferenceFields(i, 0) = AppendText(i)
            Else
                vReferenceFields(i, 0) = ""
            End If
            vReferenceFields(i, 1) = ReferenceFields(i)
        Next

        Dim strFilter As String = String.Empty
        Dim lstFilter As New List(Of String)
        Dim decValue As Decimal = 0
        ' Holds one running joined string per reference field, so at most 31 reference fields fit.
        ' A higher index throws and is reported through the outer catch.
        Dim ucIstrValue(30) As String


        Try
            ' The view is bound to _PreviewTable itself, so changes made through it, such as the
            ' amount negation and the first-row amount write below, land in the preview rows.
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable
            For Each col As DataColumn In _PreviewTable.Columns
                ' Every consolidated column is String, so the summed and formatted amounts are
                ' stored as text.
                _consolidatedData.Columns.Add(col.ColumnName, GetType(String))
            Next

            ' Rewrites each group-by name to the exact casing of the matching template key,
            ' because the ContainsKey check and the row lookups below are case-sensitive.
            For i As Integer = 0 To vGroupByFields.GetUpperBound(0)
                If vGroupByFields(i).Trim.Length = 0 Then Continue For
                For Each field As String In TblBankFields.Keys
                    If field.ToUpper = vGroupByFields(i).ToUpper Then
                        vGroupByFields(i) = field
                    End If
                Next
            Next

            ' Any group-by name that still does not match a template key stops consolidation with
            ' an exception.
            For Each field As String In vGroupByFields
                If TblBankFields.ContainsKey(field) = False Then
                    Throw New Exception("Group by field not defined in Master Template")
                End If
            Next

            ' Builds one DataView filter per distinct combination of group-by values, in the order
            ' each combination first appears, so output rows follow first-occurrence order. For
            ' example, group values "SGD" and "123" give "[Currency] = 'SGD' AND [Account] =
            ' '123'", with column names and quotes escaped.
            For Each dr As DataRow In _PreviewTable.Rows
                strFilter = "1=1"
                For Each GroupBy As String In vGroupByFields
                    If HelperModule.IsNothingOrEmptyString(GroupBy) Then Continue For
                    strFilter = String.Format("{0} AND {1} = '{2}'", strFilter, EscapeSpecialCharsForColumnName(GroupBy), EscapeSingleQuote(dr(GroupBy).ToString))
                Next

                ' The "1=1" seed only avoids a leading AND. Stripping it leaves an empty filter
                ' when every group-by name was blank, and empty filters are not added.
                strFilter = strFilter.Replace("1=1 AND ", "")
                strFilter = strFilter.Replace("1=1", "")

                If strFilter <> "" AndAlso lstFilter.IndexOf(strFilter) = -1 Then lstFilter.Add(strFilter)
            Next

            ' Reference field names are matched to template casing the same way as the group-by
            ' names. Blank names stay blank and are skipped everywhere below.
            For i As Integer = 0 To vReferenceFields.GetUpperBound(0)
                If vReferenceFields(i, 1).Trim.Length = 0 Then Continue For
                For Each field As String In TblBankFields.Keys
                    If field.ToUpper = vReferenceFields(i, 1).ToUpper Then
                        vReferenceFields(i, 1) = field
                    End If
                Next
            Next


            Dim drCons As DataRow
            For j As Integer = 0 To vReferenceFields.GetUpperBound(0)
                If vReferenceFields(j, 1).Trim.Length > 0 Then
                    If TblBankFields.ContainsKey(vReferenceFields(j, 1).ToString) = False Then
                        Throw New Exception("Reference field not defined in Master Template")
                    End If
                End If
            Next

            'At this point, the lstFilter contains the criteria list

            For Each strFtr As String In lstFilter
                ' The filter narrows the view to the rows of one group. Each pass sums their
                ' amounts and appends their reference values.
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = strFtr
                If _consolidatedDataView.Count > 0 Then
                    'There are records existing in this criteria

                    'Reset the IstrValue
                    For i As Integer = 0 To vReferenceFields.GetUpperBound(0)
                        If vReferenceFields(i, 1) <> "" Then
                            ' Each group restarts its joined strings from the prefix, so values
                            ' never carry over from the previous group.
                            ucIstrValue(i) = vReferenceFields(i, 0).ToString
                        End If
                    Next
                    decValue = 0
                    For Each drv As DataRowView In _consolidatedDataView
                        ' With the negative-payment option, each amount is negated in the preview
                        ' row itself before it is summed, so the sum and the source rows both
                        ' carry the negated sign.
                        If _isNegativePaymentOption = True Then
                            drv(_amountFieldName) = (Convert.ToDecimal(drv(_amountFieldName).ToString())) * -1
                        End If

                        decValue += Convert.ToDecimal(drv(_amountFieldName).ToString())

                        For i As Integer = 0 To vReferenceFields.GetUpperBound(0)
                            If vReferenceFields(i, 1).Trim.Length = 0 Then Continue For
                            ' Each value is followed by a comma, and the trailing comma is cut off
                            ' when the consolidated row is filled.
                            ucIstrValue(i) = ucIstrValue(i) & drv(vReferenceFields(i, 1).ToString) & ","
                        Next
                    Next
                End If

                'Add the row
                drCons = _consolidatedData.NewRow

                ' The first row of the group acts as the template for the merged row. Its amount
                ' is overwritten with the group total, and its other field values are copied as
                ' they are.
                _consolidatedDataView(0)(_amountFieldName) = decValue.ToString

                For Each Field As String In TblBankFields.Keys
                    drCons(Field) = _consolidatedDataView(0)(Field)
                    drCons(_amountFieldName) = decValue.ToString

                    If drCons(_amountFieldName).ToString <> String.Empty Then
                        ' Decimal places follow the currency: three for TND, KWD, BHD and OMR,
                        ' none for TWD, JPY, KRW, VND and CLP, and two for all others. For
                        ' example, USD rows of 100.5 and 200 give "300.50". These lines read the
                        ' "Currency" and "Amount" columns by name.
                        Select Case drCons("Currency").ToString.ToUpper()
                            Case "TND", "KWD", "BHD", "OMR"
                                drCons("Amount") = Convert.ToDecimal(drCons("Amount").ToString).ToString("###########0.000")
                            Case "TWD", "JPY", "KRW", "VND", "CLP"
                                drCons("Amount") = Convert.ToDecimal(drCons("Amount").ToString).ToString("###########0")
                            Case Else
                                drCons("Amount") = Convert.ToDecimal(drCons("Amount").ToString).ToString("###########0.00")
                        End Select
                    End If
                Next


                For i As Integer = 0 To vReferenceFields.GetUpperBound(0)
                    If vReferenceFields(i, 1).Trim.Length = 0 Then Continue For
                    ' Removes the trailing comma added by the last appended value, for example
                    ' "INV:A1,B2," becomes "INV:A1,B2".
                    drCons(vReferenceFields(i, 1)) = ucIstrValue(i).Substring(0, ucIstrValue(i).Length - 1)
                Next

                _consolidatedData.Rows.Add(drCons)
            Next

            ' The record count is taken before the preview table is replaced, so it reports the
            ' number of rows that went into consolidation.
            _totalRecordCount = _PreviewTable.Rows.Count

            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                ' The preview table is swapped for a copy of the merged rows only when at least
                ' one row was produced. Otherwise the original rows stay in place.
                _PreviewTable.Rows.Clear()
                _PreviewTable = _consolidatedData.Copy()
            Else
                _consolidatedRecordCount = 0
            End If

            'refresh the validation error list to reset the validation status
            ValidationErrors.Clear()

            'Regenerate the Header after removing the group and reference field
            Me.GenerateHeader()

            'Regenerate the Trailer after removing the group and reference field
            Me.GenerateTrailer()

            'Format the consolidated output
            Me.FormatOutput()

            'validate the data length of the consolidated output
            Me.ValidateDataLength()

            'validate the mandatory field of the consolidated output
            Me.ValidateMandatoryFields()

            'validate the consolidated output
            Me.Validate()

            'validate the decimal conversion for Amount after consolidate.
            Me.ConversionValidation()

        Catch ex As Exception
            ' Any failure in the steps above, including the validation calls, is rethrown with
            ' only its message kept behind a consolidation prefix.
            Throw New Exception("Error on Consolidating records : " & ex.Message.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Compares each template field of each preview row with its allowed length and adds one
    ''' FileFormatError per overflow. The record number in each error is 1-based.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        'We need to check the additional business rule here
        Try
            Dim objFileFormatError As FileFormatError
            Dim RecNo As Integer = 0

            For Each dr As DataRow In _PreviewTable.Rows
                For Each sKey As String In TblBankFields.Keys
                    Select Case sKey
                        Case "Amount"
                            Select Case dr("Currency").ToString.ToUpper()
                                ' Amounts in the zero-decimal currencies are capped at 14
                                ' characters whatever the template length is. Other currencies use
                                ' the template DataLength. Either kind of Amount overflow always
                                ' sets _ErrorAtMandatoryField.
                                Case "TWD", "JPY", "KRW", "VND", "CLP"
                                    If dr(sKey).ToString.Length > 14 Then
                                        'Main Amount Field is allowed to have maximum 14 length
                                        objFileFormatError = New FileFormatError
                                        objFileFormatError.ColumnName = sKey
                                        objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns(sKey).Ordinal + 1
                                        objFileFormatError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", RecNo + 1, sKey, "14. Maximum length is '14' for Currency code: TWD, JPY, KRW, VND and CLP")
                                        objFileFormatError.RecordNo = RecNo + 1
                                        _ValidationErrors.Add(objFileFormatError)
                                        _ErrorAtMandatoryField = True
                                    End If
                                Case Else ' Other currencies
                                    If dr(sKey).ToString.Length > TblBankFields(sKey).DataLength.Value Then
                                        objFileFormatError = New FileFormatError
                                        objFileFormatError.ColumnName = sKey
                                        objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns(sKey).Ordinal + 1
                                        objFileFormatError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", RecNo + 1, sKey, TblBankFields(sKey).DataLength.Value)
                                        objFileFormatError.RecordNo = RecNo + 1
                                        _ValidationErrors.Add(objFileFormatError)
                                        _ErrorAtMandatoryField = True
                                    End If
                            End Select
                        Case Else
                            If dr(sKey).ToString.Length > TblBankFields(sKey).DataLength.Value Then
                                objFileFormatError = New FileFormatError
                                objFileFormatError.ColumnName = sKey
                                objFileFormatError.ColumnOrdinalNo = _PreviewTable.Columns(sKey).Ordinal + 1
                                objFileFormatError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", RecNo + 1, sKey, TblBankFields(sKey).DataLength.Value)
                                objFileFormatError.RecordNo = RecNo + 1
                                _ValidationErrors.Add(objFileFormatError)
                                ' A non-amount field that is too long is always reported. It sets
                                ' the mandatory-error flag only when the field cannot be
                                ' auto-trimmed.
                                If IsAutoTrimmable(sKey) = False Then _ErrorAtMandatoryField = True
                            End If
                    End Select
                Next
                RecNo = RecNo + 1
            Next
        Catch ex As Exception
            ' Any failure, for example a row without a template column, is rethrown as
            ' MagicException with the original message appended.
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the amount column of every preview row after formatting. Rows whose amount does not
    ''' parse as Decimal are skipped entirely.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim decAmount As Decimal = 0
        Dim recNo As Integer = 0

        For Each dr As DataRow In _PreviewTable.Rows

            If Decimal.TryParse(CStr(dr(_amountFieldName)), decAmount) Then

                ' After consolidation, a zero or negative total becomes a recorded validation
                ' error. Without consolidation it only sets _ErrorAtMandatoryField and adds no
                ' error entry.
                If IsConsolidated Then
                    If decAmount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, _
                                            String.Format(MsgReader.GetString("E09050082"), "Record", recNo + 1, _amountFieldName), recNo + 1, True)
                    End If
                Else
                    If decAmount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If

                End If
                ' An amount longer than the template length sets the mandatory-error flag without
                ' adding an error entry.
                If dr(_amountFieldName).ToString().Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            recNo = recNo + 1
        Next
    End Sub

    ''' <summary>
    ''' Encrypts argInputFile to argOutputFile as ASCII-armored output for the mygiro_normal
    ''' recipient and blocks until the encryption program exits.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, _
                                    ByVal argInputFile As String, ByVal argOutputFile As String)

        ' The GnuPG home directory is the folder holding the gpg program, and that folder's
        ' keyring must hold the mygiro_normal recipient key.
        Dim GPGEXEPath As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim arg As String = " --output """ & argOutputFile & """ -er mygiro_normal  --armor """ & argInputFile & """"
        ' Prepends --homedir so the full argument list reads: --homedir "dir" --output "out" -er
        ' mygiro_normal --armor "in". All paths are quoted so that spaces survive.
        arg = "--homedir """ & GPGEXEPath & """" & arg
        Dim proc As Process = Process.Start(GiroGPG, arg)
        proc.WaitForExit()
        ' A non-zero exit code is treated as failure, and the process object is disposed before
        ' the exception is thrown.
        If proc.ExitCode <> 0 Then
            proc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If
        proc.Close()
        proc.Dispose()

    End Sub
    ''' <summary>
    ''' Returns True only when cur matches one entry of the comma-separated list kept in the
    ''' Currency field's DefaultValue, ignoring case. Entries are compared as they stand, without
    ''' trimming, and an empty or missing default gives False.
    ''' </summary>
    Private Function IsValidSettlementAC(ByVal cur As String) As Boolean
        Dim validCur As String
        Dim b As Boolean = False
        If HelperModule.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) = False Then
            If TblBankFields("Currency").DefaultValue.Length > 0 Then
                Dim validCurs() As String = TblBankFields("Currency").DefaultValue.Split(","c)
                For Each validCur In validCurs
                    If cur.Equals(validCur, StringComparison.InvariantCultureIgnoreCase) Then
                        b = True
                        Exit For
                    End If
                Next

            End If
        End If
        Return b
    End Function

    ''' <summary>
    ''' Applies the mod-97 IBAN check. The first four characters move to the end, each uppercase
    ''' letter A to Z becomes 10 to 35, and the long digit string is reduced to its remainder modulo
    ''' 97. The account is valid when that remainder is 1.
    ''' </summary>
    Private Function IsValidIBANAccount(ByVal AcNo As String) As Boolean

        Dim my_acc As String = ""
        Dim sBoxNum As String = ""
        Dim b As Boolean = False
        Dim sReminder As StringBuilder
        Dim myremind As String = ""
        Dim iChar As Integer = 0
        Dim sChar As Char = "A"c

        ' AcNo must have at least four characters, or Substring throws.
        my_acc = AcNo.Substring(4) & AcNo.Substring(0, 4)
        sReminder = New StringBuilder(my_acc)
        iChar = 10
        Do
            ' Letters are replaced in alphabetical order A to Z. Since the replacement digits
            ' contain no letters, one pass per letter is enough.
            sReminder.Replace(sChar.ToString, iChar.ToString)
            sChar = Chr(Asc(sChar) + 1)
            iChar = iChar + 1
        Loop Until iChar > 35


        myremind = sReminder.ToString


        ' The number is too long for a Long, so it is reduced five digits at a time. For example,
        ' a leading chunk "12345" gives 12345 mod 97 = 26, and "26" is then placed in front of the
        ' remaining digits.
        Do While Len(myremind) > 5
            sBoxNum = Left(myremind, 5)

            If Len(myremind) > 5 Then
                myremind = Right(myremind, Len(myremind) - 5)
            End If
            myremind = Str(CLng(Format(sBoxNum, "")) Mod 97) & myremind
        Loop

        If CLng(Format(myremind, "")) Mod 97 = 1 Then
            b = True
        Else
            b = False
        End If

        Return b
    End Function

    ''' <summary>
    ''' Returns True only for currency "MYR", which is matched with case, and an amount strictly
    ''' above sampleAmt. An amount equal to the threshold returns False.
    ''' </summary>
    Private Function isPurposeRequired(ByVal cur As String, ByVal Amt As Double, ByVal sampleAmt As Double) As Boolean

        If cur.Equals("MYR") = True Then

            If Amt > sampleAmt Then
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Appends spaces until src reaches max_len characters. A string already at or beyond max_len
    ''' is left unchanged, because the loop then runs zero times.
    ''' </summary>
    Private Sub PadTrailingSpaces(ByRef src As String, ByVal max_len As Integer)

        Dim i As Integer = 0
        Dim spaces As Integer = max_len - src.Length
        For i = 1 To spaces Step 1
            src = src + " "
        Next

    End Sub
    ''' <summary>
    ''' Performs the same five-digit mod-97 reduction as IsValidIBANAccount but takes a string that
    ''' is already rearranged and all digits. It returns True when the remainder is 1.
    ''' </summary>
    Public Function validate_iban(ByVal myaccount As String) As Boolean
        Dim myString As String = ""
        Dim sBoxNum As String = ""

        myString = myaccount
        Do While Len(myString) > 5
            sBoxNum = Left(myString, 5)
            If Len(myString) > 5 Then
                myString = Right(myString, Len(myString) - 5)
            End If
            myString = Str(CLng(Format(sBoxNum, "")) Mod 97) & myString
        Loop


        If CLng(Format(myString, "")) Mod 97 = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads UnacceptedChar.xml from the application base directory. From every CHARACTER element
    ''' it collects the UNACCEPTED and ACCEPTED attribute values in document order, so the two lists
    ''' line up by position.
    ''' </summary>
    Public Function ListOfLatinChar() As String

        Dim UnacceptedChar As String = ""
        Dim AcceptedChar As String = ""
        Dim UnacceptedPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UnacceptedChar.xml")
        Dim reader As XmlTextReader = New XmlTextReader(UnacceptedPath)
        ' Setting XmlResolver to Nothing stops the reader from resolving external resources
        ' referenced by the file.
        reader.XmlResolver = Nothing

        Try
            'The Characters XML are read till end of file

            While reader.Read()
                If reader.Name.ToString = "CHARACTER" Then
                    If reader.HasAttributes Then


                        While reader.MoveToNextAttribute()
                            'Pick character where it equals to 'Unacceptable'

                            If reader.Name = "UNACCEPTED" Then
                                UnacceptedChar = UnacceptedChar + reader.Value + ","
                            End If

                            If reader.Name = "ACCEPTED" Then
                                AcceptedChar = AcceptedChar + reader.Value + ","
                            End If
                        End While

                    End If
                End If
            End While

            ' Removes the trailing comma from each list. A file with no entries leaves empty
            ' strings, so Remove throws and the catch rethrows only its message.
            UnacceptedChar = UnacceptedChar.Remove(UnacceptedChar.Length - 1, 1)
            AcceptedChar = AcceptedChar.Remove(AcceptedChar.Length - 1, 1)
            ' AcceptedCharacters is filled as a side effect, and ReplaceUnacceptedChar uses it as
            ' the replacement table. The unaccepted list is returned as a comma-joined string
            ' instead.
            AcceptedCharacters = AcceptedChar.Split(","c)

            Return UnacceptedChar
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString())
        Finally
            reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns True as soon as any character from UnacceptedCharacters occurs in the value.
    ''' </summary>
    Public Function CheckUnacceptedCharExists(ByVal sFieldValue As String) As Boolean
        For Each ch As Char In UnacceptedCharacters
            If sFieldValue.Contains(ch) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function ReplaceUnacceptedChar(sFieldValue As String) As String
        ' Characters outside digits, ASCII letters, whitespace and the listed punctuation are
        ' turned into spaces after the table-driven replacements below.
        Dim pattern As String = "[^0-9A-Za-z\s" & Regex.Escape("@#%&*()_+;:""'<>,.?/~`!$^[{}|\") & "\-\=\]]"
        Dim reg As New Regex(pattern, RegexOptions.Compiled)

        If HelperModule.IsNothingOrEmptyString(sFieldValue) Then Return sFieldValue

        Dim i As Integer
        ' The counter advances for every entry, matched or not, so the i-th unaccepted character
        ' is always replaced by AcceptedCharacters(i).
        For Each ch As Char In UnacceptedCharacters
            If sFieldValue.Contains(ch) Then
                sFieldValue = sFieldValue.Replace(ch, AcceptedCharacters(i))
            End If
            i = i + 1
        Next

        ' For example, a character missing from the replacement table and outside the allowed set,
        ' such as "ñ", comes out as a single space.
        sFieldValue = reg.Replace(sFieldValue.ToString(), " ")

        Return sFieldValue
    End Function
    ''' <summary>
    ''' Returns the combined length of the bank name and address after laying out the name as a
    ''' 35-character first line. The word that crosses column 35 moves to the address or is appended
    ''' after the padding. BankName and BankAddress are ByVal, so the caller's strings are not
    ''' changed.
    ''' </summary>
    Public Function CheckAddressFieldLength(ByVal BankName As String, ByVal BankAddress As String, ByVal Field As String, ByVal vBTDT As Boolean) As Integer
        Dim comparestr As String
        Dim lastSpaceIndex As Int16

        ' The Vietnam layout applies only when vBTDT is set. There, "Interm" names are cleaned of
        ' unaccepted characters and wrapped, "Bene" names are padded to 70, and any other field
        ' just gets one extra address space.
        If HelperModule.GCMSPLUSISOCOUNTRY.Equals("VIETNAM") AndAlso vBTDT Then

            If Field = "Interm" Then
                BankName = ReplaceUnacceptedChar(BankName.ToString())
                BankAddress = ReplaceUnacceptedChar(BankAddress.ToString())
                If BankName.ToString.Length >= 35 Then
                    comparestr = BankName.ToString.Substring(0, 35)
                    If Not (comparestr(34).Equals(" ")) Then
                        ' For "FIRST NATIONAL BANK OF THE NORTHERN REGION", the last space within
                        ' 35 characters is at index 26. The name becomes "FIRST NATIONAL BANK OF
                        ' THE " padded to 35, and "NORTHERN REGION" is appended after the padding
                        ' because 35+15 is at most 70.
                        lastSpaceIndex = CType(comparestr.LastIndexOf(" "), Int16)
                        comparestr = BankName.ToString().Substring(lastSpaceIndex + 1)
                        BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)
                        If (35 + comparestr.Length) <= 70 Then
                            PadTrailingSpaces(BankName, 35)
                        End If
                        BankName = BankName + comparestr
                    End If
                End If

            ElseIf (Field = "Bene") Then
                If BankName.ToString.Length < 70 Then
                    PadTrailingSpaces(BankName, 70)
                Else
                    BankAddress = BankAddress + " "
                End If

            Else
                BankAddress = BankAddress + " "
            End If
        Else
            If BankName.ToString.Length >= 35 Then
                comparestr = BankName.ToString.Substring(0, 35)
                If Not (comparestr(34).Equals(" ")) Then
                    ' Using the same name, this branch pads "FIRST NATIONAL BANK OF THE " to 35
                    ' and moves "NORTHERN REGION " to the front of the address. A name with no
                    ' space in its first 35 characters gives an index of -1, so the whole name
                    ' moves to the address.
                    lastSpaceIndex = CType(comparestr.LastIndexOf(" "), Int16)
                    comparestr = BankName.ToString().Substring(lastSpaceIndex + 1)
                    BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)
                    PadTrailingSpaces(BankName, 35)
                    BankAddress = comparestr + " " + BankAddress
                Else
                    BankAddress = BankName.ToString.Substring(35) + " " + BankAddress
                End If
            Else
                PadTrailingSpaces(BankName, 35)
            End If
            ' The code to be used to make the name address optional
            If (vBTDT = False) Then
                ' Outside the Vietnam layout, when vBTDT is False and a SWIFT BIC length is set, a
                ' "BeneBank" name and address are replaced by the fixed text "A:SWIFTBIC" and a
                ' single space, giving a total length of 11.
                If lenSWIFTBIC > 0 Then
                    If (Field = "BeneBank") Then
                        BankAddress = " "
                        BankName = "A:SWIFTBIC"
                    End If
                End If
            End If

        End If
        Return BankName.ToString().Length + BankAddress.ToString().Length
    End Function
    ''' <summary>
    ''' Checks for a word crossing column 35 and then column 70 by splitting the name at the last
    ''' space before each boundary and rejoining the two parts. It returns the resulting name
    ''' length.
    ''' </summary>
    Public Function CheckNameFieldLength(ByVal BankName As String) As Integer
        Dim comparestr As String
        Dim lastSpaceIndex As Int16
        If (BankName.ToString().TrimEnd().Length >= 35) Then
            comparestr = BankName.ToString()
            If (Not String.Equals(comparestr(34), " ")) Then
                lastSpaceIndex = CType(comparestr.Substring(0, 34).LastIndexOf(" "), Int16)
                comparestr = BankName.ToString().Substring(lastSpaceIndex + 1)
                BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)
                BankName = BankName + comparestr
            End If
        End If
        If (BankName.ToString().Length >= 70) Then
            comparestr = BankName.ToString()
            If Not (String.Equals(comparestr(69), " ")) Then
                lastSpaceIndex = CType(comparestr.Substring(0, 69).LastIndexOf(" "), Int16)
                comparestr = BankName.ToString().Substring(lastSpaceIndex + 1)
                BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)
                BankName = BankName + comparestr
            End If
        End If
        Return BankName.ToString().Length
    End Function
    ''' <summary>
    ''' Builds the intermediary bank text into the ByRef argument as a 35-character name block, then
    ''' a 70-character address block, then the country. This happens whenever any of name, address
    ''' or country is non-blank.
    ''' </summary>
    Public Sub IntermediaryBankBranchAddress(ByRef IntmBankBranchAddress As String, ByVal BankName As String, ByVal BankAddress As String, ByVal BankCountry As String, ByVal IntmSWIFTBIC As String, ByVal IsAccepted As Boolean)
        If BankName.ToString().Trim().Length <> 0 OrElse
           BankAddress.ToString().Trim().Length <> 0 OrElse
          BankCountry.ToString().Trim().Length <> 0 Then

            If BankName.ToString().Length < 35 Then
                PadTrailingSpaces(BankName, 35)
            Else

                Dim sTemp As String = BankName.ToString().Substring(0, 35)

                ' If the name is too long, the word crossing column 35 and everything after it
                ' move to the front of the address, so no address text is dropped at this step.
                If Not sTemp(34).Equals(" ") Then
                    Dim lastSpaceIndex As Integer = sTemp.LastIndexOf(" ")
                    sTemp = BankName.ToString().Substring(lastSpaceIndex + 1)
                    BankName = BankName.ToString().Substring(0, lastSpaceIndex + 1)
                    PadTrailingSpaces(BankName, 35)
                    'adding the rest remaining to address 1
                    'and not truncating the bank address 1
                    BankAddress = sTemp + " " + BankAddress

                Else
                    BankAddress = BankName.ToString().Substring(35) + " " + BankAddress
                    BankName = BankName.ToString().Substring(0, 35)
                End If

            End If

            If BankAddress.ToString().Length < 70 Then
                PadTrailingSpaces(BankAddress, 70)
            Else
                ' An address longer than 70 characters is cut to 70 only when IsAccepted is True.
                ' Otherwise it is kept at full length and the country follows it.
                If IsAccepted Then BankAddress = BankAddress.ToString().Substring(0, 70)
            End If

            IntmBankBranchAddress = BankName.ToString() + BankAddress.ToString() + BankCountry.ToString()
        Else
            ' With no name, address or country given, an existing value gets the BIC placed in
            ' front of it unless it already starts with "A:". An empty value becomes "A:" plus the
            ' BIC when a BIC is given.
            If IntmBankBranchAddress.ToString() <> "" Then
                If IntmSWIFTBIC.ToString() <> "" And ((IntmBankBranchAddress.Substring(0, 2) <> "A:")) Then
                    IntmBankBranchAddress = IntmSWIFTBIC.ToString() + " " + IntmBankBranchAddress.ToString()
                Else
                    IntmBankBranchAddress = IntmBankBranchAddress.ToString()
                End If
            Else
                If IntmSWIFTBIC.ToString() <> "" Then
                    IntmBankBranchAddress = "A:" + IntmSWIFTBIC.ToString()
                End If

            End If
        End If
    End Sub
#End Region
End Class
