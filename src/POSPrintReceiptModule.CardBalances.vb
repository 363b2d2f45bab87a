' Receipt section builders that each run one lookup and append formatted entries to the module's
' shared arrayPOSReceiptData list, so callers must have the list ready and call them in the order
' the sections should print. The first lists active, unexpired prepaid cards for a member. The
' second shows the member's reward-point total. The third summarises cash-card top-ups and
' payments for a transaction, one line per card. Each exits without adding anything when its
' lookup returns no rows.
Imports POSMySQL.POSMySQLClass
Imports POSTypeClass
Imports POSTypeClass.POSTypeClassModule
Imports POSDBSQLFront.POSDBSQLClass
Imports POSLinkToOtherSystem.ClassLink2OtherSystem
Imports pRoMiSeUtil.ProjectMiseUtility
Imports POSPaymentFunction.POSPaymentClass
Imports FrontCenterObjectLib.ClassCenterObjectV6
Imports POSAuthorizeAndMessageModule.POSAuthorizeAndMessageClass
Imports FrontUtil.POSLanguageFunction
Imports POSCAsianFeature.POSCAsianDataClass
Imports POSManagePTTFeature.PTTManageData
Imports POSMySQL
Imports POSOPOSPrintUtil.POSOPOSPrintUtility
Imports POSExportDataToOtherSystem.POSDataExportDataToOtherSystem

