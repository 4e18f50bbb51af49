' Finds master template files and reads them, either as summary lists or as full fixed or
' non-fixed templates. The folder and extension live in public shared fields that must be set
' before any function here runs. Each function creates a throwaway instance only to read those
' fields through the instance properties. A template name becomes a path by combining it with the
' view folder and then appending the extension. Whether a template is fixed or non-fixed is judged
' by which loader reads the file without throwing.
Imports ZALVALIX.MAGIC.Common
Imports System.Xml.Serialization
Imports System.IO

Public Class MasterTemplateSharedFunction
    Inherits BusinessBase

    ''' <summary>
    ''' Shared by every instance; the read-only property below just returns it, so assigning this
    ''' field changes what every function here uses.
    ''' </summary>
    Public Shared _masterTemplateViewFolder As String
    Public ReadOnly Property MasterTemplateViewFolder As String
        Get
            Return _masterTemplateViewFolder
        End Get
    End Property

    Public Shared _masterTemplateViewDraftFolder As String
    Public ReadOnly Property MasterTemplateViewDraftFolder As String
        Get
            Return _masterTemplateViewDraftFolder
        End Get
    End Property

    Public Shared _masterTemplateFileExtension As String
    Public ReadOnly Property MasterTemplateFileExtension As String
        Get
            Return _masterTemplateFileExtension
        End Get
    End Property


    ''' <summary>
    ''' Reads the summary of every template file under the view folder, including subfolders.
    ''' A file that fails to load is skipped; any other failure, such as a missing folder, stops
    ''' the scan and returns the templates read so far.
    ''' </summary>
    Public Shared Function ListAllMasterTemplateList() As MasterTemplateListCollection
        Dim file As String

        Dim ListDeserializer As XmlSerializer
        ' Built once before the loop and reused for every file.
        ListDeserializer = New XmlSerializer(GetType(MasterTemplateList))

        Dim templateListCollection As New MasterTemplateListCollection
        Dim MasterTemplateSharedFunction As New MasterTemplateSharedFunction

        Try

            Dim files() As String
            ' The pattern is "*" followed by the extension, and AllDirectories includes every
            ' subfolder. If the folder cannot be listed, the outer Catch returns the empty
            ' collection.
            files = Directory.GetFiles(MasterTemplateSharedFunction.MasterTemplateViewFolder, "*" + MasterTemplateSharedFunction.MasterTemplateFileExtension, SearchOption.AllDirectories)
            For Each file In files
              Try
                Dim navigator As XPath.XPathNavigator = New XPath.XPathDocument(file).CreateNavigator
                ' The summary is stored as encrypted text in the ListValue element under the
                ' MagicFileTemplate root.
                Dim iterator As XPath.XPathNodeIterator = navigator.Select("/MagicFileTemplate/ListValue")
                Dim listValue As String

                Dim templateList As New MasterTemplateList

                ' Only the first matching ListValue node is used.
                iterator.MoveNext()
                listValue = iterator.Current.Value

                ' The decrypted text is turned into UTF-8 bytes so the serializer can read it back
                ' as a MasterTemplateList.
                Dim rdSerialStream As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Common.HelperModule.AESDecrypt(listValue)))
                rdSerialStream.Position = 0

                templateList = DirectCast(ListDeserializer.Deserialize(rdSerialStream), MasterTemplateList)

                ' Reached only if reading, decrypting and deserializing all succeeded; a failure
                ' in any of those steps skips just this file.
                templateListCollection.Add(templateList)
              Catch fileEx As Exception
              End Try
            Next

            Return templateListCollection

        Catch ex As Exception

            Return templateListCollection

        End Try

    End Function

    ''' <summary>
    ''' TemplateFile is used as given, unlike the checks below, which build the path from a name.
    ''' The collection comes from the loaded template and replaces the empty one created first.
    ''' </summary>
    Public Shared Function LoadFixedMasterTemplate(TemplateFile As String) As MasterTemplateFixedDetailCollection

        Dim masterFixed As New MasterTemplateFixedDetailCollection
        Dim templatefixed As New MasterTemplateFixed
        templatefixed = templatefixed.LoadFromFile2(TemplateFile)
        masterFixed = templatefixed.MasterTemplateFixedDetailCollection

        Return masterFixed

    End Function

    Public Shared Function IsFixedMasterTemplate(TemplateName As String) As Boolean
        Try
            Dim MasterTemplateSharedFunction As New MasterTemplateSharedFunction

            ' For example, folder C:\Templates, name Sales and extension .mtp give
            ' C:\Templates\Sales.mtp. Because the extension is appended after Combine, the name
            ' should not already carry it.
            TemplateName = IO.Path.Combine(MasterTemplateSharedFunction.MasterTemplateViewFolder, TemplateName) & MasterTemplateSharedFunction.MasterTemplateFileExtension
            Dim templatefixed As New MasterTemplateFixed
            templatefixed = templatefixed.LoadFromFile2(TemplateName)

            ' True means only that LoadFromFile2 did not throw; the loaded template is discarded.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function IsNonFixedMasterTemplate(TemplateName As String) As Boolean
        Try
            Dim MasterTemplateSharedFunction As New MasterTemplateSharedFunction

            TemplateName = IO.Path.Combine(MasterTemplateSharedFunction.MasterTemplateViewFolder, TemplateName) & MasterTemplateSharedFunction.MasterTemplateFileExtension
            Dim templateNonFixed As New MasterTemplateNonFixed
            ' Same test as IsFixedMasterTemplate, but the non-fixed loader decides the result.
            templateNonFixed = templateNonFixed.LoadFromFile2(TemplateName)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' As with LoadFixedMasterTemplate, the path is used as given, and exceptions from loading
    ''' reach the caller.
    ''' </summary>
    Public Shared Function LoadNonFixedMasterTemplate(TemplateFile As String) As MasterTemplateNonFixedDetailCollection

        Dim masterNonFixed As New MasterTemplateNonFixedDetailCollection
        Dim templateNonFixed As New MasterTemplateNonFixed
        templateNonFixed = templateNonFixed.LoadFromFile2(TemplateFile)
        masterNonFixed = templateNonFixed.MasterTemplateNonFixedDetailCollection

        Return masterNonFixed

    End Function

    Public Shared Function MasterTemplateExists(mastertemplateName As String) As Boolean

        Dim MasterTemplateSharedFunction As New MasterTemplateSharedFunction
        Try

            If File.Exists(Path.Combine(MasterTemplateSharedFunction.MasterTemplateViewFolder, mastertemplateName) & MasterTemplateSharedFunction.MasterTemplateFileExtension) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Nothing converts to False in a Boolean function, so an error while building or
            ' checking the path reports the template as absent.
            Return Nothing
        End Try
    End Function

    Public Shared Function GetMasterTemplateOutputFormat(masterTemplateName As String) As String

        Dim MasterTemplateSharedFunction As New MasterTemplateSharedFunction
        Try

            ' The fixed loader is tried first, and any exception from it falls through to the
            ' non-fixed loader in the Catch.
            Dim tempFixed As New MasterTemplateFixed
            tempFixed = tempFixed.LoadFromFile2(Path.Combine(MasterTemplateSharedFunction.MasterTemplateViewFolder, masterTemplateName) & MasterTemplateSharedFunction.MasterTemplateFileExtension)
            Return tempFixed.OutputFormat


        Catch ex As Exception

            Dim tempNonFixed As New MasterTemplateNonFixed
            ' An exception from this second load is not caught and propagates to the caller.
            tempNonFixed = tempNonFixed.LoadFromFile2(Path.Combine(MasterTemplateSharedFunction.MasterTemplateViewFolder, masterTemplateName) & MasterTemplateSharedFunction.MasterTemplateFileExtension)
            Return tempNonFixed.OutputFormat

        End Try
    End Function

    Public Overrides Sub ApplyEdit()
        'do nothing for nonserialized class
    End Sub

    Public Overrides Sub BeginEdit()
        'do nothing for nonserialized class
    End Sub

    Public Overrides Sub CancelEdit()
        'do nothing for nonserialized class
    End Sub

End Class
