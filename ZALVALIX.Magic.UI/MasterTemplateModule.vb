Imports ZALVALIX.Magic.MasterTemplate
Imports ZALVALIX.Magic.Common
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Module MasterTemplateModule
    Public Enum eRecordState
        ADD = 0
        VIEW = 1
        EDIT = 2
    End Enum
    ''' <summary>
    ''' The states a master template editor is in, held as text in its RecordState property.
    ''' </summary>
    Public Class RecordState
        Public Const Add As String = "ADD"
        Public Const Modify As String = "MODIFY"
        Public Const View As String = "VIEW"
    End Class
    Public Enum mode
        top
        up
        down
        bottom
    End Enum
    Public MasterTemplateViewFolder As String = My.Settings("MasterTemplateViewFolder") & System.IO.Path.DirectorySeparatorChar
    Public MasterTemplateViewDraftFolder As String = My.Settings("MasterTemplateViewDraftFolder") & System.IO.Path.DirectorySeparatorChar
    Public MasterTemplateFileExtension As String = HelperModule.GetMasterTemplateFileExtension

    ''' <summary>
    ''' Moves only the first selected row; with nothing selected it does nothing. Cell values are
    ''' copied, not row objects, so the rows stay put and only their contents move.
    ''' </summary>
    Public Sub swapRows(ByRef DataGridView As DataGridView, ByVal range As mode)
        Dim iSelectedRow As Integer = -1
        For i As Integer = 0 To DataGridView.Rows.Count - 1
            If DataGridView.Rows(i).Selected Then
                iSelectedRow = i : Exit For
            End If
        Next

        If iSelectedRow <> -1 Then            'if selection exists


            ' Snapshot of the moving row for top and bottom. Nothing or empty cells become "", and
            ' every value is written back as a string.
            Dim sTmp(DataGridView.Columns.Count - 1) As String
            For j As Integer = 0 To DataGridView.Columns.Count - 1
                If IsNothingOrEmptyString(DataGridView.Rows(iSelectedRow).Cells(j).Value) Then
                    sTmp(j) = ""
                Else
                    sTmp(j) = DataGridView.Rows(iSelectedRow).Cells(j).Value.ToString
                End If
            Next

            Dim iNewRow As Integer

            If range = mode.down Then
                iNewRow = iSelectedRow + 1
            ElseIf range = mode.up Then
                iNewRow = iSelectedRow - 1
            End If

            ' Down must stay clear of the last row, the grid's new-row placeholder (Up and Down
            ' are enabled only while it shows): with 5 rows, row 3 cannot move because 4 < 4
            ' fails. A blocked up or down move changes nothing.
            If ((range = mode.up And iSelectedRow > 0) Or (range = mode.down And iSelectedRow + 1 < DataGridView.Rows.Count - 1)) Then
                'move by 1 step
                For col As Integer = 0 To DataGridView.Columns.Count - 1
                    ' The cell's own value moves, not its text: Mono's grid hands a bound cell's
                    ' value to the field unconverted, and a text fails on a number field.
                    Dim value As Object = DataGridView.Rows(iSelectedRow).Cells(col).Value
                    DataGridView.Rows(iSelectedRow).Cells(col).Value = DataGridView.Rows(iNewRow).Cells(col).Value
                    DataGridView.Rows(iNewRow).Cells(col).Value = value
                Next

                toSelect(DataGridView, iNewRow)


            ElseIf range = mode.top Or range = mode.bottom Then
                reshuffleRows(DataGridView, sTmp, iSelectedRow, range)
            End If
        End If
    End Sub

    Public Sub toSelect(ByRef DataGridView As DataGridView, ByVal iNewRow As Integer)
        'SELECT NEW LINE - ShiftRowUpDown

        DataGridView.Rows(iNewRow).Selected = True

    End Sub

    ''' <summary>
    ''' Shifts each row between the selected one and the end by one place, then writes the saved
    ''' values there. Rows A,B,C,D with C moved to top give C,A,B,D.
    ''' </summary>
    Public Sub reshuffleRows(ByRef DataGridView As DataGridView, ByVal sTmp() As String, ByVal iSelectedRow As Integer, ByVal Range As mode)
        'get new location
        If Range = mode.top Then
            Dim iNewRow As Integer = 0

            If iSelectedRow > iNewRow Then
                'reshuffle up
                For k As Integer = iSelectedRow To 1 Step -1
                    For l As Integer = 0 To DataGridView.Columns.Count - 1
                        DataGridView.Rows(k).Cells(l).Value = DataGridView.Rows(k - 1).Cells(l).Value
                    Next
                Next
                For m As Integer = 0 To DataGridView.Columns.Count - 1
                    DataGridView.Rows(iNewRow).Cells(m).Value = sTmp(m).ToString
                Next

            End If

        Else

            Dim iNewRow As Integer = DataGridView.Rows.Count - 1

            If iSelectedRow < iNewRow Then
                'reshuffle down

                For k As Integer = iSelectedRow To iNewRow - 1
                    For l As Integer = 0 To DataGridView.Columns.Count - 1
                        DataGridView.Rows(k).Cells(l).Value = DataGridView.Rows(k + 1).Cells(l).Value
                    Next
                Next
                For m As Integer = 0 To DataGridView.Columns.Count - 1
                    DataGridView.Rows(iNewRow).Cells(m).Value = sTmp(m).ToString
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Loads every template file in the folder and its subfolders, AES-decrypting the ListValue
    ''' text before deserializing it. A file that fails to load is skipped; any other failure
    ''' returns the entries read so far, without error.
    ''' </summary>
    Public Function ListAllMasterTemplateList() As MasterTemplateListCollection
        Dim strFilename As String
        Dim encryptedData As String
        Dim ser As New XmlSerializer(GetType(MasterTemplateList))
        Dim mtlc As New MasterTemplateListCollection

        Try
            For Each s As String In Directory.GetFiles(MasterTemplateViewFolder, "*" & MasterTemplateFileExtension, SearchOption.AllDirectories)
              Try
                strFilename = s
                Dim xmlDoc As New System.Xml.XPath.XPathDocument(strFilename)

                Dim xNavigator As XPath.XPathNavigator = xmlDoc.CreateNavigator()

                Dim xIterator As XPath.XPathNodeIterator

                xIterator = xNavigator.Select("/MagicFileTemplate/ListValue")
                Dim MasterTemplateList As New MasterTemplateList
                xIterator.MoveNext()
                encryptedData = xIterator.Current.Value

                Dim memStream As MemoryStream

                memStream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(ZALVALIX.MAGIC.Common.HelperModule.AESDecrypt(encryptedData)))

                memStream.Position = 0

                MasterTemplateList = CType(ser.Deserialize(memStream), MasterTemplateList)
                mtlc.Add(MasterTemplateList)
              Catch fileEx As Exception
              End Try
            Next
            Return mtlc
        Catch ex As Exception
            Return mtlc
        End Try

    End Function
    Public Function LoadFixedMasterTemplate(ByVal TemplateFile As String) As MasterTemplateFixedDetailCollection
        Dim mtf As New MasterTemplateFixed
        mtf = mtf.LoadFromFile2(TemplateFile)
        Return mtf.MasterTemplateFixedDetailCollection
    End Function
    Public Function LoadNonFixedMasterTemplate(ByVal TemplateFile As String) As MasterTemplateNonFixedDetailCollection
        Dim mtnf As New MasterTemplateNonFixed
        mtnf = mtnf.LoadFromFile2(TemplateFile)
        Return mtnf.MasterTemplateNonFixedDetailCollection
    End Function
    ''' <summary>
    ''' Checks only the top folder, while the listing also searches subfolders. The extension is
    ''' appended after combining, so "A" becomes folder\A plus the extension. Any path error gives
    ''' False.
    ''' </summary>
    Public Function MasterTemplateExists(ByVal mastertemplateName As String) As Boolean
        Try
            If File.Exists(Path.Combine(MasterTemplateViewFolder, mastertemplateName) & MasterTemplateFileExtension) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
