' Declares two exception types that only pass an optional message to the base Exception, adding no
' fields.
Imports System

Public Class MagicException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class UnequalNumberOfFields
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
