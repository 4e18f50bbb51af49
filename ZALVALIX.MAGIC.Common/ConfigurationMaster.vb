Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The older magic.xml layout: the login mode and six fixed quick conversion setups.
''' </summary>
<Serializable()> _
Public Class ConfigurationMaster
    Public Property LoginMode() As Boolean = False
    Public Property Setup1() As New QuickConfigurationItem
    Public Property Setup2() As New QuickConfigurationItem
    Public Property Setup3() As New QuickConfigurationItem
    Public Property Setup4() As New QuickConfigurationItem
    Public Property Setup5() As New QuickConfigurationItem
    Public Property Setup6() As New QuickConfigurationItem

    Shared _msgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' Reads an older-layout file and sets HelperModule.isOldMagicXMLFile. A file in the newer
    ''' layout raises InvalidOperationException, which the caller takes as its cue to read it as
    ''' QuickConversionConfigMaster.
    ''' </summary>
    Public Shared Function ReadConfigurationFromFile(ByVal fileName As String) As ConfigurationMaster
        Dim cfg As ConfigurationMaster
        Dim deserializer As New XmlSerializer(GetType(ConfigurationMaster))
        Dim deProtectedString, xmlvalue As String

        HelperModule.isOldMagicXMLFile = False
        If Not File.Exists(fileName) Then
            Throw New Exception(String.Format(_msgReader.GetString("E00000003"), fileName))
        End If
        xmlvalue = File.ReadAllText(fileName)
        If xmlvalue.Trim.Length = 0 Then
            Throw New Exception(String.Format(_msgReader.GetString("E00000004"), fileName))
        End If
        Try
            deProtectedString = AESDecrypt(xmlvalue)
        Catch ex As Exception
            Throw New Exception(String.Format(_msgReader.GetString("E00000005"), fileName))
        End Try

        Using memStream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(deProtectedString))
            cfg = CType(deserializer.Deserialize(memStream), ConfigurationMaster)
        End Using
        cfg.Setup1.SetEmptyString()
        cfg.Setup2.SetEmptyString()
        cfg.Setup3.SetEmptyString()
        cfg.Setup4.SetEmptyString()
        cfg.Setup5.SetEmptyString()
        cfg.Setup6.SetEmptyString()
        HelperModule.isOldMagicXMLFile = True
        Return cfg
    End Function
End Class
