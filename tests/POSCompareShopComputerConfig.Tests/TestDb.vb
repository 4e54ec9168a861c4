' The test database of tests/run.sh: each test starts from src/schema.sql's tables, empty, and
' inserts its own rows with Seed and Insert.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestDb
    Public ReadOnly DbUtil As New POSMySQL.POSControl.CDBUtil

    Function OpenEmpty() As MySqlConnection
        Dim conn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POSCONFIG_TEST_CONNECTION"),
                "Server=localhost;Database=posconfig_test;Uid=posconfig;Pwd=posconfig"))
        conn.Open()
        Scalar(conn, "DROP TABLE IF EXISTS ProductLevel, ComputerName, ProgramProperty, ProgramPropertyValue;" &
               File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")))
        Return conn
    End Function

    ''' <summary>
    ''' Shops and computers 1 to 3; key 3 differs from 1 in PrintVATInReceipt / PrinterName, and
    ''' ServiceCharge is 10 for shop 1, 5 for the others. Shop properties (1,1), (1,2) and computer
    ''' properties (2,1), (2,2): key 1 has (x,1), key 2 has (x,1) with trailing spaces in its text,
    ''' key 3 has only (x,2).
    ''' </summary>
    Function Seed() As MySqlConnection
        Dim conn = OpenEmpty()
        Dim day As New DateTime(2026, 1, 2)
        For key = 1 To 3
            Insert(conn, "ProductLevel", "ProductLevelID", key, "ProductLevelCode", "S" & key, "ProductLevelName", "Shop " & key,
                   "PrintVATInReceipt", If(key = 3, 0, 1), "ServiceCharge", If(key = 1, 10, 5))
            Insert(conn, "ComputerName", "ComputerID", key, "ComputerName", "PC " & key, "PrinterName", If(key = 3, "P2", "P1"))
        Next
        For typeID = 1 To 2
            Insert(conn, "ProgramProperty", "ProgramTypeID", typeID, "PropertyID", 1, "KeyTypeID", typeID + 1, "PropertyName", "One")
            Insert(conn, "ProgramProperty", "ProgramTypeID", typeID, "PropertyID", 2, "KeyTypeID", typeID + 1, "PropertyName", "Two")
            Insert(conn, "ProgramPropertyValue", "ProgramTypeID", typeID, "PropertyID", 1, "KeyID", 1, "PropertyValue", 7, "PropertyTextValue", "A", "PropertyDateValue", day)
            Insert(conn, "ProgramPropertyValue", "ProgramTypeID", typeID, "PropertyID", 1, "KeyID", 2, "PropertyValue", 7, "PropertyTextValue", "A  ", "PropertyDateValue", day)
            Insert(conn, "ProgramPropertyValue", "ProgramTypeID", typeID, "PropertyID", 2, "KeyID", 3, "PropertyValue", 4)
        Next
        Return conn
    End Function

    ''' <summary>Inserts one row: the column names and values alternate.</summary>
    Sub Insert(ByVal conn As MySqlConnection, ByVal table As String, ByVal ParamArray columnsAndValues() As Object)
        Dim names As New List(Of String), values As New List(Of Object)
        For i = 0 To columnsAndValues.Length - 1 Step 2
            names.Add(columnsAndValues(i))
            values.Add(columnsAndValues(i + 1))
        Next
        Scalar(conn, "INSERT INTO " & table & " (" & String.Join(", ", names) & ") VALUES (" &
               String.Join(", ", names.Select(Function(n, i) "@p" & i)) & ")", values.ToArray())
    End Sub

    ''' <summary>
    ''' "PropertyID/PropertyValue/PropertyTextValue/PropertyDateValue" of each value row of one key and
    ''' program type, by PropertyID and joined with ";" (a NULL text or date is left out).
    ''' </summary>
    Function PropertyValues(ByVal conn As MySqlConnection, ByVal programTypeID As Integer, ByVal keyID As Integer) As String
        Return Scalar(conn, "SELECT GROUP_CONCAT(CONCAT_WS('/', PropertyID, PropertyValue, PropertyTextValue, PropertyDateValue) " &
                "ORDER BY PropertyID SEPARATOR ';') FROM ProgramPropertyValue WHERE ProgramTypeID = @p0 AND KeyID = @p1", programTypeID, keyID)
    End Function

    ''' <summary>Runs the SQL with the values as @p0, @p1, ... and gives the first column of the first row as text.</summary>
    Function Scalar(ByVal conn As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As String
        Using cmd As New MySqlCommand(sql, conn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function
End Module
