' Declares two enumerations: a direction for moving between grid rows, and the field identifiers
' of an FTS record.
Imports System.Data.SqlServerCe
Imports ZALVALIX.MAGIC.Common

Public Enum GridRow
    Up
    Down
End Enum

Public Enum FTSFieldName
   BeneficiaryName
   AccountNo
   BankCode
   BranchCode
   BankCharge
   ServiceType
   GrossAmount
   FaxNo
   EmailAddress
   Attention
   MessagetoBene
   WHTDeliveryMethod
   InvoiceAmount
   WHTAmount
   Reserve1
   Reserve2
   Reserve3
End Enum
