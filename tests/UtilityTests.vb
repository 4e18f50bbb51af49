Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.Magic.UI

''' <summary>
''' The Utility menu: import worksheets into Excel2DB.sdf, view and modify its tables, print a
''' report of chosen columns. The database lives in a MagicDB folder of this run.
''' </summary>
<Collection("UiStart")>
Public Class UtilityTests
    Implements IDisposable

    Private Shared ReadOnly Messages As New Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
    ''' <summary>
    ''' Message table of the Common assembly, read by key so that expected error texts follow the
    ''' resource wording instead of being copied into the tests.
    ''' </summary>
    Private Shared ReadOnly Workbook As String

    ''' <summary>
    ''' Runs once, before the class is first used, so every test shares the one workbook path found
    ''' here.
    ''' </summary>
    Shared Sub New()
        ' The MagicDB folder is set by the collection's fixture; the screens create the database.
        Directory.CreateDirectory(Path.GetDirectoryName(frmExcel2DB.DatabasePath))
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(dir.FullName, "data", "utility", "lookup.xlsx"))
            dir = dir.Parent
        Loop
        Workbook = Path.Combine(dir.FullName, "data", "utility", "lookup.xlsx")
    End Sub

    ''' <summary>
    ''' xunit makes a new instance for each test and disposes it afterwards, so any default form a
    ''' test opened, such as the report viewer, is closed before the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        UiStart.DisposeDefaultForms()
    End Sub

    ''' <summary>
    ''' Returns the result as text; the tests compare it with counts such as "3", with cell values,
    ''' or with "#No Row" when the SELECT finds nothing.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String) As String
        Return HelperModule.QueryTable(sql, frmExcel2DB.DatabaseConnectionString)
    End Function

    ''' <summary>
    ''' Imports a worksheet's columns from row 2 on, as a user does: the file is dropped on the
    ''' form, the sheet, columns and table chosen, and Transfer pressed.
    ''' </summary>
    Private Shared Function Import(ByVal sheet As String, ByVal endColumn As String, ByVal table As String, ParamArray answers As String()) As List(Of String)
        Return ImportFromRow("2", sheet, endColumn, table, answers)
    End Function

    ''' <summary>
    ''' The ModalAnswerer answers the message boxes the screen opens, in the order given (for
    ''' example "Yes" to the overwrite question, then "OK" to the notice), and records their texts.
    ''' Steps follow a user's order: the file is dropped first because the worksheet is chosen
    ''' through SelectedItem, which a ComboBox ignores for an item not yet in its list.
    ''' </summary>
    Private Shared Function ImportFromRow(ByVal startRow As String, ByVal sheet As String, ByVal endColumn As String, ByVal table As String, ParamArray answers As String()) As List(Of String)
        Using form As New frmExcel2DB, box As New ModalAnswerer(answers)
            form.Show()
            ' A FileDrop payload is an array of paths; here it holds the single workbook, as a
            ' drag from the file system would.
            Dim drop As New DataObject(DataFormats.FileDrop, New String() {Workbook})
            ' The handler is called by name with no sender, so it must rely only on the event args
            ' and the form's state.
            UiStart.Run(form, "SourceFileTextBox_DragDrop", Nothing, New DragEventArgs(drop, 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
            UiStart.Find(Of ComboBox)(form, "WorksheetComboBox").SelectedItem = sheet
            UiStart.Find(Of TextBox)(form, "StartColTextBox").Text = "A"
            UiStart.Find(Of TextBox)(form, "EndColTextBox").Text = endColumn
            ' The start row is typed as text; "2" skips the header row, "1" reads the header as
            ' data.
            UiStart.Find(Of TextBox)(form, "TransStartRowTextBox").Text = startRow
            UiStart.Find(Of ComboBox)(form, "ToTableComboBox").SelectedItem = table
            UiStart.Run(form, "btnTransfer_Click", Nothing, EventArgs.Empty)
            form.Close()
            ' The texts of every box opened during the import, in order; callers check the last or
            ' the whole list.
            Return box.Messages
        End Using
    End Function

    ''' <summary>
    ''' Banks into Table1 and Codes into Table2, overwriting what an earlier test left there.
    ''' </summary>
    Private Shared Sub ImportTwoWorksheets()
        ' Only the last message is checked, because whether the overwrite question comes first
        ' depends on what earlier tests left in the table.
        Assert.Equal("Import has been completed successfully!", Import("Banks", "C", "Table1", "Yes", "OK").Last())
        Assert.Equal("Import has been completed successfully!", Import("Codes", "B", "Table2", "Yes", "OK").Last())
    End Sub

    <Fact>
    Public Sub ImportTwoWorksheetsIntoTheDatabase()
        ImportTwoWorksheets()
        Assert.True(File.Exists(frmExcel2DB.DatabasePath))
        ' Banks yields three data rows and Codes two, so these counts also show the header row was
        ' not imported.
        Assert.Equal("3", Query("SELECT COUNT(*) FROM Table1"))
        Assert.Equal("2", Query("SELECT COUNT(*) FROM Table2"))
        ' The lookup validation of a conversion reads the imported table with this query form.
        Assert.Equal("Second Bank", Query(" SELECT [C02] FROM [Table1] WHERE [C01] = 'B02' "))
        Assert.Equal("#No Row", Query(" SELECT [C02] FROM [Table2] WHERE [C01] = 'K9' "))

        ' A table that holds rows is overwritten only when the user agrees.
        Assert.Equal({"The selected table: 'Table2' has some data existed. Do you want to overwrite them?"}, Import("Banks", "C", "Table2", "No"))
        Assert.Equal("Two", Query(" SELECT [C02] FROM [Table2] WHERE [C01] = 'K2' "))
    End Sub

    ''' <summary>
    ''' C02 of the table takes at most 10 characters from now on, as a narrower column would.
    ''' </summary>
    Private Shared Sub NarrowC02(ByVal table As String)
        ' The trigger is named after its table so the test can drop it; it stays in the database
        ' until dropped, so each test that adds one drops it in a Finally and later imports into
        ' that table are not refused.
        Query(String.Format("CREATE TRIGGER {0}NarrowC02 BEFORE INSERT ON {0} WHEN length(NEW.C02) > 10 BEGIN SELECT RAISE(ABORT, 'C02 takes at most 10 characters'); END", table))
    End Sub

    <Fact>
    Public Sub AnOverwriteWhoseInsertFailsKeepsTheRowsThatWereThere()
        ' Codes fills Singapore with two short rows that the failed overwrite must leave in place.
        Assert.Equal("Import has been completed successfully!", Import("Codes", "B", "Singapore", "Yes", "OK").Last())
        NarrowC02("Singapore")
        Try
            ' "Second Bank", on the second row, is one character too long.
            Assert.Contains("at most 10 characters", Import("Banks", "C", "Singapore", "Yes", "OK").Last())
        Finally
            Query("DROP TRIGGER SingaporeNarrowC02")
        End Try
        ' Still two rows holding the Codes values: the deletion of the old rows did not survive
        ' the failed insert.
        Assert.Equal("2", Query("SELECT COUNT(*) FROM Singapore"))
        Assert.Equal("Two", Query(" SELECT [C02] FROM [Singapore] WHERE [C01] = 'K2' "))
    End Sub

    <Fact>
    Public Sub ViewModifyAddAndDeleteRows()
        Assert.Equal("Import has been completed successfully!", Import("Banks", "C", "Table4", "Yes", "OK").Last())
        Using view As New frmViewFromDB, box As New ModalAnswerer("Yes", "OK")
            view.Show()
            Dim viewTable As Control = UiStart.Find(Of Control)(view, "UcViewDBTable1")
            UiStart.Find(Of ComboBox)(viewTable, "TableComboBox").SelectedItem = "Table4"
            UiStart.Run(viewTable, "RetrieveButton_Click", Nothing, EventArgs.Empty)
            ' The view grid is bound to a DataTable; Banks gives it three rows.
            Assert.Equal(3, CType(UiStart.Find(Of DataGridView)(viewTable, "DataGridView").DataSource, DataTable).Rows.Count)

            ' Edit swaps the view control for the modify control; after a save the view control is
            ' shown again, as the assertion further down checks.
            UiStart.Run(viewTable, "EditButton_Click", Nothing, EventArgs.Empty)
            Dim modify As Control = UiStart.Find(Of Control)(view, "UcModifyDBTable1")
            Assert.True(modify.Visible)
            Dim grid As DataGridView = UiStart.Find(Of DataGridView)(modify, "MAGICDBTableGridView")
            Dim rows As DataTable = CType(grid.DataSource, DataTable)
            ' Changes go straight to the DataTable bound to the grid; one edit and one new row are
            ' for the save to write.
            rows.Rows(0)("C02") = "First Bank Ltd"
            Dim added As DataRow = rows.NewRow()
            added("C01") = "B04"
            added("C02") = "Fourth Bank"
            rows.Rows.Add(added)
            ' The delete column is found by its header "X", so the test does not depend on column
            ' order.
            Dim deleteColumn As Integer = grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = "X").Index
            ' Clicking the X of row 1 (B02) raises the delete question, answered "Yes"; three
            ' rows, less B02, plus B04 again gives a count of three.
            UiStart.Run(modify, "MAGICDBTableGridView_CellContentClick", grid, New DataGridViewCellEventArgs(deleteColumn, 1))
            UiStart.Run(modify, "SaveButton_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"Do you want to delete this record?", "Saved successfully!"}, box.Messages)
            Assert.True(viewTable.Visible)
            view.Close()
        End Using
        Assert.Equal("First Bank Ltd", Query(" SELECT [C02] FROM [Table4] WHERE [C01] = 'B01' "))
        Assert.Equal("#No Row", Query(" SELECT [C02] FROM [Table4] WHERE [C01] = 'B02' "))
        Assert.Equal("Fourth Bank", Query(" SELECT [C02] FROM [Table4] WHERE [C01] = 'B04' "))
        Assert.Equal("3", Query("SELECT COUNT(*) FROM Table4"))
    End Sub

    <Fact>
    Public Sub ASaveWhoseInsertFailsIsReportedAndKeepsTheRows()
        Assert.Equal("Import has been completed successfully!", Import("Codes", "B", "Thailand", "Yes", "OK").Last())
        NarrowC02("Thailand")
        Try
            Using view As New frmViewFromDB, box As New ModalAnswerer("OK")
                view.Show()
                Dim viewTable As Control = UiStart.Find(Of Control)(view, "UcViewDBTable1")
                UiStart.Find(Of ComboBox)(viewTable, "TableComboBox").SelectedItem = "Thailand"
                UiStart.Run(viewTable, "RetrieveButton_Click", Nothing, EventArgs.Empty)
                UiStart.Run(viewTable, "EditButton_Click", Nothing, EventArgs.Empty)
                Dim modify As Control = UiStart.Find(Of Control)(view, "UcModifyDBTable1")
                ' "Two hundred" is 11 characters, one over the trigger's limit, so the save's
                ' write of row K2 is refused.
                CType(UiStart.Find(Of DataGridView)(modify, "MAGICDBTableGridView").DataSource, DataTable).Rows(1)("C02") = "Two hundred"
                UiStart.Run(modify, "SaveButton_Click", Nothing, EventArgs.Empty)
                ' The only box is the refusal, answered "OK", and the modify control stays visible
                ' so the user can correct the value.
                Assert.Contains("at most 10 characters", box.Messages.Single())
                Assert.True(modify.Visible)
                view.Close()
            End Using
        Finally
            Query("DROP TRIGGER ThailandNarrowC02")
        End Try
        ' Two rows with K2 still "Two": nothing of the refused save reached the table.
        Assert.Equal("2", Query("SELECT COUNT(*) FROM Thailand"))
        Assert.Equal("Two", Query(" SELECT [C02] FROM [Thailand] WHERE [C01] = 'K2' "))
    End Sub

    <Fact>
    Public Sub PrintReportReceivesTheRowsAndParametersOfTheChosenColumns()
        ImportTwoWorksheets()
        ' Named as the form names it (under xunit the base directory has no closing separator).
        Dim saved As String = AppDomain.CurrentDomain.BaseDirectory & "LookupReportData.xml"
        ' The file the form keeps between sessions is saved here and restored, or deleted if it
        ' did not exist, once the test ends.
        Dim original As String = If(File.Exists(saved), File.ReadAllText(saved), Nothing)
        Try
            Using report As New frmLookupDataReport, box As New ModalAnswerer("OK")
                report.Show()
                ' The choice kept from an earlier session is replaced by a new one.
                UiStart.Find(Of ComboBox)(report, "cbTables").SelectedItem = ""
                UiStart.Find(Of ComboBox)(report, "cbTables").SelectedItem = "Table2"
                Dim tableColumns As ListBox = UiStart.Find(Of ListBox)(report, "lbTableColumns")
                Dim reportColumns As ListBox = UiStart.Find(Of ListBox)(report, "lbReportColumns")
                ' The table's columns are listed by display name, not by their stored names C01
                ' and C02.
                Assert.Equal({"Column01", "Column02"}, tableColumns.Items.Cast(Of String)())
                ' Columns are picked in reverse order; the parameters below still expect Column01
                ' in the first slot.
                For Each column As String In {"Column02", "Column01"}
                    tableColumns.SelectedItem = column
                    UiStart.Run(report, "lbTableColumns_DoubleClick", Nothing, EventArgs.Empty)
                Next
                UiStart.Run(report, "btnPrint_Click", Nothing, EventArgs.Empty)

                ' Print opens the viewer as the default instance of frmReportViewer, reached here
                ' by name; Dispose closes it if a test fails before viewer.Close.
                Dim viewer As Form = UiStart.DefaultForm("frmReportViewer")
                Dim local As Object = UiStart.Member(UiStart.Member(viewer, "ReportViewer1"), "LocalReport")
                Assert.Equal("ZALVALIX.Magic.UI.rptLookupData.rdlc", UiStart.Member(local, "ReportEmbeddedResource"))
                Dim source As Object = CType(UiStart.Member(local, "DataSources"), IEnumerable).Cast(Of Object)().Single()
                Assert.Equal("ZALVALIX_Magic_UI_LookupReportItem", UiStart.Member(source, "Name"))
                Dim items As List(Of LookupReportItem) = CType(UiStart.Member(source, "Value"), List(Of LookupReportItem))
                ' One item for each row of Table2, with Column1 and Column2 holding C01 and C02,
                ' for example "K1|One".
                Assert.Equal({"K1|One", "K2|Two"}, items.Select(Function(i) i.Column1 & "|" & i.Column2))
                Dim parameters As New Dictionary(Of String, String)
                For Each parameter As Object In CType(UiStart.Run(local, "GetParameters"), IEnumerable)
                    ' Each parameter keeps only its first value, or Nothing when it has none.
                    parameters(CStr(UiStart.Member(parameter, "Name"))) = CType(UiStart.Member(parameter, "Values"), IEnumerable).Cast(Of String)().FirstOrDefault()
                Next
                Assert.Equal("Table2", parameters("paraTableName"))
                ' The total is the row count as text, 2 for Table2's two rows.
                Assert.Equal("2", parameters("paraTotalRec"))
                Assert.Equal("Column01", parameters("paraCol1"))
                Assert.Equal("Column02", parameters("paraCol2"))
                ' A report slot with no column chosen gets an empty string, not Nothing.
                Assert.Equal("", parameters("paraCol3"))
                viewer.Close()

                ' The choice kept for next time is the current one, not the one last printed.
                reportColumns.SelectedItem = "Column02"
                ' Double-clicking Column02 in the report list removes it before closing, so the
                ' saved choice below shows the current list and not the printed one.
                UiStart.Run(report, "lbReportColumns_DoubleClick", Nothing, EventArgs.Empty)
                UiStart.Run(report, "btnClose_Click", Nothing, EventArgs.Empty)
            End Using
            Dim kept As String = File.ReadAllText(saved)
            Assert.Contains("<Table>Table2</Table>", kept)
            Assert.Contains("<Column1>Column01</Column1>", kept)
            Assert.DoesNotContain("Column02", kept)
        Finally
            If original IsNot Nothing Then File.WriteAllText(saved, original) Else File.Delete(saved)
        End Try
    End Sub

    <Fact>
    Public Sub AValueLongerThan255CharactersIsRefusedWhenTheUserDeclines()
        ImportTwoWorksheets()
        ' "No" declines the long value and "OK" answers the abort notice; nothing is written to
        ' Table3.
        Dim answered As List(Of String) = Import("Long", "B", "Table3", "No", "OK")
        Assert.Equal(2, answered.Count)
        Assert.Contains("exceeded the maximum length", answered(0))
        Assert.Equal("Abort the import process!", answered(1))
        Assert.Equal("0", Query("SELECT COUNT(*) FROM Table3"))

        ' From row 1 on, the long value is on the second row read: it is asked about too.
        answered = ImportFromRow("1", "Long", "B", "Table3", "No", "OK")
        ' With the header row read as data the same two messages come, and Table3 still stays
        ' empty.
        Assert.Equal(2, answered.Count)
        Assert.Contains("exceeded the maximum length", answered(0))
        Assert.Equal("0", Query("SELECT COUNT(*) FROM Table3"))
    End Sub

    <Fact>
    Public Sub AMissingFileOrDatabaseIsRefusedWithItsMessage()
        Using form As New frmExcel2DB
            ' Load is run by hand without showing the form, so only its setup runs before
            ' ReadWorksheetName is called.
            UiStart.Run(form, "frmExcel2DB_Load", Nothing, EventArgs.Empty)
            Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() form.ReadWorksheetName(Path.Combine(Path.GetTempPath(), "no-such-workbook.xlsx")))
            ' Either of the two resource messages is accepted for a missing workbook.
            Assert.Contains(ex.Message, {Messages.GetString("E00040010"), Messages.GetString("E00000006")})
            ' Guards against both keys being absent from the table, which would let an empty
            ' message match.
            Assert.False(String.IsNullOrEmpty(ex.Message))
        End Using

        ImportTwoWorksheets()
        Dim moved As String = frmExcel2DB.DatabasePath & ".away"
        ' Moving the database away makes EditData fail to open it; the Finally moves it back so
        ' later tests find it.
        File.Move(frmExcel2DB.DatabasePath, moved)
        Try
            Using view As New frmViewFromDB, box As New ModalAnswerer("OK")
                view.Show()
                Dim modify As Control = UiStart.Find(Of Control)(view, "UcModifyDBTable1")
                ' EditData is called directly with a table name, and the failure is expected as
                ' one box with the E00041001 text.
                UiStart.Run(modify, "EditData", "Table1")
                Assert.Equal({Messages.GetString("E00041001")}, box.Messages)
                view.Close()
            End Using
        Finally
            File.Move(moved, frmExcel2DB.DatabasePath)
        End Try
    End Sub

End Class
