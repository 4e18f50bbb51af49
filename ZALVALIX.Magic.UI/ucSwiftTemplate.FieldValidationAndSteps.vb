' Validates the SWIFT template wizard's inputs and carries out its first three steps, all working
' on the shared _dataModel and the binding sources that feed its grids. Delete-button clicks in
' two grids remove rows from the model's lists, and the three duplicate-reference combo boxes are
' checked when focus enters them and again by ValidateTxnReferenceFields. ValidateMandatoryField
' chains every validator, so the first failing one warns, focuses its control and stops the chain.
' PopulateMapBankField rebuilds the bank-field list from the chosen output template file, and
' UpdateMapSourceFields merges fields read from a source file into the model and the combo boxes.
' btnSeparate_Click runs full validation, then separation, then refreshes the reference combos and
' the editable table.
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions
Imports System.IO
Partial Public Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

#Region "Module Level Variables"
#End Region

#Region "All Events"
    ''' <summary>
    ''' Removes a calculated-field row when its delete button is clicked. The grid row index is used
    ''' directly as the position in _dataModel.CalculatedFields, so grid rows and list entries must
    ''' stay in the same order.
    ''' </summary>
    Private Sub dgvCalculated_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvCalculated.CellContentClick
        Try
            ' Header clicks arrive with RowIndex -1, and only column 0 holds the delete button;
            ' any other cell is ignored.
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            ' Rows whose button cell holds no value are ignored, so nothing is removed for them.
            If dgvCalculated.Rows(e.RowIndex).Cells("dgvCalculatedBtnDelete").Value Is Nothing Then Exit Sub
            ' The message is formatted with the section label and a 1-based row number, so row
            ' index 2 is shown as row 3. No is the default button, so pressing Enter does not
            ' delete.
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Calculation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' List-change events are suspended during the removal, and one
                ' ResetBindings(False) then refreshes the bound controls once. False means only
                ' item values changed, not the list's schema.
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
                _dataModel.CalculatedFields.RemoveAt(e.RowIndex)
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
                bindingSrcSwiftTemplateCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            ' Any exception is only shown; the user can retry the delete.
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same delete flow as the calculated-field grid, applied to _dataModel.StringManipulations and
    ''' the string manipulation grid.
    ''' </summary>
    Private Sub dgvStringManipulation_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvStringManipulation.CellContentClick
        Try
            If e.RowIndex = -1 Or e.ColumnIndex <> 0 Then Exit Sub
            If dgvStringManipulation.Rows(e.RowIndex).Cells("dgvStringManipulationBtnDelete").Value Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "String Manipulation Setting", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
                _dataModel.StringManipulations.RemoveAt(e.RowIndex)
                bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
                bindingSrcSwiftTemplateCollection.ResetBindings(False)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when focus enters the second reference combo. If the first combo has no items, no
    ''' source fields have been listed yet and nothing is checked.
    ''' </summary>
    Private Sub cboDuplicateTxnRefField2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDuplicateTxnRefField2.Enter
        ' Reference field 2 is only meaningful once field 1 is chosen and differs from it; a
        ' warning moves focus back to the control to fix.
        If cboDuplicateTxnRefField1.Items.Count = 0 Then Exit Sub
        If cboDuplicateTxnRefField1.Text.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E02000170"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDuplicateTxnRefField1.Focus()
        ElseIf cboDuplicateTxnRefField1.Text = cboDuplicateTxnRefField2.Text Then
            MessageBox.Show(MsgReader.GetString("E02000180"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDuplicateTxnRefField2.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Runs when focus enters the third reference combo. It requires fields 1 and 2 to be filled
    ''' before comparing field 3 with each of them.
    ''' </summary>
    Private Sub cboDuplicateTxnRefField3_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDuplicateTxnRefField3.Enter
        If cboDuplicateTxnRefField1.Items.Count = 0 Then Exit Sub
        If cboDuplicateTxnRefField1.Text.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E02000170"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDuplicateTxnRefField1.Focus()
        ElseIf cboDuplicateTxnRefField2.Text.Trim = "" Then
            MessageBox.Show(MsgReader.GetString("E02000200"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDuplicateTxnRefField2.Focus()
        Else
            ' These two comparisons are independent, so if all three combos hold the same text
            ' both warnings appear in turn and focus ends on field 3.
            If cboDuplicateTxnRefField1.Text = cboDuplicateTxnRefField3.Text Then
                MessageBox.Show(MsgReader.GetString("E02000210"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField3.Focus()
            End If
            If cboDuplicateTxnRefField2.Text = cboDuplicateTxnRefField3.Text Then
                MessageBox.Show(MsgReader.GetString("E02000220"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField3.Focus()
            End If

        End If
    End Sub

#End Region

#Region "All Functions/Subs"

    ''' <summary>
    ''' Description: To validate the output template to be selected
    ''' </summary>
    ''' <returns>boolean</returns>
    Private Function ValidateOutputTemplate() As Boolean
        ' Text is compared rather than SelectedIndex, so any non-empty text in the combo passes.
        If cboOutputTemplate.Text = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000035"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboOutputTemplate.Focus()
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Description: To validate the source file to be selected
    ''' </summary>
    ''' <returns>boolean</returns>
    Private Function ValidateSourceFile() As Boolean
        ' On an empty file name, focus goes to the browse button rather than the text box.
        If txtSourceFileName.Text = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000028"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            btnBrowseSourceFile.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Description: Swift Template name cannot be empty and should not contain the chars: . ; ! ,  @  #  $  %  ^  &  *  +  =  \  /  ?  , <, >,`, ',",~,|,':'
    ''' </summary>
    ''' <returns>boolean</returns>
    Private Function ValidateSwiftTemplateName() As Boolean
        ' Empty names are rejected here with their own message, so the character check below only
        ' sees non-empty text.
        If txtSwiftTemplateName.Text = String.Empty Then
            MessageBox.Show(MsgReader.GetString("E10000036"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSwiftTemplateName.Focus()
            Return False
        End If
        Try
            ' This message comes from the Common assembly's resource table rather than MsgReader;
            ' the assembly is found through the exception manager type.
            Dim commonMsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
            Dim source As String = txtSwiftTemplateName.Text
            ' IndexOfAny returns -1 when none of the listed characters occur. For example
            ' "Pay.Roll" gives 3 and is rejected, while "PayRoll" gives -1 and passes.
            ' ControlChars.Quote adds the double quote to the set.
            Dim index As Integer = source.IndexOfAny(New Char() {CChar("."), CChar(";"), CChar("!"), CChar(","), CChar("@"), CChar("#"), CChar("$"), CChar("%"), CChar("^"), CChar("&"), CChar("*"), CChar("+"), CChar("="), CChar("/"), CChar("\"), CChar("?"), CChar("'"), CChar("|"), CChar(":"), CChar("<"), CChar(">"), CChar("`"), CChar("~"), CChar(ControlChars.Quote)})
            If Not IsNothingOrEmptyString(source) AndAlso Not (index = -1) Then
                ' The error is logged and shown through the exception manager, with "Swift
                ' Template Name" inserted into the message text.
                ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(commonMsgReader.GetString("E01000010"), "Swift Template Name"))
                Return False
            End If
            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Description: To validate the number setting
    ''' </summary>
    ''' <returns>boolean</returns>
    Private Function ValidateNumberSetting() As Boolean
        ' SelectedIndex -1 means no list entry is chosen, even if the combo shows text.
        If cboDecimalSep.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000046"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDecimalSep.Focus()
            Return False
        End If
        ' With a dot or comma decimal separator and the cents option checked, the user must
        ' confirm. Answering No fails validation, while Yes accepts the combination.
        If cboDecimalSep.Text = "." Or cboDecimalSep.Text = "," Then
            If rdoCents.Checked Then
                If MessageBox.Show(MsgReader.GetString("E10000047"), "Generate Swift Transaction Template", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    cboDecimalSep.Focus()
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Description: To validate the date setting
    ''' </summary>
    ''' <returns>boolean</returns>
    Private Function ValidateDateSetting() As Boolean
        ' A date type must be picked from the list; typed text alone does not satisfy this check.
        If cboDateType.SelectedIndex = -1 Then
            MessageBox.Show(MsgReader.GetString("E10000048"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cboDateType.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Description: To validate the manadatory fields
    ''' </summary>
    ''' <returns>boolean</returns>
    Private Function ValidateMandatoryField() As Boolean
        ' AndAlso short-circuits, so the validators run in this order and stop at the first
        ' failure. Only one warning is shown per call, and focus stays on the failing control.
        Return ValidateOutputTemplate() AndAlso ValidateSwiftTemplateName() AndAlso ValidateSourceFile() AndAlso _
                    ValidateNumberSetting() AndAlso ValidateDateSetting() AndAlso ValidateTxnReferenceFields() AndAlso _
                    ValidateCharsPerAdviseRecord() AndAlso ValidateAdviseRecordDelimiter()
    End Function

    ''' <summary>
    ''' Save-time check of the three reference fields, using trimmed text. With no items loaded, it
    ''' passes. Field 3 is checked first, then field 2, and field 1 may stay empty when the other
    ''' two are empty. For example, field 1 "A", field 2 "" and field 3 "B" fail on the missing
    ''' field 2.
    ''' </summary>
    Private Function ValidateTxnReferenceFields() As Boolean
        If cboDuplicateTxnRefField1.Items.Count = 0 Then Return True
        If cboDuplicateTxnRefField3.Text.Trim <> "" Then
            If cboDuplicateTxnRefField2.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E02000200"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField2.Focus()
                Return False
            ElseIf cboDuplicateTxnRefField3.Text.Trim = cboDuplicateTxnRefField2.Text.Trim Then
                MessageBox.Show(MsgReader.GetString("E02000220"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField2.Focus()
                Return False
            ElseIf cboDuplicateTxnRefField3.Text.Trim = cboDuplicateTxnRefField1.Text.Trim Then
                MessageBox.Show(MsgReader.GetString("E02000210"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField1.Focus()
                Return False
            End If
        End If
        ' A filled field 2 needs a filled field 1 that differs from it; fields 1 and 2 are only
        ' compared when field 2 is filled.
        If cboDuplicateTxnRefField2.Text.Trim <> "" Then
            If cboDuplicateTxnRefField1.Text.Trim = "" Then
                MessageBox.Show(MsgReader.GetString("E02000170"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField1.Focus()
                Return False
            ElseIf cboDuplicateTxnRefField1.Text.Trim = cboDuplicateTxnRefField2.Text.Trim Then
                MessageBox.Show(MsgReader.GetString("E02000180"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboDuplicateTxnRefField1.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    Private Function ValidateCharsPerAdviseRecord() As Boolean
        ' The character count is required only when the character-position option is selected. Its
        ' Number property is tested for an empty string.
        If rdoIRTMSCharPos.Checked AndAlso txtNoOfCharsPerAdviseRecord.Number = "" Then
            MessageBox.Show(MsgReader.GetString("E02000270"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNoOfCharsPerAdviseRecord.Focus()
            Return False
        End If
        Return True
    End Function


    Private Function ValidateAdviseRecordDelimiter() As Boolean
        ' The record delimiter is required only when the delimiter option is selected.
        If rdoIRTMSDelimiter.Checked AndAlso txtAdviseRecordDelimiter.Text = "" Then
            MessageBox.Show(MsgReader.GetString("E02000280"), "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAdviseRecordDelimiter.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    '''     Validate the field type of Source field and Bank Mapped Field
    ''' </summary>
    Private Function ValidateTypeOfMappedFields(_objMapBankField As MapBankField, objCusValue As MapSourceField) As Boolean
        ' Checks whether the source field's sample value can be read as the bank field's data
        ' type, and shows an error message on a mismatch.
        Dim strErrorMsg As String = String.Empty
        Dim strSampleVal As String = String.Empty
        Dim decVal As Decimal = New Decimal
        Dim conDate As DateTime = DateTime.Today

        ' ToUpper makes the type match case-insensitive. Any type other than these three falls
        ' through with no message and returns True.
        Select Case _objMapBankField.DataType.ToUpper
            Case "NUMBER", "CURRENCY"
                If (objCusValue.SourceFieldValue IsNot Nothing) Then
                    ' Double and single quotes are stripped before parsing. A Nothing value leaves
                    ' the sample as an empty string, and that empty string is what gets parsed.
                    strSampleVal = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                End If

                ' Parsing uses the model's decimal and thousand separators, so the same sample can
                ' pass or fail depending on those settings.
                If Not ZALVALIX.MAGIC.Common.HelperModule.IsDecimalDataType(strSampleVal, _dataModel.DecimalSeparator, _dataModel.ThousandSeparator, decVal) Then
                    strErrorMsg = "Field type '" & _objMapBankField.BankField & "' and '" & objCusValue.SourceFieldName & "' do not match."
                End If

                Exit Select

            Case "DATETIME"
                'Validate date format

                If (objCusValue.SourceFieldValue IsNot Nothing) Then
                    strSampleVal = objCusValue.SourceFieldValue.Replace("""", "").Replace("'", "")
                    ' Spaces are removed from the sample only when the separator is "<Space>";
                    ' every other separator leaves the sample unchanged.
                    If cboDateSep.Text <> "No Space" Then
                        If cboDateSep.Text = "<Space>" Then
                            strSampleVal = strSampleVal.Replace(" ", "")
                        End If
                    End If
                End If

                ' The date check receives the separator text, the chosen date type and the model's
                ' IsZeroInDate flag.
                If Not HelperModule.IsDateDataType(strSampleVal, CStr(cboDateSep.Text), CStr(cboDateType.Text), _dataModel.IsZeroInDate) Then
                    strErrorMsg = "Field type '" & _objMapBankField.BankField & "' and '" & objCusValue.SourceFieldName & "' do not match."
                End If

                Exit Select
        End Select
        ' At most one message is shown, and the result is True exactly when no mismatch was
        ' recorded.
        If strErrorMsg <> String.Empty Then
            MessageBox.Show(strErrorMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Return (strErrorMsg = String.Empty)
    End Function

#End Region

#Region "Step 1. Output Template Subs/Functions"

    ''' <summary>
    ''' Description: Populate fields from loaded output template onto the data model
    ''' </summary>
    Private Sub PopulateMapBankField()
        'Validate if element is valid
        If _dataModel Is Nothing Or bindingSrcOutputTemplate.Current Is Nothing Then
            ' Nothing is cleared or loaded without a data model and a selected output template.
            Exit Sub
        End If
        'Load the selected master template
        Dim _objMasterTemplateList As MasterTemplateList
        Dim _objMapBankField As MapBankField
        Dim _objTranSetting As TranslatorSetting
        Try
            ' The binding source's current item is the template entry chosen in cboOutputTemplate.
            _objMasterTemplateList = CType(bindingSrcOutputTemplate.Current, MasterTemplateList)

            'Reset the existing Mapped Bank fields
            _dataModel.MapBankFields.Clear()
            ' All settings tied to the previous template's bank fields are cleared before the new
            ' fields are built. If loading fails below, the model stays cleared.
            _dataModel.TranslatorSettings.Clear()
            _dataModel.EditableSettings.Clear()
            _dataModel.LookupSettings.Clear()
            _dataModel.CalculatedFields.Clear()
            _dataModel.StringManipulations.Clear()


            'Generate the Destination fields that need to be populated by Source fields.
            If _objMasterTemplateList.IsFixed Then
                Dim fixedTemplate As New MasterTemplateFixed
                ' The file path joins the view folder, the template name and the extension: folder
                ' F, name T and extension E give "F/TE". LoadFromFile2 returns the loaded object,
                ' which replaces the empty instance.
                fixedTemplate = fixedTemplate.LoadFromFile2( _
                    String.Format("{0}/{1}{2}", New MasterTemplateSharedFunction().MasterTemplateViewFolder, _
                    cboOutputTemplate.Text, New MasterTemplateSharedFunction().MasterTemplateFileExtension))
                For Each mtf As MasterTemplateFixedDetail In fixedTemplate.MasterTemplateFixedDetailCollection
                    _objMapBankField = New MapBankField
                    _objMapBankField.Position = mtf.Position
                    _objMapBankField.BankField = mtf.FieldName
                    _objMapBankField.Mandatory = mtf.Mandatory
                    _objMapBankField.Header = mtf.Header
                    _objMapBankField.Detail = mtf.Detail
                    _objMapBankField.Trailer = mtf.Trailer
                    ' A Nothing separator or sample becomes an empty string, so later code never
                    ' sees Nothing in these properties.
                    If mtf.MapSeparator IsNot Nothing Then
                        _objMapBankField.MapSeparator = mtf.MapSeparator
                    Else
                        _objMapBankField.MapSeparator = ""
                    End If

                    If mtf.DataSample IsNot Nothing Then
                        _objMapBankField.BankSampleValue = mtf.DataSample
                    Else
                        _objMapBankField.BankSampleValue = ""
                    End If

                    _objMapBankField.DataType = mtf.DataType
                    _objMapBankField.DateFormat = mtf.DateFormat
                    _objMapBankField.DataLength = mtf.DataLength
                    _objMapBankField.DefaultValue = mtf.DefaultValue

                    ' Only fixed-layout templates carry IncludeDecimal and DecimalSeparator; the
                    ' non-fixed branch leaves them at their defaults.
                    _objMapBankField.IncludeDecimal = mtf.IncludeDecimal
                    _objMapBankField.DecimalSeparator = mtf.DecimalSeparator
                    _dataModel.MapBankFields.Add(_objMapBankField)
                Next
            Else
                Dim nonFixedTemplate As New MasterTemplateNonFixed
                nonFixedTemplate = nonFixedTemplate.LoadFromFile2( _
                    String.Format("{0}/{1}{2}", New MasterTemplateSharedFunction().MasterTemplateViewFolder, _
                    cboOutputTemplate.Text, New MasterTemplateSharedFunction().MasterTemplateFileExtension))
                ' The non-fixed branch copies the same properties per detail row, in file order.
                For Each mtnf As MasterTemplateNonFixedDetail In nonFixedTemplate.MasterTemplateNonFixedDetailCollection
                    _objMapBankField = New MapBankField
                    _objMapBankField.Position = mtnf.Position
                    _objMapBankField.BankField = mtnf.FieldName
                    _objMapBankField.Mandatory = mtnf.Mandatory
                    _objMapBankField.Header = mtnf.Header
                    _objMapBankField.Detail = mtnf.Detail
                    _objMapBankField.Trailer = mtnf.Trailer
                    If mtnf.MapSeparator IsNot Nothing Then
                        _objMapBankField.MapSeparator = mtnf.MapSeparator
                    Else
                        _objMapBankField.MapSeparator = ""
                    End If

                    If mtnf.DataSample IsNot Nothing Then
                        _objMapBankField.BankSampleValue = mtnf.DataSample
                    Else
                        _objMapBankField.BankSampleValue = ""
                    End If

                    _objMapBankField.DataType = mtnf.DataType
                    _objMapBankField.DateFormat = mtnf.DateFormat
                    _objMapBankField.DataLength = mtnf.DataLength
                    _objMapBankField.DefaultValue = mtnf.DefaultValue
                    _dataModel.MapBankFields.Add(_objMapBankField)
                Next
            End If

            'Add Pre-loaded default value
            bindingSrcTranslatorSettingCollection.RaiseListChangedEvents = False
            ' One translator setting is created for each bank field with a default value, in
            ' bank-field order, while change events are off.
            For Each objMapBankField As MapBankField In _dataModel.MapBankFields
                ' VB string equality treats Nothing as empty, so this test is true for both
                ' Nothing and "".
                If objMapBankField.DefaultValue Is Nothing Or objMapBankField.DefaultValue = String.Empty Then
                    Continue For
                Else
                    _objTranSetting = New TranslatorSetting
                    _objTranSetting.BankFieldName = objMapBankField.BankField
                    _dataModel.TranslatorSettings.Add(_objTranSetting)
                End If
            Next

            bindingSrcTranslatorSettingCollection.RaiseListChangedEvents = True
            ' Off meanwhile: Mono's grid would take its new row for the first setting and add one.
            dgvTranslator.AllowUserToAddRows = False
            bindingSrcTranslatorSettingCollection.ResetBindings(False)
            dgvTranslator.AllowUserToAddRows = True
            ' Runs only after the translator settings have been created and rebound.
            _dataModel.SetDefaultTranslation()

        Catch ex As Exception
            ' Load errors are shown as warnings; lists cleared earlier are not restored.
            MessageBox.Show(ex.Message, "Generate Swift Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

#Region "Step 2. Source Data File Subs/Functions"


    ''' <summary>
    ''' Description: Populate the next page with information from this page
    ''' </summary>
    Private Function UpdateMapSourceFields(newSrcFilename As String) As Boolean
        ' An empty name returns False without any message.
        If newSrcFilename = "" Then Return False
        If Not SwiftTemplate.IsValidSwiftFile(newSrcFilename) Then
            MessageBox.Show(MsgReader.GetString("E10000007"), "Generate SWIFT Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Dim fieldNames As New List(Of String)
        Dim srcFields As New MapSourceFieldCollection
        Try
            ' Reading errors are shown and return False before the model is touched.
            _dataModel.GetSourceFields(newSrcFilename, fieldNames, srcFields)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate SWIFT Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        ' Field names are sorted ignoring case.
        fieldNames.Sort(StringComparer.InvariantCultureIgnoreCase)

        'Search for all the fields in bank field mapped collection that does not have empty source field first
        For Each _objMapBankField As MapBankField In _dataModel.MapBankFields
            For Each _objMapSourceField As MapSourceField In _objMapBankField.MappedSourceFields
                If fieldNames.IndexOf(_objMapSourceField.SourceFieldName) < 0 Then
                    ZALVALIXExceptionManager.LogAndShowError("Error", String.Format(MsgReader.GetString("E10000049"), newSrcFilename))
                    Return False
                End If
            Next
        Next

        'Now add new mapped fields
        'Adds to the map source fields
        Dim objNewMapSourceField As MapSourceField
        For Each srcField As MapSourceField In srcFields
            ' Known names only get their sample value updated and are not added to the combos
            ' again, so the combo lists hold no duplicates from repeated loads.
            If _dataModel.MapSourceFields.IsFound(srcField.SourceFieldName) Then
                'Update the existing MapSourceFields
                _dataModel.MapSourceFields.UpdateSourceValue(srcField)
                Continue For
            End If
            'Add a New MapSource Field
            objNewMapSourceField = New MapSourceField
            objNewMapSourceField.SourceFieldName = srcField.SourceFieldName
            objNewMapSourceField.SourceFieldValue = srcField.SourceFieldValue
            _dataModel.MapSourceFields.Add(objNewMapSourceField)
            ' New names go to all three reference combos. This also gives the first combo items,
            ' which switches on the reference checks above.
            cboDuplicateTxnRefField1.Items.Add(srcField.SourceFieldName)
            cboDuplicateTxnRefField2.Items.Add(srcField.SourceFieldName)
            cboDuplicateTxnRefField3.Items.Add(srcField.SourceFieldName)
        Next

        ' The editable table is refilled after the merge so it reflects the updated source fields.
        FillEditableTable()
        Return True
    End Function

#End Region

#Region "Step 3. Field Separation Subs/Functions"

    ''' <summary>
    ''' Separation is refused for the iFTS2 multi-line and OMAKASE output formats, with an
    ''' information message.
    ''' </summary>
    Private Sub btnSeparate_Click(sender As Object, e As EventArgs) Handles btnSeparate.Click

        Dim objMasterTemplateList As MasterTemplateList = CType(bindingSrcOutputTemplate.Current, MasterTemplateList)
        If objMasterTemplateList IsNot Nothing AndAlso _
           (objMasterTemplateList.OutputFormat = FileFormat.iFTS2MultiLineFormat.OutputFormatString() OrElse _
           objMasterTemplateList.OutputFormat = FileFormat.OMAKASEFormat.OutputFormatString()) Then
            MessageBox.Show(MsgReader.GetString("E02020010"), "Generate SWIFT Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        'Export existing data before refresh separated Fields
        If Not ValidateMandatoryField() Or _dataModel Is Nothing Or bindingSrcOutputTemplate Is Nothing Then
            Exit Sub
        End If
        If _dataModel.MapSourceFields.Count > 0 Then
            ' When source fields already exist the user must confirm, and any answer other than
            ' Yes cancels.
            If MessageBox.Show(MsgReader.GetString("E10000050"), "Confirm", MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If
        End If
        ' The busy cursor is reset on both the failure path and the success path.
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        If Not SeparateFields() Then
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If
        populateReferenceFields()
        ' Index 0 is selected in each combo, so populateReferenceFields must leave at least one
        ' item in every reference combo.
        cboDuplicateTxnRefField1.SelectedIndex = 0
        cboDuplicateTxnRefField2.SelectedIndex = 0
        cboDuplicateTxnRefField3.SelectedIndex = 0
        FillEditableTable()
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub



#End Region

End Class
