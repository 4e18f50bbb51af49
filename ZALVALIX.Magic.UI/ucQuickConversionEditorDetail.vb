' A user control for adding, viewing, editing and deleting one quick conversion setup, all stored
' together in an encrypted "magic.xml" in the application's base folder. ViewExisting,
' EditExisting and AddNew set the record state, which ButtonState turns into enabled or disabled
' inputs. UpdateControls copies a loaded item into the inputs and UpdateQCItem builds an item back
' from them. SaveData validates through IsSavable, which also reloads the file into
' _qcConfigMaster, then replaces or adds the entry and rewrites the whole file. Every read and
' write goes through ReadConfigurationFromFile and WriteConfigurationToFile, which share
' _qcConfigMaster.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.IO
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.Xml.Serialization

Public Class ucQuickConversionEditorDetail

    Private lstQConv As New QuickConversionListCollection

    ''' <summary>
    ''' Holds an eRecordState value converted to text, so VIEW is stored as "2"; comparisons with
    ''' the enum convert the text back to a number.
    ''' </summary>
    Private _recordState As String

    ''' <summary>
    ''' Set by AddNew, ViewExisting and EditExisting. It decides which inputs ButtonState enables,
    ''' whether Cancel prompts, how IsSavable checks for duplicates and whether SaveData replaces an
    ''' entry.
    ''' </summary>
    Public Property RecordState() As String
        Get
            Return _recordState
        End Get
        Set(ByVal value As String)
            _recordState = value
        End Set
    End Property


    ''' <summary>
    ''' Define Quick Conversion Record States
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum eRecordState
        ADD
        EDIT
        VIEW
    End Enum

    Private Enum mode
        top
        up
        down
        bottom
    End Enum

    Private isFound As Integer


    ''' <summary>
    ''' In view mode nothing can have changed, so it returns to the list without asking. Otherwise
    ''' Cancel on the prompt stays on this screen, Yes saves and No discards. When the prompt is
    ''' never shown (None), it goes straight back to the list.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        'Do not save
        If RecordState = eRecordState.VIEW Then
            'Open Grid view
            ContainerForm.UcQuickConversionEditorList1.PopulateViewGrid()
            ContainerForm.ShowView()
            Return
        End If

        Dim dr = ProcessDataDirtyConfirmation()
        If dr = Windows.Forms.DialogResult.Cancel Then
            'Cancel operation
            Exit Sub
        ElseIf dr = Windows.Forms.DialogResult.Yes Then
            'Save data
            SaveData()
        End If

        'Open Grid view
        ContainerForm.UcQuickConversionEditorList1.PopulateViewGrid()
        ContainerForm.ShowView()
        Return
    End Sub

    ''' <summary>
    ''' Returns to the list only when SaveData succeeds; a failed validation keeps the user on this
    ''' screen with the message that SaveData already showed.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If SaveData() Then
                MessageBox.Show("Quick Conversion Setup saved successfully.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

                'Open Grid view
                ContainerForm.UcQuickConversionEditorList1.PopulateViewGrid()
                ContainerForm.ShowView()
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Failed to save Setup!", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches from view to edit by reloading the record under the label currently shown, which
    ''' also re-reads the file.
    ''' </summary>
    Private Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
        EditExisting(Me.txtQCLable.Text)

    End Sub

    ''' <summary>
    ''' The sheet list is refreshed whenever Excel is selected, even after the dialog is cancelled,
    ''' so it then uses whatever path is already in the text box.
    ''' </summary>
    Private Sub btnBrowseSourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSourceFile.Click
        Dim result = Me.OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Me.SourceFileNameTextBox.Text = OpenFileDialog1.FileName
        End If

        If rbSourceTypeExcel.Checked Then
            cboSourceWorksheet.Enabled = True
            PopulateSheets()
        Else
            cboSourceWorksheet.Enabled = False
        End If
    End Sub

    Private Sub btnBrowseSaveLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSaveLocation.Click
        Dim DestinationDirInfo As New FolderBrowserDialog

        ' The dialog starts in the folder from the ConvertCommonFolder setting; the chosen path is
        ' copied only on OK.
        Me.FolderBrowserDialog1.SelectedPath = My.Settings.ConvertCommonFolder

        Dim result = Me.FolderBrowserDialog1.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then
            Me.txtSaveLocation.Text = Me.FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub btnCommonTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCommonTemplate.Click

        Dim result As DialogResult
        Dim fileName As String = String.Empty
        result = Me.OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then

            fileName = OpenFileDialog1.FileName
            ' Only the file name is kept, for example "C:\t\a.mct" gives "a.mct".
            Me.txtCommonTemplate.Text = Path.GetFileName(fileName)
        End If
    End Sub

    Private Sub btnDefinitionBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefinitionBrowse.Click
        Dim result = Me.OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Me.txtDefinitionFile.Text = OpenFileDialog1.FileName

        End If
    End Sub

    ''' <summary>
    ''' Leaving Excel blanks the worksheet text and disables the box, because only Excel sources
    ''' have worksheets.
    ''' </summary>
    Private Sub rbSourceTypeExcel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSourceTypeExcel.CheckedChanged
        If rbSourceTypeExcel.Checked Then
            Me.cboSourceWorksheet.Enabled = True
        Else
            Me.cboSourceWorksheet.SelectedText = ""
            Me.cboSourceWorksheet.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the worksheet combo from the names that GetWorksheetNames returns, showing and storing
    ''' the "WorksheetName" column.
    ''' </summary>
    Private Sub PopulateSheets()
        Try
            Dim dt As DataTable = ExcelHelperModule.GetWorksheetNames(SourceFileNameTextBox.Text.Trim())
            ' When no table comes back, the combo keeps its previous list.
            If dt Is Nothing Then Return

            cboSourceWorksheet.DataSource = dt
            cboSourceWorksheet.DisplayMember = "WorksheetName"
            cboSourceWorksheet.ValueMember = "WorksheetName"
            ' Preselects the first sheet. An empty table makes Rows(0) throw, which the Catch
            ' below reports as an error.
            cboSourceWorksheet.SelectedValue = dt.Rows(0).Item(0)
        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Error population Worksheet Names : ", ex.Message.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Serializes the whole configuration, encrypts it and overwrites "magic.xml", so the file
    ''' always holds every setup and not just the one being edited.
    ''' </summary>
    Private Sub WriteConfigurationToFile(ByVal configObject As QuickConversionConfigMaster)
        Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(QuickConversionConfigMaster))
        Dim memoryStream As MemoryStream = New MemoryStream()

        ' LoginMode is stored as the opposite of the auto-login option on the container form:
        ' auto-login on gives False, off gives True.
        If ContainerForm.rbAutoLoginOn.Checked Then
            configObject.LoginMode = False
        Else
            configObject.LoginMode = True
        End If


        xmlSerializer.Serialize(memoryStream, configObject)
        ' The XML is produced in memory as UTF-8 and turned into a string so that it can be passed
        ' to AESEncrypt; ReadConfigurationFromFile reverses these steps with AESDecrypt and UTF-8
        ' bytes.
        Dim xmlString As String = System.Text.Encoding.UTF8.GetString(memoryStream.ToArray)
        memoryStream.Close()
        Dim encryptedString = HelperModule.AESEncrypt(xmlString)

        ' The path is built the same way as in ReadConfigurationFromFile, so both always work on
        ' the same file.
        IO.File.WriteAllText(AppDomain.CurrentDomain.BaseDirectory + "magic.xml", encryptedString)

    End Sub

    ''' <summary>
    ''' In-memory copy of every stored setup. ReadConfigurationFromFile replaces it, SaveData and
    ''' the Delete button change it, and WriteConfigurationToFile persists it.
    ''' </summary>
    Dim _qcConfigMaster As New ZALVALIX.MAGIC.Common.QuickConversionConfigMaster
    ''' <summary>
    ''' Message set by IsSavable on the first failed check; SaveData shows it.
    ''' </summary>
    Dim _validateErr As String = ""

    ''' <summary>
    ''' Message texts E00000003 to E00000005 come from the resources in the ZALVALIXExceptionManager
    ''' assembly. Their {0} placeholder receives the settings file path.
    ''' </summary>
    Private Shared _msgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

    ''' <summary>
    ''' Read Magic configuration data from 'magic.xml' file encrypted.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadConfigurationFromFile()

        ' The file sits next to the executable, not in a user folder.
        Dim settingsFilePath As String = AppDomain.CurrentDomain.BaseDirectory + "magic.xml"

        Try
            ' A missing file, an empty file and a file that cannot be decrypted each show their
            ' own resource message and leave _qcConfigMaster with whatever it held before.
            If IO.File.Exists(settingsFilePath) Then

                Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(QuickConversionConfigMaster))
                Dim oldXmlSerializer As XmlSerializer = New XmlSerializer(GetType(ConfigurationMaster))
                Dim xmlString As String = IO.File.ReadAllText(settingsFilePath)

                If xmlString.Trim.Length > 0 Then

                    ' XMLファイル読み込み
                    '＊既存ファイルを取り扱えるように互換性を実装（暫定対応(古いxml定義)のクラスも参照している）

                    ' XMLファイル読み込み
                    Dim decryptedString As String

                    Try
                        ' A decryption failure is reported with E00000005 and stops the read
                        ' before any XML parsing.
                        decryptedString = HelperModule.AESDecrypt(xmlString)
                    Catch ex As Exception

                        ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000005"), settingsFilePath),
                                                             String.Empty)

                        Exit Sub
                    End Try


                    ' The decrypted text is turned back into UTF-8 bytes because XmlSerializer
                    ' reads from a stream.
                    Dim memoryStream As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(decryptedString))

                    ' XmlSerializer reports an XML document it cannot map to
                    ' QuickConversionConfigMaster as InvalidOperationException, which sends the
                    ' read into the older ConfigurationMaster format below. Any other exception
                    ' goes up to the outer handler.
                    Try
                        '新しいXMLの形式でデシリアライズを試みる
                        _qcConfigMaster = xmlSerializer.Deserialize(memoryStream)

                    Catch InvalidOperationEx As System.InvalidOperationException
                        '新しい形式でエラーとなった場合、古いXMLの形式のデシリアライズを試みる
                        memoryStream = New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(decryptedString))

                        ' The first stream has been read by the failed attempt, so the older
                        ' format is read from a fresh stream over the same text.
                        Dim oldMagicConfig As ConfigurationMaster = Nothing
                        oldMagicConfig = oldXmlSerializer.Deserialize(memoryStream)

                        '旧XMLオブジェクトの空の要素にString.Emptyを設定
                        oldMagicConfig.Setup1.SetEmptyString()
                        oldMagicConfig.Setup2.SetEmptyString()
                        oldMagicConfig.Setup3.SetEmptyString()
                        oldMagicConfig.Setup4.SetEmptyString()
                        oldMagicConfig.Setup5.SetEmptyString()
                        oldMagicConfig.Setup6.SetEmptyString()

                        '書き込んだXMLは新しい形式 ★書き込み時は自動で行われる

                        '新しいXMLオブジェクトに旧XMLオブジェクトの値を移送
                        _qcConfigMaster = New QuickConversionConfigMaster()
                        Dim qcSetup As QCSetup = Nothing
                        ' The older format has six fixed slots, Setup1 to Setup6. Each slot with a
                        ' non-blank TemplateName becomes a list entry whose SetupButton is the
                        ' slot's name, for example Setup3 becomes "Setup3". Blank slots are
                        ' dropped, and the next write stores the new format.
                        _qcConfigMaster.LoginMode = oldMagicConfig.LoginMode

                        ' TemplateName can be trimmed safely here because SetEmptyString was
                        ' called on every slot just above.
                        If oldMagicConfig.Setup1.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup()
                            qcSetup.SetupButton = "Setup1"
                            qcSetup.QcItem = oldMagicConfig.Setup1
                            _qcConfigMaster.SetupList.Add(qcSetup)
                        End If
                        If oldMagicConfig.Setup2.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup()
                            qcSetup.SetupButton = "Setup2"
                            qcSetup.QcItem = oldMagicConfig.Setup2
                            _qcConfigMaster.SetupList.Add(qcSetup)
                        End If
                        If oldMagicConfig.Setup3.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup()
                            qcSetup.SetupButton = "Setup3"
                            qcSetup.QcItem = oldMagicConfig.Setup3
                            _qcConfigMaster.SetupList.Add(qcSetup)
                        End If
                        If oldMagicConfig.Setup4.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup()
                            qcSetup.SetupButton = "Setup4"
                            qcSetup.QcItem = oldMagicConfig.Setup4
                            _qcConfigMaster.SetupList.Add(qcSetup)
                        End If
                        If oldMagicConfig.Setup5.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup()
                            qcSetup.SetupButton = "Setup5"
                            qcSetup.QcItem = oldMagicConfig.Setup5
                            _qcConfigMaster.SetupList.Add(qcSetup)
                        End If
                        If oldMagicConfig.Setup6.TemplateName.Trim <> "" Then
                            qcSetup = New QCSetup()
                            qcSetup.SetupButton = "Setup6"
                            qcSetup.QcItem = oldMagicConfig.Setup6
                            _qcConfigMaster.SetupList.Add(qcSetup)
                        End If
                    Catch ex As Exception
                        Throw ex
                    Finally
                        memoryStream.Close()
                    End Try
                Else
                    ' E00000004 is used for a file that exists but holds only whitespace.
                    ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000004"), settingsFilePath),
                                                          String.Empty)
                End If
            Else
                ' E00000003 is used when the file does not exist, for example before the first
                ' setup is saved.
                ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000003"), settingsFilePath),
                                                     String.Empty)

                Exit Sub
            End If
        Catch ex As Exception
            ' Messages raised inside the read may carry a {0} placeholder, which is filled with
            ' the settings path here.
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", settingsFilePath),
                                                 String.Empty)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True as soon as the label, definition file, output file name or save location has
    ''' any non-blank text. It does not compare with the stored values, so a record that has only
    ''' been loaded also counts.
    ''' </summary>
    Private Function isDirty() As Boolean


        If Me.txtQCLable.Text.Trim <> "" Then
            Return True
        ElseIf Me.txtDefinitionFile.Text.Trim <> "" Then
            Return True
        ElseIf Me.txtOutputFileName.Text.Trim <> "" Then
            Return True
        ElseIf Me.txtSaveLocation.Text.Trim <> "" Then
            Return True
        ElseIf Me.txtDefinitionFile.Text.Trim <> "" Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Puts the control in add mode. ButtonState runs before ClearControls; unchecking the
    ''' value-date and consolidation boxes fires their CheckedChanged handlers, which disable the
    ''' dependent inputs again.
    ''' </summary>
    Public Sub AddNew()

        Dim lstData As New ZALVALIX.MAGIC.Common.QuickConversionList
        RecordState = eRecordState.ADD
        ButtonState(_recordState)
        ClearControls()

    End Sub

    ''' <summary>
    ''' VIEW locks every input and leaves only Modify and Delete enabled. In the other modes all
    ''' inputs are enabled, but in EDIT the label stays locked because the label is the key that
    ''' SaveData and Delete use to find the stored entry.
    ''' </summary>
    Private Sub ButtonState(ByVal pMode As String)

        If pMode = eRecordState.VIEW Then
            Me.btnModify.Enabled = True

            Me.btnSave.Enabled = False
            Me.btnDelete.Enabled = True

            Me.txtQCLable.Enabled = False
            Me.cboQCButton.Enabled = False
            Me.txtCommonTemplate.Enabled = False
            Me.btnCommonTemplate.Enabled = False
            Me.txtDefinitionFile.Enabled = False
            Me.btnDefinitionBrowse.Enabled = False
            Me.rbSourceTypeExcel.Enabled = False
            Me.rbSourceTypeSwift.Enabled = False
            Me.rbSourceTypeText.Enabled = False
            Me.SourceFileNameTextBox.Enabled = False
            Me.cboSourceWorksheet.Enabled = False
            Me.txtOutputFileName.Enabled = False
            Me.txtSaveLocation.Enabled = False
            Me.btnBrowseSaveLocation.Enabled = False
            Me.txtRemoveRowsFromEnd.Enabled = False
            Me.txtTransactionEndRow.Enabled = False
            Me.txtEliminateChar.Enabled = False
            Me.chkTrimData.Enabled = False
            Me.chkUseValueDate.Enabled = False
            Me.chkConsolidateAmount.Enabled = False
            Me.txtGroupByFields.Enabled = False
            Me.txtAppendData.Enabled = False
            Me.txtReferenceFields.Enabled = False
        Else
            Me.btnModify.Enabled = False
            Me.btnSave.Enabled = True

            If RecordState = eRecordState.EDIT Then
                Me.txtQCLable.Enabled = False
                Me.btnDelete.Enabled = True
            Else
                Me.txtQCLable.Enabled = True
                Me.btnDelete.Enabled = False
            End If


            Me.cboQCButton.Enabled = True
            Me.txtCommonTemplate.Enabled = True
            Me.btnCommonTemplate.Enabled = True
            Me.txtDefinitionFile.Enabled = True
            Me.btnDefinitionBrowse.Enabled = True
            Me.rbSourceTypeExcel.Enabled = True
            Me.rbSourceTypeSwift.Enabled = True
            Me.rbSourceTypeText.Enabled = True
            Me.SourceFileNameTextBox.Enabled = True
            Me.cboSourceWorksheet.Enabled = True
            Me.txtOutputFileName.Enabled = True
            Me.txtSaveLocation.Enabled = True
            Me.btnBrowseSaveLocation.Enabled = True
            Me.txtRemoveRowsFromEnd.Enabled = True
            Me.txtTransactionEndRow.Enabled = True
            Me.txtEliminateChar.Enabled = True
            Me.chkTrimData.Enabled = True
            Me.chkUseValueDate.Enabled = True
            Me.chkConsolidateAmount.Enabled = True
            Me.txtGroupByFields.Enabled = True
            Me.txtAppendData.Enabled = True
            Me.txtReferenceFields.Enabled = True
        End If


        ' The value-date and consolidation sub-controls follow their check boxes in every mode,
        ' just as the two CheckedChanged handlers at the end do.
        If Me.chkUseValueDate.Checked Then
            Me.cboValueDatePlusMinus.Enabled = True
            Me.txtValueDateAdded.Enabled = True
        Else
            Me.cboValueDatePlusMinus.Enabled = False
            Me.txtValueDateAdded.Enabled = False
        End If


        If Me.chkConsolidateAmount.Checked Then
            Me.rbPositive.Enabled = True
            Me.rbNegative.Enabled = True
        Else
            Me.rbPositive.Enabled = False
            Me.rbNegative.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the setup whose TemplateName matches qcLabel, trimmed and case-insensitive, into
    ''' read-only inputs. The first match wins; with no match the inputs keep their previous
    ''' contents.
    ''' </summary>
    Public Sub ViewExisting(ByVal qcLabel As String)
        Try
            RecordState = eRecordState.VIEW
            ButtonState(_recordState)
            ReadConfigurationFromFile()

            ' The file is re-read first, so the record shown reflects what is on disk and not an
            ' earlier in-memory copy.
            If _qcConfigMaster.SetupList.Count > 0 Then

                For Each Result In _qcConfigMaster.SetupList
                    If qcLabel.Trim.Equals(Result.QcItem.TemplateName.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                        Me.cboQCButton.SelectedItem = Result.SetupButton
                        UpdateControls(Result.QcItem)
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("", "")

        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as ViewExisting, but in EDIT state. The _qcConfigMaster loaded here is also the
    ''' list that the Delete button removes from.
    ''' </summary>
    Public Sub EditExisting(ByVal qcLabel As String)

        Try
            RecordState = eRecordState.EDIT
            ButtonState(_recordState)
            ReadConfigurationFromFile()

            If _qcConfigMaster.SetupList.Count > 0 Then

                For Each Result In _qcConfigMaster.SetupList
                    If qcLabel.Trim.Equals(Result.QcItem.TemplateName.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                        Me.cboQCButton.SelectedItem = Result.SetupButton
                        UpdateControls(Result.QcItem)
                        Exit For

                    End If
                Next
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("", "")

        End Try

    End Sub

    ''' <summary>
    ''' Returns None when isDirty finds nothing, so the caller goes on without a prompt. Otherwise
    ''' it asks Yes/No/Cancel with Cancel as the default button.
    ''' </summary>
    Public Function ProcessDataDirtyConfirmation() As DialogResult

        Dim dr As DialogResult = Windows.Forms.DialogResult.None
        Dim MsgtoShow As String = ""

        If isDirty() Then

            dr = MessageBox.Show("Data has been changed. Do you want to save the data?", "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
        End If

        Return dr

    End Function

    ''' <summary>
    ''' Copies a stored item into the inputs; UpdateQCItem does the reverse.
    ''' </summary>
    Private Sub UpdateControls(ByVal qcItem As QuickConfigurationItem)

        txtQCLable.Text = qcItem.TemplateName
        txtCommonTemplate.Text = qcItem.CommonTemplateName
        txtDefinitionFile.Text = qcItem.DefinitionFile
        ' "TXT" and "Excel" are matched case-insensitively; any other value, blank included,
        ' selects the Swift option.
        If qcItem.SourceFormat.Equals("TXT", StringComparison.InvariantCultureIgnoreCase) Then
            rbSourceTypeText.Checked = True
            rbSourceTypeExcel.Checked = False
            rbSourceTypeSwift.Checked = False
        ElseIf qcItem.SourceFormat.Equals("Excel", StringComparison.InvariantCultureIgnoreCase) Then
            rbSourceTypeExcel.Checked = True
            rbSourceTypeText.Checked = False
            rbSourceTypeSwift.Checked = False
        Else '  Swift
            rbSourceTypeSwift.Checked = True
            rbSourceTypeText.Checked = False
            rbSourceTypeExcel.Checked = False
        End If

        SourceFileNameTextBox.Text = qcItem.SourceFileName

        'Populate the worksheet names
        cboSourceWorksheet.DataSource = Nothing
        ' The previous record's sheet list is dropped first. Sheets are loaded from the source
        ' file only when a worksheet was stored, and then the stored name is shown as the combo
        ' text.
        If (qcItem.SourceWorkSheet.Trim = String.Empty) Then

        Else
            PopulateSheets()
        End If

        cboSourceWorksheet.Text = qcItem.SourceWorkSheet
        txtOutputFileName.Text = qcItem.OutputFileName
        txtSaveLocation.Text = qcItem.SaveLocation
        txtRemoveRowsFromEnd.Number = qcItem.RemoveRowsFromEnd
        txtTransactionEndRow.Number = qcItem.TransactionEndsRow
        txtEliminateChar.Text = qcItem.EliminateChar
        If qcItem.TrimData Then
            chkTrimData.Checked = True
        Else
            chkTrimData.Checked = False
        End If

        ' The signed day offset is split into a sign and a magnitude, for example -3 gives "-" and
        ' 3, and 5 gives "+" and 5. An offset of 0 also shows "-" with 0.
        If qcItem.ValueDateCheck Then
            chkUseValueDate.Checked = True
            If qcItem.ValueDate > 0 Then
                cboValueDatePlusMinus.Text = "+"
                txtValueDateAdded.Number = qcItem.ValueDate
            Else
                cboValueDatePlusMinus.Text = "-"
                txtValueDateAdded.Number = Val(qcItem.ValueDate) * -1
            End If
        Else
            chkUseValueDate.Checked = False
            cboValueDatePlusMinus.Text = ""
            txtValueDateAdded.Text = ""

        End If

        ' Positive is selected only when the stored mode is exactly "+"; any other value selects
        ' negative.
        If qcItem.ConsolidationAmount Then
            chkConsolidateAmount.Checked = True
            If qcItem.ConsolidationPaymentMode.Equals("+") Then
                rbPositive.Checked = True
                rbNegative.Checked = False
            Else
                rbNegative.Checked = True
                rbPositive.Checked = False
            End If
        Else
            chkConsolidateAmount.Checked = False
            rbPositive.Checked = False
            rbNegative.Checked = False
        End If
        txtGroupByFields.Text = qcItem.ConsolidateGroupFields
        txtAppendData.Text = qcItem.ConsolidateRefAppend
        txtReferenceFields.Text = qcItem.ConsolidateRefField

    End Sub

    ''' <summary>
    ''' Builds a new item from the current inputs. The label is its key for matching stored entries.
    ''' </summary>
    Private Function UpdateQCItem() As QuickConfigurationItem

        Dim qcItem As New QuickConfigurationItem
        qcItem.TemplateName = txtQCLable.Text.Trim
        qcItem.CommonTemplateName = txtCommonTemplate.Text.Trim
        qcItem.DefinitionFile = txtDefinitionFile.Text.Trim
        ' SourceFormat is set only when exactly one source option is checked. IsSavable requires
        ' at least one before this runs.
        If (rbSourceTypeText.Checked) And (Not rbSourceTypeExcel.Checked) And (Not rbSourceTypeSwift.Checked) Then
            qcItem.SourceFormat = "TXT"
        ElseIf (rbSourceTypeExcel.Checked) And (Not rbSourceTypeText.Checked) And (Not rbSourceTypeSwift.Checked) Then
            qcItem.SourceFormat = "Excel"
        ElseIf (rbSourceTypeSwift.Checked) And (Not rbSourceTypeText.Checked) And (Not rbSourceTypeExcel.Checked) Then
            qcItem.SourceFormat = "Swift"
        End If

        qcItem.SourceFileName = SourceFileNameTextBox.Text.Trim


        ' The worksheet is taken from the bound value and not from the text, so a name typed by
        ' hand that is not in the list is saved as blank.
        If (cboSourceWorksheet.SelectedIndex >= 0 AndAlso cboSourceWorksheet.SelectedValue.ToString <> String.Empty) Then
            qcItem.SourceWorkSheet = cboSourceWorksheet.SelectedValue.ToString
        Else
            qcItem.SourceWorkSheet = ""
        End If
        qcItem.OutputFileName = txtOutputFileName.Text.Trim
        qcItem.SaveLocation = txtSaveLocation.Text.Trim
        ' A blank numeric box is stored as "0".
        qcItem.RemoveRowsFromEnd = IIf(txtRemoveRowsFromEnd.Number = String.Empty, "0", txtRemoveRowsFromEnd.Number)
        qcItem.TransactionEndsRow = IIf(txtTransactionEndRow.Number = String.Empty, "0", txtTransactionEndRow.Number)
        qcItem.EliminateChar = txtEliminateChar.Text.Trim

        If chkTrimData.Checked Then
            qcItem.TrimData = True
        Else
            qcItem.TrimData = False
        End If

        If chkUseValueDate.Checked Then
            qcItem.ValueDateCheck = True
        Else
            qcItem.ValueDateCheck = False
        End If

        ' Reverses the split made in UpdateControls: "+" with 3 stores 3, and any other sign,
        ' blank included, stores -3.
        If cboValueDatePlusMinus.Text = "+" Then
            qcItem.ValueDate = txtValueDateAdded.Number
        Else
            qcItem.ValueDate = Val(txtValueDateAdded.Number) * (-1)
        End If


        ' ConsolidateData is not a separate input; it is True whenever group-by fields are given.
        If txtGroupByFields.Text.Trim <> String.Empty Then
            qcItem.ConsolidateData = True
        Else
            qcItem.ConsolidateData = False
        End If

        qcItem.ConsolidateGroupFields = txtGroupByFields.Text.Trim()
        qcItem.ConsolidateRefAppend = txtAppendData.Text.Trim()
        qcItem.ConsolidateRefField = txtReferenceFields.Text.Trim()

        ' The payment mode is "+" or "-" only when amount consolidation is checked, and blank
        ' otherwise.
        If chkConsolidateAmount.Checked Then
            qcItem.ConsolidationAmount = True

            If rbPositive.Checked Then
                qcItem.ConsolidationPaymentMode = "+"
            Else
                qcItem.ConsolidationPaymentMode = "-"
            End If
        Else
            qcItem.ConsolidationAmount = False
            qcItem.ConsolidationPaymentMode = ""

        End If

        Return qcItem

    End Function

    ''' <summary>
    ''' Resets every input to blank or unchecked, and the numeric boxes to "0", which matches what
    ''' UpdateQCItem stores for blank numbers.
    ''' </summary>
    Private Sub ClearControls()
        txtQCLable.Text = ""
        cboQCButton.SelectedIndex = -1
        txtCommonTemplate.Text = ""
        txtDefinitionFile.Text = ""
        rbSourceTypeText.Checked = False
        rbSourceTypeExcel.Checked = False
        rbSourceTypeSwift.Checked = False
        SourceFileNameTextBox.Text = ""
        cboSourceWorksheet.DataSource = Nothing
        cboSourceWorksheet.SelectedIndex = -1
        txtOutputFileName.Text = ""
        txtSaveLocation.Text = ""
        txtRemoveRowsFromEnd.Number = "0"
        txtTransactionEndRow.Number = "0"
        txtEliminateChar.Text = ""
        chkTrimData.Checked = False
        chkUseValueDate.Checked = False
        cboValueDatePlusMinus.SelectedIndex = -1
        txtValueDateAdded.Number = "0"
        chkConsolidateAmount.Checked = False
        rbPositive.Checked = False
        rbNegative.Checked = False
        txtGroupByFields.Text = ""
        txtAppendData.Text = ""
        txtReferenceFields.Text = ""
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which sets _validateErr and puts focus on
    ''' the input at fault. A label and a common template are required; the definition file is
    ''' optional.
    ''' </summary>
    Private Function IsSavable() As Boolean
        ' check empty values
        Dim fileName As String = ""
        Dim retVal As Boolean = True

        If txtQCLable.Text.Trim = String.Empty Then
            _validateErr = "Please fill in Quick Conversion Label."
            txtQCLable.Focus()
            Return False
        End If

        If txtCommonTemplate.Text.Trim = String.Empty Then
            _validateErr = "Please select Common Template."
            txtCommonTemplate.Focus()
            Return False
        End If

        If txtCommonTemplate.Text.Trim <> String.Empty Then        'check only when something inputed
            fileName = txtCommonTemplate.Text.Trim
            ' Compares the last four characters exactly, so "a.mct" passes and "a.MCT" does not.
            If Not (fileName.Substring(fileName.Length - 4)).Equals(".mct") Then
                _validateErr = "Common template is not a valid file format."
                txtCommonTemplate.Focus()
                Return False
            End If
        End If

        If txtDefinitionFile.Text.Trim <> String.Empty Then        'check only when something inputed
            fileName = txtDefinitionFile.Text.Trim
            If Not (fileName.Substring(fileName.Length - 4)).Equals(".mdt") Then
                _validateErr = "Definition file is not a valid file format."
                txtDefinitionFile.Focus()
                Return False
            End If
        End If

        ' At least one source type must be chosen; as radio buttons they are normally exclusive.
        If Not (rbSourceTypeText.Checked Or rbSourceTypeExcel.Checked Or rbSourceTypeSwift.Checked) Then
            _validateErr = "Please select Source File Type."
            rbSourceTypeText.Focus()
            Return False
        End If

        ' Check for duplicate lable and duplicate QC button
        ReadConfigurationFromFile()

        ' The file is read again here and SaveData relies on it: SaveData works on the
        ' _qcConfigMaster that this read has just refreshed.
        If _qcConfigMaster.SetupList.Count > 0 Then
            For Each result In _qcConfigMaster.SetupList

                ' In ADD, the label must not match any stored label (case-insensitive), and a
                ' chosen button must not already be used by any entry.
                If RecordState = eRecordState.ADD Then
                    If txtQCLable.Text.Trim.Equals(result.QcItem.TemplateName.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                        _validateErr = "Quick Conversion Lable is already existed."
                        txtQCLable.Focus()
                        Return False
                    End If

                    If cboQCButton.SelectedIndex >= 0 AndAlso cboQCButton.SelectedItem <> String.Empty Then
                        If cboQCButton.SelectedItem.ToString.Equals(result.SetupButton, StringComparison.InvariantCultureIgnoreCase) Then
                            _validateErr = "Quick Conversion Button is already used."
                            cboQCButton.Focus()
                            Return False
                        End If
                    End If
                Else
                    ' Update mode
                    If cboQCButton.SelectedIndex >= 0 AndAlso cboQCButton.SelectedItem.ToString <> String.Empty Then
                        ' In EDIT, the entry with the same label is the record itself, so only the
                        ' other entries are checked. For example, keeping "Setup2" on its own
                        ' record passes, while taking "Setup2" from another label fails.
                        If Not txtQCLable.Text.Trim.Equals(result.QcItem.TemplateName.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                            If cboQCButton.SelectedItem.ToString.Equals(result.SetupButton, StringComparison.InvariantCultureIgnoreCase) Then
                                _validateErr = "Quick Conversion Button is already used."
                                cboQCButton.Focus()
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Returns False after showing the validation message, and True after the file has been
    ''' rewritten.
    ''' </summary>
    Public Function SaveData() As Boolean

        Dim setup As New QCSetup
        Dim qcItem As QuickConfigurationItem


        If IsSavable() Then
            qcItem = UpdateQCItem()

            ' In EDIT, the old entry with the same label is removed so that the re-added one
            ' replaces it. The removal is followed right away by Exit For, so the loop never
            ' continues over the changed list.
            If RecordState = eRecordState.EDIT Then
                If _qcConfigMaster.SetupList.Count > 0 Then
                    For Each result In _qcConfigMaster.SetupList
                        If qcItem.TemplateName.Trim.Equals(result.QcItem.TemplateName.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                            _qcConfigMaster.SetupList.Remove(result)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' With no button chosen, the new entry keeps the default SetupButton of a new QCSetup.
            If cboQCButton.SelectedIndex >= 0 Then setup.SetupButton = cboQCButton.SelectedItem.Trim()
            setup.QcItem = qcItem

            ' The entry is appended, so an edited setup moves to the end of the list in the file.
            _qcConfigMaster.SetupList.Add(setup)
            WriteConfigurationToFile(_qcConfigMaster)
        Else
            MessageBox.Show(_validateErr, "Quick Conversion Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes the entry matching the shown label from the list loaded by the last ViewExisting or
    ''' EditExisting, then rewrites the file and returns to the list.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        Dim deleteConfirmation As DialogResult = New DialogResult

        If RecordState = eRecordState.ADD Then
            'No delete action in the add screen
            Exit Sub
        End If

        Try

            ' Cancel is the default button; only Yes deletes.
            deleteConfirmation = MessageBox.Show("Are you sure to delete this setup?", "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
            If deleteConfirmation = DialogResult.Yes Then

                If _qcConfigMaster.SetupList.Count > 0 Then
                    ' Only the first case-insensitive label match is removed, and the loop exits
                    ' at once after changing the list.
                    For Each result In _qcConfigMaster.SetupList
                        If txtQCLable.Text.Trim.Equals(result.QcItem.TemplateName.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                            _qcConfigMaster.SetupList.Remove(result)
                            Exit For
                        End If
                    Next
                End If
                ' The file is rewritten even when no entry matched, storing the list unchanged.
                WriteConfigurationToFile(_qcConfigMaster)

                MessageBox.Show("Quick Conversion Setup deleted successfully.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

                'Open Grid view
                ContainerForm.UcQuickConversionEditorList1.PopulateViewGrid()
                ContainerForm.ShowView()
            End If

        Catch ex As Exception
            ZALVALIXExceptionManager.LogAndShowError("Failed to delete Setup!", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the sign combo and day box usable only while the value date is in use; ButtonState
    ''' applies the same rule when the mode changes.
    ''' </summary>
    Private Sub chkUseValueDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseValueDate.CheckedChanged
        If chkUseValueDate.Checked Then
            cboValueDatePlusMinus.Enabled = True
            txtValueDateAdded.Enabled = True
        Else
            cboValueDatePlusMinus.Enabled = False
            txtValueDateAdded.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The positive and negative choice applies only to amount consolidation, so it is enabled only
    ''' while that box is checked.
    ''' </summary>
    Private Sub chkConsolidateAmount_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkConsolidateAmount.CheckedChanged
        If chkConsolidateAmount.Checked Then
            rbPositive.Enabled = True
            rbNegative.Enabled = True
        Else
            rbPositive.Enabled = False
            rbNegative.Enabled = False
        End If
    End Sub

End Class
