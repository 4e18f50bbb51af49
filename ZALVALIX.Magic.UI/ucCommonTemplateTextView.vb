' Lists the common text templates in two grids, saved ones and drafts, and opens the detail
' control on the container form to add, view, edit or duplicate the selected one.
' PopulateViewGrids scans the template folder and the draft folder, and reads each file's
' ListValue element. It passes that value through HelperModule.AESDecrypt, deserializes the result
' and sorts the template into one of two collections by its IsDraft flag. Each grid is bound to
' one collection through a BindingSource, which is also the target of the filter buttons. Buttons
' on the saved-templates tab first check that the row's master template still exists; draft
' buttons skip that check.
Imports System.Windows.Forms
Imports System.Text
Imports System.IO
Imports ZALVALIX.Magic.MasterTemplate
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports ZALVALIX.Magic.Common
Imports System.Resources


Public Class ucCommonTemplateTextView

    ''' <summary>
    ''' Both collections are cleared and refilled on each PopulateViewGrids call, and the grids see
    ''' them through their DefaultView.
    ''' </summary>
    Private fairTemplateList As New CommonTemplate.TextTemplateListCollection
    Private draftTemplateList As New CommonTemplate.TextTemplateListCollection

#Region " Properties "

    Public ReadOnly Property CommonTemplateFile() As String
        Get
            ' Throws if no row is selected, so every caller tests CurrentRow first. The extension
            ' is appended after Path.Combine, so for a row named Letter the result is the folder
            ' joined with Letter, followed by the extension.
            Return Path.Combine(CommonTemplateTextFolder, dgvView.CurrentRow.Cells("dgvCellCommonTemplateName").Value.ToString) & CommonTemplateFileExtension
        End Get
    End Property

    Public ReadOnly Property CommonTemplateFileDraft() As String
        Get
            ' Same as CommonTemplateFile but reads the draft grid's current row and resolves
            ' against the draft folder.
            Return Path.Combine(CommonTemplateTextDraftFolder, dgvDraft.CurrentRow.Cells("dgvDraftCellCommonTemplateName").Value.ToString) & CommonTemplateFileExtension
        End Get
    End Property

    Public ReadOnly Property MasterTemplateName() As String
        Get
            ' Used only to ask MasterTemplateSharedFunction whether the master template behind the
            ' selected saved template still exists.
            Return dgvView.CurrentRow.Cells("dgvCellMasterTemplateName").Value.ToString
        End Get
    End Property

#End Region

#Region " Execute "

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        CloseWindowCommonTemplateText()
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' The detail control is shown first, then switched into add mode.
        ContainerForm.ShowDetail()
        ContainerForm.UcCommonTemplateTextDetail1.AddNew()
    End Sub

#Region "Error Message"

    Private Sub E02000010()
        Dim _ResultCode As Resources.ResourceManager
        ' A ResourceManager is built on each call, and the message is looked up under the key that
        ' matches this method's name; it is shown when an action needs a selected row and none is
        ' selected.
        _ResultCode = New Resources.ResourceManager("ZALVALIX.MAGIC.UI.Resources", GetType(CommonTemplateModule).Assembly)
        ZALVALIXExceptionManager.LogAndShowError(_ResultCode.GetString("E02000010"), "")

    End Sub

    Private Sub E02000020()
        Dim _ResultCode As Resources.ResourceManager
        _ResultCode = New Resources.ResourceManager("ZALVALIX.MAGIC.UI.Resources", GetType(CommonTemplateModule).Assembly)
        ' Shown when the selected template's master template no longer exists, so the detail
        ' control is never opened for it.
        ZALVALIXExceptionManager.LogAndShowError(_ResultCode.GetString("E02000020"), "")

    End Sub

