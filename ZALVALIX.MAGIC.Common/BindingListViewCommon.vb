' Presents a filtered and sorted view over an IList(Of T) through the data-binding list
' interfaces, leaving the order and contents of the source list untouched. _viewIndex holds
' ListItem wrappers, each recording the item's position in the source (BaseIndex) and a cache of
' the values being sorted on. UpdateView rebuilds that index from the source through the filter
' engine and then re-sorts it with the shared SortComparer; SourceChanged patches it one entry at
' a time when the source is an IBindingList. Reads go through the view, while Add, Insert, Remove
' and Clear go to the source, so the view only follows them when the source raises ListChanged.
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Collections.Specialized

Public Class BindingListViewCommon(Of T As {New, CommonListItem})
    Implements IList(Of T), ComponentModel.IBindingList, ICancelAddNew, IBindingListView

#Region "Fields"
    ''' <summary>
    ''' Source list; all edits are forwarded here and view positions are translated back to
    ''' positions in this list.
    ''' </summary>
    Private _list As IList(Of T)
    ''' <summary>
    ''' Set together with _bindingList in the List setter: both are non-empty only when the source
    ''' implements IBindingList.
    ''' </summary>
    Private _supportsBinding As Boolean
    Private _bindingList As ComponentModel.IBindingList

    ''' <summary>
    ''' Set by SortView; UpdateView re-sorts a rebuilt view only while this is True.
    ''' </summary>
    Private _sorted As Boolean = False
    Private _sortDirection As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending
    ''' <summary>
    ''' At most one of _sortProperty and _sortDescriptions is set, because each ApplySort overload
    ''' clears the other.
    ''' </summary>
    Private _sortProperty As ComponentModel.PropertyDescriptor = Nothing
    Private _sortDescriptions As ComponentModel.ListSortDescriptionCollection = Nothing

    ''' <summary>
    ''' True when the last UpdateView ran with a non-empty filter string.
    ''' </summary>
    Private _filtered As Boolean = False
    Private _filterString As String = String.Empty
    ''' <summary>
    ''' Created lazily by the FilterEngine getter, so it is never Nothing when read through the
    ''' property.
    ''' </summary>
    Private _filterEngine As IFilterEngine(Of T) = Nothing

    ''' <summary>
    ''' Rows in the order consumers see them; each entry's BaseIndex is that row's position in
    ''' _list.
    ''' </summary>
    Private _viewIndex As New List(Of ListItem)
    ''' <summary>
    ''' One comparer reused for every sort; SortView resets its criteria before each sort.
    ''' </summary>
    Private _sortComparer As New SortComparer
#End Region

#Region "Properties"
    Public Property Filter As String
        Get
            Return _filterString
        End Get
        Set(ByVal value As String)
            ' Setting the same string again does nothing. Otherwise assigning Nothing to
            ' FilterEngine makes its setter replace the current engine with a DefaultFilterEngine
            ' carrying the new string, and the view is then rebuilt.
            If _filterString <> value Then
                _filterString = value
                FilterEngine = Nothing
                UpdateView()
            End If
        End Set
    End Property

    Public Property [Sort] As String
        Get
            Dim Result As String = String.Empty

            ' A single-property sort takes precedence over a collection. For example, sorting on
            ' Name descending then Age ascending reads back as "Name DESC, Age ASC".
            If _sortProperty IsNot Nothing Then
                Result = GetSortString(_sortProperty, _sortDirection)
            ElseIf _sortDescriptions IsNot Nothing AndAlso _sortDescriptions.Count > 0 Then
                Dim Items As New Text.StringBuilder

                For Each Item As ListSortDescription In _sortDescriptions
                    If Items.Length > 0 Then Items.Append(", ")
                    Items.Append(GetSortString(Item.PropertyDescriptor, Item.SortDirection))
                Next
                Result = Items.ToString()
            End If

            Return Result
        End Get
        Set(ByVal value As String)
            ' Null or empty clears every sort criterion and returns the view to source order.
            If String.IsNullOrEmpty(value) Then
                UndoSort()
                Exit Property
            End If

            ' Each comma starts a new expression, so a bracketed property name cannot contain a
            ' comma.
            Dim SortExpressions() As String = value.Split(","c)

            ' One expression goes through the single-property ApplySort, so SortProperty is set
            ' and SortDescriptions is Nothing; two or more go through the collection overload.
            If SortExpressions.Length = 1 Then
                Dim Item As ListSortDescription = GetSortDescription(SortExpressions(0).Trim)
                ApplySort(Item.PropertyDescriptor, Item.SortDirection)
            Else

                Dim Items As New List(Of ListSortDescription)

                For i As Integer = 0 To SortExpressions.Length - 1
                    Items.Add(GetSortDescription(SortExpressions(i).Trim))
                Next

                Dim ListSort As New ComponentModel.ListSortDescriptionCollection(Items.ToArray)

                ApplySort(ListSort)
            End If
        End Set
    End Property


    Private Function GetSortString(ByVal prop As ComponentModel.PropertyDescriptor, ByVal sortDirection As ComponentModel.ListSortDirection) As String
        Const SortFormat As String = "{0} {1}"
        Dim PropName As String = prop.Name
        ' IIf evaluates both branches and returns Object, hence the CStr.
        Dim PropDir As String = CStr(IIf(sortDirection = ComponentModel.ListSortDirection.Ascending, "ASC", "DESC"))

        Return String.Format(SortFormat, PropName, PropDir)
    End Function

    Private Function GetSortDescription(ByVal input As String) As ComponentModel.ListSortDescription
        Dim PropertyName As String
        Dim Direction As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending
        Dim options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture
        ' Accepts either a bracketed name, which may contain spaces, or a run of non-space
        ' characters, optionally followed by spaces and ASC or DESC in any case. "[Last Name]
        ' desc" gives Property "Last Name" and Descending; "Age" gives Ascending by default.
        ' ExplicitCapture keeps only the named groups.
        Dim SortExpressionRegex As New Regex("^((\[(?<Property>.+)\])|(?<Property>\S+))([ ]+(?<Direction>ASC|DESC))?$", options)
        Dim Match As Match = SortExpressionRegex.Match(input)

        If Match IsNot Nothing AndAlso Match.Success Then
            PropertyName = Match.Groups("Property").Value
            Dim Dir As Group = Match.Groups("Direction")
            If Dir IsNot Nothing AndAlso Dir.Success Then
                ' The regex admits only ASC or DESC here, so anything other than ASC is DESC.
                Direction = CType(IIf(Dir.Value.ToUpper = "ASC", ComponentModel.ListSortDirection.Ascending, ComponentModel.ListSortDirection.Descending), ComponentModel.ListSortDirection)
            End If
        Else
            ' For example, "Name sideways" fails, because after the name only ASC or DESC may
            ' follow before the end of the string.
            Throw New ArgumentException("Invalid sort expression")
        End If

        ' The name must match a TypeDescriptor property of T, not just any member of the item.
        Dim PropDesc As ComponentModel.PropertyDescriptor = GetPropertyDescriptor(PropertyName)
        If PropDesc Is Nothing Then
            Throw New ArgumentException("The property '" & PropertyName & "' is not a property of the list item type.")
        End If

        Return New ComponentModel.ListSortDescription(PropDesc, Direction)
    End Function

#End Region

#Region "Constructor"
    Sub New(ByVal listArg As IList(Of T))
        ' Assigning through the property subscribes to the source's change events and builds the
        ' view immediately.
        MyClass.List = listArg
    End Sub

    Sub New(ByVal listArg As IList(Of T), ByVal filterEngine As IFilterEngine(Of T))
        ' The engine is assigned before the list so that the first UpdateView, run by the List
        ' setter, already sees it.
        Me.FilterEngine = filterEngine
        MyClass.List = listArg
    End Sub
#End Region

#Region "Fields maniupulation"
    Public Property List() As IList(Of T)
        Get
            Return _list
        End Get
        Set(ByVal value As IList(Of T))
            ' Unhook the previous binding source first, so the old list no longer drives this view
            ' after it is replaced.
            If _bindingList IsNot Nothing Then
                RemoveHandler _bindingList.ListChanged, AddressOf SourceChanged
                _bindingList = Nothing
                _supportsBinding = False
            End If

            _list = value

            ' Only an IBindingList source can report its changes, so only then is the view kept in
            ' step incrementally.
            If TypeOf _list Is ComponentModel.IBindingList Then
                _supportsBinding = True
                _bindingList = CType(_list, ComponentModel.IBindingList)
                AddHandler _bindingList.ListChanged, AddressOf SourceChanged
            End If

            UpdateView()
        End Set
    End Property

    Public Property FilterEngine() As IFilterEngine(Of T)
        Get
            If _filterEngine Is Nothing Then
                ' Lazily built from the current filter string, so the getter never returns
                ' Nothing.
                _filterEngine = New DefaultFilterEngine(Of T)(_filterString)
            End If

            Return _filterEngine
        End Get
        Set(ByVal value As IFilterEngine(Of T))
            _filterEngine = value
            ' Assigning Nothing installs a default engine that carries the current filter string
            ' instead of leaving no engine.
            If _filterEngine Is Nothing Then
                _filterEngine = New DefaultFilterEngine(Of T)
                _filterEngine.FilterString = _filterString
            End If
        End Set
    End Property

    Public ReadOnly Property IsFiltered() As Boolean
        Get
            Return _filtered
        End Get
    End Property

    ''' <summary>
    ''' Gathers the descriptors of the active sort so that each new ListItem can cache those values
    ''' up front; the collection is empty when the view is unsorted.
    ''' </summary>
    Private Function GetSortProperties() As ComponentModel.PropertyDescriptorCollection
        Dim props As New List(Of ComponentModel.PropertyDescriptor)

        If _sortProperty IsNot Nothing Then
            props.Add(_sortProperty)
        ElseIf _sortDescriptions IsNot Nothing Then
            For Each prop As ComponentModel.ListSortDescription In _sortDescriptions
                props.Add(prop.PropertyDescriptor)
            Next
        End If

        Return New ComponentModel.PropertyDescriptorCollection(props.ToArray)
    End Function

    ''' <summary>
    ''' Translates a change in the source into a change in the view and raises ListChanged with view
    ''' positions, so bound controls index into the view.
    ''' </summary>
    Private Sub SourceChanged(ByVal sender As Object, ByVal e As ComponentModel.ListChangedEventArgs)
        Dim originalIndex As Integer = -1
        Dim viewIndex As Integer = -1

        Dim props As ComponentModel.PropertyDescriptorCollection = GetSortProperties()

        Select Case e.ListChangedType
            Case ListChangedType.ItemAdded
                ' Source entries at or after the insertion point move up by one. For example,
                ' inserting X at 1 into [A,B,C] moves B and C from 1,2 to 2,3, and X is added with
                ' BaseIndex 1.
                originalIndex = e.NewIndex
                For Each Item As ListItem In _viewIndex
                    If Item.BaseIndex >= originalIndex Then
                        Item.BaseIndex += 1
                    End If
                Next
                Dim sourceItem As T = _list(originalIndex)
                ' The new row is appended at the end of the view without evaluating the filter or
                ' re-sorting, so it appears last until the next UpdateView.
                _viewIndex.Add(New ListItem(sourceItem, originalIndex, props))
                viewIndex = _viewIndex.Count - 1
                OnListChanged(New ListChangedEventArgs(e.ListChangedType, viewIndex))

            Case ListChangedType.ItemChanged
                originalIndex = e.NewIndex
                ' -1 when the changed source item is filtered out of the view; then nothing is
                ' replaced or raised.
                viewIndex = GetViewPosition(originalIndex)
                If viewIndex <> -1 Then
                    Dim sourceItem As T = _list(originalIndex)
                    ' A fresh wrapper re-reads the cached sort values, but the row keeps its
                    ' current view position and is not re-sorted.
                    _viewIndex(viewIndex) = New ListItem(sourceItem, originalIndex, props)
                End If

                If viewIndex <> -1 Then
                    OnListChanged(New ListChangedEventArgs(e.ListChangedType, viewIndex))
                End If

            Case ListChangedType.ItemDeleted
                ' NewIndex is the source position that was removed; its view entry is found before
                ' the indexes are shifted down.
                originalIndex = e.NewIndex
                viewIndex = GetViewPosition(originalIndex)

                If viewIndex <> -1 Then
                    _viewIndex.RemoveAt(viewIndex)
                End If

                ' Entries above the removed position move down by one. For example, deleting B
                ' from [A,B,C] changes C's BaseIndex from 2 to 1.
                For Each Item As ListItem In _viewIndex
                    If Item.BaseIndex > e.NewIndex Then
                        Item.BaseIndex -= 1
                    End If
                Next

                If viewIndex > -1 Then
                    OnListChanged(New ListChangedEventArgs(e.ListChangedType, viewIndex))
                End If

            Case Else
                ' Resets, moves and descriptor changes cannot be patched entry by entry, so the
                ' view is rebuilt from scratch.
                UpdateView()
        End Select
    End Sub

    ''' <summary>
    ''' Returns the source position boxed as Object; callers convert it back with CInt.
    ''' </summary>
    Private Function GetOriginalPosition(ByVal viewPosition As Integer) As Object
        Return _viewIndex(viewPosition).BaseIndex
    End Function

    ''' <summary>
    ''' Linear scan of the view. Returns -1 when the source item is filtered out or the position is
    ''' -1, since no entry has BaseIndex -1.
    ''' </summary>
    Private Function GetViewPosition(ByVal originaPosition As Integer) As Integer
        Dim i As Integer
        Dim viewPosition As Integer = -1

        For i = 0 To _viewIndex.Count - 1
            If _viewIndex(i).BaseIndex = originaPosition Then
                viewPosition = i
                Exit For
            End If
        Next
        Return viewPosition
    End Function

    ''' <summary>
    ''' Rebuilds the view from the whole source, applies the filter, re-sorts if a sort is active,
    ''' and raises a single Reset.
    ''' </summary>
    Private Sub UpdateView()
        ' Counts every source item, including those filtered out, so that BaseIndex stays the true
        ' source position. With [A,B,C] and a filter keeping A and C, the entries get 0 and 2.
        Dim itemIndex As Integer = 0

        Dim props As ComponentModel.PropertyDescriptorCollection = GetSortProperties()

        _viewIndex.Clear()

        ' Read through the property so that a default engine exists before any evaluation.
        Dim engine As IFilterEngine(Of T) = FilterEngine

        If String.IsNullOrEmpty(_filterString) Then
            For Each sourceItem As T In _list
                _viewIndex.Add(New ListItem(sourceItem, itemIndex, props))
                itemIndex += 1
            Next

            _filtered = False
        Else
            For Each sourceItem As T In _list
                If engine.Evaluate(sourceItem) Then
                    _viewIndex.Add(New ListItem(sourceItem, itemIndex, props))
                End If
                itemIndex += 1
            Next

            _filtered = True
        End If

        If _sorted Then
            ' False suppresses SortView's own Reset, so only the Reset below is raised.
            SortView(False)
        End If

        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, 0))
    End Sub

    ''' <summary>
    ''' Picks the single property first, then the collection; with neither, the comparer falls back
    ''' to BaseIndex, which restores source order. List.Sort is not stable, so rows with equal keys
    ''' may change relative order.
    ''' </summary>
    Private Sub SortView(ByVal raiseListChanged As Boolean)
        If _sortProperty IsNot Nothing Then
            _sortComparer.SetSortCriteria(_sortProperty, _sortDirection)
            _sorted = True
        ElseIf _sortDescriptions IsNot Nothing AndAlso _sortDescriptions.Count > 0 Then
            _sortComparer.SetSortCriteria(_sortDescriptions)
            _sorted = True
        Else
            _sortComparer.SetSortCriteria()
            _sorted = False
        End If

        _viewIndex.Sort(_sortComparer)
        If raiseListChanged Then
            OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, 0))
        End If
    End Sub

    ''' <summary>
    ''' Clearing all criteria lets SortView set _sorted to False and sort back into source order,
    ''' raising a Reset.
    ''' </summary>
    Private Sub UndoSort()
        _sortProperty = Nothing
        _sortDirection = ComponentModel.ListSortDirection.Ascending
        _sortDescriptions = Nothing
        SortView(True)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty name or when T exposes no property with that name.
    ''' </summary>
    Private Function GetPropertyDescriptor(ByVal propertyName As String) As ComponentModel.PropertyDescriptor
        Dim Result As ComponentModel.PropertyDescriptor = Nothing

        If Not String.IsNullOrEmpty(propertyName) Then
            Dim itemType As Type = GetType(T)
            For Each prop As ComponentModel.PropertyDescriptor In ComponentModel.TypeDescriptor.GetProperties(itemType)
                If prop.Name = propertyName Then
                    Result = prop
                    Exit For
                End If
            Next
        End If

        Return Result
    End Function

