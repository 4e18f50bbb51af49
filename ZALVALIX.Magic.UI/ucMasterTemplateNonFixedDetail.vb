' Edits one delimited master template through WinForms data binding: the template sits alone in
' lstMaster behind the template binding source, and its field list feeds the grid through the
' detail binding source. AddNew, DuplicateExisting, EditExisting and ViewExisting refill
' lstMaster, repoint the detail source, set RecordState and then call ButtonState to lock or
' unlock the inputs. The Draft button writes to the draft folder directly. The Save button, and
' the confirmation prompt when IsDraft is off, go through SaveCleanData, which validates before
' writing to the view folder and logging an audit entry. ContainerForm must be set before the
' Save, Draft or Cancel buttons are used, because each of them ends by refreshing its view grid
' and showing the view.
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports System.ComponentModel
Imports System.IO
Imports System.Text


Public Class ucMasterTemplateNonFixedDetail
    Inherits ZALVALIX.Magic.UI.ucMasterTemplateNonFixedBase

    ''' <summary>
    ''' Holds at most one template, the one being edited. Each load and AddNew clears it before
    ''' adding, so the template binding source's Current is that template.
    ''' </summary>
    Dim lstMaster As New MasterTemplateNonFixedCollection
    ''' <summary>
    ''' Holds one of the MasterTemplateModule.RecordState values (View, Add or Modify) as a string.
    ''' ButtonState, the saves' audit choice and the grid's X column all branch on it.
    ''' </summary>
    Private _recordState As String
    ''' <summary>
    ''' Within this control only AddNew sets it True. It decides which path SaveToFile2 receives as
    ''' its second argument, and whether a Yes at the prompt saves a draft or runs a full save.
    ''' </summary>
    Private _isDraft As Boolean
    ''' <summary>
    ''' Position of the first forbidden character in the template name, or -1 when there is none;
    ''' the draft save and the confirmation prompt both reuse it.
    ''' </summary>
    Private isFound As Integer
    ''' <summary>
    ''' Recreated before each name check so that message E01000010 can be read from the common
    ''' resources assembly.
    ''' </summary>
    Private MsgReader As System.Resources.ResourceManager
    ''' <summary>
    ''' One-column table of output format names that backs OutputFormatCombo; it is built on Load.
    ''' </summary>
    Private _outputFormatList As New DataTable

#Region "Properites"
    ''' <summary>
    ''' Setting this alone changes no controls, so callers follow it with ButtonState.
    ''' </summary>
    Public Property RecordState() As String
        Get
            Return _recordState
        End Get
        Set(ByVal value As String)
            _recordState = value
        End Set
    End Property

    Public Property IsDraft() As Boolean
        Get
            Return _isDraft
        End Get
        Set(ByVal value As Boolean)
            _isDraft = value
        End Set
    End Property
#End Region

