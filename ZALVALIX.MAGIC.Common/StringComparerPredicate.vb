' Matches a string property against a constant in one of three ways, chosen at construction: a
' regular expression passed in, a wildcard pattern in which * or % stands for any run of
' characters, or plain equality. A null or empty constant matches only null or empty property
' values.
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Class StringComparerPredicate

    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String, ByVal isRegex As Boolean)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        m_property = [property]
        m_value = value
        ' Regex patterns ignore case and are used unanchored, so the pattern an matches "Dan".
        If isRegex Then
            m_regEx = New Regex(m_value, RegexOptions.IgnoreCase)
        Else 'If the text contains a wildcard, form a Regex object from the string
            If Not (String.IsNullOrEmpty(m_value)) AndAlso m_value.IndexOfAny(New Char() {"%"c, "*"c}) > -1 Then
                Dim builder As New StringBuilder
                ' The wildcard pattern is anchored only at the start. "Jo*" becomes ^Jo.* and
                ' matches "John", and "J*n" becomes ^J.*n and also matches "Johnny", because text
                ' after the last literal character is not checked.
                builder.Append("^")
                For Each c As Char In m_value
                    If c = "*" Or c = "%" Then
                        builder.Append(".*")
                    Else
                        builder.Append(Regex.Escape(CStr(c)))
                    End If
                    ' The Regex is rebuilt after each character, and the instance left after the
                    ' last character holds the full pattern.
                    m_regEx = New Regex(builder.ToString, RegexOptions.IgnoreCase)
                Next
            End If
        End If
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        Dim propValue As String = DirectCast(m_property.GetValue(item), String)
        Dim matched As Boolean = False
        If String.IsNullOrEmpty(m_value) Then
            matched = String.IsNullOrEmpty(propValue)
        ElseIf Not (String.IsNullOrEmpty(propValue)) Then
            If m_regEx Is Nothing Then
                ' Plain equality uses String.CompareTo, which is culture-sensitive and
                ' case-sensitive, unlike both regex paths.
                matched = (m_value.CompareTo(propValue) = 0)
            Else
                matched = m_regEx.Match(propValue).Success
            End If
        End If
        Return matched
    End Function

#End Region

#Region "Private"

    Private m_value As String
    Private m_property As PropertyDescriptor
    Private m_regEx As Regex

#End Region

End Class
