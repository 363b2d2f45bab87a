Imports POSTypeClass

''' <summary>Bill jobs on the open transaction of data/bill.sql.</summary>
Public Class BillTests
    Inherits JobTestBase

    ''' <summary>
    ''' Builds transaction 2001 on computer 1 at table 5, with NoPrintBillDetail 2 and 3 products
    ''' totalling 150. Each test gets a fresh instance, so one test's changes cannot leak into
    ''' another.
    ''' </summary>
    Private Shared Function OpenTransaction() As Data_TransactionDetail
        Dim trans As New Data_TransactionDetail With {.TransactionID = 2001, .ComputerID = 1, .SaleMode = 1, .TableID = 5, .NoPrintBillDetail = 2,
            .OpenTime = #12/15/2026 6:00:00 PM#, .SaleDate = #12/15/2026#}
        trans.TransactionSummary.fGrandTotalPrice = 150
        trans.TransactionSummary.fSubTotalPrice = 150
        trans.TransactionSummary.fTotalProductAmount = 3
        Return trans
    End Function

    Public Sub New()
        ' Reseeds the database from bill.sql in the constructor, and xUnit creates a new class
        ' instance for every test, so each test starts from the same rows.
        Seed(Conn, "bill.sql")
    End Sub

    <Fact>
    Public Sub BillDetailPrintsProductsTotalAndPrintNumberAndCountsThePrint()
        Dim docs = PrintedDocuments(Sub() Receipt.PrintBillDetail(OpenTransaction(), 1, "T5", 3, 2, "S009", "Boon", #12/15/2026#, 1))
        AssertInOrder(Assert.Single(docs).Value, "Print No. 2 By S009 Boon", "No Customer : 3", "Latte", "60.00", "Croissant", "2", "90.00", "150.00")
        ' After this single print, the NoPrintBill values across the transaction's order rows are
        ' expected to sum to 4.
        Assert.Equal(4, Count("SELECT SUM(NoPrintBill) FROM OrderDetailFront WHERE TransactionID = 2001"))
    End Sub

    <Fact>
    Public Sub GuestCountAtTheRightOfTheTableLineKeepsTheNextLinesBelowAndIsLeftOutWhenSuppressed()
        ' Receipt format "4", combined with the ForThemeTwo interface, selects the layout that
        ' puts the guest count beside the table line.
        SetProgramProperty(pRoMiSeProgramProperty.ProgramPropertyEnum.ReceiptFormatSetting, 0, "4")
        FrontUtil.clsUtilData.POSCurrentInterface = ShopType.ForThemeTwo
        Dim rightSide As New POSReceipt(New POSMySQL.POSControl.CDBUtil, Conn)
        Dim text = Assert.Single(PrintedDocuments(Sub() rightSide.PrintBillDetail(OpenTransaction(), 1, "T5", 3, 2, "S009", "Boon", #12/15/2026#, 1))).Value
        ' Trimming lines and dropping blank ones lets the regex below match only the table line's
        ' content, whatever the margins or blank rows.
        Dim lines = text.Split(ControlChars.Lf).Where(Function(l) l.Trim() <> "").Select(Function(l) l.Trim()).ToList()
        Dim tableLine = lines.FindIndex(Function(l) l.StartsWith("TABLE T5"))
        ' One or more spaces separate the two texts, so both must sit on the same printed line.
        Assert.Matches("^TABLE T5 +No Customer: 3$", lines(tableLine))
        AssertInOrder(String.Join(vbLf, lines.Skip(tableLine)), "Latte", "Croissant", "150.00")

        ' A guest count of -1 suppresses the customer text, while the table label still prints.
        Dim suppressed = Assert.Single(PrintedDocuments(Sub() rightSide.PrintBillDetail(OpenTransaction(), 1, "T5", -1, 2, "S009", "Boon", #12/15/2026#, 1))).Value
        Assert.Contains("TABLE T5", suppressed)
        Assert.DoesNotContain("No Customer", suppressed)
    End Sub

    <Fact>
    Public Sub BillLinesComeBackWithoutPrinting()
        Dim lines As List(Of PrintReceiptOrder_Data) = Nothing
        ' The lines come back through the ByRef argument, and the empty document list shows that
        ' nothing was printed.
        Dim docs = PrintedDocuments(Sub() Assert.True(Receipt.RetreivePrintBillDetailList(OpenTransaction(), 1, "T5", 3, 2, "S009", "Boon", #12/15/2026#, 1, lines)))
        Assert.Empty(docs)
        Assert.Contains(lines, Function(l) l.LeftText = "Latte")
        Assert.Contains(lines, Function(l) l.RightText = "150.00")
    End Sub

    <Fact>
    Public Sub CancelBillSlipPrintsUnderTheAuthorizingStaff()
        Dim authorize As New Data_POSAuthorize With {.AuthorizeStaffCode = "S007", .AuthorizeStaffFirstName = "Anong", .AllReasonText = "Wrong table"}
        Dim docs = PrintedDocuments(Sub() Receipt.PrintCancelBillDetail(OpenTransaction(), 1, "T5", 3, 2, authorize, #12/15/2026#, 1))
        ' The authorizing staff, not the bill's own staff, appears in the By line.
        AssertInOrder(Assert.Single(docs).Value, "By S007 Anong", "Latte", "Croissant", "150.00")
    End Sub

End Class
