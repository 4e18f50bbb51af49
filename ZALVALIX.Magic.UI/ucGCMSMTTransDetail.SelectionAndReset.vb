' Copies template, settlement-account and bank master data into the transaction detail that
' GCMSMTTransactionDetailBindingSource currently points at, and keeps the error marks and the
' enabled bank inputs in step with that detail. Each combo handler fetches DataRows from objMaster
' and copies their columns onto the detail's properties. For the intermediary and beneficiary
' banks it also picks option A, C or D, checks the matching radio button and enables or disables
' the related inputs. Error marks come from the detail's IDataErrorInfo: Control_Validated reads
' one field's message into TransDetailError, and ValidateAllControl runs it over every leaf
' control after bulk changes. The reset routines blank groups of related fields, and
' DisplayDetailError splits the detail's whole-object error into a headline and the remaining
' lines.
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Text
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.Magic.GCMS_MT

Partial Public Class ucGCMSMTTransDetail
    Inherits ucGCMSMTBase

    ''' <summary>
    ''' Applies the committed template to the current detail row. Nothing changes if no row is
    ''' current or the template lookup returns Nothing. Any exception goes to a message box, and the
    ''' properties already assigned before the failure keep their new values, so the detail can be
    ''' left partly filled.
    ''' </summary>
    Private Sub cmbxTemplateID_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TemplateIDComboBox.SelectionChangeCommitted
        Try
            Dim objDetail As GCMSMTTransactionDetail = Me.GCMSMTTransactionDetailBindingSource.Current
            If Not objDetail Is Nothing Then
                Dim templateName As String = Nothing
                Dim templateRow As DataRow = Nothing
                Dim accNoRow As DataRow = Nothing

                Dim settlementAccNo As Integer = 0

                templateName = CStr(TemplateIDComboBox.SelectedValue)
                templateRow = objMaster.GetTemplateRow(templateName)

                If Not templateRow Is Nothing Then
                    ' A database null in any column read with CStr in this block raises
                    ' InvalidCastException, which stops the copy and is reported by the final
                    ' Catch.
                    objDetail.TemplateID = CStr(templateRow("TemplateID"))

                    ' ValueDate is cleared on every template choice, so a date from an earlier
                    ' template or from manual entry does not carry over.
                    objDetail.ValueDate = Nothing
                    objDetail.SettlementAccNo = CStr(templateRow("SettlementAccNo"))

                    ' Display text, bank, branch, addresses and currency come from the settlement
                    ' master found by the template's account number. They do not come from the
                    ' template itself.
                    accNoRow = objMaster.GetSettlementRow(CStr(templateRow("SettlementAccNo")), "AccountNo")
                    If Not accNoRow Is Nothing Then
                        objDetail.SettlementAccNoAndName = CStr(accNoRow("AccountNoAndName"))
                        objDetail.SettlementBank = CStr(accNoRow("Bank"))
                        objDetail.SettlementBranch = CStr(accNoRow("Branch"))
                        objDetail.SettlementBankAddress1 = CStr(accNoRow("BankAddress1"))
                        objDetail.SettlementBankAddress2 = CStr(accNoRow("BankAddress2"))
                        objDetail.SettlementAccCurrency = CStr(accNoRow("CurrencyCode"))
                    Else
                        ' When the account is not in the master, only these six display fields are
                        ' blanked. SettlementAccNo keeps the template value, and the name lines
                        ' below are still copied from the template.
                        objDetail.SettlementAccNoAndName = String.Empty
                        objDetail.SettlementBank = String.Empty
                        objDetail.SettlementBranch = String.Empty
                        objDetail.SettlementBankAddress1 = String.Empty
                        objDetail.SettlementBankAddress2 = String.Empty
                        objDetail.SettlementAccCurrency = String.Empty
                    End If

                    ' Unlike the settlement combo handler, which reads AccountName1 to 4 from the
                    ' account master, this handler takes the name lines from the template row.
                    objDetail.SettlementAccName1 = CStr(templateRow("SettlementAccName1"))
                    objDetail.SettlementAccName2 = CStr(templateRow("SettlementAccName2"))
                    objDetail.SettlementAccName3 = CStr(templateRow("SettlementAccName3"))
                    objDetail.SettlementAccName4 = CStr(templateRow("SettlementAccName4"))

                    objDetail.CustomerReference = CStr(templateRow("CustomerRef"))
                    objDetail.SectorSelection = CStr(templateRow("SectorSelection"))
                    objDetail.Currency = CStr(templateRow("Currency"))
                    objDetail.RemitAmount = CStr(templateRow("RemitAmount"))
                    objDetail.ExchangeMethod = CStr(templateRow("ExchangeMethod"))
                    objDetail.ContractNo = CStr(templateRow("ContractNo"))

                    If templateRow("IntermediaryBankOption") Is Nothing Then
                        'NOTHING
                    Else
                        ' The option value is compared late-bound against the container's option
                        ' constants. D copies the full bank, branch and two address lines and
                        ' leaves the inputs editable. C keeps only the NCC column and A keeps only
                        ' the SWIFTBIC column, and both blank and lock the rest.
                        If templateRow("IntermediaryBankOption") = ContainerForm.PTemplateOption_D Then
                            ' The three flags are assigned together in every branch, so exactly
                            ' one of them ends up True for the intermediary bank.
                            objDetail.IntermediaryBankOptionA = False
                            objDetail.IntermediaryBankOptionC = False
                            objDetail.IntermediaryBankOptionD = True
                            Me.IntermediaryBankOptionDRadioButton.Checked = True
                            objDetail.IntermediaryBank = CStr(templateRow("IntermediaryBank"))
                            objDetail.IntermediaryBranch = CStr(templateRow("IntermediaryBranch"))
                            objDetail.IntermediaryBankAddress1 = CStr(templateRow("IntermediaryBankAddress1"))
                            objDetail.IntermediaryBankAddress2 = CStr(templateRow("IntermediaryBankAddress2"))
                            Me.EnableIntermediaryBankFields()
                        ElseIf templateRow("IntermediaryBankOption") = ContainerForm.PTemplateOption_C Then
                            objDetail.IntermediaryBankOptionA = False
                            objDetail.IntermediaryBankOptionC = True
                            objDetail.IntermediaryBankOptionD = False
                            Me.IntermediaryBankOptionCRadioButton.Checked = True
                            objDetail.IntermediaryBank = CStr(templateRow("IntermediaryBankNCC"))
                            objDetail.IntermediaryBranch = String.Empty
                            objDetail.IntermediaryBankAddress1 = String.Empty
                            objDetail.IntermediaryBankAddress2 = String.Empty
                            Me.DisableIntermediaryBankFields()
                        ElseIf templateRow("IntermediaryBankOption") = ContainerForm.PTemplateOption_A Then
                            objDetail.IntermediaryBankOptionA = True
                            objDetail.IntermediaryBankOptionC = False
                            objDetail.IntermediaryBankOptionD = False
                            Me.IntermediaryBankOptionARadioButton.Checked = True
                            objDetail.IntermediaryBank = CStr(templateRow("IntermediaryBankSWIFTBIC"))
                            objDetail.IntermediaryBranch = String.Empty
                            objDetail.IntermediaryBankAddress1 = String.Empty
                            objDetail.IntermediaryBankAddress2 = String.Empty
                            Me.DisableIntermediaryBankFields()
                        Else
                            ' An unrecognised option falls back to the D layout, but with every
                            ' field blank, so the user can type the bank details by hand.
                            objDetail.IntermediaryBankOptionA = False
                            objDetail.IntermediaryBankOptionC = False
                            objDetail.IntermediaryBankOptionD = True
                            Me.IntermediaryBankOptionDRadioButton.Checked = True
                            objDetail.IntermediaryBank = String.Empty
                            objDetail.IntermediaryBranch = String.Empty
                            objDetail.IntermediaryBankAddress1 = String.Empty
                            objDetail.IntermediaryBankAddress2 = String.Empty
                            Me.EnableIntermediaryBankFields()
                        End If
                    End If
                    ' Set after the option, because checking a radio button above clears it.
                    accNoRow = objMaster.GetBankAndBranchRow(CStr(templateRow("IntermediaryBank")), CStr(templateRow("IntermediaryBranch")))
                    ' The lookup uses the template's raw bank and branch columns, not the NCC or
                    ' SWIFTBIC values used for options C and A. With no match there is no else
                    ' branch, so IntermediaryBankAndBranch keeps the value it had before.
                    If Not accNoRow Is Nothing Then
                        objDetail.IntermediaryBankAndBranch = CStr(accNoRow("BankAndBranchName"))
                    End If

                    ' The master code is copied whatever the option is, including when the option
                    ' column is Nothing.
                    objDetail.IntermediaryBankMasterCode = CStr(templateRow("IntermediaryBankMasterCode"))

                    objDetail.BeneficiaryBankMasterCode = CStr(templateRow("BeneficiaryBankMasterCode"))
                    If templateRow("BeneficiaryBankOption") Is Nothing Then
                        'NOTHING
                    Else
                        ' Same mapping as the intermediary block, including checking the matching
                        ' beneficiary radio button. DisableBankOptionsFields is the shown routine
                        ' that sets those buttons from the option flags.
                        If templateRow("BeneficiaryBankOption") = ContainerForm.PTemplateOption_D Then
                            objDetail.BeneficiaryBankOptionA = False
                            objDetail.BeneficiaryBankOptionC = False
                            objDetail.BeneficiaryBankOptionD = True
                            Me.BeneficiaryBankOptionDRadioButton.Checked = True
                            objDetail.BeneficiaryBank = CStr(templateRow("BeneficiaryBank"))
                            objDetail.BeneficiaryBranch = CStr(templateRow("BeneficiaryBranch"))
                            objDetail.BeneficiaryBankAddress1 = CStr(templateRow("BeneficiaryBankAddress1"))
                            objDetail.BeneficiaryBankAddress2 = CStr(templateRow("BeneficiaryBankAddress2"))
                            Me.EnableBeneficiaryBankFields()
                        ElseIf templateRow("BeneficiaryBankOption") = ContainerForm.PTemplateOption_C Then
                            objDetail.BeneficiaryBankOptionA = False
                            objDetail.BeneficiaryBankOptionC = True
                            objDetail.BeneficiaryBankOptionD = False
                            Me.BeneficiaryBankOptionCRadioButton.Checked = True
                            objDetail.BeneficiaryBank = CStr(templateRow("BeneficiaryBankNCC"))
                            objDetail.BeneficiaryBranch = String.Empty
                            objDetail.BeneficiaryBankAddress1 = String.Empty
                            objDetail.BeneficiaryBankAddress2 = String.Empty
                            Me.DisableBeneficiaryBankFields()
                        ElseIf templateRow("BeneficiaryBankOption") = ContainerForm.PTemplateOption_A Then
                            objDetail.BeneficiaryBankOptionA = True
                            objDetail.BeneficiaryBankOptionC = False
                            objDetail.BeneficiaryBankOptionD = False
                            Me.BeneficiaryBankOptionARadioButton.Checked = True
                            objDetail.BeneficiaryBank = CStr(templateRow("BeneficiaryBankSWIFTBIC"))
                            objDetail.BeneficiaryBranch = String.Empty
                            objDetail.BeneficiaryBankAddress1 = String.Empty
                            objDetail.BeneficiaryBankAddress2 = String.Empty
                            Me.DisableBeneficiaryBankFields()
                        Else
                            objDetail.BeneficiaryBankOptionA = False
                            objDetail.BeneficiaryBankOptionC = False
                            objDetail.BeneficiaryBankOptionD = True
                            Me.BeneficiaryBankOptionDRadioButton.Checked = True
                            objDetail.BeneficiaryBank = String.Empty
                            objDetail.BeneficiaryBranch = String.Empty
                            objDetail.BeneficiaryBankAddress1 = String.Empty
                            objDetail.BeneficiaryBankAddress2 = String.Empty
                            Me.EnableBeneficiaryBankFields()
                        End If
                    End If
                    ' Set after the option, because checking a radio button above clears it.
                    accNoRow = objMaster.GetBankAndBranchRow(CStr(templateRow("BeneficiaryBank")), CStr(templateRow("BeneficiaryBranch")))
                    ' As for the intermediary bank, a failed lookup leaves the previous
                    ' BeneficiaryBankAndBranch text in place.
                    If Not accNoRow Is Nothing Then objDetail.BeneficiaryBankAndBranch = CStr(accNoRow("BankAndBranchName"))

                    ' The beneficiary display text is found by account number together with the
                    ' first name line. A template whose name line differs from the master gets no
                    ' display text, and the old one remains.
                    accNoRow = objMaster.GetAccNoAndNameRow(CStr(templateRow("BeneficiaryAccNo")), CStr(templateRow("BeneficiaryName1")))
                    If Not accNoRow Is Nothing Then objDetail.BeneficiaryAccNoAndName = CStr(accNoRow("AccountNoAndName"))

                    ' The raw account number and name lines are copied whether or not the lookup
                    ' above matched.
                    objDetail.BeneficiaryAccNo = CStr(templateRow("BeneficiaryAccNo"))
                    objDetail.BeneficiaryName1 = CStr(templateRow("BeneficiaryName1"))
                    objDetail.BeneficiaryName2 = CStr(templateRow("BeneficiaryName2"))
                    objDetail.BeneficiaryName3 = CStr(templateRow("BeneficiaryName3"))
                    objDetail.BeneficiaryName4 = CStr(templateRow("BeneficiaryName4"))
                    objDetail.BeneficiaryMsg1 = CStr(templateRow("BeneficiaryMsg1"))
                    objDetail.BeneficiaryMsg2 = CStr(templateRow("BeneficiaryMsg2"))
                    objDetail.BeneficiaryMsg3 = CStr(templateRow("BeneficiaryMsg3"))
                    objDetail.BeneficiaryMsg4 = CStr(templateRow("BeneficiaryMsg4"))

                    objDetail.BeneficiaryRemitPurpose = CStr(templateRow("BeneficiaryRemitPurpose"))
                    objDetail.BeneficiaryRemitInfo1 = CStr(templateRow("BeneficiaryRemitInfo1"))
                    objDetail.BeneficiaryRemitInfo2 = CStr(templateRow("BeneficiaryRemitInfo2"))
                    objDetail.BeneficiaryRemitInfo3 = CStr(templateRow("BeneficiaryRemitInfo3"))

                    objDetail.BankCharges = CStr(templateRow("BankCharges"))
                    objDetail.ChargesAcc = CStr(templateRow("ChargesAcc"))

                    ' The charges account is looked up in the same settlement master by AccountNo.
                    ' A charges account that is not a settlement account gets no display text, and
                    ' ChargesAccNoAndName is left as it was.
                    accNoRow = objMaster.GetSettlementRow(CStr(templateRow("ChargesAcc")), "AccountNo")
                    If Not accNoRow Is Nothing Then objDetail.ChargesAccNoAndName = CStr(accNoRow("AccountNoAndName"))

                    objDetail.ChargesAccName1 = CStr(templateRow("ChargesAccName1"))
                    objDetail.ChargesAccName2 = CStr(templateRow("ChargesAccName2"))
                    objDetail.ChargesAccName3 = CStr(templateRow("ChargesAccName3"))
                    objDetail.ChargesAccName4 = CStr(templateRow("ChargesAccName4"))

                    ' This must run after all the assignments, because the error marks are read
                    ' back from the detail's current values.
                    ValidateAllControl(Me)
                End If
            End If
        Catch ex As MagicException
            ' MagicException is caught before the general Exception, but both show the same
            ' message box.
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the settlement fields from the account the user committed in the combo. Both an empty
    ''' selection and a selection missing from the master clear all eleven settlement fields.
    ''' </summary>
    Private Sub cmbxSettlementAccNoAndName_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettlementAccNoAndNameComboBox.SelectionChangeCommitted
        Dim objTrxDetail As GCMSMTTransactionDetail = Nothing

        Try
            objTrxDetail = Me.GCMSMTTransactionDetailBindingSource.Current
            If Not objTrxDetail Is Nothing Then
                Dim accNoAndName As String = Nothing
                Dim settlementRow As DataRow = Nothing

                ' The selected value is the combined number-and-name text, which is why the lookup
                ' below searches the "AccountNoAndName" column and not "AccountNo".
                accNoAndName = CStr(SettlementAccNoAndNameComboBox.SelectedValue)
                If Not HelperModule.IsNothingOrEmptyString(accNoAndName) Then
                    settlementRow = objMaster.GetSettlementRow(accNoAndName, "AccountNoAndName")

                    If Not settlementRow Is Nothing Then
                        ' AccountNo is written back separately, so SettlementAccNo matches the
                        ' chosen account even though the combo only holds the combined text.
                        objTrxDetail.SettlementAccNo = CStr(settlementRow("AccountNo"))
                        objTrxDetail.SettlementAccNoAndName = CStr(settlementRow("AccountNoAndName"))

                        ' Other fields In SettlementAccNoAndName combobox Is automatically populated
                        ' because the SectlementAccoutNoAndName field = AccountNoAndName
                        ' so we only need to update these manually
                        objTrxDetail.SettlementAccName1 = CStr(settlementRow("AccountName1"))
                        objTrxDetail.SettlementAccName2 = CStr(settlementRow("AccountName2"))
                        objTrxDetail.SettlementAccName3 = CStr(settlementRow("AccountName3"))
                        objTrxDetail.SettlementAccName4 = CStr(settlementRow("AccountName4"))
                        objTrxDetail.SettlementBank = CStr(settlementRow("Bank"))
                        objTrxDetail.SettlementBranch = CStr(settlementRow("Branch"))
                        objTrxDetail.SettlementBankAddress1 = CStr(settlementRow("BankAddress1"))
                        objTrxDetail.SettlementBankAddress2 = CStr(settlementRow("BankAddress2"))
                        objTrxDetail.SettlementAccCurrency = CStr(settlementRow("CurrencyCode"))
                    Else
                        ResetSettlementAccNoAndNameDetail(objTrxDetail)
                    End If
                Else
                    ResetSettlementAccNoAndNameDetail(objTrxDetail)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets or clears the error icon for one control. For each active binding it asks the current
    ''' detail, through IDataErrorInfo, for the message of the bound property, and passes it to
    ''' TransDetailError, where an empty message clears the icon. The event argument is not used,
    ''' which lets ValidateAllControl call it with Nothing.
    ''' </summary>
    Private Sub Control_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        SettlementAccNoAndNameComboBox.Validated, _
     CustomerReferenceTextBox.Validated, _
     ValueDateTextBox.Validated, _
     ExchangeMethodComboBox.Validated, _
     RemitAmountTextBox.Validated, _
     CurrencyComboBox.Validated, _
     SectorSelectionComboBox.Validated, _
     ContractNoTextBox.Validated, _
     IntermediaryBankTextBox.Validated, _
     BeneficiaryBankTextBox.Validated, _
    BeneficiaryName1TextBox.Validated, _
     BankChargesComboBox.Validated, _
     ChargesAccNoAndNameComboBox.Validated
        Dim ctl As Control = CType(sender, Control)
        Dim Binding As Binding
        Dim detail As GCMSMTTransactionDetail = GCMSMTTransactionDetailBindingSource.Current

        ' A control with several active bindings keeps only the message of the last one, because
        ' each SetError call replaces the previous one. A control with no bindings is left
        ' untouched.
        For Each Binding In ctl.DataBindings
            If Binding.IsBinding Then
                Dim errorInfo As IDataErrorInfo = detail
                TransDetailError.SetError(ctl, errorInfo.Item(Binding.BindingMemberInfo.BindingField))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Walks the control tree depth first and validates only the leaf controls. For example, a
    ''' panel that holds a text box gets the text box checked, while the panel itself is skipped
    ''' even if it has bindings of its own.
    ''' </summary>
    Private Sub ValidateAllControl(ByVal ctl As Control)
        Dim objControl As Control
        For Each objControl In ctl.Controls
            If objControl.Controls.Count > 0 Then
                ValidateAllControl(objControl)
            Else
                Control_Validated(objControl, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the same five beneficiary fields as ResetBeneficiaryBankAndBranchDetail. Neither
    ''' routine touches the option flags, the master code or the enabled state of the inputs.
    ''' </summary>
    Sub UnsetBeneficiaryBankDetail(ByRef objTransDet As GCMSMTTransactionDetail)
        objTransDet.BeneficiaryBankAndBranch = String.Empty
        objTransDet.BeneficiaryBank = String.Empty
        objTransDet.BeneficiaryBranch = String.Empty
        objTransDet.BeneficiaryBankAddress1 = String.Empty
        objTransDet.BeneficiaryBankAddress2 = String.Empty
    End Sub

    ''' <summary>
    ''' Clears the same five fields as ResetIntermediaryBankAndBranchDetail. The argument is never
    ''' reassigned, so its ByRef passing only affects how it is passed, not what is cleared.
    ''' </summary>
    Public Sub UnsetIntermediaryBankDetail(ByRef objTransDet As GCMSMTTransactionDetail)

        objTransDet.IntermediaryBankAndBranch = String.Empty
        objTransDet.IntermediaryBank = String.Empty
        objTransDet.IntermediaryBranch = String.Empty
        objTransDet.IntermediaryBankAddress1 = String.Empty
        objTransDet.IntermediaryBankAddress2 = String.Empty

    End Sub


    ''' <summary>
    ''' Reports the detail's whole-object error. The first non-blank line becomes the standard
    ''' message, and every later non-blank line goes into the extended text.
    ''' </summary>
    Public Sub DisplayDetailError(ByRef objTransDet As GCMSMTTransactionDetail)
        Dim stdError As New System.Text.StringBuilder()
        Dim extendedError As New System.Text.StringBuilder()
        Dim idataErrorInfo As IDataErrorInfo = objTransDet
        Dim errorString As String = idataErrorInfo.Error
        If Not HelperModule.IsNothingOrEmptyString(errorString) Then
            ' Each piece is trimmed before use. Any line-feed left over from the split, and spaces
            ' around a message, do not matter, and blank pieces are dropped.
            Dim errorArray As String() = errorString.Split(Environment.NewLine)
            Dim item As String
            For Each item In errorArray
                If item.Trim() <> String.Empty Then
                    ' For example, an Error of "A", blank, "B", "C" gives a standard text of "A"
                    ' and an extended text of "B" and "C", each on its own line.
                    If stdError.Length > 0 Then
                        If item.Trim().Length > 0 Then

                            extendedError.AppendLine(String.Format("{0}", item.Trim()))

                        End If
                    Else
                        If item.Trim().Length > 0 Then

                            stdError.AppendLine(String.Format("{0}", item.Trim()))

                        End If
                    End If
                End If

            Next

        End If
        ' This runs even when the detail reports no error, in which case both strings passed are
        ' empty.
        ZALVALIXExceptionManager.LogAndShowError(stdError.ToString(), extendedError.ToString())
    End Sub

    ''' <summary>
    ''' Brings the radio buttons and the enabled bank inputs into line with the detail's option
    ''' flags. A is tested before C, so a detail with both set shows A. Any detail with neither set
    ''' shows D, even if its D flag is False. A Nothing detail changes nothing.
    ''' </summary>
    Sub DisableBankOptionsFields(ByVal objTransDet As GCMSMTTransactionDetail)
        ' This reads as (objTransDet Is Nothing) = False, so the block runs only for a real
        ' detail.
        If objTransDet Is Nothing = False Then
            If objTransDet.IntermediaryBankOptionA Then
                Me.DisableIntermediaryBankFields()
                Me.IntermediaryBankOptionARadioButton.Checked = True
            ElseIf objTransDet.IntermediaryBankOptionC Then
                Me.DisableIntermediaryBankFields()
                Me.IntermediaryBankOptionCRadioButton.Checked = True
            Else
                Me.EnableIntermediaryBankFields()
                Me.IntermediaryBankOptionDRadioButton.Checked = True
            End If

            If objTransDet.BeneficiaryBankOptionA Then
                Me.DisableBeneficiaryBankFields()
                Me.BeneficiaryBankOptionARadioButton.Checked = True
            ElseIf objTransDet.BeneficiaryBankOptionC Then
                Me.DisableBeneficiaryBankFields()
                Me.BeneficiaryBankOptionCRadioButton.Checked = True
            Else
                Me.EnableBeneficiaryBankFields()
                Me.BeneficiaryBankOptionDRadioButton.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears all eleven settlement fields, including the account number and the four name lines.
    ''' The template handler's missing-account branch blanks only six of them.
    ''' </summary>
    Sub ResetSettlementAccNoAndNameDetail(ByRef objTransDet As GCMSMTTransactionDetail)
        objTransDet.SettlementAccNoAndName = String.Empty
        objTransDet.SettlementAccNo = String.Empty
        objTransDet.SettlementAccName1 = String.Empty
        objTransDet.SettlementAccName2 = String.Empty
        objTransDet.SettlementAccName3 = String.Empty
        objTransDet.SettlementAccName4 = String.Empty
        objTransDet.SettlementBank = String.Empty
        objTransDet.SettlementBranch = String.Empty
        objTransDet.SettlementBankAddress1 = String.Empty
        objTransDet.SettlementBankAddress2 = String.Empty
        objTransDet.SettlementAccCurrency = String.Empty
    End Sub

    Sub ResetIntermediaryBankAndBranchDetail(ByRef objTransDet As GCMSMTTransactionDetail)
        objTransDet.IntermediaryBankAndBranch = String.Empty
        objTransDet.IntermediaryBank = String.Empty
        objTransDet.IntermediaryBranch = String.Empty
        objTransDet.IntermediaryBankAddress1 = String.Empty
        objTransDet.IntermediaryBankAddress2 = String.Empty
    End Sub

    ''' <summary>
    ''' Leaves the option flags, the master code and the enabled state of the inputs unchanged. The
    ''' caller has to adjust those separately if the option should change too.
    ''' </summary>
    Sub ResetBeneficiaryBankAndBranchDetail(ByRef objTransDet As GCMSMTTransactionDetail)
        objTransDet.BeneficiaryBankAndBranch = String.Empty
        objTransDet.BeneficiaryBank = String.Empty
        objTransDet.BeneficiaryBranch = String.Empty
        objTransDet.BeneficiaryBankAddress1 = String.Empty
        objTransDet.BeneficiaryBankAddress2 = String.Empty
    End Sub

    ''' <summary>
    ''' Clears only the account number, its display text and the four name lines. Beneficiary
    ''' messages and remittance purpose and info are kept.
    ''' </summary>
    Sub ResetBeneficiaryAccNoDetail(ByRef objTransDet As GCMSMTTransactionDetail)
        objTransDet.BeneficiaryAccNoAndName = String.Empty
        objTransDet.BeneficiaryAccNo = String.Empty
        objTransDet.BeneficiaryName1 = String.Empty
        objTransDet.BeneficiaryName2 = String.Empty
        objTransDet.BeneficiaryName3 = String.Empty
        objTransDet.BeneficiaryName4 = String.Empty

    End Sub

    ''' <summary>
    ''' Unlike the template handler, which sets ChargesAcc from the template, this clears ChargesAcc itself.
    ''' </summary>
    Sub ResetChargeAccDetail(ByRef objTransDet As GCMSMTTransactionDetail)
        ' Clears the display text, the account and the four name lines. BankCharges itself is
        ' kept.
        objTransDet.ChargesAccNoAndName = String.Empty
        objTransDet.ChargesAcc = String.Empty
        objTransDet.ChargesAccName1 = String.Empty
        objTransDet.ChargesAccName2 = String.Empty
        objTransDet.ChargesAccName3 = String.Empty
        objTransDet.ChargesAccName4 = String.Empty
    End Sub

    ''' <summary>
    ''' IntermediaryBankTextBox is not among these four controls, so the bank field stays editable
    ''' under every option. That is the field where the NCC or SWIFTBIC value lands for options C
    ''' and A.
    ''' </summary>
    Public Sub EnableIntermediaryBankFields()
        IntermediaryBankAndBranchComboBox.Enabled = True
        IntermediaryBranchTextBox.Enabled = True
        IntermediaryBankAddress1TextBox.Enabled = True
        IntermediaryBankAddress2TextBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Locks the branch, address and bank-and-branch inputs. It does not blank them; blanking is
    ''' done by the callers or by the reset routines.
    ''' </summary>
    Public Sub DisableIntermediaryBankFields()
        IntermediaryBankAndBranchComboBox.Enabled = False
        IntermediaryBranchTextBox.Enabled = False
        IntermediaryBankAddress1TextBox.Enabled = False
        IntermediaryBankAddress2TextBox.Enabled = False
    End Sub

    ''' <summary>
    ''' As with the intermediary inputs, BeneficiaryBankTextBox is not included and is never locked.
    ''' </summary>
    Public Sub EnableBeneficiaryBankFields()
        BeneficiaryBankAndBranchComboBox.Enabled = True
        BeneficiaryBranchTextBox.Enabled = True
        BeneficiaryBankAddress1TextBox.Enabled = True
        BeneficiaryBankAddress2TextBox.Enabled = True
    End Sub

    Public Sub DisableBeneficiaryBankFields()
        BeneficiaryBankAndBranchComboBox.Enabled = False
        BeneficiaryBranchTextBox.Enabled = False
        BeneficiaryBankAddress1TextBox.Enabled = False
        BeneficiaryBankAddress2TextBox.Enabled = False
    End Sub

    ''' <summary>
    ''' SettlementAccNoAndNameComboBox.Validated is also handled by Control_Validated. Leaving the
    ''' combo therefore refreshes its own mark and then every leaf control, since a new account
    ''' changes several fields at once.
    ''' </summary>
    Private Sub cmbxSettlementAccNoAndName_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettlementAccNoAndNameComboBox.Validated
        ValidateAllControl(Me)
    End Sub

    Private Sub cmbxCurrency_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrencyComboBox.Validated
        'currently no need to put any validation at child - transaction level as it's covered by the MasterValidtion. 
        'Do not delete this function as this function is quite important when the master validation is not appropriate on specific fields
        ValidateAllControl(Me)

    End Sub

    ''' <summary>
    ''' ExchangeMethodComboBox also appears in Control_Validated's handler list, so its own error
    ''' mark is set twice on every Validated event. The second setting comes from the full pass
    ''' here.
    ''' </summary>
    Private Sub cmbxExchangeMethod_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExchangeMethodComboBox.Validated

        ValidateAllControl(Me)
    End Sub

    ''' <summary>
    ''' Re-checks every control after the bank charges value changes, so marks on other fields are
    ''' updated as well.
    ''' </summary>
    Private Sub cmbxBankCharges_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BankChargesComboBox.Validated
        ValidateAllControl(Me)
    End Sub

    ''' <summary>
    ''' Re-checks every control when the charges account combo loses focus, in the same way as the
    ''' other combo handlers above.
    ''' </summary>
    Private Sub cmbxchargesAccNoAndName_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChargesAccNoAndNameComboBox.Validated
        ValidateAllControl(Me)
    End Sub


End Class
