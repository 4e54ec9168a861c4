' Stands in for the POS database library's CDBUtil, which is not to be had: the members this
' project calls, running the SQL on the caller's MySqlConnection.
Namespace POSControl
    Public Class CDBUtil
        ''' <summary>Fills a DataTable with the rows of the query.</summary>
        Public Function List(ByVal sql As String, ByVal conn As MySqlConnection) As DataTable
            Return List(sql, conn, Nothing)
        End Function

        ''' <summary>Fills a DataTable with the rows of the query, read inside the transaction.</summary>
        Public Function List(ByVal sql As String, ByVal conn As MySqlConnection, ByVal trans As MySqlTransaction) As DataTable
            Dim dt As New DataTable
            Using cmd As New MySqlCommand(sql, conn, trans), adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>Runs a statement inside the transaction.</summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal conn As MySqlConnection, ByVal trans As MySqlTransaction)
            Using cmd As New MySqlCommand(sql, conn, trans)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
