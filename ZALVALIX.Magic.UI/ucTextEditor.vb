' Shows a loaded source file in a rich-text view where the user marks identifier lines and column
' ranges by clicking and dragging, with a line-number gutter and a character ruler beside it.
' ReadSourceFile loads and trims the text, and SetObjectPoint hands in the current identifier,
' column and identifier collection. Any change to the pattern box runs RefreshPaintScreen, which
' pads the pattern, recolors the visible lines and renumbers the gutter. All coloring is done on
' the off-screen vSecondEditor and copied back by SetBackToWorkShop, which keeps the scroll
' position while _StillSroll blocks the scroll handlers. Background colors double as state: the
' mouse handlers read SelectionBackColor to tell identifier, column and plain text apart, and a
' timer recolors whenever the view scrolls because only visible lines are ever colored.
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.Common
Imports System.IO
Imports System.Text

Public Class ucTextEditor

    ''' <summary>
    ''' These three imports are used together to read one RichTextBox's scroll bar and push the same
    ''' position into another control, or back into the same one.
    ''' </summary>
    Private Declare Auto Function SetScrollPos Lib "user32" (ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer
    Private Declare Auto Function GetScrollPos Lib "user32" (ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
    Private Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Const WM_HSCROLL = 276 ' Horizontal scroll 
    Const WM_VSCROLL = 277 ' Vertical scroll 
    ''' <summary>
    ''' Bar selectors passed as nBar to GetScrollPos and SetScrollPos.
    ''' </summary>
    Const SB_HORZ = &H0
    Const SB_VERT = &H1

    Private font_height As Single

    Private LastSelectPoint As Int32
    ''' <summary>
    ''' Width that visible lines and the pattern are padded or cut to; the initial 300 is replaced
    ''' by GetMaxLength with the longest line length once a file is read.
    ''' </summary>
    Private vMaxLength As Integer = 300
    ''' <summary>
    ''' Gutter label for each line, indexed by zero-based line; ResetLineNo fills it with 1..n, the
    ''' coloring passes set 0 on lines matching the pattern, and RepairLineNoArray turns that into
    ''' counts relative to the matches.
    ''' </summary>
    Private vOriLineAry() As Integer
    ''' <summary>
    ''' These colors are read back through SelectionBackColor to tell identifier lines, column cells
    ''' and plain text apart, so the three values must stay distinct.
    ''' </summary>
    Private columnColor As Color = Color.Yellow
    Private identifierColor As Color = Color.LightSteelBlue
    ''' <summary>
    ''' Plain-text background, taken from the shared editor back color on load.
    ''' </summary>
    Private clearColor As Color
    ''' <summary>
    ''' Off-screen copy of the editor: coloring is applied here and then copied back as RTF in one
    ''' step.
    ''' </summary>
    Private vSecondEditor As New RichTextBox
    ''' <summary>
    ''' -1 means the timer has not yet recorded a vertical position.
    ''' </summary>
    Private currentVertical As Integer = -1
    ''' <summary>
    ''' True while SearchPattenText rebuilds the colors; DoHorizontalScroll returns early so it does
    ''' not sync scroll bars mid-rebuild.
    ''' </summary>
    Public vStillProcessInPaint As Boolean = False
    ''' <summary>
    ''' Scroll positions kept by SaveCurrentScrollPosition for BackCurrentScrollPosition to
    ''' re-apply.
    ''' </summary>
    Private vCrrHorz, vCrrVer As Integer
    Private IdentifierString As String
    Private Identifier_Decode As String
    Private Still_Process As Boolean = False
    ''' <summary>
    ''' True from mouse-down until click, double-click, leave or column handling ends the drag, so
    ''' MouseIsMove extends the selection only while the button is held.
    ''' </summary>
    Private MoveClick As Boolean
    ''' <summary>
    ''' Character index under the pointer at mouse-down; the anchor for drag selection.
    ''' </summary>
    Private vStartMouseMovePoint As Integer
    ''' <summary>
    ''' Set when a click on an identifier line only loads the pattern, so the following
    ''' CreateNewColumnPoint skips column creation once.
    ''' </summary>
    Private _isStartIdentifier As Boolean
    ''' <summary>
    ''' Set by MouseIsClick so MouseIsUp does not run CreateNewColumnPoint a second time for the
    ''' same press.
    ''' </summary>
    Private is_mouseClick As Boolean = False
    ''' <summary>
    ''' True while SetBackToWorkShop swaps the RTF; the scroll handlers return early so the restore
    ''' is not taken as a user scroll.
    ''' </summary>
    Private _StillSroll As Boolean = False
    Private Sub uxTextEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Keeps the helper control rTBHide behind the editor; SetBackToWorkShop repeats this after
        ' each swap.
        rTBHide.SendToBack()
        _parentForm = Me.ParentForm
        clearColor = UnstructureFileConverterCommonFunc.EditorBackColor
        ' Monospaced font so each character occupies the same width and column offsets match
        ' screen positions.
        vSecondEditor.Font = New Font("Courier New", 9.75!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        ' Without this, a drag could be widened to whole words and the column bounds would not be
        ' the characters the user dragged over.
        WorkShopTextBox.AutoWordSelection = False

    End Sub
#Region "WorkShopTextBox"
    ''' <summary>
    ''' Polls the vertical scroll position on each tick; when it has moved, the newly visible lines
    ''' are colored, the gutter renumbered and redrawn, and the new position recorded.
    ''' </summary>
    Private Sub CheckVertical(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticalTimer.Tick
        Try
            If currentVertical = -1 Then
                currentVertical = GetScrollPos(WorkShopTextBox.Handle, SB_VERT)
            Else
                If currentVertical <> GetScrollPos(WorkShopTextBox.Handle, SB_VERT) Then
                    ' A change caused by SetBackToWorkShop is ignored and currentVertical is left
                    ' as it was, so the next tick compares again.
                    If _StillSroll Then Exit Sub
                    LineNoPictureBox.Invalidate()
                    ' Coloring covers only the lines in view, so lines scrolled into view need
                    ' this pass before their gutter numbers mean anything.
                    SearchPattenTextInHideView()
                    RepairLineNoArray()
                    LineNoPictureBox.Invalidate()
                    currentVertical = GetScrollPos(WorkShopTextBox.Handle, SB_VERT)
                End If
            End If
        Catch ex As TypeLoadException
            ' user32 exists on Windows only; elsewhere there is no position to poll.
            VerticalTimer.Enabled = False
        End Try

    End Sub
    Private Sub pbLineNo_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LineNoPictureBox.Paint
        DrawRichTextBoxLineNumbers(e.Graphics)
    End Sub
    Private Sub WorkShopTextBox_VScroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkShopTextBox.VScroll
        LineNoPictureBox.Invalidate()
    End Sub
    ''' <summary>
    ''' Keeps the pattern box scrolled horizontally in step with the editor so the pattern stays
    ''' above the same character columns.
    ''' </summary>
    Private Sub DoHorizontalScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles WorkShopTextBox.HScroll
        If _StillSroll Then Exit Sub
        If vStillProcessInPaint Then Exit Sub
        RulerPictureBox.Invalidate()
        Try
            Dim vCurrentHorizontal As Integer = GetScrollPos(WorkShopTextBox.Handle, SB_HORZ)
            SetScrollPos(patternTextBox.Handle, SB_HORZ, vCurrentHorizontal, True)
            ' The low word 4 is the thumb-position scroll code and the high word the position,
            ' e.g. position 12 gives 4 + 786432 = 786436.
            SendMessage(patternTextBox.Handle, WM_HSCROLL, 4 + 65536 * vCurrentHorizontal, 0)
        Catch ex As TypeLoadException
            ' user32 exists on Windows only; elsewhere the pattern box is not scrolled along.
        End Try
    End Sub
    Private Sub pbRuler_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RulerPictureBox.Paint
        DrawRichRuler(e.Graphics)
    End Sub
    ''' <summary>
    ''' Draws a ruler from the x position of the first visible character, so it shifts left as the
    ''' text scrolls right.
    ''' </summary>
    Private Sub DrawRichRuler(ByRef g As Graphics)
        font_height = WorkShopTextBox.GetPositionFromCharIndex(WorkShopTextBox.GetFirstCharIndexFromLine(2)).Y - WorkShopTextBox.GetPositionFromCharIndex(WorkShopTextBox.GetFirstCharIndexFromLine(1)).Y
        If font_height = 0 Then
            Exit Sub
        End If

        Dim CharPos As Int32 = WorkShopTextBox.GetCharIndexFromPosition( _
               New Point(0, g.VisibleClipBounds.Y + font_height / 3))
        Dim vLine As Integer = WorkShopTextBox.GetLineFromCharIndex(CharPos)

        Dim vViewPointStart As Integer = WorkShopTextBox.GetPositionFromCharIndex(CharPos).X

        Dim i_ As Single
        Dim vCount As Integer = 0
        ' The loop advances 5 pixels per step until past the right edge of the clip, and every
        ' tenth step draws a label 8 pixels per step from the start, e.g. steps 0, 10 and 20 draw
        ' "|1", "|11" and "|21" at offsets 0, 80 and 160.
        Do While i_ < g.VisibleClipBounds.X + g.VisibleClipBounds.Width
            i_ = vViewPointStart + vCount * 5
            If vCount Mod 10 = 0 Then
                Dim vTextLength As Double = g.MeasureString("A", WorkShopTextBox.Font).Width
                g.DrawString("|" & (vCount + 1).ToString, WorkShopTextBox.Font, _
                                      Brushes.Black, 8 * vCount + vViewPointStart, 3)
            End If
            vCount += 1
        Loop

        Exit Sub
    End Sub
    ''' <summary>
    ''' Every caller in this file passes True for both flags, so both positions are kept each time.
    ''' </summary>
    Private Sub SaveCurrentScrollPosition(ByVal isVertical As Boolean, ByVal isHorizontal As Boolean)
        Try
            If isVertical = True Then
                vCrrHorz = GetScrollPos(WorkShopTextBox.Handle, SB_HORZ)
            End If
            If isHorizontal = True Then
                vCrrVer = GetScrollPos(WorkShopTextBox.Handle, SB_VERT)
            End If
        Catch ex As TypeLoadException
            ' user32 exists on Windows only; elsewhere the scroll position is not kept.
        End Try

    End Sub

    ''' <summary>
    ''' Sets the scroll bar and also sends the matching scroll message, so the text moves to the
    ''' bar's position and not just the bar.
    ''' </summary>
    Private Sub BackCurrentScrollPosition(ByVal isVertical As Boolean, ByVal isHorizontal As Boolean)
        Try
            If isVertical = True Then
                SetScrollPos(WorkShopTextBox.Handle, SB_VERT, vCrrVer, True)
                SendMessage(WorkShopTextBox.Handle, WM_VSCROLL, 4 + 65536 * vCrrVer, 0)
            End If
            If isHorizontal = True Then
                SetScrollPos(WorkShopTextBox.Handle, SB_HORZ, vCrrHorz, True)
                SendMessage(WorkShopTextBox.Handle, WM_HSCROLL, 4 + 65536 * vCrrHorz, 0)
            End If
        Catch ex As TypeLoadException
            ' user32 exists on Windows only; elsewhere the scroll position is not kept.
        End Try

    End Sub
    ''' <summary>
    ''' Any edit to the pattern, typed or assigned in code, recolors the view; RefreshPaintScreen's
    ''' own flag stops the text it writes back from starting a second pass.
    ''' </summary>
    Private Sub PatternTextChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles patternTextBox.TextChanged
        RefreshPaintScreen()

    End Sub
    ''' <summary>
    ''' Renumbers the gutter relative to lines marked 0 (pattern matches): each match shows 0, the
    ''' lines after it count 1, 2, 3 until the next match, and lines before the first match count
    ''' back to it. With marks [x, x, x, 0, x, x, 0] the labels become -3, -2, -1, 0, 1, 2, 0; with
    ''' no match the lines are simply numbered 1, 2, 3 and so on.
    ''' </summary>
    Public Sub RepairLineNoArray()
        Dim vFirst As Boolean = True
        Dim vCount As Integer = 0
        For s = 0 To vOriLineAry.Length - 1
            If vOriLineAry(s) = 0 Then
                vCount = 0
                If vFirst = True Then
                    For i = s - 1 To 0 Step -1
                        ' At the first match s, the lines before it already hold 1..s, so
                        ' subtracting s + 1 turns them into -s..-1.
                        vOriLineAry(i) = vOriLineAry(i) - s - 1
                    Next
                    vFirst = False
                End If
            Else
                vCount += 1
                vOriLineAry(s) = vCount
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reads both scroll positions and writes them straight back, re-sending the scroll messages so
    ''' the text sits where the scroll bars show.
    ''' </summary>
    Private Sub MouseIsEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkShopTextBox.MouseEnter
        SaveCurrentScrollPosition(True, True)
        BackCurrentScrollPosition(True, True)
    End Sub
    Private Sub MouseIsMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WorkShopTextBox.MouseMove
        If MoveClick Then
            Dim vLastMovePoint As Integer = WorkShopTextBox.GetCharIndexFromPosition( _
                           New Point(e.X, e.Y))
            ' A press on character 0 leaves the anchor at 0, and no drag selection is made from
            ' it.
            If vStartMouseMovePoint = 0 Then
                Exit Sub
            End If
            ' Selects from the pointer back to the anchor, e.g. dragging left from index 50 to 40
            ' selects 10 characters starting at 40.
            WorkShopTextBox.Select(vLastMovePoint, vStartMouseMovePoint - vLastMovePoint)
        End If
    End Sub
    Private Sub MouseIsDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkShopTextBox.DoubleClick
        MoveClick = False
    End Sub
    ''' <summary>
    ''' ViewLineZeroIndex is one-based (callers pass line + 1), hence the - 1 when reading Lines.
    ''' With no usable identifier it asks whether to start one; otherwise a click on an identifier
    ''' line while the identifier text is still blank loads that line as the pattern.
    ''' </summary>
    Private Sub CreateNewIdentifierPoint(ByVal _CanBeNewIdentifier As Boolean, ByVal ViewLineZeroIndex As Integer)
        If _CanBeNewIdentifier Then
            If Windows.Forms.DialogResult.No = MessageBox.Show("Do you want to add new Identifier?", "Unstructured File Converter", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                ' Declining puts the stored identifier text back into the pattern box.
                patternTextBox.Text = identifier.IDString
                Exit Sub
            End If
            ' _parentForm is typed Object, so this call is resolved at run time on the parent
            ' form.
            _parentForm.CreateNewIdentifier()
            With WorkShopTextBox
                ' Loading a line into the pattern box fires TextChanged and so recolors the view;
                ' this is skipped when the press landed on a column cell.
                If WorkShopTextBox.SelectionBackColor <> columnColor Then
                    Me.ResetLineNo()
                    patternTextBox.Text = .Lines(ViewLineZeroIndex - 1)
                    identifier.IDString = patternTextBox.Text
                End If
                Me.BackCurrentScrollPosition(True, True)
            End With
        Else
            ' Reached from MouseIsDown only when identifier, IDNo and IDString are all set, so
            ' IDString is not Nothing here.
            If WorkShopTextBox.SelectionBackColor = identifierColor And identifier.IDString.Trim = "" Then
                _isStartIdentifier = True
                With WorkShopTextBox
                    If WorkShopTextBox.SelectionBackColor <> columnColor Then
                        Me.ResetLineNo()
                        patternTextBox.Text = .Lines(ViewLineZeroIndex - 1)
                    End If
                    Me.BackCurrentScrollPosition(True, True)
                End With
            End If
        End If
    End Sub
    ''' <summary>
    ''' Starts a drag and decides whether this press may create an identifier: it may when there is
    ''' no identifier, no IDNo or no identifier text.
    ''' </summary>
    Private Sub MouseIsDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WorkShopTextBox.MouseDown
        MoveClick = True
        vStartMouseMovePoint = WorkShopTextBox.GetCharIndexFromPosition( _
                           New Point(e.X, e.Y))
        Dim vCanBeNewIdentifier As Boolean = False
        If identifier Is Nothing OrElse identifier.IDNo Is Nothing Then
            vCanBeNewIdentifier = True
        Else
            If identifier.IDString Is Nothing Then
                vCanBeNewIdentifier = True
            End If
        End If

        ' Passes the pressed line as a one-based number, matching the - 1 in
        ' CreateNewIdentifierPoint.
        CreateNewIdentifierPoint(vCanBeNewIdentifier, WorkShopTextBox.GetLineFromCharIndex( _
                           WorkShopTextBox.GetCharIndexFromPosition(New Point(e.X, e.Y))) + 1)


    End Sub
    Private Sub MouseIsLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkShopTextBox.MouseLeave
        MoveClick = False
    End Sub
    ''' <summary>
    ''' Runs after a drag: it creates a column (after confirmation) when none exists, or moves the
    ''' existing column to the selection, but only while the identifier text is not blank.
    ''' </summary>
    Private Sub CreateNewColumnPoint()
        MoveClick = False
        ' Consumes the flag set when the press only loaded an identifier pattern, so that press
        ' creates no column.
        If _isStartIdentifier Then
            _isStartIdentifier = False
            Exit Sub
        End If

        ' And evaluates both sides, so identifier.IDString must not be Nothing whenever this runs.
        If column Is Nothing And identifier.IDString.Trim <> "" Then
            If Windows.Forms.DialogResult.Yes = MessageBox.Show("Do you want to add new Column?", "Unstructured File Converter", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                FillColumnColor(True)
            End If
        Else
            If column IsNot Nothing And identifier.IDString.Trim <> "" Then
                FillColumnColor()
            End If
        End If
        ' Late-bound call on the parent form, made whether or not a column changed.
        _parentForm.RefreshPropertyBox()
    End Sub
    ''' <summary>
    ''' Skips column handling when MouseIsClick has already handled this press, clearing the flag
    ''' for the next one.
    ''' </summary>
    Private Sub MouseIsUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WorkShopTextBox.MouseUp
        If is_mouseClick Then
            is_mouseClick = False
            Exit Sub
        End If

        Me.CreateNewColumnPoint()
    End Sub
    ''' <summary>
    ''' A click with a selection is treated as a finished column drag. A click on uncolored text,
    ''' while an identifier pattern exists, offers to replace the identifier when the clicked line
    ''' does not match the current pattern.
    ''' </summary>
    Private Sub MouseIsClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WorkShopTextBox.MouseClick
        is_mouseClick = True
        If WorkShopTextBox.SelectedText.Length > 0 Then
            CreateNewColumnPoint()
            Exit Sub
        End If
        ' Only plain-background characters count; clicks on identifier or column colors fall
        ' through to just ending the drag.
        If WorkShopTextBox.SelectionBackColor = clearColor Then
            If Not identifier.IDString Is Nothing Then
                If identifier.IDString.Trim <> "" Then
                    Dim vViewLineZeroIndex As Integer = WorkShopTextBox.GetLineFromCharIndex( _
                           WorkShopTextBox.GetCharIndexFromPosition( _
                           New Point(e.X, e.Y))) + 1
                    If Not UnstructureFileConverterCommonFunc.CheckCorrectLine(WorkShopTextBox.Lines(vViewLineZeroIndex - 1), patternTextBox.Text, vViewLineZeroIndex - 1) Then
                        CreateNewIdentifierPoint(True, WorkShopTextBox.GetLineFromCharIndex( _
                           WorkShopTextBox.GetCharIndexFromPosition( _
                           New Point(e.X, e.Y))) + 1)
                    End If

                End If
            End If
            MoveClick = False

        End If
    End Sub
#End Region
    Public Sub RepairSourceFile()


    End Sub
    ''' <summary>
    ''' Restores plain 1..n numbering, one entry per current line.
    ''' </summary>
    Public Sub ResetLineNo()
        ReDim vOriLineAry(WorkShopTextBox.Lines.Length - 1)
        For s = 0 To WorkShopTextBox.Lines.Length - 1
            vOriLineAry(s) = s + 1
        Next

    End Sub
    ''' <summary>
    ''' Returns the text padded with spaces or cut to exactly vMaxLength characters. With vMaxLength
    ''' 10, "ABC" gets 9 spaces (i = 2 to 10) and is cut to "ABC" plus 7 spaces. Text of vMaxLength
    ''' + 2 or more characters gets no spaces and is just cut, so Substring never runs short.
    ''' </summary>
    Private Function ReplaceStringDetail(ByVal vOriString As String) As String
        Dim vLength As Integer = vOriString.Length - 1
        Dim ReplaceString As String = ""
        ' A line holding only a form feed is shown as "^" instead.
        If vOriString = ControlChars.FormFeed Then
            vOriString = "^"
        End If
        For i = vLength To vMaxLength
            ReplaceString += " "
        Next
        ReplaceString = vOriString & ReplaceString

        ReplaceString = ReplaceString.Substring(0, vMaxLength)
        Return ReplaceString
    End Function

    ''' <summary>
    ''' Line under the top-left corner of the editor.
    ''' </summary>
    Private Function GetViewFirstLine() As Integer
        With Me.WorkShopTextBox
            Return .GetLineFromCharIndex(.GetCharIndexFromPosition(New Point(0, 0)))
        End With

    End Function

    ''' <summary>
    ''' Line under the bottom-left corner, so the view range includes a partly visible last line.
    ''' </summary>
    Private Function GetViewLastLine() As Integer
        With Me.WorkShopTextBox
            Return .GetLineFromCharIndex(.GetCharIndexFromPosition(New Point(0, .Height)))
        End With

    End Function
    ''' <summary>
    ''' True when the line matches the pattern of any identifier in the collection; an empty
    ''' collection gives False.
    ''' </summary>
    Public Function isAnyIdentifier(ByVal vSourceLine As String, ByVal index As String) As Boolean
        For Each item As Identifier In Me.identifierCollection
            If UnstructureFileConverterCommonFunc.CheckCorrectLine(vSourceLine, item.IDString, index) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' IdentiferNames lists identifier numbers after the prefix "Identifier ", e.g. "Identifier
    ''' 2,5" gives "2" and "5". The result is True when the line matches the pattern of an
    ''' identifier whose IDNo equals one of them; with no prefix or no numbers it is False.
    ''' </summary>
    Public Function inTheseIdentifier(ByVal vSourceLine As String, ByVal IdentiferNames As String, ByVal LineIndex As String) As Boolean
        If IdentiferNames.IndexOf("Identifier ") = -1 Then
            Return False
        Else
            Dim IdentiferNos As String = IdentiferNames.Replace("Identifier ", "")
            If IdentiferNos.Trim = "" Then
                Return False
            End If
            Dim IdentiferNoArrary As String() = IdentiferNos.Split(",")
            For Each IdentiferNumber As String In IdentiferNoArrary
                For Each item As Identifier In Me.identifierCollection
                    If item.IDNo = IdentiferNumber Then
                        If UnstructureFileConverterCommonFunc.CheckCorrectLine(vSourceLine, item.IDString, LineIndex) Then
                            Return True
                        End If
                    End If
                Next
            Next
            Return False
        End If

    End Function
    ''' <summary>
    ''' Writes a gutter mark; an index outside the array is ignored.
    ''' </summary>
    Public Sub PointZeroStart(ByVal line_no As Integer, ByVal count As Integer)
        Try
            vOriLineAry(line_no) = count
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Simpler coloring pass: resets the gutter, copies the editor to vSecondEditor, marks visible
    ''' lines that match the pattern in the column color with gutter mark 0, and copies the result
    ''' back.
    ''' </summary>
    Public Sub SearchPattenText()
        With Me.WorkShopTextBox
            Me.ResetLineNo()
            vStillProcessInPaint = True
            Dim vStartLineIndex As Integer = Me.GetViewFirstLine()
            Dim vEndLineIndex As Integer = Me.GetViewLastLine()
            ' Colors are built on the copy and shown only when SetBackToWorkShop swaps it back in.
            vSecondEditor.Rtf = WorkShopTextBox.Rtf

            With vSecondEditor
                For s = vStartLineIndex To vEndLineIndex
                    ' Clears the line's old color before deciding whether it matches.
                    .Select(WorkShopTextBox.GetFirstCharIndexFromLine(s), Me.vMaxLength)
                    .SelectionBackColor = clearColor
                    Dim vInColum As Boolean
                    vInColum = UnstructureFileConverterCommonFunc.CheckCorrectLine(.Lines(s), patternTextBox.Text, s)
                    If vInColum = True Then
                        .Select(WorkShopTextBox.GetFirstCharIndexFromLine(s), Me.vMaxLength)
                        .SelectionBackColor = columnColor
                        PointZeroStart(s, 0)
                    Else
                        PointZeroStart(s, -1)
                    End If
                Next

                SetBackToWorkShop()

                vStillProcessInPaint = False

            End With
        End With
    End Sub
    ''' <summary>
    ''' Pads and cuts each visible line to vMaxLength with tabs turned into spaces, so selecting
    ''' vMaxLength characters from a line start covers exactly that line. Lines outside the range
    ''' are passed through as they are.
    ''' </summary>
    Public Sub RepairSourceFileHideView(ByVal vStartLineIndex As Integer, ByVal vEndLineIndex As Integer)
        Dim vLines As String() = WorkShopTextBox.Lines
        For i As Integer = vStartLineIndex To vEndLineIndex
            vLines.SetValue(ReplaceStringDetail(vLines(i)).Replace(ControlChars.Tab, " "), i)
        Next
        ' Assigning Lines replaces the text as plain text, so earlier colors are dropped before
        ' the recoloring passes.
        vSecondEditor.Lines = vLines
        SetBackToWorkShop()


    End Sub
    ''' <summary>
    ''' Main coloring pass for the visible lines. Matching lines get the identifier color and gutter
    ''' mark 0; others are cleared and marked -1. The column is colored on the identifier line or
    ''' ColLineNo lines below it, and multi-line columns ("M") continue down until the chosen end
    ''' condition.
    ''' </summary>
    Public Sub SearchPattenTextInHideView()
        ' Recomputed first because the padding width must be the current longest line.
        GetMaxLength()
        Dim vStartLineIndex As Integer = Me.GetViewFirstLine()
        Dim vEndLineIndex As Integer = Me.GetViewLastLine()
        Try
            RepairSourceFileHideView(vStartLineIndex, vEndLineIndex)

            vSecondEditor.Rtf = WorkShopTextBox.Rtf
            Dim csc As String() = vSecondEditor.Lines
            ' A missing column, or a single-line column on the identifier line itself, is colored
            ' in the simple branch; every other column takes the two-pass branch.
            Select Case True
                Case column Is Nothing : GoTo NotHaveColumnData
                Case column.ColLineNo = 0 And column.ColDataType <> "M" : GoTo NotHaveColumnData
                Case Else : GoTo HaveColumnData
            End Select
NotHaveColumnData:
            For s = vStartLineIndex To vEndLineIndex
                If UnstructureFileConverterCommonFunc.CheckCorrectLine(csc(s), Me.patternTextBox.Text, s) Then

                    vSecondEditor.Select(WorkShopTextBox.GetFirstCharIndexFromLine(s), Me.vMaxLength)
                    vSecondEditor.SelectionBackColor = identifierColor
                    If column IsNot Nothing Then
                        ' Column cell on the matching line itself: Start characters in from the
                        ' line start, ColLength characters long.
                        vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(s) + CDbl(column.Start)), CInt(column.ColLength))
                        vSecondEditor.SelectionBackColor = columnColor
                    End If
                    Me.PointZeroStart(s, 0)
                Else
                    vSecondEditor.Select(WorkShopTextBox.GetFirstCharIndexFromLine(s), Me.vMaxLength)
                    vSecondEditor.SelectionBackColor = clearColor
                    Me.PointZeroStart(s, -1)
                End If

            Next

            GoTo HideColumnDataEnd
