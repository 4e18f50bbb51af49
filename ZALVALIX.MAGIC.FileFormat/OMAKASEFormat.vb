' Turns common-template payment data, in which each payment row may own several invoice rows
' linked by an ID column, into pipe-delimited text: one header line followed by P (payment) and I
' (invoice) lines. ReadAllSourceData flattens the source into _PreviewTable in P, I, I, P order,
' with header values kept on the first row. The translation, lookup, calculation,
' string-manipulation and validation overrides then edit that table in place. GenerateOutputFormat
' splits it by payment ID, sums invoices into their payments, recomputes the header count and
' total, rejoins and formats. GenerateFile writes the lines and can encrypt the result.
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.CommonTemplate
Imports ZALVALIX.MAGIC.MasterTemplate

Public Class OMAKASEFormat
    Inherits BaseFileFormat

#Region "Private Variables"
    ''' <summary>
    ''' Working copy of payment rows keyed by a text ID. SetupPTITables builds it empty and
    ''' ForkPaymentRecords fills it. GenerateOutputFormat replaces it wholesale before
    ''' JoinPaymentRecords reads it back.
    ''' </summary>
    Private _tblPayment As DataTable       'table for output payment record
    ''' <summary>
    ''' Invoice counterpart of _tblPayment. Each row's ID is the ID of the payment row it followed
    ''' in _PreviewTable, which is how JoinPaymentRecords regroups invoices under their payment.
    ''' </summary>
    Private _tblInvoice As DataTable       'table for output Invoice record
    ''' <summary>
    ''' ApplyLookup and ApplyCalculation index this table by the position of each P row in
    ''' _PreviewTable. Its row order must therefore match the order in which ReadAllSourceData
    ''' emitted the P rows.
    ''' </summary>
    Private _tblPaymentSrc As DataTable    'table for input payment record
    ''' <summary>
    ''' Its ID column must only hold values present in the payment source's ID column, because
    ''' ReadAllSourceData relates the two tables on ID and the relation's constraints reject
    ''' orphans.
    ''' </summary>
    Private _tblInvoiceSrc As DataTable    'table for input invoice record
    ''' <summary>
    ''' Exactly the payment field list followed by the invoice field list. Header fields are not
    ''' included, so they never appear in EditableFields.
    ''' </summary>
    Private Shared _editableFields() As String = New String() {"File Type-P", "Seq. No.-P", "Transaction Type(Payment Type)", "Beneficiary Bank Branch IFSC Code", _
                        "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary A/C No.", "Beneficiary Name", "Transaction Amount", "Remark", _
                        "Payee Name-1", "Payee Name-2", "Notice By", "Beneficiary Fax Area Code", "Beneficiary Fax No.", "Beneficiary E-mail Address", _
                        "Bene Address 1", "Bene Address 2", "Bene Address 3", "Customer Reference 1", "Customer Reference 2", "VAT Amount-P", "Discount Amount", _
                        "Invoice Amount-P", "Commission Charge To", "Mailing Name", "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P", _
                        "Record Type-I", "Seq. No.-I", "Invoice No.", "Invoice Date", "Invoice Description", "Invoice Amount-I", "VAT Amount-I", "Payment ID", _
                        "Reserve-I"}

    ''' <summary>
    ''' auto trimmable fields list
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _autoTrimmableFields() As String = New String() {"Debit Type", "Fax Area Code", "Fax No.", "E-mail Address", "Contact Person", "Batch ID", "Reserve-H", _
                      "Beneficiary Bank Name", "Beneficiary Branch Name", "Remark", "Payee Name-2", "Beneficiary Fax Area Code", _
                      "Beneficiary Fax No.", "Beneficiary E-mail Address", "Bene Address 2", "Bene Address 3", "Customer Reference 2", _
                      "Mailing Name", "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P", "Invoice Description", "Reserve-I"}

    ''' <summary>
    ''' Order matters in two places. GenerateHeader writes the fields in this order, and both output
    ''' generators overwrite headervals(3) and headervals(4) on the assumption that those positions
    ''' are No. of Record and Total Amount. Inserting a field earlier in this list would shift both
    ''' indexes.
    ''' </summary>
    Private Shared _headerfields As String() = {"File Type-H", "Account No", "Value Date", "No. of Record", "Total Amount", "Debit Type", "Fax Area Code", _
                                   "Fax No.", "E-mail Address", "Contact Person", "Customer ID", "Batch ID", "Reserve-H"}

    ''' <summary>
    ''' Defines the columns of _tblPayment and the left-to-right field order of each P line in
    ''' GenerateFile. It also decides which bank fields count as payment fields for translation,
    ''' lookup, calculation, manipulation and IdentifyRecordType.
    ''' </summary>
    Private Shared _fieldsPaymentRecord() As String = New String() {"File Type-P", "Seq. No.-P", "Transaction Type(Payment Type)", "Beneficiary Bank Branch IFSC Code", _
                        "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary A/C No.", "Beneficiary Name", "Transaction Amount", "Remark", _
                        "Payee Name-1", "Payee Name-2", "Notice By", "Beneficiary Fax Area Code", "Beneficiary Fax No.", "Beneficiary E-mail Address", _
                        "Bene Address 1", "Bene Address 2", "Bene Address 3", "Customer Reference 1", "Customer Reference 2", "VAT Amount-P", "Discount Amount", _
                        "Invoice Amount-P", "Commission Charge To", "Mailing Name", "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P"}

    Private Shared _fieldsInvoiceRecord() As String = New String() {"Record Type-I", "Seq. No.-I", "Invoice No.", "Invoice Date", "Invoice Description", "Invoice Amount-I", _
                        "VAT Amount-I", "Payment ID", "Reserve-I"}


#End Region

#Region "Override functions"

    ''' <summary>
    ''' Passes the shared list to the base class. It mixes header fields, such as Debit Type and
    ''' Batch ID, with payment and invoice fields.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property

    ''' <summary>
    ''' Shared, so callers can read the editable columns without an instance. The array itself is
    ''' returned, so writing into it changes the list for every instance.
    ''' </summary>
    Public Shared ReadOnly Property EditableFields() As String()
        Get
            Return _editableFields
        End Get
    End Property

    Protected Overrides ReadOnly Property AmountFieldName() As String
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' The same literal is returned by the shared OutputFormatString and is also placed in the
    ''' GenerateConsolidatedData error text.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "Mr.Omakase India"
        End Get
    End Property

    Public Shared Function OutputFormatString() As String
        Return "Mr.Omakase India"
    End Function
