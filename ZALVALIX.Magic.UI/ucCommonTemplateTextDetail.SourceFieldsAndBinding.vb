' Turns a sample row of the chosen source file into the template's source fields, checks
' record-type and field-type settings, and binds the template's collections to the grids and
' lookup lists. btnSeparate_Click rebuilds MapSourceFields from scratch after the user confirms.
' UpdateMapSourceFields and UpdateMapSourceFieldsWithRecordTypes instead refresh the values from a
' new file and keep the existing field names. These paths read MapSourceFields, and
' setDataSourceToBindingSource points every binding source at _dataModel's collections.
' Fixed-width files are cut at the semicolon positions typed into txtSampleRowData. Other formats
' use the output format of the template selected in bindingSrcOutputTemplate.
Imports ZALVALIX.MAGIC.Common
Imports System.Text
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

    ''' <summary>
    ''' Checks that a source field's sample value can be read as the mapped bank field's DataType,
    ''' compared without regard to case. A bank field with no DataType passes. Only NUMBER, CURRENCY
    ''' and DATETIME are checked, and any other type passes. On a mismatch it shows its own error
    ''' box and returns False, so callers need no message of their own.
    ''' </summary>
    Private Function ValidateTypeOfMappedFields(ByVal _objMapBankField As MapBankField, ByVal objCusValue As MapSourceField) As Boolean


        ' Stays empty when SourceFieldValue is Nothing, so a missing value is tested as an empty
        ' string.
        Dim strCusValue As String = String.Empty
        Dim strErrorMessage As String = String.Empty
        Dim decCusValue As Decimal = 0
        Dim dtCusValue As DateTime = Date.Today

        If _objMapBankField.DataType Is Nothing Then Return True

        Select Case _objMapBankField.DataType.ToUpper
            Case "NUMBER", "CURRENCY"
                If Not (objCusValue.SourceFieldValue Is Nothing) Then
                    ' Double and single quotes are removed before parsing. For example, "12.5" in
                    ' double quotes is tested as 12.5 with the model's decimal and thousand
                    ' separators.
                    strCusValue = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                End If
                If Not IsDecimalDataType(strCusValue, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, decCusValue) Then
                    strErrorMessage = "Field type '" & _objMapBankField.BankField & "' and '" & objCusValue.SourceFieldName & "' do not match."
                End If

            Case "DATETIME"
                If Not (objCusValue.SourceFieldValue Is Nothing) Then
                    strCusValue = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")

                    ' Only the "<Space>" setting changes the value: all spaces are removed, so "01
                    ' 02 2020" is tested as "01022020". "No Space" and any other separator leave
                    ' the value as it is.
                    If cboDateSep.Text <> "No Space" Then
                        If cboDateSep.Text = "<Space>" Then
                            strCusValue = strCusValue.Replace(" ", "")
                        End If
                    End If
                End If
                ' The separator and date-type combo texts are passed as shown, including the
                ' literal "<Space>".
                If Not IsDateDataType(strCusValue, cboDateSep.Text, cboDateType.Text, _dataModel.IsZeroInDate) Then
                    strErrorMessage = "Field type '" & _objMapBankField.BankField & "' and '" & objCusValue.SourceFieldName & "' do not match."
                End If

        End Select

        'values of selected MapBankfield MapSourceField are not of the same type with the bank
        If Not strErrorMessage = String.Empty Then
            MessageBox.Show(strErrorMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Return strErrorMessage = String.Empty
    End Function

    ''' <summary>
    ''' AndAlso stops at the first failing check, so a record-type error means the enclosure and
    ''' delimiter checks are not run and report nothing.
    ''' </summary>
    Private Function ValidateFieldsForFormatsWithRecordTypes() As Boolean
        If Not (ValidateRecordTypes() AndAlso ValidateEnclosureCharacter() AndAlso ValidateDelimiterCharacter()) Then Return False

        Return True
    End Function

    Private Function ValidateRecordTypes()
        Dim sbMessage As StringBuilder = New StringBuilder

        Try

            If IsNothingOrEmptyString(_dataModel.PColumn) Then
                sbMessage.AppendLine(String.Format(MsgReader.GetString("E00000050"), "P Column"))
            End If


            If IsNothingOrEmptyString(_dataModel.PIndicator) Then
                sbMessage.AppendLine(String.Format(MsgReader.GetString("E00000050"), "P Indicator"))
            End If

            If Not IsNothingOrEmptyString(_dataModel.WColumn) Then
                If IsNothingOrEmptyString(_dataModel.WIndicator) Then
                    sbMessage.AppendLine(String.Format(MsgReader.GetString("E00000050"), "W Indicator"))
                End If
            Else
                If Not IsNothingOrEmptyString(_dataModel.WIndicator) Then
                    sbMessage.AppendLine(String.Format(MsgReader.GetString("E00000050"), "W Column"))
                End If
            End If

            If Not IsNothingOrEmptyString(_dataModel.IColumn) Then
                If IsNothingOrEmptyString(_dataModel.IIndicator) Then
                    sbMessage.AppendLine(String.Format(MsgReader.GetString("E00000050"), "I Indicator"))
                End If
            Else
                If Not IsNothingOrEmptyString(_dataModel.IIndicator) Then
                    sbMessage.AppendLine(String.Format(MsgReader.GetString("E00000050"), "I Column"))
                End If
            End If

            If sbMessage.ToString = String.Empty Then
                Return True
            Else
                ' The same message title is used for both validation failures and exceptions.
                ZALVALIXExceptionManager.LogAndShowError("Error on getting sample row : ", sbMessage.ToString)
                Return False
            End If

        Catch ex As Exception
            ' Any exception while reading the model counts as a failed validation.
            ZALVALIXExceptionManager.LogAndShowError("Error on getting sample row : ", ex.Message.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the OutputFormat of the MasterTemplateList currently selected in
    ''' bindingSrcOutputTemplate, or "" when nothing is selected. The Finally block is empty, so a
    ''' failed cast still reaches the caller.
    ''' </summary>
    Private Function getOutputFileFormat() As String
        Dim retVal As String = ""

        Try
            If bindingSrcOutputTemplate.Current IsNot Nothing Then
                Dim objMasterTemplateList As MasterTemplateList = CType(bindingSrcOutputTemplate.Current, MasterTemplateList)
                retVal = objMasterTemplateList.OutputFormat
            End If
        Finally

        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Re-reads the sample row from newSrcFilename and writes its values into the existing
    ''' MapSourceFields by position, adding any extra fields at the end. An empty file name or an
    ''' empty mapping leaves through Exit Function, and both that and Return Nothing give False in
    ''' this Boolean function.
    ''' </summary>
    Private Function UpdateMapSourceFields(ByVal newSrcFilename As String) As Boolean
        If (newSrcFilename = "") Or (_dataModel.MapSourceFields.Count = 0) Then Exit Function

        Dim SourceFieldNames As New List(Of String)

        Dim SourceFieldValues As New List(Of String)

        Dim isSuccess As Boolean = False

        ' The format is fetched here but only the non-fixed-width branch uses it.
        Dim output_fileformat As String = getOutputFileFormat()

        If chkFixedWidth.Checked Then
            ' A fixed-width separation needs a sample row with semicolon markers. Without one,
            ' nothing is changed.
            If txtSampleRowData.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E10000060"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnRetrieve.Focus()
                Return Nothing
            End If

            If txtSampleRowData.Text.LastIndexOf(";") = -1 Then
                MessageBox.Show(MsgReader.GetString("E10000059"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtSampleRowData.Focus()
                Exit Function
            End If

            'retrieve the character positions
            Dim pos As New List(Of Integer)
            ' Collects the index of every semicolon in order. For example, "AB;CDE;F" gives pos =
            ' {2, 6}. The loop also stops when the text ends with a semicolon, because the next
            ' start would be past the end.
            Dim startPos As Object = 0
            Do
                startPos = txtSampleRowData.Text.IndexOf(";", startPos) 'set starting position to next semicolon
                If startPos = -1 Then Exit Do
                pos.Add(CInt(startPos))

                startPos = startPos + 1
                If startPos >= txtSampleRowData.Text.Length Then
                    Exit Do
                End If
            Loop While startPos <> -1
            'DoSeperation
            isSuccess = SeparateFixedWidthFile(newSrcFilename, SourceFieldNames, SourceFieldValues, pos)
            If Not isSuccess Then
                Return Nothing
            End If
        Else
            ' Delimited files are split according to the selected template's output format.
            isSuccess = SeparateNonFixedWidthFile(newSrcFilename, SourceFieldNames, SourceFieldValues, output_fileformat)
            If Not isSuccess Then
                Return Nothing
            End If
        End If

        'validate the number of fields
        If SourceFieldNames.Count < _dataModel.MapSourceFields.Count() Then
            ' The new file may have more fields than the mapping but not fewer. Fewer fields is
            ' reported with the file name and the update is refused.
            ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(MsgReader.GetString("E10000049"), newSrcFilename))
            Return Nothing
        End If

        'validate the header values if any
        If chkHeaderAsField.Checked AndAlso Convert.ToInt32(txtHeaderRowNo.Number) <> 0 Then
            ' When headers are used as field names, each existing name must equal the new file's
            ' name at the same position. For example, existing {A, B} against new {A, C, D} fails
            ' at index 1. Names past the existing count are not compared.
            Dim indx As Integer = 0
            For indx = 0 To _dataModel.MapSourceFields.Count - 1
                If _dataModel.MapSourceFields.Item(indx).SourceFieldName <> SourceFieldNames.Item(indx) Then
                    ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(MsgReader.GetString("E10000049"), newSrcFilename))
                    Return Nothing
                End If
            Next
        End If

        'update MapSourceField field names and values
        Dim isIndexExceed As Integer = 0

        ' Positions inside the existing mapping only take the new value and keep their old name.
        ' Positions beyond it become new fields, which are also added to the three reference
        ' combos.
        For Each val As String In SourceFieldNames
            Dim objCusValue As MapSourceField
            If (isIndexExceed >= _dataModel.MapSourceFields.Count()) Then
                objCusValue = New MapSourceField()
                objCusValue.SourceFieldName = val
                objCusValue.SourceFieldValue = SourceFieldValues.Item(isIndexExceed)

                ' A clashing name gets its 1-based position as a suffix, so "Amount" found at
                ' index 4 becomes "Amount_5".
                If _dataModel.MapSourceFields.IsFound(objCusValue) Then
                    objCusValue.SourceFieldName = String.Format("{0}_{1}", val, isIndexExceed + 1)
                End If

                _dataModel.MapSourceFields.Add(objCusValue)
                cboDuplicateTxnRefField1.Items.Add(objCusValue.SourceFieldName)
                cboDuplicateTxnRefField2.Items.Add(objCusValue.SourceFieldName)
                cboDuplicateTxnRefField3.Items.Add(objCusValue.SourceFieldName)
            Else
                _dataModel.MapSourceFields.Item(isIndexExceed).SourceFieldValue = SourceFieldValues.Item(isIndexExceed)
            End If
            isIndexExceed = isIndexExceed + 1

        Next
        ' The editable table is refreshed only after all values and names are in place.
        FillEditableTable()

        Return True
    End Function

    ''' <summary>
    ''' Record-type version of UpdateMapSourceFields. The new file must have at least as many fields
    ''' in total as the mapping, and at least as many P-Field, W-Field and I-Field names of each
    ''' kind. For example, a mapping with 3 P-Fields against a file with 2 is refused even when the
    ''' total count is enough.
    ''' </summary>
    Private Function UpdateMapSourceFieldsWithRecordTypes(ByVal newSrcFileName As String) As Boolean
        Dim ixP As Integer = 0
        Dim ixW As Integer = 0
        Dim ixI As Integer = 0
        Dim iz As Integer = 0
        Dim iy As Integer = 0
        Dim ix As Integer = 0

        If (newSrcFileName = "") Or (_dataModel.MapSourceFields.Count = 0) Then Exit Function

        Dim lstSourceFieldNames As New List(Of String)

        Dim lstSourceFieldValues As New List(Of String)

        Dim isSuccess As Boolean = False

        Dim output_fileformat As String = getOutputFileFormat()

        'validate the number of fields
        If _dataModel.MapSourceFields.Count <> 0 Then
            ' The data model splits record-type files, filling names and values in matching order.
            isSuccess = _dataModel.SeparateNonFixedWidthFileWithRecordTypes(newSrcFileName, lstSourceFieldNames, lstSourceFieldValues, output_fileformat)
            If Not isSuccess Then
                Return Nothing
            End If

            If lstSourceFieldNames.Count < _dataModel.MapSourceFields.Count() Then
                ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(MsgReader.GetString("E10000049"), newSrcFileName))
                Return Nothing
            Else
                ' Fields are counted by name prefix only. Names without a P-, W- or I-Field prefix
                ' count toward none of the three kinds.
                For Each objMapSource As MapSourceField In _dataModel.MapSourceFields
                    If objMapSource.SourceFieldName.StartsWith("P-Field") Then
                        ixP += 1
                    ElseIf objMapSource.SourceFieldName.StartsWith("W-Field") Then
                        ixW += 1
                    ElseIf objMapSource.SourceFieldName.StartsWith("I-Field") Then
                        ixI += 1
                    End If
                Next

                For index As Integer = 0 To lstSourceFieldNames.Count - 1
                    If lstSourceFieldNames(index).StartsWith("P-Field") Then
                        iz += 1
                    ElseIf lstSourceFieldNames(index).StartsWith("W-Field") Then
                        iy += 1
                    ElseIf lstSourceFieldNames(index).StartsWith("I-Field") Then
                        ix += 1
                    End If
                Next

                ' Any kind that has fewer fields in the new file than in the mapping fails the
                ' update.
                If iz < ixP OrElse iy < ixW OrElse ix < ixI Then
                    ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(MsgReader.GetString("E10000049"), newSrcFileName))
                    Return Nothing
                End If

                'update MapSourceField field names and values
                Dim isIndexExceed As Integer = 0

                ' isIndexExceed advances for every new name, including names without a prefix.
                ' When IsFound reports a match, the value is written to the entry at the same
                ' position, not to the matched entry. Otherwise a new field is inserted at that
                ' position, shifting later entries. Only new P-Field names are added to the
                ' reference combos.
                For Each val As String In lstSourceFieldNames
                    Dim objCusValue As MapSourceField
                    If val.StartsWith("P-Field") Then
                        objCusValue = New MapSourceField()
                        objCusValue.SourceFieldName = val
                        objCusValue.SourceFieldValue = lstSourceFieldValues.Item(isIndexExceed)

                        If _dataModel.MapSourceFields.IsFound(objCusValue) Then
                            _dataModel.MapSourceFields.Item(isIndexExceed).SourceFieldValue = lstSourceFieldValues.Item(isIndexExceed)
                        Else
                            _dataModel.MapSourceFields.Insert(isIndexExceed, objCusValue)
                            cboDuplicateTxnRefField1.Items.Add(val)
                            cboDuplicateTxnRefField2.Items.Add(val)
                            cboDuplicateTxnRefField3.Items.Add(val)
                        End If
                    ElseIf val.StartsWith("W-Field") Then
                        objCusValue = New MapSourceField()
                        objCusValue.SourceFieldName = val
                        objCusValue.SourceFieldValue = lstSourceFieldValues.Item(isIndexExceed)

                        If _dataModel.MapSourceFields.IsFound(objCusValue) Then
                            _dataModel.MapSourceFields.Item(isIndexExceed).SourceFieldValue = lstSourceFieldValues.Item(isIndexExceed)
                        Else
                            _dataModel.MapSourceFields.Insert(isIndexExceed, objCusValue)
                        End If

                    ElseIf val.StartsWith("I-Field") Then
                        objCusValue = New MapSourceField()
                        objCusValue.SourceFieldName = val
                        objCusValue.SourceFieldValue = lstSourceFieldValues.Item(isIndexExceed)

                        If _dataModel.MapSourceFields.IsFound(objCusValue) Then
                            _dataModel.MapSourceFields.Item(isIndexExceed).SourceFieldValue = lstSourceFieldValues.Item(isIndexExceed)
                        Else
                            _dataModel.MapSourceFields.Insert(isIndexExceed, objCusValue)
                        End If

                    End If

                    isIndexExceed = isIndexExceed + 1
                Next

                FillEditableTable()
                Return True
            End If


        End If

        ' Reached only when the mapping is empty, and gives False.
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the source fields from the sample row. Checks run in this order: sample text,
    ''' mandatory fields, record types, confirmation before overwriting, and separation. Any failure
    ''' up to that point returns before anything is cleared, so the existing mapping stays intact.
    ''' After that, the model is cleared and refilled, and the combos, bank fields, editable table
    ''' and bindings are rebuilt.
    ''' </summary>
    Private Sub btnSeparate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeparate.Click

        Try
            If txtSampleRowData.Text.Trim = "" Then
                ' The cursor is reset before the message so it does not stay busy while the box is
                ' open.
                Me.Cursor = Cursors.Default
                MessageBox.Show(MsgReader.GetString("E10000060"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnRetrieve.Focus()
                Return
            End If

            'check if the manadatory fields are filled in on this tab first
            If ValidateMandatoryField() = False Then Exit Sub

            If Me.IsFileFormatUsingRecordTypes Then
                If Not ValidateRecordTypes() Then
                    Return
                End If
            End If

            If _dataModel.MapSourceFields.Count > 0 Then
                ' Confirmation is asked only when fields already exist. Any answer other than Yes
                ' aborts before any data is touched.
                If MessageBox.Show(MsgReader.GetString("E10000050"), "Confirm", _
                 MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                    Return
                End If
            End If

            Dim SourceFieldNames As New List(Of String)
            Dim SourceFieldValues As New List(Of String)
            Dim isSuccess As Boolean = False
            Dim output_fileformat As String = getOutputFileFormat()

            ' The busy cursor is set only after every prompt, and the Finally block restores the
            ' default on every exit.
            Me.Cursor = Cursors.AppStarting

            If chkFixedWidth.Checked = True Then

                If txtSampleRowData.Text.LastIndexOf(";") = -1 Then

                    Me.Cursor = Cursors.Default

                    MessageBox.Show(MsgReader.GetString("E10000059"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    txtSampleRowData.Focus()

                    Return

                End If

                'retrieve the character positions
                Dim pos As New List(Of Integer)
                ' This is the same semicolon scan as in UpdateMapSourceFields, applied to the
                ' current source file.
                Dim startPos As Object = 0
                Do
                    startPos = txtSampleRowData.Text.IndexOf(";", startPos) 'set starting position to next semicolon
                    If startPos = -1 Then Exit Do
                    pos.Add(CInt(startPos))

                    startPos = startPos + 1
                    If startPos >= txtSampleRowData.Text.Length Then
                        Exit Do
                    End If
                Loop While startPos <> -1
                'DoSeperation
                isSuccess = SeparateFixedWidthFile(txtSourceFileName.Text, SourceFieldNames, SourceFieldValues, pos)
                If Not isSuccess Then
                    Me.Cursor = Cursors.Default
                    Return
                End If
            Else
                ' Record-type formats are split by the data model. Other delimited formats are
                ' split by this control.
                If Me.IsFileFormatUsingRecordTypes Then
                    isSuccess = _dataModel.SeparateNonFixedWidthFileWithRecordTypes(txtSourceFileName.Text, SourceFieldNames, SourceFieldValues, output_fileformat)
                Else
                    isSuccess = SeparateNonFixedWidthFile(txtSourceFileName.Text, SourceFieldNames, SourceFieldValues, output_fileformat)
                End If
                If Not isSuccess Then
                    Me.Cursor = Cursors.Default
                    Return
                End If
            End If
            ' Dependent collections and the old fields are cleared only after separation has
            ' succeeded.
            _dataModel.ClearSourceFieldDependantCollections()

            Dim intidx As Integer = 0

            _dataModel.MapSourceFields.Clear()


            If Not _dataModel Is Nothing Then
                ' Creates one MapSourceField per separated name, in file order, each paired with
                ' the value at the same index.
                For intidx = 0 To SourceFieldNames.Count - 1

                    Dim objCusValue As New MapSourceField
                    objCusValue.SourceFieldName = SourceFieldNames.Item(intidx)
                    objCusValue.SourceFieldValue = SourceFieldValues.Item(intidx)
                    _dataModel.MapSourceFields.Add(objCusValue)

                Next
            End If

            'repopulate duplicate txn cond. control
            populateReferenceFields()
            ' Index 0 is the blank entry inserted by populateReferenceFields, so all three
            ' reference selections start empty.
            cboDuplicateTxnRefField1.SelectedIndex = 0
            cboDuplicateTxnRefField2.SelectedIndex = 0
            cboDuplicateTxnRefField3.SelectedIndex = 0
            PopulateMapBankField()


            FillEditableTable()

            setDataSourceToBindingSource()


        Catch ex As UnequalNumberOfFields
            ' Field-count mismatches are reported with the sample record number taken from
            ' txtSampleRow.
            ZALVALIXExceptionManager.LogAndShowError("Error", String.Format("At Record #{0}. {1}", txtSampleRow.Number, ex.Message))
        Catch ex As IO.IOException
            ZALVALIXExceptionManager.LogAndShowError("Error", ex.Message)
        Catch ex As Exception
            ' Unexpected errors show a generic message and are then passed to HandleException.
            ZALVALIXExceptionManager.LogAndShowError(MsgReader.GetString("E10000031"), MsgReader.GetString("E10000030"))
            ZALVALIXExceptionManager.HandleException(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    ''' <summary>The grids of the template's settings, whose new rows take items.</summary>
    Private ReadOnly Property SettingGrids() As DataGridView()
        Get
            ' A new array is built on each read, always holding these six grids in this order.
            Return New DataGridView() {dgvFilterSettings, dgvEditable, dgvTranslator, dgvLookup, dgvCalculated, dgvStringManipulation}
        End Get
    End Property

    Private Sub bindingSrcCommonTemplateTextDetailCollection_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bindingSrcCommonTemplateTextDetailCollection.ListChanged
        ' Every list change of the template detail binding source is forwarded together with the
        ' same six grids.
        ResetSettingGrids(e, bindingSrcCommonTemplateTextDetailCollection, SettingGrids)
    End Sub

    Private Sub setDataSourceToBindingSource()
        Dim objRowsourceFields As MapSourceFieldCollection
        Dim objLookupSourceFields As MapBankFieldCollection

        ' Without a model nothing is rebound, and the grids keep their previous sources.
        If _dataModel Is Nothing Then Exit Sub

        ' Both collections are created on every call, but only the record-type branch uses
        ' objRowsourceFields.
        objRowsourceFields = New MapSourceFieldCollection()
        objLookupSourceFields = New MapBankFieldCollection

        ' The Map and Translation grids show the current template's own lists. The setting grids'
        ' new rows are off meanwhile.
        AllowNewRows(False, SettingGrids)
        bindingSrcMapSourceFieldCollection.DataSource = _dataModel.MapSourceFields
        bindingSrcMapBankFieldCollection.DataSource = _dataModel.MapBankFields
        bindingSrcTranslatorSettingCollection.DataSource = _dataModel.TranslatorSettings
        bindingSrcTanslateBankField.DataSource = _dataModel.MapBankFields
        ' DataMember is cleared before DataSource is set, so each grid shows the binding source's
        ' list itself.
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
        bindingSrcStringManipulationBankField.DataSource = _dataModel.MapBankFields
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
        ' New rows are switched back on only after every setting grid has its new source.
        AllowNewRows(True, SettingGrids)


        ' With record types, only P-Field sources reach the filter, lookup and operand lists. They
        ' are new copies holding the same name and value, so these lists do not share objects with
        ' _dataModel.MapSourceFields. All five binding sources share one copied collection.
        If Me.IsFileFormatUsingRecordTypes Then
            For Each objMapSource As MapSourceField In _dataModel.MapSourceFields
                Dim newObjMapSource As New MapSourceField
                newObjMapSource.SourceFieldName = objMapSource.SourceFieldName
                newObjMapSource.SourceFieldValue = objMapSource.SourceFieldValue
                If objMapSource.SourceFieldName.StartsWith("P-Field") Then
                    objRowsourceFields.Add(newObjMapSource)
                End If
            Next

            bindingSrcRowFilterSourceField.DataSource = objRowsourceFields
            bindingSrcLookupSourceField.DataSource = objRowsourceFields
            bindingSrcOperand1SourceField.DataSource = objRowsourceFields
            bindingSrcOperand2SourceField.DataSource = objRowsourceFields
            bindingSrcOperand3SourceField.DataSource = objRowsourceFields

            ' The reference combos are then limited to the same P-Field names.
            PopulateReferenceFieldCollection(objRowsourceFields) 'populate the reference field collection
        Else
            ' Without record types, each list is the current template's own MapSourceFields.
            bindingSrcRowFilterSourceField.DataSource = _dataModel.MapSourceFields
            bindingSrcLookupSourceField.DataSource = _dataModel.MapSourceFields
            bindingSrcOperand1SourceField.DataSource = _dataModel.MapSourceFields
            bindingSrcOperand2SourceField.DataSource = _dataModel.MapSourceFields
            bindingSrcOperand3SourceField.DataSource = _dataModel.MapSourceFields

            ' The reference combos list every source field.
            populateReferenceFields() 'populate the reference field collection
        End If

    End Sub

    ''' <summary>
    ''' Refills the three duplicate-reference combos from all source fields and then puts a blank
    ''' entry first. For example, fields A and B give the items "", A, B.
    ''' </summary>
    Sub populateReferenceFields()

        If _dataModel Is Nothing Then Exit Sub

        'reset 
        cboDuplicateTxnRefField1.Items.Clear()
        cboDuplicateTxnRefField2.Items.Clear()
        cboDuplicateTxnRefField3.Items.Clear()

        For Each objMapSourceField As MapSourceField In _dataModel.MapSourceFields

            cboDuplicateTxnRefField1.Items.Add(objMapSourceField.SourceFieldName)
            cboDuplicateTxnRefField2.Items.Add(objMapSourceField.SourceFieldName)
            cboDuplicateTxnRefField3.Items.Add(objMapSourceField.SourceFieldName)
        Next
        cboDuplicateTxnRefField1.Items.Insert(0, "")
        cboDuplicateTxnRefField2.Items.Insert(0, "")
        cboDuplicateTxnRefField3.Items.Insert(0, "")

    End Sub

    ''' <summary>
    ''' Works the same as populateReferenceFields but takes the names from the given collection,
    ''' such as the P-Field copies. It still returns early when _dataModel is Nothing.
    ''' </summary>
    Private Sub PopulateReferenceFieldCollection(ByVal mapsourcFields As MapSourceFieldCollection)

        If _dataModel Is Nothing Then Exit Sub

        'reset 
        cboDuplicateTxnRefField1.Items.Clear()
        cboDuplicateTxnRefField2.Items.Clear()
        cboDuplicateTxnRefField3.Items.Clear()

        For Each objMapSourceField As MapSourceField In mapsourcFields

            cboDuplicateTxnRefField1.Items.Add(objMapSourceField.SourceFieldName)
            cboDuplicateTxnRefField2.Items.Add(objMapSourceField.SourceFieldName)
            cboDuplicateTxnRefField3.Items.Add(objMapSourceField.SourceFieldName)

        Next
        cboDuplicateTxnRefField1.Items.Insert(0, "")
        cboDuplicateTxnRefField2.Items.Insert(0, "")
        cboDuplicateTxnRefField3.Items.Insert(0, "")

    End Sub

    Private Function IsDelimitedValueFound(ByVal sCustomerFieldValue As String, ByVal sDelimiter As String) As Boolean
        ' Regex.Escape makes the delimiter match literally, so "|" or "." counts only as that
        ' character. The result is True if the delimiter occurs anywhere in the value.
        Return System.Text.RegularExpressions.Regex.IsMatch(sCustomerFieldValue, System.Text.RegularExpressions.Regex.Escape(sDelimiter))
    End Function
    Private Function IsEnclosedValueFound(ByVal sCustomerFieldValue As String, ByVal sEnclosureCharacter As String) As Boolean
        ' True when two enclosure characters appear with any text between them, matched lazily.
        ' For example, with a double quote, a"b"c matches but a"bc does not. Because "." excludes
        ' newlines, the pair must be on one line.
        Return System.Text.RegularExpressions.Regex.IsMatch(sCustomerFieldValue, System.Text.RegularExpressions.Regex.Escape(sEnclosureCharacter) & ".*?" & _
                                                            System.Text.RegularExpressions.Regex.Escape(sEnclosureCharacter))
    End Function
End Class
