Imports System.Web.UI.WebControls
Imports ToolsFun.WebDDListFun

' The rules of the list helpers and of the stop date that the pages rest on.
Public Class HelperTests

    <Fact>
    Public Sub ListsAreFilledFromTheTableAndFoundByValue()
        Dim dt As New DataTable
        dt.Columns.Add("code") : dt.Columns.Add("name")
        dt.Rows.Add("A", "甲") : dt.Rows.Add("B", "乙")
        Dim ddl As New DropDownList
        SetItems(ddl, dt, "......", Nothing, False, False)
        Assert.Equal({"", "A", "B"}, ddl.Items.Cast(Of ListItem)().Select(Function(i) i.Value))
        Assert.Equal("乙", ddl.Items(2).Text)
        Assert.Equal(2, FindIdx(ddl.Items, "B", False))
        Assert.Equal(-1, FindIdx(ddl.Items, "C", False))

        ' Refilled, the list keeps the chosen value when asked to, and has no first item.
        ddl.SelectedIndex = 2
        SetItems(ddl, dt, Nothing, Nothing, False, True)
        Assert.Equal({"A", "B"}, ddl.Items.Cast(Of ListItem)().Select(Function(i) i.Value))
        Assert.Equal("B", ddl.SelectedValue)
    End Sub

    <Fact>
    Public Sub StopDateIsTheFirstDayOfTheMinguoYearAndMonth()
        Assert.Equal("2021/03/01", DB.BasicData.DAT.BasicDataDT.GetBasicDataStopDate(110, 3))
    End Sub

End Class
