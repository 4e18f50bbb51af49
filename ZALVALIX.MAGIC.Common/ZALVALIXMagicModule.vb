' Loads the application's saved configuration and supplies helper types for encryption,
' serialization and validation reporting. ReadConfigurationFromFile reads the file text and
' decrypts it with AESDecrypt. It then deserializes the XML as a QuickConversionConfigMaster, and
' if that layout does not match, it reads the older ConfigurationMaster layout and turns its six
' fixed setups into the SetupList. AESRijndael encrypts and decrypts strings with a key derived
' from a passphrase, and DPAPI protects byte arrays with the Windows machine-scoped data
' protection API. SerializationFormatterFactory returns BinaryFormatterWrapper instances behind
' ISerializationFormatter, and ErrorInfo copies a validation method's name, description and
' property name out of its ValidationArgs.
Imports System.IO
Imports System.Configuration.Install
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Text
Imports Microsoft.Office.Interop
Imports System.Resources
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.Management
Imports System.Security.Cryptography
''' <summary>
''' Plain holder that pairs a list text with its detail text; both properties start as Nothing.
''' </summary>
Public Class MagicFileTemplate
    Public Property ListValue As String
    Public Property DetailValue As String
End Class
''' <summary>
''' XmlSerializer reads and writes the public read/write properties LoginMode and SetupList;
''' ReadConfigurationFromFile loads files that hold this type in encrypted form.
''' </summary>
<Serializable()> _
Public Class QuickConversionConfigMaster

    ''' <summary>
    ''' Stays False when the XML has no LoginMode element, because XmlSerializer only assigns
    ''' members found in the document.
    ''' </summary>
    Private _loginMode As Boolean = False


    Public Property LoginMode() As Boolean
        Get
            Return _loginMode
        End Get
        Set(ByVal value As Boolean)
            _loginMode = value
        End Set
    End Property

    ''' <summary>
    ''' Created eagerly so that the old-layout conversion can call Add on a fresh instance without a
    ''' null check.
    ''' </summary>
    Private _setupList As New List(Of QCSetup)
    Public Property SetupList() As List(Of QCSetup)
        Get
            Return _setupList
        End Get
        Set(ByVal value As List(Of QCSetup))
            _setupList = value
        End Set
    End Property


    ''' <summary>
    ''' Message texts are looked up by key in the Common.Resources set of the assembly that holds
    ''' ZALVALIXExceptionManager.
    ''' </summary>
    Shared _msgReader As System.Resources.ResourceManager = New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)


    ''' <summary>
    ''' Checks run in this order, each with fileName in the message: a missing file raises
    ''' E00000003, blank or whitespace-only content raises E00000004, and a decryption failure
    ''' raises E00000005.
    ''' </summary>
    Public Shared Function ReadConfigurationFromFile(ByVal fileName As String) As QuickConversionConfigMaster

        Dim cfg As New QuickConversionConfigMaster

        ' The old-layout serializer is built up front, but it is only used when the new layout
        ' fails to parse.
        Dim deserializer As New XmlSerializer(GetType(ConfigurationMaster))
        Dim cfgOld As New ConfigurationMaster


        Try

            If File.Exists(fileName) Then
                Dim deserializerNew As New XmlSerializer(GetType(QuickConversionConfigMaster))
                Dim deProtectedString, xmlvalue As String
                Dim memStream As MemoryStream
                xmlvalue = File.ReadAllText(fileName)
                If xmlvalue.Trim.Length > 0 Then
                    Try
                        ' The whole file text is treated as one encrypted string; any exception
                        ' here is replaced by the E00000005 message, so the original cause is not
                        ' passed on.
                        deProtectedString = AESDecrypt(xmlvalue)
                    Catch ex As Exception
                        Throw New Exception(String.Format(_msgReader.GetString("E00000005"), fileName))
                    End Try

                    ' The decrypted XML is encoded as UTF-8 and handed to the serializer through
                    ' an in-memory stream.
                    memStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(deProtectedString))
                    Try

                        ' XmlSerializer raises InvalidOperationException when the root element or
                        ' content does not fit QuickConversionConfigMaster, and that is what
                        ' starts the fallback to the older layout.
                        cfg = CType(deserializerNew.Deserialize(memStream), QuickConversionConfigMaster)


                    Catch EX1 As InvalidOperationException
                        ' A fresh stream is needed because the failed attempt has already moved
                        ' the first stream's position.
                        memStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(deProtectedString))
                        cfgOld = CType(deserializer.Deserialize(memStream), ConfigurationMaster)
                        'clear config if there is any empty property
                        cfgOld.Setup1.SetEmptyString()
                        ' These calls run before TemplateName.Trim is read on each of the six
                        ' setups below.
                        cfgOld.Setup2.SetEmptyString()
                        cfgOld.Setup3.SetEmptyString()
                        cfgOld.Setup4.SetEmptyString()
                        cfgOld.Setup5.SetEmptyString()
                        cfgOld.Setup6.SetEmptyString()
                        ' Only LoginMode and the setups whose TemplateName is not blank after
                        ' trimming carry over; the other setups are dropped.
                        cfg.LoginMode = cfgOld.LoginMode
                        ' Each kept slot becomes a QCSetup tagged with its slot name, in slot
                        ' order; for example, an old file with templates only in Setup2 and Setup5
                        ' gives two entries, "Setup2" then "Setup5".
                        Dim qcSetup As QCSetup
                        If cfgOld.Setup1.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup
                            qcSetup.SetupButton = "Setup1"
                            qcSetup.QcItem = cfgOld.Setup1
                            cfg.SetupList.Add(qcSetup)
                        End If
                        If cfgOld.Setup2.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup
                            qcSetup.SetupButton = "Setup2"
                            qcSetup.QcItem = cfgOld.Setup2
                            cfg.SetupList.Add(qcSetup)
                        End If
                        If cfgOld.Setup3.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup
                            qcSetup.SetupButton = "Setup3"
                            qcSetup.QcItem = cfgOld.Setup3
                            cfg.SetupList.Add(qcSetup)
                        End If
                        If cfgOld.Setup4.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup
                            qcSetup.SetupButton = "Setup4"
                            qcSetup.QcItem = cfgOld.Setup4
                            cfg.SetupList.Add(qcSetup)
                        End If
                        If cfgOld.Setup5.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup
                            qcSetup.SetupButton = "Setup5"
                            qcSetup.QcItem = cfgOld.Setup5
                            cfg.SetupList.Add(qcSetup)
                        End If
                        If cfgOld.Setup6.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup
                            qcSetup.SetupButton = "Setup6"
                            qcSetup.QcItem = cfgOld.Setup6
                            cfg.SetupList.Add(qcSetup)
                        End If

                    Catch ex As Exception

                        ' Any other failure, including one from the old-layout attempt, propagates
                        ' to the caller.
                        Throw ex
                    Finally

                        ' Closes whichever stream memStream refers to when the block ends.
                        memStream.Close()

                    End Try

                Else
                    Throw New Exception(String.Format(_msgReader.GetString("E00000004"), fileName))
                End If


            Else
                Throw New Exception(String.Format(_msgReader.GetString("E00000003"), fileName))
            End If


            ' On the new-layout path cfg is the deserialized instance; on the fallback path it is
            ' the fresh instance filled in above.
            Return cfg

        Catch ex As Exception

            Throw ex

        End Try

    End Function

