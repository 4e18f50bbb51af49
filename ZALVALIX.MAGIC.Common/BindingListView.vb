Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Text
Imports System.Text.RegularExpressions

#Region " BindingListView "

'IBindingListView

''' <summary>
''' A sortable, filterable view of a <see cref="ListBase" />, capable of efficiently
''' binding (including nested binding) to the contained BusinessBase Object.
''' </summary>
''' <remarks>
''' A view provides a lightweight sorted and/or filtered view of an underlying list
''' without changing the contents of the underlying list or creating
''' a copy of the underlying list. The underlying list is manipulated
''' using standard CRUD operations (create, read, update, and delete).
''' Changes made to the underlying list are automatically reflected in
''' this view, and changes to this view are automatically reflected in
''' the underlying list. This includes inserting, updating and deleting
''' records from the underlying list via this view.
''' <para />
''' This view is bindable and provides sort and search capabilities.  Binding 
''' performance has been optimized for even very large lists.
''' <para />
''' This view supports filtering by a filter string.  
''' Filtering is performed using DataView compatible filter strings.
''' 
''' When used with DataGridView, this control provides an experience similar to that of 
''' Microsoft Access).  
''' </remarks>
Public Class BindingListView(Of T As {New, BusinessBase})
    Implements IList(Of T), IBindingList, IEnumerable(Of T), ICancelAddNew, IBindingListView

#Region " Inner Classes "

    'These are implementation classes and are wholly private to BindingListView.
    'Changes to these classes do not affect the public contract of BindingListView.
    'These classes could be changed to improve performance and reduce memory consumption.

    ''' <summary>
    ''' ListItem provides a wrapper for each object in the source list.  Values
    ''' of bound properties are cached for better performance.   
    ''' </summary>
    ''' <remarks>
    ''' This is the element stored in the internal ArrayList that defines the 
    ''' view.  Changes to this class will affect performance and memory 
    ''' consumption when binding to very large lists.  
    ''' 
    ''' itemValues are stored in a HybridDictionary because these dictionaries 
    ''' are very small (never larger than the number of properties on type T).
    ''' </remarks>
    Private Class ListItem
        ''' <summary>
        ''' Keyed by PropertyDescriptor. A descriptor not yet cached is read from the item on
        ''' first use.
        ''' </summary>
        Private _itemValues As New HybridDictionary()
        Private _item As T
        ''' <summary>
        ''' Position of the item in the source list. SourceChanged keeps it in step when source
        ''' items are deleted.
        ''' </summary>
        Private _baseIndex As Integer

        ''' <summary>
        ''' Gets the Item wrapped by Me.  
        ''' </summary>
        ''' <remarks>
        ''' Item is not cached for performance reasons as our IEnumerator 
        ''' already has a reference to Item.
        ''' </remarks>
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

        ''' <summary>
        ''' Creates an instance of <see cref="ListItem" /> without commiting
        ''' initial values to the cache.  <see cref="CachePropertyValues" /> must
        ''' be called before any values can be retrieved via <see cref="GetPropertyValue" />
        ''' </summary>
        ''' <param name="item">The object that is wrapped by Me</param>
        ''' <param name="baseIndex">The index of item in the source list.</param>
        ''' <remarks>Initial values are not commited to the cache to improve performance.</remarks>
        Public Sub New(ByVal item As T, ByVal baseIndex As Integer)

            _item = item
            _baseIndex = baseIndex

        End Sub

        ''' <summary>
        ''' Creates an instance of <see cref="ListItem" /> and commits
        ''' initial values to the cache.  
        ''' </summary>
        ''' <param name="item">The object that is wrapped by Me</param>
        ''' <param name="baseIndex">The index of item in the source list.</param>
        ''' <param name="properties">A collection of <see cref="PropertyDescriptor" /> to cache</param>
        ''' <remarks>Initial values are commited to the cache.</remarks>
        Public Sub New(ByVal item As T, ByVal baseIndex As Integer, ByVal properties As PropertyDescriptorCollection)

            _item = item
            _baseIndex = baseIndex

            ' Reading the sort properties now lets the comparer work on cached values during
            ' the sort.
            CachePropertyValues(properties)

        End Sub

        ''' <summary>
        ''' Gets the value of the property 
        ''' </summary>
        ''' <param name="propertyDesc">A descriptor for the property of interest.</param>
        ''' <returns>The value of the property</returns>
        ''' <remarks>
        ''' If the value is not cached, it will be read from Item and placed into
        ''' the cache.
        ''' </remarks>
        Public Function GetPropertyValue(ByVal propertyDesc As PropertyDescriptor) As Object

            ' A cached value is returned without reading Item again. A property changed on the
            ' object is seen only after its ListItem is rebuilt or recached, as ItemChanged
            ' does.
            Dim result As Object = _itemValues(propertyDesc)
            If result Is Nothing Then

                result = propertyDesc.GetValue(_item)
                _itemValues(propertyDesc) = result

            End If

            Return result

        End Function

        Public Sub CachePropertyValues(ByVal properties As PropertyDescriptorCollection)

            Dim descriptor As PropertyDescriptor
            For Each descriptor In properties
                ' Each given descriptor is overwritten; cached values for descriptors not in
                ' the collection are left as they were.
                _itemValues(descriptor) = descriptor.GetValue(_item)
            Next

        End Sub

    End Class

    ''' <summary>
    ''' Supports sorting by multiple columns and overriding default case sensitivity.  
    ''' </summary>
    ''' <remarks>
    ''' Useful only in conjuction with <see cref="BindingListView" />
    ''' </remarks>
    Private Class SortComparer
        Implements IComparer(Of BindingListView(Of T).ListItem)

        Private _propDesc As System.ComponentModel.PropertyDescriptor = Nothing
        Private _direction As System.ComponentModel.ListSortDirection = ListSortDirection.Ascending
        Private _sortCollection As ListSortDescriptionCollection = Nothing

        Public Sub New()

        End Sub

        Public Sub SetSortCriteria()

            _propDesc = Nothing
            _direction = ListSortDirection.Ascending
            _sortCollection = Nothing

        End Sub

        Public Sub SetSortCriteria(ByVal propDesc As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)

            _propDesc = propDesc
            _direction = direction
            _sortCollection = Nothing

        End Sub

        Public Sub SetSortCriteria(ByVal sortCollection As System.ComponentModel.ListSortDescriptionCollection)

            _propDesc = Nothing
            _direction = System.ComponentModel.ListSortDirection.Ascending
            _sortCollection = sortCollection

        End Sub

        Public Function Compare(ByVal x As BindingListView(Of T).ListItem, ByVal y As BindingListView(Of T).ListItem) As Integer Implements IComparer(Of BindingListView(Of T).ListItem).Compare

            ' A single sort property takes precedence over a sort collection, matching
            ' GetSortProperties and SortView.
            If Not _propDesc Is Nothing Then

                Dim xValue As Object = x.GetPropertyValue(_propDesc)
                Dim yValue As Object = y.GetPropertyValue(_propDesc)

                Return CompareValues(xValue, yValue, _direction)

            ElseIf Not _sortCollection Is Nothing AndAlso _sortCollection.Count > 0 Then

                Return MultiPropertyComparer(x, y)

            Else

                ' With no criteria, items compare by source position, so sorting restores
                ' source-list order. UndoSort relies on this.
                Return x.BaseIndex.CompareTo(y.BaseIndex)

            End If

        End Function

        Private Function CompareValues(ByVal xValue As Object, ByVal yValue As Object, ByVal direction As ListSortDirection) As Integer

            Dim result As Integer = 0
            Dim firstTrap As Boolean = False

            Dim s1 As IComparable
            s1 = TryCast(xValue, IComparable)
            If Not s1 Is Nothing Then

                result = s1.CompareTo(yValue)

                firstTrap = True

            Else

                Dim s2 As IComparable
                s2 = TryCast(yValue, IComparable)
                If Not s2 Is Nothing Then

                    result = -Math.Sign(s2.CompareTo(xValue))

                    firstTrap = True

                End If

            End If

            If Not firstTrap Then

                ' Used only when neither value implements IComparable; the values are then
                ' compared by their ToString text.
                result = Convert.ToString(xValue).CompareTo(Convert.ToString(yValue))

            End If

            ' Descending flips the sign, so a negative ascending result becomes positive.
            If direction = ListSortDirection.Descending Then
                result = result * -1
            End If

            Return result

        End Function

        Private Function MultiPropertyComparer(ByVal x As BindingListView(Of T).ListItem, ByVal y As BindingListView(Of T).ListItem) As Integer

            Dim result As Integer = 0

            Dim index As Integer = 0
            ' The loop stops at the first non-zero result, so later descriptions only break
            ' ties. For example, with "Name ASC, Date DESC", rows with equal Name are ordered
            ' newest Date first.
            While index < _sortCollection.Count AndAlso result = 0
                Dim sort As ListSortDescription = _sortCollection.Item(index)
                Dim xValue As Object = x.GetPropertyValue(sort.PropertyDescriptor)
                Dim yValue As Object = y.GetPropertyValue(sort.PropertyDescriptor)
                result = CompareValues(xValue, yValue, sort.SortDirection)
                index += 1
            End While

            Return result

        End Function

    End Class

    ''' <summary>
    ''' Supports enumeration of the items in BindingListView.  Allows us to avoid 
    ''' relinquishing our encapsulated list of values (ListItems) to custom enumerators.
    ''' </summary>
    Private Class ViewEnumerator
        Implements IEnumerator(Of T)

        Private _list As IList(Of T)
        Private _viewIndex As List(Of BindingListView(Of T).ListItem)
        Private _index As Integer
        Private _disposedValue As Boolean = False        ' To detect redundant calls

        Public Sub New(ByVal List As IList(Of T), ByVal viewIndex As List(Of BindingListView(Of T).ListItem))

            _list = List
            ' This is the view's own list, not a copy, so changes to the view during
            ' enumeration are seen by this enumerator.
            _viewIndex = viewIndex

            Reset()

        End Sub

        Public ReadOnly Property Current() As T Implements IEnumerator(Of T).Current
            Get
                ' Maps the current view position to its source position and reads the object
                ' from the source list.
                Return _list(_viewIndex.Item(_index).BaseIndex)
            End Get
        End Property

        Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements IEnumerator.Current
            Get
                Return _list(_viewIndex.Item(_index).BaseIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator(Of T).MoveNext

            ' Starting from -1, MoveNext returns True once per view row. For example, three
            ' rows give True three times, then False.
            If _index < _viewIndex.Count - 1 Then

                _index += 1
                Return True

            Else

                Return False

            End If

        End Function

        Public Sub Reset() Implements IEnumerator(Of T).Reset
            _index = -1
        End Sub

        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

            If Not Me._disposedValue Then

            End If

            Me._disposedValue = True

        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)   ' the IEnumerator has been disposed so we unregister the object's finaliser.
        End Sub

    End Class

#End Region

#Region " Private Members "

    Private _list As IList(Of T)
    Private _bindingList As IBindingList
    ''' <summary>
    ''' True only while _bindingList is hooked. Sources without IBindingList raise no change
    ''' events, so the view is rebuilt only when the filter, sort or List changes.
    ''' </summary>
    Private _supportsBinding As Boolean

    ''' <summary>
    ''' This is our data model, it maps indexes a consumer sees to indexes
    ''' in the underlying list of objects (_list)
    ''' 
    ''' The index in the list maps to the index in the underlying list that a
    ''' consumer of BindingListView sees.  The value stored at the given index
    ''' maps to the index of an object in the underlying list _list.
    ''' 
    ''' If a given index is empty, we do not have a value for this index.
    ''' The index of values represent the indexes in the view seen by a 
    ''' consumer of a BindingListView, these are also the indexes to items
    ''' we send to DataGridView.  So, if m_viewIndex[0] represents the second
    ''' item in our list then we must map to it when DataGridView emits 
    ''' events like ListChanged.
    ''' </summary>
    Private _viewIndex As New List(Of ListItem)

    ''' <summary>
    ''' True only when SortView found sort criteria.
    ''' </summary>
    Private _sorted As Boolean = False
    Private _sortDirection As ListSortDirection _
        = ListSortDirection.Ascending
    Private _sortProperty As PropertyDescriptor = Nothing
    Private _sortDescriptions As ListSortDescriptionCollection = Nothing

    ''' <summary>
    ''' One comparer is reused; SortView resets its criteria on every call.
    ''' </summary>
    Private _sortComparer As New SortComparer()

    Private _filtered As Boolean = False
    Private _filterString As String = String.Empty
    ''' <summary>
    ''' Created lazily by the FilterEngine getter when first needed.
    ''' </summary>
    Private _filterEngine As IFilterEngine(Of T) = Nothing

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' These are the properties cached on each new ListItem. The collection is empty when the
    ''' view is unsorted.
    ''' </summary>
    Private Function GetSortProperties() As PropertyDescriptorCollection

        Dim result As New List(Of PropertyDescriptor)()

        If Not _sortProperty Is Nothing Then

            result.Add(_sortProperty)

        ElseIf Not _sortDescriptions Is Nothing Then

            Dim sort As ListSortDescription
            For Each sort In _sortDescriptions
                result.Add(sort.PropertyDescriptor)
            Next

        End If

        Return New PropertyDescriptorCollection(result.ToArray())

    End Function

    ''' <summary>
    ''' Adds, changes and deletes are patched into the view in place. Any other change type
    ''' rebuilds the whole view.
    ''' </summary>
    Private Sub SourceChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)

        Dim originalIndex As Integer = -1
        Dim viewIndex As Integer = -1
        Dim itemValue As T

        Dim sortProperties As PropertyDescriptorCollection = GetSortProperties()

        Select Case e.ListChangedType

            ' The new item is appended at the end of the view. It is neither run through the
            ' filter nor placed by the sort order until the next UpdateView or SortView.
            Case ListChangedType.ItemAdded
                originalIndex = e.NewIndex
                Dim shifted As ListItem
                For Each shifted In _viewIndex
                    If shifted.BaseIndex >= originalIndex Then
                        shifted.BaseIndex += 1
                    End If
                Next
                itemValue = _list(originalIndex)
                _viewIndex.Add(New ListItem(itemValue, originalIndex, sortProperties))
                viewIndex = _viewIndex.Count - 1
                OnListChanged(New ListChangedEventArgs( _
                    e.ListChangedType, viewIndex))
            Case ListChangedType.ItemChanged
                originalIndex = e.NewIndex
                viewIndex = GetViewPosition(originalIndex)
                If viewIndex <> -1 Then
                    itemValue = _list(originalIndex)
                    ' A fresh ListItem recaches every sort property from the changed item, but
                    ' the row keeps its view position and no re-sort happens.
                    _viewIndex.Item(viewIndex) = _
                        New ListItem(itemValue, originalIndex, sortProperties)
                End If
                ' Only rows present in the view are reported, so edits to filtered-out items
                ' raise no event.
                If Not viewIndex = -1 Then
                    OnListChanged(New ListChangedEventArgs( _
                       e.ListChangedType, viewIndex))
                End If
            Case ListChangedType.ItemDeleted
                ' For ItemDeleted, NewIndex holds the removed item's former source position.
                originalIndex = e.NewIndex
                viewIndex = GetViewPosition(originalIndex)
                If viewIndex <> -1 Then
                    _viewIndex.RemoveAt(viewIndex)
                End If
                ' Every remaining base index above the deleted position drops by one, so each
                ' view entry still points at the same object. For example, deleting source
                ' item 2 turns base indexes 3 and 5 into 2 and 4. This must run even when the
                ' deleted item was filtered out of the view.
                Dim lv As ListItem
                For Each lv In _viewIndex
                    If lv.BaseIndex > e.NewIndex Then
                        lv.BaseIndex -= 1
                    End If
                Next
                ' The event carries the removed row's former view position, because bound
                ' grids address rows by view index.
                If viewIndex > -1 Then
                    OnListChanged(New ListChangedEventArgs( _
                        e.ListChangedType, viewIndex))
                End If
            Case Else

                UpdateView()

        End Select

    End Sub

    ''' <summary>
    ''' Maps a view position to a source position. A position outside the view throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function GetOriginalPosition(ByVal viewPosition As Integer)

        Return _viewIndex.Item(viewPosition).BaseIndex

    End Function

    ''' <summary>
    ''' This is a linear scan. It returns -1 when the source position is not in the view, for
    ''' example when it was filtered out, or when the input is -1.
    ''' </summary>
    Private Function GetViewPosition(ByVal originaPosition As Integer) As Integer

        Dim result As Integer = -1

        For index As Integer = 0 To _viewIndex.Count - 1

            If _viewIndex.Item(index).BaseIndex = originaPosition Then

                result = index
                Exit For

            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Rebuilds from scratch in a fixed order: filter, then sort, then a single Reset.
    ''' </summary>
    Private Sub UpdateView()

        Dim itemIndex As Integer = 0
        Dim sortProperties As PropertyDescriptorCollection = GetSortProperties()

        _viewIndex.Clear()

        Dim engine As IFilterEngine(Of T) = FilterEngine

        ' A null or empty filter shows every source item and never calls the engine.
        If String.IsNullOrEmpty(_filterString) Then

            Dim itemValue As T
            For Each itemValue In _list

                _viewIndex.Add(New ListItem(itemValue, itemIndex, sortProperties))
                itemIndex = itemIndex + 1

            Next

            _filtered = False

        Else

            Dim itemValue As T
            For Each itemValue In _list

                If engine.Evaluate(itemValue) Then

                    _viewIndex.Add(New ListItem(itemValue, itemIndex, sortProperties))

                End If

                ' The counter advances for every source item, including rejected ones, so
                ' BaseIndex stays the source position. For example, if the filter keeps items
                ' 1 and 3 of five, the view holds base indexes 1 and 3.
                itemIndex = itemIndex + 1

            Next

            _filtered = True

        End If

        If _sorted Then

            ' No event is raised here because the Reset below already covers the sort.
            SortView(False)

        End If

        OnListChanged( _
            New ListChangedEventArgs( _
                ListChangedType.Reset, 0))

    End Sub

    ''' <summary>
    ''' A single property wins over descriptions. With neither, the view returns to source order
    ''' and _sorted is cleared.
    ''' </summary>
    Private Sub SortView(ByVal raiseListChanged As Boolean)

        If Not _sortProperty Is Nothing Then

            _sortComparer.SetSortCriteria(_sortProperty, _sortDirection)
            _sorted = True

        ElseIf Not _sortDescriptions Is Nothing AndAlso _sortDescriptions.Count > 0 Then

            _sortComparer.SetSortCriteria(_sortDescriptions)
            _sorted = True

        Else

            _sortComparer.SetSortCriteria()
            _sorted = False

        End If

        ' List(Of T).Sort is not stable, so items that compare equal on every sort property
        ' keep no guaranteed relative order.
        _viewIndex.Sort(_sortComparer)

        If raiseListChanged Then

            OnListChanged( _
                New ListChangedEventArgs( _
                    ListChangedType.Reset, 0))

        End If

    End Sub

    ''' <summary>
    ''' With all criteria cleared, SortView falls back to source order and raises Reset.
    ''' </summary>
    Private Sub UndoSort()

        _sortProperty = Nothing
        _sortDirection = ListSortDirection.Ascending
        _sortDescriptions = Nothing
        SortView(True)

    End Sub

    ''' <summary>
    ''' Returns Nothing for a null, empty or unknown name. Find then returns -1, and
    ''' GetSortDescription throws.
    ''' </summary>
    Private Function GetPropertyDescriptor( _
        ByVal propertyName As String) As PropertyDescriptor

        Dim result As PropertyDescriptor = Nothing

        If Not String.IsNullOrEmpty(propertyName) Then

            Dim properties As PropertyDescriptorCollection
            properties = TypeDescriptor.GetProperties(GetType(T))

            Dim descriptor As PropertyDescriptor
            For Each descriptor In properties

                If descriptor.Name = propertyName Then

                    result = descriptor
                    Exit For

                End If

            Next

        End If

        Return result

    End Function

#End Region

#Region " Public Properties and Methods "

#Region " BindingListView "

    Public Sub New(ByVal listArg As IList(Of T))
        List = listArg
    End Sub

    Public Sub New(ByVal listArg As IList(Of T), ByVal filterEngine As IFilterEngine(Of T))
        ' The engine is set before List because the List setter runs UpdateView, which already
        ' evaluates the filter through FilterEngine.
        Me.FilterEngine = filterEngine
        List = listArg
    End Sub

    Public Property List() As IList(Of T)
        Get
            Return _list
        End Get
        Set(ByVal value As IList(Of T))
            ' The old source is unhooked first so its events no longer reach this view.
            If Not _bindingList Is Nothing Then
                RemoveHandler _bindingList.ListChanged, AddressOf SourceChanged
                _bindingList = Nothing
                _supportsBinding = False
            End If
            _list = value
            If TypeOf _list Is IBindingList Then
                _supportsBinding = True
                _bindingList = CType(_list, IBindingList)
                AddHandler _bindingList.ListChanged, AddressOf SourceChanged
            End If
            UpdateView()
        End Set
    End Property

#Region " IBindingListView "

    ''' <summary>
    ''' Gets or sets the filter criteria for the view.
    ''' </summary>
    ''' <remarks>This method performs filtering using DataVew.RowFilter compatible queries</remarks>
    Public Property Filter() As String
        Get
            Return _filterString
        End Get
        Set(ByVal value As String)
            ' Assigning the current value again does not rebuild the view.
            If _filterString <> value Then
                _filterString = value
                ' Clearing the engine makes the FilterEngine setter build a
                ' DefaultFilterEngine for the new string, so any engine passed to the
                ' constructor is replaced by the first filter change.
                FilterEngine = Nothing 'removes the filterEngine reference
                UpdateView()
            End If
        End Set
    End Property

    Public Sub RemoveFilter() Implements IBindingListView.RemoveFilter
        Filter = String.Empty
    End Sub

    ''' <summary>
    ''' Assigning an engine does not rebuild the view. It takes effect at the next Filter or
    ''' List change.
    ''' </summary>
    Public Property FilterEngine() As IFilterEngine(Of T)
        Get
            If _filterEngine Is Nothing Then
                _filterEngine = New DefaultFilterEngine(Of T)(_filterString)
            End If
            Return _filterEngine
        End Get
        Set(ByVal value As IFilterEngine(Of T))
            _filterEngine = value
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
    ''' IBindingListView Sort method: Gets or sets comma delimited, multiple sort
    ''' </summary>
    ''' <remarks>This property works with [] charactors, and can be used as setter and getter.</remarks>
    Public Property Sort() As String

        Get

            'return property or properties used in this sorting.
            Dim s As String = String.Empty

            ' The output is formatted as "Name ASC, Price DESC", with names written without
            ' brackets. It is empty when the view is unsorted.
            If Not _sortProperty Is Nothing Then

                'return one sort property used in sorting.
                s = GetSortString(_sortProperty, _sortDirection)

            ElseIf Not _sortDescriptions Is Nothing AndAlso _sortDescriptions.Count > 0 Then

                'put ListSortDescriptionCollection to sort.
                'return multiple sort properties used in sorting.
                Dim sb As New StringBuilder()

                Dim description As ListSortDescription
                For Each description In _sortDescriptions

                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If

                    sb.Append(GetSortString(description.PropertyDescriptor, description.SortDirection))

                Next

                s = sb.ToString()

            End If

            Return s

        End Get

        Set(ByVal value As String)

            'get nothing.
            'null or "".
            If String.IsNullOrEmpty(value) Then

                UndoSort()

                Return
            End If

            'value is property or properties
            'separate strings to couples of property.
            Dim sorts() As String = value.Split(New Char() {","c})

            ' A single entry goes through the one-property ApplySort, so SortProperty is set
            ' and SortDescriptions is Nothing. Several entries leave SortProperty Nothing.
            If sorts.Length = 1 Then
                'get one ListSortDescription.
                Dim sort As ListSortDescription = GetSortDescription(sorts(0).Trim)

                'apply sorting.
                ApplySort(sort.PropertyDescriptor, sort.SortDirection)

            Else
                'create ListSortDescriptionCollection.
                Dim listSorts As New List(Of ListSortDescription)

                For i As Integer = 0 To sorts.Length - 1
                    listSorts.Add(GetSortDescription(sorts(i).Trim))
                Next

                'apply sorting.
                Dim sortDescriptions As New ListSortDescriptionCollection(listSorts.ToArray)
                ApplySort(sortDescriptions)

            End If
        End Set
    End Property

    Private Function GetSortDescription(ByVal input As String) As ListSortDescription

        Dim name As String
        Dim direction As ListSortDirection = ListSortDirection.Ascending

        Const regOptions As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture
        ' A name is either bracketed, which may contain spaces, or a run of non-space
        ' characters, optionally followed by ASC or DESC in any case. For example, "[Unit
        ' Price] desc" gives property "Unit Price", Descending, and "Name" gives Ascending.
        Dim reg As New Regex("^((\[(?<Property>.+)\])|(?<Property>\S+))([ ]+(?<Direction>ASC|DESC))?$", regOptions)

        Dim match As Match = reg.Match(input)
        If Not match Is Nothing AndAlso match.Success Then

            name = match.Groups("Property").Value
            Dim d As Group = match.Groups("Direction")

            'if direction is inputted, convert it to ListSortDirection.
            If Not d Is Nothing AndAlso d.Success Then
                ' The direction is compared after ToUpper, so "asc" is Ascending. The pattern
                ' only admits ASC or DESC, so anything else matched is Descending.
                direction = CType(IIf(d.Value.ToUpper() = "ASC", ListSortDirection.Ascending, ListSortDirection.Descending), ListSortDirection)
            End If

        Else
            Throw New ArgumentException("Invalid sort expression")
        End If

        'Confirm it the property contain
        Dim descriptor As PropertyDescriptor = GetPropertyDescriptor(name)
        If descriptor Is Nothing Then
            Throw New ArgumentException("The property '" + name + "' is not a property of the list item type.")
        End If

        Return New ListSortDescription(descriptor, direction)

    End Function

    ''' <param name="prop">PropertyDescriptor</param>
    ''' <param name="sortDirection">sort direction. ListSortDirection.Ascending or ListSortDirection.Descending</param>
    Private Function GetSortString(ByVal prop As PropertyDescriptor, ByVal sortDirection As ListSortDirection) As String

        Dim name As String = prop.Name
        Dim direction As String = IIf(sortDirection = ListSortDirection.Ascending, "ASC", "DESC")

        Return String.Format("{0} {1}", name, direction)

    End Function

    ''' <summary>
    ''' Each description carries its own direction, so SortDirection is reset to Ascending.
    ''' Nothing or an empty collection leaves the view in source order.
    ''' </summary>
    Public Sub ApplySort(ByVal sorts As ListSortDescriptionCollection) Implements IBindingListView.ApplySort
        _sortDescriptions = sorts
        _sortDirection = ListSortDirection.Ascending
        _sortProperty = Nothing
        SortView(True)
    End Sub