HaveColumnData:

            For s = vStartLineIndex To vEndLineIndex

                If UnstructureFileConverterCommonFunc.CheckCorrectLine(csc(s), Me.patternTextBox.Text, s) Then
                    vSecondEditor.Select(WorkShopTextBox.GetFirstCharIndexFromLine(s), Me.vMaxLength)
                    vSecondEditor.SelectionBackColor = identifierColor
                    Me.PointZeroStart(s, 0)
                Else

                    vSecondEditor.Select(WorkShopTextBox.GetFirstCharIndexFromLine(s), Me.vMaxLength)
                    vSecondEditor.SelectionBackColor = clearColor
                    Me.PointZeroStart(s, -1)
                End If

            Next

            For s = vStartLineIndex To vEndLineIndex
                If UnstructureFileConverterCommonFunc.CheckCorrectLine(csc(s), Me.patternTextBox.Text, s) Then
                    Dim vLineIndex As Integer = CInt(s + column.ColLineNo)
                    ' A negative first index means the target line is past the end of the text, so
                    ' the rest of the pass is skipped.
                    If WorkShopTextBox.GetFirstCharIndexFromLine(vLineIndex) < 0 Then Exit For
                    Try

                        ' A multi-line column in "Line" format runs from Start to the padded line
                        ' end.
                        If column.ColDataType = "M" And column.DataFormat = "Line" Then
                            vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vLineIndex) + CDbl(column.Start)), vMaxLength - column.Start)
                        Else
                            Dim vLineEnd As Integer
                            ' Clips the cell to the padded width, e.g. Start 250 and ColLength 80
                            ' with vMaxLength 300 give 50 characters.
                            If (Integer.Parse(column.Start) + Integer.Parse(column.ColLength)) > vMaxLength Then
                                vLineEnd = CInt(vMaxLength - CDbl(column.Start))
                            Else

                                vLineEnd = CInt(column.ColLength)
                            End If


                            vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vLineIndex) + CDbl(column.Start)), vLineEnd)
                        End If
                        vSecondEditor.SelectionBackColor = columnColor


                        ' MultiLineEnd picks how far a multi-line column continues: "Blank Line",
                        ' "Any Identifier", or otherwise an "Identifier n,m" list read by
                        ' inTheseIdentifier.
                        If column.ColDataType = "M" Then

                            Select Case column.MultiLineEnd
                                Case "Blank Line" : GoTo Blank_Line
                                Case "Any Identifier" : GoTo Any_Identifier
                                Case Else : GoTo Any_Identifier2
                            End Select

                            ' The process of multiple line until BLANK line...
