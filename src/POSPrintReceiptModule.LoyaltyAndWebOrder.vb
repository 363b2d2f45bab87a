' Builds the loyalty, point-redemption, hotel-room and web-order sections of a receipt by
' appending rows to the module's shared arrayPOSReceiptData list, so the order in which callers
' invoke these methods is the order in which the sections print. Loyalty data comes from
' transaction lookups keyed by transaction ID, company ID and a front-table flag. Header and
' footer lines come from a lookup keyed by a group number. Null database fields are overwritten
' with empty strings inside the fetched DataTables before any string comparison, and long
' promotional text is split on pipe characters and wrapped to the receipt width. The web-order
' method alone clears the list first, so it yields a standalone slip.
Imports pRoMiSeProgramProperty
Imports System.Drawing
Imports System.Drawing.Printing
Imports FrontUtil
Imports System.Windows.Forms
Imports pRoMiSeUtil
Imports POSTypeClass

Partial Module POSPrintReceiptModule

    ''' <summary>
    ''' Appends the card holder's loyalty block, but only after confirming that the transaction has
    ''' a loyalty card; without one, nothing is added. When the detail lookup returns no rows, it
    ''' falls back to the order's own loyalty record and header/footer group 4, then stops.
    ''' Otherwise it prints the points and messages and uses header/footer group 1.
    ''' </summary>
    Public Sub TELROMEX_InsertLoyaltyDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal saleDate As DateTime, ByVal isFrontTable As Boolean)
        Dim hasVSmartPoint As Boolean = POSDBSQLFront.POSManageTransaction.TELROMEX_TransactionHasLoyaltyCard(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isFrontTable)

        If hasVSmartPoint = False Then Exit Sub

        Dim vSmartCardDetail As DataTable = POSDBSQLFront.POSManageTransaction.TELROMEX_GetVSmartLoyaltyCardDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isFrontTable)
        Dim printText As String
        Dim i As Integer
        Dim vSmartPoint As Decimal
        Dim vTotalEarnedToday As String
        ' Fallback path with no detail rows: print whichever identifier the order carries, then a
        ' separator and the group 4 lines.
        If vSmartCardDetail.Rows.Count = 0 Then
            Dim orderLoyaltyData As DataTable = POSDBSQLFront.POSManageTransaction.TELROMEX_GetOrderLoyaltyCard(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isFrontTable)
            If orderLoyaltyData.Rows.Count <> 0 Then
                ' Nulls are replaced in the table itself so that the Trim comparisons below
                ' operate on strings.
                If IsDBNull(orderLoyaltyData.Rows(0)("LoyaltyCardNo")) Then
                    orderLoyaltyData.Rows(0)("LoyaltyCardNo") = ""
                End If
                If IsDBNull(orderLoyaltyData.Rows(0)("TelephoneNo")) Then
                    orderLoyaltyData.Rows(0)("TelephoneNo") = ""
                End If

                ' Only one identifier is printed, and the card number wins over the telephone
                ' number. If both are blank, only the separator and footer lines follow.
                If Trim(orderLoyaltyData.Rows(0)("LoyaltyCardNo")) <> "" Then
                    printText = POSLanguageFunction.GetLanguageText(24, 141, "TELROMEX Blue Card No.") & " " & orderLoyaltyData.Rows(0)("LoyaltyCardNo")
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printText, "", ""))
                ElseIf Trim(orderLoyaltyData.Rows(0)("TelephoneNo")) <> "" Then
                    printText = POSLanguageFunction.GetLanguageText(24, 162, "Telephone No.") & " " & orderLoyaltyData.Rows(0)("TelephoneNo")
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printText, "", ""))
                End If
            End If
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))

            Dim headerFooterData As DataTable = PrintReceiptMySQL.GetLoyaltyCardHeaderFooter(clsVariable.POSDBUtil, clsVariable.POSConn, 4)
            For i = 0 To headerFooterData.Rows.Count - 1
                If IsDBNull(headerFooterData.Rows(i)("TextInLine")) = False Then
                    printText = headerFooterData.Rows(i)("TextInLine")
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", printText, ""))
                End If
            Next

            ' Returning here keeps the fallback path from reaching the points section, which reads
            ' row 0 of the empty detail table.
            Exit Sub
        End If

        If IsDBNull(vSmartCardDetail.Rows(0)("Card_No")) Then
            vSmartCardDetail.Rows(0)("Card_No") = ""
        End If
        ' A blank card number ends the method with nothing added, not even footer lines.
        If vSmartCardDetail.Rows(0)("Card_No") = "" Then Exit Sub

        ' Fetched before the points rows are added, but its lines are printed after them, below
        ' the earned-today line.
        Dim headerFooterData2 As DataTable = PrintReceiptMySQL.GetLoyaltyCardHeaderFooter(clsVariable.POSDBUtil, clsVariable.POSConn, 1)
        If vSmartCardDetail.Rows.Count <> 0 Then
            If IsDBNull(vSmartCardDetail.Rows(0)("Customer_Name")) Then
                vSmartCardDetail.Rows(0)("Customer_Name") = ""
            ElseIf vSmartCardDetail.Rows(0)("Customer_Name") = "0" Then
                vSmartCardDetail.Rows(0)("Customer_Name") = ""
            End If

            If vSmartCardDetail.Rows(0)("Customer_Name") <> "" Then arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, vSmartCardDetail.Rows(0)("Customer_Name"), "", ""))

            printText = POSLanguageFunction.GetLanguageText(24, 141, "TELROMEX Blue Card No.") & " "
            If IsDBNull(vSmartCardDetail.Rows(0)("Card_No")) = False Then printText &= vSmartCardDetail.Rows(0)("Card_No")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printText, "", ""))

            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))

            ' The total and redemption rows appear only when the transaction moved points.
            ' Example: Point_Balance 120 and TRN_Point 30 print Total 150 and Redemption -30, then
            ' Balance 120.
            If vSmartCardDetail.Rows(0)("TRN_Point") <> 0 Then
                printText = POSLanguageFunction.GetLanguageText(24, 142, "Total Points")
                vSmartPoint = vSmartCardDetail.Rows(0)("Point_Balance") + vSmartCardDetail.Rows(0)("TRN_Point")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printText, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))

                printText = POSLanguageFunction.GetLanguageText(24, 143, "Redemption Points")
                vSmartPoint = -vSmartCardDetail.Rows(0)("TRN_Point")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printText, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))
            End If

            printText = POSLanguageFunction.GetLanguageText(24, 144, "Balance Points")
            vSmartPoint = vSmartCardDetail.Rows(0)("Point_Balance")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printText, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))

            ' Reward Points comes from the Return_Point column and is printed whatever its value.
            printText = POSLanguageFunction.GetLanguageText(24, 145, "Reward Points")
            vSmartPoint = vSmartCardDetail.Rows(0)("Return_Point")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printText, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))

            ' Blanking nulls first lets each slip message be tested with plain string comparisons;
            ' a value of "0" is skipped as well.
            If IsDBNull(vSmartCardDetail.Rows(0)("Slip_Message_1")) Then vSmartCardDetail.Rows(0)("Slip_Message_1") = ""
            If IsDBNull(vSmartCardDetail.Rows(0)("Slip_Message_2")) Then vSmartCardDetail.Rows(0)("Slip_Message_2") = ""
            If IsDBNull(vSmartCardDetail.Rows(0)("Slip_Message_3")) Then vSmartCardDetail.Rows(0)("Slip_Message_3") = ""

            ' Messages print in column order 1, 2, 3, each going through the pipe-split and wrap
            ' routine.
            If vSmartCardDetail.Rows(0)("Slip_Message_1") <> "" And vSmartCardDetail.Rows(0)("Slip_Message_1") <> "0" Then
                TELROMEX_InsertLoyaltyPRTextIntoDataTable(clsVariable, vSmartCardDetail.Rows(0)("Slip_Message_1"))
            End If

            If vSmartCardDetail.Rows(0)("Slip_Message_2") <> "" And vSmartCardDetail.Rows(0)("Slip_Message_2") <> "0" Then
                TELROMEX_InsertLoyaltyPRTextIntoDataTable(clsVariable, vSmartCardDetail.Rows(0)("Slip_Message_2"))
            End If

            If vSmartCardDetail.Rows(0)("Slip_Message_3") <> "" And vSmartCardDetail.Rows(0)("Slip_Message_3") <> "0" Then
                TELROMEX_InsertLoyaltyPRTextIntoDataTable(clsVariable, vSmartCardDetail.Rows(0)("Slip_Message_3"))
            End If

            ' The earned-today amount uses the same amount format as the point rows and is printed
            ' as one line, with the label before it and the unit word after it.
            vTotalEarnedToday = POSLanguageFunction.GetLanguageText(24, 170, "Total Earned Today") & " " & Format(vSmartCardDetail.Rows(0)("Point_Earn_Today"), clsUtilData.StringFormat_Amount) & " " & POSLanguageFunction.GetLanguageText(24, 171, "Points")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", vTotalEarnedToday, ""))

        End If

        ' Group 1 header/footer lines go after the points block, and null lines are skipped.
        For i = 0 To headerFooterData2.Rows.Count - 1
            If IsDBNull(headerFooterData2.Rows(i)("TextInLine")) = False Then
                printText = headerFooterData2.Rows(i)("TextInLine")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", printText, ""))
            End If
        Next

        ' PR_Message is printed last, after the header/footer lines, through the same wrapping
        ' routine as the slip messages.
        If vSmartCardDetail.Rows.Count > 0 Then
            If IsDBNull(vSmartCardDetail.Rows(0)("PR_Message")) Then vSmartCardDetail.Rows(0)("PR_Message") = ""

            If vSmartCardDetail.Rows(0)("PR_Message") <> "" Then
                TELROMEX_InsertLoyaltyPRTextIntoDataTable(clsVariable, vSmartCardDetail.Rows(0)("PR_Message"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns one message into receipt rows. Trimmed text that is empty or "0" adds nothing;
    ''' otherwise each pipe-separated segment is wrapped to fit between the printer's left margin
    ''' and that margin plus the paper width. Example: "Thanks|Come again" gives two segments, and
    ''' each yields one or more rows depending on its measured width.
    ''' </summary>
    Private Sub TELROMEX_InsertLoyaltyPRTextIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal printText As String)
        Dim splitPRText() As String
        Dim splitText() As String
        Dim lineNo, jLoop, leftMargin, rightMargin As Integer

        printText = Trim(printText)
        If printText = "0" Then printText = ""
        If printText = "" Then Exit Sub
        splitText = Split(printText, "|")

        leftMargin = clsUtilData.POSReceiptPrinter.MarginLeft
        ' The right edge is absolute, computed as margin plus paper width, so both edges passed to
        ' the wrapping helper share one coordinate system.
        rightMargin = leftMargin + clsUtilData.POSReceiptPrinter.PaperWidth

        ' Measurement graphics come from the receipt document's printer settings, so line breaks
        ' follow that printer's metrics. Using disposes the graphics once all segments are
        ' measured.
        Using measureGraphics As Graphics = pdocReceiptInvoice.PrinterSettings.CreateMeasurementGraphics
            For jLoop = 0 To splitText.Length - 1
                splitPRText = PrintUtilNET.PritUtilNET.TextArrayForMultilpleLine(measureGraphics, clsUtilData.POSReceiptProductAndPaymentFont, splitText(jLoop), leftMargin, rightMargin)
                For lineNo = 0 To splitPRText.Length - 1
                    arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", splitPRText(lineNo), ""))
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Redemption variant of the loyalty block. It has no card-existence check, no fallback, no
    ''' reward or message rows, and it uses header/footer group 3. If the detail lookup returns no
    ''' rows, nothing is added.
    ''' </summary>
    Public Sub TELROMEX_InsertRedeemLoyaltyDetailIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal printDate As String, ByVal isFrontTable As Boolean)
        Dim vSmartCardDetail As DataTable = POSDBSQLFront.POSManageTransaction.TELROMEX_GetVSmartLoyaltyCardDetail(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID, isFrontTable)
        Dim i As Integer
        Dim vSmartPoint As Decimal
        If vSmartCardDetail.Rows.Count = 0 Then Exit Sub

        Dim headerFooterData As DataTable = PrintReceiptMySQL.GetLoyaltyCardHeaderFooter(clsVariable.POSDBUtil, clsVariable.POSConn, 3)
        If IsDBNull(vSmartCardDetail.Rows(0)("Customer_Name")) Then
            vSmartCardDetail.Rows(0)("Customer_Name") = ""
        ElseIf vSmartCardDetail.Rows(0)("Customer_Name") = "0" Then
            vSmartCardDetail.Rows(0)("Customer_Name") = ""
        End If

        If vSmartCardDetail.Rows(0)("Customer_Name") <> "" Then arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, vSmartCardDetail.Rows(0)("Customer_Name"), "", ""))

        ' printDate serves as the text buffer for every row built from here on.
        printDate = POSLanguageFunction.GetLanguageText(24, 141, "TELROMEX Blue Card No.") & " "
        If IsDBNull(vSmartCardDetail.Rows(0)("Card_No")) = False Then printDate &= vSmartCardDetail.Rows(0)("Card_No")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printDate, "", ""))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))

        ' Same rule as the sale block: the total and redemption rows appear only when TRN_Point is
        ' non-zero, with total equal to balance plus TRN_Point.
        If vSmartCardDetail.Rows(0)("TRN_Point") <> 0 Then
            printDate = POSLanguageFunction.GetLanguageText(24, 142, "Total Points")
            vSmartPoint = vSmartCardDetail.Rows(0)("Point_Balance") + vSmartCardDetail.Rows(0)("TRN_Point")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printDate, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))

            printDate = POSLanguageFunction.GetLanguageText(24, 143, "Redemption Points")
            vSmartPoint = -vSmartCardDetail.Rows(0)("TRN_Point")
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printDate, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))
        End If

        printDate = POSLanguageFunction.GetLanguageText(24, 144, "Balance Points")
        vSmartPoint = vSmartCardDetail.Rows(0)("Point_Balance")
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printDate, "", Format(vSmartPoint, clsUtilData.StringFormat_Amount)))

        ' Group 3 header/footer lines close the block, and null lines are skipped.
        For i = 0 To headerFooterData.Rows.Count - 1
            If IsDBNull(headerFooterData.Rows(i)("TextInLine")) = False Then
                printDate = headerFooterData.Rows(i)("TextInLine")
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", printDate, ""))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends the point-redemption block for a card payment taken on the terminal, using only the
    ''' first row of the redeem lookup; nothing is added when that lookup returns no rows. The
    ''' labels here are fixed English strings rather than language-table lookups.
    ''' </summary>
    Public Sub TELROMEX_InsertEDCRedeemPointIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal transID As Integer, ByVal transComID As Integer, ByVal saleDate As DateTime)
        Dim edcRedeemData As DataTable = PrintReceiptMySQL.GetEDCRedeemInfo(clsVariable.POSDBUtil, clsVariable.POSConn, transID, transComID)
        If edcRedeemData.Rows.Count = 0 Then Exit Sub

        If IsDBNull(edcRedeemData.Rows(0)("EDC_CardIssueName")) Then edcRedeemData.Rows(0)("EDC_CardIssueName") = ""
        If IsDBNull(edcRedeemData.Rows(0)("EDC_CreditCardNo")) Then edcRedeemData.Rows(0)("EDC_CreditCardNo") = ""
        ' The issuer name and the card number, shaped by the receipt's credit-card number format,
        ' are joined with a backslash. For example, issuer ABC gives "ABC\" followed by the
        ' formatted number.
        Dim printText As String = edcRedeemData.Rows(0)("EDC_CardIssueName") & "\" & ReturnCreditCardNoForPrintReceipt(edcRedeemData.Rows(0)("EDC_CreditCardNo"), clsVariable.receiptFormat.PrintCreditCardNoFormat)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 5, printText, "", ""))

        printText = "Redeem Point"
        Dim txtValue As String = Format(edcRedeemData.Rows(0)("RedeemPoint"), clsUtilData.StringFormat_Amount)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printText, "", txtValue))

        printText = "Balance Point"
        txtValue = Format(edcRedeemData.Rows(0)("AfterRedeemPoint"), clsUtilData.StringFormat_Amount)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(5, 5, printText, "", txtValue))

        ' This closing row type ends this block and appears in no other method here.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(8, 5, "", "", ""))
    End Sub

    ''' <summary>
    ''' Builds the room and guest line. Room 101 with guest G gives "Room No : 101 - G"; a blank
    ''' room gives just "G"; a blank guest gives "Room No : 101"; both blank give an empty string.
    ''' The room number is tested trimmed but appended untrimmed.
    ''' </summary>
    Friend Function PMS_PrintRoomAndGuestName(ByVal clsVariable As ClassGlobalVariable, ByVal roomNumber As String, ByVal guestName As String) As String
        Dim txtInLine As String = ""

        If Trim(roomNumber) <> "" Then
            txtInLine = "Room No : " & roomNumber
        End If

        ' The separator is added only when both a room part and a guest name exist.
        If Trim(txtInLine) <> "" And Trim(guestName) <> "" Then txtInLine = txtInLine & " - "
        txtInLine = txtInLine & guestName

        Return txtInLine
    End Function

    ''' <summary>
    ''' Decides from a payment row whether it belongs to the loyalty payment group. Pay type 1100
    ''' returns True at once; otherwise an EDCType of 13 or 14 qualifies, and anything else returns
    ''' False.
    ''' </summary>
    Public Function IsTELROMEXPaymentType(rPayDetail As DataRow) As Boolean
        If rPayDetail("PayTypeID") = 1100 Then Return True '//Redeem EDC

        Select Case rPayDetail("EDCType")
            '//Hard code bcoz not try to change EDCType property
            Case 14 '//TELROMEX Loyalty Flag
                Return True

            Case 13 '//Store Credit Card, for TELROMEX
                Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Applies the same rule to a PaymentDetail_Data object, with IsFromEDC holding the EDC type,
    ''' so the two overloads have to be kept in step.
    ''' </summary>
    Public Function IsTELROMEXPaymentType(pData As PaymentDetail_Data) As Boolean
        If pData.PayTypeID = 1100 Then Return True '//Redeem EDC

        Select Case pData.IsFromEDC
            '//Hard code bcoz not try to change EDCType property
            Case 14 '//TELROMEX Loyalty Flag
                Return True

            Case 13 '//Store Credit Card, for TELROMEX
                Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Builds a standalone order-reference slip. Clearing the shared list discards anything already
    ''' queued, so this must not run between other section builders for the same receipt. The rows
    ''' are: separator, caption with the table name, separator, reference number, separator.
    ''' </summary>
    Friend Sub InsertRequestOrderRefForWebAPIIntoDataTable(ByVal clsVariable As ClassGlobalVariable, ByVal tableID As Integer, ByVal shopID As Integer, ByVal orderRefNo As String)
        Dim tableName As String = POSDBSQLFront.POSManageTransaction.GetTableName(clsVariable.POSDBUtil, clsVariable.POSConn, tableID)
        Dim tempText As String

        arrayPOSReceiptData.Clear()

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))

        tempText = POSLanguageFunction.GetLanguageText(81, 7, "Order Reference for") & " " & tableName
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 5, "", tempText, ""))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))

        tempText = orderRefNo
        ' The reference number row uses a different second argument from every other row built in
        ' this module part.
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 6, "", tempText, ""))

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))
    End Sub
End Module
