Imports System.Collections.Specialized

' FrmSysCode: the basic data records, browsed, added, edited, deleted, searched and located.
Public Class SysCodeTests

    ''' <summary>
    ''' Open signs in as admin and lands on FrmSysCode, giving each step a fresh session.
    ''' </summary>
    Private Shared Function Open() As Browser
        Return Browser.SignIn("admin", "admin", "FrmSysCode.aspx")
    End Function

    ''' <summary>
    ''' The button's caption is posted as its value next to its name. Any optional fields are added
    ''' to the same form after it.
    ''' </summary>
    Private Shared Sub Click(ByVal b As Browser, ByVal button As String, ByVal text As String, Optional ByVal fields As NameValueCollection = Nothing)
        Dim form As New NameValueCollection From {{button, text}}
        If fields IsNot Nothing Then form.Add(fields)
        b.Post(form)
    End Sub

    ''' <summary>
    ''' Locate names the search box itself as the second argument of Post, the slot that grid links
    ''' fill from b.Target, so no button is posted with it.
    ''' </summary>
    Private Shared Sub Locate(ByVal b As Browser, ByVal text As String)
        b.Post(New NameValueCollection From {{"TBSearchSql", text}}, "TBSearchSql")
    End Sub

    ''' <summary>
    ''' NewRecord writes the row straight to the table, skipping the page. The organisation name is
    ''' the system name with a prefix, so searches on either field can find it.
    ''' </summary>
    Private Shared Function NewRecord(ByVal name As String, ByVal team As String) As String
        Browser.Sql("Insert Into basBaseData (sysName, sysOrgName, teaCode, sysOrgTel) Values (@p0, @p1, @p2, '02')", name, "機關" & name, team)
        Return name
    End Function

    ''' <summary>
    ''' A count of zero shows that the page stored nothing under that name or has renamed the row.
    ''' </summary>
    Private Shared Function Count(ByVal name As String) As Integer
        Return Browser.Sql("Select Count(*) From basBaseData Where sysName = @p0", name)
    End Function

    ' The form shows the record, and the grid marks its row.
    Private Shared Sub AssertShows(ByVal b As Browser, ByVal typed As NameValueCollection, ByVal team As String)
        For Each key As String In typed.AllKeys
            Assert.Equal(typed(key), b.Field(key))
        Next
        ' The team list holds just one option, the record's team, with the trailing asterisk that
        ' marks the chosen option in these tests.
        Assert.Equal({team & "*"}, b.Options("DDLTeam"))
        Assert.Contains(">名稱" & team & "<", b.Html)
        ' In the grid, the "V" cell just before the system name marks the current record's row.
        Assert.Contains("<td>V</td><td>" & typed("TBSysName") & "</td>", b.Html)
    End Sub

    <Fact>
    Public Sub AddedRecordIsFoundAgainWithAllItsFieldsAsTyped()
        Dim team As String = Browser.NewCode("tea")
        Dim typed As New NameValueCollection From {{"TBSysName", Browser.Unique("S")}, {"TBOrgName", "臺北市政府"}, {"TBOrgAddr", "市府路1號"},
            {"TBSysPath", "/sys"}, {"TBOrgTel", "02-2720"}, {"TBOrgID", "ID123"}, {"TBOrgChief", "王首長"}, {"TBOrgNo", "NO456"},
            {"TBDefBank", "臺灣銀行"}, {"TBDefYear", "115"}, {"TBDefMonth", "3"}, {"TBTax", "0.05"}, {"TBTaxFree", "20000"}}
        Dim b As Browser = Open()
        Click(b, "BtnAdd", "新增")
        Assert.Contains(team, b.Options("DDLTeam"))
        Click(b, "BtnSave", "存檔", New NameValueCollection(typed) From {{"DDLTeam", team}})
        ' No alert means the save passed every check.
        Assert.Empty(b.Alerts())
        AssertShows(b, typed, team)

        ' A fresh session that locates the name proves the record was stored, not only echoed back
        ' by the page.
        b = Open()
        Locate(b, typed("TBSysName"))
        AssertShows(b, typed, team)
    End Sub

    <Fact>
    Public Sub EditKeepsTheTeamAndDeleteRemovesTheRecord()
        Dim team As String = Browser.NewCode("tea")
        Dim name As String = NewRecord(Browser.Unique("E"), team)
        Dim b As Browser = Open()
        Locate(b, name)
        Click(b, "BtnEdit", "修改")
        ' Only the name and the phone are posted. The organisation name from the insert and the
        ' team must still survive the save.
        Click(b, "BtnSave", "存檔", New NameValueCollection From {{"TBSysName", name & "X"}, {"TBOrgTel", "03-999"}})
        AssertShows(b, New NameValueCollection From {{"TBSysName", name & "X"}, {"TBOrgName", "機關" & name}, {"TBOrgTel", "03-999"}}, team)
        ' The old name is gone, so the save renamed the row rather than adding a second one.
        Assert.Equal(0, Count(name))

        Click(b, "BtnDelete", "刪除")
        Assert.Equal(0, Count(name & "X"))
        ' The search for the old, deleted name matches nothing, so the second delete finds no
        ' current record and answers with its message.
        Click(b, "BtnSearch", "查詢")
        Click(b, "BtnSearch", "開始", New NameValueCollection From {{"TBSysName", name}})
        Click(b, "BtnDelete", "刪除")
        Assert.Equal({"無資料可刪除"}, b.Alerts())
    End Sub

    <Fact>
    Public Sub SearchPagesAndLocate()
        ' Twelve names with two-digit numbers give the order 01 to 12, so ten fill page 1 and two
        ' fall on page 2.
        Dim prefix As String = Browser.Unique("Q")
        For i As Integer = 1 To 12
            NewRecord(prefix & i.ToString("00"), "T01")
        Next
        Dim b As Browser = Open()
        ' The search button turns the form into search mode: the boxes are emptied and the
        ' button's caption becomes "開始". Cancel restores the caption.
        Click(b, "BtnSearch", "查詢")
        Assert.Equal("", b.Field("TBSysName"))
        Assert.Equal("開始", b.Field("BtnSearch"))
        Click(b, "BtnCancel", "取消")
        Assert.Equal("查詢", b.Field("BtnSearch"))

        Click(b, "BtnSearch", "查詢")
        Click(b, "BtnSearch", "開始", New NameValueCollection From {{"TBSysName", prefix}})
        Assert.Contains("<td>V</td><td>" & prefix & "01</td>", b.Html)
        Assert.Contains(prefix & "10", b.Html)
        Assert.DoesNotContain(prefix & "11", b.Html)
        ' The pager link for page 2 is found by its text. That page shows 11 and 12 and drops 10.
        b.Post(New NameValueCollection, b.Target(">2</a>"))
        Assert.Contains(prefix & "12", b.Html)
        Assert.DoesNotContain(prefix & "10", b.Html)
        b.Post(New NameValueCollection, b.Target(">1</a>"))
        ' The "選" link in row 03 makes that record current and loads it into the form.
        b.Post(New NameValueCollection, b.Target(">選</a></td><td>" & prefix & "03<"))
        Assert.Contains("<td>V</td><td>" & prefix & "03</td>", b.Html)
        Assert.Equal(prefix & "03", b.Field("TBSysName"))
        ' Locate finds 12 although it lies on the other page, and the grid moves there with its
        ' row marked.
        Locate(b, prefix & "12")
        Assert.Contains("<td>V</td><td>" & prefix & "12</td>", b.Html)
        Assert.Equal(prefix & "12", b.Field("TBSysName"))
        Locate(b, prefix & "99")
        Assert.Equal({"找不到該筆資料。"}, b.Alerts())

        Click(b, "BtnSearch", "查詢")
        ' The organisation name alone filters: only the row whose name was derived from 11 is
        ' listed.
        Click(b, "BtnSearch", "開始", New NameValueCollection From {{"TBOrgName", "機關" & prefix & "11"}})
        Assert.Contains("<td>V</td><td>" & prefix & "11</td>", b.Html)
        Assert.DoesNotContain(prefix & "12", b.Html)
    End Sub

    <Fact>
    Public Sub BlankNamesAreRefused()
        Dim name As String = Browser.Unique("B")
        Dim b As Browser = Open()
        Click(b, "BtnAdd", "新增")
        ' The system name is checked first. Only after it is given does the blank organisation
        ' name get its own message. Neither attempt stores a row.
        Click(b, "BtnSave", "存檔", New NameValueCollection From {{"TBOrgName", "機關"}})
        Assert.Equal({"請輸入系統名稱。"}, b.Alerts())
        Click(b, "BtnSave", "存檔", New NameValueCollection From {{"TBSysName", name}, {"TBOrgName", ""}})
        Assert.Equal({"請輸入機關名稱。"}, b.Alerts())
        Assert.Equal(0, Count(name))
    End Sub

End Class
