''' <summary>
''' Holds one format error: its record number, column ordinal, column name and description text.
''' </summary>
Public Class FileFormatError
    Public Property RecordNo As Integer
    Public Property ColumnOrdinalNo As Integer
    Public Property ColumnName As String
    Public Property Description As String
End Class
