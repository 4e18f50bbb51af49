' Shared helpers for the unstructured-file converter UI: key-press filtering and default values
' for numeric text boxes, code-to-name lookups for identifier and column types, matching a source
' line against an identifier pattern, copying and comparing converter definitions, and checking
' that source, definition and Excel files can be opened. CloneUnstructuredFileConverter and
' CheckItChange cover the same identifier and column fields, so a clone that starts with empty
' collections compares as unchanged until it is edited. ValidateSourceFile relies on FileInUse,
' and both it and ShowErrorMsg report problems through a modal ErrorWindow. CheckCorrectLine keeps
' its last built regex in a module-level field.
Imports System.Data.SqlClient
Imports ZALVALIX.MAGIC.UnstructuredFileConverter
Imports ZALVALIX.MAGIC.Common
Imports System.Data.OleDb
Imports System.IO
Imports System.Text

''' <summary>
''' Members of a Module are shared, so the fields below hold one value for the whole process rather
''' than one per caller.
''' </summary>
Public Module UnstructureFileConverterCommonFunc

    ''' <summary>
    ''' Overwritten by each CheckCorrectLine call with the regex built from the pattern, and shared
    ''' by every caller.
    ''' </summary>
    Dim IdentifierString As String
    Dim Identifier_Decode As String
    Public EditorBackColor As Color = Color.Gainsboro

    ''' <summary>
    ''' Called from a TextBox KeyPress handler with that TextBox as sender; Precision caps the
    ''' digits before the point and DecimalPoint the digits after it. With AllowDecimal, Precision 3
    ''' and DecimalPoint 2: on "123" a digit is refused and "." accepted, on "123.4" a digit is
    ''' accepted, and on "123.45" it is refused.
    ''' </summary>
    Public Sub NumericTextBox_Validate(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal AllowDecimal As Boolean, ByVal Precision As Integer, ByVal DecimalPoint As Integer, Optional ByVal AllowMinus As Boolean = False)
        Dim blnKeepChar As Boolean = True
        Dim pTextBox As New TextBox

        pTextBox = sender

        Dim originalText As String = Nothing
        ' When the whole text is selected the key replaces it, so the text is cleared before the
        ' length checks and restored if the key is refused; an empty box also takes this path,
        ' with originalText becoming an empty string.
        If pTextBox.SelectionLength = pTextBox.Text.Length Then
            originalText = pTextBox.Text
            pTextBox.Text = ""
        End If

        ' Only digits, backspace (8), tab (9) and the period (46) enter these checks; every other
        ' key goes to the minus test below.
        If IsNumeric(e.KeyChar) Or Asc(e.KeyChar) = 8 Or Asc(e.KeyChar) = 9 Or Asc(e.KeyChar) = 46 Then
            Dim splitText(2) As String
            ' Splitting on the period gives the integer part in element 0 and, when a point
            ' exists, the fraction in element 1; Split's result replaces the array declared above.
            splitText = pTextBox.Text.Split(".")

            If IsNumeric(e.KeyChar) Then
                If Not AllowDecimal Then
                    ' Without decimals this is an exact length test, so once the integer part
                    ' holds Precision digits no further digit is kept.
                    If splitText(0).Length = Precision Then
                        blnKeepChar = False
                    End If
                Else
                    ' The integer-part limit applies only before a point has been typed; these
                    ' checks measure the whole text, not where the caret sits.
                    If splitText(0).Length >= Precision And Not pTextBox.Text.Contains(".") Then
                        blnKeepChar = False
                    End If

                    ' Fraction length is checked only when a point exists; with DecimalPoint 2 and
                    ' text "1.25", the next digit is refused.
                    If blnKeepChar AndAlso splitText.Length = 2 Then
                        If splitText(1).Length >= DecimalPoint Then
                            blnKeepChar = False
                        End If
                    End If
                End If
            End If

            If blnKeepChar Then
                ' A period is refused when decimals are off, and otherwise when the text already
                ' holds one, so at most one point can be entered.
                If AllowDecimal And Asc(e.KeyChar) = 46 Then
                    If pTextBox.Text.Contains(".") Then
                        blnKeepChar = False
                    End If

                ElseIf Asc(e.KeyChar) = 46 Then
                    blnKeepChar = False
                End If
            End If
        Else
            ' A minus sign is the only other key accepted, and only as the first character (empty
            ' text, including fully selected text cleared above) when AllowMinus is set.
            If e.KeyChar = "-" And pTextBox.Text = "" And AllowMinus = True Then
            Else
                blnKeepChar = False
            End If
        End If

        ' Setting KeyChar to Chr(0) is what keeps the character out of the box; a selection
        ' cleared above is put back and reselected so it is not lost.
        If Not blnKeepChar Then
            e.Handled = False
            If originalText IsNot Nothing Then
                pTextBox.Text = originalText
                pTextBox.SelectAll()
            End If
            Beep()
            e.KeyChar = Chr(0)
        End If
    End Sub

    ''' <summary>
    ''' Normalises a TextBox to an integer no lower than defaultValueParameter: "abc" or "-5" with
    ''' default 1 both become "1", and "7" stays "7". Decimal text such as "2.5" fails
    ''' Integer.TryParse and also becomes the default.
    ''' </summary>
    Public Sub NumericTextBox_DefaultValue(ByVal senderTextBoxParameter As TextBox, Optional ByVal defaultValueParameter As Integer = 0)
        Dim intValue As Integer

        If Not Integer.TryParse(senderTextBoxParameter.Text, intValue) Then
            intValue = defaultValueParameter
        Else
            If intValue < defaultValueParameter Then
                intValue = defaultValueParameter
            End If
        End If

        senderTextBoxParameter.Text = intValue
    End Sub

    ''' <summary>
    ''' Integer.TryParse leaves its output at 0 on failure, so unparsable, empty or Nothing input
    ''' returns 0 rather than throwing.
    ''' </summary>
    Public Function IntegerParse(ByVal objectParameter As String) As Integer
        Dim intOutput As Integer = 0

        Integer.TryParse(objectParameter, intOutput)

        Return intOutput
    End Function

    ''' <summary>
    ''' Codes are matched case-sensitively; any other code, lowercase ones included, gives an empty
    ''' string.
    ''' </summary>
    Public Function GetIdentifierTypeName(ByVal identifierTypeCodeParameter As String) As String
        Select Case identifierTypeCodeParameter
            Case "H"
                Return "Header"
            Case "D"
                Return "Detail"
            Case "T"
                Return "Trailer"
            Case "X"
                Return "Delete"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Same convention as GetIdentifierTypeName, but "D" means Date here rather than Detail.
    ''' </summary>
    Public Function GetColumnDataTypeName(ByVal columnDataTypeCodeParameter As String) As String
        Select Case columnDataTypeCodeParameter
            Case "T"
                Return "Text"
            Case "N"
                Return "Numeric"
            Case "D"
                Return "Date"
            Case "M"
                Return "Multiline"
            Case "S"
                Return "Sequence"
            Case Else
                Return ""
        End Select

    End Function

    ' This function going to determine content of a buffered identifier is match the first line of source file
    Public Function CheckCorrectLine(ByVal vSourceLine As String, ByVal patternTextParameter As String, ByVal lineIndexParameter As String) As Boolean
        Dim vBuffer As String = ""

        vBuffer = patternTextParameter
        ' A blank pattern matches every line.
        If vBuffer.Trim() = "" Then
            Return True
        End If

        ' Special tokens are compared after trimming; "<NEW PAGE>" matches a line whose only
        ' non-blank content is "^".
        Select Case vBuffer.Trim()
            Case "<EMPTY LINE>"
                If vSourceLine.Trim() = "" Then
                    Return True
                Else
                    Return False
                End If

                ' Determine explict newpage
            Case "<NEW PAGE>"
                If vSourceLine.Trim() = "^" Then
                    Return True
                Else
                    Return False
                End If
        End Select

        ' if explict new page' cannot be determined then determine "at line"
        If vBuffer.IndexOf("<LINE ") <> -1 Then
            ' lineIndexParameter is a zero-based index passed as a string; the "<LINE n>" or
            ' "<LINE n,k>" form is stripped to its numbers and split on the comma.
            Try

                Dim position() As String

                position = vBuffer.Replace("<LINE ", "").Replace(">", "").Split(",")

                ' An empty first number never matches.
                If position(0).Trim() = "" Then
                    Return False
                End If

                ' Single line validation. if position(1) is empty then position(0) is expected as the line No which content is going to be validated
                If lineIndexParameter + 1 = position(0) Then
                    Return True

                    ' Multiline validation. position(1) is interval of lines
                Else
                    If position.Length > 1 Then

                        ''sample vBuffer = <LINE 3,2>
                        ''             lineIndexParameter = 4
                        ''             In this case, line no 3 is actual no 4 as the program start from no 0, so in here,
                        ''             match with the first one (position(0)) is no need to do any change (lineindex+1).

                        Dim curr, start, exp As Integer
                        curr = Integer.Parse(lineIndexParameter) + 1
                        start = Integer.Parse(position(0))
                        exp = Integer.Parse(position(1))

                        If curr >= start AndAlso (Integer.Parse(lineIndexParameter) + 1 - Integer.Parse(position(0))) Mod Integer.Parse(position(1)) = 0 Then
                            Return True
                        Else
                            Return False
                        End If

                    End If
                End If
            Catch ex As Exception

                ' Non-numeric parts fail on conversion and an interval of 0 fails on Mod; either
                ' way the pattern is treated as not matching.
                Return False

            End Try
        Else

            Dim vIdentifier As String = vBuffer

            ' This uses the untrimmed pattern, so trailing spaces still require the line to be at
            ' least that long; it also keeps Substring below within the line.
            If vIdentifier.Length > vSourceLine.Length Then
                Return False
            End If

            Dim sb As New StringBuilder
            ' Each pattern character becomes a regex token: regex special characters are bracketed
            ' to match literally, a space matches any character, and # @ _ ? stand for a digit, a
            ' word character, whitespace and non-whitespace. Trailing spaces are trimmed so they
            ' add no token.
            For Each vChar As Char In vIdentifier.TrimEnd
                Select Case vChar

                    Case "["
                        sb.Append("[\[]")
                    Case "]"
                        sb.Append("[\]]")
                    Case "\"
                        sb.Append("[\\]")
                    Case "."
                        sb.Append("[\.]")
                    Case " "
                        sb.Append(".")
                    Case "^"
                        sb.Append("[\^]")
                    Case "$"
                        sb.Append("[\$]")
                    Case "|"
                        sb.Append("[\|]")
                    Case "*"
                        sb.Append("[\*]")
                    Case "+"
                        sb.Append("[\+]")
                    Case "("
                        sb.Append("[\(]")
                    Case ")"
                        sb.Append("[\)]")
                    Case "#"
                        sb.Append("[\d]")
                    Case "@"
                        sb.Append("[\w]")
                    Case "_"
                        sb.Append("[\s]")
                    Case "?"
                        sb.Append("[\S]")

                    Case Else
                        sb.Append(vChar)

                End Select
            Next
            IdentifierString = sb.ToString()

            Dim subString As String
            subString = vSourceLine.Substring(0, vIdentifier.TrimEnd.Length)
            ' Only the line's first characters, as many as the trimmed pattern has, are tested;
            ' since most tokens cover one character, a match has to span that prefix from its
            ' first column. For example "INV#### " against "INV0042 ABC" builds
            ' INV[\d][\d][\d][\d], tests "INV0042" and returns True.
            Return System.Text.RegularExpressions.Regex.IsMatch(vSourceLine.Substring(0, vIdentifier.TrimEnd.Length), IdentifierString)
        End If
    End Function

    ''' <summary>
    ''' Copies the scalar settings and appends new Identifier and Column objects carrying the same
    ''' field values, so the clone's items are separate objects from the base's. Items already in
    ''' the clone's collections are kept, so it must start empty to become an exact copy.
    ''' </summary>
    Public Sub CloneUnstructuredFileConverter(ByVal BaseUnstructureFileConverter As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter, ByRef cloneUnstructureFileConverter As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter)
        With cloneUnstructureFileConverter
            .SourceFileType = BaseUnstructureFileConverter.SourceFileType
            .CreatedDate = BaseUnstructureFileConverter.CreatedDate

            .DefinitionFile = BaseUnstructureFileConverter.DefinitionFile
            .Delimiter = BaseUnstructureFileConverter.Delimiter
            .DefinitionDesc = BaseUnstructureFileConverter.DefinitionDesc
            .ImportFirstLine = BaseUnstructureFileConverter.ImportFirstLine
            .SourceFile = BaseUnstructureFileConverter.SourceFile
            .TextQualifier = BaseUnstructureFileConverter.TextQualifier


            For Each iden As Identifier In BaseUnstructureFileConverter.IdentifierCollection

                Dim newid As New Identifier
                With newid
                    .IDNo = iden.IDNo
                    .IDString = iden.IDString
                    .IDType = iden.IDType
                    .LineOffset = iden.LineOffset

                End With

                cloneUnstructureFileConverter.IdentifierCollection.Add(newid)
            Next


            For Each _col As Column In BaseUnstructureFileConverter.ColumnCollection

                Dim newColumn As New Column()
                With newColumn

                    .ColDataType = _col.ColDataType
                    .ColLength = _col.ColLength
                    .ColLineNo = _col.ColLineNo
                    .ColName = _col.ColName
                    .ColNo = _col.ColNo

                    .DataFormat = _col.DataFormat
                    .DelimColNo = _col.DelimColNo
                    .Delimiter = _col.Delimiter
                    .IDNo = _col.IDNo

                    .MultiLineEnd = _col.MultiLineEnd
                    .Repeat = _col.Repeat
                    .Start = _col.Start
                    .TextQualifier = _col.TextQualifier

                End With

                cloneUnstructureFileConverter.ColumnCollection.Add(newColumn)

            Next

        End With

    End Sub

    ''' <summary>
    ''' Returns True at the first difference found. It compares DefinitionDesc, Delimiter,
    ''' ImportFirstLine, SourceFile and TextQualifier but not SourceFileType, CreatedDate or
    ''' DefinitionFile, then identifiers and columns pairwise by position, so the same items in
    ''' another order count as a change.
    ''' </summary>
    Public Function CheckItChange(ByVal firstUnstructureFileConverter As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter, ByRef secondUnstructureFileConverter As ZALVALIX.MAGIC.UnstructuredFileConverter.UnstructuredFileConverter) As Boolean
        With firstUnstructureFileConverter
            If .DefinitionDesc <> secondUnstructureFileConverter.DefinitionDesc Then
                Return True
            ElseIf .Delimiter <> secondUnstructureFileConverter.Delimiter Then
                Return True
            ElseIf .ImportFirstLine <> secondUnstructureFileConverter.ImportFirstLine Then
                Return True
            ElseIf .SourceFile <> secondUnstructureFileConverter.SourceFile Then
                Return True
            ElseIf .TextQualifier <> secondUnstructureFileConverter.TextQualifier Then
                Return True
            ElseIf .IdentifierCollection.Count <> secondUnstructureFileConverter.IdentifierCollection.Count Then
                Return True
            Else
                Dim index As Integer
                For index = 0 To .IdentifierCollection.Count - 1 Step 1
                    Dim firstIdentifier As Identifier = .IdentifierCollection(index)
                    Dim secondIdentifier As Identifier = secondUnstructureFileConverter.IdentifierCollection(index)

                    With firstIdentifier
                        If .IDNo <> secondIdentifier.IDNo Then
                            Return True
                        ElseIf .IDString <> secondIdentifier.IDString Then
                            Return True
                        ElseIf .IDType <> secondIdentifier.IDType Then
                            Return True
                        ElseIf .LineOffset <> secondIdentifier.LineOffset Then
                            Return True
                        End If
                    End With
                Next
                ' Columns are compared only after every identifier pair matched, since any
                ' mismatch has already returned.
                If .ColumnCollection.Count <> secondUnstructureFileConverter.ColumnCollection.Count Then
                    Return True
                Else
                    Dim i As Integer
                    For i = 0 To .ColumnCollection.Count - 1 Step 1
                        Dim firstColumn As Column = .ColumnCollection(i)
                        Dim secondColumn As Column = secondUnstructureFileConverter.ColumnCollection(i)
                        With firstColumn
                            ' The first six fields are compared directly; the rest pass through
                            ' NothingToString so Nothing and an empty string count as equal.
                            If .ColDataType <> secondColumn.ColDataType Then
                                Return True
                            ElseIf .ColLength <> secondColumn.ColLength Then
                                Return True
                            ElseIf .ColLineNo <> secondColumn.ColLineNo Then
                                Return True
                            ElseIf .ColName <> secondColumn.ColName Then
                                Return True
                            ElseIf .ColNo <> secondColumn.ColNo Then
                                Return True
                            ElseIf .DataFormat <> secondColumn.DataFormat Then
                                Return True
                            ElseIf NothingToString(.DelimColNo) <> NothingToString(secondColumn.DelimColNo) Then
                                Return True
                            ElseIf NothingToString(.Delimiter) <> NothingToString(secondColumn.Delimiter) Then
                                Return True
                            ElseIf NothingToString(.IDNo) <> NothingToString(secondColumn.IDNo) Then
                                Return True
                            ElseIf NothingToString(.MultiLineEnd) <> NothingToString(secondColumn.MultiLineEnd) Then
                                Return True
                            ElseIf NothingToString(.Repeat) <> NothingToString(secondColumn.Repeat) Then
                                Return True
                            ElseIf NothingToString(.Start) <> NothingToString(secondColumn.Start) Then
                                Return True
                            ElseIf NothingToString(.TextQualifier) <> NothingToString(secondColumn.TextQualifier) Then
                                Return True
                            End If
                        End With
                    Next
                    ' Reached only when both collections match item for item.
                    Return False
                End If
            End If
        End With
    End Function

    Public Function NothingToString(ByVal parameter As String) As String

        ' Nothing becomes an empty string and any other value is returned unchanged.
        NothingToString = IIf(parameter Is Nothing, "", parameter)


    End Function

    ''' <summary>
    ''' Treats the file as in use whenever opening it for reading throws, so a missing path or
    ''' denied access also returns True.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        Dim stream As StreamReader = Nothing
        Try
            stream = File.OpenText(sFile)
            ' The Finally block still runs after this Return and closes the reader.
            Return False
        Catch ex As Exception
            Return True
        Finally
            ' When opening failed, stream is Nothing and Close throws; the inner Catch swallows
            ' that so the result already chosen stands.
            Try
                stream.Close()
            Catch ex As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' typeStringParameter is both the label used in messages and a switch: one starting with "D"
    ''' also requires the path to end in "mdt" in any case, so "setup.MDT" passes and "setup.txt"
    ''' fails. Checks run as existence, in use, then extension, and the first failure is shown in a
    ''' modal ErrorWindow before False is returned.
    ''' </summary>
    Public Function ValidateSourceFile(ByVal sourceFilePath As String, ByVal typeStringParameter As String) As Boolean

        Dim hasError As Boolean = False
        Dim errMsg As String = ""
        Try
            Dim fileInfo As New FileInfo(sourceFilePath)
            If Not fileInfo.Exists And Not hasError Then
                errMsg = vbCrLf & typeStringParameter & " does not exist !"
                hasError = True
            ElseIf FileInUse(fileInfo.FullName) And Not hasError Then
                errMsg = vbCrLf & typeStringParameter & " is used by another program !"
                hasError = True
            End If

            If Not hasError And typeStringParameter.StartsWith("D") Then
                ' The last three characters are taken with no dot required; a path shorter than
                ' three characters throws here and the Catch reports it as not existing.
                Dim temp As String = sourceFilePath.Substring(sourceFilePath.Length - 3, 3)
                If temp.ToLower <> "mdt" Then
                    errMsg = vbCrLf & "Definition File is not in correct file format !"
                    hasError = True
                End If
            End If

        Catch ex As Exception
            ' Any exception, such as an invalid path, is reported as a missing file.
            errMsg = vbCrLf & typeStringParameter & " does not exist !"
            hasError = True
        End Try
        If hasError Then
            Dim errWin As New ErrorWindow
            errWin.BriefErrorMessage = errMsg
            ' The detailed message is the same text with the path in front.
            errWin.DetailedErrorMessage = sourceFilePath & errMsg
            errWin.ShowDialog()

            Return False
        End If
        Return True
    End Function

    Public Sub ShowErrorMsg(ByVal Header As String, ByVal Detail As String)

        Dim errWin As New ErrorWindow
        errWin.BriefErrorMessage = Header
        errWin.DetailedErrorMessage = Detail
        errWin.ShowDialog()

    End Sub

    ''' <summary>
    ''' Probes whether the file opens as a workbook: ".xlsx" in any case goes through the ACE 12.0
    ''' provider, anything else through Jet 4.0 as an Excel 8.0 file, both with HDR=No. A failed
    ''' open, including a provider that is not installed, returns False.
    ''' </summary>
    Public Function CheckExcelFormat(ByVal excelFile As String) As Boolean
        Try

            Dim Excelconnection As OleDbConnection

            Excelconnection = New OleDbConnection(
                IIf(excelFile.EndsWith(".xlsx", StringComparison.InvariantCultureIgnoreCase),
                    String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended properties=""Excel 12.0 Xml;HDR=No""", excelFile),
                    String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR=No;IMEX=1"";", excelFile)))

            ' Opening is the whole test; the connection is closed at once without reading data.
            Excelconnection.Open()

            Excelconnection.Close()

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

End Module
