Option Explicit On
Option Infer Off

Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions

#Region " IFilterEngine Interface "

#End Region

#Region " BindingListView class "

''' <summary>
''' A generic binding list that adds searching, sorting, and filtering features into
''' an underlying generic list.
''' </summary>
''' <typeparam name="T">The type of objects in the list.  This must be a reference type.</typeparam>
Public Class BindingListView(Of T As {BusinessBase, New})

    Implements IList(Of T)
    Implements IBindingList
    Implements ICancelAddNew
    Implements IBindingListView

#Region " Fields "

    Private _list As IList(Of T)
    Private _supportsBinding As Boolean
    Private _bindingList As IBindingList

    Private _sorted As Boolean
    Private _sortDirection As ListSortDirection
    Private _sortProperty As PropertyDescriptor
    Private _sortDescriptions As ListSortDescriptionCollection

    Private _filtered As Boolean
    Private _filterString As String
    Private _filterEngine As IFilterEngine(Of T)

    Private _viewIndex As List(Of ListItem)
    Private _sortComparer As SortComparer

#End Region

#Region " Public API "

#Region " Filter Support "

    ''' <summary>
    ''' Gets or sets the filter string to apply to the list.  When setting the 
    ''' filter string, if the string is valid for the filter engine, the filter
    ''' is immediatealy applied to the underlying list.  If the filter string 
    ''' is invalid, an <seealso cref="ArgumentException" /> is thrown.
    ''' </summary>
    ''' <exception cref="ArgumentException"/>
    ''' <image name="BindingListView.Filter.gif"/>
    Public Property Filter() As String
        Get
            Return _filterString
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so clearing an
            ' already empty filter does no work and raises no Reset.
            If _filterString <> value Then
                _filterString = value
                ' Clearing the engine makes the FilterEngine setter build a new
                ' DefaultFilterEngine from _filterString, so this must come after the
                ' assignment above. Any engine given to the constructor is replaced at this
                ' point.
                FilterEngine = Nothing
                UpdateView()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes the filter applied to the underlying list.  Use <seealso cref="ApplyFilter"/> to 
    ''' re-apply the filter.
    ''' </summary>
    Public Sub RemoveFilter() Implements System.ComponentModel.IBindingListView.RemoveFilter
        Filter = String.Empty
    End Sub

#End Region

#Region " Sort Support "

    ''' <summary>
    ''' Gets or sets the sort string used to sort the list.  When setting the sort
    ''' string, if the string contains valid property names of type T, the list is
    ''' immediately sorted.  If the string contains invalid property names,
    ''' an ArgumentException is thrown.
    ''' To get or set a sort string for a property name containing single quote charaters
    ''' (or if the property name is a SQL reserved word), enclose the name in 
    ''' square brackets.  For example,
    ''' "[First Name] ASC"
    ''' </summary>
    ''' <exception cref="ArgumentException"/>
    ''' <image name="BindingListView.Sort.gif"/>
    Public Property Sort() As String
        Get
            ' The single property takes precedence over the collection, as in SortView.
            ' Example: Name descending then Age ascending reads back as "Name DESC, Age ASC".
            Dim res As String = String.Empty

            If Not _sortProperty Is Nothing Then
                res = GetSortString(_sortProperty, _sortDirection)

            ElseIf Not _sortDescriptions Is Nothing AndAlso _
                _sortDescriptions.Count > 0 Then
                Dim sb As StringBuilder = New StringBuilder()
                For Each lsd As ListSortDescription In _sortDescriptions
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If

                    sb.Append(GetSortString(lsd.PropertyDescriptor, lsd.SortDirection))
                Next

                res = sb.ToString()
            End If

            Return res
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty string removes the sort and raises a Reset.
            If String.IsNullOrEmpty(value) Then
                UndoSort()
            Else
                ' Every part is parsed before ApplySort is called, so one invalid part throws
                ' ArgumentException and leaves the current sort untouched. Example: "[First
                ' Name] ASC, Age DESC" gives two descriptions, tried in that order.
                Dim parts() As String = value.Split(New Char() {","c})
                ' A single part goes through the single-property ApplySort, so SortProperty is
                ' set and SortDescriptions stays Nothing.
                If (parts.Length = 1) Then
                    Dim lsd As ListSortDescription = GetSortDescription(parts(0).Trim())
                    ApplySort(lsd.PropertyDescriptor, lsd.SortDirection)
                Else
                    Dim sorts As List(Of ListSortDescription) = New List(Of ListSortDescription)()
                    For i As Integer = 0 To parts.Length - 1
                        sorts.Add(GetSortDescription(parts(i).Trim()))
                    Next

                    Dim sortCol As ListSortDescriptionCollection = New ListSortDescriptionCollection(sorts.ToArray())
                    ApplySort(sortCol)
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Creates a SQL Order By string to sort by the given property and direction.
    ''' For example, given the property Name and the direction ASC, the following
    ''' string is constructed:  [Name] ASC
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <param name="sortDir"></param>
    ''' <returns></returns>
    Private Function GetSortString(ByVal prop As PropertyDescriptor, ByVal sortDir As ListSortDirection) As String
        Dim propertyName As String = prop.Name
        Dim direction As String = CStr(IIf(sortDir = ListSortDirection.Ascending, "ASC", "DESC"))

        Return String.Format("{0} {1}", propertyName, direction)
    End Function

    ''' <summary>
    ''' Parses a single sort string, e.g. "Name DESC", and creates a <see cref="ListSortDescription"/>
    ''' object containing the corresponding PropertyDescriptor and the sort direction.
    ''' </summary>
    Private Function GetSortDescription(ByVal input As String) As ListSortDescription
        Dim direction As ListSortDirection = ListSortDirection.Ascending
        Dim sortMatch As Match
        Dim options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture
        Dim propertyName As String
        ' A name is either everything between square brackets or one run of non-whitespace
        ' characters. It may be followed by one or more spaces, never tabs, and then ASC or
        ' DESC in any case. ExplicitCapture keeps only the named groups. Example: "[First
        ' Name] desc" gives First Name, Descending, while "Name" alone stays Ascending.
        Dim expr As Regex = New Regex("^((\[(?<Property>.+)\])|(?<Property>\S+))([ ]+(?<Direction>ASC|DESC))?$", options)

        'Handle whitespace
        sortMatch = expr.Match(input)
        If Not sortMatch Is Nothing AndAlso sortMatch.Success Then
            propertyName = sortMatch.Groups("Property").Value
            Dim directionGroup As Group = sortMatch.Groups("Direction")

            If Not directionGroup Is Nothing AndAlso directionGroup.Success Then
                ' The match ignores case, so the keyword is upper-cased before it is compared
                ' with ASC.
                Dim directionString As String = directionGroup.Value.ToUpper()
                direction = CType(IIf(directionString = "ASC", ListSortDirection.Ascending, _
                    ListSortDirection.Descending), ListSortDirection)
            End If
        Else
            Throw New ArgumentException("Invalid sort expression")
        End If

        ' A name that parses but is not a property of T is rejected here, so Sort never stores
        ' an unknown property.
        Dim prop As PropertyDescriptor = GetPropertyDescriptor(propertyName)
        If prop Is Nothing Then
            Throw New ArgumentException("The property '" & propertyName & "' is not a property of the list item type.")
        End If

        Return New ListSortDescription(prop, direction)
    End Function
