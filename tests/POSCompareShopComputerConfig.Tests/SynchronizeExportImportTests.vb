Imports Config = POSCompareShopComputerConfig.POSCompareShopComputerConfig

Public Class SynchronizeExportImportTests
    ''' <summary>
    ''' CONCAT_WS skips NULLs, so a shop inserted with only its ID yields "1/10.0000" after a sync
    ''' instead of four parts.
    ''' </summary>
    Const ShopSql = "SELECT CONCAT_WS('/', ProductLevelCode, ProductLevelName, PrintVATInReceipt, ServiceCharge) FROM ProductLevel WHERE ProductLevelID = @p0"
    Const ComputerSql = "SELECT CONCAT_WS('/', ComputerName, PrinterName) FROM ComputerName WHERE ComputerID = @p0"
    ''' <summary>
    ''' Key 1's seeded row for property 1: value 7, text "A" and the date. Both program types seed
    ''' it the same way, so it also serves for computers.
    ''' </summary>
    Const Shop1Values = "1/7/A/2026-01-02 00:00:00"

    <Fact>
    Sub SynchronizeShops_CopiesSettingsAndAllPropertyValues()
        Using conn = Seed()
            Dim text As String = Nothing
            Assert.True(Config.SynchronizeConfig_ShopData(DbUtil, conn, 1, "2,3", text))
            Assert.Equal("", text)
            ' Shop 3 keeps its own code and name, while PrintVATInReceipt goes from 0 to 1 and
            ' ServiceCharge from 5 to 10.
            Assert.Equal("S3/Shop 3/1/10.0000", Scalar(conn, ShopSql, 3))
            Assert.Equal(Shop1Values, PropertyValues(conn, 1, 2))
            ' Shop 3 had only a property 2 row (2/4). Ending with exactly the source's row shows
            ' that a target's value rows are replaced as a whole, not merged.
            Assert.Equal(Shop1Values, PropertyValues(conn, 1, 3))

            ' An empty target list means every shop but the source.
            Insert(conn, "ProductLevel", "ProductLevelID", 4)
            ' Shop 4 was added after the first sync, so it matches the source only if the empty
            ' list reaches it.
            Assert.True(Config.SynchronizeConfig_ShopData(DbUtil, conn, 1, "", text))
            Assert.Equal("1/10.0000", Scalar(conn, ShopSql, 4))
            Assert.Equal(Shop1Values, PropertyValues(conn, 1, 4))
        End Using
    End Sub

    <Fact>
    Sub SynchronizeComputers_CopiesSettingsAndAllPropertyValues()
        Using conn = Seed()
            Dim text As String = Nothing
            Assert.True(Config.SynchronizeConfig_ComputerData(DbUtil, conn, 1, "2,3", text))
            Assert.Equal("", text)
            ' Computer 3 keeps its own name and takes the source's printer P1 in place of P2.
            Assert.Equal("PC 3/P1", Scalar(conn, ComputerSql, 3))
            Assert.Equal(Shop1Values, PropertyValues(conn, 2, 2))
            Assert.Equal(Shop1Values, PropertyValues(conn, 2, 3))

            Insert(conn, "ComputerName", "ComputerID", 4)
            Assert.True(Config.SynchronizeConfig_ComputerData(DbUtil, conn, 1, "", text))
            ' Computer 4 was inserted without a name, so CONCAT_WS leaves only the copied printer.
            Assert.Equal("P1", Scalar(conn, ComputerSql, 4))
        End Using
    End Sub

    <Fact>
    Sub SynchronizeOneShopProperty_CopiesItsValueTextAndDateAndKeepsTheOthers()
        Using conn = Seed()
            Dim text As String = Nothing
            ' The arguments after the target list are the program type (1 for shop properties, 2
            ' for computer ones) and the property ID.
            Assert.True(Config.SynchronizeConfig_ShopAdditionalData(DbUtil, conn, 1, "3", 1, 1, text))
            ' Only property 1 is copied, so shop 3's own property 2 row stays after it.
            Assert.Equal(Shop1Values & ";2/4", PropertyValues(conn, 1, 3))

            ' A target list that holds the source leaves the source's value in place.
            Assert.True(Config.SynchronizeConfig_ShopAdditionalData(DbUtil, conn, 1, "1,2", 1, 1, text))
            Assert.Equal(Shop1Values, PropertyValues(conn, 1, 1))
            ' Shop 2's text "A  " becomes the source's "A".
            Assert.Equal(Shop1Values, PropertyValues(conn, 1, 2))
        End Using
    End Sub

    <Fact>
    Sub SynchronizeOneComputerProperty_CopiesItsValueTextAndDate()
        Using conn = Seed()
            Dim text As String = Nothing
            Assert.True(Config.SynchronizeConfig_ComputerAdditionalData(DbUtil, conn, 1, "3", 2, 1, text))
            ' StartsWith checks only property 1's row, so computer 3's property 2 row is left
            ' unpinned here.
            Assert.StartsWith(Shop1Values, PropertyValues(conn, 2, 3))

            ' The empty list reaches computer 2 as well, which the earlier call with "3" left as
            ' seeded.
            Assert.True(Config.SynchronizeConfig_ComputerAdditionalData(DbUtil, conn, 1, "", 2, 1, text))
            Assert.Equal(Shop1Values, PropertyValues(conn, 2, 2))
        End Using
    End Sub

    <Fact>
    Sub ExportShop_GivesTheShopAndOnlyItsShopLevelProperties()
        Using conn = Seed()
            Dim ds As DataSet = Nothing, text As String = Nothing
            Assert.True(Config.ExportDataSet_ShopData(DbUtil, conn, 1, ds, text))
            ' The package holds exactly these three tables in this order, each named for its
            ' level.
            Assert.Equal({"ProductLevel", "ProgramPropertyShopLevel", "ProgramPropertyValueShopLevel"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
            Assert.Equal({1}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("ProductLevelID")))
            ' Both property definitions of program type 1 are included, but none of program type
            ' 2.
            Assert.Equal({"1/1", "1/2"}, ds.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) r("ProgramTypeID") & "/" & r("PropertyID")))
            ' Only the source key's value row is included, and shop 2's row for the same property
            ' is left out.
            Assert.Equal({"1/1"}, ds.Tables(2).Rows.Cast(Of DataRow).Select(Function(r) r("ProgramTypeID") & "/" & r("KeyID")))
        End Using
    End Sub

    <Fact>
    Sub ExportComputer_GivesTheComputerAndOnlyItsComputerLevelProperties()
        Using conn = Seed()
            Dim ds As DataSet = Nothing, text As String = Nothing
            Assert.True(Config.ExportDataSet_ComputerData(DbUtil, conn, 1, ds, text))
            Assert.Equal({"ComputerName", "ProgramPropertyComputerLevel", "ProgramPropertyValueComputerLevel"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
            Assert.Equal({1}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("ComputerID")))
            ' Only the definitions of program type 2 are included, the computer-level mirror of
            ' the shop export.
            Assert.Equal({"2/1", "2/2"}, ds.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) r("ProgramTypeID") & "/" & r("PropertyID")))
            Assert.Equal({"2/1"}, ds.Tables(2).Rows.Cast(Of DataRow).Select(Function(r) r("ProgramTypeID") & "/" & r("KeyID")))
        End Using
    End Sub

    <Fact>
    Sub ImportShop_WritesThePackageIntoEachTarget()
        Using conn = Seed()
            Dim ds As DataSet = Nothing, text As String = Nothing
            Config.ExportDataSet_ShopData(DbUtil, conn, 1, ds, text)
            Assert.True(Config.ImportDataSet_ShopData(DbUtil, conn, ds, "2,3", text))
            Assert.Equal("", text)
            ' Each target keeps its own code and name, and only the settings columns take the
            ' package's values, so shop 2's ServiceCharge goes from 5 to 10.
            Assert.Equal("S2/Shop 2/1/10.0000", Scalar(conn, ShopSql, 2))
            Assert.Equal("S3/Shop 3/1/10.0000", Scalar(conn, ShopSql, 3))
            Assert.Equal(Shop1Values, PropertyValues(conn, 1, 2))
            ' Only the prefix is checked, so this test does not fix whether shop 3's property 2
            ' row survives the import.
            Assert.StartsWith(Shop1Values, PropertyValues(conn, 1, 3))
        End Using
    End Sub

    <Fact>
    Sub ImportComputer_WritesThePackageIntoEachTarget()
        Using conn = Seed()
            Dim ds As DataSet = Nothing, text As String = Nothing
            Config.ExportDataSet_ComputerData(DbUtil, conn, 1, ds, text)
            Assert.True(Config.ImportDataSet_ComputerData(DbUtil, conn, ds, "2,3", text))
            Assert.Equal("", text)
            Assert.Equal("PC 3/P1", Scalar(conn, ComputerSql, 3))
            Assert.Equal(Shop1Values, PropertyValues(conn, 2, 2))
            ' As with shops, computer 3 is checked only by prefix, leaving its own property 2 row
            ' unpinned.
            Assert.StartsWith(Shop1Values, PropertyValues(conn, 2, 3))
        End Using
    End Sub
End Class
