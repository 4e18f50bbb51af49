Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.Magic.UI

''' <summary>
''' Template menu: master templates (non-fixed and fixed width), common transaction
''' templates (Text, Unstructure Text, Excel) and SWIFT templates, each driven through the form
''' the menu handler opens. Modal windows (MessageBox, ErrorWindow) are answered by a WinForms
''' timer that ticks inside their modal loop.
''' </summary>
<Collection("WinForms")>
Public Class TemplateScreenTests
    Implements IDisposable

#Region "Helpers"

    ''' <summary>A designer component (BindingSource ...) or other member the screen keeps to itself.</summary>
    Private Shared Function Member(Of T)(ByVal target As Object, ByVal name As String) As T
        ' Each level of the hierarchy is searched with DeclaredOnly because a private member
        ' declared on a base class is not returned when the search starts at a derived type. At
        ' each level a property is tried before a field, and the first match is cast to T.
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim tp As Type = target.GetType()
        ' The walk goes from the runtime type up to Object. A screen whose grid is declared on a
        ' designer base class is still found by name.
        While tp IsNot Nothing
            Dim p As PropertyInfo = tp.GetProperty(name, flags Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(target, Nothing), T)
            Dim f As FieldInfo = tp.GetField(name, flags Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(target), T)
            tp = tp.BaseType
        End While
        ' The exception names the runtime type rather than the level where the walk stopped, so
        ' the message points at the screen the test handed in.
        Throw New MissingMemberException(target.GetType().Name, name)
    End Function

    Private Shared Sub Click(ByVal parent As Control, ByVal button As String)
        ' Find is given the button's name, and the same name is reused in the failure message
        ' below.
        Dim b As Button = Find(Of Button)(parent, button)
        ' A disabled button ignores PerformClick, so without this assert the test would go on as
        ' if the click had happened.
        Assert.True(b.Enabled, button & " is disabled")
        b.PerformClick()
        ' DoEvents lets the messages the click queued run before the caller checks the screen,
        ' such as posted calls and visibility or focus changes.
        Application.DoEvents()
    End Sub

    ''' <summary>Types into a bound box and leaves it, so its binding writes the value.</summary>
    Private Shared Sub Type(ByVal box As Control, ByVal text As String)
        ' Setting Text in code does not make the control validate, so a binding that writes on
        ' validation would keep the old value unless it is pushed by hand.
        box.Text = text
        ' Every binding on the box is written, so a box bound to more than one property sends all
        ' of them to the data source.
        For Each b As Binding In box.DataBindings
            b.WriteValue()
        Next
    End Sub

    ''' <summary>
    ''' The test reaches MasterTemplateModule by its full name through this assembly, and does not
    ''' refer to the module directly.
    ''' </summary>
    Private Shared ReadOnly UiAssembly As Assembly = GetType(frmMasterTemplateNonFixedBase).Assembly

    ''' <summary>
    ''' The folder tree standing in for C:\ZALVALIX\... The layout is the one ConvertTests uses, so
    ''' whichever test class reaches the modules first, both see the same folders.
    ''' </summary>
    Private Shared ReadOnly Root As String = InitRoot()

    Private Shared Function InitRoot() As String
        ' The process id in the folder name keeps two test runs in separate processes apart. Two
        ' test classes in one process build the same path.
        Dim r As String = Path.Combine(Path.GetTempPath(), "uiconvert-tests-" & Process.GetCurrentProcess().Id)
        ' Each key is the name of a setting and each value is a folder relative to the root. For
        ' example, SwiftDraftFolder becomes <root>\SWIFT\Draft.
        Dim folders As New Dictionary(Of String, String) From {
            {"MasterTemplateViewFolder", "master"}, {"MasterTemplateViewDraftFolder", Path.Combine("master", "draft")},
            {"CommonTemplateTextFolder", "common"}, {"CommonTemplateTextDraftFolder", Path.Combine("common", "draft")},
            {"CommonTemplateExcelFolder", "common excel"}, {"CommonTemplateExcelDraftFolder", Path.Combine("common excel", "draft")},
            {"SwiftFolder", "SWIFT"}, {"SwiftDraftFolder", Path.Combine("SWIFT", "Draft")},
            {"ConvertCommonFolder", "Converted Common"}, {"ConvertSWIFTFolder", "Converted SWIFT"},
            {"DefinitionFileFolder", "Definition"}, {"SampleSourceFolder", "Sample source"}}
        ' Each folder is created before its setting is passed on, so any code that reads the
        ' setting finds the folder already there.
        For Each kv In folders
            ' CreateDirectory also creates the missing parent folders and does nothing for a
            ' folder that exists, so draft folders can be listed in any order.
            Directory.CreateDirectory(Path.Combine(r, kv.Value))
            SetSetting(kv.Key, Path.Combine(r, kv.Value))
        Next
        ' Only the Intermediary folder is created. MDTOutput.txt is left for whatever writes it.
        Directory.CreateDirectory(Path.Combine(r, "Intermediary"))
        SetSetting("IntermediateFile", Path.Combine(r, "Intermediary", "MDTOutput.txt"))
        Return r
    End Function

    ''' <summary>
    ''' Before each test: the modules that read the settings and what frmMain's InitAppSettings hands
    ''' to the template code after the licence check point at the test folders again, as other test
    ''' classes point the shared master template folder elsewhere.
    ''' </summary>
    Public Sub New()
        ' The master folders carry a trailing separator, unlike the common template folders set
        ' below. The module fields and MasterTemplateSharedFunction are handed the same strings.
        Dim master As String = Path.Combine(Root, "master") & Path.DirectorySeparatorChar
        Dim draft As String = Path.Combine(Root, "master", "draft") & Path.DirectorySeparatorChar
        ' GetType with a full name returns Nothing when no such type exists in the UI assembly,
        ' and GetField would then fail on Nothing.
        Dim masterModule As Type = UiAssembly.GetType("ZALVALIX.Magic.UI.MasterTemplateModule")
        ' A static field is set with Nothing as the target object.
        masterModule.GetField("MasterTemplateViewFolder").SetValue(Nothing, master)
        masterModule.GetField("MasterTemplateViewDraftFolder").SetValue(Nothing, draft)
        CommonTemplateModule.CommonTemplateTextFolder = Path.Combine(Root, "common")
        CommonTemplateModule.CommonTemplateTextDraftFolder = Path.Combine(Root, "common", "draft")
        CommonTemplateModule.CommonTemplateExcelFolder = Path.Combine(Root, "common excel")
        CommonTemplateModule.CommonTemplateExcelDraftFolder = Path.Combine(Root, "common excel", "draft")
        CommonTemplateModule.SwiftFolder = Path.Combine(Root, "SWIFT")
        CommonTemplateModule.SwiftDraftFolder = Path.Combine(Root, "SWIFT", "Draft")
        ' The file extension is copied from HelperModule, so files that MasterFile builds carry
        ' the same extension the screens look for.
        MasterTemplateSharedFunction._masterTemplateFileExtension = HelperModule.GetMasterTemplateFileExtension
        MasterTemplateSharedFunction._masterTemplateViewDraftFolder = draft
        MasterTemplateSharedFunction._masterTemplateViewFolder = master
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test, so the default forms a test opened are disposed
        ' before the next test builds its own.
        UiStart.DisposeDefaultForms()
    End Sub

    Private Shared ReadOnly Property MasterFolder As String
        Get
            ' This is built from Root on each read, so it always agrees with the folder InitRoot
            ' created.
            Return Path.Combine(Root, "master")
        End Get
    End Property

    Private Shared ReadOnly Property MasterDraftFolder As String
        Get
            Return Path.Combine(Root, "master", "draft")
        End Get
    End Property

    Private Shared Function MasterFile(ByVal folder As String, ByVal name As String) As String
        ' name "M1a2b3c" becomes "<folder>\M1a2b3c" followed by the master template extension from
        ' HelperModule.
        Return Path.Combine(folder, name & HelperModule.GetMasterTemplateFileExtension)
    End Function

    Private Shared Function Unique(ByVal name As String) As String
        ' Format "N" gives 32 hex digits with no hyphens, and the first six are kept. Unique("SW")
        ' might give "SW4f09ac", so files left in the shared root by earlier tests do not collide.
        Return name & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    Private Shared Function OpenForm(Of T As {Form, New})() As T
        ' The New constraint lets the generic method build the form itself. The Form constraint
        ' gives it Show.
        Dim frm As New T
        frm.Show()
        ' DoEvents after Show lets Load and the first layout run, so the view controls and their
        ' grids are filled before the test looks at them.
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>Selects the grid row whose first cell holds the name.</summary>
    Private Shared Sub SelectRow(ByVal grid As DataGridView, ByVal name As String)
        ' The selection is cleared first, so a button that acts on selected rows sees only the row
        ' chosen here.
        grid.ClearSelection()
        For Each row As DataGridViewRow In grid.Rows
            ' name.Equals is called on the expected string, so a cell whose value is Nothing
            ' simply does not match.
            If name.Equals(CStr(row.Cells(0).Value)) Then
                row.Selected = True
                ' CurrentCell is set as well as Selected, because handlers may read CurrentRow
                ' rather than SelectedRows.
                grid.CurrentCell = row.Cells(0)
                Return
            End If
        Next
        ' The failure message shows the grid's row count, the bound list's count and each row's
        ' first cell, so a name that is not yet listed, or a list the grid has not caught up with,
        ' shows up in the output.
        Throw New Xunit.Sdk.XunitException("no row " & name & " rows=" & grid.Rows.Count & " bound=" & CType(grid.DataSource, BindingSource).Count & " cells=" & String.Join(",", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value))))
    End Sub

    ''' <summary>The common template names a view grid lists, read through the list it is bound to.</summary>
    Private Shared Function ListedTemplates(ByVal grid As DataGridView, Optional ByVal nameProperty As String = "CommonTemplate") As List(Of String)
        ' The names are read from the bound list's objects rather than from grid cells, so the
        ' result does not depend on which columns the grid shows.
        Dim bs As BindingSource = CType(grid.DataSource, BindingSource)
        ' CallByName reads the named property late bound. The SWIFT view binds objects whose name
        ' is in SwiftTemplate, so the SWIFT test passes that name in place of the default
        ' CommonTemplate.
        Return bs.List.Cast(Of Object).Select(Function(o) CStr(CallByName(o, nameProperty, CallType.Get))).ToList()
    End Function

    Private Shared Sub ShowTab(ByVal view As Control, ByVal index As Integer)
        ' In the master template views, tab 0 is the saved list and tab 1 is the draft list, as
        ' the round trip uses them.
        Find(Of TabControl)(view, "TabControl1").SelectedIndex = index
        Application.DoEvents()
    End Sub

    ''' <summary>The template names the grid lists, read through the list it is bound to.</summary>
    Private Shared Function ListedNames(ByVal grid As DataGridView) As List(Of String)
        Dim bs As BindingSource = CType(grid.DataSource, BindingSource)
        ' This is the same late-bound read as ListedTemplates, with the property fixed to
        ' TemplateName.
        Return bs.List.Cast(Of Object).Select(Function(o) CStr(CallByName(o, "TemplateName", CallType.Get))).ToList()
    End Function


    ''' <summary>A finished, enabled non-fixed master template saved as the master screen saves it.</summary>
    Private Shared Function MakeMasterTemplate(ByVal outputFormat As String, ParamArray fields As String()) As String
        ' "M" plus six hex digits gives every call its own template file in the shared master
        ' folder.
        Dim name As String = Unique("M")
        Dim objE As New MasterTemplateNonFixed
        objE.TemplateName = name
        objE.Description = "Master"
        objE.CustomerOutputExtension = "txt"
        objE.OutputFormat = outputFormat
        ' TemplateStatus True marks the template finished and enabled, which the summary above
        ' gives as the condition for it being offered.
        objE.TemplateStatus = True
        ' Each field is Text, 35 characters long, with Detail "Yes". Only the field named
        ' "Currency" also gets a default value.
        For Each f As String In fields
            Dim row As New MasterTemplateNonFixedDetail
            row.FieldName = f
            row.DataType = "Text"
            row.DataLength = 35
            row.Detail = "Yes"
            ' The formats read the currencies and their decimals from the Currency default.
            If f = "Currency" Then row.DefaultValue = "USD-2,SGD-2"
            objE.MasterTemplateNonFixedDetailCollection.Add(row)
        Next
        ' ApplyEdit comes before the save, so the values set above are the ones written.
        objE.ApplyEdit()
        ' The file goes into the final master folder rather than the draft folder, because the
        ' common and SWIFT editors take their output template from there.
        objE.SaveToFile2(MasterFile(MasterFolder, name), "")
        Return name
    End Function

    ''' <summary>Picks the master template in the editor's output template combo.</summary>
    Private Shared Sub ChooseMaster(ByVal detail As Control, ByVal combo As String, ByVal master As String)
        Dim cbo As ComboBox = Find(Of ComboBox)(detail, combo)
        ' Items are cast to MasterTemplateList. The names are listed in item order, so an index
        ' into names is also an index into the combo's items.
        Dim names = cbo.Items.Cast(Of MasterTemplateList).Select(Function(m) m.TemplateName).ToList()
        ' Asserting the name is listed first gives a readable failure instead of SelectedIndex -1.
        Assert.Contains(master, names)
        cbo.SelectedIndex = names.IndexOf(master)
        ' The combo's bindings are written by hand, as for text boxes, so the model gets the
        ' choice without the combo losing focus.
        For Each b As Binding In cbo.DataBindings
            b.WriteValue()
        Next
        Application.DoEvents()
        ' The combo is bound through a BindingSource. Its Current must follow the selection, or
        ' the screen would go on with another master template.
        Dim bs As BindingSource = CType(cbo.DataSource, BindingSource)
        Assert.Equal(master, CType(bs.Current, MasterTemplateList).TemplateName)
    End Sub

    ''' <summary>Picks an entry of a combo as the user does, and leaves it.</summary>
    Private Shared Sub Pick(ByVal screen As Control, ByVal combo As String, ByVal value As String)
        Dim cbo As ComboBox = Find(Of ComboBox)(screen, combo)
        ' FindStringExact returns -1 when no item matches, and SelectedIndex -1 clears the combo.
        ' The assert on the next line therefore reports the missing value and the combo's name.
        cbo.SelectedIndex = cbo.FindStringExact(value)
        Assert.True(cbo.SelectedIndex >= 0, combo & " has no " & value)
        ' The bindings are written only after the check, so a value the combo does not have never
        ' reaches the model.
        For Each b As Binding In cbo.DataBindings
            b.WriteValue()
        Next
    End Sub

    ''' <summary>Drops a file on a box, as the user drags it from the file manager.</summary>
    Private Shared Sub DropFile(ByVal screen As Control, ByVal handler As String, ByVal box As Control, ByVal file As String)
        ' A FileDrop holds an array of paths, which here has one element, as when a single file is
        ' dragged from the file manager.
        Dim data As New DataObject(DataFormats.FileDrop, New String() {file})
        ' The handler is invoked by name with the box as sender, because the screen keeps the
        ' method non-public. The event args carry Copy as both the allowed and the chosen effect.
        screen.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(screen, New Object() {box, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
        Application.DoEvents()
    End Sub

#End Region

#Region "Master templates"

    ''' <summary>
    ''' Types one field into the grid's new row cell by cell, as the user does; the values are
    ''' pairs of column (DataPropertyName) and text, a combo cell taking its item.
    ''' </summary>
    Private Shared Sub TypeField(ByVal grid As DataGridView, ParamArray cells As String())
        ' The grid gets focus first, as a user's typing would give it, before cells are put into
        ' edit mode.
        grid.Focus()
        ' The new row's index is read once. After the first cell is committed, that row becomes a
        ' real row and a fresh new row appears below it, so the index still points at the field
        ' being typed.
        Dim row As Integer = grid.NewRowIndex
        ' cells holds pairs, so i steps by 2. For example,
        ' "FieldName","Amount","DataType","Number" makes two edits, column FieldName with "Amount"
        ' and column DataType with "Number".
        For i As Integer = 0 To cells.Length - 1 Step 2
            Dim name As String = cells(i)
            ' The column is found by DataPropertyName rather than display position or name. First
            ' throws when no column is bound to that property.
            grid.CurrentCell = grid(grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = name).Index, row)
            grid.BeginEdit(True)
            ' A combo cell cannot take free text, so its item is chosen with FindStringExact. An
            ' unknown item leaves the index at -1.
            If TypeOf grid.EditingControl Is ComboBox Then
                Dim combo As ComboBox = CType(grid.EditingControl, ComboBox)
                combo.SelectedIndex = combo.FindStringExact(cells(i + 1))
            Else
                grid.EditingControl.Text = cells(i + 1)
            End If
            ' EndEdit returns False when the grid refuses the value, and the column name becomes
            ' the failure message.
            Assert.True(grid.EndEdit(), name)
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>The field names the grid shows, in its order.</summary>
    Private Shared Function GridFields(ByVal grid As DataGridView) As String
        ' The column is found by its bound property, so the result follows the FieldName column
        ' wherever it sits.
        Dim col As Integer = grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "FieldName").Index
        ' The new row is left out. Two fields typed in order give "Amount,Beneficiary Name", and a
        ' nameless field adds an empty item, such as "Amount,Beneficiary Name,".
        Return String.Join(",", grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Index <> grid.NewRowIndex).Select(Function(r) CStr(r.Cells(col).Value)))
    End Function

    ''' <summary>Fills the header of a new master template and types two fields into its grid.</summary>
    Private Shared Sub FillMaster(ByVal detail As Control, ByVal kind As String, ByVal name As String, ByVal outputFormat As String)
        Type(Find(Of TextBox)(detail, "TemplateNameTextBox"), name)
        Type(Find(Of TextBox)(detail, "DescriptionTextBox"), "Payroll")
        Type(Find(Of TextBox)(detail, "CustomerOutputExtensionTextBox"), "txt")
        Pick(detail, "OutputFormatCombo", outputFormat)
        ' kind is "NonFixed" or "Fixed". It completes the grid's name, for example
        ' MasterTemplateFixedDetailCollectionDataGridView.
        Dim grid = Find(Of DataGridView)(detail, "MasterTemplate" & kind & "DetailCollectionDataGridView")
        ' Two fields are typed in this order. Down, Up and the X button in the round trip are
        ' checked against this order.
        TypeField(grid, "FieldName", "Amount", "DataType", "Number", "DataLength", "10", "Detail", "Yes")
        TypeField(grid, "FieldName", "Beneficiary Name", "DataType", "Text", "DataLength", "35", "Detail", "Yes")
        Assert.Equal("Amount,Beneficiary Name", GridFields(grid))
    End Sub

    ''' <summary>
    ''' A master template editor as the user goes through it: fields typed into the grid, saved as
    ''' draft, edited (down, up, a field without a name refused and deleted), saved, viewed and
    ''' duplicated, each screen showing the fields.
    ''' </summary>
    Private Shared Sub MasterTemplateRoundTrip(ByVal frm As Form, ByVal kind As String, ByVal viewGridName As String, ByVal draftGridName As String, ByVal outputFormat As String)
        Dim name As String = Unique(kind)
        ' Each modal text is passed to the function. A prompt containing "remove field name" gets
        ' "Yes", so the X button really deletes, and every other window gets "OK".
        Using answers As New ModalAnswerer(Function(t) If(t.Contains("remove field name"), "Yes", "OK"))
            Try
                Dim view As Control = Find(Of Control)(frm, "ucMT" & kind & "View1")
                Dim detail As Control = Find(Of Control)(frm, "ucMT" & kind & "Detail1")
                Dim grid = Find(Of DataGridView)(detail, "MasterTemplate" & kind & "DetailCollectionDataGridView")
                ' The list grids are private to the view, so they are reached through Member.
                ' Their names differ between the fixed and non-fixed views, which is why the
                ' caller passes them in.
                Dim viewGrid = Member(Of DataGridView)(view, viewGridName)
                Dim draftGrid = Member(Of DataGridView)(view, draftGridName)

                Click(view, "btnAdd")
                FillMaster(detail, kind, name, outputFormat)
                Click(detail, "btnDraft")
                ' SawText is given the expected text. Seen, joined with " / ", becomes the failure
                ' message, so every window the run answered is shown.
                Assert.True(answers.SawText("saved successfully"), String.Join(" / ", answers.Seen))
                ' Save as draft writes into the draft folder only. Save, further on, moves the
                ' file to the master folder.
                Assert.True(File.Exists(MasterFile(MasterDraftFolder, name)))

                ' Edit the draft: its fields are back; down and up move them.
                ShowTab(view, 1)
                ' The draft tab has to be shown before its grid is used, because the draft grid
                ' sits on tab 1.
                SelectRow(draftGrid, name)
                Click(view, "btnEditDraft")
                Assert.Equal("Amount,Beneficiary Name", GridFields(grid))
                grid.Focus()
                ' Column 2 of row 0 makes Amount the current field, so Down moves it below
                ' Beneficiary Name and Up brings it back.
                grid.CurrentCell = grid(2, 0)
                ' Focus moves to the button before the click, as the user's mouse would move it,
                ' so the grid leaves its current cell before Down runs.
                Find(Of Button)(detail, "btnDown").Focus()
                Click(detail, "btnDown")
                Assert.Equal("Beneficiary Name,Amount", GridFields(grid))
                Find(Of Button)(detail, "btnUp").Focus()
                Click(detail, "btnUp")
                Assert.Equal("Amount,Beneficiary Name", GridFields(grid))

                ' A field without a name is refused with its message; its X button deletes it.
                TypeField(grid, "DataType", "Text", "DataLength", "5", "Detail", "Yes")
                Click(detail, "btnSave")
                ' The expected text is built from the Common assembly's resources, so the assert
                ' follows the message text wherever it is kept. E00000050 is formatted with the
                ' column name "Field Name".
                Dim msgs As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
                Assert.True(answers.SawText(String.Format(msgs.GetString("E00000050"), "Field Name")), String.Join(" / ", answers.Seen))
                ' The refused save must not have written the final file. The draft file from
                ' earlier still exists.
                Assert.False(File.Exists(MasterFile(MasterFolder, name)))
                grid.CurrentCell = grid(0, 2)
                ' OnCellContentClick is protected, so it is invoked through reflection to raise
                ' CellContentClick for column 0, the X button, on row 2, the nameless field.
                grid.GetType().GetMethod("OnCellContentClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, New Object() {New DataGridViewCellEventArgs(0, 2)})
                ' Deleting a row asks first. The answerer's "Yes" to "remove field name" is what
                ' lets the row go.
                Assert.True(answers.SawText("remove field name"))
                Assert.Equal("Amount,Beneficiary Name", GridFields(grid))

                Click(detail, "btnSave")
                ' Once the nameless field is gone the save goes through. The file is now in the
                ' master folder and gone from the draft folder, so Save moves a draft rather than
                ' copying it.
                Assert.True(File.Exists(MasterFile(MasterFolder, name)))
                Assert.False(File.Exists(MasterFile(MasterDraftFolder, name)))

                ' View shows the saved fields read only; Duplicate shows them and saves the copy.
                ShowTab(view, 0)
                SelectRow(viewGrid, name)
                Click(view, "btnView")
                ' View must load the saved file and show both fields in their saved order.
                Assert.Equal("Amount,Beneficiary Name", GridFields(grid))
                ' A read-only grid and a disabled Save are what make View different from Edit.
                Assert.True(grid.ReadOnly)
                Assert.False(Find(Of Button)(detail, "btnSave").Enabled)
                Click(detail, "btnCancel")
                SelectRow(viewGrid, name)
                Click(view, "btnDuplicate")
                ' Duplicate appends " Copy" to the selected name, and Save writes the copy under
                ' that name.
                Assert.Equal(name & " Copy", Find(Of TextBox)(detail, "TemplateNameTextBox").Text)
                Assert.Equal("Amount,Beneficiary Name", GridFields(grid))
                Click(detail, "btnSave")
                ' The copy must be listed, and loadable by View, under its new name.
                SelectRow(viewGrid, name & " Copy")
                Click(view, "btnView")
                Assert.Equal("Amount,Beneficiary Name", GridFields(grid))

                ' A file that no longer loads is reported, and the list is shown again.
                Click(detail, "btnCancel")
                ' The copy is overwritten with text that is not a template, so loading it on Edit
                ' fails.
                File.WriteAllText(MasterFile(MasterFolder, name & " Copy"), "broken")
                SelectRow(viewGrid, name & " Copy")
                Click(view, "btnEdit")
                ' The broken file is removed at once, so the list never shows a template that
                ' cannot be opened again.
                File.Delete(MasterFile(MasterFolder, name & " Copy"))
                ' After the load error is answered "OK", the list has to be visible again, which
                ' is what the summary calls being shown again.
                Assert.True(view.Visible, String.Join(" / ", answers.Seen))
            Finally
                ' The form is disposed in Finally, so a failed assert does not leave it open for
                ' the next test. The Using then disposes the answerer.
                frm.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NonFixedMasterTemplate_FieldsTypedIntoTheGrid_DraftEditSaveViewDuplicate()
        ' The non-fixed view names its grids ...ListCollection..., and its master templates use
        ' output format CWS.
        MasterTemplateRoundTrip(OpenForm(Of frmMasterTemplateNonFixedBase)(), "NonFixed", "MasterTemplateListCollectionDataGridView", "MasterTemplateListCollectionDraftDataGridView", "CWS")
    End Sub

    <Fact>
    Public Sub FixedMasterTemplate_FieldsTypedIntoTheGrid_DraftEditSaveViewDuplicate()
        ' The fixed view's grids have other names, and its templates use output format EPS.
        MasterTemplateRoundTrip(OpenForm(Of frmMasterTemplateFixedBase)(), "Fixed", "MasterTemplateListDataGridView", "MasterTemplateFixedDraftDataGridView", "EPS")
    End Sub

    <Fact>
    Public Sub NonFixedMasterTemplate_EmptyTakenOrInvalidNameIsRefused()
        Dim name As String = Unique("NFT")
        ' Every window is answered "No". Error messages still close, and any question asked is
        ' turned down.
        Using answers As New ModalAnswerer(Function(t) "No")
            Dim frm = OpenForm(Of frmMasterTemplateNonFixedBase)()
            Try
                Dim view As Control = Find(Of Control)(frm, "ucMTNonFixedView1")
                Dim detail As Control = Find(Of Control)(frm, "ucMTNonFixedDetail1")
                Click(view, "btnAdd")
                ' An empty name with everything else filled makes the name the only thing that can
                ' be refused.
                FillMaster(detail, "NonFixed", "", "CWS")
                Click(detail, "btnDraft")
                Assert.True(answers.SawText("Please fill in Template Name field."))
                Assert.True(detail.Visible)
                ' MasterFile with "" would be a file named only by the extension. Its absence
                ' shows nothing was written for the empty name.
                Assert.False(File.Exists(MasterFile(MasterDraftFolder, "")))

                ' A name already on disk is refused too.
                File.WriteAllText(MasterFile(MasterDraftFolder, name), "")
                Type(Find(Of TextBox)(detail, "TemplateNameTextBox"), name)
                Click(detail, "btnSave")
                ' The check is made on Save to the final folder against a file in the draft
                ' folder, so a name is taken in either folder.
                Assert.True(answers.SawText("Template Name already exists"))
                ' The file is removed so the name can be reused.
                File.Delete(MasterFile(MasterDraftFolder, name))

                ' So is a name with a character a file name cannot take.
                Type(Find(Of TextBox)(detail, "TemplateNameTextBox"), "Pay/roll")
                Click(detail, "btnDraft")
                Dim msgs As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
                ' E01000010 is formatted with "Template Name", which gives the exact text the
                ' refusal should show.
                Assert.True(answers.SawText(String.Format(msgs.GetString("E01000010"), "Template Name")), String.Join(" / ", answers.Seen))
                ' No file starting with "Pay" may be in the draft folder.
                Assert.Empty(Directory.GetFiles(MasterDraftFolder, "Pay*"))
                Click(detail, "btnCancel")
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FixedMasterTemplate_NewWithNoOutputFormat_ClosesOnNo()
        Using answers As New ModalAnswerer(Function(t) "No")
            Dim frm = OpenForm(Of frmMasterTemplateFixedBase)()
            Try
                Click(Find(Of Control)(frm, "ucMTFixedView1"), "btnAdd")
                ' A name is typed but no output format is picked, so the template is unfinished
                ' when the form is closed.
                Type(Find(Of TextBox)(frm, "TemplateNameTextBox"), Unique("FX"))
                frm.Close()
                ' DoEvents lets the closing handlers run, including the "Do you want to save"
                ' question.
                Application.DoEvents()
                Assert.True(answers.SawText("Do you want to save"), String.Join(" / ", answers.Seen))
                ' "No" to saving lets the close go ahead, so the form is hidden.
                Assert.False(frm.Visible)
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

#End Region

#Region "SWIFT templates"

    ''' <summary>
    ''' Drags a source field onto a bank field in the Map tab of a Text or SWIFT editor: the source
    ''' grid's MouseDown starts the drag with the row under the mouse, and the drop lands on the
    ''' bank field's row.
    ''' </summary>
    Private Shared Sub DragToBank(ByVal detail As Control, ByVal sourceField As String, ByVal bankField As String)
        ' Tab 1 is Map. Its grids have to be shown before their row rectangles mean anything.
        Find(Of TabControl)(detail, "tabDetail").SelectedIndex = 1
        Application.DoEvents()
        Dim source As DataGridView = Find(Of DataGridView)(detail, "dgvSource")
        Dim bank As DataGridView = Find(Of DataGridView)(detail, "dgvBank")
        ' Source rows are matched on cell 1. Equals on the string compares it with the cell's
        ' boxed value, so only a string cell with that exact text matches.
        Dim from As DataGridViewRow = source.Rows.Cast(Of DataGridViewRow).First(Function(r) sourceField.Equals(r.Cells(1).Value))
        ' Bank field cells carry a prefix ending in "]", as in "[O][D]Amount", so matching the end
        ' of the text finds the field whatever its prefix.
        Dim onto As DataGridViewRow = bank.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value).EndsWith("]" & bankField))
        Dim pressed As Drawing.Rectangle = source.GetRowDisplayRectangle(from.Index, False)
        ' The drag data is a string of the form "SourceFields;<row>". The row comes from a hit
        ' test 5 pixels inside the source row, as MouseDown would take it under the mouse.
        Dim data As New DataObject(String.Format("SourceFields;{0}", source.HitTest(pressed.X + 5, pressed.Y + 5).RowIndex))
        Dim target As Drawing.Rectangle = bank.GetRowDisplayRectangle(onto.Index, False)
        ' DragEventArgs carries screen coordinates, so the point inside the bank row is converted
        ' before the drop.
        Dim drop As Drawing.Point = bank.PointToScreen(New Drawing.Point(target.X + 5, target.Y + 5))
        ' OnDragDrop is protected on Control, and invoking it makes the bank grid raise DragDrop
        ' as a real drop would.
        Dim raise As MethodInfo = GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic)
        raise.Invoke(bank, New Object() {New DragEventArgs(data, 0, drop.X, drop.Y, DragDropEffects.Copy, DragDropEffects.Copy)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Types the source and bank value of a bank field into its row of the Translation grid, or into
    ''' the new row, where the bank field is picked first.
    ''' </summary>
    Private Shared Sub TypeTranslation(ByVal detail As Control, ByVal bankField As String, ByVal sourceValue As String, ByVal bankValue As String, Optional ByVal newRow As Boolean = False)
        ' Tab 2 is Translation.
        Find(Of TabControl)(detail, "tabDetail").SelectedIndex = 2
        Application.DoEvents()
        Dim grid As DataGridView = Find(Of DataGridView)(detail, "dgvTranslator")
        ' In an existing row the bank field is already in cell 1, so the row is found by it. A new
        ' row is the grid's new row.
        Dim row As Integer = If(newRow, grid.NewRowIndex, grid.Rows.Cast(Of DataGridViewRow).First(Function(r) bankField.Equals(r.Cells(1).Value)).Index)
        ' Tuples pair a column with its text: column 1 bank field, column 2 source value, column 3
        ' bank value. For an existing row Skip(1) drops the bank field, so only columns 2 and 3
        ' are typed.
        For Each typed As Tuple(Of Integer, String) In {Tuple.Create(1, bankField), Tuple.Create(2, sourceValue), Tuple.Create(3, bankValue)}.Skip(If(newRow, 0, 1))
            grid.CurrentCell = grid(typed.Item1, row)
            grid.BeginEdit(True)
            ' The editing control's text is set directly, for text and combo cells alike, and
            ' EndEdit's result is not checked.
            grid.EditingControl.Text = typed.Item2
            grid.EndEdit()
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>What Edit or View shows: each bank field with its mapped fields, then each translation.</summary>
    Private Shared Function ShownMapping(ByVal detail As Control) As String
        ' The lambda joins the chosen cells of each row with spaces and the rows with " / ",
        ' leaving out the new row. FormattedValue is used, so the text is what the grid displays.
        Dim rows = Function(grid As String, cells As Integer()) String.Join(" / ", Find(Of DataGridView)(detail, grid).Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join(" ", cells.Select(Function(i) CStr(r.Cells(i).FormattedValue)))))
        ' For example "[O][D]Amount 32A-3 | Currency USD USD-2". Two empty grids give " | ", which
        ' NewAfterView expects.
        Return rows("dgvBank", {0, 1}) & " | " & rows("dgvTranslator", {1, 2, 3})
    End Function

    ''' <summary>
    ''' Cancel from View asks nothing and shows the list; New in the same open screen then shows an
    ''' empty editor.
    ''' </summary>
    Private Shared Sub NewAfterView(ByVal view As Control, ByVal detail As Control, ByVal answers As ModalAnswerer)
        ' The count before Cancel is kept, so the checks that follow see only windows that appear
        ' from here on.
        Dim asked As Integer = answers.Seen.Count
        Click(detail, "btnCancel")
        ' The failure message lists only windows shown after Cancel.
        Assert.True(view.Visible, String.Join(" / ", answers.Seen.Skip(asked)))
        Click(view, "btnNew")
        ' An unchanged count means neither Cancel from View nor the New after it showed any
        ' window.
        Assert.Equal(asked, answers.Seen.Count)
        ' New must clear both the mapping and the translations left by the template just viewed.
        Assert.Equal(" | ", ShownMapping(detail))
        ' The filter grid has to be empty apart from its new row.
        Assert.Equal(0, Find(Of DataGridView)(detail, "dgvFilterSettings").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
    End Sub

    ''' <summary>Duplicate shows the name with " Copy"; Save writes the copy beside the original.</summary>
    Private Shared Sub DuplicateAndSave(ByVal view As Control, ByVal detail As Control, ByVal viewGrid As DataGridView, ByVal name As String, ByVal nameBox As String, ByVal folder As String, ByVal answers As ModalAnswerer)
        SelectRow(viewGrid, name)
        Click(view, "btnDuplicate")
        ' The name box shows the original name plus " Copy" before anything is saved.
        Assert.Equal(name & " Copy", Find(Of TextBox)(detail, nameBox).Text)
        Click(detail, "btnSave")
        ' The copy goes into the same folder as the original, with the common template extension.
        Assert.True(File.Exists(Path.Combine(folder, name & " Copy" & HelperModule.GetCommonTemplateFileExtension)), String.Join(" / ", answers.Seen))
    End Sub

    <Fact>
    Public Sub SwiftTemplate_FromSampleMtFile_MapsTranslatesSavesEditsAndViews()
        ' The master has three fields, one of them Currency, so the editor starts with a Currency
        ' translation row.
        Dim master As String = MakeMasterTemplate("CWS", "Transaction Reference", "Amount", "Currency")
        Dim mt As String = Path.Combine(Root, Unique("sample") & ".txt")
        ' The sample is an MT message, one tag to a line. The :59: tag runs over two lines and "-"
        ' ends it.
        File.WriteAllLines(mt, {":20:REF0001", ":32A:091231USD1000,00", ":50:ORDERING CUSTOMER", ":59:/123456789", "BENEFICIARY NAME", ":71A:OUR", "-"})
        Dim name As String = Unique("SW")
        ' Every question is answered "Yes", so saves and confirmations go ahead.
        Using answers As New ModalAnswerer(Function(t) "Yes")
            Dim frm = OpenForm(Of frmSwiftTemplate)()
            Try
                Dim view As Control = Find(Of Control)(frm, "UcSwiftView1")
                Dim detail As Control = Find(Of Control)(frm, "UcSwiftTemplate1")
                Click(view, "btnNew")
                Assert.True(detail.Visible)
                ' Without a name (or a master template) nothing is saved.
                Click(detail, "btnSaveAsDraft")
                Dim msgs As New System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)
                ' The message is taken from resource E10000036 and compared with what the screen
                ' showed.
                Assert.True(answers.SawText(msgs.GetString("E10000036")), String.Join(" / ", answers.Seen))
                Assert.True(detail.Visible)
                Type(Find(Of TextBox)(detail, "txtSwiftTemplateName"), name)
                ChooseMaster(detail, "cboOutputTemplate", master)
                Dim sourceBox As TextBox = Find(Of TextBox)(detail, "txtSourceFileName")
                ' The source file is given by a drop on its box, as the user does, and not by
                ' typing.
                DropFile(detail, "txtSourceFileName_DragDrop", sourceBox, mt)
                ' The editor's model is private to the control. Its source and bank field lists
                ' are checked after Separate.
                Dim model As SwiftTemplate = Member(Of SwiftTemplate)(detail, "_dataModel")
                Assert.Equal(mt, sourceBox.Text)
                Pick(detail, "cboDecimalSep", ".")
                Pick(detail, "cboDateType", "YYMMDD")

                ' Separate splits the sample into source fields. Their count is only asserted to
                ' be above zero.
                Click(detail, "btnSeparate")
                Assert.True(model.MapSourceFields.Count > 0, String.Join(" / ", answers.Seen))
                ' One bank field is made for each of the master template's three fields.
                Assert.Equal(3, model.MapBankFields.Count)

                ' Source fields are named by tag and part, as the screen separates them, such as
                ' 20-1 and 32A-3.
                DragToBank(detail, "20-1", "Transaction Reference")
                DragToBank(detail, "32A-3", "Amount")
                DragToBank(detail, "32A-2", "Currency")
                ' The Currency row comes from the master template's default, so its existing row
                ' is filled and no new row is added.
                TypeTranslation(detail, "Currency", "USD", "USD-2")
                Dim shown As String = ShownMapping(detail)
                ' The whole screen is checked as one string, so any bank field mapped wrongly or
                ' any extra translation row fails here.
                Assert.Equal("[O][D]Transaction Reference 20-1 / [O][D]Amount 32A-3 / [O][D]Currency 32A-2 | Currency USD USD-2", shown)

                Click(detail, "btnSaveAsDraft")
                ' A SWIFT draft is saved under SwiftDraftFolder with the common template
                ' extension.
                Dim draft As String = Path.Combine(CommonTemplateModule.SwiftDraftFolder, name & HelperModule.GetCommonTemplateFileExtension)
                Assert.True(File.Exists(draft), String.Join(" / ", answers.Seen))
                Assert.True(view.Visible)
                ' Loading the draft back shows the chosen master template name was written.
                Assert.Equal(master, SwiftTemplate.LoadFromFile2(draft).OutputTemplateName)
                Dim draftGrid As DataGridView = Member(Of DataGridView)(view, "dgvDraft")
                ' The SWIFT draft grid binds objects whose name is in SwiftTemplate.
                Assert.Contains(name, ListedTemplates(draftGrid, "SwiftTemplate"))

                ' Edit the draft and save it; Edit and View show the mapping and the translation.
                SelectRow(draftGrid, name)
                Click(view, "btnEditDraft")
                ' Edit of the draft must show exactly what was set up before saving.
                Assert.Equal(shown, ShownMapping(detail))
                Click(detail, "btnSave")
                Dim final As String = Path.Combine(CommonTemplateModule.SwiftFolder, name & HelperModule.GetCommonTemplateFileExtension)
                ' Save from a draft writes into SwiftFolder.
                Assert.True(File.Exists(final), String.Join(" / ", answers.Seen))
                ' Single fails on zero or on more than one USD translation, so the file must hold
                ' that translation exactly once.
                Assert.Equal("USD-2", SwiftTemplate.LoadFromFile2(final).TranslatorSettings.Cast(Of TranslatorSetting).Single(Function(t) t.CustomerValue = "USD").BankValue)
                Dim viewGrid As DataGridView = Member(Of DataGridView)(view, "dgvView")
                DuplicateAndSave(view, detail, viewGrid, name, "txtSwiftTemplateName", CommonTemplateModule.SwiftFolder, answers)
                SelectRow(viewGrid, name)
                Click(view, "btnView")
                ' View shows the same mapping as Edit.
                Assert.Equal(shown, ShownMapping(detail))
                NewAfterView(view, detail, answers)
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SwiftTemplate_LookupKeyListsTheTableColumnsWithNoTranslation()
        ' Without a Currency field the master gives no default, so the Translation grid starts
        ' empty.
        Dim master As String = MakeMasterTemplate("CWS", "Transaction Reference", "Amount")
        Dim mt As String = Path.Combine(Root, Unique("sample") & ".txt")
        File.WriteAllLines(mt, {":20:REF0001", ":32A:091231USD1000,00", "-"})
        ' The lookup database the Utility menu's import makes.
        frmExcel2DB.GetSampleRow("Table1")
        Using answers As New ModalAnswerer(Function(t) "Yes")
            Dim frm = OpenForm(Of frmSwiftTemplate)()
            Try
                Dim detail As Control = Find(Of Control)(frm, "UcSwiftTemplate1")
                Click(Find(Of Control)(frm, "UcSwiftView1"), "btnNew")
                ChooseMaster(detail, "cboOutputTemplate", master)
                DropFile(detail, "txtSourceFileName_DragDrop", Find(Of TextBox)(detail, "txtSourceFileName"), mt)
                Click(detail, "btnSeparate")
                ' Only rows other than the new row are counted. Zero means no translation was made
                ' for this master.
                Assert.Equal(0, Find(Of DataGridView)(detail, "dgvTranslator").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))

                ' Lookup tab: bank field and table picked in the new row, then the lookup key opened.
                Find(Of TabControl)(detail, "tabDetail").SelectedIndex = 3
                Application.DoEvents()
                Dim grid As DataGridView = Find(Of DataGridView)(detail, "dgvLookup")
                grid.Focus()
                ' Column 1 takes the bank field and column 3 the table, both combos, in row 0, the
                ' new row.
                For Each picked As Tuple(Of Integer, String) In {Tuple.Create(1, "Amount"), Tuple.Create(3, "Table1")}
                    grid.CurrentCell = grid(picked.Item1, 0)
                    grid.BeginEdit(True)
                    Dim combo As ComboBox = CType(grid.EditingControl, ComboBox)
                    combo.SelectedIndex = combo.FindStringExact(picked.Item2)
                    grid.EndEdit()
                Next
                ' Column 4 is the lookup key. Its combo is filled from the table picked in column
                ' 3.
                grid.CurrentCell = grid(4, 0)
                grid.BeginEdit(True)
                ' Each item's first four characters are compared, and at least one has to start
                ' with "C01-".
                Assert.Contains("C01-", CType(grid.EditingControl, ComboBox).Items.Cast(Of Object).Select(Function(o) CStr(o).Substring(0, 4)))
                ' The edit is cancelled, so the key combo is only looked at and nothing is chosen.
                grid.CancelEdit()
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

#End Region

#Region "Text common templates"

    <Fact>
    Public Sub TextTemplate_FromDelimitedSample_MapsSavesListsEnablesAndDisables()
        ' Three master fields are mapped one to one onto the three columns of the sample.
        Dim master As String = MakeMasterTemplate("CWS", "Beneficiary Name", "Amount", "Currency")
        Dim sample As String = Path.Combine(Root, Unique("payees") & ".txt")
        ' The first line is a header and two payment rows follow. A sample row of 2 means "John
        ' Smith,100.00,Dollar".
        File.WriteAllLines(sample, {"Name,Amount,Currency", "John Smith,100.00,Dollar", "Mary Jones,250.50,Dollar"})
        Dim name As String = Unique("TX")
        Using answers As New ModalAnswerer(Function(t) "Yes")
            Dim frm = OpenForm(Of frmCommonTemplateText)()
            Try
                Dim view As Control = Find(Of Control)(frm, "UcCommonTemplateTextView1")
                Dim detail As Control = Find(Of Control)(frm, "UcCommonTemplateTextDetail1")
                Click(view, "btnNew")
                Assert.True(detail.Visible)
                Type(Find(Of TextBox)(detail, "txtCommonTemplateName"), name)
                ChooseMaster(detail, "cboOutputTemplate", master)
                Dim sourceBox As TextBox = Find(Of TextBox)(detail, "txtSourceFileName")
                DropFile(detail, "txtSourceFileName_DragDrop", sourceBox, sample)
                Assert.Equal(sample, sourceBox.Text)
                Pick(detail, "cboDelimiter", ",")
                Pick(detail, "cboEnclosureChar", "None")
                Pick(detail, "cboDecimalSep", ".")
                Pick(detail, "cboThousandSep", ",")
                Pick(detail, "cboDateSep", "No Space")
                ' The date settings are picked because the screen asks for them, although the
                ' sample has no date column.
                Pick(detail, "cboDateType", "DDMMYYYY")
                Type(Find(Of TextBox)(detail, "txtHeaderRowNo"), "1")
                Type(Find(Of TextBox)(detail, "txtTransactionStartRow"), "2")
                Type(Find(Of TextBox)(detail, "txtSampleRow"), "2")

                ' Retrieve reads the line numbered by the sample row into txtSampleRowData. Row 2
                ' is the first payment, since the header is row 1.
                Click(detail, "btnRetrieve")
                Assert.Equal("John Smith,100.00,Dollar", Find(Of TextBox)(detail, "txtSampleRowData").Text)
                Click(detail, "btnSeparate")
                Dim model As CommonTemplateTextDetail = Member(Of CommonTemplateTextDetail)(detail, "_dataModel")
                ' With "," as delimiter and no enclosure, the sample row splits into three source
                ' fields, named Field 1 to Field 3.
                Assert.True(model.MapSourceFields.Count = 3, String.Join(" / ", answers.Seen))
                Assert.Equal(3, model.MapBankFields.Count)

                DragToBank(detail, "Field 1", "Beneficiary Name")
                DragToBank(detail, "Field 2", "Amount")
                DragToBank(detail, "Field 3", "Currency")
                ' Dollar is typed into the default Currency row. Singapore and Euro go into new
                ' rows.
                TypeTranslation(detail, "Currency", "Dollar", "USD-2")
                TypeTranslation(detail, "Currency", "Singapore", "SGD-2", newRow:=True)
                ' A third one, deleted by its X button, leaves the grid.
                TypeTranslation(detail, "Currency", "Euro", "EUR-2", newRow:=True)
                Dim translator As DataGridView = Find(Of DataGridView)(detail, "dgvTranslator")
                ' Euro is row 2, the third translation. The X button in column 0 deletes it, so
                ' only Dollar and Singapore remain in the expected mapping.
                translator.GetType().GetMethod("OnCellContentClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(translator, New Object() {New DataGridViewCellEventArgs(0, 2)})
                ' A filter picked and typed into the Filter grid's new row (Setup tab).
                Find(Of TabControl)(detail, "tabDetail").SelectedIndex = 0
                Dim filters As DataGridView = Find(Of DataGridView)(detail, "dgvFilterSettings")
                ' FilterField, FilterType and FilterOperator are combo cells, so TypeField picks
                ' their items. FilterValue is typed as text.
                TypeField(filters, "FilterField", "Field 2", "FilterType", "Number", "FilterOperator", ">", "FilterValue", "10")
                ' Cell 0 of each filter row is skipped, and the remaining formatted cells are
                ' joined with spaces, such as "Field 2 Number > 10".
                Dim shownFilters = Function() String.Join(" / ", filters.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Skip(1).Select(Function(c) CStr(c.FormattedValue)))))
                Dim shown As String = ShownMapping(detail)
                Assert.Equal("[O][D]Beneficiary Name Field 1 / [O][D]Amount Field 2 / [O][D]Currency Field 3 | Currency Dollar USD-2 / Currency Singapore SGD-2", shown)

                Click(detail, "btnSaveAsDraft")
                Dim draft As String = Path.Combine(CommonTemplateModule.CommonTemplateTextDraftFolder, name & HelperModule.GetCommonTemplateFileExtension)
                Assert.True(File.Exists(draft), String.Join(" / ", answers.Seen))
                Assert.True(view.Visible)
                Dim saved As CommonTemplateTextDetail = CommonTemplateTextDetail.LoadFromFile2(draft)
                Assert.Equal(master, saved.OutputTemplateName)
                ' MapBankFields(1) is Amount, the master's second field, and its first mapped
                ' source field has to be Field 2.
                Assert.Equal("Field 2", saved.MapBankFields(1).MappedSourceFields(0).SourceFieldName)
                ' The saved translation for Dollar still has the bank value typed in.
                Assert.Equal("USD-2", saved.TranslatorSettings.Cast(Of TranslatorSetting).Single(Function(t) t.CustomerValue = "Dollar").BankValue)

                ' Edit the draft, untick Enabled and save: it moves to the View tab as disabled,
                ' and the convert screens no longer offer it.
                Dim viewGrid = Member(Of DataGridView)(view, "dgvView")
                Dim draftGrid = Member(Of DataGridView)(view, "dgvDraft")
                Assert.Contains(name, ListedTemplates(draftGrid))
                SelectRow(draftGrid, name)
                Click(view, "btnEditDraft")
                Assert.Equal(shown, ShownMapping(detail))
                Assert.Equal("Field 2 Number > 10", shownFilters())
                Dim enabled As CheckBox = Find(Of CheckBox)(detail, "chkEnable")
                ' The checkbox binding is written by hand, like the text boxes, so the model sees
                ' Enabled turned off.
                enabled.Checked = False
                For Each b As Binding In enabled.DataBindings
                    b.WriteValue()
                Next
                Click(detail, "btnSave")
                Dim final As String = Path.Combine(CommonTemplateModule.CommonTemplateTextFolder, name & HelperModule.GetCommonTemplateFileExtension)
                Assert.True(File.Exists(final), String.Join(" / ", answers.Seen))
                ' Saving from a draft removes the draft file.
                Assert.False(File.Exists(draft))
                Assert.Contains(name, ListedTemplates(viewGrid))
                Assert.False(CommonTemplateTextDetail.LoadFromFile2(final).IsEnabled)
                ' A disabled template stays in the editor's list but is left out of
                ' ListAllTextCommonTemplates, which the convert screens offer.
                Assert.DoesNotContain(name, CommonTemplateModule.ListAllTextCommonTemplates().Select(Function(t) t.CommonTemplate))

                ' Enable it again through Edit: now it is offered.
                SelectRow(viewGrid, name)
                Click(view, "btnEdit")
                ' The checkbox found before Edit is reused. The detail control is the same one
                ' shown again, so it is the same box.
                enabled.Checked = True
                For Each b As Binding In enabled.DataBindings
                    b.WriteValue()
                Next
                Click(detail, "btnSave")
                ' Turning Enabled back on and saving puts the template back in
                ' ListAllTextCommonTemplates.
                Assert.Contains(name, CommonTemplateModule.ListAllTextCommonTemplates().Select(Function(t) t.CommonTemplate))

                DuplicateAndSave(view, detail, viewGrid, name, "txtCommonTemplateName", CommonTemplateModule.CommonTemplateTextFolder, answers)

                ' View opens it read only.
                SelectRow(viewGrid, name)
                Click(view, "btnView")
                ' View disables Save, so the template cannot be changed from there.
                Assert.False(Find(Of Button)(detail, "btnSave").Enabled)
                Assert.Equal(shown, ShownMapping(detail))
                NewAfterView(view, detail, answers)
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TextTemplate_EditShowsItsOtherSeparator()
        Dim name As String = Unique("TO")
        ' The template is built in code and saved straight into the final folder, so Edit has to
        ' read the other separator from the file.
        Dim template As New CommonTemplateTextDetail
        template.CommonTemplateName = name
        template.OutputTemplateName = MakeMasterTemplate("CWS", "Amount")
        ' "Other" as delimiter means the separator itself is in OtherSeparator.
        template.DelimiterCharacter = "Other"
        template.OtherSeparator = "|"
        template.SaveToFile2(Path.Combine(CommonTemplateModule.CommonTemplateTextFolder, name & HelperModule.GetCommonTemplateFileExtension))
        Dim frm = OpenForm(Of frmCommonTemplateText)()
        Try
            Dim view As Control = Find(Of Control)(frm, "UcCommonTemplateTextView1")
            Dim detail As Control = Find(Of Control)(frm, "UcCommonTemplateTextDetail1")
            SelectRow(Member(Of DataGridView)(view, "dgvView"), name)
            Click(view, "btnEdit")
            ' Both the box and the model have to show "|", so Edit loads the value into the screen
            ' and into the model.
            Assert.Equal("|", Find(Of TextBox)(detail, "txtOtherDelimiter").Text)
            Assert.Equal("|", Member(Of CommonTemplateTextDetail)(detail, "_dataModel").OtherSeparator)
        Finally
            frm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TextTemplate_NameWithSlashIsRefusedOnSaveAsDraft()
        Dim master As String = MakeMasterTemplate("CWS", "Beneficiary Name", "Amount")
        ' Every window is answered "OK", which is enough to dismiss the refusal.
        Using answers As New ModalAnswerer(Function(t) "OK")
            Dim frm = OpenForm(Of frmCommonTemplateText)()
            Try
                Dim detail As Control = Find(Of Control)(frm, "UcCommonTemplateTextDetail1")
                Click(Find(Of Control)(frm, "UcCommonTemplateTextView1"), "btnNew")
                Type(Find(Of TextBox)(detail, "txtCommonTemplateName"), "Pay/roll")
                ChooseMaster(detail, "cboOutputTemplate", master)

                Click(detail, "btnSaveAsDraft")

                ' The refusal's text is compared by substring.
                Assert.True(answers.SawText("Common Template Name cannot contain special characters"), String.Join(" / ", answers.Seen))
                Assert.True(detail.Visible)
                ' AllDirectories is used because a "/" in the name could lead to a file in a
                ' subfolder named Pay under the draft folder.
                Assert.Empty(Directory.GetFiles(CommonTemplateModule.CommonTemplateTextDraftFolder, "Pay*", SearchOption.AllDirectories))
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TextTemplate_PreviewShowsTheMappedSampleRows()
        ' The master uses output format CARROTCustomer and has four fields. Only Account No and
        ' Currency are mapped, the other two stay empty.
        Dim master As String = MakeMasterTemplate("CARROTCustomer", "Account No", "Currency", "Reconciliation Pattern ID", "Alias")
        Dim sample As String = Path.Combine(Root, Unique("payees") & ".txt")
        ' The account numbers start with zeros, which the preview has to keep because Account No
        ' is a Text field.
        File.WriteAllLines(sample, {"Account,Currency", "0012345,USD", "0067890,SGD"})
        Using answers As New ModalAnswerer(Function(t) "Yes")
            Dim frm = OpenForm(Of frmCommonTemplateText)()
            Dim preview As Form = Nothing
            Try
                Dim view As Control = Find(Of Control)(frm, "UcCommonTemplateTextView1")
                Dim detail As Control = Find(Of Control)(frm, "UcCommonTemplateTextDetail1")
                Click(view, "btnNew")
                Type(Find(Of TextBox)(detail, "txtCommonTemplateName"), Unique("PV"))
                ChooseMaster(detail, "cboOutputTemplate", master)
                DropFile(detail, "txtSourceFileName_DragDrop", Find(Of TextBox)(detail, "txtSourceFileName"), sample)
                Pick(detail, "cboDelimiter", ",")
                Pick(detail, "cboEnclosureChar", "None")
                Pick(detail, "cboDecimalSep", ".")
                Pick(detail, "cboThousandSep", ",")
                Pick(detail, "cboDateSep", "No Space")
                Pick(detail, "cboDateType", "DDMMYYYY")
                Type(Find(Of TextBox)(detail, "txtHeaderRowNo"), "1")
                Type(Find(Of TextBox)(detail, "txtTransactionStartRow"), "2")
                Type(Find(Of TextBox)(detail, "txtSampleRow"), "2")
                Click(detail, "btnRetrieve")
                Click(detail, "btnSeparate")
                DragToBank(detail, "Field 1", "Account No")
                DragToBank(detail, "Field 2", "Currency")
                ' The Translation tab asks a bank value for each currency the master allows.
                TypeTranslation(detail, "Currency", "USD", "USD-2")

                Click(detail, "btnPreview")
                ' The preview form is fetched through DefaultForm by its name, so the test can
                ' reach its control and dispose it afterwards.
                preview = DefaultForm("frmPreview")
                Dim previewControl As Control = Find(Of Control)(preview, "UcCommonTemplatePreview1")
                ' _objPreview is private to the preview control. It holds the file format whose
                ' preview table is checked.
                Dim fileFormat As ZALVALIX.MAGIC.FileFormat.BaseFileFormat = Member(Of ZALVALIX.MAGIC.FileFormat.BaseFileFormat)(previewControl, "_objPreview")
                Assert.True(fileFormat IsNot Nothing, String.Join(" / ", answers.Seen))
                ' Two rows, one for each transaction line, 2 and 3, after the header at row 1.
                Assert.Equal(2, fileFormat.PreviewDataTable.Rows.Count)
                ' The value is read from the column named after the master field, and its leading
                ' zeros must still be there.
                Assert.Equal("0012345", CStr(fileFormat.PreviewDataTable.Rows(0)("Account No")))
                ' From the template editor the preview is for looking only.
                Assert.False(Find(Of Button)(previewControl, "btnConvert").Visible)
                Assert.False(Find(Of Button)(previewControl, "btnConsolidate").Visible)
            Finally
                ' The preview is disposed before the editor, and only if it was reached.
                If preview IsNot Nothing Then preview.Dispose()
                frm.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TextTemplate_FromFixedWidthSample_CutWhereTheUserMarksIt()
        Dim master As String = MakeMasterTemplate("CWS", "Beneficiary Name", "Amount")
        Dim sample As String = Path.Combine(Root, Unique("fixed") & ".txt")
        ' The columns are unpadded in the data rows. "John Smith" takes 10 characters and
        ' "00100.00" the next 8, with no delimiter between them.
        File.WriteAllLines(sample, {"Name      Amount  ", "John Smith00100.00", "Mary Jones00250.50"})
        Dim name As String = Unique("FW")
        Using answers As New ModalAnswerer(Function(t) "Yes")
            Dim frm = OpenForm(Of frmCommonTemplateText)()
            Try
                Dim view As Control = Find(Of Control)(frm, "UcCommonTemplateTextView1")
                Dim detail As Control = Find(Of Control)(frm, "UcCommonTemplateTextDetail1")
                Click(view, "btnNew")
                Type(Find(Of TextBox)(detail, "txtCommonTemplateName"), name)
                ChooseMaster(detail, "cboOutputTemplate", master)
                DropFile(detail, "txtSourceFileName_DragDrop", Find(Of TextBox)(detail, "txtSourceFileName"), sample)
                Dim fixedWidth As CheckBox = Find(Of CheckBox)(detail, "chkFixedWidth")
                ' Fixed width is turned on, and its binding is written by hand like the other
                ' controls.
                fixedWidth.Checked = True
                For Each b As Binding In fixedWidth.DataBindings
                    b.WriteValue()
                Next
                ' ";" is the character the user types into the sample row to mark where fields
                ' end.
                Pick(detail, "cboDelimiter", ";")
                Pick(detail, "cboDecimalSep", ".")
                Pick(detail, "cboThousandSep", ",")
                Pick(detail, "cboDateSep", "No Space")
                Pick(detail, "cboDateType", "DDMMYYYY")
                Type(Find(Of TextBox)(detail, "txtHeaderRowNo"), "1")
                Type(Find(Of TextBox)(detail, "txtTransactionStartRow"), "2")
                Type(Find(Of TextBox)(detail, "txtSampleRow"), "2")
                Click(detail, "btnRetrieve")
                ' The user marks where the fields end with ";" in the sample row.
                Dim sampleRow As TextBox = Find(Of TextBox)(detail, "txtSampleRowData")
                Assert.Equal("John Smith00100.00", sampleRow.Text)
                ' One ";" after 10 characters cuts the row into "John Smith" and "00100.00", which
                ' Separate turns into two fields.
                Type(sampleRow, "John Smith;00100.00")
                Click(detail, "btnSeparate")
                Dim model As CommonTemplateTextDetail = Member(Of CommonTemplateTextDetail)(detail, "_dataModel")
                Assert.True(model.MapSourceFields.Count = 2, String.Join(" / ", answers.Seen))
                ' Field 2 must hold exactly the eight characters after the mark.
                Assert.Equal("00100.00", model.MapSourceFields(1).SourceFieldValue)
                DragToBank(detail, "Field 1", "Beneficiary Name")
                DragToBank(detail, "Field 2", "Amount")

                Click(detail, "btnSaveAsDraft")
                Dim draft As String = Path.Combine(CommonTemplateModule.CommonTemplateTextDraftFolder, name & HelperModule.GetCommonTemplateFileExtension)
                Assert.True(File.Exists(draft), String.Join(" / ", answers.Seen))
                Dim saved As CommonTemplateTextDetail = CommonTemplateTextDetail.LoadFromFile2(draft)
                ' The saved template keeps the fixed width flag alongside its mapping.
                Assert.True(saved.IsFixedWidthFile)
                Assert.Equal("Field 2", saved.MapBankFields(1).MappedSourceFields(0).SourceFieldName)
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

#End Region

#Region "Excel common templates"

    ''' <summary>A workbook of two worksheets: "Accounts", then "Payees" with a header row and two payments.</summary>
    Private Const PayeesXlsx As String =
        "UEsDBBQAAAAIAAA4j10gOnD8BAEAALUCAAATAAAAW0NvbnRlbnRfVHlwZXNdLnhtbLWSzU7DMBCEX8XytYqd9oAQStIDP0fgUB5g" &
        "cTaJFf/J65b07XHSigMqICQ4reyZ2W9kudpO1rADRtLe1XwtSs7QKd9q19f8ZfdQXHNGCVwLxjus+RGJb5tqdwxILGcd1XxIKdxI" &
        "SWpACyR8QJeVzkcLKR9jLwOoEXqUm7K8ksq7hC4Vad7Bm+oOO9ibxO6nfH3qEdEQZ7cn48yqOYRgtIKUdXlw7SdKcSaInFw8NOhA" &
        "q2zg8iJhVr4GnHNP+WGibpE9Q0yPYLNLTka++Ti+ej+K75dcaOm7TitsvdrbHBEUIkJLA2KyRixTWNBu9TN/MZNcxvqPi3zs/2WP" &
        "zX/3kMu3a94BUEsDBBQAAAAIAAA4j12Y2uuLrgAAACcBAAALAAAAX3JlbHMvLnJlbHONz8EOgjAMBuBXWXqXgQdjDIOLMeFq8AHm" &
        "VgYB1mWbCm/vjmI8eGz69/vTsl7miT3Rh4GsgCLLgaFVpAdrBNzay+4ILERptZzIooAVA9RVecVJxnQS+sEFlgwbBPQxuhPnQfU4" &
        "y5CRQ5s2HflZxjR6w51UozTI93l+4P7TgK3JGi3AN7oA1q4O/7Gp6waFZ1KPGW38UfGVSLL0BqOAZeIv8uOdaMwSCrwq+ebB6g1Q" &
        "SwMEFAAAAAgAADiPXell+X3MAAAASwEAAA8AAAB4bC93b3JrYm9vay54bWyNUE1vwjAM/SuR7yOlhwlVbdGkaRI3DuMHeIlLIxq7" &
        "igODf08YQ2K3nfz1/N6z2/U5TuZESYNwB8tFBYbYiQ+872D3+fGyAqMZ2eMkTB1cSGHdt9+SDl8iB1PWWTsYc54ba9WNFFEXMhOX" &
        "ySApYi5l2ludE6HXkSjHydZV9WojBoY7Q5P+wyHDEBy9iztG4nwnSTRhLuZ1DLNC3/4o6G80jLGYfnNOjpy1nHLrbny5FExqQknS" &
        "xi/B/sVv8UL0jK6f0PUNbR8y9vGJ/gpQSwMEFAAAAAgAADiPXT7clzi6AAAAtQEAABoAAAB4bC9fcmVscy93b3JrYm9vay54bWwu" &
        "cmVsc72QywrCQAxFf2XI3qbtQkQ6uhHBregHDNP0gZ0Hk/HRv3cQFAtduHIVkktODqm2DzOIGwXunZVQZDkIstrVvW0lnE/7xQoE" &
        "R2VrNThLEkZi2G6qIw0qphXues8iMSxL6GL0a0TWHRnFmfNkU9K4YFRMbWjRK31RLWGZ50sM3wyYMsWhlhAOdQHiNHr6he2apte0" &
        "c/pqyMaZE3h34cIdUUxQFVqKEj4jxlcpskQFnJcp/yxTvmVw8u7NE1BLAwQUAAAACAAAOI9dkMRQK78AAAAUAQAAGAAAAHhsL3dv" &
        "cmtzaGVldHMvc2hlZXQxLnhtbE2PUWrDMAyGr2L0viht6RjDdhmMXmDdAUSiNaa2HGyRbref04fQB4H0Sf8vyZ5+UzQLlxqyONh1" &
        "PRiWIY9Brg6+L+eXNzBVSUaKWdjBH1c4eXvP5VYnZjVNL9XBpDq/I9Zh4kS1yzNL6/zkkkhbWa5Y58I0PkQp4r7vXzFREPD2wT5J" &
        "yduS76a0Oxod1uRjB0YdBIlB+EtL46F6q/6SlaJF9RZXgEOLJt4c9pvDmi3+cOy7o8XleRSfFuP2kf8HUEsDBBQAAAAIAAA4j11U" &
        "OVB8DAEAAHgCAAAYAAAAeGwvd29ya3NoZWV0cy9zaGVldDIueG1sfZLfasMgFIdfRbxfNAkdYxhL17KLwnaT9QEkcY3MP+Fo0+Xt" &
        "Z8II3Yi98xzP9+PDI9t+G40GCV45W+E8oxhJ27hW2XOFTx+vD08Y+SBsK7SzssKj9HjL2dXBl++kDCjy1le4C6F/JsQ3nTTCZ66X" &
        "Nt58OjAixBLOxPcgRTtDRpOC0kdihLKYs7l3EEFwBu6KIHrEbjMddjlGocLKamVlHSD2lecs8HdhJCOBMzLVpPmdf0nN74y72LBC" &
        "7FPE/gIQn2L8y5BouGgWi2aRCDm6zqLaqNCtyU78wHNKGRlulVJppxodnNYC7jiVi1OZSHkTMKJj3KZfcypnp2JDs80/q1TeXSty" &
        "s1yy/Br+A1BLAQIUAxQAAAAIAAA4j10gOnD8BAEAALUCAAATAAAAAAAAAAAAAACAAQAAAABbQ29udGVudF9UeXBlc10ueG1sUEsB" &
        "AhQDFAAAAAgAADiPXZja64uuAAAAJwEAAAsAAAAAAAAAAAAAAIABNQEAAF9yZWxzLy5yZWxzUEsBAhQDFAAAAAgAADiPXell+X3M" &
        "AAAASwEAAA8AAAAAAAAAAAAAAIABDAIAAHhsL3dvcmtib29rLnhtbFBLAQIUAxQAAAAIAAA4j10+3Jc4ugAAALUBAAAaAAAAAAAA" &
        "AAAAAACAAQUDAAB4bC9fcmVscy93b3JrYm9vay54bWwucmVsc1BLAQIUAxQAAAAIAAA4j12QxFArvwAAABQBAAAYAAAAAAAAAAAA" &
        "AACAAfcDAAB4bC93b3Jrc2hlZXRzL3NoZWV0MS54bWxQSwECFAMUAAAACAAAOI9dVDlQfAwBAAB4AgAAGAAAAAAAAAAAAAAAgAHs" &
        "BAAAeGwvd29ya3NoZWV0cy9zaGVldDIueG1sUEsFBgAAAAAGAAYAiwEAAC4GAAAAAA=="

    ''' <summary>A workbook of one worksheet, "Amounts", whose header row gives the title Amount three times.</summary>
    Private Const AmountsXlsx As String =
        "UEsDBBQAAAAIAAA4j10cdPw42AAAAPYBAAATAAAAW0NvbnRlbnRfVHlwZXNdLnhtbK2RvU4DMQzHX+WUtWpcGDqgXhfKCgy8gJvz" &
        "9aLLl2K3XN++uVAYUIGFyUr+Hz9L3rydE3EzeRe4VYNIegBgM5BH1jFRKEofs0cpz3yAhGbEA8H9arUGE4NQkKXMHWq72VGPRyfN" &
        "01S+2cbQqkyOVfP4YZxZrcKUnDUoRYdT6L5RlleCLsnq4cEmXhSDgpuEWfkZcM29nChn21Hzilme0RcXTA7eYx73MY7695IbW8a+" &
        "t4a6aI6+RDSnTNjxQCTe6Tq1RxsWf/OrmaGOu39e5Kv/cw+o595eAFBLAwQUAAAACAAAOI9d/luGcooAAADwAAAACwAAAF9yZWxz" &
        "Ly5yZWxzjc8xDsIwDAXQq1Q+QF0YGFDaiaUr4gImddqqTRw5QZTbk7EgBkbrf70vmyuvlGcJaZpjqja/htTClHM8IyY7sadUS+RQ" &
        "EifqKZdTR4xkFxoZj01zQt0b0Jm9WfVDC9oPB6hur8j/2OLcbPki9uE55B8TX40ik46cW9hWfIoud5GlLihgZ/Djwe4NUEsDBBQA" &
        "AAAIAAA4j11oC266kgAAAOUAAAAPAAAAeGwvd29ya2Jvb2sueG1sjY9BCoNADEWvMuQAjXbRhahQ6MZjTDV2Bs1EkpH2+BWt+66S" &
        "/z95n9Rv0ekpMrkPz8kaCDkvFaL1gdjbRRZKWzKKss+b1BfaouQHC0SZZ7wWxQ3ZxwQHodJ/GDKOsaeH9CtTygdEafY5SrIQF4O2" &
        "3hvsN13yTA3cWdaUDdxudkMDJTit4rZoN5SAbY3nHZ6vtV9QSwMEFAAAAAgAADiPXbZUqs+OAAAA8QAAABoAAAB4bC9fcmVscy93" &
        "b3JrYm9vay54bWwucmVsc43PPQ7CMAwF4KtUOUDdMjCgJhNLV8QFotRtojY/so2A2xMxoCIxMFl+lr4nDxfcrISc2IfCzSNuibXy" &
        "IuUEwM5jtNzmgqle5kzRSl1pgWLdaheEQ9cdgfaGMsPebMZJKxqnXjXXZ8F/7DzPweE5u1vEJD8q4J5pZY8oFbW0oGj1iRjeo2+r" &
        "qsAM8PWheQFQSwMEFAAAAAgAADiPXTVockypAAAAcAEAABgAAAB4bC93b3Jrc2hlZXRzL3NoZWV0MS54bWyVkFEOgjAMhq9CdgA7" &
        "MPHBjCaIN/AEC05ZZBvpKnh8BxhCfOOt/Zqv+fOrMdArtsZw9nGdj6VomfszQGxa43Q8hN74dHkEcprTSk+IPRl9nyXXQSHlCZy2" &
        "XqCa2VWzRkVhzKgUeaLNNFS5yLgU1nfWmxtT4jaiYqxceHtWwKhgItD8jMtuo95jQEq4xizWmNM0YC6lgmEbZuHFP68Xftzw5TFs" &
        "uoC1ZPwCUEsBAhQDFAAAAAgAADiPXRx0/DjYAAAA9gEAABMAAAAAAAAAAAAAAKQBAAAAAFtDb250ZW50X1R5cGVzXS54bWxQSwEC" &
        "FAMUAAAACAAAOI9d/luGcooAAADwAAAACwAAAAAAAAAAAAAApAEJAQAAX3JlbHMvLnJlbHNQSwECFAMUAAAACAAAOI9daAtuupIA" &
        "AADlAAAADwAAAAAAAAAAAAAApAG8AQAAeGwvd29ya2Jvb2sueG1sUEsBAhQDFAAAAAgAADiPXbZUqs+OAAAA8QAAABoAAAAAAAAA" &
        "AAAAAKQBewIAAHhsL19yZWxzL3dvcmtib29rLnhtbC5yZWxzUEsBAhQDFAAAAAgAADiPXTVockypAAAAcAEAABgAAAAAAAAAAAAA" &
        "AKQBQQMAAHhsL3dvcmtzaGVldHMvc2hlZXQxLnhtbFBLBQYAAAAABQAFAEUBAAAgBAAAAAA="

    <Fact>
    Public Sub ExcelTemplate_FromSecondWorksheet_MappedByDragAndTranslated_SavesAndReopens()
        Dim master As String = MakeMasterTemplate("CWS", "Beneficiary Name", "Amount", "Currency")
        Dim book As String = Path.Combine(Root, Unique("payees") & ".xlsx")
        ' The workbook text is turned back into bytes and written as an .xlsx file in the root.
        File.WriteAllBytes(book, Convert.FromBase64String(PayeesXlsx))
        Dim name As String = Unique("XL")
        Dim reply As String = "Yes"
        ' VB lambdas capture the variable, not its value, so changing reply later changes every
        ' answer given from then on. Windows whose text starts with "Open" always get "Open".
        Using answers As New ModalAnswerer(Function(t) If(t.StartsWith("Open"), "Open", reply))
            Dim frm = OpenForm(Of frmCommonTemplateExcel)()
            Try
                Dim view As Control = Find(Of Control)(frm, "UcCommonTemplateExcelView1")
                Dim detail As Control = Find(Of Control)(frm, "UcCommonTemplateExcelDetail1")
                Dim tabs As TabControl = Find(Of TabControl)(detail, "tabDetail")
                Dim bank As DataGridView = Find(Of DataGridView)(detail, "dgvBank")
                Dim translator As DataGridView = Find(Of DataGridView)(detail, "dgvTranslator")
                Click(view, "btnNew")
                ' A new Excel template starts enabled. The saved file is checked for IsEnabled
                ' further on.
                Assert.True(Find(Of CheckBox)(detail, "chkEnable").Checked)
                Type(Find(Of TextBox)(detail, "txtTemplateName"), name)
                ChooseMaster(detail, "cboOutputTemplate", master)
                ' The screen's own dialog gets the book's path before Browse, so the file it hands
                ' back is the workbook written above.
                Member(Of OpenFileDialog)(detail, "OpenFileDialog1").FileName = book
                Click(detail, "btnBrowse")
                Assert.Equal(book, Find(Of TextBox)(detail, "txtSource").Text)
                ' The worksheet combo lists the book's sheets in order, Accounts and then Payees,
                ' so the second sheet can be picked.
                Assert.Equal({"Accounts", "Payees"}, Find(Of ComboBox)(detail, "cboWorksheet").Items.Cast(Of ExcelWorksheet).Select(Function(w) w.WorksheetName))
                Pick(detail, "cboWorksheet", "Payees")
                ' Columns A to C give three source fields, named Field1 to Field3 with no space,
                ' unlike the Text editor.
                Type(Find(Of TextBox)(detail, "txtStartCol"), "A")
                Type(Find(Of TextBox)(detail, "txtEndCol"), "C")
                Type(Find(Of TextBox)(detail, "txtHeaderAtRow"), "1")
                Type(Find(Of TextBox)(detail, "txtTransactionStartRow"), "2")
                Type(Find(Of TextBox)(detail, "txtSampleRowNo"), "2")
                Pick(detail, "cboDecimalSep", ".")
                Pick(detail, "cboThousandSep", "No Separator")
                Pick(detail, "cboDateType", "YYYYMMDD")
                Pick(detail, "cboDateSep", "No Space")
                Click(detail, "btnRetrieve")

                ' Map tab: each source field (Field1 to Field3: name, amount, currency) is dragged onto its bank field.
                DragToBank(detail, "Field1", "Beneficiary Name")
                DragToBank(detail, "Field2", "Amount")
                DragToBank(detail, "Field3", "Currency")
                ' Bank row 2 is Currency, the master's third field. Its mapped fields column has
                ' to show Field3.
                Assert.Equal("Field3", CStr(bank.Rows(2).Cells("dgvBankMappedFieldsText").Value))

                ' Translation tab: the Currency row the master template's default made is typed in.
                TypeTranslation(detail, "Currency", "US Dollar", "USD-2")

                Click(detail, "btnSaveAsDraft")
                ' Save as draft adds the name to the draft grid's bound list.
                Assert.Contains(name, ListedTemplates(Member(Of DataGridView)(view, "dgvDraft")))
                ' Tab 1 of the view is the draft list. Its grid is used only after it is shown.
                Find(Of TabControl)(view, "tabPgView").SelectedIndex = 1
                SelectRow(Member(Of DataGridView)(view, "dgvDraft"), name)
                Click(view, "btnEditDraft")
                Click(detail, "btnSave")
                Dim saved As String = Path.Combine(CommonTemplateModule.CommonTemplateExcelFolder, name & HelperModule.GetCommonTemplateFileExtension)
                Assert.True(File.Exists(saved), String.Join(" / ", answers.Seen))
                ' The Excel template is loaded through an instance method, unlike the Text and
                ' SWIFT templates.
                Assert.True(New CommonTemplateExcelDetail().LoadFromFile2(saved).IsEnabled)

                ' View reopens the saved template with its worksheet, source file, mapping and translation.
                Find(Of TabControl)(view, "tabPgView").SelectedIndex = 0
                SelectRow(Member(Of DataGridView)(view, "dgvView"), name)
                Click(view, "btnView")
                ' No window whose text holds "Error" may have been shown at any point in the test
                ' so far.
                Assert.DoesNotContain(answers.Seen, Function(t) t.Contains("Error"))
                ' SelectedValue holds the worksheet name, so View reopened the book and picked the
                ' saved sheet.
                Assert.Equal("Payees", Find(Of ComboBox)(detail, "cboWorksheet").SelectedValue)
                Assert.Equal(book, Find(Of TextBox)(detail, "txtSource").Text)
                tabs.SelectedIndex = 1
                Application.DoEvents()
                Assert.Equal("Field3", CStr(bank.Rows(2).Cells("dgvBankMappedFieldsText").Value))
                tabs.SelectedIndex = 2
                Application.DoEvents()
                ' Row 0 of the Translation grid is the Currency row, and its bank value combo has
                ' to show USD-2.
                Assert.Equal("USD-2", CStr(translator.Rows(0).Cells("dgvTranslatorCellBankValueEditCbo").Value))

                ' Back to the list, then New, Cancel and No: the list's Close closes the screen.
                reply = "No"
                Click(detail, "btnCancel")
                Click(view, "btnNew")

                ' Header as field name on a header that repeats a title: each repeat gets the next number.
                Dim amounts As String = Path.Combine(Root, Unique("amounts") & ".xlsx")
                File.WriteAllBytes(amounts, Convert.FromBase64String(AmountsXlsx))
                tabs.SelectedIndex = 0
                ChooseMaster(detail, "cboOutputTemplate", master)
                ' Here the file is given by a drop on the source box, not by Browse.
                DropFile(detail, "txtSource_DragDrop", Find(Of TextBox)(detail, "txtSource"), amounts)
                Pick(detail, "cboWorksheet", "Amounts")
                Type(Find(Of TextBox)(detail, "txtStartCol"), "A")
                Type(Find(Of TextBox)(detail, "txtEndCol"), "C")
                Type(Find(Of TextBox)(detail, "txtHeaderAtRow"), "1")
                Type(Find(Of TextBox)(detail, "txtTransactionStartRow"), "2")
                Type(Find(Of TextBox)(detail, "txtSampleRowNo"), "2")
                Dim header As CheckBox = Find(Of CheckBox)(detail, "chkHeaderAsFieldName")
                header.Checked = True
                ' Only the first binding of the checkbox is written. It is assumed to be the one
                ' bound to the header option.
                header.DataBindings(0).WriteValue()
                Click(detail, "btnRetrieve")
                tabs.SelectedIndex = 1
                Application.DoEvents()
                ' Each repeated title gets the next number: the first stays "Amount", then
                ' "Amount1" and "Amount2".
                Assert.Equal({"Amount", "Amount1", "Amount2"}, Find(Of DataGridView)(detail, "dgvSource").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
                Click(detail, "btnCancel")
                Assert.True(view.Visible)
                ' Close on the list hides the whole screen.
                Click(view, "btnClose")
                Assert.False(frm.Visible)

                ' A screen just opened from the menu: Edit opens the saved template.
                reply = "Yes"
                ' The old screen is disposed before a new one is opened from scratch, so Edit is
                ' tested on a screen with no earlier state.
                frm.Dispose()
                frm = OpenForm(Of frmCommonTemplateExcel)()
                view = Find(Of Control)(frm, "UcCommonTemplateExcelView1")
                detail = Find(Of Control)(frm, "UcCommonTemplateExcelDetail1")
                SelectRow(Member(Of DataGridView)(view, "dgvView"), name)
                Click(view, "btnEdit")
                ' Edit on the new screen must load the saved template without any error window.
                Assert.DoesNotContain(answers.Seen, Function(t) t.Contains("Error"))
                Assert.Equal(name, Find(Of TextBox)(detail, "txtTemplateName").Text)
                Assert.Equal("Payees", Find(Of ComboBox)(detail, "cboWorksheet").SelectedValue)
                Find(Of TabControl)(detail, "tabDetail").SelectedIndex = 1
                Application.DoEvents()
                ' The new screen's controls are fetched again, because the earlier references
                ' belong to the disposed form.
                Assert.Equal("Field3", CStr(Find(Of DataGridView)(detail, "dgvBank").Rows(2).Cells("dgvBankMappedFieldsText").Value))
            Finally
                frm.Dispose()
            End Try
        End Using
    End Sub

#End Region

#Region "Unstructure Text"

    <Fact>
    Public Sub UnstructuredText_ConvertsSourceByDefinitionAndOpensTextTemplate()
        Dim dir As String = Path.Combine(Root, Unique("unstructured"))
        Directory.CreateDirectory(dir)
        Dim source As String = Path.Combine(dir, "statement.txt")
        ' One header line, two detail lines and a trailer. Each line ends with CRLF, including the
        ' last.
        File.WriteAllText(source, String.Join(vbCrLf, "HDR BATCH01 20260101", "DTL ACC001 00100.50", "DTL ACC002 00200.00", "TRL 002") & vbCrLf)
        ' A definition as the Create Definition File screens save it: detail lines "DTL", two columns.
        Dim definition As New UnstructuredFileConverter.UnstructuredFileConverter
        definition.SourceFileType = "F"
        Dim id As New UnstructuredFileConverter.Identifier
        ' The identifier matches lines holding "DTL". Its type D and line offset 0 tie the columns
        ' to those same lines.
        id.IDNo = "ID1" : id.IDString = "DTL" : id.IDType = "D" : id.LineOffset = "0"
        definition.IdentifierCollection.Add(id)
        ' The starts fit zero-based offsets in "DTL ACC001 00100.50": ACC001 takes characters 4 to
        ' 9 and 00100.50 takes 11 to 18, lengths 6 and 8.
        For Each c In {New With {.Name = "Account", .Start = "4", .Length = "6", .Type = "T"}, New With {.Name = "Amount", .Start = "11", .Length = "8", .Type = "N"}}
            Dim col As New UnstructuredFileConverter.Column
            col.ColName = c.Name : col.IDNo = "ID1" : col.Start = c.Start : col.ColLength = c.Length : col.Repeat = "0"
            ' Every column field is given a value, including the empty ones, so the definition
            ' saved to file is complete.
            col.ColDataType = c.Type : col.ColNo = "0" : col.DataFormat = "Trim" : col.ColLineNo = "0" : col.DelimColNo = "0"
            col.MultiLineEnd = "" : col.Delimiter = "" : col.TextQualifier = ""
            definition.ColumnCollection.Add(col)
        Next
        Dim definitionFile As String = Path.Combine(dir, "statement.mdt")
        definition.SourceFile = source
        definition.DefinitionFile = definitionFile
        ' The definition is saved next to the source, with the source and definition paths
        ' recorded in it.
        definition.SaveToFile(definitionFile)
        Dim intermediate As String = Path.Combine(dir, "intermediate.txt")

        Using answers As New ModalAnswerer()
            ' The menu opens it as a child of the main window, which it centres itself in.
            Dim host As New Form With {.IsMdiContainer = True, .Width = 1024, .Height = 768}
            host.Show()
            Dim frm As New frmCommonTemplateUnstructuredText With {.MdiParent = host}
            frm.Show()
            Application.DoEvents()
            Dim textForm As Form = Nothing
            Try
                ' An intermediary file that already has content is refused.
                File.WriteAllText(intermediate, "old")
                Find(Of TextBox)(frm, "textSourceFile").Text = source
                Find(Of TextBox)(frm, "textDefinitionFile").Text = definitionFile
                Find(Of TextBox)(frm, "textIntermediaryFile").Text = intermediate
                Click(frm, "btnProceed")
                Assert.True(frm.Visible)
                ' Once the file is removed the same inputs are valid, and Proceed runs the
                ' conversion.
                File.Delete(intermediate)

                Click(frm, "btnProceed")
                ' After a conversion that succeeds the form hides itself.
                Assert.False(frm.Visible, String.Join(" / ", answers.Seen))
                Dim lines = File.ReadAllLines(intermediate).Where(Function(l) l <> "").ToArray()
                ' Three non-blank lines are written, and the third holds ACC002, so the second DTL
                ' line comes last.
                Assert.Equal(3, lines.Length)
                Assert.Contains("ACC002", lines(2))

                ' The Text template editor opens on a new template for the intermediate file.
                textForm = DefaultForm("frmCommonTemplateText")
                Dim detail As Control = Find(Of Control)(textForm, "UcCommonTemplateTextDetail1")
                Assert.True(detail.Visible)
                Dim model As CommonTemplateTextDetail = Member(Of CommonTemplateTextDetail)(detail, "_dataModel")
                ' The new template's source is the intermediate file, and its definition is the
                ' one used for the conversion.
                Assert.Equal(intermediate, model.SourceFileName)
                Assert.Equal(definitionFile, model.DefinitionFileName)
                Assert.Equal(intermediate, Find(Of TextBox)(detail, "txtSourceFileName").Text)
            Finally
                ' The forms are disposed in this order: the Text screen, then the MDI child, then
                ' its host.
                If textForm IsNot Nothing Then textForm.Dispose()
                frm.Dispose()
                host.Dispose()
            End Try
        End Using
    End Sub

#End Region

End Class