End Class
''' <summary>
''' One entry of SetupList: the slot name it came from and its configuration item, which default to
''' an empty name and a new item.
''' </summary>
Public Class QCSetup
    Public Property SetupButton() As String = ""

    Public Property QcItem() As New QuickConfigurationItem

End Class

''' <summary>
''' Encrypt and Decrypt only reverse each other when both get the same passphrase, salt, iteration
''' count, initialization vector and key size.
''' </summary>
Public Class AESRijndael

    ''' <summary>
    ''' The output is the Base64 text of the CBC ciphertext with the default PKCS7 padding and
    ''' 128-bit block; for example, 20 plaintext bytes pad to 32 cipher bytes, which Base64 writes
    ''' as 44 characters.
    ''' </summary>
    Friend Shared Function Encrypt(ByVal plainText As String, _
                            ByVal passPhrase As String, _
                            ByVal saltValue As String, _
                            ByVal hashAlgorithm As String, _
                            ByVal passwordIterations As Integer, _
                            ByVal initVector As String, _
                            ByVal keySize As Integer _
                            ) As String

        Dim initVectorBytes, saltValueBytes, plainTextBytes As Byte()

        ' Convert the initialization vector into a byte array.
        ' Let us assume that it contains only ASCII characters.
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)

        ' Convert the salt value into a byte array.
        ' Let us assume that it contains only ASCII characters.
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

        ' Convert our plaintext into a byte array.
        ' Let us assume that plaintext contains UTF8-encoded characters.
        plainTextBytes = Encoding.UTF8.GetBytes(plainText)

        ' The default Rfc2898DeriveBytes constructor uses SHA1
        ' algorithm to generate the password derived bytes.
        Dim pdb As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(passPhrase, _
                                                    saltValueBytes, _
                                                    passwordIterations _
                                                    )

        ' keySize is given in bits, so keySize / 8 gives the byte count; 256 yields a 32-byte key.
        ' RijndaelManaged accepts 128, 192 or 256 bits.
        Dim keyBytes As Byte() = pdb.GetBytes(keySize / 8)

        Dim symmetricKey As RijndaelManaged = New RijndaelManaged()

        ' Only the mode is changed; padding and block size keep the RijndaelManaged defaults, and
        ' Decrypt relies on the same defaults.
        symmetricKey.Mode = CipherMode.CBC

        ' The ASCII initVector must come to 16 bytes to match the default 128-bit block size,
        ' otherwise creating the transform fails.
        Dim encryptor As ICryptoTransform = symmetricKey.CreateEncryptor( _
                                                         keyBytes, _
                                                         initVectorBytes _
                                                         )

        Dim memoryStream As MemoryStream = New MemoryStream()

        Dim cryptoStream As New CryptoStream(memoryStream, _
                                             encryptor, _
                                             CryptoStreamMode.Write)

        ' Writing through the CryptoStream pushes the encrypted full blocks into memoryStream.
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)

        ' Without FlushFinalBlock the last padded block would never be written, and the shorter
        ' ciphertext would fail to decrypt.
        cryptoStream.FlushFinalBlock()


        ' Step 1. Take the encrypted bytes from the memory stream.
        Dim cipherTextBytes As Byte() = memoryStream.ToArray()
        ' The bytes were copied out with ToArray before this point, so closing the streams does
        ' not lose the result.
        memoryStream.Close()
        cryptoStream.Close()

        ' Step 2. Convert an array of encrypted bytes to a Base64-encoded string.
        Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)

        ' Step 3. Return encrypted string.
        Encrypt = cipherText
    End Function

    ''' <summary>
    ''' Convert.FromBase64String throws FormatException on text that is not valid Base64; a wrong
    ''' key or IV, or damaged input, usually shows up as a CryptographicException for bad padding
    ''' while reading.
    ''' </summary>
    Friend Shared Function Decrypt(ByVal cipherText As String, _
                            ByVal passPhrase As String, _
                            ByVal saltValue As String, _
                            ByVal hashAlgorithm As String, _
                            ByVal passwordIterations As Integer, _
                            ByVal initVector As String, _
                            ByVal keySize As Integer _
                            ) As String

        Dim initVectorBytes, saltValueBytes, cipherTextBytes As Byte()

        ' Convert the initialization vector into a byte array.
        ' Let us assume that it contains only ASCII characters.
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)

        ' Convert the salt value into a byte array.
        ' Let us assume that it contains only ASCII characters.
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

        ' Convert our ciphertext into a byte array.
        cipherTextBytes = Convert.FromBase64String(cipherText)

        ' First, we must create a password, from which the key will be 
        ' derived. This password is generated from the specified 
        ' passphrase and salt value in several iterations.
        Dim pdb As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(passPhrase, _
                                                    saltValueBytes, _
                                                    passwordIterations _
                                                    )

        ' Use the password to generate pseudo-random bytes for the encryption
        ' key. Specify the size of the key in bytes (instead of bits).
        Dim keyBytes As Byte() = pdb.GetBytes(keySize / 8)

        ' Create uninitialized Rijndael encryption object.
        Dim symmetricKey As RijndaelManaged = New RijndaelManaged()

        ' It is reasonable to set encryption mode to Cipher Block Chaining
        ' (CBC). Use default options for other symmetric key parameters.
        symmetricKey.Mode = CipherMode.CBC

        Dim decryptor As ICryptoTransform = symmetricKey.CreateDecryptor( _
                                                         keyBytes, _
                                                         initVectorBytes _
                                                         )

        ' The stream is filled with the decoded ciphertext, and the CryptoStream below decrypts
        ' while it reads from it.
        Dim memoryStream As MemoryStream = New MemoryStream(cipherTextBytes)

        Dim cryptoStream As New CryptoStream(memoryStream, _
                                             decryptor, _
                                             CryptoStreamMode.Read)

        ' Since at this point we don't know what the size of decrypted data
        ' will be, allocate the buffer long enough to hold ciphertext;
        ' plaintext is never longer than ciphertext.
        Dim plainTextBytes(cipherTextBytes.Length) As Byte

        ' Start decrypting.
        Dim decryptedByteCount As Integer _
                  = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)

        ' Only the first decryptedByteCount bytes are decoded below, so the unused tail of the
        ' buffer, which VB sizes one element longer than the ciphertext, never reaches the string.
        memoryStream.Close()
        cryptoStream.Close()

        ' Convert decrypted data into a string. 
        ' Let us assume that the original plaintext string was UTF8-encoded.
        Decrypt = Encoding.UTF8.GetString(plainTextBytes, _
                                          0, _
                                          decryptedByteCount)
    End Function

