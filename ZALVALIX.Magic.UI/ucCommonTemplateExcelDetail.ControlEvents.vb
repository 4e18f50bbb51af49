' Handles the events of an Excel common-template editor and keeps the shared _dataModel and the
' bsDetailCollection binding source in step with the screen. Radio buttons, combos and check boxes
' write fixed string or flag values into _dataModel, and the advice options also enable or disable
' their text boxes. Fields are mapped by dragging rows between dgvSource and dgvBank; the drag
' carries a "Kind;rowIndex" string, and both drop targets call DoMapping with the source row first
' and the bank row second. The six setting grids share one delete pattern that removes the clicked
' entry from the matching _dataModel collection and then refreshes the bindings once. Other
' handlers fill combo editors from lookup readers or sample data, load a dropped Excel sample
' file, and limit column-letter boxes to letters.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.Common
Imports System.Data.SqlServerCe
Imports System.Text
Imports System.IO
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports Microsoft.Reporting.WinForms

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase


    ''' <summary>
    ''' Runs only when IsDataSavable returns True and a master template is selected. It builds a
    ''' file-format object for that template's output format from the current _dataModel values,
    ''' opens frmPreview with it, and then hides the preview control's consolidate, convert,
    ''' print-error and report buttons, so this screen only offers viewing.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Dim bSavable As Boolean = IsDataSavable()
        If (bSavable = True) Then
            If bsOutputTemplate.Current Is Nothing Then Exit Sub
            Dim oTemplate As MasterTemplateList = bsOutputTemplate.Current               'Pick the Master Template
            ' CreateFileFormat picks the concrete format from the template's OutputFormat, while
            ' the template names, sample file and worksheet come from the editor's model.
            Dim bfo As BaseFileFormat = BaseFileFormat.CreateFileFormat(oTemplate.OutputFormat)
            bfo.CommonTemplateName = _dataModel.CommonTemplateName
            bfo.MasterTemplateName = _dataModel.OutputTemplate
            bfo.SourceFileName = _dataModel.SampleSourceFile
            bfo.WorksheetName = _dataModel.WorksheetName
            ' The preview sets these options to zero, empty and False instead of reading them from
            ' the model; ValueDate still gets today's date even though UseValueDate is off.
            bfo.TransactionEndRow = 0
            bfo.RemoveRowsFromEnd = 0
            bfo.EliminatedCharacter = ""
            bfo.UseValueDate = False
            bfo.ValueDate = DateTime.Today()

            frmPreview.ShowPreview(_dataModel, oTemplate, False, Nothing, bfo)
            ' These buttons are hidden on the shared preview control only for previews started
            ' from this editor.
            frmPreview.UcCommonTemplatePreview1.btnConsolidate.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnConvert.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnPrintError.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnPrintIFTS2Report.Visible = False
        Else
            Exit Sub
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ConfirmBeforeCloseAndCancel()
    End Sub

    ''' <summary>
    ''' Each toggle writes an audit entry with the logged-in user name and the template's full path:
    ''' CommonTemplateExcelFolder combined with the name box text, followed by
    ''' CommonTemplateFileExtension. For example, the name Payroll gives the folder path plus
    ''' Payroll plus the extension.
    ''' </summary>
    Private Sub chkEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnable.CheckedChanged
        If chkEnable.Checked Then
            Log_EnableCommonTemplate(frmLogin.GsUserName, System.IO.Path.Combine(CommonTemplateExcelFolder, txtTemplateName.Text) & CommonTemplateFileExtension)
        Else
            Log_DisableCommonTemplate(frmLogin.GsUserName, System.IO.Path.Combine(CommonTemplateExcelFolder, txtTemplateName.Text) & CommonTemplateFileExtension)
        End If
    End Sub

    Private Sub cboOutputTemplate_LostFocus(sender As Object, e As EventArgs) Handles cboOutputTemplate.LostFocus
        ' Re-checks the record indicator controls each time focus leaves the output template
        ' combo, so they follow the template that was last chosen.
        EnableDisableRecordIndicator()
    End Sub

    Private Sub cboDateSep_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDateSep.SelectedIndexChanged
        ' Does nothing before a model is loaded. With "No Space" the zeros-in-date flag is forced
        ' on and its box is locked; any other separator unlocks the box but leaves the flag at its
        ' current value.
        If _dataModel IsNot Nothing Then
            If cboDateSep.Text = "No Space" Then
                _dataModel.IsZerosInDate = True
                chkZerosInDate.Enabled = False
            Else
                chkZerosInDate.Enabled = True
            End If
        End If
    End Sub


    'Drag and drop

    Private Sub dgvSource_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvSource.MouseDown
        ' HitTest gives RowIndex -1 for headers and empty space, so only a press on a data row
        ' starts a drag. The payload is a plain string, for example "SourceFields;4" for the fifth
        ' source row.
        Dim rowIndex As Integer = dgvSource.HitTest(e.X, e.Y).RowIndex
        If rowIndex > -1 Then
            dgvBank.DoDragDrop(String.Format("SourceFields;{0}", rowIndex), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Drop target for source rows. The payload is split on ";" to recover the source row index,
    ''' the screen drop point is converted to grid coordinates, and the bank row under it is found.
    ''' A drop outside any row gives -1, which is passed on to DoMapping unchanged.
    ''' </summary>
    Private Sub dgvBank_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvBank.DragDrop
        Dim dragged As String = e.Data.GetData(Type.GetType("System.String"))
        If Not dragged.StartsWith("SourceFields") Then
            Exit Sub
        Else
            Dim itemIndex As Integer = Convert.ToInt32(dragged.Split(";")(1))
            Dim dropLocation As Point = dgvBank.PointToClient(New Point(e.X, e.Y))
            Dim rowIndex As Integer = dgvBank.HitTest(dropLocation.X, dropLocation.Y).RowIndex
            DoMapping(itemIndex, rowIndex)
        End If
    End Sub

    Private Sub dgvBank_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvBank.DragOver
        ' A copy cursor is shown only for string payloads from the source grid; the Nothing check
        ' covers drags that carry no string, such as files.
        Dim dragged As String = e.Data.GetData(Type.GetType("System.String"))
        If dragged IsNot Nothing AndAlso dragged.StartsWith("SourceFields") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub dgvBank_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvBank.MouseDown
        ' Mirror of the source-grid press: a press on a data row starts a drag whose payload is
        ' "BankFields;<row>".
        Dim rowIndex As Integer = dgvBank.HitTest(e.X, e.Y).RowIndex
        If rowIndex > -1 Then
            If rowIndex > -1 Then
                dgvSource.DoDragDrop(String.Format("BankFields;{0}", rowIndex), DragDropEffects.Copy)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reverse direction: here the payload index is the bank row and the drop row is the source
    ''' row, so the arguments are swapped to keep the DoMapping(source, bank) order.
    ''' </summary>
    Private Sub dgvSource_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvSource.DragDrop
        Dim dragged As String = e.Data.GetData(Type.GetType("System.String"))
        If Not dragged.StartsWith("BankFields") Then
            Exit Sub
        Else
            Dim itemIndex As Integer = Convert.ToInt32(dragged.Split(";")(1))
            Dim dropLocation As Point = dgvSource.PointToClient(New Point(e.X, e.Y))
            Dim rowIndex As Integer = dgvSource.HitTest(dropLocation.X, dropLocation.Y).RowIndex
            DoMapping(rowIndex, itemIndex)
        End If
    End Sub

    Private Sub dgvSource_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvSource.DragOver
        ' Accepts only payloads that start with "BankFields", so a drag from the source grid
        ' cannot be dropped back onto it.
        Dim dragged As String = e.Data.GetData(Type.GetType("System.String"))
        If dragged IsNot Nothing AndAlso dragged.StartsWith("BankFields") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    ''' <summary>
    ''' Column 0 holds the delete button, so header clicks (row -1) and clicks in other columns are
    ''' ignored, as are rows whose button cell has no value. The confirmation defaults to No. On
    ''' Yes, the entry at the same index is removed from _dataModel.Filters, which relies on the
    ''' grid rows being in the same order as the collection.
    ''' </summary>
    Private Sub dgvFilter_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvFilter.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvFilter.Rows(e.RowIndex).Cells("dgvFilterbtnDelete").Value Is Nothing Then Exit Sub
            ' The message template is filled with the setting name and a 1-based row number; for
            ' example, row index 2 is shown to the user as row 3.
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Filter Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' List-change events are off during the removal, and then ResetBindings(False)
                ' refreshes the bound controls once, with values only and no schema change.
                bsDetailCollection.RaiseListChangedEvents = False
                _dataModel.Filters.RemoveAt(e.RowIndex)
                bsDetailCollection.RaiseListChangedEvents = True
                bsDetailCollection.ResetBindings(False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete pattern as the filter grid, applied to _dataModel.TranslatorSettings and its
    ''' button column.
    ''' </summary>
    Private Sub dgvTranslator_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvTranslator.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvTranslator.Rows(e.RowIndex).Cells("dgvTranslatorbtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Translation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bsDetailCollection.RaiseListChangedEvents = False
                _dataModel.TranslatorSettings.RemoveAt(e.RowIndex)
                bsDetailCollection.RaiseListChangedEvents = True
                bsDetailCollection.ResetBindings(False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete pattern, applied to _dataModel.EditableSettings.
    ''' </summary>
    Private Sub dgvEditable_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvEditable.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvEditable.Rows(e.RowIndex).Cells("dgvEditablebtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Editable Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bsDetailCollection.RaiseListChangedEvents = False
                _dataModel.EditableSettings.RemoveAt(e.RowIndex)
                bsDetailCollection.RaiseListChangedEvents = True
                bsDetailCollection.ResetBindings(False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete pattern, applied to _dataModel.LookupSettings.
    ''' </summary>
    Private Sub dgvLookup_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvLookup.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvLookup.Rows(e.RowIndex).Cells("dgvLookupbtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Lookup Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bsDetailCollection.RaiseListChangedEvents = False
                _dataModel.LookupSettings.RemoveAt(e.RowIndex)
                bsDetailCollection.RaiseListChangedEvents = True
                bsDetailCollection.ResetBindings(False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete pattern, applied to _dataModel.CalculatedFields.
    ''' </summary>
    Private Sub dgvCalc_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvCalc.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvCalc.Rows(e.RowIndex).Cells("dgvCalcbtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Calculation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bsDetailCollection.RaiseListChangedEvents = False
                _dataModel.CalculatedFields.RemoveAt(e.RowIndex)
                bsDetailCollection.RaiseListChangedEvents = True
                bsDetailCollection.ResetBindings(False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete pattern, applied to _dataModel.StringManipulations.
    ''' </summary>
    Private Sub dgvStrManip_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvStrManip.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvStrManip.Rows(e.RowIndex).Cells("dgvStrManipbtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "String Manipulation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bsDetailCollection.RaiseListChangedEvents = False
                _dataModel.StringManipulations.RemoveAt(e.RowIndex)
                bsDetailCollection.RaiseListChangedEvents = True
                bsDetailCollection.ResetBindings(False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SettingGrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvFilter.CellEnter, dgvEditable.CellEnter, dgvTranslator.CellEnter, dgvLookup.CellEnter, dgvCalc.CellEnter, dgvStrManip.CellEnter

        ' One handler serves all six setting grids; AddFromNewRow receives the grid that raised
        ' the event together with the entered cell.
        AddFromNewRow(CType(sender, DataGridView), e)

    End Sub

    ''' <summary>
    ''' When a combo editor opens and column 1 of the current row has a value, this finds the first
    ''' MapBankField with that BankField name and fills the combo from it. Some fields get lookup
    ''' lists by output format: Malaysia GIRO "SEGMENT CODE" and "RECIPIENT REFERENCE", GCMS Plus
    ''' "BENE COUNTRY", and GCMS Plus ISO or CMSS "BENEFICIARY COUNTRY". Any other field uses its
    ''' DefaultValue split on commas, so "A,B,C" gives three items. An empty list adds nothing, and
    ''' Exit For stops after the first matching field.
    ''' </summary>
    Private Sub dgvTranslator_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvTranslator.EditingControlShowing
        If e.Control.GetType() Is GetType(DataGridViewComboEditingControl) And dgvTranslator.Item(1, dgvTranslator.CurrentRow.Index).Value IsNot Nothing Then
            Dim dgCombo As DataGridViewComboEditingControl
            Dim dbLookup As String = ""
            For Each bf As MapBankField In _dataModel.MapBankFields
                If bf.BankField = dgvTranslator.Item(1, dgvTranslator.CurrentRow.Index).Value.ToString Then
                    ' The field name is upper-cased before the comparison, so the bank field's
                    ' casing does not matter; getOutputFileFormat is called again for each branch.
                    If getOutputFileFormat().ToString.Equals(MalaysiaGIROFormat.OutputFormatString) And bf.BankField.ToUpper.Equals("SEGMENT CODE") Then
                        'Output format = GIRO and matches with Segment Code
                        dbLookup = ReadGIROSegCode()
                        If dbLookup <> String.Empty Then
                            dgCombo = e.Control
                            ' The GIRO lookup readers return comma-separated text, which is split
                            ' into combo items.
                            dgCombo.AddItems(dbLookup.Split(","), True)
                        End If
                        Exit For
                    ElseIf getOutputFileFormat().ToString.Equals(MalaysiaGIROFormat.OutputFormatString) And bf.BankField.ToUpper.Equals("RECIPIENT REFERENCE") Then
                        'Output format = GIRO and matches with Recipient Reference
                        dbLookup = ReadGIROPaymentDesc()
                        If dbLookup <> String.Empty Then
                            dgCombo = e.Control
                            dgCombo.AddItems(dbLookup.Split(","), True)
                        End If
                        Exit For
                    ElseIf getOutputFileFormat().ToString.Equals(GCMSPlusFormat.OutputFormatString) And bf.BankField.ToUpper.Equals("BENE COUNTRY") Then
                        'Output format = GCMS Plus and matches with Beneficiary Country
                        dbLookup = ReadBeneCountry()
                        If dbLookup <> String.Empty Then
                            dgCombo = e.Control
                            ' The beneficiary-country list is pipe-delimited rather than
                            ' comma-separated, unlike the GIRO and default-value lists.
                            dgCombo.AddItems(dbLookup.Split("|"), True)
                        End If
                        Exit For
                    ElseIf getOutputFileFormat().ToString.Equals(GCMSPlusISOFormat.OutputFormatString) And bf.BankField.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                        'Output format = GCMS Plus ISO and matches with Beneficiary Country
                        dbLookup = ReadBeneCountry()
                        If dbLookup <> String.Empty Then
                            dgCombo = e.Control
                            dgCombo.AddItems(dbLookup.Split("|"), True)
                        End If
                        Exit For
                    ElseIf getOutputFileFormat().ToString.Equals(CMSSFormat.OutputFormatString) And bf.BankField.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                        'Output format = CMSS and matches with Beneficiary Country
                        dbLookup = ReadBeneCountry()
                        If dbLookup <> String.Empty Then
                            dgCombo = e.Control
                            dgCombo.AddItems(dbLookup.Split("|"), True)
                        End If
                        Exit For
                    Else
                        If bf.DefaultValue <> String.Empty Then
                            dgCombo = e.Control
                            dgCombo.AddItems(bf.DefaultValue.Split(","), True)
                        End If
                        Exit For
                    End If
                End If
            Next
        Else
            Exit Sub
        End If
    End Sub

    Private Sub dgvLookup_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvLookup.EditingControlShowing
        ' Acts only on the lookup key and value combo columns. Column 3 of the row must already
        ' hold a value; otherwise a warning is shown and no items are added.
        If dgvLookup.Columns(dgvLookup.CurrentCell.ColumnIndex).Name <> "dgvLookupLookupKeyCombo" And dgvLookup.Columns(dgvLookup.CurrentCell.ColumnIndex).Name <> "dgvLookupLookupValueCombo" Then Exit Sub
        Try
            If dgvLookup.Item(3, dgvLookup.CurrentRow.Index).Value Is Nothing Then
                MessageBox.Show(MsgReader.GetString("E10000052"), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim dgCombo As DataGridViewComboEditingControl = e.Control
            ' The combo is filled from frmExcel2DB.GetSampleRow for the column 3 text. The second
            ' argument here is False, while the translator grid passes True.
            dgCombo.AddItems(frmExcel2DB.GetSampleRow(dgvLookup.Item(3, dgvLookup.CurrentRow.Index).Value.ToString), False)
            If dgCombo.SelectedItemPersistent Is Nothing Then Exit Sub
            ' The saved choice is reselected by its prefix before the first "-". For example, a
            ' saved "B-Amount" selects the first item that starts with "B".
            For Each cbItem As String In dgCombo.Items
                If cbItem.ToString.StartsWith(dgCombo.SelectedItemPersistent.ToString.Split("-")(0)) Then
                    dgCombo.SelectedItem = cbItem
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub dgvStrManip_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvStrManip.DataError
        ' Conversion errors in columns 3 and 4 show a fixed message; errors in any other column
        ' show the exception's own message.
        If e.ColumnIndex = 3 Or e.ColumnIndex = 4 Then
            MessageBox.Show(MsgReader.GetString("E10000053"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show(e.Exception.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    Private Sub rdoDollars_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoDollars.CheckedChanged
        ' CheckedChanged fires for both the button losing the check and the one gaining it, so
        ' only the newly checked button writes its value ("Dollar" here, "Cent" below).
        If rdoDollars.Checked Then
            _dataModel.RemittanceAmount = "Dollar"
        End If
    End Sub

    Private Sub rdoCents_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCents.CheckedChanged
        If rdoCents.Checked Then
            _dataModel.RemittanceAmount = "Cent"
        End If
    End Sub

    Private Sub rdoFilterAND_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoFilterAND.CheckedChanged
        ' As with the amount unit, only the checked button writes, storing the literal "AND" or
        ' "OR" as the filter combination.
        If rdoFilterAND.Checked Then
            _dataModel.FilterCondition = "AND"
        End If
    End Sub

    Private Sub rdoFilterOR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoFilterOR.CheckedChanged
        If rdoFilterOR.Checked Then
            _dataModel.FilterCondition = "OR"
        End If
    End Sub

    ''' <summary>
    ''' "EveryRow" needs no extra input, so both the advice character and delimiter are cleared in
    ''' the model and both boxes are disabled.
    ''' </summary>
    Private Sub rdoAdviceForEveryRow_CheckedChanged(sender As Object, e As EventArgs) Handles rdoAdviceForEveryRow.CheckedChanged
        If rdoAdviceForEveryRow.Checked Then
            _dataModel.AdviceRecord = "EveryRow"
            _dataModel.AdviceRecChar = ""
            _dataModel.AdviceRecDelimiter = ""
            txtAdviceChar.Enabled = False
            txtAdviceDelimiter.Enabled = False

            ' Clearing the error text removes any validation marks left beside boxes that are now
            ' disabled.
            ErrorProvider1.SetError(txtAdviceChar, "")
            ErrorProvider1.SetError(txtAdviceDelimiter, "")
        End If
    End Sub

    ''' <summary>
    ''' "EveryChar" keeps whatever AdviceRecChar holds, clears only the delimiter, and enables just
    ''' the character box.
    ''' </summary>
    Private Sub rdoAdviceAftEveryChar_CheckedChanged(sender As Object, e As EventArgs) Handles rdoAdviceAftEveryChar.CheckedChanged
        If rdoAdviceAftEveryChar.Checked Then
            _dataModel.AdviceRecord = "EveryChar"
            _dataModel.AdviceRecDelimiter = ""
            txtAdviceChar.Enabled = True
            txtAdviceDelimiter.Enabled = False
            ErrorProvider1.SetError(txtAdviceChar, "")
            ErrorProvider1.SetError(txtAdviceDelimiter, "")
        End If
    End Sub

    ''' <summary>
    ''' "Delimiter" clears the advice character, keeps the delimiter, and enables just the delimiter
    ''' box.
    ''' </summary>
    Private Sub rdoAdviceDelimited_CheckedChanged(sender As Object, e As EventArgs) Handles rdoAdviceDelimited.CheckedChanged
        If rdoAdviceDelimited.Checked Then
            _dataModel.AdviceRecord = "Delimiter"
            _dataModel.AdviceRecChar = ""
            txtAdviceChar.Enabled = False
            txtAdviceDelimiter.Enabled = True
            ErrorProvider1.SetError(txtAdviceChar, "")
            ErrorProvider1.SetError(txtAdviceDelimiter, "")
        End If
    End Sub

    Private Sub tabDetail_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabDetail.SelectedIndexChanged
        ' Tab index 3 holds the lookup grid. Each time that tab is selected, the grid is enabled
        ' only if the file at frmExcel2DB.DatabasePath exists; selecting other tabs leaves it as
        ' it was.
        If tabDetail.SelectedIndex = 3 Then
            If File.Exists(frmExcel2DB.DatabasePath) Then
                dgvLookup.Enabled = True
            Else
                dgvLookup.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the first dropped path that is an existing file, skipping folders and missing paths,
    ''' and stops unless IsValidExcelFile accepts it. With a model loaded, it stores the path,
    ''' refreshes the bindings and reloads the worksheet names. DoFileChange runs only when that
    ''' reload succeeds and source fields have already been mapped.
    ''' </summary>
    Private Sub txtSource_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtSource.DragDrop
        Try
            Dim path As String = ""
            Dim pathsList() As String

            txtSource.Focus()

            ' With autoConvert set to True, the FileDrop data comes back as an array of full
            ' paths.
            pathsList = e.Data.GetData(DataFormats.FileDrop, True)

            For Each pathItem As String In pathsList
                If File.Exists(pathItem) Then
                    path = pathItem
                    Exit For
                End If
            Next

            If Common.ExcelReaderInterop.IsValidExcelFile(path) = False Then
                Exit Sub
            End If

            If _dataModel IsNot Nothing AndAlso path <> "" Then         'Restrict Drag n Drop function only after selecting an Input Format
                _dataModel.SampleSourceFile = path
                bsDetailCollection.ResetBindings(False)
                If PopulateWorksheetNames() = False Then Exit Sub
                If _dataModel.MapSourceFields.Count = 0 Then Exit Sub
                DoFileChange()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, msgCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub txtSource_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtSource.DragEnter
        ' Any drag that carries files is accepted here; the checks on the file itself wait until
        ' the drop.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub txtStartCol_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtStartCol.KeyPress
        ' Lets through only ASCII letters A–Z (65–90), a–z (97–122) and backspace; setting Handled
        ' to True discards any other key. For example, "AB" can be typed, but "1" and "$" are
        ' dropped.
        If (Asc(e.KeyChar.ToString()) >= 65 And Asc(e.KeyChar.ToString()) <= 90) Or (Asc(e.KeyChar.ToString()) >= 97 And Asc(e.KeyChar.ToString()) <= 122) Or e.KeyChar = vbBack Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub txtEndCol_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtEndCol.KeyPress
        ' Same letters-and-backspace rule for the end column box.
        If (Asc(e.KeyChar.ToString()) >= 65 And Asc(e.KeyChar.ToString()) <= 90) Or (Asc(e.KeyChar.ToString()) >= 97 And Asc(e.KeyChar.ToString()) <= 122) Or e.KeyChar = vbBack Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub PColumnTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PColumnTextBox.KeyPress
        ' Same letters-and-backspace rule for the P column box.
        If (Asc(e.KeyChar.ToString()) >= 65 And Asc(e.KeyChar.ToString()) <= 90) Or (Asc(e.KeyChar.ToString()) >= 97 And Asc(e.KeyChar.ToString()) <= 122) Or e.KeyChar = vbBack Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub WColumnTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles WColumnTextBox.KeyPress
        ' Same letters-and-backspace rule for the W column box.
        If (Asc(e.KeyChar.ToString()) >= 65 And Asc(e.KeyChar.ToString()) <= 90) Or (Asc(e.KeyChar.ToString()) >= 97 And Asc(e.KeyChar.ToString()) <= 122) Or e.KeyChar = vbBack Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub IColumnTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles IColumnTextBox.KeyPress
        If (Asc(e.KeyChar.ToString()) >= 65 And Asc(e.KeyChar.ToString()) <= 90) Or (Asc(e.KeyChar.ToString()) >= 97 And Asc(e.KeyChar.ToString()) <= 122) Or e.KeyChar = vbBack Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

End Class
