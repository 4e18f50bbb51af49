' Previews how a source file converts under a definition file and marks the conversion errors in a
' grid. On load, the DefinitionFile and SourceFile values are passed to
' UnstructuredFileConverter.Preview, and the returned table is bound to the grid. The error log it
' fills is parsed into line numbers and column headers. GetColumnNo maps each header to a grid
' column so the matching row and cell can be colored. The close button stays hidden until loading
' finishes or fails.
Imports ZALVALIX.MAGIC.UnstructuredFileConverter

Public Class frmMA5002
    Public lblConvertMessage As System.Windows.Forms.Label
    Private _unstructuredFileConverter As New UnstructuredFileConverter.UnstructuredFileConverter()

    Private _defniationfilename As String
    Private _sourcefilename As String
    Private _UserID As String

    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()

    End Sub

    Public Property DefinitionFile() As String
        Get
            Return _defniationfilename
        End Get
        Set(ByVal value As String)
            _defniationfilename = value
        End Set
    End Property

    Public Property SourceFile() As String
        Get
            Return _sourcefilename
        End Get
        Set(ByVal value As String)
            _sourcefilename = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the index of the first column whose header text equals colname, or 0 when none
    ''' matches.
    ''' </summary>
    Private Function GetColumnNo(ByVal colname As String) As Integer
        Dim colno As Integer = 0
        Dim cname As String = ""
        For i As Integer = 0 To OutputDataGirdView.Columns.Count - 1
            cname = OutputDataGirdView.Columns(i).HeaderText
            If cname = colname Then
                colno = i
                Exit For
            End If
        Next
        Return colno
    End Function

    Private Sub frmMA5002_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strerrorLog As String = ""
        Dim dsdatasource As New DataSet
        Dim dt As New DataTable
        Dim tmpstring() As String
        Dim vallist() As String

        Dim lineno As String = ""
        Dim colname As String = ""
        Dim colvalue As String = ""
        Dim strline As String = ""
        Dim posx As Integer = 0
        Dim indx As Integer = 0
        Dim colno As Integer = 0
        Dim errrowno As Integer = 0

        dsdatasource.Tables.Add(dt)
        ' An empty table is bound first so the grid has a source even if Preview throws.
        OutputDataGirdView.DataSource = dsdatasource.Tables(0)

        TotalRecordsTextBox.Text = ""
        ErrorRecordTextBox.Text = ""

        Try
            ' Hidden while the preview runs; every exit path below shows it again.
            btnClose.Visible = False

            dt = _unstructuredFileConverter.Preview(_defniationfilename, _sourcefilename, strerrorLog)
            OutputDataGirdView.DataSource = dt

            If dt.Rows.Count > 0 Then
                OutputDataGirdView.Columns(0).Width = 50
                OutputDataGirdView.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                OutputDataGirdView.Refresh()
            End If

            ' With sorting disabled, grid row positions keep matching the source line numbers used
            ' for highlighting below.
            For Each c As DataGridViewColumn In OutputDataGirdView.Columns
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            TotalRecordsTextBox.Text = CStr(dt.Rows.Count)

            If strerrorLog.Trim = "" Then
                ErrogLogTextBox.Text = ""
                ErrorRecordTextBox.Text = "0"
                OutputDataGirdView.Focus()
                lblConvertMessage.Visible = False
                btnClose.Visible = True
                Exit Sub
            End If

            ErrogLogTextBox.Text = strerrorLog

            tmpstring = Split(strerrorLog, vbLf)

            ' Pieces minus one assumes the log ends with a line feed: "a\nb\n" splits into three
            ' pieces and gives 2.
            ErrorRecordTextBox.Text = CStr(tmpstring.Length - 1)

            ' One slot per log piece, so indx, which only advances on pieces starting with "Line",
            ' stays in range.
            Dim datapos() As String = New String(tmpstring.Length - 1) {}

            If datapos.Length > 0 Then
                For j As Integer = 0 To datapos.Length - 1
                    datapos(j) = ""
                Next
            End If

            indx = -1
            For i As Integer = 0 To tmpstring.Length - 1
                strline = tmpstring(i)
                lineno = Mid(strline, 1, 4)
                If lineno = "Line" Then
                    lineno = ""
                    posx = 0
                    For x As Integer = 5 To strline.Length - 1
                        Dim xchar As String = CStr(strline(x))
                        If xchar = " " Then
                            lineno = lineno + ","
                            posx = x + 1
                            Exit For
                        End If
                        lineno = lineno + CStr(strline(x))
                    Next

                    posx = posx + 1
                    colname = Mid(strline, posx, 6)
                    posx = posx + 6
                    colvalue = ""
                    ' If the text after the number is not "Column", the entry ends in a comma and
                    ' its highlight falls to column 0.
                    If colname = "Column" Then

                        For k As Integer = posx + 1 To strline.Length - 1
                            Dim nxchar As String = CStr(strline(k))
                            If nxchar = "'" Then
                                Exit For
                            End If
                            colvalue = colvalue + CStr(strline(k))
                        Next
                    End If

                    indx = indx + 1
                    datapos(indx) = lineno + colvalue
                End If
            Next

            For j As Integer = 0 To datapos.Length - 1
                strline = datapos(j)
                ' Slots left empty by pieces not starting with "Line" are skipped.
                If strline.Trim <> "" Then
                    vallist = Split(strline, ",")
                    lineno = vallist(0)
                    ' Log line numbers count from 1, grid rows from 0.
                    errrowno = CInt(lineno) - 1
                    colname = vallist(1)
                    colno = GetColumnNo(colname)
                    ' A row number beyond the grid throws here and is ignored, so the remaining
                    ' entries are still highlighted.
                    Try

                        OutputDataGirdView.Rows(errrowno).DefaultCellStyle.BackColor = Color.LightCyan

                        OutputDataGirdView.Rows(errrowno).Cells(colno).Style.BackColor = Color.Lime
                    Catch ex As Exception

                    End Try
                End If
            Next
            OutputDataGirdView.Focus()
            lblConvertMessage.Visible = False
            btnClose.Visible = True
        Catch ex As System.Exception
            UnstructureFileConverterCommonFunc.ShowErrorMsg("Can't convert data.", ex.Message)
            lblConvertMessage.Visible = False
            btnClose.Visible = True
        End Try

    End Sub
End Class
