' Tests whether a Single property of an item equals a constant parsed once from filter text. The
' constructor checks the descriptor and the text, and Matches is then called for each item through
' a delegate.
Imports System.ComponentModel
Class SingleComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        If Not ([property].PropertyType Is GetType(Single)) Then
            Throw New ArgumentException("property")
        End If
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If
        m_property = [property]
        ' Single.Parse rounds to about seven significant digits and follows the current culture's
        ' decimal separator.
        m_value = Single.Parse(value)
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        ' Equality is exact, so a constant of 0.1 matches only a property that holds the same
        ' rounded Single value.
        Return (m_value.CompareTo(m_property.GetValue(item)) = 0)
    End Function

#End Region

#Region "Private"

    Private m_value As Single
    Private m_property As PropertyDescriptor

#End Region

End Class
