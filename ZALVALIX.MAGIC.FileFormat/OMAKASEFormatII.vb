' Turns payment rows held in a preview DataTable into a pipe-delimited text file, with one header
' line followed by one line per payment record, and can encrypt that file with gpg. Header values
' live in the columns of the first row, while every row carries its own payment columns.
' GenerateOutputFormat or GenerateOutputFormat1 renumbers the records and totals the amounts, then
' calls FormatOutput to normalise the values. GenerateConsolidatedData can merge rows into groups
' and then reruns, in a fixed order, header generation, FormatOutput and every validation.
' GenerateFile writes the result. The shared date flag is reset and updated by each Validate run,
' whichever instance makes it.
Imports System.Text
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.MasterTemplate
Imports ZALVALIX.MAGIC.CommonTemplate
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Resources

Public Class OMAKASEFormatII
    Inherits BaseFileFormat

#Region "Declarations"
    ''' <summary>
    ''' Built in the constructor by SetupPTable. It has an ID column followed by every
    ''' payment-record column, all typed as String.
    ''' </summary>
    Private _tblPayment As DataTable
    Private _tblPaymentSrc As DataTable
    ''' <summary>
    ''' Shared across all instances. Only Validate writes it: True at the start of each run, False on a differing date.
    ''' </summary>
    Private Shared _IsSameDateValue As Boolean = True

    ''' <summary>
    ''' Payment-record columns exposed through the shared EditableFields property. The list holds
    ''' the same thirty names, in the same order, as _fieldsPaymentRecord and _validReferenceFields.
    ''' </summary>
    Private Shared _editableFields() As String = {"File Type-P", "Seq. No.-P", "Transaction Type", "Beneficiary Bank Branch IFSC Code", _
                                             "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary A/C No.", _
                                             "Beneficiary Name", "Transaction Amount", "Remark / Sender to Receiver Information", _
                                             "Payee Name-1", "Payee Name-2", "Notice By", "Beneficiary Fax Area Code", _
                                             "Applicant Mobile No", "Applicant E-mail Address", "Bene Address 1 / Payee Address 1", _
                                             "Bene Address 2 / Payee Address 2", "Bene Address 3 / Payable At", "Customer Reference 1 / Detail of Payment 1", _
                                             "Customer Reference 2 / Detail of Payment 2", "VAT Amount-P", "Discount Amount", _
                                             "Invoice Amount-P", "Commission Charge To", "Mailing Name", _
                                             "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P"}

    ''' <summary>
    ''' Column that is summed, sign-flipped and copied into the merged row during consolidation, and
    ''' that ConversionValidation checks for sign and length.
    ''' </summary>
    Private Shared _amountFieldName As String = "Transaction Amount"
    ''' <summary>
    ''' Header text fields (Contact Person, Reserve-H) and free-text payment fields, handed to the
    ''' base class through the AutoTrimmableFields override.
    ''' </summary>
    Private Shared _autoTrimmableFields() As String = {"Contact Person", "Reserve-H", _
                                                           "Beneficiary Bank Name", "Beneficiary Branch Name", _
                                                           "Beneficiary Name", "Remark / Sender to Receiver Information", _
                                                           "Bene Address 1 / Payee Address 1", "Bene Address 2 / Payee Address 2", "Bene Address 3 / Payable At", _
                                                           "Customer Reference 1 / Detail of Payment 1", "Customer Reference 2 / Detail of Payment 2", _
                                                           "Mailing Name", "Mailing Address1", "Mailing Address2", "Mailing Address3", _
                                                           "Reserve-P"}

    ''' <summary>
    ''' The thirty payment columns plus Consolidate Field. When Consolidate Field is the only group
    ''' key, GenerateConsolidatedData groups rows on that user-filled column alone.
    ''' </summary>
    Private Shared _validgroupbyFields() As String = {"File Type-P", "Seq. No.-P", "Transaction Type", "Beneficiary Bank Branch IFSC Code", _
                                             "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary A/C No.", _
                                             "Beneficiary Name", "Transaction Amount", "Remark / Sender to Receiver Information", _
                                             "Payee Name-1", "Payee Name-2", "Notice By", "Beneficiary Fax Area Code", _
                                             "Applicant Mobile No", "Applicant E-mail Address", "Bene Address 1 / Payee Address 1", _
                                             "Bene Address 2 / Payee Address 2", "Bene Address 3 / Payable At", "Customer Reference 1 / Detail of Payment 1", _
                                             "Customer Reference 2 / Detail of Payment 2", "VAT Amount-P", "Discount Amount", _
                                             "Invoice Amount-P", "Commission Charge To", "Mailing Name", _
                                             "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P", _
                                             "Consolidate Field"
                                              }

    ''' <summary>
    ''' Fields whose values may be joined into a consolidated row. GenerateConsolidatedData matches
    ''' each requested reference name to a template key, ignoring case, before concatenating.
    ''' </summary>
    Private Shared _validReferenceFields() As String = {"File Type-P", "Seq. No.-P", "Transaction Type", "Beneficiary Bank Branch IFSC Code", _
                                             "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary A/C No.", _
                                             "Beneficiary Name", "Transaction Amount", "Remark / Sender to Receiver Information", _
                                             "Payee Name-1", "Payee Name-2", "Notice By", "Beneficiary Fax Area Code", _
                                             "Applicant Mobile No", "Applicant E-mail Address", "Bene Address 1 / Payee Address 1", _
                                             "Bene Address 2 / Payee Address 2", "Bene Address 3 / Payable At", "Customer Reference 1 / Detail of Payment 1", _
                                             "Customer Reference 2 / Detail of Payment 2", "VAT Amount-P", "Discount Amount", _
                                             "Invoice Amount-P", "Commission Charge To", "Mailing Name", _
                                             "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P"}

    ''' <summary>
    ''' The order here is the order of the pipe-separated values on the header line built by
    ''' GenerateHeader, so changing it reorders the header in the output.
    ''' </summary>
    Private Shared _headerfields() As String = {"File Type-H", "Account No", "Value Date", "No. of Record", _
                                                        "Total Amount", "Debit Type", "Fax Area Code", "Fax No.", _
                                                        "E-mail Address", "Contact Person", "Customer ID", "Batch ID", "Reserve-H"}

    ''' <summary>
    ''' The order here fixes the column order of every payment line written by GenerateFile and the
    ''' order of the columns SetupPTable creates after ID.
    ''' </summary>
    Private Shared _fieldsPaymentRecord() As String = {"File Type-P", "Seq. No.-P", "Transaction Type", "Beneficiary Bank Branch IFSC Code", _
                                             "Beneficiary Bank Name", "Beneficiary Branch Name", "Beneficiary A/C No.", _
                                             "Beneficiary Name", "Transaction Amount", "Remark / Sender to Receiver Information", _
                                             "Payee Name-1", "Payee Name-2", "Notice By", "Beneficiary Fax Area Code", _
                                             "Applicant Mobile No", "Applicant E-mail Address", "Bene Address 1 / Payee Address 1", _
                                             "Bene Address 2 / Payee Address 2", "Bene Address 3 / Payable At", "Customer Reference 1 / Detail of Payment 1", _
                                             "Customer Reference 2 / Detail of Payment 2", "VAT Amount-P", "Discount Amount", _
                                             "Invoice Amount-P", "Commission Charge To", "Mailing Name", _
                                             "Mailing Address1", "Mailing Address2", "Mailing Address3", "Reserve-P"}

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads the shared flag, so the value reflects the most recent Validate run of any instance,
    ''' not necessarily this one.
    ''' </summary>
    Public Shared ReadOnly Property IsSameDateValue() As Boolean
        Get
            Return _IsSameDateValue
        End Get
    End Property

#End Region

#Region "Override Properties"

    Protected Overrides ReadOnly Property AutoTrimmableFields() As String()
        Get
            Return _autoTrimmableFields
        End Get
    End Property


    ''' <summary>
    ''' Shared so that callers can get the editable columns without creating an instance.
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
    ''' Display name of the format. It matches the text returned by the shared OutputFormatString.
    ''' </summary>
    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "Mr.Omakase India II"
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
#End Region

#Region "Shared Method"

    ''' <summary>
    ''' Shared counterpart of FileFormatName, usable before any instance exists.
    ''' </summary>
    Public Shared Function OutputFormatString() As String
        Return "Mr.Omakase India II"
    End Function

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Builds _tblPayment, so it exists before any other member runs.
    ''' </summary>
    Public Sub New()
        SetupPTable()
    End Sub

#End Region

#Region "Overrides"
    ''' <summary>
    '''   Overrides the GenerateHeader. Value Date field value will be overwrite by updated master template.
    '''   Combines the Header field value into single variable.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateHeader()
        ' Joins the first row's header columns in _headerfields order with '|'. A separator is
        ' added only once _Header already holds text, so empty fields before the first non-empty
        ' one add neither text nor separator, while later empty fields each leave an empty slot.
        ' Example: File Type-H 'H', Account No 'X' and all others empty give 'H|X' followed by one
        ' separator for each of the eleven remaining fields, after the trailing '|' is cut.
        Dim dr As DataRow
        _Header = String.Empty
        For Each dr In _PreviewTable.Rows
            For Each f As String In _headerfields
                _Header &= dr(f).ToString
                _Header &= IIf(_Header = String.Empty, "", "|")
            Next

            ' Either branch leaves the loop, so only the first row is ever read. A header with no
            ' text at all has no trailing separator to strip.
            If _Header.EndsWith("|") Then
                _Header = _Header.Substring(0, _Header.Length - 1)
            Else
                Exit For
            End If
            Exit For
        Next

        ' The line break is appended even when the table has no rows, in which case _Header is
        ' just a newline.
        _Header &= vbNewLine
    End Sub

    Protected Overrides Sub ApplyValueDate()
        Try
            ' Only the first row is written, because GenerateHeader reads header columns from the
            ' first row alone.
            For Each dr As DataRow In _PreviewTable.Rows
                ' The template pattern may spell day and year in uppercase, and .NET custom
                ' patterns read those letters differently, so D and Y are lowered: a template
                ' format DDMMYYYY becomes ddMMyyyy, with MM kept as the month. enUSCulture fixes
                ' how the date is rendered, whatever the machine culture.
                dr("Value Date") = ValueDate.ToString(TblBankFields("Value Date").DateFormat.Replace("D", "d").Replace("Y", "y"), enUSCulture)
                Exit For
            Next
        Catch ex As Exception
            ' Only the message of the caught exception is carried into the MagicException. Its
            ' type and stack are not kept.
            Throw New MagicException(String.Format("Error on Applying Value Date: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Normalises every row in place before output. It sets header defaults on the first row and
    ''' turns amounts into two-decimal strings. It clears fields that do not apply to the
    ''' transaction type, fills default codes, and replaces characters the output may not carry. It
    ''' runs at the end of both output-format builders, and in the consolidation pipeline before the
    ''' validations, so the validations see the normalised values.
    ''' </summary>
    Protected Overrides Sub FormatOutput()
        Dim temp As String = String.Empty
        Dim beneCount As Integer = 0
        Dim amount As Decimal = 0

        Dim lstPayeName As List(Of String) = New List(Of String)
        ' Character offsets 0, 35, 70, 105, 140 and 175 in the remark. A ':' or '-' at any of
        ' these offsets becomes a space, and offsets beyond the end of the text are skipped.
        Dim intColWidth() As Integer = New Integer() {0, 35, 70, 105, 140, 175}
        Dim drow As DataRow
        For Each drow In _PreviewTable.Rows

            ' beneCount is 0 only for the first row, which is the one carrying the header columns.
            If beneCount = 0 Then
                If Not IsNothingOrEmptyString(drow("Contact Person").ToString()) Then
                    drow("Contact Person") = drow("Contact Person").ToString().ToUpper()

                End If
                ' An empty record count defaults to the current row count; for example, a table of
                ' 12 rows gives 12.
                If IsNothingOrEmptyString(drow("No. of Record").ToString()) Then
                    drow("No. of Record") = _PreviewTable.Rows.Count
                End If
                ' After consolidation, _consolidatedRecordCount holds the number of grouped rows
                ' and replaces a count that is larger or equal. For example, 12 source rows merged
                ' into 4 groups give 4. The cell is compared as a number through late binding.
                If _consolidatedRecordCount > 0 AndAlso _consolidatedRecordCount <= drow("No. of Record") Then
                    drow("No. of Record") = _consolidatedRecordCount
                End If

                'add decimal place after the amount
                If drow("Total Amount") <> "" Then
                    ' The header total is reformatted only when it parses. A negative total keeps
                    ' its sign unless IsNegativePaymentOption is set, in which case its absolute
                    ' value is used. So '-150.5' becomes '150.50' with the option and '-150.50'
                    ' without it.
                    Dim sVal As String = drow("Total Amount").ToString
                    Dim parsedValue As Decimal = 0
                    If Decimal.TryParse(sVal, parsedValue) Then
                        If drow("Total Amount") < 0 And Not IsNegativePaymentOption Then
                            drow("Total Amount") = FormatAmount(Convert.ToDecimal(drow("Total Amount").ToString))
                        Else
                            amount = Math.Abs(Val(drow("Total Amount")))
                            drow("Total Amount") = FormatAmount(amount)
                        End If

                    End If
                End If

                ' Debit Type defaults to '0', one of the two values that Validate accepts.
                If IsNothingOrEmptyString(drow("Debit Type").ToString()) Then
                    drow("Debit Type") = "0"
                End If


            End If

            ' Each payment amount that parses is rewritten through FormatAmount, so '100' becomes
            ' '100.00'. Text that does not parse is left as it is, for Validate to report.
            If drow("Transaction Amount") <> "" Then
                Dim sVal As String = drow("Transaction Amount").ToString
                Dim parsedValue As Decimal = 0
                If Decimal.TryParse(sVal, parsedValue) Then
                    drow("Transaction Amount") = FormatAmount(Convert.ToDecimal(drow("Transaction Amount").ToString))
                End If
            End If
            'add decimal place after the VAT amount
            If drow("VAT Amount-P") <> "" Then
                Dim sVal As String = drow("VAT Amount-P").ToString
                Dim parsedValue As Decimal = 0
                If Decimal.TryParse(sVal, parsedValue) Then
                    drow("VAT Amount-P") = FormatAmount(Convert.ToDecimal(drow("VAT Amount-P").ToString))
                End If
            End If
            'add decimal place after the Discount amount
            If drow("Discount Amount") <> "" Then
                Dim sVal As String = drow("Discount Amount").ToString
                Dim parsedValue As Decimal = 0
                If Decimal.TryParse(sVal, parsedValue) Then
                    drow("Discount Amount") = FormatAmount(Convert.ToDecimal(drow("Discount Amount").ToString))
                End If
            End If
            'add decimal place after the Invoice amount
            If drow("Invoice Amount-P") <> "" Then
                Dim sVal As String = drow("Invoice Amount-P").ToString
                Dim parsedValue As Decimal = 0
                If Decimal.TryParse(sVal, parsedValue) Then
                    drow("Invoice Amount-P") = FormatAmount(Convert.ToDecimal(drow("Invoice Amount-P").ToString))
                End If
            End If

            ' Types 5, 6 and 7 keep the payee names and drop the beneficiary bank details. Every
            ' other type, including an empty one, keeps the bank details and drops both payee
            ' names.
            Dim CodeType As String = drow("Transaction Type").ToString

            Select Case CodeType
                Case "5", "6", "7"
                    drow("Beneficiary Bank Branch IFSC Code") = ""
                    drow("Beneficiary Bank Name") = ""
                    drow("Beneficiary Branch Name") = ""
                    drow("Beneficiary A/C No.") = ""
                    drow("Beneficiary Name") = ""
                Case Else
                    drow("Payee Name-1") = ""
                    drow("Payee Name-2") = ""
            End Select

            ' The defaults match values that Validate accepts: '01' for Notice By and 'A' for
            ' Commission Charge To. They also satisfy the mandatory check for these two fields.
            If IsNothingOrEmptyString(drow("Notice By")) Then
                drow("Notice By") = "01"
            End If

            If IsNothingOrEmptyString(drow("Commission Charge To")) Then
                drow("Commission Charge To") = "A"
            End If

            ' Only types 1, 2 and A get the free-text clean-up below. Other types keep their text,
            ' apart from the contact-field handling that follows.
            Select Case drow("Transaction Type").ToString
                Case "1", "2", "A"

                    If Not IsNothingOrEmptyString(drow("Beneficiary Name")) Then
                        ' A single leading ':' or '-' is swapped for a space, which keeps the
                        ' length. Each non-permitted character then becomes a space, so '-A&B'
                        ' becomes ' A B'.
                        If drow("Beneficiary Name").ToString.StartsWith(":") OrElse drow("Beneficiary Name").ToString.StartsWith("-") Then
                            drow("Beneficiary Name") = " " & drow("Beneficiary Name").ToString.Remove(0, 1)
                        End If
                        drow("Beneficiary Name") = ReplaceNonPermitCharWithSpace(drow("Beneficiary Name").ToString)
                    End If

                    If Not IsNothingOrEmptyString(drow("Remark / Sender to Receiver Information")) Then
                        temp = drow("Remark / Sender to Receiver Information").ToString
                        ' A remark with '-' at offset 35 gets a space there. A '-' at offset 36 is
                        ' kept, because ReplaceNonPermitCharWithSpace leaves ':' and '-' alone.
                        For Each nSpace As Integer In intColWidth
                            If nSpace < temp.Length Then
                                If temp(nSpace) = ":" OrElse temp(nSpace) = "-" Then
                                    temp = temp.Remove(nSpace, 1)
                                    temp = temp.Insert(nSpace, " ")
                                End If
                            End If
                        Next
                        drow("Remark / Sender to Receiver Information") = temp
                        drow("Remark / Sender to Receiver Information") = ReplaceNonPermitCharWithSpace(drow("Remark / Sender to Receiver Information").ToString())
                    End If

                    If Not IsNothingOrEmptyString(drow("Bene Address 1 / Payee Address 1")) Then
                        If drow("Bene Address 1 / Payee Address 1").ToString.StartsWith(":") OrElse drow("Bene Address 1 / Payee Address 1").ToString.StartsWith("-") Then
                            drow("Bene Address 1 / Payee Address 1") = " " & drow("Bene Address 1 / Payee Address 1").ToString.Remove(0, 1)
                        End If
                        drow("Bene Address 1 / Payee Address 1") = ReplaceNonPermitCharWithSpace(drow("Bene Address 1 / Payee Address 1").ToString)
                    End If

                    If Not IsNothingOrEmptyString(drow("Bene Address 2 / Payee Address 2")) Then
                        If drow("Bene Address 2 / Payee Address 2").ToString.StartsWith(":") OrElse drow("Bene Address 2 / Payee Address 2").ToString.StartsWith("-") Then
                            drow("Bene Address 2 / Payee Address 2") = " " & drow("Bene Address 2 / Payee Address 2").ToString.Remove(0, 1)
                        End If
                        drow("Bene Address 2 / Payee Address 2") = ReplaceNonPermitCharWithSpace(drow("Bene Address 2 / Payee Address 2").ToString)
                    End If

                    If Not IsNothingOrEmptyString(drow("Bene Address 3 / Payable At")) Then
                        If drow("Bene Address 3 / Payable At").ToString.StartsWith(":") OrElse drow("Bene Address 3 / Payable At").ToString.StartsWith("-") Then
                            drow("Bene Address 3 / Payable At") = " " & drow("Bene Address 3 / Payable At").ToString.Remove(0, 1)
                        End If
                        drow("Bene Address 3 / Payable At") = ReplaceNonPermitCharWithSpace(drow("Bene Address 3 / Payable At").ToString)
                    End If

                    ' Type 2 skips the clean-up of both customer-reference fields; types 1 and A
                    ' get it.
                    If Not drow("Transaction Type").ToString.Equals("2") Then
                        If Not IsNothingOrEmptyString(drow("Customer Reference 1 / Detail of Payment 1")) Then
                            If drow("Customer Reference 1 / Detail of Payment 1").ToString.StartsWith(":") OrElse drow("Customer Reference 1 / Detail of Payment 1").ToString.StartsWith("-") Then 'Remove first occurrence of :
                                drow("Customer Reference 1 / Detail of Payment 1") = " " & drow("Customer Reference 1 / Detail of Payment 1").ToString.Remove(0, 1)
                            End If
                            drow("Customer Reference 1 / Detail of Payment 1") = ReplaceNonPermitCharWithSpace(drow("Customer Reference 1 / Detail of Payment 1").ToString)
                        End If
                        If Not IsNothingOrEmptyString(drow("Customer Reference 2 / Detail of Payment 2")) Then
                            If drow("Customer Reference 2 / Detail of Payment 2").ToString.StartsWith(":") OrElse drow("Customer Reference 2 / Detail of Payment 2").ToString.StartsWith("-") Then 'Remove first occurrence of :
                                drow("Customer Reference 2 / Detail of Payment 2") = " " & drow("Customer Reference 2 / Detail of Payment 2").ToString.Remove(0, 1)
                            End If
                            drow("Customer Reference 2 / Detail of Payment 2") = ReplaceNonPermitCharWithSpace(drow("Customer Reference 2 / Detail of Payment 2").ToString)
                        End If
                    End If

            End Select


            ' Mobile number and e-mail get the leading-character swap for every type but not the
            ' non-permitted character replacement, so an '@' in the e-mail survives.
            If Not IsNothingOrEmptyString(drow("Applicant Mobile No")) Then
                If drow("Applicant Mobile No").ToString.StartsWith(":") OrElse drow("Applicant Mobile No").ToString.StartsWith("-") Then
                    drow("Applicant Mobile No") = " " & drow("Applicant Mobile No").ToString.Remove(0, 1)
                End If
            End If
            If Not IsNothingOrEmptyString(drow("Applicant E-mail Address")) Then
                If drow("Applicant E-mail Address").ToString.StartsWith(":") OrElse drow("Applicant E-mail Address").ToString.StartsWith("-") Then
                    drow("Applicant E-mail Address") = " " & drow("Applicant E-mail Address").ToString.Remove(0, 1)
                End If
            End If

            'Remove Applicant Mobile No. & Application E-mail Address if both are available 
            If Not IsNothingOrEmptyString(drow("Applicant Mobile No")) AndAlso Not IsNothingOrEmptyString(drow("Applicant E-mail Address")) Then
                ' When both contact fields are filled, the mobile number is cleared so only the
                ' e-mail is output. In the consolidation pipeline this runs before
                ' ValidateMandatoryFields, so that method's both-filled check for types 2 and A
                ' sees the cleared value.
                drow("Applicant Mobile No") = ""
            End If

            ' The counter only tells the first row apart from the rest.
            beneCount += 1
        Next
    End Sub
    ''' <summary>
    ''' OMAKASEFormatII's Beneficiary Address string manipulation.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub BeneAddressStringManipulation()
        ' Spreads an over-long Bene Address 1 across the address columns, using the template's
        ' DataLength for each. For types 1, 2, 3, 4 and A with lengths of 35, an 80-character
        ' address becomes characters 0 to 34, 35 to 69 and 70 to 79. Address 3 receives the whole
        ' remainder and is not cut to its own length. Existing values in address 2 and 3 are
        ' overwritten. Rows with an empty Transaction Type are skipped.
        Dim temp As String = String.Empty
        Dim dr As DataRow

        For Each dr In _PreviewTable.Rows

            If Not IsNothingOrEmptyString(dr("Transaction Type")) Then

                Dim beneAdd1 As String = dr("Bene Address 1 / Payee Address 1").ToString()
                Dim beneAdd1DataLength As Integer = TblBankFields("Bene Address 1 / Payee Address 1").DataLength
                Dim beneAdd2DataLength As Integer = TblBankFields("Bene Address 2 / Payee Address 2").DataLength
                Dim beneAdd3DataLength As Integer = TblBankFields("Bene Address 3 / Payable At").DataLength

                Select Case dr("Transaction Type").ToString

                    Case "1", "2", "3", "4", "A"
                        ' The longest case is tested first, so the three-way split happens only
                        ' when address 1 and address 2 together cannot hold the text.
                        If beneAdd1.Length > (beneAdd1DataLength + beneAdd2DataLength) Then

                            dr("Bene Address 1 / Payee Address 1") = beneAdd1.Substring(0, beneAdd1DataLength)
                            dr("Bene Address 2 / Payee Address 2") = beneAdd1.Substring(beneAdd1DataLength, beneAdd2DataLength)
                            dr("Bene Address 3 / Payable At") = beneAdd1.Substring(beneAdd1DataLength + beneAdd2DataLength)

                        ElseIf beneAdd1.Length > beneAdd1DataLength Then
                            dr("Bene Address 1 / Payee Address 1") = beneAdd1.Substring(0, beneAdd1DataLength)
                            dr("Bene Address 2 / Payee Address 2") = beneAdd1.Substring(beneAdd1DataLength)
                            dr("Bene Address 3 / Payable At") = ""
                        Else
                            dr("Bene Address 1 / Payee Address 1") = beneAdd1
                            dr("Bene Address 2 / Payee Address 2") = ""
                            dr("Bene Address 3 / Payable At") = ""
                        End If
                    Case Else
                        ' For the remaining types, address 3 is left untouched.
                        ' ValidateMandatoryFields requires it to hold its own value for types 5, 6
                        ' and 7.
                        If beneAdd1.Length > beneAdd1DataLength Then
                            dr("Bene Address 1 / Payee Address 1") = beneAdd1.Substring(0, beneAdd1DataLength)
                            dr("Bene Address 2 / Payee Address 2") = beneAdd1.Substring(beneAdd1DataLength)
                        Else
                            dr("Bene Address 1 / Payee Address 1") = beneAdd1
                            dr("Bene Address 2 / Payee Address 2") = ""
                        End If

                End Select

            End If
        Next
    End Sub

    ''' <summary>
    ''' Split Payee Name into 2 IfsShortName 
    ''' First part of the name will not exceed the column width. Second part of the name will not cut part of word into second part.
    ''' </summary>
    ''' <param name="VenName"></param>
    ''' <param name="StringLength"></param>
    ''' <returns>List(Of String)</returns>
    ''' <remarks></remarks>
    Private Function SplitPayeeName(ByVal VenName As String, ByVal StringLength As Integer) As List(Of String)

        Dim lstPayeeseName As List(Of String) = New List(Of String)
        lstPayeeseName.Add("")
        lstPayeeseName.Add("")

        Dim words() As String = VenName.Split(New [Char]() {" "c})
        Dim shiftint As Integer = words.Length

        For x As Integer = 0 To words.Length - 1
            If words(x).Length <= StringLength Then
                'If the lstPayeeseName(0) is starting of the word
                If lstPayeeseName(0) = String.Empty Then
                    'First word added.
                    lstPayeeseName(0) = words(x)
                Else
                    'Words are added frequently until limit.
                    If (lstPayeeseName(0) & " " & words(x)).Length <= StringLength Then
                        lstPayeeseName(0) += " " & words(x)
                    Else
                        'Capture first added word from second part
                        shiftint = x
                        Exit For
                    End If
                End If
            End If
        Next

        'Second part
        For y As Integer = shiftint To words.Length - 1
            If lstPayeeseName(1) = String.Empty Then
                'Empty space will not added for the first word of any sentence split into two
                lstPayeeseName(1) = words(y)
            Else
                lstPayeeseName(1) += " " & words(y)
            End If
        Next

        Return lstPayeeseName
    End Function
    ''' <summary>
    '''   OMAKASEFORMATII Mandatory fields validation.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ValidateMandatoryFields()

        ' Every check adds to the validation list rather than stopping, so one run reports all
        ' missing fields. Any exception is rethrown as a MagicException carrying the original
        ' message, including the one raised by Rows(0) when the table is empty.
        Try
            Dim recordNo As Integer = 0
            Dim strHeaderMandatoryFields() As String = {"File Type-H", "Account No", "Value Date", "No. of Record", _
                                                        "Total Amount", "Customer ID"}

            ' Header fields are required on the first row only. Their errors use row 0, and the
            ' position is the column ordinal plus one.
            For Each _dr As String In strHeaderMandatoryFields
                If IsNothingOrEmptyString(_PreviewTable.Rows(0)(_dr).ToString) Then
                    AddValidationError(_dr, _PreviewTable.Columns(_dr).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Header", "", _dr), 0, True)
                End If
            Next

            For Each _dr As DataRow In _PreviewTable.Rows

                ' These payment fields are required on every row. Empty Notice By and Commission
                ' Charge To values pass only if FormatOutput has already filled its defaults. The
                ' three secondary amounts pass only if an output-format builder has set them to
                ' '0.00'.
                Dim _strFieldsPaymentRecordMandatoryFields() As String = {"File Type-P", "Seq. No.-P", "Transaction Type", _
                                                                          "Transaction Amount", "Notice By", _
                                                                          "Bene Address 1 / Payee Address 1", _
                                                                          "Customer Reference 1 / Detail of Payment 1", _
                                                                          "VAT Amount-P", "Discount Amount", _
                                                                          "Invoice Amount-P", "Commission Charge To"}
                For Each str As String In _strFieldsPaymentRecordMandatoryFields
                    If IsNothingOrEmptyString(_dr(str).ToString) Then
                        ' Record numbers in messages are one-based, so the first row is record 1.
                        AddValidationError(str, _PreviewTable.Columns(str).Ordinal + 1, String.Format(MsgReader.GetString("E09030160"), "Record", recordNo + 1, str), recordNo + 1, True)
                    End If
                Next


                'Transaction Type Code
                Select Case _dr("Transaction Type").ToString
                    ' Types 1, 2, 3, 4 and A need branch code, account and beneficiary name; types
                    ' 5, 6 and 7 need Payee Name-1 and address 3. Other types add no conditional
                    ' errors here, and Validate reports them as unknown.
                    Case "1", "2", "3", "4", "A"
                        If IsNothingOrEmptyString(_dr("Beneficiary Bank Branch IFSC Code").ToString) Then
                            AddValidationError("Beneficiary Bank Branch IFSC Code", _PreviewTable.Columns("Beneficiary Bank Branch IFSC Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recordNo + 1, "Beneficiary Bank Branch IFSC Code", "'Transaction Type' is '1', '2', '3' , '4' or 'A'"), recordNo + 1, True)
                        End If
                        If IsNothingOrEmptyString(_dr("Beneficiary A/C No.").ToString) Then
                            AddValidationError("Beneficiary A/C No.", _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recordNo + 1, "Beneficiary A/C No.", "'Transaction Type' is '1', '2', '3' , '4' or 'A'"), recordNo + 1, True)
                        End If
                        If IsNothingOrEmptyString(_dr("Beneficiary Name").ToString) Then
                            AddValidationError("Beneficiary Name", _PreviewTable.Columns("Beneficiary Name").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recordNo + 1, "Beneficiary Name", "'Transaction Type' is '1', '2', '3', '4' or 'A'"), recordNo + 1, True)
                        End If
                    Case "5", "6", "7"
                        If IsNothingOrEmptyString(_dr("Payee Name-1").ToString) Then
                            AddValidationError("Payee Name-1", _PreviewTable.Columns("Payee Name-1").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recordNo + 1, "Payee Name-1", "'Transaction Type' is '5', '6' or '7'"), recordNo + 1, True)
                        End If
                        If IsNothingOrEmptyString(_dr("Bene Address 3 / Payable At").ToString) Then
                            AddValidationError("Bene Address 3 / Payable At", _PreviewTable.Columns("Bene Address 3 / Payable At").Ordinal + 1, String.Format(MsgReader.GetString("E09050010"), "Record", recordNo + 1, "Bene Address 3 / Payable At", "'Transaction Type' is '5', '6' or '7'"), recordNo + 1, True)
                        End If
                End Select


                ' For types 2 and A, exactly one of mobile number and e-mail must be filled.
                ' Having neither adds one error; having both adds a different one.
                If _dr("Transaction Type").ToString = "2" OrElse _dr("Transaction Type").ToString = "A" Then
                    If IsNothingOrEmptyString(_dr("Applicant Mobile No").ToString) AndAlso IsNothingOrEmptyString(_dr("Applicant E-mail Address").ToString) Then
                        AddValidationError("Applicant Mobile No", _PreviewTable.Columns("Applicant Mobile No").Ordinal + 1, String.Format(MsgReader.GetString("E09060030"), "Record", recordNo + 1, "Applicant Mobile No", "Applicant E-mail Address", "'Transaction Type' is '2' or 'A'"), recordNo + 1, True)
                    End If
                    If Not IsNothingOrEmptyString(_dr("Applicant Mobile No").ToString) AndAlso Not IsNothingOrEmptyString(_dr("Applicant E-mail Address").ToString) Then
                        AddValidationError("Applicant Mobile No", _PreviewTable.Columns("Applicant Mobile No").Ordinal + 1, String.Format(MsgReader.GetString("E09060050"), "Record", recordNo + 1, "Applicant Mobile No", "Applicant E-mail Address", "'Transaction Type' is '2' or 'A'"), recordNo + 1, True)
                    End If
                End If

                recordNo += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Mandatory Fields: " & ex.Message.ToString)
        End Try
    End Sub

    '''<summary>
    '''    OMAKASEFORMATII Validation.
    '''</summary>
    Protected Overrides Sub Validate()

        ' Checks field formats and cross-row consistency row by row, adding errors instead of
        ' stopping. Header rules run only for the first row, and payment rules run for every row.
        ' The last argument of AddValidationError is True for most checks and False for the
        ' non-positive header total and the non-positive payment amount. Any exception is rethrown
        ' as a MagicException.
        Dim recordNo As Integer = 0
        ' Minimum payment amount for type 1, taken from the template's sample value for
        ' Transaction Amount. It stays 0 when no sample value is set or when the value does not
        ' parse.
        Dim _ref25DataAmountValue As Decimal = 0
        ' Reused as the parse target for the header total and for every payment amount, so each
        ' check reads only the value just parsed for that field.
        Dim _headerAmountValue As Decimal = 0

        Dim transactiondate As Date
        ' Matches any character other than ASCII letters and digits, so a single match fails the
        ' field.
        Dim regex As New Regex("[^0-9A-Za-z]", RegexOptions.Compiled) 'Special Characters Are Not Allowed
        Dim regexnonNumber As New Regex("[^0-9]", RegexOptions.Compiled) 'This Field Accept Numeric Only
        Dim regexEmailFormatChecking As New System.Text.RegularExpressions.Regex("\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.Compiled) 'E-mail Format Checking
        ' Despite its name, this keeps the first row's Value Date. Every row is compared with it
        ' when _IsSameDateValue is set.
        Dim AccountHolderChecking As String = ""
        Dim Accountno As String = ""
        _IsSameDateValue = True

        'Start of 12 Mar 2013 Code Change
        Dim regexSalary As New Regex("[^0-9A-Za-z., -]", RegexOptions.Compiled) 'Special Characters Are Not Allowed
        'End of 12 Mar 2013 Code Change

        Try

            For Each _dr As DataRow In _PreviewTable.Rows

                ' Null or empty values in template fields are set to '', so the string comparisons
                ' below never meet DBNull.
                For Each strKey As String In TblBankFields.Keys
                    If IsNothingOrEmptyString(_dr(strKey)) Then
                        _dr(strKey) = ""
                    End If
                    If _dr(strKey) Is DBNull.Value Then
                        _dr(strKey) = ""
                    End If
                Next

                If Not TblBankFields("Transaction Amount").BankSampleValue Is Nothing Then
                    Decimal.TryParse(TblBankFields("Transaction Amount").BankSampleValue, _ref25DataAmountValue)
                End If

                '########## Header record validation starts here  ##########
                If recordNo = 0 Then

                    '########## File Type Starts Here ########## 
                    If (_dr("File Type-H") & "").ToString.ToUpper <> "H" Then
                        AddValidationError("File Type-H", _PreviewTable.Columns("File Type-H").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Header", "", "File Type-H", "'H'"), 0, True)
                    End If
                    '########## File Type Ends Here ##########

                    If _dr("Account No") <> "" Then
                        ' Account No must be 19 characters long, use only letters and digits, and
                        ' end in 'INR'. Each rule that fails adds its own error.
                        If _dr("Account No").ToString.Length <> 19 Then
                            AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1, String.Format(MsgReader.GetString("E09050040"), "Header", "", "Account No", 19), 0, True)
                        End If
                        If regex.IsMatch(_dr("Account No").ToString) Then
                            AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Header", "", "Account No"), 0, True)
                        End If
                        If _dr("Account No").ToString.EndsWith("INR") = False Then
                            AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1, String.Format(MsgReader.GetString("E09060011"), "Header", "", "Account No"), 0, True)
                        End If
                        ' The header account is stored only when it is non-empty. When it is
                        ' empty, every row must also have an empty Account No to pass the check
                        ' near the end.
                        Accountno = _dr("Account No").ToString
                    End If

                    '########## Value Date Starts Here ##########
                    If _dr("Value Date") <> "" Then
                        ' The pattern is checked with IsDateDataType and then parsed with YY and
                        ' DD lowered. Passing Nothing as the provider means the current culture is
                        ' used.
                        If IsDateDataType(_dr("Value Date").ToString, TblBankFields("Value Date").DateFormat, True) = True Then
                            transactiondate = Date.ParseExact(_dr("Value Date").ToString, TblBankFields("Value Date").DateFormat.Replace("YY", "yy").Replace("DD", "dd"), Nothing)
                            ' The accepted range runs from today to 21 days ahead, with both ends
                            ' included. A date 22 days out, or yesterday, adds an error.
                            If transactiondate >= Date.Today AndAlso transactiondate <= Date.Today.AddDays(21) Then
                            Else
                                AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09030072"), "Header", "", "Value Date"), 0, True)
                            End If
                        Else
                            AddValidationError("Value Date", _PreviewTable.Columns("Value Date").Ordinal + 1, String.Format(MsgReader.GetString("E09040020"), "Header", "", "Value Date"), 0, True)
                        End If
                        ' The date is stored only when non-empty. If the header date is empty, any
                        ' row with a filled Value Date clears the shared flag.
                        AccountHolderChecking = _dr("Value Date").ToString
                    End If
                    ''########## Value Date Ends Here ##########

                    Select Case _dr("Debit Type").ToString.Trim
                        ' Only '0' and '1' pass after trimming; FormatOutput supplies '0' when the
                        ' value is empty.
                        Case "0", "1"
                        Case Else
                            AddValidationError("Debit Type", _PreviewTable.Columns("Debit Type").Ordinal + 1, String.Format(MsgReader.GetString("E09060040"), "Header", "", "Debit Type"), 0, True)
                    End Select

                    '########## Fax Area Code Starts Here ########## 
                    If _dr("Fax Area Code") <> "" Then
                        ' The pattern matches any non-digit, so only values made entirely of
                        ' digits pass.
                        If regexnonNumber.IsMatch(_dr("Fax Area Code").ToString) Then
                            AddValidationError("Fax Area Code", _PreviewTable.Columns("Fax Area Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Fax Area Code"), 0, True)
                        End If
                    End If
                    '########## Fax Area Code Ends Here ##########

                    '########## Fax No. Starts Here ##########
                    If _dr("Fax No.") <> "" Then
                        If regexnonNumber.IsMatch(_dr("Fax No.").ToString) Then
                            AddValidationError("Fax No.", _PreviewTable.Columns("Fax No.").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Fax No."), 0, True)
                        End If
                    End If
                    '########## Fax No. Ends Here ##########


                    '########## E-mail Address Starts Here ##########
                    If _dr("E-mail Address") <> "" Then

                        If regexEmailFormatChecking.IsMatch(_dr("E-mail Address").ToString) = False Then
                            AddValidationError("E-mail Address", _PreviewTable.Columns("E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Header", "", "E-mail Address"), 0, True)
                        ElseIf _dr("E-mail Address").ToString.IndexOf(",") <= 1 AndAlso _dr("E-mail Address").ToString.IndexOf(";") <= 1 AndAlso _dr("E-mail Address").ToString.Split("@"c).Length > 2 Then
                            AddValidationError("E-mail Address", _PreviewTable.Columns("E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Header", "", "E-mail Address"), 0, True)
                        End If

                    End If
                    '########## E-mail Address Ends Here ########## 

                    '########## Contact Person Starts Here ########## 
                    If _dr("Contact Person") <> "" Then
                        ' Spaces are removed before the check, so a contact name may contain
                        ' spaces but nothing else apart from letters and digits.
                        If regex.IsMatch(_dr("Contact Person").ToString.Replace(" ", "")) Then
                            AddValidationError("Contact Person", _PreviewTable.Columns("Contact Person").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Header", "", "Contact Person"), 0, True)
                        End If
                    End If
                    '########## Contact Person Ends Here ######## 

                    '########## Customer ID Starts Here ########## 
                    If _dr("Customer ID") <> "" Then
                        If regexnonNumber.IsMatch(_dr("Customer ID").ToString) Then
                            AddValidationError("Customer ID", _PreviewTable.Columns("Customer ID").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Customer ID"), 0, True)
                        End If
                    End If
                    '########## Customer ID Ends Here ######### 

                    '########## Total Amount Starts Here ##########
                    If _dr("Total Amount") <> "" Then
                        If Decimal.TryParse(_dr("Total Amount"), _headerAmountValue) = False Then
                            AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Header", "", "Total Amount"), 0, True)
                        Else
                            ' Decimal keeps the scale it was parsed with. So '10.500' renders as
                            ' '10.500' and fails the two-decimal rule, although it equals 10.5,
                            ' while '10.5' passes. The test looks for '.' in the rendered text.
                            If _headerAmountValue.ToString.IndexOf(".") > 0 Then '2nd decimal position
                                If _headerAmountValue.ToString.Substring(_headerAmountValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                    AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Header", "", "Total Amount"), 0, True)
                                End If
                            End If
                            ' A zero or negative total adds an error with the last argument set to
                            ' False, unlike the other header checks.
                            If _headerAmountValue <= 0 Then
                                AddValidationError("Total Amount", _PreviewTable.Columns("Total Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030110"), "Header", "", "Total Amount", "0"), 0, False)
                            End If
                        End If
                    End If
                    '########## Total Amount ends here ##########

                End If
                '########## Header record validation Ends here ##########


                '########## Record validation starts here ##########
                If Not _dr("File Type-P").ToString = "" Then
                    ' Only a non-empty record type is checked here. An empty one is reported by
                    ' ValidateMandatoryFields.
                    If _dr("File Type-P").ToString.ToUpper <> "P" Then
                        AddValidationError("File Type-P", _PreviewTable.Columns("File Type-P").Ordinal + 1, String.Format(MsgReader.GetString("E09030050"), "Record", recordNo + 1, "File Type-P", "'P'"), recordNo + 1, True)
                    End If
                End If


                '########## Transaction Code Type Starts Here ########## 
                If _dr("Transaction Type") <> "" Then
                    ' The accepted transaction types are 1 to 7 and A. Any other non-empty value
                    ' adds an error.
                    Select Case _dr("Transaction Type")
                        Case "1", "2", "3", "4", "5", "6", "7", "A"
                        Case Else
                            AddValidationError("Transaction Type", _PreviewTable.Columns("Transaction Type").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", recordNo + 1, "Transaction Type"), recordNo + 1, True)
                    End Select
                End If

                ' For types 3 and 4, the branch code must be present and must start with the
                ' literal prefix tested here.
                If _dr("Transaction Type") <> "" AndAlso (_dr("Transaction Type") = "3" Or _dr("Transaction Type") = "4") Then
                    If (_dr("Beneficiary Bank Branch IFSC Code") = "") OrElse _dr("Beneficiary Bank Branch IFSC Code").ToString.StartsWith("BOTM") = False Then
                        AddValidationError("Beneficiary Bank Branch IFSC Code", _PreviewTable.Columns("Beneficiary Bank Branch IFSC Code").Ordinal + 1, String.Format(MsgReader.GetString("E09050061"), "Record", recordNo + 1, "Beneficiary Bank Branch IFSC Code", "Transaction Type is '3' or '4'"), recordNo + 1, True)
                    End If
                End If

                ' Runs for every row. An empty code has no characters to match, so it passes this
                ' check.
                If regex.IsMatch(_dr("Beneficiary Bank Branch IFSC Code").ToString) Then
                    AddValidationError("Beneficiary Bank Branch IFSC Code", _PreviewTable.Columns("Beneficiary Bank Branch IFSC Code").Ordinal + 1, String.Format(MsgReader.GetString("E09060020"), "Record", recordNo + 1, "Beneficiary Bank Branch IFSC Code"), recordNo + 1, True)
                End If

                If _dr("Beneficiary A/C No.") <> "" Then
                    ' For type 3, the beneficiary account may hold at most 6 characters.
                    If _dr("Transaction Type") = "3" Then
                        If _dr("Beneficiary A/C No.").ToString.Length > 6 Then
                            AddValidationError("Beneficiary A/C No.", _PreviewTable.Columns("Beneficiary A/C No.").Ordinal + 1, String.Format(MsgReader.GetString("E09020040"), "Record", recordNo + 1, "Beneficiary A/C No.", "6 digits"), recordNo + 1, True)
                        End If
                    End If
                End If
                '########## Transaction Code Type Ends Here ##########

                '########## Transaction Amount Starts Here ########## 
                If _dr("Transaction Amount") <> "" Then
                    If Decimal.TryParse(_dr("Transaction Amount").ToString, _headerAmountValue) = False Then
                        AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Transaction Amount"), recordNo + 1, True)
                    Else
                        ' Non-positive amounts are reported only when the data is not
                        ' consolidated, and then with the last argument False.
                        ' ConversionValidation handles consolidated rows.
                        If IsConsolidated = False And _headerAmountValue <= 0 Then
                            AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050080"), "Record", recordNo + 1, "Transaction Amount"), recordNo + 1, False)
                        End If
                        If _headerAmountValue.ToString.IndexOf(".") > 0 Then '2nd decimal position
                            If _headerAmountValue.ToString.Substring(_headerAmountValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", recordNo + 1, "Transaction Amount"), recordNo + 1, True)
                            End If
                        End If
                        ' Type 1 amounts below the sample minimum fail. With no sample value the
                        ' minimum is 0, so any non-negative amount passes this check.
                        If _dr("Transaction Type") = "1" Then
                            If _headerAmountValue < _ref25DataAmountValue Then
                                AddValidationError("Transaction Amount", _PreviewTable.Columns("Transaction Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050073"), "Record", recordNo + 1, "Transaction Amount", _ref25DataAmountValue, "'Transaction Type' is '1'"), recordNo + 1, True)
                            End If
                        End If
                    End If
                End If
                '########## Transaction Amount Ends Here ######### 

                If _dr("Notice By") <> "" Then
                    Dim noticeBy As String = _dr("Notice By").ToString
                    ' Only the two-digit codes '01' to '04' pass, so '1' without its leading zero
                    ' is rejected.
                    Select Case noticeBy
                        Case "01", "02", "03", "04"
                        Case Else
                            AddValidationError("Notice By", _PreviewTable.Columns("Notice By").Ordinal + 1, String.Format(MsgReader.GetString("E09030101"), "Record", recordNo + 1, _dr("Notice By").ToString, "Notice By"), recordNo + 1, True)
                    End Select
                End If

                ' Applies even to an empty value, which has no non-digit to match and so passes.
                If regexnonNumber.IsMatch(_dr("Beneficiary Fax Area Code").ToString) Then
                    AddValidationError("Beneficiary Fax Area Code", _PreviewTable.Columns("Beneficiary Fax Area Code").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Beneficiary Fax Area Code"), recordNo + 1, True)
                End If

                '########## Applicant Mobile No. starts here ########## 
                If regexnonNumber.IsMatch(_dr("Applicant Mobile No").ToString) Then
                    AddValidationError("Applicant Mobile No", _PreviewTable.Columns("Applicant Mobile No").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Applicant Mobile No"), recordNo + 1, True)
                End If

                ' A filled mobile number must be exactly 10 characters. Together with the digit
                ' check above, that means exactly 10 digits.
                If IsNothingOrEmptyString(_dr("Applicant Mobile No")) = False Then
                    If _dr("Applicant Mobile No").ToString.Length <> 10 Then
                        AddValidationError("Applicant Mobile No", _PreviewTable.Columns("Applicant Mobile No").Ordinal + 1, String.Format(MsgReader.GetString("E09050041"), "Record", recordNo + 1, "Applicant Mobile No", 10), recordNo + 1, True)
                    End If
                End If


                '########## Applicant Mobile No. Ends Here ########## 

                '########## Applicant E-mail Address Start Here ##########
                If _dr("Applicant E-mail Address") <> "" Then
                    If regexEmailFormatChecking.IsMatch(_dr("Applicant E-mail Address").ToString) = False Then
                        AddValidationError("Applicant E-mail Address", _PreviewTable.Columns("Applicant E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030022"), "Record", recordNo + 1, "Applicant E-mail Address"), recordNo + 1, True)
                    End If
                    ' More than one '@', or '@@' after the first character, adds an error. So does
                    ' any ',' or ';', so only a single address is accepted here.
                    If _dr("Applicant E-mail Address").ToString.Split("@"c).Length > 2 OrElse _dr("Applicant E-mail Address").ToString.IndexOf("@@") > 0 Then
                        AddValidationError("Applicant E-mail Address", _PreviewTable.Columns("Applicant E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030023"), "Record", recordNo + 1, "Applicant E-mail Address"), recordNo + 1, True)
                    End If
                    If _dr("Applicant E-mail Address").ToString.Split(","c).Length > 1 OrElse _dr("Applicant E-mail Address").ToString.Split(";"c).Length > 1 Then
                        AddValidationError("Applicant E-mail Address", _PreviewTable.Columns("Applicant E-mail Address").Ordinal + 1, String.Format(MsgReader.GetString("E09030023"), "Record", recordNo + 1, "Applicant E-mail Address"), recordNo + 1, True)
                    End If
                End If
                '########## Applicant E-mail Address Ends Here ########## 


                '########## VAT Amount-P Starts Here ########## 
                If _dr("VAT Amount-P") <> "" Then
                    If Decimal.TryParse(_dr("VAT Amount-P").ToString, _headerAmountValue) = False Then
                        AddValidationError("VAT Amount-P", _PreviewTable.Columns("VAT Amount-P").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "VAT Amount-P"), recordNo + 1, True)
                    Else
                        If _headerAmountValue.ToString.IndexOf(".") > 0 Then '2nd decimal position
                            If _headerAmountValue.ToString.Substring(_headerAmountValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("VAT Amount-P", _PreviewTable.Columns("VAT Amount-P").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", recordNo + 1, "VAT Amount-P"), recordNo + 1, True)
                            End If
                        End If
                        ' VAT, discount and invoice amounts may be zero but not negative. They
                        ' share the two-decimal rule with the payment amount.
                        If _headerAmountValue < 0 Then
                            AddValidationError("VAT Amount-P", _PreviewTable.Columns("VAT Amount-P").Ordinal + 1, String.Format(MsgReader.GetString("E09020070"), "Record", recordNo + 1, "VAT Amount-P"), recordNo + 1, True)
                        End If
                    End If
                End If
                '########## VAT Amount-P Ends Here ########## 

                '########## Discount Amount Starts Here ########## 
                If _dr("Discount Amount") <> "" Then
                    If Decimal.TryParse(_dr("Discount Amount").ToString, _headerAmountValue) = False Then
                        AddValidationError("Discount Amount", _PreviewTable.Columns("Discount Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Discount Amount"), recordNo + 1, True)
                    Else
                        If _headerAmountValue.ToString.IndexOf(".") > 0 Then '2nd decimal position
                            If _headerAmountValue.ToString.Substring(_headerAmountValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Discount Amount", _PreviewTable.Columns("Discount Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", recordNo + 1, "Discount Amount"), recordNo + 1, True)
                            End If
                        End If
                        If _headerAmountValue < 0 Then
                            AddValidationError("Discount Amount", _PreviewTable.Columns("Discount Amount").Ordinal + 1, String.Format(MsgReader.GetString("E09020070"), "Record", recordNo + 1, "Discount Amount"), recordNo + 1, True)
                        End If
                    End If
                End If
                '########## Discount Amount Ends Here ########## 

                '########## Invoice Amount-P Starts Here ########## 
                If _dr("Invoice Amount-P") <> "" Then
                    If Decimal.TryParse(_dr("Invoice Amount-P").ToString, _headerAmountValue) = False Then
                        AddValidationError("Invoice Amount-P", _PreviewTable.Columns("Invoice Amount-P").Ordinal + 1, String.Format(MsgReader.GetString("E09030020"), "Record", recordNo + 1, "Invoice Amount-P"), recordNo + 1, True)
                    Else
                        If _headerAmountValue.ToString.IndexOf(".") > 0 Then '2nd decimal position
                            If _headerAmountValue.ToString.Substring(_headerAmountValue.ToString.IndexOf(".") + 1).Length > 2 Then
                                AddValidationError("Invoice Amount-P", _PreviewTable.Columns("Invoice Amount-P").Ordinal + 1, String.Format(MsgReader.GetString("E09050070"), "Record", recordNo + 1, "Invoice Amount-P"), recordNo + 1, True)
                            End If
                        End If
                        If _headerAmountValue < 0 Then
                            AddValidationError("Invoice Amount-P", _PreviewTable.Columns("Invoice Amount-P").Ordinal + 1, String.Format(MsgReader.GetString("E09020070"), "Record", recordNo + 1, "Invoice Amount-P"), recordNo + 1, True)
                        End If
                    End If
                End If
                '########## Invoice Amount-P Ends Here ########## 

                If _dr("Commission Charge To") <> "" Then
                    ' Only 'A' and 'B' pass; FormatOutput defaults an empty value to 'A'.
                    Select Case _dr("Commission Charge To")
                        Case "A", "B"
                        Case Else
                            AddValidationError("Commission Charge To", _PreviewTable.Columns("Commission Charge To").Ordinal + 1, String.Format(MsgReader.GetString("E09030100"), "Record", recordNo + 1, "Commission Charge To"), recordNo + 1, True)
                    End Select
                End If

                'Validating | in all fields and Header & Record
                For Each strKey As String In TblBankFields.Keys
                    ' A '|' inside any field would split that field into two columns of the
                    ' pipe-delimited output, so it is reported. Consolidate Field is excluded and
                    ' is never written to the file. The message says Header or Record according to
                    ' the template's Header flag.
                    If Not strKey.Equals("Consolidate Field", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not IsNothingOrEmptyString(_dr(strKey)) Then
                            If _dr(strKey).ToString.Contains("|") Then
                                AddValidationError(strKey, _PreviewTable.Columns(strKey).Ordinal + 1, String.Format(MsgReader.GetString("E09020100"), IIf(TblBankFields(strKey).Header, "Header", "Record"), recordNo + 1, strKey), recordNo + 1, True)
                            End If
                        End If
                    End If
                Next

                ' Every row, the first included, must repeat the first row's Account No exactly;
                ' the first row always matches itself.
                If Not _dr("Account No").ToString.Equals(Accountno) Then
                    AddValidationError("Account No", _PreviewTable.Columns("Account No").Ordinal + 1, String.Format(MsgReader.GetString("E09060012"), "Record", recordNo + 1, "Account No"), recordNo + 1, True)
                End If

                If Not _dr("Value Date").ToString.Equals(AccountHolderChecking) Then
                    ' One differing row is enough to clear the shared flag for this run.
                    _IsSameDateValue = False
                End If

                recordNo += 1
            Next
        Catch ex As Exception
            Throw New MagicException("Error on validating Records: " & ex.Message.ToString)
        End Try
    End Sub

    'Generate output format at here
    ''' <summary>
    ''' To generate the final txt file data format.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GenerateOutputFormat()

        ' Prepares rows for output. It converts amounts out of cents when the data model says so,
        ' fills empty VAT, discount and invoice amounts with '0.00', and sums Transaction Amount.
        ' It then numbers the records and writes the sum as every row's Total Amount before
        ' calling FormatOutput. An empty table is left unchanged.
        If _PreviewTable.Rows.Count = 0 Then
            Exit Sub
        End If


        Dim TransactionAmountTrailerValue As Decimal = 0
        Dim transactionTotalAmount As Decimal
        Dim rowCount As Integer = 0

        For Each _dr As DataRow In _PreviewTable.Rows

            rowCount += 1
            ' A row whose amount is missing or does not parse stops generation with a
            ' MagicException naming the one-based row. Earlier rows have already been converted by
            ' then, and later rows have not.
            If _dr("Transaction Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", rowCount, "Transaction Amount"))
            End If

            'Check Reference data Amount not null
            Dim _refFieldAmount As String = _dr("Transaction Amount").ToString
            Dim _refFieldAmountValue As Decimal = 0

            If Decimal.TryParse(_refFieldAmount, _refFieldAmountValue) = False Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", rowCount, "Transaction Amount"))
            End If


            '########## Transaction Amount Starts Here ########## 
            If Decimal.TryParse(_dr("Transaction Amount"), transactionTotalAmount) = True Then
                ' With IsAmountInCents, '12345' becomes 123.45. Otherwise the value is re-rendered
                ' from the parsed decimal. The running total below adds the converted value.
                If _DataModel.IsAmountInCents Then
                    _dr("Transaction Amount") = (transactionTotalAmount / 100).ToString
                Else
                    _dr("Transaction Amount") = transactionTotalAmount.ToString
                End If
            End If
            '########## Transaction Amount Ends Here ########## 

            '########## Discount Amount Starts Here ########## 
            If IsNothingOrEmptyString(_dr("Discount Amount")) = False Then
                If Decimal.TryParse(_dr("Discount Amount"), transactionTotalAmount) = True Then
                    If _DataModel.IsAmountInCents Then
                        _dr("Discount Amount") = (transactionTotalAmount / 100).ToString
                    Else
                        _dr("Discount Amount") = transactionTotalAmount.ToString
                    End If
                End If
            Else
                _dr("Discount Amount") = "0.00"
            End If
            '########## Discount Amount Ends Here ########## 

            '########## VAT Amount-P Starts Here ########## 
            If IsNothingOrEmptyString(_dr("VAT Amount-P")) = False Then
                If Decimal.TryParse(_dr("VAT Amount-P"), transactionTotalAmount) = True Then
                    If _DataModel.IsAmountInCents Then
                        _dr("VAT Amount-P") = (transactionTotalAmount / 100).ToString
                    Else
                        _dr("VAT Amount-P") = transactionTotalAmount.ToString
                    End If
                End If
            Else
                _dr("VAT Amount-P") = "0.00"
            End If
            '########## VAT Amount-P Ends Here ########## 

            '########## Invoice Amount-P Starts Here ########## 
            If IsNothingOrEmptyString(_dr("Invoice Amount-P")) = False Then
                If Decimal.TryParse(_dr("Invoice Amount-P"), transactionTotalAmount) = True Then
                    If _DataModel.IsAmountInCents Then
                        _dr("Invoice Amount-P") = (transactionTotalAmount / 100).ToString
                    Else
                        _dr("Invoice Amount-P") = transactionTotalAmount.ToString
                    End If
                End If
            Else
                _dr("Invoice Amount-P") = "0.00"
            End If
            '########## Invoice Amount-P Ends Here ########## 

            TransactionAmountTrailerValue += Convert.ToDecimal(_dr("Transaction Amount").ToString)

        Next _dr

        '_PreviewTable has been change

        Dim rowIndex As Integer = 1
        Dim ds As New DataSetHelper
        Dim dataSet As New DataSet("PreviewDataSet")

        Try
            rowIndex = 1
            For Each _dr As DataRow In _PreviewTable.Rows
                ' Sequence numbers are five digits, zero-padded: row 1 becomes '00001' and row 12
                ' becomes '00012'. Numbers past 99999 simply grow wider.
                _dr("Seq. No.-P") = rowIndex.ToString("0000#")
                rowIndex += 1
                ' The same total goes into every row, though GenerateHeader reads only the first
                ' one. Amounts of 100.5 and 20 give '120.50'.
                _dr("Total Amount") = FormatAmount(TransactionAmountTrailerValue)
            Next

            ' FormatOutput then fills the header defaults, reformats each amount to two decimals
            ' and applies the per-type clean-up.
            FormatOutput()

        Catch ex As Exception
            Throw New MagicException("Error while generating output records: " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow as GenerateOutputFormat, without the cents conversion. Amounts are
    ''' summed as they stand, and empty VAT, discount and invoice amounts become '0.00'. A missing
    ''' or unparsable Transaction Amount throws with the one-based row number.
    ''' </summary>
    Protected Overrides Sub GenerateOutputFormat1()

        If _PreviewTable.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim TransactionAmountTrailerValue As Decimal = 0

        Dim rowCount As Integer = 0

        For Each _dr As DataRow In _PreviewTable.Rows

            rowCount += 1
            If _dr("Transaction Amount") Is Nothing Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030200"), "Record ", rowCount, "Transaction Amount"))
            End If

            'Check Reference data Amount not null
            Dim _refFieldAmount As String = _dr("Transaction Amount").ToString
            Dim _refFieldAmountValue As Decimal = 0

            If Decimal.TryParse(_refFieldAmount, _refFieldAmountValue) = False Then
                Throw New MagicException(String.Format(MsgReader.GetString("E09030020"), "Record ", rowCount, "Transaction Amount"))
            End If

            TransactionAmountTrailerValue += Convert.ToDecimal(_dr("Transaction Amount").ToString)

            If IsNothingOrEmptyString(_dr("VAT Amount-P")) Then
                _dr("VAT Amount-P") = "0.00"
            End If

            If IsNothingOrEmptyString(_dr("Discount Amount")) Then
                _dr("Discount Amount") = "0.00"
            End If

            If IsNothingOrEmptyString(_dr("Invoice Amount-P")) Then
                _dr("Invoice Amount-P") = "0.00"
            End If

        Next _dr

        '_PreviewTable has been change

        Dim rowIndex As Integer = 1
        Dim ds As New DataSetHelper
        Dim dataSet As New DataSet("PreviewDataSet")

        Try
            rowIndex = 1
            For Each _dr As DataRow In _PreviewTable.Rows
                _dr("Seq. No.-P") = rowIndex.ToString("0000#")
                rowIndex += 1
                _dr("Total Amount") = FormatAmount(TransactionAmountTrailerValue)
            Next

            FormatOutput()

        Catch ex As Exception
            Throw New MagicException("Error while generating output records: " & ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    '''   OMAKASEFormatII does not have differant transaction type header/trailer consolidation.
    ''' </summary>
    ''' <param name="GroupByFields"></param>
    ''' <param name="ReferenceFields"></param>
    ''' <remarks></remarks>
    Public Overrides Sub GenerateConsolidatedData(ByVal GroupByFields As List(Of String), ByVal ReferenceFields As List(Of String), ByVal AppendText As List(Of String)) 'OMAKASEFormatII does not have differant transaction type header/trailer consolidation
        ' Merges payment rows that share the values of every group-by field into one row per
        ' group. It sums Transaction Amount and joins reference-field values, then replaces
        ' _PreviewTable with the merged rows and reruns formatting and all validations. With no
        ' group-by fields, nothing happens.
        If GroupByFields.Count <> 0 Then
            Dim _groupByItems() As String
            Dim _refItems(,) As String
            Dim _PaymentGroupByCriteria As String
            Dim _AllPaymentGroupByCriteria As New List(Of String)

            Dim _previousTotalPayment As Decimal
            Dim _consolidatedTotalPayment As Decimal

            ' When Consolidate Field is the only group key and is blank on every row,
            ' consolidation is switched off and the preview is left as it was.
            If GroupByFields.Count = 1 And GroupByFields.Contains("Consolidate Field") Then

                Dim consolidateField As Boolean = False

                For Each _dr As DataRow In _PreviewTable.Rows
                    If Not _dr("Consolidate Field").ToString.Trim = String.Empty Then
                        consolidateField = True
                        Exit For
                    End If
                Next

                If consolidateField = False Then
                    IsConsolidated = False
                    Exit Sub
                End If

            End If


            ' Both arrays get at least one slot, even for empty lists. The first reference slot is
            ' blanked so that later loops skip it when no reference field is given.
            ReDim _groupByItems(IIf(GroupByFields.Count = 0, 0, GroupByFields.Count - 1))
            ReDim _refItems(IIf(ReferenceFields.Count = 0, 0, ReferenceFields.Count - 1), 1)
            _refItems(0, 0) = ""
            _refItems(0, 1) = ""

            For i As Integer = 0 To GroupByFields.Count - 1
                _groupByItems(i) = GroupByFields(i)
            Next

            For i As Integer = 0 To ReferenceFields.Count - 1
                ' AppendText supplies one prefix per reference field, matched by position; a
                ' missing prefix is empty.
                If i < AppendText.Count Then
                    _refItems(i, 0) = AppendText(i)
                Else
                    _refItems(i, 0) = ""
                End If
                _refItems(i, 1) = ReferenceFields(i)
            Next

            _PaymentGroupByCriteria = String.Empty

            ' Holds one joined text per reference field, so at most 31 reference fields fit.
            Dim strTrailers(30) As String
            Dim PCount As Integer = 0

            Try

                '========= GROUPING LOGIC STARTS HERE ==========
                Dim col As DataColumn

                ' The view filters _PreviewTable itself, so edits made through it, or through
                ' firstRow, change the source rows.
                _consolidatedDataView = _PreviewTable.DefaultView
                _consolidatedData = New DataTable
                For Each col In _PreviewTable.Columns
                    ' Every column is recreated as String, to match the text values copied in.
                    _consolidatedData.Columns.Add(col.ColumnName, GetType(String))
                Next col

                For i As Integer = 0 To _groupByItems.GetUpperBound(0)
                    If _groupByItems(i).Trim.Length <> 0 Then
                        For Each strKey As String In TblBankFields.Keys
                            ' Requested names are matched to template keys ignoring case. Any name
                            ' that is still not a template key then stops consolidation with an
                            ' exception.
                            If strKey.ToUpper = _groupByItems(i).ToUpper Then
                                _groupByItems(i) = strKey
                            End If
                        Next strKey
                    End If
                Next

                For Each str As String In _groupByItems
                    If Not TblBankFields.ContainsKey(str) Then Throw New Exception("Group by field not defined in Master Template")
                Next str

                For Each dr As DataRow In _PreviewTable.Rows

                    ' Each row yields a filter such as F1 = 'x' AND F2 = 'y', built from its group
                    ' values with column names and quotes escaped. The '1=1' seed avoids a leading
                    ' AND and is stripped afterwards. Distinct filters are kept in first-seen
                    ' order, so groups come out in the order of their first row.
                    _PaymentGroupByCriteria = "1=1"
                    For Each strgroupby As String In _groupByItems
                        If IsNothingOrEmptyString(strgroupby) = False Then
                            _PaymentGroupByCriteria = String.Format("{0} AND {1} = '{2}'", _PaymentGroupByCriteria, EscapeSpecialCharsForColumnName(strgroupby), EscapeSingleQuote(dr(strgroupby).ToString))
                        End If
                    Next
                    'remove the first '1=1'
                    _PaymentGroupByCriteria = _PaymentGroupByCriteria.Replace("1=1 AND ", "")
                    _PaymentGroupByCriteria = _PaymentGroupByCriteria.Replace("1=1", "")
                    If Not _PaymentGroupByCriteria = "" Then
                        If _AllPaymentGroupByCriteria.IndexOf(_PaymentGroupByCriteria) = -1 Then
                            _AllPaymentGroupByCriteria.Add(_PaymentGroupByCriteria)
                        End If
                    End If
                Next dr


                For i As Integer = 0 To _refItems.GetUpperBound(0)
                    If _refItems(i, 1).Trim.Length <> 0 Then
                        For Each strKey As String In TblBankFields.Keys
                            If strKey.ToUpper = _refItems(i, 1).ToUpper Then
                                _refItems(i, 1) = strKey
                            End If
                        Next strKey
                    End If
                Next

                For i As Integer = 0 To _refItems.GetUpperBound(0)
                    If _refItems(i, 1).Trim.Length <> 0 Then
                        If Not TblBankFields.ContainsKey(_refItems(i, 1).ToString) Then Throw New Exception("Reference field not defined in Master Template")
                    End If
                Next
                _consolidatedTotalPayment = 0

                ' For each group, the filter selects its rows, and the first selected row becomes
                ' the template for the merged row.
                For Each _PaymentGroupByCriteria In _AllPaymentGroupByCriteria

                    '********** create Details DataRow
                    '************** apply the PaymentGroupByCriteria for _consLIdatedDeails

                    _consolidatedDataView.RowFilter = String.Empty
                    _consolidatedDataView.RowFilter = _PaymentGroupByCriteria
                    Dim firstRow As DataRow = _consolidatedDataView(0).Row

                    If _consolidatedDataView.Count > 0 Then

                        For i As Integer = 0 To _refItems.GetUpperBound(0)
                            If _refItems(i, 1) <> "" Then
                                ' Each reference text starts from its prefix, and every row's
                                ' value plus a comma is appended to it. The final comma is cut
                                ' when the merged row is filled, so prefix 'INV:' with values 'A'
                                ' and 'B' gives 'INV:A,B'.
                                strTrailers(i) = _refItems(i, 0).ToString
                            End If
                        Next

                        _previousTotalPayment = 0

                        For Each rowView As DataRowView In _consolidatedDataView

                            'Just in case this Payment amount is negative
                            If _isNegativePaymentOption Then
                                ' With the negative-payment option, each amount is negated in the
                                ' source row before it is summed, so amounts -50 and -25 give a
                                ' group total of 75.
                                rowView(_amountFieldName) = Convert.ToDecimal(rowView(_amountFieldName).ToString) * -1
                            End If

                            _previousTotalPayment += Convert.ToDecimal(rowView(_amountFieldName).ToString)

                            For i As Integer = 0 To _refItems.GetUpperBound(0)
                                If _refItems(i, 1).Trim.Length <> 0 Then
                                    '########## Apply Remark / Sender to Receiver Information Starts Here ########## 
                                    strTrailers(i) = strTrailers(i) & rowView(_refItems(i, 1).ToString) & ","
                                    '########## Apply Remark / Sender to Receiver Information Ends Here ########## 
                                End If
                            Next

                        Next

                    End If

                    Dim dr_T As DataRow = _consolidatedData.NewRow
                    ' The group total is written to the first source row as well as to the merged
                    ' row.
                    firstRow(_amountFieldName) = _previousTotalPayment.ToString

                    For Each strKey As String In TblBankFields.Keys

                        ' All template fields are copied from the group's first row. Values in
                        ' other fields of later rows are dropped unless those fields are listed as
                        ' reference fields.
                        dr_T(strKey) = firstRow(strKey)
                        'For TBML Format where Amount does not passing in the input file.
                        dr_T(_amountFieldName) = _previousTotalPayment.ToString

                    Next


                    For i As Integer = 0 To _refItems.GetUpperBound(0)
                        If _refItems(i, 1).Trim.Length <> 0 Then
                            ' The joined text replaces the first row's value for that field in the
                            ' merged row.
                            dr_T(_refItems(i, 1)) = strTrailers(i).Substring(0, strTrailers(i).Length - 1)


                        End If
                    Next

                    _consolidatedData.Rows.Add(dr_T)

                    _consolidatedTotalPayment += _previousTotalPayment

                Next
                _totalRecordCount = _PreviewTable.Rows.Count

                If _consolidatedData.Rows.Count > 0 Then

                    ' Header columns are copied from the original first row into the first merged
                    ' row. No. of Record becomes the number of groups and Total Amount the sum
                    ' over all groups, so 12 rows in 4 groups give 4.
                    _consolidatedData.Rows(0)("File Type-H") = _PreviewTable.Rows(0)("File Type-H").ToString
                    _consolidatedData.Rows(0)("Account No") = _PreviewTable.Rows(0)("Account No").ToString
                    _consolidatedData.Rows(0)("Value Date") = _PreviewTable.Rows(0)("Value Date").ToString
                    _consolidatedData.Rows(0)("No. of Record") = ((_consolidatedData.Rows.Count))
                    _consolidatedData.Rows(0)("Total Amount") = FormatAmount(_consolidatedTotalPayment)
                    _consolidatedData.Rows(0)("Debit Type") = _PreviewTable.Rows(0)("Debit Type").ToString
                    _consolidatedData.Rows(0)("Fax Area Code") = _PreviewTable.Rows(0)("Fax Area Code").ToString
                    _consolidatedData.Rows(0)("Fax No.") = _PreviewTable.Rows(0)("Fax No.").ToString
                    _consolidatedData.Rows(0)("E-mail Address") = _PreviewTable.Rows(0)("E-mail Address").ToString
                    _consolidatedData.Rows(0)("Contact Person") = _PreviewTable.Rows(0)("Contact Person").ToString
                    _consolidatedData.Rows(0)("Customer ID") = _PreviewTable.Rows(0)("Customer ID").ToString
                    _consolidatedData.Rows(0)("Batch ID") = _PreviewTable.Rows(0)("Batch ID").ToString
                    _consolidatedData.Rows(0)("Reserve-H") = _PreviewTable.Rows(0)("Reserve-H").ToString
                    ' FormatOutput later uses this count in place of a larger or equal No. of
                    ' Record.
                    _consolidatedRecordCount = _consolidatedData.Rows.Count

                    Dim rowIndex As Integer = 1
                    For Each _dr As DataRow In _consolidatedData.Rows
                        ' Merged rows are renumbered from '00001'.
                        _dr("Seq. No.-P") = rowIndex.ToString("0000#")
                        rowIndex += 1
                    Next

                    ' The original rows are discarded and a copy of the merged table becomes the
                    ' preview, so later steps see only merged rows.
                    _PreviewTable.Rows.Clear()
                    _PreviewTable = _consolidatedData.Copy

                Else
                    _consolidatedRecordCount = 0
                End If

                ' The existing errors describe the unmerged rows, so the list is emptied before
                ' the validations run again.
                ValidationErrors.Clear() 'No Validation for this Class on Edit

                '####### Generating Format #######

                GenerateHeader()
                ' The order matters. FormatOutput fills defaults and clears fields before
                ' ValidateDataLength, ValidateMandatoryFields and Validate inspect them.
                ' ConversionValidation runs last, on the reformatted amounts.
                GenerateTrailer()
                FormatOutput()
                ValidateDataLength()
                ValidateMandatoryFields()
                Validate()
                ConversionValidation()

            Catch ex As Exception
                ' Failures inside, including an unknown group or reference field, surface as a
                ' plain Exception carrying the inner message.
                Throw New Exception("Error on Consolidating records : " & ex.Message.ToString)
            End Try
        End If
    End Sub

    Public Overrides Function GenerateFile(ByVal _userName As String, ByVal _sourceFile As String, ByVal _outputFile As String, ByVal _objMaster As Object) As Boolean
        ' Writes the header line, then one pipe-separated line per row with fields in
        ' _fieldsPaymentRecord order, and saves the text to _outputFile. When the template asks
        ' for encryption, the caller's path receives an armored gpg file instead. It returns True
        ' on success, and failures throw.
        Dim filepath As String = String.Empty
        Dim PaymentOutput As String = String.Empty
        Dim AllOutput As String = String.Empty
        Dim rowcount As Integer = 0
        Dim lastrow As Integer = _PreviewTable.Rows.Count - 1
        Dim strMasterTemplate As String
        Dim strMasterTemplateNonFixed As MasterTemplateNonFixed

        ' The exact type is compared, so a class derived from MasterTemplateNonFixed is rejected.
        If _objMaster.GetType Is GetType(MasterTemplateNonFixed) Then
            strMasterTemplateNonFixed = CType(_objMaster, MasterTemplateNonFixed)
        Else
            Throw New MagicException("Invalid master Template")
        End If

        ' The enclosure character wraps only non-empty values, and empty ones are written bare.
        ' With '"' as the enclosure, fields 'A', '' and 'B' give "A"||"B".
        If IsNothingOrEmptyString(strMasterTemplateNonFixed.EnclosureCharacter) Then
            strMasterTemplate = ""
        Else
            strMasterTemplate = strMasterTemplateNonFixed.EnclosureCharacter.Trim
        End If

        Dim outputPath As String
        Try

            GenerateHeader()
            AllOutput = _Header

            For Each dr As DataRow In _PreviewTable.Rows
                PaymentOutput = ""

                ' A row whose File Type-P is not exactly 'P' adds an empty line rather than being
                ' dropped.
                If dr("File Type-P").ToString = "P" Then

                    If dr("Transaction Amount").ToString <> "" Then
                        ' The amount becomes unsigned with two decimals, so '-1234.567' is written
                        ' as '1234.57'. A value that does not convert raises FormatException,
                        ' which is reported below with the one-based row number.
                        dr("Transaction Amount") = (Math.Abs(Math.Round(Convert.ToDecimal(dr("Transaction Amount")), 2))).ToString("############0.00")
                    End If

                    For Each strFieldPayment As String In _fieldsPaymentRecord
                        If dr(strFieldPayment).ToString = "" Then
                            PaymentOutput &= IIf(PaymentOutput = "", "", "|") & dr(strFieldPayment).ToString

                        Else
                            PaymentOutput &= IIf(PaymentOutput = "", "", "|") & strMasterTemplate & dr(strFieldPayment).ToString & strMasterTemplate

                        End If
                    Next
                End If
                ' No line break follows the last row. With an empty table the loop never runs, and
                ' the output is only the header's line break.
                AllOutput &= PaymentOutput & IIf(rowcount = lastrow, "", vbNewLine)

                rowcount += 1
            Next

            outputPath = _outputFile
            If strMasterTemplateNonFixed.EncryptCustomerOutputFile Then
                If _outputFile.Length > strMasterTemplateNonFixed.CustomerOutputExtension.Length Then
                    ' With encryption, the plain text is first written under a derived name:
                    ' 'pay.txt' with extension 'txt' becomes 'payFYI.txt', which leaves the
                    ' caller's path free for the encrypted file. The cut assumes the path ends in
                    ' '.' plus the extension.
                    _outputFile = _outputFile.Substring(0, _outputFile.Length - (strMasterTemplateNonFixed.CustomerOutputExtension.Length + 1)) & "FYI." & strMasterTemplateNonFixed.CustomerOutputExtension
                Else
                    ' A path no longer than the extension is replaced outright, so 'txt' becomes
                    ' 'FYI.txt'.
                    _outputFile = "FYI." & strMasterTemplateNonFixed.CustomerOutputExtension
                End If
            End If
            SaveTextToFile(AllOutput, _outputFile)
            If strMasterTemplateNonFixed.EncryptCustomerOutputFile Then
                ' The plain-text file is deleted once gpg has finished, whether or not it wrote
                ' the encrypted output to the original path.
                Try
                    EncryptOmakase(GnuPG147, _outputFile, outputPath)
                Finally
                    Dim fi As New FileInfo(_outputFile)
                    If fi.Exists Then
                        fi.Delete()
                    End If
                End Try
            End If

            Return True

        Catch ex As FormatException
            ' rowcount points at the row being formatted when the conversion fails, hence the plus
            ' one.
            Throw New MagicException(String.Format("Record: {0} Amount Field has invalid numeric value", rowcount + 1))

        Catch ex As Exception
            Throw New Exception("Error on file generation: " & ex.Message.ToString)

        End Try

    End Function
    ''' <summary>
    '''   OMAKASE generate amount formatting to overwrite "#0.00"
    ''' </summary>
    ''' <param name="amount"></param>
    ''' <returns>Formatted amount</returns>
    ''' <remarks></remarks>
    Private Function FormatAmount(ByVal amount As Decimal) As String
        ' Pads an amount to two decimals unless it already has more, in which case it is left as
        ' it is. So 100 gives '100.00', 12.5 gives '12.50' and 12.345 stays '12.345'. The choice
        ' rests on Decimal.ToString, which keeps the parsed scale, and on finding '.' in that
        ' text.
        Dim FormattedAmount As String = String.Empty
        If amount.ToString.IndexOf(".") > 0 Then 'Do string manipulation only when amount value contain . 
            If amount.ToString.Substring(amount.ToString.IndexOf(".") + 1).Length <= 2 Then
                FormattedAmount = amount.ToString("#0.00")
            Else
                FormattedAmount = amount
            End If
        Else
            FormattedAmount = amount.ToString("#0.00")
        End If
        Return FormattedAmount
    End Function

    ''' <summary>
    '''   OMAKASE amount field checking of empty value and length
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ConversionValidation()
        ' Checks every row's Transaction Amount after formatting. For consolidated data, a zero or
        ' negative amount adds an error. Otherwise such an amount, or a negative header total on
        ' the first row, only sets _ErrorAtMandatoryField. An amount longer than the template's
        ' DataLength also sets that flag. Rows whose amount does not parse are skipped entirely.
        Dim _ref25DataAmountValue As Decimal = 0
        Dim _10AmountValue As Decimal = 0
        Dim recordNo As Integer = 0

        ' The header total is read from the first row, so this call throws when the table has no
        ' rows.
        Decimal.TryParse(_PreviewTable.Rows(0)("Total Amount"), _10AmountValue)

        For Each dr As DataRow In _PreviewTable.Rows
            If Decimal.TryParse(dr(_amountFieldName), _ref25DataAmountValue) Then
                If IsConsolidated Then
                    If _ref25DataAmountValue <= 0 Then
                        AddValidationError(_amountFieldName, _PreviewTable.Columns(_amountFieldName).Ordinal + 1, String.Format(MsgReader.GetString("E09050082"), "Record", recordNo + 1, _amountFieldName), recordNo + 1, True)
                    End If
                Else
                    If recordNo = 0 And _10AmountValue < 0 Then
                        _ErrorAtMandatoryField = True 'this cause the amount validation not working when No. of record is not >= 1 
                    End If

                    If _ref25DataAmountValue <= 0 Then
                        _ErrorAtMandatoryField = True
                    End If

                End If

                'Have to be 2 section to avoid stop system running.

                If dr(_amountFieldName).ToString.Length > TblBankFields(_amountFieldName).DataLength Then
                    ' Length is measured on the formatted text, so '1234.50' counts seven
                    ' characters, the point included.
                    _ErrorAtMandatoryField = True
                End If

            End If
            recordNo += 1
        Next
    End Sub
    ''' <summary>
    ''' Setup the payment data table colunm and rows.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetupPTable()
        ' Column ID comes first, then the thirty payment columns in output order, all typed as
        ' String.
        _tblPayment = New DataTable("TPayment")
        _tblPayment.Columns.Add(New DataColumn("ID", GetType(String)))
        For Each f As String In _fieldsPaymentRecord
            _tblPayment.Columns.Add(New DataColumn(f, GetType(String)))
        Next
    End Sub

    ''' <summary>
    '''   Encryption
    ''' </summary>
    ''' <param name="GnuPg147"></param>
    ''' <param name="argInputFile"></param>
    ''' <param name="argOutputFile"></param>
    ''' <remarks></remarks>
    Private Sub EncryptOmakase(ByVal GnuPg147 As String, ByVal argInputFile As String, ByVal argOutputFile As String)

        ' gpg runs with its home directory set to the folder holding the executable, so it uses
        ' the keyring found there. The command encrypts argInputFile for the fixed recipient named
        ' in it, with ASCII armor, and writes argOutputFile. The shape is --homedir "dir" --output
        ' "out" -er recipient --armor "in".
        Dim gnupgloc As String = System.IO.Path.GetDirectoryName(GnuPg147)
        Dim strCommand As String = " --output " & """" & argOutputFile & """" & " -er OmakaseIndia " & " --armor " & """" & argInputFile & """"
        strCommand = "--homedir " & """" & gnupgloc & """" & strCommand

        ' Waits with no timeout. A non-zero exit code throws, and the process handle is released
        ' either way.
        Dim gpgProcess As Process = Process.Start(GnuPg147, strCommand)
        Try
            gpgProcess.WaitForExit()
            If gpgProcess.ExitCode <> 0 Then
                Throw New Exception("Failed to encrypt output file!")
            End If
        Finally
            gpgProcess.Close()
            gpgProcess.Dispose()
        End Try

    End Sub

    ''' <summary>
    '''   Replace all the prohibited special characters
    ''' </summary>
    ''' <param name="fieldstr"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function ReplaceNonPermitCharWithSpace(ByVal fieldstr As String) As String
        ' Each listed character is replaced by a space, so the length never changes and
        ' field-width checks still hold. ':', '-', '.', ',' and '/' are not listed and pass
        ' through, so 'A&B_C' becomes 'A B C'. The list includes '|', so cleaned fields cannot
        ' split an output column.
        Dim nonPermitChar() As Char = {"{"c, "}"c, "!"c, "@"c, "$"c, "#"c, "%"c, "^"c, "&"c, "*"c, "="c, "~"c, "<"c, ">"c, ";"c, """"c, "\"c, "["c, "]"c, "|"c, "_"c}
        Dim strNewString As String = String.Empty
        strNewString = fieldstr
        For i As Short = 0 To nonPermitChar.Length - 1
            strNewString = strNewString.Replace(nonPermitChar(i), " "c)
        Next
        Return strNewString
    End Function

#End Region

End Class
