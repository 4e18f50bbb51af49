' Validates customer master-data rows held in _PreviewTable and writes them out as comma-separated
' text. Validate walks the rows, checking that Account No is present when a pattern ID or alias is
' given, and that Currency is in an allowed list. GenerateFile needs a MasterTemplateNonFixed and
' writes every TblBankFields column of each row, wrapped in the template's enclosure character, to
' the output file. Shared arrays supply the field lists the base class reads through overridden
' properties. The amount, group-by and reference lists are empty.
Imports System.IO
Imports System.Text
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports System.Text.RegularExpressions
Public Class CarrotCustomerDataFormat
    Inherits BaseFileFormat

    Private Shared _amountFieldName As String = ""
    Private Shared _validgroupbyFields As String() = {}
    Private Shared _validreferenceFields As String() = {}
    ''' <summary>
    ''' Exposed publicly through EditableFields. Customer Code is editable but is not in the
    ''' auto-trim list below, so it keeps its surrounding spaces.
    ''' </summary>
    Private Shared _editableFields As String() = {"Customer Code", "Customer Name", "Account No", "Currency", "Reconciliation Pattern ID", "Reconciliation Pattern Name", "Alias", "Affiliate", "Note"}
    Private Shared _autoTrimmableFields As String() = {"Customer Name", "Account No", "Currency", "Reconciliation Pattern ID", "Reconciliation Pattern Name", "Alias", "Affiliate", "Note"}
    Public Sub New()
    End Sub
    Protected Overrides ReadOnly Property AutoTrimmableFields As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property
    Public Shared ReadOnly Property EditableFields As String()
        Get
            Return _editableFields
        End Get
    End Property
    Protected Overrides ReadOnly Property AmountFieldName As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName As String


        Get
            ' Matches the string returned by the shared OutputFormatString.
            Return "CARROTCustomer"
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidGroupByFields As String()
        Get

            Return _validgroupbyFields
        End Get
    End Property
    Protected Overrides ReadOnly Property ValidReferenceFields As String()
        Get
            Return _validreferenceFields
        End Get
    End Property

    Public Overloads Shared Function OutputFormatString() As String
        Return "CARROTCustomer"
    End Function

    Protected Overrides Sub FormatOutput()
    End Sub

    Protected Overrides Sub ApplyValueDate()
    End Sub
    Protected Overrides Sub GenerateOutputFormat()
    End Sub

    Protected Overrides Sub GenerateOutputFormat1()
    End Sub

    Protected Overrides Sub Validate()
        Dim RowCount As Integer = 0
        Dim rgx As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)
        Try
            For Each dr As DataRow In _PreviewTable.Rows
                ' An empty Account No is allowed unless Reconciliation Pattern ID or Alias is
                ' filled in. Record and column numbers in the message are 1-based.
                If dr("Account No").ToString = String.Empty Then
                    If (dr("Reconciliation Pattern ID").ToString <> String.Empty) OrElse (dr("Alias").ToString <> String.Empty) Then
                        AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", RowCount + 1, "Account No", "'Reconciliation Pattern ID' or 'Alias' is provided"), RowCount + 1, True)
                    End If
                End If
                If dr("Currency").ToString <> String.Empty Then
                    Dim ValidCurrency As Boolean = False
                    ' The currency check runs only when the Currency bank field has a non-empty
                    ' DefaultValue. Otherwise any currency passes.
                    If IsNothingOrEmptyString(TblBankFields("Currency").DefaultValue) = False Then
                        If TblBankFields("Currency").DefaultValue.Length > 0 Then
                            ' The allowed codes are split on commas without trimming and compared
                            ' case-insensitively. With "USD,EUR", the value "usd" passes and "JPY"
                            ' fails. With "USD, EUR", the value "EUR" fails because the list item
                            ' is " EUR".
                            Dim CodeList As String() = TblBankFields("Currency").DefaultValue.Split(","c)
                            For Each sCode As String In CodeList
                                If dr("Currency").ToString.Equals(sCode, StringComparison.InvariantCultureIgnoreCase) Then
                                    ValidCurrency = True
                                    Exit For
                                End If
                            Next

                            If ValidCurrency = False Then
                                Dim Err As New FileFormatError
                                Err.ColumnName = "Currency"
                                Err.ColumnOrdinalNo = _PreviewTable.Columns("Currency").Ordinal + 1
                                Err.Description = String.Format("Record: {0} Field: 'Currency' is not a valid 'Currency'.", RowCount + 1)
                                Err.RecordNo = RowCount + 1
                                _ValidationErrors.Add(Err)
                                ' A currency failure also marks the error as being at a mandatory
                                ' field.
                                _ErrorAtMandatoryField = True
                            End If
                        End If
                    End If
                End If
                ' The counter advances after the checks, so RowCount + 1 is the record number of
                ' the current row.
                RowCount += 1
            Next
        Catch ex As Exception
            ' Any failure, such as a missing column, is rethrown as a plain Exception with a
            ' prefixed message.
            Throw New Exception("Error on validating Records: " + ex.Message.ToString())
        End Try
    End Sub
    Public Overrides Sub GenerateConsolidatedData(_groupByFields As List(Of String), _referenceFields As List(Of String), _appendText As List(Of String))
        If _groupByFields.Count > 0 Then
        End If
    End Sub
    Public Overrides Function GenerateFile(_userName As String, _sourceFile As String, _outputFile As String, _objMaster As Object) As Boolean
        Dim Result As Boolean
        Dim BodyText As String = String.Empty
        Dim RowText As String = String.Empty
        Dim EnclosedByChar As String
        Dim RowCount As Integer = 0
        Dim LastRowNo As Integer = _PreviewTable.Rows.Count - 1
        Dim MasterTmp As MasterTemplateNonFixed
        ' This compares exact types, so a subclass of MasterTemplateNonFixed is also rejected.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            MasterTmp = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        If IsNothingOrEmptyString(MasterTmp.EnclosureCharacter) = True Then
            EnclosedByChar = String.Empty
        Else
            ' A missing enclosure character means values are written unquoted.
            EnclosedByChar = MasterTmp.EnclosureCharacter.Trim
        End If

        Try
            For Each dr As DataRow In _PreviewTable.Rows
                RowText = String.Empty
                Dim IsFirstField As Boolean = True
                ' Columns are written in the key order of TblBankFields, and each key must exist
                ' as a column in _PreviewTable.
                For Each Field As String In TblBankFields.Keys
                    RowText = RowText & IIf(IsFirstField, "", ",") & EnclosedByChar & dr(Field).ToString() & EnclosedByChar
                    IsFirstField = False
                Next
                ' CRLF separates rows, but none follows the last row, since LastRowNo is Count -
                ' 1. With two rows the text is row1, CRLF, row2. An empty table produces an empty
                ' file body.
                BodyText = BodyText + RowText & IIf(RowCount = LastRowNo, "", vbCrLf)
                RowCount += 1
            Next
            ' The method's result is whatever SaveTextToFile reports.
            Result = SaveTextToFile(BodyText, _outputFile)
        Catch ex As Exception
            Throw New Exception("Error on file generation: " + ex.Message.ToString())
        End Try
        Return Result
    End Function

#Region "Unused Functions"


    Protected Overrides Sub ConversionValidation()
    End Sub

#End Region

End Class
