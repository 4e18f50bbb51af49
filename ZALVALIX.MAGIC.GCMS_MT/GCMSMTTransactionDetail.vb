Option Explicit On
Option Infer Off
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common
Imports System.Resources

''' <summary>
''' Business object for one outgoing remittance. Every value keeps current, snapshot and baseline
''' copies for edit and undo, all of them travel through XML and Clone, and the values are checked
''' by the rules registered in Initialize.
''' </summary>
<Serializable()> Public Class GCMSMTTransactionDetail
    Inherits BusinessBase

#Region " Member Variables " '=================================================

    ''' <summary>
    ''' Each value is held three times. The _cur field is the live value behind the property. The
    ''' _old field is the snapshot that BeginEdit takes and CancelEdit restores. The _ori field is
    ''' the baseline that ApplyEdit sets. A new value needs all three fields, and each must be added
    ''' to ApplyEdit, BeginEdit, CancelEdit, ReadXml, WriteXml and Clone.
    ''' </summary>
    Private _curSequenc As String
    ''' <summary>
    ''' The snapshot half of the Sequenc triple. Like every _old field, it is written only by
    ''' BeginEdit, ReadXml and Clone. It is read back only by CancelEdit, WriteXml and Clone.
    ''' </summary>
    Private _oldSequenc As String
    ''' <summary>
    ''' The baseline half of the triple. Like every _ori field, it is written by ApplyEdit, ReadXml
    ''' and Clone. No method in this class copies an _ori value back into a _cur field, so the
    ''' baseline leaves the object only through WriteXml and Clone.
    ''' </summary>
    Private _oriSequenc As String
    ''' <summary>
    ''' No validation rule is registered for TemplateID or Sequenc, so any value is accepted for
    ''' them, Nothing included.
    ''' </summary>
    Private _curTemplateID As String
    Private _oldTemplateID As String
    Private _oriTemplateID As String
    Private _curSettlementAccNoAndName As String
    Private _oldSettlementAccNoAndName As String
    Private _oriSettlementAccNoAndName As String
    ''' <summary>
    ''' SettlementAccNo is kept apart from the combined SettlementAccNoAndName text. Only the
    ''' separate number takes part in the account comparison of E04000480.
    ''' </summary>
    Private _curSettlementAccNo As String
    Private _oldSettlementAccNo As String
    Private _oriSettlementAccNo As String
    ''' <summary>
    ''' Each of the four settlement name lines has its own triple. None of them has a rule, and
    ''' nothing here ties them to the combined text.
    ''' </summary>
    Private _curSettlementAccName1 As String
    Private _oldSettlementAccName1 As String
    Private _oriSettlementAccName1 As String
    Private _curSettlementAccName2 As String
    Private _oldSettlementAccName2 As String
    Private _oriSettlementAccName2 As String
    Private _curSettlementAccName3 As String
    Private _oldSettlementAccName3 As String
    Private _oriSettlementAccName3 As String
    Private _curSettlementAccName4 As String
    Private _oldSettlementAccName4 As String
    Private _oriSettlementAccName4 As String
    Private _curSettlementBank As String
    Private _oldSettlementBank As String
    Private _oriSettlementBank As String
    Private _curSettlementBranch As String
    Private _oldSettlementBranch As String
    Private _oriSettlementBranch As String
    Private _curSettlementBankAddress1 As String
    Private _oldSettlementBankAddress1 As String
    Private _oriSettlementBankAddress1 As String
    Private _curSettlementBankAddress2 As String
    Private _oldSettlementBankAddress2 As String
    Private _oriSettlementBankAddress2 As String
    ''' <summary>
    ''' The settlement account currency is one of the two currencies that E04000360 and E04000370
    ''' compare. It has no rule of its own.
    ''' </summary>
    Private _curSettlementAccCurrency As String
    Private _oldSettlementAccCurrency As String
    Private _oriSettlementAccCurrency As String
    ''' <summary>
    ''' Holds the date as text, not as a DateTime. The edit, XML and copy methods therefore carry
    ''' the typed characters unchanged.
    ''' </summary>
    Private _curValueDate As String
    Private _oldValueDate As String
    Private _oriValueDate As String
    Private _curCustomerReference As String
    Private _oldCustomerReference As String
    Private _oriCustomerReference As String
    Private _curSectorSelection As String
    Private _oldSectorSelection As String
    Private _oriSectorSelection As String
    ''' <summary>
    ''' Required, and read directly by three rules on other properties. So changing how Currency is
    ''' stored affects RemitAmount and ExchangeMethod checks as well.
    ''' </summary>
    Private _curCurrency As String
    Private _oldCurrency As String
    Private _oriCurrency As String
    ''' <summary>
    ''' Kept as text so that E04000350 can count the characters the user typed. A numeric field
    ''' would lose trailing zeros and leading spaces.
    ''' </summary>
    Private _curRemitAmount As String
    Private _oldRemitAmount As String
    Private _oriRemitAmount As String
    ''' <summary>
    ''' Its emptiness decides between E04000360 and E04000370. Its exact text, in upper case,
    ''' decides which ContractNo rule applies.
    ''' </summary>
    Private _curExchangeMethod As String
    Private _oldExchangeMethod As String
    Private _oriExchangeMethod As String
    Private _curContractNo As String
    Private _oldContractNo As String
    Private _oriContractNo As String
    Private _curIntermediaryBankAndBranch As String
    Private _oldIntermediaryBankAndBranch As String
    Private _oriIntermediaryBankAndBranch As String
    Private _curIntermediaryBank As String
    Private _oldIntermediaryBank As String
    Private _oriIntermediaryBank As String
    Private _curIntermediaryBranch As String
    Private _oldIntermediaryBranch As String
    Private _oriIntermediaryBranch As String
    Private _curIntermediaryBankAddress1 As String
    Private _oldIntermediaryBankAddress1 As String
    Private _oriIntermediaryBankAddress1 As String
    Private _curIntermediaryBankAddress2 As String
    Private _oldIntermediaryBankAddress2 As String
    Private _oriIntermediaryBankAddress2 As String
    Private _curIntermediaryBankMasterCode As String
    Private _oldIntermediaryBankMasterCode As String
    Private _oriIntermediaryBankMasterCode As String
    ''' <summary>
    ''' The Boolean triples start as False on a new object. CancelEdit without a prior BeginEdit
    ''' therefore clears every flag.
    ''' </summary>
    Private _curIntermediaryBankOptionD As Boolean
    Private _oldIntermediaryBankOptionD As Boolean
    Private _oriIntermediaryBankOptionD As Boolean
    Private _curIntermediaryBankOptionA As Boolean
    Private _oldIntermediaryBankOptionA As Boolean
    Private _oriIntermediaryBankOptionA As Boolean
    Private _curIntermediaryBankOptionC As Boolean
    Private _oldIntermediaryBankOptionC As Boolean
    Private _oriIntermediaryBankOptionC As Boolean
    Private _curIntermediaryBankSWIFTBIC As String
    Private _oldIntermediaryBankSWIFTBIC As String
    Private _oriIntermediaryBankSWIFTBIC As String
    ''' <summary>
    ''' The NCC, master code, address and branch values on both bank sides carry no rule. They are
    ''' only stored, snapshotted, copied and serialized.
    ''' </summary>
    Private _curIntermediaryBankNCC As String
    Private _oldIntermediaryBankNCC As String
    Private _oriIntermediaryBankNCC As String
    Private _curBeneficiaryBankAndBranch As String
    Private _oldBeneficiaryBankAndBranch As String
    Private _oriBeneficiaryBankAndBranch As String
    Private _curBeneficiaryBank As String
    Private _oldBeneficiaryBank As String
    Private _oriBeneficiaryBank As String
    Private _curBeneficiaryBranch As String
    Private _oldBeneficiaryBranch As String
    Private _oriBeneficiaryBranch As String
    Private _curBeneficiaryBankAddress1 As String
    Private _oldBeneficiaryBankAddress1 As String
    Private _oriBeneficiaryBankAddress1 As String
    Private _curBeneficiaryBankAddress2 As String
    Private _oldBeneficiaryBankAddress2 As String
    Private _oriBeneficiaryBankAddress2 As String
    Private _curBeneficiaryBankMasterCode As String
    Private _oldBeneficiaryBankMasterCode As String
    Private _oriBeneficiaryBankMasterCode As String
    Private _curBeneficiaryBankOptionD As Boolean
    Private _oldBeneficiaryBankOptionD As Boolean
    Private _oriBeneficiaryBankOptionD As Boolean
    Private _curBeneficiaryBankOptionA As Boolean
    Private _oldBeneficiaryBankOptionA As Boolean
    Private _oriBeneficiaryBankOptionA As Boolean
    Private _curBeneficiaryBankOptionC As Boolean
    Private _oldBeneficiaryBankOptionC As Boolean
    Private _oriBeneficiaryBankOptionC As Boolean
    Private _curBeneficiaryBankSWIFTBIC As String
    Private _oldBeneficiaryBankSWIFTBIC As String
    Private _oriBeneficiaryBankSWIFTBIC As String
    Private _curBeneficiaryBankNCC As String
    Private _oldBeneficiaryBankNCC As String
    Private _oriBeneficiaryBankNCC As String
    ''' <summary>
    ''' The beneficiary account fields have no rule. An empty account number or combined text is
    ''' accepted.
    ''' </summary>
    Private _curBeneficiaryAccNoAndName As String
    Private _oldBeneficiaryAccNoAndName As String
    Private _oriBeneficiaryAccNoAndName As String
    Private _curBeneficiaryAccNo As String
    Private _oldBeneficiaryAccNo As String
    Private _oriBeneficiaryAccNo As String
    Private _curBeneficiaryName1 As String
    Private _oldBeneficiaryName1 As String
    Private _oriBeneficiaryName1 As String
    Private _curBeneficiaryName2 As String
    Private _oldBeneficiaryName2 As String
    Private _oriBeneficiaryName2 As String
    Private _curBeneficiaryName3 As String
    Private _oldBeneficiaryName3 As String
    Private _oriBeneficiaryName3 As String
    Private _curBeneficiaryName4 As String
    Private _oldBeneficiaryName4 As String
    Private _oriBeneficiaryName4 As String
    ''' <summary>
    ''' The four message lines, the remittance purpose and the three remittance information lines
    ''' have no rule. Any text, or none, is accepted.
    ''' </summary>
    Private _curBeneficiaryMsg1 As String
    Private _oldBeneficiaryMsg1 As String
    Private _oriBeneficiaryMsg1 As String
    Private _curBeneficiaryMsg2 As String
    Private _oldBeneficiaryMsg2 As String
    Private _oriBeneficiaryMsg2 As String
    Private _curBeneficiaryMsg3 As String
    Private _oldBeneficiaryMsg3 As String
    Private _oriBeneficiaryMsg3 As String
    Private _curBeneficiaryMsg4 As String
    Private _oldBeneficiaryMsg4 As String
    Private _oriBeneficiaryMsg4 As String
    Private _curBeneficiaryRemitPurpose As String
    Private _oldBeneficiaryRemitPurpose As String
    Private _oriBeneficiaryRemitPurpose As String
    Private _curBeneficiaryRemitInfo1 As String
    Private _oldBeneficiaryRemitInfo1 As String
    Private _oriBeneficiaryRemitInfo1 As String
    Private _curBeneficiaryRemitInfo2 As String
    Private _oldBeneficiaryRemitInfo2 As String
    Private _oriBeneficiaryRemitInfo2 As String
    Private _curBeneficiaryRemitInfo3 As String
    Private _oldBeneficiaryRemitInfo3 As String
    Private _oriBeneficiaryRemitInfo3 As String
    ''' <summary>
    ''' Required. Its text, compared in upper case against BEN, chooses which of the two
    ''' charge-account rules can fail.
    ''' </summary>
    Private _curBankCharges As String
    Private _oldBankCharges As String
    Private _oriBankCharges As String
    Private _curChargesAccNoAndName As String
    Private _oldChargesAccNoAndName As String
    Private _oriChargesAccNoAndName As String
    ''' <summary>
    ''' ChargesAcc is the separate charges account number. Together with SettlementAccNo, it is the
    ''' only input to the equality test in E04000480.
    ''' </summary>
    Private _curChargesAcc As String
    Private _oldChargesAcc As String
    Private _oriChargesAcc As String
    Private _curChargesAccName1 As String
    Private _oldChargesAccName1 As String
    Private _oriChargesAccName1 As String
    Private _curChargesAccName2 As String
    Private _oldChargesAccName2 As String
    Private _oriChargesAccName2 As String
    Private _curChargesAccName3 As String
    Private _oldChargesAccName3 As String
    Private _oriChargesAccName3 As String
    Private _curChargesAccName4 As String
    Private _oldChargesAccName4 As String
    Private _oriChargesAccName4 As String

    '    Member variables for audit data
    Private _curCreatedBy As String
    ''' <summary>
    ''' As a DateTime, this field holds DateTime.MinValue until something assigns it, not Nothing.
    ''' The same holds for the other audit dates.
    ''' </summary>
    Private _curCreatedDate As DateTime
    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime
    ''' <summary>
    ''' Only the modifier pair has an original copy. None of the audit fields take part in the edit,
    ''' copy or XML methods of this class.
    ''' </summary>
    Private _oriModifiedBy As String
    ''' <summary>
    ''' No member of this class writes this field or _oriModifiedBy. OriginalModifiedBy and
    ''' OriginalModifiedDate return whatever the fields already hold.
    ''' </summary>
    Private _oriModifiedDate As DateTime
    ''' <summary>
    ''' Shared by all instances. The message texts come from the resource set in the assembly that
    ''' defines ZALVALIXExceptionManager, keyed by the rule's name. GetString returns Nothing for an
    ''' unknown key. String.Format then throws, and the rule's catch makes it pass.
    ''' </summary>
    Private Shared MsgReader As ResourceManager = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", _
                                                                      GetType(ZALVALIXExceptionManager).Assembly)
    '=============================================================================


#End Region

    ''' <summary>
    ''' Registers the validation rules for this instance and runs them once against the empty
    ''' object.
    ''' </summary>
    Public Sub New()
        ' The temporary object that LoadFromFile deserializes is also built through this
        ' constructor, since XmlSerializer needs a parameterless one. It too registers its rules
        ' and runs them once before its fields are filled.
        Initialize()
    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' Setters in this class only notify on an actual change. The VB string = treats Nothing and ""
    ''' as equal, so replacing one with the other raises no notification. Each notification name
    ''' must match its property name exactly, because the validation rules and the chain in
    ''' OnPropertyChanged refer to these strings.
    ''' </summary>
    Public Property Sequenc() As String
        Get
            ' Returns the live value, never the snapshot or the baseline. While an edit is open,
            ' callers see the edited text.
            Return _curSequenc
        End Get
        Set(ByVal Value As String)
            If Not _curSequenc = Value Then
                ' The field is assigned before OnPropertyChanged runs. Every rule re-run by the
                ' notification therefore reads the new value through CallByName.
                _curSequenc = Value
                ' The name passed here goes to the override in this class. That override hands it
                ' to the base class and then walks the dependency chain before the setter returns.
                OnPropertyChanged("Sequenc")
            End If
        End Set
    End Property
    ''' <summary>
    ''' TemplateID has no rule and no branch in OnPropertyChanged. Its notification reaches only the
    ''' base handling.
    ''' </summary>
    Public Property TemplateID() As String
        Get
            Return _curTemplateID
        End Get
        Set(ByVal Value As String)
            ' The same guard pattern as every string setter here. Assigning an equal value is a
            ' no-op, with no field write and no notification.
            If Not _curTemplateID = Value Then
                _curTemplateID = Value
                OnPropertyChanged("TemplateID")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required combined text. A change here also re-raises Currency and BankCharges. E04000480
    ''' compares the separate SettlementAccNo, not this text.
    ''' </summary>
    Public Property SettlementAccNoAndName() As String
        Get
            Return _curSettlementAccNoAndName
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccNoAndName = Value Then
                _curSettlementAccNoAndName = Value
                OnPropertyChanged("SettlementAccNoAndName")
            End If
        End Set
    End Property
    ''' <summary>
    ''' No rule is attached to SettlementAccNo itself. Its value matters only as one side of the
    ''' equality test that E04000480 reports on ChargesAccNoAndName. Changing it alone is enough to
    ''' make that rule fail or pass.
    ''' </summary>
    Public Property SettlementAccNo() As String
        Get
            Return _curSettlementAccNo
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccNo = Value Then
                _curSettlementAccNo = Value
                OnPropertyChanged("SettlementAccNo")
            End If
        End Set
    End Property
    ''' <summary>
    ''' None of the four settlement name lines takes part in validation or in the OnPropertyChanged
    ''' chain. Their notifications stop at the base handling.
    ''' </summary>
    Public Property SettlementAccName1() As String
        Get
            Return _curSettlementAccName1
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccName1 = Value Then
                _curSettlementAccName1 = Value
                OnPropertyChanged("SettlementAccName1")
            End If
        End Set
    End Property
    Public Property SettlementAccName2() As String
        Get
            Return _curSettlementAccName2
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccName2 = Value Then
                _curSettlementAccName2 = Value
                OnPropertyChanged("SettlementAccName2")
            End If
        End Set
    End Property
    Public Property SettlementAccName3() As String
        Get
            Return _curSettlementAccName3
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccName3 = Value Then
                _curSettlementAccName3 = Value
                OnPropertyChanged("SettlementAccName3")
            End If
        End Set
    End Property
    Public Property SettlementAccName4() As String
        Get
            Return _curSettlementAccName4
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccName4 = Value Then
                _curSettlementAccName4 = Value
                OnPropertyChanged("SettlementAccName4")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The settlement bank, branch and address values are stored and carried through edit, XML and
    ''' Clone like the others, but no rule checks them.
    ''' </summary>
    Public Property SettlementBank() As String
        Get
            Return _curSettlementBank
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementBank = Value Then
                _curSettlementBank = Value
                OnPropertyChanged("SettlementBank")
            End If
        End Set
    End Property
    Public Property SettlementBranch() As String
        Get
            Return _curSettlementBranch
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementBranch = Value Then
                _curSettlementBranch = Value
                OnPropertyChanged("SettlementBranch")
            End If
        End Set
    End Property
    Public Property SettlementBankAddress1() As String
        Get
            Return _curSettlementBankAddress1
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementBankAddress1 = Value Then
                _curSettlementBankAddress1 = Value
                OnPropertyChanged("SettlementBankAddress1")
            End If
        End Set
    End Property
    Public Property SettlementBankAddress2() As String
        Get
            Return _curSettlementBankAddress2
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementBankAddress2 = Value Then
                _curSettlementBankAddress2 = Value
                OnPropertyChanged("SettlementBankAddress2")
            End If
        End Set
    End Property
    ''' <summary>
    ''' A change here re-checks ExchangeMethod, since E04000360 and E04000370 compare this value
    ''' with Currency.
    ''' </summary>
    Public Property SettlementAccCurrency() As String
        Get
            Return _curSettlementAccCurrency
        End Get
        Set(ByVal Value As String)
            If Not _curSettlementAccCurrency = Value Then
                _curSettlementAccCurrency = Value
                OnPropertyChanged("SettlementAccCurrency")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Held as text in yyMMdd form. E04000270 checks the format and E04000280 checks the allowed
    ''' window of dates.
    ''' </summary>
    Public Property ValueDate() As String
        Get
            Return _curValueDate
        End Get
        Set(ByVal Value As String)
            If Not _curValueDate = Value Then
                _curValueDate = Value
                OnPropertyChanged("ValueDate")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required through StringRequired only. No length or pattern is checked, so any non-empty text
    ''' passes.
    ''' </summary>
    Public Property CustomerReference() As String
        Get
            Return _curCustomerReference
        End Get
        Set(ByVal Value As String)
            If Not _curCustomerReference = Value Then
                _curCustomerReference = Value
                OnPropertyChanged("CustomerReference")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required through StringRequired only. No list of allowed values is checked in this class.
    ''' </summary>
    Public Property SectorSelection() As String
        Get
            Return _curSectorSelection
        End Get
        Set(ByVal Value As String)
            If Not _curSectorSelection = Value Then
                _curSectorSelection = Value
                OnPropertyChanged("SectorSelection")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Currency is the key given to GetCurrencyDecimalPoint, so it fixes how many decimal places
    ''' RemitAmount may have. If that call gives 0 for the chosen currency, "100" passes E04000350
    ''' and "100.5" fails.
    ''' </summary>
    Public Property Currency() As String
        Get
            Return _curCurrency
        End Get
        Set(ByVal Value As String)
            If Not _curCurrency = Value Then
                _curCurrency = Value
                OnPropertyChanged("Currency")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Held as text. E04000350 counts the characters before and after the point as typed, so
    ''' "10.50" has two decimal places even though it equals 10.5.
    ''' </summary>
    Public Property RemitAmount() As String
        Get
            Return _curRemitAmount
        End Get
        Set(ByVal Value As String)
            If Not _curRemitAmount = Value Then
                _curRemitAmount = Value
                OnPropertyChanged("RemitAmount")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Example: with Currency and SettlementAccCurrency both "USD", an empty method passes and
    ''' "SPOT" fails E04000360. With "SPOT" kept, any contract number then fails E04000390 on
    ''' ContractNo.
    ''' </summary>
    Public Property ExchangeMethod() As String
        Get
            Return _curExchangeMethod
        End Get
        Set(ByVal Value As String)
            If Not _curExchangeMethod = Value Then
                _curExchangeMethod = Value
                OnPropertyChanged("ExchangeMethod")
            End If
        End Set
    End Property
    ''' <summary>
    ''' No StringRequired rule applies here. Whether the contract number must be empty or filled
    ''' depends only on ExchangeMethod. Example: method "CONT" with an empty contract fails
    ''' E04000400, and filling the contract clears it.
    ''' </summary>
    Public Property ContractNo() As String
        Get
            Return _curContractNo
        End Get
        Set(ByVal Value As String)
            If Not _curContractNo = Value Then
                _curContractNo = Value
                OnPropertyChanged("ContractNo")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The combined intermediary bank text has no rule. The intermediary checks are attached to
    ''' IntermediaryBank instead.
    ''' </summary>
    Public Property IntermediaryBankAndBranch() As String
        Get
            Return _curIntermediaryBankAndBranch
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBankAndBranch = Value Then
                _curIntermediaryBankAndBranch = Value
                OnPropertyChanged("IntermediaryBankAndBranch")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both intermediary rules report here. Example with OptionA set: "ABCDEFGH" has 8 characters
    ''' and passes, "ABCDEFGHI" has 9 and fails E04000420, and an empty value fails E04000410.
    ''' </summary>
    Public Property IntermediaryBank() As String
        Get
            Return _curIntermediaryBank
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBank = Value Then
                _curIntermediaryBank = Value
                OnPropertyChanged("IntermediaryBank")
            End If
        End Set
    End Property
    Public Property IntermediaryBranch() As String
        Get
            Return _curIntermediaryBranch
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBranch = Value Then
                _curIntermediaryBranch = Value
                OnPropertyChanged("IntermediaryBranch")
            End If
        End Set
    End Property
    Public Property IntermediaryBankAddress1() As String
        Get
            Return _curIntermediaryBankAddress1
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBankAddress1 = Value Then
                _curIntermediaryBankAddress1 = Value
                OnPropertyChanged("IntermediaryBankAddress1")
            End If
        End Set
    End Property
    Public Property IntermediaryBankAddress2() As String
        Get
            Return _curIntermediaryBankAddress2
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBankAddress2 = Value Then
                _curIntermediaryBankAddress2 = Value
                OnPropertyChanged("IntermediaryBankAddress2")
            End If
        End Set
    End Property
    ''' <summary>
    ''' No rule reads the intermediary master code, and no dependent notification is raised for it.
    ''' </summary>
    Public Property IntermediaryBankMasterCode() As String
        Get
            Return _curIntermediaryBankMasterCode
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBankMasterCode = Value Then
                _curIntermediaryBankMasterCode = Value
                OnPropertyChanged("IntermediaryBankMasterCode")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The three option flags are independent Booleans, and this class does not keep them mutually
    ''' exclusive. The intermediary bank rules read only A and C.
    ''' </summary>
    Public Property IntermediaryBankOptionD() As Boolean
        Get
            Return _curIntermediaryBankOptionD
        End Get
        Set(ByVal Value As Boolean)
            ' The guard compares plain Booleans. Setting a flag to the value it already has raises
            ' nothing.
            If Not _curIntermediaryBankOptionD = Value Then
                _curIntermediaryBankOptionD = Value
                OnPropertyChanged("IntermediaryBankOptionD")
            End If
        End Set
    End Property
    ''' <summary>
    ''' With OptionA set, an empty IntermediaryBank fails E04000410, and a non-empty one must be 8
    ''' or 11 characters long for E04000420. Both rules read this flag when they run, not when it is
    ''' set.
    ''' </summary>
    Public Property IntermediaryBankOptionA() As Boolean
        Get
            Return _curIntermediaryBankOptionA
        End Get
        Set(ByVal Value As Boolean)
            If Not _curIntermediaryBankOptionA = Value Then
                _curIntermediaryBankOptionA = Value
                OnPropertyChanged("IntermediaryBankOptionA")
            End If
        End Set
    End Property
    ''' <summary>
    ''' With OptionC set and OptionA clear, IntermediaryBank must be non-empty, but its length is
    ''' not checked. A 5-character value passes.
    ''' </summary>
    Public Property IntermediaryBankOptionC() As Boolean
        Get
            Return _curIntermediaryBankOptionC
        End Get
        Set(ByVal Value As Boolean)
            If Not _curIntermediaryBankOptionC = Value Then
                _curIntermediaryBankOptionC = Value
                OnPropertyChanged("IntermediaryBankOptionC")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The 8-or-11 length rule for option A is applied to IntermediaryBank, not to this property.
    ''' </summary>
    Public Property IntermediaryBankSWIFTBIC() As String
        Get
            Return _curIntermediaryBankSWIFTBIC
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBankSWIFTBIC = Value Then
                _curIntermediaryBankSWIFTBIC = Value
                OnPropertyChanged("IntermediaryBankSWIFTBIC")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The intermediary NCC carries no rule.
    ''' </summary>
    Public Property IntermediaryBankNCC() As String
        Get
            Return _curIntermediaryBankNCC
        End Get
        Set(ByVal Value As String)
            If Not _curIntermediaryBankNCC = Value Then
                _curIntermediaryBankNCC = Value
                OnPropertyChanged("IntermediaryBankNCC")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The combined beneficiary bank text has no rule. The beneficiary checks are attached to
    ''' BeneficiaryBank.
    ''' </summary>
    Public Property BeneficiaryBankAndBranch() As String
        Get
            Return _curBeneficiaryBankAndBranch
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBankAndBranch = Value Then
                _curBeneficiaryBankAndBranch = Value
                OnPropertyChanged("BeneficiaryBankAndBranch")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Example: with only BeneficiaryBankOptionC set, an empty value fails E04000430. With
    ''' BeneficiaryBankOptionA set, an 11-character value passes E04000440 and a 10-character value
    ''' fails it.
    ''' </summary>
    Public Property BeneficiaryBank() As String
        Get
            Return _curBeneficiaryBank
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBank = Value Then
                _curBeneficiaryBank = Value
                OnPropertyChanged("BeneficiaryBank")
            End If
        End Set
    End Property
    Public Property BeneficiaryBranch() As String
        Get
            Return _curBeneficiaryBranch
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBranch = Value Then
                _curBeneficiaryBranch = Value
                OnPropertyChanged("BeneficiaryBranch")
            End If
        End Set
    End Property
    Public Property BeneficiaryBankAddress1() As String
        Get
            Return _curBeneficiaryBankAddress1
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBankAddress1 = Value Then
                _curBeneficiaryBankAddress1 = Value
                OnPropertyChanged("BeneficiaryBankAddress1")
            End If
        End Set
    End Property
    Public Property BeneficiaryBankAddress2() As String
        Get
            Return _curBeneficiaryBankAddress2
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBankAddress2 = Value Then
                _curBeneficiaryBankAddress2 = Value
                OnPropertyChanged("BeneficiaryBankAddress2")
            End If
        End Set
    End Property
    Public Property BeneficiaryBankMasterCode() As String
        Get
            Return _curBeneficiaryBankMasterCode
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBankMasterCode = Value Then
                _curBeneficiaryBankMasterCode = Value
                OnPropertyChanged("BeneficiaryBankMasterCode")
            End If
        End Set
    End Property
    ''' <summary>
    ''' As on the intermediary side, flag D is stored but no rule reads it. The three beneficiary
    ''' flags are not kept mutually exclusive here.
    ''' </summary>
    Public Property BeneficiaryBankOptionD() As Boolean
        Get
            Return _curBeneficiaryBankOptionD
        End Get
        Set(ByVal Value As Boolean)
            If Not _curBeneficiaryBankOptionD = Value Then
                _curBeneficiaryBankOptionD = Value
                OnPropertyChanged("BeneficiaryBankOptionD")
            End If
        End Set
    End Property
    ''' <summary>
    ''' BeneficiaryBankOptionA alone brings in both the required check and the 8-or-11 length check
    ''' on BeneficiaryBank.
    ''' </summary>
    Public Property BeneficiaryBankOptionA() As Boolean
        Get
            Return _curBeneficiaryBankOptionA
        End Get
        Set(ByVal Value As Boolean)
            If Not _curBeneficiaryBankOptionA = Value Then
                _curBeneficiaryBankOptionA = Value
                OnPropertyChanged("BeneficiaryBankOptionA")
            End If
        End Set
    End Property
    Public Property BeneficiaryBankOptionC() As Boolean
        Get
            Return _curBeneficiaryBankOptionC
        End Get
        Set(ByVal Value As Boolean)
            If Not _curBeneficiaryBankOptionC = Value Then
                _curBeneficiaryBankOptionC = Value
                OnPropertyChanged("BeneficiaryBankOptionC")
            End If
        End Set
    End Property
    ''' <summary>
    ''' No rule reads this value. The option A length check is applied to BeneficiaryBank, not here.
    ''' </summary>
    Public Property BeneficiaryBankSWIFTBIC() As String
        Get
            Return _curBeneficiaryBankSWIFTBIC
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBankSWIFTBIC = Value Then
                _curBeneficiaryBankSWIFTBIC = Value
                OnPropertyChanged("BeneficiaryBankSWIFTBIC")
            End If
        End Set
    End Property
    Public Property BeneficiaryBankNCC() As String
        Get
            Return _curBeneficiaryBankNCC
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryBankNCC = Value Then
                _curBeneficiaryBankNCC = Value
                OnPropertyChanged("BeneficiaryBankNCC")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Neither the combined beneficiary account text nor the separate number is required or
    ''' checked.
    ''' </summary>
    Public Property BeneficiaryAccNoAndName() As String
        Get
            Return _curBeneficiaryAccNoAndName
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryAccNoAndName = Value Then
                _curBeneficiaryAccNoAndName = Value
                OnPropertyChanged("BeneficiaryAccNoAndName")
            End If
        End Set
    End Property
    Public Property BeneficiaryAccNo() As String
        Get
            Return _curBeneficiaryAccNo
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryAccNo = Value Then
                _curBeneficiaryAccNo = Value
                OnPropertyChanged("BeneficiaryAccNo")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The only beneficiary name line registered with StringRequired, shown to the user as
    ''' "Beneficiary Name".
    ''' </summary>
    Public Property BeneficiaryName1() As String
        Get
            Return _curBeneficiaryName1
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryName1 = Value Then
                _curBeneficiaryName1 = Value
                OnPropertyChanged("BeneficiaryName1")
            End If
        End Set
    End Property
    Public Property BeneficiaryName2() As String
        Get
            Return _curBeneficiaryName2
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryName2 = Value Then
                _curBeneficiaryName2 = Value
                OnPropertyChanged("BeneficiaryName2")
            End If
        End Set
    End Property
    Public Property BeneficiaryName3() As String
        Get
            Return _curBeneficiaryName3
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryName3 = Value Then
                _curBeneficiaryName3 = Value
                OnPropertyChanged("BeneficiaryName3")
            End If
        End Set
    End Property
    Public Property BeneficiaryName4() As String
        Get
            Return _curBeneficiaryName4
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryName4 = Value Then
                _curBeneficiaryName4 = Value
                OnPropertyChanged("BeneficiaryName4")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The message, purpose and information lines that follow carry no rule and raise no dependent
    ''' notifications.
    ''' </summary>
    Public Property BeneficiaryMsg1() As String
        Get
            Return _curBeneficiaryMsg1
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryMsg1 = Value Then
                _curBeneficiaryMsg1 = Value
                OnPropertyChanged("BeneficiaryMsg1")
            End If
        End Set
    End Property
    Public Property BeneficiaryMsg2() As String
        Get
            Return _curBeneficiaryMsg2
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryMsg2 = Value Then
                _curBeneficiaryMsg2 = Value
                OnPropertyChanged("BeneficiaryMsg2")
            End If
        End Set
    End Property
    Public Property BeneficiaryMsg3() As String
        Get
            Return _curBeneficiaryMsg3
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryMsg3 = Value Then
                _curBeneficiaryMsg3 = Value
                OnPropertyChanged("BeneficiaryMsg3")
            End If
        End Set
    End Property
    Public Property BeneficiaryMsg4() As String
        Get
            Return _curBeneficiaryMsg4
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryMsg4 = Value Then
                _curBeneficiaryMsg4 = Value
                OnPropertyChanged("BeneficiaryMsg4")
            End If
        End Set
    End Property
    Public Property BeneficiaryRemitPurpose() As String
        Get
            Return _curBeneficiaryRemitPurpose
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryRemitPurpose = Value Then
                _curBeneficiaryRemitPurpose = Value
                OnPropertyChanged("BeneficiaryRemitPurpose")
            End If
        End Set
    End Property
    Public Property BeneficiaryRemitInfo1() As String
        Get
            Return _curBeneficiaryRemitInfo1
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryRemitInfo1 = Value Then
                _curBeneficiaryRemitInfo1 = Value
                OnPropertyChanged("BeneficiaryRemitInfo1")
            End If
        End Set
    End Property
    Public Property BeneficiaryRemitInfo2() As String
        Get
            Return _curBeneficiaryRemitInfo2
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryRemitInfo2 = Value Then
                _curBeneficiaryRemitInfo2 = Value
                OnPropertyChanged("BeneficiaryRemitInfo2")
            End If
        End Set
    End Property
    Public Property BeneficiaryRemitInfo3() As String
        Get
            Return _curBeneficiaryRemitInfo3
        End Get
        Set(ByVal Value As String)
            If Not _curBeneficiaryRemitInfo3 = Value Then
                _curBeneficiaryRemitInfo3 = Value
                OnPropertyChanged("BeneficiaryRemitInfo3")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The value BEN, in any letter case, switches the charge-account rules. With BEN no charges
    ''' account may be given; with any other value it must differ from the settlement account.
    ''' </summary>
    Public Property BankCharges() As String
        Get
            Return _curBankCharges
        End Get
        Set(ByVal Value As String)
            If Not _curBankCharges = Value Then
                _curBankCharges = Value
                OnPropertyChanged("BankCharges")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both charge rules report against this text, but only E04000470 reads it. E04000480 can fail
    ''' here even while this text is empty, since it compares SettlementAccNo with ChargesAcc.
    ''' </summary>
    Public Property ChargesAccNoAndName() As String
        Get
            Return _curChargesAccNoAndName
        End Get
        Set(ByVal Value As String)
            If Not _curChargesAccNoAndName = Value Then
                _curChargesAccNoAndName = Value
                OnPropertyChanged("ChargesAccNoAndName")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Example: with BankCharges "OUR" and both SettlementAccNo and ChargesAcc "123", E04000480
    ''' fails. Changing BankCharges to "ben" skips that rule and applies E04000470 instead.
    ''' </summary>
    Public Property ChargesAcc() As String
        Get
            Return _curChargesAcc
        End Get
        Set(ByVal Value As String)
            If Not _curChargesAcc = Value Then
                _curChargesAcc = Value
                OnPropertyChanged("ChargesAcc")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The four charges name lines carry no rule.
    ''' </summary>
    Public Property ChargesAccName1() As String
        Get
            Return _curChargesAccName1
        End Get
        Set(ByVal Value As String)
            If Not _curChargesAccName1 = Value Then
                _curChargesAccName1 = Value
                OnPropertyChanged("ChargesAccName1")
            End If
        End Set
    End Property
    Public Property ChargesAccName2() As String
        Get
            Return _curChargesAccName2
        End Get
        Set(ByVal Value As String)
            If Not _curChargesAccName2 = Value Then
                _curChargesAccName2 = Value
                OnPropertyChanged("ChargesAccName2")
            End If
        End Set
    End Property
    Public Property ChargesAccName3() As String
        Get
            Return _curChargesAccName3
        End Get
        Set(ByVal Value As String)
            If Not _curChargesAccName3 = Value Then
                _curChargesAccName3 = Value
                OnPropertyChanged("ChargesAccName3")
            End If
        End Set
    End Property
    Public Property ChargesAccName4() As String
        Get
            Return _curChargesAccName4
        End Get
        Set(ByVal Value As String)
            If Not _curChargesAccName4 = Value Then
                _curChargesAccName4 = Value
                OnPropertyChanged("ChargesAccName4")
            End If
        End Set
    End Property
    '=============================================================================

#Region " Audit information "
    ' ======================================================================
    ' Audit information
    ' ----------------------------------------------------------------------
    Public ReadOnly Property CreatedBy() As String
        Get
            ' No member of this class assigns the audit fields, and they take no part in XML or
            ' Clone. A loaded or copied object keeps its own audit values.
            Return _curCreatedBy
        End Get
    End Property
    Public ReadOnly Property CreatedDate() As DateTime
        Get
            Return _curCreatedDate
        End Get
    End Property
    Public ReadOnly Property ModifiedBy() As String
        Get
            Return _curModifiedBy
        End Get
    End Property
    Public ReadOnly Property ModifiedDate() As DateTime
        Get
            Return _curModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' This is the only audit value with an original copy. ApplyEdit does not update it, and
    ''' neither do CancelEdit or Clone.
    ''' </summary>
    Public ReadOnly Property OriginalModifiedBy() As String
        Get
            Return _oriModifiedBy
        End Get
    End Property
    Public ReadOnly Property OriginalModifiedDate() As DateTime
        Get
            Return _oriModifiedDate
        End Get
    End Property
    ' ----------------------------------------------------------------------
    ' Audit information
    ' ======================================================================
#End Region
#End Region

#Region " Class functions "

    ''' <summary>
    ''' Makes the current values the new baseline held in the _ori fields. The _old snapshot is left
    ''' alone, so a later CancelEdit still returns to the last BeginEdit, not to this baseline.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        ' A field left out here keeps its previous baseline across ApplyEdit, and WriteXml would
        ' then save a baseline that no longer matches the live value.
        _oriSequenc = _curSequenc
        _oriTemplateID = _curTemplateID
        _oriSettlementAccNoAndName = _curSettlementAccNoAndName
        _oriSettlementAccNo = _curSettlementAccNo
        _oriSettlementAccName1 = _curSettlementAccName1
        _oriSettlementAccName2 = _curSettlementAccName2
        _oriSettlementAccName3 = _curSettlementAccName3
        _oriSettlementAccName4 = _curSettlementAccName4
        _oriSettlementBank = _curSettlementBank
        _oriSettlementBranch = _curSettlementBranch
        _oriSettlementBankAddress1 = _curSettlementBankAddress1
        _oriSettlementBankAddress2 = _curSettlementBankAddress2
        _oriSettlementAccCurrency = _curSettlementAccCurrency
        _oriValueDate = _curValueDate
        _oriCustomerReference = _curCustomerReference
        _oriSectorSelection = _curSectorSelection
        _oriCurrency = _curCurrency
        _oriRemitAmount = _curRemitAmount
        _oriExchangeMethod = _curExchangeMethod
        _oriContractNo = _curContractNo
        _oriIntermediaryBankAndBranch = _curIntermediaryBankAndBranch
        _oriIntermediaryBank = _curIntermediaryBank
        _oriIntermediaryBranch = _curIntermediaryBranch
        _oriIntermediaryBankAddress1 = _curIntermediaryBankAddress1
        _oriIntermediaryBankAddress2 = _curIntermediaryBankAddress2
        _oriIntermediaryBankMasterCode = _curIntermediaryBankMasterCode
        ' The flags are copied as values, so later changes to the _cur flag cannot reach the
        ' baseline.
        _oriIntermediaryBankOptionD = _curIntermediaryBankOptionD
        _oriIntermediaryBankOptionA = _curIntermediaryBankOptionA
        _oriIntermediaryBankOptionC = _curIntermediaryBankOptionC
        _oriIntermediaryBankSWIFTBIC = _curIntermediaryBankSWIFTBIC
        _oriIntermediaryBankNCC = _curIntermediaryBankNCC
        _oriBeneficiaryBankAndBranch = _curBeneficiaryBankAndBranch
        _oriBeneficiaryBank = _curBeneficiaryBank
        _oriBeneficiaryBranch = _curBeneficiaryBranch
        _oriBeneficiaryBankAddress1 = _curBeneficiaryBankAddress1
        _oriBeneficiaryBankAddress2 = _curBeneficiaryBankAddress2
        _oriBeneficiaryBankMasterCode = _curBeneficiaryBankMasterCode
        _oriBeneficiaryBankOptionD = _curBeneficiaryBankOptionD
        _oriBeneficiaryBankOptionA = _curBeneficiaryBankOptionA
        _oriBeneficiaryBankOptionC = _curBeneficiaryBankOptionC
        _oriBeneficiaryBankSWIFTBIC = _curBeneficiaryBankSWIFTBIC
        _oriBeneficiaryBankNCC = _curBeneficiaryBankNCC
        _oriBeneficiaryAccNoAndName = _curBeneficiaryAccNoAndName
        _oriBeneficiaryAccNo = _curBeneficiaryAccNo
        _oriBeneficiaryName1 = _curBeneficiaryName1
        _oriBeneficiaryName2 = _curBeneficiaryName2
        _oriBeneficiaryName3 = _curBeneficiaryName3
        _oriBeneficiaryName4 = _curBeneficiaryName4
        _oriBeneficiaryMsg1 = _curBeneficiaryMsg1
        _oriBeneficiaryMsg2 = _curBeneficiaryMsg2
        _oriBeneficiaryMsg3 = _curBeneficiaryMsg3
        _oriBeneficiaryMsg4 = _curBeneficiaryMsg4
        _oriBeneficiaryRemitPurpose = _curBeneficiaryRemitPurpose
        _oriBeneficiaryRemitInfo1 = _curBeneficiaryRemitInfo1
        _oriBeneficiaryRemitInfo2 = _curBeneficiaryRemitInfo2
        _oriBeneficiaryRemitInfo3 = _curBeneficiaryRemitInfo3
        _oriBankCharges = _curBankCharges
        _oriChargesAccNoAndName = _curChargesAccNoAndName
        _oriChargesAcc = _curChargesAcc
        _oriChargesAccName1 = _curChargesAccName1
        _oriChargesAccName2 = _curChargesAccName2
        _oriChargesAccName3 = _curChargesAccName3
        ' ApplyEdit calls no base method and raises no notification. Validation and the dirty flag
        ' are untouched by it.
        _oriChargesAccName4 = _curChargesAccName4
    End Sub

    ''' <summary>
    ''' Takes a single-level snapshot of every current value into the _old fields. A second
    ''' BeginEdit before CancelEdit overwrites the first snapshot, so edits cannot be nested.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        ' Strings are immutable, so copying the reference is a full snapshot. A later setter puts
        ' a new reference into _cur and leaves _old untouched.
        _oldSequenc = _curSequenc
        _oldTemplateID = _curTemplateID
        _oldSettlementAccNoAndName = _curSettlementAccNoAndName
        _oldSettlementAccNo = _curSettlementAccNo
        _oldSettlementAccName1 = _curSettlementAccName1
        _oldSettlementAccName2 = _curSettlementAccName2
        _oldSettlementAccName3 = _curSettlementAccName3
        _oldSettlementAccName4 = _curSettlementAccName4
        _oldSettlementBank = _curSettlementBank
        _oldSettlementBranch = _curSettlementBranch
        _oldSettlementBankAddress1 = _curSettlementBankAddress1
        _oldSettlementBankAddress2 = _curSettlementBankAddress2
        _oldSettlementAccCurrency = _curSettlementAccCurrency
        _oldValueDate = _curValueDate
        _oldCustomerReference = _curCustomerReference
        _oldSectorSelection = _curSectorSelection
        _oldCurrency = _curCurrency
        _oldRemitAmount = _curRemitAmount
        _oldExchangeMethod = _curExchangeMethod
        _oldContractNo = _curContractNo
        _oldIntermediaryBankAndBranch = _curIntermediaryBankAndBranch
        _oldIntermediaryBank = _curIntermediaryBank
        _oldIntermediaryBranch = _curIntermediaryBranch
        _oldIntermediaryBankAddress1 = _curIntermediaryBankAddress1
        _oldIntermediaryBankAddress2 = _curIntermediaryBankAddress2
        _oldIntermediaryBankMasterCode = _curIntermediaryBankMasterCode
        ' The flag snapshot is taken by value, like every Boolean copy in this class.
        _oldIntermediaryBankOptionD = _curIntermediaryBankOptionD
        _oldIntermediaryBankOptionA = _curIntermediaryBankOptionA
        _oldIntermediaryBankOptionC = _curIntermediaryBankOptionC
        _oldIntermediaryBankSWIFTBIC = _curIntermediaryBankSWIFTBIC
        _oldIntermediaryBankNCC = _curIntermediaryBankNCC
        _oldBeneficiaryBankAndBranch = _curBeneficiaryBankAndBranch
        _oldBeneficiaryBank = _curBeneficiaryBank
        _oldBeneficiaryBranch = _curBeneficiaryBranch
        _oldBeneficiaryBankAddress1 = _curBeneficiaryBankAddress1
        _oldBeneficiaryBankAddress2 = _curBeneficiaryBankAddress2
        _oldBeneficiaryBankMasterCode = _curBeneficiaryBankMasterCode
        _oldBeneficiaryBankOptionD = _curBeneficiaryBankOptionD
        _oldBeneficiaryBankOptionA = _curBeneficiaryBankOptionA
        _oldBeneficiaryBankOptionC = _curBeneficiaryBankOptionC
        _oldBeneficiaryBankSWIFTBIC = _curBeneficiaryBankSWIFTBIC
        _oldBeneficiaryBankNCC = _curBeneficiaryBankNCC
        _oldBeneficiaryAccNoAndName = _curBeneficiaryAccNoAndName
        _oldBeneficiaryAccNo = _curBeneficiaryAccNo
        _oldBeneficiaryName1 = _curBeneficiaryName1
        _oldBeneficiaryName2 = _curBeneficiaryName2
        _oldBeneficiaryName3 = _curBeneficiaryName3
        _oldBeneficiaryName4 = _curBeneficiaryName4
        _oldBeneficiaryMsg1 = _curBeneficiaryMsg1
        _oldBeneficiaryMsg2 = _curBeneficiaryMsg2
        _oldBeneficiaryMsg3 = _curBeneficiaryMsg3
        _oldBeneficiaryMsg4 = _curBeneficiaryMsg4
        _oldBeneficiaryRemitPurpose = _curBeneficiaryRemitPurpose
        _oldBeneficiaryRemitInfo1 = _curBeneficiaryRemitInfo1
        _oldBeneficiaryRemitInfo2 = _curBeneficiaryRemitInfo2
        _oldBeneficiaryRemitInfo3 = _curBeneficiaryRemitInfo3
        _oldBankCharges = _curBankCharges
        _oldChargesAccNoAndName = _curChargesAccNoAndName
        _oldChargesAcc = _curChargesAcc
        _oldChargesAccName1 = _curChargesAccName1
        _oldChargesAccName2 = _curChargesAccName2
        _oldChargesAccName3 = _curChargesAccName3
        ' BeginEdit does not call the base implementation, so any edit state kept in BusinessBase
        ' is not touched here.
        _oldChargesAccName4 = _curChargesAccName4
    End Sub

    ''' <summary>
    ''' Restores every current value from the snapshot taken by BeginEdit. Fields are written
    ''' directly, bypassing the setters, so no change notification is raised for the restored
    ''' values. Without a prior BeginEdit, the _old fields still hold whatever the constructor,
    ''' ReadXml or Clone left there. On a new object that means Nothing for every string and False
    ''' for every flag.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        ' No setter or OnPropertyChanged call runs here, so nothing in this method re-runs a rule.
        ' A caller that needs fresh results calls Validate, as LoadFromFile does after Clone.
        _curSequenc = _oldSequenc
        _curTemplateID = _oldTemplateID
        _curSettlementAccNoAndName = _oldSettlementAccNoAndName
        _curSettlementAccNo = _oldSettlementAccNo
        _curSettlementAccName1 = _oldSettlementAccName1
        _curSettlementAccName2 = _oldSettlementAccName2
        _curSettlementAccName3 = _oldSettlementAccName3
        _curSettlementAccName4 = _oldSettlementAccName4
        _curSettlementBank = _oldSettlementBank
        _curSettlementBranch = _oldSettlementBranch
        _curSettlementBankAddress1 = _oldSettlementBankAddress1
        _curSettlementBankAddress2 = _oldSettlementBankAddress2
        _curSettlementAccCurrency = _oldSettlementAccCurrency
        _curValueDate = _oldValueDate
        _curCustomerReference = _oldCustomerReference
        _curSectorSelection = _oldSectorSelection
        _curCurrency = _oldCurrency
        _curRemitAmount = _oldRemitAmount
        _curExchangeMethod = _oldExchangeMethod
        _curContractNo = _oldContractNo
        _curIntermediaryBankAndBranch = _oldIntermediaryBankAndBranch
        _curIntermediaryBank = _oldIntermediaryBank
        _curIntermediaryBranch = _oldIntermediaryBranch
        _curIntermediaryBankAddress1 = _oldIntermediaryBankAddress1
        _curIntermediaryBankAddress2 = _oldIntermediaryBankAddress2
        _curIntermediaryBankMasterCode = _oldIntermediaryBankMasterCode
        ' The flags are restored by value. Cancelling after toggling OptionA brings back the
        ' earlier flag without re-checking IntermediaryBank.
        _curIntermediaryBankOptionD = _oldIntermediaryBankOptionD
        _curIntermediaryBankOptionA = _oldIntermediaryBankOptionA
        _curIntermediaryBankOptionC = _oldIntermediaryBankOptionC
        _curIntermediaryBankSWIFTBIC = _oldIntermediaryBankSWIFTBIC
        _curIntermediaryBankNCC = _oldIntermediaryBankNCC
        _curBeneficiaryBankAndBranch = _oldBeneficiaryBankAndBranch
        _curBeneficiaryBank = _oldBeneficiaryBank
        _curBeneficiaryBranch = _oldBeneficiaryBranch
        _curBeneficiaryBankAddress1 = _oldBeneficiaryBankAddress1
        _curBeneficiaryBankAddress2 = _oldBeneficiaryBankAddress2
        _curBeneficiaryBankMasterCode = _oldBeneficiaryBankMasterCode
        _curBeneficiaryBankOptionD = _oldBeneficiaryBankOptionD
        _curBeneficiaryBankOptionA = _oldBeneficiaryBankOptionA
        _curBeneficiaryBankOptionC = _oldBeneficiaryBankOptionC
        _curBeneficiaryBankSWIFTBIC = _oldBeneficiaryBankSWIFTBIC
        _curBeneficiaryBankNCC = _oldBeneficiaryBankNCC
        _curBeneficiaryAccNoAndName = _oldBeneficiaryAccNoAndName
        _curBeneficiaryAccNo = _oldBeneficiaryAccNo
        _curBeneficiaryName1 = _oldBeneficiaryName1
        _curBeneficiaryName2 = _oldBeneficiaryName2
        _curBeneficiaryName3 = _oldBeneficiaryName3
        _curBeneficiaryName4 = _oldBeneficiaryName4
        _curBeneficiaryMsg1 = _oldBeneficiaryMsg1
        _curBeneficiaryMsg2 = _oldBeneficiaryMsg2
        _curBeneficiaryMsg3 = _oldBeneficiaryMsg3
        _curBeneficiaryMsg4 = _oldBeneficiaryMsg4
        _curBeneficiaryRemitPurpose = _oldBeneficiaryRemitPurpose
        _curBeneficiaryRemitInfo1 = _oldBeneficiaryRemitInfo1
        _curBeneficiaryRemitInfo2 = _oldBeneficiaryRemitInfo2
        _curBeneficiaryRemitInfo3 = _oldBeneficiaryRemitInfo3
        _curBankCharges = _oldBankCharges
        _curChargesAccNoAndName = _oldChargesAccNoAndName
        _curChargesAcc = _oldChargesAcc
        _curChargesAccName1 = _oldChargesAccName1
        _curChargesAccName2 = _oldChargesAccName2
        _curChargesAccName3 = _oldChargesAccName3
        ' CancelEdit does not call the base implementation, and it leaves the _old and _ori fields
        ' as they were. Calling it twice in a row gives the same result.
        _curChargesAccName4 = _oldChargesAccName4
    End Sub


    ''' <summary>
    ''' Reads the elements with exactly the names and in exactly the order that WriteXml writes
    ''' them, so both lists have to be kept in step.
    ''' </summary>
    Protected Overrides Sub ReadXml(ByVal reader As XmlReader)

        ' The Try also covers the base read. A failure in MyBase.ReadXml is shown and rethrown the
        ' same way as a failure in a field read.
        Try

            ' Base state comes first in the stream, so this call must stay ahead of the field
            ' reads.
            MyBase.ReadXml(reader)

            ' The name strings here must stay identical to those in WriteXml. They match the field
            ' names, but nothing binds a string to its field, so renaming a field does not rename
            ' its element.
            _curSequenc = ReadXMLElement(reader, "_curSequenc")
            _oldSequenc = ReadXMLElement(reader, "_oldSequenc")
            _oriSequenc = ReadXMLElement(reader, "_oriSequenc")
            _curTemplateID = ReadXMLElement(reader, "_curTemplateID")
            _oldTemplateID = ReadXMLElement(reader, "_oldTemplateID")
            _oriTemplateID = ReadXMLElement(reader, "_oriTemplateID")
            _curSettlementAccNoAndName = ReadXMLElement(reader, "_curSettlementAccNoAndName")
            _oldSettlementAccNoAndName = ReadXMLElement(reader, "_oldSettlementAccNoAndName")
            _oriSettlementAccNoAndName = ReadXMLElement(reader, "_oriSettlementAccNoAndName")
            _curSettlementAccNo = ReadXMLElement(reader, "_curSettlementAccNo")
            _oldSettlementAccNo = ReadXMLElement(reader, "_oldSettlementAccNo")
            _oriSettlementAccNo = ReadXMLElement(reader, "_oriSettlementAccNo")
            _curSettlementAccName1 = ReadXMLElement(reader, "_curSettlementAccName1")
            _oldSettlementAccName1 = ReadXMLElement(reader, "_oldSettlementAccName1")
            _oriSettlementAccName1 = ReadXMLElement(reader, "_oriSettlementAccName1")
            _curSettlementAccName2 = ReadXMLElement(reader, "_curSettlementAccName2")
            _oldSettlementAccName2 = ReadXMLElement(reader, "_oldSettlementAccName2")
            _oriSettlementAccName2 = ReadXMLElement(reader, "_oriSettlementAccName2")
            _curSettlementAccName3 = ReadXMLElement(reader, "_curSettlementAccName3")
            _oldSettlementAccName3 = ReadXMLElement(reader, "_oldSettlementAccName3")
            _oriSettlementAccName3 = ReadXMLElement(reader, "_oriSettlementAccName3")
            _curSettlementAccName4 = ReadXMLElement(reader, "_curSettlementAccName4")
            _oldSettlementAccName4 = ReadXMLElement(reader, "_oldSettlementAccName4")
            _oriSettlementAccName4 = ReadXMLElement(reader, "_oriSettlementAccName4")
            _curSettlementBank = ReadXMLElement(reader, "_curSettlementBank")
            _oldSettlementBank = ReadXMLElement(reader, "_oldSettlementBank")
            _oriSettlementBank = ReadXMLElement(reader, "_oriSettlementBank")
            _curSettlementBranch = ReadXMLElement(reader, "_curSettlementBranch")
            _oldSettlementBranch = ReadXMLElement(reader, "_oldSettlementBranch")
            _oriSettlementBranch = ReadXMLElement(reader, "_oriSettlementBranch")
            _curSettlementBankAddress1 = ReadXMLElement(reader, "_curSettlementBankAddress1")
            _oldSettlementBankAddress1 = ReadXMLElement(reader, "_oldSettlementBankAddress1")
            _oriSettlementBankAddress1 = ReadXMLElement(reader, "_oriSettlementBankAddress1")
            _curSettlementBankAddress2 = ReadXMLElement(reader, "_curSettlementBankAddress2")
            _oldSettlementBankAddress2 = ReadXMLElement(reader, "_oldSettlementBankAddress2")
            _oriSettlementBankAddress2 = ReadXMLElement(reader, "_oriSettlementBankAddress2")
            _curSettlementAccCurrency = ReadXMLElement(reader, "_curSettlementAccCurrency")
            _oldSettlementAccCurrency = ReadXMLElement(reader, "_oldSettlementAccCurrency")
            _oriSettlementAccCurrency = ReadXMLElement(reader, "_oriSettlementAccCurrency")
            _curValueDate = ReadXMLElement(reader, "_curValueDate")
            _oldValueDate = ReadXMLElement(reader, "_oldValueDate")
            _oriValueDate = ReadXMLElement(reader, "_oriValueDate")
            _curCustomerReference = ReadXMLElement(reader, "_curCustomerReference")
            _oldCustomerReference = ReadXMLElement(reader, "_oldCustomerReference")
            _oriCustomerReference = ReadXMLElement(reader, "_oriCustomerReference")
            _curSectorSelection = ReadXMLElement(reader, "_curSectorSelection")
            _oldSectorSelection = ReadXMLElement(reader, "_oldSectorSelection")
            _oriSectorSelection = ReadXMLElement(reader, "_oriSectorSelection")
            _curCurrency = ReadXMLElement(reader, "_curCurrency")
            _oldCurrency = ReadXMLElement(reader, "_oldCurrency")
            _oriCurrency = ReadXMLElement(reader, "_oriCurrency")
            _curRemitAmount = ReadXMLElement(reader, "_curRemitAmount")
            _oldRemitAmount = ReadXMLElement(reader, "_oldRemitAmount")
            _oriRemitAmount = ReadXMLElement(reader, "_oriRemitAmount")
            _curExchangeMethod = ReadXMLElement(reader, "_curExchangeMethod")
            _oldExchangeMethod = ReadXMLElement(reader, "_oldExchangeMethod")
            _oriExchangeMethod = ReadXMLElement(reader, "_oriExchangeMethod")
            _curContractNo = ReadXMLElement(reader, "_curContractNo")
            _oldContractNo = ReadXMLElement(reader, "_oldContractNo")
            _oriContractNo = ReadXMLElement(reader, "_oriContractNo")
            _curIntermediaryBankAndBranch = ReadXMLElement(reader, "_curIntermediaryBankAndBranch")
            _oldIntermediaryBankAndBranch = ReadXMLElement(reader, "_oldIntermediaryBankAndBranch")
            _oriIntermediaryBankAndBranch = ReadXMLElement(reader, "_oriIntermediaryBankAndBranch")
            _curIntermediaryBank = ReadXMLElement(reader, "_curIntermediaryBank")
            _oldIntermediaryBank = ReadXMLElement(reader, "_oldIntermediaryBank")
            _oriIntermediaryBank = ReadXMLElement(reader, "_oriIntermediaryBank")
            _curIntermediaryBranch = ReadXMLElement(reader, "_curIntermediaryBranch")
            _oldIntermediaryBranch = ReadXMLElement(reader, "_oldIntermediaryBranch")
            _oriIntermediaryBranch = ReadXMLElement(reader, "_oriIntermediaryBranch")
            _curIntermediaryBankAddress1 = ReadXMLElement(reader, "_curIntermediaryBankAddress1")
            _oldIntermediaryBankAddress1 = ReadXMLElement(reader, "_oldIntermediaryBankAddress1")
            _oriIntermediaryBankAddress1 = ReadXMLElement(reader, "_oriIntermediaryBankAddress1")
            _curIntermediaryBankAddress2 = ReadXMLElement(reader, "_curIntermediaryBankAddress2")
            _oldIntermediaryBankAddress2 = ReadXMLElement(reader, "_oldIntermediaryBankAddress2")
            _oriIntermediaryBankAddress2 = ReadXMLElement(reader, "_oriIntermediaryBankAddress2")
            _curIntermediaryBankMasterCode = ReadXMLElement(reader, "_curIntermediaryBankMasterCode")
            _oldIntermediaryBankMasterCode = ReadXMLElement(reader, "_oldIntermediaryBankMasterCode")
            _oriIntermediaryBankMasterCode = ReadXMLElement(reader, "_oriIntermediaryBankMasterCode")
            ' The flags are converted implicitly from the result of ReadXMLElement, the same as
            ' the string fields. This only compiles with Option Strict off.
            _curIntermediaryBankOptionD = ReadXMLElement(reader, "_curIntermediaryBankOptionD")
            _oldIntermediaryBankOptionD = ReadXMLElement(reader, "_oldIntermediaryBankOptionD")
            _oriIntermediaryBankOptionD = ReadXMLElement(reader, "_oriIntermediaryBankOptionD")
            _curIntermediaryBankOptionA = ReadXMLElement(reader, "_curIntermediaryBankOptionA")
            _oldIntermediaryBankOptionA = ReadXMLElement(reader, "_oldIntermediaryBankOptionA")
            _oriIntermediaryBankOptionA = ReadXMLElement(reader, "_oriIntermediaryBankOptionA")
            _curIntermediaryBankOptionC = ReadXMLElement(reader, "_curIntermediaryBankOptionC")
            _oldIntermediaryBankOptionC = ReadXMLElement(reader, "_oldIntermediaryBankOptionC")
            _oriIntermediaryBankOptionC = ReadXMLElement(reader, "_oriIntermediaryBankOptionC")
            _curIntermediaryBankSWIFTBIC = ReadXMLElement(reader, "_curIntermediaryBankSWIFTBIC")
            _oldIntermediaryBankSWIFTBIC = ReadXMLElement(reader, "_oldIntermediaryBankSWIFTBIC")
            _oriIntermediaryBankSWIFTBIC = ReadXMLElement(reader, "_oriIntermediaryBankSWIFTBIC")
            _curIntermediaryBankNCC = ReadXMLElement(reader, "_curIntermediaryBankNCC")
            _oldIntermediaryBankNCC = ReadXMLElement(reader, "_oldIntermediaryBankNCC")
            _oriIntermediaryBankNCC = ReadXMLElement(reader, "_oriIntermediaryBankNCC")
            _curBeneficiaryBankAndBranch = ReadXMLElement(reader, "_curBeneficiaryBankAndBranch")
            _oldBeneficiaryBankAndBranch = ReadXMLElement(reader, "_oldBeneficiaryBankAndBranch")
            _oriBeneficiaryBankAndBranch = ReadXMLElement(reader, "_oriBeneficiaryBankAndBranch")
            _curBeneficiaryBank = ReadXMLElement(reader, "_curBeneficiaryBank")
            _oldBeneficiaryBank = ReadXMLElement(reader, "_oldBeneficiaryBank")
            _oriBeneficiaryBank = ReadXMLElement(reader, "_oriBeneficiaryBank")
            _curBeneficiaryBranch = ReadXMLElement(reader, "_curBeneficiaryBranch")
            _oldBeneficiaryBranch = ReadXMLElement(reader, "_oldBeneficiaryBranch")
            _oriBeneficiaryBranch = ReadXMLElement(reader, "_oriBeneficiaryBranch")
            _curBeneficiaryBankAddress1 = ReadXMLElement(reader, "_curBeneficiaryBankAddress1")
            _oldBeneficiaryBankAddress1 = ReadXMLElement(reader, "_oldBeneficiaryBankAddress1")
            _oriBeneficiaryBankAddress1 = ReadXMLElement(reader, "_oriBeneficiaryBankAddress1")
            _curBeneficiaryBankAddress2 = ReadXMLElement(reader, "_curBeneficiaryBankAddress2")
            _oldBeneficiaryBankAddress2 = ReadXMLElement(reader, "_oldBeneficiaryBankAddress2")
            _oriBeneficiaryBankAddress2 = ReadXMLElement(reader, "_oriBeneficiaryBankAddress2")
            _curBeneficiaryBankMasterCode = ReadXMLElement(reader, "_curBeneficiaryBankMasterCode")
            _oldBeneficiaryBankMasterCode = ReadXMLElement(reader, "_oldBeneficiaryBankMasterCode")
            _oriBeneficiaryBankMasterCode = ReadXMLElement(reader, "_oriBeneficiaryBankMasterCode")
            _curBeneficiaryBankOptionD = ReadXMLElement(reader, "_curBeneficiaryBankOptionD")
            _oldBeneficiaryBankOptionD = ReadXMLElement(reader, "_oldBeneficiaryBankOptionD")
            _oriBeneficiaryBankOptionD = ReadXMLElement(reader, "_oriBeneficiaryBankOptionD")
            _curBeneficiaryBankOptionA = ReadXMLElement(reader, "_curBeneficiaryBankOptionA")
            _oldBeneficiaryBankOptionA = ReadXMLElement(reader, "_oldBeneficiaryBankOptionA")
            _oriBeneficiaryBankOptionA = ReadXMLElement(reader, "_oriBeneficiaryBankOptionA")
            _curBeneficiaryBankOptionC = ReadXMLElement(reader, "_curBeneficiaryBankOptionC")
            _oldBeneficiaryBankOptionC = ReadXMLElement(reader, "_oldBeneficiaryBankOptionC")
            _oriBeneficiaryBankOptionC = ReadXMLElement(reader, "_oriBeneficiaryBankOptionC")
            _curBeneficiaryBankSWIFTBIC = ReadXMLElement(reader, "_curBeneficiaryBankSWIFTBIC")
            _oldBeneficiaryBankSWIFTBIC = ReadXMLElement(reader, "_oldBeneficiaryBankSWIFTBIC")
            _oriBeneficiaryBankSWIFTBIC = ReadXMLElement(reader, "_oriBeneficiaryBankSWIFTBIC")
            _curBeneficiaryBankNCC = ReadXMLElement(reader, "_curBeneficiaryBankNCC")
            _oldBeneficiaryBankNCC = ReadXMLElement(reader, "_oldBeneficiaryBankNCC")
            _oriBeneficiaryBankNCC = ReadXMLElement(reader, "_oriBeneficiaryBankNCC")
            _curBeneficiaryAccNoAndName = ReadXMLElement(reader, "_curBeneficiaryAccNoAndName")
            _oldBeneficiaryAccNoAndName = ReadXMLElement(reader, "_oldBeneficiaryAccNoAndName")
            _oriBeneficiaryAccNoAndName = ReadXMLElement(reader, "_oriBeneficiaryAccNoAndName")
            _curBeneficiaryAccNo = ReadXMLElement(reader, "_curBeneficiaryAccNo")
            _oldBeneficiaryAccNo = ReadXMLElement(reader, "_oldBeneficiaryAccNo")
            _oriBeneficiaryAccNo = ReadXMLElement(reader, "_oriBeneficiaryAccNo")
            _curBeneficiaryName1 = ReadXMLElement(reader, "_curBeneficiaryName1")
            _oldBeneficiaryName1 = ReadXMLElement(reader, "_oldBeneficiaryName1")
            _oriBeneficiaryName1 = ReadXMLElement(reader, "_oriBeneficiaryName1")
            _curBeneficiaryName2 = ReadXMLElement(reader, "_curBeneficiaryName2")
            _oldBeneficiaryName2 = ReadXMLElement(reader, "_oldBeneficiaryName2")
            _oriBeneficiaryName2 = ReadXMLElement(reader, "_oriBeneficiaryName2")
            _curBeneficiaryName3 = ReadXMLElement(reader, "_curBeneficiaryName3")
            _oldBeneficiaryName3 = ReadXMLElement(reader, "_oldBeneficiaryName3")
            _oriBeneficiaryName3 = ReadXMLElement(reader, "_oriBeneficiaryName3")
            _curBeneficiaryName4 = ReadXMLElement(reader, "_curBeneficiaryName4")
            _oldBeneficiaryName4 = ReadXMLElement(reader, "_oldBeneficiaryName4")
            _oriBeneficiaryName4 = ReadXMLElement(reader, "_oriBeneficiaryName4")
            _curBeneficiaryMsg1 = ReadXMLElement(reader, "_curBeneficiaryMsg1")
            _oldBeneficiaryMsg1 = ReadXMLElement(reader, "_oldBeneficiaryMsg1")
            _oriBeneficiaryMsg1 = ReadXMLElement(reader, "_oriBeneficiaryMsg1")
            _curBeneficiaryMsg2 = ReadXMLElement(reader, "_curBeneficiaryMsg2")
            _oldBeneficiaryMsg2 = ReadXMLElement(reader, "_oldBeneficiaryMsg2")
            _oriBeneficiaryMsg2 = ReadXMLElement(reader, "_oriBeneficiaryMsg2")
            _curBeneficiaryMsg3 = ReadXMLElement(reader, "_curBeneficiaryMsg3")
            _oldBeneficiaryMsg3 = ReadXMLElement(reader, "_oldBeneficiaryMsg3")
            _oriBeneficiaryMsg3 = ReadXMLElement(reader, "_oriBeneficiaryMsg3")
            _curBeneficiaryMsg4 = ReadXMLElement(reader, "_curBeneficiaryMsg4")
            _oldBeneficiaryMsg4 = ReadXMLElement(reader, "_oldBeneficiaryMsg4")
            _oriBeneficiaryMsg4 = ReadXMLElement(reader, "_oriBeneficiaryMsg4")
            _curBeneficiaryRemitPurpose = ReadXMLElement(reader, "_curBeneficiaryRemitPurpose")
            _oldBeneficiaryRemitPurpose = ReadXMLElement(reader, "_oldBeneficiaryRemitPurpose")
            _oriBeneficiaryRemitPurpose = ReadXMLElement(reader, "_oriBeneficiaryRemitPurpose")
            _curBeneficiaryRemitInfo1 = ReadXMLElement(reader, "_curBeneficiaryRemitInfo1")
            _oldBeneficiaryRemitInfo1 = ReadXMLElement(reader, "_oldBeneficiaryRemitInfo1")
            _oriBeneficiaryRemitInfo1 = ReadXMLElement(reader, "_oriBeneficiaryRemitInfo1")
            _curBeneficiaryRemitInfo2 = ReadXMLElement(reader, "_curBeneficiaryRemitInfo2")
            _oldBeneficiaryRemitInfo2 = ReadXMLElement(reader, "_oldBeneficiaryRemitInfo2")
            _oriBeneficiaryRemitInfo2 = ReadXMLElement(reader, "_oriBeneficiaryRemitInfo2")
            _curBeneficiaryRemitInfo3 = ReadXMLElement(reader, "_curBeneficiaryRemitInfo3")
            _oldBeneficiaryRemitInfo3 = ReadXMLElement(reader, "_oldBeneficiaryRemitInfo3")
            _oriBeneficiaryRemitInfo3 = ReadXMLElement(reader, "_oriBeneficiaryRemitInfo3")
            _curBankCharges = ReadXMLElement(reader, "_curBankCharges")
            _oldBankCharges = ReadXMLElement(reader, "_oldBankCharges")
            _oriBankCharges = ReadXMLElement(reader, "_oriBankCharges")
            _curChargesAccNoAndName = ReadXMLElement(reader, "_curChargesAccNoAndName")
            _oldChargesAccNoAndName = ReadXMLElement(reader, "_oldChargesAccNoAndName")
            _oriChargesAccNoAndName = ReadXMLElement(reader, "_oriChargesAccNoAndName")
            _curChargesAcc = ReadXMLElement(reader, "_curChargesAcc")
            _oldChargesAcc = ReadXMLElement(reader, "_oldChargesAcc")
            _oriChargesAcc = ReadXMLElement(reader, "_oriChargesAcc")
            _curChargesAccName1 = ReadXMLElement(reader, "_curChargesAccName1")
            _oldChargesAccName1 = ReadXMLElement(reader, "_oldChargesAccName1")
            _oriChargesAccName1 = ReadXMLElement(reader, "_oriChargesAccName1")
            _curChargesAccName2 = ReadXMLElement(reader, "_curChargesAccName2")
            _oldChargesAccName2 = ReadXMLElement(reader, "_oldChargesAccName2")
            _oriChargesAccName2 = ReadXMLElement(reader, "_oriChargesAccName2")
            _curChargesAccName3 = ReadXMLElement(reader, "_curChargesAccName3")
            _oldChargesAccName3 = ReadXMLElement(reader, "_oldChargesAccName3")
            _oriChargesAccName3 = ReadXMLElement(reader, "_oriChargesAccName3")
            _curChargesAccName4 = ReadXMLElement(reader, "_curChargesAccName4")
            _oldChargesAccName4 = ReadXMLElement(reader, "_oldChargesAccName4")
            ' The ChargesAccName4 triple is the last one written by WriteXml, so it must also be
            ' the last one read before the end tag.
            _oriChargesAccName4 = ReadXMLElement(reader, "_oriChargesAccName4")

            ' Consumes the closing tag of this object's element, so the reader is left positioned
            ' after it.
            reader.ReadEndElement()

        Catch ex As Exception
            ' Any exception is shown to the user and then passed on to the caller, so a partly
            ' read object is never taken as a complete load.
            MessageBox.Show(ex.Message)
            ' Throw with no argument rethrows the same exception with its original stack trace, so
            ' the caller sees where the read failed.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes all three copies of every field, so an open BeginEdit snapshot and the ApplyEdit
    ''' baseline both survive a save and load.
    ''' </summary>
    Protected Overrides Sub WriteXml(ByVal writer As XmlWriter)

        ' Base state is written first, which is the order ReadXml expects.
        MyBase.WriteXml(writer)

        ' Each triple is written in cur, old, ori order. ReadXml reads the three in that same
        ' order.
        WriteXmlElement(writer, "_curSequenc", _curSequenc)
        WriteXmlElement(writer, "_oldSequenc", _oldSequenc)
        WriteXmlElement(writer, "_oriSequenc", _oriSequenc)
        WriteXmlElement(writer, "_curTemplateID", _curTemplateID)
        WriteXmlElement(writer, "_oldTemplateID", _oldTemplateID)
        WriteXmlElement(writer, "_oriTemplateID", _oriTemplateID)
        WriteXmlElement(writer, "_curSettlementAccNoAndName", _curSettlementAccNoAndName)
        WriteXmlElement(writer, "_oldSettlementAccNoAndName", _oldSettlementAccNoAndName)
        WriteXmlElement(writer, "_oriSettlementAccNoAndName", _oriSettlementAccNoAndName)
        WriteXmlElement(writer, "_curSettlementAccNo", _curSettlementAccNo)
        WriteXmlElement(writer, "_oldSettlementAccNo", _oldSettlementAccNo)
        WriteXmlElement(writer, "_oriSettlementAccNo", _oriSettlementAccNo)
        WriteXmlElement(writer, "_curSettlementAccName1", _curSettlementAccName1)
        WriteXmlElement(writer, "_oldSettlementAccName1", _oldSettlementAccName1)
        WriteXmlElement(writer, "_oriSettlementAccName1", _oriSettlementAccName1)
        WriteXmlElement(writer, "_curSettlementAccName2", _curSettlementAccName2)
        WriteXmlElement(writer, "_oldSettlementAccName2", _oldSettlementAccName2)
        WriteXmlElement(writer, "_oriSettlementAccName2", _oriSettlementAccName2)
        WriteXmlElement(writer, "_curSettlementAccName3", _curSettlementAccName3)
        WriteXmlElement(writer, "_oldSettlementAccName3", _oldSettlementAccName3)
        WriteXmlElement(writer, "_oriSettlementAccName3", _oriSettlementAccName3)
        WriteXmlElement(writer, "_curSettlementAccName4", _curSettlementAccName4)
        WriteXmlElement(writer, "_oldSettlementAccName4", _oldSettlementAccName4)
        WriteXmlElement(writer, "_oriSettlementAccName4", _oriSettlementAccName4)
        WriteXmlElement(writer, "_curSettlementBank", _curSettlementBank)
        WriteXmlElement(writer, "_oldSettlementBank", _oldSettlementBank)
        WriteXmlElement(writer, "_oriSettlementBank", _oriSettlementBank)
        WriteXmlElement(writer, "_curSettlementBranch", _curSettlementBranch)
        WriteXmlElement(writer, "_oldSettlementBranch", _oldSettlementBranch)
        WriteXmlElement(writer, "_oriSettlementBranch", _oriSettlementBranch)
        WriteXmlElement(writer, "_curSettlementBankAddress1", _curSettlementBankAddress1)
        WriteXmlElement(writer, "_oldSettlementBankAddress1", _oldSettlementBankAddress1)
        WriteXmlElement(writer, "_oriSettlementBankAddress1", _oriSettlementBankAddress1)
        WriteXmlElement(writer, "_curSettlementBankAddress2", _curSettlementBankAddress2)
        WriteXmlElement(writer, "_oldSettlementBankAddress2", _oldSettlementBankAddress2)
        WriteXmlElement(writer, "_oriSettlementBankAddress2", _oriSettlementBankAddress2)
        WriteXmlElement(writer, "_curSettlementAccCurrency", _curSettlementAccCurrency)
        WriteXmlElement(writer, "_oldSettlementAccCurrency", _oldSettlementAccCurrency)
        WriteXmlElement(writer, "_oriSettlementAccCurrency", _oriSettlementAccCurrency)
        WriteXmlElement(writer, "_curValueDate", _curValueDate)
        WriteXmlElement(writer, "_oldValueDate", _oldValueDate)
        WriteXmlElement(writer, "_oriValueDate", _oriValueDate)
        WriteXmlElement(writer, "_curCustomerReference", _curCustomerReference)
        WriteXmlElement(writer, "_oldCustomerReference", _oldCustomerReference)
        WriteXmlElement(writer, "_oriCustomerReference", _oriCustomerReference)
        WriteXmlElement(writer, "_curSectorSelection", _curSectorSelection)
        WriteXmlElement(writer, "_oldSectorSelection", _oldSectorSelection)
        WriteXmlElement(writer, "_oriSectorSelection", _oriSectorSelection)
        WriteXmlElement(writer, "_curCurrency", _curCurrency)
        WriteXmlElement(writer, "_oldCurrency", _oldCurrency)
        WriteXmlElement(writer, "_oriCurrency", _oriCurrency)
        WriteXmlElement(writer, "_curRemitAmount", _curRemitAmount)
        WriteXmlElement(writer, "_oldRemitAmount", _oldRemitAmount)
        WriteXmlElement(writer, "_oriRemitAmount", _oriRemitAmount)
        WriteXmlElement(writer, "_curExchangeMethod", _curExchangeMethod)
        WriteXmlElement(writer, "_oldExchangeMethod", _oldExchangeMethod)
        WriteXmlElement(writer, "_oriExchangeMethod", _oriExchangeMethod)
        WriteXmlElement(writer, "_curContractNo", _curContractNo)
        WriteXmlElement(writer, "_oldContractNo", _oldContractNo)
        WriteXmlElement(writer, "_oriContractNo", _oriContractNo)
        WriteXmlElement(writer, "_curIntermediaryBankAndBranch", _curIntermediaryBankAndBranch)
        WriteXmlElement(writer, "_oldIntermediaryBankAndBranch", _oldIntermediaryBankAndBranch)
        WriteXmlElement(writer, "_oriIntermediaryBankAndBranch", _oriIntermediaryBankAndBranch)
        WriteXmlElement(writer, "_curIntermediaryBank", _curIntermediaryBank)
        WriteXmlElement(writer, "_oldIntermediaryBank", _oldIntermediaryBank)
        WriteXmlElement(writer, "_oriIntermediaryBank", _oriIntermediaryBank)
        WriteXmlElement(writer, "_curIntermediaryBranch", _curIntermediaryBranch)
        WriteXmlElement(writer, "_oldIntermediaryBranch", _oldIntermediaryBranch)
        WriteXmlElement(writer, "_oriIntermediaryBranch", _oriIntermediaryBranch)
        WriteXmlElement(writer, "_curIntermediaryBankAddress1", _curIntermediaryBankAddress1)
        WriteXmlElement(writer, "_oldIntermediaryBankAddress1", _oldIntermediaryBankAddress1)
        WriteXmlElement(writer, "_oriIntermediaryBankAddress1", _oriIntermediaryBankAddress1)
        WriteXmlElement(writer, "_curIntermediaryBankAddress2", _curIntermediaryBankAddress2)
        WriteXmlElement(writer, "_oldIntermediaryBankAddress2", _oldIntermediaryBankAddress2)
        WriteXmlElement(writer, "_oriIntermediaryBankAddress2", _oriIntermediaryBankAddress2)
        WriteXmlElement(writer, "_curIntermediaryBankMasterCode", _curIntermediaryBankMasterCode)
        WriteXmlElement(writer, "_oldIntermediaryBankMasterCode", _oldIntermediaryBankMasterCode)
        WriteXmlElement(writer, "_oriIntermediaryBankMasterCode", _oriIntermediaryBankMasterCode)
        ' The flags are passed as Booleans. ReadXml's implicit conversion has to turn whatever
        ' text WriteXmlElement writes for them back into a Boolean.
        WriteXmlElement(writer, "_curIntermediaryBankOptionD", _curIntermediaryBankOptionD)
        WriteXmlElement(writer, "_oldIntermediaryBankOptionD", _oldIntermediaryBankOptionD)
        WriteXmlElement(writer, "_oriIntermediaryBankOptionD", _oriIntermediaryBankOptionD)
        WriteXmlElement(writer, "_curIntermediaryBankOptionA", _curIntermediaryBankOptionA)
        WriteXmlElement(writer, "_oldIntermediaryBankOptionA", _oldIntermediaryBankOptionA)
        WriteXmlElement(writer, "_oriIntermediaryBankOptionA", _oriIntermediaryBankOptionA)
        WriteXmlElement(writer, "_curIntermediaryBankOptionC", _curIntermediaryBankOptionC)
        WriteXmlElement(writer, "_oldIntermediaryBankOptionC", _oldIntermediaryBankOptionC)
        WriteXmlElement(writer, "_oriIntermediaryBankOptionC", _oriIntermediaryBankOptionC)
        WriteXmlElement(writer, "_curIntermediaryBankSWIFTBIC", _curIntermediaryBankSWIFTBIC)
        WriteXmlElement(writer, "_oldIntermediaryBankSWIFTBIC", _oldIntermediaryBankSWIFTBIC)
        WriteXmlElement(writer, "_oriIntermediaryBankSWIFTBIC", _oriIntermediaryBankSWIFTBIC)
        WriteXmlElement(writer, "_curIntermediaryBankNCC", _curIntermediaryBankNCC)
        WriteXmlElement(writer, "_oldIntermediaryBankNCC", _oldIntermediaryBankNCC)
        WriteXmlElement(writer, "_oriIntermediaryBankNCC", _oriIntermediaryBankNCC)
        WriteXmlElement(writer, "_curBeneficiaryBankAndBranch", _curBeneficiaryBankAndBranch)
        WriteXmlElement(writer, "_oldBeneficiaryBankAndBranch", _oldBeneficiaryBankAndBranch)
        WriteXmlElement(writer, "_oriBeneficiaryBankAndBranch", _oriBeneficiaryBankAndBranch)
        WriteXmlElement(writer, "_curBeneficiaryBank", _curBeneficiaryBank)
        WriteXmlElement(writer, "_oldBeneficiaryBank", _oldBeneficiaryBank)
        WriteXmlElement(writer, "_oriBeneficiaryBank", _oriBeneficiaryBank)
        WriteXmlElement(writer, "_curBeneficiaryBranch", _curBeneficiaryBranch)
        WriteXmlElement(writer, "_oldBeneficiaryBranch", _oldBeneficiaryBranch)
        WriteXmlElement(writer, "_oriBeneficiaryBranch", _oriBeneficiaryBranch)
        WriteXmlElement(writer, "_curBeneficiaryBankAddress1", _curBeneficiaryBankAddress1)
        WriteXmlElement(writer, "_oldBeneficiaryBankAddress1", _oldBeneficiaryBankAddress1)
        WriteXmlElement(writer, "_oriBeneficiaryBankAddress1", _oriBeneficiaryBankAddress1)
        WriteXmlElement(writer, "_curBeneficiaryBankAddress2", _curBeneficiaryBankAddress2)
        WriteXmlElement(writer, "_oldBeneficiaryBankAddress2", _oldBeneficiaryBankAddress2)
        WriteXmlElement(writer, "_oriBeneficiaryBankAddress2", _oriBeneficiaryBankAddress2)
        WriteXmlElement(writer, "_curBeneficiaryBankMasterCode", _curBeneficiaryBankMasterCode)
        WriteXmlElement(writer, "_oldBeneficiaryBankMasterCode", _oldBeneficiaryBankMasterCode)
        WriteXmlElement(writer, "_oriBeneficiaryBankMasterCode", _oriBeneficiaryBankMasterCode)
        WriteXmlElement(writer, "_curBeneficiaryBankOptionD", _curBeneficiaryBankOptionD)
        WriteXmlElement(writer, "_oldBeneficiaryBankOptionD", _oldBeneficiaryBankOptionD)
        WriteXmlElement(writer, "_oriBeneficiaryBankOptionD", _oriBeneficiaryBankOptionD)
        WriteXmlElement(writer, "_curBeneficiaryBankOptionA", _curBeneficiaryBankOptionA)
        WriteXmlElement(writer, "_oldBeneficiaryBankOptionA", _oldBeneficiaryBankOptionA)
        WriteXmlElement(writer, "_oriBeneficiaryBankOptionA", _oriBeneficiaryBankOptionA)
        WriteXmlElement(writer, "_curBeneficiaryBankOptionC", _curBeneficiaryBankOptionC)
        WriteXmlElement(writer, "_oldBeneficiaryBankOptionC", _oldBeneficiaryBankOptionC)
        WriteXmlElement(writer, "_oriBeneficiaryBankOptionC", _oriBeneficiaryBankOptionC)
        WriteXmlElement(writer, "_curBeneficiaryBankSWIFTBIC", _curBeneficiaryBankSWIFTBIC)
        WriteXmlElement(writer, "_oldBeneficiaryBankSWIFTBIC", _oldBeneficiaryBankSWIFTBIC)
        WriteXmlElement(writer, "_oriBeneficiaryBankSWIFTBIC", _oriBeneficiaryBankSWIFTBIC)
        WriteXmlElement(writer, "_curBeneficiaryBankNCC", _curBeneficiaryBankNCC)
        WriteXmlElement(writer, "_oldBeneficiaryBankNCC", _oldBeneficiaryBankNCC)
        WriteXmlElement(writer, "_oriBeneficiaryBankNCC", _oriBeneficiaryBankNCC)
        WriteXmlElement(writer, "_curBeneficiaryAccNoAndName", _curBeneficiaryAccNoAndName)
        WriteXmlElement(writer, "_oldBeneficiaryAccNoAndName", _oldBeneficiaryAccNoAndName)
        WriteXmlElement(writer, "_oriBeneficiaryAccNoAndName", _oriBeneficiaryAccNoAndName)
        WriteXmlElement(writer, "_curBeneficiaryAccNo", _curBeneficiaryAccNo)
        WriteXmlElement(writer, "_oldBeneficiaryAccNo", _oldBeneficiaryAccNo)
        WriteXmlElement(writer, "_oriBeneficiaryAccNo", _oriBeneficiaryAccNo)
        WriteXmlElement(writer, "_curBeneficiaryName1", _curBeneficiaryName1)
        WriteXmlElement(writer, "_oldBeneficiaryName1", _oldBeneficiaryName1)
        WriteXmlElement(writer, "_oriBeneficiaryName1", _oriBeneficiaryName1)
        WriteXmlElement(writer, "_curBeneficiaryName2", _curBeneficiaryName2)
        WriteXmlElement(writer, "_oldBeneficiaryName2", _oldBeneficiaryName2)
        WriteXmlElement(writer, "_oriBeneficiaryName2", _oriBeneficiaryName2)
        WriteXmlElement(writer, "_curBeneficiaryName3", _curBeneficiaryName3)
        WriteXmlElement(writer, "_oldBeneficiaryName3", _oldBeneficiaryName3)
        WriteXmlElement(writer, "_oriBeneficiaryName3", _oriBeneficiaryName3)
        WriteXmlElement(writer, "_curBeneficiaryName4", _curBeneficiaryName4)
        WriteXmlElement(writer, "_oldBeneficiaryName4", _oldBeneficiaryName4)
        WriteXmlElement(writer, "_oriBeneficiaryName4", _oriBeneficiaryName4)
        WriteXmlElement(writer, "_curBeneficiaryMsg1", _curBeneficiaryMsg1)
        WriteXmlElement(writer, "_oldBeneficiaryMsg1", _oldBeneficiaryMsg1)
        WriteXmlElement(writer, "_oriBeneficiaryMsg1", _oriBeneficiaryMsg1)
        WriteXmlElement(writer, "_curBeneficiaryMsg2", _curBeneficiaryMsg2)
        WriteXmlElement(writer, "_oldBeneficiaryMsg2", _oldBeneficiaryMsg2)
        WriteXmlElement(writer, "_oriBeneficiaryMsg2", _oriBeneficiaryMsg2)
        WriteXmlElement(writer, "_curBeneficiaryMsg3", _curBeneficiaryMsg3)
        WriteXmlElement(writer, "_oldBeneficiaryMsg3", _oldBeneficiaryMsg3)
        WriteXmlElement(writer, "_oriBeneficiaryMsg3", _oriBeneficiaryMsg3)
        WriteXmlElement(writer, "_curBeneficiaryMsg4", _curBeneficiaryMsg4)
        WriteXmlElement(writer, "_oldBeneficiaryMsg4", _oldBeneficiaryMsg4)
        WriteXmlElement(writer, "_oriBeneficiaryMsg4", _oriBeneficiaryMsg4)
        WriteXmlElement(writer, "_curBeneficiaryRemitPurpose", _curBeneficiaryRemitPurpose)
        WriteXmlElement(writer, "_oldBeneficiaryRemitPurpose", _oldBeneficiaryRemitPurpose)
        WriteXmlElement(writer, "_oriBeneficiaryRemitPurpose", _oriBeneficiaryRemitPurpose)
        WriteXmlElement(writer, "_curBeneficiaryRemitInfo1", _curBeneficiaryRemitInfo1)
        WriteXmlElement(writer, "_oldBeneficiaryRemitInfo1", _oldBeneficiaryRemitInfo1)
        WriteXmlElement(writer, "_oriBeneficiaryRemitInfo1", _oriBeneficiaryRemitInfo1)
        WriteXmlElement(writer, "_curBeneficiaryRemitInfo2", _curBeneficiaryRemitInfo2)
        WriteXmlElement(writer, "_oldBeneficiaryRemitInfo2", _oldBeneficiaryRemitInfo2)
        WriteXmlElement(writer, "_oriBeneficiaryRemitInfo2", _oriBeneficiaryRemitInfo2)
        WriteXmlElement(writer, "_curBeneficiaryRemitInfo3", _curBeneficiaryRemitInfo3)
        WriteXmlElement(writer, "_oldBeneficiaryRemitInfo3", _oldBeneficiaryRemitInfo3)
        WriteXmlElement(writer, "_oriBeneficiaryRemitInfo3", _oriBeneficiaryRemitInfo3)
        WriteXmlElement(writer, "_curBankCharges", _curBankCharges)
        WriteXmlElement(writer, "_oldBankCharges", _oldBankCharges)
        WriteXmlElement(writer, "_oriBankCharges", _oriBankCharges)
        WriteXmlElement(writer, "_curChargesAccNoAndName", _curChargesAccNoAndName)
        WriteXmlElement(writer, "_oldChargesAccNoAndName", _oldChargesAccNoAndName)
        WriteXmlElement(writer, "_oriChargesAccNoAndName", _oriChargesAccNoAndName)
        WriteXmlElement(writer, "_curChargesAcc", _curChargesAcc)
        WriteXmlElement(writer, "_oldChargesAcc", _oldChargesAcc)
        WriteXmlElement(writer, "_oriChargesAcc", _oriChargesAcc)
        WriteXmlElement(writer, "_curChargesAccName1", _curChargesAccName1)
        WriteXmlElement(writer, "_oldChargesAccName1", _oldChargesAccName1)
        WriteXmlElement(writer, "_oriChargesAccName1", _oriChargesAccName1)
        WriteXmlElement(writer, "_curChargesAccName2", _curChargesAccName2)
        WriteXmlElement(writer, "_oldChargesAccName2", _oldChargesAccName2)
        WriteXmlElement(writer, "_oriChargesAccName2", _oriChargesAccName2)
        WriteXmlElement(writer, "_curChargesAccName3", _curChargesAccName3)
        WriteXmlElement(writer, "_oldChargesAccName3", _oldChargesAccName3)
        WriteXmlElement(writer, "_oriChargesAccName3", _oriChargesAccName3)
        WriteXmlElement(writer, "_curChargesAccName4", _curChargesAccName4)
        WriteXmlElement(writer, "_oldChargesAccName4", _oldChargesAccName4)
        ' WriteXml writes no end tag of its own. The matching ReadXml consumes one with
        ' ReadEndElement after the last field.
        WriteXmlElement(writer, "_oriChargesAccName4", _oriChargesAccName4)

    End Sub


    ''' <summary>
    ''' Only a root object can be saved. A child throws before any file is touched.
    ''' </summary>
    Public Sub SaveToFile(ByVal filename As String)
        ' IsChild comes from the base class. The check runs before the serializer or the file is
        ' created.
        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        End If
        ' A new XmlSerializer for this type is built on every call. It drives the class's own XML
        ' writing for the object graph.
        Dim ser As New Serialization.XmlSerializer(GetType(GCMSMTTransactionDetail))
        ' FileMode.Create replaces any existing file of that name.
        Dim sw As IO.FileStream = IO.File.Open(filename, IO.FileMode.Create)
        ' The stream is closed on both paths. In the Catch it is closed before the delete, since
        ' an open handle would stop File.Delete.
        Try
            ser.Serialize(sw, Me)
            sw.Close()
        Catch
            sw.Close()
            ' Deleting removes the partly written file. Because FileMode.Create has already
            ' emptied any file of that name, a failed save leaves no file at that path.
            IO.File.Delete(filename)
            ' The original exception reaches the caller after the clean-up, so a failed save is
            ' never silent.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Deserializes into a temporary instance and then copies its state into this one, so
    ''' references to this object held elsewhere stay valid.
    ''' </summary>
    Public Sub LoadFromFile(ByVal filename As String)
        ' Only a root object can be loaded. A child throws before the file is opened.
        If Me.IsChild Then
            Throw New Exception("Unable to load child object")
        End If
        ' The temporary instance receives the deserialized state. This object stays as it was
        ' until Clone copies from it.
        Dim tempGCMGMT As GCMSMTTransactionDetail
        Dim ser As New Serialization.XmlSerializer(GetType(GCMSMTTransactionDetail))
        ' FileMode.Open throws if the file does not exist.
        Dim sw As IO.FileStream = IO.File.Open(filename, IO.FileMode.Open)
        ' If Deserialize throws, the Finally still closes the file and the exception propagates.
        ' Clone and Validate are then never reached, so this object is unchanged.
        Try
            ' Deserialize returns Object, so this assignment relies on implicit narrowing.
            tempGCMGMT = ser.Deserialize(sw)
        Finally
            ' Finally runs on both success and failure, so the file handle is always released
            ' before Clone runs.
            sw.Close()
        End Try
        ' The copy covers base state and all three copies of every field, so an open snapshot and
        ' the baseline saved in the file come back too.
        Clone(tempGCMGMT)
        ' Clone raised no change notifications for the copied values, so Validate is called once
        ' the copy is done.
        Validate()
    End Sub

    ''' <summary>
    ''' Copies the state of obj into this instance; no new object is created. All three copies of
    ''' each field are taken, so this object also inherits the undo snapshot and baseline of obj.
    ''' Fields are written directly, without change notifications.
    ''' </summary>
    Protected Overrides Sub Clone(ByVal obj As BusinessBase)
        ' Base state is copied first, in the same order as ReadXml and WriteXml.
        MyBase.Clone(obj)

        ' Throws InvalidCastException if obj is not a GCMSMTTransactionDetail.
        Dim copy As GCMSMTTransactionDetail = CType(obj, GCMSMTTransactionDetail)

        ' The fields of another instance of the same class are reachable here, because Private
        ' access in VB is per class, not per object.
        _curSequenc = copy._curSequenc
        _oldSequenc = copy._oldSequenc
        _oriSequenc = copy._oriSequenc
        _curTemplateID = copy._curTemplateID
        _oldTemplateID = copy._oldTemplateID
        _oriTemplateID = copy._oriTemplateID
        _curSettlementAccNoAndName = copy._curSettlementAccNoAndName
        _oldSettlementAccNoAndName = copy._oldSettlementAccNoAndName
        _oriSettlementAccNoAndName = copy._oriSettlementAccNoAndName
        _curSettlementAccNo = copy._curSettlementAccNo
        _oldSettlementAccNo = copy._oldSettlementAccNo
        _oriSettlementAccNo = copy._oriSettlementAccNo
        _curSettlementAccName1 = copy._curSettlementAccName1
        _oldSettlementAccName1 = copy._oldSettlementAccName1
        _oriSettlementAccName1 = copy._oriSettlementAccName1
        _curSettlementAccName2 = copy._curSettlementAccName2
        _oldSettlementAccName2 = copy._oldSettlementAccName2
        _oriSettlementAccName2 = copy._oriSettlementAccName2
        _curSettlementAccName3 = copy._curSettlementAccName3
        _oldSettlementAccName3 = copy._oldSettlementAccName3
        _oriSettlementAccName3 = copy._oriSettlementAccName3
        _curSettlementAccName4 = copy._curSettlementAccName4
        _oldSettlementAccName4 = copy._oldSettlementAccName4
        _oriSettlementAccName4 = copy._oriSettlementAccName4
        _curSettlementBank = copy._curSettlementBank
        _oldSettlementBank = copy._oldSettlementBank
        _oriSettlementBank = copy._oriSettlementBank
        _curSettlementBranch = copy._curSettlementBranch
        _oldSettlementBranch = copy._oldSettlementBranch
        _oriSettlementBranch = copy._oriSettlementBranch
        _curSettlementBankAddress1 = copy._curSettlementBankAddress1
        _oldSettlementBankAddress1 = copy._oldSettlementBankAddress1
        _oriSettlementBankAddress1 = copy._oriSettlementBankAddress1
        _curSettlementBankAddress2 = copy._curSettlementBankAddress2
        _oldSettlementBankAddress2 = copy._oldSettlementBankAddress2
        _oriSettlementBankAddress2 = copy._oriSettlementBankAddress2
        _curSettlementAccCurrency = copy._curSettlementAccCurrency
        _oldSettlementAccCurrency = copy._oldSettlementAccCurrency
        _oriSettlementAccCurrency = copy._oriSettlementAccCurrency
        _curValueDate = copy._curValueDate
        _oldValueDate = copy._oldValueDate
        _oriValueDate = copy._oriValueDate
        _curCustomerReference = copy._curCustomerReference
        _oldCustomerReference = copy._oldCustomerReference
        _oriCustomerReference = copy._oriCustomerReference
        _curSectorSelection = copy._curSectorSelection
        _oldSectorSelection = copy._oldSectorSelection
        _oriSectorSelection = copy._oriSectorSelection
        _curCurrency = copy._curCurrency
        _oldCurrency = copy._oldCurrency
        _oriCurrency = copy._oriCurrency
        _curRemitAmount = copy._curRemitAmount
        _oldRemitAmount = copy._oldRemitAmount
        _oriRemitAmount = copy._oriRemitAmount
        _curExchangeMethod = copy._curExchangeMethod
        _oldExchangeMethod = copy._oldExchangeMethod
        _oriExchangeMethod = copy._oriExchangeMethod
        _curContractNo = copy._curContractNo
        _oldContractNo = copy._oldContractNo
        _oriContractNo = copy._oriContractNo
        _curIntermediaryBankAndBranch = copy._curIntermediaryBankAndBranch
        _oldIntermediaryBankAndBranch = copy._oldIntermediaryBankAndBranch
        _oriIntermediaryBankAndBranch = copy._oriIntermediaryBankAndBranch
        _curIntermediaryBank = copy._curIntermediaryBank
        _oldIntermediaryBank = copy._oldIntermediaryBank
        _oriIntermediaryBank = copy._oriIntermediaryBank
        _curIntermediaryBranch = copy._curIntermediaryBranch
        _oldIntermediaryBranch = copy._oldIntermediaryBranch
        _oriIntermediaryBranch = copy._oriIntermediaryBranch
        _curIntermediaryBankAddress1 = copy._curIntermediaryBankAddress1
        _oldIntermediaryBankAddress1 = copy._oldIntermediaryBankAddress1
        _oriIntermediaryBankAddress1 = copy._oriIntermediaryBankAddress1
        _curIntermediaryBankAddress2 = copy._curIntermediaryBankAddress2
        _oldIntermediaryBankAddress2 = copy._oldIntermediaryBankAddress2
        _oriIntermediaryBankAddress2 = copy._oriIntermediaryBankAddress2
        _curIntermediaryBankMasterCode = copy._curIntermediaryBankMasterCode
        _oldIntermediaryBankMasterCode = copy._oldIntermediaryBankMasterCode
        _oriIntermediaryBankMasterCode = copy._oriIntermediaryBankMasterCode
        ' The flags are copied by value. The string fields share the same immutable string
        ' instances with the source, which is safe because strings never change.
        _curIntermediaryBankOptionD = copy._curIntermediaryBankOptionD
        _oldIntermediaryBankOptionD = copy._oldIntermediaryBankOptionD
        _oriIntermediaryBankOptionD = copy._oriIntermediaryBankOptionD
        _curIntermediaryBankOptionA = copy._curIntermediaryBankOptionA
        _oldIntermediaryBankOptionA = copy._oldIntermediaryBankOptionA
        _oriIntermediaryBankOptionA = copy._oriIntermediaryBankOptionA
        _curIntermediaryBankOptionC = copy._curIntermediaryBankOptionC
        _oldIntermediaryBankOptionC = copy._oldIntermediaryBankOptionC
        _oriIntermediaryBankOptionC = copy._oriIntermediaryBankOptionC
        _curIntermediaryBankSWIFTBIC = copy._curIntermediaryBankSWIFTBIC
        _oldIntermediaryBankSWIFTBIC = copy._oldIntermediaryBankSWIFTBIC
        _oriIntermediaryBankSWIFTBIC = copy._oriIntermediaryBankSWIFTBIC
        _curIntermediaryBankNCC = copy._curIntermediaryBankNCC
        _oldIntermediaryBankNCC = copy._oldIntermediaryBankNCC
        _oriIntermediaryBankNCC = copy._oriIntermediaryBankNCC
        _curBeneficiaryBankAndBranch = copy._curBeneficiaryBankAndBranch
        _oldBeneficiaryBankAndBranch = copy._oldBeneficiaryBankAndBranch
        _oriBeneficiaryBankAndBranch = copy._oriBeneficiaryBankAndBranch
        _curBeneficiaryBank = copy._curBeneficiaryBank
        _oldBeneficiaryBank = copy._oldBeneficiaryBank
        _oriBeneficiaryBank = copy._oriBeneficiaryBank
        _curBeneficiaryBranch = copy._curBeneficiaryBranch
        _oldBeneficiaryBranch = copy._oldBeneficiaryBranch
        _oriBeneficiaryBranch = copy._oriBeneficiaryBranch
        _curBeneficiaryBankAddress1 = copy._curBeneficiaryBankAddress1
        _oldBeneficiaryBankAddress1 = copy._oldBeneficiaryBankAddress1
        _oriBeneficiaryBankAddress1 = copy._oriBeneficiaryBankAddress1
        _curBeneficiaryBankAddress2 = copy._curBeneficiaryBankAddress2
        _oldBeneficiaryBankAddress2 = copy._oldBeneficiaryBankAddress2
        _oriBeneficiaryBankAddress2 = copy._oriBeneficiaryBankAddress2
        _curBeneficiaryBankMasterCode = copy._curBeneficiaryBankMasterCode
        _oldBeneficiaryBankMasterCode = copy._oldBeneficiaryBankMasterCode
        _oriBeneficiaryBankMasterCode = copy._oriBeneficiaryBankMasterCode
        _curBeneficiaryBankOptionD = copy._curBeneficiaryBankOptionD
        _oldBeneficiaryBankOptionD = copy._oldBeneficiaryBankOptionD
        _oriBeneficiaryBankOptionD = copy._oriBeneficiaryBankOptionD
        _curBeneficiaryBankOptionA = copy._curBeneficiaryBankOptionA
        _oldBeneficiaryBankOptionA = copy._oldBeneficiaryBankOptionA
        _oriBeneficiaryBankOptionA = copy._oriBeneficiaryBankOptionA
        _curBeneficiaryBankOptionC = copy._curBeneficiaryBankOptionC
        _oldBeneficiaryBankOptionC = copy._oldBeneficiaryBankOptionC
        _oriBeneficiaryBankOptionC = copy._oriBeneficiaryBankOptionC
        _curBeneficiaryBankSWIFTBIC = copy._curBeneficiaryBankSWIFTBIC
        _oldBeneficiaryBankSWIFTBIC = copy._oldBeneficiaryBankSWIFTBIC
        _oriBeneficiaryBankSWIFTBIC = copy._oriBeneficiaryBankSWIFTBIC
        _curBeneficiaryBankNCC = copy._curBeneficiaryBankNCC
        _oldBeneficiaryBankNCC = copy._oldBeneficiaryBankNCC
        _oriBeneficiaryBankNCC = copy._oriBeneficiaryBankNCC
        _curBeneficiaryAccNoAndName = copy._curBeneficiaryAccNoAndName
        _oldBeneficiaryAccNoAndName = copy._oldBeneficiaryAccNoAndName
        _oriBeneficiaryAccNoAndName = copy._oriBeneficiaryAccNoAndName
        _curBeneficiaryAccNo = copy._curBeneficiaryAccNo
        _oldBeneficiaryAccNo = copy._oldBeneficiaryAccNo
        _oriBeneficiaryAccNo = copy._oriBeneficiaryAccNo
        _curBeneficiaryName1 = copy._curBeneficiaryName1
        _oldBeneficiaryName1 = copy._oldBeneficiaryName1
        _oriBeneficiaryName1 = copy._oriBeneficiaryName1
        _curBeneficiaryName2 = copy._curBeneficiaryName2
        _oldBeneficiaryName2 = copy._oldBeneficiaryName2
        _oriBeneficiaryName2 = copy._oriBeneficiaryName2
        _curBeneficiaryName3 = copy._curBeneficiaryName3
        _oldBeneficiaryName3 = copy._oldBeneficiaryName3
        _oriBeneficiaryName3 = copy._oriBeneficiaryName3
        _curBeneficiaryName4 = copy._curBeneficiaryName4
        _oldBeneficiaryName4 = copy._oldBeneficiaryName4
        _oriBeneficiaryName4 = copy._oriBeneficiaryName4
        _curBeneficiaryMsg1 = copy._curBeneficiaryMsg1
        _oldBeneficiaryMsg1 = copy._oldBeneficiaryMsg1
        _oriBeneficiaryMsg1 = copy._oriBeneficiaryMsg1
        _curBeneficiaryMsg2 = copy._curBeneficiaryMsg2
        _oldBeneficiaryMsg2 = copy._oldBeneficiaryMsg2
        _oriBeneficiaryMsg2 = copy._oriBeneficiaryMsg2
        _curBeneficiaryMsg3 = copy._curBeneficiaryMsg3
        _oldBeneficiaryMsg3 = copy._oldBeneficiaryMsg3
        _oriBeneficiaryMsg3 = copy._oriBeneficiaryMsg3
        _curBeneficiaryMsg4 = copy._curBeneficiaryMsg4
        _oldBeneficiaryMsg4 = copy._oldBeneficiaryMsg4
        _oriBeneficiaryMsg4 = copy._oriBeneficiaryMsg4
        _curBeneficiaryRemitPurpose = copy._curBeneficiaryRemitPurpose
        _oldBeneficiaryRemitPurpose = copy._oldBeneficiaryRemitPurpose
        _oriBeneficiaryRemitPurpose = copy._oriBeneficiaryRemitPurpose
        _curBeneficiaryRemitInfo1 = copy._curBeneficiaryRemitInfo1
        _oldBeneficiaryRemitInfo1 = copy._oldBeneficiaryRemitInfo1
        _oriBeneficiaryRemitInfo1 = copy._oriBeneficiaryRemitInfo1
        _curBeneficiaryRemitInfo2 = copy._curBeneficiaryRemitInfo2
        _oldBeneficiaryRemitInfo2 = copy._oldBeneficiaryRemitInfo2
        _oriBeneficiaryRemitInfo2 = copy._oriBeneficiaryRemitInfo2
        _curBeneficiaryRemitInfo3 = copy._curBeneficiaryRemitInfo3
        _oldBeneficiaryRemitInfo3 = copy._oldBeneficiaryRemitInfo3
        _oriBeneficiaryRemitInfo3 = copy._oriBeneficiaryRemitInfo3
        _curBankCharges = copy._curBankCharges
        _oldBankCharges = copy._oldBankCharges
        _oriBankCharges = copy._oriBankCharges
        _curChargesAccNoAndName = copy._curChargesAccNoAndName
        _oldChargesAccNoAndName = copy._oldChargesAccNoAndName
        _oriChargesAccNoAndName = copy._oriChargesAccNoAndName
        _curChargesAcc = copy._curChargesAcc
        _oldChargesAcc = copy._oldChargesAcc
        _oriChargesAcc = copy._oriChargesAcc
        _curChargesAccName1 = copy._curChargesAccName1
        _oldChargesAccName1 = copy._oldChargesAccName1
        _oriChargesAccName1 = copy._oriChargesAccName1
        _curChargesAccName2 = copy._curChargesAccName2
        _oldChargesAccName2 = copy._oldChargesAccName2
        _oriChargesAccName2 = copy._oriChargesAccName2
        _curChargesAccName3 = copy._curChargesAccName3
        _oldChargesAccName3 = copy._oldChargesAccName3
        _oriChargesAccName3 = copy._oriChargesAccName3
        _curChargesAccName4 = copy._curChargesAccName4
        _oldChargesAccName4 = copy._oldChargesAccName4
        ' Clone raises no notification and calls no Validate. Callers that need current rule
        ' results must validate afterwards.
        _oriChargesAccName4 = copy._oriChargesAccName4
    End Sub

    ''' <summary>
    ''' Copies another transaction's state into this one through Clone. Unlike LoadFromFile, no
    ''' Validate call follows the copy.
    ''' </summary>
    Public Sub CopyTransactionDetail(ByVal objTransDet As GCMSMTTransactionDetail)
        ' Passing Nothing ends in an exception no later than the first field copy in Clone, which
        ' dereferences it.
        Clone(objTransDet)
    End Sub
    ''' <summary>
    ''' Clears only the dirty flag. The _ori baseline and the _old snapshot are left as they are.
    ''' </summary>
    Public Sub UnmarkDirty()
        ' Writes the inherited flag directly. No notification is raised and no rule runs.
        _isDirty = False
    End Sub

