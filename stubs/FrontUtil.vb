' Stand-in for the vendor assembly FrontUtil: the POS program's shared settings (set before printing) and small utility functions.
Imports System.IO
Imports System.Text
Imports POSMySQL.POSControl

Namespace FrontUtil

    Public Class clsUtilData

        ' Company / shop / computer settings
        Public Shared POSMainSystemCompany As POSTypeClass.MainSystemForCompany = CType(0, POSTypeClass.MainSystemForCompany)
        Public Shared POSHeaderLogoData As POSTypeClass.HeaderLogo_Data() = New POSTypeClass.HeaderLogo_Data() {}
        Public Shared POSShopProperty As DataRow = DefaultRow("BuffetTime,DisplayReceiptVATableType,HasBuffetFeature,OrderingPrintBillDetailBy," &
            "PrintAveragePricePerCustomer,PrintBarCodeForCouponVoucherInReciept,PrintCustomerDetailInBill,PrintFlexibleProductDetailInBill," &
            "PrintFunction,PrintOpenTimeInReceipt,PrintReferenceBarCodeInReceipt,PrintSummaryEachPromotionDetailInBill," &
            "PrintSummaryProductGroupInBill,PrintVATInReceipt,RequiredNoteForPrintBillDetail", "ServiceCharge")
        Public Shared POSComputerProperty As DataRow = DefaultRow("PrintDiscountDetailInBill,RecordInOrderBook,ShortenBillWhenCheckbill", "", "ComputerName")
        Public Shared POSMainProperty As DataRow = DefaultRow("FrontSystemType,AutoCloseTransactionAfterPaid")
        Public Shared POSHotSpotWirelessProperty As DataRow = Nothing
        Public Shared POSShopSaleModeProperty As DataTable = DefaultRow("SaleMode,PrintReferenceBarCodeInReceipt").Table.Clone()
        Public Shared POSShopID As Integer
        Public Shared POSComputerID As Integer
        Public Shared POSCurrentDate As Date = Date.Today
        Public Shared POSDisplayYear As Integer = Date.Today.Year
        Public Shared POSPrintProductNameLangIDInReceipt As Integer = 1
        Public Shared POSCurrentInterface As POSTypeClass.ShopType = POSTypeClass.ShopType.ShopWithTransaction
        Public Shared POSCloneTransactionType As POSTypeClass.CloneTransactionType
        Public Shared POSResetReceiptType As Integer
        Public Shared POSPrintShortReceiptType As POSTypeClass.PrintShortReceiptType = POSTypeClass.PrintShortReceiptType.NoPrintReceipt
        Public Shared POSPTTProperty As New LoyaltyFeatureProperty
        Public Shared POSStaffData As New StaffData
        Public Shared POS2ReceiptAccountType As Integer
        Public Shared POSExportMemberTextFileWhenFinishPayment As Integer
        Public Shared POSExportToOtherSystem As New ExportToOtherSystemConfig
        Public Shared POSThirdPartyRewardSystem As POSTypeClass.RewardPoint3rdParty
        Public Shared POSMembershipFeature As POSTypeClass.MembershipFeatureType
        ''' <summary>Program properties: rows PropertyID, ProgramTypeID, PropertyValue, PropertyTextValue (read by ProgramPropertyFunction).</summary>
        Public Shared POSProgramPropertyList As Object = NewProgramPropertyTable()
        Public Shared CalculateDiscountPriority As POSTypeClass.DiscountType() = New POSTypeClass.DiscountType() {
            POSTypeClass.DiscountType.MemberDiscount, POSTypeClass.DiscountType.StaffDiscount,
            POSTypeClass.DiscountType.CouponDiscount, POSTypeClass.DiscountType.OtherDiscount}
        Public Shared POSConvertNPromoToBonusProduct As New ConvertNPromoToBonusProductConfig
        Public Shared POSTotalTransactionRoundType As Integer
        Public Shared POSNoDigitForRoundingDecimal As Integer
        Public Shared POSPrepaidConfig As New PrepaidConfig
        Public Shared POSLink2OtherSystem As New POSLinkToOtherSystem.ClassLink2OtherSystem
        Public Shared POSUseLockTableFunction As Boolean
        Public Shared POSDisplayPriceAtProductSetParent As Boolean
        ''' <summary>Column set of table PayByVoucher (callers test which columns exist).</summary>
        Public Shared dtPayByVoucherField As New DataTable
        Public Shared POSShopVAT As Decimal
        Public Shared POSServiceCharge As Decimal
        Public Shared POSExchangeCurrncyFeature As Boolean
        Public Shared POSExchangeConfig As New ExchangeConfig
        Public Shared POSHasPMSHotelSystem As Boolean
        Public Shared POSHasComanchePMSHotelSystem As Boolean
        Public Shared POSPrintReceiptFromOPOS As Boolean
        Public Shared POSPrintCustomerPackageInBill As Boolean
        Public Shared POSDiscountFromRedeemPoint As Boolean
        Public Shared POSHasOfflineMemberForReward As Boolean
        Public Shared POSHasRewardPoint As Boolean
        Public Shared POSHasPrepaidCardFeature As Boolean
        Public Shared POSHotspotWirelessFeature As Boolean
        Public Shared POSHasSCDPromotion As Boolean

        ' Display formats
        Public Shared StringFormat_PrintReceiptDateTime As String = "dd/MM/yyyy HH:mm"
        Public Shared StringFormat_PrintReceiptDate As String = "dd/MM/yyyy"
        Public Shared StringFormat_PrintReceiptTime As String = "HH:mm"
        Public Shared StringFormat_Time As String = "HH:mm"
        Public Shared StringFormat_Date As String = "dd/MM/yyyy"
        Public Shared StringFormat_Price As String = "#,##0.00"
        Public Shared StringFormat_Amount As String = "#,##0"
        Public Shared StringFormat_Percent As String = "#,##0.##"
        Public Shared CurrentCultureString As String = "en-US"

        ' Receipt printer and fonts (FontType 1..10)
        Public Shared POSReceiptPrinter As New ReceiptPrinterSetting With {.PrinterName = "ReceiptPrinter", .PaperWidth = 72, .MarginLeft = 0}
        Public Shared POSReceiptProductAndPaymentFont As New Font("Tahoma", 8)
        Public Shared POSReceiptFirstLineHeaderFont As New Font("Tahoma", 10, FontStyle.Bold)
        Public Shared POSReceiptOtherLineHeaderFont As New Font("Tahoma", 8)
        Public Shared POSReceiptFooterFont As New Font("Tahoma", 8)
        Public Shared POSReceiptDetailFont As New Font("Tahoma", 8)
        Public Shared POSReceiptTableNoFont As New Font("Tahoma", 9, FontStyle.Bold)
        Public Shared POSReceiptTotalPriceFont As New Font("Tahoma", 10, FontStyle.Bold)
        Public Shared POSReceiptCashChangeFont As New Font("Tahoma", 9)
        Public Shared POSReceiptTimeInOutFont As New Font("Tahoma", 8)
        Public Shared POSReceiptTimeInOutAtFooterFont As New Font("Tahoma", 8)
        Public Shared POSReceiptNextNoLine As Decimal = 1
        Public Shared POSPrintQRConfig As New PrintQRConfig

        ' OPOS receipt printer
        Public Shared OPOSReceiptPrinter As New OPOSPrinter
        Public Shared OPOSPrinterCodePage As Integer
        ''' <summary>File the stand-in OPOS printer appends its output to ("" = no printer).</summary>
        Public Shared OPOSPrinterOutputFile As String = ""
        Public Shared POSProfileXMLFile As String = ""

        ''' <summary>The POS log written by WriteDataToLogFile.</summary>
        Public Shared POSLogFile As String = Path.Combine(Path.GetTempPath(), "POSPrintReceipt.log")

        ''' <summary>One default row (0 / "") of a new table with these comma-separated columns.</summary>
        Private Shared Function DefaultRow(intColumns As String, Optional decimalColumns As String = "", Optional stringColumns As String = "") As DataRow
            Dim table As New DataTable
            For Each spec In {Tuple.Create(intColumns, GetType(Integer)), Tuple.Create(decimalColumns, GetType(Decimal)), Tuple.Create(stringColumns, GetType(String))}
                For Each name As String In spec.Item1.Split(","c)
                    If name <> "" Then table.Columns.Add(name, spec.Item2).DefaultValue = If(spec.Item2 Is GetType(String), CObj(""), Convert.ChangeType(0, spec.Item2))
                Next
            Next
            Dim row As DataRow = table.NewRow()
            table.Rows.Add(row)
            Return row
        End Function

        Private Shared Function NewProgramPropertyTable() As DataTable
            Dim table As New DataTable
            table.Columns.Add("PropertyID", GetType(Integer))
            table.Columns.Add("ProgramTypeID", GetType(Integer))
            table.Columns.Add("PropertyValue", GetType(Integer))
            table.Columns.Add("PropertyTextValue", GetType(String))
            Return table
        End Function

        Public Shared Function GetHeaderLogoDataFromArrayList(saleMode As Integer) As POSTypeClass.HeaderLogo_Data
            For Each logo As POSTypeClass.HeaderLogo_Data In POSHeaderLogoData
                If logo.SaleMode = saleMode Then Return logo
            Next
            Return New POSTypeClass.HeaderLogo_Data
        End Function

        ''' <summary>The header/footer line ready to print: {ComputerName} becomes the computer's name, {Date} the current POS date.</summary>
        Public Shared Function RetrieveReceiptHeaderOrFooterString(db As CDBUtil, cn As MySqlConnection, textInLine As String, rComputer As DataRow) As String
            Return textInLine.Replace("{ComputerName}", rComputer("ComputerName").ToString()) _
                             .Replace("{Date}", POSCurrentDate.ToString(StringFormat_PrintReceiptDate))
        End Function

        Public Shared Sub WriteDataToLogFile(text As String, Optional detail As String = "")
            File.AppendAllText(POSLogFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & If(detail = "", "", " " & detail) & Environment.NewLine)
        End Sub

        ''' <summary>The price with the currency's short name (CurrencyShortName, else CurrencyName) in front, e.g. "USD 12.50".</summary>
        Public Shared Function Currency_DisplayCurrencyPriceString(price As Decimal, dtCurrency As DataTable, rCurrency As DataRow) As String
            Dim nameColumn As String = If(dtCurrency.Columns.Contains("CurrencyShortName"), "CurrencyShortName", "CurrencyName")
            Return (rCurrency(nameColumn).ToString() & " " & Format(price, StringFormat_Price)).Trim()
        End Function

        Public Shared Function ConvertCurrencyToMainCurrency(fromCurrencyPrice As Decimal, exchangeRate As Decimal, mainCurrencyRatio As Decimal) As Decimal
            Return fromCurrencyPrice * exchangeRate / mainCurrencyRatio
        End Function

        Public Shared Function ConvertMainCurrencyToOtherCurrency(mainPrice As Decimal, exchangeRate As Decimal, mainCurrencyRatio As Decimal) As Decimal
            Return mainPrice * mainCurrencyRatio / exchangeRate
        End Function

        Public Shared Function PMS_IsPaymentChargeToRoom(payTypeID As Integer) As Boolean
            Return POSHasPMSHotelSystem AndAlso payTypeID = POSTypeClass.PayTypes.ChargeToHotel
        End Function

        Public Shared Function CMCPMS_IsPaymentChargeToRoom(payTypeID As Integer) As Boolean
            Return POSHasComanchePMSHotelSystem AndAlso payTypeID = POSTypeClass.PayTypes.ChargeToHotel
        End Function

        ''' <summary>Opens, claims and enables a new OPOSReceiptPrinter writing to OPOSPrinterOutputFile; throws when that file cannot be opened
        ''' (the printer then stays unclaimed, ResultCode 111). The OPOS profile file names the device on a shop PC and is not used here.</summary>
        Public Shared Sub InitialOPOSReceiptPrinter(profileXmlFile As String)
            OPOSReceiptPrinter = New OPOSPrinter With {.OutputFile = OPOSPrinterOutputFile, .ResultCode = 111}
            If OPOSPrinterOutputFile = "" Then Return
            File.AppendAllText(OPOSPrinterOutputFile, "")
            OPOSReceiptPrinter.Claimed = True
            OPOSReceiptPrinter.DeviceEnabled = True
            OPOSReceiptPrinter.ResultCode = 0
        End Sub

    End Class

    Public Class LoyaltyFeatureProperty
        Public HasLoyaltyFeature As Boolean
    End Class

    Public Class StaffData
        Public szStaffCode As String = ""
        Public szStaffFirstName As String = ""
    End Class

    Public Class ExportToOtherSystemConfig
        Public ExportForSystemType As POSTypeClass.ExportDataToOtherSystemType
    End Class

    Public Class ConvertNPromoToBonusProductConfig
        Public ConvertNPromotionID As Integer() = New Integer() {}
    End Class

    Public Class PrepaidConfig
        Public SelectTopupReceiptWhenPayment As Boolean
    End Class

    Public Class ExchangeConfig
        Public PrintExchangeRateInBillDetail As Boolean
        Public PrintTotalPriceInReceipt As Boolean
    End Class

    ''' <summary>Receipt printer queue and paper (mm).</summary>
    Public Class ReceiptPrinterSetting
        Public PrinterName As String
        Public PaperWidth As Integer
        Public MarginLeft As Integer
    End Class

    Public Class PrintQRConfig
        Public QRScale As Integer = 4
        ''' <summary>0 = version chosen automatically.</summary>
        Public QRVersion As Integer = 0
    End Class

    ''' <summary>Plain stand-in for the OPOS POSPrinter control of a shop PC: printed text is appended to OutputFile.</summary>
    Public Class OPOSPrinter
        Public Claimed As Boolean
        Public DeviceEnabled As Boolean
        Public AsyncMode As Boolean
        Public ResultCode As Integer
        Public ResultCodeExtended As Integer
        Public RecLineChars As Integer = 42
        Public OutputFile As String

        ''' <summary>
        ''' In this stub both arguments are ignored, nothing is buffered and 0 is returned. The OPOS
        ''' POSPrinter's TransactionPrint instead starts buffering output for the station when asked
        ''' for transaction mode, and prints the buffer when asked for normal mode. Here PrintNormal
        ''' writes its text at once.
        ''' </summary>
        Public Function TransactionPrint(station As Integer, control As Integer) As Integer
            Return 0
        End Function

        ''' <summary>
        ''' In this stub data is appended to OutputFile as given and 0 is always returned. The
        ''' station is ignored, Claimed and DeviceEnabled are not checked, ResultCode is left
        ''' unchanged, and escape sequences in data are written as plain text. The OPOS POSPrinter
        ''' interprets those sequences as print commands and returns an error code when the device
        ''' is not claimed or not enabled.
        ''' </summary>
        Public Function PrintNormal(station As Integer, data As String) As Integer
            File.AppendAllText(OutputFile, data, New UTF8Encoding(False))
            Return 0
        End Function
    End Class

    Public Class POSLanguageFunction
        Public Shared POSLangID As Integer = 1

        ''' <summary>No translation data ships: the default text is the text.</summary>
        Public Shared Function GetLanguageText(groupID As Integer, textID As Integer, defaultText As String) As String
            Return defaultText
        End Function
    End Class

End Namespace
