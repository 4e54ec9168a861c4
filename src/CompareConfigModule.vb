' Compares configuration values for one selected key, such as a computer or shop, against every
' other key in the same table, and imports a configuration DataSet onto one or more target keys.
' The two compare functions take tables the caller has already loaded and return result objects:
' one for program-property values, one for a single column of the key table. Each result holds the
' selected key's value plus one entry per other key, flagged with whether it matches. The two
' import functions first validate the DataSet's table set and the comma-separated target IDs. They
' then load the current rows through CompareConfigSQL, overwrite a fixed list of columns from the
' import's first row, and write everything inside one serializable transaction.
Imports MySql.Data.MySqlClient
Imports POSMySQL
Imports pRoMiSe_ManageData_Class

Module CompareConfigModule

#Region "Additional Data Compare Process"

    ''' <summary>
    ''' Builds one CompareProperty_Data for each row of dtProperty. Its main entry is the value
    ''' stored for compareKeyID, and its list holds the value for every other key in dtAllKeyData.
    ''' Values are looked up in dtAllPropertyValue by ProgramTypeID, PropertyID and KeyID. With 3
    ''' property rows and 4 keys including compareKeyID, the result has 3 items, each with 3
    ''' comparison entries. An empty compareFieldKeyCode means the key table has no code column, and
    ''' every key code is then "".
    ''' </summary>
    Friend Function CompareAdditionalPropertyProcess(ByVal compareFieldKeyID As String, ByVal compareFieldKeyCode As String, ByVal compareFieldKeyName As String, ByVal compareKeyID As Integer, ByVal dtAllKeyData As DataTable, ByVal dtProperty As DataTable, ByVal dtAllPropertyValue As DataTable) As List(Of CompareProperty_Data)

        ' Replaces DBNull key codes and names with "" in the caller's own table. Assigning DBNull
        ' to a String throws, and the reads below and the names passed into the comparison entries
        ' would otherwise fail on a null cell.
        For i As Integer = 0 To dtAllKeyData.Rows.Count - 1
            If compareFieldKeyCode <> "" Then
                If IsDBNull(dtAllKeyData.Rows(i).Item(compareFieldKeyCode)) Then
                    dtAllKeyData.Rows(i).Item(compareFieldKeyCode) = ""
                End If
            End If
            If IsDBNull(dtAllKeyData.Rows(i).Item(compareFieldKeyName)) Then
                dtAllKeyData.Rows(i).Item(compareFieldKeyName) = ""
            End If
        Next

        Dim returnList As New List(Of CompareProperty_Data)

        Dim strKeyCode As String
        Dim strKeyName As String

        Dim rows() As DataRow
        ' The filter is built by concatenation. If compareFieldKeyID is "ComputerID" and
        ' compareKeyID is 5, it reads "ComputerID = 5", and only the first matching row is used.
        rows = dtAllKeyData.Select(compareFieldKeyID & " = " & compareKeyID)
        If rows.Length <> 0 Then
            If compareFieldKeyCode <> "" Then
                strKeyCode = rows(0).Item(compareFieldKeyCode)
            Else
                strKeyCode = ""
            End If

            strKeyName = rows(0).Item(compareFieldKeyName)
        Else
            ' When the selected key is not in dtAllKeyData, its code and name stay blank and the
            ' comparison still runs. The "<>" filter below then returns every row.
            strKeyCode = ""
            strKeyName = ""
        End If

        ' rows is reused and now holds every key except the selected one. Each of these becomes
        ' one comparison entry per property.
        rows = dtAllKeyData.Select(compareFieldKeyID & " <> " & compareKeyID)

        For i As Integer = 0 To dtProperty.Rows.Count - 1
            ' PropertyName is normalized in the caller's dtProperty, for the same reason as the
            ' key names above, since it is passed on as a String.
            If IsDBNull(dtProperty.Rows(i).Item("PropertyName")) Then
                dtProperty.Rows(i).Item("PropertyName") = ""
            End If

            ' The item is added to the list before it is filled. Because it is an object
            ' reference, the assignments below still show up in the returned list.
            Dim cp As New CompareProperty_Data
            returnList.Add(cp)

            ' Example filter: "ProgramTypeID = 2 AND PropertyID = 14 AND KeyID = 5". If several
            ' rows match, only the first is read.
            Dim rowsP() As DataRow = dtAllPropertyValue.Select("ProgramTypeID = " & dtProperty.Rows(i).Item("ProgramTypeID") & " AND PropertyID = " & dtProperty.Rows(i).Item("PropertyID") & " AND KeyID = " & compareKeyID)
            Dim iValue As Integer
            Dim cValue As String
            Dim dValue As DateTime
            ' A key with no stored value gets 0, "" and Nothing, which is DateTime.MinValue. A
            ' missing value therefore compares equal to a stored 0 with empty text and no date.
            If rowsP.Length = 0 Then
                iValue = 0
                cValue = ""
                dValue = Nothing
            Else
                ' PropertyValue must not be DBNull on a matching row, because assigning DBNull to
                ' an Integer throws. The text and date columns are the only ones guarded.
                iValue = rowsP(0).Item("PropertyValue")
                If Not IsDBNull(rowsP(0).Item("PropertyTextValue")) Then
                    cValue = rowsP(0).Item("PropertyTextValue")
                Else
                    cValue = ""
                End If
                If Not IsDBNull(rowsP(0).Item("PropertyDateValue")) Then
                    dValue = rowsP(0).Item("PropertyDateValue")
                Else
                    dValue = Nothing
                End If
            End If
            cp.MainPropertyData = PropertyValue_Data.NewPropertyValue(CInt(dtProperty.Rows(i).Item("ProgramTypeID")), CInt(dtProperty.Rows(i).Item("PropertyID")), dtProperty.Rows(i).Item("PropertyName"), compareKeyID, strKeyCode, strKeyName, iValue, cValue, dValue)

            ' For each other key, its own value for this property is read the same way as the main
            ' one, so both sides use the same defaults when a row is missing.
            For j As Integer = 0 To rows.Length - 1
                Dim strKC As String
                If compareFieldKeyCode <> "" Then
                    strKC = rows(j).Item(compareFieldKeyCode)
                Else
                    strKC = ""
                End If
                rowsP = dtAllPropertyValue.Select("ProgramTypeID = " & dtProperty.Rows(i).Item("ProgramTypeID") & " AND PropertyID = " & dtProperty.Rows(i).Item("PropertyID") & " AND KeyID = " & rows(j).Item(compareFieldKeyID))
                Dim iV2 As Integer
                Dim cV2 As String
                Dim dV2 As DateTime
                If rowsP.Length = 0 Then
                    iV2 = 0
                    cV2 = ""
                    dV2 = Nothing
                Else
                    iV2 = rowsP(0).Item("PropertyValue")
                    If Not IsDBNull(rowsP(0).Item("PropertyTextValue")) Then
                        cV2 = rowsP(0).Item("PropertyTextValue")
                    Else
                        cV2 = ""
                    End If
                    If Not IsDBNull(rowsP(0).Item("PropertyDateValue")) Then
                        dV2 = rowsP(0).Item("PropertyDateValue")
                    Else
                        dV2 = Nothing
                    End If
                End If
                ' IsSameValue is True only when the integer, trimmed text and date all equal the
                ' main key's values. Any difference sets it to False. Trimming makes "A " equal
                ' "A".
                Dim IsSameValue As Boolean
                If iValue <> iV2 _
                        Or Trim(cValue) <> Trim(cV2) _
                        Or dValue <> dV2 Then
                    IsSameValue = False
                Else
                    IsSameValue = True
                End If
                ' Each entry carries the other key's ID, code and name, its three values and the
                ' match flag. The key name is safe to pass because of the normalization at the
                ' top.
                cp.ComparePropertyList.Add(CompareToPropertyValue_Data.NewComparePropertyValue(CInt(dtProperty.Rows(i).Item("ProgramTypeID")), CInt(dtProperty.Rows(i).Item("PropertyID")), dtProperty.Rows(i).Item("PropertyName"), rows(j).Item(compareFieldKeyID), strKC, rows(j).Item(compareFieldKeyName), iV2, cV2, dV2, IsSameValue))
            Next
        Next

        Return returnList
    End Function

