Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web

Namespace Global.ToolsFun

    '資料庫共用函式
    Public Class MsDbFun

        '連線字串取自 Web.config 的 SysData (parConnStr 為 Nothing 時)
        Public Shared Function NewConn(ByVal parConnStr As String, ByVal parDbName As String) As SqlConnection
            Return New SqlConnection(If(parConnStr, ConfigurationManager.ConnectionStrings("SysData").ConnectionString))
        End Function

        Public Shared Function GetDbTable(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter), ByVal parConn As SqlConnection, ByVal parTrans As SqlTransaction, ByVal parTimeout As Integer) As DataTable
            Dim dt As New DataTable
            Execute(NewCommand(parSql, parParams), parConn, parTrans, parTimeout, Sub(cmd) Call New SqlDataAdapter(cmd).Fill(dt))
            Return dt
        End Function

        Public Shared Function GetDbVal(ByVal parCmd As SqlCommand, ByVal parConn As SqlConnection, ByVal parTrans As SqlTransaction, ByVal parTimeout As Integer) As Object
            Dim objVal As Object = Nothing
            Execute(parCmd, parConn, parTrans, parTimeout, Sub(cmd) objVal = cmd.ExecuteScalar())
            Return objVal
        End Function

        Public Shared Function GetDbVal(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter), ByVal parConn As SqlConnection, ByVal parTrans As SqlTransaction, ByVal parTimeout As Integer) As Object
            Return GetDbVal(NewCommand(parSql, parParams), parConn, parTrans, parTimeout)
        End Function

        Private Shared Function NewCommand(ByVal parSql As String, ByVal parParams As IEnumerable(Of SqlParameter)) As SqlCommand
            Dim cmd As New SqlCommand(parSql)
            If parParams IsNot Nothing Then cmd.Parameters.AddRange(parParams.ToArray())
            Return cmd
        End Function

        '未傳入連線時開新連線, 用完即關; parTimeout 為 -1 時用預設逾時
        Private Shared Sub Execute(ByVal parCmd As SqlCommand, ByVal parConn As SqlConnection, ByVal parTrans As SqlTransaction, ByVal parTimeout As Integer, ByVal parWork As Action(Of SqlCommand))
            parCmd.Connection = If(parConn, NewConn(Nothing, Nothing))
            parCmd.Transaction = parTrans
            If parTimeout >= 0 Then parCmd.CommandTimeout = parTimeout
            Dim blnOpen As Boolean = parCmd.Connection.State <> ConnectionState.Open
            If blnOpen Then parCmd.Connection.Open()
            Try
                parWork(parCmd)
            Finally
                If blnOpen Then parCmd.Connection.Close()
            End Try
        End Sub

    End Class

    '網頁訊息
    Public Class WebMsgFun

        '立即寫出 alert, 之後的 Response.End 也擋不住
        Public Shared Sub Show(ByVal parMsg As String)
            HttpContext.Current.Response.Write("<script>alert('" & HttpUtility.JavaScriptStringEncode(parMsg) & "');</script>")
        End Sub

    End Class

    '下拉選單
    Public Class WebDDListFun

        '值取第一欄, 文字取第二欄; parFirstText 不為 Nothing 時先加一項; parKeepValue 時保留原選取的值
        Public Shared Sub SetItems(ByVal parDDL As DropDownList, ByVal parDT As DataTable, ByVal parFirstText As String, ByVal parFirstValue As String, ByVal parUnused As Boolean, ByVal parKeepValue As Boolean)
            Dim strOldValue As String = parDDL.SelectedValue
            parDDL.Items.Clear()
            If parFirstText IsNot Nothing Then parDDL.Items.Add(New ListItem(parFirstText, parFirstValue & ""))
            For Each dr As DataRow In parDT.Rows
                parDDL.Items.Add(New ListItem(dr(1) & "", dr(0) & ""))
            Next
            If parKeepValue Then parDDL.SelectedIndex = FindIdx(parDDL.Items, strOldValue, False)
        End Sub

        Public Shared Function FindIdx(ByVal parItems As ListItemCollection, ByVal parValue As Object, ByVal parUnused As Boolean) As Integer
            Return parItems.IndexOf(parItems.FindByValue(parValue & ""))
        End Function

    End Class

End Namespace
