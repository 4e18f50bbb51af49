' Base user control that holds its hosting frmGCMSMTBase. The owner sets it through ContainerForm
' before derived controls' handlers use it.
Option Explicit On
Option Strict On
Option Compare Binary

Public Class ucGCMSMTBase
    Inherits System.Windows.Forms.UserControl

    Protected _parent As frmGCMSMTBase
    Public Property ContainerForm() As frmGCMSMTBase
        Get
            Return _parent
        End Get
        Set(ByVal Value As frmGCMSMTBase)
            _parent = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
