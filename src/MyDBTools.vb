Imports System.Data.SqlClient

Namespace Global.MyDBTools

    Public Class DBBaseTool

        '一次查詢的參數
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class

    End Class

    Public Class DBSQLTool

        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Return New SqlParameter(parName, parType) With {.Value = parValue}
        End Function

        Public Shared Function GetDBTable(ByVal parSql As String, ByVal parParams As DBBaseTool.ParameterCollection) As DataTable
            Return ToolsFun.MsDbFun.GetDbTable(parSql, parParams, Nothing, Nothing, -1)
        End Function

    End Class

End Namespace
