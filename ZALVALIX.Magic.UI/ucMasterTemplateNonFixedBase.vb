' Holds the state that the derived non-fixed template control shares: the owning form, reached
' through ContainerForm, and an IsNew flag. The constructor runs InitializeComponent so the
' designer-built controls exist before anything uses them.
Partial Public Class ucMasterTemplateNonFixedBase
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected _parent As frmMasterTemplateNonFixedBase
    Protected _isNew As Boolean
    Public Property ContainerForm() As frmMasterTemplateNonFixedBase
        Get
            Return _parent
        End Get
        Set(ByVal Value As frmMasterTemplateNonFixedBase)
            _parent = Value
        End Set
    End Property

    Public Property IsNew() As Boolean
        Get
            Return _isNew
        End Get
        Set(ByVal Value As Boolean)
            _isNew = Value
        End Set
    End Property

End Class
