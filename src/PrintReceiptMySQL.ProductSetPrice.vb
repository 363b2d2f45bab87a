' Merges the price and discount amounts of linked order rows into the rows they point to. For each
' row of dtLink, the row in dtOrder with the matching OrderDetailID is the source, and the row
' matching OrderLinkID is the target. The source's amounts are added to the target, then zeroed on
' the source. dtOrder is changed in place, and the receipt form type decides which extra amount
' columns take part.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Partial Friend Class PrintReceiptMySQL
    ''' <summary>
    ''' This always returns True after the loop finishes, and an exception from Select or from the
    ''' arithmetic passes out to the caller.
    ''' </summary>
    Private Shared Function SetProductInProductSetPriceInDataTable(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal printReceiptForm As ReceiptFormat_Data.ReceiptPrintFormType, ByVal dtLink As DataTable, ByRef dtOrder As DataTable) As Boolean
        For intLink As Integer = 0 To dtLink.Rows.Count - 1
            ' The filter string is built by concatenating the raw ID value. Only the first match
            ' of each lookup is used.
            Dim drLink() As DataRow = dtOrder.Select("OrderDetailID = " & dtLink.Rows(intLink)("OrderLinkID"))
            Dim drFrom() As DataRow = dtOrder.Select("OrderDetailID = " & dtLink.Rows(intLink)("OrderDetailID"))
            ' A link whose source or target row is missing from dtOrder is skipped, and neither
            ' row is changed.
            If drFrom.Length <> 0 And drLink.Length <> 0 Then
                ' For example, a target ProductPrice of 0 and a source ProductPrice of 120 give
                ' 120 on the target, and the source is later set to 0.
                drLink(0)("ProductPrice") += drFrom(0)("ProductPrice")
                drLink(0)("ProductRetailPrice") += drFrom(0)("ProductRetailPrice")
                drLink(0)("ProductTotalPrice") += drFrom(0)("ProductTotalPrice")
                drLink(0)("ProductMinimumPrice") += drFrom(0)("ProductMinimumPrice")
                drLink(0)("SalePrice") += drFrom(0)("SalePrice")
                drLink(0)("MemberDiscount") += drFrom(0)("MemberDiscount")
                drLink(0)("StaffDiscount") += drFrom(0)("StaffDiscount")
                drLink(0)("CouponDiscount") += drFrom(0)("CouponDiscount")
                drLink(0)("OtherPercentDiscount") += drFrom(0)("OtherPercentDiscount")
                drLink(0)("PricePromotionDiscount") += drFrom(0)("PricePromotionDiscount")
                drLink(0)("VoucherDiscount") += drFrom(0)("VoucherDiscount")
                drLink(0)("EachProductOtherDiscount") += drFrom(0)("EachProductOtherDiscount")
                ' These form-specific columns must match the zeroing block below, or the amounts
                ' would be counted twice.
                Select Case printReceiptForm
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                        drLink(0)("SalePriceIncludeAll") += drFrom(0)("SalePriceIncludeAll")
                        drLink(0)("SalePriceBeforeDiscountIncludeAll") += drFrom(0)("SalePriceBeforeDiscountIncludeAll")
                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                        drLink(0)("TotalRetailPriceSCDExemptVAT") += drFrom(0)("TotalRetailPriceSCDExemptVAT")
                        drLink(0)("DiscountPriceSCDExemptVAT") += drFrom(0)("DiscountPriceSCDExemptVAT")
                        drLink(0)("SalePriceSCDExemptVAT") += drFrom(0)("SalePriceSCDExemptVAT")
                End Select

                ' This test must run before the source is zeroed. It marks the target as its own
                ' parent only when the source carried a price.
                If drFrom(0)("ProductPrice") <> 0 Then
                    drLink(0)("ParentOrderID") = drLink(0)("OrderDetailID")
                End If

                ' Zeroing the source keeps the moved amounts from being counted again in totals
                ' taken over dtOrder.
                drFrom(0)("ProductPrice") = 0
                drFrom(0)("ProductRetailPrice") = 0
                drFrom(0)("ProductTotalPrice") = 0
                drFrom(0)("ProductMinimumPrice") = 0
                drFrom(0)("SalePrice") = 0
                drFrom(0)("MemberDiscount") = 0
                drFrom(0)("StaffDiscount") = 0
                drFrom(0)("CouponDiscount") = 0
                drFrom(0)("OtherPercentDiscount") = 0
                drFrom(0)("PricePromotionDiscount") = 0
                drFrom(0)("VoucherDiscount") = 0
                drFrom(0)("EachProductOtherDiscount") = 0
                Select Case printReceiptForm
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                        drFrom(0)("SalePriceIncludeAll") = 0
                        drFrom(0)("SalePriceBeforeDiscountIncludeAll") = 0
                    Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                        drFrom(0)("TotalRetailPriceSCDExemptVAT") = 0
                        drFrom(0)("DiscountPriceSCDExemptVAT") = 0
                        drFrom(0)("SalePriceSCDExemptVAT") = 0
                End Select

                ' The source row keeps the ID of the target it was merged into.
                drFrom(0)("OrderLinkID") = dtLink.Rows(intLink)("OrderLinkID")

            End If
        Next

        Return True
    End Function

End Class
