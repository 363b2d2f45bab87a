' Stand-in for the vendor assembly POSPaymentFunction: extra receipt lines of pay types that have a function (voucher, coupon ...).
Namespace POSPaymentFunction

    ''' <summary>
    ''' Prints, once per pay-type function, the payments of the transaction whose PayType has that
    ''' PayTypeFunction: one line "name : voucher/coupon no." with its amount (PayDetail.CreditCardNo holds the number).
    ''' </summary>
    Public Class POSPaymentFunction

        Public Sub PrintReceiptPayTypeFunction(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal posComputerID As Integer, ByVal shopID As Integer, ByVal receiptLines As List(Of POSTypeClass.PrintReceiptOrder_Data), ByVal payTypeFunction As Integer, ByVal fromFrontTable As Boolean)
            AddPaymentLines(cn, tid, cid, receiptLines, payTypeFunction, 1)
        End Sub

        ''' <summary>Same lines for the void receipt, with the amounts given back (negative).</summary>
        Public Sub PrintReceiptPayTypeFunctionForVoid(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal posComputerID As Integer, ByVal shopID As Integer, ByVal receiptLines As List(Of POSTypeClass.PrintReceiptOrder_Data), ByVal payTypeFunction As Integer)
            AddPaymentLines(cn, tid, cid, receiptLines, payTypeFunction, -1)
        End Sub

        Private Sub AddPaymentLines(ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal receiptLines As List(Of POSTypeClass.PrintReceiptOrder_Data), ByVal payTypeFunction As Integer, ByVal sign As Integer)
            Dim dt As DataTable = POSDBSQLFront.SQLParam.Query(cn, "SELECT IFNULL(pt.DisplayName, '') AS DisplayName, IFNULL(pd.CreditCardNo, '') AS CreditCardNo, pd.Amount" &
                " FROM PayDetail pd JOIN PayType pt ON pt.TypeID = pd.PayTypeID" &
                " WHERE pd.TransactionID = @p0 AND pd.ComputerID = @p1 AND pt.PayTypeFunction = @p2 ORDER BY pd.PayDetailID", tid, cid, payTypeFunction)
            For Each row As DataRow In dt.Rows
                receiptLines.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 4, row("DisplayName") & " : " & row("CreditCardNo"), "",
                    Format(sign * row("Amount"), FrontUtil.clsUtilData.StringFormat_Price)))
            Next
        End Sub
    End Class

End Namespace
