''' <summary>
''' A TextBox that takes digits only. Its text is bound through the String property Number.
''' </summary>
Public Class NumberBox
    Inherits System.Windows.Forms.TextBox

    <System.ComponentModel.Bindable(True)> _
    Public Property Number() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Control keys such as Backspace pass; any other key that is no digit is dropped.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
        OnNumberChanged(e)
    End Sub

    ''' <summary>
    ''' Raised with TextChanged, so that a binding on Number writes back as the user types.
    ''' </summary>
    Public Event NumberChanged As System.EventHandler

    Protected Overridable Sub OnNumberChanged(ByVal e As System.EventArgs)
        RaiseEvent NumberChanged(Me, e)
    End Sub
End Class
