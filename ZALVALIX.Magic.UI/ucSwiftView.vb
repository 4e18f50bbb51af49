' A user control that lists saved Swift templates in two grids, one for final templates and one
' for drafts, and passes the chosen template file to the detail control on the container form for
' viewing, editing or duplicating. On load each grid is bound to a BindingSource over a
' collection's DefaultView, and PopulateViewGrids then fills both collections by reading,
' decrypting and deserializing every template file in the two folders. The path properties read
' the current grid row, so each button handler first checks that a row is selected and, for the
' final grid, that the row's master template still exists.
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO
Imports System.Resources
Imports System.Xml.XPath
Imports System.Text

Partial Public Class ucSwiftView
#Region " Class Variables "
    ''' <summary>
    ''' Templates whose IsDraft flag is false; PopulateViewGrids clears and refills it, and its
    ''' DefaultView backs dgvView.
    ''' </summary>
    Private fairTemplateList As New SwiftTemplateListCollection
    ''' <summary>
    ''' Templates whose IsDraft flag is true, shown in dgvDraft through its DefaultView.
    ''' </summary>
    Private draftTemplateList As New SwiftTemplateListCollection

#End Region

#Region "Public Properties"
    Public ReadOnly Property SwiftTemplateFile() As String
        Get
            ' Joins SwiftFolder with the name cell of the selected row and appends the template
            ' extension; it needs a current row, which is why the callers check CurrentRow first.
            Return Path.Combine(SwiftFolder, dgvView.CurrentRow.Cells("dgvCellSwiftTemplateName").Value.ToString()) + CommonTemplateFileExtension
        End Get
    End Property
    Public ReadOnly Property SwiftTemplateFileDraft() As String
        Get
            ' Same as SwiftTemplateFile, but for the draft grid and SwiftDraftFolder.
            Return Path.Combine(SwiftDraftFolder, dgvDraft.CurrentRow.Cells("dgvDraftCelSwiftTemplateName").Value.ToString()) + CommonTemplateFileExtension
        End Get
    End Property
    Public ReadOnly Property MasterTemplateName() As String
        Get
            ' The selected row's master template name, which the handlers check for existence
            ' before opening a template.
            Return dgvView.CurrentRow.Cells("dgvCellMasterTemplateName").Value.ToString()
        End Get
    End Property
#End Region

#Region "Event Handlers "
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        CloseWindowSwiftTemplate()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' The detail view is shown first, then told to start a new template.
        ContainerForm.ShowDetail()
        ContainerForm.UcSwiftTemplate1.AddNew()
    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        If dgvView.CurrentRow Is Nothing Then
            E02000010()
            Return
        End If

        ' A template is opened only while its master template exists; otherwise an error message
        ' is shown.
        If MasterTemplateSharedFunction.MasterTemplateExists(Me.MasterTemplateName) Then
            ContainerForm.ShowDetail()
            ContainerForm.UcSwiftTemplate1.ViewExisting(SwiftTemplateFile)
        Else
            E02000020()
        End If
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If dgvView.CurrentRow Is Nothing Then
            E02000010()
            Return
        End If

        If MasterTemplateSharedFunction.MasterTemplateExists(Me.MasterTemplateName) Then
            ContainerForm.ShowDetail()
            ContainerForm.UcSwiftTemplate1.EditExisting(SwiftTemplateFile)
        Else
            E02000020()
        End If
    End Sub

    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        If dgvView.CurrentRow Is Nothing Then
            E02000010()
            Return
        End If

        If MasterTemplateSharedFunction.MasterTemplateExists(Me.MasterTemplateName) Then
            ContainerForm.ShowDetail()
            ' The second argument is False here, while the draft grid passes True.
            ContainerForm.UcSwiftTemplate1.DuplicateExisting(SwiftTemplateFile, False)
        Else
            E02000020()
        End If
    End Sub

    ''' <summary>
    ''' Draft actions skip the master template existence check used by the final grid.
    ''' </summary>
    Private Sub btnEditDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDraft.Click
        If dgvDraft.CurrentRow Is Nothing Then
            E02000010()
            Return
        End If

        ContainerForm.ShowDetail()
        ContainerForm.UcSwiftTemplate1.EditExisting(SwiftTemplateFileDraft)
    End Sub

    Private Sub btnDuplicateDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicateDraft.Click
        If dgvDraft.CurrentRow Is Nothing Then
            E02000010()
            Return
        End If

        ContainerForm.ShowDetail()
        ContainerForm.UcSwiftTemplate1.DuplicateExisting(SwiftTemplateFileDraft, True)
    End Sub

    Private Sub btnCloseDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseDraft.Click
        CloseWindowSwiftTemplate()
    End Sub

    Private Sub CloseWindowSwiftTemplate()
        ' Both close buttons dispose the whole container form, not just this control.
        ContainerForm.Dispose()
    End Sub

    Private Sub ucSwiftView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each grid is bound to its BindingSource, which in turn reads the collection's
        ' DefaultView, so refilling the collections and resetting bindings updates the grids.
        dgvView.DataSource = bindingSrcSwiftTemplateCollection
        bindingSrcSwiftTemplateCollection.DataSource = fairTemplateList.DefaultView

        dgvDraft.DataSource = bindingSrcSwiftTemplateDraftCollection
        bindingSrcSwiftTemplateDraftCollection.DataSource = draftTemplateList.DefaultView

        ' The grids are filled only after the bindings are set up.
        PopulateViewGrids()
        tabPgView.SelectedIndex = 0
        txtFilter.Focus()
    End Sub
#End Region

