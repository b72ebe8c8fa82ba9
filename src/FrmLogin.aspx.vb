Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ToolsFun

Public Class FrmLogin
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '開啟登入頁即登出
        If Not IsPostBack Then Session.Clear()
    End Sub

    Private Sub BtnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLogin.Click
        Dim tmpDataTable As DataTable = DB.SystemData.DAT.SysDataDT.CheckLogin(Trim(TBAccount.Text), Trim(TBPassword.Text), 0, True)
        If tmpDataTable.Rows.Count = 0 Then
            WebMsgFun.Show("帳號或密碼錯誤！")
            Exit Sub
        End If

        '使用者預設年月 (未設定時為今天的民國年月) 與所屬單位
        Dim dr As DataRow = tmpDataTable.Rows(0)
        Session("Default_Year") = If(IsDBNull(dr("usrDefYear")), Today.Year - 1911, dr("usrDefYear"))
        Session("Default_Month") = If(IsDBNull(dr("usrDefMonth")), Today.Month, dr("usrDefMonth"))
        Session("Default_UnitNo") = dr("depCode") & ""
        Session("Default_UnitName") = dr("depName") & ""
        Session("Default_UserNo") = dr("usrAlias") & ""
        Session("Default_UserAccount") = dr("usrAlias") & ""
        Session("Default_UserName") = dr("usrName") & ""
        Session("Login_UnitNo") = Session("Default_UnitNo")
        Session("Login_UnitName") = Session("Default_UnitName")
        Session("Login_UserNo") = Session("Default_UserNo")
        Session("Login_UserName") = Session("Default_UserName")
        Session("Login_UserSysNo") = dr("PK_usrNo") & ""

        If Request.QueryString("ReturnUrl") <> "" Then Response.Redirect(Request.QueryString("ReturnUrl"))
        WebMsgFun.Show("登入成功。")
    End Sub

End Class
