' Builds the rows of a printed receipt for one transaction by staging order lines in MySQL work
' tables and summing them. The function copies each order line with its discount columns into
' OrderDetailAndDiscount{posComID}. It lets SetAndLinkProductInProductSetAndCommentInDataTable,
' and optionally SetProductInProductSetPriceInDataTable, work out links and prices in memory, then
' writes those values back. One GenerateBillDetailGrouping helper, chosen by billOrdering, runs
' before sales and returns are summed into ProductPaymentAndDiscount{posComID}, and a sorted join
' of that table with CurrentOrder{posComID} becomes the returned DataTable. Work tables carry
' posComID in their names, so calls with different posComID values touch separate tables, and
' every step must run in this order on the same connection.
Imports MySql.Data.MySqlClient
Imports POSTypeClass
Imports System.Math
Imports POSMySQL.POSControl

Imports POSDBSQLFront
Imports POSDBSQLFront.DBSQLFront
Imports POSPaymentFunction.PaymentFunction_Data

Imports POSOPOSPrintUtil
Imports POSOPOSPrintUtil.OPOSPOSPrintUtil

Partial Class PrintReceiptMySQL

    ''' <summary>
    ''' Returns one DataTable of printable receipt lines. groupOfOrderID narrows the transaction to
    ''' a comma list of order detail IDs, saleMode Deposit switches the source to deposit lines,
    ''' getDataFromTempTable picks the front-end price tables over the stored discount tables, and
    ''' printReceiptForm adds the extra price columns of two receipt forms. billOrdering chooses
    ''' between per-line and per-department output, and useLockTable wraps the final grouping and
    ''' select in table locks.
    ''' </summary>
    Private Shared Function ProductPaymentAndDiscountDetailGroupingProduct(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String, ByVal posComID As Integer, ByVal billOrdering As Integer, ByVal printFlexProductInBill As Integer, ByVal getDataFromTempTable As Boolean, ByVal calFromMainPrice As Boolean, ByVal useLockTable As Boolean, ByVal columnNameForProductName As String, ByVal isPriceAtProductSetParent As Boolean, ByVal isPrintEachDiscountInBill As Integer, ByVal saleMode As Integer, ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType) As DataTable
        Dim j As Integer
        ' These string variables are reused with different meanings as the method goes on.
        ' sqlGetOtherResult, for example, holds column DDL, then an insert column list, then an
        ' Update SET fragment, and finally a join condition. Check which stage sets a variable
        ' before relying on its content.
        Dim submitOrderDateTimeColumn, AddSubmitOrderDateTimeCol, sqlGetOtherResult, groupByOtherResult, groupFromOrderIDColumn, AddOtherColumnFromOrderDetail, joinExportSaleOrderDetail, exportSaleOrderDetailCondition, orderDetailIDCondition, totalPriceColumn As String
        Dim sql, orderDetailIDsToDelete As String
        Dim dt, otherResultDT As DataTable
        Dim groupFromOrderIDMaxLength As Integer
        Dim hasReturnOrder As Boolean
        Dim selectType, selectType_Group As Object
        Dim writeBackRow, isGroupBySubmitDateTime As Boolean

        ' Select all order in OrderDetailAndDiscount table and select all product promotion with positive price
        ' Calculate total discount from orderID for all discount

        If groupOfOrderID <> "" Then
            ' Each comma-separated entry is trimmed and kept only if it parses as an integer, so
            ' "12, 15,x" becomes "12, 15" in the IN list.
            Dim safeOrderIDs As New List(Of String)
            For Each orderIDText As String In groupOfOrderID.Split(","c)
                Dim orderID As Integer
                If Integer.TryParse(Trim(orderIDText), orderID) Then
                    safeOrderIDs.Add(orderID.ToString())
                End If
            Next
            ' The condition is appended to every half of every staging insert below, so all
            ' sources are limited to the same order detail IDs.
            orderDetailIDCondition = " AND od.OrderDetailID IN (" & String.Join(", ", safeOrderIDs) & ") "
        Else
            ' With no group given, the condition is a single space, and all lines of the
            ' transaction on transComID are staged.
            orderDetailIDCondition = " "
        End If

        '------------------------------------------------------------------------------------
        ' Select all product

        Dim productSetTypeList As String = "-13, -6, -4, -2, -1, 0, 1, 3, 4, 6, 7, 8, 9, 10, 11, 12"
        ' Wrapped in parentheses for use in an IN clause. Only rows whose ProductSetType is in
        ' this list reach ProductPaymentAndDiscount, in both the sale and the return part of the
        ' grouping insert.
        productSetTypeList = "(" & productSetTypeList & ")"

        ' The table is dropped first because the Create below uses If Not Exists. A table left
        ' from a call with another printReceiptForm would otherwise keep its old extra columns,
        ' and the inserts naming the new ones would fail.
        Dim sqlOrderDetailAndDiscount As String = "Drop Table If Exists OrderDetailAndDiscount" & posComID & ";"
        dbUtil.sqlExecute(sqlOrderDetailAndDiscount, objCnn)

        ' Only the two special receipt forms add columns. Each has DEFAULT 0, so the deposit
        ' insert, which does not name them, leaves them at 0.
        Select Case printReceiptForm
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                sqlGetOtherResult = ", SalePriceIncludeAll decimal(18,4) NOT NULL DEFAULT '0', SalePriceBeforeDiscountIncludeAll decimal(18,4) NOT NULL DEFAULT '0' "
            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                sqlGetOtherResult = ", TotalRetailPriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT '0', DiscountPriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT '0', SalePriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT '0', IsSCDDiscount tinyint NOT NULL DEFAULT '0' "
            Case Else
                sqlGetOtherResult = " "
        End Select

        ' OrderLinkID and ParentOrderID are always inserted as 0 here. Only the write-back loops
        ' further down give them real values, taken from the in-memory tables.
        sqlOrderDetailAndDiscount = "Create Table If Not Exists OrderDetailAndDiscount" & posComID & _
                                  " (ProductID int NOT NULL,  ProductName varchar(100) NULL, OrderDetailID int NOT NULL, ProductAmount decimal(18,4), ProductPrice decimal(18,4), " & _
                                  " ProductRetailPrice decimal(18,4), ProductTotalPrice decimal(18,4), ProductMinimumPrice decimal(18,4), " & _
                                  " SalePrice decimal(18,4), MemberDiscount decimal(18,4), StaffDiscount decimal(18,4), " & _
                                  " CouponDiscount decimal(18,4), OtherPercentDiscount decimal(18,4), PricePromotionDiscount decimal(18,4), VoucherDiscount decimal(18,4), " & _
                                  " EachProductOtherDiscount decimal(18,4), OrderStatusID int NOT NULL, VATType int NOT NULL, " & _
                                  " ProductSetType int NOT NULL, SaleMode tinyint, ProductDeptID int, SubmitOrderDateTime datetime, " & _
                                  " OrderLinkID int NOT NULL, ParentOrderID int NOT NULL" & sqlGetOtherResult & "); "

        dbUtil.sqlExecute(sqlOrderDetailAndDiscount, objCnn)

        ' Deposit lines come from DepositOrderDetail. DepositOrderID is stored as OrderDetailID,
        ' every named discount is 0, and the whole difference goes to EachProductOtherDiscount:
        ' TotalPrice 100 and SalePrice 90 give 10. The first half joins Products for named
        ' products, and the second takes ProductID 0 lines with OtherProductName and department 0.
        If saleMode = SyncValue.SaleMode_Type.Deposit Then
            sql = "Insert INTO OrderDetailAndDiscount" & posComID & "(ProductID, ProductName, OrderDetailID, ProductAmount, ProductPrice, " & _
                    " ProductRetailPrice, ProductTotalPrice, ProductMinimumPrice, SalePrice, MemberDiscount, StaffDiscount, CouponDiscount, " & _
                    " OtherPercentDiscount, PricePromotionDiscount, VoucherDiscount, EachProductOtherDiscount, OrderStatusID, " & _
                    " VATType, ProductSetType, SaleMode, ProductDeptID, SubmitOrderDateTime, OrderLinkID, ParentOrderID) " & _
                    "Select od.ProductID, p." & columnNameForProductName & ", od.DepositOrderID, od.Amount, (od.Price * od.Amount), " & _
                    " od.TotalRetailPrice, od.TotalPrice, 0, od.SalePrice, 0, 0, 0, 0, 0, 0, od.TotalPrice - od.SalePrice, od.OrderStatusID, " & _
                    " od.VATType, od.ProductSetType, " & saleMode & ", p.ProductDeptID, od.SubmitOrderDateTime, 0, 0 " & _
                    "From DepositOrderDetail od, Products p " & _
                    "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                    " od.ProductID <> 0 AND od.ProductID = p.ProductID " & orderDetailIDCondition & _
                    " UNION " & _
                    "Select od.ProductID, od.OtherProductName, od.DepositOrderID, od.Amount, (od.Price * od.Amount), " & _
                    " od.TotalRetailPrice, od.TotalPrice, 0, od.SalePrice, 0, 0, 0, 0, 0, 0, od.TotalPrice - od.SalePrice, " & _
                    " od.OrderStatusID, od.VATType, od.ProductSetType, " & saleMode & ", 0, od.SubmitOrderDateTime, 0, 0 " & _
                    "From DepositOrderDetail od " & _
                    "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                    " od.ProductID = 0 " & orderDetailIDCondition
        Else
            ' Select all discount data. these data may be duplicate but total of each column of discount must equal to original
            ' Column in order table
            Select Case printReceiptForm
                ' Both special forms read their extra values from Export_Sale_OrderDetail. Because
                ' it is joined with a comma (inner join), an order line with no matching
                ' Export_Sale_OrderDetail row is left out of the staging table entirely, not just
                ' given zero extras.
                Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC, ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                    Select Case printReceiptForm
                        ' The inner Select Case only picks the column names and expressions. The
                        ' join and its keys are shared by both forms below.
                        Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                            sqlGetOtherResult = ",SalePriceIncludeAll, SalePriceBeforeDiscountIncludeAll "
                            ' SalePriceIncludeAll adds service charge to the sale price, and the
                            ' before-discount value also adds the discount back. SalePrice 90,
                            ' ServiceCharge 9 and DiscountPrice 10 give 99 and 109.
                            AddOtherColumnFromOrderDetail = ", (sod.SalePrice + sod.ServiceCharge) as SalePriceIncludeAll, " & _
                                " (sod.SalePrice + sod.ServiceCharge + sod.DiscountPrice) as SalePriceBeforeDiscountIncludeAll "
                        Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                            sqlGetOtherResult = ",TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT, SalePriceSCDExemptVAT, IsSCDDiscount "
                            ' IsSCDDiscount is 1 whenever DiscountPriceSCDExemptVAT is nonzero. It
                            ' later becomes a grouping key, so discounted and undiscounted lines
                            ' of one product stay apart.
                            AddOtherColumnFromOrderDetail = ", sod.TotalRetailPriceSCDExemptVAT, sod.DiscountPriceSCDExemptVAT, sod.SalePriceSCDExemptVAT, " & _
                                " IF (sod.DiscountPriceSCDExemptVAT <> 0, 1, 0) as IsSCDDiscount "
                    End Select
                    ' The join keys depend on the source. The temp path links through
                    ' odpc.OrderID, and the stored path links through odd.OrderDetailID, matching
                    ' the alias each insert below uses.
                    joinExportSaleOrderDetail = ", Export_Sale_OrderDetail sod "
                    If getDataFromTempTable = True Then
                        exportSaleOrderDetailCondition = " AND sod.TransactionID = odpc.TransactionID ANd sod.ComputerID = odpc.ComputerID" & _
                            " AND sod.OrderDetailID = odpc.OrderID "
                    Else
                        exportSaleOrderDetailCondition = " AND sod.TransactionID = odd.TransactionID ANd sod.ComputerID = odd.ComputerID" & _
                            " AND sod.OrderDetailID = odd.OrderDetailID "
                    End If
                ' Empty strings make the later concatenations add nothing, so the standard inserts
                ' keep only the base columns.
                Case Else
                    sqlGetOtherResult = ""
                    AddOtherColumnFromOrderDetail = ""
                    joinExportSaleOrderDetail = ""
                    exportSaleOrderDetailCondition = ""
            End Select
            ' The temp path reads OrderDetailFront joined to OrderDetailPriceCalculateTemp on
            ' OrderID, taking CalculatePrice as SalePrice. calFromMainPrice decides whether
            ' ProductTotalPrice comes from FoodRetailPrice or FoodTotalPrice. ProductPrice is
            ' always Price * Amount in every path: Price 25 and Amount 3 give 75.
            If getDataFromTempTable = True Then
                If calFromMainPrice = False Then
                    totalPriceColumn = " FoodTotalPrice "
                Else
                    totalPriceColumn = " FoodRetailPrice "
                End If
                ' The first half of the union needs a Products row for the ProductID, and the
                ' second covers ProductID 0 lines named by OtherFoodName. A line with a nonzero
                ' ProductID missing from Products appears in neither half.
                sql = "Insert INTO OrderDetailAndDiscount" & posComID & "(ProductID, ProductName, OrderDetailID, ProductAmount, ProductPrice, " & _
                        " ProductRetailPrice, ProductTotalPrice, ProductMinimumPrice, SalePrice, MemberDiscount, StaffDiscount, CouponDiscount, " & _
                        " OtherPercentDiscount, PricePromotionDiscount, VoucherDiscount, EachProductOtherDiscount, OrderStatusID, " & _
                        " VATType, ProductSetType, SaleMode, ProductDeptID, SubmitOrderDateTime, OrderLinkID, ParentOrderID" & sqlGetOtherResult & ") " & _
                        "Select od.ProductID, p." & columnNameForProductName & ", od.OrderDetailID, od.Amount, (od.Price * od.Amount), " & _
                        " odpc.FoodRetailPrice, " & totalPriceColumn & ", odpc.FoodMinimumPrice, odpc.CalculatePrice, odpc.MemberDiscount, " & _
                        " odpc.StaffDiscount, odpc.CouponDiscount, " & _
                        " odpc.OtherPercentDiscount, odpc.PricePromotionDiscount, odpc.VoucherDiscount, " & _
                        " odpc.EachProductOtherDiscount, od.OrderStatusID, odpc.VATType, od.ProductSetType, od.SaleMode, p.ProductDeptID, " & _
                        " od.SubmitOrderDateTime, 0, 0 " & AddOtherColumnFromOrderDetail & _
                        "From OrderDetailPriceCalculateTemp odpc, OrderDetailFront od, Products p " & joinExportSaleOrderDetail & _
                        "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                        " od.TransactionID = odpc.TransactionID AND od.ComputerID = odpc.ComputerID AND " & _
                        " od.OrderDetailID = odpc.OrderID AND " & _
                        " od.ProductID <> 0 AND od.ProductID = p.ProductID " & orderDetailIDCondition & exportSaleOrderDetailCondition & _
                        " UNION " & _
                        "Select od.ProductID, od.OtherFoodName, od.OrderDetailID, od.Amount, (od.Price * od.Amount), " & _
                        " odpc.FoodRetailPrice, " & totalPriceColumn & ", odpc.FoodMinimumPrice, odpc.CalculatePrice, " & _
                        " odpc.MemberDiscount, odpc.StaffDiscount, odpc.CouponDiscount, " & _
                        " odpc.OtherPercentDiscount, odpc.PricePromotionDiscount, odpc.VoucherDiscount, " & _
                        " odpc.EachProductOtherDiscount, od.OrderStatusID, odpc.VATType, od.ProductSetType, od.SaleMode, 0, od.SubmitOrderDateTime, " & _
                        " 0, 0 " & AddOtherColumnFromOrderDetail & _
                        "From OrderDetailPriceCalculateTemp odpc, OrderDetailFront od " & joinExportSaleOrderDetail & _
                        "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                        " od.TransactionID = odpc.TransactionID AND od.ComputerID = odpc.ComputerID AND " & _
                        " od.OrderDetailID = odpc.OrderID AND " & _
                        " od.ProductID = 0 " & orderDetailIDCondition & exportSaleOrderDetailCondition
            Else
                ' Insert product
                sql = "Insert INTO OrderDetailAndDiscount" & posComID & "(ProductID, ProductName, OrderDetailID, ProductAmount, ProductPrice, " & _
                        " ProductRetailPrice, ProductTotalPrice, ProductMinimumPrice, SalePrice, MemberDiscount, StaffDiscount, CouponDiscount, " & _
                        " OtherPercentDiscount, PricePromotionDiscount, VoucherDiscount, EachProductOtherDiscount, OrderStatusID, " & _
                        " VATType, ProductSetType, SaleMode, ProductDeptID, SubmitOrderDateTime, OrderLinkID, ParentOrderID" & sqlGetOtherResult & ") " & _
                        "Select od.ProductID, p." & columnNameForProductName & ", od.OrderDetailID, od.Amount, (od.Price * od.Amount), " & _
                        " odd.TotalRetailPrice, odd.TotalPrice, (od.MinimumPrice * od.Amount), " & _
                        " odd.SalePrice, odd.MemberDiscount, odd.StaffDiscount, odd.CouponDiscount, odd.OtherPercentDiscount, odd.PricePromotionDiscount, " & _
                        " odd.VoucherDiscount, odd.EachProductOtherDiscount, od.OrderStatusID, od.VATType, od.ProductSetType, od.SaleMode, p.ProductDeptID, " & _
                        " od.SubmitOrderDateTime, 0, 0 " & AddOtherColumnFromOrderDetail & _
                        "From OrderDiscountDetail odd, OrderDetail od, Products p " & joinExportSaleOrderDetail & _
                        "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                        " od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND " & _
                        " od.OrderDetailID = odd.OrderDetailID AND " & _
                        " od.ProductID <> 0 AND od.ProductID = p.ProductID " & orderDetailIDCondition & exportSaleOrderDetailCondition & _
                        " UNION " & _
                        "Select od.ProductID, od.OtherFoodName, od.OrderDetailID, od.Amount, (od.Price * od.Amount), " & _
                        " odd.TotalRetailPrice, odd.TotalPrice, (od.MinimumPrice * od.Amount), " & _
                        " odd.SalePrice, odd.MemberDiscount, odd.StaffDiscount, odd.CouponDiscount, odd.OtherPercentDiscount, odd.PricePromotionDiscount, " & _
                        " odd.VoucherDiscount, odd.EachProductOtherDiscount, od.OrderStatusID, od.VATType, od.ProductSetType, od.SaleMode, 0, " & _
                        " od.SubmitOrderDateTime, 0, 0 " & AddOtherColumnFromOrderDetail & _
                        "From OrderDiscountDetail odd, OrderDetail od " & joinExportSaleOrderDetail & _
                        "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                        " od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND " & _
                        " od.OrderDetailID = odd.OrderDetailID AND " & _
                        " od.ProductID = 0 " & orderDetailIDCondition & exportSaleOrderDetailCondition
            End If
        End If

        ' Runs whichever staging insert was built. In the stored path the discounts come from
        ' OrderDiscountDetail, and ProductMinimumPrice is MinimumPrice * Amount from OrderDetail,
        ' where the temp path uses FoodMinimumPrice directly.
        dbUtil.sqlExecute(sql, objCnn)

        sql = "Select od.* From OrderDetailAndDiscount" & posComID & " od "
        ' The staged rows are loaded into memory so the helpers can fill in link IDs and prices.
        ' The loops below then push those values back by OrderDetailID.
        otherResultDT = dbUtil.List(sql, objCnn)

        dt = New DataTable
        Dim dtCommentLink As DataTable = New DataTable
        ' dt and dtCommentLink start empty, and the helper receives otherResultDT as well. Any row
        ' whose OrderLinkID and ParentOrderID are both still 0 after it returns is not written
        ' back below, except by ProductSetType in the price branch.
        SetAndLinkProductInProductSetAndCommentInDataTable(dbUtil, objCnn, transID, transComID, printFlexProductInBill, getDataFromTempTable, saleMode, dt, dtCommentLink, otherResultDT)
        ' Select and update price for parent of product set and none has parent
        If isPriceAtProductSetParent = True Then
            ' Runs on the same tables, so the prices it leaves in otherResultDT are the ones the
            ' loop copies into the work table.
            SetProductInProductSetPriceInDataTable(dbUtil, objCnn, printReceiptForm, dt, otherResultDT)
            orderDetailIDsToDelete = ""
            ' A row is written back when its ProductSetType is 1, 6 or 7, or when it has a link.
            ' Among linked rows, when printFlexProductInBill is 0, types -6 and -1 are queued for
            ' deletion instead, even though the first test may have marked them. An unlinked -1
            ' row is left as inserted.
            For j = 0 To otherResultDT.Rows.Count - 1 Step 1
                writeBackRow = False
                selectType = otherResultDT.Rows(j).Item("ProductSetType")
                If selectType = 6 OrElse selectType = 7 OrElse selectType = 1 Then
                    writeBackRow = True
                End If
                ' Either link column being nonzero counts as linked. For example, OrderLinkID 0
                ' with ParentOrderID 12 is linked.
                If otherResultDT.Rows(j).Item("OrderLinkID") <> 0 Or otherResultDT.Rows(j).Item("ParentOrderID") <> 0 Then
                    If printFlexProductInBill = 0 Then
                        selectType_Group = otherResultDT.Rows(j).Item("ProductSetType")
                        If selectType_Group = -6 OrElse selectType_Group = -1 Then
                            ' IDs collect with a trailing separator, for example "12, 15, ", which
                            ' is trimmed after the loop.
                            orderDetailIDsToDelete = orderDetailIDsToDelete & otherResultDT.Rows(j).Item("OrderDetailID") & ", "
                            writeBackRow = False
                        Else
                            writeBackRow = True
                        End If
                    Else ' print Falexible Product In Bill.
                        writeBackRow = True
                    End If
                End If
                If writeBackRow = True Then
                    ' The extra columns are written back along with the prices. In the Philippines
                    ' form IsSCDDiscount is not part of the update, so it keeps the value set by
                    ' the staging insert.
                    Select Case printReceiptForm
                        Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                            sqlGetOtherResult = ",SalePriceIncludeAll = " & otherResultDT.Rows(j).Item("SalePriceIncludeAll") & _
                                ", SalePriceBeforeDiscountIncludeAll = " & otherResultDT.Rows(j).Item("SalePriceBeforeDiscountIncludeAll") & " "
                        Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                            sqlGetOtherResult = ",TotalRetailPriceSCDExemptVAT = " & otherResultDT.Rows(j).Item("TotalRetailPriceSCDExemptVAT") & _
                                ", DiscountPriceSCDExemptVAT = " & otherResultDT.Rows(j).Item("DiscountPriceSCDExemptVAT") & _
                                ", SalePriceSCDExemptVAT = " & otherResultDT.Rows(j).Item("SalePriceSCDExemptVAT") & " "
                        Case Else
                            sqlGetOtherResult = ""
                    End Select
                    ' Every value is concatenated straight into the statement, and the row is
                    ' matched only by OrderDetailID. A duplicated OrderDetailID in the work table
                    ' would receive the same values on both rows.
                    sql = "Update OrderDetailAndDiscount" & posComID & " Set ProductPrice = " & otherResultDT.Rows(j).Item("ProductPrice") & _
                            ", ProductRetailPrice = " & otherResultDT.Rows(j).Item("ProductRetailPrice") & _
                            ", ProductTotalPrice = " & otherResultDT.Rows(j).Item("ProductTotalPrice") & _
                            ", ProductMinimumPrice = " & otherResultDT.Rows(j).Item("ProductMinimumPrice") & _
                            ", SalePrice = " & otherResultDT.Rows(j).Item("SalePrice") & _
                            ", MemberDiscount = " & otherResultDT.Rows(j).Item("MemberDiscount") & _
                            ", StaffDiscount = " & otherResultDT.Rows(j).Item("StaffDiscount") & _
                            ", CouponDiscount = " & otherResultDT.Rows(j).Item("CouponDiscount") & _
                            ", OtherPercentDiscount = " & otherResultDT.Rows(j).Item("OtherPercentDiscount") & _
                            ", PricePromotionDiscount = " & otherResultDT.Rows(j).Item("PricePromotionDiscount") & _
                            ", VoucherDiscount = " & otherResultDT.Rows(j).Item("VoucherDiscount") & _
                            ", EachProductOtherDiscount = " & otherResultDT.Rows(j).Item("EachProductOtherDiscount") & _
                            ", OrderLinkID = " & otherResultDT.Rows(j).Item("OrderLinkID") & _
                            ", ParentOrderID = " & otherResultDT.Rows(j).Item("ParentOrderID") & sqlGetOtherResult & " " & _
                            "Where OrderDetailID = " & otherResultDT.Rows(j).Item("OrderDetailID")
                    ' One statement per qualifying row, so the cost grows with the number of
                    ' staged lines.
                    dbUtil.sqlExecute(sql, objCnn)
                End If
            Next j

            If orderDetailIDsToDelete <> "" Then
                ' Removes the final ", ", turning "12, 15, " into "12, 15" for the IN list.
                orderDetailIDsToDelete = Mid(orderDetailIDsToDelete, 1, Len(orderDetailIDsToDelete) - 2)
                sql = "Delete From OrderDetailAndDiscount" & posComID & " Where OrderDetailID IN (" & orderDetailIDsToDelete & ") "
                dbUtil.sqlExecute(sql, objCnn)
            End If
        Else
            ' Without parent pricing, only the link IDs go back to the table, and prices stay as
            ' the staging insert wrote them.
            orderDetailIDsToDelete = ""
            For j = 0 To otherResultDT.Rows.Count - 1 Step 1
                writeBackRow = False
                ' A row needs an update only if the helper gave it a link. Unlinked rows already
                ' hold 0 in both columns from the insert.
                If otherResultDT.Rows(j).Item("OrderLinkID") <> 0 Or otherResultDT.Rows(j).Item("ParentOrderID") <> 0 Then
                    writeBackRow = True
                Else
                    writeBackRow = False
                End If
                If writeBackRow = True Then
                    sql = "Update OrderDetailAndDiscount" & posComID & " Set OrderLinkID =  " & otherResultDT.Rows(j).Item("OrderLinkID") & _
                        ", ParentOrderID = " & otherResultDT.Rows(j).Item("ParentOrderID") & " " & _
                        "Where OrderDetailID = " & otherResultDT.Rows(j).Item("OrderDetailID")
                    dbUtil.sqlExecute(sql, objCnn)
                End If
            Next j
        End If
        '--------------------------Check order Qty is less than 0 or not------------------------------------------
        sql = "Select OrderDetailID From OrderDetailAndDiscount" & posComID & " Where ProductAmount < 0 "
        ' Returned items are stored with a negative ProductAmount. hasReturnOrder turns on the
        ' returns part of the insert below and is passed to the grouping helpers.
        otherResultDT = dbUtil.List(sql, objCnn)
        ' Any staged line with a negative amount turns hasReturnOrder on.
        If otherResultDT.Rows.Count > 0 Then
            hasReturnOrder = True
        Else
            hasReturnOrder = False
        End If

        '-------------------------------------------------------------------------------------------------
        isGroupBySubmitDateTime = False
        ' billOrdering 2 and 4 use the product-group helper, and 3, 5 and 6 use the order-detail
        ' helper, with 6 passing True to group by submission time. For any other value no helper
        ' runs.
        Select Case billOrdering
            Case 2, 4
                GenerateBillDetailGroupingOrderingByProductGroup(dbUtil, objCnn, transID, transComID, groupOfOrderID, posComID, printFlexProductInBill, getDataFromTempTable, hasReturnOrder, useLockTable, columnNameForProductName, printReceiptForm)
            Case 3, 5
                GenerateBillDetailGroupingOrderingByOrderDetailID(dbUtil, objCnn, transID, transComID, groupOfOrderID, posComID, printFlexProductInBill, getDataFromTempTable, hasReturnOrder, useLockTable, columnNameForProductName, False, printReceiptForm)
            Case 6
                isGroupBySubmitDateTime = True
                GenerateBillDetailGroupingOrderingByOrderDetailID(dbUtil, objCnn, transID, transComID, groupOfOrderID, posComID, printFlexProductInBill, getDataFromTempTable, hasReturnOrder, useLockTable, columnNameForProductName, True, printReceiptForm)
        End Select



        ' Dropped and recreated because the GroupFromOrderID width and the extra columns can
        ' differ from the previous call.
        sql = "Drop Table If Exists ProductPaymentAndDiscount" & posComID & ";"
        dbUtil.sqlExecute(sql, objCnn)

        ' GroupFromOrderID holds one ID when each discount is not printed, so 100 characters is
        ' enough. Otherwise it holds a Group_Concat list, widened to 1000 when more than 100 lines
        ' are staged and 300 otherwise: 150 staged rows give 1000.
        If isPrintEachDiscountInBill = 0 Then
            groupFromOrderIDMaxLength = 100
        Else
            sql = "Select Count(*) as NoRecord From OrderDetailAndDiscount" & posComID
            otherResultDT = dbUtil.List(sql, objCnn)
            If otherResultDT.Rows.Count = 0 Then
                groupFromOrderIDMaxLength = 100
            Else
                If otherResultDT.Rows(0).Item("NoRecord") > 100 Then
                    groupFromOrderIDMaxLength = 1000
                Else
                    groupFromOrderIDMaxLength = 300
                End If
            End If
        End If

        Select Case printReceiptForm
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                sqlGetOtherResult = ", SalePriceIncludeAll decimal(18,4) NOT NULL DEFAULT '0', SalePriceBeforeDiscountIncludeAll decimal(18,4) NOT NULL DEFAULT '0' "
            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                sqlGetOtherResult = ", TotalRetailPriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT '0', DiscountPriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT '0', " & _
                    " SalePriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT '0', IsSCDDiscount tinyint NOT NULL DEFAULT '0' "
            Case Else
                sqlGetOtherResult = ""
        End Select

        ' Compared with the staging table, this one adds IsReturnProduct, the SaleMode prefix
        ' columns and GroupFromOrderID. It holds one row per group, not per order line.
        sql = "Create Table If Not Exists ProductPaymentAndDiscount" & posComID & " (ProductID int NOT NULL,  " & _
                " ProductName varchar(100) NULL, OrderDetailID int NOT NULL, ProductAmount decimal(18,4), ProductPrice decimal(18,4),  " & _
                " ProductRetailPrice decimal(18,4), ProductTotalPrice decimal(18,4), ProductMinimumPrice decimal(18,4),  " & _
                " SalePrice decimal(18,4), MemberDiscount decimal(18,4), StaffDiscount decimal(18,4),  " & _
                " CouponDiscount decimal(18,4),  OtherPercentDiscount decimal(18,4), PricePromotionDiscount decimal(18,4), VoucherDiscount decimal(18,4),  " & _
                " EachProductOtherDiscount decimal(18,4), OrderStatusID int NOT NULL, VATType int NOT NULL,  " & _
                " ProductSetType int NOT NULL, IsReturnProduct tinyint NOT NULL, SaleMode tinyint, PositionPrefix tinyint,  " & _
                " PrefixTextPrinting varchar(30), SubmitOrderDateTime datetime, OrderLinkID int NOT NULL,  " & _
                " ParentOrderID int NOT NULL, GroupFromOrderID varchar(" & groupFromOrderIDMaxLength & ") NULL" & sqlGetOtherResult & " ); "
        dbUtil.sqlExecute(sql, objCnn)

        '---------------------------Lock table ---------------------------------------------

        If useLockTable = True Then
            If getDataFromTempTable = False Then
                ' While MySQL table locks are held, this session may use only the tables
                ' listed, and a table used under an alias must be locked under that same
                ' alias. That is why ProductPaymentAndDiscount and CurrentOrder are listed
                ' twice: bare for the Insert and Update targets, and as pad and co for the
                ' selects. Any table or alias added to the statements run before UnLock must be
                ' added here, in both branches.
                sql = "Lock Table OrderDiscountDetail odd WRITE, OrderDetailANDDiscount" & posComID & " od WRITE, " & _
                    " ProductPaymentAndDiscount" & posComID & " WRITE, " & _
                    " ProductPaymentAndDiscount" & posComID & " pad WRITE, CurrentOrder" & posComID & " WRITE, CurrentOrder" & posComID & " co WRITE, " & _
                    " Products p WRITE, ProductDept pd WRITE, SaleMode s WRITE "
            Else
                sql = "Lock Table OrderDetailPriceCalculateTemp odpc WRITE, OrderDetailANDDiscount" & posComID & " od WRITE, " & _
                    " ProductPaymentAndDiscount" & posComID & " WRITE, " & _
                    " ProductPaymentAndDiscount" & posComID & " pad WRITE, CurrentOrder" & posComID & " WRITE, CurrentOrder" & posComID & " co WRITE, " & _
                    " Products p WRITE, ProductDept pd WRITE, SaleMode s WRITE "
            End If
            ' Flexible printing also locks the product-set link table under alias ol, taking the
            ' spa link table for stored data and the front table for temp data.
            If printFlexProductInBill = 1 Then
                If getDataFromTempTable = False Then
                    sql = sql & ", OrderSpaProductSetLinkDetail ol WRITE "
                Else
                    sql = sql & ", OrderProductSetLinkDetailFront ol WRITE "
                End If
            End If
            sql = sql & "; "
            ' Locks stay held until UnLock Tables after the final select, so the grouping insert,
            ' the submit-time updates and the final join all run under them.
            dbUtil.sqlExecute(sql, objCnn)
        End If
        '----------------------------------------------------------------------------------

        If isGroupBySubmitDateTime = True Then
            AddSubmitOrderDateTimeCol = ", od.SubmitOrderDateTime "
            submitOrderDateTimeColumn = ", od.SubmitOrderDateTime "
        Else
            AddSubmitOrderDateTimeCol = " "
            submitOrderDateTimeColumn = ", Min(od.SubmitOrderDateTime) "
        End If

        ' With each discount printed, every group records all its source IDs in ascending order,
        ' for example "12,15,20", and not just the smallest.
        If isPrintEachDiscountInBill = 0 Then
            groupFromOrderIDColumn = ", Min(od.OrderDetailID) "
        Else
            groupFromOrderIDColumn = ",Group_Concat(od.OrderDetailID ORDER BY od.OrderDetailID) "
        End If
        ' Only the Philippines form adds IsSCDDiscount to the Group by, which keeps discounted and
        ' undiscounted lines of one product in separate rows.
        Select Case printReceiptForm
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                sqlGetOtherResult = ",SalePriceIncludeAll, SalePriceBeforeDiscountIncludeAll "
                AddOtherColumnFromOrderDetail = ", Sum(od.SalePriceIncludeAll), " & _
                    " Sum(od.SalePriceBeforeDiscountIncludeAll) "
                groupByOtherResult = " "
            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                sqlGetOtherResult = ",TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT, SalePriceSCDExemptVAT, IsSCDDiscount "
                AddOtherColumnFromOrderDetail = ", Sum(od.TotalRetailPriceSCDExemptVAT), Sum(od.DiscountPriceSCDExemptVAT), " & _
                    " Sum(od.SalePriceSCDExemptVAT), IsSCDDiscount "
                groupByOtherResult = ", IsSCDDiscount "
            Case Else
                sqlGetOtherResult = ""
                AddOtherColumnFromOrderDetail = ""
                groupByOtherResult = " "
        End Select
        ' Select all data add to table
        sql = "Insert INTO ProductPaymentAndDiscount" & posComID & "(ProductID, ProductName, OrderDetailID, ProductAmount, ProductPrice, " & _
                        " ProductRetailPrice, ProductTotalPrice, ProductMinimumPrice, SalePrice, MemberDiscount, StaffDiscount, CouponDiscount, " & _
                        " OtherPercentDiscount, PricePromotionDiscount, VoucherDiscount, EachProductOtherDiscount, OrderStatusID, VATType, " & _
                        " ProductSetType, IsReturnProduct, SaleMode, PositionPrefix, PrefixTextPrinting, SubmitOrderDateTime, OrderLinkID, " & _
                        " ParentOrderID, GroupFromOrderID" & sqlGetOtherResult & ") " & _
                        "Select od.ProductID, ProductName, Min(od.OrderDetailID), Sum(ProductAmount), Sum(ProductPrice), " & _
                        " Sum(ProductRetailPrice)," & _
                        "Sum(ProductTotalPrice), Sum(ProductMinimumPrice), " & _
                        " Sum(SalePrice), Sum(MemberDiscount), Sum(StaffDiscount), Sum(CouponDiscount), " & _
                        " Sum(OtherPercentDiscount), Sum(PricePromotionDiscount), Sum(VoucherDiscount), " & _
                        " Sum(EachProductOtherDiscount), od.OrderStatusID, od.VATType, od.ProductSetType, 0, " & _
                        " od.SaleMode, s.PositionPrefix, s.PrefixTextPrinting " & submitOrderDateTimeColumn & ", OrderLinkID, " & _
                        " ParentOrderID " & groupFromOrderIDColumn & AddOtherColumnFromOrderDetail & _
                        "From OrderDetailAndDiscount" & posComID & " od, SaleMode s " & _
                        "Where od.ProductAmount > 0 AND od.SaleMode = s.SaleModeID AND od.ProductSetType IN " & productSetTypeList & " " & _
                        " Group by od.ProductID, od.ProductName, od.OrderStatusID, od.VATType, od.ProductSetType, od.SaleMode, " & _
                        " s.PositionPrefix, s.PrefixTextPrinting " & AddSubmitOrderDateTimeCol & ", OrderLinkID, ParentOrderID " & groupByOtherResult

        ' The first Select takes only ProductAmount > 0 and marks IsReturnProduct 0; this one
        ' takes ProductAmount < 0 and marks 1. Sales and returns of the same product therefore
        ' stay apart: selling 3 and returning 1 prints 3 and -1, not 2. Rows with
        ' ProductAmount 0 match neither part. Both parts drop rows whose ProductSetType is
        ' outside productSetTypeList or whose SaleMode has no SaleMode row.
        If hasReturnOrder = True Then
            sql = sql & " UNION " & _
                    "Select od.ProductID, od.ProductName, Min(od.OrderDetailID), Sum(ProductAmount), Sum(ProductPrice), " & _
                    " Sum(ProductRetailPrice)," & _
                    "Sum(ProductTotalPrice), Sum(ProductMinimumPrice), " & _
                    " Sum(SalePrice), Sum(MemberDiscount), Sum(StaffDiscount), Sum(CouponDiscount), " & _
                    " Sum(OtherPercentDiscount), Sum(PricePromotionDiscount), Sum(VoucherDiscount), " & _
                    " Sum(EachProductOtherDiscount), od.OrderStatusID, od.VATType, od.ProductSetType, 1, " & _
                    " od.SaleMode, s.PositionPrefix, s.PrefixTextPrinting " & submitOrderDateTimeColumn & ", OrderLinkID, " & _
                    " ParentOrderID " & groupFromOrderIDColumn & AddOtherColumnFromOrderDetail & _
                    "From OrderDetailAndDiscount" & posComID & " od, SaleMode s " & _
                    "Where od.ProductAmount < 0 AND od.SaleMode = s.SaleModeID AND od.ProductSetType IN " & productSetTypeList & " " & _
                    " Group by od.ProductID, od.ProductName, od.OrderStatusID, od.VATType, od.ProductSetType, od.SaleMode, " & _
                    " s.PositionPrefix, s.PrefixTextPrinting " & AddSubmitOrderDateTimeCol & ", OrderLinkID, ParentOrderID " & groupByOtherResult
        End If

        dbUtil.sqlExecute(sql, objCnn)

        ' Select order data
        Select Case billOrdering
            ' Modes 2, 3 and 6 list every grouped row, joining CurrentOrder and
            ' ProductPaymentAndDiscount on product, ID, name, set type, return flag, sale mode and
            ' both link IDs.
            Case 2, 3, 6
                If isGroupBySubmitDateTime = True Then
                    ' Missing submit times are set to the current time in both tables before they
                    ' are compared. In SQL, NULL = NULL is not true, so rows with no time would
                    ' otherwise drop out of the join.
                    AddSubmitOrderDateTimeCol = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(Now)
                    sql = "Update CurrentOrder" & posComID & " Set SubmitOrderDateTime = " & AddSubmitOrderDateTimeCol & " " & _
                           "Where SubmitOrderDateTime IS NULL "
                    dbUtil.sqlExecute(sql, objCnn)

                    sql = "Update ProductPaymentAndDiscount" & posComID & " Set SubmitOrderDateTime = " & AddSubmitOrderDateTimeCol & " " & _
                           "Where SubmitOrderDateTime IS NULL "
                    dbUtil.sqlExecute(sql, objCnn)
                    ' The submit time joins the match only in mode 6, because only that mode
                    ' grouped by it.
                    AddSubmitOrderDateTimeCol = "AND co.SubmitOrderDateTime = pad.SubmitOrderDateTime "
                    sqlGetOtherResult = "AND co.SubmitOrderDateTime = paf.SubmitOrderDateTime "
                Else
                    AddSubmitOrderDateTimeCol = " "
                    sqlGetOtherResult = " "
                End If
                Select Case printReceiptForm
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                        AddOtherColumnFromOrderDetail = ", pad.SalePriceIncludeAll, pad.SalePriceBeforeDiscountIncludeAll "
                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                        AddOtherColumnFromOrderDetail = ", pad.TotalRetailPriceSCDExemptVAT, pad.DiscountPriceSCDExemptVAT, pad.SalePriceSCDExemptVAT "
                    Case Else
                        AddOtherColumnFromOrderDetail = ""
                End Select
                ' Names of linked rows get a leading "- " here. IsFlexible is created as 0 so the
                ' loop at the end can set it.
                sql = "Select pad.ProductID, IF (co.OrderLinkID <> 0, Concat('- ', pad.ProductName), pad.ProductName) as ProductName, " & _
                        "  pad.ProductAmount, pad.ProductPrice,  " & _
                        "  pad.ProductRetailPrice, pad.ProductTotalPrice, pad.ProductMinimumPrice, pad.SalePrice,  " & _
                        "  pad.MemberDiscount, pad.StaffDiscount, pad.CouponDiscount,  " & _
                        "  pad.OtherPercentDiscount, pad.PricePromotionDiscount,  " & _
                        "  pad.VoucherDiscount, pad.EachProductOtherDiscount, pad.OrderStatusID, pad.VATType, pad.ProductSetType,  " & _
                        "  co.OrderingNo, 0 as OrderingLinkNo, co.IsReturnProduct, 0 as IsFlexible,  " & _
                        "  pad.SaleMode, pad.PositionPrefix, pad.PrefixTextPrinting, 0 as IsBuffetProduct, pad.SubmitOrderDateTime,  " & _
                        "  co.OrderLinkID, co.ParentOrderID, pad.GroupFromOrderID " & AddOtherColumnFromOrderDetail & _
                        "From CurrentOrder" & posComID & " co, ProductPaymentAndDiscount" & posComID & " pad " & _
                        "Where co.ProductID = pad.ProductID AND co.OrderDetailID = pad.OrderDetailID AND " & _
                        " co.ProductName = pad.ProductName AND co.ProductSetType = pad.ProductSetType AND " & _
                        " co.IsReturnProduct = pad.IsReturnProduct AND co.SaleMode = pad.SaleMode AND co.OrderLinkID = pad.OrderLinkID AND " & _
                        " co.ParentOrderID = pad.ParentOrderID " & AddSubmitOrderDateTimeCol
            ' Modes 4 and 5 output two kinds of row. Lines whose CurrentOrder row has
            ' PrintReceiptGroupingDept 1 are summed per department, and the department ID and name
            ' stand in for the product. Lines with 0 are listed one by one. The two sets are
            ' joined by UNION.
            Case 4, 5
                ' When the department rows are built, the per-group ID lists are merged again,
                ' either keeping the smallest value or concatenating all of them in order.
                If isPrintEachDiscountInBill = 0 Then
                    groupFromOrderIDColumn = "Min(pad.GroupFromOrderID) "
                Else
                    groupFromOrderIDColumn = "Group_Concat(pad.GroupFromOrderID ORDER BY pad.GroupFromOrderID) "
                End If
                Select Case printReceiptForm
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                        sqlGetOtherResult = ", pad.SalePriceIncludeAll, pad.SalePriceBeforeDiscountIncludeAll "
                        AddOtherColumnFromOrderDetail = ", Sum(pad.SalePriceIncludeAll) as SalePriceIncludeAll, " & _
                            "Sum(pad.SalePriceBeforeDiscountIncludeAll) as SalePriceBeforeDiscountIncludeAll "
                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                        sqlGetOtherResult = ", pad.TotalRetailPriceSCDExemptVAT, pad.DiscountPriceSCDExemptVAT, pad.SalePriceSCDExemptVAT "
                        AddOtherColumnFromOrderDetail = ", Sum(pad.TotalRetailPriceSCDExemptVAT) as TotalRetailPriceSCDExemptVAT, " & _
                            " Sum(pad.DiscountPriceSCDExemptVAT) as DiscountPriceSCDExemptVAT, Sum(pad.SalePriceSCDExemptVAT) as SalePriceSCDExemptVAT "
                    Case Else
                        sqlGetOtherResult = ""
                        AddOtherColumnFromOrderDetail = ""
                End Select
                ' Department rows use fixed OrderStatusID 1, VATType 1 and ProductSetType 0. Their
                ' retail total takes ProductTotalPrice for negative set types: a -2 row with total
                ' 40 and retail 50 adds 40. Both halves list OrderLinkID before IsReturnProduct,
                ' so the union columns stay aligned.
                sql = "Select pd.ProductDeptID as ProductID,  IF (co.OrderLinkID <> 0, Concat('- ', pd.ProductDeptName), pd.ProductDeptName) as ProductName, " & _
                        " Sum(pad.ProductAmount) as ProductAmount, Sum(pad.ProductPrice) as ProductPrice, " & _
                        " Sum(IF (pad.ProductSetType < 0, pad.ProductTotalPrice, pad.ProductRetailPrice)) as ProductRetailPrice, " & _
                        " Sum(pad.ProductTotalPrice) as ProductTotalPrice, " & _
                        " Sum(pad.ProductMinimumPrice) as ProductMinimumPrice, Sum(pad.SalePrice) as SalePrice, " & _
                        " Sum(pad.MemberDiscount) as MemberDiscount, Sum(pad.StaffDiscount) as StaffDiscount, " & _
                        " Sum(pad.CouponDiscount) as CouponDiscount, " & _
                        " Sum(pad.OtherPercentDiscount) as OtherPercentDiscount, Sum(pad.PricePromotionDiscount) as PricePromotionDiscount, " & _
                        " Sum(pad.VoucherDiscount) as VoucherDiscount, Sum(pad.EachProductOtherDiscount) as EachProductOtherDiscount, " & _
                        " " & 1 & " as OrderStatusID, 1 as VATType, 0 as ProductSetType, " & _
                        " Min(co.OrderingNo) as OrderingNo, 0 as OrderingLinkNo, co.OrderLinkID, co.IsReturnProduct, 0 as IsFlexible, " & _
                        " pad.SaleMode, pad.PositionPrefix, pad.PrefixTextPrinting, 0 as IsBuffetProduct, " & _
                        " Min(pad.SubmitOrderDateTime) as SubmitOrderDateTime, " & groupFromOrderIDColumn & " " & _
                        " as GroupFromOrderID " & AddOtherColumnFromOrderDetail & _
                        "From CurrentOrder" & posComID & " co, ProductPaymentAndDiscount" & posComID & " pad, ProductDept pd " & _
                        "Where co.ProductID = pad.ProductID AND co.OrderDetailID = pad.OrderDetailID AND " & _
                        " co.ProductName = pad.ProductName AND co.ProductDeptID = pd.ProductDeptID AND " & _
                        " co.PrintReceiptGroupingDept = 1 AND co.ProductSetType = pad.ProductSetType AND " & _
                        " co.IsReturnProduct = pad.IsReturnProduct AND co.SaleMode = pad.SaleMode  " & _
                        "Group by pd.ProductDeptID, pd.ProductDeptName, co.IsReturnProduct, pad.SaleMode, pad.PositionPrefix, " & _
                        " pad.PrefixTextPrinting, co.OrderLinkID  UNION " & _
                        "Select pad.ProductID, IF (co.OrderLinkID <> 0, Concat('- ', pad.ProductName), pad.ProductName) as ProductName, " & _
                        "  pad.ProductAmount, pad.ProductPrice,  " & _
                        "  pad.ProductRetailPrice, pad.ProductTotalPrice, pad.ProductMinimumPrice, pad.SalePrice,  " & _
                        "  pad.MemberDiscount, pad.StaffDiscount, pad.CouponDiscount,  " & _
                        "  pad.OtherPercentDiscount, pad.PricePromotionDiscount,  " & _
                        "  pad.VoucherDiscount, pad.EachProductOtherDiscount, pad.OrderStatusID, pad.VATType, pad.ProductSetType,  " & _
                        "  co.OrderingNo, 0 as OrderingLinkNo, co.OrderLinkID, co.IsReturnProduct, 0 as Flexible,  " & _
                        "  pad.SaleMode, pad.PositionPrefix, pad.PrefixTextPrinting, 0 as IsBuffetProduct, pad.SubmitOrderDateTime,  " & _
                        "  pad.GroupFromOrderID " & sqlGetOtherResult & _
                        "From CurrentOrder" & posComID & " co, ProductPaymentAndDiscount" & posComID & " pad " & _
                        "Where co.ProductID = pad.ProductID AND co.OrderDetailID = pad.OrderDetailID AND " & _
                        " co.ProductName = pad.ProductName AND co.PrintReceiptGroupingDept = 0 AND " & _
                        " co.IsReturnProduct = pad.IsReturnProduct AND co.SaleMode = pad.SaleMode "
        End Select

        ' The ORDER BY sorts the whole result, union included. Sales come before returns, then
        ' rows follow by OrderingNo and link. OrderingLinkNo is always 0 here.
        sql = sql & " Order by IsReturnProduct, OrderingNo, OrderLinkID, OrderingLinkNo "
        otherResultDT = dbUtil.List(sql, objCnn)
        '----------------------------------------------------------------------
        If useLockTable = True Then
            ' Locks are released before the work tables are dropped and before anything else on
            ' this connection needs other tables.
            sql = "UnLock Tables;"
            dbUtil.sqlExecute(sql, objCnn)
        End If

        '-------------------------------------------------------------
        ' update Product name with indicate of sale mode
        pRoMiSeUtil.pRoMiSeUtil.SetProductNameBySaleMode(otherResultDT, "ProductName", "PrefixTextPrinting", "- ")

        ' All work tables are removed once the result is in memory, including CurrentOrder, which
        ' this method reads but does not create.
        sql = "Drop Table If Exists ProductPaymentAndDiscount" & posComID & ";"
        dbUtil.sqlExecute(sql, objCnn)

        sql = "Drop Table If Exists CurrentOrder" & posComID & ";"
        dbUtil.sqlExecute(sql, objCnn)
        sql = "Drop Table If Exists OrderDetailAndDiscount" & posComID & ";"
        dbUtil.sqlExecute(sql, objCnn)

        ' A linked row with zero ProductPrice is marked as flexible. For example, OrderLinkID 12
        ' with price 0 gives IsFlexible 1, while a priced linked row stays 0.
        For j = 0 To otherResultDT.Rows.Count - 1 Step 1
            If otherResultDT.Rows(j).Item("OrderLinkID") <> 0 AndAlso otherResultDT.Rows(j).Item("ProductPrice") = 0 Then
                otherResultDT.Rows(j).Item("IsFlexible") = 1
            End If
        Next j

        '-------------------------------------------------------------

        ProductPaymentAndDiscountDetailGroupingProduct = otherResultDT
    End Function
End Class
