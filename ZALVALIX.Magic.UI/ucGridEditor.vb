' Shows a delimited text file or an Excel worksheet as a grid and lets the user mark identifier
' rows and the cell that becomes a column for an unstructured-file converter. ReadSourceFile loads
' the source into editDataTable, either by splitting text lines with the chosen delimiter and
' qualifier or by reading a sheet. FillDataIntoGrid then binds the table, and FirstLineChange
' moves the first row into or out of the column names. PaintIdentifier colors the matching rows
' and the chosen column cell, and the double-click handler reads those colors back to set the
' column's line offset. SetObjectPoint hands in the objects to edit, and CloseEdit writes the
' settings back to the converter, while flag fields keep event handlers quiet while controls are
' filled in code.
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.Common

Public Class ucGridEditor
    Private delimiterName As String
    Private ExcelConncetionString As String
    Private ExcelConncetion As OleDb.OleDbConnection
    Private ExcelCommand As OleDb.OleDbCommand
    Private delimiterCode As String
    Private textQualifierCode As String
    ''' <summary>
    ''' DoTextQualifier puts this character in place of a delimiter found inside a qualified field,
    ''' so the field is not split there.
    ''' </summary>
    Private textQualifierReplaceCode As String = "~"
    ''' <summary>
    ''' These two marking colors also act as state: the double-click handler decides whether a cell
    ''' is an identifier or column cell only by comparing its back color with these values.
    ''' </summary>
    Private columnColor As System.Drawing.Color = Color.Yellow
    Private identifierColor As System.Drawing.Color = Color.LightSteelBlue
    Private clearColor As System.Drawing.Color
    ''' <summary>
    ''' This is the one table shown in the grid; every loading and header step either changes this
    ''' instance or replaces it, and FillDataIntoGrid rebinds it.
    ''' </summary>
    Private editDataTable As DataTable = New DataTable
    ''' <summary>
    ''' True while ReadSourceFile sets combo values in code, so the delimiter, qualifier and sheet
    ''' handlers do not rebuild the table partway through.
    ''' </summary>
    Private isStillFillData As Boolean = False
    Private columnCellStyle As New DataGridViewCellStyle
    Private identifierCellStyle As New DataGridViewCellStyle
    Private ClearCellStyle As New DataGridViewCellStyle
    ''' <summary>
    ''' True once the first row has been moved into the column names. FirstLineChange puts that row
    ''' back only while this is True, and table rebuilds reset it because the new table still holds
    ''' its first line.
    ''' </summary>
    Private is_Remove_First_Line As Boolean = False
    ''' <summary>
    ''' Lets ReadSourceFile set the first-line check box without FirstLineChange running from its
    ''' CheckedChanged handler.
    ''' </summary>
    Private notNeedToCheck As Boolean = False
    ''' <summary>
    ''' Starts True, so pattern edits and PaintIdentifier do nothing until SetObjectPoint receives a
    ''' non-null identifier and clears it.
    ''' </summary>
    Private _stillFillData As Boolean = True
    ''' <summary>
    ''' The host is expected to assign its own tree through TreeView1, since
    ''' RefreshIdentifierColumnCollection works on that tree's root nodes.
    ''' </summary>
    Private ctl As New System.Windows.Forms.TreeView

#Region "User Control Event"

    Private Sub ucDelimiterWorkshop_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        columnCellStyle.BackColor = Color.Yellow
        identifierCellStyle.BackColor = Color.LightSteelBlue
        ClearCellStyle.BackColor = clearColor
        _parentForm = Me.ParentForm

        ' Cells count as unmarked when they carry this color; PaintIdentifier and CleanScreen
        ' paint with it and compare against it.
        clearColor = UnstructureFileConverterCommonFunc.EditorBackColor
    End Sub

    Private Sub NumericKeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PatternLineNoTextbox.KeyPress
        UnstructureFileConverterCommonFunc.NumericTextBox_Validate(sender, e, False, 10, 0, True)
    End Sub

    Private Sub PatternTextChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles PatternTextBox.TextChanged, PatternLineNoTextbox.TextChanged
        If _stillFillData = True Then Exit Sub
        PaintIdentifier()

        ' Any failure of the late-bound refresh call is ignored, so typing a pattern never raises
        ' an error from the host.
        Try
            _parentForm.RefreshPropertyBox()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub NumericOneValidate(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PatternLineNoTextbox.Validating
        UnstructureFileConverterCommonFunc.NumericTextBox_DefaultValue(sender, 0)
    End Sub

    ''' <summary>
    ''' Runs the full rebuild chain after the qualifier changes and then resets identifiers and
    ''' columns, because a new qualifier can change how many columns the split produces.
    ''' </summary>
    Private Sub TextQualifierChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextQualifierComboBox.TextChanged
        If isStillFillData Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()
        ' Only braced text such as "{'}" or "{|}" triggers a rebuild; empty text and a half-typed
        ' "{|" are ignored. Sender is read late-bound through its Text property.
        If sender.Text.ToString.IndexOf("{") = 0 And sender.Text.ToString.IndexOf("}") = sender.Text.ToString.Length - 1 Then
            BuildRawDataTable()

            FillDataIntoDataTable()
            DoingDelimiter()
            FillDataIntoGrid()
            ' The rebuilt table again holds the first source line as a data row, so the flag is
            ' cleared before FirstLineChange reapplies the check box.
            is_Remove_First_Line = False
            FirstLineChange()

            RefreshIdentifierColumnCollection()
        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub DelimiterTextChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelimiterComboBox.TextChanged
        If isStillFillData Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()
        ' Same braced-text check as the qualifier handler; the table is rebuilt with the new
        ' delimiter before the grid, the header row and the default collections are redone.
        If sender.Text.ToString.IndexOf("{") = 0 And sender.Text.ToString.IndexOf("}") = sender.Text.ToString.Length - 1 Then
            BuildRawDataTable()
            FillDataIntoDataTable()
            FillDataIntoGrid()
            is_Remove_First_Line = False
            FirstLineChange()

            RefreshIdentifierColumnCollection()
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' A new sheet replaces editDataTable, and the grid and header setting are redone, but unlike
    ''' the text handlers the identifier and column collections are kept.
    ''' </summary>
    Private Sub SheetNoChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SheetComboBox.SelectedIndexChanged
        If isStillFillData Then Exit Sub

        LoadDataFromSheet()

        FillDataIntoGrid()

        is_Remove_First_Line = False
        FirstLineChange()
    End Sub

    Private Sub IncludeFirstLineChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeFirstLineCheckBox.CheckedChanged
        Call FirstLineChange()
    End Sub

    ''' <summary>
    ''' Keeps the first source row and the column names in step with the check box: checked means
    ''' the first row is data, unchecked means it becomes the header. The table is edited in place
    ''' through a second reference to editDataTable, then rebound and repainted.
    ''' </summary>
    Private Sub FirstLineChange()
        Dim editWorkShopDataTable As DataTable
        Dim IsFirstLine As New Boolean
        IsFirstLine = True
        ' Returns before anything changes while ReadSourceFile sets the check box in code.
        If notNeedToCheck = True Then Exit Sub

        editWorkShopDataTable = editDataTable

        Select Case IncludeFirstLineCheckBox.Checked
            Case True
                If IsFirstLine = True Then
                    Dim dtr As DataRow, colname As String, colN As Integer, colNS As String
                    dtr = editWorkShopDataTable.NewRow()
                    For Each dc As DataColumn In editWorkShopDataTable.Columns
                        colname = dc.ColumnName
                        ' When the parsed prefix equals the number written by the unchecked case,
                        ' Replace strips "2 : " from "2 : Name" and leaves the original cell value
                        ' "Name".
                        colN = UnstructureFileConverterCommonFunc.IntegerParse(colname.Split(":")(0))
                        colNS = colN.ToString
                        Try
                            ' A failure while storing one value is ignored, and that cell of the
                            ' new row stays unset.
                            dtr(dc.Ordinal) = colname.Replace(colN.ToString + " : ", "")
                        Catch ex As Exception
                        End Try

                        dc.ColumnName = "Column No:" + (dc.Ordinal + 1).ToString
                    Next
                    ' The rebuilt row goes back on top only if an earlier unchecked pass removed
                    ' it; otherwise the first line is still in the table and would appear twice.
                    If is_Remove_First_Line = True Then
                        editWorkShopDataTable.Rows.InsertAt(dtr, 0)
                    End If
                End If
            Case False
                ' With no rows there is no header line to take, so the table is left as it is and
                ' nothing is rebound.
                If editWorkShopDataTable.Rows.Count = 0 Then Exit Sub
                For ii As Integer = 0 To editWorkShopDataTable.Columns.Count - 1
                    ' The 1-based position prefix keeps names unique, which DataTable requires,
                    ' even when header cells repeat: two "Total" cells in columns 3 and 5 become
                    ' "3 : Total" and "5 : Total". A DBNull cell leaves only the prefix.
                    editWorkShopDataTable.Columns(ii).ColumnName = CStr(ii + 1) & " : " & editWorkShopDataTable.Rows(0)(ii).ToString
                Next
                ' The header line leaves the data, and the flag tells a later checked pass that it
                ' may insert the line back.
                editWorkShopDataTable.Rows.RemoveAt(0)
                is_Remove_First_Line = True
        End Select
        ' Rebinding lets the grid pick up the renamed columns and the added or removed row. The
        ' repaint is needed because every row position moved by one.
        FillDataIntoGrid()
        PaintIdentifier()
        editWorkShopDataTable = Nothing
    End Sub

    ''' <summary>
    ''' Only row default colors are set here; a cell with its own Style.BackColor, as
    ''' PaintIdentifier sets, keeps that color because cell styles take precedence over the row
    ''' default.
    ''' </summary>
    Private Sub CleanScreen()
        With EditWorkShopGirdView
            For i As Integer = 0 To .Rows.Count - 1
                .Rows(i).DefaultCellStyle.BackColor = clearColor
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rows whose value in the chosen column passes CheckCorrectLine get the identifier color, and
    ''' the cell ColLineNo rows below each match in the selected column gets the column color. The
    ''' text boxes are also copied into identifier here, so the pattern is stored as it is typed.
    ''' </summary>
    Public Sub PaintIdentifier()
        With EditWorkShopGirdView
            If _stillFillData = True Then Exit Sub

            Dim columnNo As Integer
            ' The number box holds a 1-based grid column index, which is also saved as LineOffset;
            ' zero or less means no column is tested and every row is treated as an identifier
            ' row.
            columnNo = UnstructureFileConverterCommonFunc.IntegerParse(PatternLineNoTextbox.Text)
            identifier.IDString = PatternTextBox.Text
            identifier.LineOffset = columnNo
            Dim sourcePattern As String
            sourcePattern = PatternTextBox.Text
            Dim dcv As String

            ' Every cell is cleared first, so marks from the previous pattern or column never
            ' linger.
            Try
                'Remove identifier color
                For i As Integer = 0 To .Rows.Count - 1
                    For j As Integer = 0 To .ColumnCount - 1
                        .Rows(i).Cells(j).Style.BackColor = clearColor
                    Next
                Next
                ' Rows are walked from the top down, so a column cell painted below an earlier
                ' match is kept by the columnColor checks when its own row is reached later.
                For i As Integer = 0 To .Rows.Count - 1
                    If columnNo > 0 Then
                        ' A column number past the last grid column, or a DBNull cell from a short
                        ' line, is tested as empty text instead of raising an error.
                        If columnNo > .ColumnCount OrElse .Rows(i).Cells(columnNo - 1).Value Is DBNull.Value Then
                            dcv = ""
                        Else
                            dcv = CStr(.Rows(i).Cells(columnNo - 1).Value)
                        End If

                        If UnstructureFileConverterCommonFunc.CheckCorrectLine(dcv, sourcePattern, i) Then
                            .Rows(i).DefaultCellStyle.BackColor = identifierColor
                            If column IsNot Nothing Then
                                For j As Integer = 0 To .ColumnCount - 1
                                    ' Row i + ColLineNo can pass the last row, so that row is
                                    ' painted only when it exists.
                                    If i + column.ColLineNo < .Rows.Count Then .Rows(i + column.ColLineNo).Cells(j).Style.BackColor = clearColor

                                    ' For example, a match on row 4 with ColNo 3 and ColLineNo 2
                                    ' paints row 4 in the identifier color, clears row 6 and makes
                                    ' cell index 2 of row 6 yellow. With ColLineNo 0 the column
                                    ' cell is on row 4 itself and ends up yellow.
                                    If column.ColNo - 1 = j Then
                                        If .Rows(i).Cells(j).Style.BackColor <> columnColor Then
                                            .Rows(i).Cells(j).Style.BackColor = identifierColor
                                        End If

                                        If i + column.ColLineNo < .Rows.Count Then .Rows(i + column.ColLineNo).Cells(j).Style.BackColor = columnColor
                                    Else
                                        If .Rows(i).Cells(j).Style.BackColor <> columnColor Then
                                            .Rows(i).Cells(j).Style.BackColor = identifierColor
                                        End If
                                    End If
                                Next
                            Else
                                For j As Integer = 0 To .ColumnCount - 1
                                    .Rows(i).Cells(j).Style.BackColor = identifierColor
                                Next
                            End If
                        Else
                            ' A row that does not match keeps any yellow cell placed by a match
                            ' above it and clears its other cells.
                            For j As Integer = 0 To .ColumnCount - 1
                                If .Rows(i).Cells(j).Style.BackColor <> columnColor Then
                                    .Rows(i).Cells(j).Style.BackColor = clearColor
                                End If
                            Next
                        End If
                    Else
                        ' With no column number every row is an identifier row, and the selected
                        ' column, if any, turns yellow down its whole length.
                        For j As Integer = 0 To .ColumnCount - 1
                            If column IsNot Nothing Then
                                If column.ColNo - 1 = j Then
                                    .Rows(i).Cells(j).Style.BackColor = columnColor
                                Else
                                    .Rows(i).Cells(j).Style.BackColor = identifierColor
                                End If
                            Else
                                .Rows(i).Cells(j).Style.BackColor = identifierColor
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
            End Try
        End With

        ' Clearing the selection keeps the selection highlight from covering the new colors.
        EditWorkShopGirdView.ClearSelection()
    End Sub

