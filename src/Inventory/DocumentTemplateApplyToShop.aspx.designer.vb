Partial Public Class Inventory_DocumentTemplateApplyToShop

    Protected WithEvents lblTemplateCode As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblTemplateName As Global.System.Web.UI.WebControls.Label

    Protected WithEvents cblShops As Global.System.Web.UI.WebControls.CheckBoxList

    Protected WithEvents btnApply As Global.System.Web.UI.WebControls.Button

    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
