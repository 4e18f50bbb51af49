' Lets the user pick a table from the local SQL Server Compact database and up to ten of its
' columns, then shows them through an embedded RDLC report in the shared report viewer form.
' Choosing a table reloads the list of available columns. The two list boxes trade items, so a
' name moved into one list is removed from the other. The chosen table and columns are kept in
' lookupData, which is restored from an XML file in the application folder on load and written
' back there when the form closes. Printing first copies the report list into lookupData, then
' builds a LookupReportItemList from it to supply the report's rows and record count.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports System.Collections.Generic
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Resources
Imports System.Xml.Serialization
Imports Microsoft.Reporting.WinForms


Public Class frmLookupDataReport
#Region "Variables"

    ''' <summary>
    ''' Database file inside the folder named by the MagicDB setting; RetrieveDataColumns opens it
    ''' through the connection string below.
    ''' </summary>
    Private Shared strDBPath As String = Path.Combine(My.Settings.MagicDB, "Excel2DB.sdf")
    Private Shared strConnectionString As String = String.Format("Data Source = ""{0}"";Password='<password>';", strDBPath)
    ''' <summary>
    ''' Looks up message texts by key, such as E00000003, from the resources of the assembly that
    ''' holds ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As ResourceManager = New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    ''' <summary>
    ''' Shared by load, validation, printing and saving: it holds the table and the ten column slots
    ''' that the report and the XML file use.
    ''' </summary>
    Private lookupData As LookupReportItem = New LookupReportItem
#End Region

    Private Sub frmLookupDataReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Restores the previous choice before UpdateControls pushes it into the combo box and
            ' lists; a failure here leaves the form with empty selections.
            lookupData = ReadLookupDataFromXML()
            UpdateControls()
        Catch ex As Exception
            MessageBox.Show("Error encountered while retrieving previous selected columns." & ex.Message, _
                    "COMSUITE Conversion Tool", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmLookupDataReport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs on every close, including the close started by btnClose, which has already saved
        ' once; the second write stores the same content.
        SaveData()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try
            ' isValid also copies the current report list into lookupData, so this check must come
            ' before LookupReportItemList reads lookupData.
            If Not isValid() Then
                MessageBox.Show("No data to display. Table and/or Columns are not specified!", "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim lookupRptItemList As LookupReportItemList = New LookupReportItemList(lookupData)

            If lookupRptItemList.TotalRec > 0 Then
                ' Reset clears the previous report definition and state before the embedded
                ' resource and data source are set again for this run.
                frmReportViewer.ReportViewer1.Reset()
                frmReportViewer.ReportViewer1.LocalReport.ReportEmbeddedResource = "ZALVALIX.Magic.UI.rptLookupData.rdlc"

                Dim lookupRptDataSource As ReportDataSource = New ReportDataSource
                frmReportViewer.ReportViewer1.LocalReport.DataSources.Clear()
                ' This name must match the dataset name in the rptLookupData definition, or the
                ' report cannot bind its rows.
                lookupRptDataSource.Name = "ZALVALIX_Magic_UI_LookupReportItem"
                lookupRptDataSource.Value = lookupRptItemList.GenerateLookupDataList
                frmReportViewer.ReportViewer1.LocalReport.DataSources.Add(lookupRptDataSource)

                'Reset Report Parameters Value
                Dim rpParam1 As ReportParameter = New ReportParameter("paraTableName", lookupData.Table)
                Dim rpParam2 As ReportParameter = New ReportParameter("paraTotalRec", lookupRptItemList.TotalRec)
                Dim rpParam3 As ReportParameter = New ReportParameter("paraCol1", lookupData.Column1)
                Dim rpParam4 As ReportParameter = New ReportParameter("paraCol2", lookupData.Column2)
                Dim rpParam5 As ReportParameter = New ReportParameter("paraCol3", lookupData.Column3)
                Dim rpParam6 As ReportParameter = New ReportParameter("paraCol4", lookupData.Column4)
                Dim rpParam7 As ReportParameter = New ReportParameter("paraCol5", lookupData.Column5)
                Dim rpParam8 As ReportParameter = New ReportParameter("paraCol6", lookupData.Column6)
                Dim rpParam9 As ReportParameter = New ReportParameter("paraCol7", lookupData.Column7)
                Dim rpParam10 As ReportParameter = New ReportParameter("paraCol8", lookupData.Column8)
                Dim rpParam11 As ReportParameter = New ReportParameter("paraCol9", lookupData.Column9)
                Dim rpParam12 As ReportParameter = New ReportParameter("paraCol10", lookupData.Column10)

                ' All twelve parameters are set together; unused column slots were set to "" by
                ' isValid, so the report gets blank headers for them.
                frmReportViewer.ReportViewer1.LocalReport.SetParameters(New ReportParameter() {rpParam1, rpParam2, _
                                                                                               rpParam3, rpParam4, rpParam5, rpParam6, rpParam7, _
                                                                                               rpParam8, rpParam9, rpParam10, rpParam11, rpParam12})


                frmReportViewer.ReportViewer1.RefreshReport()
                frmReportViewer.Show()
            Else
                MessageBox.Show("No record found!", "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch zalvalixEx As MagicException
            MessageBox.Show(zalvalixEx.Message.ToString, "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, "COMSUITE Conversion Tool", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnMoveToReport_Click(sender As Object, e As EventArgs) Handles btnMoveToReport.Click
        Dim strColName As String

        ' A VB array bound is its upper index, so this holds one slot more than the selection;
        ' that last slot stays Nothing and the loop skips it.
        Dim arrColName(lbTableColumns.SelectedItems.Count) As String
        ' Copying first lets the loop remove items from the list without changing the selection
        ' collection while it is being walked.
        lbTableColumns.SelectedItems.CopyTo(arrColName, 0)
        For Each strColName In arrColName
            If IsNothingOrEmptyString(strColName) Then
                Continue For
            Else
                ' The ten-column cap is checked per item. For example, with 8 columns already
                ' listed and 3 selected, two move, the message shows, and the third stays in the
                ' table list.
                If lbReportColumns.Items.Count < 10 Then
                    lbReportColumns.Items.Add(strColName)
                    lbTableColumns.Items.Remove(strColName)
                Else
                    MessageBox.Show("Selected columns cannot be added to the Report column list. Report can display up to 10 columns!", _
                                    "COMSUITE Conversion Tool", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
        Next

        ' Setting Sorted keeps the report list in alphabetical order after each move, so its
        ' order, and therefore Column1 to Column10, follows the names rather than the order they
        ' were picked in.
        lbReportColumns.Sorted = True
    End Sub

    Private Sub lbTableColumns_DoubleClick(sender As Object, e As EventArgs) Handles lbTableColumns.DoubleClick
        If lbReportColumns.Items.Count < 10 Then
            ' Double-clicking a blank area can leave nothing selected; in that case nothing moves.
            If IsNothingOrEmptyString(lbTableColumns.SelectedItem) Then Exit Sub
            lbReportColumns.Items.Add(lbTableColumns.SelectedItem)
            lbTableColumns.Items.Remove(lbTableColumns.SelectedItem)
        Else
            MessageBox.Show("Selected columns cannot be added to the Report column list! Lookup Data Report can display up to 10 columns at a time.", _
                            "COMSUITE Conversion Tool", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End If
        lbReportColumns.Sorted = True
    End Sub

    Private Sub lbReportColumns_DoubleClick(sender As Object, e As EventArgs) Handles lbReportColumns.DoubleClick
        If IsNothingOrEmptyString(lbReportColumns.SelectedItem) Then Exit Sub
        lbTableColumns.Items.Add(lbReportColumns.SelectedItem)
        lbReportColumns.Items.Remove(lbReportColumns.SelectedItem)
        lbTableColumns.Sorted = True
    End Sub

    Private Sub btnMoveBack_Click(sender As Object, e As EventArgs) Handles btnMoveBack.Click
        Dim strColName As String

        ' Same oversized copy as in btnMoveToReport; the extra Nothing slot is skipped. No cap
        ' applies when moving columns back.
        Dim arrColName(lbReportColumns.SelectedItems.Count) As String
        lbReportColumns.SelectedItems.CopyTo(arrColName, 0)
        For Each strColName In arrColName
            If IsNothingOrEmptyString(strColName) Then
                Continue For
            Else
                lbTableColumns.Items.Add(strColName)
                lbReportColumns.Items.Remove(strColName)
            End If
        Next
        lbTableColumns.Sorted = True
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim i As Integer = 0
        SaveData()

        Me.Close()
    End Sub

#Region "Functions"

    Private Function isValid() As Boolean

        isValid = True
        ' A table and at least one report column are both required; lookupData is left untouched
        ' when either is missing.
        If IsNothingOrEmptyString(cbTables.SelectedItem) Or lbReportColumns.Items.Count <= 0 Then
            isValid = False
            Exit Function
        Else
            lookupData.Table = cbTables.SelectedItem.ToString
            lookupData.Column1 = lbReportColumns.Items(0)

            ' Slots beyond the list length are blanked so that columns from an earlier, longer
            ' selection do not reach the report. With 3 columns, Column1 to Column3 are filled and
            ' Column4 to Column10 become "".
            If lbReportColumns.Items.Count() < 2 Then
                lookupData.Column2 = ""
            Else
                lookupData.Column2 = lbReportColumns.Items(1)
            End If

            If lbReportColumns.Items.Count() < 3 Then
                lookupData.Column3 = ""
            Else
                lookupData.Column3 = lbReportColumns.Items(2)
            End If

            If lbReportColumns.Items.Count() < 4 Then
                lookupData.Column4 = ""
            Else
                lookupData.Column4 = lbReportColumns.Items(3)
            End If

            If lbReportColumns.Items.Count() < 5 Then
                lookupData.Column5 = ""
            Else
                lookupData.Column5 = lbReportColumns.Items(4)
            End If

            If lbReportColumns.Items.Count() < 6 Then
                lookupData.Column6 = ""
            Else
                lookupData.Column6 = lbReportColumns.Items(5)
            End If

            If lbReportColumns.Items.Count() < 7 Then
                lookupData.Column7 = ""
            Else
                lookupData.Column7 = lbReportColumns.Items(6)
            End If

            If lbReportColumns.Items.Count() < 8 Then
                lookupData.Column8 = ""
            Else
                lookupData.Column8 = lbReportColumns.Items(7)
            End If

            If lbReportColumns.Items.Count() < 9 Then
                lookupData.Column9 = ""
            Else
                lookupData.Column9 = lbReportColumns.Items(8)
            End If

            ' Ten is the most the move handlers allow, so only an exact count of ten fills the
            ' last slot.
            If lbReportColumns.Items.Count() = 10 Then
                lookupData.Column10 = lbReportColumns.Items(9)
            Else
                lookupData.Column10 = ""
            End If

            isValid = True
        End If
    End Function

    Private Function ReadLookupDataFromXML() As LookupReportItem
        Dim _reader As XmlSerializer = New XmlSerializer(GetType(LookupReportItem))
        Dim _fileName As String
        Dim _lookupRptData As LookupReportItem = New LookupReportItem

        ' The file sits in the application's base folder, the same path that WriteLookupDataToFile
        ' writes to.
        _fileName = AppDomain.CurrentDomain.BaseDirectory & "LookupReportData.xml"

        Try
            If File.Exists(_fileName) Then
                ' The whole file is read into memory, so the file is not held open while it is
                ' deserialized.
                Dim ms As MemoryStream = New MemoryStream(File.ReadAllBytes(_fileName))
                Try
                    Try
                        ' A file that does not deserialize is ignored, and the empty
                        ' LookupReportItem created above is returned instead, so the form starts
                        ' with no saved choice.
                        _lookupRptData = DirectCast(_reader.Deserialize(ms), LookupReportItem)
                    Catch ex As Exception
                        ' Do Nothing
                    End Try
                Finally
                    ms.Close()
                End Try
            Else
                ' A missing file is logged and shown using the E00000003 message with the file
                ' name filled in, and the method still returns an empty item.
                ZALVALIXExceptionManager.LogAndShowError(String.Format(MsgReader.GetString("E00000003"), _fileName), String.Empty)
                Return _lookupRptData
            End If
        Catch ex As Exception
            ' Other errors, such as read failures, are reported with any {0} placeholder in the
            ' message replaced by the file name.
            ZALVALIXExceptionManager.LogAndShowError(ex.Message.Replace("{0}", _fileName), String.Empty)
        End Try
        Return _lookupRptData
    End Function

    Private Sub WriteLookupDataToFile(ByVal _lookupRptData As LookupReportItem)
        Dim _reader As XmlSerializer = New XmlSerializer(GetType(LookupReportItem))
        Dim _ms As MemoryStream = New MemoryStream()
        Dim _fileName As String
        Dim _textwriter As String

        ' The item is serialized into memory and then written out as text, overwriting any earlier
        ' file.
        _reader.Serialize(_ms, _lookupRptData)
        _textwriter = System.Text.Encoding.UTF8.GetString(_ms.ToArray())
        _ms.Close()

        _fileName = AppDomain.CurrentDomain.BaseDirectory & "LookupReportData.xml"
        File.WriteAllText(_fileName, _textwriter)
    End Sub

    Private Sub SaveData()
        ' Nothing is written without a table and at least one report column, so a previously saved
        ' file stays as it was. The current choice is saved, not the one last printed.
        If Not IsNothingOrEmptyString(cbTables.SelectedItem()) And lbReportColumns.Items.Count > 0 Then
                ' A fresh item is built, so slots above the current column count keep the defaults
                ' of LookupReportItem instead of being set to "" as isValid does.
                lookupData = New LookupReportItem
                lookupData.Table = cbTables.SelectedItem.ToString
                lookupData.Column1 = lbReportColumns.Items(0)

                If Not (lbReportColumns.Items.Count < 2) Then
                    lookupData.Column2 = lbReportColumns.Items(1)
                End If

                If Not (lbReportColumns.Items.Count < 3) Then
                    lookupData.Column3 = lbReportColumns.Items(2)
                End If

                If Not (lbReportColumns.Items.Count < 4) Then
                    lookupData.Column4 = lbReportColumns.Items(3)
                End If

                If Not (lbReportColumns.Items.Count < 5) Then
                    lookupData.Column5 = lbReportColumns.Items(4)
                End If

                If Not (lbReportColumns.Items.Count < 6) Then
                    lookupData.Column6 = lbReportColumns.Items(5)
                End If

                If Not (lbReportColumns.Items.Count < 7) Then
                    lookupData.Column7 = lbReportColumns.Items(6)
                End If

                If Not (lbReportColumns.Items.Count < 8) Then
                    lookupData.Column8 = lbReportColumns.Items(7)
                End If

                If Not (lbReportColumns.Items.Count < 9) Then
                    lookupData.Column9 = lbReportColumns.Items(8)
                End If

                If lbReportColumns.Items.Count = 10 Then
                    lookupData.Column10 = lbReportColumns.Items(9)
                End If

            WriteLookupDataToFile(lookupData)
        Else
            Exit Sub
        End If
    End Sub

    Private Sub UpdateControls()
        If lookupData Is Nothing Then
            Exit Sub
        Else
            ' Setting the table raises the combo box's change handler, which clears the report
            ' list and reloads the table columns; that is why the saved columns are added only
            ' after this line.
            cbTables.SelectedItem() = lookupData.Table
            If Not IsNothingOrEmptyString(lookupData.Column1) Then
                ' Each saved column is moved from the table list to the report list. Empty slots
                ' are skipped, so a save holding 3 columns restores 3 entries.
                lbReportColumns.Items.Add(lookupData.Column1)
                lbTableColumns.Items.Remove(lookupData.Column1)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column2) Then
                lbReportColumns.Items.Add(lookupData.Column2)
                lbTableColumns.Items.Remove(lookupData.Column2)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column3) Then
                lbReportColumns.Items.Add(lookupData.Column3)
                lbTableColumns.Items.Remove(lookupData.Column3)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column4) Then
                lbReportColumns.Items.Add(lookupData.Column4)
                lbTableColumns.Items.Remove(lookupData.Column4)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column5) Then
                lbReportColumns.Items.Add(lookupData.Column5)
                lbTableColumns.Items.Remove(lookupData.Column5)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column6) Then
                lbReportColumns.Items.Add(lookupData.Column6)
                lbTableColumns.Items.Remove(lookupData.Column6)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column7) Then
                lbReportColumns.Items.Add(lookupData.Column7)
                lbTableColumns.Items.Remove(lookupData.Column7)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column8) Then
                lbReportColumns.Items.Add(lookupData.Column8)
                lbTableColumns.Items.Remove(lookupData.Column8)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column9) Then
                lbReportColumns.Items.Add(lookupData.Column9)
                lbTableColumns.Items.Remove(lookupData.Column9)
            End If
            If Not IsNothingOrEmptyString(lookupData.Column10) Then
                lbReportColumns.Items.Add(lookupData.Column10)
                lbTableColumns.Items.Remove(lookupData.Column10)
            End If
        End If
    End Sub

    Private Sub RetrieveDataColumns()
        Dim _query As String
        Dim _adapter As SqlCeDataAdapter
        Dim _dataset As DataSet
        Dim row As DataRow
        Dim cntr As Byte
        ' One accumulator per column position, 0 to 29; each collects the trimmed text of that
        ' column across the sampled rows.
        Dim strColumns(29) As String

        Dim _connection As SqlCeConnection = New SqlCeConnection(strConnectionString)
        Try
            _connection.Open()

            ' The table name is bracket-quoted, with any ] doubled, so a name holding spaces or
            ' brackets stays a single identifier.
            _query = "SELECT * FROM [" & cbTables.SelectedItem.ToString.Trim.Replace("]", "]]") & "]"
            _adapter = New SqlCeDataAdapter(_query, _connection)
            _dataset = New DataSet
            _adapter.Fill(_dataset, "Temp")

            cntr = 0
            If _dataset.Tables(0).Rows.Count > 0 Then
                For Each row In _dataset.Tables(0).Rows
                    For i As Integer = 0 To 29
                        ' Columns are read by position. An accumulator starts as Nothing, and
                        ' concatenating with Nothing yields a string, so the Trim below works even
                        ' for the first row.
                        strColumns(i) = strColumns(i) & row(i).ToString.Trim
                    Next
                    cntr += 1
                    ' cntr counts rows read; after the 20th row it reaches 20 and the loop stops,
                    ' so only the first 20 rows decide which columns have data.
                    If cntr > 19 Then Exit For
                Next

                lbTableColumns.Items.Clear()
                For i As Integer = 0 To 29
                    If strColumns(i).Trim = "" Then
                        'Do Nothing
                    Else
                        ' Only positions with some non-blank text in the sample are offered, named
                        ' by position with two digits: index 0 becomes Column01 and index 9
                        ' becomes Column10.
                        lbTableColumns.Items.Add("Column" & (i + 1).ToString("0#"))
                    End If
                Next

                lbTableColumns.Refresh()
            Else
                lbTableColumns.Items.Clear()
                lbTableColumns.Refresh()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "COMSUITE Conversion Tool - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is closed whether the fill succeeded or failed, so a failed query
            ' does not leave the database file open.
            If _connection IsNot Nothing AndAlso _connection.State = ConnectionState.Open Then
                _connection.Close()
            End If
            _connection = Nothing
        End Try

    End Sub

#End Region

    Private Sub cbTables_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbTables.SelectedValueChanged
        ' Report columns belong to the previous table, so they are dropped before the new table's
        ' columns are loaded.
        If lbReportColumns.Items.Count > 0 Then
            lbReportColumns.Items.Clear()
            lbReportColumns.Refresh()
        End If
        ' A blank table name leaves the column list empty instead of running a query.
        If cbTables.SelectedItem.ToString.Trim <> "" Then
            RetrieveDataColumns()
        Else
            lbTableColumns.Items.Clear()
            lbTableColumns.Refresh()
        End If

    End Sub
End Class
