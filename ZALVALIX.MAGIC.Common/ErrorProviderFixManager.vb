Imports System.Reflection

''' <summary>
''' Hooks the tool tip windows of an ErrorProvider with ErrorProviderNativeWindowHook, and hooks a
''' window again once its hook has let it go (_blnTrigerRefresh).
''' </summary>
Public Class ErrorProviderFixManager
    Implements IDisposable

    Private _errorProvider As ErrorProvider
    Private _hooks As New Dictionary(Of IntPtr, ErrorProviderNativeWindowHook)
    Private WithEvents _timer As New Timer

    Public Sub New(ByVal errorProvider As ErrorProvider)
        _errorProvider = errorProvider
        _timer.Interval = 500
        _timer.Start()
    End Sub

    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        ' The provider keeps its error windows in the private "windows" table; each holds its tool
        ' tip window in "tipWindow". Where these are absent nothing is hooked.
        Dim windows As ICollection = TryCast(GetField(_errorProvider, "windows"), IDictionary)?.Values
        If windows Is Nothing Then Exit Sub
        For Each errorWindow As Object In windows
            Dim tipWindow As NativeWindow = TryCast(GetField(errorWindow, "tipWindow"), NativeWindow)
            If tipWindow Is Nothing OrElse tipWindow.Handle = IntPtr.Zero Then Continue For
            Dim hook As ErrorProviderNativeWindowHook = Nothing
            If _hooks.TryGetValue(tipWindow.Handle, hook) AndAlso Not hook._blnTrigerRefresh Then Continue For
            hook = New ErrorProviderNativeWindowHook
            hook.AssignHandle(tipWindow.Handle)
            _hooks(tipWindow.Handle) = hook
        Next
    End Sub

    Private Shared Function GetField(ByVal target As Object, ByVal name As String) As Object
        If target Is Nothing Then Return Nothing
        Dim field As FieldInfo = target.GetType.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        If field Is Nothing Then Return Nothing
        Return field.GetValue(target)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
        For Each hook As ErrorProviderNativeWindowHook In _hooks.Values
            hook.ReleaseHandle()
        Next
        _hooks.Clear()
    End Sub

End Class
