' Binds the SWIFT template editor's mapping, translator and setting grids to the template held in
' _dataModel, and handles the mapping and settings edits made in them. populateReferenceFields
' points every grid, binding source and reference picker at that template's lists. Mapping changes
' work on MappedSourceFields of bank fields: drag and drop between the source and bank grids goes
' through DoMapping, and the clear buttons remove mappings. Drag payloads are strings naming the
' origin grid and row, so each grid accepts drops only from the other. Editing-control handlers
' fill combo editors with choices, and VerifyMapping checks mapped sample values against bank
' field data types.
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.ComponentModel

Partial Public Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

#Region "PRIVATE METHODS - GUI"
    ''' <summary>The grids of the template's settings, whose new rows take items.</summary>
    Private ReadOnly Property SettingGrids() As DataGridView()
        Get
            ' A new array is built on each read, so callers get the six grids as they are
            ' currently bound, in this order.
            Return New DataGridView() {dgvFilterSettings, dgvEditable, dgvTranslator, dgvLookup, dgvCalculated, dgvStringManipulation}
        End Get
    End Property

    Private Sub bindingSrcSwiftTemplateCollection_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bindingSrcSwiftTemplateCollection.ListChanged
        ' Hands each change of the template list, together with the six setting grids, to
        ' ResetSettingGrids.
        ResetSettingGrids(e, bindingSrcSwiftTemplateCollection, SettingGrids)
    End Sub

    ''' <summary>
    ''' Points the Map, Translation and setting grids at the current template's lists and fills the three
    ''' duplicate-reference pickers from its source fields. Returns without changes when no
    ''' template is loaded.
    ''' </summary>
    Public Sub populateReferenceFields()
        ' Without a loaded template there are no lists to bind, so every grid and picker keeps its
        ' previous contents.
        If _dataModel Is Nothing Then Return

        ' The Map and Translation grids show the current template's own lists. The setting grids'
        ' new rows are off meanwhile.
        AllowNewRows(False, SettingGrids)
        bindingSrcMapSourceFieldCollection.DataSource = _dataModel.MapSourceFields
        bindingSrcMapBankFieldCollection.DataSource = _dataModel.MapBankFields
        bindingSrcTranslatorSettingCollection.DataSource = _dataModel.TranslatorSettings
        ' The translator's bank-field choices share the MapBankFields list with the Map grid, so
        ' both show the same bank fields.
        bindingSrcTanslateBankField.DataSource = _dataModel.MapBankFields
        ' DataMember is cleared before each DataSource is set, so the grid binds to the binding
        ' source's own list rather than to a member of it.
        dgvSource.DataMember = ""
        dgvSource.DataSource = bindingSrcMapSourceFieldCollection
        dgvBank.DataMember = ""
        dgvBank.DataSource = bindingSrcMapBankFieldCollection
        dgvTranslator.DataMember = ""
        dgvTranslator.DataSource = bindingSrcTranslatorSettingCollection
        ' So do the Filter, Editable, Lookup, Calculated and String Manipulation grids and their lists.
        bindingSrcRowFilterCollection.DataSource = _dataModel.Filters
        bindingSrcEditableSettingCollection.DataSource = _dataModel.EditableSettings
        bindingSrcLookupSettingCollection.DataSource = _dataModel.LookupSettings
        bindingSrcCalculatedFieldCollection.DataSource = _dataModel.CalculatedFields
        bindingSrcStringManipulationCollection.DataSource = _dataModel.StringManipulations
        ' Every bank-field and source-field picker of the setting grids is bound to the same two
        ' template lists, so its choices follow the fields on the Map tab.
        bindingSrcStringManipulationBankField.DataSource = _dataModel.MapBankFields
        bindingSrcLookupBankField.DataSource = _dataModel.MapBankFields
        bindingSrcCalculatedFieldsBankField.DataSource = _dataModel.MapBankFields
        bindingSrcRowFilterSourceField.DataSource = _dataModel.MapSourceFields
        bindingSrcLookupSourceField.DataSource = _dataModel.MapSourceFields
        bindingSrcOperand1SourceField.DataSource = _dataModel.MapSourceFields
        bindingSrcOperand2SourceField.DataSource = _dataModel.MapSourceFields
        bindingSrcOperand3SourceField.DataSource = _dataModel.MapSourceFields
        dgvFilterSettings.DataMember = ""
        dgvFilterSettings.DataSource = bindingSrcRowFilterCollection
        dgvEditable.DataMember = ""
        dgvEditable.DataSource = bindingSrcEditableSettingCollection
        dgvLookup.DataMember = ""
        dgvLookup.DataSource = bindingSrcLookupSettingCollection
        dgvCalculated.DataMember = ""
        dgvCalculated.DataSource = bindingSrcCalculatedFieldCollection
        dgvStringManipulation.DataMember = ""
        dgvStringManipulation.DataSource = bindingSrcStringManipulationCollection
        ' New rows are turned back on only after every grid has its new source.
        AllowNewRows(True, SettingGrids)

        ' Each picker is emptied first, so repeated calls do not pile up duplicate field names.
        cboDuplicateTxnRefField1.Items.Clear()
        cboDuplicateTxnRefField2.Items.Clear()
        cboDuplicateTxnRefField3.Items.Clear()
        For Each sourceField As MapSourceField In _dataModel.MapSourceFields
            cboDuplicateTxnRefField1.Items.Add(sourceField.SourceFieldName)
            cboDuplicateTxnRefField2.Items.Add(sourceField.SourceFieldName)
            cboDuplicateTxnRefField3.Items.Add(sourceField.SourceFieldName)
        Next
        ' The blank entry at index 0 lets the user choose no reference field; with source fields A
        ' and B, each picker holds "", A, B.
        cboDuplicateTxnRefField1.Items.Insert(0, "")
        cboDuplicateTxnRefField2.Items.Insert(0, "")
        cboDuplicateTxnRefField3.Items.Insert(0, "")
    End Sub

    ''' <summary>
    ''' Checks the source file, then builds bank fields before source fields; returns False after
    ''' showing an error on the first failure, and True when both steps ran.
    ''' </summary>
    Private Function SeparateFields() As Boolean
        ' The file named in the source box must pass the SWIFT check before any fields are built.
        If Not CommonTemplate.SwiftTemplate.IsValidSwiftFile(Me.txtSourceFileName.Text) Then
            MessageBox.Show(MsgReader.GetString("E10000007"), "Generate SWIFT Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        'Separate Bank Fields
        PopulateMapBankField()

        'Separate Source Fields
        Try
            ' An exception from building source fields is shown as its message and ends the method
            ' with False; bank fields built just before are left as they are.
            _dataModel.PopulateSourceFields()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate SWIFT Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return True

    End Function

#End Region

#Region " PRIVATE METHODS - MAPPING "

    ''' <summary>
    ''' Starts a drag when the press lands on a source row, with a payload such as 'SourceFields;4'
    ''' for the fifth row; a press on a header or an empty area gives row -1 and no drag.
    ''' </summary>
    Private Sub dgvSource_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvSource.MouseDown
        Dim dgvHitInfo As DataGridView.HitTestInfo = dgvSource.HitTest(e.X, e.Y)
        Dim selectedRow As Integer = dgvHitInfo.RowIndex
        If selectedRow > -1 Then
            dgvBank.DoDragDrop(String.Format("{0};{1}", "SourceFields", selectedRow), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Accepts only payloads from the source grid, takes the row number after the semicolon and the
    ''' bank row under the drop point, then maps the pair.
    ''' </summary>
    Private Sub dgvBank_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvBank.DragDrop
        Dim data As String = CType(e.Data.GetData(Type.GetType("System.String")), String)

        If Not data.StartsWith("SourceFields") Then Return 'not a valid drop source

        Dim selectedRowIndexSourceFieldsDatagrid As Integer = System.Convert.ToInt32(data.Split(";"c)(1))

        ' Drag coordinates are in screen space, so they are turned into grid client coordinates
        ' before the hit test.
        Dim clientPoint As Point = dgvBank.PointToClient(New Point(e.X, e.Y))

        ' A drop below the last row or on a header gives -1, which DoMapping ignores.
        Dim selectedRowIndexBankFieldsDatagrid As Integer = dgvBank.HitTest(clientPoint.X, clientPoint.Y).RowIndex

        DoMapping(selectedRowIndexSourceFieldsDatagrid, selectedRowIndexBankFieldsDatagrid)
    End Sub
    ''' <summary>
    ''' Shows the copy cursor only for source-grid payloads, so the bank grid rejects drags from
    ''' itself or from anywhere else.
    ''' </summary>
    Private Sub dgvBank_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvBank.DragOver
        Dim data As String = CType(e.Data.GetData(Type.GetType("System.String")), String)

        If data IsNot Nothing AndAlso data.StartsWith("SourceFields") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the source grid's drag start, with a 'BankFields;&lt;row&gt;' payload.
    ''' </summary>
    Private Sub dgvBank_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvBank.MouseDown
        Dim dgvHitInfo As DataGridView.HitTestInfo = dgvBank.HitTest(e.X, e.Y)
        Dim selectedRow As Integer = dgvHitInfo.RowIndex
        If selectedRow > -1 Then
            If selectedRow > -1 Then
                dgvSource.DoDragDrop(String.Format("{0};{1}", "BankFields", selectedRow), DragDropEffects.Copy)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reverse direction: a bank row dropped on a source row maps the same pair as a source-to-bank
    ''' drop.
    ''' </summary>
    Private Sub dgvSource_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvSource.DragDrop
        Dim data As String = CType(e.Data.GetData(Type.GetType("System.String")), String)

        If Not data.StartsWith("BankFields") Then Return 'not a valid drop source

        Dim selectedRowIndexBankFieldsDatagrid As Integer = System.Convert.ToInt32(data.Split(";"c)(1))

        Dim clientPoint As Point = dgvSource.PointToClient(New Point(e.X, e.Y))

        Dim selectedRowIndexSourceFieldsDatagrid As Integer = dgvSource.HitTest(clientPoint.X, clientPoint.Y).RowIndex

        DoMapping(selectedRowIndexSourceFieldsDatagrid, selectedRowIndexBankFieldsDatagrid)
    End Sub

    ''' <summary>
    ''' Shows the copy cursor only for bank-grid payloads.
    ''' </summary>
    Private Sub dgvSource_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvSource.DragOver
        Dim data As String = CType(e.Data.GetData(Type.GetType("System.String")), String)

        If data IsNot Nothing AndAlso data.StartsWith("BankFields") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Adds the source field to the bank field's mapped list when the pair is not mapped yet and
    ''' ValidateTypeOfMappedFields accepts it, then fills default customer values for that bank
    ''' field's translator settings. An index of -1 on either side means no row was hit, so nothing
    ''' happens.
    ''' </summary>
    Private Sub DoMapping(ByVal _rowIndexSourceFieldsDataGrid As Integer, ByVal _rowIndexBankFieldsDataGrid As Integer)
        If _rowIndexBankFieldsDataGrid = -1 Or _rowIndexSourceFieldsDataGrid = -1 Then Return

        Dim msf As MapSourceField
        Dim mbf As MapBankField
        Try
            If Not _dataModel.MapBankFields Is Nothing Then
                mbf = _dataModel.MapBankFields(_rowIndexBankFieldsDataGrid)

                If Not _dataModel.MapSourceFields Is Nothing Then
                    msf = _dataModel.MapSourceFields(_rowIndexSourceFieldsDataGrid)

                    ' A fresh MapSourceField carrying only the name and value is stored, not the
                    ' row object itself; the duplicate check below still looks for the row object.
                    Dim msf2 As MapSourceField = New MapSourceField
                    msf2.SourceFieldName = msf.SourceFieldName
                    msf2.SourceFieldValue = msf.SourceFieldValue

                    ' An already mapped pair only raises a warning; nothing is added.
                    If mbf.MappedSourceFields.IsFound(msf) Then
                        MessageBox.Show(MsgReader.GetString("E02000340"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf ValidateTypeOfMappedFields(mbf, msf2) Then
                        mbf.MappedSourceFields.Add(msf2)
                        ' MappingChanged is called on the bank field after the add, and the grid
                        ' is repainted to show the new mapping.
                        mbf.MappingChanged()
                        dgvBank.Refresh()

                        ' Only translator settings of this bank field that have blank bank and
                        ' customer values and a BankValueEmpty flag that is off get a default
                        ' customer value; filled settings are left alone.
                        For Each translatorSetting As TranslatorSetting In _dataModel.TranslatorSettings
                            If translatorSetting.BankFieldName = mbf.BankField AndAlso _
                                IsNothingOrEmptyString(translatorSetting.BankValue) AndAlso _
                                IsNothingOrEmptyString(translatorSetting.CustomerValue) AndAlso _
                                Not translatorSetting.BankValueEmpty Then
                                translatorSetting.SetDefaultCustomerValue(translatorSetting.BankFieldName)
                            End If
                        Next

                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors, such as an index outside the template lists, are logged and shown instead of
            ' reaching the drag-drop handler.
            ZALVALIXExceptionManager.LogAndShowError("Error while Mapping : ", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the mapping between the current source row and the current bank row. flitem records
    ''' whether both grids had a current row; if either lacked one, a different warning is shown
    ''' than for a pair that is not mapped.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Dim flitem As Boolean = False
        If Not dgvSource.CurrentRow Is Nothing Then
            If Not dgvSource.CurrentRow.Index = -1 AndAlso Not dgvBank.CurrentRow Is Nothing AndAlso Not dgvBank.CurrentRow.Index = -1 Then
                flitem = True
                If _dataModel.MapBankFields(dgvBank.CurrentRow.Index).MappedSourceFields.IsFound(_dataModel.MapSourceFields(dgvSource.CurrentRow.Index)) Then
                    _dataModel.MapBankFields(dgvBank.CurrentRow.Index).MappedSourceFields.Remove(_dataModel.MapSourceFields(dgvSource.CurrentRow.Index))
                    dgvBank.Refresh()
                    _dataModel.MapBankFields(dgvBank.CurrentRow.Index).MappingChanged()
                Else
                    MessageBox.Show(MsgReader.GetString("E02000420"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If

        If Not flitem Then
            MessageBox.Show(MsgReader.GetString("E10000051"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Empties every bank field's mapped list, repainting and calling MappingChanged for each
    ''' field; translator settings are not touched.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        For Each MappedBankField As MapBankField In _dataModel.MapBankFields
            MappedBankField.MappedSourceFields.Clear()
            dgvBank.Refresh()
            MappedBankField.MappingChanged()
        Next
    End Sub

#End Region

#Region " MESSAGE HANDLERS "


    ''' <summary>
    ''' Opens the preview only when CanSaveCleanData passes and an output template is selected. The
    ''' file format object carries the template names and the source file, with its worksheet,
    ''' row-trimming and value-date options set to neutral values.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Dim Cancel As Boolean

        Cancel = Not CanSaveCleanData()
        If Cancel Then Exit Sub

        If bindingSrcOutputTemplate.Current Is Nothing Then Exit Sub

        Dim outputTemplate As MasterTemplateList = CType(bindingSrcOutputTemplate.Current, MasterTemplateList)

        Try
            ' The file format type comes from the selected output template's OutputFormat; a
            ' failure here or in ShowPreview is shown in a message box.
            Dim baseFileFormat As BaseFileFormat = baseFileFormat.CreateFileFormat(outputTemplate.OutputFormat)
            baseFileFormat.CommonTemplateName = _dataModel.SwiftTemplateName
            baseFileFormat.MasterTemplateName = _dataModel.OutputTemplateName
            baseFileFormat.SourceFileName = _dataModel.SourceFileName
            baseFileFormat.WorksheetName = ""
            baseFileFormat.TransactionEndRow = 0
            baseFileFormat.RemoveRowsFromEnd = 0
            baseFileFormat.EliminatedCharacter = ""
            baseFileFormat.UseValueDate = False
            baseFileFormat.ValueDate = Date.Today
            ' The buttons are hidden after ShowPreview is called, so conversion, consolidation and
            ' error and report printing are not offered from this preview.
            frmPreview.ShowPreview(_dataModel, outputTemplate, False, Nothing, baseFileFormat)
            frmPreview.UcCommonTemplatePreview1.btnConsolidate.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnConvert.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnPrintError.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnPrintIFTS2Report.Visible = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' One handler serves all six setting grids; entering any cell passes that grid to
    ''' AddFromNewRow.
    ''' </summary>
    Private Sub dgvTranslator_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTranslator.CellEnter, dgvFilterSettings.CellEnter, dgvEditable.CellEnter, dgvLookup.CellEnter, dgvCalculated.CellEnter, dgvStringManipulation.CellEnter

        AddFromNewRow(CType(sender, DataGridView), e)

    End Sub

    ''' <summary>
    ''' Fills the translator's combo editor with choices for the bank field named in column 1 of the
    ''' current row. The first matching MapBankField decides the list: certain pairs of output
    ''' format and bank field read a fixed list, and every other field uses its DefaultValue split
    ''' on commas, so 'Y,N' gives two items.
    ''' </summary>
    Private Sub dgvTranslator_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvTranslator.EditingControlShowing
        Dim bs As BindingSource = CType(dgvTranslator.DataSource, BindingSource)
        ' Position is below zero when the list is empty, so there is no current row to read.
        If bs.Position < 0 Then Return
        ' Only combo editors are filled, and only when the row already names a bank field.
        If Not e.Control.GetType() Is GetType(DataGridViewComboEditingControl) Or dgvTranslator(1, dgvTranslator.CurrentRow.Index).Value Is Nothing Then Return

        Dim Settings As String = ""
        Dim cbo As DataGridViewComboEditingControl

        For Each oMapBankField As MapBankField In _dataModel.MapBankFields
            If oMapBankField.BankField = dgvTranslator(1, dgvTranslator.CurrentRow.Index).Value.ToString() Then
                ' For the Malaysia GIRO format, segment codes and recipient references come from
                ' their own comma-separated lists.
                If getOutputFileFormat().ToString().Equals(MalaysiaGIROFormat.OutputFormatString()) And oMapBankField.BankField.ToUpper.Equals("SEGMENT CODE") Then
                    Settings = ReadGIROSegCode()
                    If Not Settings = String.Empty Then
                        cbo = CType(e.Control, DataGridViewComboEditingControl)
                        cbo.AddItems(Settings.Split(","c), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat().ToString().Equals(MalaysiaGIROFormat.OutputFormatString()) And oMapBankField.BankField.ToUpper.Equals("RECIPIENT REFERENCE") Then

                    Settings = ReadGIROPaymentDesc()
                    If Not Settings = String.Empty Then
                        cbo = CType(e.Control, DataGridViewComboEditingControl)
                        cbo.AddItems(Settings.Split(","c), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat().ToString().Equals(GCMSPlusFormat.OutputFormatString()) And oMapBankField.BankField.ToUpper.Equals("BENE COUNTRY") Then
                    Settings = ReadBeneCountry()
                    If Not Settings = String.Empty Then
                        cbo = CType(e.Control, DataGridViewComboEditingControl)
                        cbo.AddItems(Settings.Split("|"c), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat().ToString().Equals(GCMSPlusISOFormat.OutputFormatString()) And oMapBankField.BankField.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                    Settings = ReadBeneCountry()
                    If Not Settings = String.Empty Then
                        cbo = CType(e.Control, DataGridViewComboEditingControl)
                        cbo.AddItems(Settings.Split("|"c), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat().ToString().Equals(CMSSFormat.OutputFormatString()) And oMapBankField.BankField.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                    Settings = ReadBeneCountry()
                    If Not Settings = String.Empty Then
                        cbo = CType(e.Control, DataGridViewComboEditingControl)
                        cbo.AddItems(Settings.Split("|"c), True)
                    End If
                    Exit For
                Else
                    If Not oMapBankField.DefaultValue = String.Empty Then
                        cbo = CType(e.Control, DataGridViewComboEditingControl)
                        cbo.AddItems(oMapBankField.DefaultValue.Split(","c), True)
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the lookup key and value combo editors from the sample row of the lookup table named
    ''' in column 3, then reselects the item that matches the stored selection.
    ''' </summary>
    Private Sub dgvLookup_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvLookup.EditingControlShowing
        Dim bs As BindingSource = CType(dgvLookup.DataSource, BindingSource)
        If bs.Position < 0 Then Return

        ' Other columns keep their normal editors.
        If Not dgvLookup.Columns(dgvLookup.CurrentCell.ColumnIndex).Name = "dgvLookupCellCboLookupKey" And Not dgvLookup.Columns(dgvLookup.CurrentCell.ColumnIndex).Name = "dgvLookupCellCboLookupValue" Then Return

        Dim cbo As DataGridViewComboEditingControl

        Try
            ' Without a table in column 3 there is nothing to read, so a warning is shown and the
            ' editor is left unfilled.
            If dgvLookup(3, dgvLookup.CurrentRow.Index).Value Is Nothing Then
                MessageBox.Show(MsgReader.GetString("E10000052"), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            cbo = CType(e.Control, DataGridViewComboEditingControl)
            cbo.AddItems(frmExcel2DB.GetSampleRow(dgvLookup(3, dgvLookup.CurrentRow.Index).Value.ToString), False)

            If cbo.SelectedItemPersistent Is Nothing Then Return

            ' Items are matched on the text before the first '-' of the stored selection, so a
            ' stored '2-Amount' selects the first item starting with '2'.
            For Each item As String In cbo.Items
                If item.ToString().StartsWith(cbo.SelectedItemPersistent.ToString.Split("-"c)(0)) Then
                    cbo.SelectedItem = item
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Columns 3 and 4 get a fixed message for bad values; any other column shows the exception's
    ''' own message.
    ''' </summary>
    Private Sub dgvStringManipulation_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvStringManipulation.DataError
        If e.ColumnIndex = 3 Or e.ColumnIndex = 4 Then
            MessageBox.Show(MsgReader.GetString("E10000053"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show(e.Exception.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub


    ''' <summary>
    ''' When the fourth tab is selected, the lookup grid is enabled only if the lookup database
    ''' exists; other tabs leave its state unchanged.
    ''' </summary>
    Private Sub tabDetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabDetail.SelectedIndexChanged
        If tabDetail.SelectedIndex = 3 Then
            dgvLookup.Enabled = frmExcel2DB.LookupDatabaseExists
        End If
    End Sub

    ''' <summary>
    ''' Checks the mapped sample values of each typed bank field: NUMBER and CURRENCY values must
    ''' parse as decimals with the template's separators, and DATETIME values as dates in the chosen
    ''' format. Returns False if the user declines a multi-field numeric mapping or if any value
    ''' fails; only the last failing pair is named in the message.
    ''' </summary>
    Private Function VerifyMapping() As Boolean
        Dim i As String = String.Empty
        Dim msg As String = String.Empty
        Dim decimalVal As Decimal = 0
        Dim DateTimeVal As DateTime = DateTime.Today

        For Each mbf As MapBankField In _dataModel.MapBankFields
            ' Bank fields without a data type are not checked.
            If mbf.DataType Is Nothing Then
                Continue For
            End If

            Select Case mbf.DataType.ToUpper
                Case "NUMBER", "CURRENCY"
                    ' A numeric bank field mapped to more than one source field needs the user's
                    ' confirmation; answering No stops the whole check.
                    If mbf.MappedSourceFields.Count > 1 Then
                        If MessageBox.Show(String.Format("BankField: '{0}' is mapped to more than one source fields. Do you want to continue?", mbf.BankField), "Confirm", MessageBoxButtons.YesNo) = DialogResult.No Then
                            Return False
                        End If
                    End If

                    For Each msf As MapSourceField In mbf.MappedSourceFields
                        i = String.Empty
                        ' Quotes and apostrophes are stripped first, so a sample of '1,000.50'
                        ' wrapped in quotes is checked as 1,000.50.
                        If Not IsNothingOrEmptyString(msf.SourceFieldValue) Then i = msf.SourceFieldValue.Replace("""", "").Replace("'", "")

                        If Not IsDecimalDataType(i, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, decimalVal) Then
                            msg = "Field type of '" & mbf.BankField & "' and '" & msf.SourceFieldName & "' do not match."
                        End If
                    Next
                Case "DATETIME"
                    For Each msf As MapSourceField In mbf.MappedSourceFields
                        i = String.Empty
                        If Not IsNothingOrEmptyString(msf.SourceFieldValue) Then i = msf.SourceFieldValue.Replace("""", "").Replace("'", "")
                        ' With the '<Space>' separator, spaces are removed before the check, so
                        ' '12 05 2020' becomes '12052020'.
                        If cboDateSep.Text <> "No Space" Then
                            If cboDateSep.Text = "<Space>" Then i = i.Replace(" ", "")
                        End If
                        If Not IsDateDataType(i, cboDateSep.Text, cboDateType.Text, _dataModel.IsZeroInDate) Then
                            msg = "Field type of '" & mbf.BankField & "' and '" & msf.SourceFieldName & "' do not match."
                        End If
                    Next
            End Select
        Next

        If Not msg = String.Empty Then MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        ' msg stays empty only when every checked value parsed.
        Return msg = String.Empty
    End Function

    ''' <summary>
    ''' Rebuilds the one-column table of editable fields for the selected output format and binds it
    ''' as the bank-field choices of the editable settings grid. The table is created once and
    ''' reused; its rows are cleared on each call and stay empty when no template or no output
    ''' template is current.
    ''' </summary>
    Private Sub FillEditableTable()
        If dtEditableList Is Nothing Then
            dtEditableList = New DataTable
            dtEditableList.Columns.Add("Field1", GetType(String))
        End If

        dtEditableList.Rows.Clear()

        Dim commonTemplate As SwiftTemplate = CType(bindingSrcSwiftTemplateCollection.Current, SwiftTemplate)
        Dim masterTemplate As MasterTemplateList = CType(bindingSrcOutputTemplate.Current, MasterTemplateList)

        If (Not commonTemplate Is Nothing) AndAlso (Not masterTemplate Is Nothing) Then
            For Each field As String In BaseFileFormat.GetEditableFields(masterTemplate.OutputFormat)
                dtEditableList.Rows.Add(New Object() {field})
            Next
        End If

        ' The column is rebound after its rows change, with Field1 as both the shown text and the
        ' stored value.
        bindingSrcEditableSettingsBankField.DataSource = dtEditableList
        dgvTranslatorEditableSettingCellBankField.DisplayMember = "Field1"
        dgvTranslatorEditableSettingCellBankField.ValueMember = "Field1"
        dgvTranslatorEditableSettingCellBankField.DataSource = bindingSrcEditableSettingsBankField
    End Sub

#End Region

    Private Sub dgvEditable_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvEditable.DataError
        ' Handling the event and cancelling it means the grid shows no message for its data
        ' errors.
        e.Cancel = True
    End Sub

End Class
