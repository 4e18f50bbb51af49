' User control that loads every row of a table chosen in TableComboBox from a password-protected
' SQL Server Compact database into a grid, deletes all rows of that table, or passes the table
' name to the containing form's edit view. Each database action builds a new connection from the
' shared connection string and opens it. A Finally block closes it and sets the field back to
' Nothing, so no connection outlives one action. MsgReader is only assigned on Load, so the error
' paths in PopulateGrid and the clear handler rely on Load having run first.
Imports System.Data.SqlServerCe
Imports System.Text
Imports System.IO
Imports ZALVALIX.MAGIC.Common

Public Class ucViewDBTable

    ''' <summary>
    ''' Shared, so the path is computed once per type from the MagicDB setting and used by every
    ''' instance.
    ''' </summary>
    Private Shared strDBPath As String = System.IO.Path.Combine(My.Settings.MagicDB, "Excel2DB.sdf")
    ''' <summary>
    ''' The path is wrapped in double quotes so a folder containing spaces or semicolons stays one
    ''' Data Source value.
    ''' </summary>
    Private Shared strConnectionString As String = String.Format("Data Source = ""{0}"";Password='<DB_PASSWORD>';", strDBPath)
    Private Shared MsgReader As System.Resources.ResourceManager
    Private dbCEConnectionString As String = String.Empty
    Private dbCEConnection As SqlCeConnection = Nothing
    Private dbCECommand As SqlCeCommand = Nothing
    
    Private Sub RetrieveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RetrieveButton.Click
        PopulateGrid()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ContainerForm.Close()
    End Sub

    Private Sub ucViewDBTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' MsgReader is shared, so each Load of any instance replaces it for all instances.
        MsgReader = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    End Sub

    Public Sub PopulateGrid()
        Try
            If Not File.Exists(strDBPath) Then Throw New MagicException(MsgReader.GetString("E00041001"))
            ' Under VB comparison rules an unselected combo (Nothing) also equals "", so both
            ' cases raise E00041002.
            If TableComboBox.SelectedItem = "" Then Throw New MagicException(MsgReader.GetString("E00041002"))
            dbCEConnectionString = strConnectionString
            Dim strOriginalDBPath As String = My.Settings.MagicDB + "\Excel2DB.sdf"
            ' EnsureVersion40 runs on an engine for the same connection string before the
            ' connection opens, and only when the file is present.
            Using e As SqlCeEngine = New SqlCeEngine(dbCEConnectionString)
                If File.Exists(strOriginalDBPath) Then
                    frmExcel2DB.EnsureVersion40(e, strOriginalDBPath)
                End If
            End Using
            dbCEConnection = New SqlCeConnection(dbCEConnectionString)
            dbCEConnection.Open()

            Dim strSQL As String
            ' Closing brackets are doubled so the name stays one bracketed identifier; for example
            ' a]b becomes [a]]b].
            strSQL = "SELECT * FROM [" & TableComboBox.SelectedItem.ToString().Replace("]", "]]") & "]"

            Dim dbCE_DataAdapter As New SqlCeDataAdapter(strSQL, dbCEConnection)

            Dim dataSet As New DataSet
            ' The DataTable is named after the selected item, so the next line can fetch it by
            ' that same key.
            dbCE_DataAdapter.Fill(dataSet, TableComboBox.SelectedItem)

            Me.DataGridView.DataSource = dataSet.Tables(Me.TableComboBox.SelectedItem)

        Catch ex As MagicException
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If dbCEConnection IsNot Nothing Then
                If dbCEConnection.State = ConnectionState.Open Then dbCEConnection.Close()
            End If
            ' The field is reset so the next call starts with a new connection.
            dbCEConnection = Nothing
        End Try
    End Sub

    Private Sub EditButton_Click(sender As Object, e As EventArgs) Handles EditButton.Click
        If DataGridView.RowCount <= 0 Then
            MessageBox.Show("There is no data to edit! Please retrieve data first.", "No Data Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' isDirty is cleared after EditData, so anything flagged while loading does not count as a
        ' user change.
        ContainerForm.UcModifyDBTable1.EditData(Me.TableComboBox.SelectedItem)
        ContainerForm.UcModifyDBTable1.isDirty = False
        ContainerForm.ShowDetail()
    End Sub

    Private Sub ClearButton_Click(sender As Object, e As EventArgs) Handles ClearButton.Click
        If DataGridView.RowCount <= 0 Then
            MessageBox.Show("There is no data to clear!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Button2 makes No the default, so pressing Enter does not delete data.
        Dim Result As DialogResult = MessageBox.Show("Are you sure you want to clear all data in this table?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If Result = DialogResult.Yes Then
            Try
                'Tableの中のデータを全て削除する。
                If Not File.Exists(strDBPath) Then Throw New MagicException(MsgReader.GetString("E00041001"))
                If TableComboBox.SelectedItem = "" Then Throw New MagicException(MsgReader.GetString("E00041002"))
                dbCEConnectionString = strConnectionString
                dbCEConnection = New SqlCeConnection(dbCEConnectionString)
                ' This local command hides the dbCECommand field, which stays Nothing.
                Dim dbCECommand As New SqlCeCommand
                dbCECommand.CommandText = "DELETE FROM [" & TableComboBox.SelectedItem.ToString().Replace("]", "]]") & "]"
                dbCECommand.Connection = dbCEConnection
                dbCEConnection.Open()
                Dim deletedCount As Integer = dbCECommand.ExecuteNonQuery()
                ' For an empty table no success message appears, but the grid is still cleared.
                If deletedCount > 0 Then
                    MessageBox.Show(deletedCount.ToString & "-rows were deleted successfully!", "MAGIC Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                ClearGrid()

            Catch ex As Exception
                MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                If dbCEConnection IsNot Nothing Then
                    If dbCEConnection.State = ConnectionState.Open Then dbCEConnection.Close()
                End If
                dbCEConnection = Nothing
            End Try
        Else
            'Don't do anything.
        End If
    End Sub

    Private Sub TableComboBox_SelectedValueChanged(sender As Object, e As EventArgs) Handles TableComboBox.SelectedValueChanged
        ' Any other change of selection unbinds the grid, so it never shows rows from a table
        ' other than the one selected.
        If TableComboBox.SelectedItem = "" Then Return
        ClearGrid()
    End Sub

    Private Sub ClearGrid()
        Me.DataGridView.DataSource = Nothing
        Me.DataGridView.Refresh()
    End Sub
End Class