#End Region

#Region " Validation "
    ''' <summary>
    ''' Re-raises the notification for every property whose rules read the property that just
    ''' changed, so those rules are checked again. The calls go back through this same override, so
    ''' they chain. A SettlementAccNoAndName change raises Currency. Currency raises RemitAmount and
    ''' ExchangeMethod, and ExchangeMethod raises ContractNo. The same SettlementAccNoAndName change
    ''' also raises BankCharges, which raises ChargesAccNoAndName. The chain has no cycle. An edge
    ''' that leads back to an earlier name would recurse without end.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal propertyName As String)
        ' The base handling for the changed property itself runs before any dependent property is
        ' re-raised.
        MyBase.OnPropertyChanged(propertyName)

        ' A single SettlementAccNoAndName change reaches the base handling seven times, in this
        ' order: SettlementAccNoAndName, Currency, RemitAmount, ExchangeMethod, ContractNo,
        ' BankCharges, ChargesAccNoAndName. The chain is followed depth first.
        If propertyName = "SettlementAccNoAndName" Then
            ' A settlement account change re-checks Currency and everything that hangs off it. It
            ' also re-checks BankCharges, so the charge-account rules run again.
            OnPropertyChanged("Currency")
            ' This runs only after the whole Currency branch, down to ContractNo, has finished.
            OnPropertyChanged("BankCharges")
        ElseIf propertyName = "Currency" Then
            ' E04000350 takes the allowed decimal places from Currency. E04000360 and E04000370
            ' compare Currency with SettlementAccCurrency.
            OnPropertyChanged("RemitAmount")
            ' RemitAmount is raised before ExchangeMethod. Its rules therefore run before the
            ' exchange method and contract number rules.
            OnPropertyChanged("ExchangeMethod")
        ElseIf propertyName = "ExchangeMethod" Then
            ' E04000380, E04000390 and E04000400 on ContractNo all read ExchangeMethod.
            OnPropertyChanged("ContractNo")
        ElseIf propertyName = "BankCharges" Then
            ' E04000470 and E04000480 on ChargesAccNoAndName both read BankCharges.
            OnPropertyChanged("ChargesAccNoAndName")
        ElseIf propertyName = "SettlementAccCurrency" Then
            ' The settlement currency is the other side of the currency comparison in E04000360
            ' and E04000370.
            OnPropertyChanged("ExchangeMethod")
        ElseIf propertyName = "SettlementAccNo" OrElse propertyName = "ChargesAcc" Then
            ' E04000480 on ChargesAccNoAndName compares these two account numbers.
            OnPropertyChanged("ChargesAccNoAndName")
        End If

    End Sub

    ''' <summary>
    ''' Several rules can share one property. The custom rules on any one property exclude each
    ''' other, so at most one of them fails for a given value. Most of them skip empty values.
    ''' E04000370, E04000400, E04000410 and E04000430 are the ones that fail on an empty value.
    ''' </summary>
    Protected Overrides Sub Initialize()
        '    Validation rules
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("SettlementAccNoAndName", "Settlement Acc. No/Name"))
        ' ValueDate ends up with three rules: StringRequired, the format rule and the date window
        ' rule. An empty value can fail only the required one.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("ValueDate", "Value Date"))
        ' CustomerReference has only the required rule.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("CustomerReference", "Customer Reference"))
        ' SectorSelection has only the required rule.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("SectorSelection", "Sector Selection"))
        ' When Currency is empty, E04000360 and E04000370 both skip their checks. ExchangeMethod
        ' is then not constrained.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("Currency", "Currency"))
        ' RemitAmount gets four rules in all. Examples: "" fails only StringRequired, "abc" only
        ' E04000330, "-5" only E04000340, and "1.234" under a two-place currency only E04000350.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("RemitAmount", "Remittance Amount"))
        ' Only the first name line is registered. Its message uses the friendly name without a
        ' line number.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
          New ValidationArgs("BeneficiaryName1", "Beneficiary Name"))
        ' When BankCharges is empty, neither charge-account rule applies, whatever the charges
        ' fields hold.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, _
            New ValidationArgs("BankCharges", "Bank Charges"))

        ' The format rule is registered before the range rule, and the range rule only looks at
        ' values that pass the format.
        ValidationEngine.AddValidationRule(AddressOf E04000270, _
            New ValidationArgs("ValueDate", "Value Date"))
        ' E04000280 checks the same pattern again before parsing, so it does not depend on
        ' E04000270 having run first.
        ValidationEngine.AddValidationRule(AddressOf E04000280, _
            New ValidationArgs("ValueDate", "Value Date"))
        ' The three RemitAmount rules split non-empty input into non-numeric, numeric but not
        ' above zero, and positive, so only one of their messages can apply.
        ValidationEngine.AddValidationRule(AddressOf E04000330, _
            New ValidationArgs("RemitAmount", "Remit Amount"))
        ' E04000340 re-tests IsNumeric itself, so it does not rely on E04000330 passing first.
        ValidationEngine.AddValidationRule(AddressOf E04000340, _
            New ValidationArgs("RemitAmount", "Remit Amount"))
        ' E04000350 acts only on positive numeric values, after the other two RemitAmount rules
        ' have had their say on the rest.
        ValidationEngine.AddValidationRule(AddressOf E04000350, _
            New ValidationArgs("RemitAmount", "Remit Amount"))
        ' The exchange method must be empty when the two currencies match and is required when
        ' they differ. If either currency is empty, neither rule applies.
        ValidationEngine.AddValidationRule(AddressOf E04000360, _
            New ValidationArgs("ExchangeMethod", "Exchange Method"))
        ' Together with E04000360, this covers both outcomes of the currency comparison once both
        ' currencies are known.
        ValidationEngine.AddValidationRule(AddressOf E04000370, _
            New ValidationArgs("ExchangeMethod", "Exchange Method"))
        ' The contract number is forbidden with no exchange method or with SPOT, and required with
        ' CONT.
        ValidationEngine.AddValidationRule(AddressOf E04000380, _
            New ValidationArgs("ContractNo", "Contract No"))
        ' Example: "spot" with contract "X1" fails here. An empty method with "X1" fails E04000380
        ' instead, and ToUpper makes the letter case irrelevant.
        ValidationEngine.AddValidationRule(AddressOf E04000390, _
            New ValidationArgs("ContractNo", "Contract No"))
        ' Example: "Cont" with an empty contract fails E04000400. Any method other than SPOT or
        ' CONT accepts both an empty and a filled contract number.
        ValidationEngine.AddValidationRule(AddressOf E04000400, _
            New ValidationArgs("ContractNo", "Contract No"))
        ' The bank rules are attached to the bank name property, while their conditions come from
        ' the option flags. A change to a flag alone does not re-raise IntermediaryBank or
        ' BeneficiaryBank.
        ValidationEngine.AddValidationRule(AddressOf E04000410, _
            New ValidationArgs("IntermediaryBank", "Intermediary Bank/Branch/Address"))
        ' E04000420 reads only OptionA. With OptionC alone the length is free.
        ValidationEngine.AddValidationRule(AddressOf E04000420, _
            New ValidationArgs("IntermediaryBank", "Intermediary Bank/Branch/Address"))
        ' The beneficiary pair mirrors the intermediary pair, reading the beneficiary flags
        ' instead.
        ValidationEngine.AddValidationRule(AddressOf E04000430, _
            New ValidationArgs("BeneficiaryBank", "Beneficiary Bank/Branch/Address"))
        ' Same 8-or-11 length test as E04000420, applied to the beneficiary bank value.
        ValidationEngine.AddValidationRule(AddressOf E04000440, _
            New ValidationArgs("BeneficiaryBank", "Beneficiary Bank/Branch/Address"))
        ' Both charge rules report on the combined charges text, although E04000480 compares the
        ' separate account numbers.
        ValidationEngine.AddValidationRule(AddressOf E04000470, _
            New ValidationArgs("ChargesAccNoAndName", "Charges Acc/Name"))
        ' E04000470 and E04000480 split non-empty BankCharges into BEN and anything else, so at
        ' most one of them can fail.
        ValidationEngine.AddValidationRule(AddressOf E04000480, _
            New ValidationArgs("ChargesAccNoAndName", "Charges Acc/Name"))

        ' Runs validation once, right after registration, while every field is still Nothing or
        ' False.
        ValidationEngine.Validate()
    End Sub

    ''' <summary>
    ''' Every rule reads its property by name through CallByName and returns False with
    ''' e.Description set to the resource text whose key is the rule's own name. The property name
    ''' given in Initialize must match a public property of target. Otherwise CallByName throws, and
    ''' like any other exception inside a rule this makes the rule pass.
    ''' </summary>
    Public Function E04000270(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' Every rule has the same shape. It returns True unless a specific failure condition is
        ' met, and any exception also returns True.
        Try
            ' CallByName returns Object, and the assignment converts it to String. A Nothing
            ' result stays Nothing and counts as empty in the check below.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Only a non-empty value is checked. An empty one is left to the StringRequired rule
            ' on the same property.
            If Not IsNothingOrEmptyString(propValue) Then
                ' The pattern is two-digit year, month and day with no separators. IsDateDataType
                ' decides what counts as a valid date.
                If IsDateDataType(propValue, "yyMMdd", False) = False Then
                    ' GetFriendlyPropertyName gives the display name registered in Initialize,
                    ' "Value Date" here. It is the single format argument for the resource text.
                    e.Description = String.Format(MsgReader.GetString("E04000270"), _
                                                              ValidationArgs.GetFriendlyPropertyName(e))
                    ' Returning False with e.Description set is how a rule reports failure. The
                    ' same pattern is used in every rule below.
                    Return False

                End If
            End If
        Catch ex As Exception
            ' The exception is swallowed without any message, so a rule that throws looks the same
            ' as a rule that passes.
            Return True
        End Try
        ' Reached for an empty value and for a value that IsDateDataType accepts.
        Return True
    End Function

    ''' <summary>
    ''' Accepts value dates from today through 20 days after today, with both ends included, which
    ''' gives 21 allowed days. Counting today as day 0, day 20 passes, while day 21 or any earlier
    ''' day fails. "Today" is the local machine date, read each time the rule runs, so a stored
    ''' value can start failing on a later day without being edited.
    ''' </summary>
    Public Function E04000280(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' The whole rule, message lookup included, sits inside the Try. A missing resource text
        ' therefore also ends in a pass.
        Try
            ' ret starts as True, so empty and badly formatted values fall through untouched and
            ' pass this rule.
            Dim ret As Boolean = True
            ' The value is read through target, the object the engine validates, like the other
            ' single-field rules.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' AndAlso makes sure ParseExact only sees a value that has already passed the format
            ' check in IsDateDataType, so a badly formed date is reported once, by E04000270.
            If Not IsNothingOrEmptyString(propValue) AndAlso IsDateDataType(propValue, "yyMMdd", False) = True Then
                ' Parsing with the invariant culture keeps the pattern independent of the user's
                ' regional settings. That culture's calendar decides which century a two-digit
                ' year falls in.
                Dim invariantCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' With the pattern already checked, ParseExact can still throw for a string
                ' IsDateDataType accepts but ParseExact rejects. The catch then passes the rule.
                Dim chkDate As Date = DateTime.ParseExact(propValue, "yyMMdd", invariantCulture)

                ' ParseExact yields midnight, the same time of day as DateTime.Now.Date, so the
                ' comparison is by calendar day.
                If chkDate >= DateTime.Now.Date _
                    AndAlso chkDate <= DateTime.Now.Date.AddDays(20) Then

                Else
                    ' The empty Then branch leaves ret True for dates inside the window. Only
                    ' dates outside it reach this assignment.
                    ret = False
                End If
            End If

            ' Only a well-formed date outside the window sets the message. Empty and badly
            ' formatted values keep ret True and leave e.Description alone.
            If ret = False Then
                e.Description = String.Format(MsgReader.GetString("E04000280"), _
                                                       ValidationArgs.GetFriendlyPropertyName(e))
            End If
            ' A single exit returns the result for both the in-window and the out-of-window case.
            Return ret

        Catch ex As Exception
            ' Also reached if the machine clock gives a date near DateTime.MaxValue, where
            ' AddDays(20) would overflow.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Fails a non-empty amount that IsNumeric rejects. IsNumeric follows the current culture.
    ''' E04000340 and E04000350 only act on values that pass here.
    ''' </summary>
    Public Function E04000330(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' This rule catches the one case the other RemitAmount rules skip: text that is not a
        ' number at all.
        Try
            ' The value is taken from target by property name, so the rule could be attached to
            ' any string property.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' And evaluates both sides even for an empty value. That is harmless, because
            ' IsNumeric returns False for Nothing and the first operand then decides.
            If (Not IsNothingOrEmptyString(propValue)) And (Not IsNumeric(propValue)) Then
                e.Description = String.Format(MsgReader.GetString("E04000330"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Examples: "12a" or "one" fails here. A blank value is left to StringRequired.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        ' Reached for blank input and for anything IsNumeric accepts, which the next two rules
        ' then examine.
        Return True
    End Function

    ''' <summary>
    ''' Fails zero and negative amounts such as "0", "0.00" or "-5". If IsNumeric accepts a value
    ''' that Double.Parse cannot read, the parse throws and the rule passes.
    ''' </summary>
    Public Function E04000340(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' Works only on values IsNumeric already accepts, so its message never repeats
        ' E04000330's.
        Try
            ' The same by-name read as the other RemitAmount rules, so all three see the same
            ' text.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' AndAlso stops before Double.Parse for blank or non-numeric text. Double.Parse uses
            ' the current culture, as IsNumeric does. Where the decimal separator is a point,
            ' "0.01" passes here and goes on to E04000350.
            If Not IsNothingOrEmptyString(propValue) AndAlso IsNumeric(propValue) AndAlso Double.Parse(propValue) <= 0 Then
                e.Description = String.Format(MsgReader.GetString("E04000340"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Example: "-0.5" parses to a negative number and fails. "0" fails because the
                ' test is less than or equal to zero.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        ' A positive amount reaches this line and is left to E04000350 for its precision check.
        Return True
    End Function

    ''' <summary>
    ''' Checks the written precision of a positive amount. The decimal part may not be longer than
    ''' the value GetCurrencyDecimalPoint gives for Currency, and the part before the point must be
    ''' shorter than 15 characters. Empty, non-numeric and non-positive values are left to the other
    ''' RemitAmount rules.
    ''' </summary>
    Public Function E04000350(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            ' ret collects the three checks below. Any one of them can set it to False, and the
            ' last to run does not reset it.
            Dim ret As Boolean = True
            ' The amount is read from target, but the currency is read from this object. The two
            ' agree when the engine validates this same instance.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            If Not IsNothingOrEmptyString(propValue) AndAlso IsNumeric(propValue) AndAlso Double.Parse(propValue) > 0 Then

                ' Reads this object's Currency property directly, not through target.
                Dim lowestUnit As Short = GetCurrencyDecimalPoint(Currency)
                ' Stays 0 when the text has no point, so an integer amount always passes the
                ' decimal places check.
                Dim decimalPlace As Short = 0
                ' Without a decimal point the whole string counts as the integer part, untrimmed,
                ' so any spaces count too.
                Dim unitFIrstRemitAmt As Short = CType(propValue.Length, Short)
                ' The split assumes "." is the decimal separator, and only the first two pieces
                ' are looked at.
                If propValue.Contains(".") Then
                    ' Example: "1234.56" splits into "1234" and "56", giving an integer part of 4
                    ' and a decimal part of 2. "100." splits into "100" and an empty piece, giving
                    ' 3 and 0.
                    Dim remitArray() As String = propValue.Split("."c)
                    ' Trim is applied here but not in the no-point case. " 12.5" counts 2 integer
                    ' characters, while " 125" counts 4.
                    unitFIrstRemitAmt = CType(remitArray(0).Trim.Length, Short)
                    ' A point is always followed by a second piece, even an empty one, so this
                    ' index is always present once Contains has found a point.
                    decimalPlace = CType(remitArray(1).Trim.Length, Short)
                End If
                ' With zero decimal places any point fails, even a trailing one as in "100.".
                If lowestUnit = 0 AndAlso propValue.Contains(".") Then
                    ' This catches the trailing-point case that the places check misses. "100."
                    ' has 0 decimal places, which is not above 0.
                    ret = False
                End If
                ' With 2 places, "10.5" and "10.50" pass, while "10.505" fails because it has 3
                ' places. Places are counted as typed, so trailing zeros count.
                If decimalPlace > lowestUnit Then
                    ' Example with 2 places allowed: "1234.5" (1 place) passes, "1234.567" (3
                    ' places) fails.
                    ret = False
                End If
                ' The integer part may be at most 14 characters long, so "12345678901234.5" passes
                ' and a 15-character integer part fails. A sign or grouping characters count
                ' toward the 14.
                If Not unitFIrstRemitAmt < 15 Then
                    ' Example: "12345678901234" has 14 characters and passes. "123456789012345"
                    ' has 15 and fails, whether or not decimals follow.
                    ret = False
                End If
            End If

            ' The message is set once, however many of the three checks failed.
            If ret = False Then
                e.Description = String.Format(MsgReader.GetString("E04000350"), _
                                                      ValidationArgs.GetFriendlyPropertyName(e))
            End If

            ' Reached after all three checks. None of them returns early.
            Return ret
        Catch ex As Exception
            ' Unlike the other rules, an exception here shows a message box before the rule
            ' passes.
            MessageBox.Show("errror")
            ' Any exception here is absorbed the same way, including one from
            ' GetCurrencyDecimalPoint or from the Short conversions. e.Description is left as it
            ' was.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Fails when an exchange method is given although the remittance currency and the settlement
    ''' account currency are the same exact string. If either currency is empty the rule does not
    ''' apply.
    ''' </summary>
    Public Function E04000360(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' This rule reads Currency and SettlementAccCurrency from this object, not from target. It
        ' re-runs when either currency changes through the OnPropertyChanged chain.
        Try
            ' propValue is the exchange method. A blank method always passes this rule.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Example: Currency "USD", SettlementAccCurrency "USD" and method "SPOT" fail. With
            ' SettlementAccCurrency blank, the same method passes, because the rule does not
            ' apply.
            If (Not IsNothingOrEmptyString(propValue)) AndAlso (Not IsNothingOrEmptyString(Currency)) AndAlso _
            (Not IsNothingOrEmptyString(SettlementAccCurrency)) AndAlso (Currency = SettlementAccCurrency) Then
                e.Description = String.Format(MsgReader.GetString("E04000360"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Only a non-empty method with two equal, non-empty currencies reaches this line.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        ' Also reached when the currencies differ. That case belongs to E04000370.
        Return True
    End Function

    ''' <summary>
    ''' Fails when no exchange method is given while both currencies are known and differ. This is
    ''' the counterpart of E04000360, so at most one of the two can fail for a given value.
    ''' </summary>
    Public Function E04000370(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' The mirror of E04000360. It reads the same two currencies from this object and fails on
        ' a blank method instead of a filled one.
        Try
            ' propValue is the exchange method. A filled method always passes this rule.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Example: Currency "USD" and SettlementAccCurrency "EUR" with a blank method fail.
            ' Setting any method, such as "SPOT", clears it.
            If (IsNothingOrEmptyString(propValue)) AndAlso (Not IsNothingOrEmptyString(Currency)) AndAlso _
           (Not IsNothingOrEmptyString(SettlementAccCurrency)) AndAlso (Currency <> SettlementAccCurrency) Then
                e.Description = String.Format(MsgReader.GetString("E04000370"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Only a blank method with two non-empty, differing currencies reaches this line.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        ' Also reached when either currency is blank, which leaves the method unconstrained by
        ' both currency rules.
        Return True
    End Function

    ''' <summary>
    ''' A contract number is not allowed while the exchange method is empty.
    ''' </summary>
    Public Function E04000380(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' This rule is attached to ContractNo but reads ExchangeMethod from this object. The
        ' Currency and ExchangeMethod branches of OnPropertyChanged re-raise ContractNo so that it
        ' is checked again.
        Try
            ' propValue is the contract number. A blank contract always passes here.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Example: ExchangeMethod blank and ContractNo "X1" fail. With a method set, this rule
            ' passes and E04000390 or E04000400 takes over.
            If (IsNothingOrEmptyString(ExchangeMethod)) AndAlso Not IsNothingOrEmptyString(propValue) Then
                e.Description = String.Format(MsgReader.GetString("E04000380"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' SPOT, in any letter case, forbids a contract number.
    ''' </summary>
    Public Function E04000390(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            ' propValue is the contract number. The method is read from this object, as in
            ' E04000380.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' When ExchangeMethod is Nothing, ToUpper throws and the catch lets the rule pass.
            ' E04000380 covers that case.
            If ExchangeMethod.ToUpper = "SPOT" AndAlso (Not IsNothingOrEmptyString(propValue)) Then
                ' Reached only for a SPOT method with a non-empty contract. Example: "Spot" with
                ' "X1".
                e.Description = String.Format(MsgReader.GetString("E04000390"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' A blank contract under SPOT returns True below.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' CONT, in any letter case, requires a contract number. Any other exchange method puts no
    ''' constraint on the contract number here.
    ''' </summary>
    Public Function E04000400(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            ' propValue is the contract number. Only its emptiness is tested.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' When ExchangeMethod is Nothing, ToUpper throws and the rule passes, the same as in
            ' E04000390.
            If ExchangeMethod.ToUpper = "CONT" AndAlso IsNothingOrEmptyString(propValue) Then
                ' Reached only when the method is CONT in any letter case and the contract is
                ' blank.
                e.Description = String.Format(MsgReader.GetString("E04000400"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        ' A filled contract under CONT passes. Any method other than CONT is not judged here.
        Return True
    End Function

    ''' <summary>
    ''' Option A or option C makes the intermediary bank required. Option D alone does not.
    ''' </summary>
    Public Function E04000410(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' The flags are read from this object, and IntermediaryBank is re-read from target.
        Try
            ' propValue is the intermediary bank value. Any non-empty text satisfies this rule,
            ' whatever its length.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Or on two Booleans is a logical or. Both are plain property reads, so evaluating
            ' both has no side effect. Example: A clear and C set, with an empty bank, fail.
            If (IntermediaryBankOptionA Or IntermediaryBankOptionC) AndAlso IsNothingOrEmptyString(propValue) Then
                e.Description = String.Format(MsgReader.GetString("E04000410"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' With both A and C clear, the bank may stay empty and this line is never reached.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' With option A set, a non-empty intermediary bank value must have the length of a SWIFT BIC.
    ''' </summary>
    Public Function E04000420(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            ' ret starts True, so the rule passes unless the length test below fails.
            Dim ret As Boolean = True
            ' propValue is the intermediary bank value, compared by its raw length.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' This applies to option A only. With option C any non-empty value passes.
            If IntermediaryBankOptionA AndAlso (Not IsNothingOrEmptyString(propValue)) Then
                ' Not binds looser than =, so this reads "the length is neither 8 nor 11". Only 8
                ' or 11 characters pass, the two lengths of a SWIFT BIC. The length is taken
                ' untrimmed, so surrounding spaces count.
                If Not propValue.Length = 8 And Not propValue.Length = 11 Then
                    ' Example: "ABCD1234XYZ" has 11 characters and passes. "ABCD123456" has 10
                    ' characters and reaches this line.
                    ret = False
                End If
            End If
            ' The message is set only after the length test fails, so an empty value, left to
            ' E04000410, gets no message here.
            If ret = False Then
                e.Description = String.Format(MsgReader.GetString("E04000420"), _
                                                  ValidationArgs.GetFriendlyPropertyName(e))
            End If
            ' True is returned when OptionA is clear, when the value is empty, or when the length
            ' is 8 or 11.
            Return ret
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Option A or option C makes the beneficiary bank required. Option D alone does not.
    ''' </summary>
    Public Function E04000430(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' The same shape as E04000410, reading the beneficiary flags from this object.
        Try
            ' propValue is the beneficiary bank value.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Example: BeneficiaryBankOptionA set and an empty bank fail. With only
            ' BeneficiaryBankOptionD set, the empty bank passes.
            If (BeneficiaryBankOptionA Or BeneficiaryBankOptionC) AndAlso IsNothingOrEmptyString(propValue) Then
                e.Description = String.Format(MsgReader.GetString("E04000430"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Only reached when at least one of the A and C flags is set and the bank is
                ' blank.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' With option A set, a non-empty beneficiary bank value must be 8 or 11 characters long.
    ''' </summary>
    Public Function E04000440(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Try
            ' ret starts True. Only a non-empty bank with OptionA set and a wrong length changes
            ' it.
            Dim ret As Boolean = True
            ' propValue is the beneficiary bank value, measured with its spaces.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' Example: OptionA set and "ABCDEFGH" pass, while " ABCDEFGH" with a leading space has
            ' 9 characters and fails below.
            If BeneficiaryBankOptionA AndAlso (Not IsNothingOrEmptyString(propValue)) Then
                ' As in E04000420, this reads "the length is neither 8 nor 11". The length is
                ' taken untrimmed.
                If Not propValue.Length = 8 And Not propValue.Length = 11 Then
                    ' Lengths 8 and 11 both skip this assignment. Every other length of a
                    ' non-empty value fails.
                    ret = False
                End If
            End If

            ' The message is set once, after the length check.
            If ret = False Then
                e.Description = String.Format(MsgReader.GetString("E04000440"), _
                                              ValidationArgs.GetFriendlyPropertyName(e))
            End If
            ' A clear OptionA always yields True here, whatever the bank value holds.
            Return ret
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' When BankCharges is BEN, in any letter case, no charges account may be given.
    ''' </summary>
    Public Function E04000470(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' BankCharges is read from this object. Its notification re-raises ChargesAccNoAndName, so
        ' this rule follows every change to the charges option.
        Try
            ' propValue is the combined charges account text, the only one of the three charges
            ' values this rule tests.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' BankCharges is tested for emptiness first, so a Nothing value never reaches ToUpper.
            If Not IsNothingOrEmptyString(BankCharges) AndAlso BankCharges.ToUpper = "BEN" AndAlso Not IsNothingOrEmptyString(propValue) Then
                ' Example: BankCharges "Ben" and ChargesAccNoAndName "123 NAME" fail. Clearing the
                ' charges text, or picking another option, clears it.
                e.Description = String.Format(MsgReader.GetString("E04000470"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Under BEN a blank charges text passes. Under any other option this rule passes
                ' and E04000480 applies.
                Return False

            End If
        Catch ex As Exception
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' For any other non-empty charge option, the charges account must differ from the settlement
    ''' account.
    ''' </summary>
    Public Function E04000480(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        ' Reads BankCharges, SettlementAccNo and ChargesAcc from this object. Each of those three
        ' has a notification path that re-raises ChargesAccNoAndName.
        Try
            ' propValue is read but not used in the condition below. The result depends only on
            ' the three values read from this object.
            Dim propValue As String = CallByName(target, e.PropertyName, CallType.Get)
            ' The comparison uses the separate number fields, not the combined number-and-name
            ' text the rule is attached to. It is an exact string comparison, and if either number
            ' is empty the rule passes.
            If (Not IsNothingOrEmptyString(BankCharges)) AndAlso (Not BankCharges.ToUpper = "BEN") AndAlso _
                (Not IsNothingOrEmptyString(SettlementAccNo)) AndAlso _
                (Not IsNothingOrEmptyString(ChargesAcc)) AndAlso SettlementAccNo = ChargesAcc Then
                ' The failure is reported on ChargesAccNoAndName even when that combined text is
                ' blank, since only the separate numbers were compared.
                e.Description = String.Format(MsgReader.GetString("E04000480"), _
                                                          ValidationArgs.GetFriendlyPropertyName(e))
                ' Reached only for a non-BEN option with two equal, non-empty account numbers.
                Return False

            End If
        Catch ex As Exception
            ' As in every rule, an exception inside the check counts as a pass.
            Return True
        End Try
        ' Different account numbers, a BEN option or any blank input among the three all end here.
        Return True
    End Function

#End Region

End Class
