Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Module GlobalModule

    'To hold instance of Config Class
    Public GBLConfigurationMaster As ConfigurationMaster
    Public GBLNEWConfigurationMaster As QuickConversionConfigMaster

    'Hash algorithm of the users' password files
    Public Const PasswordHashAlgorithm As String = "SHA256"

    'Password file of each user; a user name that is none of the four has no file
    Public Function GetPasswordFile(ByVal userName As String) As String
        Select Case UCase(userName)
            Case "BKMASTER"
                Return HelperModule.GetFilePasswordAdmin()
            Case "SUPER"
                Return HelperModule.GetFilePasswordSuperUser()
            Case "COMMON"
                Return HelperModule.GetFilePasswordCommonUser()
            Case "COMMON2"
                Return HelperModule.GetFilePasswordCommon2User()
            Case Else
                Return ""
        End Select
    End Function

    'True when the password matches the hash kept in the user's password file
    Public Function IsValidPassword(ByVal userName As String, ByVal password As String) As Boolean
        Dim passwordFile As String = GetPasswordFile(userName)
        If passwordFile = "" OrElse Not System.IO.File.Exists(passwordFile) Then Return False
        Return HelperModule.VerifyHash(password, PasswordHashAlgorithm, System.IO.File.ReadAllText(passwordFile).Trim())
    End Function

    'Replaces the user's password file with the hash of the new password
    Public Sub SavePassword(ByVal userName As String, ByVal password As String)
        System.IO.File.WriteAllText(GetPasswordFile(userName), HelperModule.ComputeHash(password, PasswordHashAlgorithm, Nothing))
    End Sub

    Public Function IsValidFileName(ByVal fileName As String) As Boolean
        Dim lValidCharsIndex As Integer

        Try
            'Checks if the File Name contains any of these reserved characters

            lValidCharsIndex = fileName.IndexOfAny(".;!,@#$%^&*+=/\?'|:<>`~""".ToCharArray)

            If Not HelperModule.IsNothingOrEmptyString(fileName) AndAlso lValidCharsIndex <> -1 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try


    End Function

End Module
