' Loads and updates the data a POS receipt printout needs for one transaction, plus related
' member-package and queue data, straight from MySQL. Every method is Shared and keeps no state:
' it builds a SQL string, runs it through the supplied CDBUtil on the caller's connection, and
' returns a DataTable or a scalar. A Boolean flag on most methods chooses between the tables
' suffixed Front and their counterparts without the suffix. The package and material methods stage
' intermediate results in work tables named with posComID appended. They drop those tables before
' creating them and again after the final read, so two calls with the same posComID must not run
' at the same time.
Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports pRoMiSeUtil
Imports POSMySQL.POSControl
Imports POSDBSQLFront

Partial Class PrintReceiptMySQL
    ''' <summary>
    ''' Returns the summed sale price of the transaction's lines with VATType 0, leaving out lines
    ''' whose OrderStatusID is 3 or 4; returns 0 when nothing matches.
    ''' </summary>
    Public Shared Function GetSalePriceForNoVAT(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean) As Decimal
        Dim sqlCmd As String
        If isFrontTable Then
            ' Front path: prices come from OrderDetailPriceCalculateTemp, matched to the order
            ' line through its OrderID column rather than an OrderDetailID column.
            sqlCmd = "Select Sum(opt.CalculatePrice) as SalePrice From " & _
                        "OrderDetailFront od, OrderDetailPriceCalculateTemp opt Where " & _
                        "od.ComputerID = opt.ComputerID AND od.TransactionID = opt.TransactionID AND " & _
                        "od.OrderDetailID = opt.OrderID AND " & _
                        "od.VATType = 0 AND  od.OrderStatusID NOT IN (" & 3 & ", " & _
                        4 & ") AND  od.TransactionID = " & transID & " AND od.ComputerID = " & transComID
        Else
            ' Non-front path: the same filters, but the price comes from
            ' OrderDiscountDetail.SalePrice, joined on OrderDetailID.
            sqlCmd = "Select Sum(odd.SalePrice) as SalePrice From " & _
                      "OrderDetail od, OrderDiscountDetail odd Where " & _
                      "od.ComputerID = odd.ComputerID AND od.TransactionID = odd.TransactionID AND " & _
                      "od.OrderDetailID = odd.OrderDetailID AND " & _
                      "od.VATType = 0 AND  od.OrderStatusID NOT IN (" & 3 & ", " & _
                      4 & ") AND  od.TransactionID = " & transID & " AND od.ComputerID = " & transComID
        End If
        Dim dt As DataTable
        dt = dbUtil.List(sqlCmd, objCnn)
        ' SUM over zero matching rows still yields one row holding NULL, so the IsDBNull check
        ' below is the usual way an empty result reaches 0.
        If dt.Rows.Count = 0 Then Return 0
        If IsDBNull(dt.Rows(0).Item("SalePrice")) Then
            Return 0
        Else
            Return CDec(dt.Rows(0).Item("SalePrice"))
        End If
    End Function

    ''' <summary>
    ''' Lists every payment row of the transaction with its PayType columns, ordered by PayDetailID
    ''' so payments keep their entry order. The CreditCardType join is outer, so non-card payments
    ''' still appear, with a NULL CreditcardTypeName.
    ''' </summary>
    Public Shared Function TransactionPayment(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                              ByVal transComID As Integer) As DataTable
        Dim sqlCmd As String = "Select pd.*, pt.*, cc.CreditCardType as CreditcardTypeName From PayDetail pd JOIN PayType pt ON pd.PayTypeID = pt.TypeID " & _
                               " LEFT OUTER JOIN CreditCardType cc ON cc.CCTypeID = pd.CreditCardType " & _
                               "Where pd.TransactionID = " & transID & " AND pd.ComputerID = " & transComID & _
                               "  Order by pd.PayDetailID "
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Counts distinct (OrderBookNo, OrderNumber) pairs for the transaction; for example, rows
    ''' (1,A), (1,A), (2,B) give 2.
    ''' </summary>
    Public Shared Function GetNoOfBookRecordForPrintReceipt(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                            ByVal transID As Integer, ByVal comID As Integer, _
                                                            ByVal groupOfOrderID As String, ByVal isFrontTable As Boolean) As Integer
        Dim tbName As String
        If isFrontTable Then
            tbName = " OrderBookRecordFront "
        Else
            tbName = " OrderBookRecord "
        End If
        Dim sqlCmd As String = "Select Distinct OrderBookNo, OrderNumber From " & tbName & "Where TransactionID = " & transID _
            & " AND ComputerID = " & comID & " "
        ' groupOfOrderID is a ready-made comma-separated ID list such as "4, 9" that is pasted
        ' into IN (...); an empty string means the whole transaction is counted.
        If groupOfOrderID <> "" Then
            sqlCmd = sqlCmd & " AND OrderDetailID IN (" & groupOfOrderID & ") "
        End If
        Dim dt As DataTable = dbUtil.List(sqlCmd, objCnn)
        Return dt.Rows.Count
    End Function

    ''' <summary>
    ''' Overload that applies the increment to every line of the transaction by passing an empty
    ''' order-ID group.
    ''' </summary>
    Public Shared Function UpdateNoOfPrintBill(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                               ByVal transID As Integer, ByVal transComID As Integer, _
                                               ByVal noPrintBill As Integer) As Integer
        Return UpdateNoOfPrintBill(dbUtil, objCnn, transID, transComID, "", noPrintBill)
    End Function

    ''' <summary>
    ''' Adds noPrintBill to the NoPrintBill counter of the matching lines and returns whatever
    ''' dbUtil.sqlExecute returns. It always writes OrderDetailFront; it has no flag for the other
    ''' table.
    ''' </summary>
    Public Shared Function UpdateNoOfPrintBill(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                               ByVal transID As Integer, ByVal transComID As Integer, _
                                               ByVal groupOfOrderID As String, ByVal noPrintBill As Integer) As Integer
        Dim sqlCmd As String
        Dim strCon As String
        ' As in GetNoOfBookRecordForPrintReceipt, a non-empty groupOfOrderID narrows the update to
        ' those OrderDetailID values; otherwise strCon adds no condition.
        If groupOfOrderID <> "" Then
            strCon = " AND OrderDetailID IN (" & groupOfOrderID & ") "
        Else
            strCon = " "
        End If
        sqlCmd = " Update OrderDetailFront " & _
                " Set NoPrintBill = NoPrintBill + " & noPrintBill & _
                " Where TransactionID = " & transID & " AND ComputerID = " & transComID & strCon
        Return dbUtil.sqlExecute(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Returns the member's packages that have not expired by saleDate and still have at least one
    ''' PackageHistory row with PackageStatus 0. Each row carries UseAmount (the count of status-1
    ''' history rows) and LeftAmount (the count of status-0 rows).
    ''' </summary>
    Public Shared Function GetMemberPurchaseSpaPackage(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                       ByVal memberID As Integer, ByVal shopID As Integer, _
                                                       ByVal saleDate As DateTime, ByVal posComID As Integer) As DataTable
        ' The drop runs first so rows left behind by an earlier call for the same posComID cannot
        ' leak into this result.
        Dim sqlCmd As String = "Drop Table If Exists SelectPackage" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Create Table If Not Exists SelectPackage" & posComID & _
                  " (PackageID int Not Null, ProductLevelID int Not Null, ExpireDate datetime, " & _
                  "PackageNumber varChar(50),  " & _
                  " ProductName varChar(50), ProductID int Not Null ); "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        Dim strProductGroup As String
        strProductGroup = POSDBSQLFront.POSProductSQL.GetProductGroupFromProductLevelLinkGroup(dbUtil, objCnn, shopID)
        ' When the shop has no linked product groups, packages are limited by the group's
        ' ProductLevelID equal to shopID; otherwise by the returned group ID list.
        If strProductGroup = "" Then
            strProductGroup = " AND pg.ProductLevelID = " & shopID
        Else
            strProductGroup = " AND pg.ProductGroupID IN (" & strProductGroup & ") "
        End If

        ' Keeps only packages not deleted, with products not deleted, for this member, that either
        ' have no ExpireDate or expire on or after saleDate.
        sqlCmd = "Insert INTO SelectPackage" & posComID & _
            " Select pkd.PackageID, pkd.ProductLevelID, pkd.ExpireDate, pkd.PackageNumber, p.ProductName, p.ProductID From " & _
                "PackageDetail pkd, Products p, ProductDept pd, ProductGroup pg Where " & _
                "pkd.ProductCode = p.ProductCode AND p.ProductDeptID = pd.ProductDeptID AND  " & _
                " pd.ProductGroupID = pg.ProductGroupID AND p.Deleted = 0 AND pkd.Deleted = 0 AND  " & _
                " pkd.MemberID = " & memberID & _
                " AND ((pkd.ExpireDate IS NULL) OR (pkd.ExpireDate >= " & pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(saleDate) & "))" & _
                strProductGroup
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Drop Table If Exists MemberUsePackage" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Create Table If Not Exists MemberUsePackage" & posComID & _
                  " (PackageID int Not Null, UseAmount int Not Null); "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' The history join matches both PackageID and ProductLevelID, but the grouping is by
        ' PackageID alone. For example, a package with two status-1 history rows gets UseAmount 2.
        sqlCmd = "Insert INTO MemberUsePackage" & posComID & _
                " Select ph.PackageID, Count(ph.PackageID) From SelectPackage" & posComID & " sp, PackageHistory ph " & _
                "Where sp.PackageID = ph.PackageID AND sp.ProductLevelID = ph.ProductLevelID AND  PackageStatus = 1 " & _
                "Group by ph.PackageID "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Drop Table If Exists MemberLeftPackage" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Create Table If Not Exists MemberLeftPackage" & posComID & _
                  " (PackageID int Not Null, LeftAmount int Not Null); "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' Same counting as above with PackageStatus 0; for example, three such rows give
        ' LeftAmount 3.
        sqlCmd = "Insert INTO MemberLeftPackage" & posComID & _
                " Select ph.PackageID, Count(ph.PackageID) From SelectPackage" & posComID & " sp, PackageHistory ph " & _
                "Where sp.PackageID = ph.PackageID AND sp.ProductLevelID = ph.ProductLevelID AND  PackageStatus = 0 " & _
                "Group by ph.PackageID "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' The joins are outer, but the WHERE on ml.LeftAmount drops any package with no status-0
        ' history. UseAmount comes back NULL when a package has no status-1 rows. In ascending
        ' MySQL order, packages with a NULL ExpireDate sort first.
        sqlCmd = "Select sp.PackageID, sp.ProductLevelID, sp.ProductID, sp.ExpireDate, sp.PackageNumber, ProductName, " & _
                  "  mu.UseAmount, ml.LeftAmount From SelectPackage" & posComID & " sp Left Outer Join MemberUsePackage" & posComID & " mu " & _
                  " ON sp.PackageID = mu.PackageID Left Outer Join MemberLeftPackage" & posComID & " ml " & _
                  " ON sp.PackageID = ml.PackageID Where ml.LeftAmount > 0 Order by sp.ExpireDate "
        ' The result is read into dt before the work tables are dropped below, so the returned
        ' table does not depend on them.
        Dim dt As DataTable = dbUtil.List(sqlCmd, objCnn)

        sqlCmd = "Drop Table If Exists SelectPackage" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Drop Table If Exists MemberUsePackage" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Drop Table If Exists MemberLeftPackage" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        Return dt
    End Function

    ''' <summary>
    ''' Breaks the transaction's order lines (OrderStatusID 1 or 5) down into material quantities,
    ''' taken from the component groups valid on saleDate for each line's sale mode. It then looks
    ''' up names and unit conversions for those materials.
    ''' </summary>
    Public Shared Function GetMaterialComponentDetailForPrintReceipt(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                                     ByVal transID As Integer, ByVal transComID As Integer, _
                                                                     ByVal saleDate As DateTime, ByVal isTempTable As Boolean, _
                                                                     ByVal posComID As Integer) As DataTable
        Dim tbname As String
        If isTempTable Then
            tbname = " OrderDetailFront "
        Else
            tbname = " OrderDetail "
        End If
        Dim strSaleDate, strOrderStatus, sqlCmd As String
        strSaleDate = pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(saleDate)
        strOrderStatus = 1 & ", " & 5
        sqlCmd = "Drop Table If Exists MaterialSaleModeDetailTemp" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        ' Work table holding one row per order line to expand. It later also receives the
        ' component rows of set products, marked with ProductSet -1.
        sqlCmd = "Create Table If Not Exists MaterialSaleModeDetailTemp" & posComID & " (OrderDetailID int NOT NULL, " & _
                  "ProductID int NOT NULL, Amount decimal(18,4) NOT NULL, SaleMode int NOT NULL, " & _
                  "ProductSet int NOT NULL); "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' The ProductSet column is filled from od.ProductSetType, while the filter tests
        ' od.ProductSet against the listed codes.
        sqlCmd = "INSERT INTO MaterialSaleModeDetailTemp" & posComID & "(OrderDetailID, " & _
                 "ProductID, Amount, SaleMode, ProductSet) Select OrderDetailID, ProductID, Amount, SaleMode, ProductSetType From " & _
                  tbname & " od Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & _
                  " AND  od.OrderStatusID IN (" & strOrderStatus & ") AND od.ProductSet IN (0,3,-4,-6, 1, -2) "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        sqlCmd = "Select * From MaterialSaleModeDetailTemp" & posComID & " Where SaleMode <> " & 1
        Dim dt As DataTable = dbUtil.List(sqlCmd, objCnn)

        ' Lines whose SaleMode is not 1 and that have no component group valid on saleDate for
        ' that sale mode are switched to SaleMode 1. The later joins then use the SaleMode 1
        ' recipe for them.
        If dt.Rows.Count > 0 Then
            sqlCmd = "Select od.OrderDetailID From MaterialSaleModeDetailTemp" & posComID & " od LEFT OUTER JOIN PComponentGroup pg " & _
                     " ON od.ProductID = pg.ProductID AND od.SaleMode = pg.SaleMode AND pg.StartDate <= " & strSaleDate & " AND " & _
                     " (pg.EndDate Is NULL OR pg.EndDate >=" & strSaleDate & ") LEFT OUTER JOIN ProductComponent pc " & _
                     " ON pc.ProductID = pg.ProductID AND pc.SaleMode = pg.SaleMode AND pc.PGroupID = pg.PGroupID Where pg.PGroupID IS NULL AND od.SaleMode <> " & _
                     1
            dt = dbUtil.List(sqlCmd, objCnn)
            Dim i As Integer
            Dim orderNumberToChange As String = ""
            ' Builds "id, id, " and trims the trailing ", " with Mid. For example, "12, 15, "
            ' becomes "12, 15". The non-empty check keeps an empty IN () list out of the update.
            For i = 0 To dt.Rows.Count - 1
                orderNumberToChange = orderNumberToChange & dt.Rows(i).Item("OrderDetailID") & ", "
            Next
            If orderNumberToChange <> "" Then
                ' The update is keyed by OrderDetailID, so every work row sharing that ID gets
                ' SaleMode 1.
                sqlCmd = "Update MaterialSaleModeDetailTemp" & posComID & " Set SaleMode = " & _
                1 & " Where OrderDetailID IN (" & Microsoft.VisualBasic.Mid(orderNumberToChange, 1, Len(orderNumberToChange) - 2) & ") "
                dbUtil.sqlExecute(sqlCmd, objCnn)
            End If
        End If

        ' Expands set products (ProductSet 1 or -2) one level. Each component becomes a new row
        ' whose ProductID is the component's MaterialID, with amount MaterialAmount times the line
        ' Amount. For example, 3 per set on a line of 2 gives 6. These rows are tagged ProductSet
        ' -1 and keep the parent's OrderDetailID.
        sqlCmd = "INSERT INTO MaterialSaleModeDetailTemp" & posComID & "(OrderDetailID, " & _
                  "ProductID, Amount, SaleMode, ProductSet) Select od.OrderDetailID, pc.MaterialID, " & _
                  "Sum(pc.MaterialAmount * od.Amount), od.SaleMode, -1 From MaterialSaleModeDetailTemp" & posComID & " od, " & _
                  "PComponentGroup pg, ProductComponent pc Where od.ProductID = pg.ProductID AND " & _
                  "od.SaleMode = pg.SaleMode AND  pg.StartDate <= " & strSaleDate & " AND " & _
                  "(pg.EndDate Is NULL OR pg.EndDate >=" & strSaleDate & ") AND " & _
                  " pg.PGroupID = pc.PGroupID AND pg.ProductID = pc.ProductID AND pg.SaleMode = pc.SaleMode AND " & _
                  "od.ProductSet IN (1,-2) Group by od.OrderDetailID, pc.MaterialID, od.SaleMode "
        dbUtil.sqlExecute(sqlCmd, objCnn)

        ' Repeats the sale-mode fallback for the new component rows (ProductSet -1), since a
        ' component may have no recipe in the parent's sale mode.
        sqlCmd = "Select * From MaterialSaleModeDetailTemp" & posComID & " Where SaleMode <> " & 1 & _
                 " AND ProductSet = -1 "
        dt = dbUtil.List(sqlCmd, objCnn)
        If dt.Rows.Count > 0 Then
            sqlCmd = "Select od.OrderDetailID From MaterialSaleModeDetailTemp" & posComID & " od LEFT OUTER JOIN PComponentGroup pg " & _
                     " ON od.ProductID = pg.ProductID AND od.SaleMode = pg.SaleMode AND pg.StartDate <= " & strSaleDate & " AND " & _
                     " (pg.EndDate Is NULL OR pg.EndDate >=" & strSaleDate & ") LEFT OUTER JOIN ProductComponent pc " & _
                     " ON pc.ProductID = pg.ProductID AND pc.SaleMode = pg.SaleMode AND pc.PGroupID = pg.PGroupID Where pg.PGroupID IS NULL AND od.ProductSet = -1 AND " & _
                     "od.SaleMode <>  " & 1
            dt = dbUtil.List(sqlCmd, objCnn)
            Dim i As Integer
            Dim orderNumberToChange As String = ""
            For i = 0 To dt.Rows.Count - 1
                orderNumberToChange = orderNumberToChange & dt.Rows(i).Item("OrderDetailID") & ", "
            Next
            If orderNumberToChange <> "" Then
                sqlCmd = "Update MaterialSaleModeDetailTemp" & posComID & " Set SaleMode = " & _
                1 & " Where OrderDetailID IN (" & Microsoft.VisualBasic.Mid(orderNumberToChange, 1, Len(orderNumberToChange) - 2) & ") "
                dbUtil.sqlExecute(sqlCmd, objCnn)
            End If
        End If

        sqlCmd = "Drop Table If Exists MaterialComponentDetailTemp" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        sqlCmd = "Create Table If Not Exists MaterialComponentDetailTemp" & posComID & " (OrderDetailID int NOT NULL, " & _
                  "MaterialID int NOT NULL, MaterialAmount decimal(18,4)); "
        dbUtil.sqlExecute(sqlCmd, objCnn)
        ' Turns every non-set work row, including the -1 component rows, into materials. For each
        ' OrderDetailID and MaterialID it sums MaterialAmount times Amount; for example, 0.5 per
        ' unit on an amount of 2 gives 1.0.
        sqlCmd = "INSERT INTO MaterialComponentDetailTemp" & posComID & "(OrderDetailID, " & _
                 "MaterialID, MaterialAmount) Select od.OrderDetailID, pc.MaterialID, " & _
                 "Sum(pc.MaterialAmount * od.Amount) From MaterialSaleModeDetailTemp" & posComID & " od, " & _
                 "PComponentGroup pg, ProductComponent pc Where od.ProductID = pg.ProductID AND " & _
                 "od.SaleMode = pg.SaleMode AND  pg.StartDate <= " & strSaleDate & " AND " & _
                 "(pg.EndDate Is NULL OR pg.EndDate >=" & strSaleDate & ") AND " & _
                 " pg.PGroupID = pc.PGroupID AND pg.SaleMode = pc.SaleMode AND pg.ProductID = pc.ProductID AND od.ProductSet NOT IN (1,-2) Group by od.OrderDetailID, pc.MaterialID "
        dbUtil.sqlExecute(sqlCmd, objCnn)
        ' Adds, as separate negative rows, the components recorded in OrderUnSelectComponent for
        ' the same lines. These rows are not netted against the positive rows here, so the final
        ' list can show both.
        sqlCmd = "INSERT INTO MaterialComponentDetailTemp" & posComID & "(OrderDetailID, " & _
                  "MaterialID, MaterialAmount) Select od.OrderDetailID, ou.MaterialID, " & _
                  "- Sum(ou.MaterialAmount) From " & tbname & " od, OrderUnSelectComponent ou Where " & _
                  "od.OrderDetailID = ou.OrderDetailID AND od.TransactionID = ou.TransactionID AND " & _
                  " od.ComputerID = ou.ComputerID AND od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.OrderStatusID IN (" & strOrderStatus & ") Group by od.OrderDetailID, ou.MaterialID "
        dbUtil.sqlExecute(sqlCmd, objCnn)


        sqlCmd = "Drop Table If Exists MaterialComponentSummaryTemp" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        sqlCmd = "Create Table If Not Exists MaterialComponentSummaryTemp" & posComID & " (OrderDetailID int NOT NULL, " & _
                  "MaterialID int NOT NULL, MaterialAmount decimal(18,4)); "
        dbUtil.sqlExecute(sqlCmd, objCnn)
        sqlCmd = "INSERT INTO MaterialComponentSummaryTemp" & posComID & "(OrderDetailID, " & _
                 " MaterialID, MaterialAmount) Select OrderDetailID, MaterialID, - Sum(MaterialAmount) From MaterialComponentSummaryTemp" & posComID & _
                 " Group by OrderDetailID, MaterialID "
        dbUtil.sqlExecute(sqlCmd, objCnn)
        ' Inner joins mean a material that is deleted, or that lacks a UnitSmall, UnitRatio or
        ' UnitLarge entry, is left out. A material with several unit ratios that are not deleted
        ' appears once per ratio, ordered by UnitSmallRatio descending. Rows whose amount is
        ' exactly 0 are skipped.
        sqlCmd = "Select mc.OrderDetailID, mc.MaterialID, m.MaterialName, m.MaterialCode, mc.MaterialAmount, " & _
                    " us.UnitSmallName, ul.UnitLargeID, ul.UnitLargeName, ur.UnitLargeRatio, ur.UnitSmallRatio " & _
                    "From MaterialComponentDetailTemp" & posComID & " mc, Materials m, UnitSmall us, UnitLarge ul, UnitRatio ur " & _
                    "Where mc.MaterialID = m.MaterialID AND m.Deleted = 0 AND m.UnitSmallID = us.UnitSmallID AND " & _
                    " us.UnitSmallID = ur.UnitSmallID AND ur.UnitLargeID = ul.UnitLargeID AND ur.Deleted = 0 AND " & _
                    " mc.MaterialAmount <> 0 Order by mc.OrderDetailID, m.MaterialName, " & _
                    "ur.UnitSmallRatio DESC "
        Dim dtComponent As DataTable = dbUtil.List(sqlCmd, objCnn)

        ' The work tables are dropped only after dtComponent has been filled.
        sqlCmd = "Drop Table If Exists MaterialSaleModeDetailTemp" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        sqlCmd = "Drop Table If Exists MaterialComponentDetailTemp" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        sqlCmd = "Drop Table If Exists MaterialComponentSummaryTemp" & posComID & ";"
        dbUtil.sqlExecute(sqlCmd, objCnn)
        Return dtComponent
    End Function

    ''' <summary>
    ''' Returns the queue entry with its shop code and name and its queue group display code. The
    ''' ProductLevel join is inner, so an entry whose ShopID has no ProductLevel row returns no
    ''' rows. The group join is outer, so QueueGroupDisplayCode is NULL when the entry has no group.
    ''' </summary>
    Public Shared Function GetQueueCustomerDetail(ByVal dbUtil As CDBUtil, _
                                                  ByVal objCnn As MySqlConnection, ByVal queueID As Integer, _
                                                  ByVal shopID As Integer, ByVal fromFrontTable As Boolean) As DataTable
        Dim sqlCmd As String
        Dim tbName As String
        If fromFrontTable Then
            tbName = "QueueCustomerFront"
        Else
            tbName = "QueueCustomer"
        End If
        sqlCmd = "Select q.*, pl.ProductLevelCode, pl.ProductLevelName, qg.QueueGroupDisplayCode From " & _
                    tbName & " q JOIN ProductLevel pl ON q.ShopID = pl.ProductLevelID " & _
                    " LEFT OUTER JOIN QueueCustomerGroup qg ON q.QueueGroupID = qg.QueueGroupID Where " & _
                    "q.QueueID = " & queueID & " AND q.ShopID = " & shopID
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

    ''' <summary>
    ''' Returns the SaleMode's ReceiptHeaderText, or an empty string when the query throws, no row
    ''' matches, or the value is NULL.
    ''' </summary>
    Public Shared Function GetSaleModePrintReceiptText(ByVal dbUtil As CDBUtil, _
                                                  ByVal objCnn As MySqlConnection, ByVal saleMode As Integer) As String
        Dim sqlCmd As String
        sqlCmd = "Select ReceiptHeaderText From SaleMode Where SaleModeID = " & saleMode

        Dim dt As DataTable
        Try
            dt = dbUtil.List(sqlCmd, objCnn)
        Catch ex As Exception
            dt = New DataTable
        End Try
        If dt.Rows.Count = 0 Then Return ""
        If Not IsDBNull(dt.Rows(0).Item("ReceiptHeaderText")) Then
            Return CStr(dt.Rows(0).Item("ReceiptHeaderText"))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Counts other entries with QueueStatusID 1 for the same shop and queue date that were
    ''' inserted at or before beforeInsertDate. The entry itself is excluded by QueueID, so three
    ''' such earlier entries give 3.
    ''' </summary>
    Public Shared Function GetWaitingQueue(ByVal dbUtil As CDBUtil, _
                                                  ByVal objCnn As MySqlConnection, ByVal queueID As Integer, _
                                                  ByVal shopID As Integer, ByVal queueDate As String, _
                                                  ByVal beforeInsertDate As String, ByVal fromFrontTable As Boolean) As Integer
        Dim sqlCmd As String
        Dim tbName As String
        If fromFrontTable Then
            tbName = "QueueCustomerFront"
        Else
            tbName = "QueueCustomer"
        End If
        ' queueDate and beforeInsertDate are pasted into the SQL as they are, so callers must pass
        ' them already written as MySQL literals, quotes included.
        sqlCmd = "Select Count(*) as NoQueue From " & tbName & " q Where QueueDate = " & queueDate & _
                 " AND ShopID = " & shopID & " AND InsertDateTime <= " & beforeInsertDate & " AND " & _
                 " QueueID <> " & queueID & " AND QueueStatusID = " & 1
        Dim dt As DataTable
        dt = dbUtil.List(sqlCmd, objCnn)
        If dt.Rows.Count = 0 Then Return 0
        Return CInt(dt.Rows(0).Item("NoQueue"))
    End Function

    ''' <summary>
    ''' Returns the transaction's ReferenceNo and TableID with the table's name. The TableNo join is
    ''' outer, so TableName is NULL when the transaction has no matching table.
    ''' </summary>
    Public Shared Function GetTransferReferenceDetail(ByVal dbUtil As CDBUtil, _
                                                 ByVal objCnn As MySqlConnection, ByVal transID As Integer, _
                                                 ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
        Dim sqlCmd As String
        Dim tbName As String
        If fromFrontTable Then
            tbName = "OrderTransactionFront"
        Else
            tbName = "OrderTransaction"
        End If
        sqlCmd = "Select ot.ReferenceNo, ot.TableID, t.TableName From " & _
                tbName & " ot LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID Where ot.TransactionID = " & transID & _
                " AND ot.ComputerID = " & transComID
        Return dbUtil.List(sqlCmd, objCnn)
    End Function

End Class
