' A bindable list of SwiftTemplateList items that also exposes, through DefaultView, one view
' object built over the list itself at construction.
Option Explicit On
Option Strict On
Option Infer Off

Public Class SwiftTemplateListCollection
    Inherits System.ComponentModel.BindingList(Of SwiftTemplateList)


#Region "Fields and variables"

    Private _bndListView As New Common.BindingListViewCommon(Of SwiftTemplateList)(Me)

#End Region

#Region "Properties and Methods"

    Public ReadOnly Property DefaultView() As Common.BindingListViewCommon(Of SwiftTemplateList)
        Get
            Return _bndListView
        End Get
    End Property

#End Region

End Class
