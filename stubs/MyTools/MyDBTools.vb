' Stand-in for the maker's MyDBTools library: only the members that the pages and the
' project's data classes call.
Namespace MyDBTools
    Public Class DBSQLTool
        Public Shared Function NewCn() As SqlConnection
            Return New SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("DBConnStr").ConnectionString)
        End Function

        Public Shared Sub CloseCn(parCn As SqlConnection)
            If parCn IsNot Nothing Then parCn.Close()
        End Sub

        Public Shared Function GetSqlParameter(parName As String, parValue As Object, parType As SqlDbType) As SqlParameter
            Return New SqlParameter(parName, parType) With {.Value = parValue}
        End Function

        ''' <summary>Runs parSQL on parCn, or on a new connection when none is given.</summary>
        Public Shared Function GetDBTable(parSQL As String, parPrms As DBBaseTool.ParameterCollection, Optional parCn As SqlConnection = Nothing, Optional parTran As SqlTransaction = Nothing) As DataTable
            Using cmd As New SqlCommand(parSQL, If(parCn, NewCn()), parTran)
                If parPrms IsNot Nothing Then cmd.Parameters.AddRange(parPrms.ToArray())
                Dim tbl As New DataTable
                Call New SqlDataAdapter(cmd).Fill(tbl)
                Return tbl
            End Using
        End Function
    End Class

    Public Class DBBaseTool
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class
End Namespace
