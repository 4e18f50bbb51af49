' Shows a file's path and the SHA512 hash of its bytes as hex text, reading the whole file into
' memory at once.
Imports ZALVALIX.Magic.Common
Public Class frmGCMSHashingView

    Public Sub GetHash(ByVal inputSource As String)
        InputSourceTextBox.Text = inputSource
        HashTextBox.Text = HelperModule.ComputeHashAsHexString(System.IO.File.ReadAllBytes(inputSource), "SHA512")
    End Sub

End Class
