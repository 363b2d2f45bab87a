' Builds receipt lines for product-group summaries, per-order promotion discounts, member redeem
' and reward points, and prepaid card activity, appending each line to the shared
' arrayPOSReceiptData list through NewReceiptData with a font style, size and three text columns.
' Every routine appends in call order, so the order in which callers invoke them is the order the
' sections appear on the receipt. Data comes either from DataTables handed in by the caller or
' from POSRedeemPoint queries on clsVariable's connection. Several routines change the tables they
' read, replacing nulls with empty strings, merging rows or removing them, so callers should not
' rely on those tables being unchanged afterwards.
Imports System.Data.SqlClient
Imports pRoMiSeProgramProperty
Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports FrontUtil

Partial Module POSPrintReceiptModule

    ''' <summary>
    ''' Appends a blank line, a "Summary" title, then one line per product group. When
    ''' isPrintOtherReceiptType is 1 it uses DetailStyle with the amount in the right column and no
    ''' price; any other value uses OrderStyle with name, formatted amount and formatted total
    ''' price.
    ''' </summary>
    Private Sub InsertSummaryEachProductGroupIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal dtProductGroupSummary As DataTable, ByVal isPrintOtherReceiptType As Integer)

        ' The whole section, title included, is printed only when the shop property equals 1.
        If clsUtilData.POSShopProperty("PrintSummaryProductGroupInBill") <> 1 Then Exit Sub

        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.NormalFontStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "", "", ""))

        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.TitleStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "Summary", "", ""))

        ' An empty summary table still leaves the blank line and the title on the receipt.
        For i As Integer = 0 To dtProductGroupSummary.Rows.Count - 1

            If isPrintOtherReceiptType <> 1 Then

                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.OrderStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, dtProductGroupSummary.Rows(i)("ProductGroupName"), Format(dtProductGroupSummary.Rows(i)("Amount"), clsUtilData.StringFormat_Amount), Format(dtProductGroupSummary.Rows(i)("TotalPrice"), clsUtilData.StringFormat_Price)))

            Else

                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, dtProductGroupSummary.Rows(i)("ProductGroupName"), "", Format(dtProductGroupSummary.Rows(i)("Amount"), clsUtilData.StringFormat_Amount)))

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the voucher/coupon rows whose PriceGroupID equals that of the promotion row at
    ''' promoIndex. The result is never Nothing, because Select returns an empty array when nothing
    ''' matches. The filter is built by concatenation, so PriceGroupID must be numeric for the
    ''' expression to parse.
    ''' </summary>
    Private Function GetCouponVoucherDataRowMatchPromotionSummary(ByVal clsVariable As ClassGlobalVariable, ByRef dtVoucherCoupon As DataTable, ByRef dtPromotionSummary As DataTable, ByVal promoIndex As Integer) As DataRow()
        Dim dr() As DataRow = dtVoucherCoupon.Select("PriceGroupID = " & dtPromotionSummary.Rows(promoIndex)("PriceGroupID"))

        ' Only promotions of type 7 fall back to their main price groups when there is no direct
        ' match; any other type returns the empty result as is.
        If dr.Length = 0 And dtPromotionSummary.Rows(promoIndex)("PromoTypeID") = 7 Then
            Dim dtMainPriceGroup As DataTable = PrintReceiptMySQL.GetMainPriceGroupIDFromSubPromotion(clsVariable.POSDBUtil, clsVariable.POSConn, dtPromotionSummary.Rows(promoIndex)("PriceGroupID"))
            Dim intRow As Integer
            ' Tries each main price group in order and keeps the first one that has matches. If
            ' none match, dr holds the empty result of the last group tried, or the original empty
            ' result when no main groups are returned.
            For intRow = 0 To dtMainPriceGroup.Rows.Count - 1
                dr = dtVoucherCoupon.Select("PriceGroupID = " & dtMainPriceGroup.Rows(intRow)("PriceGroupID"))
                If dr.Length > 0 Then
                    Exit For
                End If
            Next
        End If

        GetCouponVoucherDataRowMatchPromotionSummary = dr
    End Function

    ''' <summary>
    ''' GroupFromOrderID holds one or more order detail IDs used inside an IN list. The matching
    ''' promotion rows are grouped by consecutive runs of equal PriceGroupID and TypeID. One negated
    ''' discount line is printed per group, and each group's discount is added to the ByRef running
    ''' total.
    ''' </summary>
    Private Sub InsertPromotionForEachOrderIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal dtProductDetail As DataTable, ByVal indexInProductDetail As Integer, ByVal dtPromoEachOrder As DataTable, ByRef summaryDiscountForEachOrder As Decimal)

        ' The null is overwritten in the caller's table itself, not in a copy.
        If IsDBNull(dtProductDetail.Rows(indexInProductDetail).Item("GroupFromOrderID")) Then _
         dtProductDetail.Rows(indexInProductDetail).Item("GroupFromOrderID") = ""
        ' A single numeric ID and a non-empty comma-separated list both go on to the query; only
        ' an empty value means there is nothing to print.
        If IsNumeric(dtProductDetail.Rows(indexInProductDetail).Item("GroupFromOrderID")) = False Then
            If dtProductDetail.Rows(indexInProductDetail).Item("GroupFromOrderID") = "" Then
                Exit Sub
            Else
                'Do nothing (Loop Later)
            End If
        Else
            'Do nothing (Loop Later)
        End If

        ' Select applies no sort, so rows with the same key merge only when they are adjacent in
        ' the returned order.
        Dim dr() As DataRow = dtPromoEachOrder.Select("OrderDetailID IN (" & dtProductDetail.Rows(indexInProductDetail).Item("GroupFromOrderID") & ")")

        Dim groupDiscount As Decimal = 0
        Dim printText As String = ""
        Dim lastPriceGroupID As Integer = -1
        Dim lastTypeID As Integer = 0
        Dim i As Integer
        ' The loop runs one step past the last row so that the final group is flushed. Example
        ' with keys A,A,B: i=0 starts A; i=1 adds to A; i=2 sees the key change, prints A and
        ' starts B; i=3 prints B and exits.
        For i = 0 To dr.Length
            Dim isGroupEnd As Boolean

            ' At i=0 there is no open group, so nothing prints. With no rows, i=0 is also
            ' dr.Length, so the check below exits without printing anything.
            If i = 0 Then
                isGroupEnd = False
            ElseIf i = dr.Length Then
                isGroupEnd = True
            ElseIf lastPriceGroupID <> dr(i)("PriceGroupID") Or lastTypeID <> dr(i)("TypeID") Then
                isGroupEnd = True
            Else
                isGroupEnd = False
            End If

            If isGroupEnd = True Then
                ' printText and groupDiscount still belong to the group that just ended, because
                ' they are updated only after this flush.
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "  " & printText, "", Format(-groupDiscount, clsUtilData.StringFormat_Price)))
                summaryDiscountForEachOrder += groupDiscount
                ' Reset so the next group starts counting from zero.
                groupDiscount = 0
                groupDiscount = 0
            End If

            If i = dr.Length Then Exit For

            'Add new data
            Select Case clsVariable.receiptFormat.ReceiptFormType
                ' In the PDS format, only the first row of each group adds its Sale_DiscountPrice,
                ' so a group's total is that one row's value. All other formats sum DiscountPrice
                ' over every row in the group.
                Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                    If lastPriceGroupID <> dr(i)("PriceGroupID") Or lastTypeID <> dr(i)("TypeID") Then groupDiscount += dr(i)("Sale_DiscountPrice")
                Case Else
                    groupDiscount += dr(i)("DiscountPrice")
            End Select
            'End Add new data

            lastTypeID = dr(i)("TypeID")
            ' The key is updated only after the discount step, so the comparison above always sees
            ' the previous row's key.
            lastPriceGroupID = dr(i)("PriceGroupID")

            ' Type 6 is labelled "Discount", with the formatted percentage appended when
            ' OtherPercentDiscount is non-zero; every other type uses the promotion's name.
            Select Case lastTypeID
                Case 6
                    printText = "Discount"
                    If dr(i)("OtherPercentDiscount") <> 0 Then
                        printText += " " & Format(dr(i)("OtherPercentDiscount"), clsUtilData.StringFormat_Percent) & " %"
                    End If
                Case Else
                    printText = dr(i)("PromotionPriceName")
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Prints point usage for payments or discounts in this transaction, grouped by member. The
    ''' routine returns at once when the third-party reward system is Ponta.
    ''' </summary>
    Friend Sub InsertMemberPaymentOrDiscountRedeemPointIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal isForPayment As Boolean, ByVal isForVoidBill As Boolean)
        If clsUtilData.POSThirdPartyRewardSystem = POSTypeClass.RewardPoint3rdParty.Ponta Then
            Exit Sub
        End If


        Dim dt As DataTable
        Dim printString As String
        Dim printFooterString As String

        If isForPayment = True Then
            dt = POSRedeemPoint.POSRewardAndRedeemPoint.RedeemPointPaymentFromThisTransaction(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isForVoidBill)
        Else
            dt = POSRedeemPoint.POSRewardAndRedeemPoint.RedeemPointDiscountFromThisTransaction(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isForVoidBill)

            ' Merges discount rows per member. The first unprocessed row gets AlreadyProcess 1 and
            ' takes the TotalPoint of the member's other unprocessed rows, which are marked 2 and
            ' removed when the loop reaches them. Example: M1:5, M1:3, M2:4 leaves M1:8 and M2:4.
            ' Rows that already carry 1 are kept unmerged. MemberID must be numeric for the filter
            ' to parse.
            For i As Integer = 0 To dt.Rows.Count - 1
                ' The For bound is fixed when the loop starts, so after removals this check stops
                ' the loop once i reaches the shrunken row count. Each step either raises i or
                ' lowers the count by one, so the check is always hit exactly.
                If i = dt.Rows.Count Then Exit For

                Select Case dt.Rows(i)("AlreadyProcess")
                    Case 0
                        Dim totalPoint As Decimal = dt.Rows(i)("TotalPoint")
                        dt.Rows(i)("AlreadyProcess") = 1
                        Dim drSameMemberRows() As DataRow = dt.Select("MemberID = " & dt.Rows(i)("MemberID") & " AND AlreadyProcess = 0")
                        For k As Integer = 0 To drSameMemberRows.Length - 1
                            totalPoint += drSameMemberRows(k)("TotalPoint")
                            drSameMemberRows(k)("AlreadyProcess") = 2
                        Next
                        dt.Rows(i)("TotalPoint") = totalPoint
                    Case 1
                        'do nothing
                    Case 2
                        ' Stepping i back makes the row that slides into this index get processed
                        ' on the next pass.
                        dt.Rows.RemoveAt(i)
                        i = i - 1
                        'The next row moves into this index after RemoveAt
                End Select
            Next
        End If

        ' With no rows, not even the section header is printed.
        If dt.Rows.Count = 0 Then Exit Sub

        ' The header text depends on payment versus discount and on whether the bill is voided;
        ' the text in quotes is the fallback passed to the language lookup.
        If isForPayment = True Then
            If isForVoidBill = True Then
                printString = POSLanguageFunction.GetLanguageText(24, 111, "สรุปแต้มจากยกเลิกการจ่ายเงิน") '"สรุปแต้มจากยกเลิกการจ่ายเงิน"
            Else
                printString = POSLanguageFunction.GetLanguageText(24, 112, "สรุปแต้มจากการจ่ายเงิน") '"สรุปแต้มจากการจ่ายเงิน"
            End If
        Else
            If isForVoidBill = True Then
                printString = POSLanguageFunction.GetLanguageText(24, 153, "สรุปแต้มจากยกเลิกส่วนลด") '"สรุปแต้มจากยกเลิกส่วนลด"
            Else
                printString = POSLanguageFunction.GetLanguageText(24, 152, "สรุปแต้มจากการส่วนลด") '"สรุปแต้มจากการส่วนลด"
            End If
        End If
        ' The header goes in the middle column with ElseStyle.
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.ElseStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "", printString, ""))

        Dim printOnlyCurrentPointBalance As Boolean
        For i As Integer = 0 To dt.Rows.Count - 1
            If isForVoidBill = True Then
                printString = POSLanguageFunction.GetLanguageText(24, 113, "คืนแต้มให้") '"คืนแต้มให้"
            Else
                printString = POSLanguageFunction.GetLanguageText(24, 114, "ใช้แต้มของ") '"ใช้แต้มของ"
            End If
            ' The member's first name is appended only when present.
            If IsDBNull(dt.Rows(i)("MemberFirstName")) = False Then printString &= " " & dt.Rows(i)("MemberFirstName")

            printFooterString = Format(dt.Rows(i)("TotalPoint"), clsUtilData.StringFormat_Amount)
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", printFooterString))

            ' A non-zero OnlineStatus allows the balance line. A missing column or a value that
            ' cannot be compared raises an exception, which is treated as 0.
            Try
                If dt.Rows(i)("OnlineStatus") = 0 Then
                    printOnlyCurrentPointBalance = False
                Else
                    printOnlyCurrentPointBalance = True
                End If
            Catch ex As Exception
                printOnlyCurrentPointBalance = False
            End Try

            If clsUtilData.POSThirdPartyRewardSystem = POSTypeClass.RewardPoint3rdParty.Ponta Then
                printOnlyCurrentPointBalance = False
            End If

            If printOnlyCurrentPointBalance = True Then
                printString = POSLanguageFunction.GetLanguageText(24, 115, "แต้มสะสมคงเหลือ") '"แต้มสะสมคงเหลือ"

                ' The balance is PreviousPoint plus TotalPoint; for example, 120 and 30 print 150.
                printFooterString = Format(dt.Rows(i)("PreviousPoint") + dt.Rows(i)("TotalPoint"), clsUtilData.StringFormat_Amount)
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", printFooterString))
            End If

            ' A blank line separates each member's block.
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.NormalFontStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "", "", ""))
        Next
    End Sub

    ''' <summary>
    ''' Prints the reward points earned by this bill. A memberID of zero or less means an offline
    ''' member, whose details are read from the transaction; if none are found, or
    ''' CalculateRewardStatus is 99, nothing is printed. Only the first reward row is used.
    ''' </summary>
    Friend Sub InsertMemberRewardPointIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal memberID As Integer, ByVal isForVoidBill As Boolean)

        'Check member
        Dim printOnlyCurrentPointBalance As Boolean

        Dim totalRewardPoint As Decimal
        Dim billRewardPoint As Decimal
        Dim dtOfflineMember As DataTable
        If memberID <= 0 Then
            'get data from onlinetransmemberpoint
            dtOfflineMember = POSRedeemPoint.POSRewardAndRedeemPoint.GetOfflineMemberDetailForThisTransaction(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
            If dtOfflineMember.Rows.Count = 0 Then Exit Sub

            If dtOfflineMember.Rows(0)("CalculateRewardStatus") = 99 Then Exit Sub
        Else
            'get data from onlinecurrentmemberpoint
            dtOfflineMember = New DataTable
        End If
        Dim dt As DataTable = POSRedeemPoint.POSRewardAndRedeemPoint.RewardPointFromThisTransaction(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isForVoidBill)

        ' For an offline member with no reward rows, the routine stops without printing.
        If dt.Rows.Count = 0 Then
            'Check again
            If dtOfflineMember.Rows.Count > 0 Then Exit Sub

            ' For an online member with no reward rows, the current summary is printed instead,
            ' with 0 points for this bill.
            dt = POSRedeemPoint.POSRewardAndRedeemPoint.GetMemberRewardPointSummaryDetail(clsVariable.POSDBUtil, clsVariable.POSConn, memberID)

            If dt.Rows.Count = 0 Then Exit Sub

            totalRewardPoint = dt.Rows(0)("TotalPoint")
            billRewardPoint = 0

        Else

            ' With reward rows, PreviousPoint is the balance before the bill and TotalPoint is
            ' what this bill earned.
            totalRewardPoint = dt.Rows(0)("PreviousPoint")
            billRewardPoint = dt.Rows(0)("TotalPoint")

        End If

        'Check member

        Dim printString As String
        Dim rewardPointString As String

        If clsUtilData.POSThirdPartyRewardSystem = POSTypeClass.RewardPoint3rdParty.Ponta Then
            Dim dtFind As DataTable

            ' When no configured lines come back, three fixed lines are printed; otherwise each
            ' configured line is printed with the bill's points substituted.
            dtFind = POSDBSQLFront.POSUtilSQL.GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, clsUtilData.POSShopID, 32)

            If dtFind.Rows.Count = 0 Then
                printString = "Selamat Poin Ponta Anda Bertambah"
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.TitleStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", ""))

                printString = "Gunakan Terus Kartu Ponta Anda"
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.TitleStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", ""))

                printString = "Tambah Poin Basic Anda : " & Format(billRewardPoint, clsUtilData.StringFormat_Amount)
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.TitleStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", ""))

            Else
                Dim stringFindSpecialCharac, stringLineData As String
                Dim fromLoc, toLoc As Integer
                For k As Integer = 0 To dtFind.Rows.Count - 1

                    ' The null is replaced in the fetched table so that the string assignment
                    ' below succeeds.
                    If IsDBNull(dtFind.Rows(k).Item("TextInLine")) = True Then dtFind.Rows(k).Item("TextInLine") = ""

                    stringLineData = dtFind.Rows(k).Item("TextInLine")

                    stringFindSpecialCharac = "#PONTAPOINT#"
                    ' InStr is 1-based and returns 0 when the marker is absent; only the first
                    ' occurrence is replaced. Example: "Poin: #PONTAPOINT# pts" gives fromLoc 7
                    ' and toLoc 19, so the text becomes "Poin: " plus the formatted points plus "
                    ' pts".
                    fromLoc = InStr(stringLineData, stringFindSpecialCharac)
                    If fromLoc <> 0 Then
                        toLoc = fromLoc + Len(stringFindSpecialCharac)

                        stringLineData = Mid(stringLineData, 1, fromLoc - 1) & _
                        Format(billRewardPoint, clsUtilData.StringFormat_Amount) & Mid(stringLineData, toLoc)
                    End If

                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.TitleStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, stringLineData, "", ""))
                Next
            End If
        Else
            'check POSMembershipFeature 
            Try
                ' The same OnlineStatus rule as for redeem points applies: non-zero allows balance
                ' lines, and an exception counts as 0.
                If dt.Rows(0)("OnlineStatus") = 0 Then
                    printOnlyCurrentPointBalance = False
                Else
                    printOnlyCurrentPointBalance = True
                End If
            Catch ex As Exception
                printOnlyCurrentPointBalance = False
            End Try

            If printOnlyCurrentPointBalance = True Then
                ' The decision is logged either way before anything is printed.
                clsUtilData.WriteDataToLogFile("Print Reward Point - Can Print Previous Point (OnlineStatus=1) ", " ")
            Else
                clsUtilData.WriteDataToLogFile("Print Reward Point - Can not Print Previous Point (OnlineStatus=0) ", " ")
            End If


            If printOnlyCurrentPointBalance = True Then
                ' The redeemable balance is shown only when online status allows it and the
                ' membership feature is not Win_MemberNo.
                If clsUtilData.POSMembershipFeature <> POSTypeClass.MembershipFeatureType.Win_MemberNo Then
                    printString = POSLanguageFunction.GetLanguageText(24, 39, "แต้มสะสมที่แลกได้")
                    rewardPointString = Format(totalRewardPoint, clsUtilData.StringFormat_Amount)
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", rewardPointString))
                End If
            End If

            ' The bill's own points line is printed in every non-Ponta case, with wording that
            ' depends on whether the bill is voided.
            If isForVoidBill Then
                printString = POSLanguageFunction.GetLanguageText(24, 40, "คืนแต้มสะสมของใบเสร็จนี้")
            Else
                printString = POSLanguageFunction.GetLanguageText(24, 41, "แต้มสะสมของใบเสร็จนี้") ''"แต้มสะสมของใบเสร็จนี้"
            End If
            rewardPointString = Format(billRewardPoint, clsUtilData.StringFormat_Amount)
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", rewardPointString))

            If clsUtilData.POSMembershipFeature <> POSTypeClass.MembershipFeatureType.Win_MemberNo Then
                ' The running total needs the program property set to 1 (the default is 0), a
                ' feature other than Win_MemberNo, and online status. For example, 30 bill points
                ' plus 120 previous points prints 150.
                If ProgramPropertyFunction.GetProgramPropertyValue(clsUtilData.POSProgramPropertyList, ProgramPropertyFunction.RewardPointConfigID.IsPrintTotalRewardPointInReceipt, 0) = 1 Then
                    If printOnlyCurrentPointBalance = True Then
                        printString = POSLanguageFunction.GetLanguageText(24, 115, "แต้มสะสมคงเหลือ")
                        rewardPointString = Format(billRewardPoint + totalRewardPoint, clsUtilData.StringFormat_Amount)
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", rewardPointString))
                    End If
                End If
            End If
        End If

        ' The trailing blank line is added in both the Ponta and non-Ponta branches.
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.NormalFontStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "", "", ""))
    End Sub

    ''' <summary>
    ''' Makes two passes over the card history: top-ups (types 1 and 3) first, then payments (types
    ''' 2 and 4). Each pass with rows prints a header plus, per card, the amount and the remaining
    ''' balance. Nothing at all is printed when the history is empty.
    ''' </summary>
    Friend Sub InsertPrepaidCardInfoIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal isForVoidBill As Boolean)
        Dim dt As DataTable = POSRedeemPoint.POSRewardAndRedeemPoint.Prepaid_CardHistoryForPrintReceipt(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isForVoidBill)
        If dt.Rows.Count = 0 Then Exit Sub

        ' dr(1) = Topup
        'dr(2) = Payment
        ' dr(3) = void topUp
        ' dr(4) = void Payment
        Dim drQueryString As String
        For i As Integer = 0 To 1

            If i = 0 Then
                ' Concatenation turns the two numbers into the list text "1, 3" for the IN filter.
                drQueryString = 1 & ", " & 3
            Else
                drQueryString = 2 & ", " & 4
            End If

            Dim dr() As DataRow = dt.Select("PrepaidType IN (" & drQueryString & ")")

            If dr.Length > 0 Then
                Dim printString, printFooterString As String
                If i = 0 Then
                    If isForVoidBill Then
                        printString = POSLanguageFunction.GetLanguageText(24, 149, "--- ยกเลิกการเติมเงิน Prepaid ---")
                    Else
                        printString = POSLanguageFunction.GetLanguageText(24, 148, "--- เติมเงิน Prepaid ---")
                    End If
                Else
                    ' dr(2) = Payment
                    If isForVoidBill Then
                        printString = POSLanguageFunction.GetLanguageText(24, 147, "--- ยกเลิกการจ่ายเงินจาก Prepaid ---")
                    Else
                        printString = POSLanguageFunction.GetLanguageText(24, 146, "--- จ่ายเงินด้วย Prepaid ---")
                    End If


                End If
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.ElseStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "", printString, ""))

                For d As Integer = 0 To dr.Length - 1

                    printString = POSLanguageFunction.GetLanguageText(24, 150, "Card No.") & " : " & dr(d)("CardNo")
                    printFooterString = Format(dr(d)("Amount"), clsUtilData.StringFormat_Price)
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", printFooterString))

                    printString = POSLanguageFunction.GetLanguageText(24, 151, "จำนวนเงินคงเหลือ")
                    printFooterString = Format(dr(d)("CurrentAmountMoney"), clsUtilData.StringFormat_Price)
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", printFooterString))

                    If (i = 1) Then
                        If clsUtilData.POSPrepaidConfig.SelectTopupReceiptWhenPayment Then
                            ' The null comment is replaced in the table row so that the comparison
                            ' below works.
                            If IsDBNull(dr(d)("PrepaidComment")) = True Then dr(d)("PrepaidComment") = ""
                            If dr(d)("PrepaidComment") <> "" Then
                                printString = POSLanguageFunction.GetLanguageText(24, 181, "เติมเงินจากใบเสร็จ :") & " " & dr(d)("PrepaidComment")
                                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.HeaderStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", ""))
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' This blank line is added whenever history rows exist, even if neither type filter
        ' matched any of them.
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.NormalFontStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, "", "", ""))
    End Sub

    ''' <summary>
    ''' Prints a line for each non-voided prepaid payment (type 2) and returns the sum of those
    ''' payments through the ByRef argument.
    ''' </summary>
    Friend Sub InsertPrepaidCardPaymentInBillDetailIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByRef prepaidPaymentAmount As Decimal)
        ' Reset first, so the caller gets 0 when there are no rows.
        prepaidPaymentAmount = 0

        Dim dt As DataTable = POSRedeemPoint.POSRewardAndRedeemPoint.Prepaid_CardHistoryForPrintReceipt(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
        If dt.Rows.Count = 0 Then Exit Sub

        ' The number 2 is converted to the text "2" for the filter.
        Dim drQueryString As String = 2
        Dim dr() As DataRow = dt.Select("PrepaidType IN (" & drQueryString & ")")

        For i As Integer = 0 To dr.Length - 1
            ' Replacing a null CardNo keeps the concatenation below from failing.
            If IsDBNull(dr(i)("CardNo")) Then dr(i)("CardNo") = ""

            Dim printString As String
            Dim printFooterString As String

            printString = POSLanguageFunction.GetLanguageText(24, 55, "Prepaid : ") & dr(i)("CardNo")
            printFooterString = Format(dr(i)("Amount"), clsUtilData.StringFormat_Price)
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(POSTypeClass.Receipt_FontStyle.DetailStyle, POSTypeClass.Receipt_FontSize.SmallFontSize, printString, "", printFooterString))

            ' Each Amount is negated before it is added; a row with Amount -50 raises the total by
            ' 50.
            prepaidPaymentAmount += -dr(i)("Amount")

        Next


    End Sub
End Module
