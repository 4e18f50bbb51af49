' Reads a sample file and turns a header line and a sample data line into source field names and
' values, either by splitting on a delimiter with an optional enclosure character or by cutting
' fixed-width columns at given positions. It also loads bank fields from the selected master
' template and adds a translator setting for each default value. The source and bank grids support
' drag and drop in both directions, and every drop ends in DoMapping, which attaches a source
' field to a bank field after duplicate, cross-mapping and type checks. Button handlers remove one
' mapping, clear all mappings or open a preview. State is shared through _dataModel, and grid row
' indices are used directly as indices into its MapSourceFields and MapBankFields lists.
Imports System.IO
Imports System.Resources
Imports System.Text
Imports ZALVALIX.MAGIC.CDS
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.Common.MessageDisplay
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.FileFormat
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Translator
Partial Public Class ucCommonTemplateTextDetail
    Inherits ucCommonTemplateTextBase

#Region "Private Methods With Arguments"


    ''' <summary>
    ''' Reads the header line and the sample line from the source file and returns them through the
    ''' ByRef arguments, using the 1-based row numbers in txtHeaderRowNo and txtSampleRow. A header
    ''' row of 0 means only the sample line is read. An output stays empty when the file ends before
    ''' its row is reached.
    ''' </summary>
    Private Sub getCustomerFieldNamesAndFieldValues(ByVal filename As String,
                                                   ByRef sCustomerFieldName As String,
                                                   ByRef sCustomerFieldValue As String, ByVal sOutputFileFormat As String)

        Dim iLineCount As Integer = 0
        sCustomerFieldValue = String.Empty
        sCustomerFieldName = String.Empty
        Dim srLine As String

        'the check is based on the value of Header Row
        'header = 0, means no header to be displayed
        'otherwise there is a field name in that row number (e.g. 1)
        If Convert.ToInt32(txtHeaderRowNo.Number) <> 0 Then


            ' Line numbers count from 1 to match the row numbers the user types.
            iLineCount = 1

            Dim encodingSource As Encoding = GetFileEncoding(filename)
            Dim sr As StreamReader

            ' When a definition file name is set, the file is read as UTF-8 instead of in the
            ' detected encoding.
            If IsNothingOrEmptyString(_dataModel.DefinitionFileName) Then
                sr = New StreamReader(filename, encodingSource)
            Else
                sr = New StreamReader(filename, Encoding.UTF8)
            End If

            Dim result As Integer = Convert.ToInt32(txtHeaderRowNo.Number).CompareTo(Convert.ToInt32(txtSampleRow.Number))

            Do While (Not sr.EndOfStream)

                srLine = sr.ReadLine()


                Select Case result

                    Case -1 'less
                        If iLineCount = Convert.ToInt32(txtHeaderRowNo.Number) Then
                            'read one line only for the header
                            sCustomerFieldName = srLine
                        ElseIf iLineCount = CInt(txtSampleRow.Number) Then
                            'read one line only for the sample value
                            sCustomerFieldValue = srLine
                            ' The sample row is the later of the two, so both outputs are now set.
                            Exit Do
                        End If

                    Case 0 'equal
                        'Read one line for both header and sample value
                        If iLineCount = Convert.ToInt32(txtHeaderRowNo.Number) Then
                            sCustomerFieldName = srLine
                            sCustomerFieldValue = srLine
                            ' One line fills both outputs, and the caller splits the same text
                            ' into names and values.
                            Exit Do
                        End If

                    ' The header row comes after the sample row, for example header 4 and sample
                    ' 1, so the loop stops on the header line instead.
                    Case 1 'greater

                        If iLineCount = Convert.ToInt32(txtSampleRow.Number) Then
                            'read one line only for the sample value
                            sCustomerFieldValue = srLine
                        ElseIf iLineCount = Convert.ToInt32(txtHeaderRowNo.Number) Then
                            'read one line only for the header
                            sCustomerFieldName = srLine
                            Exit Do
                        End If

                End Select
                iLineCount = iLineCount + 1
            Loop

            sr.Close()

        Else 'Header no = 0, NO NEED FOR Header

            ' With no header row only the sample line is needed, and this branch uses the detected
            ' encoding whatever the definition file setting.
            iLineCount = 1
            Dim encodingSource As Encoding = GetFileEncoding(filename)
            Dim sr As New StreamReader(filename, encodingSource)

            Do While Not sr.EndOfStream
                srLine = sr.ReadLine()
                If iLineCount = Convert.ToInt32(txtSampleRow.Number) Then
                    sCustomerFieldValue = srLine
                    Exit Do
                End If
                iLineCount = iLineCount + 1
            Loop
            sr.Close()

        End If


    End Sub

    ''' <summary>
    ''' Splits the header and sample lines of a delimited file into field names and values,
    ''' appending them to the caller's lists. It shows a message and returns False when nothing
    ''' could be read or the delimiter is not found in the sample line. It throws
    ''' UnequalNumberOfFields when the number of names and values differ.
    ''' </summary>
    Private Function SeparateNonFixedWidthFile(ByVal filename As String,
                                               ByVal names As List(Of String),
                                               ByVal values As List(Of String), ByVal sOutputFileFormat As String) As Boolean

        Dim customerFieldName As String = String.Empty ' store header line
        Dim customerFieldValue As String = String.Empty ' store sample data
        Dim delChar As String 'delimiter
        Dim encChar As String 'EnclosureChar
        Dim isValid As Boolean = False

        getCustomerFieldNamesAndFieldValues(filename,
                                            customerFieldName,
                                            customerFieldValue, sOutputFileFormat)


        ' Both are empty when neither row exists in the file, for example sample row 10 in an
        ' eight-line file with header row 0.
        If customerFieldName = String.Empty AndAlso customerFieldValue = String.Empty Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(MsgReader.GetString("E10000058"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The combo box shows placeholders for whitespace delimiters, and they are turned into the
        ' real character here; "Other" takes the delimiter typed in txtOtherDelimiter.
        Select Case cboDelimiter.Text
            Case "Other"
                delChar = txtOtherDelimiter.Text
            Case "<Tab>"
                delChar = ControlChars.Tab
            Case "<Space>"
                delChar = " "
            Case Else
                delChar = cboDelimiter.Text
        End Select


        ' Only the sample line is checked, and the header line is split with the same delimiter
        ' without a check.
        isValid = IsDelimitedValueFound(customerFieldValue, delChar)

        If isValid = False Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(MsgReader.GetString("E10000057"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cboDelimiter.Focus()
            Return False
        End If


        Dim index As Integer

        If cboEnclosureChar.Text <> "None" Then
            ' Any enclosure choice other than "Single Quote(')" means a double quote.
            encChar = IIf(cboEnclosureChar.Text = "Single Quote(')", "'", """")
            isValid = IsEnclosedValueFound(customerFieldValue, encChar)


            values.AddRange(Common.HelperModule.Split(customerFieldValue, delChar, encChar, True))

            ' Header text becomes the field names only when the box is checked and a header row
            ' exists. Otherwise names are generated from the value count, so three values give
            ' "Field 1", "Field 2" and "Field 3".
            If chkHeaderAsField.Checked AndAlso Convert.ToInt32(txtHeaderRowNo.Number) <> 0 Then

                names.AddRange(Common.HelperModule.Split(customerFieldName, delChar, encChar, True))
                Common.HelperModule.FormatMapSourceFields(names)

            Else
                For index = 1 To values.Count
                    names.Add(String.Format("Field {0}", index))
                Next
            End If

        Else
            ' These are the same steps as above, with no enclosure character passed to Split.
            values.AddRange(Common.HelperModule.Split(customerFieldValue, delChar, Nothing, True))
            If chkHeaderAsField.Checked AndAlso Convert.ToInt32(txtHeaderRowNo.Number) <> 0 Then

                names.AddRange(Common.HelperModule.Split(customerFieldName, delChar, Nothing, True))
                Common.HelperModule.FormatMapSourceFields(names)

            Else
                For index = 1 To values.Count
                    names.Add(String.Format("Field {0}", index))
                Next
            End If

        End If

        ' A header line that splits into a different number of fields than the sample line ends
        ' here with an exception rather than a False return.
        If names.Count <> values.Count Then
            Throw New UnequalNumberOfFields(MsgReader.GetString("E10000054"))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Splits a fixed-width file into field names and values by inserting ";" at each position in
    ''' delIndices and splitting on it. With rdoCarriageReturn the header and sample rows are read
    ''' as separate lines. With rdoDelimited only the first line is read, and the sample is cut out
    ''' of it by starting character and length. Results are appended to the caller's lists, and a
    ''' count mismatch throws UnequalNumberOfFields.
    ''' </summary>
    Private Function SeparateFixedWidthFile(ByVal filename As String,
                                         ByVal names As List(Of String),
                                         ByVal values As List(Of String),
                                         ByVal delIndices As List(Of Integer)) As Boolean

        Dim customerFieldName As String = String.Empty ' store header line
        Dim customerFieldValue As String = String.Empty ' store sample data

        Dim srLine As String = ""
        Dim lineCounter As Integer = 0

        ' Row selection works as in getCustomerFieldNamesAndFieldValues but always uses the
        ' detected encoding.
        If rdoCarriageReturn.Checked Then

            lineCounter = 1

            Dim encodingSource As Encoding = GetFileEncoding(filename)

            Dim sr As New StreamReader(filename, encodingSource)
            Dim caseSwitch As Integer

            ' -1 means the header comes before the sample, 0 means they are the same line, and 1
            ' means the header comes after the sample; the loop exits once the later row has been
            ' read.
            caseSwitch = Convert.ToInt32(txtHeaderRowNo.Number).CompareTo(Convert.ToInt32(txtSampleRow.Number))

            Do While (Not sr.EndOfStream)

                srLine = sr.ReadLine()
                Select Case caseSwitch

                    Case -1 'less

                        'read one line only for the header
                        If lineCounter = Convert.ToInt32(txtHeaderRowNo.Number) Then
                            customerFieldName = srLine
                            'read one line only for the sample value
                        ElseIf lineCounter = CInt(txtSampleRow.Number) Then
                            customerFieldValue = srLine
                            Exit Do
                        End If


                    Case 0 'equal
                        'Read one line for both header and sample value
                        If lineCounter = Convert.ToInt32(txtHeaderRowNo.Number) Then
                            customerFieldName = srLine
                            customerFieldValue = srLine
                            Exit Do
                        End If

                    Case 1 'greater
                        'Read one line for the sample value
                        If lineCounter = Convert.ToInt32(txtSampleRow.Number) Then
                            customerFieldValue = srLine
                            'Read one line for the header
                        ElseIf lineCounter = Convert.ToInt32(txtHeaderRowNo.Number) Then
                            customerFieldName = srLine
                            Exit Do
                        End If

                End Select

                lineCounter = lineCounter + 1
            Loop

            sr.Close()

            ' Each insertion lengthens the string by one, so later indices fall on the already
            ' marked text. For "ABCDEFGHIJ" with indices 3 then 7, the result is "ABC;DEF;GHIJ".
            ' Indices at or past the current length are skipped.
            If Not Common.HelperModule.IsNothingOrEmptyString(customerFieldName) Then

                For Each x As Integer In delIndices
                    If (x < customerFieldName.Length) Then
                        customerFieldName = customerFieldName.Insert(x, ";")
                    End If

                Next

            End If

            ' The sample line gets the same cut positions, so names and values line up column by
            ' column.
            If Not Common.HelperModule.IsNothingOrEmptyString(customerFieldValue) Then

                For Each x As Integer In delIndices
                    If (x < customerFieldValue.Length) Then
                        customerFieldValue = customerFieldValue.Insert(x, ";")
                    End If
                Next

            End If

            ' The split result is checked for Nothing before its parts are added one by one.
            Dim temp As String() = Common.HelperModule.Split(customerFieldValue, ";", Nothing, True)

            If Not temp Is Nothing Then
                For Each value As String In temp
                    values.Add(value)
                Next
            End If


            ' Header names need the box checked and a nonzero header row; otherwise names are
            ' numbered from 1 up to the value count.
            If chkHeaderAsField.Checked AndAlso Convert.ToInt32(txtHeaderRowNo.Number) <> 0 Then
                names.AddRange(Common.HelperModule.Split(customerFieldName, ";", Nothing, True))
                Common.HelperModule.FormatMapSourceFields(names)

            Else
                For i As Integer = 1 To values.Count
                    names.Add(String.Format("Field {0}", i))
                Next
            End If

        ElseIf rdoDelimited.Checked Then

            ' Only the first line of the file is used, and If turns the Nothing returned for an
            ' empty file into "".
            Dim encodingSource As Encoding = GetFileEncoding(filename)

            Dim sr As New StreamReader(filename, encodingSource)
            srLine = If(sr.ReadLine(), "")
            sr.Close()

            ' The whole line, not the cut-out part, is kept as the header text.
            customerFieldName = srLine

            ' txtStartingChar is 1-based. A 20-character line with start 5 and length 10 passes
            ' both checks, and Substring(4, 10) takes characters 5 to 14. Start 21 fails the first
            ' check, and start 15 with length 10 fails the second because 14 + 10 > 20.
            If Convert.ToInt32(txtStartingChar.Number) > srLine.Length Then
                Throw New MagicException(MsgReader.GetString("E10000055"))

            ElseIf (Convert.ToInt32(txtStartingChar.Number) - 1 + Convert.ToInt32(txtLenOfChar.Number)) > srLine.Length Then
                Throw New MagicException(MsgReader.GetString("E10000056"))

            End If

            customerFieldValue = srLine.Substring(Convert.ToInt32(txtStartingChar.Number) - 1, Convert.ToInt32(txtLenOfChar.Number))

            If Not Common.HelperModule.IsNothingOrEmptyString(customerFieldName) Then

                For Each x As Integer In delIndices
                    If (x < customerFieldName.Length) Then
                        customerFieldName = customerFieldName.Insert(x, ";")
                    End If

                Next

            End If

            ' The indices are applied to the extracted substring, counted from its own first
            ' character, while the header uses the full line.
            If Not Common.HelperModule.IsNothingOrEmptyString(customerFieldValue) Then
                For Each x As Integer In delIndices
                    If (x < customerFieldValue.Length) Then
                        customerFieldValue = customerFieldValue.Insert(x, ";")
                    End If
                Next

            End If


            Dim temp2 As String() = Common.HelperModule.Split(customerFieldValue, ";", Nothing, True)

            If Not temp2 Is Nothing Then
                For Each value As String In temp2
                    values.Add(value)
                Next
            End If

            ' In this mode, header names depend on the starting character being past 1 rather than
            ' on the header row number.
            If chkHeaderAsField.Checked AndAlso Convert.ToInt32(txtStartingChar.Number) > 1 Then

                names.AddRange(Common.HelperModule.Split(customerFieldName, ";", Nothing, True))
                Common.HelperModule.FormatMapSourceFields(names)

            Else
                For i As Integer = 1 To values.Count
                    names.Add(String.Format("Field {0}", i))
                Next
            End If


        End If

        ' When neither radio button is checked, nothing is read and the lists are compared as they
        ' came in.
        If names.Count <> values.Count Then
            Throw New UnequalNumberOfFields(MsgReader.GetString("E10000054"))
        End If
        Return True


    End Function

    ' For the initialize transalator setting based on default value of master template fields
    Private Sub PopulateMapBankField()
        ' Returns early with no data model or no selected template. Otherwise it loads the
        ' template file named after cboOutputTemplate.Text, copies each detail into a new
        ' MapBankField, and adds a TranslatorSetting for each field with a default value. Any
        ' error is shown in a message box.
        Try
            If (_dataModel Is Nothing) Or bindingSrcOutputTemplate.Current Is Nothing Then
                Return
            End If

            Dim selectedTemplate As MasterTemplateList = bindingSrcOutputTemplate.Current

            Dim _sharedFunctions As New MasterTemplateSharedFunction()

            If selectedTemplate.IsFixed Then
                Dim _fixedTemplate As New MasterTemplateFixed

                ' The path is the master template folder combined with the combo box text,
                ' followed by MasterTemplateFileExtension.
                _fixedTemplate = _fixedTemplate.LoadFromFile2(String.Format("{0}{1}", IO.Path.Combine(_sharedFunctions.MasterTemplateViewFolder, cboOutputTemplate.Text), _sharedFunctions.MasterTemplateFileExtension))

                For Each _bank As MasterTemplateFixedDetail In _fixedTemplate.MasterTemplateFixedDetailCollection
                    Dim _newBankField As New MapBankField
                    _newBankField.Position = _bank.Position
                    _newBankField.BankField = _bank.FieldName
                    _newBankField.Mandatory = _bank.Mandatory
                    _newBankField.Header = _bank.Header
                    _newBankField.Detail = _bank.Detail
                    _newBankField.Trailer = _bank.Trailer
                    ' Nothing separator and sample values are stored as empty strings.
                    If _bank.MapSeparator Is Nothing Then
                        _newBankField.MapSeparator = ""
                    Else
                        _newBankField.MapSeparator = _bank.MapSeparator
                    End If
                    If _bank.DataSample Is Nothing Then
                        _newBankField.BankSampleValue = ""
                    Else
                        _newBankField.BankSampleValue = _bank.DataSample
                    End If
                    _newBankField.DataType = _bank.DataType
                    _newBankField.DateFormat = _bank.DateFormat
                    _newBankField.DataLength = _bank.DataLength
                    _newBankField.DefaultValue = _bank.DefaultValue
                    ' Only fixed templates copy decimal settings; the non-fixed branch leaves
                    ' IncludeDecimal and DecimalSeparator unset.
                    _newBankField.IncludeDecimal = _bank.IncludeDecimal
                    _newBankField.DecimalSeparator = _bank.DecimalSeparator

                    ' Fields are appended, and MapBankFields is not cleared here, so a second call
                    ' adds a second set.
                    _dataModel.MapBankFields.Add(_newBankField)

                Next

            Else
                Dim _nonFixedTemplate As New MasterTemplateNonFixed
                _nonFixedTemplate = _nonFixedTemplate.LoadFromFile2(String.Format("{0}{1}", IO.Path.Combine(_sharedFunctions.MasterTemplateViewFolder, cboOutputTemplate.Text), _sharedFunctions.MasterTemplateFileExtension))

                For Each _bank As MasterTemplateNonFixedDetail In _nonFixedTemplate.MasterTemplateNonFixedDetailCollection
                    Dim _newBankField As New MapBankField
                    _newBankField.Position = _bank.Position
                    _newBankField.BankField = _bank.FieldName
                    _newBankField.Mandatory = _bank.Mandatory
                    _newBankField.Header = _bank.Header
                    _newBankField.Detail = _bank.Detail
                    _newBankField.Trailer = _bank.Trailer
                    If _bank.MapSeparator Is Nothing Then
                        _newBankField.MapSeparator = ""
                    Else
                        _newBankField.MapSeparator = _bank.MapSeparator
                    End If
                    If _bank.DataSample Is Nothing Then
                        _newBankField.BankSampleValue = ""
                    Else
                        _newBankField.BankSampleValue = _bank.DataSample
                    End If

                    _newBankField.DataType = _bank.DataType
                    _newBankField.DateFormat = _bank.DateFormat
                    _newBankField.DataLength = _bank.DataLength
                    _newBankField.DefaultValue = _bank.DefaultValue


                    _dataModel.MapBankFields.Add(_newBankField)

                Next

            End If

            ' List-change events are off while settings are added, and ResetBindings below
            ' refreshes the grid once.
            bindingSrcTranslatorSettingCollection.RaiseListChangedEvents = False
            For Each bank As MapBankField In _dataModel.MapBankFields
                ' Fields with no default value get no translator row.
                If bank.DefaultValue Is Nothing Or bank.DefaultValue = String.Empty Then
                    Continue For
                End If
                Dim defaultTranslation As New TranslatorSetting
                defaultTranslation.BankFieldName = bank.BankField
                defaultTranslation.DefaultValues = bank.DefaultValue
                _dataModel.TranslatorSettings.Add(defaultTranslation)
            Next
            bindingSrcTranslatorSettingCollection.RaiseListChangedEvents = True
            ' Off meanwhile: Mono's grid would take its new row for the first setting and add one.
            dgvTranslator.AllowUserToAddRows = False
            bindingSrcTranslatorSettingCollection.ResetBindings(False)
            dgvTranslator.AllowUserToAddRows = True


            _dataModel.SetDefaultTranslation()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region "DataGrid Events"


    Private Sub dgvSource_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvSource.MouseDown
        ' HitTest returns -1 for points outside the rows, so clicks on headers or empty space
        ' start no drag.
        Dim rIndex As Integer = dgvSource.HitTest(e.X, e.Y).RowIndex
        If rIndex > -1 Then
            ' The drag data is "SourceFields;" plus the source row index, for example
            ' "SourceFields;3".
            dgvBank.DoDragDrop(String.Format("SourceFields;{0}", rIndex), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Only data from the source grid is handled. The drop point arrives in screen coordinates and
    ''' is converted to the grid's client area before HitTest finds the target bank row, which may
    ''' be -1.
    ''' </summary>
    Private Sub dgvBank_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvBank.DragDrop
        Dim val As String = e.Data.GetData(Type.GetType("System.String"))
        If Not val.StartsWith("SourceFields") Then
            Return
        End If
        ' "SourceFields;3" splits into the prefix and source row 3.
        Dim splitValue() As String = val.Split(";"c)
        Dim rIndexSrc As Integer = Convert.ToInt32(splitValue(1))
        Dim p As Point = dgvBank.PointToClient(New Point(e.X, e.Y))
        Dim rIndexBank As Integer = dgvBank.HitTest(p.X, p.Y).RowIndex
        Me.DoMapping(rIndexSrc, rIndexBank)
    End Sub

    ''' <summary>
    ''' The copy effect is shown only for drags from the source grid, so a bank row dragged onto the
    ''' bank grid is refused.
    ''' </summary>
    Private Sub dgvBank_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvBank.DragOver
        Dim val As String = e.Data.GetData(Type.GetType("System.String"))
        If val IsNot Nothing AndAlso val.StartsWith("SourceFields") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' In the reverse direction, dragging a bank row onto the source grid maps the same way.
    ''' </summary>
    Private Sub dgvBank_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvBank.MouseDown
        Dim rIndex As Integer = dgvBank.HitTest(e.X, e.Y).RowIndex
        If rIndex > -1 Then
            If rIndex > -1 Then
                dgvSource.DoDragDrop(String.Format("BankFields;{0}", rIndex), DragDropEffects.Copy)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors dgvBank_DragDrop with the roles swapped, and DoMapping gets the source index first
    ''' in both cases.
    ''' </summary>
    Private Sub dgvSource_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvSource.DragDrop
        Dim val As String = e.Data.GetData(Type.GetType("System.String"))
        If Not val.StartsWith("BankFields") Then
            Return
        End If
        Dim splitValue() As String = val.Split(";"c)
        Dim rIndexBank As Integer = Convert.ToInt32(splitValue(1))
        Dim p As Point = dgvSource.PointToClient(New Point(e.X, e.Y))
        Dim rIndexSrc As Integer = dgvSource.HitTest(p.X, p.Y).RowIndex
        Me.DoMapping(rIndexSrc, rIndexBank)

    End Sub

    Private Sub dgvSource_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvSource.DragOver


        Dim val As String = e.Data.GetData(Type.GetType("System.String"))
        If val IsNot Nothing AndAlso val.StartsWith("BankFields") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Maps one source field to one bank field by row index. A -1 index from a missed drop does
    ''' nothing. Both indices go straight into MapSourceFields and MapBankFields, so both grids must
    ''' list the fields in list order.
    ''' </summary>
    Private Sub DoMapping(ByVal _rowIndexSourceFieldsDataGrid As Integer, ByVal _rowIndexBankFieldsDataGrid As Integer)

        If _rowIndexBankFieldsDataGrid = -1 Or _rowIndexSourceFieldsDataGrid = -1 Then
            Return
        End If

        Try
            If _dataModel.MapBankFields IsNot Nothing Then
                Dim bankField As MapBankField = _dataModel.MapBankFields(_rowIndexBankFieldsDataGrid)

                If _dataModel.MapSourceFields IsNot Nothing Then
                    Dim sourceField As MapSourceField = _dataModel.MapSourceFields(_rowIndexSourceFieldsDataGrid)
                    'Validate source fields against existing map source fields
                    Dim mapSource As MapSourceField
                    ' A new MapSourceField holding only the name and value is attached, not the
                    ' list's own object.
                    mapSource = New MapSourceField
                    mapSource.SourceFieldName = sourceField.SourceFieldName
                    mapSource.SourceFieldValue = sourceField.SourceFieldValue
                    ' The checks run in order: already mapped to this bank field, then the
                    ' cross-mapping rules, then type compatibility. Only the last path changes
                    ' anything. A cross-mapping failure shows a message only for the OMAKASE and
                    ' iFTS2 multi-line output formats.
                    If bankField.MappedSourceFields.IsFound(sourceField) Then
                        MessageBox.Show(MsgReader.GetString("E02000340"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ElseIf Not VerifyCrossMapping(mapSource.SourceFieldName, bankField) Then

                        If getOutputFileFormat() = OMAKASEFormat.OutputFormatString() Then
                            MessageBox.Show(MsgReader.GetString("E02010121"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ElseIf getOutputFileFormat() = iFTS2MultiLineFormat.OutputFormatString() Then
                            MessageBox.Show(MsgReader.GetString("E02010120"), "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If

                    ElseIf ValidateTypeOfMappedFields(bankField, mapSource) Then
                        bankField.MappedSourceFields.Add(mapSource)
                        bankField.MappingChanged()
                        dgvBank.Refresh()

                        ' Remove the default value if corresponding bank field has been mapped against the source field
                        For Each translator As TranslatorSetting In _dataModel.TranslatorSettings
                            ' Only settings for this bank field that hold no bank or customer
                            ' value and are not marked as an empty bank value get
                            ' SetDefaultCustomerValue.
                            If translator.BankFieldName = bankField.BankField AndAlso _
                                    IsNothingOrEmptyString(translator.BankValue) AndAlso IsNothingOrEmptyString(translator.CustomerValue) _
                                    AndAlso translator.BankValueEmpty = False Then

                                translator.SetDefaultCustomerValue(translator.BankFieldName)
                            End If
                        Next
                    End If

                End If
            End If

        Catch ex As Exception
            ' Exceptions are logged and shown instead of being raised to the grid event.
            ZALVALIXExceptionManager.LogAndShowError("Error while Mapping : ", ex.Message)

        End Try
    End Sub


#End Region


#Region "Button Events"

    ''' <summary>
    ''' Removes the mapping between the selected source row and the selected bank row. With either
    ''' selection missing, the "choose the field" message is shown. With both selected but not
    ''' mapped to each other, only the "not mapped" message appears, because removed is already
    ''' True.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
        Dim removed As Boolean = False
        If dgvSource.CurrentRow Is Nothing Then

        ElseIf (dgvSource.CurrentRow.Index = -1 OrElse dgvBank.CurrentRow Is Nothing OrElse dgvBank.CurrentRow.Index = -1) Then
        Else
            removed = True
            ' The indices come from the current grid rows, which again assumes grid order equals
            ' list order.
            Dim mappedSource As MapSourceField = _dataModel.MapSourceFields(dgvSource.CurrentRow.Index)
            Dim mappedBank As MapBankField = _dataModel.MapBankFields(dgvBank.CurrentRow.Index)

            If mappedBank.MappedSourceFields.IsFound(mappedSource) Then
                mappedBank.MappedSourceFields.Remove(mappedSource)
                dgvBank.Refresh()
                mappedBank.MappingChanged()
            Else
                MessageBox.Show("Fields are not mapped to each other.", "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If



        If Not removed Then
            MessageBox.Show("Please choose the field to be removed.", "Generate Common Transaction Template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Clears every bank field's mappings, refreshing the grid and raising MappingChanged for each
    ''' field; translator settings are left unchanged.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearAll.Click

        For Each field As MapBankField In _dataModel.MapBankFields
            field.MappedSourceFields.Clear()
            dgvBank.Refresh()
            field.MappingChanged()
        Next

    End Sub

    ''' <summary>
    ''' Opens the preview only when CanSaveCleanData passes and a template is selected. Errors are
    ''' shown in a message box.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPreview.Click
        Dim bCanSave As Boolean = CanSaveCleanData()
        If Not bCanSave Then Return

        If bindingSrcOutputTemplate.Current Is Nothing Then
            Return
        End If

        Dim selectedTemplate As MasterTemplateList = bindingSrcOutputTemplate.Current

        Try
            ' The format is built from the template's output format with no rows removed from the
            ' end, no character eliminated and the value date turned off.
            Dim fileFormat As BaseFileFormat = BaseFileFormat.CreateFileFormat(selectedTemplate.OutputFormat)
            fileFormat.CommonTemplateName = _dataModel.CommonTemplateName
            fileFormat.MasterTemplateName = _dataModel.OutputTemplateName
            fileFormat.SourceFileName = _dataModel.SourceFileName
            fileFormat.TransactionEndRow = 0
            fileFormat.RemoveRowsFromEnd = 0
            fileFormat.EliminatedCharacter = ""
            fileFormat.UseValueDate = False
            fileFormat.ValueDate = Date.Today

            frmPreview.ShowPreview(_dataModel,
                          selectedTemplate,
                          False, Nothing, fileFormat)

            'must be done after frmPreview.ShowPreview
            '(to load or create instance of frmPreview class)
            frmPreview.UcCommonTemplatePreview1.btnConsolidate.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnConvert.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnPrintError.Visible = False
            frmPreview.UcCommonTemplatePreview1.btnPrintIFTS2Report.Visible = False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return

    End Sub
#End Region

End Class
