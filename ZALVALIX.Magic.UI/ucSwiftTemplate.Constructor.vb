Imports System.Windows.Forms
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.GCMS_MT

Partial Public Class ucSwiftTemplate
    Inherits ucSwiftTemplateBase

    ''' <summary>
    ''' Shared, so every instance reads messages through one manager; resources are looked up in the
    ''' assembly that defines ZALVALIXExceptionManager.
    ''' </summary>
    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    Private _dataList As New SwiftTemplateCollection

    Public Sub New()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Skipped on the finalizer path, where managed components must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
