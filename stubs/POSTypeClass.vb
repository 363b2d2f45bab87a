' Stand-in for the vendor assembly POSTypeClass: the POS data classes, structures and enums shared by the POS programs.
Namespace POSTypeClass

    ''' <summary>One receipt print line; LineType is the layout code read by the print handlers.</summary>
    Public Class PrintReceiptOrder_Data
        Public Enum NewLineAfterPrintType As Integer
            No = 0
            BreakLine = 0
            NextLine = 1
            LineFeedAndScroll = 2
        End Enum

        Public LineType As Integer
        Public FontType As Integer
        Public LeftText As String = ""
        Public CenterText As String = ""
        Public RightText As String = ""
        Public NameText As String = ""
        Public IsUnderLine As Boolean
        Public StartPosition As Decimal
        Public EndPosition As Decimal
        Public DefaultFont As Font
        Public NoNewLineAfterPrint As Integer

        Public Shared Function NewReceiptData(ByVal lineType As Integer, ByVal fontType As Integer, Optional ByVal leftText As String = "", Optional ByVal centerText As String = "", Optional ByVal rightText As String = "", Optional ByVal nameText As String = "", Optional ByVal isUnderLine As Boolean = False, Optional ByVal startPosition As Decimal = 0, Optional ByVal endPosition As Decimal = 0, Optional ByVal noNewLineAfterPrint As Integer = 0) As PrintReceiptOrder_Data
            Dim data As New PrintReceiptOrder_Data
            data.LineType = lineType
            data.FontType = fontType
            data.LeftText = leftText
            data.CenterText = centerText
            data.RightText = rightText
            data.NameText = nameText
            data.IsUnderLine = isUnderLine
            data.StartPosition = startPosition
            data.EndPosition = endPosition
            data.NoNewLineAfterPrint = noNewLineAfterPrint
            Return data
        End Function

        Public Shared Function NewReceiptData(ByVal lineType As Integer, ByVal fontType As Integer, ByVal leftText As String, ByVal centerText As String, ByVal rightText As String, ByVal isUnderLine As Boolean) As PrintReceiptOrder_Data
            Return NewReceiptData(lineType, fontType, leftText, centerText, rightText, "", isUnderLine)
        End Function

        ''' <summary>Amount then product name, e.g. "2 Coffee", for a left row that wraps at page width.</summary>
        Public Shared Function GetStringProductNameAndAmountFor3ColumnAmountFirstFullName(ByVal amountText As String, ByVal productName As String) As String
            Return amountText & " " & productName
        End Function
    End Class

    Public Class PrintPaymentDetail_Data
        Public PayTypeID As Integer
        Public Amount As Decimal
        Public PaymentVAT As Decimal
        Public DisplayName As String = ""
        Public PaidByName As String = ""
        Public SmartCardID As String = ""
        Public CreditCardno As String = ""
        Public CreditCardType As String = ""
        Public FromCurrencyID As Integer
        Public FromCurrencyPrice As Decimal
        Public ExchangeRate As Decimal
        Public MainCurrencyRatio As Decimal

        Public Shared Sub InsertPrintPaymentDataIntoList(ByVal list As List(Of PrintPaymentDetail_Data), ByVal payTypeID As Integer, ByVal displayName As String, ByVal amount As Decimal, ByVal paidByName As String, ByVal creditCardNo As String, ByVal creditCardType As String, ByVal smartCardID As String, ByVal paymentVAT As Decimal, ByVal fromCurrencyID As Integer, ByVal fromCurrencyPrice As Decimal, ByVal exchangeRate As Decimal, ByVal mainCurrencyRatio As Decimal)
            Dim data As New PrintPaymentDetail_Data
            data.PayTypeID = payTypeID
            data.DisplayName = displayName
            data.Amount = amount
            data.PaidByName = paidByName
            data.CreditCardno = creditCardNo
            data.CreditCardType = creditCardType
            data.SmartCardID = smartCardID
            data.PaymentVAT = paymentVAT
            data.FromCurrencyID = fromCurrencyID
            data.FromCurrencyPrice = fromCurrencyPrice
            data.ExchangeRate = exchangeRate
            data.MainCurrencyRatio = mainCurrencyRatio
            list.Add(data)
        End Sub

        Public Shared Sub InsertPrintPaymentDataIntoList(ByVal list As List(Of PrintPaymentDetail_Data), ByVal payTypeID As Integer, ByVal amount As Decimal, ByVal paidByName As String, ByVal creditCardNo As String, ByVal creditCardType As String, ByVal smartCardID As String, ByVal paymentVAT As Decimal, ByVal fromCurrencyID As Integer, ByVal fromCurrencyPrice As Decimal, ByVal exchangeRate As Decimal, ByVal mainCurrencyRatio As Decimal)
            InsertPrintPaymentDataIntoList(list, payTypeID, "", amount, paidByName, creditCardNo, creditCardType, smartCardID, paymentVAT, fromCurrencyID, fromCurrencyPrice, exchangeRate, mainCurrencyRatio)
        End Sub
    End Class

    Public Class PaymentDetail_Data
        Public PayID, PayTypeID, OriginalPayTypeID, CardID, FromCurrencyID, IsFromEDC, PayTypeFunction As Integer
        Public OtherReceiptPrinterID, IsPrintOtherReceipt, IsDisplayNameByOriginalPayType, AdjustAmountToPayType As Integer
        Public IsOtherReceipt, UseNoRoudingPriceForPayment, IsDisplayCashChange, IsAdjustAmountPayType, IsVAT As Boolean
        Public PayPrice, CashChange, PaymentVAT, FromCurrencyPrice, ExchangeRate, MainCurrencyRatio, CardCurrentAmountMoney As Decimal
        Public CreditCardNumber As String = ""
        Public ChequeNumber As String = ""
        Public PaidBy As String = ""
        Public PTTLoyaltyCardNo As String = ""
        Public PayTypeDisplayName As String = ""
        Public CreditCardHolderName As String = ""
        Public CreditCardApprovalCode As String = ""
        Public CreditCardType As String = ""
    End Class

    Public Class CustomerDetail_Data
        Public iMemberID As Integer
        Public szMemberCode As String = ""
        Public szCustomerFullName As String = ""
    End Class

    Public Class CouponVoucherDetail_Data
        Public IsReuse As Integer
    End Class

    Public Class TransactionDiscountDetail_Data
        Public StaffDiscountID, MemberDiscountID, CalculateDiscountFrom As Integer
        Public OtherAmountDiscount, OtherPercentDiscount As Decimal
        Public CouponDetailList As New List(Of CouponVoucherDetail_Data)
        Public VoucherDetailList As New List(Of CouponVoucherDetail_Data)
    End Class

    Public Class ProductVAT_Data
        Public fPriceExcludeVAT, fPriceIncludeVAT As Decimal
    End Class

    Public Class ServiceCharge_Data
        Public fServiceChargeExcludeVAT, fServiceChargeWithoutVAT As Decimal
    End Class

    Public Class TransactionSummary_Data
        Public fGrandTotalPrice, fDiscount_Summary, fTotalProductAmount, fTotalRetailPrice, fSubTotalPrice, fTransactionVAT, fTransactionVATAble As Decimal
        Public TransactionProductVAT As New ProductVAT_Data
        Public ServiceCharge As New ServiceCharge_Data
    End Class

    Public Class Data_TransactionDetail
        Public TransactionID, ComputerID, NoCustomerWhenOpen, BillDetailReferenceNo, NoPrintBillDetail, TableID As Integer
        Public SaleMode, TransactionStatus, TransactionAddtionalType, IsFromOtherTransaction As Integer
        Public QueueName As String = ""
        Public OpenTime, BeginTime, EndTime, SaleDate As Date
        Public CustomerDetail As New CustomerDetail_Data
        Public TransactionDiscountDetail As New TransactionDiscountDetail_Data
        Public TransactionSummary As New TransactionSummary_Data
    End Class

    Public Class Data_PaymentResult
        Public arrayTransactionPayment As New List(Of PaymentDetail_Data)
        Public szReceiptNo As String = ""
        Public iNoPrintWirelessAccount, iReceptDocType As Integer
        Public dPaidTime As Date
    End Class

    Public Class Data_POSAuthorize
        Public AuthorizeStaffCode As String = ""
        Public AuthorizeStaffFirstName As String = ""
        Public AllReasonText As String = ""
    End Class

    Public Class Data_DepositProductDetailByDate
        Public dViewDate As Date
        Public bViewByPickupDate As Boolean
        Public szProductName As String = ""
        Public fAmount As Decimal
    End Class

    Public Class CRMActivateMember_Data
        Public MemberCode As String = ""
        Public PINCode As String = ""
    End Class

    ''' <summary>One line for PrintDataListToPrinter.</summary>
    Public Class PrintDataListToPrinter_Data
        Public Enum ReceiptLineType As Integer
            Text = 0
            QRCode = 1
            BarCode = 2
            Image = 3
            [Single] = 4
            [Double] = 5
            NoLine = 6
            Cut = 7
        End Enum

        Public PrintLineType As ReceiptLineType
        Public IsUnderLine As Boolean
        Public LeftText As String = ""
        Public CenterText As String = ""
        Public RightText As String = ""
        Public PrintFont As Font
    End Class

    Public Class Data_ExportMemberTextFileIndoSetting
        ''' <summary>Position of the print-bill-reference flag in the comma-separated export setting.</summary>
        Public Const PrintBillReferencePosition As Integer = 0

        ''' <summary>True when field PrintBillReferencePosition of the comma-separated setting text is "1", e.g. "1,..." .</summary>
        Public Shared Function IsPrintBillReferenceInReceipt(ByVal settingText As String) As Boolean
            Dim values() As String = Split(settingText, ",")
            Return values.Length > PrintBillReferencePosition AndAlso Trim(values(PrintBillReferencePosition)) = "1"
        End Function
    End Class

    Public Class Data_CashChangeByCurrency
        Public fCashChange As Decimal
        Public szCurrencyName As String = ""
    End Class

    Public Structure HeaderLogo_Data
        Public HeaderLogo As Image
        Public HeaderLogoFileName As String
        Public SaleMode As Integer
    End Structure

    Public Module POSTypeData
        Public Enum PrintReceiptData As Integer
            PreCategory = 101   ' marker row; no print layout uses this code
        End Enum

        Public Class SyncValue
            Public Enum SaleMode_Type As Integer
                Deposit = 4
            End Enum

            Public Enum BillOrderingType As Integer
                OrderByDisplayAtFront = 1
                GroupByProductGroup = 2
                GroupByDisplayAtFront = 3
                GroupByProductNewGroupFreeDrinks = 4
                GroupByProductNewGroupActivities = 5
                GroupByProductNewGroupMealOrder = 6
            End Enum

            Public Enum ProductSetType As Integer
                Comment = -6
            End Enum
        End Class
    End Module

    Public Enum MainSystemForCompany As Integer
        BackShop = 1
        QSRThailand = 3
        MOD_WelveVel = 5
        Jalrivia = 6
        CONTINENTAL_M = 7
        LITTLE_WING = 8
        CydenixFoodIndustry = 9
        Central = 10
        Retail = 11
        SyreBex = 12
    End Enum

    Public Enum ShopType As Integer
        ShopWithTransaction = 1
        ForThemeOne = 2
        ForThemeTwo = 3
    End Enum

    Public Enum ExportDataToOtherSystemType As Integer
        ExportToSKPAB = 1
        Lanrivel = 2
        ExportForAOSystem = 3
    End Enum

    Public Enum RewardPoint3rdParty As Integer
        PontaThailand = 1
        Ponta = 2
    End Enum

    Public Enum MembershipFeatureType As Integer
        MemberGroup = 1
        Win_MemberNo = 2
    End Enum

    Public Enum DiscountType As Integer
        MemberDiscount = 1
        StaffDiscount = 2
        CouponDiscount = 3
        OtherDiscount = 4
    End Enum

    Public Enum RoundTo As Integer
        JadeNotRound = 1
    End Enum

    ''' <summary>NewReceiptData line types (values = LineType codes).</summary>
    Public Enum Receipt_FontStyle As Integer
        TitleStyle = 1
        HeaderStyle = 1
        ElseStyle = 3
        OrderStyle = 4
        DetailStyle = 5
        NormalFontStyle = 8
    End Enum

    Public Enum Receipt_FontSize As Integer
        SmallFontSize = 5
    End Enum

    ''' <summary>NewReceiptData line types (values = LineType codes; Cut has no layout and prints nothing).</summary>
    Public Enum LineStyle As Integer
        Material = 1
        NoLine = 6
        QRCode = 15
        [Double] = 7
        [Single] = 8
        Text = 9
        BarCode = 14
        Logo = 17
        Cut = 20
    End Enum

    Public Enum FontNameEnum As Integer
        Font_7 = 7
    End Enum

    Public Enum CloneTransactionType As Integer
        Manual = 1
    End Enum

    ''' <summary>0 (NoPrintReceipt, the default) = normal receipt only, no short receipt.</summary>
    Public Enum PrintShortReceiptType As Integer
        NoPrintReceipt = 0
        PrintNormalReceiptAndShortReceipt = 1
        OnlyPrintShortReceipt = 2
    End Enum

    Public Enum ReusageMemberType As Integer
        OfflineMember = 2
    End Enum

    Public Enum PayTypes As Integer
        Cash = 1
        CreditCard = 2
        Voucher = 3
        Cheque = 4
        IncomeTax = 5
        Coupon = 6
        WithHoldingTax = 7
        EmployeeMeal = 8
        DebitCard = 9
        ChargeToHotel = 1101
        ChargePointToHotel = 1102
        PTT_Loyalty = 1300
        PTT_Point = 1301
    End Enum

    Public Enum OtherPaytypeFromEDC As Integer
        PTTLinkEDC = 13
        PTTPointEDC = 14
        PTTLinkCardEDC = 20
        PTTLinkFleetEDC = 21
        PTTLinkLoyaltyEDC = 22
        PTTLinkKTCEDC = 30
        ValueLinkKTCEDC = 31
        Nayax = 32
        ValueLinkEDC = 50
        IsFromLocalEDC = 110
    End Enum

    Public Enum SaleModeEnum As Integer
        DeliverySale = 3
        Deposit = 4
    End Enum

    Public Enum SaleMode As Integer
        Delivery = 3
        Deposit = 4
    End Enum

    Public Enum ReceiptDataType As Integer
        ReceiptDetail = 100   ' marker row; no print layout uses this code
    End Enum

    Public Enum PrintReceiptData_MultiLanguage As Integer
        PrimaryPart = 0
    End Enum

    Public Enum ProductLanguage As Integer
        English = 2
    End Enum

    Public Enum PrnOpenDateTimeType As Integer
        PrintOpenTimeAndPayTime = 1
        PrintSaleDate = 2
    End Enum

    Public Enum TransactionAdditionalTypeEnum As Integer
        CAC_CounterService = 1
    End Enum

    Public Enum PrintPromotionName As Integer
        DoNotPrintSummaryOfPromotion = 0
    End Enum

    Public Enum PrintProductGroup As Integer
        NoPrintProductGroup = 0
    End Enum

    Public Enum PayType As Integer
        PayByCash = 1
        PayByCreditCard = 2
        PayBySmartCard = 3
        CreditVoucher = 4
        PayBySplit = 5
        PayByPointcard = 6
    End Enum

    Public Enum CurrencyID As Integer
        ThisCountry = 0
    End Enum

    Public Enum EDCStatus As Integer
        EDCStatus_GrabWallet = 13
        EDCStatus_TCP_SmartBuySmartGamauMember = 14
        EDCStatus_UOBEasyCard = 15
        EDCStatus_UOBHomeCard = 16
        EDCStatus_KrungsriCard = 17
        EDCStatus_Travel_PayleasyPayment = 20
        EDCStatus_TCP_CSC = 21
        EDCStatus_TCP_Family_Card = 22
        EDCStatus_Response = 50
        EDCStatus_Initail = 110
    End Enum

    Public Enum PayTypeFunction As Integer
        None = 0
    End Enum

    Public Enum PayTypeIsReuse As Integer
        RedeemPointDiscount = 2
    End Enum

End Namespace
