' Edits an AES-encrypted configuration file as plain XML. Reading decrypts the file named in
' txtFileName, deserializes it into a ConfigurationMaster, runs SetEmptyString on each of its six
' setups and shows the decrypted XML in the editor. Saving goes the other way: the editor text is
' parsed, normalized the same way, serialized again, encrypted and written to the same path, after
' which the global configuration is reloaded. txtFileName.Text is the shared target for every read
' and write, so it must name the intended file before either runs. Failures go through
' ZALVALIXExceptionManager.LogAndShowError using resource message texts.
Imports ZALVALIX.Magic.Common
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports ZALVALIX.MAGIC.Common.HelperModule

Public Class frmQuickConversionConfigurationEditor

    ''' <summary>
    ''' Set once on Load and used as the default location for magic.xml and the browse dialog.
    ''' </summary>
    Private _applicationFolder As String
    ''' <summary>
    ''' Holds the last configuration loaded, parsed from the editor or newly created; each read or
    ''' save replaces it.
    ''' </summary>
    Dim _configurationMaster As ConfigurationMaster
    ''' <summary>
    ''' Message texts such as E00000050 are read from the resources of the assembly that holds
    ''' ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared _msgReader As New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)


    ''' <summary>
    ''' Only fills in the default path; the file is read later, when the box is validated, a file is
    ''' browsed to, or a file is dropped.
    ''' </summary>
    Private Sub frmQuickConversionConfigurationEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _applicationFolder = System.AppDomain.CurrentDomain.BaseDirectory

        txtFileName.Text = _applicationFolder & "magic.xml"

    End Sub


    Private Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
        ' Create New always targets magic.xml in the application folder and replaces whatever path
        ' is in the box; the previous path is put back if the user keeps the existing file.
        Dim previousFileName As String = txtFileName.Text
        txtFileName.Text = _applicationFolder & "magic.xml"
        If System.IO.File.Exists(txtFileName.Text) Then
            'Ask user to confirm overwriting
            Dim dr As System.Windows.Forms.DialogResult
            ' Button2 (No) is the default, so pressing Enter keeps the existing file.
            dr = MessageBox.Show(String.Format("{0} has exist. Do you want to overwrite the file?", txtFileName.Text), "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If dr = System.Windows.Forms.DialogResult.Yes Then
                ' A fresh ConfigurationMaster is saved with its default values, and
                ' WriteConfigurationToFile also fills the editor with the resulting XML.
                _configurationMaster = New ConfigurationMaster()
                WriteConfigurationToFile(_configurationMaster)
            Else
                txtFileName.Text = previousFileName
            End If
        Else
            _configurationMaster = New ConfigurationMaster()
            WriteConfigurationToFile(_configurationMaster)
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        'Deserialize the xml text
        Try

            ' Whitespace-only text counts as empty and shows E00000050 without touching the file.
            If txtConfiguratiorEditor.Text.Trim.Length > 0 Then
                ' If the XML is invalid, Deserialize throws and the Catch below reports it, so
                ' nothing is written.
                Dim memoryStream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(txtConfiguratiorEditor.Text.Trim))
                Dim _xmlserializer As New XmlSerializer(GetType(ConfigurationMaster))
                _configurationMaster = CType(_xmlserializer.Deserialize(memoryStream), ConfigurationMaster)
                ' The same normalization runs on read, so saved and loaded objects both pass
                ' through SetEmptyString.
                _configurationMaster.Setup1.SetEmptyString()
                _configurationMaster.Setup2.SetEmptyString()
                _configurationMaster.Setup3.SetEmptyString()
                _configurationMaster.Setup4.SetEmptyString()
                _configurationMaster.Setup5.SetEmptyString()
                _configurationMaster.Setup6.SetEmptyString()

                ' Writes to whatever path is in txtFileName, which need not be magic.xml.
                WriteConfigurationToFile(_configurationMaster)

                ' The global configuration is always reloaded from magic.xml in the application
                ' folder, whichever path was just written.
                GBLConfigurationMaster = ConfigurationMaster.ReadConfigurationFromFile(Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "magic.xml"))

                memoryStream.Close()
                MessageBox.Show("Data is saved")
            Else
                ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000050"), "XML Data"), String.Empty)
            End If

        Catch ex As Exception
            ' The file name fills any {0} placeholder in the exception message.
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", txtFileName.Text), String.Empty)
        End Try

    End Sub


    ''' <summary>
    ''' Validated fires when focus leaves the box, so typing a path and tabbing out reloads the
    ''' editor.
    ''' </summary>
    Private Sub txtFileName_Validated(sender As Object, e As EventArgs) Handles txtFileName.Validated
        Try
            'Read xml file
            ReadConfigurationFromFile()
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", txtFileName.Text), String.Empty)
        End Try
    End Sub


    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' There are three distinct messages: E00000003 for a missing file, E00000004 for an empty or
    ''' whitespace-only file, and E00000005 when decryption throws. In each of these cases, and when
    ''' the XML fails to deserialize, both the editor and _configurationMaster keep their previous
    ''' contents.
    ''' </summary>
    Private Sub ReadConfigurationFromFile()
        Try
            If File.Exists(txtFileName.Text) Then

                Dim _xmlserializer As New XmlSerializer(GetType(ConfigurationMaster))
                Dim decryptString As String
                Dim encryptString As String = File.ReadAllText(txtFileName.Text)
                If encryptString.Trim.Length > 0 Then
                    Try
                        ' Decryption errors are caught here so they get their own message rather
                        ' than the raw exception text.
                        decryptString = AESDecrypt(encryptString)
                    Catch ex As Exception
                        ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000005"), txtFileName.Text), String.Empty)
                        Exit Sub
                    End Try
                    Dim memoryStream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(decryptString))
                    ' Deserialization comes before the editor is updated, so malformed decrypted
                    ' XML leaves the editor showing its old text.
                    _configurationMaster = CType(_xmlserializer.Deserialize(memoryStream), ConfigurationMaster)
                    _configurationMaster.Setup1.SetEmptyString()
                    _configurationMaster.Setup2.SetEmptyString()
                    _configurationMaster.Setup3.SetEmptyString()
                    _configurationMaster.Setup4.SetEmptyString()
                    _configurationMaster.Setup5.SetEmptyString()
                    _configurationMaster.Setup6.SetEmptyString()
                    memoryStream.Close()
                    ' The editor shows the decrypted text as stored, not the normalized object, so
                    ' SetEmptyString changes are not visible here until the next save.
                    txtConfiguratiorEditor.Text = decryptString
                Else
                    ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000004"), txtFileName.Text), String.Empty)
                End If
            Else
                ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000003"), txtFileName.Text), String.Empty)
                Exit Sub
            End If
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", txtFileName.Text), String.Empty)
        End Try
    End Sub


    ''' <summary>
    ''' The object is serialized to bytes, decoded as UTF-8, encrypted and written over the target
    ''' path. The editor then shows the plain XML of the object as written.
    ''' </summary>
    Private Sub WriteConfigurationToFile(configObject As ConfigurationMaster)
        'Serialize the object to a memoryStream
        Dim xmlserializer As New XmlSerializer(GetType(ConfigurationMaster))
        Dim memoryStream As New MemoryStream()
        xmlserializer.Serialize(memoryStream, configObject)
        Dim xmlStr As String = UTF8Encoding.UTF8.GetString(memoryStream.ToArray())
        memoryStream.Close()

        'Encrypt the Xml string
        Dim encryptedStr As String = AESEncrypt(xmlStr)

        ' WriteAllText replaces an existing file; an invalid or inaccessible path throws to the
        ' caller.
        System.IO.File.WriteAllText(txtFileName.Text, encryptedStr)

        txtConfiguratiorEditor.Text = xmlStr
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        OpenFileDialog1.InitialDirectory = _applicationFolder

        'Clear the file name first so that the dialog starts without a preselected file
        OpenFileDialog1.FileName = ""

        ' Only OK loads a file; cancelling leaves the current path and editor untouched.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFileName.Text = OpenFileDialog1.FileName
            Try
                'Read xml file
                ReadConfigurationFromFile()
            Catch ex As Exception
                ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", txtFileName.Text), String.Empty)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Only the first dropped file with an .xml extension is used and the rest are ignored; if none
    ''' qualifies, "No valid file found" is shown.
    ''' </summary>
    Private Sub txtFileName_DragDrop(sender As Object, e As DragEventArgs) Handles txtFileName.DragDrop
        Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())

        ' An empty drop list is skipped without any message.
        If files.Length > 0 Then
            For Each filename As String In files
                Dim _fileinfo As New FileInfo(filename)
                ' The comparison is case-insensitive, so ".XML" is accepted too.
                If _fileinfo.Extension.ToLower = ".xml" Then

                    txtFileName.Text = filename

                    Try
                        'Read xml file
                        ReadConfigurationFromFile()
                    Catch ex As Exception
                        ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", txtFileName.Text), String.Empty)
                    End Try

                    Exit Sub
                End If
            Next
            ZALVALIXExceptionManager.LogAndShowError(String.Format("No valid file found"), String.Empty)

        End If
    End Sub

    ''' <summary>
    ''' Without a non-None Effect set here the drop is refused and DragDrop never fires; data that
    ''' is not a file drop leaves the effect unchanged.
    ''' </summary>
    Private Sub txtFileName_DragEnter(sender As Object, e As DragEventArgs) Handles txtFileName.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop, False) = True Then
            ' Allow all DragDropEffects
            e.Effect = DragDropEffects.All
        End If
    End Sub


    ''' <summary>
    ''' Uses the same serialize, encrypt and write steps as WriteConfigurationToFile, but for
    ''' QuickConversionConfigMaster and without updating the editor box.
    ''' </summary>
    Private Sub WriteQuickConvConfigurationToFile(configObject As QuickConversionConfigMaster)
        'Serialize the object to a memoryStream
        Dim xmlserializer As New XmlSerializer(GetType(QuickConversionConfigMaster))
        Dim memoryStream As New MemoryStream()
        xmlserializer.Serialize(memoryStream, configObject)
        Dim xmlStr As String = UTF8Encoding.UTF8.GetString(memoryStream.ToArray())
        memoryStream.Close()

        'Encrypt the Xml string
        Dim encryptedStr As String = AESEncrypt(xmlStr)

        System.IO.File.WriteAllText(txtFileName.Text, encryptedStr)
    End Sub


End Class
