' Grid editing and validation for the common template text detail screen: drop-down lists for grid
' cells, grid data errors, the lookup tab, checks on the user's mappings, and the data sources for
' the bank-field combo columns. The drop-down handlers read the current grid row,
' `_dataModel.MapBankFields` and the selected output format (`getOutputFileFormat`) to decide
' which list to load into the combo editor. `VerifyRecordTypeIndicators` and `VerifyMapping` each
' return False and show a message box on the first blocking problem, so callers only need the
' Boolean. `FillEditableTable` rebuilds the shared `dtEditableList` and `dtPaymentBankFields`
' tables and rebinds the combo columns to the current template and output format.
' `EnableDisableRecordIndicator` enables or disables the header, fixed-width and record-type
' controls using the two format tests at the end.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase


#Region "Inside Class Only - Set Drop Down List Values"

    ''' <summary>
    ''' One handler serves the translator, filter, editable, lookup, calculated and
    ''' string-manipulation grids; the grid that raised the event is passed to AddFromNewRow
    ''' together with the cell position.
    ''' </summary>
    Private Sub dgvTranslator_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTranslator.CellEnter, dgvFilterSettings.CellEnter, dgvEditable.CellEnter, dgvLookup.CellEnter, dgvCalculated.CellEnter, dgvStringManipulation.CellEnter

        AddFromNewRow(CType(sender, DataGridView), e)

    End Sub

    ''' <summary>
    ''' The event handler when cell editing control is shown, for setting drop down values
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' To set the items of the combo box when in edit mode on a cell in column 0
    ''' if bank field name is 'Segment Code'
    ''' </remarks>
    Private Sub dgvTranslator_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvTranslator.EditingControlShowing
        ' Runs only for combo editors, and only when column 1 of the current row already names a
        ' bank field, because that name decides which list to load.
        If Not e.Control.GetType Is GetType(DataGridViewComboEditingControl) Or dgvTranslator(1, dgvTranslator.CurrentRow.Index).Value Is Nothing Then Exit Sub

        Dim arrDropDownList As String = ""
        ' Finds the first mapped bank field whose name equals the row's column 1 text, then picks
        ' the list source by output format and field name. Each branch ends with Exit For, so
        ' later fields with the same name are never checked.
        For Each singleMappedBankField As MapBankField In _dataModel.MapBankFields
            If singleMappedBankField.BankField = dgvTranslator(1, dgvTranslator.CurrentRow.Index).Value.ToString Then

                ' GIRO segment codes and payment descriptions come back as one comma-separated
                ' string, so they are split on commas; an empty string adds no items.
                If getOutputFileFormat.ToString.Equals(MalaysiaGIROFormat.OutputFormatString()) And singleMappedBankField.BankField.ToUpper.Equals("SEGMENT CODE") Then
                    'Get GIRO Segment Code into dropdown list
                    arrDropDownList = ZALVALIX.MAGIC.Common.HelperModule.ReadGIROSegCode()
                    If arrDropDownList <> String.Empty Then
                        Dim dgvEdit As DataGridViewComboEditingControl = e.Control
                        dgvEdit.AddItems(arrDropDownList.Split(","), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat.ToString.Equals(MalaysiaGIROFormat.OutputFormatString()) And singleMappedBankField.BankField.ToUpper.Equals("RECIPIENT REFERENCE") Then
                    'Get GIRO Payment Description into dropdown list
                    arrDropDownList = ZALVALIX.MAGIC.Common.HelperModule.ReadGIROPaymentDesc()
                    If arrDropDownList <> String.Empty Then
                        Dim dgvEdit As DataGridViewComboEditingControl = e.Control
                        dgvEdit.AddItems(arrDropDownList.Split(","), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat.ToString.Equals(GCMSPlusFormat.OutputFormatString()) And singleMappedBankField.BankField.ToUpper.Equals("BENE COUNTRY") Then
                    'Get GCMS Plus Bene Country into dropdown list
                    arrDropDownList = ZALVALIX.MAGIC.Common.HelperModule.ReadBeneCountry()
                    If arrDropDownList <> String.Empty Then
                        Dim dgvEdit As DataGridViewComboEditingControl = e.Control
                        dgvEdit.AddItems(arrDropDownList.Split("|"), True)
                    End If
                    Exit For

                ElseIf getOutputFileFormat.ToString.Equals(GCMSPlusISOFormat.OutputFormatString()) And singleMappedBankField.BankField.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                    'Get GCMS Plus Bene Country into dropdown list
                    arrDropDownList = ZALVALIX.MAGIC.Common.HelperModule.ReadBeneCountry()
                    If arrDropDownList <> String.Empty Then
                        Dim dgvEdit As DataGridViewComboEditingControl = e.Control
                        dgvEdit.AddItems(arrDropDownList.Split("|"), True)
                    End If
                    Exit For
                ElseIf getOutputFileFormat.ToString.Equals(CMSSFormat.OutputFormatString()) And singleMappedBankField.BankField.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                    'Get Bene Country into dropdown list
                    arrDropDownList = ZALVALIX.MAGIC.Common.HelperModule.ReadBeneCountry()
                    If arrDropDownList <> String.Empty Then
                        Dim dgvEdit As DataGridViewComboEditingControl = e.Control
                        dgvEdit.AddItems(arrDropDownList.Split("|"), True)
                    End If
                    Exit For
                Else
                    ' For any other field the choices come from the field's DefaultValue, read as
                    ' a comma-separated list; for example "A,B,C" gives three items. An empty
                    ' DefaultValue leaves the editor's items as they were.
                    If singleMappedBankField.DefaultValue <> String.Empty Then
                        Dim dgvEdit As DataGridViewComboEditingControl = CType(e.Control, DataGridViewComboEditingControl)
                        dgvEdit.AddItems(singleMappedBankField.DefaultValue.Split(","), True)
                    End If
                    Exit For
                End If
            End If
        Next singleMappedBankField

    End Sub


    ''' <summary>
    ''' The event handler when cell editing control is shown, for setting drop down values
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' To set the items of the combo box when in edit mode on a cell in column 2 (index = 2)
    ''' </remarks>
    Private Sub dgvLookup_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvLookup.EditingControlShowing
        ' Only the lookup key and lookup value combo columns get a dynamic list; edits in every
        ' other column of dgvLookup skip this handler.
        If dgvLookup.Columns(dgvLookup.CurrentCell.ColumnIndex).Name <> "dgvLookupCellCboLookupKey" And _
           dgvLookup.Columns(dgvLookup.CurrentCell.ColumnIndex).Name <> "dgvLookupCellCboLookupValue" Then Exit Sub
        Try
            ' Column 3 of the row holds the value passed to frmExcel2DB.GetSampleRow. Without it
            ' no list can be built, so the user is warned (message E10000052) and the editor is
            ' left as is.
            If dgvLookup(3, dgvLookup.CurrentRow.Index).Value Is Nothing Then
                MessageBox.Show(MsgReader.GetString("E10000052"), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                Dim dgvEditList As DataGridViewComboEditingControl = CType(e.Control, DataGridViewComboEditingControl)

                ' The combo items are the strings GetSampleRow returns for the column 3 value.
                dgvEditList.AddItems(frmExcel2DB.GetSampleRow(dgvLookup(3, dgvLookup.CurrentRow.Index).Value.ToString()), False)

                ' After the list is reloaded, the stored selection is matched back by its part
                ' before the first "-". For example, a stored "Code-ABC" gives the prefix "Code",
                ' and the first item starting with "Code" becomes the selected item. With no
                ' stored selection nothing is reselected.
                Dim SelectedItemBackup As Object = dgvEditList.SelectedItemPersistent
                If SelectedItemBackup Is Nothing Then Exit Sub
                For Each item As String In dgvEditList.Items
                    If item.ToString.StartsWith(dgvEditList.SelectedItemPersistent.ToString.Split("-"c)(0)) Then
                        dgvEditList.SelectedItem = item
                        Exit For
                    End If
                Next item
            End If
        Catch ex As Exception
            ' Any exception while loading the list is shown in an error box instead of being
            ' passed up through the grid's editing event.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub
#End Region

#Region " Handle Grid View Error "

    ''' <summary>
    ''' The grid view error event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' This is for handling display of error message when the combo box value is invalid
    ''' </remarks>
    Private Sub dgvStringManipulation_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvStringManipulation.DataError
        ' Columns 3 and 4 hold combo values, and an invalid combo value there gets the fixed
        ' message E10000053. Other columns show the exception's own text. Because DataError is
        ' handled, the grid's default error dialog does not appear.
        If e.ColumnIndex = 3 Or e.ColumnIndex = 4 Then 'CHANGED THE COLUMN INDEX TO 4 as we added new column
            MessageBox.Show(MsgReader.GetString("E10000053"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show(e.Exception.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

#End Region


#Region " Handle Template Detail Actions When Different Tab Items Selected "

    ''' <summary>
    ''' This code should be able to handle the TAB index change
    ''' </summary>
    ''' <remarks>
    ''' Enables the lookup grid only when the lookup database exists.
    ''' </remarks>
    Private Sub tabDetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabDetail.SelectedIndexChanged
        ' Tab index 3 holds the lookup grid. Its Enabled state is re-evaluated from
        ' frmExcel2DB.LookupDatabaseExists each time that tab is selected, not when other tabs are
        ' selected.
        If tabDetail.SelectedIndex = 3 Then dgvLookup.Enabled = frmExcel2DB.LookupDatabaseExists
    End Sub

#End Region

#Region "Validate User Input"

    ''' <summary>
    ''' Checks that record-type bank fields either map straight to their indicator letter or are
    ''' translated to it. i-FTS2 multi-line checks P, W and I; OMAKASE checks "File Type-P" and
    ''' "Record Type-I"; every other format passes at once. For each named field whose MappedValues
    ''' is non-empty and is not the letter (case-insensitive), some translator setting for that
    ''' field must have the letter as BankValue. Otherwise an error box is shown and False is
    ''' returned.
    ''' </summary>
    Private Function VerifyRecordTypeIndicators() As Boolean
        Dim iValid As Boolean = False
        Dim outputFileFormat As String = getOutputFileFormat()
        If outputFileFormat = iFTS2MultiLineFormat.OutputFormatString() Then
            For Each mapBankFieldComponent As MapBankField In _dataModel.MapBankFields
                ' iValid is reset before each of the three checks, so a match found for one field
                ' cannot let another field pass.
                iValid = False
                If mapBankFieldComponent.BankField.Equals("Record Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not ZALVALIX.MAGIC.Common.HelperModule.IsNothingOrEmptyString(mapBankFieldComponent.MappedValues) Then
                        ' Example: a mapped value of "p" passes directly; a mapped value of "PAY"
                        ' passes only if a translator row for "Record Type-P" has BankValue "P"
                        ' (in any case).
                        If Not "P".Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            'need to check if translator setting available for bankfield and mapped value
                            For Each translator As TranslatorSetting In _dataModel.TranslatorSettings
                                If translator.BankFieldName.Equals("Record Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "P".Equals(translator.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        iValid = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not iValid Then
                                MessageBox.Show("Bank Field 'Record Type-P' is not 'P'.Please translate the 'Record Type-P'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
                iValid = False
                If mapBankFieldComponent.BankField.Equals("Record Type-W", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not ZALVALIX.MAGIC.Common.HelperModule.IsNothingOrEmptyString(mapBankFieldComponent.MappedValues) Then
                        If Not "W".Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            'need to check if translator setting available for bankfield and mapped value
                            For Each translator As TranslatorSetting In _dataModel.TranslatorSettings
                                If translator.BankFieldName.Equals("Record Type-W", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "W".Equals(translator.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        iValid = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not iValid Then
                                MessageBox.Show("Bank Field 'Record Type-W' is not 'W'.Please translate the 'Record Type-W'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
                iValid = False
                If mapBankFieldComponent.BankField.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not ZALVALIX.MAGIC.Common.HelperModule.IsNothingOrEmptyString(mapBankFieldComponent.MappedValues) Then
                        If Not "I".Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            'need to check if translator setting available for bankfield and mapped value
                            For Each translator As TranslatorSetting In _dataModel.TranslatorSettings
                                If translator.BankFieldName.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "I".Equals(translator.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        iValid = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not iValid Then
                                MessageBox.Show("Bank Field 'Record Type-I' is not 'I'.Please translate the 'Record Type-I'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        ElseIf outputFileFormat = OMAKASEFormat.OutputFormatString() Then
            ' OMAKASE uses the same pattern as i-FTS2 but checks "File Type-P" in place of "Record
            ' Type-P" and has no W check.
            For Each mapBankFieldComponent As MapBankField In _dataModel.MapBankFields
                iValid = False
                If mapBankFieldComponent.BankField.Equals("File Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not ZALVALIX.MAGIC.Common.HelperModule.IsNothingOrEmptyString(mapBankFieldComponent.MappedValues) Then
                        If Not "P".Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            'need to check if translator setting available for bankfield and mapped value
                            For Each translator As TranslatorSetting In _dataModel.TranslatorSettings
                                If translator.BankFieldName.Equals("File Type-P", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "P".Equals(translator.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        iValid = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not iValid Then
                                MessageBox.Show("Bank Field 'File Type-P' is not 'P'.Please translate the 'File Type-P'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
                iValid = False
                If mapBankFieldComponent.BankField.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not ZALVALIX.MAGIC.Common.HelperModule.IsNothingOrEmptyString(mapBankFieldComponent.MappedValues) Then
                        If Not "I".Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            'need to check if translator setting available for bankfield and mapped value
                            For Each translator As TranslatorSetting In _dataModel.TranslatorSettings
                                If translator.BankFieldName.Equals("Record Type-I", StringComparison.InvariantCultureIgnoreCase) Then
                                    If "I".Equals(translator.BankValue, StringComparison.InvariantCultureIgnoreCase) Then
                                        iValid = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not iValid Then
                                MessageBox.Show("Bank Field 'Record Type-I' is not 'I'.Please translate the 'Record Type-I'.", "Generate Common Template Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
            '***************************Check if Mapped Value and the Translator setting matches with the value for Record type indicators, else prompt user with the error message

        Else
            Return True
        End If
        Return True
    End Function

    ''' <summary>
    ''' To validate user's input on template header and detail mappings for errors
    ''' </summary>
    ''' <returns>
    ''' Boolean. <br/>
    ''' - True  : No error found. <br/>
    ''' - False : Error found. </returns>
    ''' <remarks></remarks>
    Private Function VerifyMapping() As Boolean
        ' Validates the detail mapping in one pass. It checks record-type fields against the
        ' indicators stored in the data model, then checks sample source values against each bank
        ' field's data type. An error ends the pass with one message box; answering No to the
        ' multi-source prompt returns False with no error box.
        Dim strSourceValue As String = String.Empty
        Dim ErrorMessage As String = String.Empty
        Dim iNumber As Decimal = 0
        Dim dtDate As Date = Date.Today
        Dim outputFileFormat As String = getOutputFileFormat()
        'for i-FTS2 & OMAKASE, record type field may not appear as output of calculated field !! should check record type
        'indicator is matching with source field. For i-FTS2 also Record type W to be mapped with Source record type W if mapped to
        'first column as calculated field.

        Dim recordTypeP As String = ""
        ' Empty or missing indicators in the data model are turned into "" so the case-insensitive
        ' comparisons below have a string to compare against.
        Dim recordTypeW As String = ""
        Dim recordTypeI As String = ""
        With _dataModel
            recordTypeP = IIf(IsNothingOrEmptyString(.PIndicator), "", .PIndicator)
            recordTypeW = IIf(IsNothingOrEmptyString(.WIndicator), "", .WIndicator)
            recordTypeI = IIf(IsNothingOrEmptyString(.IIndicator), "", .IIndicator)
        End With

        For Each mapBankFieldComponent As MapBankField In _dataModel.MapBankFields
            ' For i-FTS2 multi-line and OMAKASE, the record-type bank fields must map to exactly
            ' the indicator values set for the template, compared without case. The bank field
            ' names here are matched with "=", which is case-sensitive, unlike the checks in
            ' VerifyRecordTypeIndicators.
            If outputFileFormat = iFTS2MultiLineFormat.OutputFormatString() Or outputFileFormat = OMAKASEFormat.OutputFormatString() Then
                If mapBankFieldComponent.BankField = "Record Type-P" Then
                    If Not recordTypeP.Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                        ErrorMessage = "Bank Field 'Record Type-P' must be Mapped to Correct Record Indicator Field in the Source File!"
                        ' Exit For stops the whole pass, so no data type checks run after a
                        ' record-type error.
                        Exit For
                    End If
                End If
                If mapBankFieldComponent.BankField = "Record Type-I" Then
                    If Not recordTypeI.Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                        ErrorMessage = "Bank Field 'Record Type-I' must be Mapped to Correct Record Indicator Field in the Source File!"
                        Exit For
                    End If
                End If

                ' The W indicator is checked only for i-FTS2 multi-line; OMAKASE checks only P and
                ' I.
                If (outputFileFormat = iFTS2MultiLineFormat.OutputFormatString()) Then
                    If mapBankFieldComponent.BankField = "Record Type-W" Then
                        If Not recordTypeW.Equals(mapBankFieldComponent.MappedValues, StringComparison.InvariantCultureIgnoreCase) Then
                            ErrorMessage = "Bank Field 'Record Type-W' must be Mapped to Correct Record Indicator Field in the Source File!"
                            Exit For
                        End If
                    End If
                End If
            End If

            ' Bank fields with no data type need no format check and are skipped.
            If IsNothing(mapBankFieldComponent.DataType) Then Continue For

            Select Case mapBankFieldComponent.DataType.ToUpper
                Case "NUMBER", "CURRENCY"
                    ' A number or currency bank field fed by more than one source field needs the
                    ' user's confirmation; answering No returns False at once without showing an
                    ' error box.
                    If mapBankFieldComponent.MappedSourceFields.Count > 1 Then
                        If MessageBox.Show(String.Format("BankField: '{0}' is mapped to more than one source fields. Do you want to continue?", mapBankFieldComponent.BankField), "Confirm", MessageBoxButtons.YesNo) = DialogResult.No Then Return False
                    End If
                    For Each mapSrcFieldComponent As MapSourceField In mapBankFieldComponent.MappedSourceFields
                        strSourceValue = String.Empty
                        If Not IsNothingOrEmptyString(mapSrcFieldComponent.SourceFieldValue) Then
                            ' Double and single quotes are removed from the sample value before
                            ' parsing, so a sample such as '1,234.50' in quotes is tested as
                            ' 1,234.50 with the template's decimal and thousand separators.
                            strSourceValue = mapSrcFieldComponent.SourceFieldValue.Replace("""", "").Replace("'", "")
                        End If

                        ' ErrorMessage is overwritten by each mismatch and the loop carries on, so
                        ' only the last mismatch found is reported.
                        If Not IsDecimalDataType(strSourceValue, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, iNumber) Then ErrorMessage = "Field type of '" & mapBankFieldComponent.BankField & "' and '" & mapSrcFieldComponent.SourceFieldName & "' do not match."
                    Next
                Case "DATETIME"
                    For Each mapSrcFieldComponent As MapSourceField In mapBankFieldComponent.MappedSourceFields

                        strSourceValue = String.Empty
                        If Not IsNothingOrEmptyString(mapSrcFieldComponent.SourceFieldValue) Then
                            strSourceValue = mapSrcFieldComponent.SourceFieldValue.Replace("""", "").Replace("'", "")
                        End If

                        ' Spaces are removed from the sample date only when the date separator is
                        ' "<Space>"; "No Space" and every other separator leave the value as it
                        ' is. For example, "01 02 2020" is tested as "01022020".
                        If cboDateSep.Text <> "No Space" Then
                            If cboDateSep.Text = "<Space>" Then strSourceValue = strSourceValue.Replace(" ", "")
                        End If

                        ' The date test uses the separator and date type chosen in the combos
                        ' together with the template's IsZeroInDate setting.
                        If Not IsDateDataType(strSourceValue, cboDateSep.Text, cboDateType.Text, _dataModel.IsZeroInDate) Then ErrorMessage = "Field type of '" & mapBankFieldComponent.BankField & "' and '" & mapSrcFieldComponent.SourceFieldName & "' do not match."
                    Next
            End Select
        Next mapBankFieldComponent

        If ErrorMessage <> String.Empty Then
            MessageBox.Show(ErrorMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' True only when no check set an error message.
        Return ErrorMessage = String.Empty
    End Function
#End Region

#Region " Fill DataTable with editable list or lookup list "

    ''' <summary>
    ''' Rebuilds the lists behind the bank-field combo columns. Both DataTables are created on the
    ''' first call only and emptied on every call, so bindings made earlier keep pointing at the
    ''' same table objects.
    ''' </summary>
    Private Sub FillEditableTable()
        If dtEditableList Is Nothing Then
            dtEditableList = New DataTable
            dtEditableList.Columns.Add("Field1", GetType(String))
        End If
        dtEditableList.Rows.Clear()

        If dtPaymentBankFields Is Nothing Then
            dtPaymentBankFields = New DataTable
            dtPaymentBankFields.Columns.Add("BankField", GetType(String))
        End If
        dtPaymentBankFields.Rows.Clear()

        ' Both a current template and a current output template are needed. Without either, the
        ' editable list stays empty, the payment and calculated combos keep their previous
        ' binding, and the editable-setting combo is still bound to the empty list.
        Dim commonTemplate As CommonTemplateTextDetail = bindingSrcCommonTemplateTextDetailCollection.Current
        Dim outputFormat As MasterTemplateList = bindingSrcOutputTemplate.Current
        If Not commonTemplate Is Nothing AndAlso Not outputFormat Is Nothing Then
            ' The editable-settings combo lists the editable field names that BaseFileFormat gives
            ' for the chosen output format.
            For Each item As String In FileFormat.BaseFileFormat.GetEditableFields(outputFormat.OutputFormat)
                dtEditableList.Rows.Add(New Object() {item})
            Next
            ' For the multi-record formats, the lookup and calculated combos list only a fixed
            ' range of the template's bank fields, held in dtPaymentBankFields, instead of all of
            ' them.
            If outputFormat.OutputFormat = iFTS2MultiLineFormat.OutputFormatString() OrElse outputFormat.OutputFormat = OMAKASEFormat.OutputFormatString() Then
                Dim i% = 0
                If outputFormat.OutputFormat = iFTS2MultiLineFormat.OutputFormatString() Then
                    'ingore header
                    If commonTemplate.MapBankFields.Count > 14 Then
                        ' i-FTS2: positions 1 to 13 are used, and only when there are more than 14
                        ' fields; position 0 is skipped. With 14 fields or fewer the list stays
                        ' empty.
                        For i = 1 To 13
                            dtPaymentBankFields.Rows.Add(New Object() {commonTemplate.MapBankFields(i).BankField})
                        Next
                    End If
                ElseIf outputFormat.OutputFormat = OMAKASEFormat.OutputFormatString() Then
                    'ingore header
                    If commonTemplate.MapBankFields.Count > 34 Then
                        ' OMAKASE: needs more than 34 fields, then takes positions 13 up to 42, or
                        ' up to the last field if that comes first. Example: 40 fields gives
                        ' positions 13 to 39 (27 rows); 50 fields gives 13 to 42 (30 rows).
                        For i = 13 To Math.Min(42, commonTemplate.MapBankFields.Count - 1)
                            dtPaymentBankFields.Rows.Add(New Object() {commonTemplate.MapBankFields(i).BankField})
                        Next
                    End If
                End If
                ' In this branch both combos show and store the "BankField" column of
                ' dtPaymentBankFields, and DataPropertyName is not set here.
                Me.bindingSrcLookupBankField.DataSource = Me.dtPaymentBankFields
                Me.dgvLookupCellCmbBankField.DisplayMember = "BankField"
                Me.dgvLookupCellCmbBankField.ValueMember = "BankField"
                Me.dgvLookupCellCmbBankField.DataSource = Me.bindingSrcLookupBankField

                Me.bindingSrcCalculatedFieldsBankField.DataSource = Me.dtPaymentBankFields
                Me.dgvCalculatedFieldsCellCmbBankField.DisplayMember = "BankField"
                Me.dgvCalculatedFieldsCellCmbBankField.ValueMember = "BankField"
                Me.dgvCalculatedFieldsCellCmbBankField.DataSource = Me.bindingSrcCalculatedFieldsBankField
            Else
                ' For every other format, both combos list the bank fields of the current template,
                ' its own MapBankFields. Each cell stores its choice in BankFieldName.
                Me.bindingSrcLookupBankField.DataSource = commonTemplate.MapBankFields
                Me.dgvLookupCellCmbBankField.DisplayMember = "BankField"
                Me.dgvLookupCellCmbBankField.ValueMember = "BankField"
                Me.dgvLookupCellCmbBankField.DataPropertyName = "BankFieldName"
                Me.dgvLookupCellCmbBankField.DataSource = Me.bindingSrcLookupBankField

                Me.bindingSrcCalculatedFieldsBankField.DataSource = commonTemplate.MapBankFields
                Me.dgvCalculatedFieldsCellCmbBankField.DisplayMember = "BankField"
                Me.dgvCalculatedFieldsCellCmbBankField.ValueMember = "BankField"
                Me.dgvCalculatedFieldsCellCmbBankField.DataPropertyName = "BankFieldName"
                Me.dgvCalculatedFieldsCellCmbBankField.DataSource = Me.bindingSrcCalculatedFieldsBankField
            End If
        End If

        ' The editable-setting combo column shows and stores the single Field1 column filled
        ' above.
        Me.bindingSrcEditableSettingsBankField.DataSource = dtEditableList
        dgvTranslatorEditableSettingCellBankField.DisplayMember = "Field1"
        dgvTranslatorEditableSettingCellBankField.ValueMember = "Field1"
        dgvTranslatorEditableSettingCellBankField.DataSource = Me.bindingSrcEditableSettingsBankField
    End Sub

#End Region

#Region " For IFTS2 single line format "
    ''' <summary>
    ''' The record-indicator and checkbox states are refreshed when the output template combo loses
    ''' focus, so they reflect the template chosen there.
    ''' </summary>
    Private Sub cboOutputTemplate_LostFocus(sender As Object, e As EventArgs) Handles cboOutputTemplate.LostFocus
        EnableDisableRecordIndicator()
    End Sub

    ''' <summary>
    ''' Sets three control states by output format. Record-type formats enable the indicator group
    ''' and disable both checkboxes. i-FTS2 single line disables the indicator group and fixed width
    ''' but allows header-as-field. All other formats disable the indicator group and enable both
    ''' checkboxes. The record-type test runs first, so it wins if both tests are true.
    ''' </summary>
    Private Sub EnableDisableRecordIndicator()
        If IsFileFormatUsingRecordTypes() Then
            RecordTypeIndicatorGroupBox.Enabled = True
            chkHeaderAsField.Enabled = False
            chkFixedWidth.Enabled = False
        ElseIf isIFTS2SingleLine() Then
            RecordTypeIndicatorGroupBox.Enabled = False
            chkHeaderAsField.Enabled = True
            chkFixedWidth.Enabled = False
        Else
            RecordTypeIndicatorGroupBox.Enabled = False
            chkHeaderAsField.Enabled = True
            chkFixedWidth.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns False when no output template is selected; otherwise HelperModule decides from the
    ''' template's OutputFormat string.
    ''' </summary>
    Private Function isIFTS2SingleLine() As Boolean
        Dim IsOutputIFTS2SL As Boolean = False
        If bindingSrcOutputTemplate.Current Is Nothing Then Return False

        Dim outputFormat As MasterTemplateList
        outputFormat = bindingSrcOutputTemplate.Current
        If ZALVALIX.MAGIC.Common.HelperModule.IsIFTS2SingleLine(outputFormat.OutputFormat) Then
            IsOutputIFTS2SL = True
        End If
        Return IsOutputIFTS2SL
    End Function

    ''' <summary>
    ''' Same pattern as isIFTS2SingleLine, using HelperModule.IsFileFormatUsingRecordTypes. With no
    ''' output template selected the result is False, which leaves the record-type group disabled.
    ''' </summary>
    Private Function IsFileFormatUsingRecordTypes() As Boolean
        Dim usesRecordTypes As Boolean = False
        If bindingSrcOutputTemplate.Current Is Nothing Then Return False

        Dim outputFormat As MasterTemplateList
        outputFormat = bindingSrcOutputTemplate.Current
        If ZALVALIX.MAGIC.Common.HelperModule.IsFileFormatUsingRecordTypes(outputFormat.OutputFormat) Then
            usesRecordTypes = True
        End If
        Return usesRecordTypes
    End Function

#End Region

End Class
