Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

    ''' <summary>
    ''' Find starting index of each record type from Map Bank List
    ''' </summary>
    Private Function GetRecordTypeStartIndex(format As String, recordType As String) As Integer
        ' Unlisted formats or record types fall through and return the Integer default of 0.
        Select Case format
            Case "iFTS-2 MultiLine"
                Select Case recordType
                    Case "P"
                        Return _dataModel.MapBankFields.IndexOf("Record Type-P")
                    Case "W"
                        Return _dataModel.MapBankFields.IndexOf("Record Type-W")
                    Case "I"
                        Return _dataModel.MapBankFields.IndexOf("Record Type-I")
                End Select
            Case "Mr.Omakase India"
                Select Case recordType
                    Case "P"
                        Return _dataModel.MapBankFields.IndexOf("File Type-P")
                    Case "W"
                        Return -1
                    Case "I"
                        Return _dataModel.MapBankFields.IndexOf("Record Type-I")
                End Select
        End Select
    End Function

    Private Function VerifyCrossMapping(ByVal sourceField As String, currentMapBankField As MapBankField) As Boolean
        Dim dgCrossMapping_StartRowIndex As Integer = 0

        'Index of total row of Map Bank table
        Dim dgCrossMapping_RowCount As Integer = _dataModel.MapBankFields.Count
        Dim pRecordRowIndex As Integer = 0
        Dim wRecordRowIndex As Integer = 0
        Dim iRecordRowIndex As Integer = 0

        Dim templateList As MasterTemplateList = bindingSrcOutputTemplate.Current
        Dim format As String = templateList.OutputFormat

        Dim rowIndex As Integer = _dataModel.MapBankFields.IndexOf(currentMapBankField)

        'Find index of each record type in Map Bank table
        pRecordRowIndex = GetRecordTypeStartIndex(format, "P")
        wRecordRowIndex = GetRecordTypeStartIndex(format, "W")
        iRecordRowIndex = GetRecordTypeStartIndex(format, "I")

        If sourceField.StartsWith("P-Field") Then
            If wRecordRowIndex = -1 Then
                If rowIndex < pRecordRowIndex Or rowIndex >= iRecordRowIndex Then Return False
            Else
                If rowIndex < pRecordRowIndex Or rowIndex >= wRecordRowIndex Then Return False
            End If
        ElseIf sourceField.StartsWith("W-Field") Then
            If wRecordRowIndex = -1 Then
                ' Without a W section there is no range to check, so any W-Field source is
                ' accepted.
                Return True
            Else
                If rowIndex < wRecordRowIndex Or rowIndex >= iRecordRowIndex Then Return False
            End If
        ElseIf sourceField.StartsWith("I-Field") Then
            If rowIndex < iRecordRowIndex Then Return False
        End If

        Return True
    End Function

    Private Sub dgvEditable_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvEditable.DataError
        ' Handling the event stops the grid's default error dialog, and Cancel marks the failed
        ' data operation as cancelled.
        e.Cancel = True
    End Sub

End Class
