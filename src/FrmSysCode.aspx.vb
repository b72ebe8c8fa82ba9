Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing.Color
Imports ToolsFun
Imports DB.BasicData

''' <summary>
''' Serves as the page for viewing and maintaining basBaseData records, holding the system name,
''' organization details, team, default year and month, and tax settings for each record.
''' ViewState("strWorkStatus") holds the current mode. The values "add", "edit" and "search" lock
''' the grid so that paging and row clicks are ignored, while any other value lets the grid drive
''' what the form shows. Event handlers only queue data through LoadDataSet, and Page_PreRender does
''' the binding and fills the form.
''' </summary>
Public Class FrmSysCode
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the table last loaded by LoadDataSet. It is rebuilt on every request that loads data
    ''' and is not kept across postbacks.
    ''' </summary>
    Private objMasterDT As DataTable = New DataTable
    ''' <summary>
    ''' Set by LoadDataSet and cleared by Page_PreRender. This makes DataBind run once, after all
    ''' event handlers have changed the page index or the filter.
    ''' </summary>
    Private BindFlag As Boolean = False
    ''' <summary>
    ''' Plain fields that reset on every request. BtnSave_Click sets strAddID after an insert, and
    ''' Page_PreRender reads and clears it in the same request.
    ''' </summary>
    Dim strAddID, strAddOrg As String
    Dim intDefYear As Integer
