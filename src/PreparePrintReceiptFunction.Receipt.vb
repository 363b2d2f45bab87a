' Builds, in the shared arrayPOSReceiptData list, the ordered lines of either a paid receipt or a
' bill-detail printout for one transaction. Shop, computer and program properties decide which
' blocks appear. The single method first resolves flags and lookup tables and clears the list. It
' then appends, in this order: header, receipt-number and customer block, products and discounts,
' payments (only when printAtPayBill is True), member and card information, footer and closing
' items. Most database reads take isCheckTransactionInFront, which can switch from the front
' tables to the real tables partway through. Product retrieval and the bill-print counter update
' are each retried up to three times, with every failure logged.
Imports pRoMiSeUtil.pRoMiSeUtil
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports POSTypeClass
Partial Module PreparePrintReceiptFunction
    ''' <summary>
    ''' This method uses to Prepare Data for Receipt Printing (Called from ServicePaymentForm form, ManageCashDrawerForm form, ManageQueueForm form)
    ''' Not use for Print Bill Detail
    ''' </summary>
    ''' <param name="transactionReceiptNo">ReceiptNo if Exist</param>
    ''' <param name="tableNo">TableNo(user insert text in Top left corner of Button dialog) (this will print when tableName = "")</param>
    ''' <param name="noCustomer">No of customer (-1 = do not print)</param>
    ''' <param name="printBillDetailNo">for printBillDetail puprose (this parameter = number of PrintBillDetailTO) or -1 for not print</param>
    ''' <param name="printBillDetailStaffCode">Staff Code</param>
    ''' <param name="printBillDetailStaffFirstName">staff FirstName</param>
    ''' <param name="arrayPaymentDetail">PaymentDetail (Use for Print PayType)</param>
    ''' <param name="langIDForProductName">LangID that will use for Show ProductName 0: English,1:Local language (0 = English,1 = Local Language,-1 = Define in Method)</param>
    ''' <param name="printAtPayBill">Flag for indicate that Print Receipt for PayBill(True) or CloseBill(False)</param>
    ''' <param name="noPrintWirelessAccount">Print Wireless Current Keep Account</param>
    Friend Sub PrepareDataForPrintReceipt(ByVal clsVariable As ClassGlobalVariable, _
                                            ByVal transDetail As POSTypeClass.Data_TransactionDetail, _
                                            ByVal transactionReceiptNo As String, _
                                            ByVal tableNo As String, ByVal noCustomer As Integer, _
                                            ByVal printBillDetailNo As Integer, ByVal printBillDetailStaffCode As String, ByVal printBillDetailStaffFirstName As String, _
                                            ByVal arrayPaymentDetail As List(Of PaymentDetail_Data), _
                                            ByVal transSaleDate As Date, ByVal printAtPayBill As Boolean, _
                                            ByVal noPrintWirelessAccount As Integer, ByVal langIDForProductName As Integer, ByVal authoCancelData As Data_POSAuthorize)
        'Prepare Data for print receipt
        Dim arrayPaymentDetailForPrint As New List(Of PrintPaymentDetail_Data)
        ' Flags gathered while payments and discounts are scanned; each one later decides whether
        ' a matching member, redeem or card block is appended near the end of the receipt.
        Dim hasMemberPaymentRedeemPoint As Boolean, hasCACMemberPaymentRedeemPoint As Boolean, hasPrepaidCardPayment As Boolean
        Dim hasRedeemPtPayment As Boolean = False
        Dim hasCreditCardSCBPaymentType As Boolean

        ' Only pay type 3 in the payment loop sets this, and it gates the card-balance block after
        ' the payments.
        hasPrepaidCardPayment = False

        ' Chooses front tables (True) or real tables (False) for most later queries. At bill
        ' detail it is always True; at pay bill it depends on whether the transaction row is still
        ' in the front table.
        Dim isCheckTransactionInFront As Boolean
        If printAtPayBill Then
            ' When the transaction has already left the front table, this yields False, so every
            ' later query reads the real tables instead.
            isCheckTransactionInFront = PrintReceiptMySQL.IsTransactionExistInFrontTable(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID)
        Else
            isCheckTransactionInFront = True
        End If

        ' Gates only the member signature line added for members near the end of the method.
        Dim isUsePOSMSRFeature As Boolean
        ' Program property 1 with value 1 turns the feature on; any other value, including the
        ' default 0, leaves it off.
        If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, 1, 0) = 1 Then
            isUsePOSMSRFeature = True
        Else
            isUsePOSMSRFeature = False
        End If

        ' True only for the PDS include/exclude VAT and SC form type. It switches promotion
        ' queries to their export-sale variants while products are gathered.
        Dim isExportSaleCalType As Boolean
        ' Philippines_SCDDiscount is not covered here; it is handled by its own Case branches
        ' further down.
        Select Case clsVariable.receiptFormat.ReceiptFormType
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                isExportSaleCalType = True
            Case Else
                isExportSaleCalType = False
        End Select

        'Customer Data
        '======================================
        Select Case clsVariable.receiptFormat.PrintNoCustomer
            ' Both "not print" settings force -1. noCustomer is passed ByVal, so the change
            ' affects only this call, including the later average-per-customer block.
            Case ReceiptFormat_Data.PrintCustomerNoType.NotPrintCustomerNo, ReceiptFormat_Data.PrintCustomerNoType.NotPrintCustomerNoAndQueue
                noCustomer = -1 '-1 not printCustomer
        End Select

        ' Pay type that marks a CAC member redeem-point payment. It is matched against every
        ' payment in the payment loop.
        Dim CACRedeemPayType As Integer
        ' Only main system company 4 looks the value up. Elsewhere it stays 0, which the payment
        ' loop guards against so that no payment is flagged.
        If FrontUtil.clsUtilData.POSMainSystemCompany = 4 Then
            'get pay type for process redeem point
            CACRedeemPayType = POSCAsianFeature.CACSQL.GetCACRedeemPayType(clsVariable.POSDBUtil, clsVariable.POSConn)
        Else
            CACRedeemPayType = 0
        End If

        ' Customer count recorded when the bill was opened, printed alongside the current
        ' noCustomer in the receipt-number block.
        Dim noCustomerWhenOpen As Integer = transDetail.NoCustomerWhenOpen

        'BillDetailReferenceNo 
        '=================================
        Dim billDetailReferenceNo As String
        ' The reference is built only when ExtractMemberTextFileSetting is non-zero; otherwise an
        ' empty string goes to the header block.
        If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.ExtractMemberTextFileSetting, 0) <> 0 Then
            If printAtPayBill = False Then
                ' This uses the caller's printBillDetailNo before the pay-bill reset further down
                ' sets it to -1. The pay-bill branch uses the transaction's own NoPrintBillDetail
                ' counter instead.
                billDetailReferenceNo = GenerateReferenceNoForBillDetail(transDetail.BillDetailReferenceNo, printBillDetailNo)
            Else
                billDetailReferenceNo = GenerateReferenceNoForBillDetail(transDetail.BillDetailReferenceNo, transDetail.NoPrintBillDetail)
            End If
        Else
            billDetailReferenceNo = ""
        End If

        'Get langID that will use for Show ProductName
        '===============================================
        If langIDForProductName = -1 Then
            Select Case FrontUtil.POSLanguageFunction.POSLangID
                Case ProductLanguage.English
                    langIDForProductName = 0 'English
                Case Else
                    langIDForProductName = FrontUtil.POSLanguageFunction.POSLangID
            End Select
        End If
        '======================================

        Dim programPropertyTextValue As String

        ' Passed unchanged to the product insert, where it shapes how each product line is shown.
        Dim productDisplayOption As Integer = GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.ReceiptProductDisplayOption, 0)

        ' 0 prints a normal receipt. It becomes 1 when the first payment is an "other receipt"
        ' that asks to be printed. In that case the VAT table is skipped and the value is also
        ' passed to the header, payment and product inserts.
        Dim printCardReceiptFunctionPayType As Integer
        ' Index passed to both header/footer inserts; it stays 0 unless the check on the first
        ' payment changes it.
        Dim arrayPaymentDetailIndexForPrintCardReceiptFunction As Integer 'array index of arrayPaymentDetailForPrint ,that is use when Print Cash ,Cheque,Coupon,Service Charge (run after all paytype for print cash change that not include service charge)

        ' A bill detail never uses the card-receipt mode, so both values stay 0.
        If printAtPayBill = False Then
            printCardReceiptFunctionPayType = 0
            arrayPaymentDetailIndexForPrintCardReceiptFunction = 0
        Else
            ' With no payments, there is no first entry to inspect, so both values stay 0.
            If arrayPaymentDetail.Count = 0 Then
                printCardReceiptFunctionPayType = 0
                arrayPaymentDetailIndexForPrintCardReceiptFunction = 0
            Else
                printCardReceiptFunctionPayType = 0
                arrayPaymentDetailIndexForPrintCardReceiptFunction = 0
                ' Only arrayPaymentDetail(0) is inspected; later payments never switch the receipt
                ' into the card-receipt mode.
                If arrayPaymentDetail(0).IsOtherReceipt = True AndAlso arrayPaymentDetail(0).IsPrintOtherReceipt <> 0 Then
                    printCardReceiptFunctionPayType = 1
                    ' Receives the pay type together with both values, which it may use to decide
                    ' whether this other receipt is printed as a normal one.
                    CheckIsPrintOtherReceiptAsNormalReceipt(clsVariable, arrayPaymentDetail(0).PayTypeID, printCardReceiptFunctionPayType, arrayPaymentDetailIndexForPrintCardReceiptFunction)
                End If
            End If
        End If

        ' When this property is 1, the receipt number is blanked for every call, whether at pay
        ' bill or bill detail.
        If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.NotPrintReceiptNoInReprint, 0) = 1 Then
            transactionReceiptNo = ""
        End If

        ' Starts empty, so the delete-order block near the end adds nothing unless the property
        ' below loads rows.
        Dim dtDeleteOrderAfterPrintBillDetail As New DataTable
        If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintDeleteOrderAfterPrintBillDetail, 0) = 1 Then
            ' The property's text value is handed to the query as-is, along with the chosen
            ' product language.
            programPropertyTextValue = GetProgramPropertyTextValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintDeleteOrderAfterPrintBillDetail, 0)
            dtDeleteOrderAfterPrintBillDetail = PrintReceiptMySQL.GetDeleteOrderAfterPrintBillDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, langIDForProductName, programPropertyTextValue)
        End If

        'for print note reason
        Dim dtHistoryOfPrintBillDetail As DataTable
        Dim dtReasonOrderDetail As DataTable
        '===============================================
        If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, 72, 0) = 1 And _
           FrontUtil.clsUtilData.POSShopProperty("RequiredNoteForPrintBillDetail") = 1 And _
           printAtPayBill = False And printBillDetailNo >= 1 Then
            dtHistoryOfPrintBillDetail = PrintReceiptMySQL.GetHistoryOfPrintBillDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, 3)
            dtReasonOrderDetail = PrintReceiptMySQL.GetReasonOrderDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, 3)
        Else
            ' Empty tables keep the later receipt-number insert working when no note history is
            ' needed.
            dtHistoryOfPrintBillDetail = New DataTable
            dtReasonOrderDetail = New DataTable
        End If
        '======================================

        Dim noAmountProductInBuffetProduct As Integer
        ' A shop without the buffet feature passes 0 to the product insert.
        If FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") = 0 Then
            noAmountProductInBuffetProduct = 0
        Else
            noAmountProductInBuffetProduct = PrintReceiptMySQL.GetNoAmountProductInBuffetProduct(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, True)
        End If

        ' Decides between a table-zone header and a queue-number header, and is also passed to the
        ' receipt-number block.
        Dim isPrintTableName As Boolean = PreparePrintReceiptFunction.IsPrintTableName(clsVariable, FrontUtil.clsUtilData.POSCurrentInterface, transDetail.TableID)

        ' An empty result means no sale-mode text line is added at the top.
        Dim saleModeText As String = PrintReceiptMySQL.GetSaleModePrintReceiptText(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.SaleMode)

        ' Comma-separated pay type IDs, filled in the payment loop and passed to the signature
        ' check near the end.
        Dim seqAllPayType As String = ""

        ' Comma-separated promotion price-group IDs, filled during product retrieval and passed to
        ' the same signature check.
        Dim seqAllPromotion As String = ""

        Dim referenceNoToPrintInReceipt As String
        Dim printExportInvoiceNo As String
        Dim printBillReferenceNo As String
        Dim staffFullName As String
        Dim curDateTime As Date
        ' Every Insert call appends to the shared receipt list, so the list must be cleared here,
        ' before the first line is added. Otherwise lines from a previous receipt would remain.
        ClearArrayReceiptListAndResetIndex()

        ' A paid receipt carries no bill-detail print number or staff. -1 and the empty strings
        ' tell the receipt-number block to skip those fields.
        If printAtPayBill = True Then
            printBillDetailNo = -1
            printBillDetailStaffCode = ""
            printBillDetailStaffFirstName = ""
        End If

        Dim dtTransDetail As DataTable, dtOrder As DataTable
        '=====================
        'Get Receipt Detail

        dtTransDetail = POSDBSQLFront.POSManageTransaction.GetTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)

        Dim dtDepositTransactionDetail As DataTable
        ' For deposit sales, seven amount and percent columns are overwritten with the deposit
        ' detail values before anything is printed. A deposit query that returns no rows leaves
        ' the original values in place.
        If transDetail.SaleMode = SaleMode.Deposit Then
            dtDepositTransactionDetail = POSDBSQLFront.POSManageTransaction.GetDepositTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID)
            If dtDepositTransactionDetail.Rows.Count <> 0 Then
                dtTransDetail.Rows(0)("TransactionExcludeVAT") = dtDepositTransactionDetail.Rows(0)("TransactionExcludeVAT")
                dtTransDetail.Rows(0)("ServiceCharge") = dtDepositTransactionDetail.Rows(0)("ServiceCharge")
                dtTransDetail.Rows(0)("ServiceChargeVAT") = dtDepositTransactionDetail.Rows(0)("ServiceChargeVAT")
                dtTransDetail.Rows(0)("OtherIncome") = dtDepositTransactionDetail.Rows(0)("OtherIncome")
                dtTransDetail.Rows(0)("OtherIncomeVAT") = dtDepositTransactionDetail.Rows(0)("OtherIncomeVAT")
                dtTransDetail.Rows(0)("VATPercent") = dtDepositTransactionDetail.Rows(0)("VATPercent")
                dtTransDetail.Rows(0)("ServiceChargePercent") = dtDepositTransactionDetail.Rows(0)("ServiceChargePercent")
            End If
        Else
            ' An empty table is still passed to the deposit payment insert on the non-deposit
            ' path.
            dtDepositTransactionDetail = New DataTable
        End If


        ' Same computer property row handed to both header/footer inserts and the receipt-number
        ' block.
        Dim posComputerProperty As DataRow = FrontUtil.clsUtilData.POSComputerProperty

        'get open customer when transactionStatus = void
        Try
            ' Status 16 is the only case that gets the void header at the top and the void staff
            ' signature at the end. It also skips the normal header.
            Select Case transDetail.TransactionStatus
                Case 16
                    'Get VoidDateTime for receipt
                    Dim voidDateTime As Date
                    ' Uses the stored void time when present; otherwise the server's current time
                    ' stands in.
                    If IsDBNull(dtTransDetail.Rows(0)("VoidTime")) = False Then
                        voidDateTime = CDate(dtTransDetail.Rows(0)("VoidTime"))
                    Else
                        voidDateTime = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)
                    End If

                    ' The staff code, name and reason come from authoCancelData, so the caller
                    ' must supply it for status 16.
                    InsertReceiptVoidHeaderIntoDataTable(clsVariable, authoCancelData.AuthorizeStaffCode, authoCancelData.AuthorizeStaffFirstName, authoCancelData.AllReasonText, voidDateTime, 37)
            End Select

            ' Sale-mode text goes above the header, so it is added before the header insert.
            If saleModeText <> "" Then InsertReceiptSaleModeHeaderTextIntoDataTable(saleModeText)

            'print table zone name;
            If isPrintTableName = True Then
                ' Zone name is printed only when table names are printed and this property is 1.
                If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintTableZoneAtTopOfHeader, 0) = 1 Then
                    InsertReceiptTableZoneAtTopOfHeaderIntoDataTable(PrintReceiptMySQL.GetTableZoneName(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TableID))
                End If
            Else
                ' Without a printed table name, a non-empty queue name takes the top line.
                If transDetail.QueueName <> "" Then
                    InsertReceiptCustomerQueueNoAtTopOfHeaderIntoDataTable(clsVariable, transDetail.QueueName)
                End If
                'customer name and queue name are some then not print customer name
                If transDetail.QueueName = transDetail.CustomerDetail.szCustomerFullName Then
                    clsVariable.POSCustomerData.szCustomerFullName = ""
                End If
            End If

            ' Status 16 already has the void header, so the normal header is added for every other
            ' status only. The footer further down uses the same call with False.
            If transDetail.TransactionStatus <> 16 Then
                'Add Header and Footer
                InsertReceiptHeaderFooterIntoDataTable(clsVariable, True, transDetail.TableID, transDetail.SaleMode, printAtPayBill, FrontUtil.clsUtilData.POSShopID, posComputerProperty, (Not printAtPayBill), arrayPaymentDetailIndexForPrintCardReceiptFunction, 0)
            End If

            ' For delivery sales, exactly one of two places adds the address. It goes here when
            ' this property is 1, or after the receipt-number block when it is not.
            If transDetail.SaleMode = SaleMode.Delivery AndAlso GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintDeliveryAddressAtFooter, 0) = 1 Then
                'Insert Delivery address detail 
                InsertDeliveryAddressDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)
            End If

            ' The shop property picks one of three date texts for the receipt-number block. The
            ' text is held in programPropertyTextValue, which serves as a scratch string
            ' throughout.
            Dim printOpenTimeInReceipt As Object = FrontUtil.clsUtilData.POSShopProperty("PrintOpenTimeInReceipt")
            If printOpenTimeInReceipt = PrnOpenDateTimeType.PrintOpenTimeAndPayTime Then
                ' Gives the shape "<date> <open time> - <current time>". For example, a bill
                ' opened at 18:05 and printed at 19:30 shows both times after today's date, each
                ' formatted with the configured time format.
                curDateTime = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)
                programPropertyTextValue = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(curDateTime, FrontUtil.clsUtilData.StringFormat_PrintReceiptDate, FrontUtil.clsUtilData.CurrentCultureString) & " " & _
                                            pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(transDetail.OpenTime, FrontUtil.clsUtilData.StringFormat_Time, FrontUtil.clsUtilData.CurrentCultureString) & _
                                            " - " & _
                                            pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(curDateTime, FrontUtil.clsUtilData.StringFormat_Time, FrontUtil.clsUtilData.CurrentCultureString)

            ElseIf printOpenTimeInReceipt = PrnOpenDateTimeType.PrintSaleDate Then
                ' Prints only the sale date passed by the caller, with no time.
                programPropertyTextValue = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(transSaleDate, FrontUtil.clsUtilData.StringFormat_PrintReceiptDate, FrontUtil.clsUtilData.CurrentCultureString)

            Else
                ' The default case prints the server's current date and time in one string.
                programPropertyTextValue = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn), FrontUtil.clsUtilData.StringFormat_PrintReceiptDateTime, FrontUtil.clsUtilData.CurrentCultureString)
            End If

            'Print Receipt No. and WireNo in Third Line
            If IsDBNull(dtTransDetail.Rows(0)("ReferenceNo")) = True Then dtTransDetail.Rows(0)("ReferenceNo") = ""

            If FrontUtil.clsUtilData.POS2ReceiptAccountType = 4 And printAtPayBill = True Then
                ' When the second-receipt account type is 4 at pay bill, the receipt number and
                ' the row's ReferenceNo are passed to the second-database helper.
                CreateReceiptAndReferenceNoForPickTransactionToSecondDB(clsVariable, transDetail.TransactionID, transDetail.ComputerID, dtTransDetail, transactionReceiptNo, dtTransDetail.Rows(0)("ReferenceNo"))
            End If
            ' Exactly one of the two reference fields receives ReferenceNo. The bill reference
            ' gets it only when export-on-finish is on and the setting text allows it; otherwise
            ' the export invoice number gets it.
            If FrontUtil.clsUtilData.POSExportMemberTextFileWhenFinishPayment <> 0 Then
                printBillReferenceNo = GetProgramPropertyTextValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.ExtractMemberTextFileSetting, "")
                If Data_ExportMemberTextFileIndoSetting.IsPrintBillReferenceInReceipt(printBillReferenceNo) = True Then
                    printBillReferenceNo = dtTransDetail.Rows(0)("ReferenceNo")
                Else
                    printBillReferenceNo = ""
                End If
                printExportInvoiceNo = ""
            Else
                printBillReferenceNo = ""
                printExportInvoiceNo = dtTransDetail.Rows(0)("ReferenceNo")
            End If

            ' The AO TRC code is printed only when exporting to the AO system; every other export
            ' type leaves it blank.
            If FrontUtil.clsUtilData.POSExportToOtherSystem.ExportForSystemType = ExportDataToOtherSystemType.ExportForAOSystem Then
                referenceNoToPrintInReceipt = PrintReceiptMySQL.GetAOTRCCode(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, 2)
            Else
                referenceNoToPrintInReceipt = ""
            End If

            ' Receives the date text built above, the current staff, the opening staff, customer
            ' and member, table and customer counts, and the bill-detail print fields. After the
            ' reset above, these print fields are empty or -1 at pay bill.
            InsertReceiptNoAndCustomerDetailIntoDataTable(clsVariable, posComputerProperty, programPropertyTextValue, printAtPayBill, transactionReceiptNo, _
                                                          billDetailReferenceNo, printBillReferenceNo, printExportInvoiceNo, referenceNoToPrintInReceipt, _
                                                          FrontUtil.clsUtilData.POSStaffData.szStaffCode, FrontUtil.clsUtilData.POSStaffData.szStaffFirstName, CInt(dtTransDetail.Rows(0)("OpenStaffID")), _
                                                          clsVariable.POSCustomerData.szCustomerFullName, clsVariable.POSCustomerData.iMemberID, _
                                                          transDetail.TransactionDiscountDetail.StaffDiscountID, FrontUtil.clsUtilData.POSCurrentInterface, isPrintTableName, _
                                                          tableNo, noCustomer, noCustomerWhenOpen, _
                                                          printBillDetailNo, printBillDetailStaffCode, printBillDetailStaffFirstName, transDetail.SaleMode, dtHistoryOfPrintBillDetail, dtReasonOrderDetail, transDetail.BeginTime, transDetail.EndTime, False)

            ' Deposit sales add customer, pickup and delivery dates. Delivery sales add the
            ' address here only when the footer option did not already add it.
            Select Case transDetail.SaleMode
                Case SaleMode.Deposit
                    Dim dtTransactionDeliveryDetail As DataTable
                    'Display Customer Name, Pickup, Delivery date 
                    dtTransactionDeliveryDetail = PrintReceiptMySQL.GetTransactionDeliveryDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, FrontUtil.POSLanguageFunction.POSLangID, isCheckTransactionInFront)
                    InsertDepositDetailIntoDataTable(clsVariable, clsVariable.POSCustomerData.szCustomerFullName, PrintReceiptMySQL.GetDepositPickupDateTime(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront), dtTransactionDeliveryDetail)
                Case SaleMode.Delivery
                    If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintDeliveryAddressAtFooter, 0) <> 1 Then
                        'Insert Delivery address detail 
                        InsertDeliveryAddressDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)
                    End If
            End Select

            ' Counter-service transactions add their invoice detail before the product lines.
            If transDetail.TransactionAddtionalType = TransactionAdditionalTypeEnum.CAC_CounterService Then
                'insert counter service detail into datatable
                CAC_InsertCounterServiceInvoiceDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID)
            End If

            'Print Line Separate
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

            ' At pay bill, OtherAmountDiscount is set to 0 before it is passed to the product
            ' insert below.
            If printAtPayBill Then transDetail.TransactionDiscountDetail.OtherAmountDiscount = 0

            'get productAndDiscount Detail
            Dim hasCalculateDiscountFromNotIncludeNonProduct As Boolean
            ' CalculateDiscountFrom = 1 tells the product and group queries to calculate discounts
            ' without non-product items.
            If transDetail.TransactionDiscountDetail.CalculateDiscountFrom = 1 Then
                hasCalculateDiscountFromNotIncludeNonProduct = True
            Else
                hasCalculateDiscountFromNotIncludeNonProduct = False
            End If

            dtOrder = New DataTable
            Dim dtPromotionForEachOrder As New DataTable
            Dim dtPromotion As New DataTable
            Dim dtProductGroupSummary As New DataTable
            Dim dtPayByVoucherDetail As New DataTable
            Dim dtDepositOtherIncomeDetail As New DataTable

            ' Loop flag and retry counter for the product retrieval below. The counter is reused
            ' later for the bill-print update.
            Dim isGetProductAndDiscountDone As Boolean = False
            Dim retryProductAndDiscount As Integer = 0

            ' Not assigned in this method. It is passed to the product insert and then used for
            ' the currency totals and the bill-detail average per customer.
            Dim totalgrandTotalPrice_Normal As Decimal
            Dim noOfRecordInOrderBook As Short
            Dim minBuffetTime As Integer

            ' For the PDS and Philippines forms at bill detail, the transaction VAT figures are
            ' written to the database before the order and promotion data are read in the loop
            ' below.
            If printAtPayBill = False Then
                Select Case clsVariable.receiptFormat.ReceiptFormType
                    Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC, ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                        ' Sum of product amounts excluding and including VAT, plus the service
                        ' charge excluding VAT. It is passed as the product-plus-service-charge
                        ' total.
                        Dim totalProductAndServiceChargePrice As Decimal = transDetail.TransactionSummary.TransactionProductVAT.fPriceExcludeVAT + transDetail.TransactionSummary.TransactionProductVAT.fPriceIncludeVAT + transDetail.TransactionSummary.ServiceCharge.fServiceChargeExcludeVAT
                        Dim grandTotalPrice As Decimal = transDetail.TransactionSummary.fGrandTotalPrice
                        PrintReceiptMySQL.SetTransactionVATWhenPrintBillDetailForCalculateExportData(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, grandTotalPrice, totalProductAndServiceChargePrice, transDetail.TransactionSummary.fDiscount_Summary, transDetail.TransactionSummary.fGrandTotalPrice, transDetail.TransactionSummary.fTotalProductAmount, FrontUtil.clsUtilData.POSShopVAT, FrontUtil.clsUtilData.POSServiceCharge)
                End Select
            End If

            ' Loops until every query in the body succeeds. A failure unlocks tables when locking
            ' is on, logs the error and tries again. On the third failure the message is shown and
            ' the method returns, with the receipt list only partly built.
            While isGetProductAndDiscountDone = False
                Try
                    dtOrder = PrintReceiptMySQL.ProductPaymentAndDiscountDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", FrontUtil.clsUtilData.POSComputerID, CInt(FrontUtil.clsUtilData.POSShopProperty("OrderingPrintBillDetailBy")), CInt(FrontUtil.clsUtilData.POSShopProperty("PrintFlexibleProductDetailInBill")), isCheckTransactionInFront, hasCalculateDiscountFromNotIncludeNonProduct, FrontUtil.clsUtilData.POSUseLockTableFunction, langIDForProductName, FrontUtil.clsUtilData.POSDisplayPriceAtProductSetParent, CInt(FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill")), transDetail.SaleMode, clsVariable.receiptFormat.ReceiptFormType)

                    ' If the front table has no order rows, the same query is repeated against the
                    ' real tables. When that finds rows, the switch is logged and
                    ' isCheckTransactionInFront turns False for every later query.
                    If dtOrder.Rows.Count = 0 And isCheckTransactionInFront = True Then
                        dtOrder = PrintReceiptMySQL.ProductPaymentAndDiscountDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", FrontUtil.clsUtilData.POSComputerID, CInt(FrontUtil.clsUtilData.POSShopProperty("OrderingPrintBillDetailBy")), CInt(FrontUtil.clsUtilData.POSShopProperty("PrintFlexibleProductDetailInBill")), False, hasCalculateDiscountFromNotIncludeNonProduct, FrontUtil.clsUtilData.POSUseLockTableFunction, langIDForProductName, FrontUtil.clsUtilData.POSDisplayPriceAtProductSetParent, CInt(FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill")), transDetail.SaleMode, clsVariable.receiptFormat.ReceiptFormType)
                        If dtOrder.Rows.Count <> 0 Then
                            programPropertyTextValue = "Can not find Order In Front Table --> Use Data In Real Table For TransactionID = " & transDetail.TransactionID & ", ComputerID = " & transDetail.ComputerID & ", From ComputerID = " & FrontUtil.clsUtilData.POSComputerID
                            POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, programPropertyTextValue)
                            isCheckTransactionInFront = False
                        End If
                    End If

                    ' Buffet rows are marked only for bill detail, when the shop has the buffet
                    ' feature and the receipt format prints a time for buffet products.
                    If clsVariable.receiptFormat.Buffet_PrintTimeForEachBuffetProduct <> ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.NoPrint And _
                         FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 And printAtPayBill = False Then
                        'Mark all buffet product for simple way
                        PrintReceiptMySQL.SetIsBuffetProductForPrintOrderDataTable(clsVariable.POSDBUtil, clsVariable.POSConn, dtOrder)

                        ' With PrintAtFirstBuffetProduct, every marked buffet row shows the
                        ' transaction BeginTime instead of its own submit time.
                        If clsVariable.receiptFormat.Buffet_PrintTimeForEachBuffetProduct = ReceiptFormat_Data.BuffetPrintTimeBuffetProductType.PrintAtFirstBuffetProduct Then
                            For k As Int16 = 0 To dtOrder.Rows.Count - 1
                                If dtOrder.Rows(k)("IsBuffetProduct") = 1 Then
                                    dtOrder.Rows(k)("SubmitOrderDateTime") = transDetail.BeginTime
                                End If
                            Next
                        End If
                    End If

                    ' The promotion summary source depends on the form: deposit promotions for
                    ' deposit sales, the export-sale query for the Philippines form and for
                    ' isExportSaleCalType, and the normal query otherwise.
                    If dtTransDetail.Rows(0)("SaleMode") = SaleMode.Deposit Then
                        dtPromotion = POSDBSQLFront.POSManagePriceAndDiscountSQL.GetPromotionNameInDepositOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "")
                    Else
                        Select Case clsVariable.receiptFormat.ReceiptFormType
                            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                                dtPromotion = PrintReceiptMySQL.GetPromotionNameInExportSaleOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", isCheckTransactionInFront, clsVariable.receiptFormat.ReceiptFormType)
                            Case Else
                                If isExportSaleCalType = False Then
                                    dtPromotion = POSDBSQLFront.POSManagePriceAndDiscountSQL.GetPromotionNameInOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", isCheckTransactionInFront)
                                Else
                                    dtPromotion = PrintReceiptMySQL.GetPromotionNameInExportSaleOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", isCheckTransactionInFront, clsVariable.receiptFormat.ReceiptFormType)
                                End If
                        End Select
                    End If


                    ' Per-order promotions are loaded only when the computer prints discount
                    ' detail. The Philippines form always gets an empty table, and without the
                    ' setting the empty table created earlier stays.
                    If FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill") = 1 Then
                        Select Case clsVariable.receiptFormat.ReceiptFormType
                            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                                dtPromotionForEachOrder = New DataTable
                            Case Else
                                If isExportSaleCalType = False Then
                                    dtPromotionForEachOrder = PrintReceiptMySQL.GetPromotionForEachOrderForPrint(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)
                                Else
                                    dtPromotionForEachOrder = PrintReceiptMySQL.GetPromotionForEachOrderForPrintFromExportSale(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)
                                End If
                        End Select
                    End If

                    ' Builds, for example, "5, 8, " from two price groups. The trailing ", " is
                    ' cut off before the signature check. This happens before the summary table
                    ' may be cleared, so the check still sees every promotion.
                    seqAllPromotion = ""
                    For i As Int16 = 0 To dtPromotion.Rows.Count - 1
                        seqAllPromotion &= dtPromotion.Rows(i)("PriceGroupID") & ", "
                    Next
                    ' With DoNotPrintSummaryOfPromotion, an empty table is passed so that no
                    ' promotion summary lines are printed.
                    If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryEachPromotionDetailInBill") = PrintPromotionName.DoNotPrintSummaryOfPromotion Then
                        dtPromotion = New DataTable
                    End If

                    'get Raw Data For print ProductGroup Summary
                    If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryProductGroupInBill") <> PrintProductGroup.NoPrintProductGroup Then
                        ' billType is 1 for the MOD_WelveVel company and 0 for all others, and is
                        ' passed to the product-group summary query.
                        Dim billType As Integer '0 = billDetailAndCheckBill,1 = Export Invoice
                        If FrontUtil.clsUtilData.POSMainSystemCompany = MainSystemForCompany.MOD_WelveVel Then
                            billType = 1
                        Else
                            billType = 0
                        End If

                        dtProductGroupSummary = PrintReceiptMySQL.ProductGroupSummaryDetailForPrintBill(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", FrontUtil.clsUtilData.POSComputerID, isCheckTransactionInFront, hasCalculateDiscountFromNotIncludeNonProduct, transDetail.SaleMode, billType)
                    End If

                    ' -1 tells the product insert not to print the order-book count. A real count
                    ' is fetched only when the program property is 1 and the computer records
                    ' orders in the book.
                    If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintRecordInOrderBookAtFooter, 0) = 1 And _
                        FrontUtil.clsUtilData.POSComputerProperty("RecordInOrderBook") <> 0 Then
                        noOfRecordInOrderBook = CShort(PrintReceiptMySQL.GetNoOfBookRecordForPrintReceipt(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, "", isCheckTransactionInFront))
                    Else
                        noOfRecordInOrderBook = -1
                    End If

                    dtPayByVoucherDetail = PrintReceiptMySQL.GetPayByVoucherDetail(clsVariable.POSDBUtil, clsVariable.POSConn, FrontUtil.clsUtilData.dtPayByVoucherField, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)

                    If transDetail.SaleMode = SaleMode.Deposit Then
                        ' Deposit sales list their other income from the deposit detail. All other
                        ' sales use the general list, which honours isCheckTransactionInFront.
                        dtDepositOtherIncomeDetail = POSDBSQLFront.POSManageTransaction.ListDepositOtherIncomeDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID)
                    Else
                        dtDepositOtherIncomeDetail = POSDBSQLFront.POSManageTransaction.ListOtherIncomeDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)
                    End If

                    If FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 Then
                        ' The text "1, 5" is passed as the list argument of the
                        ' minimum-buffet-time query, together with the shop's BuffetTime.
                        programPropertyTextValue = CStr(1) & ", " & CStr(5)
                        minBuffetTime = POSDBSQLFront.POSManageTransaction.GetMinBuffetTimeInEachBuffetProduct(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, programPropertyTextValue, CInt(FrontUtil.clsUtilData.POSShopProperty("BuffetTime")), True)
                    Else
                        minBuffetTime = 0
                    End If
                    ' Set only after every query in this pass has succeeded, so a failure at any
                    ' step repeats the whole pass.
                    isGetProductAndDiscountDone = True
                Catch ex As Exception
                    ' Tables locked by the failed query are released before the next attempt.
                    If FrontUtil.clsUtilData.POSUseLockTableFunction = True Then
                        POSDBSQLFront.POSUtilSQL.UnLockAllTable(clsVariable.POSDBUtil, clsVariable.POSConn)
                    End If
                    retryProductAndDiscount = retryProductAndDiscount + 1
                    If printAtPayBill = True Then
                        programPropertyTextValue = "Error At Get ProductAndDiscountDetail For Print Receipt : "
                    Else
                        programPropertyTextValue = "Error At Get ProductAndDiscountDetail For Print Bill Detail : "
                    End If
                    programPropertyTextValue = programPropertyTextValue & "TransactionID = " & transDetail.TransactionID & ", ComputerID = " & transDetail.ComputerID & ", From ComputerID = " & FrontUtil.clsUtilData.POSComputerID & " #Retry " & retryProductAndDiscount & vbLf & ex.ToString
                    POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, programPropertyTextValue)
                    ' The counter reaches 3 on the third failure. Each earlier failure has already
                    ' been logged with its retry number.
                    If retryProductAndDiscount > 2 Then
                        MsgBox(ex.Message)
                        Return
                    End If
                End Try
            End While

            Dim shortenBillWhenCheckbill As Integer

            ' For company 2 at pay bill with a normal receipt type, sale mode 2 uses the computer
            ' setting and every other sale mode forces 1. All other cases use the computer
            ' setting.
            Select Case FrontUtil.clsUtilData.POSMainSystemCompany
                Case 2
                    If printAtPayBill = True And printCardReceiptFunctionPayType = 0 Then
                        Select Case transDetail.SaleMode
                            Case 2
                                shortenBillWhenCheckbill = FrontUtil.clsUtilData.POSComputerProperty("ShortenBillWhenCheckbill")
                            Case Else
                                shortenBillWhenCheckbill = 1
                        End Select
                    Else
                        shortenBillWhenCheckbill = FrontUtil.clsUtilData.POSComputerProperty("ShortenBillWhenCheckbill")
                    End If
                Case Else
                    shortenBillWhenCheckbill = FrontUtil.clsUtilData.POSComputerProperty("ShortenBillWhenCheckbill")
            End Select


            Dim isUseNoRoudingPriceForPayment As Integer

            ' 1 when any payment at pay bill has UseNoRoudingPriceForPayment set. A bill detail,
            ' or pay bill without such a payment, leaves it at 0.
            If printAtPayBill = False Then
                isUseNoRoudingPriceForPayment = 0
            Else
                For Each p As PaymentDetail_Data In arrayPaymentDetail
                    If p.UseNoRoudingPriceForPayment = True Then
                        isUseNoRoudingPriceForPayment = 1
                        Exit For
                    End If
                Next
            End If

            'IncludeNoneProduct
            '=============================
            Dim transTotalExemptVAT As Decimal
            ' The exempt-VAT column may be absent from the transaction table. In that case 0 is
            ' passed.
            If dtTransDetail.Columns.Contains("TransactionExemptVAT") = True Then
                transTotalExemptVAT = dtTransDetail.Rows(0)("TransactionExemptVAT")
            Else
                transTotalExemptVAT = 0
            End If

            'Insert productDetail into DataTable
            InsertReceiptProductAndDiscountDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, dtOrder, dtPromotionForEachOrder, _
                                                               dtProductGroupSummary, dtPromotion, _
                                                               dtPayByVoucherDetail, transDetail.TransactionDiscountDetail.OtherPercentDiscount, transDetail.TransactionDiscountDetail.OtherAmountDiscount, _
                                                               dtTransDetail.Rows(0)("TransactionExcludeVAT"), dtTransDetail.Rows(0)("ServiceCharge"), dtTransDetail.Rows(0)("ServiceChargeVAT"), _
                                                               CType(FrontUtil.clsUtilData.POSShopProperty("ServiceCharge"), Decimal), _
                                                               transTotalExemptVAT, dtDepositOtherIncomeDetail, FrontUtil.clsUtilData.POSShopVAT, noAmountProductInBuffetProduct, printAtPayBill, noOfRecordInOrderBook, productDisplayOption, printCardReceiptFunctionPayType, totalgrandTotalPrice_Normal, minBuffetTime, shortenBillWhenCheckbill, isUseNoRoudingPriceForPayment)

            If printAtPayBill = False Then

                ' At bill detail, the exchange-rate totals are printed for the current date's
                ' rates without any currency filter.
                If FrontUtil.clsUtilData.POSExchangeCurrncyFeature = True And FrontUtil.clsUtilData.POSExchangeConfig.PrintExchangeRateInBillDetail = True Then
                    InsertTotalPriceForEachCurrencyExchangeRateIntoDataTable(clsVariable, totalgrandTotalPrice_Normal, POSDBSQLFront.POSUtilSQL.GetExchangeCurrencyDetail(clsVariable.POSDBUtil, clsVariable.POSConn, FrontUtil.clsUtilData.POSShopID, FormatDateForMySQL(FrontUtil.clsUtilData.POSCurrentDate)))
                End If

            Else
                'From CurrencyID for Summary each currency
                If FrontUtil.clsUtilData.POSExchangeCurrncyFeature = True And FrontUtil.clsUtilData.POSExchangeConfig.PrintTotalPriceInReceipt = True Then
                    ' Collects the source currencies of cash payments. For example, cash paid in
                    ' currencies 2 and 3 gives "2, 3, ", trimmed to "2, 3". A currency used twice
                    ' is listed twice, and with no foreign cash no block is added.
                    Dim fromCurrencyIDList As String = ""
                    For j As Int16 = 0 To arrayPaymentDetail.Count - 1
                        If arrayPaymentDetail(j).PayTypeID = PayTypes.Cash AndAlso _
                        arrayPaymentDetail(j).FromCurrencyID <> 0 Then
                            fromCurrencyIDList = fromCurrencyIDList & arrayPaymentDetail(j).FromCurrencyID & ", "
                        End If
                    Next
                    If fromCurrencyIDList <> "" Then
                        InsertTotalPriceForEachCurrencyExchangeRateIntoDataTable(clsVariable, totalgrandTotalPrice_Normal, POSDBSQLFront.POSUtilSQL.GetExchangeCurrencyDetail(clsVariable.POSDBUtil, clsVariable.POSConn, FrontUtil.clsUtilData.POSShopID, FormatDateForMySQL(FrontUtil.clsUtilData.POSCurrentDate), Mid(fromCurrencyIDList, 1, Len(fromCurrencyIDList) - 2)))
                    End If
                End If
            End If
            '---------------------------------------------------------------------------------------------------------------
            Try
                ' Counter-service order detail is added after the products; any exception here is
                ' discarded so that the rest of the receipt is still built.
                If dtTransDetail.Rows(0)("TransactionAdditionalType") = TransactionAdditionalTypeEnum.CAC_CounterService Then
                    CAC_InsertCounterServiceInvoiceOrderDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID)
                End If
            Catch ex As Exception


            End Try

            'Insert PayType
            '==============================
            hasCreditCardSCBPaymentType = False
            ' Reset before the payment loop, which is the only place that sets these flags.
            hasCACMemberPaymentRedeemPoint = False
            If printAtPayBill = True Then
                Dim arrPaymentFunction_Normal() As Integer
                Dim dtPaidByAndOriginalPayTypeName As DataTable
                Dim indexCash As Integer
                Dim cashPayment_Normal As Decimal
                Dim cashChangePayment_Normal As Decimal
                Dim paymentType_Normal As Integer
                Dim paymentAmount_Normal As Decimal
                Dim paymentPaidBy_Normal As String
                Dim paymentNote_Normal As String
                Dim paymentDetail As PaymentDetail_Data
                Dim haveFunction_Normal As Boolean
                Dim isPrintPaymentDetailNormal As Boolean

                ' Distinct PayTypeFunction values, grown one slot at a time, so that each
                ' function's extra detail is printed once.
                arrPaymentFunction_Normal = New Integer() {}
                dtPaidByAndOriginalPayTypeName = New DataTable
                ' -1 means no cash payment. Otherwise it holds the index in arrayPaymentDetail of
                ' the last cash payment seen.
                indexCash = -1
                cashPayment_Normal = 0
                cashChangePayment_Normal = 0

                ' One pass without the loyalty feature. With it, two passes: the first takes
                ' non-TELROMEX payments and the second only TELROMEX ones, so each payment is
                ' printed once and loyalty payments come last.
                Dim loopPayment As Integer
                If FrontUtil.clsUtilData.POSPTTProperty.HasLoyaltyFeature = False Then
                    loopPayment = 1
                Else
                    loopPayment = 2
                End If

                For payFlag As Int16 = 0 To loopPayment - 1 'run first time for normail payType, and next time for PTT payType
                    For r As Int16 = 0 To arrayPaymentDetail.Count - 1
                        paymentDetail = arrayPaymentDetail(r)
                        If payFlag = 0 Then
                            If FrontUtil.clsUtilData.POSPTTProperty.HasLoyaltyFeature = False Then
                                isPrintPaymentDetailNormal = True
                            Else
                                isPrintPaymentDetailNormal = (Not IsTELROMEXPaymentType(paymentDetail))
                            End If
                        Else
                            isPrintPaymentDetailNormal = IsTELROMEXPaymentType(paymentDetail)
                        End If

                        'For normail payType, and next time for PTT payType
                        If isPrintPaymentDetailNormal = True Then

                            paymentType_Normal = paymentDetail.PayTypeID

                            paymentNote_Normal = ""
                            paymentPaidBy_Normal = ""

                            ' Every printed payment appends its original PayTypeID, before any
                            ' display remapping below.
                            seqAllPayType = seqAllPayType & paymentDetail.PayTypeID & ", "

                            ' Chooses the note and paid-by text per pay type. The first matching
                            ' Case wins, so a pay type listed early never reaches the
                            ' charge-to-room and EDC handling in Case Else.
                            Select Case paymentDetail.PayTypeID
                                Case PayTypes.CreditCard
                                    paymentNote_Normal = ReturnCreditCardNoForPrintReceipt(paymentDetail.CreditCardNumber, clsVariable.receiptFormat.PrintCreditCardNoFormat)
                                Case PayTypes.Cheque
                                    paymentNote_Normal = paymentDetail.ChequeNumber
                                Case PayTypes.IncomeTax, PayTypes.WithHoldingTax, PayTypes.Coupon
                                    paymentPaidBy_Normal = paymentDetail.PaidBy
                                Case 1100
                                    paymentPaidBy_Normal = paymentDetail.PTTLoyaltyCardNo
                                Case PayTypes.DebitCard
                                    paymentPaidBy_Normal = paymentDetail.CreditCardNumber
                                Case PayTypes.ChargeToHotel, PayTypes.ChargePointToHotel
                                    ' Charge-to-hotel types also turn on the EDC redeem-point
                                    ' block added near the end.
                                    hasCreditCardSCBPaymentType = True
                                    paymentPaidBy_Normal = paymentDetail.PayTypeDisplayName
                                Case 3
                                    hasPrepaidCardPayment = True
                                Case Else
                                    paymentPaidBy_Normal = paymentDetail.PayTypeDisplayName
                                    Dim chargeToRoom As Boolean
                                    ' Charge-to-room is checked with the PMS system when present,
                                    ' otherwise with the Comanche PMS system; with neither it is
                                    ' False.
                                    If FrontUtil.clsUtilData.POSHasPMSHotelSystem = False And FrontUtil.clsUtilData.POSHasComanchePMSHotelSystem = False Then
                                        chargeToRoom = False
                                    Else
                                        If FrontUtil.clsUtilData.POSHasPMSHotelSystem = True Then
                                            chargeToRoom = FrontUtil.clsUtilData.PMS_IsPaymentChargeToRoom(paymentDetail.PayTypeID)
                                        Else
                                            chargeToRoom = FrontUtil.clsUtilData.CMCPMS_IsPaymentChargeToRoom(paymentDetail.PayTypeID)
                                        End If
                                    End If

                                    If chargeToRoom = False Then
                                        ' IsFromEDC decides how card number, holder, approval code
                                        ' or PaidBy fill the note. Some values replace the printed
                                        ' pay type; PayTypeID itself stays unchanged for the later
                                        ' checks.
                                        Select Case paymentDetail.IsFromEDC
                                            Case 110
                                                paymentNote_Normal = ""
                                            Case 50
                                                paymentNote_Normal = paymentDetail.CreditCardNumber & " : " & paymentDetail.CreditCardHolderName

                                            Case 13, 20, 21, 22
                                                paymentType_Normal = PayTypes.PTT_Loyalty
                                                paymentNote_Normal = paymentDetail.CreditCardNumber
                                                paymentPaidBy_Normal = paymentDetail.CreditCardApprovalCode

                                            Case 14
                                                paymentType_Normal = PayTypes.PTT_Point
                                                paymentNote_Normal = paymentDetail.CreditCardNumber
                                                paymentPaidBy_Normal = paymentDetail.CreditCardApprovalCode

                                            Case 15
                                                paymentType_Normal = 1136
                                                ' Number and approval code are joined with "|" in
                                                ' one note, for example "1234|A1".
                                                paymentNote_Normal = paymentDetail.CreditCardNumber & "|" & paymentDetail.CreditCardApprovalCode

                                            Case 16
                                                paymentType_Normal = 1137
                                                paymentNote_Normal = paymentDetail.CreditCardNumber & "|" & paymentDetail.PaidBy

                                            Case 17
                                                paymentType_Normal = 1138
                                                paymentNote_Normal = paymentDetail.CreditCardNumber & "|" & paymentDetail.PaidBy

                                            Case Else
                                                paymentNote_Normal = paymentDetail.PaidBy
                                        End Select
                                    Else
                                        ' Charge-to-room payments print room and guest name built
                                        ' from the card number and PaidBy fields.
                                        paymentNote_Normal = PMS_PrintRoomAndGuestName(clsVariable, paymentDetail.CreditCardNumber, paymentDetail.PaidBy)
                                    End If
                            End Select

                            ' Case CACRedeemPayType is 0 when the company is not 4. The inner
                            ' check keeps a payment whose PayTypeID is also 0 from setting the CAC
                            ' flag. A coupon matches the first Case before reaching this one.
                            Select Case paymentDetail.PayTypeID
                                Case PayTypes.Coupon
                                    hasRedeemPtPayment = True
                                Case CACRedeemPayType
                                    If CACRedeemPayType <> 0 Then
                                        hasCACMemberPaymentRedeemPoint = True
                                    End If
                            End Select


                            ' Payments with a specific function have their detail printed by the
                            ' function block later, so the note here is cleared.
                            If paymentDetail.PayTypeFunction <> PayTypeFunction.None Then
                                'for Specific PayTypeFunction
                                paymentNote_Normal = ""
                            End If

                            'change originalPayType Displayname instead paidBy (ex. If Bank = true Then get BankDetail 
                            If paymentDetail.IsDisplayNameByOriginalPayType = 1 And paymentDetail.OriginalPayTypeID <> 0 Then
                                ' Both the paid-by text and the printed type switch to the
                                ' original pay type, so a later cash check can also match through
                                ' OriginalPayTypeID.
                                paymentPaidBy_Normal = PrintReceiptMySQL.GetPaymentDisplayName(clsVariable.POSDBUtil, clsVariable.POSConn, paymentDetail.OriginalPayTypeID, dtPaidByAndOriginalPayTypeName)
                                paymentType_Normal = paymentDetail.OriginalPayTypeID
                            End If

                            Select Case paymentType_Normal
                                Case PayTypes.Cash
                                    ' Change from cash payments is summed into cashPayment_Normal.
                                    ' Other payments add to cashChangePayment_Normal only when
                                    ' they display change.
                                    cashPayment_Normal = cashPayment_Normal + paymentDetail.CashChange
                                    indexCash = r
                                Case Else
                                    If paymentDetail.IsDisplayCashChange = True Then
                                        cashChangePayment_Normal = cashChangePayment_Normal + paymentDetail.CashChange
                                    End If
                            End Select

                            paymentAmount_Normal = paymentDetail.PayPrice
                            ' Adjustment payments are never printed on their own line. A normal
                            ' payment with AdjustAmountToPayType set absorbs the PayPrice of each
                            ' adjustment whose CardID equals its PayID; for example, 100 plus an
                            ' adjustment of 5 prints 105.
                            If paymentDetail.IsAdjustAmountPayType = False Then
                                If paymentDetail.AdjustAmountToPayType <> 0 Then
                                    For t As Int16 = 0 To arrayPaymentDetail.Count - 1
                                        If arrayPaymentDetail(t).IsAdjustAmountPayType And paymentDetail.PayID = arrayPaymentDetail(t).CardID Then
                                            paymentAmount_Normal = paymentAmount_Normal + arrayPaymentDetail(t).PayPrice
                                        End If
                                    Next
                                End If
                                PrintPaymentDetail_Data.InsertPrintPaymentDataIntoList(arrayPaymentDetailForPrint, paymentType_Normal, paymentDetail.PayTypeDisplayName, paymentAmount_Normal, paymentPaidBy_Normal, paymentNote_Normal, paymentDetail.CreditCardType, paymentDetail.CardID, paymentDetail.PaymentVAT, paymentDetail.FromCurrencyID, paymentDetail.FromCurrencyPrice, paymentDetail.ExchangeRate, paymentDetail.MainCurrencyRatio)
                            End If

                            'Prepare PayTypeFunction data (ex. Get voucher/coupon information)
                            '======================================
                            If paymentDetail.PayTypeFunction <> PayTypeFunction.None Then
                                ' Linear search keeps the list distinct. For example, functions A,
                                ' A, B across three payments give {A, B}.
                                haveFunction_Normal = False
                                For i As Int16 = 0 To arrPaymentFunction_Normal.Length - 1
                                    If arrPaymentFunction_Normal(i) = paymentDetail.PayTypeFunction Then
                                        haveFunction_Normal = True
                                        Exit For
                                    End If
                                Next
                                If haveFunction_Normal = False Then
                                    ' ReDim Preserve adds one slot and keeps the earlier values;
                                    ' the new function goes into the last index.
                                    ReDim Preserve arrPaymentFunction_Normal(arrPaymentFunction_Normal.Length)
                                    arrPaymentFunction_Normal(arrPaymentFunction_Normal.Length - 1) = paymentDetail.PayTypeFunction
                                End If
                            End If
                        End If
                        'end Prepare PayTypeFunction data
                        '======================================

                    Next
                Next


                'Prepare PayTypeFunction data (ex. Get voucher/coupon information) & Insert description into Printer
                '======================================
                If transDetail.SaleMode = SaleMode.Deposit Then
                    'if SaleMode = 4 Then insert PaymentForDeposit else insert PaymentNormal
                    InsertReceiptPaymentDetailForDepositTransactionIntoDataTable(clsVariable, dtDepositTransactionDetail, arrayPaymentDetailForPrint, indexCash, cashPayment_Normal, cashChangePayment_Normal, FrontUtil.clsUtilData.POSPrintReceiptFromOPOS)
                Else
                    ' Non-deposit sales print payments, cash and change totals, and the average
                    ' per customer using the count resolved earlier, so -1 suppresses that line.
                    InsertReceiptPaymentDetailAndAveragePerCustomerIntoDataTable(clsVariable, FrontUtil.clsUtilData.POSShopID, transDetail.SaleDate, arrayPaymentDetailForPrint, indexCash, cashPayment_Normal, cashChangePayment_Normal, noCustomer, FrontUtil.clsUtilData.POSShopVAT, FrontUtil.clsUtilData.POSPrintReceiptFromOPOS, printCardReceiptFunctionPayType)

                End If

                ' The VAT table is skipped only in card-receipt mode 1.
                If printCardReceiptFunctionPayType <> 1 Then

                    'insert vat data
                    Dim hasPayTypeVAT As Boolean = False
                    Select Case clsVariable.receiptFormat.ReceiptFormType
                        Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                            hasPayTypeVAT = True
                        Case Else
                            ' VAT is printed when any payment is a normal receipt, or an other
                            ' receipt marked VAT. With no payments, or only non-VAT other
                            ' receipts, there is no VAT table.
                            For y As Int16 = 0 To arrayPaymentDetail.Count - 1
                                paymentDetail = arrayPaymentDetail(y)
                                If paymentDetail.IsOtherReceipt = False Then
                                    hasPayTypeVAT = True
                                ElseIf paymentDetail.IsVAT = True And paymentDetail.IsOtherReceipt = True Then
                                    hasPayTypeVAT = True
                                End If
                            Next
                    End Select

                    If hasPayTypeVAT = True Then
                        InsertReceiptVATableIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, True, transDetail.TransactionSummary.fTransactionVAT, transDetail.TransactionSummary.fTransactionVATAble, FrontUtil.clsUtilData.POSShopVAT, printAtPayBill)
                    End If

                End If

                If hasPrepaidCardPayment = True Then
                    ' Header for card balances. It is added only when a pay type 3 payment exists;
                    ' then lines follow for each payment of type 9 or 3.
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 1, "Current amount in card"), "", ""))

                    For i As Int16 = 0 To arrayPaymentDetail.Count - 1
                        paymentDetail = arrayPaymentDetail(i)
                        Select Case paymentDetail.PayTypeID
                            Case 9
                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 2, "Prepaid Card : ") & paymentDetail.CreditCardNumber, "", Format(paymentDetail.CardCurrentAmountMoney, FrontUtil.clsUtilData.StringFormat_Price)))

                            Case 3

                                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, FrontUtil.POSLanguageFunction.GetLanguageText(24, 3, "Smart Card : ") & paymentDetail.CardID, "", Format(paymentDetail.CardCurrentAmountMoney, FrontUtil.clsUtilData.StringFormat_Price)))
                        End Select
                    Next

                    'Print Line Separate
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(7, 5, "", "", ""))

                    ' Two further blank or separator records close the card-balance block after
                    ' the line separator.
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))
                End If

                If arrPaymentFunction_Normal.Length > 0 Then
                    ' Each distinct function collected in the loop asks the payment helper to
                    ' append its own detail lines directly to the receipt list.
                    Dim posPayment As New POSPaymentFunction.POSPaymentFunction

                    For i As Int16 = 0 To arrPaymentFunction_Normal.Length - 1
                        posPayment.PrintReceiptPayTypeFunction(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, FrontUtil.clsUtilData.POSComputerID, FrontUtil.clsUtilData.POSShopID, arrayPOSReceiptData, arrPaymentFunction_Normal(i), isCheckTransactionInFront)
                    Next
                End If

            Else
                'Don't insert PayType
                'Print Average Per Customer
                InsertReceiptAveragePerCustomerIntoDataTableWhenPrintBillDetail(clsVariable, totalgrandTotalPrice_Normal, noCustomer)

                'Insert Banner for Philippin
                If clsVariable.receiptFormat.ReceiptFormType = ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount Then
                    ' The Philippines form adds a separator and the VAT table at bill detail as
                    ' well.
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
                    InsertReceiptVATableIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, True, transDetail.TransactionSummary.fTransactionVAT, transDetail.TransactionSummary.fTransactionVATAble, FrontUtil.clsUtilData.POSShopVAT, printAtPayBill)
                End If
            End If

            'member Package Remain
            If FrontUtil.clsUtilData.POSPrintCustomerPackageInBill = True And clsVariable.POSCustomerData.iMemberID > 0 Then
                ' The package balance is shown for members only when the shop prints customer
                ' packages, using the caller's sale date.
                InsertReceiptPackageLeftIntoDataTable(clsVariable, clsVariable.POSCustomerData.iMemberID, FrontUtil.clsUtilData.POSShopID, transSaleDate)
            End If
            If transDetail.TransactionDiscountDetail.StaffDiscountID <> 0 And printAtPayBill = False Then
                ' dtOrder now holds the staff row, not the orders. The signature uses that staff's
                ' code and full name.
                dtOrder = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionDiscountDetail.StaffDiscountID)
                If dtOrder.Rows.Count > 0 Then
                    programPropertyTextValue = dtOrder.Rows(0)("StaffCode")
                    staffFullName = dtOrder.Rows(0)("StaffFirstName") & " " & dtOrder.Rows(0)("StaffLastName")
                    InsertReceiptStaffSignatureForStaffPromotionIntoDataTable(clsVariable, programPropertyTextValue, staffFullName)
                End If
            End If

            ' Deleted orders are listed whenever rows were loaded. At bill detail they get an
            ' extra separator first.
            If dtDeleteOrderAfterPrintBillDetail.Rows.Count > 0 Then
                If printAtPayBill = False Then
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
                End If
                InsertDeleteOrderAfterPrintBillDetailIntoDataTable(clsVariable, dtDeleteOrderAfterPrintBillDetail)
            End If

            If printAtPayBill = True Then
                If GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintReprintBillDetailAtFooter, 0) = 1 Then
                    ' Prints how many times the bill detail was printed, taken from the
                    ' transaction's own counter.
                    InsertNumberOfPrintBillDetailIntoDataTable(clsVariable, transDetail.NoPrintBillDetail)
                End If
            End If

            ' The flag is set only from discounts below, and only when discounts from redeem
            ' points are enabled. A coupon or voucher with IsReuse = 2 sets it.
            hasMemberPaymentRedeemPoint = False

            If FrontUtil.clsUtilData.POSDiscountFromRedeemPoint = True Then

                If hasMemberPaymentRedeemPoint = False Then
                    For i As Int16 = 0 To transDetail.TransactionDiscountDetail.CouponDetailList.Count - 1
                        If transDetail.TransactionDiscountDetail.CouponDetailList(i).IsReuse = 2 Then
                            hasMemberPaymentRedeemPoint = True
                        End If
                    Next
                End If

                If hasMemberPaymentRedeemPoint = False Then
                    For i As Int16 = 0 To transDetail.TransactionDiscountDetail.VoucherDetailList.Count - 1
                        If transDetail.TransactionDiscountDetail.VoucherDetailList(i).IsReuse = 2 Then
                            hasMemberPaymentRedeemPoint = True
                        End If
                    Next
                End If

            End If

            ' The two redeem blocks share one helper; the first Boolean selects discount redeem
            ' (False) or coupon-payment redeem (True).
            If hasMemberPaymentRedeemPoint = True Then InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False, False)

            If hasRedeemPtPayment = True Then InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, True, False)

            If hasCACMemberPaymentRedeemPoint = True Then CAC_InsertMemberPaymentRedeemPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False)

            ' Company 4 prints CAC member points only for a member discount. Other companies also
            ' print for offline reward members, but only when reward points are on. Both print at
            ' pay bill only.
            If FrontUtil.clsUtilData.POSMainSystemCompany <> 4 Then
                If (transDetail.TransactionDiscountDetail.MemberDiscountID <> 0 Or FrontUtil.clsUtilData.POSHasOfflineMemberForReward = True) And FrontUtil.clsUtilData.POSHasRewardPoint = True And printAtPayBill = True Then
                    InsertMemberRewardPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, transDetail.TransactionDiscountDetail.MemberDiscountID, False)
                End If
            Else
                If transDetail.TransactionDiscountDetail.MemberDiscountID <> 0 And printAtPayBill = True Then
                    'print member point detail For CAC
                    CAC_InsertMemberRewardPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False)
                End If
            End If

            If FrontUtil.clsUtilData.POSHasPrepaidCardFeature = True And printAtPayBill = True Then
                InsertPrepaidCardInfoIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False)
            End If
            If FrontUtil.clsUtilData.POSLink2OtherSystem.HasValueDesignCashCardFeature = True And printAtPayBill = True Then
                InsertValueDesignCashCardInfoIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False)
            End If

            ' At bill detail, a member's current reward points and prepaid amount are each shown
            ' only when both the receipt format and the matching feature allow it.
            If printAtPayBill = False And transDetail.TransactionDiscountDetail.MemberDiscountID <> 0 Then
                If clsVariable.receiptFormat.PrintCurrentRewardPointInBillDetail = True And FrontUtil.clsUtilData.POSHasRewardPoint = True Then
                    InsertCurrentRewardPointWhenPrintBillDetailIntoList(clsVariable, transDetail.TransactionDiscountDetail.MemberDiscountID)
                End If
                If clsVariable.receiptFormat.PrintCurrentPrepaidAmountInBillDetail = True And FrontUtil.clsUtilData.POSHasPrepaidCardFeature = True Then
                    InsertCurrentPrepaidCardInfoWhenPrintBillDetailIntoList(clsVariable, transDetail.TransactionDiscountDetail.MemberDiscountID)
                End If
            End If

            If transDetail.IsFromOtherTransaction = 1 Then
                Select Case transDetail.TransactionStatus
                    ' Statuses 11, 12 and 13 read the referenced transaction with False; all
                    ' others pass True.
                    Case 11, 12, 13
                        'special for member void transaction
                        dtOrder = PrintReceiptMySQL.GetReferenceTransactionDetailFromHistory(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, False, CInt(FrontUtil.clsUtilData.POSMainProperty("FrontSystemType")))
                    Case Else
                        dtOrder = PrintReceiptMySQL.GetReferenceTransactionDetailFromHistory(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, True, CInt(FrontUtil.clsUtilData.POSMainProperty("FrontSystemType")))
                End Select
                ' The referenced transaction is printed next to this transaction's grand total.
                InsertReferenceFromVoidTransactionIntoDataTable(clsVariable, dtOrder, transDetail.TransactionSummary.fGrandTotalPrice)

            End If

            ' Additional type 2 adds the CAC member privilege detail.
            If transDetail.TransactionAddtionalType = 2 Then
                'insert CACMemberPrivilege detail into datatable
                CAC_InsertMemberPrivilegeDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID)
            End If

            'Add Member Signature into DataTable
            '============================================
            If isUsePOSMSRFeature = True And clsVariable.POSCustomerData.iMemberID > 0 Then
                InsertReceiptMemberSignatureForMSRIntoDataTable(clsVariable.POSCustomerData.szMemberCode)
            End If

            'Print end time for buffet
            If clsVariable.receiptFormat.Buffet_PrintEndTimeAtFooter And FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 Then
                ' The last argument is True at bill detail and False at pay bill.
                InsertEndTimeAtFooterIntoDataTable(clsVariable, transDetail.EndTime, printAtPayBill = False)
            End If

            ' The pay type and promotion signature check is skipped only for a bill detail with a
            ' staff discount, which already got the staff signature.
            If Not (transDetail.TransactionDiscountDetail.StaffDiscountID <> 0 And printAtPayBill = False) Then
                ' "-1" stands in for an empty list; otherwise the trailing ", " is cut, for
                ' example "1, 4, " becomes "1, 4".
                If seqAllPayType = "" Then
                    seqAllPayType = "-1"
                Else
                    seqAllPayType = Mid(seqAllPayType, 1, Len(seqAllPayType) - 2)
                End If
                If seqAllPromotion = "" Then
                    seqAllPromotion = "-1"
                Else
                    seqAllPromotion = Mid(seqAllPromotion, 1, Len(seqAllPromotion) - 2)
                End If
                If PrintReceiptMySQL.IsPrintSignatureForPayTypeAndPromotion(clsVariable.POSDBUtil, clsVariable.POSConn, seqAllPayType, seqAllPromotion) = True Then
                    InsertReceiptSignatureForPromotionAndPayTypeIntoDataTable(clsVariable)
                End If
            End If

            ' Wireless accounts are added only at pay bill, with the feature on, a positive
            ' account count and the property row present. The AndAlso means MinimumPrice is read
            ' only after the row is known to exist, and the subtotal must reach it.
            If printAtPayBill = True AndAlso (FrontUtil.clsUtilData.POSHotspotWirelessFeature = True And noPrintWirelessAccount > 0 And FrontUtil.clsUtilData.POSHotSpotWirelessProperty IsNot Nothing) AndAlso _
                transDetail.TransactionSummary.fSubTotalPrice >= FrontUtil.clsUtilData.POSHotSpotWirelessProperty("MinimumPrice") Then
                curDateTime = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)
                ' Server time at this moment is stored with the account, along with the default
                ' minutes and the number of accounts.
                InsertReceiptWirelessUserNameIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, FrontUtil.clsUtilData.POSShopID, transSaleDate, FormatDateTimeForMySQL(curDateTime), CInt(FrontUtil.clsUtilData.POSHotSpotWirelessProperty("DefaultMinute")), noPrintWirelessAccount)
            End If

            If FrontUtil.clsUtilData.POSPTTProperty.HasLoyaltyFeature = True Then
                TELROMEX_InsertLoyaltyDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, transSaleDate, isCheckTransactionInFront)
            End If

            If hasCreditCardSCBPaymentType = True Then
                TELROMEX_InsertEDCRedeemPointIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, transSaleDate)
            End If

            If FrontUtil.clsUtilData.POSHasSCDPromotion = True Then
                InsertSCDDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID)
            End If

            ' The footer is added for every status, including status 16, after all body blocks.
            InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, transDetail.TableID, transDetail.SaleMode, printAtPayBill, FrontUtil.clsUtilData.POSShopID, posComputerProperty, (Not printAtPayBill), arrayPaymentDetailIndexForPrintCardReceiptFunction, 0)

            'print owner staffcode on receipt if in void mode
            Select Case transDetail.TransactionStatus
                ' Status 16 ends with the void staff signature. Coupons, barcode, QR and the
                ' print-count update apply only to other statuses.
                Case 16
                    InsertReceiptVoidStaffSignatureIntoDataTable(clsVariable)
                Case Else
                    'insert next receipt coupon
                    If printAtPayBill = True Then
                        Dim dtNextReceiptCoupon As DataTable
                        ' Next-receipt coupons are read for this transaction at pay bill and
                        ' printed only when rows exist.
                        dtNextReceiptCoupon = PrintReceiptMySQL.GetNextReceiptCouponDetailForPrintReceipt(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isCheckTransactionInFront)
                        If dtNextReceiptCoupon.Rows.Count <> 0 Then
                            InsertCreateNextReceiptCouponIntoList(clsVariable, dtNextReceiptCoupon)
                        End If
                    End If
                    If FrontUtil.clsUtilData.POSShopProperty("PrintReferenceBarCodeInReceipt") <> 0 Then
                        ' The barcode is built from the transaction row and the receipt number,
                        ' which may have been blanked earlier.
                        InsertReceiptBarCodeIntoDataTable(clsVariable, (Not printAtPayBill), dtTransDetail.Rows(0), transactionReceiptNo)
                    End If

                    If printAtPayBill = True AndAlso GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, pRoMiSeProgramProperty.ProgramPropertyEnum.PrintQRSurveyInBill, 0) <> 0 Then
                        InsertQRSurveyIntoDataTable(clsVariable, dtTransDetail.Rows(0), transactionReceiptNo)
                    End If

                    'update NoPrintBill for receipt no
                    If printAtPayBill = False Then
                        '=========================================
                        Dim isUpdateNoOfPrintBill As Boolean = False
                        ' The counter is reset and reused. The update is attempted up to three
                        ' times, and on the third failure the method returns after showing the
                        ' error.
                        retryProductAndDiscount = 0
                        While isUpdateNoOfPrintBill = False
                            Try
                                ' Each successful bill-detail print adds 1 to the print counter of
                                ' the transaction.
                                PrintReceiptMySQL.UpdateNoOfPrintBill(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, 1)
                                isUpdateNoOfPrintBill = True
                            Catch ex As Exception
                                retryProductAndDiscount = retryProductAndDiscount + 1
                                programPropertyTextValue = "Error At UpdateNoOfPrintBill TransactionID = " & transDetail.TransactionID & ", ComputerID = " & transDetail.ComputerID & ", From ComputerID = " & FrontUtil.clsUtilData.POSComputerID & " #Retry " & retryProductAndDiscount & vbLf & ex.ToString
                                POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, programPropertyTextValue)
                                If retryProductAndDiscount > 2 Then
                                    MsgBox(ex.Message)
                                    Return
                                End If
                            End Try
                        End While

                    End If

            End Select
        Catch ex As Exception
            ' Any other failure shows the message and logs the full exception. The lines already
            ' appended stay in the shared receipt list.
            MsgBox(ex.Message)
            POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, ex.ToString)
        End Try

    End Sub

End Module
