' ErrorProviderFixed is an ErrorProvider that creates an ErrorProviderFixManager for itself in
' each constructor and disposes it before the base class. ErrorProviderNativeWindowHook is a
' NativeWindow subclass that counts consecutive &H407 messages. On the fourth one in a row it
' detaches from the window and sets a refresh flag.
Imports System.Windows.Forms
Imports System.Reflection

''' <summary>
''' Fixed ErrorProvider
''' </summary>
''' <remarks></remarks>
Public Class ErrorProviderFixed
    Inherits ErrorProvider

    Private _toolTipFix As ErrorProviderFixManager = Nothing

    Public Sub New()
        MyBase.New()
        _toolTipFix = New ErrorProviderFixManager(Me)
        ' Only the parameterless constructor turns blinking off; the other two keep the base
        ' BlinkStyle.
        Me.BlinkStyle = ErrorBlinkStyle.NeverBlink
    End Sub

    Public Sub New(ByVal parentControl As ContainerControl)
        MyBase.New(parentControl)
        _toolTipFix = New ErrorProviderFixManager(Me)
    End Sub

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
        _toolTipFix = New ErrorProviderFixManager(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        _toolTipFix.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>
''' Use Native Window intercept and fix TooTip Native Window "Access Denied Bug"
''' </summary>
''' <remarks></remarks>
Public Class ErrorProviderNativeWindowHook
    Inherits NativeWindow

    Private _int407Count As Integer = 0
    ''' <summary>
    ''' Friend, so other code in the assembly can see that the handle was released.
    ''' </summary>
    Friend _blnTrigerRefresh As Boolean = False

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = &H407 Then
            _int407Count += 1
            ' Any other message resets the count, so only an unbroken run reaching the fourth
            ' &H407 releases the handle.
            If _int407Count > 3 Then
                Me.ReleaseHandle()
                _blnTrigerRefresh = True
            End If

        Else
            _int407Count = 0
        End If
        MyBase.WndProc(m)
    End Sub

End Class
