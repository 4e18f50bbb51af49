Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.IO

''' <summary>
''' Definition editor opened by frmMA5000 for New (on the hidden ".mdt.new" draft) and Edit (on
''' the ".edit" copy). The tree lists identifiers and columns; the text editor (fixed width) or
''' the grid editor (delimited and Excel) shows the source, and the property boxes edit the
''' selected item. The editor controls call this form late-bound. Returns Yes once saved, Ignore
''' when a new definition is dropped and No when an edit is dropped.
''' </summary>
Public Class frmMA5003

    Private _unstructuredFileConverter As UnstructuredFileConverter.UnstructuredFileConverter
    Private _originalUnstructuredFileConverter As UnstructuredFileConverter.UnstructuredFileConverter
    Private _definationFilePath As String
    Private _UserID As String
    Private _identifier As Identifier
    Private _column As Column
    Private _fileType As String
    Private _isLoading As Boolean = False

#Region "Properties"

    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' The working file the editor was opened on: the ".mdt.new" draft or the ".edit" copy.
    ''' </summary>
    Public Property definationFilePath() As String
        Get
            Return _definationFilePath
        End Get
        Set(ByVal value As String)
            _definationFilePath = value
        End Set
    End Property

    Public Property unstructuredFileConverter() As UnstructuredFileConverter.UnstructuredFileConverter
        Get
            Return _unstructuredFileConverter
        End Get
        Set(ByVal value As UnstructuredFileConverter.UnstructuredFileConverter)
            _unstructuredFileConverter = value
        End Set
    End Property

    ''' <summary>
    ''' The definition as it was before editing; Nothing for a new definition.
    ''' </summary>
    Public Property originalUnstructuredFileConverter() As UnstructuredFileConverter.UnstructuredFileConverter
        Get
            Return _originalUnstructuredFileConverter
        End Get
        Set(ByVal value As UnstructuredFileConverter.UnstructuredFileConverter)
            _originalUnstructuredFileConverter = value
        End Set
    End Property

#End Region

#Region "Form Event"

    Private Sub frmMA5003_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isLoading = True
        _fileType = unstructuredFileConverter.SourceFileType

        UcTextEditor1.Visible = (_fileType = "F")
        UcGridEditor1.Visible = (_fileType <> "F")

        If _fileType = "F" Then
            UcTextEditor1.sourceFilePath = unstructuredFileConverter.SourceFile
            If Not UcTextEditor1.ReadSourceFile() Then
                UnstructureFileConverterCommonFunc.ShowErrorMsg("Can't read source file.", UcTextEditor1.errorMsg)
            End If
        Else
            UcGridEditor1.TreeView1 = DefinitionTreeView
            UcGridEditor1.sourceFilePath = unstructuredFileConverter.SourceFile
            UcGridEditor1.SetObjectPoint(Nothing, Nothing, unstructuredFileConverter.IdentifierCollection, _
                                         unstructuredFileConverter.ColumnCollection, unstructuredFileConverter)
            If Not UcGridEditor1.ReadSourceFile() Then
                UnstructureFileConverterCommonFunc.ShowErrorMsg("Can't read source file.", unstructuredFileConverter.SourceFile)
            End If
            ' A new delimited or Excel definition starts with one detail identifier and a column
            ' for each field of the source.
            If unstructuredFileConverter.IdentifierCollection.Count = 0 Then
                UcGridEditor1.AutoCreateNew()
            End If
        End If
        _isLoading = False

        BuildTree()
        If unstructuredFileConverter.IdentifierCollection.Count > 0 Then
            SelectObject(unstructuredFileConverter.IdentifierCollection(0))
        Else
            ' With no identifier yet, a click on a source line offers to create one.
            If _fileType = "F" Then UcTextEditor1.SetObjectPoint(New Identifier, Nothing, unstructuredFileConverter.IdentifierCollection)
        End If
    End Sub

    Private Sub frmMA5003_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.Yes Then Exit Sub

        If IsChanged() Then
            If MessageBox.Show("Data has been changed. Do you want to close without saving?", "Unstructured File Converter", _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        DiscardWorkingFile()
        ' frmMA5000 drops a new definition on Ignore and reloads an edited one on No.
        Me.DialogResult = IIf(originalUnstructuredFileConverter Is Nothing, Windows.Forms.DialogResult.Ignore, Windows.Forms.DialogResult.No)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Not CloseEditing() Then Exit Sub

        Dim errorText As String = CheckDefinition()
        If errorText <> "" Then
            UnstructureFileConverterCommonFunc.ShowErrorMsg("Definition file is not saved.", errorText)
            Exit Sub
        End If

        Dim targetFile As String = GetTargetFile()
        ' A new definition asks where to save, starting from the name frmMA5001 derived.
        If originalUnstructuredFileConverter Is Nothing Then
            DefinitionSaveFileDialog.InitialDirectory = Path.GetDirectoryName(targetFile)
            DefinitionSaveFileDialog.FileName = Path.GetFileName(targetFile)
            If DefinitionSaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
            targetFile = DefinitionSaveFileDialog.FileName
        End If

        Try
            SaveDefinition(targetFile)
            Me.DialogResult = Windows.Forms.DialogResult.Yes
            Me.Close()
        Catch ex As Exception
            UnstructureFileConverterCommonFunc.ShowErrorMsg("Definition file is not saved.", ex.Message)
        End Try
    End Sub

    Private Sub btnNewIdentifier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewIdentifier.Click
        CreateNewIdentifier()
    End Sub

    Private Sub btnNewColumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewColumn.Click
        If _identifier Is Nothing OrElse _identifier.IDNo Is Nothing Then
            UnstructureFileConverterCommonFunc.ShowErrorMsg("Please select an identifier first.", "A column belongs to an identifier.")
            Exit Sub
        End If
        CreateNewColumn(_identifier.IDNo)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim node As TreeNode = DefinitionTreeView.SelectedNode
        If GetNodeObject(node) Is Nothing Then Exit Sub

        If MessageBox.Show("Do you want to delete " & node.Text & "?", "Unstructured File Converter", _
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            DeleteObject(GetNodeObject(node))
        End If
    End Sub

#End Region

#Region "Tree and Selection"

    Private Sub DefinitionTreeView_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles DefinitionTreeView.BeforeSelect
        If _isLoading Then Exit Sub
        ' The item being left must pass its property box checks first.
        If Not CloseEditing() Then e.Cancel = True
    End Sub

    Private Sub DefinitionTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DefinitionTreeView.AfterSelect
        If _isLoading Then Exit Sub
        Dim nodeObject As Object = GetNodeObject(e.Node)
        If nodeObject IsNot Nothing Then
            ShowObject(nodeObject)
        End If
    End Sub

    ''' <summary>
    ''' The n-th node under a root stands for the n-th identifier or column, also when the grid
    ''' editor rebuilds the nodes itself (RefreshIdentifierColumnCollection).
    ''' </summary>
    Private Function GetNodeObject(ByVal node As TreeNode) As Object
        If node Is Nothing OrElse node.Parent Is Nothing Then Return Nothing
        If node.Parent.Name = "IdentifiersRootNode" AndAlso node.Index < unstructuredFileConverter.IdentifierCollection.Count Then
            Return unstructuredFileConverter.IdentifierCollection(node.Index)
        ElseIf node.Parent.Name = "ColumnsRootNode" AndAlso node.Index < unstructuredFileConverter.ColumnCollection.Count Then
            Return unstructuredFileConverter.ColumnCollection(node.Index)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Node texts follow the grid editor's: "ID1 || [ pattern , Detail ]" and
    ''' "Column1 || [ ID1 , Text ] ".
    ''' </summary>
    Private Function GetNodeText(ByVal nodeObject As Object) As String
        If TypeOf nodeObject Is Identifier Then
            Dim bIdentifier As Identifier = CType(nodeObject, Identifier)
            Return bIdentifier.IDNo + " || [ " + NothingToString(bIdentifier.IDString).Trim + " , " + GetIdentifierTypeName(bIdentifier.IDType) + " ]"
        Else
            Dim bColumn As Column = CType(nodeObject, Column)
            Return bColumn.ColName + " || [ " + bColumn.IDNo + " , " + GetColumnDataTypeName(bColumn.ColDataType) + " ] "
        End If
    End Function

    Public Sub BuildTree()
        Dim wasLoading As Boolean = _isLoading
        _isLoading = True
        Dim identifierRoot As TreeNode = DefinitionTreeView.Nodes("IdentifiersRootNode")
        Dim columnRoot As TreeNode = DefinitionTreeView.Nodes("ColumnsRootNode")
        identifierRoot.Nodes.Clear()
        columnRoot.Nodes.Clear()
        For Each bIdentifier As Identifier In unstructuredFileConverter.IdentifierCollection
            identifierRoot.Nodes.Add(GetNodeText(bIdentifier))
        Next
        For Each bColumn As Column In unstructuredFileConverter.ColumnCollection
            columnRoot.Nodes.Add(GetNodeText(bColumn))
        Next
        DefinitionTreeView.ExpandAll()
        _isLoading = wasLoading
    End Sub

    Private Sub RefreshNodeTexts()
        For Each rootNode As TreeNode In DefinitionTreeView.Nodes
            For Each node As TreeNode In rootNode.Nodes
                If GetNodeObject(node) IsNot Nothing Then node.Text = GetNodeText(GetNodeObject(node))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Selects the item's node, which shows it through AfterSelect.
    ''' </summary>
    Public Sub SelectObject(ByVal nodeObject As Object)
        For Each rootNode As TreeNode In DefinitionTreeView.Nodes
            For Each node As TreeNode In rootNode.Nodes
                If GetNodeObject(node) Is nodeObject Then
                    If DefinitionTreeView.SelectedNode Is node Then
                        ShowObject(nodeObject)
                    Else
                        DefinitionTreeView.SelectedNode = node
                    End If
                    Exit Sub
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Makes the item current: its property box is filled and the editor paints it.
    ''' </summary>
    Private Sub ShowObject(ByVal nodeObject As Object)
        If TypeOf nodeObject Is Identifier Then
            _identifier = CType(nodeObject, Identifier)
            _column = Nothing
            UcColumnsProperty1.Visible = False
            UcIdentifierProperty1.FillData(_identifier, _fileType)
            UcIdentifierProperty1.Visible = True
        Else
            _column = CType(nodeObject, Column)
            _identifier = FindIdentifier(_column.IDNo)
            UcIdentifierProperty1.Visible = False
            UcColumnsProperty1.FillData(_column, unstructuredFileConverter.IdentifierCollection, _fileType)
            UcColumnsProperty1.Visible = True
        End If
        SetEditorObject()
    End Sub

    Private Sub SetEditorObject()
        Dim bIdentifier As Identifier = _identifier
        If bIdentifier Is Nothing Then bIdentifier = New Identifier
        If _fileType = "F" Then
            UcTextEditor1.SetObjectPoint(bIdentifier, _column, unstructuredFileConverter.IdentifierCollection)
        Else
            UcGridEditor1.SetObjectPoint(bIdentifier, _column, unstructuredFileConverter.IdentifierCollection, _
                                         unstructuredFileConverter.ColumnCollection, unstructuredFileConverter)
        End If
    End Sub

    ''' <summary>
    ''' Takes the editor's and the visible property box's values into the current item. False
    ''' when the property box refuses them.
    ''' </summary>
    Public Function CloseEditing() As Boolean
        If _identifier IsNot Nothing AndAlso _identifier.IDNo IsNot Nothing Then
            If _fileType = "F" Then
                UcTextEditor1.CloseEdit()
            Else
                UcGridEditor1.CloseEdit()
            End If
        End If
        If UcColumnsProperty1.Visible AndAlso _column IsNot Nothing Then
            If Not UcColumnsProperty1.CloseEdit() Then Return False
        ElseIf UcIdentifierProperty1.Visible AndAlso _identifier IsNot Nothing Then
            If Not UcIdentifierProperty1.CloseEdit() Then Return False
        End If
        RefreshNodeTexts()
        Return True
    End Function

    Private Function FindIdentifier(ByVal idNo As String) As Identifier
        For Each bIdentifier As Identifier In unstructuredFileConverter.IdentifierCollection
            If bIdentifier.IDNo = idNo Then Return bIdentifier
        Next
        Return Nothing
    End Function

#End Region

#Region "Called by the editor and property controls"

    ''' <summary>
    ''' The first of prefix1, prefix2, ... not yet used as an identifier ID ("Identifier") or a
    ''' column name ("Column").
    ''' </summary>
    Public Function GetNewIDNo(ByVal prefix As String, ByVal objectType As String) As String
        Dim index As Integer = 1
        Dim used As Boolean
        Do
            used = False
            If objectType = "Identifier" Then
                For Each bIdentifier As Identifier In unstructuredFileConverter.IdentifierCollection
                    If bIdentifier.IDNo = prefix & index.ToString Then used = True
                Next
            Else
                For Each bColumn As Column In unstructuredFileConverter.ColumnCollection
                    If bColumn.ColName = prefix & index.ToString Then used = True
                Next
            End If
            If Not used Then Return prefix & index.ToString
            index += 1
        Loop
    End Function

    Public Sub CreateNewIdentifier()
        If Not CloseEditing() Then Exit Sub

        Dim bIdentifier As New Identifier
        With bIdentifier
            .IDNo = GetNewIDNo("ID", "Identifier")
            .IDString = ""
            .IDType = "D"
            .LineOffset = IIf(_fileType = "F", "0", "1")
        End With
        unstructuredFileConverter.IdentifierCollection.Add(bIdentifier)
        BuildTree()
        SelectObject(bIdentifier)
    End Sub

    Public Sub CreateNewColumn(ByVal idNo As String)
        ' CloseEditing may rename the identifier: the column takes its name after that.
        Dim owner As Identifier = FindIdentifier(idNo)
        If Not CloseEditing() Then Exit Sub
        If owner IsNot Nothing Then idNo = owner.IDNo

        Dim bColumn As New Column
        With bColumn
            .ColName = GetNewIDNo("Column", "Column")
            .ColNo = "0"
            .ColDataType = "T"
            .DataFormat = "Trim"
            .MultiLineEnd = ""
            .Repeat = "0"
            .IDNo = idNo
            .ColLineNo = "0"
            .Start = "0"
            .ColLength = "1"
            .DelimColNo = "0"
            .Delimiter = ""
            .TextQualifier = ""
        End With
        unstructuredFileConverter.ColumnCollection.Add(bColumn)
        BuildTree()
        SelectObject(bColumn)
    End Sub

    Public Sub DeleteObject(ByVal nodeObject As Object)
        If TypeOf nodeObject Is Identifier Then
            Dim bIdentifier As Identifier = CType(nodeObject, Identifier)
            ' The identifier's columns go with it.
            For index As Integer = unstructuredFileConverter.ColumnCollection.Count - 1 To 0 Step -1
                If unstructuredFileConverter.ColumnCollection(index).IDNo = bIdentifier.IDNo Then
                    unstructuredFileConverter.ColumnCollection.RemoveAt(index)
                End If
            Next
            unstructuredFileConverter.IdentifierCollection.Remove(bIdentifier)
        Else
            unstructuredFileConverter.ColumnCollection.Remove(CType(nodeObject, Column))
        End If

        _column = Nothing
        _identifier = Nothing
        UcIdentifierProperty1.Visible = False
        UcColumnsProperty1.Visible = False
        BuildTree()
        If unstructuredFileConverter.IdentifierCollection.Count > 0 Then
            SelectObject(unstructuredFileConverter.IdentifierCollection(0))
        ElseIf _fileType = "F" Then
            UcTextEditor1.SetObjectPoint(New Identifier, Nothing, unstructuredFileConverter.IdentifierCollection)
        End If
    End Sub

    Public Sub RefreshPropertyBox()
        If UcColumnsProperty1.Visible Then
            UcColumnsProperty1.RefreshPropertyBox()
        ElseIf UcIdentifierProperty1.Visible Then
            UcIdentifierProperty1.RefreshPropertyBox()
        End If
        RefreshNodeTexts()
    End Sub

    Public Sub RefreshPaintScreen()
        If _isLoading Then Exit Sub
        If _fileType = "F" Then
            UcTextEditor1.RefreshPaintScreen()
        Else
            UcGridEditor1.RefreshPaintScreen()
        End If
    End Sub

    ''' <summary>
    ''' "Identifier": newName (first name argument) must be no other identifier's ID.
    ''' "Column": newName must be no other column's name under the same identifier.
    ''' </summary>
    Public Function CanUseNewName(ByVal objectType As String, ByVal nodeObject As Object, ByVal firstName As String, _
                                  ByVal originalIdNo As String, ByVal newName As String, ByVal idNo As String) As Boolean
        If objectType = "Identifier" Then
            For Each bIdentifier As Identifier In unstructuredFileConverter.IdentifierCollection
                If bIdentifier IsNot nodeObject AndAlso bIdentifier.IDNo = firstName Then Return False
            Next
        Else
            For Each bColumn As Column In unstructuredFileConverter.ColumnCollection
                If bColumn IsNot nodeObject AndAlso bColumn.IDNo = idNo AndAlso bColumn.ColName = newName Then Return False
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Moves the current column to another identifier, which becomes the one painted.
    ''' </summary>
    Public Function ColumnChangeIdentifier(ByVal idNo As String) As Boolean
        Dim bIdentifier As Identifier = FindIdentifier(idNo)
        If bIdentifier Is Nothing OrElse _column Is Nothing Then Return False
        _identifier = bIdentifier
        _column.IDNo = idNo
        SetEditorObject()
        RefreshNodeTexts()
        Return True
    End Function

    ''' <summary>
    ''' Carries a renamed identifier ID over to its columns.
    ''' </summary>
    Public Sub ChangeIdentifierName(ByVal oldIDNo As String, ByVal newIDNo As String)
        If oldIDNo = newIDNo Then Exit Sub
        For Each bColumn As Column In unstructuredFileConverter.ColumnCollection
            If bColumn.IDNo = oldIDNo Then bColumn.IDNo = newIDNo
        Next
    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Returns what stops the definition being saved: no column, or two fixed-width columns of one
    ''' identifier line whose character ranges overlap. Empty when it can be saved.
    ''' </summary>
    Public Function CheckDefinition() As String
        Dim errorText As String = ""
        Dim columns As ColumnCollection = unstructuredFileConverter.ColumnCollection

        If columns.Count = 0 Then
            Return "No column is defined."
        End If

        If _fileType = "F" Then
            For i As Integer = 0 To columns.Count - 1
                For j As Integer = i + 1 To columns.Count - 1
                    Dim first As Column = columns(i)
                    Dim second As Column = columns(j)
                    If first.IDNo = second.IDNo AndAlso IntegerParse(first.ColLineNo) = IntegerParse(second.ColLineNo) _
                        AndAlso first.ColDataType <> "M" AndAlso second.ColDataType <> "M" _
                        AndAlso IntegerParse(first.Start) < IntegerParse(second.Start) + IntegerParse(second.ColLength) _
                        AndAlso IntegerParse(second.Start) < IntegerParse(first.Start) + IntegerParse(first.ColLength) Then
                        errorText &= "Column '" & first.ColName & "' overlaps column '" & second.ColName & "' on identifier " & first.IDNo & "." & vbCrLf
                    End If
                Next
            Next
        End If
        Return errorText
    End Function

    ''' <summary>
    ''' The saved definition's path: the working file without its ".new" or ".edit" ending.
    ''' </summary>
    Public Function GetTargetFile() As String
        If definationFilePath.EndsWith(".new") Then
            Return definationFilePath.Substring(0, definationFilePath.Length - ".new".Length)
        ElseIf definationFilePath.EndsWith(".edit") Then
            Return definationFilePath.Substring(0, definationFilePath.Length - ".edit".Length)
        End If
        Return definationFilePath
    End Function

    ''' <summary>
    ''' Writes the encrypted definition to targetFile, logs it as created or modified and removes
    ''' the working file.
    ''' </summary>
    Public Sub SaveDefinition(ByVal targetFile As String)
        unstructuredFileConverter.DefinitionFile = targetFile
        unstructuredFileConverter.SaveToFile(targetFile)

        If originalUnstructuredFileConverter Is Nothing Then
            HelperModule.Log_CreateDefinitionFile(UserID, unstructuredFileConverter.SourceFile, targetFile)
        Else
            HelperModule.Log_ModifyDefinitionFile(UserID, unstructuredFileConverter.SourceFile, targetFile)
        End If

        DiscardWorkingFile()
        definationFilePath = targetFile

        ' What is saved becomes the original that later changes are compared with.
        Dim savedConverter As New UnstructuredFileConverter.UnstructuredFileConverter
        CloneUnstructuredFileConverter(unstructuredFileConverter, savedConverter)
        originalUnstructuredFileConverter = savedConverter
    End Sub

    Private Function IsChanged() As Boolean
        If originalUnstructuredFileConverter Is Nothing Then
            Return unstructuredFileConverter.IdentifierCollection.Count > 0 Or unstructuredFileConverter.ColumnCollection.Count > 0
        End If
        Return CheckItChange(originalUnstructuredFileConverter, unstructuredFileConverter)
    End Function

    ''' <summary>
    ''' Removes the ".mdt.new" draft or the ".edit" copy.
    ''' </summary>
    Private Sub DiscardWorkingFile()
        Try
            If definationFilePath <> GetTargetFile() AndAlso File.Exists(definationFilePath) Then
                Dim fi As New FileInfo(definationFilePath)
                fi.Attributes = FileAttributes.Normal
                File.Delete(definationFilePath)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
