Imports FrontUtil
Imports POSTypeClass

''' <summary>The sale receipt and its reprint, on the paid sale of data/sale.sql.</summary>
Public Class SaleReceiptTests
    Inherits JobTestBase

    ''' <summary>
    ''' Storing in the EJournal stays off here unless a test sets property 73 itself.
    ''' </summary>
    Public Sub New()
        Seed(Conn, "sale.sql")
    End Sub

    ''' <summary>
    ''' Only the summary is set; item lines come from sale.sql. Retail 215 less discount 10 gives
    ''' 205, and 205 / 1.07 gives the VATable 191.59 plus VAT 13.41 at the shop's 7%.
    ''' </summary>
    Private Shared Function SaleTransaction() As Data_TransactionDetail
        Dim trans As New Data_TransactionDetail With {.TransactionID = 1001, .ComputerID = 1, .SaleMode = 1, .OpenTime = #12/15/2026 12:00:00 PM#, .SaleDate = #12/15/2026#}
        trans.TransactionSummary.fGrandTotalPrice = 205
        trans.TransactionSummary.fSubTotalPrice = 205
        trans.TransactionSummary.fDiscount_Summary = 10
        trans.TransactionSummary.fTotalProductAmount = 4
        trans.TransactionSummary.fTotalRetailPrice = 215
        trans.TransactionSummary.fTransactionVAT = 13.41D
        trans.TransactionSummary.fTransactionVATAble = 191.59D
        trans.TransactionSummary.TransactionProductVAT.fPriceIncludeVAT = 205
        Return trans
    End Function

    ' The cash payment as the POS program hands it over: 205 taken for the bill, 295 given back.
    Private Shared Function CashPayment(Optional otherReceiptPrinterID As Integer = 0) As Data_PaymentResult
        ' The receipt shows "Cash 500.00", which is the price of 205 plus the change of 295.
        Dim result As New Data_PaymentResult With {.szReceiptNo = "INV2612/000015", .iReceptDocType = 8, .dPaidTime = #12/15/2026 12:30:00 PM#}
        result.arrayTransactionPayment.Add(New PaymentDetail_Data With {.PayID = 1, .PayTypeID = 1, .PayPrice = 205, .CashChange = 295,
            .IsDisplayCashChange = True, .PayTypeDisplayName = "Cash", .OtherReceiptPrinterID = otherReceiptPrinterID})
        Return result
    End Function

    Private Function PrintSale(noCopy As Integer, Optional payment As Data_PaymentResult = Nothing, Optional copyPrinters As String() = Nothing,
                               Optional receipt As POSReceipt = Nothing) As List(Of KeyValuePair(Of String, String))
        ' The optional receipt lets a test print through a POSReceipt built after changing
        ' settings. A new transaction is made for each call, and no copy printers becomes an empty
        ' array.
        Dim printer = If(receipt, Me.Receipt)
        Return PrintedDocuments(Sub() printer.PrintTransactionRceipt(SaleTransaction(), noCopy, If(payment, CashPayment()), "", 2, #12/15/2026#, 1,
                                                                      If(copyPrinters, New String() {}), SaleTransaction()))
    End Function

    <Fact>
    Public Sub SaleReceiptPrintsHeaderItemsTotalsVATPaymentAndFooter()
        Dim docs = PrintSale(1)
        Assert.Equal("ReceiptPrinter", Assert.Single(docs).Key)
        ' Fixes the section order: header, tax ID, receipt number, staff, customer count, items
        ' with quantity and price, discount, total, cash and change, VAT block, footer, then the
        ' computer name.
        AssertInOrder(docs(0).Value, "Blue Lotus Cafe", "Tax ID 0105551234567", "INV2612/000015", "S007 Anong", "No Customer : 2",
                      "Latte", "2", "120.00", "Espresso", "1", "50.00", "Croissant", "1", "45.00", "-10.00", "205.00",
                      "Cash 500.00", "295.00", "VATable", "191.59", "VAT 7%", "13.41", "Thank you, come again", "Printed on POS-1")
    End Sub

    <Fact>
    Public Sub ShopReceiptFormatLeavesOutTheStaffCodeAndPrintsTheClosingComputer()
        Dim defaultText = Assert.Single(PrintSale(1)).Value
        Assert.Contains("CASHIER : S007 Anong", defaultText)
        Assert.DoesNotContain("POS:", defaultText)

        ' Codes of 1 at position 1 (NotPrintOrderStaffCode) and position 9
        ' (PrintCloseComputerName) in the order of ReceiptFormatTests. The test then prints
        ' through a POSReceipt made after this setting, not through Me.Receipt.
        SetProgramProperty(pRoMiSeProgramProperty.ProgramPropertyEnum.ReceiptFormatSetting, 0, "0,1,0,0,0,0,0,0,0,1")
        Dim formatted = Assert.Single(PrintSale(1, receipt:=New POSReceipt(New POSMySQL.POSControl.CDBUtil, Conn))).Value
        AssertInOrder(formatted, "CASHIER : Anong", "POS: POS-1")
        Assert.DoesNotContain("S007", formatted)
    End Sub

    <Fact>
    Public Sub CopiesPrintOnEveryCopyQueueAndCarryTheCopyNumber()
        Dim docs = PrintSale(2, copyPrinters:={"CopyPrinter"})
        ' Each copy goes first to the receipt printer and then to every copy printer. Only the
        ' second round starts with "Copy # 1", and every document carries the receipt number.
        Assert.Equal({"ReceiptPrinter", "CopyPrinter", "ReceiptPrinter", "CopyPrinter"}, docs.Select(Function(d) d.Key))
        Assert.DoesNotContain("Copy", docs(0).Value)
        Assert.StartsWith("Copy # 1", docs(2).Value.TrimStart())
        Assert.All(docs, Sub(d) Assert.Contains("INV2612/000015", d.Value))
    End Sub

    <Fact>
    Public Sub PaymentWithItsOwnReceiptPrinterPrintsOnThatQueue()
        ' Printer ID 2 resolves to the "CopyPrinter" queue, which replaces the default receipt
        ' printer.
        Dim docs = PrintSale(1, CashPayment(otherReceiptPrinterID:=2))
        Assert.Equal("CopyPrinter", Assert.Single(docs).Key)
    End Sub

    <Fact>
    Public Sub ShortReceiptTypeChoosesWhichReceiptsPrint()
        clsUtilData.POSPrintShortReceiptType = PrintShortReceiptType.OnlyPrintShortReceipt
        ' Even with 2 copies, only-short mode gives a single document that has the total but no
        ' item lines.
        Dim shortOnly = PrintSale(2)
        Dim shortText = Assert.Single(shortOnly).Value
        Assert.Contains("205.00", shortText)
        Assert.DoesNotContain("Espresso", shortText)

        clsUtilData.POSPrintShortReceiptType = PrintShortReceiptType.PrintNormalReceiptAndShortReceipt
        ' In both mode the normal receipt comes first, and the short receipt that follows has the
        ' same length as in only-short mode.
        Dim both = PrintSale(1)
        Assert.Equal(2, both.Count)
        Assert.Contains("Espresso", both(0).Value)
        Assert.Equal(shortText.Length, both(1).Value.Length)
    End Sub

    <Fact>
    Public Sub EJournalKeepsOneReceiptHoweverManyCopiesAndNoneWhenOff()
        ' Printing 2 copies with the property off stores nothing. With it on, 2 copies store one
        ' transaction row, one pair of receipt type and print number, and the shop name only once.
        PrintSale(2)
        Assert.Equal(0, Count("SELECT COUNT(*) FROM EPrintReceiptDetail"))

        SetProgramProperty(73, 1)
        PrintSale(2)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM EPrintReceiptTransactionDetail WHERE TransactionID = 1001 AND ComputerID = 1"))
        Assert.Equal(1, Count("SELECT COUNT(DISTINCT PrintReceiptType, PrintNo) FROM EPrintReceiptDetail WHERE TransactionID = 1001"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM EPrintReceiptDetail WHERE TransactionID = 1001 AND CenterText = 'Blue Lotus Cafe'"))
    End Sub

    <Fact>
    Public Sub LoyaltyRedemptionAddsTheRedeemSlip()
        ' The loyalty data adds a second document for the redeem slip, which holds the member
        ' number but no item lines.
        Seed(Conn, "loyalty.sql")
        clsUtilData.POSPTTProperty.HasLoyaltyFeature = True
        Dim docs = PrintSale(1)
        Assert.Equal(2, docs.Count)
        Assert.Contains("Espresso", docs(0).Value)
        Assert.Contains("7788", docs(1).Value)
        Assert.DoesNotContain("Espresso", docs(1).Value)
    End Sub

    <Fact>
    Public Sub SaleWithoutPaymentRowsPrintsNoPaymentLines()
        ' An empty payment list must still give the items, the total and the footer, with no cash
        ' line.
        Dim docs = PrintSale(1, New Data_PaymentResult With {.szReceiptNo = "INV2612/000015", .iReceptDocType = 8})
        Dim text = Assert.Single(docs).Value
        AssertInOrder(text, "Latte", "205.00", "Thank you, come again")
        Assert.DoesNotContain("Cash", text)
    End Sub

    ' A payment as the POS program hands it over, 205 paid by the pay type given.
    Private Shared Function OnePayment(payment As PaymentDetail_Data) As Data_PaymentResult
        Dim result As New Data_PaymentResult With {.szReceiptNo = "INV2612/000015", .iReceptDocType = 8, .dPaidTime = #12/15/2026 12:30:00 PM#}
        ' Sets PayID and PayPrice on the object passed in, so the caller's object is changed too.
        payment.PayID = 1
        payment.PayPrice = 205
        result.arrayTransactionPayment.Add(payment)
        Return result
    End Function

    <Fact>
    Public Sub VoucherWithoutItsOwnNumberIsNumberedFromItsHeader()
        ' The voucher number is built from the header and the voucher ID padded to six digits:
        ' "GV" and 42 give "GV/000042".
        Execute("INSERT INTO VoucherDetail (VoucherTypeID, VoucherTypeName, VoucherHeader) VALUES (3, 'Gift', 'GV')")
        Execute("INSERT INTO PayByVoucher (TransactionID, ComputerID, TypeID, VoucherTypeID, OriginalAmount, UsedAmount, VoucherID) VALUES (1001, 1, 5, 3, 100, 100, 42)")
        AssertInOrder(Assert.Single(PrintSale(1)).Value, "Latte", "GV/000042")
    End Sub

    <Fact>
    Public Sub ChangeOfAVoucherPaymentPrintsOnce()
        ' A change of 20 on a voucher payment must print once; 40.00 would show it counted twice.
        Dim text = Assert.Single(PrintSale(1, OnePayment(New PaymentDetail_Data With {.PayTypeID = 5, .CashChange = 20, .IsDisplayCashChange = True, .PayTypeDisplayName = "Voucher"}))).Value
        Assert.Contains("20.00", text)
        Assert.DoesNotContain("40.00", text)
    End Sub

    <Fact>
    Public Sub ForeignCashWithoutACurrencyRowStillPrints()
        clsUtilData.POSExchangeCurrncyFeature = True
        ' Currency 99 has no row, yet the receipt must still print through to the footer.
        Dim text = Assert.Single(PrintSale(1, OnePayment(New PaymentDetail_Data With {.PayTypeID = 1, .FromCurrencyID = 99, .FromCurrencyPrice = 6,
            .ExchangeRate = 34.17D, .MainCurrencyRatio = 1, .PayTypeDisplayName = "Cash"}))).Value
        AssertInOrder(text, "Latte", "205.00", "Thank you, come again")
    End Sub

    <Fact>
    Public Sub WirelessAccountsPrintEachWithItsOwnExpiryAsFarAsTheyLast()
        ' Both accounts last 60 minutes, matching DefaultMinute. Three accounts are asked for but
        ' only two exist, so two print with their own expiry and two order rows are recorded.
        Execute("INSERT INTO WirelessUserNamePassword (WirelessID, ProductLevelID, NoMinute, ExpireDateTime, UserName, NetPassword) VALUES " &
                "(1, 1, 60, '2027-01-10 10:00:00', 'guest1', 'pw1'), (2, 1, 60, '2027-02-20 20:00:00', 'guest2', 'pw2')")
        clsUtilData.POSHotspotWirelessFeature = True
        Dim wireless As New DataTable
        wireless.Columns.Add("MinimumPrice", GetType(Decimal))
        wireless.Columns.Add("DefaultMinute", GetType(Integer))
        clsUtilData.POSHotSpotWirelessProperty = wireless.Rows.Add(0, 60)
        Dim payment = CashPayment()
        payment.iNoPrintWirelessAccount = 3
        AssertInOrder(Assert.Single(PrintSale(1, payment)).Value, "guest1", "10/01/2027 10:00", "guest2", "20/02/2027 20:00")
        Assert.Equal(2, Count("SELECT COUNT(*) FROM WirelessOrderTransaction WHERE TransactionID = 1001"))
    End Sub

    <Fact>
    Public Sub NewGroupSummaryCountsEachLineOnceInTheGroupOfItsType()
        ' Groups 1 and 2 are of type 1 and group 3 is of type 2, and department D1 maps to groups
        ' 1 and 3. The expected summary counts 3 items and 170.00 (2 Latte at 120 plus 1 Espresso
        ' at 50) for Hot drinks, and 1 item and 45.00 for Pastry, with no Other line.
        Execute("INSERT INTO ProductNewGroup (ProductNewGroupID, ProductNewGroupName, ProductNewGroupOrdering, ProductNewGroupType) VALUES " &
                "(1, 'Hot drinks', 1, 1), (2, 'Pastry', 2, 1), (3, 'Breakfast', 3, 2)")
        Execute("INSERT INTO ProductNewGroupMapping (ProductDeptCode, ProductNewGroupID) VALUES ('D1', 1), ('D1', 3), ('D2', 2)")
        clsUtilData.POSMainSystemCompany = CType(5, MainSystemForCompany)
        clsUtilData.POSShopProperty("PrintSummaryProductGroupInBill") = 1
        Dim text = Assert.Single(PrintSale(1)).Value
        AssertInOrder(text, "Summary", "Hot drinks", "3", "170.00", "Pastry", "1", "45.00")
        Assert.DoesNotContain("Other", text)
    End Sub

    <Fact>
    Public Sub DeliveryAddressWithoutAreaAndAddressNameColumnsPrintsEachLineOnce()
        ' The two columns are dropped, so the delivery block must work without them. Finally adds
        ' them back even when an assertion fails.
        Execute("ALTER TABLE OrderTransactionDeliveryDetail DROP COLUMN DeliveryAddressArea, DROP COLUMN DeliveryAddressName")
        Try
            Execute("INSERT INTO OrderTransactionDeliveryDetail (TransactionID, ComputerID, DeliveryName, DeliveryAddress1, DeliveryAddress2) VALUES (1001, 1, 'Somchai', '12 Silom Road', 'Bang Rak')")
            clsUtilData.POSMainSystemCompany = MainSystemForCompany.CydenixFoodIndustry
            Dim trans = SaleTransaction()
            ' Sale mode 3 with this company setting prints the delivery block, with the name in
            ' capitals.
            trans.SaleMode = 3
            Dim text = Assert.Single(PrintedDocuments(Sub() Receipt.PrintTransactionRceipt(trans, 1, CashPayment(), "", 2, #12/15/2026#, 1, New String() {}, trans))).Value
            AssertInOrder(text, "SOMCHAI", "Street :", "12 Silom Road", "Bang Rak", "Rider :")
            ' Splitting on the address text and subtracting one counts how often it appears, which
            ' must be exactly once.
            Assert.Equal(1, text.Split({"Bang Rak"}, StringSplitOptions.None).Length - 1)
        Finally
            Execute("ALTER TABLE OrderTransactionDeliveryDetail ADD COLUMN DeliveryAddressName varchar(100) NULL AFTER DeliveryName, " &
                    "ADD COLUMN DeliveryAddressArea varchar(100) NULL AFTER DeliveryAddress2")
        End Try
    End Sub

    <Fact>
    Public Sub ReprintPrintsTheReceiptUnderItsReprintHeaderAndRecordsIt()
        SetProgramProperty(73, 1)
        ' The history row with staff ID 9 supplies the staff line under the reprint header, ahead
        ' of the receipt itself.
        Execute("INSERT INTO HistoryOfPrintBillDetail (TransactionID, ComputerID, FrontFunctionID, PrintStaffID, PrintDateTime) VALUES (1001, 1, 5, 9, '2026-12-15 14:00:00')")
        Dim docs = PrintedDocuments(Sub() Receipt.RePrintTransactionReceipt(1001, 1, "INV2612/000015", 1, 1, 1))
        AssertInOrder(Assert.Single(docs).Value, "พิมพ์ซ", "1", "S009 Boon", "Blue Lotus Cafe", "INV2612/000015", "Latte", "120.00", "205.00", "Thank you, come again")
        ' The reprint is recorded once in EPrintReceiptPrintTime as receipt type 1.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM EPrintReceiptPrintTime WHERE TransactionID = 1001 AND PrintReceiptType = 1"))
    End Sub

End Class
