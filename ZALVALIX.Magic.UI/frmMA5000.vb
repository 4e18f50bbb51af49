' Lets the user choose a definition file and a source file, by browse dialog or drag and drop, and
' opens the new, edit and preview forms for them. Changing the definition path fires TextChanged,
' which calls LoadFromTextBox to load that file into the shared converter and fill in the
' description, source path and source type. Edit works on a copy of the definition file with a
' ".edit" suffix and gives the converter and a clone to frmMA5003, then adopts, reloads or keeps
' the result depending on the dialog result. New runs frmMA5001 and then frmMA5003, and Preview
' passes the text box paths to frmMA5002.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.IO
Imports System.Windows.Forms

Public Class frmMA5000
    ''' <summary>
    ''' The one converter instance that the load, edit and new flows read and replace; the property
    ''' below exposes it.
    ''' </summary>
    Private _unstructuredFileConverter As New ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter

    Private Sub DefinationFileDragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DefinationFileTextBox.DragDrop
        Try
            Dim s As System.Array
            ' FileDrop data is an array of paths; only the first is used, and any failure, such as
            ' a non-array payload, is swallowed.
            s = e.Data.GetData(DataFormats.FileDrop)
            ' Setting the text fires DefinationFileChange, so dropping a file also loads it.
            DefinationFileTextBox.Text = s.GetValue(0).ToString
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DefinationFileDragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DefinationFileTextBox.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Copy is accepted only for file drops, so other drag data shows the no-drop cursor.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub SourceFileDragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragDrop
        Try
            Dim s As System.Array
            s = e.Data.GetData(DataFormats.FileDrop)
            SourceFileTextBox.Text = s.GetValue(0).ToString
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SourceFileDragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DefinationFileChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefinationFileTextBox.TextChanged
        LoadFromTextBox()
    End Sub

    Private Sub SourceFileChnage(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceFileTextBox.TextChanged
        ' Preview is enabled only when both paths are non-blank, for example "a.def" and "   "
        ' leaves it disabled. This handler runs only when the source path changes.
        btnPreview.Enabled = Not (DefinationFileTextBox.Text.Trim = "") And Not (SourceFileTextBox.Text.Trim = "")
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        ' Each check returns False to cancel the edit; what it shows to the user is left to
        ' ValidateSourceFile.
        If (ValidateSourceFile(DefinationFileTextBox.Text.ToString, "Definition File") = False) Then
            Exit Sub
        End If

        If (ValidateSourceFile(SourceFileTextBox.Text.ToString, "Source File") = False) Then
            Exit Sub
        End If

        ' The Excel format check runs only when the combo box reads "Excel File", the label that
        ' LoadFromTextBox sets for type "E".
        If (SourceFileTypeComboBox.Text = "Excel File") Then
            If (CheckExcelFormat(SourceFileTextBox.Text.ToString) = False) Then
                Dim sError As New ErrorWindow
                sError.BriefErrorMessage = "Invalid excel format or the excel file is password-protected!"
                sError.DetailedErrorMessage = SourceFileTextBox.Text.ToString() & vbCrLf & "Invalid excel format or the excel file is password-protected!"
                sError.ShowDialog()
                Exit Sub
            End If
        End If

        unstructuredFileConverter.DefinitionFile = DefinationFileTextBox.Text
        Dim clonedConverter As New ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter
        ' The clone is taken before any edit, so frmMA5003 receives the pre-edit state as
        ' originalUnstructuredFileConverter.
        CloneUnstructuredFileConverter(unstructuredFileConverter, clonedConverter)


        'Create new file for editing
        Dim editFilePath As String = unstructuredFileConverter.DefinitionFile + ".edit"
        Try
            ' File.Copy without overwrite throws if the destination exists, so any earlier ".edit"
            ' copy is removed first; a failed delete is ignored here.
            File.Delete(editFilePath)
        Catch ex As Exception

        End Try

        Try
            File.Copy(unstructuredFileConverter.DefinitionFile, editFilePath)
        Catch ex As Exception
            ' One retry of delete and copy; if that also fails, the error window is shown and the
            ' edit is abandoned before the converter is pointed at the copy.
            Try
                File.Delete(editFilePath)
                File.Copy(unstructuredFileConverter.DefinitionFile, editFilePath)
            Catch ex2 As Exception
                Dim sCopyError As New ErrorWindow
                sCopyError.BriefErrorMessage = "Unable to create the edit copy of the definition file!"
                sCopyError.DetailedErrorMessage = editFilePath & vbCrLf & ex2.Message
                sCopyError.ShowDialog()
                Exit Sub
            End Try
        End Try

        unstructuredFileConverter.DefinitionFile = editFilePath

        ' Line breaks become "^" so the description is stored on one line, for example "a" CRLF
        ' "b" becomes "a^b"; LoadFromTextBox reverses this.
        Dim defDecS As String = DefinitionDescriptionTextBox.Text.Replace(vbCrLf, "^")
        unstructuredFileConverter.DefinitionDesc = defDecS
        unstructuredFileConverter.SourceFile = SourceFileTextBox.Text


        'Open the further form
        Dim definationSetup As New frmMA5003
        definationSetup.UserID = UserID
        definationSetup.definationFilePath = unstructuredFileConverter.DefinitionFile
        definationSetup.unstructuredFileConverter = unstructuredFileConverter
        definationSetup.originalUnstructuredFileConverter = clonedConverter
        ' The form stays hidden while the modal editor is open and is shown again when it returns.
        Me.Visible = False


        Dim ret As Windows.Forms.DialogResult = definationSetup.ShowDialog()
        Me.Visible = True
        ' Yes adopts the editor's converter and reloads from its definition file. No reloads from
        ' the text box path, which also resets DefinitionFile away from the ".edit" copy. OK
        ' adopts the converter without refreshing the text boxes. Any other result leaves the
        ' field as it is.
        If ret = Windows.Forms.DialogResult.Yes Then
            unstructuredFileConverter = definationSetup.unstructuredFileConverter
            DefinationFileTextBox.Text = unstructuredFileConverter.DefinitionFile
            LoadFromTextBox()
        ElseIf ret = Windows.Forms.DialogResult.No Then
            LoadFromTextBox()
        ElseIf ret = Windows.Forms.DialogResult.OK Then
            unstructuredFileConverter = definationSetup.unstructuredFileConverter
        End If
        definationSetup.Dispose()

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnDefinationFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefinationFile.Click
        Dim ret As Windows.Forms.DialogResult
        ret = DefinationOpenFileDialog.ShowDialog()
        If ret <> Windows.Forms.DialogResult.Cancel Then
            DefinationFileTextBox.Text = DefinationOpenFileDialog.FileName
        End If
    End Sub

    Private Sub btnSourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourceFile.Click
        Dim ret As Windows.Forms.DialogResult
        ret = SourceOpenFileDialog.ShowDialog()
        If ret <> Windows.Forms.DialogResult.Cancel Then
            SourceFileTextBox.Text = SourceOpenFileDialog.FileName
        End If
    End Sub

    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        'Show the convert Message
        lblConvertMessage.Visible = True
        ' Forces the message label to paint before the validation and preview work block the UI
        ' thread.
        Me.Refresh()

        If (ValidateSourceFile(DefinationFileTextBox.Text.ToString, "definition file") = False) Then
            lblConvertMessage.Visible = False
            Exit Sub
        End If

        If (ValidateSourceFile(SourceFileTextBox.Text.ToString, "source file") = False) Then
            lblConvertMessage.Visible = False
            Exit Sub
        End If

        Dim definationSetup As New frmMA5002
        definationSetup.UserID = UserID
        ' The child gets this form's label itself, not a copy of its text.
        definationSetup.lblConvertMessage = lblConvertMessage
        ' Preview uses the paths of the text boxes validated above.
        definationSetup.DefinitionFile = DefinationFileTextBox.Text
        definationSetup.SourceFile = SourceFileTextBox.Text
        definationSetup.ShowDialog()
        definationSetup.Dispose()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Me.Visible = False
        Dim definationSetup As New frmMA5001
        definationSetup.UserID = UserID
        Dim ret As Windows.Forms.DialogResult = definationSetup.ShowDialog()
        If ret = Windows.Forms.DialogResult.OK Then
            Dim definationSetup2 As New frmMA5003
            definationSetup2.UserID = UserID
            definationSetup2.definationFilePath = definationSetup.unstructuredFileConverter.DefinitionFile
            definationSetup2.unstructuredFileConverter = definationSetup.unstructuredFileConverter
            ' Nothing tells frmMA5003 that there is no earlier state, because this definition is
            ' new.
            definationSetup2.originalUnstructuredFileConverter = Nothing
            Dim ret2 As Windows.Forms.DialogResult = definationSetup2.ShowDialog()

            ' Ignore discards the new definition: a fresh converter is created and all three text
            ' boxes are cleared, and clearing the definition path disables Edit through
            ' LoadFromTextBox.
            If Windows.Forms.DialogResult.Ignore = ret2 Then
                unstructuredFileConverter = New ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter
                DefinationFileTextBox.Text = ""
                DefinitionDescriptionTextBox.Text = ""
                SourceFileTextBox.Text = ""

            Else
                unstructuredFileConverter = definationSetup2.unstructuredFileConverter
                ' Any other result adopts the converter, and setting its path triggers a reload
                ' from that file.
                DefinationFileTextBox.Text = unstructuredFileConverter.DefinitionFile
            End If
            definationSetup2.Dispose()


        End If
        definationSetup.Dispose()

        Me.Visible = True
    End Sub

    Private Sub LoadFromTextBox()
        ' Edit is enabled only for a non-blank definition path; a blank path loads nothing and
        ' leaves the other fields unchanged.
        btnEdit.Enabled = Not (DefinationFileTextBox.Text.Trim = "")

        If (DefinationFileTextBox.Text.Trim = "") Then
            Exit Sub
        End If

        Try
            Dim definationFilePath As String = DefinationFileTextBox.Text
            ' DefinitionFile is set after loading, so the path typed in the box wins over whatever
            ' the loaded file holds.
            unstructuredFileConverter.LoadFromFile(definationFilePath)
            unstructuredFileConverter.DefinitionFile = definationFilePath
            DefinitionDescriptionTextBox.Text = unstructuredFileConverter.DefinitionDesc.Replace("^", vbCrLf)
            ' Filling the source path fires SourceFileChnage, which updates whether Preview is
            ' enabled.
            SourceFileTextBox.Text = unstructuredFileConverter.SourceFile

            ' Type codes map to combo box labels; an unrecognised code leaves the current
            ' selection as it is.
            Select Case (unstructuredFileConverter.SourceFileType)
                Case "E"
                    SourceFileTypeComboBox.Text = "Excel File"
                Case "D"
                    SourceFileTypeComboBox.Text = "Delimited File"
                Case "F"
                    SourceFileTypeComboBox.Text = "Fixed Width File"
            End Select

        Catch ex As Exception
            ' When loading fails, the form falls back to fixed width with an empty description and
            ' source path, and the empty source path disables Preview.
            SourceFileTypeComboBox.Text = "Fixed Width File"
            DefinitionDescriptionTextBox.Text = ""
            SourceFileTextBox.Text = ""
        End Try
    End Sub

    Public Property unstructuredFileConverter() As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter
        Get
            Return _unstructuredFileConverter
        End Get
        Set(ByVal value As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter)
            _unstructuredFileConverter = value
        End Set
    End Property

    Private _UserID As String

    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    Private Sub frmMA5000_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The user name is taken from frmLogin when the form loads and is passed on to every child
        ' form this form opens.
        UserID = frmLogin.GsUserName


    End Sub
End Class
