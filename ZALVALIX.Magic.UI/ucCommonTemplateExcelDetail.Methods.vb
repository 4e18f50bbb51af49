' Code-behind for the Excel common-template detail screen: it moves radio-button choices between
' the data model and the form, reorders mapping rows, rebinds sample data and checks the template
' before saving. PrepareForLoad and prepareForSave are mirror images over the same three string
' properties, so a loaded template saves back unchanged. IsDataSavable is the single save gate: it
' runs every check in a fixed order, stops at the first failure, and only then writes the radio
' choices back with prepareForSave and commits with ApplyEdit. AllowSampleFileChange and
' RefreshSource work together when the sample file is replaced. Both compare or repopulate the
' model's MapSourceFields against SampleRowDataTable.
Imports System.IO
Imports ZALVALIX.MAGIC.Common

Imports ZALVALIX.MAGIC.MasterTemplate

Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat

Imports System.Resources.ResourceManager

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

#Region "Methods"
    ''' <summary>
    ''' Copies the stored string settings onto the radio buttons; nothing happens when no model is
    ''' attached.
    ''' </summary>
    Private Sub PrepareForLoad()
        If Not _dataModel Is Nothing Then
            With _dataModel
                ' Any unrecognised or empty value falls to Case Else, so Dollars, AND and Every
                ' Row act as the defaults for their groups.
                Select Case .RemittanceAmount

                    Case "Dollar"
                        rdoDollars.Checked = True
                    Case "Cent"
                        rdoCents.Checked = True
                    Case Else
                        rdoDollars.Checked = True
                End Select

                Select Case .FilterCondition

                    Case "AND"
                        rdoFilterAND.Checked = True
                    Case "OR"
                        rdoFilterOR.Checked = True
                    Case Else
                        rdoFilterAND.Checked = True
                End Select

                Select Case .AdviceRecord

                    Case "EveryRow"
                        rdoAdviceForEveryRow.Checked = True
                    Case "EveryChar"
                        rdoAdviceAftEveryChar.Checked = True
                    Case "Delimiter"
                        rdoAdviceDelimited.Checked = True
                    Case Else
                        rdoAdviceForEveryRow.Checked = True
                End Select


                ' Runs after the radio buttons are set so that the reference-field list is rebuilt
                ' from the model's current source fields.
                PopulateReferenceFieldCollection(_dataModel.MapSourceFields)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reverse of PrepareForLoad. If no button in a group is checked, that model property keeps its
    ''' previous value rather than being cleared.
    ''' </summary>
    Private Sub prepareForSave()
        If rdoDollars.Checked Then
            _dataModel.RemittanceAmount = "Dollar"
        ElseIf rdoCents.Checked Then
            _dataModel.RemittanceAmount = "Cent"
        End If
        If rdoFilterAND.Checked Then
            _dataModel.FilterCondition = "AND"
        ElseIf rdoFilterOR.Checked Then
            _dataModel.FilterCondition = "OR"
        End If
        If rdoAdviceForEveryRow.Checked Then
            _dataModel.AdviceRecord = "EveryRow"
        ElseIf rdoAdviceAftEveryChar.Checked Then
            _dataModel.AdviceRecord = "EveryChar"
        ElseIf rdoAdviceDelimited.Checked Then
            _dataModel.AdviceRecord = "Delimiter"
        End If
    End Sub

    '' <summary>
    '' Sort the Source Field / Mapped Bank Field row up/down in the Mapping Screen
    '' </summary>
    '' <param name="row">Enum (UP, DOWN)</param>
    '' <param name="grid">Source / Bank Field</param>
    Private Sub SelectGridRow(ByVal row As GridRow, ByVal grid As DataGridView, ByRef Xobj As Object, ByRef YObj As Object)
        Try
            ' Leaves when there is no current row, when the grid is empty, or when the current row
            ' is the last row. A move is never started from the final row.
            If grid.CurrentRow Is Nothing OrElse grid.Rows.Count <= 0 Or grid.CurrentRow.Index + 1 = grid.Rows.Count Then
                Exit Sub
            End If

            '' Change current row selection and form controls based on Up / Down mode

            If row = GridRow.Up Then
                If grid.CurrentRow.Index = 0 Then
                    Exit Sub
                End If
                grid.CurrentCell = grid.Item(0, grid.CurrentRow.Index - 1)
            Else
                ' Moving down is refused when the next row is the last row, so the last row is
                ' never swapped into.
                If grid.CurrentRow.Index + 2 = grid.Rows.Count Then
                    Exit Sub
                End If
                grid.CurrentCell = grid.Item(0, grid.CurrentRow.Index + 1)
            End If

            '' Swipe two rows (UP / Down) within the binding collection

            Me.bsDetailCollection.RaiseListChangedEvents = False

            ' The caller decides which two objects are exchanged. The swap reaches the caller only
            ' through the ByRef parameters, while list-change events stay suspended so the grid
            ' does not redraw halfway.
            Dim tempObj As Object = Xobj
            Xobj = YObj
            YObj = tempObj

            Me.bsDetailCollection.RaiseListChangedEvents = True
            ' ResetBindings(False) refreshes the values once after events are turned back on; the
            ' schema is not rebuilt.
            Me.bsDetailCollection.ResetBindings(False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Excel Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds everything that depends on the sample table, in dependency order: the grid, then
    ''' the model's source fields, then the reference fields that read those source fields, then the
    ''' binding sources.
    ''' </summary>
    Private Sub RefreshSource()
        '' Refresh the Sample Data
        Me.dgvSampleData.DataSource = Nothing
        ' DataSource is cleared first so the grid rebinds even when SampleRowDataTable is the same
        ' object as before.
        Me.dgvSampleData.DataSource = SampleRowDataTable
        Me.dgvSampleData.Refresh()

        '' populate Source Field
        _dataModel.PopulateSourceField(SampleRowDataTable, Me.IsNew)

        PopulateReferenceFieldCollection(_dataModel.MapSourceFields)
        setDataSourceToBindingSource()
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively. Only leaf controls (those with no children) are passed
    ''' to Control_Validated, with Nothing as the event arguments; containers themselves are
    ''' skipped.
    ''' </summary>
    Private Sub ValidateAllControls(ByVal ctl As Control)
        Dim c As Control
        For Each c In ctl.Controls
            If c.Controls.Count > 0 Then
                ValidateAllControls(c)
            Else
                Control_Validated(c, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the template through the edit path and then locks it. IsNew and isView are set after
    ''' EditExisting, so they override whatever that call left.
    ''' </summary>
    Public Sub ViewExisting(ByVal commonTemplateFile As String)
        EditExisting(commonTemplateFile)
        EnableDisableTabFields(False)
        btnEdit.Enabled = True
        btnSave.Enabled = False
        btnSaveAsDraft.Enabled = False
        btnPreview.Enabled = True
        btnCancel.Enabled = True
        IsNew = False
        Me.isView = True

    End Sub

    ''' <summary>
    ''' Returns True when the existing mappings still fit the new sample schema. The Nth mapped
    ''' source field must match, by trimmed and case-insensitive name, the column at position N of
    ''' the new table. If any field fails, the user chooses between clearing the mappings (True) and
    ''' keeping the old file (False). With no mappings, any schema is accepted.
    ''' </summary>
    Private Function AllowSampleFileChange() As Boolean
        '' use collection of source field and compare it with the new schema

        Dim iMatchedSourceCount As Integer = 0
        Dim iFieldCount As Integer = 0

        Dim IsMatch As Boolean = False
        Dim IsMatchedSource As Boolean = False
        Dim IsValid As Boolean = False

        Dim oCol As DataColumn
        Dim oMapSourceColumn As MapSourceField

        If _dataModel.MapSourceFields.Count = 0 Then
            AllowSampleFileChange = True
            Exit Function
        End If

        For Each oMapSourceColumn In _dataModel.MapSourceFields
            '' find the column name contains the SourceFieldName from new source collection
            IsMatchedSource = False

            iFieldCount = 0
            ' Example: for mapped fields A,B and columns A,B,C, both match at positions 0 and 1.
            ' For columns B,A, field A is found only at index 1 while the expected index is 0, so
            ' it counts as unmatched.
            For Each oCol In SampleRowDataTable.Columns
                If oCol.ColumnName.Trim.ToUpper = oMapSourceColumn.SourceFieldName.Trim.ToUpper Then

                    ' A name match at a different position is ignored and the search continues, so
                    ' a duplicate column name later in the table can still match at the right
                    ' index.
                    If iFieldCount = iMatchedSourceCount Then
                        IsMatchedSource = True
                        Exit For
                    End If

                End If

                iFieldCount += 1
            Next


            If Not IsMatchedSource Then
                '' if there is no matching source based on the column name, ask the user whether to clear the mappings
                If MessageBox.Show(MsgReader.GetString("E02010050"), Me.msgCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    ' Clearing the collection means the remaining fields are not checked, so the
                    ' function returns at once.
                    ClearCollection()
                    AllowSampleFileChange = True
                    Exit Function
                Else
                    Return False
                End If
            End If

            iMatchedSourceCount += 1
        Next

        AllowSampleFileChange = True
    End Function

    ''' <summary>
    ''' Rewrites sText as a '/'-separated string according to the selected date type and separator.
    ''' An unknown date type returns an empty string. For "No Space", the fixed-width Substring
    ''' calls throw when the text is shorter than the pattern.
    ''' </summary>
    Private Function ConvertToFormatSeparatorDate(ByVal sText As String) As String
        '' Return the string that is format in all '/' separator

        Select Case cboDateType.Text

            Case "DDMMYY"
                ' Example: "12345678" under DDMMYYYY with No Space becomes "12/34/5678". With any
                ' other separator only the separator is replaced; the field order is left as
                ' typed.
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 2) & "/" & sText.Substring(2, 2) & "/" & sText.Substring(4, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "DDMMMYY"
                If cboDateSep.Text = "No Space" Then
                    ' The three-letter month goes through CDate and Month, so the middle part is
                    ' an integer with no leading zero for months below ten.
                    Return (sText.Substring(0, 2) & "/" & Month(CDate(sText.Substring(2, 3))).ToString & "/" & sText.Substring(5, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "DDMMYYYY"
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 2) & "/" & sText.Substring(2, 2) & "/" & sText.Substring(4, 4))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "DDMMMYYYY"
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 2) & "/" & Month(CDate(sText.Substring(2, 3))).ToString & "/" & sText.Substring(5, 4))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "MMDDYY"
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 2) & "/" & sText.Substring(2, 2) & "/" & sText.Substring(4, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "MMMDDYY"
                If cboDateSep.Text = "No Space" Then
                    ' The month-first text forms put the month number first, followed by the
                    ' two-digit day and the year.
                    Return (Month(CDate(sText.Substring(0, 3))).ToString & "/" & sText.Substring(3, 2) & "/" & sText.Substring(5, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "MMDDYYYY"
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 2) & "/" & sText.Substring(2, 2) & "/" & sText.Substring(4, 4))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "MMMDDYYYY"
                If cboDateSep.Text = "No Space" Then
                    Return (Month(CDate(sText.Substring(0, 3))).ToString & "/" & sText.Substring(3, 2) & "/" & sText.Substring(5, 4))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "YYMMDD"
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 2) & "/" & sText.Substring(2, 2) & "/" & sText.Substring(4, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case "YYYYDDMM"
                If cboDateSep.Text = "No Space" Then
                    ' This no-space case reorders the fields. For "AAAABBCC" it returns
                    ' "AAAA/CC/BB": the last two characters come before characters 4–5.
                    Return (sText.Substring(0, 4) & "/" & sText.Substring(6, 2) & "/" & sText.Substring(4, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If


            Case "YYYYMMDD"
                If cboDateSep.Text = "No Space" Then
                    Return (sText.Substring(0, 4) & "/" & sText.Substring(4, 2) & "/" & sText.Substring(6, 2))
                ElseIf cboDateSep.Text = "<Space>" Then
                    Return sText.Replace(" ", "/")
                Else
                    Return sText.Replace(cboDateSep.Text, "/")
                End If

            Case Else
                ' The returned empty string lets callers tell that the date type was not
                ' recognised.
                Return String.Empty
        End Select
    End Function


    ''' <summary>
    ''' Returns the value of the last mapped source field whose trimmed, case-insensitive name
    ''' matches. It returns an empty string when there is no match.
    ''' </summary>
    Private Function GetMappedSourceFieldValue(ByVal SourceFieldName As String) As Object
        Dim objValue As String = String.Empty

        For Each oMapSourceField As MapSourceField In _dataModel.MapSourceFields

            If oMapSourceField.SourceFieldName.Trim.ToUpper = SourceFieldName.Trim.ToUpper Then
                objValue = oMapSourceField.SourceFieldValue
            End If

        Next

        Return objValue
    End Function

    ''' <summary>
    ''' Looks up the position of a record type's marker entry in MapBankFields, and only for the two
    ''' format names tested here. Recognised names not found give -1 from IndexOf, and W in the
    ''' second format gives -1 directly. An unknown format or record type reaches End Function and
    ''' returns 0, the Integer default.
    ''' </summary>
    Private Function GetRecordTypeStartIndex(ByVal format As String, ByVal recordType As String) As Integer
        If format = "iFTS-2 MultiLine" Then

            If recordType = "P" Then
                Return _dataModel.MapBankFields.IndexOf("Record Type-P")

            ElseIf recordType = "W" Then
                Return _dataModel.MapBankFields.IndexOf("Record Type-W")

            ElseIf recordType = "I" Then
                Return _dataModel.MapBankFields.IndexOf("Record Type-I")

            ElseIf recordType = "Consolidate Field" Then
                Return _dataModel.MapBankFields.IndexOf("Consolidate Field")
            End If

        ElseIf format = "Mr.Omakase India" Then
            If recordType = "P" Then
                Return _dataModel.MapBankFields.IndexOf("File Type-P")

            ElseIf recordType = "W" Then
                Return -1

            ElseIf recordType = "I" Then
                Return _dataModel.MapBankFields.IndexOf("Record Type-I")
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns True when no decimal separator is set. A one-character separator together with
    ''' amounts in cents asks the user to confirm, and answering No gives False; other combinations
    ''' pass. An exception shows a message and returns the Boolean default, False.
    ''' </summary>
    Private Function IsCentsSettingValid() As Boolean

        Dim bValid As Boolean = True


        Try

            If Not _dataModel Is Nothing Then

                With _dataModel

                    If IsNothingOrEmptyString(.DecimalSeparator) Then
                        Return True

                    ElseIf .DecimalSeparator.Trim.Length = 1 AndAlso _
                      .IsAmountInCents Then

                        '' prompt user whether the cents decimal separator is valid
                        If MessageBox.Show(My.Resources.E02000080, Me.msgCaption, MessageBoxButtons.YesNo, _
                             MessageBoxIcon.Question) = DialogResult.No Then
                            bValid = False
                        End If

                    End If

                End With
            End If

            Return bValid
        Catch ex As Exception
            MessageBox.Show(String.Concat("Error saving Common Template : ", ex.Message.ToString), "IsCentsSettingValid", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Save gate. Validate runs first, and then each check returns False on its own failure and
    ''' shows its own message. The radio settings are written and ApplyEdit commits only after
    ''' ShowValidationError reports success.
    ''' </summary>
    Private Function IsDataSavable() As Boolean
        _dataModel.Validate()

        '' Check if W1, W2, W3 tax no. are all mapped/translated.
        If (_dataModel.OutputTemplate.Contains("MTS") AndAlso Not (IsValidMTSCommonTemplate())) Then

            ' This check applies only when the output template name contains "MTS".
            MessageBox.Show("Not all 'W/H Tax No.' fields are mapped or translated! Please ensure to map/translate all (W1, W2, W3) 'W/H Tax No.' fields.", _
                            "Generate Common Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        '' Check if the template name is valid
        If Not ValidateCommonTemplateName() Then Return False

        '' Check whether the template name is already existing
        If Me.txtTemplateName.Enabled = True And _
            (System.IO.File.Exists(System.IO.Path.Combine(CommonTemplateExcelFolder, txtTemplateName.Text) & CommonTemplateFileExtension) Or _
            System.IO.File.Exists(System.IO.Path.Combine(CommonTemplateExcelDraftFolder, txtTemplateName.Text) & CommonTemplateFileExtension)) Then

            ' The duplicate-name check runs only while the name box is enabled. It rejects a name
            ' already present in either the final or the draft Excel template folder.
            MessageBox.Show(MsgReader.GetString("E10000034"), "Generate Common Template", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        '' Verify the Map Bank Fields
        If Not VerifyMapping() Then Return False

        '' Verify fields with record type indicator filled
        If Not VerifyRecordTypeIndicators() Then Return False

        '' Verify the Cent  Settings
        If Not IsCentsSettingValid() Then Return False

        '' Verify the reference Fields
        If Not ValidateReferenceFields() Then Return False

        '' Display Validation and Return the result of the warning
        If ShowValidationError() Then
            prepareForSave()
            _dataModel.ApplyEdit()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads six bank-field slots at fixed indices, spaced 27 apart (14/15, 41/42, 68/69), as the
    ''' tax-number and record-type entries of the three W blocks. MapBankFields must hold at least
    ''' 70 entries or Item throws. A slot counts as set when it has mapped source fields or
    ''' IsWTranslated finds a matching translator setting.
    ''' </summary>
    Private Function IsValidMTSCommonTemplate() As Boolean
        Const MAPBANKFIELD_W1TAXNO As Integer = 14
        Const MAPBANKFIELD_W1RECTYPE As Integer = 15
        Const MAPBANKFIELD_W2TAXNO As Integer = 41
        Const MAPBANKFIELD_W2RECTYPE As Integer = 42
        Const MAPBANKFIELD_W3TAXNO As Integer = 68
        Const MAPBANKFIELD_W3RECTYPE As Integer = 69

        Dim IsW1TaxNoMapped As Boolean
        Dim IsW1RecTypeMapped As Boolean
        Dim IsW2TaxNoMapped As Boolean
        Dim IsW2RecTypeMapped As Boolean
        Dim IsW3TaxNoMapped As Boolean
        Dim IsW3RecTypeMapped As Boolean

        Dim w1TaxNo As MapBankField = _dataModel.MapBankFields.Item(MAPBANKFIELD_W1TAXNO)
        Dim w1RecType As MapBankField = _dataModel.MapBankFields.Item(MAPBANKFIELD_W1RECTYPE)
        Dim w2TaxNo As MapBankField = _dataModel.MapBankFields.Item(MAPBANKFIELD_W2TAXNO)
        Dim w2RecType As MapBankField = _dataModel.MapBankFields.Item(MAPBANKFIELD_W2RECTYPE)
        Dim w3TaxNo As MapBankField = _dataModel.MapBankFields.Item(MAPBANKFIELD_W3TAXNO)
        Dim w3RecType As MapBankField = _dataModel.MapBankFields.Item(MAPBANKFIELD_W3RECTYPE)


        '' Check if W1 TaxNo and W1 RecType are both Mapped/Translated 
        If w1TaxNo.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", True) Then
            IsW1TaxNoMapped = True
        End If

        If w1RecType.MappedSourceFields.Count > 0 OrElse IsWTranslated("W1", False) Then
            IsW1RecTypeMapped = True
        End If

        '' Check if W2 TaxNo and W2 RecType are both Mapped/Translated 
        If w2TaxNo.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", True) Then
            IsW2TaxNoMapped = True
        End If

        If w2RecType.MappedSourceFields.Count > 0 OrElse IsWTranslated("W2", False) Then
            IsW2RecTypeMapped = True
        End If

        '' Check if W3 TaxNo and W3 RecType are both Mapped/Translated 
        If w3TaxNo.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", True) Then
            IsW3TaxNoMapped = True
        End If

        If w3RecType.MappedSourceFields.Count > 0 OrElse IsWTranslated("W3", False) Then
            IsW3RecTypeMapped = True
        End If


        '' If W1, W2, W3 TaxNo are All Mapped with W1, W2, W3 RecType
        If IsW1TaxNoMapped And IsW2TaxNoMapped And IsW3TaxNoMapped Then
            '' Then W1, W2, W3 RecType must be Mapped or NONE of them is Mapped. Otherwise, Invalid CommonTemplate
            If IsW1RecTypeMapped And IsW2RecTypeMapped And IsW3RecTypeMapped Then
                Return True
            ElseIf Not IsW1RecTypeMapped And Not IsW2RecTypeMapped And Not IsW3RecTypeMapped Then
                Return True
            Else
                Return False
            End If

            '' If W1, W2 TaxNo are Mapped with W1, W2 RecType
        ElseIf IsW1TaxNoMapped And IsW2TaxNoMapped And Not IsW3TaxNoMapped Then
            '' Then W1, W2 RecType must be Mapped or NONE of them is Mapped. Otherwise, Invalid CommonTemplate
            If (IsW1RecTypeMapped And IsW2RecTypeMapped) OrElse (Not IsW1RecTypeMapped And Not IsW2RecTypeMapped) Then
                Return True
            Else
                Return False
            End If

            '' If W1, W3 TaxNo are Mapped with W1, W3 RecType
        ElseIf IsW1TaxNoMapped And IsW3TaxNoMapped And Not IsW2TaxNoMapped Then
            '' Then W1, W3 RecType must be Mapped or NONE of them is Mapped. Otherwise, Invalid CommonTemplate
            If (IsW1RecTypeMapped And IsW3RecTypeMapped) OrElse (Not IsW1RecTypeMapped And Not IsW3RecTypeMapped) Then
                Return True
            Else
                Return False
            End If

            '' If W2, W3 TaxNo are Mapped with W2, W3 RecType
        ElseIf IsW2TaxNoMapped And IsW3TaxNoMapped And Not IsW1TaxNoMapped Then
            '' Then W2, W3 RecType must be Mapped or NONE of them is Mapped. Otherwise, Invalid CommonTemplate
            If (IsW2RecTypeMapped And IsW3RecTypeMapped) OrElse (Not IsW2RecTypeMapped And Not IsW3RecTypeMapped) Then
                Return True
            Else
                Return False
            End If

        End If

        ' Reached when zero or one tax number is set, which is always accepted.
        Return True
    End Function

    ''' <summary>
    ''' Returns True when any translator setting's BankFieldName exactly equals the built name. True
    ''' builds "&lt;wRec&gt;-Record Type-W" and False builds "&lt;wRec&gt;-W/H Tax No."; the
    ''' comparison is case-sensitive. An empty settings collection gives False.
    ''' </summary>
    Private Function IsWTranslated(ByVal wRec As String, ByVal isRecordType As Boolean) As Boolean
        If Not _dataModel.TranslatorSettings.Count = 0 Then

            For Each translatorSetting As TranslatorSetting In _dataModel.TranslatorSettings
                If (isRecordType) Then
                    If translatorSetting.BankFieldName.Equals(String.Format("{0}-Record Type-W", wRec)) Then
                        Return True
                    End If
                Else
                    If translatorSetting.BankFieldName.Equals(String.Format("{0}-W/H Tax No.", wRec)) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
#End Region

#Region "Variables"

#End Region

#Region "Controls"
#End Region

End Class
