' Describes one row of a text template listing (row number, common and output template names,
' source file, and enabled and draft flags), plus a bindable list of such rows with a view over
' it. String setters trim surrounding whitespace, and no setter raises change notifications.
Imports ZALVALIX.MAGIC.Common
Public Class TextTemplateList

    Inherits CommonListItem

    Private _rowno As Integer
    Private _commontemplate As String
    Private _outputtemplate As String

    Private _sourcefile As String
    Private _isenabled As Boolean
    Private _isdraft As Boolean

    Public Sub New()

    End Sub

    Public Property RowNo() As Integer
        Get
            Return _rowno
        End Get
        Set(ByVal value As Integer)
            _rowno = value
        End Set
    End Property

    Public Property CommonTemplate() As String
        Get
            Return _commontemplate
        End Get

        Set(ByVal value As String)
            ' Nothing is stored as Nothing; any other value loses its surrounding whitespace
            ' before it is kept.
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            _commontemplate = value
        End Set
    End Property

    Public Property OutputTemplate() As String
        Get
            Return _outputtemplate
        End Get

        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            _outputtemplate = value
        End Set
    End Property


    Public Property SourceFile() As String
        Get
            Return _sourcefile
        End Get

        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.Trim()
            End If
            _sourcefile = value
        End Set
    End Property

    ''' <summary>
    ''' IsEnabled and IsDraft are independent flags; nothing here checks one against the other.
    ''' </summary>
    Public Property IsEnabled() As Boolean
        Get
            Return _isenabled
        End Get
        Set(ByVal value As Boolean)
            _isenabled = value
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

End Class

''' <summary>
''' A plain BindingList of rows. The BindingListViewCommon view is built over this same list and
''' returned unchanged by DefaultView.
''' </summary>
Public Class TextTemplateListCollection
    Inherits System.ComponentModel.BindingList(Of TextTemplateList)

#Region " Initialization "

    Private _bndListView As BindingListViewCommon(Of TextTemplateList)

    Public Sub New()
        Me._bndListView = New BindingListViewCommon(Of TextTemplateList)(Me)
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property DefaultView() As BindingListViewCommon(Of TextTemplateList)
        Get
            Return Me._bndListView
        End Get
    End Property

#End Region

End Class