#End Region

#End Region

#Region " IList<T> Implementation "

    Public Sub Add(ByVal item As T) Implements IList(Of T).Add
        ' The sequence is 1-based and counts source items, not view rows. For example, a
        ' source of 3 items gives the new item 4. When the source is a BusinessBaseCollection,
        ' InsertItem assigns the same value again on append.
        item.setSequence(_list.Count + 1)
        _list.Add(item)
    End Sub

    Public Sub Clear() Implements IList(Of T).Clear
        _list.Clear()
    End Sub

    Public Function Contains(ByVal item As T) As Boolean Implements IList(Of T).Contains
        Return _list.Contains(item)
    End Function

    ''' <summary>
    ''' Copies every source item in source order, including items filtered out of the view.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements IList(Of T).CopyTo
        _list.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Gets the number of items in the view.
    ''' </summary>
    ''' <remarks>
    ''' This count may differ from the counts of items in the underlying list if the view is filtered.
    ''' </remarks>
    Public ReadOnly Property Count() As Integer Implements IList(Of T).Count
        Get
            ' Counts view rows, while Add, Insert and CopyTo work on the source list.
            Return _viewIndex.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList(Of T).IsReadOnly
        Get
            Return _list.IsReadOnly
        End Get
    End Property

    Public Function Remove(ByVal item As T) As Boolean Implements IList(Of T).Remove
        Return _list.Remove(item)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return New ViewEnumerator(_list, _viewIndex)
    End Function

    Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
        ' Returns a view position, or -1 when the item is not in the source or is filtered
        ' out.
        Return GetViewPosition(_list.IndexOf(item))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
        ' The index is a source position, not a view position.
        _list.Insert(index, item)
    End Sub

    ''' <summary>
    ''' Retrieves an element from the view.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
        Get
            Return _viewIndex(index).Item
        End Get
        Set(ByVal value As T)
            ' Writes into the source at the mapped position. The view picks up the change
            ' through SourceChanged when the source raises events.
            _list(GetOriginalPosition(index)) = value
        End Set
    End Property

    ''' <summary>
    ''' Removes the item at position index in the view.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <remarks>This removes the item from the underlying collection</remarks>
    Public Sub RemoveAt(ByVal index As System.Int32) Implements IList(Of T).RemoveAt
        ' The view index is mapped to its source position before removal.
        _list.RemoveAt(GetOriginalPosition(index))
    End Sub

    ' IList<T> implementation.
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function

