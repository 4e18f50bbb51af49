' Shows a short error message beside a warning icon, with an optional detailed text box that the
' Details button expands or collapses. Both properties read and write the controls' text directly.
' The button caption doubles as the expanded or collapsed state, and the window is locked to a
' 150-pixel height when collapsed or a 290-pixel height when expanded. Load always starts it
' collapsed.
Imports System
Public Class ErrorWindow

    Public Property BriefErrorMessage() As String
        Get
            Return lblBriefErrorMessage.Text
        End Get
        Set(ByVal Value As String)
            lblBriefErrorMessage.Text = Value
        End Set
    End Property

    Public Property DetailedErrorMessage() As String
        Get
            Return txtDetailedErrorMessage.Text
        End Get
        Set(ByVal Value As String)
            txtDetailedErrorMessage.Text = Value
        End Set
    End Property

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Dispose()
    End Sub

    Private Sub btnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetails.Click
        ' The caption is the only record of the state, so these strings must match those set in
        ' Load and below.
        If btnDetails.Text = "&Details <<" Then
            btnDetails.Text = "&Details >>"
            txtDetailedErrorMessage.Visible = False

            ' Equal minimum and maximum sizes stop the user from resizing the window.
            Me.MaximumSize = New System.Drawing.Size(576, 150)
            Me.MinimumSize = New System.Drawing.Size(576, 150)
        Else
            btnDetails.Text = "&Details <<"
            txtDetailedErrorMessage.Visible = True

            Me.MaximumSize = New System.Drawing.Size(576, 290)
            Me.MinimumSize = New System.Drawing.Size(576, 290)
            Me.Refresh()
        End If
    End Sub

    Private Sub ErrorWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnDetails.Text = "&Details >>"
        txtDetailedErrorMessage.Visible = False

        MaximumSize = New System.Drawing.Size(576, 150)
        MinimumSize = New System.Drawing.Size(576, 150)
    End Sub

    Private Sub picBxErrorImage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBxErrorImage.Paint
        ' Repainted on every Paint event at the box's top-left corner.
        e.Graphics.DrawIcon(System.Drawing.SystemIcons.Warning, 0, 0)
    End Sub
End Class
