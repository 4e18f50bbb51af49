' Tests whether an Int32 property of an item equals a constant parsed once from filter text. The
' constructor checks the descriptor and the text, and Matches is then called for each item through
' a delegate.
Imports System.ComponentModel
Class Int32ComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        If Not ([property].PropertyType Is GetType(Int32)) Then
            Throw New ArgumentException("property")
        End If
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If
        m_property = [property]
        ' Int32.Parse accepts -2147483648 to 2147483647. "3000000000" throws OverflowException,
        ' and "2.5" throws FormatException.
        m_value = Int32.Parse(value)
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        ' The property type check in the constructor means GetValue yields a boxed Int32, which
        ' CompareTo(Object) requires.
        Return (m_value.CompareTo(m_property.GetValue(item)) = 0)
    End Function

#End Region

#Region "Private"

    Private m_value As Int32
    Private m_property As PropertyDescriptor

#End Region

End Class
