' Loads every row of one table from a SQL Server Compact database file into LookupReportItem
' objects. The constructor does all the work. Its request item's Table names the table, and its
' ten column codes map source columns C01 to C30 onto the result's Column1 to Column10. Any
' failure during loading is shown in a message box and swallowed, not thrown.
' GenerateLookupDataList must be called after construction and throws when no rows were loaded,
' which is also what a failed load produces.
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Data.SqlServerCe

Public Class LookupReportItemList

    ''' <summary>
    ''' Created first in the constructor, so after a failed load it is an empty list rather than
    ''' Nothing.
    ''' </summary>
    Private _lookupDataList As List(Of LookupReportItem)
    ''' <summary>
    ''' Stays 0 unless every row was processed without error.
    ''' </summary>
    Private _totalRec As Integer
    Private _tableName As String

    Private Shared MsgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' Computed once when the type is initialized, from the folder in the MagicDB setting plus the
    ''' fixed file name Excel2DB.sdf.
    ''' </summary>
    Private Shared strDBPath As String = Path.Combine(My.Settings.MagicDB, "Excel2DB.sdf")
    ''' <summary>
    ''' The path is wrapped in double quotes inside the connection string, so a path containing
    ''' spaces or semicolons stays one value.
    ''' </summary>
    Private Shared strConnectionString As String = String.Format("Data Source = ""{0}"";Password='<db-password>';", strDBPath)

    Public ReadOnly Property TotalRec() As Integer
        Get
            Return _totalRec
        End Get
    End Property

    Public ReadOnly Property TableName() As String
        Get
            Return _tableName
        End Get
    End Property

    Public Sub New(ByVal lookupData As LookupReportItem)

        Dim sqlConn As SqlCeConnection = Nothing
        Dim sqlCmdd As SqlCeCommand = Nothing

        Try
            _lookupDataList = New List(Of LookupReportItem)
            ' A missing database file is reported before any connection is attempted.
            If Not File.Exists(strDBPath) Then
                Throw New MagicException(MsgReader.GetString("E00041001"))
            End If

            ' check table name is input
            If lookupData.Table.Trim = String.Empty Then
                Throw New MagicException(MsgReader.GetString("E00041002"))
            End If


            'Retrieve excel detail
            sqlConn = New SqlCeConnection(strConnectionString)
            sqlConn.Open()
            Dim lookupItem As LookupReportItem
            ' The table name is bracket-quoted, and any "]" in it is doubled, so A]B becomes
            ' [A]]B].
            Dim sqlCmd As String = "SELECT * FROM [" & lookupData.Table.Replace("]", "]]") & "]"
            Dim sqlDa As New SqlCeDataAdapter(sqlCmd, sqlConn)
            Dim dsData As New DataSet
            ' The DataTable is named after the requested table so the loop below can fetch it by
            ' the same name.
            sqlDa.Fill(dsData, lookupData.Table)
            For Each dr As DataRow In dsData.Tables(lookupData.Table).Rows
                lookupItem = New LookupReportItem
                ' For each source column number i from 1 to 30, the first request column in order
                ' 1 to 10 whose code ends in i's two-digit form takes cell C{i}. Continue For
                ' skips the rest, so if Column1 and Column3 both end in "05", only Column1 gets
                ' C05 and Column3 stays "". A code ending outside 01 to 30 never matches.
                For i As Integer = 1 To 30 'Count MAX=30
                    If Not IsNothingOrEmptyString(lookupData.Column1) Then
                        ' This requires each non-empty code to be at least two characters long, or
                        ' Substring throws and the general handler reports the error.
                        If lookupData.Column1.Substring(lookupData.Column1.Length - 2) = i.ToString("00") Then
                            ' DBNull.ToString gives "", so a null cell becomes an empty string. If
                            ' the table lacks a column named C{i}, an exception is raised and
                            ' shown in the message box.
                            lookupItem.Column1 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column2) Then
                        If lookupData.Column2.Substring(lookupData.Column2.Length - 2) = i.ToString("00") Then
                            lookupItem.Column2 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column3) Then
                        If lookupData.Column3.Substring(lookupData.Column3.Length - 2) = i.ToString("00") Then
                            lookupItem.Column3 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column4) Then
                        If lookupData.Column4.Substring(lookupData.Column4.Length - 2) = i.ToString("00") Then
                            lookupItem.Column4 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column5) Then
                        If lookupData.Column5.Substring(lookupData.Column5.Length - 2) = i.ToString("00") Then
                            lookupItem.Column5 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column6) Then
                        If lookupData.Column6.Substring(lookupData.Column6.Length - 2) = i.ToString("00") Then
                            lookupItem.Column6 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column7) Then
                        If lookupData.Column7.Substring(lookupData.Column7.Length - 2) = i.ToString("00") Then
                            lookupItem.Column7 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column8) Then
                        If lookupData.Column8.Substring(lookupData.Column8.Length - 2) = i.ToString("00") Then
                            lookupItem.Column8 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column9) Then
                        If lookupData.Column9.Substring(lookupData.Column9.Length - 2) = i.ToString("00") Then
                            lookupItem.Column9 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                            Continue For
                        End If
                    End If
                    If Not IsNothingOrEmptyString(lookupData.Column10) Then

                        If lookupData.Column10.Substring(lookupData.Column10.Length - 2) = i.ToString("00") Then
                            ' This is the last check in the loop body, so there is no Continue
                            ' For.
                            lookupItem.Column10 = dr(String.Format("C{0}", i.ToString("00"))).ToString
                        End If
                    End If
                Next
                _lookupDataList.Add(lookupItem)
            Next
            ' Both values are set only after every row succeeded, so on failure TableName stays
            ' Nothing and TotalRec stays 0.
            _tableName = lookupData.Table
            _totalRec = dsData.Tables(lookupData.Table).Rows.Count

        Catch msgEx As MagicException
            ' Both handlers only display the error. The caller can detect the failure solely
            ' through an empty list or a TotalRec of 0.
            MessageBox.Show(msgEx.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If sqlConn IsNot Nothing Then
                ' Closes only a connection that actually opened. If Open threw, the object exists
                ' but is not open.
                If sqlConn.State = ConnectionState.Open Then
                    sqlConn.Close()
                End If
            End If
            sqlConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the constructor's list itself, not a copy. It throws MagicException when the list is
    ''' empty, whether the table had no rows or loading failed.
    ''' </summary>
    Public Function GenerateLookupDataList() As List(Of LookupReportItem)
        If _lookupDataList Is Nothing Then
            ' throw new magic exception no record found
            Throw New MagicException("No record found.")
        End If

        If _lookupDataList.Count = 0 Then
            ' throw new magic exception no record found
            Throw New MagicException("No record found.")
        End If

        Return _lookupDataList
    End Function

End Class