Blank_Line:
                            Dim vIndex As Integer = s + 1
                            Try
                                ' Each following non-blank line is colored; "Line" format colors
                                ' from the line start for Start + ColLength characters. Running
                                ' past the last line throws and the catch ends the run.
                                Do While csc(CInt(vIndex + column.ColLineNo)).Trim <> ""
                                    vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vIndex + column.ColLineNo) + IIf(column.DataFormat = "Line", 0, column.Start)), _
                                                    CInt(IIf(column.DataFormat = "Line", (Integer.Parse(column.Start) + Integer.Parse(column.ColLength)), column.ColLength)))

                                    vSecondEditor.SelectionBackColor = columnColor
                                    vIndex += 1
                                Loop
                                ' Clears the last selection, then re-colors the last line of the
                                ' run with its length limited to vMaxLength; if no line followed,
                                ' vIndex - 1 is s and this is the first column line.
                                vSecondEditor.SelectionBackColor = clearColor
                                vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vIndex - 1 + column.ColLineNo) + IIf(column.DataFormat = "Line", 0, column.Start)), _
                                                    CInt(IIf(column.DataFormat = "Line", _
                                                    IIf((Integer.Parse(column.Start) + Integer.Parse(column.ColLength) > vMaxLength), vMaxLength, (Integer.Parse(column.Start) + Integer.Parse(column.ColLength))), column.ColLength)))
                                vSecondEditor.SelectionBackColor = columnColor
                            Catch ex2 As Exception

                            End Try
                            GoTo ContinueColumnColor ' Avoid the process of multiple line until identifier... 

                            ' The process of multiple line until identifier...
