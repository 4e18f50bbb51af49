' A user control that lists fixed master templates in two grids, one for non-draft templates and
' one for drafts, each read from its own folder of template files. On load, PopulateViewGrid reads
' each file's ListValue node, decrypts it with HelperModule.AESDecrypt and deserializes it into a
' MasterTemplateList. It keeps only fixed templates, sorting them by their IsDraft flag into
' lstMaster or lstMasterDraft, which back the two binding sources. The action buttons build the
' selected template's full path, set IsDraft on ContainerForm.ucMTFixedDetail1, call ShowDetail
' and then hand the path to that detail control.
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Public Class ucMasterTemplateFixedView
    ''' <summary>
    ''' Holds the fixed, non-draft templates loaded from MasterTemplateViewFolder; the non-draft
    ''' buttons check its Count before they use the grid selection.
    ''' </summary>
    Private lstMaster As New MasterTemplateListCollection
    ''' <summary>
    ''' Holds the fixed draft templates loaded from MasterTemplateViewDraftFolder and guards the
    ''' draft buttons in the same way.
    ''' </summary>
    Private lstMasterDraft As New MasterTemplateListCollection
    Private bsViewDraft As New BindingSource
    Private bsView As New BindingSource

    Private Sub ucMasterTemplateFixedView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PopulateViewGrid()
    End Sub

    ''' <summary>
    ''' Both add buttons call AddNew without setting IsDraft, so the detail control keeps whatever
    ''' IsDraft value the last edit, view or duplicate left.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click, btnAddDraft.Click
        ContainerForm.ShowDetail()
        ContainerForm.ucMTFixedDetail1.AddNew()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        ' An empty list or no selected row shows the E01000000 resource message instead of opening
        ' the detail view.
        If lstMaster.Count = 0 OrElse Me.MasterTemplateListDataGridView.SelectedRows.Count = 0 Then
            E01000000()
        Else
            Dim rowCol As DataGridViewSelectedRowCollection = Me.MasterTemplateListDataGridView.SelectedRows
            ' IsDraft is set before the path is handed over, so it matches the folder the path is
            ' built from.
            ContainerForm.ucMTFixedDetail1.IsDraft = False
            ContainerForm.ShowDetail()
            ' The path is rebuilt from the first cell of the first selected row, so column 0 must
            ' hold the file's base name. A cell "Invoice" gives MasterTemplateViewFolder &
            ' "Invoice" & MasterTemplateFileExtension.
            ContainerForm.ucMTFixedDetail1.EditExisting(MasterTemplateViewFolder & rowCol(0).Cells(0).Value & MasterTemplateFileExtension)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click, btnCloseDraft.Click
        ContainerForm.Close()
    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        If lstMaster.Count = 0 OrElse Me.MasterTemplateListDataGridView.SelectedRows.Count = 0 Then
            E01000000()
        Else
            Dim rowCol As DataGridViewSelectedRowCollection = Me.MasterTemplateListDataGridView.SelectedRows
            ContainerForm.ucMTFixedDetail1.IsDraft = False
            ContainerForm.ShowDetail()
            ' Same guard and path as editing, but the file is opened through ViewExisting.
            ContainerForm.ucMTFixedDetail1.ViewExisting(MasterTemplateViewFolder & rowCol(0).Cells(0).Value & MasterTemplateFileExtension)
        End If
    End Sub

    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        If lstMaster.Count = 0 OrElse Me.MasterTemplateListDataGridView.SelectedRows.Count = 0 Then
            E01000000()
        Else
            Dim rowCol As DataGridViewSelectedRowCollection = Me.MasterTemplateListDataGridView.SelectedRows
            ContainerForm.ucMTFixedDetail1.IsDraft = False
            ContainerForm.ShowDetail()
            ' Duplicating reads the source file from the non-draft folder with IsDraft False.
            ContainerForm.ucMTFixedDetail1.DuplicateExisting(MasterTemplateViewFolder & rowCol(0).Cells(0).Value & MasterTemplateFileExtension)
        End If
    End Sub

    ''' <summary>
    ''' The draft actions mirror the non-draft ones but use the draft grid, lstMasterDraft, IsDraft
    ''' True and MasterTemplateViewDraftFolder.
    ''' </summary>
    Private Sub btnEditDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDraft.Click
        If lstMasterDraft.Count = 0 OrElse Me.MasterTemplateFixedDraftDataGridView.SelectedRows.Count = 0 Then
            E01000000()
        Else
            Dim rowCol As DataGridViewSelectedRowCollection = Me.MasterTemplateFixedDraftDataGridView.SelectedRows
            ContainerForm.ucMTFixedDetail1.IsDraft = True
            ContainerForm.ShowDetail()
            ContainerForm.ucMTFixedDetail1.EditExisting(MasterTemplateViewDraftFolder & rowCol(0).Cells(0).Value & MasterTemplateFileExtension)
        End If
    End Sub

    Private Sub btnDuplicateDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicateDraft.Click
        If lstMasterDraft.Count = 0 OrElse Me.MasterTemplateFixedDraftDataGridView.SelectedRows.Count = 0 Then
            E01000000()
        Else
            Dim rowCol As DataGridViewSelectedRowCollection = Me.MasterTemplateFixedDraftDataGridView.SelectedRows
            ContainerForm.ucMTFixedDetail1.IsDraft = True
            ContainerForm.ShowDetail()
            ContainerForm.ucMTFixedDetail1.DuplicateExisting(MasterTemplateViewDraftFolder & rowCol(0).Cells(0).Value & MasterTemplateFileExtension)
        End If
    End Sub

    Private Sub btnViewDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDraft.Click
        If lstMasterDraft.Count = 0 OrElse Me.MasterTemplateFixedDraftDataGridView.SelectedRows.Count = 0 Then
            E01000000()
        Else
            Dim rowCol As DataGridViewSelectedRowCollection = Me.MasterTemplateFixedDraftDataGridView.SelectedRows
            ContainerForm.ucMTFixedDetail1.IsDraft = True
            ContainerForm.ShowDetail()
            ContainerForm.ucMTFixedDetail1.ViewExisting(MasterTemplateViewDraftFolder & rowCol(0).Cells(0).Value & MasterTemplateFileExtension)
        End If
    End Sub

    Private Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click

        ' Trimming means text made only of spaces counts as empty and clears the filter.
        Dim s As String = Me.FilterTextBox.Text.Trim

        If String.IsNullOrEmpty(s) Then
            Me.MasterTemplateFixedBindingSource.RemoveFilter()
        Else
            ' Single quotes are doubled to keep the filter string well formed. The input O'Neil
            ' becomes TemplateName = 'O''Neil%'.
            Me.MasterTemplateFixedBindingSource.Filter = "TemplateName = '" & s.Replace("'", "''") & "%'"
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterDraft.Click

        Dim s As String = Me.FilterDraftTextBox.Text.Trim

        If String.IsNullOrEmpty(s) Then
            Me.MasterTemplateFixedDraftBindingSource.RemoveFilter()
        Else
            ' Builds the same filter expression as the non-draft filter, applied to the draft
            ' binding source.
            Me.MasterTemplateFixedDraftBindingSource.Filter = "TemplateName = '" & s.Replace("'", "''") & "%'"
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds both lists from disk on every call, so it can be called again after templates are
    ''' saved to refresh the grids.
    ''' </summary>
    Public Sub PopulateViewGrid()

        Dim xmlNodes As XPath.XPathNodeIterator
        Dim xmlNavigator As XPath.XPathNavigator
        Dim xmlDoc As XPath.XPathDocument
        Dim strXML As String
        Dim masterTemplateList As MasterTemplateList
        Dim serializer As New XmlSerializer(GetType(MasterTemplateList))
        Dim sb As New Text.StringBuilder
        Dim sbBlock As New Text.StringBuilder
        Dim stream As MemoryStream

        MasterTemplateListDataGridView.DataSource = MasterTemplateFixedBindingSource
        MasterTemplateFixedDraftDataGridView.DataSource = MasterTemplateFixedDraftBindingSource
        ' Clearing first stops a repeated call from adding every template twice.
        lstMaster.Clear()
        lstMasterDraft.Clear()

        '------------populate view---------------

        Dim diV As DirectoryInfo = New DirectoryInfo(MasterTemplateViewFolder)
        ' Both folders are created if missing so that the later Directory.GetFiles calls do not
        ' throw on first use.
        If Not diV.Exists Then
            diV.Create()
        End If

        diV = New DirectoryInfo(MasterTemplateViewDraftFolder)
        If Not diV.Exists Then
            diV.Create()
        End If

        Dim filesV As String() = Directory.GetFiles(MasterTemplateViewFolder, "*" & MasterTemplateFileExtension)
        For Each f As String In filesV
            Try
                xmlDoc = New XPath.XPathDocument(f)
                xmlNavigator = xmlDoc.CreateNavigator
                ' Only the first ListValue node under the MagicFileTemplate root is read. Any
                ' exception while reading, decrypting or deserializing goes to the Catch, so one
                ' bad file is reported and the loop moves on.
                xmlNodes = xmlNavigator.Select("/MagicFileTemplate/ListValue")
                masterTemplateList = New MasterTemplateList
                xmlNodes.MoveNext()

                strXML = xmlNodes.Current.Value

                ' The node text is decrypted to an XML string, then encoded as UTF-8 bytes so the
                ' XmlSerializer can read it from a stream.
                Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(strXML))
                stream = New MemoryStream(byteArray)


                stream.Position = 0

                masterTemplateList = CType(serializer.Deserialize(stream), MasterTemplateList)

                ' A file in the view folder is listed only if it is fixed and not flagged as a
                ' draft; any other file is left out with no message.
                If masterTemplateList.IsFixed = True Then
                    If masterTemplateList.IsDraft = False Then
                        lstMaster.Add(masterTemplateList)
                    End If


                End If

                Continue For

            Catch ex As Exception

                ' The first failing file goes into sb and any later ones into sbBlock, and these
                ' become the two arguments of LogAndShowError. With three bad files, sb holds one
                ' line and sbBlock holds two.
                If sb.Length > 0 Then
                    sbBlock.AppendLine(String.Format("There is an error in XML document; File Name: {0}", f))
                Else
                    sb.AppendLine(String.Format("There is an error in XML document; File Name: {0}", f))
                End If

            End Try
        Next

        Me.MasterTemplateListDataGridView.DataSource = MasterTemplateFixedBindingSource
        Me.MasterTemplateFixedBindingSource.DataSource = lstMaster.DefaultView
        Me.MasterTemplateFixedBindingSource.RaiseListChangedEvents = True
        ' ResetBindings(False) makes the grid reread the newly filled list; False means only the
        ' items changed, not the list's schema.
        Me.MasterTemplateFixedBindingSource.ResetBindings(False)

        '------------populate view draft---------------

        Dim filesVDraft As String() = Directory.GetFiles(MasterTemplateViewDraftFolder, "*" & MasterTemplateFileExtension)
        For Each f As String In filesVDraft
            Try
                xmlDoc = New XPath.XPathDocument(f)
                xmlNavigator = xmlDoc.CreateNavigator
                xmlNodes = xmlNavigator.Select("/MagicFileTemplate/ListValue")
                masterTemplateList = New MasterTemplateList
                xmlNodes.MoveNext()

                strXML = xmlNodes.Current.Value

                Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(strXML))
                stream = New MemoryStream(byteArray)


                stream.Position = 0

                masterTemplateList = CType(serializer.Deserialize(stream), MasterTemplateList)

                ' The draft folder keeps only fixed templates flagged as drafts, the reverse of
                ' the non-draft check.
                If masterTemplateList.IsFixed = True Then
                    If masterTemplateList.IsDraft = True Then
                        lstMasterDraft.Add(masterTemplateList)
                    End If

                End If

                Continue For

            Catch ex As Exception

                If sb.Length > 0 Then
                    sbBlock.AppendLine(String.Format("There is an error in XML document; File Name: {0}", f))
                Else
                    sb.AppendLine(String.Format("There is an error in XML document; File Name: {0}", f))
                End If

            End Try
        Next

        Me.MasterTemplateFixedDraftDataGridView.DataSource = MasterTemplateFixedDraftBindingSource
        Me.MasterTemplateFixedDraftBindingSource.DataSource = lstMasterDraft.DefaultView
        Me.MasterTemplateFixedDraftBindingSource.RaiseListChangedEvents = True
        Me.MasterTemplateFixedDraftBindingSource.ResetBindings(False)

        'report error if there's any
        If sb.Length > 0 Then
            ' Errors from both folders are gathered and reported once, after both grids are bound.
            ZALVALIXExceptionManager.LogAndShowError(sb.ToString, sbBlock.ToString)
        Else

        End If

    End Sub

    ''' <summary>
    ''' Loads the E01000000 message from the ZALVALIX.MAGIC.Common.Resources resource set in the
    ''' assembly that holds ZALVALIXExceptionManager, and shows it with an empty second argument.
    ''' </summary>
    Private Sub E01000000()
        Dim rm As New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
        ZALVALIXExceptionManager.LogAndShowError(rm.GetString("E01000000"), "")
    End Sub

End Class
