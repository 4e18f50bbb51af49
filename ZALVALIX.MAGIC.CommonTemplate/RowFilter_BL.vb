' Builds text filter expressions from user-defined row conditions and keeps them as editable,
' XML-serializable business objects. A RowFilter holds a field, data type, operator and value,
' each in three copies: current, a snapshot taken by BeginEdit and restored by CancelEdit, and an
' accepted copy set by ApplyEdit. Its ConditionString maps the operator, quotes or escapes the
' value by type, and yields a clause such as "[Col] op value". RowFilterCollection groups those
' clauses by field and joins them into one expression. It also reads and writes its filters as
' nested XML elements.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Defines a row filter condition
''' </summary>
'''
<Serializable()>
Public Class RowFilter
    Inherits Common.BusinessBase

#Region " Current Values "
    ''' <summary>
    ''' The Actual column name
    ''' </summary>
    Private _curFilterField As String

    ''' <summary>
    ''' Snapshot taken by BeginEdit; restored by CancelEdit. The _ori copies below are set only by
    ''' ApplyEdit. Field, type and operator follow the same pattern.
    ''' </summary>
    Private _oldFilterField As String
    Private _oriFilterField As String
    ''' <summary>
    ''' The data type of the filter value
    ''' </summary>
    ''' <remarks></remarks>
    Private _curFilterType As String
    Private _oldFilterType As String
    Private _oriFilterType As String
    ''' <summary>
    ''' Which operator to compare the value of the field
    ''' </summary>
    ''' <remarks></remarks>
    Private _curFilterOperator As String
    Private _oldFilterOperator As String
    Private _oriFilterOperator As String
    ''' <summary>
    ''' The actual value to compare
    ''' </summary>
    ''' <remarks></remarks>
    Private _curFilterValue As String

    Private _oldFilterValue As String
    Private _oriFilterValue As String

    ''' <summary>
    ''' Creator of the row
    ''' </summary>
    Private _curCreatedBy As String
    Private _curCreatedDate As DateTime

    Private _curModifiedBy As String
    Private _curModifiedDate As DateTime
    Private _oriModifiedBy As String
    Private _oriModifiedDate As DateTime
    ''' <summary>
    ''' Date text used in place of FilterValue for Date filters. For range operators it must hold
    ''' "from||to". It is not serialized and not copied by Clone.
    ''' </summary>
    Private _tempDateString As String
