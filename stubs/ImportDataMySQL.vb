' Stands in for the POS database library's ImportDataMySQL, which is not to be had: the members
' this project calls, writing DataTable rows with their values as parameters.
Namespace Global.pRoMiSe_ManageData_Class
    Public Class ImportDataMySQL
        ''' <summary>
        ''' Updates the table's row with the same keyFieldName value as each row of dt, or inserts
        ''' the row where there is none, with all of dt's columns.
        ''' </summary>
        Public Sub AddNewOrUpdateDataToDatabase(ByVal conn As MySqlConnection, ByVal trans As MySqlTransaction, ByVal dt As DataTable, ByVal tableName As String, ByVal keyFieldName As String)
            Dim keyCondition As String = " WHERE " & ColumnParameters(dt, {keyFieldName}, " AND ")
            Dim setList As String = ColumnParameters(dt, ColumnNames(dt), ", ")
            For Each row As DataRow In dt.Rows
                If CInt(RowCommand(conn, trans, row, "SELECT COUNT(*) FROM `" & tableName & "`" & keyCondition).ExecuteScalar()) > 0 Then
                    RowCommand(conn, trans, row, "UPDATE `" & tableName & "` SET " & setList & keyCondition).ExecuteNonQuery()
                Else
                    InsertRow(conn, trans, row, tableName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Deletes the table's rows with the same three key values as each row of dt, then
        ''' inserts dt's rows.
        ''' </summary>
        Public Sub DeleteExistDataAndAddBlockOfDataIntoDatabaseFor3KeyDatabase(ByVal conn As MySqlConnection, ByVal trans As MySqlTransaction, ByVal dt As DataTable, ByVal keyField1 As String, ByVal keyField2 As String, ByVal keyField3 As String, ByVal tableName As String)
            Dim deleteSql As String = "DELETE FROM `" & tableName & "` WHERE " & ColumnParameters(dt, {keyField1, keyField2, keyField3}, " AND ")
            For Each row As DataRow In dt.Rows
                RowCommand(conn, trans, row, deleteSql).ExecuteNonQuery()
            Next
            For Each row As DataRow In dt.Rows
                InsertRow(conn, trans, row, tableName)
            Next
        End Sub

        Private Sub InsertRow(ByVal conn As MySqlConnection, ByVal trans As MySqlTransaction, ByVal row As DataRow, ByVal tableName As String)
            Dim columns As String() = ColumnNames(row.Table)
            Dim parameters As String() = Array.ConvertAll(columns, Function(c) "@p" & row.Table.Columns(c).Ordinal)
            RowCommand(conn, trans, row, "INSERT INTO `" & tableName & "` (`" & String.Join("`, `", columns) & "`) VALUES (" & String.Join(", ", parameters) & ")").ExecuteNonQuery()
        End Sub

        Private Shared Function ColumnNames(ByVal dt As DataTable) As String()
            Return dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
        End Function

        ''' <summary>Gives "`Name` = @pN" for each column, where N is the column's ordinal in dt.</summary>
        Private Shared Function ColumnParameters(ByVal dt As DataTable, ByVal columns As String(), ByVal separator As String) As String
            Return String.Join(separator, columns.Select(Function(c) "`" & dt.Columns(c).ColumnName & "` = @p" & dt.Columns(c).Ordinal))
        End Function

        ''' <summary>A command whose parameters @p0, @p1, ... hold the row's values, DBNull as it is.</summary>
        Private Shared Function RowCommand(ByVal conn As MySqlConnection, ByVal trans As MySqlTransaction, ByVal row As DataRow, ByVal sql As String) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, conn, trans)
            For i As Integer = 0 To row.Table.Columns.Count - 1
                cmd.Parameters.AddWithValue("@p" & i, row(i))
            Next
            Return cmd
        End Function
    End Class
End Namespace