#End Region

#Region " IBindingList Implementation "

    Public Sub AddIndex(ByVal [property] As PropertyDescriptor) Implements IBindingList.AddIndex

        If _supportsBinding Then

            _bindingList.AddIndex([property])

        End If

    End Sub

    Public Function AddNew() As Object Implements IBindingList.AddNew

        Dim item As T

        ' A binding source raises ItemAdded, so the new item appears at the end of the view.
        ' Otherwise the new T is returned without being added to any list.
        If _supportsBinding Then

            item = CType(_bindingList.AddNew(), T)

        Else

            item = New T

        End If

        Return item

    End Function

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

    Public Sub ApplySort(ByVal [property] As PropertyDescriptor, ByVal direction As ListSortDirection) Implements IBindingList.ApplySort

        ' A single property replaces any description collection.
        _sortProperty = [property]
        _sortDirection = direction
        _sortDescriptions = Nothing
        SortView(True)

    End Sub

    Public Function Find(ByVal [property] As String, ByVal key As Object) As Integer

        Dim desc As PropertyDescriptor = GetPropertyDescriptor([property])

        If Not desc Is Nothing Then
            Return Find1(desc, key)
        End If

        Return -1

    End Function

    Public Function Find1(ByVal [property] As PropertyDescriptor, ByVal key As Object) As Integer Implements IBindingList.Find

        ' Searches in view order and returns the first matching view position. Values are
        ' compared with Equals, so the key must be of the property's type; a boxed Integer 1
        ' does not equal a Long 1.
        For i As Integer = 0 To Count - 1

            Dim test As T = Item(i)

            Dim testValue As Object = [property].GetValue(test)
            If Not testValue Is Nothing AndAlso testValue.Equals(key) Then
                Return i
            End If

        Next

        Return -1
    End Function

    ReadOnly Property IsSorted() As Boolean Implements IBindingList.IsSorted
        Get
            Return _sorted
        End Get
    End Property

    Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged

    Protected Overridable Sub OnListChanged(ByVal e As ListChangedEventArgs)

        RaiseEvent ListChanged(Me, e)

    End Sub

    Public Sub RemoveIndex(ByVal [property] As PropertyDescriptor) Implements IBindingList.RemoveIndex

        If _supportsBinding Then

            _bindingList.RemoveIndex([property])

        End If

    End Sub

    Public Sub RemoveSort() Implements IBindingList.RemoveSort

        UndoSort()

    End Sub

    ''' <summary>
    ''' Stays Ascending during a multi-property sort; directions then live in SortDescriptions.
    ''' </summary>
    Public ReadOnly Property SortDirection() As ListSortDirection Implements IBindingList.SortDirection
        Get
            Return _sortDirection
        End Get
    End Property

    Public ReadOnly Property SortProperty() As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return _sortProperty
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements IBindingList.SupportsSearching
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSorting() As Boolean Implements IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property

#End Region

#Region " ICollection Implementation "

    Private Sub System_Collections_ICollection_CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo

        CopyTo(array, index)

    End Sub

    Private ReadOnly Property System_Collections_ICollection_Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return Me.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As System.Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " IList Implementation "

    Public Function Add1(ByVal value As Object) As Integer Implements System.Collections.IList.Add

        Add(CType(value, T))
        Return IndexOf(CType(value, T))

    End Function

    Public Sub Clear1() Implements System.Collections.IList.Clear

        Clear()

    End Sub

    Public Function Contains1(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains

        Return Contains(CType(value, T))

    End Function

    Public Function IndexOf1(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf

        Return IndexOf(CType(value, T))

    End Function

    Public Sub Insert1(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert

        Insert(index, CType(value, T))

    End Sub

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property System_Collections_IList_IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return Me.IsReadOnly
        End Get
    End Property

    Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return Me(index)
        End Get
        Set(ByVal value As Object)
            Me(index) = CType(value, T)
        End Set
    End Property

    Public Sub Remove1(ByVal value As Object) Implements System.Collections.IList.Remove

        Remove(CType(value, T))

    End Sub

    Public Sub RemoveAt1(ByVal index As Integer) Implements System.Collections.IList.RemoveAt

        RemoveAt(index)

    End Sub

#End Region

#Region " ICancelAddNew "

    Public Sub CancelNew(ByVal itemIndex As Int32) Implements ICancelAddNew.CancelNew

        Dim listCancel As ICancelAddNew = TryCast(_list, ICancelAddNew)
        Dim sourceIndex As Integer = itemIndex
        If itemIndex >= 0 AndAlso itemIndex < _viewIndex.Count Then
            sourceIndex = CInt(GetOriginalPosition(itemIndex))
        End If
        If Not listCancel Is Nothing Then

            listCancel.CancelNew(sourceIndex)

        Else

            _list.RemoveAt(sourceIndex)

        End If
    End Sub

    Public Sub EndNew(ByVal itemIndex As Int32) Implements ICancelAddNew.EndNew

        Dim listCanel As ICancelAddNew = TryCast(_list, ICancelAddNew)
        If Not listCanel Is Nothing Then

            listCanel.EndNew(itemIndex)

        End If
    End Sub

#End Region

#Region " IBindingListView.Filter Implementation "

    Private Property System_ComponentModel_IBindingListView_Filter() As String Implements IBindingListView.Filter
        Get
            Return Filter
        End Get
        Set(ByVal value As String)
            Filter = value
        End Set
    End Property

#End Region

#Region " IBindingListView.SortDescriptions Implementation "

    Public ReadOnly Property SortDescriptions() As System.ComponentModel.ListSortDescriptionCollection Implements System.ComponentModel.IBindingListView.SortDescriptions
        Get
            ' Nothing when the view is sorted by a single property or unsorted.
            Return _sortDescriptions
        End Get
    End Property

#End Region

#Region " Capabilities "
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

#End Region

End Class
#End Region
