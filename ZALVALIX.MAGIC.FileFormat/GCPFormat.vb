' Turns an imported payment table (_PreviewTable) into a comma-separated text file of group lines
' and transaction lines, with rules for India, Malaysia, the Philippines and Vietnam chosen by
' GCPCOUNTRY. GenerateOutputFormat or GenerateOutputFormat1 sorts rows by group name and stamps
' record IDs, five-digit group and transaction numbers and running counts and sums. Validate then
' applies the country rules, collects FileFormatError entries in _ValidationErrors, and calls
' UpdateGroupTotal to spread each group's final count and total to all its rows. FormatOutput and
' GenerateFile format amounts per currency and write the text, splitting more than 5000 rows into
' up to three files and optionally encrypting each one. _Header must be built before Validate or
' GenerateFile runs, because both keep its first 16 characters and rewrite the rest.
Imports System.Text
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Windows.Forms

Public Class GCPFormat
    Inherits BaseFileFormat

    'Define mandatory fields 
    Private MandatoryFields() As String = {ImportTemplateFields.ValueDate, _
                                           ImportTemplateFields.DebitType, _
                                           ImportTemplateFields.Confidential, _
                                           ImportTemplateFields.SettlementAccountNo, _
                                           ImportTemplateFields.CurrencyCode, _
                                           ImportTemplateFields.PaymentSystem, _
                                           ImportTemplateFields.Amount, _
                                           ImportTemplateFields.BeneficiaryAccountNo, _
                                           ImportTemplateFields.BeneficiaryName, _
                                           ImportTemplateFields.BeneficiaryBankCode}

    ''' <summary>
    ''' Name of the amount column, returned by AmountFieldName and read directly by
    ''' GenerateConsolidatedData and ConversionValidation. Consolidation therefore sums, and the
    ''' pre-generation check validates, ImportTemplateFields.Amount.
    ''' </summary>
    Private Shared _amountFieldName As String = ImportTemplateFields.Amount

    'Added 02 May 2022
    Private Shared _splitFile As Boolean = False
    ''' <summary>
    ''' The value lives in one Shared field, so setting it through the class changes it for every
    ''' GCPFormat instance in the process.
    ''' </summary>
    Public Shared Property SplitFile() As Boolean
        Get
            Return _splitFile
        End Get
        Set(ByVal Value As Boolean)
            _splitFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Free-text fields that TrimData cuts to their bank-field DataLength. Both email fields are on
    ''' the list, so they first get the separator-aware 150-character cut in TrimData and then the
    ''' generic length cut.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {ImportTemplateFields.GroupName, _
                                                      ImportTemplateFields.CustomerReference, _
                                                      ImportTemplateFields.BeneficiaryShortName, _
                                                      ImportTemplateFields.BeneficiaryAddress, _
                                                      ImportTemplateFields.PurposeOfRemittance, _
                                                      ImportTemplateFields.ContentsIndia, _
                                                      ImportTemplateFields.BeneficiaryEmailAddressIndia, _
                                                      ImportTemplateFields.MessageToBeneficiary, _
                                                      ImportTemplateFields.Contents, _
                                                      ImportTemplateFields.EmailAddress, _
                                                      ImportTemplateFields.Other1, _
                                                      ImportTemplateFields.Other2, _
                                                      ImportTemplateFields.Other3, _
                                                      ImportTemplateFields.Other4, _
                                                      ImportTemplateFields.Other5, _
                                                      ImportTemplateFields.Other6, _
                                                      ImportTemplateFields.Other7, _
                                                      ImportTemplateFields.Other8, _
                                                      ImportTemplateFields.Other9, _
                                                      ImportTemplateFields.Other10, _
                                                      ImportTemplateFields.Other11, _
                                                      ImportTemplateFields.Other12, _
                                                      ImportTemplateFields.Other13, _
                                                      ImportTemplateFields.Other14, _
                                                      ImportTemplateFields.Other15, _
                                                      ImportTemplateFields.Other16, _
                                                      ImportTemplateFields.Other17, _
                                                      ImportTemplateFields.Other18, _
                                                      ImportTemplateFields.Other19, _
                                                      ImportTemplateFields.Other20, _
                                                      ImportTemplateFields.BeneficiaryID, _
                                                      ImportTemplateFields.OtherPaymentDetails}

    'Added 08 Nov 2024
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    ''' <summary>
    ''' Fields returned by EditableFields. _validreferencefields holds the same entries, and
    ''' _validgroupbyFields is this list plus ConsolidateField.
    ''' </summary>
    Private Shared _editableFields() As String = { _
                                                 ImportTemplateFields.GroupRecordID, _
                                                 ImportTemplateFields.GroupSequenceNumber, _
                                                 ImportTemplateFields.GroupName, _
                                                 ImportTemplateFields.ValueDate, _
                                                 ImportTemplateFields.DebitType, _
                                                 ImportTemplateFields.Confidential, _
                                                 ImportTemplateFields.SettlementAccountNo, _
                                                 ImportTemplateFields.CurrencyCode, _
                                                 ImportTemplateFields.TotalTransactions, _
                                                 ImportTemplateFields.TotalAmount, _
                                                 ImportTemplateFields.TransRecordID, _
                                                 ImportTemplateFields.TGroupSequenceNumber, _
                                                 ImportTemplateFields.TransactionSequenceNumber, _
                                                 ImportTemplateFields.PaymentSystem, _
                                                 ImportTemplateFields.Amount, _
                                                 ImportTemplateFields.CustomerReference, _
                                                 ImportTemplateFields.BeneficiaryAccountNo, _
                                                 ImportTemplateFields.BeneficiaryName, _
                                                 ImportTemplateFields.BeneficiaryShortName, _
                                                 ImportTemplateFields.BeneficiaryAddress, _
                                                 ImportTemplateFields.BeneficiaryBankCode, _
                                                 ImportTemplateFields.PurposeOfRemittance, _
                                                 ImportTemplateFields.SegmentCode, _
                                                 ImportTemplateFields.IdentificationType, _
                                                 ImportTemplateFields.IdentificationNumber, _
                                                 ImportTemplateFields.BeneficiaryID, _
                                                 ImportTemplateFields.OtherPaymentDetails, _
                                                 ImportTemplateFields.RecipientReference, _
                                                 ImportTemplateFields.BeneficiaryEmailAddressIndia, _
                                                 ImportTemplateFields.ContentsIndia, _
                                                 ImportTemplateFields.MessageToBeneficiary, _
                                                 ImportTemplateFields.InformationToRemittingBank, _
                                                 ImportTemplateFields.EmailAddress, _
                                                 ImportTemplateFields.Contents, _
                                                 ImportTemplateFields.Other1, _
                                                 ImportTemplateFields.Other2, _
                                                 ImportTemplateFields.Other3, _
                                                 ImportTemplateFields.Other4, _
                                                 ImportTemplateFields.Other5, _
                                                 ImportTemplateFields.Other6, _
                                                 ImportTemplateFields.Other7, _
                                                 ImportTemplateFields.Other8, _
                                                 ImportTemplateFields.Other9, _
                                                 ImportTemplateFields.Other10, _
                                                 ImportTemplateFields.Other11, _
                                                 ImportTemplateFields.Other12, _
                                                 ImportTemplateFields.Other13, _
                                                 ImportTemplateFields.Other14, _
                                                 ImportTemplateFields.Other15, _
                                                 ImportTemplateFields.Other16, _
                                                 ImportTemplateFields.Other17, _
                                                 ImportTemplateFields.Other18, _
                                                 ImportTemplateFields.Other19, _
                                                 ImportTemplateFields.Other20 _
                                                }
                                                 
    ''' <summary>
    ''' Returns the Shared array itself rather than a copy, so a caller that changes an element
    ''' changes it for every user of GCPFormat.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    ''' <summary>
    ''' Name reported to the base class for this format. The Shared OutputFormatString below returns
    ''' the same text for callers that have no instance.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "GCP"
        End Get
    End Property

    ''' <summary>
    ''' Fields allowed as group-by keys in GenerateConsolidatedData. ConsolidateField appears only
    ''' in this list, so consolidation can group on that column but can never use it as a reference
    ''' field.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {ImportTemplateFields.GroupRecordID, _
                                                   ImportTemplateFields.GroupSequenceNumber, _
                                                   ImportTemplateFields.GroupName, _
                                                   ImportTemplateFields.ValueDate, _
                                                   ImportTemplateFields.DebitType, _
                                                   ImportTemplateFields.Confidential, _
                                                   ImportTemplateFields.SettlementAccountNo, _
                                                   ImportTemplateFields.CurrencyCode, _
                                                   ImportTemplateFields.TotalTransactions, _
                                                   ImportTemplateFields.TotalAmount, _
                                                   ImportTemplateFields.TransRecordID, _
                                                   ImportTemplateFields.TGroupSequenceNumber, _
                                                   ImportTemplateFields.TransactionSequenceNumber, _
                                                   ImportTemplateFields.PaymentSystem, _
                                                   ImportTemplateFields.Amount, _
                                                   ImportTemplateFields.CustomerReference, _
                                                   ImportTemplateFields.BeneficiaryAccountNo, _
                                                   ImportTemplateFields.BeneficiaryName, _
                                                   ImportTemplateFields.BeneficiaryShortName, _
                                                   ImportTemplateFields.BeneficiaryAddress, _
                                                   ImportTemplateFields.BeneficiaryBankCode, _
                                                   ImportTemplateFields.PurposeOfRemittance, _
                                                   ImportTemplateFields.SegmentCode, _
                                                   ImportTemplateFields.IdentificationType, _
                                                   ImportTemplateFields.IdentificationNumber, _
                                                   ImportTemplateFields.BeneficiaryID, _
                                                   ImportTemplateFields.OtherPaymentDetails, _
                                                   ImportTemplateFields.RecipientReference, _
                                                   ImportTemplateFields.BeneficiaryEmailAddressIndia, _
                                                   ImportTemplateFields.ContentsIndia, _
                                                   ImportTemplateFields.MessageToBeneficiary, _
                                                   ImportTemplateFields.InformationToRemittingBank, _
                                                   ImportTemplateFields.EmailAddress, _
                                                   ImportTemplateFields.Contents, _
                                                   ImportTemplateFields.Other1, _
                                                   ImportTemplateFields.Other2, _
                                                   ImportTemplateFields.Other3, _
                                                   ImportTemplateFields.Other4, _
                                                   ImportTemplateFields.Other5, _
                                                   ImportTemplateFields.Other6, _
                                                   ImportTemplateFields.Other7, _
                                                   ImportTemplateFields.Other8, _
                                                   ImportTemplateFields.Other9, _
                                                   ImportTemplateFields.Other10, _
                                                   ImportTemplateFields.Other11, _
                                                   ImportTemplateFields.Other12, _
                                                   ImportTemplateFields.Other13, _
                                                   ImportTemplateFields.Other14, _
                                                   ImportTemplateFields.Other15, _
                                                   ImportTemplateFields.Other16, _
                                                   ImportTemplateFields.Other17, _
                                                   ImportTemplateFields.Other18, _
                                                   ImportTemplateFields.Other19, _
                                                   ImportTemplateFields.Other20, _
                                                   ImportTemplateFields.ConsolidateField}


    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    ''' <summary>
    ''' Fields whose values GenerateConsolidatedData may join, comma-separated, into a consolidated
    ''' row. The list matches _editableFields entry for entry.
    ''' </summary>
    Private Shared _validreferencefields() As String = {ImportTemplateFields.GroupRecordID, _
                                                       ImportTemplateFields.GroupSequenceNumber, _
                                                       ImportTemplateFields.GroupName, _
                                                       ImportTemplateFields.ValueDate, _
                                                       ImportTemplateFields.DebitType, _
                                                       ImportTemplateFields.Confidential, _
                                                       ImportTemplateFields.SettlementAccountNo, _
                                                       ImportTemplateFields.CurrencyCode, _
                                                       ImportTemplateFields.TotalTransactions, _
                                                       ImportTemplateFields.TotalAmount, _
                                                       ImportTemplateFields.TransRecordID, _
                                                       ImportTemplateFields.TGroupSequenceNumber, _
                                                       ImportTemplateFields.TransactionSequenceNumber, _
                                                       ImportTemplateFields.PaymentSystem, _
                                                       ImportTemplateFields.Amount, _
                                                       ImportTemplateFields.CustomerReference, _
                                                       ImportTemplateFields.BeneficiaryAccountNo, _
                                                       ImportTemplateFields.BeneficiaryName, _
                                                       ImportTemplateFields.BeneficiaryShortName, _
                                                       ImportTemplateFields.BeneficiaryAddress, _
                                                       ImportTemplateFields.BeneficiaryBankCode, _
                                                       ImportTemplateFields.PurposeOfRemittance, _
                                                       ImportTemplateFields.SegmentCode, _
                                                       ImportTemplateFields.IdentificationType, _
                                                       ImportTemplateFields.IdentificationNumber, _
                                                       ImportTemplateFields.BeneficiaryID, _
                                                       ImportTemplateFields.OtherPaymentDetails, _
                                                       ImportTemplateFields.RecipientReference, _
                                                       ImportTemplateFields.BeneficiaryEmailAddressIndia, _
                                                       ImportTemplateFields.ContentsIndia, _
                                                       ImportTemplateFields.MessageToBeneficiary, _
                                                       ImportTemplateFields.InformationToRemittingBank, _
                                                       ImportTemplateFields.EmailAddress, _
                                                       ImportTemplateFields.Contents, _
                                                       ImportTemplateFields.Other1, _
                                                       ImportTemplateFields.Other2, _
                                                       ImportTemplateFields.Other3, _
                                                       ImportTemplateFields.Other4, _
                                                       ImportTemplateFields.Other5, _
                                                       ImportTemplateFields.Other6, _
                                                       ImportTemplateFields.Other7, _
                                                       ImportTemplateFields.Other8, _
                                                       ImportTemplateFields.Other9, _
                                                       ImportTemplateFields.Other10, _
                                                       ImportTemplateFields.Other11, _
                                                       ImportTemplateFields.Other12, _
                                                       ImportTemplateFields.Other13, _
                                                       ImportTemplateFields.Other14, _
                                                       ImportTemplateFields.Other15, _
                                                       ImportTemplateFields.Other16, _
                                                       ImportTemplateFields.Other17, _
                                                       ImportTemplateFields.Other18, _
                                                       ImportTemplateFields.Other19, _
                                                       ImportTemplateFields.Other20}

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validreferencefields
        End Get
    End Property
    '--------------------------------------------------------------------------------------
    'Procedure  : OutputFormatString
    'Purpose    : Output format string
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Public Shared Function OutputFormatString() As String
        ' Shared so the format name is available without creating an instance; it matches
        ' FileFormatName.
        Return "GCP"
    End Function

    '--------------------------------------------------------------------------------------
    'Procedure  : ApplyValueDate
    'Purpose    : Set Value Date to Current Date 
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Protected Overrides Sub ApplyValueDate()
        ' Overwrites the value date of every row with the single ValueDate setting, formatted with
        ' the ValueDate bank field's DateFormat. Upper-case D and Y become d and y because .NET
        ' custom date formats read dd and yyyy as day and year, while upper-case D and Y are not
        ' day or year specifiers there. A template format DDMMYYYY therefore becomes ddMMyyyy. MM
        ' stays upper case because lower-case mm means minutes.
        Dim objrows As IEnumerator

        Try

            objrows = _PreviewTable.Rows.GetEnumerator
            Do While objrows.MoveNext = True
                Dim objrow As DataRow = CType(objrows.Current, DataRow)
                ' Formatting with the fixed en-US culture keeps digits and any month names
                ' independent of the machine's regional settings.
                objrow(ImportTemplateFields.ValueDate) = ValueDate.ToString(TblBankFields(ImportTemplateFields.ValueDate).DateFormat.Replace("D", "d").Replace("Y", "y"), HelperModule.enUSCulture)
            Loop

        Catch ex As Exception
            ' Any failure while reading the format or writing a row is reported as MagicException,
            ' with the original message appended.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    'Procedure  : GenerateHeader
    'Purpose    : Generate header from the header fields of the last record
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Protected Overrides Sub GenerateHeader()
        ' Builds _Header from the last row of _PreviewTable. Each bank field flagged Header adds
        ' its value in double quotes followed by a comma, in TblBankFields order. Two header
        ' fields holding 0001 and 00003 give "0001","00003", before the trim below removes the
        ' final comma.
        Dim quote As String = """"

        Try
            _Header = String.Empty
            For Each bankField As MapBankField In TblBankFields.Values
                If bankField.Header Then
                    ' Reading the last row means header values such as the group number reflect
                    ' the final row after sorting and renumbering. An empty table makes the index
                    ' -1, and the lookup fails into the Catch below.
                    _Header += quote & _PreviewTable.Rows(_PreviewTable.Rows.Count - 1)(bankField.BankField).ToString & quote & ","
                End If
            Next

            ' Removes the last two characters, the closing quote and the trailing comma, then
            ' restores the quote, so the header ends with a quote and has no trailing comma. With
            ' no header fields, _Header stays empty and this step is skipped.
            If _Header.EndsWith(",") Then
                _Header = _Header.Remove(Header.Length - 2) & quote
            End If

        Catch ex As Exception
            ' Rewraps any failure as a plain Exception, so callers catching MagicException do not
            ' see header errors that way.
            Throw New Exception("Error on generating File Record : " & ex.Message.ToString)
        End Try
    End Sub

    '----------------------------------------------------------------
    'Procedure  : PrepareDatatoGenerateFile()
    'Purpose    : Renumber groups and totals for split output files
    'Date       : 16 July 19
    'Change     :
    '-----------------------------------------------------------------
    Public Function PrepareDatatoGenerateFile(ByVal startRecord As Integer) As Boolean


        ' Renumbers the rows from startRecord onward, and for startRecord 10000 also rows 5000 to
        ' 9999, so each output chunk restarts its group and transaction numbers at 00001 and
        ' carries chunk-local TotalTransactions, TotalAmount and TotalInstructions. GenerateFile
        ' calls it with 5000 or 10000, matching its split points. It relies on
        ' GenerateOutputFormat having sorted rows by group name and numbered groups from 00001, so
        ' each group's rows sit together. Exceptions are caught and discarded, and GenerateFile
        ' does not read the Boolean result, so generation continues with whatever renumbering
        ' finished.
        Dim CurrentGroupID As Integer = 0
        Dim currentindex As Integer = 0
        Dim CurrentDetailID As Integer = 0
        Dim UniqueGroupValue As String = ""
        Dim groupamount As Double = 0
        'Added 17 April 2022
        Dim groups As String = ""
        Try

            'Get Each Unique Value from Group Sequence Number
            If (startRecord = 10000) Then
                ' Row 5000 starts the second chunk, and its original group number seeds the
                ' comparison. Rows 5000 to 9999 get temporary numbers from 5001 upward, so they
                ' can be told apart from rows before index 5000, which keep numbers no higher than
                ' 05000.
                UniqueGroupValue = _PreviewTable.Rows(5000)(ImportTemplateFields.GroupSequenceNumber).ToString
                groups = UniqueGroupValue
                ' Example: if rows 5000 to 5002 share original group 00042 and row 5003 starts
                ' 00043, the first three get 05001 with detail numbers 00001 to 00003, and row
                ' 5003 gets 05002 with detail 00001.
                CurrentGroupID = 5001
                For currentindex = 5000 To 9999
                    If groups = _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber).ToString Then
                        CurrentDetailID += 1
                        ' The format 0000# pads to five digits, so 5001 is written 05001 and 7 is
                        ' written 00007. TGroupSequenceNumber is kept equal to the group number so
                        ' the transaction part carries the same group.
                        _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                        _PreviewTable.Rows(currentindex)(ImportTemplateFields.TGroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                        _PreviewTable.Rows(currentindex)(ImportTemplateFields.TransactionSequenceNumber) = (CurrentDetailID).ToString("0000#")


                    Else

                        'Update Group ID by one
                        CurrentGroupID += 1
                        ' A different original number starts the next temporary group. The detail
                        ' number restarts at 1, and the running amount restarts at 0.
                        groups = _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber).ToString
                        'Update Detail ID by one
                        CurrentDetailID = 1
                        _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                        _PreviewTable.Rows(currentindex)(ImportTemplateFields.TGroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                        _PreviewTable.Rows(currentindex)(ImportTemplateFields.TransactionSequenceNumber) = (CurrentDetailID).ToString("0000#")
                        groupamount = 0
                    End If
                    'Total Transaction
                    groupamount += _PreviewTable.Rows(currentindex)(ImportTemplateFields.Amount)
                    ' groupamount is the running sum inside the current temporary group, so each
                    ' row's TotalAmount is cumulative and the group's last row holds the sum of
                    ' its rows in this chunk.
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.TotalAmount) = groupamount

                Next
            End If

            Dim strFilter As String = String.Empty
            Dim rowView As DataView
            rowView = _PreviewTable.DefaultView
            Dim totaltransaction As Integer = 0
            If (startRecord = 10000) Then
                ' Row 4999 is the last row of the first chunk and keeps its original number. This
                ' filter therefore selects the first chunk's last group, whose rows before index
                ' 5000 still carry that number.
                strFilter = "[" & ImportTemplateFields.GroupSequenceNumber & "] = '" & _PreviewTable.Rows(4999)(ImportTemplateFields.GroupSequenceNumber).ToString & "'"
                rowView.RowFilter = strFilter
                totaltransaction = rowView.Count
                If rowView.Count > 0 Then
                    For Each dv As DataRowView In rowView


                        ' These rows get a count limited to the first chunk. Their TotalAmount is
                        ' reduced by whatever value groupamount holds after the loop above.
                        dv(ImportTemplateFields.TotalTransactions) = (totaltransaction).ToString("0000#")
                        dv(ImportTemplateFields.TotalAmount) = Convert.ToDouble(dv(ImportTemplateFields.TotalAmount).ToString) - groupamount
                        ' Original numbering starts at 00001 and rises by one per group, so row
                        ' 4999's number equals the count of groups in the first chunk.
                        dv(ImportTemplateFields.TotalInstructions) = _PreviewTable.Rows(4999)(ImportTemplateFields.GroupSequenceNumber).ToString


                    Next

                End If
                ' Row 9999 is the last row of the second chunk and carries the highest temporary
                ' number. For example, 05012 gives 5012, and the loop visits 5001 to 5012.
                CurrentGroupID = Convert.ToInt32(_PreviewTable.Rows(9999)(ImportTemplateFields.GroupSequenceNumber).ToString)

                For currentindex = 5001 To CurrentGroupID
                    strFilter = "[" & ImportTemplateFields.GroupSequenceNumber & "] = '" & (currentindex).ToString("0000#") & "'"
                    rowView.RowFilter = strFilter

                    totaltransaction = rowView.Count
                    If rowView.Count > 0 Then
                        For Each dv As DataRowView In rowView
                            ' Mod 5000 maps temporary numbers back to chunk-local ones: 5001
                            ' becomes 00001, and 5012 becomes 00012.
                            dv(ImportTemplateFields.GroupSequenceNumber) = (currentindex Mod 5000).ToString("0000#")
                            dv(ImportTemplateFields.TGroupSequenceNumber) = dv(ImportTemplateFields.GroupSequenceNumber)
                            dv(ImportTemplateFields.TotalTransactions) = (totaltransaction).ToString("0000#")
                            ' Every row of the group receives the TotalAmount of the view's last
                            ' row, which the running sum above makes the group's chunk total when
                            ' the view keeps table order.
                            dv(ImportTemplateFields.TotalAmount) = rowView(rowView.Count - 1)(ImportTemplateFields.TotalAmount)
                            dv(ImportTemplateFields.TotalInstructions) = _PreviewTable.Rows(9999)(ImportTemplateFields.GroupSequenceNumber).ToString
                        Next


                    End If

                Next
            End If

            ' This pass covers the final chunk. It uses the same scheme as above, with temporary
            ' numbers starting at startRecord + 1: 05001 upward for 5000, and 10001 upward for
            ' 10000. UniqueGroupValue keeps row startRecord's original number for the filter
            ' further down.
            UniqueGroupValue = _PreviewTable.Rows(startRecord)(ImportTemplateFields.GroupSequenceNumber).ToString
            groups = UniqueGroupValue
            CurrentGroupID = startRecord + 1
            CurrentDetailID = 0
            groupamount = 0
            For currentindex = startRecord To _PreviewTable.Rows.Count - 1
                ' A row whose original number matches the previous row's stays in the current
                ' group and takes the next detail number. A change starts a new temporary group
                ' with detail 00001 and a fresh running amount.
                If groups = _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber).ToString Then
                    CurrentDetailID += 1
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.TGroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.TransactionSequenceNumber) = (CurrentDetailID).ToString("0000#")

                Else

                    'Update Group ID by one
                    CurrentGroupID += 1
                    groups = _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber).ToString
                    'Update Detail ID by one
                    CurrentDetailID = 1
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.GroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.TGroupSequenceNumber) = (CurrentGroupID).ToString("0000#")
                    _PreviewTable.Rows(currentindex)(ImportTemplateFields.TransactionSequenceNumber) = (CurrentDetailID).ToString("0000#")
                    groupamount = 0
                End If
                'Total Transaction
                groupamount += _PreviewTable.Rows(currentindex)(ImportTemplateFields.Amount)
                _PreviewTable.Rows(currentindex)(ImportTemplateFields.TotalAmount) = groupamount

            Next


            ' Rows from startRecord on have been renumbered, so this filter picks the rows that
            ' still carry row startRecord's original value. It rewrites their count, TotalAmount
            ' (reduced by the final groupamount) and TotalInstructions.
            strFilter = "[" & ImportTemplateFields.GroupSequenceNumber & "] = '" & UniqueGroupValue & "'"
            rowView.RowFilter = strFilter
            totaltransaction = rowView.Count
            If rowView.Count > 0 Then
                For Each dv As DataRowView In rowView

                    dv(ImportTemplateFields.TotalTransactions) = (totaltransaction).ToString("0000#")
                    dv(ImportTemplateFields.TotalAmount) = Convert.ToDouble(dv(ImportTemplateFields.TotalAmount).ToString) - groupamount
                    dv(ImportTemplateFields.TotalInstructions) = UniqueGroupValue
                Next

            End If
            ' The last row holds the highest temporary number, so the loop walks every temporary
            ' group from startRecord + 1 up to it.
            CurrentGroupID = Convert.ToInt32(_PreviewTable.Rows(_PreviewTable.Rows.Count - 1)(ImportTemplateFields.GroupSequenceNumber).ToString)
            For currentindex = startRecord + 1 To CurrentGroupID
                strFilter = "[" & ImportTemplateFields.GroupSequenceNumber & "] = '" & (currentindex).ToString("0000#") & "'"
                rowView.RowFilter = strFilter
                totaltransaction = rowView.Count
                If rowView.Count > 0 Then
                    For Each dv As DataRowView In rowView
                        ' Mod startRecord gives chunk-local numbers. With startRecord 10000, group
                        ' 10003 becomes 00003, and a last number of 10007 makes TotalInstructions
                        ' 00007, the chunk's group count.
                        dv(ImportTemplateFields.GroupSequenceNumber) = (currentindex Mod startRecord).ToString("0000#")
                        dv(ImportTemplateFields.TGroupSequenceNumber) = dv(ImportTemplateFields.GroupSequenceNumber)
                        dv(ImportTemplateFields.TotalTransactions) = (totaltransaction).ToString("0000#")
                        dv(ImportTemplateFields.TotalAmount) = rowView(rowView.Count - 1)(ImportTemplateFields.TotalAmount)
                        dv(ImportTemplateFields.TotalInstructions) = (CurrentGroupID Mod startRecord).ToString("0000#")
                    Next


                End If

            Next
        Catch ex As Exception

        End Try


    End Function

    '--------------------------------------------------------------------------------------
    'Procedure  : GenerateOutputFormat
    'Purpose    : Generate Output Format
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Protected Overrides Sub GenerateOutputFormat()
        ' Prepares every row for output. It stamps the fixed record IDs 0001, 0010 and 0100 and
        ' the creation date, converts cents to whole units when the data model says amounts are
        ' not in dollars, and numbers groups and transactions. It then applies country rules that
        ' set the payment system, blank the fields each country leaves empty, map Vietnam bank
        ' codes, and shorten long accounts for bank code 10000259. Counts and sums written here
        ' are running values; UpdateGroupTotal later gives every row its group's final figures.
        Dim index As Integer = -1
        Dim currentGroupId As Integer = 1
        Dim uniqueGroupValue As String = ""
        Dim transactionCount As Integer = 0
        Dim Totalamount As Decimal = 0
        Dim detailid As Integer = 0

        'Sort Table By Group Name
        Dim tempTable As DataTable
        ' DataView.ToTable returns a new table in sorted order, which replaces _PreviewTable, so
        ' rows with the same group name sit together; the numbering below depends on this. ToTable
        ' also keeps only rows passing any RowFilter still set on the DefaultView. The sort runs
        ' before the Try, so its failures are not rewrapped.
        Dim dvTemp As DataView = _PreviewTable.DefaultView
        dvTemp.Sort = ImportTemplateFields.GroupName
        tempTable = dvTemp.ToTable
        _PreviewTable = tempTable

        Try

            ' Seeding with the first row's name makes that row open group 1. An empty table fails
            ' here and is reported through the final Catch.
            uniqueGroupValue = _PreviewTable.Rows(0)(ImportTemplateFields.GroupName).ToString

            For Each row As DataRow In _PreviewTable.Rows
                index += 1

                'Insert File Creation Date/Time
                row(ImportTemplateFields.FileRecordID) = _
                    "0001"

                ' The creation stamp uses the current time with the value date's layout, lowering
                ' D and Y the same way as ApplyValueDate.
                row(ImportTemplateFields.FileCreationDate) = _
                    Date.Now.ToString(TblBankFields(ImportTemplateFields.ValueDate).DateFormat.Replace("D", "d").Replace("Y", "y"), HelperModule.enUSCulture)

                'Convert from Cents to Dollar
                If Not _DataModel.IsAmountInDollars Then
                    ' Example: 12345 stored in cents becomes 123.45. A non-numeric amount raises
                    ' FormatException, which the Catch below reports as an Amount error for this
                    ' record.
                    row(ImportTemplateFields.Amount) = Convert.ToDecimal(row(ImportTemplateFields.Amount).ToString) / 100
                End If

                'Group Header Record ID for each record
                row(ImportTemplateFields.GroupRecordID) = _
                    "0010"


                'Generate Group Sequence Number (Group by Group Name)
                If uniqueGroupValue <> row(ImportTemplateFields.GroupName) Then

                    ' A new group name opens the next group and resets the count, sum and detail
                    ' number. Names A, A, B give group numbers 00001, 00001, 00002, running counts
                    ' 00001, 00002, 00001, and detail numbers 00001, 00002, 00001.
                    currentGroupId += 1
                    transactionCount = 0
                    Totalamount = 0
                    detailid = 0
                    uniqueGroupValue = row(ImportTemplateFields.GroupName).ToString

                End If

                ' Groups are numbered in sort order from 00001, so the last row holds the highest
                ' number. UpdateGroupTotal and GenerateFile read it from there.
                row(ImportTemplateFields.GroupSequenceNumber) = (currentGroupId).ToString("0000#")

                'Replicate values from Group Header to Transaction Footer
                'Total Transaction
                transactionCount += 1
                row(ImportTemplateFields.TotalTransactions) = _
                    (transactionCount).ToString("0000#")

                 'Total Amount
                Totalamount += Convert.ToDecimal(row(ImportTemplateFields.Amount).ToString)
                ' Running sum as Decimal within the group. Amounts 10.00 and 5.50 leave 10.00 on
                ' the first row and 15.50 on the second.
                row(ImportTemplateFields.TotalAmount) = Totalamount

                'Transaction Detail Record ID 
                row(ImportTemplateFields.TransRecordID) = "0100"
                ' The transaction part repeats the group number, so each transaction line can be
                ' matched to its group line.
                row(ImportTemplateFields.TGroupSequenceNumber) = _
                row(ImportTemplateFields.GroupSequenceNumber)

                detailid += 1
                row(ImportTemplateFields.TransactionSequenceNumber) = _
                    (detailid).ToString("0000#")

                ' India payment system: bank codes starting with BOTM always get 01. Otherwise, an
                ' amount at or above the Amount field's BankSampleValue keeps 01 if the row
                ' already has it and becomes 02 in every other case, while a smaller amount
                ' becomes 01. With a threshold of 500000, an amount of 600000 and a blank payment
                ' system gives 02.
                If GCPCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                    'Transaction Code
                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString.StartsWith("BOTM") Then
                        row(ImportTemplateFields.PaymentSystem) = "01"

                    Else

                        ' Val of an empty BankSampleValue is 0, so every amount is then at or
                        ' above the threshold, and rows other than BOTM keep 01 or become 02.
                        If Val(row(ImportTemplateFields.Amount).ToString) >= Val(TblBankFields(ImportTemplateFields.Amount).BankSampleValue) Then
                            'Long File implemented 
                            If row(ImportTemplateFields.PaymentSystem).ToString.Trim = "01" Then
                                row(ImportTemplateFields.PaymentSystem) = "01"
                            Else
                                row(ImportTemplateFields.PaymentSystem) = "02"
                            End If
                           
                        Else
                            row(ImportTemplateFields.PaymentSystem) = "01"
                        End If
                    End If
                    ' India writes these fields empty. Each country branch blanks a different set
                    ' of fields, so moving a field between countries means editing these lists.
                    row(ImportTemplateFields.SegmentCode) = ""
                    row(ImportTemplateFields.IdentificationType) = ""
                    row(ImportTemplateFields.IdentificationNumber) = ""
                    row(ImportTemplateFields.BeneficiaryID) = ""
                    row(ImportTemplateFields.OtherPaymentDetails) = ""
                    row(ImportTemplateFields.RecipientReference) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                    row(ImportTemplateFields.EmailAddress) = ""
                    row(ImportTemplateFields.Contents) = ""
                ElseIf GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    'Customer Reference
                    row(ImportTemplateFields.CustomerReference) = ""
                    'Beneficiary short Name
                    row(ImportTemplateFields.BeneficiaryShortName) = ""
                    'Beneficiary Address
                    row(ImportTemplateFields.BeneficiaryAddress) = ""
                    'purpose of Remittannce
                    row(ImportTemplateFields.PurposeOfRemittance) = ""

                    row(ImportTemplateFields.BeneficiaryEmailAddressIndia) = ""
                    row(ImportTemplateFields.ContentsIndia) = ""
                    row(ImportTemplateFields.MessageToBeneficiary) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                    If row(ImportTemplateFields.DebitType).ToString.Trim.Length = 0 Then
                        ' Malaysia fills an empty or blank debit type with 0 before validation and
                        ' output.
                        row(ImportTemplateFields.DebitType) = "0"
                    End If
                ElseIf GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The Philippines blanks these fields, including the two India-specific email
                    ' and contents fields.
                    row(ImportTemplateFields.SegmentCode) = ""
                    row(ImportTemplateFields.IdentificationType) = ""
                    row(ImportTemplateFields.IdentificationNumber) = ""
                    row(ImportTemplateFields.BeneficiaryID) = ""
                    row(ImportTemplateFields.OtherPaymentDetails) = ""
                    row(ImportTemplateFields.RecipientReference) = ""
                    row(ImportTemplateFields.BeneficiaryEmailAddressIndia) = ""
                    row(ImportTemplateFields.ContentsIndia) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                ElseIf GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) Then
                    ' accountType stays 0 unless the settlement account is longer than three
                    ' characters and has 639 or 640 at position 0 or 1. For example, 6391234 and
                    ' X6391234 both give 1, 6401234 gives 2, and 1234567 gives 0. The value limits
                    ' the C06 match in the lookup below to that type or 3.
                    Dim accounttype As Integer
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 AndAlso (row(ImportTemplateFields.SettlementAccountNo).ToString.StartsWith("639") Or row(ImportTemplateFields.SettlementAccountNo).ToString.Substring(1, 3) = "639") Then
                        accounttype = 1
                    End If
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 AndAlso (row(ImportTemplateFields.SettlementAccountNo).ToString.StartsWith("640") Or row(ImportTemplateFields.SettlementAccountNo).ToString.Substring(1, 3) = "640") Then
                        accounttype = 2
                    End If
                    ' When LookupFieldCheck returns False for the bank code field, the Vietnam
                    ' table is searched for an entry whose C04 equals the escaped bank code and
                    ' whose C06 is accountType or 3. Its C03 value replaces the bank code, and an
                    ' empty result leaves the code as it was. index + 1 is passed as the record
                    ' number.
                    If Not LookupFieldCheck(ImportTemplateFields.BeneficiaryBankCode) Then
                        Dim bankcodelookup = GetLookupValueGCPVietnam("Vietnam", "", "C03", "C04 ='" & EscapeSingleQuote(row(ImportTemplateFields.BeneficiaryBankCode).ToString) & "' AND C06 in (" & accounttype.ToString & ",3) AND ''", index + 1)
                        If Not String.IsNullOrEmpty(bankcodelookup) Then
                            row(ImportTemplateFields.BeneficiaryBankCode) = bankcodelookup
                        End If
                    End If

                    row(ImportTemplateFields.PurposeOfRemittance) = ""
                    row(ImportTemplateFields.SegmentCode) = ""
                    row(ImportTemplateFields.IdentificationType) = ""
                    row(ImportTemplateFields.IdentificationNumber) = ""
                    row(ImportTemplateFields.BeneficiaryID) = ""
                    row(ImportTemplateFields.OtherPaymentDetails) = ""
                    row(ImportTemplateFields.RecipientReference) = ""
                    row(ImportTemplateFields.BeneficiaryEmailAddressIndia) = ""
                    row(ImportTemplateFields.ContentsIndia) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                End If

                ' Vietnam / India
                If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim = "10000259" And (row(ImportTemplateFields.BeneficiaryAccountNo).ToString.Trim.Length > 17) Then
                    Dim acno = row(ImportTemplateFields.BeneficiaryAccountNo).ToString.Trim
                    row(ImportTemplateFields.BeneficiaryAccountNo) = acno.Substring(acno.Length - 17).PadRight(TblBankFields(ImportTemplateFields.BeneficiaryAccountNo).DataLength.Value, " "c)

                ElseIf row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim = "10000259" And (row(ImportTemplateFields.BeneficiaryAccountNo).ToString.Trim.Length < 17) Then
                    ' The record number is the row's position in the sorted table plus one, which
                    ' may differ from its position in the source file. Unless MagicException
                    ' derives from ArithmeticException or FormatException, the final Catch rewraps
                    ' it with the "Error on generating records" prefix.
                    Throw New MagicException(String.Format("Beneficiary Account No. must be 17 characters [Record {0}]", index + 1))
                End If

            Next
        Catch axm As ArithmeticException
            ' Arithmetic and format errors are reported as Amount errors of the current record
            ' (index + 1), whichever statement raised them.
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", index + 1, "Amount"))
        Catch fex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", index + 1, "Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares rows the same way as GenerateOutputFormat, with these differences: amounts are
    ''' taken as already in whole units (no division by 100), Vietnam bank codes are not looked up,
    ''' and bank code 10000259 accounts are neither shortened nor rejected. The sort also runs
    ''' inside the Try, and GenerateHeader is called at the end, so _Header reflects the prepared
    ''' last row.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        Dim index As Integer = -1
        Dim currentGroupId As Integer = 1
        Dim uniqueGroupValue As String = ""
        Dim transactionCount As Integer = 0
        Dim Totalamount As Decimal = 0
        Dim Transactionid As Integer = 0

        Try


            'Sort Table By Group Name
            Dim tempTable As DataTable
            ' Sorting inside the Try means a failure here is reported through the Catch blocks
            ' below, unlike in GenerateOutputFormat.
            Dim dvTemp As DataView = _PreviewTable.DefaultView
            dvTemp.Sort = ImportTemplateFields.GroupName
            tempTable = dvTemp.ToTable
            _PreviewTable = tempTable

            ' An empty table fails on this lookup and is reported as a generation error.
            uniqueGroupValue = _PreviewTable.Rows(0)(ImportTemplateFields.GroupName).ToString

            For Each row As DataRow In _PreviewTable.Rows
                index += 1

                'Insert File Creation Date/Time
                row(ImportTemplateFields.FileRecordID) = _
                    "0001"

                row(ImportTemplateFields.FileCreationDate) = _
                    Date.Now.ToString(TblBankFields(ImportTemplateFields.ValueDate).DateFormat.Replace("D", "d").Replace("Y", "y"), HelperModule.enUSCulture)

                'Group Header Record ID for each record
                row(ImportTemplateFields.GroupRecordID) = _
                    "0010"

                'Generate Group Sequence Number (Group by Group Name)
                If uniqueGroupValue <> row(ImportTemplateFields.GroupName) Then
                    ' Same numbering rules as GenerateOutputFormat: each change of group name
                    ' opens the next five-digit group and restarts the count, the running sum and
                    ' the transaction number.
                    currentGroupId += 1
                    transactionCount = 0
                    Totalamount = 0
                    Transactionid = 0
                    uniqueGroupValue = row(ImportTemplateFields.GroupName).ToString
                End If
                row(ImportTemplateFields.GroupSequenceNumber) = _
                             (currentGroupId).ToString("0000#")

                'Replicate values from Group Header to Transaction Footer
                'total Transaction
                transactionCount += 1
                row(ImportTemplateFields.TotalTransactions) = _
                    (transactionCount).ToString("0000#")

                ' The amount must already be numeric here. Convert.ToDecimal raises
                ' FormatException otherwise, and it is reported as an Amount error for this
                ' record.
                Totalamount += Convert.ToDecimal(row(ImportTemplateFields.Amount).ToString)
                row(ImportTemplateFields.TotalAmount) = Totalamount

                'Transaction Detail Record ID 
                row(ImportTemplateFields.TransRecordID) = "0100"

                row(ImportTemplateFields.TGroupSequenceNumber) = _
                    row(ImportTemplateFields.GroupSequenceNumber)

                Transactionid += 1
                row(ImportTemplateFields.TransactionSequenceNumber) = _
                    (Transactionid).ToString("0000#")

                If GCPCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                    'Transaction Code
                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString.StartsWith("BOTM") Then
                        row(ImportTemplateFields.PaymentSystem) = "01"

                    Else

                        ' Same India payment-system rule as in GenerateOutputFormat. Because no
                        ' cents conversion happens in this method, the threshold is compared with
                        ' the amount exactly as imported.
                        If Val(row(ImportTemplateFields.Amount).ToString) >= Val(TblBankFields(ImportTemplateFields.Amount).BankSampleValue) Then
                            'Long File implemented 
                            If row(ImportTemplateFields.PaymentSystem).ToString.Trim = "01" Then
                                row(ImportTemplateFields.PaymentSystem) = "01"
                            Else
                                row(ImportTemplateFields.PaymentSystem) = "02"
                            End If
                        Else
                            row(ImportTemplateFields.PaymentSystem) = "01"
                        End If
                    End If
                    ' India output blanks these fields in both preparation methods.
                    row(ImportTemplateFields.SegmentCode) = ""
                    row(ImportTemplateFields.IdentificationType) = ""
                    row(ImportTemplateFields.IdentificationNumber) = ""
                    row(ImportTemplateFields.BeneficiaryID) = ""
                    row(ImportTemplateFields.OtherPaymentDetails) = ""
                    row(ImportTemplateFields.RecipientReference) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                    row(ImportTemplateFields.EmailAddress) = ""
                    row(ImportTemplateFields.Contents) = ""
                ElseIf GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    'Customer Reference
                    row(ImportTemplateFields.CustomerReference) = ""
                    'Beneficiary short Name
                    row(ImportTemplateFields.BeneficiaryShortName) = ""
                    'Beneficiary Address
                    row(ImportTemplateFields.BeneficiaryAddress) = ""
                    'purpose of Remittannce
                    row(ImportTemplateFields.PurposeOfRemittance) = ""

                    ' Malaysia blanks the India-specific fields and, as below, defaults an empty
                    ' debit type to 0.
                    row(ImportTemplateFields.BeneficiaryEmailAddressIndia) = ""
                    row(ImportTemplateFields.ContentsIndia) = ""
                    row(ImportTemplateFields.MessageToBeneficiary) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                    If row(ImportTemplateFields.DebitType).ToString.Trim.Length = 0 Then
                        row(ImportTemplateFields.DebitType) = "0"
                    End If
                ElseIf GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The Philippines blanks the same fields here as in GenerateOutputFormat.
                    row(ImportTemplateFields.SegmentCode) = ""
                    row(ImportTemplateFields.IdentificationType) = ""
                    row(ImportTemplateFields.IdentificationNumber) = ""
                    row(ImportTemplateFields.BeneficiaryID) = ""
                    row(ImportTemplateFields.OtherPaymentDetails) = ""
                    row(ImportTemplateFields.RecipientReference) = ""
                    row(ImportTemplateFields.BeneficiaryEmailAddressIndia) = ""
                    row(ImportTemplateFields.ContentsIndia) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                ElseIf GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) Then

                    ' Vietnam only blanks fields in this method; bank codes keep their imported
                    ' values.
                    row(ImportTemplateFields.PurposeOfRemittance) = ""
                    row(ImportTemplateFields.SegmentCode) = ""
                    row(ImportTemplateFields.IdentificationType) = ""
                    row(ImportTemplateFields.IdentificationNumber) = ""
                    row(ImportTemplateFields.BeneficiaryID) = ""
                    row(ImportTemplateFields.OtherPaymentDetails) = ""
                    row(ImportTemplateFields.RecipientReference) = ""
                    row(ImportTemplateFields.BeneficiaryEmailAddressIndia) = ""
                    row(ImportTemplateFields.ContentsIndia) = ""
                    row(ImportTemplateFields.InformationToRemittingBank) = ""
                End If
            Next
            ' Called after every row is stamped, so the header reads the final values of the last
            ' row. UpdateGroupTotal and GenerateFile need _Header to exist.
            GenerateHeader()
        Catch axm As ArithmeticException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030180"), "Record ", index + 1, "Amount"))
        Catch fex As FormatException
            Throw New MagicException(String.Format(MsgReader.GetString("E09030190"), "Record ", index + 1, "Amount"))
        Catch ex As Exception
            Throw New Exception("Error on generating records : " & ex.Message.ToString)
        End Try
    End Sub
    '--------------------------------------------------------------------------------------
    'Procedure  : ReplaceSWIFTCharacters
    'Purpose    : Replace SWIFT Characters
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Protected Overrides Sub ReplaceSWIFTCharacters()
    End Sub

    '--------------------------------------------------------------------------------------
    'Procedure  : TrimData
    'Purpose    : Trim Data
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Public Overrides Sub TrimData()
        ' Cuts each auto-trimmable field of each row to its bank-field DataLength, with a
        ' separator-aware rule for the two email fields. It then clears _ValidationErrors and
        ' reruns length, mandatory-field and full validation so the list reflects the trimmed
        ' data. The clear must come before those validations; otherwise errors found before
        ' trimming would remain next to the new ones.
        Dim objrows As IEnumerator

        Try

            'Auto Trim Trimmable Fields
            objrows = _PreviewTable.Rows.GetEnumerator
            Do While objrows.MoveNext = True
                Dim objrow As DataRow = CType(objrows.Current, DataRow)

                For Each str As String In AutoTrimmableFields

                    ' Only the two email fields get the 150-character rule. It is applied when
                    ' their value, ignoring outer spaces, is longer than 150 characters.
                    If str = ImportTemplateFields.BeneficiaryEmailAddressIndia OrElse str = ImportTemplateFields.EmailAddress Then
                        Dim indexOfComma As Integer = 0
                        If objrow(str).ToString.Trim.Length > 150 Then

                            'Check If email id terminates through comma or not
                            If objrow(str).ToString.Substring(149, 1) = "," OrElse objrow(str).ToString.Substring(149, 1) = ";" Then
                                ' If the 150th character (index 149) is a comma or semicolon, the
                                ' cut at 150 keeps that separator and ends on a whole address.
                                objrow(str) = objrow(str).ToString.Substring(0, 150)
                            Else
                                objrow(str) = objrow(str).ToString.Substring(0, 150)
                                ' IIf picks whichever separator appears later. LastIndexOf returns
                                ' -1 when a separator is absent, so -1 means there is neither.
                                indexOfComma = IIf(objrow(str).ToString.LastIndexOf(",") > objrow(str).ToString.LastIndexOf(";"), objrow(str).ToString.LastIndexOf(","), objrow(str).ToString.LastIndexOf(";"))
                                ' Example: a 160-character list whose last separator within the
                                ' first 150 characters is at index 120 keeps the first 120
                                ' characters. A list with no separator is emptied instead of
                                ' ending mid-address.
                                If indexOfComma < 0 Then
                                    objrow(str) = ""
                                Else
                                    objrow(str) = objrow(str).ToString.Substring(0, indexOfComma)
                                End If
                            End If
                        End If
                    End If

                    ' The generic cut applies to every auto-trimmable field, including emails
                    ' already shortened above when their DataLength is under 150.
                    If objrow(str).ToString.Length > TblBankFields(str).DataLength.Value Then
                        objrow(str) = objrow(str).ToString.Substring(0, TblBankFields(str).DataLength.Value)
                    End If
                Next
            Loop

        Catch ex As Exception
            ' A failure in the trim loop raises MagicException before the error list is cleared
            ' and before the validations below run.
            Throw New MagicException("Error while Trimming Trimmable Fields: " & ex.Message.ToString)
        End Try

        'Clear Validation Errors
        _ValidationErrors.Clear()

        'Revalidate Data length after Auto Trim
        ValidateDataLength()

        'Validate Mandatory Fields
        ValidateMandatoryFields()

        'Perform Validation
        Validate()
    End Sub

    '--------------------------------------------------------------------------------------
    'Procedure  : Validate
    'Purpose    : Validate Header/Detail/Trailer
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Protected Overrides Sub Validate()
        ' Checks each row against the country rules chosen by HelperModule.GCPCOUNTRY, adding
        ' errors to _ValidationErrors and setting _ErrorAtMandatoryField; some checks go through
        ' AddValidationError with True as the last argument. It also changes data: free-text
        ' fields have disallowed characters and line breaks replaced with spaces, and
        ' UpdateGroupTotal rewrites group counts and totals. RecordNo counts rows from 0, and
        ' messages show RecordNo + 1. An unrecognised country skips the country branches but still
        ' gets the shared checks.
        Dim valueDateValue As DateTime

        Try
            Dim vError As FileFormatError
            Dim RecordNo As Integer = 0
            Dim reBankCode As New Regex("[^0-9\-]", RegexOptions.Compiled)
            Dim reNonAlNum As New Regex("[^a-zA-Z0-9]", RegexOptions.Compiled)
            Dim reNonAlNumWithHyphen As New Regex("[^a-zA-Z0-9\-]", RegexOptions.Compiled)
            Dim rxEmailValidator As New Regex("^([A-Za-z0-9_.\-]{1}([0-9A-Za-z_.\-]*))(@)([0-9A-Za-z_.\-]+)(\.)([A-Za-z]+)$", RegexOptions.Compiled)
            ''Allow & # ! | ~ ^ / = ? $ + { % \} this characters in email also
            Dim rxEmailValidator1 As New Regex("^([A-Za-z0-9_.&#!|~^/=?$+{%\}\-]{1}([0-9A-Za-z_!&+{#|~^/=?\}$%.\-]*))(@)([0-9A-Za-z_!&+{#=?|~^/\}$%.\-]+)(\.)([A-Za-z]+)$", RegexOptions.Compiled)

            For Each row As DataRow In _PreviewTable.Rows

                'Validate Dates 
                If HelperModule.IsDateDataType(row(ImportTemplateFields.ValueDate).ToString, "", TblBankFields(ImportTemplateFields.ValueDate).DateFormat, valueDateValue, True) Then

                    If HelperModule.GCPCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then

                        ' India accepts value dates from today to today plus 20 days, both ends
                        ' included. A date 20 days ahead passes; yesterday or 21 days ahead fails.
                        If valueDateValue < DateTime.Today Or valueDateValue > DateTime.Today.AddDays(20) Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.ValueDate
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Value Date' should not be earlier than today and more than 20 calendar days.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If

                        ' Weekday with FirstDayOfWeek.Sunday returns 1 for Sunday and 7 for
                        ' Saturday, the same numbers as the FirstDayOfWeek.Sunday and
                        ' FirstDayOfWeek.Saturday enum values, so comparing with the enum works.
                        ' India rejects only Sundays.
                        If Weekday(valueDateValue, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.ValueDate
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Value Date' should not fall on Sunday.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    ElseIf HelperModule.GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then

                        ' Malaysia uses a 14-day window, today included.
                        If valueDateValue < DateTime.Today Or valueDateValue > DateTime.Today.AddDays(14) Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.ValueDate
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Value Date' should not be earlier than today and more than 14 calendar days.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If

                        ' Malaysia rejects both Saturday and Sunday.
                        If Weekday(valueDateValue, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday Or Weekday(valueDateValue, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Saturday Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.ValueDate
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Value Date' should not fall on Saturday or Sunday.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    ElseIf HelperModule.GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) OrElse HelperModule.GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) Then

                        ' Vietnam and the Philippines share a 20-day window and reject weekends.
                        If valueDateValue < DateTime.Today Or valueDateValue > DateTime.Today.AddDays(20) Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.ValueDate
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Value Date' should not be earlier than today and more than 20 calendar days.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If

                        If Weekday(valueDateValue, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday Or Weekday(valueDateValue, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Saturday Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.ValueDate
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Value Date' should not fall on Saturday or Sunday.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If
                Else
                    ' An unparsable value date is always an error, whatever the country.
                    vError = New FileFormatError
                    vError.ColumnName = ImportTemplateFields.ValueDate
                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.ValueDate).Ordinal + 1
                    vError.Description = String.Format("Record: {0} Field: 'Value Date' should be a valid date.", RecordNo + 1)
                    vError.RecordNo = RecordNo + 1
                    _ValidationErrors.Add(vError)
                    _ErrorAtMandatoryField = True
                End If

                'GCP India integration
                If HelperModule.GCPCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) OrElse HelperModule.GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) OrElse HelperModule.GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) Then

                    ' India, the Philippines and Vietnam accept only the exact strings 0 and 1 as
                    ' debit type, so values such as 01 or " 1" fail.
                    If row(ImportTemplateFields.DebitType).ToString <> "1" And row(ImportTemplateFields.DebitType).ToString <> "0" Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.DebitType
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.DebitType).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Debit Type' is not valid.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    ' A confidential payment (Confidential 1) must also have debit type 0 in these
                    ' three countries.
                    If row(ImportTemplateFields.Confidential).ToString = "1" And row(ImportTemplateFields.DebitType).ToString <> "0" Then

                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.DebitType
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.DebitType).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Debit Type' must be '0' when 'Confidential' is '1'.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                ElseIf HelperModule.GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Malaysia takes its allowed debit types from the comma-separated DefaultValue
                    ' of the DebitType bank field, compared ignoring case; with DefaultValue 0,1
                    ' the value 2 fails. An empty debit type or an empty DefaultValue skips the
                    ' check. List entries are not trimmed, so "0, 1" lists " 1" with its space.
                    If Not row(ImportTemplateFields.DebitType).ToString = String.Empty Then

                        Dim isDebitTypeValid As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields(ImportTemplateFields.DebitType).DefaultValue) Then
                            If TblBankFields(ImportTemplateFields.DebitType).DefaultValue.Length > 0 Then
                                Dim validDebitType As String() = TblBankFields(ImportTemplateFields.DebitType).DefaultValue.Split(",")
                                For Each DebitType As String In validDebitType
                                    If row(ImportTemplateFields.DebitType).ToString.Equals(DebitType, StringComparison.InvariantCultureIgnoreCase) Then
                                        isDebitTypeValid = True
                                        Exit For
                                    End If
                                Next
                                If Not isDebitTypeValid Then
                                    vError = New FileFormatError
                                    vError.ColumnName = ImportTemplateFields.DebitType
                                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.DebitType).Ordinal + 1
                                    vError.Description = String.Format("Record: {0} Field: 'Debit Type' is not valid.", RecordNo + 1)
                                    vError.RecordNo = RecordNo + 1
                                    _ValidationErrors.Add(vError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If
                End If


                'Check Confidential
                If row(ImportTemplateFields.Confidential).ToString <> "1" And row(ImportTemplateFields.Confidential).ToString <> "0" Then
                    ' Confidential must be exactly 0 or 1 for every country, including an
                    ' unrecognised one.
                    vError = New FileFormatError
                    vError.ColumnName = ImportTemplateFields.Confidential
                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.Confidential).Ordinal + 1
                    vError.Description = String.Format("Record: {0} Field: 'Confidential' is not valid.", RecordNo + 1)
                    vError.RecordNo = RecordNo + 1
                    _ValidationErrors.Add(vError)
                    _ErrorAtMandatoryField = True
                End If

                'Check Settlement Account No.
                If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 0 And reNonAlNum.IsMatch(row(ImportTemplateFields.SettlementAccountNo).ToString) Then
                    ' An empty settlement account passes here; emptiness is left to the
                    ' mandatory-field check.
                    vError = New FileFormatError
                    vError.ColumnName = ImportTemplateFields.SettlementAccountNo
                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.SettlementAccountNo).Ordinal + 1
                    vError.Description = String.Format("Record: {0} Field: 'Settlement Account No.' allows only alpha-numeric (a-z, A-Z, 0-9).", RecordNo + 1)
                    vError.RecordNo = RecordNo + 1
                    _ValidationErrors.Add(vError)
                    _ErrorAtMandatoryField = True
                End If
                'Check Settlement Account Currency
                If GCPCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then
                    ' For India, Malaysia and the Philippines, a settlement account longer than
                    ' three characters must end with the country's currency code, so 123456INR
                    ' passes and 123456USD fails. The Currency field must also equal that code,
                    ' ignoring case and outer spaces.
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 And Not row(ImportTemplateFields.SettlementAccountNo).ToString.EndsWith("INR") Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.SettlementAccountNo
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.SettlementAccountNo).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Settlement Account No.' currency is invalid.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Not row(ImportTemplateFields.CurrencyCode).ToString.Trim.Equals("INR", StringComparison.InvariantCultureIgnoreCase) Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.CurrencyCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.CurrencyCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Currency' must be 'INR'.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                ElseIf GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 And Not row(ImportTemplateFields.SettlementAccountNo).ToString.EndsWith("MYR") Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.SettlementAccountNo
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.SettlementAccountNo).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Settlement Account No.' currency is invalid.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Not row(ImportTemplateFields.CurrencyCode).ToString.Trim.Equals("MYR", StringComparison.InvariantCultureIgnoreCase) Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.CurrencyCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.CurrencyCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Currency' must be 'MYR'.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                ElseIf GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) Then
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 And Not row(ImportTemplateFields.SettlementAccountNo).ToString.EndsWith("PHP") Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.SettlementAccountNo
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.SettlementAccountNo).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Settlement Account No.' currency is invalid.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    If Not row(ImportTemplateFields.CurrencyCode).ToString.Trim.Equals("PHP", StringComparison.InvariantCultureIgnoreCase) Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.CurrencyCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.CurrencyCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Currency' must be 'PHP'.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                ElseIf GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) Then
                    ' accountType is derived as in GenerateOutputFormat. Vietnam has no
                    ' currency-suffix rule for the settlement account; only the Currency field is
                    ' checked, below.
                    Dim accounttype As Integer
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 AndAlso (row(ImportTemplateFields.SettlementAccountNo).ToString.StartsWith("639") Or row(ImportTemplateFields.SettlementAccountNo).ToString.Substring(1, 3) = "639") Then
                        accounttype = 1
                    End If

                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 AndAlso (row(ImportTemplateFields.SettlementAccountNo).ToString.StartsWith("640") Or row(ImportTemplateFields.SettlementAccountNo).ToString.Substring(1, 3) = "640") Then
                        accounttype = 2
                    End If

                    ' This lookup matches C03 against the bank code, while GenerateOutputFormat
                    ' matches C04 and writes back C03. An empty result means no entry fits the
                    ' bank code and account type, and it is reported as an error.
                    If Not LookupFieldCheck(ImportTemplateFields.BeneficiaryBankCode) Then
                        Dim bankcodelookup = GetLookupValueGCPVietnam("Vietnam", "", "C03", "C03 ='" & EscapeSingleQuote(row(ImportTemplateFields.BeneficiaryBankCode).ToString) & "' AND C06 in (" & accounttype.ToString & ",3) AND ''", RecordNo)
                        If String.IsNullOrEmpty(bankcodelookup) Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.BeneficiaryBankCode
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryBankCode).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: Bank code does not exists in Vietnam vLookUP table for the Type and Bank Name mentioned in Beneficiary Bank Code", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If


                    ' Vietnam requires VND, ignoring case and outer spaces.
                    If Not row(ImportTemplateFields.CurrencyCode).ToString.Trim.Equals("VND", StringComparison.InvariantCultureIgnoreCase) Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.CurrencyCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.CurrencyCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Currency' must be 'VND'.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                'Check Payment Type
                If Not row(ImportTemplateFields.PaymentSystem).ToString.Trim = String.Empty Then

                    ' A non-empty payment system must be one of the comma-separated values in the
                    ' PaymentSystem bank field's DefaultValue, compared ignoring case. An empty
                    ' DefaultValue accepts anything.
                    Dim isPaymentTypeValid As Boolean = False
                    If Not IsNothingOrEmptyString(TblBankFields(ImportTemplateFields.PaymentSystem).DefaultValue) Then
                        If TblBankFields(ImportTemplateFields.PaymentSystem).DefaultValue.Length > 0 Then
                            Dim validPaymentType As String() = TblBankFields(ImportTemplateFields.PaymentSystem).DefaultValue.Split(",")
                            For Each PaymentType As String In validPaymentType
                                If row(ImportTemplateFields.PaymentSystem).ToString.Equals(PaymentType, StringComparison.InvariantCultureIgnoreCase) Then
                                    isPaymentTypeValid = True
                                    Exit For
                                End If
                            Next
                            If Not isPaymentTypeValid Then
                                vError = New FileFormatError
                                vError.ColumnName = ImportTemplateFields.PaymentSystem
                                vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.PaymentSystem).Ordinal + 1
                                vError.Description = String.Format("Record: {0} Field: 'Payment System' is not valid.", RecordNo + 1)
                                vError.RecordNo = RecordNo + 1
                                _ValidationErrors.Add(vError)
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If

                'Check Amount
                If Val(row(ImportTemplateFields.Amount).ToString.Trim) <= 0 Then
                    ' Val reads a leading number and stops at the first character it cannot use.
                    ' So "12abc" counts as 12 and passes, while "abc", empty text, 0 or a negative
                    ' value fails.
                    vError = New FileFormatError
                    vError.ColumnName = ImportTemplateFields.Amount
                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.Amount).Ordinal + 1
                    vError.Description = String.Format("Record: {0} Field: 'Amount' must be greater than zero.", "")
                    vError.RecordNo = RecordNo + 1
                    _ValidationErrors.Add(vError)
                    _ErrorAtMandatoryField = True
                End If

                'Check Threshold value
                If GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Malaysia rejects amounts above the Amount field's BankSampleValue; an equal
                    ' amount passes. An empty BankSampleValue gives 0, so every positive amount
                    ' then fails.
                    If Val(row(ImportTemplateFields.Amount).ToString) > Val(TblBankFields(ImportTemplateFields.Amount).BankSampleValue) Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.Amount
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.Amount).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Amount' cannot be greater than '" & TblBankFields(ImportTemplateFields.Amount).BankSampleValue.ToString & "' MYR.", "")
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                End If


                'Check Beneficiary Account No.
                If row(ImportTemplateFields.BeneficiaryAccountNo).ToString.Length < 6 Then
                    ' A beneficiary account shorter than 6 characters is an error only for certain
                    ' bank codes. In India the code must start with BOTM; in Vietnam it must be
                    ' one of the comma-separated codes in the BeneficiaryBankCode field's
                    ' BankSampleValue; elsewhere it must equal that BankSampleValue exactly. Other
                    ' short accounts pass this check.
                    Select Case HelperModule.GCPCOUNTRY.ToUpper
                        Case "INDIA"
                            If row(ImportTemplateFields.BeneficiaryBankCode).ToString.StartsWith("BOTM") Then
                                vError = New FileFormatError
                                vError.ColumnName = ImportTemplateFields.BeneficiaryAccountNo
                                vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAccountNo).Ordinal + 1
                                vError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' cannot be less than 6-digits.", "")
                                vError.RecordNo = RecordNo + 1
                                _ValidationErrors.Add(vError)
                                _ErrorAtMandatoryField = True
                            End If
                        Case "VIETNAM"
                            Dim isBankCodeValid As Boolean = False
                            ' An empty BankSampleValue leaves Vietnam with no listed bank codes,
                            ' so short accounts then pass.
                            If Not IsNothingOrEmptyString(TblBankFields(ImportTemplateFields.BeneficiaryBankCode).BankSampleValue) Then
                                If TblBankFields(ImportTemplateFields.BeneficiaryBankCode).BankSampleValue.Length > 0 Then
                                    Dim validBankCode As String() = TblBankFields(ImportTemplateFields.BeneficiaryBankCode).BankSampleValue.Split(",")
                                    For Each BankCode As String In validBankCode
                                        If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Equals(BankCode, StringComparison.InvariantCultureIgnoreCase) Then
                                            isBankCodeValid = True
                                            Exit For
                                        End If
                                    Next
                                    If isBankCodeValid Then
                                        vError = New FileFormatError
                                        vError.ColumnName = ImportTemplateFields.BeneficiaryAccountNo
                                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAccountNo).Ordinal + 1
                                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' cannot be less than 6-digits.", "")
                                        vError.RecordNo = RecordNo + 1
                                        _ValidationErrors.Add(vError)
                                        _ErrorAtMandatoryField = True
                                    End If
                                End If
                            End If

                        Case Else
                            ' For Malaysia, the Philippines or an unrecognised country, the whole
                            ' BankSampleValue is compared with the bank code as one string and is
                            ' not split at commas.
                            If Not IsNothingOrEmptyString(TblBankFields(ImportTemplateFields.BeneficiaryBankCode).BankSampleValue) Then
                                If TblBankFields(ImportTemplateFields.BeneficiaryBankCode).BankSampleValue.Length > 0 Then
                                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString = TblBankFields(ImportTemplateFields.BeneficiaryBankCode).BankSampleValue Then
                                        vError = New FileFormatError
                                        vError.ColumnName = ImportTemplateFields.BeneficiaryAccountNo
                                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAccountNo).Ordinal + 1
                                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' cannot be less than 6-digits.", "")
                                        vError.RecordNo = RecordNo + 1
                                        _ValidationErrors.Add(vError)
                                        _ErrorAtMandatoryField = True
                                    End If
                                End If
                            End If
                    End Select
                End If

                'Check Beneficiary Account No. is numeric
                If HelperModule.GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) _
                OrElse HelperModule.GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) Then
                    ' Malaysia and the Philippines accept digits and hyphens in the beneficiary
                    ' account because reBankCode flags anything else. 123-456 passes; 123A56
                    ' fails.
                    If row(ImportTemplateFields.BeneficiaryAccountNo).ToString.Length > 0 And reBankCode.IsMatch(row(ImportTemplateFields.BeneficiaryAccountNo).ToString) Then
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.BeneficiaryAccountNo
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAccountNo).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' allows only numeric values (0-9).", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If
                End If

                'Validate for Bank Transfer
                If HelperModule.GCPCOUNTRY.Equals("INDIA", StringComparison.InvariantCultureIgnoreCase) Then

                    'Beneficiary Account No
                    If row(ImportTemplateFields.BeneficiaryAccountNo).ToString.Length > 0 And reNonAlNum.IsMatch(row(ImportTemplateFields.BeneficiaryAccountNo).ToString) Then
                        ' India allows only letters and digits in the beneficiary account, so
                        ' hyphens fail here.
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.BeneficiaryAccountNo
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAccountNo).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Account No.' allows only alpha-numeric (a-z, A-Z, 0-9).", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    'Beneficiary Name
                    If Not row(ImportTemplateFields.BeneficiaryName).ToString.Trim = "" Then
                        ' These India free-text fields may not start with a colon, hyphen or
                        ' slash. Blank values skip the check.
                        If row(ImportTemplateFields.BeneficiaryName).ToString.StartsWith(":") OrElse row(ImportTemplateFields.BeneficiaryName).ToString.StartsWith("-") OrElse row(ImportTemplateFields.BeneficiaryName).ToString.StartsWith("/") Then
                            AddValidationError(ImportTemplateFields.BeneficiaryName, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryName).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).", RecordNo + 1, ImportTemplateFields.BeneficiaryName), RecordNo + 1, True)
                        End If
                    End If

                    'Beneficiary Address
                    If Not row(ImportTemplateFields.BeneficiaryAddress).ToString.Trim = "" Then
                        If row(ImportTemplateFields.BeneficiaryAddress).ToString.StartsWith(":") OrElse row(ImportTemplateFields.BeneficiaryAddress).ToString.StartsWith("-") OrElse row(ImportTemplateFields.BeneficiaryAddress).ToString.StartsWith("/") Then
                            AddValidationError(ImportTemplateFields.BeneficiaryAddress, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAddress).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).", RecordNo + 1, ImportTemplateFields.BeneficiaryAddress), RecordNo + 1, True)
                        End If

                        ' Indexes 35 and 70 are the 36th and 71st characters, the first characters
                        ' of the second and third 35-character segments. The same three characters
                        ' are forbidden there as at the start.
                        If row(ImportTemplateFields.BeneficiaryAddress).ToString.Length >= 36 Then
                            If row(ImportTemplateFields.BeneficiaryAddress).ToString.Substring(35, 1) = "-" OrElse row(ImportTemplateFields.BeneficiaryAddress).ToString.Substring(35, 1) = ":" OrElse row(ImportTemplateFields.BeneficiaryAddress).ToString.Substring(35, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.BeneficiaryAddress, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAddress).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 36th position.", RecordNo + 1, ImportTemplateFields.BeneficiaryAddress), RecordNo + 1, True)
                            End If
                        End If
                        ' The 71st-character rule applies only when the address has at least 71
                        ' characters.
                        If row(ImportTemplateFields.BeneficiaryAddress).ToString.Length >= 71 Then
                            If row(ImportTemplateFields.BeneficiaryAddress).ToString.Substring(70, 1) = "-" OrElse row(ImportTemplateFields.BeneficiaryAddress).ToString.Substring(70, 1) = ":" OrElse row(ImportTemplateFields.BeneficiaryAddress).ToString.Substring(70, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.BeneficiaryAddress, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryAddress).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 71st position.", RecordNo + 1, ImportTemplateFields.BeneficiaryAddress), RecordNo + 1, True)
                            End If
                        End If
                    End If

                    'Beneficiary Email
                    If row(ImportTemplateFields.BeneficiaryEmailAddressIndia) <> "" Then
                        If row(ImportTemplateFields.BeneficiaryEmailAddressIndia).ToString.Split(";").Length > 1 Then
                            For Each strEmail As String In row(ImportTemplateFields.BeneficiaryEmailAddressIndia).ToString.Split(";")
                                If Not rxEmailValidator.IsMatch(strEmail) OrElse strEmail.IndexOf("@@") > 0 Then
                                    AddValidationError(ImportTemplateFields.BeneficiaryEmailAddressIndia, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryEmailAddressIndia).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.BeneficiaryEmailAddressIndia), RecordNo + 1, True)
                                    Exit For
                                End If
                            Next
                        ElseIf row(ImportTemplateFields.BeneficiaryEmailAddressIndia).ToString.Split(",").Length > 1 Then
                            For Each strEmail As String In row(ImportTemplateFields.BeneficiaryEmailAddressIndia).ToString.Split(",")
                                If Not rxEmailValidator.IsMatch(strEmail) OrElse strEmail.IndexOf("@@") > 0 Then
                                    AddValidationError(ImportTemplateFields.BeneficiaryEmailAddressIndia, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryEmailAddressIndia).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.BeneficiaryEmailAddressIndia), RecordNo + 1, True)
                                    Exit For
                                End If
                            Next

                        Else
                            ' A single address must match the pattern as a whole. IndexOf returns
                            ' 0 when @@ starts the text, which this test does not treat as a
                            ' match, but the pattern rejects that text anyway.
                            If (Not rxEmailValidator.IsMatch(row(ImportTemplateFields.BeneficiaryEmailAddressIndia).ToString) OrElse (row(ImportTemplateFields.BeneficiaryEmailAddressIndia).ToString.IndexOf("@@") > 0)) Then
                                AddValidationError(ImportTemplateFields.BeneficiaryEmailAddressIndia, _PreviewTable.Columns(ImportTemplateFields.BeneficiaryEmailAddressIndia).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.BeneficiaryEmailAddressIndia), RecordNo + 1, True)
                            End If

                        End If
                    End If
                    'Message to Beneficiary
                    If Not row(ImportTemplateFields.MessageToBeneficiary).ToString.Trim = "" Then

                        ' Message to Beneficiary gets the same leading-character rule, and below
                        ' it the rule is repeated at every 35-character step: positions 36, 71,
                        ' 106, 141 and 176.
                        If row(ImportTemplateFields.MessageToBeneficiary).ToString.StartsWith(":") OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.StartsWith("-") OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.StartsWith("/") Then
                            AddValidationError(ImportTemplateFields.MessageToBeneficiary, _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).", RecordNo + 1, ImportTemplateFields.MessageToBeneficiary), RecordNo + 1, True)
                        End If
                        ' Each position check runs only when the text reaches that length, so
                        ' short messages are checked only at their start.
                        If row(ImportTemplateFields.MessageToBeneficiary).ToString.Length >= 36 Then
                            If row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(35, 1) = "-" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(35, 1) = ":" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(35, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.MessageToBeneficiary, _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 36th position.", RecordNo + 1, ImportTemplateFields.MessageToBeneficiary), RecordNo + 1, True)
                            End If
                        End If
                        If row(ImportTemplateFields.MessageToBeneficiary).ToString.Length >= 71 Then
                            If row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(70, 1) = "-" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(70, 1) = ":" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(70, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.MessageToBeneficiary, _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 71st position.", RecordNo + 1, ImportTemplateFields.MessageToBeneficiary), RecordNo + 1, True)
                            End If
                        End If
                        If row(ImportTemplateFields.MessageToBeneficiary).ToString.Length >= 106 Then
                            If row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(105, 1) = "-" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(105, 1) = ":" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(105, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.MessageToBeneficiary, _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 106th position.", RecordNo + 1, ImportTemplateFields.MessageToBeneficiary), RecordNo + 1, True)
                            End If
                        End If
                        If row(ImportTemplateFields.MessageToBeneficiary).ToString.Length >= 141 Then
                            If row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(140, 1) = "-" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(140, 1) = ":" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(140, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.MessageToBeneficiary, _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 141st position.", RecordNo + 1, ImportTemplateFields.MessageToBeneficiary), RecordNo + 1, True)
                            End If
                        End If
                        If row(ImportTemplateFields.MessageToBeneficiary).ToString.Length >= 176 Then
                            If row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(175, 1) = "-" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(175, 1) = ":" OrElse row(ImportTemplateFields.MessageToBeneficiary).ToString.Substring(175, 1) = "/" Then
                                AddValidationError(ImportTemplateFields.MessageToBeneficiary, _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not contain hyphen(-), colon(:) or slash(/) at 176th position.", RecordNo + 1, ImportTemplateFields.MessageToBeneficiary), RecordNo + 1, True)
                            End If
                        End If

                    End If

                    'Validations
                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim.Length <> 11 Then
                        ' India bank codes must be exactly 11 characters after trimming.
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.BeneficiaryBankCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryBankCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Bank Code' must be exactly 11-characters.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If


                    'Purpose of Remittance
                    If Not row(ImportTemplateFields.PurposeOfRemittance).ToString.Trim = "" Then
                        If row(ImportTemplateFields.PurposeOfRemittance).ToString.StartsWith(":") OrElse row(ImportTemplateFields.PurposeOfRemittance).ToString.StartsWith("-") OrElse row(ImportTemplateFields.PurposeOfRemittance).ToString.StartsWith("/") Then
                            AddValidationError(ImportTemplateFields.PurposeOfRemittance, _PreviewTable.Columns(ImportTemplateFields.PurposeOfRemittance).Ordinal + 1, String.Format("Record: {0} Field: '{1}' should not start with hyphen(-), colon(:) or slash(/).", RecordNo + 1, ImportTemplateFields.PurposeOfRemittance), RecordNo + 1, True)
                        End If
                    End If

                ElseIf HelperModule.GCPCOUNTRY.Equals("MALAYSIA", StringComparison.InvariantCultureIgnoreCase) Then

                    'Beneficiary Bank Code
                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim.Length <> 8 Then
                        ' Malaysia bank codes must be exactly 8 characters after trimming.
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.BeneficiaryBankCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryBankCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Bank Code' must be exactly 8-characters.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    'Segment code
                    If Not row(ImportTemplateFields.SegmentCode).ToString.Trim = String.Empty Then

                        ' A non-empty Malaysia segment code must be one of the comma-separated
                        ' values in the SegmentCode bank field's DefaultValue, compared ignoring
                        ' case.
                        Dim isSegmentCodeValid As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields(ImportTemplateFields.SegmentCode).DefaultValue) Then
                            If TblBankFields(ImportTemplateFields.SegmentCode).DefaultValue.Length > 0 Then
                                Dim validSegmentCode As String() = TblBankFields(ImportTemplateFields.SegmentCode).DefaultValue.Split(",")
                                For Each SegmentCode As String In validSegmentCode
                                    If row(ImportTemplateFields.SegmentCode).ToString.Equals(SegmentCode, StringComparison.InvariantCultureIgnoreCase) Then
                                        isSegmentCodeValid = True
                                        Exit For
                                    End If
                                Next
                                If Not isSegmentCodeValid Then
                                    vError = New FileFormatError
                                    vError.ColumnName = ImportTemplateFields.SegmentCode
                                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.SegmentCode).Ordinal + 1
                                    vError.Description = String.Format("Tranaction Record: {0} Field: 'Segment Code' is not valid.", RecordNo + 1)
                                    vError.RecordNo = RecordNo + 1
                                    _ValidationErrors.Add(vError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If

                    'Identification Type
                    If Not row(ImportTemplateFields.IdentificationType).ToString.Trim = String.Empty Then

                        ' A non-empty identification type must be one of the comma-separated
                        ' values in the IdentificationType bank field's DefaultValue.
                        Dim isIdentificationTypeValid As Boolean = False
                        If Not IsNothingOrEmptyString(TblBankFields(ImportTemplateFields.IdentificationType).DefaultValue) Then
                            If TblBankFields(ImportTemplateFields.IdentificationType).DefaultValue.Length > 0 Then
                                Dim validIdentificationType As String() = TblBankFields(ImportTemplateFields.IdentificationType).DefaultValue.Split(",")
                                For Each IdentificationType As String In validIdentificationType
                                    If row(ImportTemplateFields.IdentificationType).ToString.Equals(IdentificationType, StringComparison.InvariantCultureIgnoreCase) Then
                                        isIdentificationTypeValid = True
                                        Exit For
                                    End If
                                Next
                                If Not isIdentificationTypeValid Then
                                    vError = New FileFormatError
                                    vError.ColumnName = ImportTemplateFields.IdentificationType
                                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.IdentificationType).Ordinal + 1
                                    vError.Description = String.Format("Tranaction Record: {0} Field: 'Identification Type' is not valid.", RecordNo + 1)
                                    vError.RecordNo = RecordNo + 1
                                    _ValidationErrors.Add(vError)
                                    _ErrorAtMandatoryField = True
                                End If
                            End If
                        End If
                    End If

                    'If the Identification type is FEX, the length of the ID should be 12.
                    If row(ImportTemplateFields.IdentificationType).ToString.Trim = "1" Then
                        'Identification type is FEX, the length of the ID should be 12.
                        If (Not row(ImportTemplateFields.IdentificationNumber).ToString.Trim.Length = 12) Then
                            ' Identification type 1 needs a number of exactly 12 characters after
                            ' trimming, and the next check limits it to digits or hyphens. Type 2
                            ' allows at most 8 letters or digits. Any other type, including empty,
                            ' only requires letters or digits when a number is given.
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.IdentificationNumber
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.IdentificationNumber).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Identification Number' must be exactly 12-digits when 'Identification Type' is '1'.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If

                        'Identification Number
                        If row(ImportTemplateFields.IdentificationNumber).ToString.Trim <> String.Empty And reBankCode.IsMatch(row(ImportTemplateFields.IdentificationNumber).ToString.Trim) Then
                            ' reBankCode flags characters other than digits and hyphens, so
                            ' 1234-5678-90 passes this test, while the 12-character rule above
                            ' still applies.
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.IdentificationNumber
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.IdentificationNumber).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Identification Number' allows only numeric (0-9) when 'Identification Type' is '1'.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    ElseIf row(ImportTemplateFields.IdentificationType).ToString.Trim = "2" Then
                        ' Type 2 limits the length to 8 but sets no minimum; an empty number
                        ' passes.
                        If row(ImportTemplateFields.IdentificationNumber).ToString.Trim.Length > 8 Then
                            'Identification type is IRS, No. of length of the ID should 8.
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.IdentificationNumber
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.IdentificationNumber).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Identification Number' must be within 8-characters when 'Identification Type' is '2'.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If


                        'Identification Number
                        If row(ImportTemplateFields.IdentificationNumber).ToString.Trim <> String.Empty And reNonAlNum.IsMatch(row(ImportTemplateFields.IdentificationNumber).ToString.Trim) Then
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.IdentificationNumber
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.IdentificationNumber).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Identification Number' allows only alpha-numeric (a-z, A-Z, 0-9).", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    Else
                        'Identification Type is neither of  above values return for ID type 3 and 4
                        'Identification Number
                        If row(ImportTemplateFields.IdentificationNumber).ToString.Trim <> String.Empty And reNonAlNum.IsMatch(row(ImportTemplateFields.IdentificationNumber).ToString.Trim) Then
                            ' This branch covers every other identification type and an empty one.
                            vError = New FileFormatError
                            vError.ColumnName = ImportTemplateFields.IdentificationNumber
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.IdentificationNumber).Ordinal + 1
                            vError.Description = String.Format("Record: {0} Field: 'Identification Number' allows only alpha-numeric (a-z, A-Z, 0-9) when 'Identification Type' is NOT '1'.", RecordNo + 1)
                            vError.RecordNo = RecordNo + 1
                            _ValidationErrors.Add(vError)
                            _ErrorAtMandatoryField = True
                        End If
                    End If

                ElseIf HelperModule.GCPCOUNTRY.Equals("PHILIPPINES", StringComparison.InvariantCultureIgnoreCase) Then

                    'Beneficiary Bank Code
                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim.Length <> 11 Then
                        ' Philippine bank codes must be exactly 11 characters after trimming.
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.BeneficiaryBankCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryBankCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Bank Code' must be exactly 11-characters.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                ElseIf HelperModule.GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) Then

                    'Check Beneficiary Bank Code
                    If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim.Length < 8 Then
                        ' Vietnam bank codes need at least 8 characters after trimming and have no
                        ' upper limit here beyond DataLength.
                        vError = New FileFormatError
                        vError.ColumnName = ImportTemplateFields.BeneficiaryBankCode
                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.BeneficiaryBankCode).Ordinal + 1
                        vError.Description = String.Format("Record: {0} Field: 'Beneficiary Bank Code' cannot be less than 8-characters.", RecordNo + 1)
                        vError.RecordNo = RecordNo + 1
                        _ValidationErrors.Add(vError)
                        _ErrorAtMandatoryField = True
                    End If

                    ' Settlement accounts whose first three characters are 640 or 639, paired with
                    ' bank code 79622001 (compared after trimming) or 01653001 (compared as
                    ' stored), limit Message to Beneficiary to 40 characters. Only the prefix at
                    ' position 0 counts here, not the position-1 match used for accountType.
                    If row(ImportTemplateFields.SettlementAccountNo).ToString.Length > 3 Then
                        Select Case row(ImportTemplateFields.SettlementAccountNo).ToString.Substring(0, 3)
                            Case "640", "639"
                                If row(ImportTemplateFields.BeneficiaryBankCode).ToString.Trim = "79622001" OrElse row(ImportTemplateFields.BeneficiaryBankCode).ToString = "01653001" Then
                                    If row(ImportTemplateFields.MessageToBeneficiary).ToString.Length > 40 Then
                                        vError = New FileFormatError
                                        vError.ColumnName = ImportTemplateFields.MessageToBeneficiary
                                        vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.MessageToBeneficiary).Ordinal + 1
                                        vError.Description = String.Format("Record: {0} Field: 'Message to Beneficiary' cannot be more than 40-characters for 'Book Transfer'.", RecordNo + 1)
                                        vError.RecordNo = RecordNo + 1
                                        _ValidationErrors.Add(vError)
                                        _ErrorAtMandatoryField = True
                                    End If
                                End If
                        End Select
                    End If
                End If

                ' The Vietnam branch and the else branch apply the same EmailAddress rules with
                ' rxEmailValidator1. Only semicolons split the list here, so a comma-separated
                ' list is tested as a single address.
                If HelperModule.GCPCOUNTRY.Equals("VIETNAM", StringComparison.InvariantCultureIgnoreCase) Then
                    'Validate Beneficiary Email Address
                    If row(ImportTemplateFields.EmailAddress) <> "" Then
                        ' Each semicolon-separated piece must match and contain no @@. Only the
                        ' first failing piece is reported.
                        If row(ImportTemplateFields.EmailAddress).ToString.Split(";").Length > 1 Then
                            For Each strEmail As String In row(ImportTemplateFields.EmailAddress).ToString.Split(";")
                                If Not rxEmailValidator1.IsMatch(strEmail) OrElse strEmail.IndexOf("@@") > 0 Then
                                    AddValidationError(ImportTemplateFields.EmailAddress, _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                                    Exit For
                                End If
                            Next
                        Else
                            ' The ColumnName passed here is the literal text shown, not
                            ' ImportTemplateFields.EmailAddress, so this error's column name
                            ' differs from the other email errors.
                            If (Not rxEmailValidator1.IsMatch(row(ImportTemplateFields.EmailAddress).ToString) OrElse row(ImportTemplateFields.EmailAddress).ToString.IndexOf("@@") > 0) Then
                                AddValidationError("Beneficiary Email Address)", _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                            End If
                        End If

                        'validation for email
                        If row(ImportTemplateFields.EmailAddress).ToString.IndexOf(";") > 1 Then
                            If row(ImportTemplateFields.EmailAddress).ToString.Split("@").Length > 3 Then
                                AddValidationError(ImportTemplateFields.EmailAddress, _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format("{0}: {1} Field: '{2}' allows maximum of two email addresses separated by semi-colon (;).", "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                            End If
                        Else
                            If row(ImportTemplateFields.EmailAddress).ToString.IndexOf(",") > row(ImportTemplateFields.EmailAddress).ToString.IndexOf("@") Then
                                AddValidationError("Beneficiary Email Address)", _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                            End If
                        End If
                    End If
                Else
                    'Check Beneficiary Email Address
                    If row(ImportTemplateFields.EmailAddress) <> "" Then
                        ' Countries other than Vietnam, and an unrecognised country, get these
                        ' same EmailAddress checks.
                        If row(ImportTemplateFields.EmailAddress).ToString.Split(";").Length > 1 Then
                            For Each strEmail As String In row(ImportTemplateFields.EmailAddress).ToString.Split(";")
                                If Not rxEmailValidator1.IsMatch(strEmail) OrElse strEmail.IndexOf("@@") > 0 Then
                                    AddValidationError(ImportTemplateFields.EmailAddress, _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                                    Exit For
                                End If
                            Next
                        Else
                            If (Not rxEmailValidator1.IsMatch(row(ImportTemplateFields.EmailAddress).ToString) OrElse row(ImportTemplateFields.EmailAddress).ToString.IndexOf("@@") > 0) Then
                                AddValidationError("Beneficiary Email Address)", _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                            End If
                        End If

                        'validation for email
                        If row(ImportTemplateFields.EmailAddress).ToString.IndexOf(";") > 1 Then
                            If row(ImportTemplateFields.EmailAddress).ToString.Split("@").Length > 3 Then
                                AddValidationError(ImportTemplateFields.EmailAddress, _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format("{0}: {1} Field: '{2}' allows maximum of two email addresses separated by semi-colon (;).", "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                            End If
                        Else
                            If row(ImportTemplateFields.EmailAddress).ToString.IndexOf(",") > row(ImportTemplateFields.EmailAddress).ToString.IndexOf("@") Then
                                AddValidationError("Beneficiary Email Address)", _PreviewTable.Columns(ImportTemplateFields.EmailAddress).Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", RecordNo + 1, ImportTemplateFields.EmailAddress), RecordNo + 1, True)
                            End If
                        End If

                    End If
                End If

                'Check Character Validation
                Dim reNonPrintable As New Regex("[^0-9A-Za-z/?'+(),.:\-\s]", RegexOptions.Compiled)
                ' reNonPrintable allows letters, digits, / ? ' + ( ) , . : - and whitespace.
                ' reNonPrintableMalaysia allows a wider symbol set, including @ ! # % & < > [ ] =
                ' _ ~ | { } ; * $ ^ ` and backslash, but not the apostrophe. reNonPrintableIndia
                ' adds @ to the first set, and reNonPrintableIndiaBene adds ; instead. The
                ' Philippines uses reNonPrintableIndia and Vietnam reNonPrintableIndiaBene; each
                ' pattern matches one character outside its set.
                Dim reNonPrintableMalaysia As New Regex("[^0-9A-Za-z/?@!+#%&<>[\]=_~|{}(),.:;\*\$\^\`\-\s\\]", RegexOptions.Compiled)
                Dim reNonPrintableIndia As New Regex("[^0-9A-Za-z/?@'+(),.:\-\s]", RegexOptions.Compiled)
                Dim reNonPrintableIndiaBene As New Regex("[^0-9A-Za-z/?(),.'+:;\-\s]", RegexOptions.Compiled)
                'Check characters in fields
                For Each fieldName As String In TblBankFields.Keys
                    ' ConsolidateField and EmailAddress skip every character check here.
                    ' EmailAddress was already checked with its own pattern above.
                    If Not fieldName.Equals(ImportTemplateFields.ConsolidateField) AndAlso
                 Not fieldName.Equals(ImportTemplateFields.EmailAddress, StringComparison.InvariantCultureIgnoreCase) Then
                        Select Case fieldName.ToUpper
                            ' Free-text fields are cleaned rather than rejected: disallowed
                            ' characters become spaces, except that India reports an error for
                            ' BeneficiaryAddress and leaves it unchanged. Every pattern allows
                            ' whitespace, so carriage returns and line feeds survive the regex and
                            ' are replaced separately below.
                            Case ImportTemplateFields.GroupName.ToUpper,
                                 ImportTemplateFields.CustomerReference.ToUpper,
                                 ImportTemplateFields.BeneficiaryShortName.ToUpper,
                                 ImportTemplateFields.BeneficiaryAddress.ToUpper,
                                 ImportTemplateFields.PurposeOfRemittance.ToUpper,
                                 ImportTemplateFields.BeneficiaryID.ToUpper,
                                 ImportTemplateFields.OtherPaymentDetails.ToUpper,
                                 ImportTemplateFields.ContentsIndia.ToUpper,
                                 ImportTemplateFields.MessageToBeneficiary.ToUpper,
                                 ImportTemplateFields.Contents.ToUpper
                                Select Case HelperModule.GCPCOUNTRY.ToUpper
                                    Case "INDIA"
                                        ' India uses the narrowest set, reNonPrintable, for all of
                                        ' its free-text fields, so an @ in, say, a customer
                                        ' reference becomes a space.
                                        If fieldName.Equals(ImportTemplateFields.BeneficiaryAddress, StringComparison.InvariantCultureIgnoreCase) Then
                                            If reNonPrintable.IsMatch(row(fieldName).ToString) Then
                                                vError = New FileFormatError
                                                vError.ColumnName = fieldName
                                                vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                                                vError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", RecordNo + 1, fieldName)
                                                vError.RecordNo = RecordNo + 1
                                                _ValidationErrors.Add(vError)
                                                _ErrorAtMandatoryField = True
                                            End If
                                        Else
                                            ' Example: "Pay #12" becomes "Pay  12" in India, since
                                            ' # is outside reNonPrintable.
                                            row(fieldName) = reNonPrintable.Replace(row(fieldName).ToString, " ")
                                        End If

                                    Case "MALAYSIA"
                                        row(fieldName) = reNonPrintableMalaysia.Replace(row(fieldName).ToString, " ")
                                    Case "PHILIPPINES"
                                        row(fieldName) = reNonPrintableIndia.Replace(row(fieldName).ToString, " ")
                                    Case "VIETNAM"
                                        row(fieldName) = reNonPrintableIndiaBene.Replace(row(fieldName).ToString, " ")
                                End Select

                                ' Line breaks in free-text fields become spaces instead of errors,
                                ' so multi-line source text still produces a single output line.
                                If row(fieldName).ToString.Contains(MagicConstants.LineFeed) OrElse row(fieldName).ToString.Contains(MagicConstants.CarriageReturn) Then
                                    row(fieldName) = row(fieldName).ToString.Replace(MagicConstants.LineFeed, " ")
                                    row(fieldName) = row(fieldName).ToString.Replace(MagicConstants.CarriageReturn, " ")
                                End If
                            Case Else
                                ' Any other non-empty field is only checked: a disallowed
                                ' character or a line break adds an error, and the data is left as
                                ' is.
                                If (row(fieldName).ToString.Trim.Length > 0) Then
                                    Select Case HelperModule.GCPCOUNTRY.ToUpper
                                        Case "INDIA"
                                            ' Exit Select leaves only the country Select, so
                                            ' BeneficiaryEmailAddressIndia skips the character
                                            ' pattern but still gets the line-break check below.
                                            If fieldName.Equals(ImportTemplateFields.BeneficiaryEmailAddressIndia, StringComparison.InvariantCultureIgnoreCase) Then
                                                Exit Select
                                            End If
                                            If reNonPrintable.IsMatch(row(fieldName).ToString) Then
                                                vError = New FileFormatError
                                                vError.ColumnName = fieldName
                                                vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                                                vError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", RecordNo + 1, fieldName)
                                                vError.RecordNo = RecordNo + 1
                                                _ValidationErrors.Add(vError)
                                                _ErrorAtMandatoryField = True
                                            End If
                                        Case "MALAYSIA"
                                            If reNonPrintableMalaysia.IsMatch(row(fieldName).ToString) Then
                                                vError = New FileFormatError
                                                vError.ColumnName = fieldName
                                                vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                                                vError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", RecordNo + 1, fieldName)
                                                vError.RecordNo = RecordNo + 1
                                                _ValidationErrors.Add(vError)
                                                _ErrorAtMandatoryField = True
                                            End If
                                        Case "PHILIPPINES"
                                            If reNonPrintableIndia.IsMatch(row(fieldName).ToString) Then
                                                vError = New FileFormatError
                                                vError.ColumnName = fieldName
                                                vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                                                vError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", RecordNo + 1, fieldName)
                                                vError.RecordNo = RecordNo + 1
                                                _ValidationErrors.Add(vError)
                                                _ErrorAtMandatoryField = True
                                            End If
                                        Case "VIETNAM"
                                            If reNonPrintableIndiaBene.IsMatch(row(fieldName).ToString) Then
                                                vError = New FileFormatError
                                                vError.ColumnName = fieldName
                                                vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                                                vError.Description = String.Format("Record: {0} Field: '{1}' contains invalid character.", RecordNo + 1, fieldName)
                                                vError.RecordNo = RecordNo + 1
                                                _ValidationErrors.Add(vError)
                                                _ErrorAtMandatoryField = True
                                            End If
                                    End Select

                                    ' Outside the free-text list, CR or LF characters are reported
                                    ' rather than replaced, because these fields are not
                                    ' rewritten.
                                    If row(fieldName).ToString.Contains(MagicConstants.LineFeed) OrElse row(fieldName).ToString.Contains(MagicConstants.CarriageReturn) Then
                                        vError = New FileFormatError
                                        vError.ColumnName = fieldName
                                        vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                                        vError.Description = String.Format("Record: {0} Field: '{1}' contains Carriage Return/Line Feed character(s).", RecordNo + 1, fieldName)
                                        vError.RecordNo = RecordNo + 1
                                        _ValidationErrors.Add(vError)
                                        _ErrorAtMandatoryField = True
                                    End If
                                End If
                        End Select

                        ' Runs for every field that reaches this point, free text or not. CType to
                        ' String expects the cell to hold a string value.
                        If HelperModule.ContainsNonPrintableChar(CType(row(fieldName), String)) Then
                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format("Record: {0} Field: '{1}' contains non-single byte character(s).", RecordNo + 1, fieldName), RecordNo + 1, True)
                        End If
                    End If
                Next

                ' RecordNo advances once per row, after every check has used it.
                RecordNo += 1
            Next

            ' Runs once after all rows so each group's count and total reflect the current rows.
            ' The zero-total check below reads those totals, and UpdateGroupTotal needs _Header to
            ' be at least 16 characters long.
            UpdateGroupTotal()

            'Validate for 0 Amount
            RecordNo = 0
            For Each row As DataRow In _PreviewTable.Rows
                ' Val makes a zero, negative or non-numeric total fail. Each row of a failing
                ' group is reported, since all rows of a group now share the total.
                If Val(row(ImportTemplateFields.TotalAmount).ToString) <= 0 Then
                    vError = New FileFormatError
                    vError.ColumnName = ImportTemplateFields.TotalAmount
                    vError.ColumnOrdinalNo = _PreviewTable.Columns(ImportTemplateFields.TotalAmount).Ordinal + 1
                    vError.Description = String.Format("Record: {0} Field: 'Total Amount' must be greater than zero.", RecordNo + 1)
                    vError.RecordNo = RecordNo + 1
                    _ValidationErrors.Add(vError)
                    _ErrorAtMandatoryField = True
                End If
                RecordNo += 1
            Next
        Catch ex As Exception
            Throw New Exception("Error on validation : " & ex.Message.ToString)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    'Procedure  : UpdateGroupTotal
    'Purpose    : Update header and group totals
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Private Sub UpdateGroupTotal()
        ' Replaces the header's tail with the last row's group number, then gives every row of
        ' each group the group's row count and the TotalAmount of the group's last row. It assumes
        ' group numbers run from 00001 to the last row's number in five-digit form and that
        ' _Header has at least 16 characters; otherwise Remove or Convert.ToInt32 throws. Example:
        ' rows with running totals 100, 250 and 300 all end with TotalTransactions 00003 and
        ' TotalAmount 300.
        Dim indexCounter As Integer = 0

        'Update header total instruction as running total
        _Header = _Header.Remove(16)
        ' Keeps the first 16 characters of the header and appends the quoted last group number,
        ' for example "00007" when there are seven groups.
        _Header = _Header & """" & _PreviewTable.Rows(_PreviewTable.Rows.Count - 1)(ImportTemplateFields.GroupSequenceNumber).ToString & """"
        Dim rowView As DataView
        Dim strFilter As String = String.Empty
        rowView = _PreviewTable.DefaultView
        ' The row filter stays set on the table's DefaultView after the loop, so later users of
        ' DefaultView see only the last group until the filter is reset.
        For indexCounter = 1 To Convert.ToInt32(_PreviewTable.Rows(_PreviewTable.Rows.Count - 1)(ImportTemplateFields.GroupSequenceNumber).ToString)
            strFilter = "[" & ImportTemplateFields.GroupSequenceNumber & "] = '" & (indexCounter).ToString("0000#") & "'"
            rowView.RowFilter = strFilter

            If rowView.Count > 0 Then
                For Each dv As DataRowView In rowView
                    dv(ImportTemplateFields.TotalTransactions) = (rowView.Count).ToString("0000#")
                    ' The view's last row carries the full running sum for the group when the view
                    ' keeps table order.
                    dv(ImportTemplateFields.TotalAmount) = rowView(rowView.Count - 1)(ImportTemplateFields.TotalAmount)
                Next
            End If
        Next
    End Sub

    '----------------------------------------------------------------------------
    'Function   : ValidateDataLength
    'Purpose    : Validate Data in File against Master Format
    'Date       : 
    'Change     :
    '----------------------------------------------------------------------------
    Protected Overrides Sub ValidateDataLength()

        ' Compares every field of every row whose bank-field Detail is not "No" (ignoring case)
        ' with its DataLength, adding one E09020050 error for each cell that is too long. The
        ' mandatory-error flag is raised only for fields IsAutoTrimmable rejects, so too-long
        ' auto-trimmable text alone does not set it.
        Try


            Dim Index As Integer = 0
            Dim vError As FileFormatError
            Dim objrows As IEnumerator = _PreviewTable.Rows.GetEnumerator
            Do While objrows.MoveNext
                Dim objrow As DataRow = CType(objrows.Current, DataRow)
                For Each fieldName As String In TblBankFields.Keys
                    ' Fields with Detail No are not written by GenerateFile, so their length is
                    ' not checked either.
                    If Not "No".Equals(TblBankFields(fieldName).Detail, StringComparison.InvariantCultureIgnoreCase) Then
                        If objrow(fieldName).ToString.Length > TblBankFields(fieldName).DataLength.Value Then

                            vError = New FileFormatError
                            vError.ColumnName = fieldName
                            vError.ColumnOrdinalNo = _PreviewTable.Columns(fieldName).Ordinal + 1
                            vError.Description = String.Format(MsgReader.GetString("E09020050"), "Record", Index + 1, fieldName, TblBankFields(fieldName).DataLength.Value)
                            vError.RecordNo = Index + 1
                            _ValidationErrors.Add(vError)

                            ' Record numbers here follow the current row order, which after
                            ' GenerateOutputFormat is the sorted order.
                            If Not IsAutoTrimmable(fieldName) Then _ErrorAtMandatoryField = True
                        End If
                    End If
                Next

                Index += 1
            Loop
        Catch ex As Exception
            Throw New MagicException("Error on validating Data Length: " & ex.Message.ToString)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    'Procedure  : FormatOutput
    'Purpose    : Round up Amount to 2 decimal place
    'Date       : 
    'Change     : 
    '--------------------------------------------------------------------------------------
    Protected Overrides Sub FormatOutput()

        ' Formats Amount and TotalAmount by currency, then trims and strips line breaks from every
        ' bank field. Amounts are formatted only when CurrencyCode is a bank field and Amount is
        ' non-empty and numeric; other currencies keep their text. Leading # characters add no
        ' padding, so INR 1234.5 becomes 1234.50. VND gets no decimals, so 1234.56 becomes 1235.
        Try
            Dim index As Integer = 0

            Dim objrows As IEnumerator
            objrows = _PreviewTable.Rows.GetEnumerator

            Do While objrows.MoveNext = True

                Dim objrow As DataRow = CType(objrows.Current, DataRow)

                ' Without a CurrencyCode bank field the amount formatting is skipped, but the
                ' cleanup of line breaks and spaces below still runs.
                If TblBankFields.ContainsKey(ImportTemplateFields.CurrencyCode) Then
                    'Denomination Calculation
                    If Not objrow(ImportTemplateFields.Amount).ToString.Trim = String.Empty And IsNumeric(objrow(ImportTemplateFields.Amount).ToString.Trim) Then
                        'VN Changes 20210908 - Amounts Decimals to Integers for VND
                        Select Case objrow(ImportTemplateFields.CurrencyCode).ToString.ToUpper
                            Case "INR"
                                ' TotalAmount is converted whenever Amount is numeric, so a blank
                                ' or non-numeric TotalAmount makes Convert.ToDecimal throw and
                                ' ends the method with "Error on Conversion".
                                objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("############0.00")
                                objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0.00")
                            Case "MYR"
                                objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("#######0.00")
                                objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0.00")
                            Case "VND" ' Vietnam currency  VND
                                ' VND is rounded to two places and then formatted without
                                ' decimals, so the format itself does the final rounding to a
                                ' whole number.
                                objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("############0")
                                objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0")
                            Case "PHP"
                                objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("###########0.00")
                                objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0.00")
                        End Select

                    End If
                End If

                'Replace \n, \r, \r\n with blank
                For Each fieldName As String In TblBankFields.Keys
                    ' Rows(index) is the row the enumerator just returned, since index advances
                    ' with it. CRLF pairs are removed before single CR and LF characters, and
                    ' every field is trimmed.
                    _PreviewTable.Rows(index)(fieldName) = _PreviewTable.Rows(index)(fieldName).ToString.Trim
                    _PreviewTable.Rows(index)(fieldName) = _PreviewTable.Rows(index)(fieldName).ToString.Replace(MagicConstants.CarriageReturnLineFeed, String.Empty)
                    _PreviewTable.Rows(index)(fieldName) = _PreviewTable.Rows(index)(fieldName).ToString.Replace(MagicConstants.LineFeed, String.Empty)
                    _PreviewTable.Rows(index)(fieldName) = _PreviewTable.Rows(index)(fieldName).ToString.Replace(MagicConstants.CarriageReturn, String.Empty)
                    _PreviewTable.Rows(index)(fieldName) = _PreviewTable.Rows(index)(fieldName).ToString.Replace(MagicConstants.CarriageReturnLineFeed, String.Empty)
                Next
                index += 1
            Loop
        Catch ex As Exception
            Throw New Exception("Error on Conversion : " & ex.Message.ToString)
        End Try
    End Sub

    '----------------------------------------------------------------------------
    'Function   : EncryptNormalOutput
    'Purpose    : Encrypt Customer Normal Output
    'Date       : 
    'Change     :
    '----------------------------------------------------------------------------
    Private Sub EncryptNormalOutput(ByVal GiroGPG As String, ByVal argInputFile As String, ByVal argOutputFile As String, ByVal keyType As String)
        ' Runs an external GnuPG process that writes an ASCII-armoured copy of argInputFile,
        ' encrypted to a recipient key, to argOutputFile. --homedir is set to the folder
        ' containing GiroGPG, so keys are read from there even for India, where the executable run
        ' is BaseFileFormat.GnuPG147. Paths are placed inside quotes in the argument string so
        ' spaces in them are kept.
        Dim strPassPhraseAndKeyOption As String = System.IO.Path.GetDirectoryName(GiroGPG)
        Dim strGPGCommandLine As String = ""
        ' The key type picks the recipient and executable. INDIA also adds --always-trust, which
        ' makes the tool accept the recipient key without a trust check.
        If keyType.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase) Then
            strGPGCommandLine = " --output """ & argOutputFile & """ -er OmakaseIndiaNew --always-trust --armor """ & argInputFile & """"
        Else
            strGPGCommandLine = " --output """ & argOutputFile & """ -er mygiro_normal  --armor """ & argInputFile & """"
        End If

        ' --homedir must come before the other options, so it is prepended to the argument string
        ' built above.
        strGPGCommandLine =
        "--homedir " & """" & strPassPhraseAndKeyOption & """" & strGPGCommandLine

        ' IIf evaluates both choices and returns Object; Process.Start receives it as the file
        ' name of the executable.
        Dim objProcess As Process = Process.Start(IIf(keyType.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase), BaseFileFormat.GnuPG147, GiroGPG), strGPGCommandLine)

        ' Blocks until encryption finishes. A non-zero exit code throws, and the caller's Finally
        ' still deletes the plain temporary file.
        objProcess.WaitForExit()

        If Not objProcess.ExitCode = 0 Then
            objProcess.Dispose()
            Throw New Exception("Failed to encrypt normal file!")
        End If
        objProcess.Close()
        objProcess.Dispose()
    End Sub


    '--------------------------------------------------------------------------------------
    'Function   : GenerateFile
    'Purpose    : Generate File
    'Date       : 
    'Change     :
    '--------------------------------------------------------------------------------------
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean

        ' Writes the prepared rows as text. Each bank field marked for detail output goes either
        ' into the group line (group-level fields) or into the transaction line, both
        ' comma-separated and wrapped in the template's enclosure character when one is set. A
        ' group line is written before the first transaction of each group. More than 5000 rows
        ' are written as several files of 5000 rows, each with its own header, and each file can
        ' be encrypted.
        Dim strOutput As String = String.Empty

        Dim index1 As Integer = 1

        Dim strTransactionLine As String = ""
        Dim accountinf As String = ""

        Dim customerline As Integer = 0

        Dim filenames As Integer = 0

        Dim Splitvalue As Integer = 1
        ' Up to 5000 rows give one file, 5001 to 10000 two files, and 10001 to 15000 three files.
        ' PrepareDatatoGenerateFile renumbers groups so each file restarts at 00001. More than
        ' 15000 rows throw before the Try, so that message is not given the file-generation
        ' prefix.
        If _PreviewTable.Rows.Count <= 15000 Then
            If _PreviewTable.Rows.Count > 10000 Then
                PrepareDatatoGenerateFile(10000)
                Splitvalue = 3
            ElseIf _PreviewTable.Rows.Count > 5000 Then
                PrepareDatatoGenerateFile(5000)
                Splitvalue = 2
            Else
                Splitvalue = 1
            End If

        Else
            Throw New Exception("Source file data is too large to handle for file splitting! Please split the source file manually and perform conversion again.")
        End If

        Try
            Dim CurrentMasterTemplate As MasterTemplateNonFixed

            ' Comparing GetType values accepts only MasterTemplateNonFixed itself, not a type
            ' derived from it.
            If _objMaster.GetType = GetType(MasterTemplateNonFixed) Then
                CurrentMasterTemplate = DirectCast(_objMaster, MasterTemplateNonFixed)
            Else
                Throw New Exception("Invalid master Template")
            End If

            Dim strEnclosureChar As String
            ' An empty or missing enclosure setting writes values bare. Otherwise the trimmed
            ' enclosure text is placed on both sides of every value.
            If HelperModule.IsNothingOrEmptyString(CurrentMasterTemplate.EnclosureCharacter) Then
                strEnclosureChar = ""
            Else
                strEnclosureChar = CurrentMasterTemplate.EnclosureCharacter.Trim
            End If

            Dim objrows As IEnumerator
            objrows = _PreviewTable.Rows.GetEnumerator
            Do While objrows.MoveNext = True
                Dim objrow As DataRow = CType(objrows.Current, DataRow)
                strTransactionLine = ""
                accountinf = ""


                For Each fieldName As String In TblBankFields.Keys
                    ' Fields whose Detail is NO (ignoring case) are left out, and ConsolidateField
                    ' is never written.
                    If Not TblBankFields(fieldName).Detail.ToUpper = "NO" Then


                        If fieldName.Equals(ImportTemplateFields.ConsolidateField, StringComparison.InvariantCultureIgnoreCase) Then
                            Continue For
                        End If


                        Select Case fieldName.ToUpper
                            ' These group-level fields form the group line, and every other field
                            ' goes to the transaction line, each in TblBankFields order.
                            Case ImportTemplateFields.GroupRecordID.ToUpper,
                                 ImportTemplateFields.GroupSequenceNumber.ToUpper,
                                 ImportTemplateFields.GroupName.ToUpper,
                                 ImportTemplateFields.ValueDate.ToUpper,
                                 ImportTemplateFields.DebitType.ToUpper,
                                 ImportTemplateFields.Confidential.ToUpper,
                                 ImportTemplateFields.SettlementAccountNo.ToUpper,
                                 ImportTemplateFields.CurrencyCode.ToUpper,
                                 ImportTemplateFields.TotalTransactions.ToUpper,
                                 ImportTemplateFields.TotalAmount.ToUpper
                                If fieldName.ToUpper = ImportTemplateFields.TotalAmount.ToUpper Then
                                    Dim total As New Decimal
                                    total = Math.Abs(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString))

                                    ' TotalAmount is reformatted per currency with the same
                                    ' patterns as FormatOutput. A non-numeric value makes
                                    ' Convert.ToDecimal throw, which aborts generation.
                                    Select Case objrow(ImportTemplateFields.CurrencyCode).ToString.ToUpper
                                        Case "INR"
                                            objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0.00")
                                        Case "MYR"
                                            objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0.00")
                                        Case "VND" 'VN 0-Decimal 20210908
                                            objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0")
                                        Case "PHP"
                                            objrow(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.TotalAmount).ToString), 2).ToString("############0.00")
                                    End Select

                                End If

                                'Append Values
                                If strEnclosureChar.Trim = String.Empty Then
                                    ' Example: with enclosure " and values 0010 and 00001, the
                                    ' group line is "0010","00001"; with no enclosure it is
                                    ' 0010,00001.
                                    If strTransactionLine = "" Then
                                        strTransactionLine += objrow(fieldName).ToString
                                    Else
                                        strTransactionLine += "," & objrow(fieldName).ToString
                                    End If
                                Else
                                    If strTransactionLine = "" Then
                                        strTransactionLine += strEnclosureChar & objrow(fieldName).ToString & strEnclosureChar
                                    Else
                                        strTransactionLine += "," & strEnclosureChar & objrow(fieldName).ToString & strEnclosureChar
                                    End If
                                End If
                            Case Else
                                ' Amount is formatted here with the same per-currency patterns as
                                ' in FormatOutput, so Malaysia amounts use the shorter #######0.00
                                ' pattern.
                                If fieldName.ToUpper = ImportTemplateFields.Amount.ToUpper Then

                                    Dim total As New Decimal
                                    total = Math.Abs(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString))
                                    Select Case objrow(ImportTemplateFields.CurrencyCode).ToString.ToUpper
                                        Case "INR"
                                            objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("############0.00")
                                        Case "MYR"
                                            objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("#######0.00")
                                        Case "VND"  'VN 0-Decimal 20210908
                                            objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("############0")
                                        Case "PHP"
                                            objrow(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(objrow(ImportTemplateFields.Amount).ToString), 2).ToString("###########0.00")
                                    End Select

                                End If

                                'Append Transaction Values
                                If strEnclosureChar.Trim = String.Empty Then
                                    If accountinf = "" Then
                                        accountinf += objrow(fieldName).ToString
                                    Else
                                        accountinf += "," & objrow(fieldName).ToString
                                    End If
                                Else
                                    If accountinf = "" Then
                                        accountinf += strEnclosureChar & objrow(fieldName).ToString & strEnclosureChar
                                    Else
                                        accountinf += "," & strEnclosureChar & objrow(fieldName).ToString & strEnclosureChar
                                    End If
                                End If

                        End Select
                    End If
                Next


                'This process splits the files and highlights the records with blank lines, so that the partner can split the file based on the blank lines
                If Not (customerline = _PreviewTable.Rows.Count - 1) Then
                    ' TransactionSequenceNumber 1 marks a group's first row, whose group line is
                    ' written just before its transaction line. Later rows of the group write only
                    ' their transaction line. A value that is not an integer throws and aborts
                    ' generation.
                    If Convert.ToInt32(objrow(ImportTemplateFields.TransactionSequenceNumber).ToString) = 1 Then
                        strOutput += strTransactionLine + vbCrLf
                        index1 += 1
                        If customerline = 4999 Or customerline = 9999 Or customerline = 1499 Then
                            index1 = 0

                        End If
                        strOutput += accountinf + vbCrLf

                    Else
                        strOutput += accountinf + vbCrLf
                    End If
                Else


                    ' The last row is written without a trailing CRLF, so the final file ends
                    ' without a line break, while files written at a split end with one.
                    If Convert.ToInt32(objrow(ImportTemplateFields.TransactionSequenceNumber).ToString) = 1 Then
                        strOutput += strTransactionLine + vbCrLf
                        index1 += 1
                        strOutput += accountinf

                    Else
                        strOutput += accountinf

                    End If


                End If
                customerline += 1

                ' After the 5000th, 10000th or 15000th row, while more files remain (Splitvalue
                ' above 1), the text gathered so far becomes one file whose header carries that
                ' chunk's last group number. strOutput then starts empty for the next chunk.
                If (customerline = 5000 Or customerline = 10000 Or customerline = 15000) AndAlso Splitvalue > 1 Then
                    Splitvalue -= 1
                    ' Keeps the header's first 16 characters and appends the quoted group number
                    ' of the chunk's last row, which after renumbering equals the chunk's group
                    ' count.
                    _Header = _Header.Remove(16)
                    _Header = _Header & """" & _PreviewTable.Rows(customerline - 1)(ImportTemplateFields.GroupSequenceNumber).ToString & """"
                    strOutput = _Header & vbCrLf & strOutput
                    filenames += 1
                    ' The first split removes .txt and adds _1.txt. Later splits remove the
                    ' six-character _1.txt tail and add _2.txt, so out.txt becomes out_1.txt and
                    ' then out_2.txt.
                    _outputFile = IIf(filenames = 1, _outputFile.Remove(_outputFile.Length - 4), _outputFile.Remove(_outputFile.Length - 6)) & "_" & filenames.ToString & ".txt"
                    If CurrentMasterTemplate.EncryptCustomerOutputFile Then
                        ' The plain text is written to "<name>_tmp.txt" and encrypted into the
                        ' final name. The temporary file is deleted once encryption has finished,
                        ' also when it fails.
                        Dim OutputFile As String = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                        ' If SaveTextToFile returns False, nothing is encrypted and no error is
                        ' raised here.
                        If SaveTextToFile(strOutput, OutputFile) Then
                            Try
                                EncryptNormalOutput(IIf(GCPCOUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase), BaseFileFormat.GnuPG147, BaseFileFormat.GIROENGnu147), OutputFile, _outputFile, GCPCOUNTRY)
                            Finally
                                'Delete temp file
                                Dim fiOriginalFile As New FileInfo(OutputFile)
                                If fiOriginalFile.Exists Then
                                    fiOriginalFile.Delete()
                                End If
                            End Try

                        End If
                    Else
                        SaveTextToFile(strOutput, _outputFile)
                    End If

                    strOutput = ""
                End If

            Loop

            ' The final file takes the next number. Removing the last five characters drops the
            ' digit and .txt, so out_1.txt becomes out_2.txt with two files, and out_2.txt becomes
            ' out_3.txt with three.
            If filenames > 0 Then
                filenames = filenames + 1
                _outputFile = _outputFile.Remove(_outputFile.Length - 5) & filenames.ToString + ".txt"
                _Header = _Header.Remove(16)
                _Header = _Header & """" & _PreviewTable.Rows(customerline - 1)(ImportTemplateFields.GroupSequenceNumber).ToString & """"
            End If

            ' With no split, the single file uses _Header exactly as it was built earlier.
            strOutput = _Header + vbCrLf + strOutput
            'Write to file

            If CurrentMasterTemplate.EncryptCustomerOutputFile Then
                Dim OutputFile As String = _outputFile.Substring(0, _outputFile.LastIndexOf(".")) & "_tmp.txt"
                If SaveTextToFile(strOutput, OutputFile) Then
                    Try
                        EncryptNormalOutput(IIf(GCPCOUNTRY.Equals("INDIA", StringComparison.CurrentCultureIgnoreCase), BaseFileFormat.GnuPG147, BaseFileFormat.GIROENGnu147), OutputFile, _outputFile, GCPCOUNTRY)
                    Finally
                        'Delete temp file
                        Dim fiOriginalFile As New FileInfo(OutputFile)
                        If fiOriginalFile.Exists Then
                            fiOriginalFile.Delete()
                        End If
                    End Try

                End If
            Else
                ' Unencrypted output goes straight to _outputFile, and the return value of
                ' SaveTextToFile is not checked.
                SaveTextToFile(strOutput, _outputFile)
            End If
            ' Assigning to the function name sets the result that the Return below passes back;
            ' failures never reach this line because they throw.
            GenerateFile = True

        Catch ex As Exception
            Throw New Exception("Error on file generation : " & ex.Message.ToString)
        End Try

        Return GenerateFile
    End Function

    '----------------------------------------------------------------------------
    'Procedure  : ConsolidatedData
    'Purpose    : Generatedataview and bind to datagrid
    'Date       : 13 June 2012
    'Change     :
    '----------------------------------------------------------------------------
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String),
                                        ByVal ReferenceFields As List(Of String),
                                        ByVal AppendText As List(Of String))

        ' Merges rows that share the same values in every group-by field into one row. Its amount
        ' is their sum (negated with the negative payment option), its reference fields join the
        ' rows' values after optional prefixes, and its other fields come from the group's first
        ' row. _PreviewTable is then replaced and the header, trailer, formatting and all
        ' validations run again. Nothing happens when there are no group-by fields or
        ' IsConsolidated is already set.
        If GroupByFields.Count = 0 OrElse IsConsolidated Then Exit Sub

        ' If ConsolidateField is a group-by field but blank in every row, consolidation stops and
        ' IsConsolidated is set to False.
        If GroupByFields.Contains(ImportTemplateFields.ConsolidateField) = True Then
            Dim IsConsoliDataExist As Boolean = False
            For Each row As DataRow In _PreviewTable.Rows
                If Not row(ImportTemplateFields.ConsolidateField).ToString.Trim = String.Empty Then
                    IsConsoliDataExist = True
                    Exit For
                End If
            Next

            If Not IsConsoliDataExist Then
                IsConsolidated = False
                Exit Sub
            End If
        End If

        ' IIf keeps the upper bound at 0 for empty lists, so arrReferenceFields always has at
        ' least one row, and row 0 defaults to empty strings. An empty reference list therefore
        ' yields one blank entry, which the later loops skip. Column 0 holds the AppendText prefix
        ' and column 1 the field name.
        Dim arrGroupByFields(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1)) As String
        Dim arrReferenceFields(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1) As String

        'Default values
        arrReferenceFields(0, 0) = ""
        arrReferenceFields(0, 1) = ""

        'Populate Group By Fields
        For i As Integer = 0 To GroupByFields.Count - 1
            arrGroupByFields(i) = GroupByFields.Item(i)
        Next

        'Populate Reference Fields
        For i As Integer = 0 To ReferenceFields.Count - 1
            ' A reference field with no matching AppendText entry gets an empty prefix.
            If i < AppendText.Count Then
                arrReferenceFields(i, 0) = AppendText.Item(i)
            Else
                arrReferenceFields(i, 0) = ""
            End If
            arrReferenceFields(i, 1) = ReferenceFields.Item(i)
        Next

        Dim uniqueValue As String = String.Empty
        Dim lstUniqueValue As New List(Of String)
        Dim totalAmt As Decimal = 0
        ' Room for 55 reference fields, at indexes 0 to 54.
        Dim arrRefValues(54) As String
        Dim strCurrency As String = ""

        Try
            'Create consolidate Data table
            _consolidatedDataView = _PreviewTable.DefaultView
            ' The consolidated table gets every column of _PreviewTable, all typed as String, so
            ' the replaced _PreviewTable also holds only string columns.
            _consolidatedData = New DataTable

            'Create culumn
            For Each objColumn As DataColumn In _PreviewTable.Columns
                _consolidatedData.Columns.Add(objColumn.ColumnName, GetType(String))
            Next

            'Convert Group Fields Value to header name if contain
            For i As Integer = 0 To arrGroupByFields.GetUpperBound(0)
                ' Group-by names are matched to TblBankFields keys ignoring case and replaced with
                ' the key's spelling, so filters and lookups use the template's exact names.
                If arrGroupByFields(i).Trim.Length <> 0 Then
                    For Each strKey As String In TblBankFields.Keys
                        If strKey.ToUpper = arrGroupByFields(i).ToUpper Then
                            arrGroupByFields(i) = strKey
                        End If
                    Next
                End If
            Next

            'Validate Groupby Field Exists in Template
            For Each strField As String In arrGroupByFields
                ' A group-by name with no matching bank field stops consolidation with an
                ' exception.
                If Not TblBankFields.ContainsKey(strField) Then
                    Throw New Exception("Group by field not defined in Master Template")
                End If
            Next

            For Each objrow As DataRow In _PreviewTable.Rows
                ' Builds one DataView filter per row by joining "column = 'value'" terms with AND,
                ' passing names and values through the escape helpers, then strips the 1=1 seed.
                ' Group-by fields X and Y with values 100 and MYR give X = '100' AND Y = 'MYR'.
                uniqueValue = "1=1"
                For Each strField As String In arrGroupByFields
                    If Not IsNothingOrEmptyString(strField) Then
                        uniqueValue = String.Format("{0} AND {1} = '{2}'", uniqueValue, EscapeSpecialCharsForColumnName(strField), EscapeSingleQuote(objrow(strField).ToString))
                    End If
                Next

                uniqueValue = uniqueValue.Replace("1=1 AND ", "")
                uniqueValue = uniqueValue.Replace("1=1", "")
                If Not uniqueValue = "" Then
                    ' Each distinct filter is kept once, in order of first appearance, so
                    ' consolidated rows follow the order in which their groups first occur.
                    If lstUniqueValue.IndexOf(uniqueValue) = -1 Then
                        lstUniqueValue.Add(uniqueValue)
                    End If
                End If
            Next

            'Convert Reference Fields Value to header name if contain
            For i As Integer = 0 To arrReferenceFields.GetUpperBound(0)
                If arrReferenceFields(i, 1).Trim.Length <> 0 Then
                    For Each strKey As String In TblBankFields.Keys
                        If strKey.ToUpper = arrReferenceFields(i, 1).ToUpper Then
                            arrReferenceFields(i, 1) = strKey
                        End If
                    Next
                End If
            Next

            'Validate Reference Field Exists in Template
            For i As Integer = 0 To arrReferenceFields.GetUpperBound(0)
                If arrReferenceFields(i, 1).Trim.Length <> 0 AndAlso Not TblBankFields.ContainsKey(arrReferenceFields(i, 1).ToString) Then
                    Throw New Exception("Reference field not defined in Master Template")
                End If
            Next

            For Each dimValue As String In lstUniqueValue

                'Filter Data for each Dimension
                _consolidatedDataView.RowFilter = String.Empty
                _consolidatedDataView.RowFilter = dimValue
                ' firstRow is read before the count check. The filter was built from an existing
                ' row, so the view holds at least that row.
                Dim firstRow As DataRow = _consolidatedDataView(0).Row

                If _consolidatedDataView.Count > 0 Then

                    'Re-set Reference Field value
                    For i As Integer = 0 To arrReferenceFields.GetUpperBound(0)
                        If Not arrReferenceFields(i, 1) = "" Then
                            ' Each reference value starts from its prefix again for every group,
                            ' so text from the previous group is not carried over.
                            arrRefValues(i) = arrReferenceFields(i, 0).ToString
                        End If
                    Next

                    'Reset Total Amount
                    totalAmt = 0

                    'Get Total Amount + Append Values
                    For Each rowView As DataRowView In _consolidatedDataView
                        If _isNegativePaymentOption Then
                            ' With the negative payment option, each source amount is negated
                            ' as it is summed. The source rows keep their amounts, so that no
                            ' row moves into the filter of a later group.
                            totalAmt -= Convert.ToDecimal(rowView.Item(_amountFieldName).ToString)
                        Else
                            ' Example: amounts 100.50 and 49.50 give 150.00 here, or -150.00 with
                            ' the negative payment option.
                            totalAmt += Convert.ToDecimal(rowView.Item(_amountFieldName).ToString)
                        End If
                        'Append values
                        For i As Integer = 0 To arrReferenceFields.GetUpperBound(0)
                            If Not arrReferenceFields(i, 1).Trim.Length = 0 Then
                                ' Each value is added with a trailing comma, which is removed when
                                ' the row is filled. Prefix INV: with values A1 and A2 gives
                                ' INV:A1,A2.
                                arrRefValues(i) = arrRefValues(i) & rowView.Item(arrReferenceFields(i, 1).ToString) & ","
                            End If
                        Next
                    Next
                End If

                'Consolidate Data
                Dim drNew As DataRow = _consolidatedData.NewRow
                ' All bank fields are copied from the group's first source row, so fields that are
                ' neither group-by nor reference fields take the first row's value.
                For Each fieldName As String In TblBankFields.Keys
                    ' Amount and TotalAmount are rewritten after every field copy, so whatever the
                    ' key order, the values left after the last pass are the group total formatted
                    ' by currency, with TotalAmount equal to Amount. Columns of _PreviewTable that
                    ' are not bank fields stay empty in the new row.
                    drNew.Item(fieldName) = firstRow.Item(fieldName)
                    drNew(_amountFieldName) = totalAmt.ToString


                        ' For a currency other than INR, MYR, VND or PHP, Amount keeps the plain
                        ' Decimal text of the total.
                        strCurrency = drNew(ImportTemplateFields.CurrencyCode).ToString.ToUpper
                        If drNew(_amountFieldName).ToString <> String.Empty Then
                            Select Case strCurrency
                                Case "INR"
                                    drNew(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("############0.00")
                                    drNew(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("############0.00")
                                Case "MYR"
                                    drNew(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("#######0.00")
                                    drNew(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("############0.00")
                                Case "VND" 'VN 0-decimal for Amounts
                                    drNew(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("############0")
                                    drNew(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("############0")
                                Case "PHP"
                                    drNew(ImportTemplateFields.Amount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("###########0.00")
                                    drNew(ImportTemplateFields.TotalAmount) = Math.Round(Convert.ToDecimal(drNew(ImportTemplateFields.Amount).ToString), 2).ToString("############0.00")
                            End Select
                        End If
                    Next

                'Update Reference Field Value
                For i As Integer = 0 To arrReferenceFields.GetUpperBound(0)
                    If arrReferenceFields(i, 1).Trim.Length <> 0 Then
                        ' Substring drops the trailing comma. arrRefValues(i) is never empty here
                        ' because each group has at least one row.
                        drNew.Item(arrReferenceFields(i, 1)) = arrRefValues(i).Substring(0, arrRefValues(i).Length - 1)
                    End If
                Next

                _consolidatedData.Rows.Add(drNew)
            Next

            ' _totalRecordCount keeps the row count before merging, and _consolidatedRecordCount
            ' the count after.
            _totalRecordCount = _PreviewTable.Rows.Count
            If _consolidatedData.Rows.Count > 0 Then
                'Replace data of _PreviewTable with consolidatedData
                _consolidatedRecordCount = _consolidatedData.Rows.Count
                _PreviewTable.Rows.Clear()
                ' The copy makes _PreviewTable independent of _consolidatedData, so later edits to
                ' the preview do not change the consolidated table.
                _PreviewTable = _consolidatedData.Copy

            Else
                _consolidatedRecordCount = 0
            End If

            ' Errors are cleared before revalidating. GenerateHeader must run before Validate
            ' because UpdateGroupTotal keeps the first 16 characters of _Header.
            ValidationErrors.Clear()
            'Re-generate Header/Trailer
            GenerateHeader()
            GenerateTrailer()

            ' Formatting runs before the validations, so length checks see amounts in their output
            ' form.
            FormatOutput()

            'Revalidate Data length after Consolidation
            ValidateDataLength()

            'Validate Mandatory Fields
            ValidateMandatoryFields()

            'Perform Validation
            Validate()

            'Validate Pre-Generate File
            ConversionValidation()

        Catch ex As Exception
            Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
        End Try
    End Sub

    '----------------------------------------------------------------------------
    'Procedure  : ConversionValidation
    'Purpose    : Validate amount before generating file
    'Date       :
    'Change     :
    '----------------------------------------------------------------------------
    Protected Overrides Sub ConversionValidation()
        ' Checks each row's amount before generation. Amounts that parse as Decimal and are zero
        ' or negative add an E09050082 error when the data is consolidated, but otherwise only set
        ' _ErrorAtMandatoryField. An amount longer than its DataLength also sets the flag. Amounts
        ' that do not parse skip both checks.
        Dim amount As Decimal = 0
        Dim errorindex As Integer = 0
        For Each row As DataRow In _PreviewTable.Rows
            'Validate Amount
            If Decimal.TryParse(row(_amountFieldName), amount) Then
                If IsConsolidated Then
                    If amount <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", errorindex + 1, _amountFieldName), errorindex + 1, True)
                    End If
                Else
                    If amount <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If

                'Validate Amount Data Length
                If row(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength.Value Then
                    ' Only the flag is set here, without adding an error entry; ValidateDataLength
                    ' reports the length error itself.
                    _ErrorAtMandatoryField = True
                End If
            End If
            errorindex = errorindex + 1
        Next
    End Sub
End Class
