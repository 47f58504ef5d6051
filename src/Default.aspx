<%@ Page AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="UI.TrlMixPay.UC._Default" %>
<%@ Register TagPrefix="uc" TagName="ActPayTrl" Src="~/UCActPayTrl.ascx" %>
<%@ Register TagPrefix="uc" TagName="ActPayTrlDtl" Src="~/UCActPayTrlDtl.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>交通費支付</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Button ID="BtnAdd" runat="server" Text="新增" />
        <asp:Button ID="BtnEdit" runat="server" Text="編輯" />
        <asp:Button ID="BtnSave" runat="server" Text="存檔" />
        <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
        <asp:Button ID="BtnCancel" runat="server" Text="取消" />
        <uc:ActPayTrl ID="UCActPayTrl1" runat="server" />
        <uc:ActPayTrlDtl ID="UCActPayTrlDtl1" runat="server" />
    </form>
</body>
</html>
