Partial Class ucGCMSMTTransDetail
    Inherits ZALVALIX.Magic.UI.ucGCMSMTBase

    Friend WithEvents TransDetailPanel As System.Windows.Forms.Panel
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GCMSMTMasterBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PCurrencyDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PExchangeMethodArrBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PSectorSelectionArrBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PTransactionTemplateDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PSettlementDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PBeneficiaryBankDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PBeneficiaryCustDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TransDetailError As ZALVALIX.MAGIC.Common.ErrorProviderFixed
    Friend WithEvents PChargesAccountDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents PIntermediaryDTBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ButtonGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnPanel As System.Windows.Forms.Panel
    Friend WithEvents GCMSMTTransactionDetailBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents SettlementDetGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SettlementAccNoAndNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TemplateIDComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemittanceDetGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CustomerReferenceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ValueDateInfoLabel As System.Windows.Forms.Label
    Friend WithEvents ValueDateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ExchangeMethodComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemitAmountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CurrencyComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SectorSelectionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ContractNoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntermediaryDetGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents IntermediaryBankAndBranchComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents IntermediaryBankAddress2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntermediaryBankAddress1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntermediaryBranchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntermediaryBankTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntermediaryOptionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents IntermediaryBankOptionDRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents IntermediaryBankOptionCRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents IntermediaryBankOptionARadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BeneficiaryDetGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BeneficiaryBankTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryBankAndBranchComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents BeneficiaryOptionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BeneficiaryBankAddress2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryBankAddress1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryBranchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeneficiaryBankOptionDRadioButton As System.Windows.Forms.RadioButton

End Class
