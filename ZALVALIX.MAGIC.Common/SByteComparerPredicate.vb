' Tests whether an SByte property of an item equals a constant parsed once from filter text. The
' constructor checks the descriptor and the text, and Matches is then called for each item through
' a delegate.
Imports System.ComponentModel
Class SByteComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        If Not ([property].PropertyType Is GetType(SByte)) Then
            Throw New ArgumentException("property")
        End If
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If
        m_property = [property]
        ' SByte.Parse accepts -128 to 127. "200" throws OverflowException, and "1.5" throws
        ' FormatException.
        m_value = SByte.Parse(value)
    End Sub

#Region "IPredicate Implementation"

    Public Function Matches(ByVal item As Object) As Boolean
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If Not m_property.ComponentType.IsAssignableFrom(item.GetType()) Then
            Throw New ArgumentException("item")
        End If
        ' Unboxing to SByte first means the typed CompareTo(SByte) overload runs instead of the
        ' Object overload.
        Dim propValue As SByte = DirectCast(m_property.GetValue(item), SByte)
        Return (m_value.CompareTo(propValue) = 0)
    End Function

#End Region

#Region "Private"

    Private m_value As SByte
    Private m_property As PropertyDescriptor

#End Region

End Class
