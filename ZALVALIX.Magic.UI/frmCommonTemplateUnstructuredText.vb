' Collects three paths for converting an unstructured file: a source file, a definition file and
' an intermediate output file, each filled by a browse dialog or by dropping a file on its
' textbox. Dropped files are screened twice: the drag-enter handlers accept any file drop, and the
' drop handlers keep only the first existing path with an allowed extension. Validation uses the
' shared errorPvd provider and the IsValid field. The intermediate file must be named and must be
' missing or empty. When all three checks pass, Proceed runs the converter and hands its output to
' frmCommonTemplateText inside the same MDI parent, then hides this form.
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.BorderStyle
Imports System.Drawing.Color
Imports System.Windows.Forms.AnchorStyles
Imports System.Windows.Forms.CheckState
Imports System.Windows.Forms.FormBorderStyle
Imports System.Windows.Forms.FormStartPosition
Imports System.Windows.Forms.MessageBoxButtons
Imports System.Windows.Forms.MessageBoxIcon

Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.Resources

Public Class frmCommonTemplateUnstructuredText
    ''' <summary>
    ''' Set by btnProceed_Click: it starts True and any failed field check sets it to False.
    ''' </summary>
    Dim IsValid As Boolean

    ''' <summary>
    ''' Shared by all instances; dialog filters and error texts are looked up in it by key.
    ''' </summary>
    Private Shared MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly) 'Create a resource manager to read msg from when throwing exception

    ''' <summary>
    ''' Clears the two input paths and ensures the configured intermediate file exists, creating it
    ''' empty if missing. An empty file still passes ValidateIntermediaryFile, whose length check
    ''' accepts zero bytes.
    ''' </summary>
    Private Sub frmCommonTemplateUnstructuredText_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        textSourceFile.Text = ""
        textDefinitionFile.Text = ""

        If (Not System.IO.File.Exists(My.Settings.IntermediateFile)) Then
            System.IO.File.Create(My.Settings.IntermediateFile).Dispose()
        End If
        textIntermediaryFile.Text = My.Settings.IntermediateFile

        ' MdiParent must be set before the form loads, because it is read here without a check.
        ' For example, a parent 1274 wide and 822 high gives Left 400 and Top 200.
        Me.Left = (Me.MdiParent.Width - 474) / 2
        Me.Top = (Me.MdiParent.Height - 222) / 3
    End Sub

    ''' <summary>
    ''' Checks only that the drag carries a file list, not the file type. The extension is checked
    ''' later, in each DragDrop handler.
    ''' </summary>
    Private Function IsInSupportedFormat(ByVal e As DragEventArgs) As Boolean
        Dim result As Boolean = False
        For Each form As String In e.Data.GetFormats()
            If form = DataFormats.FileDrop Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

    Private Sub buttonBrowseSourceFile_Click(sender As System.Object, e As System.EventArgs) Handles buttonBrowseSourceFile.Click
        Dim dlgOpenFile As New OpenFileDialog
        dlgOpenFile.Filter = (MsgReader.GetString("E10000023"))
        dlgOpenFile.Multiselect = False
        dlgOpenFile.InitialDirectory = My.Settings.SampleSourceFolder
        dlgOpenFile.CheckFileExists = True
        dlgOpenFile.CheckPathExists = True

        If dlgOpenFile.ShowDialog(Me) = DialogResult.OK Then
            textSourceFile.Text = dlgOpenFile.FileName
        End If
        dlgOpenFile.Dispose()
    End Sub

    ''' <summary>
    ''' Copy shows the drop cursor, and None refuses the drop, so DragDrop is raised only for file
    ''' lists.
    ''' </summary>
    Private Sub textSourceFile_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles textSourceFile.DragEnter
        e.Effect = IIf(IsInSupportedFormat(e), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub textSourceFile_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles textSourceFile.DragDrop
        Dim result As String = ""
        textSourceFile.Focus()
        ' File.Exists is False for folders, so the loop keeps the first dropped item that is an
        ' existing file. If no item qualifies, result stays "" and fails the extension test below,
        ' leaving the textbox unchanged.
        Dim arrayOfFiles As String() = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
        For Each filePath As String In arrayOfFiles
            If System.IO.File.Exists(filePath) Then
                result = filePath
                Exit For
            End If
        Next 'Text files and Excels
        ' Case-insensitive, so "DATA.CSV" is accepted. A dropped ".docx" leaves the previous path
        ' in place.
        If Not (result.EndsWith(".txt", StringComparison.InvariantCultureIgnoreCase) Or result.EndsWith(".xls", StringComparison.InvariantCultureIgnoreCase) Or result.EndsWith(".csv", StringComparison.InvariantCultureIgnoreCase)) Then
            Exit Sub
        End If

        textSourceFile.Text = result
    End Sub

    Private Sub buttonBrowseDefinitionFile_Click(sender As System.Object, e As System.EventArgs) Handles buttonBrowseDefinitionFile.Click
        Dim dlgOpenFile As New OpenFileDialog
        dlgOpenFile.Filter = (MsgReader.GetString("E10000024"))
        dlgOpenFile.Multiselect = False
        dlgOpenFile.InitialDirectory = My.Settings.SampleSourceFolder
        dlgOpenFile.CheckFileExists = True
        dlgOpenFile.CheckPathExists = True

        If dlgOpenFile.ShowDialog(Me) = DialogResult.OK Then
            textDefinitionFile.Text = dlgOpenFile.FileName
        End If
        dlgOpenFile.Dispose()
    End Sub

    Private Sub textDefinitionFile_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles textDefinitionFile.DragEnter
        e.Effect = IIf(IsInSupportedFormat(e), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub textDefinitionFile_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles textDefinitionFile.DragDrop
        Dim result As String = ""
        textDefinitionFile.Focus()

        Dim arrayOfFiles As String() = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
        For Each filePath As String In arrayOfFiles
            If System.IO.File.Exists(filePath) Then
                result = filePath
                Exit For
            End If
        Next
        'Defiinition file
        If Not result.EndsWith(".MDT", StringComparison.InvariantCultureIgnoreCase) Then
            Exit Sub
        End If

        textDefinitionFile.Text = result
    End Sub

    Private Sub buttonIntermediaryFile_Click(sender As System.Object, e As System.EventArgs) Handles buttonIntermediaryFile.Click
        Dim dlgSaveFile As New SaveFileDialog  'SaveFileDialog for selecting file name to save
        dlgSaveFile.Filter = (MsgReader.GetString("E10000025"))
        dlgSaveFile.InitialDirectory = My.Settings.SampleSourceFolder
        ' The current file is preselected only if it already exists on disk. Otherwise the dialog
        ' opens with no file name.
        If textIntermediaryFile.Text <> "" Then  ' add the existing filename to dialog when user click Browse button, if the textbox is not empty
            If System.IO.File.Exists(textIntermediaryFile.Text) Then
                dlgSaveFile.FileName = textIntermediaryFile.Text  'DialogName to be displayed as root file in dialog 
            End If
        End If
        dlgSaveFile.CheckPathExists = True

        If dlgSaveFile.ShowDialog(Me) = DialogResult.OK Then
            textIntermediaryFile.Text = dlgSaveFile.FileName
        End If
        dlgSaveFile.Dispose()
        ' Runs even when the dialog is cancelled, so the current text is always rechecked.
        ValidateIntermediaryFile()
    End Sub

    Private Sub textIntermediaryFile_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles textIntermediaryFile.DragEnter
        e.Effect = IIf(IsInSupportedFormat(e), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub textIntermediaryFile_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles textIntermediaryFile.DragDrop
        Dim result As String = ""
        textIntermediaryFile.Focus()

        Dim arrayOfFiles As String() = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
        For Each filePath As String In arrayOfFiles
            If System.IO.File.Exists(filePath) Then
                result = filePath
                Exit For
            End If
        Next
        ' Only .txt files are taken as the intermediate target. This handler does not validate the
        ' file; the Leave handler does once focus moves on, since the textbox was focused above.
        If Not result.EndsWith(".txt", StringComparison.InvariantCultureIgnoreCase) Then
            Exit Sub
        End If

        textIntermediaryFile.Text = result
    End Sub

    ''' <summary>
    ''' Returns True only for a non-blank path that either does not exist yet or points to a
    ''' zero-byte file. A blank path or a file with content, for example 120 bytes, sets an error on
    ''' the textbox and returns False, so existing output is never reused. Each branch sets or
    ''' clears the error marker itself.
    ''' </summary>
    Private Function ValidateIntermediaryFile() As Boolean

        If textIntermediaryFile.Text.Trim() = String.Empty Then
            errorPvd.SetError(textIntermediaryFile, (MsgReader.GetString("E10000026")))
            Return False
        Else
            errorPvd.SetError(textIntermediaryFile, "")

            If System.IO.File.Exists(textIntermediaryFile.Text.Trim()) Then
                Dim fInfo As System.IO.FileInfo
                fInfo = New System.IO.FileInfo(textIntermediaryFile.Text.Trim())
                If fInfo.Length > 0 Then
                    errorPvd.SetError(textIntermediaryFile, (MsgReader.GetString("E10000027")))
                    Return False
                Else
                    errorPvd.SetError(textIntermediaryFile, "")  'Remove the error from textbox
                End If
            Else
                errorPvd.SetError(textIntermediaryFile, "")
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Every field is checked without stopping early, so all missing inputs are marked at the same
    ''' time before any conversion is tried.
    ''' </summary>
    Private Sub btnProceed_Click(sender As System.Object, e As System.EventArgs) Handles btnProceed.Click
        IsValid = True

        If textSourceFile.Text.Trim() = String.Empty Then
            errorPvd.SetError(textSourceFile, (MsgReader.GetString("E10000028")))
            IsValid = False
        Else
            errorPvd.SetError(textSourceFile, "")
        End If

        If textDefinitionFile.Text.Trim() = String.Empty Then
            errorPvd.SetError(textDefinitionFile, (MsgReader.GetString("E10000029")))
            IsValid = False
        Else
            errorPvd.SetError(textDefinitionFile, "")
        End If

        If Not ValidateIntermediaryFile() Then
            IsValid = False
        End If

        If IsValid = True Then

            Dim oUnstructuredFileConverter As New UnstructuredFileConverter.UnstructuredFileConverter
            ' The definition path is set on the converter here and is also passed to the
            ' conversion call, along with the user name from frmLogin.
            oUnstructuredFileConverter.DefinitionFile = textDefinitionFile.Text.Trim()
            Try
                Dim interFile As String
                interFile = textIntermediaryFile.Text.Trim()
                Dim bConverted As Boolean
                bConverted = oUnstructuredFileConverter.UnstructuredFileConverter(frmLogin.GsUserName, textDefinitionFile.Text, textSourceFile.Text.Trim(), interFile, "D", ";", "{""}") ' pass userid, defination file, sourcefile, intermediate file, region code and xml mask

                'If convert success
                If bConverted = True Then

                    ' The result form is the shared default instance. It joins this form's MDI
                    ' parent and opens maximized, and ShowDetail receives the intermediate file
                    ' the converter wrote. This form is hidden, not closed.
                    frmCommonTemplateText.MdiParent = Me.MdiParent
                    frmCommonTemplateText.Show()
                    frmCommonTemplateText.WindowState = System.Windows.Forms.FormWindowState.Maximized

                    frmCommonTemplateText.ShowDetail(interFile, textDefinitionFile.Text)
                    Me.Visible = False
                End If

            Catch exp As System.IO.IOException
                ' For I/O failures, such as a file in use, the exception's own message is shown.
                ' Any other failure shows fixed resource text. In both cases the exception is also
                ' passed to the exception manager.
                ZALVALIXExceptionManager.LogAndShowError("Error", exp.Message)
                ZALVALIXExceptionManager.HandleException(exp)
            Catch ex As Exception
                ZALVALIXExceptionManager.LogAndShowError((MsgReader.GetString("E10000031")), (MsgReader.GetString("E10000030")))
                ZALVALIXExceptionManager.HandleException(ex)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Revalidates whenever focus leaves the textbox, which also covers paths that were typed or
    ''' dropped.
    ''' </summary>
    Private Sub textIntermediaryFile_Leave(sender As System.Object, e As System.EventArgs) Handles textIntermediaryFile.Leave
        ValidateIntermediaryFile()
    End Sub
End Class
