Imports ToolsFun
Imports System.Web.UI.WebControls

' The helpers and the data access, run on the SQL Server stand-in as the pages run them.
Public Class DataAccessTests

    <Fact>
    Public Sub ParametersResultsCountsAndErrorsPassThroughTheStandIn()
        Dim strName As String = "資料" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim cmd As New SqlCommand("Insert Into basDep (depCode, depName, depStopDate) Values (@code, @name, @stop)")
        cmd.Parameters.Add(MyDBTools.DBSQLTool.GetSqlParameter("@code", strName, SqlDbType.VarChar))
        cmd.Parameters.Add(New SqlParameter("@name", strName))
        cmd.Parameters.Add(New SqlParameter("@stop", DBNull.Value))
        MsDbFun.GetDbVal(cmd, Nothing, Nothing, -1)

        Dim params As New MyDBTools.DBBaseTool.ParameterCollection
        params.Add(MyDBTools.DBSQLTool.GetSqlParameter("@code", strName, SqlDbType.VarChar))
        params.Add(MyDBTools.DBSQLTool.GetSqlParameter("@one", 1, SqlDbType.Int))
        Dim dt As DataTable = MyDBTools.DBSQLTool.GetDBTable("Select depCode, depName, depStopDate, @one As one From basDep Where depCode = @code", params)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(strName, dt.Rows(0)("depCode"))
        Assert.Equal(strName, dt.Rows(0)("depName"))
        Assert.True(IsDBNull(dt.Rows(0)("depStopDate")))
        Assert.Equal(1L, dt.Rows(0)("one"))

        Assert.Equal(1, MsDbFun.GetDbTable("Select Top 1 depCode From basDep", Nothing, Nothing, Nothing, -1).Rows.Count)
        Assert.Equal(strName, MsDbFun.GetDbVal("Select depName From basDep Where depCode = @code", {New SqlParameter("@code", strName)}, Nothing, Nothing, -1))

        Using conn As SqlConnection = MsDbFun.NewConn(Nothing, Nothing)
            conn.Open()
            Dim upd As New SqlCommand("Update basDep Set depStopDate = '2000/01/01' Where depCode = @code", conn)
            upd.Parameters.Add(New SqlParameter("@code", strName))
            Assert.Equal(1, upd.ExecuteNonQuery())
        End Using

        Dim ex As SqlException = Assert.Throws(Of SqlException)(Function() MsDbFun.GetDbTable("Select * From noSuchTable", Nothing, Nothing, Nothing, -1))
        Assert.Contains("noSuchTable", ex.Message)
    End Sub

End Class
