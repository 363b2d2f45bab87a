' Builds the receipt lines for printing a stored transaction again: a plain reprint, a void slip,
' a cancel slip for a new full-tax receipt, a change-payment slip, a reprint of all transactions,
' or an e-journal rebuild. The single routine reads the transaction, payment, product, promotion
' and staff data from the database and appends rows to the shared receipt list, mostly through
' Insert helpers of the module, after clearing that list first. Rows are added in a fixed order:
' the reprint-type header, the common header, the receipt number and customer block, products and
' discounts, payments, VAT, payment functions, then the footers for the chosen type. Reads that
' may fail are retried up to three times, logged each time, and after the third failure the
' routine shows the error and returns with only the rows built so far. The caller gets back the
' reprint count and the printer ID of the other-receipt payment through ByRef parameters.
Imports POSTypeClass
Imports FrontUtil
Imports pRoMiSeProgramProperty

Partial Module PreparePrintReceiptFunction

#Region "PrepareReprintReceipt"

    ''' <summary>
    ''' Passing -1 for langIDForProductName selects the current POS language. reprintReceiptType
    ''' picks both the header and the footer branch. The deposit and delivery blocks follow
    ''' reprintForSaleMode, not the transaction's own SaleMode. Both ByRef outputs are reset to 0
    ''' inside the Try block before they are filled, so a failure before that point leaves the
    ''' caller's values unchanged.
    ''' </summary>
    Friend Sub PrepareDataForRePrintReceipt(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal transactionReceiptNo As String, _
                                            ByVal reprintForSaleMode As Integer, ByVal reprintReceiptType As ReprintType, ByVal langIDForProductName As Integer, _
                                            ByRef noOfRePrintBill As Integer, ByRef otherReceiptPrinterID As Integer)
        ' -1 means the caller did not choose a language. English maps to 0, and any other POS
        ' language passes its own ID through. If the POS language is English, product names are
        ' read with ID 0.
        If langIDForProductName = -1 Then
            Select Case POSLanguageFunction.POSLangID
                Case ProductLanguage.English
                    langIDForProductName = 0
                Case Else
                    langIDForProductName = POSLanguageFunction.POSLangID
            End Select
        End If

        ' Only the PDS include/exclude VAT and service charge format sets this flag. It later
        ' switches both promotion queries to their export-sale versions, except in the Philippines
        ' format, which has its own branch.
        Dim isExportSaleCalType As Boolean = False
        Select Case clsVariable.receiptFormat.ReceiptFormType
            Case ReceiptFormat_Data.ReceiptPrintFormType.PDS_PrintSalePriceIncludeExcludeVATAndSC
                isExportSaleCalType = True
            Case Else
                isExportSaleCalType = False
        End Select

        ' balanceAmount and totalChequeAmount are summed in the payment loop. totalSalePrice is
        ' passed to the product insert and then to the per-currency total. noOf_BookRecord becomes
        ' -1 when the order book count is not printed.
        Dim balanceAmount As Decimal
        Dim totalChequeAmount As Decimal = 0
        Dim additionalCurrencyID As Integer
        Dim paymentOriginalAmount As Decimal
        Dim paymentExchangeRate As Decimal
        Dim paymentMainCurrencyRatio As Decimal
        Dim transTotalExemptVAT As Decimal
        Dim totalSalePrice As Decimal = 0
        Dim transactionDetail As DataTable
        Dim depositTransactionDetail As DataTable
        Dim deleteOrderAfterPrintBillDetail As DataTable
        Dim paymentDetail As DataTable
        Dim productDetail As DataTable
        Dim promotionDetail As DataTable
        Dim productGroupSummaryDetail As DataTable
        Dim promotionSummaryDetail As DataTable
        Dim payByVoucherDetail As DataTable
        Dim otherIncomeDetail As DataTable
        Dim paymentAdditionalDetail As DataTable
        Dim computerPropertyDetail As DataTable
        Dim lastRePrintBill As DataTable
        Dim createFromVoidDetail As DataTable
        Dim rePrintBillDetail As DataTable
        Dim rePrintReasonDetail As DataTable
        Dim reasonDetail As DataTable
        Dim staffDetail As DataTable
        Dim deliveryDetail As DataTable
        Dim referenceTransactionDetail As DataTable
        Dim mainComputerProperty As DataRow
        Dim noOfCustomer As Short
        Dim noOfCustomerWhenOpen As Integer
        Dim noOfBuffetNoAmountProduct As Short
        Dim noOf_BookRecord As Short = 0
        Dim productDisplayOption As Integer
        Dim loopCount As Integer
        Dim isPrintTableName As Boolean
        Dim tableNameString As String
        Dim transactionNameString As String
        Dim billDetailReferenceNoText As String
        Dim deleteOrderPropertyText As String
        Dim isPrintOtherReceiptType As Integer
        Dim isPrintOtherReceiptAsNormal As Integer
        Dim otherReceiptType As Integer = 0
        Dim reprintBillDateTime As DateTime
        Dim tmpDateTime As DateTime
        Dim voidDateTime As DateTime
        Dim cancelDateTime As DateTime
        Dim changePaymentDateTime As DateTime
        Dim reprintDateTime As String
        Dim saleModeText As String
        Dim voidReasonText As String
        Dim printPayTypeID As Integer
        Dim extPriceGroupID As String
        Dim extPaySelectID As String
        Dim payTypeIDList As String
        Dim payCreditCardNoForPrintBill As String
        Dim errorText As String
        Dim i As Short
        Dim isNoRoundFromShop As Integer
        Dim transReceiptStaffCode As String
        Dim transReceiptStaffName As String
        Dim printBillReferenceNo As String
        Dim referenceNoText As String
        Dim orderNo As String
        Dim minBuffetTime As Integer = 0
        Dim isChargeToRoom As Boolean
        Dim isPaymentFuncExist As Boolean
        Dim isPaymentInThisPass As Boolean

        ' The display option read here is used only as an argument to the product-and-discount
        ' insert further down.
        productDisplayOption = pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.ReceiptProductDisplayOption, 0)
        ' When this property is 1, the receipt number is blanked for this call only, because the
        ' parameter is ByVal. The blank value then flows into the receipt number line, the
        ' barcode, the QR survey and the second-receipt reference step.
        If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.NotPrintReceiptNoInReprint, 0) = 1 Then
            transactionReceiptNo = ""
        End If

        ' Deleted-after-bill orders are read only when the property is on. Otherwise an empty
        ' table keeps the footer check from printing anything.
        If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintDeleteOrderAfterPrintBillDetail, 0) = 1 Then
            ' The property's text value is passed to the query together with its numeric flag, so
            ' the query receives the shop's configured settings for deleted orders.
            deleteOrderPropertyText = pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyTextValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintDeleteOrderAfterPrintBillDetail, 0)
            deleteOrderAfterPrintBillDetail = PrintReceiptMySQL.GetDeleteOrderAfterPrintBillDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, langIDForProductName, deleteOrderPropertyText)
        Else
            deleteOrderAfterPrintBillDetail = New DataTable
        End If

        ' Without the buffet feature the count is 0 and no query runs. With it, the number of
        ' no-amount buffet products is read for the product insert.
        If FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") = 0 Then
            noOfBuffetNoAmountProduct = 0
        Else
            noOfBuffetNoAmountProduct = PrintReceiptMySQL.GetNoAmountProductInBuffetProduct(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
        End If

        ' Both strings collect comma-separated IDs with a trailing ", ". They are trimmed, or
        ' replaced by -1, just before the signature check in the footer.
        payTypeIDList = ""
        extPriceGroupID = ""
        ' The receipt list is shared at module level, so it must be emptied before any row is
        ' added. Otherwise rows from an earlier print would appear on this receipt.
        Call ClearArrayReceiptListAndResetIndex()

        ' Any error not handled by an inner block ends here: the message is shown and the full
        ' exception is logged. Rows already added stay in the receipt list.
        Try
            'get transaction detail for print receipt
            transactionDetail = POSDBSQLFront.POSManageTransaction.GetTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
            ' Rows(0) of the transaction table is used throughout the routine, so the transaction
            ' must exist. An empty table raises an error that the outer Catch handles.
            saleModeText = PrintReceiptMySQL.GetSaleModePrintReceiptText(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(transactionDetail.Rows(0).Item("SaleMode")))

            ' For deposit sales, the deposit figures overwrite the VAT, service charge, other
            ' income and percentage fields of the in-memory transaction row. The product, payment
            ' and VAT inserts below then print deposit amounts instead of the transaction's own
            ' totals.
            If transactionDetail.Rows(0).Item("SaleMode") = SaleMode.Deposit Then
                depositTransactionDetail = POSDBSQLFront.POSManageTransaction.GetDepositTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
                If depositTransactionDetail.Rows.Count <> 0 Then
                    transactionDetail.Rows(0).Item("TransactionExcludeVAT") = depositTransactionDetail.Rows(0).Item("TransactionExcludeVAT")
                    transactionDetail.Rows(0).Item("ServiceCharge") = depositTransactionDetail.Rows(0).Item("ServiceCharge")
                    transactionDetail.Rows(0).Item("ServiceChargeVAT") = depositTransactionDetail.Rows(0).Item("ServiceChargeVAT")
                    transactionDetail.Rows(0).Item("OtherIncome") = depositTransactionDetail.Rows(0).Item("OtherIncome")
                    transactionDetail.Rows(0).Item("OtherIncomeVAT") = depositTransactionDetail.Rows(0).Item("OtherIncomeVAT")
                    transactionDetail.Rows(0).Item("VATPercent") = depositTransactionDetail.Rows(0).Item("VATPercent")
                    transactionDetail.Rows(0).Item("ServiceChargePercent") = depositTransactionDetail.Rows(0).Item("ServiceChargePercent")
                End If
            Else
                ' Non-deposit sales get an empty table. It is read only by the deposit payment
                ' insert, which runs only when SaleMode is Deposit.
                depositTransactionDetail = New DataTable
            End If

            'get payment detail for print receipt
            Dim retryQuery As Boolean
            ' retryTime counts failed attempts. The loop allows three attempts, because the third
            ' failure makes retryTime 3, which is greater than 2, and the routine exits.
            Dim retryTime As Integer
            retryQuery = False
            retryTime = 0
            paymentDetail = New DataTable
            While retryQuery = False
                Try
                    ' A failed query leaves paymentDetail as the empty table created above. The
                    ' next attempt replaces it.
                    paymentDetail = PrintReceiptMySQL.TransactionPayment(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
                    retryQuery = True
                Catch ex As Exception
                    retryTime += 1
                    ' Each failure is logged with the transaction and computer IDs and the attempt
                    ' number before the retry limit is checked.
                    errorText = "Error At Get TransactionPayment For ReprintReceipt TransactionID = " & transID & _
                                   ", ComputerID = " & transComID & ", From ComputerID = " & FrontUtil.clsUtilData.POSComputerID & " #Retry " & retryTime & vbLf & ex.ToString
                    Call POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, errorText)
                    If retryTime > 2 Then
                        MsgBox(ex.Message)
                        ' This exit leaves the receipt list holding only the rows added so far,
                        ' and both ByRef outputs unchanged.
                        Exit Sub
                    End If
                End Try
            End While

            ' If this computer closed the bill, its own property row is used. Otherwise the
            ' closing computer's row is loaded, with the local row as the fallback when none is
            ' found. The chosen row feeds the header, footer and receipt-number inserts.
            If FrontUtil.clsUtilData.POSComputerID = transactionDetail.Rows(0).Item("CloseComputerID") Then
                mainComputerProperty = FrontUtil.clsUtilData.POSComputerProperty
            Else
                computerPropertyDetail = POSDBSQLFront.POSUtilSQL.GetComputerProperty(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(transactionDetail.Rows(0).Item("CloseComputerID")))
                If computerPropertyDetail.Rows.Count = 0 Then
                    mainComputerProperty = FrontUtil.clsUtilData.POSComputerProperty
                Else
                    mainComputerProperty = computerPropertyDetail.Rows(0)
                End If
            End If

            ' The table name is queried only when IsPrintTableName allows it. Otherwise it stays
            ' empty, and the flag is also used to choose between the table zone header and the
            ' queue header below.
            isPrintTableName = PreparePrintReceiptFunction.IsPrintTableName(clsVariable, FrontUtil.clsUtilData.POSCurrentInterface, CInt(transactionDetail.Rows(0).Item("TableID")))
            If isPrintTableName = True Then
                tableNameString = POSDBSQLFront.POSManageTransaction.GetTableName(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(transactionDetail.Rows(0).Item("TableID")))
            Else
                tableNameString = ""
            End If

            ' A null name is written back as "" in the row itself. This keeps the CStr conversion
            ' and the later name-against-queue comparison free of DBNull.
            If IsDBNull(transactionDetail.Rows(0).Item("TransactionName")) Then
                transactionDetail.Rows(0).Item("TransactionName") = ""
            End If
            transactionNameString = CStr(transactionDetail.Rows(0).Item("TransactionName"))

            ' The bill reference text is built from the stored reference number and the print
            ' count, and only when the member text file setting is non-zero.
            If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.ExtractMemberTextFileSetting, 0) <> 0 Then
                billDetailReferenceNoText = GenerateReferenceNoForBillDetail(CInt(transactionDetail.Rows(0).Item("BillDetailReferenceNo")), CStr(transactionDetail.Rows(0).Item("NoPrintBillDetail")))
            Else
                billDetailReferenceNoText = ""
            End If

            ' Both flags default to 0. DocType 8 skips the other-receipt lookup, so for that type
            ' no later block changes behaviour because of other-receipt payments.
            isPrintOtherReceiptType = 0
            isPrintOtherReceiptAsNormal = 0
            If transactionDetail.Rows(0).Item("DocType") <> 8 Then
                ' otherReceiptType starts at 0 and is passed here and then to the check that
                ' decides whether the other receipt prints as a normal receipt.
                ' isPrintOtherReceiptType = 1 later suppresses the VAT table and the deleted-order
                ' list.
                isPrintOtherReceiptType = PrintReceiptMySQL.IsPrintOtherReceiptType(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, otherReceiptType)
                Call CheckIsPrintOtherReceiptAsNormalReceipt(clsVariable, otherReceiptType, isPrintOtherReceiptType, isPrintOtherReceiptAsNormal)
            End If

            ' Only the plain reprint branch sets a non-zero value: the number of print-history
            ' rows read with code 5.
            noOfRePrintBill = 0
            Select Case reprintReceiptType
                Case ReprintType.ReprintReceipt
                    ' The staff shown in the reprint header is whoever printed the last reprint.
                    ' The logged-in staff is used when there is no earlier reprint or that staff
                    ' record is missing.
                    lastRePrintBill = POSDBSQLFront.POSManageTransactionHistory.GetLastRePrintBill(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
                    If lastRePrintBill.Rows.Count = 0 Then
                        transReceiptStaffCode = FrontUtil.clsUtilData.POSStaffData.szStaffCode
                        transReceiptStaffName = FrontUtil.clsUtilData.POSStaffData.szStaffFirstName
                    Else
                        staffDetail = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, lastRePrintBill.Rows(0).Item("PrintStaffID"))
                        If staffDetail.Rows.Count = 0 Then
                            transReceiptStaffCode = FrontUtil.clsUtilData.POSStaffData.szStaffCode
                            transReceiptStaffName = FrontUtil.clsUtilData.POSStaffData.szStaffFirstName
                        Else
                            transReceiptStaffCode = staffDetail.Rows(0).Item("StaffCode")
                            transReceiptStaffName = staffDetail.Rows(0).Item("StaffFirstName")
                        End If
                    End If
                    ' The print history and the reason rows, both read with code 5, go into the
                    ' reprint header. The row count of the history is also returned to the caller.
                    rePrintBillDetail = PrintReceiptMySQL.GetHistoryOfPrintBillDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 5)
                    rePrintReasonDetail = PrintReceiptMySQL.GetReasonOrderDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 5)
                    Call InsertReceiptReprintHeaderIntoDataTable(clsVariable, transReceiptStaffCode, transReceiptStaffName, rePrintBillDetail, rePrintReasonDetail)
                    noOfRePrintBill = rePrintBillDetail.Rows.Count
                    If saleModeText <> "" Then
                        Call InsertReceiptSaleModeHeaderTextIntoDataTable(saleModeText)
                    End If
                    ' When the table name prints, the table zone may go at the top. Otherwise, for
                    ' non-deposit sales, the queue name goes there instead, and a transaction name
                    ' equal to the queue name is blanked so the same text does not print twice.
                    If isPrintTableName = True Then
                        If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintTableZoneAtTopOfHeader, 0) = 1 Then
                            Call InsertReceiptTableZoneAtTopOfHeaderIntoDataTable(PrintReceiptMySQL.GetTableZoneName(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(transactionDetail.Rows(0).Item("TableID"))))
                        End If
                    ElseIf transactionDetail.Rows(0).Item("SaleMode") <> SaleMode.Deposit Then
                        If IsDBNull(transactionDetail.Rows(0).Item("QueueName")) Then
                            transactionDetail.Rows(0).Item("QueueName") = ""
                        End If
                        If transactionDetail.Rows(0).Item("QueueName") <> "" Then
                            Call InsertReceiptCustomerQueueNoAtTopOfHeaderIntoDataTable(clsVariable, CStr(transactionDetail.Rows(0).Item("QueueName")))
                        End If
                        ' Both columns were turned from DBNull into "" above, so this comparison
                        ' always works on strings. Two empty values also clear the name, which was
                        ' already empty.
                        If transactionDetail.Rows(0).Item("TransactionName") = transactionDetail.Rows(0).Item("QueueName") Then
                            transactionNameString = ""
                        End If
                    End If

                ' voidReasonText is reset here because the same variable later holds payment
                ' labels.
                Case ReprintType.PrintVoidTransaction
                    voidReasonText = ""
                    If IsDBNull(transactionDetail.Rows(0).Item("VoidReason")) Then
                        transactionDetail.Rows(0).Item("VoidReason") = ""
                    End If
                    ' A stored void reason wins. Otherwise the reason rows read with code 22 are
                    ' joined by ", ".
                    If transactionDetail.Rows(0).Item("VoidReason") <> "" Then
                        voidReasonText = CStr(transactionDetail.Rows(0).Item("VoidReason"))
                    Else
                        reasonDetail = PrintReceiptMySQL.GetReasonOrderDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 22)
                        For i = 0 To reasonDetail.Rows.Count - 1
                            voidReasonText = voidReasonText & reasonDetail.Rows(i).Item("ReasonText") & ", "
                        Next
                        If voidReasonText <> "" Then
                            ' Mid drops the trailing ", ". For example, "A, B, " has length 6, so
                            ' the first 4 characters remain: "A, B".
                            voidReasonText = Mid(voidReasonText, 1, Len(voidReasonText) - 2)
                        End If
                    End If
                    ' Without a stored void time, the database server's current time is printed
                    ' instead.
                    If Not IsDBNull(transactionDetail.Rows(0).Item("VoidTime")) Then
                        voidDateTime = CDate(transactionDetail.Rows(0).Item("VoidTime"))
                    Else
                        voidDateTime = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)
                    End If
                    ' The void staff prints with blank code and name when the staff record is not
                    ' found. Unlike the reprint branch, there is no fallback to the logged-in
                    ' staff.
                    staffDetail = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transactionDetail.Rows(0).Item("VoidStaffID"))
                    If staffDetail.Rows.Count = 0 Then
                        transReceiptStaffCode = ""
                        transReceiptStaffName = ""
                    Else
                        transReceiptStaffCode = staffDetail.Rows(0).Item("StaffCode")
                        transReceiptStaffName = staffDetail.Rows(0).Item("StaffFirstName")
                    End If
                    Call InsertReceiptVoidHeaderIntoDataTable(clsVariable, transReceiptStaffCode, transReceiptStaffName, voidReasonText, voidDateTime, 36)

                Case ReprintType.CancelReceiptForNewFullTax
                    ' The cancel slip uses the server's current time, the logged-in staff and no
                    ' reason, with code 40 instead of the void's 36.
                    cancelDateTime = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)
                    transReceiptStaffCode = FrontUtil.clsUtilData.POSStaffData.szStaffCode
                    transReceiptStaffName = FrontUtil.clsUtilData.POSStaffData.szStaffFirstName
                    Call InsertReceiptVoidHeaderIntoDataTable(clsVariable, transReceiptStaffCode, transReceiptStaffName, "", cancelDateTime, 40)

                ' The transaction note serves as the reason text. Time and staff come from the
                ' create-from-void history record, read with code 29, when one exists; otherwise
                ' they come from the paid time and paid staff of the transaction.
                Case ReprintType.ChangePaymentFromVoidTransaction
                    If Not IsDBNull(transactionDetail.Rows(0).Item("TransactionNote")) Then
                        voidReasonText = CStr(transactionDetail.Rows(0).Item("TransactionNote"))
                    Else
                        voidReasonText = ""
                    End If
                    createFromVoidDetail = POSDBSQLFront.POSManageTransactionHistory.GetCreateTransactionFromVoidDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 29)
                    If createFromVoidDetail.Rows.Count > 0 Then
                        ' A null create time falls back to the server's current time.
                        If Not IsDBNull(createFromVoidDetail.Rows(0).Item("CreateDateTime")) Then
                            changePaymentDateTime = CDate(createFromVoidDetail.Rows(0).Item("CreateDateTime"))
                        Else
                            changePaymentDateTime = POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)
                        End If
                        staffDetail = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, createFromVoidDetail.Rows(0).Item("CreateFromStaffID"))
                        If staffDetail.Rows.Count = 0 Then
                            transReceiptStaffCode = ""
                            transReceiptStaffName = ""
                        Else
                            transReceiptStaffCode = staffDetail.Rows(0).Item("StaffCode")
                            transReceiptStaffName = staffDetail.Rows(0).Item("StaffFirstName")
                        End If
                    Else
                        ' This path is used only when no create-from-void record exists.
                        changePaymentDateTime = CDate(transactionDetail.Rows(0).Item("PaidTime"))
                        staffDetail = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transactionDetail.Rows(0).Item("PaidStaffID"))
                        If staffDetail.Rows.Count = 0 Then
                            transReceiptStaffCode = ""
                            transReceiptStaffName = ""
                        Else
                            transReceiptStaffCode = staffDetail.Rows(0).Item("StaffCode")
                            transReceiptStaffName = staffDetail.Rows(0).Item("StaffFirstName")
                        End If
                    End If
                    Call InsertReceiptChangePaymentHeaderIntoDataTable(clsVariable, transReceiptStaffCode, transReceiptStaffName, changePaymentDateTime, voidReasonText)

                ' These two types print the same sale mode, table zone and queue headers as a
                ' plain reprint, but without the reprint-history header. noOfRePrintBill therefore
                ' stays 0 for them.
                Case ReprintType.ReprintAllTransaction, ReprintType.ReCreateEJournalOnly
                    If saleModeText <> "" Then
                        Call InsertReceiptSaleModeHeaderTextIntoDataTable(saleModeText)
                    End If
                    If isPrintTableName = True Then
                        If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintTableZoneAtTopOfHeader, 0) = 1 Then
                            Call InsertReceiptTableZoneAtTopOfHeaderIntoDataTable(PrintReceiptMySQL.GetTableZoneName(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(transactionDetail.Rows(0).Item("TableID"))))
                        End If
                    ElseIf transactionDetail.Rows(0).Item("SaleMode") <> SaleMode.Deposit Then
                        If IsDBNull(transactionDetail.Rows(0).Item("QueueName")) Then
                            transactionDetail.Rows(0).Item("QueueName") = ""
                        End If
                        If transactionDetail.Rows(0).Item("QueueName") <> "" Then
                            Call InsertReceiptCustomerQueueNoAtTopOfHeaderIntoDataTable(clsVariable, CStr(transactionDetail.Rows(0).Item("QueueName")))
                        End If
                        If transactionDetail.Rows(0).Item("TransactionName") = transactionDetail.Rows(0).Item("QueueName") Then
                            transactionNameString = ""
                        End If
                    End If
            End Select

            ' The common header is added after the type-specific header rows. The same routine is
            ' called with False as the second argument in the closing footer of each branch.
            Call InsertReceiptHeaderFooterIntoDataTable(clsVariable, True, CInt(transactionDetail.Rows(0).Item("TableID")), _
                                                        CInt(transactionDetail.Rows(0).Item("SaleMode")), True, FrontUtil.clsUtilData.POSShopID, mainComputerProperty, False, isPrintOtherReceiptAsNormal, 0)

            ' For delivery reprints with the footer-address property on, the address goes right
            ' after the header. With the property off, it goes after the receipt number block
            ' instead, so it prints in exactly one of the two places.
            If reprintForSaleMode = SaleMode.Delivery AndAlso pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintDeliveryAddressAtFooter, 0) = 1 Then
                Call InsertDeliveryAddressDetailIntoDataTable(clsVariable, transID, transComID, False)
            End If

            ' The paid time is preferred. Without it, the sale date's year, month and day are
            ' combined with the current hour, minute and second.
            If Not IsDBNull(transactionDetail.Rows(0).Item("PaidTime")) Then
                reprintBillDateTime = CDate(transactionDetail.Rows(0).Item("PaidTime"))
            Else
                tmpDateTime = CDate(transactionDetail.Rows(0).Item("SaleDate"))
                reprintBillDateTime = New DateTime(tmpDateTime.Year, tmpDateTime.Month, tmpDateTime.Day, Now.Hour, Now.Minute, Now.Second)
            End If

            ' The shop property picks the date line. It can show the bill date with an open-to-pay
            ' time range, the sale date alone, or the bill date and time.
            Select Case FrontUtil.clsUtilData.POSShopProperty("PrintOpenTimeInReceipt")
                Case PrnOpenDateTimeType.PrintOpenTimeAndPayTime
                    ' A missing open time falls back to the bill time, so the range then shows the
                    ' same time on both sides of the dash.
                    If Not IsDBNull(transactionDetail.Rows(0).Item("OpenTime")) Then
                        tmpDateTime = CDate(transactionDetail.Rows(0).Item("OpenTime"))
                    Else
                        tmpDateTime = reprintBillDateTime
                    End If
                    reprintDateTime = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(reprintBillDateTime, FrontUtil.clsUtilData.StringFormat_PrintReceiptDate, FrontUtil.clsUtilData.CurrentCultureString) & " " & _
                                      pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(tmpDateTime, FrontUtil.clsUtilData.StringFormat_Time, FrontUtil.clsUtilData.CurrentCultureString) & " - " & _
                                      pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(reprintBillDateTime, FrontUtil.clsUtilData.StringFormat_Time, FrontUtil.clsUtilData.CurrentCultureString)
                Case PrnOpenDateTimeType.PrintSaleDate
                    reprintDateTime = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(CDate(transactionDetail.Rows(0).Item("SaleDate")), FrontUtil.clsUtilData.StringFormat_PrintReceiptDate, FrontUtil.clsUtilData.CurrentCultureString)
                Case Else 'PrintPayTimeAndSaleDate
                    reprintDateTime = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForDisplay(reprintBillDateTime, FrontUtil.clsUtilData.StringFormat_PrintReceiptDateTime, FrontUtil.clsUtilData.CurrentCultureString)
            End Select

            ' The paid staff replaces any staff chosen in the header branches. This is the staff
            ' printed with the receipt number.
            staffDetail = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transactionDetail.Rows(0).Item("PaidStaffID"))
            If staffDetail.Rows.Count = 0 Then
                transReceiptStaffCode = ""
                transReceiptStaffName = ""
            Else
                transReceiptStaffCode = staffDetail.Rows(0).Item("StaffCode")
                transReceiptStaffName = staffDetail.Rows(0).Item("StaffFirstName")
            End If

            ' Both counts are taken from the row. The printed count is forced to -1 when the
            ' receipt format hides the customer number, and that same -1 later reaches the
            ' average-per-customer payment insert.
            noOfCustomer = CShort(transactionDetail.Rows(0).Item("NoCustomer"))
            noOfCustomerWhenOpen = CInt(transactionDetail.Rows(0).Item("NoCustomerWhenOpen"))
            Select Case clsVariable.receiptFormat.PrintNoCustomer
                Case ReceiptFormat_Data.PrintCustomerNoType.NotPrintCustomerNo, ReceiptFormat_Data.PrintCustomerNoType.NotPrintCustomerNoAndQueue
                    noOfCustomer = -1
            End Select

            ' Null begin and end times become Date.MinValue, so the CDate conversions in the
            ' receipt number call and the buffet footer never see DBNull.
            If IsDBNull(transactionDetail.Rows(0).Item("BeginTime")) Then
                transactionDetail.Rows(0).Item("BeginTime") = Date.MinValue
            End If
            If IsDBNull(transactionDetail.Rows(0).Item("EndTime")) Then
                transactionDetail.Rows(0).Item("EndTime") = Date.MinValue
            End If

            ' Writing "" into the row keeps the later string assignments of ReferenceNo from
            ' failing on DBNull.
            If IsDBNull(transactionDetail.Rows(0).Item("ReferenceNo")) Then
                transactionDetail.Rows(0).Item("ReferenceNo") = ""
            End If

            'Flexible Receipt BillDetailReferenceNo
            Dim tmpTransReferenceNo As String
            ' With account type 4, the reference number is rebuilt by the second-database step and
            ' stored back into the row before the reference text below reads it.
            If FrontUtil.clsUtilData.POS2ReceiptAccountType = 4 Then
                tmpTransReferenceNo = transactionDetail.Rows(0).Item("ReferenceNo")
                Call CreateReceiptAndReferenceNoForPickTransactionToSecondDB(clsVariable, transID, transComID, transactionDetail, transactionReceiptNo, tmpTransReferenceNo)
                transactionDetail.Rows(0).Item("ReferenceNo") = tmpTransReferenceNo
            End If

            ' With the member text file export on, the reference number can print only in the
            ' bill reference slot, and only when the export setting asks for it. Without the
            ' export it prints as the plain reference text. At most one of the two strings is
            ' non-empty.
            If Not FrontUtil.clsUtilData.POSExportMemberTextFileWhenFinishPayment = 0 Then 'using extract member text file
                printBillReferenceNo = pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyTextValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.ExtractMemberTextFileSetting, "")
                If POSTypeClass.Data_ExportMemberTextFileIndoSetting.IsPrintBillReferenceInReceipt(printBillReferenceNo) = True Then
                    printBillReferenceNo = transactionDetail.Rows(0).Item("ReferenceNo")
                Else
                    printBillReferenceNo = ""
                End If
                referenceNoText = ""
            Else
                printBillReferenceNo = ""
                referenceNoText = transactionDetail.Rows(0).Item("ReferenceNo")
            End If

            ' The order number is filled only for the Lanrivel export. A void reads it with a
            ' different code than other prints.
            Select Case FrontUtil.clsUtilData.POSExportToOtherSystem.ExportForSystemType
                Case POSTypeClass.ExportDataToOtherSystemType.Lanrivel
                    Select Case reprintReceiptType
                        Case ReprintType.PrintVoidTransaction
                            ' Void prints pass code 5 and every other reprint type passes code 2.
                            ' Neither code is interpreted here.
                            orderNo = PrintReceiptMySQL.GetAOTRCCode(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 5)
                        Case Else
                            orderNo = PrintReceiptMySQL.GetAOTRCCode(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 2)
                    End Select

                Case Else
                    orderNo = ""
            End Select

            ' The receipt number and customer block uses the reference strings prepared above, the
            ' paid staff and the counts. It passes fixed values -1, "", "" and two new empty
            ' tables, and uses reprintForSaleMode as its sale mode.
            Call InsertReceiptNoAndCustomerDetailIntoDataTable(clsVariable, _
                                           mainComputerProperty, reprintDateTime, True, transactionReceiptNo, billDetailReferenceNoText, printBillReferenceNo, _
                                           referenceNoText, orderNo, transReceiptStaffCode, _
                                           transReceiptStaffName, CInt(transactionDetail.Rows(0).Item("OpenStaffID")), transactionNameString, CInt(transactionDetail.Rows(0).Item("MemberDiscountID")), _
                                           CInt(transactionDetail.Rows(0).Item("StaffDiscountID")), FrontUtil.clsUtilData.POSCurrentInterface, isPrintTableName, tableNameString, noOfCustomer, noOfCustomerWhenOpen, _
                                           -1, "", "", reprintForSaleMode, New DataTable, New DataTable, CDate(transactionDetail.Rows(0).Item("BeginTime")), CDate(transactionDetail.Rows(0).Item("EndTime")), False)

            ' Deposit reprints add the pickup time and delivery detail, read in the POS language
            ' rather than langIDForProductName. Delivery reprints add the address here only when
            ' it was not placed after the header.
            Select Case reprintForSaleMode
                Case SaleMode.Deposit
                    deliveryDetail = PrintReceiptMySQL.GetTransactionDeliveryDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, POSLanguageFunction.POSLangID, False)
                    Call InsertDepositDetailIntoDataTable(clsVariable, transactionNameString, PrintReceiptMySQL.GetDepositPickupDateTime(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False), deliveryDetail)
                Case SaleMode.Delivery 'Delivery
                    If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintDeliveryAddressAtFooter, 0) <> 1 Then
                        Call InsertDeliveryAddressDetailIntoDataTable(clsVariable, transID, transComID, False)
                    End If
            End Select

            'Print CAC Refund Detail Into Data Table
            Try
                ' Any error here is ignored so the counter service detail can never stop the
                ' receipt, whether the column is missing or the insert fails.
                If transactionDetail.Rows(0).Item("TransactionAdditionalType") = TransactionAdditionalTypeEnum.CAC_CounterService Then
                    Call CAC_InsertCounterServiceInvoiceDetailIntoDataTable(clsVariable, transID, transComID)
                End If
            Catch ex As Exception

            End Try

            'Insert Print Category At First In Receipt
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(PrintReceiptData.PreCategory, PrintReceiptData_MultiLanguage.PrimaryPart, "", "", ""))

            'do product , discount , memberPayment , staffPayment , roundingAmount detail
            retryQuery = False
            ' These tables start empty before the loop. A table not filled in an attempt, such as
            ' promotionDetail when discount detail is off, reaches the product insert as an empty
            ' table.
            retryTime = 0
            promotionSummaryDetail = New DataTable
            promotionDetail = New DataTable
            productGroupSummaryDetail = New DataTable
            payByVoucherDetail = New DataTable
            otherIncomeDetail = New DataTable

            While retryQuery = False
                Try
                    ' Product, payment and discount lines are read with the shop's ordering and
                    ' flexible-detail settings and the computer's discount-detail flag. The
                    ' lock-table flag is passed too, and the Catch unlocks all tables when that
                    ' feature is on.
                    productDetail = PrintReceiptMySQL.ProductPaymentAndDiscountDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "", FrontUtil.clsUtilData.POSComputerID, CInt(FrontUtil.clsUtilData.POSShopProperty("OrderingPrintBillDetailBy")), CInt(FrontUtil.clsUtilData.POSShopProperty("PrintFlexibleProductDetailInBill")), False, False, FrontUtil.clsUtilData.POSUseLockTableFunction, _
                                                                                      langIDForProductName, FrontUtil.clsUtilData.POSDisplayPriceAtProductSetParent, CInt(FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill")), _
                                                                                      CInt(transactionDetail.Rows(0).Item("SaleMode")), clsVariable.receiptFormat.ReceiptFormType)
                    ' Per-order promotion lines are read only when this computer prints discount
                    ' detail. The Philippines discount format always gets an empty table.
                    If FrontUtil.clsUtilData.POSComputerProperty("PrintDiscountDetailInBill") = 1 Then
                        Select Case clsVariable.receiptFormat.ReceiptFormType
                            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                                promotionDetail = New DataTable
                            Case Else
                                If isExportSaleCalType = False Then
                                    promotionDetail = PrintReceiptMySQL.GetPromotionForEachOrderForPrint(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
                                Else
                                    promotionDetail = PrintReceiptMySQL.GetPromotionForEachOrderForPrintFromExportSale(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
                                End If
                        End Select
                    End If

                    ' Deposit sales read their promotion summary from the deposit tables. The
                    ' Philippines format always uses the export-sale summary, and other formats
                    ' use the normal or export-sale summary according to isExportSaleCalType.
                    If transactionDetail.Rows(0).Item("SaleMode") = SaleMode.Deposit Then
                        promotionSummaryDetail = POSDBSQLFront.POSManagePriceAndDiscountSQL.GetPromotionNameInDepositOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "")
                    Else
                        Select Case clsVariable.receiptFormat.ReceiptFormType
                            Case ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount
                                promotionSummaryDetail = PrintReceiptMySQL.GetPromotionNameInExportSaleOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "", False, clsVariable.receiptFormat.ReceiptFormType)

                            Case Else
                                If isExportSaleCalType = False Then
                                    promotionSummaryDetail = POSDBSQLFront.POSManagePriceAndDiscountSQL.GetPromotionNameInOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "", False)
                                Else
                                    promotionSummaryDetail = PrintReceiptMySQL.GetPromotionNameInExportSaleOrderPromotionDetailForDisplaySummary(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "", False, clsVariable.receiptFormat.ReceiptFormType)
                                End If
                        End Select
                    End If

                    ' The string is rebuilt at the start of each attempt, so a retry does not add
                    ' the same IDs twice. It is filled before the summary may be cleared, so the
                    ' signature check still sees the promotions even when their summary does not
                    ' print.
                    extPriceGroupID = ""
                    For i = 0 To promotionSummaryDetail.Rows.Count - 1
                        extPriceGroupID = extPriceGroupID & promotionSummaryDetail.Rows(i).Item("PriceGroupID") & ", "
                    Next
                    ' The shop can hide the promotion summary. Only the printed table is emptied;
                    ' the price group list above is kept.
                    If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryEachPromotionDetailInBill") = PrintPromotionName.DoNotPrintSummaryOfPromotion Then
                        promotionSummaryDetail = New DataTable
                    End If

                    If FrontUtil.clsUtilData.POSShopProperty("PrintSummaryProductGroupInBill") <> PrintProductGroup.NoPrintProductGroup Then
                        Dim isOnlyParentProduct As Integer
                        ' For MOD_WelveVel the product group summary counts parent products only.
                        If FrontUtil.clsUtilData.POSMainSystemCompany = MainSystemForCompany.MOD_WelveVel Then
                            isOnlyParentProduct = 1
                        Else
                            isOnlyParentProduct = 0
                        End If
                        ' The product group summary is read only when the shop prints it.
                        ' Otherwise the empty table from before the loop is passed on.
                        productGroupSummaryDetail = PrintReceiptMySQL.ProductGroupSummaryDetailForPrintBill(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "", _
                                FrontUtil.clsUtilData.POSComputerID, False, False, CInt(transactionDetail.Rows(0).Item("SaleMode")), _
                                isOnlyParentProduct)
                    End If

                    ' The order book count is read only when both the program property and the
                    ' computer's RecordInOrderBook setting are on. Otherwise it is -1.
                    If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintRecordInOrderBookAtFooter, 0) = 1 And FrontUtil.clsUtilData.POSComputerProperty("RecordInOrderBook") <> 0 Then
                        noOf_BookRecord = PrintReceiptMySQL.GetNoOfBookRecordForPrintReceipt(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, "", False)
                    Else
                        noOf_BookRecord = -1
                    End If

                    'Get PayByVoucher Detail
                    payByVoucherDetail = PrintReceiptMySQL.GetPayByVoucherDetail(clsVariable.POSDBUtil, clsVariable.POSConn, FrontUtil.clsUtilData.dtPayByVoucherField, transID, transComID, False)

                    'Get Other Income
                    If transactionDetail.Rows(0).Item("SaleMode") = SaleMode.Deposit Then
                        ' Deposit sales list other income from the deposit tables, and all other
                        ' sales from the normal tables.
                        otherIncomeDetail = POSDBSQLFront.POSManageTransaction.ListDepositOtherIncomeDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
                    Else
                        otherIncomeDetail = POSDBSQLFront.POSManageTransaction.ListOtherIncomeDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False)
                    End If

                    'Get min buffet time
                    If FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 Then
                        ' The cash and split pay type IDs are passed as a comma list in
                        ' extPaySelectID. The payment loop later reuses that variable for card
                        ' type names.
                        extPaySelectID = PayType.PayByCash & ", " & PayType.PayBySplit
                        minBuffetTime = POSDBSQLFront.POSManageTransaction.GetMinBuffetTimeInEachBuffetProduct(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, extPaySelectID, CInt(FrontUtil.clsUtilData.POSShopProperty("BuffetTime")), False)
                    Else
                        minBuffetTime = 0
                    End If

                    ' Reaching here means every read in the block succeeded, so the loop ends.
                    retryQuery = True
                Catch ex As Exception
                    ' Table locks are released before logging, so a failed attempt does not leave
                    ' tables locked when the loop retries or exits.
                    If FrontUtil.clsUtilData.POSUseLockTableFunction Then
                        Call POSDBSQLFront.POSUtilSQL.UnLockAllTable(clsVariable.POSDBUtil, clsVariable.POSConn)
                    End If
                    retryTime += 1
                    errorText = "Error At Get ProductAndDiscountDetail For ReprintReceipt TransactionID = " & transID & _
                                   ", ComputerID = " & transComID & ", From ComputerID = " & FrontUtil.clsUtilData.POSComputerID & " #Retry " & retryTime & vbLf & ex.ToString
                    Call POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, errorText)
                    ' After the third failure the routine returns without product, payment or
                    ' footer rows.
                    If retryTime > 2 Then
                        MsgBox(ex.Message)
                        Exit Sub
                    End If
                End Try
            End While

            'Rounding
            Try
                ' Any conversion error, such as a missing column or a null value, gives 0 for the
                ' no-rounding flag.
                isNoRoundFromShop = CInt(transactionDetail.Rows(0).Item("IsNoRoundingPriceForPayment"))
            Catch ex As Exception
                isNoRoundFromShop = 0
            End Try

            ' The exempt VAT is read only when the column exists, and is 0 otherwise.
            If transactionDetail.Columns.Contains("TransactionExemptVAT") Then
                transTotalExemptVAT = CDec(transactionDetail.Rows(0).Item("TransactionExemptVAT"))
            Else
                transTotalExemptVAT = 0
            End If

            ' The amounts come from the transaction row, which holds the deposit figures for
            ' deposit sales. The other-receipt flag, book record count, buffet values and the
            ' computer's shorten-bill setting go into the same call.
            Call InsertReceiptProductAndDiscountDetailIntoDataTable(clsVariable, transID, transComID, productDetail, promotionDetail, productGroupSummaryDetail, promotionSummaryDetail, payByVoucherDetail, CDec(transactionDetail.Rows(0).Item("OtherPercentDiscount")), _
                                                       CDec(transactionDetail.Rows(0).Item("OtherAmountDiscount")), CDec(transactionDetail.Rows(0).Item("TransactionExcludeVAT")), CDec(transactionDetail.Rows(0).Item("ServiceCharge")), _
                                                       CDec(transactionDetail.Rows(0).Item("ServiceChargeVAT")), CDec(transactionDetail.Rows(0).Item("ServiceChargePercent")), _
                                                       transTotalExemptVAT, otherIncomeDetail, CDec(transactionDetail.Rows(0).Item("VATPercent")), noOfBuffetNoAmountProduct, _
                                                       True, noOf_BookRecord, productDisplayOption, isPrintOtherReceiptType, _
                                                       totalSalePrice, minBuffetTime, _
                                                       CInt(FrontUtil.clsUtilData.POSComputerProperty("ShortenBillWhenCheckbill")), isNoRoundFromShop)

            'Exchange Currency Receipt
            If FrontUtil.clsUtilData.POSExchangeCurrncyFeature And FrontUtil.clsUtilData.POSExchangeConfig.PrintTotalPriceInReceipt Then
                Dim dtShopMultiCurrency As DataTable
                Dim fromCurrencyIDList As String = ""
                For i = 0 To paymentDetail.Rows.Count - 1
                    If paymentDetail.Rows(i).Item("PayTypeID") = PayType.PayByCash Then
                        If paymentDetail.Rows(i).Item("FromCurrencyID") <> currencyID.ThisCountry Then
                            fromCurrencyIDList &= paymentDetail.Rows(i).Item("FromCurrencyID") & ", "
                        End If
                    End If
                Next
                ' No foreign cash means no rate query and no per-currency totals. Otherwise the
                ' trailing ", " is cut and the shop's rates for the current POS date are read.
                If fromCurrencyIDList <> "" Then
                    dtShopMultiCurrency = POSDBSQLFront.POSUtilSQL.GetExchangeCurrencyDetail(clsVariable.POSDBUtil, clsVariable.POSConn, FrontUtil.clsUtilData.POSShopID, pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(FrontUtil.clsUtilData.POSCurrentDate), Mid(fromCurrencyIDList, 1, Len(fromCurrencyIDList) - 2))
                    Call InsertTotalPriceForEachCurrencyExchangeRateIntoDataTable(clsVariable, totalSalePrice, dtShopMultiCurrency)
                End If
            End If

            'Print CAC Refund Order Detail Into Data Table
            Try
                ' Errors here are ignored just as in the earlier counter service block.
                If transactionDetail.Rows(0).Item("TransactionAdditionalType") = TransactionAdditionalTypeEnum.CAC_CounterService Then
                    Call CAC_InsertCounterServiceInvoiceOrderDetailIntoDataTable(clsVariable, transID, transComID)
                End If
            Catch ex As Exception

            End Try

            ' The flag is set when any voucher row is a redeem-point discount, and only when
            ' discounts from redeemed points are enabled. It selects the member redeem-point
            ' footer.
            Dim isRedeemPointDiscount As Boolean = False
            If FrontUtil.clsUtilData.POSDiscountFromRedeemPoint = True Then
                For i = 0 To payByVoucherDetail.Rows.Count - 1
                    If payByVoucherDetail.Rows(i).Item("IsReuse") = PayTypeIsReuse.RedeemPointDiscount Then
                        isRedeemPointDiscount = True
                        Exit For
                    End If
                Next
            End If

            ' Each payment row with a convertible OtherReceiptPrinterID overwrites this value, so
            ' the last such row in print order decides the returned printer.
            otherReceiptPrinterID = 0
            'Get Payment
            balanceAmount = 0
            paymentAdditionalDetail = New DataTable
            Dim isMemberOrStaffEDCRedeemPoint As Boolean = False
            Dim isPTTEDCRedeemPoint As Boolean = False
            Dim indexCash As Integer = -1
            ' An upper bound of -1 makes an empty array. It grows by one for each new pay type
            ' function found in the payments.
            Dim payFuncIDList(-1) As Integer
            ' Payment lines are collected here in print order and handed to the payment insert
            ' after the loop.
            Dim paymentDataList As New List(Of PrintPaymentDetail_Data)

            ' With the loyalty feature on, payments are walked twice. The first pass takes the
            ' non-TELROMEX payments and the second takes the TELROMEX ones, so loyalty payments
            ' always print after the others. Without the feature there is a single pass that takes
            ' every row.
            If FrontUtil.clsUtilData.POSPTTProperty.HasLoyaltyFeature = False Then
                loopCount = 1
            Else
                loopCount = 2
            End If

            For tmp_counter As Short = 0 To loopCount - 1
                ' The For upper bound is computed once at the start. The amount-adjust step below
                ' removes rows, so this check leaves the loop when jj reaches the reduced row
                ' count.
                For jj As Short = 0 To paymentDetail.Rows.Count - 1
                    If jj = paymentDetail.Rows.Count Then
                        Exit For
                    End If

                    ' On the first pass without loyalty every row qualifies. With loyalty, the
                    ' first pass keeps the non-TELROMEX rows and the second pass keeps the rest.
                    If tmp_counter = 0 Then
                        If FrontUtil.clsUtilData.POSPTTProperty.HasLoyaltyFeature = False Then
                            isPaymentInThisPass = True
                        Else
                            isPaymentInThisPass = Not IsTELROMEXPaymentType(paymentDetail.Rows(jj))
                        End If
                    Else
                        isPaymentInThisPass = IsTELROMEXPaymentType(paymentDetail.Rows(jj))
                    End If

                    If isPaymentInThisPass = True Then
                        ' printPayTypeID starts as the row's PayTypeID. It may be replaced below by an
                        ' EDC code (1300, 1301, 1136, 1137, 1138) or by the smart card type. The
                        ' cash test further down and the printed payment type both use this final
                        ' value, not PayTypeID.
                        printPayTypeID = CInt(paymentDetail.Rows(jj).Item("PayTypeID"))
                        ' The list gets the row's own PayTypeID before any EDC or smart-card
                        ' replacement. Two rows of types 1 and 5 give "1, 5, ".
                        payTypeIDList = payTypeIDList & printPayTypeID & ", "
                        ' Null names become "" in the row, so the label choice and the payment
                        ' insert get strings.
                        If IsDBNull(paymentDetail.Rows(jj).Item("DisplayName")) Then
                            paymentDetail.Rows(jj).Item("DisplayName") = ""
                        End If

                        If IsDBNull(paymentDetail.Rows(jj).Item("PaidByName")) Then
                            paymentDetail.Rows(jj).Item("PaidByName") = ""
                        End If
                        ' Pay types above 9 are labelled with DisplayName and the others with
                        ' PaidByName. The variable voidReasonText is reused here as the payment
                        ' label.
                        If paymentDetail.Rows(jj).Item("PayTypeID") > 9 Then
                            voidReasonText = paymentDetail.Rows(jj).Item("DisplayName")
                        Else
                            voidReasonText = paymentDetail.Rows(jj).Item("PaidByName")
                        End If

                        ' Pay types 1101 and 1102 turn on the EDC redeem-point block that follows
                        ' the loyalty footer.
                        Select Case paymentDetail.Rows(jj).Item("PayTypeID")
                            Case 1101, 1102
                                isPTTEDCRedeemPoint = True
                        End Select

                        Select Case paymentDetail.Rows(jj).Item("PayTypeID")
                            Case PayType.PayByCreditCard
                                ' Credit card numbers are formatted by the receipt format's card
                                ' number setting. Credit vouchers show ChequeNumber instead.
                                payCreditCardNoForPrintBill = ReturnCreditCardNoForPrintReceipt(paymentDetail.Rows(jj).Item("CreditcardNo"), clsVariable.receiptFormat.PrintCreditCardNoFormat)
                            Case PayType.CreditVoucher
                                payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("ChequeNumber")
                            Case Else
                                ' With neither hotel system on, no payment is charged to a room.
                                ' When both flags are true, the first hotel system's check
                                ' decides.
                                If FrontUtil.clsUtilData.POSHasPMSHotelSystem = False And FrontUtil.clsUtilData.POSHasComanchePMSHotelSystem = False Then
                                    isChargeToRoom = False
                                ElseIf FrontUtil.clsUtilData.POSHasPMSHotelSystem = True Then
                                    isChargeToRoom = FrontUtil.clsUtilData.PMS_IsPaymentChargeToRoom(CInt(paymentDetail.Rows(jj).Item("PayTypeID")))
                                Else
                                    isChargeToRoom = FrontUtil.clsUtilData.CMCPMS_IsPaymentChargeToRoom(CInt(paymentDetail.Rows(jj).Item("PayTypeID")))
                                End If

                                If isChargeToRoom = False Then
                                    ' For non-room payments, the card text depends on where the
                                    ' EDC data came from. Several wallet and card types replace
                                    ' printPayTypeID and take their label from PaidByName.
                                    Select Case paymentDetail.Rows(jj).Item("IsFromEDC")
                                        Case EDCStatus.EDCStatus_Initail
                                            payCreditCardNoForPrintBill = ""
                                        Case EDCStatus.EDCStatus_Response
                                            ' An EDC response prints as card number and holder
                                            ' joined by " : ".
                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("CreditCardNo") & " : " & paymentDetail.Rows(jj).Item("CardHolderName")
                                        Case EDCStatus.EDCStatus_GrabWallet, EDCStatus.EDCStatus_Travel_PayleasyPayment, EDCStatus.EDCStatus_TCP_CSC, EDCStatus.EDCStatus_TCP_Family_Card
                                            ' For these four statuses, printPayTypeID becomes 1300
                                            ' and the label switches to PaidByName even for pay
                                            ' types above 9.
                                            printPayTypeID = 1300
                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("CreditcardNo")
                                            voidReasonText = paymentDetail.Rows(jj).Item("PaidByName")
                                        Case EDCStatus.EDCStatus_TCP_SmartBuySmartGamauMember 'SmartBuy_SmartGammaMember : 14
                                            printPayTypeID = 1301
                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("CreditcardNo")
                                            voidReasonText = paymentDetail.Rows(jj).Item("PaidByName")
                                        Case EDCStatus.EDCStatus_UOBEasyCard 'UOBLog : 15
                                            printPayTypeID = 1136
                                            ' A null holder name is replaced before the join, so
                                            ' the text becomes the card number followed by "|" and
                                            ' nothing after it.
                                            If IsDBNull(paymentDetail.Rows(jj).Item("CardHolderName")) Then
                                                paymentDetail.Rows(jj).Item("CardHolderName") = ""
                                            End If

                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("CreditcardNo") & "|" & paymentDetail.Rows(jj).Item("CardHolderName")
                                        Case EDCStatus.EDCStatus_UOBHomeCard 'UOBLog : 16
                                            printPayTypeID = 1137
                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("CreditcardNo") & "|" & paymentDetail.Rows(jj).Item("PaidByName")
                                        Case EDCStatus.EDCStatus_KrungsriCard ' 17
                                            printPayTypeID = 1138
                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("CreditcardNo") & "|" & paymentDetail.Rows(jj).Item("PaidByName")
                                        Case Else
                                            ' Non-room payments with any other EDC status show
                                            ' PaidByName as the card text.
                                            payCreditCardNoForPrintBill = paymentDetail.Rows(jj).Item("PaidByName")
                                    End Select
                                Else
                                    ' Room charges print the room and guest name built from
                                    ' CreditCardNo and PaidByName.
                                    payCreditCardNoForPrintBill = PMS_PrintRoomAndGuestName(clsVariable, paymentDetail.Rows(jj).Item("CreditCardNo"), paymentDetail.Rows(jj).Item("PaidByName"))
                                End If
                        End Select
                        ' Rows tied to a pay type function print no card text here. Their detail
                        ' comes from the payment function block after the VAT table.
                        If paymentDetail.Rows(jj).Item("PayTypeFunction") <> PayTypeFunction.None Then
                            payCreditCardNoForPrintBill = ""
                        End If

                        ' For the rest of this row, extPaySelectID holds the card type name, or ""
                        ' when it is null.
                        If Not IsDBNull(paymentDetail.Rows(jj).Item("CreditCardTypeName")) Then
                            extPaySelectID = paymentDetail.Rows(jj).Item("CreditCardTypeName")
                        Else
                            extPaySelectID = ""
                        End If

                        ' If any of the four currency fields is missing or cannot be converted,
                        ' all four are set to 0 together, so a partial set is never printed.
                        Try
                            additionalCurrencyID = CInt(paymentDetail.Rows(jj).Item("FromCurrencyID"))
                            paymentOriginalAmount = CDec(paymentDetail.Rows(jj).Item("FromCurrencyPrice"))
                            paymentExchangeRate = CDec(paymentDetail.Rows(jj).Item("ExchangeRate"))
                            paymentMainCurrencyRatio = CDec(paymentDetail.Rows(jj).Item("MainCurrencyRatio"))
                        Catch ex As Exception
                            additionalCurrencyID = 0
                            paymentOriginalAmount = 0
                            paymentExchangeRate = 0
                            paymentMainCurrencyRatio = 0
                        End Try

                        ' And binds tighter than AndAlso, so the display-name lookup runs only
                        ' when the row is not a smart-card pay type and its SmartCardType is
                        ' non-zero. When the lookup applies, the label and printPayTypeID come from the
                        ' smart card type and the card-type text is cleared.
                        ' paymentAdditionalDetail is read after the call.
                        If paymentDetail.Rows(jj).Item("PayTypeID") <> PayType.PayBySmartCard And paymentDetail.Rows(jj).Item("SmartCardType") <> 0 AndAlso _
                            PrintReceiptMySQL.IsDisplayNameFromOriginalPayment(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(paymentDetail.Rows(jj).Item("SmartCardType"))) = True Then 'prevent the duplicate name when default paymentName = ''
                            voidReasonText = PrintReceiptMySQL.GetPaymentDisplayName(clsVariable.POSDBUtil, clsVariable.POSConn, CInt(paymentDetail.Rows(jj).Item("SmartCardType")), paymentAdditionalDetail)
                            printPayTypeID = CInt(paymentDetail.Rows(jj).Item("SmartCardType"))
                            extPaySelectID = ""
                            ' The display-cash-change setting of the smart card type is copied
                            ' into the row, so the cash-change test just below follows that type
                            ' rather than the original row.
                            If paymentAdditionalDetail.Rows.Count <> 0 Then
                                If paymentDetail.Columns.Contains("IsDisplayCashChange") Then
                                    paymentDetail.Rows(jj).Item("IsDisplayCashChange") = paymentAdditionalDetail.Rows(0).Item("IsDisplayCashChange")
                                End If
                            End If
                        End If
                        ' Only rows whose final printPayTypeID is cash add their numeric ChequeNumber to
                        ' balanceAmount. indexCash ends up holding the index of the last
                        ' cash row, or -1 if there is none. For other rows, a numeric ChequeNumber
                        ' is summed into totalChequeAmount only when IsDisplayCashChange is 1.
                        If printPayTypeID = PayType.PayByCash Then 'Cash
                            If IsNumeric(paymentDetail.Rows(jj).Item("ChequeNumber")) Then
                                balanceAmount = balanceAmount + CDec(paymentDetail.Rows(jj).Item("ChequeNumber"))
                            End If
                            indexCash = jj
                        ElseIf paymentDetail.Columns.Contains("IsDisplayCashChange") AndAlso (IsNumeric(paymentDetail.Rows(jj).Item("ChequeNumber")) And paymentDetail.Rows(jj).Item("IsDisplayCashChange") = 1) Then
                            'Display Real Cash Change
                            totalChequeAmount = totalChequeAmount + CDec(paymentDetail.Rows(jj).Item("ChequeNumber"))
                        End If

                        'Print Payment Function
                        If paymentDetail.Rows(jj).Item("PayTypeFunction") <> PayTypeFunction.None Then
                            isPaymentFuncExist = False
                            For jjj As Short = 0 To payFuncIDList.Length - 1
                                If payFuncIDList(jjj) = paymentDetail.Rows(jj).Item("PayTypeFunction") Then
                                    isPaymentFuncExist = True
                                    Exit For
                                End If
                            Next jjj
                            If isPaymentFuncExist = False Then
                                ' ReDim Preserve grows the array by one and keeps the existing
                                ' entries, so the new function goes into the last slot.
                                ReDim Preserve payFuncIDList(payFuncIDList.Length)
                                payFuncIDList(payFuncIDList.Length - 1) = CInt(paymentDetail.Rows(jj).Item("PayTypeFunction"))
                            End If
                        End If

                        'Adjust Amount To PayType
                        Try
                            ' A row with a target pay type absorbs the first other row whose
                            ' SmartCardID equals this row's PayDetailID and whose PayTypeID equals
                            ' the target. For example, 100 plus a matching 15 prints as 115, and
                            ' the matched row is removed. Any error leaves the amounts as they
                            ' are.
                            If paymentDetail.Rows(jj).Item("AdjustAmountToPayType") <> 0 Then
                                For jjj As Short = 0 To paymentDetail.Rows.Count - 1
                                    If paymentDetail.Rows(jj).Item("PayDetailID") = paymentDetail.Rows(jjj).Item("SmartCardID") And _
                                        paymentDetail.Rows(jj).Item("AdjustAmountToPayType") = paymentDetail.Rows(jjj).Item("PayTypeID") Then
                                        paymentDetail.Rows(jj).Item("Amount") += paymentDetail.Rows(jjj).Item("Amount")
                                        paymentDetail.Rows.RemoveAt(jjj)
                                        Exit For
                                    End If
                                Next
                            End If
                        Catch ex As Exception

                        End Try

                        'Print Payment
                        Call PrintPaymentDetail_Data.InsertPrintPaymentDataIntoList( _
                             paymentDataList, printPayTypeID, paymentDetail.Rows(jj).Item("DisplayName"), _
                             paymentDetail.Rows(jj).Item("Amount"), voidReasonText, payCreditCardNoForPrintBill, extPaySelectID, _
                             paymentDetail.Rows(jj).Item("SmartCardID"), paymentDetail.Rows(jj).Item("PaymentVAT"), _
                             additionalCurrencyID, paymentOriginalAmount, _
                             paymentExchangeRate, paymentMainCurrencyRatio)

                        ' Point-card payments turn on the member or staff EDC redeem-point footer.
                        If paymentDetail.Rows(jj).Item("PayTypeID") = PayType.PayByPointcard Then
                            isMemberOrStaffEDCRedeemPoint = True
                        End If

                        Try
                            ' A missing or null printer ID is ignored, and the value from an
                            ' earlier row is kept.
                            otherReceiptPrinterID = CInt(paymentDetail.Rows(jj).Item("OtherReceiptPrinterID"))
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Next

            'Insert Transaction Payment
            Select Case transactionDetail.Rows(0).Item("SaleMode")
                ' Deposit sales print their payments against the deposit totals. Other sales also
                ' print the average per customer, using the customer count (which may be -1) and
                ' the VAT percent.
                Case SaleMode.Deposit
                    Call InsertReceiptPaymentDetailForDepositTransactionIntoDataTable(clsVariable, depositTransactionDetail, paymentDataList, indexCash, _
                                                                                        balanceAmount, totalChequeAmount, FrontUtil.clsUtilData.POSPrintReceiptFromOPOS)
                Case Else
                    Call InsertReceiptPaymentDetailAndAveragePerCustomerIntoDataTable(clsVariable, CInt(transactionDetail.Rows(0).Item("ShopID")), _
                                                                                     CDate(transactionDetail.Rows(0).Item("SaleDate")), paymentDataList, indexCash, _
                                                                                     balanceAmount, totalChequeAmount, _
                                                                        noOfCustomer, CDec(transactionDetail.Rows(0).Item("VATPercent")), FrontUtil.clsUtilData.POSPrintReceiptFromOPOS, isPrintOtherReceiptType)
            End Select

            ' The VAT table is skipped when the other-receipt flag is 1. The Philippines discount
            ' format always prints it.
            If isPrintOtherReceiptType <> 1 Then
                Dim printVATPayTypeORVATIncludeOtherReceipt As Boolean = False
                If clsVariable.receiptFormat.ReceiptFormType = ReceiptFormat_Data.ReceiptPrintFormType.Philippines_SCDDiscount Then
                    printVATPayTypeORVATIncludeOtherReceipt = True
                Else
                    ' For other formats, one row that is not an other receipt, or that is a VAT
                    ' other receipt, is enough. An empty payment table prints no VAT table.
                    For i = 0 To paymentDetail.Rows.Count - 1
                        If paymentDetail.Rows(i).Item("IsOtherReceipt") = 0 Then
                            printVATPayTypeORVATIncludeOtherReceipt = True
                        ElseIf paymentDetail.Rows(i).Item("IsVAT") = 1 And paymentDetail.Rows(i).Item("IsOtherReceipt") <> 0 Then
                            printVATPayTypeORVATIncludeOtherReceipt = True
                        End If
                    Next
                End If
                If printVATPayTypeORVATIncludeOtherReceipt = True Then
                    Call InsertReceiptVATableIntoDataTable(clsVariable, transID, transComID, False, CDec(transactionDetail.Rows(0).Item("TransactionVAT")), CDec(transactionDetail.Rows(0).Item("TransactionVATable")), CDec(transactionDetail.Rows(0).Item("VATPercent")), True)
                End If
            End If

            'Print Payment Function
            If payFuncIDList.Length > 0 Then
                ' Each distinct pay type function writes its own rows straight into the shared
                ' list. Void prints use the void version of the function print.
                Dim payFunction As New POSPaymentFunction.POSPaymentFunction
                For i = 0 To payFuncIDList.Length - 1
                    Select Case reprintReceiptType
                        Case ReprintType.PrintVoidTransaction
                            payFunction.PrintReceiptPayTypeFunctionForVoid(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, FrontUtil.clsUtilData.POSComputerID, FrontUtil.clsUtilData.POSShopID, arrayPOSReceiptData, payFuncIDList(i))
                        Case Else
                            payFunction.PrintReceiptPayTypeFunction(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, FrontUtil.clsUtilData.POSComputerID, FrontUtil.clsUtilData.POSShopID, arrayPOSReceiptData, payFuncIDList(i), False)
                    End Select
                Next
            End If

            'Member Package Left
            If FrontUtil.clsUtilData.POSPrintCustomerPackageInBill And transactionDetail.Rows(0).Item("MemberDiscountID") > 0 Then
                Call InsertReceiptPackageLeftIntoDataTable(clsVariable, CInt(transactionDetail.Rows(0).Item("MemberDiscountID")), FrontUtil.clsUtilData.POSShopID, Now.Date)
            End If

            'Loyalty  Program
            If FrontUtil.clsUtilData.POSPTTProperty.HasLoyaltyFeature = True Then
                ' The loyalty detail is printed for the sale date whenever the loyalty feature is
                ' on, whatever the payments were.
                Call TELROMEX_InsertLoyaltyDetailIntoDataTable(clsVariable, transID, transComID, CDate(transactionDetail.Rows(0).Item("SaleDate")), False)
            End If

            'EDC RedeemPoint
            If isPTTEDCRedeemPoint = True Then
                ' The flag was set in the payment loop by pay types 1101 or 1102.
                Call TELROMEX_InsertEDCRedeemPointIntoDataTable(clsVariable, transID, transComID, CDate(transactionDetail.Rows(0).Item("SaleDate")))
            End If

            'Insert SCD Information In Transaction
            If FrontUtil.clsUtilData.POSHasSCDPromotion = True Then
                Call InsertSCDDetailIntoDataTable(clsVariable, transID, transComID)
            End If

            ' All non-void types share this footer. The void type has its own shorter footer
            ' below, with no staff-discount signature, deleted orders, barcode or print-count
            ' update.
            Select Case reprintReceiptType
                Case ReprintType.ReprintReceipt, ReprintType.ReprintAllTransaction, ReprintType.CancelReceiptForNewFullTax, ReprintType.ChangePaymentFromVoidTransaction, ReprintType.ReCreateEJournalOnly
                    ' A staff discount adds a signature line with the staff's full name, and only
                    ' when that staff record exists.
                    If transactionDetail.Rows(0).Item("StaffDiscountID") <> 0 Then
                        staffDetail = POSDBSQLFront.POSMemberStaff.GetStaffDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transactionDetail.Rows(0).Item("StaffDiscountID"))
                        If staffDetail.Rows.Count > 0 Then
                            transReceiptStaffCode = staffDetail.Rows(0).Item("StaffCode")
                            transReceiptStaffName = staffDetail.Rows(0).Item("StaffFirstName") & " " & staffDetail.Rows(0).Item("StaffLastName")
                            Call InsertReceiptStaffSignatureForStaffPromotionIntoDataTable(clsVariable, transReceiptStaffCode, transReceiptStaffName)
                        End If
                    End If
                    'Print_DeleteOrderAfterPrintBillDetail
                    If deleteOrderAfterPrintBillDetail.Rows.Count > 0 And Not isPrintOtherReceiptType = 1 Then
                        Call InsertDeleteOrderAfterPrintBillDetailIntoDataTable(clsVariable, deleteOrderAfterPrintBillDetail)
                    End If
                    If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintReprintBillDetailAtFooter, 0) = 1 Then
                        Call InsertNumberOfPrintBillDetailIntoDataTable(clsVariable, CInt(transactionDetail.Rows(0).Item("NoPrintBillDetail")))
                    End If

                    ' The last argument is False here and True in the void footer. The second
                    ' argument chooses the point-card redeem list over the discount redeem list.
                    If isRedeemPointDiscount = True Then 'Print Member Redeem Point
                        Call InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transID, transComID, False, False)
                    End If
                    If isMemberOrStaffEDCRedeemPoint = True Then 'Print Member ,Staff EDC RedeemPoint
                        Call InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transID, transComID, True, False)
                    End If

                    ' Reward points print when reward points are enabled and there is either a
                    ' member on the bill or the offline-member option is on.
                    If (transactionDetail.Rows(0).Item("MemberDiscountID") <> 0 Or FrontUtil.clsUtilData.POSHasOfflineMemberForReward = True) _
                            And FrontUtil.clsUtilData.POSHasRewardPoint = True Then
                        Call InsertMemberRewardPointIntoList(clsVariable, transID, transComID, CInt(transactionDetail.Rows(0).Item("MemberDiscountID")), False)
                    End If

                    'Print PrepaidCard Into List
                    If FrontUtil.clsUtilData.POSHasPrepaidCardFeature = True Then
                        Call InsertPrepaidCardInfoIntoList(clsVariable, transID, transComID, False)
                    End If

                    If FrontUtil.clsUtilData.POSLink2OtherSystem.HasValueDesignCashCardFeature Then
                        Call InsertValueDesignCashCardInfoIntoList(clsVariable, transID, transComID, False)
                    End If

                    ' Split-bill transactions print their reference transaction from history.
                    ' Status IDs 11, 12 and 13 pass False to the query and all others pass True.
                    If transactionDetail.Rows(0).Item("IsFromOtherTransaction") <> 0 Then 'split bill transaction
                        Select Case transactionDetail.Rows(0).Item("TransactionStatusID")
                            Case 11, 12, 13
                                referenceTransactionDetail = PrintReceiptMySQL.GetReferenceTransactionDetailFromHistory(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, False, CInt(FrontUtil.clsUtilData.POSMainProperty("FrontSystemType")))
                            Case Else
                                referenceTransactionDetail = PrintReceiptMySQL.GetReferenceTransactionDetailFromHistory(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, True, CInt(FrontUtil.clsUtilData.POSMainProperty("FrontSystemType")))
                        End Select
                        Call InsertReferenceFromVoidTransactionIntoDataTable(clsVariable, referenceTransactionDetail, CDec(transactionDetail.Rows(0).Item("ReceiptPayPrice")))
                    End If

                    ' The buffet end time prints only when the receipt format asks for it and the
                    ' shop has the buffet feature. A missing end time was set to Date.MinValue
                    ' earlier.
                    If clsVariable.receiptFormat.Buffet_PrintEndTimeAtFooter And FrontUtil.clsUtilData.POSShopProperty("HasBuffetFeature") <> 0 Then
                        Call InsertEndTimeAtFooterIntoDataTable(clsVariable, CDate(transactionDetail.Rows(0).Item("EndTime")), False)
                    End If

                    ' The trailing ", " is removed, so "1, 5, " becomes "1, 5". An empty list
                    ' becomes "-1", so the signature query never gets an empty list.
                    If payTypeIDList = "" Then
                        payTypeIDList = "-1"
                    Else
                        payTypeIDList = Mid(payTypeIDList, 1, Len(payTypeIDList) - 2)
                    End If
                    If extPriceGroupID = "" Then
                        extPriceGroupID = "-1"
                    Else
                        extPriceGroupID = Mid(extPriceGroupID, 1, Len(extPriceGroupID) - 2)
                    End If

                    ' A signature line is added when any pay type or promotion price group in the
                    ' two lists requires one.
                    If PrintReceiptMySQL.IsPrintSignatureForPayTypeAndPromotion(clsVariable.POSDBUtil, clsVariable.POSConn, payTypeIDList, extPriceGroupID) Then
                        Call InsertReceiptSignatureForPromotionAndPayTypeIntoDataTable(clsVariable)
                    End If

                    ' The closing footer comes after every other footer block. The barcode and QR
                    ' survey then follow it, using the receipt number, which may have been blanked
                    ' by the reprint property.
                    Call InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, CInt(transactionDetail.Rows(0).Item("TableID")), _
                                                                CInt(transactionDetail.Rows(0).Item("SaleMode")), True, FrontUtil.clsUtilData.POSShopID, mainComputerProperty, False, isPrintOtherReceiptAsNormal, 0)

                    Call InsertReceiptBarCodeIntoDataTable(clsVariable, False, transactionDetail.Rows(0), transactionReceiptNo)
                    If pRoMiSeProgramProperty.ProgramPropertyFunction.GetProgramPropertyValue(FrontUtil.clsUtilData.POSProgramPropertyList, ProgramPropertyEnum.PrintQRSurveyInBill, 0) <> 0 Then
                        Call InsertQRSurveyIntoDataTable(clsVariable, transactionDetail.Rows(0), transactionReceiptNo)
                    End If

                    ' Only a plain reprint adds 1 to the stored print count, with the same
                    ' three-attempt retry. All other types in this branch leave the count
                    ' unchanged.
                    Select Case reprintReceiptType
                        Case ReprintType.ReprintReceipt
                            retryQuery = False
                            retryTime = 0
                            While retryQuery = False
                                Try
                                    PrintReceiptMySQL.UpdateNoOfPrintBill(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, 1)
                                    retryQuery = True
                                Catch ex As Exception
                                    retryTime += 1
                                    errorText = "Error At UpdateNoOfPrintBill For Reprint Transaction (TransactionID = " & transID & _
                                                   ", ComputerID = " & transComID & ", From ComputerID = " & FrontUtil.clsUtilData.POSComputerID & " #Retry " & retryTime & vbLf & ex.ToString
                                    Call POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, errorText)
                                    If retryTime > 2 Then
                                        MsgBox(ex.Message)
                                        ' The receipt rows are already complete when this exit
                                        ' happens, so only the count update is lost.
                                        Exit Sub
                                    End If
                                End Try
                            End While
                    End Select

                ' The void footer passes True as the last argument to the redeem-point, reward,
                ' prepaid and cash card blocks. It ends with the closing footer and a void staff
                ' signature line.
                Case ReprintType.PrintVoidTransaction
                    If isRedeemPointDiscount = True Then
                        Call InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transID, transComID, False, True)
                    End If
                    If isMemberOrStaffEDCRedeemPoint = True Then
                        Call InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transID, transComID, True, True)
                    End If
                    If (transactionDetail.Rows(0).Item("MemberDiscountID") <> 0 Or FrontUtil.clsUtilData.POSHasOfflineMemberForReward = True) _
                            And FrontUtil.clsUtilData.POSHasRewardPoint = True Then
                        Call InsertMemberRewardPointIntoList(clsVariable, transID, transComID, CInt(transactionDetail.Rows(0).Item("MemberDiscountID")), True)
                    End If

                    'Print PrepaidCard Into List
                    If FrontUtil.clsUtilData.POSHasPrepaidCardFeature = True Then
                        Call InsertPrepaidCardInfoIntoList(clsVariable, transID, transComID, True)
                    End If

                    If FrontUtil.clsUtilData.POSLink2OtherSystem.HasValueDesignCashCardFeature Then
                        Call InsertValueDesignCashCardInfoIntoList(clsVariable, transID, transComID, True)
                    End If
                    Call InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, CInt(transactionDetail.Rows(0).Item("TableID")), _
                                                                CInt(transactionDetail.Rows(0).Item("SaleMode")), True, FrontUtil.clsUtilData.POSShopID, mainComputerProperty, False, isPrintOtherReceiptAsNormal, 0)
                    Call InsertReceiptVoidStaffSignatureIntoDataTable(clsVariable)
            End Select
        Catch ex As Exception
            ' The message is shown before logging, and the rows added before the error stay in the
            ' shared list.
            MsgBox(ex.Message)
            Call POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, ex.ToString)
        End Try

    End Sub

#End Region

End Module
