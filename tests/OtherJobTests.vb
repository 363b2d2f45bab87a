Imports System.IO
Imports System.Text.RegularExpressions
Imports FrontUtil
Imports POSTypeClass

''' <summary>
''' The other jobs: queue ticket (data/queue.sql), reference slip and CRM activation (data/slips.sql),
''' deposit list, coupon, web order reference, data list, and receipts through the OPOS printer.
''' </summary>
Public Class OtherJobTests
    Inherits JobTestBase

    ''' <summary>
    ''' Two products fall on the first date, viewed by pickup date, and one falls on a later date
    ''' without that flag. The tests expect one heading per date, numbering that runs on across
    ''' headings (1, 2, 3) and 1500 printed with a thousands separator.
    ''' </summary>
    Private Shared Function DepositList() As List(Of Data_DepositProductDetailByDate)
        Return New List(Of Data_DepositProductDetailByDate) From {
            New Data_DepositProductDetailByDate With {.dViewDate = #12/20/2026#, .bViewByPickupDate = True, .szProductName = "Birthday cake", .fAmount = 1},
            New Data_DepositProductDetailByDate With {.dViewDate = #12/20/2026#, .bViewByPickupDate = True, .szProductName = "Croissant", .fAmount = 12},
            New Data_DepositProductDetailByDate With {.dViewDate = #12/21/2026#, .szProductName = "Latte", .fAmount = 1500}}
    End Function

    ''' <summary>The images of the newest printed PDF, as listed by pdfimages (one line each).</summary>
    Private Shared Function ImagesOfLastPdf() As String()
        ' The output is split on line feeds, empty lines are dropped, and the two header lines
        ' that pdfimages -list prints (column names and a dashed rule) are skipped. This leaves
        ' exactly one line per image.
        Return RunTool("pdfimages", "-list """ & NewestPdfs(1).Single() & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(2).ToArray()
    End Function

    ' ---- Queue ticket

    <Fact>
    Public Sub QueueTicketPrintsTheQueueRowBetweenHeaderAndFooterOnEachCopy()
        Seed(Conn, "queue.sql")
        ' A copy count of 2 gives two documents, and each must go to the default queue.
        Dim docs = PrintedDocuments(Sub() Receipt.PrintQueueCustomerRceipt(12, 1, 2, True))
        Assert.Equal(2, docs.Count)
        For Each doc In docs
            Assert.Equal("ReceiptPrinter", doc.Key)
            ' The newline after ": 2" pins the waiting count to exactly 2, so a larger count
            ' starting with 2 cannot match.
            AssertInOrder(doc.Value, "Queue ticket", "Test Shop", "A 12", "Somchai (4", "15/12/2026 12:10", ": 2" & vbLf, "Please wait for your call")
        Next
    End Sub

    <Fact>
    Public Sub WaitingCountLeavesOutServedLaterAndOtherDayQueuesAndIsNotPrintedAtZero()
        ' Queues that are served, that come later or that belong to another day are not counted.
        ' This leaves zero waiting, and the regex demands nothing but whitespace between the queue
        ' time and the footer, so no count line may print.
        Seed(Conn, "queue.sql")
        ' Before queue 10 there are only a served queue (9) and one of the day before (8).
        Dim text = PrintedDocuments(Sub() Receipt.PrintQueueCustomerRceipt(10, 1, 1, True)).Single().Value
        AssertInOrder(text, "A 10", "Anan (2")
        Assert.Matches("15/12/2026 11:50\s+Please wait for your call", text)
    End Sub

    <Fact>
    Public Sub QueueTicketReadsTheTableChosenAndPrintsNothingForAnUnknownQueue()
        ' With False the ticket is read from QueueCustomer. Queue 20 exists only there, so with
        ' True each document comes out blank.
        Seed(Conn, "queue.sql")
        ' Queue 20 is only in QueueCustomer: it has no group and no name, so the number and the customer count print.
        Dim back = PrintedDocuments(Sub() Receipt.PrintQueueCustomerRceipt(20, 1, 1, False)).Single().Value
        AssertInOrder(back, "Queue ticket", "Test Shop", " 5" & vbLf, ": 6 ", "14/12/2026 18:30", "Please wait for your call")
        Dim front = PrintedDocuments(Sub() Receipt.PrintQueueCustomerRceipt(20, 1, 1, True))
        Assert.All(front, Sub(doc) Assert.Equal("", doc.Value.Trim()))
    End Sub

    ' ---- Slips

    <Fact>
    Public Sub ReferenceSlipPrintsTableAndReferenceNumberOnEachCopy()
        Seed(Conn, "slips.sql")
        ' Each of the 2 copies must carry both the table line and the reference code.
        Dim docs = PrintedDocuments(Sub() Receipt.PrintTransactionReferenceNo(3001, 1, 2, True))
        Assert.Equal(2, docs.Count)
        Assert.All(docs, Sub(doc) AssertInOrder(doc.Value, "TABLE : T8", "Code = REF-3001"))
    End Sub

    <Fact>
    Public Sub DepositListPrintsTitleOneHeadingPerDateAndNumberedProducts()
        ' The month and year pattern must occur exactly twice, so dates print only in the two
        ' headings and never on product lines.
        Dim text = PrintedDocuments(Sub() Receipt.PrintDepositProductList(DepositList())).Single().Value
        AssertInOrder(text, "รายการ", "วันรับของ : 20/12/2026", "1. Birthday cake", "1", "2. Croissant", "12", "มัด", ": 21/12/2026", "3. Latte", "1,500")
        Assert.Equal(2, Regex.Matches(text, "/12/2026").Count)
    End Sub

    <Fact>
    Public Sub EmptyDepositListPrintsNothing()
        ' An empty list must yield no document or only blank ones.
        Dim docs = PrintedDocuments(Sub() Receipt.PrintDepositProductList(New List(Of Data_DepositProductDetailByDate)))
        Assert.All(docs, Sub(doc) Assert.Equal("", doc.Value.Trim()))
    End Sub

    <Fact>
    Public Sub CouponPrintsHeaderBarcodeImageAndFooter()
        ' The header lines and footer print as text, while the barcode value must appear as
        ' exactly one image in the PDF.
        Dim text = PrintedDocuments(Sub() Receipt.PrintCouponBarCodeToPrinter(New List(Of String) From {"Coupon", "Save 10%"}, "CP12345678", New List(Of String) From {"Valid until 31/12/2026"})).Single().Value
        AssertInOrder(text, "Coupon", "Save 10%", "Valid until 31/12/2026")
        Assert.Single(ImagesOfLastPdf())
    End Sub

    <Fact>
    Public Sub WebOrderReferencePrintsTableNameAndReference()
        Seed(Conn, "slips.sql")
        ' Table 8 in slips.sql is named T8, and that name heads the slip before the web order
        ' reference.
        Dim text = PrintedDocuments(Sub() Receipt.PrintOrderRefForWebAPIToPrinter(8, 1, "WEB-778")).Single().Value
        AssertInOrder(text, "Order Reference for T8", "WEB-778")
    End Sub

    <Fact>
    Public Sub CRMActivationPrintsMemberCodeAndPINUnderTheHeader()
        Seed(Conn, "slips.sql")
        Dim member As New CRMActivateMember_Data With {.MemberCode = "M0042", .PINCode = "9137"}
        Dim text = PrintedDocuments(Sub() Receipt.PrintCRMActivateMemberPrinter(member)).Single().Value
        AssertInOrder(text, "Member activation", "Code : M0042", "PIN : 9137", "Welcome to our club")
    End Sub

    ' ---- Data list

    <Fact>
    Public Sub DataListPrintsOnTheNamedQueueAtThePaperWidthAndRestoresThePrinterSettings()
        ' 288 px at 96 dpi is 76.2 mm: fitted to 36 mm paper it prints at 203 ppi.
        Dim imageFile = Path.Combine(Path.GetTempPath(), "datalist-image.png")
        ' 288 by 40 pixels at 96 dpi, with only the top half filled black; the resolution is set
        ' so the fitting below is exact.
        Using bmp As New Bitmap(288, 40, Imaging.PixelFormat.Format24bppRgb)
            bmp.SetResolution(96, 96)
            Using g = Graphics.FromImage(bmp)
                g.FillRectangle(Brushes.Black, 0, 0, 288, 20)
            End Using
            bmp.Save(imageFile, Imaging.ImageFormat.Png)
        End Using
        Dim lines As New List(Of PrintDataListToPrinter_Data) From {
            New PrintDataListToPrinter_Data With {.PrintLineType = PrintDataListToPrinter_Data.ReceiptLineType.Text, .LeftText = "Lucky draw"},
            New PrintDataListToPrinter_Data With {.PrintLineType = PrintDataListToPrinter_Data.ReceiptLineType.Image, .LeftText = imageFile}}
        ' errorText starts as "not set", so the check for "" proves the method clears it on
        ' success.
        Dim errorText As String = "not set", result As Boolean

        ' The queue is named directly and the paper is 36 mm wide instead of the shop's 72.
        Dim doc = PrintedDocuments(Sub() result = Receipt.PrintDataListToReceiptPrinter("CopyPrinter", False, lines, 36, errorText)).Single()

        Assert.True(result)
        Assert.Equal("", errorText)
        Assert.Equal("CopyPrinter", doc.Key)
        Assert.Contains("Lucky draw", doc.Value)
        ' In the pdfimages columns the line reads page 1, image 0, type image, 288 by 40 pixels,
        ' and 203 ppi each way. 288 pixels over 36 mm (1.417 inches) gives 203.2 ppi.
        Assert.Matches("^\s*1\s+0\s+image\s+288\s+40\s.*\s203\s+203\s", ImagesOfLastPdf().Single())
        ' The shared printer settings must be back at the base class values of 72 and 2 after the
        ' temporary 36 mm print.
        Assert.Equal(72, clsUtilData.POSReceiptPrinter.PaperWidth)
        Assert.Equal(2, clsUtilData.POSReceiptPrinter.MarginLeft)
    End Sub

    <Fact>
    Public Sub DataListLineTypesPrintRulesBarcodeQRCodeAndTheLinesAfterACut()
        ' Builds one line of the given type with only LeftText set.
        Dim line = Function(type As PrintDataListToPrinter_Data.ReceiptLineType, leftText As String) New PrintDataListToPrinter_Data With {.PrintLineType = type, .LeftText = leftText}
        Dim lines As New List(Of PrintDataListToPrinter_Data) From {
            line(PrintDataListToPrinter_Data.ReceiptLineType.Single, ""), line(PrintDataListToPrinter_Data.ReceiptLineType.Double, ""),
            line(PrintDataListToPrinter_Data.ReceiptLineType.BarCode, "8850001234567"), line(PrintDataListToPrinter_Data.ReceiptLineType.QRCode, "https://example.com/q"),
            line(PrintDataListToPrinter_Data.ReceiptLineType.Cut, ""), line(PrintDataListToPrinter_Data.ReceiptLineType.Text, "After the cut")}

        ' Single requires the text after Cut to stay in the same document. Rules print as runs of
        ' - and =, and the barcode and QR code must give exactly two images.
        Dim text = PrintedDocuments(Sub() Receipt.PrintDataListToReceiptPrinter("ReceiptPrinter", False, lines, 72, "")).Single().Value

        AssertInOrder(text, "-----", "=====", "After the cut")
        Assert.Equal(2, ImagesOfLastPdf().Length)
    End Sub

    ' ---- OPOS printer

    <Fact>
    Public Sub OPOSReceiptGoesToTheOPOSPrinterLineByLine()
        ' OPOS output goes to a fresh temp file, and the printer is set up before printing.
        clsUtilData.POSPrintReceiptFromOPOS = True
        clsUtilData.OPOSPrinterOutputFile = Path.GetTempFileName()
        clsUtilData.InitialOPOSReceiptPrinter("")

        ' When OPOS is used, nothing goes through PrintDocument.
        Assert.Empty(PrintedDocuments(Sub() Receipt.PrintDepositProductList(DepositList())))

        ' Runs of spaces are collapsed and lines trimmed, so column padding does not affect the
        ' comparison.
        Dim lines = File.ReadAllLines(clsUtilData.OPOSPrinterOutputFile).Select(Function(l) Regex.Replace(l.Trim(), " +", " "))
        ' A rule of 42 = signs separates the date groups, and three blank lines come before the
        ' cut marker at the end.
        Assert.Equal({"รายการต่าง ๆ ที่มีการมัดจำไว้", "วันรับของ : 20/12/2026", "1. Birthday cake 1", "2. Croissant 12", New String("="c, 42),
                      "วันที่มัดจำ : 21/12/2026", "3. Latte 1,500", "", "", "", "[CUT]"}, lines)
        Assert.Equal(0, Count("SELECT COUNT(*) FROM ErrorLog"))
    End Sub

    <Fact>
    Public Sub OPOSPrinterThatCannotBeMadeReadyIsLoggedAndTheReceiptPrintsThroughPrintDocument()
        ' No output file and an unset-up OPOSPrinter make the printer not ready. The receipt must
        ' then print through PrintDocument.
        clsUtilData.POSPrintReceiptFromOPOS = True
        clsUtilData.OPOSPrinterOutputFile = ""
        clsUtilData.OPOSReceiptPrinter = New OPOSPrinter

        Dim text = PrintedDocuments(Sub() Receipt.PrintDepositProductList(DepositList())).Single().Value

        AssertInOrder(text, "1. Birthday cake", "3. Latte")
        ' Exactly one ErrorLog row must match the claim status, result code and computer ID in
        ' this pattern.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM ErrorLog WHERE ErrorText LIKE 'Error At OPOSPrinter Check PrinterReadyToPrint. OPOSPrinter Claim Status = False.%ResultCode = 111.%ComputerID = 1'"))
    End Sub

End Class
