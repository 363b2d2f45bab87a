' Stand-in for the vendor assembly POSLinkToOtherSystem: the POS link to the cash-card (value design) system.
Namespace POSLinkToOtherSystem

    ''' <summary>
    ''' Cash-card link of the POS; the POS program sets the feature flag and the DB access.
    ''' Card movements are read from ValueDesign_CashCardHistory.
    ''' </summary>
    Public Class ClassLink2OtherSystem
        Public HasValueDesignCashCardFeature As Boolean
        Public Conn As MySqlConnection

        ''' <summary>Cash-card movements of the transaction (FunctionType 2, 4 top-up; 3, 5 payment), or of its void.</summary>
        Public Function ValueDesign_CashCardInfoForPrintReceipt(ByVal tid As Integer, ByVal cid As Integer, ByVal isForVoidBill As Boolean) As DataTable
            Return POSDBSQLFront.SQLParam.Query(Conn, "SELECT FunctionType, CardID, Amount, BonusAmount, TotalBalance, 0 AS AlreadyProcess" &
                " FROM ValueDesign_CashCardHistory WHERE TransactionID = @p0 AND ComputerID = @p1 AND IsVoid = @p2 ORDER BY CashCardHistoryID",
                tid, cid, If(isForVoidBill, 1, 0))
        End Function

        ''' <summary>The card number with all but its last 4 characters masked, e.g. ********1234.</summary>
        Public Function ValueDesign_DisplayCashCardNoForPrintReceipt(ByVal cardNo As String) As String
            If cardNo.Length <= 4 Then Return cardNo
            Return New String("*"c, cardNo.Length - 4) & cardNo.Substring(cardNo.Length - 4)
        End Function
    End Class

End Namespace
