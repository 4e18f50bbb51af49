' Turns a preview table of payment rows into a comma-separated realtime payment file, checking
' each row first. Field definitions come from TblBankFields (lengths, allowed-value lists, date
' format, Detail kind), and advice-splitting settings come from _DataModel. ValidateDataLength,
' Validate and ConversionValidation record per-row errors through AddValidationError and can raise
' _ErrorAtMandatoryField. TrimData cuts over-long values and then runs the first two checks plus
' ValidateMandatoryFields again. GenerateConsolidatedData can merge rows into one row per group-by
' key and then repeats formatting and validation. GenerateFile writes the rows, adds extra lines
' for Transaction Advice, upper-cases the text and may encrypt it.
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports ZALVALIX.MAGIC.CommonTemplate.OutputFormatModule
Public Class G3RealtimeFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Set in the constructor for each instance; the shared arrays below are fixed for the whole
    ''' type.
    ''' </summary>
    Private MandatoryFields() As String

    ''' <summary>
    ''' Column name used for every amount lookup in validation, consolidation and conversion checks,
    ''' and returned by AmountFieldName.
    ''' </summary>
    Private Shared _amountFieldName As String = "Amount"

#Region "Declare Member Array "
    ''' <summary>
    ''' Exposed through the shared EditableFields property. It holds the same names as the reference
    ''' list but has no "Consolidate Field" entry.
    ''' </summary>
    Private Shared _editableFields() As String = _
    {"Serial No. TR", "Payment Method TR", "Transaction Code TR", "Record Type TR", "Value Date", "Account No. with ZALVALIX", "Currency", "Amount", _
     "Beneficiary Name 1", "Beneficiary Name 2", "Beneficiary Attention", "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
     "Beneficiary Address 3", "Beneficiary Country", "Beneficiary Account No.", "Beneficiary Bank Name", "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
     "Beneficiary Bank Branch Code", "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
     "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
     "Intermediary Bank Address 3", "Intermediary Bank Country", "Intermediary Bank BIC", "Charge Account No.", "Message to Beneficiary", "Message to Bank", _
     "Reference", "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", "Serial No. AR", "Payment Method AR", "Transaction Code AR", "Record Type AR", _
     "Transaction Advice"}

    ''' <summary>
    ''' Same as the editable list plus "Consolidate Field", so only grouping may use that column.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = _
    {"Serial No. TR", "Payment Method TR", "Transaction Code TR", "Record Type TR", "Value Date", "Account No. with ZALVALIX", "Currency", "Amount", _
     "Beneficiary Name 1", "Beneficiary Name 2", "Beneficiary Attention", "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
     "Beneficiary Address 3", "Beneficiary Country", "Beneficiary Account No.", "Beneficiary Bank Name", "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
     "Beneficiary Bank Branch Code", "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
     "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
     "Intermediary Bank Address 3", "Intermediary Bank Country", "Intermediary Bank BIC", "Charge Account No.", "Message to Beneficiary", "Message to Bank", _
     "Reference", "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", "Consolidate Field", "Serial No. AR", "Payment Method AR", "Transaction Code AR", "Record Type AR", _
     "Transaction Advice"}

    ''' <summary>
    ''' Fields whose values GenerateConsolidatedData may join, comma-separated, into the merged row.
    ''' "Consolidate Field" is not among them.
    ''' </summary>
    Private Shared _validreferencefields() As String = _
    {"Serial No. TR", "Payment Method TR", "Transaction Code TR", "Record Type TR", "Value Date", "Account No. with ZALVALIX", "Currency", "Amount", _
    "Beneficiary Name 1", "Beneficiary Name 2", "Beneficiary Attention", "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
    "Beneficiary Address 3", "Beneficiary Country", "Beneficiary Account No.", "Beneficiary Bank Name", "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
    "Beneficiary Bank Branch Code", "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
    "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
    "Intermediary Bank Address 3", "Intermediary Bank Country", "Intermediary Bank BIC", "Charge Account No.", "Message to Beneficiary", "Message to Bank", _
     "Reference", "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", "Serial No. AR", "Payment Method AR", "Transaction Code AR", "Record Type AR", _
     "Transaction Advice"}

    ''' <summary>
    ''' Value Date, Account No. with ZALVALIX and Charge Account No. are left out, so values too
    ''' long for them can never be cut.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = _
    {"Serial No. TR", "Payment Method TR", "Transaction Code TR", "Record Type TR", "Currency", "Amount", _
    "Beneficiary Name 1", "Beneficiary Name 2", "Beneficiary Attention", "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
    "Beneficiary Address 3", "Beneficiary Country", "Beneficiary Account No.", "Beneficiary Bank Name", "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
    "Beneficiary Bank Branch Code", "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
    "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
    "Intermediary Bank Address 3", "Intermediary Bank Country", "Intermediary Bank BIC", "Message to Beneficiary", "Message to Bank", _
     "Reference", "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", "Serial No. AR", "Payment Method AR", "Transaction Code AR", "Record Type AR", _
     "Transaction Advice"}
#End Region

    ''' <summary>
    ''' MandatoryFields is filled here rather than in a shared initializer, so each format object
    ''' gets its own array.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ''Mandatory Fields

        MandatoryFields = {"Payment Method TR", "Transaction Code TR", "Record Type TR", "Value Date", "Account No. with ZALVALIX", _
                           "Currency", "Amount", "Beneficiary Name 1", "Beneficiary Account No.", "Beneficiary  Bank BIC"}
    End Sub

    ''' <summary>
    ''' Shared, so callers can read the format key without creating an instance; it returns the same
    ''' text as FileFormatName.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "G3REALTIME"
    End Function

#Region "Overriding Member "

    ''' <summary>
    ''' get Amount Field name from table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferencefields
        End Get
    End Property

    ''' <summary>
    ''' get Auto Tirmmable Fields of template
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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

    ''' <summary>
    ''' Returns File Format Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "G3REALTIME"
        End Get
    End Property

    ''' <summary>
    ''' Checks each row's values against each bank field's DataLength, using 1-based row numbers in
    ''' messages. Transaction Advice is measured per piece, in the same three ways GenerateFile
    ''' splits it, because each piece becomes its own output line. Any other field is measured
    ''' whole. Any exception is rethrown as a MagicException carrying the original message.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            Dim iRowNumber As Int32 = 0
            ' The advice list is cleared once per row; only the Transaction Advice field adds to
            ' it, so it never carries pieces from the row before.
            Dim _listAdviceRecords As New List(Of String), expandedAdviceRecord As String = "", advice As String
            For Each _PreviewRow As DataRow In _PreviewTable.Rows
                _listAdviceRecords.Clear()
                For Each sField As String In TblBankFields.Keys
                    ' A blank advice value skips the split and goes to the whole-value branch,
                    ' where an empty string can never be too long.
                    If sField = "Transaction Advice" AndAlso Not Common.IsNothingOrEmptyString(_PreviewRow.Item(sField)) Then
                        If _DataModel.IsAdviceRecordForEveryRow Then
                            _listAdviceRecords.Add(_PreviewRow.Item(sField).ToString)
                        ElseIf _DataModel.IsAdviceRecordAfterChar Then
                            expandedAdviceRecord = _PreviewRow.Item(sField).ToString
                            ' Cuts fixed-size pieces off the front. With AdviceRecordChar 35 and
                            ' an 80-character advice, the pieces are 35, 35 and 10 characters; the
                            ' last piece is added only if something remains.
                            Do While expandedAdviceRecord.Length > _DataModel.AdviceRecordChar
                                _listAdviceRecords.Add(expandedAdviceRecord.Substring(0, _DataModel.AdviceRecordChar))
                                expandedAdviceRecord = expandedAdviceRecord.Remove(0, _DataModel.AdviceRecordChar)
                            Loop
                            If expandedAdviceRecord.Length > 0 Then _listAdviceRecords.Add(expandedAdviceRecord)
                        ElseIf _DataModel.IsAdviceRecordDelimited Then
                            ' In delimited mode, each part between delimiters is checked on its
                            ' own, and empty parts from adjacent delimiters count as zero length.
                            _listAdviceRecords.AddRange(_PreviewRow.Item(sField).ToString.Split(_DataModel.AdviceRecordDelimiter))
                        End If
                        For Each advice In _listAdviceRecords
                            ' Every piece is checked against the single DataLength of Transaction
                            ' Advice, so a too-long piece gives one error per piece.
                            If advice.Length > TblBankFields.Item(sField).DataLength.Value Then
                                AddValidationError(sField, _PreviewTable.Columns(sField).Ordinal + 1, _
                                                           String.Format(BaseFileFormat.MsgReader.GetString("E09020050"), _
                                                                         "Record", (iRowNumber + 1), sField, TblBankFields.Item(sField).DataLength.Value), iRowNumber + 1, False)
                            End If
                        Next
                    Else
                        ' The error column is the preview column's ordinal plus one, so it is
                        ' 1-based like the row number.
                        If _PreviewRow.Item(sField).ToString.Length > TblBankFields.Item(sField).DataLength.Value Then
                            AddValidationError(sField, _PreviewTable.Columns(sField).Ordinal + 1, _
                                                       String.Format(BaseFileFormat.MsgReader.GetString("E09020050"), _
                                                                     "Record", (iRowNumber + 1), sField, TblBankFields.Item(sField).DataLength.Value), iRowNumber + 1, False)
                            ' Only fields that TrimData cannot shorten set
                            ' _ErrorAtMandatoryField; these are Value Date, Account No. with
                            ' ZALVALIX and Charge Account No.
                            If Not IsAutoTrimmable(sField) Then _ErrorAtMandatoryField = True
                        End If
                    End If
                Next

                iRowNumber += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " + ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the content rules for each preview row, using a counter i for 1-based row numbers.
    ''' These cover allowed-value lists, value-date timing, digit-only and alphanumeric-only codes,
    ''' amount sign and decimals, contact e-mail shape, BIC length, a reference required for COLL
    ''' transactions, and non-printable characters. A row can collect several errors, because each
    ''' check runs whether or not earlier ones failed.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim i As Integer = 0
        Dim amt As Decimal = 0.0
        Dim emailBankRegex As New Regex("^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
        Dim _d As Date
        Dim validRegexNumericOnly, validRegexAlphaNumericOnly As Regex
        ' "[^0-9]" matches any character that is not a digit, so IsMatch = True means the value
        ' holds something besides digits; the alphanumeric regex works the same way for letters
        ' and digits.
        validRegexNumericOnly = New Regex("[^0-9]", RegexOptions.Compiled)
        validRegexAlphaNumericOnly = New Regex("[^0-9a-zA-Z]", RegexOptions.Compiled)
        Dim isMatch As Boolean = False
        For Each _PreviewRow As DataRow In _PreviewTable.Rows
            isMatch = False
            ' A field's DefaultValue is read as a comma-separated list of allowed values. When it
            ' is blank the field is not restricted. With "X,Y", a row value "y" passes because the
            ' comparison ignores case, while "Z" fails. Entries are not trimmed, so "X, Y" allows
            ' " Y" with its leading space.
            If Not Common.IsNothingOrEmptyString(TblBankFields("Payment Method TR").DefaultValue) AndAlso TblBankFields("Payment Method TR").DefaultValue.Length > 0 Then
                Dim arrFields As String() = TblBankFields("Payment Method TR").DefaultValue.Split(",")
                For Each vField As String In arrFields
                    ' The loop stops at the first matching entry, so duplicate list entries have
                    ' no effect.
                    If _PreviewRow("Payment Method TR").ToString.Equals(vField, StringComparison.InvariantCultureIgnoreCase) Then
                        isMatch = True
                        Exit For
                    End If
                Next
                If isMatch = False Then AddValidationError("Payment Method TR", _PreviewTable.Columns("Payment Method TR").Ordinal + 1, _
                                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030100"), "Record", (i + 1), "Payment Method TR"), i + 1, True) ''1-03-0010 (1-0003-0010)
            End If

            isMatch = False
            If Not Common.IsNothingOrEmptyString(TblBankFields("Transaction Code TR").DefaultValue) AndAlso TblBankFields("Transaction Code TR").DefaultValue.Length > 0 Then
                Dim arrFields As String() = TblBankFields("Transaction Code TR").DefaultValue.Split(",")
                For Each vField As String In arrFields
                    If _PreviewRow("Transaction Code TR").ToString.Equals(vField, StringComparison.InvariantCultureIgnoreCase) Then
                        isMatch = True
                        Exit For
                    End If
                Next
                If isMatch = False Then AddValidationError("Transaction Code TR", _PreviewTable.Columns("Transaction Code TR").Ordinal + 1, _
                                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030100"), "Record", (i + 1), "Transaction Code TR"), i + 1, True) ''1-03-0010 (1-0003-0010)
            End If

            isMatch = False
            ' Same allowed-list check as Payment Method TR, applied to Record Type TR.
            If Not Common.IsNothingOrEmptyString(TblBankFields("Record Type TR").DefaultValue) AndAlso TblBankFields("Record Type TR").DefaultValue.Length > 0 Then
                Dim arrFields As String() = TblBankFields("Record Type TR").DefaultValue.Split(",")
                For Each vField As String In arrFields
                    If _PreviewRow("Record Type TR").ToString.Equals(vField, StringComparison.InvariantCultureIgnoreCase) Then
                        isMatch = True
                        Exit For
                    End If
                Next
                If isMatch = False Then AddValidationError("Record Type TR", _PreviewTable.Columns("Record Type TR").Ordinal + 1, _
                                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030100"), "Record", (i + 1), "Record Type TR"), i + 1, True) ''1-03-0010 (1-0003-0010)
            End If
            ' When IsDateDataType accepts the text under the template's date format, it fills _d,
            ' and the two timing checks below run on that date. Otherwise one format error
            ' (E09040020) is added.
            If IsDateDataType(_PreviewRow("Value Date").ToString(), String.Empty, TblBankFields("Value Date").DateFormat, _d, True) = True Then ''1-02-0070 
                ' Any date before today's date fails; today itself is accepted.
                If _d.CompareTo(Date.Today) < 0 Then
                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, _
                           String.Format(BaseFileFormat.MsgReader.GetString("E09030070"), "Record", (i + 1), "Value Date"), i + 1, True)
                End If
                ' Weekend dates fail on their own check, so a past Saturday gets both the
                ' past-date error and the weekend error.
                If Weekday(_d) = vbSaturday Or Weekday(_d) = vbSunday Then
                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09020030"), "Record", (i + 1), "Value Date"), i + 1, True) ' 01-02-0030  (1-0002-0030)
                End If
            Else
                ' Unreadable dates get only this error, because the timing checks need a parsed
                ' date.
                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09040020"), "Record", (i + 1), "Value Date"), i + 1, True) ' 01-02-0030  (1-0002-0030)
            End If
            ' The account number must be digits only. An empty value raises no error here.
            If validRegexNumericOnly.IsMatch(_PreviewRow("Account No. with ZALVALIX").ToString) Then
                AddValidationError("Account No. with ZALVALIX", _PreviewTable.Columns("Account No. with ZALVALIX").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09030020"), "Record", (i + 1), "Account No. with ZALVALIX"), i + 1, True) '' 6008 (1-0003-0020)
            End If
            isMatch = False
            ' Same allowed-list check, applied to Currency.
            If Not Common.IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso TblBankFields("Currency").DefaultValue.Length > 0 Then
                Dim arrFields As String() = TblBankFields("Currency").DefaultValue.Split(",")
                For Each vField As String In arrFields
                    If _PreviewRow("Currency").ToString.Equals(vField, StringComparison.InvariantCultureIgnoreCase) Then
                        isMatch = True
                        Exit For
                    End If
                Next
                If isMatch = False Then AddValidationError("Currency", _PreviewTable.Columns("Currency").Ordinal + 1, _
                                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030100"), "Record", (i + 1), "Currency"), i + 1, True) ''1-03-0010 (1-0003-0010)
            End If

            ' for amount field

            If _PreviewRow(_amountFieldName).ToString.Trim <> "" Then

                ' Blank amounts skip every amount check in this method. A non-blank value that
                ' does not parse as Decimal gets E09030020 instead.
                If Decimal.TryParse(_PreviewRow(_amountFieldName), amt) Then  ' 1-05-0080 
                    ' Zero or negative amounts fail only when the rows are not consolidated. For
                    ' consolidated rows, ConversionValidation checks the sign instead.
                    If IsConsolidated = False AndAlso amt <= 0.0 Then  '1-05-0070
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09050080"), "Record", (i + 1), _amountFieldName), i + 1, False) '' 5024 
                    End If
                    ' Counts the digits after the decimal point in the parsed value. "12.345" has
                    ' three and fails. Decimal keeps the scale it was parsed with, so "12.300"
                    ' also has three and fails. A whole number such as "12" has no point and
                    ' passes.
                    If amt.ToString.IndexOf(".") > 0 AndAlso amt.ToString.Substring(amt.ToString.IndexOf(".") + 1).Length > 2 Then
                        AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, _
                                          String.Format(BaseFileFormat.MsgReader.GetString("E09050070"), "Record", (i + 1), "Amount"), i + 1, True) '' 5024 
                    End If
                Else
                    AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, _
                                              String.Format(BaseFileFormat.MsgReader.GetString("E09030020"), "Record", (i + 1), _amountFieldName), i + 1, True) '' 5024 
                End If
            End If


            ''contact field descriptive check
            ''Remove blank Contact e-mail address check as its an optional field
            If Not _PreviewRow("Contact").ToString.Trim = "" Then
                ' More than one comma-separated part means a list of addresses, each checked on
                ' its own. The loop stops at the first bad address, so a list gives at most one
                ' Contact error.
                If (_PreviewRow("Contact").ToString.Split(",").Length > 1) Then

                    For Each contact As String In _PreviewRow("Contact").ToString.Split(",")
                        ' More than one "@" fails, since Split then returns more than two parts;
                        ' "a@@b.com" splits into three. The "@@" test covers it too, but only when
                        ' it is not at position 0.
                        If contact.Split("@").Length > 2 Or contact.IndexOf("@@") > 0 Then
                            AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, _
                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030022"), "Record", (i + 1), "Contact"), i + 1, True) '' 8779
                            Exit For
                        End If
                        ' The address must contain "@" and a "." at or after it. "c@d" fails, and
                        ' so does "c.d@e", because its only dot comes before the "@".
                        If (Not contact.Contains("@")) Or (Not contact.Substring(IIf(contact.IndexOf("@") < 0, 0, contact.IndexOf("@"))).Contains(".")) Then
                            AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, _
                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030022"), "Record", (i + 1), "Contact"), i + 1, True) '' 8779
                            Exit For
                        End If
                    Next
                Else
                    ' For a single address, the two checks run independently, so one bad value can
                    ' add two Contact errors.
                    If _PreviewRow("Contact").ToString.Split("@").Length > 2 Or _PreviewRow("Contact").ToString.IndexOf("@@") > 0 Then
                        AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09030022"), "Record", (i + 1), "Contact"), i + 1, True) '' 8779
                    End If
                    If (Not _PreviewRow("Contact").ToString.Contains("@")) Or (Not _PreviewRow("Contact").ToString.Substring(IIf(_PreviewRow("Contact").ToString.IndexOf("@") < 0, 0, _PreviewRow("Contact").ToString.IndexOf("@"))).Contains(".")) Then
                        AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09030022"), "Record", (i + 1), "Contact"), i + 1, True) '' 8779
                    End If
                End If
                ''contact field descriptive check end here
            End If
            ' Beneficiary Account No. may hold only letters and digits; spaces or punctuation
            ' fail.
            If validRegexAlphaNumericOnly.IsMatch(_PreviewRow("Beneficiary Account No.").ToString) Then
                AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09060020"), "Record", (i + 1), "Beneficiary Account No."), i + 1, True) '' 6022 (1-0006-0020)

            End If
            ' The BIC is compared after ToUpper, so "botksgsx" also triggers the stricter account
            ' rule. A blank account number skips it.
            If Not _PreviewRow("Beneficiary Account No.").ToString.Trim = "" AndAlso _PreviewRow("Beneficiary Bank BIC").ToString.ToUpper = "BOTKSGSX" Then
                ' For this BIC, the trimmed account number must be exactly 6 characters and the
                ' untrimmed value must be all digits. "12345A" fails the digit test, and "1234567"
                ' fails the length test.
                If _PreviewRow("Beneficiary Account No.").ToString.Trim.Length <> 6 OrElse validRegexNumericOnly.IsMatch(_PreviewRow("Beneficiary Account No.").ToString) Then
                    AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, _
                             String.Format(BaseFileFormat.MsgReader.GetString("E09050041"), "Record", i + 1, "Beneficiary Account No.", "6"), i + 1, True) '' 5167 (1-0005-0041)

                End If
            End If
            If validRegexAlphaNumericOnly.IsMatch(_PreviewRow("Beneficiary Bank Code").ToString) Then
                AddValidationError("Beneficiary Bank Code", _PreviewTable.Columns("Beneficiary Bank Code").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09060020"), "Record", (i + 1), "Beneficiary Bank Code"), i + 1, True) '' 6034 (1-0006-0020)
            End If
            If validRegexAlphaNumericOnly.IsMatch(_PreviewRow("Beneficiary Bank Branch Code").ToString) Then
                AddValidationError("Beneficiary Bank Branch Code", _PreviewTable.Columns("Beneficiary Bank Branch Code").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09060020"), "Record", (i + 1), "Beneficiary Bank Branch Code"), i + 1, True) '' 6040 (1-0006-0020)

            End If
            ' Letters and digits only, checked on the untrimmed value, so surrounding spaces fail
            ' here even if the length check below passes.
            If validRegexAlphaNumericOnly.IsMatch(_PreviewRow("Beneficiary Bank BIC").ToString) Then
                AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09060020"), "Record", (i + 1), "Beneficiary Bank BIC"), i + 1, True) '' 6070 (1-0006-0020)

            End If
            ' The trimmed BIC must be 8 or 11 characters long. An empty BIC has length 0, so it
            ' always gets this error.
            If _PreviewRow("Beneficiary Bank BIC").ToString.Trim.Length <> 8 AndAlso _PreviewRow("Beneficiary Bank BIC").ToString.Trim.Length <> 11 Then
                AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, _
                         String.Format(BaseFileFormat.MsgReader.GetString("E09050041"), "Record", i + 1, "Beneficiary Bank BIC", "8 or 11"), i + 1, True)

            End If
            ' Reference is required only when the trimmed, upper-cased Transaction Code TR equals
            ' "COLL".
            If _PreviewRow("Reference").ToString.Trim = "" AndAlso _PreviewRow("Transaction Code TR").ToString.Trim.ToUpper = "COLL" Then
                AddValidationError("Reference", _PreviewTable.Columns("Reference").Ordinal + 1, _
                         String.Format(BaseFileFormat.MsgReader.GetString("E09050010"), "Record", i + 1, "Reference", "'Transaction Code TR' is 'COLL'"), i + 1, True)
            End If
            ' 1-05-0010
            isMatch = False
            ' Same allowed-list check, applied to Record Type AR.
            If Not Common.IsNothingOrEmptyString(TblBankFields("Record Type AR").DefaultValue) AndAlso TblBankFields("Record Type AR").DefaultValue.Length > 0 Then
                Dim arrFields As String() = TblBankFields("Record Type AR").DefaultValue.Split(",")
                For Each vField As String In arrFields
                    If _PreviewRow("Record Type AR").ToString.Equals(vField, StringComparison.InvariantCultureIgnoreCase) Then
                        isMatch = True
                        Exit For
                    End If
                Next
                If isMatch = False Then AddValidationError("Record Type AR", _PreviewTable.Columns("Record Type AR").Ordinal + 1, _
                                                               String.Format(BaseFileFormat.MsgReader.GetString("E09030100"), "Record", (i + 1), "Record Type AR"), i + 1, True) ''1-03-0010 (1-0003-0010)
            End If

            'contains non printable char
            For Each sField As String In TblBankFields.Keys
                ' Every bank field except "Consolidate Field" is scanned for non-printable
                ' characters, including the Transaction Advice text.
                If sField.Equals("Consolidate Field") = False Then
                    If Common.ContainsNonPrintableChar(_PreviewRow(sField)) Then
                        AddValidationError(sField, _PreviewTable.Columns(sField).Ordinal + 1, _
                                                                String.Format(BaseFileFormat.MsgReader.GetString("E09020100"), "Record", (i + 1), sField), i + 1, True)
                    End If
                End If
            Next
            '' end Non printable char
            i += 1
        Next
    End Sub
    ''' <summary>
    ''' Overwrites every row's Value Date with the shared ValueDate, formatted in en-US culture. Any
    ''' failure is rethrown as a MagicException.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each _PreviewRow As DataRow In _PreviewTable.Rows
                ' Template formats use upper-case D and Y, which .NET reads differently, so they
                ' are lowered first. "DD/MM/YYYY" becomes "dd/MM/yyyy"; MM stays upper case,
                ' because lower-case mm means minutes.
                _PreviewRow("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), Common.enUSCulture)
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites each parseable amount with exactly two decimals. Math.Round uses banker's rounding
    ''' by default, so "3.14159" becomes "3.14", "7.5" becomes "7.50", and "2.125" becomes "2.12".
    ''' Values that do not parse are left as they are.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim amt As Decimal = 0.0
        For Each _PreviewRow As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(_PreviewRow("Amount").ToString, amt) Then
                ''Cumulated amount is not truncate in the file , so need to format the amount 
                _PreviewRow("Amount") = Math.Round(Convert.ToDecimal(_PreviewRow("Amount").ToString), 2).ToString("#0.00")
                ''end
            End If
        Next
    End Sub
    ''' <summary>
    ''' Prepares rows for output when amounts may be in cents. It copies the TR payment method and
    ''' transaction code into their AR columns, divides amounts by 100 when IsAmountInCents is set,
    ''' and empties the columns this format does not carry. Arithmetic and format failures become
    ''' MagicExceptions that name the 1-based record.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim iIndex As Int32 = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                iIndex += 1
                ' The copy is unconditional, so any AR values already in the row are overwritten;
                ' GenerateOutputFormat1 copies only into blank AR cells.
                dr("Payment Method AR") = dr("Payment Method TR")
                dr("Transaction Code AR") = dr("Transaction Code TR")
                If Not Common.IsNothingOrEmptyString(dr("Amount")) Then
                    Dim amt As String = dr("Amount").ToString
                    Dim decAmount As Decimal = 0.0
                    If Decimal.TryParse(amt, decAmount) = True Then ''1-05-0050
                        ' With IsAmountInCents, "12345" becomes 123.45 and then the string
                        ' "123.45". When the flag is off, the amount is left as entered, without
                        ' two-decimal formatting.
                        If _DataModel.IsAmountInCents Then
                            dr("Amount") = ((Convert.ToDecimal(dr("Amount").ToString)) / 100)
                            dr("Amount") = Convert.ToDecimal(dr("Amount").ToString).ToString("#0.00")
                        End If
                    End If
                End If

                '''''''''''''''''''''''''''''''''''''''
                ''' Align Data to G3 Format
                dr("Serial No. TR") = ""
                ' This and the assignments around it empty the same column set on every row, so
                ' whatever the source held for these fields, they are written out blank.
                dr("Beneficiary Attention") = ""
                dr("Beneficiary Address 3") = ""
                dr("Beneficiary Country") = ""
                dr("Beneficiary Bank Name") = ""
                dr("Beneficiary Bank Code") = ""
                dr("Beneficiary Bank Branch Name") = ""
                dr("Beneficiary Bank Branch Code") = ""
                dr("Beneficiary Bank Address 1") = ""
                dr("Beneficiary Bank Address 2") = ""
                dr("Beneficiary Bank Address 3") = ""
                dr("Beneficiary Bank Country") = ""
                dr("Intermediary Bank Name") = ""
                dr("Intermediary Bank Branch Name") = ""
                dr("Intermediary Bank Address 1") = ""
                dr("Intermediary Bank Address 2") = ""
                dr("Intermediary Bank Address 3") = ""
                dr("Intermediary Bank Country") = ""
                dr("Intermediary Bank BIC") = ""
                dr("Charge Account No.") = ""
                dr("Message to Bank") = ""
                dr("Charge Code") = ""
                dr("Contract No") = ""
                dr("Delivery Mode") = ""
                dr("Serial No. AR") = ""
            Next


        Catch ae As ArithmeticException
            ' iIndex is incremented at the top of each pass, so it already holds the 1-based
            ' number of the failing record.
            Throw New MagicException(String.Format(BaseFileFormat.MsgReader.GetString("E09030180"), "Record ", iIndex, " Amount"))
        Catch fe As FormatException
            Throw New MagicException(String.Format(BaseFileFormat.MsgReader.GetString("E09030190"), "Record ", iIndex, " Amount"))

        End Try
    End Sub
    ''' <summary>
    ''' Works like GenerateOutputFormat, with two differences. The AR payment method and code are
    ''' filled only when blank, and amounts are never divided by 100; every parseable amount is
    ''' reformatted to two decimals. The same columns are emptied afterwards.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim iIndex As Int32 = 0
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                iIndex += 1

                ' Trimmed-blank AR values take the TR value; non-blank AR values entered by the
                ' user are kept.
                If dr("Payment Method AR").ToString.Trim = "" Then
                    dr("Payment Method AR") = dr("Payment Method TR")
                End If
                If dr("Transaction Code AR").ToString.Trim = "" Then
                    dr("Transaction Code AR") = dr("Transaction Code TR")
                End If
                If Not Common.IsNothingOrEmptyString(dr("Amount")) Then
                    Dim amt As String = dr("Amount").ToString
                    Dim decAmount As Decimal = 0.0
                    ' Convert.ToDecimal parses the same text TryParse has just accepted, so "5"
                    ' becomes "5.00".
                    If Decimal.TryParse(amt, decAmount) = True Then ''1-05-0050
                        dr("Amount") = Convert.ToDecimal(dr("Amount").ToString).ToString("#0.00")
                    End If
                End If

                '''''''''''''''''''''''''''''''''''''''
                ''' Align Data to G3 Format
                dr("Serial No. TR") = ""
                dr("Beneficiary Attention") = ""
                dr("Beneficiary Address 3") = ""
                dr("Beneficiary Country") = ""
                dr("Beneficiary Bank Name") = ""
                dr("Beneficiary Bank Code") = ""
                dr("Beneficiary Bank Branch Name") = ""
                dr("Beneficiary Bank Branch Code") = ""
                dr("Beneficiary Bank Address 1") = ""
                dr("Beneficiary Bank Address 2") = ""
                dr("Beneficiary Bank Address 3") = ""
                dr("Beneficiary Bank Country") = ""
                dr("Intermediary Bank Name") = ""
                dr("Intermediary Bank Branch Name") = ""
                dr("Intermediary Bank Address 1") = ""
                dr("Intermediary Bank Address 2") = ""
                dr("Intermediary Bank Address 3") = ""
                dr("Intermediary Bank Country") = ""
                dr("Intermediary Bank BIC") = ""
                dr("Charge Account No.") = ""
                dr("Message to Bank") = ""
                dr("Charge Code") = ""
                dr("Contract No") = ""
                dr("Delivery Mode") = ""
                dr("Serial No. AR") = ""
            Next


        Catch ae As ArithmeticException
            Throw New MagicException(String.Format(BaseFileFormat.MsgReader.GetString("E09030180"), "Record ", iIndex, " Amount"))
        Catch fe As FormatException
            Throw New MagicException(String.Format(BaseFileFormat.MsgReader.GetString("E09030190"), "Record ", iIndex, " Amount"))

        End Try
    End Sub
    ''' <summary>
    ''' Merges rows that share the same values in the group-by fields into one row per group.
    ''' Amounts are summed, or taken from the group's first row, and reference fields are joined
    ''' with commas. The merged table then replaces _PreviewTable, and formatting, header, trailer
    ''' and every validation run again. It returns without changes when no group-by fields are
    ''' given, or when the only one is an all-blank Consolidate Field.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        If GroupByFields.Count = 0 Then
            Exit Sub
        End If
        ' Field checking runs before any row is touched, so an unacceptable field list stops the
        ' merge before data changes.
        ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

        ' Grouping only by a Consolidate Field that is blank on every row would merge everything
        ' into one group, so IsConsolidated is cleared and the rows stay as they are.
        If (GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field")) Then
            Dim bCheck As Boolean = False
            For Each drGroupByValue As DataRow In _PreviewTable.Rows
                If drGroupByValue("Consolidate Field").ToString.Trim <> String.Empty Then
                    bCheck = True
                    Exit For
                End If
            Next
            If Not bCheck Then
                IsConsolidated = False
                Exit Sub
            End If
        End If

        ' GroupByFields is known to be non-empty here, so the IIf always gives Count - 1.
        Dim strGroupByFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        ' Each reference row holds the text to prepend (column 0) and the field name (column 1).
        ' With no reference fields, a single empty row remains, and every later loop skips it
        ' because its name is blank.
        Dim strReferenceFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
        strReferenceFields(0, 0) = "" ''stores the Appended Text
        strReferenceFields(0, 1) = "" ''stores the ReferenceField Name
        ''copy the grouby field to array
        For i0 As Int32 = 0 To GroupByFields.Count - 1
            strGroupByFields(i0) = GroupByFields.Item(i0)
        Next
        ''copy the reference fields to array
        For i As Int32 = 0 To ReferenceFields.Count - 1
            ' AppendText may be shorter than ReferenceFields; reference fields without a matching
            ' entry get no prefix.
            If i < AppendText.Count Then
                strReferenceFields(i, 0) = AppendText.Item(i)
            Else
                strReferenceFields(i, 0) = ""
            End If
            strReferenceFields(i, 1) = ReferenceFields.Item(i)
        Next
        Dim filter As String = String.Empty
        Dim lstFilters As New List(Of String)
        Dim totalAmount As Decimal = 0.0
        ' Indexed by reference-field position, so it has slots for 42 reference fields. Each slot
        ' is reset to its prefix at the start of every group.
        Dim referenceFieldData(41) As String
        Dim rowNumb As Integer = 0

        Dim amt As Decimal = 0.0
        ' Every row must have an amount that parses before anything is merged. The first bad row
        ' throws, with its 1-based number, and no data has been changed yet.
        For Each dr As DataRow In _PreviewTable.Rows
            rowNumb = rowNumb + 1
            If dr("Amount") Is Nothing Then
                Throw New MagicException(String.Format(BaseFileFormat.MsgReader.GetString("E09030200"), "Record ", rowNumb, "Amount"))
            End If
            If Decimal.TryParse(dr("Amount").ToString, amt) = False Then
                Throw New MagicException(String.Format(BaseFileFormat.MsgReader.GetString("E09030020"), "Record ", rowNumb, "Amount"))
            End If
        Next
        '1-0002-0020
        Try
            ' The view is bound to the preview rows, so values written through it change
            ' _PreviewTable itself. The merged table uses string columns with the preview's column
            ' names.
            _consolidatedDataView = _PreviewTable.DefaultView
            _consolidatedData = New DataTable
            For Each col As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(col.ColumnName, GetType(System.String))
            Next

            ' Field names from the caller are matched without regard to case and replaced by the
            ' TblBankFields spelling, so "currency" becomes "Currency" before it is used as a
            ' column name.
            For i2 As Int32 = 0 To strGroupByFields.GetUpperBound(0)
                If strGroupByFields(i2).Trim.Length <> 0 Then
                    For Each bankField As String In TblBankFields.Keys
                        If bankField.ToUpper = strGroupByFields(i2).ToUpper Then
                            strGroupByFields(i2) = bankField
                        End If
                    Next
                End If
            Next

            ' Builds one RowFilter expression per row from its group-by values. Rows with equal
            ' values produce the same text, and only the first copy is kept, so the list ends with
            ' one filter per distinct group, in first-seen row order.
            For Each dr As DataRow In _PreviewTable.Rows
                filter = "1=1"
                For Each GroupBy As String In strGroupByFields
                    If Not Common.IsNothingOrEmptyString(GroupBy) Then
                        ' For group-by fields Currency and Value Date, a row gives "1=1 AND
                        ' [Currency] = 'SGD' AND [Value Date] = '...'" (escaped by the helpers)
                        ' before the "1=1" seed is removed. Single quotes in values are escaped so
                        ' the expression stays valid.
                        filter = String.Format("{0} AND {1} = '{2}'", filter, HelperModule.EscapeSpecialCharsForColumnName(GroupBy), HelperModule.EscapeSingleQuote(dr(GroupBy).ToString))
                    End If
                Next
                ' The "1=1" seed only makes each clause start with " AND ". Removing it leaves a
                ' plain list of conditions, or an empty string, which is never added.
                filter = filter.Replace("1=1 AND ", "")
                filter = filter.Replace("1=1", "")
                If filter <> "" AndAlso lstFilters.IndexOf(filter) = -1 Then
                    lstFilters.Add(filter)
                End If
            Next

            ' Reference field names get the same case-insensitive matching to TblBankFields names
            ' as the group-by fields.
            For i2 As Int32 = 0 To strReferenceFields.GetUpperBound(0)
                If strReferenceFields(i2, 1).Trim.Length <> 0 Then
                    For Each bankField As String In TblBankFields.Keys
                        If bankField.ToUpper = strReferenceFields(i2, 1).ToUpper Then
                            strReferenceFields(i2, 1) = bankField
                        End If
                    Next
                End If
            Next


            ' Clearing RowFilter before setting the next one makes the view show only the current
            ' group's rows.
            For Each singleFilter As String In lstFilters
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = singleFilter
                If _consolidatedDataView.Count > 0 Then
                    For i3 As Int32 = 0 To strReferenceFields.GetUpperBound(0)
                        If strReferenceFields(i3, 1).Trim.Length <> 0 Then
                            ' Each group starts its joined text with the prefix. With prefix
                            ' "INV:" and rows whose Reference is "A" and "B", the text grows to
                            ' "INV:A,B,".
                            referenceFieldData(i3) = strReferenceFields(i3, 0).ToString
                        End If
                    Next
                    Dim drConsolidated As DataRow
                    totalAmount = 0.0
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row
                    For Each drConsolidateView As DataRowView In _consolidatedDataView
                        ' The negative-payment option flips the sign on the preview row itself,
                        ' before it is added, so the sum, or the first row's amount, is already
                        ' negated.
                        If _isNegativePaymentOption Then
                            drConsolidateView(_amountFieldName) = Convert.ToDecimal(drConsolidateView(_amountFieldName).ToString) * -1
                        End If
                        ' With the sum option, amounts 10.00 and 5.50 give 15.50. Without it, each
                        ' pass re-reads the first row's amount, so the group takes only that row's
                        ' value.
                        If IsCheckedSumAmount Then
                            totalAmount = totalAmount + Convert.ToDecimal(drConsolidateView(_amountFieldName).ToString)
                        Else
                            totalAmount = Convert.ToDecimal(firstRow.Item(_amountFieldName).ToString)
                        End If
                        For i3 As Int32 = 0 To strReferenceFields.GetUpperBound(0)
                            If strReferenceFields(i3, 1).Trim.Length <> 0 Then
                                ' A trailing comma is added after every value, and it is cut off
                                ' once the group is complete.
                                referenceFieldData(i3) = referenceFieldData(i3) & drConsolidateView(strReferenceFields(i3, 1).ToString) & ","
                            End If
                        Next
                    Next
                    drConsolidated = _consolidatedData.NewRow()
                    ' The group's total is written back onto the first preview row and also set on
                    ' the merged row. All other merged fields are copied from that first row.
                    firstRow.Item(_amountFieldName) = totalAmount.ToString
                    For Each dField As String In TblBankFields.Keys
                        drConsolidated.Item(dField) = firstRow.Item(dField)
                        drConsolidated.Item(_amountFieldName) = totalAmount.ToString
                    Next

                    For i3 As Int32 = 0 To strReferenceFields.GetUpperBound(0)
                        If strReferenceFields(i3, 1).Trim.Length <> 0 Then
                            ' Dropping the last character removes the final comma, so "INV:A,B,"
                            ' becomes "INV:A,B".
                            drConsolidated.Item(strReferenceFields(i3, 1)) = referenceFieldData(i3).Substring(0, referenceFieldData(i3).Length - 1)
                        End If
                    Next
                    _consolidatedData.Rows.Add(drConsolidated)
                End If

            Next
            ' The total counts rows before merging; the consolidated count below counts rows
            ' after.
            _totalRecordCount = _PreviewTable.Rows.Count


            ' If no group produced a row, the original preview rows are kept and only the
            ' consolidated count is set to 0.
            If _consolidatedData.Rows.Count > 0 Then
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                _PreviewTable.Rows.Clear()
                ' A copy of the merged table replaces the preview, so later steps and GenerateFile
                ' work on the merged rows.
                _PreviewTable = _consolidatedData.Copy
            Else
                _consolidatedRecordCount = 0
            End If

            ' Errors from the earlier run refer to rows that no longer exist, so they are cleared.
            ' FormatOutput runs before the length checks so amount lengths are measured in the
            ' two-decimal form that will be written.
            ValidationErrors.Clear()
            FormatOutput()
            GenerateHeader()
            GenerateTrailer()
            ValidateDataLength()
            ValidateMandatoryFields()
            Validate()
            ConversionValidation()
        Catch bex As MagicException
            Throw New MagicException(bex.Message.ToString)
        Catch ex As Exception
            Throw New Exception("Error on Consolidatiing records : " + ex.Message.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the whole file in memory and writes it once. It walks each row's bank fields in key
    ''' order and writes Transaction fields as comma-separated values, each wrapped in the
    ''' template's enclosure character. For a row with advice text, extra lines follow, one per
    ''' advice piece. The file is then saved upper-cased, and may be encrypted through a temporary
    ''' file. It returns True only when the save succeeds.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim strRecord As String = ""
        Dim strContent As String = ""
        Dim CurrentColIndex As Int32 = 0 ' Store Current Column Index
        Dim ReferenceFieldData As New List(Of String)
        Dim strAdviceData As String = ""
        Dim iLoop As Int32 = 0
        Dim CurrentRecordIndex As Int32 = 0 ' Store Current Record Index
        ' The index of the last row; no line break is added after that row, so the file has no
        ' trailing newline.
        Dim TotalnoofRecords As Int32 = _PreviewTable.Rows.Count - 1
        Dim _returnValue As Boolean = False
        Dim objmastertemplate As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed
        ' The type must match exactly, so a subclass of MasterTemplateNonFixed is rejected too.
        If _objMaster.GetType Is GetType(ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed) Then
            objmastertemplate = _objMaster
        Else
            Throw New Common.MagicException("Invalid master Template")
        End If
        Dim EnclosureCharacter As String
        ' A blank enclosure character means values are written unwrapped; a non-blank one is
        ' trimmed before use.
        If Common.IsNothingOrEmptyString(objmastertemplate.EnclosureCharacter) Then
            EnclosureCharacter = ""
        Else
            EnclosureCharacter = objmastertemplate.EnclosureCharacter.Trim
        End If
        For Each _PreviewRow As DataRow In _PreviewTable.Rows
            ReferenceFieldData.Clear()
            CurrentColIndex = 0
            strRecord = ""
            For Each sField As String In TblBankFields.Keys
                ' Amounts are written without a sign, and the row itself is changed: "-150.00" is
                ' stored back as 150.00.
                If sField = "Amount" Then
                    _PreviewRow(sField) = Math.Abs(Convert.ToDecimal(_PreviewRow(sField).ToString))
                End If
                ' Only fields whose Detail is "Transaction" go on the main line. CurrentColIndex
                ' counts keys, so it matches the preview column position only when the keys are in
                ' the table's column order.
                If TblBankFields(sField).Detail = "Transaction" Then
                    If Not sField.Equals("Consolidate Field") Then
                        strRecord = strRecord & IIf(strRecord = "", "", ",") & EnclosureCharacter & _PreviewRow(sField).ToString & EnclosureCharacter
                    End If

                ElseIf TblBankFields(sField).Detail = "Advice" AndAlso sField = "Serial No. AR" AndAlso Not Common.IsNothingOrEmptyString(_PreviewRow("Transaction Advice")) Then
                    ' Advice is split as ValidateDataLength splits it: whole, in
                    ' AdviceRecordChar-sized pieces, or on AdviceRecordDelimiter. The split starts
                    ' when the loop reaches Serial No. AR.
                    If _DataModel.IsAdviceRecordForEveryRow Then
                        ReferenceFieldData.Add(_PreviewRow("Transaction Advice").ToString)
                    ElseIf _DataModel.IsAdviceRecordAfterChar Then
                        strAdviceData = _PreviewRow("Transaction Advice").ToString
                        Do While strAdviceData.Length > _DataModel.AdviceRecordChar
                            ReferenceFieldData.Add(strAdviceData.Substring(0, _DataModel.AdviceRecordChar))
                            strAdviceData = strAdviceData.Remove(0, _DataModel.AdviceRecordChar)
                        Loop
                        If strAdviceData.Length > 0 Then ReferenceFieldData.Add(strAdviceData)
                    ElseIf _DataModel.IsAdviceRecordDelimited Then
                        ReferenceFieldData.AddRange(_PreviewRow("Transaction Advice").ToString.Split(_DataModel.AdviceRecordDelimiter))
                    End If

                    ' Each piece starts a new CRLF line. That line repeats the row's columns from
                    ' Serial No. AR's position up to, but not including, the last preview column,
                    ' and then adds the piece as the final value.
                    For Each strAdviceData In ReferenceFieldData
                        strRecord = strRecord & vbCrLf
                        ' With CurrentColIndex 40 in a 45-column table, columns 40 to 43 are
                        ' written and the advice piece stands in for column 44.
                        For iLoop = CurrentColIndex To _PreviewTable.Columns.Count - 2
                            strRecord = strRecord & IIf(iLoop = CurrentColIndex, "", ",") & EnclosureCharacter & _PreviewRow(iLoop).ToString & EnclosureCharacter
                        Next
                        strRecord = strRecord & "," & EnclosureCharacter & strAdviceData & EnclosureCharacter
                    Next
                End If
                CurrentColIndex += 1
            Next
            ''-----end of display transaction and advice record

            ''Display to append text field for each transaction
            strContent = strContent & strRecord & IIf(CurrentRecordIndex = TotalnoofRecords, "", vbCrLf)
            CurrentRecordIndex += 1
        Next

        Dim outputfile As String
        If objmastertemplate.EncryptCustomerOutputFile Then
            ' When encrypting, the plain text goes to a sibling file: the last 18 characters of
            ' _outputFile are replaced with "tempFile.txt". Encryption then writes OutputFileName.
            outputfile = _outputFile.Substring(0, _outputFile.Length - 18) & "tempFile.txt"
        Else
            outputfile = OutputFileName
        End If
        ' The whole content is upper-cased, so every field, including the advice text, is written
        ' in capitals.
        If SaveTextToFile(strContent.ToUpper, outputfile) Then
            If objmastertemplate.EncryptCustomerOutputFile Then
                ''Encrypt the normal customer file
                Try
                    ' Encryption runs only after the plain file has been saved; if the save fails,
                    ' the method returns False and nothing is encrypted.
                    EncryptNormalOutput(BaseFileFormat.GIROENGnu147, outputfile, OutputFileName)
                Finally
                    ' The plain temporary file is deleted whether or not encryption succeeds, so
                    ' only the encrypted OutputFileName can remain.
                    Dim file As FileInfo = New FileInfo(outputfile)
                    If file.Exists Then
                        file.Delete()
                    End If
                End Try
                '' ends of encrypt normal customer file
            End If

            _returnValue = True
        End If
        Return _returnValue
    End Function

#End Region

#Region "Additional Methods which is only dedicated to this format"

    ''' <summary>
    ''' Runs after consolidation to check amounts. For consolidated rows, an amount of zero or less
    ''' adds a row error (E09050082). Otherwise it sets _ErrorAtMandatoryField without adding a row
    ''' error here, since Validate already reports it. Rows whose amount does not parse are skipped.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim amount As Decimal = 0.0
        Dim rowNum As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), amount) Then
                If IsConsolidated Then
                    If amount <= 0.0 Then '' Consolidated Fields Convert Validation
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, _
                                           String.Format(BaseFileFormat.MsgReader.GetString("E09050082"), "Record", (rowNum + 1), _amountFieldName), rowNum + 1, True)

                    End If
                    ''non mandatory field error only in this batch
                Else
                    'mandatory field error
                    If amount <= 0.0 Then
                        ' No per-row message is added in this branch; the flag alone marks the
                        ' failure.
                        _ErrorAtMandatoryField = True
                    End If
                    ''mandatory field error in all batches
                End If
                ' The amount text, already formatted to two decimals, must fit the Amount field's
                ' DataLength; a longer value raises the mandatory flag for both consolidated and
                ' unconsolidated data.
                If dr(_amountFieldName).ToString.Length > TblBankFields.Item(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If

            rowNum += 1
        Next

    End Sub

    ''' <summary>
    ''' Cuts each auto-trimmable field to its DataLength, handles Contact and Transaction Advice
    ''' separately, and then clears all errors and runs the length, mandatory and content checks
    ''' again. Any trimming failure becomes a MagicException, and the checks do not run again.
    ''' </summary>
    Public Overrides Sub TrimData()
        Try
            For Each _PreviewRow As DataRow In _PreviewTable.Rows
                For Each sField As String In AutoTrimmableFields
                    If sField = "Contact" Then
                        Dim seperator As Integer = 0
                        ' Contact is cut at a fixed 50 characters, not at its DataLength, and the
                        ' cut keeps whole addresses where possible.
                        If (_PreviewRow(sField).ToString.Trim.Length > 50) Then
                            ' If the 50th character is a separator, the first 50 characters end
                            ' exactly on an address boundary and are kept, trailing separator
                            ' included.
                            If (_PreviewRow(sField).ToString.Substring(49, 1) = "," OrElse _PreviewRow(sField).ToString.Substring(49, 1) = ";") Then
                                _PreviewRow(sField) = _PreviewRow(sField).ToString.Substring(0, 50)
                            Else
                                _PreviewRow(sField) = _PreviewRow(sField).ToString.Substring(0, 50)
                                ' Otherwise the cut lands inside an address, so the text is
                                ' shortened to just before the last comma or semicolon, whichever
                                ' comes later. If the last comma in the first 50 characters is at
                                ' index 40, 40 characters remain.
                                seperator = IIf(_PreviewRow(sField).ToString.LastIndexOf(",") > _PreviewRow(sField).ToString.LastIndexOf(";"), _PreviewRow(sField).ToString.LastIndexOf(","), _PreviewRow(sField).ToString.LastIndexOf(";"))
                                ' With no separator in the first 50 characters, even the first
                                ' address is too long, so Contact is emptied.
                                If seperator < 0 Then
                                    _PreviewRow(sField) = ""
                                Else
                                    _PreviewRow(sField) = _PreviewRow(sField).ToString.Substring(0, seperator)

                                End If
                            End If
                        End If
                    ElseIf sField = "Transaction Advice" Then
                        'do nothing for this field. This field is already trimmed in validation
                    Else
                        ' Fields within their length are left unchanged; longer ones keep their
                        ' first DataLength characters.
                        If _PreviewRow(sField).ToString.Length > TblBankFields.Item(sField).DataLength.Value Then _PreviewRow(sField) = _PreviewRow(sField).ToString.Substring(0, TblBankFields.Item(sField).DataLength.Value)
                    End If
                Next
            Next
        Catch ex As Exception
            Throw New MagicException("Error while Trimming Trimmable Fields: " + ex.Message.ToString)
        End Try

        ' Errors are cleared so the checks that follow report only what is still wrong after
        ' trimming.
        _ValidationErrors.Clear()
        ValidateDataLength()
        ValidateMandatoryFields()
        Validate()
    End Sub
    ''' <summary>
    ''' Runs the program at GiroGPG, with its own folder as --homedir, to encrypt argInputFile for
    ''' the key named mygiro_normal as ASCII-armored text written to argOutputFile. The call blocks
    ''' until the process exits; a non-zero exit code throws, and the caller's Finally block then
    ''' deletes the plain file.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String)
        Dim homepath As String = System.IO.Path.GetDirectoryName(GiroGPG)
        ' Both paths are wrapped in double quotes, so folders containing spaces are passed as
        ' single arguments.
        Dim strNormalComm As String = " --output """ & argOutputFile & """ -er mygiro_normal  --armor """ & argInputFile & """"
        strNormalComm = "--homedir """ & homepath & """" & strNormalComm
        Dim _process As Process = System.Diagnostics.Process.Start(GiroGPG, strNormalComm)

        'wait
        _process.WaitForExit()

        'Check Process.ExitCode property.
        'Gets a value that indicates the values to indicate whether the specified process has terminated successfully or faulted
        'code = 0, successful else fail
        If _process.ExitCode <> 0 Then
            ' The process is disposed before throwing, so a failed run does not leave the handle
            ' open.
            _process.Dispose()
            Throw New System.Exception("Failed to encrypt normal file!")
        End If

        'close process
        _process.Close()
        _process.Dispose()
    End Sub
#End Region

End Class
