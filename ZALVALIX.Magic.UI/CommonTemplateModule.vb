Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.XPath

Namespace Global.ZALVALIX.MAGIC.CommonTemplate

    ''' <summary>
    ''' Template folders and extension of the common (Text, Excel) and SWIFT templates, the lists
    ''' the template editors fill their combos from, and the loaders of saved templates.
    ''' </summary>
    Public Module CommonTemplateModule

        ''' <summary>
        ''' Each folder field takes its value from the application settings when the module
        ''' initializes. The fields are Public and not ReadOnly, so other code can point them
        ''' elsewhere, and the list and load functions below read them again on every call.
        ''' </summary>
        Public CommonTemplateTextFolder As String = Global.ZALVALIX.Magic.UI.My.Settings.CommonTemplateTextFolder
        Public CommonTemplateTextDraftFolder As String = Global.ZALVALIX.Magic.UI.My.Settings.CommonTemplateTextDraftFolder
        Public CommonTemplateExcelFolder As String = Global.ZALVALIX.Magic.UI.My.Settings.CommonTemplateExcelFolder
        Public CommonTemplateExcelDraftFolder As String = Global.ZALVALIX.Magic.UI.My.Settings.CommonTemplateExcelDraftFolder
        Public SwiftFolder As String = Global.ZALVALIX.Magic.UI.My.Settings.SwiftFolder
        Public SwiftDraftFolder As String = Global.ZALVALIX.Magic.UI.My.Settings.SwiftDraftFolder
        ''' <summary>
        ''' The extension ends the "*" search pattern in ReadTemplateLists and is added after the
        ''' name in the three loaders, so it must match exactly how saved template files end.
        ''' </summary>
        Public CommonTemplateFileExtension As String = HelperModule.GetCommonTemplateFileExtension

#Region " Lists for the editors' combos "

        ''' <summary>
        ''' Every list property here builds a new array on each Get, so a caller that edits the
        ''' returned array does not change what the next caller receives.
        ''' </summary>
        Public ReadOnly Property DateSeparator() As String()
            Get
                ' "No Space" and "<Space>" are display labels, not separator characters.
                Return New String() {"No Space", "/", "-", ".", "<Space>"}
            End Get
        End Property

        Public ReadOnly Property DateType() As String()
            Get
                Return New String() {"DDMMYY", "DDMMMYY", "DDMMYYYY", "DDMMMYYYY", "MMDDYY", "MMMDDYY", "MMDDYYYY", "MMMDDYYYY", "YYMMDD", "YYYYDDMM", "YYYYMMDD"}
            End Get
        End Property

        ''' <summary>
        ''' The date types with a two-digit year, as SWIFT messages write dates.
        ''' </summary>
        Public ReadOnly Property ShortDateType() As String()
            Get
                ' Every entry is spelled exactly as in DateType, so a value picked here is also a
                ' valid DateType entry.
                Return New String() {"DDMMYY", "DDMMMYY", "MMDDYY", "MMMDDYY", "YYMMDD"}
            End Get
        End Property

        Public ReadOnly Property DecimalSeparator() As String()
            Get
                Return New String() {".", ",", "No Separator"}
            End Get
        End Property

        Public ReadOnly Property ThousandSeparator() As String()
            Get
                ' This list offers the same "," and "." as DecimalSeparator, and nothing here
                ' stops both separators being set to the same character.
                Return New String() {",", ".", "No Separator"}
            End Get
        End Property

        Public ReadOnly Property EnclosureCharacters() As String()
            Get
                ' The doubled quote inside the VB literal produces one quote character, so the
                ' label shows as Double Quote(").
                Return New String() {"None", "Double Quote("")", "Single Quote(')"}
            End Get
        End Property

        Public ReadOnly Property DelimiterCharacters() As String()
            Get
                ' "<Tab>" and "<Space>" are labels for those characters rather than the characters
                ' themselves.
                Return New String() {",", ";", "|", "<Tab>", "<Space>", "Other"}
            End Get
        End Property

        Public ReadOnly Property FilterOperator() As String()
            Get
                Return New String() {"=", "<>", ">", ">=", "<", "<=", "> AND <", "> AND <=", ">= AND <", ">= AND <=", "CONTAIN", "NOT CONTAIN", "IS EMPTY", "IS NOT EMPTY"}
            End Get
        End Property

        Public ReadOnly Property FilterDataType() As String()
            Get
                Return New String() {"String", "Number", "Date"}
            End Get
        End Property

        ''' <summary>
        ''' The lookup tables of the Excel2DB database.
        ''' </summary>
        Public ReadOnly Property LookupTables() As String()
            Get
                ' The leading empty string gives the combo a blank choice ahead of the table
                ' names.
                Return New String() {"", "Table1", "Table2", "Table3", "Table4"}
            End Get
        End Property

        Public ReadOnly Property Operators1() As String()
            Get
                Return New String() {"+", "-"}
            End Get
        End Property

        Public ReadOnly Property Operators2() As String()
            Get
                ' This is Operators1 with a blank first entry, so this operator can be left unset.
                Return New String() {"", "+", "-"}
            End Get
        End Property

        Public ReadOnly Property StringFunctions() As String()
            Get
                Return New String() {"LEFT", "RIGHT", "SUBSTRING", "REMOVE", "REMOVE LAST"}
            End Get
        End Property

        ''' <summary>
        ''' The finished, enabled master templates a common template can be made against.
        ''' </summary>
        Public ReadOnly Property AllMasterTemplates() As MasterTemplateListCollection
            Get
                ' Each Get reads the master template list afresh and returns a new collection.
                Dim list As New MasterTemplateListCollection
                For Each item As MasterTemplateList In MasterTemplateSharedFunction.ListAllMasterTemplateList()
                    ' AndAlso skips the IsDraft test when TemplateStatus is False, so an item is
                    ' kept only when it is enabled and not a draft.
                    If item.TemplateStatus AndAlso Not item.IsDraft Then list.Add(item)
                Next
                Return list
            End Get
        End Property

