' Builds a bulk payment output file from the rows of _PreviewTable, on top of BaseFileFormat, and
' declares which columns may be edited, grouped by, used as references or auto-trimmed. Validation
' runs as separate passes over the same rows: ValidateDataLength checks widths, Validate checks
' per-field content rules and ConversionValidation checks amounts. All three report through
' AddValidationError and raise _ErrorAtMandatoryField for some conditions.
' GenerateConsolidatedData and TrimData both rewrite rows and then rerun the validation passes, so
' errors always describe the current table. GenerateFile writes each row as a comma-joined
' transaction line followed by advice lines, upper-cases the text and can pass it to an external
' encryption program. Transaction Advice is split into chunks the same way in ValidateDataLength
' and GenerateFile, so the two must be changed together.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Math
Imports System.Resources
Imports System.Text.RegularExpressions

Public Class G3BulkFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Name of the amount column, read through AmountFieldName and also used directly by Validate,
    ''' consolidation and ConversionValidation; renaming it changes the column all of them read.
    ''' </summary>
    Shared _amountFieldName As String = "Amount"
    ''' <summary>
    ''' Filled by the constructor with the column names this format lists as required.
    ''' </summary>
    Private MandatoryFields() As String
    ''' <summary>
    ''' Returned by the shared EditableFields property; its content and order match
    ''' _validreferencefields, and unlike _validgroupbyFields it has no "Consolidate Field".
    ''' </summary>
    Shared _editableFields() As String = {"Serial No. TR", "Payment Method TR", _
        "Transaction Code TR", "Record Type TR", "Value Date", _
        "Account No. with ZALVALIX", "Currency", _
        "Amount", "Beneficiary Name 1", _
        "Beneficiary Name 2", "Beneficiary Attention", _
        "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
        "Beneficiary Address 3", "Beneficiary Country", _
        "Beneficiary Account No.", "Beneficiary Bank Name", _
        "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
        "Beneficiary Bank Branch Code", _
        "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", _
        "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
        "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", _
        "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
        "Intermediary Bank Address 3", "Intermediary Bank Country", _
        "Intermediary Bank BIC", "Charge Account No.", _
        "Message to Beneficiary", "Message to Bank", "Reference", _
        "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", _
        "Serial No. AR", "Payment Method AR", "Transaction Code AR", _
        "Record Type AR", "Transaction Advice"}
    ''' <summary>
    ''' Group-by candidates returned by ValidGroupByFields; it includes "Consolidate Field", which
    ''' GenerateConsolidatedData treats specially when it is the only grouping column.
    ''' </summary>
    Shared _validgroupbyFields() As String = {"Serial No. TR", "Payment Method TR", _
        "Transaction Code TR", "Record Type TR", "Value Date", _
        "Account No. with ZALVALIX", "Currency", _
        "Amount", "Beneficiary Name 1", _
        "Beneficiary Name 2", "Beneficiary Attention", _
        "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
        "Beneficiary Address 3", "Beneficiary Country", _
        "Beneficiary Account No.", "Beneficiary Bank Name", _
        "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
        "Beneficiary Bank Branch Code", _
        "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", _
        "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
        "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", _
        "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
        "Intermediary Bank Address 3", "Intermediary Bank Country", _
        "Intermediary Bank BIC", "Charge Account No.", _
        "Message to Beneficiary", "Message to Bank", "Reference", _
        "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", _
        "Consolidate Field", "Serial No. AR", "Payment Method AR", _
        "Transaction Code AR", "Record Type AR", "Transaction Advice"}
    ''' <summary>
    ''' Reference candidates returned by ValidReferenceFields; during consolidation the values of a
    ''' reference column from every row in a group are joined with commas into the merged row.
    ''' </summary>
    Shared _validreferencefields() As String = {"Serial No. TR", "Payment Method TR", _
        "Transaction Code TR", "Record Type TR", "Value Date", _
        "Account No. with ZALVALIX", "Currency", _
        "Amount", "Beneficiary Name 1", _
        "Beneficiary Name 2", "Beneficiary Attention", _
        "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
        "Beneficiary Address 3", "Beneficiary Country", _
        "Beneficiary Account No.", "Beneficiary Bank Name", _
        "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
        "Beneficiary Bank Branch Code", _
        "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", _
        "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
        "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", _
        "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
        "Intermediary Bank Address 3", "Intermediary Bank Country", _
        "Intermediary Bank BIC", "Charge Account No.", _
        "Message to Beneficiary", "Message to Bank", "Reference", _
        "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", _
        "Serial No. AR", "Payment Method AR", _
        "Transaction Code AR", "Record Type AR", "Transaction Advice"}
    ''' <summary>
    ''' "Value Date", "Account No. with ZALVALIX" and "Charge Account No." are not auto-trimmed, so
    ''' their overflow blocks output.
    ''' </summary>
    Shared _autoTrimmableFields() As String = {"Serial No. TR", "Payment Method TR", _
        "Transaction Code TR", "Record Type TR", _
        "Currency", _
        "Amount", "Beneficiary Name 1", _
        "Beneficiary Name 2", "Beneficiary Attention", _
        "Contact", "Beneficiary Name 3/ Address 1", "Beneficiary Name 4/ Address 2", _
        "Beneficiary Address 3", "Beneficiary Country", _
        "Beneficiary Account No.", "Beneficiary Bank Name", _
        "Beneficiary Bank Code", "Beneficiary Bank Branch Name", _
        "Beneficiary Bank Branch Code", _
        "Beneficiary Bank Address 1", "Beneficiary Bank Address 2", _
        "Beneficiary Bank Address 3", "Beneficiary Bank Country", _
        "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", _
        "Intermediary Bank Address 1", "Intermediary Bank Address 2", _
        "Intermediary Bank Address 3", "Intermediary Bank Country", _
        "Intermediary Bank BIC", "Message to Beneficiary", "Message to Bank", _
        "Reference", "Charge Code", "Contract No", "Delivery Mode", "Customer Reference", _
        "Serial No. AR", "Payment Method AR", _
        "Transaction Code AR", "Record Type AR", "Transaction Advice"}
    ''' <summary>
    ''' Only MandatoryFields is per instance; the shared arrays above are set once and shared by all
    ''' instances.
    ''' </summary>
    Public Sub New()
        MandatoryFields = New String() {"Payment Method TR", _
                                        "Transaction Code TR", _
                                        "Record Type TR", "Value Date", _
                                        "Account No. with ZALVALIX", _
                                        "Currency", "Amount", _
                                        "Beneficiary Name 1", _
                                        "Beneficiary Account No.", _
                                        "Beneficiary  Bank BIC"}
    End Sub
    ''' <summary>
    ''' Shared, so the format text is available without an instance; it returns the same text as
    ''' FileFormatName.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "G3BULK"
    End Function
    Protected Overrides ReadOnly Property AmountFieldName As String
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
    ''' TrimData walks this list to decide which columns it may cut to their DataLength.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared array itself rather than a copy, so changing one of its elements changes
    ''' it for every instance.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property
    Protected Overrides ReadOnly Property FileFormatName As String
        Get
            Return "G3BULK"
        End Get
    End Property
    ''' <summary>
    ''' For each row and each TblBankFields key, compares the value's length with that field's
    ''' DataLength. Transaction Advice is first split into chunks exactly as GenerateFile does, and
    ''' each chunk is checked on its own instead of the whole text. Every key must exist as a column
    ''' in _PreviewTable and must have a DataLength value, because both are read without checks.
    ''' </summary>
    Protected Overrides Sub ValidateDataLength()
        Try
            ' Zero-based row counter; messages use _record + 1 so the first row is reported as
            ' Record 1.
            Dim _record As Integer = 0
            Dim _adviceRecords As List(Of String) = New List(Of String)()
            Dim _temp As String = ""
            For Each _row As DataRow In _PreviewTable.Rows
                ' Cleared for each row so the advice chunks of one row are not checked again
                ' against the next row.
                _adviceRecords.Clear()
                For Each _columnName As String In TblBankFields.Keys
                    ' Only a non-empty advice takes this branch; an empty Transaction Advice falls
                    ' to the Else below and is checked as a plain field, where it cannot overflow.
                    If _columnName = "Transaction Advice" AndAlso Not IsNothingOrEmptyString(_row(_columnName)) Then

                        ' The three advice modes are tested in this order; if none is set,
                        ' _adviceRecords stays empty and the advice text is not length-checked at
                        ' all.
                        If _DataModel.IsAdviceRecordForEveryRow Then
                            _adviceRecords.Add(_row(_columnName).ToString())
                        ElseIf _DataModel.IsAdviceRecordAfterChar Then
                            _temp = _row(_columnName).ToString()

                            ' Worked example: with AdviceRecordChar 35, an 80-character advice
                            ' gives chunks of 35 and 35, and the remaining 10 are added after the
                            ' loop. Because the test is > rather than >=, a text exactly 35 long
                            ' skips the loop and is added whole by the step below.
                            While _temp.Length > _DataModel.AdviceRecordChar
                                _adviceRecords.Add(_temp.Substring(0, _DataModel.AdviceRecordChar))
                                _temp = _temp.Remove(0, _DataModel.AdviceRecordChar)


                            End While

                            ' Adds the last chunk, which is at most AdviceRecordChar characters
                            ' long.
                            If _temp.Length > 0 Then
                                _adviceRecords.Add(_temp)
                            End If
                        ElseIf _DataModel.IsAdviceRecordDelimited Then
                            ' Each piece between delimiters becomes a chunk; adjacent delimiters
                            ' produce empty chunks, which always pass the length check.
                            _adviceRecords.AddRange(_row(_columnName).ToString().Split(_DataModel.AdviceRecordDelimiter))


                        End If

                        For Each _data As String In _adviceRecords
                            ' An over-long advice chunk is reported without blocking, as for
                            ' the other auto-trimmable fields: TrimData cuts Transaction Advice
                            ' to its length.
                            If _data.Length > TblBankFields(_columnName).DataLength.Value Then
                                AddValidationError(_columnName, _PreviewTable.Columns(_columnName).Ordinal + 1, String.Format(MsgReader.GetString("E09020050"), "Record", _record + 1, _columnName, TblBankFields(_columnName).DataLength.Value), _record + 1, False)
                            End If

                        Next

                    Else


                        ' The raw string is compared without trimming, so leading and trailing
                        ' spaces count toward the length.
                        If _row(_columnName).ToString().Length > TblBankFields(_columnName).DataLength.Value Then
                            AddValidationError(_columnName, _PreviewTable.Columns(_columnName).Ordinal + 1, String.Format(MsgReader.GetString("E09020050"), "Record", _record + 1, _columnName, TblBankFields(_columnName).DataLength.Value), _record + 1, False)
                            ' A field not in AutoTrimmableFields, such as "Value Date" or "Account
                            ' No. with ZALVALIX", cannot be fixed by TrimData, so its overflow is
                            ' flagged as blocking.
                            If Not IsAutoTrimmable(_columnName) Then
                                _ErrorAtMandatoryField = True
                            End If

                        End If
                    End If
                Next
                ' Advanced only after every column of the row has been checked.
                _record += 1
            Next


        Catch ex As Exception
            ' Any failure inside the loop, such as a bank field with no matching preview column,
            ' is rethrown as a MagicException that carries only the original message.
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Applies the content rules to each row of _PreviewTable, using i for one-based record numbers
    ''' in messages. Every error added here passes True as its last argument. The checks are
    ''' independent, so a single row can collect several errors, and can even collect more than one
    ''' error for the same column.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim i As Integer = 0
        Dim _decimalAmount As Decimal = 0
        Dim dResult As Date

        ' Matches any character that is not a digit, so IsMatch is true when a value is not purely
        ' digits; an empty string has nothing to match and passes.
        Dim reg_decimal As New Regex("[^0-9]", RegexOptions.Compiled)
        ' Matches any character that is not an ASCII letter or digit, so spaces, hyphens and
        ' punctuation all fail; an empty value passes.
        Dim reg_alphanumeric As New Regex("[^0-9a-zA-Z]", RegexOptions.Compiled)

        Dim _isValid As Boolean = False


        For Each _row As DataRow In _PreviewTable.Rows
            _isValid = False
            ' DefaultValue holds a comma-separated list of allowed codes; when it is empty the
            ' check is skipped and any value passes. The comparison ignores case but not spaces,
            ' so a list written "A, B" yields the option " B", which does not match a cell holding
            ' "B".
            If Not IsNothingOrEmptyString(TblBankFields("Payment Method TR").DefaultValue) AndAlso _
                TblBankFields("Payment Method TR").DefaultValue.Length > 0 Then

                For Each _option As String In TblBankFields("Payment Method TR").DefaultValue.Split(",")
                    If _row("Payment Method TR").ToString().Equals(_option, StringComparison.InvariantCultureIgnoreCase) Then
                        _isValid = True
                        Exit For
                    End If
                Next
                If Not _isValid Then
                    AddValidationError("Payment Method TR", _PreviewTable.Columns("Payment Method TR").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Payment Method TR"), i + 1, True)
                End If

            End If

            ' The same allowed-list rule applied to Transaction Code TR.
            _isValid = False
            If Not IsNothingOrEmptyString(TblBankFields("Transaction Code TR").DefaultValue) AndAlso _
                TblBankFields("Transaction Code TR").DefaultValue.Length > 0 Then

                For Each _option As String In TblBankFields("Transaction Code TR").DefaultValue.Split(",")
                    If _row("Transaction Code TR").ToString().Equals(_option, StringComparison.InvariantCultureIgnoreCase) Then
                        _isValid = True
                        Exit For
                    End If
                Next
                If Not _isValid Then
                    AddValidationError("Transaction Code TR", _PreviewTable.Columns("Transaction Code TR").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Transaction Code TR"), i + 1, True)
                End If


            End If

            ' The same allowed-list rule applied to Record Type TR.
            _isValid = False
            If Not IsNothingOrEmptyString(TblBankFields("Record Type TR").DefaultValue) AndAlso _
                TblBankFields("Record Type TR").DefaultValue.Length > 0 Then

                For Each _option As String In TblBankFields("Record Type TR").DefaultValue.Split(",")
                    If _row("Record Type TR").ToString().Equals(_option, StringComparison.InvariantCultureIgnoreCase) Then
                        _isValid = True
                        Exit For
                    End If
                Next
                If Not _isValid Then
                    AddValidationError("Record Type TR", _PreviewTable.Columns("Record Type TR").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Record Type TR"), i + 1, True)
                End If

            End If

            'validate Value Date

            If IsDateDataType(_row("Value Date").ToString(), String.Empty, TblBankFields("Value Date").DateFormat, dResult, True) Then
                ' Date.Today has no time part, so only dates strictly before today are flagged and
                ' today itself is accepted.
                If dResult.CompareTo(Date.Today) < 0 Then
                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09030070"), "Record", i + 1, "Value Date"), i + 1, True)
                End If
                ' Weekday uses Sunday as the first day by default, returning 1 for Sunday and 7
                ' for Saturday, so weekend dates are flagged. A past weekend date gets both this
                ' error and the one above.
                If (Weekday(dResult) = 1) Or (Weekday(dResult) = 7) Then
                    AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09020030"), "Record", i + 1, "Value Date"), i + 1, True)
                End If
            Else
                ' An empty or unparseable date gets only this error; the past-date and weekend
                ' checks need a parsed date and do not run.
                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", i + 1, "Value Date"), i + 1, True)
            End If

            'validate Debit Account No
            If reg_decimal.IsMatch(_row("Account No. with ZALVALIX").ToString()) Then

                ' Reached when the debit account contains anything other than digits, including
                ' spaces or dashes; an empty account passes this check.
                AddValidationError("Account No. with ZALVALIX", _PreviewTable.Columns("Account No. with ZALVALIX").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Account No. with ZALVALIX"), i + 1, True)
            End If
            ' The same allowed-list rule applied to Currency.
            _isValid = False
            If Not IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) AndAlso _
                TblBankFields("Currency").DefaultValue.Length > 0 Then

                For Each _option As String In TblBankFields("Currency").DefaultValue.Split(",")
                    If _row("Currency").ToString().Equals(_option, StringComparison.InvariantCultureIgnoreCase) Then
                        _isValid = True
                        Exit For
                    End If
                Next
                If Not _isValid Then
                    AddValidationError("Currency", _PreviewTable.Columns("Currency").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Currency"), i + 1, True)
                End If

            End If

            'Amount
            If Not _row(_amountFieldName).ToString().Trim() = "" Then
                ' A blank amount skips all amount checks in this method. Decimal.TryParse uses the
                ' current culture's number format.
                If Decimal.TryParse(_row(_amountFieldName), _decimalAmount) Then
                    ' A non-positive amount is reported here as non-blocking only when the rows
                    ' are not consolidated; ConversionValidation handles the consolidated case and
                    ' also sets _ErrorAtMandatoryField for this one.
                    If Not (IsConsolidated) AndAlso (_decimalAmount <= 0) Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", i + 1, _amountFieldName), i + 1, False)
                    End If

                    ' Counts the digits after the decimal point in the Decimal's text. Decimal
                    ' keeps trailing zeros from parsing, so "12.30" passes with two digits while
                    ' "12.300" fails with three, even though both have the same value.
                    If _decimalAmount.ToString().IndexOf(".") > 0 AndAlso _decimalAmount.ToString().Substring(_decimalAmount.ToString().IndexOf(".") + 1).Length > 2 Then
                        AddValidationError("Amount", _PreviewTable.Columns("Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, "Amount"), i + 1, True)
                    End If

                Else

                    ' Text that does not parse as a number gets the invalid-character message
                    ' instead.
                    AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, _amountFieldName), i + 1, True)
                End If
            End If

            ' Contact holds one or more addresses separated by ";".
            If (Not _row("Contact").ToString().Trim() = "") Then
                ' The multi-address path stops at the first bad address, so it adds at most one
                ' Contact error per row; the single-address path below can add two.
                If _row("Contact").ToString().Split(";").Length > 1 Then
                    For _idx As Integer = 0 To _row("Contact").ToString().Split(";").Length - 1
                        If _row("Contact").ToString().Split(";")(_idx).Split("@").Length > 2 Or _row("Contact").ToString().Split(";")(_idx).IndexOf("@@") > 0 Then
                            AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Contact"), i + 1, True)
                            Exit For
                        ElseIf Not _row("Contact").ToString().Split(";")(_idx).Contains("@") Or Not _row("Contact").ToString().Split(";")(_idx).Substring(IIf(_row("Contact").ToString().Split(";")(_idx).IndexOf("@") < 0, 0, _row("Contact").ToString().Split(";")(_idx).IndexOf("@"))).Contains(".") Then
                            AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Contact"), i + 1, True)
                            Exit For
                        End If
                    Next
                Else
                    ' The single-address path applies the same two rules, and each rule adds its
                    ' own error.
                    If _row("Contact").ToString().Split("@").Length > 2 Or _row("Contact").ToString().IndexOf("@@") > 0 Then
                        AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Contact"), i + 1, True)
                    End If
                    If Not _row("Contact").ToString().Contains("@") Or Not _row("Contact").ToString().Substring(IIf(_row("Contact").ToString().IndexOf("@") < 0, 0, _row("Contact").ToString().IndexOf("@"))).Contains(".") Then
                        AddValidationError("Contact", _PreviewTable.Columns("Contact").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "Contact"), i + 1, True)
                    End If
                End If
            End If

            'Account No
            If reg_alphanumeric.IsMatch(_row("Beneficiary Account No.").ToString()) Then
                ' The beneficiary account must contain only letters and digits; an empty value
                ' passes here.
                AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", i + 1, "Beneficiary Account No."), i + 1, True)
            End If

            If Not _row("Beneficiary Account No.").ToString().Trim() = "" Then
                ' For the one BIC literal compared here, upper-cased and untrimmed, the account
                ' must be exactly six characters after trimming and contain only digits; the
                ' message is given "6" as the expected length.
                If _row("Beneficiary Bank BIC").ToString().ToUpper() = "BOTKSGSX" Then
                    If _row("Beneficiary Account No.").ToString().Trim().Length <> 6 OrElse reg_decimal.IsMatch(_row("Beneficiary Account No.").ToString()) Then
                        AddValidationError("Beneficiary Account No.", _PreviewTable.Columns("Beneficiary Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050041"), "Record", i + 1, "Beneficiary Account No.", "6"), i + 1, True)
                    End If
                End If
            End If

            'validate Beneficiary Bank Code
            If reg_alphanumeric.IsMatch(_row("Beneficiary Bank Code").ToString()) Then
                ' The bank code must contain only letters and digits; an empty value passes.
                AddValidationError("Beneficiary Bank Code", _PreviewTable.Columns("Beneficiary Bank Code").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", i + 1, "Beneficiary Bank Code"), i + 1, True)
            End If

            'validate Branch Code
            If reg_alphanumeric.IsMatch(_row("Beneficiary Bank Branch Code").ToString()) Then
                ' The branch code must contain only letters and digits; an empty value passes.
                AddValidationError("Beneficiary Bank Branch Code", _PreviewTable.Columns("Beneficiary Bank Branch Code").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", i + 1, "Beneficiary Bank Branch Code"), i + 1, True)
            End If

            'validate Swift Code
            If reg_alphanumeric.IsMatch(_row("Beneficiary Bank BIC").ToString()) Then
                ' The BIC must contain only letters and digits; an empty BIC passes this check but
                ' fails the length check below.
                AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", i + 1, "Beneficiary Bank BIC"), i + 1, True)
            End If
            ' The trimmed BIC length must be 8 or 11, so an empty BIC (length 0) is reported here.
            If _row("Beneficiary Bank BIC").ToString().Trim().Length <> 8 AndAlso _row("Beneficiary Bank BIC").ToString().Trim().Length <> 11 Then

                AddValidationError("Beneficiary Bank BIC", _PreviewTable.Columns("Beneficiary Bank BIC").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Record", i + 1, "Beneficiary Bank BIC", "8 or 11"), i + 1, True)
            End If
            ' Reference is required only when the trimmed, upper-cased Transaction Code TR equals
            ' "COLL".
            If _row("Reference").ToString().Trim() = "" AndAlso _row("Transaction Code TR").ToString().Trim().ToUpper() = "COLL" Then
                AddValidationError("Reference", _PreviewTable.Columns("Reference").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", i + 1, "Reference", "'Transaction Code TR' is 'COLL'"), i + 1, True)
            End If


            ' The same allowed-list rule applied to Record Type AR.
            _isValid = False
            If Not IsNothingOrEmptyString(TblBankFields("Record Type AR").DefaultValue) AndAlso _
                TblBankFields("Record Type AR").DefaultValue.Length > 0 Then

                For Each _option As String In TblBankFields("Record Type AR").DefaultValue.Split(",")
                    If _row("Record Type AR").ToString().Equals(_option, StringComparison.InvariantCultureIgnoreCase) Then
                        _isValid = True
                        Exit For
                    End If
                Next
                If Not _isValid Then
                    AddValidationError("Record Type AR", _PreviewTable.Columns("Record Type AR").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Record Type AR"), i + 1, True)
                End If

            End If


            'validate empty,Null field and invalid charecters
            For Each _column As String In TblBankFields.Keys

                ' Consolidate Field is skipped here, just as GenerateFile leaves it out of the
                ' output.
                If _column.Equals("Consolidate Field") Then
                    Continue For
                End If

                ' Every other bank field is read from the row by name, so each TblBankFields key
                ' must exist as a preview column.
                If ContainsNonPrintableChar(_row(_column)) Then
                    AddValidationError(_column, _PreviewTable.Columns(_column).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", i + 1, _column), i + 1, True)
                End If
            Next

            ' Advanced once per row so messages report one-based record numbers.
            i += 1

        Next
    End Sub

    ''' <summary>
    ''' Overwrites Value Date on every row with the single ValueDate. The field's DateFormat is
    ''' first turned into .NET custom specifiers by lower-casing "D" and "Y": "DD/MM/YYYY" becomes
    ''' "dd/MM/yyyy", while "MM" is left alone and still means months. Formatting with enUSCulture
    ''' makes separators and month names independent of the machine's culture.
    ''' </summary>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each _row As DataRow In _PreviewTable.Rows
                _row("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)

            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Rounds each numeric amount to two places and stores it as "#0.00" text: 1234.567 becomes
    ''' "1234.57" and 0.5 becomes "0.50". Math.Round on a Decimal rounds midpoints to even, so 2.345
    ''' becomes 2.34. Non-numeric amounts are left unchanged so that Validate can still report them.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim _decimalAmount As Decimal
        For Each _row As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(_row("Amount").ToString(), _decimalAmount) Then
                _row("Amount") = (Math.Round(Convert.ToDecimal(_row("Amount").ToString()), 2)).ToString("#0.00")
            End If

        Next
    End Sub
    ''' <summary>
    ''' Copies the TR payment method and transaction code into their AR columns, converts cent
    ''' amounts when IsAmountInCents is set, and blanks a fixed set of columns. The counter i is
    ''' incremented before any work, so an error message names the one-based row being processed.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim i As Integer = 0

        Try
            For Each _row As DataRow In _PreviewTable.Rows
                i += 1

                _row("Payment Method AR") = _row("Payment Method TR")
                _row("Transaction Code AR") = _row("Transaction Code TR")
                If Not IsNothingOrEmptyString(_row("Amount")) Then
                    Dim _strAmount As String = _row("Amount").ToString()
                    Dim _amnt As Decimal = 0
                    If Decimal.TryParse(_strAmount, _amnt) Then
                        If _DataModel.IsAmountInCents Then
                            ' Example in cents: "12345" becomes 123.45 and is then stored as
                            ' "123.45". When amounts are not in cents, they are left untouched by
                            ' this method.
                            _row("Amount") = Convert.ToDecimal(_row("Amount").ToString()) / 100

                            _row("Amount") = Convert.ToDecimal(_row("Amount").ToString()).ToString("#0.00")
                        End If
                    End If
                End If
                ' The blanked columns stay in the table; GenerateFile still writes any of them
                ' whose Detail is "Transaction", as empty values.
                _row("Serial No. TR") = ""
                _row("Beneficiary Attention") = ""

                _row("Beneficiary Address 3") = ""
                _row("Beneficiary Country") = ""
                _row("Beneficiary Bank Name") = ""
                _row("Beneficiary Bank Code") = ""
                _row("Beneficiary Bank Branch Name") = ""
                _row("Beneficiary Bank Branch Code") = ""
                _row("Beneficiary Bank Address 1") = ""
                _row("Beneficiary Bank Address 2") = ""
                _row("Beneficiary Bank Address 3") = ""
                _row("Beneficiary Bank Country") = ""
                _row("Intermediary Bank Name") = ""
                _row("Intermediary Bank Branch Name") = ""
                _row("Intermediary Bank Address 1") = ""
                _row("Intermediary Bank Address 2") = ""
                _row("Intermediary Bank Address 3") = ""
                _row("Intermediary Bank Country") = ""
                _row("Intermediary Bank BIC") = ""
                _row("Charge Account No.") = ""
                _row("Message to Bank") = ""
                _row("Charge Code") = ""
                _row("Contract No") = ""
                _row("Delivery Mode") = ""


                _row("Serial No. AR") = ""
            Next
        Catch ex As ArithmeticException
            ' OverflowException derives from ArithmeticException and is caught here; both handlers
            ' report the current one-based row.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", i, " Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", i, " Amount"))
        End Try
    End Sub
    ''' <summary>
    ''' Variant of GenerateOutputFormat that copies the AR codes only when _consolidatedRecordCount
    ''' &gt; 0, that is, after a consolidation has produced rows. It always formats amounts to two
    ''' decimals and never converts cents.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim i As Integer = 0

        Try
            For Each _row As DataRow In _PreviewTable.Rows
                i += 1

                ' Without consolidated rows, the AR columns keep whatever values they already
                ' held.
                If _consolidatedRecordCount > 0 Then
                    _row("Payment Method AR") = _row("Payment Method TR")
                End If

                If _consolidatedRecordCount > 0 Then
                    _row("Transaction Code AR") = _row("Transaction Code TR")
                End If
                If Not IsNothingOrEmptyString(_row("Amount")) Then
                    Dim _strAmount As String = _row("Amount").ToString()
                    Dim _amnt As Decimal = 0
                    If Decimal.TryParse(_strAmount, _amnt) Then
                        ' Formatting with "#0.00" always gives two decimals: "7" becomes "7.00".
                        _row("Amount") = Convert.ToDecimal(_row("Amount").ToString()).ToString("#0.00")
                    End If
                End If
                _row("Serial No. TR") = ""
                _row("Beneficiary Attention") = ""

                _row("Beneficiary Address 3") = ""
                _row("Beneficiary Country") = ""
                _row("Beneficiary Bank Name") = ""
                _row("Beneficiary Bank Code") = ""
                _row("Beneficiary Bank Branch Name") = ""
                _row("Beneficiary Bank Branch Code") = ""
                _row("Beneficiary Bank Address 1") = ""
                _row("Beneficiary Bank Address 2") = ""
                _row("Beneficiary Bank Address 3") = ""
                _row("Beneficiary Bank Country") = ""
                _row("Intermediary Bank Name") = ""
                _row("Intermediary Bank Branch Name") = ""
                _row("Intermediary Bank Address 1") = ""
                _row("Intermediary Bank Address 2") = ""
                _row("Intermediary Bank Address 3") = ""
                _row("Intermediary Bank Country") = ""
                _row("Intermediary Bank BIC") = ""
                _row("Charge Account No.") = ""
                _row("Message to Bank") = ""
                _row("Charge Code") = ""
                _row("Contract No") = ""
                _row("Delivery Mode") = ""


                _row("Serial No. AR") = ""
            Next
        Catch ex As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", i, " Amount"))
        Catch ex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", i, " Amount"))
        End Try
    End Sub
    ''' <summary>
    ''' Merges rows that share the same group-by values into one row per group. It checks that every
    ''' amount parses, builds one filter per distinct value combination, and for each group creates
    ''' a row that holds the summed or first amount and comma-joined reference values. It then
    ''' replaces _PreviewTable and reruns formatting and all validation passes. When GroupByFields
    ''' is empty, nothing happens.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String))
        'Requirement ID 029
        If GroupByFields.Count <> 0 Then
            ValidateGroupByAndReferenceFields(GroupByFields, ReferenceFields)

            ' When Consolidate Field is the only grouping column and is blank on every row,
            ' consolidation is abandoned and IsConsolidated is cleared, leaving _PreviewTable as
            ' it was.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then
                Dim _hasConsolidatedValue As Boolean = False
                For Each _row As DataRow In _PreviewTable.Rows
                    If Not _row("Consolidate Field").ToString().Trim() = String.Empty Then
                        _hasConsolidatedValue = True
                        Exit For
                    End If
                Next
                If Not _hasConsolidatedValue Then 'ADD REQID090 
                    IsConsolidated = False
                    Exit Sub
                End If
            End If
            'END: validation to check whether groupByFields is not already completed as per template

            Dim strGroupByFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
            ' Two-column table: column 0 holds the prefix taken from AppendText and column 1 the
            ' reference column name. IIf keeps at least one row, so with no reference fields row 0
            ' holds two empty strings and the loops skip it because its name is blank.
            Dim strRefFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String
            strRefFields(0, 0) = ""
            strRefFields(0, 1) = ""

            For i As Integer = 0 To GroupByFields.Count - 1
                strGroupByFields(i) = GroupByFields.Item(i)
            Next
            For i As Integer = 0 To ReferenceFields.Count - 1

                ' AppendText may be shorter than ReferenceFields; reference fields without a
                ' matching entry get an empty prefix.
                If i < AppendText.Count Then
                    strRefFields(i, 0) = AppendText.Item(i)
                Else
                    strRefFields(i, 0) = ""
                End If
                strRefFields(i, 1) = ReferenceFields.Item(i)
            Next

            Dim _filterCondition As String = String.Empty
            Dim lstFilterCondition As New List(Of String)
            ' Accumulates text for each reference field position: the prefix followed by every
            ' grouped row's value and a comma.
            Dim strFilterFields(41) As String
            Dim disAmount As Decimal = 0
            Dim row As Integer = 0
            ' Pre-pass: every amount must parse before anything is changed, and the first bad row
            ' aborts with its one-based number while _PreviewTable is still intact. A DBNull
            ' amount is not Nothing; its text is "", which fails TryParse and raises the second
            ' error.
            For Each dr As DataRow In _PreviewTable.Rows
                row = row + 1
                If dr("Amount") Is Nothing Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", row, "Amount"))
                Else
                    Dim _strAmount As String = dr("Amount").ToString()
                    Dim _dAmount As Decimal = 0
                    If Not Decimal.TryParse(_strAmount, _dAmount) Then

                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", row, "Amount"))
                    End If


                End If
            Next


            Try

                ' DefaultView is the table's shared view, so the RowFilter set below also filters
                ' that default view for anything else bound to _PreviewTable.
                _consolidatedDataView = _PreviewTable.DefaultView
                _consolidatedData = New DataTable


                ' Every consolidated column is typed String whatever its source type, so amounts
                ' are stored as text in the merged rows.
                For Each col As DataColumn In _PreviewTable.Columns
                    _consolidatedData.Columns.Add(col.ColumnName, GetType(String))
                Next

                ' Group-by names are changed to the exact case of the matching TblBankFields key,
                ' so "currency" becomes "Currency"; names with no matching key are kept as given,
                ' and blank entries are skipped.
                For i1 As Integer = 0 To strGroupByFields.GetUpperBound(0)
                    If strGroupByFields(i1).Trim.Length = 0 Then Continue For
                    For Each _column As String In TblBankFields.Keys
                        If _column.ToUpper() = strGroupByFields(i1).ToUpper Then
                            strGroupByFields(i1) = _column
                        End If
                    Next
                Next
                ' Builds one filter expression per distinct combination of group-by values, in the
                ' order the combinations first appear, such as Currency = 'USD' AND Value Date =
                ' '...', with column names escaped and single quotes in values escaped.
                For Each dv As DataRow In _PreviewTable.Rows

                    _filterCondition = "1=1"

                    For Each _column As String In strGroupByFields
                        If Not IsNothingOrEmptyString(_column) Then
                            _filterCondition = String.Format("{0} AND {1} = '{2}'", _filterCondition, EscapeSpecialCharsForColumnName(_column), EscapeSingleQuote(dv(_column).ToString()))
                        End If
                    Next
                    ' Starting from "1=1" lets every clause begin with " AND "; the two Replace
                    ' calls remove that seed, leaving "" when every group-by name was blank, and
                    ' such a row adds no group.
                    _filterCondition = _filterCondition.Replace("1=1 AND ", "")
                    _filterCondition = _filterCondition.Replace("1=1", "")
                    If Not _filterCondition = "" Then
                        ' Identical filter strings are added only once, so each group is processed
                        ' a single time.
                        If lstFilterCondition.IndexOf(_filterCondition) = -1 Then
                            lstFilterCondition.Add(_filterCondition)
                        End If
                    End If


                Next

                ' Reference names are changed to the exact key case in the same way as the
                ' group-by names.
                For i1 As Integer = 0 To strRefFields.GetUpperBound(0)
                    If strRefFields(i1, 1).Trim.Length = 0 Then Continue For
                    For Each _column As String In TblBankFields.Keys
                        If _column.ToUpper() = strRefFields(i1, 1).ToUpper Then
                            strRefFields(i1, 1) = _column
                        End If
                    Next
                Next
                For Each _itemFilter As String In lstFilterCondition

                    _consolidatedDataView.RowFilter = String.Empty
                    ' The filter narrows the view to this group's rows; RowFilter is cleared first
                    ' so the previous group's filter is replaced rather than combined.
                    _consolidatedDataView.RowFilter = _itemFilter

                    If _consolidatedDataView.Count > 0 Then
                        ' Seeds each accumulator with its prefix, which also discards the previous
                        ' group's text.
                        For i As Integer = 0 To strRefFields.GetUpperBound(0)
                            If strRefFields(i, 1).Trim.Length = 0 Then Continue For
                            strFilterFields(i) = strRefFields(i, 0).ToString
                        Next

                        disAmount = 0
                        Dim firstRow As DataRow = _consolidatedDataView(0).Row
                        For Each dv As DataRowView In _consolidatedDataView
                            ' With _isNegativePaymentOption, each grouped row's amount is negated
                            ' in place before it is summed, so the source rows in _PreviewTable
                            ' change as well.
                            If _isNegativePaymentOption Then
                                dv(_amountFieldName) = Convert.ToDecimal(dv(_amountFieldName).ToString()) * -1
                            End If

                            ' With IsCheckedSumAmount, amounts are summed (10 and 15.5 give 25.5);
                            ' otherwise the group amount is the first row's amount, read again on
                            ' every pass, after that row's negation.
                            If IsCheckedSumAmount Then
                                disAmount += Convert.ToDecimal(dv(_amountFieldName).ToString())
                            Else
                                disAmount = Convert.ToDecimal(firstRow(_amountFieldName).ToString())
                            End If

                            For i As Integer = 0 To strRefFields.GetUpperBound(0)
                                If strRefFields(i, 1).Trim.Length = 0 Then Continue For
                                ' Appends each row's reference value with a trailing comma: prefix
                                ' "INV:" and values A1 and A2 build "INV:A1,A2,".
                                strFilterFields(i) = strFilterFields(i) & dv(strRefFields(i, 1).ToString) & ","
                            Next
                        Next
                        Dim _dr As DataRow = _consolidatedData.NewRow()
                        ' The first row of the group also receives the total, and every bank field
                        ' is then copied from it into the new row. Columns that are neither
                        ' group-by nor reference fields therefore take the first row's values, and
                        ' columns not in TblBankFields stay empty.
                        firstRow(_amountFieldName) = disAmount.ToString()
                        For Each _column As String In TblBankFields.Keys
                            _dr(_column) = firstRow(_column)
                            _dr(_amountFieldName) = disAmount.ToString()
                        Next

                        For i As Integer = 0 To strRefFields.GetUpperBound(0)
                            If strRefFields(i, 1).Trim.Length = 0 Then Continue For
                            ' Removes the trailing comma; each group has at least one row, so the
                            ' accumulated text always ends with one.
                            _dr(strRefFields(i, 1)) = strFilterFields(i).Substring(0, strFilterFields(i).Length - 1)
                        Next

                        _consolidatedData.Rows.Add(_dr)
                    End If



                Next

                ' Records the row count before consolidation.
                _totalRecordCount = _PreviewTable.Rows.Count
                If _consolidatedData.Rows.Count > 0 Then
                    _consolidatedRecordCount = _consolidatedData.Rows.Count

                    ' The preview rows are cleared and replaced by a copy of the merged table,
                    ' whose columns are all String. When no group was produced, _PreviewTable is
                    ' kept as it was and the consolidated count is 0.
                    _PreviewTable.Rows.Clear()


                    _PreviewTable = _consolidatedData.Copy()
                Else
                    _consolidatedRecordCount = 0
                End If

                ' Errors recorded earlier refer to rows that no longer exist, so they are cleared
                ' and rebuilt. FormatOutput runs before validation so the checks see two-decimal
                ' amounts, and ConversionValidation runs last so it checks the group totals.
                ValidationErrors.Clear()
                FormatOutput()
                GenerateHeader()
                GenerateTrailer()

                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()

                ConversionValidation()
            Catch ex As MagicException
                ' A MagicException is rethrown with its message only; any other exception is
                ' wrapped with a prefix.
                Throw New MagicException(ex.Message.ToString())
            Catch ex As Exception
                Throw New Exception("Error on Consolidatiing records : " & ex.Message.ToString())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Requires the master template to be exactly MasterTemplateNonFixed, because GetType Is
    ''' rejects subclasses. For each row it writes every bank field whose Detail is "Transaction",
    ''' except Consolidate Field, joined by commas in TblBankFields key order, and then one extra
    ''' line per advice chunk. It returns True only when SaveTextToFile succeeds.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim _tempbuffer As String = ""
        Dim IFXBuffer As String = ""
        Dim _count As Integer = 0
        Dim _adviceRecords As List(Of String) = New List(Of String)()
        Dim _temp As String = ""
        Dim _columnCount As Integer = 0
        Dim _EncryptMasterTemplateNonFixed As MasterTemplateNonFixed
        Dim _enclosureCharacter As String
        Dim i As Integer = 0
        ' Index of the last row, used so that no line break follows the final row; for an empty
        ' table it is -1 and an empty text is saved.
        Dim count As Integer = _PreviewTable.Rows.Count - 1
        Dim boolen As Boolean = False

        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            _EncryptMasterTemplateNonFixed = DirectCast(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' The enclosure character is trimmed; when it is missing or empty, fields are written
        ' without enclosure.
        If IsNothingOrEmptyString(_EncryptMasterTemplateNonFixed.EnclosureCharacter) Then
            _enclosureCharacter = ""
        Else
            _enclosureCharacter = _EncryptMasterTemplateNonFixed.EnclosureCharacter.Trim()
        End If

        For Each _row As DataRow In _PreviewTable.Rows
            _adviceRecords.Clear()
            _count = 0
            _tempbuffer = ""
            For Each _columnName As String In TblBankFields.Keys


                ' The amount is written as its absolute value and also stored back into the row,
                ' so negated totals appear positive; an empty or non-numeric amount makes
                ' Convert.ToDecimal throw here.
                If _columnName = "Amount" Then
                    _row(_columnName) = Math.Abs(Convert.ToDecimal(_row(_columnName).ToString()))  'REQ057

                End If

                If TblBankFields(_columnName).Detail = "Transaction" Then
                    If Not _columnName.Equals("Consolidate Field") Then

                        _tempbuffer += IIf(_tempbuffer = "", "", ",") + _enclosureCharacter + _row(_columnName).ToString() + _enclosureCharacter

                    End If

                ElseIf TblBankFields(_columnName).Detail = "Advice" Then


                    ' Advice lines are produced when the loop reaches Serial No. AR, splitting
                    ' Transaction Advice with the same three modes used in ValidateDataLength.
                    If _columnName = "Serial No. AR" Then
                        If Not IsNothingOrEmptyString(_row("Transaction Advice")) Then


                            If _DataModel.IsAdviceRecordForEveryRow Then
                                _adviceRecords.Add(_row("Transaction Advice").ToString())
                            ElseIf _DataModel.IsAdviceRecordAfterChar Then
                                _temp = _row("Transaction Advice").ToString()

                                While _temp.Length > _DataModel.AdviceRecordChar
                                    _adviceRecords.Add(_temp.Substring(0, _DataModel.AdviceRecordChar))
                                    _temp = _temp.Remove(0, _DataModel.AdviceRecordChar)


                                End While

                                If _temp.Length > 0 Then
                                    _adviceRecords.Add(_temp)
                                End If
                            ElseIf _DataModel.IsAdviceRecordDelimited Then
                                _adviceRecords.AddRange(_row("Transaction Advice").ToString().Split(_DataModel.AdviceRecordDelimiter))
                            End If

                            ' Each chunk starts a new line built from this row's values. It runs
                            ' from preview column index _count, the position of Serial No. AR
                            ' among the TblBankFields keys, up to the second-to-last preview
                            ' column, and the chunk then takes the place of the last column. Keys
                            ' and preview columns must therefore be in the same order.
                            For Each _data As String In _adviceRecords
                                _temp = _data
                                _tempbuffer += vbCrLf

                                For _columnCount = _count To _PreviewTable.Columns.Count - 2
                                    _tempbuffer += IIf(_columnCount = _count, "", ",") + _enclosureCharacter + _row(_columnCount).ToString() + _enclosureCharacter
                                Next

                                _tempbuffer += "," + _enclosureCharacter + _temp + _enclosureCharacter

                            Next

                        End If


                    End If
                End If

                _count += 1
            Next


            ' Rows are joined by CRLF, with none added after the last row.
            IFXBuffer += _tempbuffer + IIf(i = count, "", vbCrLf)
            i += 1
        Next

        Dim _tempFile As String

        ' With encryption, the plain text goes to a temporary file whose path is derived by
        ' cutting a fixed number of characters off _outputFile; without it, the text is written
        ' directly to OutputFileName.
        If _EncryptMasterTemplateNonFixed.EncryptCustomerOutputFile Then
            _tempFile = _outputFile.Substring(0, _outputFile.Length - 18) + "tempFile.txt"
        Else
            _tempFile = OutputFileName
        End If
        Dim tempString As String
        ' The whole file is upper-cased, including names, addresses and messages.
        tempString = IFXBuffer.ToUpper
        If SaveTextToFile(tempString, _tempFile) Then
            If _EncryptMasterTemplateNonFixed.EncryptCustomerOutputFile Then
                ' The temporary file is deleted whether or not encryption succeeds.
                Try
                    ' OutputFileName receives the encrypted result. If encryption throws, the
                    ' Finally block deletes the temporary file and the exception propagates, so no
                    ' value is returned.
                    EncryptNormalOutput(GIROENGnu147, _tempFile, OutputFileName)
                Finally
                    Dim tfile As New IO.FileInfo(_tempFile)
                    If tfile.Exists Then
                        tfile.Delete()
                    End If
                End Try

            End If
            boolen = True
        End If
        Return boolen
    End Function

    ''' <summary>
    ''' Checks only amounts that parse. For consolidated rows, a non-positive amount is reported as
    ''' an error passing True; otherwise it only sets _ErrorAtMandatoryField, since Validate has
    ''' already reported it as non-blocking. An amount whose text is longer than its DataLength also
    ''' sets the flag.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim _decimalAmount As Decimal = 0
        Dim _row As Integer = 0
        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(AmountFieldName), _decimalAmount) Then
                If IsConsolidated Then
                    If _decimalAmount <= 0 Then
                        AddValidationError(AmountFieldName, _PreviewTable.Columns(AmountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", _row + 1, AmountFieldName), _row + 1, True)
                    End If
                Else
                    If _decimalAmount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If


                ' Length is measured on the stored text: "1234567.89" is 10 characters. This
                ' raises the flag without adding a message.
                If dr(AmountFieldName).ToString().Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    _ErrorAtMandatoryField = True
                End If
            End If
            _row += 1
        Next
    End Sub
    ''' <summary>
    ''' Cuts auto-trimmable columns to their DataLength, handles Contact by address boundaries and
    ''' leaves Transaction Advice whole, since its chunks are checked separately. It then clears the
    ''' errors and reruns the length, mandatory and content checks; ConversionValidation is not
    ''' rerun here.
    ''' </summary>
    Public Overrides Sub TrimData()
        Try
            Dim _position As Integer
            For Each _dataRow As DataRow In _PreviewTable.Rows
                For Each _column As String In AutoTrimmableFields
                    If _column = "Contact" Then
                        _position = 0
                        ' Contact is limited to a fixed 50 characters, not to its DataLength;
                        ' length is measured on the trimmed text but the cut is made on the
                        ' untrimmed value. When the 50th character (index 49) is "," or ";", the
                        ' first 50 characters are kept, ending with that separator.
                        If _dataRow(_column).ToString.Trim.Length > 50 Then
                            If _dataRow(_column).ToString().Substring(49, 1) = "," OrElse _dataRow(_column).ToString().Substring(49, 1) = ";" Then
                                _dataRow(_column) = _dataRow(_column).ToString().Substring(0, 50)
                            Else
                                _dataRow(_column) = _dataRow(_column).ToString().Substring(0, 50)
                                ' Otherwise the text is cut to 50 characters and then back to the
                                ' last "," or ";", dropping a partly cut address. For example, a
                                ' 60-character value with ";" at index 7 becomes its first 7
                                ' characters. With no separator at all, Contact is cleared.
                                _position = IIf(_dataRow(_column).ToString().LastIndexOf(",") > _dataRow(_column).ToString().LastIndexOf(";"), _dataRow(_column).ToString().LastIndexOf(","), _dataRow(_column).ToString().LastIndexOf(";"))

                                If _position < 0 Then
                                    _dataRow(_column) = ""
                                Else
                                    _dataRow(_column) = _dataRow(_column).ToString().Substring(0, _position)
                                End If

                            End If
                        End If
                    ElseIf _column = "Transaction Advice" Then

                    Else
                        ' Other columns are cut to DataLength: with DataLength 35, a 40-character
                        ' name keeps its first 35 characters.
                        If _dataRow(_column).ToString().Length > TblBankFields(_column).DataLength.Value Then
                            _dataRow(_column) = _dataRow(_column).ToString().Substring(0, TblBankFields(_column).DataLength.Value)
                        End If
                    End If

                Next
            Next
        Catch ex As Exception
            Throw New MagicException("Error while Trimming Trimmable Fields: " & ex.Message.ToString)
        End Try
        ' Errors are cleared and rebuilt so that overflows fixed by trimming no longer appear.
        _ValidationErrors.Clear()
        ValidateDataLength()
        ValidateMandatoryFields()
        Validate()
    End Sub
    ''' <summary>
    ''' Runs the program at GiroGPG with arguments of the form --homedir "&lt;its folder&gt;"
    ''' --output "&lt;out&gt;" -er &lt;recipient&gt; --armor "&lt;in&gt;". The paths are quoted so
    ''' they may contain spaces. It waits for the program to finish, and any non-zero exit code is
    ''' turned into an exception.
    ''' </summary>
    Private Sub EncryptNormalOutput(GiroGPG As String, argInputFile As String, ByVal argOutputFile As String)
        ' The home directory is the folder holding the gpg program.
        Dim GiroFolder As String = System.IO.Path.GetDirectoryName(GiroGPG)


        Dim _argument = " --output " + """" + argOutputFile + """" + " -er mygiro --armor " + """" + argInputFile + """"
        _argument = "--homedir " + """" + GiroFolder + """" + _argument
        Dim proc As Diagnostics.Process = Process.Start(GiroGPG, _argument)
        ' WaitForExit has no timeout, so the calling thread waits as long as the program runs.
        proc.WaitForExit()
        ' On failure the process object is disposed before throwing; on success it is closed and
        ' disposed below.
        If proc.ExitCode <> 0 Then
            proc.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If
        proc.Close()
        proc.Dispose()
    End Sub
End Class
