' Defines a flat summary row for a master template and a bindable list of such rows. The row keeps
' name, description, output format, status, encryption, draft and fixed flags, with no change
' events and no validation. MasterTemplateNonFixed.SaveToFile2 fills one row from a full template,
' sets IsFixed to False, and stores the row's serialized XML next to the encrypted template.
Imports ZALVALIX.MAGIC.Common
Imports System.ComponentModel

Public Class MasterTemplateList
    Inherits CommonListItem

    '-----------------------------------------------------------
    ' Members
    '-----------------------------------------------------------
    Private _templateName As String
    Private _description As String
    Private _outputFormat As String
    Private _templateStatus As Boolean
    Private _encryptCustomerOutputFile As Boolean
    Private _isDraft As Boolean
    Private _isFixed As Boolean

    '-----------------------------------------------------------
    ' Public Properties
    '-----------------------------------------------------------
    Public Property TemplateName() As String
        Get
            Return _templateName
        End Get
        Set(ByVal Value As String)
            ' Strings are trimmed on set, but Nothing is kept as Nothing; for example " Daily " is
            ' stored as "Daily".
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            _templateName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            _description = Value
        End Set
    End Property

    Public Property OutputFormat() As String
        Get
            Return _outputFormat
        End Get
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                Value = Value.Trim
            End If
            _outputFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' The Boolean setters store the value as given and raise no change notification.
    ''' </summary>
    Public Property TemplateStatus() As Boolean
        Get
            Return _templateStatus
        End Get
        Set(ByVal Value As Boolean)
            _templateStatus = Value
        End Set
    End Property

    Public Property EncryptCustomerOutputFile() As Boolean
        Get
            Return _encryptCustomerOutputFile
        End Get
        Set(ByVal Value As Boolean)
            _encryptCustomerOutputFile = Value
        End Set
    End Property

    Public Property IsDraft() As Boolean
        Get
            Return _isDraft
        End Get
        Set(ByVal value As Boolean)
            _isDraft = value
        End Set
    End Property

    ''' <summary>
    ''' Separates fixed from non-fixed templates in the summary; the non-fixed save path always
    ''' writes False here.
    ''' </summary>
    Public Property IsFixed() As Boolean
        Get
            Return _isFixed
        End Get
        Set(ByVal value As Boolean)
            _isFixed = value
        End Set
    End Property

End Class

''' <summary>
''' Inherits BindingList, so adding or removing rows raises list-changed events for bound controls.
''' </summary>
Public Class MasterTemplateListCollection
    Inherits BindingList(Of MasterTemplateList)

    '-----------------------------------------------------------
    ' Members
    '-----------------------------------------------------------
    Private _bndListView As BindingListViewCommon(Of MasterTemplateList) = _
                      New BindingListViewCommon(Of MasterTemplateList)(Me)

    '-----------------------------------------------------------
    ' Public Properties
    '-----------------------------------------------------------
    Public ReadOnly Property DefaultView() As BindingListViewCommon(Of MasterTemplateList)
        Get
            ' The view wraps this same list instance and is created together with it, so
            ' DefaultView is never Nothing.
            Return _bndListView
        End Get
    End Property

End Class
