' Reads, exports and copies POS configuration held at two levels, product levels (shops) and
' computers, along with the ProgramProperty definitions and ProgramPropertyValue rows keyed to
' them. The listing methods return DataTables, narrowed by an optional comma-separated ID group
' that ToIDList reparses as integers before it is placed in an IN clause. The export methods add a
' level's own row and its two property tables to a DataSet the caller supplies. The synchronize
' methods run inside the caller's transaction and copy a source key's columns or property values
' to every other key, or to a chosen group. The property copy deletes the target values before it
' re-inserts them from the source.
Imports POSMySQL
Imports System.Data
Imports POSMySQL.POSControl
Imports POSMySQL.pRoMiSeManageData
Imports MySql.Data.MySqlClient
''' <summary>
''' Every member is Shared, so no state is kept between calls. Each method works only through the
''' CDBUtil, connection and transaction it is handed.
''' </summary>
Friend Class CompareConfigSQL

    ''' <summary>
    ''' Normalizes a comma-separated ID list into the form used inside the SQL IN clauses.
    ''' </summary>
    Private Shared Function ToIDList(ByVal groupOfID As String) As String
        ' Null or empty input is handed back unchanged. The callers only call this after testing
        ' for an empty string, so the IN clause is never built from it.
        If String.IsNullOrEmpty(groupOfID) Then
            Return groupOfID
        End If
        ' Each piece is parsed with the invariant culture, and Integer.Parse throws
        ' FormatException on text that is not an integer. An empty piece, as in "3,,4", also
        ' throws, so a malformed group fails before any SQL runs.
        Dim parts() As String = groupOfID.Split(","c)
        Dim ids(parts.Length - 1) As String
        For i As Integer = 0 To parts.Length - 1
            ' The round trip through Integer strips spaces and leading zeros and leaves only a
            ' sign and digits. For example, " 3,07 , 12" becomes "3, 7, 12".
            ids(i) = Integer.Parse(parts(i).Trim(), Globalization.NumberStyles.Integer, _
                    Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(", ", ids)
    End Function

#Region "Details Of Compare & Synchonize"

    ''' <summary>
    ''' Fills both ByRef tables: every property definition for the key type, and the values
    ''' belonging to those definitions.
    ''' </summary>
    Public Shared Sub ListAllProgramPropertyData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                            ByVal keyType As Integer, ByVal groupOfKeyID As String, _
                            ByRef dtProperty As DataTable, ByRef dtPropertyValue As DataTable)
        Dim stringSQL As String

        stringSQL = "Select * From ProgramProperty " _
                & "Where KeyTypeID = " & keyType & " " _
                & "Order by ProgramTypeID, PropertyID "
        dtProperty = dbUtil.List(stringSQL, objCnn)

        ' The join keeps only values whose ProgramTypeID and PropertyID pair is defined for this
        ' key type. Distinct collapses repeats when more than one ProgramProperty row matches the
        ' same value row.
        stringSQL = "Select Distinct ppv.* From ProgramProperty pp, ProgramPropertyValue ppv " _
                & "Where pp.KeyTypeID = " & keyType & " " _
                & "AND pp.ProgramTypeID = ppv.ProgramTypeID AND  pp.PropertyID = ppv.PropertyID "
        ' With an empty group, the values of every key are returned. Otherwise only the listed
        ' KeyIDs are returned.
        If groupOfKeyID <> "" Then
            stringSQL = stringSQL & " AND ppv.KeyID IN (" & ToIDList(groupOfKeyID) & ") "
        End If
        stringSQL = stringSQL & " Order by ppv.ProgramTypeID, ppv.PropertyID, ppv.KeyID "
        dtPropertyValue = dbUtil.List(stringSQL, objCnn)
    End Sub
    ''' <summary>
    ''' Returns the computers whose Deleted column is 0, optionally limited to the listed
    ''' ComputerIDs and ordered by ID.
    ''' </summary>
    Public Shared Function ListAllComputerData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                            ByVal groupOfComputerID As String) As DataTable
        Dim stringSQL As String
        stringSQL = "Select * From ComputerName Where Deleted = 0 "
        If groupOfComputerID <> "" Then
            stringSQL = stringSQL & " AND ComputerID IN (" & ToIDList(groupOfComputerID) & ") "
        End If
        stringSQL = stringSQL & "Order by ComputerID "
        Return dbUtil.List(stringSQL, objCnn)
    End Function
    ''' <summary>
    ''' The shop group filters ProductLevelID, so the shop IDs here are product level IDs. Only rows
    ''' with Deleted = 0 are returned.
    ''' </summary>
    Public Shared Function ListAllProductLevelData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                            ByVal groupOfShopID As String) As DataTable
        Dim stringSQL As String
        stringSQL = "Select * From ProductLevel Where Deleted = 0 "
        If groupOfShopID <> "" Then
            stringSQL = stringSQL & " AND ProductLevelID IN (" & ToIDList(groupOfShopID) & ") "
        End If
        stringSQL = stringSQL & "Order by ProductLevelID "
        Return dbUtil.List(stringSQL, objCnn)
    End Function

#End Region

#Region "Export Detail"

    ''' <summary>
    ''' Adds the named "ProductLevel" table for one level, then its shop-level property tables.
    ''' Table names must be unique within a DataSet, so exporting a second product level into the
    ''' same DataSet fails when Tables.Add runs.
    ''' </summary>
    Public Shared Function ExportProductLevelDataToDataSet(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                            ByVal dsData As DataSet, ByVal productLevelID As Integer) As DataSet
        Dim stringSQL As String
        Dim dtSQL As DataTable
        stringSQL = "Select * From ProductLevel Where ProductLevelID = " & productLevelID
        dtSQL = dbUtil.List(stringSQL, objCnn)
        dtSQL.TableName = "ProductLevel"
        dsData.Tables.Add(dtSQL)

        ' The same instance comes back from ExportProgramPropertySet, so reassigning dsData does
        ' not change which DataSet the caller holds.
        dsData = ExportProgramPropertySet(dbUtil, objCnn, dsData, CompareConfigBy.CompareByShop, productLevelID)
        Return dsData
    End Function
    ''' <summary>
    ''' Mirrors the product level export: the "ComputerName" row for one computer, then the
    ''' computer-level property tables.
    ''' </summary>
    Public Shared Function ExportComputerDataToDataSet(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                            ByVal dsData As DataSet, ByVal computerID As Integer) As DataSet
        Dim stringSQL As String
        Dim dtSQL As DataTable
        stringSQL = "Select * From ComputerName Where ComputerID = " & computerID
        dtSQL = dbUtil.List(stringSQL, objCnn)
        dtSQL.TableName = "ComputerName"
        dsData.Tables.Add(dtSQL)

        'Export properties and values
        dsData = ExportProgramPropertySet(dbUtil, objCnn, dsData, CompareConfigBy.CompareByComputer, computerID)

        Return dsData
    End Function
    ''' <summary>
    ''' keyID is the shop or computer ID of the level that keyType selects. Two tables are added:
    ''' the property definitions and the values, named per level.
    ''' </summary>
    Private Shared Function ExportProgramPropertySet(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                ByVal dsProperty As DataSet, ByVal keyType As Integer, ByVal keyID As Integer) As DataSet
        '------Property list
        Dim stringSQL As String
        Dim dtSQL As DataTable
        ' All definitions of the key type are exported, whatever keyID is given.
        stringSQL = "Select * From ProgramProperty " _
                & "Where KeyTypeID = " & keyType & " " _
                & "Order by ProgramTypeID, PropertyID "
        dtSQL = dbUtil.List(stringSQL, objCnn)
        ' Case 1 is tested before the enum cases. A keyType that matches no case keeps the table
        ' name the query gave it, and the table is still added.
        Select Case keyType
            Case 1
                dtSQL.TableName = "ProgramPropertyPropertyLevel"
            Case CompareConfigBy.CompareByShop
                dtSQL.TableName = "ProgramPropertyShopLevel"
            Case CompareConfigBy.CompareByComputer
                dtSQL.TableName = "ProgramPropertyComputerLevel"
        End Select
        dsProperty.Tables.Add(dtSQL)

        '------Property value
        Dim valueCondition As String
        ' For the shop and computer cases, the values are limited to the one key. Every other
        ' keyType, including 1, exports the values of all keys.
        Select Case keyType
            Case 1
                valueCondition = ""
            Case CompareConfigBy.CompareByShop
                valueCondition = " AND ppv.KeyID = " & keyID
            Case CompareConfigBy.CompareByComputer
                valueCondition = " AND ppv.KeyID = " & keyID
            Case Else
                valueCondition = ""
        End Select
        stringSQL = "Select Distinct ppv.* From ProgramProperty pp, ProgramPropertyValue ppv " _
                & "Where pp.KeyTypeID = " & keyType & " " _
                & "AND pp.ProgramTypeID = ppv.ProgramTypeID AND  pp.PropertyID = ppv.PropertyID " _
                & valueCondition _
                & " Order by ppv.ProgramTypeID, ppv.PropertyID, ppv.KeyID "
        dtSQL = dbUtil.List(stringSQL, objCnn)
        Select Case keyType
            Case 1
                dtSQL.TableName = "ProgramPropertyValuePropertyLevel"
            Case CompareConfigBy.CompareByShop
                dtSQL.TableName = "ProgramPropertyValueShopLevel"
            Case CompareConfigBy.CompareByComputer
                dtSQL.TableName = "ProgramPropertyValueComputerLevel"
        End Select
        dsProperty.Tables.Add(dtSQL)

        Return dsProperty
    End Function