#End Region

    Public ReadOnly Property ConditionString() As String
        Get
            ' Each branch formats for the mapped operator, so a user's "Contain" reaches this
            ' Select as "LIKE" and "Is Empty" as "IS NULL".
            Dim appOperator As String = GetAppropriateOperator()
            Dim oper As String = UCase(appOperator)

            ' The upper-cased copy only picks the branch; the operator text written into the
            ' clause keeps its own case.
            Select Case oper
                ' check if between operator is selected
                Case "> AND <", "> AND <=", ">= AND <", ">= AND <="
                    Dim filterValues As String()
                    ' A range value must be exactly two parts: "10||20" splits to {"10","20"}, and
                    ' any other count throws below.
                    filterValues = Regex.Split(FilterValue.Trim, Regex.Escape("||"))

                    ' to handle for the date filter
                    Dim tempDateFilterValues As String()
                    Dim dateFrom As String = String.Empty
                    Dim dateTo As String = String.Empty
                    ' Date ranges take their literals from the temp date string rather than
                    ' FilterValue. A non-empty temp string without "||" fails on index 1.
                    If Not HelperModule.IsNothingOrEmptyString(_tempDateString) Then
                        tempDateFilterValues = Regex.Split(_tempDateString, Regex.Escape("||"))
                        dateFrom = tempDateFilterValues(0)
                        dateTo = tempDateFilterValues(1)
                    End If

                    If filterValues.Length <> 2 Then
                        Throw New Exception("Filter Value is not in expected format!, Expected Format: Value1||Value2")
                    Else
                        ' add the between condition string
                        Return String.Format(" ( ([{0}] {1} {2}) AND ([{3}] {4} {5}) ) ", FilterField.Replace("]", "\]"), appOperator.Substring(0, 2).Trim, GetFormattedValue(filterValues(0), appOperator, dateFrom), _
                            FilterField.Replace("]", "\]"), appOperator.Substring(6).Trim, GetFormattedValue(filterValues(1), appOperator, dateTo))
                    End If

                Case "IS NULL", "IS EMPTY" ' also match empty strings
                    ' Produces " [Col] IS NULL  OR  [Col]  = ''", so null and empty-string cells
                    ' both match.
                    Return String.Format(" [{0}] {1} {2} [{0}] {3}", FilterField.Replace("]", "\]"), GetAppropriateOperator, " OR ", " = ''")

                Case "IS NOT NULL", "IS NOT EMPTY" ' also exclude empty strings
                    ' The negation of the previous case: the cell must be non-null and also not
                    ' "".
                    Return String.Format(" [{0}] {1} {2} [{0}] {3} ", FilterField.Replace("]", "\]"), GetAppropriateOperator, " AND ", " <> ''")

                Case Else
                    ' Single comparisons: for a String filter on Name "=" "O'Neil", the result is
                    ' " [Name] = 'O''Neil' ".
                    Return String.Format(" [{0}] {1} {2} ", FilterField.Replace("]", "\]"), GetAppropriateOperator, GetFormattedValue(FilterValue, appOperator, _tempDateString))
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Turns a raw value into a literal for the clause, chosen first by operator and then by
    ''' FilterType.
    ''' </summary>
    Private Function GetFormattedValue(ByVal _value As String, ByVal _operator As String, ByVal _dateString As String) As String
        ' to handle the "[" in filter syntax
        If _operator.Contains("LIKE") Then
            Dim escaped As New StringBuilder()
            For Each ch As Char In _value
                Select Case ch
                    ' Wrapping "*", "%", "[" and "]" in brackets makes them match literally. The
                    ' value "50%" becomes '%50[%]%', a contains-match on the text "50%".
                    Case "*"c, "%"c, "["c, "]"c
                        escaped.Append("[").Append(ch).Append("]")
                    Case "'"c
                        escaped.Append("''")
                    Case Else
                        escaped.Append(ch)
                End Select
            Next
            ' The surrounding % signs turn the comparison into "contains".
            Return String.Concat("'%", escaped.ToString(), "%'")
        End If

        Select Case FilterType
            Case "String"
                Return String.Concat("'", _value.Replace("'", "''"), "'")

            Case "Date"
                ' Date literals are delimited with # and built from the date string passed in. The
                ' raw value argument is not used for dates.
                Return String.Concat("#", _dateString, "#")

            Case Else
                ' Any other type, numbers for example, goes in unquoted and unchanged.
                Return _value
        End Select
    End Function

    ''' <summary>
    ''' Maps the user-facing operator names to expression operators. Matching ignores case, but the
    ''' Contain mapping applies only when FilterType is exactly "String".
    ''' </summary>
    Private Function GetAppropriateOperator() As String
        If FilterType = "String" AndAlso FilterOperator.ToUpper = "CONTAIN" Then
            Return "LIKE"
        ElseIf FilterType = "String" AndAlso FilterOperator.ToUpper = "NOT CONTAIN" Then
            Return "NOT LIKE"
            ' use the SQL Operation of "IS Null" for IS EMPTY & IS NOT EMPTY.
        ElseIf (FilterOperator.ToUpper = "IS EMPTY") Then
            Return "IS NULL"
        ElseIf (FilterOperator.ToUpper = "IS NOT EMPTY") Then
            Return "IS NOT NULL"
        Else
            Return FilterOperator
        End If
    End Function

#Region " Properties "

