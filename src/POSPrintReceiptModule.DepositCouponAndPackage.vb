' Builds the printable body of a receipt by appending rows to the module-level arrayPOSReceiptData
' list through PrintReceiptOrder_Data.NewReceiptData, so the order in which callers invoke these
' methods is the order the sections appear. The sections are a deposit payment breakdown, an
' average per customer, cancelled items, a reference block for a voided receipt, coupons earned
' for a next purchase with their promotion header and footer lines, and remaining package counts
' for a member. Shop settings in clsUtilData decide whether some sections or lines are printed.
' The coupon and package sections also read from the database through PrintReceiptMySQL, using the
' connection held in clsVariable.
Imports System.IO
Imports System.Windows.Forms
Imports POSTypeClass
Imports POSDBSQLFront
Imports FrontUtil
Imports pRoMiSeUtil

Partial Module POSPrintReceiptModule

#Region "Create Document"

#Region "Automatic Method"

#Region "Insert Data Into Data Table When Print Transaction"

    ''' <summary>
    ''' Appends the deposit summary and then one or more rows per payment. Only the first row of
    ''' dtDepositDetail is read, and an empty table prints both amounts as zero.
    ''' indexForLastPayByCash selects the single cash payment that also carries the change.
    ''' cashChange is printed with that payment, while otherCashChange gets its own row after all
    ''' payments.
    ''' </summary>
    Friend Sub InsertReceiptPaymentDetailForDepositTransactionIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal dtDepositDetail As DataTable, _
                                                                            ByVal arrayPayment As List(Of PrintPaymentDetail_Data), _
                                                                            ByVal indexForLastPayByCash As Integer, ByVal cashChange As Decimal, _
                                                                            ByVal otherCashChange As Decimal, ByVal isOPOSPrinting As Boolean)

        Dim tempNetPrice As Decimal
        Dim tempSalePrice As Decimal
        Dim tempDepositPrice As Decimal

        If dtDepositDetail.Rows.Count = 0 Then
            tempDepositPrice = 0
            tempSalePrice = 0
        Else
            tempSalePrice = dtDepositDetail.Rows(0)("SalePrice")
            tempDepositPrice = dtDepositDetail.Rows(0)("DepositPrice")
        End If

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
        ' The outstanding amount on the next row is SalePrice minus DepositPrice from the same
        ' first row. For example, a sale price of 1000 with a deposit of 300 prints 700.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 64, "มัดจำล่วงหน้า"), "", Format(tempDepositPrice, clsUtilData.StringFormat_Price)))
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 65, "ค้างชำระ"), "", Format(tempSalePrice - tempDepositPrice, clsUtilData.StringFormat_Price)))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, POSLanguageFunction.GetLanguageText(24, 66, "มัดจำโดย"), "", ""))

        Dim tempCashPrice As Decimal
        Dim tempOtherPrice As String
        Dim tempOtherPrice2 As String

        Dim j As Integer
        Dim payObj As PrintPaymentDetail_Data

        For j = 0 To arrayPayment.Count - 1
            payObj = arrayPayment.Item(j)
            tempSalePrice += payObj.Amount
            Select Case payObj.PayTypeID
                Case 1
                    ' Only the cash payment at indexForLastPayByCash shows change, and its printed
                    ' amount is the tendered cash, which is Amount plus cashChange. For example,
                    ' an amount of 80 with change of 20 prints Cash 100 and Change 20. Every other
                    ' cash payment prints its plain amount.
                    If j = indexForLastPayByCash Then
                        tempCashPrice = payObj.Amount + cashChange
                        ' For non-OPOS printing, cash and change go on two separate rows. For OPOS
                        ' printing, the change text is passed as the fourth text argument of a
                        ' single row.
                        If isOPOSPrinting = False Then
                            ' Change line Cash amount and Change to 2 line
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, POSLanguageFunction.GetLanguageText(24, 49, "Cash :") & " " & Format(tempCashPrice, clsUtilData.StringFormat_Price), "", "", "", False, 0, 0, 1))
                            tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 50, "Change :") & Format(cashChange, clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(2, 8, "", "", tempOtherPrice, "", False, 0, 0, 0))
                        Else
                            tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 50, "Change :") & Format(cashChange, clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, POSLanguageFunction.GetLanguageText(24, 49, "Cash :") & " " & Format(tempCashPrice, clsUtilData.StringFormat_Price), _
                                                                              "", "", tempOtherPrice, False, 0, 0, 0))
                        End If
                    Else
                        tempCashPrice = payObj.Amount
                        tempOtherPrice = ""
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 49, "Cash :") & " " & Format(tempCashPrice, clsUtilData.StringFormat_Price), _
                                                                          "", tempOtherPrice))
                    End If

                Case 5, 6, 7
                    tempOtherPrice = payObj.PaidByName
                    ' Names longer than 22 characters are cut to their first 20 characters plus
                    ' four dots. A 25-character name therefore becomes 24 characters.
                    If Len(tempOtherPrice) > 22 Then tempOtherPrice = Mid(tempOtherPrice, 1, 20) & "...."

                    Select Case payObj.PayTypeID
                        Case 5
                            tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 51, "Credit : ") & tempOtherPrice
                        Case 6
                            tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 110, "จากแต้มสะสม") & tempOtherPrice
                        Case 7
                            tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 53, "Money Coupon : ") & tempOtherPrice
                    End Select
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempOtherPrice, "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))

                Case 3
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 54, "Smartcard ID :") & " " & payObj.SmartCardID, _
                                                                                          "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))

                Case 9
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 55, "Prepaid :") & " " & payObj.PaidByName, "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))

                Case 4
                    tempOtherPrice = payObj.CreditCardno
                    If tempOtherPrice <> "" Then
                        ' Cheque numbers longer than 12 characters keep their first 12 characters
                        ' followed by three dots. Empty numbers are left as they are.
                        If Len(tempOtherPrice) > 12 Then tempOtherPrice = Mid(tempOtherPrice, 1, 12) & "..."
                    End If
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 56, "Cheque :") & " " & tempOtherPrice, "", _
                                                                                          Format(payObj.Amount, clsUtilData.StringFormat_Price)))

                Case 2
                    tempOtherPrice = payObj.CreditCardno
                    ' The card type, when present, replaces the localized credit card label in
                    ' front of the card number.
                    If payObj.CreditCardType <> "" Then
                        tempOtherPrice = payObj.CreditCardType & " " & tempOtherPrice
                    Else
                        tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 57, "Credit card :") & " " & tempOtherPrice
                    End If

                    ' The length check counts the label text plus the formatted amount. Under 35
                    ' characters, both share one row. Otherwise the label gets its own row and the
                    ' amount follows on the next row.
                    If Len(tempOtherPrice & Format(payObj.Amount, clsUtilData.StringFormat_Price)) < 35 Then
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempOtherPrice, "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))
                    Else
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, tempOtherPrice, "", ""))
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(2, 5, "", "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))
                    End If

                Case 1300
                    ' Payment types 1300 and 1301 each print two rows: a prefixed, trimmed
                    ' PaidByName with the amount, then a transaction ID row taken from
                    ' CreditCardno.
                    tempOtherPrice = "QR\ " & Trim(payObj.PaidByName)
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempOtherPrice, "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))
                    tempOtherPrice2 = "Trans ID : " & payObj.CreditCardno
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, tempOtherPrice2, "", ""))

                Case 1301
                    tempOtherPrice = "Wallet\ " & Trim(payObj.PaidByName)
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempOtherPrice, "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))
                    tempOtherPrice2 = "Trans ID : " & payObj.CreditCardno
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, tempOtherPrice2, "", ""))


                ' Payment type 1004 adds no row at all.
                Case 1004
                    'nothing

                Case Else
                    ' The length check includes the appended " : ". A longer result keeps 22
                    ' characters and gets four dots, so it can reach 26 characters.
                    tempOtherPrice = payObj.PaidByName & " : "

                    If Len(tempOtherPrice) > 22 Then tempOtherPrice = Mid(tempOtherPrice, 1, 22) & "...."

                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempOtherPrice, "", Format(payObj.Amount, clsUtilData.StringFormat_Price)))

            End Select
        Next

        ' Change that does not belong to the cash payment is printed only when it is nonzero,
        ' after every payment row.
        If otherCashChange <> 0 Then
            tempOtherPrice = POSLanguageFunction.GetLanguageText(24, 50, "Change :")
            tempOtherPrice2 = Format(otherCashChange, clsUtilData.StringFormat_Price)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempOtherPrice, "", tempOtherPrice2))
        End If
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))
    End Sub

    ''' <summary>
    ''' Prints the average sale per customer, but only for the transaction shop interface when the
    ''' PrintAveragePricePerCustomer property equals 1.
    ''' </summary>
    Friend Sub InsertReceiptAveragePerCustomerIntoDataTableWhenPrintBillDetail(ByVal clsVariable As ClassGlobalVariable, _
                                                                              ByVal totalSalePrice As Decimal, _
                                                                              ByVal noCustomer As Integer)

        Try
            ' Any exception, such as a failing property lookup, is swallowed, and nothing is
            ' printed in that case.
            If clsUtilData.POSCurrentInterface = ShopType.ShopWithTransaction And clsUtilData.POSShopProperty("PrintAveragePricePerCustomer") = 1 Then
                Dim avgPricePerCus As Decimal
                ' A customer count of zero or less is treated as 1, which avoids dividing by zero.
                ' The whole total then prints as the average; otherwise, 1000 over 3 customers
                ' prints the formatted 333.33 value.
                If noCustomer <= 0 Then noCustomer = 1
                avgPricePerCus = totalSalePrice / noCustomer
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 63, "Average Per Customer"), "", Format(avgPricePerCus, clsUtilData.StringFormat_Price)))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lists cancelled order lines under a heading. An empty table prints neither the heading nor
    ''' any rows.
    ''' </summary>
    Friend Sub InsertDeleteOrderAfterPrintBillDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, _
                                                                 ByVal dtDeleteOrder As DataTable)

        If dtDeleteOrder.Rows.Count = 0 Then Exit Sub
        Dim tempText As String
        Dim tempPrice As Decimal
        Dim i As Integer

        tempText = POSLanguageFunction.GetLanguageText(24, 67, "รายการที่ยกเลิก")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", tempText, ""))

        For i = 0 To dtDeleteOrder.Rows.Count - 1
            ' A null product name prints as a blank name, but the row is still printed.
            If Not IsDBNull(dtDeleteOrder.Rows(i)("ProductName")) Then
                tempText = dtDeleteOrder.Rows(i)("ProductName")
            Else
                tempText = ""
            End If
            ' The line price is the unit price multiplied by the changed quantity. For example, 45
            ' × 2 gives 90, and the quantity is printed in the middle field.
            tempPrice = dtDeleteOrder.Rows(i)("ProductPrice") * dtDeleteOrder.Rows(i)("ChangeAmount")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(4, 5, tempText, Format(dtDeleteOrder.Rows(i)("ChangeAmount"), clsUtilData.StringFormat_Amount), Format(tempPrice, clsUtilData.StringFormat_Price)))
        Next
    End Sub

    ''' <summary>
    ''' Prints the block that refers to an earlier receipt, reading only the first row of
    ''' dtReferTrans. An empty table prints nothing, not even the heading.
    ''' </summary>
    Friend Sub InsertReferenceFromVoidTransactionIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal dtReferTrans As DataTable, ByVal transPayAmount As Decimal)

        If dtReferTrans.Rows.Count = 0 Then Exit Sub

        Dim tempText As String
        Dim tempPrice As String

        tempText = POSLanguageFunction.GetLanguageText(24, 97, "อ้างอิงจากใบเสร็จ ")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, tempText, "", ""))

        ' Except in manual clone mode, the referenced receipt number is rebuilt by
        ' GetReceiptHeader from its stored header, year, month and ID, then printed with that
        ' receipt's paid amount.
        If clsUtilData.POSCloneTransactionType <> CloneTransactionType.Manual Then
            ' A null header is overwritten with an empty string in the caller's table row itself,
            ' so GetReceiptHeader receives a string.
            If IsDBNull(dtReferTrans.Rows(0)("DocumentTypeHeader")) Then dtReferTrans.Rows(0)("DocumentTypeHeader") = ""
            tempText = GetReceiptHeader(dtReferTrans.Rows(0)("DocumentTypeHeader"), clsUtilData.POSResetReceiptType, _
                                        dtReferTrans.Rows(0)("ReceiptYear"), dtReferTrans.Rows(0)("ReceiptMonth"), dtReferTrans.Rows(0)("ReceiptID"))
            tempPrice = Format(dtReferTrans.Rows(0)("ReceiptPayPrice"), clsUtilData.StringFormat_Price)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempText, "", tempPrice))
        End If

        ' For companies other than Retail, the block also prints the price difference, the void
        ' reason and who authorized the void, followed by a closing row.
        If clsUtilData.POSMainSystemCompany <> MainSystemForCompany.Retail Then
            tempText = POSLanguageFunction.GetLanguageText(24, 98, "ผลต่างกับใบเสร็จนี้")
            ' The difference is the current payment minus the referenced receipt's payment. For
            ' example, 500 against 450 prints 50, and a lower current payment prints a negative
            ' value.
            tempPrice = Format(transPayAmount - dtReferTrans.Rows(0)("ReceiptPayPrice"), clsUtilData.StringFormat_Price)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, tempText, "", tempPrice))

            If IsDBNull(dtReferTrans.Rows(0)("VoidReason")) Then dtReferTrans.Rows(0)("VoidReason") = ""

            tempText = "Reason : " & dtReferTrans.Rows(0)("VoidReason")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, tempText, "", ""))

            tempText = "Authorized By"
            ' When the receipt format hides staff codes, only the first name follows "Authorized
            ' By". Otherwise the code and first name are printed, separated by two spaces.
            If clsVariable.receiptFormat.NotPrintOrderStaffCode = True Then
                tempText = tempText & " " & dtReferTrans.Rows(0)("StaffFirstName")
            Else
                tempText = tempText & " " & dtReferTrans.Rows(0)("StaffCode") & "  " & dtReferTrans.Rows(0)("StaffFirstName")
            End If

            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, tempText, "", ""))

            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
        End If
    End Sub

    ''' <summary>
    ''' For each coupon issued by this sale, appends the voucher image, promotion header lines,
    ''' voucher number, voucher type, expiry date and promotion footer lines, in that order. Header
    ''' and footer rows for all involved promotions are fetched in one query before the loop.
    ''' </summary>
    Friend Sub InsertCreateNextReceiptCouponIntoList(ByVal clsVariable As ClassGlobalVariable, _
                                                    ByVal dtNextReceiptCoupon As DataTable)
        Dim i, j As Integer

        Dim folderVoucherImage As String

        ' Images are looked up by file name in the Resources\Promotion folder under the
        ' application's startup path.
        folderVoucherImage = Application.StartupPath & Path.DirectorySeparatorChar & "Resources\Promotion" & Path.DirectorySeparatorChar

        If dtNextReceiptCoupon.Rows.Count = 0 Then Exit Sub

        Dim tempFileName As String
        Dim tempStringPromoID As String

        ' Despite its name, tempFileName first holds the string "0, 1", passed as the last query
        ' argument. This matches the two line types, 0 and 1, later requested from
        ' InsertPromotionReceiptHeaderFooterIntoList. The variable is reused for image paths
        ' inside the loop.
        tempFileName = 0 & ", " & 1


        tempStringPromoID = ""
        For i = 0 To dtNextReceiptCoupon.Rows.Count - 1
            ' The promotion IDs are joined with ", ", and the trailing separator is cut off in the
            ' call below. For example, IDs 12 and 15 give "12, 15, ", which becomes "12, 15".
            ' Repeated IDs are not removed. The earlier empty-table exit guarantees the string is
            ' not empty.
            tempStringPromoID = tempStringPromoID & dtNextReceiptCoupon.Rows(i)("CreateFromPromotionID") & ", "
        Next

        Dim dtPriceGroupHeaderFooter As DataTable = PrintReceiptMySQL.GetPromotionHeaderFooter(clsVariable.POSDBUtil, clsVariable.POSConn, Mid(tempStringPromoID, 1, Len(tempStringPromoID) - 2), tempFileName)

        For i = 0 To dtNextReceiptCoupon.Rows.Count - 1
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

            tempFileName = folderVoucherImage & dtNextReceiptCoupon.Rows(i)("VoucherHeader") & ".png"

            ' The image row is added only when a PNG named after VoucherHeader exists, so a
            ' missing image just skips that row.
            If File.Exists(tempFileName) Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(17, 5, tempFileName, "", ""))
            End If

            If dtPriceGroupHeaderFooter.Rows.Count <> 0 Then InsertPromotionReceiptHeaderFooterIntoList(clsVariable, dtPriceGroupHeaderFooter, dtNextReceiptCoupon.Rows(i)("CreateFromPromotionID"), 0)

            ' A coupon without a voucher number prints no number row. A missing or failing
            ' PrintBarCodeForCouponVoucherInReciept setting falls back to plain text instead of a
            ' barcode.
            If Not IsDBNull(dtNextReceiptCoupon.Rows(i)("CreateVoucherNo")) Then
                Dim checkPrintBarcodeCoupon As Boolean = False
                Try
                    If clsUtilData.POSShopProperty("PrintBarCodeForCouponVoucherInReciept") = 1 Then
                        checkPrintBarcodeCoupon = True
                    Else
                        checkPrintBarcodeCoupon = False
                    End If
                Catch ex As Exception
                    checkPrintBarcodeCoupon = False
                End Try

                If checkPrintBarcodeCoupon = True Then
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(14, 5, dtNextReceiptCoupon.Rows(i)("CreateVoucherNo"), "", ""))
                Else
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, dtNextReceiptCoupon.Rows(i)("CreateVoucherNo"), "", ""))
                End If
            End If

            If dtPriceGroupHeaderFooter.Rows.Count = 0 Then
                j = 0
            Else
                ' j counts the header and footer rows fetched for this coupon's promotion. The
                ' voucher type name is printed only when that promotion has none.
                j = dtPriceGroupHeaderFooter.Select("PriceGroupID = " & dtNextReceiptCoupon.Rows(i)("CreateFromPromotionID")).Count
            End If

            If j = 0 Then
                If Not IsDBNull(dtNextReceiptCoupon.Rows(i)("VoucherTypeName")) Then
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 4, POSLanguageFunction.GetLanguageText(24, 68, "ได้รับ") & " " & dtNextReceiptCoupon.Rows(i)("VoucherTypeName"), "", ""))
                End If
            End If

            If Not IsDBNull(dtNextReceiptCoupon.Rows(i)("ExpireDate")) Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 4, POSLanguageFunction.GetLanguageText(24, 69, "วันหมดอายุ") & " " & FormatDateTimeForDisplay(dtNextReceiptCoupon.Rows(i)("ExpireDate"), clsUtilData.StringFormat_PrintReceiptDate, clsUtilData.CurrentCultureString), "", ""))
            End If

            If dtPriceGroupHeaderFooter.Rows.Count <> 0 Then InsertPromotionReceiptHeaderFooterIntoList(clsVariable, dtPriceGroupHeaderFooter, dtNextReceiptCoupon.Rows(i)("CreateFromPromotionID"), 1)

        Next

    End Sub

    ''' <summary>
    ''' Appends the fetched promotion rows matching one price group and one line type. The coupon
    ''' method calls it with line type 0 before the voucher details and with 1 after them.
    ''' </summary>
    Private Sub InsertPromotionReceiptHeaderFooterIntoList(ByVal clsVariable As ClassGlobalVariable, _
                                                            ByVal dtPromoHeaderFooter As DataTable, _
                                                            ByVal priceGroupID As Integer, _
                                                            ByVal lineType As Integer)
        Dim strLine As String
        Dim i As Integer

        If dtPromoHeaderFooter.Rows.Count = 0 Then Exit Sub

        Dim rows() As DataRow

        Dim linePositionType As String
        Dim lineDescription As String
        Dim lineQRCode As String

        strLine = "PriceGroupID = " & priceGroupID & " AND LineType = " & lineType

        rows = dtPromoHeaderFooter.Select(strLine)

        Dim objPrintPosition As Object

        For i = 0 To rows.Length - 1
            ' A null TextInLine is treated as an empty line, which still produces a printed row.
            If IsDBNull(rows(i)("TextInLine")) Then
                strLine = ""
            Else
                strLine = rows(i)("TextInLine")
            End If
            ' The three outputs are cleared for every row before GetHeaderFooterStringAndQRCode is
            ' called. Whether a QR row follows depends only on the lineQRCode value left after
            ' that call.
            linePositionType = ""
            lineDescription = ""
            lineQRCode = ""
            GetHeaderFooterStringAndQRCode(strLine, linePositionType, lineDescription, lineQRCode)

            ' When a QR code is present, the printed text is rebuilt from the position type and
            ' description instead of the raw TextInLine.
            If lineQRCode <> "" Then strLine = linePositionType & " " & lineDescription
            objPrintPosition = rows(i)("PrintPosition")
            ' PrintPosition 1 puts the text in the middle field and 2 in the right field. Position
            ' 0 and any other value use the first field.
            If objPrintPosition = 0 Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 4, strLine, "", ""))
            ElseIf objPrintPosition = 1 Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 4, "", strLine, ""))
            ElseIf objPrintPosition = 2 Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(2, 4, "", "", strLine))
            Else
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 4, strLine, "", ""))
            End If

            If lineQRCode <> "" Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(15, 2, lineQRCode, "", ""))
            End If
        Next
    End Sub

