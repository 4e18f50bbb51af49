' Holds GCMSMTTransactionDetail items in a BindingList, which raises ListChanged events for data
' binding.
Imports System.ComponentModel


Public Class GCMSMTTransactionDetailCollection
    Inherits BindingList(Of GCMSMTTransactionDetail)
End Class
