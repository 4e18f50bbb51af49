''' <summary>
''' Line break characters that GCPFormat replaces or removes in field values.
''' </summary>
Public Class MagicConstants

    Public Const LineFeed As String = vbLf
    Public Const CarriageReturn As String = vbCr
    Public Const CarriageReturnLineFeed As String = vbCrLf

End Class
