Public Class OiRTMSRMFormat
    Inherits iRTMSFormat

    '<summary>
    '{Serial No. TR, Payment Method TR, Transaction Code TR, Record Type TR, Value Date, Account No. with ZALVALIX, Currency, Amount, Beneficiary Name 1, Beneficiary Name 2, 
    'Beneficiary Attention, Beneficiary Contact, Beneficiary Address 1, Beneficiary Address 2, Beneficiary Address 3, Beneficiary Country, Beneficiary Account No., 
    'Beneficiary Bank Name, Beneficiary Bank Code, Beneficiary Bank Branch Name, Beneficiary Bank Branch Code, Beneficiary Bank Address 1, Beneficiary Bank Address 2, 
    'Beneficiary Bank Address 3, Beneficiary Bank Country, Beneficiary Bank BIC, Intermediary Bank Name, Intermediary Bank Branch Name, Intermediary Bank Address 1, 
    'Intermediary Bank Address 2, Intermediary Bank Address 3, Intermediary Bank Country, Intermediary Bank BIC, Charge Account No., Message to Beneficiary, 
    'Message to Bank, Customer Reference, Charge Code, Contract No, Delivery Mode, Pre-Advice Flag, Serial No. AR, Payment Method AR, Transaction Code AR, 
    'Record Type AR, Transaction Advice, Account Currency}
    '</summary>


    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Private Shared _editableFields() As String = {"Serial No. TR", "Payment Method TR", "Transaction Code TR", "Record Type TR", "Value Date", "Account No. with ZALVALIX", "Currency", "Amount", "Beneficiary Name 1", "Beneficiary Name 2",
                    "Beneficiary Attention", "Beneficiary Contact", "Beneficiary Address 1", "Beneficiary Address 2", "Beneficiary Address 3", "Beneficiary Country", "Beneficiary Account No.",
                    "Beneficiary Bank Name", "Beneficiary Bank Code", "Beneficiary Bank Branch Name", "Beneficiary Bank Branch Code", "Beneficiary Bank Address 1", "Beneficiary Bank Address 2",
                    "Beneficiary Bank Address 3", "Beneficiary Bank Country", "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", "Intermediary Bank Address 1",
                    "Intermediary Bank Address 2", "Intermediary Bank Address 3", "Intermediary Bank Country", "Intermediary Bank BIC", "Charge Account No.", "Message to Beneficiary",
                    "Message to Bank", "Customer Reference", "Charge Code", "Contract No", "Delivery Mode", "Pre-Advice Flag", "Serial No. AR", "Payment Method AR", "Transaction Code AR",
                    "Record Type AR", "Transaction Advice", "Account Currency"}

    ''' <summary>
    ''' Overrides, so base-class code that reads AutoTrimmableFields gets this list for this format.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName As String
        Get
            Return "OiRTMSRM"
        End Get
    End Property

    ''' <summary>
    ''' Value Date, Account No. with ZALVALIX, Amount, Beneficiary Account No., Charge Account No.
    ''' and Account Currency are left out, so they are not trimmed automatically even though users
    ''' may edit them.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Serial No. TR", "Payment Method TR", "Transaction Code TR", "Record Type TR", "Currency", "Beneficiary Name 1", "Beneficiary Name 2",
                                                        "Beneficiary Attention", "Beneficiary Contact", "Beneficiary Address 1", "Beneficiary Address 2", "Beneficiary Address 3", "Beneficiary Country",
                                                        "Beneficiary Bank Name", "Beneficiary Bank Code", "Beneficiary Bank Branch Name", "Beneficiary Bank Branch Code", "Beneficiary Bank Address 1", "Beneficiary Bank Address 2",
                                                        "Beneficiary Bank Address 3", "Beneficiary Bank Country", "Beneficiary Bank BIC", "Intermediary Bank Name", "Intermediary Bank Branch Name", "Intermediary Bank Address 1",
                                                        "Intermediary Bank Address 2", "Intermediary Bank Address 3", "Intermediary Bank Country", "Intermediary Bank BIC", "Message to Beneficiary",
                                                        "Message to Bank", "Customer Reference", "Charge Code", "Contract No", "Delivery Mode", "Pre-Advice Flag", "Serial No. AR", "Payment Method AR", "Transaction Code AR",
                                                        "Record Type AR", "Transaction Advice"}

    ''' <summary>
    ''' Shadows, not Overrides: this shared property hides the base one only when called through
    ''' this class's name. It returns the same array instance as EditableFields, so every editable
    ''' field is allowed for grouping, and a change to that array changes all three lists.
    ''' </summary>
    Public Shared Shadows ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    ''' <summary>
    ''' Same array as EditableFields, so every editable field may also serve as a reference field.
    ''' </summary>
    Public Shared Shadows ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _editableFields
        End Get
    End Property



    ''' <summary>
    ''' Shadowed shared member, picked by the declared type at compile time. It repeats the
    ''' FileFormatName literal as a separate string, so renaming one does not rename the other.
    ''' </summary>
    Public Shared Shadows Function OutputFormatString() As String
        Return "OiRTMSRM"
    End Function

End Class
