' Builds the rows a receipt prints for one transaction, plus lookups for pay type names, voucher
' totals, voucher payment details and promotion price groups. The main function reads the
' transaction's lines, links set items and bundle items to their parents, and writes them in print
' order into a scratch table named CurrentOrder plus the computer ID. It then joins that scratch
' table to the price and discount tables and returns one row per printed line. When locking is
' requested, the locks are taken before the scratch table is filled and released before it is
' dropped. The other functions each run one query built from their arguments.
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSTypeClass
Imports pRoMiSeUtil.pRoMiSeUtil
Imports Microsoft.VisualBasic.FileIO
Imports POSDBSQLFront
Imports FrontUtil.FrontUtil
Imports pRoMiSeProgramProperty
Imports POSExportDataToOtherSystem.ExportData_Data
Imports POSCAsianFeature
Imports POSLinkToOtherSystem

Partial Class PrintReceiptMySQL

    ''' <summary>
    ''' Returns one row per printed line, sorted in print order, with amounts, prices, discounts,
    ''' VAT type and sale mode prefix columns. getDataFromTempTable chooses the front tables over
    ''' the posted ones. A Deposit saleMode reads the deposit tables instead of either. The
    ''' connection must stay open for the whole call, because the scratch table and any table locks
    ''' live on it.
    ''' </summary>
    Private Shared Function ProductPaymentAndDiscountDetailNoGroupOrderByDisplayAtFront(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                  ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String, _
                                                  ByVal posComID As Integer, ByVal printFlexProductInBill As Integer, ByVal getDataFromTempTable As Boolean, _
                                                  ByVal calFromMainPrice As Boolean, ByVal useLockTable As Boolean, ByVal columnNameForProductName As String, _
                                                  ByVal isPriceAtProductSetParent As Boolean, ByVal saleMode As Integer, _
                                                  ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType) As DataTable
        Dim strCommand As String
        Dim dtProduct As DataTable
        Dim dtLink As DataTable
        Dim dtComment As DataTable
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim orderingNo As Integer
        Dim foundRows() As DataRow
        Dim foundRows1() As DataRow
        Dim tableName As String
        Dim strProductSetTypeList As String
        Dim sqlStr As StringBuilder
        Dim totalPriceColumn As String
        Dim readRows As Integer
        Dim lockStr As String
        Dim sqlCurrentOrderTable As String
        Dim sqlInsertToCurrentOrder As String
        Dim strExportSaleCondition As String
        Dim strSpecial As String
        Dim strSpecialForSelect As String
        Dim showProduct As Boolean

        Dim isFlexProduct As Integer
        Dim strSaleDateTime As String
        Dim tempObject As Object

        ' tableName is used only by the first, non-deposit query. The final price query names its
        ' own tables.
        If (getDataFromTempTable) Then
            tableName = "OrderDetailFront"
        Else
            tableName = "OrderDetail"
        End If

        ' Only lines whose ProductSetType is in this list come through the branch joined to
        ' Products. Lines with ProductID 0 come through the second UNION branch whatever their
        ' type.
        strProductSetTypeList = "-13, -4, -6, -2, -1, 0, 1, 3, 4, 6, 7, 8, 9, 10, 11, 12"

        ' The scratch table's name ends with posComID, so each computer gets its own table.
        ' Dropping it first clears any rows left from an earlier run on the same computer.
        sqlCurrentOrderTable = "Drop Table If Exists CurrentOrder" & posComID & ";"
        dbUtil.sqlExecute(sqlCurrentOrderTable, objCnn)

        ' The columns match the arguments that StringForCurrentOrderForNotGroupingOrder turns into
        ' one VALUES group.
        sqlCurrentOrderTable = "Create Table If Not Exists CurrentOrder" & posComID & " (OrderDetailID int NOT NULL,  " & _
                            "OrderingNo int NOT NULL, OrderLinkID int NOT NULL, ParentOrderID int NOT NULL, " & _
                            "ProductName varchar(100) NULL,  ProductSetType int NOT NULL, OrderStatusID int NOT NULL, IsFlexible tinyint NOT NULL, SaleMode tinyint,  " & _
                            "SubmitOrderDateTime datetime NULL, " & _
                            "IsSCDDiscount tinyint NOT NULL); "
        'Set SubmitOrderDateTime for using export to other system
        dbUtil.sqlExecute(sqlCurrentOrderTable, objCnn)

        ' This prefix is handed to CheckAndInsertDataIntoCurrentOrder, which pairs it with the
        ' value groups gathered in sqlStr.
        sqlInsertToCurrentOrder = "INSERT INTO CurrentOrder" & posComID & _
                                  "(OrderDetailID, OrderingNo, OrderLinkID, ParentOrderID, ProductName, ProductSetType, OrderStatusID, IsFlexible, SaleMode, SubmitOrderDateTime, " & _
                                  "IsSCDDiscount) VALUES "
        'Some command need data from OrderDetail and some need data from OrderDetailFront but the order of field is the same
        If useLockTable Then

            ' Deposit mode reads the deposit tables instead, as od and dod. Under MySQL LOCK
            ' TABLES, every table used while locked must be listed, and each alias separately;
            ' that is why CurrentOrder is locked both bare and as "co".
            If saleMode = SyncValue.SaleMode_Type.Deposit Then
                lockStr = "Lock Table DepositOrderDetail od WRITE, DepositOrderDetail dod WRITE, DepositOrderProductLinkDetail osp WRITE, " & _
                           " Products p WRITE, CurrentOrder" & posComID & " WRITE, CurrentOrder" & posComID & " co WRITE, " & _
                           " DepositOrderCommentDetailLink WRITE, SaleMode s WRITE; "
            ElseIf (Not getDataFromTempTable) Then
                lockStr = "Lock Table OrderDetail od WRITE, OrderSpaProductSetLinkDetail osp WRITE, OrderProductLinkDetail op WRITE, " & _
                           " Products p WRITE, CurrentOrder" & posComID & " WRITE, CurrentOrder" & posComID & " co WRITE, " & _
                           " OrderDiscountDetail odd WRITE, OrderCommentWithPriceDetail WRITE, SaleMode s WRITE; "
            Else
                lockStr = "Lock Table OrderDetailFront od WRITE, OrderProductSetLinkDetailFront osp WRITE, OrderProductLinkDetail op WRITE, " & _
                " Products p WRITE, CurrentOrder" & posComID & " WRITE, CurrentOrder" & posComID & " co WRITE, " & _
                " OrderDetailPriceCalculateTemp odpc WRITE, OrderCommentLinkFront WRITE, SaleMode s WRITE; "
            End If
            dbUtil.sqlExecute(lockStr, objCnn)
        End If

        ' groupOfOrderID is a comma-separated ID list placed directly inside IN (). When it is
        ' empty, every line of the transaction is read.
        If saleMode = SyncValue.SaleMode_Type.Deposit Then
            If groupOfOrderID <> "" Then
                strSaleDateTime = " AND od.DepositOrderID IN (" & groupOfOrderID & ") "
            Else
                strSaleDateTime = " "
            End If
            ' Deposit lines have no Deleted filter, and their SaleMode is the passed saleMode
            ' written in as a literal. OrderLinkID and ParentOrderID start at 0 and are filled by
            ' the linking helper called next.
            strCommand = " Select od.DepositOrderID as OrderDetailID, od.ProductSetType, p." & _
                            columnNameForProductName & " as ProductName, " & _
                            " OrderStatusID, " & saleMode & " as SaleMode, od.SubmitOrderDateTime, 0 as OrderLinkID, 0 as ParentOrderID " & _
                        " From DepositOrderDetail od, Products p " & _
                        " Where od.ProductSetType IN (" & strProductSetTypeList & ") AND  " & _
                        " od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND  " & _
                        " od.ProductID = p.ProductID AND od.ProductID <> 0 " & strSaleDateTime & " " & _
                        " UNION " & _
                        " Select od.DepositOrderID as OrderDetailID, od.ProductSetType, od.OtherProductName as ProductName, OrderStatusID, " & saleMode & " as SaleMode, " & _
                         " od.SubmitOrderDateTime, 0 as OrderLinkID, 0 as ParentOrderID " & _
                        " From DepositOrderDetail od " & _
                        " Where od.ProductID = 0 AND od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & strSaleDateTime & _
                        "Order by OrderDetailID ASC "
        Else
            If groupOfOrderID <> "" Then
                strSaleDateTime = " AND od.OrderDetailID IN (" & groupOfOrderID & ") "
            Else
                strSaleDateTime = " "
            End If
            ' The first branch takes the name from the Products column picked by
            ' columnNameForProductName. The second branch covers lines with ProductID 0 and uses
            ' their free-text OtherFoodName.
            strCommand = " Select od.OrderDetailID, od.ProductSetType, p." & _
                            columnNameForProductName & " as ProductName, " & _
                            " OrderStatusID, od.SaleMode, od.SubmitOrderDateTime, 0 as OrderLinkID, 0 as ParentOrderID " & _
                        " From " & tableName & " od, Products p " & _
                        " Where od.ProductSetType IN (" & strProductSetTypeList & ") AND  " & _
                        " od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND  " & _
                        " od.ProductID = p.ProductID AND od.ProductID <> 0 AND od.Deleted = 0 " & strSaleDateTime & " " & _
                        " UNION " & _
                        " Select od.OrderDetailID, od.ProductSetType, od.OtherFoodName as ProductName, OrderStatusID, od.SaleMode, " & _
                         " od.SubmitOrderDateTime, 0 as OrderLinkID, 0 as ParentOrderID " & _
                        " From " & tableName & " od " & _
                        " Where od.Deleted = 0 AND od.ProductID = 0 AND  " & _
                        " od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & strSaleDateTime & _
                        "Order by OrderDetailID ASC "
        End If

        dtProduct = dbUtil.List(strCommand, objCnn)

        dtLink = New DataTable
        dtComment = New DataTable
        ' dtLink and dtComment start empty. dtProduct is handed over before the loop,
        ' which then reads its OrderLinkID and ParentOrderID values.
        SetAndLinkProductInProductSetAndCommentInDataTable(dbUtil, objCnn, transID, transComID, printFlexProductInBill <> 0, _
                                                           getDataFromTempTable, saleMode, dtLink, dtComment, dtProduct)

        sqlStr = New StringBuilder
        ' orderingNo fills OrderingNo, and the final select sorts by co.OrderingNo. The insert order
        ' here is therefore the print order: parent, then each set item, then that item's bundle
        ' items.
        orderingNo = 0
        ' Only rows with OrderLinkID 0 start a group; linked rows are written beneath their parent
        ' instead. For example, a parent with ParentOrderID 5 is followed by every row whose
        ' OrderLinkID is 5, each prefixed " -". If one of those rows has ParentOrderID 8, the rows
        ' with OrderLinkID 8 follow it, prefixed "  -".
        For i = 0 To dtProduct.Rows.Count - 1
            If dtProduct.Rows(i).Item("OrderLinkID") = 0 Then
                ' A missing submit time becomes the SQL literal NULL; any other value is formatted
                ' as MySQL datetime text.
                If IsDBNull(dtProduct.Rows(i).Item("SubmitOrderDateTime")) Then
                    strSaleDateTime = "NULL"
                Else
                    strSaleDateTime = FormatDateTimeForMySQL(dtProduct.Rows(i).Item("SubmitOrderDateTime"))
                End If

                ' readRows counts the value groups waiting in sqlStr, and both are passed to the
                ' flush helper.
                readRows += 1
                sqlStr.Append(StringForCurrentOrderForNotGroupingOrder(dtProduct.Rows(i).Item("OrderDetailID"), _
                             orderingNo, dtProduct.Rows(i).Item("OrderLinkID"), dtProduct.Rows(i).Item("ParentOrderID"), _
                             dtProduct.Rows(i).Item("ProductName"), dtProduct.Rows(i).Item("ProductSetType"), _
                             dtProduct.Rows(i).Item("OrderStatusID"), 0, dtProduct.Rows(i).Item("SaleMode"), strSaleDateTime, 0) & ", ")

                orderingNo += 1
                If dtProduct.Rows(i).Item("ParentOrderID") <> 0 Then
                    foundRows1 = dtProduct.Select("OrderLinkID = " & dtProduct.Rows(i).Item("ParentOrderID"))
                    For j = 0 To foundRows1.Length - 1
                        If IsDBNull(foundRows1(j).Item("SubmitOrderDateTime")) Then
                            strSaleDateTime = "NULL"
                        Else
                            strSaleDateTime = FormatDateTimeForMySQL(foundRows1(j).Item("SubmitOrderDateTime"))
                        End If

                        ' With a setting of 1, every set item is shown. Any other value hides
                        ' items of type -6 or -1, and their bundle items are skipped with them.
                        If printFlexProductInBill = 1 Then
                            showProduct = True
                        Else
                            tempObject = foundRows1(j).Item("ProductSetType")
                            If tempObject = -6 OrElse tempObject = -1 Then
                                showProduct = False
                            Else
                                showProduct = True
                            End If
                        End If

                        ' This flag goes into the IsFlexible column. It is set for types -6, -1,
                        ' 14 and 15, and it does not depend on whether the item is shown.
                        tempObject = foundRows1(j).Item("ProductSetType")
                        If tempObject = -6 OrElse tempObject = -1 OrElse _
                            tempObject = 14 OrElse tempObject = 15 _
                        Then
                            isFlexProduct = 1
                        Else
                            isFlexProduct = 0
                        End If

                        If showProduct Then
                            readRows += 1
                            ' The " -" prefix is written into the stored ProductName, so the final
                            ' query returns the indented name as it is.
                            sqlStr.Append(StringForCurrentOrderForNotGroupingOrder(foundRows1(j).Item("OrderDetailID"), _
                                         orderingNo, foundRows1(j).Item("OrderLinkID"), foundRows1(j).Item("ParentOrderID"), _
                                         " -" & foundRows1(j).Item("ProductName"), foundRows1(j).Item("ProductSetType"), _
                                         foundRows1(j).Item("OrderStatusID"), isFlexProduct, foundRows1(j).Item("SaleMode"), strSaleDateTime, 0) & ", ")

                            orderingNo += 1
                            If foundRows1(j).Item("ParentOrderID") <> 0 Then
                                'Load product bundle
                                foundRows = dtProduct.Select("OrderLinkID = " & foundRows1(j).Item("ParentOrderID"))
                                For k = 0 To foundRows.Length - 1
                                    If IsDBNull(foundRows(k).Item("SubmitOrderDateTime")) Then
                                        strSaleDateTime = "NULL"
                                    Else
                                        strSaleDateTime = FormatDateTimeForMySQL(foundRows(k).Item("SubmitOrderDateTime"))
                                    End If

                                    readRows += 1
                                    sqlStr.Append(StringForCurrentOrderForNotGroupingOrder(foundRows(k).Item("OrderDetailID"), _
                                                 orderingNo, foundRows(k).Item("OrderLinkID"), foundRows(k).Item("ParentOrderID"), _
                                                 "  -" & foundRows(k).Item("ProductName"), foundRows(k).Item("ProductSetType"), _
                                                 foundRows(k).Item("OrderStatusID"), 0, foundRows(k).Item("SaleMode"), strSaleDateTime, 0) & ", ")

                                    orderingNo += 1
                                Next
                            End If
                        End If
                    Next
                End If

                ' This runs after each top-level group, with False as the flag. The call after the
                ' loop passes True so that anything still in sqlStr is written.
                CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, sqlInsertToCurrentOrder, False, readRows, sqlStr)
            End If

        Next

        CheckAndInsertDataIntoCurrentOrder(dbUtil, objCnn, sqlInsertToCurrentOrder, True, readRows, sqlStr)

        If saleMode = SyncValue.SaleMode_Type.Deposit Then
            ' Deposit lines carry no per-type discounts, so those columns are 0.
            ' EachProductOtherDiscount is worked out as TotalPrice minus SalePrice; for example,
            ' 100 - 90 gives 10.
            strCommand = "Select co.OrderDetailID, dod.ProductID as ProductID, co.ProductName, dod.Amount as ProductAmount, dod.Price as ProductPrice, " & _
            " dod.TotalRetailPrice as ProductRetailPrice, dod.TotalPrice as ProductTotalPrice, 0 as ProductMinimumPrice, " & _
            " dod.SalePrice as SalePrice, 0 as MemberDiscount, 0 as StaffDiscount, 0 as CouponDiscount, " & _
            " 0 as OtherPercentDiscount, 0 as PricePromotionDiscount, 0 as VoucherDiscount, " & _
            " dod.TotalPrice - dod.SalePrice as EachProductOtherDiscount, co.OrderStatusID, dod.VATType, co.IsFlexible, co.SaleMode, " & _
            " s.PositionPrefix, s.PrefixTextPrinting, 0 as IsFlexProduct, 0 as IsBuffetProduct, co.SubmitOrderDateTime, " & _
            "co.OrderLinkID, co.ParentOrderID, " & _
            " co.OrderDetailID as GroupFromOrderID" & _
            " From DepositOrderDetail dod, CurrentOrder" & posComID & " co, SaleMode s" & _
            " Where dod.TransactionID = " & transID & " AND dod.ComputerID = " & transComID & " AND " & _
            " co.OrderDetailID = dod.DepositOrderID AND co.SaleMode = s.SaleModeID" & _
            " Order by co.OrderingNo "
        Else
            ' These two receipt forms add columns from Export_Sale_OrderDetail. strExportSaleCondition joins it on
            ' the alias of the branch below: odpc for the temp table, odd otherwise.
            Select Case printReceiptForm
                Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC, _
                     ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount

                    ' SalePriceIncludeAll adds ServiceCharge to SalePrice; for example, 100 + 10
                    ' gives 110. The before-discount value also adds DiscountPrice; with
                    ' DiscountPrice 5 it gives 115.
                    If printReceiptForm = ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC Then
                        strSpecial = ", (sod.SalePrice + sod.ServiceCharge) as SalePriceIncludeAll, " & _
                                     " (sod.SalePrice + sod.ServiceCharge + sod.DiscountPrice) as SalePriceBeforeDiscountIncludeAll "

                    Else
                        ' These columns are unqualified, so the database takes them from whichever
                        ' joined table has columns of those names.
                        strSpecial = ", TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT, SalePriceSCDExemptVAT "
                    End If

                    ' This table is added to the FROM list and matched by strExportSaleCondition,
                    ' so only lines that have an Export_Sale_OrderDetail row come back.
                    strSpecialForSelect = ", Export_Sale_OrderDetail sod "

                    If getDataFromTempTable Then
                        strExportSaleCondition = " AND sod.TransactionID = odpc.TransactionID ANd sod.ComputerID = odpc.ComputerID AND sod.OrderDetailID = odpc.OrderID "
                    Else
                        strExportSaleCondition = " AND sod.TransactionID = odd.TransactionID ANd sod.ComputerID = odd.ComputerID AND sod.OrderDetailID = odd.OrderDetailID "
                    End If

                Case Else
                    strSpecial = ""
                    strSpecialForSelect = ""
                    strExportSaleCondition = ""
            End Select

            ' When calFromMainPrice is set, ProductTotalPrice is filled from FoodRetailPrice
            ' instead of FoodTotalPrice.
            If (getDataFromTempTable) Then
                If (Not calFromMainPrice) Then
                    totalPriceColumn = " odpc.FoodTotalPrice "
                Else
                    totalPriceColumn = " odpc.FoodRetailPrice "
                End If

                ' The joins are inner joins, so a scratch row with no matching
                ' OrderDetailPriceCalculateTemp row, or no matching SaleMode row, is dropped.
                ' Sorting by co.OrderingNo brings back the order built in the loop.
                strCommand = "Select co.OrderDetailID, odpc.FoodID as ProductID, co.ProductName, odpc.FoodAmount as ProductAmount, odpc.FoodPrice as ProductPrice, " & _
                            " odpc.FoodRetailPrice as ProductRetailPrice, " & totalPriceColumn & " as ProductTotalPrice, odpc.FoodMinimumPrice as ProductMinimumPrice, " & _
                            " odpc.CalculatePrice as SalePrice, odpc.MemberDiscount, odpc.StaffDiscount, odpc.CouponDiscount, " & _
                            " odpc.OtherPercentDiscount, odpc.PricePromotionDiscount, odpc.VoucherDiscount, " & _
                            " odpc.EachProductOtherDiscount, co.OrderStatusID, odpc.VATType, co.ProductSetType, " & _
                            " co.IsFlexible, co.SaleMode, s.PositionPrefix, s.PrefixTextPrinting, " & _
                            " 0 as IsFlexProduct, 0 as IsBuffetProduct, co.SubmitOrderDateTime, co.OrderLinkID, co.ParentOrderID, " & _
                            " co.OrderDetailID as GroupFromOrderID " & strSpecial & _
                            " From OrderDetailPriceCalculateTemp odpc, CurrentOrder" & posComID & " co, SaleMode s " & strSpecialForSelect & _
                            "Where odpc.TransactionID = " & transID & " AND odpc.ComputerID = " & transComID & " AND " & _
                            " co.OrderDetailID = odpc.OrderID AND co.SaleMode = s.SaleModeID " & strExportSaleCondition & _
                            "Order by co.OrderingNo "
            Else
                ' Unit price and minimum price are multiplied by the amount here; for example,
                ' Price 25 with Amount 3 gives ProductPrice 75. The other amounts are already
                ' totals in OrderDiscountDetail.
                strCommand = "Select co.OrderDetailID, od.ProductID, co.ProductName, od.Amount as ProductAmount, (od.Price * od.Amount) as ProductPrice, " & _
                            " odd.TotalRetailPrice as ProductRetailPrice, odd.TotalPrice as ProductTotalPrice, (od.MinimumPrice * od.Amount) as ProductMinimumPrice, " & _
                            " odd.SalePrice as SalePrice, odd.MemberDiscount, odd.StaffDiscount, odd.CouponDiscount, " & _
                            " odd.OtherPercentDiscount, odd.PricePromotionDiscount, odd.VoucherDiscount, " & _
                            " odd.EachProductOtherDiscount, od.OrderStatusID, od.VATType, co.ProductSetType, " & _
                            " co.IsFlexible, co.SaleMode, s.PositionPrefix, s.PrefixTextPrinting, " & _
                            " 0 as IsFlexProduct, 0 as IsBuffetProduct, od.SubmitOrderDateTime, co.OrderLinkID, co.ParentOrderID, " & _
                            " co.OrderDetailID as GroupFromOrderID " & strSpecial & _
                            " From OrderDiscountDetail odd, OrderDetail od, CurrentOrder" & posComID & " co, SaleMode s " & strSpecialForSelect & _
                            "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                            " od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND od.OrderDetailID = odd.OrderDetailID AND " & _
                            " od.OrderDetailID = co.OrderDetailID AND co.SaleMode = s.SaleModeID " & strExportSaleCondition & _
                            "Order by co.OrderingNo "
            End If
        End If


        ' This query reads the scratch table, so it must run before the unlock and the drop below.
        dtProduct = dbUtil.List(strCommand, objCnn)

        ' UNLOCK TABLES releases every lock this connection took above, and it comes before the
        ' scratch table is dropped.
        If useLockTable Then
            lockStr = "UnLock Tables;"
            dbUtil.sqlExecute(lockStr, objCnn)
        End If

        sqlCurrentOrderTable = "Drop Table If Exists CurrentOrder" & posComID & ";"
        dbUtil.sqlExecute(sqlCurrentOrderTable, objCnn)

        ' dtLink was filled by the linking helper earlier in this function and is used again here
        ' to set prices on set items. The query selects IsFlexProduct as 0, so only that helper
        ' can mark a row with 1.
        If isPriceAtProductSetParent Then
            SetProductInProductSetPriceInDataTable(dbUtil, objCnn, printReceiptForm, dtLink, dtProduct)

            If printFlexProductInBill = 0 Then
                'Not show flex product
                For i = 0 To dtProduct.Rows.Count - 1
                    ' In Visual Basic, the upper bound of a For loop is worked out once, at the
                    ' start. After rows are removed, this check stops the loop at the new count,
                    ' and i - 1 makes the loop look again at the row that moved into position i.
                    ' For example, with 4 rows where row 1 is flex: row 1 is removed and i goes
                    ' back to 0, so the next pass checks the old row 2. The loop then exits when i
                    ' reaches 3.
                    If i = dtProduct.Rows.Count Then
                        Exit For
                    End If
                    If dtProduct.Rows(i).Item("IsFlexProduct") = 1 Then
                        dtProduct.Rows.RemoveAt(i)
                        i = i - 1
                    End If
                Next
            Else
                'Show Flex product
                For i = 0 To dtProduct.Rows.Count - 1
                    ' Shown flex rows get the same " -" indent that set items get in the scratch
                    ' table.
                    If dtProduct.Rows(i).Item("IsFlexProduct") = 1 Then
                        dtProduct.Rows(i).Item("ProductName") = " -" & dtProduct.Rows(i).Item("ProductName")
                    End If
                Next
            End If
        End If

        ' The sale mode prefix is applied last, so it is added to names that may already carry a "
        ' -" indent.
        SetProductNameBySaleMode(dtProduct, "ProductName", "PrefixTextPrinting")


        Return dtProduct
    End Function


    ''' <summary>
    ''' dtPayType is ByRef and receives every column of the matching PayType rows, so the caller can
    ''' read more fields without running the query again. The result is an empty string when no row
    ''' matches or when DisplayName is NULL.
    ''' </summary>
    Public Shared Function GetPaymentDisplayName(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal payTypeID As Integer, _
                                                 ByRef dtPayType As DataTable) As String
        Dim strCommand As String

        strCommand = "Select * From PayType Where TypeID = " & payTypeID
        dtPayType = dbUtil.List(strCommand, objCnn)

        If dtPayType.Rows.Count = 0 Then
            Return ""
        End If
        If Not IsDBNull(dtPayType.Rows(0).Item("DisplayName")) Then
            Return dtPayType.Rows(0).Item("DisplayName")
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns False when the pay type has no row. Otherwise the IsDisplayNameByOriginalPayType
    ''' value of the first row is used as the answer.
    ''' </summary>
    Public Shared Function IsDisplayNameFromOriginalPayment(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                 ByVal payTypeID As Integer) As Boolean
        Dim strCommand As String
        Dim dt As DataTable

        strCommand = "Select IsDisplayNameByOriginalPayType From PayType Where TypeID = " & payTypeID
        dt = dbUtil.List(strCommand, objCnn)

        If dt.Rows.Count = 0 Then
            Return False
        End If
        If dt.Rows(0).Item("IsDisplayNameByOriginalPayType") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' isFrontTable chooses the front voucher table over the posted one. Only rows with TypeID 5
    ''' are summed.
    ''' </summary>
    Public Shared Function GetVoucherSummary(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                             ByVal transID As Integer, ByVal comID As Integer, ByVal isFrontTable As Boolean) As DataTable
        Dim strCommand As String
        Dim tableName As String

        If isFrontTable Then
            tableName = " PayByVoucherFront "
        Else
            tableName = " PayByVoucher "
        End If
        ' With no GROUP BY, this returns exactly one row. Under standard SQL, both sums are NULL
        ' when no rows match, so callers should check for DBNull.
        strCommand = "Select Sum(OriginalAmount) as VoucherAmount, Sum(UsedAmount) as UsedAmount From " & tableName & _
                    " Where TransactionID = " & transID & " AND ComputerID = " & comID & " AND TypeID = 5 "


        Return dbUtil.List(strCommand, objCnn)
    End Function

    ''' <summary>
    ''' Returns every PriceGroupID whose SubPriceGroupID equals subPromoID. The table has no rows
    ''' when nothing matches and can have several when more than one level matches.
    ''' </summary>
    Public Shared Function GetMainPriceGroupIDFromSubPromotion(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                               ByVal subPromoID As Integer) As DataTable
        Dim strCommand As String

        strCommand = "Select PriceGroupID From PromotionLevels Where SubPriceGroupID = " & subPromoID

        Return dbUtil.List(strCommand, objCnn)
    End Function

    ''' <summary>
    ''' dtPayByVoucherField describes the columns of the pay table, and it decides whether the
    ''' authorize-staff columns come from Staffs or are filled in as constants. The inner join to
    ''' VoucherDetail drops any payment whose voucher type has no VoucherDetail row. Rows come back
    ''' sorted by TypeID.
    ''' </summary>
    Public Shared Function GetPayByVoucherDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal dtPayByVoucherField As DataTable, _
                                                 ByVal transID As Integer, ByVal comID As Integer, ByVal isFrontTable As Boolean) As DataTable
        Dim strCommand As String
        Dim tableName As String
        If isFrontTable Then
            tableName = " PayByVoucherFront"
        Else
            tableName = " PayByVoucher"
        End If
        If HasFieldInDataTable(dtPayByVoucherField, "AuthorizeStaffID") Then
            ' The left outer join keeps payments that have no authorizing staff. Their staff code
            ' and names come back as NULL, and a value of 0 never matches a staff row.
            strCommand = "Select v.VoucherTypeName, v.VoucherHeader, v.ReuseCoupon as IsReuse, v.RequireReferenceNo, pv.*, '' as DisplayNo, " & _
                " s.StaffCode as AuthorizeStaffCode, s.StaffFirstName as AuthorizeStaffFirstName, s.StaffLastName as AuthorizeStaffLastName " & _
                "From " & tableName & " pv INNER JOIN VoucherDetail v ON pv.VoucherTypeID = v.VoucherTypeID " & _
                " LEFT OUTER JOIN Staffs s ON pv.AuthorizeStaffID = s.StaffID AND pv.AuthorizeStaffID <> 0 " & _
                "Where pv.TransactionID = " & transID & " AND pv.ComputerID = " & comID & " Order By TypeID "
        Else
            ' When the pay table has no AuthorizeStaffID column, constant zero and empty-string
            ' columns stand in, so callers see the same authorize column names in both cases.
            strCommand = "Select v.VoucherTypeName, v.VoucherHeader, v.ReuseCoupon as IsReuse, v.RequireReferenceNo, pv.*, '' as DisplayNo, " & _
                        " 0 as AuthorizeStaffID, '' as AuthorizeStaffCode, '' as AuthorizeStaffFirstName, '' as AuthorizeStaffLastName, " & _
                        " '' as AuthorizeReason " & _
                        "From " & tableName & " pv, VoucherDetail v Where pv.TransactionID = " & transID & " AND pv.ComputerID = " & comID & " AND " & _
                        " pv.VoucherTypeID = v.VoucherTypeID  Order By TypeID "
        End If


        Return dbUtil.List(strCommand, objCnn)
    End Function

End Class
