' Loads lookup tables from a GCMSMTMaster into the detail screen's combo boxes and keeps the
' current GCMSMTTransactionDetail record in step with what the user picks. SettingBinding stores
' the master in objMaster and wires each combo through its own binding source. The
' SelectionChangeCommitted handlers later use objMaster to look up rows, so SettingBinding must
' run before any of them. Each radio handler and combo handler edits the record at
' GCMSMTTransactionDetailBindingSource.Current. The radio handlers keep the A, C and D option
' flags for the beneficiary bank and the intermediary bank mutually exclusive. A shared KeyPress
' handler stops a double quote from being typed into the listed text boxes.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.GCMS_MT

Partial Public Class ucGCMSMTTransDetail
    Inherits ucGCMSMTBase

    ''' <summary>
    ''' Keeps the master so later combo commits can look up full rows by the text the user chose,
    ''' and points every lookup combo at its master table.
    ''' </summary>
    Public Sub SettingBinding(ByVal objMaster As ZALVALIX.MAGIC.GCMS_MT.GCMSMTMaster)
        Me.objMaster = objMaster

        'Bank Charges
        PBankChargesDTBindingSource.DataSource = objMaster.PBankChargesDT
        ' DisplayMember and ValueMember are set before DataSource, so the combo fills its items
        ' once with the right columns already known. Bank charges is the only list whose shown
        ' text (BankChargesDesc) differs from its stored value (BankChargesCode).
        BankChargesComboBox.DisplayMember = "BankChargesDesc"
        BankChargesComboBox.ValueMember = "BankChargesCode"
        BankChargesComboBox.DataSource = PBankChargesDTBindingSource

        ' Sector Selection
        PSectorSelectionArrBindingSource.DataSource = objMaster.PSectorSelectionDT
        ' Display and value use the same column here, so SelectedValue is exactly the text shown.
        ' The same holds for every later combo in this method.
        SectorSelectionComboBox.DisplayMember = "SectorSelection"
        SectorSelectionComboBox.ValueMember = "SectorSelection"
        SectorSelectionComboBox.DataSource = PSectorSelectionArrBindingSource

        ' Exchange Method
        PExchangeMethodArrBindingSource.DataSource = objMaster.PExchangeMethodDT
        ExchangeMethodComboBox.DisplayMember = "ExchangeMethod"
        ExchangeMethodComboBox.ValueMember = "ExchangeMethod"
        ExchangeMethodComboBox.DataSource = PExchangeMethodArrBindingSource

        ' Currency
        PCurrencyDTBindingSource.DataSource = objMaster.PCurrencyDT
        CurrencyComboBox.DisplayMember = "CurrencyCode"
        CurrencyComboBox.ValueMember = "CurrencyCode"
        CurrencyComboBox.DataSource = PCurrencyDTBindingSource

        ' Template ID
        PTransactionTemplateDTBindingSource.DataSource = objMaster.PTransactionTemplateDT
        TemplateIDComboBox.DisplayMember = "TemplateID"
        TemplateIDComboBox.ValueMember = "TemplateID"
        TemplateIDComboBox.DataSource = PTransactionTemplateDTBindingSource

        'Settlement Account No and Name
        PSettlementDTBindingSource.DataSource = objMaster.PSettlementDT
        SettlementAccNoAndNameComboBox.DisplayMember = "AccountNoAndName"
        SettlementAccNoAndNameComboBox.ValueMember = "AccountNoAndName"
        SettlementAccNoAndNameComboBox.DataSource = PSettlementDTBindingSource

        'Charges Account No and Name
        PChargesAccountDTBindingSource.DataSource = objMaster.PSettlementDT
        ChargesAccNoAndNameComboBox.DisplayMember = "AccountNoAndName"
        ChargesAccNoAndNameComboBox.ValueMember = "AccountNoAndName"
        ChargesAccNoAndNameComboBox.DataSource = PChargesAccountDTBindingSource

        'Beneficiary Bank and Branch
        PBeneficiaryBankDTBindingSource.DataSource = objMaster.PBeneficiaryBankDT
        BeneficiaryBankAndBranchComboBox.DisplayMember = "BankAndBranchName"
        BeneficiaryBankAndBranchComboBox.ValueMember = "BankAndBranchName"
        BeneficiaryBankAndBranchComboBox.DataSource = PBeneficiaryBankDTBindingSource

        'Intermediary Bank and Branch
        PIntermediaryDTBindingSource.DataSource = objMaster.PBeneficiaryBankDT
        IntermediaryBankAndBranchComboBox.DisplayMember = "BankAndBranchName"
        IntermediaryBankAndBranchComboBox.ValueMember = "BankAndBranchName"
        IntermediaryBankAndBranchComboBox.DataSource = PIntermediaryDTBindingSource

        'Beneficiary Customer Account No and Name
        PBeneficiaryCustDTBindingSource.DataSource = objMaster.PBeneficiaryCustDT
        BeneficiaryAccNoAndNameComboBox.DisplayMember = "AccountNoAndName"
        BeneficiaryAccNoAndNameComboBox.ValueMember = "AccountNoAndName"
        BeneficiaryAccNoAndNameComboBox.DataSource = PBeneficiaryCustDTBindingSource

        ' With nothing selected, a combo gives back Nothing, not DBNull, to its String property.
        For Each combo As ComboBox In New ComboBox() {TemplateIDComboBox, SettlementAccNoAndNameComboBox, SectorSelectionComboBox, CurrencyComboBox, ExchangeMethodComboBox, IntermediaryBankAndBranchComboBox, BeneficiaryBankAndBranchComboBox, BeneficiaryAccNoAndNameComboBox, BankChargesComboBox, ChargesAccNoAndNameComboBox}
            ' Each listed combo needs a binding on SelectedValue already in place, because the
            ' DataBindings indexer returns Nothing for a property with no binding. Setting
            ' DataSourceNullValue to Nothing means a cleared combo writes Nothing into the
            ' record's String property.
            combo.DataBindings("SelectedValue").DataSourceNullValue = Nothing
        Next
    End Sub

    ''' <summary>
    ''' One handler serves every free-text field that the detail record stores. Any key other than
    ''' the one checked below passes through unchanged.
    ''' </summary>
    Private Sub Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RemitAmountTextBox.KeyPress, ValueDateTextBox.KeyPress, CustomerReferenceTextBox.KeyPress, ContractNoTextBox.KeyPress, BeneficiaryRemitInfo3TextBox.KeyPress, BeneficiaryRemitInfo2TextBox.KeyPress, BeneficiaryRemitInfo1TextBox.KeyPress, BeneficiaryRemitPurposeTextBox.KeyPress, BeneficiaryBranchTextBox.KeyPress, BeneficiaryBankTextBox.KeyPress, BeneficiaryBankAddress2TextBox.KeyPress, BeneficiaryBankAddress1TextBox.KeyPress, BeneficiaryAccNoTextBox.KeyPress, BeneficiaryName4TextBox.KeyPress, BeneficiaryName3TextBox.KeyPress, BeneficiaryName2TextBox.KeyPress, BeneficiaryName1TextBox.KeyPress, BeneficiaryMsg4TextBox.KeyPress, BeneficiaryMsg3TextBox.KeyPress, BeneficiaryMsg2TextBox.KeyPress, BeneficiaryMsg1TextBox.KeyPress, IntermediaryBranchTextBox.KeyPress, IntermediaryBankTextBox.KeyPress, IntermediaryBankAddress2TextBox.KeyPress, IntermediaryBankAddress1TextBox.KeyPress
        Dim chrChar As Short
        ' Asc gives the character code of the typed key. 34 is the double-quote character, so
        ' typing " matches the case below.
        chrChar = Asc(e.KeyChar)
        Select Case chrChar
            Case 34
                ' The message text comes from msgReader under the key E04000490. The caption is
                ' the same fixed error title used by every handler in this file.
                MessageBox.Show(msgReader.GetString("E04000490"), "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Marking the event handled stops the quote from ever reaching the text box, so
                ' the field's text and its bound value stay unchanged.
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both on the button gaining its check and on losing it. The Checked test
    ''' lets only the newly chosen option act, so picking A then C runs the reset once, for C.
    ''' </summary>
    Private Sub rbBeneficiaryBankOptionA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeneficiaryBankOptionARadioButton.CheckedChanged
        Try
            Dim drv As GCMSMTTransactionDetail
            ' Current is Nothing when the binding source holds no rows, and then nothing is done.
            ' A current item of another type makes CType throw, and the Catch below reports it.
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing AndAlso BeneficiaryBankOptionARadioButton.Checked Then

                ' Reset Beneficiary Bank Detail
                UnsetBeneficiaryBankDetail(drv)

                ' The flags are written after UnsetBeneficiaryBankDetail runs, so the record ends
                ' with exactly one of A, C and D true, whatever that call changes.
                drv.BeneficiaryBankOptionA = True
                drv.BeneficiaryBankOptionC = False
                drv.BeneficiaryBankOptionD = False

                ' Options A and C both lock the free-text beneficiary bank fields; only option D
                ' unlocks them.
                DisableBeneficiaryBankFields()

            End If
        Catch ex As Exception
            ' If an exception comes after the unset but before the flags, the record is left
            ' cleared with its old flags. The message box does not roll this back.
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as option A: reset the bank detail, then set only C, then lock the fields.
    ''' </summary>
    Private Sub rbBeneficiaryBankOptionC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeneficiaryBankOptionCRadioButton.CheckedChanged
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing AndAlso BeneficiaryBankOptionCRadioButton.Checked Then

                ' Reset Beneficiary Bank Detail
                UnsetBeneficiaryBankDetail(drv)

                drv.BeneficiaryBankOptionA = False
                drv.BeneficiaryBankOptionC = True
                drv.BeneficiaryBankOptionD = False

                DisableBeneficiaryBankFields()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Option D is the only beneficiary choice that enables the manual bank fields after clearing
    ''' the detail.
    ''' </summary>
    Private Sub rbBeneficiaryBankOptionD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeneficiaryBankOptionDRadioButton.CheckedChanged
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                If BeneficiaryBankOptionDRadioButton.Checked Then

                    ' Reset Beneficiary Bank Detail
                    UnsetBeneficiaryBankDetail(drv)

                    drv.BeneficiaryBankOptionA = False
                    drv.BeneficiaryBankOptionC = False
                    drv.BeneficiaryBankOptionD = True

                    EnableBeneficiaryBankFields()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the beneficiary option handlers for the intermediary bank. It clears with
    ''' UnsetIntermediaryBankDetail and keeps the IntermediaryBankOption flags mutually exclusive.
    ''' </summary>
    Private Sub rbIntermediaryBankOptionA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntermediaryBankOptionARadioButton.CheckedChanged
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                If IntermediaryBankOptionARadioButton.Checked Then

                    ' Reset Intermediary Bank Detail
                    UnsetIntermediaryBankDetail(drv)

                    drv.IntermediaryBankOptionA = True
                    drv.IntermediaryBankOptionC = False
                    drv.IntermediaryBankOptionD = False

                    ' As with the beneficiary bank, A and C lock the intermediary fields and only
                    ' D unlocks them.
                    DisableIntermediaryBankFields()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears, then sets C alone among the intermediary flags.
    ''' </summary>
    Private Sub rbIntermediaryBankOptionC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntermediaryBankOptionCRadioButton.CheckedChanged
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                If IntermediaryBankOptionCRadioButton.Checked Then

                    ' Reset Intermediary Bank Detail
                    UnsetIntermediaryBankDetail(drv)

                    drv.IntermediaryBankOptionA = False
                    drv.IntermediaryBankOptionC = True
                    drv.IntermediaryBankOptionD = False

                    DisableIntermediaryBankFields()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Option D is the only intermediary choice that unlocks the manual fields.
    ''' </summary>
    Private Sub rbIntermediaryBankOptionD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntermediaryBankOptionDRadioButton.CheckedChanged
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                If IntermediaryBankOptionDRadioButton.Checked Then

                    ' Reset Intermediary Bank Detail
                    UnsetIntermediaryBankDetail(drv)

                    drv.IntermediaryBankOptionA = False
                    drv.IntermediaryBankOptionC = False
                    drv.IntermediaryBankOptionD = True

                    EnableIntermediaryBankFields()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user's choice, not when code or binding changes the
    ''' selection, so loading a record does not overwrite its stored account fields.
    ''' </summary>
    Private Sub cmbxChargesAccNoAndName_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChargesAccNoAndNameComboBox.SelectionChangeCommitted
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                Dim selectedValue As String = Nothing
                Dim dr As DataRow = Nothing
                ' SelectedValue is the AccountNoAndName text. With nothing selected it is Nothing,
                ' which leads to the reset branch below.
                selectedValue = CType(ChargesAccNoAndNameComboBox.SelectedValue, String)
                If Not IsNothingOrEmptyString(selectedValue) Then
                    ' The lookup searches the settlement table by the AccountNoAndName column. The
                    ' same table feeds this combo, so a normal pick finds its row. When no row is
                    ' found, the charge account fields are reset rather than kept.
                    dr = objMaster.GetSettlementRow(selectedValue, "AccountNoAndName")
                    If Not dr Is Nothing Then

                        ' A DBNull cell makes CType throw, and the Catch reports it. Fields copied
                        ' before that cell keep their new values: if AccountName3 is DBNull,
                        ' ChargesAcc, ChargesAccNoAndName and names 1 and 2 are updated, while
                        ' names 3 and 4 keep their old values.
                        drv.ChargesAcc = CType(dr("AccountNo"), String)
                        drv.ChargesAccNoAndName = CType(dr("AccountNoAndName"), String)
                        drv.ChargesAccName1 = CType(dr("AccountName1"), String)
                        drv.ChargesAccName2 = CType(dr("AccountName2"), String)
                        drv.ChargesAccName3 = CType(dr("AccountName3"), String)
                        drv.ChargesAccName4 = CType(dr("AccountName4"), String)
                    Else

                        ' Reset Charge Account No And Name Detail
                        ResetChargeAccDetail(drv)

                    End If
                Else

                    ' Reset Charge Account No And Name Detail
                    ResetChargeAccDetail(drv)

                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the beneficiary account number and its four name lines from the chosen customer row,
    ''' or clears them when there is no choice or no matching row.
    ''' </summary>
    Private Sub cmbxBeneficiaryAccNoAndName_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeneficiaryAccNoAndNameComboBox.SelectionChangeCommitted
        Dim dr As DataRow = Nothing
        Dim drv As GCMSMTTransactionDetail
        Dim selectedValue As String = Nothing

        Try
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                selectedValue = CType(BeneficiaryAccNoAndNameComboBox.SelectedValue, String)
                If Not IsNothingOrEmptyString(selectedValue) Then
                    ' Unlike the settlement lookup, this call takes only the value, with no column
                    ' name.
                    dr = objMaster.GetBeneficiaryCustRow(selectedValue)
                    If Not dr Is Nothing Then
                        ' Populate Beneficary Acc No and Name
                        drv.BeneficiaryAccNoAndName = CType(dr("AccountNoAndName"), String)
                        ' AccountNo is copied after AccountNoAndName, so a DBNull AccountNo leaves
                        ' the record with the new combined text but the old number and names.
                        drv.BeneficiaryAccNo = CType(dr("AccountNo"), String)
                        drv.BeneficiaryName1 = CType(dr("AccountName1"), String)
                        drv.BeneficiaryName2 = CType(dr("AccountName2"), String)
                        drv.BeneficiaryName3 = CType(dr("AccountName3"), String)
                        drv.BeneficiaryName4 = CType(dr("AccountName4"), String)

                        ' Validation of the whole control runs only after a successful fill.
                        ' Neither reset branch triggers it.
                        ValidateAllControl(Me)
                    Else

                        ' Reset Beneficiary Account Detail
                        ResetBeneficiaryAccNoDetail(drv)
                    End If
                Else

                    ' Reset Beneficiary Account Detail
                    ResetBeneficiaryAccNoDetail(drv)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies name, branch, both address lines and the master code of the chosen bank into the
    ''' beneficiary fields. If nothing is chosen or no row matches, those fields are reset instead.
    ''' </summary>
    Private Sub cmbxBeneficiaryBankAndBranch_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeneficiaryBankAndBranchComboBox.SelectionChangeCommitted
        Try
            Dim drv As GCMSMTTransactionDetail
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                Dim selectedValue As String = Nothing
                Dim dr As DataRow = Nothing
                selectedValue = CType(BeneficiaryBankAndBranchComboBox.SelectedValue, String)
                If Not IsNothingOrEmptyString(selectedValue) Then
                    dr = objMaster.GetBeneficiaryBankRow(selectedValue)
                    If Not dr Is Nothing Then

                        ' Copies happen in this order, so a DBNull cell stops the sequence and
                        ' leaves later fields such as BankMasterCode unchanged.
                        drv.BeneficiaryBankAndBranch = CType(dr("BankAndBranchName"), String)
                        drv.BeneficiaryBank = CType(dr("BankName"), String)
                        drv.BeneficiaryBranch = CType(dr("BranchName"), String)
                        drv.BeneficiaryBankAddress1 = CType(dr("BankAddress1"), String)
                        drv.BeneficiaryBankAddress2 = CType(dr("BankAddress2"), String)
                        ' The bank's master code is stored alongside the readable fields, taken
                        ' from the same row.
                        drv.BeneficiaryBankMasterCode = CType(dr("BankMasterCode"), String)
                    Else

                        ' Reset Beneficiary Bank And Branch Detail
                        ResetBeneficiaryBankAndBranchDetail(drv)
                    End If
                Else

                    ' Reset Beneficiary Bank And Branch Detail
                    ResetBeneficiaryBankAndBranchDetail(drv)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The intermediary bank is chosen from the same bank table as the beneficiary bank, so it uses
    ''' the same GetBeneficiaryBankRow lookup but writes only the Intermediary fields.
    ''' </summary>
    Private Sub cmbxIntermediaryBankAndBranch_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntermediaryBankAndBranchComboBox.SelectionChangeCommitted
        Dim dr As DataRow = Nothing
        Dim drv As GCMSMTTransactionDetail
        Dim selectedValue As String = Nothing
        Try
            drv = CType(GCMSMTTransactionDetailBindingSource.Current, GCMSMTTransactionDetail)
            If Not drv Is Nothing Then
                selectedValue = CType(IntermediaryBankAndBranchComboBox.SelectedValue, String)
                If Not IsNothingOrEmptyString(selectedValue) Then
                    ' An empty selection or a missing row resets the intermediary detail, which
                    ' leaves the beneficiary bank fields untouched.
                    dr = objMaster.GetBeneficiaryBankRow(selectedValue)
                    If Not dr Is Nothing Then
                        ' Intermediary Bank And Branch
                        drv.IntermediaryBankAndBranch = CType(dr("BankAndBranchName"), String)
                        drv.IntermediaryBank = CType(dr("BankName"), String)
                        drv.IntermediaryBranch = CType(dr("BranchName"), String)
                        drv.IntermediaryBankAddress1 = CType(dr("BankAddress1"), String)
                        drv.IntermediaryBankAddress2 = CType(dr("BankAddress2"), String)
                        ' The master code is copied last, after both address lines, for the same
                        ' ordering reason as in the beneficiary handler.
                        drv.IntermediaryBankMasterCode = CType(dr("BankMasterCode"), String)
                    Else

                        ' Reset Intermediary Bank And Branch Detail
                        ResetIntermediaryBankAndBranchDetail(drv)
                    End If
                Else

                    ' Reset Intermediary Bank And Branch Detail
                    ResetIntermediaryBankAndBranchDetail(drv)
                End If
            End If
        Catch ex As Exception
            ' Errors are shown to the user and the event ends normally, so any fields already
            ' copied stay on the record.
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
