Imports System.Data.SqlClient
Imports MyDBTools

Namespace Global.DB.ActPayee.DAT

    Public Class actPayeeSqlFun
        ''' <summary>The payees of batch (parAceYear, parAceNo); each other argument, when given, filters them.</summary>
        Public Shared Function GetActPayeeDT(ByVal parAceYear As Integer, ByVal parAceNo As Integer, Optional ByVal parApNo As Integer = 0,
                                             Optional ByVal parTransferFlag As String = "", Optional ByVal parBankCode As String = "",
                                             Optional ByVal parCn As SqlConnection = Nothing) As DataTable
            ' Each optional filter is switched off by its default value: apNo 0, an empty flag or
            ' an empty bank code matches every row, so those values cannot themselves be searched
            ' for.
            Dim strSQL As String = "SELECT * FROM dbo.actPayee WHERE aceYear = @parAceYear AND aceNo = @parAceNo " & _
                "AND (@parApNo = 0 OR apNo = @parApNo) AND (@parTransferFlag = '' OR transferFlag = @parTransferFlag) " & _
                "AND (@parBankCode = '' OR bankCode = @parBankCode) ORDER BY apNo"
            Dim prmArray As New DBBaseTool.ParameterCollection
            ' The year is sent as SmallInt, so it must lie within -32768 to 32767; a year such as
            ' 115 fits.
            prmArray.Add(DBSQLTool.GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parApNo", parApNo, SqlDbType.Int))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parTransferFlag", parTransferFlag, SqlDbType.NVarChar))
            prmArray.Add(DBSQLTool.GetSqlParameter("@parBankCode", parBankCode, SqlDbType.NVarChar))
            Return DBSQLTool.GetDBTable(strSQL, prmArray, parCn)
        End Function
    End Class

    Public Class actPayeeFun
        ''' <summary>Sets the transfer flag and transfer date of every payee of the batch; returns the rows changed.</summary>
        Public Shared Function UpdateAceTransferData(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parTransferFlag As String,
                                                     ByVal parTransferDate As String, ByVal parCn As SqlConnection,
                                                     Optional ByVal parTran As SqlTransaction = Nothing) As Integer
            ' Only the batch limits the update, so payees that are already flagged are overwritten
            ' too. parCn must already be open, and if a transaction is running on it, that
            ' transaction must be passed as parTran, as SqlClient requires.
            Using cmd As New SqlCommand("UPDATE dbo.actPayee SET transferFlag = @parTransferFlag, transferDate = @parTransferDate " & _
                                        "WHERE aceYear = @parAceYear AND aceNo = @parAceNo", parCn, parTran)
                cmd.Parameters.Add(DBSQLTool.GetSqlParameter("@parTransferFlag", parTransferFlag, SqlDbType.NVarChar))
                ' The date is stored as the given text and is never parsed as a date.
                cmd.Parameters.Add(DBSQLTool.GetSqlParameter("@parTransferDate", parTransferDate, SqlDbType.NVarChar))
                cmd.Parameters.Add(DBSQLTool.GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
                cmd.Parameters.Add(DBSQLTool.GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
                ' The count is of the rows the update matched: 0 for a batch with no payees.
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class

End Namespace