#End Region

#Region "Main Data Compare Process"

    ''' <summary>
    ''' Compares one column, fieldInDBName, of the key table itself. The value for compareKeyID
    ''' becomes MainFieldData, and each other row adds one entry to CompareFieldList. fieldDataType
    ''' decides which of the three value slots is read and compared. Integer and decimal both go
    ''' into a Decimal. Unlike the property version, this function does not pre-clean the whole
    ''' table, so it reads the main row's code and name with DBNull checks.
    ''' </summary>
    Friend Function CompareDataFieldProcess(ByVal displayFieldName As String, ByVal fieldInDBName As String, ByVal compareFieldKeyID As String, ByVal compareFieldKeyCode As String, ByVal compareFieldKeyName As String, ByVal fieldDataType As DataField_Data.FieldType, ByVal compareKeyID As Integer, ByVal dtAllKeyData As DataTable) As CompareDataField_Data

        Dim returnData As New CompareDataField_Data

        Dim rows() As DataRow
        ' Same filter form as the property compare, for example "ShopID = 3". Only the first match
        ' is used.
        rows = dtAllKeyData.Select(compareFieldKeyID & " = " & compareKeyID)
        Dim strKeyCode As String = ""
        Dim strKeyName As String = ""
        Dim iValue As Decimal = 0.0
        Dim sValue As String = ""
        Dim dValue As DateTime = Nothing
        ' If the selected key is missing, or the field type matches none of the cases, the main
        ' values stay 0, "" and Nothing.
        If rows.Length <> 0 Then
            If compareFieldKeyCode <> "" Then
                If Not IsDBNull(rows(0).Item(compareFieldKeyCode)) Then
                    strKeyCode = rows(0).Item(compareFieldKeyCode)
                End If
            End If
            If Not IsDBNull(rows(0).Item(compareFieldKeyName)) Then
                strKeyName = rows(0).Item(compareFieldKeyName)
            End If
            Select Case fieldDataType
                Case DataField_Data.FieldType.DataType_Integer, DataField_Data.FieldType.DataType_Decimal
                    ' An integer or decimal field must not be DBNull, because the assignment to
                    ' Decimal throws.
                    iValue = rows(0).Item(fieldInDBName)
                Case DataField_Data.FieldType.DataType_Text
                    If Not IsDBNull(rows(0).Item(fieldInDBName)) Then
                        sValue = rows(0).Item(fieldInDBName)
                    End If
                Case DataField_Data.FieldType.DataType_Date
                    If Not IsDBNull(rows(0).Item(fieldInDBName)) Then
                        dValue = rows(0).Item(fieldInDBName)
                    End If
            End Select
        End If
        returnData.MainFieldData = DataField_Data.NewDataField(displayFieldName, fieldInDBName, compareKeyID, strKeyCode, strKeyName, iValue, sValue, dValue, fieldDataType)

        ' The remaining rows are every key other than the selected one. Each yields one comparison
        ' entry.
        rows = dtAllKeyData.Select(compareFieldKeyID & " <> " & compareKeyID)

        ' These are declared once outside the loop, so they are reset at the start of each row.
        ' Without the reset, a DBNull text or date would keep the previous row's value and could
        ' be wrongly marked as matching.
        Dim iV2 As Decimal = 0.0
        Dim cV2 As String = ""
        Dim dV2 As DateTime = Nothing
        For i As Integer = 0 To rows.Length - 1
            Dim strKC As String = ""
            If compareFieldKeyCode <> "" Then
                If Not IsDBNull(rows(i).Item(compareFieldKeyCode)) Then
                    strKC = rows(i).Item(compareFieldKeyCode)
                End If
            End If
            ' The other row's name is set to "" in the caller's table, so the String passed into
            ' the entry below never comes from DBNull.
            If IsDBNull(rows(i).Item(compareFieldKeyName)) Then
                rows(i).Item(compareFieldKeyName) = ""
            End If

            iV2 = 0.0
            cV2 = ""
            dV2 = Nothing
            ' IsSameValue starts True and turns False only on a difference.
            Dim IsSameValue As Boolean = True
            Select Case fieldDataType
                Case DataField_Data.FieldType.DataType_Integer, DataField_Data.FieldType.DataType_Decimal
                    iV2 = rows(i).Item(fieldInDBName)
                    If iV2 <> iValue Then
                        IsSameValue = False
                    End If
                Case DataField_Data.FieldType.DataType_Text
                    If Not IsDBNull(rows(i).Item(fieldInDBName)) Then
                        cV2 = rows(i).Item(fieldInDBName)
                    End If
                    ' Text here is compared exactly, without the trimming the property compare
                    ' uses, so "A " and "A" count as different.
                    If cV2 <> sValue Then
                        IsSameValue = False
                    End If
                Case DataField_Data.FieldType.DataType_Date
                    If Not IsDBNull(rows(i).Item(fieldInDBName)) Then
                        dV2 = rows(i).Item(fieldInDBName)
                    End If
                    If dV2 <> dValue Then
                        IsSameValue = False
                    End If
            End Select
            ' Only the slot for the field's type is filled. The other two stay at their defaults
            ' in every entry.
            returnData.CompareFieldList.Add(CompareToDataFiled_Data.NewCompareFieldValue(displayFieldName, fieldInDBName, rows(i).Item(compareFieldKeyID), strKC, rows(i).Item(compareFieldKeyName), iV2, cV2, dV2, fieldDataType, IsSameValue))
        Next

        Return returnData
    End Function

#End Region

#Region "Import Dataset Check Valid And Import Process"

    ''' <summary>
    ''' Checks that the two tables have the same set of column names, one direction at a time. It
    ''' stops at the first name missing from either side and puts that name into resultText. Column
    ''' order and types are not checked.
    ''' </summary>
    Private Function CompareFiledIn2DataTable(ByVal dtDataFromImport As DataTable, ByVal dtDataFromDB As DataTable, ByRef resultText As String) As Boolean

        For i As Integer = 0 To dtDataFromImport.Columns.Count - 1
            If Not dtDataFromDB.Columns.Contains(dtDataFromImport.Columns(i).ColumnName) Then
                resultText = "There is No Column '" & dtDataFromImport.Columns(i).ColumnName & "' in Database."
                Return False
            End If
        Next
        ' The reverse check catches database columns that the import lacks. Those columns could
        ' not be copied, and the overwrite loop would leave them at their database values.
        For i As Integer = 0 To dtDataFromDB.Columns.Count - 1
            If Not dtDataFromImport.Columns.Contains(dtDataFromDB.Columns(i).ColumnName) Then
                resultText = "Column name '" & dtDataFromDB.Columns(i).ColumnName & "' is not belong in DataTable."
                Return False
            End If
        Next

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Writes an exported computer configuration onto every computer ID in importToComputerID. It
    ''' validates the DataSet, the ID list and the column set, and loads the current ComputerName
    ''' rows. It then copies the listed settings from the import's first row into each loaded row
    ''' and builds one property-value table per target ID. All writes happen in one transaction. It
    ''' returns True with empty resultText on success. On failure it returns False and resultText
    ''' holds the reason or the failing step plus the exception.
    ''' </summary>
    Public Function CheckValidAndImportDataSetForComputerData(ByVal dbUtil As POSControl.CDBUtil, ByVal conn As MySqlConnection, ByRef dsComputerData As DataSet, ByVal importToComputerID As String, ByRef resultText As String) As Boolean
        ' An empty target list is treated as nothing to import and counts as success, so the
        ' caller can call this without checking first.
        If importToComputerID = "" Then
            resultText = ""
            Return True
        End If

        ' The DataSet must hold exactly three tables, and all three must have these exact names.
        If dsComputerData.Tables.Count <> 3 Then
            resultText = "Invalid Import DataSet For Import Computer Data"
            Return False
        Else
            Dim IsValidTable As Boolean = True

            If Not dsComputerData.Tables.Contains("ComputerName") Then
                IsValidTable = False
            End If
            If Not dsComputerData.Tables.Contains("ProgramPropertyComputerLevel") Then
                IsValidTable = False
            End If
            If Not dsComputerData.Tables.Contains("ProgramPropertyValueComputerLevel") Then
                IsValidTable = False
            End If

            If Not IsValidTable Then
                resultText = "Invalid Import DataSet For Import Computer Data"
                Return False
            End If
        End If

        ' IDs are comma-separated. For "3,7", the pieces are "3" and "7". In "3,,7" the empty
        ' piece is not numeric, so the whole import is rejected.
        Dim SplitImportToComputerID() As String = Split(importToComputerID, ",")
        For i As Integer = 0 To SplitImportToComputerID.Length - 1
            If Not IsNumeric(SplitImportToComputerID(i)) Then
                resultText = "Invalid Import ComputerID."
                Return False
            End If
        Next

        Dim dtDataFromDB As DataTable = CompareConfigSQL.ListAllComputerData(dbUtil, conn, importToComputerID)
        ' The number of rows loaded must equal the number of comma pieces, counting duplicates. If
        ' any listed computer is not loaded, the count falls short and nothing is written.
        If dtDataFromDB.Rows.Count <> SplitImportToComputerID.Length Then
            resultText = "Some computer is not exist in database."
            Return False
        End If

        Dim dtDataFromImport As DataTable = dsComputerData.Tables("ComputerName")
        ' Needs the same column names on both sides. The loop below indexes database rows by
        ' import column names.
        If Not CompareFiledIn2DataTable(dtDataFromImport, dtDataFromDB, resultText) Then
            Return False
        End If

        Dim dtProperty As New DataTable
        Dim dtPropertyValue As New DataTable
        CompareConfigSQL.ListAllProgramPropertyData(dbUtil, conn, CompareConfigBy.CompareByComputer, importToComputerID, dtProperty, dtPropertyValue)

        dtDataFromImport = dsComputerData.Tables("ComputerName")
        For i As Integer = 0 To dtDataFromImport.Columns.Count - 1
            Dim cName As String
            cName = UCase(dtDataFromImport.Columns(i).ColumnName)
            ' Only these columns are copied, and the UCase comparison makes the match
            ' case-insensitive. Every other column, such as the key and the name, keeps each
            ' computer's database value. The import table must have at least one row, because only
            ' Rows(0) is read.
            If cName = UCase("ShortenBillWhenCheckBill") _
                    Or cName = UCase("PrintToKitchen") _
                    Or cName = UCase("ShowNotPrintToKitchenButton") _
                    Or cName = UCase("PrintReceiptOption") _
                    Or cName = UCase("CheckCreditCardDetail") _
                    Or cName = UCase("IsTouchScreen") _
                    Or cName = UCase("ShowFastPayButton") _
                    Or cName = UCase("PrintDiscountDetailInBill") _
                    Or cName = UCase("PrintReceiptHasCopy") _
                    Or cName = UCase("ComputerHasBarCodeReader") _
                    Or cName = UCase("PrintVoidOrderOption") _
                    Or cName = UCase("PrintMoveOrderOption") _
                    Or cName = UCase("PrintBillDetail") _
                    Or cName = UCase("DefaultDisplayListMember") _
                    Or cName = UCase("DefaultEditCustomerDetail") _
                    Or cName = UCase("ShopTypeForThisComputer") _
                    Or cName = UCase("RecordInOrderBook") _
                    Or cName = UCase("RePrintBillOption") _
                    Or cName = UCase("RePrintOrderOption") _
                    Or cName = UCase("IsSecondDisplay") _
                    Or cName = UCase("CanChangeTransactionDate") _
                    Or cName = UCase("PrinterName") _
                    Or cName = UCase("CloseYesterdaySession") _
                    Or cName = UCase("POSFunction") _
                    Or cName = UCase("DrawerPort") _
                    Or cName = UCase("PayTypeAvailable") _
                    Or cName = UCase("DiscountTypeAvailable") _
                    Or cName = UCase("PayTypeDefault") _
                    Or cName = UCase("AutoAddCommentOption") _
                    Or cName = UCase("IsWirelessFeature") _
                    Or cName = UCase("WirelessPort") _
                    Or cName = UCase("ComputerType") _
                    Or cName = UCase("PrintVoidBillOption") Then

                ' The same import value is written into every target computer's row. With two
                ' target IDs, both rows get identical settings for these columns.
                For j As Integer = 0 To dtDataFromDB.Rows.Count - 1
                    dtDataFromDB.Rows(j).Item(dtDataFromImport.Columns(i).ColumnName) = dtDataFromImport.Rows(0).Item(dtDataFromImport.Columns(i).ColumnName)
                Next
            End If
        Next

        ' Makes one copy of the imported property-value table per target ID, growing the array by
        ' one each pass, and overwrites KeyID with that ID. For IDs "3,7" and 10 import rows, the
        ' result is two tables of 10 rows with KeyID 3 and 7.
        Dim dtTargetPropertyValues() As DataTable = {}
        dtDataFromImport = dsComputerData.Tables("ProgramPropertyValueComputerLevel")
        For i As Integer = 0 To SplitImportToComputerID.Length - 1
            ReDim Preserve dtTargetPropertyValues(dtTargetPropertyValues.Length)
            dtTargetPropertyValues(dtTargetPropertyValues.Length - 1) = dtDataFromImport.Copy
            For j As Integer = 0 To dtTargetPropertyValues(dtTargetPropertyValues.Length - 1).Rows.Count - 1
                dtTargetPropertyValues(dtTargetPropertyValues.Length - 1).Rows(j).Item("KeyID") = SplitImportToComputerID(i)
            Next
        Next

        Dim importManageData As New ImportDataMySQL
        ' BeginTransaction needs conn to be open already. The key-table write and every
        ' property-value table share this one transaction, so either all targets change or none
        ' do.
        Dim trans As MySqlTransaction = conn.BeginTransaction(IsolationLevel.Serializable)
        Try
            ' resultText is set to a step label before each write. If an exception occurs, the
            ' message tells which step failed.
            resultText = "Update Computer Data"
            importManageData.AddNewOrUpdateDataToDatabase(conn, trans, dtDataFromDB, "ComputerName", "ComputerID")
            resultText = "Update Additional Computer Data"
            For i As Integer = 0 To dtTargetPropertyValues.Length - 1
                ' Each copy is passed with ProgramTypeID, PropertyID and KeyID as its three key
                ' columns, into the ProgramPropertyValue table.
                importManageData.DeleteExistDataAndAddBlockOfDataIntoDatabaseFor3KeyDatabase(conn, trans, dtTargetPropertyValues(i), "ProgramTypeID", "PropertyID", "KeyID", "ProgramPropertyValue")
            Next

            trans.Commit()
        Catch ex As Exception
            resultText = resultText & vbLf & ex.ToString
            trans.Rollback()
            Return False
        End Try

        ' The step label is cleared so that a successful call leaves resultText empty.
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Shop counterpart of the computer import. It uses ProductLevel rows keyed by ProductLevelID
    ''' and a different fixed list of copied columns, and writes the shop IDs into KeyID of the
    ''' property-value copies. Validation, copying and the single rolled-back transaction follow the
    ''' same steps and return the same results.
    ''' </summary>
    Public Function CheckValidAndImportDataSetForShopData(ByVal dbUtil As POSControl.CDBUtil, ByVal conn As MySqlConnection, ByRef dsShopData As DataSet, ByVal importToShopID As String, ByRef resultText As String) As Boolean
        If importToShopID = "" Then
            resultText = ""
            Return True
        End If

        ' The shop DataSet must hold exactly these three tables.
        If dsShopData.Tables.Count <> 3 Then
            resultText = "Invalid Import DataSet For Import Shop Data"
            Return False
        Else
            Dim IsValidTable As Boolean = True

            If Not dsShopData.Tables.Contains("ProductLevel") Then
                IsValidTable = False
            End If
            If Not dsShopData.Tables.Contains("ProgramPropertyShopLevel") Then
                IsValidTable = False
            End If
            If Not dsShopData.Tables.Contains("ProgramPropertyValueShopLevel") Then
                IsValidTable = False
            End If

            If Not IsValidTable Then
                resultText = "Invalid Import DataSet For Import Shop Data"
                Return False
            End If
        End If

        ' Same comma split and numeric check as the computer import. An empty piece rejects the
        ' whole list.
        Dim SplitImportToShopID() As String = Split(importToShopID, ",")
        For i As Integer = 0 To SplitImportToShopID.Length - 1
            If Not IsNumeric(SplitImportToShopID(i)) Then
                resultText = "Invalid Import ShopID."
                Return False
            End If
        Next

        Dim dtDataFromDB As DataTable = CompareConfigSQL.ListAllProductLevelData(dbUtil, conn, importToShopID)
        ' Every listed shop must be loaded, or the import stops before any write.
        If dtDataFromDB.Rows.Count <> SplitImportToShopID.Length Then
            resultText = "Some shop is not exist in database."
            Return False
        End If

        Dim dtDataFromImport As DataTable = dsShopData.Tables("ProductLevel")
        If Not CompareFiledIn2DataTable(dtDataFromImport, dtDataFromDB, resultText) Then
            Return False
        End If

        Dim dtProperty As New DataTable
        Dim dtPropertyValue As New DataTable
        CompareConfigSQL.ListAllProgramPropertyData(dbUtil, conn, CompareConfigBy.CompareByShop, importToShopID, dtProperty, dtPropertyValue)

        dtDataFromImport = dsShopData.Tables("ProductLevel")
        For i As Integer = 0 To dtDataFromImport.Columns.Count - 1
            Dim cName As String
            cName = UCase(dtDataFromImport.Columns(i).ColumnName)
            ' Only these ProductLevel columns take the imported value. The key and all other
            ' columns keep each shop's database value, and the import needs at least one row.
            If cName = UCase("ServiceCharge") _
                        Or cName = UCase("PrintAveragePricePerCustomer") _
                        Or cName = UCase("PrintOpenTimeInReceipt") _
                        Or cName = UCase("PrintCustomerDetailInBill") _
                        Or cName = UCase("PrintFlexibleProductDetailInBill") _
                        Or cName = UCase("PrintSummaryEachPromotionDetailInBill") _
                        Or cName = UCase("PrintSummaryProductGroupInBill") _
                        Or cName = UCase("VoidSearchTimeCondition") _
                        Or cName = UCase("VoidSearchComputerCondition") _
                        Or cName = UCase("ReprintSearchTimeCondition") _
                        Or cName = UCase("ReprintSearchComputerCondition") _
                        Or cName = UCase("DisplayTransactionTime") _
                        Or cName = UCase("InsertStaffWhenSubmitOrder") _
                        Or cName = UCase("LockEditOrderAfterPrintBillDetail") _
                        Or cName = UCase("RefreshpRoMiSeFrontTransaction") _
                        Or cName = UCase("PrinterForPrintToKitchenCopy") _
                        Or cName = UCase("OrderingPrintBillDetailBy") _
                        Or cName = UCase("PrintVATInReceipt") _
                        Or cName = UCase("AllowEditPrintedOrder") _
                        Or cName = UCase("PrintReferenceBarCodeInReceipt") _
                        Or cName = UCase("PrintBarCodeForCouponVoucherInReciept") _
                        Or cName = UCase("DisplayReceiptVATableType") _
                        Or cName = UCase("IsStockAtRealTime") _
                        Or cName = UCase("ListMaterialSetByMonthlyStock") _
                        Or cName = UCase("PrintBillDetailBeforeCheckBill") _
                        Or cName = UCase("AllowAddCommentInOrder") _
                        Or cName = UCase("RequiredNoteForVoidTransaction") _
                        Or cName = UCase("RequiredNoteForReprintTransaction") _
                        Or cName = UCase("RequiredNoteForPrintBillDetail") _
                        Or cName = UCase("RequiredNoteForVoidOrder") _
                        Or cName = UCase("RequiredNoteMoveTableAndOrder") _
                        Or cName = UCase("HasCheckerSystem") _
                        Or cName = UCase("PrintOrderAfterFinishOrderProcess") _
                        Or cName = UCase("NotPrintOrderWhenCreateOrderProcess") _
                        Or cName = UCase("VoidBillProduceProductOption") _
                        Or cName = UCase("AllowMoveOrderAfterPrintBillDetail") _
                        Or cName = UCase("HasReserveFeature") _
                        Or cName = UCase("FastFoodAddCustomerDetailForNewTransaction") _
                        Or cName = UCase("HasRedeemFeature") _
                        Or cName = UCase("HasBankAccountFeature") _
                        Or cName = UCase("HasSplitTransactionFeature") _
                        Or cName = UCase("HasBuffetFeature") _
                        Or cName = UCase("BuffetTime") _
                        Or cName = UCase("BuffetWarningTime") _
                        Or cName = UCase("SearchMemberOnline") _
                        Or cName = UCase("PrintStockOnlyInSession") _
                        Or cName = UCase("ServiceChargeType") _
                        Or cName = UCase("CalculateServiceChargeWhenFreeBill") _
                        Or cName = UCase("FastFoodVoidOrder") _
                        Or cName = UCase("PrintProductComponentAmountToKitchen") _
                        Or cName = UCase("CanVoidOnlyInOneDay") _
                        Or cName = UCase("ReleaseReserveTime") _
                        Or cName = UCase("HasCallForCheckBillFeature") _
                        Or cName = UCase("DisplayOrderBookRecord") _
                        Or cName = UCase("InsertStaffWorkingTime") Then

                For j As Integer = 0 To dtDataFromDB.Rows.Count - 1
                    ' A null import cell is written as DBNull.Value into every target shop's row,
                    ' so a null setting clears the stored one.
                    If IsDBNull(dtDataFromImport.Rows(0).Item(dtDataFromImport.Columns(i).ColumnName)) Then
                        dtDataFromDB.Rows(j).Item(dtDataFromImport.Columns(i).ColumnName) = DBNull.Value
                    Else
                        dtDataFromDB.Rows(j).Item(dtDataFromImport.Columns(i).ColumnName) = dtDataFromImport.Rows(0).Item(dtDataFromImport.Columns(i).ColumnName)
                    End If
                Next
            End If
        Next

        ' One copy of the imported shop property values is made per target shop, with KeyID set to
        ' that shop's ID. Two shops and 8 rows give two tables of 8 rows.
        Dim dtTargetPropertyValues() As DataTable = {}
        dtDataFromImport = dsShopData.Tables("ProgramPropertyValueShopLevel")
        For i As Integer = 0 To SplitImportToShopID.Length - 1
            ReDim Preserve dtTargetPropertyValues(dtTargetPropertyValues.Length)
            dtTargetPropertyValues(dtTargetPropertyValues.Length - 1) = dtDataFromImport.Copy
            For j As Integer = 0 To dtTargetPropertyValues(dtTargetPropertyValues.Length - 1).Rows.Count - 1
                dtTargetPropertyValues(dtTargetPropertyValues.Length - 1).Rows(j).Item("KeyID") = SplitImportToShopID(i)
            Next
        Next

        Dim importManageData As New ImportDataMySQL
        ' This also needs an open connection. The ProductLevel update and all property tables
        ' commit or roll back together.
        Dim trans As MySqlTransaction = conn.BeginTransaction(IsolationLevel.Serializable)
        Try
            resultText = "Update Shop Data"
            ' The ProductLevel rows are passed with ProductLevelID as the key column.
            importManageData.AddNewOrUpdateDataToDatabase(conn, trans, dtDataFromDB, "ProductLevel", "ProductLevelID")
            resultText = "Update Additional Shop Data"
            For i As Integer = 0 To dtTargetPropertyValues.Length - 1
                importManageData.DeleteExistDataAndAddBlockOfDataIntoDatabaseFor3KeyDatabase(conn, trans, dtTargetPropertyValues(i), "ProgramTypeID", "PropertyID", "KeyID", "ProgramPropertyValue")
            Next

            trans.Commit()
        Catch ex As Exception
            resultText = resultText & vbLf & ex.ToString
            trans.Rollback()
            Return False
        End Try

        ' Reached only after the commit succeeds, so an empty resultText here means every target
        ' was written.
        resultText = ""
        Return True
    End Function

#End Region

End Module
