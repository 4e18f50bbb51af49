' Lists the non-fixed master templates in two grids, one for published templates and one for
' drafts, and opens the container's detail control on a chosen template. On load, PopulateViewGrid
' reads every template file in the view and draft folders, decrypts the first ListValue node, and
' deserializes it into a MasterTemplateList. It fills lstMaster and lstMasterDraft and binds each
' to its grid through its designer binding source. Each button handler checks that its list is
' non-empty and a row is selected, sets IsDraft on the detail control, and calls ShowDetail. It
' then passes the detail control a path built from the folder, the selected row's first cell and
' the file extension.
Imports ZALVALIX.Magic.MasterTemplate
Imports ZALVALIX.Magic.Common
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Text

Public Class ucMasterTemplateNonFixedView

    ''' <summary>
    ''' Published templates from the view folder that are neither fixed nor drafts; PopulateViewGrid
    ''' clears and refills it, and the view-side buttons refuse to act while it is empty.
    ''' </summary>
    Dim lstMaster As New MasterTemplateListCollection
    ''' <summary>
    ''' Draft templates from the draft folder that are not fixed; the draft-side buttons use its
    ''' Count as their guard.
    ''' </summary>
    Dim lstMasterDraft As New MasterTemplateListCollection
    Dim bsViewDraft As New BindingSource
    Dim bsView As New BindingSource

    ''' <summary>
    ''' Both grids are filled once, when the control first loads.
    ''' </summary>
    Private Sub ucMasterTemplateNonFixedView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PopulateViewGrid()
    End Sub

    ''' <summary>
    ''' Shared by both add buttons, so adding from either grid takes the same path into the detail
    ''' control.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click, btnAddDraft.Click
        ContainerForm.ShowDetail()
        ContainerForm.ucMTNonFixedDetail1.AddNew()
    End Sub

    ''' <summary>
    ''' Opens the selected published template for editing. IsDraft is set to False before the detail
    ''' is shown so the detail control treats the file as published.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        ' The check counts the loaded templates and the selected rows.
        If lstMaster.Count = 0 OrElse MasterTemplateListCollectionDataGridView.SelectedRows.Count = 0 Then
            ShowError01000000()
            Exit Sub
        End If

        Dim row As DataGridViewSelectedRowCollection = MasterTemplateListCollectionDataGridView.SelectedRows
        ContainerForm.ucMTNonFixedDetail1.IsDraft = False
        ContainerForm.ShowDetail()
        ' Only the first selected row is used. Column 0 must hold the file name without extension,
        ' e.g. "Invoice" yields MasterTemplateViewFolder & "Invoice" &
        ' MasterTemplateFileExtension.
        ContainerForm.ucMTNonFixedDetail1.EditExisting(MasterTemplateViewFolder & row(0).Cells(0).Value & MasterTemplateFileExtension)


    End Sub

    ''' <summary>
    ''' Either close button closes the whole container form, not just this view.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click, btnCloseDraft.Click
        ContainerForm.Close()
    End Sub

    ''' <summary>
    ''' Same guard and path building as editing, but the detail control opens the file through
    ''' ViewExisting.
    ''' </summary>
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        If lstMaster.Count = 0 OrElse MasterTemplateListCollectionDataGridView.SelectedRows.Count = 0 Then
            ShowError01000000()
            Exit Sub
        End If

        Dim row As DataGridViewSelectedRowCollection = MasterTemplateListCollectionDataGridView.SelectedRows
        ContainerForm.ucMTNonFixedDetail1.IsDraft = False
        ContainerForm.ShowDetail()
        ContainerForm.ucMTNonFixedDetail1.ViewExisting(MasterTemplateViewFolder & row(0).Cells(0).Value & MasterTemplateFileExtension)

    End Sub

    ''' <summary>
    ''' Same guard and path as editing; DuplicateExisting receives the selected published template's
    ''' file.
    ''' </summary>
    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        If lstMaster.Count = 0 OrElse MasterTemplateListCollectionDataGridView.SelectedRows.Count = 0 Then
            ShowError01000000()
            Exit Sub
        End If

        Dim row As DataGridViewSelectedRowCollection = MasterTemplateListCollectionDataGridView.SelectedRows
        ContainerForm.ucMTNonFixedDetail1.IsDraft = False
        ContainerForm.ShowDetail()
        ContainerForm.ucMTNonFixedDetail1.DuplicateExisting(MasterTemplateViewFolder & row(0).Cells(0).Value & MasterTemplateFileExtension)

    End Sub

    ''' <summary>
    ''' Draft counterpart of editing: it checks lstMasterDraft and the draft grid, sets IsDraft to
    ''' True and builds the path from MasterTemplateViewDraftFolder.
    ''' </summary>
    Private Sub btnEditDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDraft.Click
        If lstMasterDraft.Count = 0 OrElse MasterTemplateListCollectionDraftDataGridView.SelectedRows.Count = 0 Then
            ShowError01000000()
            Exit Sub
        End If
        Dim row As DataGridViewSelectedRowCollection = MasterTemplateListCollectionDraftDataGridView.SelectedRows
        ContainerForm.ucMTNonFixedDetail1.IsDraft = True
        ContainerForm.ShowDetail()
        ContainerForm.ucMTNonFixedDetail1.EditExisting(MasterTemplateViewDraftFolder & row(0).Cells(0).Value & MasterTemplateFileExtension)

    End Sub
    Private Sub btnViewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDraft.Click
        If lstMasterDraft.Count = 0 OrElse MasterTemplateListCollectionDraftDataGridView.SelectedRows.Count = 0 Then
            ShowError01000000()
            Exit Sub
        End If

        Dim row As DataGridViewSelectedRowCollection = MasterTemplateListCollectionDraftDataGridView.SelectedRows
        ContainerForm.ucMTNonFixedDetail1.IsDraft = True
        ContainerForm.ShowDetail()
        ContainerForm.ucMTNonFixedDetail1.ViewExisting(MasterTemplateViewDraftFolder & row(0).Cells(0).Value & MasterTemplateFileExtension)


    End Sub

    ''' <summary>
    ''' Draft counterpart of duplicating, reading from the draft folder with IsDraft set to True.
    ''' </summary>
    Private Sub btnDuplicateDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicateDraft.Click
        If lstMasterDraft.Count = 0 OrElse MasterTemplateListCollectionDraftDataGridView.SelectedRows.Count = 0 Then
            ShowError01000000()
            Exit Sub
        End If

        Dim row As DataGridViewSelectedRowCollection = MasterTemplateListCollectionDraftDataGridView.SelectedRows
        ContainerForm.ucMTNonFixedDetail1.IsDraft = True
        ContainerForm.ShowDetail()

        ContainerForm.ucMTNonFixedDetail1.DuplicateExisting(MasterTemplateViewDraftFolder & row(0).Cells(0).Value & MasterTemplateFileExtension)

    End Sub
    ''' <summary>
    ''' The emptiness test uses the raw text but the filter uses the trimmed text, so input of "  "
    ''' is not empty and produces "TemplateName = '%'".
    ''' </summary>
    Private Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Dim filter As String = FilterTextBox.Text

        If String.IsNullOrEmpty(filter) Then
            MasterTemplateNonFixedCollectionBindingSource.RemoveFilter()
        Else
            MasterTemplateNonFixedCollectionBindingSource.Filter = "TemplateName = '" & FilterTextBox.Text.Trim & "%'"
        End If

    End Sub
    ''' <summary>
    ''' Unlike the published filter, the text goes into the expression untrimmed.
    ''' </summary>
    Private Sub FilterDraftButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterDraft.Click
        Dim filter As String = FilterDraftTextBox.Text

        If String.IsNullOrEmpty(filter) Then
            MasterTemplateNonFixedDraftCollectionBindingSource.RemoveFilter()
        Else
            MasterTemplateNonFixedDraftCollectionBindingSource.Filter = "TemplateName = '" & filter & "%'"

        End If


    End Sub

    ''' <summary>
    ''' Rebuilds both lists from disk and rebinds both grids. A file that fails at any step is
    ''' skipped and its name recorded, so one bad file does not stop the rest from loading.
    ''' </summary>
    Sub PopulateViewGrid()
        Dim file As String

        Dim strValue As String

        Dim lst As MasterTemplateList
        Dim tempStreamReader As MemoryStream
        ' One serializer is created here and reused for every file in both loops.
        Dim ser = New XmlSerializer(GetType(MasterTemplateList))
        Dim sbError As New StringBuilder
        Dim sbErrorUnlock As New StringBuilder
        Dim XDoc As XPathDocument
        Dim xNav As XPathNavigator
        Dim xIter As XPathNodeIterator
        Dim xmlSettings As New XmlReaderSettings
        ' DTDs are prohibited and no resolver is set, so a file containing a DTD makes the reader
        ' throw and lands in the error text instead of loading.
        xmlSettings.DtdProcessing = DtdProcessing.Prohibit
        xmlSettings.XmlResolver = Nothing
        ' List-change events stay off while the lists are rebuilt; each grid's source turns them
        ' back on and calls ResetBindings once its list is complete.
        MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = False
        MasterTemplateNonFixedDraftCollectionBindingSource.RaiseListChangedEvents = False

        ' Clearing first makes a repeated call replace the lists rather than append duplicates.
        lstMaster.Clear()
        lstMasterDraft.Clear()

        ''''''''''''''''''''''''''' Get Non Fixed Template''''''''''''''''''''''''''''''''''
        Dim destination As New DirectoryInfo(MasterTemplateViewFolder)
        ' Creating missing folders keeps the later Directory.GetFiles calls from failing on a
        ' fresh install.
        If Not destination.Exists Then
            destination.Create()
        End If

        destination = New DirectoryInfo(MasterTemplateViewDraftFolder)
        If Not destination.Exists Then
            destination.Create()
        End If


        ' A file in this folder whose template is a draft or fixed is read but silently left out
        ' of both lists.
        Dim folders() As String = Directory.GetFiles(MasterTemplateViewFolder, "*" & MasterTemplateFileExtension)
        For Each file In folders
            Try
                'Load XML file into XPathDocument
                Using templateReader As XmlReader = XmlReader.Create(file, xmlSettings)
                    XDoc = New XPathDocument(templateReader)
                End Using
                ' Create the XPathNavigator used for selection
                xNav = XDoc.CreateNavigator()

                'Select the ListValue nodes into an XPathNodeIterator
                xIter = xNav.Select("/MagicFileTemplate/ListValue")
                lst = New MasterTemplateList

                'Move to the first node found
                xIter.MoveNext()

                ' Only the first ListValue node is read; any later ones in the file are ignored.
                strValue = xIter.Current.Value

                ' The node text is decrypted to a string, re-encoded as UTF-8 bytes and fed to the
                ' XmlSerializer as a stream.
                tempStreamReader = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(strValue)))
                tempStreamReader.Position = 0
                lst = CType(ser.Deserialize(tempStreamReader), MasterTemplateList)
                If lst.IsFixed = False Then
                    If Not lst.IsDraft Then
                        lstMaster.Add(lst)
                    End If
                End If

            Catch ex As Exception
                ' The first failing file goes into sbError and every later one into sbErrorUnlock.
                ' With three failures A, B and C, sbError holds A and sbErrorUnlock holds B and C.
                If sbError.Length > 0 Then
                    sbErrorUnlock.AppendLine(String.Format("There is an error in XML document; File Name: {0}", file))
                Else
                    sbError.AppendLine(String.Format("There is an error in XML document; File Name: {0}", file))

                End If
            End Try
        Next

        ' This grid is bound to the non-fixed binding source again here, as at design time.
        MasterTemplateListCollectionDataGridView.DataSource = MasterTemplateNonFixedCollectionBindingSource
        ' The grid shows lstMaster's DefaultView, so the filter buttons act on that view rather
        ' than on the list itself.
        MasterTemplateNonFixedCollectionBindingSource.DataSource = lstMaster.DefaultView

        MasterTemplateNonFixedCollectionBindingSource.RaiseListChangedEvents = True
        ' False means only the values are refreshed; the grid keeps its existing columns.
        MasterTemplateNonFixedCollectionBindingSource.ResetBindings(False)

        ''''''''''''''''''''''''''' Get Non Fixed Template''''''''''''''''''''''''''''''''''

        'Loop of getting Master Template(s)
        Dim folders2() As String = Directory.GetFiles(MasterTemplateViewDraftFolder, "*" & MasterTemplateFileExtension)
        ' Same steps as the published loop, but it keeps only non-fixed templates marked as
        ' drafts; its locals are declared inside the loop, fresh for each file.
        For Each file In folders2
            Try
                Dim XDoc2 As XPathDocument
                Using templateReader As XmlReader = XmlReader.Create(file, xmlSettings)
                    XDoc2 = New XPathDocument(templateReader)
                End Using

                ' Create the XPathNavigator used for selection
                Dim xNav2 As XPathNavigator
                xNav2 = XDoc2.CreateNavigator()

                'Select the ListValue nodes into an XPathNodeIterator
                Dim xIter2 As XPathNodeIterator
                xIter2 = xNav2.Select("/MagicFileTemplate/ListValue")
                Dim lst2 As New MasterTemplateList

                'Move to the first node found
                xIter2.MoveNext()

                strValue = xIter2.Current.Value

                Dim _stream As MemoryStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(strValue)))
                _stream.Position = 0
                lst2 = CType(ser.Deserialize(_stream), MasterTemplateList)

                If lst2.IsFixed = False Then
                    If lst2.IsDraft Then
                        lstMasterDraft.Add(lst2)

                    End If

                End If
            Catch ex As Exception
                ' The error builders are shared with the first loop, so a draft failure goes to
                ' sbErrorUnlock whenever a published file already failed.
                If sbError.Length > 0 Then
                    sbErrorUnlock.AppendLine(String.Format("There is an error in XML document; File Name: {0}", file))
                Else
                    sbError.AppendLine(String.Format("There is an error in XML document; File Name: {0}", file))

                End If
            End Try
        Next

        MasterTemplateListCollectionDraftDataGridView.DataSource = MasterTemplateNonFixedDraftCollectionBindingSource
        MasterTemplateNonFixedDraftCollectionBindingSource.DataSource = lstMasterDraft.DefaultView

        MasterTemplateNonFixedDraftCollectionBindingSource.RaiseListChangedEvents = True
        MasterTemplateNonFixedDraftCollectionBindingSource.ResetBindings(False)

        ' At most one error is shown, and only if at least one file in either folder failed.
        If sbError.Length > 0 Then
            ZALVALIXExceptionManager.LogAndShowError(sbError.ToString, sbErrorUnlock.ToString)
        End If



    End Sub


    ''' <summary>
    ''' Loads message E01000000 from the Common assembly's resources; every selection guard in this
    ''' control reports through it, with empty detail text.
    ''' </summary>
    Private Sub ShowError01000000()
        Dim rm As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
        ZALVALIXExceptionManager.LogAndShowError(rm.GetString("E01000000"), "")
    End Sub

End Class
