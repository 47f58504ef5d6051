<%@ Control AutoEventWireup="false" CodeBehind="UCActPayTrl.ascx.vb" Inherits="UI.TrlMixPay.UC.UCActPayTrl" %>
<fieldset>
    <legend>交通費支付</legend>
    <input type="hidden" id="ctl_AcmYear" runat="server" />
    <input type="hidden" id="ctl_AcmNo" runat="server" />
    <input type="hidden" id="ctl_AcmNo1" runat="server" />
    <input type="hidden" id="ctl_AcmTrlNo" runat="server" />
    <input type="hidden" id="ctl_AcpTrlNo" runat="server" />
    <input type="hidden" id="ctl_AcpPayYear" runat="server" />
    <input type="hidden" id="ctl_AcpPayNo" runat="server" />
    <input type="hidden" id="ctl_AcpPayNoPrv" runat="server" />
    <input type="hidden" id="hdfReturn" runat="server" />
    <input type="hidden" id="hdfusrAlias" runat="server" />
    <table>
        <tr>
            <td>員工</td>
            <td><asp:TextBox ID="ctl_AcpTrlEmpCode" runat="server" /> <asp:TextBox ID="ctl_AcpTrlEmpName" runat="server" />
                <asp:Button ID="btnSelect" runat="server" Text="選擇員工" /></td>
        </tr>
        <tr>
            <td>部門</td>
            <td><asp:TextBox ID="ctl_AcpTrlDepCode" runat="server" /> <asp:TextBox ID="ctl_AcpTrlDepName" runat="server" /></td>
        </tr>
        <tr>
            <td>職稱</td>
            <td><asp:TextBox ID="ctl_AcpTrlRankCode" runat="server" /> <asp:TextBox ID="ctl_AcpTrlRankName" runat="server" /></td>
        </tr>
        <tr>
            <td>職務</td>
            <td><asp:TextBox ID="ctl_AcpTrlRankLevelCode" runat="server" /> <asp:TextBox ID="ctl_AcpTrlRankLevelName" runat="server" /></td>
        </tr>
        <tr>
            <td>天數 / 單據張數</td>
            <td><asp:TextBox ID="ctl_AcpTrlDateCount" runat="server" /> <asp:TextBox ID="ctl_AcpTrlBillCnt" runat="server" /></td>
        </tr>
        <tr>
            <td>金額</td>
            <td><asp:TextBox ID="ctl_AcpTrlMoney" runat="server" /></td>
        </tr>
        <tr>
            <td>備註</td>
            <td><asp:TextBox ID="ctl_AcpTrlMemo" runat="server" /> <asp:TextBox ID="ctl_AcpTrlSubMemo" runat="server" /></td>
        </tr>
    </table>
</fieldset>
