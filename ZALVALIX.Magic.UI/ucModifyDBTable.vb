' A user control that loads one table of a SQL Server Compact database file into a grid, lets the
' user edit, filter and delete rows, and writes the grid back to that table. EditData fills the
' grid and stores the table name and row count in labels. SearchData and SaveButton_Click read
' those labels rather than a parameter, so EditData must run first. Saving replaces the whole
' table in one transaction, with a DELETE of every row and then one parameterized INSERT per
' remaining row. Each method opens its own connection and closes it in Finally.
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Resources
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Data.SqlServerCe

Public Class ucModifyDBTable
    Inherits ucViewDBBase

    ''' <summary>
    ''' Set to True by CellEnter whenever any grid cell gets focus, even if nothing is typed. No
    ''' code here resets it, so after the first cell entry CloseButton always asks whether to save.
    ''' </summary>
    Public isDirty As Boolean = False
    ''' <summary>
    ''' Shared lookup for message texts, taken from the assembly that defines
    ''' ZALVALIXExceptionManager. Used for the E00041001 message shown when the database file is
    ''' missing.
    ''' </summary>
    Private Shared MsgReader As ResourceManager = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    Dim dbCEConnectionString As String = String.Empty
    ''' <summary>
    ''' Each method creates a new connection here and sets this back to Nothing in its Finally
    ''' block, so between calls it holds Nothing.
    ''' </summary>
    Dim dbCEConnection As SqlCeConnection = Nothing
    Dim dbCECommand As SqlCeCommand = Nothing
    ''' <summary>
    ''' Computed once for the type from the MagicDB setting. A change to the setting after the class
    ''' is first used is not picked up.
    ''' </summary>
    Private Shared strDBPath As String =
        Path.Combine(My.Settings.MagicDB, "Excel2DB.sdf")
    ''' <summary>
    ''' The path is wrapped in double quotes so that spaces in it do not break the connection
    ''' string.
    ''' </summary>
    Private Shared strConnectionString As String =
        String.Format("Data Source = ""{0}"";Password='<password>';", strDBPath)
    ''' <summary>
    ''' The tooltip matches SearchData, which reloads every row when the search text is empty.
    ''' </summary>
    Sub New()

        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ToolTip1.SetToolTip(Me.txtSearchValue, "Please clear the text and click 'Search' to remove filter.")
    End Sub


    ''' <summary>
    ''' If nothing was entered, this returns straight to the view. Otherwise Yes saves (unless the
    ''' grid looks filtered), No drops the edits and returns, and Cancel stays on this control.
    ''' </summary>
    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        If Not isDirty Then
            ContainerForm.ShowView()
            Exit Sub
        End If
        Dim objDialogResult = MessageBox.Show("Do you want to save the data?", "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)

        If objDialogResult = Windows.Forms.DialogResult.Yes Then

            ' The grid counts as filtered when there is search text and it shows fewer rows than
            ' the count EditData stored. For example, 120 rows are loaded and 15 are shown after a
            ' search. Saving would then delete all 120 rows and insert only the 15 shown.
            If txtSearchValue.Text.Trim <> String.Empty AndAlso
                MAGICDBTableGridView.Rows.Count < lblRecCount.Text.Trim Then

                MessageBox.Show("Did you filter the records? If 'Yes', please remove the filter first. Otherwise, your data will be lost!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else
                ' SaveButton_Click repeats this filter check and the length check, and returns to
                ' the view only after a successful commit.
                SaveButton_Click(sender, e)
            End If

        ElseIf objDialogResult = Windows.Forms.DialogResult.No Then

            ContainerForm.ShowView()

        ElseIf objDialogResult = Windows.Forms.DialogResult.Cancel Then

        End If
    End Sub

    ''' <summary>
    ''' Scans every row except the last, which in a grid that allows adding is the empty new row,
    ''' and columns 1 to 30. Any cell whose trimmed text is longer than 255 gets an error mark, and
    ''' the function returns False if at least one cell is marked. Column 0 is not checked.
    ''' </summary>
    Private Function IsSaveable() As Boolean
        Dim ir, ic As Integer
        Dim cntErrorRows As Integer = 0
        For ir = 0 To MAGICDBTableGridView.Rows.Count - 2
            For ic = 1 To 30
                If MAGICDBTableGridView.Item(ic, ir).Value.ToString.Trim.Length > 255 Then
                    MAGICDBTableGridView.Item(ic, ir).ErrorText = "Error"
                    cntErrorRows += 1
                End If
            Next
        Next
        If cntErrorRows > 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Binds the grid to a fresh DataSet holding the whole named table. A missing database file
    ''' raises MagicException, which is shown in a message box. A blank name returns before anything
    ''' changes. The search controls are cleared so the new grid starts unfiltered.
    ''' </summary>
    Public Sub EditData(ByVal tbl As String)
        Try
            If File.Exists(strDBPath) = False Then
                Throw New MagicException(MsgReader.GetString("E00041001"))
            End If
            If tbl.Trim = String.Empty Then
                Exit Sub
            End If
            SearchGroupBox.Text = "Search in " & tbl.Trim
            cboSearchColumns.SelectedItem = Nothing
            txtSearchValue.Text = ""

            dbCEConnectionString = strConnectionString
            dbCEConnection = New SqlCeConnection(dbCEConnectionString)
            dbCEConnection.Open()
            Dim dbCEQuery As String = "SELECT * FROM " & tbl
            Dim adapter As New SqlCeDataAdapter(dbCEQuery, dbCEConnection)
            Dim ds As New DataSet
            adapter.Fill(ds, tbl)
            MAGICDBTableGridView.DataSource = ds.Tables(tbl.Trim)
            MAGICDBTableGridView.Refresh()
            lblTableName.Text = tbl.Trim
            ' This count is the baseline that CloseButton_Click and SaveButton_Click compare
            ' against to detect a filtered grid.
            lblRecCount.Text = MAGICDBTableGridView.Rows.Count
        Catch ex As MagicException
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
        Finally
            If Not dbCEConnection Is Nothing AndAlso dbCEConnection.State = ConnectionState.Open Then
                dbCEConnection.Close()
            End If
            dbCEConnection = Nothing
        End Try
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchData()
    End Sub

    Private Sub MAGICDBTableGridView_CellContentClick(sender As Object, e As _
                                        DataGridViewCellEventArgs) Handles MAGICDBTableGridView.CellContentClick
        ' Only a click in a column headed "X" on a data row counts here; RowIndex is -1 for the
        ' header row.
        If e.RowIndex >= 0 And MAGICDBTableGridView.Columns(e.ColumnIndex).HeaderText = "X" Then
            If MAGICDBTableGridView.Item(e.ColumnIndex, e.RowIndex).Value IsNot Nothing Then
                If MAGICDBTableGridView.DataSource IsNot Nothing Then
                    Dim objDialogResult = MessageBox.Show("Do you want to delete this record?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                    If objDialogResult = Windows.Forms.DialogResult.Yes Then
                        ' Only removes the row from the bound DataTable. Nothing is written to the
                        ' database until Save. The row is deleted through its DataRowView: on Mono,
                        ' removing the grid row leaves the DataRow in the table.
                        CType(MAGICDBTableGridView.Rows(e.RowIndex).DataBoundItem, DataRowView).Delete()
                        MAGICDBTableGridView.Refresh()
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' After the checks, every stored row of the table is replaced by the rows of the bound
    ''' DataTable, all within one transaction.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Dim transaction As SqlCeTransaction = Nothing
        Dim table As New DataTable
        Try
            If File.Exists(strDBPath) = False Then
                Throw New MagicException(MsgReader.GetString("E00041001"))
            End If
            If lblTableName.Text = String.Empty Then
                Exit Sub
            End If
            If Not IsSaveable() Then
                MessageBox.Show("Some Data are exceeded the maximum length 255. Please remove the exceeded data from the error cells!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End If

            If txtSearchValue.Text.Trim <> String.Empty AndAlso
                MAGICDBTableGridView.Rows.Count < lblRecCount.Text.Trim Then

                MessageBox.Show("Did you filter the records? If 'Yes', please remove the filter first. Otherwise, your data will be lost!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            dbCEConnectionString = strConnectionString
            dbCEConnection = New SqlCeConnection(dbCEConnectionString)
            dbCEConnection.Open()
            ' The DELETE and all INSERTs commit together. On a SqlCeException the rollback keeps
            ' the old rows.
            transaction = dbCEConnection.BeginTransaction
            dbCECommand = dbCEConnection.CreateCommand
            dbCECommand.Transaction = transaction
            'delete the original records if any, then insert the updated data
            dbCECommand.CommandText = "DELETE from " & lblTableName.Text
            dbCECommand.ExecuteNonQuery()
            ' This is the DataTable bound by EditData or SearchData, including any rows marked
            ' deleted from the X column.
            table = CType(MAGICDBTableGridView.DataSource, DataTable)

            dbCECommand.Dispose()
            dbCECommand = dbCEConnection.CreateCommand
            dbCECommand.Transaction = transaction
            ' The statement names exactly 30 columns. Parameters are added one per DataTable
            ' column, so they match the 30 placeholders only when the table has 30 columns.
            dbCECommand.CommandText = "INSERT into " & lblTableName.Text & "(C01,C02,C03,C04,C05,C06,C07,C08,C09,C10,C11,C12,C13,C14,C15,C16,C17,C18,C19,C20,C21,C22,C23,C24,C25,C26,C27,C28,C29,C30)VALUES(@C01,@C02,@C03,@C04,@C05,@C06,@C07,@C08,@C09,@C10,@C11,@C12,@C13,@C14,@C15,@C16,@C17,@C18,@C19,@C20,@C21,@C22,@C23,@C24,@C25,@C26,@C27,@C28,@C29,@C30);"
            Dim strFieldName As String
            For i As Integer = 0 To table.Columns.Count - 1
                ' For example, i = 0 gives "@C01" and i = 9 gives "@C10".
                strFieldName = "@C" & String.Format("{0:00}", i + 1)
                dbCECommand.Parameters.Add(strFieldName, GetType(String))
            Next
            dbCECommand.Prepare()

            Dim j As Integer
            For i As Integer = 0 To table.Rows.Count - 1
                ' Rows deleted from the X column stay in the table with the state Deleted. Reading
                ' their values would throw, so they are skipped, and this leaves them out of the
                ' new contents.
                If table.Rows(i).RowState = DataRowState.Deleted Then
                    Continue For
                End If

                For j = 0 To table.Columns.Count - 1
                    ' Every value is sent as text. A DBNull value becomes an empty string through
                    ' ToString.
                    dbCECommand.Parameters.Item(j).Value = table.Rows(i).Item(j).ToString
                Next

                dbCECommand.ExecuteNonQuery()

            Next

            transaction.Commit()
            ' The connection is closed through the transaction after the commit, so the Finally
            ' check finds it already closed.
            transaction.Connection.Close()
            MessageBox.Show("Saved successfully!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The other view's grid is reloaded before switching back, so it shows the saved rows.
            ContainerForm.UcViewDBTable1.PopulateGrid()
            ContainerForm.ShowView()

        Catch excpetion As SqlCeException
            ' Only a SqlCeException leads to an explicit rollback here.
            If transaction IsNot Nothing Then transaction.Rollback()
            MessageBox.Show(excpetion.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
        Finally
            If Not dbCEConnection Is Nothing AndAlso dbCEConnection.State = ConnectionState.Open Then
                dbCEConnection.Close()
            End If
            dbCEConnection = Nothing
            If Not (dbCECommand Is Nothing) Then
                dbCECommand.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Warns as soon as an edit leaves more than 255 characters and marks the cell. The text is
    ''' kept, and IsSaveable later blocks the save.
    ''' </summary>
    Private Sub MAGICDBTableGridView_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles MAGICDBTableGridView.CellEndEdit
        If e.RowIndex >= 0 And MAGICDBTableGridView.Columns(e.ColumnIndex).HeaderText <> "X" Then
            If MAGICDBTableGridView.Item(e.ColumnIndex, e.RowIndex).Value IsNot Nothing Then
                If MAGICDBTableGridView.Item(e.ColumnIndex, e.RowIndex).Value.ToString.Trim.Length > 255 Then
                    MessageBox.Show("The entered data is exceeded the maximum length 255. Please ensure not to execeed 255 characters!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    MAGICDBTableGridView.Item(e.ColumnIndex, e.RowIndex).ErrorText = "Error"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reloads the table from the database, either filtered by a substring match on the chosen
    ''' column or, when the text is empty, unfiltered. Rebinding drops any unsaved grid edits. If no
    ''' column is chosen, the method does nothing.
    ''' </summary>
    Private Sub SearchData()
        Dim ds As New DataSet
        If cboSearchColumns.SelectedItem = Nothing Then
            Exit Sub
        End If
        Try
            dbCEConnectionString = strConnectionString
            dbCEConnection = New SqlCeConnection(dbCEConnectionString)

            dbCEConnection.Open()
            Dim dbCEQuery As String
            If txtSearchValue.Text.Trim <> String.Empty Then
                dbCEQuery = "SELECT * FROM " & lblTableName.Text & " WHERE " & cboSearchColumns.SelectedItem & " LIKE @SearchValue"
            Else
                dbCEQuery = "SELECT * FROM " & lblTableName.Text
            End If

            'filter and be almost equal to LIKE
            Dim adapter As New SqlCeDataAdapter(dbCEQuery, dbCEConnection)
            If txtSearchValue.Text.Trim <> String.Empty Then
                ' Wrapping the value in % lets LIKE match it anywhere. For example, "ab" becomes
                ' "%ab%", which matches "cab" and "abc". The untrimmed text is used, so spaces
                ' around it take part in the match.
                adapter.SelectCommand.Parameters.AddWithValue("@SearchValue", "%" & txtSearchValue.Text & "%")
            End If
            adapter.Fill(ds, lblTableName.Text)
            MAGICDBTableGridView.DataSource = ds.Tables(lblTableName.Text)
            MAGICDBTableGridView.Refresh()
        Catch ex As MagicException
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, _
               MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, _
                          MessageBoxIcon.Error)
        Finally
            If Not dbCEConnection Is Nothing AndAlso dbCEConnection.State = ConnectionState.Open Then
                dbCEConnection.Close()
            End If
            dbCEConnection = Nothing

        End Try
    End Sub

    Private Sub ucModifyDBTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' EditOnEnter starts editing as soon as a cell gets focus, which pairs with CellEnter
        ' marking the control dirty.
        MAGICDBTableGridView.EditMode = DataGridViewEditMode.EditOnEnter
    End Sub

    Private Sub MAGICDBTableGridView_CellEnter(sender As Object, e As _
                                       DataGridViewCellEventArgs) Handles MAGICDBTableGridView.CellEnter
        isDirty = True
    End Sub

    Private Sub txtSearchValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSearchValue.KeyPress
        ' Chr(13) is the Enter key, so pressing Enter runs the same search as the Search button.
        If e.KeyChar = Chr(13) Then
            SearchData()
        End If
    End Sub
End Class