Any_Identifier:
                            Dim vIndex2 As Integer = s + 1
                            Try
                                ' Same run, but it stops at the first line matching any
                                ' identifier; GetLineEnd limits the width of the column in
                                ' non-"Line" format.
                                Do Until Me.isAnyIdentifier(WorkShopTextBox.Lines(vIndex2 + column.ColLineNo), vIndex2)
                                    vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vIndex2 + column.ColLineNo) + IIf(column.DataFormat = "Line", 0, column.Start)), _
                                                    CInt(IIf(column.DataFormat = "Line", vMaxLength, Me.GetLineEnd(column.Start, column.ColLength))))

                                    vSecondEditor.SelectionBackColor = columnColor
                                    vIndex2 += 1
                                Loop
                                vSecondEditor.SelectionBackColor = clearColor
                                vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vIndex2 - 1 + column.ColLineNo) + IIf(column.DataFormat = "Line", 0, column.Start)), _
                                                    CInt(IIf(column.DataFormat = "Line", _
                                                    IIf((Integer.Parse(column.Start) + Integer.Parse(column.ColLength) > vMaxLength), vMaxLength, (Integer.Parse(column.Start) + Integer.Parse(column.ColLength))), Me.GetLineEnd(column.Start, column.ColLength))))

                                vSecondEditor.SelectionBackColor = columnColor
                            Catch ex As Exception

                            End Try

                            GoTo ContinueColumnColor ' Avoid the process of multiple line until these identifier... 

                            ' The process of multiple line until these identifier...