#Region " Current Properties "
    Public Property FilterField() As String
        Get
            Return _curFilterField
        End Get
        Set(value As String)
            ' Trimming means "  Name " and "Name" are the same value. In VB string comparison
            ' Nothing equals "", so switching between them neither stores the new value nor raises
            ' a change.
            If value IsNot Nothing Then
                value = value.Trim
            End If
            If _curFilterField <> value Then
                _curFilterField = value
                OnPropertyChanged("FilterField")
            End If
        End Set
    End Property

    Public Property FilterType() As String
        Get
            Return _curFilterType
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim
            End If
            If _curFilterType <> value Then
                _curFilterType = value
                OnPropertyChanged("FilterType")
            End If
        End Set
    End Property

    Public Property FilterOperator() As String
        Get
            Return _curFilterOperator
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim
            End If
            If _curFilterOperator <> value Then
                _curFilterOperator = value
                OnPropertyChanged("FilterOperator")
            End If
        End Set
    End Property

    Public Property FilterValue() As String
        Get
            Return _curFilterValue
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                value = value.Trim
            End If
            If _curFilterValue <> value Then
                _curFilterValue = value
                OnPropertyChanged("FilterValue")
            End If
        End Set
    End Property

    Public ReadOnly Property CreatedBy() As String
        Get
            Return _curCreatedBy
        End Get
    End Property

    Public ReadOnly Property CreatedDate() As DateTime
        Get
            Return _curCreatedDate
        End Get
    End Property

    Public ReadOnly Property ModifiedBy() As String
        Get
            Return _curModifiedBy
        End Get
    End Property

    Public ReadOnly Property ModifiedDate() As DateTime
        Get
            Return _curModifiedDate
        End Get
    End Property
#End Region

#Region " Original Properties "
    Public ReadOnly Property OriginalModifiedBy() As String
        Get
            Return _oriModifiedBy
        End Get
    End Property

    Public ReadOnly Property OriginalModifiedDate() As DateTime
        Get
            Return _oriModifiedDate
        End Get
    End Property
#End Region

#End Region

