Imports System.ComponentModel
Imports Xunit
Imports ZALVALIX.MAGIC.Common

''' <summary>
''' A record of the kind the template parts build on BusinessBase: a snapshot in BeginEdit, restored
''' by CancelEdit, and a required-field rule.
''' </summary>
Public Class CommonTestPayee
    Inherits BusinessBase

    ''' <summary>
    ''' Current name. The required-rule test expects IsValid to follow a change made through this
    ''' setter without a fresh Validate call.
    ''' </summary>
    Private _name As String
    ''' <summary>
    ''' Holds one level of snapshot only. BeginEdit overwrites it, ApplyEdit clears it, and
    ''' CancelEdit copies it back even when it is Nothing, so cancelling with no snapshot leaves the
    ''' name empty.
    ''' </summary>
    Private _oldName As String

    Public Sub New()
        ' Registers the required-field rule for the Name property, with "Payee Name" as the name
        ' shown to the user. The validation test expects that friendly name, not the property
        ' name, in the messages.
        ValidationEngine.AddValidationRule(AddressOf CommonRules.StringRequired, New ValidationArgs("Name", "Payee Name"))
    End Sub

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
            PropertyHasChanged("Name")
        End Set
    End Property

    Public Overrides Sub BeginEdit()
        ' A second BeginEdit with no CancelEdit in between replaces the snapshot, so only the
        ' latest edit can be undone.
        _oldName = _name
    End Sub

    Public Overrides Sub CancelEdit()
        ' Restores the field directly rather than through the setter, so PropertyHasChanged is not
        ' called for the restored value.
        _name = _oldName
    End Sub

    Public Overrides Sub ApplyEdit()
        _oldName = Nothing
    End Sub
End Class

Public Class CommonTests

    <Fact>
    Public Sub BoundCancelEdit_RevertsOnlyTheCurrentEdit()
        Dim payee As New CommonTestPayee With {.Name = "Alice"}
        ' The calls go through IEditableObject, as data binding makes them. The asserts below show
        ' that they reach the overrides of the payee.
        Dim edit As IEditableObject = payee
        edit.BeginEdit()
        payee.Name = "Bob"
        edit.CancelEdit()
        Assert.Equal("Alice", payee.Name)

        edit.BeginEdit()
        payee.Name = "Carol"
        ' EndEdit keeps the second value. The later CancelEdit must therefore return to that
        ' value, not to the first name.
        edit.EndEdit()
        edit.BeginEdit()
        payee.Name = "Dave"
        edit.CancelEdit()
        Assert.Equal("Carol", payee.Name)
    End Sub

    <Fact>
    Public Sub BindingListView_FiltersAndSortsTheSourceList()
        Dim list As New BusinessBaseCollection(Of CommonTestPayee)
        For Each n As String In New String() {"Bob", "Alice", "Carol", "Alice"}
            list.Add(New CommonTestPayee With {.Name = n})
        Next
        ' The view wraps the source list. The name changes made further down through list are
        ' expected to show in what the view returns.
        Dim view As New BindingListView(Of CommonTestPayee)(list)
        ' The filter text takes the form property=value. Two of the four entries match, because
        ' the duplicate name counts twice.
        view.Filter = "Name=Alice"
        Assert.Equal(2, view.Count)
        Assert.All(view, Sub(p) Assert.Equal("Alice", p.Name))

        ' Removing the filter first lets all four entries back into the descending sort.
        view.RemoveFilter()
        view.Sort = "Name DESC"
        Assert.Equal(New String() {"Carol", "Bob", "Alice", "Alice"}, view.Select(Function(p) p.Name).ToArray())

        ' Names left empty sort first.
        list(0).Name = Nothing
        ' Clears the first and third source entries. The ascending sort below expects both Nothing
        ' values ahead of the named entries.
        list(2).Name = Nothing
        view.Sort = "Name"
        Assert.Equal(New String() {Nothing, Nothing, "Alice", "Alice"}, view.Select(Function(p) p.Name).ToArray())
    End Sub

    <Fact>
    Public Sub RequiredFieldLeftEmpty_ShowsTheMessageOfItsKeyWithTheFriendlyName()
        Dim payee As New CommonTestPayee With {.Name = ""}
        ' Validate runs the rule on the empty name. The expected text is the resource message for
        ' key E00000050 with the friendly name put into its placeholder.
        payee.Validate()
        Dim messages As New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
        Assert.False(payee.IsValid)
        ' The error for one property is compared after Trim, so spaces around it do not fail the
        ' test.
        Assert.Equal(String.Format(messages.GetString("E00000050"), "Payee Name"), CType(payee, IDataErrorInfo)("Name").Trim())
        Assert.Contains("Payee Name", CType(payee, IDataErrorInfo).Error)

        payee.Name = "Alice"
        Assert.True(payee.IsValid)
    End Sub

    <Fact>
    Public Sub CommonTemplateSheet_StartingRightOfColumnA_KeepsItsLastColumns()
        Dim book As String = UnstructuredTests.FindDataFile("data", "common", "right-columns.xlsx")
        Dim table As DataTable = ExcelReaderInterop.ExcelOpenSpreadsheets(book, "Payments", True)
        ' The used area is B2:D3; the table runs from A1, so it has columns A to D.
        Assert.Equal(4, table.Columns.Count)
        ' Rows(1)(3) is the second row, fourth column: cell D2, the header row of the used area.
        ' Rows(2)(3) is cell D3.
        Assert.Equal("Reference", table.Rows(1)(3))
        Assert.Equal("R1", table.Rows(2)(3))
    End Sub

    <Fact>
    Public Sub IsFileOpen_TellsWhetherAnotherHolderKeepsTheFileOpen()
        Dim file As String = IO.Path.GetTempFileName()
        ' GetTempFileName has already created the empty file. With no handle held on it, the check
        ' must report it as not open.
        Assert.False(ExcelReaderInterop.IsFileOpen(file))
        ' FileShare.None keeps every other opener out for as long as this stream lives.
        Using held As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            Assert.True(ExcelReaderInterop.IsFileOpen(file))
        End Using
        ' The file is deleted only after the Using block has closed the stream that held it.
        IO.File.Delete(file)
    End Sub

End Class
