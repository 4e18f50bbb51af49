Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Module GlobalModule

    'To hold instance of Config Class
    Public GBLConfigurationMaster As ConfigurationMaster
    Public GBLNEWConfigurationMaster As QuickConversionConfigMaster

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
