Imports System.Reflection
Imports System.Windows.Forms

Public Class ZALVALIXExceptionManager

    Public Shared EnableExceptionLog As Boolean

    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Exception.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ' Shows an error modal message window providing a breif error message
    ' and a detailed error message
    Public Shared Sub LogAndShowError(ByVal errorMsgBrief As String, ByVal errorMsgDetails As String)

        Dim modalWindow As New ErrorWindow

        modalWindow.DetailedErrorMessage = errorMsgDetails
        modalWindow.BriefErrorMessage = errorMsgBrief
        modalWindow.ShowDialog()

        ' Logging happens only after the modal dialog closes.
        If EnableExceptionLog Then
            LogMessage(errorMsgDetails)
        End If

    End Sub

    Private Shared Sub LogMessage(ByVal ErrMsg As String)

        ZALVALIXLog.WriteToLog(ErrMsg)

    End Sub

    Private Shared Sub AlertMessage(ByVal s As String)

        MessageBox.Show(s)

    End Sub

    ' Writes a user friendly error message to a log.
    Public Shared Sub HandleException(ByVal ex As Exception)

        HandleException(ex, True)

    End Sub

    ' Writes a user friendly error message to a log.
    Public Shared Sub HandleException(ByVal ex As Exception, ByVal Alert As Boolean)

        Dim ErrMsg As String

        ErrMsg = ex.Source & " { " & ex.Message & " } "
        ' Each inner exception is prepended, so the innermost comes first and outer ones follow on
        ' tab-indented lines. This path logs whether or not EnableExceptionLog is set.
        Do While Not ex.InnerException Is Nothing

            ex = ex.InnerException
            ErrMsg = ex.Source & " { " & ex.Message & " } " & vbCrLf & vbTab & ErrMsg

        Loop
        LogMessage(ErrMsg)

    End Sub

    Public Shared Function GetMessage(ByVal MsgId As String) As String

        ' GetString returns Nothing for an unknown id.
        Return MsgReader.GetString(MsgId)

    End Function

End Class
