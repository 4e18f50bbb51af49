''' <summary>
''' Reads the keys of a Windows-style INI file ([SECTION] lines and key=value lines). Section and
''' key names are compared without regard to case; a missing file, section or key gives the
''' default value.
''' </summary>
Public Class INIFile

    Private _filePath As String

    Public Sub New(ByVal filePath As String)
        _filePath = filePath
    End Sub

    Public Function GetString(ByVal section As String, ByVal key As String, ByVal [default] As String) As String
        Dim currentSection As String = ""
        Dim line As String
        Dim pos As Integer

        If Not IO.File.Exists(_filePath) Then
            Return [default]
        End If

        For Each rawLine As String In IO.File.ReadAllLines(_filePath)
            line = rawLine.Trim
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                currentSection = line.Substring(1, line.Length - 2).Trim
            ElseIf line <> "" AndAlso Not line.StartsWith(";") Then
                pos = line.IndexOf("=")
                If pos > 0 AndAlso String.Compare(currentSection, section, True) = 0 _
                    AndAlso String.Compare(line.Substring(0, pos).Trim, key, True) = 0 Then
                    Return line.Substring(pos + 1).Trim
                End If
            End If
        Next

        Return [default]
    End Function

End Class
