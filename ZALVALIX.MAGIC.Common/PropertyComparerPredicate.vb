' Tests equality for properties of any type, using the property's own TypeConverter to turn the
' filter text into the constant. A null constant matches only items whose property value is null.
Imports System.ComponentModel
Class PropertyComparerPredicate
    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal value As String)
        If [property] Is Nothing Then
            Throw New ArgumentNullException("property")
        End If
        m_property = [property]
        If value Is Nothing Then
            m_value = Nothing
        Else
            ' For an enum property, for example, the converter turns "Red" into that enum member.
            ' The converter throws when the text cannot be converted.
            m_value = [property].Converter.ConvertFromString(value)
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
        Dim propValue As Object = m_property.GetValue(item)
        Dim matched As Boolean = False
        If m_value Is Nothing Then
            matched = (propValue Is Nothing)
        Else
            ' The converted constant must implement IComparable, or DirectCast throws
            ' InvalidCastException.
            matched = (DirectCast(m_value, IComparable).CompareTo(propValue) = 0)
        End If
        Return matched
    End Function

#End Region

#Region "Private"

    Private m_value As Object
    Private m_property As PropertyDescriptor

#End Region

End Class
