Imports System.Resources
Imports System.Drawing
Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ZALVALIX.Magic.UI.ucCommonTemplateExcelBase

#Region "Variables"

    Private _templateObj As New CommonTemplateExcelDetailCollection
    ''' <summary>
    ''' Shared, so all instances use one manager. Lookups fail at run time if this base name doesn't
    ''' match a resource embedded in the assembly holding ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIX.MAGIC.Common.ZALVALIXExceptionManager).Assembly)

    Private msgCaption As String = "Generate Common Transaction Template - Excel"

    'check view
    Public isView As Boolean = False

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose, not from the finalizer, and are
        ' Nothing when the designer created none.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Always called, so the base control still frees its handle.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

End Class
