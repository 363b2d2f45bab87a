' Stand-in for the vendor assembly POSCAsianFeature: counter-service invoices, member privileges and loyalty rewards of the CAsian system.
Namespace POSCAsianFeature

    ''' <summary>Reads the CAC_ tables the POS program fills for a transaction.</summary>
    Public Class CACSQL

        ''' <summary>The pay type that pays with redeem points, 0 when none is set.</summary>
        Public Shared Function GetCACRedeemPayType(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection) As Integer
            Dim dt As DataTable = db.List("SELECT PayTypeID FROM CAC_RedeemPointPayType ORDER BY PayTypeID LIMIT 1", cn)
            If dt.Rows.Count = 0 Then Return 0
            Return CInt(dt.Rows(0)("PayTypeID"))
        End Function

        ''' <summary>The counter-service invoice paid by the transaction; filter is an extra SQL condition ("" = none).</summary>
        Public Shared Function GetCounterServiceInvoiceDetail(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal filter As String) As DataTable
            Dim sql As String = "SELECT InvoiceNo, Customer_Name FROM CAC_CounterServiceInvoice WHERE TransactionID = @p0 AND ComputerID = @p1"
            If filter <> "" Then sql &= " AND (" & filter & ")"
            Return POSDBSQLFront.SQLParam.Query(cn, sql & " ORDER BY InvoiceID", tid, cid)
        End Function

        ''' <summary>The detail lines of the transaction's counter-service invoice.</summary>
        Public Shared Function GetCounterServiceInvoiceOrderDetail(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT Payment_Detail, IsPrintInReceipt FROM CAC_CounterServiceInvoiceDetail" &
                " WHERE TransactionID = @p0 AND ComputerID = @p1 ORDER BY InvoiceDetailID", tid, cid)
        End Function

        ''' <summary>Member privileges used by the transaction with what is left of each.</summary>
        Public Shared Function GetMemberPrivilegeUseDetail(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT PrivilegeName, RemainAmount, PrivilegeExpireDate FROM CAC_MemberPrivilegeUse" &
                " WHERE TransactionID = @p0 AND ComputerID = @p1 ORDER BY PrivilegeUseID", tid, cid)
        End Function

        ''' <summary>Loyalty points of the transaction: rewardType 0 reward, 1 redeem payment; sentOnly keeps the rows the loyalty server accepted.</summary>
        Public Shared Function GetGenerateRewardData(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal rewardType As Integer, ByVal sentOnly As Boolean) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT MemberCode, PreviousRewardPoint, TransactionRewardPoint, SuccessSendToLoyalty FROM CAC_GenerateReward" &
                " WHERE TransactionID = @p0 AND ComputerID = @p1 AND RewardType = @p2 AND (@p3 = 0 OR SuccessSendToLoyalty <> 0) ORDER BY RewardID",
                tid, cid, rewardType, If(sentOnly, 1, 0))
        End Function
    End Class

End Namespace
