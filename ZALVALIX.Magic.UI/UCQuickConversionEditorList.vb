' Loads the quick-conversion setups from an encrypted magic.xml in the application's base
' directory and lists them in a grid. It also routes the New, View, Modify and Close buttons to
' the container form and its detail control. PopulateViewGrid runs on Load and can be called
' again: it decrypts the file and reads it as a QuickConversionConfigMaster, or else as a
' ConfigurationMaster whose six fixed setups are moved into a setup list. Each setup becomes one
' row of lstQuickConversion, which the binding source shows through its DefaultView. View and
' Modify pass the first cell of the first selected row to the detail control.
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Text

Public Class ucQuickConversionEditorList
    Dim lstQuickConversion As New QuickConversionListCollection
    Dim bsQCView As New BindingSource
    ''' <summary>
    ''' Public, and replaced on each successful load by the parsed or converted master; it keeps its
    ''' old value when the file is missing, empty or can't be decrypted.
    ''' </summary>
    Public _configurationMaster As New QuickConversionConfigMaster
    ''' <summary>
    ''' Shared across instances; it reads the E0000000x message formats from the Common assembly's
    ''' resources, and each format takes the file path as {0}.
    ''' </summary>
    Private Shared _msgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)
#Region "Form Methods"
    Private Sub ucQuickConversionEditorList_Load(sender As Object, e As EventArgs) Handles Me.Load
        PopulateViewGrid()
    End Sub

    Public Sub PopulateViewGrid()
        Dim sMessageHolder As New StringBuilder
        Dim sDetailedMessage As New StringBuilder
        ' Serializer for the ConfigurationMaster layout, used only when parsing as
        ' QuickConversionConfigMaster fails.
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ConfigurationMaster))
        Dim _configuration As New ConfigurationMaster
        Dim path As String
        Dim sPassword As String

        ' List-change events stay off while the list is cleared and refilled; both exit paths turn
        ' them back on and call ResetBindings so the grid redraws once.
        QuickConversionCollectionBindingSource.RaiseListChangedEvents = False

        ' Cleared first so that a repeated call rebuilds the rows instead of adding duplicates.
        lstQuickConversion.Clear()
        path = System.AppDomain.CurrentDomain.BaseDirectory() & "magic.xml"
        Try
            ' A missing file shows E00000003, and a file holding only whitespace shows E00000004;
            ' in both cases the grid is bound to the empty list.
            If File.Exists(path) Then
                Dim serializerObj As New System.Xml.Serialization.XmlSerializer(GetType(QuickConversionConfigMaster))
                Dim sNewCombinedContent As String = File.ReadAllText(path)

                If sNewCombinedContent.Trim.Length > 0 Then
                    Try
                        ' The decrypted text is the settings XML, not a password. If decryption
                        ' fails, E00000005 is shown and the grid is bound to the empty list.
                        sPassword = AESDecrypt(sNewCombinedContent)
                    Catch ex As Exception
                        ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000005"), path), String.Empty)
                        ' Exit Sub skips the binding at the end of the method, so the same four
                        ' binding steps are repeated here, which also turns list-change events
                        ' back on.
                        QuickConversionCollectionBindingSource.DataSource = lstQuickConversion.DefaultView
                        QuickConvSettingDatagridView.DataSource = QuickConversionCollectionBindingSource
                        QuickConversionCollectionBindingSource.RaiseListChangedEvents = True
                        QuickConversionCollectionBindingSource.ResetBindings(False)
                        Exit Sub
                    End Try

                    ' XmlSerializer reads from a stream, so the decrypted text is wrapped as UTF-8
                    ' bytes.
                    Dim memStream As MemoryStream = New MemoryStream(Encoding.UTF8.GetBytes(sPassword))
                    Try
                        Try
                            ' XmlSerializer throws InvalidOperationException when the XML does not
                            ' fit the type, for example when its root element differs, and that
                            ' case falls through to the ConfigurationMaster parse.
                            _configurationMaster = CType(serializerObj.Deserialize(memStream), QuickConversionConfigMaster)
                        Catch ex As InvalidOperationException

                            ' The first parse has already read from the old stream, so a fresh
                            ' stream over the same text is made for the second parse.
                            memStream = New MemoryStream(Encoding.UTF8.GetBytes(sPassword))

                            _configuration = CType(serializer.Deserialize(memStream), ConfigurationMaster)

                            ' Called on all six setups before their TemplateName values are
                            ' trimmed and tested below.
                            _configuration.Setup1.SetEmptyString()
                            _configuration.Setup2.SetEmptyString()
                            _configuration.Setup3.SetEmptyString()
                            _configuration.Setup4.SetEmptyString()
                            _configuration.Setup5.SetEmptyString()
                            _configuration.Setup6.SetEmptyString()

                            _configurationMaster = New QuickConversionConfigMaster
                            Dim qcSetup As QCSetup

                            ' LoginMode is the only master-level value copied over; the setups are
                            ' copied one by one below.
                            _configurationMaster.LoginMode = _configuration.LoginMode

                            ' Only setups with a non-blank template name are kept, and SetupButton
                            ' records which slot each came from. For example, if only Setup1 and
                            ' Setup3 have names, SetupList holds two entries, "Setup1" and
                            ' "Setup3", and the grid shows two rows.
                            If _configuration.Setup1.TemplateName.Trim <> "" Then
                                qcSetup = New QCSetup
                                qcSetup.SetupButton = "Setup1"
                                qcSetup.QcItem = _configuration.Setup1

                                _configurationMaster.SetupList.Add(qcSetup)
                            End If

                            If _configuration.Setup2.TemplateName.Trim <> "" Then
                                qcSetup = New QCSetup
                                qcSetup.SetupButton = "Setup2"
                                qcSetup.QcItem = _configuration.Setup2

                                _configurationMaster.SetupList.Add(qcSetup)
                            End If

                            If _configuration.Setup3.TemplateName.Trim <> "" Then
                                qcSetup = New QCSetup
                                qcSetup.SetupButton = "Setup3"
                                qcSetup.QcItem = _configuration.Setup3

                                _configurationMaster.SetupList.Add(qcSetup)
                            End If

                            If _configuration.Setup4.TemplateName.Trim <> "" Then
                                qcSetup = New QCSetup
                                qcSetup.SetupButton = "Setup4"
                                qcSetup.QcItem = _configuration.Setup4

                                _configurationMaster.SetupList.Add(qcSetup)
                            End If

                            If _configuration.Setup5.TemplateName.Trim <> "" Then
                                qcSetup = New QCSetup
                                qcSetup.SetupButton = "Setup5"
                                qcSetup.QcItem = _configuration.Setup5

                                _configurationMaster.SetupList.Add(qcSetup)
                            End If

                            If _configuration.Setup6.TemplateName.Trim <> "" Then
                                qcSetup = New QCSetup
                                qcSetup.SetupButton = "Setup6"
                                qcSetup.QcItem = _configuration.Setup6

                                _configurationMaster.SetupList.Add(qcSetup)
                            End If

                        End Try
                    Catch ex As Exception
                        ' Rethrown to the outer Catch, which shows ex.Message. The Finally below
                        ' closes memStream before that handler runs.
                        Throw ex
                    Finally
                        memStream.Close()
                    End Try

                    If _configurationMaster.SetupList.Count > 0 Then
                        ' Each setup gives one row: the slot name as the conversion button, the
                        ' template name as the label, plus the common template and source format.
                        For Each setup As QCSetup In _configurationMaster.SetupList
                            Dim oQuick As New QuickConversionList
                            oQuick.CommonTemplate = setup.QcItem.CommonTemplateName
                            oQuick.ConversionButton = setup.SetupButton
                            oQuick.QuickConvLabel = setup.QcItem.TemplateName
                            oQuick.SourceFormat = setup.QcItem.SourceFormat
                            lstQuickConversion.Add(oQuick)
                        Next
                    End If
                Else
                    ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000004"), path), String.Empty)
                End If
            Else
                ZALVALIXExceptionManager.LogAndShowError(String.Format(_msgReader.GetString("E00000003"), path), String.Empty)
            End If
        Catch ex As Exception
            ' Any {0} in ex.Message is replaced by the path.
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", path), String.Empty)
        End Try

        ' Binding runs even after a caught error, so the grid shows whatever rows were added,
        ' possibly none.
        ' The source is given its list before the grid is bound to it, so that the grid's columns
        ' find their properties (Mono binds the columns only when the grid's DataSource is set).
        QuickConversionCollectionBindingSource.DataSource = lstQuickConversion.DefaultView

        QuickConvSettingDatagridView.DataSource = QuickConversionCollectionBindingSource

        QuickConversionCollectionBindingSource.RaiseListChangedEvents = True
        QuickConversionCollectionBindingSource.ResetBindings(False)

        ' Shows a combined message and its detail only if any text was collected in sMessageHolder
        ' during loading.
        If sMessageHolder.Length > 0 Then
            ZALVALIXExceptionManager.LogAndShowError(sMessageHolder.ToString(), sDetailedMessage.ToString())
        End If

    End Sub

