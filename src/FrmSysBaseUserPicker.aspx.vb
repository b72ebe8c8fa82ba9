Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ToolsFun
Imports MyDBTools.DBSQLTool

''' <summary>
''' Filters sysBaseUser by department, alias and name, then shows the matching rows in DataList1.
''' </summary>
Public Class FrmSysBaseUserPicker
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The department list is filled only on the first request. On postbacks it keeps its items
        ' and selection from view state.
        If Not IsPostBack Then
            '取得部份代碼內容--------------------------------------------------
            Dim tblDepCode As DataTable = DB.DbSum.DAT.BaseCodeDT.GetDepCodeDT(Nothing, Nothing, Nothing, Nothing, Nothing)

            WebDDListFun.SetItems(ctl_DepCode, tblDepCode, "......", Nothing, False, False)
        End If
    End Sub

    Protected Sub btnList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnList.Click


        Dim tmpSql As String
        ' Starts as Nothing. VB string concatenation treats Nothing as an empty string, so an
        ' empty filter set leaves the base query unchanged.
        Dim tmpWhere As String


        Dim tmpParameters As New MyDBTools.DBBaseTool.ParameterCollection

        ' An empty selection or text field equals Nothing in a VB string comparison, so that
        ' filter is skipped. Each filled field adds one " And" clause plus its parameter, so all
        ' chosen filters must match.
        If Server.HtmlEncode(ctl_DepCode.SelectedValue) <> Nothing Then
            tmpWhere &= " And depCode=@parDepCode "
            tmpParameters.Add(GetSqlParameter("@parDepCode", ctl_DepCode.SelectedValue, SqlDbType.VarChar))
        End If

        If Server.HtmlEncode(ctl_usrAlias.Text.Trim) <> Nothing Then
            ' The value is wrapped in % so that it matches anywhere in the alias. Any % or _ the
            ' user types also acts as a wildcard.
            tmpWhere &= " And usrAlias Like @parUsrAlias "
            tmpParameters.Add(GetSqlParameter("@parUsrAlias", "%" & ctl_usrAlias.Text.Trim & "%", SqlDbType.VarChar))
        End If

        If Server.HtmlEncode(ctl_usrName.Text.Trim) <> Nothing Then
            tmpWhere &= " And usrName Like @parUsrName "
            tmpParameters.Add(GetSqlParameter("@parUsrName", "%" & ctl_usrName.Text.Trim & "%", SqlDbType.VarChar))
        End If



        ' "1=1" lets every filter start with " And". With no filters, every row is returned.
        tmpSql = " Select * From sysBaseUser Where 1=1 "
        tmpSql += tmpWhere

        Dim tmpDataTable As DataTable = GetDBTable(tmpSql, tmpParameters)
        With DataList1
            .DataSource = tmpDataTable
            .DataBind()

        End With

    End Sub
End Class
