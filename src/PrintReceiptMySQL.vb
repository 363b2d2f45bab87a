' Reads a transaction's sale data from MySQL and shapes it for printing a bill. It looks up a
' table's zone name and sums a transaction's order lines by product group through a scratch table
' named per POS computer. It also chooses the product-name language and runs the export
' calculation before handing off to the routine for the requested bill ordering. Another routine
' fills the parent and child link columns of a caller's order DataTable. Every query is built by
' joining IDs and ID lists straight into the SQL text, so callers must pass numbers and
' comma-separated numeric lists.
Imports POSMySQL.POSControl
Imports POSMySQL.POSExportData
Imports POSMySQL.POSExportData.FoodData
Imports MySql.Data.MySqlClient
Imports POSTypeClass.POSTypeData
Imports POSTypeClass.POSTypeData.PrintReceiptData
Imports PrintUtilNET.PrintUtilModule

Partial Friend Class PrintReceiptMySQL

#Region "File For Function"

#Region "GetDataForPrintBill"

#Region "Common Function"

    ''' <summary>
    ''' Gives the zone name of the table's zone, or an empty string when no TableNo row with that ID
    ''' joins to a TableZone row.
    ''' </summary>
    Public Shared Function GetTableZoneName(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal tableID As Integer) As String
        Dim sql As String
        Dim dt As DataTable

        sql = "Select tz.ZoneName From TableNo t, TableZone tz Where t.TableID = " & tableID & " AND t.ZoneID = tz.ZoneID "
        dt = dbUtil.List(sql, objCnn)

        If dt.Rows.Count = 0 Then
            Return ""
        Else
            ' Only the first matching row is used, so a table that joins to several zones gives
            ' whichever row MySQL returns first.
            Return dt.Rows(0).Item("ZoneName")
        End If

    End Function

    ''' <summary>
    ''' Gives one row per product group with ProductGroupID, ProductGroupName, ProductGroupOrdering
    ''' and summed Amount, TotalPrice and SalePrice. First it copies the chosen order lines into the
    ''' scratch table CurrentProductGroupSummary&lt;posComID&gt;. It then groups those lines and
    ''' drops the table. Because the table name carries posComID, calls for different computers do
    ''' not share rows. Calls that share one posComID must not overlap.
    ''' </summary>
    Public Shared Function ProductGroupSummaryDetailForPrintBill(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, _
                                ByVal groupOfOrderDetailID As String, ByVal posComID As Integer, ByVal getDataFromTempTable As Boolean, ByVal calFromMainPrice As Boolean, ByVal saleMode As Integer, ByVal forProductNewGroupType As Integer) As DataTable
        Dim dt As DataTable
        Dim sql As String
        Dim totalPriceColumn As String
        Dim subConditionForOrderDetailID As String

        ' The ID list goes unchanged into IN (...), e.g. "3,5,8". An empty string applies no
        ' filter, so every qualifying line of the transaction is summed.
        If groupOfOrderDetailID <> "" Then
            subConditionForOrderDetailID = " AND od.OrderDetailID IN (" & groupOfOrderDetailID & ") "
        Else
            subConditionForOrderDetailID = " "
        End If

        Dim productSetTypeList As String
        ' Lines whose ProductSetType is not in this fixed list never reach the scratch table and
        ' so never appear in any group total.
        productSetTypeList = "-13, -4, -2, 0, 1, 3, 4, 6, 7, 8, 9, 10, 11, 12"


        ' The table is dropped before it is created. If an earlier call failed before its final
        ' drop, its rows would otherwise be summed into this result.
        sql = "Drop Table If Exists CurrentProductGroupSummary" & posComID & ";"
        dbUtil.sqlExecute(sql, objCnn)

        sql = "Create Table If Not Exists CurrentProductGroupSummary" & posComID & " (ProductID int NOT NULL,  Amount Decimal(18,4), TotalPrice Decimal(18,4), SalePrice Decimal(18,4)); "
        dbUtil.sqlExecute(sql, objCnn)

        ' Deposit sales take quantity and prices from DepositOrderDetail alone. The other branches
        ' join a price table to an order-detail table.
        If saleMode = SyncValue.SaleMode_Type.Deposit Then
            sql = "Insert INTO CurrentProductGroupSummary" & posComID & "(ProductID, Amount, TotalPrice, SalePrice) " & _
                    "Select od.ProductID, od.Amount as ProductAmount, od.TotalPrice, od.SalePrice " & _
                    "From DepositOrderDetail od " & _
                    "Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND " & _
                    " od.ProductSetType IN (" & productSetTypeList & ") " & subConditionForOrderDetailID
        Else
            ' When getDataFromTempTable is set, prices come from OrderDetailPriceCalculateTemp
            ' joined to OrderDetailFront, matching OrderID to OrderDetailID. calFromMainPrice
            ' picks FoodRetailPrice over FoodTotalPrice as the total.
            If getDataFromTempTable Then
                If calFromMainPrice = False Then
                    totalPriceColumn = " odpc.FoodTotalPrice "
                Else
                    totalPriceColumn = " odpc.FoodRetailPrice "
                End If

                sql = "Insert INTO CurrentProductGroupSummary" & posComID & "(ProductID, Amount,  TotalPrice, SalePrice) " & _
                        "Select odpc.FoodID, odpc.FoodAmount, " & totalPriceColumn & ", odpc.CalculatePrice as SalePrice " & _
                        "From OrderDetailPriceCalculateTemp odpc, OrderDetailFront od " & _
                        "Where odpc.TransactionID = " & transID & " AND odpc.ComputerID = " & transComID & " AND " & _
                        " odpc.TransactionID = od.TransactionID AND odpc.ComputerID = od.ComputerID AND " & _
                         " odpc.OrderID = od.OrderDetailID AND " & _
                        "od.ProductSetType IN (" & productSetTypeList & ") " & subConditionForOrderDetailID
            Else
                ' Otherwise prices come from OrderDiscountDetail joined to OrderDetail. The od
                ' alias exists in every branch, so the shared OrderDetailID filter fits each
                ' query.
                sql = "Insert INTO CurrentProductGroupSummary" & posComID & "(ProductID, Amount,  TotalPrice, SalePrice) " & _
                        "Select od.ProductID, od.Amount as ProductAmount, odd.TotalPrice, odd.SalePrice " & _
                        "From OrderDiscountDetail odd, OrderDetail od " & _
                        "Where odd.TransactionID = " & transID & " AND odd.ComputerID = " & transComID & " AND " & _
                        " odd.TransactionID = od.TransactionID AND odd.ComputerID = od.ComputerID AND " & _
                        " odd.OrderDetailID = od.OrderDetailID AND " & _
                        "od.ProductSetType IN (" & productSetTypeList & ") " & subConditionForOrderDetailID
            End If
        End If

        dbUtil.sqlExecute(sql, objCnn)

        ' Type 0 groups through ProductDept to ProductGroup. Lines with ProductID 0 are added as
        ' one 'Other' row with ID -99 and ordering 50000. For example, two such lines with Amount
        ' 1 and 2 give an 'Other' row with Amount 3. With no ProductID 0 lines, the grouped part
        ' returns no row, so no 'Other' row appears.
        If forProductNewGroupType = 0 Then
            sql = "Select pg.ProductGroupID, pg.ProductGroupName, pg.ProductGroupOrdering, Sum(cs.Amount) as Amount, " & _
                    " Sum(cs.TotalPrice) as TotalPrice, Sum(cs.SalePrice) as SalePrice From ProductGroup pg, ProductDept pd, Products p, CurrentProductGroupSummary" & posComID & " cs " & _
                    "Where pg.ProductGroupID = pd.ProductGroupID AND pd.ProductDeptID = p.ProductDeptID AND " & _
                    " p.ProductID = cs.ProductID AND cs.ProductID <> 0 Group by pg.ProductGroupID, pg.ProductGroupName, pg.ProductGroupOrdering " & _
                    " UNION Select -99 as ProductGroupID, 'Other' as ProductGroupName, 50000 as ProductGroupOrdering, " & _
                    " Sum(cs.Amount) as Amount , Sum(cs.TotalPrice) as TotalPrice, Sum(cs.SalePrice) as SalePrice " & _
                    "From CurrentProductGroupSummary" & posComID & " cs " & _
                    "Where ProductID = 0 " & _
                    "Group by ProductID Order by ProductGroupOrdering, ProductGroupName "

        Else
            ' Only groups of the requested ProductNewGroupType are listed. A line whose department
            ' has no mapping to such a group goes to the second 'Other' part instead of being
            ' dropped; that part returns no row when every line is mapped.
            sql = "Select pn.ProductNewGroupID as ProductGroupID, pn.ProductNewGroupName as ProductGroupName, " & _
                    " pn.ProductNewGroupOrdering as ProductGroupOrdering, Sum(cs.Amount) as Amount, " & _
                    " Sum(cs.TotalPrice) as TotalPrice, Sum(cs.SalePrice) as SalePrice From CurrentProductGroupSummary" & posComID & " cs " & _
                    "INNER JOIN Products p ON cs.ProductID = p.ProductID " & _
                    " INNER JOIN ProductDept pd On p.ProductDeptID = pd.ProductDeptID " & _
                    " INNER JOIN ProductNewGroupMapping pg ON pd.ProductDeptCode = pg.ProductDeptCode " & _
                    " INNER JOIN ProductNewGroup pn ON pg.ProductNewGroupID = pn.ProductNewGroupID AND pn.ProductNewGroupType = " & forProductNewGroupType & _
                    " Where cs.ProductID <> 0 " & _
                    "Group by pn.ProductNewGroupID, pn.ProductNewGroupName, pn.ProductNewGroupOrdering " & _
                    " UNION Select -99 as ProductGroupID, 'Other' as ProductGroupName, 50000 as ProductGroupOrdering, " & _
                    " Sum(cs.Amount) as Amount, Sum(cs.TotalPrice) as TotalPrice, Sum(cs.SalePrice) as SalePrice " & _
                    "From CurrentProductGroupSummary" & posComID & " cs " & _
                    "INNER JOIN Products p ON cs.ProductID = p.ProductID " & _
                    " INNER JOIN ProductDept pd On p.ProductDeptID = pd.ProductDeptID " & _
                    " LEFT OUTER JOIN (ProductNewGroupMapping pg INNER JOIN ProductNewGroup pn ON pg.ProductNewGroupID = pn.ProductNewGroupID AND pn.ProductNewGroupType = " & forProductNewGroupType & _
                    ") ON pd.ProductDeptCode = pg.ProductDeptCode Where pn.ProductNewGroupID IS NULL Group by pn.ProductNewGroupID " & _
                    " UNION Select -99 as ProductGroupID, 'Other' as ProductGroupName, 50000 as ProductGroupOrdering, " & _
                    " Sum(cs.Amount) as Amount , Sum(cs.TotalPrice) as TotalPrice, Sum(cs.SalePrice) as SalePrice " & _
                    "From CurrentProductGroupSummary" & posComID & " cs " & _
                    "Where ProductID = 0 " & _
                    "Group by ProductID Order by ProductGroupOrdering, ProductGroupName "
        End If

        ' The result is read before the drop below, since the drop removes the rows it reads from.
        dt = dbUtil.List(sql, objCnn)

        ' If the query above throws, this drop is skipped and the table stays. The drop at the
        ' start of the next call for the same posComID clears it.
        sql = "Drop Table If Exists CurrentProductGroupSummary" & posComID & ";"
        dbUtil.sqlExecute(sql, objCnn)

        Return dt
    End Function

    ''' <summary>
    ''' Entry point for the line-item detail of a bill. It prepares product names and export
    ''' figures, then returns the DataTable built by one of the two ordering routines.
    ''' </summary>
    Public Shared Function ProductPaymentAndDiscountDetail(ByVal dbutil As CDBUtil, ByVal objCnn As MySqlConnection,
                                                           ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String,
                                                           ByVal posComID As Integer, ByVal billOrdering As Integer, ByVal printFlexProductInBill As Integer,
                                                           ByVal getDataFromTempTable As Boolean, ByVal calFromMainPrice As Boolean, ByVal useLockTable As Boolean,
                                                           ByVal productNameInLangID As Integer, ByVal isPriceAtProductSetParent As Boolean, ByVal isPrintEachDiscountInBill As Integer, ByVal saleMode As Integer, ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType) As DataTable
        Dim productNameForOneLanguage As String
        ' Language 0 uses the ProductName column. Any other ID n uses the column "ProductName" &
        ' n; for example, 2 gives ProductName2. The temp table's FoodName is then rewritten so
        ' later reads see that language.
        Select Case productNameInLangID
            Case 0
                productNameForOneLanguage = "ProductName"
            Case Else
                productNameForOneLanguage = "ProductName" & productNameInLangID
                RefreshFoodNameInOrderDetailPriceCalculateTemp(dbutil, objCnn, transID, transComID, groupOfOrderID, productNameForOneLanguage)
        End Select

        ' For these two receipt forms, the export calculation for this one transaction runs before
        ' the detail is read. Its error message is not checked.
        Select Case printReceiptForm
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC, ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                Dim errorMsg As String = ""
                POSCalculateDataForExport.POSCalculateDataForExport.CalculateDataForExportForOneTransaction(dbutil, objCnn, transID, transComID, getDataFromTempTable, errorMsg)
        End Select

        ' The five grouping values go to the grouping routine, which also receives billOrdering
        ' and isPrintEachDiscountInBill. OrderByDisplayAtFront and any unlisted value go to the
        ' no-group routine.
        Select Case billOrdering
            Case SyncValue.BillOrderingType.OrderByDisplayAtFront
                Return ProductPaymentAndDiscountDetailNoGroupOrderByDisplayAtFront(dbutil, objCnn, transID, transComID, groupOfOrderID, posComID, printFlexProductInBill, getDataFromTempTable, calFromMainPrice, useLockTable, productNameForOneLanguage, isPriceAtProductSetParent, saleMode, printReceiptForm)
            Case SyncValue.BillOrderingType.GroupByDisplayAtFront, SyncValue.BillOrderingType.GroupByProductGroup,
                SyncValue.BillOrderingType.GroupByProductNewGroupFreeDrinks, SyncValue.BillOrderingType.GroupByProductNewGroupActivities, SyncValue.BillOrderingType.GroupByProductNewGroupMealOrder
                Return ProductPaymentAndDiscountDetailGroupingProduct(dbutil, objCnn, transID, transComID, groupOfOrderID, posComID, billOrdering, printFlexProductInBill, getDataFromTempTable, calFromMainPrice, useLockTable, productNameForOneLanguage, isPriceAtProductSetParent, isPrintEachDiscountInBill, saleMode, printReceiptForm)
            Case Else
                Return ProductPaymentAndDiscountDetailNoGroupOrderByDisplayAtFront(dbutil, objCnn, transID, transComID, groupOfOrderID, posComID, printFlexProductInBill, getDataFromTempTable, calFromMainPrice, useLockTable, productNameForOneLanguage, isPriceAtProductSetParent, saleMode, printReceiptForm)
        End Select

    End Function

    ''' <summary>
    ''' Copies each line's product name, taken from the given Products column, into FoodName of
    ''' OrderDetailPriceCalculateTemp. It skips lines with FoodID 0. No value is ever assigned to
    ''' the result, so callers get the Integer default 0.
    ''' </summary>
    Private Shared Function RefreshFoodNameInOrderDetailPriceCalculateTemp(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection,
                                                                           ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String,
                                                                           ByVal columnNameForProductName As String) As Integer
        Dim dtOrderDetailTemp As DataTable
        Dim i As Integer
        Dim sql As String

        sql = "Select odd.OrderID, p." & columnNameForProductName & " as ProductName From Products p, OrderDetailPriceCalculateTemp odd" & _
                " Where odd.FoodID <> 0 AND odd.FoodID = p.ProductID AND " & _
                " odd.TransactionID = " & transID & " AND odd.ComputerID = " & transComID
        ' groupOfOrderID limits the refresh to the listed OrderIDs. An empty string refreshes
        ' every line of the transaction.
        If groupOfOrderID <> "" Then sql &= " AND odd.OrderID IN (" & groupOfOrderID & ") "

        dtOrderDetailTemp = dbUtil.List(sql, objCnn)

        ' One UPDATE runs per line found. The name passes through ReplaceSuitableStringForSQL
        ' before it is quoted into the statement.
        For i = 0 To dtOrderDetailTemp.Rows.Count - 1
            sql = "Update OrderDetailPriceCalculateTemp Set FoodName = '" & pRoMiSeUtil.pRoMiSeUtil.ReplaceSuitableStringForSQL(dtOrderDetailTemp.Rows(i).Item("ProductName")) & "' " & _
                    "Where TransactionID = " & transID & " AND " & _
                    " ComputerID = " & transComID & " AND " & _
                    " OrderID = " & dtOrderDetailTemp.Rows(i).Item("OrderID")
            dbUtil.sqlExecute(sql, objCnn)
        Next

    End Function

    ''' <summary>
    ''' Fills OrderLinkID and ParentOrderID in dtOrder from product-set links and comment links. A
    ''' child row gets its parent's OrderDetailID in OrderLinkID. A parent row gets its own ID in
    ''' ParentOrderID. dtOrder needs OrderDetailID, OrderLinkID, ParentOrderID and ProductSetType
    ''' columns. dtLink and dtComment are replaced by the queried links. The result is always True.
    ''' </summary>
    Private Shared Function SetAndLinkProductInProductSetAndCommentInDataTable(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, _
                                    ByVal printFlexProductInBill As Boolean, ByVal isFromTempTable As Boolean, ByVal saleMode As Integer, _
                            ByRef dtLink As DataTable, ByRef dtComment As DataTable, ByRef dtOrder As DataTable) As Boolean
        Dim rows(), rows2() As DataRow
        Dim sql As String
        Dim i, j, k, l As Integer

        ' Deposit sales read links from the deposit tables. Temp data reads front-side set links
        ' and comment links. Saved bills read spa set links and priced comment links, with no
        ' ProductSetType filter on the comments.
        If saleMode = SyncValue.SaleMode_Type.Deposit Then
            sql = "Select OrderDetailID, OrderLinkID From DepositOrderProductLinkDetail osp Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                    " Order By OrderDetailID, OrderLinkID "
            dtLink = dbUtil.List(sql, objCnn)

            sql = "Select OrderDetailID, CommentForOrderID as OrderLinkID From DepositOrderCommentDetailLink Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                    " AND ProductSetType = " & CType(SyncValue.ProductSetType.Comment, Integer) & _
                    " Order By OrderDetailID, OrderLinkID "
            dtComment = dbUtil.List(sql, objCnn)
        ElseIf isFromTempTable = True Then
            sql = "Select OrderDetailID, OrderLinkID From OrderProductLinkDetail op Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                 "  UNION Select OrderDetailID, OrderLinkID From OrderProductSetLinkDetailFront osp Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                    " Order By OrderDetailID, OrderLinkID "
            dtLink = dbUtil.List(sql, objCnn)

            sql = "Select OrderDetailID, CommentForOrderID as OrderLinkID From OrderCommentLinkFront Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                    " AND ProductSetType = " & CType(SyncValue.ProductSetType.Comment, Integer) & _
                    " Order By OrderDetailID, OrderLinkID "
            dtComment = dbUtil.List(sql, objCnn)
        Else
            sql = "Select OrderDetailID, OrderLinkID From OrderProductLinkDetail op Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
            "  UNION Select OrderDetailID, OrderLinkID From OrderSpaProductSetLinkDetail osp Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
            " Order By OrderDetailID, OrderLinkID "
            dtLink = dbUtil.List(sql, objCnn)

            sql = "Select OrderDetailID, OrderLinkID From OrderCommentWithPriceDetail Where TransactionID = " & transID & " AND ComputerID = " & transComID & _
                    " Order By OrderDetailID, OrderLinkID "
            dtComment = dbUtil.List(sql, objCnn)
        End If

        ' With no links of either kind, dtOrder is left as it was.
        If dtLink.Rows.Count = 0 And dtComment.Rows.Count = 0 Then Return True

        Dim latestOrderID As Integer = -1

        ' Rows come sorted by OrderDetailID, then OrderLinkID, so keeping the first row per
        ' OrderDetailID keeps its lowest link. For example, (5,7),(5,9),(6,2) becomes (5,7),(6,2).
        ' Stepping i back rechecks the row that moved into the removed row's place.
        For i = 0 To dtLink.Rows.Count - 1
            ' The loop's upper bound was fixed before any removal, so i can reach the shrunken row
            ' count. This exit stops it there.
            If i = dtLink.Rows.Count Then Exit For

            If latestOrderID = dtLink.Rows(i).Item("OrderDetailID") Then
                dtLink.Rows.RemoveAt(i)
                i = i - 1
            Else
                latestOrderID = dtLink.Rows(i).Item("OrderDetailID")
            End If
        Next

        ' Comment links are trimmed the same way: one link per commented row, keeping its lowest
        ' target.
        latestOrderID = -1
        For i = 0 To dtComment.Rows.Count - 1
            If i = dtComment.Rows.Count Then Exit For

            If latestOrderID = dtComment.Rows(i).Item("OrderDetailID") Then
                dtComment.Rows.RemoveAt(i)
                i = i - 1
            Else
                latestOrderID = dtComment.Rows(i).Item("OrderDetailID")
            End If
        Next


        ' For a link (12,10), row 12 gets OrderLinkID 10 and row 10 gets ParentOrderID 10. A link
        ' whose row or target is missing from dtOrder is skipped.
        For i = 0 To dtLink.Rows.Count - 1
            rows2 = dtOrder.Select("OrderDetailID = " & dtLink.Rows(i).Item("OrderLinkID"))
            rows = dtOrder.Select("OrderDetailID = " & dtLink.Rows(i).Item("OrderDetailID"))
            If rows.Length = 0 Or rows2.Length = 0 Then Continue For
            rows(0).Item("OrderLinkID") = dtLink.Rows(i).Item("OrderLinkID")
            rows2(0).Item("ParentOrderID") = dtLink.Rows(i).Item("OrderLinkID")
        Next

        ' Comments are applied after set links, so a comment can see whether its target row
        ' already hangs under a parent.
        For i = 0 To dtComment.Rows.Count - 1
            rows2 = dtOrder.Select("OrderDetailID = " & dtComment.Rows(i).Item("OrderLinkID"))
            rows = dtOrder.Select("OrderDetailID = " & dtComment.Rows(i).Item("OrderDetailID"))
            If rows.Length = 0 Or rows2.Length = 0 Then Continue For

            Select Case printFlexProductInBill
                Case False
                    ' Without flex printing, a comment on a row that already has a parent moves to
                    ' that parent. For example, comment 20 on item 12, which is linked to 10, gets
                    ' OrderLinkID 10, and row 12 is not marked as a parent.
                    If rows2(0).Item("OrderLinkID") = 0 Then
                        rows(0).Item("OrderLinkID") = dtComment.Rows(i).Item("OrderLinkID")
                        rows2(0).Item("ParentOrderID") = dtComment.Rows(i).Item("OrderLinkID")
                    Else
                        rows(0).Item("OrderLinkID") = rows2(0).Item("OrderLinkID")
                    End If
                Case True
                    'We add tree view for flex product. So we will allow user to print flex product as tree view. This is old code that always print flex product in 1 row
                    rows(0).Item("OrderLinkID") = dtComment.Rows(i).Item("OrderLinkID")
                    ' With flex printing, a comment always hangs under the row it was written on,
                    ' and that row is marked as a parent.
                    rows2(0).Item("ParentOrderID") = dtComment.Rows(i).Item("OrderLinkID")
            End Select
        Next


        'When we print grouping product, if user want to print this product as flex product, we will group comment which link to the same OrderLinkID. So we want to remove the link which have OrderDeatailID != 0 and OrderDetail = other WM that already link comment
        Dim allLinkedRowsAreComments As Boolean
        ' Without flex printing, parent marks are cleared from rows that nothing links to. They
        ' are also cleared from rows whose every linked row has ProductSetType -6, so those rows
        ' are not printed as parents.
        If printFlexProductInBill = False Then
            For j = 0 To dtOrder.Rows.Count - 1
                If dtOrder.Rows(j).Item("ParentOrderID") <> 0 Then
                    rows2 = dtOrder.Select("OrderLinkID = " & dtOrder.Rows(j).Item("ParentOrderID"))
                    If rows2.Length = 0 Then
                        dtOrder.Rows(j).Item("ParentOrderID") = 0
                    Else
                        allLinkedRowsAreComments = True
                        For k = 0 To rows2.Length - 1
                            Select Case rows2(k).Item("ProductSetType")
                                Case -6
                                Case Else
                                    allLinkedRowsAreComments = False
                                    Exit For
                            End Select
                        Next
                        If allLinkedRowsAreComments = True Then dtOrder.Rows(j).Item("ParentOrderID") = 0
                    End If
                End If
            Next
        End If

        ' No step reports failure. Rows that cannot be matched are skipped instead.
        Return True

    End Function
#End Region

#End Region

#End Region

End Class
