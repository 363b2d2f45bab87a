' Turns the shared list arrayPOSReceiptData into a printed receipt, and appends signature, member
' and buffet end-time lines to that same list. Entries must be added before printing, because both
' print paths walk the whole list in order. The GDI page handler draws each entry in millimetres,
' moving a running Y position down the page and choosing a font from the entry's font type or from
' e-journal data. PrintReceiptFromOPOSPrinter sends the same entries to an OPOS receipt printer,
' but uses only some of each entry's fields. Flags such as bolIsPrintCopy, bolPrintFromEJournal
' and the survey index range are read from module state.
Imports System.Drawing

Imports FrontUtil.clsUtilData

Imports FrontUtil.POSLanguageFunction

Imports POSDBSQLFront.POSUtilSQL
Imports POSOPOSPrintUtil
Imports POSOPOSPrintUtil.ReceiptPrintUtil

Imports PrintUtilNET
Imports PrintUtilNET.PritUtilNET

Imports pRoMiSeUtil.pRoMiSeUtil

Imports FrontCenterObjectLib.FrontObjLib

Imports POSTypeClass

Partial Module POSPrintReceiptModule

    ''' <summary>
    ''' Draws every list entry onto one page, because HasMorePages is never set and the page ends
    ''' after this call. Each entry either moves currentYPosition down itself or leaves it in place,
    ''' so later entries can share a baseline.
    ''' </summary>
    Private Sub pdocReceiptInvoice_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdocReceiptInvoice.PrintPage
        Dim paperWidth As Integer = POSReceiptPrinter.PaperWidth
        Dim leftMarginPosition As Integer = POSReceiptPrinter.MarginLeft
        ' The right edge is the left margin plus the paper width, for example 2 + 72 = 74 mm once
        ' PageUnit is set to millimetres below.
        Dim rightMarginPosition As Integer = leftMarginPosition + paperWidth
        Dim leftPosition As Integer
        Dim rightPosition As Integer

        ' Y starts at the top of the page. Only the calls whose result is assigned back to
        ' currentYPosition move output down.
        Dim currentYPosition As Single = 0
        Dim currentFont As Font

        Dim currentPrintOrderData As PrintReceiptOrder_Data


        If pdocReceiptInvoice.DefaultPageSettings.Landscape Then
            pdocReceiptInvoice.DefaultPageSettings.Landscape = False
        End If

        Try
            ' From here on, margins, entry positions and image widths are all treated as
            ' millimetres.
            e.Graphics.PageUnit = GraphicsUnit.Millimeter
            ' The counter is Int16, so the list must stay below 32,768 entries or the loop counter
            ' overflows.
            Dim i As Int16

            Dim isCopyRowNotAllowedPrint As Boolean
            For i = 0 To arrayPOSReceiptData.Count - 1
                isCopyRowNotAllowedPrint = False
                ' Survey rows are skipped only on copies, and only when both bounds are set (not
                ' -1). The range is inclusive, so a start of 10 and an end of 14 skips rows 10
                ' through 14.
                If bolIsPrintCopy Then
                    If startQRSurveyIndex <> -1 And endQRSurveyIndex <> -1 Then
                        'role for survey only
                        'not print survey because it will print QR Code instead
                        If i >= startQRSurveyIndex And i <= endQRSurveyIndex Then
                            isCopyRowNotAllowedPrint = True
                        End If
                    End If
                End If
                If Not isCopyRowNotAllowedPrint Then
                    currentPrintOrderData = arrayPOSReceiptData.Item(i)
                    ' A start or end position of zero or less falls back to the page margin. For
                    ' example, StartPosition 0 with EndPosition 50 draws between 2 mm and 50 mm.
                    If currentPrintOrderData.StartPosition <= 0 Then
                        leftPosition = leftMarginPosition
                    Else
                        leftPosition = currentPrintOrderData.StartPosition
                    End If
                    If currentPrintOrderData.EndPosition <= 0 Then
                        rightPosition = rightMarginPosition
                    Else
                        rightPosition = currentPrintOrderData.EndPosition
                    End If

                    Dim isFoundFontFromEJournalData As Boolean = False
                    currentFont = POSReceiptProductAndPaymentFont
                    ' On an e-journal reprint, the font comes from the first
                    ' dtFontTypeFromEJournal row whose FontType matches this entry and whose
                    ' FontName is not null. If no such row exists, the config mapping below is
                    ' used instead.
                    If bolPrintFromEJournal Then
                        If dtFontTypeFromEJournal.Rows.Count <> 0 Then
                            Dim dataRowResult() As DataRow
                            ' FontType is concatenated into the DataTable filter expression, so it
                            ' must render as a valid literal for that column.
                            dataRowResult = dtFontTypeFromEJournal.Select("FontType = " & currentPrintOrderData.FontType)
                            If dataRowResult.Length <> 0 Then
                                If Not IsDBNull(dataRowResult(0).Item("FontName")) Then
                                    currentFont = pRoMiSeUtil.pRoMiSeUtil.FontFromRegistry((dataRowResult(0).Item("FontName")))
                                    isFoundFontFromEJournalData = True
                                End If
                            End If
                        End If

                    End If
                    ' Maps font type to a configured font. Type 0 prefers the entry's own
                    ' DefaultFont, and any unlisted type falls back to the product-and-payment
                    ' font.
                    If Not isFoundFontFromEJournalData Then
                        'not found font
                        'find font from config
                        Select Case currentPrintOrderData.FontType
                            Case 0
                                'Default Font depend as line type
                                If currentPrintOrderData.DefaultFont IsNot Nothing Then
                                    currentFont = currentPrintOrderData.DefaultFont
                                Else
                                    currentFont = POSReceiptProductAndPaymentFont
                                End If
                            Case 1
                                currentFont = POSReceiptFirstLineHeaderFont
                            Case 2
                                currentFont = POSReceiptOtherLineHeaderFont
                            Case 3
                                currentFont = POSReceiptFooterFont
                            Case 4
                                currentFont = POSReceiptDetailFont
                            Case 5
                                currentFont = POSReceiptProductAndPaymentFont
                            Case 8
                                currentFont = POSReceiptCashChangeFont
                            Case 6
                                currentFont = POSReceiptTableNoFont
                            Case 7
                                currentFont = POSReceiptTotalPriceFont
                            Case 9
                                currentFont = POSReceiptTimeInOutFont
                            Case 10
                                currentFont = POSReceiptTimeInOutAtFooterFont
                            Case Else

                                currentFont = POSReceiptProductAndPaymentFont
                        End Select
                    End If
                    ' Types 1, 2, 3, 5, 11 and 13 advance Y only when NoNewLineAfterPrint is
                    ' BreakLine, so two entries can print on one row. The other types get the new
                    ' Y back from their helper and always move down.
                    Select Case currentPrintOrderData.LineType
                        Case 1 'left
                            PritUtilNET.PrintLeft(e.Graphics, currentFont, currentPrintOrderData.LeftText, leftPosition, currentYPosition)
                            ' Underlining draws a second string from UnderLineText at the same
                            ' spot. On this path, only left and right lines honour IsUnderLine.
                            If currentPrintOrderData.IsUnderLine Then PritUtilNET.PrintLeft(e.Graphics, currentFont, PritUtilNET.UnderLineText(e.Graphics, currentFont, currentPrintOrderData.LeftText), leftPosition, currentYPosition, Brushes.Black)
                            If currentPrintOrderData.NoNewLineAfterPrint = PrintReceiptOrder_Data.NewLineAfterPrintType.BreakLine Then currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                        Case 2 'right
                            PritUtilNET.PrintRight(e.Graphics, currentFont, currentPrintOrderData.RightText, rightPosition, currentYPosition)
                            If currentPrintOrderData.IsUnderLine Then PritUtilNET.PrintRight(e.Graphics, currentFont, PritUtilNET.UnderLineText(e.Graphics, currentFont, currentPrintOrderData.RightText), rightPosition, currentYPosition, Brushes.Black)
                            If currentPrintOrderData.NoNewLineAfterPrint = PrintReceiptOrder_Data.NewLineAfterPrintType.BreakLine Then currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                        Case 3 'center
                            PritUtilNET.PrintInCenter(e.Graphics, currentFont, currentPrintOrderData.CenterText, leftPosition, rightPosition, currentYPosition)
                            If currentPrintOrderData.NoNewLineAfterPrint = PrintReceiptOrder_Data.NewLineAfterPrintType.BreakLine Then currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                        Case 4 '3 column left cut off at page width
                            currentYPosition = PritUtilNET.PrintIn3ColumnLeftAcrossPage(e.Graphics, currentFont, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition, Brushes.Black, 0, POSReceiptNextNoLine)
                        Case 13 ' 3 Column 
                            PritUtilNET.PrintIn3ColumnAmountFirst(e.Graphics, currentFont, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition)
                            If currentPrintOrderData.NoNewLineAfterPrint = PrintReceiptOrder_Data.NewLineAfterPrintType.BreakLine Then currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                        Case 19 ' 2 Column left and right cut off at page width
                            ' Type 19 calls the same helper as type 18 below but adds a trailing
                            ' True.
                            currentYPosition = PritUtilNET.PrintLeftRightAcrossPage(e.Graphics, currentFont, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition, Brushes.Black, 0, POSReceiptNextNoLine, True)
                        Case 12 ' 4 Column Amount First amount cut off accross
                            currentYPosition = PritUtilNET.PrintIn4ColumnAmountFirstFullName(e.Graphics, currentFont, currentPrintOrderData.NameText, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition, Brushes.Black, 0, POSReceiptNextNoLine)
                        Case 11 ' 4 Column Amount First 
                            PritUtilNET.PrintIn4Column(e.Graphics, currentFont, currentPrintOrderData.NameText, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition)
                            If currentPrintOrderData.NoNewLineAfterPrint = PrintReceiptOrder_Data.NewLineAfterPrintType.BreakLine Then
                                currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                            End If
                        Case 5 '2 column leftRight
                            PritUtilNET.PrintLeftRight(e.Graphics, currentFont, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition)
                            If currentPrintOrderData.NoNewLineAfterPrint = PrintReceiptOrder_Data.NewLineAfterPrintType.BreakLine Then
                                currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                            End If
                        Case 18 ' 2 column but right not cut off ( cut off  at next page )
                            currentYPosition = PritUtilNET.PrintLeftRightAcrossPage(e.Graphics, currentFont, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition, Brushes.Black, 0, POSReceiptNextNoLine)
                        Case 16
                            currentYPosition = PritUtilNET.PrintLeftRightMiddle(e.Graphics, currentFont, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, leftPosition, rightPosition, currentYPosition, Brushes.Black, 0, POSReceiptNextNoLine)
                        Case 6 'FesshLine
                            ' For a feed line, a numeric LeftText sets how far to advance (for
                            ' example "3" passes 3). Anything else uses POSReceiptNextNoLine.
                            If IsNumeric(currentPrintOrderData.LeftText) Then
                                currentYPosition = PrintUtilNET.PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, CDec(currentPrintOrderData.LeftText))
                            Else
                                'Else ใส่เพื่อกรณี IE post มาผิด ทำให้มาค่าว่างมา main จะได้ feedPager ปกติ เป็น 1
                                currentYPosition = PrintUtilNET.PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                            End If
                        Case 7 'lineDoubleDotAcrossPage = 7
                            currentYPosition = PrintUtilNET.PritUtilNET.PrintDoubleDotLineAcrossPage(e.Graphics, currentFont, leftPosition, rightPosition, currentYPosition)
                        Case 8 'lindDotAcrossPage = 8
                            currentYPosition = PrintUtilNET.PritUtilNET.PrintDotLineAcrossPage(e.Graphics, currentFont, leftPosition, rightPosition, currentYPosition)
                        Case 9 'printTextAcrosspage 
                            currentYPosition = PrintUtilNET.PritUtilNET.PrintAcrossPage(e.Graphics, currentFont, currentPrintOrderData.LeftText, leftPosition, rightPosition, currentYPosition, Brushes.Black, 0, POSReceiptNextNoLine)
                        ' Type 10 takes a header logo by the index in CenterText, or by LeftText
                        ' on an e-journal reprint. Type 17 loads an image from the location in
                        ' LeftText. Any exception here drops the logo without logging, unlike the
                        ' QR and barcode branches.
                        Case 17, 10 'Print Logo Control
                            Try
                                Dim bitMap As Image
                                Select Case currentPrintOrderData.LineType
                                    Case 10
                                        If Not bolPrintFromEJournal Then
                                            bitMap = GetHeaderLogoDataFromArrayList(CInt(currentPrintOrderData.CenterText)).HeaderLogo
                                        Else
                                            bitMap = GetLogoImageForPrintEJournal(currentPrintOrderData.LeftText)
                                        End If
                                    Case 17
                                        bitMap = GetImageFromLocation(currentPrintOrderData.LeftText)
                                    Case Else
                                        bitMap = Nothing
                                End Select
                                If bitMap IsNot Nothing Then
                                    'image in pixel convert to mm x = pixel * 25.4 / resolution()
                                    Dim imageWidth As Single = ConvertImageWidthFromPixelToMillimeter(bitMap)
                                    ' Centres the image between the line positions. With left 2,
                                    ' right 74 and a 40 mm image: 2 + (72 - 40) / 2 = 18. An image
                                    ' wider than the span gives an x below left, which is clamped
                                    ' back to the left position.
                                    imageWidth = leftPosition + (rightPosition - leftPosition - imageWidth) / 2
                                    If imageWidth < leftPosition Then imageWidth = leftPosition
                                    ' The fourth argument is the current Y plus 20. The helper's
                                    ' return value becomes the new Y, and a line feed follows.
                                    currentYPosition = PritUtilNET.PrintImage(e.Graphics, imageWidth, rightPosition, currentYPosition, currentYPosition + 20, bitMap)
                                    currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                                End If
                            Catch ex As Exception
                            End Try
                        Case 15 'QRCode
                            Try
                                Dim qrBitMapImage As Bitmap
                                ' The QR image is built from LeftText with the configured scale
                                ' and version. It is created here, so it is disposed right after
                                ' drawing.
                                qrBitMapImage = GenerateQrCode(currentPrintOrderData.LeftText, POSPrintQRConfig.QRScale, POSPrintQRConfig.QRVersion)
                                Dim imageWidth As Single = ConvertImageWidthFromPixelToMillimeter(qrBitMapImage)
                                imageWidth = leftPosition + (rightPosition - leftPosition - imageWidth) / 2
                                If imageWidth < leftPosition Then imageWidth = leftPosition
                                currentYPosition = PritUtilNET.PrintImage(e.Graphics, imageWidth, rightPosition, currentYPosition, currentYPosition + 15, qrBitMapImage)
                                qrBitMapImage.Dispose()
                                currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                            Catch ex As Exception
                                WriteDataToLogFile("Print QRCode Failed : " & ex.ToString)
                            End Try
                        Case 14 'Barcode
                            Try
                                Dim barCodeImage As Image = GetImageBarCodeFromText(currentPrintOrderData.LeftText)

                                Dim imageWidth As Single = ConvertImageWidthFromPixelToMillimeter(barCodeImage)
                                ' Barcode width is checked against the full margin span, not the
                                ' entry's own positions. If it is too wide, the TIFF variant is
                                ' generated and measured once, with no second width check.
                                Dim pageWidth As Single = rightMarginPosition - leftMarginPosition
                                If imageWidth > pageWidth Then
                                    barCodeImage.Dispose()
                                    barCodeImage = GetImageTiffBarCodeFromText(currentPrintOrderData.LeftText)
                                    imageWidth = ConvertImageWidthFromPixelToMillimeter(barCodeImage)
                                End If


                                ' The barcode is centred across the page margins, but clamped to
                                ' the entry's left position and drawn up to its right position.
                                imageWidth = leftMarginPosition + (rightMarginPosition - leftMarginPosition - imageWidth) / 2
                                If imageWidth < leftPosition Then imageWidth = leftPosition
                                currentYPosition = PritUtilNET.PrintImage(e.Graphics, imageWidth, rightPosition, currentYPosition, currentYPosition + 15, barCodeImage)
                                barCodeImage.Dispose()
                                currentYPosition = PritUtilNET.NextLine(e.Graphics, currentFont, currentYPosition, POSReceiptNextNoLine)
                            Catch ex As Exception
                                WriteDataToLogFile("Print BarCode Failed : " & ex.ToString)
                            End Try

                    End Select
                End If

            Next
        Catch ex As Exception
            ' Any other failure shows the message and abandons the remaining entries on this page.
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns False without printing when the printer is not ready and cannot be reinitialised,
    ''' after recording the device status through InsertErrorDetail. Otherwise it sends every entry,
    ''' then feeds and cuts the paper. It returns True, or False if any step throws.
    ''' </summary>
    Public Function PrintReceiptFromOPOSPrinter(ByVal clsVariable As ClassGlobalVariable) As Boolean

        If Not IsOPOSPrinterReady(OPOSReceiptPrinter) Then

            Dim isPrinterReady As Boolean = False
            ' Reinitialisation is tried only when the device is disabled. An enabled printer that
            ' still reports not ready goes straight to the error path.
            If OPOSReceiptPrinter.DeviceEnabled = False Then
                Try
                    InitialOPOSReceiptPrinter(POSProfileXMLFile)
                    WriteDataToLogFile("Re Initalize OPOS Printer When Print Receipt From OPOS Success")
                    isPrinterReady = IsOPOSPrinterReady(OPOSReceiptPrinter)
                Catch ex As Exception
                    isPrinterReady = False

                End Try
            Else
                isPrinterReady = False

            End If
            If Not isPrinterReady Then
                Dim errorMessage As String
                If OPOSReceiptPrinter.Claimed Then
                    errorMessage = " OPOSPrinter Claim Status = True. "
                Else
                    errorMessage = " OPOSPrinter Claim Status = False. "
                End If

                ' The stored detail combines claim state, OPOS result and extended codes, the
                ' current time formatted for receipts, and POSComputerID.
                errorMessage += " ResultCode = " & OPOSReceiptPrinter.ResultCode & ". Extend Code = " & OPOSReceiptPrinter.ResultCodeExtended & ". Print Time = " & FormatDateTimeForDisplay(Now, StringFormat_PrintReceiptDateTime, CurrentCultureString) & " Of ComputerID = " & POSComputerID

                InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, "Error At OPOSPrinter Check PrinterReadyToPrint." & errorMessage)
                Return False
            End If
        End If

        Try

            ' Output is queued asynchronously. The two TransactionPrint calls bracket all lines
            ' and the cut, so they must stay paired around the loop.
            OPOSReceiptPrinter.AsyncMode = True
            OPOSReceiptPrinter.TransactionPrint(2, 11)
            ' Sets the printer's Thai font for OPOSPrinterCodePage before any text is sent. Every
            ' text call below passes the same code page.
            SetPrintThaiFont(OPOSReceiptPrinter, OPOSPrinterCodePage)
            ' isBold stays False and fontGroupSize stays 1 for every line, so only double size
            ' varies per entry.
            Dim isBold As Boolean = False
            Dim isDoubleSize As Boolean
            Dim fontGroupSize As Integer = 1 'Font Size Normal

            Dim i As Int16
            For i = 0 To arrayPOSReceiptData.Count - 1
                Dim currentPrintOrderData As PrintReceiptOrder_Data
                currentPrintOrderData = arrayPOSReceiptData.Item(i)

                ' Font types 7 and 10 print double size. Every other font type prints normal size.
                Select Case currentPrintOrderData.FontType
                    Case 7, 10
                        isDoubleSize = True
                    Case Else
                        isDoubleSize = False
                End Select

                ' This path ignores entry positions, NoNewLineAfterPrint and the copy-survey skip.
                ' It has no case for types 12, 15 and 17, so those entries are not printed.
                Select Case currentPrintOrderData.LineType
                    Case 1 'left
                        ReceiptPrintUtil.PrintLeft(OPOSReceiptPrinter, currentPrintOrderData.LeftText, OPOSPrinterCodePage, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 2 'right
                        ReceiptPrintUtil.PrintRight(OPOSReceiptPrinter, currentPrintOrderData.RightText, OPOSPrinterCodePage, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 3 'center
                        ReceiptPrintUtil.PrintInCenter(OPOSReceiptPrinter, currentPrintOrderData.CenterText, OPOSPrinterCodePage, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 4 '3 column left cut off at page width
                        ReceiptPrintUtil.PrintIn3Column(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 13 ' 3 column amount first
                        ReceiptPrintUtil.PrintIn3ColumnAmountFirst(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 11 ' 4 column amount first
                        ReceiptPrintUtil.PrintIn4ColumnAmountFirst(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.NameText, currentPrintOrderData.LeftText, currentPrintOrderData.CenterText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize, True)
                    Case 19 ' 2 Column left and right cut off at page width
                        ReceiptPrintUtil.PrintLeftRightAcrossPage(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize, True)
                    Case 5 '2 column leftRight
                        ReceiptPrintUtil.PrintLeftRight(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 18 '2 column left and right cut off at page width
                        ReceiptPrintUtil.PrintLeftRightAcrossPage(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 16
                        ReceiptPrintUtil.PrintLeftRightMiddle(OPOSReceiptPrinter, OPOSPrinterCodePage, currentPrintOrderData.LeftText, currentPrintOrderData.RightText, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 6 ' FeedLine
                        ' A feed line always advances exactly one line here, whatever LeftText
                        ' holds.
                        FeedPrinterPaper(OPOSReceiptPrinter, 1)
                    Case 7 ' Double Dot LineAcrossPage 
                        ReceiptPrintUtil.PrintDoubleDotLineAcrossPage(OPOSReceiptPrinter)
                    Case 8 ' Dot LineAcrossPage
                        ReceiptPrintUtil.PrintDotLineAcrossPage(OPOSReceiptPrinter)
                    Case 9 ' Print Text
                        ReceiptPrintUtil.PrintAcrossPage(OPOSReceiptPrinter, currentPrintOrderData.LeftText, OPOSPrinterCodePage, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                    Case 10 ' Print Logo
                        ' Prints the printer's own bitmap logo. Nothing from the entry is used.
                        PrintBitmapLogo(OPOSReceiptPrinter)
                    Case 14 'Barcode
                        ' Barcode entries are printed as their plain text across the page, not as
                        ' a barcode image.
                        ReceiptPrintUtil.PrintAcrossPage(OPOSReceiptPrinter, currentPrintOrderData.LeftText, OPOSPrinterCodePage, fontGroupSize, currentPrintOrderData.IsUnderLine, isBold, isDoubleSize)
                End Select
            Next
            ' Paper is fed and cut only after every entry is queued, and the closing
            ' TransactionPrint call follows.
            FeedAndCutPaper(OPOSReceiptPrinter)
            OPOSReceiptPrinter.TransactionPrint(2, 12)

            PrintReceiptFromOPOSPrinter = True
        Catch ex As Exception
            MsgBox(ex.Message)
            PrintReceiptFromOPOSPrinter = False
        End Try

    End Function

    ''' <summary>
    ''' Appends a staff block: a feed, the staff line, two feeds, then a signature line, all with
    ''' font type 3. Reading which text each line type prints, the arguments are line type, font
    ''' type, then left, centre and right text.
    ''' </summary>
    Public Sub InsertReceiptStaffSignatureForStaffPromotionIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal staffCode As String, ByVal staffFirstName As String)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))

        Dim receiptSignature As String
        ' When NotPrintOrderStaffCode is set, only the first name is shown. Otherwise code "001"
        ' and a name give "Staff : 001 " followed by the name.
        If clsVariable.receiptFormat.NotPrintOrderStaffCode Then
            receiptSignature = staffFirstName
        Else
            receiptSignature = staffCode & " " & staffFirstName
        End If
        receiptSignature = GetLanguageText(24, 72, "Staff :") & " " & receiptSignature
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, receiptSignature, "", ""))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))

        receiptSignature = GetLanguageText(24, 73, "Signature :") & "______________________"
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, receiptSignature, "", ""))
    End Sub

    ''' <summary>
    ''' Builds the same feed, label, two-feed and signature layout as the staff block, with the
    ''' member code on the label line.
    ''' </summary>
    Public Sub InsertReceiptMemberSignatureForMSRIntoDataTable(ByVal memberCode As String)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))

        Dim receiptSignature As String
        receiptSignature = GetLanguageText(24, 74, "Member Code :") & " " & memberCode
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, receiptSignature, "", ""))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))

        receiptSignature = GetLanguageText(24, 75, "Signature :") & "______________________"
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, receiptSignature, "", ""))
    End Sub

    ''' <summary>
    ''' Reads rows of type 18 for POSShopID. With no rows it appends a default block of three feeds
    ''' and a signature line. Otherwise it appends one centred line per row, in row order.
    ''' </summary>
    Public Sub InsertReceiptSignatureForPromotionAndPayTypeIntoDataTable(ByVal clsVariable As ClassGlobalVariable)

        Dim dtTextInline As DataTable = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, POSShopID, 18)

        If dtTextInline.Rows.Count = 0 Then

            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 3, "", "", ""))
            Dim receiptSignature As String = GetLanguageText(24, 75, "Signature :") & "______________________"
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 3, receiptSignature, "", ""))

        Else

            Dim i As Integer
            For i = 0 To dtTextInline.Rows.Count - 1
                ' A null TextInLine is replaced with "" in the DataTable itself, so the value
                ' passed to NewReceiptData is never DBNull.
                If IsDBNull(dtTextInline.Rows(i).Item("TextInLine")) Then dtTextInline.Rows(i).Item("TextInLine") = ""

                ' The row text goes into the centre slot, which is what line type 3 prints.
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 3, "", dtTextInline.Rows(i).Item("TextInLine"), ""))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Appends two centred lines in font type 10: the buffet end date, then the time-out label with
    ''' the end time.
    ''' </summary>
    Public Sub InsertEndTimeAtFooterIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal buffetEndTime As Date, ByVal isPrintBillDetail As Boolean)

        If isPrintBillDetail Then
            'No need to insert because it will be printed in another function
            Exit Sub
        End If

        ' All three conditions are required: the shop's HasBuffetFeature property is non-zero, the
        ' receipt format asks for the end time at the footer, and buffetEndTime is not the default
        ' Date value.
        If ((POSShopProperty("HasBuffetFeature") <> 0) And clsVariable.receiptFormat.Buffet_PrintEndTimeAtFooter) AndAlso buffetEndTime <> Nothing Then
            Dim txtInline As String = FormatDateTimeForDisplay(buffetEndTime, StringFormat_PrintReceiptDate, CurrentCultureString)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 10, "", txtInline, ""))

            ' The same end time is formatted a second time, with the time format, after the
            ' localised time-out label.
            txtInline = GetLanguageText(24, 101, "Time Out") & " " & FormatDateTimeForDisplay(buffetEndTime, StringFormat_PrintReceiptTime, CurrentCultureString)
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 10, "", txtInline, ""))

        End If

    End Sub

End Module