#Region " Methods "

    ''' <summary>
    ''' Accepts the current values as the new originals. The _old snapshot is left as it was.
    ''' </summary>
    Public Overrides Sub ApplyEdit()
        _oriFilterField = _curFilterField
        _oriFilterType = _curFilterType
        _oriFilterOperator = _curFilterOperator
        _oriFilterValue = _curFilterValue
    End Sub

    ''' <summary>
    ''' Must run before any edit that CancelEdit is meant to undo. Calling it again moves the
    ''' restore point to the current values.
    ''' </summary>
    Public Overrides Sub BeginEdit()
        _oldFilterField = _curFilterField
        _oldFilterType = _curFilterType
        _oldFilterOperator = _curFilterOperator
        _oldFilterValue = _curFilterValue
    End Sub

    ''' <summary>
    ''' Writes the fields directly instead of through the properties, so no PropertyChanged is
    ''' raised for the restored values.
    ''' </summary>
    Public Overrides Sub CancelEdit()
        _curFilterField = _oldFilterField
        _curFilterType = _oldFilterType
        _curFilterOperator = _oldFilterOperator
        _curFilterValue = _oldFilterValue
    End Sub

    Protected Overrides Sub ReadXml(reader As Xml.XmlReader)
        Try
            MyBase.ReadXml(reader)
            ' Reads the twelve values in the order WriteXml writes them, after the base data. It
            ' then consumes the end tag of the enclosing element.
            _curFilterField = ReadXMLElement(reader, "_curFilterField")
            _oldFilterField = ReadXMLElement(reader, "_oldFilterField")
            _oriFilterField = ReadXMLElement(reader, "_oriFilterField")
            _curFilterType = ReadXMLElement(reader, "_curFilterType")
            _oldFilterType = ReadXMLElement(reader, "_oldFilterType")
            _oriFilterType = ReadXMLElement(reader, "_oriFilterType")
            _curFilterOperator = ReadXMLElement(reader, "_curFilterOperator")
            _oldFilterOperator = ReadXMLElement(reader, "_oldFilterOperator")
            _oriFilterOperator = ReadXMLElement(reader, "_oriFilterOperator")
            _curFilterValue = ReadXMLElement(reader, "_curFilterValue")
            _oldFilterValue = ReadXMLElement(reader, "_oldFilterValue")
            _oriFilterValue = ReadXMLElement(reader, "_oriFilterValue")
            reader.ReadEndElement()
        Catch ex As Exception
            ' Read errors are shown and passed on to the caller, so a partly read filter is not
            ' kept.
            MessageBox.Show(ex.Message)
            Throw
        End Try
    End Sub

    Protected Overrides Sub WriteXml(writer As Xml.XmlWriter)
        MyBase.WriteXml(writer)
        WriteXmlElement(writer, "_curFilterField", _curFilterField)
        WriteXmlElement(writer, "_oldFilterField", _oldFilterField)
        WriteXmlElement(writer, "_oriFilterField", _oriFilterField)
        WriteXmlElement(writer, "_curFilterType", _curFilterType)
        WriteXmlElement(writer, "_oldFilterType", _oldFilterType)
        WriteXmlElement(writer, "_oriFilterType", _oriFilterType)
        WriteXmlElement(writer, "_curFilterOperator", _curFilterOperator)
        WriteXmlElement(writer, "_oldFilterOperator", _oldFilterOperator)
        WriteXmlElement(writer, "_oriFilterOperator", _oriFilterOperator)
        WriteXmlElement(writer, "_curFilterValue", _curFilterValue)
        WriteXmlElement(writer, "_oldFilterValue", _oldFilterValue)
        WriteXmlElement(writer, "_oriFilterValue", _oriFilterValue)
    End Sub

    Public Sub SaveToFile(ByVal filename As String)

        ' Only a stand-alone filter can be saved to or loaded from its own file.
        If Me.IsChild Then
            Throw New Exception("Unable to save child object")
        End If

        Dim s As New Xml.Serialization.XmlSerializer(GetType(RowFilter))
        Dim fs As IO.FileStream
        ' FileMode.Create truncates an existing file. The Finally block closes the stream even
        ' when serialization throws.
        fs = IO.File.Open(filename, IO.FileMode.Create)
        Try
            s.Serialize(fs, Me)
        Finally
            fs.Close()
        End Try
    End Sub

    Public Sub LoadFromFile(ByVal filename As String)

        If Me.IsChild Then
            Throw New Exception("Unable to load child object")
        End If

        Dim s As New Xml.Serialization.XmlSerializer(GetType(RowFilter))
        Dim fs As IO.FileStream
        Dim obj As RowFilter
        fs = IO.File.Open(filename, IO.FileMode.Open)
        Try
            obj = DirectCast(s.Deserialize(fs), RowFilter)
        Finally
            fs.Close()
        End Try
        ' The file is read into a separate object and its fields are copied into this one.
        ' References already held to this instance therefore see the loaded values.
        Me.Clone(obj)

        ' Runs the rules on the loaded values, because Clone bypasses the property setters.
        Me.Validate()
    End Sub

    ''' <summary>
    ''' Copies all three snapshots of each value after the base state, so edit and undo history
    ''' carry over with the data.
    ''' </summary>
    Protected Overrides Sub Clone(obj As Common.BusinessBase)
        MyBase.Clone(obj)

        Dim src As RowFilter = DirectCast(obj, RowFilter)
        _curFilterField = src._curFilterField
        _oldFilterField = src._oldFilterField
        _oriFilterField = src._oriFilterField
        _curFilterOperator = src._curFilterOperator
        _oldFilterOperator = src._oldFilterOperator
        _oriFilterOperator = src._oriFilterOperator
        _curFilterType = src._curFilterType
        _oldFilterType = src._oldFilterType
        _oriFilterType = src._oriFilterType
        _curFilterValue = src._curFilterValue
        _oldFilterValue = src._oldFilterValue
        _oriFilterValue = src._oriFilterValue

    End Sub

#End Region

#Region " Events "

    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub

    ' setter of date string for the date filter in between operators.
    Public Sub setTempDateString(ByVal value As String)
        ' Set this before reading ConditionString on a Date filter, since the date literal is
        ' taken from here.
        _tempDateString = value
    End Sub

    Private Sub RowFilter_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles MyBase.PropertyChanged

    End Sub

#End Region

#Region " BusinessBase overrides "

    Protected Overrides Sub Initialize()

        ' FilterValue has no required rule, so operators such as Is Empty can be used without a
        ' value.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("FilterField", "Filter Field"))
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("FilterOperator", "Filter Operator"))
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("FilterType", "Data Type"))

        ' Validates straight away, so a new filter's rule state reflects its still-empty fields.
        Me.ValidationEngine.Validate()
    End Sub

#End Region


End Class

Public Class RowFilterCollection
    Inherits BusinessBaseCollection(Of RowFilter)
    Implements Xml.Serialization.IXmlSerializable

#Region " Declarations "

    ''' <summary>
    ''' A view over this same collection, created once in the constructor and handed out by
    ''' DefaultView.
    ''' </summary>
    Private _bndListView As BindingListView(Of RowFilter)

#End Region

    Public Sub New()
        _bndListView = New BindingListView(Of RowFilter)(Me)
    End Sub

#Region " Properties "

    Public ReadOnly Property DefaultView() As BindingListView(Of RowFilter)
        Get
            Return _bndListView
        End Get
    End Property

#End Region

#Region " IXmlSerializable "

    Friend Function GetSchema() As Xml.Schema.XmlSchema
        Return Nothing
    End Function

    Private Function IXmlSerializable_GetSchema() As Xml.Schema.XmlSchema Implements Xml.Serialization.IXmlSerializable.GetSchema
        Return GetSchema()
    End Function

    Friend Sub ReadXml(reader As Xml.XmlReader)

        ' Whitespace nodes are skipped before each element test; otherwise indented XML would stop
        ' the loop early.
        While reader.NodeType = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While

        reader.ReadStartElement("RowFilterCollection")

        While reader.NodeType = Xml.XmlNodeType.Whitespace
            reader.Skip()
        End While

        ' Each child filter reads its own element through its IXmlSerializable implementation.
        ' Items are appended without clearing the collection first.
        While reader.LocalName = "RowFilter"
            Dim child As RowFilter = New RowFilter()
            CType(child, Xml.Serialization.IXmlSerializable).ReadXml(reader)
            MyBase.Add(child)

            While reader.NodeType = Xml.XmlNodeType.Whitespace
                reader.Skip()
            End While
        End While

        ' With no filters, XmlWriter closes the collection as a self-closing element, which has no
        ' end tag to read. This test counts any items already present before reading, too.
        If MyBase.Count > 0 Then
            reader.ReadEndElement()
        End If

    End Sub

    Private Sub IXmlSerializable_ReadXml(reader As Xml.XmlReader) Implements Xml.Serialization.IXmlSerializable.ReadXml
        ReadXml(reader)
    End Sub

    Friend Sub WriteXml(writer As Xml.XmlWriter)
        writer.WriteStartElement("RowFilterCollection")

        ' Each filter is wrapped in a RowFilter element, which is the name ReadXml loops on.
        For Each item As RowFilter In MyBase.Items
            writer.WriteStartElement("RowFilter")
            CType(item, Xml.Serialization.IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

    Private Sub IXmlSerializable_WriteXml(writer As Xml.XmlWriter) Implements Xml.Serialization.IXmlSerializable.WriteXml
        WriteXml(writer)
    End Sub

    ''' <summary>
    ''' Combines all filters into one expression, with clauses grouped per field. For each field,
    ''' "&lt;&gt;" and "Not Contain" filters are ANDed together and all other filters are ORed. When
    ''' a field has both groups they are joined as "(and-group) AND (or-group)". The field groups
    ''' are then joined with ConditionOperator.
    ''' </summary>
    Public Function ConditionString(ConditionOperator As String) As String
        Dim sqlString As String = " 1 = 1 AND "
        Dim UnionClauses As New Dictionary(Of String, String)
        Dim AndClauses As New Dictionary(Of String, String)
        Dim OrClauses As New Dictionary(Of String, String)
        Dim Clauses As List(Of String) = New List(Of String)
        Dim NotEqualOperator As String = "<>"
        Dim NotContainOperator As String = "Not Contain"
        For Each rowFilter As RowFilter In Items
            ' The operator match is exact and case-sensitive. "NOT CONTAIN" still maps to NOT LIKE
            ' in RowFilter but falls into the OR group here.
            If rowFilter.FilterOperator = NotEqualOperator OrElse rowFilter.FilterOperator = NotContainOperator Then
                ' Keys are FilterField values compared case-sensitively. Dictionary.Add throws for
                ' a Nothing key.
                If Not AndClauses.ContainsKey(rowFilter.FilterField) Then
                    AndClauses.Add(rowFilter.FilterField, String.Empty)
                End If
                If AndClauses.Item(rowFilter.FilterField).Length = 0 Then
                    AndClauses.Item(rowFilter.FilterField) = rowFilter.ConditionString
                Else
                    AndClauses.Item(rowFilter.FilterField) = AndClauses.Item(rowFilter.FilterField) + " AND " + rowFilter.ConditionString
                End If

            End If
        Next

        For Each rowFilter As RowFilter In Items
            If rowFilter.FilterOperator <> NotEqualOperator AndAlso rowFilter.FilterOperator <> NotContainOperator Then
                If Not OrClauses.ContainsKey(rowFilter.FilterField) Then
                    OrClauses.Add(rowFilter.FilterField, String.Empty)
                End If
                If OrClauses.Item(rowFilter.FilterField).Length = 0 Then
                    OrClauses.Item(rowFilter.FilterField) = rowFilter.ConditionString
                Else
                    OrClauses.Item(rowFilter.FilterField) = OrClauses.Item(rowFilter.FilterField) + " OR " + rowFilter.ConditionString
                End If
            End If
        Next

        For Each UnionKey As String In AndClauses.Keys
            UnionClauses.Add(UnionKey, AndClauses.Item(UnionKey))
        Next

        For Each UnionKey As String In OrClauses.Keys
            If Not UnionClauses.ContainsKey(UnionKey) Then
                UnionClauses.Add(UnionKey, String.Empty)
            End If
            If UnionClauses.Item(UnionKey).Length = 0 Then
                UnionClauses.Item(UnionKey) = OrClauses.Item(UnionKey)
            Else
                ' Example: Status = 'A', Status = 'B' and Status <> 'C' give "( [Status] <> 'C' )
                ' AND ( [Status] = 'A' OR [Status] = 'B' )".
                UnionClauses.Item(UnionKey) = "(" + UnionClauses.Item(UnionKey) + ") AND (" + OrClauses.Item(UnionKey) + ")"
            End If
        Next

        For Each UnionKey As String In UnionClauses.Keys
            Clauses.Add("(" + UnionClauses.Item(UnionKey) + ")")
        Next

        Dim ClauseCount As Integer = 0
        For Each ClauseString As String In Clauses
            If ClauseCount = 0 Then
                ' The leading "1 = 1 AND" is always true, so it leaves the result unchanged. With
                ' "OR" as ConditionOperator, " 1 = 1 AND (A) OR (B)" still matches rows satisfying
                ' A or B.
                sqlString = String.Format(" {0} {1} ", sqlString, ClauseString)
            Else
                sqlString = String.Format(" {0} {1} {2} ", sqlString, ConditionOperator, ClauseString)
            End If
            ClauseCount = ClauseCount + 1
        Next

        If ClauseCount = 0 Then
            ' With no filters the expression is just the always-true " 1 = 1 ".
            sqlString = " 1 = 1 "
        End If

        Return sqlString
    End Function

    ''' <summary>
    ''' The given filter counts itself when it is in the list, so True needs at least one other
    ''' match. The value comparison ignores case, and a Nothing value on either side counts as
    ''' "".
    ''' </summary>
    Public Function IsDuplicateRowFilter(ByVal givenFilter As RowFilter) As Boolean
        Dim num As Integer = 0
        For Each rowFilter As RowFilter In Items
            If givenFilter.FilterField = rowFilter.FilterField _
            AndAlso givenFilter.FilterType = rowFilter.FilterType _
            AndAlso givenFilter.FilterOperator = rowFilter.FilterOperator _
            AndAlso If(givenFilter.FilterValue, "").Equals(If(rowFilter.FilterValue, ""), StringComparison.InvariantCultureIgnoreCase) Then
                num = num + 1
            End If
            ' Stops as soon as a second match is seen, since more matches cannot change the
            ' answer.
            If num >= 2 Then Return True
        Next
        Return num >= 2
    End Function

    ''' <summary>
    ''' True when another filter on the same field declares a different data type. The given filter
    ''' never matches itself, because its own type is equal.
    ''' </summary>
    Public Function hasDuplicateFilterType(ByVal givenFilter As RowFilter) As Boolean
        For Each rowFilter As RowFilter In Items
            If givenFilter.FilterField = rowFilter.FilterField Then
                If givenFilter.FilterType <> rowFilter.FilterType Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function


    Protected Overrides Sub OnListChanged(e As System.ComponentModel.ListChangedEventArgs)

    End Sub

#End Region
End Class
