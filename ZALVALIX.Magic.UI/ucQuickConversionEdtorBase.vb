''' <summary>
''' Base class for Quick Conversion edition controls
''' </summary>
Public Class ucQuickConversionEdtorBase

    ''' <summary>
    ''' Shared by the editor controls. It holds the host form and a new-or-edit flag.
    ''' </summary>
    Protected _parent As frmQucikConversionEditor
    Protected _isNew As Boolean

    ''' <summary>
    ''' Stays Nothing until the host form assigns it.
    ''' </summary>
    Public Property ContainerForm() As frmQucikConversionEditor
        Get
            Return _parent
        End Get
        Set(ByVal value As frmQucikConversionEditor)
            _parent = value
        End Set
    End Property

    '''<summary>
    '''True if create new conversion, false if edit selected row
    '''</summary>
    Public Property IsNew() As Boolean
        Get
            Return _isNew
        End Get

        Set(ByVal value As Boolean)
            _isNew = value
        End Set
    End Property

End Class
