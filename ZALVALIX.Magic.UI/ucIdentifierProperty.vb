' A WinForms user control edits one Identifier. FillData copies its ID, type and line offset into
' the controls while a flag mutes the change handlers, and CloseEdit writes the controls back,
' refusing while the ID box shows an error. The host form, captured at Load, is called late-bound
' to check name uniqueness, rename the identifier and repaint. The file type decides whether the
' offset box means a line offset or a column number.
Option Explicit On
Imports System.Windows.Forms
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.CommonTemplate
Public Class ucIdentifierProperty

    Public Property fileType As String
    ''' <summary>
    ''' True only inside FillData, so that programmatic text changes skip validation and live
    ''' write-back.
    ''' </summary>
    Private _isStillFillData As Boolean = False

    Public Property identifier As Identifier = New Identifier

    Public Property OriginalIDNo As String
    ''' <summary>
    ''' Late-bound host that must expose CanUseNewName, RefreshPaintScreen and ChangeIdentifierName.
    ''' </summary>
    Private _parentForm As Object

    Private Sub ucIdentifierProperty_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _parentForm = Me.ParentForm
    End Sub

    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal identifierParameter As Identifier, fileTypeParameter As String)

        ' Runs first so the controls exist before FillData sets them.
        Me.New()

        FillData(identifierParameter, fileTypeParameter)
    End Sub

    ReadOnly Property UserControlType As String
        Get
            Return "Identifier"
        End Get
    End Property

    Private Sub TypeChangeEvent(sender As Object, e As EventArgs) Handles TypeComboBox.SelectedIndexChanged
        ChangeGuiDependOnType()

    End Sub
    Private Sub ChangeGuiDependOnType()
        Select Case fileType
            Case "F"
                LineOffsetLabel.Text = "Line Offset"
                ' For file type F the offset is editable only for Delete identifiers, and it is
                ' reset to 0 on each type change.
                LineOffsetLabel.Enabled = TypeComboBox.Text = "Delete"
                LineOffsetTextBox.Enabled = TypeComboBox.Text = "Delete"
                LineOffsetTextBox.Text = 0
            Case "D", "E"
                LineOffsetLabel.Text = "Column No"
                LineOffsetLabel.Enabled = True
                LineOffsetTextBox.Enabled = True


        End Select
        
    End Sub

    Private Sub NumericKeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LineOffsetTextBox.KeyPress
        NumericTextBox_Validate(sender, e, False, 10, 0, True)
    End Sub

    Private Sub NumericZeroValidate(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles LineOffsetTextBox.Validating
        NumericTextBox_DefaultValue(sender, 0)
    End Sub
    Private Sub IdentifierIDChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IdNoTextBox.TextChanged
        ' Ignore changes made by FillData itself.
        If _isStillFillData = True Then Exit Sub

        If sender.Text = "" Then
            erroProvider.SetError(sender, "Identifier ID cannot be blank!")
        Else

            ' The host form decides whether the typed name clashes with another identifier.
            If _parentForm.CanUseNewName("Identifier", identifier, sender.Text, "", "", "") Then
                erroProvider.SetError(sender, "")
            Else
                erroProvider.SetError(sender, "Identifier ID is already been used!")
            End If
        End If
    End Sub

    Private Sub LineOffsetTextBox_TextChanged(sender As Object, e As EventArgs) Handles LineOffsetTextBox.TextChanged
        If _isStillFillData = True Then Exit Sub
        ' Only D and E files apply the column number at once and repaint; F waits for CloseEdit.
        If fileType = "E" Or fileType = "D" Then
            identifier.LineOffset = IntegerParse(LineOffsetTextBox.Text)
            _parentForm.RefreshPaintScreen()
        End If
    End Sub

    Private Sub NotAllowSpecialCharacter(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles IdNoTextBox.KeyPress
        ' Letters, digits, whitespace and control keys such as Backspace pass; any other key is
        ' discarded.
        If Not (Char.IsDigit(e.KeyChar) Or Char.IsLetter(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsWhiteSpace(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Public Sub RefreshPropertyBox()
        FillData(identifier, fileType)
    End Sub
    Sub FillData(ByVal identifierParameter As Identifier, ByVal fileTypeParameter As String)
        _isStillFillData = True
        identifier = identifierParameter
        IdNoTextBox.Text = identifier.IDNo
        OriginalIDNo = identifier.IDNo

        ' Setting the combo text may run the type handler before fileType is updated, so
        ' ChangeGuiDependOnType runs again below.
        TypeComboBox.Text = GetIdentifierTypeName(identifier.IDType)
        fileType = fileTypeParameter
        ChangeGuiDependOnType()
        ' Set after the GUI update so the stored offset replaces the 0 written for F files.
        LineOffsetTextBox.Text = identifier.LineOffset
        _isStillFillData = False
    End Sub

    Function CloseEdit() As Boolean

        ' Any non-empty error text on the ID box blocks closing.
        If erroProvider.GetError(IdNoTextBox) <> "" Then
            ShowErrorMsg(erroProvider.GetError(IdNoTextBox), erroProvider.GetError(IdNoTextBox))
            Return False
        End If

        ' The host is told the old and new names before the identifier's own IDNo changes.
        _parentForm.ChangeIdentifierName(identifier.IDNo, IdNoTextBox.Text)
        identifier.IDNo = IdNoTextBox.Text

        ' Combo text that matches no case leaves IDType unchanged.
        Select Case TypeComboBox.Text
            Case "Header"
                identifier.IDType = "H"
            Case "Detail"
                identifier.IDType = "D"
            Case "Trailer"
                identifier.IDType = "T"
            Case "Delete"
                identifier.IDType = "X"
        End Select

        identifier.LineOffset = LineOffsetTextBox.Text
        Return True
    End Function

End Class
