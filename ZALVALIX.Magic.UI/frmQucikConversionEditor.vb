Public Class frmQucikConversionEditor

    ''' <summary>
    ''' The form opens in list mode once the list control loads. The login mode is shown from the
    ''' list's configuration here, after the list has read magic.xml (under Mono the form's Load
    ''' comes before its controls' Load).
    ''' </summary>
    Private Sub UcQuickConversionEditorList1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UcQuickConversionEditorList1.Load

        ShowView()
        If UcQuickConversionEditorList1._configurationMaster.LoginMode = True Then
            rbAutoLoginOff.Checked = True
            rbAutoLoginOn.Checked = False

        Else
            rbAutoLoginOff.Checked = False
            rbAutoLoginOn.Checked = True
        End If
    End Sub

    Sub ShowView()

        UcQuickConversionEditorList1.Visible = True
        UcQuickConversionEditorDetail1.Visible = False
        gbLoginMode.Enabled = False

    End Sub

    Private Sub frmQucikConversionEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Prompt only while the detail editor is shown and its record is not in VIEW state;
        ' otherwise the form closes without asking.
        If UcQuickConversionEditorDetail1.Visible And UcQuickConversionEditorDetail1.RecordState <> "VIEW" Then
            Dim dlgConfirm As DialogResult
            dlgConfirm = UcQuickConversionEditorDetail1.ProcessDataDirtyConfirmation()

            If dlgConfirm = Windows.Forms.DialogResult.Yes Then
                UcQuickConversionEditorDetail1.SaveData()
            ElseIf dlgConfirm = Windows.Forms.DialogResult.No Then
                'do nothing
            Else
                ' Any answer other than Yes or No keeps the form open on the unsaved edits.
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub frmQucikConversionEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UcQuickConversionEditorDetail1.ContainerForm = Me
        UcQuickConversionEditorList1.ContainerForm = Me

    End Sub

    Sub ShowDetail()
        UcQuickConversionEditorList1.Visible = False
        UcQuickConversionEditorDetail1.Visible = True
        ' Login mode can only be changed while the detail editor is shown.
        gbLoginMode.Enabled = True


    End Sub

End Class
