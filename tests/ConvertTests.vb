Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.Magic.UI

''' <summary>
''' Convert menu and Quick Conversion (issue 10): each job runs through the forms the menu opens
''' and the UI's ConversionModule, with a helper that answers the modal boxes the code shows.
''' </summary>
<Collection("WinForms")>
Public Class ConvertTests

#Region "Helpers"

    ''' <summary>
    ''' Answers every modal window the code under test opens (MessageBox, InputBox, ErrorWindow,
    ''' frmGCMSHashingView ...) by pressing the button that the answer function names, and keeps the
    ''' text each one showed. A WinForms timer fires inside the modal loop.
    ''' </summary>
    Friend Class DialogAnswerer
        Implements IDisposable
        Private WithEvents _timer As New Timer With {.Interval = 50}
        Private ReadOnly _answer As Func(Of String, String)
        Private ReadOnly _handled As New List(Of Form)
        Public ReadOnly Seen As New List(Of String)

        Public Sub New(ByVal answer As Func(Of String, String))
            _answer = answer
            _timer.Start()
        End Sub

        Public Function SawText(ByVal part As String) As Boolean
            Return Seen.Exists(Function(s) s.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0)
        End Function

        ''' <summary>Asserts that a window showed the text, listing what was shown otherwise.</summary>
        Public Sub AssertSaw(ByVal part As String)
            Assert.True(SawText(part), "No window showed '" & part & "'. Shown: " & String.Join(" // ", Seen))
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If Not f.Modal OrElse _handled.Contains(f) Then Continue For
                Dim text As String = f.Text & " | " & MessageBoxText(f) & String.Join(" | ", AllControls(f).Where(Function(c) Not TypeOf c Is Button).Select(Function(c) c.Text))
                Dim press As String = _answer(text)
                Dim buttons = AllControls(f).OfType(Of Button)().ToList()
                Dim btn = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "").Equals(press, StringComparison.OrdinalIgnoreCase))
                If btn Is Nothing Then btn = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK")
                Seen.Add(text)
                _handled.Add(f)
                If btn IsNot Nothing Then
                    btn.PerformClick()
                Else
                    f.Close()
                End If
                Exit For
            Next
        End Sub

        ''' <summary>Mono's MessageBox draws its text itself and keeps it in a private field.</summary>
        Private Shared Function MessageBoxText(ByVal f As Form) As String
            Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Return If(field Is Nothing, "", CStr(field.GetValue(f)) & " | ")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Stop()
            _timer.Dispose()
        End Sub
    End Class

    Friend Shared Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim result As New List(Of Control)
        For Each c As Control In parent.Controls
            result.Add(c)
            result.AddRange(AllControls(c))
        Next
        Return result
    End Function

    Friend Shared Function Ctl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Closes a form shown without a message loop, so that My.Forms makes a new one next time.</summary>
    Friend Shared Sub CloseForm(ByVal f As Form)
        f.Close()
        f.Dispose()
    End Sub

    Friend Shared Sub CallPrivate(ByVal target As Object, ByVal method As String, ParamArray args As Object())
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Sub

    Friend Shared ReadOnly UiAssembly As Assembly = GetType(frmQuickConversion).Assembly

    ''' <summary>The default instance (My.Forms) of a UI form, which the menu handlers use.</summary>
    Friend Shared Function DefaultForm(ByVal name As String) As Form
        Dim myProject As Type = UiAssembly.GetType("ZALVALIX.Magic.UI.My.MyProject")
        Dim forms As Object = myProject.GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing, Nothing)
        Return CType(forms.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(forms, Nothing), Form)
    End Function

    Friend Shared Sub SetSetting(ByVal name As String, ByVal value As Object)
        Dim settingsType As Type = UiAssembly.GetType("ZALVALIX.Magic.UI.My.MySettings")
        Dim settings As Object = settingsType.GetProperty("Default", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing, Nothing)
        settings(name) = value
    End Sub

    ''' <summary>A folder tree standing in for C:\ZALVALIX\..., set once before any module reads it.</summary>
    Friend Shared ReadOnly Root As String = InitRoot()

    Private Shared Function InitRoot() As String
        Dim r As String = Path.Combine(Path.GetTempPath(), "uiconvert-tests-" & Process.GetCurrentProcess().Id)
        Dim folders As New Dictionary(Of String, String) From {
            {"MasterTemplateViewFolder", "master"}, {"MasterTemplateViewDraftFolder", Path.Combine("master", "draft")},
            {"CommonTemplateTextFolder", "common"}, {"CommonTemplateTextDraftFolder", Path.Combine("common", "draft")},
            {"CommonTemplateExcelFolder", "common excel"}, {"CommonTemplateExcelDraftFolder", Path.Combine("common excel", "draft")},
            {"SwiftFolder", "SWIFT"}, {"SwiftDraftFolder", Path.Combine("SWIFT", "Draft")},
            {"ConvertCommonFolder", "Converted Common"}, {"ConvertSWIFTFolder", "Converted SWIFT"},
            {"DefinitionFileFolder", "Definition"}, {"SampleSourceFolder", "Sample source"}}
        For Each kv In folders
            Directory.CreateDirectory(Path.Combine(r, kv.Value))
            SetSetting(kv.Key, Path.Combine(r, kv.Value))
        Next
        Directory.CreateDirectory(Path.Combine(r, "Intermediary"))
        SetSetting("IntermediateFile", Path.Combine(r, "Intermediary", "MDTOutput.txt"))
        Return r
    End Function

#End Region

#Region "Quick Conversion configuration (magic.xml)"

    ''' <summary>
    ''' magic.xml beside the program, as the editor names it (BaseDirectory followed by the name).
    ''' Under the test runner BaseDirectory has no closing separator, so the Quick Conversion window
    ''' (Path.Combine) names another file there: both are written and removed.
    ''' </summary>
    Private Shared ReadOnly MagicXml As String = AppDomain.CurrentDomain.BaseDirectory & "magic.xml"
    Private Shared ReadOnly MagicXmlPaths As String() = {MagicXml, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "magic.xml")}

    Private Shared Sub WriteMagicXml(Of T)(ByVal config As T)
        Using ms As New MemoryStream
            Call New Xml.Serialization.XmlSerializer(GetType(T)).Serialize(ms, config)
            For Each p As String In MagicXmlPaths
                File.WriteAllText(p, HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(ms.ToArray())))
            Next
        End Using
    End Sub

    Private Shared Sub DeleteMagicXml()
        For Each p As String In MagicXmlPaths
            File.Delete(p)
        Next
    End Sub

    Private Shared Function OpenEditor() As Form
        ' The menu opens it as an MDI child of frmMain; frmMain stays behind its licence check here,
        ' so the form is shown on its own.
        Dim editor As Form = DefaultForm("frmQucikConversionEditor")
        editor.Show()
        Return editor
    End Function

    Private Shared Function ListedLabels(ByVal editor As Form) As List(Of String)
        Dim grid = Ctl(Of DataGridView)(editor, "QuickConvSettingDatagridView")
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
    End Function

    Private Shared Sub AddSetup(ByVal editor As Form, ByVal label As String, ByVal button As String)
        Ctl(Of Button)(editor, "btnNew").PerformClick()
        Ctl(Of TextBox)(editor, "txtQCLable").Text = label
        Ctl(Of ComboBox)(editor, "cboQCButton").SelectedItem = button
        Ctl(Of TextBox)(editor, "txtCommonTemplate").Text = label & ".mct"
        Ctl(Of RadioButton)(editor, "rbSourceTypeText").Checked = True
        Ctl(Of TextBox)(editor, "txtSaveLocation").Text = Root
        Ctl(Of Button)(editor, "btnSave").PerformClick()
    End Sub

    Private Shared Function SavedSetups() As QuickConversionConfigMaster
        Dim xml As String = HelperModule.AESDecrypt(File.ReadAllText(MagicXml))
        Using ms As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml))
            Return CType(New Xml.Serialization.XmlSerializer(GetType(QuickConversionConfigMaster)).Deserialize(ms), QuickConversionConfigMaster)
        End Using
    End Function

    <Fact>
    Public Sub ConfigurationEditor_SavesListsAndDeletesSetups()
        DeleteMagicXml()
        Using answers As New DialogAnswerer(Function(t) If(t.Contains("delete this setup"), "Yes", If(t.Contains("want to save"), "No", "OK")))
            Dim editor As Form = OpenEditor()
            Try
                ' A new user has no magic.xml yet: the list says so and stays empty.
                answers.AssertSaw("magic.xml")
                Assert.Empty(ListedLabels(editor))

                AddSetup(editor, "Payroll", "Setup1")
                AddSetup(editor, "Vendors", "Setup2")
                Assert.Equal({"Payroll", "Vendors"}, ListedLabels(editor))
                Dim saved = SavedSetups()
                Assert.Equal({"Setup1", "Setup2"}, saved.SetupList.Select(Function(s) s.SetupButton))
                Assert.Equal("Payroll.mct", saved.SetupList(0).QcItem.CommonTemplateName)
                Assert.Equal("TXT", saved.SetupList(0).QcItem.SourceFormat)

                ' A label already used (in any case) is refused, and nothing is added.
                AddSetup(editor, "PAYROLL", "Setup3")
                answers.AssertSaw("already existed")
                Ctl(Of Button)(editor, "btnCancel").PerformClick()
                Assert.Equal(2, SavedSetups().SetupList.Count)

                ' View the first setup and delete it.
                Dim grid = Ctl(Of DataGridView)(editor, "QuickConvSettingDatagridView")
                grid.Rows(0).Selected = True
                Ctl(Of Button)(editor, "btnView").PerformClick()
                Assert.Equal("Payroll", Ctl(Of TextBox)(editor, "txtQCLable").Text)
                Ctl(Of Button)(editor, "btnDelete").PerformClick()
                answers.AssertSaw("deleted successfully")
                Assert.Equal({"Vendors"}, ListedLabels(editor))
                Assert.Equal({"Vendors"}, SavedSetups().SetupList.Select(Function(s) s.QcItem.TemplateName))
            Finally
                CloseForm(editor)
                DeleteMagicXml()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationEditorAndQuickConversion_ReadOldLayoutMagicXml()
        Dim old As New ConfigurationMaster
        old.Setup1.TemplateName = "Old Payroll"
        old.Setup1.CommonTemplateName = "Payroll.mct"
        old.Setup1.SourceFormat = "TXT"
        old.Setup3.TemplateName = "Old Vendors"
        old.Setup3.SourceFormat = "Excel"
        WriteMagicXml(old)
        Using answers As New DialogAnswerer(Function(t) "OK")
            Dim editor As Form = OpenEditor()
            Dim quick As Form = DefaultForm("frmQuickConversion")
            Try
                Assert.Equal({"Old Payroll", "Old Vendors"}, ListedLabels(editor))
                Dim grid = Ctl(Of DataGridView)(editor, "QuickConvSettingDatagridView")
                Assert.Equal("Setup3", grid.Rows.Cast(Of DataGridViewRow).Last().Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).First(Function(v) v IsNot Nothing AndAlso v.StartsWith("Setup")))

                ' The Quick Conversion window fills its buttons from the same old file.
                quick.Show()
                Assert.Equal("Old Payroll", Ctl(Of Button)(quick, "btnSetup1").Text)
                Assert.True(Ctl(Of Button)(quick, "btnSetup1").Enabled)
                Assert.False(Ctl(Of Button)(quick, "btnSetup2").Enabled)
                Assert.Equal("Old Vendors", Ctl(Of Button)(quick, "btnSetup3").Text)
                Assert.Empty(answers.Seen)
            Finally
                CloseForm(quick)
                CloseForm(editor)
                DeleteMagicXml()
            End Try
        End Using
    End Sub

#End Region

End Class
