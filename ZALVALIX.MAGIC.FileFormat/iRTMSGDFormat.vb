' Configures the iRTMSGD format on iRTMSFormat and adds one business rule plus a character check.
' Shared arrays define the 47 editable columns, with Debtor Reference as the reference column, and
' the 39-name auto-trim subset that the base reads through AutoTrimmableFields.
' CustomiRTMSValidate scans every row of _PreviewTable. A row whose Transaction Code TR is DDR
' must carry a Debtor Reference, and each TblBankFields column is checked for non-ASCII text.
' Every failure is recorded through AddValidationError.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate

Public Class iRTMSGDFormat
    Inherits iRTMSFormat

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
        "Debtor Reference",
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
    ''' Same 39 names as iRTMSGCFormat's trim list, but with Debtor Reference in place of Creditor
    ''' Reference. Transaction Advice is not listed here, although OiRTMSGDFormat lists it.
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
        "Beneficiary Bank Branch Name",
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
        "Debtor Reference",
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

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "iRTMSGD"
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

    Public Shared Function OutputFormatString() As String
        Return "iRTMSGD"
    End Function

    Protected Overrides Sub CustomiRTMSValidate()

        ' Rows are counted from zero and reported from one, so the first row of the preview table
        ' is logged as Record 1.
        Dim recIndex As Integer = 0
        ' The code is trimmed and upper-cased, so " ddr " matches DDR. AndAlso stops at the empty
        ' check, so a blank code never reaches ToString. A blank Debtor Reference on any other
        ' code passes.
        For Each dr As DataRow In _PreviewTable.Rows
            'if Transaction Code TR = "DDR" and Debtor Reference IsNothingOrEmptyString Then
            If Not IsNothingOrEmptyString(dr("Transaction Code TR")) AndAlso dr("Transaction Code TR").ToString.Trim.ToUpper = "DDR" AndAlso IsNothingOrEmptyString(dr("Debtor Reference")) Then
                ' The position passed is Ordinal + 1, so a Debtor Reference column at ordinal 36
                ' is reported as 37. The E09050010 template receives "Record", the record number,
                ' the field name and the condition text.
                AddValidationError("Debtor Reference", _PreviewTable.Columns("Debtor Reference").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recIndex + 1, "Debtor Reference", "'Transaction Code TR' is 'DDR'"), recIndex + 1, True)
            End If

            ' Runs for every row, whatever the transaction code. Each TblBankFields key is used as
            ' a column name of the row, and each field with non-ASCII text adds its own error, so
            ' one row may report several.
            For Each key In TblBankFields.Keys
                If ContainsNonASCIIChar(dr(key)) Then
                    AddValidationError(key, _PreviewTable.Columns(key).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", recIndex + 1, key), recIndex + 1, True)
                End If
            Next

            ' Incremented after both checks on every row, keeping the reported record number
            ' aligned with the row's place in _PreviewTable.
            recIndex += 1
        Next

    End Sub
End Class
