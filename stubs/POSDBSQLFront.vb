' Stand-in for the vendor assembly POSDBSQLFront: the front POS programs' SQL functions (shop, staff, member, transaction, EJournal).
Imports System.Globalization
Imports POSMySQL.POSControl

Namespace POSDBSQLFront

    ''' <summary>Parameterised SQL for the classes below: values are passed as @p0, @p1 ... in argument order.</summary>
    Friend Class SQLParam

        Friend Shared Function Cmd(ByVal cn As MySqlConnection, ByVal tran As MySqlTransaction, ByVal sql As String, ByVal args() As Object) As MySqlCommand
            Dim c As New MySqlCommand(sql, cn, tran)
            For i As Integer = 0 To args.Length - 1
                c.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Return c
        End Function

        Friend Shared Function Query(ByVal cn As MySqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
            Return CDBUtil.FillTable(Cmd(cn, Nothing, sql, args))
        End Function

        Friend Shared Function Exec(ByVal cn As MySqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Integer
            Return Cmd(cn, Nothing, sql, args).ExecuteNonQuery()
        End Function

        ''' <summary>First column of the first row as text; "" when there is no row or it is NULL.</summary>
        Friend Shared Function Text(ByVal cn As MySqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As String
            Dim v As Object = Cmd(cn, Nothing, sql, args).ExecuteScalar()
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return v.ToString()
        End Function

        ''' <summary>The Front or the closed-transaction table of a pair, e.g. OrderTransactionFront / OrderTransaction.</summary>
        Friend Shared Function Tbl(ByVal baseName As String, ByVal fromFrontTable As Boolean) As String
            Return If(fromFrontTable, baseName & "Front", baseName)
        End Function

        ''' <summary>A quoted SQL date literal ('2024-01-31 13:05:00') as a parameter value; NULL stays NULL.</summary>
        Friend Shared Function SqlDate(ByVal literal As String) As Object
            Dim s As String = If(literal, "").Trim().Trim("'"c)
            If s = "" OrElse s.ToUpperInvariant() = "NULL" Then Return DBNull.Value
            Return s
        End Function

        ''' <summary>An ID list like "3, 7" rebuilt from integers, for IN (...).</summary>
        Friend Shared Function IntList(ByVal list As String) As String
            Return String.Join(", ", list.Split(","c).Select(Function(x) CInt(x.Trim()).ToString()))
        End Function

        ''' <summary>A string as an SQL literal, quote and backslash escaped.</summary>
        Friend Shared Function Quote(ByVal s As String) As String
            Return "'" & If(s, "").Replace("\", "\\").Replace("'", "''") & "'"
        End Function

        Friend Shared Function Num(ByVal d As Decimal) As String
            Return d.ToString(CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class POSUtilSQL

        ''' <summary>Header/footer lines of that type for the shop, in print order.</summary>
        Public Shared Function GetReceiptHeaderOrFooter(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal productLevelID As Integer, ByVal lineType As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT LineOrder, TextInLine FROM ReceiptHeaderFooter WHERE ProductLevelID = @p0 AND LineType = @p1 ORDER BY LineOrder", productLevelID, lineType)
        End Function

        Public Shared Function GetServerCurrentDateTime(ByVal db As CDBUtil, ByVal cn As MySqlConnection) As Date
            Return CDate(db.List("SELECT NOW() AS CurrentDateTime", cn).Rows(0)(0))
        End Function

        Public Shared Function GetShopCode(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal shopID As Integer) As String
            Return SQLParam.Text(cn, "SELECT ProductLevelCode FROM ProductLevel WHERE ProductLevelID = @p0", shopID)
        End Function

        Public Shared Sub InsertErrorDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal errorText As String)
            SQLParam.Exec(cn, "INSERT INTO ErrorLog (ErrorDateTime, ErrorText) VALUES (NOW(), @p0)", If(errorText, ""))
        End Sub

        Public Shared Sub UnLockAllTable(ByVal db As CDBUtil, ByVal cn As MySqlConnection)
            db.sqlExecute("UNLOCK TABLES", cn)
        End Sub

        ''' <summary>The shop's foreign currencies with the latest rate on or before the date (a quoted SQL date).</summary>
        Public Shared Function GetExchangeCurrencyDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal shopID As Integer, ByVal mysqlDate As String) As DataTable
            Return ExchangeRates(cn, shopID, mysqlDate, "")
        End Function

        ''' <summary>Same, only the currencies of the list ("3, 7").</summary>
        Public Shared Function GetExchangeCurrencyDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal shopID As Integer, ByVal mysqlDate As String, ByVal currencyIDList As String) As DataTable
            Return ExchangeRates(cn, shopID, mysqlDate, " AND r.CurrencyID IN (" & SQLParam.IntList(currencyIDList) & ")")
        End Function

        Private Shared Function ExchangeRates(ByVal cn As MySqlConnection, ByVal shopID As Integer, ByVal mysqlDate As String, ByVal condition As String) As DataTable
            Return SQLParam.Query(cn, "SELECT c.CurrencyID, c.CurrencyName, c.CurrencyShortName, r.ExchangeRate, r.MainCurrencyRatio " &
                "FROM CurrencyExchangeRate r JOIN Currency c ON c.CurrencyID = r.CurrencyID " &
                "WHERE r.ShopID = @p0 AND r.IsMainCurrency = 0" & condition & " AND r.ExchangeDate = (SELECT MAX(x.ExchangeDate) " &
                "FROM CurrencyExchangeRate x WHERE x.ShopID = r.ShopID AND x.CurrencyID = r.CurrencyID AND x.ExchangeDate <= @p1) ORDER BY c.CurrencyID",
                shopID, SQLParam.SqlDate(mysqlDate))
        End Function

        Public Shared Function GetComputerProperty(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal computerID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM ComputerName WHERE ComputerID = @p0", computerID)
        End Function

        Public Shared Function GetPrinter(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal printerID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM Printers WHERE PrinterID = @p0", printerID)
        End Function

        Public Shared Function GetCurrencyDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal currencyID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM Currency WHERE CurrencyID = @p0", currencyID)
        End Function

        ''' <summary>The shop's main currency on that date (a quoted SQL date).</summary>
        Public Shared Function GetMainCurrencyDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal shopID As Integer, ByVal mysqlDate As String) As DataTable
            Return SQLParam.Query(cn, "SELECT c.CurrencyID, IFNULL(c.CurrencyName, '') AS CurrencyName, c.CurrencyShortName, r.ExchangeRate, r.MainCurrencyRatio " &
                "FROM CurrencyExchangeRate r JOIN Currency c ON c.CurrencyID = r.CurrencyID " &
                "WHERE r.ShopID = @p0 AND r.IsMainCurrency = 1 AND r.ExchangeDate <= @p1 ORDER BY r.ExchangeDate DESC LIMIT 1", shopID, SQLParam.SqlDate(mysqlDate))
        End Function

        ''' <summary>The change (main-currency amount) given in the currency paid: converted with that currency's latest
        ''' rate unless it is a main currency; empty when the currency is unknown.</summary>
        Public Shared Function CreateCashChangeByCurrenyList(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal cashChange As Decimal, ByVal currencyID As Integer) As List(Of POSTypeClass.Data_CashChangeByCurrency)
            Dim result As New List(Of POSTypeClass.Data_CashChangeByCurrency)
            Dim dt As DataTable = SQLParam.Query(cn, "SELECT IFNULL(c.CurrencyName, '') AS CurrencyName, r.ExchangeRate, r.MainCurrencyRatio, r.IsMainCurrency " &
                "FROM Currency c LEFT JOIN CurrencyExchangeRate r ON r.CurrencyID = c.CurrencyID WHERE c.CurrencyID = @p0 ORDER BY r.ExchangeDate DESC LIMIT 1", currencyID)
            If dt.Rows.Count = 0 Then Return result
            Dim r As DataRow = dt.Rows(0)
            Dim change As New POSTypeClass.Data_CashChangeByCurrency
            change.szCurrencyName = r("CurrencyName")
            change.fCashChange = cashChange
            If Not IsDBNull(r("ExchangeRate")) AndAlso r("IsMainCurrency") = 0 AndAlso r("ExchangeRate") <> 0 Then
                change.fCashChange = cashChange * r("MainCurrencyRatio") / r("ExchangeRate")
            End If
            result.Add(change)
            Return result
        End Function

    End Class

    Public Class POSMemberStaff

        Public Shared Function GetStaffDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal staffID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM Staffs WHERE StaffID = @p0", staffID)
        End Function

        Public Shared Function GetMemberDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal memberID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM Members WHERE MemberID = @p0", memberID)
        End Function

        ''' <summary>The member with the province name in that language.</summary>
        Public Shared Function GetMemberFullDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal memberID As Integer, ByVal langID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT m.*, p.ProvinceName FROM Members m LEFT JOIN Provinces p ON p.ProvinceID = m.MemberProvince AND p.LangID = @p1 " &
                "WHERE m.MemberID = @p0", memberID, langID)
        End Function

        Public Shared Function GetMemberGroupNameFromMemberID(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal memberID As Integer) As String
            Return SQLParam.Text(cn, "SELECT g.MemberGroupName FROM Members m JOIN MemberGroup g ON g.MemberGroupID = m.MemberGroupID WHERE m.MemberID = @p0", memberID)
        End Function

        Public Shared Function GetMemberCodeFromMemberID(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal memberID As Integer) As String
            Return SQLParam.Text(cn, "SELECT MemberCode FROM Members WHERE MemberID = @p0", memberID)
        End Function

    End Class

    Public Class POSManageTransaction

        Private Const WhereTrans As String = " WHERE TransactionID = @p0 AND ComputerID = @p1"

        ''' <summary>The transaction row from OrderTransactionFront (fromFrontTable) or OrderTransaction.</summary>
        Public Shared Function GetTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM " & SQLParam.Tbl("OrderTransaction", fromFrontTable) & WhereTrans, transID, transComID)
        End Function

        Public Shared Function GetDepositTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM DepositTransaction" & WhereTrans, transID, transComID)
        End Function

        ''' <summary>Gives the transaction the next receipt number of its shop, doc type, year (displayYear) and month,
        ''' inside the caller's transaction; a transaction already numbered keeps its number. Returns the receipt number text.</summary>
        Public Shared Function InsertReceiptHeader(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal tran As MySqlTransaction, ByVal transID As Integer, ByVal transComID As Integer, ByVal displayYear As Integer, ByVal frontSystemType As Integer, ByVal autoCloseTransactionAfterPaid As Integer, ByVal shopID As Integer, ByVal docType As Integer, ByVal programProperty29 As Integer, ByVal flag As Boolean) As String
            Dim args() As Object = {transID, transComID, docType, shopID, displayYear}
            Dim selectSql As String = "SELECT ReceiptYear, ReceiptMonth, ReceiptID FROM ReceiptHeader" & WhereTrans & " AND DocType = @p2"
            Dim dt As DataTable = CDBUtil.FillTable(SQLParam.Cmd(cn, tran, selectSql, args))
            If dt.Rows.Count = 0 Then
                SQLParam.Cmd(cn, tran, "INSERT INTO ReceiptHeader (TransactionID, ComputerID, DocType, ShopID, ReceiptYear, ReceiptMonth, ReceiptID, InsertDateTime) " &
                    "SELECT @p0, @p1, @p2, @p3, @p4, MONTH(NOW()), IFNULL(MAX(ReceiptID), 0) + 1, NOW() FROM ReceiptHeader " &
                    "WHERE ShopID = @p3 AND DocType = @p2 AND ReceiptYear = @p4 AND ReceiptMonth = MONTH(NOW())", args).ExecuteNonQuery()
                dt = CDBUtil.FillTable(SQLParam.Cmd(cn, tran, selectSql, args))
            End If
            Dim header As Object = SQLParam.Cmd(cn, tran, "SELECT DocumentTypeHeader FROM DocumentType WHERE DocumentTypeID = @p2 AND ComputerID = @p1 AND LangID = 1", args).ExecuteScalar()
            Dim r As DataRow = dt.Rows(0)
            Return pRoMiSeUtil.pRoMiSeUtil.GetReceiptHeader(If(header Is Nothing OrElse IsDBNull(header), "", header.ToString()), r("ReceiptYear"), r("ReceiptMonth"), r("ReceiptID"))
        End Function

        Public Shared Function ListDepositOtherIncomeDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
            Return OtherIncomeDetail(cn, "DepositOrderOtherIncome", transID, transComID)
        End Function

        Public Shared Function ListOtherIncomeDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
            Return OtherIncomeDetail(cn, SQLParam.Tbl("OrderOtherIncome", fromFrontTable), transID, transComID)
        End Function

        Private Shared Function OtherIncomeDetail(ByVal cn As MySqlConnection, ByVal tableName As String, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT o.DisplayName, o.IsDefaultIncome, t.IncomeID, t.Income, t.IncomeVAT, t.IncomeAmount, t.IncomeStatus " &
                "FROM " & tableName & " t JOIN OtherIncome o ON o.IncomeID = t.IncomeID WHERE t.TransactionID = @p0 AND t.ComputerID = @p1 ORDER BY t.IncomeID",
                transID, transComID)
        End Function

        ''' <summary>The shortest buffet time (minutes) of the buffet products ordered; buffetTime (the shop's) for products
        ''' without their own time and when none is ordered. payTypeIDList is not used: times do not depend on the pay type here.</summary>
        Public Shared Function GetMinBuffetTimeInEachBuffetProduct(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal payTypeIDList As String, ByVal buffetTime As Integer, ByVal fromFrontTable As Boolean) As Integer
            Dim minTime As String = SQLParam.Text(cn, "SELECT MIN(IF(b.BuffetTime > 0, b.BuffetTime, @p2)) FROM " & SQLParam.Tbl("OrderDetail", fromFrontTable) & " od " &
                "JOIN ProductBuffetSetting b ON b.ProductBuffetID = od.ProductID WHERE od.TransactionID = @p0 AND od.ComputerID = @p1 AND od.Deleted = 0",
                transID, transComID, buffetTime)
            Return If(minTime = "", buffetTime, CInt(minTime))
        End Function

        ''' <summary>The open time of the transaction (its sale date when not set).</summary>
        Public Shared Function GetOpenTableTime(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As Date
            Dim dt As DataTable = SQLParam.Query(cn, "SELECT IFNULL(OpenTime, SaleDate) AS OpenTime FROM " & SQLParam.Tbl("OrderTransaction", fromFrontTable) & WhereTrans, transID, transComID)
            If dt.Rows.Count = 0 Then Return Nothing
            Return CDate(dt.Rows(0)("OpenTime"))
        End Function

        Public Shared Function GetTableName(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal tableID As Integer) As String
            Return SQLParam.Text(cn, "SELECT TableName FROM TableNo WHERE TableID = @p0", tableID)
        End Function

        ''' <summary>The member of the transaction (MemberDiscountID); an empty customer when there is none.</summary>
        Public Shared Function SetCustomerDetailData(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As POSTypeClass.CustomerDetail_Data
            Dim customer As New POSTypeClass.CustomerDetail_Data
            Dim dt As DataTable = SQLParam.Query(cn, "SELECT m.MemberID, m.MemberCode, m.MemberFirstName, m.MemberLastName FROM " &
                SQLParam.Tbl("OrderTransaction", fromFrontTable) & " t JOIN Members m ON m.MemberID = t.MemberDiscountID " &
                "WHERE t.TransactionID = @p0 AND t.ComputerID = @p1", transID, transComID)
            If dt.Rows.Count > 0 Then
                customer.iMemberID = dt.Rows(0)("MemberID")
                customer.szMemberCode = dt.Rows(0)("MemberCode")
                customer.szCustomerFullName = Trim(dt.Rows(0)("MemberFirstName") & " " & dt.Rows(0)("MemberLastName"))
            End If
            Return customer
        End Function

        Public Shared Function PTT_TransactionHasRedeemLoyalty(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As Boolean
            Return SQLParam.Text(cn, "SELECT COUNT(*) FROM LoyaltyRedeemDetail" & WhereTrans & " AND RedeemPoint <> 0", transID, transComID) <> "0"
        End Function

        Public Shared Function TELROMEX_TransactionHasLoyaltyCard(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As Boolean
            Return SQLParam.Text(cn, "SELECT COUNT(*) FROM " & SQLParam.Tbl("OrderLoyaltyCard", fromFrontTable) & WhereTrans, transID, transComID) <> "0"
        End Function

        Public Shared Function TELROMEX_GetVSmartLoyaltyCardDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM " & SQLParam.Tbl("VSmartLoyaltyCardDetail", fromFrontTable) & WhereTrans, transID, transComID)
        End Function

        Public Shared Function TELROMEX_GetOrderLoyaltyCard(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal fromFrontTable As Boolean) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM " & SQLParam.Tbl("OrderLoyaltyCard", fromFrontTable) & WhereTrans, transID, transComID)
        End Function

    End Class

    Public Class POSManageTransactionHistory

        Public Shared Function GetLastRePrintBill(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM HistoryOfPrintBillDetail WHERE TransactionID = @p0 AND ComputerID = @p1 AND FrontFunctionID = 5 ORDER BY PrintDateTime DESC LIMIT 1", transID, transComID)
        End Function

        ''' <summary>The create-from-void history row; that table holds only this history type (29), so historyTypeID selects nothing more.</summary>
        Public Shared Function GetCreateTransactionFromVoidDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal historyTypeID As Integer) As DataTable
            Return SQLParam.Query(cn, "SELECT * FROM HistoryOfCreateTransactionFromVoidTransaction WHERE TransactionID = @p0 AND ComputerID = @p1", transID, transComID)
        End Function

    End Class

    Public Class POSManagePriceAndDiscountSQL

        Public Shared Function GetPromotionNameInDepositOrderPromotionDetailForDisplaySummary(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String) As DataTable
            Return PromotionSummary(cn, "DepositOrderPromotionDiscountDetail", transID, transComID, groupOfOrderID)
        End Function

        Public Shared Function GetPromotionNameInOrderPromotionDetailForDisplaySummary(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String, ByVal fromFrontTable As Boolean) As DataTable
            Return PromotionSummary(cn, SQLParam.Tbl("OrderPromotionDiscountDetail", fromFrontTable), transID, transComID, groupOfOrderID)
        End Function

        ''' <summary>Discount per promotion, type and other-discount percent, in calculation order.</summary>
        Private Shared Function PromotionSummary(ByVal cn As MySqlConnection, ByVal tableName As String, ByVal transID As Integer, ByVal transComID As Integer, ByVal groupOfOrderID As String) As DataTable
            Dim condition As String = If(groupOfOrderID = "", "", " AND opd.OrderDetailID IN (" & SQLParam.IntList(groupOfOrderID) & ")")
            Return SQLParam.Query(cn, "SELECT IFNULL(pp.PromotionPriceName, '') AS PromotionPriceName, opd.PriceGroupID, opd.TypeID, opd.OtherPercentDiscount, " &
                "opd.CalculateOrder, IFNULL(pp.AmountType, 0) AS AmountType, SUM(opd.DiscountPrice) AS DiscountPrice, pp.TypeID AS PromoTypeID " &
                "FROM " & tableName & " opd LEFT JOIN PromotionPriceGroup pp ON pp.PriceGroupID = opd.PriceGroupID " &
                "WHERE opd.TransactionID = @p0 AND opd.ComputerID = @p1" & condition &
                " GROUP BY opd.PriceGroupID, opd.TypeID, opd.OtherPercentDiscount, opd.CalculateOrder, pp.PromotionPriceName, pp.AmountType, pp.TypeID " &
                "ORDER BY opd.CalculateOrder, opd.OtherPercentDiscount", transID, transComID)
        End Function

    End Class

    ''' <summary>Electronic journal: one summary row per transaction, its print times, and the printed lines and fonts
    ''' per print (PrintReceiptType, PrintNo). Date arguments are quoted SQL literals.</summary>
    Public Class POSEJournalSQL

        Private Const WhereTrans As String = " WHERE TransactionID = @p0 AND ComputerID = @p1"
        Private Const WherePrint As String = WhereTrans & " AND PrintReceiptType = @p2 AND PrintNo = @p3"

        Public Shared Sub DeleteReceiptInEReceiptTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer)
            SQLParam.Exec(cn, "DELETE FROM EPrintReceiptTransactionDetail" & WhereTrans, transID, transComID)
        End Sub

        Public Shared Sub SaveReceiptInEReceiptTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal shopID As Integer, ByVal paidTime As String, ByVal saleDate As String, ByVal receiptNo As String, ByVal totalAmount As Decimal, ByVal retailPrice As Decimal, ByVal discount As Decimal, ByVal transactionVAT As Decimal, ByVal priceExcludeVAT As Decimal, ByVal serviceCharge As Decimal, ByVal serviceChargeVAT As Decimal, ByVal grandTotal As Decimal, ByVal docType As Integer, ByVal updateDateTime As String)
            SQLParam.Exec(cn, "INSERT INTO EPrintReceiptTransactionDetail (TransactionID, ComputerID, ShopID, PaidTime, SaleDate, ReceiptNo, TotalAmount, " &
                "RetailPrice, Discount, TransactionVAT, PriceExcludeVAT, ServiceCharge, ServiceChargeVAT, GrandTotal, DocType, InsertDate, UpdateDate) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p15)",
                transID, transComID, shopID, SQLParam.SqlDate(paidTime), SQLParam.SqlDate(saleDate), If(receiptNo, ""), totalAmount, retailPrice, discount,
                transactionVAT, priceExcludeVAT, serviceCharge, serviceChargeVAT, grandTotal, docType, SQLParam.SqlDate(updateDateTime))
        End Sub

        ''' <summary>printType 0 print, 1 reprint, 2 void.</summary>
        Public Shared Sub SaveReceiptInEReceiptPrintTime(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal shopID As Integer, ByVal printType As Integer, ByVal printNo As Integer, ByVal printDateTime As String)
            SQLParam.Exec(cn, "INSERT INTO EPrintReceiptPrintTime (TransactionID, ComputerID, ShopID, PrintReceiptType, PrintNo, PrintDateTime) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", transID, transComID, shopID, printType, printNo, SQLParam.SqlDate(printDateTime))
        End Sub

        Public Shared Sub UpdateNoOfReprintBillInEReceiptTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal noOfReprint As Integer, ByVal updateDateTime As String)
            UpdateColumn(cn, "NoOfReprint", transID, transComID, noOfReprint, updateDateTime)
        End Sub

        Public Shared Sub UpdateVoidReceiptInEReceiptTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isVoid As Integer, ByVal updateDateTime As String)
            UpdateColumn(cn, "IsVoid", transID, transComID, isVoid, updateDateTime)
        End Sub

        Public Shared Sub UpdateHasTELROMEXRedeemReceiptInEReceiptTransactionDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal flag As Integer, ByVal updateDateTime As String)
            UpdateColumn(cn, "HasTELROMEXRedeemReceipt", transID, transComID, flag, updateDateTime)
        End Sub

        Private Shared Sub UpdateColumn(ByVal cn As MySqlConnection, ByVal columnName As String, ByVal transID As Integer, ByVal transComID As Integer, ByVal value As Integer, ByVal updateDateTime As String)
            SQLParam.Exec(cn, "UPDATE EPrintReceiptTransactionDetail SET " & columnName & " = @p2, UpdateDate = @p3" & WhereTrans,
                transID, transComID, value, SQLParam.SqlDate(updateDateTime))
        End Sub

        Public Shared Sub DeleteReceiptInEReceiptDetail(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer)
            SQLParam.Exec(cn, "DELETE FROM EPrintReceiptDetail" & WherePrint, transID, transComID, printReceiptType, printNo)
        End Sub

        Public Shared Sub DeleteReceiptInEReceiptFontType(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer)
            SQLParam.Exec(cn, "DELETE FROM EPrintReceiptDetailFontType" & WherePrint, transID, transComID, printReceiptType, printNo)
        End Sub

        ''' <summary>One VALUES tuple for EPrintReceiptDetailFontType (see SaveReceiptInEReceiptFontTypeInGroup).</summary>
        Public Shared Function StringForSaveReceiptInEReceiptFontType(ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer, ByVal fontType As Integer, ByVal fontText As String) As String
            Return "(" & transID & ", " & transComID & ", " & printReceiptType & ", " & printNo & ", " & fontType & ", " & SQLParam.Quote(fontText) & ")"
        End Function

        ''' <summary>Inserts the tuples ("(...), (...)") of StringForSaveReceiptInEReceiptFontType.</summary>
        Public Shared Sub SaveReceiptInEReceiptFontTypeInGroup(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal valuesList As String)
            db.sqlExecute("INSERT INTO EPrintReceiptDetailFontType (TransactionID, ComputerID, PrintReceiptType, PrintNo, FontType, FontName) VALUES " & valuesList, cn)
        End Sub

        ''' <summary>One VALUES tuple for EPrintReceiptDetail (see SaveReceiptInEReceiptDetailInGroup).</summary>
        Public Shared Function StringForSaveReceiptInEReceiptDetail(ByVal transID As Integer, ByVal transComID As Integer, ByVal printReceiptType As Integer, ByVal printNo As Integer, ByVal lineNo As Integer, ByVal leftText As String, ByVal centerText As String, ByVal rightText As String, ByVal nameText As String, ByVal lineType As Integer, ByVal isUnderLine As Integer, ByVal fontType As Integer, ByVal startPosition As Decimal, ByVal endPosition As Decimal, ByVal noNewLineAfterPrint As Integer) As String
            Return "(" & transID & ", " & transComID & ", " & printReceiptType & ", " & printNo & ", " & lineNo & ", " &
                SQLParam.Quote(leftText) & ", " & SQLParam.Quote(centerText) & ", " & SQLParam.Quote(rightText) & ", " & SQLParam.Quote(nameText) & ", " &
                lineType & ", " & isUnderLine & ", " & fontType & ", " & SQLParam.Num(startPosition) & ", " & SQLParam.Num(endPosition) & ", " & noNewLineAfterPrint & ")"
        End Function

        ''' <summary>Inserts the tuples of StringForSaveReceiptInEReceiptDetail.</summary>
        Public Shared Sub SaveReceiptInEReceiptDetailInGroup(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal valuesList As String)
            db.sqlExecute("INSERT INTO EPrintReceiptDetail (TransactionID, ComputerID, PrintReceiptType, PrintNo, LineOrder, LeftText, CenterText, RightText, " &
                "NameText, LineType, IsUnderLine, FontType, StartPosition, EndPosition, NoNewLineAfterPrint) VALUES " & valuesList, cn)
        End Sub

    End Class

    Public Class POSProductSQL

        ''' <summary>The product groups linked to the shop, e.g. "3, 7"; "" when none.</summary>
        Public Shared Function GetProductGroupFromProductLevelLinkGroup(ByVal db As CDBUtil, ByVal cn As MySqlConnection, ByVal shopID As Integer) As String
            Dim dt As DataTable = SQLParam.Query(cn, "SELECT ProductGroupID FROM ProductLevelLinkGroup WHERE ProductLevelID = @p0 ORDER BY ProductGroupID", shopID)
            Return String.Join(", ", dt.Rows.Cast(Of DataRow)().Select(Function(r) r("ProductGroupID").ToString()))
        End Function

    End Class

    ' Containers the library only imports.
    Public Class POSReportSQL
    End Class

    Public Class PrintReceiptSQL
    End Class

    Public Class POSManageTransactionPoint
    End Class

    Public Class POSSumRealTimeReport
    End Class

    Public Class POSDBSQLClass
    End Class

    Public Class DBSQLFront
    End Class

End Namespace
