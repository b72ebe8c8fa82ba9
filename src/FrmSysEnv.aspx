<%@ Page AutoEventWireup="false" Inherits="UI.SystemData.Web.FrmSysEnv" %>
<!DOCTYPE html>
<html>
<head><title>系統環境設定</title></head>
<body>
<form id="Form1" runat="server">
年度 <asp:DropDownList ID="DDLDefYear" runat="server" AutoPostBack="true" />
月份 <asp:DropDownList ID="DDLDefMonth" runat="server" AutoPostBack="true">
<asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
<asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem>
<asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem>
</asp:DropDownList>
<asp:Button ID="BtnSave" runat="server" Text="儲存" />
<asp:Button ID="BtnClear" runat="server" Text="清除" />
<div style="<%= strShowFlag %>">單位 <asp:DropDownList ID="DDLChangeDep" runat="server" AutoPostBack="true" /></div>
</form>
</body>
</html>
