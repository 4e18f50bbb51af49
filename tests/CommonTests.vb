Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization
Imports Xunit
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' A record of the kind the template parts build on BusinessBase: a snapshot in BeginEdit, restored
''' by CancelEdit, and a required-field rule.
''' </summary>
Public Class CommonTestPayee
    Inherits BusinessBase

    Private _name As String
    Private _oldName As String

    Public Sub New()
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("Name", "Payee Name"))
    End Sub

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
            PropertyHasChanged("Name")
        End Set
    End Property

    Public Overrides Sub BeginEdit()
        _oldName = _name
    End Sub

    Public Overrides Sub CancelEdit()
        _name = _oldName
    End Sub

    Public Overrides Sub ApplyEdit()
        _oldName = Nothing
    End Sub
End Class

Public Class CommonTests

    Private Shared ReadOnly LogFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")

    <Fact>
    Public Sub ActivityLog_EachRoleReadsOnlyTheEntriesItMaySee()
        Dim token As String = Guid.NewGuid.ToString("N")
        For Each user As String In New String() {"COMMON", "COMMON2", "SUPER", "BKMASTER"}
            HelperModule.WriteActivityLog(user & "-" & token, user)
        Next
        Dim todayLog As String = DateTime.Now.ToString("yyyyMMdd", HelperModule.enUSCulture) & ".log"
        Assert.True(File.Exists(Path.Combine(LogFolder, todayLog)))

        Dim common As String = HelperModule.ReadActivityLog(todayLog, False, "common")
        Assert.Contains("COMMON-" & token, common)
        Assert.DoesNotContain("COMMON2-" & token, common)
        Assert.DoesNotContain("SUPER-" & token, common)

        Dim super As String = HelperModule.ReadActivityLog(todayLog, False, "SUPER")
        Assert.Contains("COMMON2-" & token, super)
        Assert.Contains("SUPER-" & token, super)
        Assert.DoesNotContain("BKMASTER-" & token, super)

        Assert.Contains("BKMASTER-" & token, HelperModule.ReadActivityLog(todayLog, False, "BKMASTER"))
        Assert.Equal("No activity log found.", HelperModule.ReadActivityLog("19000101.log", True, "BKMASTER"))
    End Sub

    <Fact>
    Public Sub ArchiveAndDelete_MoveLogsOlderThanAYearAndDeleteArchivesOlderThanTwoYears()
        Dim archive As String = Path.Combine(LogFolder, "Archive")
        Directory.CreateDirectory(archive)
        Dim name As Func(Of DateTime, String) = Function(d) d.ToString("yyyyMMdd", HelperModule.enUSCulture) & ".log"
        Dim yearAgo As String = name(DateTime.Today.AddYears(-1))
        Dim olderThanYear As String = name(DateTime.Today.AddYears(-1).AddDays(-1))
        Dim twoYearsAgo As String = name(DateTime.Today.AddYears(-2))
        Dim olderThanTwoYears As String = name(DateTime.Today.AddYears(-2).AddDays(-1))
        For Each f As String In New String() {yearAgo, olderThanYear}
            File.Delete(Path.Combine(archive, f))
            File.WriteAllText(Path.Combine(LogFolder, f), "x")
        Next
        File.WriteAllText(Path.Combine(archive, twoYearsAgo), "x")
        File.WriteAllText(Path.Combine(archive, olderThanTwoYears), "x")

        HelperModule.ArchiveLogFile()
        Assert.True(File.Exists(Path.Combine(archive, olderThanYear)))
        Assert.False(File.Exists(Path.Combine(LogFolder, olderThanYear)))
        Assert.True(File.Exists(Path.Combine(LogFolder, yearAgo)))

        HelperModule.DeleteArchiveLogFile()
        Assert.False(File.Exists(Path.Combine(archive, olderThanTwoYears)))
        Assert.True(File.Exists(Path.Combine(archive, twoYearsAgo)))
        Assert.True(File.Exists(Path.Combine(archive, olderThanYear)))
        ' Leaves no log of another day behind for the other tests.
        File.Delete(Path.Combine(LogFolder, yearAgo))
        File.Delete(Path.Combine(archive, olderThanYear))
        File.Delete(Path.Combine(archive, twoYearsAgo))
    End Sub

    <Fact>
    Public Sub AES_DecryptGivesBackWhatEncryptHid()
        Dim text As String = "COMMON|Activity Name : Login" & vbCrLf & "<MasterTemplate/>"
        Dim cipher As String = HelperModule.AESEncrypt(text)
        Assert.DoesNotContain("Login", cipher)
        Assert.Equal(text, HelperModule.AESDecrypt(cipher))
    End Sub

    <Fact>
    Public Sub VerifyHash_AcceptsTheHashedTextAndRejectsAnother()
        Dim hash As String = HelperModule.ComputeHash("P@ssw0rd", "SHA256", Nothing)
        Assert.True(HelperModule.VerifyHash("P@ssw0rd", "SHA256", hash))
        Assert.False(HelperModule.VerifyHash("p@ssw0rd", "SHA256", hash))
    End Sub

    <Fact>
    Public Sub BoundCancelEdit_RevertsOnlyTheCurrentEdit()
        Dim payee As New CommonTestPayee With {.Name = "Alice"}
        Dim edit As IEditableObject = payee
        edit.BeginEdit()
        payee.Name = "Bob"
        edit.CancelEdit()
        Assert.Equal("Alice", payee.Name)

        edit.BeginEdit()
        payee.Name = "Carol"
        edit.EndEdit()
        edit.BeginEdit()
        payee.Name = "Dave"
        edit.CancelEdit()
        Assert.Equal("Carol", payee.Name)
    End Sub

    <Fact>
    Public Sub BindingListView_FiltersAndSortsTheSourceList()
        Dim list As New BusinessBaseCollection(Of CommonTestPayee)
        For Each n As String In New String() {"Bob", "Alice", "Carol", "Alice"}
            list.Add(New CommonTestPayee With {.Name = n})
        Next
        Dim view As New BindingListView(Of CommonTestPayee)(list)
        view.Filter = "Name=Alice"
        Assert.Equal(2, view.Count)
        Assert.All(view, Sub(p) Assert.Equal("Alice", p.Name))

        view.RemoveFilter()
        view.Sort = "Name DESC"
        Assert.Equal(New String() {"Carol", "Bob", "Alice", "Alice"}, view.Select(Function(p) p.Name).ToArray())
    End Sub

    <Fact>
    Public Sub RequiredFieldLeftEmpty_ShowsTheMessageOfItsKeyWithTheFriendlyName()
        Dim payee As New CommonTestPayee With {.Name = ""}
        payee.Validate()
        Dim messages As New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
        Assert.False(payee.IsValid)
        Assert.Equal(String.Format(messages.GetString("E00000050"), "Payee Name"), CType(payee, IDataErrorInfo)("Name").Trim())
        Assert.Contains("Payee Name", CType(payee, IDataErrorInfo).Error)

        payee.Name = "Alice"
        Assert.True(payee.IsValid)
    End Sub

    <Fact>
    Public Sub ReadingAnOldLayoutMagicXml_SetsIsOldMagicXMLFile()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "p004-magic-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim oldCfg As New ConfigurationMaster
            oldCfg.Setup1.TemplateName = "Payroll"
            Dim oldFile As String = WriteProtected(folder, "old.xml", oldCfg)
            Dim newFile As String = WriteProtected(folder, "new.xml", New QuickConversionConfigMaster)

            Assert.Equal("Payroll", ConfigurationMaster.ReadConfigurationFromFile(oldFile).Setup1.TemplateName)
            Assert.True(HelperModule.isOldMagicXMLFile)

            Assert.Throws(Of InvalidOperationException)(Sub() ConfigurationMaster.ReadConfigurationFromFile(newFile))
            Assert.False(HelperModule.isOldMagicXMLFile)
            Assert.Equal("Payroll", QuickConversionConfigMaster.ReadConfigurationFromFile(oldFile).SetupList(0).QcItem.TemplateName)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    Private Shared Function WriteProtected(ByVal folder As String, ByVal fileName As String, ByVal cfg As Object) As String
        Dim stream As New MemoryStream
        Dim serializer As New XmlSerializer(cfg.GetType)
        serializer.Serialize(stream, cfg)
        Dim fullName As String = Path.Combine(folder, fileName)
        File.WriteAllText(fullName, HelperModule.AESEncrypt(System.Text.Encoding.UTF8.GetString(stream.ToArray)))
        Return fullName
    End Function

End Class
