' Main-menu control whose buttons drive the hosting form reached through ContainerForm: exit
' closes it, while create and edit show its transaction list and set its process mode. Edit first
' asks the transaction list control to load and switches views only when that reports success.
Imports ZALVALIX.MAGIC.Common

Public Class ucGCMSMTMainMenu
    Inherits ucGCMSMTBase


    Private Sub btnMainExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMainExit.Click
        ContainerForm.Close()
    End Sub

    Private Sub btnMainCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMainCreate.Click
        ContainerForm.ShowTransactionList("Create")
        ContainerForm.PModeState = enumProcessMode.CREATE

    End Sub

    Private Sub btnMainConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ContainerForm.ShowConfig()
    End Sub

    Private Sub btnMainEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMainEdit.Click
        Try
            Dim pStatus As Boolean
            ContainerForm.UcGCMSMTTransList1.PopulateTransactionList(pStatus)

            ' pStatus starts False, so the view and mode change only if PopulateTransactionList
            ' sets it True; a MagicException shows its message, and other exceptions propagate.
            If pStatus = True Then
                ContainerForm.ShowTransactionList("Edit")
                ContainerForm.PModeState = enumProcessMode.EDIT_DELETE
            End If

        Catch ex As MagicException
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
