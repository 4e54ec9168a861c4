Imports Config = POSCompareShopComputerConfig.POSCompareShopComputerConfig

Public Class ErrorPathTests
    ''' <summary>
    ''' Key 2's seeded row for property 1, with the trailing spaces of its text kept, so a shop or
    ''' computer 2 still holding it was not written to.
    ''' </summary>
    Const Untouched = "1/7/A  /2026-01-02 00:00:00"

    <Fact>
    Sub Import_RefusesBadTargetListsAndWritesNothing()
        Using conn = Seed()
            ' The two exports fill shops and computers through ByRef, and text is reused for every
            ' returned message.
            Dim shops As DataSet = Nothing, computers As DataSet = Nothing, text As String = Nothing
            Config.ExportDataSet_ShopData(DbUtil, conn, 1, shops, text)
            Config.ExportDataSet_ComputerData(DbUtil, conn, 1, computers, text)
            ' Computer 4 exists only as a deleted row, so naming it as a target has to fail just
            ' as a missing key does.
            Insert(conn, "ComputerName", "ComputerID", 4, "Deleted", 1)

            ' Shop 2 is valid, yet one bad entry refuses the whole list, and the checks at the end
            ' show that nothing was written for shop 2.
            Assert.False(Config.ImportDataSet_ShopData(DbUtil, conn, shops, "2,x", text))
            Assert.Equal("Invalid Import ShopID.", text)
            Assert.False(Config.ImportDataSet_ComputerData(DbUtil, conn, computers, "2,x", text))
            Assert.Equal("Invalid Import ComputerID.", text)
            Assert.False(Config.ImportDataSet_ShopData(DbUtil, conn, shops, "2,9", text))
            Assert.Equal("Some shop is not exist in database.", text)
            Assert.False(Config.ImportDataSet_ComputerData(DbUtil, conn, computers, "2,4", text))
            Assert.Equal("Some computer is not exist in database.", text)
            ' An empty list succeeds with no message, but shop 2's values stay as seeded, whereas
            ' Synchronize treats an empty list as every other shop.
            Assert.True(Config.ImportDataSet_ShopData(DbUtil, conn, shops, "", text))
            Assert.Equal("", text)

            Assert.Equal(Untouched, PropertyValues(conn, 1, 2))
            Assert.Equal(Untouched, PropertyValues(conn, 2, 2))
        End Using
    End Sub

    <Fact>
    Sub Import_RefusesAPackageThatDoesNotFitTheDatabase()
        Using conn = Seed()
            Dim shops As DataSet = Nothing, computers As DataSet = Nothing, text As String = Nothing
            Config.ExportDataSet_ShopData(DbUtil, conn, 1, shops, text)
            Config.ExportDataSet_ComputerData(DbUtil, conn, 1, computers, text)
            ' A missing table and an extra column that the database lacks are the two mismatches
            ' checked, and the second message names the column.
            shops.Tables.Remove("ProgramPropertyShopLevel")
            computers.Tables("ComputerName").Columns.Add("Colour")

            Assert.False(Config.ImportDataSet_ShopData(DbUtil, conn, shops, "2", text))
            Assert.Equal("Invalid Import DataSet For Import Shop Data", text)
            Assert.False(Config.ImportDataSet_ComputerData(DbUtil, conn, computers, "2", text))
            Assert.Equal("There is No Column 'Colour' in Database.", text)
        End Using
    End Sub

    <Fact>
    Sub Synchronize_FailureReturnsTheErrorAndRollsBackWhatWasWritten()
        Using conn = Seed()
            Dim text As String = Nothing
            ' Dropping the value table makes the call throw, and computer 3 keeping its seeded P2
            ' shows that no ComputerName change from the same call remains.
            Scalar(conn, "DROP TABLE ProgramPropertyValue")

            Assert.False(Config.SynchronizeConfig_ComputerData(DbUtil, conn, 1, "3", text))
            ' The returned text holds the exception's type name.
            Assert.Contains("MySqlException", text)
            Assert.Equal("P2", Scalar(conn, "SELECT PrinterName FROM ComputerName WHERE ComputerID = @p0", 3))
        End Using
    End Sub

    <Fact>
    Sub ImportShop_WithAnEmptyValueReturnsTheDatabaseError()
        Using conn = Seed()
            Dim ds As DataSet = Nothing, text As String = Nothing
            Config.ExportDataSet_ShopData(DbUtil, conn, 1, ds, text)
            ' A NULL in this column makes the database reject the update of the shop row.
            ds.Tables("ProductLevel").Rows(0)("PrintVATInReceipt") = DBNull.Value

            Assert.False(Config.ImportDataSet_ShopData(DbUtil, conn, ds, "3", text))
            Assert.StartsWith("Update Shop Data", text)
            ' "0/5.0000" is shop 3's seeded PrintVATInReceipt and ServiceCharge, so neither column
            ' took the package's values.
            Assert.Equal("0/5.0000", Scalar(conn, "SELECT CONCAT_WS('/', PrintVATInReceipt, ServiceCharge) FROM ProductLevel WHERE ProductLevelID = @p0", 3))
        End Using
    End Sub
End Class
