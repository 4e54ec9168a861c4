' Compares configuration between shops (product levels) or between computers, copies it from one
' key to another, and exports or imports it as a DataSet. Each compare function reads the shop or
' computer table and the program properties of the matching key type. It keeps only a fixed set of
' columns, each with a display title and a value type, and hands each one to CompareConfigModule
' to build the main-versus-others entries. Each synchronize function runs its CompareConfigSQL
' updates inside one serializable transaction. Synchronize and export report failure by returning
' False with the exception text in resultText, and success by returning True with resultText
' emptied.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient


''' <summary>
''' Only shared functions and no fields, so each call works solely through the CDBUtil and
''' connection passed in.
''' </summary>
Public Class POSCompareShopComputerConfig


#Region "Compare and Synchronize Configuration"

    ''' <summary>
    ''' Builds the comparison for computer keyComputerID. Each column of the computer table is
    ''' matched by name against the cases below. Listed columns become one CompareDataField_Data
    ''' each, in the table's column order, and all others are dropped. The computer-keyed properties
    ''' are then compared for the additional list.
    ''' </summary>
    Public Shared Function CompareConfig_ComputerData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal keyComputerID As Integer) As CompareComputerConfig_Data
        Dim addData As Boolean
        Dim result As New CompareComputerConfig_Data
        Dim dtComputerData As DataTable
        Dim dtProperty As DataTable
        Dim dtPropertyValue As DataTable
        ' Read once and reused for every column comparison and for the property comparison after
        ' the loop.
        dtComputerData = CompareConfigSQL.ListAllComputerData(dbUtil, conn, "")
        dtProperty = New DataTable
        dtPropertyValue = New DataTable
        ' The two tables are created empty here and replaced by the ones the call reads.
        CompareConfigSQL.ListAllProgramPropertyData(dbUtil, conn, CompareConfigBy.CompareByComputer, "", dtProperty, dtPropertyValue)
        Dim columnTitle As String
        Dim columnType As DataField_Data.FieldType
        Dim idx As Integer
        ' Walks the table's columns, not its rows, so each entry in the result stands for one
        ' setting across all computers.
        For idx = 0 To dtComputerData.Columns.Count - 1
            columnTitle = dtComputerData.Columns(idx).ColumnName
            addData = True
            ' Defaults for every column: its database name as title, integer type, included. The
            ' cases below only override what differs.
            columnType = DataField_Data.FieldType.DataType_Integer

            ' UCase on both sides makes the match case-insensitive, so a column read back as
            ' printtokitchen still matches the PrintToKitchen case.
            Select Case UCase(dtComputerData.Columns(idx).ColumnName)
                Case UCase("ShortenBillWhenCheckBill")
                    ' Some captions are Thai text and others English; only the caption changes,
                    ' while the real column name is passed separately below.
                    columnTitle = "ย่อการพิมพ์ของใบเสร็จ"
                Case UCase("PrintToKitchen")
                    columnTitle = "พิมพ์ใบรายการ"
                Case UCase("ShowNotPrintToKitchenButton")
                    columnTitle = "Show Submit Order wihtout Printing"
                Case UCase("PrintReceiptOption")
                    columnTitle = "แสดงปุ่มพิมพ์ใบลองบิล"
                Case UCase("CheckCreditCardDetail")
                    columnTitle = "ตรวจสอบข้อมูลเครดิตการ์ด"
                Case UCase("IsTouchScreen")
                    columnTitle = "แสดงผลแบบ Touch Screen"
                Case UCase("ShowFastPayButton")
                    columnTitle = "แสดงปุ่มจ่ายเงินแบบเร็ว"
                Case UCase("PrintDiscountDetailInBill")

                    columnTitle = "Print Discount Detail in Receipt"
                Case UCase("PrintReceiptHasCopy")
                    columnTitle = "Enable Print Receipt Copy"
                Case UCase("ComputerHasBarCodeReader")
                    columnTitle = "Enable Card Reader Feature"
                Case UCase("PrintVoidOrderOption")
                    columnTitle = "Print Void Order Option"
                Case UCase("PrintMoveOrderOption")
                    columnTitle = "Print Move Order Option"
                Case UCase("PrintBillDetail")
                    columnTitle = "กำหนดการพิมพ์ใบเสร็จ"
                Case UCase("DefaultDisplayListMember")
                    columnTitle = "Default Search Member Page"
                Case UCase("DefaultEditCustomerDetail")
                    columnTitle = "Default Cursor When Open Transaction"
                Case UCase("ShopTypeForThisComputer")
                    columnTitle = "Computer Order Interface"
                Case UCase("RecordInOrderBook")
                    columnTitle = "ป้อนข้อมูลใบสั่งอาหาร"
                Case UCase("RePrintBillOption")
                    columnTitle = "Reprint Bill Option"
                Case UCase("RePrintOrderOption")
                    columnTitle = "Reprint Order Option"
                Case UCase("IsSecondDisplay")
                    columnTitle = "Has Second Display"
                Case UCase("PrinterName")
                    columnTitle = "Printer Name"
                    ' PrinterName is the only computer column compared as text; every other listed
                    ' column stays integer.
                    columnType = DataField_Data.FieldType.DataType_Text
                ' Cases with no body keep the column included, titled by its database name and
                ' typed as integer.
                Case UCase("CanChangeTransactionDate")

                Case UCase("CloseYesterdaySession")

                Case UCase("POSFunction")

                Case UCase("DrawerPort")

                Case UCase("AutoAddCommentOption")

                Case UCase("IsWirelessFeature")

                Case UCase("WirelessPort")

                Case UCase("ComputerType")

                Case UCase("PrintVoidBillOption")
                ' Any column not named above, including ComputerID and ComputerName themselves, is
                ' left out of the comparison.
                Case Else

                    addData = False
            End Select

            If addData = True Then
                ' Passes the caption, the database column, "ComputerID" as the key column, an
                ' empty code column name where the shop version passes ProductLevelCode,
                ' "ComputerName" as the name column, the value type, the main key and the whole
                ' table.
                result.CompareComputerDataFiledList.Add(CompareConfigModule.CompareDataFieldProcess(columnTitle, dtComputerData.Columns(idx).ColumnName, "ComputerID", "", "ComputerName", columnType, keyComputerID, dtComputerData))
            End If

        Next
        ' Runs once after the loop with the same key column names, plus the property definitions
        ' and values read with key type CompareByComputer (3); it replaces the empty list made by
        ' the constructor.
        result.CompareComputerAdditionalPropertyList = CompareConfigModule.CompareAdditionalPropertyProcess("ComputerID", "", "ComputerName", keyComputerID, dtComputerData, dtProperty, dtPropertyValue)
        Return result
    End Function


    ''' <summary>
    ''' Same flow as CompareConfig_ComputerData, but over the product level table, keyed by
    ''' ProductLevelID with code and name columns, and with properties of key type CompareByShop
    ''' (2).
    ''' </summary>
    Public Shared Function CompareConfig_ShopData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal keyShopID As Integer) As CompareShopConfig_Data
        Dim addData As Boolean
        Dim result As New CompareShopConfig_Data
        Dim dtProductLevelData As DataTable
        Dim dtProperty As DataTable
        Dim dtPropertyValue As DataTable
        dtProductLevelData = CompareConfigSQL.ListAllProductLevelData(dbUtil, conn, "")
        dtProperty = New DataTable
        dtPropertyValue = New DataTable
        ' dtProperty and dtPropertyValue start empty and are replaced by the tables this call
        ' reads.
        CompareConfigSQL.ListAllProgramPropertyData(dbUtil, conn, CompareConfigBy.CompareByShop, "", dtProperty, dtPropertyValue)
        Dim columnTitle As String
        Dim columnType As DataField_Data.FieldType
        Dim idx As Integer
        For idx = 0 To dtProductLevelData.Columns.Count - 1
            columnTitle = dtProductLevelData.Columns(idx).ColumnName
            ' Defaults reset for each column, so a type set for an earlier column never carries
            ' over to the next.
            columnType = DataField_Data.FieldType.DataType_Integer
            addData = True

            Select Case UCase(dtProductLevelData.Columns(idx).ColumnName)
                Case UCase("ServiceCharge")
                    ' ServiceCharge keeps its database name as title and is the only shop column
                    ' tagged DataType_Decimal; every other listed shop column is integer.
                    columnType = DataField_Data.FieldType.DataType_Decimal
                Case UCase("PrintAveragePricePerCustomer")
                    columnTitle = "Print Avg/Customer in Receipt"
                Case UCase("PrintOpenTimeInReceipt")
                    columnTitle = "Print Receipt Datetime Option"
                Case UCase("PrintCustomerDetailInBill")
                    columnTitle = "Print Customer Detail in Receipt"
                Case UCase("PrintFlexibleProductDetailInBill")
                    columnTitle = "Print Flexible Product Details in Bill"
                Case UCase("PrintSummaryEachPromotionDetailInBill")
                    columnTitle = "Print Promotion Details in Bill"
                Case UCase("PrintSummaryProductGroupInBill")
                    columnTitle = "Print Summary Product Group in Bill"
                Case UCase("VoidSearchTimeCondition")
                    columnTitle = "Void Bill Time Condition"
                Case UCase("VoidSearchComputerCondition")
                    columnTitle = "Void Bill Terminal Condition"
                Case UCase("ReprintSearchTimeCondition")
                    columnTitle = "Reprint Bill Time Condition"
                Case UCase("ReprintSearchComputerCondition")
                    columnTitle = "Reprint Bill Terminal Condition"
                Case UCase("DisplayTransactionTime")
                    columnTitle = "Display Transaction Time"
                Case UCase("InsertStaffWhenSubmitOrder")
                    columnTitle = "Insert Staff When Submit Order"
                Case UCase("LockEditOrderAfterPrintBillDetail")
                    columnTitle = "Lock Editing Order After Print Bill"
                Case UCase("RefreshpRoMiSeFrontTransaction")
                    columnTitle = "Refresh Front"
                Case UCase("PrinterForPrintToKitchenCopy")
                    columnTitle = "Printer for Printing Items Copy"
                Case UCase("OrderingPrintBillDetailBy")
                    columnTitle = "Print Bill Detail Ordering"
                Case UCase("PrintVATInReceipt")
                    columnTitle = "Print VAT In Receipt"
                Case UCase("AllowEditPrintedOrder")
                    columnTitle = "Allow Edit Printed Item"
                Case UCase("PrintReferenceBarCodeInReceipt")
                    columnTitle = "Print Receipt Reference with Barcode"
                Case UCase("PrintBarCodeForCouponVoucherInReciept")
                    columnTitle = "Print Coupon Barcode in Redeem Receipt"
                Case UCase("DisplayReceiptVATableType")
                    columnTitle = "Display Summary VAT Type"
                Case UCase("IsStockAtRealTime")
                    columnTitle = "Calculate Stock At Front in Real-time"
                Case UCase("ListMaterialSetByMonthlyStock")
                    columnTitle = "List Materials Based on Monthly Stock"
                Case UCase("PrintBillDetailBeforeCheckBill")
                    columnTitle = "Must Print Bill before Check Bill"
                Case UCase("AllowAddCommentInOrder")
                    columnTitle = "Enable Comment Feature"
                Case UCase("RequiredNoteForVoidTransaction")
                    columnTitle = "Asking reason when void transaction"
                Case UCase("RequiredNoteForReprintTransaction")
                    columnTitle = "Asking reason when reprint transaction"
                Case UCase("RequiredNoteForPrintBillDetail")
                    columnTitle = "Asking reason when print bill more than one"
                Case UCase("RequiredNoteForVoidOrder")
                    columnTitle = "Asking reason when void printed order"
                Case UCase("RequiredNoteMoveTableAndOrder")
                    columnTitle = "Asking reason when move order/table"
                Case UCase("HasCheckerSystem")
                    columnTitle = "Has Checker System"
                Case UCase("PrintOrderAfterFinishOrderProcess")
                    columnTitle = "Print ticket after check out from KDS"
                Case UCase("NotPrintOrderWhenCreateOrderProcess")
                    columnTitle = "Not Print order to kitchen that use KDS"

                Case UCase("VoidBillProduceProductOption")
                    columnTitle = "Void Item in Bill Option"
                Case UCase("AllowMoveOrderAfterPrintBillDetail")
                    columnTitle = "Allow move order after printing bill"

                Case UCase("HasReserveFeature")
                    columnTitle = "Has Restaurant Reservation System"
                Case UCase("FastFoodAddCustomerDetailForNewTransaction")
                    columnTitle = "Open Pop Up Setting"
                Case UCase("HasRedeemFeature")
                    columnTitle = "Redeem Feature"
                Case UCase("HasBankAccountFeature")
                    columnTitle = "Deposit Bank Feature"
                Case UCase("HasSplitTransactionFeature")
                    columnTitle = "Has Split Bill Feature"
                Case UCase("HasBuffetFeature")
                    columnTitle = "Buffet Feature"
                Case UCase("BuffetTime")
                    columnTitle = "Buffet Time"
                Case UCase("BuffetWarningTime")
                    columnTitle = "Print Warning Time for Buffet"
                Case UCase("SearchMemberOnline")
                    columnTitle = "Search Member Online"
                Case UCase("PrintStockOnlyInSession")
                    columnTitle = "Print Stock Only in Session"
                ' Empty cases keep the column included with its database name as title and integer
                ' type.
                Case UCase("ServiceChargeType")

                Case UCase("CalculateServiceChargeWhenFreeBill")

                Case UCase("FastFoodVoidOrder")

                Case UCase("PrintProductComponentAmountToKitchen")

                Case UCase("CanVoidOnlyInOneDay")

                Case UCase("ReleaseReserveTime")

                Case UCase("HasCallForCheckBillFeature")

                Case UCase("DisplayOrderBookRecord")

                Case UCase("InsertStaffWorkingTime")

                ' Unlisted columns, ProductLevelID, ProductLevelCode and ProductLevelName among
                ' them, are not compared.
                Case Else
                    addData = False
            End Select

            If addData = True Then
                ' Same arguments as the computer version, except that the key, code and name
                ' columns are ProductLevelID, ProductLevelCode and ProductLevelName.
                result.CompareShopDataFiledList.Add(CompareConfigModule.CompareDataFieldProcess(columnTitle, dtProductLevelData.Columns(idx).ColumnName, "ProductLevelID", "ProductLevelCode", "ProductLevelName", columnType, keyShopID, dtProductLevelData))
            End If
        Next
        ' Properties are compared after the column loop, using the shop key columns and the tables
        ' read with CompareByShop.
        result.CompareShopAdditionalPropertyList = CompareConfigModule.CompareAdditionalPropertyProcess("ProductLevelID", "ProductLevelCode", "ProductLevelName", keyShopID, dtProductLevelData, dtProperty, dtPropertyValue)
        Return result
    End Function

    ''' <summary>
    ''' Copies computer settings from syncFromComputerID to the target given by syncToComputerID, a
    ''' String passed on unchanged to the SQL helpers. It returns True with an empty resultText, or
    ''' False with the exception text.
    ''' </summary>
    Public Shared Function SynchronizeConfig_ComputerData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal syncFromComputerID As Integer, ByVal syncToComputerID As String, ByRef resultText As String) As Boolean
        Dim mtTran As MySqlTransaction
        ' One serializable transaction covers both steps, so if the property copy throws after the
        ' computer row was updated, Rollback discards that update as well.
        mtTran = conn.BeginTransaction(IsolationLevel.Serializable)
        Try
            '--- Update Computer Data
            CompareConfigSQL.SynchonizeComputerDataValue(dbUtil, conn, mtTran, syncFromComputerID, syncToComputerID)

            '--- Update All Property Value
            CompareConfigSQL.SynchonizeProgramPropertyDataValue(dbUtil, conn, mtTran, CompareConfigBy.CompareByComputer, -1, -1, syncFromComputerID, syncToComputerID)

            ' Reached only when both updates return without throwing; an exception in either skips
            ' the commit.
            mtTran.Commit()

        Catch ex As Exception
            ' ex.ToString returns the whole exception, message and stack trace included, to the
            ' caller.
            resultText = ex.ToString
            mtTran.Rollback()
            Return False
        End Try
        ' Cleared on success, so a caller reusing the variable never sees text from an earlier
        ' failure.
        resultText = ""
        Return True
    End Function


    ''' <summary>
    ''' Shop counterpart of SynchronizeConfig_ComputerData: updates the product level row first,
    ''' then all shop-keyed property values, in one serializable transaction with the same result
    ''' handling.
    ''' </summary>
    Public Shared Function SynchronizeConfig_ShopData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal syncFromShopID As Integer, ByVal syncToShopID As String, ByRef resultText As String) As Boolean
        Dim mtTran As MySqlTransaction
        mtTran = conn.BeginTransaction(IsolationLevel.Serializable)
        Try
            '--- Update Shop Data
            CompareConfigSQL.SynchonizeShopDataValue(dbUtil, conn, mtTran, syncFromShopID, syncToShopID)

            '--- Update All Property Value
            CompareConfigSQL.SynchonizeProgramPropertyDataValue(dbUtil, conn, mtTran, CompareConfigBy.CompareByShop, -1, -1, syncFromShopID, syncToShopID)

            ' Commit runs only after both the shop update and the property update have succeeded.
            mtTran.Commit()

        Catch ex As Exception
            resultText = ex.ToString
            mtTran.Rollback()
            Return False
        End Try
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Copies one property, chosen by programTypeID and propertyID, from one shop to the target.
    ''' The product level columns are left alone, and the transaction and error handling match the
    ''' full sync.
    ''' </summary>
    Public Shared Function SynchronizeConfig_ShopAdditionalData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal syncFromShopID As Integer, ByVal syncToShopID As String, ByVal programTypeID As Integer, ByVal propertyID As Integer, ByRef resultText As String) As Boolean
        Dim mtTran As MySqlTransaction
        mtTran = conn.BeginTransaction(IsolationLevel.Serializable)
        Try
            CompareConfigSQL.SynchonizeProgramPropertyDataValue(dbUtil, conn, mtTran, CompareConfigBy.CompareByShop, programTypeID, propertyID, syncFromShopID, syncToShopID)
            mtTran.Commit()
        Catch ex As Exception
            resultText = ex.ToString
            mtTran.Rollback()
            Return False
        End Try
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Computer counterpart of SynchronizeConfig_ShopAdditionalData: copies one computer-keyed
    ''' property, chosen by programTypeID and propertyID, in its own serializable transaction.
    ''' </summary>
    Public Shared Function SynchronizeConfig_ComputerAdditionalData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal syncFromComputerID As Integer, ByVal syncToComputerID As String, ByVal programTypeID As Integer, ByVal propertyID As Integer, ByRef resultText As String) As Boolean
        Dim mtTran As MySqlTransaction
        mtTran = conn.BeginTransaction(IsolationLevel.Serializable)
        Try
            CompareConfigSQL.SynchonizeProgramPropertyDataValue(dbUtil, conn, mtTran, CompareConfigBy.CompareByComputer, programTypeID, propertyID, syncFromComputerID, syncToComputerID)
            mtTran.Commit()
        Catch ex As Exception
            resultText = ex.ToString
            mtTran.Rollback()
            Return False
        End Try
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Fills dsData with the configuration for productLevelID. dsData is first set to an empty
    ''' DataSet, passed to the export call, and then replaced by what that call returns. On an
    ''' exception the assignment is skipped, so the caller gets the empty DataSet and False. No
    ''' transaction is opened here.
    ''' </summary>
    Public Shared Function ExportDataSet_ShopData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal productLevelID As Integer, ByRef dsData As DataSet, ByRef resultText As String) As Boolean
        dsData = New DataSet
        Try

            dsData = CompareConfigSQL.ExportProductLevelDataToDataSet(dbUtil, conn, dsData, productLevelID)

        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Computer counterpart of ExportDataSet_ShopData: on an exception the caller gets the empty
    ''' DataSet, False and the exception text.
    ''' </summary>
    Public Shared Function ExportDataSet_ComputerData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal computerID As Integer, ByRef dsData As DataSet, ByRef resultText As String) As Boolean
        dsData = New DataSet
        Try
            dsData = CompareConfigSQL.ExportComputerDataToDataSet(dbUtil, conn, dsData, computerID)
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Delegates to CompareConfigModule.CheckValidAndImportDataSetForShopData; its Boolean result
    ''' and resultText reach the caller unchanged, and dsShopData is passed ByRef, so that call may
    ''' replace the caller's DataSet.
    ''' </summary>
    Public Shared Function ImportDataSet_ShopData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByRef dsShopData As DataSet, ByVal importToShopID As String, ByRef resultText As String) As Boolean
        Return CompareConfigModule.CheckValidAndImportDataSetForShopData(dbUtil, conn, dsShopData, importToShopID, resultText)
    End Function

    ''' <summary>
    ''' Delegates to CheckValidAndImportDataSetForComputerData with the same ByRef DataSet and
    ''' resultText passing as the shop import.
    ''' </summary>
    Public Shared Function ImportDataSet_ComputerData(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByRef dsComputerData As DataSet, ByVal importToComputerID As String, ByRef resultText As String) As Boolean
        Return CompareConfigModule.CheckValidAndImportDataSetForComputerData(dbUtil, conn, dsComputerData, importToComputerID, resultText)
    End Function


#End Region

End Class
