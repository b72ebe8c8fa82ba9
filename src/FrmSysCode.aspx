<%@ Page AutoEventWireup="false" Inherits="UI.SystemData.Web.FrmSysCode" %>
<!DOCTYPE html>
<html>
<head><title>系統基本資料</title></head>
<body>
<form id="Form1" runat="server">
<asp:Button ID="BtnAdd" runat="server" Text="新增" />
<asp:Button ID="BtnEdit" runat="server" Text="修改" />
<asp:Button ID="BtnDelete" runat="server" Text="刪除" />
<asp:Button ID="BtnSave" runat="server" Text="存檔" />
<asp:Button ID="BtnCancel" runat="server" Text="取消" />
<asp:Button ID="BtnSearch" runat="server" Text="查詢" />
<asp:Button ID="BtnPrint" runat="server" Text="列印" />
<asp:Button ID="BtnExit" runat="server" Text="離開" />
<asp:TextBox ID="TBSearchSql" runat="server" AutoPostBack="true" Text="輸入系統名稱" />
<input type="hidden" id="TBFindSql" runat="server" /><br />
系統名稱 <asp:TextBox ID="TBSysName" runat="server" />
機關名稱 <asp:TextBox ID="TBOrgName" runat="server" /><br />
機關地址 <asp:TextBox ID="TBOrgAddr" runat="server" />
系統路徑 <asp:TextBox ID="TBSysPath" runat="server" /><br />
電話 <asp:TextBox ID="TBOrgTel" runat="server" />
機關代號 <asp:TextBox ID="TBOrgID" runat="server" />
首長 <asp:TextBox ID="TBOrgChief" runat="server" />
機關編號 <asp:TextBox ID="TBOrgNo" runat="server" /><br />
預設銀行 <asp:TextBox ID="TBDefBank" runat="server" />
隊別 <asp:DropDownList ID="DDLTeam" runat="server" /><br />
預設年度 <asp:TextBox ID="TBDefYear" runat="server" />
預設月份 <asp:TextBox ID="TBDefMonth" runat="server" />
稅率 <asp:TextBox ID="TBTax" runat="server" />
免稅額 <asp:TextBox ID="TBTaxFree" runat="server" />
<asp:DataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:ButtonColumn CommandName="Select" Text="選" />
<asp:BoundColumn DataField="SysName" HeaderText="系統名稱" />
<asp:BoundColumn DataField="OrgName" HeaderText="機關名稱" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