#Region "Windows Form 設計工具產生的程式碼 "

    '  windows Form 設計工具所需的呼叫。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' 設計工具所需的呼叫。
        InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BtnExit.Visible = False
        BtnPrint.Visible = False
        ' Read again on every request from Session. A missing session value converts to 0.
        intDefYear = CType(Session("Default_Year"), Integer)
        If Not IsPostBack Then
            ' On the first load ViewState holds no filter, so FindSqlText returns "" and every
            ' record is loaded. The system-name argument is left as Nothing.
            LoadDataSet(, FindSqlText())
            BtnSaveStatus()
            ' Delete needs two browser confirmations. If either is cancelled the click returns
            ' false and no postback happens.
            BtnDelete.Attributes.Add("onclick", "if(confirm('是否確定刪除本筆資料?')) return confirm('確定要永久刪除本筆資料?'); else return false;")
        End If

    End Sub

    Private Sub LoadDataSet(Optional ByVal parSysName As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)

        ' Only sets the data source and raises BindFlag. The actual DataBind is deferred to
        ' Page_PreRender.
        objMasterDT = DB.SystemData.DAT.SysDataDT.GetSysDataDT(parSysName, parWhereTxt, parOrderTxt)

        ' Bind Grid
        Me.DataGrid1.DataSource = objMasterDT
        BindFlag = True

    End Sub

    ''' <summary>
    ''' Returns the search filter fragment saved by BtnSearch_Click in ViewState, or "" when no
    ''' search has been run.
    ''' </summary>
    Private Function FindSqlText() As String
        Dim objVal As Object = ViewState("strFindSql")
        If objVal Is Nothing Then Return ""
        Return CStr(objVal)
    End Function

    ''' <summary>
    ''' Fills DDLTeam with teams for today's date. When EmptyFlag is True, "全部" is passed as an
    ''' extra item text; otherwise Nothing is passed. The only shown caller is BtnAddStatus, which
    ''' uses the default False.
    ''' </summary>
    Private Sub LoadDDLData(Optional ByVal EmptyFlag As Boolean = False)
        ' Bind DDLTeam
        If EmptyFlag = True Then
            ToolsFun.WebDDListFun.SetItems(DDLTeam, DB.BasicData.DAT.BasicDataDT.GetTeamDT("Select teaCode as TeamID, teaName as TeamName ", Nothing, Nothing, CStr(Date.Today.Date), Nothing, Nothing), "全部", Nothing, False, True)
        Else
            ToolsFun.WebDDListFun.SetItems(DDLTeam, DB.BasicData.DAT.BasicDataDT.GetTeamDT("Select teaCode as TeamID, teaName as TeamName ", Nothing, Nothing, CStr(Date.Today.Date), Nothing, Nothing), Nothing, Nothing, False, True)
        End If

    End Sub

    Private Sub ShowGridSelectData(ByVal parRow As DataRow)
        With parRow  '可將重復出現的變數（最長的那個）
            ' Fill Form

            TBSysName.Text = parRow("SysName") & ""
            ' Appending "" turns a DBNull column into an empty string, so empty database fields
            ' show as blank text boxes.
            TBOrgAddr.Text = parRow("OrgAddr") & ""
            TBSysPath.Text = parRow("SysPath") & ""
            TBOrgName.Text = parRow("OrgName") & ""
            TBOrgTel.Text = parRow("OrgTel") & ""
            TBOrgID.Text = parRow("OrgID") & ""
            TBOrgChief.Text = parRow("OrgChief") & ""
            TBOrgNo.Text = parRow("OrgNo") & ""
            TBDefBank.Text = parRow("DefBank") & ""
            ' The dropdown is replaced with a single item built from the row, so the record's team
            ' displays even when the full team list is not loaded. BtnAddStatus reloads the full
            ' list before editing.
            Dim li As ListItem = New ListItem()
            li.Value = parRow("TeamCode") & ""
            li.Text = parRow("TeamName") & ""
            DDLTeam.Items.Clear()
            DDLTeam.Items.Add(li)
            TBDefYear.Text = parRow("DefYear") & ""
            TBDefMonth.Text = parRow("DefMonth") & ""
            TBTax.Text = parRow("Tax") & ""
            TBTaxFree.Text = parRow("TaxFree") & ""


        End With

    End Sub

    ''' <summary>
    ''' Loads records matching the system name and filter and shows the first one. When nothing
    ''' matches, the form keeps its current contents.
    ''' </summary>
    Private Sub GetCurrentData(Optional ByVal parSysName As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)
        Dim objDT As DataTable = DB.SystemData.DAT.SysDataDT.GetSysDataDT(parSysName, parWhereTxt, parOrderTxt)
        With objDT
            If .Rows.Count > 0 Then
                ShowGridSelectData(.Rows(0))
            End If
            .Dispose()
        End With

    End Sub

    Private Sub MoveToCurrentData(Optional ByVal parSysName As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)
        ' parSysName is not passed to the query. All rows under the filter are fetched, and the
        ' match is found by a prefix scan below.
        Dim objDT As DataTable = DB.SystemData.DAT.SysDataDT.GetSysDataDT(, parWhereTxt, parOrderTxt)
        Dim intI As Integer
        With objDT
            If .Rows.Count > 0 Then
                For intI = 0 To .Rows.Count - 1
                    ' Takes the first row whose SysName starts with the given text. "AB" matches
                    ' "ABC" as well as "AB".
                    Select Case .Rows(intI).Item("SysName").StartsWith(parSysName)
                        Case True
                            ' Fill Form
                            ShowGridSelectData(.Rows(intI))
                            ' Move DataGrid Cursor
                            DataGrid1.DataSource = objDT
                            ' Turns the row's position in the whole table into a page and a row
                            ' within that page. With PageSize 10, row 23 gives SelectedIndex 3 on
                            ' page 2.
                            DataGrid1.SelectedIndex = intI Mod DataGrid1.PageSize
                            DataGrid1.CurrentPageIndex = intI \ DataGrid1.PageSize
                            DataGrid1.DataBind()
                            Exit For
                        Case Else
                            ' The not-found message is shown only after the last row fails. When
                            ' the table is empty, the loop is skipped and no message is shown.
                            If intI = .Rows.Count - 1 Then
                                WebMsgFun.Show("找不到該筆資料。")
                            End If
                    End Select
                Next

            End If
            .Dispose()
        End With

    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Binding happens here, after every event handler has run. This way a page change or a new
        ' filter set during the postback is reflected in the grid.
        If Me.BindFlag Then
            Me.DataGrid1.DataBind()
            Me.BindFlag = False
        End If
        ' In an unlocked mode the form is refreshed from the grid. A ViewState value of Nothing
        ' compares as "", so it counts as unlocked.
        If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" AndAlso ViewState("strWorkStatus") <> "search" Then

            If Me.DataGrid1.Items.Count > 0 Then
                ' Clamps the selection into the rows actually shown, for example after a delete
                ' shortens the page or a search resets the index to -1.
                If Me.DataGrid1.SelectedIndex > Me.DataGrid1.Items.Count - 1 Then Me.DataGrid1.SelectedIndex = Me.DataGrid1.Items.Count - 1
                If Me.DataGrid1.SelectedIndex < 0 Then Me.DataGrid1.SelectedIndex = 0
                ' After an insert, strAddID is set, so the grid jumps to the new record instead of
                ' staying on the old selection.
                If strAddID <> Nothing Then
                    MoveToCurrentData(strAddID, FindSqlText())
                    strAddID = Nothing
                Else
                    ' Cell 1 of the selected row holds the system name used to reload that record
                    ' into the form.
                    GetCurrentData(Me.DataGrid1.Items(DataGrid1.SelectedIndex).Cells(1).Text, FindSqlText())
                End If
                ' Marks the selected row with "V" in the first column. This runs after
                ' MoveToCurrentData, so the mark follows the jump.
                Me.DataGrid1.Items(Me.DataGrid1.SelectedIndex).Cells(0).Text = "V"
            Else
                ' An empty grid leaves nothing to show, so the form is cleared.
                TxtClear()
            End If


        Else

            ' In a locked mode, only the selection is clamped and marked. The form is left alone
            ' so typed input or search criteria are not overwritten.
            If Me.DataGrid1.Items.Count > 0 Then
                If Me.DataGrid1.SelectedIndex > Me.DataGrid1.Items.Count - 1 Then Me.DataGrid1.SelectedIndex = Me.DataGrid1.Items.Count - 1
                If Me.DataGrid1.SelectedIndex < 0 Then Me.DataGrid1.SelectedIndex = 0
                Me.DataGrid1.Items(Me.DataGrid1.SelectedIndex).Cells(0).Text = "V"
            End If

        End If


    End Sub

    ''' <summary>
    ''' Remembers the page and row when entering a locked mode. intRecNo lets
    ''' DataGrid1_SelectedIndexChanged undo row clicks while locked.
    ''' </summary>
    Private Sub GetCurrentIndex()
        ViewState("intPageNo") = Me.DataGrid1.CurrentPageIndex
        ViewState("intRecNo") = Me.DataGrid1.SelectedIndex

    End Sub

    Private Sub TBSearchSql_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBSearchSql.TextChanged
        ' Jumps to the first record whose name starts with the typed text. The box is then reset
        ' to its prompt text whether or not anything was found.
        If TBSearchSql.Text <> "" Then
            MoveToCurrentData(TBSearchSql.Text, FindSqlText())
        End If
        TBSearchSql.Text = "輸入系統名稱"

    End Sub

    ''' <summary>
    ''' Used for both add and edit. It unlocks every input, records the current position, and loads
    ''' the full team list in place of the single item set by ShowGridSelectData.
    ''' </summary>
    Private Sub BtnAddStatus()

        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        BtnSearch.Enabled = False
        BtnPrint.Enabled = False
        TBSysName.Enabled = True
        TBOrgAddr.Enabled = True
        TBSysPath.Enabled = True
        TBOrgName.Enabled = True
        TBOrgTel.Enabled = True
        TBOrgID.Enabled = True
        TBOrgChief.Enabled = True
        TBOrgNo.Enabled = True
        TBDefBank.Enabled = True
        DDLTeam.Enabled = True
        TBDefYear.Enabled = True
        TBDefMonth.Enabled = True
        TBTax.Enabled = True
        TBTaxFree.Enabled = True

        GetCurrentIndex()
        LoadDDLData()

    End Sub

    ''' <summary>
    ''' Returns the form to read-only browsing. It also resets the yellow highlight that
    ''' TxtSearchStatus puts on the two criteria fields.
    ''' </summary>
    Private Sub BtnSaveStatus()

        BtnAdd.Enabled = True
        BtnEdit.Enabled = True
        BtnDelete.Enabled = True
        BtnSave.Enabled = False
        BtnCancel.Enabled = False
        BtnSearch.Enabled = True
        BtnPrint.Enabled = True
        TBSysName.Enabled = False
        TBOrgAddr.Enabled = False
        TBSysPath.Enabled = False
        TBOrgName.Enabled = False
        TBOrgTel.Enabled = False
        TBOrgID.Enabled = False
        TBOrgChief.Enabled = False
        TBOrgNo.Enabled = False
        TBDefBank.Enabled = False
        DDLTeam.Enabled = False
        TBDefYear.Enabled = False
        TBDefMonth.Enabled = False
        TBTax.Enabled = False
        TBTaxFree.Enabled = False
        TBOrgName.BackColor = White
        TBSysName.BackColor = White

    End Sub

    Private Sub TxtClear()
        TBSysName.Text = ""
        TBOrgAddr.Text = ""
        TBSysPath.Text = ""
        TBOrgName.Text = ""
        TBOrgTel.Text = ""
        TBOrgID.Text = ""
        TBOrgChief.Text = ""
        TBOrgNo.Text = ""
        TBDefBank.Text = ""
        TBDefYear.Text = ""
        TBDefMonth.Text = ""
        TBTax.Text = ""
        TBTaxFree.Text = ""
        ' A value of -1 clears the dropdown selection. The items themselves stay in place.
        DDLTeam.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Only TBSysName and TBOrgName stay editable, and they are highlighted. BtnSearch_Click reads
    ''' these two boxes as prefix criteria.
    ''' </summary>
    Private Sub TxtSearchStatus()

        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnSave.Enabled = False
        BtnCancel.Enabled = True
        BtnSearch.Enabled = True
        BtnPrint.Enabled = False
        TxtClear()
        TBSysName.Enabled = True
        TBSysName.BackColor = LightYellow
        TBOrgAddr.Enabled = False
        TBSysPath.Enabled = False
        TBOrgName.Enabled = True
        TBOrgName.BackColor = LightYellow
        TBOrgTel.Enabled = False
        TBOrgID.Enabled = False
        TBOrgChief.Enabled = False
        TBOrgNo.Enabled = False
        TBDefBank.Enabled = False
        DDLTeam.Enabled = False
        TBDefYear.Enabled = False
        TBDefMonth.Enabled = False
        TBTax.Enabled = False
        TBTaxFree.Enabled = False
        GetCurrentIndex()

    End Sub

    Private Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SelectedIndexChanged
        ' While adding, editing or searching, a row click is undone by restoring the index saved
        ' by GetCurrentIndex.
        If ViewState.Item("strWorkStatus") = "add" Or ViewState.Item("strWorkStatus") = "edit" Or ViewState.Item("strWorkStatus") = "search" Then
            DataGrid1.SelectedIndex = ViewState.Item("intRecNo")
        End If

    End Sub

    Private Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged

        ' Paging is ignored in locked modes. Otherwise the new page is set before LoadDataSet so
        ' that Page_PreRender binds that page.
        If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" AndAlso ViewState("strWorkStatus") <> "search" Then
            DataGrid1.CurrentPageIndex = e.NewPageIndex
            LoadDataSet(, FindSqlText())
        End If


    End Sub

    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click

        ' BtnAddStatus runs before the mode changes and before the form is cleared, so
        ' GetCurrentIndex records the row that was selected.
        BtnAddStatus()
        ViewState("strWorkStatus") = "add"
        TxtClear()
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEdit.Click

        If Me.DataGrid1.Items.Count > 0 Then
            ' Uses Or, not OrElse, so both bounds are checked. An index outside the visible rows
            ' counts as no selection.
            If DataGrid1.SelectedIndex < 0 Or DataGrid1.SelectedIndex > DataGrid1.Items.Count - 1 Then
                WebMsgFun.Show("請點選一筆資料。")
            Else
                ViewState("strWorkStatus") = "edit"
                BtnAddStatus()
            End If
        Else
            WebMsgFun.Show("請點選一筆資料。")
        End If

    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' "cancel" is an unlocked mode, so Page_PreRender reloads the selected record and discards
        ' whatever was typed.
        ViewState("strWorkStatus") = "cancel"
        LoadDataSet(, FindSqlText())
        BtnSaveStatus()
        BtnSearch.Text = "查詢"
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click

        Dim strCheckAllStatus As String
        strCheckAllStatus = CheckAllInputData()

        If strCheckAllStatus = "OK" Then
            If ViewState("strWorkStatus") = "edit" Then
                ' A failed update leaves the mode as "edit" and the buttons unchanged, so the user
                ' can correct the input and save again.
                If UpdateEditData() = "N" Then Exit Sub
            ElseIf ViewState("strWorkStatus") = "add" Then
                If UpdateAddData() = "N" Then Exit Sub
                ' Saves the new keys so that Page_PreRender in this request moves the grid to the
                ' inserted record.
                strAddID = Trim(TBSysName.Text)
                strAddOrg = Trim(TBOrgName.Text)
            End If
            ' Switches to an unlocked mode so that Page_PreRender refreshes the grid and form from
            ' the saved data.
            ViewState("strWorkStatus") = "save"
            LoadDataSet(, FindSqlText())
            BtnSaveStatus()
        Else
            WebMsgFun.Show(strCheckAllStatus)
        End If

    End Sub

    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        If Me.DataGrid1.Items.Count > 0 Then

            ' UpdateDeleteData reports its own errors and does not signal failure, so the reload
            ' below runs either way.
            UpdateDeleteData()
            ViewState("strWorkStatus") = "Delete"
            ' If the deleted row was the only one on a page after the first, the grid steps back a
            ' page. Deleting the last row on page 3 shows page 2.
            If DataGrid1.CurrentPageIndex <> 0 And DataGrid1.Items.Count = 1 Then
                DataGrid1.CurrentPageIndex -= 1
            End If
            LoadDataSet(, FindSqlText())

        Else
            WebMsgFun.Show("無資料可刪除")
        End If

    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click

        ' The button's caption carries the state. "查詢" enters search mode and switches the caption
        ' to "開始". The next click runs the search and switches it back.
        If sender.text = "查詢" Then
            ViewState("strWorkStatus") = "search"
            TxtSearchStatus()
            sender.text = "開始"
        Else
            ' A search starts from the first page with no selection. Page_PreRender then clamps
            ' the index to 0.
            DataGrid1.CurrentPageIndex = 0
            DataGrid1.SelectedIndex = -1
            Dim strFindSql As String = ""

            If TBSysName.Text <> "" Then
                ' Each fragment begins with " and" so it can be appended to an existing condition.
                ' Single quotes are doubled inside the literal. Typing AB gives " and  A.sysName
                ' Like  'AB%'", a prefix match.
                strFindSql = " and  A.sysName Like  '" & Replace(TBSysName.Text, "'", "''") & "%'"
            End If
            If TBOrgName.Text <> "" Then
                strFindSql += " and A.sysOrgName like '" & Replace(TBOrgName.Text, "'", "''") & "%'"
            End If
            ' The filter is kept in ViewState for later reloads, such as paging, cancel, save and
            ' delete. It is also copied to the TBFindSql field on the page.
            ViewState("strFindSql") = strFindSql
            TBFindSql.Value = strFindSql
            LoadDataSet(, FindSqlText())
            sender.text = "查詢"
            BtnSaveStatus()
            ' An empty mode counts as unlocked, so the grid becomes navigable again.
            ViewState("strWorkStatus") = ""
        End If

    End Sub

    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' "Print" is an unlocked mode, so Page_PreRender keeps the grid and form in sync.
        ViewState("strWorkStatus") = "Print"

    End Sub

    ''' <summary>
    ''' Returns "OK", or the message for the first required field that is blank. BtnSave_Click shows
    ''' anything other than "OK" as an alert. The system name is checked before the organization
    ''' name.
    ''' </summary>
    Private Function CheckAllInputData()
        CheckAllInputData = "OK"

        '檢查基本資料輸入
        If Trim(TBSysName.Text) = "" Then
            Return "請輸入系統名稱。"
        ElseIf Trim(TBOrgName.Text) = "" Then
            Return "請輸入機關名稱。"
        End If

    End Function

    ''' <summary>
    ''' Looks up 部門名稱 by the selected grid row's cell 1 text. It returns 0 when the query yields an
    ''' empty value and 1 otherwise.
    ''' </summary>
    Private Function CheckDataExistStatus(ByVal parID As String) As Integer
        Dim strSql As String
        strSql = " Select * from 部門名稱 where 隊別代碼='" & Replace(DataGrid1.Items(DataGrid1.SelectedIndex).Cells(1).Text, "'", "''") & "' "
        If MsDbFun.GetDbVal(strSql, Nothing, Nothing, Nothing, -1) & "" = "" Then
            Return 0
        Else
            Return 1
        End If

    End Function

    Private Sub UpdateDeleteData()
        Dim Cmd As New SqlCommand
        With Cmd
            ' A record is identified by the pair of system name and organization name, taken from
            ' cells 1 and 2 of the selected grid row.
            .CommandText = "Delete From basBaseData " & " Where sysName= @parSysName and sysOrgName=@parOrgName "
            With .Parameters
                .Add(New SqlParameter("@parSysName", DataGrid1.Items(DataGrid1.SelectedIndex).Cells(1).Text))
                .Add(New SqlParameter("@parOrgName", DataGrid1.Items(DataGrid1.SelectedIndex).Cells(2).Text))
            End With

            .Connection = MsDbFun.NewConn(Nothing, Nothing)
            .CommandType = CommandType.Text
            Try
                .Connection.Open()
                .ExecuteNonQuery()
            Catch ex As Exception
                ' Errors are shown to the user and not rethrown. The caller cannot tell whether
                ' the delete succeeded.
                WebMsgFun.Show(ex.Message)
            Finally
                .Parameters.Clear()
                .Connection.Close()
            End Try
        End With

    End Sub

    Private Function UpdateEditData() As String
        Dim Cmd As New SqlCommand
        With Cmd
            ' Key columns can be changed too. The WHERE clause uses the old values from the
            ' selected grid row, and the SET clause takes the new ones from the form.
            .CommandText = " Update basBaseData set " & _
                            " sysOrgNo=@parOrgID , sysOrgMaster=@parChief, sysOrgAddr=@parOrgAddr  " & _
                            ", sysOrgTel=@parOrgTel, sysOrgID=@parOrgNo, sysDefYear=@parDefYear " & _
                            ", sysDefMonth=@parDefMonth  , teaCode =@parTeamCode " & _
                            ",sysDefPath=@parPath, sysInBank=@parDefBank, sysTaxRate=@parTax " & _
                            " , sysTaxBaseMoney=@parTaxFree   " & _
                            ", sysName=@parSysName " & _
                            ", sysOrgName=@parOrgName " & _
                            " Where sysName=@parOldSysName and sysOrgName=@parOldOrgName "

            With .Parameters
                ' TBOrgID is written to sysOrgNo and TBOrgNo to sysOrgID. UpdateAddData maps them
                ' the same way.
                .Add(New SqlParameter("@parOrgID", Trim(TBOrgID.Text)))
                .Add(New SqlParameter("@parChief", Trim(TBOrgChief.Text)))
                .Add(New SqlParameter("@parOrgAddr", Trim(TBOrgAddr.Text)))
                .Add(New SqlParameter("@parOrgTel", Trim(TBOrgTel.Text)))
                .Add(New SqlParameter("@parSysName", Trim(TBSysName.Text)))
                .Add(New SqlParameter("@parOrgName", Trim(TBOrgName.Text)))
                .Add(New SqlParameter("@parOrgNo", Trim(TBOrgNo.Text)))
                .Add(New SqlParameter("@parDefYear", Trim(TBDefYear.Text)))
                .Add(New SqlParameter("@parDefMonth", Trim(TBDefMonth.Text)))
                ' SelectedValue is the team code from the list that LoadDDLData loaded when
                ' entering edit mode.
                .Add(New SqlParameter("@parTeamCode", DDLTeam.SelectedValue))
                .Add(New SqlParameter("@parPath", Trim(TBSysPath.Text)))
                .Add(New SqlParameter("@parDefBank", Trim(TBDefBank.Text)))
                .Add(New SqlParameter("@parTax", Trim(TBTax.Text)))
                .Add(New SqlParameter("@parTaxFree", Trim(TBTaxFree.Text)))
                ' The old keys are trimmed the same way as the new ones, so they match the values
                ' stored by the insert.
                .Add(New SqlParameter("@parOldSysName", Trim(DataGrid1.Items(DataGrid1.SelectedIndex).Cells(1).Text)))
                .Add(New SqlParameter("@parOldOrgName", Trim(DataGrid1.Items(DataGrid1.SelectedIndex).Cells(2).Text)))

            End With

            Try
                .Connection = MsDbFun.NewConn(Nothing, Nothing)

                .Connection.Open()

                .ExecuteNonQuery()

                ' Returns "Y" on success and "N" on any exception. BtnSave_Click stays in edit
                ' mode on "N".
                UpdateEditData = "Y"

            Catch ex As Exception
                WebMsgFun.Show(ex.Message)
                UpdateEditData = "N"
            Finally
                .Parameters.Clear()
                Cmd.Dispose()
                .Connection.Close()
            End Try

        End With

    End Function

    ''' <summary>
    ''' Inserts the form as a new basBaseData row. It returns "Y" on success or "N" after showing
    ''' the error, and BtnSave_Click stays in add mode on "N". A database error, such as a duplicate
    ''' key, is reported through the SqlException branch.
    ''' </summary>
    Private Function UpdateAddData()

        Dim Cmd As New SqlCommand
        With Cmd
            .CommandText = " Insert into  basBaseData" & _
                            " (sysName, sysOrgName, sysOrgNo, sysOrgMaster, sysOrgAddr " & _
                            " , sysOrgTel, sysOrgID, sysDefYear, sysDefMonth, teaCode, sysDefPath " & _
                            " , sysInBank, sysTaxRate, sysTaxBaseMoney) " & _
                            "  Values( @parSysName, @parOrgName, " & _
                            " @parOrgID,  @parChief, @parOrgAddr " & _
                            " , @parOrgTel, @parOrgNo, @parDefYear, @parDefMonth, @parTeamCode, @parPath " & _
                            " , @parDefBank, @parTax, @parTaxFree )"

            With .Parameters
                ' Parameters are matched by name, not by order. The mixed order here does not
                ' affect which column gets which value.
                .Add(New SqlParameter("@parOrgID", Trim(TBOrgID.Text)))
                .Add(New SqlParameter("@parChief", Trim(TBOrgChief.Text)))
                .Add(New SqlParameter("@parOrgAddr", Trim(TBOrgAddr.Text)))
                .Add(New SqlParameter("@parOrgTel", Trim(TBOrgTel.Text)))
                .Add(New SqlParameter("@parSysName", Trim(TBSysName.Text)))
                .Add(New SqlParameter("@parOrgName", Trim(TBOrgName.Text)))
                .Add(New SqlParameter("@parOrgNo", Trim(TBOrgNo.Text)))
                .Add(New SqlParameter("@parDefYear", Trim(TBDefYear.Text)))
                .Add(New SqlParameter("@parDefMonth", Trim(TBDefMonth.Text)))
                .Add(New SqlParameter("@parTeamCode", DDLTeam.SelectedValue))
                .Add(New SqlParameter("@parPath", Trim(TBSysPath.Text)))
                .Add(New SqlParameter("@parDefBank", Trim(TBDefBank.Text)))
                .Add(New SqlParameter("@parTax", Trim(TBTax.Text)))
                .Add(New SqlParameter("@parTaxFree", Trim(TBTaxFree.Text)))

            End With

            Try
                .Connection = MsDbFun.NewConn(Nothing, Nothing)

                .Connection.Open()

                .ExecuteNonQuery()

                UpdateAddData = "Y"

            Catch x As SqlException
                WebMsgFun.Show(x.Message)
                UpdateAddData = "N"
            Catch ex As Exception
                WebMsgFun.Show(ex.Message)
                UpdateAddData = "N"
            Finally
                .Parameters.Clear()
                Cmd.Dispose()
                .Connection.Close()
            End Try

        End With

    End Function

End Class
