' Tests whether a Char property of an item equals a constant parsed once from filter text. The
' constructor checks the descriptor and the text, and Matches is then called for each item through
' a delegate.
Imports System.ComponentModel
Class CharComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        If Not ([property].PropertyType Is GetType(Char)) Then
            Throw New ArgumentException("property")
        End If
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If
        m_property = [property]
        ' Char.Parse requires exactly one character, so "ab" throws FormatException. The filter
        ' engine strips quotes first, so 'x' arrives here as x.
        m_value = Char.Parse(value)
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        ' Chars compare by numeric code, so the match is case-sensitive: a constant 'a' does not
        ' match 'A'.
        Return (m_value.CompareTo(m_property.GetValue(item)) = 0)
    End Function

#End Region

#Region "Private"

    Private m_value As Char
    Private m_property As PropertyDescriptor

#End Region

End Class
