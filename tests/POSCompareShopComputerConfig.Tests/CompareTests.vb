Imports Config = POSCompareShopComputerConfig.POSCompareShopComputerConfig
Imports POSCompareShopComputerConfig

''' <summary>
''' Each test starts from Seed, where key 1 is the source and keys 2 and 3 are the shops or
''' computers it is compared with.
''' </summary>
Public Class CompareTests
    <Fact>
    Sub CompareShops_MarksOnlyTheDifferingShop()
        Using conn = Seed()
            Dim result = Config.CompareConfig_ShopData(DbUtil, conn, 1)

            ' The number of compared shop columns is pinned at 55, so adding or dropping a
            ' compared column breaks this assertion.
            Assert.Equal(55, result.CompareShopDataFiledList.Count)
            Dim field = result.CompareShopDataFiledList.Single(Function(f) f.MainFieldData.DisplayFieldName = "Print VAT In Receipt")
            Assert.Equal("PrintVATInReceipt", field.MainFieldData.FieldInDBName)
            Assert.Equal(1D, field.MainFieldData.Value)
            ' The source key 1 is left out of its own comparison, and the other shops come in key
            ' order.
            Assert.Equal({2, 3}, field.CompareFieldList.Select(Function(f) f.DataField.KeyID))
            ' Shop 2 has PrintVATInReceipt 1 like shop 1, while shop 3 has 0.
            Assert.Equal({True, False}, field.CompareFieldList.Select(Function(f) f.IsSameValue))

            Dim prop = result.CompareShopAdditionalPropertyList.Single(Function(p) p.MainPropertyData.PropertyID = 1)
            Assert.Equal("A", prop.MainPropertyData.PropertyTextValue)
            ' Shop 2's text "A  " counts as the same as shop 1's "A", while shop 3 has no row for
            ' property 1 and counts as different.
            Assert.Equal({True, False}, prop.ComparePropertyList.Select(Function(p) p.IsSameValue))
        End Using
    End Sub

    <Fact>
    Sub CompareComputers_ComparesPrinterNameAsTextAndLeavesOutDeleted()
        Using conn = Seed()
            ' Computer 4 has the source's printer P1 but is marked Deleted, so it must not show up
            ' among the compared keys.
            Insert(conn, "ComputerName", "ComputerID", 4, "ComputerName", "PC 4", "PrinterName", "P1", "Deleted", 1)
            Dim result = Config.CompareConfig_ComputerData(DbUtil, conn, 1)

            Dim field = result.CompareComputerDataFiledList.Single(Function(f) f.MainFieldData.DisplayFieldName = "Printer Name")
            Assert.Equal(DataField_Data.FieldType.DataType_Text, field.MainFieldData.FieldDataType)
            Assert.Equal("P1", field.MainFieldData.TextValue)
            Assert.Equal({2, 3}, field.CompareFieldList.Select(Function(f) f.DataField.KeyID))
            Assert.Equal({True, False}, field.CompareFieldList.Select(Function(f) f.IsSameValue))
        End Using
    End Sub

    <Fact>
    Sub CompareShops_ComparesServiceChargeAsDecimal()
        Using conn = Seed()
            Dim field = Config.CompareConfig_ShopData(DbUtil, conn, 1).CompareShopDataFiledList.Single(Function(f) f.MainFieldData.FieldInDBName = "ServiceCharge")
            Assert.Equal(10D, field.MainFieldData.Value)
            ' Entry 0 is shop 2, whose seeded ServiceCharge of 5 differs from shop 1's 10.
            Assert.Equal(5D, field.CompareFieldList(0).DataField.Value)
            Assert.False(field.CompareFieldList(0).IsSameValue)
        End Using
    End Sub
End Class
