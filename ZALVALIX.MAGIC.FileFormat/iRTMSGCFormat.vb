''' <summary>
''' Declares the iRTMSGC format for the iRTMSFormat base purely as configuration. It supplies Shared
''' lists of editable and auto-trimmed column names, with Creditor Reference as the reference
''' column, plus the format name. The base reads the trim list and name through the two overrides.
''' Other code can fetch the editable, group-by and reference lists and the output name from the
''' type itself. Unlike iRTMSCIFormat and iRTMSGDFormat, it declares no CustomiRTMSValidate
''' override, so it adds no per-row checks.
''' </summary>
Public Class iRTMSGCFormat
    Inherits iRTMSFormat

    ''' <summary>
    ''' Same editable names as OiRTMSGCFormat, with Creditor Reference as the reference column. All
    ''' three list properties return this one array.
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
        "Creditor Reference",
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
    ''' Trim subset of 39 names: the OiRTMSGCFormat list without Transaction Advice. It still keeps
    ''' Charge Account No. and omits the bank and branch codes.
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
        "Creditor Reference",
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
            ' Every editable column is a valid group-by field. The array returned is the same
            ' object as EditableFields and ValidReferenceFields return, so a change made through
            ' one shows in all three.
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
            ' Same literal as OutputFormatString, read by the base through an instance.
            Return "iRTMSGC"
        End Get
    End Property

    Public Shared Function OutputFormatString() As String
        Return "iRTMSGC"
    End Function
End Class
