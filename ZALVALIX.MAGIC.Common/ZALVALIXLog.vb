' Appends error entries to CURRENT.log in an ExceptionLog folder under the application's base
' directory, and rolls the file over once it reaches 1024 bytes. Each write opens the file and
' checks its size. A full file is copied to a dated name and CURRENT.log is recreated. Then one
' ASCII entry is appended and the file is closed again.
Imports System.Globalization

Public Class ZALVALIXLog

    ''' <summary>
    ''' Fixes date formatting to en-US, so file names and timestamps come out the same under any
    ''' thread culture.
    ''' </summary>
    Public Shared enUSCulture As New CultureInfo("en-US")

    Private Shared Function GetLogFolder() As String
        Return AppDomain.CurrentDomain.BaseDirectory + "/ExceptionLog"
    End Function

    Private Shared Function GetCurrentFileName() As String
        Return "CURRENT.log"
    End Function

    Private Shared Function GetFilenameForClosingLog() As String
        Return String.Format("{0}.log", DateTime.Now.ToString("yyyyMMdd", enUSCulture))
    End Function

    Private Shared Function GetLogFileLimit() As Long
        Return 1024
    End Function

    Private Shared Function GetLogFieldSeparator() As String
        Return "|"
    End Function

    Private Shared Function IsLogFull(ByVal logfile As System.IO.FileInfo) As Boolean

        Return logfile.Length >= GetLogFileLimit()

    End Function

    Private Shared Function IsLogFull(ByVal logfilesize As Long) As Boolean

        Return logfilesize >= GetLogFileLimit()

    End Function

    Public Shared Sub WriteToLog(ByVal UserName As String, ByVal ComputerName As String, ByVal OSVersion As String, ByVal ErrorMessage As String)

        Dim currentLog As System.IO.FileStream
        Dim now As String
        Dim logBytes As Byte()

        If Not System.IO.Directory.Exists(GetLogFolder()) Then
            System.IO.Directory.CreateDirectory(GetLogFolder())
        End If

        If System.IO.File.Exists(GetLogFolder() + "/" + GetCurrentFileName()) Then

            currentLog = System.IO.File.Open(GetLogFolder() + "/" + GetCurrentFileName(), _
                                             System.IO.FileMode.Append)

            ' The size is checked before writing, so an entry can push the file past the limit and
            ' the rollover waits for the next call. Example: a 1000-byte file takes a 200-byte
            ' entry, and the next call sees 1200 and rolls over.
            If IsLogFull(currentLog.Length) Then

                Dim fileInfo As New System.IO.FileInfo(GetLogFolder() + "/" + GetCurrentFileName())
                ' Closed before copying because File.Open with no share argument holds the file
                ' exclusively.
                currentLog.Close()

                If System.IO.File.Exists(GetLogFolder() + "/" + GetFilenameForClosingLog()) Then

                    ' When today's dated file already exists, a random fraction is added to the
                    ' name so the copy does not collide with it.
                    fileInfo.CopyTo(GetLogFolder() + "/" + _
                                    String.Format("{0}_{1}.log", _
                                                  DateTime.Now.ToString("yyyyMMdd", enUSCulture), _
                                                  (New Random).NextDouble()))

                Else

                    fileInfo.CopyTo(GetLogFolder() + "/" + GetFilenameForClosingLog)

                End If

                ' File.Create truncates CURRENT.log, so the new file starts empty.
                currentLog = System.IO.File.Create(GetLogFolder() + "/" + GetCurrentFileName)

            End If

        Else

            currentLog = System.IO.File.Create(GetLogFolder() + "/" + GetCurrentFileName())

        End If

        now = DateTime.Now.ToString("yyyyMMdd HH:mm:ss", enUSCulture)

        ' ASCII turns any non-ASCII character into a question mark. An entry is a header line of
        ' time, user, computer and OS separated by |, then the message, then END with the same
        ' time.
        logBytes = System.Text.Encoding.ASCII.GetBytes _
            (now + GetLogFieldSeparator() + _
             UserName + GetLogFieldSeparator() + _
             ComputerName + GetLogFieldSeparator() + _
             OSVersion + vbCrLf + _
             ErrorMessage + _
             " END " + now + vbCrLf)

        currentLog.Write(logBytes, 0, logBytes.Length)
        currentLog.Close()

    End Sub

    Public Shared Sub WriteToLog(ByVal ErrorMessage As String)
        WriteToLog(Environment.UserName, Environment.MachineName, Environment.OSVersion.VersionString, ErrorMessage)
    End Sub


End Class
