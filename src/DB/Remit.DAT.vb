Imports System.Data.SqlClient
Imports MyDBTools

Namespace Global.DB.Remit.DAT

    Public Class rmtMediaFileFun
        ''' <summary>The fields of format parRmfNo (rmdFieldName, StartPostition, rmdLength) with the format's rmfName; each other argument, when given, filters them.</summary>
        Public Shared Function GetSelectDT(ByVal parRmfNo As Integer, Optional ByVal parRmdNo As Integer = 0, Optional ByVal parRmdFieldName As String = "",
                                           Optional ByVal parStartPostition As Integer = 0, Optional ByVal parCn As SqlConnection = Nothing,
                                           Optional ByVal parTran As SqlTransaction = Nothing) As DataTable
            ' The inner join gives no row when the format has no detail rows, so rmfName is absent
            ' too and callers get an empty table; MediaFileFun.DownloadMediaFile then fails on its
            ' Rows(0). A zero or empty optional argument switches its filter off.
            Dim strSQL As String = "SELECT d.*, f.rmfName FROM dbo.rmtMediaFileDetail d JOIN dbo.rmtMediaFile f ON f.rmfNo = d.rmfNo " & _
                "WHERE d.rmfNo = @parRmfNo AND (@parRmdNo = 0 OR d.rmdNo = @parRmdNo) " & _
                "AND (@parRmdFieldName = '' OR d.rmdFieldName = @parRmdFieldName) " & _
                "AND (@parStartPostition = 0 OR d.StartPostition = @parStartPostition) ORDER BY d.StartPostition"
            Dim prmArray As New DBBaseTool.ParameterCollection
            prmArray.Add(DBSQLTool.GetSqlParameter("@parRmfNo", parRmfNo, SqlDbType.Int))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parRmdNo", parRmdNo, SqlDbType.Int))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parRmdFieldName", parRmdFieldName, SqlDbType.NVarChar))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parStartPostition", parStartPostition, SqlDbType.Int))
            ' parTran is passed through so the read can run inside a caller's transaction on
            ' parCn.
            Return DBSQLTool.GetDBTable(strSQL, prmArray, parCn, parTran)
        End Function
    End Class

End Namespace
