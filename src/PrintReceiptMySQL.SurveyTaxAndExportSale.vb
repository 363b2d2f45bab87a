' Builds and runs MySQL statements through a CDBUtil helper on a caller-supplied connection to
' read or update data used when printing receipts, such as header and footer lines, document-type
' headers, survey settings, export-sale totals and redeem details. Each shared function builds its
' SQL text by joining its arguments straight into the string. It then passes that text to
' dbUtil.List for reads or to dbUtil.sqlExecute for writes. No state is kept between calls, so
' they can run in any order. Some readers catch any exception and return an empty DataTable, so
' callers see no rows instead of an error; the others let exceptions reach the caller.
Imports POSMySQL.POSControl

Partial Friend Class PrintReceiptMySQL


    ''' <summary>
    ''' Both group arguments are placed inside IN (...) as they are, so callers pass comma-separated
    ''' lists such as "1,2". An empty list gives "IN ()", which MySQL rejects, and the Catch then
    ''' returns an empty table. Rows come back ordered by price group, then line type, then line
    ''' order, ready to print in sequence.
    ''' </summary>
    Public Shared Function GetPromotionHeaderFooter(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal groupOfPriceGroupID As String, ByVal groupOfLineType As String) As DataTable
        Dim sql As String = "Select * From ReceiptPromotionHeaderFooter Where LineType IN (" & groupOfLineType & ") AND PriceGroupID IN (" & groupOfPriceGroupID & ") Order By PriceGroupID, LineType, LineOrder "
        Try
            Return dbUtil.List(sql, objCnn)
        Catch ex As Exception
            Return New DataTable
        End Try

    End Function
    ''' <summary>
    ''' fromFrontTable picks OrderTransactionFront or OrderTransaction. CloseComputerID is then set
    ''' on the rows that match both the transaction ID and the computer ID. There is no Try, so a
    ''' database error reaches the caller, and the result is whatever sqlExecute returns.
    ''' </summary>
    Public Shared Function SetCloseComputerIDForSyreBexPrintBillDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean, ByVal closeComID As Integer) As Integer
        Dim sql As String
        Dim tableName As String
        If fromFrontTable = True Then
            tableName = "OrderTransactionFront"
        Else
            tableName = "OrderTransaction"
        End If

        sql = "Update " & tableName & " Set CloseComputerID = " & closeComID & " Where TransactionID = " & transID & " AND ComputerID = " & transComID


        Return dbUtil.sqlExecute(sql, objCnn)

    End Function
    Public Shared Function GetLoyaltyCardHeaderFooter(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal lineType As Integer) As DataTable
        ' lineType is compared with the IsFooter column, so the caller's value selects rows by
        ' that flag; the lines come back in LineOrder.
        Dim sql As String = "Select * From VSmart_Footer Where IsFooter = " & lineType & " Order By LineOrder "

        Return dbUtil.List(sql, objCnn)

    End Function
    Public Shared Function GetEDCRedeemInfo(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
        Dim sql As String
        ' The comma join pairs each redeem row with the payment row of the same transaction and
        ' computer, adding the card issuer name and card number. If a transaction has several
        ' payment rows, each redeem row is repeated once for each of them.
        sql = "Select r.*, p.EDC_CardIssueName, p.EDC_CreditCardNo From EDC_RedeemInfo r, EDC_PaymentInfo p Where p.TransactionID = " & transID & " AND p.ComputerID = " & transComID & " AND " & _
            " p.TransactionID = r.TransactionID AND p.ComputerID = r.ComputerID "

        Return dbUtil.List(sql, objCnn)
    End Function

    Public Shared Function GetPickTransactionReceiptNo(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As String
        Dim dt As DataTable

        ' The left join keeps the pick-detail row even when no Thai-language (LangID 1) document
        ' type matches the doc type and closing computer; DocumentTypeHeader is then null.
        Dim sql As String = "Select dt.DocumentTypeHeader, p.ReceiptYear, p.ReceiptMonth, p.ReceiptID From PickTransactionDetail p " & _
            "LEFT OUTER JOIN DocumentType dt ON dt.DocumentTypeID = p.DocType AND dt.ComputerID = p.CloseComputerID AND dt.LangID = 1 " & _
            "Where p.TransactionID = " & transID & " AND p.ComputerID = " & transComID

        dt = dbUtil.List(sql, objCnn)

        If dt.Rows.Count = 0 Then
            Return ""
        End If

        ' A null header is replaced with an empty string in the DataTable before formatting, so
        ' GetReceiptHeader always gets a string. Only the first row is used if several match.
        If IsDBNull(dt.Rows(0)("DocumentTypeHeader")) Then
            dt.Rows(0)("DocumentTypeHeader") = ""
        End If
        Return pRoMiSeUtil.pRoMiSeUtil.GetReceiptHeader(dt.Rows(0)("DocumentTypeHeader"), dt.Rows(0)("ReceiptYear"), dt.Rows(0)("ReceiptMonth"), dt.Rows(0)("ReceiptID"))

    End Function
    Public Shared Function UpdateCancelForCreateFullTaxInEReceiptTransactionDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isCancelForCreateFullTax As Integer, ByVal updateDate As String) As Integer
        Dim sql As String

        ' updateDate is joined without quotes, so the caller must pass a ready SQL expression,
        ' such as a quoted date literal or a function call; a bare date text would break the
        ' statement.
        sql = "Update EPrintReceiptTransactionDetail Set IsCancelForCreateFullTax = " & isCancelForCreateFullTax & ", UpdateDate = " & updateDate & " Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sql, objCnn)
    End Function
    Public Shared Function GetQRSurveyConfig(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal shopID As Integer) As DataTable
        ' shopID is matched against ProductLevelID in the link table, so every setting linked to
        ' that shop is returned.
        Dim sql As String = "Select c.* From QRSurvey_ConfigSetting c, QRSurvey_ShopLink s Where c.SettingID = s.SettingID AND s.ProductLevelID = " & shopID & " "
        Try
            Return dbUtil.List(sql, objCnn)
        Catch ex As Exception
            Return New DataTable
        End Try
    End Function
    Public Shared Function GetQRSurveyConfigForFullLoop(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection) As DataTable
        Dim sql As String = "Select * From QRSurveyFullLoop_ConfigSetting "
        Try
            Return dbUtil.List(sql, objCnn)
        Catch ex As Exception
            Return New DataTable
        End Try
    End Function
    Public Shared Function GetQRSurveyShopCodeForFullLoop(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal shopID As Integer) As String
        Dim sql As String = "Select * From QRSurveyFullLoop_ShopCode Where ProductLevelID = " & shopID & " "
        Dim dt As DataTable
        Try
            dt = dbUtil.List(sql, objCnn)
        Catch ex As Exception
            dt = New DataTable
        End Try
        ' An empty string covers three cases: the query failed, the shop has no row, or ShopCode
        ' is null. Otherwise the first row's code is returned.
        If dt.Rows.Count() = 0 Then
            Return ""
        End If

        If IsDBNull(dt.Rows(0)("ShopCode")) Then
            Return ""
        End If

        Return dt.Rows(0)("ShopCode")

    End Function
    Public Shared Function GetReceiptDocTypeHeader(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal docType As Integer, ByVal closeComID As Integer) As String
        ' The lookup is fixed to ShopID 0 and LangID 1. It returns an empty string when no row
        ' matches or the header is null, and a query error is not caught.
        Dim sql As String = "Select DocumentTypeHeader From DocumentType Where ComputerID = " & closeComID & " AND ShopID = 0 AND DocumentTypeID = " & docType & " AND LangID = 1 "
        Dim dt As DataTable = dbUtil.List(sql, objCnn)

        If dt.Rows.Count() = 0 Then
            Return ""
        End If

        If IsDBNull(dt.Rows(0)("DocumentTypeHeader")) Then
            Return ""
        End If

        Return dt.Rows(0)("DocumentTypeHeader")

    End Function
    Public Shared Function GetSCDDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
        ' Rows are ordered by SCDID so they print in a stable order; a failed query gives an empty
        ' table.
        Dim sql As String = "Select * From SCDDiscount_Detail Where ComputerID = " & transComID & " AND TransactionID = " & transID & " Order By SCDID "
        Try
            Return dbUtil.List(sql, objCnn)
        Catch ex As Exception
            Return New DataTable
        End Try

    End Function
    Public Shared Function GetAOTRCCode(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal forTransStatus As Integer) As String
        ' forTransStatus picks the row for one TransactionStatusID, so one transaction can hold a
        ' different RCCode for each status. A failed query, no row or a null code all give an
        ' empty string.
        Dim sql As String = "Select * From ExportSaleToAOT_RCForTransaction Where TransactionID = " & transID & " AND ComputerID = " & transComID & " AND TransactionStatusID = " & forTransStatus
        Dim dt As DataTable
        Try
            dt = dbUtil.List(sql, objCnn)
        Catch ex As Exception
            dt = New DataTable
        End Try
        If dt.Rows.Count() = 0 Then
            Return ""
        End If
        If IsDBNull(dt.Rows(0)("RCCode")) Then
            Return ""
        End If

        Return dt.Rows(0)("RCCode")
    End Function
    ''' <summary>
    ''' Writes the totals computed by the caller back to OrderTransactionFront only. Str puts a
    ''' leading space before positive values, for example Str(12.5D) gives " 12.5", which SQL
    ''' accepts after the equals sign.
    ''' </summary>
    Public Shared Function SetTransactionVATWhenPrintBillDetailForCalculateExportData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal transVATable As Decimal, ByVal transVAT As Decimal, ByVal discount As Decimal, ByVal salePrice As Decimal, ByVal totalAmount As Decimal, ByVal vatPercent As Decimal, ByVal serviceChargePercent As Decimal) As Integer
        Dim sql As String

        ' Decimals are joined into the text with Str, which always writes a dot as the decimal
        ' separator. ReceiptPayPrice is given the same value as ReceiptSalePrice.
        sql = "Update OrderTransactionFront Set TransactionVAT = " & Str(transVAT) & ", TransactionVATAble = " & Str(transVATable) & ", ReceiptDiscount = " & Str(discount) & ", " & _
            "ReceiptSalePrice = " & Str(salePrice) & ", ReceiptPayPrice = " & Str(salePrice) & ", ReceiptTotalAmount = " & Str(totalAmount) & ", VATPercent = " & Str(vatPercent) & ", ServiceChargePercent = " & Str(serviceChargePercent) & " " & _
            "Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sql, objCnn)
    End Function
    Public Shared Function GetPromotionNameInExportSaleOrderPromotionDetailForDisplaySummary(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String, ByVal isTempTable As Boolean, ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType) As DataTable
        Dim field As String
        Dim tableName As String
        Dim condition As String
        If isTempTable = True Then
            tableName = "OrderPromotionDiscountDetailFront"
        Else
            tableName = "OrderPromotionDiscountDetail"
        End If
        ' The same order filter is added to both subqueries, so the live discounts and the export
        ' rows are limited to the same order lines. An empty list drops the filter and covers the
        ' whole transaction.
        If groupOfOrderID = "" Then
            condition = " "
        Else
            condition = " AND opd.OrderDetailID IN (" & groupOfOrderID & ") "
        End If
        ' For the Philippines_SCDDiscount form, the returned DiscountPrice column holds the
        ' export's before-VAT sum instead of the summed live discount, so the receipt shows
        ' net-of-VAT amounts.
        If printReceiptForm = ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount Then
            field = "es.Sale_DiscountPriceBeforeVAT"
        Else
            field = "opd.DiscountPrice"
        End If


        ' The first subquery also groups by OtherPercentDiscount and CalculateOrder, so one price
        ' group and type can give several rows that each carry the same export totals. The inner
        ' join drops promotions with no export row.
        Dim sql As String = "Select pp.PromotionPriceName, opd.PriceGroupID, opd.TypeID, opd.OtherPercentDiscount, opd.CalculateOrder,  pp.AmountType, " & field & " as DiscountPrice, pp.TypeID as PromoTypeID,  es.Sale_DiscountPriceBeforeVAT, es.Sale_DiscountPriceVAT, es.Sale_DiscountPrice " & _
            "From (Select opd.PriceGroupID, opd.TypeID, opd.OtherPercentDiscount, opd.CalculateOrder, Sum(opd.DiscountPrice) as DiscountPrice  From " & tableName & " opd Where opd.TransactionID = " & transID & " AND opd.ComputerID = " & transComID & condition & " Group By opd.TypeID, opd.OtherPercentDiscount, opd.CalculateOrder, opd.PriceGroupID) opd " & _
            "INNER JOIN  (Select opd.PriceGroupID, opd.TypeID, Sum(opd.DiscountPriceBeforeVAT) as Sale_DiscountPriceBeforeVAT,  Sum(opd.DiscountPriceVAT) as Sale_DiscountPriceVAT, Sum(opd.DiscountPrice) as Sale_DiscountPrice From Export_Sale_OrderPromotionDiscountDetail opd Where opd.TransactionID = " & transID & " AND opd.ComputerID = " & transComID & condition & " Group By opd.TypeID, opd.PriceGroupID) es " & _
            "ON opd.PriceGroupID = es.PriceGroupID AND opd.TypeID = es.TypeID  LEFT OUTER JOIN PromotionPriceGroup pp " & _
            "ON opd.PriceGroupID = pp.PriceGroupID Order by opd.CalculateOrder, opd.OtherPercentDiscount "

        ' PromotionPriceName is null for price groups missing from PromotionPriceGroup because of
        ' the left join. A query error is not caught here.
        Return dbUtil.List(sql, objCnn)
    End Function

    Public Shared Function GetExportSaleOrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
        Dim sql As String
        ' Returns every export order-detail row of the transaction, in no set order; errors reach
        ' the caller.
        sql = "Select * From Export_Sale_OrderDetail Where TransactionID = " & transID & " AND ComputerID = " & transComID

        Return dbUtil.List(sql, objCnn)
    End Function

End Class
