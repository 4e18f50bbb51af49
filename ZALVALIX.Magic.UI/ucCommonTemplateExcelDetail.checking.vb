' Checks whether a newly loaded Excel sample still fits the template held in _dataModel, and
' refreshes the model's worksheet list from that file. IsFieldsInSettingFound and
' IsSourceFieldFound compare the mapped source fields with the worksheet's column names, and
' IsWorksheetFound looks for the saved worksheet name. PopulateWorksheetNames reads the sheet
' names, calls IsWorksheetFound, and either rebuilds _dataModel.Worksheets or falls back to
' EditExisting with _originalSourceFileName. IsSavableAsDraft and IsFileFormatUsingRecordTypes
' read the form's controls (txtTemplateName, bsOutputTemplate). The model's state is shared with
' the rest of the partial class.
Imports System.IO
Imports ZALVALIX.Magic.Common


Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

#Region "Fields / Attributes"

#End Region

#Region "Controls"

#End Region

#Region "Checking"

    ''' <summary>
    ''' Checks whether the mapped source fields are still in the same order in the worksheet.
    ''' </summary>
    ''' <param name="worksheetDataTable">DataTable</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function IsFieldsInSettingFound(ByVal worksheetDataTable As DataTable) As Boolean
        ' When _dataModel is Nothing the check is skipped and the function reports success.
        If _dataModel IsNot Nothing Then

            ' With nothing mapped there is no order to compare, so the worksheet is accepted as
            ' is.
            If _dataModel.MapSourceFields.Count = 0 Then Return True

            ' j is the position of the current mapped field and i the position of a worksheet
            ' column. A field counts as "in order" only when it sits at the same index in both.
            ' Example: mapped [A, B] against columns [B, A]: A (j=0) is named at i=1, so it is out
            ' of order.
            Dim j As Integer = 0
            Dim rowFound As Boolean = False

            For Each sourceField As CommonTemplate.MapSourceField In _dataModel.MapSourceFields
                rowFound = False
                Dim i As Integer = 0

                For Each column As DataColumn In worksheetDataTable.Columns
                    ' Names are compared after Trim and ToUpper, so spacing and case differences
                    ' are ignored.
                    If column.ColumnName.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                        ' A name match at another index does not stop the scan. A later column
                        ' with the same name at index j can still satisfy the check.
                        If i = j _
                        Then
                            rowFound = True
                            Exit For
                        End If
                    End If
                    i = i + 1
                Next

                ' A missing or moved field matters only if some setting uses it: a reference
                ' field, filter, bank mapping, lookup or calculated operand. If nothing uses it,
                ' the field is tolerated and the loop moves on.
                If Not rowFound Then
                    Dim isNotInRowOrder As Boolean = False

                    'Check reference columns if it contains sourcefieldname
                    If Not HelperModule.IsNothingOrEmptyString(_dataModel.ReferenceField1) Then
                        If _dataModel.ReferenceField1.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                            isNotInRowOrder = True
                        End If
                    End If
                    If Not HelperModule.IsNothingOrEmptyString(_dataModel.ReferenceField2) Then
                        If _dataModel.ReferenceField2.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                            isNotInRowOrder = True
                        End If
                    End If
                    If Not HelperModule.IsNothingOrEmptyString(_dataModel.ReferenceField3) Then
                        If _dataModel.ReferenceField3.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                            isNotInRowOrder = True
                        End If
                    End If

                    'Check filters if it contains sourcefieldname
                    If _dataModel.Filters.Count > 0 Then
                        ' Exit For leaves only this filter loop. The flag stays set and the
                        ' remaining setting checks still run.
                        For Each objRowFilter As CommonTemplate.RowFilter In _dataModel.Filters
                            If objRowFilter.FilterField.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                                isNotInRowOrder = True
                                Exit For
                            End If
                        Next
                    End If

                    'Check bank fields if it is not blank/null
                    If _dataModel.MapBankFields.Count > 0 Then
                        For Each objMapBankField As CommonTemplate.MapBankField In _dataModel.MapBankFields
                            For Each objMapSourceField As CommonTemplate.MapSourceField In objMapBankField.MappedSourceFields
                                If objMapSourceField.SourceFieldName.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                                    isNotInRowOrder = True
                                    Exit For
                                End If
                            Next
                            ' The inner Exit For only leaves the MappedSourceFields loop, so this
                            ' second exit is needed to stop scanning further bank fields.
                            If isNotInRowOrder Then Exit For
                        Next
                    End If

                    'Check lookup settings if it is not blank/null
                    If _dataModel.LookupSettings.Count > 0 Then
                        For Each objLookupSetting As CommonTemplate.LookupSetting In _dataModel.LookupSettings
                            If objLookupSetting.SourceFieldName.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                                isNotInRowOrder = True
                                Exit For
                            End If
                        Next
                    End If

                    'Check calculated fields
                    If _dataModel.CalculatedFields.Count > 0 Then
                        ' Any of the three operands matching ends the scan of calculated fields.
                        ' Blank operands are skipped so they never match.
                        For Each objCalculatedField As CommonTemplate.CalculatedField In _dataModel.CalculatedFields
                            If Not HelperModule.IsNothingOrEmptyString(objCalculatedField.Operand1) Then
                                If objCalculatedField.Operand1.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                                    isNotInRowOrder = True
                                    Exit For
                                End If
                            End If
                            If Not HelperModule.IsNothingOrEmptyString(objCalculatedField.Operand2) Then
                                If objCalculatedField.Operand2.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                                    isNotInRowOrder = True
                                    Exit For
                                End If
                            End If
                            If Not HelperModule.IsNothingOrEmptyString(objCalculatedField.Operand3) Then
                                If objCalculatedField.Operand3.Trim.ToUpper = sourceField.SourceFieldName.Trim.ToUpper Then
                                    isNotInRowOrder = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The prompt appears for the first used field found out of order, and the
                    ' function returns at once. Later mapped fields are not examined in that call.
                    If isNotInRowOrder Then
                        Dim dialogRes As Windows.Forms.DialogResult = Windows.Forms.MessageBox.Show("Some of the fields are not in the same order or does not exists. All settings will be cleared.Do you wish to continue?", msgCaption, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question)

                        ' On Yes, seven setting collections are emptied but MapSourceFields itself
                        ' is kept. PopulateMapBankField is then called so the bank-field display
                        ' follows the cleared model. On No, False is returned and nothing is
                        ' changed.
                        If dialogRes = Windows.Forms.DialogResult.Yes Then
                            _dataModel.Filters.Clear()
                            _dataModel.MapBankFields.Clear()
                            _dataModel.TranslatorSettings.Clear()
                            _dataModel.EditableSettings.Clear()
                            _dataModel.LookupSettings.Clear()
                            _dataModel.CalculatedFields.Clear()
                            _dataModel.StringManipulations.Clear()
                            Me.PopulateMapBankField()

                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If

                j = j + 1
            Next

        End If

        ' Reached when every mapped field is in position or unused by any setting, or when there
        ' is no model.
        Return True
    End Function

    ''' <summary>
    ''' "Check if FileFormat is Records Type"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsFileFormatUsingRecordTypes() As Boolean
        Dim usesRecordTypes As Boolean = False
        ' With no current output template selected, record types are reported as not used.
        If (bsOutputTemplate.Current Is Nothing) Then
            Return False
        End If

        ' The cast assumes the binding source's current item is a MasterTemplateList; any other
        ' type makes CType throw.
        Dim outputTemplate As MasterTemplate.MasterTemplateList = CType(bsOutputTemplate.Current, MasterTemplate.MasterTemplateList)
        If HelperModule.IsFileFormatUsingRecordTypes(outputTemplate.OutputFormat) Then
            usesRecordTypes = True
        End If

        Return usesRecordTypes
    End Function


    ''' <summary>
    ''' Checks whether the template can be saved as a draft.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function IsSavableAsDraft() As Boolean

        ' Errors are appended one per line so that every problem is shown together in a single
        ' message.
        Dim errMsg As String = String.Empty

        If HelperModule.IsNothingOrEmptyString(_dataModel.CommonTemplateName) = True Then
            errMsg = errMsg + String.Format(MsgReader.GetString("E00000050"), "Common Template Name") + vbNewLine
        End If

        If HelperModule.IsNothingOrEmptyString(_dataModel.CommonTemplateName) = False Then
            ' If ValidateCommonTemplateName fails, the function returns False at once. The
            ' remaining checks and the combined error message are skipped.
            If Not ValidateCommonTemplateName() Then Return False
            Dim commonDraftTemplateFileName As String = String.Empty
            Dim commonTemplateFileName As String = String.Empty

            ' The paths come from txtTemplateName.Text rather than _dataModel.CommonTemplateName.
            ' Both the draft and the final folder are checked, so a name used by either one is
            ' reported.
            commonDraftTemplateFileName = Path.Combine(CommonTemplateModule.CommonTemplateExcelDraftFolder, txtTemplateName.Text) + CommonTemplateModule.CommonTemplateFileExtension
            commonTemplateFileName = Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, txtTemplateName.Text) + CommonTemplateModule.CommonTemplateFileExtension

            ' The duplicate check runs only while the name box is enabled. And and Or do not
            ' short-circuit, so both File.Exists calls are always made.
            If txtTemplateName.Enabled = True And (System.IO.File.Exists(commonDraftTemplateFileName) Or System.IO.File.Exists(commonTemplateFileName)) Then
                errMsg = errMsg + MsgReader.GetString("E10000034") + vbNewLine
            End If
        End If

        If HelperModule.IsNothingOrEmptyString(_dataModel.OutputTemplate) = True Then
            errMsg = errMsg + String.Format(MsgReader.GetString("E00000050"), "Master Template Name") + vbNewLine
        End If

        ' Trim means a message made only of whitespace still counts as no error.
        If errMsg.Trim() = String.Empty Then
            Return True
        Else
            ZALVALIXExceptionManager.LogAndShowError("Error on Save as Draft : ", errMsg)
            Return False
        End If
    End Function

    ''' <summary>
    ''' The result starts False. It stays False when the model is Nothing or has no mapped fields,
    ''' because the loop never sets it.
    ''' </summary>
    Private Function IsSourceFieldFound(ByVal worksheetDataTable As DataTable) As Boolean
        Dim sourceFieldFound As Boolean = False
        If _dataModel IsNot Nothing Then
            'To check if SourceField still exists in the new Source file
            For Each obj As CommonTemplate.MapSourceField In _dataModel.MapSourceFields
                sourceFieldFound = False

                ' Unlike IsFieldsInSettingFound, column position is ignored here; only the
                ' trimmed, upper-cased name must exist.
                For Each column As DataColumn In worksheetDataTable.Columns
                    If column.ColumnName.Trim.ToUpper = obj.SourceFieldName.Trim.ToUpper Then
                        sourceFieldFound = True
                        Exit For
                    End If
                Next

                ' The loop stops at the first mapped field with no matching column. True therefore
                ' means every mapped field was found.
                If Not sourceFieldFound Then Exit For
            Next

        End If
        Return sourceFieldFound
    End Function


    ''' <summary>
    ''' Worksheet Not exists and no source field had been mapped, continue
    ''' Worksheet Not exists and source fields had been mapped
    ''' Worksheet exists and source fields had been mapped
    ''' </summary>
    ''' <param name="worksheetDataTable">DataTable</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function IsWorksheetFound(ByVal worksheetDataTable As DataTable) As Boolean
        Dim nameFound As Boolean = False

        If _dataModel IsNot Nothing Then

            nameFound = False

            ' Without mapped source fields a missing worksheet does no harm, so the check passes.
            If _dataModel.MapSourceFields.Count() = 0 Then
                nameFound = True    ' Worksheet Name is Not Exists but no source fields to map yet
                Return nameFound
            End If

            ' A model without a worksheet name has nothing to look for and also passes.
            If HelperModule.IsNothingOrEmptyString(_dataModel.WorksheetName) Then ' For Incomplete dataModel.
                Return True
            End If

            'To check if Worksheet still exists in the new Source file
            For Each row As DataRow In worksheetDataTable.Rows
                ' The first column of each row holds the candidate name. Only case is ignored
                ' here; unlike the field checks, spaces are not trimmed.
                If row.Item(0).ToString.ToUpper = _dataModel.WorksheetName.ToUpper Then
                    nameFound = True
                    Exit For

                End If
            Next
        End If

        Return nameFound
    End Function