#End Region

#Region "Button Methods"
    ''' <summary>
    ''' Switches the container to its detail view, then has the detail control start a new entry.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ContainerForm.ShowDetail()
        ContainerForm.UcQuickConversionEditorDetail1.AddNew()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closes the whole container form, not just this list control.
        ContainerForm.Close()

    End Sub
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click

        ' With no rows there is nothing to select, so the fixed message is shown and the detail
        ' view is not opened.
        If lstQuickConversion.Count = 0 Then
            E01000000()
            Exit Sub
        End If

        Dim oSelectedColletion As DataGridViewSelectedRowCollection
        oSelectedColletion = QuickConvSettingDatagridView.SelectedRows
        ContainerForm.ShowDetail()
        ' The first cell of the first selected row is passed as a string to identify the setup to
        ' display.
        ContainerForm.UcQuickConversionEditorDetail1.ViewExisting(CStr(oSelectedColletion(0).Cells(0).Value))
    End Sub

    Private Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click

        ' Same empty-list check as View, before anything is opened for editing.
        If lstQuickConversion.Count = 0 Then
            E01000000()
            Exit Sub
        End If

        Dim oSelectedColletion As DataGridViewSelectedRowCollection
        oSelectedColletion = QuickConvSettingDatagridView.SelectedRows
        ContainerForm.ShowDetail()
        ' As in View, the first cell of the first selected row picks the setup, here opened for
        ' editing.
        ContainerForm.UcQuickConversionEditorDetail1.EditExisting(CStr(oSelectedColletion(0).Cells(0).Value))
    End Sub

    ''' <summary>
    ''' Logs and shows a fixed English message, not a text from the resource file.
    ''' </summary>
    Private Sub E01000000()
        Dim msgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)
        ZALVALIXExceptionManager.LogAndShowError("The Setup should be selected from the list first!", "")
    End Sub

#End Region

End Class
