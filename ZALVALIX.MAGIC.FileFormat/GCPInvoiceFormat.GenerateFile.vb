' Turns the invoice preview table into comma-separated text and writes it as one file or as
' several numbered files, each optionally encrypted with GnuPG. GenerateFile drives the work. When
' SplitFile is set, it first calls PrepareDatatoGenerateFile to rewrite the Total Transactions and
' Total Amount columns around each split point. It then walks the preview rows, builds group,
' transaction and invoice records from the bank field list, and buffers them. Each time its group
' counter reaches the "File Split Index" value, the buffer goes out under the shared _Header, and
' whatever remains is written after the loop.
Imports System.IO
Imports System.Data.OleDb
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions

Partial Public Class GCPInvoiceFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Runs the gpg command line on argInputFile and writes an ASCII-armoured encrypted copy to
    ''' argOutputFile, using the recipient key chosen by keyType. It blocks until the process ends
    ''' and throws on a non-zero exit code, so a caller that gets control back can rely on the
    ''' output having been produced.
    ''' </summary>
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String, ByVal keyType As String)
        'pgp encryption
        Dim KeyGenDir = System.IO.Path.GetDirectoryName(GiroGPG)
        ' For a keyType other than INDIA or MALAYSIA this stays empty, so the process receives
        ' only the --homedir option.
        Dim argRcp = ""
        If keyType.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase) Then
            ' Each path is wrapped in double quotes so folders with spaces stay single arguments.
            ' -er combines encrypt with the recipient name that follows, and --always-trust lets
            ' gpg use that key without a trust check.
            argRcp = " --output " + """" + argOutputFile + """" + " -er OmakaseIndiaNew --always-trust --armor " + """" + argInputFile + """"
        ElseIf keyType.Equals("MALAYSIA", StringComparison.CurrentCultureIgnoreCase) Then
            argRcp = " --output " + """" + argOutputFile + """" + " -er mygiro_normal  --armor " + """" + argInputFile + """"
        End If
        ' --homedir is placed in front of all other options so the keyring location is set before
        ' the encryption options are read.
        argRcp = "--homedir " + """" + KeyGenDir + """" + argRcp
        Dim p = Process.Start(IIf(keyType.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase), GnuPG147, GiroGPG), argRcp)
        p.WaitForExit()
        ' Dispose runs before the throw because the Close and Dispose below are skipped on
        ' failure.
        If Not p.ExitCode = 0 Then
            p.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If
        p.Close()
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Rewrites the Total Transactions and Total Amount columns of PreviewDataTable around split
    ''' points. GrpIndex counts distinct (group, transaction) sequence pairs in row order. When it
    ''' equals splitIndex, the rows of the current group that end at that row get running totals
    ''' counted backwards, and the next row's totals are reduced by what moved into this split.
    ''' Example with splitIndex 2, where rows 0 and 1 are group G1 with transactions T1 and T2: at
    ''' row 1 GrpIndex becomes 2, row 1 gets "00001" and its own amount, and row 0 gets "00002" and
    ''' both amounts.
    ''' </summary>
    Public Function PrepareDatatoGenerateFile(ByVal splitIndex As Integer) As Boolean
        Dim DecAmount As Decimal
        Dim GrSt As Integer = 0
        Dim GrSt1 As String = ""
        Dim GrSt2 As String = ""
        Dim GrpIndex As Integer = 0
        Dim y As Integer = 0
        Dim sum As Decimal = 0
        Dim k As Integer = 0
        ' Row 0 is read before the loop, so the table needs at least one row, and the first row
        ' never raises GrpIndex.
        GrSt1 = PreviewDataTable.Rows(0).Item("I-Group Sequence Number").ToString()
        GrSt2 = PreviewDataTable.Rows(0).Item("I-Transaction Sequence Number").ToString()
        GrpIndex = 1
        Try
            For Each PreviewRow As DataRow In PreviewDataTable.Rows
                ' A new pair is any row whose transaction or group sequence differs from the
                ' remembered pair. All three inner branches add one and store whichever values
                ' changed.
                If (GrSt2 <> PreviewRow("I-Transaction Sequence Number").ToString()) OrElse (GrSt1 <> PreviewRow("I-Group Sequence Number").ToString()) Then
                    If (GrSt2 = PreviewRow("I-Transaction Sequence Number").ToString()) AndAlso (GrSt1 <> PreviewRow("I-Group Sequence Number").ToString()) Then
                        GrpIndex = GrpIndex + 1
                        GrSt1 = PreviewRow("I-Group Sequence Number")
                    ElseIf (GrSt2 <> PreviewRow("I-Transaction Sequence Number").ToString()) AndAlso (GrSt1 = PreviewRow("I-Group Sequence Number").ToString()) Then
                        GrpIndex = GrpIndex + 1
                        GrSt2 = PreviewRow("I-Transaction Sequence Number")
                    ElseIf (GrSt2 <> PreviewRow("I-Transaction Sequence Number").ToString()) AndAlso (GrSt1 <> PreviewRow("I-Group Sequence Number").ToString()) Then
                        GrpIndex = GrpIndex + 1
                        GrSt1 = PreviewRow("I-Group Sequence Number")
                        GrSt2 = PreviewRow("I-Transaction Sequence Number")
                    End If
                End If
                ' y is the index of the current row and stays in step with the For Each because it
                ' is raised once at the end of each pass.
                If GrpIndex = splitIndex Then
                    GrSt = y
                    sum = 0
                    Do
                        ' Counts backwards from the split row: row y gets 1, y-1 gets 2 and so on,
                        ' and "0000#" turns 2 into "00002". Total Amount accumulates Amount the
                        ' same way, so amounts 10 at row y and 5.5 at row y-1 give "10.00" and
                        ' "15.50".
                        PreviewDataTable.Rows(GrSt).Item("Total Transactions") = (y - GrSt + 1).ToString("0000#")
                        sum = sum + Convert.ToDecimal(PreviewDataTable.Rows(GrSt).Item("Amount"))
                        PreviewDataTable.Rows(GrSt).Item("Total Amount") = sum.ToString("#.00")
                        GrSt = GrSt - 1
                    Loop While GrSt >= 0 AndAlso GrSt1 = PreviewDataTable.Rows(GrSt).Item("I-Group Sequence Number")
                    ' Row GrSt+1 is the earliest row the loop touched and holds the full count and
                    ' sum of this split. Subtracting it from the following row carries only the
                    ' remainder into the next split.
                    If y + 1 < PreviewDataTable.Rows.Count Then
                        PreviewDataTable.Rows(y + 1).Item("Total Transactions") = (Convert.ToInt32(PreviewDataTable.Rows(y + 1).Item("Total Transactions")) - Convert.ToInt32(PreviewDataTable.Rows(GrSt + 1).Item("Total Transactions"))).ToString("0000#")
                        PreviewDataTable.Rows(y + 1).Item("Total Amount") = Convert.ToDecimal((PreviewDataTable.Rows(y + 1).Item("Total Amount"))) - Convert.ToDecimal((PreviewDataTable.Rows(GrSt + 1).Item("Total Amount")))
                    End If
                    ' With GrpIndex back at zero, the next pair change makes it 1 again, so every
                    ' further run of splitIndex pairs gets the same treatment.
                    GrpIndex = 0
                End If
                y = y + 1
            Next
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns True once every write step has run; any failure is rethrown with an "Error on file
    ''' generation" prefix.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        'E-INVOICE

        Dim _tmpOutputData As String = String.Empty
        Dim _allRowsData As String = String.Empty
        Dim _singleRowData As String = String.Empty
        Dim _singleRowDatab As String = String.Empty
        Dim _totalamount As String = String.Empty

        Dim _difference As Integer = 0
        Dim _diff As String = String.Empty
        Dim i As Integer = 0
        Dim _objMasterTemplate As MasterTemplate.MasterTemplateNonFixed
        Dim _enclosureCharacter As String

        Dim OutputTmp As String = ""
        Dim fi As FileInfo
        Dim _fileSplitIndex As Integer = 0
        Dim group1 As String = ""
        Dim Groupindex As Integer = 0

        Try


            If SplitFile = True Then
                ' Val turns the configured sample value into a number, and non-numeric text gives
                ' 0.
                PrepareDatatoGenerateFile(Val(TblBankFields("File Split Index").BankSampleValue))
            End If


            ' The exact runtime type is compared, so a class derived from MasterTemplateNonFixed
            ' is rejected as well.
            If _objMaster.GetType = GetType(MasterTemplate.MasterTemplateNonFixed) Then
                _objMasterTemplate = _objMaster
            Else
                Throw New Exception("Invalid master Template")
            End If

            If HelperModule.IsNothingOrEmptyString(_objMasterTemplate.EnclosureCharacter) Then
                _enclosureCharacter = ""
            Else
                _enclosureCharacter = _objMasterTemplate.EnclosureCharacter.Trim
            End If

            Groupindex = 1
            _fileSplitIndex = 1

            group1 = _PreviewTable.Rows(0).Item("I-Transaction Sequence Number")

            For Each PreviewRow As DataRow In _PreviewTable.Rows

                ' The three buffers are cleared for each row: _allRowsData holds the group record,
                ' _singleRowData the transaction record, and _singleRowDatab the invoice record.
                _allRowsData = String.Empty
                _singleRowData = String.Empty
                _singleRowDatab = String.Empty

                ' The order of TblBankFields decides the column order in each record. Fields whose
                ' Detail is "NO" are left out, and so are the two control fields.
                For Each _columnName As String In TblBankFields.Keys
                    If TblBankFields(_columnName).Detail.ToUpper <> "NO" AndAlso Not _columnName.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso Not _columnName.Equals("Grouping Field", StringComparison.InvariantCultureIgnoreCase) Then
                        Select Case _columnName.ToUpper
                            Case "GROUP RECORD ID", "GROUP SEQUENCE NUMBER", "GROUP NAME", "VALUE DATE", "DEBIT TYPE", "CONFIDENTIAL", "SETTLEMENT ACCOUNT NO.", "CURRENCY", "TOTAL TRANSACTIONS", "TOTAL AMOUNT"
                                ' When all four group key fields are blank, the row has no group
                                ' record. Continue For moves on to the next bank field, so each
                                ' remaining group field is skipped the same way.
                                If PreviewRow("GROUP RECORD ID").ToString.Trim = "" AndAlso PreviewRow("GROUP SEQUENCE NUMBER").ToString.Trim = "" _
                                AndAlso PreviewRow("VALUE DATE").ToString.Trim = "" AndAlso PreviewRow("DEBIT TYPE").ToString.Trim = "" Then
                                    _allRowsData = ""
                                    Continue For
                                Else
                                    If _columnName.ToUpper = "TOTAL AMOUNT" Then
                                        Dim amount As Decimal = Math.Abs(Convert.ToDecimal(PreviewRow("Total Amount").ToString()))
                                        ' Only INR and MYR amounts are rewritten, rounded to two
                                        ' places with at least one digit before the point. For
                                        ' example, 1234.5 becomes "1234.50" and 0.456 becomes
                                        ' "0.46".
                                        Select Case PreviewRow("Currency").ToString().ToUpper()
                                            Case "INR"
                                                PreviewRow("Total Amount") = Math.Round(Convert.ToDecimal(PreviewRow("Total Amount").ToString()), 2).ToString("############0.00")
                                            Case "MYR"
                                                PreviewRow("Total Amount") = Math.Round(Convert.ToDecimal(PreviewRow("Total Amount").ToString()), 2).ToString("############0.00")
                                        End Select
                                    End If

                                    ' Values are joined with commas. When an enclosure character
                                    ' is set, each value is wrapped in it, so a and b with a
                                    ' double quote give "a","b".
                                    If _enclosureCharacter.Trim = String.Empty Then
                                        If _allRowsData = "" Then
                                            _allRowsData &= PreviewRow(_columnName).ToString
                                        Else
                                            _allRowsData = _allRowsData & "," & PreviewRow(_columnName).ToString
                                        End If
                                    Else
                                        If _allRowsData = "" Then
                                            _allRowsData = _allRowsData & _enclosureCharacter & PreviewRow(_columnName).ToString & _enclosureCharacter
                                        Else
                                            _allRowsData = _allRowsData & "," & _enclosureCharacter & PreviewRow(_columnName).ToString & _enclosureCharacter
                                        End If
                                    End If
                                End If

                            Case "INVOICE RECORD ID", "I-GROUP SEQUENCE NUMBER", "I-TRANSACTION SEQUENCE NUMBER", "INVOICE SEQUENCE NUMBER", "INVOICE NUMBER", "INVOICE DATE", "INVOICE DESCRIPTION", "INVOICE AMOUNT", "TDS AMOUNT", "DISCOUNT AMOUNT", "NET AMOUNT", "RESERVE1", "RESERVE2"
                                ' The invoice record stays empty when the description, number,
                                ' invoice amount and net amount are all blank.
                                If PreviewRow("Invoice Description").ToString.Trim = "" AndAlso PreviewRow("Invoice Number").ToString.Trim = "" _
                                AndAlso PreviewRow("Invoice Amount").ToString.Trim = "" AndAlso PreviewRow("Net Amount").ToString.Trim = "" Then
                                    _singleRowDatab = ""
                                    Continue For
                                Else
                                    If _enclosureCharacter.Trim = String.Empty Then
                                        If _singleRowDatab = "" Then
                                            _singleRowDatab &= PreviewRow(_columnName).ToString
                                        Else
                                            _singleRowDatab = _singleRowDatab & "," & PreviewRow(_columnName).ToString
                                        End If
                                    Else
                                        If _singleRowDatab = "" Then
                                            _singleRowDatab = _singleRowDatab & _enclosureCharacter & PreviewRow(_columnName).ToString & _enclosureCharacter
                                        Else
                                            _singleRowDatab = _singleRowDatab & "," & _enclosureCharacter & PreviewRow(_columnName).ToString & _enclosureCharacter
                                        End If
                                    End If
                                End If
                            Case Else

                                ' Every bank field not in the two lists above belongs to the
                                ' transaction record, which is dropped when its four key fields
                                ' are blank. This branch has no Continue For, so the blank check
                                ' repeats for each such field.
                                If PreviewRow("TRANS RECORD ID").ToString.Trim = "" AndAlso PreviewRow("TGROUP SEQUENCE NUMBER").ToString.Trim = "" AndAlso PreviewRow("Transaction SEQUENCE NUMBER").ToString.Trim = "" AndAlso PreviewRow("Payment System").ToString.Trim = "" Then
                                    _singleRowData = ""
                                Else
                                    If _enclosureCharacter.Trim = String.Empty Then
                                        If _singleRowData = "" Then
                                            _singleRowData &= PreviewRow(_columnName).ToString
                                        Else
                                            _singleRowData = _singleRowData & "," & PreviewRow(_columnName).ToString
                                        End If
                                    Else
                                        If _singleRowData = "" Then
                                            _singleRowData = _singleRowData & _enclosureCharacter & PreviewRow(_columnName).ToString & _enclosureCharacter
                                        Else
                                            _singleRowData = _singleRowData & "," & _enclosureCharacter & PreviewRow(_columnName).ToString & _enclosureCharacter
                                        End If
                                    End If
                                End If

                        End Select
                    End If
                Next

                If SplitFile = True Then

                    ' A change in the transaction sequence counts as a new group for splitting. i
                    ' is above zero here because row 0 always matches group1, so the i-1 lookup
                    ' stays in range.
                    If group1 <> PreviewRow("I-Transaction Sequence Number") Then
                        Groupindex = Groupindex + 1
                        group1 = PreviewRow("I-Transaction Sequence Number")
                        If PreviewDataTable.Rows(i).Item("I-Group Sequence Number") <> PreviewDataTable.Rows(i - 1).Item("I-Group Sequence Number") Then
                            _fileSplitIndex = _fileSplitIndex + 1
                        End If
                    End If
                End If
                ' On every row but the last, each non-empty record ends with CRLF. The last row
                ' adds no CRLF after its invoice record.
                If Not i = _PreviewTable.Rows.Count - 1 Then 'if it's not the last row.
                    ' A row numbered "00001" starts a group, so its group record is written ahead
                    ' of its transaction and invoice records.
                    If PreviewRow("Transaction Sequence Number").ToString = "00001" Then 'if it's HEADER.

                        ' Groupindex 1 marks the first group of a new split. The buffer, already
                        ' written by the previous split, is cleared so the new file starts with
                        ' this group.
                        If SplitFile = True And Groupindex = 1 Then
                            _tmpOutputData = ""
                        End If
                        _tmpOutputData &= _allRowsData & IIf(_allRowsData = "", "", vbCrLf)

                        _tmpOutputData &= _singleRowData & IIf(_singleRowData.Trim = String.Empty, "", vbCrLf) & _singleRowDatab & IIf(_singleRowDatab.Trim = String.Empty, "", vbCrLf)

                    Else
                        ' Once a split has been written, the first row of a new split that is not
                        ' "00001" reopens the buffer with this row's group record, which may be
                        ' empty.
                        If _difference > 0 And Groupindex = 1 Then
                            _tmpOutputData = ""
                            _tmpOutputData &= _allRowsData & IIf(_allRowsData = "", "", vbCrLf)
                        End If
                        ' The transaction record gets a CRLF only when it is non-empty and does
                        ' not already end with one.
                        _tmpOutputData &= IIf(_singleRowData.EndsWith(vbCrLf), _singleRowData, IIf(_singleRowData.Trim = String.Empty, _singleRowData, _singleRowData & vbCrLf)) & _singleRowDatab & IIf(_singleRowDatab.Trim = String.Empty, "", vbCrLf)

                    End If

                ElseIf PreviewRow("Transaction Sequence Number").ToString = "00001" Then
                    If SplitFile = True And Groupindex = 1 Then
                        _tmpOutputData = ""
                    End If
                    _tmpOutputData &= _allRowsData & IIf(_allRowsData = "", "", vbCrLf)
                    _tmpOutputData &= _singleRowData & IIf(_singleRowData.Trim = String.Empty, "", vbCrLf) & _singleRowDatab
                Else

                    If _difference > 0 And Groupindex = 1 Then
                        _tmpOutputData = ""
                        _tmpOutputData &= _allRowsData & IIf(_allRowsData = "", "", vbCrLf)
                    End If
                    _tmpOutputData &= _singleRowData & IIf(_singleRowData.Trim = String.Empty, "", vbCrLf) & _singleRowDatab


                End If


                If SplitFile = True Then
                    ' Reaching the configured number of groups closes the current split.
                    ' _difference counts the files written so far and drives the numbered names.
                    If Groupindex = Val(TblBankFields("File Split Index").BankSampleValue) Then
                        _difference = _difference + 1
                        ' The header keeps its first 16 characters and gets the quoted split
                        ' counter appended, so 3 becomes "00003" in quotes. Remove throws if
                        ' _Header has fewer than 16 characters.
                        _Header = _Header.Remove(16)
                        _Header = _Header & """" & _fileSplitIndex.ToString("0000#") & """"
                        ' The last CRLF is dropped so the split file ends on its final record.
                        _tmpOutputData = IIf(_tmpOutputData.EndsWith(vbCrLf), _tmpOutputData.Remove(_tmpOutputData.Length - 2), _tmpOutputData)

                        _tmpOutputData = _Header & vbCrLf & _tmpOutputData
                        ' The first split turns "out.txt" into "out_1.txt". Later splits strip the
                        ' previous suffix, e.g. "_1.txt", and give "out_2.txt".
                        _outputFile = IIf(_difference = 1, _outputFile.Remove(_outputFile.Length - 4) & "_" & _difference.ToString & ".txt", _outputFile.Remove(_outputFile.Length - 5 - (_difference - 1).ToString.Length) & "_" & _difference.ToString & ".txt")
                        If _objMasterTemplate.EncryptCustomerOutputFile Then         'encrypt output file checking
                            ' out_2.txt becomes out_2_tmp.txt. The plain text is saved there
                            ' first, and only the encrypted result takes the final name.
                            OutputTmp = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                            If SaveTextToFile(_tmpOutputData, OutputTmp) Then
                                Try
                                    ' Finally removes the temporary plain-text file whether or not
                                    ' encryption succeeds. When SaveTextToFile returns False,
                                    ' nothing is encrypted.
                                    EncryptNormalOutput(IIf(HelperModule.GCP_INV_COUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase), GnuPG147, GIROENGnu147), OutputTmp, _outputFile, HelperModule.GCP_INV_COUNTRY) 'encrypt output file
                                Finally
                                    Dim f1 = New FileInfo(OutputTmp)
                                    If f1.Exists Then
                                        f1.Delete()
                                    End If
                                End Try
                            End If
                        Else
                            SaveTextToFile(_tmpOutputData, _outputFile)
                        End If
                        ' Groupindex restarts at 0, so the next transaction change makes it 1 and
                        ' clears the buffer at the next group start.
                        Groupindex = 0
                        _fileSplitIndex = 1

                    End If
                End If

                i = i + 1
            Next

            ' Rows left after the last split go into one more numbered file with its own header
            ' counter. Without any split, the original file name and header are used unchanged.
            If _difference > 0 Then
                _difference = _difference + 1
                ' Dropping the previous number and ".txt", so after
                ' "out_2.txt" the remaining rows go to "out_3.txt".
                _outputFile = _outputFile.Remove(_outputFile.Length - 4 - (_difference - 1).ToString.Length) & _difference.ToString & ".txt"
                _Header = _Header.Remove(16)
                _Header = _Header & """" & _fileSplitIndex.ToString("0000#") & """"
            End If


            ' The header is always the first line. This buffer is not trimmed, so it ends however
            ' the last row left it.
            _tmpOutputData = _Header & vbCrLf & _tmpOutputData
            ' Uses the same temporary-file and encryption steps as the split write above.
            If _objMasterTemplate.EncryptCustomerOutputFile Then         'encrypt output file checking
                OutputTmp = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                If SaveTextToFile(_tmpOutputData, OutputTmp) Then
                    Try
                        EncryptNormalOutput(IIf(HelperModule.GCP_INV_COUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase), GnuPG147, GIROENGnu147), OutputTmp, _outputFile, HelperModule.GCP_INV_COUNTRY) 'encrypt output file
                    Finally
                        Dim f1 = New FileInfo(OutputTmp)
                        If f1.Exists Then
                            f1.Delete()
                        End If
                    End Try
                End If
            Else
                SaveTextToFile(_tmpOutputData, _outputFile)
            End If

            GenerateFile = True

        Catch ex As Exception
            ' Wraps any failure, including the "Invalid master Template" check, in a new exception
            ' that carries only the original message.
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try

    End Function
End Class
