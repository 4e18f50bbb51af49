' Runs the transaction-detail editor: it loads messages, fills the bound detail object for an edit
' or a new entry, and commits or discards it when OK or Back is pressed. Both Populate methods set
' the object as the data source of GCMSMTTransactionDetailBindingSource, and both buttons read it
' back through Current, so a Populate call must come first. A valid save commits the edit, returns
' the container to the transaction list and flags the list as changed. Invalid input keeps the
' detail open and shows field errors.
Imports Zalvalix.Magic.Common
Imports Zalvalix.Magic.GCMS_MT

Partial Public Class ucGCMSMTTransDetail
    Inherits ZALVALIX.Magic.UI.ucGCMSMTBase

    Private Sub ucGCMSMTTransDetail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Messages come from the Common resources in the assembly that defines
        ' ZALVALIXExceptionManager, not from this control's assembly.
        msgReader = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Dim objTransDet As GCMSMTTransactionDetail
            objTransDet = GCMSMTTransactionDetailBindingSource.Current

            objTransDet.Validate()

            If objTransDet.IsValid Then
                'Set Sequence 

                If ContainerForm.PRecordState = frmGCMSMTBase.eRecordState.ENTRY Then
                    ' Only new entries take a sequence from the list control, and edited rows keep
                    ' their existing one.
                    objTransDet.Sequenc = ContainerForm.UcGCMSMTTransList1.PGetListMasterIndex
                End If

                ' ApplyEdit is reached only after IsValid, so an invalid detail stays in its open
                ' edit.
                objTransDet.ApplyEdit()

                'Display Transaction List
                ContainerForm.ShowTransactionList("Detail")
                ' The list is flagged so it knows its collection changed after this commit.
                ContainerForm.UcGCMSMTTransList1.PColDirty = True
            Else
                ' The control stays on the detail, with field errors and the object's rule errors
                ' both shown.
                ValidateAllControl(Me)
                DisplayDetailError(objTransDet)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Dim objTransDet As GCMSMTTransactionDetail
        Dim objResponse As System.Windows.Forms.DialogResult = DialogResult.None
        Try
            objTransDet = GCMSMTTransactionDetailBindingSource.Current
            If Not objTransDet Is Nothing Then
                objTransDet.Validate()
                ' Validate runs first, so IsValid is current if the user picks Yes.
                If objTransDet.IsDirty Then
                    ' Button3 (Cancel) is the default, and Cancel matches no branch, so the detail
                    ' stays open untouched.
                    objResponse = MessageBox.Show("Data has been changed. Do you want to save the data?", "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                    If objResponse = DialogResult.Yes Then
                        If objTransDet.IsValid Then
                            If ContainerForm.PRecordState = frmGCMSMTBase.eRecordState.ENTRY Then
                                objTransDet.Sequenc = ContainerForm.UcGCMSMTTransList1.PGetListMasterIndex
                            End If

                            objTransDet.ApplyEdit()

                            'Display Transaction List
                            ContainerForm.ShowTransactionList("Detail")
                            ContainerForm.UcGCMSMTTransList1.PColDirty = True
                        Else
                            ValidateAllControl(Me)
                            DisplayDetailError(objTransDet)
                        End If
                    ElseIf objResponse = DialogResult.No Then
                        If ContainerForm.PRecordState = frmGCMSMTBase.eRecordState.ENTRY Then
                            ' Pressing No on a new entry drops the row from the list's collection.
                            ContainerForm.UcGCMSMTTransList1.GCMSMTTransactionDetailCollectionBindingSource.RemoveCurrent()
                        Else
                            ' For an existing row, CancelEdit reverts to the state captured at
                            ' BeginEdit, and the detail source then gets a fresh empty object.
                            objTransDet.CancelEdit()
                            objTransDet.Validate()
                            GCMSMTTransactionDetailBindingSource.DataSource = New GCMSMTTransactionDetail
                        End If
                        ContainerForm.ShowTransactionList("Detail")

                        ' Error marks are cleared so they do not reappear the next time the detail
                        ' opens.
                        TransDetailError.Clear()

                    End If
                Else
                    ' With no changes, a new entry is still removed from the list, while an
                    ' existing row is left as it was.
                    If ContainerForm.PRecordState = frmGCMSMTBase.eRecordState.ENTRY Then
                        ContainerForm.UcGCMSMTTransList1.GCMSMTTransactionDetailCollectionBindingSource.RemoveCurrent()
                    End If
                    ContainerForm.ShowTransactionList("Detail")

                    TransDetailError.Clear()
                End If
            End If
        Catch ex As MagicException
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Public Sub PopulateTransactionDetailEdit(ByRef objTransDet As GCMSMTTransactionDetail)
        Try

            ' Clearing dirty before BeginEdit means IsDirty in btnBack reflects only edits made
            ' here.
            objTransDet.UnmarkDirty()
            objTransDet.BeginEdit()

            DisableBankOptionsFields(objTransDet)

            ' Binding is suspended while the source is swapped, then all controls are revalidated
            ' against the loaded values.
            GCMSMTTransactionDetailBindingSource.SuspendBinding()
            GCMSMTTransactionDetailBindingSource.DataSource = objTransDet
            GCMSMTTransactionDetailBindingSource.ResumeBinding()
            ValidateAllControl(Me)
        Catch ex As Exception
            ' Errors are rethrown as MagicException, so the caller sees one exception type.
            Throw New MagicException(ex.Message)
        End Try

    End Sub

    Public Sub PopulateTransactionDetailNew(ByRef objTransDet As GCMSMTTransactionDetail)
        'this sub is use to populate the control when Interface is using to add new
        'transaction instead of Edit existing Transaction in the List
        ' with objTransDet empty object to be loaded to the control

        Try

            ' These defaults are set before UnmarkDirty, so a new detail counts as unchanged until
            ' the user edits it.
            objTransDet.TemplateID = String.Empty
            objTransDet.IntermediaryBankOptionD = True
            objTransDet.BeneficiaryBankOptionD = True
            objTransDet.UnmarkDirty()

            GCMSMTTransactionDetailBindingSource.DataSource = objTransDet

            If TemplateIDComboBox.Items.Count > 0 Then
                TemplateIDComboBox.SelectedIndex = 0
            End If
            ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, so the
            ' handler is called directly to apply the first template.
            cmbxTemplateID_SelectionChangeCommitted(TemplateIDComboBox, Nothing)
            IntermediaryBankOptionDRadioButton.Checked = True
            BeneficiaryBankOptionDRadioButton.Checked = True
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try

    End Sub
End Class
