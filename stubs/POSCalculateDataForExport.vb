' Stand-in for the vendor assembly POSCalculateDataForExport: per-line sale figures (VAT, service charge, SCD exemption) kept for export.
Namespace POSCalculateDataForExport

    ''' <summary>
    ''' Fills Export_Sale_OrderDetail and Export_Sale_OrderPromotionDiscountDetail for one transaction.
    ''' Prices with VATType &lt;&gt; 0 include VAT at the transaction's VATPercent; the service charge is
    ''' ServiceChargePercent of the sale price. When the transaction has an SCDDiscount_Detail row, each
    ''' discounted VAT line is a senior-citizen line: its VAT is exempt and its discount carries no VAT.
    ''' </summary>
    Public Class POSCalculateDataForExport

        Public Shared Function CalculateDataForExportForOneTransaction(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal isFromFrontTable As Boolean, ByRef errorMsg As String) As Boolean
            ' Lines of the transaction: OrderDetailID, VATType, Retail (price before discount), Sale (price after discount), VAT and service charge percent.
            Dim lines, promotionTable, transTable As String
            If isFromFrontTable Then
                lines = "SELECT od.OrderDetailID, odpc.VATType, odpc.FoodRetailPrice AS Retail, odpc.CalculatePrice AS Sale, ot.VATPercent, ot.ServiceChargePercent" &
                    " FROM OrderDetailFront od JOIN OrderDetailPriceCalculateTemp odpc ON odpc.TransactionID = od.TransactionID AND odpc.ComputerID = od.ComputerID AND odpc.OrderID = od.OrderDetailID"
                promotionTable = "OrderPromotionDiscountDetailFront"
                transTable = "OrderTransactionFront"
            Else
                lines = "SELECT od.OrderDetailID, od.VATType, odd.TotalRetailPrice AS Retail, odd.SalePrice AS Sale, ot.VATPercent, ot.ServiceChargePercent" &
                    " FROM OrderDetail od JOIN OrderDiscountDetail odd ON odd.TransactionID = od.TransactionID AND odd.ComputerID = od.ComputerID AND odd.OrderDetailID = od.OrderDetailID"
                promotionTable = "OrderPromotionDiscountDetail"
                transTable = "OrderTransaction"
            End If
            lines &= " JOIN " & transTable & " ot ON ot.TransactionID = od.TransactionID AND ot.ComputerID = od.ComputerID WHERE od.TransactionID = @p0 AND od.ComputerID = @p1"
            Try
                POSDBSQLFront.SQLParam.Exec(cn, "DELETE FROM Export_Sale_OrderDetail WHERE TransactionID = @p0 AND ComputerID = @p1", tid, cid)
                POSDBSQLFront.SQLParam.Exec(cn, "DELETE FROM Export_Sale_OrderPromotionDiscountDetail WHERE TransactionID = @p0 AND ComputerID = @p1", tid, cid)
                ' R = VAT share of a VAT-including amount.
                POSDBSQLFront.SQLParam.Exec(cn, "INSERT INTO Export_Sale_OrderDetail (TransactionID, ComputerID, OrderDetailID, VATType, SalePrice, DiscountPrice, ServiceCharge," &
                    " SalePriceBeforeVAT, SalePriceVAT, TotalRetailPriceBeforeVAT, ServiceChargeBeforeVAT, ServiceChargeVAT, TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT, SalePriceSCDExemptVAT)" &
                    " SELECT @p0, @p1, OrderDetailID, VATType, Sale, Retail - Sale, SC, Sale - Sale * IF(IsSCD, 0, R), Sale * IF(IsSCD, 0, R), Retail - Retail * R, SC - SC * R, SC * R," &
                    " IF(IsSCD, Retail * R, 0), IF(IsSCD, Retail - Sale, 0), IF(IsSCD, Retail * R, 0)" &
                    " FROM (SELECT l.*, l.Sale * l.ServiceChargePercent / 100 AS SC, IF(l.VATType <> 0, l.VATPercent / (100 + l.VATPercent), 0) AS R," &
                    " (l.VATType <> 0 AND l.Retail <> l.Sale AND EXISTS (SELECT 1 FROM SCDDiscount_Detail WHERE TransactionID = @p0 AND ComputerID = @p1)) AS IsSCD" &
                    " FROM (" & lines & ") l) x", tid, cid)
                POSDBSQLFront.SQLParam.Exec(cn, "INSERT INTO Export_Sale_OrderPromotionDiscountDetail (TransactionID, ComputerID, OrderDetailID, TypeID, PriceGroupID, DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT)" &
                    " SELECT @p0, @p1, OrderDetailID, TypeID, PriceGroupID, SUM(DiscountPrice), SUM(DiscountPrice - DiscountVAT), SUM(DiscountVAT)" &
                    " FROM (SELECT opd.OrderDetailID, opd.TypeID, opd.PriceGroupID, opd.DiscountPrice," &
                    " opd.DiscountPrice * IF(es.VATType <> 0 AND es.DiscountPriceSCDExemptVAT = 0, ot.VATPercent / (100 + ot.VATPercent), 0) AS DiscountVAT" &
                    " FROM " & promotionTable & " opd JOIN Export_Sale_OrderDetail es ON es.TransactionID = opd.TransactionID AND es.ComputerID = opd.ComputerID AND es.OrderDetailID = opd.OrderDetailID" &
                    " JOIN " & transTable & " ot ON ot.TransactionID = opd.TransactionID AND ot.ComputerID = opd.ComputerID" &
                    " WHERE opd.TransactionID = @p0 AND opd.ComputerID = @p1) d GROUP BY OrderDetailID, TypeID, PriceGroupID", tid, cid)
                errorMsg = ""
                Return True
            Catch ex As Exception
                errorMsg = ex.Message
                Return False
            End Try
        End Function
    End Class

End Namespace
