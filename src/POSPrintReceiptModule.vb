' Builds a receipt as an ordered list of PrintReceiptOrder_Data entries in the shared
' arrayPOSReceiptData, which must be assigned a list before any Insert routine runs because it is
' declared without New. Each routine adds entries tagged with two numeric codes plus text, and the
' list order is the print order. The header/footer routine picks a set of lines from
' GetReceiptHeaderOrFooter, and GetHeaderFooterStringAndQRCode splits any embedded QR payload into
' its own entry. The copy-number routines add or remove the first entry and shift
' startQRSurveyIndex and endQRSurveyIndex so they still point at the same entries.
Imports POSTypeClass
Imports POSDBSQLFront.POSUtilSQL
Imports pRoMiSeUtil.pRoMiSeUtil
Imports FrontCenterObjectLib.clsInvoice
Imports FrontUtil.POSLanguageFunction

Partial Module POSPrintReceiptModule

    Public arrayPOSReceiptData As List(Of PrintReceiptOrder_Data)
    Public dtFontTypeFromEJournal As DataTable
    Public logoPathForEJournal As String
    Public bolPrintFromEJournal As Boolean
    Public WithEvents pdocReceiptInvoice As New System.Drawing.Printing.PrintDocument
    Public currentPrintReceiptIndex As Integer
    Public bolIsPrintCopy As Boolean
    ''' <summary>
    ''' Positions inside arrayPOSReceiptData, with -1 meaning unset; any routine that inserts or
    ''' removes entries ahead of them must shift them.
    ''' </summary>
    Public startQRSurveyIndex, endQRSurveyIndex As Integer


    ''' <summary>
    ''' Appends an optional logo, then one entry per header or footer line, plus a QR entry after
    ''' any line that carries QR markup.
    ''' </summary>
    Friend Sub InsertReceiptHeaderFooterIntoDataTable(ByVal clsVariable As ClassGlobalVariable, _
                                                      ByVal isPrintHeader As Boolean, _
                                                      ByVal tableID As Integer, _
                                                      ByVal saleMode As Integer, _
                                                      ByVal isReceiptBill As Boolean, _
                                                      ByVal productLevelID As Integer, _
                                                      ByVal rCloseComputer As DataRow, _
                                                      ByVal isForPrintBillDetail As Boolean, _
                                                      ByVal isForOtherReceipt As Integer, _
                                                      ByVal specificLineType As Integer)

        Dim PrintHeaderDetails As Boolean

        ' A nonzero specificLineType never gets a logo. A header gets one when it is not for bill
        ' detail, or for bill detail only when the main system company is BackShop.
        If specificLineType <> 0 Then
            PrintHeaderDetails = False
        ElseIf isPrintHeader And isForPrintBillDetail = False Then
            PrintHeaderDetails = True
        ElseIf isPrintHeader And FrontUtil.clsUtilData.POSMainSystemCompany = MainSystemForCompany.BackShop Then
            PrintHeaderDetails = True
        Else
            PrintHeaderDetails = False
        End If

        If PrintHeaderDetails And FrontUtil.clsUtilData.POSHeaderLogoData.Length <> 0 Then
            Dim headerLogo As HeaderLogo_Data
            Dim tmpTableSaleMode As Integer
            ' With a table, the logo follows the table zone's sale mode rather than the passed
            ' saleMode.
            If tableID = 0 Then
                tmpTableSaleMode = saleMode
            Else
                tmpTableSaleMode = PrintReceiptMySQL.GetSaleModeFromTableZoneProperty(clsVariable.POSDBUtil, clsVariable.POSConn, tableID)
            End If

            headerLogo = FrontUtil.clsUtilData.GetHeaderLogoDataFromArrayList(tmpTableSaleMode)
            ' The logo entry (code 10) is added only when a logo was found for that sale mode.
            If Not (headerLogo.HeaderLogo Is Nothing) Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(10, 0, headerLogo.HeaderLogoFileName, headerLogo.SaleMode, ""))
            End If
        End If

        Dim tableHeaderFooter As DataTable
        ' Line-set codes: header 0, deposit header 11, other-receipt header 21, cash card header
        ' 4; footer 1, deposit footer 12, other-receipt footer 22, cash card footer 5. For
        ' example, a deposit receipt footer with isForOtherReceipt = 0 loads set 12. A nonzero
        ' specificLineType overrides all of these.
        If specificLineType = 0 Then
            If isPrintHeader Then
                If isReceiptBill Then
                    'ตรวจสอบว่าเป็น Print บิลสำหรับ SaleMode ไหน
                    If isForOtherReceipt = 0 Then
                        If saleMode <> POSTypeClass.SaleMode.Deposit Then
                            tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 0)
                        Else
                            'ปรับตอนทำการตรวจสอบบิล
                            tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 11)
                        End If
                    Else
                        tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 21)

                    End If
                Else
                    'Print Cashcard
                    tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 4)
                End If
            Else
                If isReceiptBill Then
                    'ตรวจสอบว่าเป็น Print บิลสำหรับ SaleMode ไหน
                    If isForOtherReceipt = 0 Then
                        If saleMode <> POSTypeClass.SaleMode.Deposit Then
                            tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 1)
                        Else
                            tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 12)
                        End If
                    Else
                        tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 22)
                    End If
                Else
                    'Print Cashcard
                    tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, 5)
                End If
            End If
        Else
            tableHeaderFooter = GetReceiptHeaderOrFooter(clsVariable.POSDBUtil, clsVariable.POSConn, productLevelID, specificLineType)
        End If

        Dim headerFooterString, strBeforeQR, strAfterQR, QRCodeString As String

        For i As Integer = 0 To tableHeaderFooter.Rows.Count - 1
            ' A null TextInLine still produces a blank entry, so the printed line count matches
            ' the row count.
            If IsDBNull(tableHeaderFooter.Rows(i).Item("TextInLine")) = True Then
                headerFooterString = ""
            Else
                headerFooterString = FrontUtil.clsUtilData.RetrieveReceiptHeaderOrFooterString(clsVariable.POSDBUtil, clsVariable.POSConn, _
                                                                                               tableHeaderFooter.Rows(i).Item("TextInLine"), rCloseComputer)
            End If
            strBeforeQR = ""
            strAfterQR = ""
            QRCodeString = ""
            GetHeaderFooterStringAndQRCode(headerFooterString, strBeforeQR, strAfterQR, QRCodeString)
            ' The QR markup is removed from the visible text, and the text on either side of it is
            ' joined with a single space.
            If QRCodeString <> "" Then
                headerFooterString = strBeforeQR & " " & strAfterQR
            End If

            ' The first header line gets sub-code 1, later header lines get 2, and every footer
            ' line gets 3.
            If i = 0 And isPrintHeader = True Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 1, "", headerFooterString, ""))
            ElseIf isPrintHeader = True Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 2, "", headerFooterString, ""))
            Else
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 3, "", headerFooterString, ""))
            End If

            ' The QR payload goes in its own code 15 entry directly after its text line.
            If QRCodeString <> "" Then
                arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(15, 2, QRCodeString, "", ""))
            End If
        Next


    End Sub
    ''' <summary>
    ''' Splits a line around the first #QR# ... #/QR# pair. On return, strBeforeQR and strAfterQR
    ''' hold the surrounding text and QRCodeString holds the payload.
    ''' </summary>
    Friend Sub GetHeaderFooterStringAndQRCode(ByVal headerFooterString As String, _
                                              ByRef strBeforeQR As String, ByRef strAfterQR As String, ByRef QRCodeString As String)
        strBeforeQR = headerFooterString : strAfterQR = ""
        QRCodeString = ""
        Dim tmpStartQR, tmpEndQR As Integer
        tmpStartQR = InStr(headerFooterString, "#QR#")
        tmpEndQR = InStr(headerFooterString, "#/QR#")
        ' If either marker is missing or the closing marker comes first, the whole string stays in
        ' strBeforeQR and QRCodeString stays empty.
        If tmpStartQR = 0 Or tmpEndQR = 0 Or tmpStartQR > tmpEndQR Then
        Else
            ' Example: "AB#QR#xyz#/QR#C" has start 3 and end 10, so the text before is "AB" and
            ' the text after starts at 10+5=15 and is "C". The payload starts at 3+4=7 with length
            ' 10-7=3, giving "xyz".
            strBeforeQR = Mid(headerFooterString, 1, tmpStartQR - 1)
            strAfterQR = Mid(headerFooterString, tmpEndQR + Len("#/QR#"))

            tmpStartQR = tmpStartQR + Len("#QR#")
            QRCodeString = Mid(headerFooterString, tmpStartQR, tmpEndQR - tmpStartQR)
        End If

    End Sub

    Friend Sub InsertReceiptTableZoneAtTopOfHeaderIntoDataTable(ByVal tableZone As String)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 6, "", tableZone, ""))
    End Sub

    ''' <summary>
    ''' Adds the queue number text and then a code 6 entry. It adds nothing when the receipt format
    ''' is set not to print the customer number and queue.
    ''' </summary>
    Friend Sub InsertReceiptCustomerQueueNoAtTopOfHeaderIntoDataTable(ByVal clsVariable As ClassGlobalVariable, _
                                                                      ByVal customerQueueNo As String)
        If clsVariable.receiptFormat.PrintNoCustomer = ReceiptFormat_Data.PrintCustomerNoType.NotPrintCustomerNoAndQueue Then
            Exit Sub
        End If
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 6, "", customerQueueNo, ""))
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(6, 5, "", "", ""))
    End Sub


    ''' <summary>
    ''' Copy 1 inserts a new first entry, so both QR survey indexes move up by one. Later copies
    ''' only overwrite the text of entry 0, so copy 1 must have run first or another line's text
    ''' gets replaced.
    ''' </summary>
    Friend Sub InsertOrUpdateReceiptCopyNoAtFirstLineIntoDataTable(ByVal copyNo As Integer)
        Dim copyNoText As String
        copyNoText = GetLanguageText(24, 118, "Copy #") & " " & copyNo
        If copyNo = 1 Then
            arrayPOSReceiptData.Insert(0, PrintReceiptOrder_Data.NewReceiptData(3, 2, "", copyNoText, ""))
            If startQRSurveyIndex <> -1 Then startQRSurveyIndex = startQRSurveyIndex + 1
            If endQRSurveyIndex <> -1 Then endQRSurveyIndex = endQRSurveyIndex + 1
        Else
            arrayPOSReceiptData.Item(0).CenterText = copyNoText
        End If
    End Sub

    ''' <summary>
    ''' Removes entry 0 unconditionally, so it should only follow an insert of the copy line. The QR
    ''' survey indexes move back down to match.
    ''' </summary>
    Friend Sub RemoveReceiptCopyNoAtFirstLineIntoDataTable()
        arrayPOSReceiptData.RemoveAt(0)
        If startQRSurveyIndex <> -1 Then startQRSurveyIndex = startQRSurveyIndex - 1
        If endQRSurveyIndex <> -1 Then endQRSurveyIndex = endQRSurveyIndex - 1
    End Sub


    ''' <summary>
    ''' The Integer becomes a string and is left-padded with zeros until it is at least 5 characters
    ''' long. For example, 42 with bill "B001" gives "#00042-B001", while 123456 is not padded.
    ''' </summary>
    Friend Function GenerateReferenceNoForBillDetail(ByVal referenceNo As Integer, ByVal billNo As String) As String
        GenerateReferenceNoForBillDetail = referenceNo
        'Generate เลขที่ Reference เพิ่มเติมเพื่อให้ในระบบที่รับบิล เช่น Back Office จับคู่ข้อมูลได้
        Do Until Len(GenerateReferenceNoForBillDetail) > 4
            GenerateReferenceNoForBillDetail = "0" & GenerateReferenceNoForBillDetail
        Loop
        GenerateReferenceNoForBillDetail = "#" & GenerateReferenceNoForBillDetail & "-" & billNo
    End Function

    ''' <summary>
    ''' Adds the reprint number (the count of history rows), the reprint time, the staff, then the
    ''' reasons, and closes with a code 1/4 entry.
    ''' </summary>
    Friend Sub InsertReceiptReprintHeaderIntoDataTable(ByVal clsVariable As ClassGlobalVariable, _
                                                       ByVal reprintStaffCode As String, _
                                                       ByVal reprintStaffName As String, _
                                                       ByVal dtReprintHistory As DataTable, _
                                                       ByVal dtPrintReason As DataTable)
        Dim tmpString As String

        'New Code on  3/12/2012
        tmpString = GetLanguageText(24, 7, "พิมพ์ซ้ำครั้งที่ ") & dtReprintHistory.Rows.Count
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 1, tmpString, "", ""))

        ' The time comes from the database server, not the local clock, and is formatted with the
        ' configured receipt date format and culture.
        tmpString = GetLanguageText(24, 8, "เวลาที่พิมพ์ ") & FormatDateTimeForDisplay(GetServerCurrentDateTime(clsVariable.POSDBUtil, clsVariable.POSConn), FrontUtil.clsUtilData.StringFormat_PrintReceiptDateTime, FrontUtil.clsUtilData.CurrentCultureString)
        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 2, tmpString, "", ""))

        ' When the format hides staff codes, only the name is printed.
        If clsVariable.receiptFormat.NotPrintOrderStaffCode Then
            tmpString = reprintStaffName
        Else
            tmpString = reprintStaffCode & " " & reprintStaffName
        End If

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 2, GetLanguageText(24, 9, "โดย ") & " " & tmpString, "", ""))

        'New Code on  4/12/2012
        InsertPrintBillDetailReasonIntoDataTable(clsVariable, dtReprintHistory, dtPrintReason)

        arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(1, 4, "", "", ""))
    End Sub


    Friend Sub InsertReceiptSaleModeHeaderTextIntoDataTable(ByVal saleModeHeaderText As String)
        ' An empty sale-mode text adds no entry at all.
        If saleModeHeaderText <> "" Then
            arrayPOSReceiptData.Add(PrintReceiptOrder_Data.NewReceiptData(3, 4, "", saleModeHeaderText, ""))
        End If
    End Sub

End Module
