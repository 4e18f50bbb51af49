' Imports a user-chosen block of cells from an Excel worksheet into one of several fixed tables in
' a local SQL Server Compact database file. Browsing for a file or dropping one on the source box
' stores its path and fills the worksheet list from the OLE DB schema. The transfer button re-runs
' ErrorProvider validation on every control and gathers the messages. If there are none,
' ReadExcelToDataTable trims the sheet into _workSheetDataTable and WriteDataTableToDB inserts it
' into the chosen table, so the two must run in that order. The database is created on demand with
' 30 NVARCHAR(255) columns per table, and an existing file is version-checked and upgraded first.
' Message texts come from MsgReader, which is only set when the form loads.
#Region "Imports Statements"

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Windows.Forms.MessageBoxIcon
Imports System.Windows.Forms.DialogResult
Imports System.Windows.Forms.MessageBoxButtons
Imports ZALVALIX.MAGIC.Common
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Data.ConnectionState
Imports System.Resources
Imports System.Data.SqlServerCe

#End Region

Public Class frmExcel2DB

#Region "Private Variables Declaration"

    ''' <summary>
    ''' Shared resource catalog holding the message texts. It is assigned in the Load handler, and
    ''' every validation and error path calls GetString on it, so those paths depend on the form
    ''' having loaded.
    ''' </summary>
    Private Shared MsgReader As ResourceManager
    ''' <summary>
    ''' Path of the chosen workbook. It is set by browsing or drag-drop, reset to empty by
    ''' SetDefaultValues, and read by ReadExcelToDataTable.
    ''' </summary>
    Private _excelFileName As String
    ''' <summary>
    ''' Trimmed sheet data. ReadExcelToDataTable builds it, WriteDataTableToDB inserts it, and
    ''' ClearAndDispose empties its rows after a successful import.
    ''' </summary>
    Private _workSheetDataTable As DataTable
    ''' <summary>
    ''' Full-sheet working table used only inside ReadExcelToDataTable; it is set to Nothing once
    ''' the trimmed copy exists.
    ''' </summary>
    Private _workSheetDataTableCpy As DataTable
    Private _worksheetColumnBindingSource As BindingSource
    Private _workSheetColumn As DataColumn
    Private _worksheetColumnDataTable As DataTable
    ''' <summary>
    ''' Path to database file in the Magic database directory
    ''' </summary>
    Private Shared strDBPath As String = IO.Path.Combine(My.Settings.MagicDB, "Excel2DB.sdf")

    ''' <summary>
    ''' Built once from strDBPath and shared by GetSampleRow, SetupDB, WriteDataTableToDB and
    ''' DeleteTableData. The lock timeout is given in milliseconds, so 60000 waits up to one minute
    ''' for a lock.
    ''' </summary>
    Private Shared strConnectionString As String = String.Format("Data Source = ""{0}"";Password='YOUR_DB_PASSWORD';default lock timeout='60000'", strDBPath)

#End Region

#Region "Form Events Handler"

#Region "Form Load"

    ''' <summary>
    ''' Defaults are set before the catalog loads, and the catalog must load before
    ''' ValidateAllControl. Each validator fetches its error text from MsgReader, so empty fields
    ''' show their error icons as soon as the form opens.
    ''' </summary>
    Private Sub frmExcel2DB_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Layout is suspended while defaults, validation icons and position are applied, then
        ' resumed once at the end.
        Me.SuspendLayout()

        'Set default values
        SetDefaultValues()

        ' Load Message catalog
        MsgReader = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

        'Validate all control to set initial errorprovider message
        ValidateAllControl(Me)

        'Display form at center of screen
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = 50

        Me.ResumeLayout()

    End Sub

#End Region

