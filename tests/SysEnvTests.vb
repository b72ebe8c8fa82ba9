Imports System.Collections.Specialized

' FrmSysEnv: the signed-in user's default year, month and department.
Public Class SysEnvTests

    ''' <summary>
    ''' ThisYear is the Minguo year, which is the Gregorian year minus 1911; for example, 2021 gives
    ''' 110.
    ''' </summary>
    Private Shared ReadOnly ThisYear As Integer = Date.Today.Year - 1911

    ''' <summary>
    ''' NewMenu adds a menu row that points at FrmSysEnv with the given mode string, and returns the
    ''' row's key as text; the &amp; "" turns the query result into a string.
    ''' </summary>
    Private Shared Function NewMenu(ByVal mode As String) As String
        Dim strAlias As String = Browser.Unique("選單")
        Browser.Sql("Insert Into sysMenuBase (mnuAlias, mnuUrl, mnuMode) Values (@p0, 'FrmSysEnv.aspx', @p1)", strAlias, mode)
        Return Browser.Sql("Select PK_MnuNo From sysMenuBase Where mnuAlias = @p0", strAlias) & ""
    End Function

    Private Shared Function Years(ByVal b As Browser) As String()
        ' Dropping the trailing asterisk lets the chosen year compare equal to the others.
        Return b.Options("DDLDefYear").Select(Function(o) o.TrimEnd("*"c)).ToArray()
    End Function

    <Fact>
    Public Sub SavedYearAndMonthOpenTheNextSignIn()
        Dim menu As String = "FrmSysEnv.aspx?MenuID=" & NewMenu("mod=1")
        Dim account As String = Browser.NewUser("A01")
        Dim b As Browser = Browser.SignIn(account, account, menu)
        ' A user with no stored default sees the current month chosen.
        Assert.Contains(Date.Today.Month & "*", b.Options("DDLDefMonth"))
        Dim year As String = Years(b)(0)
        b.Post(New NameValueCollection From {{"DDLDefYear", year}}, "DDLDefYear")
        b.Post(New NameValueCollection From {{"DDLDefMonth", "5"}}, "DDLDefMonth")
        ' Changing either list posts back but stores nothing: usrDefYear stays null until BtnSave.
        Assert.Equal(1L, Browser.Sql("Select Count(*) From sysBaseUser Where usrAlias = @p0 And usrDefYear Is Null", account))
        b.Post(New NameValueCollection From {{"BtnSave", "儲存"}})
        Assert.Empty(b.Alerts())

        b = Browser.SignIn(account, account, menu)
        Assert.Contains(year & "*", b.Options("DDLDefYear"))
        ' The month list always has twelve entries, and the saved month 5 is chosen.
        Assert.Equal(12, b.Options("DDLDefMonth").Count)
        Assert.Contains("5*", b.Options("DDLDefMonth"))
    End Sub

    <Fact>
    Public Sub ClearWritesNullToBoth()
        Dim account As String = Browser.NewUser("A01")
        ' Both columns are filled first so that clearing them can be seen.
        Browser.Sql("Update sysBaseUser Set usrDefYear = 100, usrDefMonth = 2 Where usrAlias = @p0", account)
        Dim b As Browser = Browser.SignIn(account, account, "FrmSysEnv.aspx?MenuID=" & NewMenu("mod=1"))
        b.Post(New NameValueCollection From {{"BtnClear", "清除"}})
        Assert.Equal(1L, Browser.Sql("Select Count(*) From sysBaseUser Where usrAlias = @p0 And usrDefYear Is Null And usrDefMonth Is Null", account))
    End Sub

    <Fact>
    Public Sub OnlyAKnownMenuOpensThePage()
        Dim menu As String = NewMenu("mod=1")
        Dim strAlias As String = Browser.Sql("Select mnuAlias From sysMenuBase Where PK_MnuNo = @p0", menu)
        Dim b As Browser = Browser.SignIn("admin", "admin")
        ' The second query joins an unknown MenuID with an alias stripped of its first two
        ' characters. It still opens the page, so this part of the alias is matched on its own.
        For Each query As String In {"MenuID=" & menu, "MenuAlias=" & Uri.EscapeDataString(strAlias.Substring(2)) & "&MenuID=999999"}
            b.Get("FrmSysEnv.aspx?" & query)
            Assert.Empty(b.Alerts())
            Assert.Contains("DDLDefYear", b.Html)
        Next
        ' An unknown id, an unknown alias, or no query at all each get the no-permission alert,
        ' and no form is rendered.
        For Each query As String In {"MenuID=999999", "MenuAlias=nomenu", ""}
            b.Get("FrmSysEnv.aspx?" & query)
            Assert.Equal({"您沒有權限進入此單元。"}, b.Alerts())
            Assert.DoesNotContain("DDLDefYear", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub YearsArePaddedAroundTheStoredOnesOrThisYear()
        Dim page As String = "FrmSysEnv.aspx?MenuID=" & NewMenu("mod=1")
        Browser.Sql("Delete From actMain")
        Dim b As Browser = Browser.SignIn("admin", "admin", page)
        ' With actMain empty, the list is this year with one year on each side, and this year is
        ' chosen.
        Assert.Equal({CStr(ThisYear - 1), ThisYear & "*", CStr(ThisYear + 1)}, b.Options("DDLDefYear"))
        Browser.Sql("Insert Into actMain (acmYear) Values (111), (110), (111), (0)")
        b.Get(page)
        ' Stored years 111, 110, 111 and 0 give 109 to 112: the smallest real year 110 minus one
        ' and the largest 111 plus one. The duplicate collapses and 0 is left out.
        Assert.Equal({"109", "110", "111", "112"}, Years(b))
    End Sub

    <Fact>
    Public Sub DepartmentListsFollowTheModeAndChoosingOneSetsTheSession()
        ' One department never stops, one stopped in 2000, and one stops in 2999, so only the
        ' stopped one counts as out of use.
        Dim dep As String = Browser.NewCode("dep"), stopped As String = Browser.NewCode("dep", "2000/12/31"), later As String = Browser.NewCode("dep", "2999/12/31")
        Dim account As String = Browser.NewUser(dep)
        Dim b As Browser = Browser.SignIn(account, account, "FrmSysEnv.aspx?MenuID=" & NewMenu("mod=1"))
        ' Mode 1 offers only the user's own department, and the block with this list is hidden.
        Assert.Equal({dep & "*"}, b.Options("DDLChangeDep"))
        Assert.Contains("<div style=""display:none"">", b.Html)

        Dim page As String = "FrmSysEnv.aspx?MenuID=" & NewMenu("x=1&mod=2")
        b.Get(page)
        Assert.Contains(dep & "*", b.Options("DDLChangeDep"))
        Assert.Contains(later, b.Options("DDLChangeDep"))
        Assert.Contains("A01", b.Options("DDLChangeDep"))
        Assert.DoesNotContain(stopped, b.Options("DDLChangeDep"))
        ' Choosing A01 reports the new default department and shows the hidden block. The reload
        ' that follows shows the choice kept in the session.
        b.Post(New NameValueCollection From {{"DDLChangeDep", "A01"}}, "DDLChangeDep")
        Assert.Equal({"目前單位已預設為總務處"}, b.Alerts())
        Assert.Contains("<div style=""display:block"">", b.Html)
        b.Get(page)
        Assert.Contains("A01*", b.Options("DDLChangeDep"))
    End Sub

End Class
