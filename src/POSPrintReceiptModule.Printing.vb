' Builds receipt lines and sends them to the Windows print document pdocReceiptInvoice or to an
' OPOS printer. Material component rows become text lines that express each amount as large units
' plus a small-unit remainder, and those lines are appended to the module-level list
' arrayPOSReceiptData. PrintDataListToPrinter refills that list from caller-supplied lines and
' briefly overrides the receipt printer's paper width and left margin. PrintTransactionReceipt
' chooses between OPOS and the print document, then prints copies. pdocReceiptInvoice keeps its
' printer name between calls, so each print path sets that name before printing.
Imports System.Drawing.Printing
Imports FrontUtil
Imports FrontUtil.POSLanguageFunction
Imports POSTypeClass
Imports POSPrintReceiptModule.PrintReceiptMySQL

Partial Module POSPrintReceiptModule

    ''' <summary>
    ''' Rows are expected to be grouped by OrderDetailID and then MaterialID. The first row of a
    ''' group starts one receipt line, and every row in that group supplies one unit ratio for the
    ''' conversion. For example, an amount of 25 with a first ratio of 12 gives 25 \ 12 = 2 large
    ''' units and 25 Mod 12 = 1, so the line reads "&lt;name&gt;: 2 &lt;large&gt; 1 &lt;small&gt;".
    ''' </summary>
    Friend Sub InsertReceiptProductComponentSummaryIntoList(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal saleDate As Date, ByVal isTempTable As Boolean)
        Dim dtMainComponent As DataTable = GetMaterialComponentDetailForPrintReceipt(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, saleDate, isTempTable, clsUtilData.POSComputerID)
        Dim strAllData As String, strAmountData As String, intTotalSmallUnit As Decimal, intConvertLargeTotalUnit As Decimal, intLargeSmallRatio As Decimal
        ' A value of -1 means no material or order detail has been seen yet, so the first row
        ' always starts a new line.
        Dim intLastMaterialID As Integer = -1, intLastOrderDetailID As Integer = -1
        Dim strSmallUnitName As String
        For j As Integer = 0 To dtMainComponent.Rows.Count - 1
            ' When a new order detail starts, the last material is reset, so the same material can
            ' print again under a different order detail.
            If intLastOrderDetailID <> dtMainComponent.Rows(j)("OrderDetailID") Then intLastMaterialID = -1 : intLastOrderDetailID = dtMainComponent.Rows(j)("OrderDetailID")
            ' Skips the remaining rows of the material just printed, because those rows were
            ' already consumed as ratio rows by the inner loop.
            Do While j < dtMainComponent.Rows.Count
                If intLastMaterialID = dtMainComponent.Rows(j)("MaterialID") Then j += 1 Else Exit Do
            Loop
            ' If the skip runs past the last row, there is no further material to print.
            If j = dtMainComponent.Rows.Count Then Exit For
            intLastMaterialID = dtMainComponent.Rows(j)("MaterialID")
            strAllData = dtMainComponent.Rows(j)("MaterialName") & ": "
            intTotalSmallUnit = dtMainComponent.Rows(j)("MaterialAmount")
            If intTotalSmallUnit = 0 Then
                strAmountData = (Format(intTotalSmallUnit, clsUtilData.StringFormat_Amount) & " ") & dtMainComponent.Rows(j)("UnitSmallName")
            Else
                strSmallUnitName = dtMainComponent.Rows(j)("UnitSmallName")
                ' The conversion works on the absolute value, and a negative amount is shown with
                ' a "- " prefix instead.
                If intTotalSmallUnit < 0 Then intTotalSmallUnit = intTotalSmallUnit * (-1) : strAmountData = "- " Else strAmountData = ""
                ' Each row of the current group converts the remaining small units with its own
                ' ratio. Only the remainder carries forward to the next row's ratio.
                For i As Integer = j To dtMainComponent.Rows.Count - 1
                    'หาก Product ID ไม่ตรงกัน แสดงว่าเป็น Product อื่น ให้จบการหาค่าของ Product นี้ไป
                    If dtMainComponent.Rows(i)("MaterialID") <> intLastMaterialID Or _
                        dtMainComponent.Rows(i)("OrderDetailID") <> intLastOrderDetailID Then Exit For
                    ' A ratio of zero is replaced by 1 so that the integer division and Mod below
                    ' never divide by zero.
                    intLargeSmallRatio = dtMainComponent.Rows(i)("UnitSmallRatio") / dtMainComponent.Rows(i)("UnitLargeRatio")
                    If intLargeSmallRatio = 0 Then intLargeSmallRatio = 1
                    ' Both values go through Convert.ToInt64, which rounds a fractional decimal to
                    ' the nearest whole number, with halves going to the even number.
                    intConvertLargeTotalUnit = Convert.ToInt64(intTotalSmallUnit) \ Convert.ToInt64(intLargeSmallRatio)  ' แปลง small unit เป็น large unit
                    intTotalSmallUnit = intTotalSmallUnit Mod intLargeSmallRatio  'หาค่าเศษที่ไม่ครบ large unit
                    If intConvertLargeTotalUnit > 0 Then strAmountData &= (Format(intConvertLargeTotalUnit, clsUtilData.StringFormat_Amount) & " " & dtMainComponent.Rows(i)("UnitLargeName") & " ")
                    ' An exact division leaves nothing to convert, so the remaining rows of the
                    ' group are not read.
                    If intTotalSmallUnit = 0 Then Exit For

                Next

                ' Any remainder is printed with the small unit name taken from the group's first
                ' row.
                If intTotalSmallUnit <> 0 Then strAmountData &= Format(intTotalSmallUnit, clsUtilData.StringFormat_Amount) & " " & strSmallUnitName

            End If
            strAllData &= strAmountData
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(LineStyle.Material, FontNameEnum.Font_7, strAllData, "", ""))
        Next

    End Sub

    ''' <summary>
    ''' Performs the same large/small unit conversion for a single material, starting at startIndex.
    ''' It stops at the first row with a different MaterialID and ignores OrderDetailID. A zero
    ''' amount returns the formatted zero with the small unit name. A negative amount gets a "-"
    ''' prefix with no space, and the result is trimmed.
    ''' </summary>
    Private Function MaterialAmountInLargeUnit(ByVal dtDetail As DataTable, ByVal startIndex As Integer, ByVal materialID As Integer, ByVal materialAmount As Decimal, ByVal unitSmallName As String) As String
        Dim intRemainSmallUnit, intConvertLargeTotalUnit, intLargeSmallRatio As Decimal

        If materialAmount = 0 Then Return (Format(materialAmount, clsUtilData.StringFormat_Amount) & " " & unitSmallName)
        If materialAmount < 0 Then
            intRemainSmallUnit = materialAmount * (-1)
        Else
            intRemainSmallUnit = materialAmount
        End If

        Dim strReturnValue As String = ""
        For j As Integer = startIndex To dtDetail.Rows.Count - 1
            If dtDetail.Rows(j)("MaterialID") <> materialID Then Exit For
            intLargeSmallRatio = dtDetail.Rows(j)("UnitSmallRatio") / dtDetail.Rows(j)("UnitLargeRatio")
            If intLargeSmallRatio = 0 Then intLargeSmallRatio = 1
            intConvertLargeTotalUnit = Convert.ToInt64(intRemainSmallUnit) \ Convert.ToInt64(intLargeSmallRatio)  ' แปลง small unit เป็น large unit
            intRemainSmallUnit = intRemainSmallUnit Mod intLargeSmallRatio  'หาค่าเศษที่ไม่ครบ large unit
            If intConvertLargeTotalUnit > 0 Then strReturnValue &= (Format(intConvertLargeTotalUnit, clsUtilData.StringFormat_Amount) & " " & dtDetail.Rows(j)("UnitLargeName") & " ")
            ' An exact division returns at once, and the trim removes the trailing space left
            ' after the large unit name.
            If intRemainSmallUnit = 0 Then
                If materialAmount < 0 Then strReturnValue = "-" & strReturnValue
                Return Trim(strReturnValue)
            End If
        Next
        ' A remainder left after all of the material's rows is shown in the small unit.
        If intRemainSmallUnit <> 0 Then strReturnValue &= Format(intRemainSmallUnit, clsUtilData.StringFormat_Amount) & " " & unitSmallName

        If materialAmount < 0 Then strReturnValue = "-" & strReturnValue
        Return Trim(strReturnValue)
    End Function

    ''' <summary>
    ''' Loads a logo from the e-journal logo folder. It returns Nothing when the folder or file name
    ''' is blank, or when loading throws for a missing or unreadable file. Image.FromFile keeps the
    ''' file open until the image is disposed.
    ''' </summary>
    Public Function GetLogoImageForPrintEJournal(ByVal logoName As String) As Image
        If logoPathForEJournal = "" Or Trim(logoName) = "" Then Return Nothing

        Dim OriginalImage As Image
        Dim imageLocation As String = logoPathForEJournal & System.IO.Path.DirectorySeparatorChar & logoName
        Try
            OriginalImage = Image.FromFile(imageLocation) 'original image
        Catch ex As Exception
            OriginalImage = Nothing
        End Try
        Return OriginalImage
    End Function

    ''' <summary>
    ''' Works like the e-journal logo loader but takes a full path, and returns Nothing for a blank
    ''' path or a failed load.
    ''' </summary>
    Public Function GetImageFromLocation(ByVal imageLocation As String) As Image
        If Trim(imageLocation) = "" Then Return Nothing
        Dim OriginalImage As Image
        Try
            OriginalImage = Image.FromFile(imageLocation) 'original image
        Catch ex As Exception
            OriginalImage = Nothing
        End Try
        Return OriginalImage
    End Function

    ''' <summary>
    ''' Replaces the shared receipt list with the caller's lines and prints them on the named
    ''' printer. It returns False with a message when the printer name is not valid, and False with
    ''' the exception text when printing throws.
    ''' </summary>
    Public Function PrintDataListToPrinter(ByVal printerName As String, ByVal isOPOS As Boolean, ByVal printDataList As List(Of PrintDataListToPrinter_Data), ByVal paperWidth As Integer, ByRef errorText As String) As Boolean

        pdocReceiptInvoice.PrinterSettings.PrinterName = printerName
        If pdocReceiptInvoice.PrinterSettings.IsValid = False Then errorText = "This Print Name Is Not Found." : Return False
        ' Clearing the list drops any receipt content still there, so only the caller's lines are
        ' printed.
        arrayPOSReceiptData.Clear()

        For Each objData In printDataList

            Dim boolUnderline As Boolean = objData.IsUnderLine, fontStyle As Integer

            Select Case objData.PrintLineType
                Case PrintDataListToPrinter_Data.ReceiptLineType.QRCode
                    fontStyle = LineStyle.QRCode
                Case PrintDataListToPrinter_Data.ReceiptLineType.BarCode
                    fontStyle = LineStyle.BarCode
                Case PrintDataListToPrinter_Data.ReceiptLineType.Image
                    fontStyle = LineStyle.Logo
                Case PrintDataListToPrinter_Data.ReceiptLineType.Single
                    fontStyle = LineStyle.Single
                Case PrintDataListToPrinter_Data.ReceiptLineType.Double
                    fontStyle = LineStyle.Double
                Case PrintDataListToPrinter_Data.ReceiptLineType.NoLine
                    fontStyle = LineStyle.NoLine
                Case PrintDataListToPrinter_Data.ReceiptLineType.Text
                    fontStyle = LineStyle.Text
                Case PrintDataListToPrinter_Data.ReceiptLineType.Cut
                    fontStyle = LineStyle.Cut
            End Select

            ' The font argument is Nothing here because the caller's font is assigned afterwards
            ' through DefaultFont.
            Dim objReceiptData As PrintReceiptOrder_Data = POSTypeClass.PrintReceiptOrder_Data.NewReceiptData(fontStyle, Nothing, objData.LeftText, objData.CenterText, objData.RightText, "", boolUnderline)
            objReceiptData.DefaultFont = objData.PrintFont
            arrayPOSReceiptData.Add(objReceiptData)
        Next


        ' The saved paper width and margin are restored in Finally, so the receipt printer
        ' settings return to their earlier values whether printing succeeds or throws.
        Dim orgPaperWidth As Integer
        Dim orgMarginLeft As Integer
        Try
            orgPaperWidth = clsUtilData.POSReceiptPrinter.PaperWidth
            orgMarginLeft = clsUtilData.POSReceiptPrinter.MarginLeft
            clsUtilData.POSReceiptPrinter.PaperWidth = paperWidth
            clsUtilData.POSReceiptPrinter.MarginLeft = 0

            ' The timestamp in the document name helps tell the print jobs apart in the spooler.
            pdocReceiptInvoice.DocumentName = "PrintData:" & Format(Now, "ddMMyyy_HHmmss")
            pdocReceiptInvoice.Print()
            errorText = ""
            Return True

        Catch ex As Exception
            errorText = ex.ToString : Return False
        Finally
            clsUtilData.POSReceiptPrinter.PaperWidth = orgPaperWidth
            clsUtilData.POSReceiptPrinter.MarginLeft = orgMarginLeft
        End Try

    End Function

    ''' <summary>
    ''' Passes an empty copy-printer array, so only the main receipt is printed.
    ''' </summary>
    Public Sub PrintTransactionReceipt(ByVal clsVariable As ClassGlobalVariable, ByVal otherReceiptPrinterName As String, ByVal printFromEJournal As Boolean)
        Dim receiptCopyPrinterName(-1) As String
        PrintTransactionReceipt(clsVariable, otherReceiptPrinterName, receiptCopyPrinterName, printFromEJournal)
    End Sub

    ''' <summary>
    ''' Prints the receipt once on the OPOS printer or the print document, then once on each valid
    ''' copy printer. A failure is logged to a file and to the database error table, then rethrown.
    ''' </summary>
    Public Sub PrintTransactionReceipt(ByVal clsVariable As ClassGlobalVariable, ByVal otherReceiptPrinterName As String, ByVal receiptCopyPrinterName() As String, ByVal printFromEJournal As Boolean)
        Dim printStepText As String = "", printerNameText As String = ""
        Try
            ' The flag is stored at module level so that the print routines can read it while this
            ' call is running.
            bolPrintFromEJournal = printFromEJournal

            If clsUtilData.POSPrintReceiptFromOPOS = False Then
                ' An empty name for the other printer means the configured receipt printer is
                ' used.
                If otherReceiptPrinterName <> "" Then
                    pdocReceiptInvoice.PrinterSettings.PrinterName = otherReceiptPrinterName
                Else
                    pdocReceiptInvoice.PrinterSettings.PrinterName = clsUtilData.POSReceiptPrinter.PrinterName
                End If
                printerNameText = pdocReceiptInvoice.PrinterSettings.PrinterName
                printStepText = "Prepare To Print "

                ' StandardPrintController prints without showing the default printing-progress
                ' dialog.
                pdocReceiptInvoice.PrintController = New StandardPrintController
                pdocReceiptInvoice.DocumentName = "PrintReceipt:" & Format(Now, "ddMMyyy_HHmmss")
                pdocReceiptInvoice.Print()
            Else

                printStepText = "Print From OPOS"
                ' If OPOS printing fails, the receipt goes to the print document using whatever
                ' printer name it currently holds.
                If Not PrintReceiptFromOPOSPrinter(clsVariable) Then
                    pdocReceiptInvoice.PrintController = New StandardPrintController
                    printerNameText = pdocReceiptInvoice.PrinterSettings.PrinterName
                    pdocReceiptInvoice.DocumentName = "PrintReceipt:" & Format(Now, "ddMMyyy_HHmmss")
                    pdocReceiptInvoice.Print()
                End If

            End If

            Dim intLoop As Integer
            ' Copy printers with names that are not valid are skipped silently. The print document
            ' keeps the name of the last copy printer tried.
            For intLoop = 0 To receiptCopyPrinterName.Length - 1
                pdocReceiptInvoice.PrinterSettings.PrinterName = receiptCopyPrinterName(intLoop)
                If pdocReceiptInvoice.PrinterSettings.IsValid Then
                    pdocReceiptInvoice.PrintController = New StandardPrintController
                    printerNameText = pdocReceiptInvoice.PrinterSettings.PrinterName
                    pdocReceiptInvoice.DocumentName = "PrintReceipt:" & Format(Now, "ddMMyyy_HHmmss")
                    pdocReceiptInvoice.Print()
                End If
            Next
        Catch ex As Exception
            ' The step text and printer name recorded before the failure show which stage and
            ' which device failed.
            printStepText = "PrintTransactionReceipt Failed : " & printStepText & "(" & printerNameText & ") : " & ex.ToString()
            clsUtilData.WriteDataToLogFile(printStepText, ex.ToString)
            POSDBSQLFront.POSUtilSQL.InsertErrorDetail(clsVariable.POSDBUtil, clsVariable.POSConn, printStepText)
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Looks up the other receipt printer's device name and checks that Windows recognises it. An
    ''' empty result tells the caller to use the receipt printer, and the user is shown a dialog
    ''' explaining why. As a side effect, the print document is left pointing at the chosen printer
    ''' when the name is valid, or is reset to the receipt printer when it is not.
    ''' </summary>
    Public Function GetAndCheckValidForOtherReceiptPrinter(ByVal clsVariable As ClassGlobalVariable, ByVal otherReceiptPrinterID As Integer) As String
        Dim dtbPrinter As DataTable = POSDBSQLFront.POSUtilSQL.GetPrinter(clsVariable.POSDBUtil, clsVariable.POSConn, otherReceiptPrinterID)
        Dim printerName As String
        If dtbPrinter.Rows.Count = 0 Then
            printerName = ""
        ElseIf IsDBNull(dtbPrinter.Rows(0)("PrinterDeviceName")) Then
            printerName = ""
        Else
            printerName = dtbPrinter.Rows(0)("PrinterDeviceName")
        End If

        Dim messageText As String
        ' The print document's printer name is not changed on this path.
        If printerName = "" Then
            messageText = GetLanguageText(24, 138, "Other receipt printer is not set in database. Program will print to receipt's printer.")
            POSAuthorizeAndMessageModule.POSFrontAuthorizeAndMessage.MessageDialog(messageText, GetLanguageText(24, 137, "Printer Not Found"), MessageBoxIcon.None)
            Return printerName
        End If

        pdocReceiptInvoice.PrinterSettings.PrinterName = printerName
        If pdocReceiptInvoice.PrinterSettings.IsValid = False Then
            messageText = GetLanguageText(24, 139, "Program can not connect to printer :") & " " & printerName & " " & GetLanguageText(24, 140, "Program will print to receipt's printer.")
            POSAuthorizeAndMessageModule.POSFrontAuthorizeAndMessage.MessageDialog(messageText, GetLanguageText(24, 137, "Printer Not Found"), MessageBoxIcon.None)
            printerName = ""
            pdocReceiptInvoice.PrinterSettings.PrinterName = clsUtilData.POSReceiptPrinter.PrinterName
        End If
        Return printerName
    End Function

End Module