#End Region

#Region "Source File Loading"

    ''' <summary>
    ''' Fills the sheet combo from the workbook and selects the first sheet; ReadSourceFile raises
    ''' isStillFillData first, so that selection does not load a sheet. Returns False on any error,
    ''' including a missing or unreadable file.
    ''' </summary>
    Public Function DoingLoadingSheetCombo() As Boolean
        Dim dt As New DataTable
        Dim bReturn As Boolean = False

        Try
            dt = GetWorksheetNames(Me.unstructuredFileConverter.SourceFile)

            Me.SheetComboBox.Items.Clear()
            For Each dr As DataRow In dt.Rows
                Me.SheetComboBox.Items.Add(dr(0))
            Next
            If SheetComboBox.Items.Count > 0 Then SheetComboBox.SelectedIndex = 0

            bReturn = True
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            bReturn = False
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Opens the workbook through OLE DB and lists its worksheet names with the quoting and the
    ''' trailing "$" removed. A missing file, or a workbook that no provider can open, raises
    ''' MagicException; errors while reading the schema are rethrown with the method name in the
    ''' message.
    ''' </summary>
    Public Function GetWorksheetNames(ByVal excelFile As String) As System.Data.DataTable
        Dim wbConnection As OleDb.OleDbConnection
        Dim dtDemo As DataTable
        Dim drDemo As DataRow
        Dim drWorksheet As DataRow
        Dim dtWorksheetName As DataTable
        Dim reqDataType() As String

        ' The restrictions are catalog, schema, table name and table type; only the type is fixed,
        ' to TABLE.
        reqDataType = New String() {Nothing, Nothing, Nothing, "TABLE"}
        dtWorksheetName = New DataTable
        dtWorksheetName.Columns.Add("WorksheetName")

        If IO.File.Exists(excelFile) = False Then
            Throw New MagicException(String.Format("Excel File '{0}' doesnot exists. Please check the file path.", excelFile))
        End If

        Try
            ' Files ending in .xlsx, in any case, use the ACE 12.0 provider and all others use Jet
            ' 4.0 with Excel 8.0. HDR=No keeps the first sheet row as data, and IMEX=1 on the Jet
            ' string reads mixed-type columns as text.
            wbConnection = New OleDb.OleDbConnection(IIf(excelFile.EndsWith(".xlsx", StringComparison.InvariantCultureIgnoreCase),
                                                           String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended properties=""Excel 12.0 Xml;HDR=No""" _
                                                                         , excelFile) _
                                                           , String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";" _
                                                                          , excelFile)))


            wbConnection.Open()
        Catch oleEx As OleDb.OleDbException
            ' If the first provider cannot open the file, the ACE 16.0 provider is tried before
            ' giving up.
            Try
                wbConnection = New OleDb.OleDbConnection(String.Format("Provider=Microsoft.ACE.OLEDB.16.0;Data Source={0};Extended properties=""Excel 16.0 Xml;HDR=No""" _
                                                              , excelFile))


                wbConnection.Open()
            Catch subOleEx As OleDb.OleDbException
                Throw New MagicException("Invalid excel format(OLEDB version) or the excel file is password-protected!")
            End Try
        End Try

        Try
            dtDemo = wbConnection.GetSchema("Tables", reqDataType)
            dtWorksheetName.Rows.Clear()

            For Each drDemo In dtDemo.Rows
                ' Only names that end in "$" once their quotes are removed are listed; all others
                ' are skipped.
                If drDemo("TABLE_NAME").ToString().Replace("'", "").EndsWith("$") = False Then
                    Continue For
                End If
                drWorksheet = dtWorksheetName.NewRow
                ' For example, "'Bob''s Data$'" loses its outer quotes, its doubled quote becomes
                ' one and its trailing "$" is cut, giving "Bob's Data"; "Sheet1$" becomes
                ' "Sheet1".
                If drDemo("TABLE_NAME").ToString.StartsWith("'") Then drDemo("TABLE_NAME") = drDemo("TABLE_NAME").ToString.Remove(0, 1)
                If drDemo("TABLE_NAME").ToString.EndsWith("'") Then drDemo("TABLE_NAME") = drDemo("TABLE_NAME").ToString.Remove(drDemo("TABLE_NAME").ToString.Length - 1, 1)
                drDemo("TABLE_NAME") = drDemo("TABLE_NAME").ToString.Replace("''", "'")
                drDemo("TABLE_NAME") = drDemo("TABLE_NAME").ToString.Remove(drDemo("TABLE_NAME").ToString.Length - 1, 1)
                drWorksheet.Item("WorksheetName") = drDemo("TABLE_NAME")
                dtWorksheetName.Rows.Add(drWorksheet)
            Next
        Catch ex As Exception
            Throw New Exception(String.Format("Error on getting Worksheet Names(GetWorksheetNames) : {0}" _
                                                    , ex.Message.ToString))
        Finally
            ' The connection is closed whether or not the schema read succeeded.
            If wbConnection.State = ConnectionState.Open Then wbConnection.Close()
            wbConnection = Nothing
        End Try

        Return dtWorksheetName

    End Function

    ''' <summary>
    ''' Replaces editDataTable with the rows of the sheet named in the combo. On any error the table
    ''' becomes empty, so the grid shows nothing instead of the previous sheet. Callers ignore the
    ''' result.
    ''' </summary>
    Private Function LoadDataFromSheet()
        Dim bReturn As Boolean = False

        Try
            Me.editDataTable = ZALVALIX.MAGIC.Common.ExcelReaderInterop.ExcelOpenSpreadsheets(Me.unstructuredFileConverter.SourceFile,
                                                                              Me.SheetComboBox.Text, False)
        Catch ex As Exception
            bReturn = False
            Me.editDataTable = New DataTable
        Finally
            If ExcelConncetion IsNot Nothing AndAlso ExcelConncetion.State = ConnectionState.Open Then ExcelConncetion.Close()
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Loads the source according to the converter's file type and restores the saved delimiter,
    ''' qualifier or sheet and the first-line setting. Returns False when a text file cannot be read
    ''' or the sheet list fails, before anything is bound.
    ''' </summary>
    Public Function ReadSourceFile() As Boolean
        Me.Cursor = Cursors.WaitCursor

        ' Type "D" shows the delimiter and qualifier controls and type "E" shows the sheet
        ' controls; any other type hides both and loads nothing new before the grid is rebound.
        Me.DelimiterLabel.Visible = (Me.unstructuredFileConverter.SourceFileType = "D")
        Me.DelimiterComboBox.Visible = (Me.unstructuredFileConverter.SourceFileType = "D")
        Me.TextQualifierLabel.Visible = (Me.unstructuredFileConverter.SourceFileType = "D")
        Me.TextQualifierComboBox.Visible = (Me.unstructuredFileConverter.SourceFileType = "D")

        Me.SheetLabel.Visible = (Me.unstructuredFileConverter.SourceFileType = "E")
        Me.SheetComboBox.Visible = (Me.unstructuredFileConverter.SourceFileType = "E")

        Me.Refresh()

        Select Case Me.unstructuredFileConverter.SourceFileType
            Case "E"
                ' build worksheet combo
                isStillFillData = True
                If DoingLoadingSheetCombo() = False Then Exit Function

                ' For Excel sources the converter's Delimiter property holds the sheet name, which
                ' is how CloseEdit stores it.
                If Me.unstructuredFileConverter.Delimiter IsNot Nothing Then
                    SheetComboBox.Text = Me.unstructuredFileConverter.Delimiter
                End If
                Me.LoadDataFromSheet()
                isStillFillData = False

            Case "D"
                isStillFillData = True
                If Me.unstructuredFileConverter.Delimiter Is Nothing Then
                    ' Without saved values the delimiter combo starts at index 1 and the qualifier
                    ' at index 0. The raised flag keeps these changes from rebuilding the table
                    ' before the file text is loaded.
                    DelimiterComboBox.SelectedIndex = 1
                Else
                    DelimiterComboBox.Text = Me.unstructuredFileConverter.Delimiter
                End If
                If Me.unstructuredFileConverter.TextQualifier Is Nothing Then
                    TextQualifierComboBox.SelectedIndex = 0
                Else
                    TextQualifierComboBox.Text = Me.unstructuredFileConverter.TextQualifier
                End If
                isStillFillData = False

                Try
                    Dim fileEncoding As System.Text.Encoding = HelperModule.GetFileEncoding(Me.unstructuredFileConverter.SourceFile)
                    Using sr As New IO.StreamReader(Me.unstructuredFileConverter.SourceFile, fileEncoding)
                        ' Each CR CR LF sequence is reduced to a single CR before display, so "a"
                        ' CR CR LF "b" becomes "a" CR "b".
                        RawTextRickTextBox.Text = sr.ReadToEnd.Replace(vbCr & vbCrLf, vbCr)
                    End Using
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    Return False
                End Try
                Call BuildRawDataTable()

                Call FillDataIntoDataTable()

        End Select

        Call FillDataIntoGrid()

        ' The check box is set while notNeedToCheck is raised, so its handler does nothing;
        ' FirstLineChange then runs once, explicitly, after the grid is bound.
        notNeedToCheck = True
        IncludeFirstLineCheckBox.Checked = (Me.unstructuredFileConverter.ImportFirstLine = "Y")
        notNeedToCheck = False

        Call FirstLineChange()

        Me.Cursor = Cursors.Default

        Return True

    End Function

    ''' <summary>
    ''' Passes the objects already held back through SetObjectPoint, which reloads the pattern boxes
    ''' and repaints the grid.
    ''' </summary>
    Public Sub RefreshPaintScreen()
        SetObjectPoint(Me.identifier, _
                                                               Me.column, _
                                                               Me.identifierCollection, _
                                                               Me.columnCollection, _
                                                       Me.unstructuredFileConverter)
    End Sub

    ''' <summary>
    ''' Maps the delimiter combo text to a code, then rebuilds and refills the table with it. Empty
    ''' source text, text without both braces, and "{}" (whose braces strip to an empty code) leave
    ''' the table as it is.
    ''' </summary>
    Public Sub DoingDelimiter()
        If Me.RawTextRickTextBox.Lines.Length = 0 Then Exit Sub
        delimiterName = Me.DelimiterComboBox.Text
        Select Case delimiterName
            Case "{space}" : delimiterCode = " "
            Case "{tab}" : delimiterCode = vbTab
            Case "{new line}" : delimiterCode = vbCrLf
            Case "{,}" : delimiterCode = ","
            Case Else
                If Not delimiterName.IndexOf("{") = -1 And Not delimiterName.IndexOf("}") = -1 Then
                    delimiterCode = delimiterName.Replace("{", "").Replace("}", "")
                Else
                    Exit Sub
                End If
        End Select

        If delimiterCode = "" Then Exit Sub
        Call BuildRawDataTable()

        Call FillDataIntoDataTable()
    End Sub

    ''' <summary>
    ''' The column count comes from the fields of the first line in RawTextRickTextBox. With no
    ''' lines the table is left empty.
    ''' </summary>
    Public Sub BuildRawDataTable()
        ' Both columns and rows are dropped, so the table is rebuilt from nothing instead of being
        ' merged with the previous split.
        editDataTable.Columns.Clear()
        editDataTable.Rows.Clear()

        If RawTextRickTextBox.Lines.Length = 0 Then Exit Sub
        Dim firstRowString As String
        firstRowString = RawTextRickTextBox.Lines(0)
        ' Both codes are first refreshed from the combos; if a combo lacks braces, the previous
        ' code stays in use.
        GetDelimiterCode()
        GetTextQualifierCode()
        Dim rowValues() As String = unstructuredFileConverter.SplitString(firstRowString, delimiterCode, textQualifierCode, True)

        ' One column is added for each value SplitString returns for the first line. They are
        ' named "0", "1" and so on, and FillDataIntoDataTable later adds more and renames them
        ' all.
        For i As Integer = 0 To rowValues.Length - 1
            editDataTable.Columns.Add(CStr(i))
        Next
    End Sub

    ''' <summary>
    ''' Turns the delimiter combo text into the delimiter string. Named tokens map to their
    ''' characters, "{}" maps to a backquote, and other braced text loses its braces, so "{;}" gives
    ''' ";" and "{ab}" gives "ab". Returns False and keeps the previous code when either brace is
    ''' missing.
    ''' </summary>
    Public Function GetDelimiterCode() As Boolean
        Select Case DelimiterComboBox.Text
            Case "{space}"
                delimiterCode = " "
            Case "{tab}"
                delimiterCode = vbTab
            Case "{new line}"
                delimiterCode = vbCrLf
            Case "{,}"
                delimiterCode = ","
            Case "{}"
                delimiterCode = "`"
            Case Else
                If DelimiterComboBox.Text.IndexOf("{") > -1 And DelimiterComboBox.Text.IndexOf("}") > -1 Then
                    delimiterCode = DelimiterComboBox.Text.Replace("{", "").Replace("}", "")
                Else
                    Return False
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Works the same way for the qualifier: "{none}" gives an empty code, and other braced text
    ''' loses its braces. Returns False and keeps the previous code when either brace is missing.
    ''' </summary>
    Public Function GetTextQualifierCode() As Boolean
        Select Case TextQualifierComboBox.Text
            Case "{""}" : textQualifierCode = """"
            Case "{'}" : textQualifierCode = "'"
            Case "{none}" : textQualifierCode = ""
            Case Else
                If Not TextQualifierComboBox.Text.IndexOf("{") = -1 And Not TextQualifierComboBox.Text.IndexOf("}") = -1 Then
                    textQualifierCode = TextQualifierComboBox.Text.Replace("{", "").Replace("}", "")
                Else
                    Return False
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Rewrites the text in place so that delimiters inside qualified fields become the replace
    ''' character and the qualifiers are dropped. Leaves the text unchanged if either combo lacks
    ''' braces.
    ''' </summary>
    Public Sub DoTextQualifier(ByRef sourceParamenter As String)

        If Not GetDelimiterCode() Then Exit Sub

        If Not GetTextQualifierCode() Then Exit Sub

        ' Only the first character of the qualifier is used for the split, and the quoted content
        ' lands at the odd indexes. With "," and a double quote, a,"b,c",d splits into a, then b,c
        ' then ,d and becomes a,b~c,d.
        Dim suurceArray() As String = sourceParamenter.Split(CChar(textQualifierCode))
        For i As Integer = 1 To suurceArray.Length - 1 Step 2
            sourceParamenter = sourceParamenter.Replace(textQualifierCode & suurceArray(i) & textQualifierCode, suurceArray(i).Replace(delimiterCode, textQualifierReplaceCode))
        Next
    End Sub

    ''' <summary>
    ''' Splits each line of the rich text box into one table row, keeping the existing columns.
    ''' </summary>
    Public Sub FillDataIntoDataTable()

        GetDelimiterCode()
        GetTextQualifierCode()

        Dim sourceArray() As String = RawTextRickTextBox.Lines
        Dim sourceLine As String
        editDataTable.Rows.Clear()

        For i As Integer = 0 To sourceArray.Length - 1
            ' At most 2000 lines, indexes 0 to 1999, are loaded.
            If i = 2000 Then Exit For

            sourceLine = sourceArray(i)
            editDataTable.Rows.Add()
            Dim rowIndex As Integer = editDataTable.Rows.Count - 1
            Dim rowArray() As String = unstructuredFileConverter.SplitString(sourceLine, delimiterCode, textQualifierCode, True)

            For j As Integer = 0 To rowArray.Length - 1
                With editDataTable
                    Try
                        ' A column is added as soon as j reaches the current count, so a
                        ' five-field line after a three-field first line adds two columns. Shorter
                        ' lines leave their remaining cells DBNull, which PaintIdentifier reads as
                        ' empty text.
                        If j = editDataTable.Columns.Count Then editDataTable.Columns.Add()

                        .Rows(rowIndex)(j) = rowArray(j)
                    Catch ex As Exception
                    End Try
                End With
            Next
        Next
        ' All columns get "Column No:n" names here; FirstLineChange swaps these for header text
        ' when the first line is excluded.
        For j As Integer = 0 To editDataTable.Columns.Count - 1
            editDataTable.Columns(j).ColumnName = "Column No:" & (j + 1).ToString
        Next
    End Sub

    Public Sub FillDataIntoGrid()
        ' The same table comes back with other columns after a delimiter change; the grid makes its
        ' columns again only when the source is cleared first (Mono keeps the old ones otherwise).
        EditWorkShopGirdView.DataSource = Nothing
        EditWorkShopGirdView.DataSource = editDataTable

        ' Rows default to a grey background; cells painted by PaintIdentifier override it through
        ' their own styles.
        EditWorkShopGirdView.RowsDefaultCellStyle.BackColor = Color.Gainsboro

        ' disable sorting
        For Each gvColumn As DataGridViewColumn In EditWorkShopGirdView.Columns
            ' Painting and the double-click line count both treat grid row positions as source
            ' line positions, so sorting is turned off to keep rows in file order.
            gvColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

#End Region

#Region "Identifier and Column Collection Object"

    ''' <summary>
    ''' Stores the objects to edit. When an identifier is given, it also loads the pattern and
    ''' column number into the text boxes and repaints; a null identifier only stores the
    ''' references.
    ''' </summary>
    Public Sub SetObjectPoint(ByVal identifierParameter As ZALVALIX.MAGIC.UnstructuredFileConverter.Identifier, _
                              ByVal columnParameter As ZALVALIX.MAGIC.UnstructuredFileConverter.Column, _
                              ByVal identiferCollectionParameter As ZALVALIX.MAGIC.UnstructuredFileConverter.IdentifierCollection, _
                              ByVal columnCollectionParameter As ZALVALIX.MAGIC.UnstructuredFileConverter.ColumnCollection, _
                              ByVal unstructuredFileConverterParameter As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter)

        identifier = identifierParameter
        column = columnParameter
        identifierCollection = identiferCollectionParameter
        columnCollection = columnCollectionParameter
        unstructuredFileConverter = unstructuredFileConverterParameter

        If identifier Is Nothing Then Exit Sub

        ' The flag stays raised while the text boxes are set, so PatternTextChange neither
        ' repaints nor refreshes the host midway; clearing it afterwards also allows painting for
        ' the first time.
        Me._stillFillData = True
        PatternTextBox.Text = identifier.IDString
        PatternLineNoTextbox.Text = identifier.LineOffset
        Me._stillFillData = False

        PaintIdentifier()

        ' The pattern can be edited only when no column is selected and the identifier already has
        ' an ID number; choosing a column locks the identifier fields.
        PatternTextBox.Enabled = ((columnParameter Is Nothing) And (identifier.IDNo IsNot Nothing))
        PatternLineNoTextbox.Enabled = ((columnParameter Is Nothing) And (identifier.IDNo IsNot Nothing))

    End Sub

    ''' <summary>
    ''' Copies the pattern boxes and source settings back into the converter objects. For Excel
    ''' sources the sheet name goes into Delimiter, mirroring how ReadSourceFile reads it, and
    ''' ImportFirstLine becomes "Y" or "N".
    ''' </summary>
    Public Sub CloseEdit()
        identifier.IDString = PatternTextBox.Text
        identifier.LineOffset = PatternLineNoTextbox.Text

        Select Case Me.unstructuredFileConverter.SourceFileType
            Case "D"
                unstructuredFileConverter.Delimiter = DelimiterComboBox.Text
                unstructuredFileConverter.TextQualifier = TextQualifierComboBox.Text
            Case "E"
                unstructuredFileConverter.Delimiter = SheetComboBox.Text
        End Select

        unstructuredFileConverter.ImportFirstLine = IIf(IncludeFirstLineCheckBox.Checked, "Y", "N")
    End Sub

    ''' <summary>
    ''' RefreshIdentifierColumnCollection clears root nodes 0 and 1 and looks up IdentifiersRootNode
    ''' and ColumnsRootNode by key, so the supplied tree must contain them.
    ''' </summary>
    Public Property TreeView1() As System.Windows.Forms.TreeView
        Get
            Return ctl
        End Get
        Set(ByVal value As System.Windows.Forms.TreeView)
            ctl = value
        End Set
    End Property

    ''' <summary>
    ''' Adds a new default identifier with an empty pattern and LineOffset "1" and makes it current.
    ''' It then creates one text column per grid column linked to that identifier, so three grid
    ''' columns give Column1 to Column3 with ColNo 1 to 3. Existing entries are kept.
    ''' </summary>
    Public Sub AutoCreateNew()
        Dim bIdentifier As New ZALVALIX.MAGIC.UnstructuredFileConverter.Identifier
        bIdentifier.IDString = ""
        bIdentifier.LineOffset = "1"
        bIdentifier.IDType = "D"
        ' The host form supplies the next ID through a late-bound call.
        bIdentifier.IDNo = _parentForm.GetNewIDNo("ID", "Identifier")
        identifierCollection.Add(bIdentifier)

        identifier = bIdentifier


        For j As Integer = 0 To EditWorkShopGirdView.ColumnCount - 1
            Dim bColumn As New ZALVALIX.MAGIC.UnstructuredFileConverter.Column
            With bColumn
                .ColName = "Column" & (j + 1).ToString
                .ColNo = (j + 1)
                .ColDataType = "T"
                .DataFormat = "Trim"
                .Repeat = "0"
                .ColLineNo = "0"
                .IDNo = identifier.IDNo
            End With
            columnCollection.Add(bColumn)
        Next  'add for each column, create a column
    End Sub

    ''' <summary>
    ''' Replaces both collections with a single default identifier and one column per grid column,
    ''' then rebuilds the child nodes of the tree.
    ''' </summary>
    Public Sub RefreshIdentifierColumnCollection()
        identifierCollection.Clear()
        columnCollection.Clear()
        TreeView1.Nodes(0).Nodes.Clear()
        TreeView1.Nodes(1).Nodes.Clear()

        Dim bIdentifier As New ZALVALIX.MAGIC.UnstructuredFileConverter.Identifier
        bIdentifier.IDString = ""
        bIdentifier.LineOffset = "1"
        bIdentifier.IDType = "D"
        bIdentifier.IDNo = _parentForm.GetNewIDNo("ID", "Identifier")
        identifierCollection.Add(bIdentifier)

        identifier = bIdentifier


        For j As Integer = 0 To EditWorkShopGirdView.ColumnCount - 1
            Dim bColumn As New ZALVALIX.MAGIC.UnstructuredFileConverter.Column
            With bColumn
                .ColName = "Column" & (j + 1).ToString
                .ColNo = (j + 1)
                .ColDataType = "T"
                .DataFormat = "Trim"
                .Repeat = "0"
                .ColLineNo = "0"
                .IDNo = identifier.IDNo
            End With
            columnCollection.Add(bColumn)
        Next  'add for each column, create a column

        Dim treeNode As System.Windows.Forms.TreeNode = _
         TreeView1.Nodes("IdentifiersRootNode")
        Dim identiferNewNode As System.Windows.Forms.TreeNode
        ' The tree is filled from the converter's own collections, not from the fields cleared
        ' above, so it shows the new defaults only when SetObjectPoint was given the converter's
        ' collections.
        For Each bidentifier1 As ZALVALIX.MAGIC.UnstructuredFileConverter.Identifier In unstructuredFileConverter.IdentifierCollection
            identiferNewNode = treeNode.Nodes.Add(BuildTreeNodeString("Identifier", bidentifier1))
        Next

        Dim treeNode1 As System.Windows.Forms.TreeNode = _
         TreeView1.Nodes("ColumnsRootNode")

        Dim identiferNewNode1 As System.Windows.Forms.TreeNode
        For Each bColumn1 As ZALVALIX.MAGIC.UnstructuredFileConverter.Column In unstructuredFileConverter.ColumnCollection
            identiferNewNode1 = treeNode1.Nodes.Add(BuildTreeNodeString("Column", bColumn1))
        Next
    End Sub

    ''' <summary>
    ''' Builds a tree label from the name, "||" and a bracketed summary. An identifier ID1 with
    ''' pattern "Total" gives "ID1 || [ Total , " followed by its type name and " ]". Any other node
    ''' type gives an empty string.
    ''' </summary>
    Private Function BuildTreeNodeString(ByVal nodeTypeParameter As String, ByVal nodeObject As Object, _
                                         Optional ByVal newNameParameter As String = "") As String
        Dim bString As String, nodeName As String
        bString = ""
        nodeName = ""
        Dim separateString As String = "||"
        Select Case nodeTypeParameter
            Case "Identifier"
                Dim bIdentifier As Identifier = CType(nodeObject, Identifier)
                nodeName = IIf(newNameParameter = "", bIdentifier.IDNo, newNameParameter)
                bString = bIdentifier.IDNo + " " + separateString + " [ " + bIdentifier.IDString.Trim + " , " + GetIdentifierTypeName(bIdentifier.IDType) + " ]"
            Case "Column"
                Dim bColumn As Column = CType(nodeObject, Column)
                nodeName = IIf(newNameParameter = "", bColumn.ColName, newNameParameter)
                bString = bColumn.ColName + " " + separateString + " [ " + bColumn.IDNo + " , " _
                + GetColumnDataTypeName(bColumn.ColDataType) + " ] "
        End Select

        Return bString
    End Function

#End Region

    ''' <summary>
    ''' ReadSourceFile, CloseEdit and the table builders all read this converter, so it must be set
    ''' before they run.
    ''' </summary>
    Property unstructuredFileConverter As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter
    Property sourceFilePath As String
    ''' <summary>
    ''' column and identifier start as new empty objects; setting column to Nothing turns off column
    ''' painting and makes double-clicks do nothing.
    ''' </summary>
    Property column As Column = New Column
    Property identifier As Identifier = New Identifier
    Property identifierCollection As IdentifierCollection = New IdentifierCollection
    Property columnCollection As ColumnCollection = New ColumnCollection
    ''' <summary>
    ''' Kept as Object, so RefreshPropertyBox and GetNewIDNo bind late at run time.
    ''' </summary>
    Private _parentForm As Object

    ''' <summary>
    ''' Double-clicking a cell sets the column's ColNo to that grid column. ColLineNo becomes how
    ''' many rows the cell lies below the nearest identifier or column cell above it in that column,
    ''' or 0 when the clicked cell is itself marked.
    ''' </summary>
    Private Sub EditWorkShopGirdView_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles EditWorkShopGirdView.CellDoubleClick
        Try
            If column Is Nothing Then Exit Sub

            column.ColNo = e.ColumnIndex + 1

            Dim bCell As DataGridViewCell = EditWorkShopGirdView.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If bCell.Style.BackColor <> identifierColor And bCell.Style.BackColor <> columnColor Then
                Dim rowIdentifier As Integer = (e.RowIndex - 1)
                Dim addLine As Integer = 1
                If rowIdentifier >= 0 Then
                    Dim nCell = EditWorkShopGirdView.Rows(rowIdentifier).Cells(e.ColumnIndex)
                    ' For example, with row 4 marked, a double-click on row 7 checks rows 6, 5 and
                    ' 4 and stops with addLine 3. If nothing above is marked, the walk runs past
                    ' row 0 and the count equals the clicked row index plus one.
                    Do Until (nCell.Style.BackColor = identifierColor) Or (nCell.Style.BackColor = columnColor) Or (rowIdentifier < 0)
                        addLine += 1
                        rowIdentifier -= 1
                        If rowIdentifier >= 0 Then nCell = EditWorkShopGirdView.Rows(rowIdentifier).Cells(e.ColumnIndex)
                    Loop
                End If

                column.ColLineNo = addLine
            Else
                column.ColLineNo = 0
            End If

            ' After the host refreshes its property display, SetObjectPoint repaints so the chosen
            ' cell shows the column color. Errors, including a double-click on a header cell, are
            ' ignored.
            _parentForm.RefreshPropertyBox()
            SetObjectPoint(identifier,
                           column,
                           identifierCollection,
                           columnCollection,
                           Me.unstructuredFileConverter)
        Catch ex As Exception
        End Try
    End Sub

End Class
