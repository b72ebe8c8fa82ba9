<%@ Page AutoEventWireup="false" Inherits="UI.SystemData.Web.FrmLogin" %>
<!DOCTYPE html>
<html>
<head><title>登入</title></head>
<body>
<form id="Form1" runat="server">
帳號 <asp:TextBox ID="TBAccount" runat="server" /><br />
密碼 <asp:TextBox ID="TBPassword" runat="server" TextMode="Password" /><br />
<asp:Button ID="BtnLogin" runat="server" Text="登入" />
</form>
<a href="FrmModifyUser.aspx">變更密碼</a> <a href="FrmSysBaseUserPicker.aspx">選取使用者</a>
<a href="FrmSysCode.aspx">系統基本資料</a> <a href="FrmSysEnv.aspx?MenuID=1">系統環境設定</a>
</body>
</html>
