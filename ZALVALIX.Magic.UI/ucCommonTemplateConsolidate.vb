' A user control that lets the user pick group-by and reference fields and then consolidates the
' records held by a preview file-format object. ConsolidateData must run first: it stores the
' preview and the normalised output format, labels the sum-up controls for that format, fills both
' combo columns from the preview's field lists and seeds the group-by grid. The Consolidate button
' then runs DoConsolidate, which turns the grid rows and option controls into lists and flags on
' the preview and calls GenerateConsolidatedData. While that call runs, list-change events on the
' preview form's binding source are switched off, and the preview grid is refreshed afterwards.
Imports ZALVALIX.Magic.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.Magic.UI.ucCommonTemplateSelection
Imports System.Resources
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.GCMS_MT

Public Class ucCommonTemplateConsolidate

    ''' <summary>
    ''' Preview object being consolidated; assigned only in ConsolidateData and then read and
    ''' updated by DoConsolidate.
    ''' </summary>
    Dim _preview As BaseFileFormat
    ''' <summary>
    ''' Shared by all instances; reads message text from the resources of the assembly that contains
    ''' ZALVALIXExceptionManager, used here for the delete confirmation prompt.
    ''' </summary>
    Private Shared MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)


    ''' <summary>
    ''' Single "Fields" column table bound as the list source of the group-by combo column; rebuilt
    ''' on every ConsolidateData call.
    ''' </summary>
    Private _groupByFields As DataTable
    ''' <summary>
    ''' Same shape as _groupByFields, but feeds the reference combo column from the preview's
    ''' ReferenceFields.
    ''' </summary>
    Private _referenceFields As DataTable
    ''' <summary>
    ''' Trimmed, upper-cased output format, so comparisons against the upper-case literals below
    ''' ignore case and surrounding spaces.
    ''' </summary>
    Private _outputFormatString As String
    ''' <summary>
    ''' Consolidation uses the sum-up checkbox state as it stands; for MYGIROEMAIL the box is
    ''' cleared and disabled only afterwards, so later runs in the same session sum nothing.
    ''' </summary>
    Private Sub btnConsolidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsolidate.Click
        Dim IsConsolidate As Boolean

        IsConsolidate = DoConsolidate()

        If _outputFormatString = "MYGIROEMAIL" Then
            Me.chkSumUpRemittanceAmount.Checked = False
            Me.chkSumUpRemittanceAmount.Enabled = False
        End If

        ' For these formats, event raising is turned back on and the bindings are reset a second
        ' time. This also happens when DoConsolidate left early because the preview form was
        ' hidden.
        If _outputFormatString = "INDIANACH" Or _outputFormatString = "GCP_INV" Or _outputFormatString = "OMAFUNDSTRANSFERINV" Or _
            _outputFormatString = "OMACHEQUE2" Then
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = True
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.ResetBindings(False)
        End If

    End Sub
    ''' <summary>
    ''' Prepares the control for one template and preview. Labels and the checkbox default depend on
    ''' the format, and the group-by grid is seeded only if it holds no entered rows yet.
    ''' </summary>
    Public Function ConsolidateData(ByVal _objMasterTemplateList As ZALVALIX.MAGIC.MasterTemplate.MasterTemplateList, ByVal _objDataModel As ZALVALIX.MAGIC.CommonTemplate.ICommonTemplate, ByVal _objPreview As BaseFileFormat) As Boolean
        _preview = _objPreview
        ' Reset to "+" on every setup, matching the positive radio button that Load selects.
        _preview.PaymentOption = "+"

        _outputFormatString = _objMasterTemplateList.OutputFormat.Trim.ToUpper
        Select Case _objMasterTemplateList.OutputFormat.Trim.ToUpper
            Case "IRTMSCI", "IRTMSGC", "IRTMSGD", "IRTMSRM"
                AdviceRecordGroupBox.Text = "Transaction Record"
                chkSumUpRemittanceAmount.Text = "Sum up Remittance Amount"
                AdviceRecordGroupBox.Visible = True

            Case "OIRTMSCI", "OIRTMSGC", "OIRTMSGD", "OIRTMSRM"
                AdviceRecordGroupBox.Text = "Transaction Record"
                chkSumUpRemittanceAmount.Text = "Sum up Remittance Amount"
                AdviceRecordGroupBox.Visible = True

            Case "MTS"
                AdviceRecordGroupBox.Text = "Payment Record"
                chkSumUpRemittanceAmount.Text = "Sum up Gross Amount"
                AdviceRecordGroupBox.Visible = True
            ' Summing is on by default here, but a preview that already carries a group-by list
            ' gets the box unchecked and disabled. A Nothing list compares equal to "" in VB, so
            ' it leaves the box enabled.
            Case "MYGIROEMAIL"
                AdviceRecordGroupBox.Text = "Payment Record"
                chkSumUpRemittanceAmount.Text = "Sum up Payment Amount"
                chkSumUpRemittanceAmount.Checked = True
                AdviceRecordGroupBox.Visible = True
                If _objPreview.groupbyFieldList <> "" Then
                    chkSumUpRemittanceAmount.Checked = False
                    chkSumUpRemittanceAmount.Enabled = False
                End If
            Case "G3BULK", "G3REALTIME"
                AdviceRecordGroupBox.Text = "Transaction Record"
                chkSumUpRemittanceAmount.Text = "Sum up Amount"
                chkSumUpRemittanceAmount.Checked = True
                AdviceRecordGroupBox.Visible = True
            Case "GCP_INV"
                AdviceRecordGroupBox.Text = "Transaction Record"
                chkSumUpRemittanceAmount.Text = "Sum up Amount"
                chkSumUpRemittanceAmount.Checked = False
                AdviceRecordGroupBox.Visible = True
            ' Besides the record labels, this format relabels the payment option box and its two
            ' radio buttons as amount options.
            Case "INDIANACH"
                AdviceRecordGroupBox.Text = "Transaction Record"
                chkSumUpRemittanceAmount.Text = "Sum up Amount"
                chkSumUpRemittanceAmount.Checked = True
                AdviceRecordGroupBox.Visible = True

                groupBoxPaymentOptions.Text = "Amount Option"
                rdoNegativePaymentOption.Text = "-ve as Amount Option"
                rdoPositivePaymentOption.Text = "+ve as Amount Option"
            Case "CWS2", "CWS2B2"
                AdviceRecordGroupBox.Text = "Check Record"
                chkSumUpRemittanceAmount.Text = "Sum up Check Amount"
                chkSumUpRemittanceAmount.Checked = True
                AdviceRecordGroupBox.Visible = True
            ' Other formats only hide the group box; the checkbox keeps whatever state it had.
            Case Else
                AdviceRecordGroupBox.Visible = False
        End Select

        ' Each field name becomes one row, so the combo lists the names in the order the preview
        ' supplies them.
        _groupByFields = New DataTable
        _groupByFields.Columns.Add("Fields", GetType(String))
        For Each fldName As String In _preview.GroupByFields
            _groupByFields.Rows.Add(fldName)
        Next
        dgvGroupByCellFieldCombo.DataSource = _groupByFields
        dgvGroupByCellFieldCombo.DisplayMember = "Fields"
        dgvGroupByCellFieldCombo.ValueMember = "Fields"

        _referenceFields = New DataTable
        _referenceFields.Columns.Add("Fields", GetType(String))
        For Each fldName As String In _preview.ReferenceFields
            _referenceFields.Rows.Add(fldName)
        Next
        dgvReferenceCellFieldCombo.DataSource = _referenceFields
        dgvReferenceCellFieldCombo.DisplayMember = "Fields"
        dgvReferenceCellFieldCombo.ValueMember = "Fields"

        ' Only 'Processing of Colum for Group By And Reference'
        Select Case _objMasterTemplateList.OutputFormat.Trim.ToUpper
            ' Only these formats get a default group-by row; any other format leaves the grid as
            ' it is.
            Case "GCMS", "GCMSPLUS", "GCMSPLUSISO", "CMSS", "IRTMSCI", "IRTMSGC", "IRTMSGD", "IRTMSRM",
                "OIRTMSCI", "OIRTMSGC", "OIRTMSGD", "OIRTMSRM",
                "MTS", "MALAYSIA GIRO", "CWS", "EPS", "IFTS", "VPS", "MR.OMAKASE INDIA II", "BACHO", "CARROTINVOICE", "OMAFUNDSTRANSFER",
                "OMACUSTOMDUTY", "GCP", "MYGIROEMAIL", "MYGIRORECONCILIATION", "G3BULK", "G3REALTIME", "OMAFUNDSTRANSFERINV", "CWS2", "CWS2B2", "GCP_INV", "INDIANACH"
                ' A count of 1 is treated as no entered rows, consistent with DoConsolidate
                ' ignoring the last grid row, so rows the user already has are never duplicated.
                If Me.dgvGroupBy.Rows.Count = 1 Then
                    '20100420 Modify Begin
                    Dim newGroupByRowValue() As String = {"X", "Consolidate Field"}
                    Try
                        If _objMasterTemplateList.OutputFormat.Trim.ToUpper = "MYGIROEMAIL" Then
                            If _objPreview.groupbyFieldList Is Nothing OrElse _objPreview.groupbyFieldList.ToString().Trim = "" Then
                                Me.dgvGroupBy.Rows.Add(newGroupByRowValue)
                            Else
                                ' Example: "'Payer Name','Account No'" splits on commas into two
                                ' items, and stripping the quotes and trimming gives the rows
                                ' "Payer Name" and "Account No". A comma inside a name would split
                                ' that name.
                                Dim groupByFieldList() As String = _objPreview.groupbyFieldList.ToString().Split(",")
                                For groupNo As Integer = 0 To groupByFieldList.Length - 1
                                    Dim newGroupByFieldList() As String = {"X", groupByFieldList(groupNo).Replace("'", "").Trim()}
                                    Me.dgvGroupBy.Rows.Add(newGroupByFieldList)
                                Next
                            End If
                        ElseIf _objMasterTemplateList.OutputFormat.Trim.ToUpper = "OMAFUNDSTRANSFERINV" Then
                            ' Besides an empty list, a list holding only 'Group Sequence No' also
                            ' falls back to the single default row.
                            If _objPreview.groupbyFieldList Is Nothing OrElse _objPreview.groupbyFieldList.ToString().Trim = "" OrElse _objPreview.groupbyFieldList.ToString().Trim = "'Group Sequence No'" Then
                                Me.dgvGroupBy.Rows.Add(newGroupByRowValue)
                            Else
                                Dim groupByFieldList() As String = _objPreview.groupbyFieldList.ToString().Split(",")
                                For groupNo As Integer = 0 To groupByFieldList.Length - 1
                                    Dim newGroupByFieldList() As String = {"X", groupByFieldList(groupNo).Replace("'", "").Trim()}
                                    Me.dgvGroupBy.Rows.Add(newGroupByFieldList)
                                Next
                            End If
                        Else
                            Me.dgvGroupBy.Rows.Add(newGroupByRowValue)
                        End If

                    Catch ex As Exception
                        ' Any failure while adding the rows is replaced by this compatibility
                        ' message, and the original exception's text is not included.
                        Throw New Exception("Error on Mapping(CopyMapping) : " & vbCrLf & "Common Template or Master Template used is not compatible with this version. Please check the followings:" & vbCrLf & "1.) Ensure the program version is later than 3.13." & vbCrLf & "2.) Ensure the 'Consolidate Field' field is defined in master template." & vbCrLf & "3.) Ensure the'Consolidate Field' is listed at the end of bank fields list in Common template mapping.")
                    End Try

                    '20100420 Modify End
                End If
                ' Only 'Processing of Colum for Group By And Reference'

            Case Else
        End Select

    End Function
    ''' <summary>
    ''' Returns without setting a result, so the caller always gets False; the preview is changed
    ''' only when the preview form is visible.
    ''' </summary>
    Private Function DoConsolidate() As Boolean


        Dim _groupBy As List(Of String) = New List(Of String)
        Dim _group_Reference As List(Of String) = New List(Of String)
        Dim _group_ReferenceForRef As List(Of String) = New List(Of String)
        If Not frmPreview.Visible Then
            Exit Function
        End If

        Try

            Cursor = Cursors.WaitCursor

            ' For GCP, "Group Sequence Number" is always the first grouping key, ahead of any
            ' user-chosen fields.
            If _outputFormatString = "GCP" Then
                Dim newGroupByRowValue() As String = {"X", "Group Sequence Number"}
                _groupBy.Add(newGroupByRowValue(1))
            End If

            ' Stops at RowCount - 2 to skip the grid's last row. Rows with an empty field cell are
            ' skipped, and the order of the rows becomes the grouping order.
            For idxGroupRowCount As Integer = 0 To Me.dgvGroupBy.RowCount - 2
                '20100512
                If Not Me.dgvGroupBy.Item(1, idxGroupRowCount).Value Is Nothing Then
                    _groupBy.Add(Me.dgvGroupBy.Item(1, idxGroupRowCount).Value.ToString())
                End If
                '20100512
            Next
            ' Both lists gain an entry together or not at all, so they stay index-aligned.
            ' Example: rows ("Pre","Ref1") and (empty,"Ref2") give references {Ref1, Ref2} and
            ' paired values {"Pre", ""}. A row with column 2 empty is dropped whole.
            For idxRownCount As Integer = 0 To Me.dgvReferenceFields.RowCount - 2
                If Not Me.dgvReferenceFields.Item(2, idxRownCount).Value Is Nothing Then
                    If Me.dgvReferenceFields.Item(1, idxRownCount).Value Is Nothing Then
                        _group_ReferenceForRef.Add("")
                    Else
                        _group_ReferenceForRef.Add(Me.dgvReferenceFields.Item(1, idxRownCount).Value.ToString())
                    End If
                    _group_Reference.Add(Me.dgvReferenceFields.Item(2, idxRownCount).Value.ToString())
                End If
            Next
            ' Options are copied onto the preview before generation, because
            ' GenerateConsolidatedData is the step that consumes them.
            _preview.IsNegativePaymentOption = rdoNegativePaymentOption.Checked
            _preview.IsPositivePaymentOption = rdoPositivePaymentOption.Checked
            _preview.IsCheckedSumAmount = Me.chkSumUpRemittanceAmount.Checked

            ' Events are suspended so the bound grid is not notified of every change during
            ' regeneration. The Finally block turns them back on and issues a single reset even if
            ' generation throws.
            frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = False
            Try
                _preview.GenerateConsolidatedData(_groupBy, _group_Reference, _group_ReferenceForRef)
            Finally
                frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.RaiseListChangedEvents = True
                frmPreview.UcCommonTemplatePreview1._previewDataBindingSource.ResetBindings(False)
            End Try

            ' The grid is re-prepared and the consolidated record count shown only when generation
            ' succeeded.
            frmPreview.UcCommonTemplatePreview1.PrepareGridForDisplay()
            frmPreview.UcCommonTemplatePreview1.labelValueConsolidatedRecords.Text = _preview.ConsolidatedRecords
            frmPreview.Show()

        Catch ex As Exception
            ' Errors are logged and shown here rather than rethrown, so the button handler still
            ' runs its format-specific steps.
            ZALVALIXExceptionManager.LogAndShowError("Error on consolidating data", ex.Message)
        Finally
            ' The wait cursor is reset whether or not consolidation succeeded.
            Cursor = Cursors.Default
        End Try

        ' Runs after the Try whether or not consolidation succeeded: "+" when the positive radio
        ' button is checked, otherwise "-".
        _preview.PaymentOption = IIf(rdoPositivePaymentOption.Checked = True, "+", "-")
    End Function

    ''' <summary>
    ''' Acts only on column 0 of a real row (the header row has index -1). Rows whose delete cell
    ''' has no value, such as the blank last row, are ignored. The prompt shows the row number
    ''' counted from 1 and defaults to No.
    ''' </summary>
    Private Sub dgvGroupBy_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvGroupBy.CellContentClick
        Try
            If ((e.RowIndex <> -1) And (e.ColumnIndex = 0)) Then

                If Me.dgvGroupBy.Rows(e.RowIndex).Cells("dgvGroupByCellDeleteBtn").Value Is Nothing Then

                Else
                    If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Field", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        dgvGroupBy.Rows.RemoveAt(e.RowIndex)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consolidate Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same delete flow as the group-by grid, applied to the reference grid's own delete column.
    ''' </summary>
    Private Sub dgvReferenceFields_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvReferenceFields.CellContentClick
        Try
            If ((e.RowIndex <> -1) And (e.ColumnIndex = 0)) Then

                If Me.dgvReferenceFields.Rows(e.RowIndex).Cells("dgvReferenceCellDeleteBtn").Value Is Nothing Then
                Else
                    If MessageBox.Show(String.Format(MsgReader.GetString("E10000045"), "Field", e.RowIndex + 1), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        dgvReferenceFields.Rows.RemoveAt(e.RowIndex)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Consolidate Transaction", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the group box and selects the positive option; ConsolidateData may show the box again
    ''' for formats that use it.
    ''' </summary>
    Private Sub ucCommonTemplateConsolidate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        AdviceRecordGroupBox.Visible = False

        rdoPositivePaymentOption.Checked = True
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Closes the frmConsolidate form that hosts the control, not just the control itself.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        frmConsolidate.Close()
    End Sub
End Class
