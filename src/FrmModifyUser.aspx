<%@ Page AutoEventWireup="false" Inherits="UI.SystemData.Web.FrmModifyUser" %>
<!DOCTYPE html>
<html>
<head><title>變更密碼</title></head>
<body>
<form id="Form1" runat="server">
帳號 <asp:TextBox ID="TBUserName" runat="server" ReadOnly="true" /><br />
舊密碼 <asp:TextBox ID="TBOldPassWord" runat="server" TextMode="Password" /><br />
新密碼 <asp:TextBox ID="TBNewPassWord" runat="server" TextMode="Password" /><br />
確認新密碼 <asp:TextBox ID="TBNewPassWordConfirm" runat="server" TextMode="Password" /><br />
<asp:Button ID="btn_submit" runat="server" Text="確定" />
<asp:TextBox ID="text_account" runat="server" Visible="false" />
</form>
</body>
</html>