#End Region

#Region "Synchronize value for only one property"

    ''' <summary>
    ''' Copies a fixed set of ComputerName columns from one computer to the others in a single
    ''' UPDATE. It returns 0 when the source computer does not exist.
    ''' </summary>
    Public Shared Function SynchonizeComputerDataValue(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
            ByVal objTrans As MySql.Data.MySqlClient.MySqlTransaction, _
            ByVal syncFromComputerID As Integer, ByVal syncToGroupOfComputerID As String) As Integer
        Dim stringSQL As String
        Dim dtValue As DataTable
        stringSQL = "Select * From ComputerName Where ComputerID = " & syncFromComputerID
        ' The read goes through the transaction, so it sees any uncommitted changes made earlier
        ' in the same transaction.
        dtValue = dbUtil.List(stringSQL, objCnn, objTrans)
        If dtValue.Rows.Count = 0 Then
            Return 0
        End If

        'Get value for insertion
        stringSQL = ""
        Dim I As Integer
        ' The loop walks the table's own columns and keeps those on the list below. A listed name
        ' that the table lacks is skipped, and the SET order follows the column order. UCase on
        ' both sides makes the match ignore case.
        For I = 0 To dtValue.Columns.Count - 1
            Select Case UCase(dtValue.Columns(I).ColumnName)
                Case UCase("ShortenBillWhenCheckBill"), _
                    UCase("PrintToKitchen"), _
                    UCase("ShowNotPrintToKitchenButton"), _
                    UCase("PrintReceiptOption"), _
                    UCase("CheckCreditCardDetail"), _
                    UCase("IsTouchScreen"), _
                    UCase("ShowFastPayButton"), _
                    UCase("PrintDiscountDetailInBill"), _
                    UCase("PrintReceiptHasCopy"), _
                    UCase("ComputerHasBarCodeReader"), _
                    UCase("PrintVoidOrderOption"), _
                    UCase("PrintMoveOrderOption"), _
                    UCase("PrintBillDetail"), _
                    UCase("DefaultDisplayListMember"), _
                    UCase("DefaultEditCustomerDetail"), _
                    UCase("ShopTypeForThisComputer"), _
                    UCase("RecordInOrderBook"), _
                    UCase("RePrintBillOption"), _
                    UCase("RePrintOrderOption"), _
                    UCase("IsSecondDisplay"), _
                    UCase("CanChangeTransactionDate"), _
                    UCase("PrinterName"), _
                    UCase("CloseYesterdaySession"), _
                    UCase("POSFunction"), _
                    UCase("DrawerPort"), _
                    UCase("AutoAddCommentOption"), _
                    UCase("IsWirelessFeature"), _
                    UCase("WirelessPort"), _
                    UCase("ComputerType"), _
                    UCase("PrintVoidBillOption")
                    ' Each kept column becomes "name = value, ". DBNull becomes NULL, a String is
                    ' quoted and escaped with MySqlHelper, and any other type is appended through
                    ' its default string conversion.
                    If IsDBNull(dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName)) Then
                        stringSQL = stringSQL & dtValue.Columns(I).ColumnName & " = NULL, "
                    ElseIf TypeOf dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName) Is String Then
                        stringSQL = stringSQL _
                                & dtValue.Columns(I).ColumnName & " = '" & MySqlHelper.EscapeString(CStr(dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName))) & "', "
                    Else
                        stringSQL = stringSQL _
                                & dtValue.Columns(I).ColumnName & " = " & dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName) & ", "
                    End If
            End Select
        Next
        ' The text is empty only when none of the listed columns exist. In that case nothing is
        ' executed.
        If stringSQL <> "" Then
            ' Mid drops the trailing ", ". For example, "PrinterName = 'A', DrawerPort = 1, "
            ' becomes "PrinterName = 'A', DrawerPort = 1". The source row itself is always
            ' excluded from the update.
            stringSQL = "Update ComputerName Set " _
                    & Mid(stringSQL, 1, Len(stringSQL) - 2) _
                    & " Where ComputerID <> " & syncFromComputerID & " "
            ' As in the property copy, an empty group updates every row but the source.
            If syncToGroupOfComputerID <> "" Then
                stringSQL = stringSQL & " AND ComputerID IN (" & ToIDList(syncToGroupOfComputerID) & ") "
            End If
            dbUtil.sqlExecute(stringSQL, objCnn, objTrans)
        End If

    End Function
    ''' <summary>
    ''' The same column copy for ProductLevel, driven by a longer list of shop settings. It returns
    ''' 0 when the source level is missing.
    ''' </summary>
    Public Shared Function SynchonizeShopDataValue(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
            ByVal objTrans As MySql.Data.MySqlClient.MySqlTransaction, _
            ByVal syncFromShopID As Integer, ByVal syncToGroupOfShopID As String) As Integer
        Dim stringSQL As String
        Dim dtValue As DataTable
        stringSQL = "Select * From ProductLevel Where ProductLevelID = " & syncFromShopID
        dtValue = dbUtil.List(stringSQL, objCnn, objTrans)
        If dtValue.Rows.Count = 0 Then
            Return 0
        End If

        'Get value for insertion
        stringSQL = ""
        Dim I As Integer
        ' As with computers, only columns both present in the table and named in the list are
        ' copied, and the name match ignores case.
        For I = 0 To dtValue.Columns.Count - 1
            Select Case UCase(dtValue.Columns(I).ColumnName)
                Case UCase("ServiceCharge"), _
                    UCase("PrintAveragePricePerCustomer"), _
                    UCase("PrintOpenTimeInReceipt"), _
                    UCase("PrintCustomerDetailInBill"), _
                    UCase("PrintFlexibleProductDetailInBill"), _
                    UCase("PrintSummaryEachPromotionDetailInBill"), _
                    UCase("PrintSummaryProductGroupInBill"), _
                    UCase("VoidSearchTimeCondition"), _
                    UCase("VoidSearchComputerCondition"), _
                    UCase("ReprintSearchTimeCondition"), _
                    UCase("ReprintSearchComputerCondition"), _
                    UCase("DisplayTransactionTime"), _
                    UCase("InsertStaffWhenSubmitOrder"), _
                    UCase("LockEditOrderAfterPrintBillDetail"), _
                    UCase("RefreshpRoMiSeFrontTransaction"), _
                    UCase("PrinterForPrintToKitchenCopy"), _
                    UCase("OrderingPrintBillDetailBy"), _
                    UCase("PrintVATInReceipt"), _
                    UCase("AllowEditPrintedOrder"), _
                    UCase("PrintReferenceBarCodeInReceipt"), _
                    UCase("PrintBarCodeForCouponVoucherInReciept"), _
                    UCase("DisplayReceiptVATableType"), _
                    UCase("IsStockAtRealTime"), _
                    UCase("ListMaterialSetByMonthlyStock"), _
                    UCase("PrintBillDetailBeforeCheckBill"), _
                    UCase("AllowAddCommentInOrder"), _
                    UCase("RequiredNoteForVoidTransaction"), _
                    UCase("RequiredNoteForReprintTransaction"), _
                    UCase("RequiredNoteForPrintBillDetail"), _
                    UCase("RequiredNoteForVoidOrder"), _
                    UCase("RequiredNoteMoveTableAndOrder"), _
                    UCase("HasCheckerSystem"), _
                    UCase("PrintOrderAfterFinishOrderProcess"), _
                    UCase("NotPrintOrderWhenCreateOrderProcess"), _
                    UCase("VoidBillProduceProductOption"), _
                    UCase("AllowMoveOrderAfterPrintBillDetail"), _
                    UCase("HasReserveFeature"), _
                    UCase("FastFoodAddCustomerDetailForNewTransaction"), _
                    UCase("HasRedeemFeature"), _
                    UCase("HasBankAccountFeature"), _
                    UCase("HasSplitTransactionFeature"), _
                    UCase("HasBuffetFeature"), _
                    UCase("BuffetTime"), _
                    UCase("BuffetWarningTime"), _
                    UCase("SearchMemberOnline"), _
                    UCase("PrintStockOnlyInSession"), _
                    UCase("ServiceChargeType"), _
                    UCase("CalculateServiceChargeWhenFreeBill"), _
                    UCase("FastFoodVoidOrder"), _
                    UCase("PrintProductComponentAmountToKitchen"), _
                    UCase("CanVoidOnlyInOneDay"), _
                    UCase("ReleaseReserveTime"), _
                    UCase("HasCallForCheckBillFeature"), _
                    UCase("DisplayOrderBookRecord"), _
                    UCase("InsertStaffWorkingTime")
                    ' NULL, escaped string and plain value forms are built exactly as in the
                    ' computer copy.
                    If IsDBNull(dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName)) Then
                        stringSQL = stringSQL & dtValue.Columns(I).ColumnName & " = NULL, "
                    ElseIf TypeOf dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName) Is String Then
                        stringSQL = stringSQL _
                                & dtValue.Columns(I).ColumnName & " = '" & MySqlHelper.EscapeString(CStr(dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName))) & "', "
                    Else
                        stringSQL = stringSQL _
                                & dtValue.Columns(I).ColumnName & " = " & dtValue.Rows(0).Item(dtValue.Columns(I).ColumnName) & ", "
                    End If
            End Select
        Next
        ' The final ", " is trimmed, and every target except the source row is updated, limited to
        ' the group when one is given.
        If stringSQL <> "" Then
            stringSQL = "Update ProductLevel Set " _
                    & Mid(stringSQL, 1, Len(stringSQL) - 2) _
                    & " Where ProductLevelID <> " & syncFromShopID & " "
            ' As in the property copy, an empty group updates every row but the source.
            If syncToGroupOfShopID <> "" Then
                stringSQL = stringSQL & " AND ProductLevelID IN (" & ToIDList(syncToGroupOfShopID) & ") "
            End If
            dbUtil.sqlExecute(stringSQL, objCnn, objTrans)
        End If
    End Function

    ''' <summary>
    ''' Copies ProgramPropertyValue rows from one key to other keys of the same level. It covers
    ''' either one property, when both IDs are given, or every property of the key type. Any other
    ''' keyType returns 0 before any SQL runs.
    ''' </summary>
    Public Shared Function SynchonizeProgramPropertyDataValue(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
            ByVal objTrans As MySql.Data.MySqlClient.MySqlTransaction, _
            ByVal keyType As Integer, ByVal programTypeID As Integer, ByVal propertyID As Integer, _
            ByVal syncFromKeyID As Integer, ByVal syncToGroupOfKeyID As String) As Integer
        Dim stringKeyID As String
        Dim stringKeyTable As String
        Dim propertyCondition As String
        Dim valueAddition As String
        ' Each level sets the key column and table used in the subquery and the insert.
        ' valueAddition always leaves out the source key and, when a group is given, keeps only
        ' the listed IDs.
        Select Case keyType
            Case CompareConfigBy.CompareByShop
                stringKeyID = "s.ProductLevelID"
                stringKeyTable = "ProductLevel"
                valueAddition = " AND s.ProductLevelID <> " & syncFromKeyID & " "
                If syncToGroupOfKeyID <> "" Then
                    valueAddition = valueAddition & " AND s.ProductLevelID IN (" & ToIDList(syncToGroupOfKeyID) & ") "
                End If
            Case CompareConfigBy.CompareByComputer
                stringKeyID = "s.ComputerID"
                stringKeyTable = "ComputerName"
                valueAddition = " AND s.ComputerID <> " & syncFromKeyID & " "
                If syncToGroupOfKeyID <> "" Then
                    valueAddition = valueAddition & " AND s.ComputerID IN (" & ToIDList(syncToGroupOfKeyID) & ") "
                End If
            Case Else
                Return 0
        End Select

        Dim stringSQL As String
        ' Both IDs must differ from -1 to narrow the copy. If either one is -1, every property
        ' defined for this key type is covered.
        If programTypeID <> -1 And propertyID <> -1 Then
            propertyCondition = " AND pv.ProgramTypeID = " & programTypeID _
                    & " AND pv.PropertyID = " & propertyID
        Else
            propertyCondition = " "
        End If

        Dim dtSQL As DataTable
        ' The alias pv lets propertyCondition narrow the delete below to the one property when
        ' both IDs are given.
        stringSQL = "Select * From ProgramProperty pv " _
                & "Where KeyTypeID = " & keyType & propertyCondition & " Order By ProgramTypeID, PropertyID "
        ' The ordering by ProgramTypeID keeps each program type's properties together, which the
        ' grouping loop below relies on.
        dtSQL = dbUtil.List(stringSQL, objCnn, objTrans)
        Dim programID As Integer
        Dim I As Integer

        'Delete value from local
        Dim deletedProperty As String
        Dim isDelete As Boolean

        ' With no matching definitions, nothing is deleted, and the insert's join finds no source
        ' values to copy.
        If dtSQL.Rows.Count > 0 Then
            ' Seeding programID from the first row stops the first pass from being taken as a
            ' change of program type.
            programID = dtSQL.Rows(0).Item("ProgramTypeID")
            deletedProperty = ""
            For I = 0 To dtSQL.Rows.Count
                If I = dtSQL.Rows.Count Then
                    isDelete = True
                Else
                    If programID <> dtSQL.Rows(I).Item("ProgramTypeID") Then
                        isDelete = True
                    Else
                        isDelete = False
                    End If
                End If

                If isDelete = True Then
                    'Delete previous program type
                    deletedProperty = Mid(deletedProperty, 1, Len(deletedProperty) - 2)
                    ' Removes the target keys' values for every property listed above (all of
                    ' this key type, or the one chosen), one program type per statement. This
                    ' lets the insert below re-create the rows rather than add beside existing
                    ' ones. The keys are those the insert writes to: valueAddition leaves out
                    ' the source, and an empty group takes every other key.
                    stringSQL = "Delete From ProgramPropertyValue " _
                                & "Where PropertyID IN (" & deletedProperty & ") " _
                                & " AND ProgramTypeID = " & programID _
                                & " AND KeyID IN (Select " & stringKeyID & " From " & stringKeyTable & " s Where 1 = 1 " & valueAddition & ") "
                    dbUtil.sqlExecute(stringSQL, objCnn, objTrans)
                    deletedProperty = ""
                End If

                If I = dtSQL.Rows.Count Then
                    Exit For

                Else
                    ' The current row starts or extends the group only after any flush, so a row
                    ' that changes the type opens the new group.
                    programID = dtSQL.Rows(I).Item("ProgramTypeID")
                    deletedProperty = deletedProperty & dtSQL.Rows(I).Item("PropertyID") & ", "
                End If
            Next
        End If

        'Insert to all value
        stringSQL = "Insert INTO ProgramPropertyValue" _
                & "(ProgramTypeID, PropertyID, KeyID, PropertyValue, PropertyTextValue, PropertyDateValue) " _
                & "Select pv.ProgramTypeID, pv.PropertyID, " & stringKeyID & ", pv.PropertyValue, pv.PropertyTextValue, pv.PropertyDateValue " _
                & "From ProgramProperty pp, ProgramPropertyValue pv, " & stringKeyTable & " s " _
                & "Where pp.PropertyID = pv.PropertyID AND pp.ProgramTypeID = pv.ProgramTypeID " _
                & "AND   pv.KeyID = " & syncFromKeyID & " AND pp.KeyTypeID = " & keyType & propertyCondition _
                & valueAddition
        ' The insert runs in the same transaction as the deletes, so a rollback by the caller
        ' undoes both.
        dbUtil.sqlExecute(stringSQL, objCnn, objTrans)

    End Function

#End Region

End Class
