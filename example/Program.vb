' Prints how one shop's settings compare with every other shop's:
'   dotnet run --project example -- "<connection string>" <shopID>
Imports POSCompareShopComputerConfig.POSCompareShopComputerConfig

Module Program
    Sub Main(ByVal args() As String)
        Using conn As New MySqlConnection(args(0))
            conn.Open()
            Dim result = CompareConfig_ShopData(New POSMySQL.POSControl.CDBUtil, conn, CInt(args(1)))
            For Each field In result.CompareShopDataFiledList
                Console.WriteLine(field.MainFieldData.DisplayFieldName & ": " & field.MainFieldData.Value)
                For Each other In field.CompareFieldList
                    Console.WriteLine("  " & other.DataField.KeyName & ": " & other.DataField.Value & If(other.IsSameValue, " (same)", " (differs)"))
                Next
            Next
        End Using
    End Sub
End Module
