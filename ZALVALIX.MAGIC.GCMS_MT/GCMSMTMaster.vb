' Holds master data for remittance entry as in-memory tables. Currencies, settlement accounts,
' beneficiary customers and banks, transaction templates and bank charges live in one DataSet,
' while the sector and exchange-method choices are lists kept outside it. Callers construct the
' object with a charges type, then feed it one comma-separated line at a time through the Populate
' methods. Apart from currency in its populate-once mode, each of these splits the line, checks
' the field count against a constant and copies the fields into columns by position. Most Get
' methods then search the tables by trimmed text and return the first matching DataRow or Nothing,
' while the P properties expose the tables, key columns and limits. The Populate and lookup
' methods rethrow errors as MagicException, whose message is a resource string from the supplied
' ResourceManager or the underlying error's message.
Imports System.Resources
Imports System.Text.RegularExpressions
Imports ZALVALIX.MAGIC.Common

Public Class GCMSMTMaster
    Private Const MAX_NO_LEN As Integer = 34
    ''' <summary>
    ''' Width of one name, message or address line; GetDetailLine cuts a packed block into slices of
    ''' this width.
    ''' </summary>
    Private Const MAX_NAME_LEN As Integer = 35
    ''' <summary>
    ''' Four lines of 35 characters, so 140; the beneficiary and message limits below use the same
    ''' product, and GetDetailLine's slots 1 to 4 cover exactly this span.
    ''' </summary>
    Private Const MAX_INTERMEDIARY_LEN As Integer = 4 * MAX_NAME_LEN
    Private Const MAX_BENEFICIARY_LEN As Integer = 4 * MAX_NAME_LEN
    Private Const MAX_BENEFICIARY_MSG_LEN As Integer = 4 * MAX_NAME_LEN
    ''' <summary>
    ''' 105 is three 35-character lines, the same as the number of BeneficiaryRemitInfo columns in
    ''' the template table.
    ''' </summary>
    Private Const MAX_BENEFICIARY_INFO_LEN As Integer = 105
    ''' <summary>
    ''' Field counts each input line must have. Each equals the number of columns the constructor
    ''' adds to the matching table: 11 beneficiary customer, 8 beneficiary bank, 47 template, 1
    ''' currency and 12 settlement. The Populate methods copy field i into column i, so these must
    ''' stay equal.
    ''' </summary>
    Private Const MAX_BENE_CUST_TEMPLATE_CNT As Integer = 11
    Private Const MAX_BENE_BANK_TEMPLATE_CNT As Integer = 8
    Private Const MAX_TEMPLATE_CNT As Integer = 47
    Private Const MAX_CURR_TEMPLATE_CNT As Integer = 1
    Private Const MAX_SETT_TEMPLATE_CNT As Integer = 12
    Private Const MAX_SAVED_TEMPLATE_CNT As Integer = 19

#Region " Declarations "
    ''' <summary>
    ''' Owns six tables; the table properties and Get methods find them by name, so renaming a table
    ''' in the constructor breaks those lookups.
    ''' </summary>
    Private GCMSMTMasterDS As DataSet
    Private CurrencyDT, SettlementDT, BeneficiaryCustDT As DataTable
    Private BeneficiaryBankDT, TransactionTemplateDT As DataTable
    Private BankChargesDT As DataTable
    Private Currency0DecimalDT, Currency3DecimalDT As DataTable
    ''' <summary>
    ''' These two lists are built in the constructor but never added to the DataSet, so their
    ''' properties return the fields directly.
    ''' </summary>
    Private SectorSelectionDT As New DataTable
    Private ExchangeMethodDT As New DataTable
#End Region

