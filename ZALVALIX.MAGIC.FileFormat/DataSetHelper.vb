''' <summary>
''' Groups the rows of a DataTable, the way the consolidating formats (CWS, Mr.Omakase India,
''' Mr.Omakase India II and iFTS-2 MultiLine) need it.
''' </summary>
Public Class DataSetHelper

    Public ds As DataSet

    Public Sub New()
    End Sub

    Public Sub New(ByRef DataSet As DataSet)
        ds = DataSet
    End Sub

    ''' <summary>
    ''' Returns one row per distinct GroupBy value set, in the order the groups first appear.
    ''' FieldList is comma-separated: a plain column name takes the group's first value, and
    ''' "sum{Column}=Name" or "count{Column}=Name" adds the sum or the count of the group's rows.
    ''' A column "S.No." numbers the groups from 1. When SumFieldName names a column of the
    ''' result, Total receives the sum of that column. AddToDataSet adds the result to ds.
    ''' </summary>
    Public Function SelectGroupByInto2(ByVal TableName As String, ByVal SourceTable As DataTable, ByVal FieldList As String, _
                                       ByVal RowFilter As String, ByVal GroupBy As String, ByVal AddToDataSet As Boolean, _
                                       ByVal SumFieldName As String, ByRef Total As Decimal) As DataTable

        Dim _fields As New List(Of String())
        Dim _result As New DataTable(TableName)
        _result.Columns.Add("S.No.", GetType(Integer))

        ' Each entry becomes {function, source column, result column}.
        For Each _item As String In FieldList.Split(","c)
            Dim _field As String = _item.Trim
            If _field = "" Then Continue For
            If _field.Contains("{") Then
                Dim _function As String = _field.Substring(0, _field.IndexOf("{"c)).Trim.ToUpper
                Dim _source As String = _field.Substring(_field.IndexOf("{"c) + 1, _field.IndexOf("}"c) - _field.IndexOf("{"c) - 1).Trim
                Dim _name As String = _source
                If _field.IndexOf("="c, _field.IndexOf("}"c)) > 0 Then _name = _field.Substring(_field.IndexOf("="c, _field.IndexOf("}"c)) + 1).Trim
                _fields.Add(New String() {_function, _source, _name})
                _result.Columns.Add(_name, IIf(_function = "COUNT", GetType(Integer), GetType(Decimal)))
            Else
                _fields.Add(New String() {"", _field, _field})
                _result.Columns.Add(_field, SourceTable.Columns(_field).DataType)
            End If
        Next

        Dim _groupByFields As New List(Of String)
        For Each _item As String In GroupBy.Split(","c)
            If _item.Trim <> "" Then _groupByFields.Add(_item.Trim)
        Next

        Dim _groups As New List(Of String)
        Dim _groupRows As New Dictionary(Of String, List(Of DataRow))
        For Each _row As DataRow In SourceTable.Select(RowFilter)
            Dim _key As String = GroupKey(_row, _groupByFields)
            If Not _groupRows.ContainsKey(_key) Then
                _groups.Add(_key)
                _groupRows.Add(_key, New List(Of DataRow))
            End If
            _groupRows(_key).Add(_row)
        Next

        Total = 0
        For Each _key As String In _groups
            Dim _newRow As DataRow = _result.NewRow
            _newRow("S.No.") = _result.Rows.Count + 1
            For Each _field As String() In _fields
                Select Case _field(0)
                    Case ""
                        _newRow(_field(2)) = _groupRows(_key)(0)(_field(1))
                    Case "COUNT"
                        _newRow(_field(2)) = _groupRows(_key).Count
                    Case "SUM"
                        Dim _sum As Decimal = 0
                        For Each _row As DataRow In _groupRows(_key)
                            If _row(_field(1)).ToString.Trim <> "" Then _sum += Convert.ToDecimal(_row(_field(1)))
                        Next
                        _newRow(_field(2)) = _sum
                End Select
            Next
            _result.Rows.Add(_newRow)
            If Not String.IsNullOrEmpty(SumFieldName) AndAlso _result.Columns.Contains(SumFieldName) Then
                Total += Convert.ToDecimal(_newRow(SumFieldName))
            End If
        Next

        If AddToDataSet AndAlso ds IsNot Nothing Then ds.Tables.Add(_result)
        Return _result
    End Function

    ''' <summary>
    ''' Consolidates payment rows: one row per distinct GroupByFields value set, in the order the
    ''' groups first appear, with the columns of SourceTable. Each reference field holds its
    ''' AppendText followed by the group's values joined by commas; AmountField holds the group's
    ''' sum when IsSumAmount is set, else the first row's amount; every other column takes the
    ''' first row's value. Column "IDs" lists the group's IDs for an "ID in (...)" filter.
    ''' </summary>
    Public Function SelectGroupByInto5(ByVal TableName As String, ByVal SourceTable As DataTable, ByVal GroupByFields As List(Of String), _
                                       ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String), _
                                       ByVal AmountField As String, ByVal IsSumAmount As Boolean) As DataTable

        Dim _result As DataTable = SourceTable.Clone
        _result.TableName = TableName
        _result.Columns.Add("IDs", GetType(String))

        Dim _groups As New List(Of String)
        Dim _groupRows As New Dictionary(Of String, List(Of DataRow))
        For Each _row As DataRow In SourceTable.Rows
            Dim _key As String = GroupKey(_row, GroupByFields)
            If Not _groupRows.ContainsKey(_key) Then
                _groups.Add(_key)
                _groupRows.Add(_key, New List(Of DataRow))
            End If
            _groupRows(_key).Add(_row)
        Next

        For Each _key As String In _groups
            Dim _rows As List(Of DataRow) = _groupRows(_key)
            Dim _newRow As DataRow = _result.NewRow
            For Each _column As DataColumn In SourceTable.Columns
                _newRow(_column.ColumnName) = _rows(0)(_column.ColumnName)
            Next

            Dim _ids As New List(Of String)
            Dim _amount As Decimal = 0
            For Each _row As DataRow In _rows
                _ids.Add("'" & _row("ID").ToString.Replace("'", "''") & "'")
                If IsSumAmount AndAlso _row(AmountField).ToString.Trim <> "" Then _amount += Convert.ToDecimal(_row(AmountField).ToString)
            Next
            _newRow("IDs") = String.Join(",", _ids.ToArray)
            If IsSumAmount Then _newRow(AmountField) = _amount.ToString

            For _index As Integer = 0 To ReferenceFields.Count - 1
                Dim _values As New List(Of String)
                For Each _row As DataRow In _rows
                    _values.Add(_row(ReferenceFields(_index)).ToString)
                Next
                _newRow(ReferenceFields(_index)) = IIf(_index < AppendText.Count, AppendText(_index), "") & String.Join(",", _values.ToArray)
            Next
            _result.Rows.Add(_newRow)
        Next

        Return _result
    End Function

    Private Shared Function GroupKey(ByVal Row As DataRow, ByVal Fields As List(Of String)) As String
        Dim _key As New System.Text.StringBuilder
        For Each _field As String In Fields
            _key.Append(Row(_field).ToString).Append(ChrW(0))
        Next
        Return _key.ToString
    End Function

End Class
