' A DataGridView column whose cells are edited through a combo box that accepts typed text as well
' as list choices. The column accepts only DataGridViewComboCell templates and always reports
' itself as writable. The cell treats both its value and its formatted value as strings and names
' DataGridViewComboEditingControl as its editor. When editing starts, the cell gives the control
' the grid and the initial text, and stores that value in SelectedItemPersistent so AddItems can
' select it again after refilling the list. Every text change marks the grid's current cell dirty,
' and the grid reads the control's Text back as the cell value.
Imports System.ComponentModel

Public Class DataGridViewEditableComboBoxColumn
    Inherits DataGridViewColumn

    Public Sub New()
        ' The template cell passed to the base constructor is what new rows of this column are
        ' created from.
        MyBase.New(New DataGridViewComboCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is let through. Any cell that is not a DataGridViewComboCell or a subclass
            ' of it is rejected, and that includes a plain DataGridViewComboBoxCell.
            If value IsNot Nothing AndAlso Not GetType(DataGridViewComboCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("DataGridViewComboCell is expected")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns False and the setter discards its value, so setting ReadOnly to
    ''' True has no effect on this column.
    ''' </summary>
    Public Overrides Property [ReadOnly]() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'do Nothing
        End Set
    End Property
End Class

Public Class DataGridViewComboCell
    Inherits DataGridViewComboBoxCell

    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(DataGridViewComboEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property FormattedValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    ''' <summary>
    ''' The value is returned as it is, without matching it against Items. This lets typed text that
    ''' matches no list entry still display. A Nothing value shows cellStyle.NullValue.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        If value IsNot Nothing Then
            Return value
        Else
            Return cellStyle.NullValue
        End If
    End Function

    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As TypeConverter) As Object
        ' DirectCast throws InvalidCastException for a non-String formatted value, and lets
        ' Nothing through as Nothing.
        Return DirectCast(formattedValue, String)
    End Function

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        ' If the grid's editing control is some other type, TryCast yields Nothing and the rest of
        ' the setup is skipped.
        Dim comboEditingControl As DataGridViewComboEditingControl = TryCast(Me.DataGridView.EditingControl, DataGridViewComboEditingControl)

        If comboEditingControl IsNot Nothing Then
            ' Mono hands the control its grid only after this, and the text set below needs it.
            comboEditingControl.EditingControlDataGridView = Me.DataGridView
            ' DropDown lets the user type text that is not in the list. A later call to AddItems
            ' switches the style to DropDownList.
            comboEditingControl.DropDownStyle = ComboBoxStyle.DropDown
            If initialFormattedValue IsNot Nothing Then
                ' Setting Text raises TextChanged, which marks the cell dirty through the grid
                ' reference assigned just above.
                comboEditingControl.Text = initialFormattedValue.ToString()
                ' The value is kept here so AddItems can select it again after it clears and
                ' refills Items.
                comboEditingControl.SelectedItemPersistent = initialFormattedValue
            End If
        End If
    End Sub
End Class

Public Class DataGridViewComboEditingControl
    Inherits ComboBox
    Implements IDataGridViewEditingControl

    Private _dataGridView As DataGridView
    Private _rowIndex As Integer
    ''' <summary>
    ''' This is the dirty flag the grid reads through EditingControlValueChanged.
    ''' </summary>
    Private _valueChanged As Boolean
    Private _valueSelectedPersistent As Object

    Public Property SelectedItemPersistent() As Object
        Get
            Return _valueSelectedPersistent
        End Get
        Set(ByVal value As Object)
            _valueSelectedPersistent = value
        End Set
    End Property

#Region "IDataGridViewEditingControl Members"

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return _dataGridView
        End Get
        Set(ByVal value As DataGridView)
            _dataGridView = value
        End Set
    End Property

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' I think Text property suits better here instead of SelectedItem
            Return Text
        End Get
        Set(ByVal value As Object)
            ' CStr turns Nothing into an empty string, so a null value clears the text.
            Text = CStr(value)
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _rowIndex
        End Get
        Set(ByVal value As Integer)
            _rowIndex = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return _valueChanged
        End Get
        Set(ByVal value As Boolean)
            _valueChanged = value
            ' This needs EditingControlDataGridView to be set first, because the grid is notified
            ' through that reference.
            If value Then
                _dataGridView.NotifyCurrentCellDirty(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returning True keeps the key in the combo box, and returning False lets the grid handle it.
    ''' For example, Down with the list closed returns False, so the grid moves to the next row,
    ''' while Down with the list open returns True and moves within the list.
    ''' </summary>
    Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        If keyData = Keys.F5 Then
            Return True
        ' We should be able to write any strins
        ElseIf keyData = Keys.None And Me.Enabled Then
            Return True
        ' We don't need any cursor keys, because the combobox will be probably 
        ' used as a whole only and no as a text field
        ElseIf keyData = Keys.Down And Not DroppedDown Then
            Return False
        ElseIf keyData = Keys.Up And Not DroppedDown Then
            Return False
        ElseIf keyData = Keys.Right And Not DroppedDown Then
            Return True
        ElseIf keyData = Keys.Left And Not DroppedDown Then
            Return True
        ElseIf keyData = Keys.End And Not DroppedDown Then
            Return True
        ElseIf keyData = Keys.Home And Not DroppedDown Then
            Return True
        ElseIf keyData = Keys.Escape And DroppedDown Then
            Return True
        ElseIf keyData = Keys.Down And DroppedDown Then
            Return True
        ElseIf keyData = Keys.Up And DroppedDown Then
            Return True
        Else
            ' Enter commits the edit right away and then still returns True.
            If keyData = Keys.Enter Then
                _dataGridView.EndEdit()
            End If
            ' Masking with KeyCode removes modifier bits, so Shift+Tab goes to the grid just as
            ' Tab does. Escape with the list closed also goes to the grid, which cancels the edit.
            If (keyData And Keys.KeyCode) = Keys.Tab OrElse keyData = Keys.Escape Then
                Return False
            End If
            Return True
        End If
    End Function

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The list opens as soon as editing starts, but only when there are items to show.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' Place here code to execute immediately before the editing control
        ' is displayed. 
        If Items.Count > 0 Then
            DroppedDown = True
        Else
            DroppedDown = False
        End If
        System.Windows.Forms.Cursor.Current = EditingPanelCursor
    End Sub

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return EditingControlFormattedValue
    End Function

    ''' <summary>
    ''' This fires for programmatic Text changes as well as typing, so any text change marks the
    ''' cell dirty.
    ''' </summary>
    Private Sub DataGridViewComboEditingControl_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        EditingControlValueChanged = True
    End Sub
#End Region

    Public Sub AddItems(ByVal arItems As String(), Optional ByVal AddEmptyOption As Boolean = False)
        ' After this, only list entries can be chosen, which ends the free typing set up by
        ' InitializeEditingControl.
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        Me.Items.Clear()

        If AddEmptyOption Then
            ' A single space serves as the selectable empty choice.
            Me.Items.Add(" ")
        End If

        Me.Items.AddRange(arItems)

        ' This restores the value recorded when editing began. If it matches no item, nothing is
        ' selected.
        Me.SelectedItem = SelectedItemPersistent
    End Sub
End Class
