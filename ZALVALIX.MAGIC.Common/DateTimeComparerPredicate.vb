' Tests whether a DateTime property of an item equals a constant parsed once from text. The
' constructor checks the descriptor and the text, and Matches is then called for each item.
Imports System.ComponentModel
Class DateTimeComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        If Not ([property].PropertyType Is GetType(DateTime)) Then
            Throw New ArgumentException("property")
        End If
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If
        m_property = [property]
        ' DateTime.Parse follows the current culture, so the same day-and-month text can produce
        ' different values on machines with different regional settings.
        m_value = DateTime.Parse(value)
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        ' CompareTo compares ticks, so text that gives only a date matches only values at exactly
        ' midnight of that day.
        Return (m_value.CompareTo(m_property.GetValue(item)) = 0)
    End Function

#End Region

#Region "Private"

    Private m_value As DateTime
    Private m_property As PropertyDescriptor

#End Region

End Class