#End Region

#Region "Populate"

    ''' <summary>
    ''' Modified based on IsWorksheetFound Rules
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function PopulateWorksheetNames() As Boolean

        Dim wsCollection As New CommonTemplate.ExcelWorksheetCollection
        Dim dtWorksheetNames As DataTable
        Dim isPopulateToCmb As Boolean = False
        Dim isWorksheetExists As Boolean = False

        Try
            ' Any exception from reading the workbook is caught below, shown to the user, and
            ' turned into False.
            dtWorksheetNames = CommonTemplate.ExcelHelperModule.GetWorksheetNames(_dataModel.SampleSourceFile)

            ' A Nothing table leaves _dataModel untouched and reports failure.
            If dtWorksheetNames Is Nothing Then Return False


            Dim ws As New CommonTemplate.ExcelWorksheet

            For Each dr As DataRow In dtWorksheetNames.Rows
                ' A fresh ExcelWorksheet per row keeps each collection entry a distinct object.
                ' Both name properties receive the same sheet name.
                ws = New CommonTemplate.ExcelWorksheet
                ws.ReadableWorksheetName = dr.Item("WorksheetName").ToString
                ws.WorksheetName = dr.Item("WorksheetName").ToString
                wsCollection.Add(ws)
            Next

            ' A model with no stored worksheets has nothing to confirm, so the scanned list is
            ' used directly.
            If _dataModel.Worksheets.Count = 0 Then
                isPopulateToCmb = True
            Else
                isWorksheetExists = False

                If IsWorksheetFound(dtWorksheetNames) Then
                    isPopulateToCmb = True
                Else
                    Dim dialogRes As Windows.Forms.DialogResult = Windows.Forms.MessageBox.Show(String.Format(MsgReader.GetString("E02010040"), _dataModel.WorksheetName), "Confirmation", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question)
                    ' On Yes, isWorksheetExists is set so that the selection below is reset to the
                    ' first scanned sheet instead of keeping the missing name.
                    If dialogRes = Windows.Forms.DialogResult.Yes Then
                        isPopulateToCmb = True
                        isWorksheetExists = True
                    Else
                        isPopulateToCmb = False
                    End If
                End If

            End If

            If isPopulateToCmb Then

                ' The list is emptied first, so the inner loop only compares against sheets
                ' already added from this scan. This drops repeated names: scanned [Sheet1,
                ' Sheet1, Data] becomes [Sheet1, Data].
                _dataModel.Worksheets.Clear()

                Dim isNewWs As Boolean = False
                For Each wsFromScanning As CommonTemplate.ExcelWorksheet In wsCollection
                    isNewWs = True
                    For Each wsFromDataModel As CommonTemplate.ExcelWorksheet In _dataModel.Worksheets
                        If wsFromDataModel.WorksheetName = wsFromScanning.WorksheetName Then
                            isNewWs = False
                            Exit For
                        End If
                    Next

                    If isNewWs Then _dataModel.Worksheets.Add(wsFromScanning)
                Next

                ' New templates and accepted replacements take the first worksheet. Otherwise the
                ' combo box is pointed back at the model's saved worksheet name.
                If IsNew Then
                    If _dataModel.Worksheets.Count > 0 Then
                        _dataModel.WorksheetName = _dataModel.Worksheets.Item(0).WorksheetName
                    End If
                Else
                    If isWorksheetExists Then
                        If _dataModel.Worksheets.Count > 0 Then
                            _dataModel.WorksheetName = _dataModel.Worksheets.Item(0).WorksheetName
                        End If
                    Else
                        cboWorksheet.SelectedValue = _dataModel.WorksheetName
                    End If
                End If
            Else

                ' When the user declines, EditExisting is called with _originalSourceFileName and
                ' the function returns False.
                Call EditExisting(_originalSourceFileName)

            End If

            Return isPopulateToCmb

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error populating Worksheet Names : ", ex.Message)
            ' Exit Try leaves the handler, and execution reaches the final Return False.
            Exit Try
        End Try

        Return False
    End Function

#End Region

End Class