#End Region


    ''' <summary>
    ''' Builds the TPayment and TInvoice schemas once per instance. ForkPaymentRecords only clears
    ''' rows and relies on the columns created here already existing.
    ''' </summary>
    Public Sub New()
        SetupPTITables()
    End Sub

    ''' <summary>
    ''' Parse iFTS-2 Common Template Source Data
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadAllSourceData()
        ' The outer handler reports any InvalidCastException raised in this block as the
        ' unsupported-template message. That includes the Excel cast below when the model is
        ' neither detail type. Every other failure, such as a relation that cannot be built, is
        ' wrapped together with its original text.
        Try
            ' The model is tried as the text-detail type first and, only if that cast fails, as
            ' the Excel-detail type. Both types expose the same pair of source tables.
            Try
                Dim TmplCommonTextDetail As CommonTemplateTextDetail = CType(_DataModel, CommonTemplateTextDetail)
                ' Copies are taken because a DataTable can belong to only one DataSet. Adding the
                ' model's own tables to the local ds would fail if they already sit in another
                ' set.
                _tblPaymentSrc = TmplCommonTextDetail._tblPaymentSrc.Copy
                _tblInvoiceSrc = TmplCommonTextDetail._tblInvoiceSrc.Copy
            Catch ex As InvalidCastException
                Dim TmplCommonExcelDetail As CommonTemplateExcelDetail = CType(_DataModel, CommonTemplateExcelDetail)
                _tblPaymentSrc = TmplCommonExcelDetail._tblPaymentSrc.Copy
                _tblInvoiceSrc = TmplCommonExcelDetail._tblInvoiceSrc.Copy
            End Try

            Dim ds As New DataSet
            ds.Tables.Add(_tblPaymentSrc)
            ds.Tables.Add(_tblInvoiceSrc)
            ' Creating the relation also adds a unique constraint on the payment ID and a foreign
            ' key on the invoice ID. Duplicate payment IDs, or an invoice whose ID matches no
            ' payment, therefore make Relations.Add throw and end the read.
            Dim dr As New DataRelation("PaymentInvoice", ds.Tables(0).Columns("ID"), ds.Tables(1).Columns("ID"))
            ds.Relations.Add(dr)

            ' Each pass first loads every payment-field mapping with this payment's values and
            ' only then reads MappedValues into a preview row. Assigning SourceFieldValue must
            ' therefore come before reading MappedValues.
            For Each rowPayment As DataRow In ds.Tables(0).Rows
                For Each mbf As MapBankField In TblBankFields.Values
                    ' Only bank fields of the P line are loaded here. A mapped column is looked up
                    ' in the payment table first, so a name present in both tables takes the
                    ' payment value.
                    If Array.IndexOf(_fieldsPaymentRecord, mbf.BankField) <> -1 Then
                        For Each msf As MapSourceField In mbf.MappedSourceFields
                            If _tblPaymentSrc.Columns.IndexOf(msf.SourceFieldName) <> -1 Then
                                'field is from Payment table
                                msf.SourceFieldValue = Convert.ToString(rowPayment(msf.SourceFieldName))
                            ElseIf _tblInvoiceSrc.Columns.IndexOf(msf.SourceFieldName) <> -1 Then
                                'field is from Invoice table
                                Dim rowsInvoice() As DataRow = rowPayment.GetChildRows("PaymentInvoice")
                                ' A payment field mapped from an invoice column takes the first
                                ' child invoice's value. When the payment has no invoices,
                                ' SourceFieldValue is not reassigned on this pass.
                                If rowsInvoice.Length > 0 Then
                                    msf.SourceFieldValue = rowsInvoice(0)(msf.SourceFieldName)
                                End If
                            End If
                        Next
                    End If
                Next

                Dim drPreview As DataRow = _PreviewTable.NewRow
                For Each fieldname As String In _fieldsPaymentRecord
                    drPreview.Item(fieldname) = TblBankFields(fieldname).MappedValues
                Next
                _PreviewTable.Rows.Add(drPreview)

                'For each invoice record
                For Each rowInvoice As DataRow In rowPayment.GetChildRows("PaymentInvoice")
                    For Each mbf As MapBankField In TblBankFields.Values
                        ' For invoice fields, a column from the payment table gives the parent's
                        ' value. A payment column can therefore be repeated on every invoice line
                        ' of that payment.
                        If Array.IndexOf(_fieldsInvoiceRecord, mbf.BankField) <> -1 Then
                            For Each msf As MapSourceField In mbf.MappedSourceFields
                                If _tblPaymentSrc.Columns.IndexOf(msf.SourceFieldName) <> -1 Then
                                    'field is from Payment table
                                    msf.SourceFieldValue = Convert.ToString(rowPayment(msf.SourceFieldName))
                                ElseIf _tblInvoiceSrc.Columns.IndexOf(msf.SourceFieldName) <> -1 Then
                                    'field is from Invoice table
                                    msf.SourceFieldValue = Convert.ToString(rowInvoice(msf.SourceFieldName))
                                End If
                            Next
                        End If
                    Next

                    ' drPreview is reused as a variable only. NewRow returns a fresh row each
                    ' time, so the row already added above is not touched.
                    drPreview = _PreviewTable.NewRow
                    For Each fieldname As String In _fieldsInvoiceRecord
                        drPreview.Item(fieldname) = TblBankFields(fieldname).MappedValues
                    Next
                    _PreviewTable.Rows.Add(drPreview)
                Next
            Next
            ds.Dispose()
        Catch ex As InvalidCastException
            Throw New MagicException("Unsupported Common Template for iFTS-2 MultiLine Format!")
        Catch ex As Exception
            Throw New MagicException("Error reading Source Data(ReadAllSourceData): " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Apply translation to mapped values
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyTranslation()
        Dim rowindex As Integer = 0
        Dim strPIndicator As String = ""
        Dim strIIndicator As String = ""
        ' Indicators are resolved with the same text-then-Excel cast fallback as
        ' ReadAllSourceData. No handler surrounds the Excel cast here, so a model of neither type
        ' throws InvalidCastException to the caller.
        Try
            Dim TmplCommonTextDetail As CommonTemplateTextDetail = CType(_DataModel, CommonTemplateTextDetail)
            strPIndicator = TmplCommonTextDetail.PIndicator
            strIIndicator = TmplCommonTextDetail.IIndicator
        Catch ex As InvalidCastException
            Dim TmplCommonExcelDetail As CommonTemplateExcelDetail = CType(_DataModel, CommonTemplateExcelDetail)
            strPIndicator = TmplCommonExcelDetail.PIndicator
            strIIndicator = TmplCommonExcelDetail.IIndicator
        End Try

        ' Each translation setting is applied to every preview row before the next setting runs,
        ' so a later setting sees values changed by an earlier one. For example, a setting turning
        ' 'X' into 'Y' followed by one turning 'Y' into 'Z' leaves 'Z'.
        Try
            'apply translation
            For Each trans As TranslatorSetting In _DataModel.TranslatorSettings
                rowindex = 0
                For Each rowPreview As DataRow In _PreviewTable.Rows
                    If Array.IndexOf(_fieldsPaymentRecord, trans.BankFieldName) <> -1 Then
                        'payment records
                        If Not ((strPIndicator.Equals(rowPreview.Item("File Type-P").ToString, StringComparison.InvariantCultureIgnoreCase) _
                            OrElse "P".Equals(rowPreview.Item("File Type-P").ToString, StringComparison.InvariantCultureIgnoreCase))) Then
                            Continue For
                        End If
                    ElseIf Array.IndexOf(_fieldsInvoiceRecord, trans.BankFieldName) <> -1 Then
                        'invoice records
                        If Not (strIIndicator.Equals(rowPreview.Item("Record Type-I").ToString, StringComparison.InvariantCultureIgnoreCase) _
                            OrElse "I".Equals(rowPreview.Item("Record Type-I").ToString, StringComparison.InvariantCultureIgnoreCase)) Then
                            Continue For
                        End If
                    End If

                    ' There are three modes. An empty customer value overwrites unconditionally.
                    ' The marker '_*_*_' fills only an empty field. Any other value replaces on a
                    ' case-insensitive whole-value match, so customer value 'cr' with bank value
                    ' 'B' turns 'CR' into 'B' but leaves 'CR1' alone.
                    If trans.CustomerValue = String.Empty Then 'copy value 
                        rowPreview.Item(trans.BankFieldName) = trans.BankValue
                    ElseIf trans.CustomerValue.Equals("_*_*_") Then
                        If String.IsNullOrEmpty(rowPreview.Item(trans.BankFieldName)) Then
                            rowPreview.Item(trans.BankFieldName) = trans.BankValue
                        End If
                    ElseIf trans.CustomerValue.Equals(rowPreview.Item(trans.BankFieldName).ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        rowPreview.Item(trans.BankFieldName) = trans.BankValue
                    End If
                    rowindex += 1
                Next
            Next
        Catch ex As Exception
            Throw New Exception(String.Format("Error applying Translation Settings(ApplyTranslation) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Apply lookup to mapped values
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyLookup()
        ' i counts only rows whose File Type-P is exactly 'P', because Continue skips the
        ' increment. The nth such row is paired with row n of _tblPaymentSrc, which holds while
        ' ReadAllSourceData emitted one P row per source payment, in order.
        Dim i As Integer = 0
        Try
            For Each row As DataRow In _PreviewTable.Rows
                If row.Item("File Type-P") <> "P" Then
                    Continue For
                End If
                For Each lkp As LookupSetting In _DataModel.LookupSettings
                    ' The lookup value and key names are cut at the first '-', so a setting stored
                    ' as 'Code-Description' uses 'Code'. GetLookupValue receives the raw value
                    ' from the paired source payment row, not the preview value, so earlier
                    ' translations do not change what is looked up.
                    If Array.IndexOf(_fieldsPaymentRecord, lkp.BankFieldName) <> -1 Then
                        'payment records
                        row.Item(lkp.BankFieldName) = GetLookupValue(lkp.TableName, Convert.ToString(_tblPaymentSrc.Rows(i).Item(lkp.SourceFieldName)), lkp.LookupValue.Split("-"c)(0), lkp.LookupKey.Split("-"c)(0), i)
                    End If
                Next
                i += 1
            Next
        Catch ex As Exception
            ' The reported record is i, the zero-based count of P rows processed before the
            ' failure, not the preview row number.
            Throw New MagicException(String.Format("Error applying Lookup Settings(ApplyLookup) at Recod: {0} Error: {1}", i, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Apply calculation to mapped values
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyCalculation()
        ' Operands name columns of _tblPaymentSrc, read from the source row paired with the
        ' current P row in the same way ApplyLookup pairs them. The result replaces the preview
        ' value as text, and only payment fields are calculated.
        Dim CalculatedValue As Decimal = Nothing
        Dim i As Integer = 0
        Try
            For Each row As DataRow In _PreviewTable.Rows
                If row.Item("File Type-P") <> "P" Then
                    Continue For
                End If
                For Each calc As CalculatedField In _DataModel.CalculatedFields
                    If Array.IndexOf(_fieldsPaymentRecord, calc.BankFieldName) <> -1 Then
                        ' Operator1 '+' adds and any other value subtracts. Operator2 applies
                        ' Operand3 only when it is '+' or '-'; otherwise Operand3 is ignored. With
                        ' operand values 100, 30 and 5 and operators '-' then '+', the result is
                        ' 75.
                        If (calc.Operator1 = "+") Then
                            CalculatedValue = Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calc.Operand1)) + Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calc.Operand2))
                        Else
                            CalculatedValue = Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calc.Operand1)) - Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calc.Operand2))
                        End If
                        If (calc.Operator2 = "+") Then
                            CalculatedValue = CalculatedValue + Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calc.Operand3))
                        ElseIf (calc.Operator2 = "-") Then
                            CalculatedValue = CalculatedValue - Convert.ToDecimal(_tblPaymentSrc.Rows(i)(calc.Operand3))
                        End If
                        ' Decimal arithmetic keeps the larger scale of its operands, so 100.50
                        ' minus 0.5 is written as '100.00'.
                        row.Item(calc.BankFieldName) = CalculatedValue.ToString
                    End If
                Next
                i += 1
            Next
        Catch ex As Exception
            ' Convert.ToDecimal fails on a non-numeric or empty source value, which stops the
            ' whole pass. The message then names the zero-based P row at which it stopped.
            Throw New MagicException(String.Format("Error applying Calculation Settings(ApplyCalculation) at Recod: {0} Error: {1}", i, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Apply string manipulation to mapped values
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyStringManipulation()
        ' The outer loop runs per manipulation and the inner loop per row, so several
        ' manipulations on one field apply in setting order. LEFT 5 then RIGHT 2 on 'ABCDEFG'
        ' gives 'ABCDE' and then 'DE'.
        Try
            Dim StrippedValue As String
            For Each strMan As StringManipulation In _DataModel.StringManipulations
                For Each row As DataRow In _PreviewTable.Rows
                    ' Unlike ApplyTranslation, this filter compares only with the literal 'P' or
                    ' 'I'. A row whose type still holds a different indicator is skipped for
                    ' payment and invoice fields.
                    If Array.IndexOf(_fieldsPaymentRecord, strMan.BankFieldName) <> -1 Then
                        'payment records
                        If row.Item("File Type-P") <> "P" Then
                            Continue For
                        End If
                    ElseIf Array.IndexOf(_fieldsInvoiceRecord, strMan.BankFieldName) <> -1 Then
                        'invoice records
                        If row.Item("Record Type-I") <> "I" Then
                            Continue For
                        End If
                    End If
                    StrippedValue = row.Item(strMan.BankFieldName)
                    ' Empty values are skipped, so no function can turn an empty field into text.
                    ' An unknown FunctionName writes the value back unchanged.
                    If StrippedValue <> String.Empty Then
                        Select Case strMan.FunctionName
                            Case "LEFT"
                                StrippedValue = Left(StrippedValue, strMan.NumberOfCharacters.Value)
                            Case "RIGHT"
                                StrippedValue = Right(StrippedValue, strMan.NumberOfCharacters.Value)
                            ' Mid is one-based: 'ABCDEFG' with start 3 and length 2 gives 'CD'.
                            Case "SUBSTRING"
                                StrippedValue = Mid(StrippedValue, strMan.StartingPosition.Value, strMan.NumberOfCharacters.Value)
                            ' REMOVE takes the Mid segment as text, and Replace drops every
                            ' occurrence of that text, not only the one at the given position.
                            ' 'ABXAB' with start 1 and length 2 removes both 'AB' and leaves 'X'.
                            Case "REMOVE"
                                StrippedValue = Replace(StrippedValue, Mid(StrippedValue, strMan.StartingPosition.Value, strMan.NumberOfCharacters.Value), "")
                            ' REMOVE LAST drops the last n characters: 'ABCDE' with n 2 gives
                            ' 'ABC'. A value no longer than n becomes empty.
                            Case "REMOVE LAST"
                                If StrippedValue.Length > strMan.NumberOfCharacters.Value Then
                                    StrippedValue = StrippedValue.Substring(0, StrippedValue.Length - strMan.NumberOfCharacters.Value)
                                Else
                                    StrippedValue = ""
                                End If
                        End Select
                        row.Item(strMan.BankFieldName) = StrippedValue
                    End If
                Next
            Next
        Catch ex As Exception
            ' Reading a nullable setting through .Value throws when its count or start was not
            ' set, and that failure also ends up here.
            Throw New Exception(String.Format("Error applying String Manipulation Settings(ApplyStringManipulation) : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Generate the header row
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateHeader()
        ' The header line is built only from the first preview row, where the header values are
        ' kept. The loop exits after that row, so an empty table yields just the line break.
        _Header = String.Empty
        For Each row As DataRow In _PreviewTable.Rows
            For Each hfield As String In _headerfields
                _Header = _Header & row(hfield).ToString
                ' A '|' follows each value unless nothing has been written yet. Leading empty
                ' header fields therefore add no separators: values '', 'A', 'B' give 'A|B'.
                _Header = _Header & IIf(_Header = String.Empty, "", "|")
            Next
            ' Exactly one trailing '|' is removed, which keeps empty trailing fields: values 'H'
            ' and '' give 'H|', still two fields.
            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            End If
            Exit For
        Next
        _Header = _Header & vbCrLf
    End Sub

    ''' <summary>
    ''' Mapped value of 'Value Date"
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyValueDate()
        Try
            For Each row As DataRow In _PreviewTable.Rows
                ' Only the first row, which carries the header, gets the value date. The bank
                ' field's DateFormat becomes a .NET pattern by lower-casing D and Y, so 'DDMMYYYY'
                ' turns into 'ddMMyyyy', and the text is formatted with enUSCulture.
                row("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
                Exit For
            Next
        Catch ex As Exception
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Format the Output fields as per fileformat specifications
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FormatOutput()
        Dim FieldValue As String = String.Empty
        Dim CurrentRecord As Integer = 0
        Dim CurrentAmount As Decimal = 0
        Dim dummydec As Decimal
        Dim lstPayeeName As New List(Of String)

        For Each row As DataRow In _PreviewTable.Rows
            dummydec = 0
            ' CurrentRecord is zero only on the first row, so header clean-up runs once, on the
            ' row that also holds the first payment.
            If CurrentRecord = 0 Then 'Process Fields in Header
                If row("Contact Person") <> "" Then
                    row("Contact Person") = row("Contact Person").ToString.ToUpper
                End If
                If row("Total Amount") <> "" Then
                    If Decimal.TryParse(row("Total Amount").ToString, dummydec) Then
                        row("Total Amount") = FormatAmount(Convert.ToDecimal(row("Total Amount").ToString))
                    End If
                End If
                ' Debit Type survives only as '', '0' or '1'. Any other value is blanked rather
                ' than reported.
                If row("Debit Type") <> "" AndAlso row("Debit Type").ToString <> "1" AndAlso row("Debit Type").ToString <> "0" Then
                    row("Debit Type") = ""
                End If
                ' Batch ID is cleared in the output, whatever was mapped.
                row("Batch ID") = ""
            End If

            If row("File Type-P").ToString = "P" Then 'Process Fields in Payment record
                If row("Transaction Amount") <> "" Then
                    If Decimal.TryParse(row("Transaction Amount").ToString, dummydec) Then
                        ' Signs and group separators are removed before formatting, so '-1,234.5'
                        ' becomes '1234.5' and then '1234.50'. VAT Amount-P, Discount Amount and
                        ' Invoice Amount-P below keep their sign.
                        row("Transaction Amount") = row("Transaction Amount").ToString.Replace("-", "").Replace(",", "")
                        row("Transaction Amount") = FormatAmount(Convert.ToDecimal(row("Transaction Amount").ToString))
                    End If
                End If
                If row("VAT Amount-P") <> "" Then
                    If Decimal.TryParse(row("VAT Amount-P").ToString, dummydec) Then
                        row("VAT Amount-P") = FormatAmount(Convert.ToDecimal(row("VAT Amount-P").ToString))
                    End If
                End If
                If row("Discount Amount") <> "" Then
                    If Decimal.TryParse(row("Discount Amount").ToString, dummydec) Then
                        row("Discount Amount") = FormatAmount(Convert.ToDecimal(row("Discount Amount").ToString))
                    End If
                End If
                If row("Invoice Amount-P") <> "" Then
                    If Decimal.TryParse(row("Invoice Amount-P").ToString, dummydec) Then
                        row("Invoice Amount-P") = FormatAmount(Convert.ToDecimal(row("Invoice Amount-P").ToString))
                    End If
                End If

                ' Type "A" picks the real type. "ZALVALIX" as both bank and branch name gives 3;
                ' as bank name only it gives 4. For other banks, an amount above 100000 gives 1
                ' and up to 100000 gives 2, so 100000.00 is 2 and 100000.01 is 1.
                If "A".Equals(row("Transaction Type(Payment Type)").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                    If "ZALVALIX".Equals(row("Beneficiary Bank Name").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        If "ZALVALIX".Equals(row("Beneficiary Branch Name").ToString, StringComparison.InvariantCultureIgnoreCase) Then
                            row("Transaction Type(Payment Type)") = "3"
                        Else
                            row("Transaction Type(Payment Type)") = "4"
                        End If
                    Else
                        'Other banks -> monetary amount transfer between different banks, by amount
                        If Decimal.TryParse(row("Transaction Amount").ToString, CurrentAmount) Then
                            If (CurrentAmount > 100000) Then
                                row("Transaction Type(Payment Type)") = "1"
                            Else
                                row("Transaction Type(Payment Type)") = "2"
                            End If
                        End If
                    End If
                End If
                ' Type 5 blanks the account, beneficiary name and mailing name and forces
                ' commission 'A'. Types 6 and 7 blank only the account. Every other type,
                ' including an unresolved 'A', blanks both payee names.
                Select Case row("Transaction Type(Payment Type)").ToString
                    Case "5"
                        row("Beneficiary A/C No.") = ""
                        row("Beneficiary Name") = ""
                        row("Mailing Name") = ""
                        row("Commission Charge To") = "A"
                    Case "6", "7"
                        row("Beneficiary A/C No.") = ""
                    Case Else
                        row("Payee Name-1") = ""
                        row("Payee Name-2") = ""
                End Select

                ' Notice By is compared as text, so '2' is not '02': any value other than 01 to
                ' 04, including empty, is reset to '01'. For 02 and 04, missing beneficiary fax
                ' parts are copied from the header row's Fax Area Code and Fax No.
                Select Case row("Notice By").ToString
                    Case "01", "03"
                    Case "02", "04"
                        If IsNothingOrEmptyString(row("Beneficiary Fax Area Code")) Then
                            row("Beneficiary Fax Area Code") = _PreviewTable.Rows(0)("Fax Area Code").ToString
                        End If
                        If IsNothingOrEmptyString(row("Beneficiary Fax No.")) Then
                            row("Beneficiary Fax No.") = _PreviewTable.Rows(0)("Fax No.").ToString
                        End If
                    Case Else
                        row("Notice By") = "01"
                End Select

                'If Payee Name-1 is longer than 80 characters, divide Payee Name-1
                If row("Payee Name-1").ToString.Length > 80 Then
                    ' Payee Name-2 is overwritten by the overflow, so whatever it held is replaced
                    ' whenever Name-1 is longer than 80 characters.
                    lstPayeeName = SplitPayeeName(row("Payee Name-1").ToString, 80)
                    row("Payee Name-1") = lstPayeeName(0)
                    row("Payee Name-2") = lstPayeeName(1)
                End If

                ' Mailing fields default from the beneficiary fields only after the type-based
                ' clearing above. For type 5, both Mailing Name and Beneficiary Name are therefore
                ' blank and Mailing Name stays blank.
                If row("Mailing Name") = "" Then
                    row("Mailing Name") = row("Beneficiary Name")
                End If
                If row("Mailing Address1") = "" Then
                    row("Mailing Address1") = row("Bene Address 1")
                End If
                If row("Mailing Address2") = "" Then
                    row("Mailing Address2") = row("Bene Address 2")
                End If
                If row("Mailing Address3") = "" Then
                    row("Mailing Address3") = row("Bene Address 3")
                End If

                ' The comparison uses the trimmed value, but only an empty value is rewritten. A
                ' value such as ' A ' keeps its spaces, and letters other than A or B are left as
                ' they are.
                Select Case row("Commission Charge To").ToString.Trim
                    Case "A", "B"  'A or B  will be put as is
                    Case "" ' If empty default will be A
                        row("Commission Charge To") = "A"
                    Case Else 'Other value than "Blank", "A" and "B", such as "C", may return error
                End Select

            ElseIf row("Record Type-I").ToString = "I" Then 'Process Fields in Invoice record
                ' As with Transaction Amount, Invoice Amount-I loses '-' and ',' before
                ' formatting, while VAT Amount-I keeps its sign.
                If row("Invoice Amount-I") <> "" Then
                    If Decimal.TryParse(row("Invoice Amount-I").ToString, dummydec) Then
                        row("Invoice Amount-I") = row("Invoice Amount-I").ToString.Replace("-", "").Replace(",", "")
                        row("Invoice Amount-I") = FormatAmount(Convert.ToDecimal(row("Invoice Amount-I").ToString))
                    End If
                End If
                If row("VAT Amount-I") <> "" Then
                    If Decimal.TryParse(row("VAT Amount-I").ToString, dummydec) Then
                        row("VAT Amount-I") = FormatAmount(Convert.ToDecimal(row("VAT Amount-I").ToString))
                    End If
                End If
            End If
            CurrentRecord += 1
        Next
    End Sub

    ''' <summary>
    ''' Whole words are packed from the start into the first part while the joined text stays within
    ''' StringLength. Packing stops at the first word that does not fit or is itself too long; that
    ''' word and every later one go into the second part, with no length limit. With length 10, 'AAA
    ''' BBBB CCCC DD' gives 'AAA BBBB' and 'CCCC DD'.
    ''' </summary>
    Private Function SplitPayeeName(ByVal VenName As String, ByVal StringLength As Integer) As List(Of String)
        Dim SplitSpaceField() As String
        Dim CurrentSub As Integer
        Dim lstValue As New List(Of String)
        lstValue.Add("")
        lstValue.Add("")
        SplitSpaceField = VenName.Split(" "c)

        For i As Integer = 0 To SplitSpaceField.Length - 1
            If SplitSpaceField(i).Length <= StringLength Then

                If lstValue(0) = String.Empty Then
                    lstValue(0) = SplitSpaceField(i)
                ElseIf (lstValue(0) & " " & SplitSpaceField(i)).Length <= StringLength Then
                    lstValue(0) = lstValue(0) & " " & SplitSpaceField(i)
                Else
                    CurrentSub = i
                    Exit For
                End If
            Else
                CurrentSub = i
                Exit For
            End If
        Next

        ' The second part starts at the first rejected word, so no word is dropped between the two
        ' halves.
        For i As Integer = CurrentSub To SplitSpaceField.Length - 1
            If lstValue(1) = String.Empty Then
                lstValue(1) = SplitSpaceField(i)
            Else
                lstValue(1) = lstValue(1) & " " & SplitSpaceField(i)
            End If
        Next

        Return lstValue
    End Function

    ''' <summary>
    ''' check mandatory fields in common template SourceDataModel
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ValidateMandatoryFields()
        ' Missing fields are recorded through AddValidationError rather than thrown, so every
        ' missing field in every row is reported in one pass. Only an unexpected exception stops
        ' the check.
        Dim intRecordNo As Integer = 0
        Try
            Dim blnIsPRecord As Boolean
            Dim blnIsIRecord As Boolean

            ' Header fields are read from row 0, so an empty preview table fails here with an
            ' index error that is wrapped below. Header errors are filed against record 0.
            For Each Hfield As String In New String() {"File Type-H", "Account No", "Value Date", "No. of Record", "Total Amount", "Customer ID"}
                If HelperModule.IsNothingOrEmptyString(_PreviewTable.Rows(0).Item(Hfield).ToString) Then
                    AddValidationError(Hfield, _PreviewTable.Columns(Hfield).Ordinal + 1, _
                                       String.Format(MsgReader.GetString("E09030160"), "Header", "", Hfield), 0, True)
                End If
            Next


            ' Record numbers in messages are one-based positions in _PreviewTable, counting the
            ' first row that holds both the header and the first payment.
            For Each row As DataRow In _PreviewTable.Rows
                IdentifyRecordType(row, blnIsPRecord, blnIsIRecord)

                ' A row with both payment and invoice content is checked only as a payment row,
                ' because the invoice branch is an ElseIf.
                If blnIsPRecord = True Then
                    For Each field As String In New String() {"File Type-P", "Seq. No.-P", "Transaction Type(Payment Type)", "Transaction Amount", "Notice By", _
                                                              "Bene Address 1", "Customer Reference 1", "VAT Amount-P", "Discount Amount", "Invoice Amount-P", _
                                                              "Commission Charge To"}
                        If HelperModule.IsNothingOrEmptyString(row.Item(field).ToString) Then
                            AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030160"), "Record", intRecordNo + 1, field), intRecordNo + 1, True)
                        End If
                    Next

                    ' Requirements depend on the type text as it stands. A type outside 1 to 7,
                    ' such as an unresolved 'A', adds none of these extra checks.
                    Select Case row.Item("Transaction Type(Payment Type)").ToString
                        Case "1", "2", "3", "4"  'Beneficiary Bank Branch IFSC Code and Beneficiary A/C No. mandatory
                            If HelperModule.IsNothingOrEmptyString(row.Item("Beneficiary Bank Branch IFSC Code").ToString) Then
                                AddValidationError("Beneficiary Bank Branch IFSC Code", _PreviewTable.Columns("Beneficiary Bank Branch IFSC Code").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09050010"), "Record", intRecordNo + 1, "Beneficiary Bank Branch IFSC Code", "'Transaction Type(Payment Type)' is '1', '2', '3' or '4'"), intRecordNo + 1, True)
                            End If
                            If HelperModule.IsNothingOrEmptyString(row.Item("Beneficiary A/C No.").ToString) Then
                                AddValidationError("Beneficiary A/C No.", _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09050010"), "Record", intRecordNo + 1, "Beneficiary A/C No.", "'Transaction Type(Payment Type)' is '1', '2', '3' or '4'"), intRecordNo + 1, True)
                            End If
                        Case "5", "6", "7"
                            If HelperModule.IsNothingOrEmptyString(row.Item("Payee Name-1").ToString) Then  '5, 6 or 7: [Payee Name-1] Mandatory
                                AddValidationError("Payee Name-1", _PreviewTable.Columns("Payee Name-1").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09050010"), "Record", intRecordNo + 1, "Payee Name-1", "'Transaction Type(Payment Type)' is '5', '6' or '7'"), intRecordNo + 1, True)
                            End If
                    End Select

                    ' Beneficiary Name and Mailing Name are required for every type except '5',
                    ' including types outside 1 to 7.
                    If HelperModule.IsNothingOrEmptyString(row.Item("Beneficiary Name").ToString) AndAlso row.Item("Transaction Type(Payment Type)") <> "5" Then
                        AddValidationError("Beneficiary Name", _PreviewTable.Columns("Beneficiary Name").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09050010"), "Record", intRecordNo + 1, "Beneficiary Name", "'Transaction Type(Payment Type)' is '1', '2', '3', '4', '6' or '7'"), intRecordNo + 1, True)


                    End If
                    If HelperModule.IsNothingOrEmptyString(row.Item("Mailing Name").ToString) AndAlso row.Item("Transaction Type(Payment Type)") <> "5" Then
                        AddValidationError("Mailing Name", _PreviewTable.Columns("Mailing Name").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09050010"), "Record", intRecordNo + 1, "Mailing Name", "'Transaction Type(Payment Type)' is '1', '2', '3', '4', '6' or '7'"), intRecordNo + 1, True)
                    End If

                    ' Fax parts are required for 02 and 04, and the e-mail address for 03 and 04,
                    ' so 04 needs all three.
                    Select Case row.Item("Notice By").ToString  '=02 or 04, Payment By Fax, "Beneficiary Fax Area Code" and "Beneficiary Fax No." Mandatory
                        Case "02", "04"
                            If HelperModule.IsNothingOrEmptyString(row.Item("Beneficiary Fax Area Code").ToString) Then
                                AddValidationError("Beneficiary Fax Area Code", _PreviewTable.Columns("Beneficiary Fax Area Code").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09030160"), "Record", intRecordNo + 1, "Beneficiary Fax Area Code"), intRecordNo + 1, True)
                            End If
                            If HelperModule.IsNothingOrEmptyString(row.Item("Beneficiary Fax No.").ToString) Then
                                AddValidationError("Beneficiary Fax No.", _PreviewTable.Columns("Beneficiary Fax No.").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09030160"), "Record", intRecordNo + 1, "Beneficiary Fax No."), intRecordNo + 1, True)
                            End If
                    End Select
                    '------------------------------------------------------------------------------------------------
                    ' Notice By = 3/4, e-mail ,mandatory
                    Select Case row.Item("Notice By").ToString
                        Case "03", "04"
                            If HelperModule.IsNothingOrEmptyString(row.Item("Beneficiary E-mail Address").ToString) Then
                                AddValidationError("Beneficiary E-mail Address", _PreviewTable.Columns("Beneficiary E-mail Address").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09050010"), "Record", intRecordNo + 1, "Beneficiary E-mail Address", "the P-record Field: 'Notice By' is '03' or '04'"), intRecordNo + 1, True)
                            End If
                    End Select
                ElseIf blnIsIRecord = True Then
                    ' Invoice Description and Reserve-I are the only invoice fields not required.
                    For Each field As String In New String() {"Record Type-I", "Seq. No.-I", "Invoice No.", "Invoice Date", "Invoice Amount-I", "VAT Amount-I", "Payment ID"}
                        If HelperModule.IsNothingOrEmptyString(row.Item(field).ToString) Then
                            AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030160"), "Record", intRecordNo + 1, field), intRecordNo + 1, True)
                        End If
                    Next
                End If
                intRecordNo += 1
            Next

        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Validate records
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Validate()
        ' Validation is additive: each failed rule records an error and checking continues. One
        ' row can therefore report several errors for a single field, such as an Account No that
        ' has the wrong length and also lacks the INR suffix.
        Dim recid As Integer = 0
        Dim inputAmt As Decimal = 0
        Dim FieldName As String = String.Empty
        Dim regexNotAlphaNumeric As New System.Text.RegularExpressions.Regex("[^0-9A-Za-z]", System.Text.RegularExpressions.RegexOptions.Compiled)
        Dim regexNotNumeric As New System.Text.RegularExpressions.Regex("[^0-9]", System.Text.RegularExpressions.RegexOptions.Compiled)
        Dim regexIsEmail As New System.Text.RegularExpressions.Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", System.Text.RegularExpressions.RegexOptions.Compiled)
        Dim CurrentPayeeRecord As DateTime
        Dim blnIsPRecord As Boolean
        Dim blnIsIRecord As Boolean

        Try
            For Each row As DataRow In _PreviewTable.Rows   'handle all validations for H,P & I records
                ' Every mapped bank field is normalised to '' first, so the '<>' comparisons below
                ' never meet a null. This rewrites the preview table itself.
                For Each key As String In TblBankFields.Keys  'clean missing columns
                    If HelperModule.IsNothingOrEmptyString(row.Item(key)) Then  'cleaning
                        row.Item(key) = ""
                    End If
                    If row.Item(key) Is DBNull.Value Then
                        row.Item(key) = ""
                    End If
                Next

                IdentifyRecordType(row, blnIsPRecord, blnIsIRecord)

                ' Xor is False when a row has both payment and invoice content, or neither, as
                ' with a row carrying only header values. Such a row is reported once and its
                ' other checks are skipped.
                If (blnIsPRecord Xor blnIsIRecord) = False Then 'exactly one of P or I record must be present with related data value
                    AddValidationError("", 1, _
                                      String.Format(MsgReader.GetString("E09030221"), (recid + 1)), recid + 1, True)
                    Continue For
                End If

                ' recid 0 is the first preview row, which must hold both the header values and the
                ' first payment.
                If recid = 0 Then  'Header Validations
                    If (row("File Type-H") & "").ToString.ToUpper <> "H" Then
                        AddValidationError("File Type-H", _PreviewTable.Columns("File Type-H").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030050"), "Record", recid + 1, "File Type-H", "'H'"), 0, True)
                    End If

                    If row.Item("Account No") <> "" Then
                        ' Account No must be exactly 19 characters, letters and digits only, and
                        ' must end in upper-case 'INR'. Each rule that fails adds its own error.
                        If row.Item("Account No").ToString.Length <> 19 Then
                            AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1,
                                              String.Format(MsgReader.GetString("E09050040"), "Header", "", "Account No", 19), 0, True)
                        End If
                        If (regexNotAlphaNumeric.IsMatch(row("Account No").ToString)) Then
                            AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09060020"), "Header", "", "Account No"), 0, True)
                        End If

                        If Not row("Account No").ToString.EndsWith("INR") Then
                            AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1,
                                              String.Format(MsgReader.GetString("E09060011"), "Header", "", "Account No"), 0, True)
                        End If

                    End If
                    If row.Item("Value Date") <> "" Then
                        If IsDateDataType(row.Item("Value Date").ToString, TblBankFields("Value Date").DateFormat, True) Then
                            ' The text is parsed back with the bank field's DateFormat after YY
                            ' and DD are lower-cased. The date must then fall between today and
                            ' fourteen days ahead, both ends inclusive: today plus 14 passes,
                            ' today plus 15 fails.
                            CurrentPayeeRecord = DateTime.ParseExact(row.Item("Value Date").ToString, TblBankFields("Value Date").DateFormat.Replace("YY", "yy").Replace("DD", "dd"), Nothing)
                            If (CurrentPayeeRecord >= DateTime.Today AndAlso CurrentPayeeRecord <= DateTime.Today.AddDays(14)) Then
                            Else
                                '"E09030071": "Invalid present date for '{2}' in {0} level {1} !",
                                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1,
                                                    String.Format(MsgReader.GetString("E09030071"), "Header", "", "Value Date"), 0, True)
                            End If
                        Else
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1,
                                               String.Format(MsgReader.GetString("E09040020"), "Header", "", "Value Date"), 0, True)
                        End If
                    End If
                    If row.Item("Fax Area Code") <> "" Then
                        If (regexNotNumeric.IsMatch(row("Fax Area Code").ToString)) Then
                            AddValidationError("Fax Area Code", _PreviewTable.Columns("Fax Area Code").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Header", "", "Fax Area Code"), 0, True)
                        End If
                    End If
                    If row.Item("Fax No.") <> "" Then
                        If (regexNotNumeric.IsMatch(row("Fax No.").ToString)) Then
                            AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Header", "", "Fax No."), 0, True)
                        End If
                    End If
                    If row.Item("E-mail Address") <> "" Then
                        ' The e-mail pattern is not anchored, so a value passes when any part of
                        ' it has the shape of an address.
                        If Not (regexIsEmail.IsMatch(row("E-mail Address").ToString)) Then
                            AddValidationError("E-mail Address", _PreviewTable.Columns("E-mail Address").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030022"), "Header", "", "E-mail Address"), 0, True)
                        End If
                    End If
                    If row.Item("Contact Person") <> "" Then
                        ' Spaces are removed before the test, so 'AB CD' passes while 'A.B' fails.
                        If (regexNotAlphaNumeric.IsMatch((row("Contact Person").ToString).Replace(" ", ""))) Then
                            AddValidationError("Contact Person", _PreviewTable.Columns("Contact Person").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09060020"), "Header", "", "Contact Person"), 0, True)
                        End If
                    End If
                    If row.Item("Customer ID") <> "" Then
                        If (regexNotNumeric.IsMatch(row("Customer ID").ToString)) Then
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), 0, True)
                        End If
                    End If
                    ' The first row must carry payment content as well as the header.
                    If blnIsPRecord = False Then
                        AddValidationError("File Type-P", _PreviewTable.Columns("File Type-P").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030050"), "Record", recid + 1, "File Type-P", "'P'"), recid + 1, True)
                    End If
                End If

                If blnIsPRecord = True Then    'Payment Record Validations
                    ' Case is ignored here, so 'p' passes validation. ForkPaymentRecords,
                    ' FormatOutput and GenerateFile, however, match only upper-case 'P'.
                    If (row("File Type-P").ToString <> "" AndAlso row("File Type-P").ToString.ToUpper <> "P") Then
                        AddValidationError("File Type-P", _PreviewTable.Columns("File Type-P").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030050"), "Record", recid + 1, "File Type-P", "'P'"), recid + 1, True)
                    End If

                    If row.Item("Transaction Amount") <> "" Then
                        ' Decimal places are counted from the parsed value's text, which keeps
                        ' trailing zeros. '12.30' has two and passes; '12.345' has three and is
                        ' reported.
                        If Not Decimal.TryParse(row.Item("Transaction Amount").ToString, inputAmt) Then
                            AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "Transaction Amount"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", recid + 1, "Transaction Amount"), recid + 1, True)
                        End If
                    End If
                    If row.Item("VAT Amount-P") <> "" Then
                        If Not Decimal.TryParse(row.Item("VAT Amount-P").ToString, inputAmt) Then
                            AddValidationError("VAT Amount-P", _PreviewTable.Columns("VAT Amount-P").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "VAT Amount-P"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("VAT Amount-P", _PreviewTable.Columns("VAT Amount-P").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", recid + 1, "VAT Amount-P"), recid + 1, True)
                        End If
                    End If
                    If row.Item("Discount Amount") <> "" Then
                        If Not Decimal.TryParse(row.Item("Discount Amount").ToString, inputAmt) Then
                            AddValidationError("Discount Amount", _PreviewTable.Columns("Discount Amount").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "Discount Amount"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("Discount Amount", _PreviewTable.Columns("Discount Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", recid + 1, "Discount Amount"), recid + 1, True)
                        End If
                    End If
                    If row.Item("Invoice Amount-P") <> "" Then
                        If Not Decimal.TryParse(row.Item("Invoice Amount-P").ToString, inputAmt) Then
                            AddValidationError("Invoice Amount-P", _PreviewTable.Columns("Invoice Amount-P").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "Invoice Amount-P"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("Invoice Amount-P", _PreviewTable.Columns("Invoice Amount-P").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", recid + 1, "Invoice Amount-P"), recid + 1, True)
                        End If
                    End If
                    If row.Item("Transaction Type(Payment Type)") <> "" Then
                        ' Only the text '1' to '7' is accepted, so an 'A' type that has not been
                        ' resolved to a number is reported here.
                        Select Case row.Item("Transaction Type(Payment Type)")
                            Case "1", "2", "3", "4", "5", "6", "7" 'only these input by the user will be supported
                            Case Else
                                AddValidationError("Transaction Type(Payment Type)", _PreviewTable.Columns("Transaction Type(Payment Type)").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09030100"), "Record", recid + 1, "Transaction Type(Payment Type)"), recid + 1, True)
                        End Select
                    End If
                    '------------------------------------------------------------------------------------------------
                    ' Transaction Type(Payment Type) is 3 or 4, Beneficiary Bank Branch IFSC Code must start with "BOTM"
                    If (row.Item("Transaction Type(Payment Type)") <> "") Then
                        ' An empty IFSC code is also reported by this check for types 3 and 4, in
                        ' addition to the mandatory-field error.
                        If (row.Item("Transaction Type(Payment Type)") = "3") Or (row.Item("Transaction Type(Payment Type)") = "4") Then
                            If row.Item("Beneficiary Bank Branch IFSC Code") = "" OrElse Not row.Item("Beneficiary Bank Branch IFSC Code").ToString.StartsWith("BOTM") Then
                                AddValidationError("Beneficiary Bank Branch IFSC Code", _PreviewTable.Columns("Beneficiary Bank Branch IFSC Code").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09050061"), "Record", recid + 1, "Beneficiary Bank Branch IFSC Code", "Transaction Type(Payment Type) is '3' or '4'"), recid + 1, True)
                            End If
                        End If
                    End If
                    If (row.Item("Beneficiary A/C No.") <> "") Then
                        If (regexNotAlphaNumeric.IsMatch(row("Beneficiary A/C No.").ToString)) Then
                            AddValidationError("Beneficiary A/C No.", _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09060020"), "Record", recid + 1, "Beneficiary A/C No."), recid + 1, True)
                        End If
                    End If
                    ' Empty values pass these digit checks, because the pattern only matches when
                    ' a non-digit character is present.
                    If (regexNotNumeric.IsMatch(row("Beneficiary Fax Area Code").ToString)) Then
                        AddValidationError("Beneficiary Fax Area Code", _PreviewTable.Columns("Beneficiary Fax Area Code").Ordinal + 1, _
                                          String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "Beneficiary Fax Area Code"), recid + 1, True)
                    End If
                    If (regexNotNumeric.IsMatch(row("Beneficiary Fax No.").ToString)) Then
                        AddValidationError("Beneficiary Fax No.", _PreviewTable.Columns("Beneficiary Fax No.").Ordinal + 1, _
                                          String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "Beneficiary Fax No."), recid + 1, True)
                    End If
                    ' Splitting on commas allows at most two entries: two comma-separated
                    ' addresses pass, and three are reported.
                    If row.Item("Beneficiary E-mail Address") <> "" AndAlso row("Beneficiary E-mail Address").ToString.Split(","c).Length > 2 Then
                        AddValidationError("Beneficiary E-mail Address", _PreviewTable.Columns("Beneficiary E-mail Address").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030021"), "Record", recid + 1, "Beneficiary E-mail Address"), recid + 1, True)
                    End If
                    If row.Item("Beneficiary E-mail Address") <> "" Then
                        If Not (regexIsEmail.IsMatch(row("Beneficiary E-mail Address").ToString)) Then
                            AddValidationError("Beneficiary E-mail Address", _PreviewTable.Columns("Beneficiary E-mail Address").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030022"), "Record", recid + 1, "Beneficiary E-mail Address"), recid + 1, True)
                        End If
                    End If
                    If row.Item("Commission Charge To") <> "" Then
                        Select Case row.Item("Commission Charge To")
                            Case "A", "B"
                            Case Else
                                AddValidationError("Commission Charge To", _PreviewTable.Columns("Commission Charge To").Ordinal + 1, _
                                                   String.Format(MsgReader.GetString("E09030100"), "Record", recid + 1, "Commission Charge To"), recid + 1, True)
                        End Select
                    End If
                    '-------------------------------------------------------------------------------
                ElseIf blnIsIRecord = True Then 'Invoice Record Validations
                    If (row("Record Type-I").ToString <> "" AndAlso row("Record Type-I").ToString.ToUpper <> "I") Then
                        AddValidationError("Record Type-I", _PreviewTable.Columns("Record Type-I").Ordinal + 1, _
                                           String.Format(MsgReader.GetString("E09030050"), "Record", recid + 1, "Record Type-I", "'I'"), recid + 1, True)
                    End If
                    If row.Item("Invoice No.") <> "" Then
                        If (regexNotAlphaNumeric.IsMatch(row("Invoice No.").ToString)) Then

                            AddValidationError("Invoice No.", _PreviewTable.Columns("Invoice No.").Ordinal + 1, _
                                              String.Format(MsgReader.GetString("E09060020"), "Record", recid + 1, "Invoice No."), recid + 1, True)
                        End If
                    End If
                    If (row.Item("Invoice Date") <> "") Then
                        ' The date passes if it matches either the bank field's DateFormat or the
                        ' fixed pattern 'yMMdd'. CurrentPayeeRecord serves here only as the parse
                        ' target.
                        If (IsDateDataType(row.Item("Invoice Date").ToString, TblBankFields("Invoice Date").DateFormat, True) = False AndAlso (Not (IsDateDataType(row.Item("Invoice Date").ToString, "", "yMMdd", CurrentPayeeRecord, True)))) Then
                            AddValidationError("Invoice Date", _PreviewTable.Columns("Invoice Date").Ordinal + 1,
                                               String.Format(MsgReader.GetString("E09040020"), "Record", (recid + 1), "Invoice Date"), recid + 1, True)
                        End If
                    End If
                    If row.Item("Invoice Amount-I") <> "" Then
                        If Not Decimal.TryParse(row.Item("Invoice Amount-I"), inputAmt) Then
                            AddValidationError("Invoice Amount-I", _PreviewTable.Columns("Invoice Amount-I").Ordinal + 1,
                                               String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "Invoice Amount-I"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("Invoice Amount-I", _PreviewTable.Columns("Invoice Amount-I").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", recid + 1, "Invoice Amount-I"), recid + 1, True)
                        End If
                    End If
                    If row.Item("VAT Amount-I") <> "" Then
                        If Not Decimal.TryParse(row.Item("VAT Amount-I"), inputAmt) Then
                            AddValidationError("VAT Amount-I", _PreviewTable.Columns("VAT Amount-I").Ordinal + 1,
                                               String.Format(MsgReader.GetString("E09030020"), "Record", recid + 1, "VAT Amount-I"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("VAT Amount-I", _PreviewTable.Columns("VAT Amount-I").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Record", recid + 1, "VAT Amount-I"), recid + 1, True)
                        End If
                    End If
                End If
                'common checks
                '------------------------------------------------------------------------------------
                For Each field As String In New String() {"E-mail Address", "Reserve-H"}
                    ' Pipes are rejected because output fields are joined with '|'. These two
                    ' header fields are checked on every row, but are always reported at header
                    ' level with record 0.
                    If Not HelperModule.IsNothingOrEmptyString(row.Item(field)) Then
                        If (row.Item(field).ToString.Contains("|")) Then
                            AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1,
                            String.Format(MsgReader.GetString("E09020100"), "Header", 0, field), 0, True)
                        End If
                    End If
                Next

                ' The lower-case 'address' in one of these names still finds the column, because
                ' DataRow lookup by name falls back to a case-insensitive match.
                For Each field As String In New String() {"Beneficiary Bank Branch IFSC Code", "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary Name", _
                                                          "Remark", "Payee Name-1", "Payee Name-2", _
                                                          "Beneficiary E-mail address", "Bene Address 1", "Bene Address 2", "Bene Address 3", "Customer Reference 1", _
                                                          "Customer Reference 2", "Mailing Name", "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P"}
                    If Not HelperModule.IsNothingOrEmptyString(row.Item(field)) Then
                        If (row.Item(field).ToString.Contains("|")) Then
                            AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, _
                            String.Format(MsgReader.GetString("E09020100"), "Record", recid + 1, field), recid + 1, True)
                        End If
                    End If
                Next

                For Each field As String In New String() {"Invoice No.", "Invoice Description", "Reserve-I"}
                    If Not HelperModule.IsNothingOrEmptyString(row.Item(field)) Then
                        If (row.Item(field).ToString.Contains("|")) Then
                            AddValidationError(field, _PreviewTable.Columns(field).Ordinal + 1, _
                            String.Format(MsgReader.GetString("E09020100"), "Record", recid + 1, field), recid + 1, True)
                        End If
                    End If
                Next

                For Each key As String In TblBankFields.Keys
                    ' The non-ASCII check covers every mapped field of every row, and labels the
                    ' message Header or Record from the field's Header flag.
                    If ContainsNonASCIIChar(row.Item(key)) Then
                        AddValidationError(key, _PreviewTable.Columns(key).Ordinal + 1,
                        String.Format(MsgReader.GetString("E09020100"), IIf(TblBankFields(key).Header, "Header", "Record"), recid + 1, key), recid + 1, False)
                    End If
                Next
                '------------------------------------------------------------------------------------------------------
                If recid = 0 Then
                    ' Total Amount is checked last, and only on the first row.
                    If row.Item("Total Amount") <> "" Then
                        If Not Decimal.TryParse(row.Item("Total Amount"), inputAmt) Then
                            AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09030020"), "Header", recid + 1, "Total Amount"), recid + 1, True)
                        ElseIf inputAmt.ToString.IndexOf(".") > 0 AndAlso inputAmt.ToString.Substring(inputAmt.ToString.IndexOf(".") + 1).Length > 2 Then
                            AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, _
                                               String.Format(MsgReader.GetString("E09050070"), "Header", recid + 1, "Total Amount"), recid + 1, True)
                        End If
                    End If
                End If
                recid += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Records: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Generate the output format
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateOutputFormat()
        'manipulate the amounts
        If _PreviewTable.Rows.Count = 0 Then Exit Sub

        Dim recordCount As Integer = 0
        Dim curAmt As Decimal
        For Each row As DataRow In _PreviewTable.Rows
            recordCount += 1
            If row("File Type-P").ToString = "P" AndAlso row("Transaction Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Transaction Amount"))
            ElseIf row("File Type-P").ToString = "P" AndAlso Not Decimal.TryParse(row("Transaction Amount").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Transaction Amount"))
            End If
            If row("File Type-P").ToString = "P" AndAlso row("Discount Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Discount Amount"))
            ElseIf row("File Type-P").ToString = "P" AndAlso Not Decimal.TryParse(row("Discount Amount").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Discount Amount"))
            End If

            If row("Record Type-I").ToString = "I" AndAlso row("Invoice Amount-I") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Invoice Amount-I"))
            ElseIf row("Record Type-I").ToString = "I" AndAlso Not Decimal.TryParse(row("Invoice Amount-I").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Invoice Amount-I"))
            End If
            If row("Record Type-I").ToString = "I" AndAlso row("VAT Amount-I") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "VAT Amount-I"))
            ElseIf row("Record Type-I").ToString = "I" AndAlso Not Decimal.TryParse(row("VAT Amount-I").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "VAT Amount-I"))
            End If

            ' With IsAmountInCents the value is divided by 100, so 12345 becomes 123.45.
            ' Transaction Amount and Invoice Amount-I also drop their sign, while Discount Amount
            ' and VAT Amount-I keep it: -500 cents of discount becomes -5.
            If Not IsNothingOrEmptyString(row("Transaction Amount")) Then
                If Decimal.TryParse(row("Transaction Amount"), curAmt) Then
                    If _DataModel.IsAmountInCents Then
                        row("Transaction Amount") = (Math.Abs(curAmt) / 100).ToString
                    Else
                        row("Transaction Amount") = Math.Abs(curAmt).ToString
                    End If
                End If
            End If
            If Not IsNothingOrEmptyString(row("Discount Amount")) Then
                If Decimal.TryParse(row("Discount Amount"), curAmt) Then
                    If _DataModel.IsAmountInCents Then
                        row("Discount Amount") = (curAmt / 100).ToString  '23-12-2012
                    Else
                        row("Discount Amount") = (curAmt).ToString
                    End If
                End If
            End If
            If Not IsNothingOrEmptyString(row("Invoice Amount-I")) Then
                If Decimal.TryParse(row("Invoice Amount-I"), curAmt) Then
                    If _DataModel.IsAmountInCents Then
                        row("Invoice Amount-I") = (Math.Abs(curAmt) / 100).ToString 'converted to dollars
                    Else
                        row("Invoice Amount-I") = Math.Abs(curAmt).ToString
                    End If
                End If
            End If
            If Not IsNothingOrEmptyString(row("VAT Amount-I")) Then
                If Decimal.TryParse(row("VAT Amount-I"), curAmt) Then
                    If _DataModel.IsAmountInCents Then
                        row("VAT Amount-I") = (curAmt / 100).ToString '23-12-2012
                    Else
                        row("VAT Amount-I") = (curAmt).ToString
                    End If
                End If
            End If
        Next

        'Join the Header, P, and  I records of every transaction
        Dim dshelper As New DataSetHelper
        Dim ds As New DataSet("PreviewDataSet")
        ' Header values are saved from row 0 before the split, because JoinPaymentRecords rebuilds
        ' the preview from payment and invoice tables that have no header columns.
        Dim headervals As New List(Of String)
        If _PreviewTable.Rows.Count > 0 Then
            For Each key As String In _headerfields
                headervals.Add(_PreviewTable.Rows(0).Item(key).ToString)
            Next
        End If
        Try

            ' From here the preview table is taken apart. Every later step works on _tblPayment
            ' and _tblInvoice until JoinPaymentRecords writes them back.
            ForkPaymentRecords()

            ds.Tables.Add(_tblInvoice.Copy)
            dshelper.ds = ds
            ' The helper is asked for one row per ID with VAT Amount-I and Invoice Amount-I
            ' summed, so that each payment can receive its own invoice totals.
            Dim _tblInvoiceGroupBy As DataTable = dshelper.SelectGroupByInto2("output", ds.Tables(0), "ID, sum{VAT Amount-I}=VAT Amount-I, SUM{Invoice Amount-I}=Invoice Amount-I", "", "ID", False, "", Nothing)
            Dim DS1 As New DataSet
            DS1.Tables.Add(_tblPayment.Copy)
            DS1.Tables.Add(_tblInvoiceGroupBy.Copy)
            ' The relation again creates a unique constraint on the payment ID. The copied payment
            ' table carries that constraint along, which is why it is removed later.
            Dim PayInvGrp As New DataRelation("PaymentGrpInvoice", DS1.Tables(0).Columns("ID"), DS1.Tables(1).Columns("ID"))
            DS1.Relations.Add(PayInvGrp)
            For Each row As DataRow In DS1.Tables(0).Rows
                Dim childrows() As DataRow
                childrows = row.GetChildRows("PaymentGrpInvoice")

                ' Payments that have invoices get VAT Amount-P and Invoice Amount-P replaced by
                ' the invoice totals: invoices of 100.00 and 50.50 give 150.50. Payments without
                ' invoices keep their mapped values.
                If (childrows.Length > 0) Then
                    row("VAT Amount-P") = childrows(0)("VAT Amount-I")
                    row("Invoice Amount-P") = childrows(0)("Invoice Amount-I")
                End If
            Next
            _tblPayment = DS1.Tables(0).Copy
            ' The relation and the foreign key constraint it created share the name
            ' PaymentGrpInvoice, so both are removed by that name.
            DS1.Tables(1).ParentRelations.Remove("PaymentGrpInvoice")
            DS1.Tables(1).Constraints.Remove("PaymentGrpInvoice")
            DS1.AcceptChanges()
            DS1.Dispose()
            ' A column cannot be removed while a constraint refers to it, so the constraint goes
            ' first. ID is then recreated empty, as text, and refilled below.
            _tblPayment.Constraints.RemoveAt(0)  'delete the unique constraint
            _tblPayment.Columns.Remove("ID")
            _tblPayment.Columns.Add("ID", GetType(String))

            ds = New DataSet("PreviewDataSet")
            ds.Tables.Add(_tblPayment.Copy)
            For Each row As DataRow In _tblPayment.Rows
                row("ID") = "1"
            Next
            dshelper.ds = ds
            ' The helper is asked to count rows and sum Transaction Amount grouped by ID. Its
            ' first result row supplies the header's record count and total.
            Dim TotalPayment As DataTable = dshelper.SelectGroupByInto2("output", ds.Tables(0), "count{ID}=totalprecords, sum{Transaction Amount}=Transaction Amount", "", "ID", False, "", Nothing)
            Dim recordid As Integer = 1
            ' IDs are renumbered 1 to n in table order. Payment order is unchanged, so these match
            ' the 1 to n IDs that ForkPaymentRecords gave the invoices.
            For Each row As DataRow In _tblPayment.Rows
                row("ID") = recordid.ToString
                recordid += 1
            Next
            Dim totalAmt As Decimal = 0
            ' headervals(3) and headervals(4) are No. of Record and Total Amount by their position
            ' in _headerfields. Three payments of 100, 50.5 and 25 give '3' and '175.50'.
            If headervals.Count > 4 AndAlso TotalPayment.Rows.Count > 0 Then
                headervals(3) = TotalPayment.Rows(0).Item("TOTALPRECORDS").ToString
                If Decimal.TryParse(TotalPayment.Rows(0).Item("Transaction Amount").ToString, totalAmt) Then
                    headervals(4) = FormatAmount(totalAmt.ToString)
                End If
            End If
            ds.Dispose()

            recordid = 1
            For Each row As DataRow In _tblPayment.Rows
                ' '0000#' pads to five digits: 1 becomes '00001' and 123 becomes '00123'.
                ' JoinPaymentRecords builds each invoice's Payment ID from this value.
                row("Seq. No.-P") = recordid.ToString("0000#")
                recordid += 1
            Next

            JoinPaymentRecords()

            ' The saved header values go back onto the new first row, which after the rejoin is
            ' the first payment.
            If _PreviewTable.Rows.Count > 0 Then
                recordid = 0
                For Each hkey As String In _headerfields
                    _PreviewTable.Rows(0).Item(hkey) = headervals(recordid)
                    recordid += 1
                Next
            End If

            ' FormatOutput runs last, so its formatting and defaults apply to the rebuilt rows and
            ' the restored header, including the recomputed Total Amount.
            FormatOutput()
        Catch ex1 As ArgumentException
            Throw New MagicException("Record Type is not recognizable ! Make sure the File Type-P and Record Type-I are Mapped to the correct ('P'/'I') values. If the field values is anything other than the default value, it must be translated.")
        Catch ex As Exception
            Throw New MagicException("Error while generating output records: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same restructuring as GenerateOutputFormat without the cents conversion. Only
    ''' Transaction Amount and Invoice Amount-I lose their sign; Discount Amount and VAT Amount-I
    ''' keep their mapped text.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()
        'manipulate the amounts
        If _PreviewTable.Rows.Count = 0 Then Exit Sub

        Dim recordCount As Integer = 0
        Dim curAmt As Decimal
        For Each row As DataRow In _PreviewTable.Rows
            recordCount += 1
            If row("File Type-P").ToString = "P" AndAlso row("Transaction Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Transaction Amount"))
            ElseIf row("File Type-P").ToString = "P" AndAlso Not Decimal.TryParse(row("Transaction Amount").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Transaction Amount"))
            End If
            If row("File Type-P").ToString = "P" AndAlso row("Discount Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Discount Amount"))
            ElseIf row("File Type-P").ToString = "P" AndAlso Not Decimal.TryParse(row("Discount Amount").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Discount Amount"))
            End If

            If row("Record Type-I").ToString = "I" AndAlso row("Invoice Amount-I") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "Invoice Amount-I"))
            ElseIf row("Record Type-I").ToString = "I" AndAlso Not Decimal.TryParse(row("Invoice Amount-I").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "Invoice Amount-I"))
            End If
            If row("Record Type-I").ToString = "I" AndAlso row("VAT Amount-I") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", recordCount, "VAT Amount-I"))
            ElseIf row("Record Type-I").ToString = "I" AndAlso Not Decimal.TryParse(row("VAT Amount-I").ToString, Nothing) Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", recordCount, "VAT Amount-I"))
            End If

            If Not IsNothingOrEmptyString(row("Transaction Amount")) Then
                If Decimal.TryParse(row("Transaction Amount"), curAmt) Then
                    row("Transaction Amount") = Math.Abs(curAmt).ToString
                End If
            End If
            If Not IsNothingOrEmptyString(row("Invoice Amount-I")) Then
                If Decimal.TryParse(row("Invoice Amount-I"), curAmt) Then
                    row("Invoice Amount-I") = Math.Abs(curAmt).ToString
                End If
            End If

        Next

        'Join the Header, P, and  I records of every transaction
        Dim dshelper As New DataSetHelper
        Dim ds As New DataSet("PreviewDataSet")
        Dim headervals As New List(Of String)
        If _PreviewTable.Rows.Count > 0 Then
            For Each key As String In _headerfields
                headervals.Add(_PreviewTable.Rows(0).Item(key).ToString)
            Next
        End If
        Try

            ' From this point the steps match GenerateOutputFormat: fork, sum invoices into
            ' payments, recount and total, renumber, rejoin, restore the header and format.
            ForkPaymentRecords()

            ds.Tables.Add(_tblInvoice.Copy)
            dshelper.ds = ds
            Dim _tblInvoiceGroupBy As DataTable = dshelper.SelectGroupByInto2("output", ds.Tables(0), "ID, sum{VAT Amount-I}=VAT Amount-I, SUM{Invoice Amount-I}=Invoice Amount-I", "", "ID", False, "", Nothing)
            Dim DS1 As New DataSet
            DS1.Tables.Add(_tblPayment.Copy)
            DS1.Tables.Add(_tblInvoiceGroupBy.Copy)
            Dim PayInvGrp As New DataRelation("PaymentGrpInvoice", DS1.Tables(0).Columns("ID"), DS1.Tables(1).Columns("ID"))
            DS1.Relations.Add(PayInvGrp)
            For Each row As DataRow In DS1.Tables(0).Rows
                Dim childrows() As DataRow
                childrows = row.GetChildRows("PaymentGrpInvoice")

                If (childrows.Length > 0) Then
                    row("VAT Amount-P") = childrows(0)("VAT Amount-I")
                    row("Invoice Amount-P") = childrows(0)("Invoice Amount-I")
                End If
            Next
            _tblPayment = DS1.Tables(0).Copy
            DS1.Tables(1).ParentRelations.Remove("PaymentGrpInvoice")
            DS1.Tables(1).Constraints.Remove("PaymentGrpInvoice")
            DS1.AcceptChanges()
            DS1.Dispose()
            _tblPayment.Constraints.RemoveAt(0)  'delete the unique constraint
            _tblPayment.Columns.Remove("ID")
            _tblPayment.Columns.Add("ID", GetType(String))

            ds = New DataSet("PreviewDataSet")
            ds.Tables.Add(_tblPayment.Copy)
            For Each row As DataRow In _tblPayment.Rows
                row("ID") = "1"
            Next
            dshelper.ds = ds
            Dim TotalPayment As DataTable = dshelper.SelectGroupByInto2("output", ds.Tables(0), "count{ID}=totalprecords, sum{Transaction Amount}=Transaction Amount", "", "ID", False, "", Nothing)
            Dim recordid As Integer = 1
            For Each row As DataRow In _tblPayment.Rows
                row("ID") = recordid.ToString
                recordid += 1
            Next
            Dim totalAmt As Decimal = 0
            If headervals.Count > 4 AndAlso TotalPayment.Rows.Count > 0 Then
                headervals(3) = TotalPayment.Rows(0).Item("TOTALPRECORDS").ToString
                If Decimal.TryParse(TotalPayment.Rows(0).Item("Transaction Amount").ToString, totalAmt) Then
                    headervals(4) = FormatAmount(totalAmt.ToString)
                End If
            End If
            ds.Dispose()

            recordid = 1
            For Each row As DataRow In _tblPayment.Rows
                row("Seq. No.-P") = recordid.ToString("0000#")
                recordid += 1
            Next

            JoinPaymentRecords()

            If _PreviewTable.Rows.Count > 0 Then
                recordid = 0
                For Each hkey As String In _headerfields
                    _PreviewTable.Rows(0).Item(hkey) = headervals(recordid)
                    recordid += 1
                Next
            End If

            FormatOutput()
        Catch ex1 As ArgumentException
            Throw New MagicException("Record Type is not recognizable ! Make sure the File Type-P and Record Type-I are Mapped/Translated to the correct ('P'/'I') values.")
        Catch ex As Exception
            Throw New MagicException("Error while generating output records: " & ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Always throws, so this format rejects data consolidation whatever grouping arguments are
    ''' passed.
    ''' </summary>
    Public Overrides Sub GenerateConsolidatedData(_groupByFields As List(Of String), _referenceFields As List(Of String), _appendText As List(Of String))
        Throw New MagicException(String.Format("File Format '{0}' does not support Data Consolidation", FileFormatName))
    End Sub

    ''' <summary>
    ''' generates a new File based on the pReview table and template
    ''' </summary>
    ''' <param name="_userName"></param>
    ''' <param name="_sourceFile">file to import</param>
    ''' <param name="_outputFile">fully qualified path for output file</param>
    ''' <param name="_objMaster"> is the upload master master Object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        Dim detailString As String = String.Empty
        Dim headerstring As String = String.Empty
        Dim currentrecord As String = String.Empty
        Dim seperator As String = String.Empty
        Dim i As Integer = 0
        ' lastrecord marks the final row so that no line break follows it, and the file ends
        ' without a trailing CRLF. With an empty table, only the header line and its break are
        ' written.
        Dim lastrecord As Integer = _PreviewTable.Rows.Count - 1
        Dim currentHeader As String = String.Empty
        Dim master As MasterTemplateNonFixed
        Dim VendorEncFile As String

        ' The master must be exactly MasterTemplateNonFixed; a derived type fails this GetType
        ' comparison and is rejected.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            master = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If


        ' The enclosure is trimmed and wrapped only around non-empty field values. With '#', the
        ' values P, empty and X give '#P#||#X#'. Header fields are never enclosed.
        If HelperModule.IsNothingOrEmptyString(master.EnclosureCharacter) Then
            VendorEncFile = ""
        Else
            VendorEncFile = master.EnclosureCharacter.Trim
        End If
        Try
            ' The header is regenerated from the current first row, so it carries the count and
            ' total set during output generation.
            GenerateHeader()
            headerstring = _Header 'add header
            For Each row As DataRow In _PreviewTable.Rows
                currentrecord = ""
                If row.Item("File Type-P").ToString = "P" Then
                    If row.Item("Transaction Amount").ToString <> "" Then   'amounts
                        ' Math.Round on a decimal rounds half to even, so 2.345 becomes '2.34' and
                        ' 2.355 becomes '2.36'. The pattern forces two decimals, turning 0.5 into
                        ' '0.50'.
                        row("Transaction Amount") = Math.Round(Math.Abs(Convert.ToDecimal(row("Transaction Amount"))), 2).ToString("############0.00")
                    End If
                    For Each fieldname As String In _fieldsPaymentRecord
                        If row(fieldname).ToString = "" Then
                            currentrecord = currentrecord & IIf(currentrecord = "", "", "|") & row(fieldname).ToString
                        Else
                            currentrecord = currentrecord & IIf(currentrecord = "", "", "|") & VendorEncFile & row(fieldname).ToString & VendorEncFile
                        End If
                    Next
                ElseIf row.Item("Record Type-I").ToString = "I" Then
                    If row.Item("Invoice Amount-I").ToString <> "" Then   'amounts
                        row("Invoice Amount-I") = Math.Round(Math.Abs(Convert.ToDecimal(row("Invoice Amount-I"))), 2).ToString("############0.00")
                    End If
                    If row.Item("VAT Amount-I").ToString <> "" Then   'amounts
                        row("VAT Amount-I") = Math.Round(Math.Abs(Convert.ToDecimal(row("VAT Amount-I"))), 2).ToString("############0.00")
                    End If
                    For Each fieldname As String In _fieldsInvoiceRecord
                        If row(fieldname).ToString = "" Then
                            currentrecord = currentrecord & IIf(currentrecord = "", "", "|") & row(fieldname).ToString
                        Else
                            currentrecord = currentrecord & IIf(currentrecord = "", "", "|") & VendorEncFile & row(fieldname).ToString & VendorEncFile
                        End If
                    Next
                End If
                ' A row that is neither 'P' nor 'I' still contributes an empty line.
                headerstring = headerstring & currentrecord & IIf(i = lastrecord, "", vbCrLf)
                i += 1
            Next


            currentHeader = _outputFile
            ' The text is saved under a derived name that assumes the requested path ends in '.'
            ' plus the extension: 'out.txt' with extension 'txt' becomes 'outFYI.txt'. A path no
            ' longer than the extension becomes just 'FYI.' plus the extension.
            If _outputFile.Length > master.CustomerOutputExtension.Length Then
                _outputFile = _outputFile.Substring(0, _outputFile.Length - (master.CustomerOutputExtension.Length + 1)) & "FYI." & master.CustomerOutputExtension
            Else
                _outputFile = "FYI." & master.CustomerOutputExtension
            End If

            SaveTextToFile(headerstring, _outputFile)

            ' When encryption is on, the encrypted result goes to the originally requested path,
            ' held in currentHeader, and the plain FYI file stays beside it.
            If master.EncryptCustomerOutputFile Then
                EncryptOmakase(GnuPG147, _outputFile, currentHeader)
            End If
            GenerateFile = True
        Catch fex As FormatException
            ' FormatException comes from Convert.ToDecimal on an amount. i is the zero-based row,
            ' so it is reported one-based.
            Throw New MagicException(String.Format("Record: {0} Amount Field has invalid numeric value", i + 1))
        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Pads to two decimals only when the value has at most two: 5 gives '5.00' and 5.1 gives
    ''' '5.10'. 5.125 is returned as '5.125', without rounding.
    ''' </summary>
    Private Function FormatAmount(ByVal amount As Decimal) As String
        Dim ReturnValue As String = String.Empty
        If amount.ToString.IndexOf(".") > 0 Then
            If amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length <= 2 Then
                ReturnValue = amount.ToString("#0.00")
            Else
                ' Assigning the decimal to the string converts it to its own text, keeping every
                ' decimal place.
                ReturnValue = amount
            End If
        Else
            ReturnValue = amount.ToString("#0.00")
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Empty input is accepted. Otherwise the trimmed text is encoded with code page 874, and every
    ''' byte must fall strictly inside one of the two ranges, so an inner space (byte 32) makes the
    ''' text invalid.
    ''' </summary>
    Private Function IsValidiFTS2Text(ByVal textValue As String) As Boolean
        If IsNothingOrEmptyString(textValue) Then
            Return True
        End If
        textValue = textValue.Trim
        Dim byteArray() As Byte = System.Text.Encoding.GetEncoding(874).GetBytes(textValue)
        For Each by As Byte In byteArray
            If (by > 32 AndAlso by < 127) OrElse (by > 160 AndAlso by < 252) Then

            Else
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' ID comes first and every field column is text, so values copied between the preview and
    ''' these tables need no conversion.
    ''' </summary>
    Private Sub SetupPTITables()
        _tblPayment = New DataTable("TPayment")
        Dim newFld As New DataColumn("ID", GetType(String))
        _tblPayment.Columns.Add(newFld)
        For Each fld As String In _fieldsPaymentRecord
            newFld = New DataColumn(fld, GetType(String))
            _tblPayment.Columns.Add(newFld)
        Next

        _tblInvoice = New DataTable("TInvoice")
        newFld = New DataColumn("ID", GetType(String))
        _tblInvoice.Columns.Add(newFld)
        For Each fld As String In _fieldsInvoiceRecord
            newFld = New DataColumn(fld, GetType(String))
            _tblInvoice.Columns.Add(newFld)
        Next

    End Sub

    ''' <summary>
    ''' Matching uses the exact upper-case letters, and rows that are neither are dropped. ID rises
    ''' with each payment and each invoice takes the current value: invoices after the second
    ''' payment get ID '2', while an invoice before any payment gets '0'.
    ''' </summary>
    Public Sub ForkPaymentRecords()
        'Splits up the Payment and Invoice records into two separate tables
        _tblPayment.Rows.Clear()
        _tblInvoice.Rows.Clear()
        Dim ID As Integer = 0
        Dim drNewPayment As DataRow

        For Each row As DataRow In _PreviewTable.Rows
            If row.Item("File Type-P").ToString = "P" Then
                ID += 1
                drNewPayment = _tblPayment.NewRow
                drNewPayment.Item("ID") = ID.ToString
                ' Columns are copied by name from the preview, so every payment and invoice column
                ' must exist in _PreviewTable.
                For Each col As DataColumn In _tblPayment.Columns
                    If col.ColumnName <> "ID" Then
                        drNewPayment.Item(col.ColumnName) = row.Item(col.ColumnName)
                    End If
                Next
                _tblPayment.Rows.Add(drNewPayment)
            ElseIf row.Item("Record Type-I").ToString = "I" Then
                drNewPayment = _tblInvoice.NewRow
                drNewPayment.Item("ID") = ID.ToString
                For Each col As DataColumn In _tblInvoice.Columns
                    If col.ColumnName <> "ID" Then
                        drNewPayment.Item(col.ColumnName) = row.Item(col.ColumnName)
                    End If
                Next
                _tblInvoice.Rows.Add(drNewPayment)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears and rebuilds _PreviewTable from the two tables. The rebuilt rows have no header
    ''' values, so the caller must put them back on the first row.
    ''' </summary>
    Public Sub JoinPaymentRecords()
        _PreviewTable.Rows.Clear()
        Dim ds As New DataSet
        ds.Tables.Add(_tblPayment.Copy)
        ds.Tables.Add(_tblInvoice.Copy)
        ' Invoices are attached to payments through ID. The relation's constraints make an invoice
        ' ID without a matching payment throw ArgumentException.
        Dim drRelation As New DataRelation("PaymentInvoice", ds.Tables("TPayment").Columns("ID"), ds.Tables("TInvoice").Columns("ID"))
        ds.Relations.Add(drRelation)

        ' Rows come out in payment-table order, each payment followed by its invoices in
        ' invoice-table order.
        For Each rowPayment As DataRow In ds.Tables("TPayment").Rows
            Dim drPreview As DataRow = _PreviewTable.NewRow
            For Each col As DataColumn In ds.Tables("TPayment").Columns
                If col.ColumnName <> "ID" Then
                    drPreview.Item(col.ColumnName) = rowPayment.Item(col.ColumnName)
                End If
            Next
            _PreviewTable.Rows.Add(drPreview)

            Dim recordid As Integer = 0
            For Each rowInvoice As DataRow In rowPayment.GetChildRows("PaymentInvoice")
                recordid += 1
                drPreview = _PreviewTable.NewRow
                For Each col As DataColumn In ds.Tables("TInvoice").Columns
                    If col.ColumnName <> "ID" Then
                        ' Seq. No.-I restarts at '00001' for every payment. Payment ID becomes 'P'
                        ' followed by the payment's sequence number, such as 'P00002'.
                        If "Seq. No.-I".Equals(col.ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            drPreview.Item(col.ColumnName) = recordid.ToString("0000#")
                        ElseIf "Payment ID".Equals(col.ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            drPreview.Item(col.ColumnName) = String.Format("P{0}", rowPayment.Item("Seq. No.-P"))
                        Else
                            drPreview.Item(col.ColumnName) = rowInvoice.Item(col.ColumnName)
                        End If
                    End If
                Next
                _PreviewTable.Rows.Add(drPreview)
            Next
        Next
        ds.Dispose()
    End Sub

    Public Sub IdentifyRecordType(ByVal row As DataRow, ByRef IsPRecord As Boolean, ByRef IsIRecord As Boolean)
        IsPRecord = False
        IsIRecord = False
        'Check for Payment record type
        For Each field As String In _fieldsPaymentRecord
            If Not HelperModule.IsNothingOrEmptyString(row.Item(field)) Then
                IsPRecord = True
                Exit For
            End If
        Next

        'Check for Invoice record type
        For Each field As String In _fieldsInvoiceRecord
            If Not HelperModule.IsNothingOrEmptyString(row.Item(field)) Then
                IsIRecord = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the executable at the given path with its home directory set to that path's folder,
    ''' encrypting argInputFile into argOutputFile for the recipient named in the argument string.
    ''' WaitForExit has no timeout, so generation waits until the tool ends, and a non-zero exit
    ''' code becomes an exception.
    ''' </summary>
    Private Sub EncryptOmakase(ByVal GnuPg147 As String,
                        ByVal argInputFile As String, ByVal argOutputFile As String)
        Dim GnuPGpath As String = System.IO.Path.GetDirectoryName(GnuPg147)
        ' Paths are wrapped in double quotes so that a path containing spaces stays a single
        ' argument.
        Dim argument As String = " --output """ & argOutputFile & """ -er OmakaseIndia  """ & argInputFile & """"
        argument = "--homedir """ & GnuPGpath & """" + argument

        Dim p As Diagnostics.Process
        p = Diagnostics.Process.Start(GnuPg147, argument)
        p.WaitForExit()

        Dim exitCode As Integer = p.ExitCode
        p.Close()
        p.Dispose()
        If exitCode <> 0 Then
            Throw New Exception("Failed to encrypt output file!")
        End If
    End Sub

End Class
