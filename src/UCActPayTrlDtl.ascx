<%@ Control AutoEventWireup="false" CodeBehind="UCActPayTrlDtl.ascx.vb" Inherits="UI.TrlMixPay.UC.UCActPayTrlDtl" %>
<fieldset>
    <legend>交通費明細</legend>
    <input type="hidden" id="savescrollpos" runat="server" />
    美金金額 <asp:TextBox ID="ctl_aceMoney" runat="server" />
    新增 <asp:TextBox ID="TBRowQty" runat="server" Text="1" Columns="3" /> 列
    <asp:CheckBox ID="CBCopyLastData" runat="server" Text="複製最後一列" />
    <asp:Button ID="BtnAddRow" runat="server" Text="新增列" />
    <input type="checkbox" id="HideDel_DG_actPayDtlTrl" runat="server" /><asp:Label ID="ctl_HideDelDataTxt" runat="server" Text="隱藏刪除列" />
    <asp:GridView ID="GV_actPayDtlTrl" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:TemplateField HeaderText="刪除">
                <ItemTemplate>
                    <asp:CheckBox ID="ctl_Del" runat="server" />
                    <input type="hidden" id="ctl_acmYear" runat="server" />
                    <input type="hidden" id="ctl_acmNo" runat="server" />
                    <input type="hidden" id="ctl_acmNo1" runat="server" />
                    <input type="hidden" id="ctl_acpPayYear" runat="server" />
                    <input type="hidden" id="ctl_acpPayNoPrv" runat="server" />
                    <input type="hidden" id="ctl_acpTrlNo" runat="server" />
                    <input type="hidden" id="ctl_acmTrlNo" runat="server" />
                    <input type="hidden" id="ctl_acdNo" runat="server" />
                </ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="日期">
                <ItemTemplate><asp:TextBox ID="ctl_acdDate" runat="server" /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="說明">
                <ItemTemplate><asp:TextBox ID="ctl_acdDesc" runat="server" /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="金額">
                <ItemTemplate><asp:TextBox ID="ctl_acdMoney" runat="server" /></ItemTemplate>
            </asp:TemplateField>
        </Columns>
    </asp:GridView>
</fieldset>
