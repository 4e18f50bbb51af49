' Turns the common-template payment, withholding-tax and invoice source tables into the iFTS-2
' MultiLine text file, where each payment line is followed by its tax lines and then its invoice
' lines. ReadAllSourceData flattens the three sources into the shared _PreviewTable and tags each
' payment row with "F2". The Apply*, FormatOutput and validation overrides then rewrite and check
' that table in place, choosing rows by their Record Type-P, Record Type-W and Record Type-I
' cells. GenerateConsolidatedData splits the table with ForkPaymentRecords, groups the payments
' and rebuilds it with JoinPaymentRecords. GenerateFile writes the header and one comma-joined
' line per row in the Windows-874 code page.
Imports System.IO
Imports System.Text
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.Common
Imports System.Text.RegularExpressions

Public Class iFTS2MultiLineFormat
    Inherits BaseFileFormat

    ''' <summary>
    ''' Column templates for the three record kinds, built by SetupPTITables as an ID column
    ''' followed by that kind's field list. ReadAllSourceData walks their columns to decide which
    ''' bank fields fill each preview row. ForkPaymentRecords and JoinPaymentRecords reuse them as
    ''' working tables during consolidation, and GenerateConsolidatedData replaces _tblPayment with
    ''' the grouped result.
    ''' </summary>
    Dim _tblPayment As DataTable
    Dim _tblTax As DataTable
    Dim _tblInvoice As DataTable

    ''' <summary>
    ''' Private copies of the data model's payment, tax and invoice source tables. Each needs an ID
    ''' column, because ReadAllSourceData relates tax and invoice rows to payment rows through it.
    ''' ApplyLookup and ApplyCalculation also read _tblPaymentSrc rows by position.
    ''' </summary>
    Dim _tblPaymentSrc As DataTable
    Dim _tblTaxSrc As DataTable
    Dim _tblInvoiceSrc As DataTable

    ''' <summary>
    ''' The one amount column of the format. It is exposed through AmountFieldName, checked by
    ''' ConversionValidation, negated for the negative-payment option and summed when payments are
    ''' consolidated.
    ''' </summary>
    Private Shared _amountFieldName As String = "Gross Amount"
    ''' <summary>
    ''' Payments may be grouped by any payment field including Consolidate Field. The reference list
    ''' on the next line is the same set without Consolidate Field.
    ''' </summary>
    Private Shared _validgroupbyFields As String() = New String() {"Record Type-P", "Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Bank Charge", "Service Type", "Gross Amount", "Fax No.", "E-mail Address", "Attention", "Message to Beneficiary", "WHT Delivery Method", "Consolidate Field"}
    Private Shared _validReferenceFields As String() = New String() {"Record Type-P", "Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Bank Charge", "Service Type", "Gross Amount", "Fax No.", "E-mail Address", "Attention", "Message to Beneficiary", "WHT Delivery Method"}
    ''' <summary>
    ''' Every field of the three record kinds except Consolidate Field, in payment, tax, invoice
    ''' order. It is shared so callers can read it through EditableFields without an instance.
    ''' </summary>
    Private Shared _editableFields As String() = New String() {"Record Type-P", "Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Bank Charge", "Service Type", "Gross Amount", "Fax No.", "E-mail Address", "Attention", "Message to Beneficiary", "WHT Delivery Method", _
                                                               "Record Type-W", "W/H Tax No.", "Name", "Address", "Tax ID/ID Card No.", "No. (in the form)", "Tax Form", "The Payer of Income", "The Payer of Income Description", "Type of Income (1)", "Type of Income (1) Description", "Date (1)", "Amount Paid (1)", "Tax Rate (1)", "WHT Amount (1)", "Type of Income (2)", "Type of Income (2) Description", "Date (2)", "Amount Paid (2)", "Tax Rate (2)", "WHT Amount (2)", "Type of Income (3)", "Type of Income (3) Description", "Date (3)", "Amount Paid (3)", "Tax Rate (3)", "WHT Amount (3)", _
                                                               "Record Type-I", "Invoice No.", "Invoice Date", "Description", "Invoice Amount", "VAT", "Net Amount"}

    ''' <summary>
    ''' Free-text fields the base class may trim; codes, amounts and dates are absent from the list.
    ''' </summary>
    Private Shared _autoTrimmableFields As String() = New String() {"Beneficiary Name", "Fax No.", "E-mail Address", "Attention", "Message to Beneficiary", "W/H Tax No.", "Name", "Address", "No. (in the form)", "The Payer of Income Description", "Type of Income (1) Description", "Type of Income (2) Description", "Type of Income (3) Description", "Description"}
    ''' <summary>
    ''' The order of this array is the column order of a payment line in GenerateFile, which skips
    ''' Consolidate Field. Membership in it decides which translation, lookup, calculation and
    ''' string settings apply to P rows, and which cells make IdentifyRecordType call a row a
    ''' payment record.
    ''' </summary>
    Private Shared _fieldsPaymentRecord As String() = New String() {"Record Type-P", "Beneficiary Name", "Account No.", "Bank Code", "Branch Code", "Bank Charge", "Service Type", "Gross Amount", "Fax No.", "E-mail Address", "Attention", "Message to Beneficiary", "WHT Delivery Method", "Consolidate Field"}
    ''' <summary>
    ''' Column order of a withholding-tax line in GenerateFile. Settings whose bank field is in this
    ''' list are applied only to W rows.
    ''' </summary>
    Private Shared _fieldsTaxRecord As String() = New String() {"Record Type-W", "W/H Tax No.", "Name", "Address", "Tax ID/ID Card No.", "No. (in the form)", "Tax Form", "The Payer of Income", "The Payer of Income Description", "Type of Income (1)", "Type of Income (1) Description", "Date (1)", "Amount Paid (1)", "Tax Rate (1)", "WHT Amount (1)", "Type of Income (2)", "Type of Income (2) Description", "Date (2)", "Amount Paid (2)", "Tax Rate (2)", "WHT Amount (2)", "Type of Income (3)", "Type of Income (3) Description", "Date (3)", "Amount Paid (3)", "Tax Rate (3)", "WHT Amount (3)"}
    Private Shared _fieldsInvoiceRecord As String() = New String() {"Record Type-I", "Invoice No.", "Invoice Date", "Description", "Invoice Amount", "VAT", "Net Amount"}

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    Public Shared ReadOnly Property EditableFields As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return _amountFieldName
        End Get
    End Property

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            ' Same text as OutputFormatString, which is shared so the name can be read without
            ' creating an instance.
            Return "iFTS-2 MultiLine"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidGroupByFields() As String()
        Get
            Return _validgroupbyFields
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidReferenceFields() As String()
        Get
            Return _validReferenceFields
        End Get
    End Property

    Public Shared Function OutputFormatString() As String
        Return "iFTS-2 MultiLine"
    End Function

    ''' <summary>
    ''' The template tables must exist before ReadAllSourceData walks their columns, so they are
    ''' built here.
    ''' </summary>
    Public Sub New()
        SetupPTITables()
    End Sub

    Protected Overrides Sub ReadAllSourceData()

        Try
            ' The data model is either a text or an Excel common template; both expose the same
            ' three source tables. If the Excel cast fails too, its InvalidCastException reaches
            ' the outer handler and becomes the unsupported-template error.
            Try
                Dim commonTemplateText As CommonTemplateTextDetail = DirectCast(_DataModel, CommonTemplateTextDetail)
                _tblPaymentSrc = commonTemplateText._tblPaymentSrc.Copy()
                _tblTaxSrc = commonTemplateText._tblTaxSrc.Copy()
                _tblInvoiceSrc = commonTemplateText._tblInvoiceSrc.Copy()
            Catch ex As InvalidCastException
                Dim commonTemplateXL As CommonTemplateExcelDetail = DirectCast(_DataModel, CommonTemplateExcelDetail)
                _tblPaymentSrc = commonTemplateXL._tblPaymentSrc.Copy()
                _tblTaxSrc = commonTemplateXL._tblTaxSrc.Copy()
                _tblInvoiceSrc = commonTemplateXL._tblInvoiceSrc.Copy()
            End Try

            ' The tables are copies, so the relations and constraints below are attached to them
            ' and not to the data model's own tables.
            Dim ds As New DataSet
            ds.Tables.Add(_tblPaymentSrc)
            ds.Tables.Add(_tblTaxSrc)
            ds.Tables.Add(_tblInvoiceSrc)

            ' DataRelation built this way also adds a unique constraint on the payment ID and
            ' foreign-key constraints on the tax and invoice IDs. Duplicate payment IDs, or a tax
            ' or invoice ID with no matching payment, make Relations.Add throw, which ends in the
            ' generic read error.
            Dim relationPayment As DataRelation = New DataRelation("PaymentTax", ds.Tables(0).Columns("ID"), ds.Tables(1).Columns("ID"))
            Dim relationInvoice As DataRelation = New DataRelation("PaymentInvoice", ds.Tables(0).Columns("ID"), ds.Tables(2).Columns("ID"))

            ds.Relations.Add(relationPayment)
            ds.Relations.Add(relationInvoice)

            ' MapSourceField values are shared state. Each pass sets SourceFieldValue on the
            ' mapped source fields and then reads the bank fields' MappedValues, so the value
            ' setting must finish before the row below is filled.
            For Each dr As DataRow In ds.Tables(0).Rows
                ' Populate MasterTemplateNonFixed object with data
                For Each item As MapBankField In TblBankFields.Values
                    ' Only bank fields of the payment record are refreshed here. A source column
                    ' is looked up first in the payment table, then the tax table, then the
                    ' invoice table, and the first table that has it supplies the value.
                    If Array.IndexOf(_fieldsPaymentRecord, item.BankField) <> -1 Then

                        For Each bf As MapSourceField In item.MappedSourceFields
                            If _tblPaymentSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                bf.SourceFieldValue = Convert.ToString(dr(bf.SourceFieldName))
                            ElseIf _tblTaxSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                ' A payment line can draw on tax or invoice columns; only the
                                ' first child row is used. With no child row the field is left
                                ' unchanged.
                                Dim rowsTax() As DataRow = dr.GetChildRows("PaymentTax")
                                If (rowsTax.Length > 0) Then
                                    bf.SourceFieldValue = rowsTax(0)(bf.SourceFieldName)
                                End If
                            ElseIf _tblInvoiceSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                Dim rowsInv() As DataRow = dr.GetChildRows("PaymentInvoice")
                                If (rowsInv.Length > 0) Then
                                    bf.SourceFieldValue = rowsInv(0)(bf.SourceFieldName)
                                End If
                            End If
                        Next
                    End If
                Next

                ' Each _tblPayment column except ID must be a key of TblBankFields and a column of
                ' _PreviewTable. Tax and invoice columns of this row stay DBNull until the
                ' clean-up pass below.
                Dim row = _PreviewTable.NewRow
                ' Every payment row gets "F2", so the first row, which GenerateHeader and the
                ' header checks read, carries it whenever it is a payment row.
                row("File Format Type") = "F2"

                For Each col As DataColumn In _tblPayment.Columns
                    If col.ColumnName <> "ID" Then
                        row(col.ColumnName) = TblBankFields(col.ColumnName).MappedValues
                    End If
                Next
                _PreviewTable.Rows.Add(row)

                ' Populate MasterTemplateNonFixed object with data
                Dim rowsPmt() As DataRow = dr.GetChildRows("PaymentTax")
                ' One W row per related tax row, in child-row order. Payment-sourced values come
                ' from the parent, tax values from this child t, and invoice values from the first
                ' invoice child.
                For Each t As DataRow In rowsPmt
                    For Each item As MapBankField In TblBankFields.Values
                        If Array.IndexOf(_fieldsTaxRecord, item.BankField) <> -1 Then
                            For Each bf As MapSourceField In item.MappedSourceFields
                                If _tblPaymentSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                    bf.SourceFieldValue = Convert.ToString(dr(bf.SourceFieldName))
                                ElseIf _tblTaxSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                    bf.SourceFieldValue = Convert.ToString(t(bf.SourceFieldName))
                                ElseIf _tblInvoiceSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                    Dim rowsInv() As DataRow = dr.GetChildRows("PaymentInvoice")
                                    If (rowsInv.Length > 0) Then
                                        bf.SourceFieldValue = rowsInv(0)(bf.SourceFieldName)
                                    End If
                                End If
                            Next
                        End If
                    Next

                    ' Only _tblTax columns are filled, so File Format Type and the payment and
                    ' invoice cells of a W row end up empty.
                    row = _PreviewTable.NewRow
                    For Each col As DataColumn In _tblTax.Columns
                        If col.ColumnName <> "ID" Then
                            row(col.ColumnName) = TblBankFields(col.ColumnName).MappedValues
                        End If
                    Next
                    _PreviewTable.Rows.Add(row)
                Next

                ' Populate MasterTemplateNonFixed object with data
                Dim rowsInvc() As DataRow = dr.GetChildRows("PaymentInvoice")
                For Each t As DataRow In rowsInvc
                    For Each item As MapBankField In TblBankFields.Values
                        If Array.IndexOf(_fieldsInvoiceRecord, item.BankField) <> -1 Then
                            For Each bf As MapSourceField In item.MappedSourceFields
                                If _tblPaymentSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                    bf.SourceFieldValue = Convert.ToString(dr(bf.SourceFieldName))
                                ElseIf _tblTaxSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                    Dim rowstmp() As DataRow = dr.GetChildRows("PaymentTax")
                                    If (rowstmp.Length > 0) Then
                                        bf.SourceFieldValue = rowstmp(0)(bf.SourceFieldName)
                                    End If
                                ElseIf _tblInvoiceSrc.Columns.IndexOf(bf.SourceFieldName) <> -1 Then
                                    bf.SourceFieldValue = Convert.ToString(t(bf.SourceFieldName))
                                End If
                            Next
                        End If
                    Next

                    row = _PreviewTable.NewRow
                    For Each col As DataColumn In _tblInvoice.Columns
                        If col.ColumnName <> "ID" Then
                            row(col.ColumnName) = TblBankFields(col.ColumnName).MappedValues
                        End If
                    Next
                    _PreviewTable.Rows.Add(row)
                Next

            Next

            ' The relations are removed before disposing so the constraints don't stay on the
            ' copied tables.
            ds.Relations.Remove("PaymentTax")
            ds.Relations.Remove("PaymentInvoice")
            ds.Dispose()

            ' Later steps compare cells with "" and call ToString on them. Every DBNull left by
            ' the partial filling above is therefore turned into an empty string.
            For Each row As DataRow In _PreviewTable.Rows
                For Each col As DataColumn In _PreviewTable.Columns
                    If row(col) Is DBNull.Value Then row(col) = ""
                Next
            Next

        Catch ex As InvalidCastException
            ' Also reached by an InvalidCastException raised anywhere else in the body, which then
            ' reports the same unsupported-template message.
            Throw New MagicException("Unsupported Common Template for iFTS-2 MultiLine Format!")
        Catch ex As Exception
            Throw New MagicException("Error reading Source Data(ReadAllSourceData): " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies each translation setting to every preview row, limited to rows of the record kind
    ''' that owns the setting's bank field. Fields outside the three record lists, such as File
    ''' Format Type, are translated on all rows.
    ''' </summary>
    Protected Overrides Sub ApplyTranslation()

        Dim pIndicator As String = "", wIndicator As String = "", iIndicator As String = ""
        Try
            Dim commonDetailText As CommonTemplateTextDetail = DirectCast(_DataModel, CommonTemplateTextDetail)
            pIndicator = IIf(HelperModule.IsNothingOrEmptyString(commonDetailText.PIndicator), "", commonDetailText.PIndicator)
            wIndicator = IIf(HelperModule.IsNothingOrEmptyString(commonDetailText.WIndicator), "", commonDetailText.WIndicator)
            iIndicator = IIf(HelperModule.IsNothingOrEmptyString(commonDetailText.IIndicator), "", commonDetailText.IIndicator)
        Catch ex As InvalidCastException
            Dim commonDetailExcel As CommonTemplateExcelDetail = DirectCast(_DataModel, CommonTemplateExcelDetail)
            pIndicator = IIf(HelperModule.IsNothingOrEmptyString(commonDetailExcel.PIndicator), "", commonDetailExcel.PIndicator)
            wIndicator = IIf(HelperModule.IsNothingOrEmptyString(commonDetailExcel.WIndicator), "", commonDetailExcel.WIndicator)
            iIndicator = IIf(HelperModule.IsNothingOrEmptyString(commonDetailExcel.IIndicator), "", commonDetailExcel.IIndicator)
        End Try

        Try
            For Each transSettings As TranslatorSetting In _DataModel.TranslatorSettings
                For Each row As DataRow In _PreviewTable.Rows
                    ' A payment-field setting applies when Record Type-P equals the template's P
                    ' indicator or the literal "P", ignoring case. For example, with indicator
                    ' "PAY", rows holding "pay" or "P" are translated and all others are skipped.
                    If Array.IndexOf(_fieldsPaymentRecord, transSettings.BankFieldName) <> -1 Then
                        If pIndicator.Equals(row("Record Type-P").ToString(), StringComparison.InvariantCultureIgnoreCase) OrElse ("P".Equals(row("Record Type-P").ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                            ' perform Translation
                        Else
                            Continue For
                        End If
                    ElseIf Array.IndexOf(_fieldsTaxRecord, transSettings.BankFieldName) <> -1 Then
                        If wIndicator.Equals(row("Record Type-W").ToString(), StringComparison.InvariantCultureIgnoreCase) OrElse ("W".Equals(row("Record Type-W").ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                            ' perform Translation
                        Else
                            Continue For
                        End If
                    ElseIf Array.IndexOf(_fieldsInvoiceRecord, transSettings.BankFieldName) <> -1 Then
                        If iIndicator.Equals(row("Record Type-I").ToString(), StringComparison.InvariantCultureIgnoreCase) OrElse ("I".Equals(row("Record Type-I").ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                            ' perform Translation
                        Else
                            Continue For
                        End If
                    End If


                    ' handling of Type of Income 2,3
                    If Array.IndexOf(_fieldsTaxRecord, transSettings.BankFieldName) <> -1 Then
                        ' A translation for Type of Income (2) or (3) is skipped on W rows where
                        ' that income set is wholly empty. This keeps a default code from being
                        ' written into an unused set, which Validate would then check.
                        If (transSettings.BankFieldName.Equals("Type of Income (2)", StringComparison.InvariantCultureIgnoreCase) AndAlso DoTypeofIncomeFieldsHaveValue(row, 2) = False) OrElse
                           (transSettings.BankFieldName.Equals("Type of Income (3)", StringComparison.InvariantCultureIgnoreCase) AndAlso DoTypeofIncomeFieldsHaveValue(row, 3) = False) Then
                            Continue For
                        End If
                    End If

                    ' An empty customer value always overwrites the cell with the bank value.
                    If transSettings.CustomerValue = String.Empty Then
                        row(transSettings.BankFieldName) = transSettings.BankValue
                    ElseIf transSettings.CustomerValue.Equals("_*_*_") Then
                        If String.IsNullOrEmpty(row(transSettings.BankFieldName)) Then
                            row(transSettings.BankFieldName) = transSettings.BankValue
                        End If
                    ElseIf (transSettings.CustomerValue.Equals(row(transSettings.BankFieldName).ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                        row(transSettings.BankFieldName) = transSettings.BankValue
                    End If
                Next
            Next
        Catch ex As Exception
            ' Wrapped in a plain Exception, not a MagicException, unlike the read and lookup
            ' steps.
            Throw New Exception(String.Format("Error applying Translation Settings(ApplyTranslation) : {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Replaces payment-field values with looked-up values, keyed on a column of the payment source
    ''' row. i counts only rows whose Record Type-P is exactly "P", so the n-th such row is paired
    ''' with _tblPaymentSrc.Rows(n). This holds for the table ReadAllSourceData builds, where
    ''' payments are added in source order.
    ''' </summary>
    Protected Overrides Sub ApplyLookup()
        Dim i As Integer = 0
        Try
            For Each row As DataRow In _PreviewTable.Rows
                If row("Record Type-P") IsNot DBNull.Value Then
                    If row("Record Type-P") = "P" Then    ' Do Lookup for Payment record only
                        For Each lookupSetting As LookupSetting In _DataModel.LookupSettings
                            If Array.IndexOf(_fieldsPaymentRecord, lookupSetting.BankFieldName) <> -1 Then
                                ' The lookup key is read from the source row, not the preview
                                ' cell. LookupValue and LookupKey are cut at their first hyphen,
                                ' so "Code-Name" passes "Code".
                                row(lookupSetting.BankFieldName) = GetLookupValue( _
                                                                    lookupSetting.TableName, _
                                                                    _tblPaymentSrc.Rows(i)(lookupSetting.SourceFieldName), _
                                                                    lookupSetting.LookupValue.Split("-"c)(0), _
                                                                    lookupSetting.LookupKey.Split("-"c)(0), _
                                                                    i)
                            End If
                        Next
                        i += 1
                    End If
                End If
            Next
        Catch ex As Exception
            ' i here is the zero-based position of the payment record being processed.
            Throw New MagicException(String.Format("Error applying Lookup Settings(ApplyLookup) at Recod: {0} Error: {1}", i, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Computes payment fields from up to three source columns of the matching payment source row,
    ''' paired by the same P-row counter as ApplyLookup.
    ''' </summary>
    Protected Overrides Sub ApplyCalculation()
        Dim amount As Decimal = 0
        Dim i As Integer = 0
        Try
            For Each row As DataRow In _PreviewTable.Rows
                If row("Record Type-P") IsNot DBNull.Value Then
                    If row("Record Type-P") = "P" Then    ' Do Calcuation for Payment record only
                        For Each calcField As CalculatedField In _DataModel.CalculatedFields

                            If Array.IndexOf(_fieldsPaymentRecord, calcField.BankFieldName) <> -1 Then
                                ' Any Operator1 other than "+" subtracts. For example,
                                ' Operand1=100 and Operand2=20 with "-" gives 80.
                                If calcField.Operator1 = "+" Then
                                    amount = Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calcField.Operand1)) + Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calcField.Operand2))
                                Else
                                    amount = Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calcField.Operand1)) - Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calcField.Operand2))
                                End If

                                ' Operand3 is used only when Operator2 is "+" or "-". Continuing
                                ' the example, Operand3=5 with "+" gives 85; any other Operator2
                                ' leaves 80.
                                If calcField.Operator2 = "+" Then
                                    amount = amount + Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calcField.Operand3))
                                ElseIf calcField.Operator2 = "-" Then
                                    amount = amount - Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calcField.Operand3))
                                End If
                                ' The result is stored as text in the preview cell, replacing any
                                ' mapped or translated value.
                                row(calcField.BankFieldName) = amount.ToString
                            End If
                        Next
                        i += 1
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error applying Calculation Settings(ApplyCalculation) at Recod: {0} Error: {1}", i, ex.Message))
        End Try
    End Sub

    Protected Overrides Sub ApplyStringManipulation()
        Try
            For Each _stringmanipulation As StringManipulation In _DataModel.StringManipulations
                Dim sourceValue As String
                For Each row As DataRow In _PreviewTable.Rows
                    If Array.IndexOf(_fieldsPaymentRecord, _stringmanipulation.BankFieldName) <> -1 Then
                        If row("Record Type-P") Is DBNull.Value Then Continue For
                        ' Not (x <> "P") is the same test as x = "P"; matching rows fall through
                        ' to the manipulation below.
                        If Not row("Record Type-P") <> "P" Then    ' Istruction 1.1
                            ' perform string manipulation for fields on Record Type-P

                        Else
                            Continue For
                        End If
                    ElseIf Array.IndexOf(_fieldsTaxRecord, _stringmanipulation.BankFieldName) <> -1 Then
                        If row("Record Type-W") Is DBNull.Value Then Continue For
                        If Not row("Record Type-W") <> "W" Then    ' Istruction 1.2
                            ' perform string manipulation for fields on Record Type-W

                        Else
                            Continue For
                        End If
                    ElseIf Array.IndexOf(_fieldsInvoiceRecord, _stringmanipulation.BankFieldName) <> -1 Then
                        If row("Record Type-I") Is DBNull.Value OrElse row("Record Type-I") <> "I" Then
                            Continue For
                        End If
                    End If

                    ' Empty cells are left alone, so a setting never turns an empty field into
                    ' text.
                    sourceValue = row(_stringmanipulation.BankFieldName)
                    If sourceValue = String.Empty Then Continue For
                    Select Case _stringmanipulation.FunctionName
                        Case "LEFT"
                            ' LEFT and RIGHT keep that many characters from either end. For
                            ' example, "ABCDEF" with 3 gives "ABC" or "DEF"; a count beyond the
                            ' length keeps the whole value.
                            sourceValue = Strings.Left(sourceValue, _stringmanipulation.NumberOfCharacters)
                        Case "RIGHT"
                            sourceValue = Strings.Right(sourceValue, _stringmanipulation.NumberOfCharacters)
                        Case "SUBSTRING"
                            ' Mid is 1-based, so "ABCDEF" from position 2 for 3 characters gives
                            ' "BCD".
                            sourceValue = Mid(sourceValue, _stringmanipulation.StartingPosition, _stringmanipulation.NumberOfCharacters)
                        Case "REMOVE"
                            ' The text cut out by Mid is removed wherever it occurs in the value,
                            ' not only at the given position. For example, "ABAB" with position 1
                            ' and length 2 becomes "".
                            sourceValue = Replace(sourceValue, Mid(sourceValue, _stringmanipulation.StartingPosition, _stringmanipulation.NumberOfCharacters), "")
                        Case "REMOVE LAST"
                            ' Drops the last n characters, or clears the value when n is at least
                            ' its length. For example, "12345" with 2 gives "123", and with 5
                            ' gives "".
                            If (sourceValue.Length > _stringmanipulation.NumberOfCharacters.Value) Then
                                sourceValue = sourceValue.Substring(0, sourceValue.Length - _stringmanipulation.NumberOfCharacters.Value)
                            Else
                                sourceValue = ""
                            End If
                    End Select
                    ' A function name not listed above still writes the value back unchanged.
                    row(_stringmanipulation.BankFieldName) = sourceValue

                Next

            Next
        Catch ex As Exception
            Throw New Exception(String.Format("Error applying String Manipulation Settings(ApplyStringManipulation) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' The header is the first preview row's File Format Type, which is "F2" after
    ''' ReadAllSourceData and RestoreFileFormatType. It throws when the table has no rows.
    ''' </summary>
    Protected Overrides Sub GenerateHeader()
        _Header = _PreviewTable.Rows(0)("File Format Type").ToString()
    End Sub

    Protected Overrides Sub FormatOutput()
        Dim field As String = String.Empty
        Dim amountFieldPaid As String = String.Empty
        Dim taxrateFieldPaid As String = String.Empty
        Dim whtAmountFieldPaid As String = String.Empty
        For Each row As DataRow In _PreviewTable.Rows

            ' Payment Instruction Record
            If (row("Record Type-P").ToString = "P") Then

                ' Bank Charge is upper-cased so Validate can compare it with BEN and OUR.
                If Not HelperModule.IsNothingOrEmptyString(row("Bank Charge")) Then
                    row("Bank Charge") = row("Bank Charge").ToString.ToUpper
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Service Type")) Then
                    ' Service Type is zero-padded on the left to the bank field's DataLength. For
                    ' example, "2" with length 2 becomes "02", which Validate then matches against
                    ' the codes in DefaultValue.
                    row("Service Type") = row("Service Type").ToString.PadLeft(TblBankFields("Service Type").DataLength, "0"c)
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Delivery Method")) Then
                    ' Double quotes are stripped here because Validate reports any cell containing
                    ' a quote.
                    row("WHT Delivery Method") = row("WHT Delivery Method").ToString.ToUpper.Replace("""", "")
                End If
                ' Remove hyphen that may be included in Account No. field
                If (row("Account No.") <> "") Then
                    ' Parentheses and hyphens are removed so the numeric check in Validate passes.
                    ' For example, "(012)-345-6" becomes "0123456".
                    row("Account No.") = row("Account No.").ToString.Replace("(", "").Replace(")", "").Replace("-", "")
                End If
                If (row("Gross Amount") <> "") Then
                    Dim valueCheck As String = row("Gross Amount").ToString
                    ' The thousand separator is removed only when the whole value parses as a
                    ' decimal. For example, with separator ",", "1,234.50" becomes "1234.50".
                    If (Decimal.TryParse(valueCheck, 0)) Then
                        row("Gross Amount") = row("Gross Amount").ToString.Replace(_DataModel.ThousandSeparator, "")
                    End If
                End If

                If (row("Fax No.") <> "") Then
                    row("Fax No.") = row("Fax No.").ToString.Replace("(", "").Replace(")", "").Replace("-", "")
                End If
                If (row("E-mail Address") <> "") Then
                    row("E-mail Address") = row("E-mail Address").ToString.Replace(",", ";")

                    'Split Email Address by ";" 
                    Dim strbuilder As New StringBuilder
                    Dim email() As String = row("E-mail Address").ToString.Split(";"c)

                    For Each e As String In email
                        strbuilder.Append(e.Trim())
                        strbuilder.Append(";")
                    Next

                    row("E-mail Address") = strbuilder.ToString.Substring(0, strbuilder.ToString().Length - 1)
                End If

                ' Withholding Tax Record                       
            ElseIf (row("Record Type-W").ToString = "W") Then
                ' The three Amount Paid fields lose their thousand separator under the same parse
                ' rule as Gross Amount.
                For i As Integer = 1 To 3
                    field = String.Format("Amount Paid ({0})", i)
                    If row(field) <> "" Then
                        Dim valueCheck As String = row(field).ToString
                        If (Decimal.TryParse(valueCheck, 0)) Then
                            row(field) = row(field).ToString.Replace(_DataModel.ThousandSeparator, "")
                        End If
                    End If
                Next

                ' A missing WHT Amount is computed as Amount Paid × Tax Rate / 100 when Val reads
                ' a non-zero amount and a positive rate. For example, 10000 at 3 gives "300.00".
                For i As Integer = 1 To 3

                    amountFieldPaid = String.Format("Amount Paid ({0})", i)
                    taxrateFieldPaid = String.Format("Tax Rate ({0})", i)
                    whtAmountFieldPaid = String.Format("WHT Amount ({0})", i)

                    If i = 1 Then

                        '' Calculation of Tax Amount for Type 1,2,3 if Tax Amount field not provided
                        If Val(row(amountFieldPaid).ToString) <> 0 And
                            HelperModule.IsNothingOrEmptyString(row(whtAmountFieldPaid)) And
                            Val(row(taxrateFieldPaid).ToString) > 0 Then

                            row(whtAmountFieldPaid) = ((Decimal.Parse(row(amountFieldPaid)) * Decimal.Parse(row(taxrateFieldPaid))) / 100).ToString("#.00")

                        End If
                    Else
                        ' For income sets 2 and 3 the calculation also needs that set's Type of
                        ' Income, so an unused set keeps its empty WHT Amount.
                        If Not HelperModule.IsNothingOrEmptyString(row(String.Format("Type of Income ({0})", i))) AndAlso Val(row(amountFieldPaid).ToString) <> 0 And
                            HelperModule.IsNothingOrEmptyString(row(whtAmountFieldPaid)) And
                            Val(row(taxrateFieldPaid).ToString) > 0 Then

                            row(whtAmountFieldPaid) = ((Decimal.Parse(row(amountFieldPaid)) * Decimal.Parse(row(taxrateFieldPaid))) / 100).ToString("#.00")

                        End If

                    End If
                Next

                ' Invoice Record       
            ElseIf row("Record Type-I").ToString = "I" Then

            End If

        Next
    End Sub

    ''' <summary>
    ''' Records missing required values. i counts every preview row, so the record number in
    ''' messages is the 1-based row position, and the header check uses record 1.
    ''' </summary>
    Protected Overrides Sub ValidateMandatoryFields()
        Dim i As Integer = 0
        Try
            ' Checking the lenght of Header Record
            If (HelperModule.IsNothingOrEmptyString(_PreviewTable.Rows(0)("File Format Type"))) Then
                AddValidationError("File Format Type", (_PreviewTable.Columns("File Format Type").Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Header", "", "File Format Type"), i + 1, True)
            End If

            Dim IsPRecord As Boolean
            Dim IsTRecord As Boolean
            Dim IsIRecord As Boolean

            For Each row As DataRow In _PreviewTable.Rows
                ' A row is validated as only one kind: payment first, then tax, then invoice.
                ' Validate rejects rows with more than one kind.
                IdentifyRecordType(row, IsPRecord, IsTRecord, IsIRecord)
                If IsPRecord Then

                    ' Beneficiary Name and the optional contact fields are not required on a
                    ' payment line.
                    Dim fields As String() = {"Record Type-P", "Account No.", "Bank Code", "Branch Code", "Bank Charge", "Service Type", "Gross Amount"}
                    For Each field As String In fields
                        If (HelperModule.IsNothingOrEmptyString(row(field))) Then
                            AddValidationError(field, (_PreviewTable.Columns(field).Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), field), i + 1, True)
                        End If
                    Next
                ElseIf IsTRecord Then

                    ' Only income set 1 is required on a tax line; sets 2 and 3 are checked below
                    ' only when their Type of Income is filled.
                    Dim fields As String() = {"Record Type-W", "W/H Tax No.", "Name", "Address", "Tax ID/ID Card No.", "Tax Form", "Type of Income (1)", "Amount Paid (1)", "WHT Amount (1)"}
                    For Each field As String In fields
                        If (HelperModule.IsNothingOrEmptyString(row(field))) Then
                            AddValidationError(field, (_PreviewTable.Columns(field).Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), field), i + 1, True)
                        End If
                    Next

                    ' If (Type of Income (2) has value) then Amount Paid (2) and WHT Amount (2) is Mandatory
                    If (row("Type of Income (2)").ToString.Trim <> String.Empty AndAlso row("Amount Paid (2)").ToString.Trim = String.Empty) Then
                        ' A filled Type of Income (2) or (3) makes that set's Amount Paid and WHT
                        ' Amount required, compared after trimming. FormatOutput may already have
                        ' computed a WHT Amount from the rate.
                        AddValidationError("Amount Paid (2)", (_PreviewTable.Columns("Amount Paid (2)").Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), "Amount Paid (2)"), i + 1, True)
                    End If
                    If (row("Type of Income (3)").ToString.Trim <> String.Empty AndAlso row("Amount Paid (3)").ToString.Trim = String.Empty) Then
                        AddValidationError("Amount Paid (3)", (_PreviewTable.Columns("Amount Paid (3)").Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), "Amount Paid (3)"), i + 1, True)
                    End If

                    If (row("Type of Income (2)").ToString.Trim <> String.Empty AndAlso row("WHT Amount (2)").ToString.Trim = String.Empty) Then
                        AddValidationError("WHT Amount (2)", (_PreviewTable.Columns("WHT Amount (2)").Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), "WHT Amount (2)"), i + 1, True)
                    End If
                    If (row("Type of Income (3)").ToString.Trim <> String.Empty AndAlso row("WHT Amount (3)").ToString.Trim = String.Empty) Then
                        AddValidationError("WHT Amount (3)", (_PreviewTable.Columns("WHT Amount (3)").Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), "WHT Amount (3)"), i + 1, True)
                    End If

                ElseIf IsIRecord Then
                    ' Description, Invoice Amount and VAT are optional on an invoice line.
                    Dim fields As String() = {"Record Type-I", "Invoice No.", "Invoice Date", "Net Amount"}
                    For Each field As String In fields
                        If (HelperModule.IsNothingOrEmptyString(row(field))) Then
                            AddValidationError(field, (_PreviewTable.Columns(field).Ordinal + 1), String.Format(MsgReader.GetString("E09030160"), "Record", (i + 1), field), i + 1, True)
                        End If
                    Next
                End If
                i += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks formats and value ranges for every preview row and records each problem through
    ''' AddValidationError. Each check compares cells with "", which relies on the DBNull clean-up
    ''' done when the table was built.
    ''' </summary>
    Protected Overrides Sub Validate()
        Dim IsPRecord As Boolean
        Dim IsTRecord As Boolean
        Dim IsIRecord As Boolean

        Dim exceptionOccured As Boolean = False
        Dim i As Integer = 0
        Dim Myval As Decimal = 0
        Dim fieldName As String = String.Empty
        Dim tmpRegex As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled)

        Dim tmpDate As DateTime
        ' A match means the value holds a non-digit, so matching values fail the numeric checks.
        ' An e-mail address is one or more dot-separated parts of letters, digits, "_" or "-",
        ' then "@", then dot-separated parts of letters, digits or "-"; case is ignored.
        Dim tmpRegexNonNumeric As New Regex("[^0-9]", RegexOptions.Compiled)
        Dim tmpRegexEmail As New Regex("^[a-z0-9_-]+(\.[a-z0-9_-]+)*@[a-z0-9-]+(\.[a-z0-9-]+)*$", RegexOptions.Compiled Or RegexOptions.IgnoreCase)

        Try
            For Each row As DataRow In _PreviewTable.Rows

                IdentifyRecordType(row, IsPRecord, IsTRecord, IsIRecord)
                ' A row with no filled field of any kind, or with fields of two or more kinds,
                ' gets a single record error and no other checks. i still advances so record
                ' numbers stay aligned with row positions.
                If (Not (IsPRecord Or IsTRecord Or IsIRecord) OrElse ((IsPRecord AndAlso (IsTRecord Or IsIRecord)) OrElse (IsTRecord AndAlso (IsPRecord Or IsIRecord)) OrElse (IsIRecord AndAlso (IsPRecord Or IsTRecord)))) Then
                    AddValidationError("", 1, String.Format(MsgReader.GetString("E09030220"), i + 1), (i + 1), True)
                    i += 1
                Else
                    ' Validate the header record
                    If i = 0 Then
                        ' The first row must carry "F2" (case ignored). Appending "" lets a null
                        ' cell compare as empty text.
                        If ((row("File Format Type") & "").ToString.ToUpper <> "F2") Then
                            AddValidationError("File Format Type", (_PreviewTable.Columns("File Format Type").Ordinal + 1), String.Format(MsgReader.GetString("E09030050"), "Record", i + 1, "File Format Type", "'F2'"), i + 1, True)
                        End If

                        ' Added 15/08/2017 as part of Version 17 of FSD (MFTS-25)
                        If (Not IsPRecord) Then
                            ' The first row must also be a payment record, so a file cannot open
                            ' with a tax or invoice line.
                            AddValidationError("Record Type-P", _PreviewTable.Columns("Record Type-P").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", i + 1, "Record Type-P", "'P'"), i + 1, True)
                        End If
                        ' -------END of 15/08/2017 modification-------'
                    End If

                    If IsPRecord Then
                        ' Record Type-P may be empty here because the row counts as a payment
                        ' record through any payment field; the empty case is reported by
                        ' ValidateMandatoryFields.
                        If row("Record Type-P").ToString <> "" AndAlso row("Record Type-P").ToString.ToUpper() <> "P" Then
                            AddValidationError("Record Type-P", _PreviewTable.Columns("Record Type-P").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", i + 1, "Record Type-P", "'P'"), i + 1, True)
                        End If

                        ' Account No. must be numeric
                        If (row("Account No.") <> "" AndAlso tmpRegexNonNumeric.IsMatch(row("Account No.").ToString)) Then
                            ' Account No., Bank Code and Branch Code may hold digits only, after
                            ' FormatOutput removed parentheses and hyphens from Account No.
                            AddValidationError("Account No.", _PreviewTable.Columns("Account No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Account No."), i + 1, True)
                        End If

                        ' Bank Code must be numeric
                        If (row("Bank Code") <> "") AndAlso tmpRegexNonNumeric.IsMatch(row("Bank Code").ToString) Then
                            AddValidationError("Bank Code", _PreviewTable.Columns("Bank Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Bank Code"), i + 1, True)
                        End If

                        ' Branch Code must be numeric
                        If (row("Branch Code") <> "") AndAlso tmpRegexNonNumeric.IsMatch(row("Branch Code").ToString) Then
                            AddValidationError("Branch Code", _PreviewTable.Columns("Branch Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Branch Code"), i + 1, True)
                        End If

                        ' If entry for Bank Charge <> 'BEN' & not 'OUR'
                        If (row("Bank Charge") <> "") AndAlso (Not (row("Bank Charge").ToString.ToUpper = "BEN" Or row("Bank Charge").ToString.ToUpper = "OUR")) Then
                            ' Bank Charge must be BEN or OUR, ignoring case.
                            AddValidationError("Bank Charge", _PreviewTable.Columns("Bank Charge").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Bank Charge"), i + 1, True)
                        End If

                        ' If entry for Service Type is invalid
                        If row("Service Type").ToString <> String.Empty Then
                            ' Valid service types are the comma-separated codes in the bank
                            ' field's DefaultValue, compared ignoring case. When DefaultValue is
                            ' empty, any value passes.
                            Dim foundValidServiceType As Boolean = False
                            If (Not HelperModule.IsNothingOrEmptyString(TblBankFields("Service Type").DefaultValue)) Then
                                If TblBankFields("Service Type").DefaultValue.Length > 0 Then
                                    Dim tokens() As String = TblBankFields("Service Type").DefaultValue.Split(","c)
                                    For Each token As String In tokens
                                        If row("Service Type").ToString.Equals(token, StringComparison.InvariantCultureIgnoreCase) Then
                                            foundValidServiceType = True
                                            Exit For
                                        End If
                                    Next

                                    If (foundValidServiceType = False) Then
                                        AddValidationError("Service Type", _PreviewTable.Columns("Service Type").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Service Type"), i + 1, True)
                                    End If
                                End If
                            End If
                        End If

                        ' Gross Amount validation --START--
                        If (row("Gross Amount") <> "") Then

                            ' Gross Amount must parse as a decimal. A non-positive amount is
                            ' reported only for unconsolidated data and with False as the last
                            ' argument, unlike the other checks here.
                            If (Decimal.TryParse((row("Gross Amount")), Myval)) Then
                                If (Not IsConsolidated) Then
                                    If (Myval <= 0) Then
                                        AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", i + 1, "Gross Amount"), i + 1, False)
                                    End If
                                End If

                                ' Decimal keeps the scale it was parsed with, so "100.000" counts
                                ' as three decimal places and fails, while "100.00" passes.
                                If Myval.ToString.IndexOf(".") > 0 Then

                                    If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                        AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, "Gross Amount"), i + 1, True)
                                    End If

                                    ' At most 13 digits before the point. For example,
                                    ' 12345678901234.5 has 14 and fails.
                                    If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 13) Then
                                        AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Gross Amount", 13), i + 1, True)
                                    End If

                                Else
                                    ' Without a decimal point the whole text counts, so 14-digit
                                    ' whole amounts fail.
                                    If (Myval.ToString.Length > 13) Then
                                        AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Gross Amount", 13), i + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError("Gross Amount", _PreviewTable.Columns("Gross Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Gross Amount"), i + 1, True)
                            End If

                        End If
                        ' Gross Amount validation --END--

                        ' Fax No. must be numeric
                        If (row("Fax No.") <> "" AndAlso tmpRegexNonNumeric.IsMatch(row("Fax No.").ToString)) Then
                            AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Fax No."), i + 1, True)
                        End If

                        ' WHT Delivery Method checking for C or D or empty string
                        If (row("WHT Delivery Method") <> "") Then
                            ' WHT Delivery Method, when given, must be C or D, ignoring case.
                            Dim tempWHTValue As String = row("WHT Delivery Method").ToString().ToUpper()
                            If (tempWHTValue <> "C") AndAlso (tempWHTValue <> "D") Then
                                AddValidationError("WHT Delivery Method", _PreviewTable.Columns("WHT Delivery Method").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "WHT Delivery Method"), i + 1, True)
                            End If
                        End If

                        ' Beneficiary Name checking, E-mail Address, Attention, Message to Beneficiary checking for Special Chars
                        For Each field As String In New String() {"Beneficiary Name", "E-mail Address", "Attention", "Message to Beneficiary"}
                            ' Free-text fields may hold only characters IsValidiFTS2Text accepts.
                            If (row(field) <> "") AndAlso (Not IsValidiFTS2Text(row(field).ToString)) Then
                                AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", i + 1, field), i + 1, True)
                            End If
                        Next

                        ' E-mail Address validation
                        If row("E-mail Address") <> "" Then

                            ' Each ";"-separated address must match the e-mail pattern. Only the
                            ' first bad address is reported per row.
                            Dim tokens() As String = row("E-mail Address").ToString.Split(";"c)
                            For Each token As String In tokens
                                If Not tmpRegexEmail.IsMatch(token) Then
                                    AddValidationError("E-mail Address", _
                                                       _PreviewTable.Columns("E-mail Address").Ordinal + 1, _
                                                       String.Format(MsgReader.GetString("E09030022"), "Record", i + 1, "E-mail Address"), _
                                                        i + 1, True)
                                    Exit For
                                End If
                            Next

                        End If

                    ElseIf IsTRecord Then
                        ' Record Type-W, when filled, must be W, ignoring case.
                        If (row("Record Type-W").ToString <> "" AndAlso Not row("Record Type-W").ToString.ToUpper() = "W") Then
                            AddValidationError("Record Type-W", _PreviewTable.Columns("Record Type-W").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", i + 1, "Record Type-W", "'W'"), i + 1, True)
                        End If

                        ' Tax ID/ID Card No. must be numeric & length checking
                        If (row("Tax ID/ID Card No.") <> "") Then
                            ' A Tax ID/ID Card No. must be all digits and exactly 10 or 13
                            ' characters long. A value such as "12A" fails both checks and gets
                            ' two errors.
                            If (tmpRegexNonNumeric.IsMatch(row("Tax ID/ID Card No.").ToString)) Then
                                AddValidationError("Tax ID/ID Card No.", _PreviewTable.Columns("Tax ID/ID Card No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Tax ID/ID Card No."), i + 1, True)
                            End If

                            If (row("Tax ID/ID Card No.").ToString.Length <> 10 AndAlso row("Tax ID/ID Card No.").ToString.Length <> 13) Then
                                AddValidationError("Tax ID/ID Card No.", _PreviewTable.Columns("Tax ID/ID Card No.").Ordinal + 1, String.Format(MsgReader.GetString("E09060010"), "Record", i + 1, "Tax ID/ID Card No."), i + 1, True)
                            End If
                        End If

                        ' No. (in the form) must be numeric
                        If (row("No. (in the form)") <> "") AndAlso tmpRegexNonNumeric.IsMatch(row("No. (in the form)").ToString) Then
                            AddValidationError("No. (in the form)", _PreviewTable.Columns("No. (in the form)").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "No. (in the form)"), i + 1, True)
                        End If

                        ' Tax Form Validation
                        If (row("Tax Form") <> "") Then
                            ' Tax Form must parse as a number from 1 to 7.
                            If Decimal.TryParse(row("Tax Form").ToString, Myval) Then
                                If Myval < 1 OrElse Myval > 7 Then
                                    AddValidationError("Tax Form", _PreviewTable.Columns("Tax Form").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Tax Form"), i + 1, True)
                                End If
                            Else
                                AddValidationError("Tax Form", _PreviewTable.Columns("Tax Form").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "Tax Form"), i + 1, True)
                            End If
                        End If

                        ' The Payer of Income Validation
                        If (row("The Payer of Income") <> "") Then
                            ' The Payer of Income must parse as a number from 1 to 4. Its
                            ' description is required when the code is 4 and must be empty for any
                            ' other code.
                            If Decimal.TryParse(row("The Payer of Income").ToString, Myval) Then
                                If Myval < 1 OrElse Myval > 4 Then
                                    AddValidationError("The Payer of Income", _PreviewTable.Columns("The Payer of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "The Payer of Income"), i + 1, True)
                                End If

                                If (Myval = 4) Then
                                    If (HelperModule.IsNothingOrEmptyString(row("The Payer of Income Description"))) Then
                                        AddValidationError("The Payer of Income Description", _PreviewTable.Columns("The Payer of Income Description").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", i + 1, "The Payer of Income Description", "'The Payer of Income' is '4'"), i + 1, True)
                                    End If
                                Else
                                    ' Added: 2016/03/17 -START-
                                    ' Checking for value in The Payer of Income Description for The Payer of Income is <> '4'
                                    If (Not HelperModule.IsNothingOrEmptyString(row("The Payer of Income Description"))) Then
                                        AddValidationError("The Payer of Income Description", _PreviewTable.Columns("The Payer of Income Description").Ordinal + 1,
                                                           String.Format(MsgReader.GetString("E09050011"), "Record", i + 1, "The Payer of Income Description", "'The Payer of Income' is not '4'"), i + 1, True)
                                    End If
                                    ' Added: 2016/03/17 -END-
                                End If

                            Else
                                AddValidationError("The Payer of Income", _PreviewTable.Columns("The Payer of Income").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, "The Payer of Income"), i + 1, True)
                            End If
                        End If

                        ''''''''''''''''''''''''''' (START of Dynamic Validation)'''''''''''''''''''''''''''''
                        For isetid As Integer = 1 To 3

                            ' Type of Income, Tax Rate, WHT Amount, Date and Amount Paid are
                            ' checked for each of the three income sets. The set number isetid
                            ' forms each field name, so "Tax Rate (2)" belongs to set 2.
                            fieldName = String.Format("Type of Income ({0})", isetid)
                            ' Type of Income Validation
                            If (Decimal.TryParse(row(fieldName).ToString, Myval)) Then
                                ' Checking for UNIQUE ENTRY FOR "Type of Income"
                                If (isetid > 1) Then
                                    ' The three Type of Income codes must differ. Set 2 is
                                    ' compared with sets 1 and 3, and set 3 with sets 2 and 1; a
                                    ' set equal to the one before it is reported without the
                                    ' further comparison. For example, codes 41, 42, 41 put the
                                    ' error on Type of Income (3), found through its comparison
                                    ' with set 1.
                                    Dim testValue As String = row(String.Format("Type of Income ({0})", isetid - 1))
                                    Dim testValueDecimalVariable As Decimal = 0
                                    If (Decimal.TryParse(testValue, testValueDecimalVariable)) Then
                                        If (Myval = Decimal.Parse(row(String.Format("Type of Income ({0})", isetid - 1)))) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09020202"), "Record", i + 1, fieldName), i + 1, True)
                                        Else
                                            If (isetid = 2) Then
                                                Dim testValue2 As String = row(("Type of Income (3)"))
                                                Dim testValueDecimalVariable2 As Decimal = 0
                                                If (Decimal.TryParse(testValue2, testValueDecimalVariable2)) Then
                                                    If (Myval = Decimal.Parse(row(("Type of Income (3)")))) Then
                                                        AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09020202"), "Record", i + 1, fieldName), i + 1, True)
                                                    End If
                                                End If
                                            End If

                                            If (isetid = 3) Then
                                                Dim testValue3 As String = row(("Type of Income (1)")).ToString
                                                Dim testValueDecimalVariable3 As Decimal = 0
                                                If (Decimal.TryParse(testValue3, testValueDecimalVariable3)) Then
                                                    If (Myval = Decimal.Parse(testValue3)) Then
                                                        AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09020202"), "Record", i + 1, fieldName), i + 1, True)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' Type of Income Range 1,2,3,41-47,51,52,61,62
                                Dim foundvalidTypeofIncome As Boolean = False
                                ' Allowed codes are 1, 2, 3, 41 to 47, 51, 52, 61 and 62.
                                For Each tmpval As Integer In {1, 2, 3, 41, 42, 43, 44, 45, 46, 47, 51, 52, 61, 62}

                                    If Myval = tmpval Then
                                        foundvalidTypeofIncome = True
                                        Exit For
                                    End If
                                Next
                                If foundvalidTypeofIncome = False Then
                                    AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, fieldName), i + 1, True)
                                End If

                                ' If (Type of Income = '51', '52', '61' or '62') then Type of Income Description (x) is mandatory
                                Dim tmpMyval As String = row(fieldName).ToString
                                ' A description is required when the code text is exactly "51",
                                ' "52", "61" or "62", or otherwise when Tax Form is "4" or "7".
                                If (tmpMyval = "51" OrElse tmpMyval = "52" OrElse tmpMyval = "61" OrElse tmpMyval = "62") Then
                                    If (HelperModule.IsNothingOrEmptyString(row(String.Format("Type of Income ({0}) Description", isetid)))) Then
                                        AddValidationError(String.Format("Type of Income ({0}) Description", isetid), _PreviewTable.Columns(String.Format("Type of Income ({0}) Description", isetid)).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", i + 1, String.Format("Type of Income ({0}) Description", isetid)), i + 1, True)
                                    End If
                                ElseIf (row("Tax Form") = "4" OrElse row("Tax Form") = "7") Then
                                    If (HelperModule.IsNothingOrEmptyString(row(String.Format("Type of Income ({0}) Description", isetid)))) Then
                                        AddValidationError(String.Format("Type of Income ({0}) Description", isetid), _PreviewTable.Columns(String.Format("Type of Income ({0}) Description", isetid)).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", i + 1, String.Format("Type of Income ({0}) Description", isetid)), i + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", i + 1, fieldName), i + 1, True)
                            End If

                            ' Tax Rate Validation
                            fieldName = String.Format("Tax Rate ({0})", isetid)
                            If (row(fieldName) <> "") Then
                                If Decimal.TryParse(row(fieldName), Myval) Then
                                    ' Tax Rate must lie from 0.01 to 100, with at most two decimal
                                    ' places and three integer digits. For example, 7.5 passes and
                                    ' 100.001 fails.
                                    If (Convert.ToDouble(Myval) < 0.01 OrElse Convert.ToDouble(Myval) > 100) Then
                                        AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050050"), "Record", i + 1, fieldName, "0.01", "100.00"), i + 1, True)
                                    End If

                                    If Myval.ToString.IndexOf(".") > 0 Then

                                        If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, fieldName), i + 1, True)
                                        End If

                                        If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 3) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, fieldName, 3), i + 1, True)
                                        End If

                                    Else
                                        If (Myval.ToString.Length > 3) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, fieldName, 3), i + 1, True)
                                        End If
                                    End If

                                Else
                                    AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, fieldName), i + 1, True)
                                End If
                            End If

                            ' WHT Amount Validation
                            fieldName = String.Format("WHT Amount ({0})", isetid)
                            If (row(fieldName) <> "") Then
                                If Decimal.TryParse(row(fieldName), Myval) Then
                                    ' WHT Amount shall be less than the "Amount Paid " given for that Series                                
                                    Dim compareSeries As String = row(String.Format("Amount Paid ({0})", isetid))
                                    Dim compareSeriesDecimalVariable As Decimal = 0
                                    If (Decimal.TryParse(compareSeries, compareSeriesDecimalVariable)) Then
                                        ' WHT Amount may not exceed the same set's Amount Paid;
                                        ' the comparison is skipped when Amount Paid does not
                                        ' parse. It must also be positive, with at most two
                                        ' decimals and 13 integer digits.
                                        If (Myval > Decimal.Parse(row(String.Format("Amount Paid ({0})", isetid)))) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09020201"), "Record", i + 1, fieldName), i + 1, True)
                                        End If
                                    End If
                                    If (Myval <= 0) Then
                                        AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", i + 1, fieldName), i + 1, True)
                                    End If
                                    If Myval.ToString.IndexOf(".") > 0 Then

                                        If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, fieldName), i + 1, True)
                                        End If

                                        If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 13) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, fieldName, 13), i + 1, True)
                                        End If

                                    Else
                                        If (Myval.ToString.Length > 13) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, fieldName, 13), i + 1, True)
                                        End If
                                    End If

                                Else
                                    AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, fieldName), i + 1, True)
                                End If
                            End If

                            ' Date Validation
                            fieldName = String.Format("Date ({0})", isetid)
                            ' A date passes when HelperModule.IsDateDataType accepts it in either
                            ' the bank field's DateFormat or "yMMdd"; only a value rejected by
                            ' both is reported.
                            If (row(fieldName) <> "" AndAlso Not HelperModule.IsDateDataType(row(fieldName).ToString, "", TblBankFields(fieldName).DateFormat, tmpDate, True) AndAlso Not HelperModule.IsDateDataType(row(fieldName).ToString, "", "yMMdd", tmpDate, True)) Then
                                AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", i + 1, fieldName), i + 1, True)
                            End If

                            ' Amount Paid Validation
                            fieldName = String.Format("Amount Paid ({0})", isetid)
                            If (row(fieldName) <> "") Then
                                If Decimal.TryParse(row(fieldName).ToString, Myval) Then
                                    ' Amount Paid, when filled, must be positive, with at most two
                                    ' decimals and 13 integer digits.
                                    If (Myval <= 0) Then
                                        AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", i + 1, fieldName), i + 1, True)
                                    End If

                                    If Myval.ToString.IndexOf(".") > 0 Then

                                        If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, fieldName), i + 1, True)
                                        End If

                                        If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 13) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, fieldName, 13), i + 1, True)
                                        End If
                                    Else
                                        If (Myval.ToString.Length > 13) Then
                                            AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, fieldName, 13), i + 1, True)
                                        End If
                                    End If
                                Else
                                    AddValidationError(fieldName, _PreviewTable.Columns(fieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, fieldName), i + 1, True)
                                End If
                            End If

                        Next
                        '''''''''''''''''''''''''''''' (END of Dynamic Validation) '''''''''''''''''''''''''''''


                        Dim fields1 As String() = {"W/H Tax No.", "Name", "Address", "The Payer of Income Description", "Type of Income (1) Description", "Type of Income (2) Description", "Type of Income (3) Description"}
                        ' The tax line's free-text fields get the same character check as the
                        ' payment line's.
                        For Each field1 As String In fields1
                            If (row(field1) <> "") AndAlso (Not IsValidiFTS2Text(row(field1).ToString)) Then
                                AddValidationError(field1, _PreviewTable.Columns(field1).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", i + 1, field1), i + 1, True)
                            End If
                        Next

                    ElseIf IsIRecord Then
                        ' Invoice lines repeat the record-type, date and text checks. Invoice
                        ' Amount, VAT and Net Amount need two decimals and 13 integer digits at
                        ' most, but may be zero or negative.
                        If (row("Record Type-I").ToString <> "" AndAlso Not row("Record Type-I").ToString.ToUpper() = "I") Then
                            AddValidationError("Record Type-I", _PreviewTable.Columns("Record Type-I").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", i + 1, "Record Type-I", "'I'"), i + 1, True)
                        End If

                        ' Invoice Date Validation
                        If (row("Invoice Date") <> "" AndAlso Not HelperModule.IsDateDataType(row("Invoice Date").ToString, "", TblBankFields("Invoice Date").DateFormat, tmpDate, True) AndAlso Not HelperModule.IsDateDataType(row("Invoice Date").ToString, "", "yMMdd", tmpDate, True)) Then
                            AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Record", i + 1, "Invoice Date"), i + 1, True)
                        End If

                        ' Invoice Amount Validation
                        If (row("Invoice Amount") <> "") Then
                            If Decimal.TryParse(row("Invoice Amount"), Myval) Then
                                If Myval.ToString.IndexOf(".") > 0 Then

                                    If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, "Invoice Amount"), i + 1, True)
                                    End If

                                    If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 13) Then
                                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Invoice Amount", 13), i + 1, True)
                                    End If
                                Else
                                    If (Myval.ToString.Length > 13) Then
                                        AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Invoice Amount", 13), i + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError("Invoice Amount", _PreviewTable.Columns("Invoice Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Invoice Amount"), i + 1, True)
                            End If
                        End If

                        ' VAT Validation
                        If (row("VAT") <> "") Then
                            If Decimal.TryParse(row("VAT"), Myval) Then
                                If Myval.ToString.IndexOf(".") > 0 Then

                                    If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                        AddValidationError("VAT", _PreviewTable.Columns("VAT").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, "VAT"), i + 1, True)
                                    End If

                                    If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 13) Then
                                        AddValidationError("VAT", _PreviewTable.Columns("VAT").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "VAT", 13), i + 1, True)
                                    End If
                                Else
                                    If (Myval.ToString.Length > 13) Then
                                        AddValidationError("VAT", _PreviewTable.Columns("VAT").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "VAT", 13), i + 1, True)
                                    End If
                                End If
                            Else
                                AddValidationError("VAT", _PreviewTable.Columns("VAT").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "VAT"), i + 1, True)
                            End If
                        End If

                        ' Net Amount Validation
                        If (row("Net Amount") <> "") Then
                            If Decimal.TryParse(row("Net Amount"), Myval) Then
                                If Myval.ToString.IndexOf(".") > 0 Then

                                    If (Myval.ToString.Substring(Myval.ToString.IndexOf(".") + 1).Length > 2) Then
                                        AddValidationError("Net Amount", _PreviewTable.Columns("Net Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", i + 1, "Net Amount"), i + 1, True)
                                    End If

                                    If (Myval.ToString.Substring(0, Myval.ToString.IndexOf(".")).Length > 13) Then
                                        AddValidationError("Net Amount", _PreviewTable.Columns("Net Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Net Amount", 13), i + 1, True)
                                    End If

                                Else
                                    If (Myval.ToString.Length > 13) Then
                                        AddValidationError("Net Amount", _PreviewTable.Columns("Net Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050071"), "Record", i + 1, "Net Amount", 13), i + 1, True)
                                    End If
                                End If

                            Else
                                AddValidationError("Net Amount", _PreviewTable.Columns("Net Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", i + 1, "Net Amount"), i + 1, True)
                            End If
                        End If

                        ' Invoice No. & Description
                        For Each field As String In New String() {"Invoice No.", "Description"}
                            If (row(field) <> "") AndAlso (Not IsValidiFTS2Text(row(field).ToString)) Then
                                AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", i + 1, field), i + 1, True)
                            End If
                        Next

                    End If

                    ' check extra quotations (") on data
                    For Each col As DataColumn In _PreviewTable.Columns
                        ' A double quote in any column except Consolidate Field is reported, for
                        ' rows of every kind.
                        If Not col.ToString.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                            If Not HelperModule.IsNothingOrEmptyString(row(col)) Then
                                If (row(col).ToString.Contains("""")) Then
                                    AddValidationError(col.ColumnName, _PreviewTable.Columns(col.ColumnName).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), "Record", i + 1, col.ColumnName), i + 1, True)
                                End If
                            End If
                        End If
                    Next

                    ' Advanced once per row in this branch as well, so record numbers match row
                    ' positions.
                    i += 1
                End If
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Records: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every amount and rate cell as text with two decimals, dividing amounts by 100 when
    ''' the template holds them in cents. Apart from Gross Amount, a filled cell that does not
    ''' convert makes Convert.ToDecimal throw out of this method.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat()
        Dim Myval As Decimal

        ' In cents mode 12345 becomes "123.45". Tax Rate is a percentage and is never divided,
        ' only passed through FormatAmount.
        If (_DataModel.IsAmountInCents) Then
            ' amount must be in cents
            For Each row As DataRow In _PreviewTable.Rows
                ' Gross Amount is converted only when it parses; other text is left as it is.
                If Not HelperModule.IsNothingOrEmptyString(row("Gross Amount")) And Decimal.TryParse(row("Gross Amount"), Myval) Then
                    row("Gross Amount") = (Myval / 100).ToString("#0.00")
                End If


                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (1)")) Then
                    row("Amount Paid (1)") = (Convert.ToDecimal(row("Amount Paid (1)")) / 100).ToString("#0.00")
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (2)")) Then
                    row("Amount Paid (2)") = (Convert.ToDecimal(row("Amount Paid (2)")) / 100).ToString("#0.00")
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (3)")) Then
                    row("Amount Paid (3)") = (Convert.ToDecimal(row("Amount Paid (3)")) / 100).ToString("#0.00")
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (1)")) Then
                    row("WHT Amount (1)") = (Convert.ToDecimal(row("WHT Amount (1)")) / 100).ToString("#0.00")
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (2)")) Then
                    row("WHT Amount (2)") = (Convert.ToDecimal(row("WHT Amount (2)")) / 100).ToString("#0.00")
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (3)")) Then
                    row("WHT Amount (3)") = (Convert.ToDecimal(row("WHT Amount (3)")) / 100).ToString("#0.00")
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (1)")) Then
                    row("Tax Rate (1)") = FormatAmount(CType(row("Tax Rate (1)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (2)")) Then
                    row("Tax Rate (2)") = FormatAmount(CType(row("Tax Rate (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (3)")) Then
                    row("Tax Rate (3)") = FormatAmount(CType(row("Tax Rate (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Invoice Amount")) Then
                    row("Invoice Amount") = (Convert.ToDecimal(row("Invoice Amount")) / 100).ToString("#0.00")
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("VAT")) Then
                    row("VAT") = (Convert.ToDecimal(row("VAT")) / 100).ToString("#0.00")
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Net Amount")) Then
                    row("Net Amount") = (Convert.ToDecimal(row("Net Amount")) / 100).ToString("#0.00")
                End If


            Next
        Else

            ' amount must be in dollars
            For Each row As DataRow In _PreviewTable.Rows
                ' In whole-unit mode FormatAmount pads to two decimals but keeps values that
                ' already have more than two. For example, 5 becomes "5.00" and 1.234 stays
                ' "1.234".
                If Not HelperModule.IsNothingOrEmptyString(row("Gross Amount")) And Decimal.TryParse(row("Gross Amount"), Myval) Then
                    row("Gross Amount") = FormatAmount(Myval)
                End If


                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (1)")) Then
                    row("Amount Paid (1)") = FormatAmount(CType(row("Amount Paid (1)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (2)")) Then
                    row("Amount Paid (2)") = FormatAmount(CType(row("Amount Paid (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (3)")) Then
                    row("Amount Paid (3)") = FormatAmount(CType(row("Amount Paid (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (1)")) Then
                    row("WHT Amount (1)") = FormatAmount(CType(row("WHT Amount (1)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (2)")) Then
                    row("WHT Amount (2)") = FormatAmount(CType(row("WHT Amount (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (3)")) Then
                    row("WHT Amount (3)") = FormatAmount(CType(row("WHT Amount (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (1)")) Then
                    row("Tax Rate (1)") = FormatAmount(CType(row("Tax Rate (1)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (2)")) Then
                    row("Tax Rate (2)") = FormatAmount(CType(row("Tax Rate (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (3)")) Then
                    row("Tax Rate (3)") = FormatAmount(CType(row("Tax Rate (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Invoice Amount")) Then
                    row("Invoice Amount") = FormatAmount(CType(row("Invoice Amount"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("VAT")) Then
                    row("VAT") = FormatAmount(CType(row("VAT"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Net Amount")) Then
                    row("Net Amount") = FormatAmount(CType(row("Net Amount"), Decimal))
                End If

            Next
        End If


        ' The value from _tblPayment is replaced on the next lines by the count of preview rows
        ' whose Record Type-P is 'P'. The RowFilter stays set on _PreviewTable.DefaultView after
        ' this method returns.
        _totalRecordCount = _tblPayment.Rows.Count
        Dim payDV As DataView = _PreviewTable.DefaultView
        payDV.RowFilter = "[Record Type-P]='P'"
        _totalRecordCount = payDV.Count

    End Sub

    ''' <summary>
    ''' Same whole-unit formatting as GenerateOutputFormat without the cents option, followed by
    ''' FormatOutput. An exception stops the pass without being rethrown, so rows already processed
    ''' keep their new values.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()

        Dim DecimalValue As Decimal = 0.0

        Try

            For Each row As DataRow In _PreviewTable.Rows
                If Not HelperModule.IsNothingOrEmptyString(row("Gross Amount")) And Decimal.TryParse(row("Gross Amount"), DecimalValue) Then
                    row("Gross Amount") = FormatAmount(DecimalValue)
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (1)")) Then
                    row("Amount Paid (1)") = FormatAmount(Convert.ToDecimal(row("Amount Paid (1)")))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (2)")) Then
                    row("Amount Paid (2)") = FormatAmount(CType(row("Amount Paid (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Amount Paid (3)")) Then
                    row("Amount Paid (3)") = FormatAmount(CType(row("Amount Paid (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (1)")) Then
                    row("WHT Amount (1)") = FormatAmount(CType(row("WHT Amount (1)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (2)")) Then
                    row("WHT Amount (2)") = FormatAmount(CType(row("WHT Amount (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("WHT Amount (3)")) Then
                    row("WHT Amount (3)") = FormatAmount(CType(row("WHT Amount (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (1)")) Then
                    row("Tax Rate (1)") = FormatAmount(CType(row("Tax Rate (1)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (2)")) Then
                    row("Tax Rate (2)") = FormatAmount(CType(row("Tax Rate (2)"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Tax Rate (3)")) Then
                    row("Tax Rate (3)") = FormatAmount(CType(row("Tax Rate (3)"), Decimal))
                End If

                If Not HelperModule.IsNothingOrEmptyString(row("Invoice Amount")) Then
                    row("Invoice Amount") = FormatAmount(CType(row("Invoice Amount"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("VAT")) Then
                    row("VAT") = FormatAmount(CType(row("VAT"), Decimal))
                End If
                If Not HelperModule.IsNothingOrEmptyString(row("Net Amount")) Then
                    row("Net Amount") = FormatAmount(CType(row("Net Amount"), Decimal))
                End If

            Next

            FormatOutput()

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Pads to two decimals unless the current text form already has more than two digits after the
    ''' point, in which case the full value is kept. For example, 3 gives "3.00", 2.5 gives "2.50"
    ''' and 0.125 gives "0.125".
    ''' </summary>
    Private Function FormatAmount(ByVal amount As Decimal) As String
        Dim formattedAmount As String = String.Empty
        If amount.ToString.IndexOf(".") > 0 Then
            If amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length > 2 Then
                formattedAmount = amount
            Else
                formattedAmount = amount.ToString("#0.00")
            End If
        Else
            formattedAmount = amount.ToString("#0.00")
        End If
        Return formattedAmount
    End Function

    ''' <summary>
    ''' Groups payment records and rebuilds the preview with each group's tax and invoice lines.
    ''' Nothing happens when no group-by field is given. Every P row's Gross Amount must parse
    ''' first; recordCount is the 1-based row position in the error.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(ByVal _groupByFields As List(Of String), ByVal _referenceFields As List(Of String), ByVal _appendText As List(Of String))

        ' Initial Checking if Gross field exists
        If (_groupByFields.Count <> 0) Then

            Dim recordCount As Integer = 0
            For Each row As DataRow In _PreviewTable.Rows
                recordCount += 1
                If (row("Record Type-P").ToString = "P" AndAlso row("Gross Amount") Is Nothing) Then
                    Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Gross Amount"))
                End If

                ' Checking if all Gross Amount fields are numeric
                If row("Record Type-P").ToString = "P" Then
                    Dim tmp As String = row("Gross Amount").ToString
                    Dim AmountValue As Decimal = 0.0
                    If Not Decimal.TryParse(tmp, AmountValue) Then
                        Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Gross Amount"))
                    End If
                End If


            Next

            ' do Consolidation
            Me.ValidateGroupByAndReferenceFields(_groupByFields, _referenceFields)

            ' Default Output format should be unconsolidated when 'Consolidate Field' is empty in all records 
            If (_groupByFields.Count = 1 And _groupByFields.Contains("Consolidate Field")) Then

                ' Despite its name, the flag becomes True once any row has a non-blank Consolidate
                ' Field. If it stays False, grouping on that field alone would merge nothing
                ' useful, so the data is marked unconsolidated and left unchanged.
                Dim isConsolidateFieldEmpty As Boolean = False

                For Each row As DataRow In _PreviewTable.Rows
                    ' Default Output format as unconsolidated when 'Consolidate Field' is empty for all records
                    If (Not row("Consolidate Field").ToString.Trim = String.Empty) Then
                        isConsolidateFieldEmpty = True
                        Exit For
                    End If
                Next

                If (isConsolidateFieldEmpty = False) Then
                    IsConsolidated = False
                    Exit Sub
                End If
            End If

            ' Consolidation background code
            Dim dsHelper As New DataSetHelper
            Dim ds As New DataSet("PreviewDataSet")
            ' JoinPaymentRecords rebuilds rows without File Format Type, so the header is saved
            ' here and put back by RestoreFileFormatType.
            Dim header As String = _PreviewTable.Rows(0)("File Format Type").ToString
            Try
                ForkPaymentRecords()
                ds.Tables.Add(_tblPayment.Copy())
                dsHelper.ds = ds

                _totalRecordCount = _tblPayment.Rows.Count


                For Each row As DataRow In ds.Tables(0).Rows
                    ' With the negative-payment option every Gross Amount in the copy is negated
                    ' before grouping. GenerateFile later writes its absolute value.
                    If _isNegativePaymentOption Then
                        row(_amountFieldName) = Convert.ToDecimal(row(_amountFieldName).ToString()) * -1
                    End If
                Next


                ' The grouped table must carry an IDs column listing the merged payment IDs, since
                ' JoinPaymentRecords filters tax and invoice rows with "ID in (IDs)".
                Dim dtConsolidatedInfo As DataTable = dsHelper.SelectGroupByInto5("output", ds.Tables(0), _groupByFields, _referenceFields, _appendText, "Gross Amount", Me.IsCheckedSumAmount)
                _consolidatedRecordCount = dtConsolidatedInfo.Rows.Count

                Dim consolidateView As DataView = dtConsolidatedInfo.DefaultView
                Try
                    ' The sort is attempted and any failure is ignored, so the output keeps the
                    ' grouping order when the result cannot be sorted by ID.
                    consolidateView.Sort = "ID"
                Catch ex As Exception

                End Try

                dtConsolidatedInfo = consolidateView.ToTable(dtConsolidatedInfo.TableName)

                _tblPayment = dtConsolidatedInfo.Copy()
                ' Rebuilds _PreviewTable from the grouped payments, each followed by all tax lines
                ' and then all invoice lines of the payments merged into it.
                JoinPaymentRecords()
                RestoreFileFormatType(header)
                ' Errors found before grouping no longer match the rows. They are cleared, and the
                ' formatting and validation steps run again in order on the rebuilt table.
                ValidationErrors.Clear()

                FormatOutput()
                GenerateHeader()
                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()

            Catch ex As Exception
                Throw New MagicException("Error while consolidating records: " & ex.Message.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the preview as the iFTS-2 file and returns True; failures are rethrown instead of
    ''' returning False. _objMaster must be exactly a MasterTemplateNonFixed, since a derived type
    ''' fails the GetType comparison.
    ''' </summary>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim sOutput As String = String.Empty
        Dim sEnclosure As String = String.Empty

        Dim amountFieldPaid As String = String.Empty

        Dim recordCount As Integer = 0
        ' Marker is compared with this last index so that only the last row has no line break
        ' after it.
        Dim totalRecordCount As Integer = _PreviewTable.Rows.Count - 1

        Dim Marker As Integer = 0

        Dim clientFormatRelative As MasterTemplateNonFixed

        If _objMaster.GetType() Is GetType(ZALVALIX.MAGIC.MasterTemplate.MasterTemplateNonFixed) Then
            clientFormatRelative = DirectCast(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' A blank enclosure character means values are written bare; otherwise the trimmed
        ' character wraps each non-empty value.
        If HelperModule.IsNothingOrEmptyString(clientFormatRelative.EnclosureCharacter) Then
            sEnclosure = ""
        Else
            ' Otherwise Trim the EnclosureCharacter in Master Template
            sEnclosure = clientFormatRelative.EnclosureCharacter.Trim()
        End If

        Try
            ' The header line is followed by three empty lines before the first record.
            sOutput = _Header & vbNewLine
            sOutput = sOutput + vbNewLine + vbNewLine + vbNewLine

            Dim tempRecord As String

            For Each row As DataRow In _PreviewTable.Rows

                tempRecord = ""

                ' Payment Instruction Record
                If row("Record Type-P").ToString = "P" Then

                    If Not (row("Gross Amount").ToString = "") Then
                        ' The absolute value is rounded to two places with Math.Round's default
                        ' banker's rounding. For example, -10.125 is written as "10.12" and 10.135
                        ' as "10.14".
                        row("Gross Amount") = Math.Round(Math.Abs(Convert.ToDecimal(row("Gross Amount"))), 2).ToString("############0.00")
                    End If

                    For Each field As String In _fieldsPaymentRecord
                        If field.Equals("Consolidate Field") Then Continue For
                        ' Empty fields add only the separating comma, so an empty field between
                        ' two values shows as ",,". Non-empty values are wrapped in the enclosure;
                        ' with '"', P and Smith give "P","Smith".
                        If (row(field).ToString = "") Then
                            tempRecord = tempRecord _
                                        & IIf(tempRecord = "", "", ",") _
                                        & row(field).ToString
                        Else
                            tempRecord = tempRecord _
                                        & IIf(tempRecord = "", "", ",") _
                                        & sEnclosure _
                                        & row(field).ToString _
                                        & sEnclosure
                        End If
                    Next

                ElseIf row("Record Type-W").ToString = "W" Then
                    For i As Integer = 1 To 3
                        amountFieldPaid = String.Format("Amount Paid ({0})", i)
                        If Not row(amountFieldPaid).ToString = "" Then
                            ' Amount Paid and WHT Amount are written as rounded absolute values
                            ' with two decimals, and Tax Rate uses the shorter "##0.00" pattern;
                            ' 7.5 gives "7.50".
                            row(amountFieldPaid) = Math.Round(Math.Abs(Convert.ToDecimal(row(amountFieldPaid))), 2).ToString("############0.00")
                        End If

                        amountFieldPaid = String.Format("Tax Rate ({0})", i)
                        If Not row(amountFieldPaid).ToString = "" Then
                            row(amountFieldPaid) = Math.Round(Math.Abs(Convert.ToDecimal(row(amountFieldPaid))), 2).ToString("##0.00")
                        End If

                        amountFieldPaid = String.Format("WHT Amount ({0})", i)
                        If Not row(amountFieldPaid).ToString = "" Then
                            row(amountFieldPaid) = Math.Round(Math.Abs(Convert.ToDecimal(row(amountFieldPaid))), 2).ToString("############0.00")
                        End If
                    Next

                    For Each field As String In _fieldsTaxRecord

                        If (row(field).ToString = "") Then
                            tempRecord = tempRecord _
                                        & IIf(tempRecord = "", "", ",") _
                                        & row(field).ToString
                        Else
                            tempRecord = tempRecord _
                                        & IIf(tempRecord = "", "", ",") _
                                        & sEnclosure _
                                        & row(field).ToString _
                                        & sEnclosure
                        End If
                    Next
                ElseIf row("Record Type-I").ToString = "I" Then

                    If Not (row("Invoice Amount").ToString = "") Then
                        ' Invoice amounts are rounded to two places but keep their sign.
                        row("Invoice Amount") = Math.Round(Convert.ToDecimal(row("Invoice Amount")), 2).ToString("############0.00")
                    End If
                    If Not (row("VAT").ToString = "") Then
                        row("VAT") = Math.Round(Convert.ToDecimal(row("VAT")), 2).ToString("############0.00")
                    End If
                    If Not (row("Net Amount").ToString = "") Then
                        row("Net Amount") = Math.Round(Convert.ToDecimal(row("Net Amount")), 2).ToString("#############0.00")
                    End If

                    For Each field As String In _fieldsInvoiceRecord

                        If (row(field).ToString = "") Then
                            tempRecord = tempRecord _
                                        & IIf(tempRecord = "", "", ",") _
                                        & row(field).ToString
                        Else
                            tempRecord = tempRecord _
                                        & IIf(tempRecord = "", "", ",") _
                                        & sEnclosure _
                                        & row(field).ToString _
                                        & sEnclosure
                        End If
                    Next
                End If

                sOutput = sOutput + tempRecord & IIf(Marker = totalRecordCount, "", vbNewLine)
                recordCount = recordCount + 1
                Marker += 1
            Next

            ' Utf82Ansi first drops characters that Windows-874 cannot hold, then the text is
            ' written in that code page.
            File.WriteAllText(_outputFile, Utf82Ansi(sOutput), System.Text.Encoding.GetEncoding("Windows-874"))

            Return True

        Catch ex1 As System.FormatException
            ' recordCount is the number of rows finished, so recordCount + 1 is the 1-based
            ' position of the row whose amount failed to convert.
            Throw New MagicException(String.Format("Record: {0} Amount Field has invalid numeric value", recordCount + 1))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Checks Gross Amount on every row; rows where it is empty or does not parse get no amount
    ''' check. A non-positive amount is a record error when data is consolidated and only sets
    ''' _ErrorAtMandatoryField otherwise.
    ''' </summary>
    Protected Overrides Sub ConversionValidation()
        Dim DecimalValue As Decimal = 0.0
        Dim recordCount As Integer = 0

        For Each row As DataRow In _PreviewTable.Rows

            If (Decimal.TryParse(row(_amountFieldName), DecimalValue)) Then
                ' Validation updated to not consider Entries with zero amount
                If (IsConsolidated) Then
                    If DecimalValue <= 0 Then
                        AddValidationError(_amountFieldName,
                                           _PreviewTable.Columns(_amountFieldName).Ordinal + 1,
                                           String.Format(MsgReader.GetString("E09050082"), "Record", recordCount + 1, _amountFieldName),
                                           recordCount + 1, True)
                    End If
                Else
                    If DecimalValue <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If
                End If
            End If

            ' A Gross Amount longer than the bank field's DataLength also sets
            ' _ErrorAtMandatoryField; for example, a length of 15 rejects "1234567890123.00".
            If (row(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength) Then
                _ErrorAtMandatoryField = True
            End If
            recordCount = recordCount + 1
        Next
    End Sub

    ''' <summary>
    ''' Each template table has an ID column followed by its field list, all typed as String.
    ''' </summary>
    Private Sub SetupPTITables()

        _tblPayment = New DataTable("TPayment")
        _tblPayment.Columns.Add(New DataColumn("ID", GetType(String)))
        For Each field As String In _fieldsPaymentRecord
            If field <> "ID" Then
                _tblPayment.Columns.Add(New DataColumn(field, GetType(String)))
            End If
        Next

        _tblTax = New DataTable("TTax")
        _tblTax.Columns.Add(New DataColumn("ID", GetType(String)))
        For Each field As String In _fieldsTaxRecord
            If field <> "ID" Then
                _tblTax.Columns.Add(New DataColumn(field, GetType(String)))
            End If
        Next

        _tblInvoice = New DataTable("TInvoice")
        _tblInvoice.Columns.Add(New DataColumn("ID", GetType(String)))
        For Each field As String In _fieldsInvoiceRecord
            If field <> "ID" Then
                _tblInvoice.Columns.Add(New DataColumn(field, GetType(String)))
            End If
        Next
    End Sub

    Public Sub ForkPaymentRecords()
        ' A statement that throws is skipped and the loop carries on, so a failing cell copy
        ' leaves that cell unset without stopping the split.
        On Error Resume Next
        Dim ID As Integer = 0

        _tblPayment.Rows.Clear()
        _tblTax.Rows.Clear()
        _tblInvoice.Rows.Clear()

        Dim drPayment, drTax, drInvoice As DataRow

        For Each row As DataRow In _PreviewTable.Rows
            If (row("Record Type-P").ToString = "P") Then
                ' put payment detail continuing information
                ID += 1
                drPayment = _tblPayment.NewRow
                drPayment("ID") = ID.ToString

                For Each col As DataColumn In _tblPayment.Columns
                    If col.ColumnName = "ID" Then Continue For
                    drPayment(col.ColumnName) = row(col.ColumnName)
                Next

                ' So here we assign the values of "Consolidate Field"   
                drPayment("Consolidate Field") = row("Consolidate Field")
                _tblPayment.Rows.Add(drPayment)
            ElseIf (row("Record Type-W").ToString = "W") Then
                ' put tax detail continuing information
                drTax = _tblTax.NewRow
                drTax("ID") = ID.ToString

                For Each col As DataColumn In _tblTax.Columns
                    If col.ColumnName = "ID" Then Continue For
                    drTax(col.ColumnName) = row(col.ColumnName)
                Next

                _tblTax.Rows.Add(drTax)
            ElseIf (row("Record Type-I").ToString = "I") Then
                ' put Invoice detail continuing information
                drInvoice = _tblInvoice.NewRow
                drInvoice("ID") = ID.ToString

                For Each col As DataColumn In _tblInvoice.Columns
                    If col.ColumnName = "ID" Then Continue For
                    drInvoice(col.ColumnName) = row(col.ColumnName)
                Next
                _tblInvoice.Rows.Add(drInvoice)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds _PreviewTable from _tblPayment, which after consolidation is the grouped table.
    ''' Every column of it except ID and IDs must exist in _PreviewTable.
    ''' </summary>
    Public Sub JoinPaymentRecords()

        _PreviewTable.Rows.Clear()
        Dim row As DataRow
        For Each payRow As DataRow In _tblPayment.Rows

            row = _PreviewTable.NewRow
            For Each col As DataColumn In _tblPayment.Columns
                If col.ColumnName = "ID" Then Continue For
                If col.ColumnName = "IDs" Then Continue For
                row(col.ColumnName) = payRow(col.ColumnName)
            Next

            _PreviewTable.Rows.Add(row)

            Dim dwTax As DataView = _tblTax.DefaultView
            ' IDs holds the payment IDs merged into this row. For example, "1,3" gives the filter
            ' "ID in (1,3)", bringing back the tax rows of payments 1 and 3. The filter stays on
            ' the view afterwards.
            dwTax.RowFilter = "ID in (" & payRow("IDs").ToString & ")"

            For Each drTax As DataRowView In dwTax
                row = _PreviewTable.NewRow
                For Each col As DataColumn In _tblTax.Columns
                    If col.ColumnName = "ID" Then Continue For
                    If col.ColumnName = "IDs" Then Continue For
                    row(col.ColumnName) = drTax(col.ColumnName).ToString
                Next
                _PreviewTable.Rows.Add(row)
            Next

            Dim dwInv As DataView = _tblInvoice.DefaultView
            dwInv.RowFilter = "ID in (" & payRow("IDs").ToString & ")"

            For Each drinv As DataRowView In dwInv
                row = _PreviewTable.NewRow
                For Each col As DataColumn In _tblInvoice.Columns
                    If col.ColumnName = "ID" Then Continue For
                    If col.ColumnName = "IDs" Then Continue For
                    row(col.ColumnName) = drinv(col.ColumnName).ToString
                Next
                _PreviewTable.Rows.Add(row)
            Next

        Next

        ' IDs is dropped from _tblPayment once the rebuild is done; it is not copied into the
        ' preview.
        If _tblPayment.Columns.IndexOf("IDs") <> -1 Then
            _tblPayment.Columns.Remove("IDs")
        End If

        ' The preview cells of other record kinds are DBNull after the rebuild and are turned into
        ' empty strings, as ReadAllSourceData does.
        For Each dr As DataRow In _PreviewTable.Rows
            For Each col As DataColumn In _PreviewTable.Columns
                If dr(col) Is DBNull.Value Then dr(col) = ""
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets each flag when at least one field of that record kind has a value, so a row can have
    ''' several flags set or none. A row with only Consolidate Field filled counts as a payment
    ''' record.
    ''' </summary>
    Public Sub IdentifyRecordType(ByVal row As DataRow, ByRef IsPRecord As Boolean, ByRef IsTRecord As Boolean, ByRef IsIRecord As Boolean)
        IsPRecord = False
        IsTRecord = False
        IsIRecord = False

        ' Payment record
        For Each field As String In _fieldsPaymentRecord
            If Not HelperModule.IsNothingOrEmptyString(row(field)) Then
                IsPRecord = True
                Exit For
            End If
        Next

        ' Tax record
        For Each field As String In _fieldsTaxRecord
            If Not HelperModule.IsNothingOrEmptyString(row(field)) Then
                IsTRecord = True
                Exit For
            End If
        Next

        ' Invoice record
        For Each field As String In _fieldsInvoiceRecord
            If Not HelperModule.IsNothingOrEmptyString(row(field)) Then
                IsIRecord = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the value into the first row only; an empty table is left unchanged.
    ''' </summary>
    Public Sub RestoreFileFormatType(ByVal _fileformattype As String)
        For Each dr As DataRow In _PreviewTable.Rows
            dr("File Format Type") = _fileformattype
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' True when any of the six fields of income set isetid has a value. For example, set 2 with
    ''' only Date (2) filled returns True.
    ''' </summary>
    Private Function DoTypeofIncomeFieldsHaveValue(ByVal row As DataRow, ByVal isetid As Integer) As Boolean
        For Each field As String In {String.Format("Type of Income ({0})", isetid), String.Format("Type of Income ({0}) Description", isetid), String.Format("Date ({0})", isetid), String.Format("Amount Paid ({0})", isetid), String.Format("Tax Rate ({0})", isetid), String.Format("WHT Amount ({0})", isetid)}
            If Not HelperModule.IsNothingOrEmptyString(row(field)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Round-trips the text through Windows-874 bytes, so the result holds only characters that
    ''' code page can encode. Others are replaced by the encoding's fallback.
    ''' </summary>
    Private Function Utf82Ansi(ByVal sTxt As String) As String

        Dim enAnsi = System.Text.Encoding.GetEncoding("Windows-874")
        Dim enUTF8 = System.Text.Encoding.UTF8

        Dim p = enUTF8.GetBytes(sTxt)

        Dim p2 = System.Text.Encoding.Convert(enUTF8, enAnsi, p)

        Dim chars(enAnsi.GetCharCount(p2, 0, p2.Length) - 1) As Char
        enAnsi.GetChars(p2, 0, p2.Length, chars, 0)

        Return New String(chars)

    End Function

    ''' <summary>
    ''' Accepts null, empty or trimmed text whose code page 874 bytes all lie in 32 to 126 or 161 to
    ''' 251. For example, "A B" passes, and a tab, byte 9, fails.
    ''' </summary>
    Private Function IsValidiFTS2Text(ByVal textValue As String) As Boolean
        If (HelperModule.IsNothingOrEmptyString(textValue)) Then
            Return True
        End If

        textValue = textValue.Trim

        Dim ByteText() As Byte = System.Text.Encoding.GetEncoding(874).GetBytes(textValue)
        For Each x As Byte In ByteText
            If x >= 32 AndAlso x < 127 Then Continue For
            If x > 160 AndAlso x < 252 Then Continue For
            Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns True for null or empty text, for any character after trimming outside codes 32 to
    ''' 126, and for a double quote. For example, "AB" gives False and "A\"B" gives True.
    ''' </summary>
    Private Function ContainsInvalidCharacters(ByVal textvalue As String) As Boolean
        If (HelperModule.IsNothingOrEmptyString(textvalue)) Then
            Return True
        End If

        textvalue = textvalue.Trim
        For Each c As Char In textvalue
            If (Convert.ToInt32(c) >= 32 AndAlso Convert.ToInt32(c) <= 126) Then
                If (Convert.ToInt32(c) = 34) Then
                    Return True
                End If
            Else
                Return True
            End If
        Next
        Return False
    End Function
End Class
