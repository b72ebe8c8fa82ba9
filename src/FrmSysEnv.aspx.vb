' Lets the signed-in user pick a default year, month and unit, kept in session and, for year and
' month, also in sysBaseUser. Page_Load copies the session values into fields, finds the menu
' entry from the MenuAlias or MenuID query value, and reads the mod flag from its mode string;
' without a menu entry the request ends. On first load the year and unit lists are filled and
' preselected from those fields. Dropdown handlers rewrite session values, while the save and
' clear buttons write or null the stored year and month.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports ToolsFun.MsDbFun
Imports ToolsFun.WebMsgFun
Imports ToolsFun.WebDDListFun
Imports ToolsFun.StrFun
Imports ToolsFun.DateDiff
Imports ToolsFun.SysSecFun
Imports System.Web.HttpUtility
Imports DB.SystemData.DAT.SysDataDT
Imports DB.BasicData.DAT.BasicDataDT
Imports DB.Base.BIZ.BaseBiz
Imports DB.DbSum.DAT.DbSumDT
Imports DB.LSBAct.DAT.LSBActDT

Partial Class FrmSysEnv
    Inherits System.Web.UI.Page

#Region " Web Form 設計工具產生的程式碼 "

    '此為 Web Form 設計工具所需的呼叫。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '此為 Web Form 設計工具所需的預留位置宣告。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此為 Web Form 設計工具所需的程式碼。
        '請勿使用程式碼編輯器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Value of the mod key parsed from the menu mode; "2" widens the unit list to all units and
    ''' switches strShowFlag to block.
    ''' </summary>
    Dim strModFlag As String        '傳入自動模式
    Dim strRptFlag As String        '判斷是否為單位主管
    Dim intDefYear As Integer       '系統預設年度
    Dim intDefMonth As Integer      '系統預設月份
    Dim strDefDepNo As String       '系統預設登入者的部門代碼
    Dim strDefUserNo As String      '系統預設登入者帳號
    Dim strDefUserName As String    '系統預設登入者姓名
    Dim strDefDepName As String     '系統預設登入者部門名稱
    Dim strDefRankNo As String      '登入部門之職務等級 1,2,3
    Dim strSysUserNo As String      '使用者帳號,對應sysBaseUser.PK_usrID ,為流水號
    Dim BindFlag As Boolean = False

    Dim strAddYear, strAddNo As String

    Dim strLoginDepName As String
    Dim strLoginUserName As String
    Dim strLoginDepNo As String
    Dim strLoginUserNo As String
    Public strShowPath As String
    ''' <summary>
    ''' CSS display value, set to block in Page_Load only when strModFlag is "2".
    ''' </summary>
    Public strShowFlag As String = "display:none"
    Dim strDefMenuAlias As String


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Read on every request, before this postback's change handlers run, so the fields hold
        ' the values as they stood before this request.
        intDefYear = Session("Default_Year")
        intDefMonth = Session("Default_Month")
        strDefDepNo = Session("Default_UnitNo")
        strDefUserNo = Session("Default_UserNo")
        strDefUserName = Session("Default_UserName")
        strDefDepName = Session("Default_UnitName")
        strDefRankNo = Session("Default_RankNo")
        strLoginDepName = Session("Login_UnitName")
        strLoginUserName = Session("Login_UserName")
        strLoginDepNo = Session("Login_UnitNo")
        strLoginUserNo = Session("Login_UserNo")
        strSysUserNo = Session("Login_UserSysNo")
        strModFlag = ""
        strDefMenuAlias = Server.UrlDecode(Request.QueryString("MenuAlias") & "")

        Dim strDefMenuNo As String = ""
        If strDefMenuAlias <> vbNullString Then
            Dim strSQL As String
            Dim dt As DataTable
            ' Quotes are doubled so the alias stays inside the string literal; Top 1 keeps a
            ' single row when several aliases partly match.
            strSQL = " Select Top 1 PK_MnuNo, mnuUrl From sysMenuBase Where mnuAlias Like '%" & strDefMenuAlias.Replace("'", "''") & "%'"
            dt = GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
            If dt.Rows.Count > 0 Then
                strDefMenuNo = dt.Rows(0).Item("PK_MnuNo") & ""
            End If
        End If
        ' Alias absent or unmatched, so the MenuID query value is used instead.
        If strDefMenuNo = "" Then
            strDefMenuNo = Request.QueryString("MenuID")
        End If
        Dim sl As SortedList
        If strDefMenuNo <> vbNullString Then
            sl = GetMenuModeDT(strDefMenuNo, Nothing)
            ' An empty PK_MnuNo means no menu row came back for this number; the message is shown
            ' and Response.End stops the page.
            If sl("PK_MnuNo") & "" = "" Then '這樣寫是為了下面的代碼寫方便而已!
                Show("您沒有權限進入此單元。")
                Response.End()
            Else
                ' Mode strings hold pairs such as "mod=2&x=1", which split into "mod=2" and "x=1";
                ' keys are compared lowercased, and a later mod pair overrides an earlier one.
                Dim TempMode() As String = Split(sl("mnuMode") & "", "&")
                Dim i As Integer
                For i = 0 To UBound(TempMode)
                    If LCase(Split(TempMode(i), "=")(0)) = "mod" Then
                        strModFlag = Split(TempMode(i), "=")(1)
                    End If
                Next
            End If
        Else
            Show("您沒有權限進入此單元。")
            Response.End()
        End If

        If strModFlag = "2" Then
            strShowFlag = "display:block"
        Else
            strShowFlag = "display:none"
        End If
        If Not IsPostBack Then
            GetDefYear()
            DDLDefYear.SelectedIndex = FindIdx(DDLDefYear.Items, intDefYear, False)
            DDLDefMonth.SelectedIndex = FindIdx(DDLDefMonth.Items, intDefMonth, False)
            LoadDDLDepData()
        Else
            ' The script runs in the browser only after the whole response, by which time this
            ' postback's change handlers have updated the session, so the reloaded top frame sees
            ' the new year.
            Response.Write("<script>try{ parent.topFrame.location.reload();}catch(e){;}</script>")  '更新學年於Title上
        End If
    End Sub

    '動態更新單位名稱--------------------------------------------------------
    Private Sub LoadDDLDepData()
        ' Derived from the default year and month; both GetDepDT calls below receive it.
        Dim strStopDate As String = GetBasicDataStopDate(intDefYear, intDefMonth)
        Dim dt As DataTable
        Dim DDLDep As DropDownList

        DDLDep = CType(FindControl("DDLChangeDep"), DropDownList)
        ' FindControl gives Nothing when the page has no DDLChangeDep, and the unit list is then
        ' skipped.
        If Not DDLDep Is Nothing Then
            ' Mode 2 passes no unit number, so the list is not limited to the user's default unit;
            ' otherwise strDefDepNo is passed.
            If strModFlag = "2" Then
                dt = GetDepDT(Nothing, Nothing, Nothing, strStopDate, 0, False, Nothing, Nothing)
                SetItems(DDLDep, dt, Nothing, Nothing, False, True)
            Else
                dt = GetDepDT(Nothing, strDefDepNo, Nothing, strStopDate, 0, False, Nothing, Nothing)
                SetItems(DDLDep, dt, Nothing, Nothing, False, True)
            End If
            DDLDep.SelectedIndex = FindIdx(DDLDep.Items, strDefDepNo, False)
        End If
    End Sub

    '設定年度下拉選單--------------------------------------------------------------
    Private Sub GetDefYear()
        Dim strSQL As String
        Dim dt As DataTable
        Dim i As Integer
        strSQL = " Select Distinct acmYear From actMain Where acmYear >0 " & _
                 " Order By acmYear "

        dt = GetDbTable(strSQL, Nothing, Nothing, Nothing, -1)
        DDLDefYear.Items.Clear()

        ' With no stored years, the current Gregorian year minus 1911 is added as a row, so the
        ' loop below still yields three entries.
        If dt.Rows.Count = 0 Then   '若無資料,則自動顯示今年的民國年度
            Dim dr As DataRow
            dr = dt.NewRow
            dr("acmYear") = DateTime.Today.Year - 1911
            dt.Rows.Add(dr)
        End If

        ' The stored years are bracketed by one year before and one after, e.g. rows 110 and 111
        ' give 109, 110, 111, 112.
        For i = 0 To dt.Rows.Count - 1
            If i = 0 Then
                DDLDefYear.Items.Add(New ListItem(dt.Rows(i).Item(0) - 1, dt.Rows(i).Item(0) - 1))
            End If
            DDLDefYear.Items.Add(New ListItem(dt.Rows(i).Item(0), dt.Rows(i).Item(0)))
            If i = dt.Rows.Count - 1 Then
                DDLDefYear.Items.Add(New ListItem(dt.Rows(i).Item(0) + 1, dt.Rows(i).Item(0) + 1))
            End If
        Next

    End Sub
    ''' <summary>
    ''' A zero argument is written as NULL, which is how BtnClear resets both stored defaults; the
    ''' row is chosen by strSysUserNo. Errors are shown rather than raised, and the command is
    ''' disposed either way.
    ''' </summary>
    Private Sub UpdateData(ByVal parYear As Integer, ByVal parMonth As Integer)
        '更新sysBaseUser的年度及月份
        Dim myCommand As New SqlCommand
        Dim strSQL As String

        strSQL = " UPDATE sysBaseUser SET usrDefYear = @parYear , usrDefMonth=@parMonth WHERE PK_usrNo = @parSysUserNo "
        With myCommand
            .CommandText = strSQL
            With .Parameters
                .Add(New SqlParameter("@parYear", IIf(parYear = 0, DBNull.Value, parYear))) '傳入參數_預設年度
                .Add(New SqlParameter("@parMonth", IIf(parMonth = 0, DBNull.Value, parMonth))) '傳入參數_預設月份
                .Add(New SqlParameter("@parSysUserNo", strSysUserNo)) '傳入參數_使用者帳號
            End With
        End With
        Try
            GetDbVal(myCommand, Nothing, Nothing, -1)
        Catch Ex As Exception
            Show(Ex.Message)
        Finally
            myCommand.Parameters.Clear()
            myCommand.Dispose()
        End Try
    End Sub
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        ' Only year and month are stored; the unit choice lives in session only.
        Me.UpdateData(CType(Me.DDLDefYear.SelectedValue, Integer), CType(Me.DDLDefMonth.SelectedValue, Integer))
    End Sub

    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClear.Click
        Me.UpdateData(0, 0)
    End Sub

    Private Sub DDLDefYear_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLDefYear.SelectedIndexChanged
        ' Session only; it reaches sysBaseUser only when BtnSave is clicked.
        Session("Default_Year") = Me.DDLDefYear.SelectedValue
    End Sub

    Private Sub DDLDefMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLDefMonth.SelectedIndexChanged
        Session("Default_Month") = Me.DDLDefMonth.SelectedValue
    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    End Sub

    Protected Sub DDLChangeDep_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDLChangeDep.SelectedIndexChanged
        ' Value and text are stored together so the default unit number and its name stay in step.
        Session("Default_UnitNo") = DDLChangeDep.SelectedItem.Value
        Session("Default_UnitName") = DDLChangeDep.SelectedItem.Text
        Show("目前單位已預設為" & DDLChangeDep.SelectedItem.Text)
    End Sub

End Class
