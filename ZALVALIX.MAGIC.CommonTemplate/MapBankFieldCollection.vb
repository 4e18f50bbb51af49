' Holds the ordered bank field mappings for a template, with a case-insensitive name lookup, a
' bound view over the same items, and hand-written XML reading and writing. ReadXml and WriteXml
' mirror each other: a MapBankFieldCollection wrapper holds one MapBankField element per item, and
' each item fills in its own content. The shared RefreshMigratedMasterFields works on a template's
' MapBankFields rather than on an instance, overwriting entries by position from a master template
' file.
Imports ZALVALIX.MAGIC.Common
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class MapBankFieldCollection
    Inherits BusinessBaseCollection(Of MapBankField)
    Implements IXmlSerializable

    ''' <summary>
    ''' Set only in the constructor, over this collection itself, and handed out by DefaultView.
    ''' </summary>
    Private _bndListView As BindingListView(Of MapBankField)

    ''' <summary>
    ''' Returns the position of the first item whose BankField equals the name, ignoring case under
    ''' invariant culture, so "amount" matches "AMOUNT"; returns -1 when nothing matches or the
    ''' collection is empty.
    ''' </summary>
    Public Overloads Function IndexOf(ByVal bankfieldname As String) As Integer
        Dim idx As Integer = 0

        For Each objBankField As MapBankField In Me.Items
            If objBankField.BankField.Equals(bankfieldname, StringComparison.InvariantCultureIgnoreCase) Then
                Return idx
            End If
            idx = idx + 1
        Next

        Return -1
    End Function

    Public ReadOnly Property DefaultView() As BindingListView(Of MapBankField)
        Get
            Return _bndListView
        End Get
    End Property

    Public Sub New()
        _bndListView = New BindingListView(Of MapBankField)(Me)
    End Sub

#Region " IXmlSerializable "

    Friend Function GetSchema() As XmlSchema
        Return Nothing
    End Function
    Private Function GetSchema1() As XmlSchema Implements IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    Friend Sub ReadXml(ByVal reader As XmlReader)
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While
        reader.ReadStartElement("MapBankFieldCollection")
        While reader.NodeType = XmlNodeType.Whitespace
            reader.Skip()
        End While
        ' Reads items while the reader sits on a MapBankField element, so each item's ReadXml must
        ' leave the reader past its own element or this loop meets the same name again.
        Do While (reader.LocalName = "MapBankField")
            Dim objItem As New MapBankField
            CType(objItem, IXmlSerializable).ReadXml(reader)
            Me.Add(objItem)
            While reader.NodeType = XmlNodeType.Whitespace
                reader.Skip()
            End While
        Loop
        ' With no items, WriteXml emits a self-closing wrapper that ReadStartElement consumes
        ' whole, so there is no end tag left to read.
        If Me.Count > 0 Then
            reader.ReadEndElement()
        End If
    End Sub
    Private Sub ReadXML1(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub

    Friend Sub WriteXml(ByVal writer As XmlWriter)
        writer.WriteStartElement("MapBankFieldCollection")
        For Each objItem As MapBankField In Me
            writer.WriteStartElement("MapBankField")
            CType(objItem, IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub
    Private Sub WriteXML1(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

#End Region

    Public Shared Sub RefreshMigratedMasterFields(ByVal objtemplate As ICommonTemplate)
        Dim objMasterTemplateShared As New MasterTemplateSharedFunction

        Dim strMasterTemplateViewerName As String
        Dim idx As Integer

        Dim objMasterTemplateNonFixed As MasterTemplateNonFixed

        Try
            ' Output names containing HANOI, HO CHI MINH or GENERIC, in any case, all map to one
            ' master file; otherwise "GCMS" becomes "GCMS Plus", so "GCMS X" gives "GCMS Plus X".
            If objtemplate.OutputTemplateName.ToUpper.Contains("HANOI") Or _
                objtemplate.OutputTemplateName.ToUpper.Contains("HO CHI MINH") Or _
                objtemplate.OutputTemplateName.ToUpper.Contains("GENERIC") Then
                strMasterTemplateViewerName = "GCMS Plus - VIETNAM"
            Else
                strMasterTemplateViewerName = objtemplate.OutputTemplateName.Replace("GCMS", "GCMS Plus")
            End If

            objMasterTemplateNonFixed = New MasterTemplateNonFixed
            objMasterTemplateNonFixed = objMasterTemplateNonFixed.LoadFromFile2(String.Format("{0}{1}", IO.Path.Combine(objMasterTemplateShared.MasterTemplateViewFolder, strMasterTemplateViewerName), objMasterTemplateShared.MasterTemplateFileExtension))

            idx = 0

            ' Copies by position: the n-th master detail overwrites the n-th entry of
            ' MapBankFields, so the template must already hold at least as many entries as the
            ' file has details.
            For Each objmastertemplate As MasterTemplateNonFixedDetail In objMasterTemplateNonFixed.MasterTemplateNonFixedDetailCollection
                objtemplate.MapBankFields(idx).BankField = objmastertemplate.FieldName
                objtemplate.MapBankFields(idx).Mandatory = objmastertemplate.Mandatory
                objtemplate.MapBankFields(idx).MapSeparator = objmastertemplate.MapSeparator
                objtemplate.MapBankFields(idx).Header = objmastertemplate.Header
                objtemplate.MapBankFields(idx).Detail = objmastertemplate.Detail
                objtemplate.MapBankFields(idx).Trailer = objmastertemplate.Trailer
                objtemplate.MapBankFields(idx).DefaultValue = objmastertemplate.DefaultValue

                ' Entries at positions 30 to 33 keep their own DataLength and BankSampleValue, but
                ' still take the name, flags and DefaultValue set above.
                If Not (idx >= 30 AndAlso idx <= 33) Then
                    objtemplate.MapBankFields(idx).DefaultValue = objmastertemplate.DefaultValue
                    objtemplate.MapBankFields(idx).DataLength = objmastertemplate.DataLength

                    If IsNothingOrEmptyString(objmastertemplate.DataSample) Then
                        objtemplate.MapBankFields(idx).BankSampleValue = ""
                    Else
                        objtemplate.MapBankFields(idx).BankSampleValue = objmastertemplate.DataSample
                    End If
                End If

                idx = idx + 1
            Next
        Catch ex As Exception
            Throw New Exception(String.Format("Error reading Source File(PopulateSampleDataGrid) : {0}", ex.Message.ToString))
        End Try
    End Sub
End Class
