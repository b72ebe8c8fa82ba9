Imports System.Collections.Specialized

' FrmModifyUser: a signed-in user changes his password.
Public Class ModifyUserTests

    ''' <summary>
    ''' Change posts the old password, the new one and its confirmation together with the submit
    ''' button, and returns the alerts the page answered with, so each test can compare the exact
    ''' list of messages.
    ''' </summary>
    Private Shared Function Change(ByVal b As Browser, ByVal oldPwd As String, ByVal newPwd As String, ByVal confirm As String) As List(Of String)
        b.Post(New NameValueCollection From {{"TBOldPassWord", oldPwd}, {"TBNewPassWord", newPwd}, {"TBNewPassWordConfirm", confirm}, {"btn_submit", "確定"}})
        Return b.Alerts()
    End Function

    <Fact>
    Public Sub NewPasswordSignsInAndTheOldOneNoLonger()
        ' The new account's name also serves as its first password, as the sign-in on the next
        ' line shows.
        Dim account As String = Browser.NewUser("A01")
        Dim b As Browser = Browser.SignIn(account, account, "FrmModifyUser.aspx")
        Assert.Equal(account, b.Field("TBUserName"))
        Assert.Equal({"密碼更新完畢。"}, Change(b, account, "新密碼1", "新密碼1"))
        ' The stored usrPwd must not contain the new password as typed; the & "" turns a null
        ' result into an empty string before the check.
        Assert.DoesNotContain("新密碼1", Browser.Sql("Select usrPwd From sysBaseUser Where usrAlias = @p0", account) & "")
        Assert.Equal({"登入成功。"}, Browser.SignIn(account, "新密碼1").Alerts())
        ' After the change, the account's name no longer works as its password.
        Assert.Equal({"帳號或密碼錯誤！"}, Browser.SignIn(account, account).Alerts())
    End Sub

    <Fact>
    Public Sub MistakesShowTheirMessageAndChangeNothing()
        Dim account As String = Browser.NewUser("A01")
        Dim b As Browser = Browser.SignIn(account, account, "FrmModifyUser.aspx")
        Assert.Equal({"密碼不一致，請重新輸入。"}, Change(b, account, "x1", "x2"))
        ' A space against an empty confirmation gets the blank message, not the mismatch one, so a
        ' new password of only a space counts as blank.
        Assert.Equal({"密碼不得為空白。"}, Change(b, account, " ", ""))
        Assert.Equal({"舊密碼錯誤！"}, Change(b, "wrong", "x1", "x1"))
        ' The first password still signs in, which shows that none of the three refused attempts
        ' changed it.
        Assert.Equal({"登入成功。"}, Browser.SignIn(account, account).Alerts())
    End Sub

End Class
