''' <summary>
''' Output format "BULKVN": the GCMS upload file under its own format name. Fields, checks,
''' consolidation and layout are those of GCMSFormat.
''' </summary>
Public Class BULKVNFormat
    Inherits GCMSFormat

    Protected Overrides ReadOnly Property FileFormatName() As String
        Get
            Return "BULKVN"
        End Get
    End Property

    Public Overloads Shared Function OutputFormatString() As String
        Return "BULKVN"
    End Function

End Class
