Imports POSTypeClass
Imports pRoMiSeProgramProperty.ProgramPropertyFunction
Imports POSDBSQLFront.POSUtilSQL
Imports POSDBSQLFront.POSManageTransaction
Imports FrontUtil
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSRedeemPoint.POSRedeemPointFunction
Imports POSCalculateDataForExport.POSCalculateDataExportFunction
Imports POSDBSQLFront.POSManageTransactionPoint
Imports POSPrintReceiptModule.PrintReceiptMySQL

Partial Module PreparePrintReceiptFunction

#Region "PrepareData For Print Short Form Receipt from Front"
    ''' <summary>
    ''' [PrepareDataForPrintShortFormReceipt]
    ''' </summary>
    ''' <param name="clsVariable">[IN] ClassGlobalVariable Object</param>
    ''' <param name="transDetail">[IN] Data_TransactionDetail Object</param>
    ''' <param name="transactionReceiptNo">[IN] Transaction Receipt No</param>
    ''' <param name="tableNo">[IN] currenttableName</param>
    ''' <param name="noCustomer">[IN] no of Customer</param>
    ''' <param name="arrayPaymentDetail">[IN] List of PaymentDetail_Data Object</param>
    ''' <param name="transSaleDate">[IN] dat of Transaction Salse</param>
    Friend Sub PrepareDataForPrintShortFormReceipt(ByVal clsVariable As ClassGlobalVariable, ByVal transDetail As Data_TransactionDetail _
                                          , ByVal transactionReceiptNo As String, ByVal tableNo As String, ByVal noCustomer As Integer, ByVal arrayPaymentDetail As List(Of PaymentDetail_Data) _
                                          , ByVal transSaleDate As Date)

        Dim arrayPaymentList As New List(Of PrintPaymentDetail_Data)

        Dim isPayTypeRedeemPoint As Boolean = False
        Dim isHasDebitCard As Boolean = False

        Dim isHasPaymentIsRedeemPoint As Boolean
        Dim saleModeText As String
        ' This is computed once and passed to every query that reads the transaction, deposit
        ' or delivery data.
        Dim isTransExist As Boolean = IsTransactionExistInFrontTable(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID)
        '// In print Short Form receipt, use of No Customer is always -1
        noCustomer = -1
        Dim noCustomerWhenOpenBill As Integer = transDetail.NoCustomerWhenOpen
        ' Only the first payment entry decides this exit, so the list must hold at least one
        ' entry. The exit comes before the receipt arrays are cleared and outside the Try, so
        ' the earlier contents are left as they were.
        If arrayPaymentDetail(0).IsOtherReceipt = True AndAlso arrayPaymentDetail(0).IsPrintOtherReceipt Then
            Exit Sub
        End If

        Dim isShowTableName As Boolean = IsPrintTableName(clsVariable, clsUtilData.POSCurrentInterface, transDetail.TableID)

        Dim transCurrentSystemDateTime As Date
        Dim dtTranSaleModeFromTransPayment As DataTable
        Dim index As Short

        saleModeText = PrintReceiptMySQL.GetSaleModePrintReceiptText(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.SaleMode)
        Dim payTypeIDList As String = ""

        ' Clearing happens after the early exit and before any insert, so a printed receipt
        ' never mixes in data from a previous one.
        ClearArrayReceiptListAndResetIndex()

        Dim dtTranDetail As DataTable = GetTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isTransExist)   'Use Data_Transaction for generate print Receipt data
        ' Sale mode 4 copies the amount, charge, VAT and percent columns from the first
        ' deposit row over the first row of dtTranDetail. This only happens when deposit rows
        ' exist. dtTranDetail must already have a row here.
        If transDetail.SaleMode = SaleModeEnum.Deposit Then
            dtTranSaleModeFromTransPayment = GetDepositTransactionDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID)
            If dtTranSaleModeFromTransPayment.Rows.Count <> 0 Then
                dtTranDetail.Rows(0)("TransactionExcludeVAT") = dtTranSaleModeFromTransPayment.Rows(0)("TransactionExcludeVAT")
                dtTranDetail.Rows(0)("ServiceCharge") = dtTranSaleModeFromTransPayment.Rows(0)("ServiceCharge")
                dtTranDetail.Rows(0)("ServiceChargeVAT") = dtTranSaleModeFromTransPayment.Rows(0)("ServiceChargeVAT")
                dtTranDetail.Rows(0)("OtherIncome") = dtTranSaleModeFromTransPayment.Rows(0)("OtherIncome")
                dtTranDetail.Rows(0)("OtherIncomeVAT") = dtTranSaleModeFromTransPayment.Rows(0)("OtherIncomeVAT")
                dtTranDetail.Rows(0)("VATPercent") = dtTranSaleModeFromTransPayment.Rows(0)("VATPercent")
                dtTranDetail.Rows(0)("ServiceChargePercent") = dtTranSaleModeFromTransPayment.Rows(0)("ServiceChargePercent")
            End If
        Else
            ' An empty table is passed on, so the payment detail step always gets a table and
            ' never Nothing.
            dtTranSaleModeFromTransPayment = New DataTable
        End If

        Dim currentComputerProperty As DataRow = clsUtilData.POSComputerProperty     'Get Computer Property'

        ' Any failure from here on is shown and logged. Whatever was inserted before the
        ' failure stays in the receipt arrays.
        Try

            '--- Prepare to insert SaleModeText, Payment Detail, PayAmount, ChangeAmount, TotalCustomer to DataTable Table_ReceiptHeaderFooterSubReportAndValue '
            '// Insert Sale Mode Header text
            If saleModeText <> "" Then
                InsertReceiptSaleModeHeaderTextIntoDataTable(saleModeText)
            End If

            ' isShowTableName is true only for Theme 2 with a non-zero table ID. When it is
            ' true, the queue number branch below is skipped.
            If isShowTableName = True Then
                ' When table zones are on, the zone name is looked up by TableID. Otherwise
                ' the tableNo text is printed at the top.
                If GetProgramPropertyValue(clsUtilData.POSProgramPropertyList, PROGRAM_PROPERTY.Is_POS_Use_Table_Zone, PROGRAM_NAME.POS_COMMON) = OptionValue.Enable_Value Then
                    InsertReceiptTableZoneAtTopOfHeaderIntoDataTable(PrintReceiptMySQL.GetTableZoneName(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TableID))
                Else
                    InsertReceiptTableZoneAtTopOfHeaderIntoDataTable(tableNo)

                    '// In this Release print teble name in Shrot form in Theme2 (Drive thru and Cafe Theme) only
                    isShowTableName = False
                End If
            Else
                '// Insert Customer Queue No at Top if transaction have that data
                If transDetail.QueueName <> "" Then
                    InsertReceiptCustomerQueueNoAtTopOfHeaderIntoDataTable(clsVariable, transDetail.QueueName)
                End If

                '// [For Customer Queue Name] Assign Empty string back to Customer full name if Customer full name = QueueName
                If transDetail.QueueName = transDetail.CustomerDetail.szCustomerFullName Then
                    ' This clears the name on the shared clsVariable.POSCustomerData, not on
                    ' transDetail. The customer detail line further down, and any later user
                    ' of clsVariable, sees the empty name.
                    clsVariable.POSCustomerData.szCustomerFullName = ""
                End If
            End If

            Dim paymentChangeAmount As Decimal = 0.0 'Change Amount
            isHasPaymentIsRedeemPoint = False
            Dim dtAdjustPaymentDetail As New DataTable
            Dim ppdd As PaymentDetail_Data
            Dim payTypeID As Integer
            Dim paymentCreditCardNo As String
            Dim paymentPaidByText As String

            For index = 0 To arrayPaymentDetail.Count - 1
                ppdd = arrayPaymentDetail(index)

                payTypeID = ppdd.PayTypeID
                paymentCreditCardNo = ""
                paymentPaidByText = ""

                payTypeIDList &= ppdd.PayTypeID & ", "

                Select Case ppdd.PayTypeID

                    Case PayTypes.Cash     'Cash (Paycode : 1)
                        ' Change is summed over every cash entry, so two cash payments with
                        ' change of 20 and 5 print 25.
                        paymentChangeAmount += ppdd.CashChange    'Assign changeAmount for that paycode
                    Case PayTypes.CreditCard   'Credit Card (Paycode : 2)
                        paymentCreditCardNo = ReturnCreditCardNoForPrintReceipt(ppdd.CreditCardNumber, clsVariable.receiptFormat.PrintCreditCardNoFormat)
                    Case PayTypes.Cheque    'Cheque (Paycode : 4)
                        paymentCreditCardNo = ppdd.ChequeNumber

                    Case PayTypes.IncomeTax, PayTypes.WithHoldingTax, PayTypes.Coupon     'Income Tax(Paycode : 5), Withholding Tax (Paycode : 7), Coupon (Paycode : 6)
                        paymentPaidByText = ppdd.PaidBy

                    Case PayTypes.EmployeeMeal
                        paymentPaidByText = ppdd.PaidBy
                    Case PayTypes.ChargeToHotel, PayTypes.ChargePointToHotel
                        ' This flag also triggers the PTT EDC redeem point section after the
                        ' card sections.
                        isHasPaymentIsRedeemPoint = True
                        paymentPaidByText = ppdd.PayTypeDisplayName
                    Case PayTypes.DebitCard     'Debit Card (Paycode : 9)
                        paymentPaidByText = ppdd.CreditCardNumber
                        isHasDebitCard = True

                    Case PayTypes.Voucher     'Voucher (Paycode : 3)
                        isHasDebitCard = True

                    Case Else   'Other Paycode

                        paymentPaidByText = ppdd.PayTypeDisplayName

                        '-- In PMS HotelSystem, payment can charge to room (no need deposit) '
                        Dim isPMSHotelPayType As Boolean
                        If clsUtilData.POSHasPMSHotelSystem = False Then
                            isPMSHotelPayType = False
                        Else
                            isPMSHotelPayType = clsUtilData.PMS_IsPaymentChargeToRoom(ppdd.PayTypeID)
                        End If

                        If isPMSHotelPayType = False Then
                            '-- Other Pay Type
                            Select Case ppdd.IsFromEDC
                                Case OtherPaytypeFromEDC.IsFromLocalEDC  '--From Local EDC
                                    paymentCreditCardNo = ""
                                Case OtherPaytypeFromEDC.ValueLinkEDC  '-- From ForceValueEDC
                                    paymentCreditCardNo = ppdd.CreditCardNumber & " : " & ppdd.CreditCardHolderName
                                Case OtherPaytypeFromEDC.PTTLinkEDC,
                                     OtherPaytypeFromEDC.PTTLinkCardEDC,
                                     OtherPaytypeFromEDC.PTTLinkFleetEDC,
                                     OtherPaytypeFromEDC.PTTLinkLoyaltyEDC   '--From PTT
                                    ' Only the local payTypeID is remapped for printing.
                                    ' ppdd.PayTypeID keeps the original value, so the Coupon
                                    ' check below still looks at the original pay type.
                                    payTypeID = PayTypes.PTT_Loyalty
                                    paymentCreditCardNo = ppdd.CreditCardNumber
                                    paymentPaidByText = ppdd.CreditCardApprovalCode
                                Case OtherPaytypeFromEDC.PTTPointEDC   ''From PTT Point
                                    payTypeID = PayTypes.PTT_Point
                                    paymentCreditCardNo = ppdd.CreditCardNumber
                                    paymentPaidByText = ppdd.CreditCardApprovalCode
                                Case OtherPaytypeFromEDC.PTTLinkKTCEDC,
                                     OtherPaytypeFromEDC.ValueLinkKTCEDC,
                                     OtherPaytypeFromEDC.Nayax  'PTT OK Link to KTC Visa Card
                                    paymentCreditCardNo = ppdd.CreditCardNumber
                                Case Else
                                    paymentCreditCardNo = ppdd.PaidBy
                            End Select

                        Else
                            paymentCreditCardNo = PMS_PrintRoomAndGuestName(clsVariable, ppdd.CreditCardNumber, ppdd.PaidBy)
                        End If
                End Select

                Select Case ppdd.PayTypeID
                    Case PayTypes.Coupon 'Coupon
                        ' Only Coupon payments set this, and it is read later to add the
                        ' redeemed point lines.
                        isPayTypeRedeemPoint = True
                End Select

                ' Any non-zero PayTypeFunction blanks the card or cheque text set by the cases
                ' above.
                If ppdd.PayTypeFunction <> PayTypeFunction.None Then
                    paymentCreditCardNo = ""
                End If

                '-- Insert to using Original Paytype Display Name and Original Paytype ID that Deposit Use Paytype
                If ppdd.IsDisplayNameByOriginalPayType = 1 And ppdd.OriginalPayTypeID <> 0 Then
                    paymentPaidByText = GetPaymentDisplayName(clsVariable.POSDBUtil, clsVariable.POSConn, ppdd.OriginalPayTypeID, dtAdjustPaymentDetail)
                    payTypeID = ppdd.OriginalPayTypeID
                End If

                ' Entries flagged IsAdjustAmountPayType are never printed on their own. Their
                ' PayPrice is added to the entry whose PayID equals their CardID, and only
                ' when that entry has a non-zero AdjustAmountToPayType. For example, a payment
                ' of 100 with PayID 7 and an adjust entry with CardID 7 and PayPrice -5 prints
                ' as one line of 95.
                Dim paymentAmount As Decimal = ppdd.PayPrice    'Assign original PayAmount
                If ppdd.IsAdjustAmountPayType = False Then
                    If ppdd.AdjustAmountToPayType <> 0 Then
                        '-- If this doesn't have Adjust Type, Find Adjust Type 
                        'Payment is not Adjust. This Payment has Adjust Amount
                        'Change Paymeny Amount
                        For indexNext As Short = 0 To arrayPaymentDetail.Count - 1
                            If arrayPaymentDetail(indexNext).IsAdjustAmountPayType = True And ppdd.PayID = arrayPaymentDetail(indexNext).CardID Then
                                'Payment is Adjust. Find Payment that have Adjust Amount
                                'If this Payment's PayID is the same with that Paytype ID,
                                'Add Adjust amount
                                paymentAmount += arrayPaymentDetail(indexNext).PayPrice
                            End If
                        Next
                    End If

                    Call PrintPaymentDetail_Data.InsertPrintPaymentDataIntoList(arrayPaymentList, payTypeID, paymentAmount, paymentPaidByText, paymentCreditCardNo, ppdd.CreditCardType, ppdd.CardID, ppdd.PaymentVAT, ppdd.FromCurrencyID, ppdd.FromCurrencyPrice, ppdd.ExchangeRate, ppdd.MainCurrencyRatio)
                End If
            Next

            '// Insert ShortFormPaymentDetail that have PayAmount, CashChange, totalCustomer
            Call InsertShortFormReceiptPaymentDetail(clsVariable, arrayPaymentList, paymentChangeAmount, transDetail.SaleMode, dtTranSaleModeFromTransPayment)

            ' The date text reuses paymentPaidByText, since the payment loop no longer needs
            ' it. With option 1 it prints the date, then the open time, then the current
            ' server time. For example, a bill opened at 12:10 and printed at 12:45 prints the
            ' date followed by "12:10 - 12:45".
            Select Case clsUtilData.POSShopProperty("PrintOpenTimeInReceipt")
                Case PrnOpenDateTimeType.PrintOpenTimeAndPayTime  '// Print Open Time to Close Time
                    '// Get Current Time of this Server for Draw Temporary bill and Printing Short Form Receipt
                    transCurrentSystemDateTime = GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn)   'Assign that Date value into Transaction SaleDate
                    paymentPaidByText = FormatDateTimeForDisplay(transCurrentSystemDateTime, clsUtilData.StringFormat_PrintReceiptDate, clsUtilData.CurrentCultureString) & " " & _
                        FormatDateTimeForDisplay(transDetail.OpenTime, clsUtilData.StringFormat_Time, clsUtilData.CurrentCultureString) & " - " & _
                        FormatDateTimeForDisplay(transCurrentSystemDateTime, clsUtilData.StringFormat_Time, clsUtilData.CurrentCultureString)
                Case PrnOpenDateTimeType.PrintSaleDate
                    '// Print Transaction SaleDate only
                    paymentPaidByText = FormatDateTimeForDisplay(transSaleDate, clsUtilData.StringFormat_PrintReceiptDate, clsUtilData.CurrentCultureString)
                Case Else
                    '// Default is Print Transaction SaleDate and Time
                    paymentPaidByText = FormatDateTimeForDisplay(GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn), clsUtilData.StringFormat_PrintReceiptDateTime, clsUtilData.CurrentCultureString)
            End Select

            ' This stays empty unless export is set to the AO system. It is passed into the
            ' receipt number and customer detail call, together with noCustomer, which is
            ' always -1.
            Dim aoTRCode As String = ""
            If clsUtilData.POSExportToOtherSystem.ExportForSystemType = ExportDataToOtherSystemType.ExportForAOSystem Then
                '// Get AOTRCCode if needed to print in receipt 
                aoTRCode = PrintReceiptMySQL.GetAOTRCCode(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, 2)

            End If

            '// Insert TransactionReceiptNo, TransPrefixCode, CustomerGroupName, PriceRangeGroupName ,TableZone , PTTOrderNo,OpenStaff , CustomerFullName , MemberID,Customer Type ,Date , Time,
            '//  ShopCode , ShopName, StaffCode, StaffName(Separate 7 parameters by " "), ReceiptTitle, OrderTitleCode/TranPrefixCode, CustomerGroupName, PriceRangeGroupName, TableZone, ChairNumber, PaxNumber
            InsertReceiptNoAndCustomerDetailIntoDataTable(clsVariable, currentComputerProperty, paymentPaidByText, True, transactionReceiptNo, "", "", "", aoTRCode, clsUtilData.POSStaffData.szStaffCode _
                                                          , clsUtilData.POSStaffData.szStaffFirstName, CInt(dtTranDetail.Rows(0).Item("OpenStaffID")), clsVariable.POSCustomerData.szCustomerFullName, clsVariable.POSCustomerData.iMemberID, transDetail.TransactionDiscountDetail.StaffDiscountID _
                                                          , clsUtilData.POSCurrentInterface, isShowTableName, tableNo, noCustomer, noCustomerWhenOpenBill, 0, "", "", transDetail.SaleMode, New DataTable, New DataTable, transDetail.BeginTime, transDetail.EndTime, True)

            Select Case transDetail.SaleMode

                Case SaleModeEnum.Deposit
                    ' The table is reused for the delivery detail. The deposit payment data it
                    ' held earlier has already been consumed by the payment detail step.
                    dtTranSaleModeFromTransPayment = PrintReceiptMySQL.GetTransactionDeliveryDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, POSLanguageFunction.POSLangID, isTransExist)
                    InsertDepositDetailIntoDataTable(clsVariable, clsVariable.POSCustomerData.szCustomerFullName, GetDepositPickupDateTime(clsVariable.POSDBUtil, clsVariable.POSConn, transDetail.TransactionID, transDetail.ComputerID, isTransExist), dtTranSaleModeFromTransPayment)

                Case SaleModeEnum.DeliverySale    'Delivery sale

                    If GetProgramPropertyValue(clsUtilData.POSProgramPropertyList, PROGRAM_PROPERTY.Is_Not_Print_Delivery_Detail_In_Receipt, PROGRAM_NAME.POS_COMMON) <> OptionValue.Enable_Value Then
                        '// Get Delivery Address and insert into DataTable
                        InsertDeliveryAddressDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, isTransExist)
                    End If

            End Select

            ' This row is added to every receipt, ahead of the optional point, card and
            ' loyalty sections below.
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(ReceiptDataType.ReceiptDetail, 5, "", "", ""))     'Other Payment Detail'
            Dim isHasOfflineMemberRewardPoint As Boolean = False

            '-- Add flat to print Used Point
            If clsUtilData.POSDiscountFromRedeemPoint Then
                '-- Use only Reedeem Point for Member
                If isHasOfflineMemberRewardPoint = False Then
                    ' Any coupon reused as an offline member sets the flag. The voucher loop
                    ' below then does nothing more.
                    For index = 0 To transDetail.TransactionDiscountDetail.CouponDetailList.Count - 1
                        If transDetail.TransactionDiscountDetail.CouponDetailList(index).IsReuse = POSTypeClass.ReusageMemberType.OfflineMember Then
                            isHasOfflineMemberRewardPoint = True
                        End If
                    Next
                End If

                If isHasOfflineMemberRewardPoint = False Then
                    For index = 0 To transDetail.TransactionDiscountDetail.VoucherDetailList.Count - 1
                        If transDetail.TransactionDiscountDetail.VoucherDetailList(index).IsReuse = POSTypeClass.ReusageMemberType.OfflineMember Then
                            isHasOfflineMemberRewardPoint = True
                        End If
                    Next
                End If
            End If

            If isHasOfflineMemberRewardPoint = True Then
                '-- Add Offline Member to print uses point but not have Reward point 
                InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False, False)
            End If

            ' Coupon payments add the redeemed point lines flagged as payments. The offline
            ' member call above uses the discount form.
            If isPayTypeRedeemPoint = True Then
                InsertMemberPaymentOrDiscountRedeemPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, True, False)  'Add payment or discount Member Redeem point is in pay type Coupon'
            End If

            ' Reward points print only when the reward point feature is on and there is either
            ' a member discount or an offline member for reward.
            If ((transDetail.TransactionDiscountDetail.MemberDiscountID <> 0) Or clsUtilData.POSHasOfflineMemberForReward) And clsUtilData.POSHasRewardPoint Then

                InsertMemberRewardPointIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, transDetail.TransactionDiscountDetail.MemberDiscountID, False) 'Insert Member confirm Curent and Balance Point

            End If

            ' Each card and loyalty section below depends only on its own feature flag. The
            ' sections are added in this order.
            If clsUtilData.POSHasPrepaidCardFeature Then
                InsertPrepaidCardInfoIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False)   'Insert PrepaidCard Current and Balance Point
            End If

            If clsUtilData.POSLink2OtherSystem.HasValueDesignCashCardFeature Then
                '//Add Value Link Gift Card
                InsertValueDesignCashCardInfoIntoList(clsVariable, transDetail.TransactionID, transDetail.ComputerID, False)
            End If
            If clsUtilData.POSPTTProperty.HasLoyaltyFeature Then
                TELROMEX_InsertLoyaltyDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, transSaleDate, isTransExist)
            End If

            '--- for Insert Redeem Point From PTT EDC
            If isHasPaymentIsRedeemPoint Then
                TELROMEX_InsertEDCRedeemPointIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID, transSaleDate)
            End If

            '---- Senior Discount
            If clsUtilData.POSHasSCDPromotion Then
                InsertSCDDetailIntoDataTable(clsVariable, transDetail.TransactionID, transDetail.ComputerID)
            End If

            '// Header/Footer Start
            '// Catch Header and Footer
            InsertReceiptHeaderFooterIntoDataTable(clsVariable, False, transDetail.TableID, transDetail.SaleMode, True, clsUtilData.POSShopID, currentComputerProperty, False, 0, 0)

            '--- Add Flag for Print QR Survey and Insert to Table_ReceiptHeaderFooterSubReportAndValue Table
            If GetProgramPropertyValue(clsUtilData.POSProgramPropertyList, PROGRAM_PROPERTY.Is_Print_QR_Survey, PROGRAM_NAME.POS_COMMON) <> OptionValue.Disable_Value Then
                ' The survey QR is built from the first transaction row and the receipt
                ' number.
                InsertQRSurveyIntoDataTable(clsVariable, dtTranDetail.Rows(0), transactionReceiptNo)
            End If

        Catch ex As Exception
            ' The message box blocks until it is dismissed, and only then is the error logged.
            MsgBox(ex.Message)
            Call InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' This is true only for Theme 2 with a non-zero table ID. Theme 1 and any other shop type
    ''' return false.
    ''' </summary>
    Private Function IsPrintTableName(ByVal clsVariable As ClassGlobalVariable, ByVal currentShopType As ShopType, ByVal tableID As Integer) As Boolean
        Select Case currentShopType
            Case ShopType.ForThemeOne   'Theme 1
                Return False

            Case ShopType.ForThemeTwo   'Theme 2
                Select Case tableID
                    Case 0
                        Return False

                    Case Else
                        Return True
                End Select
        End Select
        Return False
    End Function
#End Region

End Module
