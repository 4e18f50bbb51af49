Imports System.Text.RegularExpressions

''' <summary>
''' Shared validation rules for ValidationEngine.AddValidationRule. A failing rule sets
''' e.Description to its message, with the friendly property name as {0}.
''' </summary>
Public Class CommonRules

    Private Shared MsgReader As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(CommonRules).Assembly)

    ''' <summary>
    ''' Fails when the property's value is Nothing or blank.
    ''' </summary>
    Public Shared Function StringRequired(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim value As Object = GetPropertyValue(target, e.PropertyName)
        If value Is Nothing OrElse value.ToString.Trim.Length = 0 Then
            If e.CustomErrorDescription IsNot Nothing Then
                e.Description = String.Format(e.CustomErrorDescription, GetFriendlyName(e))
            Else
                e.Description = String.Format(MsgReader.GetString("E00000050"), GetFriendlyName(e))
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Tests the property's value against the pattern of a RegExValidationArgs. With failOnMatch
    ''' the rule fails when the pattern is found, otherwise when it is not found.
    ''' </summary>
    Public Shared Function RegExMatch(ByVal target As Object, ByVal e As ValidationArgs) As Boolean
        Dim args As RegExValidationArgs = DirectCast(e, RegExValidationArgs)
        Dim value As Object = GetPropertyValue(target, e.PropertyName)
        Dim text As String = IIf(value Is Nothing, String.Empty, Convert.ToString(value))
        Dim isMatch As Boolean = Regex.IsMatch(text, args.Pattern)
        If isMatch = args.FailOnMatch Then
            e.Description = String.Format(args.Message, GetFriendlyName(e))
            Return False
        End If
        Return True
    End Function

    Private Shared Function GetPropertyValue(ByVal target As Object, ByVal propertyName As String) As Object
        Return target.GetType.GetProperty(propertyName).GetValue(target, Nothing)
    End Function

    Private Shared Function GetFriendlyName(ByVal e As ValidationArgs) As String
        If e.FriendlyPropertyName Is Nothing Then Return e.PropertyName
        Return e.FriendlyPropertyName
    End Function

    ''' <summary>
    ''' Arguments of RegExMatch: the pattern, the message ({0} is the friendly name) and whether a
    ''' match is the failure.
    ''' </summary>
    Public Class RegExValidationArgs
        Inherits ValidationArgs

        Private _pattern As String
        Private _message As String
        Private _failOnMatch As Boolean

        Public Sub New(ByVal propertyName As String, ByVal pattern As String, ByVal friendlyPropertyName As String, ByVal message As String, ByVal failOnMatch As Boolean)
            MyBase.New(propertyName, friendlyPropertyName)
            _pattern = pattern
            _message = message
            _failOnMatch = failOnMatch
        End Sub

        Public ReadOnly Property Pattern() As String
            Get
                Return _pattern
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return _message
            End Get
        End Property

        Public ReadOnly Property FailOnMatch() As Boolean
            Get
                Return _failOnMatch
            End Get
        End Property

    End Class

End Class
