Imports ZALVALIX.Magic.Common
Imports ZALVALIX.Magic.UnstructuredFileConverter

Partial Public Class ucCommonTemplateExcelDetail
    Inherits ZALVALIX.Magic.UI.ucCommonTemplateExcelBase

#Region " Windows Form Designer generated code "

#End Region

End Class