#Region "Internal Methods"
    Friend Sub PopulateViewGrids()
        Dim xmlFiles As New List(Of String)
        Dim filesPath() As String
        Dim filePath As String
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(SwiftTemplateList))
        Dim fileTemplateContent As String

        ' List-changed events are switched off for the final grid's binding source while the
        ' collections are cleared and refilled, and switched back on after the loop.
        bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = False
        fairTemplateList.Clear()
        draftTemplateList.Clear()

        ' make sure all folders exists, otherwise, create
        If Not File.Exists(SwiftFolder) Then
            Directory.CreateDirectory(SwiftFolder)
        End If
        If Not File.Exists(SwiftDraftFolder) Then
            Directory.CreateDirectory(SwiftDraftFolder)
        End If

        Dim fairFiles() As String = Directory.GetFiles(SwiftFolder, "*" + CommonTemplateFileExtension)
        If fairFiles.Length > 0 Then
            xmlFiles.AddRange(fairFiles)
        End If

        ' The folders are compared after trimming and ignoring case, so "C:\Swift" and "c:\swift "
        ' count as one folder and its files are listed only once.
        If String.Equals(SwiftFolder.Trim, SwiftDraftFolder.Trim, StringComparison.InvariantCultureIgnoreCase) Then
            ' same path, do not get again otherwise duplication
            filesPath = Nothing
        Else
            filesPath = Directory.GetFiles(SwiftDraftFolder, "*" + CommonTemplateFileExtension)
            If filesPath.Length > 0 Then
                xmlFiles.AddRange(filesPath)
            End If
        End If

        ' Each file is read on its own: the first /MagicFileTemplate/ListValue node holds
        ' encrypted text that is decrypted, turned into UTF-8 bytes and deserialized into a
        ' SwiftTemplateList.
        For Each filePath In xmlFiles
            Try
                'load xml template
                Dim xPathDoc As XPathDocument = New XPathDocument(filePath)
                Dim navigator As XPathNavigator = xPathDoc.CreateNavigator
                Dim nodes As XPathNodeIterator

                nodes = navigator.Select("/MagicFileTemplate/ListValue")
                Dim template As New SwiftTemplateList
                nodes.MoveNext()
                fileTemplateContent = nodes.Current.Value
                Dim ms As New MemoryStream(Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(fileTemplateContent)))
                ms.Position = 0

                template = CType(serializer.Deserialize(ms), SwiftTemplateList)

                ' The grid is chosen by the IsDraft flag stored in the file, not by which folder
                ' the file came from.
                If template.IsDraft Then
                    draftTemplateList.Add(template)
                Else
                    fairTemplateList.Add(template)
                End If

                ms.Dispose()
            Catch ex As Exception
                ZALVALIXExceptionManager.LogAndShowError(filePath + ": " + ex.Message, ex.Message)
            End Try
        Next

        ' Turning events back on and resetting the bindings makes dgvView redraw once with the
        ' full reloaded list.
        bindingSrcSwiftTemplateCollection.RaiseListChangedEvents = True
        bindingSrcSwiftTemplateCollection.ResetBindings(False)

    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Public entry point that lets other code rebuild both grids from disk.
    ''' </summary>
    Public Sub reloadTemplates()
        PopulateViewGrids()
    End Sub
#End Region

#Region "Private Methods"
    Private Sub btnFilterTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterTemplate.Click
        FilterTemplates(bindingSrcSwiftTemplateCollection, txtFilter.Text)
    End Sub
    Private Sub btnFilterDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterDraft.Click
        FilterTemplates(bindingSrcSwiftTemplateDraftCollection, txtFilterDraft.Text)
    End Sub

    ''' <summary>
    ''' Empty text removes the filter; otherwise the trimmed text becomes an expression, e.g. " abc
    ''' " gives "SwiftTemplate = 'abc%'", and an expression the BindingSource rejects is shown in an
    ''' error box.
    ''' </summary>
    Private Sub FilterTemplates(ByVal bs As BindingSource, ByVal filterString As String)
        If String.IsNullOrEmpty(filterString) Then
            bs.RemoveFilter()
        Else
            Try
                bs.Filter = "SwiftTemplate = '" + filterString.Trim + "%'"
                bs.ResetBindings(False)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub btnNewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewDraft.Click
        ' A new draft uses the same handler as a new final template.
        btnNew_Click(sender, e)
    End Sub

    Private Sub btnViewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDraft.Click
        If dgvDraft.CurrentRow Is Nothing Then
            E02000010()
            Return
        End If

        ContainerForm.ShowDetail()
        ContainerForm.UcSwiftTemplate1.ViewExisting(SwiftTemplateFileDraft)
    End Sub
#End Region

#Region "Error Handling Methods"
    Private Sub E02000010()
        ' The message text is looked up under key E020000101 in the UI resources of the assembly
        ' that holds CommonTemplateModule, and it is logged and shown with an empty detail.
        Dim resourceManager As New ResourceManager("ZALVALIX.MAGIC.UI.Resources", GetType(CommonTemplateModule).Assembly)
        ZALVALIXExceptionManager.LogAndShowError(resourceManager.GetString("E020000101"), "")
    End Sub
    ''' <summary>
    ''' Shown when the selected row's master template does not exist; its message is read from
    ''' resource key E02000020.
    ''' </summary>
    Private Sub E02000020()
        Dim resourceManager As New ResourceManager("ZALVALIX.MAGIC.UI.Resources", GetType(CommonTemplateModule).Assembly)
        ZALVALIXExceptionManager.LogAndShowError(resourceManager.GetString("E02000020"), "")
    End Sub
#End Region

End Class
