' Shared query helpers for receipt printing, each building SQL text by concatenating the caller's
' values and running it on the given MySqlConnection through dbUtil.List for reads or
' dbUtil.sqlExecute for writes. Every transaction-scoped query keys on the pair TransactionID plus
' ComputerID, and several take a flag that swaps in a "Front" table or another alternate table so
' one query shape serves both table sets. Most methods hand back the DataTable as read, while a
' few reduce it to a date, a count, a flag or a receipt type. The hot-spot account helpers change
' data: one marks accounts as used, the other copies an account into the transaction and deletes
' it inside the caller's MySqlTransaction.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Partial Class PrintReceiptMySQL

    ''' <summary>
    ''' The LEFT OUTER JOIN keeps every delivery row even when no province matches DeliveryProvince
    ''' in langID, in which case ProvinceName comes back as DBNull.
    ''' </summary>
    Public Shared Function GetTransactionDeliveryDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal langID As Integer, ByVal fromFrontTable As Boolean) As DataTable
        Dim strSQL As String
        Dim tableName As String

        If fromFrontTable = True Then
            tableName = "OrderTransactionDeliveryDetailFront"
        Else
            tableName = "OrderTransactionDeliveryDetail"
        End If

        strSQL = "Select od.*, pv.ProvinceName From " & tableName & " od LEFT OUTER JOIN Provinces pv ON pv.ProvinceID = od.DeliveryProvince AND pv.LangID = " & langID & " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID

        Return dbUtil.List(strSQL, objCnn)

    End Function


    ''' <summary>
    ''' Combines two row sets with UNION: price-group discounts whose group has AmountType 100,
    ''' named from PromotionPriceGroup, plus TypeID 6 rows with PriceGroupID 0 whose order line
    ''' carries a nonzero EachProductOtherDiscount, given an empty name. UNION drops exact duplicate
    ''' rows, and the final Order By sorts the combined result.
    ''' </summary>
    Public Shared Function GetPromotionForEachOrderForPrint(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
        Dim strSQL As String
        Dim tableName As String

        If fromFrontTable = False Then
            tableName = "OrderPromotionDiscountDetail"
        Else
            tableName = "OrderPromotionDiscountDetailFront"
        End If

        strSQL = "Select od.*, pg.PromotionPriceName From " & tableName & " od, PromotionPriceGroup pg Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.PriceGroupID = pg.PriceGroupID AND  pg.AmountType = 100  UNION "

        ' The front set matches order lines in OrderDetailPriceCalculateTemp by OrderID, while the
        ' other set matches OrderDiscountDetail by OrderDetailID.
        If fromFrontTable = True Then
            strSQL = strSQL & "Select od.*, '' as PromotionPriceName From " & tableName & " od, OrderDetailPriceCalculateTemp odd Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.TypeID = " & 6 & " AND  od.PriceGroupID = 0 AND od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND  od.OrderDetailID = odd.OrderID AND odd.EachProductOtherDiscount <> 0 "
        Else
            strSQL = strSQL & "Select od.*, '' as PromotionPriceName From " & tableName & " od, OrderDiscountDetail odd Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.TypeID = " & 6 & " AND  od.PriceGroupID = 0 AND od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND  od.OrderDetailID = odd.OrderDetailID AND odd.EachProductOtherDiscount <> 0 "
        End If

        strSQL = strSQL & "Order By OrderDetailID, CalculateOrder, DiscountNo "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' The INNER JOIN keeps only discount rows that also have an export-sale row with the same
    ''' transaction, computer, order line, type and price group, and adds that row's prices under
    ''' the Sale_ prefix. OtherPercentDiscount is always returned as 0.
    ''' </summary>
    Public Shared Function GetPromotionForEachOrderForPrintFromExportSale(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
        Dim strSQL As String
        Dim tableName As String

        If fromFrontTable = False Then
            tableName = "OrderPromotionDiscountDetail "
        Else
            tableName = "OrderPromotionDiscountDetailFront "
        End If

        ' The LEFT OUTER JOIN keeps rows whose price group is absent, and the IF turns their null
        ' name into an empty string so callers can treat the column as text.
        strSQL = "Select od.*, 0 as OtherPercentDiscount, IF (pg.PromotionPriceName IS NULL, '', pg.PromotionPriceName) as PromotionPriceName, " _
                & " es.DiscountPrice as Sale_DiscountPrice, es.DiscountPriceBeforeVAT as Sale_DiscountPriceBeforeVAT, es.DiscountPriceVAT as Sale_DiscountPriceVAT " _
                & " From " & tableName & " od INNER JOIN Export_Sale_OrderPromotionDiscountDetail es ON od.TransactionID = es.TransactionID AND " _
                & " od.ComputerID = es.ComputerID AND od.OrderDetailID = es.OrderDetailID AND od.TypeID = es.TypeID AND od.PriceGroupID = es.PriceGroupID " _
                & " LEFT OUTER JOIN PromotionPriceGroup pg ON od.PriceGroupID = pg.PriceGroupID " _
                & " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " Order By OrderDetailID, CalculateOrder, DiscountNo "


        Return dbUtil.List(strSQL, objCnn)

    End Function


    ''' <summary>
    ''' Lists change-history rows for a transaction, restricted to a cleaned list of front function
    ''' IDs, with product names taken in the requested language.
    ''' </summary>
    Public Shared Function GetDeleteOrderAfterPrintBillDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal productNameInlangID As Integer, ByVal frontFunctionID As String) As DataTable
        Dim strSQL As String
        Dim colName As String

        ' Language 0 reads ProductName, and any other value n reads the column ProductName
        ' followed by n, for example 2 gives ProductName2.
        Select Case productNameInlangID
            Case 0
                colName = "ProductName"
            Case Else
                colName = "ProductName" & productNameInlangID
        End Select

        ' Filters the comma-separated IDs so only numeric entries equal to 1, 6, 7, 27 or 28 are
        ' kept. For "1,5,abc,27", 5 jumps to line0 and is skipped, "abc" fails IsNumeric, and the
        ' result is "1, 27". Kept entries are re-joined with ", ".
        If frontFunctionID <> "" Then
            Dim strArray() As String = Split(frontFunctionID, ",")
            frontFunctionID = ""
            Dim i As Integer

            For i = 0 To strArray.Length - 1
                If IsNumeric(strArray(i)) = True Then
                    Select Case CInt(strArray(i))
                        Case 1
                        Case 6
                        Case 7
                        Case 27
                        Case 28
                        Case Else
                            ' Jumping to line0 skips the append below for any ID outside the
                            ' allowed cases.
                            GoTo line0
                    End Select

                    frontFunctionID = frontFunctionID & strArray(i) & ", "
                End If
line0:
            Next i

            If frontFunctionID <> "" Then
                ' Removes the trailing ", " left by the loop.
                frontFunctionID = Mid(frontFunctionID, 1, Len(frontFunctionID) - 2)
            End If
        End If

        ' An empty input, or one where no entry survived the filter, falls back to 27 and 28.
        If frontFunctionID = "" Then
            frontFunctionID = 27 & ", " & 28
        End If

        ' The first branch joins Products to name rows that have a real ProductID, and the second
        ' takes ProductID 0 rows with the name stored in the history row itself. The Order By then
        ' applies to the union as a whole.
        strSQL = "Select p.ProductID, p. " & colName & " as ProductName, h.ProductPrice, h.OrderAmount, h.ChangeAmount, h.ChangeDateTime From HistoryOfChangeDetailSubmitOrder h, Products p Where h.TransactionID = " & transID & " AND h.ComputerID = " & transComID & " AND  h.ProductID = p.ProductID AND h.ProductID <> " & 0 & " AND h.FrontFunctionID IN (" & frontFunctionID & ") " _
                & " UNION Select h.ProductID, h.ProductName, h.ProductPrice, h.OrderAmount, h.ChangeAmount, h.ChangeDateTime From HistoryOfChangeDetailSubmitOrder h Where h.TransactionID = " & transID & " AND h.ComputerID = " & transComID & " AND  h.ProductID = " & 0 & " AND h.FrontFunctionID IN (" & frontFunctionID & ") Order by ChangeDateTime, ProductName "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Returns the first row's pickup time, or Date.MinValue when there is no row or the value is
    ''' DBNull, so callers need to test for Date.MinValue rather than Nothing.
    ''' </summary>
    Public Shared Function GetDepositPickupDateTime(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean) As Date
        Dim strSQL As String
        Dim rs As DataTable

        If isFrontTable = True Then
            ' The front table holds ReserveTime, so it is aliased to PickupTime and the read below
            ' uses one column name for both sources.
            strSQL = "Select ReserveTime as PickupTime From OrderTransactionFront Where ComputerID = " & transComID & " AND TransactionID = " & transID
        Else
            strSQL = "Select PickupTime From DepositTransaction Where ComputerID = " & transComID & " AND TransactionID = " & transID
        End If

        rs = dbUtil.List(strSQL, objCnn)

        If (rs.Rows.Count = 0) Then
            Return Date.MinValue
        End If

        If IsDBNull(rs.Rows(0).Item("PickupTime")) = False Then
            Return CDate(rs.Rows(0).Item("PickupTime"))
        End If

        Return Date.MinValue

    End Function

    Public Shared Function GetNextReceiptCouponDetailForPrintReceipt(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isTempTable As Boolean) As DataTable
        Dim strSQL As String
        Dim tableName As String

        If isTempTable = True Then
            tableName = " OrderCreateCouponVoucherFront "
        Else
            tableName = " OrderCreateCouponVoucher "
        End If

        ' The inner join on VoucherTypeID leaves out any created coupon whose voucher type has no
        ' VoucherDetail row.
        strSQL = "Select oc.*, vd.VoucherTypeName, vd.VoucherHeader From " & tableName & " oc, VoucherDetail vd Where oc.TransactionID = " & transID & " AND oc.ComputerID = " & transComID & " AND  oc.VoucherTypeID = vd.VoucherTypeID Order By CreateID "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    Public Shared Function GetReasonOrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal frontFunctionID As Integer) As DataTable
        Dim strSQL As String

        ' Reasons come back oldest first, and reasons recorded at the same time are sorted by the
        ' ReasonText Ordering value.
        strSQL = "Select r.ReasonText, r.ReasonID, ro.HistoryDateTime From ReasonOrderDetail ro, ReasonText r Where ro.TransactionID = " & transID & " AND ro.ComputerID = " & transComID & " AND ro.FrontFunctionID = " & frontFunctionID & " AND  ro.ReasonID = r.ReasonID Order By ro.HistoryDateTime, r.Ordering "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    Public Shared Function GetHistoryOfPrintBillDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal frontFunctionID As Integer) As DataTable
        Dim strSQL As String

        ' Newest print first, because the order is PrintDateTime DESC.
        strSQL = "Select * From HistoryOfPrintBillDetail Where TransactionID = " & transID & " AND ComputerID = " & transComID & " AND FrontFunctionID = " & frontFunctionID & " Order By PrintDateTime DESC "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Works in three dependent queries, each using the previous result as an IN list. First it
    ''' collects every buffet product ID, then the transaction's order lines for those products with
    ''' status 1 or 5, then the summed Amount of the order lines linked to those buffet lines. An
    ''' empty list at either of the first two stages returns 0 at once.
    ''' </summary>
    Public Shared Function GetNoAmountProductInBuffetProduct(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As Integer
        Dim strSQL As String
        Dim rs As DataTable
        Dim i As Integer
        Dim productBuffetItemID As String

        strSQL = "Select ProductBuffetID From ProductBuffetSetting "
        rs = dbUtil.List(strSQL, objCnn)

        productBuffetItemID = ""

        For i = 0 To rs.Rows.Count - 1
            productBuffetItemID = productBuffetItemID & rs.Rows(i).Item("ProductBuffetID") & ", "
        Next i

        If productBuffetItemID = "" Then
            Return 0
        Else
            ' Trims the trailing ", " so the list can sit inside IN (...).
            productBuffetItemID = Mid(productBuffetItemID, 1, Len(productBuffetItemID) - 2)
        End If

        Dim productDetailTable As String
        If fromFrontTable = True Then
            productDetailTable = "OrderDetailFront "
        Else
            productDetailTable = "OrderDetail "
        End If

        strSQL = "Select OrderDetailID From " & productDetailTable & "Where TransactionID = " & transID & " AND ComputerID = " & transComID & " AND ProductID IN (" & productBuffetItemID & ") AND OrderStatusID IN (1,5) "
        rs = dbUtil.List(strSQL, objCnn)

        productBuffetItemID = ""

        For i = 0 To rs.Rows.Count - 1
            productBuffetItemID = productBuffetItemID & rs.Rows(i).Item("OrderDetailID") & ", "
        Next i

        If productBuffetItemID = "" Then
            Return 0
        Else
            productBuffetItemID = Mid(productBuffetItemID, 1, Len(productBuffetItemID) - 2)
        End If

        ' Each UNION branch is a bare Sum, so each yields exactly one row, null when nothing is
        ' linked. FromLink 0 or 1 keeps the two rows distinct so UNION does not merge equal sums.
        ' For example, set-link 2 and product-link 2 stay two rows and total 4.
        If fromFrontTable = True Then
            strSQL = "Select 0 as FromLink, Sum(od.Amount) as TotalAmount From OrderDetailFront od, OrderProductSetLinkDetailFront op Where op.TransactionID = " & transID & " AND op.ComputerID = " & transComID & " AND  od.TransactionID = op.TransactionID AND od.ComputerID = op.ComputerID AND od.OrderDetailID = op.OrderDetailID AND  op.OrderLinkID IN (" & productBuffetItemID & ") AND od.OrderStatusID IN (1,5) " _
                & " UNION Select 1 as FromLink, Sum(od.Amount) as TotalAmount From OrderDetailFront od, OrderProductLinkDetail op Where op.TransactionID = " & transID & " AND op.ComputerID = " & transComID & " AND  od.TransactionID = op.TransactionID AND od.ComputerID = op.ComputerID AND od.OrderDetailID = op.OrderDetailID AND  op.OrderLinkID IN (" & productBuffetItemID & ") AND od.OrderStatusID IN (1,5) "
        Else
            ' The non-front path reads set links from OrderSpaProductSetLinkDetail, and both paths
            ' read product links from OrderProductLinkDetail.
            strSQL = "Select 0 as FromLink, Sum(od.Amount) as TotalAmount From OrderDetail od, OrderSpaProductSetLinkDetail op Where op.TransactionID = " & transID & " AND op.ComputerID = " & transComID & " AND  od.TransactionID = op.TransactionID AND od.ComputerID = op.ComputerID AND od.OrderDetailID = op.OrderDetailID AND  op.OrderLinkID IN (" & productBuffetItemID & ") AND od.OrderStatusID IN (1,5) " _
                    & " UNION Select 1 as FromLink, Sum(od.Amount) as TotalAmount From OrderDetail od, OrderProductLinkDetail op Where op.TransactionID = " & transID & " AND op.ComputerID = " & transComID & " AND  od.TransactionID = op.TransactionID AND od.ComputerID = op.ComputerID AND od.OrderDetailID = op.OrderDetailID AND  op.OrderLinkID IN (" & productBuffetItemID & ") AND od.OrderStatusID IN (1,5) "
        End If

        rs = dbUtil.List(strSQL, objCnn)

        Dim totalAmount As Integer

        totalAmount = 0

        For i = 0 To rs.Rows.Count - 1
            ' Null sums are skipped, so a branch with no linked lines adds nothing. Each sum is
            ' converted to Integer when assigned to totalAmount.
            If IsDBNull(rs.Rows(i).Item("TotalAmount")) = False Then
                totalAmount = totalAmount + rs.Rows(i).Item("TotalAmount")
            End If
        Next i

        Return totalAmount

    End Function

    ''' <summary>
    ''' Returns the voided transaction that the given transaction was created from, with its receipt
    ''' numbers, totals, void reason, the creating staff member and the creation time. DocumentType
    ''' is always read in LangID 1.
    ''' </summary>
    Public Shared Function GetReferenceTransactionDetailFromHistory(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isReceiptByComputerID As Boolean, ByVal fSystemType As Integer) As DataTable
        Dim strSQL As String
        Dim computerIDFilter As String

        ' When receipts are numbered by computer, fSystemType 0 matches document types stored
        ' under ComputerID 0, 1 matches the closing computer of the voided transaction, and any
        ' other value adds no computer filter. Otherwise the document type is matched by ShopID.
        If (isReceiptByComputerID) Then
            If fSystemType = 0 Then
                computerIDFilter = " AND dt.ComputerID = 0 "
            ElseIf fSystemType = 1 Then
                computerIDFilter = " AND dt.ComputerID = ot.CloseComputerID "
            Else
                computerIDFilter = ""
            End If

            strSQL = "Select dt.DocumentTypeHeader, ot.TransactionID, ot.ComputerID, ot.ShopID, ReceiptYear, ReceiptMonth, ReceiptID, ot.ReceiptPayPrice, ot.ReceiptTotalAmount, s.StaffCode, s.StaffFirstName, s.StaffLastName, ot.VoidReason, h.CreateDateTime From HistoryOfCreateTransactionFromVoidTransaction h, OrderTransaction ot, DocumentType dt, Staffs s Where ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND h.FromVoidTransactionID = ot.TransactionID AND  h.FromVoidComputerID = ot.ComputerID AND h.TransactionID = " & transID & " AND h.ComputerID = " & transComID & computerIDFilter & " AND  s.StaffID = h.CreateFromStaffID "
        Else
            strSQL = "Select dt.DocumentTypeHeader, ot.TransactionID, ot.ComputerID, ot.ShopID, ReceiptYear, ReceiptMonth, ReceiptID, ot.ReceiptPayPrice, ot.ReceiptTotalAmount, s.StaffCode, s.StaffFirstName, s.StaffLastName, ot.VoidReason, h.CreateDateTime From HistoryOfCreateTransactionFromVoidTransaction h, OrderTransaction ot, DocumentType dt, Staffs s Where ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND ot.ShopID = dt.ShopID AND  h.FromVoidTransactionID = ot.TransactionID AND h.FromVoidComputerID = ot.ComputerID AND  h.TransactionID = " & transID & " AND h.ComputerID = " & transComID & " AND s.StaffID = h.CreateFromStaffID "
        End If

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Reserves up to noPrintAccount unused hot-spot accounts that match the level, price group and
    ''' minutes and have not expired. The two date arguments are concatenated without quotes, so
    ''' they must already be in SQL literal form.
    ''' </summary>
    Public Shared Function GetAndSetHotSpotUserNamePassword(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal productLevelID As Integer, ByVal priceGroupID As Integer, ByVal currentDate As String, ByVal currentDateTime As String, ByVal noMinute As Integer, ByVal noPrintAccount As Integer) As DataTable
        Dim strSQL As String
        Dim whereCon As String
        Dim rs As DataTable
        Dim i As Integer

        ' Accounts are taken in expiry order and then by WirelessID. In MySQL ascending order,
        ' null expiries come first.
        strSQL = "Select * From WirelessUserNamePassword Where ProductLevelID = " & productLevelID & " AND PriceGroupID = " & priceGroupID & " AND  NoMinute = " & noMinute & " AND Used = 0 AND ((ExpireDateTime IS NULL) OR (ExpireDateTime > " & currentDateTime & ") OR  (ExpireDateTime = " & currentDate & ")) Order by ExpireDateTime, WirelessID "
        rs = dbUtil.List(strSQL, objCnn)

        If rs.Rows.Count > 0 Then
            whereCon = ""
            For i = 0 To rs.Rows.Count - 1
                whereCon = whereCon & rs.Rows(i).Item("WirelessID") & ", "
                ' Stops once noPrintAccount IDs are collected: with noPrintAccount 2 and five
                ' rows, i = 0 and i = 1 are added, then the loop exits. A value of 0 or less still
                ' takes one ID because i = 0 already passes the test.
                If i >= noPrintAccount - 1 Then
                    Exit For
                End If
            Next i

            If whereCon <> "" Then
                whereCon = Mid(whereCon, 1, Len(whereCon) - 2)
                ' Marks only the collected IDs as Used = 1.
                strSQL = "Update WirelessUserNamePassword Set Used = 1 Where WirelessID IN (" & whereCon & ") "
                dbUtil.sqlExecute(strSQL, objCnn)
            End If
        End If

        ' The returned table is the read taken before the update and holds every matching row, not
        ' only the ones just marked.
        Return rs

    End Function


    Public Shared Function InsertNewTransactionUserNamePassword(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal transID As Integer, ByVal comID As Integer, ByVal accountID As Integer, ByVal wirelessID As Integer) As Integer
        Dim strSQL As String

        ' Copies the account's user name, password, minutes and info into the transaction before
        ' the source row is deleted, because the insert selects from that row. Both statements run
        ' on objTrans, so they commit or roll back together.
        strSQL = "Insert INTO WirelessOrderTransaction(TransactionID, ComputerID, AccountID, UserName, NetPassword, NoMinute, " _
        & " AccountInfo) Select " & transID & ", " & comID & ", " & accountID & ", UserName, NetPassword, NoMinute, AccountInfo From WirelessUserNamePassword Where WirelessID = " & wirelessID
        dbUtil.sqlExecute(strSQL, objCnn, objTrans)

        strSQL = "Delete From WirelessUserNamePassword Where WirelessID = " & wirelessID
        ' The function assigns no return value, so callers always receive 0.
        dbUtil.sqlExecute(strSQL, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Reports whether any pay type or promotion in the two comma-separated ID lists requires a
    ''' signature on the receipt.
    ''' </summary>
    Public Shared Function IsPrintSignatureForPayTypeAndPromotion(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal groupOfPayType As String, ByVal groupOfPromotion As String) As Boolean
        Dim strSQL As String
        Dim rs As DataTable

        ' Both branches already filter on PrintSignatureInReceipt = 1, so any returned row means
        ' True. Any query error, for example from an empty list producing IN (), is caught and
        ' gives False.
        strSQL = "Select PrintSignatureInReceipt From PayType Where PrintSignatureInReceipt = 1 AND TypeID IN (" & groupOfPayType & ")  UNION Select PrintSignatureInReceipt From PromotionPriceGroup Where PrintSignatureInReceipt = 1 AND PriceGroupID IN (" & groupOfPromotion & ") "

        Try
            rs = dbUtil.List(strSQL, objCnn)
            If rs.Rows.Count = 0 Then
                Return False
            End If

            If rs.Rows(0).Item("PrintSignatureInReceipt") = 1 Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function EJournal_GetEPrintReceiptDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer) As DataTable
        Dim strSQL As String

        ' Returns the stored receipt lines for one print of one receipt type, ordered by LineOrder
        ' so they come back in the sequence they were stored.
        strSQL = "Select * From EPrintReceiptDetail Where TransactionID = " & transID & " AND ComputerID = " & transComID & " AND  PrintReceiptType = " & printReceiptType & " AND PrintNo = " & printNo & " Order By LineOrder "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    Public Shared Function EJournal_GetEPrintReceiptFontType(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer) As DataTable
        Dim strSQL As String

        ' Same key as the receipt lines above, with the font settings ordered by FontType.
        strSQL = "Select * From EPrintReceiptDetailFontType Where TransactionID = " & transID & " AND ComputerID = " & transComID & " AND  PrintReceiptType = " & printReceiptType & " AND PrintNo = " & printNo & " Order By FontType "

        Return dbUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Decides the alternate receipt behaviour from the first pay-detail row only, and without an
    ''' Order By the database decides which row that is. payTypeID is always reset to 0 and is set
    ''' to that row's TypeID once a row exists.
    ''' </summary>
    Public Shared Function IsPrintOtherReceiptType(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByRef payTypeID As Integer) As Integer
        Dim strSQL As String
        Dim rs As DataTable
        Dim printOtherReceipt As Integer

        strSQL = "Select pt.* From PayDetail pd, PayType pt Where pd.TransactionID = " & transID & " AND pd.ComputerID = " & transComID & " AND pd.PayTypeID = pt.TypeID "
        rs = dbUtil.List(strSQL, objCnn)

        payTypeID = 0

        If rs.Rows.Count = 0 Then
            Return 0
        End If

        ' A pay type not flagged IsOtherReceipt returns 0 but still reports its TypeID through
        ' payTypeID.
        If rs.Rows(0).Item("IsOtherReceipt") = 0 Then
            payTypeID = CInt(rs.Rows(0).Item("TypeID"))
            Return 0
        End If

        ' Any conversion failure yields 0. payTypeID stays set when only IsPrintOtherReceipt fails
        ' to convert, because TypeID is assigned first.
        Try
            payTypeID = CInt(rs.Rows(0).Item("TypeID"))
            printOtherReceipt = CInt(rs.Rows(0).Item("IsPrintOtherReceipt"))
        Catch ex As Exception
            printOtherReceipt = 0
        End Try

        Return printOtherReceipt

    End Function

End Class
