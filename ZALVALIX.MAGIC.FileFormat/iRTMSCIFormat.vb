' Sets up the iRTMSCI format on top of iRTMSFormat and adds its own row checks. Shared arrays give
' the editable, group-by and reference columns and the auto-trim subset, and the overridden
' properties hand the trim list and format name to the base. CustomiRTMSValidate walks
' _PreviewTable row by row. It flags a missing Beneficiary Address 1 when Delivery Mode is B, and
' any non-ASCII value in the columns keyed by TblBankFields. Each failure is recorded through
' AddValidationError and the scan continues rather than stopping.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate

Public Class iRTMSCIFormat
    Inherits iRTMSFormat

    ''' <summary>
    ''' Same 47 names as OiRTMSCIFormat's editable list, with Customer Reference as the reference
    ''' column. The group-by and reference properties return this same array.
    ''' </summary>
    Shared _editableFields() As String = {
        "Serial No. TR",
        "Payment Method TR",
        "Transaction Code TR",
        "Record Type TR",
        "Value Date",
        "Account No. with ZALVALIX",
        "Currency",
        "Amount",
        "Beneficiary Name 1",
        "Beneficiary Name 2",
        "Beneficiary Attention",
        "Beneficiary Contact",
        "Beneficiary Address 1",
        "Beneficiary Address 2",
        "Beneficiary Address 3",
        "Beneficiary Country",
        "Beneficiary Account No.",
        "Beneficiary Bank Name",
        "Beneficiary Bank Code",
        "Beneficiary Bank Branch Name",
        "Beneficiary Bank Branch Code",
        "Beneficiary Bank Address 1",
        "Beneficiary Bank Address 2",
        "Beneficiary Bank Address 3",
        "Beneficiary Bank Country",
        "Beneficiary Bank BIC",
        "Intermediary Bank Name",
        "Intermediary Bank Branch Name",
        "Intermediary Bank Address 1",
        "Intermediary Bank Address 2",
        "Intermediary Bank Address 3",
        "Intermediary Bank Country",
        "Intermediary Bank BIC",
        "Charge Account No.",
        "Message to Beneficiary",
        "Message to Bank",
        "Customer Reference",
        "Charge Code",
        "Contract No",
        "Delivery Mode",
        "Special Flag",
        "Serial No. AR",
        "Payment Method AR",
        "Transaction Code AR",
        "Record Type AR",
        "Transaction Advice",
        "Account Currency"
    }

    ''' <summary>
    ''' Auto-trim subset of 40 names. Like OiRTMSCIFormat it keeps the bank and branch codes, but it
    ''' also drops Transaction Advice. Charge Account No. and the date, amount, account and
    ''' account-currency columns are left out as well.
    ''' </summary>
    Shared _autoTrimmableFields() As String = {
        "Serial No. TR",
        "Payment Method TR",
        "Transaction Code TR",
        "Record Type TR",
        "Currency",
        "Beneficiary Name 1",
        "Beneficiary Name 2",
        "Beneficiary Attention",
        "Beneficiary Contact",
        "Beneficiary Address 1",
        "Beneficiary Address 2",
        "Beneficiary Address 3",
        "Beneficiary Country",
        "Beneficiary Bank Name",
        "Beneficiary Bank Code",
        "Beneficiary Bank Branch Name",
        "Beneficiary Bank Branch Code",
        "Beneficiary Bank Address 1",
        "Beneficiary Bank Address 2",
        "Beneficiary Bank Address 3",
        "Beneficiary Bank Country",
        "Beneficiary Bank BIC",
        "Intermediary Bank Name",
        "Intermediary Bank Branch Name",
        "Intermediary Bank Address 1",
        "Intermediary Bank Address 2",
        "Intermediary Bank Address 3",
        "Intermediary Bank Country",
        "Intermediary Bank BIC",
        "Message to Beneficiary",
        "Message to Bank",
        "Customer Reference",
        "Charge Code",
        "Contract No",
        "Delivery Mode",
        "Special Flag",
        "Serial No. AR",
        "Payment Method AR",
        "Transaction Code AR",
        "Record Type AR"
    }

    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Public Shared ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Public Shared ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "iRTMSCI"
        End Get
    End Property

    Public Shared Function OutputFormatString() As String
        Return "iRTMSCI"
    End Function

    Protected Overrides Sub CustomiRTMSValidate()

        ' Zero-based count of the rows seen so far. Every error reports recIndex + 1, so the third
        ' row of the preview table is logged as Record 3.
        Dim recIndex As Integer = 0
        ' Delivery Mode is trimmed and upper-cased first, so " b " counts as B. A DBNull value
        ' turns into an empty string through ToString and never triggers the address rule.
        For Each dr As DataRow In _PreviewTable.Rows
            'Delivery Mode = "B" requires Beneficiary Address 1

            If dr("Delivery Mode").ToString.Trim.ToUpper = "B" AndAlso IsNothingOrEmptyString(dr("Beneficiary Address 1")) Then
                ' The column argument is the 1-based position Ordinal + 1, so a column at ordinal
                ' 12 is reported as 13. The message template fetched with E09050010 is filled, in
                ' order, with "Record", the record number, the field name and the condition text.
                AddValidationError("Beneficiary Address 1", _PreviewTable.Columns("Beneficiary Address 1").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recIndex + 1, "Beneficiary Address 1", "'Delivery Mode' is 'B'"), recIndex + 1, True)
            End If

            'Custom Validation for non-ASCII checking
            For Each key In TblBankFields.Keys
                ' Each key of TblBankFields is read as a column of this row, so every key has to
                ' name a column of _PreviewTable. A row with several non-ASCII fields gets one
                ' error per field, alongside any address error.
                If ContainsNonASCIIChar(dr(key)) Then
                    AddValidationError(key, _PreviewTable.Columns(key).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", recIndex + 1, key), recIndex + 1, True)
                End If
            Next

            ' Advanced once per row after both checks, whatever they found, so the numbering stays
            ' in step with the row order of _PreviewTable.
            recIndex += 1
        Next
    End Sub
End Class
