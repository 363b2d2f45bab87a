Imports System.IO

''' <summary>Reprint of the whole transaction, void and cancel receipts, and the EJournal, on the sale of data/sale.sql.</summary>
Public Class EJournalTests
    Inherits JobTestBase

    ''' <summary>
    ''' Every test here starts from the paid sale of sale.sql with program property 73 set to 1.
    ''' SaleReceiptTests shows that nothing reaches the EJournal tables without this property, so
    ''' the void and cancel tests depend on it.
    ''' </summary>
    Public Sub New()
        Seed(Conn, "sale.sql")
        SetProgramProperty(73, 1)
    End Sub

    ''' <summary>
    ''' Counts the stored lines of transaction 1001 on computer 1 for one receipt type. Type 0 is
    ''' used after a recreate, 2 after a void and 5 after a cancel for a full tax invoice, so each
    ''' count isolates the rows one call wrote.
    ''' </summary>
    Private Function Stored(printReceiptType As Integer) As Integer
        Return Count("SELECT COUNT(*) FROM EPrintReceiptDetail WHERE TransactionID = 1001 AND ComputerID = 1 AND PrintReceiptType = " & printReceiptType)
    End Function

    <Fact>
    Public Sub ReprintOfTheWholeTransactionPrintsAndSavesNothing()
        ' Storing is switched on by the constructor, yet reprinting the whole transaction must
        ' give exactly one document and leave both EJournal tables empty.
        Dim docs = PrintedDocuments(Sub() Receipt.RePrintReceiptForAllTransaction(1001, 1, "INV2612/000015", 1, 1, 1))
        AssertInOrder(Assert.Single(docs).Value, "Blue Lotus Cafe", "INV2612/000015", "Latte", "205.00")
        Assert.Equal(0, Count("SELECT COUNT(*) FROM EPrintReceiptDetail") + Count("SELECT COUNT(*) FROM EPrintReceiptPrintTime"))
    End Sub

    <Fact>
    Public Sub ReprintGoesToThePrinterOfThePaymentsReceiptForm()
        ' Pointing pay type 1 at printer ID 2 must move the reprint from the default queue to the
        ' one named "CopyPrinter", so the reprint takes its printer from the payment's PayType
        ' row.
        Execute("UPDATE PayType SET OtherReceiptPrinterID = 2 WHERE TypeID = 1")
        Dim docs = PrintedDocuments(Sub() Receipt.RePrintTransactionReceipt(1001, 1, "INV2612/000015", 1, 1, 1))
        Assert.Equal("CopyPrinter", Assert.Single(docs).Key)
    End Sub

    <Fact>
    Public Sub ReCreateEJournalStoresTheReceiptInPlaceOfTheOldWithoutPrinting()
        ' ejournal.sql puts earlier stored rows in place. Afterwards there is no redeem slip line,
        ' exactly one Espresso line and none of the seeded font rows, so the recreate replaces the
        ' old rows instead of adding to them.
        Seed(Conn, "ejournal.sql")
        Dim docs = PrintedDocuments(Sub() Receipt.ReCreateEJournalFromReceipt(1001, 1, "INV2612/000015", 1, 1, 1))
        Assert.Empty(docs)
        Dim lines = Stored(0)
        Assert.Equal(0, Count("SELECT COUNT(*) FROM EPrintReceiptDetail WHERE CenterText = 'Redeem slip'"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM EPrintReceiptDetail WHERE LeftText = 'Espresso'"))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM EPrintReceiptDetailFontType WHERE FontName LIKE 'Kinnari%'"))
        Assert.True(Count("SELECT COUNT(*) FROM EPrintReceiptDetailFontType WHERE FontType = 1") = 1)
        ' A second recreate must leave the line count unchanged, so repeated calls do not pile up
        ' rows.
        Receipt.ReCreateEJournalFromReceipt(1001, 1, "INV2612/000015", 1, 1, 1)
        Assert.Equal(lines, Stored(0))
    End Sub

    <Fact>
    Public Sub VoidReceiptPrintsVoidHeaderReasonAndStaffAndMarksTheEJournal()
        ' The EJournal row must exist before the void, because the void sets IsVoid on that row
        ' and stores its own type 2 lines.
        Receipt.ReCreateEJournalFromReceipt(1001, 1, "INV2612/000015", 1, 1, 1)
        Seed(Conn, "void.sql")
        Dim docs = PrintedDocuments(Sub() Receipt.PrintVoidTransactionReceipt(1001, 1, "INV2612/000015", 1, 1))
        AssertInOrder(Assert.Single(docs).Value, "ยกเลิกใบเสร็จ", "S009 Boon", "Customer changed order", "Blue Lotus Cafe", "Latte", "205.00")
        Assert.Equal(1, Count("SELECT IsVoid FROM EPrintReceiptTransactionDetail WHERE TransactionID = 1001"))
        Assert.True(Stored(2) > 0)
    End Sub

    <Fact>
    Public Sub CancelReceiptForFullTaxPrintsOnlyWhenAskedAndIsRecordedEitherWay()
        Receipt.ReCreateEJournalFromReceipt(1001, 1, "INV2612/000015", 1, 1, 1)
        ' With False nothing is printed, but the cancel flag and the type 5 lines are still
        ' stored.
        Assert.Empty(PrintedDocuments(Sub() Receipt.PrintCancelReceiptForCreateNewFullTax(1001, 1, "INV2612/000015", False)))
        Assert.Equal(1, Count("SELECT IsCancelForCreateFullTax FROM EPrintReceiptTransactionDetail WHERE TransactionID = 1001"))
        Dim lines = Stored(5)
        Assert.True(lines > 0)

        ' Printing with True afterwards must store no further lines. The staff line comes from the
        ' base class's current staff, not from the void data.
        Dim docs = PrintedDocuments(Sub() Receipt.PrintCancelReceiptForCreateNewFullTax(1001, 1, "INV2612/000015", True))
        AssertInOrder(Assert.Single(docs).Value, "ยกเลิกเพื่อออกแบบเต็มรูป", "S007 Anong", "Blue Lotus Cafe", "205.00")
        Assert.Equal(lines, Stored(5))
    End Sub

    <Fact>
    Public Sub CancelReceiptOfAnUnknownTransactionFails()
        ' Transaction 9999 is not in sale.sql; any exception type is accepted.
        Assert.ThrowsAny(Of Exception)(Sub() Receipt.PrintCancelReceiptForCreateNewFullTax(9999, 1, "", True))
    End Sub

    <Fact>
    Public Sub StoredReceiptsPrintNoCopyTimesInOrderWithTheirFontsAndLogo()
        Seed(Conn, "ejournal.sql")
        ' A solid black 200 by 60 PNG is written under the temp folder, and that folder is what
        ' gets passed to the print call.
        Dim folder = Path.Combine(Path.GetTempPath(), "posreceipt-logo")
        Directory.CreateDirectory(folder)
        Using logo As New Bitmap(200, 60)
            Graphics.FromImage(logo).FillRectangle(Brushes.Black, 0, 0, 200, 60)
            logo.Save(Path.Combine(folder, "logo.png"), Imaging.ImageFormat.Png)
        End Using

        ' The last argument asks for 2 copies. The 4 documents are 2 stored receipts times 2
        ' copies, printed receipt by receipt in each copy: even indexes are the sale receipt and
        ' odd indexes are the redeem slip.
        Dim docs = PrintedDocuments(Sub() Receipt.PrintTransactionFromEJournal(1001, 1, 0, 0, folder, 2))
        Assert.Equal(4, docs.Count)
        For copy = 0 To 1
            AssertInOrder(docs(copy * 2).Value, "Blue Lotus Cafe", "Latte", "120.00")
            AssertInOrder(docs(copy * 2 + 1).Value, "Redeem slip", "Points", "50")
        Next
        ' Every one of the four newest PDFs must embed the stored font, and at least one must hold
        ' the logo image.
        Dim pdfs = NewestPdfs(4)
        Assert.All(pdfs, Sub(f) Assert.Contains("Kinnari", RunTool("pdffonts", """" & f & """")))
        Assert.Contains(pdfs, Function(f) RunTool("pdfimages", "-list """ & f & """").Contains("image"))
    End Sub

    <Fact>
    Public Sub MissingEJournalFontFallsBackToTheShopFontAndNothingStoredPrintsNoText()
        Seed(Conn, "ejournal.sql")
        ' With every font row deleted, printing falls back to the shop font, so the newest PDF
        ' lists no stored font.
        Execute("DELETE FROM EPrintReceiptDetailFontType")
        Dim docs = PrintedDocuments(Sub() Receipt.PrintTransactionFromEJournal(1001, 1, 0, 0, "", 1))
        Assert.Equal(2, docs.Count)
        Assert.DoesNotContain("Kinnari", RunTool("pdffonts", """" & NewestPdfs(1).Single() & """"))

        ' With 9 instead of 0 as the fourth argument, every document must be blank. Assert.All
        ' also passes when no document is printed at all.
        Dim empty = PrintedDocuments(Sub() Receipt.PrintTransactionFromEJournal(1001, 1, 0, 9, "", 1))
        Assert.All(empty, Sub(d) Assert.Equal("", d.Value.Trim()))
    End Sub

End Class
