' A user control that lists Excel common-template files in two grids, a main list and a draft
' list, and sends the new, view, edit and duplicate buttons to the detail control on the container
' form. On load, each grid is bound to its own collection through a binding source.
' PopulateViewAndDraftGrids then reads every template file in the main and draft folders, decrypts
' and deserializes it, and puts it in a list by its IsDraft flag, not by the folder it came from.
' Main-list actions first check that the row's master template exists; draft actions do not. The
' file path is built from the selected row's template name.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Xml.XPath

Imports ZALVALIX.Magic.Common.ZALVALIXExceptionManager
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class ucCommonTemplateExcelView

    ''' <summary>
    ''' viewList holds the non-draft templates shown in dgvView, and draftList holds the drafts
    ''' shown in dgvDraft. PopulateViewAndDraftGrids clears and refills both.
    ''' </summary>
    Private viewList As New CommonTemplateExcelListCollection
    Private draftList As New CommonTemplateExcelListCollection
    ''' <summary>
    ''' Used only as the message-box caption for filter errors in FilterTemplates.
    ''' </summary>
    Private errMsgCaption As String = "Generate Common Transaction Template - Excel"

    ''' <summary>
    ''' Looks up user-facing error texts by code, such as E02000010, from the resources in the
    ''' assembly that holds ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

    Public ReadOnly Property CommonTemplateFile() As String
        Get
            ' The extension is appended after Path.Combine, so folder C:\T and name Payroll give
            ' C:\T\Payroll followed by the extension. dgvView.CurrentRow must not be Nothing.
            CommonTemplateFile = Path.Combine(ZALVALIX.MAGIC.CommonTemplate.CommonTemplateModule.CommonTemplateExcelFolder, dgvView.CurrentRow.Cells("dgvViewCommonTemplateText").Value.ToString()) & ZALVALIX.MAGIC.CommonTemplate.CommonTemplateModule.CommonTemplateFileExtension
        End Get
    End Property

    Public ReadOnly Property CommonTemplateFileDraft() As String
        Get
            ' Same as CommonTemplateFile, but it uses the draft folder and the selected dgvDraft
            ' row.
            CommonTemplateFileDraft = Path.Combine(ZALVALIX.MAGIC.CommonTemplate.CommonTemplateModule.CommonTemplateExcelDraftFolder, dgvDraft.CurrentRow.Cells("dgvDraftCommonTemplateText").Value.ToString()) & ZALVALIX.MAGIC.CommonTemplate.CommonTemplateModule.CommonTemplateFileExtension
        End Get
    End Property
    Public ReadOnly Property MasterTemplateName() As String
        Get
            ' MasterTemplateExists checks this value before any main-list view, edit or duplicate
            ' action opens the detail.
            MasterTemplateName = dgvView.CurrentRow.Cells("dgvViewOutputTemplateText").Value.ToString()
        End Get
    End Property
    Public ReadOnly Property MasterTemplateNameDraft() As String
        Get
            ' The draft grid keeps the master template name in a column with a different name from
            ' the main grid's column.
            MasterTemplateNameDraft = dgvDraft.CurrentRow.Cells("OutputTemplateDataGridViewTextBoxColumn1").Value.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Shows the detail control and starts it in add mode. btnNewDraft_Click does the same.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ContainerForm.ShowDetail()
        ContainerForm.UcCommonTemplateExcelDetail1.AddNew()
    End Sub
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        ' An empty grid and a missing current row both show E02000010. A missing master template
        ' shows E02000020, and the detail control is not shown. ShowDetail runs before
        ' ViewExisting, so the detail is displayed before it loads the file.
        If dgvView.RowCount = 0 Then
            LogAndShowError(MsgReader.GetString("E02000010"), "")
        Else
            If dgvView.CurrentRow.Index <> -1 Then
                If MasterTemplateExists(MasterTemplateName) Then
                    ContainerForm.ShowDetail()
                    ContainerForm.UcCommonTemplateExcelDetail1.ViewExisting(CommonTemplateFile)
                Else
                    LogAndShowError(MsgReader.GetString("E02000020"), "")
                End If
            Else
                LogAndShowError(MsgReader.GetString("E02000010"), "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same guards as btnView_Click, but opens the file with EditExisting.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If dgvView.RowCount = 0 Then
            LogAndShowError(MsgReader.GetString("E02000010"), "")
        Else
            If dgvView.CurrentRow.Index <> -1 Then
                If MasterTemplateExists(MasterTemplateName) Then
                    ContainerForm.ShowDetail()
                    ContainerForm.UcCommonTemplateExcelDetail1.EditExisting(CommonTemplateFile)
                Else
                    LogAndShowError(MsgReader.GetString("E02000020"), "")
                End If
            Else
                LogAndShowError(MsgReader.GetString("E02000010"), "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same guards as btnView_Click, but hands the file to DuplicateExisting.
    ''' </summary>
    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        If dgvView.RowCount = 0 Then
            LogAndShowError(MsgReader.GetString("E02000010"), "")
        Else
            If dgvView.CurrentRow.Index <> -1 Then
                If MasterTemplateExists(MasterTemplateName) Then
                    ContainerForm.ShowDetail()
                    ContainerForm.UcCommonTemplateExcelDetail1.DuplicateExisting(CommonTemplateFile)
                Else
                    LogAndShowError(MsgReader.GetString("E02000020"), "")
                End If
            Else
                LogAndShowError(MsgReader.GetString("E02000010"), "")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closes the whole container form, not just this control. btnCloseDraft_Click does the same.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ContainerForm.Close()
    End Sub

    Private Sub btnNewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewDraft.Click
        ContainerForm.ShowDetail()
        ContainerForm.UcCommonTemplateExcelDetail1.AddNew()
    End Sub
    ''' <summary>
    ''' Draft actions check only for a selected row and skip the master-template check.
    ''' </summary>
    Private Sub btnViewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDraft.Click
        If dgvDraft.RowCount = 0 Then
            LogAndShowError(MsgReader.GetString("E02000010"), "")
        Else
            If dgvDraft.CurrentRow.Index <> -1 Then
                ContainerForm.ShowDetail()
                ContainerForm.UcCommonTemplateExcelDetail1.ViewExisting(CommonTemplateFileDraft)
            Else
                LogAndShowError(MsgReader.GetString("E02000010"), "")
            End If
        End If
    End Sub

    Private Sub btnEditDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDraft.Click
        If dgvDraft.RowCount = 0 Then
            LogAndShowError(MsgReader.GetString("E02000010"), "")
        Else
            If dgvDraft.CurrentRow.Index <> -1 Then
                ContainerForm.ShowDetail()
                ContainerForm.UcCommonTemplateExcelDetail1.EditExisting(CommonTemplateFileDraft)
            Else
                LogAndShowError(MsgReader.GetString("E02000010"), "")
            End If
        End If
    End Sub

    Private Sub btnDuplicateDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicateDraft.Click
        If dgvDraft.RowCount = 0 Then
            LogAndShowError(MsgReader.GetString("E02000010"), "")
        Else
            If dgvDraft.CurrentRow.Index <> -1 Then
                ContainerForm.ShowDetail()
                ContainerForm.UcCommonTemplateExcelDetail1.DuplicateExisting(CommonTemplateFileDraft)
            Else
                LogAndShowError(MsgReader.GetString("E02000010"), "")
            End If
        End If
    End Sub

    Private Sub btnCloseDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseDraft.Click
        ContainerForm.Close()
    End Sub

    ''' <summary>
    ''' The grids are bound to the collections' DefaultView before the lists are filled.
    ''' PopulateViewAndDraftGrids then refreshes them through ResetBindings.
    ''' </summary>
    Private Sub ucCommonTemplateExcelView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bsViewListCollection.DataSource = viewList.DefaultView
        dgvView.DataSource = Me.bsViewListCollection
        bsDraftListCollection.DataSource = draftList.DefaultView
        dgvDraft.DataSource = Me.bsDraftListCollection
        PopulateViewAndDraftGrids()
    End Sub

    Sub PopulateViewAndDraftGrids()
        Dim commonTemplateExcelFile As String
        Dim commonTemplateExcelFiles As New List(Of String)
        Dim files(), filesDraft() As String

        ' One serializer is built once and reused for every file in the loop.
        Dim s As XmlSerializer = New XmlSerializer(GetType(CommonTemplateExcelList))

        Try

            '------- MA2009 - Templates created by express users wrongly shows in draft page
            Me.bsViewListCollection.RaiseListChangedEvents = False
            ' Clearing both lists first makes each call a full reload. The view binding source
            ' stays silent while the lists fill and refreshes once at the end.
            draftList.Clear()
            viewList.Clear()

            ' Both folders are created if they are missing, so Directory.GetFiles does not throw
            ' on a first run.
            If Not Directory.Exists(CommonTemplateExcelFolder) Then
                Directory.CreateDirectory(CommonTemplateExcelFolder)
            End If

            If Not Directory.Exists(CommonTemplateExcelDraftFolder) Then
                Directory.CreateDirectory(CommonTemplateExcelDraftFolder)
            End If

            files = Directory.GetFiles(CommonTemplateExcelFolder, "*" & CommonTemplateFileExtension)
            If files.Length > 0 Then
                commonTemplateExcelFiles.AddRange(files)
            End If

            '------- MA2009 - Templates created by express users wrongly shows in draft page
            If CommonTemplateExcelFolder.Trim().Equals(CommonTemplateExcelDraftFolder.Trim(), StringComparison.InvariantCultureIgnoreCase) Then
                ' When both folder settings name the same folder (compared trimmed and
                ' case-insensitive), the draft folder is not scanned. This stops each file from
                ' being read and listed twice. IsDraft still separates the two lists.
                filesDraft = Nothing
            Else
                filesDraft = Directory.GetFiles(CommonTemplateExcelDraftFolder, "*" & CommonTemplateFileExtension)
                If filesDraft.Length > 0 Then
                    commonTemplateExcelFiles.AddRange(filesDraft)
                End If
            End If

            For Each commonTemplateExcelFile In commonTemplateExcelFiles

                Dim tempSFileText As String
                ' Each file has its own Try. A file that cannot be read, decrypted or deserialized
                ' is skipped without a message, and the other files still load.
                Try
                    Dim xdoc As New XPathDocument(commonTemplateExcelFile)
                    Dim xnav As XPathNavigator = xdoc.CreateNavigator()
                    ' The encrypted payload is the text of the first ListValue element under the
                    ' MagicFileTemplate root.
                    Dim xnodeList As XPathNodeIterator = xnav.Select("/MagicFileTemplate/ListValue")
                    Dim templates As New CommonTemplateExcelList

                    xnodeList.MoveNext()
                    tempSFileText = xnodeList.Current.Value

                    ' The payload is decrypted with HelperModule.AESDecrypt into XML text. That
                    ' text is UTF-8 encoded into a memory stream so the XmlSerializer can read it
                    ' back as a CommonTemplateExcelList.
                    Dim stream As MemoryStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(tempSFileText)))
                    stream.Position = 0
                    templates = CType(s.Deserialize(stream), CommonTemplateExcelList)

                    ' The IsDraft flag stored in the file decides the grid. A draft-flagged file
                    ' in the main folder still appears under drafts.
                    If templates.IsDraft Then
                        draftList.Add(templates)
                    Else
                        viewList.Add(templates)
                    End If

                Catch ex As Exception
                End Try
            Next commonTemplateExcelFile

            ' Turning events back on and calling ResetBindings(False) refreshes the grid once with
            ' every loaded row. False means only values changed, not the column schema.
            bsViewListCollection.RaiseListChangedEvents = True
            bsViewListCollection.ResetBindings(False)

            bsDraftListCollection.RaiseListChangedEvents = True
            bsDraftListCollection.ResetBindings(False)
        Catch ex As Exception
            ' Only errors outside the per-file loop reach this box, such as failures creating or
            ' listing the folders.
            MessageBox.Show(ex.Message.ToString(), "MA2010 - PopulateViewAndDraftGrids", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' An empty filter removes any filter. Otherwise the trimmed text is put in quotes on the
    ''' CommonTemplate column with % appended, so "abc" gives CommonTemplate = 'abc%'. If the
    ''' binding source rejects the expression, the exception is shown under errMsgCaption.
    ''' </summary>
    Private Sub FilterTemplates(ByVal bs As BindingSource, ByVal filterString As String)
        If String.IsNullOrEmpty(filterString) Then
            'Remove the Filter to the customer source
            bs.RemoveFilter()
        Else
            Try
                bs.Filter = "CommonTemplate = '" & filterString.Trim & "%'"
                bs.ResetBindings(False)
            Catch ex As Exception
                MessageBox.Show(ex.Message, errMsgCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        ' The text is trimmed before the call, so input of only spaces counts as empty and clears
        ' the filter.
        FilterTemplates(bsViewListCollection, txtFilter.Text.Trim)
    End Sub

    Private Sub btnFilterDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterDraft.Click
        ' Works the same as btnFilter_Click, using the draft filter box and the draft binding
        ' source.
        FilterTemplates(bsDraftListCollection, txtFilterDraft.Text.Trim)
    End Sub


End Class