Partial Module POSPrintReceiptModule

    Friend Sub InsertCurrentPrepaidCardInfoWhenPrintBillDetailIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal memberID As Integer)

        Dim tableResult As DataTable
        Dim strValue As String, str2 As String
        Dim countRec As Integer
        Dim isFirstTimeInsertHeader As Boolean
        Dim isCardValid As Boolean


        ' An empty result exits before any entry is added, so a member without prepaid cards
        ' leaves the receipt untouched.
        tableResult = POSRedeemPoint.POSRewardAndRedeemPoint.Prepaid_GetPrepaidForThisMember(clsVariable.POSDBUtil, clsVariable.POSConn, memberID)
        If tableResult.Rows.Count = 0 Then
            Exit Sub
        End If

        isFirstTimeInsertHeader = True

        ' A card is listed only when Activated equals 1 and it has no ExpireDate or one not before
        ' the current POS date. For example, a card expiring today still passes because the check
        ' uses >=.
        For countRec = 0 To (tableResult.Rows.Count - 1)
            If IsDBNull(tableResult.Rows(countRec).Item("ExpireDate")) = True Then
                isCardValid = True
            ElseIf tableResult.Rows(countRec).Item("ExpireDate") >= FrontUtil.clsUtilData.POSCurrentDate Then
                isCardValid = True
            Else
                isCardValid = False
            End If
            If tableResult.Rows(countRec).Item("Activated") = 1 And isCardValid = True Then
                ' The header pair is written once, just before the first card that qualifies, so
                ' rows that are all inactive or expired produce no header.
                If isFirstTimeInsertHeader = True Then
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
                    strValue = GetLanguageText(24, 172, "Current Prepaid Amount")
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strValue, ""))
                    isFirstTimeInsertHeader = False
                End If
                strValue = GetLanguageText(24, 150, "Card No.") & " : " & tableResult.Rows(countRec).Item("CardNo")
                str2 = Format(tableResult.Rows(countRec).Item("CurrentAmountMoney"), FrontUtil.clsUtilData.StringFormat_Price)
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strValue, "", str2))
            End If
        Next countRec

        ' This closing entry is added whenever the lookup returned rows, even if no card
        ' qualified.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))

    End Sub

    Friend Sub InsertCurrentRewardPointWhenPrintBillDetailIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal memberID As Integer)

        Dim tableResult As DataTable
        Dim strValue As String, str2 As String
        Dim isOnlineStatus As Boolean

        tableResult = POSRedeemPoint.POSRewardAndRedeemPoint.GetMemberRewardPointSummaryDetail(clsVariable.POSDBUtil, clsVariable.POSConn, memberID)
        If tableResult.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Only the first row of the summary is read. An OnlineStatus of 0 skips the section
        ' entirely, and any other value shows it.
        If tableResult.Rows(0).Item("OnlineStatus") = 0 Then
            isOnlineStatus = False
        Else
            isOnlineStatus = True
        End If

        If isOnlineStatus = True Then
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
            strValue = GetLanguageText(24, 39, "แต้มสะสมที่แลกได้")
            ' Points use the amount format rather than the price format used for money elsewhere
            ' in this module.
            str2 = Format(tableResult.Rows(0).Item("TotalPoint"), FrontUtil.clsUtilData.StringFormat_Amount)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strValue, "", str2))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
        End If

    End Sub

    Friend Sub InsertValueDesignCashCardInfoIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal isForVoidBill As Boolean)

        Dim tableResult As DataTable
        Dim strValue As String
        Dim str2 As String
        Dim selectString As String
        Dim dtRow() As DataRow
        Dim countLoop As Integer, outerLoop As Integer, rowLoop As Integer
        Dim amount, totalBalance, bonusAmount As Decimal

        tableResult = FrontUtil.clsUtilData.POSLink2OtherSystem.ValueDesign_CashCardInfoForPrintReceipt(transID, transComID, isForVoidBill)
        If tableResult.Rows.Count = 0 Then
            Exit Sub
        End If

        ' Two passes over the same table. Pass 0 takes FunctionType 2 and 4 under a top-up
        ' heading, and pass 1 takes 3 and 5 under a payment heading. Each heading is written only
        ' when its pass matched rows.
        For outerLoop = 0 To 1
            If outerLoop = 0 Then
                selectString = CStr(2) & ", " & CStr(4)
            Else
                selectString = CStr(3) & ", " & CStr(5)
            End If
            dtRow = tableResult.Select("FunctionType IN (" & selectString & ")")
            If dtRow.Length > 0 Then
                If outerLoop = 0 Then
                    If isForVoidBill = True Then
                        strValue = GetLanguageText(24, 175, "--- ยกเลิกการเติมเงิน cash card ---")
                    Else
                        strValue = GetLanguageText(24, 176, "--- เติมเงิน cash card ---")
                    End If
                Else
                    If isForVoidBill = True Then
                        strValue = GetLanguageText(24, 177, "--- ยกเลิกการจ่ายเงินจาก cash card ---")
                    Else
                        strValue = GetLanguageText(24, 178, "--- จ่ายเงินด้วย cash card ---")
                    End If
                End If
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strValue, ""))
                For countLoop = 0 To (dtRow.Length - 1)
                    ' Rows returned by Select belong to the table, so setting AlreadyProcess below
                    ' marks every row of a card and it prints once per pass. The column must exist
                    ' and start at 0 for a card to be listed.
                    If dtRow(countLoop).Item("AlreadyProcess") = 0 Then
                        amount = 0 : totalBalance = 0 : bonusAmount = 0
                        ' Amount and BonusAmount are summed over every row of the same CardID in
                        ' this pass, and TotalBalance keeps the last numeric value met.
                        ' Non-numeric values are skipped, so a card with none leaves the balance
                        ' at 0. For example, rows of 100 and 50 with bonus 10 give one card line
                        ' of 150 and a bonus line of 10.
                        For rowLoop = 0 To (dtRow.Length - 1)
                            If dtRow(countLoop).Item("CardID") = dtRow(rowLoop).Item("CardID") Then
                                If IsNumeric(dtRow(rowLoop).Item("Amount")) = True Then
                                    amount += CDec(dtRow(rowLoop).Item("Amount"))
                                End If
                                If IsNumeric(dtRow(rowLoop).Item("BonusAmount")) = True Then
                                    bonusAmount += CDec(dtRow(rowLoop).Item("BonusAmount"))
                                End If
                                If IsNumeric(dtRow(rowLoop).Item("TotalBalance")) = True Then
                                    totalBalance = CDec(dtRow(rowLoop).Item("TotalBalance"))
                                End If
                                dtRow(rowLoop).Item("AlreadyProcess") = 1
                            End If
                        Next

                        ' For a void bill, only top-up totals are forced negative through 0 - Abs.
                        ' A total of 150 becomes -150, and -150 stays -150, while payment totals
                        ' keep their stored sign.
                        If outerLoop = 0 Then
                            If isForVoidBill = True Then
                                amount = 0 - Math.Abs(amount)
                                bonusAmount = 0 - Math.Abs(bonusAmount)
                            End If
                        End If

                        strValue = GetLanguageText(24, 179, "Card No.") & " : " & FrontUtil.clsUtilData.POSLink2OtherSystem.ValueDesign_DisplayCashCardNoForPrintReceipt(CStr(dtRow(countLoop).Item("CardID")))
                        str2 = Format(amount, FrontUtil.clsUtilData.StringFormat_Price)
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strValue, "", str2))

                        ' The bonus line is omitted when the summed bonus is exactly zero, while
                        ' the card and balance lines are always written.
                        If bonusAmount <> 0 Then
                            strValue = GetLanguageText(24, 182, "Bonus Amount")
                            str2 = Format(bonusAmount, FrontUtil.clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strValue, "", str2))
                        End If

                        strValue = GetLanguageText(24, 180, "Total Balance")
                        str2 = Format(totalBalance, FrontUtil.clsUtilData.StringFormat_Price)
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strValue, "", str2))
                    End If
                Next
            End If
        Next


        ' This single closing entry follows both passes and is written whenever the lookup
        ' returned any rows.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))

    End Sub

End Module
