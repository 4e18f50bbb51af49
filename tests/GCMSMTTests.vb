Imports System.ComponentModel
Imports System.IO
Imports System.Resources
Imports Xunit
Imports ZALVALIX.MAGIC.Common
Imports ZALVALIX.MAGIC.GCMS_MT

''' <summary>
''' Part 002: the money transfer transaction's rules and file, and the master row checks.
''' </summary>
Public Class GCMSMTTests

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "gcmsmt-tests-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' The message reader frmGCMSMTBase hands to GCMSMTMaster.
    ''' </summary>
    Private Shared ReadOnly MsgReader As New ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(ZALVALIXExceptionManager).Assembly)

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>
    ''' A transaction with every field the rules need, as the detail screen fills it for a
    ''' settlement account in the remittance currency.
    ''' </summary>
    Friend Shared Function ValidTransaction() As GCMSMTTransactionDetail
        Dim trans As New GCMSMTTransactionDetail
        trans.SettlementAccNoAndName = "1234567 - ACME LTD"
        trans.SettlementAccNo = "1234567"
        trans.SettlementAccCurrency = "USD"
        trans.ValueDate = DateTime.Today.ToString("yyMMdd")
        trans.CustomerReference = "REF001"
        trans.SectorSelection = "Corporate"
        trans.Currency = "USD"
        trans.RemitAmount = "1500.00"
        trans.BeneficiaryName1 = "JOHN DOE"
        trans.BankCharges = "OUR"
        trans.IntermediaryBankOptionD = True
        trans.BeneficiaryBankOptionD = True
        Return trans
    End Function

    Private Shared Function Errors(ByVal trans As GCMSMTTransactionDetail) As String
        trans.Validate()
        Return CType(trans, IDataErrorInfo).Error
    End Function

    <Fact>
    Public Sub Transaction_MissingMandatoryFieldIsRefusedWithItsMessage()
        Dim trans As GCMSMTTransactionDetail = ValidTransaction()
        Assert.Equal("", Errors(trans).Trim)
        Assert.True(trans.IsValid)

        trans.RemitAmount = ""
        trans.CustomerReference = Nothing

        Dim message As String = Errors(trans)

        Assert.False(trans.IsValid)
        Assert.Contains("Remittance Amount is required.", message)
        Assert.Contains("Customer Reference is required.", message)
        Assert.Equal("Remittance Amount is required.", CType(trans, IDataErrorInfo).Item("RemitAmount").Trim)
    End Sub

    <Fact>
    Public Sub Transaction_FormatRulesRefuseBadDateAndAmount()
        Dim trans As GCMSMTTransactionDetail = ValidTransaction()
        trans.ValueDate = "261399"
        trans.RemitAmount = "abc"

        Dim message As String = Errors(trans)

        Assert.False(trans.IsValid)
        Assert.Contains(String.Format(MsgReader.GetString("E04000270"), "Value Date"), message)
        Assert.Contains(String.Format(MsgReader.GetString("E04000330"), "Remit Amount"), message)
    End Sub

    <Fact>
    Public Sub Transaction_SavedAndLoadedThroughItsSerializer()
        Dim file As String = Path.Combine(_dir, "trans.xml")
        Dim trans As GCMSMTTransactionDetail = ValidTransaction()
        trans.Sequenc = "1"
        trans.BeneficiaryMsg1 = "INVOICE 42"

        trans.SaveToFile(file)
        Dim loaded As New GCMSMTTransactionDetail
        loaded.LoadFromFile(file)

        Assert.Equal("1234567 - ACME LTD", loaded.SettlementAccNoAndName)
        Assert.Equal(trans.ValueDate, loaded.ValueDate)
        Assert.Equal("1500.00", loaded.RemitAmount)
        Assert.Equal("INVOICE 42", loaded.BeneficiaryMsg1)
        Assert.Equal("1", loaded.Sequenc)
        Assert.True(loaded.IntermediaryBankOptionD)
        Assert.True(loaded.IsValid)
    End Sub

    <Fact>
    Public Sub Master_SettlementRowWithWrongFieldCountIsRefused()
        Dim master As New GCMSMTMaster("1")
        master.PopuplateSettlementRow("1234567 - ACME LTD,1234567,ACME LTD,,,,USD,001,BANK,BRANCH,ADDR1,ADDR2", MsgReader)
        Assert.Equal(1, master.PSettlementDT.Rows.Count)

        Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() master.PopuplateSettlementRow("1234567,ACME LTD", MsgReader))
        Assert.Equal(MsgReader.GetString("E04000100"), ex.Message)
        Assert.Equal(1, master.PSettlementDT.Rows.Count)
    End Sub

    <Fact>
    Public Sub Master_BeneficiaryBankCodeMustBeDigits()
        Dim master As New GCMSMTMaster("1")
        master.PopuplateBeneficiaryBankRow("BANK A - MAIN,BANK A,MAIN,ADDR1,ADDR2,0042,BANKAXXX,NCC1", MsgReader)
        Assert.Equal(1, master.PBeneficiaryBankDT.Rows.Count)

        Dim ex As MagicException = Assert.Throws(Of MagicException)(Sub() master.PopuplateBeneficiaryBankRow("BANK B - MAIN,BANK B,MAIN,ADDR1,ADDR2,42A,BANKBXXX,NCC2", MsgReader))
        Assert.Equal(MsgReader.GetString("E04000160"), ex.Message)
        Assert.Throws(Of MagicException)(Sub() master.PopuplateBeneficiaryBankRow("BANK C,BANK C", MsgReader))
        Assert.Equal(1, master.PBeneficiaryBankDT.Rows.Count)
    End Sub

End Class