#End Region

#Region "IList(Of T)"

    ''' <summary>
    ''' Goes straight to the source; the view shows the item only once the source raises ListChanged
    ''' or the view is rebuilt.
    ''' </summary>
    Public Sub Add(ByVal item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        _list.Add(item)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        _list.Clear()
    End Sub

    Public Function Contains(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
        Return _list.Contains(item)
    End Function

    ''' <summary>
    ''' Copies from the source in source order, including rows that the filter hides.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
        _list.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of T).Count
        Get
            ' Counts only the visible rows, not the source items.
            Return _viewIndex.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            Return _list.IsReadOnly
        End Get
    End Property

    Public Function Remove(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
        Return _list.Remove(item)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        ' The enumerator shares the live view index, so it reflects sorting and filtering.
        Return New ViewEnumerator(_list, _viewIndex)
    End Function


    Public Function IndexOf(ByVal item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf
        ' A missing item gives -1 from the source, which GetViewPosition passes through as -1; so
        ' does an item that is present but filtered out.
        Return GetViewPosition(_list.IndexOf(item))
    End Function

    ''' <summary>
    ''' Index is taken as a position in the source list, not in the view.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        _list.Insert(index, item)
    End Sub

    Default Public Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item
        Get
            ' Returns the item captured in the wrapper when the row was built.
            Return _viewIndex(index).Item
        End Get
        Set(ByVal value As T)
            ' The view index is mapped to the source position before writing.
            _list(CInt(GetOriginalPosition(index))) = value
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        ' Maps the view row to its source position, so the removal deletes the row the caller
        ' sees.
        _list.RemoveAt(CInt(GetOriginalPosition(index)))
    End Sub


#End Region

#Region "IEnumerable"
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
#End Region

#Region "IBindingList"
    ''' <summary>
    ''' Does nothing when the source cannot take indexes.
    ''' </summary>
    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex
        If _supportsBinding Then
            _bindingList.AddIndex([property])
        End If
    End Sub


    Public Function AddNew() As Object Implements ComponentModel.IBindingList.AddNew
        Dim Result As T

        ' A binding source creates and adds the item itself, and its ItemAdded event appends the
        ' row at the end of the view. Otherwise a new T is returned without being added to any
        ' list.
        If _supportsBinding Then
            Result = CType(_bindingList.AddNew, T)
        Else
            Result = Activator.CreateInstance(Of T)()
        End If

        Return Result
    End Function
    Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
        Get
            Dim Result As Boolean
            ' Editing, adding and removing are all reported as not allowed when the source is not
            ' an IBindingList.
            If _supportsBinding Then
                Result = _bindingList.AllowEdit
            Else
                Result = False
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
        Get
            Dim Result As Boolean
            If _supportsBinding Then
                Result = _bindingList.AllowNew
            Else
                Result = False
            End If
            Return Result
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
        Get
            Dim Result As Boolean
            If _supportsBinding Then
                Result = _bindingList.AllowRemove
            Else
                Result = False
            End If
            Return Result
        End Get
    End Property

    Public Sub ApplySort(ByVal [property] As ComponentModel.PropertyDescriptor, ByVal direction As ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort
        ' Clearing the descriptions makes this single property the only criterion.
        _sortProperty = [property]
        _sortDirection = direction
        _sortDescriptions = Nothing
        SortView(True)
    End Sub

    Public Function Find(ByVal [property] As String, ByVal key As Object) As Integer
        Dim propertyDesc As ComponentModel.PropertyDescriptor = GetPropertyDescriptor([property])
        Dim Result As Integer

        ' An unknown property name gives -1 instead of throwing.
        If propertyDesc IsNot Nothing Then
            Result = Find1(propertyDesc, key)
        Else
            Result = -1
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Linear search in view order that returns a view index. Items whose value is Nothing never
    ''' match, even when the key is Nothing.
    ''' </summary>
    Public Function Find1(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find
        Dim Result As Integer = -1

        For i As Integer = 0 To Count - 1 Step 1
            Dim TheItem As T = Item(i)
            Dim TheValue As Object = [property].GetValue(TheItem)
            If TheValue IsNot Nothing AndAlso TheValue.Equals(key) Then
                Result = i
                Exit For
            End If
            Result = -1
        Next

        Return Result
    End Function

    Public ReadOnly Property IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
        Get
            Return _sorted
        End Get
    End Property

    Public Event ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Implements System.ComponentModel.IBindingList.ListChanged

    ''' <summary>
    ''' Overridable so that a derived view can observe or reshape every notification this class
    ''' raises.
    ''' </summary>
    Protected Overridable Sub OnListChanged(ByVal e As System.ComponentModel.ListChangedEventArgs)
        RaiseEvent ListChanged(Me, e)
    End Sub

    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
        If _supportsBinding Then
            _bindingList.RemoveIndex([property])
        End If
    End Sub

    Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
        UndoSort()
    End Sub

    Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
        Get
            Return _sortDirection
        End Get
    End Property

    Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
        Get
            Return _sortProperty
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
            ' Change notification, searching and sorting are always reported as supported,
            ' whatever the source list supports.
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property

#End Region

#Region "ICollection"
    Private Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        ' The array must really be a T() array; any other array type fails the cast.
        CopyTo(CType(array, T()), index)
    End Sub

    Private ReadOnly Property Count1 As Integer Implements ICollection.Count
        Get
            Return Me.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region "IList"

    ''' <summary>
    ''' Returns the view position of the source's last item: the new row when the source appends and
    ''' reports it, otherwise -1.
    ''' </summary>
    Public Function Add1(ByVal value As Object) As Integer Implements IList.Add
        Add(CType(value, T))
        Return GetViewPosition(_list.Count - 1)
    End Function

    Public Sub Clear1() Implements IList.Clear
        Clear()
    End Sub

    Public Function Contains1(ByVal value As Object) As Boolean Implements IList.Contains
        Return Contains(CType(value, T))
    End Function

    Public Function IndexOf1(ByVal value As Object) As Integer Implements IList.IndexOf
        Return IndexOf(CType(value, T))
    End Function

    Public Sub Insert1(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
        Insert(index, CType(value, T))
    End Sub


    Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IList_IsReadOnly As Boolean Implements IList.IsReadOnly
        Get
            Return Me.IsReadOnly
        End Get
    End Property

    Private Property Item1(ByVal index As Integer) As Object Implements IList.Item
        Get
            Return Me.Item(index)
        End Get
        Set(ByVal value As Object)
            Me.Item(index) = CType(value, T)
        End Set
    End Property

    Public Sub Remove1(ByVal value As Object) Implements IList.Remove
        Remove(CType(value, T))
    End Sub

    Public Sub RemoveAt1(ByVal index As Integer) Implements IList.RemoveAt
        RemoveAt(index)
    End Sub

#End Region

#Region "ICancelAddNew"

    Public Sub CancelNew(ByVal itemIndex As Integer) Implements System.ComponentModel.ICancelAddNew.CancelNew
        Dim AddNewList As ICancelAddNew = TryCast(_list, ICancelAddNew)
        Dim sourceIndex As Integer = itemIndex
        ' The index is a view position and is translated to a source position when in range;
        ' out-of-range values pass through unchanged.
        If itemIndex >= 0 AndAlso itemIndex < _viewIndex.Count Then sourceIndex = CInt(GetOriginalPosition(itemIndex))
        If AddNewList IsNot Nothing Then
            AddNewList.CancelNew(sourceIndex)
        Else
            ' Without ICancelAddNew on the source, cancelling simply removes the item from the
            ' source.
            _list.RemoveAt(sourceIndex)
        End If

    End Sub

    Public Sub EndNew(ByVal itemIndex As Integer) Implements System.ComponentModel.ICancelAddNew.EndNew
        Dim AddNewList As ICancelAddNew = TryCast(_list, ICancelAddNew)
        If AddNewList IsNot Nothing Then
            ' Unlike CancelNew, the index is forwarded as given, without translating it to a
            ' source position.
            AddNewList.EndNew(itemIndex)
        End If
    End Sub

#End Region

#Region "IBindingListView"
    Public Sub ApplySort(ByVal sorts As System.ComponentModel.ListSortDescriptionCollection) Implements System.ComponentModel.IBindingListView.ApplySort
        ' Clearing the single property means SortProperty reads Nothing and SortDirection reads
        ' Ascending while this collection is in effect.
        _sortDescriptions = sorts
        _sortDirection = ComponentModel.ListSortDirection.Ascending
        _sortProperty = Nothing
        SortView(True)
    End Sub

    Private Property Filter1 As String Implements IBindingListView.Filter
        Get
            Return Me.Filter
        End Get
        Set(ByVal value As String)
            Me.Filter = value
        End Set
    End Property

    Public Sub RemoveFilter() Implements System.ComponentModel.IBindingListView.RemoveFilter
        ' An empty filter shows every source item; when no filter is set the setter sees no change
        ' and does nothing.
        Me.Filter = String.Empty
    End Sub

    Public ReadOnly Property SortDescriptions() As System.ComponentModel.ListSortDescriptionCollection Implements System.ComponentModel.IBindingListView.SortDescriptions
        Get
            Return _sortDescriptions
        End Get
    End Property

    Public ReadOnly Property SupportsAdvancedSorting() As Boolean Implements System.ComponentModel.IBindingListView.SupportsAdvancedSorting
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFiltering() As Boolean Implements System.ComponentModel.IBindingListView.SupportsFiltering
        Get
            Return True
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Pairs a source item with its source position and a per-item cache of property values used by
    ''' the comparer.
    ''' </summary>
    Private Class ListItem
        Private _item As T
        Private _baseIndex As Integer

        ''' <summary>
        ''' HybridDictionary keys the cache by PropertyDescriptor and returns Nothing for a missing
        ''' key.
        ''' </summary>
        Private _itemValues As HybridDictionary = New HybridDictionary()

        Public ReadOnly Property Item() As T
            Get
                Return _item
            End Get
        End Property

        Public Property BaseIndex() As Integer
            Get
                Return _baseIndex
            End Get
            Set(ByVal value As Integer)
                _baseIndex = value
            End Set
        End Property

        Sub New(ByVal item As T, ByVal baseIndex As Integer)
            _item = item
            _baseIndex = baseIndex
        End Sub

        Sub New(ByVal item As T, ByVal baseIndex As Integer, ByVal properties As ComponentModel.PropertyDescriptorCollection)
            _item = item
            _baseIndex = baseIndex
            CachePropertyValues(properties)
        End Sub

        ''' <summary>
        ''' Reads the value lazily on a cache miss. A value that is Nothing cannot be told apart
        ''' from a missing entry, so it is read again on every call.
        ''' </summary>
        Public Function GetPropertyValue(ByVal propertyDesc As ComponentModel.PropertyDescriptor) As Object
            Dim Result As Object = _itemValues(propertyDesc)

            If Result Is Nothing Then
                Result = propertyDesc.GetValue(_item)
                _itemValues(propertyDesc) = Result
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Snapshots the values when the wrapper is built; later edits to the item are not seen by
        ''' sorting until the wrapper is replaced or the view rebuilt.
        ''' </summary>
        Public Sub CachePropertyValues(ByVal properties As ComponentModel.PropertyDescriptorCollection)
            For Each prop As ComponentModel.PropertyDescriptor In properties
                _itemValues(prop) = prop.GetValue(_item)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Orders ListItems by cached property values, either by one property or by several in turn.
    ''' </summary>
    Private Class SortComparer
        Implements IComparer(Of ListItem)

        Private _sortCollection As ComponentModel.ListSortDescriptionCollection = Nothing
        Private _propDesc As ComponentModel.PropertyDescriptor = Nothing
        Private _direction As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending

        Sub New()
        End Sub

        ''' <summary>
        ''' Sets only the single-property fields and leaves any collection in place; Compare still
        ''' gives the single property precedence.
        ''' </summary>
        Public Sub SetPropertyCriteria(ByVal propDesc As ComponentModel.PropertyDescriptor, ByVal direction As ComponentModel.ListSortDirection)
            _propDesc = propDesc
            _direction = direction
        End Sub

        Public Sub SetCollectionCriteria(ByVal sortCollection As ComponentModel.ListSortDescriptionCollection)
            _sortCollection = sortCollection
        End Sub

        ''' <summary>
        ''' With no criteria, Compare orders entries by BaseIndex, that is, by source position.
        ''' </summary>
        Public Sub SetSortCriteria()
            _propDesc = Nothing
            _direction = ComponentModel.ListSortDirection.Ascending
            _sortCollection = Nothing
        End Sub

        Public Sub SetSortCriteria(ByVal propDesc As ComponentModel.PropertyDescriptor, ByVal direction As ComponentModel.ListSortDirection)
            _propDesc = propDesc
            _direction = direction
            _sortCollection = Nothing
        End Sub

        Public Sub SetSortCriteria(ByVal sortCollection As ComponentModel.ListSortDescriptionCollection)
            _propDesc = Nothing
            _direction = ComponentModel.ListSortDirection.Ascending
            _sortCollection = sortCollection
        End Sub

        ''' <summary>
        ''' Precedence is single property, then the collection, then source position.
        ''' </summary>
        Public Function Compare(ByVal x As ListItem, ByVal y As ListItem) As Integer Implements System.Collections.Generic.IComparer(Of ListItem).Compare
            Dim Result As Integer = 0
            If _propDesc IsNot Nothing Then
                Dim xValue As Object = x.GetPropertyValue(_propDesc)
                Dim yValue As Object = y.GetPropertyValue(_propDesc)

                Result = CompareValues(xValue, yValue, _direction)
            ElseIf _sortCollection IsNot Nothing AndAlso _sortCollection.Count > 0 Then
                Result = MultiPropertyComparer(x, y)
            Else
                Result = x.BaseIndex.CompareTo(y.BaseIndex)
            End If
            Return Result
        End Function


        ''' <summary>
        ''' Uses x's IComparable first, otherwise y's with the sign flipped, otherwise string
        ''' comparison. For x Nothing and y 5, 5.CompareTo(Nothing) is 1, so the result is -1 and
        ''' Nothing sorts first when ascending. Values of different types can make CompareTo throw
        ''' ArgumentException.
        ''' </summary>
        Private Function CompareValues(ByVal xValue As Object, ByVal yValue As Object, ByVal direction As ComponentModel.ListSortDirection) As Integer
            Dim retValue As Integer = 0
            Dim Implemented As Boolean = False
            Dim xComparable As IComparable = TryCast(xValue, IComparable)

            If xComparable IsNot Nothing Then
                retValue = xComparable.CompareTo(yValue)
                Implemented = True
            Else
                Dim yComparable As IComparable = TryCast(yValue, IComparable)
                If yComparable IsNot Nothing Then
                    retValue = -Math.Sign(yComparable.CompareTo(xValue))
                    Implemented = True
                End If
            End If

            If Not Implemented Then
                ' Convert.ToString turns Nothing into an empty string, so two values that are
                ' neither comparable nor set still compare.
                retValue = Convert.ToString(xValue).CompareTo(Convert.ToString(yValue))
            End If

            ' Descending simply negates the result.
            If direction = ComponentModel.ListSortDirection.Descending Then
                retValue = retValue * -1
            End If

            Return retValue
        End Function

        ''' <summary>
        ''' The first property that differs decides. With "Last ASC, First DESC", two rows with
        ''' equal Last are ordered by First descending.
        ''' </summary>
        Private Function MultiPropertyComparer(ByVal x As ListItem, ByVal y As ListItem) As Integer
            Dim Result As Integer = 0

            For i As Integer = 0 To _sortCollection.Count - 1
                If Result <> 0 Then
                    Exit For
                End If

                Dim sortDescriptor As ComponentModel.ListSortDescription = _sortCollection(i)
                Dim xValue As Object = x.GetPropertyValue(sortDescriptor.PropertyDescriptor)
                Dim yValue As Object = y.GetPropertyValue(sortDescriptor.PropertyDescriptor)
                Result = CompareValues(xValue, yValue, sortDescriptor.SortDirection)
            Next

            Return Result
        End Function

    End Class

    ''' <summary>
    ''' Walks the view in order but reads each item from the source by its BaseIndex, so it returns
    ''' the source's current item at that position.
    ''' </summary>
    Private Class ViewEnumerator
        Implements IEnumerator(Of T)

        Private _list As IList(Of T)
        Private _viewIndex As List(Of ListItem)
        Private _index As Integer

#Region "IDisposable Support"
        Private _disposedValue As Boolean = False ' To detect redundant calls

        ''' <summary>
        ''' No resources are held; Dispose only records that it ran.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposedValue Then
            End If
            Me._disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Sub New(ByVal List As IList(Of T), ByVal viewIndex As List(Of ListItem))
            _list = List
            _viewIndex = viewIndex
            ' Starting at -1 makes the first MoveNext land on row 0; reading Current before
            ' MoveNext fails.
            Reset()
        End Sub

        Public ReadOnly Property Current() As T Implements System.Collections.Generic.IEnumerator(Of T).Current
            Get
                Return _list(_viewIndex(_index).BaseIndex)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return _list(_viewIndex(_index).BaseIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' Reads the shared view's current count, so rows added or removed during enumeration
            ' change what is visited.
            If _index < _viewIndex.Count - 1 Then
                _index += 1
                Return True
            Else
                Return False
            End If
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _index = -1
        End Sub
    End Class

End Class
