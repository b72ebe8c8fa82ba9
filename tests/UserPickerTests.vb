Imports System.Collections.Specialized

' FrmSysBaseUserPicker: users found by department, account and name.
Public Class UserPickerTests

    ''' <summary>
    ''' Find signs in afresh on each call and posts all three filters with the list button,
    ''' returning the result page's HTML.
    ''' </summary>
    Private Shared Function Find(ByVal dep As String, ByVal account As String, ByVal name As String) As String
        Dim b As Browser = Browser.SignIn("admin", "admin", "FrmSysBaseUserPicker.aspx")
        Return b.Post(New NameValueCollection From {{"ctl_DepCode", dep}, {"ctl_usrAlias", account}, {"ctl_usrName", name}, {"btnList", "查詢"}})
    End Function

    <Fact>
    Public Sub DepartmentAndPartOfANameFindJustThatUser()
        Dim dep1 As String = Browser.NewCode("dep"), dep2 As String = Browser.NewCode("dep")
        Dim wang As String = Browser.NewUser(dep1, "王小明"), lee As String = Browser.NewUser(dep1, "李大同"), wang2 As String = Browser.NewUser(dep2, "王小明")
        Dim b As Browser = Browser.SignIn("admin", "admin", "FrmSysBaseUserPicker.aspx")
        ' The department list opens with an empty-value "......" entry, so choosing no department
        ' is possible.
        Assert.Contains("value="""">......</option>", b.Html)
        Assert.Contains(dep1, b.Options("ctl_DepCode"))
        ' The department and part of the name must both match. The same name in the other
        ' department and another name in the same department are both left out.
        Dim html As String = Find(dep1, "", "小明")
        Assert.Contains(wang, html)
        Assert.DoesNotContain(lee, html)
        Assert.DoesNotContain(wang2, html)
    End Sub

    <Fact>
    Public Sub EachFilterAloneAndNoneAtAll()
        Dim dep1 As String = Browser.NewCode("dep"), dep2 As String = Browser.NewCode("dep")
        Dim a As String = Browser.NewUser(dep1, "陳阿土"), c As String = Browser.NewUser(dep2, "林阿花")
        Dim html As String = Find(dep1, "", "")
        Assert.Contains(a, html) : Assert.DoesNotContain(c, html)
        ' Part of an account, without its first two characters, finds that user on its own.
        html = Find("", c.Substring(2), "")
        Assert.Contains(c, html) : Assert.DoesNotContain(a, html)
        html = Find("", "", "阿花")
        Assert.Contains(c, html) : Assert.DoesNotContain(a, html)
        ' Filters combine: that name in the other department matches no one.
        Assert.DoesNotContain(c, Find(dep1, "", "阿花"))
        ' With every filter empty, users from both departments are listed.
        html = Find("", "", "")
        Assert.Contains(a, html) : Assert.Contains(c, html)
    End Sub

End Class