#End Region

#Region "Insert Receipt Module"

    ''' <summary>
    ''' Lists each package product the member still has uses of, as returned for the given member,
    ''' product level, sale date and this computer's ID.
    ''' </summary>
    Friend Sub InsertReceiptPackageLeftIntoDataTable(ByVal clsVariable As ClassGlobalVariable, _
                                                      ByVal memberID As Integer, _
                                                      ByVal productLevelID As Integer, _
                                                      ByVal saleDate As Date)

        Dim dtStockLeft As DataTable
        Dim tempText As String
        Dim currentRow As DataRow
        Dim i As Integer

        dtStockLeft = PrintReceiptMySQL.GetMemberPurchaseSpaPackage(clsVariable.POSDBUtil, clsVariable.POSConn, memberID, productLevelID, saleDate, clsUtilData.POSComputerID)

        For i = 0 To dtStockLeft.Rows.Count - 1
            currentRow = dtStockLeft.Rows(i)
            ' Products with a LeftAmount of zero or less are skipped. Each remaining product gets
            ' one row with its name, a remaining label, the count and a unit label.
            If currentRow("LeftAmount") > 0 Then
                tempText = currentRow("ProductName") & "  " & POSLanguageFunction.GetLanguageText(24, 70, "คงเหลือ") & " " & currentRow("LeftAmount") & " " & POSLanguageFunction.GetLanguageText(24, 71, "ครั้ง")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, tempText, "", ""))
            End If
        Next

    End Sub

#Region "Insert Express"

#End Region

#End Region

#End Region


#End Region

End Module
