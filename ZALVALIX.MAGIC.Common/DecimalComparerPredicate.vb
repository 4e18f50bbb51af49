' Tests whether a Decimal property of an item equals a constant parsed once from filter text. The
' constructor checks the descriptor and the text, and Matches is then called for each item through
' a delegate.
Imports System.ComponentModel
Class DecimalComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        If Not ([property].PropertyType Is GetType(Decimal)) Then
            Throw New ArgumentException("property")
        End If
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If
        m_property = [property]
        ' Decimal.Parse uses the current culture's decimal separator and throws FormatException or
        ' OverflowException on text it cannot read.
        m_value = Decimal.Parse(value)
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        ' Decimal comparison ignores trailing zeros, so a constant of 1.0 matches a stored value
        ' of 1.00.
        Return (m_value.CompareTo(m_property.GetValue(item)) = 0)
    End Function

#End Region

#Region "Private"

    Private m_value As Decimal
    Private m_property As PropertyDescriptor

#End Region

End Class
