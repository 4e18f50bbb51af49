' Holds, for controls that derive from it, the hosting frmViewFromDB and a new-record flag, each
' as a plain property over a protected field that subclasses can also use directly.
Imports ZALVALIX.MAGIC.Common

Public Class ucViewDBBase
    Protected _parent As frmViewFromDB
    Protected _isNew As Boolean

    Public Property ContainerForm() As frmViewFromDB
        Get
            Return Me._parent
        End Get
        Set(ByVal value As frmViewFromDB)
            Me._parent = value
        End Set
    End Property

    Public Property IsNew() As Boolean
        Get
            Return Me._isNew
        End Get
        Set(ByVal value As Boolean)
            Me._isNew = value
        End Set
    End Property

End Class
