<%@ Page AutoEventWireup="false" Inherits="UI.SystemData.Web.FrmSysBaseUserPicker" %>
<!DOCTYPE html>
<html>
<head><title>選取使用者</title></head>
<body>
<form id="form1" runat="server">
姓名 <asp:TextBox ID="ctl_usrName" runat="server" />
帳號 <asp:TextBox ID="ctl_usrAlias" runat="server" />
部門 <asp:DropDownList ID="ctl_DepCode" runat="server" />
<asp:Button ID="btnList" runat="server" Text="查詢" />
<asp:DataList ID="DataList1" runat="server">
<ItemTemplate><%# Eval("usrAlias") %> <%# Eval("usrName") %> <%# Eval("depCode") %></ItemTemplate>
</asp:DataList>
</form>
</body>
</html>
