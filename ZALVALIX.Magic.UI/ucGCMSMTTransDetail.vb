' Declares the designer half of a Windows Forms user control derived from ucGCMSMTBase. It holds
' the controls for the beneficiary bank options, the beneficiary account, name, message and
' remittance lines, bank charges, settlement account and bank details, charges account details and
' master codes. The constructor runs InitializeComponent so the controls exist before the control
' is used. Dispose releases the designer component container before handing off to the base class.
Imports System.Resources.ResourceManager
Imports System.IO.File
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.GCMS_MT
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.FileFormat

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucGCMSMTTransDetail
    Inherits ucGCMSMTBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets methods in this class attach to their events through
    ''' Handles clauses, and each field stays Nothing until it is assigned.
    ''' </summary>
    Friend WithEvents BeneficiaryBankOptionCRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BeneficiaryBankOptionARadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BeneficiaryAccNoAndNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents BeneficiaryAccNoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryMsg1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryName4TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryName3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryName2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryName1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryMsg4TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryMsg3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryMsg2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents OthersDetGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BankChargesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents BeneficiaryRemitInfo3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryRemitInfo2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryRemitInfo1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryRemitPurposeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ChargesAccNoAndNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PBankChargesDTBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' The settlement and charges fields ending in ValueLabel are TextBox controls, not Label
    ''' controls, despite their names.
    ''' </summary>
    Friend WithEvents SettlementAccNoValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementAccName1ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementAccName2ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementAccName3ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementAccName4ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementBankValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementBranchValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementBankAddress1ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents SettlementBankAddress2ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents ChargesAccValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents ChargesAccName1ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents ChargesAccName3ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents ChargesAccName2ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents ChargesAccName4ValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents IntermediaryBankMasterCodeValueLabel As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryBankMasterCodeValueLabel As System.Windows.Forms.TextBox

    Private objMaster As GCMSMTMaster
    ''' <summary>
    ''' A class-level Dim is Private by default, so msgReader can be seen only inside this class, as
    ''' objMaster can.
    ''' </summary>
    Dim msgReader As System.Resources.ResourceManager

    ''' <summary>
    ''' InitializeComponent must run first in the constructor, so any setup added here should come
    ''' after that call, when the child controls already exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only when disposing is True, meaning an explicit Dispose call
        ' rather than finalization, and a Nothing container is skipped.
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        ' The base class dispose runs in every case, whether or not the container existed.
        MyBase.Dispose(disposing)
    End Sub

End Class