#End Region


    ''' <summary>
    ''' Creates a new <see cref="BindingListView(Of T)"/> wrapping the given list. If
    ''' the list is sortable, searchable, and/or filterable, then these functions are
    ''' simply passed through to the underlying list.  If the list does not implement one
    ''' or more of these interfaces, then the respective functions are simulated by 
    ''' this class.
    ''' </summary>
    ''' <param name="listArg"></param>
    Public Sub New(ByVal listArg As IList(Of T))
        ' Every field is set before List is assigned. The List setter calls UpdateView, which
        ' reads _viewIndex, _sortComparer, _filterString and the sort state.
        _sorted = False
        _sortDirection = ListSortDirection.Ascending
        _sortProperty = Nothing
        _sortDescriptions = Nothing
        _filtered = False
        _filterString = String.Empty
        _filterEngine = Nothing
        _viewIndex = New List(Of ListItem)()
        _sortComparer = New SortComparer()

        Me.List = listArg
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="BindingListView(Of T)"/> wrapping the given list. This 
    ''' constructor allows you to specify a custom filter engine to use instead of
    ''' the default filter engine.  See <seealso cref="IFilterEngine"/> for more information.
    ''' </summary>
    ''' <param name="listArg"></param>
    ''' <param name="filterEngine"></param>
    Public Sub New(ByVal listArg As IList(Of T), ByVal filterEngine As IFilterEngine(Of T))
        _sorted = False
        _sortDirection = ListSortDirection.Ascending
        _sortProperty = Nothing
        _sortDescriptions = Nothing
        _filtered = False
        _filterString = String.Empty
        _filterEngine = Nothing
        _viewIndex = New List(Of ListItem)()
        _sortComparer = New SortComparer()
        ' The engine is set before the list so the first UpdateView already filters with it.
        ' Passing Nothing gives a DefaultFilterEngine.
        Me.FilterEngine = filterEngine
        Me.List = listArg
    End Sub

    ''' <summary>
    ''' The underlying list that is being sorted, filtered, and/or searched.
    ''' </summary>
    Public Property List() As IList(Of T)
        Get
            Return _list
        End Get
        Set(ByVal value As IList(Of T))
            ' The handler on the previous list is detached first, so that list's changes no
            ' longer reach this view. RemoveHandler matches the delegate by target and method,
            ' so it removes the one added below.
            If Not _bindingList Is Nothing Then
                RemoveHandler _bindingList.ListChanged, AddressOf SourceChanged
                _bindingList = Nothing
                _supportsBinding = False
            End If

            _list = value

            ' Only an IBindingList reports changes. With a plain IList the view is rebuilt
            ' here and on filter changes, but not after Add, Remove or Insert.
            If TypeOf _list Is IBindingList Then
                _supportsBinding = True
                _bindingList = CType(_list, IBindingList)
                AddHandler _bindingList.ListChanged, New ListChangedEventHandler(AddressOf SourceChanged)
            End If

            ' value must not be Nothing, because UpdateView enumerates it at once. The rebuild
            ' raises a Reset for bound controls.
            UpdateView()
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="IFilterEngine"/> used to determine which items in the underlying
    ''' list should be shown in the view.  BindingListView creates a 
    ''' <see cref="DefaultFilterEngine"/> by default in its constructor that supports
    ''' wildcards and substring search patterns.
    ''' </summary>
    Public Property FilterEngine() As IFilterEngine(Of T)
        Get
            ' The engine is created lazily from the current filter string, so this getter
            ' never returns Nothing.
            If _filterEngine Is Nothing Then
                _filterEngine = New DefaultFilterEngine(Of T)(_filterString)
            End If
            Return _filterEngine
        End Get
        Set(ByVal value As IFilterEngine(Of T))
            ' Nothing restores a DefaultFilterEngine for the current filter string. A supplied
            ' engine is used as given, and its FilterString is not set here.
            _filterEngine = value
            If _filterEngine Is Nothing Then
                _filterEngine = New DefaultFilterEngine(Of T)
                _filterEngine.FilterString = _filterString
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns <c>True</c> if a filter is currently applied and the <see cref="FilterEngine"/> can
    ''' evaluate one or more of the items in the underlying list as <c>False</c> (thereby
    ''' filtering out some of the items from the view).
    ''' </summary>
    Public ReadOnly Property IsFiltered() As Boolean
        Get
            Return _filtered
        End Get
    End Property

#End Region

#Region " Private Members "
    ''' <summary>
    ''' Creates a new PropertyDescriptorCollection containing all on the 
    ''' properties referred to by all of the currently defined sort properties.
    ''' </summary>
    Private Function GetSortProperties() As PropertyDescriptorCollection
        ' This is what each ListItem caches up front. It is empty when no sort is set, and
        ' holds only the single property when one is set, even if a collection is also
        ' present.
        Dim props As List(Of PropertyDescriptor) = New List(Of PropertyDescriptor)

        'Add all of or the sort property to the list
        If Not _sortProperty Is Nothing Then
            props.Add(_sortProperty)
        ElseIf Not _sortDescriptions Is Nothing Then
            For Each lsd As ListSortDescription In _sortDescriptions
                props.Add(lsd.PropertyDescriptor)
            Next lsd
        End If

        Dim coll As PropertyDescriptorCollection = New PropertyDescriptorCollection(props.ToArray())

        Return coll
    End Function

    ''' <summary>
    ''' Called when the underlying list changes.  If search, sorting, or filtering is 
    ''' enabled in the view or enabled in the underlying list, then this function
    ''' does nothing since the underlying list will raise ListChanged events with 
    ''' the proper indexes (the indexes passed up from the underlying list will already
    ''' be updated to reflect search, sort, and filter results by this class).
    ''' 
    ''' If no functionality is enabled in the list, then the ListChanged events are passed
    ''' through with no modifications.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">The original event data passed by the underlying list.</param>
    Private Sub SourceChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        Dim originalIndex As Integer = -1
        Dim viewIndex As Integer = -1
        Dim changedItem As T
        Dim args As ListChangedEventArgs
        Dim properties As PropertyDescriptorCollection = GetSortProperties()

        Select Case e.ListChangedType
            Case ListChangedType.ItemAdded
                originalIndex = e.NewIndex
                changedItem = _list(originalIndex)
                For Each entry As ListItem In _viewIndex
                    ' Entries at or after the inserted position move up by one, so BaseIndex
                    ' keeps pointing at the same object in the underlying list.
                    If entry.BaseIndex >= originalIndex Then
                        entry.BaseIndex = entry.BaseIndex + 1
                    End If
                Next entry
                ' The new entry is added at the end of the view, so bound controls see it as
                ' the last row. The filter and the sort reach it only on the next UpdateView
                ' or SortView.
                _viewIndex.Add(New ListItem(changedItem, originalIndex, properties))
                viewIndex = _viewIndex.Count - 1

                'Update the index
                args = New ListChangedEventArgs(e.ListChangedType, viewIndex)

                OnListChanged(args)
            Case ListChangedType.ItemChanged
                originalIndex = e.NewIndex
                ' An item the filter already hid gives -1 here and stays hidden, even if its
                ' new values would pass the filter.
                viewIndex = GetViewPosition(originalIndex)

                If viewIndex <> -1 Then
                    changedItem = _list(originalIndex)
                    ' A fresh ListItem replaces the old one so its cached sort values match
                    ' the changed object. The item keeps its view position until the view is
                    ' sorted again.
                    _viewIndex(viewIndex) = New ListItem(changedItem, originalIndex, properties)
                End If

                'Otherwise, the item was filtered and it stays that way, so no LC event is raised. 
                If viewIndex <> -1 Then
                    OnListChanged(New ListChangedEventArgs(e.ListChangedType, viewIndex))
                End If

            Case ListChangedType.ItemDeleted
                originalIndex = e.NewIndex
                viewIndex = GetViewPosition(originalIndex)
                If viewIndex <> -1 Then
                    _viewIndex.RemoveAt(viewIndex)
                End If

                For Each entry As ListItem In _viewIndex
                    ' Entries after the deleted position move down by one, so BaseIndex keeps
                    ' pointing at the same object in the underlying list. For example,
                    ' deleting base index 2 turns an entry at base index 5 into 4. This must
                    ' run after GetViewPosition, which matched on the old indexes.
                    If entry.BaseIndex > e.NewIndex Then
                        entry.BaseIndex = entry.BaseIndex - 1
                    End If
                Next entry

                If viewIndex > -1 Then
                    'Otherwise, the item didn't appear in the view, so just 
                    'suppress the LC event and do nothing.
                    OnListChanged(New ListChangedEventArgs(e.ListChangedType, viewIndex))
                End If

            ' Reset, ItemMoved and schema changes can move many positions at once, so the
            ' whole view is rebuilt. UpdateView raises its own Reset.
            Case Else
                'For all other events, simply update the entire view
                UpdateView()
        End Select
    End Sub

    ''' <summary>
    ''' Convert the view index to the original item's list index
    ''' </summary>
    ''' <param name="viewPosition"></param>
    ''' <returns></returns>
    Private Function GetOriginalPosition(ByVal viewPosition As Integer)
        ' No return type is declared, so the result is Object and callers convert it with
        ' CInt. An out-of-range view position throws ArgumentOutOfRangeException from the List
        ' indexer.
        Return _viewIndex(viewPosition).BaseIndex
    End Function

    ''' <summary>
    ''' Converts the position in the underlying list to the position in the view.
    ''' </summary>
    Private Function GetViewPosition(ByVal originaPosition As Integer) As Integer
        ' Linear scan over the view. It returns -1 when the base position is hidden by the
        ' filter, out of range, or -1 itself, since no entry holds a negative BaseIndex.
        Dim pos As Integer = -1
        For index As Integer = 0 To _viewIndex.Count - 1
            If _viewIndex(index).BaseIndex = originaPosition Then
                pos = index
                Exit For
            End If
        Next index

        Return pos
    End Function

    ''' <summary>
    ''' Updates the view.  First the filter is run, then if sorting is enabled,
    ''' the view is sorted on the active sort property/properties/comparer.  The
    ''' ListChanged event is raised.
    ''' </summary>
    Private Sub UpdateView()
        ' index counts every item of the underlying list, kept or not, so each entry's
        ' BaseIndex is its position there. Example: five items where only the second and
        ' fourth pass the filter give two entries, with BaseIndex 1 and 3.
        Dim index As Integer = 0
        Dim element As T

        Dim properties As PropertyDescriptorCollection = GetSortProperties()
        _viewIndex.Clear()
        ' Reading the property creates a default engine when none is set.
        Dim engine As IFilterEngine(Of T) = FilterEngine

        'No filter, so just show everything
        If String.IsNullOrEmpty(_filterString) Then
            For Each element In _list
                _viewIndex.Add(New ListItem(element, index, properties))
                index = index + 1
            Next
            _filtered = False
        Else
            'Apply the filter first
            For Each element In _list
                If engine.Evaluate(element) Then
                    _viewIndex.Add(New ListItem(element, index, properties))
                End If
                index = index + 1
            Next

            ' _filtered becomes True for any non-empty filter string, whether or not any item
            ' was excluded.
            _filtered = True
        End If

        'Then sort if enabled
        If _sorted Then
            ' False because the Reset raised below already reports the sorted view; passing
            ' True would raise two Resets.
            SortView(False)
        End If

        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, 0))
    End Sub

    ''' <summary>
    ''' Sorts the view based on the currently enabled sort property/properties/comparer.
    ''' </summary>
    ''' <param name="raiseListChanged"></param>
    Private Sub SortView(ByVal raiseListChanged As Boolean)
        ' The single property wins over the description collection. With neither set, the
        ' comparer falls back to BaseIndex order, which restores the underlying list's order
        ' and clears _sorted.
        If Not _sortProperty Is Nothing Then
            'Setup the sort first
            _sortComparer.SetSortCriteria(_sortProperty, _sortDirection)
            _sorted = True
        ElseIf Not _sortDescriptions Is Nothing AndAlso _
            _sortDescriptions.Count > 0 Then
            _sortComparer.SetSortCriteria(_sortDescriptions)
            _sorted = True
        Else
            _sortComparer.SetSortCriteria()
            _sorted = False
        End If

        ' List(Of T).Sort is not stable, so items with equal sort values may change their
        ' relative order between sorts.
        _viewIndex.Sort(_sortComparer)

        If raiseListChanged Then
            OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, 0))
        End If
    End Sub

    ''' <summary>
    ''' Removes any sorting from the view and reverts to the original view of the light.
    ''' Raises the ListChanged event.
    ''' </summary>
    Private Sub UndoSort()
        ' With every criterion cleared, SortView sorts by BaseIndex. The view returns to the
        ' underlying order and keeps the current filter.
        _sortProperty = Nothing
        _sortDirection = ListSortDirection.Ascending
        _sortDescriptions = Nothing
        SortView(True)
    End Sub

    ''' <summary>
    ''' Gets the property descriptor for the given propertyName.
    ''' The property descriptor is searched for in the type T.
    ''' </summary>
    Private Function GetPropertyDescriptor(ByVal propertyName As String) As PropertyDescriptor
        ' Returns Nothing for an empty name or one that T does not have. GetSortDescription
        ' turns that into ArgumentException, and Find turns it into -1.
        Dim prop As PropertyDescriptor = Nothing

        If Not String.IsNullOrEmpty(propertyName) Then
            Dim objType As Type = GetType(T)
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objType)
            For Each currentProperty As PropertyDescriptor In props
                If currentProperty.Name = propertyName Then
                    prop = currentProperty
                    Exit For
                End If
            Next

            'Base property descriptor will be null if the propertyname isn't a valid property of T
        End If

        Return prop
    End Function

#End Region

#Region " IList<T> Members "

    ''' <summary>
    ''' The sequence is the underlying list's count plus one, filtered-out items included, so an
    ''' item added to an empty list gets 1. The view learns of the item only through the
    ''' underlying list's ListChanged event.
    ''' </summary>
    Public Sub Add(ByVal item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        'Create a sequence for the new object entry.
        item.setSequence(_list.Count + 1)
        'Add the Object into the list.
        _list.Add(item)
    End Sub

    ''' <summary>
    ''' Clear, Remove and Insert act on the underlying list, and the view follows only when that
    ''' list raises ListChanged.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        _list.Clear()
    End Sub

    Public Function Contains(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
        Return _list.Contains(item)
    End Function

    ''' <summary>
    ''' Copies the whole underlying list in its own order, filtered-out items included, so it
    ''' can write more than Count items.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
        _list.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Counts the visible items only; the underlying list may hold more.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of T).Count
        Get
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

    ''' <summary>
    ''' This enumerator simply iterates through the view index and uses the index
    ''' values to return the correct items from the underlying list.  Sorting
    ''' and filtering therefore do not impact on the efficiency of enumerating the
    ''' items in the view.  This save a lot of memory too since no copy of the
    ''' list is actually stored anywhere else.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return New ViewEnumerator(_list, _viewIndex)
    End Function

    ''' <summary>
    ''' _list.IndexOf gives -1 for an unknown item, and GetViewPosition maps that to -1. A
    ''' filtered-out item also gives -1.
    ''' </summary>
    Public Function IndexOf(ByVal item As T) As Integer Implements System.Collections.Generic.IList(Of T).IndexOf
        Return GetViewPosition(_list.IndexOf(item))
    End Function

    ''' <summary>
    ''' index is a position in the underlying list, not in the view.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        _list.Insert(index, item)
    End Sub

    Default Public Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item
        Get
            ' Returns the reference captured when the entry was built, while the enumerator
            ' reads the underlying list at BaseIndex.
            Dim entry As ListItem = _viewIndex(index)
            Return entry.Item
        End Get
        Set(ByVal value As T)
            ' index is a view position, translated to the underlying position before writing.
            _list(CInt(GetOriginalPosition(index))) = value
        End Set
    End Property

    ''' <summary>
    ''' index is a view position; the item at the matching base position is removed from the
    ''' underlying list.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        _list.RemoveAt(CInt(GetOriginalPosition(index)))
    End Sub

#End Region

#Region " IEnumerable Members "

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

#Region " IBindingList Members "

    ''' <summary>
    ''' Calls the IBindingList.AddIndex method on the underlying list if it exists,
    ''' otherwise if does nothing.
    ''' </summary>
    ''' <param name="property"></param>
    Public Sub AddIndex(ByVal [property] As PropertyDescriptor) Implements IBindingList.AddIndex
        If _supportsBinding Then
            _bindingList.AddIndex([property])
        End If

        'Otherwise, we don't need to add an index to the underlying list.
    End Sub

    ''' <summary>
    ''' Calls AddNew on the underlying list if it implements IBindingList.  Otherwise
    ''' a new object of type T is created and added at the end of the underlying list.
    ''' Order of the items in the underlying list (and its view) therefore cannot be 
    ''' guaranteed unless the list is sorted aftewards, and the value returned from
    ''' this function is used instead of adding a new object directly to the underlying
    ''' list.
    ''' </summary>
    ''' <returns></returns>
    Public Function AddNew() As Object Implements IBindingList.AddNew
        Dim obj As T

        ' The underlying AddNew must return a T, or the CType throws InvalidCastException.
        ' Without an IBindingList the object is only created and returned, and is not added to
        ' any list.
        If _supportsBinding Then
            obj = CType(_bindingList.AddNew(), T)
        Else
            obj = System.Activator.CreateInstance(Of T)()
        End If

        Return obj
    End Function

    ''' <summary>
    ''' Without an IBindingList underneath, editing, adding and removing through a bound control
    ''' are all reported as not allowed.
    ''' </summary>
    Public ReadOnly Property AllowEdit() As Boolean Implements IBindingList.AllowEdit
        Get
            If _supportsBinding Then
                Return _bindingList.AllowEdit
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements IBindingList.AllowNew
        Get
            If _supportsBinding Then
                Return _bindingList.AllowNew
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements IBindingList.AllowRemove
        Get
            If _supportsBinding Then
                Return _bindingList.AllowRemove
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The property and direction are set so the SortComparer is setup to sort on the given
    ''' property and the view is sorted in the given direction.
    ''' </summary>
    ''' <param name="[property]"></param>
    ''' <param name="direction"></param>
    Public Sub ApplySort(ByVal [property] As PropertyDescriptor, ByVal direction As ListSortDirection) Implements IBindingList.ApplySort
        'Save the state
        _sortProperty = [property]
        _sortDirection = direction
        ' Only one kind of criterion is active at a time, so SortDescriptions returns Nothing
        ' during a single-property sort. A Nothing property leads SortView to the unsorted
        ' BaseIndex order.
        _sortDescriptions = Nothing
        SortView(True)
    End Sub

    ''' <summary>
    ''' If the underlying list supports binding (implements IBindingList) then the
    ''' underlying list's Find implementation is called.  Otherwise a simple search
    ''' is done on the view using the properties on the objects in the underlying list.
    ''' </summary>
    ''' <param name="property"></param>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function Find(ByVal [property] As String, ByVal key As Object) As Integer
        ' An unknown property name gives -1 instead of an exception.
        Dim prop As PropertyDescriptor = GetPropertyDescriptor([property])
        If Not prop Is Nothing Then
            Return Find1(prop, key)
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Searches the view in view order and returns the view position of the first match. Equals
    ''' is the value's own, so the key must have the property's type: a boxed Integer 5 does not
    ''' equal a Long 5.
    ''' </summary>
    Public Function Find1(ByVal [property] As PropertyDescriptor, ByVal key As Object) As Integer Implements IBindingList.Find
        For i As Integer = 0 To Count - 1 Step +1
            Dim current As T = Me(i)
            Dim value As Object = [property].GetValue(current)
            If Not value Is Nothing AndAlso value.Equals(key) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns true if the view is sorted.
    ''' </summary>
    Public ReadOnly Property IsSorted() As Boolean Implements IBindingList.IsSorted
        Get
            Return _sorted
        End Get
    End Property

    ''' <summary>
    ''' If the underlying list implements IBindingList, this event simply passes through
    ''' the ListChanged events from the underlying list after modifying the indexes to
    ''' match the sorting/filtering/searching done by this class.
    ''' 
    ''' If sorting/filtering/searching are not enabled, then this event is a simple pass-through
    ''' for the unerlying list's ListChanged event.
    ''' </summary>
    Public Event ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Implements System.ComponentModel.IBindingList.ListChanged

    ''' <summary>
    ''' Derived classes can override this to see every event before it is raised.
    ''' </summary>
    Protected Overridable Sub OnListChanged(ByVal e As ListChangedEventArgs)
        RaiseEvent ListChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Calls RemoveIndex on the underlying list if it implements IBindingList.  Otherwise
    ''' the function does nothing since the underlying list does not support search on the view.
    ''' </summary>
    ''' <param name="[property]"></param>
    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
        If _supportsBinding Then
            _bindingList.RemoveIndex([property])
        End If
    End Sub

    ''' <summary>
    ''' Removes any sort applied, and raises a ListChanged event of type Reset.
    ''' </summary>
    Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
        UndoSort()
    End Sub

    ''' <summary>
    ''' Returns the sort direction of the currently applied sort property.
    ''' </summary>
    Public ReadOnly Property SortDirection() As ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
        Get
            Return _sortDirection
        End Get
    End Property

    ''' <summary>
    ''' Returns the current sort property.
    ''' </summary>
    Public ReadOnly Property SortProperty() As PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
        Get
            Return _sortProperty
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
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

#Region " ICollection Members "

    ''' <summary>
    ''' array must be a T() array; any other array type makes CType throw InvalidCastException.
    ''' </summary>
    Private Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        CopyTo(CType(array, T()), index)
    End Sub

    Private ReadOnly Property Count1() As Integer Implements System.Collections.ICollection.Count
        Get
            Return Count
        End Get
    End Property

    ''' <summary>
    ''' Always returns false, since the underlying list does not support synchronization
    ''' to a SyncRoot object.  If this view is being used on multiple threads, then
    ''' the underlying list must be synchronized manually.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Always returns Nothing, since the underlying list does not support synchronization
    ''' to a SyncRoot object.  If this view is being used on multiple threads, then
    ''' the underlying list must be synchronized manually.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " IList Members "

    Public Function Add1(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        Dim newItem As T = CType(value, T)
        Add(newItem)
        Return IndexOf(newItem)
    End Function

    Public Sub Clear1() Implements System.Collections.IList.Clear
        Clear()
    End Sub

    ''' <summary>
    ''' TryCast turns a value that is not a T into Nothing, so Contains gets Nothing instead of
    ''' throwing. The other wrappers use CType and throw InvalidCastException.
    ''' </summary>
    Public Function Contains1(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Return Contains(TryCast(value, T))
    End Function

    Public Function IndexOf1(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Return IndexOf(CType(value, T))
    End Function

    Public Sub Insert1(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        Insert(index, CType(value, T))
    End Sub

    ''' <summary>
    ''' Always returns False since the view cannot expand past the underlying list, so
    ''' insert operations are invalid without inserting the object into the underlying list.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IsReadOnly1() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return IsReadOnly
        End Get
    End Property

    Private Property Item1(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return Item(index)
        End Get
        Set(ByVal value As Object)
            Item(index) = CType(value, T)
        End Set
    End Property

    Public Sub Remove1(ByVal value As Object) Implements System.Collections.IList.Remove
        Remove(CType(value, T))
    End Sub

    Public Sub RemoveAt1(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        RemoveAt(index)
    End Sub

#End Region

#Region " Private Helper Class: ListItem "

    ''' <summary>
    ''' A helper class to represent an item in the view.  It wraps the item, the
    ''' index in the underlying list, and caches any property values that might be 
    ''' used for sorting so that the expensive look-up is not done every time an
    ''' an item is compared.
    ''' </summary>
    Private Class ListItem
        Private _item As T
        Private _baseIndex As Integer
        ''' <summary>
        ''' Keyed by PropertyDescriptor instance, so a lookup hits only with the same descriptor
        ''' object that was cached.
        ''' </summary>
        Private _itemValues As New HybridDictionary()

        Public ReadOnly Property Item() As T
            Get
                Return Me._item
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

        Public Sub New(ByVal item As T, ByVal baseIndex As Integer)
            Me._item = item
            Me._baseIndex = baseIndex
        End Sub

        ''' <summary>
        ''' Values are read once here. A later sort compares the values the object had when the
        ''' entry was built, until ItemChanged or UpdateView builds a new entry.
        ''' </summary>
        Public Sub New(ByVal item As T, ByVal baseIndex As Integer, ByVal properties As PropertyDescriptorCollection)
            Me._item = item
            Me._baseIndex = baseIndex

            CachePropertyValues(properties)
        End Sub

        ''' <summary>
        ''' Gets a properety value from the cached collection, or obtains the value
        ''' from the actual object.  Either way the value is returned ready for sorting
        ''' and cached for future use.
        ''' </summary>
        ''' <param name="propertyDesc"></param>
        ''' <returns></returns>
        Public Function GetPropertyValue(ByVal propertyDesc As PropertyDescriptor) As Object
            ' A value not found in the cache is read from the object and stored for the next
            ' comparison.
            Dim value As Object = _itemValues(propertyDesc)
            If value Is Nothing AndAlso Not _itemValues.Contains(propertyDesc) Then
                value = propertyDesc.GetValue(_item)
                _itemValues(propertyDesc) = value
            End If
            Return value
        End Function

        ''' <summary>
        ''' Caches ALL the values for the given properties on the current _item object.
        ''' </summary>
        ''' <param name="properties"></param>
        Public Sub CachePropertyValues(ByVal properties As PropertyDescriptorCollection)
            For Each prop As PropertyDescriptor In properties
                _itemValues(prop) = prop.GetValue(_item)
            Next prop
        End Sub

    End Class

#End Region

#Region " Private Helper Class: SortComparer "

    ''' <summary>
    ''' Helper class to assist in sorting a list.  When sorting on multiple properties
    ''' simultaneously, it uses the comparer stack to compare the next level of sort in
    ''' the sort queue.
    ''' </summary>
    Private Class SortComparer
        Implements IComparer(Of ListItem)

        Private _sortCollection As ListSortDescriptionCollection = Nothing
        Private _propDesc As PropertyDescriptor = Nothing
        Private _direction As ListSortDirection = ListSortDirection.Ascending

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets the sort property and direction used to sort two ListItems.
        ''' </summary>
        ''' <param name="propDesc"></param>
        ''' <param name="direction"></param>
        Public Sub StoreSortCriteria(ByVal propDesc As PropertyDescriptor, ByVal direction As ListSortDirection)
            ' Unlike SetSortCriteria, this leaves the collection in place. Compare checks
            ' _propDesc first, so a stored property hides a stored collection.
            _propDesc = propDesc
            _direction = direction
        End Sub

        ''' <summary>   
        ''' Sets the sort collection used to sort two ListItems, leaving the sort
        ''' property and direction unchanged.
        ''' </summary>
        ''' <param name="sortCollection"></param>
        Public Sub StoreSortCriteria(ByVal sortCollection As ListSortDescriptionCollection)
            ' Leaves _propDesc as it is, so the collection is used only while _propDesc is
            ' Nothing.
            _sortCollection = sortCollection
        End Sub

        ''' <summary>
        ''' Sets the sort criteria to the default sort property/direction (property is
        ''' null and direction is ascending).  When comparing two objects using this sort
        ''' criteria, their positions in the underlying list are compared.
        ''' </summary>
        Public Sub SetSortCriteria()
            _propDesc = Nothing
            _direction = ListSortDirection.Ascending
            _sortCollection = Nothing
        End Sub

        ''' <summary>
        ''' Sets the sort criteria to the given property descriptor and sort direction.
        ''' </summary>
        ''' <param name="propDesc"></param>
        ''' <param name="direction"></param>
        Public Sub SetSortCriteria(ByVal propDesc As PropertyDescriptor, ByVal direction As ListSortDirection)
            _propDesc = propDesc
            _direction = direction
            _sortCollection = Nothing
        End Sub

        ''' <summary>
        ''' Sets the sort criteria to the given collection of sort property and 
        ''' direction pairs.  When comparing two objects, the first propety is used,
        ''' and if the objects evaluate as equal, the next property and direction
        ''' are tried, and so on.
        ''' </summary>
        ''' <param name="sortCollection"></param>
        Public Sub SetSortCriteria(ByVal sortCollection As ListSortDescriptionCollection)
            _propDesc = Nothing
            _direction = ListSortDirection.Ascending
            _sortCollection = sortCollection
        End Sub
        ''' <summary>
        ''' If ther is a _propDesc, use it to compare, otherwise use the _sortCollection stack, if defined, otherwise
        ''' use the default comparison.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        Public Function Compare(ByVal x As ListItem, ByVal y As ListItem) As Integer Implements System.Collections.Generic.IComparer(Of ListItem).Compare
            If Not _propDesc Is Nothing Then
                Dim xValue As Object = x.GetPropertyValue(_propDesc)
                Dim yValue As Object = y.GetPropertyValue(_propDesc)

                Return CompareValues(xValue, yValue, _direction)

            ElseIf Not _sortCollection Is Nothing AndAlso _sortCollection.Count > 0 Then
                Return MultiPropertyComparer(x, y)
            Else
                ' Without criteria, items keep their underlying list order.
                Return x.BaseIndex.CompareTo(y.BaseIndex)
            End If
        End Function

        ''' <summary>
        ''' Compares two objects of known type.  Since we don't know the type T at design time, we
        ''' can't hardcode in a type-safe way to cast to IComparable.  Therefore IComparable is used
        ''' where possible, and otherwise the ToString() representations are compared.
        ''' </summary>
        ''' <param name="xValue"></param>
        ''' <param name="yValue"></param>
        ''' <param name="direction"></param>
        ''' <returns></returns>
        Private Overloads Function CompareValues(ByVal xValue As Object, _
                    ByVal yValue As Object, ByVal direction As ListSortDirection) As Integer
            Dim result As Integer = 0
            Dim handled As Boolean = False
            ' When only one side implements IComparable, that side does the comparison. The
            ' result is negated when that side is y, so the sign is always from x's point of
            ' view.
            Dim xComparable As IComparable = TryCast(xValue, IComparable)
            If Not xComparable Is Nothing Then
                result = xComparable.CompareTo(yValue)
                handled = True
            Else
                Dim yComparable As IComparable = TryCast(yValue, IComparable)
                If Not yComparable Is Nothing Then
                    result = -yComparable.CompareTo(xValue)
                    handled = True
                End If
            End If

            If Not handled Then
                'Do compare on strings
                result = String.Compare(Convert.ToString(xValue), Convert.ToString(yValue))
            End If

            ' The sign is reversed after the comparison, so descending is the exact mirror of
            ' ascending. Example: 3 against 5 gives a negative result ascending and a positive
            ' one descending.
            If direction = ListSortDirection.Descending Then
                result *= -1
            End If

            Return result
        End Function

        Private Function MultiPropertyComparer(ByVal x As ListItem, ByVal y As ListItem) As Integer
            Dim result As Integer = 0
            Dim index As Integer = 0

            ' Later descriptions only break ties left by earlier ones. Example: with LastName
            ' ASC then Age DESC, two items with equal LastName are ordered by Age, higher
            ' first.
            While result = 0 AndAlso index < _sortCollection.Count
                Dim sortDesc As ListSortDescription = _sortCollection(index)
                Dim xValue As Object = x.GetPropertyValue(sortDesc.PropertyDescriptor)
                Dim yValue As Object = y.GetPropertyValue(sortDesc.PropertyDescriptor)

                result = CompareValues(xValue, yValue, sortDesc.SortDirection)
                index += 1
            End While

            Return result
        End Function

    End Class

#End Region

#Region " Private Helper class: ViewEnumerator "

    ''' <summary>
    ''' Holds the view list itself, not a copy, and has no version check, so changing the view
    ''' during enumeration changes what is returned.
    ''' </summary>
    Private Class ViewEnumerator
        Implements IEnumerator(Of T)

        Private _disposedValue As Boolean = False
        Private _list As IList(Of T)
        Private _viewIndex As List(Of ListItem)
        Private _index As Integer

        Public Sub New(ByVal List As IList(Of T), ByVal viewIndex As List(Of ListItem))
            _list = List
            _viewIndex = viewIndex
            Reset()
        End Sub

        Public ReadOnly Property Current() As T Implements System.Collections.Generic.IEnumerator(Of T).Current
            Get
                ' Reads the underlying list at BaseIndex. Before the first MoveNext the index
                ' is -1, and reading Current throws.
                Return _list(_viewIndex(_index).BaseIndex)
            End Get
        End Property

        Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return _list(_viewIndex(_index).BaseIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' After the last item the index stays on it, so repeated MoveNext calls keep
            ' returning False.
            If _index < _viewIndex.Count - 1 Then
                _index += 1
                Return True
            End If

            Return False
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _index = -1
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposedValue Then
                If disposing Then

                End If

            End If

            Me._disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

#End Region

#Region " ICancelAddNew Members "

    Public Sub CancelNew(ByVal itemIndex As Integer) Implements System.ComponentModel.ICancelAddNew.CancelNew
        Dim cancelNewList As ICancelAddNew = TryCast(_list, ICancelAddNew)
        If itemIndex >= 0 AndAlso itemIndex < _viewIndex.Count Then itemIndex = CInt(GetOriginalPosition(itemIndex))
        If Not cancelNewList Is Nothing Then
            cancelNewList.CancelNew(itemIndex)
        Else
            _list.RemoveAt(itemIndex)
        End If
    End Sub

    Public Sub EndNew(ByVal itemIndex As Integer) Implements System.ComponentModel.ICancelAddNew.EndNew
        ' TryCast makes this a no-op when the underlying list has no ICancelAddNew.
        Dim cancelNewList As ICancelAddNew = TryCast(_list, ICancelAddNew)
        If Not cancelNewList Is Nothing Then
            cancelNewList.EndNew(itemIndex)
        End If

    End Sub

#End Region

#Region " IBindingListView Members "

    '''<summary>
    '''Sorts using sort descriptions.
    '''</summary>
    '''<param name="sorts">The sort descriptions to use in the sorting.</param>
    Public Sub ApplySort(ByVal sorts As System.ComponentModel.ListSortDescriptionCollection) Implements System.ComponentModel.IBindingListView.ApplySort
        ' A Nothing or empty collection leaves SortView with no criteria, which behaves like
        ' RemoveSort. The single property is cleared because SortView checks it first.
        _sortDescriptions = sorts
        _sortDirection = ListSortDirection.Ascending
        _sortProperty = Nothing
        SortView(True)

    End Sub

    ''' <summary>
    ''' Gets or sets the filter to be used to exclude items from the collection of items returned by the data source.
    ''' </summary>
    ''' <returns>The string used to filter items out in the item collection returned by the data source.</returns>
    ''' <exception cref="T:System.ArgumentException">The string is improperly formatted.</exception><exception cref="T:System.NotSupportedException">Filtering is not supported on the data source.</exception><exception cref="T:System.ObjectDisposedException">The object has been disposed. </exception><PermissionSet><IPermission class="System.Security.Permissions.SecurityPermission, mscorlib, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" version="1"><Assertion/><UnmanagedCode/></IPermission></PermissionSet>
    Private Property Filter1() As String Implements System.ComponentModel.IBindingListView.Filter
        Get
            ' The interface member maps to the public Filter property, so both paths share the
            ' same engine reset and rebuild.
            Return Filter
        End Get
        Set(ByVal value As String)
            Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the collection of sort descriptions currently applied to the data source.
    ''' </summary>
    ''' <returns><see cref="T:System.ComponentModel.ListSortDescriptionCollection"></see> currently applied to the data source.</returns><PermissionSet><IPermission class="System.Security.Permissions.SecurityPermission, mscorlib, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" version="1"><Assertion/><UnmanagedCode/></IPermission></PermissionSet>
    Public ReadOnly Property SortDescriptions() As System.ComponentModel.ListSortDescriptionCollection Implements System.ComponentModel.IBindingListView.SortDescriptions
        Get
            Return _sortDescriptions
        End Get
    End Property

    ''' <summary>
    ''' Gets whether you can use advanced sorting.
    ''' </summary>
    ''' <returns>true if you can use advanced sorting; otherwise false.</returns>
    ''' <filterpriority>2</filterpriority><PermissionSet><IPermission class="System.Security.Permissions.SecurityPermission, mscorlib, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" version="1"><Assertion/><UnmanagedCode/></IPermission></PermissionSet>
    Public ReadOnly Property SupportsAdvancedSorting() As Boolean Implements System.ComponentModel.IBindingListView.SupportsAdvancedSorting
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets whether you can filter items in the data source.
    ''' </summary>
    ''' <returns>true if you can filter the data source; otherwise, false.</returns>
    ''' <filterpriority>2</filterpriority><PermissionSet><IPermission class="System.Security.Permissions.SecurityPermission, mscorlib, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" version="1"><Assertion/><UnmanagedCode/></IPermission></PermissionSet>
    Public ReadOnly Property SupportsFiltering() As Boolean Implements System.ComponentModel.IBindingListView.SupportsFiltering
        Get
            Return True
        End Get
    End Property

#End Region

End Class


#End Region