#Region "Events"

    ''' <summary>
    ''' Builds the format list and wires the binding sources when the control loads; the template
    ''' itself arrives later through AddNew or one of the load methods.
    ''' </summary>
    Private Sub ucMasterTemplateNonFixedDetail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The non-fixed (delimited) formats; the fixed-width ones are listed by
        ' ucMasterTemplateFixedDetail. The first row is blank so that no format can be chosen. SelectedValue is bound to
        ' OutputFormat, so stored values must match these strings exactly.
        _outputFormatList.Columns.Add("OutputFormat", GetType(String))
        _outputFormatList.Rows.Add("")
        _outputFormatList.Rows.Add(iFTSFormat.OutputFormatString)
        _outputFormatList.Rows.Add(iFTS2MultiLineFormat.OutputFormatString)
        _outputFormatList.Rows.Add(MTSFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OMAKASEFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OMAKASEFormatII.OutputFormatString)
        _outputFormatList.Rows.Add(CWSFormat.OutputFormatString)
        _outputFormatList.Rows.Add(BULKVNFormat.OutputFormatString)
        _outputFormatList.Rows.Add(GCMSFormat.OutputFormatString)
        _outputFormatList.Rows.Add(GCMSPlusFormat.OutputFormatString)
        _outputFormatList.Rows.Add(GCMSPlusISOFormat.OutputFormatString)
        _outputFormatList.Rows.Add(CMSSFormat.OutputFormatString)
        _outputFormatList.Rows.Add(iRTMSCIFormat.OutputFormatString)
        _outputFormatList.Rows.Add(iRTMSGCFormat.OutputFormatString)
        _outputFormatList.Rows.Add(iRTMSGDFormat.OutputFormatString)
        _outputFormatList.Rows.Add(iRTMSRMFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OiRTMSCIFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OiRTMSGCFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OiRTMSGDFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OiRTMSRMFormat.OutputFormatString)
        _outputFormatList.Rows.Add(CarrotCustomerDataFormat.OutputFormatString)
        _outputFormatList.Rows.Add(CarrotInvoiceDataFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OmakaseFundsTransferFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OmakaseFundsTransferInvFormat.OutputFormatString)
        _outputFormatList.Rows.Add(OmakaseCustomDuty.OutputFormatString)
        _outputFormatList.Rows.Add(OmakaseCheque.OutputFormatString)
        _outputFormatList.Rows.Add(OmakaseCheque2.OutputFormatString)
        _outputFormatList.Rows.Add(GCPFormat.OutputFormatString)
        _outputFormatList.Rows.Add(GCPInvoiceFormat.OutputFormatString)
        _outputFormatList.Rows.Add(G3BulkFormat.OutputFormatString)
        _outputFormatList.Rows.Add(G3RealtimeFormat.OutputFormatString)
        _outputFormatList.Rows.Add(CWS2_Format.OutputFormatString)
        _outputFormatList.Rows.Add(CWS2B2_Format.OutputFormatString)
        _outputFormatList.Rows.Add(IndiaNACHFormat.OutputFormatString)

        ' The table becomes the DataSource before DisplayMember and ValueMember name its single
        ' column. Both use the same column, so the text shown is also the value stored in
        ' OutputFormat.
        OutputFormatCombo.DataSource = _outputFormatList
        OutputFormatCombo.DisplayMember = "OutputFormat"
        OutputFormatCombo.ValueMember = "OutputFormat"

        ' With nothing selected, a combo gives back Nothing, not DBNull, to its String property.
        OutputFormatCombo.DataBindings("SelectedValue").DataSourceNullValue = Nothing

        ' lstMaster stays the same instance for the control's life, so its later Clear and Add
        ' calls show through this binding to the header controls.
        MasterTemplateNonFixedCollectionBindingSource.DataSource = lstMaster
        ' Mono drops the designer's DataMember, so the field grid bound its columns to the template;
        ' it is bound again once its source holds fields (AddNew and the others put the template's in).
        MasterTemplateNonFixedDetailCollectionBindingSource.DataSource = GetType(MasterTemplateNonFixedDetail)
        ' Setting DataSource to Nothing first makes the grid drop its generated columns, so
        ' assigning the binding source again rebuilds them from the detail type.
        MasterTemplateNonFixedDetailCollectionDataGridView.DataSource = Nothing
        MasterTemplateNonFixedDetailCollectionDataGridView.DataSource = MasterTemplateNonFixedDetailCollectionBindingSource

        ' With EditOnEnter, a cell goes into edit mode as soon as it becomes current, so
        ' EditingControlShowing and the DataLength key filter run without a further click.
        MasterTemplateNonFixedDetailCollectionDataGridView.EditMode = DataGridViewEditMode.EditOnEnter

    End Sub

    ''' <summary>
    ''' Switches a viewed template to Modify. ButtonState then unlocks the grid and groups and
    ''' enables the status checkbox, but keeps the name box locked because the name forms the file
    ''' path.
    ''' </summary>
    Private Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
        'when modifying, recordstate = 2
        RecordState = MasterTemplateModule.RecordState.Modify
        ButtonState(_recordState)
    End Sub

    Private Sub btnDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDraft.Click

        Try
            Dim pStr As String = ""

            MsgReader = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

            ' This test runs only while the name box is enabled, which ButtonState allows only in
            ' Add mode, so in Modify a template writes over its own file. Both the view and draft
            ' folders are checked, so a new name must be free in both.
            If TemplateNameTextBox.Enabled = True And (File.Exists(MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension) Or File.Exists(MasterTemplateViewDraftFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)) Then
                ZALVALIXExceptionManager.LogAndShowError("Template Name already exists. Please use different Template Name.", "")
                Return
            End If

            ' IndexOfAny returns the index of the first listed character or -1. An empty name
            ' skips this test and is caught by the TemplateName check below.
            isFound = TemplateNameTextBox.Text.IndexOfAny(New Char() {".", ";", "!", ",", "@", "#", "$", "%", "^", _
                                                      "&", "*", "+", "=", "/", "\", "?", "'", _
                                                      "|", ":", "<", ">", "`", "~", """"})
            If Not IsNothingOrEmptyString(TemplateNameTextBox.Text) Then
                If (isFound <> -1) Then
                    ZALVALIXExceptionManager.LogAndShowError(String.Format(MsgReader.GetString("E01000010"), "Template Name"), "")
                    Return
                End If
            End If

            ' Current is the only template in lstMaster. ApplyEdit commits the bound edits before
            ' TemplateName is checked and the file is written.
            Dim objE As MasterTemplateNonFixed = MasterTemplateNonFixedCollectionBindingSource.Current
            objE.ApplyEdit()

            If IsNothingOrEmptyString(objE.TemplateName) Then
                ZALVALIXExceptionManager.LogAndShowError("Please fill in Template Name field.", "")
                Return
            End If

            ' A draft save never runs SaveCleanData, so the field-row, GCMS and Currency rules are
            ' not applied here; only the name rules above are.
            objE.IsDraft = True
            ' for SaveFile2
            If Not IsDraft Then
                pStr = MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension
            End If

            ' The draft-folder path is the target. The second argument is the view-folder path
            ' unless the control's IsDraft is True, in which case it stays empty.
            objE.SaveToFile2(MasterTemplateViewDraftFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension, pStr)

            If Not IsDraft Then
                pStr = MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension
            End If

            ' audit trail
            If RecordState = MasterTemplateModule.RecordState.Add Then
                ' Add logs a creation and any other state logs a change; both entries name the
                ' view-folder path.
                Log_CreateMasterTemplate(frmLogin.GsUserName, MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)
            Else
                Log_ModifyMasterTemplate(frmLogin.GsUserName, MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)
            End If

            MessageBox.Show("Master Template saved successfully", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ErrorProvider1.Clear()

            ' The list is refreshed before the view is shown, so the saved template appears in it.
            ContainerForm.ucMTNonFixedView1.PopulateViewGrid()
            ContainerForm.ShowView()

        Catch ex As Exception
            ' An exception from the checks, SaveToFile2 or logging that is raised before the view
            ' is shown leaves the editor open with its edits.
            ZALVALIXExceptionManager.LogAndShowError("Failed to save Template!", ex.Message)
        End Try


    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Try

            ' This is the same Add-only duplicate-name check as the draft save; the
            ' forbidden-character test is not repeated here.
            If TemplateNameTextBox.Enabled = True And (File.Exists(MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension) Or File.Exists(MasterTemplateViewDraftFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)) Then
                ZALVALIXExceptionManager.LogAndShowError("Template Name already exists. Please use different Template Name.", "")
                Return
            End If
            Dim objE As MasterTemplateNonFixed = MasterTemplateNonFixedCollectionBindingSource.Current
            objE.ApplyEdit()

            ' A full save needs at least one field row; a draft save does not.
            If objE.MasterTemplateNonFixedDetailCollection.Count = 0 Then
                ZALVALIXExceptionManager.LogAndShowError("Please fill in datagrid.", "")
                Return
            End If

            ' SaveCleanData shows its own messages when it fails, so only success is reported
            ' here, and only success leaves the editor.
            If SaveCleanData(objE) Then
                MessageBox.Show("Master Template saved successfully", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ContainerForm.ucMTNonFixedView1.PopulateViewGrid()
                ContainerForm.ShowView()
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Failed to save Template!", ex.Message)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        'If Record State =1, direct cancel to view page
        If RecordState = MasterTemplateModule.RecordState.View Then

            ' View mode has nothing to save, so it goes back to the refreshed list without a
            ' prompt.
            ContainerForm.ucMTNonFixedView1.PopulateViewGrid()
            ContainerForm.ShowView()

        Else
            ' Only Yes or No from the prompt leads back to the list. Any other result, including
            ' Cancel after a failed save, keeps the editor open with its edits.
            Dim result As DialogResult = ProcessDataDirtyConfirmation()

            If result = DialogResult.Yes Then
                ContainerForm.ucMTNonFixedView1.PopulateViewGrid()
                ContainerForm.ShowView()
            ElseIf result = DialogResult.No Then
                ContainerForm.ucMTNonFixedView1.PopulateViewGrid()
                ContainerForm.ShowView()
            Else
                ' DialogResult.Cancel Do nothing. 

            End If
        End If

        ' Error marks are cleared on every path, including when the editor stays open.
        ErrorProvider1.Clear()

    End Sub

#End Region

#Region "Grid Events"

    Private Sub MasterTemplateNonFixedDetailCollectionDataGridView_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MasterTemplateNonFixedDetailCollectionDataGridView.CellContentClick

        ' Only clicks on data rows in the column headed X count; e.RowIndex is -1 for a header
        ' click.
        If e.RowIndex >= 0 And MasterTemplateNonFixedDetailCollectionDataGridView.Columns(e.ColumnIndex).HeaderText = "X" Then

            If Not _recordState = MasterTemplateModule.RecordState.View Then

                If Not MasterTemplateNonFixedDetailCollectionDataGridView.Item(e.ColumnIndex, e.RowIndex).Value Is Nothing Then

                    If Not MasterTemplateNonFixedCollectionBindingSource.Current Is Nothing Then

                        ' The detail binding source's Current is taken as the field to remove. The
                        ' prompt's default button is No.
                        Dim objChild As MasterTemplateNonFixedDetail = MasterTemplateNonFixedDetailCollectionBindingSource.Current
                        Dim response As DialogResult = MessageBox.Show(String.Format("Are you sure you want to remove field name: {0}?", objChild.FieldName), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                        If response = DialogResult.Yes Then
                            ' List-changed events are held back during the removal, and a single
                            ' ResetBindings(False) then redraws the grid once the row is gone.
                            MasterTemplateNonFixedDetailCollectionBindingSource.RaiseListChangedEvents = False
                            MasterTemplateNonFixedDetailCollectionBindingSource.RemoveCurrent()
                            MasterTemplateNonFixedDetailCollectionBindingSource.RaiseListChangedEvents = True
                            MasterTemplateNonFixedDetailCollectionBindingSource.ResetBindings(False)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub MasterTemplateNonFixedDetailCollectionDataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles MasterTemplateNonFixedDetailCollectionDataGridView.EditingControlShowing

        ' The grid reuses one TextBox editing control for its text cells, so the handler is
        ' removed before it is added or it would run twice. For other columns it is removed, so
        ' only DataLength is limited to integers.
        If e.Control.GetType().ToString() = "System.Windows.Forms.DataGridViewTextBoxEditingControl" Then

            Dim tb As TextBox = e.Control

            If MasterTemplateNonFixedDetailCollectionDataGridView.Columns(MasterTemplateNonFixedDetailCollectionDataGridView.CurrentCell.ColumnIndex).DataPropertyName = "DataLength" Then
                RemoveHandler tb.KeyPress, AddressOf IntegerTextBox_KeyPress
                AddHandler tb.KeyPress, AddressOf IntegerTextBox_KeyPress
            Else
                RemoveHandler tb.KeyPress, AddressOf IntegerTextBox_KeyPress
            End If
        End If

    End Sub

    Private Sub MasterTemplateNonFixedDetailCollectionDataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MasterTemplateNonFixedDetailCollectionDataGridView.CellEnter

        AddFromNewRow(CType(sender, DataGridView), e)

    End Sub


#End Region

#Region "UpDown/DownButton"
    ''' <summary>
    ''' After swapRows, the current cell moves to column 0 of the row above unless the current row
    ''' is already the first. Any exception, such as having no current row, is ignored.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Try
            With MasterTemplateNonFixedDetailCollectionDataGridView
                .CurrentRow.Selected = True
                swapRows(MasterTemplateNonFixedDetailCollectionDataGridView, mode.up)
                If .CurrentRow.Index <> 0 Then
                    .CurrentCell = .Item(0, .CurrentRow.Index - 1)
                End If
            End With
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Try
            With MasterTemplateNonFixedDetailCollectionDataGridView
                .CurrentRow.Selected = True
                swapRows(MasterTemplateNonFixedDetailCollectionDataGridView, mode.down)
                ' Example: four field rows plus the new-row placeholder give Rows.Count 5. From
                ' index 2 the test is 3 <> 4, so the cell moves to index 3. From index 3 it is 4 =
                ' 4, so the cell stays and never lands on the placeholder.
                If .CurrentRow.Index + 1 <> (.Rows.Count - 1) Then
                    .CurrentCell = .Item(0, .CurrentRow.Index + 1)
                End If
            End With
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
#End Region