End Class

''' <summary>
''' LocalMachine scope means any account on the same machine can unprotect the output, but another
''' machine cannot; both calls pass the same entropy array because Unprotect needs the entropy that
''' Protect used.
''' </summary>
Public Class DPAPI
    Private Shared s_aditionalEntropy As Byte() = {0, 0, 0, 0, 0}
    Public Shared Function Protect(ByVal data As Byte()) As Byte()
        Try
            ' Encrypt the data using DataProtectionScope.LocalMachine.
            Return ProtectedData.Protect(data, s_aditionalEntropy, DataProtectionScope.LocalMachine)
        Catch e As CryptographicException
            ' The CryptographicException is replaced by a plain Exception that carries its
            ' message, so callers cannot catch the specific type.
            Throw New Exception("Data was not encrypted. An error occurred." _
             + Environment.NewLine + e.Message)
        End Try
    End Function

    Public Shared Function Unprotect(ByVal data As Byte()) As Byte()
        Try
            'Decrypt the data using DataProtectionScope.LocalMachine.
            Return ProtectedData.Unprotect(data, s_aditionalEntropy, DataProtectionScope.LocalMachine)
        Catch e As CryptographicException
            ' Data protected on another machine, or with different entropy, ends up here.
            Throw New Exception("Data was not decrypted. An error occurred." _
               + Environment.NewLine + e.Message)

        End Try
    End Function
End Class


''' <summary>
''' Adapter that exposes BinaryFormatter through ISerializationFormatter; each wrapper owns the
''' single formatter created in its constructor.
''' </summary>
Public Class BinaryFormatterWrapper
    Implements ISerializationFormatter

    Private _formatter As BinaryFormatter


    Public Sub New()
        _formatter = New BinaryFormatter
    End Sub
    Public Function Deserialize(ByVal serializationStream As System.IO.Stream) As Object Implements ISerializationFormatter.Deserialize
        ' Returns Object, so the caller must cast the result to the type that was serialized.
        Return _formatter.Deserialize(serializationStream)
    End Function


    Public Sub Serialize(ByVal serializationStream As System.IO.Stream, ByVal graph As Object) Implements ISerializationFormatter.Serialize
        _formatter.Serialize(serializationStream, graph)
    End Sub


    ''' <summary>
    ''' Gives access to the wrapped instance so callers can change its settings before calling
    ''' Serialize or Deserialize.
    ''' </summary>
    Public ReadOnly Property Formatter() As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Get
            Return _formatter
        End Get
    End Property
End Class

''' <summary>
''' A module without a modifier has Friend access, so only this assembly can call GetFormatter; each
''' call returns a new wrapper.
''' </summary>
Module SerializationFormatterFactory
    Public Function GetFormatter() As ISerializationFormatter
        Return New BinaryFormatterWrapper
    End Function
End Module

''' <summary>
''' Read-only snapshot of one validation result, built from an IValidationMethod.
''' </summary>
Public Class ErrorInfo
    Private _validationName As String
    Private _description As String
    Private _property As String

    ''' <summary>
    ''' The three values are read once, so later changes to the ValidationArgs Description do not
    ''' show here; passing Nothing throws NullReferenceException.
    ''' </summary>
    Friend Sub New(ByVal validationMethod As IValidationMethod)
        _validationName = validationMethod.ValidationName
        _description = validationMethod.ValidationArgs.Description
        _property = validationMethod.ValidationArgs.PropertyName
    End Sub

    Public ReadOnly Property ValidationName() As String
        Get
            Return _validationName
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    ''' <summary>
    ''' The name is in brackets because Property is a Visual Basic keyword.
    ''' </summary>
    Public ReadOnly Property [Property]() As String
        Get
            Return _property
        End Get
    End Property

End Class

''' <summary>
''' Describes the property that a validation rule checks; fields not given to a constructor stay
''' Nothing, and Description is the only member that can be set afterwards.
''' </summary>
Public Class ValidationArgs
    Private _propertyName As String
    Private _friendlyPropertyName As String
    Private _description As String
    Private _customErrorDescription As String

    Public ReadOnly Property PropertyName() As String
        Get
            Return _propertyName
        End Get
    End Property

    Public ReadOnly Property FriendlyPropertyName() As String
        Get
            Return _friendlyPropertyName
        End Get
    End Property

    Public ReadOnly Property CustomErrorDescription() As String
        Get
            Return _customErrorDescription
        End Get
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Sub New(ByVal propertyName As String)
        _propertyName = propertyName
    End Sub

    Public Sub New(ByVal propertyName As String, ByVal friendlyPropertyName As String)
        _propertyName = propertyName
        _friendlyPropertyName = friendlyPropertyName
    End Sub


    Public Sub New(ByVal propertyName As String, ByVal friendlyPropertyName As String, ByVal customErrorDescription As String)
        _propertyName = propertyName
        _friendlyPropertyName = friendlyPropertyName
        _customErrorDescription = customErrorDescription
    End Sub

    ''' <summary>
    ''' Returns the property name, so an instance shown as text displays that name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _propertyName
    End Function

    ''' <summary>
    ''' Returns the same value as the instance property; passing Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function GetPropertyName(ByVal e As ValidationArgs) As String
        Return e.PropertyName
    End Function

    Public Shared Function GetFriendlyPropertyName(ByVal e As ValidationArgs) As String
        Return e.FriendlyPropertyName
    End Function
End Class
