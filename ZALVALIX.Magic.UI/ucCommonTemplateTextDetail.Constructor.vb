Imports System.Resources
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

#Region "Constructor"

    Public Sub New()

        ' The Me.InitializeComponent call is required for Windows Forms designer support.
        Me.InitializeComponent()

    End Sub

#End Region

#Region "Private variables"

    ''' <summary>
    ''' Starts as an empty collection rather than Nothing.
    ''' </summary>
    Private _dataList As New CommonTemplateTextDetailCollection

    ''' <summary>
    ''' Shared, so all instances use one manager. The base name is resolved in the assembly defining
    ''' ZALVALIXExceptionManager and must match a resource embedded there.
    ''' </summary>
    Private Shared MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

#End Region

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

End Class