#Region "Private Method"

    ''' <summary>
    ''' ValidateAllControl also calls this for every leaf control, passing Nothing as e. A control
    ''' with no active binding is left unchanged.
    ''' </summary>
    Private Sub Control_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TemplateNameTextBox.Validated, _
                                                                                               DescriptionTextBox.Validated, _
                                                                                               EnclosureCharacterTextBox.Validated, _
                                                                                               CustomerOutputExtensionTextBox.Validated
        ' If there are DataError in the relate object of the control.
        ' Display the error message. Else, Clear the error message.

        Dim ctlSender As Control = CType(sender, Control)
        Dim objE As MasterTemplateNonFixed = MasterTemplateNonFixedCollectionBindingSource.Current
        Dim b As Binding

        ' Iterate through all Bindng object in the control. (Normally have 1 binding object only)
        ' If binding is successful
        ' Retrieve the DataError message from the binding object (Retrieve form object's DataErrorInfo.Item(bindingInfo.BindingMemberInfo.BindingField)
        ' Display the DataError message with an ErrorProcider.
        For Each b In ctlSender.DataBindings
            If b.IsBinding Then
                ' The template is read through IDataErrorInfo, so the message is the one it gives
                ' for the bound property's name.
                Dim ce As IDataErrorInfo = objE
                ErrorProvider1.SetError(ctlSender, ce.Item(b.BindingMemberInfo.BindingField))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first and passes only controls with no children to
    ''' Control_Validated, so a container's own bindings are skipped.
    ''' </summary>
    Private Sub ValidateAllControl(ByVal ctl As Control)

        Dim ctlChild As Control
        For Each ctlChild In ctl.Controls
            If ctlChild.Controls.Count > 0 Then
                ValidateAllControl(ctlChild)
            Else
                Control_Validated(ctlChild, Nothing)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Tests the text as it would read with the key added at the end. For example, '12' plus '5'
    ''' gives '125', which parses, so the key is kept. '12' plus 'a' fails, as does a leading '-' or
    ''' a digit after '2147483647' that would pass the Integer range, so those keys are dropped.
    ''' Backspace always gets through.
    ''' </summary>
    Private Sub IntegerTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim t As TextBox = sender
        Dim s As String = t.Text & e.KeyChar
        Dim y As Integer

        ' If Parse is unsuccessful mark handled as true to ignore the key (= discard key stroke)
        If Integer.TryParse(s, y) = False Then
            If e.KeyChar <> vbBack Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Anything other than View counts as editable, so Add and Modify share the unlocked layout.
    ''' The name box and status checkbox are then set for each mode.
    ''' </summary>
    Private Sub ButtonState(ByVal pMode As String)
        ' Set button state.
        If pMode = MasterTemplateModule.RecordState.View Then
            ' Set the button state.
            btnModify.Enabled = True
            btnSave.Enabled = False
            btnDraft.Enabled = False
            btnUp.Enabled = False
            btnDown.Enabled = False
            ' Set resource (System.Windows.Forms. DataGridView)
            MasterTemplateNonFixedDetailCollectionDataGridView.ReadOnly = True
            MasterTemplateNonFixedDetailCollectionDataGridView.AllowUserToDeleteRows = False
            MasterTemplateNonFixedDetailCollectionDataGridView.AllowUserToAddRows = False
            ' Set resource (System.Windows.Forms. GroupBox)
            grpTemplate.Enabled = False
            grpOutput.Enabled = False
        Else
            ' Set the button state.
            btnModify.Enabled = False
            btnSave.Enabled = True
            btnDraft.Enabled = True
            btnUp.Enabled = True
            btnDown.Enabled = True
            ' Set resource (System.Windows.Forms. DataGridView)
            MasterTemplateNonFixedDetailCollectionDataGridView.ReadOnly = False
            MasterTemplateNonFixedDetailCollectionDataGridView.AllowUserToDeleteRows = True
            ' Turning the placeholder row on here ends the off state that AddNew sets before it
            ' changes the template list.
            MasterTemplateNonFixedDetailCollectionDataGridView.AllowUserToAddRows = True
            ' Set resource (System.Windows.Forms. GroupBox)
            grpTemplate.Enabled = True
            grpOutput.Enabled = True
        End If

        ' Set textbox enable mode.
        If pMode = MasterTemplateModule.RecordState.Add Then
            ' Only enable if the record status is "Add"
            TemplateNameTextBox.Enabled = True
            ' The name is editable only in Add because it forms the saved file name; this is also
            ' what switches on the duplicate-name checks in the saves.
            TemplateNameTextBox.Focus()
        Else
            TemplateNameTextBox.Enabled = False
            DescriptionTextBox.Focus()
        End If

        ' Set checkbox enable mode.
        If pMode = MasterTemplateModule.RecordState.Modify Then
            ' Only enable if the record status is "Modify"
            TemplateStatusCheckBox.Enabled = True
        Else
            ' Status can be changed only in Modify. AddNew sets it True after this call, and a
            ' duplicated template keeps the status it was loaded with.
            TemplateStatusCheckBox.Enabled = False
        End If
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Loads a saved template as the start of a new one, in Add mode with ' Copy' added to the
    ''' name. For example, 'Payroll' becomes 'Payroll Copy', and the saves then test that name
    ''' against both folders.
    ''' </summary>
    Public Sub DuplicateExisting(ByVal fileName As String)

        Try
            RecordState = MasterTemplateModule.RecordState.Add

            ' Binding events are held back while lstMaster is emptied and refilled; one
            ' ResetBindings(False) afterwards moves the bound controls to the loaded template.
            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = False
            lstMaster.Clear()

            Dim objE As MasterTemplateNonFixed = New MasterTemplateNonFixed().LoadFromFile2(fileName)
            lstMaster.Add(objE)
            ' The grid follows the loaded template's own field collection, so grid edits change
            ' that object directly.
            MasterTemplateNonFixedDetailCollectionBindingSource.DataSource = objE.MasterTemplateNonFixedDetailCollection

            ' Append the text to designate copy. Then validate
            objE.TemplateName &= " Copy"
            ' The name box is set directly, since list events are still held back at this point.
            TemplateNameTextBox.Text = objE.TemplateName
            objE.Validate()

            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
            MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)

            ButtonState(_recordState)

        Catch ex As Exception
            ' Log the exception.
            ' Message box (Generic)
            ZALVALIXExceptionManager.LogAndShowError("", ex.Message)
            ' On failure, events are turned back on so later loads still update the controls, and
            ' the view is shown in place of a half-loaded editor.
            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
            MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)
            ContainerForm.ShowView()

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same load steps as DuplicateExisting but in Modify mode and keeping the stored
    ''' name. ButtonState locks the name box, so the save targets the same file name.
    ''' </summary>
    Public Sub EditExisting(ByVal fileName As String)
        ' This is used to perform modify task.

        Try
            RecordState = MasterTemplateModule.RecordState.Modify

            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = False
            lstMaster.Clear()

            Dim objE As MasterTemplateNonFixed = New MasterTemplateNonFixed().LoadFromFile2(fileName)
            lstMaster.Add(objE)
            MasterTemplateNonFixedDetailCollectionBindingSource.DataSource = objE.MasterTemplateNonFixedDetailCollection

            objE.Validate()

            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
            MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)

            ButtonState(_recordState)
        Catch ex As Exception
            ' Log the exception.
            ' Message box (Generic)
            ZALVALIXExceptionManager.LogAndShowError("", ex.Message)
            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
            MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)
            ContainerForm.ShowView()
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same load steps in View mode, so ButtonState makes the grid read-only, disables
    ''' both groups and leaves only Modify enabled.
    ''' </summary>
    Public Sub ViewExisting(ByVal fileName As String)
        ' Set recordState to 1 for displaying audit trail. 
        Try
            RecordState = MasterTemplateModule.RecordState.View

            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = False
            lstMaster.Clear()

            Dim objE As MasterTemplateNonFixed = New MasterTemplateNonFixed().LoadFromFile2(fileName)
            lstMaster.Add(objE)
            MasterTemplateNonFixedDetailCollectionBindingSource.DataSource = objE.MasterTemplateNonFixedDetailCollection

            objE.Validate()

            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
            MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)

            ButtonState(_recordState)

        Catch ex As Exception
            ' Log the exception.
            ' Message box (Generic)
            ZALVALIXExceptionManager.LogAndShowError("", ex.Message)
            MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
            MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)
            ContainerForm.ShowView()

        End Try

    End Sub

    ''' <summary>
    ''' Starts a new template in Add mode with IsDraft set. The template is enabled.
    ''' </summary>
    Public Sub AddNew()

        ' Define a single object in a new Collection.
        ' Add the record into the collection object.
        ' Put a placeholder for user input.

        ' Assign Value (New)

        Dim objE As MasterTemplateNonFixed = New MasterTemplateNonFixed
        ' Spec change
        IsDraft = True
        ' Add mode unlocks the name box and switches on the duplicate-name checks. With IsDraft
        ' True, a Yes at the prompt saves a draft, and a full save passes the draft path as
        ' SaveToFile2's second argument.
        RecordState = MasterTemplateModule.RecordState.Add
        ' End spec change
        ' The collection always holds this single template, which the binding source exposes as
        ' Current. Mono's grid adds a detail row when its new-row placeholder becomes current
        ' while the template list changes, so the placeholder is off until ButtonState.
        MasterTemplateNonFixedDetailCollectionDataGridView.AllowUserToAddRows = False
        lstMaster.Clear()
        lstMaster.Add(objE)
        ' The grid is pointed at the new template's empty field collection before ButtonState
        ' turns the placeholder row back on.
        MasterTemplateNonFixedDetailCollectionBindingSource.DataSource = objE.MasterTemplateNonFixedDetailCollection

        ' Set button state
        ButtonState(_recordState)

        ' Set after ButtonState, so a new template starts enabled while its status checkbox stays
        ' locked in Add mode.
        objE.TemplateStatus = True

    End Sub

    ''' <summary>
    ''' Validates a template and writes it to the view folder, returning True only after the write
    ''' and the audit entry. The checks run in order: IsSavable, then the GCMS required fields, then
    ''' the Currency default rules. The first failure shows a message and returns False.
    ''' </summary>
    Private Function SaveCleanData(ByRef objE As MasterTemplateNonFixed) As Boolean


        Dim pStr As String = ""

        ' Validate all the object inside the collection.
        objE.Validate()

        If objE.IsSavable Then
            ' A GCMS template needs fields named exactly 'Settlement Account No', 'Currency' and
            ' 'Remittance Amount'. Each flag stays True once set, and the loop stops when all
            ' three are found. For example, with only Currency and Remittance Amount present,
            ' IsSAExists stays False and the save is refused.
            If objE.OutputFormat = GCMSFormat.OutputFormatString Then
                Dim IsSAExists, IsCurrencyExists, IsRemittanceAmount As Boolean
                For Each mtfDetail As MasterTemplateNonFixedDetail In objE.MasterTemplateNonFixedDetailCollection
                    'check for all mandatories, save after all check ends
                    If Not IsSAExists Then
                        IsSAExists = IIf(mtfDetail.FieldName = "Settlement Account No", True, False)
                    End If

                    If Not IsCurrencyExists Then
                        IsCurrencyExists = IIf(mtfDetail.FieldName = "Currency", True, False)
                    End If

                    If Not IsRemittanceAmount Then
                        IsRemittanceAmount = IIf(mtfDetail.FieldName = "Remittance Amount", True, False)
                    End If

                    If IsSAExists And IsCurrencyExists And IsRemittanceAmount Then
                        Exit For
                    End If
                Next
                If Not IsSAExists Or Not IsCurrencyExists Or Not IsRemittanceAmount Then
                    ZALVALIXExceptionManager.LogAndShowError("Field Names Settlement Account No, Currency, Remittance Amount  should exist when output format is GCMS", "")
                    Return False
                End If

            End If
            ' For every format except SOAPPL, each field named Currency in any letter case that
            ' has a default is checked. The default may be a comma list. A part holding '-' must
            ' have no more than DataLength characters before the '-' and a number in the next
            ' piece. For example, with DataLength 3, 'USD-2,EUR-2' passes, 'USDX-2' is too long
            ' and 'USD-X' fails.
            If objE.OutputFormat <> "SOAPPL" Then

                Dim Validate As Boolean = False
                Dim lst() As String
                Dim lst1() As String
                Dim sDefault As String
                For Each mtfDetail As MasterTemplateNonFixedDetail In objE.MasterTemplateNonFixedDetailCollection
                    If UCase(mtfDetail.FieldName) = "CURRENCY" Then
                        If Not IsNothingOrEmptyString(mtfDetail.DefaultValue) Then
                            If (Not mtfDetail.DefaultValue.IndexOfAny(",".ToCharArray()) = -1) Then  'check the , and the -
                                lst = mtfDetail.DefaultValue.Split(",")
                                For Each item As String In lst
                                    If Not item.IndexOfAny("-".ToCharArray()) = -1 Then
                                        lst1 = item.Split("-")
                                        If mtfDetail.DataLength.Value < lst1(0).Length Then  ' According to data length
                                            Validate = True
                                            Exit For
                                        Else
                                            If Not IsNumeric(lst1(1)) Then   'check if it is number
                                                Validate = True
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' A comma-list part without '-' is checked only for
                                        ' length, not for being numeric.
                                        If mtfDetail.DataLength.Value < item.Length Then  ' According to data length
                                            Validate = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            Else
                                If Not mtfDetail.DefaultValue.IndexOfAny("-".ToCharArray()) = -1 Then  'if there is - only 
                                    lst1 = mtfDetail.DefaultValue.Split("-")
                                    If mtfDetail.DataLength.Value < lst1(0).Length Then  ' According to data length
                                        Validate = True
                                        Exit For
                                    Else
                                        If Not IsNumeric(lst1(1)) Then   'check if it is number
                                            Validate = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    ' A single value with no '-' and no ',' must be numeric as
                                    ' well as within DataLength, so with DataLength 3, '123'
                                    ' passes and 'USD' fails.
                                    sDefault = mtfDetail.DefaultValue
                                    If mtfDetail.DataLength.Value < sDefault.Length Then  ' According to data length
                                        Validate = True
                                        Exit For
                                    Else
                                        If Not IsNumeric(sDefault) Then   'check if it is number
                                            Validate = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Validate being True means one Currency field failed, so the outer loop
                        ' stops at the first failure.
                        If Validate Then
                            Exit For
                        End If
                    End If
                Next
                If Validate Then
                    ZALVALIXExceptionManager.LogAndShowError("If the Field Name is 'Currency' and Output Format <> 'SOAPPL' and if any of the Default Value contains '-', then whatever to the left of the '-' should not exceed the DataLength and whatever to the right of '-' should be numeric.", "")
                    Return False
                End If
            Else  'when output format is SOAPPL, if the field name is 'Currency', default value can contain only numbers
                ' For SOAPPL, each comma part, or else the whole default, must be numeric and no
                ' longer than DataLength. For example, with DataLength 3, '1,22' passes, while
                ' '1,2222' and '1,A' fail.
                Dim Validate As Boolean = False
                Dim lst() As String
                Dim sDefault As String
                For Each mtfDetail As MasterTemplateNonFixedDetail In objE.MasterTemplateNonFixedDetailCollection
                    If UCase(mtfDetail.FieldName) = "CURRENCY" Then
                        If (Not mtfDetail.DefaultValue.IndexOfAny(",".ToCharArray()) = -1) Then  'check the , and the -
                            lst = mtfDetail.DefaultValue.Split(",")
                            For Each item As String In lst
                                If Not IsNumeric(item) Then    'is number
                                    Validate = True
                                    Exit For
                                Else
                                    If mtfDetail.DataLength.Value < item.Length Then  ' According to data length
                                        Validate = True
                                        Exit For
                                    End If
                                End If
                            Next
                        Else

                            sDefault = mtfDetail.DefaultValue.ToString
                            If mtfDetail.DataLength.Value < sDefault.Length Then  ' According to data length
                                Validate = True
                                Exit For
                            Else
                                If Not IsNumeric(sDefault) Then   'check if it is number
                                    Validate = True
                                    Exit For
                                End If
                            End If
                        End If

                        If Validate Then
                            Exit For
                        End If
                    End If
                Next
                If Validate Then
                    ZALVALIXExceptionManager.LogAndShowError("If the Field Name is 'Currency' and Output Format = 'SOAPPL' then each of Default Value should be numeric and should not exceed data length.", "")
                    Return False
                End If

            End If
            ' When IsDraft is True, the draft-folder path goes in as SaveToFile2's second
            ' argument; otherwise that argument stays empty.
            If IsDraft Then
                pStr = MasterTemplateViewDraftFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension
            End If

            ' The object is marked final before it is written, the opposite of what the draft save
            ' does.
            objE.IsDraft = False
            objE.SaveToFile2(MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension, pStr)

            ' audit trail
            If RecordState = MasterTemplateModule.RecordState.Add Then
                Log_CreateMasterTemplate(frmLogin.GsUserName, MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)
            Else
                Log_ModifyMasterTemplate(frmLogin.GsUserName, MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)
            End If


            Return True
        Else
            Dim error_msg As StringBuilder = New StringBuilder
            Dim warning_msg As StringBuilder = New StringBuilder
            Dim arr_object_warn() As String
            Dim objE_MTFD_warn As String

            ' Display Master Template Fixed error msg
            Dim warning_id As IDataErrorInfo = objE
            ' The first non-blank line found, taken from the template or else from its fields in
            ' order, becomes the main error text, and every later line goes to the detail text.
            ' Lines from fields are prefixed with their Position.
            Dim warning_item As String = warning_id.Error
            If Not IsNothingOrEmptyString(warning_item) Then
                arr_object_warn = warning_item.Split(Environment.NewLine)

                ' Loop through the array,
                For Each warn As String In arr_object_warn
                    If error_msg.Length > 0 Then
                        If warn.Trim.Length > 0 Then
                            warning_msg.AppendLine(String.Format("{0}", warn))
                        End If
                    Else
                        If warn.Trim.Length > 0 Then
                            error_msg.AppendLine(String.Format("{0}", warn))
                        End If
                    End If

                Next
            End If

            For Each objE_MTFD As MasterTemplateNonFixedDetail In objE.MasterTemplateNonFixedDetailCollection
                ' Declare a IDataErrorInfo and assign the pair of sample value and sample type
                warning_id = objE_MTFD
                warning_item = warning_id.Error
                If error_msg.Length = 0 Then
                    If Not IsNothingOrEmptyString(warning_item) Then
                        arr_object_warn = warning_item.Split(Environment.NewLine)
                        For Each objE_MTFD_warn In arr_object_warn
                            If error_msg.Length > 0 Then
                                If objE_MTFD_warn.Trim.Length > 0 Then
                                    warning_msg.AppendLine(String.Format("Template Detail (Position: {0}) - {1}", objE_MTFD.Position, objE_MTFD_warn))
                                End If
                            Else
                                If objE_MTFD_warn.Trim.Length > 0 Then
                                    error_msg.AppendLine(String.Format("Template Detail (Position: {0}) - {1}", objE_MTFD.Position, objE_MTFD_warn))
                                End If
                            End If
                        Next
                    End If
                Else
                    If Not IsNothingOrEmptyString(warning_item) Then
                        arr_object_warn = warning_item.Split(Environment.NewLine)
                        For Each objE_MTFD_warn In arr_object_warn
                            If objE_MTFD_warn.Trim.Length > 0 Then
                                warning_msg.AppendLine(String.Format("Template Detail (Position: {0}) - {1}", objE_MTFD.Position, objE_MTFD_warn))
                            End If
                        Next
                    End If
                End If
            Next

            ' Display all messages of business object.
            ZALVALIXExceptionManager.LogAndShowError(error_msg.ToString, warning_msg.ToString)

            ' column highlight mark.
            ValidateAllControl(Me)


            ' False leaves the editor open, with each bound control already marked with its own
            ' error by ValidateAllControl.
            Return False

        End If

    End Function

    ''' <summary>
    ''' Returns the user's answer to the prompt. It returns Cancel when the name is empty or a full
    ''' save fails, and None when the template is unchanged; btnCancel decides from this value
    ''' whether to leave the editor.
    ''' </summary>
    Public Function ProcessDataDirtyConfirmation() As DialogResult

        Dim result As DialogResult = DialogResult.None
        Dim objE As MasterTemplateNonFixed
        Dim pStr As String = ""


        MsgReader = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

        ' Retrieve the current binding object from the ui bindingsource Object.
        objE = MasterTemplateNonFixedCollectionBindingSource.Current

        ' Show a prompt for confirmation before save and exit the Add, Edit mode. or proceed to View_List mode.
        If Not objE Is Nothing Then
            ' Only a dirty template brings up the prompt. The default is the third button, Cancel,
            ' so pressing Enter keeps editing.
            If objE.IsDirty Then
                result = MessageBox.Show("Data has been changed. Do you want to save the data?", "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                If result = DialogResult.Yes Then

                    If TemplateNameTextBox.Enabled = True And (File.Exists(MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension) Or File.Exists(MasterTemplateViewDraftFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)) Then
                        ZALVALIXExceptionManager.LogAndShowError("Template Name already exists. Please use different Template Name.", "")
                        Exit Function
                    End If

                    isFound = TemplateNameTextBox.Text.IndexOfAny(New Char() {".", ";", "!", ",", "@", "#", "$", "%", "^", _
                                                              "&", "*", "+", "=", "/", "\", "?", "'", _
                                                              "|", ":", "<", ">", "`", "~", """"})
                    If Not IsNothingOrEmptyString(TemplateNameTextBox.Text) Then
                        If (isFound <> -1) Then
                            ZALVALIXExceptionManager.LogAndShowError(String.Format(MsgReader.GetString("E01000010"), ""), "")
                            Exit Function
                        End If
                    End If

                    If IsNothingOrEmptyString(objE.TemplateName) Then
                        ZALVALIXExceptionManager.LogAndShowError("Please fill in Template Name field.", "")
                        Return DialogResult.Cancel
                    End If

                    objE.ApplyEdit()

                    ' With IsDraft set, Yes writes to the draft folder, passing the view-folder
                    ' path as the second argument, and logs the save. Otherwise it runs
                    ' SaveCleanData with all its checks.
                    If IsDraft Then
                        pStr = MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension
                        objE.IsDraft = True
                        objE.SaveToFile2(MasterTemplateViewDraftFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension, pStr)
                        If RecordState = MasterTemplateModule.RecordState.Add Then
                            Log_CreateMasterTemplate(frmLogin.GsUserName, MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)
                        Else
                            Log_ModifyMasterTemplate(frmLogin.GsUserName, MasterTemplateViewFolder & TemplateNameTextBox.Text & MasterTemplateFileExtension)
                        End If
                    Else
                        If Not SaveCleanData(objE) Then
                            Return DialogResult.Cancel
                        End If
                    End If
                ElseIf result = DialogResult.No Then
                    ' Cancel the user's edit.
                    objE.CancelEdit()
                Else
                    'Do nothing. let the dirty data remain for further editing.
                End If
            Else
            End If
        Else
            ' No current template means nothing was loaded. The exception passes to the caller,
            ' and btnCancel does not catch it.
            Throw New MagicException("System do not able to retrieve current binding object.")
        End If

        Return result

    End Function

#End Region

#Region "Private Method"

    Private Sub OutputFormatCombo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutputFormatCombo.SelectedValueChanged

        ' CStr turns the bound value into text for the comparison. For MYGIROReconciliation the
        ' encryption box is cleared and locked; any other value only re-enables it and keeps its
        ' checked state.
        If CStr(OutputFormatCombo.SelectedValue) = "MYGIROReconciliation" Then
            EncryptCustomerOutputFileCheckBox.Enabled = False
            EncryptCustomerOutputFileCheckBox.Checked = False
        Else
            EncryptCustomerOutputFileCheckBox.Enabled = True
        End If

    End Sub

#End Region
End Class
