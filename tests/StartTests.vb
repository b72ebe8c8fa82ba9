' The start: the sign-in page fills the session that every page reads.
Public Class StartTests

    <Fact>
    Public Sub SignedInUserOpensEveryPageAndAWrongPasswordIsRefused()
        ' A refused sign-in leaves the browser without a session, so the protected page that
        ' follows sends it back to FrmLogin with a ReturnUrl.
        Dim wrong As Browser = Browser.SignIn("admin", "wrong")
        Assert.Equal({"帳號或密碼錯誤！"}, wrong.Alerts())
        wrong.Get("FrmModifyUser.aspx")
        Assert.Contains("FrmLogin.aspx?ReturnUrl=", wrong.Url)

        Dim b As Browser = Browser.SignIn("admin", "admin")
        Assert.Equal({"登入成功。"}, b.Alerts())
        Assert.Equal("admin", Browser.SignIn("admin", "admin", "FrmModifyUser.aspx").Field("TBUserName"))
        ' FrmSysEnv gets a MenuID because, without one, the page refuses entry. Each page must
        ' render its postback form with no alert.
        For Each page As String In {"FrmModifyUser.aspx", "FrmSysBaseUserPicker.aspx", "FrmSysCode.aspx", "FrmSysEnv.aspx?MenuID=1"}
            b.Get(page)
            Assert.Contains("__VIEWSTATE", b.Html)
            Assert.Empty(b.Alerts())
        Next
    End Sub

End Class
