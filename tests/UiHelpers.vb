Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.Magic.UI

''' <summary>
''' Helpers of the UI tests: default form instances, controls by name, private handlers.
''' </summary>
Friend Module UiStart

    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>
    ''' The default instance (My.Forms) of the UI's form with that name, on this thread.
    ''' </summary>
    Public Function DefaultForm(ByVal name As String) As Form
        Dim myProject As Type = GetType(frmMain).Assembly.GetType("ZALVALIX.Magic.UI.My.MyProject")
        Dim forms As Object = myProject.GetProperty("Forms", AnyMember).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty(name, AnyMember).GetValue(forms), Form)
    End Function

    ''' <summary>
    ''' Disposes the default instances (My.Forms) this thread made, so that the next test gets new
    ''' ones: a hidden frmMain leaves its MDI children (frmQuickConversion ...) behind when disposed.
    ''' </summary>
    Public Sub DisposeDefaultForms()
        Dim myProject As Type = GetType(frmMain).Assembly.GetType("ZALVALIX.Magic.UI.My.MyProject")
        Dim forms As Object = myProject.GetProperty("Forms", AnyMember).GetValue(Nothing)
        For Each field As FieldInfo In forms.GetType().GetFields(AnyMember)
            Dim form As Form = TryCast(field.GetValue(forms), Form)
            If form IsNot Nothing Then form.Dispose()
        Next
    End Sub

    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Public Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim result As New List(Of Control)
        For Each c As Control In parent.Controls
            result.Add(c)
            result.AddRange(AllControls(c))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Calls a method of the object by name, as its event or caller would.
    ''' </summary>
    Public Function Run(ByVal target As Object, ByVal method As String, ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(method, AnyMember).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Reads a property or field of the object by name.
    ''' </summary>
    Public Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, AnyMember)
        If prop IsNot Nothing Then Return prop.GetValue(target)
        Return target.GetType().GetField(name, AnyMember).GetValue(target)
    End Function

    ''' <summary>
    ''' Sets a My.Settings value of the UI for this run.
    ''' </summary>
    Public Sub SetSetting(ByVal name As String, ByVal value As Object)
        Dim settingsType As Type = GetType(frmMain).Assembly.GetType("ZALVALIX.Magic.UI.My.MySettings")
        Dim settings As Configuration.SettingsBase = CType(settingsType.GetProperty("Default", AnyMember).GetValue(Nothing), Configuration.SettingsBase)
        settings(name) = value
    End Sub

End Module

''' <summary>
''' Answers the modal windows (message boxes, error windows, dialogs) that the code opens on this
''' thread while it is in use, from a WinForms timer that ticks inside their modal loop. It keeps
''' each one's message, its whole text and its form's name, and presses the button that the answer
''' function names for that text (or the next of the given answers, the last one repeating), else
''' OK; an error window, or one without such a button, is closed. An exception inside a window's
''' message is written out: Mono, with no handler, would end the open windows (Application.Exit),
''' so that a late paint of a preview that the conversion closed would cancel the next dialog.
''' </summary>
Friend Class ModalAnswerer
    Implements IDisposable

    Private WithEvents _timer As New Timer With {.Interval = 40}
    Private ReadOnly _answer As Func(Of String, String)
    Private ReadOnly _answers As String()
    Private ReadOnly _handled As New List(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly FormNames As New List(Of String)

    Public Sub New(ByVal answer As Func(Of String, String))
        _answer = answer
        _timer.Start()
        AddHandler Application.ThreadException, AddressOf WriteOut
    End Sub

    Public Sub New(ParamArray answers As String())
        _answers = answers
        _timer.Start()
        AddHandler Application.ThreadException, AddressOf WriteOut
    End Sub

    Private Sub WriteOut(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        Console.Error.WriteLine(e.Exception)
    End Sub

    Public Function SawText(ByVal part As String) As Boolean
        Return Seen.Exists(Function(s) s.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

    ''' <summary>Asserts that a window showed the text, listing what was shown otherwise.</summary>
    Public Sub AssertSaw(ByVal part As String)
        Assert.True(SawText(part), "No window showed '" & part & "'. Shown: " & String.Join(" // ", Seen))
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        _handled.RemoveAll(Function(f) Not f.Visible)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal OrElse Not f.Visible OrElse f.InvokeRequired OrElse _handled.Contains(f) Then Continue For
            ' Mono's MessageBox draws its text itself and keeps it in a private field.
            Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim message As String = f.Text
            If field IsNot Nothing Then message = CStr(field.GetValue(f))
            If TypeOf f Is ErrorWindow Then message = CType(f, ErrorWindow).BriefErrorMessage
            Dim text As String = f.Text & " | " & message & " | " & String.Join(" | ", AllControls(f).Where(Function(c) Not TypeOf c Is Button).Select(Function(c) c.Text))
            Messages.Add(message)
            Seen.Add(text)
            FormNames.Add(f.GetType().Name)
            _handled.Add(f)
            Dim press As String = If(_answer IsNot Nothing, _answer(text), If(_answers.Length = 0, "OK", _answers(Math.Min(Messages.Count - 1, _answers.Length - 1))))
            Dim buttons = AllControls(f).OfType(Of Button)().ToList()
            Dim btn = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "").Equals(press, StringComparison.OrdinalIgnoreCase))
            If btn Is Nothing Then btn = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK")
            If btn IsNot Nothing AndAlso Not TypeOf f Is ErrorWindow Then
                btn.PerformClick()
            Else
                f.Close()
            End If
            Exit For
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
        RemoveHandler Application.ThreadException, AddressOf WriteOut
    End Sub

End Class