#End Region

    Private Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
        If dgvView.CurrentRow Is Nothing Then
            E02000010()
            Exit Sub
        End If

        If MasterTemplateSharedFunction.MasterTemplateExists(MasterTemplateName) Then
            ContainerForm.ShowDetail()
            ContainerForm.UcCommonTemplateTextDetail1.ViewExisting(CommonTemplateFile)
        Else
            E02000020()
        End If

    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If dgvView.CurrentRow Is Nothing Then
            E02000010()
            Exit Sub
        End If


        If MasterTemplateSharedFunction.MasterTemplateExists(MasterTemplateName) Then
            ContainerForm.ShowDetail()
            ContainerForm.UcCommonTemplateTextDetail1.EditExisting(CommonTemplateFile)
        Else
            E02000020()
        End If

    End Sub

    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        If dgvView.CurrentRow Is Nothing Then
            E02000010()
            Exit Sub
        End If


        If MasterTemplateSharedFunction.MasterTemplateExists(MasterTemplateName) Then
            ContainerForm.ShowDetail()
            ' Passes False as the second argument, while the draft tab's duplicate passes True.
            ContainerForm.UcCommonTemplateTextDetail1.DuplicateExisting(CommonTemplateFile, False)
        Else
            E02000020()
        End If
    End Sub

    ''' <summary>
    ''' Draft rows open without the master template check that the saved-templates tab performs.
    ''' </summary>
    Private Sub btnEditDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDraft.Click
        If dgvDraft.CurrentRow Is Nothing Then
            E02000010()
            Exit Sub
        End If

        ContainerForm.ShowDetail()
        ContainerForm.UcCommonTemplateTextDetail1.EditExisting(CommonTemplateFileDraft)
    End Sub

    Private Sub btnDuplicateDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicateDraft.Click
        If dgvDraft.CurrentRow Is Nothing Then
            E02000010()
            Exit Sub
        End If
        ContainerForm.ShowDetail()
        ContainerForm.UcCommonTemplateTextDetail1.DuplicateExisting(CommonTemplateFileDraft, True)
    End Sub

    Private Sub btnCloseDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseDraft.Click
        CloseWindowCommonTemplateText()
    End Sub

    Private Sub CloseWindowCommonTemplateText()
        ' Disposing the container form closes the whole window, including this control.
        ContainerForm.Dispose()
    End Sub

#End Region

    Private Sub ucCommonTemplateTextView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Each grid is bound to its BindingSource, and the BindingSource is then pointed at its
        ' collection's view, so filters applied to the source also act on the grid.
        dgvView.DataSource = bindingSrcTextTemplateCollection
        bindingSrcTextTemplateCollection.DataSource = fairTemplateList.DefaultView

        dgvDraft.DataSource = bindingSrcTextTemplateDraftCollection
        bindingSrcTextTemplateDraftCollection.DataSource = draftTemplateList.DefaultView

        ' Grids are filled before the first tab is selected and focus moves to the filter box.
        PopulateViewGrids()

        tabPgView.SelectedIndex = 0

        txtFilter.Focus()

    End Sub

    ''' <summary>
    ''' Retrieve the data to list collection and set the binding source
    ''' </summary>
    Friend Sub PopulateViewGrids()
        Dim fileName As String
        Dim strListValue As String

        Dim listFiles As List(Of String) = New List(Of String)

        Dim serializer As New XmlSerializer(GetType(CommonTemplate.TextTemplateList))

        ' Only the saved-templates source has its change events suspended while both collections
        ' are rebuilt.
        bindingSrcTextTemplateCollection.RaiseListChangedEvents = False

        '' Clear the collection
        fairTemplateList.Clear()
        draftTemplateList.Clear()

        ' File.Exists is false for a directory path, so CreateDirectory runs on every call; it
        ' leaves an existing folder as it is.
        If Not File.Exists(CommonTemplateTextFolder) Then
            Directory.CreateDirectory(CommonTemplateTextFolder)
        End If

        If Not File.Exists(CommonTemplateTextDraftFolder) Then
            Directory.CreateDirectory(CommonTemplateTextDraftFolder)
        End If

        Dim filesInFolder As String()

        filesInFolder = Directory.GetFiles(CommonTemplateTextFolder, "*" & CommonTemplateFileExtension)

        If filesInFolder.Length > 0 Then
            listFiles.AddRange(filesInFolder)
        End If

        ' When both settings name the same folder, ignoring case and outer spaces, the second scan
        ' is skipped so no file is loaded twice. In every case, the tab a template lands on is
        ' decided by its IsDraft flag, not by its folder.
        If String.Equals(CommonTemplateTextFolder.Trim, CommonTemplateTextDraftFolder.Trim, StringComparison.InvariantCultureIgnoreCase) Then
            filesInFolder = Nothing
        Else
            filesInFolder = Directory.GetFiles(CommonTemplateTextDraftFolder, "*" & CommonTemplateFileExtension)

            If filesInFolder.Length > 0 Then
                listFiles.AddRange(filesInFolder)
            End If
        End If


        For Each fileName In listFiles

            ' A file that cannot be parsed, decrypted or deserialized is reported and skipped, so
            ' it does not appear on either tab.
            Try

                Dim myXPathDoc As XPathDocument
                Dim MyXPathNav As XPathNavigator
                Dim Expr As XPathNodeIterator
                Dim TextTemplateClass As CommonTemplate.TextTemplateList = New CommonTemplate.TextTemplateList

                myXPathDoc = New XPathDocument(fileName)
                MyXPathNav = myXPathDoc.CreateNavigator()

                ' Only the first ListValue under the MagicFileTemplate root is read.
                Expr = MyXPathNav.Select("/MagicFileTemplate/ListValue")
                Expr.MoveNext()
                strListValue = Expr.Current.Value

                ' The decrypted text is turned back into UTF-8 bytes so the XmlSerializer can read
                ' it as a stream.
                Dim mStream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(strListValue)))
                mStream.Position = 0
                TextTemplateClass = CType(serializer.Deserialize(mStream), CommonTemplate.TextTemplateList)
                If TextTemplateClass.IsDraft Then
                    draftTemplateList.Add(TextTemplateClass)
                Else
                    fairTemplateList.Add(TextTemplateClass)
                End If

                mStream.Dispose()
            Catch ex As Exception
                ' The file name is prefixed so the user can tell which template failed, and the
                ' loop goes on with the next file.
                ZALVALIXExceptionManager.LogAndShowError(fileName & ": " & ex.Message, ex.Message)
            End Try

        Next

        bindingSrcTextTemplateCollection.RaiseListChangedEvents = True
        ' ResetBindings(False) refreshes the grid's rows without rebuilding its columns.
        bindingSrcTextTemplateCollection.ResetBindings(False)

    End Sub

    ''' <summary>
    ''' Public entry point for reloading both grids, for example after the detail control has saved
    ''' a template.
    ''' </summary>
    Public Sub reloadTemplates()
        PopulateViewGrids()
    End Sub

    Private Sub btnFilterTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterTemplate.Click
        FilterTemplates(bindingSrcTextTemplateCollection, txtFilter.Text)
    End Sub
    Private Sub btnFilterDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterDraft.Click
        FilterTemplates(bindingSrcTextTemplateDraftCollection, txtFilterDraft.Text)
    End Sub
    ''' <summary>
    ''' Empty input removes the filter. Otherwise the trimmed text is put into an expression on the
    ''' CommonTemplate column: " Memo " gives CommonTemplate = 'Memo%', and input made only of
    ''' spaces gives CommonTemplate = '%'. Text that produces an invalid expression, such as one
    ''' with a single quote, raises an error that is shown in a message box.
    ''' </summary>
    Private Sub FilterTemplates(ByVal bs As BindingSource, ByVal filterString As String)

        If String.IsNullOrEmpty(filterString) Then
            bs.RemoveFilter()
        Else
            Try
                bs.Filter = "CommonTemplate = '" & filterString.Trim & "%'"
                bs.ResetBindings(False)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

        End If
    End Sub

    Private Sub btnNewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewDraft.Click
        ' A new draft is started exactly like a new template.
        btnNew_Click(sender, e)
    End Sub

    Private Sub btnViewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDraft.Click
        ' Like the draft edit and duplicate buttons, this opens the file without checking its
        ' master template.
        If dgvDraft.CurrentRow Is Nothing Then
            E02000010()
            Exit Sub
        End If

        ContainerForm.ShowDetail()
        ContainerForm.UcCommonTemplateTextDetail1.ViewExisting(CommonTemplateFileDraft)
    End Sub
End Class
