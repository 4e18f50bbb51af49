' Holds what a fixed master template control needs to reach its host form through ContainerForm,
' plus an IsNew flag. Both are plain fields with no checks.
Imports ZALVALIX.Magic.Common
Imports ZALVALIX.Magic.MasterTemplate
Public Class ucMasterTemplateFixedBase
    ''' <summary>
    ''' Protected, so derived controls can use the form directly.
    ''' </summary>
    Protected _parent As frmMasterTemplateFixedBase
    Protected _isNew As Boolean

 
    Public Property ContainerForm() As frmMasterTemplateFixedBase
        Get
            Return _parent
        End Get
        Set(ByVal value As frmMasterTemplateFixedBase)
            _parent = value
        End Set
    End Property
    Public Property IsNew() As Boolean
        Get
            Return _isNew
        End Get
        Set(ByVal value As Boolean)
            _isNew = value
        End Set
    End Property
End Class
