' Lets the user choose a source file by browsing or by dragging it onto the text box, and guesses
' from its path whether it is an Excel file. Changing the text enables or disables Next and resets
' the type combo. On Next the file is validated, and a fresh converter is filled with the source
' type, path, description and creation time. The converter is saved to a hidden ".mdt.new" file
' beside the source, and the form closes with OK so the caller can read the converter through its
' property.
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.IO


Public Class frmMA5001

    Private _unstructuredFileConverter As New UnstructuredFileConverter.UnstructuredFileConverter
    Private _UserID As String

#Region "Drap Drop File"

    ''' <summary>
    ''' Only the first dropped path is used; any failure while reading the drop data is swallowed
    ''' and leaves the text unchanged.
    ''' </summary>
    Private Sub SourceFileDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragDrop
        Try
            Dim fn As Array
            fn = CType(e.Data.GetData(DataFormats.FileDrop), Array)
            SourceFileTextBox.Text = fn.GetValue(0).ToString
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The copy cursor appears only for file drops, so other drag data never reaches
    ''' SourceFileDragDrop.
    ''' </summary>
    Private Sub SourceFileDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragEnter
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region
#Region "Form Event"
    Private Sub SourceFileTextChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourceFileTextBox.TextChanged

        btnNext.Enabled = (SourceFileTextBox.Text.Trim <> "")

        ' The ".xls" match is case-insensitive and can fall anywhere in the path, so
        ' "C:\data\Book.XLSX" selects index 0; an empty path or any other path selects index 2.
        If SourceFileTextBox.Text.Trim = "" Then
            SourceFileTypeComboBox.SelectedIndex = 2
        ElseIf (SourceFileTextBox.Text.ToLower.IndexOf(".xls") <> -1) Or (SourceFileTextBox.Text.ToUpper.IndexOf(".XLS") <> -1) Then
            SourceFileTypeComboBox.SelectedIndex = 0
        Else
            SourceFileTypeComboBox.SelectedIndex = 2
        End If
    End Sub

    Private Sub btnSourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourceFile.Click
        If SourceOpenFileDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
            SourceFileTextBox.Text = SourceOpenFileDialog.FileName
        End If
    End Sub

    Private Sub frmMA5001_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SourceFileTextBox.Focus()
        ' This matches the index SourceFileTextChange picks for empty text.
        SourceFileTypeComboBox.SelectedIndex = 2
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        Dim DefinitionFile As String
        Dim FileInfo As FileInfo

        ' If validation fails, the handler exits and no definition file is created.
        If Not UnstructureFileConverterCommonFunc.ValidateSourceFile(SourceFileTextBox.Text, "Source File") Then Exit Sub

        ' The format check runs only for "Excel File"; on failure an error window is shown and the
        ' handler stops before anything is written.
        If SourceFileTypeComboBox.Text = "Excel File" Then
            If Not UnstructureFileConverterCommonFunc.CheckExcelFormat(SourceFileTextBox.Text) Then
                Dim showmessage As New ZALVALIX.MAGIC.Common.ErrorWindow
                showmessage.BriefErrorMessage = "Invalid excel format or the excel file is password-protected!"
                showmessage.DetailedErrorMessage = SourceFileTextBox.Text & vbCrLf & "Invalid excel format or the excel file is password-protected!"
                showmessage.ShowDialog()
                Exit Sub
            End If
        End If

        ' A new converter replaces the property on each attempt, so values from an earlier attempt
        ' do not carry over.
        unstructuredFileConverter = New UnstructuredFileConverter.UnstructuredFileConverter

        With unstructuredFileConverter
            ' Any other combo text leaves SourceFileType at whatever the new converter holds by
            ' default.
            Select Case SourceFileTypeComboBox.Text
                Case "Excel File"
                    .SourceFileType = "E"
                Case "Delimited File"
                    .SourceFileType = "D"
                Case "Fixed Width File"
                    .SourceFileType = "F"
            End Select

            .SourceFile = SourceFileTextBox.Text
            ' Line breaks are stored as "^" so the description stays on one line.
            .DefinitionDesc = DefinitionDescriptionTextBox.Text.Replace(vbCrLf, "^")

            FileInfo = New FileInfo(SourceFileTextBox.Text)
            ' Every occurrence of the extension text in the name is replaced, so "C:\in\data.csv"
            ' gives "C:\in\data.mdt.new".
            DefinitionFile = Path.Combine(FileInfo.DirectoryName, FileInfo.Name.Replace(FileInfo.Extension, ".mdt.new"))
            Try
                ' Delete errors are ignored so that the save still goes ahead.
                System.IO.File.Delete(DefinitionFile)
            Catch ex As Exception
            End Try

            .CreatedDate = System.DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt")
            .DefinitionFile = DefinitionFile

            .SaveToFile(DefinitionFile)

            Dim fi As New FileInfo(DefinitionFile)
            ' The hidden flag is set after SaveToFile, because the file must exist before its
            ' attributes can be changed.
            fi.Attributes = fi.Attributes Or FileAttributes.Hidden

            ' An OK result tells the caller that unstructuredFileConverter now holds the saved
            ' definition.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            fi = New FileInfo("C:\")
            Me.Close()
        End With
    End Sub

#End Region


    Property unstructuredFileConverter() As UnstructuredFileConverter.UnstructuredFileConverter
        Get
            Return _unstructuredFileConverter
        End Get
        Set(ByVal value As UnstructuredFileConverter.UnstructuredFileConverter)
            _unstructuredFileConverter = value
        End Set
    End Property

    Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property
End Class
