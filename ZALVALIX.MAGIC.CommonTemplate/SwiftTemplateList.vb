''' <summary>
''' One template entry for a list, holding a row number, three text settings and enabled and draft
''' flags, built on CommonListItem. The text setters trim surrounding whitespace before storing a
''' value, while the number and flags are stored unchanged.
''' </summary>
Public Class SwiftTemplateList : Inherits Common.CommonListItem

#Region "Fields and variables"
    Private _rowno As Integer
    Private _swifttemplate As String
    Private _outputtemplate As String
    Private _sourcefile As String
    Private _isenabled As Boolean
    Private _isdraft As Boolean

#End Region

#Region "Properties and Methods"


    Public Property RowNo() As Integer
        Get
            Return _rowno
        End Get
        Set(ByVal value As Integer)
            _rowno = value
        End Set
    End Property

    Public Property SwiftTemplate() As String
        Get
            Return _swifttemplate
        End Get
        Set(ByVal value As String)
            ' The null check lets Nothing be stored as is instead of calling Trim on it, so "  x "
            ' reads back as "x" and Nothing reads back as Nothing.
            If value IsNot Nothing Then value = value.Trim()

            ' update property value
            _swifttemplate = value
        End Set
    End Property

    Public Property OutputTemplate() As String
        Get
            Return _outputtemplate
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then value = value.Trim()

            ' update property value
            _outputtemplate = value
        End Set
    End Property

    Public Property SourceFile() As String
        Get
            Return _sourcefile
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then value = value.Trim()

            ' update property value
            _sourcefile = value
        End Set
    End Property

    ''' <summary>
    ''' Both flags are False until set.
    ''' </summary>
    Public Property IsEnabled() As Boolean
        Get
            Return _isenabled
        End Get
        Set(ByVal Value As Boolean)
            _isenabled = Value
        End Set
    End Property

    Public Property IsDraft() As Boolean
        Get
            Return _isdraft
        End Get
        Set(ByVal value As Boolean)
            _isdraft = value
        End Set
    End Property

#End Region

End Class