Any_Identifier2:
                            Dim vIndex3 As Integer = s + 1
                            Try
                                ' Same run, stopping at a line that matches one of the identifiers
                                ' listed in MultiLineEnd.
                                Do Until Me.inTheseIdentifier(csc(CInt(vIndex3 + column.ColLineNo)), column.MultiLineEnd, vIndex3)
                                    vSecondEditor.Select(CInt(WorkShopTextBox.GetFirstCharIndexFromLine(vIndex3 + column.ColLineNo) + IIf(column.DataFormat = "Line", 0, column.Start)), _
                                                    CInt(IIf(column.DataFormat = "Line", _
                                                    (vMaxLength - column.Start), Me.GetLineEnd(column.Start, column.ColLength))))
                                    vSecondEditor.SelectionBackColor = columnColor
                                    vIndex3 += 1
                                Loop
                            Catch ex As Exception

                            End Try
ContinueColumnColor:
                        End If
                    Catch ex3 As Exception
                    End Try
                Else

                End If

            Next

HideColumnDataEnd:

        Catch ex As System.IndexOutOfRangeException
        Catch ex As ArgumentOutOfRangeException
            ' An out-of-range argument here, such as a ColLineNo reaching above the start of the
            ' text, is reported to the user; an out-of-range array index ends the pass silently.
            MessageBox.Show("Line No is not valid for the selected Identifier. Please enter the correct value.", "Unstructured File Converter", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


        ' Copies the colored copy back even after an exception, so whatever was colored still
        ' shows.
        SetBackToWorkShop()
    End Sub

    ''' <summary>
    ''' Limits a column length against vMaxLength: Start "250" and length "80" with vMaxLength 300
    ''' give 300, while Start "10" and length "20" give 20. Non-numeric text makes Integer.Parse
    ''' throw.
    ''' </summary>
    Public Function GetLineEnd(ByVal vStart As String, ByVal vLength As String) As Integer
        If (Integer.Parse(vStart) + Integer.Parse(vLength)) > vMaxLength Then
            Return vMaxLength
        Else
            Return Integer.Parse(vLength)
        End If
    End Function

    ''' <summary>
    ''' Swaps vSecondEditor's RTF into the visible editor while keeping its scroll position; the
    ''' order matters because assigning Rtf moves the view, so positions are saved before and
    ''' restored after.
    ''' </summary>
    Private Sub SetBackToWorkShop()
        _StillSroll = True
        SaveCurrentScrollPosition(True, True)
        WorkShopTextBox.SendToBack()
        ' Hidden during the swap so the reload is not shown.
        WorkShopTextBox.Visible = False
        WorkShopTextBox.Rtf = vSecondEditor.Rtf
        BackCurrentScrollPosition(True, True)
        WorkShopTextBox.Visible = True
        rTBHide.SendToBack()
        _StillSroll = False

    End Sub
    Private Function GetLineNoFromIdentifier() As Integer
        Try
            vSecondEditor.Rtf = WorkShopTextBox.Rtf
            Dim vphysical As Integer = 0
            Dim vStart As Integer = WorkShopTextBox.GetLineFromCharIndex( _
                        WorkShopTextBox.SelectionStart)

            Dim vCurrentLine As Integer = vStart
            Dim vLineIndex As Integer = WorkShopTextBox.GetFirstCharIndexFromLine(vStart)
            vSecondEditor.Select(vLineIndex, 1)
            Do Until vSecondEditor.SelectionBackColor = identifierColor
                vStart -= 1
                vLineIndex = vSecondEditor.GetFirstCharIndexFromLine(vStart)
                vSecondEditor.Select(vLineIndex, 1)
                If vStart < 0 Then
                    Exit Do
                End If

            Loop
            Return vCurrentLine - vStart
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Turns the current selection into the column's placement: Start is the offset within the
    ''' line, ColLength is the selection length clipped to the padded width, and ColLineNo is the
    ''' distance down from the nearest matching line above. It then recolors the visible lines with
    ''' that placement.
    ''' </summary>
    Private Sub FillColumnColor(Optional ByVal isNew As Boolean = False)
        With WorkShopTextBox
            If .SelectedText.Length <= 0 Then Exit Sub
            vSecondEditor.Rtf = .Rtf

            Dim vPos As Integer = .SelectionStart
            ' Offset inside the line, e.g. selection at index 1234 on a line starting at 1200
            ' gives Start 34.
            Dim vStart As Integer = vPos - .GetFirstCharIndexOfCurrentLine
            Dim vLength As Integer = .SelectedText.Length

            ' When isNew, the parent form is asked to create the column; the lines below write
            ' into column, so it must refer to a Column by then.
            If isNew = True Then
                _parentForm.CreateNewColumn(identifier.IDNo)
            End If
            column.Start = vStart
            ' E.g. Start 280 with a 40-character selection and vMaxLength 300 keeps 20 characters.
            If vStart + vLength > vMaxLength Then
                vLength = vMaxLength - vStart
            End If
            column.ColLength = vLength

            With WorkShopTextBox
                Dim vViewLineZeroIndex As Integer
                Try
                    vViewLineZeroIndex = WorkShopTextBox.GetLineFromCharIndex(vPos)
                    Dim vphysical As Integer = vViewLineZeroIndex
                    Do Until UnstructureFileConverterCommonFunc.CheckCorrectLine(.Lines(vViewLineZeroIndex), Me.patternTextBox.Text, vViewLineZeroIndex)
                        vViewLineZeroIndex -= 1
                        If vViewLineZeroIndex < 0 Then
                            vViewLineZeroIndex = vphysical
                            Exit Do
                        End If
                    Loop
                    column.ColLineNo = vphysical - vViewLineZeroIndex
                Catch ex As Exception
                    column.ColLineNo = 0
                End Try


            End With

            ' First clears every visible line, then colors each matching line and its column cell,
            ' so a column moved from its old place leaves no trace in view.
            Dim vStartLineIndex As Integer = Me.GetViewFirstLine()
            Dim vEndLineIndex As Integer = Me.GetViewLastLine()
            With vSecondEditor
                For s = vStartLineIndex To vEndLineIndex
                    Dim vLineIndex As Integer = WorkShopTextBox.GetFirstCharIndexFromLine(s)
                    Dim vLineIndex2 As Integer = WorkShopTextBox.GetFirstCharIndexFromLine(s + column.ColLineNo)
                    .Select(vLineIndex, Me.vMaxLength)
                    .SelectionBackColor = clearColor
                Next
                For s = vStartLineIndex To vEndLineIndex
                    Try
                        Dim vLineIndex As Integer = WorkShopTextBox.GetFirstCharIndexFromLine(s)
                        Dim vLineIndex2 As Integer = WorkShopTextBox.GetFirstCharIndexFromLine(s + column.ColLineNo)
                        If UnstructureFileConverterCommonFunc.CheckCorrectLine(.Lines(s), Me.patternTextBox.Text, s) Then
                            .Select(vLineIndex, Me.vMaxLength)
                            .SelectionBackColor = identifierColor
                            ' When the column sits on another line, that line's old color is
                            ' cleared before its cell is colored.
                            If vLineIndex <> vLineIndex2 Then
                                .Select(vLineIndex2, Me.vMaxLength)
                                .SelectionBackColor = clearColor
                            End If
                            .Select(vLineIndex2 + vStart, vLength)
                            .SelectionBackColor = columnColor
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End With
            SetBackToWorkShop()
        End With

    End Sub
#Region "Protected"
    Private _errorMsg As String
    Public Property errorMsg() As String
        Get
            Return _errorMsg
        End Get
        Set(ByVal value As String)
            _errorMsg = value

        End Set
    End Property

    Private _sourceFilePath As String
    Public Property sourceFilePath() As String
        Get
            Return _sourceFilePath
        End Get
        Set(ByVal value As String)
            _sourceFilePath = value

        End Set
    End Property

    ''' <summary>
    ''' Defaults to a new Column, but SetObjectPoint may set it to Nothing, which is how "no column
    ''' selected" is tested elsewhere.
    ''' </summary>
    Private _column As New Column
    Public Property column() As Column
        Get
            Return _column
        End Get
        Set(ByVal value As Column)
            _column = value
        End Set
    End Property
    Private _identifier As New Identifier
    Public Property identifier() As Identifier
        Get
            Return _identifier
        End Get
        Set(ByVal value As Identifier)
            _identifier = value
        End Set
    End Property

    Private _identifierCollection As New IdentifierCollection
    Public Property identifierCollection() As IdentifierCollection
        Get
            Return _identifierCollection
        End Get
        Set(ByVal value As IdentifierCollection)
            _identifierCollection = value
        End Set
    End Property
    ''' <summary>
    ''' Set from ParentForm on load; typed Object, so CreateNewIdentifier, CreateNewColumn and
    ''' RefreshPropertyBox are found by late binding at run time.
    ''' </summary>
    Private _parentForm As Object

#End Region
    ''' <summary>
    ''' Loads sourceFilePath into the editor and returns True, or stores the exception message in
    ''' errorMsg and returns False.
    ''' </summary>
    Public Function ReadSourceFile() As Boolean
        Dim ReadSuccess As Boolean = True
        Try
            Dim sourceEncoding As Encoding = GetFileEncoding(sourceFilePath)
            Using sourceStreamReader As New System.IO.StreamReader(sourceFilePath, sourceEncoding)
                WorkShopTextBox.SelectionBackColor = Color.White
                ' Turns each CR CR LF into a single CR and tabs into single spaces, e.g. "A" CR CR
                ' LF "B" becomes "A" CR "B".
                WorkShopTextBox.Text = sourceStreamReader.ReadToEnd().Replace(ControlChars.Cr + ControlChars.Cr + ControlChars.Lf, ControlChars.Cr).Replace(ControlChars.Tab, " ")
            End Using
            If WorkShopTextBox.Lines.Length > 2000 Then
                With WorkShopTextBox
                    Dim vLines As String() = .Lines
                    ' Keeps only the first 2000 lines (indexes 0 to 1999).
                    ReDim Preserve vLines(1999)
                    .Lines = vLines
                End With
            End If
            ' Width and gutter are set from the loaded text before any coloring pass uses them.
            Me.GetMaxLength()
            ResetLineNo()
            Me.RepairSourceFile()


        Catch ex As Exception
            errorMsg = ex.Message
            ReadSuccess = False

        End Try
        Return ReadSuccess
    End Function
    ''' <summary>
    ''' Sets vMaxLength to the longest line, e.g. lines "AB", "ABCDE", "X" give 5; with no lines it
    ''' becomes 0.
    ''' </summary>
    Private Sub GetMaxLength()
        Dim vOriLines As String() = WorkShopTextBox.Lines
        Dim vMaxLineLength As Integer
        For s As Integer = 0 To vOriLines.Length - 1
            If s = 0 Then
                vMaxLineLength = vOriLines(s).Length
            End If
            If vMaxLineLength < vOriLines(s).Length Then
                vMaxLineLength = vOriLines(s).Length
            End If

        Next
        vMaxLength = vMaxLineLength
    End Sub
    ''' <summary>
    ''' Takes the identifier, column and collection to edit. Assigning identical text raises no
    ''' TextChanged, so the repaint is called directly in that case; otherwise the assignment
    ''' triggers it. The pattern can be edited only when no column is selected and the identifier
    ''' has an IDNo.
    ''' </summary>
    Public Sub SetObjectPoint(ByVal identifierParameter As Identifier, ByVal columnParameter As Column, ByVal identiferCollectionParameter As IdentifierCollection)
        identifier = identifierParameter
        column = columnParameter
        identifierCollection = identiferCollectionParameter
        If patternTextBox.Text = identifier.IDString Then
            RefreshPaintScreen()
        Else
            patternTextBox.Text = identifier.IDString
        End If
        patternTextBox.Enabled = columnParameter Is Nothing And (Not identifier.IDNo Is Nothing)
    End Sub

    ''' <summary>
    ''' Stores the edited pattern back into the identifier.
    ''' </summary>
    Public Sub CloseEdit()
        identifier.IDString = patternTextBox.Text

    End Sub
    Private _StillRefreshPaintScreen As Boolean = False
    ''' <summary>
    ''' Reentrancy guard: assigning patternTextBox.Text below fires PatternTextChange, and the flag
    ''' makes that nested call return at once.
    ''' </summary>
    Public Sub RefreshPaintScreen()
        If _StillRefreshPaintScreen Then Exit Sub
        _StillRefreshPaintScreen = True
        Me.SaveCurrentScrollPosition(True, True)
        Dim SelectionStartPoint As Int32 = patternTextBox.SelectionStart
        ' The pattern is padded to the same width as the source lines, and the caret position
        ' saved above is restored afterwards.
        patternTextBox.Text = Me.ReplaceStringDetail(patternTextBox.Text)
        identifier.IDString = patternTextBox.Text
        IdentifierString = patternTextBox.Text
        Identifier_Decode = patternTextBox.Text.Replace(" ", "~")
        Me.SearchPattenTextInHideView()
        RepairLineNoArray()
        LineNoPictureBox.Invalidate()
        patternTextBox.Select(SelectionStartPoint, 0)
        Me.BackCurrentScrollPosition(True, True)
        _StillRefreshPaintScreen = False
    End Sub
    ''' <summary>
    ''' Draws gutter labels from vOriLineAry beside each visible line, right-aligned to the box
    ''' width.
    ''' </summary>
    Private Sub DrawRichTextBoxLineNumbers(ByRef g As Graphics)
        ' Get the height of a line: the
        ' difference in Y coordinate between any two adjacent lines

        font_height = WorkShopTextBox.GetPositionFromCharIndex(WorkShopTextBox.GetFirstCharIndexFromLine(2)).Y - WorkShopTextBox.GetPositionFromCharIndex(WorkShopTextBox.GetFirstCharIndexFromLine(1)).Y
        ' With no measurable line height, 16 pixels is used.
        If font_height <= 0 Then
            font_height = 16
        End If
        ' Find the position of the first visible character in the
        ' RichTextBox
        Dim CharPos As Int32 = WorkShopTextBox.GetCharIndexFromPosition( _
            New Point(0, g.VisibleClipBounds.Y + font_height / 3))

        ' Line number is the line for this position
        Dim vLine As Integer = WorkShopTextBox.GetLineFromCharIndex(CharPos)

        ' Y coordinate of the first line to be printed is the Y 
        ' coordinate of the current character
        Dim ypos As Integer = WorkShopTextBox.GetPositionFromCharIndex(CharPos).Y

        ' Clear the area
        g.Clear(Control.DefaultBackColor)

        ' Print the line numbers in the visible area.
        Dim vphysical As Integer = vLine
        Dim sLine As Single
        Dim LastLine As Integer
        Do While sLine < g.VisibleClipBounds.Y + g.VisibleClipBounds.Height
            Dim vLineEnd As Integer = CInt(g.VisibleClipBounds.Y + g.VisibleClipBounds.Height)
            Dim strPrint As String
            Try

                ' vphysical is one past the zero-based line whose label is drawn; an index outside
                ' the array falls back to the previous label plus one.
                strPrint = vOriLineAry(vphysical - 1)
            Catch ex As Exception
                strPrint = LastLine + 1
            End Try
            sLine = ypos + 2 + font_height * (vphysical - vLine - 1)
            g.DrawString(strPrint.Trim, WorkShopTextBox.Font, _
                                        Brushes.Maroon, LineNoPictureBox.Width - g.MeasureString(strPrint, WorkShopTextBox.Font).Width, sLine)
            Try

                ' Remembers the number just drawn for the fallback; a label that is not a whole
                ' number leaves it unchanged.
                LastLine = CInt(strPrint)
            Catch ex As Exception

            End Try

            vphysical += 1
        Loop
        Exit Sub
    End Sub

End Class
