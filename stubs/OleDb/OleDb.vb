' Stand-in for System.Data.OleDb with the Jet 4.0 / ACE Excel providers (Mono's OleDb is not
' implemented): this source file is compiled into each project that opens workbooks through OleDb,
' where its Friend classes take the place of System.Data's. The workbook named by the connection
' string's Data Source is read with the NuGet package ExcelDataReader; GetSchema("Tables") lists
' its sheets as the providers do ("Name$", quoted as 'My Sheet$' where the name needs it).
Imports System.Data.Common
Imports System.IO
Imports ExcelDataReader

Namespace Global.System.Data.OleDb

    Friend Class OleDbException
        Inherits DbException

        Friend Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    Friend Class OleDbConnection

        Private _state As ConnectionState = ConnectionState.Closed
        Private ReadOnly _sheetNames As New List(Of String)

        Private ReadOnly ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>
        ''' The workbook file named by "Data Source".
        ''' </summary>
        Private ReadOnly Property DataSource As String
            Get
                Dim builder As New DbConnectionStringBuilder()
                builder.ConnectionString = ConnectionString
                Dim value As Object = Nothing
                If builder.TryGetValue("Data Source", value) Then Return CStr(value).Trim()
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Opens the workbook and reads its sheet names; a missing, locked or non-Excel file throws
        ''' OleDbException.
        ''' </summary>
        Public Sub Open()
            Dim fileName As String = DataSource
            Try
                _sheetNames.Clear()
                Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                        Do
                            _sheetNames.Add(reader.Name)
                        Loop While reader.NextResult()
                    End Using
                End Using
            Catch ex As Exception
                If TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException Then
                    Throw New OleDbException(String.Format("Could not find file '{0}'.", fileName), ex)
                End If
                Throw New OleDbException("External table is not in the expected format.", ex)
            End Try
            _state = ConnectionState.Open
        End Sub

        Public Sub Close()
            _state = ConnectionState.Closed
        End Sub

        ''' <summary>
        ''' "Tables": one row per worksheet (TABLE_TYPE "TABLE"), sorted by name as the providers
        ''' list them. A restriction left Nothing matches everything.
        ''' </summary>
        Public Function GetSchema(ByVal collectionName As String, ByVal restrictionValues As String()) As DataTable
            If _state <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
            If Not String.Equals(collectionName, "Tables", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException(String.Format("The requested collection ({0}) is not defined.", collectionName))
            End If

            Dim table As New DataTable("Tables")
            table.Columns.Add("TABLE_CATALOG", GetType(String))
            table.Columns.Add("TABLE_SCHEMA", GetType(String))
            table.Columns.Add("TABLE_NAME", GetType(String))
            table.Columns.Add("TABLE_TYPE", GetType(String))

            Dim names As New List(Of String)
            For Each sheetName As String In _sheetNames
                names.Add(TableName(sheetName))
            Next
            names.Sort(StringComparer.OrdinalIgnoreCase)

            For Each name As String In names
                Dim values As Object() = {Nothing, Nothing, name, "TABLE"}
                Dim matches As Boolean = True
                If restrictionValues IsNot Nothing Then
                    For i As Integer = 0 To Math.Min(restrictionValues.Length, values.Length) - 1
                        If restrictionValues(i) IsNot Nothing AndAlso Not String.Equals(restrictionValues(i), CStr(values(i)), StringComparison.OrdinalIgnoreCase) Then matches = False
                    Next
                End If
                If matches Then table.Rows.Add(values)
            Next
            Return table
        End Function

        ' A sheet's table name: "Name$", or 'Name$' with inner apostrophes doubled when the name holds
        ' anything but letters, digits and underscores.
        Private Shared Function TableName(ByVal sheetName As String) As String
            Dim plain As Boolean = sheetName.Length > 0
            For Each ch As Char In sheetName
                If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then plain = False
            Next
            If plain Then Return sheetName & "$"
            Return "'" & sheetName.Replace("'", "''") & "$'"
        End Function

    End Class

    ''' <summary>
    ''' Declared by the callers (ucGridEditor) but never run: no command is executed against a workbook.
    ''' </summary>
    Friend Class OleDbCommand
    End Class

End Namespace
