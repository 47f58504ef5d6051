Option Strict On
Option Explicit On


Partial Public Class UCActPayTrl

    '''<summary>
    '''btnSelect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSelect As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hdfReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdfReturn As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdfusrAlias control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdfusrAlias As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpTrlDepName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDepName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlEmpName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlEmpName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlEmpCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlEmpCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankLevelName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankLevelName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlDateCount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDateCount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlBillCnt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlBillCnt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlMemo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlSubMemo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlSubMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlMoney control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlDepCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlDepCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcpTrlRankLevelCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlRankLevelCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcmYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcmYear As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcmNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcmNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcmNo1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcmNo1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcmTrlNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcmTrlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpTrlNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpTrlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpPayYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpPayYear As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpPayNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpPayNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_AcpPayNoPrv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctl_AcpPayNoPrv As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
