Option Strict On
Option Explicit On


Partial Public Class FrmSearchPay1

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''DDLAccKind control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLAccKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLBgtSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLBgtSource As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLBgtDep control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLBgtDep As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLWorkDep control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLWorkDep As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLWorkUnit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLWorkUnit As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLPlan control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLPlan As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLOul control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLOul As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLPayKind control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLPayKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TBStaff control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TBStaff As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBMemo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TBMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBMoney control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TBMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBAcvMemo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TBAcvMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBacvMoney control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TBacvMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnOK control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnOK As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
