Imports System.ComponentModel

''' <summary>
''' A row of the quick conversion list: the setup button, its label, the common template and the
''' source format.
''' </summary>
Public Class QuickConversionList
    Inherits CommonListItem
    Public Property ConversionButton() As String
    Public Property QuickConvLabel() As String
    Public Property CommonTemplate() As String
    Public Property SourceFormat() As String
End Class

Public Class QuickConversionListCollection
    Inherits BindingList(Of QuickConversionList)

    Private _bndListView As New BindingListViewCommon(Of QuickConversionList)(Me)
    Public ReadOnly Property DefaultView() As BindingListViewCommon(Of QuickConversionList)
        Get
            Return _bndListView
        End Get
    End Property
End Class
