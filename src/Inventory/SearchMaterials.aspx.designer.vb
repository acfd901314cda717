Partial Public Class Inventory_SearchMaterials

    Protected WithEvents txtSearch As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button

    Protected WithEvents ltResult As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
