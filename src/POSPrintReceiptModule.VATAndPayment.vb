' Builds the VAT summary and payment section of a POS receipt by appending rows to the shared
' arrayPOSReceiptData list, which the module's printing code later reads in order.
' InsertReceiptVATableIntoDataTable chooses between a Philippines layout and a generic layout. The
' Philippines layout recomputes VATable, VAT-exempt and zero-rated totals from the sale's detail
' rows. The generic layout uses the totals passed in and is shaped by program property 32 and shop
' settings. InsertReceiptPaymentDetailAndAveragePerCustomerIntoDataTable walks the payment list
' once and writes rows per PayTypeID, then adds change, the average per customer and a closing
' row. Both methods append rather than insert, so the order of calls fixes the order of these
' blocks on the receipt.
#Region "Option and Import namespace"
Option Explicit On

Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports FrontUtil
Imports pRoMiSeUtil
Imports pRoMiSeProgramProperty
Imports PrintUtilNET

#End Region

Partial Module POSPrintReceiptModule
#Region "Receipt variable"

#End Region

#Region "new post receipt data to arrayPOSReceiptData variable"
    ''' <summary>
    ''' Appends the VAT block for one transaction. The Philippines form ignores transVAT and
    ''' transVATable and reads the sale detail rows itself. Every other form formats the totals
    ''' passed in. In both paths nothing is added unless the shop property PrintVATInReceipt is 1,
    ''' and each path that prints ends with a type 8 row.
    ''' </summary>
    Friend Sub InsertReceiptVATableIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal frontTable As Boolean, ByVal transVAT As Decimal, ByVal transVATable As Decimal, ByVal vatPercent As Decimal, ByVal isPrintAtPayBill As Boolean)
        ' When program property 28 is 2, the pay-bill flag is cleared. Only the Case Else branch
        ' reads isPrintAtPayBill, so the Philippines layout is unaffected by this override.
        If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(clsUtilData.POSProgramPropertyList, 28, 0) = 2 Then
            isPrintAtPayBill = False
        End If

        Select Case clsVariable.receiptFormat.ReceiptFormType
            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                Dim netAmt As Decimal
                Dim displayNetAmt As String
                Dim displayDesc As String
                Dim totalVAT As Decimal


                ' The Philippines branch checks PrintVATInReceipt alone. It prints its four lines
                ' whether or not the receipt is printed at pay bill.
                If clsUtilData.POSShopProperty("PrintVATInReceipt") = 1 Then
                    ' A single detail table feeds all three sales buckets, so each bucket below
                    ' re-filters the same rows instead of querying again.
                    Dim tblSale As DataTable = PrintReceiptMySQL.GetExportSaleOrderDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)

                    ''''insert VATaleSalePrice
                    netAmt = transVATable
                    displayDesc = "VATAble Sales"
                    netAmt = 0
                    totalVAT = 0
                    ' An empty detail table leaves netAmt and totalVAT at 0, which makes every
                    ' amount in this block print as "-".
                    If tblSale.Rows.Count <> 0 Then
                        Dim arrayRow() As DataRow
                        Dim itemIndex As Integer
                        ' A row is VATable when it is not senior-citizen exempt
                        ' (SalePriceSCDExemptVAT = 0) and has a VAT type. Only this bucket adds to
                        ' totalVAT, so the "% VAT" line reflects VATable items only.
                        arrayRow = tblSale.Select("SalePriceSCDExemptVAT = 0 AND VATType <> 0")
                        For itemIndex = 0 To arrayRow.Length - 1
                            netAmt += arrayRow(itemIndex).Item("SalePriceBeforeVAT")
                            totalVAT += arrayRow(itemIndex).Item("SalePriceVAT")
                            ' A row's service charge is added to the same bucket only when that
                            ' service charge carries VAT. Example: a row with SalePriceBeforeVAT
                            ' 100, SalePriceVAT 12, ServiceChargeBeforeVAT 10 and ServiceChargeVAT
                            ' 1.20 gives netAmt 110 and totalVAT 13.20.
                            If arrayRow(itemIndex).Item("ServiceChargeVAT") <> 0 Then
                                netAmt += arrayRow(itemIndex).Item("ServiceChargeBeforeVAT")
                                totalVAT += arrayRow(itemIndex).Item("ServiceChargeVAT")
                            End If
                        Next
                    End If
                    ' A zero total prints "-" instead of a formatted zero. The same rule is
                    ' repeated for each of the four lines in this block.
                    If netAmt = 0 Then
                        displayNetAmt = "-"
                    Else
                        displayNetAmt = Format(netAmt, clsUtilData.StringFormat_Price)
                    End If
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayDesc, "", displayNetAmt))


                    ''''insert VATExemptSalePrice
                    displayDesc = "VAT-Exempt Sales"
                    netAmt = 0
                    If tblSale.Rows.Count <> 0 Then
                        Dim arrayRow() As DataRow
                        Dim itemIndex As Integer
                        ' Exempt rows are those with a non-zero SalePriceSCDExemptVAT that still
                        ' have a VAT type. For these rows the total retail price before VAT is
                        ' summed rather than SalePriceBeforeVAT, and their VAT is not counted.
                        arrayRow = tblSale.Select("SalePriceSCDExemptVAT <> 0 AND VATType <> 0")
                        For itemIndex = 0 To arrayRow.Length - 1
                            netAmt += arrayRow(itemIndex).Item("TotalRetailPriceBeforeVAT")
                            If arrayRow(itemIndex).Item("ServiceChargeVAT") <> 0 Then
                                netAmt += arrayRow(itemIndex).Item("ServiceChargeBeforeVAT")
                            End If
                        Next
                    End If
                    If netAmt = 0 Then
                        displayNetAmt = "-"
                    Else
                        displayNetAmt = Format(netAmt, clsUtilData.StringFormat_Price)
                    End If
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayDesc, "", displayNetAmt))


                    ''''insert VATZeroSalePrice
                    displayDesc = "VAT Zero-Rated Sales"
                    netAmt = 0
                    If tblSale.Rows.Count <> 0 Then
                        Dim arrayRow() As DataRow
                        Dim itemIndex As Integer
                        ' Zero-rated rows have no VAT type and no exemption. A row with a non-zero
                        ' SalePriceSCDExemptVAT and VATType 0 matches none of the three filters,
                        ' so it appears in no bucket.
                        arrayRow = tblSale.Select("SalePriceSCDExemptVAT = 0 AND VATType = 0")
                        For itemIndex = 0 To arrayRow.Length - 1
                            netAmt += arrayRow(itemIndex).Item("SalePriceBeforeVAT")
                            If arrayRow(itemIndex).Item("ServiceChargeVAT") <> 0 Then
                                netAmt += arrayRow(itemIndex).Item("ServiceChargeBeforeVAT")
                            End If
                        Next
                    End If
                    If netAmt = 0 Then
                        displayNetAmt = "-"
                    Else
                        displayNetAmt = Format(netAmt, clsUtilData.StringFormat_Price)
                    End If
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayDesc, "", displayNetAmt))


                    ''''insert VATAmount
                    displayDesc = Format(vatPercent, clsUtilData.StringFormat_Percent) & "% VAT"
                    netAmt = 0
                    If totalVAT = 0 Then
                        displayNetAmt = "-"
                    Else
                        displayNetAmt = Format(totalVAT, clsUtilData.StringFormat_Price)
                    End If
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayDesc, "", displayNetAmt))

                    ' The type 8 row closes the VAT block. It is added only when the four lines
                    ' above were printed.
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
                End If

            Case Else
                ' Both conditions must hold: the shop prints VAT and the receipt is printed at pay
                ' bill. Program property 28 may already have forced the second one to False.
                If clsUtilData.POSShopProperty("PrintVATInReceipt") = 1 And isPrintAtPayBill Then
                    Dim netAmt As Decimal
                    Dim displayDesc As String
                    Dim displayNetAmt As String
                    Dim displayVAT As String

                    ' Program property 32 picks the layout. Value 1 gives Before VAT / VAT /
                    ' Amount Net, value 2 gives a three-column tax summary, and any other value
                    ' gives VATable / VAT.
                    Select Case pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(clsUtilData.POSProgramPropertyList, 32, 0)
                        Case 1 'this format have no any change in printing receipt , is same as before create feature, so make condition = 1 as before create feature
                            ' transVAT is formatted before the subtraction, so it is rounded to
                            ' the price format first and converted back implicitly. The printed
                            ' Before VAT plus the printed VAT then equals transVATable. Example:
                            ' transVATable 107 and transVAT 7 print Before VAT 100, VAT 7 and
                            ' Amount Net 107.
                            netAmt = (transVATable - Format(transVAT, clsUtilData.StringFormat_Price))
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 37, "Before VAT"), "", Format(netAmt, clsUtilData.StringFormat_Price)))

                            displayDesc = POSLanguageFunction.GetLanguageText(24, 36, "VAT")
                            If clsVariable.receiptFormat.NotPrintVATServiceChargePercent = False Then displayDesc &= " " & Format(vatPercent, clsUtilData.StringFormat_Percent) & "%"
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayDesc, "", Format(transVAT, clsUtilData.StringFormat_Price)))

                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 46, "Amount Net"), "", Format(transVATable, clsUtilData.StringFormat_Price)))

                        Case 2 'Format New for print tax summary
                            displayDesc = POSLanguageFunction.GetLanguageText(24, 135, "Tax Summary")
                            Dim displayVATable As String = POSLanguageFunction.GetLanguageText(24, 47, "VATable")
                            displayVAT = POSLanguageFunction.GetLanguageText(24, 48, "VAT")
                            ' The type 4 rows carry three columns (description, VATable, VAT).
                            ' This first row is the column heading for the two data rows that
                            ' follow.
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(4, 5, displayDesc, displayVATable, displayVAT))

                            displayDesc = POSLanguageFunction.GetLanguageText(24, 136, "SR GST Std Rate")
                            If clsVariable.receiptFormat.NotPrintVATServiceChargePercent = False Then displayDesc &= " " & Format(vatPercent, clsUtilData.StringFormat_Percent) & "%"
                            ' When DisplayReceiptVATableType is 2, the VATable column shows the
                            ' amount net of rounded VAT. Otherwise it shows transVATable, which
                            ' still includes VAT.
                            If clsUtilData.POSShopProperty("DisplayReceiptVATableType") = 2 Then 'display net after minus vat
                                netAmt = (transVATable - Format(transVAT, clsUtilData.StringFormat_Price))
                            Else 'display vat table have vat
                                netAmt = transVATable
                            End If
                            displayVATable = Format(netAmt, clsUtilData.StringFormat_Price)
                            displayVAT = Format(transVAT, clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(4, 5, displayDesc, displayVATable, displayVAT))

                            displayDesc = POSLanguageFunction.GetLanguageText(24, 156, "Z = 0 %")
                            ' The zero-rated amount is read from the database for this
                            ' transaction. frontTable is used only for this lookup, and the VAT
                            ' column for this row is fixed at zero.
                            netAmt = PrintReceiptMySQL.GetSalePriceForNoVAT(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, frontTable)
                            displayVATable = Format(netAmt, clsUtilData.StringFormat_Price)
                            displayVAT = Format(0, clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(4, 5, displayDesc, displayVATable, displayVAT))

                        Case Else
                            ' This applies the same DisplayReceiptVATableType rule as the
                            ' tax-summary layout, but prints it as two single-amount rows.
                            If clsUtilData.POSShopProperty("DisplayReceiptVATableType") = 2 Then 'display net after minus vat
                                netAmt = (transVATable - Format(transVAT, clsUtilData.StringFormat_Price))
                            Else 'display vat table have vat
                                netAmt = transVATable
                            End If
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 47, "VATable"), "", Format(netAmt, clsUtilData.StringFormat_Price)))

                            displayDesc = POSLanguageFunction.GetLanguageText(24, 48, "VAT")
                            If clsVariable.receiptFormat.NotPrintVATServiceChargePercent = False Then displayDesc &= " " & Format(vatPercent, clsUtilData.StringFormat_Percent) & "%"
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayDesc, "", Format(transVAT, clsUtilData.StringFormat_Price)))

                    End Select

                    ' Every generic layout ends with the same type 8 separator row. It is added
                    ' only when the VAT block itself was printed.
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Appends one or more rows per payment, then change, the optional average per customer, a type
    ''' 7 closing row and, when needed, currency exchange information. indexForLastPayByCash marks
    ''' the cash payment that absorbs cashChange. isPrintOtherReceiptType = 1 trims the output for
    ''' the other receipt type.
    ''' </summary>
    Friend Sub InsertReceiptPaymentDetailAndAveragePerCustomerIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal shopID As Integer, ByVal saleDate As Date, ByVal arrayPayment As List(Of POSTypeClass.PrintPaymentDetail_Data), ByVal indexForLastPayByCash As Integer, ByVal cashChange As Decimal, ByVal otherCashChange As Decimal, ByVal noCustomer As Integer, ByVal vatPercent As Decimal, ByVal isOPOSPrinting As Boolean, ByVal isPrintOtherReceiptType As Integer)
        ' visaAmt collects type 5 amounts. salepriceAmt and prepaidAmt collect Amount and
        ' PaymentVAT for most other types. salepriceAmt is later overwritten, both by the type
        ' 1004 branch and by the average-per-customer step.
        Dim visaAmt, salepriceAmt, totalPaymentAmt, prepaidAmt As Decimal
        Dim iLoop As Integer
        Dim isExchangeCurrency As Boolean
        ' Both arrays start empty and are handed to the currency helpers after the loop. The rate
        ' information at the end is added only if newExchangeCurrencyRate has entries at that
        ' point.
        Dim newExchangeCurrencyRate() As Integer = {}
        Dim payment As POSTypeClass.PrintPaymentDetail_Data
        Dim displayExchangeCurrency() As String = {}

        totalPaymentAmt = 0
        isExchangeCurrency = False
        For iLoop = 0 To arrayPayment.Count - 1
            payment = arrayPayment(iLoop)
            ' totalPaymentAmt sums the Amount of every payment, whatever its type, and is the
            ' base for Average Per Customer.
            totalPaymentAmt = totalPaymentAmt + payment.Amount

            Dim displayCashAmt As Decimal
            Dim displayAmount As String
            Dim displayOneLineText As String
            Dim displayLabel As String
            Select Case payment.PayTypeID
                ' Cash rows are written here only when the exchange currency feature is off. With
                ' the feature on, the loop just sets isExchangeCurrency, and
                ' InsertPayByCashForCurrencyInfoDataTable prints all cash after the loop.
                Case 1
                    If clsUtilData.POSExchangeCurrncyFeature = False Then
                        ' For Central, the last cash payment is shown as the tendered amount,
                        ' Amount plus cashChange. The change itself is printed once after the
                        ' loop. Example: Amount 80 with cashChange 20 prints "Cash :" 100 and
                        ' later "Change :" 20.
                        If clsUtilData.POSMainSystemCompany = POSTypeClass.MainSystemForCompany.Central Then
                            If indexForLastPayByCash = iLoop Then
                                displayCashAmt = payment.Amount + cashChange
                            Else
                                displayCashAmt = payment.Amount
                            End If
                            displayAmount = Format(displayCashAmt, clsUtilData.StringFormat_Price)
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 49, "Cash :"), "", displayAmount))
                        Else
                            ' For other companies, change is printed inline next to the last cash
                            ' payment rather than after the loop.
                            If indexForLastPayByCash = iLoop Then
                                ' With a single payment, the plain "Cash :" line is skipped and
                                ' only the Pay Cash / Change lines describe it. With split
                                ' payments, this cash share is listed first.
                                If arrayPayment.Count > 1 Then
                                    displayAmount = Format(payment.Amount, clsUtilData.StringFormat_Price)
                                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 49, "Cash :"), "", displayAmount))
                                End If
                                displayCashAmt = payment.Amount + cashChange
                                ' The OPOS and non-OPOS paths differ only in layout. Non-OPOS uses
                                ' two rows (types 1 and 2) for tendered amount and change. OPOS
                                ' puts both on one type 5 row. Example: Amount 80 with change 20
                                ' gives "Pay Cash 100" and "Change :20".
                                If isOPOSPrinting = False Then
                                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 5, POSLanguageFunction.GetLanguageText(24, 116, "Pay Cash") & " " & Format(displayCashAmt, clsUtilData.StringFormat_Price), "", "", "", False, 0, 0, 1))
                                    displayAmount = POSLanguageFunction.GetLanguageText(24, 50, "Change :") & Format(cashChange, clsUtilData.StringFormat_Price)
                                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(2, 8, "", "", displayAmount, "", False, 0, 0, 0))
                                Else
                                    displayAmount = POSLanguageFunction.GetLanguageText(24, 50, "Change :") & Format(cashChange, clsUtilData.StringFormat_Price)
                                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 116, "Pay Cash") & " " & Format(displayCashAmt, clsUtilData.StringFormat_Price), "", displayAmount))
                                End If
                            Else
                                displayAmount = Format(payment.Amount, clsUtilData.StringFormat_Price)
                                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 49, "Cash :"), "", displayAmount))
                            End If
                        End If
                    Else
                        isExchangeCurrency = True
                    End If

                    ' Cash is added to salepriceAmt and prepaidAmt even when the exchange currency
                    ' feature defers its printing.
                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT

                ' Types 5, 6 and 7 share the same one-line-or-two-line layout. Only type 5 adds to
                ' visaAmt; types 6 and 7 add to salepriceAmt and prepaidAmt.
                Case 5, 6, 7
                    Dim payTypeLabel As String = ""
                    Select Case payment.PayTypeID
                        Case 5  'IDPayTypeForPrepaidCard = 5
                            payTypeLabel = POSLanguageFunction.GetLanguageText(24, 51, "Credit :")
                            visaAmt = visaAmt + payment.Amount
                        Case 6  'IDPayTypeForFEPrepaidCard = 6
                            payTypeLabel = payment.DisplayName
                            salepriceAmt = salepriceAmt + payment.Amount
                            prepaidAmt = prepaidAmt + payment.PaymentVAT
                        Case 7  'Not actual to now - IDPayTypeForMoneyCoupon = 7
                            payTypeLabel = POSLanguageFunction.GetLanguageText(24, 53, "Money Coupon :")
                            salepriceAmt = salepriceAmt + payment.Amount
                            prepaidAmt = prepaidAmt + payment.PaymentVAT
                    End Select
                    displayAmount = Format(payment.Amount, clsUtilData.StringFormat_Price)
                    ' Type 6 already shows payment.DisplayName as its label, so PaidByName is left
                    ' out of both the width test and the printed text.
                    Select Case payment.PayTypeID
                        Case 6
                            displayOneLineText = payTypeLabel & " " & displayAmount
                        Case Else
                            displayOneLineText = payTypeLabel & " " & payment.PaidByName & " " & displayAmount
                    End Select
                    ' If label, payer name and amount fit on one line in the payment font, a
                    ' single type 18 row is written. Otherwise the amount stays with the label and
                    ' the name moves to its own type 9 row below.
                    If IsPrintTextInOneLine(clsVariable, displayOneLineText, clsUtilData.POSReceiptProductAndPaymentFont) Then
                        Select Case payment.PayTypeID
                            Case 6
                            Case Else
                                payTypeLabel &= " " & payment.PaidByName
                        End Select
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(18, 5, payTypeLabel, "", displayAmount))
                    Else
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, payTypeLabel, "", displayAmount))
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, payment.PaidByName, "", ""))
                    End If
                Case 3 'IDPayTypeForFESmartCard = 3
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 54, "Smartcard ID :") & payment.SmartCardID, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))

                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT
                Case 9
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 55, "Prepaid : ") & payment.PaidByName, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))

                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT

                Case 4 'IDPayTypeForCheque = 4
                    displayLabel = payment.CreditCardno
                    ' Long cheque numbers are cut to 12 characters plus "...". Example:
                    ' "1234567890123456" prints as "123456789012...". An empty number leaves only
                    ' the label.
                    If displayLabel <> "" Then If Len(displayLabel) > 12 Then displayLabel = Mid(displayLabel, 1, 12) & "..."
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 56, "Cheque : ") & displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))

                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT

                Case 2 'IDPayTypeForCreditCard = 2
                    displayLabel = payment.CreditCardno
                    ' The card type replaces the generic "Credit card : " label when present.
                    If payment.CreditCardType <> "" Then
                        displayLabel = payment.CreditCardType & " " & displayLabel
                    Else
                        displayLabel = POSLanguageFunction.GetLanguageText(24, 57, "Credit card : ") & displayLabel
                    End If
                    ' The width test uses label and amount joined without a space. If they do not
                    ' fit, the label goes on a type 1 row and the amount on a type 2 row beneath
                    ' it.
                    If IsPrintTextInOneLine(clsVariable, displayLabel & Format(payment.Amount, clsUtilData.StringFormat_Price), clsUtilData.POSReceiptProductAndPaymentFont) Then
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))
                    Else
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 5, displayLabel, "", ""))
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(2, 5, "", "", Format(payment.Amount, clsUtilData.StringFormat_Price)))
                    End If

                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT
                ' QR and Wallet payments print the name and amount, then the trimmed CreditCardno
                ' as a separate Trans ID row.
                Case 1300 'paidby is QR, PayTypeID = 1300
                    displayLabel = "QR\ " & payment.PaidByName
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))
                    displayLabel = "Trans ID : " & Trim(payment.CreditCardno)
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 5, displayLabel, "", ""))

                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT
                Case 1301 'paidby is Wallet, PayTypeID = 1301
                    displayLabel = "Wallet\ " & payment.PaidByName
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))
                    displayLabel = "Trans ID : " & Trim(payment.CreditCardno)
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 5, displayLabel, "", ""))

                    salepriceAmt = salepriceAmt + payment.Amount
                    prepaidAmt = prepaidAmt + payment.PaymentVAT
                Case 1136 'PayTypeID = 1136
                    ' For 1136, CreditCardno holds two parts separated by "|". The part after the
                    ' first "|" is printed as the Trans ID, and the part before it is not printed.
                    Dim arrayCardNoAndPANSC() As String = Split(payment.CreditCardno, "|")
                    displayLabel = payment.PaidByName
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))
                    displayLabel = "Trans ID : " & Trim(arrayCardNoAndPANSC(1))
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 5, displayLabel, "", ""))

                ' The part before "|" is passed to
                ' ValueDesign_DisplayCashCardNoForPrintReceipt, and only its result is
                ' printed. Like 1136, 1004 and 1130, these types add nothing to salepriceAmt
                ' or prepaidAmt, but they still count in totalPaymentAmt.
                Case 1137, 1138
                    Dim arrayCardNoAndPANSC() As String = Split(payment.CreditCardno, "|")
                    displayLabel = POSLanguageFunction.GetLanguageText(24, 174, "Cash Card No.") & " : " & clsUtilData.POSLink2OtherSystem.ValueDesign_DisplayCashCardNoForPrintReceipt(arrayCardNoAndPANSC(0))
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))
                    displayLabel = "Trans ID : " & Trim(arrayCardNoAndPANSC(1))
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(1, 5, displayLabel, "", ""))

                ' The first row shows the 1004 payment itself. The second row shows the sum of
                ' every other payment in the whole list, not just those already looped over.
                Case 1004 'Is because have case pay by debit card for pay debit and sale retail so can't to get condition for PayByTypeID , must be use payment.PayTypeID
                    displayLabel = payment.PaidByName & " : "
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(18, 5, displayLabel, "", Format(payment.Amount, clsUtilData.StringFormat_Price)))

                    ' salepriceAmt is reset and rebuilt here, replacing whatever earlier payments
                    ' added to it. Example: a 1004 payment of 300 plus cash of 200 prints 300,
                    ' then 200 on the second line.
                    salepriceAmt = 0
                    Dim tmpIndex As Integer
                    Dim eachPayment As POSTypeClass.PrintPaymentDetail_Data
                    For tmpIndex = 0 To arrayPayment.Count - 1
                        eachPayment = arrayPayment(tmpIndex)
                        Select Case eachPayment.PayTypeID
                            Case 1004
                            Case Else
                                salepriceAmt = salepriceAmt + eachPayment.Amount
                        End Select
                    Next
                    displayLabel = POSLanguageFunction.GetLanguageText(24, 58, "มียอดค้างชำระ :")
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", Format(salepriceAmt, clsUtilData.StringFormat_Price)))
                Case 1130
                    ' Type 1130 prints only the payer name and card number, with no amount column.
                    displayLabel = payment.PaidByName & " : " & payment.CreditCardno
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, displayLabel, "", ""))
                Case Else
                    ' When isPrintOtherReceiptType is not 1, the payment gets an amount, using the
                    ' same one-line-or-two-line rule as types 5 to 7. The fallback puts the card
                    ' number on its own type 9 row. When it is 1, only a name-and-card-number row
                    ' is written.
                    If isPrintOtherReceiptType <> 1 Then 'else is case print cup receipt printing
                        displayLabel = payment.PaidByName & " : " & payment.CreditCardno
                        displayAmount = Format(payment.Amount, clsUtilData.StringFormat_Price)
                        displayOneLineText = displayLabel & " " & displayAmount
                        If IsPrintTextInOneLine(clsVariable, displayOneLineText, clsUtilData.POSReceiptProductAndPaymentFont) Then
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(18, 5, displayLabel, "", displayAmount))
                        Else
                            displayLabel = payment.PaidByName
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", displayAmount))
                            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, payment.CreditCardno, "", ""))
                        End If
                    Else
                        displayLabel = payment.PaidByName & " : " & payment.CreditCardno
                        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(9, 5, displayLabel, "", ""))
                    End If
            End Select

        Next




        ' The currency helper receives the full payment list, the change and the last-cash index,
        ' so it can print the deferred cash lines.
        If isExchangeCurrency = True Then
            InsertPayByCashForCurrencyInfoDataTable(clsVariable, shopID, saleDate, arrayPayment, cashChange, indexForLastPayByCash, isOPOSPrinting, isPrintOtherReceiptType, newExchangeCurrencyRate, displayExchangeCurrency)
        Else
            ' Central prints a change line even when cashChange is zero, because in the loop above
            ' its change was folded into the cash amount.
            If clsUtilData.POSMainSystemCompany = POSTypeClass.MainSystemForCompany.Central Then
                Dim displayLabel As String
                Dim displayAmount As String
                displayLabel = POSLanguageFunction.GetLanguageText(24, 50, "Change :")
                displayAmount = Format(cashChange, clsUtilData.StringFormat_Price)
                arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", displayAmount))
            End If
        End If

        ' otherCashChange gets its own "Change :" line whenever it is non-zero, independent of
        ' company or currency handling.
        If otherCashChange <> 0 Then
            Dim displayLabel As String
            Dim displayAmount As String
            displayLabel = POSLanguageFunction.GetLanguageText(24, 50, "Change :")
            displayAmount = Format(otherCashChange, clsUtilData.StringFormat_Price)
            arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, displayLabel, "", displayAmount))
        End If

        If isPrintOtherReceiptType <> 1 Then 'else is case print cup receipt printing
            Try
                ' Any exception in this block is swallowed, so a failure here drops the average
                ' line without stopping the receipt.
                If clsUtilData.POSShopProperty("PrintAveragePricePerCustomer") = 1 Then
                    ' A customer count of zero or less is treated as 1, so the division below
                    ' cannot fail and the average equals the full total.
                    If noCustomer <= 0 Then noCustomer = 1
                    ' The average uses totalPaymentAmt, which counts every payment type, including
                    ' those that skip salepriceAmt. Example: payments totalling 1000 with
                    ' noCustomer 4 print 250.
                    salepriceAmt = totalPaymentAmt / noCustomer
                    arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(5, 5, POSLanguageFunction.GetLanguageText(24, 63, "Average Per Customer"), "", Format(salepriceAmt, clsUtilData.StringFormat_Price)))
                End If
            Catch ex As Exception
            End Try


        End If

        ' The type 7 row closes the payment section and is added in every path. When exchange rate
        ' information is needed, it comes after this row.
        arrayPOSReceiptData.Add(POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))
        ' The rate information needs both a deferred cash payment and at least one rate entry left
        ' in the array after the currency helper ran.
        If isExchangeCurrency = True AndAlso newExchangeCurrencyRate.Count > 0 Then ' display current excange rate information
            InsertCurrencyExchangeRateInformationIntoDataTable(clsVariable, shopID, saleDate, arrayPayment, newExchangeCurrencyRate, displayExchangeCurrency)
        End If
    End Sub

#End Region

End Module
