Imports Config = POSCompareShopComputerConfig.POSCompareShopComputerConfig

Public Class SlipTests
    <Fact>
    Sub CompareShops_ComparesServiceChargeAsDecimal()
        Using conn = Seed()
            Dim field = Config.CompareConfig_ShopData(DbUtil, conn, 1).CompareShopDataFiledList.Single(Function(f) f.MainFieldData.FieldInDBName = "ServiceCharge")
            Assert.Equal(10D, field.MainFieldData.Value)
            Assert.Equal(5D, field.CompareFieldList(0).DataField.Value)
            Assert.False(field.CompareFieldList(0).IsSameValue)
        End Using
    End Sub

    <Fact>
    Sub ImportShop_WithAnEmptyValueReturnsTheDatabaseError()
        Using conn = Seed()
            Dim ds As DataSet = Nothing, text As String = Nothing
            Config.ExportDataSet_ShopData(DbUtil, conn, 1, ds, text)
            ds.Tables("ProductLevel").Rows(0)("PrintVATInReceipt") = DBNull.Value

            Assert.False(Config.ImportDataSet_ShopData(DbUtil, conn, ds, "3", text))
            Assert.StartsWith("Update Shop Data", text)
            Assert.Equal("0/5.0000", Scalar(conn, "SELECT CONCAT_WS('/', PrintVATInReceipt, ServiceCharge) FROM ProductLevel WHERE ProductLevelID = @p0", 3))
        End Using
    End Sub
End Class
