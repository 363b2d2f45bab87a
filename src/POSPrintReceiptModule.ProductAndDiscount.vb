' Builds the item, discount and total rows of a sales receipt by appending entries to the
' module-level list arrayPOSReceiptData, whose order is the print order. The single routine runs
' in stages: it first fills a DisplayNo for each voucher/coupon row, then prints every product
' line while summing item counts and prices, then prints the item-count line, the promotion and
' discount summary, service charge, other income, VAT, rounding and optional prepaid-card payment.
' Shop, computer and receipt-format settings pick which stages print and in which layout. The
' grand total is returned through TotalSalePrice.
#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports POSTypeClass
Imports POSTypeClass.ReceiptFormat_Data
Imports pRoMiSeUtil.pRoMiSeUtil
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports POSTypeClass.PrintReceiptOrder_Data

#End Region

Partial Module POSPrintReceiptModule

#Region "Print Receipt"

    ''' <summary>
    ''' Several input tables are changed in place: voucher rows get DisplayNo (and empty ReferenceNo
    ''' or VoucherHeader for nulls), product rows may get ProductTotalPrice overwritten, and
    ''' promotion summary rows may be removed or get PromoTypeID set. Each table must carry the
    ''' columns read below, since most reads are unguarded and a missing column throws out of the
    ''' routine.
    ''' </summary>
    Friend Sub InsertReceiptProductAndDiscountDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer,
    ByVal transComID As Integer, ByVal dtProductDetail As DataTable, ByVal dtPromoEachOrder As DataTable,
    ByVal dtProductGroupSummary As DataTable, ByVal dtPromotionSummary As DataTable,
    ByVal dtVoucherCoupon As DataTable, ByVal otherPercentDiscount As Decimal, ByVal otherAmountDiscount As Decimal,
    ByVal transExcludeVAT As Decimal, ByVal serviceChargeNotIncludeVAT As Decimal, ByVal serviceChargeVAT As Decimal,
    ByVal serviceChargePercent As Decimal, ByVal scdExemptVAT As Decimal, ByVal dtOtherIncome As DataTable,
    ByVal vatPercent As Decimal, ByVal productInBuffetAmount As Integer, ByVal isPrintAtPayBill As Boolean,
    ByVal noOfBookOrder As Integer, ByVal columnTypeForPrintProductDetail As Integer, ByVal isPrintOtherReceiptType As Integer,
    ByRef TotalSalePrice As Decimal, ByVal transactionBuffetTime As Integer, ByVal printProductShortenBill As Integer, ByVal useNoRoundingPriceInPayment As Integer)
        ' SubTotal is a scratch value reused for a line price, a unit price, a discount amount and
        ' a rounding difference; read it only right after it is set.
        Dim Mmbdisc, Stfdisc, TotalDisc, TotalPromoPriceBfDiscount, TotalOtherPercentDisc, SubTotal As Decimal
        Dim isPrintPromotion As Boolean = False
        Dim transactionBuffetDateTime, beforeBuffetDateTime As DateTime
        ' SubTotalPrice sums SalePrice across all products and grows into the printed grand total,
        ' while totalproductPrice sums ProductTotalPrice. Their gap feeds the
        ' promotion-and-discount figure.
        Dim SubTotalPrice, TotalPromoPrice, TotalItems, PromoDisc, totalproductPrice As Decimal
        Dim lastVoucherIndex, i As Integer
        Dim strDataValue, strDataDisplay, strPriceText, strAuthorizeStaffName, strDescriptionHeader, strQtyHeader As String
        Dim drVoucher() As DataRow

#Region "Voucher and Coupon"


        ' Sums over the rows with TypeID 5: the face value of the vouchers and the amount actually
        ' used against this bill.
        Dim totalVoucherPrice As Decimal = 0
        Dim totalUsedVoucherPrice As Decimal = 0

        ' This pass only prepares DisplayNo for each row; the numbers are printed later, either
        ' joined on one line or next to a matching promotion.
        lastVoucherIndex = dtVoucherCoupon.Rows.Count - 1
        For i = 0 To lastVoucherIndex
            Select Case dtVoucherCoupon.Rows(i)("TypeID")
                Case 5
                    totalVoucherPrice += dtVoucherCoupon.Rows(i)("OriginalAmount")
                    totalUsedVoucherPrice += dtVoucherCoupon.Rows(i)("UsedAmount")
            End Select

            ' The reuse flag is read from ReuseCoupon and falls back to IsReuse when that read
            ' throws, so the routine accepts voucher tables with either column name.
            Dim isReuseCoupon As Integer
            Try
                isReuseCoupon = dtVoucherCoupon.Rows(i)("ReuseCoupon")
            Catch ex As Exception
                isReuseCoupon = dtVoucherCoupon.Rows(i)("IsReuse")
            End Try
            ' The DisplayNo source is chosen in order: a required reference number wins, then a
            ' non-reusable coupon's own number, and a reusable coupon gets an empty DisplayNo so
            ' it is left out of the printed list.
            If dtVoucherCoupon.Rows(i)("RequireReferenceNo") <> 0 Then
                If IsDBNull(dtVoucherCoupon.Rows(i)("ReferenceNo")) Then dtVoucherCoupon.Rows(i)("ReferenceNo") = ""
                dtVoucherCoupon.Rows(i)("DisplayNo") = dtVoucherCoupon.Rows(i)("ReferenceNo")
            ElseIf isReuseCoupon <> 1 Then
                Try
                    ' If CouponVoucherNo cannot be read or is null, the header-based number
                    ' below is built instead.
                    dtVoucherCoupon.Rows(i)("DisplayNo") = dtVoucherCoupon.Rows(i)("CouponVoucherNo")
                Catch ex As Exception
                    dtVoucherCoupon.Rows(i)("DisplayNo") = ""
                End Try

                ' Reached only when no coupon/voucher number was found; a number is built from the
                ' header and the zero-padded VoucherID instead.
                If dtVoucherCoupon.Rows(i)("DisplayNo").ToString = "" Then
                    If IsDBNull(dtVoucherCoupon.Rows(i)("VoucherHeader")) Then dtVoucherCoupon.Rows(i)("VoucherHeader") = ""
                    Dim strVoucherID As String = dtVoucherCoupon.Rows(i)("VoucherID")
                    ' Pads on the left to six digits: VoucherID 42 becomes "000042", so header "A"
                    ' gives "A/000042", and a null header gives "/000042". IDs already six digits
                    ' or longer stay as they are.
                    Do While Len(strVoucherID) < 6
                        strVoucherID = "0" & strVoucherID
                    Loop
                    dtVoucherCoupon.Rows(i)("DisplayNo") = dtVoucherCoupon.Rows(i)("VoucherHeader") & "/" & strVoucherID
                End If
            Else
                dtVoucherCoupon.Rows(i)("DisplayNo") = ""
            End If

        Next

#End Region

        ' The separator row is added only when the bill is not shortened at check-bill time, and
        ' only for one main-system company value.
        If (isPrintAtPayBill = True And FrontUtil.clsUtilData.POSComputerProperty("ShortenBillWhenCheckbill") = 0) Or
            isPrintAtPayBill = False Then
            If FrontUtil.clsUtilData.POSMainSystemCompany = POSTypeClass.MainSystemForCompany.CONTINENTAL_M Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "0.25"))
            End If
        End If

        'print product List
        If isPrintOtherReceiptType <> 1 And
                clsVariable.ForMalayformat = True Then
            Select Case columnTypeForPrintProductDetail
                Case 2
                    strQtyHeader = FrontUtil.POSLanguageFunction.GetLanguageText(24, 157, "Qty.") ' "จน."
                    strDescriptionHeader = "   " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 158, "Description") ' "รายละเอียด"
                    strPriceText = FrontUtil.POSLanguageFunction.GetLanguageText(24, 159, "Unit") ' "ราคาต่อหน่วย"
                    strDataDisplay = FrontUtil.POSLanguageFunction.GetLanguageText(24, 160, "Total") '"ยอดรวม"
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(12, 5, strQtyHeader, strPriceText, strDataDisplay, strDescriptionHeader, False))
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", "", "", False))
            End Select
        End If

        ' The counters are cleared before the loop; the remaining accumulators rely on the default
        ' zero of Decimal locals.
        TotalDisc = 0 : TotalPromoPrice = 0 : TotalPromoPriceBfDiscount = 0
        beforeBuffetDateTime = DateTime.MinValue
        ' Totals are added for every product row, even when its printed line is skipped for a
        ' shortened bill below, so the summary figures always cover the whole bill.
        For i = 0 To dtProductDetail.Rows.Count - 1
            ' Rows with a nonzero IsFlexible are not counted as items; when that read or
            ' comparison throws, the quantity is counted anyway.
            Try
                If dtProductDetail.Rows(i)("IsFlexible") = 0 Then
                    TotalItems += dtProductDetail.Rows(i)("ProductAmount")
                End If
            Catch ex As Exception
                TotalItems += dtProductDetail.Rows(i)("ProductAmount")
            End Try

            ' For a ProductSetType of zero or more, the caller's row gets ProductTotalPrice
            ' replaced by ProductRetailPrice before it is summed and printed. Negative set types
            ' keep their stored total.
            If dtProductDetail.Rows(i)("ProductSetType") >= 0 Then dtProductDetail.Rows(i)("ProductTotalPrice") = dtProductDetail.Rows(i)("ProductRetailPrice")

            totalproductPrice += dtProductDetail.Rows(i)("ProductTotalPrice")
            SubTotalPrice += dtProductDetail.Rows(i)("SalePrice")

            ' The PDS format sums the include-all prices for its own ITEMS line. The Philippines
            ' format removes the exempt-VAT share of VATType 1 rows from both totals; for example,
            ' a 112 total with 12 exempt counts as 100.
            Select Case clsVariable.receiptFormat.ReceiptFormType
                Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                    TotalPromoPriceBfDiscount += dtProductDetail.Rows(i)("SalePriceBeforeDiscountIncludeAll")
                    TotalPromoPrice += dtProductDetail.Rows(i)("SalePriceIncludeAll")
                Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                    If dtProductDetail.Rows(i)("VATType") = 1 Then
                        totalproductPrice -= dtProductDetail.Rows(i)("TotalRetailPriceSCDExemptVAT")
                        SubTotalPrice -= dtProductDetail.Rows(i)("SalePriceSCDExemptVAT")
                    End If
            End Select

            ' Product lines are printed unless this is a pay-bill print with
            ' printProductShortenBill set.
            If (isPrintAtPayBill = True And printProductShortenBill = 0) Or
                isPrintAtPayBill = False Then
                ' Buffet time lines appear only when the format asks for them, the shop has the
                ' buffet feature, and this is not a pay-bill print.
                If clsVariable.receiptFormat.Buffet_PrintTimeForEachBuffetProduct <> ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.NoPrint And
                FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 And
                isPrintAtPayBill = False Then
                    If dtProductDetail.Rows(i)("IsBuffetProduct") = 1 Then
                        If IsDBNull(dtProductDetail.Rows(i)("SubmitOrderDateTime")) = False Then
                            transactionBuffetDateTime = dtProductDetail.Rows(i)("SubmitOrderDateTime")
                            Select Case clsVariable.receiptFormat.Buffet_PrintTimeForEachBuffetProduct
                                Case ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.PrintAtFirstBuffetProduct
                                    If beforeBuffetDateTime <> Nothing Then beforeBuffetDateTime = transactionBuffetDateTime
                                Case ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.PrintInEachBuffetProduct

                            End Select
                            ' A Time In/Time Out line is printed whenever a buffet product's
                            ' submit time differs from the last one printed. The end time adds
                            ' transactionBuffetTime minutes, so 18:00 with 90 minutes shows 19:30.
                            If beforeBuffetDateTime <> transactionBuffetDateTime Then
                                Dim strBuffetDateTimeText As String
                                Dim transactionBuffetEndDateTime As DateTime
                                transactionBuffetEndDateTime = transactionBuffetDateTime.AddMinutes(transactionBuffetTime)
                                strBuffetDateTimeText = FrontUtil.POSLanguageFunction.GetLanguageText(24, 100, "Time In") & " " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(transactionBuffetDateTime, FrontUtil.clsUtilData.StringFormat_PrintReceiptTime, FrontUtil.clsUtilData.CurrentCultureString) & "   " _
                                & FrontUtil.POSLanguageFunction.GetLanguageText(24, 101, "Time Out") & " " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(transactionBuffetEndDateTime, FrontUtil.clsUtilData.StringFormat_PrintReceiptTime, FrontUtil.clsUtilData.CurrentCultureString)

                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 9, strBuffetDateTimeText))
                                beforeBuffetDateTime = transactionBuffetDateTime
                            End If
                        End If
                    End If
                End If

                ' Rows with OrderStatusID 5 get the language text 117 put in front of the product
                ' name.
                If dtProductDetail.Rows(i)("OrderStatusID") = 5 Then
                    strDataValue = Trim(" " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 117, "p") & " " & dtProductDetail.Rows(i)("ProductName"))
                Else
                    strDataValue = dtProductDetail.Rows(i)("ProductName")
                End If

                ' With prefix printing, the label set depends on DisplayReceiptVATableType. When
                ' it is 2, VATType 0 gets "(N)", 1 gets "(I)" and 2 gets none; otherwise 0 gets
                ' "(N)", 1 gets none and 2 gets "(E)".
                Select Case clsVariable.receiptFormat.PrintPrefixVATType
                    Case ReceiptFormat_Data.PrintVATType.PrintPrefixVATType
                        If FrontUtil.clsUtilData.POSShopProperty("DisplayReceiptVATableType") = 2 Then
                            Select Case dtProductDetail.Rows(i)("VATType")
                                Case 0
                                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 132, "(N)") & " " & strDataValue
                                Case 1
                                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 133, "(I)") & " " & strDataValue
                                Case 2
                                    strDataValue = strDataValue
                            End Select
                        Else
                            Select Case dtProductDetail.Rows(i)("VATType")
                                Case 0
                                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 132, "(N)") & " " & strDataValue
                                Case 1
                                    strDataValue = strDataValue
                                Case 2
                                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 134, "(E)") & " " & strDataValue
                            End Select
                        End If
                End Select

                ' strDataDisplay carries the formatted quantity and strPriceText the line price.
                strDataDisplay = Format(dtProductDetail.Rows(i)("ProductAmount"), FrontUtil.clsUtilData.StringFormat_Amount)
                ' The line price follows the same format rules as the running totals, so a
                ' Philippines VATType 1 line shows the total minus its exempt-VAT share, matching
                ' what was added to totalproductPrice.
                Select Case clsVariable.receiptFormat.ReceiptFormType
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                        SubTotal = dtProductDetail.Rows(i)("SalePriceBeforeDiscountIncludeAll")
                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                        SubTotal = dtProductDetail.Rows(i)("ProductTotalPrice")
                        If dtProductDetail.Rows(i)("VATType") = 1 Then
                            SubTotal -= dtProductDetail.Rows(i)("TotalRetailPriceSCDExemptVAT")
                        End If
                    Case Else
                        SubTotal = dtProductDetail.Rows(i)("ProductTotalPrice")
                End Select
                strPriceText = Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)

                ' The after-price mode always appends a label for VATType 0, 1 and 2. Trim removes
                ' the trailing space when the language text is empty.
                Select Case clsVariable.receiptFormat.PrintPrefixVATType
                    Case ReceiptFormat_Data.PrintVATType.PrintVATTypeAfterPrice
                        Select Case dtProductDetail.Rows(i)("VATType")
                            Case 0
                                strPriceText = Trim(strPriceText & " " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 132, "(N)"))
                            Case 1
                                strPriceText = Trim(strPriceText & " " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 133, "(I)"))
                            Case 2
                                strPriceText = Trim(strPriceText & " " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 134, "(E)"))

                        End Select
                End Select

                ' Receipt type 1 gets a plain name-and-quantity line with no price and no discount
                ' detail.
                If isPrintOtherReceiptType <> 1 Then
                    ' Column type 1 puts quantity first, 2 adds a unit-price column, 3 uses a
                    ' combined quantity-and-name text, and any other value prints name, quantity
                    ' and price.
                    Select Case columnTypeForPrintProductDetail
                        Case 1
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(13, 5, strDataDisplay, strDataValue, strPriceText))
                        Case 2
                            ' The unit price is the line total divided by the quantity, for
                            ' example 150 / 3 = 50. A zero quantity shows 0 instead of dividing by
                            ' zero.
                            If dtProductDetail.Rows(i)("ProductAmount") <> 0 Then
                                Select Case clsVariable.receiptFormat.ReceiptFormType
                                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                                        SubTotal = dtProductDetail.Rows(i)("SalePriceBeforeDiscountIncludeAll") / dtProductDetail.Rows(i)("ProductAmount")
                                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                                        SubTotal = dtProductDetail.Rows(i)("ProductTotalPrice")
                                        If dtProductDetail.Rows(i)("VATType") = 1 Then
                                            SubTotal -= dtProductDetail.Rows(i)("TotalRetailPriceSCDExemptVAT")
                                        End If
                                        SubTotal /= dtProductDetail.Rows(i)("ProductAmount")
                                    Case Else
                                        SubTotal = dtProductDetail.Rows(i)("ProductTotalPrice") / dtProductDetail.Rows(i)("ProductAmount")
                                End Select

                            Else
                                SubTotal = 0
                            End If
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(12, 5, strDataDisplay, Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price), strPriceText, strDataValue, False))
                        Case 3
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(19, 5, PrintReceiptOrder_Data.GetStringProductNameAndAmountFor3ColumnAmountFirstFullName(strDataDisplay, strDataValue), "", strPriceText))
                        Case Else
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(4, 5, strDataValue, strDataDisplay, strPriceText))
                    End Select

                    If isPrintPromotion = True Then
                        If dtProductDetail.Rows(i)("PricePromotionDiscount") <> 0 And FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill") = 1 Then
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 23, "Promotion Discount"), "", Format(-dtProductDetail.Rows(i)("PricePromotionDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                        End If
                        If dtProductDetail.Rows(i)("VoucherDiscount") <> 0 Then
                            If FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill") = 1 Then
                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 24, "Voucher"), "", Format(-dtProductDetail.Rows(i)("VoucherDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                            End If
                        End If
                    End If
                    ' Per-product discount detail is never printed for the PDS or Philippines
                    ' formats. For the others it prints only when PrintDiscountDetailInBill is 1.
                    Select Case clsVariable.receiptFormat.ReceiptFormType
                        Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC, ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount

                        Case Else
                            If FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill") = 1 Then
                                If isPrintPromotion = True Then
                                    For iPriority = 0 To FrontUtil.clsUtilData.CalculateDiscountPriority.Length - 1
                                        Select Case FrontUtil.clsUtilData.CalculateDiscountPriority(iPriority)
                                            Case POSTypeClass.DiscountType.MemberDiscount
                                                If dtProductDetail.Rows(i)("MemberDiscount") <> 0 Then
                                                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 25, "M-Discount"), "", Format(-dtProductDetail.Rows(i)("MemberDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                                                End If
                                            Case POSTypeClass.DiscountType.StaffDiscount
                                                If dtProductDetail.Rows(i)("StaffDiscount") <> 0 Then
                                                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 26, "S-Discount"), "", Format(-dtProductDetail.Rows(i)("StaffDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                                                End If
                                            Case POSTypeClass.DiscountType.CouponDiscount
                                                If dtProductDetail.Rows(i)("CouponDiscount") <> 0 Then
                                                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 27, "C-Discount"), "", Format(-dtProductDetail.Rows(i)("CouponDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                                                End If
                                            Case POSTypeClass.DiscountType.OtherDiscount
                                                If dtProductDetail.Rows(i)("OtherPercentDiscount") <> 0 Then
                                                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(4, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 28, "O-Discount"), Format(otherPercentDiscount, FrontUtil.clsUtilData.StringFormat_Percent) & " %", Format(-dtProductDetail.Rows(i)("OtherPercentDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                                                ElseIf dtProductDetail.Rows(i)("EachProductOtherDiscount") <> 0 Then
                                                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, "  " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 28, "O-Discount"), "", Format(-dtProductDetail.Rows(i)("EachProductOtherDiscount"), FrontUtil.clsUtilData.StringFormat_Price)))
                                                End If
                                        End Select
                                    Next
                                Else
                                    ' Per-order promotion rows are printed for this product
                                    ' through InsertPromotionForEachOrderIntoDataTable, which also
                                    ' receives TotalDisc and dtPromoEachOrder. Both are used again
                                    ' below when the totals and the promotion summary are
                                    ' adjusted.
                                    InsertPromotionForEachOrderIntoDataTable(clsVariable, dtProductDetail, i, dtPromoEachOrder, TotalDisc)
                                End If
                            End If
                    End Select
                Else
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", strDataDisplay))
                End If
            End If
        Next

        ' In the PDS format, the ITEMS line carries the include-all price before discount.
        Select Case clsVariable.receiptFormat.ReceiptFormType
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                Dim statusDisplayDetailSubTotal As Boolean = False
                If statusDisplayDetailSubTotal = True Then
                    PromoDisc = TotalPromoPriceBfDiscount - TotalPromoPrice - TotalDisc
                    If PromoDisc <> 0 Then
                        strDataValue = "Sub Total "
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(TotalPromoPriceBfDiscount, FrontUtil.clsUtilData.StringFormat_Price)))
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 32, "Promotion & Discount :"), "", "-" & Format(PromoDisc, FrontUtil.clsUtilData.StringFormat_Price))) 'Promotion & Discount :
                    End If

                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") & Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount) 'ITEMS :
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(TotalPromoPrice, FrontUtil.clsUtilData.StringFormat_Price)))

                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, ""))

                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5))
                    strDataValue = "Bill Summary"
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", strDataValue, ""))
                Else
                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") & Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount) 'ITEMS :
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(TotalPromoPriceBfDiscount, FrontUtil.clsUtilData.StringFormat_Price)))
                End If

        End Select

        ' The promotion-and-discount figure is list total minus sale total plus the amount-type
        ' other discount minus the used voucher amount. With 500 list, 420 sale, 20 other and 50
        ' voucher, the result is 50 and SubTotalPrice becomes 400.
        PromoDisc = totalproductPrice - SubTotalPrice + otherAmountDiscount - totalUsedVoucherPrice
        SubTotalPrice -= otherAmountDiscount
        If isPrintPromotion = False Then
            If FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill") = 1 Then
                Select Case clsVariable.receiptFormat.ReceiptFormType
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC

                    Case Else
                        ' Discounts already printed under each product are taken out of both the
                        ' list total and the summary discount, so they are not shown twice.
                        totalproductPrice -= TotalDisc
                        PromoDisc -= TotalDisc
                        If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryEachPromotionDetailInBill") = 1 Then

                            ' Promotion summary rows already printed per order are dropped. A
                            ' TypeID 6 row goes if any per-order row has TypeID 6, and any other
                            ' row goes if a per-order row has the same PriceGroupID. Rows with a
                            ' null PriceGroupID are kept.
                            For t = 0 To dtPromotionSummary.Rows.Count - 1
                                ' The For bound was fixed at the start, so after removals t can
                                ' pass the shrunken row count. This exit stops the loop before it
                                ' reads a missing row.
                                If t >= dtPromotionSummary.Rows.Count Then Exit For
                                For e = 0 To dtPromoEachOrder.Rows.Count - 1
                                    Dim statusRemoveFromSummary As Boolean = False
                                    If IsDBNull(dtPromotionSummary.Rows(t)("PriceGroupID")) = False Then
                                        Select Case dtPromotionSummary.Rows(t)("TypeID")
                                            Case 6
                                                If dtPromoEachOrder.Rows(e)("TypeID") = 6 Then
                                                    statusRemoveFromSummary = True
                                                End If
                                            Case Else
                                                If dtPromotionSummary.Rows(t)("PriceGroupID") = dtPromoEachOrder.Rows(e)("PriceGroupID") Then
                                                    statusRemoveFromSummary = True
                                                End If
                                        End Select

                                        If statusRemoveFromSummary = True Then
                                            dtPromotionSummary.Rows.RemoveAt(t)
                                            ' Stepping t back makes the next pass look again at
                                            ' the same index, which now holds the row that
                                            ' followed the removed one.
                                            t -= 1
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next

                        End If
                End Select
            End If
        End If

        ' The per-product-group summary is added when the shop property is on, before the closing
        ' separator.
        If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryProductGroupInBill") = 1 Then
            InsertSummaryEachProductGroupIntoList(clsVariable, dtProductGroupSummary, isPrintOtherReceiptType)
        End If

        ' The closing separator follows the same shortened-bill rule as the opening one, so both
        ' appear together or not at all.
        If (isPrintAtPayBill = True And FrontUtil.clsUtilData.POSComputerProperty("ShortenBillWhenCheckbill") = 0) Or _
            isPrintAtPayBill = False Then
            If FrontUtil.clsUtilData.POSMainSystemCompany = POSTypeClass.MainSystemForCompany.CONTINENTAL_M Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "0.25"))
            End If
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5))
        End If

        ' The PDS format prints the list total as Sub Total. The other formats print an ITEMS line
        ' with the count and the same total, adding the buffet plate count in brackets when
        ' productInBuffetAmount is nonzero.
        If clsVariable.receiptFormat.ReceiptFormType = ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC Then
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 34, "Sub Total......."), "", Format(totalproductPrice, FrontUtil.clsUtilData.StringFormat_Price)))
        Else
            Select Case FrontUtil.clsUtilData.POSMainSystemCompany
                Case POSTypeClass.MainSystemForCompany.LITTLE_WING
                    If productInBuffetAmount = 0 Then
                        strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") 'ITEMS :
                        strDataDisplay = Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount)
                    Else
                        strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") 'ITEMS :
                        strDataDisplay = Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount) & " (" & productInBuffetAmount & " " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 93, "จาน") & ")"
                    End If
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(4, 5, strDataValue, strDataDisplay, Format(totalproductPrice, FrontUtil.clsUtilData.StringFormat_Price)))
                Case Else
                    ' Receipt type 1 shows the count in the value column instead of a price,
                    ' matching its price-free product lines.
                    If isPrintOtherReceiptType <> 1 Then
                        If productInBuffetAmount = 0 Then

                            strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") & Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount)

                        Else
                            strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") & Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount) & " (" & productInBuffetAmount & " " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 93, "จาน") & ")"
                        End If
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(totalproductPrice, FrontUtil.clsUtilData.StringFormat_Price)))
                    Else
                        strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 29, "ITEMS :") 'ITEMS :
                        If productInBuffetAmount = 0 Then
                            strDataDisplay = Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount)
                        Else
                            strDataDisplay = Format(TotalItems, FrontUtil.clsUtilData.StringFormat_Amount) & " (" & productInBuffetAmount & " " & FrontUtil.POSLanguageFunction.GetLanguageText(24, 93, "จาน") & ")"
                        End If
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", strDataDisplay))
                    End If

            End Select
        End If

        ' A negative noOfBookOrder suppresses this line, while zero still prints it.
        If noOfBookOrder >= 0 Then 'จำนวนใบรายการ :
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 30, "จำนวนใบรายการ :") & noOfBookOrder))
        End If

#Region "New payment"
        ' When isPrintOtherReceiptType is 1, none of the totals below are printed and
        ' TotalSalePrice keeps the value passed in.
        If isPrintOtherReceiptType <> 1 Then
            ' With the per-promotion summary off, discounts print as aggregates: one voucher line,
            ' one promotion-and-discount line, an optional other-discount line and the joined
            ' voucher numbers.
            If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryEachPromotionDetailInBill") = 0 Then
                If totalVoucherPrice > 0 Then
                    strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 31, "Voucher") & " (" & Format(totalVoucherPrice, FrontUtil.clsUtilData.StringFormat_Price) & " )"
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", "-" & Format(totalUsedVoucherPrice, FrontUtil.clsUtilData.StringFormat_Price)))
                End If

                If PromoDisc > 0 Then
                    If otherAmountDiscount > 0 Then
                        ' The amount-type other discount is split out of the combined figure. With
                        ' PromoDisc 50 and other 20, the lines read -30 and -20. The first line is
                        ' skipped when the rest is not positive.
                        SubTotal = PromoDisc - otherAmountDiscount
                        If SubTotal > 0 Then
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 32, "Promotion & Discount :"), "", "-" & Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price))) 'ส่วนลดและโปรโมชั่น :
                        End If
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 33, "Other Discount"), "", "-" & Format(otherAmountDiscount, FrontUtil.clsUtilData.StringFormat_Price))) 'Other Discount
                    Else
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 32, "Promotion & Discount :"), "", "-" & Format(PromoDisc, FrontUtil.clsUtilData.StringFormat_Price))) 'ส่วนลดและโปรโมชั่น :
                    End If
                End If

                strDataValue = ""
                ' The non-empty display numbers are joined with ", " and the trailing separator is
                ' cut off, for example "A/000042, B7".
                For iRowVoucher = 0 To dtVoucherCoupon.Rows.Count - 1
                    If Trim(dtVoucherCoupon.Rows(iRowVoucher)("DisplayNo")) <> "" Then
                        strDataValue = strDataValue & dtVoucherCoupon.Rows(iRowVoucher)("DisplayNo") & ", "
                    End If
                Next
                If strDataValue <> "" Then
                    strDataValue = "   " & Mid(strDataValue, 1, Len(strDataValue) - 2)
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, strDataValue, "", ""))
                End If

            Else
                ' This mode prints one line per remaining promotion summary row. The member, staff
                ' and other discounts are first summed over all product rows, because TypeID 1 and
                ' 3 rows take their amount from these sums.
                For i = 0 To dtProductDetail.Rows.Count - 1
                    Mmbdisc += dtProductDetail.Rows(i)("MemberDiscount")
                    Stfdisc += dtProductDetail.Rows(i)("StaffDiscount")
                    TotalOtherPercentDisc += dtProductDetail.Rows(i)("OtherPercentDiscount") + dtProductDetail.Rows(i)("EachProductOtherDiscount")
                Next
                ' The other-discount pool is per-product other discounts plus the amount-type
                ' other discount. Each TypeID 6 row subtracts what it prints, and any positive
                ' rest prints as one extra line. With no summary rows, the pool is zeroed and
                ' nothing prints.
                TotalOtherPercentDisc = TotalOtherPercentDisc + otherAmountDiscount
                If dtPromotionSummary.Rows.Count = 0 Then TotalOtherPercentDisc = 0
                For i = 0 To dtPromotionSummary.Rows.Count - 1
                    Dim isConvertPromotionToBonus As Boolean = False
                    ' AmountType 2 or 4 always counts as converted to a bonus product; 1 or 3 does
                    ' only when PriceGroupID is in the configured conversion list. A missing
                    ' column leaves the flag False.
                    Try
                        Select Case dtPromotionSummary.Rows(i)("AmountType")
                            Case 2, 4
                                isConvertPromotionToBonus = True
                            Case 1, 3
                                If FrontUtil.clsUtilData.POSConvertNPromoToBonusProduct.ConvertNPromotionID.Length > 0 Then
                                    For iConvert = 0 To FrontUtil.clsUtilData.POSConvertNPromoToBonusProduct.ConvertNPromotionID.Length - 1
                                        If dtPromotionSummary.Rows(i)("PriceGroupID") = FrontUtil.clsUtilData.POSConvertNPromoToBonusProduct.ConvertNPromotionID(iConvert) Then
                                            isConvertPromotionToBonus = True
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                    Catch ex As Exception
                    End Try

                    ' A null PromoTypeID is stored back as 0 in the caller's row.
                    If IsDBNull(dtPromotionSummary.Rows(i)("PromoTypeID")) Then dtPromotionSummary.Rows(i)("PromoTypeID") = 0
                    ' TypeID 1 and 3 print the summed member and staff discounts, TypeID 2, 4 and
                    ' 5 print the row's DiscountPrice, and TypeID 6 prints DiscountPrice under the
                    ' Other Discount label with its percent when that is nonzero. Other types
                    ' print nothing, since their amount is 0.
                    Select Case dtPromotionSummary.Rows(i)("TypeID")
                        Case 1
                            strDataValue = dtPromotionSummary.Rows(i)("PromotionPriceName")
                            SubTotal = Mmbdisc
                        Case 2
                            strDataValue = dtPromotionSummary.Rows(i)("PromotionPriceName")
                            SubTotal = dtPromotionSummary.Rows(i)("DiscountPrice")
                        Case 3
                            strDataValue = dtPromotionSummary.Rows(i)("PromotionPriceName")
                            SubTotal = Stfdisc
                        Case 4
                            strDataValue = dtPromotionSummary.Rows(i)("PromotionPriceName")
                            SubTotal = dtPromotionSummary.Rows(i)("DiscountPrice")
                        Case 5
                            strDataValue = dtPromotionSummary.Rows(i)("PromotionPriceName")
                            SubTotal = dtPromotionSummary.Rows(i)("DiscountPrice")
                        Case 6
                            strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 33, "Other Discount")
                            If dtPromotionSummary.Rows(i)("OtherPercentDiscount") <> 0 Then
                                strDataValue = strDataValue & " " & Format(dtPromotionSummary.Rows(i)("OtherPercentDiscount"), FrontUtil.clsUtilData.StringFormat_Percent) & " %"
                            End If
                            SubTotal = dtPromotionSummary.Rows(i)("DiscountPrice")
                            ' For example, a pool of 50 and a TypeID 6 row of 35 leaves 15 for the
                            ' separate line at the end.
                            TotalOtherPercentDisc -= SubTotal
                        Case Else
                            strDataValue = ""
                            SubTotal = 0
                    End Select


                    strDataDisplay = ""
                    strAuthorizeStaffName = ""
                    Dim isPromotionPriceDetailReference As Boolean = False
                    ' TypeID 4 and 5 rows, and rows converted to a bonus, look up their matching
                    ' voucher rows so the voucher numbers and authorizing staff can be shown with
                    ' the discount.
                    Select Case dtPromotionSummary.Rows(i)("TypeID")
                        Case 4, 5
                            isPromotionPriceDetailReference = True
                        Case Else
                            If isConvertPromotionToBonus = True Then
                                isPromotionPriceDetailReference = True
                            End If
                    End Select
                    If isPromotionPriceDetailReference = True Then

                        drVoucher = GetCouponVoucherDataRowMatchPromotionSummary(clsVariable, dtVoucherCoupon, dtPromotionSummary, i)

                        For t = 0 To drVoucher.Length - 1
                            If Trim(drVoucher(t)("DisplayNo")) <> "" Then
                                strDataDisplay = strDataDisplay & drVoucher(t)("DisplayNo") & ", "
                            End If
                        Next

                        ' Only the first matching voucher row supplies the authorizing staff, and
                        ' only when the format asks for it and AuthorizeStaffID is nonzero. The
                        ' staff code is left out when NotPrintOrderStaffCode is set.
                        If drVoucher.Length <> 0 Then
                            If clsVariable.receiptFormat.PrintPromotionAuthorizeStaffName = True And
                                drVoucher(0)("AuthorizeStaffID") <> 0 Then
                                If clsVariable.receiptFormat.NotPrintOrderStaffCode = True Then
                                    strAuthorizeStaffName = drVoucher(0)("AuthorizeStaffFirstName")
                                Else
                                    strAuthorizeStaffName = drVoucher(0)("AuthorizeStaffCode") & "  " & drVoucher(0)("AuthorizeStaffFirstName")
                                End If
                            End If
                        End If

                    End If
                    ' Zero-amount rows are printed only when converted to a bonus product, so the
                    ' bonus still appears on the receipt as -0.
                    If SubTotal <> 0 Or (SubTotal = 0 And isConvertPromotionToBonus = True) Then
                        strPriceText = "-" & Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)
                        If strDataDisplay = "" Then
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", strPriceText))
                        Else
                            ' After the trailing ", " is removed, the voucher numbers go in
                            ' brackets on the discount line if the whole text fits on one printed
                            ' line in the product font. Otherwise they go on their own line
                            ' beneath it.
                            strDataDisplay = Mid(strDataDisplay, 1, Len(strDataDisplay) - 2)
                            Dim txtWholeLine As String = strDataValue & "(" & strDataDisplay & ") " & strPriceText
                            If IsPrintTextInOneLine(clsVariable, txtWholeLine, FrontUtil.clsUtilData.POSReceiptProductAndPaymentFont) Then
                                strDataValue = strDataValue & "(" & strDataDisplay & ")"
                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", strPriceText))
                            Else
                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", strPriceText))
                                strDataDisplay = "(" & strDataDisplay & ")"
                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, strDataDisplay, "", ""))
                            End If
                        End If

                        If strAuthorizeStaffName <> "" Then
                            strAuthorizeStaffName = FrontUtil.POSLanguageFunction.GetLanguageText(24, 125, "Auhtorize :") & " " & strAuthorizeStaffName
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(9, 5, strAuthorizeStaffName, "", ""))
                        End If

                    End If

                Next

                If TotalOtherPercentDisc > 0 Then arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 33, "Other Discount"), "", "-" & Format(TotalOtherPercentDisc, FrontUtil.clsUtilData.StringFormat_Price)))

            End If
            ' A Sub Total line is printed before charges whenever any discount or voucher was
            ' applied. It is skipped for one main-system company value and for the PDS format.
            If FrontUtil.clsUtilData.POSMainSystemCompany <> POSTypeClass.MainSystemForCompany.LITTLE_WING Then
                Select Case clsVariable.receiptFormat.ReceiptFormType
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC

                    Case Else
                        If PromoDisc <> 0 Or totalUsedVoucherPrice <> 0 Then
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 34, "Sub Total......."), "", Format(SubTotalPrice, FrontUtil.clsUtilData.StringFormat_Price))) 'Sub Total......=
                        End If
                End Select

            End If

            ' When DisplayReceiptVATableType is 2, service charge is shown without its VAT, which
            ' is added to the VAT line instead. Otherwise service charge includes its VAT.
            If serviceChargeNotIncludeVAT > 0 Then
                strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 35, "Service charge") 'Service charge
                If clsVariable.receiptFormat.NotPrintVATServiceChargePercent = False Then
                    strDataValue = strDataValue & " " & Format(serviceChargePercent, FrontUtil.clsUtilData.StringFormat_Percent) & "%"
                End If
                If FrontUtil.clsUtilData.POSShopProperty("DisplayReceiptVATableType") = 2 Then
                    SubTotal = serviceChargeNotIncludeVAT
                Else
                    SubTotal = serviceChargeNotIncludeVAT + serviceChargeVAT
                End If
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)))
            End If
            Dim transactionOtherIncomeAmount As Decimal = 0
            Dim transactionOtherIncomeVATAmount As Decimal = 0
            ' Other-income rows with IncomeStatus 3 or 4 are neither printed nor added to the
            ' totals.
            For iOtherIncome = 0 To dtOtherIncome.Rows.Count - 1
                Select Case dtOtherIncome.Rows(iOtherIncome)("IncomeStatus")
                    Case 3, 4
                    Case Else
                        strDataValue = dtOtherIncome.Rows(iOtherIncome)("DisplayName")
                        If FrontUtil.clsUtilData.POSShopProperty("DisplayReceiptVATableType") = 2 Then
                            SubTotal = dtOtherIncome.Rows(iOtherIncome)("Income")
                        Else
                            SubTotal = dtOtherIncome.Rows(iOtherIncome)("Income") + dtOtherIncome.Rows(iOtherIncome)("IncomeVAT")
                        End If
                        ' Default incomes show no quantity. For other incomes, a missing or
                        ' unformattable IncomeAmount also leaves the quantity blank, and the row
                        ' then uses the two-column layout.
                        If dtOtherIncome.Rows(iOtherIncome)("IsDefaultIncome") = 1 Then
                            strDataDisplay = ""
                        Else
                            Try
                                strDataDisplay = Format(dtOtherIncome.Rows(iOtherIncome)("IncomeAmount"), FrontUtil.clsUtilData.StringFormat_Amount)
                            Catch ex As Exception
                                strDataDisplay = ""
                            End Try
                        End If
                        If strDataDisplay = "" Then
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)))
                        Else
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(4, 5, strDataValue, strDataDisplay, Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)))
                        End If
                        transactionOtherIncomeAmount += dtOtherIncome.Rows(iOtherIncome)("Income")
                        transactionOtherIncomeVATAmount += dtOtherIncome.Rows(iOtherIncome)("IncomeVAT")
                End Select
            Next

            ' When DisplayReceiptVATableType is 2, the VAT line collects service-charge,
            ' transaction and other-income VAT. Otherwise only the excluded VAT prints, because
            ' the other VAT amounts are already inside the amounts printed above.
            If FrontUtil.clsUtilData.POSShopProperty("DisplayReceiptVATableType") = 2 Then
                strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 163, "VAT")
                SubTotal = serviceChargeVAT + transExcludeVAT + transactionOtherIncomeVATAmount
            Else
                strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 163, "Exclude VAT")
                SubTotal = transExcludeVAT
            End If
            If SubTotal > 0 Then
                If clsVariable.receiptFormat.NotPrintVATServiceChargePercent = False Then
                    strDataValue = strDataValue & " " & Format(vatPercent, FrontUtil.clsUtilData.StringFormat_Percent) & "%"
                End If
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)))
            End If
            ' The Philippines format shows no Exempt Tax line here, and it also keeps the exempt
            ' amount in the total below.
            If scdExemptVAT <> 0 Then
                Select Case clsVariable.receiptFormat.ReceiptFormType
                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount

                    Case Else
                        strDataValue = FrontUtil.POSLanguageFunction.GetLanguageText(24, 168, "Exempt Tax")
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, strDataValue, "", Format(-scdExemptVAT, FrontUtil.clsUtilData.StringFormat_Price)))
                End Select
            End If

            ' The pre-rounding total is the sale total after the other discount plus service
            ' charge, other income, their VAT and the excluded VAT, less the exempt VAT outside
            ' the Philippines format.
            SubTotalPrice += serviceChargeNotIncludeVAT + serviceChargeVAT + transExcludeVAT + transactionOtherIncomeAmount + transactionOtherIncomeVATAmount
            Select Case clsVariable.receiptFormat.ReceiptFormType
                Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount

                Case Else
                    SubTotalPrice -= scdExemptVAT
            End Select

            If useNoRoundingPriceInPayment <> 1 Then
                ' PromoDisc is reused from here on to hold the rounded total; its discount meaning
                ' ends with the lines above.
                PromoDisc = pRoMiSeUtil.pRoMiSeUtil.RoundingPrice(SubTotalPrice, FrontUtil.clsUtilData.POSTotalTransactionRoundType, POSTypeClass.RoundTo.JadeNotRound, FrontUtil.clsUtilData.POSNoDigitForRoundingDecimal)
            Else
                PromoDisc = SubTotalPrice
            End If

            ' The difference is converted back from its formatted text, so a gap that shows as
            ' zero at price precision prints no rounding lines. For example, if 123.47 rounds to
            ' 123.50, the gap is 0.03.
            SubTotal = Format(PromoDisc - SubTotalPrice, FrontUtil.clsUtilData.StringFormat_Price)
            If SubTotal <> 0 Then
                ' The format can hide the rounding lines, show only the Before Rounding line, or
                ' also show the Rounding line. In every case the total becomes the rounded value.
                Select Case clsVariable.receiptFormat.NotPrintRoundingLine
                    Case ReceiptFormat_Data.NotPrintRoundingLineType.NotPrintAllRoundingLine

                    Case ReceiptFormat_Data.NotPrintRoundingLineType.PrintAllRoundingLine, ReceiptFormat_Data.NotPrintRoundingLineType.PrintOnlyBeforeRounding
                        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 99, "Before Rounding"), "", Format(SubTotalPrice, FrontUtil.clsUtilData.StringFormat_Price)))
                        If clsVariable.receiptFormat.NotPrintRoundingLine = ReceiptFormat_Data.NotPrintRoundingLineType.PrintAllRoundingLine Then
                            SubTotal = Format(PromoDisc, FrontUtil.clsUtilData.StringFormat_Price) - Format(SubTotalPrice, FrontUtil.clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 96, "Rounding"), "", Format(SubTotal, FrontUtil.clsUtilData.StringFormat_Price)))
                        End If
                End Select
                SubTotalPrice = PromoDisc
            End If
            Dim transactionPrepaidCardPayment As Decimal
            ' The prepaid-card payment is listed and subtracted only for prints other than at pay
            ' bill, and only when the program property read here equals 1.
            If isPrintAtPayBill = False AndAlso pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, 141, 0) = 1 Then
                InsertPrepaidCardPaymentInBillDetailIntoList(clsVariable, transID, transComID, transactionPrepaidCardPayment)
                SubTotalPrice -= transactionPrepaidCardPayment
            End If

            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 7, FrontUtil.POSLanguageFunction.GetLanguageText(24, 38, "Total..............."), "", Format(SubTotalPrice, FrontUtil.clsUtilData.StringFormat_Price)))
            ' The caller receives exactly the amount printed on the Total line.
            TotalSalePrice = SubTotalPrice
        End If
#End Region
    End Sub

#End Region

End Module
