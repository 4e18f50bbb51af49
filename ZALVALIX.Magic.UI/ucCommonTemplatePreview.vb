' Shows converted transaction data in a grid, marks validation errors on it, and runs the final
' conversion to an output file. ShowPreview loads the source or intermediary file into the
' template model and has the format object convert and validate it. PrepareGridForDisplay then
' builds grid columns over that object's PreviewDataTable through one shared BindingSource.
' ConvertData runs per-format checks, prompts, amount corrections and transaction splitting on the
' same table, then passes it to ConversionModule.GenerateFile; ConsolidateData passes it to the
' consolidation form instead. Four format cases get a Select check-box column, and the row 0
' header values survive when unticked rows are dropped.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Public Class ucCommonTemplatePreview

    Protected myContainer As frmPreview

    ''' <summary>
    ''' Format object for the current preview. It owns PreviewDataTable, ValidationErrors and
    ''' TblBankFields, which every handler here reads or changes. ShowPreview sets it, so the other
    ''' members assume ShowPreview has run first.
    ''' </summary>
    Private _objPreview As BaseFileFormat
    ''' <summary>
    ''' Template model. Its PrepareForPreview loads the rows; its EditableSettings and MapBankFields
    ''' decide which grid columns are editable and which are shown.
    ''' </summary>
    Private _objDataModel As ICommonTemplate
    ''' <summary>
    ''' Its OutputFormat string chooses every format-specific branch in this class, compared against
    ''' each format type's OutputFormatString.
    ''' </summary>
    Private _objMasterTemplateList As MasterTemplateList
    ''' <summary>
    ''' Set to True by ConsolidateData. ConvertData checks it so the "consolidate?" question is not
    ''' asked again after the user has already consolidated.
    ''' </summary>
    Public _isConsolidated As Boolean
    ''' <summary>
    ''' When True, ConvertData skips the offer to consolidate before conversion.
    ''' </summary>
    Private _isQuickConversion As Boolean
    Private _trimData As Boolean = False
    Private _consolidateData As Boolean = False
    ''' <summary>
    ''' The grid binds to PreviewDataTable through this source. Its RaiseListChangedEvents is
    ''' switched off while rows are added, removed or rewritten, then switched on and ResetBindings
    ''' is called to redraw once. frmPreview reaches it directly, so it stays Public.
    ''' </summary>
    Public _previewDataBindingSource As New BindingSource
    ''' <summary>
    ''' Validation errors grouped by their 1-based RecordNo, rebuilt by PrepareGridForDisplay. The
    ''' cell formatting and painting handlers look up RowIndex + 1 in it to colour a row's cells.
    ''' </summary>
    Private _errorList As New SortedDictionary(Of Integer, List(Of FileFormatError))

    ''' <summary>
    ''' Entry point for a preview. It stores the three shared objects, sets the country used by GCP
    ''' checks, loads the data, runs DoPreview to convert and validate with the database connection
    ''' string, and builds the grid. The country globals must be set before DoPreview and before any
    ''' later check that reads them.
    ''' </summary>
    Public Sub ShowPreview(ByRef ObjDataModel As ICommonTemplate, ByRef ObjMasterTemplateList As MasterTemplateList, ByVal isQuickConversion As Boolean, ByVal Setup As QuickConfigurationItem, ByRef ObjPreview As BaseFileFormat)
        _objDataModel = ObjDataModel
        _objMasterTemplateList = ObjMasterTemplateList
        _isQuickConversion = isQuickConversion

        'Take Common Template Name to Extract the Country Code For GCP 
        If ObjDataModel.OutputTemplateName.Trim.StartsWith("GCP -") Then
            HelperModule.GCPCOUNTRY = ObjDataModel.OutputTemplateName.Substring(6)
        ElseIf ObjDataModel.OutputTemplateName.Trim.StartsWith("GCP with Invoices") Then
            ' Index 20 skips a prefix of that length, so "GCP with Invoices - MALAYSIA" gives
            ' "MALAYSIA". ConvertData, ConsolidateData and the grid setup compare GCP_INV_COUNTRY
            ' to "INDIA" or "MALAYSIA" case-insensitively.
            HelperModule.GCP_INV_COUNTRY = ObjDataModel.OutputTemplateName.Substring(20)
        End If
        ' A Nothing Setup leaves _trimData at its default of False.
        If Not Setup Is Nothing Then _trimData = Setup.TrimData
        _objPreview = ObjPreview
        ' An intermediary file, when one was produced, takes priority over the original source
        ' file. Both calls pass the same worksheet name, end row and rows to drop from the end.
        If HelperModule.IsNothingOrEmptyString(_objPreview.IntermediaryFileName) Then
            'Read source file data from the source file
            ObjDataModel.PrepareForPreview(ObjMasterTemplateList.OutputFormat, _objPreview.SourceFileName, _objPreview.WorksheetName, _objPreview.TransactionEndRow, _objPreview.RemoveRowsFromEnd)
        Else
            'Read source file data from the intermediary file data model.
            ObjDataModel.PrepareForPreview(ObjMasterTemplateList.OutputFormat, _objPreview.IntermediaryFileName, _objPreview.WorksheetName, _objPreview.TransactionEndRow, _objPreview.RemoveRowsFromEnd)
        End If
        'Data conversion and Validation
        _objPreview.DoPreview(ObjDataModel, ObjMasterTemplateList, frmExcel2DB.DatabaseConnectionString)
        'Display File Preview Data
        PrepareGridForDisplay()
    End Sub

    ''' <summary>
    ''' Conversion is refused on an empty preview. ConvertData reads row 0 for the check-box formats
    ''' without checking first, so this guard is its precondition when the button starts it.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        If _objPreview.PreviewDataTable.Rows.Count = 0 Then
            MessageBox.Show("There are no rows to convert.", "Convert Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' ConvertData catches its own exceptions, so the cursor is always restored below.
        Cursor = Cursors.WaitCursor
        ConvertData()
        ' ConvertData leaves RaiseListChangedEvents False on every early Exit Sub before its own
        ' restore. Turning it back on here and resetting the bindings makes the grid show any rows
        ' it changed.
        _previewDataBindingSource.RaiseListChangedEvents = True
        _previewDataBindingSource.ResetBindings(False)
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Sends the preview data to frmConsolidate and shows that form. With bool False and one of the
    ''' check-box formats, unticked rows are first removed from the table. ConvertData passes True
    ''' after the user has already answered its prompt, so that filtering is skipped. Although
    ''' declared as a Function, it assigns no return value, so callers get the default False.
    ''' </summary>
    Public Function ConsolidateData(ByVal bool As Boolean) As Boolean
        _isConsolidated = True
        ' In the condition below, And binds tighter than Or. It therefore reads: IndiaNACH, or
        ' GCPInvoice for INDIA, or OmakaseFundsTransferInv, or OmakaseCheque2, and in every case
        ' only when bool is False.
        frmConsolidate.Visible = True
        'Data is consolidated here.
        If (_objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(GCPInvoiceFormat.OutputFormatString) And GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString)) And bool = False Then

            ' Row 0 carries the file-level totals and count. They are read before unticked rows
            ' are deleted, because row 0 itself may be one of the deleted rows.
            Dim allCheckTransTotal As Decimal
            Dim allCheckCurrency As String = ""
            Dim noOfTrans As Integer
            ' An empty table skips the header read. The later row-count test then shows the
            ' "select at least one" message.
            If _objPreview.PreviewDataTable.Rows.Count = 0 Then
                ' No header row to read; the row count check below reports it.
            ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Then
                allCheckTransTotal = _objPreview.PreviewDataTable.Rows(0)("Total Amount")
                allCheckCurrency = _objPreview.PreviewDataTable.Rows(0)("Currency-H").ToString
                noOfTrans = _objPreview.PreviewDataTable.Rows(0)("No. of Record")
            ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString) Then
                allCheckTransTotal = _objPreview.PreviewDataTable.Rows(0)("Total Amount")
                allCheckCurrency = _objPreview.PreviewDataTable.Rows(0)("Currency-H").ToString
                noOfTrans = _objPreview.PreviewDataTable.Rows(0)("No. of Cheque")
            End If
            ' The loop walks backwards so that RemoveAt does not shift the indexes of rows still
            ' to be checked. Removing a bound grid row deletes its DataRow in PreviewDataTable.
            For i As Integer = dgvPreview.RowCount - 1 To 0 Step -1
                If dgvPreview.Rows(i).Cells("Select").Value = False Then
                    dgvPreview.Rows.RemoveAt(i)
                End If
            Next
            ' The grid is bound straight to the table here, not through _previewDataBindingSource,
            ' until PrepareGridForDisplay runs again.
            dgvPreview.DataSource = _objPreview.PreviewDataTable

            ' AcceptChanges removes the rows marked as deleted, so Rows(0) and Rows.Count below
            ' see only the ticked rows.
            _objPreview.PreviewDataTable.AcceptChanges()
            ' The saved totals go onto whatever row is now first. Example: if rows 0 and 1 were
            ' unticked, the old row 2 becomes row 0 and receives the header values. The values
            ' copied are the originals, not totals recalculated for the remaining rows.
            If Not _objPreview.PreviewDataTable Is Nothing AndAlso _objPreview.PreviewDataTable.Rows.Count > 0 Then
                If _objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Then
                    _objPreview.PreviewDataTable.Rows(0)("Total Amount") = allCheckTransTotal
                    _objPreview.PreviewDataTable.Rows(0)("Currency-H") = allCheckCurrency
                    _objPreview.PreviewDataTable.Rows(0)("No. of Record") = noOfTrans
                ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString) Then
                    _objPreview.PreviewDataTable.Rows(0)("Total Amount") = allCheckTransTotal
                    _objPreview.PreviewDataTable.Rows(0)("Currency-H") = allCheckCurrency
                    _objPreview.PreviewDataTable.Rows(0)("No. of Cheque") = noOfTrans
                End If
                frmConsolidate.ConsolidateData(_objMasterTemplateList, _objDataModel, _objPreview)
            Else
                ' Every row was unticked, so nothing goes to consolidation and the form is left
                ' hidden.
                MessageBox.Show("Please select atleast one Transaction.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If
        Else
            ' All other formats, and the check-box formats when bool is True, are consolidated
            ' with every row as it stands.
            frmConsolidate.ConsolidateData(_objMasterTemplateList, _objDataModel, _objPreview)
        End If

        frmConsolidate.Show()
        frmConsolidate.BringToFront()
    End Function
    ''' <summary>
    ''' Runs the full conversion. It drops unticked rows, reconverts, and may offer consolidation.
    ''' It then runs per-format limits and split prompts, optional automatic amount corrections and
    ''' row splitting, and finally calls GenerateFile. Each refusal or "No" exits early and leaves
    ''' the data as modified so far. MagicException and other exceptions are logged and shown, not
    ''' rethrown.
    ''' </summary>
    Public Sub ConvertData()
        Try

            Dim filename As String = String.Empty
            'Set the default back color to Wite always.
            dgvPreview.DefaultCellStyle.BackColor = Color.White

            ' Grid notifications stay off while rows are removed or rewritten below. The matching
            ' restore further down is skipped by every early Exit Sub, which is why
            ' btnConvert_Click and the consolidate handler restore it again.
            _previewDataBindingSource.RaiseListChangedEvents = False
            Dim messageBoxOpt As Boolean = False
            ' Same four-case condition as in ConsolidateData, with And binding tighter than Or.
            ' Unlike there, Rows(0) is read without a count check, so the table must hold at least
            ' one row.
            If (_objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or
                _objMasterTemplateList.OutputFormat.ToString.Equals(GCPInvoiceFormat.OutputFormatString) And GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Or
                _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Or
                _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString)) Then

                Dim allCheckTransTotal As Decimal
                Dim allCheckCurrency As String = ""
                Dim noOfTrans As Integer
                If _objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Then
                    allCheckTransTotal = _objPreview.PreviewDataTable.Rows(0)("Total Amount")
                    allCheckCurrency = _objPreview.PreviewDataTable.Rows(0)("Currency-H").ToString
                    noOfTrans = _objPreview.PreviewDataTable.Rows(0)("No. of Record")
                ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString) Then
                    allCheckTransTotal = _objPreview.PreviewDataTable.Rows(0)("Total Amount")
                    allCheckCurrency = _objPreview.PreviewDataTable.Rows(0)("Currency-H").ToString
                    noOfTrans = _objPreview.PreviewDataTable.Rows(0)("No. of Cheque")
                End If
                ' The reverse loop deletes unticked rows through the grid, as in ConsolidateData.
                ' The header values are then put back onto the new first row.
                For i As Integer = dgvPreview.RowCount - 1 To 0 Step -1
                    If dgvPreview.Rows(i).Cells("Select").Value = False Then
                        dgvPreview.Rows.RemoveAt(i)
                    End If
                Next
                dgvPreview.DataSource = _objPreview.PreviewDataTable

                _objPreview.PreviewDataTable.AcceptChanges()
                If Not _objPreview.PreviewDataTable Is Nothing AndAlso _objPreview.PreviewDataTable.Rows.Count > 0 Then
                    If _objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Then
                        _objPreview.PreviewDataTable.Rows(0)("Total Amount") = allCheckTransTotal
                        _objPreview.PreviewDataTable.Rows(0)("Currency-H") = allCheckCurrency
                        _objPreview.PreviewDataTable.Rows(0)("No. of Record") = noOfTrans
                    ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString) Then
                        _objPreview.PreviewDataTable.Rows(0)("Total Amount") = allCheckTransTotal
                        _objPreview.PreviewDataTable.Rows(0)("Currency-H") = allCheckCurrency
                        _objPreview.PreviewDataTable.Rows(0)("No. of Cheque") = noOfTrans
                    End If
                    ' DoConvert runs on the filtered table only, so validation errors and record
                    ' numbers refer to the ticked rows.
                    _objPreview.DoConvert(_objDataModel, _objMasterTemplateList)
                Else
                    MessageBox.Show("Please select atleast one Transaction.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else
                ' All other formats convert every preview row.
                _objPreview.DoConvert(_objDataModel, _objMasterTemplateList)
            End If
            ' The grid is rebuilt after DoConvert because ValidationErrors has been replaced and
            ' _errorList must be regrouped for highlighting.
            _previewDataBindingSource.RaiseListChangedEvents = True
            _previewDataBindingSource.ResetBindings(False)
            'Display the validation error and it's associated records
            PrepareGridForDisplay()
            ' The offer to consolidate appears only for formats outside the four listed, outside
            ' quick conversion, when not already consolidated and when no mandatory-field error
            ' exists. Answering Yes calls ConsolidateData with True, so its row filtering is
            ' skipped. Conversion then stops here and continues from the consolidation form.
            If _objMasterTemplateList.OutputFormat <> OmakaseCheque.OutputFormatString AndAlso _objMasterTemplateList.OutputFormat <> OmakaseCheque2.OutputFormatString AndAlso _objMasterTemplateList.OutputFormat <> OMAKASEFormat.OutputFormatString AndAlso Not _objMasterTemplateList.OutputFormat.Equals(CarrotCustomerDataFormat.OutputFormatString, StringComparison.InvariantCultureIgnoreCase) Then
                If Not _isQuickConversion Then
                    If Not _isConsolidated And Not _objPreview.IsErrorWithMandatoryFields Then
                        If MessageBox.Show("Do you want to consolidate the data?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            messageBoxOpt = True
                            ConsolidateData(messageBoxOpt)
                            Exit Sub
                        End If
                    End If
                End If
            End If
            'AutoTimData
            Dim fieldName As String = ""
            ' Only the first validation error is examined, because of the Exit For below. The
            ' field name is the text between its first and last apostrophe, e.g. "Field: 'Customer
            ' Reference' ..." gives Customer Reference. A description without two apostrophes
            ' (the settlement-account checks) names no field.
            For Each err As FileFormatError In _objPreview.ValidationErrors
                Dim fieldStartIndex As Integer = err.Description.IndexOf("'")
                Dim fieldEndIndex As Integer = err.Description.LastIndexOf("'")
                If fieldEndIndex > fieldStartIndex Then fieldName = err.Description.Substring(fieldStartIndex + 1, fieldEndIndex - fieldStartIndex - 1)
                If fieldName = "Destination Bank" Or fieldName = "Destination Branch" Or fieldName = "Customer Reference" _
                    Or fieldName = "Message to Debtor" Or fieldName = "Message to Beneficiary" Then
                    AutoTrimData()
                End If
                Exit For

            Next
            ' A mandatory-field error blocks conversion before any per-format limit is checked.
            If _objPreview.IsErrorWithMandatoryFields Then
                MessageBox.Show("The file cannot be converted as there are errors. Please check the Validation errors.", "Convert Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' GCMS has a hard limit: more than 1000 preview rows stops conversion with no split
            ' option.
            If _objMasterTemplateList.OutputFormat = GCMSFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 1000 Then
                    MessageBox.Show("The file cannot be converted as the total number of records exceeds 1000!", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            ' For OMAKASEFormatII without UseValueDate, differing value dates need confirmation
            ' through a message read from BaseFileFormat.MsgReader; answering No stops conversion.
            If _objMasterTemplateList.OutputFormat = OMAKASEFormatII.OutputFormatString Then
                If Not _objPreview.UseValueDate Then
                    If Not OMAKASEFormatII.IsSameDateValue Then
                        If MessageBox.Show(BaseFileFormat.MsgReader.GetString("E04000281"), "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' SplitFile is shared state on the format type. It is reset to False before each check
            ' so a split accepted in an earlier run does not carry over. For GCMSPlus, more than
            ' 1000 rows means either accept splitting or stop.
            GCMSPlusFormat.SplitFile = False
            If _objMasterTemplateList.OutputFormat = GCMSPlusFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 1000 Then
                    If MessageBox.Show("Number of records in source file exceeds 1000 records acceptable by GCMS Plus. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        GCMSPlusFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 1000 records acceptable by GCMS Plus. Please split the files and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GCMSPlusFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            End If

            ' Same pattern as GCMSPlus, with a limit of 5000 preview rows.
            GCMSPlusISOFormat.SplitFile = False
            If _objMasterTemplateList.OutputFormat = GCMSPlusISOFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 5000 Then
                    If MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by GCMS Plus ISO. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        GCMSPlusISOFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by GCMS Plus ISO. Please split the files and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GCMSPlusISOFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            End If

            ' Same pattern again for CMSS, also with a limit of 5000 rows.
            CMSSFormat.SplitFile = False 'CMSS
            If _objMasterTemplateList.OutputFormat = CMSSFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 5000 Then
                    If MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by CMSS. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        CMSSFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by CMSS. Please split the files and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        CMSSFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            End If
            'Inform user to change "Option 1" flag from 1 to blank. If the "Domestic" + Amount>200k is specified in the srcfile, then 
            'system will change the Option1 flag to blank.
            Dim bTempFlag As String = "None"
            ' For GCMSPLUSCOUNTRY INDIA, a sector value of "2" is first rewritten to "DOMESTIC".
            ' The scan stops at the first row whose "Option 1" is "1" while its amount is below
            ' GCMSPLUS_IN_AMT or its sector is not DOMESTIC. The user is asked once for all rows.
            ' bTempFlag records the answer: "None" means no such row, so nothing changes.
            If GCMSPLUSCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                For Each drPreview As DataRow In _objPreview.PreviewDataTable.Rows
                    If drPreview("Payment Type/Sector Selection").ToString.Trim = "2" Then drPreview("Payment Type/Sector Selection") = "DOMESTIC"
                    If drPreview("Option 1").ToString = "1" Then
                        If Convert.ToDouble(drPreview("Remittance Amount").ToString) < GCMSPLUS_IN_AMT Or drPreview("Payment Type/Sector Selection").ToString.ToUpper <> "DOMESTIC" Then
                            If MessageBox.Show("'Option 1' (RTGS Flag) should not be '1' when 'Remittance Amount' is less than INR 200,000 OR 'Payment Type/Sector Selection is NOT 'Domestic'. System will clear RTGS Flags for those transactions automatically. Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                bTempFlag = "Yes"
                            Else
                                bTempFlag = "No"
                            End If
                            Exit For
                        End If
                    End If
                Next
                ' On Yes, every row that meets the same condition has "Option 1" cleared. This
                ' pass does not rewrite a sector of "2", so only rows the first pass reached carry
                ' "DOMESTIC".
                If bTempFlag = "Yes" Then
                    For Each drPreview As DataRow In _objPreview.PreviewDataTable.Rows
                        If drPreview("Option 1").ToString = "1" Then
                            If Convert.ToDouble(drPreview("Remittance Amount").ToString) < GCMSPLUS_IN_AMT Or drPreview("Payment Type/Sector Selection").ToString.ToUpper <> "DOMESTIC" Then
                                drPreview("Option 1") = ""
                            End If
                        End If
                    Next
                ElseIf bTempFlag = "No" Then
                    MessageBox.Show("System will not allow 'Option 1' (RTGS Flag) value '1' when 'Remittance Amount' is less than INR 200,000 OR 'Payment Type/Sector Selection is NOT 'Domestic'. Please correct the 'Option 1' values manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                ElseIf bTempFlag = "None" Then
                End If
            End If

            ' BACHO stops when there are more than 11997 preview rows. The check has no split
            ' option.
            If _objMasterTemplateList.OutputFormat = BACHOFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 11997 Then
                    MessageBox.Show("The file cannot be converted as the total number of records exceeds 12000 (~2MB)!", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
            ' From here the checks are a single If/ElseIf chain, so only one format's branch runs.
            ' Only OmakaseFundsTransfer's flag is reset first. For the other formats in the chain,
            ' SplitFile is set only inside their own branch.
            OmakaseFundsTransferFormat.SplitFile = False
            If _objMasterTemplateList.OutputFormat = OmakaseFundsTransferFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 5000 Then
                    If MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        OmakaseFundsTransferFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 5000 records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        OmakaseFundsTransferFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            ElseIf _objMasterTemplateList.OutputFormat = IndiaNACHFormat.OutputFormatString Then
                ' The limit is on output lines, not preview rows. With FileSplittingLimit 100, the
                ' prompt appears only when OutputFileLineCount exceeds 201.
                If IndiaNACHFormat.OutputFileLineCount > (IndiaNACHFormat.FileSplittingLimit * 2) + 1 Then
                    IndiaNACHFormat.SplitFile = False
                    If MessageBox.Show("You have exceeded maximum number of records per file of " & IndiaNACHFormat.FileSplittingLimit & " records, please reduce the number of records in the source file and reconvert again." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        IndiaNACHFormat.SplitFile = True
                    Else
                        MessageBox.Show("You have exceeded maximum number of records per file of " & IndiaNACHFormat.FileSplittingLimit & " records, please reduce the number of records in the source file and reconvert again. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        IndiaNACHFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            ElseIf _objMasterTemplateList.OutputFormat = OmakaseCheque.OutputFormatString Then
                ' OmakaseCheque compares OutputFileLineCount, from the latest conversion, with
                ' 2500.
                If OmakaseCheque.OutputFileLineCount > 2500 Then
                    If MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        OmakaseCheque.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        OmakaseCheque.SplitFile = False
                        Exit Sub
                    End If
                End If
            ElseIf _objMasterTemplateList.OutputFormat = OmakaseCheque2.OutputFormatString Then
                If OmakaseCheque2.OutputFileLineCount > 2500 Then
                    If MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        OmakaseCheque2.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 2500 records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        OmakaseCheque2.SplitFile = False
                        Exit Sub
                    End If
                End If
            ElseIf _objMasterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString Then
                ' MYGIROEmail turns on splitting without asking once its line count passes
                ' FileSplittingLimit.
                If MYGIROEmail.OutputFileLineCount > MYGIROEmail.FileSplittingLimit Then
                    MYGIROEmail.SplitFile = True
                End If
            ElseIf _objMasterTemplateList.OutputFormat = OmakaseFundsTransferInvFormat.OutputFormatString Then
                ' For OmakaseFundsTransferInv, both the limit and the message text come from
                ' FileSplittingLimit.
                If OmakaseFundsTransferInvFormat.OutputFileLineCount > OmakaseFundsTransferInvFormat.FileSplittingLimit Then
                    If MessageBox.Show("Number of records in source file exceeds " & OmakaseFundsTransferInvFormat.FileSplittingLimit.ToString & " records acceptable by Mr. Omakase System. Output file will be split into several files." & vbCrLf & _
                        "Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        OmakaseFundsTransferInvFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds " & OmakaseFundsTransferInvFormat.FileSplittingLimit.ToString & " records acceptable by Mr. Omakase System. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        OmakaseFundsTransferInvFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            End If

            ' Preview rows above 5000 for GCP need the user's consent to split. Unlike the chain
            ' above, this flag is not reset beforehand.
            If _objMasterTemplateList.OutputFormat = GCPFormat.OutputFormatString Then
                If _objPreview.PreviewDataTable.Rows.Count > 5000 Then
                    If MessageBox.Show("Number of records in source file exceeds 5,000 records acceptable by Group/Confidential Payment. Output file will be split into several files. Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        GCPFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of records in source file exceeds 5,000 records acceptable by Group/Confidential Payment. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GCPFormat.SplitFile = False
                        Exit Sub
                    End If
                End If
            End If
            ' Automatic corrections offered for specific validation messages. Each is found by
            ' matching text in ValidationErrors through ValidationErrorExists. Answering No stops
            ' conversion so the user can edit the data.
            If _objPreview.ValidationErrors.Count > 0 Then
                If _objMasterTemplateList.OutputFormat = OmakaseCheque.OutputFormatString Then
                    If _objPreview.ValidationErrorExists("must be equal to the Total Net Amount-I") OrElse _objPreview.ValidationErrorExists("must be equal to Net Amount-I") Then
                        Dim msg As String = "There are data with Net Amount-D being different from its Invoices' total Net Amount-I." & vbCrLf & _
                            "Would you like to replace Net Amount-D?" & vbCrLf & vbCrLf & _
                            vbTab & "'Yes', Net Amount-D for Cheque is replaced by its Invoices' total Net Amount-I" & vbCrLf & _
                            vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                            "* If the particular field is set to 'editable'."
                        If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            ' Setting OmakaseChequeTotals to Nothing clears the totals built up by
                            ' SetCheckTotals, so this pass starts from zero.
                            OmakaseCheque.OmakaseChequeTotals = Nothing 'A fresh object.
                            For Each dr As DataRow In _objPreview.PreviewDataTable.Rows
                                ' A row with a Consolidate Field value adds its Net Amount-I to
                                ' that group's total. A row with an empty value simply copies its
                                ' own Net Amount-I into Net Amount-D when the Net Amount-I is not
                                ' empty.
                                If dr("Consolidate Field").trim <> "" Then
                                    'replace Net Amount-D with the invoices Net amount-I for cheque row with values.
                                    OmakaseCheque.SetCheckTotals(dr("Consolidate Field"), 0, True, dr("Net Amount-D"), OmakaseCheque.IsNullDec(dr("Net Amount-I"), 0))
                                Else
                                    'Also do the same for invoice rows.
                                    If dr("Net Amount-I") <> "" Then dr("Net Amount-D") = dr("Net Amount-I")
                                End If
                            Next
                            If Not OmakaseCheque.OmakaseChequeTotals Is Nothing Then
                                Dim chkgroup As String
                                Dim drsCheq() As DataRow
                                ' Each totals row holds a CHECK_GROUPING key and its summed
                                ' NET_AMT_I. The Using block disposes the totals table after the
                                ' group rows are updated.
                                Using chequeTotals As DataTable = OmakaseCheque.OmakaseChequeTotals
                                    For rows As Integer = 0 To chequeTotals.Rows.Count - 1
                                        chkgroup = CType(chequeTotals.Rows(rows)("CHECK_GROUPING"), String).Trim
                                        ' Single quotes in the key are doubled to keep the Select
                                        ' filter valid. Example: O'Neil becomes 'O''Neil'. The
                                        ' filter trims Consolidate Field as the key was trimmed.
                                        drsCheq = _objPreview.PreviewDataTable.Select("TRIM([Consolidate Field]) = '" & chkgroup.Replace("'", "''") & "'")
                                        For krow As Integer = 0 To drsCheq.Length - 1
                                            ' A zero total leaves the group's Net Amount-D values
                                            ' unchanged; otherwise every row of the group gets the
                                            ' total.
                                            If OmakaseCheque.IsNullDec(chequeTotals.Rows(rows)("NET_AMT_I"), 0) <> 0 Then
                                                If drsCheq(krow)("Net Amount-D") <> chequeTotals.Rows(rows)("NET_AMT_I") Then
                                                    drsCheq(krow)("Net Amount-D") = chequeTotals.Rows(rows)("NET_AMT_I")
                                                End If
                                            End If
                                        Next
                                    Next
                                End Using
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                End If
                ' Same correction as for OmakaseCheque, using the totals held by OmakaseCheque2.
                If _objMasterTemplateList.OutputFormat = OmakaseCheque2.OutputFormatString Then
                    If _objPreview.ValidationErrorExists("must be equal to the Total Net Amount-I") OrElse _objPreview.ValidationErrorExists("must be equal to Net Amount-I") Then
                        Dim msg As String = "There are data with Net Amount-D being different from its Invoices' total Net Amount-I." & vbCrLf & _
                            "Would you like to replace Net Amount-D?" & vbCrLf & vbCrLf & _
                            vbTab & "'Yes', Net Amount-D for Cheque is replaced by its Invoices' total Net Amount-I" & vbCrLf & _
                            vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                            "* If the particular field is set to 'editable'."
                        If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            OmakaseCheque2.OmakaseChequeTotals = Nothing 'A fresh object.
                            For Each dr As DataRow In _objPreview.PreviewDataTable.Rows
                                If dr("Consolidate Field").trim <> "" Then
                                    'replace Net Amount-D with the invoices Net amount-I for cheque row with values.
                                    OmakaseCheque2.SetCheckTotals(dr("Consolidate Field"), 0, True, dr("Net Amount-D"), OmakaseCheque2.IsNullDec(dr("Net Amount-I"), 0))
                                Else
                                    'Also do the same for invoice rows.
                                    If dr("Net Amount-I") <> "" Then dr("Net Amount-D") = dr("Net Amount-I")
                                End If
                            Next
                            If Not OmakaseCheque2.OmakaseChequeTotals Is Nothing Then
                                Dim chkgroup As String
                                Dim drsCheq() As DataRow
                                Using chequeTotals As DataTable = OmakaseCheque2.OmakaseChequeTotals
                                    For rows As Integer = 0 To chequeTotals.Rows.Count - 1
                                        chkgroup = CType(chequeTotals.Rows(rows)("CHECK_GROUPING"), String).Trim
                                        drsCheq = _objPreview.PreviewDataTable.Select("TRIM([Consolidate Field]) = '" & chkgroup.Replace("'", "''") & "'")
                                        For krow As Integer = 0 To drsCheq.Length - 1
                                            If OmakaseCheque2.IsNullDec(chequeTotals.Rows(rows)("NET_AMT_I"), 0) <> 0 Then
                                                If drsCheq(krow)("Net Amount-D") <> chequeTotals.Rows(rows)("NET_AMT_I") Then
                                                    drsCheq(krow)("Net Amount-D") = chequeTotals.Rows(rows)("NET_AMT_I")
                                                End If
                                            End If
                                        Next
                                    Next
                                End Using
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                End If
                ' Transaction Amount is replaced by TOTAL_NET_AMOUNT when that column exists,
                ' otherwise by Net Amount. Rows whose source value is an empty string keep their
                ' amount.
                If _objMasterTemplateList.OutputFormat = OmakaseFundsTransferInvFormat.OutputFormatString Then
                    If _objPreview.ValidationErrorExists("Please correct the Amounts or Override") Then
                        Dim msg As String = "There are data with Transaction Amount being different from its Invoices' Total Net Amount." & vbCrLf & _
                            "Would you like to replace Transaction Amount?" & vbCrLf & vbCrLf & _
                            "     'Yes', Transaction Amount is replaced by its Invoices' Total Net Amount" & vbCrLf & _
                            "     'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                            "* If the particular field is set to 'editable'."
                        If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            For Each dr As DataRow In _objPreview.PreviewDataTable.Rows
                                If _objPreview.PreviewDataTable.Columns.Contains("TOTAL_NET_AMOUNT") Then
                                    If dr("TOTAL_NET_AMOUNT") <> "" Then dr("Transaction Amount") = dr("TOTAL_NET_AMOUNT")
                                Else
                                    If dr("Net Amount") <> "" Then dr("Transaction Amount") = dr("Net Amount")
                                End If
                            Next
                        Else
                            Exit Sub
                        End If
                    End If
                End If
                If _objMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString And _objPreview.ValidationErrors(0).Description.Contains("'Payment Amount' should not be greater than") Then
                Else
                End If
            End If

            ' Mandatory-field errors are checked again because the corrections above may not have
            ' cleared them.
            If _objPreview.IsErrorWithMandatoryFields Then
                MessageBox.Show("The file cannot be converted as there are errors. Please check the Validation errors.", "Convert Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            ElseIf _objMasterTemplateList.OutputFormat = CWSFormat.OutputFormatString Then
                ' Counts consecutive rows sharing the same "Reference ID (D)", so a detail's
                ' invoices must sit next to each other. Example: 36 adjacent rows with one ID
                ' reach 36 on the last one and trigger the prompt. OK ends the scan after the
                ' first such detail; Cancel stops conversion.
                Dim cnt4Invoice As Integer = 0
                Dim tmpReferenceID As String = String.Empty
                For irow As Integer = 0 To _objPreview.PreviewDataTable.Rows.Count - 1
                    If tmpReferenceID = _objPreview.PreviewDataTable.Rows(irow)("Reference ID (D)").ToString Then
                        cnt4Invoice += 1
                    Else
                        tmpReferenceID = _objPreview.PreviewDataTable.Rows(irow)("Reference ID (D)").ToString
                        cnt4Invoice = 1
                    End If
                    If cnt4Invoice > 35 Then
                        If MessageBox.Show("Maximum number of Invoices per Detail record is 35. One or more Detail records have more than 35 invoices. System will merge these invoices into one with consolidated amount. Please click 'OK' to confirm or 'Cancel' to stop the process.", "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                            Exit Sub
                        Else
                            Exit For
                        End If
                    End If
                Next
            ElseIf _objMasterTemplateList.OutputFormat = MalaysiaGIROFormat.OutputFormatString Then
                'Apply trasaction splitting.
                Dim dblMaxAmount As String = "0"
                ' The per-transaction maximum comes from the Payment Amount bank field's sample
                ' value. It is kept as a digit string and compared through UInt64. Without a
                ' sample value it stays "0", which turns splitting off.
                If Not HelperModule.IsNothingOrEmptyString((_objPreview.TblBankFields("Payment Amount").BankSampleValue)) Then dblMaxAmount = _objPreview.TblBankFields("Payment Amount").BankSampleValue
                If CDec(Convert.ToUInt64(dblMaxAmount)) > 0 Then
                    ' iLast is 0 before the user has been asked, 1 while the current row is being
                    ' split, and 2 after a split. A value of 2 means later oversize rows are split
                    ' without asking again.
                    Dim iLast As Short = 0
                    Dim posted_Row As Integer = 0
                    Do While posted_Row < _objPreview.PreviewDataTable.Rows.Count
                        ' Rows inserted by a split hold at most the maximum. The loop therefore
                        ' visits them as posted_Row advances but never splits them again.
                        If Convert.ToUInt64(dblMaxAmount) < Convert.ToUInt64(_objPreview.PreviewDataTable.Rows(posted_Row)("Payment Amount")) Then
                            If iLast = 0 Then
                                ' The message drops the last two digits of the maximum before
                                ' grouping. Example: "5000000" shows as 50,000 MYR.
                                If MessageBox.Show("Maximum Payment Amount allowed per transaction is " & Convert.ToUInt64(Strings.Left(dblMaxAmount, dblMaxAmount.Length - 2)).ToString("###,###,###") & " MYR." & vbCrLf & _
                                    "One or more transaction records exceeded the maximum amount!" & vbCrLf & _
                                    "System will split these transactions automatically." & vbCrLf & _
                                    "Please click 'OK' to confirm or 'Cancel' to stop the process.", "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                                    Exit Sub
                                End If
                            End If
                            iLast = 1
                        End If
                        If iLast = 1 Then
                            ' iCnt is the whole quotient less one. Example: maximum 1000 and
                            ' amount 2500 give iCnt 1. Two copies are made: 1000, and the
                            ' remainder 500 stored as "0000000500". The original becomes 1000, so
                            ' the three rows still total 2500.
                            Dim iCnt As Integer = CDec(Convert.ToUInt64(_objPreview.PreviewDataTable.Rows(posted_Row)("Payment Amount")) \ Convert.ToUInt64(dblMaxAmount)) - 1
                            If (Convert.ToUInt64(_objPreview.PreviewDataTable.Rows(posted_Row)("Payment Amount")) Mod Convert.ToUInt64(dblMaxAmount)) = 0 Then
                                ' Row 0's GrandNo counts the added rows: iCnt for an exact
                                ' multiple, whose zero remainder copy is not inserted, otherwise
                                ' iCnt + 1. Example: "000010" with one 2500 row split as above
                                ' becomes 12, padded back to "000012".
                                _objPreview.PreviewDataTable.Rows(0)("GrandNo") = (Val(_objPreview.PreviewDataTable.Rows(0)("GrandNo").ToString) + iCnt)
                            Else
                                _objPreview.PreviewDataTable.Rows(0)("GrandNo") = (Val(_objPreview.PreviewDataTable.Rows(0)("GrandNo").ToString) + iCnt + 1)
                            End If
                            _objPreview.PreviewDataTable.Rows(0)("GrandNo") = _objPreview.PreviewDataTable.Rows(0)("GrandNo").ToString.PadLeft(6, "0"c)
                            Dim jRow As Integer
                            Dim jCol As Integer
                            Dim drNew As DataRow
                            For jRow = 0 To iCnt
                                drNew = _objPreview.PreviewDataTable.NewRow
                                For jCol = 0 To _objPreview.PreviewDataTable.Columns.Count - 1
                                    drNew(jCol) = _objPreview.PreviewDataTable.Rows(posted_Row).Item(jCol)
                                Next
                                If jRow = iCnt Then
                                    drNew("Payment Amount") = (Convert.ToUInt64(_objPreview.PreviewDataTable.Rows(posted_Row)("Payment Amount")) Mod Convert.ToUInt64(dblMaxAmount)).ToString("0000000000")
                                Else
                                    drNew("Payment Amount") = dblMaxAmount
                                End If
                                ' A copy with a zero amount, which is the remainder row of an
                                ' exact multiple, is discarded, not inserted.
                                If Val(drNew("Payment Amount").ToString) <> 0 Then
                                    _objPreview.PreviewDataTable.Rows.InsertAt(drNew, posted_Row + jRow + 1)
                                End If
                                drNew = Nothing
                            Next
                            _objPreview.PreviewDataTable.Rows(posted_Row)("Payment Amount") = dblMaxAmount
                            iLast = 2
                        End If
                        posted_Row += 1
                    Loop
                End If
            End If
            ' PreviewDataTable_Original is cleared so that it holds a snapshot only when the
            ' MYGIROEmail split below takes one.
            _objPreview.PreviewDataTable_Original = Nothing
            If _objMasterTemplateList.OutputFormat = MYGIROEmail.OutputFormatString Then
                ' Payment and invoice totals that differ are only confirmed: Yes goes on with the
                ' difference unchanged, No stops.
                If _objPreview.ValidationErrorExists("must be equal to Total Invoice Amount") OrElse _objPreview.ValidationErrorExists("must be equal to Payment Amount") Then
                    Dim msg As String = "There are data with Payment Amount not equal to Total Invoice Amount." & vbCrLf & _
                        "Would you like to proceed with conversion?" & vbCrLf & vbCrLf & _
                        vbTab & "'Yes', Payment Amount and Total Invoice Amount difference will be ignored." & vbCrLf & _
                        vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                        "* If the particular field is set to 'editable'."
                    If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Exit Sub
                    End If
                End If
                If _objPreview.ValidationErrorExists("maximum payment amount") Then
                    ' The sample value is divided by 100 for display. Example: "5000000" shows as
                    ' 50,000.
                    Dim msg As String = "Maximum Payment Amount allowed per transaction is " _
                        & (Val(_objPreview.TblBankFields("Payment Amount").BankSampleValue) / 100).ToString("#,###") _
                        & " MYR." & vbCrLf _
                        & "One or more transaction records exceeded the maximum amount." & vbCrLf _
                        & "System will split these transactions automatically, including the invoice amount." & vbCrLf _
                        & "Please click 'OK' to confirm or 'Cancel' to stop the process."
                    ' The unsplit table is copied before Apply_Transaction_Splitting changes the
                    ' rows. ResetGridDisplay then clears the old errors, whose record numbers no
                    ' longer match the rows after the split.
                    _objPreview.PreviewDataTable_Original = _objPreview.PreviewDataTable.Copy
                    If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                        _objPreview.Apply_Transaction_Splitting()
                        ResetGridDisplay()
                    Else
                        Exit Sub
                    End If
                End If
            End If
            If _objMasterTemplateList.OutputFormat = IndiaNACHFormat.OutputFormatString Then
                Dim inv_dv As DataView = Nothing
                inv_dv = _objPreview.PreviewDataTable.DefaultView
                ' Sorting the default view puts the largest "Invoice Sequence No" last in string
                ' order. Only that row is checked, and only when it is not empty.
                inv_dv.Sort = "Invoice Sequence No"
                If Not String.IsNullOrEmpty(inv_dv(inv_dv.Count - 1)("Invoice Sequence No").ToString) Then
                    ' Characters 2 to 5 of the sequence value are read as a number. Example:
                    ' "A0036" gives 36, which is then compared with "Max Invoices per Trans".
                    If Val(inv_dv(inv_dv.Count - 1)("Invoice Sequence No").ToString.Substring(1, 4)) > Val(_objPreview.TblBankFields("Max Invoices per Trans").BankSampleValue) Then
                        MessageBox.Show("You have exceeded maximum number of invoices per transaction of  " & _objPreview.TblBankFields("Max Invoices per Trans").BankSampleValue & " Invoices, please reduce the number of invoices in a transaction and reconvert again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If

                inv_dv = Nothing
                inv_dv = _objPreview.PreviewDataTable.DefaultView
                Dim tot_inv As Integer = 0

                ' Each preview row counts as one invoice against "Max Invoices per File".
                If _objPreview.PreviewDataTable.Rows.Count > Val(_objPreview.TblBankFields("Max Invoices per File").BankSampleValue) Then
                    MessageBox.Show("You have exceeded maximum number of invoices per file of " & _objPreview.TblBankFields("Max Invoices per File").BankSampleValue & " invoices,  please reduce the number of invoices in the source and reconvert again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            If _objMasterTemplateList.OutputFormat = GCPInvoiceFormat.OutputFormatString Then

                'Start - Validate the number of Transactions per Group.
                Dim TrInGrouping_Dv As DataView = _objPreview.PreviewDataTable.DefaultView
                ' The last row of the view sorted by "I-Transaction Sequence Number" is compared,
                ' through Val, with "Max Trans per Group".
                TrInGrouping_Dv.Sort = "I-Transaction Sequence Number"

                If Not Val(TrInGrouping_Dv(TrInGrouping_Dv.Count - 1)("I-Transaction Sequence Number").ToString) > Val(_objPreview.TblBankFields("Max Trans per Group").BankSampleValue) Then
                Else
                    MessageBox.Show("Number of transactions per Group exceeds " & _objPreview.TblBankFields("Max Trans per Group").BankSampleValue & " records acceptable by Group/Confidential Payment. Please split the transactions per Group to maximum " & _objPreview.TblBankFields("Max Trans per Group").BankSampleValue & " records and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                'END - Validate the number of Transactions per Group.

                'START - Validate the number of Invoice per Group.
                TrInGrouping_Dv = Nothing
                ' The same DefaultView is re-sorted. This sort stays in force for the later Cancel
                ' branch, which copies the view to a new table.
                TrInGrouping_Dv = _objPreview.PreviewDataTable.DefaultView
                TrInGrouping_Dv.Sort = "Invoice Sequence Number"

                If Not Val(TrInGrouping_Dv(TrInGrouping_Dv.Count - 1)("Invoice Sequence Number").ToString) > Val(_objPreview.TblBankFields("Max Invoices per Trans").BankSampleValue) Then
                Else
                    MessageBox.Show("Number of invoice per Transaction exceeds " & _objPreview.TblBankFields("Max Invoices per Trans").BankSampleValue & " records acceptable by Group/Confidential Payment. Please split the invoices per Transaction to maximum " & _objPreview.TblBankFields("Max Invoices per Trans").BankSampleValue & " records and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                'End - Validate the number of Invoice per Group.


                'Select Preview data which contains Group transaction and Invoice data only.
                TrInGrouping_Dv = Nothing
                ' GCPInvoiceFormat.InvPerTrans holds per-transaction totals with GroupID,
                ' TotalInvoices and TotalTrans, and its first row is read without a count check.
                ' The group sums below assume that rows of one GroupID are adjacent.
                TrInGrouping_Dv = GCPInvoiceFormat.InvPerTrans.DefaultView

                'Start - Validate the number of Invoice per Group.
                Dim iCntInvoice As Integer = 0
                Dim CurGroup As String = ""
                Dim blnErrGroup As Boolean = False
                CurGroup = TrInGrouping_Dv(0)("GroupID")
                ' Sums TotalInvoices per GroupID and stops at the first group over Max Invoices
                ' per Group. A group's total is tested when the next group begins, and the last
                ' group's total after the loop.
                For Each dr As DataRowView In TrInGrouping_Dv
                    If CurGroup <> dr("GroupID") Then
                        If iCntInvoice > Val(_objPreview.TblBankFields("Max Invoices per Group").BankSampleValue) Then
                            blnErrGroup = True
                            Exit For
                        Else
                            iCntInvoice = 0
                            CurGroup = dr("GroupID")
                        End If
                    End If
                    iCntInvoice += dr("TotalInvoices")
                Next
                ' The last group's total is tested after the loop. CurGroup then still names the
                ' group reported in the message.
                If iCntInvoice > Val(_objPreview.TblBankFields("Max Invoices per Group").BankSampleValue) Then blnErrGroup = True

                If blnErrGroup = True Then
                    MessageBox.Show("Number of invoice in Group [#" & CurGroup & "] exceeds " & _objPreview.TblBankFields("Max Invoices per Group").BankSampleValue & " records acceptable by Group/Confidential Payment. Please split the invoices per Group to maximum " & _objPreview.TblBankFields("Max Invoices per Group").BankSampleValue & " records and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                'End - Validate the number of Invoice per Group.


                'Start - Validate the number of Invoice per File.
                TrInGrouping_Dv = Nothing
                TrInGrouping_Dv = GCPInvoiceFormat.InvPerTrans.DefaultView


                ' The file-wide invoice count sums TotalInvoices over every InvPerTrans row and is
                ' compared with "Max Invoices per File".
                Dim iCntinv As Integer = 0
                For Each dr As DataRowView In TrInGrouping_Dv
                    iCntinv += dr("TotalInvoices")
                Next

                If iCntinv > Val(_objPreview.TblBankFields("Max Invoices per File").BankSampleValue) Then
                    MessageBox.Show("Number of invoice in whole file exceeds " & _objPreview.TblBankFields("Max Invoices per File").BankSampleValue & " records acceptable by Group/Confidential Payment. Please split the invoices per File to maximum " & _objPreview.TblBankFields("Max Invoices per File").BankSampleValue & " records and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                'End - Validate the number of Invoice per File.

                TrInGrouping_Dv = Nothing
                Dim DtbTemp As DataTable = GCPInvoiceFormat.InvPerTrans

                Dim iCntTrans As Integer = 0
                CurGroup = ""
                TrInGrouping_Dv = DtbTemp.DefaultView
                ' The first row's TotalTrans is counted up front. After that, TotalTrans is added
                ' only when column 0 changes from the previous row. Example: column 0 values G1,
                ' G1, G2 with TotalTrans 3, 3, 4 give 3 + 4 = 7.
                CurGroup = TrInGrouping_Dv(0)("GroupID")
                iCntTrans += TrInGrouping_Dv(0)("TotalTrans")
                For Each dr As DataRowView In TrInGrouping_Dv
                    iCntinv += dr("TotalInvoices")
                    If CurGroup <> dr(0) Then
                        CurGroup = dr(0)
                        iCntTrans += dr("TotalTrans")
                    End If
                Next
                ' A transaction count above "File Split Index" needs consent to split; declining
                ' stops conversion.
                GCPInvoiceFormat.SplitFile = False
                If iCntTrans > Val(_objPreview.TblBankFields("File Split Index").BankSampleValue) Then
                    If MessageBox.Show("Number of transactions in source file exceeds " & _objPreview.TblBankFields("File Split Index").BankSampleValue & " records acceptable by Group/Confidential Payment. Output file will be split into several files. Do you want to proceed?", "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                        GCPInvoiceFormat.SplitFile = True
                    Else
                        MessageBox.Show("Number of transactions in source file exceeds " & _objPreview.TblBankFields("File Split Index").BankSampleValue & " records acceptable by Group/Confidential Payment. Please split the source file manually and perform conversion again.", "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        GCPInvoiceFormat.SplitFile = False
                        Exit Sub
                    End If
                End If

                'Begin to validate transaction compare in INVOICE_AMT and AMOUNT
                TrInGrouping_Dv = _objPreview.PreviewDataTable.DefaultView
                TrInGrouping_Dv.RowFilter = String.Empty
                Dim countryLabel As String = ""
                If _objPreview.ValidationErrorExists("does not match with Transaction 'Amount'") Then
                    Dim mytotal As Decimal = 0
                    ' The label and the replacement source depend on the country: MALAYSIA uses
                    ' Invoice Amount, all others use Net Amount.
                    countryLabel = IIf(GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase), "Invoice Amount", "Net Amount")
                    Dim msg As String = "There are data with Transaction Amount being different from total " & countryLabel & ". Would you like to replace Transaction Amount?" & vbCrLf & vbCrLf & _
                        "'Yes', Transaction Amount is replaced by total " & countryLabel & "." & vbCrLf & vbCrLf & _
                        "'No', System will proceed to generate output file." & vbCrLf & vbCrLf & _
                        "'Cancel', Stop the conversion process."
                    Dim response As DialogResult = MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    If response = Windows.Forms.DialogResult.Yes Then
                        'Replace Tran Amount to the TOTAL of invoice Amount or Net Amount 
                        Dim tblGroup As DataTable
                        Dim DrArray As DataRow()
                        Dim mGrpAmt As Decimal = 0
                        Dim TranSeqNumber As String = ""
                        Dim CntInTran As Integer = 0
                        Dim mTranAmt As Decimal = 0
                        ' Without consolidation, each row of a group takes its own Net Amount
                        ' (INDIA) or Invoice Amount (others) as Amount when that field is not
                        ' blank. The group's sum is then written to "Total Amount" on each of its
                        ' rows. Groups with a blank key are skipped.
                        If Not _objPreview.IsConsolidated Then
                            _objPreview.PreviewDataTable.DefaultView.RowFilter = String.Empty
                            ' ToTable with distinct set to True gives one row per "Group Sequence
                            ' Number". Rows are then found through the "I-Group Sequence Number"
                            ' column.
                            tblGroup = _objPreview.PreviewDataTable.DefaultView.ToTable("TblFiltered", True, "Group Sequence Number")
                            For Each dr As DataRow In tblGroup.Rows
                                If dr(0).ToString.Trim = String.Empty Then Continue For
                                DrArray = _objPreview.PreviewDataTable.Select(String.Format("[I-Group Sequence Number] = '{0}'", dr(0).ToString.Trim()))
                                TranSeqNumber = ""
                                mTranAmt = 0
                                For irow As Integer = 0 To DrArray.Length - 1
                                    If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                        DrArray(irow)("Amount") = IIf(DrArray(irow)("Net Amount").ToString.Trim <> String.Empty, DrArray(irow)("Net Amount"), DrArray(irow)("Amount"))
                                    Else
                                        DrArray(irow)("Amount") = IIf(DrArray(irow)("Invoice Amount").ToString.Trim <> String.Empty, DrArray(irow)("Invoice Amount"), DrArray(irow)("Amount"))
                                    End If
                                    ' Amount may hold a string here. The addition relies on
                                    ' late-bound conversion to Decimal, so a blank Amount that was
                                    ' not replaced would fail the conversion.
                                    mTranAmt += DrArray(irow)("Amount")
                                Next
                                For irow As Integer = 0 To DrArray.Length - 1
                                    DrArray(irow)("Total Amount") = mTranAmt
                                Next
                            Next
                        Else
                            ' Consolidated data can hold several invoice rows per transaction.
                            ' Each transaction's Amount is therefore set once, from the sum of its
                            ' invoice rows.
                            _objPreview.PreviewDataTable.DefaultView.RowFilter = String.Empty
                            tblGroup = _objPreview.PreviewDataTable.DefaultView.ToTable("TblFiltered", True, "Group Sequence Number")
                            For Each dr As DataRow In tblGroup.Rows
                                If dr(0).ToString.Trim = String.Empty Then Continue For
                                DrArray = _objPreview.PreviewDataTable.Select(String.Format("[I-Group Sequence Number] = '{0}'", dr(0).ToString.Trim()))
                                TranSeqNumber = ""
                                mTranAmt = 0
                                For irow As Integer = 0 To DrArray.Length - 1
                                    ' Only the first row of each run of equal transaction sequence
                                    ' numbers is processed, and later rows of that run are
                                    ' skipped. This assumes a transaction's rows are adjacent.
                                    If TranSeqNumber = String.Empty Or TranSeqNumber <> DrArray(irow)("I-Transaction Sequence Number") Then
                                        TranSeqNumber = DrArray(irow)("I-Transaction Sequence Number").ToString()
                                    Else
                                        Continue For
                                    End If
                                    'for GCP with Invoice in INDIA, Get the InVoice_Amt value and show -> Amount
                                    'for GCP with Invoice in MALAYSIA, amount = sum of invoice_Amt of the Tx
                                    'new condition if the invoice is not present then the field values should not be considered to calculate the net amount
                                    TrInGrouping_Dv = _objPreview.PreviewDataTable.DefaultView
                                    TrInGrouping_Dv.RowFilter = String.Empty
                                    ' The filter on the shared default view is left in place after
                                    ' this loop. The later call to ResetGridDisplay clears it
                                    ' through PrepareGridForDisplay.
                                    TrInGrouping_Dv.RowFilter = "[I-Group Sequence Number] = '" & dr(0) & "' AND [I-Transaction Sequence Number] = '" & TranSeqNumber & "'"
                                    ' With several rows, only rows that carry an invoice number,
                                    ' description or date add to the sum. Example: invoices of
                                    ' 100.00 and 50.00 give "150.00", and that transaction adds
                                    ' 150 to the group total.
                                    If TrInGrouping_Dv.Count > 1 Then
                                        mGrpAmt = 0
                                        For Each row As DataRowView In TrInGrouping_Dv
                                            If row("Invoice Number").ToString.Trim <> String.Empty OrElse row("Invoice Description").ToString.Trim <> String.Empty OrElse row("Invoice Date").ToString.Trim <> String.Empty Then
                                                mGrpAmt += IIf(GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase), row("Invoice Amount"), row("Net Amount"))
                                            End If
                                        Next
                                        DrArray(irow)("Amount") = mGrpAmt.ToString("#.00")
                                    ElseIf TrInGrouping_Dv.Count = 1 Then
                                        If GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                                            DrArray(irow)("Amount") = IIf(DrArray(irow)("Net Amount").ToString.Trim <> String.Empty, DrArray(irow)("Net Amount"), DrArray(irow)("Amount"))
                                        Else
                                            DrArray(irow)("Amount") = IIf(DrArray(irow)("Invoice Amount").ToString.Trim <> String.Empty, DrArray(irow)("Invoice Amount"), DrArray(irow)("Amount"))
                                        End If
                                    End If
                                    mTranAmt += DrArray(irow)("Amount")
                                Next
                                For irow As Integer = 0 To DrArray.Length - 1
                                    DrArray(irow)("Total Amount") = mTranAmt
                                Next
                            Next
                        End If
                        ' ResetGridDisplay clears all validation errors and rebuilds the grid, so
                        ' the amount mismatch no longer blocks conversion.
                        ResetGridDisplay()
                        'Actions: this for Malaysia Removal notif when resetting gridview
                        Dim tmpPosition As Integer = 0
                        ' For MALAYSIA, each corrected Amount is checked again against the Amount
                        ' field's sample value. An error is added with a 1-based RecordNo and
                        ' ordinal 17. Its text contains "cannot be greater than '", which the
                        ' split offer below looks for.
                        If GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                            For Each dr As DataRow In _objPreview.PreviewDataTable.Rows
                                If dr("Amount").ToString.Trim <> String.Empty Then
                                    If CDec(dr("Amount")) > CDec(_objPreview.TblBankFields("Amount").BankSampleValue) Then
                                        Dim err As New FileFormatError
                                        err.ColumnName = "Amount"
                                        err.ColumnOrdinalNo = 17
                                        err.Description = String.Format("Record: {0} " & "Field: 'Amount' cannot be greater than '" & _objPreview.TblBankFields("Amount").BankSampleValue.ToString() & "' MYR.", "")
                                        err.RecordNo = tmpPosition + 1
                                        _objPreview.ValidationErrors.Add(err)
                                    End If
                                End If
                                tmpPosition += 1
                            Next
                        End If
                    ElseIf response = Windows.Forms.DialogResult.No Then
                        'Continue to generate output file
                    Else 'Cancel
                        ' Cancel clears the filter and replaces PreviewDataTable with a copy of
                        ' its default view. The copy keeps the view's current sort, which is
                        ' "Invoice Sequence Number" here.
                        _objPreview.PreviewDataTable.DefaultView.RowFilter = String.Empty
                        _objPreview.PreviewDataTable = _objPreview.PreviewDataTable.DefaultView.ToTable
                        Exit Sub
                    End If
                End If

                ' The split offer appears only when an over-limit Amount error exists, including
                ' the ones just added. OK runs Apply_Transaction_Splitting and rebuilds the grid;
                ' Cancel stops.
                If GCP_INV_COUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    If _objPreview.ValidationErrorExists("cannot be greater than '") Then
                        Dim msg As String = "Maximum Amount allowed per transaction is '" & Val(_objPreview.TblBankFields("Amount").BankSampleValue) & "' MYR." & vbCrLf & _
                        "One or more transaction records exceeded the maximum amount." & vbCrLf & _
                        "System will split these transactions automatically." & vbCrLf & vbCrLf & _
                        "Please click *'OK' to confirm or 'Cancel' to stop the process." & vbCrLf & vbCrLf & _
                        "*If click 'OK', should there any Transaction Amounts being different from Total Invoice Amounts, System will split transactions based on Total Invoice Amounts."
                        If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
                            _objPreview.Apply_Transaction_Splitting()
                            ResetGridDisplay()
                        Else
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' G3Realtime rows above the Amount sample value are split much like the MalaysiaGIRO
            ' rows, but with decimal amounts. Rows above 50 times the limit stop conversion. Both
            ' G3 formats then have the advice count checked.
            If _objMasterTemplateList.OutputFormat = G3BulkFormat.OutputFormatString OrElse _objMasterTemplateList.OutputFormat = G3RealtimeFormat.OutputFormatString Then
                If _objMasterTemplateList.OutputFormat = G3RealtimeFormat.OutputFormatString Then
                    Dim ModifiedAmount As Decimal
                    ' A missing sample value leaves ModifiedAmount at zero, which skips splitting.
                    If Not HelperModule.IsNothingOrEmptyString((_objPreview.TblBankFields("Amount").BankSampleValue)) Then ModifiedAmount = _objPreview.TblBankFields("Amount").BankSampleValue
                    If ModifiedAmount > 0 Then
                        Dim iLast As Short = 0
                        Dim posted_Row As Integer = 0
                        Do While posted_Row < _objPreview.PreviewDataTable.Rows.Count
                            ' Example: limit 200000.00 gives a stop threshold of 10000000.00,
                            ' shown as "10,000,000.00".
                            If Convert.ToDecimal(_objPreview.PreviewDataTable.Rows(posted_Row)("Amount").ToString) > ModifiedAmount * 50 Then
                                Dim msg As String = "Amount value in one or more transactions is greater than the threshold amount (" & (ModifiedAmount * 50).ToString("#,##0.00") & "). Please split the transaction amounts manually."
                                MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                            If Convert.ToDecimal(_objPreview.PreviewDataTable.Rows(posted_Row)("Amount").ToString) > ModifiedAmount Then
                                If iLast = 0 Then
                                    If MessageBox.Show("Maximum Payment Amount allowed per transaction is " & ModifiedAmount.ToString("#,##0.00") & " SGD. One or more transaction records exceeded the maximum amount. System will split these transactions automatically." & vbCrLf & " Please click 'OK' to confirm or 'Cancel' to stop the process.", "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                                        Exit Sub
                                    End If
                                End If
                                iLast = 1
                            End If
                            If iLast = 1 Then
                                ' Worked example: limit 200000.00 and Amount 450000.50 give iRows
                                ' = 2 - 1 = 1, the whole part of 450000.50 / 200000.00 less one.
                                ' Two rows are inserted, 200000.00 and the remainder 50000.50,
                                ' and the original becomes 200000.00, so the total stays
                                ' 450000.50. The quotient is truncated, not rounded.
                                Dim iRows As Integer = CInt(Decimal.Truncate(Convert.ToDecimal(_objPreview.PreviewDataTable.Rows(posted_Row)("Amount")) / ModifiedAmount) - 1)
                                Dim jRow As Integer
                                Dim jCol As Integer
                                Dim drNew As DataRow
                                For jRow = 0 To iRows
                                    drNew = _objPreview.PreviewDataTable.NewRow
                                    ' The copy covers all columns but the last six, which stay
                                    ' empty in the inserted rows.
                                    For jCol = 0 To _objPreview.PreviewDataTable.Columns.Count - 7
                                        drNew(jCol) = _objPreview.PreviewDataTable.Rows(posted_Row).Item(jCol)
                                    Next
                                    If jRow = iRows Then
                                        ' The last copy gets the remainder, formatted with at
                                        ' least two digits before the point. Example: 450000.50
                                        ' Mod 200000.00 gives "50000.50". An exact multiple leaves
                                        ' 00.00, and that copy is then not inserted.
                                        drNew("Amount") = (Convert.ToDecimal(_objPreview.PreviewDataTable.Rows(posted_Row)("Amount")) Mod ModifiedAmount).ToString("0#.00")
                                    Else
                                        drNew("Amount") = ModifiedAmount.ToString("0#.00")
                                    End If
                                    If drNew("Amount") <> 0 Then
                                        _objPreview.PreviewDataTable.Rows.InsertAt(drNew, posted_Row + jRow + 1)
                                    End If
                                    drNew = Nothing
                                Next
                                _objPreview.PreviewDataTable.Rows(posted_Row)("Amount") = ModifiedAmount.ToString("0#.00")
                                iLast = 2
                            End If
                            posted_Row += 1
                        Loop
                    End If
                End If

                ' Each row's "Transaction Advice" is cut into records. With a character limit it
                ' is cut into fixed chunks: a limit of 10 and 25 characters give chunks of 10, 10
                ' and 5, which makes 3 records. With a delimiter it is split on that delimiter. If
                ' neither is set, the count stays zero.
                Dim drAdvice As New List(Of String)
                Dim strAdv As String = ""
                For Each dr As DataRow In _objPreview.PreviewDataTable.Rows
                    If _objDataModel.IsAdviceRecordAfterChar Then
                        strAdv = dr("Transaction Advice").ToString
                        Do While strAdv.Length > _objDataModel.AdviceRecordChar
                            drAdvice.Add(strAdv.Substring(0, _objDataModel.AdviceRecordChar))
                            strAdv = strAdv.Remove(0, _objDataModel.AdviceRecordChar)
                        Loop
                        If strAdv.Length > 0 Then drAdvice.Add(strAdv)
                    ElseIf _objDataModel.IsAdviceRecordDelimited Then
                        drAdvice.AddRange(dr("Transaction Advice").ToString.Split(_objDataModel.AdviceRecordDelimiter))
                    End If
                    ' The limit is per transaction, because the list is cleared after every row.
                    ' More than 5000 records in any one row stops conversion.
                    If drAdvice.Count > 5000 Then
                        Dim msg As String = "Maximum number of Advice records per transaction allowed is 5,000 records only. One or more transaction records contain more than 5,000 Advice records. Please split transactions manually and perform the conversion again."
                        MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    drAdvice.Clear()
                Next
            End If

            ' For OmakaseCheque2 the binding on the control hosted by frmPreview is refreshed
            ' before the file is written, so the grid matches the changed table.
            If _objMasterTemplateList.OutputFormat = OmakaseCheque2.OutputFormatString Then
                frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = True
                frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.ResetBindings(False)
            End If

            ' The preview and consolidation forms close only when GenerateFile reports success.
            ' Otherwise both stay open for edits.
            If ConversionModule.GenerateFile(_objDataModel, _objMasterTemplateList, False, _objPreview) Then
                frmPreview.Close()
                frmConsolidate.Close()
            End If
            ' Bindings are refreshed after generation whatever the result.
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = True
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.ResetBindings(False)
        Catch mex As MagicException
            ZALVALIXExceptionManager.LogAndShowError("Error", mex.Message)
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error", ex.Message & " System Error! Please contact your System Administrator.")
            ZALVALIXExceptionManager.HandleException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Consolidation is refused when any validation error is on "Consolidate Field", because that
    ''' key decides how rows merge. Other errors do not block it. False is passed so the check-box
    ''' formats drop unticked rows first.
    ''' </summary>
    Private Sub btnConsolidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsolidate.Click
        _previewDataBindingSource.RaiseListChangedEvents = False
        Dim messageBoxOpt As Boolean = False
        If _objPreview.ValidationErrors.Count > 0 Then
            If CheckConsoFieldError() Then
                MessageBox.Show("Can not proceed the Consolidation due to one of the Fields' length is greater than the maximum length." & vbCrLf & _
                "Please check the validation error list and correct the data before you proceed the consolidation.", "Convert Transaction", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


        End If
        ConsolidateData(messageBoxOpt)
        _previewDataBindingSource.RaiseListChangedEvents = True
        _previewDataBindingSource.ResetBindings(False)
    End Sub
    ''' <summary>
    ''' Orders two errors by RecordNo: negative when x comes first, zero when they are equal,
    ''' positive otherwise. This matches the Comparison delegate form used by List.Sort.
    ''' </summary>
    Private Shared Function CompareByRecordNo(ByVal x As FileFormatError, ByVal y As FileFormatError) As Integer
        Return x.RecordNo.CompareTo(y.RecordNo)
    End Function
    ''' <summary>
    ''' Rebuilds the grid from scratch over PreviewDataTable. It regroups errors for highlighting,
    ''' clears any row filter and binds through the shared BindingSource. It then makes one column
    ''' per table column, read-only or editable as the template says, and hides columns by the
    ''' template's Detail setting and by format.
    ''' </summary>
    Public Sub PrepareGridForDisplay()
        Dim iOffset As Integer = 0
        dgvPreview.SuspendLayout()
        dgvPreview.TopLeftHeaderCell.Value = " Sl No "
        ' The dictionary is rebuilt from the current ValidationErrors on each call. Errors removed
        ' since the last call therefore stop being highlighted.
        _errorList.Clear()
        For Each err As FileFormatError In _objPreview.ValidationErrors
            If Not _errorList.ContainsKey(err.RecordNo) Then
                _errorList.Add(err.RecordNo, New List(Of FileFormatError))
            End If
            _errorList(err.RecordNo).Add(err)
        Next
        ' Other steps leave filters on the shared default view. Clearing them here makes the grid
        ' show every row.
        _objPreview.PreviewDataTable.DefaultView.RowFilter = String.Empty
        dgvPreview.AutoGenerateColumns = False
        dgvPreview.DataSource = _previewDataBindingSource
        _previewDataBindingSource.DataSource = _objPreview.PreviewDataTable

        ' bindingSrcFileFormat holds only the current format object, so controls bound to it show
        ' this preview's properties.
        bindingSrcFileFormat.Clear()
        bindingSrcFileFormat.Add(_objPreview)
        dgvPreview.Columns.Clear()
        ' The four check-box format cases get a "Select" column at index 0 bound to a "Select"
        ' field. iOffset 1 then shifts the Detail-based hiding below by one column.
        If _objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(GCPInvoiceFormat.OutputFormatString) And GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString) Then
            Dim chkBoxCol As New DataGridViewCheckBoxColumn()
            chkBoxCol.ReadOnly = False
            chkBoxCol.SortMode = DataGridViewColumnSortMode.NotSortable
            chkBoxCol.Name = "Select"
            chkBoxCol.HeaderText = "Select"
            chkBoxCol.DataPropertyName = "Select"
            dgvPreview.Columns.Add(chkBoxCol)
            dgvPreview.Columns(0).Width = 50
            dgvPreview.Columns(0).Selected = True
            iOffset = 1

        End If


        For Each column As System.Data.DataColumn In _objPreview.PreviewDataTable.Columns
            ' Editable columns get a combo editor for the listed format and column pairs, or
            ' whenever the bank field has a DefaultValue list; otherwise they get a text box.
            ' Those lists are filled on demand by getBankFieldDefaultValues.
            If _objDataModel.EditableSettings.IsFound(column.ColumnName) Then
                If _objMasterTemplateList.OutputFormat.ToString.Equals(MalaysiaGIROFormat.OutputFormatString) And column.ColumnName.ToUpper.Equals("SEGMENT CODE") Then
                    Dim segCodeColumn As New DataGridViewEditableComboBoxColumn
                    segCodeColumn.ReadOnly = False
                    segCodeColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                    segCodeColumn.Name = column.ColumnName
                    segCodeColumn.HeaderText = column.ColumnName
                    segCodeColumn.DataPropertyName = column.ColumnName
                    dgvPreview.Columns.Add(segCodeColumn)
                ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(MalaysiaGIROFormat.OutputFormatString) And column.ColumnName.ToUpper.Equals("RECIPIENT REFERENCE") Then
                    Dim payDescColumn As New DataGridViewEditableComboBoxColumn
                    payDescColumn.ReadOnly = False
                    payDescColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                    payDescColumn.Name = column.ColumnName
                    payDescColumn.HeaderText = column.ColumnName
                    payDescColumn.DataPropertyName = column.ColumnName
                    dgvPreview.Columns.Add(payDescColumn)
                ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(GCMSPlusFormat.OutputFormatString) And column.ColumnName.ToUpper.ToUpper.Equals("BENE COUNTRY") Then
                    Dim beneContryCol As New DataGridViewEditableComboBoxColumn
                    beneContryCol.ReadOnly = False
                    beneContryCol.SortMode = DataGridViewColumnSortMode.NotSortable
                    beneContryCol.Name = column.ColumnName
                    beneContryCol.HeaderText = column.ColumnName
                    beneContryCol.DataPropertyName = column.ColumnName
                    dgvPreview.Columns.Add(beneContryCol)
                ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(GCMSPlusISOFormat.OutputFormatString) And column.ColumnName.ToUpper.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                    Dim beneContryCol As New DataGridViewEditableComboBoxColumn
                    beneContryCol.ReadOnly = False
                    beneContryCol.SortMode = DataGridViewColumnSortMode.NotSortable
                    beneContryCol.Name = column.ColumnName
                    beneContryCol.HeaderText = column.ColumnName
                    beneContryCol.DataPropertyName = column.ColumnName
                    dgvPreview.Columns.Add(beneContryCol)
                ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(CMSSFormat.OutputFormatString) And column.ColumnName.ToUpper.ToUpper.Equals("BENEFICIARY COUNTRY") Then
                    Dim beneContryCol As New DataGridViewEditableComboBoxColumn
                    beneContryCol.ReadOnly = False
                    beneContryCol.SortMode = DataGridViewColumnSortMode.NotSortable
                    beneContryCol.Name = column.ColumnName
                    beneContryCol.HeaderText = column.ColumnName
                    beneContryCol.DataPropertyName = column.ColumnName
                    dgvPreview.Columns.Add(beneContryCol)
                Else
                    If HelperModule.IsNothingOrEmptyString(_objPreview.TblBankFields(column.ColumnName).DefaultValue) Then
                        Dim tbColumn As New DataGridViewTextBoxColumn
                        tbColumn.ReadOnly = False
                        tbColumn.SortMode = DataGridViewColumnSortMode.NotSortable

                        tbColumn.Name = column.ColumnName
                        tbColumn.HeaderText = column.ColumnName
                        tbColumn.DataPropertyName = column.ColumnName
                        dgvPreview.Columns.Add(tbColumn)
                    Else
                        Dim cbColumn As New DataGridViewEditableComboBoxColumn
                        cbColumn.ReadOnly = False
                        cbColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                        cbColumn.Name = column.ColumnName
                        cbColumn.HeaderText = column.ColumnName
                        cbColumn.DataPropertyName = column.ColumnName
                        dgvPreview.Columns.Add(cbColumn)


                    End If

                End If
            Else
                ' Columns not listed in EditableSettings are shown read-only.
                Dim tbColumn As New DataGridViewTextBoxColumn
                tbColumn.ReadOnly = True
                tbColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                tbColumn.Name = column.ColumnName
                tbColumn.HeaderText = column.ColumnName
                tbColumn.DataPropertyName = column.ColumnName
                dgvPreview.Columns.Add(tbColumn)
            End If
        Next
        ' MapBankFields is walked in order and matched to grid columns by position from iOffset. A
        ' Detail of "No", in any case, hides that column. The order must therefore match the
        ' table's column order.
        For Each mbf As MapBankField In _objDataModel.MapBankFields
            If mbf.Detail.ToUpper = "No".ToUpper Then
                dgvPreview.Columns(iOffset).Visible = False
            End If
            iOffset += 1
        Next
        ' For MTSFormat with more than 117 columns, the three helper columns are hidden.
        If _objMasterTemplateList.OutputFormat = MTSFormat.OutputFormatString AndAlso dgvPreview.ColumnCount > 117 Then
            If dgvPreview.Columns("IsConsolidated").Index >= 0 Then
                dgvPreview.Columns("IsConsolidated").Visible = False
            End If
            If dgvPreview.Columns("P_rec_no").Index >= 0 Then
                dgvPreview.Columns("P_rec_no").Visible = False
            End If
            If dgvPreview.Columns("P_grp_no").Index >= 0 Then
                dgvPreview.Columns("P_grp_no").Visible = False
            End If
        End If
        ' For GCP, the format's Header text is shown in the header label.
        If _objMasterTemplateList.OutputFormat = GCPFormat.OutputFormatString Then
            labelValueHeader.Text = _objPreview.Header
        End If
        ' EPS right-aligns four fixed columns, which must exist when this format is shown.
        If _objMasterTemplateList.OutputFormat = EPSFormat.OutputFormatString Then
            dgvPreview.Columns("ACNO").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvPreview.Columns("Transaction Code").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvPreview.Columns("Amount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvPreview.Columns("WHT").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        ' These formats carry helper columns. Each is hidden only when present, checked by index
        ' or by Contains.
        If _objMasterTemplateList.OutputFormat.ToString.Equals(MYGIROReconciliation.OutputFormatString) Then
            If Not dgvPreview.Columns("File Name").Index < 0 Then dgvPreview.Columns("File Name").Visible = False
        ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(MYGIROEmail.OutputFormatString) Then
            If dgvPreview.Columns.Contains("ROW_INDEX") Then dgvPreview.Columns("ROW_INDEX").Visible = False
            If dgvPreview.Columns.Contains("GROUP_INDEX") Then dgvPreview.Columns("GROUP_INDEX").Visible = False
            If dgvPreview.Columns.Contains("ROW_NO") Then dgvPreview.Columns("ROW_NO").Visible = False
        ElseIf _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Then
            If dgvPreview.Columns.Contains("GROUP_INDEX") Then dgvPreview.Columns("GROUP_INDEX").Visible = False
            If dgvPreview.Columns.Contains("ROW_NO") Then dgvPreview.Columns("ROW_NO").Visible = False
            If dgvPreview.Columns.Contains("TOTAL_NET_AMOUNT") Then dgvPreview.Columns("TOTAL_NET_AMOUNT").Visible = False
        End If
        dgvPreview.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Offers to truncate over-length data. Nothing happens unless an error text contains "maximum
    ''' length". For G3 formats with a Contact error, a second warning must be confirmed before
    ''' TrimData runs; No or Cancel leaves the data unchanged.
    ''' </summary>
    Public Sub AutoTrimData()
        If _objPreview.ValidationErrorExists("maximum length") Then
            Dim msg As String = "There are still Customer Data greater than Max Length in Master Template." & vbCrLf & _
                "Do you want the system to truncate the data on your behalf or, " & vbCrLf & _
                "you want to modify the data manually* ?" & vbCrLf & vbCrLf & _
                vbTab & "'Yes', Data will be truncated by the system." & vbCrLf & _
                vbTab & "'No',  Modify data manually*." & vbCrLf & vbCrLf & _
                "* If the particular field is set to 'editable'."
            If MessageBox.Show(msg, "Convert Common Transaction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Select Case _objMasterTemplateList.OutputFormat
                    Case G3BulkFormat.OutputFormatString, G3RealtimeFormat.OutputFormatString
                        If _objPreview.ValidationErrorColumnExists("Contact") Then
                            If MessageBox.Show("Email addresses mapped to 'Contact' field also exceeded the maximum length. System will truncate all email addresses starting from the one which acrosses the maximum length. Please click 'OK' to confirm or 'Cancel' to stop the process.", "Convert Common Transaction", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
                                Exit Sub
                            Else
                                _objPreview.TrimData()
                            End If
                        Else
                            _objPreview.TrimData()
                        End If
                    Case Else
                        _objPreview.TrimData()
                End Select

            Else
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the choices for a combo cell, or Nothing when there are none. For MalaysiaGIRO it
    ''' first loads SEGMENT CODE or RECIPIENT REFERENCE lists into the bank field's DefaultValue.
    ''' Those are then split on commas. Beneficiary-country columns of GCMSPlus, GCMSPlusISO and
    ''' CMSS are reloaded and split on "|". Example: "A,B,C" gives three items.
    ''' </summary>
    Private Function getBankFieldDefaultValues(ByVal colName As String) As String()
        ' The MapBankField is changed in place. A loaded DefaultValue stays on it and is seen by
        ' later reads of TblBankFields.
        Dim mbf As MapBankField = _objPreview.TblBankFields(colName)
        If _objMasterTemplateList.OutputFormat.Equals(MalaysiaGIROFormat.OutputFormatString) And colName.ToUpper.Equals("SEGMENT CODE") Then
            mbf.DefaultValue = ReadGIROSegCode()
        ElseIf _objMasterTemplateList.OutputFormat.Equals(MalaysiaGIROFormat.OutputFormatString) And colName.ToUpper.Equals("RECIPIENT REFERENCE") Then
            mbf.DefaultValue = ReadGIROPaymentDesc()
        End If
        If _objMasterTemplateList.OutputFormat.Equals(GCMSPlusFormat.OutputFormatString) And colName.ToUpper.Equals("BENE COUNTRY") Then
            mbf.DefaultValue = ReadBeneCountry()
            If IsNothingOrEmptyString(mbf.DefaultValue) Then
                Return Nothing
            Else
                Return mbf.DefaultValue.Split("|"c)
            End If
        ElseIf _objMasterTemplateList.OutputFormat.Equals(GCMSPlusISOFormat.OutputFormatString) And colName.ToUpper.Equals("BENEFICIARY COUNTRY") Then
            mbf.DefaultValue = ReadBeneCountry()
            If IsNothingOrEmptyString(mbf.DefaultValue) Then
                Return Nothing
            Else
                Return mbf.DefaultValue.Split("|"c)
            End If
        ElseIf _objMasterTemplateList.OutputFormat.Equals(CMSSFormat.OutputFormatString) And colName.ToUpper.Equals("BENEFICIARY COUNTRY") Then
            mbf.DefaultValue = ReadBeneCountry()
            If IsNothingOrEmptyString(mbf.DefaultValue) Then
                Return Nothing
            Else
                Return mbf.DefaultValue.Split("|"c)
            End If
        Else
            If IsNothingOrEmptyString(mbf.DefaultValue) Then
                Return Nothing
            Else
                Return mbf.DefaultValue.Split(","c)
            End If
        End If
    End Function

    ''' <summary>
    ''' Colours a cell when its row has errors. The errored cell is matched by ColumnOrdinalNo - 1
    ''' and becomes Lime; the row's other cells become LightCyan unless an earlier error already
    ''' made them Lime. Example: RecordNo 3 with ordinal 5 colours row index 2, column index 4.
    ''' </summary>
    Private Sub dgvPreview_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvPreview.CellFormatting
        If _errorList.ContainsKey(e.RowIndex + 1) Then
            For Each err As FileFormatError In _errorList(e.RowIndex + 1)
                If e.ColumnIndex = err.ColumnOrdinalNo - 1 Then
                    e.CellStyle.BackColor = Color.Lime
                Else
                    If Not (e.CellStyle.BackColor = Color.Lime) Then
                        e.CellStyle.BackColor = Color.LightCyan
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Combo cells get the Lime error colour again while painting. Header cells (index -1) and rows
    ''' with no errors are skipped.
    ''' </summary>
    Private Sub dgvPreview_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvPreview.CellPainting
        If e.ColumnIndex = -1 Or e.RowIndex = -1 Then
            Exit Sub
        End If
        If Not dgvPreview(e.ColumnIndex, e.RowIndex).GetType Is GetType(DataGridViewComboCell) Then Exit Sub
        If Not _errorList.ContainsKey(e.RowIndex + 1) Then Exit Sub
        For Each err As FileFormatError In _errorList(e.RowIndex + 1)
            If e.ColumnIndex = err.ColumnOrdinalNo - 1 Then
                e.CellStyle.BackColor = Color.Lime
            End If
        Next err
    End Sub

    Private Sub dgvPreview_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgvPreview.RowPostPaint
        Dim PDIndicator As String = ""
        Dim WindicatorString As String = ""
        Dim IDIndicator As String = ""
        If _objMasterTemplateList.OutputFormat = iFTS2MultiLineFormat.OutputFormatString Then
            ' The model is tried as the text-file template first. An InvalidCastException falls
            ' back to the Excel template, and both expose the same indicator properties.
            Try
                Dim mCDT As CommonTemplateTextDetail = _objDataModel
                PDIndicator = mCDT.PIndicator
                WindicatorString = mCDT.WIndicator
                IDIndicator = mCDT.IIndicator
            Catch ice As InvalidCastException
                Dim mCDE As CommonTemplateExcelDetail = _objDataModel
                PDIndicator = mCDE.PIndicator
                WindicatorString = mCDE.WIndicator
                IDIndicator = mCDE.IIndicator
            End Try
            ' Only the first matching test in this order applies. A row with "P" in column 1 shows
            ' "P", even if column 14 holds "W".
            If "P".Equals(dgvPreview(1, e.RowIndex).Value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                e.Graphics.DrawString("P", dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 40, e.RowBounds.Location.Y + 4)
            ElseIf "W".Equals(dgvPreview(14, e.RowIndex).Value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                e.Graphics.DrawString("W", dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 40, e.RowBounds.Location.Y + 4)
            ElseIf "I".Equals(dgvPreview(41, e.RowIndex).Value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                e.Graphics.DrawString("I", dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 40, e.RowBounds.Location.Y + 4)
            Else
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
            End If
        ElseIf _objMasterTemplateList.OutputFormat = OMAKASEFormat.OutputFormatString Then
            Try
                Dim mCDT As CommonTemplateTextDetail = _objDataModel
                PDIndicator = mCDT.PIndicator
                IDIndicator = mCDT.IIndicator
            Catch ice As InvalidCastException
                Dim mCDE As CommonTemplateExcelDetail = _objDataModel
                PDIndicator = mCDE.PIndicator
                IDIndicator = mCDE.IIndicator
            End Try
            If "P".Equals(dgvPreview(13, e.RowIndex).Value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                e.Graphics.DrawString("P", dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 40, e.RowBounds.Location.Y + 4)
            ElseIf "I".Equals(dgvPreview(43, e.RowIndex).Value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                e.Graphics.DrawString("I", dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 40, e.RowBounds.Location.Y + 4)
            Else
                e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)

            End If
        Else
            e.Graphics.DrawString((e.RowIndex + 1).ToString, dgvPreview.Font, Brushes.Black, e.RowBounds.X + 20, e.RowBounds.Location.Y + 4)
        End If
    End Sub

    ''' <summary>
    ''' When a combo cell starts editing, its list is filled from the column's bank field defaults.
    ''' The remembered value is then reselected from that list, ignoring case, so a differently
    ''' cased value still matches its item.
    ''' </summary>
    Private Sub dgvPreview_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvPreview.EditingControlShowing
        If Not e.Control.GetType Is GetType(DataGridViewComboEditingControl) Then Exit Sub
        Dim comboEditingControl As DataGridViewComboEditingControl = CType(e.Control, DataGridViewComboEditingControl)
        comboEditingControl.AddItems(getBankFieldDefaultValues(dgvPreview.Columns(dgvPreview.CurrentCell.ColumnIndex).Name), True)
        If Not comboEditingControl.SelectedItemPersistent Is Nothing Then
            For Each val As String In comboEditingControl.Items
                If val.ToString.Equals(comboEditingControl.SelectedItemPersistent.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                    comboEditingControl.SelectedItem = val
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any validation error is on the "Consolidate Field" column;
    ''' btnConsolidate_Click uses it to block consolidation.
    ''' </summary>
    Private Function CheckConsoFieldError() As Boolean
        Dim TargetString As Object = "Consolidate Field"
        For Each err As FileFormatError In _objPreview.ValidationErrors
            If err.ColumnName.Equals(TargetString) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Shows the validation errors report with the output format, the row count and the error count
    ''' as parameters. With no errors it shows a message instead.
    ''' </summary>
    Private Sub btnPrintError_Click(sender As Object, e As EventArgs) Handles btnPrintError.Click
        If _objPreview.ValidationErrors.Count > 0 Then
            frmReportViewer.FileFormatErrorBindingSource.DataSource = _objPreview.ValidationErrors
            Dim reportParameter1 As New Microsoft.Reporting.WinForms.ReportParameter("paraFileFormat", _objMasterTemplateList.OutputFormat)
            Dim reportParameter2 As New Microsoft.Reporting.WinForms.ReportParameter("paraTotalRec", _objPreview.PreviewDataTable.Rows.Count)
            Dim reportParameter3 As New Microsoft.Reporting.WinForms.ReportParameter("paraTotalErr", _objPreview.ValidationErrors.Count)
            frmReportViewer.ReportViewer1.LocalReport.SetParameters(New Microsoft.Reporting.WinForms.ReportParameter() {reportParameter1, reportParameter2, reportParameter3})
            frmReportViewer.ReportViewer1.RefreshReport()
            frmReportViewer.Show()
        Else
            MessageBox.Show("No record found!", "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Builds the iFTS transaction report from the preview table, only when it has rows and no
    ''' validation errors exist. The second constructor argument tells it whether the output format
    ''' is iFTS2MultiLine, compared case-insensitively.
    ''' </summary>
    Private Sub btnPrintIFTS2Report_Click(sender As Object, e As EventArgs) Handles btnPrintIFTS2Report.Click
        Dim dtbPrintIFTS2 = _objPreview.PreviewDataTable

        If _objPreview.ValidationErrors.Count > 0 Then
            MessageBox.Show("Report cannot be displayed if the validation errors exist on Preview.", "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            If dtbPrintIFTS2.Rows.Count > 0 Then
                Dim objiFTSReport = New iFTSTransactionList(dtbPrintIFTS2, _objMasterTemplateList.OutputFormat.Equals(iFTS2MultiLineFormat.OutputFormatString, StringComparison.InvariantCultureIgnoreCase))
                With frmReportViewer.ReportViewer1
                    ' frmReportViewer's viewer is shared with the error report. Reset clears its
                    ' previous report before the embedded definition and data source are set.
                    .Reset()
                    .LocalReport.ReportEmbeddedResource = "ZALVALIX.Magic.UI.iFTS2ReportDocument.rdlc"
                    Dim iFTS2ReportDatasource = New Microsoft.Reporting.WinForms.ReportDataSource
                    .LocalReport.DataSources.Clear()
                    iFTS2ReportDatasource.Name = "ZALVALIX_Magic_UI_iFTSTransaction"
                    iFTS2ReportDatasource.Value = objiFTSReport.GenerateIFTSTransactionList
                    .LocalReport.DataSources.Add(iFTS2ReportDatasource)

                    Dim reportParameter1 = New Microsoft.Reporting.WinForms.ReportParameter("totalPaymentRecParam", objiFTSReport.TotalPaymentRec)
                    Dim reportParameter2 = New Microsoft.Reporting.WinForms.ReportParameter("totalInvoiceRecParam", objiFTSReport.TotalInvoiceRec)
                    Dim reportParameter3 = New Microsoft.Reporting.WinForms.ReportParameter("totalWHTRecParam", objiFTSReport.TotalWHTRec)
                    .LocalReport.SetParameters(New Microsoft.Reporting.WinForms.ReportParameter() {reportParameter1, reportParameter2, reportParameter3})
                    .RefreshReport()
                End With
                frmReportViewer.Show()
            Else
                MessageBox.Show("No record found!", "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch mex As MagicException
            MessageBox.Show(mex.Message.ToString, "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears every validation error and rebuilds the grid. Callers use it after rows were inserted
    ''' or amounts replaced, when the old record numbers no longer point at the right rows.
    ''' </summary>
    Public Sub ResetGridDisplay()
        _objPreview.ValidationErrors.Clear()
        PrepareGridForDisplay()
    End Sub

    ''' <summary>
    ''' For a non-empty cell outside the Select column, shows its current length and the bank
    ''' field's DataLength as the maximum. The maximum box keeps its old text when DataLength has no
    ''' value.
    ''' </summary>
    Private Sub dgvPreview_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvPreview.CellBeginEdit
        If Not IsNothingOrEmptyString(dgvPreview.CurrentCell.Value) And dgvPreview.CurrentCell.OwningColumn.Name <> "Select" Then
            lblNumChar.Visible = True
            lblMaxLen.Visible = True
            txtNumChar.Visible = True
            txtMaxLen.Visible = True
            Dim str As String
            str = dgvPreview.CurrentCell.Value.ToString
            txtNumChar.Text = str.Length.ToString
            If Not IsNothingOrEmptyString(_objPreview.TblBankFields(dgvPreview.CurrentCell.OwningColumn.Name).DataLength.Value) Then
                txtMaxLen.Text = _objPreview.TblBankFields(dgvPreview.CurrentCell.OwningColumn.Name).DataLength.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking a read-only cell hides the length display set up when a cell starts editing.
    ''' </summary>
    Private Sub dgvPreview_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPreview.CellClick
        If dgvPreview.CurrentCell.ReadOnly Then
            lblNumChar.Visible = False
            lblMaxLen.Visible = False
            txtNumChar.Visible = False
            txtMaxLen.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' After each data-binding pass, every Select box is ticked for the four check-box format
    ''' cases. All rows are therefore kept unless the user unticks them after the latest rebind.
    ''' </summary>
    Private Sub dgvPreview_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPreview.DataBindingComplete
        If _objMasterTemplateList.OutputFormat.ToString.Equals(IndiaNACHFormat.OutputFormatString) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(GCPInvoiceFormat.OutputFormatString) And GCP_INV_COUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseFundsTransferInvFormat.OutputFormatString) Or
            _objMasterTemplateList.OutputFormat.ToString.Equals(OmakaseCheque2.OutputFormatString) Then
            For i As Integer = 0 To dgvPreview.Rows.Count - 1
                dgvPreview.Rows(i).Cells("Select").Value = True
            Next
        End If
    End Sub
End Class