#Region "Buttons Events"

    ''' <summary>
    ''' Checks that the trimmed source path exists, refreshes every validation message, and lets
    ''' DisplayDetailError clear isProceed through its ByRef parameter when any control still shows
    ''' an error. Read and write errors both arrive here as exceptions and end in a message box. The
    ''' Finally block restores the cursor even when the import throws.
    ''' </summary>
    Private Sub btnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransfer.Click

        Dim isProceed As Boolean = True
        Try
            If Not File.Exists(SourceFileTextBox.Text.Trim()) Then
                Throw New MagicException(MsgReader.GetString("E00040010"))
            End If

            'Validate all control to refresh errorprovider message
            ValidateAllControl(Me)

            'Display detail error message
            DisplayDetailError(isProceed)

            'Proceed if no errorprovider
            If (isProceed) Then
                Cursor = Cursors.WaitCursor
                ' Fills _workSheetDataTable; WriteDataTableToDB below reads that field, so this
                ' call must come first.
                ReadExcelToDataTable()
                WriteDataTableToDB()
                Cursor = Cursors.Default
            End If

        Catch excep As MagicException
            MessageBox.Show(excep.Message.ToString(), "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Limits the dialog to .xls and .xlsx files. On OK it stores the path in both the text box and
    ''' _excelFileName, fills the worksheet list, then validates the source box so its error icon
    ''' reflects the new path.
    ''' </summary>
    Private Overloads Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        Dim openFileDlgFtConfigReport As New OpenFileDialog()
        Dim excelFileInfo As FileInfo = Nothing

        Try

            openFileDlgFtConfigReport.InitialDirectory = "C:\"
            openFileDlgFtConfigReport.Filter = "Excel Files(*.xls)|*.xls|Excel 2007 Files(*.xlsx)|*.xlsx"

            If openFileDlgFtConfigReport.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SourceFileTextBox.Text = openFileDlgFtConfigReport.FileName
                _excelFileName = openFileDlgFtConfigReport.FileName
                Cursor = Cursors.WaitCursor
                ' May throw MagicException when neither OLE DB connection string opens the file;
                ' the catch below shows that text.
                ReadWorksheetName(openFileDlgFtConfigReport.FileName)
                Cursor = Cursors.Default
                WorksheetComboBox.Focus()
                Control_Validated(SourceFileTextBox, Nothing)
            End If

        Catch excep As MagicException
            MessageBox.Show(excep.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Takes the first dropped path that exists on disk and ignores the rest. If none exists,
    ''' validExcelFilePath stays empty and the extension test returns silently. The test is
    ''' case-sensitive, so a path ending in ".XLS" is also ignored.
    ''' </summary>
    Private Sub SourceFileTextBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragDrop
        'Event handler for drag drop feature

        'Assign valid excel file to variable to read
        'Get the Files
        Dim strFiles As String()
        strFiles = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        Dim validExcelFilePath As String = ""

        Try
            SourceFileTextBox.Focus()

            'Check File Existence
            For Each strFileName As String In strFiles
                If File.Exists(strFileName) Then
                    validExcelFilePath = strFileName
                    Exit For
                End If
            Next

            If Not File.Exists(validExcelFilePath) Then
                Dim fileNotFound As String = MsgReader.GetString("E00040010")
            End If

            ' Only .xls or .xlsx endings go on to the worksheet lookup.
            If Not (validExcelFilePath.Trim.EndsWith(".xls") Or validExcelFilePath.Trim.EndsWith(".xlsx")) Then
                Return
            End If

            SourceFileTextBox.Text = String.Empty
            SourceFileTextBox.Text = validExcelFilePath
            _excelFileName = validExcelFilePath
            Cursor = Cursors.WaitCursor
            ' Fills the worksheet combo for the dropped file, exactly as the browse path does.
            ReadWorksheetName(SourceFileTextBox.Text)

            Cursor = Cursors.Default
            WorksheetComboBox.Focus()
            Control_Validated(SourceFileTextBox, Nothing)

        Catch excep As MagicException
            MessageBox.Show(excep.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Shows a drop cursor only for file drops, so SourceFileTextBox_DragDrop can cast the data to
    ''' a string array.
    ''' </summary>
    Private Sub SourceFileTextBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SourceFileTextBox.DragEnter
        ' Event handler for drag drop feature
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Event Handler for Close Button
        Me.Close()
    End Sub

#End Region


#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Declared in ascending version order. EnsureVersion40 relies on that order when it tests
    ''' "&lt; SQLCE40".
    ''' </summary>
    Private Enum SQLCEVersion
        SQLCE20
        SQLCE30
        SQLCE35
        SQLCE40
    End Enum

#End Region

#Region "Properties"

    ''' <summary>
    ''' Does database exist already?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property LookupDatabaseExists() As Boolean
        Get
            ' True once the database file exists; GetSampleRow and WriteDataTableToDB create the
            ' file when this would be False.
            Return File.Exists(strDBPath)
        End Get
    End Property

    ''' <summary>
    ''' Connection string to SQLCE Lookup database
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DatabaseConnectionString() As String
        Get
            Return strConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Directory path to database file 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DatabasePath() As String
        Get
            Return strDBPath
        End Get
    End Property


#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Cuts the chosen worksheet down to the start/end columns and the rows from the transaction
    ''' start row onward, then pads it to 30 columns. For example, with start B, end D, start row 3
    ''' and a 2-column, 10-row sheet: Field3 and Field4 are added, column A is removed, and two rows
    ''' are dropped. That leaves 3 data columns plus 27 padding columns and 8 rows. Any failure is
    ''' rethrown as MagicException.
    ''' </summary>
    Public Sub ReadExcelToDataTable()

        Try
            'Variables
            Dim varRow As Integer = 0
            Dim varCol As Integer = 1

            ' Ger user setting
            Dim worksheetName As String = WorksheetComboBox.SelectedItem.ToString()
            Dim startCol As String = StartColTextBox.Text.Trim()
            Dim endCol As String = EndColTextBox.Text.Trim()
            ' CType throws on non-numeric text. The catch below turns that into a MagicException
            ' for the click handler.
            Dim transactionStartRow As Integer = CType(TransStartRowTextBox.Text.Trim(), Integer)
            Dim startColIndex As Integer
            Dim endColIndex As Integer
            Dim columnTotal As Integer


            ' Get column index for both text box value
            startColIndex = GetColumnIndex(startCol)
            endColIndex = GetColumnIndex(endCol)


            ' Initialize datatable
            _workSheetDataTable = New DataTable
            _workSheetDataTableCpy = New DataTable

            ' Get entire worksheet data
            _workSheetDataTableCpy = ExcelReaderInterop.ExcelOpenSpreadsheets(_excelFileName, worksheetName, False)

            'User defined settings validation
            If (_workSheetDataTableCpy Is Nothing) Or (_workSheetDataTableCpy.Columns.Count = 0) Then
                Throw New MagicException(MsgReader.GetString("E00040120"))
            ElseIf startColIndex > _workSheetDataTableCpy.Columns.Count Then
                Throw New MagicException(MsgReader.GetString("E00040121"))
            ElseIf transactionStartRow > _workSheetDataTableCpy.Rows.Count Then
                Throw New MagicException(MsgReader.GetString("E00040122"))
            End If

            ' Add field to the datatable according to end column index
            If endColIndex > _workSheetDataTableCpy.Columns.Count Then
                columnTotal = _workSheetDataTableCpy.Columns.Count
                For varRow = columnTotal To endColIndex - 1
                    _workSheetDataTableCpy.Columns.Add("Field" + (varRow + 1).ToString(), GetType(String))
                Next

                ' Add dummy data to the newly added column in the datatable
                For varRow = 0 To _workSheetDataTableCpy.Rows.Count - 1
                    For varCol = columnTotal To _workSheetDataTableCpy.Columns.Count - 1
                        _workSheetDataTableCpy.Rows(varRow)(varCol) = ""
                    Next
                Next
            End If

            ' Create table with given start / end column index
            _workSheetDataTable = _workSheetDataTableCpy.Copy()

            ' Removes columns from the last one down to the 0-based index endColIndex, i.e.
            ' everything right of the end column. Going downward keeps the remaining indexes
            ' valid. Example: 6 columns with end "D" removes indexes 5 and 4, leaving A to D.
            For varRow = _workSheetDataTableCpy.Columns.Count - 1 To endColIndex Step -1
                _workSheetDataTable.Columns.Remove(_workSheetDataTable.Columns(varRow))
            Next

            ' Removes startColIndex - 1 leading columns. Each removal shifts the rest left, so
            ' index 0 is always the next to go. Start "C" removes two columns.
            For varRow = 1 To startColIndex - 1
                _workSheetDataTable.Columns.Remove(_workSheetDataTable.Columns(0))
            Next

            ' Remove preceding header rows in excel file
            If (transactionStartRow > 1) Then
                For varRow = 0 To transactionStartRow - 2
                    _workSheetDataTable.Rows.RemoveAt(0)
                Next
            End If

            ' Add dummy data to datatable if not enough colun to produce 30 column
            For varRow = _workSheetDataTable.Columns.Count To 29
                _workSheetDataTable.Columns.Add("")
            Next

            ' Clean up datatable
            _workSheetDataTableCpy = Nothing

        Catch wkbExcep As MagicException
            Throw New MagicException(wkbExcep.Message.ToString())
        Catch ex As Exception
            Throw New MagicException(ex.Message.ToString())
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Method to get sample row from table
    ''' </summary>
    ''' <param name="strTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSampleRow(ByVal strTableName As String) As String()

        Dim dt As New DataTable
        Dim columnList As List(Of String) = New List(Of String)

        'Setup DB if it does not already exist
        If Not (File.Exists(strDBPath)) Then
            SetupDB(strConnectionString)
        End If

        'Read first row of the table
        Dim sqlcon As SqlCeConnection = New SqlCeConnection(strConnectionString)
        sqlcon.Open()
        Try
            Dim sqlCommand As SqlCeCommand = sqlcon.CreateCommand()

            Dim strSql As String = String.Format(" SELECT * FROM [{0}] ", strTableName.Replace("]", "]]"))

            sqlCommand.CommandText = strSql

            ' SingleRow asks the provider for the first row only, so dt holds zero or one row.
            dt.Load(sqlCommand.ExecuteReader(CommandBehavior.SingleRow))

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed whether or not the query throws; the column loop below
            ' works only on the loaded DataTable.
            sqlcon.Close()
        End Try

        For Each dcFields As DataColumn In dt.Columns
            If dt.Rows.Count >= 1 Then
                columnList.Add(String.Format("{0}-{1}", dcFields.ColumnName, dt.Rows(0)(dcFields.ColumnName).ToString()))
            Else
                columnList.Add(String.Format("{0}- ", dcFields.ColumnName))
            End If
        Next

        ' Return
        Return columnList.ToArray()

    End Function

    ' Routine to create empty database
    Private Shared Sub SetupDB(ByVal strDatabaseConString)
        If Not Directory.Exists(My.Settings.MagicDB) Then
            Directory.CreateDirectory(My.Settings.MagicDB)
        End If

        Dim strMagicDBPath As String = Path.Combine(My.Settings.MagicDB, "Excel2DB.sdf")

        Dim engine As New SqlCeEngine(strDatabaseConString)

        If File.Exists(strMagicDBPath) Then
            ' This method is Shared, so the instance method EnsureVersion40 is reached through the
            ' form's default instance.
            My.Forms.frmExcel2DB.EnsureVersion40(engine, strMagicDBPath)
        End If

        ' Create database file
        engine.CreateDatabase()

        ' The engine is disposed before a connection is opened on the new file.
        engine.Dispose()


        'Connect to database
        Dim sqlcon As SqlCeConnection = New SqlCeConnection(strDatabaseConString)
        sqlcon.Open()
        Try
            'Creates command
            Dim sqlCommand As SqlCeCommand = sqlcon.CreateCommand()
            Dim strSql As String = ""

            'Tables to create
            Dim arrTableName() As String = {"Table1", "Table2", "Table3", "Table4", _
                                            "Australia", "India", "Indonesia", "Malaysia", "Myanmar", "NewZealand", "Philippines", "Singapore", "Thailand", "Vietnam"}

            'Create related table
            For Each strName As String In arrTableName
                ' Builds, for example, "CREATE TABLE Table1 (C01 NVARCHAR(255),...,C30
                ' NVARCHAR(255) )"; the names come from the fixed array above.
                strSql = String.Format("CREATE TABLE {0} (", strName)
                For i As Integer = 1 To 30
                    ' PadLeft gives two-digit names C01 to C30, the same names the INSERT
                    ' statement and its @Cnn parameters use.
                    strSql &= String.Format("C{0} NVARCHAR(255),", i.ToString().PadLeft(2, "0"))
                Next

                ' Drops the trailing comma left by the last column before the bracket is closed.
                strSql = strSql.Substring(0, strSql.Length - 1) & " ) "

                'Runs SQL command
                sqlCommand.CommandText = strSql
                sqlCommand.ExecuteNonQuery()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            sqlcon.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every row of the chosen table with the rows of _workSheetDataTable inside one
    ''' transaction. It refuses an empty sheet, creates or version-checks the database, and asks
    ''' once about values that will be truncated and once before overwriting existing rows.
    ''' Answering No to either question returns before any row is deleted. Any exception rolls back
    ''' and is rethrown as MagicException.
    ''' </summary>
    Public Sub WriteDataTableToDB()

        Dim databaseConnectionString As String = String.Empty
        Dim sqlceConn As SqlCeConnection = Nothing
        Dim sqlceCmd As SqlCeCommand = Nothing
        Dim sqlceTrans As SqlCeTransaction = Nothing
        Dim varColumn As Integer = 0
        Dim varRow As Integer = 0

        Try
            ' Checking whether datatable contained data
            If (_workSheetDataTable.Rows.Count = 0) Then
                Throw New MagicException(MsgReader.GetString("E00040120"))
            End If

            Dim paramValue As String
            Dim strTableName As String = ToTableComboBox.SelectedItem.ToString()

            ' Set databaseConnectionString
            databaseConnectionString = strConnectionString

            '''''''''''''''''''''''''''
            ' Creating new database
            '''''''''''''''''''''''''''
            ' Setup DB if it does not already exist
            If Not (File.Exists(strDBPath)) Then
                ' A missing file is created with all tables; an existing file is only
                ' version-checked and upgraded when it is older than 4.0.
                SetupDB(databaseConnectionString)
            Else
                Dim strMagicDBPath As String = My.Settings.MagicDB & "\Excel2DB.sdf"
                Using engine As SqlCeEngine = New SqlCeEngine(databaseConnectionString)
                    If File.Exists(strMagicDBPath) Then
                        EnsureVersion40(engine, strMagicDBPath)
                    End If
                End Using
            End If

            sqlceConn = New SqlCeConnection(databaseConnectionString)
            sqlceConn.Open()

            sqlceTrans = sqlceConn.BeginTransaction()

            sqlceCmd = sqlceConn.CreateCommand()
            ' Existing rows are counted so the overwrite question is asked only when the table
            ' already holds data.
            sqlceCmd.CommandText = String.Format(" SELECT COUNT(*) FROM {0} ", strTableName)

            Dim recordCount As Integer = Convert.ToInt32(sqlceCmd.ExecuteScalar())
            Dim proceedTransfer As Boolean = True

            ' Stops at the first column that has any value longer than 255 characters. The
            ' question is asked once, and on No the method returns before anything is deleted.
            For varColumn = 0 To _workSheetDataTable.Columns.Count - 1
                If _workSheetDataTable.Rows.Cast(Of DataRow)().Any(Function(row) row(varColumn).ToString().Length > 255) Then
                    If System.Windows.Forms.DialogResult.No = System.Windows.Forms.MessageBox.Show("Some of the data in Excel file exceeded the maximum length of table fields. System will truncate those data up to 255 characters, during Importing process. Do you want to proceed?", "Magic Confirmation", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) Then
                        MessageBox.Show("Abort the import process!", "Magic Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    Exit For
                End If
            Next

            If recordCount > 0 Then
                If MessageBox.Show(String.Format("The selected table: '{0}' has some data existed. Do you want to overwrite them?", strTableName), "Magic Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    proceedTransfer = False
                Else
                    proceedTransfer = True
                End If
            End If

            If Not proceedTransfer Then
                Return
            Else
                ' Delete data records in the database table (if any)
                sqlceCmd.Transaction = sqlceTrans

                sqlceCmd.CommandText = "DELETE from " & strTableName
                sqlceCmd.ExecuteNonQuery()

                sqlceCmd.Dispose()
                sqlceCmd = sqlceConn.CreateCommand()
                sqlceCmd.Transaction = sqlceTrans

                sqlceCmd.CommandText = "INSERT into " & strTableName & "(C01,C02,C03,C04,C05,C06,C07,C08,C09,C10,C11,C12,C13,C14,C15,C16,C17,C18,C19,C20,C21,C22,C23,C24,C25,C26,C27,C28,C29,C30)" & _
                                                    "VALUES(@C01,@C02,@C03,@C04,@C05,@C06,@C07,@C08,@C09,@C10,@C11,@C12,@C13,@C14,@C15,@C16,@C17,@C18,@C19,@C20,@C21,@C22,@C23,@C24,@C25,@C26,@C27,@C28,@C29,@C30);"

                ' The parameters @C01 upward are created once, on the first row, one per DataTable
                ' column, and the command is prepared. Later rows only set the values by index.
                ' Because the table was padded to 30 columns, there are 30 parameters, matching
                ' the INSERT.
                For varRow = 0 To _workSheetDataTable.Rows.Count - 1
                    If varRow = 0 Then
                        For varColumn = 0 To _workSheetDataTable.Columns.Count - 1
                            paramValue = "@C" & String.Format("{0:00}", varColumn + 1)

                            sqlceCmd.Parameters.Add(paramValue, GetType(String))
                        Next
                        sqlceCmd.Prepare()
                    End If

                    For varColumn = 0 To _workSheetDataTable.Columns.Count - 1
                        ' Values are cut to 255 characters to fit NVARCHAR(255). The cut value is
                        ' also written back into the DataTable row.
                        If _workSheetDataTable.Rows(varRow)(varColumn).ToString().Length > 255 Then
                            _workSheetDataTable.Rows(varRow)(varColumn) = _workSheetDataTable.Rows(varRow)(varColumn).ToString().Substring(0, 255)
                        End If

                        sqlceCmd.Parameters(varColumn).Value = _workSheetDataTable.Rows(varRow)(varColumn).ToString()
                    Next
                    sqlceCmd.ExecuteNonQuery()
                Next

                ' Commits only after every row has been inserted.
                sqlceTrans.Commit()

                MessageBox.Show("Import has been completed successfully!", "Magic Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Clears the imported rows; the columns stay.
                ClearAndDispose()
            End If

        Catch wkbExcep As SqlCeException
            If sqlceTrans IsNot Nothing Then
                sqlceTrans.Rollback()
            End If
            Throw New MagicException(wkbExcep.Message.ToString())
        Catch ex As Exception
            If sqlceTrans IsNot Nothing Then
                sqlceTrans.Rollback()
            End If
            Throw New MagicException(ex.Message.ToString())
        Finally
            ' Closes the connection on every path, including both early Returns and exceptions,
            ' and disposes the last command.
            If sqlceConn IsNot Nothing AndAlso sqlceConn.State = Open Then
                sqlceConn.Close()
            End If

            sqlceConn = Nothing
            If Not sqlceCmd Is Nothing Then
                sqlceCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file's format version. 2.0 cannot be upgraded and throws. 3.0 and 3.5 are upgraded
    ''' in place by the engine, and 4.0 is left as it is. The "&lt;" test works because the enum is
    ''' declared in ascending order.
    ''' </summary>
    Public Sub EnsureVersion40(ByVal engine As SqlCeEngine, ByVal filename As String)
        Dim version As SQLCEVersion = DetermineVersion(filename)

        If version = SQLCEVersion.SQLCE20 Then
            Throw New ApplicationException("Unable to upgrade from 2.0 to 4.0")
        ElseIf version < SQLCEVersion.SQLCE40 Then
            engine.Upgrade()
        End If
    End Sub

    ''' <summary>
    ''' Reads a 4-byte integer at byte offset 16 of the file; BinaryReader reads it little-endian.
    ''' The value is looked up in the table below. A value not in the table throws
    ''' ApplicationException, and a file too short to hold those bytes throws from ReadInt32.
    ''' </summary>
    Private Shared Function DetermineVersion(ByVal filename As String) As SQLCEVersion
        ' 16 bytes into the file there exists a 4-byte representation of the version
        ' Values can be determined here for versions:
        '   http://technet.microsoft.com/en-us/library/ms172424.aspx
        Dim versions As New Dictionary(Of Integer, SQLCEVersion) From {
                {1935762017, SQLCEVersion.SQLCE20},
                {3004180, SQLCEVersion.SQLCE30},
                {3505053, SQLCEVersion.SQLCE35},
                {4000000, SQLCEVersion.SQLCE40}
            }
        Dim versionNumber As Integer = 0

        Try
            Using fs = New FileStream(filename, FileMode.Open)
                fs.[Seek](16, SeekOrigin.Begin)

                Using reader As New BinaryReader(fs)
                    versionNumber = reader.ReadInt32()
                End Using
            End Using
        Catch
            Throw
        End Try

        If versions.ContainsKey(versionNumber) Then
            Return versions(versionNumber)
        End If

        Throw New ApplicationException("Unable to determine database file version")
    End Function


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Recurses into every container and passes each leaf control to Control_Validated. For
    ''' controls that are not combos or text boxes, that only clears their error.
    ''' </summary>
    Private Sub ValidateAllControl(ByVal ctl As System.Windows.Forms.Control)

        Dim ctlControl As Control
        ' A copy of the list: on Mono the ErrorProvider adds its icon controls to the same
        ' collection while it is walked, which would never end.
        For Each ctlControl In New ArrayList(ctl.Controls)
            If (ctlControl.Controls.Count > 0) Then
                ValidateAllControl(ctlControl)
            Else
                Control_Validated(ctlControl, Nothing)
            End If
        Next
    End Sub

#Region "ComboBox & TextBox Event"

    ''' <summary>
    ''' Keeps ASCII letters (A-Z is 65-90, a-z is 97-122) and backspace. Setting Handled to True
    ''' drops any other key.
    ''' </summary>
    Private Sub ColTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles StartColTextBox.KeyPress, EndColTextBox.KeyPress
        ' Allow Character Alphabet / Backspace only
        If (Asc(e.KeyChar.ToString()) >= 65 And Asc(e.KeyChar.ToString()) <= 90) Or (Asc(e.KeyChar.ToString()) >= 97 And Asc(e.KeyChar.ToString()) <= 122) Or (e.KeyChar = vbBack) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Digits 0-9 (48-57) and backspace are allowed by leaving Handled False; any other key is
    ''' dropped.
    ''' </summary>
    Private Sub TransStartRowTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TransStartRowTextBox.KeyPress
        ' Allow Numeric value and Backspace
        Select Case CShort(Asc(e.KeyChar))
            Case 48 To 57, CShort(Keys.Back)
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Clears the control's error, then runs the checks in order with a shared ByRef flag. Only the
    ''' empty and not-selected checks clear the flag, and that skips the later checks. The other
    ''' checks can each set an error, and a later SetError replaces an earlier one. For example, an
    ''' end column before the start column and a range over 30 columns both set an error, and the
    ''' width message wins.
    ''' </summary>
    Private Sub Control_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles WorksheetComboBox.Validated, EndColTextBox.Validated, ToTableComboBox.Validated, StartColTextBox.Validated _
                                                                                        , SourceFileTextBox.Validated, TransStartRowTextBox.Validated
        Try

            Dim ctlControl As Control
            ctlControl = CType(sender, Control)
            Dim boolChecked As Boolean = True

            ErrorProvider1.SetError(ctlControl, String.Empty)

            If TypeOf sender Is ComboBox Then
                Dim ctlCombo As ComboBox = CType(sender, ComboBox)

                ' Validate IsComboBoxEmpty
                Validate_IsListEmpty(ctlCombo, boolChecked)

                ' Validate IsComboBoxSelected
                Validate_IsListSelected(ctlCombo, boolChecked)

            ElseIf TypeOf sender Is TextBox Then
                Dim ctlText As TextBox = CType(sender, TextBox)

                ' Validate TextBoxEmpty
                Validate_IsTextEmpty(ctlText, boolChecked)

                ' Validate TextBox Valid Number
                Validate_IsTextValidNumber(ctlText, boolChecked)

                ' Validate TextBox Valid Start / End Columns
                Validate_IsTextColValidRangeNumber_1(ctlText, boolChecked)
                Validate_IsTextColValidRangeNumber_2(ctlText, boolChecked)

                ' Validate TextBox Start Transaction Row
                Validate_TextStartTransactionRow(ctlText, boolChecked)

            End If

        Catch wkbExcep As MagicException
            MessageBox.Show(wkbExcep.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The start and end boxes validate each other, so a range error set or cleared on one box is
    ''' refreshed on the other as well.
    ''' </summary>
    Private Sub tbxStartCol_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartColTextBox.Validated
        Control_Validated(EndColTextBox, Nothing)
    End Sub

    Private Sub tbxEndCol_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles EndColTextBox.Validated
        Control_Validated(StartColTextBox, Nothing)
    End Sub

#End Region

#Region "Validation Functions"

    ''' <summary>
    ''' An empty list sets the message for whichever combo it is; any other combo just fails the
    ''' check.
    ''' </summary>
    Public Sub Validate_IsListEmpty(ByVal ctlCombo As ComboBox, ByRef boolChecked As Boolean)
        If (boolChecked AndAlso ctlCombo.Items.Count = 0) Then
            If ctlCombo.Name = WorksheetComboBox.Name Then
                ErrorProvider1.SetError(ctlCombo, MsgReader.GetString("E00040030"))
            ElseIf ctlCombo.Name = ToTableComboBox.Name Then
                ErrorProvider1.SetError(ctlCombo, MsgReader.GetString("E00040100"))
            End If
            boolChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Index 0 counts as "not selected" because ReadWorksheetName puts a blank entry first; the
    ''' same rule applies to ToTableComboBox.
    ''' </summary>
    Public Sub Validate_IsListSelected(ByVal ctlCombo As ComboBox, ByRef boolChecked As Boolean)
        If boolChecked AndAlso ctlCombo.SelectedIndex <= 0 Then
            If ctlCombo.Name = WorksheetComboBox.Name Then
                ErrorProvider1.SetError(ctlCombo, MsgReader.GetString("E00040030"))
            ElseIf ctlCombo.Name = ToTableComboBox.Name Then
                ErrorProvider1.SetError(ctlCombo, MsgReader.GetString("E00040100"))
            End If
            boolChecked = False
        End If
    End Sub

    Public Sub Validate_IsTextEmpty(ByVal ctlText As TextBox, ByRef boolChecked As Boolean)

        If (boolChecked AndAlso ctlText.Text.Trim() = String.Empty) Then
            SetTextEmptyMessage(ctlText)
            boolChecked = False
        End If

    End Sub


    ''' <summary>
    ''' Applies only to the transaction start row. The pattern accepts an optional minus sign, so
    ''' "-3" matches, parses to -3 and gets the below-1 message. "99999999999" also matches, but
    ''' TryParse fails and leaves 0, which gives the same message.
    ''' </summary>
    Public Sub Validate_IsTextValidNumber(ByVal ctlText As TextBox, ByRef boolChecked As Boolean)
        Dim objRegex As Regex = New Regex("^-?[0-9]+$")
        Dim intNumber As Integer

        Try
            If (boolChecked AndAlso ctlText.Name = TransStartRowTextBox.Name) Then
                If objRegex.IsMatch(ctlText.Text) Then
                    Int32.TryParse(ctlText.Text, intNumber)
                    If (intNumber < 1) Then
                        SetTextEmptyMessage(ctlText)
                    End If
                Else
                    ' Text is not a valid number
                    ErrorProvider1.SetError(ctlText, String.Format(MsgReader.GetString("E00040090"), GetLabelName(ctlText)))
                End If
            End If

        Catch ex As Exception
            ' Rethrow as MagicException
            Throw New MagicException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only runs once both column boxes hold text, and the error goes on the box being validated.
    ''' Example: start "D" (4) and end "B" (2) set E00040050 on the start box or E00040060 on the
    ''' end box.
    ''' </summary>
    Public Sub Validate_IsTextColValidRangeNumber_1(ByVal ctlText As TextBox, ByRef boolChecked As Boolean)

        Try
            ' Validation only begin after user input on End Column
            If StartColTextBox.Text.Trim() <> "" AndAlso EndColTextBox.Text.Trim() <> "" Then
                Dim startColIndex As Integer = GetColumnIndex(StartColTextBox.Text.Trim())
                Dim endColIndex As Integer = GetColumnIndex(EndColTextBox.Text.Trim())

                ' Validation only begin after validation on this text box (to avoid duplicated validation)
                If boolChecked AndAlso Not ctlText.Name = SourceFileTextBox.Name AndAlso Not ctlText.Name = TransStartRowTextBox.Name Then

                    ' Only display once the validation on the source text box
                    If ctlText.Name = StartColTextBox.Name Then
                        If (startColIndex > endColIndex) Then
                            ' Check Start and End Column Constrain (Start column cannot greater than End Column)
                            ErrorProvider1.SetError(ctlText, MsgReader.GetString("E00040050"))
                        End If
                    ElseIf ctlText.Name = EndColTextBox.Name Then
                        ' Check Start and End Column Constrain (End column cannot less than Start Column)
                        If (startColIndex > endColIndex) Then
                            ErrorProvider1.SetError(ctlText, MsgReader.GetString("E00040060"))
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Rethrow as MagicException
            Throw New MagicException(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Width is end - start + 1 and may not exceed 30, matching the 30 database columns. Example: A
    ''' to AD is 30 and passes; A to AE is 31 and fails.
    ''' </summary>
    Public Sub Validate_IsTextColValidRangeNumber_2(ByVal ctlText As TextBox, ByRef boolChecked As Boolean)

        Dim columnTotal As Integer

        Try
            ' Validation only begin after validation on this text box (to avoid duplicated validation)
            If boolChecked AndAlso ctlText.Name <> SourceFileTextBox.Name AndAlso Not ctlText.Name = TransStartRowTextBox.Name Then
                ' Get start and end column

                Dim startCol As String = StartColTextBox.Text.Trim()
                Dim endCol As String = EndColTextBox.Text.Trim()
                If startCol <> "" AndAlso endCol <> "" Then
                    columnTotal = GetColumnIndex(endCol) - GetColumnIndex(startCol) + 1

                    If columnTotal > 30 Then
                        ErrorProvider1.SetError(ctlText, MsgReader.GetString("E00040070"))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Rethrow as MagicException
            Throw New MagicException(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rejects start rows above 65536. Text that does not parse leaves 0 and passes this check.
    ''' </summary>
    Public Sub Validate_TextStartTransactionRow(ByVal ctlText As TextBox, ByRef boolChecked As Boolean)
        Dim transRowNumber As Integer
        Try
            If boolChecked AndAlso ctlText.Name = TransStartRowTextBox.Name Then
                Int32.TryParse(ctlText.Text, transRowNumber)
                If (transRowNumber > 65536) Then
                    ErrorProvider1.SetError(ctlText, MsgReader.GetString("E00040080"))
                End If
            End If

        Catch ex As Exception
            ' Rethrow as MagicException
            Throw New MagicException(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Picks the empty-field message by control: the source path, either column box (with its label
    ''' name), or otherwise the start-row message.
    ''' </summary>
    Public Sub SetTextEmptyMessage(ByVal ctlText As TextBox)
        If ctlText.Name = SourceFileTextBox.Name Then
            ErrorProvider1.SetError(ctlText, MsgReader.GetString("E00040020"))
        ElseIf ctlText.Name = StartColTextBox.Name Or ctlText.Name = EndColTextBox.Name Then
            ErrorProvider1.SetError(ctlText, String.Format(MsgReader.GetString("E00040040"), GetLabelName(ctlText)))
        Else
            ErrorProvider1.SetError(ctlText, MsgReader.GetString("E00040080"))
        End If
    End Sub

#End Region

#Region "GetWorksheetName"

    ''' <summary>
    ''' Opens the workbook through OLE DB, trying the "2003" connection string first and then
    ''' "2007". If both fail, it throws a generic error. The worksheet combo is refilled with a
    ''' blank first entry and then the names of schema tables whose names, once quotes are removed,
    ''' end in "$". The connection is closed in Finally.
    ''' </summary>
    Public Sub ReadWorksheetName(ByVal strFileName As String)

        Dim strConnectionString As String = String.Empty
        Dim objConnection As OleDbConnection = Nothing

        Dim restrictions As String() = New String(3) {}
        ' Index 3 of the GetSchema "Tables" restrictions is the table type, so only entries of
        ' type TABLE are returned.
        restrictions(3) = "TABLE"

        Try
            ' Validation connection string (2003 / 2007)
            Try
                '   ”Microsoft.ACE.OLEDB.12.0″ for 2007 Version (.xlsx)
                '   ”Microsoft.Jet.OLEDB.4.0″ for 2003 Version (.xls)
                strConnectionString = ExcelReaderInterop.GetConnectionString(strFileName, "2003")
                objConnection = New OleDbConnection(strConnectionString)
                objConnection.Open()
            Catch excepExcel2003 As Exception
                Try
                    strConnectionString = ExcelReaderInterop.GetConnectionString(strFileName, "2007")
                    objConnection = New OleDbConnection(strConnectionString)
                    objConnection.Open()
                Catch excepExcel2007 As Exception
                    Throw New MagicException(MsgReader.GetString("E00000006"))
                End Try
            End Try

            ' Get worksheet name
            Dim dtSchema As DataTable
            dtSchema = objConnection.GetSchema("Tables", restrictions)
            WorksheetComboBox.Items.Clear()

            ' Initialize a blank values in the combo box
            WorksheetComboBox.Items.Add("")

            For Each row As DataRow In dtSchema.Rows
                ' Names that do not end in "$" are skipped by the empty branch.
                If Not row("TABLE_NAME").ToString().Replace("'", "").EndsWith("$") Then

                Else
                    ' Strips the outer quotes, un-doubles inner quotes and removes the "$". For
                    ' example, 'Bob''s Sheet$' becomes Bob's Sheet.
                    If row("TABLE_NAME").ToString().StartsWith("'") Then
                        row("TABLE_NAME") = row("TABLE_NAME").ToString().Remove(0, 1)
                    End If
                    If row("TABLE_NAME").ToString().EndsWith("'") Then
                        row("TABLE_NAME") = row("TABLE_NAME").ToString().Remove(row("TABLE_NAME").ToString().Length - 1, 1)
                    End If
                    row("TABLE_NAME") = row("TABLE_NAME").ToString().Replace("''", "'")
                    row("TABLE_NAME") = row("TABLE_NAME").ToString().Remove(row("TABLE_NAME").ToString().Length - 1, 1)
                    WorksheetComboBox.Items.Add(row("TABLE_NAME"))
                End If
            Next
            ' Selecting the blank entry leaves the worksheet "not selected" for
            ' Validate_IsListSelected until the user picks one.
            WorksheetComboBox.SelectedIndex = 0

        Catch ex As IO.FileNotFoundException
            Throw New MagicException(MsgReader.GetString("E00040010"))
        Catch ex As IO.FileLoadException
            ' This exception is shown here and not rethrown, so the caller carries on after the
            ' message.
            MessageBox.Show(ex.Message)
        Catch ex As OleDbException
            WorksheetComboBox.Items.Clear()
            Throw New MagicException(ex.Message)
        Catch ex As Exception
            WorksheetComboBox.Items.Clear()
            Throw New MagicException(ex.Message)
        Finally
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
            objConnection = Nothing
        End Try
    End Sub

#End Region

#Region "Get Column Index"

    ''' <summary>
    ''' Converts one or two column letters to a 1-based position: A = 1, Z = 26, "AB" = 1*26 + 2 =
    ''' 28. Any other length falls through the Select, and the function returns Integer's default 0.
    ''' The one-letter case does not trim, so callers pass trimmed text.
    ''' </summary>
    Public Function GetColumnIndex(ByVal columnLetter As String) As Integer
        '(Includes support for more than 1 letter, i.e., AB, BC, etc.)
        Try
            Select Case Len(columnLetter)
                Case 1
                    Return Asc(UCase(columnLetter)) - 64
                Case 2
                    Dim char1 As String
                    Dim position1 As Integer
                    char1 = Asc(columnLetter.Trim().ToUpper().Substring(0, 1))
                    position1 = (char1 - 64)
                    Dim char2 As String
                    Dim position2 As Integer
                    char2 = Asc(columnLetter.Trim().ToUpper().Substring(columnLetter.Trim().Length - 1, 1))
                    position2 = (char2 - 64)
                    Return (position1 * 26) + position2
            End Select
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

#End Region

#Region "Added Datatable & Column"

    ''' <summary>
    ''' Compares the first field of every row with columnName and keeps scanning after a match. The
    ''' result is True when any row matched.
    ''' </summary>
    Private Function CheckColumnExists(ByVal excelColumnDatatable As DataTable, ByVal columnName As String) As Boolean

        Dim booleanColumn As Boolean = False
        For Each existingDataRow As DataRow In excelColumnDatatable.Rows
            If existingDataRow(0) = columnName Then
                booleanColumn = True
            End If
        Next
        Return booleanColumn
    End Function

#End Region

#Region "Validate All Groupbox"

    ''' <summary>
    ''' Collects errors from both group boxes. The first message becomes the summary and the rest
    ''' become detail, and they are passed to the exception manager. boolProceed is set to False
    ''' only when at least one error exists.
    ''' </summary>
    Public Sub DisplayDetailError(ByRef boolProceed As Boolean)
        Dim firstError As New Text.StringBuilder
        Dim detailError As New Text.StringBuilder

        Call GetDetailError(SourceGroupBox, firstError, detailError)
        Call GetDetailError(DestinationGroupBox, firstError, detailError)

        ' Display error to user and log
        If firstError.Length > 0 Then
            boolProceed = False
            ZALVALIXExceptionManager.LogAndShowError(firstError.ToString(), detailError.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Looks only at the group box's direct child controls, in collection order. The first
    ''' non-empty error seen across calls goes to fistError and every later one to detailError.
    ''' </summary>
    Public Sub GetDetailError(ByVal groupCtl As GroupBox, ByRef fistError As Text.StringBuilder, ByRef detailError As Text.StringBuilder)
        Dim strErrMessage As String
        For Each ctlControl As Control In New ArrayList(groupCtl.Controls) 'Panel Controls (a copy, as in ValidateAllControl)
            strErrMessage = ErrorProvider1.GetError(ctlControl).Trim()
            If strErrMessage <> String.Empty Then
                If fistError.Length > 0 Then
                    If strErrMessage.Trim.Length > 0 Then
                        detailError.AppendLine(String.Format("{0}", strErrMessage.Trim()))
                    End If
                Else
                    If strErrMessage.Trim.Length > 0 Then
                        fistError.AppendLine(String.Format("{0}", strErrMessage.Trim()))
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "Utility"

    Private Sub SetDefaultValues()
        SourceFileTextBox.Text = ""
        ' Index 1 is chosen because Validate_IsListSelected treats index 0 as no selection.
        ToTableComboBox.SelectedIndex = 1
        StartColTextBox.Text = ""
        EndColTextBox.Text = ""

        ' The integer 1 is converted to the text "1", which gives a valid default start row.
        TransStartRowTextBox.Text = 1
        _excelFileName = ""

    End Sub

    Public Sub ClearAndDispose()
        ' Cleanup Datatable 
        _workSheetDataTable.Clear()
    End Sub

    ''' <summary>
    ''' Supplies the field name inserted into formatted messages; it is empty for any other control.
    ''' </summary>
    Public Function GetLabelName(ByVal ctlText As TextBox) As String

        Dim ctlTextName As String = ""
        If ctlText.Name = StartColTextBox.Name Then
            ctlTextName = "Start Column"
        ElseIf ctlText.Name = EndColTextBox.Name Then
            ctlTextName = "End Column"
        ElseIf ctlText.Name = TransStartRowTextBox.Name Then
            ctlTextName = "Transaction Start Row"
        End If

        Return ctlTextName

    End Function

#End Region

#Region "Delete Table data"

    ''' <summary>
    ''' Deletes every row of the selected table on its own connection, without a transaction, and
    ''' does not create the database first. Only SqlCeException is wrapped; other exceptions pass
    ''' through unchanged.
    ''' </summary>
    Private Sub DeleteTableData()
        Dim databaseConnectionString As String = String.Empty
        Dim sqlceConn As SqlCeConnection = Nothing
        Dim sqlceCmd As SqlCeCommand = Nothing
        Try

            Dim strTableName As String = ToTableComboBox.SelectedItem.ToString()

            ' Set databaseConnectionString
            databaseConnectionString = strConnectionString

            ' Open connection
            sqlceConn = New SqlCeConnection(databaseConnectionString)
            sqlceConn.Open()

            sqlceCmd = sqlceConn.CreateCommand()
            sqlceCmd.CommandText = "DELETE from " & strTableName
            sqlceCmd.ExecuteNonQuery()

        Catch wkbExcep As SqlCeException
            Throw New MagicException(wkbExcep.Message.ToString())
        Finally
            If sqlceConn.State = Open Then
                sqlceConn.Close()
            End If

            sqlceConn = Nothing
            If Not sqlceCmd Is Nothing Then
                sqlceCmd.Dispose()
            End If
        End Try
    End Sub

#End Region

#End Region

End Class
