''' <summary>
''' One quick conversion setup: the common template to run, the source file and where the output
''' goes. Numbers are kept as text as the editor keys them in.
''' </summary>
<Serializable()> _
Public Class QuickConfigurationItem
    Public Property TemplateName() As String = ""
    Public Property CommonTemplateName() As String = ""
    Public Property DefinitionFile() As String = ""
    Public Property SourceFormat() As String = ""
    Public Property SourceFileName() As String = ""
    Public Property SourceWorkSheet() As String = ""
    Public Property OutputFileName() As String = ""
    Public Property SaveLocation() As String = ""
    Public Property RemoveRowsFromEnd() As String = ""
    Public Property TransactionEndsRow() As String = ""
    Public Property EliminateChar() As String = ""
    Public Property TrimData() As Boolean
    Public Property ValueDateCheck() As Boolean
    Public Property ValueDate() As String = ""
    Public Property ConsolidateData() As Boolean
    Public Property ConsolidateGroupFields() As String = ""
    Public Property ConsolidateRefAppend() As String = ""
    Public Property ConsolidateRefField() As String = ""
    Public Property ConsolidationAmount() As Boolean
    Public Property ConsolidationPaymentMode() As String = ""

    ''' <summary>
    ''' Sets every String property read as Nothing to an empty string.
    ''' </summary>
    Public Sub SetEmptyString()
        For Each prop As Reflection.PropertyInfo In Me.GetType.GetProperties
            If prop.PropertyType Is GetType(String) AndAlso prop.GetValue(Me, Nothing) Is Nothing Then
                prop.SetValue(Me, String.Empty, Nothing)
            End If
        Next
    End Sub
End Class
