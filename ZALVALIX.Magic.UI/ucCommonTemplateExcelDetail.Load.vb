' On load, fills the item lists, makes the five combos write Nothing when unselected, binds the
' detail binding source to the template object and then opens the first tab.
Partial Public Class ucCommonTemplateExcelDetail
    Inherits ucCommonTemplateExcelBase

#Region " Event Handler "

#Region " Create new Template "

    Private Sub ucCommonTemplateExcelDetail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        PopulateItemList()

        ' With nothing selected, a combo gives back Nothing, not DBNull, to its String property.
        For Each combo As ComboBox In New ComboBox() {cboWorksheet, cboOutputTemplate, cboRef1, cboRef2, cboRef3}
            combo.DataBindings("SelectedValue").DataSourceNullValue = Nothing
        Next

        ' The binding source gets the template object before setDataSourceToBindingSource runs.
        Me.bsDetailCollection.DataSource = _templateObj
        Me.setDataSourceToBindingSource()

        ' The first tab is shown on every load.
        Me.tabDetail.SelectedIndex = 0
    End Sub

#End Region

#End Region
End Class
