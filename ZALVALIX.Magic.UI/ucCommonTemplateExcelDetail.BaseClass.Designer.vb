Partial Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

End Class
