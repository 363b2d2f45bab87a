' Stand-in for the vendor assembly POSRedeemPoint: member reward points, point redemption and prepaid cards.
Namespace POSRedeemPoint

    ''' <summary>
    ''' Reads the point and prepaid tables (MemberPointHistory, MemberRewardPoint, MemberOfflineTransaction,
    ''' PrepaidCard, PrepaidCardHistory). Point rows are signed: rewards are positive, redemptions negative,
    ''' and a void stores reversal rows with IsVoid = 1.
    ''' </summary>
    Public Class POSRewardAndRedeemPoint
        Private Const PointReward As Integer = 1
        Private Const PointRedeemPayment As Integer = 2
        Private Const PointRedeemDiscount As Integer = 3

        ''' <summary>Points redeemed as payment in the transaction, one row per member.</summary>
        Public Shared Function RedeemPointPaymentFromThisTransaction(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal isForVoidBill As Boolean) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT h.MemberID, MAX(m.MemberFirstName) AS MemberFirstName, SUM(h.Point) AS TotalPoint, MAX(h.PreviousPoint) AS PreviousPoint, MIN(h.OnlineStatus) AS OnlineStatus" &
                " FROM MemberPointHistory h LEFT JOIN Members m ON m.MemberID = h.MemberID" &
                " WHERE h.TransactionID = @p0 AND h.ComputerID = @p1 AND h.PointType = @p2 AND h.IsVoid = @p3 GROUP BY h.MemberID ORDER BY MIN(h.PointHistoryID)",
                tid, cid, PointRedeemPayment, If(isForVoidBill, 1, 0))
        End Function

        ''' <summary>Points redeemed as discount, one row per history row; the caller merges a member's rows using AlreadyProcess.</summary>
        Public Shared Function RedeemPointDiscountFromThisTransaction(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal isForVoidBill As Boolean) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT h.MemberID, m.MemberFirstName, h.Point AS TotalPoint, h.PreviousPoint, h.OnlineStatus, 0 AS AlreadyProcess" &
                " FROM MemberPointHistory h LEFT JOIN Members m ON m.MemberID = h.MemberID" &
                " WHERE h.TransactionID = @p0 AND h.ComputerID = @p1 AND h.PointType = @p2 AND h.IsVoid = @p3 ORDER BY h.PointHistoryID",
                tid, cid, PointRedeemDiscount, If(isForVoidBill, 1, 0))
        End Function

        ''' <summary>The offline member record of the transaction (CalculateRewardStatus 99 = no reward).</summary>
        Public Shared Function GetOfflineMemberDetailForThisTransaction(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT MemberCode, CalculateRewardStatus FROM MemberOfflineTransaction WHERE TransactionID = @p0 AND ComputerID = @p1", tid, cid)
        End Function

        ''' <summary>Points rewarded by the transaction with the member's balance before it; no row when none.</summary>
        Public Shared Function RewardPointFromThisTransaction(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal isForVoidBill As Boolean) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT MemberID, SUM(Point) AS TotalPoint, MAX(PreviousPoint) AS PreviousPoint, MIN(OnlineStatus) AS OnlineStatus" &
                " FROM MemberPointHistory WHERE TransactionID = @p0 AND ComputerID = @p1 AND PointType = @p2 AND IsVoid = @p3 GROUP BY MemberID",
                tid, cid, PointReward, If(isForVoidBill, 1, 0))
        End Function

        ''' <summary>The member's current point balance.</summary>
        Public Shared Function GetMemberRewardPointSummaryDetail(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal memberID As Integer) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT TotalPoint, OnlineStatus FROM MemberRewardPoint WHERE MemberID = @p0", memberID)
        End Function

        ''' <summary>Prepaid card movements of the transaction: types 1, 2 for a sale, 3, 4 for its void.</summary>
        Public Shared Function Prepaid_CardHistoryForPrintReceipt(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal tid As Integer, ByVal cid As Integer, ByVal isForVoidBill As Boolean) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT PrepaidType, CardNo, Amount, CurrentAmountMoney, PrepaidComment FROM PrepaidCardHistory" &
                " WHERE TransactionID = @p0 AND ComputerID = @p1 AND PrepaidType IN (@p2, @p3) ORDER BY PrepaidHistoryID",
                tid, cid, If(isForVoidBill, 3, 1), If(isForVoidBill, 4, 2))
        End Function

        ''' <summary>The member's prepaid cards with their balances.</summary>
        Public Shared Function Prepaid_GetPrepaidForThisMember(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cn As MySqlConnection, ByVal memberID As Integer) As DataTable
            Return POSDBSQLFront.SQLParam.Query(cn, "SELECT CardNo, CurrentAmountMoney, Activated, ExpireDate FROM PrepaidCard WHERE MemberID = @p0 ORDER BY CardNo", memberID)
        End Function
    End Class

End Namespace
