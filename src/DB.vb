Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web
Imports ToolsFun.MsDbFun

Namespace Global.DB.LSBAct.DAT

    Public Class BasicData

        '未登入者轉往登入頁, 登入後回到原頁
        Public Shared Sub CheckSession(ByVal parPage As System.Web.UI.Page, ByVal parUserName As Object, ByVal parLevel As String)
            If parUserName & "" = "" Then
                parPage.Response.Redirect("FrmLogin.aspx?ReturnUrl=" & HttpUtility.UrlEncode(parPage.Request.RawUrl))
            End If
        End Sub

    End Class

End Namespace

Namespace Global.DB.SystemData.DAT

    Public Class SysDataDT

        '帳號密碼相符的使用者 (含部門名稱); usrPwd 存的是 HashPassword 的結果
        Public Shared Function CheckLogin(ByVal parAccount As String, ByVal parPassword As String, ByVal parSysNo As Integer, ByVal parCheckPwd As Boolean) As DataTable
            Dim dt As DataTable = GetDbTable("Select U.*, D.depName From sysBaseUser U Left Join basDep D On D.depCode = U.depCode " &
                              "Where U.usrAlias = @parAccount",
                              {New SqlParameter("@parAccount", parAccount)}, Nothing, Nothing, -1)
            For Each dr As DataRow In dt.Select()
                If (dr("usrPwd") & "").IndexOf(":"c) < 0 OrElse HashPassword(parPassword, dr("usrPwd")) <> dr("usrPwd") Then dt.Rows.Remove(dr)
            Next
            Return dt
        End Function

        '密碼雜湊 PBKDF2-SHA256, 存為 "Base64(salt):Base64(雜湊)"; 比對時 parStored 給已存的值, 沿用其 salt
        Public Shared Function HashPassword(ByVal parPassword As String, Optional ByVal parStored As String = Nothing) As String
            Dim salt(15) As Byte
            If parStored Is Nothing Then RandomNumberGenerator.Create().GetBytes(salt) Else salt = Convert.FromBase64String(parStored.Split(":"c)(0))
            Using kdf As New Rfc2898DeriveBytes(parPassword, salt, 100000, HashAlgorithmName.SHA256)
                Return Convert.ToBase64String(salt) & ":" & Convert.ToBase64String(kdf.GetBytes(32))
            End Using
        End Function

        '系統基本資料; 存檔時 OrgID 存於 sysOrgNo, OrgNo 存於 sysOrgID, 此處對應回來
        Public Shared Function GetSysDataDT(Optional ByVal parSysName As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing) As DataTable
            Dim strSQL As String = "Select A.sysName as SysName, A.sysOrgName as OrgName, A.sysOrgAddr as OrgAddr, A.sysDefPath as SysPath " &
                ", A.sysOrgTel as OrgTel, A.sysOrgNo as OrgID, A.sysOrgMaster as OrgChief, A.sysOrgID as OrgNo, A.sysInBank as DefBank " &
                ", A.teaCode as TeamCode, T.teaName as TeamName, A.sysDefYear as DefYear, A.sysDefMonth as DefMonth " &
                ", A.sysTaxRate as Tax, A.sysTaxBaseMoney as TaxFree " &
                "From basBaseData A Left Join basTeam T On T.teaCode = A.teaCode Where 1=1 "
            If parSysName <> "" Then strSQL &= " And A.sysName = @parSysName "
            strSQL &= parWhereTxt & " Order By " & If(parOrderTxt, "A.sysName, A.sysOrgName")
            Return GetDbTable(strSQL, {New SqlParameter("@parSysName", parSysName & "")}, Nothing, Nothing, -1)
        End Function

        '選單的 PK_MnuNo 與 mnuMode; 無此選單時 PK_MnuNo 為空字串
        Public Shared Function GetMenuModeDT(ByVal parMenuNo As String, ByVal parConn As SqlConnection) As SortedList
            Dim dt As DataTable = GetDbTable("Select PK_MnuNo, mnuMode From sysMenuBase Where PK_MnuNo = @parMenuNo",
                                             {New SqlParameter("@parMenuNo", parMenuNo)}, parConn, Nothing, -1)
            Dim sl As New SortedList
            For Each dc As DataColumn In dt.Columns
                sl(dc.ColumnName) = If(dt.Rows.Count > 0, dt.Rows(0)(dc) & "", "")
            Next
            Return sl
        End Function

    End Class

End Namespace

Namespace Global.DB.BasicData.DAT

    Public Class BasicDataDT

        '停用日期存為 yyyy/MM/dd 字串, 未停用為 Null
        Public Shared Function GetTeamDT(ByVal parSelect As String, ByVal parTeamCode As String, ByVal parTeamName As String, ByVal parDate As String, ByVal parConn As SqlConnection, ByVal parTrans As SqlTransaction) As DataTable
            Return GetDbTable(parSelect & " From basTeam Where teaStopDate Is Null Or teaStopDate >= @parDate Order By teaCode",
                              {New SqlParameter("@parDate", CDate(parDate).ToString("yyyy/MM/dd"))}, parConn, parTrans, -1)
        End Function

        Public Shared Function GetDepDT(ByVal parDepID As String, ByVal parDepNo As String, ByVal parDepName As String, ByVal parStopDate As String,
                                        ByVal parLevel As Integer, ByVal parAll As Boolean, ByVal parConn As SqlConnection, ByVal parTrans As SqlTransaction) As DataTable
            Dim strSQL As String = "Select depCode, depName From basDep Where (depStopDate Is Null Or depStopDate >= @parStopDate) "
            If parDepNo <> "" Then strSQL &= " And depCode = @parDepNo "
            Return GetDbTable(strSQL & " Order By depCode", {New SqlParameter("@parStopDate", parStopDate), New SqlParameter("@parDepNo", parDepNo & "")}, parConn, parTrans, -1)
        End Function

        '民國年月所代表的日期 (該月一日)
        Public Shared Function GetBasicDataStopDate(ByVal parYear As Integer, ByVal parMonth As Integer) As String
            Return New Date(parYear + 1911, parMonth, 1).ToString("yyyy/MM/dd")
        End Function

    End Class

End Namespace

Namespace Global.DB.DbSum.DAT

    Public Class BaseCodeDT

        Public Shared Function GetDepCodeDT(ByVal parDepCode As String, ByVal parDepName As String, ByVal parOrderTxt As String, ByVal parTrans As SqlTransaction, ByVal parConn As SqlConnection) As DataTable
            Return GetDbTable("Select depCode, depName From basDep Order By depCode", Nothing, parConn, parTrans, -1)
        End Function

    End Class

End Namespace