#Region " Property "
    '-----------------------------Format Lengths-------------
    Public ReadOnly Property PMaxNoLength() As Integer
        Get
            Return MAX_NO_LEN
        End Get
    End Property
    Public ReadOnly Property PMaxNameLength() As Integer
        Get
            Return MAX_NAME_LEN
        End Get
    End Property
    Public ReadOnly Property PMaxIntermediaryLength() As Integer
        Get
            Return MAX_INTERMEDIARY_LEN
        End Get
    End Property
    Public ReadOnly Property PMaxBeneficiaryLength() As Integer
        Get
            Return MAX_BENEFICIARY_LEN
        End Get
    End Property
    Public ReadOnly Property PMaxBeneficiaryMsgLength() As Integer
        Get
            Return MAX_BENEFICIARY_MSG_LEN
        End Get
    End Property
    Public ReadOnly Property PMaxBeneficiaryInfoLength() As Integer
        Get
            Return MAX_BENEFICIARY_INFO_LEN
        End Get
    End Property

    Public ReadOnly Property PMaxBeneficiaryCustCnt() As Integer
        Get
            Return MAX_BENE_CUST_TEMPLATE_CNT
        End Get
    End Property
    Public ReadOnly Property PMaxBeneficiaryBankCnt() As Integer
        Get
            Return MAX_BENE_BANK_TEMPLATE_CNT
        End Get
    End Property
    Public ReadOnly Property PMaxTemplateCnt() As Integer
        Get
            Return MAX_TEMPLATE_CNT
        End Get
    End Property
    Public ReadOnly Property PMaxSettlementCnt() As Integer
        Get
            Return MAX_SETT_TEMPLATE_CNT
        End Get
    End Property

    Public ReadOnly Property PMaxSavedTemplateCnt() As Integer
        Get
            Return MAX_SAVED_TEMPLATE_CNT
        End Get
    End Property
    ''' <summary>
    ''' Declared with no return type, so it yields an Object holding 1; PopuplateCurrencyRow
    ''' compares it with an Integer array length.
    ''' </summary>
    Public ReadOnly Property PMaxCurrencyCnt()
        Get
            Return MAX_CURR_TEMPLATE_CNT
        End Get
    End Property
    ''' <summary>
    ''' The table properties return the live tables the Populate methods fill, so rows added later
    ''' show up through a table already handed out.
    ''' </summary>
    Public ReadOnly Property PCurrencyDT() As DataTable
        Get
            Return GCMSMTMasterDS.Tables("CurrencyMaster")
        End Get
    End Property
    Public ReadOnly Property PSettlementDT() As DataTable
        Get
            Return GCMSMTMasterDS.Tables("SettlementMaster")
        End Get
    End Property

    Public ReadOnly Property PBeneficiaryCustDT() As DataTable
        Get
            Return GCMSMTMasterDS.Tables("BeneficiaryCustMaster")
        End Get
    End Property

    Public ReadOnly Property PBeneficiaryBankDT() As DataTable
        Get
            Return GCMSMTMasterDS.Tables("BeneficiaryBankMaster")
        End Get
    End Property

    Public ReadOnly Property PTransactionTemplateDT() As DataTable
        Get
            Return GCMSMTMasterDS.Tables("TransactionTemplateMaster")
        End Get
    End Property
    ''' <summary>
    ''' Indexing a column collection by name yields Nothing when that column does not exist.
    ''' </summary>
    Public ReadOnly Property PTemplateID() As DataColumn
        Get
            Return GCMSMTMasterDS.Tables("TransactionTemplateMaster").Columns("TemplateID")
        End Get
    End Property


    Public ReadOnly Property PBeneBankAndBranchName() As DataColumn
        Get
            Return GCMSMTMasterDS.Tables("BeneficiaryBankMaster").Columns("BankAndBranchName")
        End Get
    End Property

    Public ReadOnly Property PBeneAccountNoAndName() As DataColumn
        Get
            Return GCMSMTMasterDS.Tables("BeneficiaryCustMaster").Columns("AccountNoAndName")
        End Get
    End Property

    Public ReadOnly Property PSettlementAccAndName() As DataColumn
        Get
            Return GCMSMTMasterDS.Tables("SettlementMaster").Columns("AccountNoAndName")
        End Get
    End Property
    Public ReadOnly Property PBankChargesDT() As DataTable
        Get
            Return GCMSMTMasterDS.Tables("BankCharges")
        End Get
    End Property
    Public ReadOnly Property PExchangeMethodDT() As DataTable
        Get
            Return ExchangeMethodDT
        End Get
    End Property
    Public ReadOnly Property PSectorSelectionDT() As DataTable
        Get
            Return SectorSelectionDT
        End Get
    End Property
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Builds every table schema and fills the fixed choice lists. ChargesType "0" gives charge
    ''' codes blank, OUR and SHA; any other value, including Nothing, gives blank, BEN, OUR and SHA.
    ''' </summary>
    Public Sub New(ByVal ChargesType As String)
        GCMSMTMasterDS = New DataSet("GCMSMTMaster")

        CurrencyDT = New DataTable("CurrencyMaster")
        SettlementDT = New DataTable("SettlementMaster")
        BeneficiaryCustDT = New DataTable("BeneficiaryCustMaster")
        BeneficiaryBankDT = New DataTable("BeneficiaryBankMaster")
        TransactionTemplateDT = New DataTable("TransactionTemplateMaster")
        BankChargesDT = New DataTable("BankCharges")

        ' The names given to these tables are the keys the properties and Get methods use through
        ' Tables(name).
        GCMSMTMasterDS.Tables.Add(CurrencyDT)
        GCMSMTMasterDS.Tables.Add(SettlementDT)
        GCMSMTMasterDS.Tables.Add(BeneficiaryCustDT)
        GCMSMTMasterDS.Tables.Add(BeneficiaryBankDT)
        GCMSMTMasterDS.Tables.Add(TransactionTemplateDT)
        GCMSMTMasterDS.Tables.Add(BankChargesDT)

        CurrencyDT.Columns.Add("CurrencyCode", GetType(String))

        ' Column order is the input field order. Inserting, removing or reordering a column here
        ' shifts every later field of a line, and the matching count constant must change with it.
        SettlementDT.Columns.Add("AccountNoAndName", GetType(String))
        SettlementDT.Columns.Add("AccountNo", GetType(String))
        SettlementDT.Columns.Add("AccountName1", GetType(String))
        SettlementDT.Columns.Add("AccountName2", GetType(String))
        SettlementDT.Columns.Add("AccountName3", GetType(String))
        SettlementDT.Columns.Add("AccountName4", GetType(String))
        SettlementDT.Columns.Add("CurrencyCode", GetType(String))
        SettlementDT.Columns.Add("BankCode", GetType(String))
        SettlementDT.Columns.Add("Bank", GetType(String))
        SettlementDT.Columns.Add("Branch", GetType(String))
        SettlementDT.Columns.Add("BankAddress1", GetType(String))
        SettlementDT.Columns.Add("BankAddress2", GetType(String))

        BeneficiaryCustDT.Columns.Add("AccountNoAndName", GetType(String))
        BeneficiaryCustDT.Columns.Add("AccountNo", GetType(String))
        BeneficiaryCustDT.Columns.Add("AccountName1", GetType(String))
        BeneficiaryCustDT.Columns.Add("AccountName2", GetType(String))
        BeneficiaryCustDT.Columns.Add("AccountName3", GetType(String))
        BeneficiaryCustDT.Columns.Add("AccountName4", GetType(String))
        BeneficiaryCustDT.Columns.Add("BankName", GetType(String))
        BeneficiaryCustDT.Columns.Add("BranchName", GetType(String))
        BeneficiaryCustDT.Columns.Add("BankAddressLine1", GetType(String))
        BeneficiaryCustDT.Columns.Add("BankAddressLine2", GetType(String))
        BeneficiaryCustDT.Columns.Add("BankMasterCode", GetType(String))


        ' BankMasterCode ends up at index 5, which PopuplateBeneficiaryBankRow checks by position
        ' rather than by name.
        BeneficiaryBankDT.Columns.Add("BankAndBranchName", GetType(String))
        BeneficiaryBankDT.Columns.Add("BankName", GetType(String))
        BeneficiaryBankDT.Columns.Add("BranchName", GetType(String))
        BeneficiaryBankDT.Columns.Add("BankAddress1", GetType(String))
        BeneficiaryBankDT.Columns.Add("BankAddress2", GetType(String))
        BeneficiaryBankDT.Columns.Add("BankMasterCode", GetType(String))
        BeneficiaryBankDT.Columns.Add("SwiftBIC", GetType(String))
        BeneficiaryBankDT.Columns.Add("NCC", GetType(String))

        ' Template columns total 47. They break down into 12 header fields, 8 intermediary bank
        ' fields, 8 beneficiary bank fields, 5 account and name fields, 8 message and remittance
        ' fields, and 6 charges fields, matching MAX_TEMPLATE_CNT.
        TransactionTemplateDT.Columns.Add("TemplateID", GetType(String))
        TransactionTemplateDT.Columns.Add("SettlementAccNo", GetType(String))
        TransactionTemplateDT.Columns.Add("SettlementAccName1", GetType(String))
        TransactionTemplateDT.Columns.Add("SettlementAccName2", GetType(String))
        TransactionTemplateDT.Columns.Add("SettlementAccName3", GetType(String))
        TransactionTemplateDT.Columns.Add("SettlementAccName4", GetType(String))
        TransactionTemplateDT.Columns.Add("CustomerRef", GetType(String))
        TransactionTemplateDT.Columns.Add("SectorSelection", GetType(String))
        TransactionTemplateDT.Columns.Add("Currency", GetType(String))
        TransactionTemplateDT.Columns.Add("RemitAmount", GetType(String))
        TransactionTemplateDT.Columns.Add("ExchangeMethod", GetType(String))
        TransactionTemplateDT.Columns.Add("ContractNo", GetType(String))

        TransactionTemplateDT.Columns.Add("IntermediaryBank", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBranch", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBankAddress1", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBankAddress2", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBankMasterCode", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBankOption", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBankSWIFTBIC", GetType(String))
        TransactionTemplateDT.Columns.Add("IntermediaryBankNCC", GetType(String))

        TransactionTemplateDT.Columns.Add("BeneficiaryBank", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBranch", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBankAddress1", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBankAddress2", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBankMasterCode", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBankOption", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBankSWIFTBIC", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryBankNCC", GetType(String))

        TransactionTemplateDT.Columns.Add("BeneficiaryAccNo", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryName1", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryName2", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryName3", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryName4", GetType(String))

        TransactionTemplateDT.Columns.Add("BeneficiaryMsg1", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryMsg2", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryMsg3", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryMsg4", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryRemitPurpose", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryRemitInfo1", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryRemitInfo2", GetType(String))
        TransactionTemplateDT.Columns.Add("BeneficiaryRemitInfo3", GetType(String))

        TransactionTemplateDT.Columns.Add("BankCharges", GetType(String))
        TransactionTemplateDT.Columns.Add("ChargesAcc", GetType(String))
        TransactionTemplateDT.Columns.Add("ChargesAccName1", GetType(String))
        TransactionTemplateDT.Columns.Add("ChargesAccName2", GetType(String))
        TransactionTemplateDT.Columns.Add("ChargesAccName3", GetType(String))
        TransactionTemplateDT.Columns.Add("ChargesAccName4", GetType(String))

        BankChargesDT.Columns.Add("BankChargesDesc", GetType(String))
        BankChargesDT.Columns.Add("BankChargesCode", GetType(String))

        ' Row 0 of each fixed list is blank, so a lookup of an empty value finds it; for example,
        ' GetBankChargesDTRow("") returns this row.
        BankChargesDT.Rows.Add(BankChargesDT.NewRow())
        BankChargesDT.Rows(0).Item("BankChargesDesc") = ""
        BankChargesDT.Rows(0).Item("BankChargesCode") = ""

        ' Rows are written by fixed index, which works only because each NewRow is added just
        ' before its index is used.
        If (ChargesType = "0") Then
            BankChargesDT.Rows.Add(BankChargesDT.NewRow())
            BankChargesDT.Rows(1).Item("BankChargesDesc") = "Applicant(OUR)"
            BankChargesDT.Rows(1).Item("BankChargesCode") = "OUR"
            BankChargesDT.Rows.Add(BankChargesDT.NewRow())
            BankChargesDT.Rows(2).Item("BankChargesDesc") = "Share(SHA)"
            BankChargesDT.Rows(2).Item("BankChargesCode") = "SHA"
        Else
            BankChargesDT.Rows.Add(BankChargesDT.NewRow())
            BankChargesDT.Rows(1).Item("BankChargesDesc") = "Beneficiary(BEN)"
            BankChargesDT.Rows(1).Item("BankChargesCode") = "BEN"
            BankChargesDT.Rows.Add(BankChargesDT.NewRow())
            BankChargesDT.Rows(2).Item("BankChargesDesc") = "Applicant(OUR)"
            BankChargesDT.Rows(2).Item("BankChargesCode") = "OUR"
            BankChargesDT.Rows.Add(BankChargesDT.NewRow())
            BankChargesDT.Rows(3).Item("BankChargesDesc") = "Share(SHA)"
            BankChargesDT.Rows(3).Item("BankChargesCode") = "SHA"
        End If

        ' Sector choices are blank, Book Transfer, Domestic and International, at indexes 0 to 3.
        SectorSelectionDT.Columns.Add("SectorSelection", GetType(String))
        SectorSelectionDT.Rows.Add(SectorSelectionDT.NewRow)
        SectorSelectionDT.Rows(0).Item("SectorSelection") = ""

        SectorSelectionDT.Rows.Add(SectorSelectionDT.NewRow)
        SectorSelectionDT.Rows(1).Item("SectorSelection") = "Book Transfer"
        SectorSelectionDT.Rows.Add(SectorSelectionDT.NewRow)
        SectorSelectionDT.Rows(2).Item("SectorSelection") = "Domestic"
        SectorSelectionDT.Rows.Add(SectorSelectionDT.NewRow)
        SectorSelectionDT.Rows(3).Item("SectorSelection") = "International"

        ' Exchange methods are blank, Spot and Cont, at indexes 0 to 2; the template's
        ' ExchangeMethod field is plain text and is not checked against this list here.
        ExchangeMethodDT.Columns.Add("ExchangeMethod", GetType(String))
        ExchangeMethodDT.Rows.Add(ExchangeMethodDT.NewRow)
        ExchangeMethodDT.Rows(0).Item("ExchangeMethod") = ""

        ExchangeMethodDT.Rows.Add(ExchangeMethodDT.NewRow)
        ExchangeMethodDT.Rows(1).Item("ExchangeMethod") = "Spot"
        ExchangeMethodDT.Rows.Add(ExchangeMethodDT.NewRow)
        ExchangeMethodDT.Rows(2).Item("ExchangeMethod") = "Cont"
    End Sub
#End Region

#Region " Populate "

    ''' <summary>
    ''' Adds one currency code. With boolPopulateOnce True, the whole line is stored unchanged with
    ''' no splitting or checks. Otherwise, the line must split into exactly one field, or E04000130
    ''' is thrown.
    ''' </summary>
    Public Sub PopuplateCurrencyRow(ByVal currencyLine As String, ByVal msgReader As ResourceManager, ByVal boolPopulateOnce As Boolean)
        Try
            Dim currencyRow As DataRow
            Dim currencyVal() As String

            currencyRow = CurrencyDT.NewRow

            If (boolPopulateOnce = True) Then
                ' The raw line becomes the code as given, commas and spaces included.
                currencyRow("CurrencyCode") = currencyLine
                CurrencyDT.Rows.Add(currencyRow)
            Else
                ' The line is split on commas with a double quote passed as the third argument. A
                ' result of Nothing adds no row and raises no error.
                currencyVal = Split(currencyLine, ",", """", False)

                If Not currencyVal Is Nothing Then
                    If currencyVal.Length <> PMaxCurrencyCnt Then
                        Throw New MagicException(msgReader.GetString("E04000130"))
                    End If
                    ' An empty or Nothing line adds no row even after passing the count check.
                    ' Once the count equals 1, the Length > 0 test always holds.
                    If Not IsNothingOrEmptyString(currencyLine) Then
                        If (currencyVal.Length > 0) Then
                            currencyRow("CurrencyCode") = currencyVal(0)
                            CurrencyDT.Rows.Add(currencyRow)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Every exception, including the E04000130 MagicException above, is rethrown as a new
            ' MagicException built from its message alone.
            Throw New MagicException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one settlement account from a 12-field line. Each field is trimmed and written to the
    ''' column of the same index, and a Nothing field is stored as an empty string. The row joins
    ''' the table only after all fields are set, so a failure leaves the table unchanged.
    ''' </summary>
    Public Sub PopuplateSettlementRow(ByVal settlementLine As String, ByVal msgReader As ResourceManager)
        Try
            Dim settlementVal() As String
            Dim settlementRow As DataRow
            Dim Count As Integer

            settlementRow = SettlementDT.NewRow
            settlementVal = Split(settlementLine, ",", """", False)
            If Not settlementVal Is Nothing Then
                ' A wrong field count, such as 11 or 13, throws E04000100 before any field is
                ' copied.
                If settlementVal.Length <> PMaxSettlementCnt Then

                    Throw New MagicException(msgReader.GetString("E04000100"))
                End If
                ' The loop bound comes from the split result, which the check above fixes at the
                ' table's column count, so Item(Count) never runs past the last column.
                For Count = 0 To settlementVal.Length - 1

                    If Not settlementVal(Count) Is Nothing Then
                        settlementRow.Item(Count) = settlementVal(Count).Trim
                    Else
                        settlementRow.Item(Count) = ""
                    End If
                Next

                SettlementDT.Rows.Add(settlementRow)
            End If
        Catch ex As MagicException
            ' Both catch blocks rebuild the exception from its message, so callers see one
            ' exception type whatever failed.
            Throw New MagicException(ex.Message)
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one beneficiary bank from an 8-field line. It then requires the BankMasterCode field,
    ''' at index 5, to be empty or all digits.
    ''' </summary>
    Public Sub PopuplateBeneficiaryBankRow(ByVal beneficiaryBankLine As String, ByVal msgReader As ResourceManager)

        Dim beneficiaryBankVal() As String
        Dim benebankRow As DataRow
        Dim Count As Integer
        ' Matches only when every character is 0 to 9; the * also accepts an empty string.
        Dim regexBankMasterCode As Regex = New Regex("^[0-9]*$")

        Try
            benebankRow = BeneficiaryBankDT.NewRow
            beneficiaryBankVal = Split(beneficiaryBankLine, ",", """", False)

            If Not beneficiaryBankVal Is Nothing Then
                If beneficiaryBankVal.Length <> PMaxBeneficiaryBankCnt Then
                    Throw New MagicException(msgReader.GetString("E04000160"))
                End If

                For Count = 0 To beneficiaryBankVal.Length - 1

                    If Not beneficiaryBankVal(Count) Is Nothing Then
                        benebankRow.Item(Count) = beneficiaryBankVal(Count).Trim
                    Else
                        benebankRow.Item(Count) = ""
                    End If

                Next

                ' The check runs on the trimmed value, so " 0123 " passes as "0123", while "01A3"
                ' throws E04000160, the same message used for a bad field count. The row is not
                ' added in either failure.
                If Not IsNothingOrEmptyString(benebankRow(5).ToString()) Then
                    If Not (regexBankMasterCode.IsMatch(benebankRow(5).ToString())) Then
                        Throw New MagicException(msgReader.GetString("E04000160"))
                    End If
                End If

                BeneficiaryBankDT.Rows.Add(benebankRow)
            End If
        Catch ex As MagicException
            Throw New MagicException(ex.Message)
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one beneficiary customer from an 11-field line. No field is checked beyond the count,
    ''' which throws E04000180 when wrong.
    ''' </summary>
    Public Sub PopuplateBeneficiaryCustRow(ByVal beneficiaryCustLine As String, ByVal msgReader As ResourceManager)
        Dim beneficiaryCustVal() As String
        Dim benecustRow As DataRow
        Dim Count As Integer
        Try
            benecustRow = BeneficiaryCustDT.NewRow
            beneficiaryCustVal = Split(beneficiaryCustLine, ",", """", False)
            If Not beneficiaryCustVal Is Nothing Then
                If beneficiaryCustVal.Length <> PMaxBeneficiaryCustCnt Then

                    Throw New MagicException(msgReader.GetString("E04000180"))
                End If

                For Count = 0 To beneficiaryCustVal.Length - 1

                    If Not beneficiaryCustVal(Count) Is Nothing Then
                        benecustRow.Item(Count) = beneficiaryCustVal(Count).Trim
                    Else
                        benecustRow.Item(Count) = ""
                    End If
                Next

                BeneficiaryCustDT.Rows.Add(benecustRow)
            End If
        Catch ex As MagicException
            Throw New MagicException(ex.Message)
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one transaction template from a 47-field line and throws E04000080 on any other count.
    ''' TemplateID is not checked for uniqueness, so duplicates are stored, and GetTemplateRow
    ''' returns the one loaded first.
    ''' </summary>
    Public Sub PopuplateTemplateRow(ByVal templateLine As String, ByVal msgReader As ResourceManager)
        Dim templateVal() As String
        Dim templateRow As DataRow
        Dim Count As Integer
        Try
            templateRow = TransactionTemplateDT.NewRow
            templateVal = Split(templateLine, ",", """", False)
            If Not templateVal Is Nothing Then
                If templateVal.Length <> PMaxTemplateCnt Then
                    Throw New MagicException(msgReader.GetString("E04000080"))
                End If


                For Count = 0 To templateVal.Length - 1

                    If Not templateVal(Count) Is Nothing Then
                        templateRow.Item(Count) = templateVal(Count).Trim
                    Else
                        templateRow.Item(Count) = ""
                    End If
                Next

                TransactionTemplateDT.Rows.Add(templateRow)
            End If

        Catch ex As MagicException
            Throw New MagicException(ex.Message)
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Sub

#End Region

#Region " Intent "


    ''' <summary>
    ''' Returns the trimmed AccountName1 of the settlement row whose AccountNo matches after
    ''' trimming both sides. The loop does not stop at a match, so with duplicate account numbers
    ''' the last row wins. No match or a Nothing argument gives an empty string.
    ''' </summary>
    Public Function GetSettlementAccName1(ByVal settlementAccNo As String) As String
        Dim settlementRow As DataRow = Nothing
        Try
            Dim retVal As String = ""
            If Not settlementAccNo Is Nothing Then
                For Each settlementRow In GCMSMTMasterDS.Tables("SettlementMaster").Rows
                    If settlementRow("AccountNo").ToString.Trim = settlementAccNo.Trim Then
                        retVal = settlementRow("AccountName1").ToString.Trim
                    End If
                Next
            End If
            Return retVal
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up a settlement row by AccountNo or by AccountNoAndName, as named in colName. Any
    ''' other colName, a Nothing key or no match returns Nothing, and the first match in load order
    ''' wins.
    ''' </summary>
    Public Function GetSettlementRow(ByVal settlementAcc As String, ByVal colName As String) As DataRow
        Dim settlementRow As DataRow = Nothing

        Try
            ' Setting the return value to Nothing first covers every path that finishes without a
            ' match; each lookup below does the same.
            GetSettlementRow = settlementRow

            If Not settlementAcc Is Nothing Then

                For Each settlementRow In GCMSMTMasterDS.Tables("SettlementMaster").Rows
                    ' colName is tested inside the loop, once per row; both branches compare in
                    ' the same way and differ only in the column read.
                    If colName = "AccountNo" Then
                        If settlementRow(colName).ToString.Trim = settlementAcc.Trim Then
                            GetSettlementRow = settlementRow
                            Exit For
                        End If
                    ElseIf colName = "AccountNoAndName" Then
                        If settlementRow(colName).ToString.Trim = settlementAcc.Trim Then
                            GetSettlementRow = settlementRow
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds a beneficiary customer by its AccountNoAndName text, trimmed on both sides, and
    ''' returns the first match or Nothing.
    ''' </summary>
    Public Function GetBeneficiaryCustRow(ByVal beneficiaryAccNoAndName As String) As DataRow
        Dim beneficiaryCustRow As DataRow = Nothing

        Try
            GetBeneficiaryCustRow = beneficiaryCustRow

            If Not beneficiaryAccNoAndName Is Nothing Then

                For Each beneficiaryCustRow In GCMSMTMasterDS.Tables("BeneficiaryCustMaster").Rows
                    If beneficiaryCustRow("AccountNoAndName").ToString.Trim = beneficiaryAccNoAndName.Trim Then
                        GetBeneficiaryCustRow = beneficiaryCustRow
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds a beneficiary bank by its BankAndBranchName text using a trimmed comparison. The first
    ''' match wins, and it returns Nothing when the key is Nothing or not found.
    ''' </summary>
    Public Function GetBeneficiaryBankRow(ByVal beneficiaryBankAndBranch As String) As DataRow
        Dim beneficiaryBankRow As DataRow = Nothing

        Try
            GetBeneficiaryBankRow = beneficiaryBankRow

            If Not beneficiaryBankAndBranch Is Nothing Then

                For Each beneficiaryBankRow In GCMSMTMasterDS.Tables("BeneficiaryBankMaster").Rows
                    If beneficiaryBankRow("BankAndBranchName").ToString.Trim = beneficiaryBankAndBranch.Trim Then
                        GetBeneficiaryBankRow = beneficiaryBankRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first template whose trimmed TemplateID equals the trimmed key, or Nothing.
    ''' </summary>
    Public Function GetTemplateRow(ByVal templateID As String) As DataRow
        Dim templateRow As DataRow = Nothing
        Try
            GetTemplateRow = templateRow

            If Not templateID Is Nothing Then
                For Each templateRow In GCMSMTMasterDS.Tables("TransactionTemplateMaster").Rows
                    If templateRow("TemplateID").ToString.Trim = templateID.Trim Then
                        GetTemplateRow = templateRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Matches bank name and branch name together. Both arguments must be non-Nothing, and a row
    ''' qualifies only when both trimmed values are equal.
    ''' </summary>
    Public Function GetBankAndBranchRow(ByVal strBankName As String, ByVal strBranchName As String) As DataRow
        Dim beneficiaryBankRow As DataRow = Nothing
        Try
            GetBankAndBranchRow = beneficiaryBankRow
            If Not strBankName Is Nothing And Not strBranchName Is Nothing Then
                For Each beneficiaryBankRow In GCMSMTMasterDS.Tables("BeneficiaryBankMaster").Rows
                    If beneficiaryBankRow("BankName").ToString.Trim = strBankName.Trim And beneficiaryBankRow("BranchName").ToString.Trim = strBranchName.Trim Then
                        GetBankAndBranchRow = beneficiaryBankRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Matches a beneficiary customer on AccountNo and AccountName1 only, ignoring the other three
    ''' name lines. Two rows that differ only in later name lines cannot be told apart, and the
    ''' first one is returned.
    ''' </summary>
    Public Function GetAccNoAndNameRow(ByVal strAccNo As String, ByVal strAccName As String) As DataRow
        Dim beneficiaryCustRow As DataRow = Nothing
        Try
            GetAccNoAndNameRow = beneficiaryCustRow
            If Not strAccNo Is Nothing And Not strAccName Is Nothing Then
                For Each beneficiaryCustRow In GCMSMTMasterDS.Tables("BeneficiaryCustMaster").Rows
                    If beneficiaryCustRow("AccountNo").ToString.Trim = strAccNo.Trim And beneficiaryCustRow("AccountName1").ToString.Trim = strAccName.Trim Then
                        GetAccNoAndNameRow = beneficiaryCustRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds a charges row by code. With ChargesType "0", "SHA" returns row 2 (Share(SHA)) and
    ''' "BEN" returns Nothing, since that list has no BEN row; an empty code returns blank row 0.
    ''' </summary>
    Public Function GetBankChargesDTRow(ByVal strBankCharges As String) As DataRow
        Dim bankChargesRow As DataRow = Nothing
        Try
            GetBankChargesDTRow = bankChargesRow
            If Not strBankCharges Is Nothing Then
                For Each bankChargesRow In GCMSMTMasterDS.Tables("BankCharges").Rows
                    If bankChargesRow("BankChargesCode").ToString.Trim = strBankCharges.Trim Then
                        GetBankChargesDTRow = bankChargesRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cuts line number type, counted from 1, out of a packed block of four 35-character lines. The
    ''' start is 35 × (type − 1), so type 3 reads characters 70 to 104. Types outside 1 to 4 return
    ''' an empty string.
    ''' </summary>
    Public Function GetDetailLine(ByVal detailLine As String, ByVal type As Short) As String
        Dim retVal As String = ""
        Try
            ' A detailLine shorter than start plus 35, such as 100 characters with type 3, makes
            ' Substring throw, and this surfaces as a MagicException. A Nothing detailLine fails
            ' the same way.
            If type = 1 Then
                ' Type 1 starts at 0, the same start the formula in the other branches would give.
                retVal = detailLine.Substring(0, MAX_NAME_LEN)
            ElseIf type = 2 Then
                retVal = detailLine.Substring(MAX_NAME_LEN * (type - 1), MAX_NAME_LEN)
            ElseIf type = 3 Then
                retVal = detailLine.Substring(MAX_NAME_LEN * (type - 1), MAX_NAME_LEN)
            ElseIf type = 4 Then
                retVal = detailLine.Substring(MAX_NAME_LEN * (type - 1), MAX_NAME_LEN)
            End If
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Returns the index of the first combo box item that contains the trimmed key as a substring,
    ''' or 0 when none does. No match therefore looks the same as a match on the first item.
    ''' </summary>
    Public Function GetSelectedIndexInArray(ByVal strKey As String, ByVal cmbxValues As System.Windows.Forms.ComboBox) As Integer
        Dim i As Integer
        Dim retVal As Integer = 0

        Try
            For i = 0 To cmbxValues.Items.Count - 1
                ' Items are Objects, so Contains is resolved on each item at run time, and for
                ' string items it is a substring test. With items blank, Spot and Cont, the key "
                ' Spot " trims to Spot and yields 1, while an empty key matches item 0. A Nothing
                ' key throws on Trim, and the error is rethrown as a MagicException.
                If cmbxValues.Items(i).Contains(strKey.Trim) Then
                    retVal = i
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw New MagicException(ex.Message)
        End Try
        Return retVal
    End Function

#End Region

End Class
