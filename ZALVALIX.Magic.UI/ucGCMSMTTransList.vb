Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.GCMS_MT

''' <summary>
''' Lists the money transfer transactions being entered. New and Edit hand a transaction to
''' ucGCMSMTTransDetail; Save writes each transaction to its own file in the Save folder, named
''' with the INI prefix, through GCMSMTTransactionDetail.SaveToFile; Edit from the main menu loads
''' those files back with PopulateTransactionList.
''' </summary>
Public Class ucGCMSMTTransList
    Inherits ucGCMSMTBase

    Private _colDirty As Boolean
    Private _loadedFiles As New List(Of String)
    Private Const SAVE_MODE As String = "Offline"
    Private Const EXT_XML As String = ".xml"

    ''' <summary>
    ''' True when the list holds changes that are not saved yet.
    ''' </summary>
    Public Property PColDirty() As Boolean
        Get
            Return _colDirty
        End Get
        Set(ByVal value As Boolean)
            _colDirty = value
        End Set
    End Property

    ''' <summary>
    ''' The sequence of the transaction at the current position, counted from 1.
    ''' </summary>
    Public ReadOnly Property PGetListMasterIndex() As String
        Get
            Return (GCMSMTTransactionDetailCollectionBindingSource.Position + 1).ToString
        End Get
    End Property

    Public ReadOnly Property PTransactionCollection() As GCMSMTTransactionDetailCollection
        Get
            Return TryCast(GCMSMTTransactionDetailCollectionBindingSource.DataSource, GCMSMTTransactionDetailCollection)
        End Get
    End Property

    Private Sub ucGCMSMTTransList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If PTransactionCollection Is Nothing Then
            ClearTransactionList()
        End If
    End Sub

    ''' <summary>
    ''' Starts an empty list, as Create from the main menu expects.
    ''' </summary>
    Public Sub ClearTransactionList()
        GCMSMTTransactionDetailCollectionBindingSource.DataSource = New GCMSMTTransactionDetailCollection
        _loadedFiles.Clear()
        PColDirty = False
    End Sub

    ''' <summary>
    ''' Loads every saved transaction file of the prefix. status is True when at least one was
    ''' loaded; with none a MagicException reports that there is nothing to edit.
    ''' </summary>
    Public Sub PopulateTransactionList(ByRef status As Boolean)
        Dim colTransDet As New GCMSMTTransactionDetailCollection
        Dim objTransDet As GCMSMTTransactionDetail

        status = False
        Try
            Dim savedFiles() As String = IO.Directory.GetFiles(ContainerForm.PSavedFilePath, ContainerForm.PSaveFilePrefix & "*" & EXT_XML)
            Array.Sort(savedFiles)

            If savedFiles.Length = 0 Then
                Throw New MagicException("No saved transaction found." & vbCrLf & " (" & ContainerForm.PSavedFilePath & ")")
            End If

            _loadedFiles.Clear()
            For Each savedFile As String In savedFiles
                objTransDet = New GCMSMTTransactionDetail
                objTransDet.LoadFromFile(savedFile)
                objTransDet.Sequenc = (colTransDet.Count + 1).ToString
                objTransDet.UnmarkDirty()
                colTransDet.Add(objTransDet)
                _loadedFiles.Add(savedFile)
            Next

            GCMSMTTransactionDetailCollectionBindingSource.DataSource = colTransDet
            PColDirty = False
            status = True

        Catch ex As MagicException
            Throw New MagicException(ex.Message)
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each transaction to the Save folder and logs it. The files loaded or saved before are
    ''' replaced, so deleted transactions leave the folder too. Returns the files written.
    ''' </summary>
    Public Function SaveTransactionList() As List(Of String)
        Dim savedFiles As New List(Of String)
        Dim fileName As String
        Dim stamp As String = DateTime.Now.ToString("yyyyMMddHHmmss")

        For Each loadedFile As String In _loadedFiles
            If IO.File.Exists(loadedFile) Then
                IO.File.Delete(loadedFile)
            End If
        Next
        _loadedFiles.Clear()

        For Each objTransDet As GCMSMTTransactionDetail In PTransactionCollection
            fileName = ContainerForm.PSavedFilePath & ContainerForm.PSaveFilePrefix & stamp & "_" & objTransDet.Sequenc.PadLeft(3, "0"c) & EXT_XML
            objTransDet.SaveToFile(fileName)
            savedFiles.Add(fileName)
            _loadedFiles.Add(fileName)

            If ContainerForm.PModeState = enumProcessMode.EDIT_DELETE Then
                HelperModule.Log_EditMoneyTransfer(frmLogin.GsUserName, SAVE_MODE, fileName)
            Else
                HelperModule.Log_CreateMoneyTransfer(frmLogin.GsUserName, SAVE_MODE, fileName)
            End If
        Next

        PColDirty = False
        Return savedFiles
    End Function

    ''' <summary>
    ''' Removes the current transaction and numbers the rest again from 1.
    ''' </summary>
    Public Sub DeleteCurrentTransaction()
        Dim index As Integer = 1

        GCMSMTTransactionDetailCollectionBindingSource.RemoveCurrent()
        For Each objTransDet As GCMSMTTransactionDetail In PTransactionCollection
            objTransDet.Sequenc = index.ToString
            index += 1
        Next
        GCMSMTTransactionDetailCollectionBindingSource.ResetBindings(False)
        PColDirty = True
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            Dim objTransDet As GCMSMTTransactionDetail
            objTransDet = CType(GCMSMTTransactionDetailCollectionBindingSource.AddNew(), GCMSMTTransactionDetail)
            GCMSMTTransactionDetailCollectionBindingSource.EndEdit()
            ' The new row is the current one: its sequence is its position, and Back on the detail
            ' screen removes the current row.
            GCMSMTTransactionDetailCollectionBindingSource.Position = GCMSMTTransactionDetailCollectionBindingSource.Count - 1

            ContainerForm.PRecordState = frmGCMSMTBase.eRecordState.ENTRY
            ContainerForm.UcGCMSMTTransDetail1.PopulateTransactionDetailNew(objTransDet)
            ContainerForm.ShowTransactionDetail("New")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click, TransactionListDataGridView.CellDoubleClick
        Try
            Dim objTransDet As GCMSMTTransactionDetail
            objTransDet = CType(GCMSMTTransactionDetailCollectionBindingSource.Current, GCMSMTTransactionDetail)
            If objTransDet Is Nothing Then
                Exit Sub
            End If

            ContainerForm.PRecordState = frmGCMSMTBase.eRecordState.EDIT
            ContainerForm.UcGCMSMTTransDetail1.PopulateTransactionDetailEdit(objTransDet)
            ContainerForm.ShowTransactionDetail("Edit")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Try
            If GCMSMTTransactionDetailCollectionBindingSource.Current Is Nothing Then
                Exit Sub
            End If
            If MessageBox.Show("Do you want to delete the selected transaction?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                DeleteCurrentTransaction()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If PTransactionCollection.Count = 0 AndAlso _loadedFiles.Count = 0 Then
                MessageBox.Show("There is no transaction to save.", "MAGIC Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim savedFiles As List(Of String) = SaveTransactionList()
            MessageBox.Show(savedFiles.Count.ToString & " transaction(s) saved to " & ContainerForm.PSavedFilePath, "MAGIC Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If PColDirty Then
            If Not ContainerForm.ConfirmToClose() Then
                Exit Sub
            End If
        End If
        ClearTransactionList()
        ContainerForm.ShowMainMenu()
    End Sub

End Class
