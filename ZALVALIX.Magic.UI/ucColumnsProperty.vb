' Edits one Column of an unstructured-file layout through a Windows Forms user control. FillData
' copies the column's values into the controls, and it sets _isStillFillData while it does so that
' the change handlers stay quiet. Once loading is done, most change handlers write their field
' straight back into the shared Column and call the parent form's RefreshPaintScreen, so the
' preview follows each keystroke. CloseEdit runs when editing ends: it refuses to finish while any
' ErrorProvider message remains, and otherwise copies every control back into the column. The file
' type decides which controls are shown: "F" shows the positional and delimiter fields, and "D" or
' "E" shows ColumnNoTextbox instead.
Imports ZALVALIX.MAGIC.UnstructuredFileConverter

Public Class ucColumnsProperty
    ''' <summary>
    ''' The control shares this collection with its caller. It fills IdentiferComboBox and lets
    ''' FindIdentifierObject look up an identifier's IDType.
    ''' </summary>
    Private _IdentifierCollection As New IdentifierCollection
    ''' <summary>
    ''' The column object is edited in place: the change handlers and CloseEdit write into this same
    ''' instance instead of a copy.
    ''' </summary>
    Private _Column As New Column
    ''' <summary>
    ''' Captured in FillData before any edit. It is passed to the parent's CanUseNewName together
    ''' with the current name and identifier.
    ''' </summary>
    Private _OriginalColumnName As String
    Private _OriginalIdNo As String
    ''' <summary>
    ''' Declared without a type, so it is an Object and its RefreshPaintScreen, CanUseNewName and
    ''' ColumnChangeIdentifier calls are resolved at run time. It stays Nothing until the Load event
    ''' sets it.
    ''' </summary>
    Private _parentForm
    ''' <summary>
    ''' While True, the change handlers exit at once, so programmatic control updates neither write
    ''' back to the column nor repaint the parent.
    ''' </summary>
    Private _isStillFillData As Boolean = False

    Public Property column() As Column
        Get
            Return _Column
        End Get
        Set(ByVal value As Column)
            _Column = value
        End Set
    End Property

    Public Property identifierCollection() As IdentifierCollection
        Get
            Return _IdentifierCollection
        End Get
        Set(ByVal value As IdentifierCollection)
            _IdentifierCollection = value
        End Set
    End Property

    Private _fileType As String
    Public Property fileType() As String
        Get
            Return _fileType
        End Get
        Set(ByVal value As String)
            _fileType = value
        End Set
    End Property


    Public Property OriginalIdNo() As String
        Get
            Return _OriginalIdNo
        End Get
        Set(ByVal value As String)
            _OriginalIdNo = value
        End Set
    End Property

    Public Property OriginalColumnName() As String
        Get
            Return _OriginalColumnName
        End Get
        Set(ByVal value As String)
            _OriginalColumnName = value
        End Set
    End Property

    
    ''' <summary>
    ''' Returns the constant "Column", which is also the first argument this control passes to the
    ''' parent's CanUseNewName.
    ''' </summary>
    Public ReadOnly Property UserControlType() As String
        Get
            Return "Column"
        End Get
    End Property

    
    Private _IdentifierType As String
    Public Property IdentifierType() As String
        Get
            Return _IdentifierType
        End Get
        Set(ByVal value As String)
            _IdentifierType = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs the designer initialisation through the parameterless constructor first, so the
    ''' controls exist before FillData fills them.
    ''' </summary>
    Public Sub New(ByVal columnParameter As Column, ByVal identifierCollectionParameter As IdentifierCollection, ByVal fileTypeParameter As String)
        Me.New()
        Me.FillData(columnParameter, identifierCollectionParameter, fileTypeParameter)
    End Sub

    ''' <summary>
    ''' Fills the control from the given column and wraps the whole load in _isStillFillData.
    ''' RefreshPropertyBox calls it again to reload the current column.
    ''' </summary>
    Public Sub FillData(ByVal columnParameter As Column, ByVal identifierCollectionParameter As IdentifierCollection, ByVal fileTypeParameter As String)
        _isStillFillData = True

        Me.column = columnParameter
        Me.identifierCollection = identifierCollectionParameter
        Me.fileType = fileTypeParameter
        With Me.column
            ' A file type other than "F", "D" or "E" leaves the label text and the data type list
            ' as they were.
            Select Case Me.fileType
                Case "F"
                    MultiLineEndLabel.Text = "Multi Line End"
                    DataTypeComboBox.Items.Clear()
                    DataTypeComboBox.Items.Add("Text")
                    DataTypeComboBox.Items.Add("Numeric")
                    DataTypeComboBox.Items.Add("Date")
                    DataTypeComboBox.Items.Add("Multiline")
                    DataTypeComboBox.Items.Add("Sequence")
                Case "D", "E"
                    MultiLineEndLabel.Text = "Column No"
                    DataTypeComboBox.Items.Clear()
                    DataTypeComboBox.Items.Add("Text")
                    DataTypeComboBox.Items.Add("Numeric")
                    DataTypeComboBox.Items.Add("Date")
                    DataTypeComboBox.Items.Add("Sequence")
            End Select
            Me.NameTextBox.Text = .ColName
            Me.OriginalColumnName = .ColName
            Me.OriginalIdNo = .IDNo
            ' Must run before DataFormatComboBox.Text is set, because it rebuilds the format and
            ' multiline-end lists that the next lines select from.
            Me.FillDataFormat(UnstructureFileConverterCommonFunc.GetColumnDataTypeName(.ColDataType))
            Me.DataTypeComboBox.Text = UnstructureFileConverterCommonFunc.GetColumnDataTypeName(.ColDataType)
            Me.DataFormatComboBox.Text = .DataFormat
            ' A multiline column can carry a custom end value, such as a list of identifiers. That
            ' value is added to the list in place of the "Identifier n, m, …" template, so the
            ' combo can show it as an item.
            If .ColDataType = "M" And .MultiLineEnd <> "Any Identifier" And .MultiLineEnd <> "Blank Line" Then
                Me.MultiLineEndComboBox.Items.Add(.MultiLineEnd)
                Me.MultiLineEndComboBox.Items.Remove("Identifier n, m, …")
            End If
            Me.MultiLineEndComboBox.Text = .MultiLineEnd
            ' Repeat is stored as the codes "0" to "3", and each code maps to one caption. Any
            ' other code leaves the combo's current text unchanged.
            Select Case .Repeat
                Case "0"
                    Me.RepeatComboBox.Text = "No"
                Case "1"
                    Me.RepeatComboBox.Text = "Yes, repeat when imported value is blank"
                Case "2"
                    Me.RepeatComboBox.Text = "Yes, repeat last imported value"
                Case "3"
                    Me.RepeatComboBox.Text = "Yes, repeat for Detail records only when imported value is blank"
            End Select

            With Me.IdentiferComboBox
                .Items.Clear()
                Dim objIDNo As Identifier
                For Each objIDNo In Me.identifierCollection
                    .Items.Add(objIDNo.IDNo)
                Next
                .Text = Me.column.IDNo
            End With
            Me.LineTextBox.Text = Me.column.ColLineNo
            ' Start is stored zero-based but shown one-based: a stored 0 appears as "1", and a
            ' stored 4 appears as "5".
            Me.StartTextBox.Text = UnstructureFileConverterCommonFunc.IntegerParse(Me.column.Start) + 1
            Me.LengthTextBox.Text = Me.column.ColLength
            ' Called by hand to clear any Length error left over from the previous column. Because
            ' _isStillFillData is True, the handler stops right after clearing and does no
            ' validation or repaint.
            LengthPointChange(Me.LengthTextBox, New System.EventArgs)
            ' Setting this text also fires DelimColNoTextBox_TextChanged. That handler has no fill
            ' guard, so it enables or disables the delimiter and qualifier controls during the
            ' load.
            Me.DelimColNoTextBox.Text = Me.column.DelimColNo
            Me.DelimiterComboBox.Text = Me.column.Delimiter
            Me.TextQualifierComboBox.Text = Me.column.TextQualifier
            Me.ColumnNoTextbox.Text = Me.column.ColNo
        End With

        ' Runs the same Repeat check as RepeatOptionChanged, because that handler is suppressed
        ' during the load. Repeat index 3 is allowed only when the selected identifier's IDType is
        ' "H".
        If Me.FindIdentifierObject(Me.IdentiferComboBox.Text).IDType <> "H" And Me.RepeatComboBox.SelectedIndex = 3 Then
            Me.erroProvider.SetError(Me.RepeatComboBox, "The selected Repeat option is only allowed for Header Identifier.")
        Else
            Me.erroProvider.SetError(Me.RepeatComboBox, "")
        End If

        If Me.FindIdentifierObject(Me.IdentiferComboBox.Text).IDType <> "H" And Me.DataTypeComboBox.Text = "Sequence" Then
            Me.erroProvider.SetError(Me.DataTypeComboBox, "Sequence Data Type is only allowed for Header Identifier.")
        Else
            Me.erroProvider.SetError(Me.DataTypeComboBox, "")
        End If

        ' Fixed-position files ("F") show start, length, delimiter, qualifier and multiline-end
        ' controls. Every other file type shows only the column number box from this group.
        Me.StartTextBox.Visible = (Me.fileType = "F")
        Me.StartLabel.Visible = (Me.fileType = "F")
        Me.LengthTextBox.Visible = (Me.fileType = "F")
        Me.LengthLabel.Visible = (Me.fileType = "F")
        Me.DelimColNoTextBox.Visible = (Me.fileType = "F")
        Me.DelimColNoLabel.Visible = (Me.fileType = "F")
        Me.DelimiterComboBox.Visible = (Me.fileType = "F")
        Me.DelimiterLabel.Visible = (Me.fileType = "F")
        Me.TextQualifierComboBox.Visible = (Me.fileType = "F")
        Me.TextQualifierLabel.Visible = (Me.fileType = "F")
        Me.MultiLineEndComboBox.Visible = (Me.fileType = "F")
        Me.ColumnNoTextbox.Visible = (Me.fileType <> "F")
        _isStillFillData = False
    End Sub

    Public Sub RefreshPropertyBox()
        Me.FillData(Me.column, Me.identifierCollection, Me.fileType)
    End Sub

    ''' <summary>
    ''' Returns False and shows the first pending error, checking name, length, data type and repeat
    ''' in that order. The column is left untouched until every check passes.
    ''' </summary>
    Public Function CloseEdit() As Boolean       'regen data once end
        If erroProvider.GetError(NameTextBox) <> "" Then
            UnstructureFileConverterCommonFunc.ShowErrorMsg(erroProvider.GetError(NameTextBox), erroProvider.GetError(NameTextBox))
            Return False
        ElseIf erroProvider.GetError(LengthTextBox) <> "" Then
            UnstructureFileConverterCommonFunc.ShowErrorMsg(erroProvider.GetError(LengthTextBox), erroProvider.GetError(LengthTextBox))
            Return False
        ElseIf erroProvider.GetError(DataTypeComboBox) <> "" Then
            UnstructureFileConverterCommonFunc.ShowErrorMsg(erroProvider.GetError(DataTypeComboBox), erroProvider.GetError(DataTypeComboBox))
            Return False
        ElseIf erroProvider.GetError(RepeatComboBox) <> "" Then
            UnstructureFileConverterCommonFunc.ShowErrorMsg(erroProvider.GetError(RepeatComboBox), erroProvider.GetError(RepeatComboBox))
            Return False
        Else
            Try
                ' A Delim Col No above zero needs a delimiter. If the text is not an integer,
                ' Parse throws, the empty Catch absorbs it, and this check is skipped.
                If Int32.Parse(Me.DelimColNoTextBox.Text) > 0 And Me.DelimiterComboBox.Text.Trim = "" Then
                    UnstructureFileConverterCommonFunc.ShowErrorMsg("Delimiter cannot be blank when Delim Col No is greater than zero!", "Delimiter cannot be blank when Delim Col No is greater than zero!")
                    Me.DelimiterComboBox.Focus()
                    Return False
                End If
            Catch ex As Exception

            End Try

            With Me.column

                .ColName = Me.NameTextBox.Text
                ' Maps captions back to the single-letter codes: Text T, Numeric N, Date D,
                ' Multiline M, Sequence S. A caption not in the list leaves ColDataType unchanged.
                Select Case Me.DataTypeComboBox.Text
                    Case "Text"
                        .ColDataType = "T"
                    Case "Numeric"
                        .ColDataType = "N"
                    Case "Date"
                        .ColDataType = "D"
                    Case "Multiline"
                        .ColDataType = "M"
                    Case "Sequence"
                        .ColDataType = "S"
                End Select

                .DataFormat = Me.DataFormatComboBox.Text
                .MultiLineEnd = Me.MultiLineEndComboBox.Text
                Select Case Me.RepeatComboBox.Text
                    Case "No"
                        .Repeat = "0"
                    Case "Yes, repeat when imported value is blank"
                        .Repeat = "1"
                    Case "Yes, repeat last imported value"
                        .Repeat = "2"
                    Case "Yes, repeat for Detail records only when imported value is blank"
                        .Repeat = "3"
                End Select
                .IDNo = Me.IdentiferComboBox.Text
                .ColLineNo = Me.LineTextBox.Text
                ' Converts the one-based display value back to zero-based storage, so typing "5"
                ' stores 4.
                .Start = UnstructureFileConverterCommonFunc.IntegerParse(Me.StartTextBox.Text) - 1
                .ColLength = Me.LengthTextBox.Text
                .DelimColNo = Me.DelimColNoTextBox.Text
                .Delimiter = Me.DelimiterComboBox.Text
                .TextQualifier = Me.TextQualifierComboBox.Text
            End With

            Return True
        End If

    End Function

    Private Sub ucColumnsProperty_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Caches the hosting form so the late-bound parent calls in the handlers have a target.
        ' ParentForm is only known once the control is placed on a form.
        _parentForm = Me.ParentForm()
    End Sub

    ''' <summary>
    ''' Digit filtering for every numeric box goes through the shared helper, so these boxes follow
    ''' one rule.
    ''' </summary>
    Private Sub NumericKeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LineTextBox.KeyPress, LengthTextBox.KeyPress, StartTextBox.KeyPress, DelimColNoTextBox.KeyPress, ColumnNoTextbox.KeyPress
        UnstructureFileConverterCommonFunc.NumericTextBox_Validate(sender, e, False, 10, 0, True)
    End Sub

    ''' <summary>
    ''' Writes the format back live only for multiline columns ("M"). For other data types the new
    ''' format reaches the column only through CloseEdit.
    ''' </summary>
    Private Sub DataFormatChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataFormatComboBox.SelectedIndexChanged
        If _isStillFillData Then
            Exit Sub
        End If

        If Me.column.ColDataType <> "M" Then
            Exit Sub
        End If

        Me.column.DataFormat = Me.DataFormatComboBox.Text
        _parentForm.RefreshPaintScreen()


    End Sub

    Private Sub MultiLineEndChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles MultiLineEndComboBox.TextChanged
        If _isStillFillData Then
            Exit Sub
        End If
        Me.column.MultiLineEnd = Me.MultiLineEndComboBox.Text
        _parentForm.RefreshPaintScreen()
    End Sub

    Private Sub StartPointChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartTextBox.TextChanged
        If _isStillFillData Then
            Exit Sub
        End If

        ' An empty box is skipped instead of being stored as -1, so the column keeps its last
        ' start while the user retypes.
        If Me.StartTextBox.Text = "" Then
            Exit Sub
        End If

        Me.column.Start = UnstructureFileConverterCommonFunc.IntegerParse(Me.StartTextBox.Text) - 1
        _parentForm.RefreshPaintScreen()


    End Sub

    ''' <summary>
    ''' The old error is cleared before the fill guard. This lets FillData reset the Length error
    ''' with a direct call.
    ''' </summary>
    Private Sub LengthPointChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles LengthTextBox.TextChanged
        Me.erroProvider.SetError(sender, "")

        If _isStillFillData Then
            Exit Sub
        End If

        If Me.LengthTextBox.Text = "" Then
            Me.erroProvider.SetError(sender, "Length cannot be blank!")
        Else
            Try
                ' For example, "0" or "-3" gives the less-than-one error, and "abc" makes Parse
                ' throw, which gives the valid-number error.
                If Not Integer.Parse(Me.LengthTextBox.Text) > 0 Then
                    Me.erroProvider.SetError(sender, "Length cannot be less than one!")
                End If
            Catch ex As Exception
                Me.erroProvider.SetError(sender, "Length must be a valid number!")
            End Try

        End If

        ' Writes the length back even when it is invalid. The error stays on the ErrorProvider,
        ' and CloseEdit will not finish while it is set.
        Me.column.ColLength = UnstructureFileConverterCommonFunc.IntegerParse(Me.LengthTextBox.Text)

        _parentForm.RefreshPaintScreen()
    End Sub

    ''' <summary>
    ''' Only sets or clears the name error; the name itself reaches the column in CloseEdit. The
    ''' parent's CanUseNewName decides whether the name clashes under the selected identifier.
    ''' </summary>
    Private Sub ColumnNameChnage(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameTextBox.TextChanged

        If _isStillFillData Then
            Exit Sub
        End If
        If Me.NameTextBox.Text = "" Then
            Me.erroProvider.SetError(sender, "Column name cannot be blank!")
        Else
            If _parentForm.CanUseNewName("Column", Me.column, Me.OriginalColumnName, Me.OriginalIdNo, Me.NameTextBox.Text, Me.IdentiferComboBox.Text) Then
                Me.erroProvider.SetError(sender, "")
            Else
                Me.erroProvider.SetError(sender, "Column name cannot be repeated under the same identifer!")
            End If

        End If
    End Sub

    ''' <summary>
    ''' When the parent refuses, the combo is set back to column.IDNo. column.IDNo is only updated when
    ''' ColumnChangeIdentifier returns True.
    ''' </summary>
    Private Sub IdentiferNoChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles IdentiferComboBox.SelectedIndexChanged
        If _isStillFillData Then
            Exit Sub
        End If
        ' Keeps the chosen identifier before asking the parent, because the refusal branch below
        ' overwrites the combo text.
        Dim originalIdentifer As String = Me.IdentiferComboBox.Text
        If _parentForm.ColumnChangeIdentifier(Me.IdentiferComboBox.Text) Then
            Me.column.IDNo = originalIdentifer
            ' Changing the identifier can create or remove a name clash, so the name check is run
            ' again here.
            If _parentForm.CanUseNewName("Column", Me.column, Me.OriginalColumnName, Me.OriginalIdNo, Me.NameTextBox.Text, Me.IdentiferComboBox.Text) Then
                Me.erroProvider.SetError(NameTextBox, "")
            Else
                Me.erroProvider.SetError(NameTextBox, "This column name can't be same in same identifier!")
            End If

            ' Sequence is valid only under an identifier whose IDType is "H", so the data type
            ' check must follow the identifier change.
            If Me.FindIdentifierObject(originalIdentifer).IDType <> "H" And Me.DataTypeComboBox.Text = "Sequence" Then
                Me.erroProvider.SetError(Me.DataTypeComboBox, "Sequence Data Type is only allowed for Header Identifier.")
            Else
                Me.erroProvider.SetError(Me.DataTypeComboBox, "")
            End If
        Else
            ' Raises the fill flag while the combo is set back, so the SelectedIndexChanged raised
            ' by that change exits at once instead of asking the parent again.
            _isStillFillData = True
            Me.IdentiferComboBox.Text = Me.column.IDNo
            _isStillFillData = False
        End If


    End Sub

    ''' <summary>
    ''' A blank or non-numeric value is stored as whatever IntegerParse returns for it, and the
    ''' preview is repainted straight away.
    ''' </summary>
    Private Sub LineNoChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineTextBox.TextChanged
        If _isStillFillData Then
            Exit Sub
        End If
        Me.column.ColLineNo = UnstructureFileConverterCommonFunc.IntegerParse(Me.LineTextBox.Text)
        _parentForm.RefreshPaintScreen()
    End Sub

    Private Sub ColumnNoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColumnNoTextbox.TextChanged

        If _isStillFillData Then
            Exit Sub
        End If
        Me.column.ColNo = UnstructureFileConverterCommonFunc.IntegerParse(Me.ColumnNoTextbox.Text)
        _parentForm.RefreshPaintScreen()
    End Sub

    ''' <summary>
    ''' Has no fill guard, so it also runs during FillData. When TryParse fails, DelimColNo stays 0,
    ''' which disables the delimiter and qualifier controls.
    ''' </summary>
    Private Sub DelimColNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelimColNoTextBox.TextChanged
        Dim DelimColNo As Integer = 0
        Integer.TryParse(Me.DelimColNoTextBox.Text, DelimColNo)
        Me.DelimiterLabel.Enabled = (DelimColNo > 0)
        Me.DelimiterComboBox.Enabled = (DelimColNo > 0)
        Me.TextQualifierLabel.Enabled = (DelimColNo > 0)
        Me.TextQualifierComboBox.Enabled = (DelimColNo > 0)

        ' Only the exact text "0" clears the delimiter and qualifier. A blank box disables those
        ' controls but keeps their text.
        If Me.DelimColNoTextBox.Text = "0" Then
            Me.DelimiterComboBox.Text = ""
            Me.TextQualifierComboBox.Text = ""
        End If
    End Sub

    Private Sub NumericZeroValidate(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DelimColNoTextBox.Validating, LengthTextBox.Validating, LineTextBox.Validating
    End Sub

    ''' <summary>
    ''' Passes 1 as the default value to the shared helper for the start and column-number boxes,
    ''' which are both one-based.
    ''' </summary>
    Private Sub NumericOneValidate(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles StartTextBox.Validating, ColumnNoTextbox.Validating
        UnstructureFileConverterCommonFunc.NumericTextBox_DefaultValue(sender, 1)
    End Sub

    Private Sub NotAllowSpecialCharacter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NameTextBox.KeyPress
        ' Letters, digits, whitespace and control keys such as Backspace pass. Any other typed
        ' character is swallowed by setting Handled.
        If Not (Char.IsDigit(e.KeyChar) Or Char.IsLetter(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsWhiteSpace(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the format and multiline-end lists for a data type caption and selects their first
    ''' entries. Date and Sequence add no formats.
    ''' </summary>
    Private Sub FillDataFormat(ByVal DataType As String)
        Me.DataFormatComboBox.Items.Clear()
        Me.MultiLineEndComboBox.Items.Clear()
        Select Case DataType
            Case "Text"
                Me.DataFormatComboBox.Items.Add("Trim")
                Me.DataFormatComboBox.Items.Add("Raw")
                Me.DataFormatComboBox.SelectedIndex = 0
            Case "Numeric"
                Me.DataFormatComboBox.Items.Add(".")
                Me.DataFormatComboBox.Items.Add(",")
                Me.DataFormatComboBox.SelectedIndex = 0
            Case "Multiline"
                Me.DataFormatComboBox.Items.Add("Clip")
                Me.DataFormatComboBox.Items.Add("Line")
                Me.DataFormatComboBox.SelectedIndex = 0
                Me.MultiLineEndComboBox.Items.Add("Any Identifier")
                Me.MultiLineEndComboBox.Items.Add("Identifier n, m, …")
                Me.MultiLineEndComboBox.Items.Add("Blank Line")
                Me.MultiLineEndComboBox.SelectedIndex = 0
        End Select

        ' Date has no format choice, and Sequence has no source position, so the line, start,
        ' length and delimiter-column boxes are disabled for Sequence.
        Me.DataFormatLabel.Enabled = (DataType <> "Date")
        Me.DataFormatComboBox.Enabled = (DataType <> "Date")
        Me.LineTextBox.Enabled = (DataType <> "Sequence")
        Me.StartTextBox.Enabled = (DataType <> "Sequence")
        Me.LengthTextBox.Enabled = (DataType <> "Sequence")
        Me.DelimColNoTextBox.Enabled = (DataType <> "Sequence")
        Me.MultiLineEndComboBox.Enabled = (DataType = "Multiline")

        Select Case fileType
            Case "F"
                Me.MultiLineEndLabel.Enabled = (DataType = "Multiline")
            Case "D", "E"
                Me.MultiLineEndLabel.Enabled = (DataType <> "Sequence")
                Me.ColumnNoTextbox.Enabled = (DataType <> "Sequence")
                ' In delimited files ("D" or "E") a Sequence column takes no column number, so the
                ' box is blanked.
                If DataType = "Sequence" Then
                    Me.ColumnNoTextbox.Text = ""
                End If
        End Select
    End Sub

    Private Sub DataTypeChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataTypeComboBox.SelectedIndexChanged

        If _isStillFillData Then
            Exit Sub
        End If

        ' The lists are rebuilt first so the new data type's default format is selected, then the
        ' code below is written to the column.
        Me.FillDataFormat(Me.DataTypeComboBox.Text)
        Select Case Me.DataTypeComboBox.Text
            Case "Text"
                Me.column.ColDataType = "T"
            Case "Numeric"
                Me.column.ColDataType = "N"
            Case "Date"
                Me.column.ColDataType = "D"
            Case "Multiline"
                Me.column.ColDataType = "M"
            Case "Sequence"
                Me.column.ColDataType = "S"
        End Select

        ' The same Sequence rule as in FillData and IdentiferNoChange. It is checked again here
        ' because the data type just changed.
        If Me.FindIdentifierObject(Me.IdentiferComboBox.Text).IDType <> "H" And Me.DataTypeComboBox.Text = "Sequence" Then
            Me.erroProvider.SetError(Me.DataTypeComboBox, "Sequence Data Type is only allowed for Header Identifier.")
        Else
            Me.erroProvider.SetError(Me.DataTypeComboBox, "")
        End If


        _parentForm.RefreshPaintScreen()
    End Sub

    Private Sub RepeatOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepeatComboBox.SelectedIndexChanged
        If _isStillFillData Then
            Exit Sub
        End If

        ' Index 3 of the repeat list is allowed only for identifiers whose IDType is "H".
        If Me.FindIdentifierObject(Me.IdentiferComboBox.Text).IDType <> "H" And Me.RepeatComboBox.SelectedIndex = 3 Then
            Me.erroProvider.SetError(Me.RepeatComboBox, "The selected Repeat option is only allowed for Header Identifier.")
        Else
            Me.erroProvider.SetError(Me.RepeatComboBox, "")
        End If

        _parentForm.RefreshPaintScreen()
    End Sub

    ''' <summary>
    ''' Finds the first identifier whose IDNo matches by scanning in order. On a match it returns it
    ''' and sets IndexParameter to its position; otherwise it returns Nothing and leaves
    ''' IndexParameter unchanged.
    ''' </summary>
    Public Function FindIdentifierObject(ByVal IDNoParameter As String, Optional ByRef IndexParameter As Integer = 0) As Identifier
        Dim index As Integer
        For index = 0 To Me._IdentifierCollection.Count - 1
            With Me._IdentifierCollection.Item(index)
                If .IDNo = IDNoParameter Then
                    IndexParameter = index
                    Return Me._IdentifierCollection.Item(index)
                End If
            End With
        Next

        Return Nothing
    End Function
    
End Class