#End Region

#Region " Template lists and loaders "

        ''' <summary>
        ''' The master template summary of the given name, or an empty one when there is none.
        ''' </summary>
        Public Function GetMasterTemplateList(ByVal masterTemplateName As String) As MasterTemplateList
            ' Names are matched ignoring case under the invariant culture, and the first match
            ' wins if two templates share a name.
            For Each item As MasterTemplateList In MasterTemplateSharedFunction.ListAllMasterTemplateList()
                If String.Equals(item.TemplateName, masterTemplateName, StringComparison.InvariantCultureIgnoreCase) Then Return item
            Next
            ' A not-found name never gives Nothing, so callers must inspect the returned object's
            ' fields to tell a missing template from a real one.
            Return New MasterTemplateList
        End Function

        ''' <summary>
        ''' Reads the ListValue summary of every template file in the folder. A file that cannot be
        ''' read is skipped.
        ''' </summary>
        Private Function ReadTemplateLists(Of T)(ByVal folder As String) As List(Of T)
            Dim result As New List(Of T)
            ' One serializer is built per call and reused for every file in the folder.
            Dim serializer As New XmlSerializer(GetType(T))

            ' A missing folder gives an empty list rather than an exception.
            If Not Directory.Exists(folder) Then Return result

            ' If the extension is exactly three characters after the dot, GetFiles also returns
            ' files whose extension merely starts with those three characters.
            For Each fileName As String In Directory.GetFiles(folder, "*" & CommonTemplateFileExtension)
                Try
                    ' The file is parsed as XML, and the text of its first
                    ' /MagicFileTemplate/ListValue node is decrypted with AESDecrypt. The
                    ' decrypted text is turned into UTF-8 bytes and deserialized as T.
                    Dim nav As XPathNavigator = New XPathDocument(fileName).CreateNavigator()
                    Dim iter As XPathNodeIterator = nav.Select("/MagicFileTemplate/ListValue")
                    iter.MoveNext()
                    Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(HelperModule.AESDecrypt(iter.Current.Value)))
                        result.Add(CType(serializer.Deserialize(stream), T))
                    End Using
                Catch ex As Exception
                    'File is broken
                End Try
            Next
            Return result
        End Function

        ''' <summary>
        ''' The finished and enabled Text common templates.
        ''' </summary>
        Public Function ListAllTextCommonTemplates() As TextTemplateListCollection
            Dim list As New TextTemplateListCollection
            ' Only the main Text folder is read; the draft folder setting is not used here.
            For Each item As TextTemplateList In ReadTemplateLists(Of TextTemplateList)(CommonTemplateTextFolder)
                ' All three list functions keep an item only when it is enabled and not a draft.
                ' The summary comes from each file's ListValue node, not from the full template.
                If item.IsEnabled AndAlso Not item.IsDraft Then list.Add(item)
            Next
            Return list
        End Function

        ''' <summary>
        ''' The finished and enabled Excel common templates.
        ''' </summary>
        Public Function ListAllExcelCommonTemplates() As CommonTemplateExcelListCollection
            Dim list As New CommonTemplateExcelListCollection
            For Each item As CommonTemplateExcelList In ReadTemplateLists(Of CommonTemplateExcelList)(CommonTemplateExcelFolder)
                If item.IsEnabled AndAlso Not item.IsDraft Then list.Add(item)
            Next
            Return list
        End Function

        ''' <summary>
        ''' The finished and enabled SWIFT templates.
        ''' </summary>
        Public Function ListAllSWIFTCommonTemplates() As SwiftTemplateListCollection
            Dim list As New SwiftTemplateListCollection
            For Each item As SwiftTemplateList In ReadTemplateLists(Of SwiftTemplateList)(SwiftFolder)
                If item.IsEnabled AndAlso Not item.IsDraft Then list.Add(item)
            Next
            Return list
        End Function

        Public Function LoadTextCommonTemplate(ByVal commonTemplateName As String) As CommonTemplateTextDetail
            ' The name must be passed without an extension, because the extension is appended
            ' after Path.Combine. A name that already ends in it would get it twice.
            Return CommonTemplateTextDetail.LoadFromFile2(Path.Combine(CommonTemplateTextFolder, commonTemplateName) & CommonTemplateFileExtension)
        End Function

        Public Function LoadExcelCommonTemplate(ByVal commonTemplateName As String) As CommonTemplateExcelDetail
            ' Unlike the Text and SWIFT loaders, LoadFromFile2 is called here on a new instance
            ' rather than on the type.
            Return New CommonTemplateExcelDetail().LoadFromFile2(Path.Combine(CommonTemplateExcelFolder, commonTemplateName) & CommonTemplateFileExtension)
        End Function

        Public Function LoadSWIFTCommonTemplate(ByVal swiftTemplateName As String) As SwiftTemplate
            Return SwiftTemplate.LoadFromFile2(Path.Combine(SwiftFolder, swiftTemplateName) & CommonTemplateFileExtension)
        End Function

#End Region

    End Module

End Namespace
