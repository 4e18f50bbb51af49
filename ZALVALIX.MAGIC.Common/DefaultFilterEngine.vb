' Turns a filter string such as Color=Red AND Size=3 into one predicate per condition on the
' properties TypeDescriptor reports for T, and then tests items against all of these predicates.
' Setting FilterString runs BuildPredicates, which splits the text on AND. GetPredicate parses
' each condition, chooses a comparer class by the property's type and keeps that comparer's
' Matches method as a delegate. Evaluate only reads the resulting list, so an engine with no
' filter accepts every item.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Friend Class DefaultFilterEngine(Of T)
    Implements IFilterEngine(Of T)

    ''' <summary>
    ''' Leaves m_predicates empty, so Evaluate returns True until a filter string is set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal filterString As String)
        Me.FilterString = filterString
    End Sub

#Region "IFilterEngine Implementation"

    ''' <summary>
    ''' Checks whether to item satisfies the filter conditions.
    ''' </summary>
    ''' <param name="item">The item to be checked.</param>
    ''' <returns>True if the filter conditions are satisfied, false otherwise.</returns>
    Public Function Evaluate(ByVal item As Object) As Boolean Implements IFilterEngine(Of T).Evaluate
        ' Conditions are combined with AND, and the first failing predicate ends the loop. Each
        ' predicate throws ArgumentNullException for a null item, or ArgumentException for an item
        ' that is not of the property's component type.
        For Each predicate As Predicate(Of Object) In m_predicates
            If Not (predicate(item)) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Property FilterString() As String Implements IFilterEngine(Of T).FilterString
        Get
            Return m_filterString
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal. Switching between
            ' them, or assigning the same text again, therefore does not rebuild the list.
            If Not (m_filterString = value) Then
                ' The text is stored before parsing. If a condition then throws, FilterString
                ' returns the new text while m_predicates holds only the conditions parsed before
                ' the failing one.
                m_filterString = value
                BuildPredicates()
            End If
        End Set
    End Property

#End Region

#Region "Private"

    Private m_filterString As String
    Private m_predicates As New List(Of Predicate(Of Object))

    ''' <summary>
    ''' Separates the filter string into conditions, parses the 
    ''' conditions and builds the predicates.
    ''' </summary>
    Private Sub BuildPredicates()
        'Clear the old predicates
        m_predicates.Clear()
        If Not (String.IsNullOrEmpty(m_filterString)) Then
            ' The separator needs one space on each side and ignores case. "A=1 and B=2" splits
            ' into two conditions, while "A=1AND B=2" stays as one. A quoted value that contains "
            ' and " is split as well.
            Dim regEx As New Regex(" AND ", RegexOptions.IgnoreCase)
            Dim conditions() As String = regEx.Split(m_filterString)
            For Each condition As String In conditions
                Dim predicate As Predicate(Of Object) = GetPredicate(condition)
                m_predicates.Add(predicate)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Parses a condition and builds the corresponding predicate.
    ''' </summary>
    ''' <param name="expression">The condition.</param>
    ''' <returns>The predicate built from the condition.</returns>
    Private Function GetPredicate(ByVal expression As String) As Predicate(Of Object)
        Dim predicate As Predicate(Of Object) = Nothing
        ' Every '=' splits the text, so a value containing '=' produces more than two parts and is
        ' rejected. A missing name or a blank value is rejected too.
        Dim pc() As String = expression.Split(New Char() {"="c})
        If Not (pc.Length = 2) OrElse pc(0) = String.Empty OrElse pc(1).Trim() = String.Empty Then
            Throw New ArgumentException("Filter string must be of the form 'properyName=value'.", "Filter")
        End If
        Dim propertyName As String = pc(0).Trim()
        Dim value As String = pc(1).Trim()
        If Not (String.IsNullOrEmpty(propertyName)) AndAlso propertyName(0) = "[" Then
            If Not (propertyName(propertyName.Length - 1) = "]") Then
                Throw New ArgumentException("Unbalanced brackets in property name.", "Filter")
            End If
            ' Trim removes every leading and trailing bracket, so "[First Name]" looks up the
            ' property First Name.
            propertyName = propertyName.Trim(New Char() {"["c, "]"c})
        End If
        Dim [property] As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(T)).Item(propertyName)
        If [property] Is Nothing Then
            Throw New ArgumentException("The property '" & propertyName & "' is not a property of the list item type.", "Filter")
        End If
        If [property].PropertyType Is GetType(String) Then
            ' Regex detection runs only for string properties and before quotes are stripped, so
            ' Name=Regex("^Jo") becomes the case-insensitive pattern ^Jo. An empty pattern also
            ' comes back as String.Empty, and the text is then handled as a plain value.
            Dim regExExpression As String = GetRegularExpression(value)
            If Not (String.IsNullOrEmpty(regExExpression)) Then
                value = regExExpression
                predicate = AddressOf (New StringComparerPredicate([property], value, True)).Matches
                Return predicate
            End If
        End If
        ' value is not empty here, because the blank check above rejected that case. A lone '
        ' passes both end checks and trims to an empty string.
        If value(0) = "'" Then
            If Not (value(value.Length - 1) = "'") Then
                Throw New ArgumentException("Unbalanced quotes in property value.", "Filter")
            End If
            value = value.Trim(New Char() {"'"c})
        ElseIf value(0) = """" Then
            If Not (value(value.Length - 1) = """") Then
                Throw New ArgumentException("Unbalanced quotes in property value.", "Filter")
            End If
            value = value.Trim(New Char() {""""c})
        End If
        ' This check runs after quotes are removed, so 'null' and NULL both become Nothing. String
        ' and fallback comparers then match null values, while the typed comparers throw
        ' ArgumentNullException.
        If String.Compare(value, "null", True) = 0 Then
            value = Nothing
        End If

        ' Only exact types are matched here. Nullable(Of Integer), enums, DateTime and any other
        ' unlisted type go to PropertyComparerPredicate, which converts the text with the
        ' property's TypeConverter.
        Select Case [property].PropertyType
            Case GetType(SByte)
                predicate = AddressOf (New SByteComparerPredicate([property], value)).Matches
            Case GetType(Byte)
                predicate = AddressOf (New ByteComparerPredicate([property], value)).Matches
            Case GetType(Int16)
                predicate = AddressOf (New Int16ComparerPredicate([property], value)).Matches
            Case GetType(UInt16)
                predicate = AddressOf (New UInt16ComparerPredicate([property], value)).Matches
            Case GetType(Int32)
                predicate = AddressOf (New Int32ComparerPredicate([property], value)).Matches
            Case GetType(UInt32)
                predicate = AddressOf (New UInt32ComparerPredicate([property], value)).Matches
            Case GetType(Int64)
                predicate = AddressOf (New Int64ComparerPredicate([property], value)).Matches
            Case GetType(UInt64)
                predicate = AddressOf (New UInt64ComparerPredicate([property], value)).Matches
            Case GetType(Char)
                predicate = AddressOf (New CharComparerPredicate([property], value)).Matches
            Case GetType(Single)
                predicate = AddressOf (New SingleComparerPredicate([property], value)).Matches
            Case GetType(Double)
                predicate = AddressOf (New DoubleComparerPredicate([property], value)).Matches
            Case GetType(Boolean)
                predicate = AddressOf (New BooleanComparerPredicate([property], value)).Matches
            Case GetType(Decimal)
                predicate = AddressOf (New DecimalComparerPredicate([property], value)).Matches
            Case GetType(String)
                predicate = AddressOf (New StringComparerPredicate([property], value, False)).Matches
            Case Else
                predicate = AddressOf (New PropertyComparerPredicate([property], value)).Matches
        End Select
        Return predicate
    End Function

    ''' <summary>
    ''' Checks whether a given string contains a regular expression.
    ''' A regular expression is expresssed as Regex(regex)
    ''' </summary>
    ''' <param name="input">The string to be checked for a regular expression.</param>
    ''' <returns>The regular expression or String.Empty if no regular expression found.</returns>
    Private Function GetRegularExpression(ByVal input As String) As String
        Dim expression As String = String.Empty

        ' Finds regex("...") anywhere in the input, with optional spaces and any letter case. The
        ' captured pattern cannot contain a double quote.
        Dim regExPattern As New Regex("regex\s*\(\s*\""([^""]*)\""\s*\)", RegexOptions.IgnoreCase)
        If regExPattern.IsMatch(input) Then
            Dim match As Match = regExPattern.Match(input)
            If Not (match Is Nothing) AndAlso match.Groups.Count > 1 Then
                expression = match.Groups(1).Value
            End If
        End If
        Return expression
    End Function

#End Region

End Class
