' Holds one row of Excel template data for display and a bindable collection of such rows. Each
' row object stores a row number, template names, a source file, a worksheet name, and enabled and
' draft flags, and its string setters trim their input. The collection builds a single view object
' over itself when it is created.
Imports System.ComponentModel
Imports ZALVALIX.MAGIC.Common
Public Class CommonTemplateExcelList
    Inherits CommonListItem
    Private _rowNo As Integer
    Public Property RowNo() As Integer
        Get
            Return _rowNo
        End Get
        Set(ByVal value As Integer)
            _rowNo = value
        End Set
    End Property

    ''' <summary>
    '''It identifies the template name
    ''' </summary>
    ''' <remarks></remarks>
    Private _commonTemplate As String
    Public Property CommonTemplate() As String
        Get
            Return _commonTemplate
        End Get
        Set(ByVal value As String)
            ' Trimming happens before the value is stored, so " Sheet1 " is saved as "Sheet1",
            ' while Nothing is stored unchanged rather than becoming an empty string.
            If value IsNot Nothing Then value = value.Trim
            _commonTemplate = value
        End Set
    End Property

    Private _outputTemplate As String
    Public Property OutputTemplate() As String
        Get
            Return _outputTemplate
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then value = value.Trim
            _outputTemplate = value
        End Set
    End Property

    Private _sampleSourceFile As String
    ''' <summary>
    ''' Reads and writes the _sampleSourceFile field, so the property name differs from its backing
    ''' field's name.
    ''' </summary>
    Public Property SourceFile() As String
        Get
            Return _sampleSourceFile
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then value = value.Trim
            _sampleSourceFile = value
        End Set
    End Property

    Private _worksheetName As String
    Public Property WorksheetName() As String
        Get
            Return _worksheetName
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then value = value.Trim
            _worksheetName = value
        End Set
    End Property

    Private _isEnabled As Boolean
    Public Property IsEnabled() As Boolean
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            _isEnabled = value
        End Set
    End Property

    Private _isDraft As Boolean
    Public Property IsDraft() As Boolean
        Get
            Return _isDraft
        End Get
        Set(ByVal value As Boolean)
            _isDraft = value
        End Set
    End Property

End Class

Public Class CommonTemplateExcelListCollection
    Inherits BindingList(Of CommonTemplateExcelList)

    ''' <summary>
    ''' The view is created once, with this collection passed as its source, so DefaultView returns
    ''' that same instance each time.
    ''' </summary>
    Private _bndListView As New BindingListViewCommon(Of CommonTemplateExcelList)(Me)
    Public ReadOnly Property DefaultView() As BindingListViewCommon(Of CommonTemplateExcelList)
        Get
            Return _bndListView
        End Get
    End Property

End Class
